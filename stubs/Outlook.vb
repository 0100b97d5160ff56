' Stand-in for Outlook's object model (Microsoft.Office.Interop.Outlook): Outlook is a host program
' that can't be had here. Only the types and properties that the module reads are given; importance
' starts normal and text starts empty, as in Outlook.
Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlImportance
        olImportanceLow = 0
        olImportanceNormal = 1
        olImportanceHigh = 2
    End Enum

    ''' <summary>
    ''' Empty in this stub, unlike Outlook's Explorer, which exposes the window's current folder,
    ''' selection and events.
    ''' </summary>
    Public Class Explorer
    End Class

    Public Class Inspector
    End Class

    ''' <summary>
    ''' Plain settable properties here; Outlook's items are COM objects with many more members, such
    ''' as Save and Send.
    ''' </summary>
    Public Class AppointmentItem
        Public Property Start As Date
        Public Property [End] As Date
        Public Property Location As String = ""
        Public Property Subject As String = ""
        Public Property Importance As OlImportance = OlImportance.olImportanceNormal
        Public Property AllDayEvent As Boolean
        Public Property Categories As String = ""
        Public Property Body As String = ""
    End Class

    Public Class MailItem
        Public Property FlagDueBy As Date
        Public Property ReceivedTime As Date
        Public Property [To] As String = ""
        Public Property SenderName As String = ""
        Public Property Subject As String = ""
        Public Property FlagRequest As String = ""
        Public Property Importance As OlImportance = OlImportance.olImportanceNormal
        Public Property Categories As String = ""
        Public Property Body As String = ""
    End Class

    Public Class TaskItem
        Public Property ReminderTime As Date
        Public Property DueDate As Date
        Public Property StartDate As Date
        Public Property Subject As String = ""
        Public Property Importance As OlImportance = OlImportance.olImportanceNormal
        Public Property Categories As String = ""
        Public Property Body As String = ""
    End Class

    Public Class ContactItem
        Public Property Subject As String = ""
        Public Property FileAs As String = ""
        Public Property FullName As String = ""
        Public Property CompanyName As String = ""
        Public Property Email1Address As String = ""
        Public Property Email1AddressType As String = ""
        Public Property Email2Address As String = ""
        Public Property Email2AddressType As String = ""
        Public Property Email3Address As String = ""
        Public Property Email3AddressType As String = ""
        Public Property AssistantTelephoneNumber As String = ""
        Public Property Business2TelephoneNumber As String = ""
        Public Property BusinessTelephoneNumber As String = ""
        Public Property CallbackTelephoneNumber As String = ""
        Public Property CarTelephoneNumber As String = ""
        Public Property CompanyMainTelephoneNumber As String = ""
        Public Property HomeTelephoneNumber As String = ""
        Public Property MobileTelephoneNumber As String = ""
        Public Property PrimaryTelephoneNumber As String = ""
        Public Property PagerNumber As String = ""
        Public Property OtherTelephoneNumber As String = ""
        Public Property Importance As OlImportance = OlImportance.olImportanceNormal
        Public Property Categories As String = ""
        Public Property Body As String = ""
    End Class

End Namespace
