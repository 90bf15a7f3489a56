Option Strict Off
Option Explicit On

' Asks whether to send a message that has no subject.
Public Class frmYesNoBlankSubject
	Inherits frmYesNo

	Public Sub New()
		lblText.Text = "This message has no subject. Send it anyway?"
	End Sub

End Class
