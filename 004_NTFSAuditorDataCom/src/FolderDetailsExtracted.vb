''' <summary>
''' Holds one folder's host, share, paths, owner and domain, a DataTable of details and a Boolean
''' flag, with no logic or validation.
''' </summary>
Public Class FolderDetailsExtracted
    Public Property HostName As String
    Public Property ShareName As String
    Public Property SharePath As String
    Public Property SubFolder As String
    Public Property FullPath As String
    Public Property Owner As String
    Public Property FolderPath As String
    Public Property dtFolderDetails As DataTable
    Public Property DomainName As String
    Public Property blnHidePerm As Boolean
End Class
