' Turns reminders that fire in Outlook into notification emails, for a module hosted by an
' interface engine. The engine calls YSStartup first, which keeps the engine reference and loads
' the language strings. YSExplorerOpen then subscribes this module to reminder events. Each event
' arrives in YSItemEvent, which hands the item to ProcessAlarm; that method builds a subject and a
' plain-text body from the item's fields, reads the registry settings under the module's section,
' and asks the engine to send the email. YSShutdown releases the engine, the strings and the MAPI
' helper, and the explorer close, activate and deactivate callbacks, the inspector callbacks and
' the button, menu and hotkey callbacks do nothing but return 0.
Imports System.Collections.Generic
Imports Microsoft.Office.Interop
Imports ElnetoInterfaceEngine.EventSelectors
Imports ElnetoInterfaceEngine.Common
Imports ElnetoShared
Imports ElnetoShared.CYSUtil
Imports HookLibrary

''' <summary>
''' Exposed to COM under the ProgId above and implements the engine's module contract; all its
''' interface members are private, so the engine reaches them only through IModuleAPI.
''' </summary>
<System.Runtime.InteropServices.ProgId("CEmailReminders_NET.CEmailReminders")> Public Class CEmailReminders
Implements ElnetoInterfaceEngine.IModuleAPI
    ' ---> MODIFY THIS CONSTANT TO SELECT A DIFFERENT LICENSE KEY, SUCH AS
    ' 12 FOR OUTLOOK 2010 OR WORD 2010.
    Private Const m_addInId As Integer = 16

    ''' <summary>
    ''' Used as the registry section for every GetSetting and SaveSetting in this class, as the
    ''' section passed when loading language strings, and as the value reported for RegistryName.
    ''' </summary>
    Private Const m_section As String = "EmailReminders"
    ''' <summary>
    ''' Reported to the engine as FriendlyName; nothing else in this class reads it.
    ''' </summary>
    Private Const m_friendlyName As String = "Email Reminders"

    ' Generic interface to Outlook
    Private m_engine As ElnetoInterfaceEngine.IEngineAPI
    ''' <summary>
    ''' Filled in place by YSUtil_LoadLanguageStrings during startup and set to Nothing at shutdown;
    ''' ProcessAlarm reads its labels through YSUtil_GetHelpForControl with numeric string keys.
    ''' </summary>
    Private m_langStrings As Dictionary(Of String, String)

    ''' <summary>
    ''' Releases the engine reference; YSShutdown does the same along with the other fields.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        m_engine = Nothing
    End Sub

    Private ReadOnly Property IModuleAPI_RegistryName() As String Implements ElnetoInterfaceEngine.IModuleAPI.RegistryName
        Get
            Return m_section
        End Get
    End Property

    Private ReadOnly Property IModuleAPI_FriendlyName() As String Implements ElnetoInterfaceEngine.IModuleAPI.FriendlyName
        Get
            Return m_friendlyName
        End Get
    End Property

    ''' <summary>
    ''' The integer constant is converted to its decimal text on return, so the engine receives
    ''' m_addInId as a string.
    ''' </summary>
    Private ReadOnly Property IModuleAPI_Key() As String Implements ElnetoInterfaceEngine.IModuleAPI.Key
        Get
            Return m_addInId
        End Get
    End Property

    ''' <summary>
    ''' Computed on each read from the volume license data rather than cached.
    ''' </summary>
    Private ReadOnly Property IModuleAPI_User() As String Implements ElnetoInterfaceEngine.IModuleAPI.User
        Get
            IModuleAPI_User = YSUtil_GetUserNameFromVolumeLicenses()
        End Get
    End Property

    ''' <summary>
    ''' Taken from this assembly's version and formatted with all four parts, as in 1.2.3.4.
    ''' </summary>
    Private ReadOnly Property IModuleAPI_Version() As String Implements ElnetoInterfaceEngine.IModuleAPI.Version
        Get
            IModuleAPI_Version = My.Application.Info.Version.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Must run before any reminder can be handled: it loads m_langStrings and stores the engine,
    ''' and YSExplorerOpen subscribes only once m_engine is set.
    ''' </summary>
    Private Function IModuleAPI_YSStartup(ByRef Engine As Object) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSStartup
        Dim szMsg As String

        On Error GoTo CatchAll

        ' Passed by reference, so the field itself is filled with the labels for this module's
        ' section.
        YSUtil_LoadLanguageStrings(m_langStrings, m_section)

        ' Only the first engine passed in is kept; a later YSStartup call with another engine
        ' leaves the stored one in place.
        If m_engine Is Nothing Then
            m_engine = Engine
        End If

        ' Remember the add-in id for use at shutdown time.
        SaveSetting(YSUtil_GetAppTitle(), m_section, "AddInId", m_addInId)

        ' 0 signals success; the error path runs off the end of the function and also returns 0,
        ' after showing the reason in a message box.
        Return 0

CatchAll:
        szMsg = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(szMsg, vbOKOnly, "EmailReminders.Startup")
        Err.Clear()
    End Function

    ''' <summary>
    ''' Releases the MAPI helper first, then logs the stop and drops every reference this class
    ''' holds; an error at any step shows a message box and skips the remaining steps.
    ''' </summary>
    Private Function IModuleAPI_YSShutdown() As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSShutdown
        Dim Log As CLog
        Dim aMapi As Redemption.MAPIUtils
        Dim szMsg As String

        On Error GoTo CatchAll

        ' Clean up the Redemption dll since switching to late-binding
        aMapi = CreateObject("SSOutlook.SSMAPIUtils")
        ' The helper is created from its ProgId only to call Cleanup, and it is released at once.
        aMapi.Cleanup()
        aMapi = Nothing

        ' The stop is recorded with a short-lived CLog under this module's section before the
        ' engine reference is cleared.
        Log = New CLog

        Log.SaveMessage(m_section, "Shutdown", "EmailReminders is stopping", False)

        Log = Nothing
        m_engine = Nothing
        m_langStrings = Nothing

        Return 0

CatchAll:
        szMsg = "Error ocurred during shutdown.  Reason: " & Err.Description
        YSUtil_MsgBox(szMsg, vbOKOnly, "EmailReminders.YSShutdown")
    End Function

    ''' <summary>
    ''' Accepts any message, ignores its content and returns "noerror" every time.
    ''' </summary>
    Private Function IModuleAPI_YSSendMessage(ByRef theMessage As String) As String Implements ElnetoInterfaceEngine.IModuleAPI.YSSendMessage
        Dim szMsg As String

        On Error GoTo CatchAll

        Return "noerror"

