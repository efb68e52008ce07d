' Validates the email settings entered on this configuration form, and manages the user profiles
' and connection entries it shows. Adding a profile stores its credential through
' ProfileManagment, then appends a row with its name and description to ProfileDetails.xml in the
' Settings folder. Removing one deletes its generic stored credential and every matching XML row.
' After each add or remove, a "Load" process is started on statusupdater, and the ProcessStart
' handler then rebuilds the list through LoadExistingProfiles; an "SQLDB" process runs
' InitializeSQLDB instead. Most handlers catch every exception and only pass Err.Number and
' Err.Description to mGlob.WriteToLog.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSAuditorManager
Imports Pelvera.Windows.Management
Imports Pelvera.Windows.Application.UI

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmConfigurationSettings
    Inherits System.Windows.Forms.Form

#Region "Email Settings"


    Public Function IsValidMailAddress(ByVal EmailAddress As String) As Boolean
        Const ProcedureName As String = "IsValidMailAddress"

        Dim ValidMailAddress As Boolean
        Dim strVal() As String = {}
        Try
            If Not String.IsNullOrEmpty(EmailAddress) Then
                EmailAddress = EmailAddress.Trim()

                If Not EmailAddress.Contains("@") Then
                    Exit Try
                End If
                If EmailAddress.StartsWith(".") Then
                    Exit Try
                End If
                If EmailAddress.EndsWith(".") Then
                    Exit Try
                End If
                If EmailAddress.Contains("..") Then
                    Exit Try
                End If
                If EmailAddress.StartsWith("@") Then
                    Exit Try
                End If
                If EmailAddress.EndsWith("@") Then
                    Exit Try
                End If

                ' An address with two "@" splits into three parts and is rejected by the
                ' upper-bound check. For example, "a@@b.c" gives "a", "" and "b.c". With exactly
                ' one "@" that is neither first nor last, both parts are non-empty, so strVal(1)
                ' exists here.
                strVal = EmailAddress.Split("@"c)
                If strVal.GetUpperBound(0) > 1 Then
                    Exit Try
                End If
                If Not strVal(1).Contains(".") Then
                    Exit Try
                End If
                If strVal(1).StartsWith("-") Then 'cannot start with hyphen(-)
                    Exit Try
                End If
                If strVal(0).EndsWith(".") Then 'cannot end with full stop
                    Exit Try
                End If

                ValidMailAddress = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, ProcedureName)
            ValidMailAddress = False
        Finally
            ' Assigning to the function name in Finally makes the last value of ValidMailAddress
            ' the result on every path, including Exit Try and the Catch.
            IsValidMailAddress = ValidMailAddress
        End Try
    End Function

#End Region

#Region "Handle Profile Operation"

#Region "Form Level Variables"
#End Region

#Region "Add Profile"
    ''' <summary>
    ''' Acts only when the selected tree node is tagged as the profile node. If no node is selected,
    ''' reading SelectedNode.Tag throws, and the exception is only logged. The list view row and the
    ''' XML details are written only after ProfileManagment.AddProfile reports success, so a failed
    ''' credential store leaves both untouched.
    ''' </summary>
    Private Sub AddProfileClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProfileSaveButton.Click
        Const ProcedureName As String = "AddProfile_Click"
        Dim blnStatus As Boolean

        Dim strFilePath As String = String.Empty
        Try

            If Me.trvSettings.SelectedNode.Tag = PROFILE_NODE Then
                Dim frmUserProfile As New frmNewUserProfile
                frmUserProfile.ShowDialog()
                If frmUserProfile.DialogResult = DialogResult.OK Then
                    ' The user name and password go to the credential store as typed, while the
                    ' list view and the XML below receive the trimmed name and description.
                    blnStatus = ProfileManagment.AddProfile(frmUserProfile.txtUserName.Text, frmUserProfile.txtPassword.Text)

                    If blnStatus Then
                        'Add profile details
                        AddItemToListView(frmUserProfile.txtUserName.Text.Trim(), frmUserProfile.txtDescription.Text.Trim())
                        strFilePath = Path.Combine(mGlob.CurrentPath("Settings", True), "ProfileDetails.xml")
                        ' The Settings folder must exist before CheckAndCreateProfileSettings
                        ' writes ProfileDetails.xml into it.
                        If Directory.Exists(mGlob.CurrentPath("Settings", True)) = False Then
                            MkDir(mGlob.CurrentPath("Settings", True))
                        End If
                        CheckAndCreateProfileSettings(strFilePath, frmUserProfile.txtUserName.Text.Trim(), frmUserProfile.txtDescription.Text.Trim())

                    End If
                End If

                ' The reload runs whether the dialog returned OK or not, so the list is rebuilt
                ' from the profiles ProfileManagment returns.
                statusupdater.StartProcess(Me, "Load", Nothing)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, ProcedureName)
        End Try

    End Sub
