' Stand-in for the Redemption library, which reads Outlook's items over MAPI: a session over the Outlook stand-in's
' store of saved items.
Imports System.Runtime.InteropServices

Namespace Redemption

	Public Enum rdoDefaultFolders
		olFolderDrafts = 16
	End Enum

	<ProgId("SSOutlook.SSRDOSession")>
	Public Class RDOSession
		' Outlook's store of saved items, as its NameSpace.MAPIOBJECT hands it on.
		Public Property MAPIOBJECT() As Object

		Public Function GetRDOObjectFromOutlookObject(ByVal item As Object, Optional ByVal encrypted As Boolean = False) As RDOMail
			If encrypted Then Return New RDOEncryptedMessage(item)
			Return New RDOMail(item)
		End Function

		Public Function GetMessageFromID(ByVal entryID As String) As RDOMail
			For Each item As Object In MAPIOBJECT
				If item.EntryID = entryID Then Return New RDOMail(item)
			Next
			Throw New COMException("Error in IMAPISession.OpenEntry: MAPI_E_NOT_FOUND")
		End Function

		' Drafts holds the saved items that have not been sent.
		Public Function GetDefaultFolder(ByVal folderType As rdoDefaultFolders) As RDOFolder
			Dim drafts As New RDOFolder
			For Each item As Object In MAPIOBJECT
				If Not item.Submitted Then drafts.Items.Add(New RDOMail(item))
			Next
			Return drafts
		End Function
	End Class

	Public Class RDOFolder
		Public ReadOnly Property Items() As New List(Of RDOMail)
	End Class

	Public Class RDOMail
		Protected ReadOnly m_item As Object

		Public Sub New(ByVal item As Object)
			m_item = item
		End Sub

		Public ReadOnly Property Subject() As String
			Get
				Return m_item.Subject
			End Get
		End Property

		Public Overridable ReadOnly Property Body() As String
			Get
				Return m_item.Body
			End Get
		End Property
	End Class

	' A signed or encrypted message as it is stored: its text travels in the S/MIME part, not in the body.
	Public Class RDOEncryptedMessage
		Inherits RDOMail

		Public Sub New(ByVal item As Object)
			MyBase.New(item)
		End Sub

		Public Overrides ReadOnly Property Body() As String
			Get
				Return ""
			End Get
		End Property

		Public Function GetDecryptedMessage() As RDOMail
			Return New RDOMail(m_item)
		End Function
	End Class

End Namespace
