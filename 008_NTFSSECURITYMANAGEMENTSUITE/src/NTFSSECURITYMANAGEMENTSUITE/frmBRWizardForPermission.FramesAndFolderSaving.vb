' Runs a multi-step wizard for permission reports. ToggleFrames reads CurrentStep and shows the
' frame for that step, fills the server trees and lists, and enables cmdCancel, which reads
' "&Finish" on the last step. The number in the report key picks the path. Keys 201 to 220 go from
' share selection to folder selection. Keys above 220 first pick domain controllers and accounts,
' then shares and folders. Before loading lists from the enumerator database, steps 3 and 5 call
' AnyNodeMissingStatus to decide whether enumeration must be prepared first. On finish, accounts,
' shared folders and options are saved to the reports database, and CommitFolderSelection copies
' the choices into _reportSelection and closes the form.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
    ''' <summary>
    ''' In permission reports, the end user is presented with enumeration options after customization
    ''' </summary>
    Partial Public Class frmBRWizardForPermission
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Gets toggled as per the wizard
        ''' </summary>
        Public Sub ToggleFrames()
            ' mintReportIndex holds the numeric part of the report key. FirstNodeText holds the
            ' first selected domain controller's text with its prefix removed, and it is used when
            ' saving and loading accounts.
            Dim mintReportIndex As Short, FirstNodeText As String = "", USERDB As String = ""
            Try
                Call UpdateStepPrompts()
                ' // enables multi selection based on report choice
                mintReportIndex = CType(Replace(_reportSelection.ReportKey, "Report", ""), Int16)
                ' Before finishing a file report that also shows files with the same permissions
                ' as their parent, the user is warned about memory use. _isLoaded is set only when
                ' step 2 initialises a report, so after a Yes the warning is not shown again. For
                ' example, key "Report205" gives 205, which is inside the 201 to 299 range tested
                ' here.
                If (mintReportIndex > 200 And mintReportIndex < 300) And cmdCancel.Text = "&Finish" Then
                    If ObjectType = NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles And _isLoaded And chkHideIdenticalPermissions.CheckState = CheckState.Unchecked Then
                        Dim x As Short
                        x = MsgBox("You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." & vbCrLf & vbCrLf & "Do you wish to proceed?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, mVariables.GStr_MsgCap)
                        ' MsgBox returns 7 for No. The sub then returns without saving, and the
                        ' wizard stays on its last step so the option can be changed.
                        If x = 7 Then ''clicked no
                            Exit Sub
                        Else
                            ' Clearing _isLoaded keeps the prompt from repeating. DialogResult is
                            ' set to OK before the save steps below run.
                            _isLoaded = False
                            DialogResult = DialogResult.OK
                        End If
                    End If
                End If
                ' cmdCancel acts as the Next button and reads "&Finish" only on the last step, so
                ' this branch is the save-and-close path.
                If cmdCancel.Text = "&Finish" Then
                    CurrentStep = TotalSteps
                    mintReportIndex = CType(Replace(_reportSelection.ReportKey, "Report", ""), Int16)
                    ' LockWindowUpdate freezes redrawing of the form while the buttons are
                    ' disabled and the frames hidden, and the call with 0 releases it. cmdCancel
                    ' stays disabled after the save, while cmdOK and cmdClose are re-enabled
                    ' below.
                    ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32)
                    cmdOK.Enabled = False
                    cmdClose.Enabled = False
                    cmdCancel.Enabled = False
                    frFolders.Visible = False
                    frSelectAccounts.Visible = False
                    ReportHelpers.LockWindowUpdate(0)
                    mintReportIndex = CType(Replace(_reportSelection.ReportKey, "Report", ""), Int16)
                    If (mintReportIndex > 200 And mintReportIndex < 300) Then
                        If mintReportIndex > 220 Then
                            ' Only account-based reports (above 220) save an account list. The
                            ' text after the first backslash of the first selected controller is
                            ' passed along, so "CORP\DC01" becomes "DC01". If the dc node has no
                            ' children, no account list is saved.
                            If Not tvwSelected.Nodes("dc").FirstNode Is Nothing Then
                                FirstNodeText = tvwSelected.Nodes("dc").FirstNode.Text
                                If InStr(FirstNodeText, "\") <> 0 Then
                                    FirstNodeText = Mid(FirstNodeText, InStr(FirstNodeText, "\") + 1)
                                End If
                                Call ReportHelpers.SaveAccountsListBR(grdSelectedAccounts, String.Empty, _reportSelection.ReportKey, FirstNodeText, StartupModule.GObj_DataHandler.DbName("Reports"), "")
                            End If
                        End If
                        ' This runs before CommitFolderSelection and writes trimmed " (All
                        ' Shares)" entries back into the grid, so the committed folder list
                        ' receives the trimmed paths.
                        Call SaveSharedFoldersToReport(grdFolders, _reportSelection.ReportKey, _selectedShares, StartupModule.GObj_DataHandler.DbName("Reports"))
                        ' When the user filter is unchecked, FilterConditions is cleared, so
                        ' neither the saved options nor _reportSelection carry an old filter.
                        If chkFilterUsers.Checked = False Then
                            FilterConditions = String.Empty
                        End If

                        ' Options are stored per report key in the reports database. The fixed
                        ' "Y", empty strings and False fill parameters that have no control on
                        ' this form.
                        ReportHelpers.SaveFolderPermBuiltinReportLevelOptions(StartupModule.GObj_DataHandler.DbName("Reports"), _reportSelection.ReportKey, chkHideIdenticalPermissions.CheckState = CheckState.Checked, "", chkIncludeMembership.CheckState = CheckState.Checked, chkIncludeSID.CheckState = CheckState.Checked, "Y", "Y", "", "", "", "", "", False, "", "", "", False, chkExcludeInheritance.CheckState = CheckState.Checked, FilterConditions, CustomFields, chkIncludeMember.CheckState = CheckState.Checked, UnknownAccounts, DisabledAccounts, ExpiredAccounts, chkIncludefilesOwner.CheckState = CheckState.Checked)
                        ' CommitFolderSelection closes the form only when at least one folder row
                        ' exists. Otherwise it shows a message, and the buttons re-enabled below
                        ' stay usable.
                        CommitFolderSelection(_reportSelection.ReportKey, grdFolders)
                    End If
                    cmdOK.Enabled = True
                    cmdClose.Enabled = True
                    ' Exiting here skips the step dispatch below, which only handles moving
                    ' between steps.
                    _isSearching = False
                    Exit Sub
                End If

                If _reportSelection.ReportKey <> "" Then
                    mintReportIndex = CType(Replace(_reportSelection.ReportKey, "Report", ""), Int16)
                End If

                ' Step 1 shows only the report selection frame. cmdOK is disabled here and is
                ' enabled again from step 2, unless input comes from the action pane.
                If CurrentStep = 1 Then
                    fraReportSelection.Visible = True
                    frUserListServerSelection.Visible = False
                    frSelectAccounts.Visible = False
                    frShareListServerSelection.Visible = False
                    frFolders.Visible = False
                    cmdOK.Enabled = False
                ElseIf CurrentStep = 2 Then
                    If (mintReportIndex > 200 And mintReportIndex < 300) Then
                        ' A server tree is filled from the domain list when it is empty, or when
                        ' _isLoading marks the first visit after a report was chosen, so a newly
                        ' chosen report starts with a fresh tree. The user tree is only filled for
                        ' account-based reports.
                        If mintReportIndex > 220 AndAlso (tvwUserListServers.Nodes.Count = 0 Or (Not tvwUserListServers.Nodes.Count = 0 And _isLoading)) Then
                            Call ReportHelpers.FillTreeWithDomains(Me.tvwUserListServers, False, False, "computers", False)
                        End If
                        If tvwSharedFolderListServers.Nodes.Count = 0 Or (Not tvwSharedFolderListServers.Nodes.Count = 0 And _isLoading) Then
                            Call ReportHelpers.FillTreeWithDomains(Me.tvwSharedFolderListServers, False, False, "computers", False)
                        End If
                        ' _isLoading triggers a one-time reset. It reads the object type from the
                        ' report key, checks "hide identical" by default, and matches the checkbox
                        ' text to folders or files. It also clears the selection trees, grids and
                        ' account-type filters. Setting _isLoaded here arms the memory warning on
                        ' finish.
                        If _isLoading Then
                            ObjectType = ReportHelpers.GetPermReportObjectTypeForID(_reportSelection.ReportKey)
                            chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked
                            _isLoaded = True
                            If ObjectType = NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum.ObjectTypeFolders Then
                                chkHideIdenticalPermissions.Text = "&Do not display folders that have the same permissions as the parent folder"
                            ElseIf ObjectType = NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles Then
                                chkHideIdenticalPermissions.Text = "&Do not display files that have the same permissions as the parent folder"
                            End If
                            If _selectedShares Is Nothing Then
                                _selectedShares = New Collection
                            End If

                            InitializeServerTree(tvwSelected)
                            Call InitializeFolderListView(grdFolders, False)
                            lvwAccountsList.Items.Clear()
                            grdSelectedAccounts.Rows.Clear()
                            chkUser.CheckState = System.Windows.Forms.CheckState.Checked
                            chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Checked
                            chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Checked
                            ' Check for Database connection
                            USERDB = StartupModule.GObj_DataHandler.DbName("Enumerator")
                            ' Dir with the Hidden, System and ReadOnly attributes returns an empty
                            ' string when the enumerator database file is not found, and CheckDb
                            ' is then asked to prepare it.
                            If Not (Len(Dir(USERDB, FileAttribute.Hidden + FileAttribute.System + FileAttribute.ReadOnly)) > 0) Then
                                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
                            End If
                        End If
                    End If
                    ' Next is enabled only when the selection tree has at least one controller
                    ' (accounts path) or share (shares path) chosen. GetNodeCount(False) counts
                    ' direct children only.
                    If (mintReportIndex > 200 And mintReportIndex < 300) Then
                        If mintReportIndex > 220 Then
                            cmdCancel.Enabled = tvwSelected.Nodes("dc").GetNodeCount(False) > 0
                            frUserListServerSelection.Visible = True
                            frShareListServerSelection.Visible = False
                        Else
                            cmdCancel.Enabled = tvwSelected.Nodes("shares").GetNodeCount(False) > 0
                            frShareListServerSelection.Visible = True
                            frUserListServerSelection.Visible = False
                        End If
                    End If
                    frFolders.Visible = False
                    frSelectAccounts.Visible = False
                    fraReportSelection.Visible = False
                    ' When input comes from the action pane, cmdOK stays disabled at step 2.
                    If IsInputFromActionPane Then
                        cmdOK.Enabled = False
                    Else
                        cmdOK.Enabled = True
                    End If
                    ' If step 2 is already the last step, _isLoading is cleared and the button
                    ' becomes Finish.
                    If CurrentStep = TotalSteps Then
                        _isLoading = False
                        cmdCancel.Text = "&Finish"
                    End If
                ElseIf CurrentStep = 3 Then
                    If _reportSelection.ReportKey <> "" Then
                        mintReportIndex = CType(Replace(_reportSelection.ReportKey, "Report", ""), Int16)
                    End If
                    If (mintReportIndex > 200 And mintReportIndex < 300) Then
                        If mintReportIndex > 220 Then
                            ' At step 3, the first controller's text loses everything up to its
                            ' first backslash, or only its first character when it has none. So
                            ' "CORP\DC01" gives "DC01" and "xDC01" gives "DC01".
                            If Not tvwSelected.Nodes("dc").FirstNode Is Nothing Then
                                FirstNodeText = tvwSelected.Nodes("dc").FirstNode.Text
                                If InStr(FirstNodeText, "\") <> 0 Then
                                    FirstNodeText = Mid(FirstNodeText, InStr(FirstNodeText, "\") + 1)
                                Else
                                    FirstNodeText = Mid(FirstNodeText, 2)
                                End If
                            End If
                            Cursor.Current = Cursors.WaitCursor
                            ' Enumeration is prepared only when a selected controller lacks a
                            ' status row for "Reports-Enumeration-UserGroups". The IIf passes
                            ' DbName for an Access back end and SingleSQLDbName otherwise.
                            If AnyNodeMissingStatus(tvwSelected.Nodes("dc"), "Reports-Enumeration-UserGroups", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                                If tvwSelected.Nodes("dc").FirstNode IsNot Nothing Then
                                    PrepareUserGroupEnumeration()
                                End If
                            End If
                            ' BuildAccountFilter fills the account list from the enumerator
                            ' database for the first controller. Next depends on
                            ' grdSelectedAccounts already having rows.
                            BuildAccountFilter(lvwAccountsList, FirstNodeText, StartupModule.GObj_DataHandler.DbName("Enumerator"))
                            Cursor.Current = Cursors.Default
                            If grdSelectedAccounts.Rows.Count > 0 Then
                                cmdCancel.Enabled = True
                            Else
                                cmdCancel.Enabled = False
                            End If
                        Else
                            Cursor.Current = Cursors.WaitCursor
                            ' On the shares path, CollectSelectedShares2 runs when any selected
                            ' share lacks a status row. Then grdFolders is reloaded from the
                            ' enumerator database using _selectedShares, and Next is enabled only
                            ' when a shared folder is selected in that grid.
                            If AnyNodeMissingStatus(tvwSelected.Nodes("shares"), "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                                CollectSelectedShares2()
                            End If
                            LoadSharesFromDatabase(grdFolders, StartupModule.GObj_DataHandler.DbName("Enumerator"), _selectedShares)
                            UpdateControlStates()
                            cmdCancel.Enabled = ReportHelpers.IsAnySharedFolderSelectedInListviewBR(grdFolders)
                            Cursor.Current = Cursors.Default
                        End If
                    End If
                    ' After this, step 3 no longer counts as a first visit, so returning to step 2
                    ' refills a tree only if it is empty.
                    _isLoading = False
                    frUserListServerSelection.Visible = False
                    frShareListServerSelection.Visible = False
                    fraReportSelection.Visible = False
                    ' Index 100, or any index from 200 up, passes on, while 101 to 199 leave the
                    ' Select without showing a frame. Above 220 the account frame is shown,
                    ' otherwise the folder frame, so 221 shows accounts and 210 shows folders.
                    Select Case mintReportIndex
                        Case Is >= 100
                            If mintReportIndex > 100 And mintReportIndex < 200 Then
                                Exit Select
                            End If
                            If mintReportIndex > 220 Then
                                frSelectAccounts.Visible = True
                                frFolders.Visible = False
                            Else
                                frFolders.Visible = True
                                frSelectAccounts.Visible = False
                            End If
                    End Select
                ElseIf CurrentStep = 4 Then
                    ' At step 4, only account-based reports show a frame: share server selection.
                    ' Next then needs at least one share under the shares node.
                    frUserListServerSelection.Visible = False
                    frSelectAccounts.Visible = False
                    frFolders.Visible = False
                    fraReportSelection.Visible = False
                    If mintReportIndex > 200 And mintReportIndex < 300 Then
                        If mintReportIndex > 220 Then
                            cmdCancel.Enabled = tvwSelected.Nodes("shares").GetNodeCount(False) > 0
                            frShareListServerSelection.Visible = True
                        End If
                    End If
                ElseIf CurrentStep = 5 Then
                    If mintReportIndex > 200 And mintReportIndex < 300 Then
                        If mintReportIndex > 220 Then
                            ' Step 5 repeats the step 3 share loading for account-based reports
                            ' and then shows the folder frame.
                            Cursor.Current = Cursors.WaitCursor
                            If AnyNodeMissingStatus(tvwSelected.Nodes("shares"), "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))) Then
                                CollectSelectedShares2()
                            End If
                            LoadSharesFromDatabase(grdFolders, StartupModule.GObj_DataHandler.DbName("Enumerator"), _selectedShares)
                            UpdateControlStates()
                            cmdCancel.Enabled = ReportHelpers.IsAnySharedFolderSelectedInListviewBR(grdFolders)
                            Cursor.Current = Cursors.Default
                            Me.frUserListServerSelection.Visible = False
                            Me.frShareListServerSelection.Visible = False
                            Me.frSelectAccounts.Visible = False
                            Me.fraReportSelection.Visible = False
                            Me.frFolders.Visible = True
                        End If
                    End If
                End If
                ' cmdCancel reads "&Finish" whenever the shown step is the last, which is the
                ' condition the save branch at the top tests.
                If CurrentStep = TotalSteps Then
                    cmdCancel.Text = "&Finish"
                End If
            Catch ex As Exception
                ' Any exception, including a report key that is not numeric after "Report" is
                ' removed, is logged with the VB Err values, and the rest of this call is skipped.
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "ToggleFrame_12_5_5_2010")
            End Try
        End Sub

        ''' <summary>
        ''' Rewrites the tblSharedFoldersList rows for one report. Existing rows for the report ID
        ''' are deleted first. Each folder row in the grid then becomes one record with its server
        ''' name, path, subfolder options from the matching SharedFolderInfo, domain, and a flag for
        ''' a whole-server entry. Under On Error Resume Next, errors do not stop the loop.
        ''' </summary>
        Private Sub SaveSharedFoldersToReport(ByRef objReports As System.Windows.Forms.DataGridView, ByRef strID As String, ByRef objSoftwarCol As Collection, ByRef strUserDB As String)
            On Error Resume Next
            Dim blnEnumerateShare As Boolean
            Dim lngI As Short
            Dim rs1 As Object = Nothing
            Dim objShareFolderInfo As SharedFolderInfo
            Dim strServerName As String = Nothing
            Dim columnNames As String()
            Dim DomainName As String
            ReportHelpers.DeleteTableRows("tblSharedFoldersList", strUserDB, "[ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strID))
            Dim oConnection As System.Object
            oConnection = CreateObject("ADODB.Connection")
            If ReportHelpers.OpenConnection(oConnection, strUserDB) Then
                rs1 = CreateObject("ADODB.Recordset")
                ' The "where 1=2" query returns no rows but gives an updatable recordset with the
                ' table's columns, which AddNew uses to insert records.
                If ReportHelpers.OpenRecordSet(rs1, "Select * from [tblSharedFoldersList] where 1=2", oConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) Then
                    For lngI = 0 To objReports.Rows.Count - 1
                        ' Err is cleared for each row so an error from an earlier row does not
                        ' cause this row to be skipped.
                        Err.Clear()
                        ' The placeholder row that invites adding a server is not a folder and is
                        ' skipped.
                        If objReports.Rows(lngI).Cells(0).Value = "Click here to add server or shared folder" Then
                            Continue For
                        End If
                        ' Whole-server entries are shown with " (All Shares)". The text before "("
                        ' is trimmed and written back to the grid cell, so "\\SRV01 (All Shares)"
                        ' becomes "\\SRV01", and that value is the key used for the collection
                        ' lookup below.
                        If objReports.Rows(lngI).Cells(0).Value.Contains(" (All Shares)") Then
                            columnNames = objReports.Rows(lngI).Cells(0).Value.Split("(")
                            objReports.Rows(lngI).Cells(0).Value = columnNames(0).Trim
                        End If

                        ' Looking up a key that is not in the collection raises an error, which
                        ' Resume Next turns into a nonzero Err.Number, so rows without a
                        ' SharedFolderInfo are not written.
                        objShareFolderInfo = CType(objSoftwarCol(objReports.Rows(lngI).Cells(0).Value), SharedFolderInfo)
                        If Err.Number = 0 Then
                            rs1.AddNew()
                            ' When GetComputerNameFromUncPath returns True, the server name is the
                            ' text between the leading "\\" and the next backslash. For
                            ' "\\SRV01\Data", InStr gives 8, so Mid from 3 for 5 characters yields
                            ' "SRV01". Otherwise the whole entry, minus its leading backslashes,
                            ' is the server name and IsEnumerateShare is set.
                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(objReports.Rows(lngI).Cells(0).Value, strServerName) Then
                                strServerName = Mid(objReports.Rows(lngI).Cells(0).Value, 3, InStr(3, objReports.Rows(lngI).Cells(0).Value, "\") - 3)
                            Else
                                strServerName = objReports.Rows(lngI).Cells(0).Value
                                strServerName = strServerName.TrimStart("\"c)
                                blnEnumerateShare = True
                            End If

                            ' The row's Tag carries the domain name along with a marker string,
                            ' and the marker is removed before saving.
                            DomainName = objReports.Rows(lngI).Tag
                            DomainName = DomainName.Replace("*$^&@", "")

                            rs1("ServerName") = strServerName
                            rs1("Folder Path") = objReports.Rows(lngI).Cells(0).Value
                            rs1("Include subFolders") = objShareFolderInfo.IncludeSubFolders
                            rs1("Folder Level") = objShareFolderInfo.SubFolderLevel
                            rs1("ReportID") = strID
                            rs1("DomainName") = DomainName
                            rs1("IsEnumerateShare") = blnEnumerateShare
                            rs1.Update()
                            ' The flag is reset after each record so a server entry does not mark
                            ' the rows that follow.
                            blnEnumerateShare = False
                        End If
                    Next
                    ReportHelpers.CloseRecordset(rs1, True)
                End If
                ReportHelpers.CloseConnection(oConnection)
            End If
            Exit Sub
        End Sub

        ''' <summary>
        ''' Copies the folder grid and report options into _reportSelection and closes the form when
        ''' at least one folder is present. With none, it only shows a message and the wizard stays
        ''' open. Errors are logged and then go to the same cleanup, which restores the cursor and
        ''' releases any window-update lock.
        ''' </summary>
        Private Sub CommitFolderSelection(ByRef strID As String, ByRef objCol As DataGridView)
            On Error GoTo ErrorCatch

            Dim objCtr As Short
            Dim intRowsSelected As Integer
            Dim arrSharedFolderList() As Object = Nothing
            Me.Refresh()
            Cursor.Current = Cursors.WaitCursor
            intRowsSelected = 0
            For objCtr = 0 To objCol.Rows.Count - 1
                If objCol.Rows(objCtr).Cells(0).Value = "Click here to add server or shared folder" Then
                    Continue For
                End If
                intRowsSelected = intRowsSelected + 1
                ' Each non-placeholder row grows the array by one with ReDim Preserve, and the
                ' upper bound equals the count. After two folders the paths sit in slots 0 and 1
                ' and slot 2 stays Nothing, while SharedFolderCounter gives the real count.
                ReDim Preserve arrSharedFolderList(intRowsSelected)
                arrSharedFolderList(intRowsSelected - 1) = objCol.Rows(objCtr).Cells(0).Value
            Next
            _reportSelection.IncludeMembership = IIf(chkIncludeMembership.Checked, True, False)
            _reportSelection.IncludeSID = IIf(chkIncludeSID.Checked, True, False)
            _reportSelection.ExcludeInheritance = IIf(chkExcludeInheritance.Checked, True, False)
            _reportSelection.FilterConditions = FilterConditions
            _reportSelection.UnknownAccounts = UnknownAccounts
            _reportSelection.DisabledAccounts = DisabledAccounts
            _reportSelection.ExpiredAccounts = ExpiredAccounts
            _reportSelection.IncludeMember = IIf(chkIncludeMember.Checked, True, False)
            _reportSelection.IncludefilesOwner = IIf(chkIncludefilesOwner.Checked, True, False)

            ' Each checked option appends ", " plus its columns; for example, SID and membership
            ' on an empty list give ", [SID], [Member of]". CustomFields is restored afterwards, so
            ' the text does not grow from call to call.
            Dim strBaseFields As String = CustomFields
            If chkIncludeSID.Checked Then
                CustomFields = CustomFields & ", "
                CustomFields = CustomFields & "[SID]"
            End If
            If chkIncludeMember.Checked Then
                CustomFields = CustomFields & ", "
                CustomFields = CustomFields & "[Members], [Member Type], [Sub-Group Members]"
            End If
            If chkIncludeMembership.Checked Then
                CustomFields = CustomFields & ", "
                CustomFields = CustomFields & "[Member of]"
            End If
            _reportSelection.CustomFields = CustomFields
            CustomFields = strBaseFields
            ' IsDialogCancelled is set False only on this path, so finishing with no folders
            ' leaves it unchanged.
            If intRowsSelected > 0 Then
                _reportSelection.SharedFolderCounter = intRowsSelected
                _reportSelection.GroupsRequired = False
                _reportSelection.SharedFolderList = arrSharedFolderList
                _reportSelection.IsDialogCancelled = False
                ReportHelpers.LockWindowUpdate(0)
                Me.Close()
            Else
                MessageBox.Show("Select atleast one shared Folder", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
CleanUp:

            ' Erase only sets the local variable to Nothing, so the array already stored in
            ' SharedFolderList is unaffected.
            If Not IsNothing(arrSharedFolderList) Then Erase arrSharedFolderList

            Cursor.Current = Cursors.Default
            ReportHelpers.LockWindowUpdate(0)
            Exit Sub
ErrorCatch:
            mGlob.WriteToLog(Err.Number, Err.Description, "frmBRWizardForPermission", "PrepareFolderPermissionsReport")
            Resume CleanUp
        End Sub

        ''' <summary>
        ''' Returns True as soon as one child of siteNode has no row in the status table for the
        ''' given report name and computer. It returns False when every child has a row or the node
        ''' has no children. The report name keeps only the text after its first hyphen, so
        ''' "Reports-Enumeration-Shares" becomes "Enumeration-Shares".
        ''' </summary>
        Private Function AnyNodeMissingStatus(ByRef siteNode As System.Windows.Forms.TreeNode, ByRef strReportName As String, ByRef strReportConnection As String) As Boolean
            Dim myNode As System.Windows.Forms.TreeNode
            Dim strReportFullName As String
            Dim strComputerName As String = String.Empty
            Dim blVal As Boolean = False
            Dim rs1 As String = String.Empty
            strReportFullName = Mid(strReportName, InStr(strReportName, "-") + 1)
            If siteNode.GetNodeCount(False) > 0 Then
                myNode = siteNode.FirstNode
                Do While Not myNode Is Nothing
                    ' The computer name is the node text after its first backslash, or the text
                    ' minus its first character when there is no backslash. Src is matched against
                    ' "\\" plus that name.
                    If InStr(myNode.Text, "\") <> 0 Then
                        strComputerName = Mid(myNode.Text, InStr(myNode.Text, "\") + 1)
                    Else
                        strComputerName = Mid(myNode.Text, 2)
                    End If
                    ' Access queries tblStatus directly, while SQL Server queries BRtblStatus with
                    ' the prefix returned by GetSQLTablesName.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        rs1 = "Select * from tblStatus where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strComputerName) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportFullName)
                    ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                        rs1 = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "BRtblStatus] where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strComputerName) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportFullName)
                    End If
                    ' HasData runs the query against the given connection string, and the first
                    ' source without a row ends the loop.
                    If Not ReportHelpers.HasData(rs1, strReportConnection) Then
                        blVal = True
                        Exit Do
                    End If
                    myNode = myNode.NextNode
                Loop
            End If
            AnyNodeMissingStatus = blVal
        End Function

        ''' <summary>
        ''' Collects the selected domain controllers and makes sure the enumerator database is ready
        ''' </summary>
        Private Sub PrepareUserGroupEnumeration()
            Dim i As Short
            Dim objEnum As NTFSChangeAuditorAnalyser.Enumerator
            Dim objDCNode As System.Windows.Forms.TreeNode
            Dim strComputerName As String
            Dim myNode As System.Windows.Forms.TreeNode
            Dim arrDCs() As String = Nothing
            ' GStr_Resource and GStr_Tab on the shared data handler are set to the reports
            ' user-group enumeration, and the same handler is assigned to the Enumerator.
            StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
            StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            objEnum = New NTFSChangeAuditorAnalyser.Enumerator
            objEnum.GObj_DataHandler = StartupModule.GObj_DataHandler
            objDCNode = tvwSelected.Nodes("dc")
            If Not objDCNode Is Nothing Then
                If objDCNode.GetNodeCount(False) > 0 Then
                    ' arrDCs is sized to the number of selected controllers. With none, it stays
                    ' Nothing and the loop below does not run, because FirstNode is Nothing.
                    ReDim arrDCs(objDCNode.GetNodeCount(False) - 1)
                End If
                i = 0
                myNode = objDCNode.FirstNode
                Do While Not myNode Is Nothing
                    ' Each controller name keeps only the text after its first backslash, so
                    ' "CORP\DC01" is stored as "DC01".
                    strComputerName = myNode.Text
                    If InStr(strComputerName, "\") <> 0 Then
                        strComputerName = Mid(strComputerName, InStr(strComputerName, "\") + 1)
                    End If
                    arrDCs(i) = strComputerName
                    myNode = myNode.NextNode
                    i = i + 1
                Loop
                ' The enumerator store is checked as a database for Access and as tables for SQL
                ' Server. Any other back end skips the check.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    StartupModule.GObj_DataHandler.CheckDb("Enumerator")
                ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                    StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                End If
            End If
            objEnum = Nothing
            Erase arrDCs
        End Sub

    End Class
End Namespace
