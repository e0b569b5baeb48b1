' Replacement for the mail server's administration library: see StoredObject.vb.
Public Class SystemOption
    Inherits StoredObject

    Public Property Scope As Long = -1
    Public Property Query As String = ""
    Public Property ValueName As String = ""
    Public Property Value As String = ""

    ''' <summary>The option's value as a number, or 0 when it is not set.</summary>
    Public Function GetOption() As Long
        Value = ""
        If FindFirst() = 1 Then Return CLng(Val(Value))
        Return 0
    End Function

    Public Function SetOption() As Long
        Dim NewValue As String = Value
        Value = ""
        RemoveItem()
        Value = NewValue
        Return AddItem("Scope", "Query", "ValueName")
    End Function

End Class
