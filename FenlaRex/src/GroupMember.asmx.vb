Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports CylaTia.Administration
Imports Microsoft.VisualBasic
Imports System.Collections
Imports System.Collections.Generic

''' <summary>
''' Each web method builds a fresh CylaTia.Administration.GroupMember, copies the post office, group
''' and member address onto it, and returns the library call's Long status. When a method skips the
''' library call, it returns 0, the default value of its Long result.
''' </summary>
<WebService(Namespace:="http://vendor.example/FenlaRex/GroupMember")> _
Public Class GroupMember
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call
    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            ' The designer container is disposed only on an explicit dispose; the base class
            ' cleanup runs in both cases.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    <WebMethod(Description:="Add a Group Member. Returns 1 if the Group Member was successfully added, otherwise returns 0 if it already exists.")> _
    Public Function AddGroupMember(ByVal PostOffice As String, ByVal Group As String, ByVal MemberAddress As String) As Long
        ' The group is looked up first through a Group instance. AddGroupMember is called only
        ' when GetGroup returns 1, so a missing group and a refused add both come back as 0.
        Dim memberObject As New CylaTia.Administration.GroupMember
        Dim g As New Group()

        memberObject.Postoffice = PostOffice
        ' The group name is stored in the Mailbox property, and every method in this class uses
        ' the same mapping.
        memberObject.Mailbox = Group
        memberObject.Address = MemberAddress

        If (g.GetGroup(PostOffice, Group) = 1) Then
            AddGroupMember = memberObject.AddGroupMember()
        End If

        g = Nothing
        memberObject = Nothing
    End Function

    <WebMethod(Description:="Retrieve a Group Member. Returns 1 if the Group Member exists, otherwise returns 0.")> _
    Public Function GetGroupMember(ByVal PostOffice As String, ByVal Group As String, ByVal MemberAddress As String) As Long
        ' The object filled in by the lookup is thrown away; only the status is passed back.
        Return GetGroupMemberObjectProperties(PostOffice, Group, MemberAddress, Nothing)
    End Function

    <WebMethod(Description:="Retrieve the properties of an existing Group Member. Returns 1 if the Group Member exists, otherwise returns 0.")> _
    Public Function GetGroupMemberObjectProperties(ByVal PostOffice As String, ByVal Group As String, ByVal MemberAddress As String, ByRef ObjectProperties As CylaTia.Administration.GroupMember) As Long
        ' ObjectProperties is replaced before it is read, so whatever the caller passes is
        ' ignored. The caller gets back this new object after GetGroupMember has run on it.
        ObjectProperties = New CylaTia.Administration.GroupMember

        ObjectProperties.Postoffice = PostOffice
        ObjectProperties.Mailbox = Group
        ObjectProperties.Address = MemberAddress

        GetGroupMemberObjectProperties = ObjectProperties.GetGroupMember()

    End Function

    <WebMethod(Description:="Returns a list of GroupMember Objects. Returns 0 if failure, 1 if complete, 2 if partial return")> _
    Public Function ListGroupMember(ByRef ObjectList() As CylaTia.Administration.GroupMember, ByVal PostOffice As String, ByVal Group As String, ByVal MemberAddress As String, ByVal Top As Long, ByVal MaxLength As Long) As Long
        Dim Cnt As Long
        Dim result As New System.Collections.Generic.List(Of CylaTia.Administration.GroupMember)
        Dim memberObject As New CylaTia.Administration.GroupMember

        memberObject.Postoffice = PostOffice
        memberObject.Mailbox = Group
        memberObject.Address = MemberAddress

        Cnt = 0

        ' Paging: Cnt numbers the matches from 1. The first Top matches are skipped and at most
        ' MaxLength are kept, where -1 means no limit. With Top=2 and MaxLength=3, matches 3, 4
        ' and 5 are added, and the check on match 6 (6 > 5) sets the result to 2 and stops. If the
        ' search runs out first, the result stays 1. If the first find does not return 1, the
        ' result is 0 and ObjectList is left as the caller passed it.
        If (memberObject.FindFirstGroupMember() = 1) Then
            ListGroupMember = 1
            Do
                Cnt += 1
                If Not (MaxLength = -1) And Cnt > Top + MaxLength Then ListGroupMember = 2 : Exit Do
                If Cnt > Top Then
                    ' The Clone result is stored rather than memberObject itself, because that one
                    ' object is reset and reused for every later find.
                    result.Add(memberObject.Clone())
                End If

                ' The caller's criteria are written back before FindNextGroupMember, because
                ' memberObject serves both as the search key and as the holder of the match just
                ' read.
                memberObject.Postoffice = PostOffice
                memberObject.Mailbox = Group
                memberObject.Address = MemberAddress
            Loop Until memberObject.FindNextGroupMember() <> 1
            ' ObjectList is assigned only here. A search that matches but has Top past the last
            ' match gives an empty array with result 1.
            ObjectList = result.ToArray
        End If

    End Function

    <WebMethod(Description:="Remove an existing Group Member. Returns 1 if the Group Member was successfully removed, otherwise returns 0 if the Group Member doesn't exist.")> _
    Public Function RemoveGroupMember(ByVal PostOffice As String, ByVal Group As String, ByVal MemberAddress As String) As Long
        Dim mbrObj As New CylaTia.Administration.GroupMember
        mbrObj.Postoffice = PostOffice
        mbrObj.Mailbox = Group
        mbrObj.Address = MemberAddress

        ' Removal checks that the member itself exists, through GetGroupMember and its own
        ' separate object, rather than checking only the group as add and edit do.
        If (GetGroupMember(PostOffice, Group, MemberAddress) = 1) Then
            RemoveGroupMember = mbrObj.RemoveGroupMember()
        End If

        mbrObj = Nothing
    End Function

    <WebMethod(Description:="Update an existing Group Member. Returns 1 if the Group Member was successfully updated, otherwise returns 0 if the Group Member doesn't exist.")> _
    Public Function EditGroupMember(ByVal PostOffice As String, ByVal Group As String, ByVal MemberAddress As String, ByVal NewMemberAddress As String, ByVal NewPostoffice As String, ByVal NewGroup As String) As Long
        Dim memberObject As New CylaTia.Administration.GroupMember
        Dim g As New Group()

        memberObject.Postoffice = PostOffice
        memberObject.Mailbox = Group
        memberObject.Address = MemberAddress

        ' Existence is checked against the current post office and group, not the new ones. The
        ' move or rename itself is left to EditGroupMember.
        If (g.GetGroup(PostOffice, Group) = 1) Then
            EditGroupMember = memberObject.EditGroupMember(NewMemberAddress, NewPostoffice, NewGroup)
        End If
        g = Nothing
        memberObject = Nothing
    End Function

End Class
