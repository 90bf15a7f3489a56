Option Strict Off
Option Explicit On

Imports ElnetoInterfaceEngine.EventSelectors
Imports ElnetoShared.CYSUtil

<System.Runtime.InteropServices.ProgId("CAttachmentForgetMeNot_NET.CAttachmentForgetMeNot")> _
Partial Public Class CAttachmentForgetMeNot
	Implements ElnetoInterfaceEngine.IModuleAPI

	Private Const m_addInId As Integer = 4
	Private Const m_section As String = "AttachmentForgetMeNot"
	Private Const m_friendlyName As String = "Attachment Forget-Me-Not"

	''' <summary>
	''' Redemption session that YSItemEvent uses to reopen the sent item; it is created only in
	''' YSExplorerOpen, so an explorer must have opened before any send is processed.
	''' </summary>
	Private m_RDOSession As Redemption.RDOSession
	''' <summary>
	''' Registry value names, all stored under m_section below YSUtil_GetAppTitle, read with
	''' GetSetting and written with SaveSetting.
	''' </summary>
	Private Const m_prefAlwaysPrompt As String = "AlwaysPrompt"
	Private Const m_prefKeywords As String = "Keywords"
	Private Const m_prefExceptionsList As String = "ExceptionsList"
	Private Const m_prefBlankSubjectWarningWanted As String = "BlankSubjectWarningWanted"
	Private Const m_prefNormalAttachmentCount As String = "NormalAttachmentCount"

	''' <summary>
	''' Engine reference kept from YSStartup; later calls use it for the Outlook application, for
	''' the send-event subscription and for logging.
	''' </summary>
	Public m_engine As ElnetoInterfaceEngine.IEngineAPI

	''' <summary>
	''' Filled by YSStartup; EnsureSettings reads help entries 11 to 20 from it to build the default
	''' keyword list, so startup has to run before an explorer opens.
	''' </summary>
	Private m_langStrings As Dictionary(Of String, String)

	Private Declare Function IsWindowVisible Lib "user32" (ByVal hWnd As Integer) As Integer
	Private Declare Function ShowWindow Lib "user32" (ByVal hWnd As Integer, ByVal nCmdShow As Integer) As Integer
	Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As Integer) As Integer
	Private Declare Function GetForegroundWindow Lib "user32" () As Integer
	Private Declare Function GetWindow Lib "user32" (ByVal hWnd As Integer, ByVal wCmd As Integer) As Integer

	Private Const GW_HWNDNEXT As Short = 2
	Private Const SW_SHOW As Short = 5

	Private Sub Class_Terminate_Renamed()
		m_RDOSession = Nothing
		m_engine = Nothing
	End Sub

	ReadOnly Property IModuleAPI_Key() As String Implements ElnetoInterfaceEngine.IModuleAPI.Key
		Get
			' The Integer constant becomes a String on return, which Option Strict Off allows.
			IModuleAPI_Key = m_addInId
		End Get
	End Property

	ReadOnly Property IModuleAPI_RegistryName() As String Implements ElnetoInterfaceEngine.IModuleAPI.RegistryName
		Get
			IModuleAPI_RegistryName = m_section
		End Get
	End Property

	ReadOnly Property IModuleAPI_FriendlyName() As String Implements ElnetoInterfaceEngine.IModuleAPI.FriendlyName
		Get
			IModuleAPI_FriendlyName = m_friendlyName
		End Get
	End Property

	ReadOnly Property IModuleAPI_User() As String Implements ElnetoInterfaceEngine.IModuleAPI.User
		Get
			IModuleAPI_User = YSUtil_GetUserNameFromVolumeLicenses
		End Get
	End Property

	ReadOnly Property IModuleAPI_Version() As String Implements ElnetoInterfaceEngine.IModuleAPI.Version
		Get
			IModuleAPI_Version = My.Application.Info.Version.ToString
		End Get
	End Property

	''' <summary>
	''' Loads the language strings, keeps the engine and records this module's id in the registry;
	''' any error is shown and cleared, and the return value is never assigned, so it is always 0.
	''' </summary>
	Private Function IModuleAPI_YSStartup(ByRef Engine As Object) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSStartup

		On Error GoTo [catch]

		YSUtil_LoadLanguageStrings(m_langStrings, m_section)

		' Only the first engine passed in is kept; a later call with a different engine leaves
		' m_engine unchanged.
		If m_engine Is Nothing Then m_engine = Engine
		SaveSetting(YSUtil_GetAppTitle, m_section, "AddInId", m_addInId)

		Exit Function
