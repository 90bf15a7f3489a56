' Stand-in for the interface engine, the Outlook add-in that hosts the suite's modules: its module and engine
' interfaces, and a plain engine that loads a module and sends items through the modules that subscribed.
Namespace ElnetoInterfaceEngine

	Public Interface IModuleAPI
		ReadOnly Property Key() As String
		ReadOnly Property RegistryName() As String
		ReadOnly Property FriendlyName() As String
		ReadOnly Property User() As String
		ReadOnly Property Version() As String
		Function YSStartup(ByRef Engine As Object) As Integer
		Function YSShutdown() As Integer
		Function YSSendMessage(ByRef theMessage As String) As String
		Function YSExplorerOpen(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer
		Function YSExplorerClose(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer
		Function YSExplorerActivate(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer
		Function YSExplorerDeactivate(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Integer
		Function YSInspectorOpen(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer
		Function YSInspectorClose(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer
		Function YSInspectorActivate(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer
		Function YSInspectorDeactivate(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As Integer
		Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer
		Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer
		Function YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer
		Function YSItemEvent(ByRef eventSelector As EventSelectors.EventSelectorType, ByRef item As Object, ByRef Cancel As Boolean, ByRef itemParentEntryId As String, ByRef itemParentFolderId As String) As Integer
	End Interface

	Public Interface IEngineAPI
		ReadOnly Property olApp() As Microsoft.Office.Interop.Outlook.Application
		Sub YSSubscribeToItemEvent(ByVal addIn As IModuleAPI, ByVal selector As EventSelectors.EventSelectorType, ByVal entryId As String, ByVal folderId As String)
		Sub WriteToLog(ByVal addIn As IModuleAPI, ByVal functionName As String, ByVal msg As String)
	End Interface

	Namespace EventSelectors
		Public Enum EventSelectorType
			olItemSend
		End Enum
	End Namespace

	Public Class CEngine
		Implements IEngineAPI

		Private ReadOnly m_olApp As New Microsoft.Office.Interop.Outlook.Application
		Private ReadOnly m_sendSubscribers As New List(Of IModuleAPI)

		Public ReadOnly Property olApp() As Microsoft.Office.Interop.Outlook.Application Implements IEngineAPI.olApp
			Get
				Return m_olApp
			End Get
		End Property

		' Starts the module and lists it, then opens Outlook's windows to it.
		Public Sub Load(ByVal addIn As IModuleAPI)
			addIn.YSStartup(Me)
			Console.WriteLine("Module " & addIn.Key & ": " & addIn.RegistryName & ", """ & addIn.FriendlyName & """, version " & addIn.Version & ", user """ & addIn.User & """")
			addIn.YSExplorerOpen(New Microsoft.Office.Interop.Outlook.Explorer)
			addIn.YSInspectorOpen(New Microsoft.Office.Interop.Outlook.Inspector)
		End Sub

		Public Sub YSSubscribeToItemEvent(ByVal addIn As IModuleAPI, ByVal selector As EventSelectors.EventSelectorType, ByVal entryId As String, ByVal folderId As String) Implements IEngineAPI.YSSubscribeToItemEvent
			If Not m_sendSubscribers.Contains(addIn) Then m_sendSubscribers.Add(addIn)
		End Sub

		Public Sub WriteToLog(ByVal addIn As IModuleAPI, ByVal functionName As String, ByVal msg As String) Implements IEngineAPI.WriteToLog
			Console.WriteLine(addIn.RegistryName & "." & functionName & ": " & msg)
		End Sub

		' Outlook's ItemSend: True when the item went, False when a module held it back.
		Public Function Send(ByVal item As Object) As Boolean
			Dim cancel As Boolean
			For Each addIn As IModuleAPI In m_sendSubscribers
				addIn.YSItemEvent(EventSelectors.EventSelectorType.olItemSend, item, cancel, "", "")
				If cancel Then Return False
			Next
			item.Submitted = True
			Return True
		End Function
	End Class

End Namespace

Namespace HookLibrary
	Public Class KeyStroke
	End Class
End Namespace
