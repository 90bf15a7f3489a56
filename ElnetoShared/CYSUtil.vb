Option Strict Off
Option Explicit On

' Helpers shared by the suite's modules.
Public Module CYSUtil

	Private Const m_appTitle As String = "Elneto"

	' The title under which the suite keeps its settings.
	Public Function YSUtil_GetAppTitle() As String
		YSUtil_GetAppTitle = m_appTitle
	End Function

	' Reads the language file <section>.lang beside the suite's assemblies, lines id=text.
	Public Sub YSUtil_LoadLanguageStrings(ByRef strings As Dictionary(Of String, String), ByVal section As String)
		strings = New Dictionary(Of String, String)
		Dim langFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(CYSUtil).Assembly.Location), section & ".lang")
		For Each line As String In IO.File.ReadAllLines(langFile)
			Dim pos As Integer = InStr(line, "=")
			If pos > 0 Then strings(Left(line, pos - 1).Trim()) = Mid(line, pos + 1)
		Next
	End Sub

	Public Function YSUtil_GetHelpForControl(ByVal strings As Dictionary(Of String, String), ByVal id As Integer) As String
		YSUtil_GetHelpForControl = ""
		If strings IsNot Nothing AndAlso strings.ContainsKey(CStr(id)) Then YSUtil_GetHelpForControl = strings(CStr(id))
	End Function

	Public Function YSUtil_MsgBox(ByVal prompt As String, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As String = "") As MsgBoxResult
		If title = "" Then title = YSUtil_GetAppTitle()
		YSUtil_MsgBox = MsgBox(prompt, buttons, title)
	End Function

	' 1 when the text holds the pattern, a Like wildcard, whatever the case; else 0.
	Public Function YSUtil_Compare(ByVal text As String, ByVal pattern As String) As Integer
		YSUtil_Compare = IIf(LCase(text) Like "*" & LCase(pattern) & "*", 1, 0)
	End Function

	Public Function OutlookTypeName(ByVal obj As Object) As String
		OutlookTypeName = TypeName(obj)
	End Function

	Public Sub YSUtil_DestroyComObject(ByVal obj As Object)
		If obj IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(obj) Then Runtime.InteropServices.Marshal.ReleaseComObject(obj)
	End Sub

	' The licensee's name as an installed volume licence stored it; "" where none is installed.
	Public Function YSUtil_GetUserNameFromVolumeLicenses() As String
		YSUtil_GetUserNameFromVolumeLicenses = GetSetting(m_appTitle, "VolumeLicense", "UserName", "")
	End Function

	' The first message in the session's Drafts folder with that subject, else Nothing.
	Public Function FindInDrafts(ByVal session As Redemption.RDOSession, ByVal subject As String) As Redemption.RDOMail
		FindInDrafts = Nothing
		For Each draft As Redemption.RDOMail In session.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderDrafts).Items
			If draft.Subject = subject Then Return draft
		Next
	End Function

End Module
