Imports System.Windows.Forms
Imports ElnetoInterfaceEngine
Imports ElnetoShared.CYSUtil
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' One test a job, through the engine stand-in that loads the module by its ProgId, as the example host does.
Public Class JobTests
	Implements IDisposable

	''' <summary>
	''' Settings section under the app title; Load empties and refills it before each module start,
	''' so tests don't see each other's settings.
	''' </summary>
	Private Const Section As String = "AttachmentForgetMeNot"
	Private ReadOnly m_engine As New CEngine
	Private m_module As IModuleAPI
	Private m_dialogs As String = ""
	Private m_answer As MsgBoxResult
	''' <summary>
	''' A Windows Forms timer ticks through the thread's message loop, so it can fire while a modal
	''' dialog runs its own loop inside a send.
	''' </summary>
	Private ReadOnly m_answerer As New Timer With {.Interval = 100, .Enabled = True}

	Public Sub New()
		AddHandler m_answerer.Tick, AddressOf AnswerDialog
	End Sub

	' Clears the module's settings, saves the given ones (name, value, ...), then loads the module.
	Private Sub Load(ParamArray settings As String())
		' DeleteSetting throws when the section does not exist yet, as on a first run, so the
		' error is swallowed.
		Try
			DeleteSetting(YSUtil_GetAppTitle(), Section)
		Catch
		End Try
		' The settings come in name/value pairs: Load("AlwaysPrompt", "1") saves AlwaysPrompt=1.
		' An odd count makes settings(i + 1) run past the end.
		For i As Integer = 0 To settings.Length - 1 Step 2
			SaveSetting(YSUtil_GetAppTitle(), Section, settings(i), settings(i + 1))
		Next
		' The module is created by ProgId through COM, as the example host does. The engine's Load
		' then starts it and opens an explorer and an inspector to it.
		m_module = CreateObject("CAttachmentForgetMeNot_NET.CAttachmentForgetMeNot")
		m_engine.Load(m_module)
	End Sub

	Private Function NewMail(subject As String, body As String, ParamArray attachments As Outlook.Attachment()) As Outlook.MailItem
		NewMail = m_engine.olApp.CreateItem(Outlook.OlItemType.olMailItem)
		NewMail.Subject = subject
		NewMail.Body = body
		NewMail.Attachments.AddRange(attachments)
	End Function

	' Answers each dialog that opens while the test runs, error boxes too, and notes the dialogs by name.
	Private Sub AnswerDialog()
		For Each dialog As Form In Application.OpenForms
			If dialog.Visible Then
				m_dialogs &= dialog.GetType().Name & " "
				' Yes presses the accept button and anything else the cancel one; on frmYesNo
				' these are its Yes and No buttons.
				Dim button As IButtonControl = If(m_answer = MsgBoxResult.Yes, dialog.AcceptButton, dialog.CancelButton)
				' A form with no such button is just closed; frmYesNo's result then stays No.
				If button Is Nothing Then dialog.Close() Else button.PerformClick()
				Exit For
			End If
		Next
	End Sub

	''' <summary>
	''' With the default No, an unexpected prompt holds the mail back, so a test that expects True
	''' fails.
	''' </summary>
	Private Function Send(item As Outlook.MailItem, Optional answer As MsgBoxResult = MsgBoxResult.No) As Boolean
		m_answer = answer
		Send = m_engine.Send(item)
	End Function

	Public Sub Dispose() Implements IDisposable.Dispose
		m_answerer.Dispose()
	End Sub

	<Fact>
	Public Sub Load_ListsTheModule()
		Load()
		Assert.Equal("4", m_module.Key)
		Assert.Equal("AttachmentForgetMeNot", m_module.RegistryName)
		Assert.Equal("Attachment Forget-Me-Not", m_module.FriendlyName)
		Assert.Equal(GetType(AttachmentForgetMeNot.frmYesNo).Assembly.GetName().Version.ToString(), m_module.Version)
		Assert.Equal("", m_module.User)
	End Sub

	<Fact>
	Public Sub StartupAndExplorerOpen_SaveTheDefaultSettings()
		Load()
		Assert.Equal("4", GetSetting(YSUtil_GetAppTitle(), Section, "AddInId"))
		Assert.Equal("0", GetSetting(YSUtil_GetAppTitle(), Section, "AlwaysPrompt"))
		' Keywords are split on LF, CKeywords' default delimiter: ten entries, none blank once
		' trimmed.
		Dim keywords As String() = GetSetting(YSUtil_GetAppTitle(), Section, "Keywords").Split(ChrW(10))
		Assert.Equal(10, keywords.Length)
		Assert.DoesNotContain("", keywords.Select(Function(keyword) keyword.Trim()))
	End Sub

	<Fact>
	Public Sub SendCheck_KeywordAboveQuotedTextWithoutAttachmentAsks()
		Load()
		' No holds the mail back and Yes sends it. The last two mails have the keyword only below
		' an "-----Original Message-----" or "From:" line and go without a prompt, so just two
		' dialogs open.
		Assert.False(Send(NewMail("Report", "Please find the report attached.")))
		Assert.True(Send(NewMail("Report", "Please find the report attached."), MsgBoxResult.Yes))
		Assert.True(Send(NewMail("Re: lunch", "Fine." & vbNewLine & "-----Original Message-----" & vbNewLine & "See attached.")))
		Assert.True(Send(NewMail("Fw: lunch", "Fine." & vbNewLine & "From: Ann" & vbNewLine & "See attached.")))
		Assert.Equal("frmYesNo frmYesNo ", m_dialogs)
	End Sub

	<Fact>
	Public Sub SendCheck_OnlyRealAttachmentsCountAgainstNormalAttachmentCount()
		Load()
		' The inline logo is hidden and doesn't count, so this asks. Adding report.pdf gives one
		' real attachment and sends without asking.
		Assert.False(Send(NewMail("Report", "Attached.", New Outlook.Attachment("logo.png", True))))
		Assert.True(Send(NewMail("Report", "Attached.", New Outlook.Attachment("logo.png", True), New Outlook.Attachment("report.pdf", False))))
		' With NormalAttachmentCount at 1, a single real attachment counts as none: the mail asks
		' and, answered No, is held back.
		SaveSetting(YSUtil_GetAppTitle(), Section, "NormalAttachmentCount", "1")
		Assert.False(Send(NewMail("Report", "Attached.", New Outlook.Attachment("report.pdf", False))))
		Assert.Equal("frmYesNo frmYesNo ", m_dialogs)
	End Sub

	<Fact>
	Public Sub SendCheck_ExceptionPhraseOrWildcardTakesBackOneKeyword()
		' Exceptions are split on semicolons: a plain phrase and a Like wildcard.
		Load("ExceptionsList", "no attachment;see * at noon")
		Assert.True(Send(NewMail("Lunch", "No attachment needed.")))
		Assert.True(Send(NewMail("Lunch", "The attached menu: see you at noon.")))
		' Two keyword hits, "attached" and "attachment", minus the one exception still leave one,
		' so this asks.
		Assert.False(Send(NewMail("Report", "Please find the report attached. The lunch menu needs no attachment.")))
		Assert.Equal("frmYesNo ", m_dialogs)
	End Sub

	<Fact>
	Public Sub SendCheck_AlwaysPromptAsksForEveryMail()
		Load("AlwaysPrompt", "1")
		Assert.False(Send(NewMail("Lunch", "See you at noon.")))
		Assert.Equal("frmYesNo ", m_dialogs)
	End Sub

	<Fact>
	Public Sub SendCheck_BlankSubjectWarning()
		Load("BlankSubjectWarningWanted", "1")
		Assert.False(Send(NewMail(" ", "See you at noon.")))
		Assert.True(Send(NewMail("", "See you at noon."), MsgBoxResult.Yes))
		Assert.Equal("frmYesNoBlankSubject frmYesNoBlankSubject ", m_dialogs)
	End Sub

	<Fact>
	Public Sub SendCheck_SignedMessageIsReadDecryptedAndLogged()
		Load()
		Dim signedByClass As Outlook.MailItem = NewMail("Report", "Please find the report attached.")
		signedByClass.MessageClass = "IPM.Note.SMIME.MultipartSigned"
		Dim signedByFlag As Outlook.MailItem = NewMail("Report", "Please find the report attached.")
		signedByFlag.PropertyAccessor.SetProperty("http://schemas.microsoft.com/mapi/proptag/0x6E010003", 2)
		Dim engineLog As New IO.StringWriter
		Dim console As IO.TextWriter = System.Console.Out
		System.Console.SetOut(engineLog)
		Try
			Assert.False(Send(signedByClass))
			Assert.False(Send(signedByFlag))
		Finally
			System.Console.SetOut(console)
		End Try
		Assert.Equal("frmYesNo frmYesNo ", m_dialogs)
		Assert.Contains("AttachmentForgetMeNot.SignedOrEncrypted: MessageClass: ipm.note.smime.multipartsigned; Signed: True", engineLog.ToString())
		Assert.Contains("AttachmentForgetMeNot.IsItSigned: Signed: True", engineLog.ToString())
	End Sub

	<Fact>
	Public Sub SendCheck_SubmittedMessagePassesUntouched()
		Load("AlwaysPrompt", "1")
		Dim mail As Outlook.MailItem = NewMail("Lunch", "See you at noon.")
		' Already submitted: it passes even with AlwaysPrompt on. Its EntryID stays empty, so it
		' was never saved.
		mail.Submitted = True
		Assert.True(Send(mail))
		Assert.Equal("", m_dialogs)
		Assert.Equal("", mail.EntryID)
	End Sub

	<Fact>
	Public Sub SendMessage_AnswersNoError()
		Load()
		Assert.Equal("noerror", m_module.YSSendMessage("hello"))
	End Sub

	<Fact>
	Public Sub Shutdown_LogsAndLetsGoOfTheEngine()
		Load()
		' The shutdown line goes to the file that CLog.SaveMessage writes, so it is read back from
		' that path.
		m_module.YSShutdown()
		Dim logFile As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), YSUtil_GetAppTitle(), YSUtil_GetAppTitle() & ".log")
		Assert.EndsWith("AttachmentForgetMeNot.Shutdown: AttachmentForgetMeNot is stopping", IO.File.ReadAllLines(logFile).Last())
		' CObj makes the access late-bound, reaching the module's m_engine field, which must be
		' Nothing after shutdown.
		Assert.Null(CObj(m_module).m_engine)
	End Sub

End Class
