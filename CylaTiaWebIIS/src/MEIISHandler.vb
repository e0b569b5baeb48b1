' Serves HTTP requests by rebuilding each one as raw HTTP/1.1 bytes, passing them to a native
' library, and writing the raw reply it returns into the ASP.NET response. MEIISHandler's
' synchronous path finishes at once, while its asynchronous path runs AsyncHttpRequest on a
' thread-pool thread. When the library returns an event-driven result, the reply bytes are an Id,
' and the request waits in AsyncRequestManager's shared dictionary until the library calls back
' with that Id. The callback then fetches the real reply and completes the request.
' AsyncHttpRequestState carries request bytes, reply bytes and result code through these steps.
Imports System
Imports System.Diagnostics
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Web
Imports System.Web.Hosting
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports System.Threading
Imports System.Web.Configuration

''' <summary>
''' Holds requests that got an event-driven result, keyed by the Id the library returned, until the
''' library calls back with that Id; registration and completion share one lock.
''' </summary>
Public Class AsyncRequestManager

    ''' <summary>
    ''' Fetches the late reply for an Id. The nonzero return becomes the result code, and the buffer
    ''' it points to is released with FreeHTTPResponse.
    ''' </summary>
    Private Declare Function GetEventResponseData Lib "HTTPMailLib.DLL" _
        Alias "GetEventResponseData" (ByVal Id As String, ByRef Response As IntPtr, ByRef ResponseLength As IntPtr) As Integer


    Private Declare Function FreeHTTPResponse Lib "HTTPMailLib.DLL" _
        Alias "FreeHTTPResponse" (ByVal Request As IntPtr) As Integer

    Private Shared _instance As AsyncRequestManager = Nothing
    Private Shared InstanceLock As New Object

    Public Shared Function getInstance() As AsyncRequestManager

        ' Created lazily, under a lock, so every pending request lives in this one instance's dictionary.
        SyncLock InstanceLock
            If _instance Is Nothing Then
                _instance = New AsyncRequestManager
            End If
        End SyncLock
        Return _instance
    End Function

    Private Sub New()
        IISDebugWriter.WriteDebugString("AsyncRequestManager Shared Constructor triggered")
    End Sub
    Private Sub Dispose()
        IISDebugWriter.WriteDebugString("AsyncRequestManager Shared Destructor triggered")
    End Sub

    ''' <summary>
    ''' Keyed by the ASCII Id the library returned; an entry is removed only after its request has
    ''' been completed.
    ''' </summary>
    Private Requests As New Dictionary(Of String, AsyncHttpRequest)
    Private PendingRequestLock As New Object

    ''' <summary>
    ''' Called from the thread-pool thread after an event-driven result. A duplicate Id makes Add
    ''' throw; the error is only logged, so the second request is not stored and only the first can
    ''' be completed by a callback.
    ''' </summary>
    Public Sub RegisterPendingRequest(ByVal Id As String, ByVal Request As AsyncHttpRequest)
        SyncLock PendingRequestLock
            Try
                Requests.Add(Id, Request)
                IISDebugWriter.WriteDebugString("Registered Request key: " & Id & ". Dictionary Length: " & Requests.Count)
            Catch ex As Exception
                IISDebugWriter.WriteDebugString("Exception Occured when registering Request key: " & Id & ". Error = " & ex.Message)
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Runs when the library calls back through the shared delegate. The whole body holds the same
    ''' lock as registration, so the response is written and the ASP.NET callback invoked while no
    ''' other completion or registration can run.
    ''' </summary>
    Public Sub EventResponseHandler(ByVal Id As String)
        SyncLock PendingRequestLock
            IISDebugWriter.WriteDebugString("EventResponseHandler called: " & Id)
            If Requests.ContainsKey(Id) = True Then
                IISDebugWriter.WriteDebugString("EventResponseHandler key found: " & Id)
                Dim ResponseLength As Integer
                Dim Response As IntPtr = Nothing
                Dim ResponseBuffer() As Byte = Nothing
                Dim Request As AsyncHttpRequest = Requests.Item(Id)

                Dim ResponseDataAvailable As Boolean = False
                Dim iReturn As Integer = 0

                Try
                    ' Reply data counts only when the call returns nonzero with a positive length;
                    ' otherwise the entry stays in the dictionary, so a later call for the same Id
                    ' can still complete it.
                    iReturn = GetEventResponseData(Id, Response, ResponseLength)
                    If iReturn <> 0 AndAlso ResponseLength > 0 Then
                        ReDim ResponseBuffer(ResponseLength - 1)
                        Runtime.InteropServices.Marshal.Copy(Response, ResponseBuffer, 0, ResponseLength)
                        ResponseDataAvailable = True
                    End If

                Catch ex As Exception     'We shouldn't progress any further here (...or WGR Deny rules can get messy)
                    EventLog.WriteEntry("CylaTia", "EventResponseHandler incurred an error")
                    Throw ex
                Finally
                    ' Runs after the copy or after a failure, so the native buffer is released
                    ' once either way, and ResponseBuffer keeps its own managed copy.
                    FreeHTTPResponse(Response)
                End Try

                If ResponseDataAvailable Then
                    ' The returned code replaces the one stored at registration, so
                    ' ProcessResponse decides from it whether the body is written.
                    Request.CompleteEventDrivenResponse(iReturn, ResponseBuffer)
                    Requests.Remove(Id)
                    IISDebugWriter.WriteDebugString("Pending request completed for key: " & Id & ". Item expunged, new Dictionary Length: " & Requests.Count)
                Else
                    IISDebugWriter.WriteDebugString("Response was not returned for key: " & Id)
                End If
            Else
                ' Unknown Ids are logged whether or not debug output is on, and nothing else
                ' happens.
                EventLog.WriteEntry("CylaTia", "Orphaned Key found: " & Id & ". Current Dictionary Length: " & Requests.Count)
            End If
        End SyncLock
    End Sub
