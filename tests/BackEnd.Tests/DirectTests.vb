Imports System.IO
Imports System.Web
Imports CylaTia.Web.IIS
Imports FenlaRex
Imports Xunit

' Direct calls into the first commit's code; the native HTTPMailLib stand-in is found through
' LD_LIBRARY_PATH, as the README's test command sets it.
Public Class DirectTests

    <Fact>
    Public Sub ItemPropertyManagerSetsGetsAndErases()
        Dim Props() As ItemProperty = {}
        ItemPropertyManager.SetProp(Props, "Colour", "Red")
        ItemPropertyManager.SetProp(Props, "Size", "Large")
        ItemPropertyManager.SetProp(Props, "Colour", "Blue")
        Assert.Equal(2, Props.Length)
        Assert.Equal("Blue", ItemPropertyManager.GetProp(Props, "Colour"))
        ItemPropertyManager.EraseProp(Props, "Colour")
        Assert.Null(ItemPropertyManager.GetProp(Props, "Colour"))
        Assert.Equal("Large", ItemPropertyManager.GetProp(Props, "Size"))
    End Sub

    ' A response made from a TextWriter keeps no binary body, so the stand-in's answer is seen in
    ' its Content-Type: text/plain for a request without one, where the response's default is text/html.
    Private Shared Function ContentTypeAnswered(ByVal Url As String) As String
        Dim Context As New HttpContext(New HttpRequest("", Url, New Uri(Url).Query.TrimStart("?"c)), New HttpResponse(New StringWriter))
        Call New MEIISHandler().ProcessRequest(Context)
        Return Context.Response.ContentType
    End Function

    <Fact>
    Public Sub SynchronousPathAnswersAndRefusesADeferredPing()
        MEIISModule.ME_Init()
        Try
            Assert.Equal("text/plain", ContentTypeAnswered("http://localhost/Microsoft-Server-ActiveSync?Cmd=Sync"))
            Assert.Throws(Of InvalidOperationException)(Sub() ContentTypeAnswered("http://localhost/Microsoft-Server-ActiveSync?Cmd=Ping"))
        Finally
            MEIISModule.ME_UnInit()
        End Try
    End Sub

    <Fact>
    Public Sub NativeLibraryIsReleasedByTheLastUser()
        MEIISModule.ME_Init()
        MEIISModule.ME_Init()
        MEIISModule.ME_UnInit()
        Assert.Equal("text/plain", ContentTypeAnswered("http://localhost/SyncML"))
        MEIISModule.ME_UnInit()
        Assert.Equal("text/html", ContentTypeAnswered("http://localhost/SyncML"))
    End Sub

End Class
