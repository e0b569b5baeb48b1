' Replacement for the mail server's administration library: see StoredObject.vb.
Public Class AddressMap
    Inherits StoredObject

    Public Property Account As String = ""
    Public Property SourceAddress As String = ""
    Public Property DestinationAddress As String = ""
    Public Property Scope As String = ""
    Public Property Status As Long = -1

    Public Function AddAddressMap() As Long
        Return AddItem("Account", "SourceAddress", "Scope")
    End Function

    Public Function GetAddressMap() As Long
        Return FindFirst()
    End Function

    Public Function FindFirstAddressMap() As Long
        Return FindFirst()
    End Function

    Public Function FindNextAddressMap() As Long
        Return FindNext()
    End Function

    Public Function EditAddressMap(ByVal NewAccount As String, ByVal NewSourceAddress As String, ByVal NewDestinationAddress As String, ByVal NewScope As String, ByVal NewStatus As Long) As Long
        Return EditItem("Account", NewAccount, "SourceAddress", NewSourceAddress, "DestinationAddress", NewDestinationAddress, "Scope", NewScope, "Status", NewStatus)
    End Function

    ''' <summary>Removes the first matching map, or with RemoveAll every one.</summary>
    Public Function RemoveAddressMap(ByVal RemoveAll As Boolean) As Long
        RemoveAddressMap = RemoveItem()
        If RemoveAll Then
            Do While RemoveItem() = 1
            Loop
        End If
    End Function

End Class
