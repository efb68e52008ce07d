Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' One server or shared folder picked in the share/server selection dialogs (frmShareSelection,
''' frmConfigureServers) and handed to the report wizards: its UNC path, domain and host.
''' The Is* functions are the predicates the dialogs pass to Where to find an entry already listed.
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

    Public Function IsHostShareExists(ByVal objItem As HostShareInfo) As Boolean
        Return String.Equals(objItem.SharePath, SharePath, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A server entry (\\server) is listed when an entry has the same path or lies on that server.
    ''' </summary>
    Public Function IsServerExists(ByVal objItem As HostShareInfo) As Boolean
        Return IsHostShareExists(objItem) OrElse (objItem.SharePath & "").StartsWith(SharePath & "\", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function IsUserFolder(ByVal objItem As HostShareInfo) As Boolean
        Return IsHostShareExists(objItem)
    End Function
End Class
End Namespace
