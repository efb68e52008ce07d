''' <summary>
''' One host picked for an events report, with the comma-separated shares chosen on it.
''' </summary>
Public Class HostShareSettings
    Public Property HostName As String
    Public Property DomainName As String
    Public Property ShareList As String
End Class
