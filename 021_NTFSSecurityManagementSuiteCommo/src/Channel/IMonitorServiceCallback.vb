' Declares a WCF callback contract; NotifyClient is one-way, so callers get no reply.
Imports System.ServiceModel

Namespace Channel
<ServiceContract()>
Public Interface IMonitorServiceCallback
    <OperationContract(IsOneWay:=True)>
    Sub NotifyClient(ByVal message As String)
End Interface
End Namespace
