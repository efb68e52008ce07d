
' Declares an action performer that returns Boolean and raises Action_Performed, plus an enum for
' how a domain controller name is supplied.
Namespace Channel
Public Interface ICommandLinePerformer
    Event Action_Performed(Sender As Object, EventArgs As CustomActionDenoterArgs)

    Function PerformAction() As Boolean

End Interface
Public Enum DomainControllerNameInputOptionEnum
    DCNameInputOptionUnknown = -1
    DCNameInputOptionSpecifiedDC = 0
    DCNameInputOptionSelectedDC = 1
End Enum
End Namespace
