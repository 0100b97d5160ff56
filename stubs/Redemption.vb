' Stand-in for the Redemption COM library, which can't be had here. MAPIUtils has the clean-up that
' the module calls at shutdown; each safe item wraps an Outlook item through its Item property and
' reads every other property from the wrapped item.
Namespace Redemption

    <System.Runtime.InteropServices.ProgId("SSOutlook.SSMAPIUtils")> Public Class MAPIUtils
        ''' <summary>Releases the MAPI session; the stand-in opens none, so it only says that it ran.</summary>
        Public Sub Cleanup()
            Console.WriteLine("[Redemption] MAPIUtils.Cleanup")
        End Sub
    End Class

    Public MustInherit Class SafeItem
        Inherits DynamicObject

        Public Property Item As Object

        Public Overrides Function TryGetMember(ByVal binder As GetMemberBinder, ByRef result As Object) As Boolean
            result = CallByName(Item, binder.Name, CallType.Get)
            Return True
        End Function
    End Class

    <System.Runtime.InteropServices.ProgId("SSOutlook.SSSafeAppointmentItem")> Public Class SafeAppointmentItem
        Inherits SafeItem
    End Class

    <System.Runtime.InteropServices.ProgId("SSOutlook.SSSafeMailItem")> Public Class SafeMailItem
        Inherits SafeItem
    End Class

    <System.Runtime.InteropServices.ProgId("SSOutlook.SSSafeTaskItem")> Public Class SafeTaskItem
        Inherits SafeItem
    End Class

    <System.Runtime.InteropServices.ProgId("SSOutlook.SSSafeContactItem")> Public Class SafeContactItem
        Inherits SafeItem
    End Class

End Namespace
