Imports CylaTia.Administration
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web
Imports System.Web.Services

''' <summary>
''' Most web methods here build a fresh administration Postoffice keyed by Account and Name, set
''' Status to -1 where they only look up, make one call and return that call's result.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://webadmin.example/FenlaRex/PostOffice")> _
Public Class PostOffice
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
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

    ''' <summary>
    ''' Disposes the designer container only when disposing is True.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Status outside 0..1 is stored as 0, so the post office is created disabled; unlike
    ''' AddMailbox, no existence check runs before the add.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
        "Add a new Post Office. A Status value of 1 will enable the Post Office, while a Status value of 0 will disable it. " & _
        "Returns 1 if the Post Office was successfully added, otherwise returns 0 if it cannot be created.")> _
    Public Function AddPostoffice(ByVal Account As String, ByVal Name As String, _
        ByVal Status As Long) As Long
        Dim c As New CylaTia.Administration.Postoffice
        'Clean
        c.Account = Account
        c.Name = Name
        If Status < 0 Or Status > 1 Then
            c.Status = 0
        Else
            c.Status = Status
        End If
        AddPostoffice = c.AddPostoffice
        c = Nothing
    End Function

    ''' <summary>
    ''' Returns only the lookup code; the object filled by GetPostofficeObjectProperties is
    ''' discarded.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
      "Get a Post Office. Returns 1 if the PostOffice exists, otherwise returns 0.")> _
    Public Function GetPostoffice(ByVal Account As String, ByVal Name As String) As Long
        Dim ObjectProperties As CylaTia.Administration.Postoffice = Nothing
        GetPostoffice = GetPostofficeObjectProperties(Account, Name, ObjectProperties)
    End Function

    ''' <summary>
    ''' Replaces the caller's ByRef object with a new one keyed by Account and Name, so after the
    ''' call it holds what GetPostoffice left on it.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
        "Gets the Properties of a PostOffice")> _
    Public Function GetPostofficeObjectProperties(ByVal Account As String, _
                                                  ByVal Name As String, _
                                                  ByRef ObjectProperties As CylaTia.Administration.Postoffice) As Long
        ObjectProperties = New CylaTia.Administration.Postoffice
        'Clean
        ObjectProperties.Account = Account
        ObjectProperties.Name = Name
        ObjectProperties.Status = -1
        GetPostofficeObjectProperties = ObjectProperties.GetPostoffice()
    End Function

    ''' <summary>
    ''' Same paging as ListMailbox: matches are counted from 1, the first Top are skipped, up to
    ''' MaxLength are kept, and -1 lifts the cap. With Top 0, MaxLength 2 and three matches, two are
    ''' returned with code 2; no first match returns 0 and leaves ObjectList as passed.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
        "Returns a list of Postoffice Objects. Returns 0 if failure, 1 if complete, 2 if partial return")> _
    Public Function ListPostoffice(ByRef ObjectList() As CylaTia.Administration.Postoffice, _
                                   ByVal Account As String, _
                                   ByVal Postoffice As String, _
                                   ByVal Top As Long, ByVal MaxLength As Long) As Long

        Dim ReturnCode As Long = 0

        Dim PostofficeList As System.Collections.Generic.List(Of CylaTia.Administration.Postoffice)
        PostofficeList = New System.Collections.Generic.List(Of CylaTia.Administration.Postoffice)
        Dim c As New CylaTia.Administration.Postoffice
        'Clean
        c.Account = Account
        ' The Postoffice argument fills Name, the field set before FindFirstPostoffice and
        ' restored before each FindNextPostoffice.
        c.Name = Postoffice
        c.Status = -1

        Dim Cnt As Long = 0
        If (c.FindFirstPostoffice = 1) Then
            ReturnCode = 1
            Do
                Cnt += 1
                ' Reaching position Top + MaxLength + 1 shows more matches remain, so the list
                ' stops with code 2.
                If MaxLength <> -1 And Cnt > (Top + MaxLength) Then
                    ReturnCode = 2
                    Exit Do
                End If
                If Cnt > Top Then
                    ' Cloned because c is reset and reused for the next match.
                    PostofficeList.Add(c.Clone())
                End If
                'Clean
                c.Account = Account
                c.Name = Postoffice
                c.Status = -1
            Loop While c.FindNextPostoffice = 1
            ObjectList = PostofficeList.ToArray
        End If
        ListPostoffice = ReturnCode
    End Function

    ''' <summary>
    ''' Removal is delegated entirely; nothing here checks that the post office exists first.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
    "Remove an existing Post Office. Returns 1 if the Post Office was successfully removed, otherwise returns 0.")> _
    Public Function RemovePostoffice(ByVal Account As String, ByVal Name As String) As Long
        Dim c As New CylaTia.Administration.Postoffice
        'Clean
        c.Account = Account
        c.Name = Name
        c.Status = -1
        RemovePostoffice = c.RemovePostoffice
    End Function

    ''' <summary>
    ''' The post office to change is keyed by Account and Name on c; NewStatus outside 0..1 becomes
    ''' 0 before the call.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
      "Edit an existing Post Office. A Status value of 1 will enable the Post Office, while a Status value of 0 will disable it. " & _
      "Returns 1 if the Post Office was successfully updated, otherwise returns 0.")> _
    Public Function EditPostoffice(ByVal Account As String, ByVal Name As String, _
           ByVal NewName As String, ByVal NewStatus As Long) As Long
        Dim c As New CylaTia.Administration.Postoffice
        'Clean
        c.Account = Account
        c.Name = Name
        c.Status = -1
        If NewStatus < 0 Or NewStatus > 1 Then
            NewStatus = 0
        End If
        ' Arguments go in the order NewName, NewStatus, NewName.
        EditPostoffice = c.EditPostoffice(NewName, NewStatus, NewName)
    End Function

End Class
