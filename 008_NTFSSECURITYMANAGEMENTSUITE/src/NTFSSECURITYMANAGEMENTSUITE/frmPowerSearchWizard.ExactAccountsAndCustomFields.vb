' Drives the power-search wizard steps that pick which accounts a permission search covers and
' which report columns it shows, and stores the account-filter choices for each task. Radio and
' check handlers enable or disable panels and clear options that depend on them. Account names
' enter GridAccountList by typing, from a browse dialog or from a saved profile, and the last two
' paths then call ResetFilterState. SaveExactAccountsListForSearch replaces the stored row for a
' task and GetSelectedExactAccountlist reads it back, and each database step branches on
' ADConnectionManager.BackEndDatabase between Access and SQL. The custom-field functions map a
' report key to a fixed column list and rebuild Fields, which EditCustomFields passes to a
' FieldSelectionForm dialog.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The body is empty, so changing ShowInheritedCheckBox has no side effect here;
    ''' ToggleAltCheckBoxOnClick is what flips that box.
    ''' </summary>
    Private Sub HandleNoOpClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowInheritedCheckBox.CheckedChanged

    End Sub

    ''' <summary>
    ''' Acts only when ACEOption is "ACL": the Parent radio's state enables the audit tree and the
    ''' Own radio's state enables the security tree. Errors are logged and swallowed.
    ''' </summary>
    Private Sub ToggleAclAdvPermissionControls(ByVal sender As Object, ByVal e As System.EventArgs) Handles OwnRadioButton.CheckedChanged, ParentRadioButton.CheckedChanged

        Try

            If ACEOption = "ACL" Then
                AuditTreeView.Enabled = IIf(ParentRadioButton.Checked = True, True, False)
                SecurityTreeView.Enabled = IIf(OwnRadioButton.Checked = True, True, False)

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "optACLAdvPermission_CheckedChanged")

        End Try

    End Sub

    ''' <summary>
    ''' Fires for each of the three radios and tests them in the order Other, Specific, All, so the
    ''' first checked one decides. Unchecking the others from inside raises this handler again, but
    ''' the same radio is still checked, so the same branch repeats with no new effect.
    ''' </summary>
    Private Sub UpdateAccountOptionStates(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioAllPermissions.CheckedChanged, RadioOtherPermissions.CheckedChanged, RadioSpecificPermissions.CheckedChanged

        If RadioOtherPermissions.Checked = True Then
            ' GroupAccountFilter is not touched in this branch and keeps whatever state the
            ' previous selection left.
            PnlSearchOptions.Enabled = True
            RadioSpecificPermissions.Checked = False
            RadioAllPermissions.Checked = False
            PnlPermissionOptions.Enabled = False

        ElseIf RadioSpecificPermissions.Checked = True Then
            ' Specific accounts: both panels and the account filter group are disabled, and the
            ' deny and audit boxes are cleared so hidden options cannot stay active.
            RadioOtherPermissions.Checked = False
            RadioAllPermissions.Checked = False
            PnlSearchOptions.Enabled = False
            CheckDenyPermissions.Checked = False
            CheckAuditPermissions.Checked = False
            PnlPermissionOptions.Enabled = False
            GroupAccountFilter.Enabled = False

        ElseIf RadioAllPermissions.Checked = True Then
            ' All permissions: search options are disabled, while the permission options and
            ' account filter are enabled for choosing what to include.
            PnlSearchOptions.Enabled = False
            CheckAuditPermissions.Checked = False
            CheckDenyPermissions.Checked = False
            RadioOtherPermissions.Checked = False
            PnlPermissionOptions.Enabled = True
            GroupAccountFilter.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Adds the trimmed text of TextSearchFilter as a new grid row after validation and a duplicate
    ''' check. The check is given the name as typed, but the row stores it lowercased, e.g.
    ''' "CORP\Admins" is stored as "corp\admins".
    ''' </summary>
    Private Sub AddAccountToList(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonLoadProfile.Click

        Dim blnValid As Boolean

        Dim strNewEntry As String = String.Empty
        Dim strName As String = Trim(TextSearchFilter.Text)

        ' blnValid starts False, so blank input skips validation and falls through to the format
        ' message.
        If Not String.IsNullOrEmpty(strName) Then
            blnValid = ReportHelpers.IsValidAccountNameForPermissionReport(strName)

        End If

        If blnValid Then
            If Not ReportHelpers.ListItemPresentBR(GridAccountList, strName) Then
                GridAccountList.Rows.Add(LCase(strName))
                ' The input is cleared only after a successful add, so invalid or duplicate text
                ' stays in the box for editing.
                TextSearchFilter.Text = String.Empty
            Else
                MessageBox.Show(NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strName) + " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If

        If GridAccountList.Rows.Count > 0 Then
            ' Deselects the first row so the grid shows no default selection after the list
            ' changes.
            GridAccountList.Rows(0).Selected = False

        End If

        ' Focus goes back to the input only when it is enabled, ready for the next name.
        If TextSearchFilter.Enabled = True Then
            TextSearchFilter.Focus()

        End If

    End Sub

    Private Sub ShowAccountInputTip(sender As Object, e As System.EventArgs) Handles ButtonSaveProfile.Click
        ' Tooltip anchored to TextSearchFilter listing the accepted name formats for builtin,
        ' domain, well-known SID and local accounts.
        Me.ShowAccountToolTip("Enter user or group account names for which you" & vbCrLf & "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & "For domain account, <Domain Name>\<Account Name>" & vbCrLf & "For WellKnown SID, <Account Name>" & vbCrLf & "For Local account, <Server Name>\<Account Name>", TextSearchFilter, "Specify User/Group Accounts", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Opens frmAccLoadDlg modally and, on OK, collects accounts from the server tree when the
    ''' first tab is selected, otherwise from the profile tree. The dialog is disposed and
    ''' ResetFilterState runs on both OK and cancel. An exception before them skips both and is only
    ''' logged.
    ''' </summary>
    Private Sub BrowseAclAccounts(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonRemoveFolder.Click

        Dim c As DialogResult
        Dim frmCDL As New frmAccLoadDlg : c = New DialogResult

        Try
            c = frmCDL.ShowDialog

            If c = DialogResult.OK Then
                ' IIf evaluates both operands, so both tree properties are read whatever tab is
                ' selected, and the chosen one is passed back as Object.
                Me.CollectSelectedUsers(IIf(frmCDL.FileServerTabs.SelectedIndex = 0, frmCDL.tvwUserListServers, frmCDL.ScanProfilesTree), False, False)

            End If

            frmCDL.Dispose()
            frmCDL = Nothing

            Call ResetFilterState()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "cmdACLBrowse_Click")

        End Try

    End Sub

    ''' <summary>
    ''' Loads the accounts saved under the selected profile into the grid. An empty combo, the
    ''' placeholder entry and empty text load nothing, yet ResetFilterState still runs.
    ''' </summary>
    Private Sub LoadSavedProfileAccounts(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboAccountProfiles.SelectedIndexChanged

        Dim ds As New Dictionary(Of String, List(Of String))

        Try

            If Not ComboAccountProfiles.Items.Count = 0 Then
                If Not ComboAccountProfiles.Text.ToString() = "--Select a Profile--" And Not ComboAccountProfiles.Text.ToString() = "" Then
                    ' GetSavedUserAccounts fills ds, and AddAccountsFromProfile adds its contents
                    ' to the grid.
                    ReportHelpers.GetSavedUserAccounts(ComboAccountProfiles.Text, ds)
                    Me.AddAccountsFromProfile(GridAccountList, ds)

                End If
            End If

            Call ResetFilterState()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "cboACLSavedUserProfiiles")

        End Try

    End Sub

    Private Sub ShowProfileTooltip(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonBrowseFolder.Click
        ' The same combo is passed for both control arguments of the tooltip helper.
        ReportHelpers.ShowTipForUserProfile(TipToolTip, ComboAccountProfiles, ComboAccountProfiles)

    End Sub

    ''' <summary>
    ''' Replaces the stored account filter for strTaskName. Rows with that TaskName are deleted
    ''' first, then exactly one row is added holding every argument as given. The delete runs before
    ''' the connection is opened, so if opening fails the task is left with no row. No Try block
    ''' here, so exceptions reach the caller.
    ''' </summary>
    Public Sub SaveExactAccountsListForSearch(ByVal strTaskName As String, ByVal AllAccount As String, ByVal AccountType As String, ByVal SelectAccount As String, ByVal onlyUser As String, ByVal onlyGroup As String, ByVal ExactAccount As String, ByVal NotExactAccount As String, ByVal ShowExactAccount As String, ByVal strReportID As String)

        Dim blnSuccess As Boolean

        Dim oConn As Object = Nothing
        Dim oRs As Object = Nothing

        blnSuccess = False : Dim blnRes As Boolean = False

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Access uses tblExactAccountsList in the "Power Search" database. The SQL branch
            ' below uses the table-name prefix plus PowerSearchtblExactAccountsList in the single
            ' SQL database.
            ReportHelpers.DeleteTableRows("tblExactAccountsList", StartupModule.GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            oConn = CreateObject("ADODB.Connection")

            blnSuccess = ReportHelpers.OpenConnection(oConn, StartupModule.GObj_DataHandler.DbName("Power Search"))

        Else
            ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "PowerSearchtblExactAccountsList]", StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            blnSuccess = ReportHelpers.OpenDBConnectionEx(oConn, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))

        End If

        If blnSuccess Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                oRs = CreateObject("ADODB.Recordset")

                ' "where 1=2" matches no rows, giving an empty recordset that carries the table's
                ' columns so AddNew can build a row.
                blnRes = ReportHelpers.OpenRecordSet(oRs, "Select * from [tblExactAccountsList] where 1=2", oConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            Else
                blnRes = mGlob.OpenRecordsetEx(oConn, oRs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "PowerSearchtblExactAccountsList] where 1=2")

            End If

            If blnRes Then
                Err.Clear()

                If Err.Number = 0 Then
                    oRs.AddNew()

                    ' TaskName is written only when the name is not empty after trimming;
                    ' otherwise the column is left unassigned in the new row.
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) Then
                        oRs("TaskName").Value = strTaskName

                    End If

                    oRs("All Account") = AllAccount
                    oRs("Account Type") = AccountType
                    oRs("Select Account").Value = SelectAccount
                    oRs("User Account").Value = onlyUser
                    oRs("Group Account").Value = onlyGroup
                    oRs("ExactAccount").Value = ExactAccount
                    oRs("NotExactAccount").Value = NotExactAccount
                    oRs("ShowExactAccount").Value = ShowExactAccount
                    oRs("ReportID").Value = strReportID

                    ' Update writes the new row; until then nothing is saved.
                    oRs.Update()

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(oRs, True)
                Else
                    ReportHelpers.CloseRecordsetEx(oRs)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(oConn)

            Else
                ReportHelpers.CloseDBConnectionEx(oConn)

            End If

        End If

        ' Recordset and connection are closed again outside the success block, so cleanup also
        ' runs when the connection or recordset failed to open.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ReportHelpers.CloseRecordset(oRs, True)

        Else
            ReportHelpers.CloseRecordsetEx(oRs)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ReportHelpers.CloseConnection(oConn)

        Else
            ReportHelpers.CloseDBConnectionEx(oConn)

        End If

    End Sub

    ''' <summary>
    ''' Loads the account-filter options saved under ReportName into the ByRef arguments. Only the
    ''' first matching row is read. If no row matches, no field is read and the arguments keep the
    ''' values they came in with.
    ''' </summary>
    Public Sub GetSelectedExactAccountlist(ByVal ReportName As String, ByRef AllAccount As String, ByRef AccountType As String, ByRef SelectAccount As String, ByRef onlyUsers As String, ByRef onlyGroup As String, ByRef ExactAccount As String, ByRef NotExactAccount As String, ByRef ShowExactAccount As String, ByRef ReportID As String)

        Dim blnSuccess As Boolean

        Dim oConn As Object = Nothing
        Dim oRs As Object = Nothing

        blnSuccess = False : Dim blnRes As Boolean = False
        Dim strTaskName As String = String.Empty, strNotExactAccount As String = String.Empty, strExactAccount As String = String.Empty

        ' Any exception is logged and swallowed. Arguments already assigned before the failure
        ' keep their new values, and the rest keep what they came in with.
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                oConn = CreateObject("ADODB.Connection")
                blnSuccess = ReportHelpers.OpenConnection(oConn, StartupModule.GObj_DataHandler.DbName("Power Search"))

            Else
                blnSuccess = ReportHelpers.OpenDBConnectionEx(oConn, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))

            End If

            If blnSuccess Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    oRs = CreateObject("ADODB.Recordset")
                    ' Access reads tblExactAccountsList filtered by TaskName, with the name quoted
                    ' through mGlob.Quotes.
                    blnRes = ReportHelpers.OpenRecordSet(oRs, "Select * from [" & "tblExactAccountsList] where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName), oConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)

                Else
                    ' The SQL table name is built from the prefix, GetTableResName for "Power
                    ' Search" and the base table name.
                    blnRes = mGlob.OpenRecordsetEx(oConn, oRs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & StartupModule.GObj_DataHandler.GetTableResName("Power Search") & "tblExactAccountsList] where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName))

                End If

                If blnRes Then
                    Err.Clear()

                    ' ToString on a database null yields an empty string, so null columns come
                    ' back as "" rather than failing.
                    If Err.Number = 0 AndAlso Not oRs.EOF Then
                        AllAccount = oRs("All Account").value.ToString
                        AccountType = oRs("Account Type").value.ToString
                        SelectAccount = oRs("Select Account").value.ToString
                        onlyUsers = oRs("User Account").value.ToString
                        onlyGroup = oRs("Group Account").value.ToString
                        ExactAccount = oRs("ExactAccount").value.ToString
                        NotExactAccount = oRs("NotExactAccount").value.ToString
                        ShowExactAccount = oRs("ShowExactAccount").value.ToString
                        ReportID = oRs("ReportID").value.ToString

                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(oRs, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(oRs)
                    End If

                End If

                ' The connection is closed only inside the success block; a failed open leaves
                ' nothing to close.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(oConn)

                Else
                    ReportHelpers.CloseDBConnectionEx(oConn)

                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "GetSelectedExactAccountlist")

        End Try

    End Sub

    ''' <summary>
    ''' Shows FieldSelectionForm with the current Fields and CustomFields, then copies CustomFields
    ''' back. The dialog result is not checked, so cancelling still copies the form's CustomFields.
    ''' For a loaded search, SetCustomFields first rebuilds Fields from the report key.
    ''' </summary>
    Private Sub EditCustomFields(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonNextStep.Click
        Dim frm As FieldSelectionForm = Nothing : frm = New FieldSelectionForm
        If IsSearchLoaded = True Then
            Me.CustomFields = SetCustomFields(_reportSelection.ReportKey)

        End If
        frm.Field = Me.Fields
        frm.CustomFields = Me.CustomFields
        frm.ShowDialog()
        Me.CustomFields = frm.CustomFields
        frm = Nothing

    End Sub

    ''' <summary>
    ''' Rebuilds Fields from a fixed column list for Report255 or Report256; any other ID leaves
    ''' Fields untouched. It returns Me.CustomFields unchanged, not the list, e.g. "[Full Path],
    ''' [Folder/File Path]" becomes Fields "Full Path", "Folder/File Path".
    ''' </summary>
    Public Function SetCustomFields(strReportID As String) As String

        Dim strReportFields As String = String.Empty
        Dim arrColumnsList() As String, sColName As String
        Select Case strReportID
            Case "Report255"
                strReportFields = "[Full Path], [Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
            Case "Report256"
                strReportFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
        End Select

        'Init
        If Not String.IsNullOrWhiteSpace(strReportFields) Then
            Fields.Clear()
            ' Trim must come before the bracket stripping because some entries start with a space;
            ' otherwise TrimStart would not reach the "[".
            arrColumnsList = strReportFields.Split(",")
            For Each sColName In arrColumnsList
                sColName = sColName.Trim()
                sColName = sColName.TrimStart(New [Char]() {"["c})
                sColName = sColName.TrimEnd(New [Char]() {"]"c})
                Fields.Add(sColName.Trim())
            Next
        End If


        Return Me.CustomFields

    End Function

    ''' <summary>
    ''' Unlike SetCustomFields, this assigns CustomFields itself and returns it. An unknown ID sets
    ''' CustomFields to empty and leaves Fields as it was.
    ''' </summary>
    Private Function ApplyReportCustomFields(ByVal strReportID As String) As String
        CustomFields = String.Empty
        Dim arrColumnsList() As String, sColName As String
        Select Case strReportID
            Case "Report255"
                CustomFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
            Case "Report256"
                CustomFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
        End Select

        'Init
        If Not String.IsNullOrWhiteSpace(CustomFields) Then
            Fields.Clear()
            arrColumnsList = CustomFields.Split(",")
            For Each sColName In arrColumnsList
                sColName = sColName.Trim()
                sColName = sColName.TrimStart(New [Char]() {"["c})
                sColName = sColName.TrimEnd(New [Char]() {"]"c})
                Fields.Add(sColName.Trim())
            Next
        End If


        Return CustomFields

    End Function

    ''' <summary>
    ''' Clicking the rich text box flips CheckIncludeInherited, so the text works like the box's
    ''' label.
    ''' </summary>
    Private Sub ToggleCheckBoxOnClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles RtbSearchCriteria.MouseClick
        If CheckIncludeInherited.Checked = True Then
            CheckIncludeInherited.Checked = False

        ElseIf CheckIncludeInherited.Checked = False Then
            CheckIncludeInherited.Checked = True

        End If

    End Sub

    ''' <summary>
    ''' Same for ShowInheritedCheckBox; its CheckedChanged handler is empty, so the flip has no
    ''' further effect in this class.
    ''' </summary>
    Private Sub ToggleAltCheckBoxOnClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles RtbSearchDetails.MouseClick
        If ShowInheritedCheckBox.Checked Then
            ShowInheritedCheckBox.Checked = False

        ElseIf ShowInheritedCheckBox.Checked = False Then
            ShowInheritedCheckBox.Checked = True

        End If

    End Sub

End Class
End Namespace
