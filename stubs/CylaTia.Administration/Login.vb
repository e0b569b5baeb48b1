' Replacement for the mail server's administration library: see StoredObject.vb.
Public Class Login
    Inherits StoredObject

    Public Property Account As String = ""
    Public Property UserName As String = ""
    Public Property Password As String = ""
    Public Property Description As String = ""
    Public Property Status As Long = -1
    Public Property Rights As String = ""
    Public Property LastAttempt As Long = -1
    Public Property LastSuccessfulLogin As Long = -1
    Public Property LoginAttempts As Long = -1

    ''' <summary>
    ''' A login's name is user@account: a UserName without "@" is taken with the login's Account, and
    ''' one with no user ("@account") means any user. A Password must match exactly.
    ''' </summary>
    Protected Overrides Function Matches(ByVal Name As String, ByVal Stored As String, ByVal Wanted As String) As Boolean
        If Name = "Password" Then Return Stored = Wanted
        If Name = "UserName" Then
            If Wanted.StartsWith("@") Then Return True
            If Not Wanted.Contains("@") Then Wanted &= "@" & Account
        End If
        Return MyBase.Matches(Name, Stored, Wanted)
    End Function

    Public Function AddLogin() As Long
        Return AddItem("Account", "UserName")
    End Function

    Public Function GetLogin() As Long
        Return FindFirst()
    End Function

    Public Function FindFirstLogin() As Long
        Return FindFirst()
    End Function

    Public Function FindNextLogin() As Long
        Return FindNext()
    End Function

    Public Function EditLogin(ByVal NewUserName As String, ByVal NewStatus As Long, ByVal NewPassword As String, ByVal NewAccount As String, ByVal NewDescription As String, ByVal NewLastAttempt As Long, ByVal NewLastSuccessfulLogin As Long, ByVal NewLoginAttempts As Long, ByVal NewRights As String) As Long
        Return EditItem("UserName", NewUserName, "Status", NewStatus, "Password", NewPassword, "Account", NewAccount, "Description", NewDescription, "LastAttempt", NewLastAttempt, "LastSuccessfulLogin", NewLastSuccessfulLogin, "LoginAttempts", NewLoginAttempts, "Rights", NewRights)
    End Function

    Public Function RemoveLogin() As Long
        Return RemoveItem()
    End Function

End Class
