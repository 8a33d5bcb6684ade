Imports System.IO
Imports Microsoft.Win32



Public Class frmAboutUpdate

#Region "Declarations"

    Const mstrAbout As String = "About"
    Const mstrBuild As String = "Build"
    Const mstrCopyright As String = "Copyright"
    Const mstrDescription As String = "Description:"
    Const mstrFramework As String = "NET Framework"
    Const mstrMachineName As String = "Machine Name:"
    Const mstrMicrosoftCorp As String = "Microsoft Corporation"
    Const mstrPortionsCopyright As String = "Portions Copyright"
    Const mstrServicePack As String = "Service Pack"
    Const mstrUpTime As String = "Up Time:"
    Const mstrUserName As String = "User Name:"
    Const mstrVersion As String = "Version"

#End Region

    ''' <summary>
    ''' The designer controls are created first, so the Load handler can assume that every label and
    ''' the timer already exist.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Application.EnableVisualStyles()
    End Sub

#Region "Form Events"

    ''' <summary>
    ''' Marking the key as handled keeps Escape from reaching other handlers once it has closed the
    ''' form.
    ''' </summary>
    Private Sub frmAbout_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            e.Handled = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The timer is enabled before anything else, so clock and up-time updates still start if a
    ''' later label assignment throws.
    ''' </summary>
    Private Sub About_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            tmrTickCount.Enabled = True
            lblVersion.Text = My.Application.Info.Title & " Version " & My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString & " Build " & (My.Application.Info.Version.Build)

            Me.Text = My.Application.Info.Title

            lblTitle.Text = My.Application.Info.Title
            lblCopyright.Text = My.Application.Info.Copyright
            lblDescription.Text = My.Application.Info.Description
            ' Both registry lookups catch their own errors and return "Unknown", so they never
            ' send control to the Catch below.
            lblUser.Text = Me.GetUserCustomerName
            lblOrganization.Text = Me.GetUserCustomerOrganization
            lblCompany.Text = My.Application.Info.Title & " is a product of " & My.Application.Info.CompanyName
            llbSupport.Text = "Support is available from: support@vendor.example"

            lblOSDescription.Text = My.Computer.Info.OSFullName
            lblProductVersion.Text = "Version " & My.Computer.Info.OSVersion & " Build " & Environment.OSVersion.Version.Build.ToString
            ' The service pack string is empty when none is installed, so the suffix is added only
            ' when one is reported.
            If Not Environment.OSVersion.ServicePack = "" Then
                lblProductVersion.Text = lblProductVersion.Text & " " & Environment.OSVersion.ServicePack
            End If

            ' The short version is the first three characters of the runtime version string, e.g.
            ' "2.0.50727.42" gives "2.0".
            lblFramework.Text = "NET Framework Version " & Me.GetFrameworkShortVersion
            If Not Me.GetFrameworkServicePack = "" Or Me.GetFrameworkServicePack = "0" Then
                lblFramework.Text = lblFramework.Text & " Service Pack " & Me.GetFrameworkServicePack
            End If

        Catch ex As Exception
            ' Any exception stops the remaining assignments, so the later labels keep whatever
            ' text they had before Load ran.
            MessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Disposing the timer here stops further Tick events from writing to labels while the form is
    ''' being torn down.
    ''' </summary>
    Private Sub About_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Me.tmrTickCount.Dispose()
        Me.Dispose()
    End Sub

#End Region

#Region "Events EndUserLicenseAgreement LinkLabel, and Support LinkLabel Click"

    ''' <summary>
    ''' The existence check runs first so a missing file gets its own message. The second message
    ''' covers a file that exists but has no application that can open it.
    ''' </summary>
    Private Sub llbEULA_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llbEULA.LinkClicked
        If File.Exists(My.Application.Info.DirectoryPath & "\EULA.pdf") Then
            Try
                Dim psi As New ProcessStartInfo(My.Application.Info.DirectoryPath & "\EULA.pdf")
                psi.WindowStyle = ProcessWindowStyle.Normal
                ' A document path passed to Process.Start is opened by the shell with the
                ' application associated with its extension.
                Process.Start(psi)
            Catch
                MessageBox.Show("The EULA.pdf file cannot be found, or Adobe Reader is not installed.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        Else
            MessageBox.Show("The EULA.pdf file cannot be found.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub llbSupport_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llbSupport.LinkClicked
        Try
            ' The shell hands a mailto URI to the default mail client, and the Catch covers
            ' systems that have none registered.
            Dim psi As New ProcessStartInfo("mailto:support@vendor.example")
            psi.WindowStyle = ProcessWindowStyle.Normal
            Process.Start(psi)
        Catch
            MessageBox.Show("An email application cannot be found.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#End Region

#Region "GetFramework, GetUser, GetOSUptime Methods"

    ''' <summary>
    ''' Returns the full four-part runtime version string, or an empty string if reading it throws.
    ''' </summary>
    Private Function GetFrameworkVersion() As String
        Try
            Return Environment.Version.ToString
        Catch
            Return ""
        End Try
    End Function

    Private Function GetFrameworkMajorVersion() As Integer
        Try
            Return Environment.Version.Major
        Catch
            Return 0
        End Try
    End Function

    Private Function GetFrameworkMinorVersion() As Integer
        Try
            Return Environment.Version.Minor
        Catch
            Return 0
        End Try
    End Function

    Private Function GetFrameworkShortVersion() As String
        Try
            ' Left takes three characters, which gives "major.minor" only while both parts are
            ' single digits.
            Return Microsoft.VisualBasic.Left(Environment.Version.ToString, 3)
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Builds a key name such as "v2.0.50727" and reads its SP value, but only for 2.0 runtimes.
    ''' Every other runtime gives an empty string, as does SP "0". A missing key or value raises an
    ''' exception inside the Try, so it also gives an empty string.
    ''' </summary>
    Private Function GetFrameworkServicePack() As String
        Dim objRegKey As Microsoft.Win32.RegistryKey
        Dim StrMajorVersion As String = Environment.Version.Major.ToString
        Dim strMinorVersion As String = Environment.Version.Minor.ToString
        Dim strBuildVersion As String = Environment.Version.Build.ToString

        Dim strFrameKey As String = "v" & StrMajorVersion & "." & strMinorVersion & "." & strBuildVersion
        Dim strFrameSP As String
        Try
            If StrMajorVersion.Trim = "2" And strMinorVersion.Trim = "0" Then
                objRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\" & strFrameKey)
                Using objRegKey
                    strFrameSP = objRegKey.GetValue("SP").ToString
                End Using
                If strFrameSP <> "0" Then
                    Return strFrameSP
                Else
                    Return ""
                End If
            Else
                Return ""
            End If

        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Chooses the registry key by platform string. Any missing key or value, or an unrecognised
    ''' platform, gives "Unknown".
    ''' </summary>
    Private Function GetUserCustomerOrganization() As String
        Try
            Dim objRegKey As Microsoft.Win32.RegistryKey
            Select Case My.Computer.Info.OSPlatform
                Case "Win32"
                    'Windows 95
                    objRegKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion", False)
                    Return objRegKey.GetValue("RegisteredOrganization").ToString

                Case "Win32NT"
                    'Windows NT, Windows 2000, or XP
                    objRegKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion", False)
                    Using objRegKey
                        Return objRegKey.GetValue("RegisteredOrganization").ToString
                    End Using

                Case Else
                    Return "Unknown"
            End Select
        Catch
            Return "Unknown"
        End Try
    End Function

    ''' <summary>
    ''' Uses the same key choice and fallback as GetUserCustomerOrganization, but reads
    ''' RegisteredOwner.
    ''' </summary>
    Private Function GetUserCustomerName() As String
        Try
            Dim objRegKey As Microsoft.Win32.RegistryKey
            Select Case My.Computer.Info.OSPlatform
                Case "Win32"
                    'Windows 95
                    objRegKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion", False)
                    Return objRegKey.GetValue("RegisteredOwner").ToString

                Case "Win32NT"
                    'Windows NT, Windows 2000, or XP
                    objRegKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion", False)
                    Using objRegKey
                        Return objRegKey.GetValue("RegisteredOwner").ToString
                    End Using

                Case Else
                    Return "Unknown"
            End Select
        Catch
            Return "Unknown"
        End Try
    End Function

    Private Function GetOSUptime() As String
        'Usage: UpTime = GetOSUptime
        'Returns: Hours:Minutes:Seconds  or Days:Hours:Minutes:Seconds

        Dim intDays As Int32
        Dim intHours As Int32
        Dim intMinutes As Int32
        Dim intSeconds As Int32
        ' Int64 is used so the masked tick count, up to 4294967295 ms, fits without going
        ' negative.
        Dim lngUptime As Int64
        Dim days As String = ""
        Dim Hours As String = ""
        Dim minutes As String = ""
        Dim seconds As String = ""

        Try
            Application.DoEvents()
            ' The tick count is an unsigned 32-bit count of milliseconds that .NET hands over as
            ' signed, so after about 24.9 days it is read back as unsigned.
            lngUptime = Environment.TickCount And &HFFFFFFFFL

            ' Each remainder is already below its divisor after one pass, so each loop body runs
            ' exactly once. For example, 90061000 ms splits into 1 day, 1 hour, 1 minute, 1 second
            ' and 0 ms.
            Do
                intDays = Int(lngUptime / 86400000)
                lngUptime = lngUptime Mod 86400000
            Loop Until lngUptime <= 86400000
            Do
                intHours = Int(lngUptime / 3600000)
                lngUptime = lngUptime Mod 3600000
            Loop Until lngUptime <= 3600000
            Do
                intMinutes = Int(lngUptime / 60000)
                lngUptime = lngUptime Mod 60000
            Loop Until lngUptime <= 60000

            Do
                intSeconds = Int(lngUptime / 1000)
                lngUptime = lngUptime Mod 1000
            Loop Until lngUptime <= 1000

            ' The masked count wraps after about 49.7 days, so days never need more than two
            ' digits. Single-digit days are padded with a space instead of a zero.
            If intDays = 0 Then
                days = ""
            ElseIf Trim(intDays).Length = 1 Then
                days = " " & Trim(intDays) & ":"
            ElseIf Trim(intDays).Length = 2 Then
                days = Trim(intDays) & ":"
            End If

            ' Hours are omitted only while both hours and days are zero, so 5 minutes 7 seconds
            ' shows as "05:07" and the 90061000 ms example shows as " 1:01:01:01".
            If intHours = 0 And intDays = 0 Then
                Hours = ""
            ElseIf Trim(intHours).Length = 1 Then
                Hours = "0" & Trim(intHours) & ":"
            ElseIf Trim(intHours).Length = 2 Then
                Hours = Trim(intHours) & ":"
            End If

            ' Minutes and seconds are always two digits, so the shortest result is "00:00".
            If intMinutes = 0 Then
                minutes = "00" & ":"
            ElseIf Trim(intMinutes).Length = 1 Then
                minutes = "0" & Trim(intMinutes) & ":"
            ElseIf Trim(intMinutes).Length = 2 Then
                minutes = Trim(intMinutes) & ":"
            End If

            If intSeconds = 0 Then
                seconds = "00"
            ElseIf Trim(intSeconds).Length = 1 Then
                seconds = "0" & Trim(intSeconds)
            ElseIf Trim(intSeconds).Length = 2 Then
                seconds = Trim(intSeconds)
            End If
            Return days & Hours & minutes & seconds
        Catch ex As Exception
            ' Any failure gives an empty string, so the label shows only its "Up Time: " prefix
            ' until a later tick succeeds.
            Return ""
        End Try
    End Function

#End Region

#Region "Events Timer.Tick, and cmdOK Click"

    Private Sub tmrTickCount_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrTickCount.Tick
        ' The clock and up time are recomputed from scratch on every tick, so no state carries
        ' between ticks.
        lblDateTime.Text = FormatDateTime(Now, DateFormat.LongDate) & " " & FormatDateTime(Now, DateFormat.LongTime)
        lblUpTime.Text = "Up Time: " & GetOSUptime()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Setting DialogResult closes a form shown with ShowDialog, which raises Closing and
        ' disposes the timer.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' btnSysInfo has no DialogResult, so a modal dialog stays open after launching msinfo32.
    ''' </summary>
    Private Sub btnSysInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSysInfo.Click
        Try
            ' The bare executable name is resolved by the shell's normal search, and the Catch
            ' reports the case where it cannot be started.
            Dim psi As New ProcessStartInfo("msinfo32.exe")
            psi.WindowStyle = ProcessWindowStyle.Normal
            Process.Start(psi)
        Catch
            MessageBox.Show("Microsoft System Informtion cannot be found.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#End Region

End Class
