' Stand-in for System.Management (WMI), which Mono does not implement: only the members that
' fentaRio's gl_OsVersionLog calls. It answers the two classes it reads from this machine:
' Win32_OperatingSystem from /etc/os-release and the kernel, Win32_Processor from /proc/cpuinfo.

Public Class ManagementClass
    Private ReadOnly _path As String

    Public Sub New(path As String)
        _path = path
    End Sub

    Public Function GetInstances() As ManagementObjectCollection
        Dim found As New List(Of ManagementObject)
        Select Case _path
            Case "Win32_OperatingSystem"
                Dim os As New ManagementObject
                os.Properties("Caption") = ReadValue(IO.File.ReadAllLines("/etc/os-release"), "=", "PRETTY_NAME").Trim(""""c)
                os.Properties("OSArchitecture") = If(Environment.Is64BitOperatingSystem, "64-bit", "32-bit")
                os.Properties("Version") = IO.File.ReadAllText("/proc/sys/kernel/osrelease").Trim()
                os.Properties("CSDVersion") = Nothing
                ' The system's shared libraries, as System32 holds Windows' own.
                os.Properties("SystemDirectory") = "/usr/lib"
                found.Add(os)
            Case "Win32_Processor"
                ' x86 names the processor in "model name"; Arm kernels may give only the
                ' implementer and part codes.
                Dim cpuinfo As String() = IO.File.ReadAllLines("/proc/cpuinfo")
                Dim cpu As New ManagementObject
                cpu.Properties("Name") = If(ReadValue(cpuinfo, ":", "model name"),
                                            If(ReadValue(cpuinfo, ":", "Model"),
                                               "CPU implementer " & ReadValue(cpuinfo, ":", "CPU implementer") &
                                               ", part " & ReadValue(cpuinfo, ":", "CPU part")))
                found.Add(cpu)
        End Select
        Return New ManagementObjectCollection(found)
    End Function

    ''' <summary>
    ''' The value of the first "name separator value" line, or Nothing.
    ''' </summary>
    Private Shared Function ReadValue(lines As String(), separator As String, name As String) As String
        For Each line As String In lines
            Dim at As Integer = line.IndexOf(separator)
            If at > 0 AndAlso line.Substring(0, at).Trim() = name Then Return line.Substring(at + 1).Trim()
        Next
        Return Nothing
    End Function

    Public Sub Dispose()
    End Sub
End Class

Public Class ManagementObjectCollection
    Implements IEnumerable

    Private ReadOnly _items As List(Of ManagementObject)

    Friend Sub New(items As List(Of ManagementObject))
        _items = items
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _items.GetEnumerator()
    End Function

    Public Sub Dispose()
    End Sub
End Class

Public Class ManagementObject
    Friend ReadOnly Properties As New Dictionary(Of String, Object)

    Default Public ReadOnly Property Item(name As String) As Object
        Get
            Return Properties(name)
        End Get
    End Property

    Public Sub Dispose()
    End Sub
End Class
