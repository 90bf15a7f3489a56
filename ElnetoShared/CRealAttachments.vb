Option Strict Off
Option Explicit On

' Counts an item's real attachments: one hidden inline in the body (PR_ATTACHMENT_HIDDEN true) is not one.
Public Class CRealAttachments

	Private Const PR_ATTACHMENT_HIDDEN As String = "http://schemas.microsoft.com/mapi/proptag/0x7FFE000B"

	Public olApp As Microsoft.Office.Interop.Outlook.Application
	Public Section As String

	Public Function Count(ByVal item As Object) As Integer
		Count = 0
		For Each att As Object In item.Attachments
			Dim hidden As Boolean = False
			On Error Resume Next ' Outlook raises an error for an attachment that lacks the property
			hidden = att.PropertyAccessor.GetProperty(PR_ATTACHMENT_HIDDEN)
			On Error GoTo 0
			If Not hidden Then Count = Count + 1
		Next
	End Function

End Class
