' Gates ASP.NET requests for .asmx web services behind HTTP Basic authentication and manages the
' lifetime of a native mail library. Init hooks BeginRequest, and each request whose path names a
' WebServices .asmx file is refused with 403 when the registry switch is off. Such a request is
' challenged with 401 when no Authorization header is sent, and refused with 403 unless the
' decoded credentials log in with SYSADMIN rights. Other requests pass through untouched. The
' shared ME_Init and ME_UnInit pair keeps a reference count, so the first caller initialises the
' native library and it is released when the count falls to zero.
Imports System.Runtime.InteropServices
Imports System.Web
Public Class MEIISModule : Implements IHttpModule
    Dim ro_Instance As MERegisteredObject


    Public Sub New()
        ro_Instance = MERegisteredObject.Instance
    End Sub
    ReadOnly Property ModuleName() As String
        Get
            ModuleName = "MEIISModule"
        End Get
    End Property
    ''' <summary>
    ''' Native entry points in HTTPMailLib.DLL, called only from ME_Init and ME_UnInit.
    ''' </summary>
    Public Declare Sub HTTPMailLib_Init Lib "HTTPMailLib.DLL" ()
    Public Declare Sub HTTPMailLib_Uninit Lib "HTTPMailLib.DLL" ()


''' <summary>
''' Shared by every module instance; counts ME_Init calls not yet balanced by ME_UnInit, so two
''' inits leave 2 and the library stays loaded until both are undone.
''' </summary>
Private Shared ModuleRefCount As Integer = 0


Public Shared Sub ME_Init()

    ' Only a caller that finds the count at 0 initialises the native library; later callers just
    ' log and increment.
    If ModuleRefCount = 0 Then
        HTTPMailLib_Init()
        Call IISDebugWriter.WriteDebugString("Library Initialised (Initial Instance) ", "IHttpModule")
    Else
        Call IISDebugWriter.WriteDebugString("Instance Init", "IHttpModule")

    End If

    Threading.Interlocked.Increment(ModuleRefCount)

End Sub

    ''' <summary>
    ''' Module initialisation
    ''' </summary>
    Public Sub Init(ByVal application As System.Web.HttpApplication) Implements System.Web.IHttpModule.Init

        ' WE INITIALISE THE DLL VIA A PUBLIC FUNCTION NOW

        AddHandler application.BeginRequest, AddressOf Me.Application_BeginRequest

    End Sub
    Public Shared Sub ResetUsageCount()
        ModuleRefCount = 0
    End Sub
    Private Function IsWebServicesRequest(ByRef context As HttpContext) As Boolean
        Dim strPath As String = context.Request.FilePath()

        Dim ext As String = System.Web.VirtualPathUtility.GetExtension(strPath)

        If strPath.ToUpper.Contains("WEBSERVICES") = True And ext.ToUpper.Contains(".ASMX") Then

            ' If you want to do other verifications in future you can do them here

            Return True

        End If
        Return False

    End Function
    Public Function WebServicesEnabled() As Boolean
        ' Enabled only when the registry value reads exactly 1; any other value disables web
        ' services.
        Return CylaTia.Administration.RegistryAccess.GetRegistryLong("SOFTWARE\CylaTia\CylaTia\Administration", "Web Services", 0) = 1

    End Function
    Private Function ValidHTTPCredentials(ByVal HTTPCredentials As String) As Boolean


        Dim AuthorizationParts(), CredentialParts() As String

        AuthorizationParts = Split(HTTPCredentials, " ")


        ' A header with no space-separated second part, invalid base64, or no colon in the decoded
        ' text throws inside this block, and the exception is swallowed, so the method returns
        ' False.
        Try
            If AuthorizationParts(0) = "Basic" Then

                ' Convert from base64

                Dim cred As String = System.Text.Encoding.UTF8.GetString( _
                       Convert.FromBase64String(AuthorizationParts(1)))


                ' Valid credentials would be an email address and a password. This is what is given to web service so
                ' simply try logging in as SysAdmin and returning if this succeeds

                CredentialParts = cred.Split(New Char() {":"c}, 2)

                Dim account, login, pass As String

                ' The group "user" is the login and "domain" the account, split at the first \, @ or /. For
                ' example, "user@domain" gives login "user" and account "domain". With no
                ' separator, both values stay empty and the check fails.
                Dim regex As New System.Text.RegularExpressions.Regex( _
                    "(?<user>.*?)[\\@/](?<domain>.*?)$", _
                       System.Text.RegularExpressions.RegexOptions.Singleline)


                ' Because the split stops after the first colon, a password may contain colons:
                ' "joe@acme:p:q" yields login "joe@acme" and password "p:q".
                login = CredentialParts(0)
                pass = CredentialParts(1)
                account = ""

                Dim match As System.Text.RegularExpressions.Match = regex.Match(login)

                Dim gc As System.Text.RegularExpressions.GroupCollection = match.Groups

                If gc.Count >= 2 Then

                    login = gc.Item("user").Value
                    account = gc.Item("domain").Value

                End If

                If String.IsNullOrEmpty(account) = False And String.IsNullOrEmpty(login) = False Then
                    Dim MELogin As New CylaTia.Administration.Login

                    With MELogin


                        .Account = account
                        .UserName = login
                        .Password = pass

                        .Rights = "SYSADMIN"
                        .Status = 1
                        .Description = ""
                        .LastAttempt = -1
                        .LastSuccessfulLogin = -1
                        .LoginAttempts = -1

                        ' Succeeds only when GetLogin returns 1 and Rights reads SYSADMIN after
                        ' that call; VB's And evaluates both sides.
                        Return .GetLogin = 1 And .Rights = "SYSADMIN"


                    End With


                End If


            End If

        Catch ex As Exception

        End Try

        Return False
    End Function

    Private Sub Application_BeginRequest(ByVal source As Object, _
         ByVal e As EventArgs)

        Dim application As HttpApplication = CType(source, HttpApplication)

        Dim context As HttpContext = application.Context

        Dim response As HttpResponse = context.Response

        ' Requests outside the web services path skip all checks and continue normally.
        If IsWebServicesRequest(context) Then

            ' it is a request for a webservices so verify it is turned on
            If WebServicesEnabled() = True Then

                Dim request As HttpRequest = context.Request


                Dim sAuthorization As String = request.Headers.Item("Authorization")

                If String.IsNullOrEmpty(sAuthorization) = False Then

                    ' Header present, verify it

                    If ValidHTTPCredentials(sAuthorization) = False Then
                        ' Clearing and then ending the response stops the pipeline here, so the
                        ' web service never runs for a rejected request.
                        response.Clear()
                        response.Buffer = True
                        response.Status = "403 Forbidden"
                        response.End()
                    End If


                Else
                    ' Issue 401 to login
                    response.Clear()
                    response.Buffer = True
                    response.Status = "401 Unauthorized"
                    ' The Basic challenge makes clients resend the request with an Authorization
                    ' header, which the branch above then checks.
                    response.AddHeader("WWW-Authenticate", "Basic Realm=""CylaTia""")
                    response.End()
                End If


            Else
                ' not enabled
                response.Clear()
                response.Buffer = True
                response.Status = "403 Forbidden"
                response.End()
            End If

        End If
    End Sub


Public Shared Sub ME_UnInit()

    Threading.Interlocked.Decrement(ModuleRefCount)

    ' At zero or below, the library is released and the count is reset to 0, so a later ME_Init
    ' initialises it again.
    If ModuleRefCount <= 0 Then

        HTTPMailLib_Uninit()
        ResetUsageCount()
        Call IISDebugWriter.WriteDebugString("Library Dispose (Final Instance Disposed)", "IHttpModule")

    Else
        Call IISDebugWriter.WriteDebugString("Instance Dispose", "IHttpModule")
    End If
End Sub
    Public Sub Dispose() Implements System.Web.IHttpModule.Dispose
    End Sub


End Class
