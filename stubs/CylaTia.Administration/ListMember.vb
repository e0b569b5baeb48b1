' Replacement for the mail server's administration library: see StoredObject.vb.
Public Class ListMember
    Inherits StoredObject

    Public Property AccountName As String = ""
    Public Property ListName As String = ""
    Public Property Address As String = ""
    Public Property Status As Long = -1
    Public Property ListMemberType As Long = -1

    Public Function AddListMember() As Long
        Return AddItem("AccountName", "ListName", "Address")
    End Function

    Public Function GetListMember() As Long
        Return FindFirst()
    End Function

    Public Function FindFirstListMember() As Long
        Return FindFirst()
    End Function

    Public Function FindNextListMember() As Long
        Return FindNext()
    End Function

    Public Function EditListMember(ByVal NewAddress As String, ByVal NewAccountName As String, ByVal NewListName As String, ByVal NewStatus As Long, ByVal NewListMemberType As Long) As Long
        Return EditItem("Address", NewAddress, "AccountName", NewAccountName, "ListName", NewListName, "Status", NewStatus, "ListMemberType", NewListMemberType)
    End Function

    Public Function RemoveListMember() As Long
        Return RemoveItem()
    End Function

End Class
