Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports CylaTia.Administration
Imports Microsoft.VisualBasic
Imports System.Collections
Imports System.Collections.Generic

''' <summary>
''' Each web method wraps CylaTia.Administration.Login. A bare user name is qualified with "@" and
''' the post office before use: "ann" with PostOffice "po1" becomes "ann@po1", while "ann@other" is
''' used unchanged. Fields that do not identify the login are given -1 or empty values. Username
''' must not be Nothing, because Contains is called on it in every method.
''' </summary>
<WebService(Namespace:="http://vendor.example/FenlaRex/Login")> _
Public Class Login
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

    <WebMethod(Description:="Add a new Login. Returns 1 if the Login was successfully added, otherwise returns 0 if it already exists.")> _
    Public Function AddLogin(ByVal PostOffice As String, ByVal Username As String, ByVal Password As String, ByVal Description As String, ByVal Status As Long, ByVal Rights As String) As Long
        Dim loginObj = New CylaTia.Administration.Login
        loginObj.Account = PostOffice

        ' The "@" test decides whether Username is already a full address; only a bare name gets
        ' the post office appended.
        If Username.Contains("@") Then
            loginObj.UserName = Username
        Else
            loginObj.UserName = Username + "@" + PostOffice
        End If
        ' These values only serve the existence check below; the caller's real values are applied
        ' after it.
        loginObj.Description = ""
        loginObj.LastAttempt = -1
        loginObj.LastSuccessfulLogin = -1
        loginObj.LoginAttempts = -1
        loginObj.Password = ""
        loginObj.Rights = ""
        loginObj.Status = -1

        ' The add goes ahead only when GetLogin returns 0. When it returns anything else, AddLogin
        ' is skipped and the method returns 0, the default.
        If loginObj.GetLogin() = 0 Then
            loginObj.Description = Description
            ' A new login starts with its attempt and last-login values set to 0, replacing the -1
            ' used for the lookup.
            loginObj.LastAttempt = 0
            loginObj.LastSuccessfulLogin = 0
            loginObj.LoginAttempts = 0
            loginObj.Password = Password
            loginObj.Rights = Rights
            ' Status outside 0..1 is stored as 0; for example, Status=7 gives 0.
            If (Status < 0 Or Status > 1) Then
                loginObj.Status = 0
            Else
                loginObj.Status = Status
            End If
            AddLogin = loginObj.AddLogin()
        End If
        loginObj = Nothing

    End Function

    <WebMethod(Description:="Retrieve an existing Login. Returns 1 if the Login exists, otherwise returns 0.")> _
    Public Function GetLogin(ByVal PostOffice As String, ByVal Username As String) As Long
        Return GetLoginObjectProperties(PostOffice, Username, Nothing)
    End Function

    <WebMethod(Description:="Gets the Properties of a Login")> _
    Public Function GetLoginObjectProperties(ByVal PostOffice As String, ByVal Username As String, ByRef ObjectProperties As CylaTia.Administration.Login) As Long
        ' ObjectProperties is replaced before it is read, so the caller's value is ignored and
        ' this new object is what comes back.
        ObjectProperties = New CylaTia.Administration.Login
        ObjectProperties.Account = PostOffice
        ObjectProperties.LastAttempt = -1
        ObjectProperties.LastSuccessfulLogin = -1
        ObjectProperties.LoginAttempts = -1
        ObjectProperties.Password = ""
        ObjectProperties.Rights = ""
        ObjectProperties.Status = -1
        ObjectProperties.UserName = If(Username.Contains("@"), Username, Username + "@" + PostOffice)

        GetLoginObjectProperties = ObjectProperties.GetLogin()
    End Function

    <WebMethod(Description:="Returns a list of Login Objects. Returns 0 if failure, 1 if complete, 2 if partial return")> _
    Public Function ListLogin(ByRef ObjectList() As CylaTia.Administration.Login, ByVal PostOffice As String, ByVal Username As String, ByVal Top As Long, ByVal MaxLength As Long) As Long
        Dim Cnt As Long
        Dim result As New System.Collections.Generic.List(Of CylaTia.Administration.Login)
        Dim itemObject As New CylaTia.Administration.Login

        itemObject.Account = PostOffice
        itemObject.LastAttempt = -1
        itemObject.LastSuccessfulLogin = -1
        itemObject.LoginAttempts = -1
        itemObject.Password = ""
        itemObject.Rights = ""
        itemObject.Status = -1
        ' The user name is qualified in the same way as in AddLogin before the first search, so a
        ' bare name searches within PostOffice only.
        itemObject.UserName = If(Username.Contains("@"), Username, Username + "@" + PostOffice)
        Cnt = 0
        If (itemObject.FindFirstLogin() = 1) Then
            ListLogin = 1
            Do
                Cnt += 1
                ' Paging follows the other list methods: with Top=1 and MaxLength=2, matches 2 and
                ' 3 are kept, match 4 gives the result 2, and MaxLength=-1 removes the limit.
                If Not (MaxLength = -1) And Cnt > Top + MaxLength Then ListLogin = 2 : Exit Do
                If Cnt > Top Then
                    ' The Clone result is stored because itemObject is reset and reused for every
                    ' later find.
                    result.Add(itemObject.Clone())
                End If

                ' The criteria are restored, including the qualified user name, so that
                ' FindNextLogin keeps searching with the original key rather than the login just
                ' read.
                itemObject.Account = PostOffice
                itemObject.Description = ""
                itemObject.LastAttempt = -1
                itemObject.LastSuccessfulLogin = -1
                itemObject.LoginAttempts = -1
                itemObject.Password = ""
                itemObject.Rights = ""
                itemObject.Status = -1
                itemObject.UserName = If(Username.Contains("@"), Username, Username + "@" + PostOffice)

            Loop Until itemObject.FindNextLogin() <> 1
            ObjectList = result.ToArray
        End If
    End Function

    <WebMethod(Description:="Remove an existing Login. Returns 1 if the Login was successfully removed, otherwise returns 0.")> _
    Public Function RemoveLogin(ByVal PostOffice As String, ByVal Username As String) As Long
        Dim loginObj = New CylaTia.Administration.Login
        loginObj.Account = PostOffice
        loginObj.LastAttempt = -1
        loginObj.LastSuccessfulLogin = -1
        loginObj.LoginAttempts = -1
        loginObj.Password = ""
        loginObj.Rights = ""
        loginObj.Status = -1

        If Username.Contains("@") Then
            loginObj.UserName = Username
        Else
            loginObj.UserName = Username + "@" + PostOffice
        End If
        ' No existence check is made first; the status comes straight from the library's
        ' RemoveLogin.
        RemoveLogin = loginObj.RemoveLogin()
        loginObj = Nothing
    End Function

    <WebMethod(Description:="Update an existing Login. Returns 1 if the Login was successfully updated, otherwise returns 0.")> _
    Public Function EditLogin(ByVal PostOffice As String, ByVal Username As String, ByVal NewPostOffice As String, ByVal NewUsername As String, ByVal NewPassword As String, ByVal NewStatus As Long, ByVal NewDescription As String, ByVal NewRights As String) As Long
        Dim loginObj = New CylaTia.Administration.Login

        loginObj.Account = PostOffice
        loginObj.LastAttempt = -1
        loginObj.LastSuccessfulLogin = -1
        loginObj.LoginAttempts = -1
        loginObj.Password = ""
        loginObj.Rights = ""
        loginObj.Status = -1

        If Username.Contains("@") Then
            loginObj.UserName = Username
        Else
            loginObj.UserName = Username + "@" + PostOffice
        End If
        ' The new name is qualified with the current PostOffice, not NewPostOffice: NewUsername
        ' "ann" with PostOffice "po1" and NewPostOffice "po2" is sent as "ann@po1".
        If Not NewUsername.Contains("@") Then
            NewUsername = NewUsername + "@" + PostOffice
        End If

        ' NewStatus is passed on unchecked here, unlike in AddLogin. The three literal 0 arguments
        ' are fixed and are not taken from the caller.
        EditLogin = loginObj.EditLogin( _
            NewUsername, _
            NewStatus, _
            NewPassword, _
            NewPostOffice, _
            NewDescription, _
            0, _
            0, _
            0, _
            NewRights)
        loginObj = Nothing
    End Function

End Class
