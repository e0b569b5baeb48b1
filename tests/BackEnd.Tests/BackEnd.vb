Imports System.Diagnostics
Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml.Linq
Imports Xunit

''' <summary>
''' The back end started with the README's start script, on free ports, with a fresh store that holds
''' one SYSADMIN login (admin@example, password secret), with web services and "Debug IIS" turned on.
''' </summary>
Public Class BackEnd
    Implements IDisposable

    ''' <summary>
    ''' Climbs from the test binaries' folder to the first folder holding start.sh, so the tests
    ''' must run from somewhere beneath it.
    ''' </summary>
    Public Shared ReadOnly Top As String = FindTop(AppDomain.CurrentDomain.BaseDirectory)
    ''' <summary>
    ''' One folder per instance for the store, the registry, the helper script and the event logs;
    ''' Shell hands it to the scripts as BACKEND_RUN.
    ''' </summary>
    Public ReadOnly Run As String = Path.Combine(Path.GetTempPath(), "backend-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Url As String
    Public ReadOnly Client As New HttpClient With {.Timeout = TimeSpan.FromMinutes(3)}
    ''' <summary>
    ''' Field initialisers run before the constructor body, so both ports are chosen before start.sh
    ''' gets them.
    ''' </summary>
    Public ReadOnly Port As Integer = FreePort()
    Public ReadOnly FastCgiPort As Integer = FreePort()

    ''' <summary>
    ''' Each key is a service's .asmx name and maps to the namespace Soap uses for the call's
    ''' elements and its SOAPAction; an unknown key throws.
    ''' </summary>
    Private Shared ReadOnly Namespaces As New Dictionary(Of String, String) From {
        {"FenlaRex", "http://tempuri.org/FenlaRex/Domain"}, {"Group", "http://cylatia.com/FenlaRex/Group"},
        {"Directory", "http://cylatia.com/FenlaRex/Directory"}, {"AddressMap", "http://cylatia.com/FenlaRex/AddressMap"},
        {"GroupMember", "http://vendor.example/FenlaRex/GroupMember"}, {"List", "http://vendor.example/FenlaRex/List"},
        {"ListMember", "http://vendor.example/FenlaRex/ListMember"}, {"Login", "http://vendor.example/FenlaRex/Login"},
        {"Mailbox", "http://webadmin.example/FenlaRex/Mailbox"}, {"PostOffice", "http://webadmin.example/FenlaRex/PostOffice"},
        {"SystemOptions", "http://webadmin.example/FenlaRex/SystemOptions"}}

    Public Sub New()
        Directory.CreateDirectory(Run)
        ' The store and both registry values are written before start.sh runs, so the back end
        ' finds them when it starts.
        File.WriteAllText(Path.Combine(Run, "store.xml"), "<CylaTia><Login Account=""example"" UserName=""admin@example"" Password=""secret"" Status=""1"" Rights=""SYSADMIN"" /></CylaTia>")
        SetRegistry("SOFTWARE\CylaTia\CylaTia", "Debug IIS", 1)
        SetRegistry("SOFTWARE\CylaTia\CylaTia\Administration", "Web Services", 1)
        Shell(Path.Combine(Top, "start.sh"))
        Url = "http://127.0.0.1:" & Port & "/"
        ' Its answer is not checked; the blocking Send makes the constructor wait for a reply or
        ' for the three-minute client timeout.
        Send(HttpMethod.Get, "Microsoft-Server-ActiveSync")
    End Sub

    Private Shared Function FindTop(ByVal Folder As String) As String
        Do Until File.Exists(Path.Combine(Folder, "start.sh"))
            ' The base directory ends in a slash and Path.GetDirectoryName("/a/b/") gives "/a/b",
            ' so without the trim the first pass would not climb.
            Folder = Path.GetDirectoryName(Folder.TrimEnd("/"c))
        Loop
        Return Folder
    End Function

    Private Shared Function FreePort() As Integer
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        FreePort = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
    End Function

    ''' <summary>
    ''' Waits for the command to finish; a non-zero exit code throws, which fails the fixture or the
    ''' test that called it.
    ''' </summary>
    Private Sub Shell(ByVal Command As String, ByVal ParamArray Args() As String)
        Dim Start As New ProcessStartInfo(Command, String.Join(" ", Args)) With {.UseShellExecute = False}
        Start.EnvironmentVariables("BACKEND_RUN") = Run
        Start.EnvironmentVariables("BACKEND_PORT") = CStr(Port)
        Start.EnvironmentVariables("BACKEND_FASTCGI_PORT") = CStr(FastCgiPort)
        ' Gives this instance its own registry, which SetRegistry and the started back end both
        ' use.
        Start.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(Run, "registry")
        Using Started As Process = Process.Start(Start)
            Started.WaitForExit()
            If Started.ExitCode <> 0 Then Throw New InvalidOperationException(Command & " failed")
        End Using
    End Sub

    ''' <summary>Sets a value under HKEY_LOCAL_MACHINE in the back end's registry, as the README does.</summary>
    Public Sub SetRegistry(ByVal Key As String, ByVal Name As String, ByVal Value As Integer)
        Dim Script As String = Path.Combine(Run, "registry.cs")
        ' For Key SOFTWARE\X, Name Debug IIS and Value 1 this writes
        ' Microsoft.Win32.Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\X", "Debug IIS", 1);
        File.WriteAllText(Script, "Microsoft.Win32.Registry.SetValue(@""HKEY_LOCAL_MACHINE\" & Key & """, """ & Name & """, " & Value & ");")
        Shell("csharp", Script)
    End Sub

    ''' <summary>
    ''' Path follows Url's trailing slash, so it takes no leading slash of its own; Credentials is
    ''' user:password, sent as Basic authorization in UTF-8 Base64.
    ''' </summary>
    Public Function Send(ByVal Method As HttpMethod, ByVal Path As String, Optional ByVal Content As HttpContent = Nothing, Optional ByVal Credentials As String = Nothing) As HttpResponseMessage
        Dim Request As New HttpRequestMessage(Method, Url & Path) With {.Content = Content}
        If Credentials IsNot Nothing Then Request.Headers.Authorization = New AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(Credentials)))
        Return Client.SendAsync(Request).Result
    End Function

    ''' <summary>Calls a web method over SOAP as the SYSADMIN login; Args are pairs of a parameter name and its value.</summary>
    Public Function Soap(ByVal Service As String, ByVal Method As String, ByVal ParamArray Args() As Object) As XElement
        Dim Ns As XNamespace = Namespaces(Service)
        Dim Soap11 As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
        Dim Call_ As New XElement(Ns + Method)
        ' The arguments ("Status", 1, "Rights", "USER") give
        ' <Status>1</Status><Rights>USER</Rights> in the service namespace; an odd trailing
        ' argument is dropped.
        For i As Integer = 0 To Args.Length - 2 Step 2
            Call_.Add(New XElement(Ns + CStr(Args(i)), Args(i + 1)))
        Next
        Dim Content As New StringContent(New XElement(Soap11 + "Envelope", New XElement(Soap11 + "Body", Call_)).ToString(), Encoding.UTF8, "text/xml")
        Content.Headers.Add("SOAPAction", """" & Ns.NamespaceName & "/" & Method & """")
        ' Every call goes as the SYSADMIN login written into the store.
        Dim Reply As String = Send(HttpMethod.Post, "WebServices/" & Service & ".asmx", Content, "admin@example:secret").Content.ReadAsStringAsync().Result
        ' A fault or a reply that is not XML throws here, in Parse or in Single.
        Return XElement.Parse(Reply).Descendants(Ns + (Method & "Response")).Single()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Shell(Path.Combine(Top, "stop.sh"))
    End Sub

End Class

''' <summary>
''' xUnit builds one BackEnd for all classes in this collection and disposes it, running stop.sh,
''' after the last of them.
''' </summary>
<CollectionDefinition("Back end")>
Public Class BackEndCollection
    Implements ICollectionFixture(Of BackEnd)
End Class

''' <summary>Reads a SOAP answer: its result, a field of an object it returns, and the objects of a list.</summary>
Public Module Answer
    <System.Runtime.CompilerServices.Extension>
    Public Function Result(ByVal Reply As XElement) As String
        Return Reply.Elements().First().Value
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function Field(ByVal Reply As XElement, ByVal Name As String) As String
        ' Matches by local name only, so the first such element anywhere in the reply wins.
        Return Reply.Descendants().First(Function(e) e.Name.LocalName = Name).Value
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function Items(ByVal Reply As XElement) As List(Of XElement)
        ' Only the ObjectList directly under the response is read; First throws if there is none.
        Return Reply.Elements().First(Function(e) e.Name.LocalName = "ObjectList").Elements().ToList()
    End Function
End Module
