' Saves per-folder sub-folder level options for a report and handles clicks and keys in the
' wizard's folder and account grids. The two save routines first delete the report's existing
' rows. They then open an empty recordset only to get its columns and walk FolderGridView,
' skipping the placeholder row. Each remaining row's grid text is the key to its SharedFolderInfo,
' and each row found becomes one appended record. The click handlers open dialogs that edit or add
' those SharedFolderInfo entries, or start a background collection through objStatusUpdater using
' SelectionTree. The grid text and the SharedFolders keys must stay in step, because saving finds
' entries by the cell value.
#Region "Imports Directives"
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

#End Region


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmSVWizard
    Inherits System.Windows.Forms.Form

#Region "Variable Declaration"
#End Region

#Region "SaveFolderLevelOptions"
    ''' <summary>
    ''' Writes one tblVulnerabilitiesFolderLevels record per grid folder for LastReportID.
    ''' ADConnectionManager.BackEndDatabase chooses between the Access helpers (ADODB created here)
    ''' and the SQL helpers for delete, open and close. Only SharedFoldersList, DBPath, LastReportID
    ''' and BackEndTablePath are read in this body.
    ''' </summary>
    Private Sub SaveFolderLevelOptions(ByVal DBPath As String, ByVal LastReportID As String, ByVal BackEndTablePath As String, ByRef ReportSpecificAccessControlList As Boolean, ByRef ReportReadOnlyDirectory As Boolean, ByRef ReportDisabledAuditLogs As Boolean, ByRef ReportDisabledInheritance As Boolean, ByRef ExcessivePermissionThreshold As Integer, ByRef ExcludeFolders As String, ByRef SharedFoldersList As Microsoft.VisualBasic.Collection)

        ' A run-time error anywhere below jumps to Err_Label, which logs it and resumes at
        ' Dispose_Label to release whatever was opened. An error inside the loop therefore ends
        ' the loop, and rows after the failing one are not written.
        On Error GoTo Err_Label

        Dim DBConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim blnConnection As Boolean
        Dim strIncludeUpto As String = String.Empty
        Dim strIncludeOnlyOn As String = String.Empty
        Dim strIncludeAfter As String = String.Empty
        Dim strIncludeLeafNodes As String = String.Empty
        Dim strSuffixValue As String = String.Empty
        Dim tbnRowCounter As Integer
        Dim intSubFolderLevel As Integer
        Dim blnColData() As String


        Dim objSharedFolderInfo As SharedFolderInfo

        blnConnection = False

        ' Holds whether the empty recordset opened. The loop and its close run only when it is
        ' True.
        Dim IsAlancked As Boolean = False

        ' Both the database path and the report ID must be non-empty by mGlob.ISEmpty. Otherwise
        ' nothing is deleted or written, and control falls through to Dispose_Label with both
        ' objects still Nothing.
        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(DBPath) = False And NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(LastReportID) = False Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' Existing rows for this report are removed first, so saving again replaces the
                ' folder list instead of adding duplicates. The ReportID literal is wrapped by
                ' mGlob.Quotes.
                Call ReportHelpers.DeleteTableRows("[tblVulnerabilitiesFolderLevels]", DBPath, "[ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(LastReportID))

                DBConnection = CreateObject("ADODB.Connection")
                blnConnection = ReportHelpers.OpenConnection(DBConnection, DBPath)
            Else
                ' The SQL table name joins the GetSQLTablesName prefix, BackEndTablePath and the
                ' base name. A prefix P and a path B give [PBtblVulnerabilitiesFolderLevels].
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & BackEndTablePath & "tblVulnerabilitiesFolderLevels]", DBPath, "[ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(LastReportID))
                blnConnection = ReportHelpers.OpenDBConnectionEx(DBConnection, DBPath)
            End If


            'Check Connection
            If blnConnection = True Then

                'Open RecordSet
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRecordSet = CreateObject("ADODB.Recordset")
                    ' WHERE 1=2 matches no rows. The recordset only supplies the column layout for
                    ' AddNew, so no existing data is loaded.
                    IsAlancked = ReportHelpers.OpenRecordSet(objRecordSet, "SELECT * FROM [tblVulnerabilitiesFolderLevels] WHERE 1=2", DBConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    IsAlancked = mGlob.OpenRecordsetEx(DBConnection, objRecordSet, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & BackEndTablePath & "tblVulnerabilitiesFolderLevels] WHERE 1=2")
                End If

                If IsAlancked = True Then
                    For tbnRowCounter = 0 To FolderGridView.Rows.Count - 1
                        ' Resets the error state so the Err.Number test below reflects only this
                        ' row.
                        Err.Clear()

                        ' Skips the placeholder row that opens the add dialog, because it has no
                        ' SharedFolderInfo entry.
                        If FolderGridView.Rows(tbnRowCounter).Cells(0).Value = "Click here to add server or shared folder" Then
                            Continue For
                        End If

                        ' Splits on the first "(" and trims the result. For example, "\\srv (All
                        ' Shares)" becomes "\\srv", and "\\srv\a(b) (All Shares)" becomes
                        ' "\\srv\a". The trimmed text is written back into the grid cell, so the
                        ' display changes and the shortened text becomes the lookup key.
                        If FolderGridView.Rows(tbnRowCounter).Cells(0).Value.Contains(" (All Shares)") Then
                            blnColData = FolderGridView.Rows(tbnRowCounter).Cells(0).Value.Split("(")
                            FolderGridView.Rows(tbnRowCounter).Cells(0).Value = blnColData(0).Trim
                        End If

                        ' The grid text must match a key in SharedFoldersList. A row with an
                        ' unknown key is skipped and the remaining rows are still saved.
                        If Not SharedFoldersList.Contains(FolderGridView.Rows(tbnRowCounter).Cells(0).Value) Then Continue For
                        ' DirectCast needs the stored item to be a SharedFolderInfo. Any other
                        ' type raises an error that goes to Err_Label.
                        objSharedFolderInfo = DirectCast(SharedFoldersList.Item(FolderGridView.Rows(tbnRowCounter).Cells(0).Value), SharedFolderInfo)

                        ' The four include flags are stored as the text "True" or "False", not as
                        ' booleans.
                        strIncludeUpto = IIf(objSharedFolderInfo.SubFolderLevelUpto = True, "True", "False")
                        strIncludeOnlyOn = IIf(objSharedFolderInfo.SubFolderLevelOnly = True, "True", "False")
                        strIncludeAfter = IIf(objSharedFolderInfo.SubFolderLevelAfter = True, "True", "False")
                        strIncludeLeafNodes = IIf(objSharedFolderInfo.SubFolderLevelLeafNodes = True, "True", "False")
                        intSubFolderLevel = objSharedFolderInfo.SubFolderLevelVulnerabilities
                        strSuffixValue = objSharedFolderInfo.SuffixValue

                        If Err.Number = 0 Then
                            ' Records are added and updated one at a time, so each row committed
                            ' before a later failure stays written.
                            objRecordSet.AddNew()
                            ' The saved Folder Path is the grid text after any " (All Shares)"
                            ' suffix was removed above.
                            objRecordSet("Folder Path") = FolderGridView.Rows(tbnRowCounter).Cells(0).Value
                            objRecordSet("ReportID").Value = LastReportID
                            objRecordSet("Include Upto") = strIncludeUpto
                            objRecordSet("Include OnlyOn") = strIncludeOnlyOn
                            objRecordSet("Include After") = strIncludeAfter
                            objRecordSet("Include LeafNodes") = strIncludeLeafNodes
                            objRecordSet("Sub-Folder Levels") = intSubFolderLevel
                            objRecordSet("Suffix Value") = strSuffixValue
                            objRecordSet.Update()
                        End If
                    Next

                    ' After this block, execution falls into Dispose_Label, which repeats the
                    ' close for any object still not Nothing.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseRecordset(objRecordSet, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRecordSet)
                    End If

                End If

                'Close DB Connection
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseConnection(DBConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(DBConnection)
                End If


            End If
        End If

' Reached both by falling through on success and by Resume from Err_Label. The Nothing checks let
' cleanup skip objects that were never created.
Dispose_Label:
        If Not objRecordSet Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseRecordset(objRecordSet, True)
            Else
                ReportHelpers.CloseRecordsetEx(objRecordSet)
            End If

        End If

        If Not DBConnection Is Nothing Then

            'Close DB Connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseConnection(DBConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(DBConnection)
            End If

        End If


        ' Keeps the success path from running into the logging block.
        Exit Sub
Err_Label:
        ' The log names the routine SaveFolderLevelOptionsForSecurityVulnerabilities, not the
        ' Sub's own name. Search the log for that text.
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "SaveFolderLevelOptionsForSecurityVulnerabilities")
        ' Clears the error and continues at cleanup so the recordset and connection are still
        ' released.
        Resume Dispose_Label
    End Sub
#End Region

#Region "SaveFolderLevelOptionsSql"
    ''' <summary>
    ''' SQL-only variant of SaveFolderLevelOptions that writes SVtblVulnerabilitiesFolderLevels. Its
    ''' table name uses only the GetSQLTablesName prefix; BackEndTablePath is not part of it. The
    ''' row filtering, suffix trimming and record layout match the method above.
    ''' </summary>
    Private Sub SaveFolderLevelOptionsSql(ByVal dbPath As String, ByVal LastReportID As String, ByVal BackEndTablePath As String, ByRef ReportSpecificAccessControlList As Boolean, ByRef ReportReadOnlyDirectory As Boolean, ByRef ReportDisabledAuditLogs As Boolean, ByRef ReportDisabledInheritance As Boolean, ByRef ExcessivePermissionThreshold As Integer, ByRef ExcludeFolders As String, ByRef SharedFoldersList As Microsoft.VisualBasic.Collection)


        On Error GoTo Err_Label
        Dim DBConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim objSharedFolderInfo As SharedFolderInfo
        Dim IncludeUpto As String = String.Empty
        Dim IncludeOnlyOn As String = String.Empty
        Dim IncludeAfter As String = String.Empty
        Dim IncludeLeafNodes As String = String.Empty
        Dim SuffixValue As String = String.Empty

        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(dbPath) = False And NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(LastReportID) = False Then

            ' Deletes the report's previous rows before the connection below is opened, so the
            ' delete happens even if that open fails.
            ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "SVtblVulnerabilitiesFolderLevels]", dbPath, "[ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(LastReportID))
            'Open Database Connection
            If ReportHelpers.OpenDBConnectionEx(DBConnection, dbPath) = True Then
                ' Opens an empty recordset with WHERE 1=2, used only as the target for AddNew.
                If mGlob.OpenRecordsetEx(DBConnection, objRecordSet, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & "SVtblVulnerabilitiesFolderLevels] WHERE 1=2") = True Then
                    Dim gintRowCounter As Integer
                    Dim blnColData() As String
                    Dim dblICA As Integer

                    For gintRowCounter = 0 To FolderGridView.Rows.Count - 1
                        Err.Clear()
                        ' The placeholder row is skipped, as in SaveFolderLevelOptions.
                        If FolderGridView.Rows(gintRowCounter).Cells(0).Value = "Click here to add server or shared folder" Then
                            Continue For
                        End If

                        ' Trims everything from the first "(" and writes the shortened name back
                        ' into the grid cell, as in SaveFolderLevelOptions.
                        If FolderGridView.Rows(gintRowCounter).Cells(0).Value.Contains(" (All Shares)") Then
                            blnColData = FolderGridView.Rows(gintRowCounter).Cells(0).Value.Split("(")
                            FolderGridView.Rows(gintRowCounter).Cells(0).Value = blnColData(0).Trim
                        End If

                        ' A grid row whose text is not a key in SharedFoldersList is skipped
                        ' without a record.
                        If Not SharedFoldersList.Contains(FolderGridView.Rows(gintRowCounter).Cells(0).Value) Then Continue For
                        objSharedFolderInfo = DirectCast(SharedFoldersList.Item(FolderGridView.Rows(gintRowCounter).Cells(0).Value), SharedFolderInfo)

                        IncludeUpto = IIf(objSharedFolderInfo.SubFolderLevelUpto = True, "True", "False")
                        IncludeOnlyOn = IIf(objSharedFolderInfo.SubFolderLevelOnly = True, "True", "False")
                        IncludeAfter = IIf(objSharedFolderInfo.SubFolderLevelAfter = True, "True", "False")
                        IncludeLeafNodes = IIf(objSharedFolderInfo.SubFolderLevelLeafNodes = True, "True", "False")
                        ' dblICA carries the integer sub-folder level written to the "Sub-Folder
                        ' Levels" column.
                        dblICA = objSharedFolderInfo.SubFolderLevelVulnerabilities
                        SuffixValue = objSharedFolderInfo.SuffixValue

                        If Err.Number = 0 Then

                            objRecordSet.AddNew()
                            objRecordSet("Folder Path") = FolderGridView.Rows(gintRowCounter).Cells(0).Value
                            objRecordSet("ReportID").Value = LastReportID
                            objRecordSet("Include Upto") = IncludeUpto
                            objRecordSet("Include OnlyOn") = IncludeOnlyOn
                            objRecordSet("Include After") = IncludeAfter
                            objRecordSet("Include LeafNodes") = IncludeLeafNodes
                            objRecordSet("Sub-Folder Levels") = dblICA
                            objRecordSet("Suffix Value") = SuffixValue
                            objRecordSet.Update()


                        End If

                    Next

                    ReportHelpers.CloseRecordsetEx(objRecordSet)
                End If

                ReportHelpers.CloseDBConnectionEx(DBConnection)
            End If

        End If

' Cleanup chooses its close helpers from BackEndDatabase and runs after both success and logged
' errors.
Dispose_Label:
        ' Close objRecordSet
        If Not objRecordSet Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseRecordset(objRecordSet, True)
            Else
                ReportHelpers.CloseRecordsetEx(objRecordSet)
            End If
        End If

        'Close DB Connection
        If Not DBConnection Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseConnection(DBConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(DBConnection)
            End If
        End If


        Exit Sub
Err_Label:
        ' The logged routine name is SaveFolderLevelOptionsForSecurityVulnerabilitiesSQL.
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "SaveFolderLevelOptionsForSecurityVulnerabilitiesSQL")
        Resume Dispose_Label
    End Sub

#End Region

#Region "SharedFoldersGridCellClick"
    ''' <summary>
    ''' Column 3 opens the folder options dialog for the clicked row. Column 4 removes the row.
    ''' Clicking column 0 of the placeholder row opens the share browser and adds what was picked.
    ''' </summary>
    Private Sub SharedFoldersGridCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles FolderGridView.CellClick

        Dim objSharedFolderInfo As SharedFolderInfo
        Dim strShareName As String = ""
        Dim strIPAddress As String = ""
        Dim objBrowseServer As Object = Nothing

        Try

            ' RowIndex -1 is the header row, so clicks there do nothing.
            If e.RowIndex <> -1 Then

                If e.ColumnIndex = 3 Then

                    If FolderGridView.Rows(e.RowIndex).Cells(0).Value <> "Click here to add server or shared folder" Then

                        strShareName = FolderGridView.Rows(e.RowIndex).Cells(0).Value
                        ' Removes the "(All Shares)" text and trailing spaces, so "\\srv (All
                        ' Shares)" becomes "\\srv" for the lookup.
                        If strShareName.Contains("(All Shares)") Then
                            strShareName = strShareName.Replace("(All Shares)", "")
                            strShareName = strShareName.TrimEnd()
                        End If

                        Try
                            ' Tries the collection key first. If that throws, it scans for a
                            ' matching SharedFolderName. If neither finds the entry,
                            ' objSharedFolderInfo stays Nothing, and the next line throws into the
                            ' outer Catch, which logs it.
                            objSharedFolderInfo = CType(SharedFolders.Item(strShareName), SharedFolderInfo)
                        Catch ex As Exception

                            For Each objFolderInfo As SharedFolderInfo In SharedFolders
                                If objFolderInfo.SharedFolderName = strShareName Then
                                    objSharedFolderInfo = objFolderInfo
                                    Exit For
                                End If
                            Next

                        End Try

                        ' The name is set from the raw cell text, which can still include the
                        ' "(All Shares)" suffix.
                        objSharedFolderInfo.SharedFolderName = FolderGridView.Rows(e.RowIndex).Cells(0).Value
                        objSharedFolderInfo.IncludeSubFolders = FolderGridView.Rows(e.RowIndex).Cells(1).Value

                        ' "All" and "Not Applicable" both mean no specific depth, so the level is
                        ' reset to 0.
                        If FolderGridView.Rows(e.RowIndex).Cells(2).Value = "All" Or FolderGridView.Rows(e.RowIndex).Cells(2).Value = "Not Applicable" Then
                            objSharedFolderInfo.SubFolderLevel = 0
                        End If

                        objSharedFolderInfo.SharedFoldersListCollection = SharedFolders
                        objSharedFolderInfo.SourceSharedFoldersDataGridView = FolderGridView
                        frmSVFolderOptions.SelectedRow = e.RowIndex
                        frmSVFolderOptions.gSharedFolderInfo = objSharedFolderInfo
                        frmSVFolderOptions.ShowDialog()
                        SharedFolders = objSharedFolderInfo.SharedFoldersListCollection

                        ' Resets the default form instance so the next click gets a freshly
                        ' created form.
                        frmSVFolderOptions = Nothing

                    End If

                ElseIf e.ColumnIndex = 4 Then
                    If FolderGridView.Rows(e.RowIndex).Cells(0).Value <> "Click here to add server or shared folder" Then
                        ' Requiring more than one row means the last remaining row is never
                        ' removed.
                        If FolderGridView.Rows.Count > 1 Then
                            FolderGridView.Rows.RemoveAt(e.RowIndex)
                            Call FolderGridView.ClearSelection()
                        End If
                    End If
                ElseIf e.ColumnIndex = 0 And FolderGridView.Rows(e.RowIndex).Cells(0).Value = "Click here to add server or shared folder" Then
                    ' Sets the shared flag before the share browser opens.
                    ReportHelpers.IsInputAlreadyGiven = True
                    Dim objSharesBrowserForm As New frmShareSelection
                    Dim blnRetValue As DialogResult
                    Dim strUNCAddress As String

                    blnRetValue = Nothing
                    frmShareSelection.blnNotEnumerateShare = True
                    Call FolderGridView.ClearSelection()
                    blnRetValue = objSharesBrowserForm.ShowDialog()

                    If blnRetValue = Windows.Forms.DialogResult.OK Then

                        ' Creates the collection on first use, so the add helpers always receive
                        ' one.
                        If IsNothing(SharedFolders) Then SharedFolders = New Microsoft.VisualBasic.Collection

                        ' Index 0 adds a typed UNC path or all shares of a host. Index 1 copies
                        ' the dialog's share grid rows. Index 2 uses the permission tree and index
                        ' 3 the favorites tree, both handed to the background
                        ' CollectSelectedShares through SelectionTree.
                        If objSharesBrowserForm.SelectedButtonIndex = 0 Then


                            'Shares/ Folder UNC Path
                            If objSharesBrowserForm.SpecificSharesRadio.Checked = True Then

                                strUNCAddress = Trim(objSharesBrowserForm.DomainComboBox.Text)

                                ' Rejects a path already in the grid. The Exit Sub still runs the
                                ' Finally block, so button states are refreshed.
                                If ReportHelpers.ListItemPresentBR(FolderGridView, strUNCAddress) = True Then
                                    MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                    Exit Sub
                                Else
                                    ' The dialog's DomainName is passed along with the path. Each
                                    ' row in the branch at 351 passes its row Tag in this
                                    ' position.
                                    AddSharedFolderToListview(FolderGridView, strUNCAddress, SharedFolders, objSharesBrowserForm.DomainName)

                                End If
                            ElseIf objSharesBrowserForm.AllSharesRadio.Checked = True Then

                                AddItemsToListView(objSharesBrowserForm.mHostShareInfo)

                            End If


                        ElseIf objSharesBrowserForm.SelectedButtonIndex = 1 Then

                            Dim objDataGridRow As DataGridViewRow
                            For Each objDataGridRow In objSharesBrowserForm.ShareGrid.Rows
                                AddSharedFolderToListview(FolderGridView, objDataGridRow.Cells(0).Value, SharedFolders, objDataGridRow.Tag)
                            Next

                        ElseIf objSharesBrowserForm.SelectedButtonIndex = 3 Then
                            SelectionTree = objSharesBrowserForm.FavoritesTree
                            ' SelectionTree must be assigned before StartProcess, because the
                            ' collection step reads it.
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                        ElseIf objSharesBrowserForm.SelectedButtonIndex = 2 Then
                            SelectionTree = objSharesBrowserForm.PermissionTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                        End If

                    End If

                    objSharesBrowserForm = Nothing

                    ' Button states are also refreshed again in Finally, including after errors.
                    UpdateButtonStates()

                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "SharedFoldersGridCellClick")
        Finally
            UpdateButtonStates()
        End Try
    End Sub
#End Region

#Region "UsersGridCellClick"
    ''' <summary>
    ''' Column 2 removes an account row. Clicking column 0 of the placeholder row opens user
    ''' selection and adds accounts directly or through the background CollectSelectedUsers.
    ''' </summary>
    Private Sub UsersGridCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles AccountGridView.CellClick

        Dim blnRetValue As DialogResult = Nothing
        Dim objUsersSelectionForm As frmUserSelection
        Dim intIndex As Integer
        Dim strSelectedUser As String

        Try
            If e.RowIndex <> -1 Then

                If e.ColumnIndex = 2 Then
                    If AccountGridView.Rows(e.RowIndex).Cells(0).Value <> "Click here to add user or group accounts" Then
                        ' Requiring more than one row means the last remaining row is never
                        ' removed.
                        If AccountGridView.Rows.Count > 1 Then
                            AccountGridView.Rows.RemoveAt(e.RowIndex)
                        End If

                        If AccountGridView.Rows.Count = 0 Then
                            cmdCancel.Enabled = False
                        End If

                    End If
                ElseIf e.ColumnIndex = 0 And AccountGridView.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then

                    objUsersSelectionForm = New frmUserSelection
                    blnRetValue = objUsersSelectionForm.ShowDialog()


                    If blnRetValue = Windows.Forms.DialogResult.OK Then

                        ' Index 0 copies the selected accounts. Index 2 uses the scan profiles
                        ' tree and index 1 the domain tree, both collected in the background.
                        If objUsersSelectionForm.SelectedButtonIndex = 0 Then
                            For Each dr As DataGridViewRow In objUsersSelectionForm.SelectedAccountsGrid.Rows
                                strSelectedUser = dr.Cells(0).Value
                                ' Each account is checked against the grid before it is added.
                                ' Duplicates get a message and the remaining accounts are still
                                ' processed.
                                If ReportHelpers.ListItemPresentBR(AccountGridView, strSelectedUser) = False Then


                                    intIndex = AccountGridView.Rows.Add()
                                    ' Accounts are stored in lower case. The Remove cell is styled
                                    ' blue and underlined like a link.
                                    AccountGridView.Rows(intIndex).Cells(0).Value = LCase(strSelectedUser)
                                    AccountGridView.Rows(intIndex).Cells(2).Value = "Remove"
                                    AccountGridView.Rows(intIndex).Cells(2).Style.ForeColor = Color.Blue
                                    AccountGridView.Rows(intIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)

                                Else
                                    Call MessageBox.Show(NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strSelectedUser) & " already exists in the list.", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                End If
                            Next


                            Call AccountGridView.ClearSelection()

                        ElseIf objUsersSelectionForm.SelectedButtonIndex = 2 Then
                            SelectionTree = objUsersSelectionForm.ScanProfilesTree
                            ' SelectionTree is assigned first, because CollectSelectedUsers reads
                            ' it.
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                        ElseIf objUsersSelectionForm.SelectedButtonIndex = 1 Then
                            SelectionTree = objUsersSelectionForm.UserDomainTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                        End If

                    End If

                    objUsersSelectionForm = Nothing

                End If

            End If

        Catch ex As Exception
            ' The logged routine name is grdSelectedAccounts_CellContentClick, not this handler's
            ' name.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "grdSelectedAccounts_CellContentClick")
        End Try

    End Sub
#End Region

#Region "OnFolderPathKeyDown"
    Private Sub OnFolderPathKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFolderPath.KeyDown
        ' Enter in the path box runs AddFolder as if cmdAddFolder had been clicked.
        If e.KeyValue = Keys.Enter Then
            AddFolder(cmdAddFolder, New System.EventArgs)
        End If
    End Sub

#End Region

#Region "UpdateAddFolderButtonState"
    Private Sub UpdateAddFolderButtonState(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFolderPath.TextChanged
        ' Enabled only for text with non-space content, so "   " trims to length 0 and disables
        ' the button.
        cmdAddFolder.Enabled = Not (Len(Trim(txtFolderPath.Text)) = 0)
    End Sub
#End Region


#Region "OnDefaultButtonKeyDown"
    Private Sub OnDefaultButtonKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SearchTextBox.KeyDown
        If e.KeyValue = Keys.Enter Then
            ' Enter in the search box runs AddAccount and passes HelpButton as the sender.
            AddAccount(HelpButton, New System.EventArgs)
        End If
    End Sub
#End Region


#Region "ResetGridCursor"
    Private Sub ResetGridCursor(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles FolderGridView.CellMouseLeave
        ' Restores the default cursor whenever the mouse leaves a folder grid cell.
        FolderGridView.Cursor = Cursors.Default
    End Sub
#End Region


End Class
End Namespace
