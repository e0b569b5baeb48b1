' Replacement for the mail server's administration library: see StoredObject.vb.
Public Class List
    Inherits StoredObject

    Public Property AccountName As String = ""
    Public Property ListName As String = ""
    Public Property Description As String = ""
    Public Property ListStatus As Long = -1
    Public Property ListType As Long = -1
    Public Property ModeratorAddress As String = ""
    Public Property ListAddress As String = ""

    Public Function AddList() As Long
        Return AddItem("AccountName", "ListName")
    End Function

    Public Function GetList() As Long
        Return FindFirst()
    End Function

    Public Function FindFirstList() As Long
        Return FindFirst()
    End Function

    Public Function FindNextList() As Long
        Return FindNext()
    End Function

    Public Function EditList(ByVal NewDescription As String, ByVal NewAccountName As String, ByVal NewListName As String, ByVal NewListType As Long, ByVal NewStatus As Long, _
            ByVal NewHeaderAnnotationStatus As Long, ByVal NewHeaderAnnotation As String, ByVal NewFooterAnnotationStatus As Long, ByVal NewFooterAnnotation As String, _
            ByVal NewModeratorAddress As String, ByVal NewListAddress As String, ByVal NewSubscribeMessageFileStatus As Long, ByVal NewSubscribeMessageFile As String, _
            ByVal NewUnsubscribeMessageFileStatus As Long, ByVal NewUnsubscribeMessageFile As String, ByVal NewSubjectSuffixStatus As Long, ByVal NewSubjectSuffix As String, _
            ByVal NewSubjectPrefixStatus As Long, ByVal NewSubjectPrefix As String, ByVal NewOwner As String, ByVal NewHelpMessageFileStatus As Long, ByVal NewHelpMessageFile As String, _
            ByVal NewRemovalMessageFileStatus As Long, ByVal NewRemovalMessageFile As String, ByVal NewReplyToMode As Long, ByVal NewMaxMessageSize As Long, _
            ByVal NewPostingMode As Long, ByVal NewSubscriptionMode As Long, ByVal NewAuthenticationMode As Long, ByVal NewPassword As String, ByVal NewDigestMode As Long, _
            ByVal NewDigestMailbox As String, ByVal NewDigestAnnotationMode As Long, ByVal NewDigestAttachmentMode As Long, ByVal NewDigestMessageSeparationMode As Long, _
            ByVal NewDigestSchedulingStatus As Long, ByVal NewDigestSchedulingMode As Long, ByVal NewDigestSchedulingInterval As Long, ByVal NewFromAddressMode As Long) As Long
        Return EditItem("Description", NewDescription, "AccountName", NewAccountName, "ListName", NewListName, "ListType", NewListType, "ListStatus", NewStatus, _
            "HeaderAnnotationStatus", NewHeaderAnnotationStatus, "HeaderAnnotation", NewHeaderAnnotation, "FooterAnnotationStatus", NewFooterAnnotationStatus, "FooterAnnotation", NewFooterAnnotation, _
            "ModeratorAddress", NewModeratorAddress, "ListAddress", NewListAddress, "SubscribeMessageFileStatus", NewSubscribeMessageFileStatus, "SubscribeMessageFile", NewSubscribeMessageFile, _
            "UnsubscribeMessageFileStatus", NewUnsubscribeMessageFileStatus, "UnsubscribeMessageFile", NewUnsubscribeMessageFile, "SubjectSuffixStatus", NewSubjectSuffixStatus, "SubjectSuffix", NewSubjectSuffix, _
            "SubjectPrefixStatus", NewSubjectPrefixStatus, "SubjectPrefix", NewSubjectPrefix, "Owner", NewOwner, "HelpMessageFileStatus", NewHelpMessageFileStatus, "HelpMessageFile", NewHelpMessageFile, _
            "RemovalMessageFileStatus", NewRemovalMessageFileStatus, "RemovalMessageFile", NewRemovalMessageFile, "ReplyToMode", NewReplyToMode, "MaxMessageSize", NewMaxMessageSize, _
            "PostingMode", NewPostingMode, "SubscriptionMode", NewSubscriptionMode, "AuthenticationMode", NewAuthenticationMode, "Password", NewPassword, "DigestMode", NewDigestMode, _
            "DigestMailbox", NewDigestMailbox, "DigestAnnotationMode", NewDigestAnnotationMode, "DigestAttachmentMode", NewDigestAttachmentMode, "DigestMessageSeparationMode", NewDigestMessageSeparationMode, _
            "DigestSchedulingStatus", NewDigestSchedulingStatus, "DigestSchedulingMode", NewDigestSchedulingMode, "DigestSchedulingInterval", NewDigestSchedulingInterval, "FromAddressMode", NewFromAddressMode)
    End Function

    Public Function RemoveList() As Long
        Return RemoveItem()
    End Function

    ''' <summary>The header text is the list's header annotation, which EditList sets too.</summary>
    Public Function GetHeader(ByVal Postoffice As String, ByVal ListName As String) As String
        Return Named(Postoffice, ListName).GetExtra("HeaderAnnotation", "")
    End Function

    Public Function GetFooter(ByVal Postoffice As String, ByVal ListName As String) As String
        Return Named(Postoffice, ListName).GetExtra("FooterAnnotation", "")
    End Function

    Public Function SetHeader(ByVal Postoffice As String, ByVal ListName As String, ByVal ListHeader As String) As Long
        Return Named(Postoffice, ListName).EditItem("HeaderAnnotation", ListHeader)
    End Function

    Public Function SetFooter(ByVal Postoffice As String, ByVal ListName As String, ByVal ListFooter As String) As Long
        Return Named(Postoffice, ListName).EditItem("FooterAnnotation", ListFooter)
    End Function

    ''' <summary>This object, set to find the named list.</summary>
    Private Function Named(ByVal Postoffice As String, ByVal ListName As String) As List
        Me.AccountName = Postoffice
        Me.ListName = ListName
        Return Me
    End Function

End Class
