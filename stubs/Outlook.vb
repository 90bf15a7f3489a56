' Stand-in for Outlook's object model (Microsoft.Office.Interop.Outlook), which no package serves: the members that
' the module and its host call, over a store of saved items in memory.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Outlook

	Public Enum OlItemType
		olMailItem = 0
	End Enum

	Public Class Application
		Private ReadOnly m_session As New [NameSpace]

		Public Property Version() As String = "16.0.0.0"

		Public Function GetNamespace(ByVal type As String) As [NameSpace]
			Return m_session
		End Function

		''' <summary>
		''' The item type is ignored and a mail item always comes back; Outlook creates the type the
		''' argument names.
		''' </summary>
		Public Function CreateItem(ByVal itemType As OlItemType) As MailItem
			Return New MailItem(m_session.MAPIOBJECT)
		End Function
	End Class

	Public Class [NameSpace]
		' The store of saved items.
		Public ReadOnly Property MAPIOBJECT() As New List(Of MailItem)
	End Class

	Public Class Explorer
	End Class

	Public Class Inspector
	End Class

	Public Class PropertyAccessor
		Private ReadOnly m_values As New Dictionary(Of String, Object)

		Public Function GetProperty(ByVal schemaName As String) As Object
			If Not m_values.ContainsKey(schemaName) Then Throw New COMException("The property """ & schemaName & """ is unknown or cannot be found.")
			Return m_values(schemaName)
		End Function

		Public Sub SetProperty(ByVal schemaName As String, ByVal value As Object)
			m_values(schemaName) = value
		End Sub
	End Class

	Public Class MailItem
		Private ReadOnly m_store As List(Of MailItem)

		Friend Sub New(ByVal store As List(Of MailItem))
			m_store = store
			PropertyAccessor.SetProperty("http://schemas.microsoft.com/mapi/proptag/0x6E010003", 0)
		End Sub

		Public Property Subject() As String = ""
		Public Property Body() As String = ""
		Public Property MessageClass() As String = "IPM.Note"
		''' <summary>
		''' Settable here, unlike Outlook, where Submitted is read-only.
		''' </summary>
		Public Property Submitted() As Boolean
		Public Property Saved() As Boolean
		Public Property EntryID() As String = ""
		Public ReadOnly Property PropertyAccessor() As New PropertyAccessor
		''' <summary>
		''' A zero-based list here; Outlook's Attachments collection is one-based.
		''' </summary>
		Public ReadOnly Property Attachments() As New List(Of Attachment)

		Public Sub Save()
			If EntryID = "" Then
				EntryID = Guid.NewGuid().ToString("N").ToUpper()
				m_store.Add(Me)
			End If
			Saved = True
		End Sub
	End Class

	Public Class Attachment
		Public Sub New(ByVal fileName As String, ByVal hiddenInBody As Boolean)
			Me.FileName = fileName
			If hiddenInBody Then PropertyAccessor.SetProperty("http://schemas.microsoft.com/mapi/proptag/0x7FFE000B", True)
		End Sub

		Public ReadOnly Property FileName() As String
		Public ReadOnly Property PropertyAccessor() As New PropertyAccessor
	End Class

End Namespace
