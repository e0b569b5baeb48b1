Imports CylaTia.Administration
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web
Imports System.Web.Services

<System.Web.Services.WebService(Namespace:="http://webadmin.example/FenlaRex/SystemOptions")> _
Public Class SystemOptions
    Inherits System.Web.Services.WebService

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    <System.Web.Services.WebMethod(Description:= _
      "Get a system option.")> _
    Public Function GetOption(ByVal PostOffice As String, ByVal Scope As Long, _
                              ByVal ValueName As String) As Long

        Dim c As New CylaTia.Administration.SystemOption
        'Clean
        c.Scope = CInt(Scope)
        c.Query = PostOffice
        c.ValueName = ValueName
        GetOption = c.GetOption()
        c = Nothing
    End Function

    <System.Web.Services.WebMethod(Description:= _
    "Set a system option.")> _
    Public Function SetOption(ByVal PostOffice As String, ByVal Scope As Long, _
                              ByVal ValueName As String, ByVal Value As String) As Long

        Dim c As New CylaTia.Administration.SystemOption
        'Clean
        c.Scope = CInt(Scope)
        c.Query = PostOffice
        c.ValueName = ValueName
        c.Value = Value
        SetOption = c.SetOption()
        c = Nothing
    End Function

End Class
