' Serves one client session per connection. Login takes the caller's callback channel, sends it a
' start notice and publishes it as the shared ListenerStatusInfo.WCFClient. Logout withdraws that
' client from the shared slot.
Imports System.ServiceModel
Imports NTFSSecurityManagementSuiteCommon
<ServiceBehavior(ConcurrencyMode:=ConcurrencyMode.Reentrant, InstanceContextMode:=InstanceContextMode.PerSession)> _
Public Class MonitorService
    Implements IMonitorService

    Dim callback As Channel.IMonitorServiceCallback
    
    Public Sub Login() Implements IMonitorService.Login
        Try

            callback = OperationContext.Current.GetCallbackChannel(Of Channel.IMonitorServiceCallback)()

            If callback IsNot Nothing Then
                callback.NotifyClient("Started Processing..." + vbCrLf)

                ' The shared slot holds one client, so a later Login from another session replaces
                ' this one.
                Channel.Operations.ListenerStatusInfo.WCFClient = callback
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "MonitorService", "Login")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the callback from the current call context again rather than using the field.
    ''' </summary>
    Public Sub Logout() Implements IMonitorService.Logout
        callback = OperationContext.Current.GetCallbackChannel(Of Channel.IMonitorServiceCallback)()

        If callback IsNot Nothing AndAlso Channel.Operations.ListenerStatusInfo.WCFClient Is callback Then
            ' This clears the shared client only when it still belongs to this session.
            Channel.Operations.ListenerStatusInfo.WCFClient = Nothing
        End If
    End Sub

End Class
