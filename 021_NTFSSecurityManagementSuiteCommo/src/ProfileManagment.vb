Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The stored credential profiles (the "vault"): one password per user name, kept in
''' Settings\ProfileDetails.xml under the data folder, each password protected for the current
''' Windows user.
''' </summary>
Public NotInheritable Class ProfileManagment

    Private Const PROFILE_TABLE As String = "Profile"

    Private Shared ReadOnly Property ProfileFilePath As String
        Get
            Return Path.Combine(CurrentPath("Settings", True), PROFILE_SETTINGS)
        End Get
    End Property

    Private Shared Function LoadProfiles() As DataTable
        Dim dtProfiles As New DataTable(PROFILE_TABLE)
        dtProfiles.Columns.Add("UserName")
        dtProfiles.Columns.Add("Password")
        dtProfiles.PrimaryKey = New DataColumn() {dtProfiles.Columns("UserName")}
        If File.Exists(ProfileFilePath) Then dtProfiles.ReadXml(ProfileFilePath)
        Return dtProfiles
    End Function

    Public Shared Function IsProfileExists(ByVal strUserName As String) As Boolean
        If String.IsNullOrEmpty(strUserName) Then Return False
        Return LoadProfiles().Rows.Find(strUserName) IsNot Nothing
    End Function

    ''' <summary>Stores (or replaces) the password for the user name. False when it could not be saved.</summary>
    Public Shared Function AddProfile(ByVal strUserName As String, ByVal strPassword As String) As Boolean
        Try
            Dim dtProfiles As DataTable = LoadProfiles()
            Dim drProfile As DataRow = dtProfiles.Rows.Find(strUserName)
            If drProfile Is Nothing Then
                drProfile = dtProfiles.NewRow()
                drProfile("UserName") = strUserName
                dtProfiles.Rows.Add(drProfile)
            End If
            drProfile("Password") = Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(If(strPassword, "")), Nothing, DataProtectionScope.CurrentUser))
            Directory.CreateDirectory(Path.GetDirectoryName(ProfileFilePath))
            dtProfiles.WriteXml(ProfileFilePath, XmlWriteMode.WriteSchema)
            Return True
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Common-ProfileManagment", "AddProfile")
            Return False
        End Try
    End Function

    ''' <summary>The stored password, or an empty string when the user name has no profile.</summary>
    Public Shared Function GetPasswordForProfile(ByVal strUserName As String) As String
        Try
            If String.IsNullOrEmpty(strUserName) Then Return String.Empty
            Dim drProfile As DataRow = LoadProfiles().Rows.Find(strUserName)
            If drProfile Is Nothing Then Return String.Empty
            Return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(drProfile("Password").ToString()), Nothing, DataProtectionScope.CurrentUser))
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Common-ProfileManagment", "GetPasswordForProfile")
            Return String.Empty
        End Try
    End Function

    Public Shared Function GetProfiles() As List(Of String)
        Dim lstProfiles As New List(Of String)
        For Each drProfile As DataRow In LoadProfiles().Rows
            lstProfiles.Add(drProfile("UserName").ToString())
        Next
        Return lstProfiles
    End Function

    ''' <summary>The profile as a credential; a "DOMAIN\user" name gives the domain and the user apart.</summary>
    Public Shared Function GetNetworkCredential(ByVal strUserName As String) As System.Net.NetworkCredential
        If Not IsProfileExists(strUserName) Then Return Nothing
        Dim strPassword As String = GetPasswordForProfile(strUserName)
        If strUserName.Contains("\") Then
            Return New System.Net.NetworkCredential(strUserName.Substring(strUserName.IndexOf("\"c) + 1), strPassword, strUserName.Substring(0, strUserName.IndexOf("\"c)))
        End If
        Return New System.Net.NetworkCredential(strUserName, strPassword)
    End Function

End Class

''' <summary>The kinds of stored credential the settings screen removes.</summary>
Public Enum StoredCredentialType
    Generic = 1
    DomainPassword = 2
End Enum

''' <summary>
''' The stored credential of a profile name. Every kind lives in the one profile store
''' ProfileManagment keeps, so Delete removes the name's row there whatever the kind.
''' </summary>
Public NotInheritable Class StoredCredential

    Public Shared Function Delete(ByVal strUserName As String, ByVal eType As StoredCredentialType) As Boolean
        Try
            Dim strFile As String = Path.Combine(CurrentPath("Settings", True), PROFILE_SETTINGS)
            If Not File.Exists(strFile) Then Return False
            Dim dtProfiles As New DataTable("Profile")
            dtProfiles.ReadXml(strFile)
            dtProfiles.PrimaryKey = New DataColumn() {dtProfiles.Columns("UserName")}
            Dim drProfile As DataRow = dtProfiles.Rows.Find(strUserName)
            If drProfile Is Nothing Then Return False
            dtProfiles.Rows.Remove(drProfile)
            dtProfiles.WriteXml(strFile, XmlWriteMode.WriteSchema)
            Return True
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Common-ProfileManagment", "StoredCredential.Delete")
            Return False
        End Try
    End Function

End Class
