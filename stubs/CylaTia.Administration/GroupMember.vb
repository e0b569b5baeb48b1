' Replacement for the mail server's administration library: see StoredObject.vb.
Public Class GroupMember
    Inherits StoredObject

    Public Property Postoffice As String = ""
    Public Property Mailbox As String = ""
    Public Property Address As String = ""

    Public Function AddGroupMember() As Long
        Return AddItem("Postoffice", "Mailbox", "Address")
    End Function

    Public Function GetGroupMember() As Long
        Return FindFirst()
    End Function

    Public Function FindFirstGroupMember() As Long
        Return FindFirst()
    End Function

    Public Function FindNextGroupMember() As Long
        Return FindNext()
    End Function

    Public Function EditGroupMember(ByVal NewAddress As String, ByVal NewPostoffice As String, ByVal NewMailbox As String) As Long
        Return EditItem("Address", NewAddress, "Postoffice", NewPostoffice, "Mailbox", NewMailbox)
    End Function

    Public Function RemoveGroupMember() As Long
        Return RemoveItem()
    End Function

End Class
