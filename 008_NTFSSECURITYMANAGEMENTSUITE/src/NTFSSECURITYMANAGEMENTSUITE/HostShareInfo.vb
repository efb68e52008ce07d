Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' One host or share picked in the share and server selection dialogs: its UNC path, its domain
''' and its host. The Is* functions are the predicates the dialogs use to find an entry already
''' in their lists.
''' </summary>
Public Class HostShareInfo
    Public Property SharePath As String
    Public Property DomainName As String
    Public Property HostName As String

    Public Sub New(ByVal strSharePath As String, ByVal strDomainName As String, ByVal strHostName As String)
        SharePath = strSharePath
        DomainName = strDomainName
        HostName = strHostName
    End Sub

    ''' <summary>The other entry names the same share.</summary>
    Public Function IsHostShareExists(ByVal objOther As HostShareInfo) As Boolean
        Return String.Equals(objOther.SharePath, SharePath, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>The other entry lies on the same server (\\server part of the path).</summary>
    Public Function IsServerExists(ByVal objOther As HostShareInfo) As Boolean
        Return String.Equals(ServerOf(objOther.SharePath), ServerOf(SharePath), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>The other entry names the same folder.</summary>
    Public Function IsUserFolder(ByVal objOther As HostShareInfo) As Boolean
        Return String.Equals(objOther.SharePath.TrimEnd("\"c), SharePath.TrimEnd("\"c), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function ServerOf(ByVal strPath As String) As String
        Dim strParts() As String = strPath.TrimStart("\"c).Split("\"c)
        Return strParts(0)
    End Function
End Class
End Namespace
