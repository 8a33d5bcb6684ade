''' <summary>
''' Checks the main window's memory, page file and processor figures against this machine's /proc
''' and /sys files, and its formatting and rating rules against fixed inputs. Live tests show the
''' default instance and tick its update timer by hand; rule tests build a new form and call its
''' private methods directly. LANTERIO_MEMINFO or LANTERIO_CPUINFO is set to a temporary file where
''' a test needs fixed input, and cleared in Finally so later tests read the real machine.
''' </summary>
Public Class MainFormTests

    Public Sub New()
        ' Runs before each test, as each gets a new instance; the invariant culture fixes the ","
        ' and "." the form writes and that Bytes and Hertz parse with the current culture.
        Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    <Fact>
    Public Sub MainWindowComesUpWithItsResources()
        Dim form = ShowMainForm()
        Try
            Assert.Equal("RAM Inspector 1.0", form.Text)
            Assert.NotNull(form.Icon)
            Assert.NotNull(form.BackgroundImage)
            Assert.NotNull(form.pnlHeader.BackgroundImage)
            Assert.NotNull(form.picHeader.Image)
            Assert.NotNull(form.picCPU.Image)
            Assert.NotNull(form.cmdExit.Image)
            Assert.NotNull(form.cmdAboutUpdate.Image)
        Finally
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub PhysicalMemoryFramesAgreeWithMeminfo()
        Dim form = ShowMainForm()
        Try
            ' The total does not move between reads, so it is held to 0.1%.
            Dim total = MemInfo("MemTotal")
            Dim available = MemInfo("MemAvailable")
            ' Memory moves between the two reads: allow 2% of the total.
            Assert.Equal(total, Bytes(form.txtTotal.Text), total * 0.001)
            Assert.Equal(available, Bytes(form.txtFree.Text), total * 0.02)
            Assert.Equal(total - available, Bytes(form.txtUsed.Text), total * 0.02)
            Dim free = Percent(form.txtPercentFree.Text)
            ' The shown free share may differ by 2 points either way from this reading.
            Assert.InRange(free, available / total * 100 - 2, available / total * 100 + 2)
            Assert.Equal(100 - free, Percent(form.txtPercentUsed.Text))
            ' Rated on the free share: 20% or less is Poor, under 50% Good, otherwise Excellent.
            Assert.Equal(If(free <= 20, "Poor", If(free < 50, "Good", "Excellent")), form.txtStatus.Text)
        Finally
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub PageFileFramesAgreeWithMeminfo()
        Dim form = ShowMainForm()
        Try
            ' The page file figures are checked against memory and swap added together.
            Dim total = MemInfo("MemTotal") + MemInfo("SwapTotal")
            Dim available = MemInfo("MemAvailable") + MemInfo("SwapFree")
            Assert.Equal(total, Bytes(form.txtTotalPage.Text), total * 0.001)
            Assert.Equal(available, Bytes(form.txtAvailPage.Text), total * 0.02)
            Dim usedPercent = (total - available) / total * 100
            ' Rated on the used share the other way round: 20% or less is Excellent, under 50%
            ' Good, otherwise Poor.
            Assert.Equal(If(usedPercent <= 20, "Excellent", If(usedPercent < 50, "Good", "Poor")), form.txtPageStatus.Text)
        Finally
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub MemoryMetersFollowThePercentagesAfterATick()
        Dim form = ShowMainForm()
        Try
            ' Meters are read after one tick; the height for 40% is (100 - 40) / 100 × 185 = 111.
            Raise(form.tmrUpdate, "OnTick", EventArgs.Empty)
            Dim used = Percent(form.lblUsedRam.Text)
            Dim free = Percent(form.lblFreeRam.Text)
            Dim usedPage = Percent(form.lblUsedPage.Text)
            Assert.Equal(Percent(form.txtPercentUsed.Text), used)
            Assert.Equal(Percent(form.txtPercentFree.Text), free)
            Assert.Equal(MeterHeight(used), form.mtrUsedRam.Height)
            Assert.Equal(MeterHeight(free), form.mtrFreeRam.Height)
            Assert.Equal(MeterHeight(usedPage), form.mtrUsedPage.Height)
            Dim total = Bytes(form.txtTotalPage.Text)
            Dim pageUsed = (total - Bytes(form.txtAvailPage.Text)) / total * 100
            Assert.InRange(usedPage, pageUsed - 2, pageUsed + 2)
        Finally
            form.Dispose()
        End Try
    End Sub

    ' Physical memory is rated on the free share, the page file on the used share.
    <Theory>
    <InlineData(100000, 20000, 0, 0, "Poor", "Poor")>
    <InlineData(100000, 21000, 0, 0, "Good", "Poor")>
    <InlineData(100000, 49000, 0, 0, "Good", "Poor")>
    <InlineData(100000, 50000, 0, 0, "Excellent", "Poor")>
    <InlineData(100000, 60000, 100000, 100000, "Excellent", "Excellent")>
    <InlineData(100000, 60000, 100000, 98000, "Excellent", "Good")>
    <InlineData(100000, 60000, 100000, 42000, "Excellent", "Good")>
    <InlineData(100000, 60000, 100000, 40000, "Excellent", "Poor")>
    Public Sub StatusesChangeAtTheirBoundaries(ByVal memTotal As Integer, ByVal memAvailable As Integer, ByVal swapTotal As Integer, ByVal swapFree As Integer, ByVal status As String, ByVal pageStatus As String)
        ' Rows trace as: 20000 of 100000 free is 20%, Poor; 21000 is Good; 50000 is Excellent.
        ' With no swap the page file is 80% used, Poor; with 98000 of 100000 swap free, 158000 of
        ' 200000 is available, 21% used, Good; 40000 swap free gives exactly 50% used, Poor.
        Dim meminfo = Path.GetTempFileName()
        File.WriteAllText(meminfo, $"MemTotal: {memTotal} kB{vbLf}MemAvailable: {memAvailable} kB{vbLf}SwapTotal: {swapTotal} kB{vbLf}SwapFree: {swapFree} kB{vbLf}")
        ' The Finally below clears the variable, so the other tests read /proc/meminfo.
        Environment.SetEnvironmentVariable("LANTERIO_MEMINFO", meminfo)
        Try
            Using form As New frmMain
                ' The form is never shown, so its memory figures are filled by calling
                ' GetMemoryInfo directly.
                CallPrivate(form, "GetMemoryInfo")
                Assert.Equal(status, form.txtStatus.Text)
                Assert.Equal(pageStatus, form.txtPageStatus.Text)
            End Using
        Finally
            Environment.SetEnvironmentVariable("LANTERIO_MEMINFO", Nothing)
            File.Delete(meminfo)
        End Try
    End Sub

    <Theory>
    <InlineData(0UL, "0 bytes")>
    <InlineData(1023UL, "1,023 bytes")>
    <InlineData(1024UL, "1 KB")>
    <InlineData(1048575UL, "1,024 KB")>
    <InlineData(1048576UL, "1 MB")>
    <InlineData(1073741823UL, "1,024 MB")>
    <InlineData(1073741824UL, "1.00 GB")>
    <InlineData(3221225472UL, "3.00 GB")>
    Public Sub FormatBytesPicksItsUnitAtPowersOf1024(ByVal value As ULong, ByVal expected As String)
        Using form As New frmMain
            ' Units change at 1024, 1048576 and 1073741824; below a gigabyte the figure is whole
            ' with thousands separators, so 1048575 bytes, 1023.999 KB, shows as "1,024 KB" and
            ' stays in KB.
            Assert.Equal(expected, CallPrivate(form, "FormatBytes", value))
        End Using
    End Sub

    <Fact>
    Public Sub CpuPanelShowsThisMachinesProcessor()
        Dim form = ShowMainForm()
        Try
            Assert.Equal("Number of CPUs: " & Environment.ProcessorCount, form.lblNumCpu.Text)
            ' x86 names the maker in vendor_id, Arm in CPU implementer; the model name and the x86
            ' description are checked only where cpuinfo has them.
            Dim maker = If(CpuInfo("vendor_id"), CpuInfo("CPU implementer"))
            Assert.Equal("Mfg: " & maker, form.lblManfacturer.Text)
            If CpuInfo("model name") IsNot Nothing Then Assert.Equal(CpuInfo("model name"), form.lblName.Text)
            If CpuInfo("cpu family") IsNot Nothing Then
                Assert.EndsWith($" Family {CpuInfo("cpu family")} Model {CpuInfo("model")} Stepping {CpuInfo("stepping")}", form.lblDescription.Text)
            End If
            Assert.NotEqual("", form.lblName.Text)
            Assert.NotEqual("", form.lblDescription.Text)
            If CpuInfo("cpu MHz") IsNot Nothing Then
                ' The shown speed, parsed back to MHz, must be within 10 MHz of the first
                ' processor's cpu MHz.
                Assert.Equal(Val(CpuInfo("cpu MHz")), Hertz(form.lblCpuSpeed.Text.Substring("Speed: ".Length)) / 1000000, 10.0)
            End If
            Assert.Equal("FSB: 0 MHz", form.lblFsbSpeed.Text)
            Dim l2Size = ""
            ' A size of "512K" is 512 × 1024 bytes and "2M" is 2 × 1024 × 1024; the 1% tolerance
            ' covers the two decimals shown.
            For Each index In Directory.GetDirectories("/sys/devices/system/cpu/cpu0/cache", "index*")
                If File.ReadAllText(index & "/level").Trim() = "2" Then l2Size = File.ReadAllText(index & "/size").Trim()
            Next
            Dim l2Bytes = Val(l2Size) * 1024 * If(l2Size.EndsWith("M"), 1024, 1)
            Assert.Equal(l2Bytes, Bytes(form.lblL2CacheSize.Text.Substring("L2 Cache: ".Length)), l2Bytes * 0.01)
            ' The WMI layer returns Nothing for L2CacheSpeed, which the label shows as 0 Hz.
            Assert.Equal("L2 Cache: 0 Hz", form.lblL2CacheSpeed.Text)
            ' Without a physical id the package is "0", as in the WMI layer.
            Assert.Equal("CPU " & If(CpuInfo("physical id"), "0"), form.lblSocket.Text)
        Finally
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub CpuLoadMeterFollowsABusyCore()
        Dim form = ShowMainForm()
        Try
            ' The first tick stores /proc/stat's counters for the second to measure from.
            Raise(form.tmrUpdate, "OnTick", EventArgs.Empty)
            Dim idle = Percent(form.lblSpeed.Text)
            Assert.InRange(idle, 0, 100)
            Assert.Equal(MeterHeight(idle), form.mtrSpeed.Height)
            ' Keep one core busy for a second, then tick: the share since the last tick rises.
            Dim until = DateTime.Now.AddSeconds(1)
            ' Spinning for a second keeps one core busy, about 100 / N points over N processors;
            ' the lower bound allows half of that, so with 8 processors it is 100 \ 8 \ 2 = 6.
            Dim spinner As New Threading.Thread(Sub()
                                                    While DateTime.Now < until
                                                    End While
                                                End Sub)
            spinner.Start()
            spinner.Join()
            Raise(form.tmrUpdate, "OnTick", EventArgs.Empty)
            Dim busy = Percent(form.lblSpeed.Text)
            Assert.InRange(busy, 100 \ Environment.ProcessorCount \ 2, 100)
            Assert.Equal(MeterHeight(busy), form.mtrSpeed.Height)
        Finally
            form.Dispose()
        End Try
    End Sub

    ' WMI that finds no processor leaves the load meter as it was, and the timer goes on.
    <Fact>
    Public Sub CpuLoadMeterStaysWhenWmiFindsNoProcessor()
        ' GetTempFileName leaves an empty file, which holds no processor block, so the searcher
        ' returns no processors.
        Dim cpuinfo = Path.GetTempFileName()
        Dim form = ShowMainForm()
        Try
            Raise(form.tmrUpdate, "OnTick", EventArgs.Empty)
            Dim load = form.lblSpeed.Text
            Environment.SetEnvironmentVariable("LANTERIO_CPUINFO", cpuinfo)
            Raise(form.tmrUpdate, "OnTick", EventArgs.Empty)
            Assert.Equal(load, form.lblSpeed.Text)
            Assert.Equal(MeterHeight(Percent(load)), form.mtrSpeed.Height)
        Finally
            ' Cleared before disposing so later tests read the real /proc/cpuinfo.
            Environment.SetEnvironmentVariable("LANTERIO_CPUINFO", Nothing)
            form.Dispose()
            File.Delete(cpuinfo)
        End Try
    End Sub

    <Theory>
    <InlineData(0.0, "0 Hz")>
    <InlineData(999.0, "999 Hz")>
    <InlineData(1000.0, "1.00 KHz")>
    <InlineData(1000000.0, "1.00 MHz")>
    <InlineData(2600000000.0, "2.60 GHz")>
    <InlineData(-1.0, "")>
    Public Sub FormatHertzPicksItsUnit(ByVal value As Double, ByVal expected As String)
        Using form As New frmMain
            ' Units step by 1000 with two decimals from KHz up; 2600000000 Hz is 2.60 GHz, and a
            ' negative value gives an empty string.
            Assert.Equal(expected, CallPrivate(form, "FormatHertz", value))
        End Using
    End Sub

    ' Hertz from a figure such as "2.60 GHz", as the form writes it.
    Private Function Hertz(ByVal text As String) As Double
        Dim parts = text.Split(" "c)
        ' The unit's index is the power of 1000: "MHz" is index 2, so "2.60 MHz" is 2.60 × 1000² =
        ' 2600000 Hz.
        Return Double.Parse(parts(0), NumberStyles.Number, CultureInfo.CurrentCulture) * 1000 ^ Array.IndexOf({"Hz", "KHz", "MHz", "GHz"}, parts(1))
    End Function

End Class
