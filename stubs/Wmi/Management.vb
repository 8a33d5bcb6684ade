' Stand-in for System.Management's WMI queries, a Windows service that Mono does not implement.
' It answers Win32_Processor alone, with one instance per physical processor package, read anew
' from this machine's /proc/cpuinfo, /proc/stat and /sys on each query. LANTERIO_CPUINFO names
' another file in /proc/cpuinfo's format.
Namespace System.Management

    Public Class SelectQuery
        Friend ReadOnly ClassName As String

        Public Sub New(ByVal className As String)
            Me.ClassName = className
        End Sub
    End Class

    ' The stand-in's objects and collections hold nothing to release: Dispose does nothing.
    Public Class ManagementObject
        Implements IDisposable

        Friend ReadOnly Properties As New Dictionary(Of String, Object)

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return Properties(propertyName)
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Inherits ReadOnlyCollection(Of ManagementObject)
        Implements IDisposable

        Friend Sub New(ByVal objects As IList(Of ManagementObject))
            MyBase.New(objects)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly query As SelectQuery

        Public Sub New(ByVal query As SelectQuery)
            Me.query = query
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            If query.ClassName <> "Win32_Processor" Then Throw New NotSupportedException("Only Win32_Processor is answered here.")
            Return New ManagementObjectCollection(Win32Processor.Read())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Friend Module Win32Processor

        ' /proc/stat's busy and total ticks at the last reading, by package.
        Private ReadOnly lastTicks As New Dictionary(Of String, Long())

        Friend Function Read() As List(Of ManagementObject)
            ' The fields of each package's first processor, and the names (cpuN) of its processors.
            Dim packages As New Dictionary(Of String, Dictionary(Of String, String))
            Dim processors As New Dictionary(Of String, List(Of String))
            For Each block In File.ReadAllText(If(Environment.GetEnvironmentVariable("LANTERIO_CPUINFO"), "/proc/cpuinfo")).Split({vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim fields As New Dictionary(Of String, String)
                For Each line In block.Split(CChar(vbLf))
                    Dim colon = line.IndexOf(":"c)
                    If colon > 0 Then fields(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
                Next
                ' Arm ends the file with a block about the board, which names no processor.
                If Not fields.ContainsKey("processor") Then Continue For
                Dim id = FirstOf(fields, "0", "physical id")
                If Not packages.ContainsKey(id) Then
                    packages(id) = fields
                    processors(id) = New List(Of String)
                End If
                processors(id).Add("cpu" & fields("processor"))
            Next

            Dim architecture = RuntimeInformation.OSArchitecture.ToString()
            Dim result As New List(Of ManagementObject)
            For Each id In packages.Keys
                Dim fields = packages(id)
                Dim sysCpu = "/sys/devices/system/cpu/" & processors(id)(0)
                Dim cpu As New ManagementObject
                cpu.Properties("Name") = FirstOf(fields, architecture & " processor", "model name", "Processor", "cpu model")
                cpu.Properties("Manufacturer") = FirstOf(fields, "", "vendor_id", "CPU implementer")
                ' x86 gives family, model and stepping; Arm gives architecture, part and revision.
                If fields.ContainsKey("cpu family") Then
                    cpu.Properties("Description") = architecture & " Family " & fields("cpu family") & " Model " & FirstOf(fields, "", "model") & " Stepping " & FirstOf(fields, "", "stepping")
                ElseIf fields.ContainsKey("CPU architecture") Then
                    cpu.Properties("Description") = architecture & " Family " & fields("CPU architecture") & " Model " & FirstOf(fields, "", "CPU part") & " Revision " & FirstOf(fields, "", "CPU revision")
                Else
                    cpu.Properties("Description") = architecture
                End If
                cpu.Properties("AddressWidth") = If(Environment.Is64BitOperatingSystem, 64, 32)
                cpu.Properties("CurrentClockSpeed") = ClockSpeed(fields, sysCpu)
                ' Linux tells the external (bus) clock nowhere outside the firmware's tables.
                cpu.Properties("ExtClock") = 0
                cpu.Properties("L2CacheSize") = L2CacheSize(sysCpu)
                cpu.Properties("L2CacheSpeed") = Nothing
                cpu.Properties("SocketDesignation") = "CPU " & id
                cpu.Properties("LoadPercentage") = LoadPercentage(id, processors(id))
                result.Add(cpu)
            Next
            Return result
        End Function

        Private Function FirstOf(ByVal fields As Dictionary(Of String, String), ByVal fallback As String, ByVal ParamArray names() As String) As String
            For Each name In names
                If fields.ContainsKey(name) Then Return fields(name)
            Next
            Return fallback
        End Function

        ' MHz, from /proc/cpuinfo on x86, else from cpufreq (kHz), else 0.
        Private Function ClockSpeed(ByVal fields As Dictionary(Of String, String), ByVal sysCpu As String) As Integer
            If fields.ContainsKey("cpu MHz") Then Return CInt(Val(fields("cpu MHz")))
            Dim cpufreq = sysCpu & "/cpufreq/scaling_cur_freq"
            If File.Exists(cpufreq) Then Return CInt(Val(File.ReadAllText(cpufreq)) / 1000)
            Return 0
        End Function

        ' KB, from the level 2 cache of the package's first processor; 0 where there is none.
        Private Function L2CacheSize(ByVal sysCpu As String) As Integer
            If Not Directory.Exists(sysCpu & "/cache") Then Return 0
            For Each index In Directory.GetDirectories(sysCpu & "/cache", "index*")
                If File.ReadAllText(index & "/level").Trim() = "2" Then
                    Dim size = File.ReadAllText(index & "/size").Trim()
                    Return CInt(Val(size)) * If(size.EndsWith("M"), 1024, 1)
                End If
            Next
            Return 0
        End Function

        ' The busy share of the package's processors in /proc/stat since the last reading (since
        ' boot at the first).
        Private Function LoadPercentage(ByVal id As String, ByVal processors As List(Of String)) As Integer
            Dim busy, total As Long
            For Each line In File.ReadAllLines("/proc/stat")
                Dim parts = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                If parts.Length < 9 OrElse Not processors.Contains(parts(0)) Then Continue For
                ' user nice system idle iowait irq softirq steal: idle and iowait are not busy.
                For field = 1 To 8
                    total += CLng(parts(field))
                    If field <> 4 AndAlso field <> 5 Then busy += CLng(parts(field))
                Next
            Next
            Dim last As Long() = Nothing
            If Not lastTicks.TryGetValue(id, last) Then last = {0, 0}
            lastTicks(id) = {busy, total}
            If total = last(1) Then Return 0
            Return CInt((busy - last(0)) * 100 \ (total - last(1)))
        End Function

    End Module

End Namespace
