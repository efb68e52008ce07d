' Validates and saves the database back-end choice (SQL Server or local database), keeps the
' credential controls enabled in step with the radio buttons, and passes forest-grid button clicks
' to ADConnectionManager. Settings are written to SQLServerDetails.xml in the Settings folder
' through CheckandCreateDatabaseSettings. SQL credentials are stored through ProfileManagment and
' copied into ADConnectionManager's shared properties, which later handlers read back. Most
' handlers act only when the tree's selected node carries the matching tag (SQL_NODE, FOREST_NODE
' or PROFILE_NODE). Most handlers also catch exceptions and log them through WriteToLog instead of
' raising them.
Imports System.IO.Path
Imports System.Data.DataRow
Imports Pelvera.Windows.Application.Controls
Imports Pelvera.Windows.Management
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmConfigurationSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only after settings are written and the form is closed. An empty field, a
    ''' failed server check or a caught exception leaves it False and keeps the form open. DenyRadio
    ''' decides whether the SQL branch or the local-database branch runs.
    ''' </summary>
    Public Function ValidateSQLSettings() As Boolean
        Dim strServer, strUserName, strPassword As String
        Dim IsNTAUTH, IsCreateNewDB As Boolean
        IsCreateNewDB = False
        IsNTAUTH = False
        Dim strValue As String = String.Empty
        ValidateSQLSettings = False
        Try
            ' The path is built before branching so that both branches write to the same
            ' SQLServerDetails.xml file.
            strValue = CurrentPath("Settings", True)
            strValue = Combine(strValue, "SQLServerDetails.xml")

            If DenyRadio.Checked = True Then
                'validate settings
                strServer = OwnerTextBox.Text.Trim()
                strUserName = PrincipalComboBox.Text.Trim
                strPassword = PrincipalTextBox.Text.Trim

                ' This flag is passed to CheckandCreateDatabaseSettings as the create-new-database
                ' argument. SetDatabaseCreationMode reads the same radio button to set
                ' ADConnectionManager.SQLDatabaseCreation.
                If ReadOnlyRadio.Checked = True Then
                    'Create new database
                    IsCreateNewDB = True
                Else
                    IsCreateNewDB = False
                End If

                ' The inputs were trimmed, so a server name made only of spaces counts as empty
                ' and shows the tip instead of being checked.
                If Not String.IsNullOrEmpty(strServer) Then
                    ' With InheritRadio checked, the user name and then the password must be
                    ' non-empty. Because they are checked in that order, a missing user name is
                    ' reported before a missing password.
                    If InheritRadio.Checked = True Then
                        'if windows authentication is not checked
                        If Not String.IsNullOrEmpty(strUserName) Then
                            If Not String.IsNullOrEmpty(strPassword) Then
                                IsNTAUTH = False
                                ' The server and database are checked with mode 1 and the typed
                                ' credentials before anything is saved. If the check returns
                                ' False, nothing is written, the function returns False and the
                                ' form stays open without a tip.
                                If ReportHelpers.CheckSQLExistence(strServer, ADConnectionManager.GetSQLDBName(), 1, strUserName, strPassword) Then
                                    Call CheckandCreateDatabaseSettings(strValue, "SQL", IsNTAUTH, strServer, strUserName, ADConnectionManager.EnumerationMode, IsCreateNewDB, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, IIf(ADConnectionManager.DisplayModules = 0, "ShowAll", "LicensedOnly"), ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)

                                    ' The password goes into the profile store, and
                                    ' ADConnectionManager then receives the password read back
                                    ' from that store rather than the textbox text.
                                    ProfileManagment.AddProfile(strUserName, strPassword)

                                    ADConnectionManager.SQLServerName = strServer
                                    ADConnectionManager.SQLServerUserName = strUserName
                                    ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(strUserName)
                                    ADConnectionManager.CurrentAuthMode = 1
                                    ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
                                    ValidateSQLSettings = True
                                    ' DialogResult is set before Close so the caller sees OK. The
                                    ' SQLDB status process is started only on this
                                    ' SQL-authentication path, with this form passed as owner.
                                    DialogResult = DialogResult.OK
                                    Close()
                                    statusupdater.StartProcess(Me, "SQLDB", Nothing)
                                End If
                            Else
                                ReportHelpers.ShowTip(ToolTipHelper, "For SQL authentication, password should not be empty.", PrincipalTextBox, "Invalid", ToolTipIcon.Warning)
                                ReportHelpers.ShowTip(ToolTipHelper, "For SQL authentication, password should not be empty.", PrincipalTextBox, "Invalid", ToolTipIcon.Warning)
                            End If
                        Else
                            ReportHelpers.ShowTip(ToolTipHelper, "Enter user name.", PrincipalComboBox, "Invalid", ToolTipIcon.Warning)
                            ReportHelpers.ShowTip(ToolTipHelper, "Enter user name.", PrincipalComboBox, "Invalid", ToolTipIcon.Warning)
                        End If
                    Else
                        'windows authentication is checked
                        IsNTAUTH = True
                        ' The Windows-authentication check uses mode 0. The user name and password
                        ' are passed to the check but are not saved, so SQLServerUserName and
                        ' SQLServerUserPassword keep their earlier values. No profile is added and
                        ' no status process is started here.
                        If ReportHelpers.CheckSQLExistence(strServer, ADConnectionManager.GetSQLDBName(), 0, strUserName, strPassword) Then
                            Call CheckandCreateDatabaseSettings(strValue, "SQL", IsNTAUTH, strServer, strUserName, ADConnectionManager.EnumerationMode, IsCreateNewDB, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, IIf(ADConnectionManager.DisplayModules = 0, "ShowAll", "LicensedOnly"), ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)
                            ADConnectionManager.SQLServerName = strServer
                            ' RefreshDatabaseOptions reads this value back: 0 restores
                            ' NoInheritRadio, and any other value restores InheritRadio and the
                            ' stored user name.
                            ADConnectionManager.CurrentAuthMode = 0
                            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer

                            ValidateSQLSettings = True
                            DialogResult = DialogResult.OK
                            Close()
                        End If
                    End If
                Else
                    ReportHelpers.ShowTip(ToolTipHelper, "Enter SQL server name.", OwnerTextBox, "Invalid", ToolTipIcon.Warning)
                End If
            Else
                ' The local-database branch reads the same controls and passes their values to the
                ' settings file, but it makes no connection check. Once the write call returns,
                ' the function always reports success.
                strServer = OwnerTextBox.Text.Trim()
                strUserName = PrincipalComboBox.Text.Trim
                strPassword = PrincipalTextBox.Text.Trim


                If ReadOnlyRadio.Checked = True Then
                    'Create new database
                    IsCreateNewDB = True
                Else
                    IsCreateNewDB = False
                End If

                ' Here the Windows-authentication flag follows NoInheritRadio directly, while the
                ' SQL branch derives it from InheritRadio being unchecked.
                If NoInheritRadio.Checked Then
                    IsNTAUTH = True
                Else
                    IsNTAUTH = False
                End If

                Call CheckandCreateDatabaseSettings(strValue, "MDB", IsNTAUTH, strServer, strUserName, ADConnectionManager.EnumerationMode, IsCreateNewDB, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, IIf(ADConnectionManager.DisplayModules = 0, "ShowAll", "LicensedOnly"), ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
                DialogResult = DialogResult.OK
                ValidateSQLSettings = True
                Close()
            End If
        Catch ex As Exception
            ' The VB Err object carries the number and description of the caught exception, so the
            ' log records the failure without rethrowing it.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateSQLSettings")
        End Try
    End Function

    ''' <summary>
    ''' Acts only while the SQL node is selected. If DenyRadio is checked, both credential fields
    ''' follow InheritRadio. Otherwise the IIf yields DenyRadio.Checked, which is False, so both
    ''' fields are disabled. For example, DenyRadio on with InheritRadio off disables them, and
    ''' DenyRadio on with InheritRadio on enables them.
    ''' </summary>
    Private Sub UpdateCredentialFieldsState(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InheritRadio.CheckedChanged
        Try
            If trvSettings.SelectedNode.Tag = SQL_NODE Then
                PrincipalComboBox.Enabled = IIf(DenyRadio.Checked, InheritRadio.Checked, DenyRadio.Checked)
                PrincipalTextBox.Enabled = IIf(DenyRadio.Checked, InheritRadio.Checked, DenyRadio.Checked)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optSqlAuth_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the XML into a DataSet and copies SQLServerName, SQLISWINDOWS and SQLUserName from
    ''' each row of the "SQLProfile Details" table whose server name is non-empty into the ByRef
    ''' arguments. When several rows match, the last row wins. A missing file or an empty DataSet
    ''' returns early and leaves the arguments unchanged. The return value stays String.Empty on
    ''' every path.
    ''' </summary>
    Function FindSQLServerDetails(ByVal strFilePath As String, ByRef strSQLServerName As String, ByRef IsWindows As Boolean, ByRef strSQLUserName As String) As String
        Dim rdrNewRowRole As DataRow
        Dim rdrRows() As DataRow
        FindSQLServerDetails = String.Empty

        Dim dsSet As New DataSet("SQLPROFILE")
        Try
            If Not IO.File.Exists(strFilePath) Then
                Exit Function
            End If

            dsSet.ReadXml(strFilePath)
            If dsSet.Tables.Count <= 0 Then
                Exit Function
            End If

            rdrRows = dsSet.Tables("SQLProfile Details").Select("[SQLServerName]<>''")
            For Each rdrNewRowRole In rdrRows
                strSQLServerName = rdrNewRowRole("SQLServerName").ToString
                ' The stored text is converted implicitly to Boolean. Text that cannot be
                ' converted throws, the error is logged, and the server name assigned just before
                ' it stays set.
                IsWindows = rdrNewRowRole("SQLISWINDOWS").ToString
                strSQLUserName = rdrNewRowRole("SQLUserName").ToString
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindSQLServerDetails")
        End Try
    End Function

    ''' <summary>
    ''' Raised by both AllowRadio and DenyRadio. It guards against a tree or selection that is not
    ''' set, then refreshes the control states for the SQL node. With DenyRadio checked, it also
    ''' restores the saved authentication choice when the stored back end is SQL Server.
    ''' </summary>
    Private Sub RefreshDatabaseOptions(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllowRadio.CheckedChanged, DenyRadio.CheckedChanged
        Try
            If Not trvSettings Is Nothing Then
                If Not trvSettings.SelectedNode Is Nothing Then
                    If trvSettings.SelectedNode.Tag = SQL_NODE Then
                        ReportHelpers.GetConfigOptions()

                        ' The server name, the authentication radios and the advanced group follow
                        ' DenyRadio. The credential fields follow InheritRadio here and are
                        ' refined by UpdateCredentialFieldsState.
                        InheritRadio.Enabled = DenyRadio.Checked
                        OwnerTextBox.Enabled = DenyRadio.Checked
                        NoInheritRadio.Enabled = DenyRadio.Checked
                        PrincipalComboBox.Enabled = InheritRadio.Checked
                        PrincipalTextBox.Enabled = InheritRadio.Checked
                        AdvancedGroupBox.Enabled = DenyRadio.Checked

                        If InheritRadio.Checked Then
                            Call UpdateCredentialFieldsState(sender, e)
                        End If
                        If AllowRadio.Checked Then
                            Exit Sub
                        Else
                            If DenyRadio.Checked = True Then
                                ' _isEditing becomes True after the first warning, and this file
                                ' never sets it back to False. The warning therefore shows only
                                ' once while the flag stays set.
                                If _isEditing = False Then
                                    MessageBox.Show("SQL Server option is not applicable to NTFS Security Manager module.", mGlob.NTFS_AUDITOR, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    _isEditing = True
                                End If

                                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                    If Not ADConnectionManager.CurrentAuthMode = 0 Then
                                        InheritRadio.Checked = True
                                        PrincipalComboBox.Text = ADConnectionManager.SQLServerUserName
                                    Else
                                        NoInheritRadio.Checked = True
                                    End If


                                    ' Setting a radio's Checked above can raise its own
                                    ' CheckedChanged event. This explicit call makes sure the
                                    ' credential fields match the restored choice in either case.
                                    Call UpdateCredentialFieldsState(sender, e)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optMDBDatabase_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the combo with the stored profile names, adds strUserNameToFind when no exact match
    ''' exists, then selects it. For example, profiles {a, b} with "c" to find give items a, b, c
    ''' and select index 2. Changing SelectedIndex can raise SelectedIndexChanged, which runs
    ''' LoadSqlPasswordForUser to fill the password.
    ''' </summary>
    Public Sub LoadUserCreatedProfiles(ByRef cboUserName As ComboBox, ByVal strUserNameToFind As String)
        Dim lstProfiles As New List(Of String)
        Dim i As Integer = 0
        i = 0
        Try

            cboUserName.Items.Clear()
            lstProfiles = ProfileManagment.GetProfiles
            cboUserName.Items.AddRange(lstProfiles.ToArray())

            If cboUserName.Items.Count > 0 Then
                i = cboUserName.FindStringExact(strUserNameToFind)
                If i = -1 Then
                    cboUserName.Items.Add(strUserNameToFind)
                End If
            Else
                cboUserName.Items.Add(strUserNameToFind)
            End If

            If cboUserName.Items.Count > 0 Then
                Dim intsqlItemIndex As Integer = 0
                intsqlItemIndex = cboUserName.FindStringExact(strUserNameToFind)
                cboUserName.SelectedIndex = intsqlItemIndex
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadUserCreatedProfiles")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the password box from the profile store when the chosen name is a stored profile, and
    ''' clears it otherwise. Empty combo text leaves the password box as it was.
    ''' </summary>
    Private Sub LoadSqlPasswordForUser(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrincipalComboBox.SelectedIndexChanged
        Try
            If Not String.IsNullOrEmpty(PrincipalComboBox.Text) Then
                If ProfileManagment.IsProfileExists(PrincipalComboBox.Text) Then
                    ' The box is cleared first so that it stays empty if reading the stored
                    ' password throws and the error is logged.
                    PrincipalTextBox.Text = String.Empty
                    PrincipalTextBox.Text = ProfileManagment.GetPasswordForProfile(PrincipalComboBox.Text)
                Else
                    PrincipalTextBox.Text = String.Empty
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboSQLUserName_SelectedIndexChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the settings file from the current control states without checking the server. The
    ''' database is "MDB" when AllowRadio is checked and "SQL" otherwise.
    ''' </summary>
    Sub UpdateDatabaseSettings()
        Dim Database, strDatabaseName, strExchangeServerPort As String
        Dim IsNTAuth As Boolean
        Database = String.Empty
        strDatabaseName = String.Empty
        strExchangeServerPort = String.Empty
        Dim strPath As String = String.Empty

        IsNTAuth = False
        Try

            If AllowRadio.Checked = True Then
                Database = "MDB"
            Else
                Database = "SQL"
            End If

            ' When InheritRadio is unchecked, IsNTAuth stays False and both strings stay empty.
            ' strDatabaseName gets the OwnerTextBox text and strExchangeServerPort gets the
            ' PrincipalComboBox text only when NoInheritRadio is unchecked. These two values fill
            ' the server and user-name positions of the write call.
            If InheritRadio.Checked = True Then

                If NoInheritRadio.Checked = True Then
                    IsNTAuth = True
                Else
                    IsNTAuth = False
                    strDatabaseName = OwnerTextBox.Text.Trim()
                    strExchangeServerPort = PrincipalComboBox.Text.Trim()
                End If
            End If


            strPath = CurrentPath("Settings", True)
            strPath = Combine(strPath, "SQLServerDetails.xml")

            ' The create flag comes from the stored SQLDatabaseCreation value through CBool, so
            ' any non-zero enum value passes True.
            Call CheckandCreateDatabaseSettings(strPath, Database, IsNTAuth, strDatabaseName, strExchangeServerPort, ADConnectionManager.EnumerationMode, CBool(ADConnectionManager.SQLDatabaseCreation), ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, IIf(ADConnectionManager.DisplayModules = 0, "ShowAll", "LicensedOnly"), ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UpdateDatabaseSettings")
        End Try
    End Sub

    ''' <summary>
    ''' The forest handlers all check for FOREST_NODE and pass PermissionsGrid to
    ''' ADConnectionManager, which updates the grid itself.
    ''' </summary>
    Private Sub CreateForestConnection(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles newforest.Click
        Try
            If trvSettings.SelectedNode.Tag = FOREST_NODE Then
                ADConnectionManager.MakeNewForestConnection(PermissionsGrid)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "newforest_Click")
        End Try
    End Sub

    Private Sub EditForestConnection(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles editForest.Click
        Try
            If trvSettings.SelectedNode.Tag = FOREST_NODE Then
                ' Edit needs at least one row and one selected row. Only the first selected row's
                ' "forestDCName" cell identifies the connection.
                If PermissionsGrid.Rows.Count > 0 AndAlso PermissionsGrid.SelectedRows.Count > 0 Then
                    Dim strForestDCName As String = PermissionsGrid.SelectedRows(0).Cells("forestDCName").Value.ToString()
                    ADConnectionManager.EditExistingForestConnection(strForestDCName, PermissionsGrid)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "editForest_Click")
        End Try
    End Sub

    Private Sub DeleteForestConnection(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteForest.Click
        Try
            If trvSettings.SelectedNode.Tag = FOREST_NODE Then
                ' Uses the same selection rule as edit: the first selected row's forestDCName
                ' names the entry to delete, and nothing happens without a selection.
                If PermissionsGrid.Rows.Count > 0 AndAlso PermissionsGrid.SelectedRows.Count > 0 Then
                    Dim strForestDCName As String = PermissionsGrid.SelectedRows(0).Cells("forestDCName").Value.ToString()
                    ADConnectionManager.DeleteForestConnectionEntry(strForestDCName, PermissionsGrid)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DeleteForest_Click")
        End Try
    End Sub

    Private Sub RefreshForestConnections(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyPermissionButton.Click
        Try
            If trvSettings.SelectedNode.Tag = FOREST_NODE Then
                ADConnectionManager.LoadExistingForestConnection(PermissionsGrid)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshConnection_Click")
        End Try
    End Sub

    Private Sub ConnectToForest(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshButton.Click
        Try
            If trvSettings.SelectedNode.Tag = FOREST_NODE Then
                ' The status step for the LDAP forest connection runs first, and the grid is then
                ' reloaded so that it shows the result.
                ADConnectionManager.ShowProcessStatus("LDAPFORESTCONNECTION", PermissionsGrid)
                ADConnectionManager.LoadExistingForestConnection(PermissionsGrid)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectForest_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other handlers here, this one has no node check and no Try block, so an exception
    ''' from either call reaches the event's caller. It fills RulesGrid, not PermissionsGrid.
    ''' </summary>
    Private Sub EnumerateForestDomains(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportButton.Click
        ADConnectionManager.EnumerateDomainsInForest()
        ADConnectionManager.LoadExistingConnection(RulesGrid)
    End Sub

    ''' <summary>
    ''' Checked gives MultipleDB and unchecked gives SingleDB. UpdateDatabaseSettings later converts
    ''' this stored value to a Boolean.
    ''' </summary>
    Private Sub SetDatabaseCreationMode(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReadOnlyRadio.CheckedChanged
        Try
            If ReadOnlyRadio.Checked = True Then
                ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.MultipleDB
            Else
                ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.SingleDB
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OptMultipleDB_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' This method has no Handles clause, so it runs only when attached with AddHandler or called
    ''' directly. Errors from ValidateEmailSettings are logged, not raised.
    ''' </summary>
    Private Sub CheckEmailSettings(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ValidateEmailSettings()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CmdCheckEmail_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Edits the selected profile. The dialog is prefilled with its name, the stored password in
    ''' both password fields, and the description from ProfileDetails.xml. On OK, an existing
    ''' profile with the returned name has its stored credential and description removed, then the
    ''' profile is added again with the new password. The Load status process runs whenever the
    ''' profile node is selected, even with nothing selected.
    ''' </summary>
    Private Sub HandleProfileAddOrEdit(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Dim frmDialog As frmNewUserProfile = Nothing
        Dim strFilePath As String = String.Empty
        Try
            If trvSettings.SelectedNode.Tag = PROFILE_NODE Then
                If lstProfiles.SelectedItems.Count > 0 Then
                    frmDialog = New frmNewUserProfile()
                    frmDialog.txtUserName.Text = lstProfiles.SelectedItems(0).Text.ToString()
                    frmDialog.txtPassword.Text = ProfileManagment.GetPasswordForProfile(lstProfiles.SelectedItems(0).Text.ToString())
                    frmDialog.txtxConfirmPassword.Text = ProfileManagment.GetPasswordForProfile(lstProfiles.SelectedItems(0).Text.ToString())
                    frmDialog.txtDescription.Text = FindDescription(lstProfiles.SelectedItems(0).Text.ToString(), Combine(CurrentPath("Settings", True), "ProfileDetails.xml"))
                    frmDialog.IsEdit = True
                    frmDialog.ShowDialog()
                    If frmDialog.DialogResult = DialogResult.OK Then
                        ' Deletion uses the name returned by the dialog, so an old entry is
                        ' removed only when that name still matches a stored profile.
                        If ProfileManagment.IsProfileExists(frmDialog.txtUserName.Text) Then
                            StoredCredential.Delete(frmDialog.txtUserName.Text, StoredCredentialType.DomainPassword)
                            RemoveProfileDetails(frmDialog.txtUserName.Text, Combine(CurrentPath("Settings", True), "ProfileDetails.xml"))
                        End If
                        If ProfileManagment.AddProfile(frmDialog.txtUserName.Text, frmDialog.txtPassword.Text) Then
                            AddItemToListView(frmDialog.txtUserName.Text.Trim(), frmDialog.txtDescription.Text.Trim())
                            strFilePath = Combine(CurrentPath("Settings", True), "ProfileDetails.xml")
                            ' The Settings folder is created if needed before the description XML
                            ' is written into it.
                            If Not IO.Directory.Exists(CurrentPath("Settings", True)) Then
                                MkDir(CurrentPath("Settings", True))
                            End If
                            CheckAndCreateProfileSettings(strFilePath, frmDialog.txtUserName.Text.Trim(), frmDialog.txtDescription.Text.Trim())
                        End If
                    End If
                End If
                statusupdater.StartProcess(Me, "Load", Nothing)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddProfile_Click")
        Finally
            ' The dialog is disposed in Finally, so it is released even when saving the profile
            ' throws.
            If frmDialog IsNot Nothing Then frmDialog.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The last-logon day input is usable only while the checkbox is checked.
    ''' </summary>
    Private Sub ToggleLbeEnabled(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IncludeLastlogonCheckBox.CheckedChanged
        If IncludeLastlogonCheckBox.Checked Then
            LastlogonDaysInput.Enabled = True
        Else
            LastlogonDaysInput.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Searches depth-first, recursing into children before testing each node. It returns right
    ''' after the first removal at a level, so iteration does not continue over the changed
    ''' collection and at most one match per level is removed.
    ''' </summary>
    Private Sub RemoveNodeByTag(ByVal trvList As TreeNodeCollection, ByVal strTag As String)
        For Each trvLoop As TreeNode In trvList
            If trvLoop.Nodes.Count > 0 Then
                Call RemoveNodeByTag(trvLoop.Nodes, strTag)
            End If
            If trvLoop.Tag = strTag Then
                trvSettings.Nodes.Remove(trvLoop)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs three evaluation checks in turn. The globals read just after each CheckEval call decide
    ''' whether to remove MDB_NODE, SQL_NODE or the "ntfscanode" node, so the order of each call and
    ''' its test matters.
    ''' </summary>
    Sub EnableDatabaseOptions()
        mGlob.CheckEval(False, "NTFS Security Manager", "3.1.0")
        If gblnEvalExpired Or IsNothing(Trim(gstrLicenseType)) Then
            Call RemoveNodeByTag(trvSettings.Nodes, MDB_NODE)
        End If
        mGlob.CheckEval(False, "NTFS Security Auditor", "4.1.0")
        If gblnEvalExpired Or IsNothing(Trim(gstrLicenseType)) Then
            Call RemoveNodeByTag(trvSettings.Nodes, SQL_NODE)
        End If
        mGlob.CheckEval(False, "NTFS Change Auditor", "2.0.0")
        If gblnEvalExpired Or IsNothing(Trim(gstrLicenseType)) Then
            Call RemoveNodeByTag(trvSettings.Nodes, "ntfscanode")
        End If
    End Sub

    ''' <summary>
    ''' Saves the startup-wizard visibility setting each time the checkbox state changes.
    ''' </summary>
    Private Sub ToggleStartupTip(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartupWizardCheckBox.CheckStateChanged
        Try
            ReportHelpers.SetStartupWizardVisibleSetting(StartupWizardCheckBox.Checked)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkShowTip_CheckStateChanged")
        End Try
    End Sub
End Class
End Namespace
