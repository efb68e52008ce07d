' Defines a WCF duplex contract: clients make one-way Login and Logout calls, and the service
' replies through the callback contract.
Imports System.ServiceModel

Namespace NTFSSECURITYMANAGEMENTSUITE
<ServiceContract(CallbackContract:=GetType(NTFSSecurityManagementSuiteCommon.Channel.IMonitorServiceCallback))>
Public Interface IMonitorService
    <OperationContract(IsOneWay:=True)>
    Sub Login()

    <OperationContract(IsOneWay:=True)>
    Sub Logout()
End Interface
End Namespace
