''' <summary>
''' Keeps named string values in a plain array of ItemProperty pairs, found by exact Name. GetProp
''' returns the first match, while SetProp and EraseProp copy into a List and hand a new array back
''' through the ByRef parameter.
''' </summary>
Public Structure ItemProperty
    Dim Name As String
    Dim Value As String
End Structure

Public Module ItemPropertyManager

    Public Function GetProp(ByRef Props() As ItemProperty, ByVal PropName As String) As String
        Dim p As ItemProperty
        ' Nothing comes back when no name matches, including for an empty array.
        GetProp = Nothing
        For Each p In Props
            If p.Name = PropName Then
                GetProp = p.Value
                Exit Function
            End If
        Next
    End Function

    Public Function SetProp(ByRef Props() As ItemProperty, ByVal PropName As String, ByVal PropValue As String) As Long
        Dim p As ItemProperty
        Dim n As ItemProperty
        Dim ReturnCode As Long

        Dim PropList As System.Collections.Generic.List(Of ItemProperty)
        PropList = New System.Collections.Generic.List(Of ItemProperty)
        Dim PropSet As Boolean = False
        'Build the new array
        For Each p In Props
            If p.Name = PropName Then
                ' p is a copy of the array element, so only the copy added below changes; every
                ' element carrying the name is updated.
                p.Value = PropValue
                PropSet = True
            End If
            PropList.Add(p)
        Next
        ' A name not found is appended at the end, so an empty array gains exactly one element.
        If Not (PropSet) Then
            n.Name = PropName
            n.Value = PropValue
            PropList.Add(n)
        End If
        Props = PropList.ToArray
        SetProp = ReturnCode
    End Function

    Public Function EraseProp(ByRef Props() As ItemProperty, ByVal PropName As String) As Long
        Dim p As ItemProperty
        Dim ReturnCode As Long

        Dim PropList As System.Collections.Generic.List(Of ItemProperty)
        PropList = New System.Collections.Generic.List(Of ItemProperty)
        'Build the new array
        For Each p In Props
            ' Every element with the name is dropped; an absent name still yields a new array with
            ' the same contents.
            If Not (p.Name = PropName) Then
                PropList.Add(p)
            End If
        Next
        Props = PropList.ToArray
        EraseProp = ReturnCode
    End Function

End Module
