' The start: does the interface engine's part, loading the module and sending each message file named on the
' command line through it. A message file holds header lines (Subject:, MessageClass:, Attachment: name,
' Inline: name), a blank line, then the body.
Imports Microsoft.Office.Interop.Outlook

Module Program

	Sub Main(ByVal args As String())
		Dim engine As New ElnetoInterfaceEngine.CEngine
		Dim addIn As ElnetoInterfaceEngine.IModuleAPI = CreateObject("CAttachmentForgetMeNot_NET.CAttachmentForgetMeNot")
		engine.Load(addIn)
		For Each messageFile As String In args
			Dim mail As MailItem = engine.olApp.CreateItem(OlItemType.olMailItem)
			Dim lines As String() = IO.File.ReadAllLines(messageFile)
			Dim i As Integer = 0
			Do While i < lines.Length AndAlso lines(i) <> ""
				Dim header As String = Split(lines(i), ":", 2)(0).Trim()
				Dim value As String = Mid(lines(i), Len(header) + 2).Trim()
				Select Case LCase(header)
					Case "subject" : mail.Subject = value
					Case "messageclass" : mail.MessageClass = value
					Case "attachment", "inline" : mail.Attachments.Add(New Attachment(value, LCase(header) = "inline"))
				End Select
				i += 1
			Loop
			mail.Body = Join(lines.Skip(i + 1).ToArray(), vbNewLine)
			Console.WriteLine(messageFile & ": " & IIf(engine.Send(mail), "sent", "held back"))
		Next
		addIn.YSShutdown()
	End Sub

End Module
