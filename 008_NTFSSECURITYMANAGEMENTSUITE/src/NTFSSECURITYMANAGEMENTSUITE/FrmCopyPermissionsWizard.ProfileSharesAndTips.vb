' Loads the shares saved in a scan profile into the wizard's target grid, writes host lists to the
' permission database, and shows the wizard's explanatory tooltips. Choosing a profile in
' SourceDriveComboBox reads its saved shares into _profileShares and starts a status-updater
' process named "AddSourceProfileShares". AddSharesFromProfile checks each share path in turn and
' adds reachable ones to TargetGrid2 through AddFolderRowSafe, using the shared CollectedShares
' collection. SaveHostsToDatabase works against either an Access or a SQL Server back end and
' picks the table and close routines to match. The tooltip handlers all draw on MainToolTip or
' SecondaryToolTip, so each new tip replaces the title, icon and text of the last one.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each profile entry goes through these steps: trim a trailing backslash, check the UNC
    ''' format, skip paths already in TargetGrid2, resolve the computer's domain, then confirm the
    ''' path exists as a folder or file before adding a row. Failures are reported with a message
    ''' box and the loop moves on to the next entry. Only an unexpected exception ends the whole
    ''' loop, and it is logged rather than shown.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByRef objListView As DataGridView, dctUserAccounts As List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper))

        ' These are declared outside the Try and are reassigned for every entry, so no value
        ' carries over from one share to the next except where noted.
        Dim strSharePath As String
        Dim strDomainName As String
        Dim StrComputerTAG As String
        Try
            Dim StrComputerName As String = String.Empty
            Dim ObjRecordset As Object = Nothing
            Dim strError As String = String.Empty
            ' Computers whose domain lookup failed outright are added here. Any later path on the
            ' same computer then skips both the lookup and the add step below. A computer whose
            ' lookup succeeded, or returned an empty domain, is not recorded and is looked up
            ' again for each path.
            Dim oCheckedComputer As New List(Of String)
            If dctUserAccounts.Count > 0 Then
                EvaluationLimitWarned = False
                For Each objAccount In dctUserAccounts
                    objStatusUpdater.OnProcessStatusUpdate("Loading shares from the Scan profile")
                    strSharePath = objAccount.SharePath
                    ' Reset before every entry as well as before the loop, so each path starts
                    ' with the flag cleared.
                    EvaluationLimitWarned = False
                    ' Example: "\\srv\share\" has length 12, and Mid(…, 1, 11) gives
                    ' "\\srv\share". Only one trailing backslash is removed, and the trimmed form
                    ' is used for every check that follows.
                    If Microsoft.VisualBasic.Right(strSharePath, 1) = "\" Then
                        strSharePath = Mid(strSharePath, 1, Len(strSharePath) - 1)
                    End If
                    If ReportHelpers.IsValidUNCPath(strSharePath) = False Then               'Check whether the enterd UNC   path is in correct format or not
                        MsgBox("The share/folder UNC path " + Chr(34) + strSharePath + Chr(34) + " is incorrect.", MsgBoxStyle.Exclamation, GStr_MsgCap)

                    Else
                        ' TargetGrid2 goes through GetActiveGrid before ListItemPresentBR looks
                        ' for the trimmed path in it. A path that is already listed is skipped
                        ' with no message.
                        GetActiveGrid(TargetGrid2)
                        If ReportHelpers.ListItemPresentBR(TargetGrid2, strSharePath) = True Then
                            Continue For
                        Else
                            strDomainName = String.Empty
                            StrComputerTAG = String.Empty
                            ' In the limited build this block resolves the domain before the
                            ' general block below, and it applies the same failure handling.
                            If Not GB_FullVersion Then
                                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strSharePath, StrComputerName) = True Then
                                    If oCheckedComputer.Contains(StrComputerName) Then
                                    Else
                                        ' On success the domain name and computer tag come back
                                        ' through the ByRef arguments. On failure ObjRecordset may
                                        ' hold the error, and element 1 is read as its text.
                                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(StrComputerName, Nothing, Nothing, True, Handle.ToInt32, strDomainName, StrComputerTAG, ObjRecordset) = True Then
                                            If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainName) Then
                                            Else
                                                MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                                ' After a failure the profile selector is reset to
                                                ' its placeholder text, so the profile is no longer
                                                ' shown as selected.
                                                GetActiveProfileCombo(_profileComboBox)
                                                _profileComboBox.Text = "--Select a Profile--"
                                                Continue For
                                            End If
                                        Else
                                            strError = "An unknown error occurred."
                                            If Not IsNothing(ObjRecordset) Then
                                                strError = ObjRecordset(1)
                                                ObjRecordset = Nothing
                                            End If
                                            MsgBox("Unable to determine domain name to which the computer belongs." + vbCrLf + vbCrLf + "The following error occurred while connecting to " & Trim(StrComputerName) & ":" & vbCrLf & strError, MsgBoxStyle.Exclamation, GStr_MsgCap)
                                            GetActiveProfileCombo(_profileComboBox)
                                            _profileComboBox.Text = "--Select a Profile--"
                                            ' Remembering the computer stops the same error from
                                            ' being shown again for every other share on that
                                            ' host.
                                            oCheckedComputer.Add(StrComputerName)
                                            Continue For
                                        End If
                                    End If
                                End If
                            End If


                            ' The path is parsed again here because StrComputerName is also needed
                            ' by the oCheckedComputer test below.
                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strSharePath, StrComputerName) = True Then
                                If oCheckedComputer.Contains(StrComputerName) Then
                                Else
                                    If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(StrComputerName, Nothing, Nothing, True, Handle.ToInt32, strDomainName, StrComputerTAG, ObjRecordset) = True Then
                                        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainName) Then
                                        Else
                                            MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                            GetActiveProfileCombo(_profileComboBox)
                                            _profileComboBox.Text = "--Select a Profile--"
                                            ' An empty domain skips only this path. The computer
                                            ' is not cached, so its next path repeats the lookup
                                            ' and the message.
                                            Continue For
                                        End If
                                    Else
                                        strError = "An unknown error occurred."
                                        If Not IsNothing(ObjRecordset) Then
                                            strError = ObjRecordset(1)
                                            ObjRecordset = Nothing
                                        End If
                                        MsgBox("Unable to determine domain name to which the computer belongs." + vbCrLf + vbCrLf + "The following error occurred while connecting to " & Trim(StrComputerName) & ":" & vbCrLf & strError, MsgBoxStyle.Exclamation, GStr_MsgCap)
                                        GetActiveProfileCombo(_profileComboBox)
                                        _profileComboBox.Text = "--Select a Profile--"
                                        oCheckedComputer.Add(StrComputerName)
                                        Continue For
                                    End If
                                End If
                            End If
                            ' A computer recorded as failed suppresses the add. A path whose host
                            ' could not be parsed from the UNC keeps the previous StrComputerName
                            ' and is tested against that name.
                            If Not oCheckedComputer.Contains(StrComputerName) Then
                                ' Created on first use so the AddFolderRowSafe calls for every
                                ' profile share add to the same collection.
                                If CollectedShares Is Nothing Then
                                    CollectedShares = New Collection
                                End If
                                ' The path is rejected only when it is neither an existing
                                ' directory nor an existing file.
                                If Not IO.Directory.Exists(strSharePath) And Not IO.File.Exists(strSharePath) Then
                                    MsgBox("Unable to access " + Chr(34) + strSharePath + Chr(34), MsgBoxStyle.Exclamation, GStr_MsgCap)
                                Else
                                    GetActiveGrid(TargetGrid2)
                                    ' The row is added with the profile's original SharePath, not
                                    ' the trimmed copy, along with the domain name saved in the
                                    ' profile.
                                    AddFolderRowSafe(TargetGrid2, objAccount.SharePath, CollectedShares, objAccount.DomainName, IsTargetGridMode)
                                End If
                            End If
                        End If

                    End If
                Next
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description still hold the caught exception's details here.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "AddSharesFromProfile")
        End Try
    End Sub

    ''' <summary>
    ''' The placeholder text and an empty selection do nothing except refresh the buttons. Any other
    ''' profile name is read from saved storage into a fresh list, which replaces _profileShares
    ''' before the background process starts.
    ''' </summary>
    Private Sub OnProfileSelected(ByVal sender As Object, ByVal e As EventArgs) Handles SourceDriveComboBox.SelectedIndexChanged
        Dim objProfiles As List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper) = New List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper)
        Try
            If SourceDriveComboBox.Items.Count > 0 Then
                If SourceDriveComboBox.Text.ToString() <> "--Select a Profile--" Then
                    If SourceDriveComboBox.Text.ToString() <> "" Then
                        ReportHelpers.GetSavedShareFolders(SourceDriveComboBox.Text, objProfiles)
                        _profileShares = objProfiles
                        objStatusUpdater.StartProcess(Nothing, "AddSourceProfileShares", Nothing)
                    End If
                End If
            End If
            ' Runs on every selection change, including the placeholder, so the button state
            ' always follows the current grids.
            UpdateWizardButtons()
            UpdateButtonStates()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "cmbScanProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the host list stored for one task name and enumeration object type. Matching rows
    ''' are deleted, then one row is inserted per entry in colHostList, with strEnumObjects used as
    ''' the task name. If neither back end applies or the connection fails, nothing is written.
    ''' Duplicate hosts in the list are each inserted.
    ''' </summary>
    Private Sub SaveHostsToDatabase(ByVal strEnumObjects As String, ByRef strListItems As String, ByRef colHostList As List(Of String), ByVal strProfileName As String)

        Dim ObjConnection As Object = Nothing
        Dim ObjRecordset As Object = Nothing
        Dim GBooleanConnectiontoDb As Boolean = False
        Dim GBooleanIsAdded As Boolean = False
        Dim strComputer As String
        Dim strEnumerationObject As String
        Dim strTaskName As String

        ' Access is opened through an ADODB connection object and SQL Server through
        ' OpenDBConnectionEx. The two back ends use different table names and different close
        ' helpers further down.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ObjConnection = CreateObject("ADODB.Connection")
            GBooleanConnectiontoDb = ReportHelpers.OpenConnection(ObjConnection, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            GBooleanConnectiontoDb = ReportHelpers.OpenDBConnectionEx(ObjConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
        End If
        If GBooleanConnectiontoDb = True Then

            strTaskName = strEnumObjects
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' The delete runs before the insert recordset is opened, so a rerun for the same
                ' task and object type leaves only the new list behind.
                ObjConnection.Execute("Delete from [tblGrantHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strListItems), , mGlob.adExecuteNoRecords)
                ObjRecordset = CreateObject("ADODB.Recordset")
                ' "where 1=2" matches no rows, so the recordset opens empty with only the table's
                ' columns, ready for AddNew.
                GBooleanIsAdded = ReportHelpers.OpenRecordSet(ObjRecordset, "Select * from tblGrantHostsListForObjectEnum where 1=2", ObjConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' The SQL Server table name carries a "PermissionManager" prefix that the Access
                ' table does not have.
                ObjConnection.Execute("Delete from [PermissionManagertblGrantHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strListItems), , mGlob.adExecuteNoRecords)
                GBooleanIsAdded = mGlob.OpenRecordsetEx(ObjConnection, ObjRecordset, "Select * from [PermissionManagertblGrantHostsListForObjectEnum] where 1=2")
            End If
            ' If the empty recordset failed to open, the delete above has already run and no rows
            ' are added back.
            If GBooleanIsAdded = True Then
                For Each objAccount As String In colHostList
                    strEnumerationObject = Nothing
                    strComputer = objAccount
                    strEnumerationObject = Mid(strComputer, InStr(strComputer, "\") + 1)
                    ObjRecordset.AddNew()
                    ObjRecordset("Host Name") = strComputer
                    ObjRecordset("TaskName") = strTaskName
                    ObjRecordset("Enum Object Type") = strListItems
                    ' Every host written by this method is stored with HostOption 2.
                    ObjRecordset("HostOption") = 2
                    ObjRecordset("ProfileName") = strProfileName
                    ObjRecordset.Update()
                Next
                ' The recordset and connection are each closed with the routine that matches the
                ' back end that opened them.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(ObjRecordset, True)
                Else
                    ReportHelpers.CloseRecordsetEx(ObjRecordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(ObjConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(ObjConnection)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Only acts when SourceGrid has rows. With an empty grid the Browse and Previous buttons are
    ''' left as they are, not reset.
    ''' </summary>
    Private Sub UpdateButtonStates()
        If SourceGrid.Rows.Count <> 0 Then
            BrowseButton.Enabled = False
            PreviousButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Although this runs on RefreshButton's click, the tip is anchored to SourcePathTextBox so it
    ''' appears beside the field being described.
    ''' </summary>
    Private Sub ShowSourcePathTip(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles RefreshButton.Click
        ShowToolTip("Add  source shared folder/file UNC path to the list" & vbCrLf & "The share UNC path " & vbCrLf & " should be in the format '\\ComputerName\SharedFolder'" & vbCrLf & vbCrLf & "Example. " & vbCrLf & "\\fs01.example\sample folder" & vbCrLf & "\\fs02.example\test folder" & vbCrLf, Me.SourcePathTextBox, "Add UNC share path", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' The tip stays up for 10000 ms (10 seconds). Because MainToolTip is shared, showing one tip
    ''' overwrites the title and icon of any tip already on screen.
    ''' </summary>
    Private Sub ShowToolTip(ByVal sToolTipText As String, ByRef wControl As IWin32Window, Optional ByVal sToolTipTitle As String = "", Optional ByRef tIcon As ToolTipIcon = ToolTipIcon.None)
        With MainToolTip
            .ToolTipTitle = sToolTipTitle
            .ToolTipIcon = tIcon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = System.Drawing.Color.AliceBlue
            .Show(sToolTipText, wControl, 10000)
        End With
    End Sub

    ''' <summary>
    ''' The profile tip is drawn on SecondaryToolTip, so it does not change MainToolTip's settings.
    ''' </summary>
    Private Sub ShowProfileTip(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ImportButton.Click
        Call ReportHelpers.ShowTipForUserProfile(SecondaryToolTip, Me.SourceDriveComboBox, Me.SourceDriveComboBox)
    End Sub

    ''' <summary>
    ''' Shares its text with ShowImportListTip. Only the anchor differs: SourceGrid here, TargetGrid
    ''' there.
    ''' </summary>
    Private Sub ShowImportSharesTip(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles LoadButton.Click

        ShowToolTip("The file should contain the UNC sharepath" & vbCrLf & "in the format '\\ComputerName\SharedFolder' with each entry in a separate line." & vbCrLf & vbCrLf & "Example. " & vbCrLf & "\\fs02.example\sample folder" & vbCrLf & "\\fs01.example\test folder" & vbCrLf, Me.SourceGrid, "Import UNC sharepaths list", ToolTipIcon.Info)

    End Sub
    Private Sub ShowImportListTip(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ResetButton.Click

        ShowToolTip("The file should contain the UNC sharepath" & vbCrLf & "in the format '\\ComputerName\SharedFolder' with each entry in a separate line." & vbCrLf & vbCrLf & "Example. " & vbCrLf & "\\fs02.example\sample folder" & vbCrLf & "\\fs01.example\test folder" & vbCrLf, Me.TargetGrid, "Import UNC sharepaths list", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Target-side counterpart of ShowProfileTip, anchored to TargetDriveComboBox.
    ''' </summary>
    Private Sub ShowTargetProfileTip(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles SaveButton.Click
        Call ReportHelpers.ShowTipForUserProfile(SecondaryToolTip, Me.TargetDriveComboBox, Me.TargetDriveComboBox)
    End Sub

    Private Sub ShowTargetPathTip(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ExportButton.Click
        ShowToolTip("Add target shared folder/file UNC path to the list" & vbCrLf & "The share UNC path " & vbCrLf & " should be in the format '\\ComputerName\SharedFolder'" & vbCrLf & vbCrLf & "Example. " & vbCrLf & "\\fs01.example\sample folder" & vbCrLf & "\\fs02.example\test folder" & vbCrLf, Me.TargetPathTextBox, "Add UNC share path", ToolTipIcon.Info)
    End Sub

    Private Sub ShowAddRuleTip(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ViewLogButton.Click
        Call ShowRuleToolTip("If a selected account already exists in the current list of explicitly assigned permissions, " & vbCrLf & " this option will add the selected permissions to the existing list." & vbCrLf & "Note:  This option will retain all existing account permissions.", Me.SkipExistingRadioButton, "Assignment Rule", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Same as ShowToolTip except the display time is 15000 ms (15 seconds), which leaves more time
    ''' for the longer assignment and inheritance rule texts.
    ''' </summary>
    Private Sub ShowRuleToolTip(ByVal sToolTipText As String, ByRef wControl As IWin32Window, Optional ByVal sToolTipTitle As String = "", Optional ByRef tIcon As ToolTipIcon = ToolTipIcon.None)
        With MainToolTip
            .ToolTipTitle = sToolTipTitle
            .ToolTipIcon = tIcon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = System.Drawing.Color.AliceBlue
            .Show(sToolTipText, wControl, 15000)
        End With
    End Sub

    Private Sub ShowReplaceRuleTip(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles SkipButton.Click
        Call ShowRuleToolTip("If a selected account already exists in the current list of permissions, this option will replace all" & vbCrLf & "explicitly assigned account permissions with the newly selected permissions for the account.", Me.AllowOverwriteRadioButton, "Assignment Rule", ToolTipIcon.Info)

    End Sub

    Private Sub ShowClearRuleTip(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles HelpRequestButton.Click
        Call ShowRuleToolTip("This option will remove all existing accounts that have explicitly assigned permissions for the selected target shared folder(s)/file(s)" & vbCrLf & "and replace them with the selected accounts and permissions. Note that this will not remove inherited permissions from parent folder." & vbCrLf & vbCrLf & "Caution: All existing account permissions will be cleaned up completely and the newly selected permissions will be applied.", Me.CopyAllRadioButton, "Assignment Rule", ToolTipIcon.Info)
    End Sub

    Private Sub ShowInheritableRuleTip(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ApplyButton.Click
        Call ShowRuleToolTip("This option will remove explicitly defined permissions on all descendants of the target object " & vbCrLf & "and replace them with inheritable permissions from this object.", Me.InheritCheckBox, "Assignment Rule", ToolTipIcon.Info)
    End Sub

    Private Sub ShowAdvancedRuleTip(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ClearButton2.Click

        ' Anchored to InheritRadioButton, which differs from the InheritCheckBox used by
        ' ShowInheritableRuleTip.
        ShowRuleToolTip("This option will allow the target shared folder(s)/file(s) to inherit permissions from its parent object.", Me.InheritRadioButton, "Advanced Rule", ToolTipIcon.Info)
    End Sub

    Private Sub ShowCopyInheritanceTip(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles BrowseButton2.Click
        ShowRuleToolTip("This option will copy the permission entries that were" & vbCrLf & "previously inherited from the parent to this object.", Me.ModeRadioButton, "Inheritance Rule", ToolTipIcon.Info)
    End Sub

    Private Sub ShowRemoveInheritanceTip(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles StartButton.Click
        ShowRuleToolTip("This option will remove the permission entries that were previously " & vbCrLf & "inherited from the parent and keep only those permissions explicitly selected here. " & vbCrLf & vbCrLf & "Caution: Removing permission inheritance from parent may break permissions/policies designed" & vbCrLf & "with the default inheritance option enabled. Use this option after a careful review.", Me.PreviewRadioButton, "Inheritance Rule", ToolTipIcon.Info)
    End Sub

    Private Sub ShowExportTip(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles OkButton.Click
        ' The tip points at CloseButton, the button that opens the permission report.
        ShowRuleToolTip("This command will show and Export all explicitly defined permissions " & vbCrLf & "on all descendants of the target object.", Me.CloseButton, "Assignment Rule", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Builds a "GrantReport" for the shares listed in TargetGrid. The first cell of every row is
    ''' passed as the folder list, and descendants are included when TargetRadioButton is checked.
    ''' Once collection ends, the report form fills its own grid and is shown modally.
    ''' </summary>
    Private Sub ShowPermissionReport(sender As Object, e As EventArgs) Handles CloseButton.Click
        Try
            Dim objReport As frmManagerReport = Nothing
            Dim objPermissionManagerInfo As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo = Nothing
            Dim objPermissionAnalyzer As NTFSManagerAnalyser.PermissionAnalyser = Nothing
            Dim listTargetShareFolders As List(Of String) = New List(Of String)
            ' An empty TargetGrid still runs the report, with an empty folder list.
            For i As Integer = 0 To TargetGrid.Rows.Count - 1
                listTargetShareFolders.Add(TargetGrid.Rows(i).Cells(0).Value)
            Next
            objPermissionManagerInfo = New NTFSSecurityManagementSuiteCommon.PermissionManagerinfo()
            objPermissionAnalyzer = New NTFSManagerAnalyser.PermissionAnalyser()
            objPermissionManagerInfo.SharedFolderList = listTargetShareFolders
            objPermissionAnalyzer.BRSelectionInfoObject = objPermissionManagerInfo
            ' IIf returns Object, and the result is converted back to Boolean when it is assigned.
            objPermissionManagerInfo.IncludeDescendants = IIf(TargetRadioButton.Checked, True, False)
            objPermissionAnalyzer.Collect("GrantReport")
            objPermissionAnalyzer = Nothing
            objReport = New frmManagerReport()
            ' No analyzer or data is passed to the report form, which fills its grid itself after
            ' Collect has run.
            objReport.FillDataReportonGrid()
            ' ShowDialog blocks until the report is closed, so BringToFront runs only after that.
            objReport.ShowDialog()
            objReport.BringToFront()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "btnShowExitChildPermission_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Checking InheritCheckBox enables the report button and clears TargetRadioButton. When
    ''' InheritCheckBox is cleared, the button is disabled only if TargetRadioButton is also
    ''' unchecked; otherwise its enabled state is left unchanged.
    ''' </summary>
    Private Sub UpdateDescendantsState(sender As Object, e As EventArgs) Handles InheritCheckBox.CheckedChanged
        If InheritCheckBox.Checked = True Then
            CloseButton.Enabled = True
            TargetRadioButton.Checked = False
        ElseIf InheritCheckBox.Checked = False And TargetRadioButton.Checked = False Then
            CloseButton.Enabled = False
        End If
    End Sub
End Class
End Namespace
