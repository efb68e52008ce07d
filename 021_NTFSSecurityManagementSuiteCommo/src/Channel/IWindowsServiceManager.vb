' Declares a service manager contract: control actions, custom commands, status text, a per-host
' ListenerStatusInfo list, synchronization and log table truncation.
Imports NTFSSecurityManagementSuiteCommon.Channel.Operations


Namespace Channel
Public Interface IWindowsServiceManager
    Sub SynchronizeService()
    Sub TruncateLogsTable()

    Function PerformAction(Action As WindowServiceAction, Optional IsWaitForAction As Boolean = False) As Boolean
    ''' <summary>
    ''' Has no As clause, so under VB rules the function returns Object.
    ''' </summary>
    Function ExecuteCustomCommand(Command As Integer)

    Function ServiceStatus() As String
    Function GetHostStatus() As List(Of ListenerStatusInfo)

    ReadOnly Property Description As String

End Interface
End Namespace