#End Region

#Region "Remove Profile"
    ''' <summary>
    ''' Only the first selected list item is processed, even when several are selected. Its
    ''' credential is deleted first, then its XML rows, then its list row, and the list is reloaded
    ''' afterwards.
    ''' </summary>
    Private Sub RemoveProfileClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveProfile.Click
        Const ProcedureName As String = "RemoveProfile_Click"

        Try

            If Me.trvSettings.SelectedNode.Tag = PROFILE_NODE Then
                If lstProfiles.SelectedItems.Count > 0 Then
                    If MessageBox.Show("Are you sure you want to remove the selected user profile(s)?", "Remove Profile", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                        ' The item's text, which is the profile name, is the target name of the
                        ' generic stored credential.
                        StoredCredential.Delete(lstProfiles.SelectedItems.Item(0).Text.ToString(), StoredCredentialType.Generic)

                        RemoveProfileDetails(lstProfiles.SelectedItems.Item(0).Text.ToString(), Path.Combine(mGlob.CurrentPath("Settings", True), "ProfileDetails.xml"))
                        lstProfiles.SelectedItems.Item(0).Remove()

                    End If
                End If
                statusupdater.StartProcess(Me, "Load", Nothing)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, ProcedureName)
        End Try
    End Sub
#End Region

#Region "Load Existing Profiles"
    ''' <summary>
    ''' Clears the list and rebuilds it from ProfileManagment.GetProfiles, so the credential store
    ''' decides which profiles appear. ProfileDetails.xml only supplies descriptions, and a profile
    ''' with no XML row shows an empty one. FindDescription rereads the XML file once for each
    ''' profile.
    ''' </summary>
    Public Sub LoadExistingProfiles()
        Const ProcedureName As String = "LoadExistingProfiles"
        Dim strfiles As List(Of String) = New List(Of String)
        Dim intItemAdded As Integer = 0
        Dim intIndex As Integer = 0
        Dim strDescription As String


        Try


            lstProfiles.Items.Clear()
            strfiles = ProfileManagment.GetProfiles()
            intIndex = strfiles.Count
            statusupdater.OnProcessStatusUpdate("Loading profile.....")

            For Each strUserProfile As String In strfiles
                intItemAdded = intItemAdded + 1


                strDescription = String.Empty

                ' The path is built the same way as in AddProfileClick and RemoveProfileClick, so
                ' all three use the same file.
                strDescription = FindDescription(strUserProfile, Path.Combine(mGlob.CurrentPath("Settings", True), "ProfileDetails.xml"))

                'Add the item to the listview
                AddItemToListView(strUserProfile, strDescription)
                statusupdater.OnProcessStatusUpdate("Loading profile:" & Space(1) & strUserProfile)
            Next


            ' The Remove button is enabled and the first row selected only when at least one
            ' profile was added; an empty list disables removal.
            If lstProfiles.Items.Count > 0 Then
                Me.RemoveProfile.Enabled = True
                lstProfiles.Items.Item(0).Selected = True
            Else
                Me.RemoveProfile.Enabled = False

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, ProcedureName)
        End Try
    End Sub
#End Region


#Region "CreateDatabaseIfNotExist"
    ''' <summary>
    ''' Has no Try block, so an exception from a table check reaches the ProcessStart handler and
    ''' its caller. For SQL Server, the database and temp database names in mGlob are set before any
    ''' table check runs. Tables are checked through a new DataHandler and then through the reports
    ''' module's shared GObj_DataHandler. For MS Access, GStr_Path is set to the application path
    ''' before three tables are checked. Any other backend value only gets the status messages.
    ''' </summary>
    Public Sub InitializeSQLDB()

        statusupdater.OnProcessStatusUpdate("Creating databases.....")
        Dim auditorDB = New DataHandler()
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            mGlob.DBNameforSQL = mGlob.GetDBNameForSQL(ADConnectionManager.SQLDatabaseCreation)
            mGlob.TempDBNameforSQL = mGlob.GetTempDBNameForSQL(ADConnectionManager.SQLDatabaseCreation)
            auditorDB.CheckSQLDBTables("DomainList")
            auditorDB.CheckSQLDBTables("DomainList")
            auditorDB.CheckSQLDBTables("Filter")
            auditorDB.CheckSQLDBTables("TempScheduleInfo")
            auditorDB.CheckSQLDBTables("EvalSettings")
            NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("SavedShareProfile")
            NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("SavedUserProfile")
            NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("SavedProfiles")

            statusupdater.OnProcessStatusUpdate("Finishing database creation.....")

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            auditorDB.GStr_Path = mGlob.CurrentPath("", True)
            auditorDB.CheckDb("DomainList")
            auditorDB.CheckDb("Filter")
            auditorDB.CheckDb("TempScheduleInfo")

        End If

        statusupdater.OnProcessStatusUpdate("Checking evaluation status.....")


    End Sub

