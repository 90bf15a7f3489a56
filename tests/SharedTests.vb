Imports ElnetoShared
Imports ElnetoShared.CYSUtil
Imports Xunit

' The rules of the shared library that the send check rests on.
Public Class SharedTests

	<Fact>
	Public Sub Keywords_SplitOnTheDelimiterIntoTrimmedPhrases()
		' Splitting CRLF lines on the default LF leaves a trailing CR, which Trim removes. The
		' blank line and the empty tail after the final LF drop out, leaving two phrases.
		Dim keywords As New CKeywords With {.KeywordList = " attach " & vbCrLf & vbCrLf & "enclos" & vbLf}
		Assert.Equal(2, keywords.PhraseCount)
		Assert.Equal("attach", keywords.PhraseItem(0))
		Assert.Equal("enclos", keywords.PhraseItem(1))
		Dim exceptions As New CKeywords With {.KeywordListDelimiter = ";", .KeywordList = "no attachment; ;signature"}
		Assert.Equal(2, exceptions.PhraseCount)
		Assert.Equal("signature", exceptions.PhraseItem(1))
	End Sub

	<Fact>
	Public Sub Compare_MatchesAWildcardAnywhereWhateverTheCase()
		Assert.Equal(1, YSUtil_Compare("Please SEE the report.", "see*Report"))
		' The wildcard needs "see" before "report", so text with them the other way round gives 0.
		Assert.Equal(0, YSUtil_Compare("The report, see.", "see*report"))
	End Sub

	<Fact>
	Public Sub LanguageStrings_AMissingIdGivesEmpty()
		Dim strings As Dictionary(Of String, String) = Nothing
		YSUtil_LoadLanguageStrings(strings, "AttachmentForgetMeNot")
		' This reads AttachmentForgetMeNot.lang beside the assemblies: id 11 must be present there
		' and id 21 absent.
		Assert.Equal("\battach", YSUtil_GetHelpForControl(strings, 11))
		Assert.Equal("", YSUtil_GetHelpForControl(strings, 21))
	End Sub

End Class
