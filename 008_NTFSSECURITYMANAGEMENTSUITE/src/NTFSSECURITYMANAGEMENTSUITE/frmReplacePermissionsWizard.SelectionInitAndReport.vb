' Restores a saved replace-permissions task into the wizard and runs the replace report from what
' the user has entered. Saved settings come back through ReportHelpers into the permission tree,
' the apply-onto combo box and the report text boxes. For each task, shared-folder rows and host
' names are read from the Access or SQL Server backend, picking the same backend branch at every
' step. User input then flows into a PermissionManagerinfo object that a PermissionAnalyser
' collects from before frmManagerReport shows the result. The account, profile and permission-tree
' handlers keep the grids and checkboxes consistent while the user edits.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.PowerPacks
Imports System.ComponentModel

Imports System.Windows.Forms
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSManagerAnalyser
Imports System.ServiceProcess
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports NtfsSecurityReports
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits Form

    ''' <summary>
    ''' Reads the permission names saved for the report and checks each one in PermissionTree; any
    ''' failure is written to the log rather than raised, so the wizard still opens with whatever
    ''' was selected so far.
    ''' </summary>
    Sub InitializePermissionSelection(ByVal ReportName As String)
        Try
            Dim varSelectedPermissions As String
            Dim varListOFSelectedPermissions As New List(Of String)
            ReportHelpers.GetSelectedPermissionsforReplace(ReportName, varListOFSelectedPermissions)

            For Each varSelectedPermissions In varListOFSelectedPermissions
                SelectPermissions(PermissionTree, varSelectedPermissions)
            Next
            Exit Sub
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "InitializePermissionSelection")
        End Try
    End Sub

    ''' <summary>
    ''' Restores the saved "apply onto" scope and inheritance flag. The combo box is set to the
    ''' item's own casing when the saved text matches case-insensitively; with no match its text is
    ''' left as it was, but InheritCheckBox is set either way.
    ''' </summary>
    Sub InitializeApplyontoSelection(ByVal ReportName As String)
        Dim blnApplyto As Boolean
        Dim varcboApplyto As String
        Dim varApplyto As String = String.Empty
        ReportHelpers.GetSelectedApplyontooptionforReplace(ReportName, varApplyto, blnApplyto)
        For Each varcboApplyto In PrincipalComboBox.Items
            If String.Equals(varcboApplyto, varApplyto, StringComparison.InvariantCultureIgnoreCase) Then
                PrincipalComboBox.Text = varcboApplyto
            End If
        Next
        InheritCheckBox.Checked = blnApplyto
    End Sub

    ''' <summary>
    ''' Shows the report name as fixed, read-only text so the task being edited cannot be renamed
    ''' here, and the description as editable text.
    ''' </summary>
    Sub IntializeReportInfo(ByVal ReportName As String, ByVal ReportDescription As String)
        Try
            TargetTextBox.Text = ReportName
            TargetTextBox.ReadOnly = True
            SourceTextBox.Text = ReportDescription
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "IntializeReportInfo")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the grid with the shared folders saved for a task. The ByRef include flags are
    ''' overwritten by each row, so the caller gets the values of the last row read. On Error Resume
    ''' Next lets a failing statement be skipped, so the cursor and redraw lock are still restored
    ''' at the end.
    ''' </summary>
    Private Sub LoadSharedFoldersForTask(ByRef grdSharesAdd As DataGridView, ByRef strTask As String, ByRef ColList As Collection, ByRef blnIncludeSubfolders As Boolean, ByRef blnIncludeFiles As Boolean)
        On Error Resume Next
        Dim rstSharedfolders As Object = Nothing
        Dim conRatk As Object = Nothing
        Dim strSql As String
        Dim strSharepath As String
        Dim blnResult As Boolean = False
        Dim blnEOF As Boolean
        Dim varTableRes As String = String.Empty
        Dim strPtr As Integer
        Cursor.Current = Cursors.WaitCursor
        ' Redraw of the grid is suspended while rows are added and released by LockWindowUpdate(0)
        ' at the end of the method.
        strPtr = grdSharesAdd.handle.toint32
        ReportHelpers.LockWindowUpdate(strPtr)
        ' Resetting the flag here means the evaluation limit message can appear once per load, not
        ' once per session.
        _evaluationLimitShown = False
        If mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
            _isEvaluationMode = True
        Else
            _isEvaluationMode = False
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            conRatk = VB.CreateObject("ADODB.Connection")
            blnResult = ReportHelpers.OpenConnection(conRatk, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' SQL Server tables carry a per-database prefix from GetTableResName that is put in
            ' front of the table name in the query below.
            blnResult = ReportHelpers.OpenDBConnectionEx(conRatk, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            varTableRes = StartupModule.GObj_DataHandler.GetTableResName("Permission Manager")
        End If
        If blnResult Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rstSharedfolders = VB.CreateObject("ADODB.Recordset")
                strSql = "Select * from [tblReplaceSharedFoldersList] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTask)
                blnResult = ReportHelpers.OpenRecordSet(rstSharedfolders, strSql, conRatk, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strSql = "Select * from [" & varTableRes & "tblReplaceSharedFoldersList] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTask)
                blnResult = mGlob.OpenRecordsetEx(conRatk, rstSharedfolders, strSql)
            End If
            If blnResult Then
                ' Walks the records forward only; the EOF flag is read again after each MoveNext
                ' to end the loop.
                blnEOF = rstSharedfolders.EOF
                Do While blnEOF = False
                    blnIncludeSubfolders = rstSharedfolders.Fields("Include subFolders").Value
                    blnIncludeFiles = rstSharedfolders.Fields("Include Files").Value
                    strSharepath = rstSharedfolders.Fields("Folder Path").Value
                    Dim SharedFolderInfoObject As SharedFolderInfo
                    ' Clears any earlier error before the keyed lookup; a path missing from
                    ' ColList raises an error that On Error Resume Next passes over.
                    Err.Clear()
                    SharedFolderInfoObject = ColList.Item(LCase(strSharepath))
                    ' In evaluation mode only five rows are kept: with seven saved folders, rows
                    ' one to five are added, the message is shown once at the sixth, and the sixth
                    ' and seventh are skipped.
                    If _isEvaluationMode = False Or grdSharesAdd.Rows.Count < 5 Then
                        ' Appending an empty string turns a null DomainName field into an empty
                        ' string before it is stored with the row.
                        AddFolderRowWithTag(grdSharesAdd, strSharepath, rstSharedfolders.Fields("DomainName").Value & "")
                    ElseIf _isEvaluationMode = True And grdSharesAdd.Rows.Count >= 5 Then
                        If _evaluationLimitShown = False Then
                            _evaluationLimitShown = True
                            MsgBox("The Evaluation version only allows to use 5 shared folders", , mVariables.GStr_MsgCap)
                        End If
                    End If
                    rstSharedfolders.movenext()
                    blnEOF = rstSharedfolders.EOF
                Loop
                ' Recordset and connection are closed with the helper that matches the backend
                ' that opened them.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(rstSharedfolders, True)
                Else
                    ReportHelpers.CloseRecordsetEx(rstSharedfolders)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(conRatk)
            Else
                ReportHelpers.CloseDBConnectionEx(conRatk)
            End If
        End If
        ReportHelpers.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub


    ''' <summary>
    ''' Reads the hosts saved for the task under the "Reports-Enumeration-Shares" type, gathers
    ''' domain credentials for each one and hands the whole list to the enumerator to collect shared
    ''' folders.
    ''' </summary>
    Private Sub LoadComputerHostsForTask(ByRef strTaskID As String)
        Dim conRatk As Object = Nothing
        Dim rstHostList As Object = Nothing
        Dim intcnt As Int16
        Dim blnEOF As Boolean
        Dim blnResult As Boolean = False
        Dim varComputerName As String = String.Empty
        Dim strHostnameBrowse As String
        Dim aryComputers() As String = Nothing
        Dim strDomName As String = String.Empty
        Dim varTableRes As String = String.Empty

        Dim allDomainNameAndUserNamePasswordList As New List(Of DomainUserNameandPasswordInfo)
        Dim DomUserInfoObj As DomainUserNameandPasswordInfo
        Dim objAffectedSharesList As NTFSChangeAuditorAnalyser.Enumerator


        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            conRatk = VB.CreateObject("ADODB.Connection")
            blnResult = ReportHelpers.OpenConnection(conRatk, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnResult = ReportHelpers.OpenDBConnectionEx(conRatk, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            varTableRes = StartupModule.GObj_DataHandler.GetTableResName("Permission Manager")
        End If
        ' The enumerator is created before the backend check, so it exists whether or not the
        ' connection opened.
        objAffectedSharesList = New NTFSChangeAuditorAnalyser.Enumerator

        If blnResult = True Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rstHostList = VB.CreateObject("ADODB.Recordset")
                ' Cursor location 3 is the client-side cursor, which makes RecordCount available
                ' for sizing the array below.
                rstHostList.CursorLocation = 3
                blnResult = ReportHelpers.OpenRecordSet(rstHostList, "Select * from [tblReplaceHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskID) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("Reports-Enumeration-Shares"), conRatk, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnResult = mGlob.OpenRecordsetExWithLocation(conRatk, rstHostList, "Select * from [" & varTableRes & "tblReplaceHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskID) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("Reports-Enumeration-Shares"), mGlob.CursorLocationEnum.adUseClient)
            End If
            If blnResult = True Then
                blnEOF = rstHostList.eof
                If blnEOF = False Then
                    ' Points the shared data handler at the Reports resource and shares tab, then
                    ' checks the Enumerator tables for the active backend before enumeration
                    ' starts.
                    StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
                    StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
                    objAffectedSharesList.GObj_DataHandler = StartupModule.GObj_DataHandler
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        StartupModule.GObj_DataHandler.CheckDb("Enumerator")
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                    End If
                    ' Sized from RecordCount so each host has one slot; intcnt starts at -1 and is
                    ' raised before each write, so the first host lands at index 0.
                    ReDim aryComputers(rstHostList.RecordCount - 1)
                End If
                intcnt = -1
                Do While rstHostList.eof = False
                    strHostnameBrowse = String.Empty
                    varComputerName = rstHostList.Fields("Host Name").Value
                    strHostnameBrowse = varComputerName
                    ' A name such as "DOM\SRV1" yields the host "SRV1" here and the domain "DOM"
                    ' below; a name without a backslash is used whole and leaves the domain empty.
                    If InStr(varComputerName, "\") <> 0 Then
                        varComputerName = Mid(varComputerName, InStr(varComputerName, "\") + 1)
                    End If
                    intcnt = intcnt + 1
                    aryComputers(intcnt) = varComputerName
                    strDomName = String.Empty
                    If InStr(strHostnameBrowse, "\") <> 0 Then
                        strDomName = Mid(strHostnameBrowse, 1, InStr(strHostnameBrowse, "\") - 1)
                    End If
                    DomUserInfoObj = New DomainUserNameandPasswordInfo
                    ' The object created just above is replaced by the one returned here, which is
                    ' looked up with the form's window handle and the parsed domain.
                    DomUserInfoObj = ReportHelpers.GetComputerDomainNameUserNamePasswordList(varComputerName, Me.Handle.ToInt32, strDomName)
                    allDomainNameAndUserNamePasswordList.Add(DomUserInfoObj)
                    rstHostList.movenext()
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(rstHostList, True)
                Else
                    ReportHelpers.CloseRecordsetEx(rstHostList)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(conRatk)
            Else
                ReportHelpers.CloseDBConnectionEx(conRatk)
            End If
        End If
        ' blnEOF keeps its initial False when no recordset was opened, so this call also runs in
        ' that case, with the list as it stands.
        If blnEOF = False Then
            objAffectedSharesList.CollectFolderWithDictionary(allDomainNameAndUserNamePasswordList, False)
        End If
        objAffectedSharesList = Nothing
        aryComputers = Nothing
    End Sub

    ''' <summary>
    ''' Fills SourceComboBox with the saved share profiles before the base OnLoad raises Load, so
    ''' Load handlers see the list already filled.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Call ReportHelpers.LoadSavedShareProfiles(SourceComboBox)
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Builds the replace request from the grids, list view and option controls, runs the analyser
    ''' under the "ReplaceReport" name, then opens a new report form that fills its grid from the
    ''' collected data.
    ''' </summary>
    Private Sub GenerateReplaceReport(ByVal sender As Object, ByVal e As EventArgs) Handles HelpButton.Click
        Dim objBR As NTFSManagerAnalyser.PermissionAnalyser = Nothing
        Dim objBRinfo As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo = Nothing
        Dim objFRM As frmManagerReport = Nothing
        Dim i As Integer
        Dim varSharedHostList As List(Of String)
        Dim varSharedFolderList As List(Of String)
        Dim varAllList As List(Of String)

        varSharedHostList = New List(Of String)
        varSharedFolderList = New List(Of String)
        varAllList = New List(Of String)
        Dim strSharedHost As String = String.Empty
        ' First-column values of PermissionsGrid, trimmed, become the SharedFolderList passed to
        ' the analyser.
        For i = 0 To PermissionsGrid.Rows.Count - 1
            varSharedHostList.Add(PermissionsGrid.Rows(i).Cells(0).Value.Trim())
        Next
        objBR = New NTFSManagerAnalyser.PermissionAnalyser

        objBRinfo = New NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
        ' Items of AccountListView become SelectedReplaceAccounts, while AccountsGrid's first
        ' column below becomes SelectedAccounts.
        For i = 0 To AccountListView.Items.Count - 1
            varSharedFolderList.Add(AccountListView.Items(i).Text.Trim())
        Next
        objBRinfo.SelectedReplaceAccounts = varSharedFolderList

        For i = 0 To AccountsGrid.Rows.Count - 1
            varAllList.Add(AccountsGrid.Rows(i).Cells(0).Value.Trim())
        Next
        objBRinfo.SelectedAccounts = varAllList
        objBRinfo.SharedFolderList = varSharedHostList


        ' Search strings, the subfolder level and the four level flags come from form fields set
        ' elsewhere in the wizard and are copied as they stand.
        objBRinfo.SearchStartStringList = SearchStartStringList
        objBRinfo.SearchEndStringList = SearchEndStringList
        objBRinfo.Subfolderlevel = Subfolderlevel
        ' The two radio buttons map to separate flags; only the checked one sets its flag to True.
        objBRinfo.ReplaceExistPermissions = IIf(ReplaceSelectedRadioButton.Checked = True, True, False)
        objBRinfo.ReplaceNewPermissions = IIf(ReplaceAllRadioButton.Checked = True, True, False)
        objBRinfo.ReplaceUptoNlevel = IIf(ReplaceUptoNlevel = True, True, False)
        objBRinfo.ReplaceonNlevel = IIf(ReplaceonNlevel = True, True, False)
        objBRinfo.ReplaceafterNlevel = IIf(ReplaceafterNlevel = True, True, False)
        objBRinfo.ReplaceLeafNodes = IIf(ReplaceLeafNodes = True, True, False)

        objBRinfo.ApplySubDirs = IIf(ApplyToAllCheckBox.CheckState = CheckState.Checked, True, False)
        ' ApplySubFiles is taken from IncludeSubfoldersCheckBox and ApplySubDirs from
        ' ApplyToAllCheckBox.
        objBRinfo.ApplySubFiles = IIf(IncludeSubfoldersCheckBox.CheckState = CheckState.Checked, True, False)
        objBR.BRSelectionInfoObject = objBRinfo
        ' The analyser is released right after Collect; the report form reads its data in
        ' FillDataReportonGrid rather than from this object.
        objBR.Collect("ReplaceReport")
        objBR = Nothing
        objFRM = New frmManagerReport()
        objFRM.FillDataReportonGrid()
        objFRM.Show()
        objFRM.BringToFront()
    End Sub

    ''' <summary>
    ''' Adds the typed account to AccountsGrid after validation. "Everyone" in any casing skips the
    ''' format check; an empty entry leaves the flag False and gets the invalid-name message.
    ''' </summary>
    Private Sub AddAccountToList(ByVal sender As Object, ByVal e As EventArgs) Handles RunButton.Click
        Dim blnIsvalidAccountName As Boolean
        Dim strUserAccountName As String
        Dim blnItemPresent As Boolean
        Dim strComputer As String = String.Empty
        strUserAccountName = Trim(FilterTextBox.Text)
        If Not String.IsNullOrEmpty(strUserAccountName) Then
            If Not String.Equals("Everyone", strUserAccountName, StringComparison.InvariantCultureIgnoreCase) Then
                blnIsvalidAccountName = mGlob.IsValidAccountName(strUserAccountName)
            Else
                blnIsvalidAccountName = True
            End If

        End If
        If blnIsvalidAccountName = True Then
            ' Duplicates are detected by ListItemPresentBR; new accounts are stored lower-cased
            ' and the text box is cleared only on success.
            blnItemPresent = ReportHelpers.ListItemPresentBR(AccountsGrid, strUserAccountName)
            If blnItemPresent = False Then
                AccountsGrid.Rows.Add(LCase(strUserAccountName))
                FilterTextBox.Text = String.Empty
            Else
                MessageBox.Show(NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strUserAccountName) & " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' The first row is deselected so no row appears selected after a rebuild, and focus
        ' returns to the text box when it can take input.
        If AccountsGrid.Rows.Count > 0 Then
            AccountsGrid.Rows(0).Selected = False
        End If
        If FilterTextBox.Enabled Then
            FilterTextBox.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Loads the accounts of the chosen saved profile into AccountsGrid, ignoring the placeholder
    ''' entry and an empty selection.
    ''' </summary>
    Private Sub LoadAccountsFromSelectedProfile(ByVal sender As Object, ByVal e As EventArgs) Handles ModeComboBox.SelectedIndexChanged

        Dim List As New Dictionary(Of String, List(Of String))
        Try
            If ModeComboBox.Items.Count > 0 Then
                If ModeComboBox.Text.ToString <> "--Select a Profile--" And ModeComboBox.Text.ToString <> "" Then
                    ReportHelpers.GetSavedUserAccounts(ModeComboBox.Text, List)
                    AddAccountsFromProfile(AccountsGrid, List)
                End If
            End If

            ' Runs after the profile check, whether or not any accounts were added.
            PlaceholderStep()

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "cboSavedUserProfilesReplace")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the account picker dialog and, on OK, collects the checked users from whichever tree
    ''' is on the active tab: index 0 uses the servers tree, any other tab the scan profiles tree.
    ''' </summary>
    Private Sub BrowseAndAddUsers(ByVal sender As Object, ByVal e As EventArgs) Handles StopButton.Click
        Dim objImpUsers As New frmAccLoadDlg
        Dim DlgResult As DialogResult = DialogResult.None
        Try
            DlgResult = objImpUsers.ShowDialog()
            If DlgResult = Windows.Forms.DialogResult.OK Then
                CollectSelectedUsers(IIf(objImpUsers.FileServerTabs.SelectedIndex = 0, objImpUsers.tvwUserListServers, objImpUsers.ScanProfilesTree), False, False)
            End If
            ' Disposing and clearing the reference here stops the Finally block from disposing
            ' again; if an exception comes first, Finally does the disposal.
            objImpUsers.Dispose()
            objImpUsers = Nothing

            PlaceholderStep()

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "btnBrowsemultiple_Click_Click")
        Finally
            If objImpUsers IsNot Nothing Then objImpUsers.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Inheritance only has meaning when the scope reaches beyond the folder itself, so the
    ''' checkbox is enabled for any non-empty choice other than "This folder only".
    ''' </summary>
    Private Sub UpdateApplyButtonState(ByVal sender As Object, ByVal e As EventArgs) Handles PrincipalComboBox.SelectedIndexChanged
        If PrincipalComboBox.Text <> "This folder only" And PrincipalComboBox.Text <> String.Empty Then
            InheritCheckBox.Enabled = True
        Else
            InheritCheckBox.Enabled = False
        End If
    End Sub

    Private Sub OnPermissionTreeAfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles PermissionTree.AfterCheck
        Dim Node As TreeNode
        Dim RootNote As TreeNode
        ' Changes made in code raise AfterCheck with an Unknown action, so the subset and
        ' implied-permission calls, which change nodes themselves, do not re-enter this logic.
        If e.Action <> TreeViewAction.Unknown Then
            Node = e.Node
            ' Only root nodes are compared with the changed node's text; a changed child matches
            ' no root and only the second pass below runs.
            For Each RootNote In PermissionTree.Nodes
                'Loop through all nodes of the TreeView
                'to match the selected Node's Root NODE
                If String.Equals(e.Node.Text, RootNote.Text, StringComparison.InvariantCultureIgnoreCase) Then

                    If RootNote.Checked = True Then
                        Call CheckPermissionSubset(RootNote)
                        'Check the child Note
                    Else
                        CheckImpliedPermissions(RootNote)
                        'Uncheck the Child Node
                    End If


                    'Below "If stmt" is to check the checked children found 
                    'inspite of executing the above two statements

                End If
                ' Runs for every checked root on each user change, so after an uncheck the
                ' remaining checked roots have their subsets applied again.
                If RootNote.Checked = True Then
                    Call CheckPermissionSubset(RootNote)
                End If
            Next RootNote
            ' Resets the busy flag when it was set by other code, ending the handler.
            If _isBusy Then
                _isBusy = False
                Exit Sub
            End If
        End If
    End Sub


    ''' <summary>
    ''' For a top-level permission, passes its fixed list of component permissions to
    ''' CheckMatchingNodes with False; each comparison is True only on an exact, case-sensitive text
    ''' match, and any other text does nothing.
    ''' </summary>
    Private Sub CheckImpliedPermissions(ByVal selectedNote As TreeNode)
        Dim tempArray As String()
        Dim sflag As Boolean = True
        ' Full Control covers every other entry in the tree, both the basic permissions and all
        ' the advanced ones.
        If sflag = (selectedNote.Text = "Full Control") Then
            tempArray = New String() {"Modify", "Read", "Write", "Read and Execute (List folder contents)", _
                "Delete", "Delete Subfolders and Files", "Change Permissions", "Take Ownership", _
                "Traverse Folder/Execute File", "List Folder/Read Data", "Read Attributes", _
                "Read Extended Attributes", "Read Permissions", "Create Files/Write Data", _
                 "Create Folders/Append Data", "Write Attributes", "Write Extended Attributes"}
            CheckMatchingNodes(tempArray, False)
        ElseIf sflag = (selectedNote.Text = "Modify") Then
            tempArray = New String() {"Read", "Write", "Read and Execute (List folder contents)", "Delete", _
            "Traverse Folder/Execute File", "List Folder/Read Data", "Read Attributes", _
            "Read Extended Attributes", "Read Permissions", "Create Files/Write Data", _
            "Create Folders/Append Data", "Write Attributes", "Write Extended Attributes"}
            CheckMatchingNodes(tempArray, False)
        ElseIf sflag = (selectedNote.Text = "Read and Execute (List folder contents)") Then
            ' Read and Execute covers Read and traversal, but no write or delete rights.
            tempArray = New String() {"Read", "Traverse Folder/Execute File", _
            "List Folder/Read Data", "Read Attributes", "Read Extended Attributes", "Read Permissions"}
            CheckMatchingNodes(tempArray, False)
        ElseIf sflag = (selectedNote.Text = "Read") Then
            tempArray = New String() {"List Folder/Read Data", "Read Attributes", "Read Extended Attributes", _
            "Read Permissions"}
            CheckMatchingNodes(tempArray, False)
        ElseIf sflag = (selectedNote.Text = "Write") Then
            ' Write covers only the four create and write-attribute rights, with no read rights.
            tempArray = New String() {"Create Files/Write Data", "Create Folders/Append Data", "Write Attributes", _
            "Write Extended Attributes"}
            CheckMatchingNodes(tempArray, False)
        End If
    End Sub
End Class
End Namespace
