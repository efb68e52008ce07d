' Declares one-way Login and Logout operations whose sessions receive calls through
' IMonitorServiceCallback.
Imports NTFSSecurityManagementSuiteCommon.Channel
Imports System.ServiceModel
Imports System.Net.Sockets
<ServiceContract(CallbackContract:=GetType(IMonitorServiceCallback))> _
Public Interface IMonitorService

    <OperationContract(IsOneWay:=True)> _
    Sub Login()
    <OperationContract(IsOneWay:=True)> _
    Sub Logout()

End Interface
