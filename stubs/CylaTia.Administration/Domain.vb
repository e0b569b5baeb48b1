' Replacement for the mail server's administration library: see StoredObject.vb.
Public Class Domain
    Inherits StoredObject

    Public Property AccountName As String = ""
    Public Property DomainName As String = ""
    Public Property Status As Long = -1
    Public Property DomainRedirectionHosts As String = ""
    Public Property DomainRedirectionStatus As Long = -1

    Public Function AddDomain() As Long
        Return AddItem("AccountName", "DomainName")
    End Function

    Public Function GetDomain() As Long
        Return FindFirst()
    End Function

    Public Function FindFirstDomain() As Long
        Return FindFirst()
    End Function

    Public Function FindNextDomain() As Long
        Return FindNext()
    End Function

    Public Function EditDomain(ByVal NewDomainName As String, ByVal NewStatus As Long, ByVal NewRedirectionStatus As Long, ByVal NewRedirectionHosts As String, ByVal NewAccountName As String) As Long
        Return EditItem("DomainName", NewDomainName, "Status", NewStatus, "DomainRedirectionStatus", NewRedirectionStatus, "DomainRedirectionHosts", NewRedirectionHosts, "AccountName", NewAccountName)
    End Function

    Public Function RemoveDomain() As Long
        Return RemoveItem()
    End Function

End Class
