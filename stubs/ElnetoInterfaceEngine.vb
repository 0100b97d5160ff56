' Stand-in for the engine that hosts the module inside Outlook, a host program that is not rebuilt
' here: the interfaces between the engine and its modules, the event selectors, and the helper that
' names an Outlook item's type.

Namespace ElnetoInterfaceEngine

    Public Interface IModuleAPI
        ReadOnly Property RegistryName As String
        ReadOnly Property FriendlyName As String
        ReadOnly Property Key As String
        ReadOnly Property User As String
        ReadOnly Property Version As String
        Function YSStartup(ByRef Engine As Object) As Integer
        Function YSShutdown() As Integer
        Function YSSendMessage(ByRef theMessage As String) As String
        Function YSExplorerOpen(ByVal explorer As Outlook.Explorer) As Integer
        Function YSExplorerClose(ByVal explorer As Outlook.Explorer) As Integer
        Function YSExplorerActivate(ByVal explorer As Outlook.Explorer) As Integer
        Function YSExplorerDeactivate(ByVal explorer As Outlook.Explorer) As Integer
        Function YSInspectorOpen(ByVal inspector As Outlook.Inspector) As Integer
        Function YSInspectorClose(ByVal inspector As Outlook.Inspector) As Integer
        Function YSInspectorActivate(ByVal inspector As Outlook.Inspector) As Integer
        Function YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer
        Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer
        Function YSItemEvent(ByRef EventSelector As EventSelectors.EventSelectorType, ByRef item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer
    End Interface

    Public Interface IEngineAPI
        Sub YSSubscribeToItemEvent(ByVal theModule As IModuleAPI, ByVal selector As EventSelectors.EventSelectorType, ByVal folderEntryId As String, ByVal folderStoreId As String)
        Sub WriteToLog(ByVal theModule As IModuleAPI, ByVal functionName As String, ByVal message As String)
        Sub YSSendMessageToModule(ByVal moduleName As String, ByVal message As String)
        Sub YSSendEmail(ByVal recipients As String, ByVal subject As String, ByVal body As String)
    End Interface

    Namespace EventSelectors
        Public Enum EventSelectorType
            TASK_REMINDER
        End Enum
    End Namespace

    Public Module Common
        ''' <summary>The Outlook type name of the item, such as "AppointmentItem" or "MailItem".</summary>
        Public Function OutlookTypeName(ByVal item As Object) As String
            Return TypeName(item)
        End Function
    End Module

End Namespace
