' Holds one file-system access rule together with the server, domain, folder, share and owner it
' was read from.
Imports System.Security.AccessControl

Public Class AceInformation

    Public Property Servername As String

    Public Property DomainName As String

    Public Property FolderPath As String

    Public Property ShareName As String

    Public Property FolderName As String

    Public Property ace As FileSystemAccessRule

    Public Property FolderOwner As String

    Public Property ShareFolderName As String

End Class