#End Region

#Region "Add Item To ListView"
    ''' <summary>
    ''' The profile name serves as both the item key and its text, with image key "user", and the
    ''' description becomes its one sub-item. Because ContainsKey is checked first, adding a name
    ''' already in the list leaves the existing row and its description unchanged.
    ''' </summary>
    Private Sub AddItemToListView(ByVal strText As String, ByVal strDescription As String)
        Const ProcedureName As String = "AddItemToListView"
        Dim lstItem As New ListViewItem
        Dim lstSubItem As ListViewItem.ListViewSubItem

        Try
            ' A null or empty name leaves the item text unset rather than assigning it.
            If Not String.IsNullOrEmpty(strText) Then
                lstItem.Text = strText
            End If
            If lstProfiles.Items.ContainsKey(lstItem.Text) = False Then

                lstSubItem = lstProfiles.Items.Add(lstItem.Text, lstItem.Text, "user").SubItems.Add(strDescription)

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, ProcedureName)
        End Try
    End Sub
#End Region

#Region "Create User Profile XML File If Not Exisit"
    ''' <summary>
    ''' When the file is missing, an empty DataSet with the same name as the one used for reading is
    ''' written, so that ReadXml in CreateProfileXmlFile has a file to load; the row is then
    ''' appended there.
    ''' </summary>
    Private Sub CheckAndCreateProfileSettings(ByVal strFilePath As String, ByVal strUserName As String, ByVal strDescription As String)

        Dim dsSettings As New DataSet("NTFSSecurityAuditorProfile")

        Try
            If File.Exists(strFilePath) = False Then

                dsSettings.WriteXml(strFilePath)

            End If
            CreateProfileXmlFile(strFilePath, strUserName, strDescription)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateProfileSettings")
        Finally
            dsSettings = Nothing
        End Try


    End Sub
#End Region

