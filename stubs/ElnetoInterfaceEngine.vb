' Stand-in for the engine that hosts the module inside Outlook, a host program that is not rebuilt
' here: the interfaces between the engine and its modules, the event selectors, the helper that
' names an Outlook item's type, and CEngine, a plain stand-in for the engine itself.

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

    ''' <summary>
    ''' The engine's stand-in: it keeps the modules' subscriptions, hands them Outlook's reminders,
    ''' writes their log lines and sends their mail to standard output, and keeps the mails it sent.
    ''' </summary>
    Public Class CEngine
        Implements IEngineAPI

        Private ReadOnly m_subscriptions As New List(Of KeyValuePair(Of IModuleAPI, EventSelectors.EventSelectorType))
        Private m_highImportance As Boolean
        Private m_deleteAfterSend As Boolean

        Public ReadOnly Property SentMails As New List(Of SentMail)

        Public Sub YSSubscribeToItemEvent(ByVal theModule As IModuleAPI, ByVal selector As EventSelectors.EventSelectorType, ByVal folderEntryId As String, ByVal folderStoreId As String) Implements IEngineAPI.YSSubscribeToItemEvent
            ' A module subscribes again each time an explorer opens; it is kept once.
            Dim subscription As New KeyValuePair(Of IModuleAPI, EventSelectors.EventSelectorType)(theModule, selector)
            If Not m_subscriptions.Contains(subscription) Then m_subscriptions.Add(subscription)
        End Sub

        ''' <summary>Hands the item to every module subscribed to TASK_REMINDER, as Outlook's reminder does.</summary>
        Public Sub RaiseReminder(ByVal item As Object)
            For Each subscription In m_subscriptions.ToArray()
                If subscription.Value = EventSelectors.EventSelectorType.TASK_REMINDER Then
                    subscription.Key.YSItemEvent(EventSelectors.EventSelectorType.TASK_REMINDER, item, False, "", "")
                End If
            Next
        End Sub

        Public Sub WriteToLog(ByVal theModule As IModuleAPI, ByVal functionName As String, ByVal message As String) Implements IEngineAPI.WriteToLog
            Console.WriteLine("[" & theModule.RegistryName & "] " & functionName & ": " & message)
        End Sub

        Public Sub YSSendMessageToModule(ByVal moduleName As String, ByVal message As String) Implements IEngineAPI.YSSendMessageToModule
            If moduleName = "engine" AndAlso message = "SendWithHighImportance" Then
                m_highImportance = True
            ElseIf moduleName = "engine" AndAlso message = "DeleteAfterSend" Then
                m_deleteAfterSend = True
            Else
                Console.WriteLine("Message to " & moduleName & ": " & message)
            End If
        End Sub

        Public Sub YSSendEmail(ByVal recipients As String, ByVal subject As String, ByVal body As String) Implements IEngineAPI.YSSendEmail
            SentMails.Add(New SentMail With {.Recipients = recipients, .Subject = subject, .Body = body, .HighImportance = m_highImportance, .DeleteAfterSend = m_deleteAfterSend})
            Console.WriteLine("---- Mail to " & recipients & ", subject '" & subject & "'")
            If m_highImportance Then Console.WriteLine("(high importance)")
            If m_deleteAfterSend Then Console.WriteLine("(delete after send)")
            Console.Write(body.Replace(vbCrLf, vbLf))
            Console.WriteLine("----")
            m_highImportance = False
            m_deleteAfterSend = False
        End Sub
    End Class

    Public Class SentMail
        Public Property Recipients As String
        Public Property Subject As String
        Public Property Body As String
        Public Property HighImportance As Boolean
        Public Property DeleteAfterSend As Boolean
    End Class

End Namespace
