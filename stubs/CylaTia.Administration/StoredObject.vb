' Replacement for the mail server's administration library, which can't be had here; not the real
' library. Every configuration object is kept in one XML file, named by the environment variable
' CYLATIA_STORE, that is read at each call and written after each change.
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Xml.Linq

''' <summary>
''' The finding, adding, editing and removing shared by every configuration object. The object is the
''' query: a field set to "" or to a negative number means "any", and every other field must match.
''' A hit copies the stored record into the object.
''' </summary>
Public MustInherit Class StoredObject

    Private Shared ReadOnly StoreLock As New Object
    Private LastHit As Integer = -1

    Private Shared Function StorePath() As String
        Dim Setting As String = Environment.GetEnvironmentVariable("CYLATIA_STORE")
        If String.IsNullOrEmpty(Setting) Then Setting = Path.Combine(Path.GetTempPath(), "CylaTia.xml")
        Return Setting
    End Function

    Private Shared Function Load() As XDocument
        If Not File.Exists(StorePath()) Then Return New XDocument(New XElement("CylaTia"))
        Return XDocument.Load(StorePath())
    End Function

    Private Function Records(ByVal Store As XDocument) As List(Of XElement)
        Return Store.Root.Elements(Me.GetType().Name).ToList()
    End Function

    Private Function Fields() As PropertyInfo()
        Return Me.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance)
    End Function

    Private Function Field(ByVal Name As String) As String
        Return CStr(Me.GetType().GetProperty(Name).GetValue(Me, Nothing))
    End Function

    Protected Overridable Function Matches(ByVal Name As String, ByVal Stored As String, ByVal Wanted As String) As Boolean
        Return String.Equals(Stored, Wanted, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function Accepts(ByVal Record As XElement) As Boolean
        For Each p As PropertyInfo In Fields()
            Dim Wanted As Object = p.GetValue(Me, Nothing)
            If Wanted Is Nothing OrElse CStr(Wanted) = "" Then Continue For
            If Not TypeOf Wanted Is String AndAlso CLng(Wanted) < 0 Then Continue For
            If Not Matches(p.Name, CStr(Record.Attribute(p.Name)), CStr(Wanted)) Then Return False
        Next
        Return True
    End Function

    Private Function FirstMatch(ByVal Store As XDocument) As XElement
        Return Records(Store).FirstOrDefault(Function(Record) Accepts(Record))
    End Function

    Private Function Find(ByVal From As Integer) As Long
        SyncLock StoreLock
            Dim All As List(Of XElement) = Records(Load())
            For i As Integer = From To All.Count - 1
                If Accepts(All(i)) Then
                    For Each p As PropertyInfo In Fields()
                        If All(i).Attribute(p.Name) IsNot Nothing Then p.SetValue(Me, Convert.ChangeType(All(i).Attribute(p.Name).Value, p.PropertyType), Nothing)
                    Next
                    LastHit = i
                    Return 1
                End If
            Next
        End SyncLock
        Return 0
    End Function

    Protected Function FindFirst() As Long
        Return Find(0)
    End Function

    ''' <summary>Goes on from the last hit.</summary>
    Protected Function FindNext() As Long
        Return Find(LastHit + 1)
    End Function

    ''' <summary>Returns 0 when a record with the same Identity fields exists, else stores the object and returns 1.</summary>
    Protected Function AddItem(ByVal ParamArray Identity() As String) As Long
        SyncLock StoreLock
            Dim Store As XDocument = Load()
            For Each Record As XElement In Records(Store)
                If Identity.All(Function(Name) Matches(Name, CStr(Record.Attribute(Name)), Field(Name))) Then Return 0
            Next
            Store.Root.Add(New XElement(Me.GetType().Name, From p In Fields() Select New XAttribute(p.Name, If(p.GetValue(Me, Nothing), ""))))
            Store.Save(StorePath())
        End SyncLock
        Return 1
    End Function

    ''' <summary>
    ''' Changes the first matching record. Changes holds pairs of a field name and its new value; a
    ''' value of "(Nil)" or -1 leaves the field as it was.
    ''' </summary>
    Protected Function EditItem(ByVal ParamArray Changes() As Object) As Long
        SyncLock StoreLock
            Dim Store As XDocument = Load()
            Dim Record As XElement = FirstMatch(Store)
            If Record Is Nothing Then Return 0
            For i As Integer = 0 To Changes.Length - 2 Step 2
                Dim Value As String = CStr(Changes(i + 1))
                If Value <> "(Nil)" AndAlso Value <> "-1" Then Record.SetAttributeValue(CStr(Changes(i)), Value)
            Next
            Store.Save(StorePath())
        End SyncLock
        Return 1
    End Function

    Protected Function RemoveItem() As Long
        SyncLock StoreLock
            Dim Store As XDocument = Load()
            Dim Record As XElement = FirstMatch(Store)
            If Record Is Nothing Then Return 0
            Record.Remove()
            Store.Save(StorePath())
        End SyncLock
        Return 1
    End Function

    ''' <summary>A value kept with the first matching record beside its fields, or DefaultValue.</summary>
    Protected Function GetExtra(ByVal Name As String, ByVal DefaultValue As String) As String
        SyncLock StoreLock
            Dim Record As XElement = FirstMatch(Load())
            If Record Is Nothing OrElse Record.Attribute(Name) Is Nothing Then Return DefaultValue
            Return Record.Attribute(Name).Value
        End SyncLock
    End Function

    Public Function Clone() As Object
        Return Me.MemberwiseClone()
    End Function

End Class