[catch]:
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "AttachmentForgetMeNot.Startup")
		Err.Clear()

	End Function

	Private Function IModuleAPI_YSShutdown() As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSShutdown

		On Error GoTo [catch]

		Dim lLog As New ElnetoShared.CLog
		lLog.SaveMessage(m_section, "Shutdown", "AttachmentForgetMeNot is stopping", False)
		lLog = Nothing

		' Releasing the engine means WriteToLog and any item event after shutdown would hit a
		' Nothing reference and fail.
		m_engine = Nothing
		m_langStrings = Nothing

		Exit Function
[catch]:
		YSUtil_MsgBox("Error ocurred during shutdown.  Reason: " & Err.Description, MsgBoxResult.Ok, "AttachmentForgetMeNot.YSShutdown")
	End Function

	Private Function IModuleAPI_YSSendMessage(ByRef theMessage As String) As String Implements ElnetoInterfaceEngine.IModuleAPI.YSSendMessage
		On Error GoTo [catch]
		' Gives the same reply whatever text is passed in.
		IModuleAPI_YSSendMessage = "noerror"
		Exit Function
[catch]:
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "AttachmentForgetMeNot.SendMessage")
	End Function

	''' <summary>
	''' Opens a Redemption session over Outlook's own MAPI session and then seeds default settings;
	''' it has no error handler of its own.
	''' </summary>
	Private Function IModuleAPI_YSExplorerOpen(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerOpen
		Dim olApp As Microsoft.Office.Interop.Outlook.Application
		Dim olNs As Microsoft.Office.Interop.Outlook.NameSpace
		olApp = m_engine.olApp
		olNs = olApp.GetNamespace("MAPI")
		m_RDOSession = CreateObject("SSOutlook.SSRDOSession")
		' Handing over Outlook's MAPIOBJECT makes the RDO session share Outlook's existing logon
		' rather than logging on again.
		m_RDOSession.MAPIOBJECT = olNs.MAPIOBJECT
		olNs = Nothing
		olApp = Nothing

		EnsureSettings()
	End Function

	Private Function IModuleAPI_YSExplorerClose(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerClose

	End Function

	Private Function IModuleAPI_YSExplorerActivate(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerActivate

	End Function

	Private Function IModuleAPI_YSExplorerDeactivate(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerDeactivate

	End Function

	Private Function YSInspectorDeactivate(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer

	End Function

	Private Function IModuleAPI_YSInspectorOpen(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorOpen

		On Error GoTo [catch]

		' Runs on every inspector open, so the send subscription is requested again each time; the
		' empty strings are passed through to the engine as they stand.
		m_engine.YSSubscribeToItemEvent(Me, EventSelectorType.olItemSend, "", "")

		Exit Function
[catch]:
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "AttachmentForgetMeNot.YSInspectorOpen")
	End Function

	Private Function IModuleAPI_YSInspectorClose(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorClose

	End Function

	Private Function IModuleAPI_YSInspectorActivate(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorActivate

	End Function

	Private Function IModuleAPI_YSInspectorDeactivate(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorDeactivate

	End Function

	Private Function IModuleAPI_YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSButtonAction

	End Function

	Private Function IModuleAPI_YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSMenuAction

	End Function

	Private Function IModuleAPI_YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSHotkeyAction

	End Function

	''' <summary>
	''' On olItemSend, runs the blank-subject check first, then skips task requests and already
	''' submitted items, saves the item, reopens it through Redemption, and asks the user whether to
	''' send if AlwaysPrompt is set or if attachment keywords appear with no extra attachments;
	''' Cancel = True stops the send.
	''' </summary>
	Private Function IModuleAPI_YSItemEvent(ByRef eventSelector As EventSelectorType, ByRef item As Object, ByRef Cancel As Boolean, ByRef itemParentEntryId As String, ByRef itemParentFolderId As String) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSItemEvent

		On Error GoTo [catch]

		' Cancel starts False, so every early exit and every error handled by the catch lets the
		' send continue.
		Cancel = False
		Select Case eventSelector
			Case EventSelectorType.olItemSend

				'' Check about blank subject warning, if needed
				Dim blankSubjectWarningWanted As Integer = GetSetting(YSUtil_GetAppTitle(), m_section, m_prefBlankSubjectWarningWanted, 0)
				If blankSubjectWarningWanted Then
					Dim subjectText As String
					Err.Clear()
					' Reading Subject under Resume Next keeps an item without a readable Subject
					' from jumping to the catch handler.
					On Error Resume Next
					subjectText = item.Subject
					On Error GoTo [catch]
					If Err.Number = 0 Then
						' Trim strips spaces, so a subject made only of spaces counts as blank.
						If Trim(subjectText) = "" Then
							Dim textDlg As New frmYesNoBlankSubject
							textDlg.ShowDialog()
							Dim userResponse As MsgBoxResult = textDlg.result
							' Only an explicit No cancels; any other dialog result lets the send
							' go on.
							If userResponse = MsgBoxResult.No Then
								Cancel = True
							Else
								Cancel = False
							End If
							textDlg = Nothing
						End If
					End If
				End If

				' Returning here skips the attachment checks, so a user who cancelled over the
				' blank subject is not asked a second time.
				If Cancel = True Then Return 0

				' Ignore the item if we're a task request or if it's already been submitted
				If OutlookTypeName(item) = "TaskRequestAcceptItem" Or OutlookTypeName(item) = "TaskRequestDeclineItem" Or OutlookTypeName(item) = "TaskRequestItem" Or OutlookTypeName(item) = "TaskRequestUpdateItem" Then
					Exit Function
				ElseIf item.Submitted = True Then
					Exit Function
				End If

				' Only valid for mail, post, meeting, report, and task requests
				If OutlookTypeName(item) = "MailItem" Or OutlookTypeName(item) = "PostItem" Or OutlookTypeName(item) = "MeetingItem" Or OutlookTypeName(item) = "ReportItem" Or OutlookTypeName(item) = "TaskRequestAcceptItem" Or OutlookTypeName(item) = "TaskRequestDeclineItem" Or OutlookTypeName(item) = "TaskRequestItem" Or OutlookTypeName(item) = "TaskRequestUpdateItem" Then
					Dim doSave As Boolean = True

					' 2013 bug: doing the save of a meeting invitation that was declined causes an echo or
					' occurs double.  Just don't do it for that item type
					Dim olApplication As Microsoft.Office.Interop.Outlook.Application
					olApplication = m_engine.olApp
					Dim olVersion As String = olApplication.Version
					If olVersion.StartsWith("15") Then
						' 2013 has a save bug related to message class declined meetings.
						If OutlookTypeName(item) = "MeetingItem" Then
							doSave = False
							WriteToLog("ProcessItem", "Save declined for " & OutlookTypeName(item) & " with subject '" & item.Subject & "'")
						End If
					End If

					' An item with no unsaved changes is not saved again.
					If item.Saved Then doSave = False

					' Resume Next stays in force up to the On Error GoTo below, so failures in
					' Save, the signed check or the Redemption lookups are swallowed and show up
					' only as rOlMail being Nothing.
					On Error Resume Next ' 2010 seems to randomly cause an "item.Save error id:238ff" for some users 
					If doSave Then
						item.Save()
						WriteToLog("ProcessItem", "Calling Save on " & OutlookTypeName(item) & " with subject '" & item.Subject & "'")
					End If

					' The flag tells Redemption how to open the item; when it is True the result
					' is treated as an encrypted envelope and swapped for its decrypted message.
					Dim isSignedOrEncrypted As Boolean = IsItSignedOrEncrypted(item)
					Dim rOlMail As Redemption.RDOMail = m_RDOSession.GetRDOObjectFromOutlookObject(item, isSignedOrEncrypted)

					If isSignedOrEncrypted Then
						Dim rOlEnvelope As Redemption.RDOEncryptedMessage = CType(rOlMail, Redemption.RDOEncryptedMessage)
						rOlMail = Nothing
						rOlMail = rOlEnvelope.GetDecryptedMessage()
					End If

					' Fallback order: look up by EntryID, then by subject in Drafts; if both fail
					' the user is told and the send proceeds because Cancel is still False.
					If rOlMail Is Nothing Then
						Dim strId As String = item.EntryID
						rOlMail = m_RDOSession.GetMessageFromID(strId)
						If rOlMail Is Nothing Then
							rOlMail = FindInDrafts(m_RDOSession, item.Subject)
						End If
						' Clears any error swallowed above, so it does not linger into the On
						' Error GoTo section that follows.
						Err.Clear()
						If rOlMail Is Nothing Then
							YSUtil_MsgBox("Error occurred: Failed to obtain item.")
							Exit Function
						End If
					End If


					' Time to do some work...
					On Error GoTo [catch]

					Dim realAttachments As ElnetoShared.CRealAttachments

					' Before looking for keywords, check if the user wants to always be warned.
					Dim alwaysPrompt As Integer = GetSetting(YSUtil_GetAppTitle, m_section, m_prefAlwaysPrompt, "0")
					If alwaysPrompt Then
						' Yes - user wants to be warned, regardless of whether attachments are found in message.
						Dim attFrm As New frmYesNo

						attFrm.ShowDialog()
						Dim userResponse As MsgBoxResult = attFrm.result
						attFrm = Nothing

						If userResponse = MsgBoxResult.No Then
							Cancel = True
						Else
							Cancel = False
						End If

					Else

						' No - user wants to be warned only when keyword and real attachments are found.
						Dim normalAttachmentCount As Integer = GetSetting(YSUtil_GetAppTitle, m_section, m_prefNormalAttachmentCount, 0)

						' See if CRealAttachments thinks this is a real attachment.
						realAttachments = New ElnetoShared.CRealAttachments
						olApplication = m_engine.olApp
						realAttachments.olApp = olApplication
						realAttachments.Section = m_section
						' Counts attachments on the Outlook item, while the keyword text below
						' comes from the Redemption copy.
						Dim actualAttachmentCount As Integer = realAttachments.Count(item)
						If actualAttachmentCount <= normalAttachmentCount Then
							' Since attachments have been accounted for we don't have to check whether the message
							' contains any.  We only need to determine whether or not any irrelevant inline attachments
							' are attached.  Start by checking if this user wants to be warned about this message.

							' Get list of keywords and exceptions.
							Dim thePref As String = GetSetting(YSUtil_GetAppTitle, m_section, m_prefKeywords, "Not Found")
							If thePref <> "Not Found" Then

								' Check if the message mentions an attachment at all.
								Dim attKeywords As New ElnetoShared.CKeywords
								attKeywords.KeywordList = thePref
								' Lower-casing lets the literal searches below find "-----Original
								' Message" and "From:" in any case.
								Dim messageText As String = LCase(rOlMail.Subject) & " " & LCase(rOlMail.Body)
								Dim loc As Integer
								' Strip out everything below original message
								loc = InStr(1, messageText, "-----original message")
								If loc Then
									messageText = Left(messageText, loc)
								Else
									' Strip out everything below forwarded message
									loc = InStr(1, messageText, "from:")
									If loc Then
										messageText = Left(messageText, loc - 1)
									End If
								End If

								Dim keywordCount As Integer = 0
								Dim lookFor As String
								Dim i As Integer
								' Each phrase is a regular expression and every match adds to the
								' count. Example: a phrase matching "attached" three times adds 3.
								For i = 0 To attKeywords.PhraseCount - 1
									lookFor = attKeywords.PhraseItem(i)
									loc = FindRegularExpressionMatch(messageText, lookFor)
									If loc Then
										keywordCount = keywordCount + loc
									End If
								Next
								attKeywords = Nothing

								' Subtract the exceptions found in the e-mail
								Dim thePref1 As String = GetSetting(YSUtil_GetAppTitle, m_section, m_prefExceptionsList, "")
								If thePref1 <> "" Then
									Dim attExceptions As New ElnetoShared.CKeywords
									attExceptions.KeywordListDelimiter = ";"
									attExceptions.KeywordList = thePref1
									For i = 0 To attExceptions.PhraseCount - 1
										lookFor = attExceptions.PhraseItem(i)
										' Exceptions are matched as plain case-insensitive text,
										' not as regular expressions, with YSUtil_Compare tried
										' when InStr finds nothing.
										loc = InStr(1, messageText, lookFor, vbTextCompare)
										If loc = 0 Then
											loc = YSUtil_Compare(messageText, lookFor)
										End If
										If loc Then
											keywordCount = keywordCount - 1
										End If
									Next

								End If

								Dim keywordsWereFound As Boolean
								' The prompt shows only when the net count is above zero;
								' exceptions can push it to zero or below.
								If keywordCount > 0 Then
									keywordsWereFound = True
								Else
									keywordsWereFound = False
								End If

								If keywordsWereFound Then
									Dim attFrm As New frmYesNo
									attFrm.ShowDialog()
									Dim userResponse As MsgBoxResult = attFrm.result
									attFrm = Nothing
									If userResponse = MsgBoxResult.No Then
										Cancel = True
									Else
										Cancel = False
									End If
								End If

							End If

						End If

					End If
					rOlMail = Nothing
					realAttachments = Nothing
					olApplication = Nothing
				End If
		End Select

		Exit Function

[catch]:
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "AttachmentForgetMeNot.YSItemEvent")
	End Function

	''' <summary>
	''' First compares the lower-cased message class with four signed or secure classes. For mail
	''' and post items with no class match, it reads a flags property instead. For RDO objects, the
	''' flags always decide. On error it shows a message and returns False.
	''' </summary>
	Private Function IsItSignedOrEncrypted(olEmail) As Boolean
		On Error GoTo [catch]

		Dim messageClass As String
		messageClass = olEmail.MessageClass
		messageClass = messageClass.ToLower()

		Dim retValue As Boolean

		If messageClass = "ipm.note.smime.multipartsigned" Then
			retValue = True
		ElseIf messageClass = "ipm.note.secure.sign" Then
			retValue = True
		ElseIf messageClass = "ipm.note.secure" Then
			retValue = True
		ElseIf messageClass = "ipm.note.smime" Then
			retValue = True
		Else
			retValue = False
		End If

		WriteToLog("SignedOrEncrypted", "MessageClass: " & messageClass & "; Signed: " & retValue)

		' Use PropertyAccessor to determine if this item is really signed.
		' http://msdn2.microsoft.com/en-us/library/microsoft.office.interop.outlook.propertyaccessor.aspx
		If OutlookTypeName(olEmail) = "MailItem" Or OutlookTypeName(olEmail) = "PostItem" Then
			If retValue = False Then
				Dim propAcc As Microsoft.Office.Interop.Outlook.PropertyAccessor
				propAcc = olEmail.PropertyAccessor
				Dim mapiProps As Long
				mapiProps = propAcc.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x6E010003")
				WriteToLog("IsItSigned", "Original flag value is: " & mapiProps)

				' Bit &H1 is only logged as encrypted; only bit &H2 changes the result, so an item
				' with just &H1 set returns False on this path.
				If mapiProps And &H1 Then
					WriteToLog("IsItSigned", "Encrypted: True")
				End If

				If mapiProps And &H2 Then
					WriteToLog("IsItSigned", "Signed: True")
					retValue = True
				Else
					WriteToLog("IsItSigned", "Signed: False")
					retValue = False
				End If
				YSUtil_DestroyComObject(propAcc)
				propAcc = Nothing
			End If
		ElseIf OutlookTypeName(olEmail).StartsWith("RDO") Then
			Dim mapiProps As Long
			mapiProps = olEmail.Fields("http://schemas.microsoft.com/mapi/proptag/0x6E010003")
			WriteToLog("IsItSignedRDO", "Original flag value is: " & mapiProps)

			If mapiProps And &H1 Then
				WriteToLog("IsItSignedRDO", "Encrypted: True")
			End If

			If mapiProps And &H2 Then
				WriteToLog("IsItSignedRDO", "Signed: True")
				retValue = True
			Else
				WriteToLog("IsItSignedRDO", "Signed: False")
				retValue = False
			End If
		End If

		IsItSignedOrEncrypted = retValue
		Exit Function
[catch]:
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "AttachmentForgetMeNot.IsItSignedOrEncrypted")
	End Function

	''' <summary>
	''' Returns how many case-insensitive matches the pattern has in findIn. It returns 0 for empty
	''' text or no match, and also for an empty pattern, after a message. An invalid pattern shows
	''' two messages and returns the result of YSUtil_Compare.
	''' </summary>
	Private Function FindRegularExpressionMatch(ByRef findIn As String, ByRef pattern As String) As Integer

		On Error GoTo [catch]

		FindRegularExpressionMatch = 0
		If findIn <> "" Then
			If pattern <> "" Then
				Dim myRegex As System.Text.RegularExpressions.Regex
				myRegex = New System.Text.RegularExpressions.Regex(pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
				If myRegex.IsMatch(findIn) Then
					Dim matches As System.Text.RegularExpressions.MatchCollection
					' The shared Regex.Matches parses the pattern again; IsMatch above only
					' decides whether counting is needed.
					matches = System.Text.RegularExpressions.Regex.Matches(findIn, pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
					Return matches.Count
				End If
			Else
				YSUtil_MsgBox("Error occurred.  Reason: No pattern specified.", MsgBoxResult.Ok, "AttachmentForgetMeNot.FindRegularExpressionMatch")
			End If
		End If

		Exit Function
[catch]:
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "AttachmentForgetMeNot.FindRegularExpressionMatch")
		Err.Clear()
		YSUtil_MsgBox("Continuing...", MsgBoxResult.Ok, "AttachmentForgetMeNot.FindRegularExpressionMatch")
		Return YSUtil_Compare(findIn, pattern)

	End Function

	''' <summary>
	''' Writes a default only for AlwaysPrompt ("0") and Keywords, leaving existing values
	''' untouched; the other preferences rely on the defaults given where they are read.
	''' </summary>
	Private Sub EnsureSettings()
		On Error GoTo [catch]

		' Make sure all settings are there, so users don't get a "blank" prefs dialog when they see it the first time
		Dim thePref As String
		thePref = GetSetting(YSUtil_GetAppTitle, m_section, m_prefAlwaysPrompt, "Not Found")
		If thePref = "Not Found" Then
			SaveSetting(YSUtil_GetAppTitle, m_section, m_prefAlwaysPrompt, "0")
		End If
		thePref = GetSetting(YSUtil_GetAppTitle, m_section, m_prefKeywords, "Not Found")
		If thePref = "Not Found" Then
			' The default keyword list is help entries 11 to 20 from the language strings, joined
			' with new lines, so it depends on YSStartup having loaded m_langStrings.
			SaveSetting(YSUtil_GetAppTitle, m_section, m_prefKeywords, _
				YSUtil_GetHelpForControl(m_langStrings, 11) & vbNewLine & _
				YSUtil_GetHelpForControl(m_langStrings, 12) & vbNewLine & _
				YSUtil_GetHelpForControl(m_langStrings, 13) & vbNewLine & _
				YSUtil_GetHelpForControl(m_langStrings, 14) & vbNewLine & _
				YSUtil_GetHelpForControl(m_langStrings, 15) & vbNewLine & _
				YSUtil_GetHelpForControl(m_langStrings, 16) & vbNewLine & _
				YSUtil_GetHelpForControl(m_langStrings, 17) & vbNewLine & _
				YSUtil_GetHelpForControl(m_langStrings, 18) & vbNewLine & _
				YSUtil_GetHelpForControl(m_langStrings, 19) & vbNewLine & _
				YSUtil_GetHelpForControl(m_langStrings, 20))
		End If

		Exit Sub
[catch]:
		YSUtil_MsgBox("Error occurred in EnsureSettings  Reason: " & Err.Description, , "AttachmentForgetMeNot.EnsureSettings")
	End Sub

	Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
		' Passes Me so the engine can tell which module the entry came from; this fails once
		' YSShutdown has set m_engine to Nothing.
		m_engine.WriteToLog(Me, functionName, msg)
	End Sub

End Class
