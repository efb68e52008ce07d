Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSuiteDomainScanner
''' <summary>
''' The user/group scan profiles as the rest of the program reaches them: the saved names and
''' accounts, and the manager and editor screens. The profiles are kept in SavedUserProfile.dat
''' under AppPath (Access back end) or the SQL Server database.
''' </summary>
Public Class UserProfile

    Public Property AppPath As String = String.Empty
    Public Property ErrorLogFileName As String = String.Empty

    Private Function NewProfileInfo() As UserProfileInfo
        Dim objInfo As New UserProfileInfo
        objInfo.AppPath = AppPath
        objInfo.ErrorLogFileName = ErrorLogFileName
        objInfo.MDBDatabasePath = System.IO.Path.Combine(AppPath, mGlob.ScanUserProfile_DB)
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objInfo.DatabasePath = objInfo.MDBDatabasePath
        Else
            objInfo.DatabasePath = ADConnectionManager.GetSQLDBName()
        End If
        Return objInfo
    End Function

    Public Function GetSavedUserProfile(ByRef lstProfiles As List(Of String)) As Boolean
        Dim objInfo As UserProfileInfo = NewProfileInfo()
        Return ComputerBrowser.AppHelpers.GetUserSavedProfileListFromDB(objInfo.DatabasePath, lstProfiles, ErrorLogFileName)
    End Function

    Public Function GetProfileDetails(ByVal strProfileName As String, ByRef dctAccounts As Dictionary(Of String, List(Of String))) As Boolean
        Dim objInfo As UserProfileInfo = NewProfileInfo()
        Return ComputerBrowser.AppHelpers.GetUserProfileSavedAccounts(strProfileName, objInfo.DatabasePath, dctAccounts, ErrorLogFileName)
    End Function

    ''' <summary>Opens the user/group scan-profile manager on the saved profile names.</summary>
    Public Sub InvokeUserProfileDialog()
        Using frm As New frmUserProfiles(NewProfileInfo())
            frm.ReLoadProfiles()
            frm.ShowDialog()
        End Using
    End Sub

    Public Sub CreateNewAccountProfile(ByRef strNewProfileName As String)
        Using frm As New frmUserProfiles(NewProfileInfo())
            frm.CreateNewAccountProfile(strNewProfileName)
        End Using
    End Sub

    Public Function EditExistingProfile(ByVal strProfileName As String) As Boolean
        Using frm As New frmUserProfiles(NewProfileInfo())
            Return frm.EditProfile(strProfileName)
        End Using
    End Function

End Class
End Namespace