End Class

''' <summary>
''' Serves as the IAsyncResult handed back to ASP.NET and as the worker for one request; its shared
''' members also serve the synchronous path, which uses no instance.
''' </summary>
Public Class AsyncHttpRequest
    Implements IAsyncResult

    Delegate Sub EventResponseHandlerDelegate(ByVal Id As String)


    Public Declare Function FreeHTTPResponse Lib "HTTPMailLib.DLL" _
        Alias "FreeHTTPResponse" (ByVal Request As IntPtr) As Integer
    ''' <summary>
    ''' The library may answer at once through Response and ResponseLength, or return an
    ''' event-driven code and later call Handler with an Id. MsgCmdPackPtr comes unchanged from
    ''' AsyncHttpRequestState.
    ''' </summary>
    Public Declare Function ProcessHTTPMessage Lib "HTTPMailLib.DLL" _
        Alias "ProcessHTTPMessage" (ByVal Request() As Byte, ByVal RequestLength As Integer, ByRef Response As IntPtr, ByRef ResponseLength As IntPtr, ByVal Handler As EventResponseHandlerDelegate, _
                                    Optional ByVal MsgCmdPackPtr As Int64 = 0) As Integer

    ''' <summary>
    ''' Kept in a shared field so the delegate handed to native code stays reachable for the
    ''' AppDomain's lifetime and is not collected while the library may still call it.
    ''' </summary>
    Private Shared EventResponseHandlerInstance As New EventResponseHandlerDelegate(AddressOf EventResponseHandler)

    Private Shared HeaderNameValueDelimiter As String = ": "
    Private Shared HeadersContentDelimiter As String = vbNewLine & vbNewLine

    Public Sub New(ByVal Callback As AsyncCallback, ByVal Context As HttpContext, ByVal AsyncState As Object)
        Me.Callback = Callback
        Me.Context = Context
        _AsyncState = AsyncState
        _IsCompleted = False
    End Sub
    ''' <summary>
    ''' Returns right after queueing, so BeginProcessRequest can hand this object back before any
    ''' work has run.
    ''' </summary>
    Public Sub StartAsyncWork()
        ThreadPool.QueueUserWorkItem(New System.Threading.WaitCallback(AddressOf ProcessAsyncHttpRequest), AsyncState)
    End Sub

    Private Sub ProcessAsyncHttpRequest(ByVal _State_NotUsed As Object)
        ' A failure here leaves an empty state, so the request is still completed, with a 500.
        Try
            Me.RequestState = New AsyncHttpRequestState(AssembleRequest(Context), 0)
            ProcessRequest(Context, Me.RequestState)
        Catch ex As Exception
            EventLog.WriteEntry("CylaTia", "ProcessAsyncHttpRequest incurred an error: " & ex.Message)
            Context.Response.StatusCode = 500
            Me.RequestState = New AsyncHttpRequestState(Nothing, 0)
        End Try

        ' With an event-driven result the reply bytes are the Id; for example, the bytes 65 66
        ' give the key "AB". The request is registered and this thread returns without invoking
        ' the callback, so the HTTP request stays open until EventResponseHandler completes it.
        If RequestState.Result = AsyncHttpRequestState.ProcessHttpMessageResponseCode.EventResponse Then
            If RequestState.Response IsNot Nothing Then
                Dim Id As String = Encoding.ASCII.GetString(RequestState.Response)
                AsyncRequestManager.getInstance.RegisterPendingRequest(Id, Me)
            Else
                EventLog.WriteEntry("CylaTia", "ProcessAsyncHttpRequest:: RequestState.Response Is Nothing")
                ' Without an Id no callback could ever find this request, so it is finished now
                ' with a 500.
                Context.Response.StatusCode = 500
                CompleteAsyncResponse()
            End If
        Else
            CompleteAsyncResponse()
        End If
    End Sub

    ''' <summary>
    ''' Called under AsyncRequestManager's lock with the late reply. The cast accepts any integer,
    ''' and only Complete and CompleteWithBinaryResponse make ProcessResponse write a body.
    ''' </summary>
    Public Sub CompleteEventDrivenResponse(ByVal Result As Integer, ByVal Response As Byte())
        Me.RequestState.Response = Response
        Me.RequestState.Result = CType(Result, AsyncHttpRequestState.ProcessHttpMessageResponseCode)
        CompleteAsyncResponse()
    End Sub

    Public Sub CompleteAsyncResponse()
        ' The response must be written before the callback runs, because ASP.NET ends the request
        ' once the callback is invoked. A response that can't be written is answered with a 500.
        Try
            ProcessResponse(Context, RequestState)
        Catch ex As Exception
            EventLog.WriteEntry("CylaTia", "CompleteAsyncResponse incurred an error: " & ex.Message)
            Context.Response.StatusCode = 500
        End Try
        ' Set before the callback so IsCompleted already reads True when ASP.NET calls
        ' EndProcessRequest.
        _IsCompleted = True
        Callback.Invoke(Me)
    End Sub

    ''' <summary>
    ''' Target of the shared delegate. The native callback carries only an Id, so completion goes
    ''' through the single manager instance rather than through a particular request.
    ''' </summary>
    Private Shared Sub EventResponseHandler(ByVal Id As String)
        AsyncRequestManager.getInstance.EventResponseHandler(Id)
    End Sub

    Private Callback As AsyncCallback
    Private Context As HttpContext
    Private RequestState As AsyncHttpRequestState
    Private _AsyncState As Object
    Private _IsCompleted As Boolean


    ''' <summary>
    ''' The synchronous path never registers with AsyncRequestManager, so an event-driven result
    ''' ends in InvalidOperationException and no reply is written. Any other result, including 0
    ''' from an unsupported URL, goes through ProcessResponse.
    ''' </summary>
    Public Shared Sub ProcessSyncHttpRequest(ByVal Context As HttpContext)
        Dim State As New AsyncHttpRequestState(AssembleRequest(Context), 0)
        ProcessRequest(Context, State)
        If State.Result = AsyncHttpRequestState.ProcessHttpMessageResponseCode.EventResponse Then
            Throw New InvalidOperationException
        Else
            ProcessResponse(Context, State)
        End If
    End Sub


    ''' <summary>
    ''' For a URL outside the accepted paths, UnSupported is written and State keeps Result 0 and no
    ''' Response, so ProcessResponse later adds nothing.
    ''' </summary>
    Public Shared Sub ProcessRequest(ByVal Context As HttpContext, ByVal State As AsyncHttpRequestState)

        Dim response As HttpResponse = Context.Response

        Dim sURL As String = Context.Request.Url.ToString

        If ServiceableURL(sURL) Then
            ProcessHTTPRequest(Context, State)
        Else
            response.Write("UnSupported")
        End If

    End Sub

    ''' <summary>
    ''' State arrives as Object and is cast back. The reply is copied into managed memory only for a
    ''' nonzero result with a positive length. Result is assigned only after the call returns, so if
    ''' the call throws, State keeps its earlier result.
    ''' </summary>
    Public Shared Sub ProcessHTTPRequest(ByVal Context As HttpContext, ByVal State As Object)

        Dim State_ As AsyncHttpRequestState = State
        Dim ptrResponse As IntPtr = Nothing
        Dim iResponseLength As Integer
        Dim result As Integer = 0

        Try
            result = ProcessHTTPMessage(State_.Request, State_.Request.Length, ptrResponse, iResponseLength, EventResponseHandlerInstance, State_.MessageCommandPtr)

            If result <> 0 AndAlso iResponseLength > 0 Then
                ReDim State_.Response(iResponseLength - 1)
                Runtime.InteropServices.Marshal.Copy(ptrResponse, State_.Response, 0, iResponseLength)
            End If

        Finally
            FreeHTTPResponse(ptrResponse)
        End Try

        State_.Result = result
    End Sub

    ''' <summary>
    ''' Turns the raw reply into the ASP.NET response: status line, headers, then body. A reply of
    ''' Nothing writes nothing at all.
    ''' </summary>
    Private Shared Sub ProcessResponse(ByVal Context As HttpContext, ByVal State As AsyncHttpRequestState)
        Dim response As HttpResponse = Context.Response

        Dim sResponse As String
        sResponse = ""

        If State.Response IsNot Nothing Then

            Dim HeaderBodySeparator As Byte() = New Byte(3) {Asc(vbCr), Asc(vbLf), Asc(vbCr), Asc(vbLf)}

            Dim body As Byte() = Nothing    'If there is an ContentBody.... it will go here...
            ' headerLength is the index of the first CR LF CR LF. For "HTTP/1.1 200 OK" CRLF "A:
            ' b" CRLF CRLF "XY" it is 21, so bodyStart is 25 and bodyLength is 2. A value of -1 or
            ' 0 treats the whole reply as headers with no body.
            Dim headerLength As Integer = FindSequenceInArray(State.Response, HeaderBodySeparator)

            If headerLength <= 0 Then
                'did not find HTTP message body
                sResponse = Encoding.ASCII.GetString(State.Response)
            Else
                sResponse = Encoding.ASCII.GetString(State.Response, 0, headerLength)
                Dim bodyStart As Integer = headerLength + HeaderBodySeparator.Length
                Dim bodyLength As Integer = State.Response.Length - bodyStart
                If bodyLength > 0 Then
                    ReDim body(bodyLength - 1)
                    Array.Copy(State.Response, bodyStart, body, 0, bodyLength)
                End If
            End If

            ' Empty entries are dropped, so Lines(0) is the status line and blank lines never
            ' reach the header loop.
            Dim Lines() As String = sResponse.Split(New String() {vbCr, vbLf, vbCrLf}, StringSplitOptions.RemoveEmptyEntries)

            Dim StatusLine As String = Lines(0)

            ' The code lies between the first and second spaces. For "HTTP/1.1 200 OK", codeStart
            ' is 9 and codeEnd is 12, giving code 200 and description "OK". Without a second space
            ' codeEnd is -1 and Substring throws, which the async path turns into a 500.
            Dim codeStart As Integer = StatusLine.IndexOf(" ") + 1
            Dim codeEnd As Integer = StatusLine.IndexOf(" ", codeStart)
            Dim codeLen As Integer = codeEnd - codeStart
            Dim responseCode As String = StatusLine.Substring(codeStart, codeLen)
            Dim responseCodeInt As Integer = Integer.Parse(responseCode)
            Dim responseDescriptionStartPos As Integer = codeEnd + 1
            Dim responseDescription As String = StatusLine.Substring(responseDescriptionStartPos)

            response.StatusCode = responseCodeInt
            response.StatusDescription = responseDescription

            ' The status line passes through this loop too, but it has no ": " and is skipped.
            ' delimPos must be above 0, so a line that starts with the delimiter is ignored.
            For Each CurrentLine As String In Lines

                Dim delimPos As Integer = CurrentLine.IndexOf(HeaderNameValueDelimiter)
                If delimPos > 0 Then
                    Dim Start As Integer = delimPos + HeaderNameValueDelimiter.Length
                    Dim name As String = CurrentLine.Substring(0, delimPos)
                    Dim value As String = CurrentLine.Substring(Start)

                    Select Case LCase(name)
                        Case "content-length"
                            'No need to write this header (the framework does this for us)
                            'Dont wanna send anything which could confuse (re-frame) the content.

                        Case "server"
                            'No need to let IIS control this header.  php5isapi.dll typically fiddles with this....
                            'Exchange via proxy could throw a wobbly over this (i.e. different values in push meta)
                            'Len checksum or content-length errors are common here...

                        Case Else
                            response.AddHeader(name, value)

                    End Select
                    'Debug:  Firefox does not like the "charset" of binary encoded data (that/be WBXML).
                    'Must explicitly set the charset param to NULL for firefox to treat as a file store.   
                    '   Not too sure what happens for a mime file (if anything at all)
                    If LCase(name) = "content-type" Then
                        ' Matching uses the lower-cased value, so
                        ' "application/vnd.ms-sync.multipart" clears the charset while
                        ' "text/plain" keeps it.
                        If value.ToLower.Contains(".wbxml") Or value.ToLower.Contains("ms-sync.multipart") Then        'Both WBXML & MS-sync MIME data...
                            response.Charset = Nothing
                        End If
                    End If
                End If
            Next

            If Not body Is Nothing Then
                ' The body is written only for Complete (1) or CompleteWithBinaryResponse (10);
                ' any other result code sends only status and headers.
                If State.Result = AsyncHttpRequestState.ProcessHttpMessageResponseCode.Complete Then
                    response.BinaryWrite(body)
                End If
                If State.Result = AsyncHttpRequestState.ProcessHttpMessageResponseCode.CompleteWithBinaryResponse Then
                    response.BinaryWrite(body)
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' A ".." anywhere in the full URL, query included, is refused before the path is checked; an
    ''' accepted URL contains one of three path fragments.
    ''' </summary>
    Private Shared Function ServiceableURL(ByRef sURL As String) As Boolean
        If sURL.Contains("..") Then Return False    'Hmmm, Do a check just make sure aliens/hackers arent playing with navigation in URLS.
        'NB: Pay heed to case and the direction of the slash (for IIS5 and IIS6 Compatibility).
        If URLMatches(sURL, "/Microsoft-Server-ActiveSync") Then Return True
        If URLMatches(sURL, "/SyncML") Then Return True
        If URLMatches(sURL, "/Autodiscover") Then Return True

        Return False
    End Function

    Private Shared Function URLMatches(ByRef sURL As String, sURLCondition As String) As Boolean
        Dim sURL_UpperCase As String = UCase(New Uri(sURL).AbsolutePath)
        ' Case-insensitive substring match in the URL's path; the host and query are not searched.
        Return sURL_UpperCase.Contains(UCase(sURLCondition))
    End Function

    ''' <summary>
    ''' Rebuilds the request as raw HTTP/1.1 bytes: request line, header lines, blank line, body. A
    ''' POST to RawUrl /SyncML/default.aspx?x=1 gives the line "POST /SyncML?x=1 HTTP/1.1", and the
    ''' version is always written as HTTP/1.1.
    ''' </summary>
    Private Shared Function AssembleRequest(ByVal Context As HttpContext) As Byte()
        Dim request As HttpRequest = Context.Request

        Dim RequestString As String = request.RawUrl.Replace("/default.aspx", "")
        Dim RequestURI As String = request.HttpMethod & " " & RequestString & " HTTP/1.1"

        Dim RequestHeaderLines As String = ""
        For Each Key As String In request.Headers.Keys
            Dim Value As String = request.Headers.Item(Key)
            ' Header lines are joined with CR LF and no trailing break, because
            ' HeadersContentDelimiter adds the closing blank line.
            If Not String.IsNullOrEmpty(RequestHeaderLines) Then RequestHeaderLines &= vbNewLine
            RequestHeaderLines &= Key & HeaderNameValueDelimiter & Value
        Next
        Dim RequestHeaders As String = RequestURI & vbNewLine & RequestHeaderLines & HeadersContentDelimiter

        Dim Content(CInt(request.InputStream.Length + RequestHeaders.Length)) As Byte

        ' ASCII encoding gives one byte per character, so the header string's length is also the
        ' byte offset where the body is read in.
        Encoding.ASCII.GetBytes(RequestHeaders, 0, RequestHeaders.Length, Content, 0)
        request.InputStream.Read(Content, RequestHeaders.Length, request.InputStream.Length)

        AssembleRequest = Content
    End Function

    ''' <summary>
    ''' Returns the index where the first full match of value starts in list, or -1 if list is
    ''' Nothing or nothing matches. The loop stops once fewer bytes remain than value holds, which
    ''' keeps list(x + y) in range. After a partial match the search resumes past the bytes already
    ''' matched.
    ''' </summary>
    Private Shared Function FindSequenceInArray(ByVal list() As Byte, ByVal value() As Byte) As Integer
        Dim numhits As Integer
        Dim x As Integer, y As Integer
        If (Not list Is Nothing) Then
            x = System.Array.IndexOf(list, value(0))
            While ((Not (x = -1)) AndAlso (((list.Length - x)) >= value.Length))
                numhits = 0
                For y = 0 To value.Length - 1
                    If (Not (value(y) = list((x + y)))) Then Exit For
                    numhits = (numhits + 1)
                Next
                If (numhits = value.Length) Then Return x
                x = System.Array.IndexOf(list, value(0), (x + numhits))
            End While
        End If
        Return -1
    End Function


    Private Shared Sub DebugResponseToFile(ByVal sFileName As String, ByVal sData As String)
        Dim fs As FileStream = Nothing
        Try
            fs = New FileStream(sFileName, FileMode.OpenOrCreate, FileAccess.Write)
            Dim w As New BinaryWriter(fs)
            w.Write(sData)
        Catch ex As Exception
            Console.WriteLine(ex.StackTrace)
        Finally
            If Not fs Is Nothing Then fs.Close()
        End Try
    End Sub

    Public ReadOnly Property AsyncState() As Object Implements System.IAsyncResult.AsyncState
        Get
            Return _AsyncState
        End Get
    End Property

    Public ReadOnly Property AsyncWaitHandle() As System.Threading.WaitHandle Implements System.IAsyncResult.AsyncWaitHandle
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Always False, because the work is queued to the thread pool and the callback never runs on
    ''' the caller's thread.
    ''' </summary>
    Public ReadOnly Property CompletedSynchronously() As Boolean Implements System.IAsyncResult.CompletedSynchronously
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsCompleted() As Boolean Implements System.IAsyncResult.IsCompleted
        Get
            Return _IsCompleted
        End Get
    End Property

