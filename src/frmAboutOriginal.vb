' Fades the form from opaque toward transparent on each timer tick and ends it with an OK result
' once nearly invisible; loading resets the opacity and starts the timer, while a picture click or
' closing stops the timer and sets OK.
Option Explicit On
Friend Class frmAboutOriginal
	Inherits System.Windows.Forms.Form
	
	Private dblOpacity As Double = 1
	
	Private Sub Picture1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Picture1.Click
		tmrFadeOut.Enabled = False
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	
	Private Sub tmrFadeOut_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrFadeOut.Tick
		
		' Opacity starts at 1 and drops 0.01 per tick, so it falls below 0.1 after about 90 ticks;
		' setting DialogResult then ends the form when it is shown as a modal dialog.
		If dblOpacity < 0.1 Then
			Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Else
			dblOpacity = dblOpacity - 0.01
			Me.Opacity = dblOpacity
			System.Windows.Forms.Application.DoEvents()
		End If
		
	End Sub
	
	Private Sub frmAboutOriginal_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		tmrFadeOut.Enabled = False
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	
	Private Sub frmAboutOriginal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		dblOpacity = 1
		tmrFadeOut.Enabled = True
	End Sub
End Class
