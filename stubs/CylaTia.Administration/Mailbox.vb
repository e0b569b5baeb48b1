' Replacement for the mail server's administration library: see StoredObject.vb.
Public Class Mailbox
    Inherits StoredObject

    Public Property Postoffice As String = ""
    Public Property MailboxName As String = ""
    Public Property Status As Long = -1
    Public Property Size As Long = -1
    Public Property Limit As Long = -1
    Public Property RedirectStatus As Long = -1
    Public Property RedirectAddress As String = ""

    Public Function AddMailbox() As Long
        Return AddItem("Postoffice", "MailboxName")
    End Function

    Public Function GetMailbox() As Long
        Return FindFirst()
    End Function

    Public Function FindFirstMailbox() As Long
        Return FindFirst()
    End Function

    Public Function FindNextMailbox() As Long
        Return FindNext()
    End Function

    Public Function EditMailbox(ByVal NewPostoffice As String, ByVal NewMailboxName As String, ByVal NewRedirectAddress As String, ByVal NewRedirectStatus As Long, ByVal NewStatus As Long, ByVal NewLimit As Long, ByVal NewSize As Long) As Long
        Return EditItem("Postoffice", NewPostoffice, "MailboxName", NewMailboxName, "RedirectAddress", NewRedirectAddress, "RedirectStatus", NewRedirectStatus, "Status", NewStatus, "Limit", NewLimit, "Size", NewSize)
    End Function

    Public Function RemoveMailbox() As Long
        Return RemoveItem()
    End Function

    Public Function GetQuota() As Long
        If FindFirst() = 1 Then Return Limit
        Return 0
    End Function

    Public Function GetSize() As Long
        If FindFirst() = 1 Then Return Size
        Return 0
    End Function

    ''' <summary>The auto responder's message: its header, a blank line and its body.</summary>
    Public Function GetAutoResponderContents() As String
        If FindFirst() <> 1 Then Return ""
        Return GetExtra("AutoResponderHeader", "") & vbCrLf & vbCrLf & GetExtra("AutoResponderBody", "")
    End Function

    ''' <summary>The Subject line of the auto responder's header.</summary>
    Public Function GetAutoResponderSubject() As String
        For Each Line As String In Split(GetExtra("AutoResponderHeader", ""), vbCrLf)
            If Line.StartsWith("Subject:", StringComparison.OrdinalIgnoreCase) Then Return Line.Substring(8).Trim()
        Next
        Return ""
    End Function

    Public Function GetAutoResponderStatus() As Long
        Return CLng(GetExtra("AutoResponderStatus", "0"))
    End Function

    Public Function SetAutoResponderContents(ByVal Header As String, ByVal Body As String) As Long
        Return EditItem("AutoResponderHeader", Header, "AutoResponderBody", Body)
    End Function

    Public Function SetAutoResponderStatus(ByVal Enabled As Boolean) As Long
        Return EditItem("AutoResponderStatus", If(Enabled, 1, 0))
    End Function

    Public Function GetAutoSignatureStatus(ByVal Postoffice As String, ByVal MailboxName As String) As Long
        Return CLng(Named(Postoffice, MailboxName).GetExtra("AutoSignatureStatus", "0"))
    End Function

    Public Function SetAutoSignatureStatus(ByVal Postoffice As String, ByVal MailboxName As String, ByVal Status As Long) As Long
        Return Named(Postoffice, MailboxName).EditItem("AutoSignatureStatus", Status)
    End Function

    Public Function GetSignature(ByVal Postoffice As String, ByVal MailboxName As String) As String
        Return Named(Postoffice, MailboxName).GetExtra("Signature", "")
    End Function

    Public Function SetSignature(ByVal Postoffice As String, ByVal MailboxName As String, ByVal Signature As String) As Long
        Return Named(Postoffice, MailboxName).EditItem("Signature", Signature)
    End Function

    ''' <summary>A named text kept with the mailbox (such as DisplayName or ReplyAddress), or DefaultValue.</summary>
    Public Function GetMailboxStringValue(ByVal Name As String, ByVal DefaultValue As String) As String
        Return GetExtra(Name, DefaultValue)
    End Function

    ''' <summary>This object, set to find the named mailbox.</summary>
    Private Function Named(ByVal Postoffice As String, ByVal MailboxName As String) As Mailbox
        Me.Postoffice = Postoffice
        Me.MailboxName = MailboxName
        Return Me
    End Function

End Class
