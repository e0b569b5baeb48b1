Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports CylaTia.Administration
Imports Microsoft.VisualBasic
Imports System.Collections
Imports System.Collections.Generic

''' <summary>
''' Each web method wraps CylaTia.Administration.ListMember, putting the post office into
''' AccountName and the list name into ListName. Add, get, remove and edit first call GetList on a
''' List service instance from this project, and they call the library only when that returns 1;
''' otherwise they return the default 0. Listing skips that check and searches directly.
''' </summary>
<WebService(Namespace:="http://vendor.example/FenlaRex/ListMember")> _
Public Class ListMember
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

    <WebMethod(Description:="Add a new List Member. Returns 1 if the List Member was successfully added, otherwise returns 0 if it already exists.")> _
    Public Function AddListMember(ByVal PostOffice As String, ByVal ListName As String, ByVal ListMemberAddress As String) As Long
        Dim memberObject As New CylaTia.Administration.ListMember()
        Dim ListObj As New FenlaRex.List()

        memberObject.AccountName = PostOffice
        memberObject.ListName = ListName
        memberObject.Address = ListMemberAddress
        ' New members are always created with Status 1 and ListMemberType 0; the caller cannot
        ' choose either value here.
        memberObject.Status = 1
        memberObject.ListMemberType = 0
        ' The list check runs a full GetList through the List service class, so a missing list and
        ' a refused add both return 0.
        If (ListObj.GetList(PostOffice, ListName) = 1) Then
            AddListMember = memberObject.AddListMember
        End If
        ListObj = Nothing
        memberObject = Nothing
    End Function

    <WebMethod(Description:="Retrieve an existing List Member. Returns 1 if the List Member exists, otherwise returns 0.")> _
    Public Function GetListMember(ByVal PostOffice As String, ByVal ListName As String, ByVal ListMemberAddress As String) As Long
        Return GetListMemberObjectProperties(PostOffice, ListName, ListMemberAddress, Nothing)
    End Function

    <WebMethod(Description:="Retrieve the properties of an existing List Member. Returns 1 if the List Member exists, otherwise returns 0.")> _
    Public Function GetListMemberObjectProperties(ByVal PostOffice As String, ByVal ListName As String, ByVal ListMemberAddress As String, ByRef ObjectProperties As CylaTia.Administration.ListMember) As Long
        ' ObjectProperties is created and filled before the list check. When the list is missing,
        ' the caller still receives this object with only the criteria set, and the result is 0.
        ObjectProperties = New CylaTia.Administration.ListMember
        ObjectProperties.AccountName = PostOffice
        ObjectProperties.ListName = ListName
        ObjectProperties.Address = ListMemberAddress
        ObjectProperties.Status = -1
        ObjectProperties.ListMemberType = -1
        Dim ListObj As New List()

        If (ListObj.GetList(PostOffice, ListName) = 1) Then
            GetListMemberObjectProperties = ObjectProperties.GetListMember()
        End If
        ListObj = Nothing
    End Function

    <WebMethod(Description:="Returns a list of ListMember Objects. Returns 0 if failure, 1 if complete, 2 if partial return")> _
    Public Function ListListMember(ByRef ObjectList() As CylaTia.Administration.ListMember, ByVal PostOffice As String, ByVal ListName As String, ByVal ListMemberAddress As String, ByVal Status As Long, ByVal ListMemberType As Long, ByVal Top As Long, ByVal MaxLength As Long) As Long
        Dim Cnt As Long
        Dim result As New System.Collections.Generic.List(Of CylaTia.Administration.ListMember)
        Dim memberObject As New CylaTia.Administration.ListMember

        memberObject.AccountName = PostOffice
        memberObject.ListName = ListName
        memberObject.Address = ListMemberAddress
        memberObject.Status = Status
        memberObject.ListMemberType = ListMemberType

        Cnt = 0
        ' Status and ListMemberType come from the caller and are used as search criteria alongside
        ' the address. Paging works as in the other list methods: with Top=5 and MaxLength=5,
        ' matches 6 to 10 are kept and match 11 gives the result 2, while MaxLength=-1 keeps
        ' everything after Top.
        If (memberObject.FindFirstListMember() = 1) Then
            ListListMember = 1
            Do
                Cnt += 1
                If Not (MaxLength = -1) And Cnt > Top + MaxLength Then ListListMember = 2 : Exit Do
                If Cnt > Top Then
                    ' The Clone result is stored because memberObject is reset and reused for the
                    ' next find.
                    result.Add(memberObject.Clone())
                End If
                ' All five criteria are restored before FindNextListMember, because the object
                ' that holds the match just read is also the search key.
                memberObject.AccountName = PostOffice
                memberObject.ListName = ListName
                memberObject.Address = ListMemberAddress
                memberObject.Status = Status
                memberObject.ListMemberType = ListMemberType
            Loop Until memberObject.FindNextListMember() <> 1
            ObjectList = result.ToArray
        End If
    End Function

    <WebMethod(Description:="Remove an existing List Member. Returns 1 if the List Member was successfully removed, otherwise returns 0.")> _
    Public Function RemoveListMember(ByVal PostOffice As String, ByVal ListName As String, ByVal ListMemberAddress As String) As Long
        Dim memberObject As New CylaTia.Administration.ListMember()
        Dim ListObj As New FenlaRex.List()

        memberObject.AccountName = PostOffice
        memberObject.ListName = ListName
        memberObject.Address = ListMemberAddress
        ' Status and ListMemberType are given -1 here, not the 1 and 0 used by add and edit.
        memberObject.Status = -1
        memberObject.ListMemberType = -1

        If (ListObj.GetList(PostOffice, ListName) = 1) Then
            RemoveListMember = memberObject.RemoveListMember
        End If
        ListObj = Nothing
        memberObject = Nothing
    End Function

    <WebMethod(Description:="Update an existing List Member.")> _
    Public Function EditListMember(ByVal PostOffice As String, ByVal ListName As String, ByVal ListMemberAddress As String, ByVal NewListMemberAddress As String, ByVal NewPostoffice As String, ByVal NewListName As String) As Long
        Dim memberObject As New CylaTia.Administration.ListMember()
        Dim ListObj As New FenlaRex.List()

        memberObject.AccountName = PostOffice
        memberObject.ListName = ListName
        memberObject.Address = ListMemberAddress
        ' The lookup object is given Status 1 and ListMemberType 0, the values AddListMember
        ' creates members with.
        memberObject.Status = 1
        memberObject.ListMemberType = 0

        If (ListObj.GetList(PostOffice, ListName) = 1) Then
            ' The two trailing arguments are always 1 and are not taken from the caller. The list
            ' check uses the current post office and list name, not the new ones.
            EditListMember = memberObject.EditListMember( _
                NewListMemberAddress, _
                NewPostoffice, _
                NewListName, _
                1, _
                1)
        End If
        ListObj = Nothing
        memberObject = Nothing
    End Function


End Class
