Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Text
Imports Xunit

' MEIISModule in front of the web services, and MEIISHandler answering through the HTTPMailLib
' stand-in, through the started back end.
<Collection("Back end")>
Public Class HostTests
    ''' <summary>
    ''' xUnit passes in the collection's one BackEnd, which ServiceTests also uses.
    ''' </summary>
    Private ReadOnly B As BackEnd

    Public Sub New(ByVal B As BackEnd)
        Me.B = B
    End Sub

    <Fact>
    Public Sub WebServicesAreGuarded()
        Const Service As String = "WebServices/PostOffice.asmx"
        ' Usernames are joined with the post office, so these logins are clerk@example with USER
        ' rights and root@example with SYSADMIN rights.
        B.Soap("Login", "AddLogin", "PostOffice", "example", "Username", "clerk", "Password", "secret", "Description", "", "Status", 1, "Rights", "USER")
        B.Soap("Login", "AddLogin", "PostOffice", "example", "Username", "root", "Password", "pass:word", "Description", "", "Status", 1, "Rights", "SYSADMIN")
        ' Without credentials the answer is 401 with a Basic challenge, while a wrong password and
        ' USER rights both get 403.
        Dim Challenge = B.Send(HttpMethod.Get, Service)
        Assert.Equal(HttpStatusCode.Unauthorized, Challenge.StatusCode)
        Assert.StartsWith("Basic", Challenge.Headers.WwwAuthenticate.ToString())
        Assert.Equal(HttpStatusCode.Forbidden, B.Send(HttpMethod.Get, Service, Credentials:="admin@example:wrong").StatusCode)
        Assert.Equal(HttpStatusCode.Forbidden, B.Send(HttpMethod.Get, Service, Credentials:="clerk@example:secret").StatusCode)
        Assert.Equal(HttpStatusCode.OK, B.Send(HttpMethod.Get, Service, Credentials:="admin@example:secret").StatusCode)
        ' The password holds a colon, so this passes only if the credentials are split at the
        ' first colon.
        Assert.Equal(HttpStatusCode.OK, B.Send(HttpMethod.Get, Service, Credentials:="root@example:pass:word").StatusCode)
        ' With the option off even the SYSADMIN gets 403, without a restart; Finally turns it back
        ' on for the other tests on this back end.
        B.SetRegistry("SOFTWARE\CylaTia\CylaTia\Administration", "Web Services", 0)
        Try
            Assert.Equal(HttpStatusCode.Forbidden, B.Send(HttpMethod.Get, Service, Credentials:="admin@example:secret").StatusCode)
        Finally
            B.SetRegistry("SOFTWARE\CylaTia\CylaTia\Administration", "Web Services", 1)
        End Try
    End Sub

    <Fact>
    Public Sub ActiveSyncIsAnsweredWithTheEnginesStatusHeadersAndBody()
        ' The answer here echoes the request line and the body, which lets the assertions see
        ' exactly what reached the engine.
        Dim Answer = B.Send(HttpMethod.Post, "Microsoft-Server-ActiveSync?Cmd=Sync&User=joe", New StringContent("hello", Encoding.ASCII, "text/plain"))
        Assert.Equal(HttpStatusCode.OK, Answer.StatusCode)
        Assert.Equal("text/plain", Answer.Content.Headers.ContentType.MediaType)
        Assert.DoesNotContain("stand-in", Answer.Headers.ToString())
        Assert.Equal("POST /Microsoft-Server-ActiveSync?Cmd=Sync&User=joe HTTP/1.1" & vbCrLf & "hello", Answer.Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub WbxmlComesBackAsBinaryWithoutCharset()
        ' Any binary body will do, since it comes back unchanged after the echoed request line.
        Dim Wbxml As New ByteArrayContent(New Byte() {3, 1, 106, 0, 0, &H45})
        Wbxml.Headers.ContentType = New Headers.MediaTypeHeaderValue("application/vnd.ms-sync.wbxml")
        Dim Answer = B.Send(HttpMethod.Post, "Microsoft-Server-ActiveSync?Cmd=Sync", Wbxml)
        Assert.Null(Answer.Content.Headers.ContentType.CharSet)
        ' The echoed prefix "POST /Microsoft-Server-ActiveSync?Cmd=Sync HTTP/1.1" plus CRLF is 51
        ' + 2 = 53 bytes, so what follows must be the body, byte for byte.
        Assert.Equal(New Byte() {3, 1, 106, 0, 0, &H45}, Answer.Content.ReadAsByteArrayAsync().Result.Skip(53).ToArray())
    End Sub

    <Fact>
    Public Sub OnlyServedUrlsReachTheEngine()
        Assert.StartsWith("POST /Autodiscover/Autodiscover.xml", B.Send(HttpMethod.Post, "Autodiscover/Autodiscover.xml", New StringContent("<Autodiscover/>", Encoding.UTF8, "text/xml")).Content.ReadAsStringAsync().Result)
        Assert.StartsWith("POST /SyncML", B.Send(HttpMethod.Post, "SyncML", New StringContent("sync", Encoding.UTF8, "application/vnd.syncml+xml")).Content.ReadAsStringAsync().Result)
        ' A Cmd holding a path step is not passed on; the fixed answer UnSupported comes back
        ' instead.
        Assert.Equal("UnSupported", B.Send(HttpMethod.Get, "Microsoft-Server-ActiveSync?Cmd=../Sync").Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub PingIsAnsweredLaterAndDebugEventsAreWritten()
        Dim Answer = B.Send(HttpMethod.Post, "Microsoft-Server-ActiveSync?Cmd=Ping&User=joe", New StringContent("ping", Encoding.ASCII, "text/plain"))
        Assert.Equal("POST /Microsoft-Server-ActiveSync?Cmd=Ping&User=joe HTTP/1.1" & vbCrLf & "ping", Answer.Content.ReadAsStringAsync().Result)
        ' Event files exist because the constructor set Debug IIS to 1; all .log files under
        ' eventlog are read, at any depth.
        Dim Events As String = String.Concat(IO.Directory.GetFiles(Path.Combine(B.Run, "eventlog"), "*.log", SearchOption.AllDirectories).Select(AddressOf File.ReadAllText))
        Assert.Contains("Pending request completed for key: Ping", Events)
    End Sub

    <Fact>
    Public Sub StopReturnsOnceNothingListensOnThePorts()
        ' A second back end with its own folder and fresh ports, so stopping it leaves the shared
        ' one running.
        Dim Stopped As New BackEnd()
        Stopped.Dispose()
        For Each Port As Integer In {Stopped.Port, Stopped.FastCgiPort}
            Dim Client As New TcpClient()
            ' Connect must be refused right after Dispose, so stop.sh may return only once both
            ' ports are closed.
            Assert.Throws(Of SocketException)(Sub() Client.Connect(IPAddress.Loopback, Port))
        Next
    End Sub

End Class