End Class

''' <summary>
''' Carries one request through the pipeline: request bytes in, reply bytes and result code out,
''' plus a value passed unchanged to ProcessHTTPMessage.
''' </summary>
Public Class AsyncHttpRequestState

    Public Sub New(ByVal Request As Byte(), Optional ByVal MessageCommandPtr As Int64 = 0)
        Me.Request = Request
        Me.Response = Nothing
        Me.MessageCommandPtr = MessageCommandPtr
    End Sub

    ''' <summary>
    ''' Codes the library returns. Result may also hold other integers, such as 0 from an
    ''' unsupported URL or a failed call.
    ''' </summary>
    Public Enum ProcessHttpMessageResponseCode As Integer
        Complete = 1
        CompleteWithBinaryResponse = 10
        EventResponse = 11
    End Enum

    Private _Request As Byte()
    Private _Response As Byte() = Nothing
    Private _Result As ProcessHttpMessageResponseCode

    Private _MessageCommandPtr As Long

    Public Property Request() As Byte()
        Get
            Return Me._Request
        End Get
        Set(ByVal value As Byte())
            Me._Request = value
        End Set
    End Property


    Public Property Response() As Byte()
        Get
            Return Me._Response
        End Get
        Set(ByVal value As Byte())
            Me._Response = value
        End Set
    End Property

    Public Property Result() As ProcessHttpMessageResponseCode
        Get
            Return Me._Result
        End Get
        Set(ByVal value As ProcessHttpMessageResponseCode)
            Me._Result = value
        End Set
    End Property

    Public Property MessageCommandPtr() As Long
        Get
            Return Me._MessageCommandPtr
        End Get
        Set(ByVal value As Long)
            Me._MessageCommandPtr = value
        End Set
    End Property
