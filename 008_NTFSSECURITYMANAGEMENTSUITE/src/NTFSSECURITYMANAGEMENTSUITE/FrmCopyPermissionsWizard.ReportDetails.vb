' Saves and renames the copy-permissions wizard's search-report tasks in the Permission Manager
' database, and gathers the wizard's selections into the shared _permissionManagerInfo object
' before the dialog closes. Each database routine picks MS Access or SQL Server from
' ADConnectionManager.BackEndDatabase, opens the matching connection, builds SQL with mGlob.Quotes
' around task names, and closes through the helper that pairs with that backend. The two rename
' routines rewrite the TaskName column in the host-list and host-settings tables.
' SaveReportDetails replaces a task's report row, and IsValidSearchReport tells whether a name is
' still unused. The Collect routines fill Rights and _aceTypesList from checked FoldersListView
' items, and PrepareFolderPermissionsReport hands those lists over with the rest of the wizard's
' state, while failures are logged through mGlob.WriteToLog rather than raised.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class FrmCopyPermissionsWizard
    Inherits Form

#Region "variables"

#End Region

#Region "save details"

    ''' <summary>
    ''' Renames every row in the hosts-list table whose TaskName equals the form's _originalTaskName
    ''' to newTaskName. Access gets a new ADODB connection and the bare table name. SQL Server opens
    ''' through OpenDBConnectionEx and puts the GetTableResName prefix in front of the table name,
    ''' so the table can sit inside one shared database. Any exception is logged and swallowed, so
    ''' callers get no sign of failure.
    ''' </summary>
    Private Sub UpdateServersTaskName(ByVal CurrTaskName As String, ByVal newTaskName As String)
        Try
            Dim ObjConn As Object = Nothing
            Dim Rs As Object = Nothing
            Dim connOpen As Boolean = False
            Dim Res As Boolean = False
            Dim strSqlQuery As String = String.Empty
            Dim _TableName As String = String.Empty
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ObjConn = CreateObject("ADODB.Connection")
                connOpen = ReportHelpers.OpenConnection(ObjConn, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
                strSqlQuery = "Update [tblCopyHostsListForObjectEnum] " & _
                                     "Set [TaskName]=" _
                                     & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(newTaskName) & _
                                     "where [TaskName]=" & _
                                     NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_originalTaskName)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                connOpen = ReportHelpers.OpenDBConnectionEx(ObjConn, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
                _TableName = StartupModule.GObj_DataHandler.GetTableResName("Permission Manager")
                strSqlQuery = "Update [" & _TableName & "tblCopyHostsListForObjectEnum] " & _
                    "Set [TaskName]=" _
                    & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(newTaskName) & _
                    "where [TaskName]=" & _
                    NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_originalTaskName)
            End If
            ' If the backend is neither Access nor SQL Server, or the connection does not open,
            ' connOpen stays False and no update runs.
            If connOpen Then

                ObjConn.Execute(strSqlQuery)
                ' Closing must use the helper that matches how the connection was opened:
                ' CloseConnection for the Access ADODB object and CloseDBConnectionEx for the SQL
                ' Server one.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(ObjConn)
                Else
                    ReportHelpers.CloseDBConnectionEx(ObjConn)
                End If
            End If
        Catch ex As Exception

            ' Inside a Catch block the VB Err object reflects the caught exception, so Err.Number
            ' and Err.Description describe ex.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "UpdateServersForSearchReports")
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same rename as UpdateServersTaskName to the host input settings table, again
    ''' matching on _originalTaskName. If only one of the two renames runs, the two tables hold the
    ''' same task under different names.
    ''' </summary>
    Private Sub UpdateHostSettingsTaskName(ByVal CurrTaskName As String, ByVal newTaskName As String)
        Try
            Dim ObjConn As Object = Nothing
            Dim Rs As Object = Nothing
            Dim connOpen As Boolean = False
            Dim Res As Boolean = False
            Dim strSqlQuery As String = String.Empty
            Dim _TableName As String = String.Empty
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ObjConn = CreateObject("ADODB.Connection")
                connOpen = ReportHelpers.OpenConnection(ObjConn, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
                strSqlQuery = "Update [tblCopyReportHostInputSettings] " & _
                            "Set [TaskName]=" _
                            & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(newTaskName) & _
                            "where [TaskName]=" & _
                            NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_originalTaskName)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                connOpen = ReportHelpers.OpenDBConnectionEx(ObjConn, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
                _TableName = StartupModule.GObj_DataHandler.GetTableResName("Permission Manager")
                ' On SQL Server the table name is built as "[" + prefix +
                ' "tblCopyReportHostInputSettings]", with the prefix taken from GetTableResName.
                strSqlQuery = "Update [" & _TableName & "tblCopyReportHostInputSettings] " & _
                           "Set [TaskName]=" _
                           & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(newTaskName) & _
                           "where [TaskName]=" & _
                           NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_originalTaskName)
            End If
            If connOpen Then

                ObjConn.Execute(strSqlQuery)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(ObjConn)
                Else
                    ReportHelpers.CloseDBConnectionEx(ObjConn)
                End If
            End If
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "UpdateHostSettingsForSearchReports")
        End Try
    End Sub

    ''' <summary>
    ''' Keeps one search-report row per task name by deleting any existing rows for TaskName first
    ''' and then inserting a fresh row, so saving an existing task overwrites it instead of
    ''' duplicating it. Boolean options are stored as "Y"/"N" text.
    ''' </summary>
    Private Sub SaveReportDetails(ByVal TaskName As String, ByVal TaskDescription As String, ByVal Type As String, ByVal userprofile As String, ByVal _User As Boolean, ByVal SourceF As String, ByVal OutputF As String, ByVal Localgroup As Boolean, ByVal Globalgroup As Boolean)
        Try

            Dim ObjConn As Object = Nothing
            Dim rs As Object = Nothing
            Dim connOpen As Boolean = False
            Dim Res As Boolean = False
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Access deletes matching rows through DeleteTableRows against the Access
                ' database. SQL Server uses ZapSQLTable against the table with a fixed
                ' PermissionManager prefix. Both use the same quoted TaskName filter.
                ReportHelpers.DeleteTableRows("tblCopySearchReports", StartupModule.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(TaskName))
                ObjConn = CreateObject("ADODB.Connection")
                connOpen = ReportHelpers.OpenConnection(ObjConn, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            Else
                ReportHelpers.ZapSQLTable("[PermissionManagertblCopySearchReports]", StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(TaskName))
                connOpen = ReportHelpers.OpenDBConnectionEx(ObjConn, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If
            If connOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rs = CreateObject("ADODB.Recordset")
                    ' "where 1=2" is never true, so the recordset opens empty but with the table's
                    ' columns, and AddNew can append a row without reading existing data. The
                    ' optimistic lock type lets the recordset accept the new row, which a
                    ' read-only lock would reject.
                    Res = ReportHelpers.OpenRecordSet(rs, "Select * from [tblCopySearchReports] where 1=2", ObjConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    Res = mGlob.OpenRecordsetEx(ObjConn, rs, "Select * from [PermissionManagertblCopySearchReports] where 1=2")
                End If
                If Res Then

                    Err.Clear()
                    If Err.Number = 0 Then
                        rs.AddNew()
                        rs("TaskName") = TaskName
                        rs("Description") = TaskDescription
                        rs("TYPE") = Type
                        rs("UserProfile") = userprofile
                        ' Flags become text: _User True gives "Y" and False gives "N". LocalGroup
                        ' and GlobalGroup use the same mapping.
                        rs("User") = IIf(_User = True, "Y", "N")
                        rs("SourceShareProfile") = SourceF
                        rs("TargetShareProfile") = OutputF
                        rs("LocalGroup") = IIf(Localgroup = True, "Y", "N")
                        rs("GlobalGroup") = IIf(Globalgroup = True, "Y", "N")
                        ' Update writes the new row to the table; before it runs, the AddNew
                        ' values exist only in the recordset.
                        rs.Update()
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(rs, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(rs)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(ObjConn)
                Else
                    ReportHelpers.CloseDBConnectionEx(ObjConn)
                End If
            End If

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "SaveReportDetails")

        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when no row in tblCopySearchReports has this TaskName, meaning the name is
    ''' free to use. A name already saved, a connection that fails to open, or any error returns
    ''' False. The count query runs on an ADODB connection opened with the Access DbName.
    ''' </summary>
    Private Function IsValidSearchReport(ByVal TaskName As String) As Boolean
        Dim bCountFlag As Boolean = False
        Try

            Dim ObjConn As Object = Nothing
            Dim rs As Object = Nothing
            Dim connOpen As Boolean = False
            Dim Res As Boolean = False
            Dim strTablename As String = String.Empty
            ObjConn = CreateObject("ADODB.Connection")

            connOpen = ReportHelpers.OpenConnection(ObjConn, StartupModule.GObj_DataHandler.DbName("Permission Manager"))

            If connOpen Then
                rs = CreateObject("ADODB.Recordset")
                rs = ObjConn.Execute("Select count(*) as FldCount from [tblCopySearchReports] where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(TaskName))
                ' ADO State is non-zero once the recordset is open, so a closed result leaves the
                ' flag False. For example, FldCount 0 gives True and FldCount 2 gives False.
                If rs.state Then
                    If rs("FldCount").Value = 0 Then
                        bCountFlag = True
                    ElseIf rs("FldCount").Value > 0 Then
                        bCountFlag = False
                    End If
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseRecordset(rs, True)
                ReportHelpers.CloseConnection(ObjConn)
            Else
                ReportHelpers.CloseRecordsetEx(rs)
                ReportHelpers.CloseDBConnectionEx(ObjConn)
            End If
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "IsValidSearchReport")

        End Try
        Return bCountFlag
    End Function

    ''' <summary>
    ''' Reads the wizard's controls into _permissionManagerInfo and then sets DialogResult to OK,
    ''' which closes the wizard when it is shown modally. Errors are handled with On Error: any
    ''' error jumps to ErrHand1 and is logged, then Resume errHand restores the cursor and unlocks
    ''' window drawing. Because that path skips the DialogResult assignment, the dialog stays open
    ''' after an error.
    ''' </summary>
    Private Sub PrepareFolderPermissionsReport(ByRef FolderName As String, ByRef DataGridTarget As DataGridView, ByRef dgrdViewTargetFolderPaths As DataGridView, ByRef lvwAccounts As ListView.CheckedListViewItemCollection, ByVal SearchReportName As String)
        On Error GoTo ErrHand1

        Dim Sources As New List(Of String)
        Dim Targets As New List(Of String)

        Dim sourcelist As New List(Of String)
        Dim accountList As New List(Of String)
        Dim Countlist As New List(Of String)
        Dim indexList As New List(Of String)


        Me.Refresh()
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim TargetFolderCounter As Integer
        TargetFolderCounter = 0

        ' Short counters limit the loops to 32,767 rows; a larger grid overflows and goes to the
        ' error handler.
        Dim shortDatagridTargetRows As Short
        Dim shortTargetFolderRows As Short


        ' Only rows whose first cell holds True, the check column, are used, and column 1 supplies
        ' the source path. _sourceFolderName is overwritten on each checked row, so it ends with
        ' the value from SourceGrid for the last checked row.
        For shortDatagridTargetRows = 0 To DataGridTarget.Rows.Count - 1
            If DataGridTarget.Rows(shortDatagridTargetRows).Cells(0).Value = True Then
                _sourceFolderName = SourceGrid.Rows(shortDatagridTargetRows).Cells(1).Value

                Sources.Add(DataGridTarget.Rows(shortDatagridTargetRows).Cells(1).Value)

            End If
        Next


        For shortTargetFolderRows = 0 To dgrdViewTargetFolderPaths.Rows.Count - 1
            ' The target grid's placeholder row, whose text is "Click here to add shared folder",
            ' is left out, so Targets holds only real entries.
            If Not dgrdViewTargetFolderPaths.Rows(shortTargetFolderRows).Cells(0).Value = "Click here to add shared folder" Then

                Targets.Add(dgrdViewTargetFolderPaths.Rows(shortTargetFolderRows).Cells(0).Value)

            End If
        Next


        Dim index As Integer
        ' Countlist gets the positions of the checked items as strings, because the list is
        ' List(Of String). For example, checked indices 0 and 3 give "0" and "3".
        For Each index In FoldersListView.CheckedIndices

            Countlist.Add(index)

        Next

        Dim lvi As ListViewItem
        For Each lvi In FoldersListView.CheckedItems
            ' Blank or whitespace-only item texts are dropped and the rest are stored trimmed, so
            ' accountList can be shorter than Countlist.
            If Not String.IsNullOrEmpty(lvi.Text.Trim) Then
                accountList.Add(lvi.Text.Trim)
            End If
        Next

        ' Exactly one copy-mode label is always recorded: the skip or overwrite choice if checked,
        ' otherwise the copy-all label. Replace("&","") strips the mnemonic marker, so "&Skip"
        ' becomes "Skip".
        If SkipExistingRadioButton.Checked = True Then
            sourcelist.Add(SkipExistingRadioButton.Text.Replace("&", ""))
        ElseIf AllowOverwriteRadioButton.Checked = True Then
            sourcelist.Add(AllowOverwriteRadioButton.Text.Replace("&", ""))
        Else
            sourcelist.Add(CopyAllRadioButton.Text.Replace("&", ""))
        End If


        ' An inheritance-mode label is added only when ReplaceExistingCheckBox is checked, so
        ' sourcelist ends with between one and four entries.
        If ReplaceExistingCheckBox.CheckState = CheckState.Checked Then
            If InheritRadioButton.Checked = True Then
                sourcelist.Add(InheritRadioButton.Text.Replace("&", ""))
            ElseIf ModeRadioButton.Checked = True Then
                sourcelist.Add(ModeRadioButton.Text.Replace("&", ""))
            Else
                sourcelist.Add(PreviewRadioButton.Text.Replace("&", ""))
            End If
        End If

        If InheritCheckBox.CheckState = CheckState.Checked Then
            sourcelist.Add(InheritCheckBox.Text.Replace("&", ""))
        End If

        If TargetRadioButton.Checked = True Then
            sourcelist.Add(TargetRadioButton.Text.Replace("&", ""))
        End If


        _permissionManagerInfo.SourceFolderName = _sourceFolderName
        _permissionManagerInfo.Count = Countlist
        _permissionManagerInfo.SourceIndex = indexList
        _permissionManagerInfo.SelectedOptions = sourcelist
        _permissionManagerInfo.SourceFolderList = Sources
        _permissionManagerInfo.TargetFolderList = Targets
        _permissionManagerInfo.Flaglist = Flagslist
        _permissionManagerInfo.SID = SID
        ' Each flag turns one control's checked state into a Boolean, matching the labels gathered
        ' into SelectedOptions.
        _permissionManagerInfo.ResetAllPermissions = IIf(CopyAllRadioButton.Checked = True, True, False)
        _permissionManagerInfo.AddwithExistAccPermissions = IIf(SkipExistingRadioButton.Checked = True, True, False)
        _permissionManagerInfo.ResetExistAccPermissions = IIf(AllowOverwriteRadioButton.Checked = True, True, False)
        _permissionManagerInfo.AllowInheritance = IIf(InheritRadioButton.Checked = True, True, False)
        _permissionManagerInfo.CopyInheritance = IIf(ModeRadioButton.Checked = True, True, False)
        _permissionManagerInfo.RemoveInheritance = IIf(PreviewRadioButton.Checked = True, True, False)
        _permissionManagerInfo.RemoveChildExplicity = IIf(InheritCheckBox.CheckState = CheckState.Checked, True, False)
        _permissionManagerInfo.IncludeDescendants = IIf(TargetRadioButton.Checked = True, True, False)
        ' The list view and the Rights list are passed by reference, so the receiver sees their
        ' contents at the time it reads them.
        _permissionManagerInfo.CopyPermission = FoldersListView
        _permissionManagerInfo.Rights = Rights
        _permissionManagerInfo.SharedFolderCounter = TargetFolderCounter
        _permissionManagerInfo.GroupsRequired = False

        _permissionManagerInfo.SharedFolderList = Targets
        _permissionManagerInfo.IsDialogCancelled = False
        _permissionManagerInfo.SearchReportName = SearchReportName
        _permissionManagerInfo.SelectedAccounts = accountList


        _permissionManagerInfo.ResetAllPermissions = IIf(CopyAllRadioButton.Checked = True, True, False)
        _permissionManagerInfo.AddwithExistAccPermissions = IIf(SkipExistingRadioButton.Checked = True, True, False)
        _permissionManagerInfo.ResetExistAccPermissions = IIf(AllowOverwriteRadioButton.Checked = True, True, False)
        _permissionManagerInfo.AllowInheritance = IIf(InheritRadioButton.Checked = True, True, False)
        _permissionManagerInfo.CopyInheritance = IIf(ModeRadioButton.Checked = True, True, False)
        _permissionManagerInfo.RemoveInheritance = IIf(PreviewRadioButton.Checked = True, True, False)
        _permissionManagerInfo.RemoveChildExplicity = IIf(InheritCheckBox.CheckState = CheckState.Checked, True, False)

        ' LockWindowUpdate(0) releases any window-drawing lock so the form can repaint.
        ReportHelpers.LockWindowUpdate(0)

        Me.DialogResult = DialogResult.OK
' This point is reached both after normal completion and through Resume from ErrHand1, so the
' cursor and drawing state are restored on either path.
errHand:

        System.Windows.Forms.Cursor.Current = Cursors.Default
        ReportHelpers.LockWindowUpdate(0)

        Exit Sub
ErrHand1:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "PrepareFolderPermissionsReport")
        Resume errHand
    End Sub

#End Region

#Region "copy permission panel"

    ''' <summary>
    ''' Rebuilds Rights from scratch with the third column (SubItems index 2) of each checked
    ''' FoldersListView item, in checked-item order. It uses the form-level fields _checkedItemCount
    ''' and _checkedItemIndex, which CollectACETypes also overwrites.
    ''' </summary>
    Public Sub CollectSelectedPermissions()
        Try
            Rights.Items.Clear()
            _checkedItemCount = FoldersListView.CheckedItems.Count

            For _checkedItemIndex = 0 To _checkedItemCount - 1
                Rights.Items.Add(FoldersListView.CheckedItems.Item(_checkedItemIndex).SubItems.Item(2).Text)
            Next
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "CollectSelectedPermissions")

        End Try
    End Sub

#End Region

#Region "Ace type"

    ''' <summary>
    ''' Makes the same pass as CollectSelectedPermissions but reads SubItems index 1. As a result,
    ''' entry i of _aceTypesList and entry i of Rights describe the same checked item, provided the
    ''' checks do not change between the two calls.
    ''' </summary>
    Public Sub CollectACETypes()
        Try

            _aceTypesList.Items.Clear()
            _checkedItemCount = FoldersListView.CheckedItems.Count

            For _checkedItemIndex = 0 To _checkedItemCount - 1
                _aceTypesList.Items.Add(FoldersListView.CheckedItems.Item(_checkedItemIndex).SubItems.Item(1).Text)
            Next
        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "CollectACETypes")

        End Try
    End Sub

#End Region

#Region "Apply On Panel"

    Public Sub CollectApplyOnTo()
        Try

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "CollectApplyOnTo")

        End Try

    End Sub

#End Region

End Class
End Namespace
