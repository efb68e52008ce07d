Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' A share, server or folder checked in the share picker, with the account given to reach it.
''' The Is* functions are the match tests the picker passes to Where to find an entry already listed.
''' </summary>
Public Class HostShareInfo
    Public Property SharePath As String
    Public Property UserName As String
    Public Property Password As String

    Public Sub New(ByVal strSharePath As String, ByVal strUserName As String, ByVal strPassword As String)
        SharePath = strSharePath
        UserName = strUserName
        Password = strPassword
    End Sub

    ''' <summary>The computer part of the path ("\\fs01\data" gives "fs01").</summary>
    Public ReadOnly Property HostName As String
        Get
            Return SharePath.TrimStart("\"c).Split("\"c)(0)
        End Get
    End Property

    Public Function IsHostShareExists(ByVal other As HostShareInfo) As Boolean
        Return String.Equals(other.SharePath, SharePath, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function IsServerExists(ByVal other As HostShareInfo) As Boolean
        Return String.Equals(other.SharePath, SharePath, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function IsUserFolder(ByVal other As HostShareInfo) As Boolean
        Return String.Equals(other.SharePath, SharePath, StringComparison.OrdinalIgnoreCase)
    End Function
End Class
End Namespace
