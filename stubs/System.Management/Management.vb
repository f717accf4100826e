' Stand-in for WMI (System.Management): Mono's ManagementClass and ManagementObject throw
' NotImplementedException. Only the members the programs call: Win32_Processor and Win32_DiskDrive
' are read from this machine (/proc/cpuinfo, /sys/block), and Win32_Service's ChangeStartMode sets
' the DWORD "Start" of HKLM\SYSTEM\CurrentControlSet\Services\NAME, where the service stand-in keeps
' its state.
Imports System.Collections.Generic
Imports System.IO
Imports Microsoft.Win32

Public Class ManagementBaseObject

    Private ReadOnly Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    ' An unknown or empty property reads as Nothing.
    Default Public Property Item(ByVal propertyName As String) As Object
        Get
            Dim value As Object = Nothing
            Properties.TryGetValue(propertyName, value)
            Return value
        End Get
        Set(ByVal value As Object)
            Properties(propertyName) = value
        End Set
    End Property

End Class

Public Class ManagementObject
    Inherits ManagementBaseObject

    Private ReadOnly ObjectPath As String

    Public Sub New()
    End Sub

    ' A path such as "\\.\root\cimv2:Win32_Service.Name='X'".
    Public Sub New(ByVal path As String)
        ObjectPath = path
    End Sub

    Public Function GetMethodParameters(ByVal methodName As String) As ManagementBaseObject
        Return New ManagementBaseObject()
    End Function

    ' ChangeStartMode of a Win32_Service: returnValue 0, or 21 for an unknown start mode and 5 for a
    ' service that is not registered.
    Public Function InvokeMethod(ByVal methodName As String, ByVal inParameters As ManagementBaseObject, ByVal options As Object) As ManagementBaseObject
        Dim outParameters As New ManagementBaseObject()
        Dim startModes As String() = {"Boot", "System", "Automatic", "Manual", "Disabled"}
        If methodName <> "ChangeStartMode" Or InStr(ObjectPath, "Win32_Service.Name='") = 0 Then
            Throw New NotSupportedException(methodName & " on " & ObjectPath)
        End If
        Dim serviceName As String = Mid(ObjectPath, InStr(ObjectPath, "Win32_Service.Name='") + 20).TrimEnd("'"c)
        Dim mode As Integer = Array.IndexOf(startModes, CStr(inParameters("StartMode")))
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & serviceName, True)
            If key Is Nothing Then
                outParameters("returnValue") = 5
            ElseIf mode < 0 Then
                outParameters("returnValue") = 21
            Else
                key.SetValue("Start", mode, RegistryValueKind.DWord)
                outParameters("returnValue") = 0
            End If
        End Using
        Return outParameters
    End Function

End Class

Public Class ManagementObjectCollection
    Inherits List(Of ManagementObject)
End Class

Public Class ManagementClass

    Private ReadOnly ClassName As String

    Public Sub New(ByVal path As String)
        ClassName = path
    End Sub

    Public Function GetInstances() As ManagementObjectCollection
        Dim instances As New ManagementObjectCollection()
        If ClassName = "Win32_Processor" Then
            instances.Add(Processor())
        ElseIf ClassName = "Win32_DiskDrive" Then
            ' Disks are the block devices with a device behind them (no loop or RAM disks).
            For Each disk As String In Directory.GetDirectories("/sys/block")
                If Directory.Exists(disk & "/device") Then
                    Dim drive As New ManagementObject()
                    drive("Signature") = DiskSignature(Path.GetFileName(disk))
                    instances.Add(drive)
                End If
            Next
        End If
        Return instances
    End Function

    ' ProcessorId as Windows builds it from CPUID: the feature word (EDX) and the signature (EAX),
    ' here from the flags, family, model and stepping of /proc/cpuinfo. UniqueId stays empty, as on
    ' most processors.
    Private Shared Function Processor() As ManagementObject
        Dim featureBits As String() = Split("fpu vme de pse tsc msr pae mce cx8 apic - sep mtrr pge mca cmov pat pse36 pn clflush - dts acpi mmx fxsr sse sse2 ss ht tm ia64 pbe")
        Dim info As New Dictionary(Of String, String)
        For Each line As String In File.ReadAllLines("/proc/cpuinfo")
            If line.Trim() = "" Then Exit For
            If InStr(line, ":") > 0 Then info(Trim(Split(line, ":")(0))) = Trim(Mid(line, InStr(line, ":") + 1))
        Next
        Dim features As Long = 0
        Dim flags As String() = Split(If(info.ContainsKey("flags"), info("flags"), ""))
        For bit As Integer = 0 To 31
            If Array.IndexOf(flags, featureBits(bit)) >= 0 Then features = features Or (1L << bit)
        Next
        Dim family As Integer = Val(If(info.ContainsKey("cpu family"), info("cpu family"), "0"))
        Dim model As Integer = Val(If(info.ContainsKey("model"), info("model"), "0"))
        Dim signature As Long = Val(If(info.ContainsKey("stepping"), info("stepping"), "0")) Or ((model And 15) << 4) Or ((model >> 4) << 16)
        If family > 15 Then
            signature = signature Or (15 << 8) Or (CLng(family - 15) << 20)
        Else
            signature = signature Or (family << 8)
        End If
        Dim cpu As New ManagementObject()
        cpu("ProcessorId") = features.ToString("X8") & signature.ToString("X8")
        Return cpu
    End Function

    ' The disk signature of the master boot record where the device can be read, else the disk's
    ' size in sectors.
    Private Shared Function DiskSignature(ByVal name As String) As UInteger
        Try
            Using disk As New FileStream("/dev/" & name, FileMode.Open, FileAccess.Read)
                Dim sector(511) As Byte
                disk.Read(sector, 0, 512)
                Return BitConverter.ToUInt32(sector, 440)
            End Using
        Catch ex As Exception
            Return CUInt(CLng(File.ReadAllText("/sys/block/" & name & "/size").Trim()) And &HFFFFFFFFL)
        End Try
    End Function

End Class
