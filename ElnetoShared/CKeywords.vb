Option Strict Off
Option Explicit On

' A list of phrases, one between each delimiter; phrases are trimmed and empty ones dropped.
Public Class CKeywords

	Public Property KeywordList() As String = ""
	Public Property KeywordListDelimiter() As String = vbLf

	Private Function Phrases() As String()
		Phrases = Split(KeywordList, KeywordListDelimiter).Select(Function(phrase) phrase.Trim()).Where(Function(phrase) phrase <> "").ToArray()
	End Function

	Public ReadOnly Property PhraseCount() As Integer
		Get
			PhraseCount = Phrases().Length
		End Get
	End Property

	Public ReadOnly Property PhraseItem(ByVal index As Integer) As String
		Get
			PhraseItem = Phrases()(index)
		End Get
	End Property

End Class
