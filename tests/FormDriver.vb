' The forms share default instances, PATH and the environment, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Drives the program's forms the way their events do, and reads this machine's figures.
Friend Module FormDriver

    Private Const Hidden As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

    ' Runs one of a form's private members, as its own events do.
    Friend Function CallPrivate(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, Hidden).Invoke(target, args)
    End Function

    ' Raises a control's or timer's protected On… event method: a tick, a click, a key press.
    Friend Sub Raise(ByVal target As Object, ByVal onEvent As String, ByVal e As EventArgs)
        Dim method = target.GetType().GetMethod(onEvent, Hidden, Nothing, {e.GetType()}, Nothing)
        method.Invoke(target, {e})
    End Sub

    ' The main window as the program makes it: its default instance, shown (Load runs).
    Friend Function ShowMainForm() As frmMain
        Dim form = LanteRio.My.MyProject.Forms.frmMain
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ' A field of /proc/meminfo, in bytes.
    Friend Function MemInfo(ByVal name As String) As Double
        For Each line In File.ReadAllLines("/proc/meminfo")
            If line.StartsWith(name & ":") Then Return CDbl(line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)(1)) * 1024
        Next
        Throw New KeyNotFoundException(name)
    End Function

    ' The first processor's field in /proc/cpuinfo, or Nothing where the machine has none.
    Friend Function CpuInfo(ByVal name As String) As String
        For Each line In File.ReadAllLines("/proc/cpuinfo")
            Dim colon = line.IndexOf(":"c)
            If colon > 0 AndAlso line.Substring(0, colon).Trim() = name Then Return line.Substring(colon + 1).Trim()
        Next
        Return Nothing
    End Function

    ' Bytes from a figure such as "23.54 GB" or "512 MB", as the form writes them.
    Friend Function Bytes(ByVal text As String) As Double
        Dim parts = text.Split(" "c)
        Dim units = {"bytes", "KB", "MB", "GB"}
        Return Double.Parse(parts(0), NumberStyles.Number, CultureInfo.CurrentCulture) * 1024 ^ Array.IndexOf(units, parts(1))
    End Function

    ' The number in a label such as " 42%" or a box such as "42 %".
    Friend Function Percent(ByVal text As String) As Integer
        Return Integer.Parse(text.Replace("%", "").Trim())
    End Function

    ' The height the meters give a percentage: (100 - percent) / 100 × 185.
    Friend Function MeterHeight(ByVal percent As Integer) As Integer
        Return CInt((100 - percent) / 100 * 185)
    End Function

End Module
