' Replacement for the mail server's administration library: see StoredObject.vb.
Public Class Postoffice
    Inherits StoredObject

    Public Property Account As String = ""
    Public Property Name As String = ""
    Public Property Status As Long = -1

    Public Function AddPostoffice() As Long
        Return AddItem("Account", "Name")
    End Function

    Public Function GetPostoffice() As Long
        Return FindFirst()
    End Function

    Public Function FindFirstPostoffice() As Long
        Return FindFirst()
    End Function

    Public Function FindNextPostoffice() As Long
        Return FindNext()
    End Function

    Public Function EditPostoffice(ByVal NewName As String, ByVal NewStatus As Long, ByVal NewAccount As String) As Long
        Return EditItem("Name", NewName, "Status", NewStatus, "Account", NewAccount)
    End Function

    Public Function RemovePostoffice() As Long
        Return RemoveItem()
    End Function

End Class
