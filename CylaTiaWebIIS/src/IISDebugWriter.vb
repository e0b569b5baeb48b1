' Writes diagnostic messages to the Windows event log, but only when a machine-wide registry value
' equals 1; the value is read once and cached, so changing it needs a process restart.
Imports System.Diagnostics
Imports System.Web
Imports CylaTia.Administration
Imports Microsoft.Win32

Public Class IISDebugWriter

    ''' <summary>
    ''' -1 means the registry has not been read yet; after the first call this holds the stored
    ''' value, and only 1 turns output on.
    ''' </summary>
    Shared DebugEvents As Integer = -1

    Private Shared Function DebugEnabled() As Boolean
        If DebugEvents = -1 Then
            DebugEvents = Registry.GetValue("HKEY_LOCAL_MACHINE\Software\CylaTia\CylaTia", "Debug IIS", 0)
        End If
        Return DebugEvents = 1
    End Function

    Public Shared Sub WriteDebugString(ByVal Description As String, Optional ByVal Origin As String = "EventResponseHandler")
        If DebugEnabled() Then
            Try
                EventLog.WriteEntry("CylaTia", Origin & ":: " & Description)
            Catch ex As Exception
                'Just ignore errors here....  no point bubbling (as the events aren't important anyway).
            End Try
        End If
    End Sub


End Class