CatchAll:
        szMsg = "Error occurred.  Reason: " & Err.Description
        YSUtil_MsgBox(szMsg, vbOKOnly, "EmailReminders.SendMessage")
    End Function

    ''' <summary>
    ''' Subscribes this module to the engine's TASK_REMINDER events, with two empty string
    ''' arguments, each time an explorer opens; before YSStartup has stored an engine, nothing is
    ''' subscribed.
    ''' </summary>
    Private Function IModuleAPI_YSExplorerOpen(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerOpen
        If Not m_engine Is Nothing Then
            m_engine.YSSubscribeToItemEvent(Me, ElnetoInterfaceEngine.EventSelectors.EventSelectorType.TASK_REMINDER, "", "")
        End If
        Return 0
    End Function

    ''' <summary>
    ''' These callbacks take no action, return 0 and leave their ByRef arguments, such as
    ''' CancelDefault, unchanged.
    ''' </summary>
    Private Function IModuleAPI_YSExplorerClose(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerClose
        Return 0
    End Function

    Private Function IModuleAPI_YSExplorerActivate(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerActivate
        Return 0
    End Function

    Private Function IModuleAPI_YSExplorerDeactivate(ByVal explorer As Outlook.Explorer) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSExplorerDeactivate
        Return 0
    End Function

    Private Function YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer
        Return 0
    End Function

    Private Function IModuleAPI_YSInspectorOpen(ByVal inspector As Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorOpen
        Return 0
    End Function

    Private Function IModuleAPI_YSInspectorClose(ByVal inspector As Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorClose
        Return 0
    End Function

    Private Function IModuleAPI_YSInspectorActivate(ByVal inspector As Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorActivate
        Return 0
    End Function

    Private Function IModuleAPI_YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSInspectorDeactivate
        Return 0
    End Function

    Private Function IModuleAPI_YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSButtonAction
        Return 0
    End Function

    Private Function IModuleAPI_YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSMenuAction
        Return 0
    End Function

    Private Function IModuleAPI_YSHotkeyAction(ByRef theHotkey As HookLibrary.KeyStroke) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSHotkeyAction
        Return 0
    End Function

    ' RECEIVE EVENTS
    Private Function IModuleAPI_YSItemEvent(ByRef EventSelector As EventSelectorType, ByRef item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer Implements ElnetoInterfaceEngine.IModuleAPI.YSItemEvent
        ' Only reminder events reach ProcessAlarm, and any other selector is ignored; the result
        ' is always 0 and Cancel is left unchanged.
        If EventSelector = EventSelectorType.TASK_REMINDER Then
            ProcessAlarm(item)
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Forwards to the engine's log with this module as the source, so it relies on m_engine having
    ''' been set by YSStartup.
    ''' </summary>
    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
        m_engine.WriteToLog(Me, functionName, msg)
    End Sub

    ''' <summary>
    ''' Builds one notification per reminder: a branch for each Outlook item type fills strSubject
    ''' and strBodyToSend and sets bSendingEmail, and the shared tail after the branches reads the
    ''' delivery settings and sends. Appointment, mail and task alarms are sent only if their time
    ''' is later than ten minutes ago. Contacts and other items are sent without a time check. Every
    ''' type except appointments is skipped when the SendAllReminders setting is 0.
    ''' </summary>
    Private Function ProcessAlarm(ByRef item As Object) As Integer
        Dim lineNum As Integer
        Dim szMsg As String
        Dim objAppt As Object
        Dim objMail As Object
        Dim objTask As Object
        Dim objContact As Object
        Dim strTimeAlarm As String
        Dim strSubject As String
        Dim strBodyToSend As String
        Dim strEmailToRecipName As String
        Dim strEmailToSubject As String
        Dim bSendingEmail As Boolean
        Dim dtCutoff As DateTime
        Dim nLimitWanted As Integer
        Dim nLimitHowMany As Integer
        Dim nUseHighImportance As Integer
        Dim nOtherStuff As Integer

        On Error GoTo CatchAll

        WriteToLog("ProcessAlarm", "Alarm went off")
        ' lineNum records how far processing got (2 at the start, 4 appointment, 6 mail, 8 task,
        ' 10 contact, 12 sending), so the error box names the stage that failed.
        lineNum = 2

        strBodyToSend = ""
        strSubject = ""
        ' The setting is stored as a string and converted to Integer here, so "1" (the default)
        ' enables the non-appointment branches and "0" disables them; a non-numeric value raises
        ' an error that CatchAll handles.
        nOtherStuff = GetSetting(YSUtil_GetAppTitle(), m_section, "SendAllReminders", "1")

        ' Stays False unless a branch decides to send, so an alarm outside the window, or any
        ' non-appointment item while SendAllReminders is 0, produces no email.
        bSendingEmail = False

        WriteToLog("ProcessAlarm", "Type of alarm: " & OutlookTypeName(item))

        ' Appointments are handled whatever SendAllReminders says, because this test comes before
        ' any check of nOtherStuff.
        If OutlookTypeName(item) = "AppointmentItem" Then
            lineNum = 4

            ' Properties are read through a wrapper created from its ProgId and bound to the
            ' Outlook item, not from the item directly.
            objAppt = CreateObject("SSOutlook.SSSafeAppointmentItem")
            objAppt.item = item

            ' For an appointment, the start time rather than the reminder time is compared with
            ' the cutoff; it is held as a string and parsed back with CDate.
            strTimeAlarm = objAppt.Start

            ' See if we alarmed within the last 10 minutes
            dtCutoff = DateAdd(DateInterval.Minute, -10, Now)
            ' Sends when the start is later than ten minutes ago: with Now at 09:00 the cutoff is
            ' 08:50, so a start at 08:55 or 09:15 is sent and one at 08:45 is only logged.
            If dtCutoff < CDate(strTimeAlarm) Then
                bSendingEmail = True
                strBodyToSend = ""

                ' Each body line is a label, the value and vbCrLf; an empty location, subject,
                ' categories or body is left out, and normal importance adds no line.
                strBodyToSend = strBodyToSend & "Time: " & objAppt.Start & " to " & objAppt.End & vbCrLf
                If objAppt.Location <> "" Then
                    strBodyToSend = strBodyToSend & "Location: " & objAppt.Location & vbCrLf
                End If
                If objAppt.Subject <> "" Then
                    strSubject = objAppt.Subject
                    strBodyToSend = strBodyToSend & "Subject: " & strSubject & vbCrLf
                End If
                If objAppt.Importance <> Outlook.OlImportance.olImportanceNormal Then
                    If objAppt.Importance = Outlook.OlImportance.olImportanceHigh Then
                        strBodyToSend = strBodyToSend & "Importance: High" & vbCrLf
                    Else
                        If objAppt.Importance = Outlook.OlImportance.olImportanceLow Then
                            strBodyToSend = strBodyToSend & "Importance: Low" & vbCrLf
                        End If
                    End If
                End If
                If objAppt.AllDayEvent = True Then
                    strBodyToSend = strBodyToSend & "This is an all day event." & vbCrLf
                End If
                If objAppt.Categories <> "" Then
                    strBodyToSend = strBodyToSend & "Categories: " & objAppt.Categories & vbCrLf
                End If

                If objAppt.body <> "" Then
                    strBodyToSend = strBodyToSend & "Body: " & objAppt.body & vbCrLf
                End If
            Else
                WriteToLog("ProcessAlarm", "Not sending email (past alarm time)")
            End If

            objAppt = Nothing
        Else
            ' For mail, the ten-minute window is measured against FlagDueBy, and the branch runs
            ' only while SendAllReminders is nonzero.
            If OutlookTypeName(item) = "MailItem" Then
                ' It is a mail message item
                If nOtherStuff Then
                    lineNum = 6
                    strSubject = ""
                    objMail = CreateObject("SSOutlook.SSSafeMailItem")
                    objMail.item = item
                    ' Get the time of the alarm as a string
                    strTimeAlarm = objMail.FlagDueBy
                    ' See if the alarm time is within the last 10 minutes
                    dtCutoff = DateAdd(DateInterval.Minute, -10, Now)
                    If dtCutoff < CDate(strTimeAlarm) Then
                        bSendingEmail = True
                        strBodyToSend = ""

                        If objMail.Subject <> "" Then
                            strSubject = objMail.Subject
                        End If
                        ' The To, From, Date, Subject and Flag lines are always added, even when
                        ' empty; the received time is read from the raw item rather than from the
                        ' wrapper.
                        strBodyToSend = strBodyToSend & "To: " & objMail.To & vbCrLf
                        strBodyToSend = strBodyToSend & "From: " & objMail.SenderName & vbCrLf
                        strBodyToSend = strBodyToSend & "Date: " & item.ReceivedTime & vbCrLf
                        strBodyToSend = strBodyToSend & "Subject: " & strSubject & vbCrLf
                        strBodyToSend = strBodyToSend & "Flag: " & objMail.FlagRequest & vbCrLf
                        If objMail.Importance <> Outlook.OlImportance.olImportanceNormal Then
                            If objMail.Importance = Outlook.OlImportance.olImportanceHigh Then
                                strBodyToSend = strBodyToSend & "Importance: High" & vbCrLf
                            Else
                                If objMail.Importance = Outlook.OlImportance.olImportanceLow Then
                                    strBodyToSend = strBodyToSend & "Importance: Low" & vbCrLf
                                End If
                            End If
                        End If
                        If objMail.Categories <> "" Then
                            strBodyToSend = strBodyToSend & "Categories: " & objMail.Categories & vbCrLf
                        End If
                        If objMail.body <> "" Then
                            strBodyToSend = strBodyToSend & "Body: " & objMail.body & vbCrLf
                        End If
                    Else
                        WriteToLog("ProcessAlarm", "Not sending email (past alarm time)")
                    End If

                    objMail = Nothing
                End If
            Else
                ' It is a task item
                If OutlookTypeName(item) = "TaskItem" Then
                    If nOtherStuff Then
                        lineNum = 8
                        objTask = CreateObject("SSOutlook.SSSafeTaskItem")
                        objTask.item = item
                        ' Tasks use ReminderTime for the window: with Now at 09:00, a task whose
                        ' reminder went off at 08:45 falls before the 08:50 cutoff and is only
                        ' logged.
                        strTimeAlarm = objTask.ReminderTime
                        ' See if the alarm time is within the last 10 minutes
                        dtCutoff = DateAdd(DateInterval.Minute, -10, Now)
                        If dtCutoff < CDate(strTimeAlarm) Then
                            bSendingEmail = True
                            strBodyToSend = ""
                            If objTask.Subject <> "" Then
                                strSubject = objTask.Subject
                                strBodyToSend = strBodyToSend & "Subject: " & strSubject & vbCrLf
                            End If
                            ' The due and start dates are added unconditionally, unlike the
                            ' optional subject, categories and body.
                            strBodyToSend = strBodyToSend & "Due Date: " & objTask.DueDate & vbCrLf
                            strBodyToSend = strBodyToSend & "Start Date: " & objTask.StartDate & vbCrLf
                            If objTask.Importance <> Outlook.OlImportance.olImportanceNormal Then
                                If objTask.Importance = Outlook.OlImportance.olImportanceHigh Then
                                    strBodyToSend = strBodyToSend & "Importance: High" & vbCrLf
                                Else
                                    If objTask.Importance = Outlook.OlImportance.olImportanceLow Then
                                        strBodyToSend = strBodyToSend & "Importance: Low" & vbCrLf
                                    End If
                                End If
                            End If
                            If objTask.Categories <> "" Then
                                strBodyToSend = strBodyToSend & "Categories: " & objTask.Categories & vbCrLf
                            End If
                            If objTask.body <> "" Then
                                strBodyToSend = strBodyToSend & "Body: " & objTask.body & vbCrLf
                            End If
                        Else
                            WriteToLog("ProcessAlarm", "Not sending email (past alarm time)")
                        End If

                        objTask = Nothing
                    End If
                Else
                    ' Contacts have no time check, so every contact reminder is sent while
                    ' SendAllReminders is nonzero.
                    If OutlookTypeName(item) = "ContactItem" Then
                        If nOtherStuff Then
                            lineNum = 10

                            objContact = CreateObject("SSOutlook.SSSafeContactItem")
                            objContact.item = item
                            bSendingEmail = True

                            strBodyToSend = ""

                            ' The test reads subject but the text kept is FileAs, so a contact
                            ' with an empty subject adds nothing from the item to the email
                            ' subject.
                            If objContact.subject <> "" Then
                                strSubject = objContact.FileAs
                            End If
                            If objContact.FullName <> "" Then
                                ' Contact labels come from m_langStrings by numeric key, each
                                ' followed by the field value; an empty field adds no line.
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "15") & objContact.FullName & vbCrLf
                            End If
                            If objContact.CompanyName <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "16") & objContact.CompanyName & vbCrLf
                            End If
                            ' Email addresses are added only when their type is SMTP, so addresses
                            ' of other types are left out even when set.
                            If objContact.Email1AddressType = "SMTP" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "17") & objContact.Email1Address & vbCrLf
                            End If
                            If objContact.Email2AddressType = "SMTP" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "18") & objContact.Email2Address & vbCrLf
                            End If
                            If objContact.Email3AddressType = "SMTP" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "19") & objContact.Email3Address & vbCrLf
                            End If
                            If objContact.AssistantTelephoneNumber <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "20") & objContact.AssistantTelephoneNumber & vbCrLf
                            End If
                            If objContact.Business2TelephoneNumber <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "21") & objContact.Business2TelephoneNumber & vbCrLf
                            End If
                            If objContact.BusinessTelephoneNumber <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "22") & objContact.BusinessTelephoneNumber & vbCrLf
                            End If
                            If objContact.CallbackTelephoneNumber <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "23") & objContact.CallbackTelephoneNumber & vbCrLf
                            End If
                            If objContact.CarTelephoneNumber <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "24") & objContact.CarTelephoneNumber & vbCrLf
                            End If
                            If objContact.CompanyMainTelephoneNumber <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "25") & objContact.CompanyMainTelephoneNumber & vbCrLf
                            End If
                            If objContact.HomeTelephoneNumber <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "26") & objContact.HomeTelephoneNumber & vbCrLf
                            End If
                            If objContact.MobileTelephoneNumber <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "27") & objContact.MobileTelephoneNumber & vbCrLf
                            End If
                            If objContact.PrimaryTelephoneNumber <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "28") & objContact.PrimaryTelephoneNumber & vbCrLf
                            End If
                            If objContact.PagerNumber <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "29") & objContact.PagerNumber & vbCrLf
                            End If
                            If objContact.OtherTelephoneNumber <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "30") & objContact.OtherTelephoneNumber & vbCrLf
                            End If
                            ' High and low importance add a language-string line with no value
                            ' after it.
                            If objContact.Importance <> Outlook.OlImportance.olImportanceNormal Then
                                If objContact.Importance = Outlook.OlImportance.olImportanceHigh Then
                                    strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "31") & vbCrLf
                                Else
                                    If objContact.Importance = Outlook.OlImportance.olImportanceLow Then
                                        strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "32") & vbCrLf
                                    End If
                                End If
                            End If
                            If objContact.Categories <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "33") & objContact.Categories & vbCrLf
                            End If

                            If objContact.body <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "34") & objContact.body & vbCrLf
                            End If

                            objContact = Nothing
                        End If
                    Else
                        If nOtherStuff Then
                            ' Items of any other type may lack Subject, Importance, Categories or
                            ' body. Errors here are ignored so the message is still sent, and the
                            ' normal handler is restored at the end of this block. Resume Next
                            ' enters an If whose test fails, so each line that is added reads the
                            ' property itself, and importance is a Select Case, which it skips.
                            On Error Resume Next

                            bSendingEmail = True

                            If item.Subject <> "" Then
                                strSubject = item.Subject
                                strBodyToSend = strBodyToSend & "Subject: " & item.Subject & vbCrLf
                            End If
                            Select Case item.Importance
                                Case Outlook.OlImportance.olImportanceHigh
                                    strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "31") & vbCrLf
                                Case Outlook.OlImportance.olImportanceLow
                                    strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "32") & vbCrLf
                            End Select
                            If item.Categories <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "33") & item.Categories & vbCrLf
                            End If
                            If item.body <> "" Then
                                strBodyToSend = strBodyToSend & YSUtil_GetHelpForControl(m_langStrings, "34") & item.body & vbCrLf
                            End If

                            On Error GoTo CatchAll
                        End If ' TYPE of item
                    End If
                End If
            End If
        End If
        lineNum = 12

        ' The sending tail is shared by all branches and runs only when a branch has set
        ' bSendingEmail.
        If bSendingEmail Then
            ' EmailToRecips takes precedence, and EmailTo is read only when it is empty or
            ' missing; if both are empty, the attempt is logged but no email is sent.
            strEmailToRecipName = GetSetting(YSUtil_GetAppTitle(), m_section, "EmailToRecips", "")
            If strEmailToRecipName = "" Then
                strEmailToRecipName = GetSetting(YSUtil_GetAppTitle(), m_section, "EmailTo", "")
            End If

            WriteToLog("ProcessAlarm", "Emailing alarm notification to '" & strEmailToRecipName & "'")
            ' The literal "Not Found" is treated like an empty recipient and stops the send.
            If strEmailToRecipName <> "Not Found" Then
                If strEmailToRecipName <> "" Then

                    '   if the text of the email is limited
                    nLimitWanted = GetSetting(YSUtil_GetAppTitle(), m_section, "LimitWanted", "0")
                    ' Any nonzero LimitWanted truncates the body to LimitCount characters: with a
                    ' limit of 200, a 350-character body keeps its first 200, and a limit above
                    ' the length, such as the default 99999, leaves it whole.
                    If nLimitWanted Then

                        ' Get the limit amount
                        nLimitHowMany = GetSetting(YSUtil_GetAppTitle(), m_section, "LimitCount", "99999")
                        strBodyToSend = Left$(strBodyToSend, nLimitHowMany)
                    End If

                    '   if you want high importance
                    nUseHighImportance = GetSetting(YSUtil_GetAppTitle(), m_section, "HighImportance", "0")
                    ' The importance and delete requests are sent to the engine as messages before
                    ' YSSendEmail, so they reach the engine ahead of the send call.
                    If nUseHighImportance Then
                        WriteToLog("ProcessAlarm", "Sending with high importance")
                        m_engine.YSSendMessageToModule("engine", "SendWithHighImportance")
                    End If

                    '   if u want to delete after sending
                    nOtherStuff = GetSetting(YSUtil_GetAppTitle(), m_section, "DeleteAfterSend", "0")
                    If nOtherStuff Then
                        WriteToLog("ProcessAlarm", "Marking to delete after send")
                        m_engine.YSSendMessageToModule("engine", "DeleteAfterSend")
                    End If

                    ' The subject prefix defaults to a language string and can be overridden by
                    ' EmailToSubject; the item's subject is appended directly, so a prefix of
                    ' "Reminder: " and a subject of "Budget" give "Reminder: Budget".
                    strEmailToSubject = YSUtil_GetHelpForControl(m_langStrings, "36")
                    strEmailToSubject = GetSetting(YSUtil_GetAppTitle(), m_section, "EmailToSubject", strEmailToSubject)
                    m_engine.YSSendEmail(strEmailToRecipName, strEmailToSubject & strSubject, strBodyToSend)
                End If
            End If
        End If

        Return 0

' Any error raised while CatchAll is the active handler shows the stage reached in lineNum and the
' reason; the function then ends, returning 0, and no email is sent if the failure came before
' YSSendEmail.
CatchAll:
        szMsg = "Error occurred at line " & lineNum & ".  Reason: " & Err.Description
        YSUtil_MsgBox(szMsg, vbOKOnly, "EmailReminders.ProcessAlarm")
    End Function

    '----------------------------------------------------------------------------------------------
End Class