#Region "Create Profile XML File"
    ''' <summary>
    ''' Reads the whole file, adds one row and rewrites the whole file. Duplicate names are not
    ''' checked here. FindDescription returns the first match, and RemoveProfileDetails removes
    ''' every match.
    ''' </summary>
    Private Sub CreateProfileXmlFile(ByVal strFilePath As String, ByVal strUserName As String, ByVal strDescription As String)

        Dim dsSettings As New DataSet("NTFSSecurityAuditorProfile")

        Dim dtProfileDetails As DataTable

        Dim drProfileDetails As DataRow

        Try
            dsSettings.ReadXml(strFilePath)
            ' A file written from an empty DataSet reads back with no tables, so the "Profile
            ' Details" table with columns "Profile Name" and "Description" is created on the first
            ' add.
            If dsSettings.Tables.Count <= 0 Then
                dtProfileDetails = New DataTable("Profile Details")

                dtProfileDetails.Columns.Add("Profile Name")

                dtProfileDetails.Columns.Add("Description")

                drProfileDetails = dtProfileDetails.NewRow

                drProfileDetails(0) = strUserName
                drProfileDetails(1) = strDescription

                dtProfileDetails.Rows.Add(drProfileDetails)

                drProfileDetails = Nothing

                If Not dsSettings.Tables.Contains(dtProfileDetails.TableName) Then
                    dsSettings.Tables.Add(dtProfileDetails)
                End If

                dtProfileDetails = Nothing
            Else
                ' Later adds go to the first table by position and fill columns by index, so the
                ' first table must keep "Profile Name" at index 0 and "Description" at index 1.
                drProfileDetails = dsSettings.Tables(0).NewRow

                drProfileDetails(0) = strUserName
                drProfileDetails(1) = strDescription

                dsSettings.Tables(0).Rows.Add(drProfileDetails)

                drProfileDetails = Nothing
            End If
            ' AcceptChanges before WriteXml saves the rows as plain data, not as pending changes.
            dsSettings.AcceptChanges()
            dsSettings.WriteXml(strFilePath)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreateProfileXMLFile")
        Finally
            dsSettings = Nothing

        End Try
    End Sub
#End Region

#Region "Find Description"
    ''' <summary>
    ''' Returns the Description of the first row whose Profile Name matches. It returns an empty
    ''' string when the file is missing, holds no tables, or has no match.
    ''' </summary>
    Public Function FindDescription(ByVal ProfileName As String, ByVal FilePath As String) As String
        Const ProcedureName As String = "FindDescription"
        Dim DescriptionInProfile As String = String.Empty
        Dim dsProfileDetails As New DataSet("NTFSSecurityAuditorProfile")

        Dim drDescription() As DataRow
        Try

            If File.Exists(FilePath) Then
                dsProfileDetails.ReadXml(FilePath)
                If dsProfileDetails.Tables.Count > 0 Then
                    ' The table is looked up by name, although CreateProfileXmlFile appends to the
                    ' first table by position. If no table named "Profile Details" exists, the
                    ' indexer returns Nothing, the Select call throws, and the empty description
                    ' is returned after logging. The name is wrapped by mGlob.Quotes to form the
                    ' filter literal.
                    drDescription = dsProfileDetails.Tables("Profile Details").Select("[Profile Name]=" & mGlob.Quotes(ProfileName))
                    For Each drSingleDescription As DataRow In drDescription
                        DescriptionInProfile = drSingleDescription("Description").ToString()
                        Exit For
                    Next
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, ProcedureName)
        End Try

        Return DescriptionInProfile

    End Function

#End Region

#Region "Remove Profile Datails"
    ''' <summary>
    ''' Deletes every row whose Profile Name matches, then rewrites the file. A missing file or a
    ''' file without tables is left alone.
    ''' </summary>
    Public Function RemoveProfileDetails(ByVal ProfileName As String, ByVal FilePath As String) As String
        Const ProcedureName As String = "RemoveProfileDetails"
        Dim DescriptionDetails As String = String.Empty
        Dim dsProfileDetail As New DataSet("NTFSSecurityAuditorProfile")

        Dim drDescriptionDetails() As DataRow
        Try

            If File.Exists(FilePath) Then
                dsProfileDetail.ReadXml(FilePath)
                If dsProfileDetail.Tables.Count > 0 Then
                    drDescriptionDetails = dsProfileDetail.Tables("Profile Details").Select("[Profile Name]=" & mGlob.Quotes(ProfileName))
                    For Each drDescriptionDetail As DataRow In drDescriptionDetails
                        ' Removing rows while looping is possible because Select returned a
                        ' separate array, not the live Rows collection.
                        dsProfileDetail.Tables("Profile Details").Rows.Remove(drDescriptionDetail)
                        dsProfileDetail.AcceptChanges()
                    Next
                    dsProfileDetail.WriteXml(FilePath)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, ProcedureName)
        End Try
        Return DescriptionDetails

    End Function

#End Region


#End Region


    ''' <summary>
    ''' Handles both radio buttons, so switching options runs it twice. Each run branches on the
    ''' current Checked state, which makes the final control state the same either way. The enable
    ''' option clears and disables the last-logon check box and disables the computer-type check
    ''' boxes; the disable option re-enables them. LastlogonDaysInput is only ever disabled here.
    ''' </summary>
    Private Sub OptionADCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableOptionRadio.CheckedChanged, DisableOptionRadio.CheckedChanged
        Const ProcedureName As String = "optAD_CheckedChanged"

        Dim strServiceName As String = String.Empty
        Try

            If EnableOptionRadio.Checked Then

                strServiceName = "Browser Service"

                SettingsPanel.Enabled = True
                IncludeLastlogonCheckBox.Checked = False

                IncludeLastlogonCheckBox.Enabled = False


                StatusLabel.Enabled = False
                LastlogonDaysInput.Enabled = False

                DomainControllersCheckBox.Enabled = False
                ServersCheckBox.Enabled = False
                WorkstationsCheckBox.Enabled = False

            ElseIf DisableOptionRadio.Checked Then

                strServiceName = "Active Directory"

                SettingsPanel.Enabled = True
                IncludeLastlogonCheckBox.Enabled = True

                StatusLabel.Enabled = True

                DomainControllersCheckBox.Enabled = True

                ServersCheckBox.Enabled = True

                WorkstationsCheckBox.Enabled = True

            End If


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, ProcedureName)
        End Try
    End Sub

#Region "Connection Settings"

    ''' <summary>
    ''' Dispatches on the clicked tool strip item's Tag, and only while the connection node is
    ''' selected. Edit and Delete both read the DomainName cell of the first selected grid row, and
    ''' do nothing when the grid is empty or no row is selected. The PROPERTIES item has no action.
    ''' </summary>
    Private Sub ConnectionMenuItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles SettingsToolStrip.ItemClicked
        Const ProcedureName As String = "ConMgrOptions_ItemClicked"
        Dim IsDomainConfigureChange As Boolean
        Try
            If Me.trvSettings.SelectedNode.Tag = CONNECTION_NODE Then
                If e.ClickedItem.Tag = NEW_CONNECTION Then
                    ADConnectionManager.MakeNewConnection(Me.RulesGrid)
                ElseIf e.ClickedItem.Tag = EDIT_CONNECTION Then

                    If Me.RulesGrid.Rows.Count > 0 Then
                        If Me.RulesGrid.SelectedRows.Count > 0 Then

                            Dim StrEditServiceName As String = RulesGrid.SelectedRows(0).Cells("DomainName").Value.ToString()

                            ADConnectionManager.EditExistingConnection(StrEditServiceName, Me.RulesGrid)

                        End If
                    End If

                ElseIf e.ClickedItem.Tag = PROPERTIES Then

                ElseIf e.ClickedItem.Tag = DELETE_CONNECTION Then

                    If Me.RulesGrid.Rows.Count > 0 Then
                        If Me.RulesGrid.SelectedRows.Count > 0 Then


                            Dim StrRemoveServiceName As String = RulesGrid.SelectedRows(0).Cells("DomainName").Value.ToString()

                            ADConnectionManager.DeleteConnectionEntry(StrRemoveServiceName, Me.RulesGrid, IsDomainConfigureChange)

                            ' After the delete call, a removed domain is recorded in _nodeKeys
                            ' only when IsDomainConfigureChange is True and the reports helper
                            ' finds that domain configured for alerts.
                            If IsDomainConfigureChange = True AndAlso NtfsSecurityReports.ReportHelpers.CheckDomainConfiguredForAlert(StrRemoveServiceName) Then
                                _nodeKeys.Add(StrRemoveServiceName)
                            End If
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, ProcedureName)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the connection grid from ADConnectionManager regardless of which tree node is
    ''' selected.
    ''' </summary>
    Private Sub RefreshConnectionClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles RemoveRuleButton.Click

        Try
            ADConnectionManager.LoadExistingConnection(Me.RulesGrid)


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RefreshConnection_Click")
        End Try
    End Sub

    ''' <summary>
    ''' While the connection node is selected, shows the LDAP connection process status for the
    ''' grid, then reloads the grid so it reflects any change.
    ''' </summary>
    Private Sub ConnectClick(sender As Object, e As EventArgs) Handles AddRuleButton.Click
        Try

            If Me.trvSettings.SelectedNode.Tag = CONNECTION_NODE Then
                ADConnectionManager.ShowProcessStatus("LDAPCONNECTION", Me.RulesGrid)

                ADConnectionManager.LoadExistingConnection(Me.RulesGrid)

            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Connect_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Has an empty body, so a cancel request raised by statusupdater changes nothing on this form.
    ''' </summary>
    Private Sub HandleProcessCancel(sender As Object, e As ProcessCancelEventArgs) Handles statusupdater.ProcessCancel


    End Sub


#End Region

    ''' <summary>
    ''' Turns on marquee style before the work, since neither task reports numeric progress. Process
    ''' names other than "Load" and "SQLDB" only set the marquee.
    ''' </summary>
    Private Sub HandleProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles statusupdater.ProcessStart

        statusupdater.MarqueeStyle = True

        Select Case e.ProcessName
            Case "Load"
                LoadExistingProfiles()

            Case "SQLDB"
                InitializeSQLDB()

        End Select
    End Sub

    Private Sub HandleCellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles RulesGrid.CellPainting


        ' Runs on every cell paint of RulesGrid, so InvalidateEditItems is called once for each
        ' cell drawn.
        InvalidateEditItems()

    End Sub

    ''' <summary>
    ''' True shows SaveButton as "&amp;OK" with CloseButton as "&amp;Cancel". False hides SaveButton
    ''' and relabels CloseButton "&amp;Close", leaving SaveButton's text as it was.
    ''' </summary>
    Public Sub MakeButtonChanges(ByVal blnStatus As Boolean)
        Const ProcedureName As String = "MakeButtonChanges"
        Try
            If blnStatus = True Then
                SaveButton.Text = "&OK"
                CloseButton.Text = "&Cancel"
                SaveButton.Visible = True
            Else
                SaveButton.Visible = False
                CloseButton.Text = "&Close"
            End If

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, ProcedureName)
        End Try
    End Sub
    Private Sub HandleNoOp(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub ShowTipCheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkShowTip_CheckStateChanged")
        End Try
    End Sub


#Region "Validate EMail Settings"
    Public Function ValidateEmailSettings() As Boolean

        Dim strSMTPServerName As String = String.Empty
        Dim strFromAddress As String = String.Empty
        Dim blnStatus As Boolean = False

        Try

            strSMTPServerName = ProfilePathTextBox.Text

            strFromAddress = ProfileNameTextBox.Text

            ' Leaving both fields empty is accepted, and the empty values are stored, which clears
            ' the email settings. DialogResult is set before Close so the caller of ShowDialog
            ' receives OK.
            If String.IsNullOrEmpty(strSMTPServerName) AndAlso String.IsNullOrEmpty(strFromAddress) Then
                NtfsSecurityReports.ReportHelpers.StoreConfigSettings(strSMTPServerName, strFromAddress)
                blnStatus = True
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            ElseIf Not String.IsNullOrEmpty(strSMTPServerName) Then
                If Not String.IsNullOrEmpty(strFromAddress) Then
                    If IsValidMailAddress(strFromAddress) Then

                        NtfsSecurityReports.ReportHelpers.StoreConfigSettings(strSMTPServerName, strFromAddress)
                        blnStatus = True
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()
                    Else
                        MsgBox("Enter a valid From address in someone@example.com format.", MsgBoxStyle.Exclamation, "PelveraNTFSSecurityManagementSuite")
                    End If
                Else
                    MsgBox("Enter 'From' address.", MsgBoxStyle.Exclamation, "PelveraNTFSSecurityManagementSuite")
                    ProfileNameTextBox.Focus()
                End If
            Else
                MsgBox("Enter SMTP server name.", MsgBoxStyle.Exclamation, "PelveraNTFSSecurityManagementSuite")
                ProfilePathTextBox.Focus()
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateEmailSettings")
        End Try
        Return blnStatus


    End Function
#End Region


End Class
End Namespace
