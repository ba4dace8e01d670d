' Stand-in for System.Management (WMI, a Windows service; Mono's throws NotImplementedException):
' the processor id from /proc/cpuinfo and a volume serial from /proc/self/mountinfo.
Imports System.Linq

Namespace System.Management

    Public Class ManagementException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PropertyData
        Public Property Value As Object
    End Class

    Public Class PropertyDataCollection
        Private ReadOnly m_values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(name As String) As PropertyData
            Get
                If Not m_values.ContainsKey(name) Then Throw New ManagementException("Not found: " & name)
                Return New PropertyData With {.Value = m_values(name)}
            End Get
        End Property

        Friend Sub Add(name As String, value As Object)
            m_values(name) = value
        End Sub
    End Class

    Public Class ManagementObject
        Private ReadOnly m_path As String
        Public ReadOnly Property Properties As New PropertyDataCollection

        Friend Sub New()
        End Sub

        ' Only win32_logicaldisk.deviceid="X" is known.
        Public Sub New(path As String)
            If Not path.StartsWith("win32_logicaldisk.deviceid=""", StringComparison.OrdinalIgnoreCase) Then
                Throw New ManagementException("Invalid object path: " & path)
            End If
            m_path = path
        End Sub

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return Properties(name).Value
            End Get
        End Property

        Public Sub [Get]()
            Dim device = m_path.Split(""""c)(1)
            If device = "" Then device = "/"
            Dim full = IO.Path.GetFullPath(device)
            ' mountinfo: id parent major:minor root mountpoint ...; the longest mount point that
            ' holds the path is its filesystem.
            Dim best As String = Nothing, bestLength = -1
            For Each line In IO.File.ReadAllLines("/proc/self/mountinfo")
                Dim f = line.Split(" "c)
                Dim mountPoint = f(4)
                If (full = mountPoint OrElse full.StartsWith(mountPoint.TrimEnd("/"c) & "/")) AndAlso mountPoint.Length > bestLength Then
                    best = f(2)
                    bestLength = mountPoint.Length
                End If
            Next
            If best Is Nothing Then Throw New ManagementException("Not found: " & device)
            Dim numbers = best.Split(":"c)
            ' VolumeSerialNumber here is the Linux device number, major shifted left 20 bits and
            ' or'd with minor, in hex (8:1 gives "00800001"), not the filesystem's serial that WMI
            ' reports.
            Properties.Add("VolumeSerialNumber", ((CLng(numbers(0)) << 20) Or CLng(numbers(1))).ToString("X8"))
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
    End Class

    Public Class ManagementClass
        Private ReadOnly m_path As String

        Public Sub New(path As String)
            m_path = path
        End Sub

        ' Only win32_processor is known: one object whose processorID is read from /proc/cpuinfo.
        Public Function GetInstances() As ManagementObjectCollection
            If Not String.Equals(m_path, "win32_processor", StringComparison.OrdinalIgnoreCase) Then
                Throw New ManagementException("Invalid class: " & m_path)
            End If
            Dim info As New Dictionary(Of String, String)
            For Each line In IO.File.ReadAllLines("/proc/cpuinfo")
                Dim i = line.IndexOf(":"c)
                If line.Trim() = "" Then Exit For
                If i > 0 Then info(line.Substring(0, i).Trim()) = line.Substring(i + 1).Trim()
            Next
            Dim keys = If(info.ContainsKey("vendor_id"),
                          {"vendor_id", "cpu family", "model", "stepping"},
                          {"CPU implementer", "CPU part", "CPU revision"})
            ' processorID here is the hex of the first processor's /proc/cpuinfo fields, not the
            ' CPUID-based value WMI reports.
            Dim id = String.Join("", keys.Where(Function(k) info.ContainsKey(k)).Select(Function(k) ToHex(info(k))))
            Dim processor As New ManagementObject
            processor.Properties.Add("processorID", id)
            ' Always one object, where WMI returns one instance per processor socket.
            Return New ManagementObjectCollection From {processor}
        End Function

        ' Numbers ("6", "0x41") as hex digits; text (the vendor) as the hex of its characters.
        Private Shared Function ToHex(value As String) As String
            If value.StartsWith("0x") Then Return value.Substring(2).ToUpperInvariant()
            If IsNumeric(value) Then Return Hex(CLng(value))
            Return String.Concat(value.Select(Function(c) Hex(AscW(c))))
        End Function
    End Class
End Namespace
