Option Strict Off
Option Explicit On

' The suite's log file, in the user's local application data.
Public Class CLog

	''' <summary>
	''' Appends one line, a timestamp then section.functionName: message, to a log named after the
	''' app title in a folder of that title.
	''' </summary>
	Public Sub SaveMessage(ByVal section As String, ByVal functionName As String, ByVal message As String, ByVal flag As Boolean)
		Dim logFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), YSUtil_GetAppTitle())
		' CreateDirectory does nothing when the folder already exists, so each call can append
		' without checking first.
		IO.Directory.CreateDirectory(logFolder)
		IO.File.AppendAllText(IO.Path.Combine(logFolder, YSUtil_GetAppTitle() & ".log"), Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & section & "." & functionName & ": " & message & vbNewLine)
	End Sub

End Class
