Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSuiteDomainScanner
''' <summary>
''' The user/group scan-profile editor: hosts ExportWizardNavigator's pages and, on Finish, writes
''' the profile (tblUserSavedProfiles and its accounts in tblUserSavedProfileDetails) to the
''' database of the UserProfileInfo, replacing a saved profile of the same name.
''' </summary>
Public Class frmAccountProfile
    Inherits System.Windows.Forms.Form

    Private Const MODULE_NAME As String = "frmAccountProfile"
    Private ReadOnly mUserProfileInfo As UserProfileInfo
    Private WithEvents mNavigator As ExportWizardNavigator
    Private pnlViews As New Panel With {.Dock = DockStyle.Fill}
    Private pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
    Private WithEvents cmdCancel As New Button With {.Name = "cmdCancel", .Text = "Cancel"}
    Private WithEvents cmdFinish As New Button With {.Name = "cmdFinish", .Text = "Finish"}
    Private WithEvents cmdNext As New Button With {.Name = "cmdNext", .Text = "Next >"}
    Private WithEvents cmdBack As New Button With {.Name = "cmdBack", .Text = "< Back"}

    Public Sub New(ByVal objUserProfileInfo As UserProfileInfo)
        MyBase.New()
        mUserProfileInfo = objUserProfileInfo
        Me.Name = "frmAccountProfile"
        Me.Text = "Scan Profile (Users/Groups)"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(640, 480)
        pnlButtons.Controls.AddRange(New Control() {cmdCancel, cmdFinish, cmdNext, cmdBack})
        Me.Controls.Add(pnlViews)
        Me.Controls.Add(pnlButtons)
        mNavigator = New ExportWizardNavigator(pnlViews, mUserProfileInfo)
    End Sub

    Private Sub frmAccountProfile_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        mNavigator.Start()
    End Sub

    Private Sub mNavigator_ViewChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mNavigator.ViewChanged
        cmdBack.Enabled = mNavigator.CanMoveBack
        cmdNext.Enabled = mNavigator.CanMoveNext
        cmdFinish.Enabled = mNavigator.CanFinish
        cmdCancel.Enabled = mNavigator.CanCancel
    End Sub

    Private Sub cmdBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBack.Click
        mNavigator.MoveBack()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNext.Click
        mNavigator.MoveNext()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub cmdFinish_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdFinish.Click
        If mNavigator.Finish() AndAlso SaveProfile() Then Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Removes the saved rows of the profile name and writes the profile anew; the rows are matched
    ''' in code, so the name never goes into the SQL.
    ''' </summary>
    Private Function SaveProfile() As Boolean
        Dim objConnection As Object = Nothing
        Dim blnMDB As Boolean = (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess)
        Dim strPrefix As String = If(blnMDB, String.Empty, ADConnectionManager.GetSQLTablesName() & mGlob.SCANPROF_USER)
        Try
            If blnMDB Then
                If Not mGlob.OpenConnection(objConnection, mUserProfileInfo.DatabasePath) Then Return False
            Else
                If Not mGlob.OpenDBConnectionEx(objConnection, mUserProfileInfo.DatabasePath) Then Return False
            End If
            For Each strTable As String In New String() {"tblUserSavedProfiles", "tblUserSavedProfileDetails"}
                Dim objRecordset As Object = OpenTable(objConnection, "[" & strPrefix & strTable & "]", blnMDB)
                Do While Not objRecordset.EOF
                    If String.Equals(mGlob.Nvl(objRecordset("Profile Name").Value, ""), mUserProfileInfo.ProfileName, StringComparison.OrdinalIgnoreCase) Then objRecordset.Delete()
                    objRecordset.MoveNext()
                Loop
                objRecordset.Close()
            Next
            Dim objProfiles As Object = OpenTable(objConnection, "[" & strPrefix & "tblUserSavedProfiles]", blnMDB)
            objProfiles.AddNew()
            objProfiles("Profile Name").Value = mUserProfileInfo.ProfileName
            objProfiles("Profile Type").Value = CInt(mUserProfileInfo.ScanProfileMode)
            objProfiles("Scan Profile Name").Value = mUserProfileInfo.SelectedScanProfileName
            objProfiles("Version").Value = mGlob.VersionNumber
            objProfiles("Is UserAccount").Value = mUserProfileInfo.IsUserAccount
            objProfiles("Is LocalGroup").Value = mUserProfileInfo.IsLocalGroup
            objProfiles("Is GlobalGroup").Value = mUserProfileInfo.IsGlobalGroup
            objProfiles.Update()
            objProfiles.Close()
            Dim objDetails As Object = OpenTable(objConnection, "[" & strPrefix & "tblUserSavedProfileDetails]", blnMDB)
            For Each objPair As KeyValuePair(Of String, List(Of String)) In mUserProfileInfo.SelectedUserAccounts
                objDetails.AddNew()
                objDetails("Profile Name").Value = mUserProfileInfo.ProfileName
                objDetails("Profile Type").Value = CInt(mUserProfileInfo.ScanProfileMode)
                objDetails("Scan Profile Name").Value = mUserProfileInfo.SelectedScanProfileName
                objDetails("Account Name").Value = objPair.Key
                objDetails("Account Type").Value = If(objPair.Value.Count > 0, objPair.Value(0), String.Empty)
                objDetails("Host Name").Value = If(objPair.Value.Count > 1, objPair.Value(1), String.Empty)
                objDetails.Update()
            Next
            objDetails.Close()
            Return True
        Catch ex As Exception
            ComputerBrowser.AppHelpers.WriteToLogFile(mUserProfileInfo.ErrorLogFileName, Err.Number, ex.Message, MODULE_NAME, "SaveProfile")
            Return False
        Finally
            If blnMDB Then mGlob.CloseConnection(objConnection) Else mGlob.CloseDBConnectionEx(objConnection)
        End Try
    End Function

    Private Shared Function OpenTable(ByVal objConnection As Object, ByVal strTable As String, ByVal blnMDB As Boolean) As Object
        Dim objRecordset As Object = Nothing
        If blnMDB Then
            mGlob.OpenRecordSet(objRecordset, "SELECT * FROM " & strTable, objConnection, mGlob.CursorTypeEnum.adOpenDynamic, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient)
        Else
            mGlob.OpenRecordsetEx(objConnection, objRecordset, "SELECT * FROM " & strTable)
        End If
        Return objRecordset
    End Function

End Class
End Namespace
