''' <summary>
''' Holds a share folder's location, owner and domain plus a Boolean flag; properties stay Nothing
''' or False until set.
''' </summary>
Public Class ShareFolderBasicInfo
    Public Property HostName As String
    Public Property ShareName As String
    Public Property SubFolder As String
    Public Property SharePath As String
    Public Property Owner As String
    Public Property DomainName As String
    Public Property blnhideSamePermissions As Boolean
End Class
