''' <summary>
''' Does the engine's part: saves the settings given as Name=Value arguments (in place of the engine's
''' options page), creates and starts the module, raises four reminders and shuts the module down.
''' </summary>
Module Program

    Sub Main(ByVal args() As String)
        For Each arg As String In args
            Dim pos As Integer = arg.IndexOf("="c)
            If pos > 0 Then SaveSetting(YSUtil_GetAppTitle(), "EmailReminders", arg.Substring(0, pos), arg.Substring(pos + 1))
        Next

        Dim engine As New CEngine
        ' Created by its ProgId through COM, so the module must be registered first.
        Dim reminders As IModuleAPI = CreateObject("CEmailReminders_NET.CEmailReminders")
        Console.WriteLine(reminders.FriendlyName & ", key " & reminders.Key & ", version " & reminders.Version & ", user '" & reminders.User & "'")
        ' Startup must come first: an explorer opening before it subscribes nothing, and the
        ' explorer opening is what subscribes the module to reminders.
        reminders.YSStartup(engine)
        reminders.YSExplorerOpen(New Explorer)

        ' Each item passes through CEngine.RaiseReminder to the subscribed module; every due time
        ' here is near Now, inside the ten-minute window the module mails.
        engine.RaiseReminder(New AppointmentItem With {.Start = Now.AddMinutes(5), .End = Now.AddMinutes(65), .Location = "Room 2",
            .Subject = "Budget review", .Importance = OlImportance.olImportanceHigh, .Categories = "Work", .Body = "Bring the figures."})
        engine.RaiseReminder(New MailItem With {.FlagDueBy = Now, .ReceivedTime = Now.AddDays(-1), .To = "me@example.com",
            .SenderName = "Ann Lee", .Subject = "Invoice 42", .FlagRequest = "Follow up", .Body = "Please pay by Friday."})
        engine.RaiseReminder(New TaskItem With {.ReminderTime = Now, .DueDate = Today.AddDays(1), .StartDate = Today,
            .Subject = "Send the report", .Importance = OlImportance.olImportanceLow})
        engine.RaiseReminder(New ContactItem With {.Subject = "Ann Lee", .FileAs = "Lee, Ann", .FullName = "Ann Lee",
            .CompanyName = "Lee and Sons", .Email1Address = "ann@example.com", .Email1AddressType = "SMTP",
            .MobileTelephoneNumber = "555 0100", .Body = "Call about the invoice."})

        reminders.YSShutdown()
    End Sub

End Module
