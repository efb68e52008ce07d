Namespace NTFSSuiteDomainScanner
''' <summary>
''' What the user/group scan-profile screens hand each other: the profile's name and accounts, the
''' databases it is kept in and the mode (OperationMode "0" new, "1" edit).
''' </summary>
Public Class UserProfileInfo
    Public Enum ProfileType
        UserType = 0
    End Enum

    Public Property ProfileName As String = String.Empty
    Public Property OperationMode As Integer
    Public Property ScanProfileMode As ProfileType
    Public Property SelectedScanProfileName As String = String.Empty
    Public Property DatabasePath As String = String.Empty
    Public Property MDBDatabasePath As String = String.Empty
    Public Property AppPath As String = String.Empty
    Public Property ErrorLogFileName As String = String.Empty
    Public Property IsUserAccount As Boolean = True
    Public Property IsLocalGroup As Boolean = True
    Public Property IsGlobalGroup As Boolean = True
    Public Property SelectedServers As New List(Of String)
    ''' <summary>Account name to (account type, host) as the accounts grid holds them.</summary>
    Public Property SelectedUserAccounts As New Dictionary(Of String, List(Of String))
End Class
End Namespace
