' Stand-in for the Windows service manager (System.ServiceProcess): Mono's ServiceController throws
' NotImplementedException. A service is registered by its key HKLM\SYSTEM\CurrentControlSet\Services\NAME
' (where ImagePath stands); its state is the DWORD value "Status" there, a ServiceControllerStatus.
Imports Microsoft.Win32

Public Enum ServiceControllerStatus
    Stopped = 1
    StartPending = 2
    StopPending = 3
    Running = 4
    ContinuePending = 5
    PausePending = 6
    Paused = 7
End Enum

Public Class ServiceController

    Private ReadOnly ServiceName As String

    Public Sub New(ByVal name As String)
        ServiceName = name
    End Sub

    Private Function ServiceKey(ByVal writable As Boolean) As RegistryKey
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & ServiceName, writable)
        If key Is Nothing Then Throw New InvalidOperationException("Service " & ServiceName & " was not found on computer '.'.")
        Return key
    End Function

    Public ReadOnly Property Status As ServiceControllerStatus
        Get
            Using key As RegistryKey = ServiceKey(False)
                Return CType(key.GetValue("Status", ServiceControllerStatus.Stopped), ServiceControllerStatus)
            End Using
        End Get
    End Property

    Public Sub Start()
        SetStatus(ServiceControllerStatus.Running, "An instance of the service is already running.")
    End Sub

    Public Sub [Stop]()
        SetStatus(ServiceControllerStatus.Stopped, "The service has not been started.")
    End Sub

    ' As on Windows, a service already in the wanted state throws.
    Private Sub SetStatus(ByVal wanted As ServiceControllerStatus, ByVal already As String)
        Using key As RegistryKey = ServiceKey(True)
            If CType(key.GetValue("Status", ServiceControllerStatus.Stopped), ServiceControllerStatus) = wanted Then
                Throw New InvalidOperationException("Cannot control service " & ServiceName & ": " & already)
            End If
            key.SetValue("Status", CInt(wanted), RegistryValueKind.DWord)
        End Using
    End Sub

End Class