End Class

Public Class MEIISHandler
    Implements System.Web.IHttpAsyncHandler


    ''' <summary>
    ''' Handle request via Sync Delegate (.net Framework)
    ''' </summary>
    ''' <param name="context"></param>
    ''' <remarks></remarks>
    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        ' us this pair of function (Sync)
        AsyncHttpRequest.ProcessSyncHttpRequest(context)
    End Sub

    ''' <summary>
    ''' Handle request via Async Delegate (.net Framework)
    ''' </summary>
    ''' <param name="context"></param>
    ''' <param name="cb"></param>
    ''' <param name="extraData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BeginProcessRequest(ByVal context As System.Web.HttpContext, ByVal cb As System.AsyncCallback, ByVal extraData As Object) As System.IAsyncResult Implements System.Web.IHttpAsyncHandler.BeginProcessRequest

        'create/start Async call
        Dim Request As New AsyncHttpRequest(cb, context, extraData)
        Request.StartAsyncWork()
        'return async
        Return Request

    End Function
    ''' <summary>
    ''' Left empty because the response is already written before the callback that leads ASP.NET
    ''' here.
    ''' </summary>
    Public Sub EndProcessRequest(ByVal result As System.IAsyncResult) Implements System.Web.IHttpAsyncHandler.EndProcessRequest

    End Sub


    ''' <summary>
    ''' Property Handler to determine if the default instance of the handler can be reused for other requests.
    ''' Attempts to return FALSE for Legacy IIS 5.   (the G/C will collect the AppDomain as soon as the PDU lifetime ends....  providing different module lifecycle from IIS 6).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property
End Class

''' <summary>
''' Creating the shared instance registers it with the hosting environment, and Stop undoes that
''' registration.
''' </summary>
Public Class MERegisteredObject
    Implements IRegisteredObject

    Private Shared _Instance As New MERegisteredObject
    Public Shared ReadOnly Property Instance() As MERegisteredObject
        Get
            Return _Instance
        End Get
    End Property


    Private Sub New()
        ' This Try also covers the registry read in DebugEnabled, which sits outside
        ' WriteDebugString's own handler, so a failed read cannot stop registration.
        Try
            IISDebugWriter.WriteDebugString("IISModule registered with hosting environment", "IRegisteredObject")
        Catch ex As Exception
        End Try
        HostingEnvironment.RegisterObject(Me)
    End Sub

    'The host will call Stop before the app domain is shut down
    Public Sub [Stop](ByVal immediate As Boolean) Implements System.Web.Hosting.IRegisteredObject.Stop
        Try
            IISDebugWriter.WriteDebugString("IISModule received stop request", "IRegisteredObject")
        Catch ex As Exception
        End Try

        ' Unregisters whether immediate is True or False; pending requests in AsyncRequestManager
        ' are left untouched.
        HostingEnvironment.UnregisterObject(Me)

    End Sub

End Class
