''' <summary>
''' Checks the about dialog, the original splash and the main window's link by driving their events
''' from the test thread. Each instance puts a fresh temporary folder at the head of PATH, so
''' programs the forms start by name resolve to recording shell scripts there; Dispose restores PATH
''' and deletes the folder. Dialogs are closed from their Shown event, queued with BeginInvoke so
''' the modal loop is already running, which lets the opening call return before the assertions read
''' what was captured.
''' </summary>
Public Class AboutTests
    Implements IDisposable

    ' A folder put first on PATH, for programs that stand in for the desktop's.
    Private ReadOnly bin As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly oldPath As String = Environment.GetEnvironmentVariable("PATH")

    Public Sub New()
        ' With ':' as the separator, bin comes ahead of every existing entry; oldPath was read by
        ' its field initializer before this line changes PATH.
        Environment.SetEnvironmentVariable("PATH", bin & ":" & oldPath)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("PATH", oldPath)
        ' The recursive delete also removes the scripts and their .args files.
        Directory.Delete(bin, True)
    End Sub

    ' Writes a program named name into bin that records its arguments, and returns the file it
    ' writes them to.
    Private Function Recorder(ByVal name As String) As String
        Dim script = Path.Combine(bin, name)
        ' Each run overwrites name.args with its arguments joined by spaces, so a run with no
        ' arguments leaves an empty line.
        File.WriteAllText(script, $"#!/bin/sh{vbLf}echo ""$@"" > ""{script}.args""{vbLf}")
        ' Without the execute bit the shell could not run the script from PATH; waiting keeps a
        ' test from launching it before chmod is done.
        Process.Start("chmod", $"+x ""{script}""").WaitForExit()
        Return script & ".args"
    End Function

    Private Function WaitForFile(ByVal file As String) As String
        ' Polls every 50 ms for up to 10 seconds; if the file never appears, ReadAllText throws
        ' and the test fails.
        Dim deadline = DateTime.Now.AddSeconds(10)
        While Not IO.File.Exists(file) AndAlso DateTime.Now < deadline
            Threading.Thread.Sleep(50)
        End While
        ' The redirection creates the file before echo writes to it, so the extra 100 ms lets the
        ' line land.
        Threading.Thread.Sleep(100)
        Return IO.File.ReadAllText(file).Trim()
    End Function

    <Fact>
    Public Sub BluefinLabsLinkOpensTheSiteAndTheProgramGoesOn()
        Dim args = Recorder("xdg-open")
        Dim form = ShowMainForm()
        Try
            ' The recorder receives the link as its only argument.
            Raise(form.lblOrginal, "OnClick", EventArgs.Empty)
            Assert.Equal("http://www.bluefinlabs.example", WaitForFile(args))
            Assert.False(form.IsDisposed)
        Finally
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AboutDialogShowsTheProgramAndClosesAndOpensAgain()
        Dim form = ShowMainForm()
        Dim texts As New Dictionary(Of String, String)
        Dim first As frmAboutUpdate = Nothing
        Try
            ' First opening: read it after a tick of its clock, then press Escape.
            first = LanteRio.My.MyProject.Forms.frmAboutUpdate
            ' BeginInvoke runs this after Shown returns, inside the dialog's modal loop; one tick
            ' fills the date and uptime labels before they are read, and Escape then closes it.
            AddHandler first.Shown, Sub() first.BeginInvoke(Sub()
                                        Raise(first.tmrTickCount, "OnTick", EventArgs.Empty)
                                        For Each label In {first.lblVersion, first.lblTitle, first.lblCopyright, first.lblDescription, first.lblUser, first.lblOrganization, first.lblCompany, first.lblOSDescription, first.lblFramework}
                                            texts(label.Name) = label.Text
                                        Next
                                        texts("Text") = first.Text
                                        texts("DateTime") = first.lblDateTime.Text
                                        texts("UpTime") = first.lblUpTime.Text
                                        Raise(first, "OnKeyDown", New KeyEventArgs(Keys.Escape))
                                    End Sub)
            ' PerformClick returns only after the dialog has closed, so texts is filled by the
            ' time the assertions run.
            form.cmdAboutUpdate.PerformClick()
            Assert.Equal("RAM Inspector Version 1.0 Build 0", texts("lblVersion"))
            Assert.Equal("RAM Inspector", texts("Text"))
            Assert.Equal("RAM Inspector", texts("lblTitle"))
            Assert.StartsWith("Copyright", texts("lblCopyright"))
            Assert.Equal("Shows physical memory, page file and processor figures with live meters.", texts("lblDescription"))
            Assert.Equal("Unknown", texts("lblUser"))
            Assert.Equal("Unknown", texts("lblOrganization"))
            Assert.Equal("RAM Inspector is a product of Bluefin Labs", texts("lblCompany"))
            Assert.Equal(LanteRio.My.MyProject.Computer.Info.OSFullName, texts("lblOSDescription"))
            Assert.Equal("NET Framework Version 4.0", texts("lblFramework"))
            Assert.Contains(CStr(DateTime.Now.Year), texts("DateTime"))
            Assert.StartsWith("Up Time: ", texts("UpTime"))
            Assert.True(first.IsDisposed)

            ' Second opening: a new instance, closed with OK.
            Dim second = LanteRio.My.MyProject.Forms.frmAboutUpdate
            ' The first instance was disposed on closing, so My.Forms builds a new one.
            Assert.NotSame(first, second)
            AddHandler second.Shown, Sub() second.BeginInvoke(Sub() second.cmdOK.PerformClick())
            form.cmdAboutUpdate.PerformClick()
            Assert.Equal(DialogResult.OK, second.DialogResult)
            Assert.True(second.IsDisposed)
        Finally
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub SystemInformationButtonRunsMsinfo32AndTheDialogStays()
        Dim args = Recorder("msinfo32.exe")
        Dim about = LanteRio.My.MyProject.Forms.frmAboutUpdate
        ' Starts as OK, so reading None proves the button left the dialog's result unset.
        Dim result = DialogResult.OK
        AddHandler about.Shown, Sub() about.BeginInvoke(Sub()
                                                            about.btnSysInfo.PerformClick()
                                                            result = about.DialogResult
                                                            about.Close()
                                                        End Sub)
        about.ShowDialog()
        Assert.Equal(DialogResult.None, result)
        ' msinfo32.exe is started with no arguments, so its recorded line trims to empty.
        Assert.Equal("", WaitForFile(args))
    End Sub

    ' Hours show only beside days; minutes and seconds always take two digits. The tick count
    ' counts up to 49.7 days unsigned; .ci/run runs this again with the clock 25 days on.
    <Fact>
    Public Sub UptimeFollowsItsFormatRules()
        Using about As New frmAboutUpdate
            ' Masking the signed 32-bit TickCount into a Long reads it unsigned: a TickCount of -1
            ' becomes 4294967295 ms, about 49.7 days. Readings before and after bracket the call,
            ' so either matches if the clock moves meanwhile.
            Dim before = TimeSpan.FromMilliseconds(Environment.TickCount And &HFFFFFFFFL)
            Dim uptime = CStr(CallPrivate(about, "GetOSUptime"))
            Dim after = TimeSpan.FromMilliseconds(Environment.TickCount And &HFFFFFFFFL)
            Assert.Contains(uptime, {Expected(before), Expected(after)})
        End Using
    End Sub

    Private Function Expected(ByVal uptime As TimeSpan) As String
        ' For example, 1 day 2 h 3 min 4 s gives " 1:02:03:04", 1 h 2 min 3 s gives "01:02:03",
        ' and 65 s gives "01:05".
        If uptime.Days > 0 Then Return uptime.Days.ToString().PadLeft(2) & ":" & uptime.ToString("hh\:mm\:ss")
        If uptime.Hours > 0 Then Return uptime.ToString("hh\:mm\:ss")
        Return uptime.ToString("mm\:ss")
    End Function

    <Fact>
    Public Sub OriginalSplashFadesOutAndClosesItself()
        Dim splash = LanteRio.My.MyProject.Forms.frmAboutOriginal
        Dim ticks = 0
        AddHandler splash.Shown, Sub()
                                     ' Ticks run synchronously inside Shown; the cap of 200 stops
                                     ' the loop if the fade never closes the form.
                                     While splash.Visible AndAlso ticks < 200
                                         Raise(splash.tmrFadeOut, "OnTick", EventArgs.Empty)
                                         ticks += 1
                                         If splash.DialogResult = DialogResult.OK Then Exit While
                                     End While
                                 End Sub
        Assert.NotNull(splash.Picture1.Image)
        Assert.NotNull(splash.Icon)
        Assert.Equal(DialogResult.OK, splash.ShowDialog())
        ' From 1, less 0.01 a tick, opacity is below 0.1 after 90 ticks; the next one closes.
        Assert.Equal(91, ticks)
        Assert.True(splash.Opacity < 0.1)
        ' A form shown with ShowDialog is not disposed on closing, so the test disposes it.
        splash.Dispose()
    End Sub

End Class
