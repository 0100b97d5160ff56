Public Class EmailRemindersTests

    <Fact>
    Public Sub CreatedByProgIdStartsAndNamesItself()
        Dim reminders As IModuleAPI = CreateObject("CEmailReminders_NET.CEmailReminders")
        Assert.Equal(0, reminders.YSStartup(Nothing))
        Assert.Equal("EmailReminders", reminders.RegistryName)
        Assert.Equal("16", reminders.Key)
    End Sub

End Class
