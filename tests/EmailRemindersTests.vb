''' <summary>
''' Each test joins the module as the engine does: created by its ProgId, started with the engine's
''' stand-in, subscribed through YSExplorerOpen, and handed reminders by the engine. The module's
''' settings are cleared before and after each test; standard output and error are captured.
''' </summary>
Public Class EmailRemindersTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own engine and its own
    ''' SentMails list.
    ''' </summary>
    Private ReadOnly m_engine As New CEngine
    Private ReadOnly m_output As New IO.StringWriter
    Private ReadOnly m_errors As New IO.StringWriter
    ''' <summary>
    ''' Field initializers run before the constructor's body, so these hold the real console writers
    ''' before New redirects them, and Dispose puts them back.
    ''' </summary>
    Private ReadOnly m_savedOutput As IO.TextWriter = Console.Out
    Private ReadOnly m_savedErrors As IO.TextWriter = Console.Error

    ''' <summary>
    ''' Settings are cleared before output is captured, and again in Dispose, because SaveSetting
    ''' keeps them outside the process and they would carry over from one test to the next.
    ''' </summary>
    Public Sub New()
        ClearSettings()
        Console.SetOut(m_output)
        Console.SetError(m_errors)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Console.SetOut(m_savedOutput)
        Console.SetError(m_savedErrors)
        ClearSettings()
    End Sub

    Private Shared Sub ClearSettings()
        Try
            ' DeleteSetting throws ArgumentException when the section does not exist yet, which is
            ' the normal case on a clean machine.
            DeleteSetting(YSUtil_GetAppTitle(), "EmailReminders")
        Catch ex As ArgumentException
        End Try
    End Sub

    ''' <summary>
    ''' Writes where the module reads; tests change a setting after startup and see it on the next
    ''' reminder, so the module reads its settings each time a reminder arrives.
    ''' </summary>
    Private Shared Sub Setting(ByVal name As String, ByVal value As String)
        SaveSetting(YSUtil_GetAppTitle(), "EmailReminders", name, value)
    End Sub

    Private Shared Function CreateModule() As IModuleAPI
        Return CreateObject("CEmailReminders_NET.CEmailReminders")
    End Function

    ''' <summary>The module, started with the engine and subscribed, with EmailTo set.</summary>
    Private Function StartedModule() As IModuleAPI
        Setting("EmailTo", "me@example.com")
        Dim reminders As IModuleAPI = CreateModule()
        reminders.YSStartup(m_engine)
        reminders.YSExplorerOpen(New Explorer)
        Return reminders
    End Function

    ''' <summary>Raises the item through the engine and answers the one mail sent, or Nothing.</summary>
    Private Function MailFor(ByVal item As Object) As SentMail
        ' Assert.InRange is inclusive at both ends, so this fails if one reminder produced two or
        ' more mails; Nothing means the module sent none.
        Dim before As Integer = m_engine.SentMails.Count
        m_engine.RaiseReminder(item)
        Assert.InRange(m_engine.SentMails.Count, before, before + 1)
        Return If(m_engine.SentMails.Count > before, m_engine.SentMails.Last(), Nothing)
    End Function

    ''' <summary>
    ''' Each text gets a CRLF after it, as the module's mail bodies have: Lines("a", "b") is "a"
    ''' CRLF "b" CRLF, and Lines() is "".
    ''' </summary>
    Private Shared Function Lines(ParamArray texts() As String) As String
        Return String.Concat(texts.Select(Function(text) text & vbCrLf))
    End Function

    ' ---- one test a job

    <Fact>
    Public Sub IdentifiesItself()
        Dim reminders As IModuleAPI = CreateModule()
        Assert.Equal("EmailReminders", reminders.RegistryName)
        Assert.Equal("Email Reminders", reminders.FriendlyName)
        Assert.Equal("16", reminders.Key)
        Assert.Equal(reminders.GetType().Assembly.GetName().Version.ToString(), reminders.Version)
        Assert.Equal("", reminders.User)
    End Sub

    <Fact>
    Public Sub StartupSavesAddInIdAndLoadsLanguageStrings()
        Dim reminders As IModuleAPI = CreateModule()
        ' Startup answers 0 and stores the module's Key, "16", as AddInId.
        Assert.Equal(0, reminders.YSStartup(m_engine))
        Assert.Equal("16", GetSetting(YSUtil_GetAppTitle(), "EmailReminders", "AddInId", ""))
        reminders.YSExplorerOpen(New Explorer)
        ' EmailTo is saved only after startup and the explorer opening, yet the mail still goes
        ' out, which again shows it is read per reminder.
        Setting("EmailTo", "me@example.com")
        Assert.Equal("Reminder: Lee, Ann", MailFor(New ContactItem With {.Subject = "Ann", .FileAs = "Lee, Ann"}).Subject)
    End Sub

    <Fact>
    Public Sub SubscribesOnlyOnceStarted()
        Dim reminders As IModuleAPI = CreateModule()
        Setting("EmailTo", "me@example.com")
        ' Opening before startup still answers 0 but subscribes nothing, so the first reminder is
        ' ignored until the explorer is opened again after startup.
        Assert.Equal(0, reminders.YSExplorerOpen(New Explorer))
        reminders.YSStartup(m_engine)
        Assert.Null(MailFor(New TaskItem With {.ReminderTime = Now}))
        reminders.YSExplorerOpen(New Explorer)
        Assert.NotNull(MailFor(New TaskItem With {.ReminderTime = Now}))
    End Sub

    <Fact>
    Public Sub MailsAnAppointment()
        StartedModule()
        Dim start As Date = Now.AddMinutes(5)
        Dim mail As SentMail = MailFor(New AppointmentItem With {.Start = start, .End = start.AddHours(1), .Location = "Room 2",
            .Subject = "Budget", .Importance = OlImportance.olImportanceHigh, .AllDayEvent = True, .Categories = "Work", .Body = "Figures"})
        Assert.Equal("me@example.com", mail.Recipients)
        Assert.Equal("Reminder: Budget", mail.Subject)
        ' Importance High and AllDayEvent add their own lines; start & ... uses the current
        ' culture's date format, as the module's text does.
        Assert.Equal(Lines("Time: " & start & " to " & start.AddHours(1), "Location: Room 2", "Subject: Budget", "Importance: High",
            "This is an all day event.", "Categories: Work", "Body: Figures"), mail.Body)
        ' With empty location, subject, categories and body, normal importance and no all-day
        ' flag, only the Time line remains.
        Assert.Equal(Lines("Time: " & start & " to " & start), MailFor(New AppointmentItem With {.Start = start, .End = start}).Body)
    End Sub

    <Fact>
    Public Sub MailsAFlaggedMail()
        StartedModule()
        Dim received As Date = Now.AddDays(-1)
        Dim mail As SentMail = MailFor(New MailItem With {.FlagDueBy = Now, .ReceivedTime = received, .To = "me@example.com", .SenderName = "Ann",
            .Subject = "Invoice", .FlagRequest = "Follow up", .Importance = OlImportance.olImportanceLow, .Categories = "Bills", .Body = "Pay"})
        Assert.Equal("Reminder: Invoice", mail.Subject)
        ' The Date line shows ReceivedTime, not FlagDueBy, which only decides whether the reminder
        ' is still due.
        Assert.Equal(Lines("To: me@example.com", "From: Ann", "Date: " & received, "Subject: Invoice", "Flag: Follow up",
            "Importance: Low", "Categories: Bills", "Body: Pay"), mail.Body)
        ' To, From, Subject and Flag lines stay even when empty, unlike normal importance, empty
        ' categories and empty body, which drop out.
        Assert.Equal(Lines("To: ", "From: ", "Date: " & received, "Subject: ", "Flag: "),
            MailFor(New MailItem With {.FlagDueBy = Now, .ReceivedTime = received}).Body)
    End Sub

    <Fact>
    Public Sub MailsATask()
        StartedModule()
        Dim mail As SentMail = MailFor(New TaskItem With {.ReminderTime = Now, .DueDate = Today.AddDays(1), .StartDate = Today,
            .Subject = "Report", .Importance = OlImportance.olImportanceHigh, .Categories = "Work", .Body = "Two pages"})
        Assert.Equal("Reminder: Report", mail.Subject)
        ' A task has no Time line; ReminderTime only gates sending, and the due and start dates
        ' are listed instead.
        Assert.Equal(Lines("Subject: Report", "Due Date: " & Today.AddDays(1), "Start Date: " & Today, "Importance: High",
            "Categories: Work", "Body: Two pages"), mail.Body)
    End Sub

    <Fact>
    Public Sub MailsAContactWithLanguageLabels()
        StartedModule()
        Dim mail As SentMail = MailFor(New ContactItem With {.FileAs = "Lee, Ann", .FullName = "Ann Lee", .CompanyName = "Lee and Sons",
            .Email1Address = "a@example.com", .Email1AddressType = "SMTP", .Email2Address = "/o=Lee/cn=ann", .Email2AddressType = "EX",
            .Email3Address = "c@example.com", .Email3AddressType = "SMTP",
            .AssistantTelephoneNumber = "1", .Business2TelephoneNumber = "2", .BusinessTelephoneNumber = "3", .CallbackTelephoneNumber = "4",
            .CarTelephoneNumber = "5", .CompanyMainTelephoneNumber = "6", .HomeTelephoneNumber = "7", .MobileTelephoneNumber = "8",
            .PrimaryTelephoneNumber = "9", .PagerNumber = "10", .OtherTelephoneNumber = "11",
            .Importance = OlImportance.olImportanceLow, .Categories = "Friends", .Body = "Old friend"})
        ' The subject stays "Reminder: " with nothing after it: this contact has no Subject,
        ' though FileAs is set.
        Assert.Equal("Reminder: ", mail.Subject)
        ' The Email2 address of type EX is left out while the SMTP ones appear, and the third
        ' keeps its "Email 3" label; the phone lines follow a fixed order.
        Assert.Equal(Lines("Name: Ann Lee", "Company: Lee and Sons", "Email: a@example.com", "Email 3: c@example.com",
            "Assistant: 1", "Business 2: 2", "Business: 3", "Callback: 4", "Car: 5", "Company Main: 6", "Home: 7", "Mobile: 8",
            "Primary: 9", "Pager: 10", "Other: 11", "Importance: Low", "Categories: Friends", "Body: Old friend"), mail.Body)
    End Sub

    <Fact>
    Public Sub MailsAnyOtherItemWithWhatItHas()
        StartedModule()
        Dim mail As SentMail = MailFor(New NoteItem With {.Subject = "Call Ann", .Body = "Soon"})
        Assert.Equal("Reminder: Call Ann", mail.Subject)
        Assert.Equal(Lines("Subject: Call Ann", "Body: Soon"), mail.Body)
        ' A plain Object still yields a mail (otherwise .Body would throw), just with an empty
        ' body.
        Assert.Equal("", MailFor(New Object).Body)
    End Sub

    <Fact>
    Public Sub DeliversToTheRecipientWithTheSettings()
        StartedModule()
        Setting("EmailToSubject", "Due: ")
        Setting("LimitWanted", "1")
        Setting("LimitCount", "12")
        Setting("HighImportance", "1")
        Setting("DeleteAfterSend", "1")
        Dim mail As SentMail = MailFor(New TaskItem With {.ReminderTime = Now, .Subject = "Report"})
        Assert.Equal("Due: Report", mail.Subject)
        ' LimitCount 12 cuts the body "Subject: Report" CRLF to its first 12 characters: "Subject:
        ' " is 9, plus "Rep".
        Assert.Equal("Subject: Rep", mail.Body)
        Assert.True(mail.HighImportance)
        Assert.True(mail.DeleteAfterSend)
    End Sub

    <Fact>
    Public Sub ReportsAnErrorWithItsLineAndReturnsZero()
        Dim reminders As IModuleAPI = StartedModule()
        ' Called directly rather than through the engine; Start holds text, so reading it as a
        ' date fails.
        Assert.Equal(0, reminders.YSItemEvent(EventSelectors.EventSelectorType.TASK_REMINDER, New Unparsed.AppointmentItem, False, "", ""))
        Assert.StartsWith("EmailReminders.ProcessAlarm: Error occurred at line 4.  Reason: ", m_errors.ToString())
        Assert.Empty(m_engine.SentMails)
    End Sub

    <Fact>
    Public Sub ShutsDownAndLetsTheEngineGo()
        Dim reminders As IModuleAPI = CreateModule()
        Setting("EmailTo", "me@example.com")
        reminders.YSStartup(m_engine)
        Assert.Equal(0, reminders.YSShutdown())
        ' Cleanup must be written directly before the stopping entry, so the order of the two
        ' shutdown steps is checked.
        Assert.Contains("[Redemption] MAPIUtils.Cleanup" & Environment.NewLine & "[EmailReminders] Shutdown: EmailReminders is stopping", m_output.ToString())
        reminders.YSExplorerOpen(New Explorer)
        ' After shutdown, opening an explorer subscribes nothing and produces no error.
        Assert.Null(MailFor(New TaskItem With {.ReminderTime = Now}))
        Assert.Equal("", m_errors.ToString())
    End Sub

    <Fact>
    Public Sub AnswersMessagesAndIgnoresTheOtherHooks()
        Dim reminders As IModuleAPI = CreateModule()
        ' Any message is answered "noerror", even on a module never started.
        Assert.Equal("noerror", reminders.YSSendMessage("hello"))
        ' The results are summed and the sum checked against 0; these hooks take Nothing without
        ' failing.
        Assert.Equal(0, reminders.YSExplorerClose(Nothing) + reminders.YSExplorerActivate(Nothing) + reminders.YSExplorerDeactivate(Nothing) +
            reminders.YSInspectorOpen(Nothing) + reminders.YSInspectorClose(Nothing) + reminders.YSInspectorActivate(Nothing) +
            reminders.YSInspectorDeactivate(Nothing) + reminders.YSButtonAction(1, False) + reminders.YSMenuAction(1, False) +
            reminders.YSHotkeyAction(New HookLibrary.KeyStroke))
    End Sub

    ' ---- the rules the jobs rest on

    <Fact>
    Public Sub MailsOnlyWhatIsLaterThanTenMinutesAgo()
        StartedModule()
        ' The item's time is taken when it is built, so by the check it is a little more than ten
        ' minutes old and is refused, while nine minutes ago still passes.
        Assert.Null(MailFor(New AppointmentItem With {.Start = Now.AddMinutes(-10)}))
        Assert.Contains("[EmailReminders] ProcessAlarm: Not sending email (past alarm time)", m_output.ToString())
        Assert.NotNull(MailFor(New AppointmentItem With {.Start = Now.AddMinutes(-9)}))
        ' Flagged mail is judged by FlagDueBy and tasks by ReminderTime, as appointments are by
        ' Start.
        Assert.Null(MailFor(New MailItem With {.FlagDueBy = Now.AddMinutes(-11)}))
        Assert.Null(MailFor(New TaskItem With {.ReminderTime = Now.AddMinutes(-11)}))
    End Sub

    <Fact>
    Public Sub SendAllRemindersOffStillMailsAppointments()
        StartedModule()
        ' Setting SendAllReminders to "0" stops mail for every kind of item except appointments,
        ' including types the module has no branch for.
        Setting("SendAllReminders", "0")
        Assert.Null(MailFor(New MailItem With {.FlagDueBy = Now}))
        Assert.Null(MailFor(New TaskItem With {.ReminderTime = Now}))
        Assert.Null(MailFor(New ContactItem))
        Assert.Null(MailFor(New NoteItem))
        Assert.NotNull(MailFor(New AppointmentItem With {.Start = Now}))
    End Sub

    <Fact>
    Public Sub EmailToRecipsWinsAndNoRecipientSendsNothing()
        StartedModule()
        Setting("EmailToRecips", "team@example.com")
        Assert.Equal("team@example.com", MailFor(New TaskItem With {.ReminderTime = Now}).Recipients)
        ' "Not Found" in EmailToRecips sends nothing rather than being used as an address; when
        ' both recipient settings are empty, nothing is sent either.
        Setting("EmailToRecips", "Not Found")
        Assert.Null(MailFor(New TaskItem With {.ReminderTime = Now}))
        Setting("EmailToRecips", "")
        Setting("EmailTo", "")
        Assert.Null(MailFor(New TaskItem With {.ReminderTime = Now}))
    End Sub

    <Fact>
    Public Sub EngineMarksComeOnlyWithAMail()
        StartedModule()
        Setting("EmailTo", "")
        Setting("HighImportance", "1")
        Setting("DeleteAfterSend", "1")
        Assert.Null(MailFor(New TaskItem With {.ReminderTime = Now}))
        Setting("EmailTo", "me@example.com")
        Setting("HighImportance", "0")
        Setting("DeleteAfterSend", "0")
        Dim mail As SentMail = MailFor(New TaskItem With {.ReminderTime = Now})
        Assert.False(mail.HighImportance)
        Assert.False(mail.DeleteAfterSend)
    End Sub

    <Fact>
    Public Sub ErrorsNameTheLineTheyHappenAt()
        StartedModule()
        m_engine.RaiseReminder(New Unparsed.MailItem)
        m_engine.RaiseReminder(New Unparsed.TaskItem)
        Setting("LimitWanted", "1")
        Setting("LimitCount", "many")
        m_engine.RaiseReminder(New TaskItem With {.ReminderTime = Now})
        Dim errors() As String = m_errors.ToString().Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal({6, 8, 12}, errors.Select(Function(line) CInt(line.Split(" "c)(5).TrimEnd("."c))))
        Assert.Empty(m_engine.SentMails)
    End Sub

    <Fact>
    Public Sub StartupKeepsTheFirstEngine()
        Dim reminders As IModuleAPI = StartedModule()
        Dim later As New CEngine
        ' A second startup with another engine is not taken up: the later engine gets no
        ' subscription, while reminders from the first engine still produce mail.
        reminders.YSStartup(later)
        reminders.YSExplorerOpen(New Explorer)
        later.RaiseReminder(New TaskItem With {.ReminderTime = Now})
        Assert.Empty(later.SentMails)
        Assert.NotNull(MailFor(New TaskItem With {.ReminderTime = Now}))
    End Sub

End Class

''' <summary>An item of a type the module has no branch for, with only a subject and a body.</summary>
Public Class NoteItem
    ''' <summary>
    ''' Defaults are empty strings, so an unset subject or body gives an empty value when the module
    ''' reads it.
    ''' </summary>
    Public Property Subject As String = ""
    Public Property Body As String = ""
End Class

''' <summary>Items whose date does not parse.</summary>
Namespace Unparsed
    ''' <summary>
    ''' Named like Outlook's date properties but holding text, so the module's date reading fails
    ''' and its error path runs.
    ''' </summary>
    Public Class AppointmentItem
        Public Property Start As String = "not a date"
    End Class

    Public Class MailItem
        Public Property FlagDueBy As String = "not a date"
    End Class

    Public Class TaskItem
        Public Property ReminderTime As String = "not a date"
    End Class
End Namespace
