' Turns NTFS rights into display names, filters requested rights against rights already held,
' fills the folder tree with domains and computers, refreshes the tree, and runs the grant
' permissions wizard. ExtractRightNames fills the shared _basicPermissions list from a
' FileSystemRights value, and SelectRight reads that list to decide which requested names go into
' _addedAccounts. GrantClick, AddComputersDomain and RefreshDomainGuarded force
' ADConnectionManager.BackEndDatabase to MSAccess while they run. Each of them restores SQLServer
' in its Finally block if that was the back end on entry. The three refresh handlers share one
' sequence: clear FolderTree, disable the action buttons and the inherit check box, then call
' LoadAccounts and ResetView. Every Try block catches errors and writes them to the log under a
' fixed handler name instead of rethrowing.
Imports System.Security.AccessControl
Imports NTFSManagerAnalyser
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmModifyPermissions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This method is used to find out the all underline right of selected right.
    ''' </summary>
    ''' <param name="e">holds the all underlined rigths</param>
    ''' <remarks></remarks>
    Private Sub SelectRight(ByVal e As String)
        Dim str_Modify As String = String.Empty
        Try
            ' Each case adds the requested name to _addedAccounts only when _basicPermissions
            ' holds no broader right that already covers it. For example, "Read Attributes" is
            ' skipped when "Full Control", "Modify", "ReadAndExecute" or "Read" is present.
            ' _basicPermissions is filled by ExtractRightNames, so when it is empty every
            ' recognised name is added. A name that matches no case adds nothing.
            Select Case e
                ' Full Control is added with no check, because no right here ranks above it.
                Case "Full Control"
                    _addedAccounts.Add("Full Control")
                    str_Modify = "Full Control"

                Case "Modify"
                    If Not _basicPermissions.Contains("Full Control") Then
                        _addedAccounts.Add("Modify")
                        str_Modify = "Modify"
                    End If
                ' ReadAndExecute is blocked by Full Control or Modify, but not by Read alone.
                Case "ReadAndExecute"
                    If Not (_basicPermissions.Contains("Full Control") Or _basicPermissions.Contains("Modify")) Then
                        _addedAccounts.Add("ReadAndExecute")
                        str_Modify = "ReadAndExecute"
                    End If

                ' Read is blocked by ReadAndExecute as well, since that right holds every Read
                ' bit.
                Case "Read"
                    If Not (_basicPermissions.Contains("Full Control") Or _basicPermissions.Contains("Modify") Or _basicPermissions.Contains("ReadAndExecute")) Then
                        _addedAccounts.Add("Read")
                        str_Modify = "Read"
                    End If

                Case "Write"
                    ' Write is blocked by Full Control or Modify, since Modify in FileSystemRights
                    ' includes every Write bit.
                    If Not (_basicPermissions.Contains("Full Control") Or _basicPermissions.Contains("Modify")) Then
                        _addedAccounts.Add("Write")
                        str_Modify = "Write"
                    End If

                Case "Traverse Folder / Execute File"
                    If Not (_basicPermissions.Contains("Full Control") Or _basicPermissions.Contains("Modify") Or _basicPermissions.Contains("ReadAndExecute")) Then
                        _addedAccounts.Add("Traverse Folder / Execute File")
                        str_Modify = "Traverse Folder / Execute File"
                    End If

                Case "List Folder / Read Data"
                    ' The single read rights are blocked by any of the four broader rights that
                    ' contain them, Read included.
                    If Not (_basicPermissions.Contains("Full Control") Or _basicPermissions.Contains("Modify") Or _basicPermissions.Contains("ReadAndExecute") Or _basicPermissions.Contains("Read")) Then
                        _addedAccounts.Add("List Folder / Read Data")
                        str_Modify = "List Folder / Read Data"
                    End If

                Case "Read Attributes"
                    If Not (_basicPermissions.Contains("Full Control") Or _basicPermissions.Contains("Modify") Or _basicPermissions.Contains("ReadAndExecute") Or _basicPermissions.Contains("Read")) Then
                        _addedAccounts.Add("Read Attributes")
                        str_Modify = "Read Attributes"
                    End If
                Case "Read Extended Attributes"
                    If Not (_basicPermissions.Contains("Full Control") Or _basicPermissions.Contains("Modify") Or _basicPermissions.Contains("ReadAndExecute") Or _basicPermissions.Contains("Read")) Then
                        _addedAccounts.Add("Read Extended Attributes")
                        str_Modify = "Read Extended Attributes"
                    End If
                Case "Create Files / Write Data"
                    ' The single write rights are blocked by Full Control, Modify or Write, each
                    ' of which contains them.
                    If Not (_basicPermissions.Contains("Full Control") Or _basicPermissions.Contains("Modify") Or _basicPermissions.Contains("Write")) Then
                        _addedAccounts.Add("Create Files / Write Data")
                        str_Modify = "Create Files / Write Data"
                    End If

                Case "Create Folders / Append Data"
                    If Not (_basicPermissions.Contains("Full Control") Or _basicPermissions.Contains("Modify") Or _basicPermissions.Contains("Write")) Then
                        _addedAccounts.Add("Create Folders / Append Data")
                        str_Modify = "Create Folders / Append Data"
                    End If

                Case "Write Attributes"
                    If Not (_basicPermissions.Contains("Full Control") Or _basicPermissions.Contains("Modify") Or _basicPermissions.Contains("Write")) Then
                        _addedAccounts.Add("Write Attributes")
                        str_Modify = "Write Attributes"
                    End If
                Case "Write Extended Attributes"
                    If Not (_basicPermissions.Contains("Full Control") Or _basicPermissions.Contains("Modify") Or _basicPermissions.Contains("Write")) Then
                        _addedAccounts.Add("Write Extended Attributes")
                        str_Modify = "Write Extended Attributes"
                    End If
                ' Delete Subfolders and Files, Change Permissions and Take Ownership are blocked
                ' only by Full Control, because Modify does not carry those bits in
                ' FileSystemRights.
                Case "Delete Subfolders and Files"
                    If Not _basicPermissions.Contains("Full Control") Then
                        _addedAccounts.Add("Delete Subfolders and Files")
                        str_Modify = "Delete Subfolders and Files"
                    End If
                Case "Delete"
                    ' Delete is blocked by Modify too, since Modify includes the Delete bit.
                    If Not (_basicPermissions.Contains("Full Control") Or _basicPermissions.Contains("Modify")) Then
                        _addedAccounts.Add("Delete")
                        str_Modify = "Delete"
                    End If
                Case "Read Permissions"
                    If Not (_basicPermissions.Contains("Full Control") Or _basicPermissions.Contains("Modify") Or _basicPermissions.Contains("ReadAndExecute") Or _basicPermissions.Contains("Read")) Then
                        _addedAccounts.Add("Read Permissions")
                        str_Modify = "Read Permissions"
                    End If

                Case "Change Permissions"
                    If Not (_basicPermissions.Contains("Full Control")) Then
                        _addedAccounts.Add("Change Permissions")
                        str_Modify = "Change Permissions"
                    End If

                Case "Take Ownership"
                    If Not (_basicPermissions.Contains("Full Control")) Then
                        _addedAccounts.Add("Take Ownership")
                        str_Modify = "Take Ownership"
                    End If
            End Select
        Catch ex As Exception
            ' Any error is logged under "SeperateallRights" and swallowed, so callers get no
            ' signal that the name was not processed.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SeperateallRights")
        End Try
    End Sub
    ''' <summary>
    ''' Appends a display name to _basicPermissions for each right whose bits are all set in FSR,
    ''' then returns that same list rather than a new one. The list is not cleared here, so repeated
    ''' calls keep adding, and nothing prevents duplicates. Example: FileSystemRights.Read adds
    ''' "Read", "List Folder / Read Data", "Read Attributes", "Read Extended Attributes" and "Read
    ''' Permissions", because Read is made of those four single rights.
    ''' </summary>
    Private Function ExtractRightNames(ByVal FSR As FileSystemRights) As List(Of String)
        ' Each test requires every bit of the mask, so combined masks such as Full Control or
        ' Modify match only when all their parts are present. A value holding Full Control
        ' therefore also matches every bit test below it.
        If (FSR And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
            _basicPermissions.Add("Full Control")
        End If
        If (FSR And FileSystemRights.Modify) = FileSystemRights.Modify Then
            _basicPermissions.Add("Modify")
        End If
        ' Read is checked before ReadAndExecute, so when both match, "Read" comes first in the
        ' returned list.
        If (FSR And FileSystemRights.Read) = FileSystemRights.Read Then
            _basicPermissions.Add("Read")
        End If
        If (FSR And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Then
            _basicPermissions.Add("ReadAndExecute")
        End If
        If (FSR And FileSystemRights.Write) = FileSystemRights.Write Then
            _basicPermissions.Add("Write")
        End If
        If (FSR And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
            If (FSR And FileSystemRights.ExecuteFile) = FileSystemRights.ExecuteFile Then
                _basicPermissions.Add("Traverse Folder / Execute File")
            End If
        End If


        If (FSR And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
            If (FSR And FileSystemRights.ReadData) = FileSystemRights.ReadData Then
                _basicPermissions.Add("List Folder / Read Data")
            End If
        End If
        If (FSR And FileSystemRights.ReadAttributes) = FileSystemRights.ReadAttributes Then
            _basicPermissions.Add("Read Attributes")
        End If
        If (FSR And FileSystemRights.ReadExtendedAttributes) = FileSystemRights.ReadExtendedAttributes Then
            _basicPermissions.Add("Read Extended Attributes")
        End If

        If (FSR And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
            If (FSR And FileSystemRights.WriteData) = FileSystemRights.WriteData Then
                _basicPermissions.Add("Create Files / Write Data")
            End If
        End If
        If (FSR And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
            If (FSR And FileSystemRights.AppendData) = FileSystemRights.AppendData Then
                _basicPermissions.Add("Create Folders / Append Data")
            End If
        End If
        If (FSR And FileSystemRights.WriteAttributes) = FileSystemRights.WriteAttributes Then
            _basicPermissions.Add("Write Attributes")
        End If
        If (FSR And FileSystemRights.WriteExtendedAttributes) = FileSystemRights.WriteExtendedAttributes Then
            _basicPermissions.Add("Write Extended Attributes")
        End If

        ' DeleteSubdirectoriesAndFiles is a separate bit that Modify lacks, which is why
        ' SelectRight lets only Full Control block it.
        If (FSR And FileSystemRights.DeleteSubdirectoriesAndFiles) = FileSystemRights.DeleteSubdirectoriesAndFiles Then
            _basicPermissions.Add("Delete Subfolders and Files")
        End If
        If (FSR And FileSystemRights.Delete) = FileSystemRights.Delete Then
            _basicPermissions.Add("Delete")
        End If
        If (FSR And FileSystemRights.ReadPermissions) = FileSystemRights.ReadPermissions Then
            _basicPermissions.Add("Read Permissions")
        End If
        If (FSR And FileSystemRights.ChangePermissions) = FileSystemRights.ChangePermissions Then
            _basicPermissions.Add("Change Permissions")
        End If
        If (FSR And FileSystemRights.TakeOwnership) = FileSystemRights.TakeOwnership Then
            _basicPermissions.Add("Take Ownership")
        End If
        ' These compare the whole value for equality instead of testing bits, so each adds its
        ' name only when FSR is exactly that fixed number and carries no other bits.
        If FSR = CType(268435456, FileSystemRights) Then
            _basicPermissions.Add("Full Control")
        End If
        If FSR = CType(-536805376, FileSystemRights) Then
            _basicPermissions.Add("Modify")
        End If
        If FSR = CType(-1610612736, FileSystemRights) Then
            _basicPermissions.Add("ReadAndExecute")
        End If
        ' The caller receives the shared field itself, so changes made through the returned list
        ' are also seen by SelectRight.
        Return _basicPermissions
    End Function
    Private Sub AddDomain(sender As Object, e As EventArgs) Handles FifthActionButton.Click
        Try
            ' The tree is filled only in AD enumeration mode. In any other mode the user gets an
            ' information message and the tree is left as it is.
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                Dim strserver As String = ""
                Dim blnUseLocalCache As Boolean = False
                ADConnectionManager.GetBindingOptions(strserver, blnUseLocalCache, Nothing, True)

                ' AllowDomainSelection chooses the mode string passed to both fill helpers:
                ' "unchecked" when domain selection is allowed and "computers" otherwise. All
                ' other arguments are the same in both branches.
                If gobjReportInfo.AllowDomainSelection Then
                    ' Scan-profile computers are filled first and the domain list second.
                    NtfsSecurityReports.ReportHelpers.FillTreeWithScanProfileComputersWithDomains(Me.FolderTree, gobjReportInfo.LoadOnlyDomain, False, "unchecked", True, True, False, False, False, False, False)
                    NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEXWithSeperator(Me.FolderTree, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                Else
                    NtfsSecurityReports.ReportHelpers.FillTreeWithScanProfileComputersWithDomains(Me.FolderTree, gobjReportInfo.LoadOnlyDomain, False, "computers", True, True, False, False, False, False, False)
                    NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEXWithSeperator(Me.FolderTree, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                End If

            Else
                MessageBox.Show("This option is applicable for enumerating computers in a domain using Active Directory Services.", PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ' Logged under "cmdAddDomain_Click", the same name AddComputersDomain uses.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdAddDomain_Click")
        End Try
    End Sub

    Private Sub OnPopupRefresh(sender As Object, e As EventArgs) Handles MnuPopupRefresh.Click
        Try

            ' Clearing the tree removes every node the action buttons could act on, so those
            ' buttons and the inherit check box are disabled before the accounts are reloaded.
            Me.FolderTree.Nodes.Clear()
            Me.SeventhActionButton.Enabled = False
            Me.SixthActionButton.Enabled = False

            Me.TenthActionButton.Enabled = False
            Me.NinthActionButton.Enabled = False
            Me.EleventhActionButton.Enabled = False
            Me.TwelfthActionButton.Enabled = False
            Me.ThirteenthActionButton.Enabled = False
            Me.InheritCheckBox.Enabled = False


            ' LoadAccounts runs before ResetView, so the view is reset against the freshly loaded
            ' accounts.
            Call LoadAccounts()
            Call ResetView()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MnuPopupRefresh_Click")
        End Try
    End Sub

    Private Sub GrantClick(sender As Object, e As EventArgs) Handles SeventhActionButton.Click
        Dim gvssBackEndDatabase As Boolean
        Dim BRSelectionInfoObject As PermissionManagerinfo = Nothing
        Dim gobjDAcGrant As PermissionAnalyser = Nothing
        Dim strsharename As String = String.Empty
        Dim objGrantPermissionsConfiguration As NtfsSecurityReports.GrantPermissionWizard = Nothing
        Dim objTaskSettings As NtfsSecurityReports.ScheduledTaskInfo2 = Nothing

        Try
            ' Records whether SQL Server was the back end, then forces MSAccess for the whole
            ' grant. The Finally block restores SQLServer only if it was set on entry, and that
            ' restore also runs after an early Exit Sub.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then gvssBackEndDatabase = True
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
            BRSelectionInfoObject = New PermissionManagerinfo()
            ' LastSelectedPath is captured before the wizard runs. It is passed to the wizard as
            ' Modifysharename and re-added to the path list afterwards.
            strsharename = LastSelectedPath

            ' This flag is cleared on every click, so the limit message shows each time a click is
            ' blocked.
            _evalLimitWarned = False
            ' Evaluation builds jump to loc_EvalBypass, which checks the session count and either
            ' exits or jumps back to loc_EvalCheck. Other builds fall straight through to
            ' loc_EvalCheck.
            If gFennodexEvalType = FENNODEXEvalType.Evaluation Then _isEvalVersion = True Else _isEvalVersion = False

            If _isEvalVersion = True Then GoTo loc_EvalBypass
loc_EvalCheck:

            ' Tag is read late-bound from sender. Only a control tagged "Permission Manager" sets
            ' up the selection object as a permission search report and creates the wizard.
            If sender.Tag = "Permission Manager" Then 'Grant
                BRSelectionInfoObject.ReportCategory = "Permission Manager"
                BRSelectionInfoObject.IspermissionReport = True
                BRSelectionInfoObject.IsSearchReport = True
                NtfsSecurityReports.ReportHelpers.IsSearchReport = True
                objGrantPermissionsConfiguration = New NtfsSecurityReports.GrantPermissionWizard()
            Else
                BRSelectionInfoObject = Nothing
            End If


            ' The flag starts as cancelled, so nothing is applied unless the wizard clears it
            ' before closing.
            BRSelectionInfoObject.IsDialogCancelled = True
            objGrantPermissionsConfiguration.ManagerSelectionInfoObject = BRSelectionInfoObject
            objGrantPermissionsConfiguration.IsInputFromActionPane = False
            objGrantPermissionsConfiguration.IsLoadfromModify = True
            objGrantPermissionsConfiguration.Modifysharename = strsharename
            ' The task settings are built in "Create" mode with the grant type and category,
            ' passed through MoveDataForGrantTask with "Temp", and then attached to the wizard.
            objTaskSettings = New NtfsSecurityReports.ScheduledTaskInfo2()
            objTaskSettings.Mode = "Create"
            objTaskSettings.TaskType = NtfsSecurityReports.ReportHelpers.PermissionType.PermissionTypeGrant
            objTaskSettings.ScheduledPermissionCategory = NtfsSecurityReports.ReportHelpers.PermissionCategory.PERMISSIONS_GRANT_PERMISSIONS

            NtfsSecurityReports.ReportHelpers.MoveDataForGrantTask("Temp", objTaskSettings)
            objGrantPermissionsConfiguration.gTaskSettings = objTaskSettings
            ' ShowDialog blocks until the wizard closes. Results come back through
            ' BRSelectionInfoObject, which the wizard holds as ManagerSelectionInfoObject.
            objGrantPermissionsConfiguration.ShowDialog()
            If BRSelectionInfoObject.IsDialogCancelled = False Then
                ' The analyser receives the same selection object and runs Collect with
                ' "GrantRules". The log, status and report calls after it all read their fields
                ' from that object.
                gobjDAcGrant = New NTFSManagerAnalyser.PermissionAnalyser
                gobjDAcGrant.BRSelectionInfoObject = BRSelectionInfoObject
                gobjDAcGrant.Collect("GrantRules")

                ' The session counter rises only when the wizard was not cancelled, in every build
                ' type, and it is the value loc_EvalBypass compares with EvalRestrictionvalue. For
                ' example, with a limit of 3, the click after three completed grants stops at the
                ' limit message.
                EvalRestrictioncount = EvalRestrictioncount + 1
                Grantpermissionlog("<Grant permissions>", BRSelectionInfoObject.SharedFolderList,
                                BRSelectionInfoObject.SelectedAccounts, BRSelectionInfoObject.ApplyPermissions,
                                BRSelectionInfoObject.SelectedAceTypes, BRSelectionInfoObject.SelectedApplyonto,
                                BRSelectionInfoObject.SearchReportName)

                ' IsErrorFreeStatus and ErrorDescription, as left by Collect, drive the status
                ' report and are stored with the grant report below.
                TaskStatusReport(BRSelectionInfoObject.IsErrorFreeStatus, BRSelectionInfoObject.ErrorDescription)
                NtfsSecurityReports.ReportHelpers.LoadAppliedGrantpermissionsDetail("<Grant permissions Report>", BRSelectionInfoObject.SharedFolderList,
                                               BRSelectionInfoObject.SelectedAccounts, BRSelectionInfoObject.ApplyPermissions,
                                               BRSelectionInfoObject.SelectedAceTypes, BRSelectionInfoObject.SelectedApplyonto,
                                               BRSelectionInfoObject.SearchReportName)


                NtfsSecurityReports.ReportHelpers.AddGrantReport("<Grant permissions>", BRSelectionInfoObject.SharedFolderList,
                             BRSelectionInfoObject.SelectedAccounts, BRSelectionInfoObject.ApplyPermissions,
                             BRSelectionInfoObject.SelectedAceTypes, BRSelectionInfoObject.SelectedApplyonto,
                             BRSelectionInfoObject.SearchReportName, BRSelectionInfoObject.SelectedOptions,
                             BRSelectionInfoObject.IsErrorFreeStatus, BRSelectionInfoObject.ErrorDescription)
                gobjDAcGrant = Nothing
            End If
            BRSelectionInfoObject = Nothing
            ' The wizard is disposed and set to Nothing here, so the Finally block disposes it
            ' only when an error skipped this step.
            objGrantPermissionsConfiguration.Close()
            objGrantPermissionsConfiguration.Dispose()
            objGrantPermissionsConfiguration = Nothing
            ' shareEnum is emptied and only the path captured at the start is added back before
            ' the user and group grids are refilled.
            shareEnum.Clear()
            AddPathItem(strsharename)
            Call FillAccountGrids(Me.UsersGrid, Me.GroupsGrid)

            ' Exit Sub keeps the normal path from falling into the loc_EvalBypass block. The
            ' Finally block still runs.
            Exit Sub
loc_EvalBypass:
            ' At or above the limit, the click ends without running the grant. The warning shows
            ' whenever this branch is reached, because _evalLimitWarned was cleared at the start
            ' of the call.
            If EvalRestrictioncount >= EvalRestrictionvalue Then
                If _evalLimitWarned = False Then
                    _evalLimitWarned = True
                    MsgBox("The Evaluation version only allows to run 25 task for a session", MsgBoxStyle.Information, GStr_MsgCap)
                    Exit Sub
                End If
                Exit Sub
            End If
            ' Below the limit, control jumps back to run the grant.
            GoTo loc_EvalCheck
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnGrantcall_Click")
        Finally
            If objGrantPermissionsConfiguration IsNot Nothing Then objGrantPermissionsConfiguration.Dispose()
            If gvssBackEndDatabase = True Then ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        End Try
    End Sub


    Private Sub RefreshDomainClick(sender As Object, e As EventArgs) Handles EighthActionButton.Click
        Try
            ' Same steps as OnPopupRefresh, with the back end left unchanged: the tree is cleared,
            ' dependent controls are disabled, accounts are reloaded and the view is reset.
            Me.FolderTree.Nodes.Clear()
            Me.SeventhActionButton.Enabled = False
            Me.SixthActionButton.Enabled = False

            Me.TenthActionButton.Enabled = False
            Me.NinthActionButton.Enabled = False
            Me.EleventhActionButton.Enabled = False
            Me.TwelfthActionButton.Enabled = False
            Me.ThirteenthActionButton.Enabled = False
            Me.InheritCheckBox.Enabled = False


            Call LoadAccounts()
            Call ResetView()
        Catch ex As Exception
            ' Logged under "btnRefreshDomain_Click", the same name RefreshDomainGuarded uses, so
            ' log entries from the two handlers look alike.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnRefreshDomain_Click")
        End Try
    End Sub

    Private Sub AddComputersDomain(sender As Object, e As EventArgs) Handles ToolbarButtonTwo.Click
        Dim gvssBackEndDatabase As Boolean
        Try
            ' Same back-end swap as GrantClick: MSAccess is forced for the fill, and SQLServer is
            ' restored in Finally if it was active on entry.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then gvssBackEndDatabase = True
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess

            ' Outside AD enumeration mode, only the information message is shown, and the back end
            ' is still restored by Finally.
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                Dim strserver As String = ""
                Dim blnUseLocalCache As Boolean = False
                ADConnectionManager.GetBindingOptions(strserver, blnUseLocalCache, Nothing, True)

                ' With domain selection allowed, four things are filled in this order:
                ' scan-profile computers, saved share profiles, domains, then local drives.
                ' Otherwise only computers and domains are filled, using the "computers" mode
                ' string.
                If gobjReportInfo.AllowDomainSelection Then
                    NtfsSecurityReports.ReportHelpers.FillTreeWithScanProfileComputersWithDomains(Me.FolderTree, gobjReportInfo.LoadOnlyDomain, False, "unchecked", True, True, False, False, False, False, False)
                    LoadSavedShareProfiles(Me.FolderTree, False)
                    NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEXWithSeperator(Me.FolderTree, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                    PopulateLocalDrives(Me.FolderTree)
                Else
                    NtfsSecurityReports.ReportHelpers.FillTreeWithScanProfileComputersWithDomains(Me.FolderTree, gobjReportInfo.LoadOnlyDomain, False, "computers", True, True, False, False, False, False, False)
                    NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEXWithSeperator(Me.FolderTree, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                End If

                ' ResetView runs only after a fill in AD mode. Unlike AddDomain, this handler
                ' resets the view once the tree is filled.
                Call ResetView()
            Else
                MessageBox.Show("This option is applicable for enumerating computers in a domain using Active Directory Services.", PRODUCT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ' Logged as "cmdAddDomain_Click", the same name AddDomain uses.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdAddDomain_Click")
        Finally
            If gvssBackEndDatabase = True Then ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        End Try
    End Sub

    Private Sub RefreshDomainGuarded(sender As Object, e As EventArgs) Handles ToolbarButtonThree.Click
        Dim gvssBackEndDatabase As Boolean
        Try
            ' Same as RefreshDomainClick, except that the back end is forced to MSAccess while
            ' LoadAccounts and ResetView run and restored in Finally.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then gvssBackEndDatabase = True
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
            Me.FolderTree.Nodes.Clear()
            Me.SeventhActionButton.Enabled = False
            Me.SixthActionButton.Enabled = False

            Me.TenthActionButton.Enabled = False
            Me.NinthActionButton.Enabled = False
            Me.EleventhActionButton.Enabled = False
            Me.TwelfthActionButton.Enabled = False
            Me.ThirteenthActionButton.Enabled = False
            Me.InheritCheckBox.Enabled = False


            Call LoadAccounts()
            Call ResetView()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnRefreshDomain_Click")
        Finally
            If gvssBackEndDatabase = True Then ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        End Try
    End Sub

End Class
End Namespace
