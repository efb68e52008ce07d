' Declares an alert contract that holds an event specification, an EventRecord, a log path and a
' database name, plus a method to store and trigger alerts.
Namespace Channel
Public Interface IEmailAlertsForListener
    Property EventInfoSpecification As EventInfoSpecification
    Property EventRecordDetail As System.Diagnostics.Eventing.Reader.EventRecord
    Property LogPathName As String
    Property SQLDBName As String
    Sub StoreAndTriggerAlertDetails()
End Interface
End Namespace
