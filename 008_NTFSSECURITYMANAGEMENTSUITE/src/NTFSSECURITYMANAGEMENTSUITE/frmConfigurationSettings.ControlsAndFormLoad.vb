' Drives a settings dialog that loads stored configuration into its controls when it opens,
' switches the visible page as tree nodes are selected, and writes the choices back when saved.
' FormLoad copies values from ADConnectionManager into radios and check boxes. It also records the
' database type and creation mode seen at open in _connections and _databaseCreator. OkButtonClick
' later compares the saved values against those two fields to decide whether to restart the alert
' notifier's service. Saving pushes control state into ADConnectionManager first and then persists
' it to XML files under the Settings folder. SettingsAfterSelect and SetPanelDescription map node
' tags to panels and caption text.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmConfigurationSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so that handlers in this partial class can bind to these controls
    ''' through Handles clauses.
    ''' </summary>
    Friend WithEvents IncludeLastlogonCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents LastlogonDaysInput As System.Windows.Forms.NumericUpDown
    Friend WithEvents StartupWizardCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MdbSettingsPanel As System.Windows.Forms.Panel
    Friend WithEvents ModuleDisplayRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ModulesPanel As System.Windows.Forms.Panel
    Friend WithEvents ShowAllModulesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents LicensedOnlyModulesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ProfileActionButton As System.Windows.Forms.Button
    Friend WithEvents WorkstationsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ServersCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DomainControllersCheckBox As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Key of a child of the root tree node that FormLoad selects at open, and selects again after
    ''' the SQL page pass; Nothing or empty leaves the root node selected.
    ''' </summary>
    Public Property ToSelectNodeTag() As String
        Get
            Return _pendingSelection
        End Get
        Set(ByVal value As String)
            _pendingSelection = value
        End Set
    End Property

    ''' <summary>
    ''' Passes straight through to _scratchText with no other logic on get or set.
    ''' </summary>
    Public Property EventId() As String
        Get
            Return _scratchText
        End Get
        Set(ByVal value As String)
            _scratchText = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _loadingSettings directly; nothing else happens on get or set.
    ''' </summary>
    Public Property ShowWizard() As Boolean
        Get
            Return _loadingSettings
        End Get
        Set(ByVal value As Boolean)
            _loadingSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Saves in a fixed order: controls into ADConnectionManager, the connection grid to XML,
    ''' database choice and profile copies, then the enumeration, wizard, display and e-mail
    ''' settings. Last comes change notification. Any exception is logged and the form stays open.
    ''' </summary>
    Private Sub OkButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Dim blnSQL As Boolean, blnChanged As Boolean
        Try
            ' Mode 0 stores only the mode itself; the last-logon and computer-type flags are
            ' copied only in mode 1, so saving in mode 0 keeps their previous values.
            If EnableOptionRadio.Checked Then
                ADConnectionManager.EnumerationMode = 0
            ElseIf DisableOptionRadio.Checked Then
                ADConnectionManager.EnumerationMode = 1
                ' Convert.ToInt32 on the Decimal value rounds any fraction to the nearest whole
                ' day count.
                ADConnectionManager.LastlogonFilterDate = Convert.ToInt32(LastlogonDaysInput.Value)
                If IncludeLastlogonCheckBox.Checked Then
                    ADConnectionManager.IncludeLastlogonFilterDate = True
                Else
                    ADConnectionManager.IncludeLastlogonFilterDate = False
                End If
                If DomainControllersCheckBox.Checked Then
                    ADConnectionManager.IsADDomainControllers = True
                Else
                    ADConnectionManager.IsADDomainControllers = False
                End If
                If ServersCheckBox.Checked Then
                    ADConnectionManager.IsADServers = True
                Else
                    ADConnectionManager.IsADServers = False
                End If
                If WorkstationsCheckBox.Checked Then
                    ADConnectionManager.IsADWorkstations = True
                Else
                    ADConnectionManager.IsADWorkstations = False
                End If
            End If
            ' 0 means show all modules and 1 means licensed only, matching the
            ' "ShowAll"/"LicensedOnly" strings that SetDisplaySettings writes.
            If ShowAllModulesRadio.Checked Then
                ADConnectionManager.DisplayModules = 0
            Else
                ADConnectionManager.DisplayModules = 1
            End If
            ' The connection details are written before SQL validation runs, so this file is
            ' updated even when validation fails and the save stops.
            NtfsSecurityReports.StartupModule.WriteExistingConnection(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "ConnectionDetails.xml"))
            ' A failed validation exits without closing. The enumeration, wizard, display and
            ' e-mail settings after this block are then not saved.
            If ValidateSQLSettings() Then
                blnSQL = False
                SetDataBaseOptions()
                ' SetDataBaseOptions assigns the backend only when the SQL page is selected;
                ' repeating the assignment here sets it whichever page is showing.
                If AllowRadio.Checked Then
                    ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
                ElseIf DenyRadio.Checked Then
                    ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
                End If
                ' Preliminary SQL databases are created only while _isInitialized is False, and
                ' only when SQL is the chosen backend.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer AndAlso Not _isInitialized Then
                    CreatePreliminarySQLDatabases()
                End If
                ' Saved share, user and computer profile data is copied in this fixed order on
                ' every successful save, whatever backend was chosen.
                CopyShareSavedProfileDetails()
                CopyUserSavedProfileDetails()
                CopyUserSavedProfiles()
                CopyComputerSavedProfileDetails()
                CopyComputerSavedProfiles()
            Else
                Exit Sub
            End If
            NtfsSecurityReports.ReportHelpers.SetEnumerationSetting()
            NtfsSecurityReports.ReportHelpers.SetStartupWizardVisibleSetting(StartupWizardCheckBox.Checked)
            SetDisplaySettings()
            ValidateEmailSettings()
            ' When _nodeKeys holds entries, change detection runs and neither restart branch is
            ' tried, even if the backend changed. Otherwise the service restarts if the backend
            ' type differs from the one loaded. Example: opened with MS Access, saved with SQL
            ' Server, so the first restart branch runs.
            If _nodeKeys IsNot Nothing AndAlso _nodeKeys.Count > 0 Then
                mGlob.CheckEval(False, "NTFS Change Auditor", "2.0.0")
                ' Change detection runs only when the evaluation check reports no expiry and the
                ' license-type test passes.
                If Not (mGlob.gblnEvalExpired Or IsNothing(Trim(mGlob.gstrLicenseType))) Then
                    _profileRecords = New NtfsSecurityReports.AlertSettingsNotifier(NtfsSecurityReports.AppConstants.SettingsSection.DomainSettings)
                    If _profileRecords IsNot Nothing Then
                        _profileRecords.CheckForChanges(_nodeKeys, blnChanged)
                    End If
                End If
            ElseIf CInt(_connections) <> ADConnectionManager.BackEndDatabase Then
                _forestRecords = New NtfsSecurityReports.AlertSettingsNotifier(NtfsSecurityReports.AppConstants.SettingsSection.DatabaseSettings)
                If _forestRecords IsNot Nothing Then
                    _forestRecords.RestartService()
                End If
            ElseIf CInt(_connections) = ADConnectionManager.BackEndDatabase AndAlso _connections = NtfsSecurityReports.ReportHelpers.DatabaseType.SQL AndAlso _databaseCreator <> ADConnectionManager.SQLDatabaseCreation Then
                _forestRecords = New NtfsSecurityReports.AlertSettingsNotifier(NtfsSecurityReports.AppConstants.SettingsSection.DatabaseSettings)
                If _forestRecords IsNot Nothing Then
                    _forestRecords.RestartService()
                End If
            End If
            ' Reached only when every earlier step completes without an exception.
            Close()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OK_Button_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the whole settings record to SQLServerDetails.xml from ADConnectionManager, so
    ''' callers must store control values there first. Backend MS Access becomes "MDB" and anything
    ''' else "SQL". Auth mode 0 becomes True and any other value False. DisplayModules 0 becomes
    ''' "ShowAll" and any other value "LicensedOnly". The last argument is always False.
    ''' </summary>
    Public Sub SetDisplaySettings()
        Try
            mGlob.CheckandCreateDatabaseSettings(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, "MDB", "SQL")), CBool(IIf(ADConnectionManager.CurrentAuthMode = 0, True, False)), ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, ADConnectionManager.EnumerationMode, CBool(ADConnectionManager.SQLDatabaseCreation), ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, CStr(IIf(ADConnectionManager.DisplayModules = 0, "ShowAll", "LicensedOnly")), ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetDisplaySettings")
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing without the tree. Control enabling and the backend assignment happen only while
    ''' the SQL page is selected, but the "MDB"/"SQL" option is written whenever the tree exists.
    ''' </summary>
    Public Sub SetDataBaseOptions()
        Try
            If trvSettings IsNot Nothing Then
                If trvSettings.SelectedNode IsNot Nothing AndAlso trvSettings.SelectedNode.Tag = SQL_NODE Then
                    ' The SQL credential and server fields are usable only while DenyRadio, the
                    ' SQL Server choice, is checked.
                    InheritRadio.Enabled = DenyRadio.Checked
                    OwnerTextBox.Enabled = DenyRadio.Checked
                    NoInheritRadio.Enabled = DenyRadio.Checked
                    PrincipalComboBox.Enabled = DenyRadio.Checked
                    PrincipalTextBox.Enabled = DenyRadio.Checked
                    ' Refreshes the credential fields when InheritRadio is already checked, before
                    ' the backend branch below may check a radio again.
                    If InheritRadio.Checked Then
                        UpdateCredentialFieldsState(New Object(), New EventArgs())
                    End If
                    If AllowRadio.Checked Then
                        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
                    ElseIf DenyRadio.Checked Then
                        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                            ' A nonzero auth mode selects InheritRadio and fills in the stored
                            ' user name; mode 0 selects NoInheritRadio.
                            If ADConnectionManager.CurrentAuthMode <> 0 Then
                                InheritRadio.Checked = True
                                PrincipalComboBox.Text = ADConnectionManager.SQLServerUserName
                            Else
                                NoInheritRadio.Checked = True
                            End If
                            UpdateCredentialFieldsState(New Object(), New EventArgs())
                        End If
                    End If
                End If
                ' The choice depends only on AllowRadio: checked gives "MDB", and anything else,
                ' including neither radio checked, gives "SQL".
                Dim strOption As String = String.Empty
                If AllowRadio.Checked Then
                    strOption = "MDB"
                Else
                    strOption = "SQL"
                End If
                NtfsSecurityReports.ReportHelpers.SetConfigOptions(strOption)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetDataBaseOptions")
        End Try
    End Sub

    ''' <summary>
    ''' Setting Cancel before closing makes the caller's ShowDialog return Cancel, and no settings
    ''' are written on this path.
    ''' </summary>
    Private Sub CancelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Close()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Cancel_Button_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Runs each time the form is activated, for example after returning from another window, so
    ''' the edit buttons match the current grid rows.
    ''' </summary>
    Private Sub ConnectionsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        InvalidateEditItems()
    End Sub

    Private Sub IgnoreEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.CausesValidationChanged
    End Sub

    ''' <summary>
    ''' Runs on every close, including Cancel, so the startup-wizard check box is persisted even
    ''' when other changes are discarded.
    ''' </summary>
    Private Sub SaveStartupWizardOnClose(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        NtfsSecurityReports.ReportHelpers.SetStartupWizardVisibleSetting(StartupWizardCheckBox.Checked)
        Close()
    End Sub

    ''' <summary>
    ''' Fills the form from stored settings; any exception is logged, the remaining steps are
    ''' skipped, and the service controller is still disposed.
    ''' </summary>
    Private Sub FormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strProfilePath As String = String.Empty
        Dim strProfileName As String
        strProfileName = String.Empty
        Dim strWizard As String = String.Empty
        Dim objService As System.ServiceProcess.ServiceController = Nothing
        Try
            ' These two snapshots are what OkButtonClick compares against to decide whether the
            ' notifier service must restart.
            _connections = CType(ADConnectionManager.BackEndDatabase, NtfsSecurityReports.ReportHelpers.DatabaseType)
            _databaseCreator = ADConnectionManager.SQLDatabaseCreation
            trvSettings.ExpandAll()
            ' An empty tag selects the root node. Otherwise the root's child with that key is
            ' selected, and an unmatched key sets the selection to Nothing.
            If String.IsNullOrEmpty(ToSelectNodeTag) Then
                trvSettings.SelectedNode = trvSettings.Nodes(0)
            Else
                trvSettings.SelectedNode = trvSettings.Nodes(0).Nodes(ToSelectNodeTag)
            End If
            ' The check box changes only when the setting is found; "Y" checks it and any other
            ' value clears it.
            If NtfsSecurityReports.ReportHelpers.GetStartupWizardSetting(strWizard, "") Then
                If CBool(IIf(strWizard = "Y", True, False)) Then
                    StartupWizardCheckBox.Checked = True
                Else
                    StartupWizardCheckBox.Checked = False
                End If
            End If
            NtfsSecurityReports.ReportHelpers.GetPreviousSettings(strProfilePath, strProfileName)
            ProfilePathTextBox.Text = strProfilePath
            ProfileNameTextBox.Text = strProfileName
            statusupdater.StartProcess(Me, "Load", Nothing)
            ' Fills RulesGrid from the stored connections before InvalidateEditItems checks its
            ' row count.
            ADConnectionManager.LoadExistingConnection(RulesGrid)
            InvalidateEditItems()
            NtfsSecurityReports.ReportHelpers.InitializeEnumSettings()
            NtfsSecurityReports.ReportHelpers.GetConfigOptions()
            ' The profile list is loaded here for every backend and loaded again below when SQL
            ' uses auth mode 1.
            Me.LoadUserCreatedProfiles(PrincipalComboBox, ADConnectionManager.SQLServerUserName)
            OwnerTextBox.Text = ADConnectionManager.SQLServerName
            ' Sets the auth radios for all backends. The SQL block below sets them again only for
            ' modes 0 and 1, so other modes keep this InheritRadio choice.
            If ADConnectionManager.CurrentAuthMode <> 0 Then
                InheritRadio.Checked = True
                PrincipalComboBox.Text = ADConnectionManager.SQLServerUserName
            Else
                NoInheritRadio.Checked = True
            End If
            ' MultipleDB maps to ReadOnlyRadio; any other creation mode maps to FullControlRadio.
            If ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.MultipleDB Then
                ReadOnlyRadio.Checked = True
            Else
                FullControlRadio.Checked = True
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                DenyRadio.Checked = True
                If ADConnectionManager.CurrentAuthMode = 0 Then
                    NoInheritRadio.Checked = True
                ElseIf ADConnectionManager.CurrentAuthMode = 1 Then
                    InheritRadio.Checked = True
                    Me.LoadUserCreatedProfiles(PrincipalComboBox, ADConnectionManager.SQLServerUserName)
                End If
            Else
                AllowRadio.Checked = True
            End If
            ' Mode 0 clears and disables the last-logon and computer-type controls; mode 1 enables
            ' them and loads the stored flags. Any other mode changes neither set.
            If ADConnectionManager.EnumerationMode = 0 Then
                EnableOptionRadio.Checked = True
                IncludeLastlogonCheckBox.Checked = False
                IncludeLastlogonCheckBox.Enabled = False
                StatusLabel.Enabled = False
                LastlogonDaysInput.Enabled = False
                DomainControllersCheckBox.Enabled = False
                ServersCheckBox.Enabled = False
                WorkstationsCheckBox.Enabled = False
            ElseIf ADConnectionManager.EnumerationMode = 1 Then
                DisableOptionRadio.Checked = True
                IncludeLastlogonCheckBox.Enabled = True
                StatusLabel.Enabled = True
                LastlogonDaysInput.Enabled = True
                DomainControllersCheckBox.Enabled = True
                ServersCheckBox.Enabled = True
                WorkstationsCheckBox.Enabled = True
                DomainControllersCheckBox.Checked = ADConnectionManager.IsADDomainControllers
                ServersCheckBox.Checked = ADConnectionManager.IsADServers
                WorkstationsCheckBox.Checked = ADConnectionManager.IsADWorkstations
            End If
            ' This runs after the storage and auth radios are set, so the SQL node's AfterSelect
            ' handler sees the loaded choice. A page requested through ToSelectNodeTag is
            ' selected again afterwards.
            trvSettings.SelectedNode = trvSettings.Nodes(0).Nodes(SQL_NODE)
            If Not String.IsNullOrEmpty(ToSelectNodeTag) Then
                trvSettings.SelectedNode = trvSettings.Nodes(0).Nodes(ToSelectNodeTag)
            End If
            ' Mirrors the save mapping: 0 selects show all, and any other value selects licensed
            ' only.
            If ADConnectionManager.DisplayModules = 0 Then
                ShowAllModulesRadio.Checked = True
            Else
                LicensedOnlyModulesRadio.Checked = True
            End If
            ' A stopped or stopping Browser service is only logged and does not block loading. If
            ' the status query throws, the Catch runs, and the default computer type below is not
            ' applied.
            objService = New System.ServiceProcess.ServiceController("Browser")
            If objService.Status.Equals(System.ServiceProcess.ServiceControllerStatus.Stopped) Or objService.Status.Equals(System.ServiceProcess.ServiceControllerStatus.StopPending) Then
                mGlob.WriteToLog(Err.Number, "Computer Browser Service is not Running.", MODULE_NAME, "frmConfigurationSettings_Load")
            End If
            objService.Refresh()
            ' Ensures at least one computer type is chosen. Example: all three boxes cleared, so
            ' Servers is checked.
            If Not DomainControllersCheckBox.Checked And Not ServersCheckBox.Checked And Not WorkstationsCheckBox.Checked Then
                ServersCheckBox.Checked = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmConfigurationSettings_Load")
        Finally
            If objService IsNot Nothing Then
                objService.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Edit, delete and AddRuleButton are enabled only when RulesGrid has at least one row; an
    ''' empty grid disables all three.
    ''' </summary>
    Public Sub InvalidateEditItems()
        Try
            If RulesGrid.Rows.Count > 0 Then
                editconnection.Enabled = True
                deleteconnection.Enabled = True
                AddRuleButton.Enabled = True
            Else
                editconnection.Enabled = False
                deleteconnection.Enabled = False
                AddRuleButton.Enabled = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditItems")
        End Try
    End Sub

    ''' <summary>
    ''' Each known tag brings one panel to the front and sets its captions; a tag matching none of
    ''' the cases leaves the display unchanged. The two overview nodes pass False to
    ''' MakeButtonChanges and all others pass True.
    ''' </summary>
    Private Sub SettingsAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvSettings.AfterSelect
        Try
            ' The tooltip helper is turned off on every selection, before the page switch.
            ToolTipHelper.Active = False
            If e.Node.Tag = APP_NODE Then
                OptionsPanel.BringToFront()
                RuleLabel.Text = "Select a setting from the list of settings to configure."
                DescriptionLabel.Text = "Welcome to Pelvera NTFS Security Management Suite configuration settings"
                TitleLabel.Text = "Select a setting from the list of settings to configure."
                MakeButtonChanges(False)
            ElseIf e.Node.Tag = "configDB" Then
                OptionsPanel.BringToFront()
                RuleLabel.Text = "Select a setting from the list of settings to configure Database."
                DescriptionLabel.Text = "Welcome to Pelvera NTFS Security Management Suite configuration settings"
                TitleLabel.Text = "Select a setting from the list of settings to configure Database."
                MakeButtonChanges(False)
            ElseIf e.Node.Tag = EMAIL_NODE Then
                ProfileDetailPanel.BringToFront()
                DescriptionLabel.Text = "E-mail Settings"
                TitleLabel.Text = "Specify the SMTP Server name and Sender (From) e-mail address to send the generated reports through e-mail."
                MakeButtonChanges(True)
            ElseIf e.Node.Tag = PROFILE_NODE Then
                TreePanel.BringToFront()
                DescriptionLabel.Text = "User Connection Profiles"
                TitleLabel.Text = "Pelvera NTFS Security Management Suite can store user credential information as user profiles for Directory Servers using Windows Stored User Name and Passwords applet. To add a user profile, click Add. To delete a user profile, click Remove."
                ' The profile page reloads through statusupdater each time it is selected, not
                ' only at form load.
                statusupdater.StartProcess(Me, "Load", Nothing)
                MakeButtonChanges(True)
            ElseIf e.Node.Tag = ENUMERATION_NODE Then
                EncryptionPanel.BringToFront()
                DescriptionLabel.Text = "Computer Enumeration"
                TitleLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
                MakeButtonChanges(True)
            ElseIf e.Node.Tag = CONNECTION_NODE Then
                SettingsPanel.BringToFront()
                DescriptionLabel.Text = "Domain/Server Credentials"
                TitleLabel.Text = "This setting manages the credentials for domain and standalone servers. This credential will be used to view the network shares and retrieve the Active Directory information like user status, group members and membership. The application, by default, uses the currently logged on user context to perform this operation. Click 'Add' button option to add a domain or standalone server by entering a domain or local user credential. Click 'Add domains from forest' option to enumerate domains from a different forest and then supply necessary credential for the selected domain."
                MakeButtonChanges(True)
            ElseIf e.Node.Tag = SQL_NODE Then
                RulePanel.BringToFront()
                ' With the MS Access choice checked, RefreshDatabaseOptions runs with AllowRadio
                ' as sender, so the SQL-only fields match that choice whenever the page is shown.
                If AllowRadio.Checked Then
                    RefreshDatabaseOptions(AllowRadio, New EventArgs())
                End If
                DescriptionLabel.Text = "Database Settings"
                TitleLabel.Text = "Select an option for storing the application data either in MS Access or SQL server. If you choose SQL server, enter a SQL server running SQL Server 2005 / 2008 / 2012 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges to connect, create and delete database in the specified SQL server."
                MakeButtonChanges(True)
            ElseIf e.Node.Tag = MDB_NODE Then
                MdbSettingsPanel.BringToFront()
                DescriptionLabel.Text = "Database Settings (NTFS Security Manager)"
                TitleLabel.Text = "NTFS Security Manager Module stores its data in MS Access Only."
                MakeButtonChanges(True)
            ElseIf e.Node.Tag = FOREST_NODE Then
                GroupPanel.BringToFront()
                ' The forest page shows GroupPanel only in enumeration mode 1; any other mode
                ' shows OptionsPanel with a note that the option applies to Active Directory
                ' enumeration.
                If ADConnectionManager.EnumerationMode = 1 Then
                    GroupPanel.BringToFront()
                Else
                    OptionsPanel.BringToFront()
                    RuleLabel.Text = "This option is applicable for enumerating domains in a forest using Active Directory Service Interfaces."
                End If
                DescriptionLabel.Text = "Domain Enumeration Manager"
                TitleLabel.Text = "Use the Enumeration Manager to manage forest through the application. Click Add to add a new forest. Select a forest in the List to Edit/Delete and Connect to the forest."
                MakeButtonChanges(True)
            ElseIf e.Node.Tag = "Modules" Then
                ModulesPanel.BringToFront()
                DescriptionLabel.Text = "Module Listing"
                TitleLabel.Text = "Select an option to show/hide the unlicensed modules in the Pelvera NTFS Security Management Suite, after they reach the license period limit."
                MakeButtonChanges(True)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "trvSettings_AfterSelect")
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same panel and caption mapping as SettingsAfterSelect for four tags only,
    ''' without calling MakeButtonChanges or setting RuleLabel; other tags have no effect.
    ''' </summary>
    Public Sub SetPanelDescription(ByVal strTag As String)
        Try
            If strTag = APP_NODE Then
                OptionsPanel.BringToFront()
                DescriptionLabel.Text = "Welcome to Pelvera NTFS Security Management Suite configuration settings"
                TitleLabel.Text = "Select a setting from the list of settings to configure."
            ElseIf strTag = EMAIL_NODE Then
                ProfileDetailPanel.BringToFront()
                DescriptionLabel.Text = "E-mail Settings"
                TitleLabel.Text = "Specify the SMTP Server name and Sender (From) e-mail address to send the generated reports through e-mail."
            ElseIf strTag = PROFILE_NODE Then
                TreePanel.BringToFront()
                DescriptionLabel.Text = "User Connection Profiles"
                TitleLabel.Text = "Pelvera NTFS Security Management Suite can store user credential information as user profiles for Directory Servers using Windows Stored User Name and Passwords applet. To add a user profile, click Add. To delete a user profile, click Remove."
            ElseIf strTag = ENUMERATION_NODE Then
                EncryptionPanel.BringToFront()
                DescriptionLabel.Text = "Computer Enumeration"
                TitleLabel.Text = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SetPanelDescription")
        End Try
    End Sub

End Class
End Namespace
