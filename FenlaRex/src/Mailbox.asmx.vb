Imports System.Web.Services

''' <summary>
''' Most web methods here build a fresh administration Mailbox, set Postoffice and MailboxName as
''' its key, reset the other fields to -1 or an empty string under "Clean", make one call on it and
''' return that call's result. The two auto signature methods skip the reset and pass the names as
''' call arguments instead.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://webadmin.example/FenlaRex/Mailbox")> _
Public Class Mailbox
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
    ''' Releases the designer container only on an explicit dispose, then lets the base class
    ''' finish.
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
    ''' Returns 0 without adding when GetMailbox already reports 1 for the name; otherwise the
    ''' outcome is that of the administration AddMailbox call.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
        "Add a new Mailbox. A Status value of 1 will enable the Mailbox, while a Status value of 0 will disable it. " & _
        "Returns 1 if the Mailbox was successfully created, otherwise returns 0 if it cannot be created.")> _
    Public Function AddMailbox(ByVal Postoffice As String, ByVal MailboxName As String, _
        ByVal Status As Long, ByVal Limit As Long, ByVal RedirectStatus As Long, ByVal RedirectAddress As String) As Long
        Dim c As New CylaTia.Administration.Mailbox
        'Clean
        c.Postoffice = Postoffice
        c.MailboxName = MailboxName
        c.Status = -1
        c.RedirectStatus = -1
        c.RedirectAddress = ""
        ' Size is -4 during this lookup, as in ListMailbox, while the other methods here use -1.
        c.Size = -4
        c.Limit = -1
        'Ensure that it doesn't already exist
        If (c.GetMailbox = 1) Then
            AddMailbox = 0
            Exit Function
        End If
        ' Status outside 0..1 is stored as 0, so 5 or -1 creates a disabled mailbox; Limit and the
        ' redirect values are passed through unchecked.
        If Status < 0 Or Status > 1 Then
            c.Status = 0
        Else
            c.Status = Status
        End If
        ' Size is set to 0 for the new mailbox, replacing the lookup value.
        c.Size = 0
        c.Limit = Limit
        c.RedirectStatus = RedirectStatus
        c.RedirectAddress = RedirectAddress
        AddMailbox = c.AddMailbox
        c = Nothing
    End Function

    ''' <summary>
    ''' Existence check only: the object filled by GetMailboxObjectProperties is dropped and just
    ''' its return code comes back.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
        "Get an existing Mailbox. Returns 1 if the Mailbox exists, otherwise returns 0.")> _
    Public Function GetMailbox(ByVal Postoffice As String, ByVal MailboxName As String) As Long
        Dim ObjectProperties As CylaTia.Administration.Mailbox = Nothing
        GetMailbox = GetMailboxObjectProperties(Postoffice, MailboxName, ObjectProperties)
    End Function

    ''' <summary>
    ''' The ByRef argument is replaced by a new object rather than edited, so whatever the caller
    ''' passed is ignored; afterwards it holds the fields GetMailbox left on it, and the return
    ''' value is GetMailbox's code.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
        "Gets the Properties of a Mailbox")> _
    Public Function GetMailboxObjectProperties(ByVal Postoffice As String, ByVal MailboxName As String, _
                                               ByRef ObjectProperties As CylaTia.Administration.Mailbox) As Long
        ObjectProperties = New CylaTia.Administration.Mailbox
        'Clean
        ObjectProperties.Postoffice = Postoffice
        ObjectProperties.MailboxName = MailboxName
        ObjectProperties.Status = -1
        ObjectProperties.Size = -1
        ObjectProperties.Limit = -1
        ObjectProperties.RedirectStatus = -1
        ObjectProperties.RedirectAddress = ""
        GetMailboxObjectProperties = ObjectProperties.GetMailbox()
    End Function

    ''' <summary>
    ''' Pages through matches in the order FindFirstMailbox and FindNextMailbox yield them: the
    ''' first Top are skipped, the next MaxLength are kept, and MaxLength -1 means no cap. With Top
    ''' 10 and MaxLength 5, matches 11 to 15 are kept and reaching a 16th returns 2, while fewer
    ''' than 16 matches return 1. With no first match, 0 is returned and ObjectList is left as
    ''' passed in.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
        "Returns a list of Mailbox Objects. Returns 0 if failure, 1 if complete, 2 if partial return")> _
    Public Function ListMailbox(ByRef ObjectList() As CylaTia.Administration.Mailbox, _
                                ByVal Postoffice As String, _
                                ByVal Top As Long, ByVal MaxLength As Long) As Long

        Dim ReturnCode As Long = 0

        Dim c As CylaTia.Administration.Mailbox
        Dim MailboxList As System.Collections.Generic.List(Of CylaTia.Administration.Mailbox)
        MailboxList = New System.Collections.Generic.List(Of CylaTia.Administration.Mailbox)
        c = New CylaTia.Administration.Mailbox
        'Clean
        c.Postoffice = Postoffice
        c.MailboxName = ""
        c.Status = -1
        c.Size = -4
        c.Limit = -1
        c.RedirectStatus = -1
        c.RedirectAddress = ""

        Dim Cnt As Long = 0
        If (c.FindFirstMailbox = 1) Then
            ReturnCode = 1
            Do
                ' Cnt is the 1-based position of the match now held in c.
                Cnt += 1
                ' Exceeding Top + MaxLength means at least one more match exists, so the result is
                ' marked partial; MaxLength 0 gives an empty list with code 2.
                If MaxLength <> -1 And Cnt > (Top + MaxLength) Then
                    ReturnCode = 2
                    Exit Do
                End If
                If Cnt > Top Then
                    ' A clone is stored because c itself is reset and refilled by the next
                    ' FindNextMailbox.
                    MailboxList.Add(c.Clone())
                End If
                'Clean
                c.Postoffice = Postoffice
                c.MailboxName = ""
                c.Status = -1
                c.Size = -4
                c.Limit = -1
                c.RedirectStatus = -1
                c.RedirectAddress = ""
            Loop While c.FindNextMailbox = 1
            ObjectList = MailboxList.ToArray
        End If
        ListMailbox = ReturnCode
    End Function

    ''' <summary>
    ''' The administration RemoveMailbox call alone decides the result; no existence check is made
    ''' here.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
        "Remove an existing Mailbox. Returns 1 if the Mailbox was successfully removed, otherwise returns 0.")> _
   Public Function RemoveMailbox(ByVal Postoffice As String, ByVal MailboxName As String) As Long
        Dim c As New CylaTia.Administration.Mailbox
        'Clean
        c.Postoffice = Postoffice
        c.MailboxName = MailboxName
        c.Status = -1
        c.Size = -1
        c.Limit = -1
        c.RedirectStatus = -1
        c.RedirectAddress = ""
        RemoveMailbox = c.RemoveMailbox
        c = Nothing
    End Function

    ''' <summary>
    ''' The mailbox to change is the one keyed on c by Postoffice and MailboxName; only NewStatus is
    ''' normalised, so a value outside 0..1 becomes 0 and the other values go through unchanged.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
      "Edit an existing Mailbox.")> _
   Public Function EditMailbox(ByVal Postoffice As String, ByVal MailboxName As String, _
            ByVal NewMailboxName As String, ByVal NewStatus As Long, ByVal NewSize As Long, _
            ByVal NewLimit As Long, ByVal NewRedirectStatus As Long, ByVal NewRedirectAddress As String) As Long
        Dim c As New CylaTia.Administration.Mailbox
        'Clean
        c.Postoffice = Postoffice
        c.MailboxName = MailboxName
        c.Status = -1
        c.Size = -1
        c.Limit = -1
        c.RedirectStatus = -1
        c.RedirectAddress = ""
        'Make sure we are OK
        If NewStatus < 0 Or NewStatus > 1 Then
            NewStatus = 0
        End If
        ' Arguments go in the order postoffice, new name, redirect address, redirect status,
        ' status, limit, size, which differs from this method's own parameter order, so keep the
        ' mapping when changing either side.
        EditMailbox = c.EditMailbox(Postoffice, _
                                        NewMailboxName, _
                                        NewRedirectAddress, _
                                        NewRedirectStatus, _
                                        NewStatus, _
                                        NewLimit, NewSize)
        c = Nothing
    End Function

    ''' <summary>
    ''' Returns the contents string exactly as the administration object gives it.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
        "Get the Auto Responder contents.")> _
    Public Function GetAutoResponderContents(ByVal Postoffice As String, ByVal MailboxName As String) As String
        Dim c As New CylaTia.Administration.Mailbox
        'Clean
        c.Postoffice = Postoffice
        c.MailboxName = MailboxName
        c.Status = -1
        c.Size = -1
        c.Limit = -1
        c.RedirectStatus = -1
        c.RedirectAddress = ""
        'Get contents
        GetAutoResponderContents = c.GetAutoResponderContents
        c = Nothing
    End Function

    ''' <summary>
    ''' The value of the administration call is passed through with no mapping onto 0 or 1.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
    "Get the Auto Responder status. Returns 1 if enabled, otherwise returns 0.")> _
   Public Function GetAutoResponderStatus(ByVal Postoffice As String, ByVal MailboxName As String) As Long
        Dim c As New CylaTia.Administration.Mailbox
        'Clean
        c.Postoffice = Postoffice
        c.MailboxName = MailboxName
        c.Status = -1
        c.Size = -1
        c.Limit = -1
        c.RedirectStatus = -1
        c.RedirectAddress = ""
        'Get the responder status
        GetAutoResponderStatus = c.GetAutoResponderStatus
        c = Nothing
    End Function

    ''' <summary>
    ''' Same keyed lookup as the contents getter, returning the subject string.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
    "Get the Auto Responder subject.")> _
  Public Function GetAutoResponderSubject(ByVal Postoffice As String, ByVal MailboxName As String) As String
        Dim c As New CylaTia.Administration.Mailbox
        'Clean
        c.Postoffice = Postoffice
        c.MailboxName = MailboxName
        c.Status = -1
        c.Size = -1
        c.Limit = -1
        c.RedirectStatus = -1
        c.RedirectAddress = ""
        'Get the responder subject
        GetAutoResponderSubject = c.GetAutoResponderSubject
        c = Nothing
    End Function

    ''' <summary>
    ''' Unlike the keyed methods, sets no fields on c and passes Account and Mailbox straight to the
    ''' call; inside this method the parameter Mailbox is a string that shadows the class name.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
        "Get the Auto Signature status. Returns 1 if enabled, otherwise returns 0.")> _
   Public Function GetAutoSignatureStatus(ByVal Account As String, ByVal Mailbox As String) As Long
        Dim c As New CylaTia.Administration.Mailbox
        'Get the Auto Signature status
        GetAutoSignatureStatus = c.GetAutoSignatureStatus(Account, Mailbox)
        c = Nothing
    End Function


    ''' <summary>
    ''' The quota, like the size below, comes back as the Long the administration object returns,
    ''' with no conversion here.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
        "Get the mailbox quota.")> _
    Public Function GetQuota(ByVal Postoffice As String, ByVal MailboxName As String) As Long
        Dim c As New CylaTia.Administration.Mailbox
        'Clean
        c.Postoffice = Postoffice
        c.MailboxName = MailboxName
        c.Status = -1
        c.Size = -1
        c.Limit = -1
        c.RedirectStatus = -1
        c.RedirectAddress = ""
        'Get quota
        GetQuota = c.GetQuota
        c = Nothing
    End Function

    ''' <summary>
    ''' The names go both into c's key fields and into the call's arguments.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
      "Get the signature.")> _
    Public Function GetSignature(ByVal Postoffice As String, ByVal MailboxName As String) As String
        Dim c As New CylaTia.Administration.Mailbox
        'Clean
        c.Postoffice = Postoffice
        c.MailboxName = MailboxName
        c.Status = -1
        c.Size = -1
        c.Limit = -1
        c.RedirectStatus = -1
        c.RedirectAddress = ""
        GetSignature = c.GetSignature(Postoffice, MailboxName)
        c = Nothing
    End Function


    <System.Web.Services.WebMethod(Description:= _
       "Get the current size of the mailbox.")> _
    Public Function GetSize(ByVal Postoffice As String, ByVal MailboxName As String) As Long
        Dim c As New CylaTia.Administration.Mailbox
        'Clean
        c.Postoffice = Postoffice
        c.MailboxName = MailboxName
        c.Status = -1
        c.Size = -1
        c.Limit = -1
        c.RedirectStatus = -1
        c.RedirectAddress = ""
        'Get size
        GetSize = c.GetSize()
        c = Nothing
    End Function

    ''' <summary>
    ''' Header and MessageBody are stored as given; SetAutoResponderDetails below builds such a
    ''' header from the mailbox's settings.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
     "Set the Auto Responder message.")> _
  Public Function SetAutoResponderContents(ByVal Postoffice As String, ByVal MailboxName As String, _
           ByVal Header As String, ByVal MessageBody As String) As Long
        Dim c As New CylaTia.Administration.Mailbox
        'Clean
        c.Postoffice = Postoffice
        c.MailboxName = MailboxName
        c.Status = -1
        c.Size = -1
        c.Limit = -1
        c.RedirectStatus = -1
        c.RedirectAddress = ""
        'Set the contents
        SetAutoResponderContents = c.SetAutoResponderContents(Header, MessageBody)
        c = Nothing
    End Function

    ''' <summary>
    ''' Builds a header block of From, Subject and Reply-To lines joined by CRLF, then stores it
    ''' with the body through SetAutoResponderContents.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
  "Set Basic Auto Responder Details using the Subject and Message Body.")> _
    Public Function SetAutoResponderDetails(ByVal Postoffice As String, ByVal MailboxName As String, _
            ByVal Subject As String, ByVal MessageBody As String) As Long
        Dim c As New CylaTia.Administration.Mailbox
        'Clean
        c.Postoffice = Postoffice
        c.MailboxName = MailboxName
        c.Status = -1
        c.Size = -1
        c.Limit = -1
        c.RedirectStatus = -1
        c.RedirectAddress = ""
        Dim Header As String
        'Get the reply address
        Dim ReplyAddress As String
        Dim DisplayName As String
        ' The mailbox's own ReplyAddress value is used first; an empty value triggers the address
        ' map lookup below.
        ReplyAddress = c.GetMailboxStringValue("ReplyAddress", "")
        Dim MapName As String
        If ReplyAddress.Length = 0 Then
            Dim ad As New CylaTia.Administration.AddressMap
            'Get the address for the virtusertable
            ad.Account = Postoffice
            ' Looks for the map whose destination is the mailbox written as
            ' [SF:postoffice/mailbox], with source, scope and status reset.
            ad.DestinationAddress = "[SF:" & Postoffice & "/" & MailboxName & "]"
            ad.SourceAddress = ""
            ad.Scope = ""
            ad.Status = -1
            If ad.GetAddressMap() = 1 Then
                'Found....
                MapName = Replace(ad.SourceAddress, "[SMTP:", "")
                MapName = Trim(Replace(MapName, "]", ""))
                ReplyAddress = MapName
            End If
        End If
        DisplayName = c.GetMailboxStringValue("DisplayName", "")
        ' Len treats Nothing as zero, so a missing display name gives a bare From address,
        ' otherwise From: "Name" <address>.
        If Len(DisplayName) = 0 Then
            Header = "From: " & ReplyAddress
        Else
            Header = "From: """ & DisplayName & """ <" & ReplyAddress & ">"
        End If
        ' Reply-To always carries the angle-bracketed reply address, even when that address is
        ' empty.
        Header &= vbCrLf & "Subject: " & Subject
        Header &= vbCrLf & "Reply-To: <" & ReplyAddress & ">"
        'Set the contents
        SetAutoResponderDetails = c.SetAutoResponderContents(Header, MessageBody)
        c = Nothing
    End Function

    ''' <summary>
    ''' Only exactly 1 enables; any other value, such as 2 or -1, disables.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
     "Set the Auto Responder status. A Status value of 1 represents enabled, " & _
     "whilst 0 represents disabled.")> _
  Public Function SetAutoResponderStatus(ByVal Postoffice As String, ByVal MailboxName As String, _
             ByVal Status As Long) As Long
        Dim c As New CylaTia.Administration.Mailbox
        'Clean
        c.Postoffice = Postoffice
        c.MailboxName = MailboxName
        c.Status = -1
        c.Size = -1
        c.Limit = -1
        c.RedirectStatus = -1
        c.RedirectAddress = ""
        'Set the Auto Responder status
        If Status = 1 Then
            SetAutoResponderStatus = c.SetAutoResponderStatus(True)
        Else
            SetAutoResponderStatus = c.SetAutoResponderStatus(False)
        End If
        c = Nothing
    End Function

    ''' <summary>
    ''' Status goes to the administration call unchanged, with no 0..1 check and no keyed fields set
    ''' on c.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
     "Set the Auto Responder status. A Status value of 1 represents enabled, " & _
     "whilst 0 represents disabled.")> _
  Public Function SetAutoSignatureStatus(ByVal Account As String, ByVal MailboxName As String, _
             ByVal Status As Long) As Long
        Dim c As New CylaTia.Administration.Mailbox
        'Set the Auto Signature status
        SetAutoSignatureStatus = c.SetAutoSignatureStatus(Account, MailboxName, Status)
        c = Nothing
    End Function

    ''' <summary>
    ''' As with GetSignature, the names are set on c and also passed as call arguments.
    ''' </summary>
    <System.Web.Services.WebMethod(Description:= _
      "Set the signature.")> _
    Public Function SetSignature(ByVal Postoffice As String, ByVal MailboxName As String, _
            ByVal NewSignature As String) As Long
        Dim c As New CylaTia.Administration.Mailbox
        'Clean
        c.Postoffice = Postoffice
        c.MailboxName = MailboxName
        c.Status = -1
        c.Size = -1
        c.Limit = -1
        c.RedirectStatus = -1
        c.RedirectAddress = ""
        'Set the contents
        SetSignature = c.SetSignature(Postoffice, MailboxName, NewSignature)
        c = Nothing
    End Function


End Class
