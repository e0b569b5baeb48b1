' Replacement for the mail server's administration library: see StoredObject.vb.
Public Class Group
    Inherits StoredObject

    Public Property Postoffice As String = ""
    Public Property GroupName As String = ""
    Public Property GroupStatus As Long = -1
    Public Property RecipientAddress As String = ""

    Public Function AddGroup() As Long
        Return AddItem("Postoffice", "GroupName")
    End Function

    Public Function GetGroup() As Long
        Return FindFirst()
    End Function

    Public Function FindFirstGroup() As Long
        Return FindFirst()
    End Function

    Public Function FindNextGroup() As Long
        Return FindNext()
    End Function

    Public Function EditGroup(ByVal NewRecipientAddress As String, ByVal NewPostoffice As String, ByVal NewGroupName As String, ByVal NewGroupType As Long, ByVal NewGroupStatus As Long) As Long
        Return EditItem("RecipientAddress", NewRecipientAddress, "Postoffice", NewPostoffice, "GroupName", NewGroupName, "GroupType", NewGroupType, "GroupStatus", NewGroupStatus)
    End Function

    Public Function RemoveGroup() As Long
        Return RemoveItem()
    End Function

End Class
