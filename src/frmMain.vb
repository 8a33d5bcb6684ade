Imports System.Runtime.InteropServices ' Get MemoryStatus
Imports System.Management ' Get CPU
Imports System.Math

Friend Class frmMain

	''' <summary>
	''' Field order and widths must match the native MEMORYSTATUSEX layout: two 32-bit DWORDs,
	''' then seven 64-bit counters. Reordering or retyping any field shifts every value after
	''' it.
	''' </summary>
	Private Structure MEMORYSTATUSEX
		Public dwLength As Integer
		Public dwMemoryLoad As Integer
		Public ullTotalPhys As ULong
		Public ullAvailPhys As ULong
		Public ullTotalPageFile As ULong
		Public ullAvailPageFile As ULong
		Public ullTotalVirtual As ULong
		Public ullAvailVirtual As ULong
		Public ullAvailExtendedVirtual As ULong
	End Structure

	' kernel32 GlobalMemoryStatusEx function.
	' http://msdn.microsoft.com/library/default.asp?url=/library/en-us/sysinfo/base/globalmemorystatusex.asp
	Private Declare Auto Sub GlobalMemoryStatusEx Lib "kernel32" (ByRef lpBuffer As MEMORYSTATUSEX)

	' Memory status
	Private memoryInfo As MEMORYSTATUSEX
	Private mullTotalRAM As ULong ' Total physical
	Private mullAvailRAM As ULong ' Free physical
	Private mullTotalPage As ULong ' Total page file
	Private mullAvailPage As ULong ' Free page file
	Private mintLastPcent As Integer ' Last % physical free
	Private mintPercentFree As Integer ' % Free RAM
	Private mintPercentUsedPage As Integer ' % Used Page File
	Private mintPercentUsed As Integer ' % Used RAM

	' CPU variables
	Private Info As ManagementObject
	Private mvarCPUAddressWidth As String ' Number of bits
	Private mvarCPUDescription As String
	Private mvarCPUFSBSpeed As String
	Private mvarCPUL2CacheSize As String
	Private mvarCPUL2CacheSpeed As String
	Private mvarCPULoadPercentage() As Integer
	Private mvarCPUManufacturer As String
	Private mvarCPUName As String
	Private mvarCPUNumberOfCPUs As Integer
	Private mvarCPUSocket As String
	Private mvarCPUSpeed As String

	Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

		Me.Text = My.Application.Info.Title & " " & My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString

		Application.DoEvents()

		' Get memory info
		GetMemoryInfo()

		' Get CPU info
		Call GetCPUInfo()

		' Display info
		Call DisplayCPUInfo()

		' Start updating RAM usage
		tmrUpdate.Enabled = True

	End Sub

	Private Sub DisplayCPUInfo()

		lblNumCpu.Text = "Number of CPUs: " & GetCPUNumberOfCPUs()
		lblManfacturer.Text = "Mfg: " & mvarCPUManufacturer
		lblDescription.Text = mvarCPUDescription
		lblName.Text = mvarCPUName
		lblCpuSpeed.Text = "Speed: " & mvarCPUSpeed
		lblFsbSpeed.Text = "FSB: " & mvarCPUFSBSpeed
		lblL2CacheSize.Text = "L2 Cache: " & mvarCPUL2CacheSize
		lblL2CacheSpeed.Text = "L2 Cache: " & mvarCPUL2CacheSpeed
		lblSocket.Text = mvarCPUSocket

	End Sub

	Private Sub GetMemoryInfo()

		Application.DoEvents()

		' GlobalMemoryStatusEx requires dwLength to hold the structure size before the call,
		' so this must be set first on every call.
		memoryInfo.dwLength = Marshal.SizeOf(memoryInfo)
		GlobalMemoryStatusEx(memoryInfo)

		' Assign values to module variables
		mullTotalRAM = memoryInfo.ullTotalPhys
		mullAvailRAM = memoryInfo.ullAvailPhys
		mullTotalPage = memoryInfo.ullTotalPageFile
		mullAvailPage = memoryInfo.ullAvailPageFile

		' Compute percentages
		mintPercentFree = Round(mullAvailRAM / mullTotalRAM * 100)
		' This is the percentage of the page file in use. For example, 8 GB total with 6 GB
		' available gives 25.
		mintPercentUsedPage = Round((mullTotalPage - mullAvailPage) / mullTotalPage * 100)
		mintPercentUsed = 100 - mintPercentFree
		mintLastPcent = mintPercentFree

		txtTotal.Text = FormatBytes(mullTotalRAM)
		txtFree.Text = FormatBytes(mullAvailRAM)
		txtTotalPage.Text = FormatBytes(mullTotalPage)
		txtAvailPage.Text = FormatBytes(mullAvailPage)
		txtPercentFree.Text = mintPercentFree & " %"
		txtPercentUsed.Text = 100 - mintPercentFree & " %"
		txtUsed.Text = FormatBytes(mullTotalRAM - mullAvailRAM)

		' Physical memory is rated on the percentage free: 20 or less is Poor, 21 to 49 is
		' Good, and 50 or more is Excellent.
		Select Case mintPercentFree
			Case Is <= 20
				txtStatus.Text = "Poor"
			Case 21 To 49
				txtStatus.Text = "Good"
			Case Is >= 50
				txtStatus.Text = "Excellent"
		End Select

		' The page file is rated on the percentage used, so its scale runs the opposite way to
		' the physical memory rating.
		Select Case mintPercentUsedPage
			Case Is <= 20
				txtPageStatus.Text = "Excellent"
			Case 21 To 49
				txtPageStatus.Text = "Good"
			Case Is >= 50
				txtPageStatus.Text = "Poor"
		End Select
	End Sub

	Private Sub cmdAboutUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAboutUpdate.Click
		frmAboutUpdate.ShowDialog()
	End Sub

	Private Sub cmdAboutOriginal_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAboutOriginal.Click
		frmAboutOriginal.ShowDialog()
	End Sub

	Private Sub cmdExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExit.Click
		Me.Close()
	End Sub

	''' <summary>
	''' This runs every 2500 ms, the interval set in the designer. The meters are only drawn
	''' here, so they stay at full height until the first tick.
	''' </summary>
	Private Sub tmrUpdate_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrUpdate.Tick

		' Get memory info
		GetMemoryInfo()

		Application.DoEvents()

		' Set meters to usage percents
		mtrUsedRam.Height = (100 - mintPercentUsed) / 100 * 185
		lblUsedRam.Text = " " & mintPercentUsed & "%"
		mtrFreeRam.Height = (100 - mintPercentFree) / 100 * 185
		lblFreeRam.Text = " " & mintPercentFree & "%"
		mtrUsedPage.Height = (100 - mintPercentUsedPage) / 100 * 185
		lblUsedPage.Text = " " & mintPercentUsedPage & "%"

		' Update speed meter
		Dim intCpuLoad As Integer
		Dim arrCpuLoad() As Integer = GetCPULoadPercentage()
		If GetCPUNumberOfCPUs() >= 1 AndAlso arrCpuLoad IsNot Nothing Then
			' Only the first Win32_Processor instance's load is shown. This runs a fresh WMI
			' query on every tick.
			intCpuLoad = arrCpuLoad(0)
			lblSpeed.Text = " " & intCpuLoad & "%"
			mtrSpeed.Height = (100 - intCpuLoad) / 100 * 185
		End If

		Application.DoEvents()

	End Sub

	Private Sub GetCPUInfo()

		Try
			' Connect to classes containing the information we need
			Dim objCpu As New SelectQuery("Win32_Processor")
			Dim searcher As New ManagementObjectSearcher(objCpu)
			' The loop assigns to the class field Info. On machines with several processor
			' instances, the last instance's values are the ones kept.
			For Each Info In searcher.Get()
				Application.DoEvents()
				mvarCPUAddressWidth = Info("AddressWidth").ToString & " bit"
				mvarCPUDescription = Info("Description").ToString
				mvarCPUFSBSpeed = Info("ExtClock").ToString & " MHz"
				' The L2CacheSize value is multiplied by 1024 and the clock values by
				' 1,000,000 to get bytes and hertz for the formatters.
				mvarCPUL2CacheSize = FormatBytes(CDbl(Info("L2CacheSize")) * 1024R)
				mvarCPUL2CacheSpeed = FormatHertz(CDbl(Info("L2CacheSpeed")) * 1000000R)
				mvarCPUManufacturer = Info("Manufacturer").ToString
				mvarCPUName = Info("Name").ToString
				mvarCPUSocket = Info("SocketDesignation").ToString
				mvarCPUSpeed = FormatHertz(CDbl(Info("CurrentClockSpeed")) * 1000000R)
			Next
			searcher.Dispose()

		Catch
			' If the WMI call doesn't work, set the CPU variables to empty
			mvarCPUAddressWidth = ""
			mvarCPUDescription = ""
			mvarCPUFSBSpeed = ""
			mvarCPUL2CacheSize = ""
			mvarCPUL2CacheSpeed = ""
			mvarCPUManufacturer = ""
			mvarCPUName = ""
			mvarCPUSocket = ""
			mvarCPUSpeed = ""
		End Try

	End Sub

	Private Function GetCPULoadPercentage() As Integer()
		Dim arrPercent() As Integer
		Dim intTmp As Integer

		' If there is an error, or no CPUs, then Nothing is returned
		Try

			' Connect to classes containing the information we need
			Dim objCpu As New SelectQuery("Win32_Processor")
			Using searcher As New ManagementObjectSearcher(objCpu), results As ManagementObjectCollection = searcher.Get()
				arrPercent = Nothing
				For Each Info In results
					Using Info
						Application.DoEvents()
						' The array grows by one element per processor instance. If there are no
						' instances it stays Nothing, and Nothing is returned.
						ReDim Preserve arrPercent(intTmp)
						arrPercent(intTmp) = CInt(Info("LoadPercentage"))
						intTmp += 1
					End Using
				Next
			End Using
			If Not arrPercent Is Nothing Then
				Return arrPercent
			Else
				Return Nothing
			End If

		Catch
			Return Nothing
		End Try

	End Function

	Private Function GetCPUNumberOfCPUs() As Integer

		Try
			Return System.Environment.ProcessorCount

		Catch
			Return 0
		End Try

	End Function

	''' <summary>
	''' Thresholds are powers of 1024, and only the GB case shows decimals. For example,
	''' 3221225472 gives "3.00 GB" and 5242880 gives "5 MB".
	''' </summary>
	Private Function FormatBytes(ByVal ullBytes As ULong) As String
		' Formats the number of bytes passed to
		' it to an appropriate display value in GB, MB, KB, or bytes.

		' Returns the bytes passed as one of these formats.

		Dim dblBytes As Double

		Try
			Select Case ullBytes
				Case Is >= 1073741824UL
					' >= 1 GB, display in GB
					dblBytes = ullBytes / 1073741824.0R
					' Display string, two places after decimal
					Return FormatNumber(dblBytes, 2) & " GB"
				Case 1048576 To 1073741823
					' >= 1 MB and < 1 GB, display in MB
					dblBytes = ullBytes / 1048576.0R
					Return FormatNumber(dblBytes, 0) & " MB"
				Case 1024 To 1048575
					' >= 1 KB and < 1 MB, display in KB
					dblBytes = ullBytes / 1024.0R
					Return FormatNumber(dblBytes, 0) & " KB"
				Case 0 To 1023
					' bytes
					dblBytes = ullBytes
					Return FormatNumber(dblBytes, 0) & " bytes"
				Case Else
					Return ""
			End Select
		Catch
			Return ""
		End Try

	End Function

	Private Function FormatHertz(ByVal dblHertz As Double) As String
		' Formats the Hertz value passed to it to an
		'   appropriate display value of GHz, MHz, KHz or Hz.
		'   That is, from giga to hertz.

		' Returns the Hertz passed as one of these formats.

		Dim dblDisplayNumber As Double

		Try
			' The first matching Case wins, so anything from 1e9 Hz upward is shown in GHz.
			Select Case dblHertz
				Case Is >= 1000000000.0R
					' Convert Hertz to Gigahertz, display in GHz
					dblDisplayNumber = dblHertz / 1000000000.0R
					' Display string, two places after decimal
					Return FormatNumber(dblDisplayNumber, 2) & " GHz"
				Case 1000000.0R To 1000000000.0R
					' Convert Hertz to Megahertz, display in MHz
					dblDisplayNumber = dblHertz / 1000000.0R
					' Display string, two places after decimal
					Return FormatNumber(dblDisplayNumber, 2) & " MHz"
				Case 1000.0R To 1000000.0R
					' Convert Hertz to Kilohertz, display in KHz
					dblDisplayNumber = dblHertz / 1000.0R
					' Display string, two places after decimal
					Return FormatNumber(dblDisplayNumber, 2) & " KHz"
				Case 0.0R To 1000.0R
					' Display string in hertz
					dblDisplayNumber = dblHertz
					Return FormatNumber(dblDisplayNumber, 0) & " Hz"
				Case Else
					Return ""
			End Select
		Catch
			Return ""
		End Try

	End Function

	Private Sub lblOrginal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblOrginal.Click
		' Mono cannot open a URL through shell-execute on Unix, so the desktop's opener is run there.
		If Environment.OSVersion.Platform = PlatformID.Unix Then
			Process.Start("xdg-open", "http://www.bluefinlabs.example")
		Else
			Process.Start("http://www.bluefinlabs.example")
		End If
	End Sub
End Class
