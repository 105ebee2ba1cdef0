' Stand-in for the System.Management (WMI) members the parts call; the framework's own throws
' NotImplementedException under Mono. It answers the two classes the code asks for from this
' machine: Win32_LogicalDisk from System.IO.DriveInfo, win32_processor from /proc/cpuinfo (x86 or Arm).
Imports System.IO

Namespace System.Management
    Public Class ManagementBaseObject
        Private ReadOnly m_values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal ParamArray namesAndValues As Object())
            For i As Integer = 0 To namesAndValues.Length - 1 Step 2
                m_values(CStr(namesAndValues(i))) = namesAndValues(i + 1)
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return Properties(propertyName).Value
            End Get
        End Property

        Public ReadOnly Property Properties(ByVal propertyName As String) As PropertyData
            Get
                If Not m_values.ContainsKey(propertyName) Then
                    Throw New ArgumentException("Not found: " & propertyName)
                End If
                Return New PropertyData(m_values(propertyName))
            End Get
        End Property
    End Class

    Public Class PropertyData
        Public ReadOnly Value As Object

        Friend Sub New(ByVal value As Object)
            Me.Value = value
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementBaseObject)

        Friend Shared Function OfClass(ByVal className As String) As ManagementObjectCollection
            Dim result As New ManagementObjectCollection()
            Select Case className.ToLowerInvariant()
                Case "win32_logicaldisk"
                    For Each drive As DriveInfo In DriveInfo.GetDrives()
                        If drive.IsReady Then
                            result.Add(New ManagementBaseObject("DeviceID", drive.Name, "VolumeName", drive.VolumeLabel, "Size", CULng(drive.TotalSize)))
                        End If
                    Next
                Case "win32_processor"
                    result.Add(New ManagementBaseObject("processorID", ReadProcessorId()))
                Case Else
                    Throw New ArgumentException("Invalid class: " & className)
            End Select
            Return result
        End Function

        ' The CPUID leaf 1 words as Windows shows them: the feature flags (EDX), then the
        ' signature (EAX), both rebuilt from what the kernel lists for the first processor.
        Private Shared ReadOnly EdxFlags As String() = {"fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", "", "sep", "mtrr", "pge", "mca", "cmov", "pat", "pse36", "pn", "clflush", "", "dts", "acpi", "mmx", "fxsr", "sse", "sse2", "ss", "ht", "tm", "ia64", "pbe"}

        Private Shared Function ReadProcessorId() As String
            Dim info As New Dictionary(Of String, String)()
            For Each line As String In File.ReadAllLines("/proc/cpuinfo")
                If line.Trim() = "" Then Exit For
                Dim colon As Integer = line.IndexOf(":"c)
                If colon > 0 Then info(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
            Next
            ' Arm lists no x86 fields: there the ID is its main ID register (MIDR_EL1) rebuilt from the
            ' fields listed; its architecture field reads F (features by the ID scheme) on these cores.
            If Not info.ContainsKey("flags") Then
                Return (Convert.ToInt64(info("CPU implementer"), 16) << 24 Or Convert.ToInt64(info("CPU variant"), 16) << 20 Or &HF0000L Or Convert.ToInt64(info("CPU part"), 16) << 4 Or Long.Parse(info("CPU revision"))).ToString("X16")
            End If
            Dim flags As New List(Of String)(info("flags").Split(" "c))
            Dim edx As UInteger = 0
            For bit As Integer = 0 To EdxFlags.Length - 1
                If EdxFlags(bit) <> "" AndAlso flags.Contains(EdxFlags(bit)) Then edx = edx Or (1UI << bit)
            Next
            Dim family As Integer = Integer.Parse(info("cpu family"))
            Dim model As Integer = Integer.Parse(info("model"))
            Dim eax As Integer = Integer.Parse(info("stepping")) Or ((model And 15) << 4) Or (Math.Min(family, 15) << 8) Or ((model >> 4) << 16) Or (Math.Max(family - 15, 0) << 20)
            Return edx.ToString("X8") & eax.ToString("X8")
        End Function
    End Class

    Public Class ManagementClass
        Private ReadOnly m_path As String

        Public Sub New(ByVal path As String)
            m_path = path
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            Return ManagementObjectCollection.OfClass(m_path)
        End Function
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly m_query As String

        Public Sub New(ByVal queryString As String)
            m_query = queryString
        End Sub

        ' Only "SELECT * FROM class" is asked for.
        Public Function [Get]() As ManagementObjectCollection
            Return ManagementObjectCollection.OfClass(m_query.Substring(m_query.ToUpperInvariant().LastIndexOf(" FROM ") + 6).Trim())
        End Function
    End Class
End Namespace
