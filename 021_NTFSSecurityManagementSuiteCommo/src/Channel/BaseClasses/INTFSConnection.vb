' Holds host, domain, credentials and an event query string as read-write connection properties.
Namespace Channel.BaseClasses
Public Interface INTFSConnection
    Property HostName As String
    Property DomainName As String

    Property UserName As String
    Property Password As String

    Property EventQuery As String

End Interface
End Namespace
