Option Strict Off
Option Explicit On

' Asks whether to send a message that mentions an attachment but carries none; closed unanswered, the answer is No.
Public Class frmYesNo
	Inherits Form

	Public result As MsgBoxResult = MsgBoxResult.No
	Protected lblText As New Label With {.Bounds = New Rectangle(12, 12, 336, 52), .Text = "This message mentions an attachment, but none is attached. Send it anyway?"}

	Public Sub New()
		Dim btnYes As New Button With {.Text = "&Yes", .DialogResult = DialogResult.Yes, .Location = New Point(192, 72)}
		Dim btnNo As New Button With {.Text = "&No", .DialogResult = DialogResult.No, .Location = New Point(273, 72)}
		AddHandler btnYes.Click, Sub() result = MsgBoxResult.Yes
		Text = "Attachment Forget-Me-Not"
		ClientSize = New Size(360, 107)
		FormBorderStyle = FormBorderStyle.FixedDialog
		StartPosition = FormStartPosition.CenterScreen
		Controls.AddRange({lblText, btnYes, btnNo})
		AcceptButton = btnYes
		CancelButton = btnNo
	End Sub

End Class
