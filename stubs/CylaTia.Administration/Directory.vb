' Replacement for the mail server's administration library: see StoredObject.vb.
Public Class Directory
    Inherits StoredObject

    Public Property Account As String = ""
    Public Property DisplayName As String = ""
    Public Property DirectoryEntryID As String = ""
    Public Property DirectoryLocatorID As String = ""
    Public Property EntryType As Long = -1
    Public Property MailAddress As String = ""

    ''' <summary>An entry without an id gets a new one; an address is entered once per post office.</summary>
    Public Function AddDirectory() As Long
        If DirectoryEntryID = "" Then DirectoryEntryID = Guid.NewGuid().ToString("N")
        Return AddItem("Account", "MailAddress")
    End Function

    Public Function GetDirectory() As Long
        Return FindFirst()
    End Function

    Public Function FindFirstDirectory() As Long
        Return FindFirst()
    End Function

    Public Function FindNextDirectory() As Long
        Return FindNext()
    End Function

    Public Function EditDirectory(ByVal NewDirectoryEntryID As String, ByVal NewEntryType As String, ByVal NewDirectoryLocatorID As String, ByVal NewAccount As String, ByVal NewMailAddress As String, ByVal NewDisplayName As String) As Long
        Return EditItem("DirectoryEntryID", NewDirectoryEntryID, "EntryType", NewEntryType, "DirectoryLocatorID", NewDirectoryLocatorID, "Account", NewAccount, "MailAddress", NewMailAddress, "DisplayName", NewDisplayName)
    End Function

    Public Function RemoveDirectory() As Long
        Return RemoveItem()
    End Function

End Class
