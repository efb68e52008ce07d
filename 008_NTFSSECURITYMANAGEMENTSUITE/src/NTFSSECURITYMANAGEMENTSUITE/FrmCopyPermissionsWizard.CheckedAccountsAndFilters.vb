' Loads and saves which permission entries and shares are ticked in the copy-permissions wizard,
' and keeps the wizard's filter checkboxes in step with the ticked rows. Every database method
' picks its path from ADConnectionManager.BackEndDatabase: for Access it uses ADODB objects, and
' for SQL Server it uses the Ex helpers with a table-name prefix. Each method opens and closes its
' own connection. The two readers fetch saved zero-based row positions for a task name and tick
' those rows, while SaveCheckedAccounts deletes the task's saved rows and then writes one row per
' ticked entry. The click and item-checked handlers treat subitem 3 of FoldersListView as the text
' "True" for inherited entries and "False" for explicit ones.
Imports System.IO
Imports System.Security.AccessControl
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NtfsSecurityReports.ReportHelpers
Imports NtfsSecurityReports.StartupModule

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Restores the saved account selection for TaskName by reading each row of tblCopyAccountIndex
    ''' for that task and ticking the ListView item whose position equals the row's ShareIndex
    ''' value; a stored 2 ticks the third item.
    ''' </summary>
    Private Sub CheckAccountItems(ByRef GRdLVw As ListView, ByRef TaskName As String)

        ' With Resume Next, a failing statement is skipped and the next one runs, so a stored
        ' index past the end of the list does not stop the loop, and the redraw unlock and cursor
        ' reset at the end are still reached.
        On Error Resume Next

        'getting  DB path
        Dim con As Object = Nothing
        Dim rs As Object = Nothing
        Dim RecordSetOpened As Boolean = False
        Dim Query As String
        Dim DomainSIDXRef As String = String.Empty

        Cursor.Current = Cursors.WaitCursor ' cursor changed
        ' Redraw of the list is suspended while items are ticked and released by the
        ' LockWindowUpdate(0) call at the end; the two calls must stay paired.
        NtfsSecurityReports.ReportHelpers.LockWindowUpdate(GRdLVw.Handle.ToInt32)

        EvaluationLimitWarned = False

        Dim RowCnt As Boolean
        Dim Ret As Boolean
        Dim Indx As Integer

        ' If the backend is neither Access nor SQL Server, Ret stays False and the list is left
        ' untouched.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            'make connections to DB connection
            con = CreateObject("ADODB.Connection")
            Ret = NtfsSecurityReports.ReportHelpers.OpenConnection(con, GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            'make connections to DB connection
            Ret = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(con, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            ' Only the SQL Server path fills DomainSIDXRef; it is put in front of the table name
            ' in the query, so on Access the plain table name is used.
            DomainSIDXRef = GObj_DataHandler.GetTableResName("Permission Manager")
        End If

        If Ret = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rs = CreateObject("ADODB.Recordset")

                ' The task name is wrapped by Quotes before being joined into the SQL; the
                ' forward-only, read-only cursor suits the single pass below.
                Query = "Select * from [tblCopyAccountIndex] where [TaskName] = " & Quotes(TaskName)
                RecordSetOpened = NtfsSecurityReports.ReportHelpers.OpenRecordSet(rs, Query, con, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Query = "Select * from [" & DomainSIDXRef & "tblCopyAccountIndex] where [TaskName] = " & Quotes(TaskName)
                RecordSetOpened = OpenRecordsetEx(con, rs, Query)
            End If

            If RecordSetOpened Then

                RowCnt = rs.EOF()

                Do While Not rs.EOF

                    ' The account table is read through its ShareIndex column as well, so both
                    ' tables must carry that column.
                    Indx = rs("ShareIndex").Value

                    Err.Clear()

                    'Checking each item with the help of Indx nmbr
                    GRdLVw.Items(Indx).Checked = True

                    Indx = 0

                    rs.MoveNext()
                Loop

                ' A recordset opened by OpenRecordSet is closed with CloseRecordset, and one
                ' opened by OpenRecordsetEx is closed with CloseRecordsetEx; the close helper must
                ' match how the recordset was opened.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseRecordset(rs)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rs)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.ReportHelpers.CloseConnection(con)
            Else
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(con)
            End If
        End If

        NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default ' cursor changed

    End Sub

    ''' <summary>
    ''' Same flow as CheckAccountItems, but it reads tblCopyShareIndex and ticks a DataGridView, so
    ''' the first column of the grid has to accept a Boolean value, such as a checkbox column.
    ''' </summary>
    Private Sub ReadShareIndexes(ByRef GRdLVw As DataGridView, ByRef TaskName As String)

        On Error Resume Next

        'getting  DB path
        Dim con As Object = Nothing
        Dim rs As Object = Nothing
        Dim RecordSetOpened As Boolean = False
        Dim Query As String
        Dim DomainSIDXRef As String = String.Empty

        Cursor.Current = Cursors.WaitCursor ' cursor changed
        NtfsSecurityReports.ReportHelpers.LockWindowUpdate(GRdLVw.Handle.ToInt32)

        EvaluationLimitWarned = False

        Dim RowCnt As Boolean
        Dim Ret As Boolean
        Dim Indx As Integer

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            'make connections to DB connection
            con = CreateObject("ADODB.Connection")
            Ret = NtfsSecurityReports.ReportHelpers.OpenConnection(con, GObj_DataHandler.DbName("Permission Manager"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            'make connections to DB connection
            Ret = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(con, GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            DomainSIDXRef = GObj_DataHandler.GetTableResName("Permission Manager")
        End If

        If Ret = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rs = CreateObject("ADODB.Recordset")

                Query = "Select * from [tblCopyShareIndex] where [TaskName] = " & Quotes(TaskName)
                RecordSetOpened = NtfsSecurityReports.ReportHelpers.OpenRecordSet(rs, Query, con, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Query = "Select * from [" & DomainSIDXRef & "tblCopyShareIndex] where [TaskName] = " & Quotes(TaskName)
                RecordSetOpened = OpenRecordsetEx(con, rs, Query)
            End If

            If RecordSetOpened Then

                RowCnt = rs.EOF()

                Do While Not rs.EOF

                    Indx = rs("ShareIndex").Value

                    Err.Clear()

                    'Checking each item with the help of Indx nmbr
                    GRdLVw.Rows(Indx).Cells(0).Value = True

                    Indx = 0

                    rs.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseRecordset(rs)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rs)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.ReportHelpers.CloseConnection(con)
            Else
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(con)
            End If
        End If

        NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default ' cursor changed

    End Sub

    ''' <summary>
    ''' Replaces the saved selection for TaskNm: it deletes the task's existing rows, then appends
    ''' one row per ticked item of GRdLVw. GRdLVwRight and GRdLVwSID are read at the same index as
    ''' GRdLVw, so all three lists must hold their rows in the same order.
    ''' </summary>
    Private Sub SaveCheckedAccounts(ByRef GRdLVw As ListView, ByRef GRdLVwRight As ListView, ByRef GRdLVwSID As ListView, ByRef TaskNm As String, ByRef DestXRefID As String, ByRef SIDCol As Collection, ByRef DB As String, GRdLVwXRefID As String)

        On Error Resume Next

        Dim Indx As Short
        Dim cnt As Object = Nothing
        Dim rs As Object = Nothing
        Dim HandleZero As Boolean = False
        Dim RecordSetOpened As Boolean = False

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' The delete runs before the insert, so saving the same task twice replaces its rows
            ' rather than doubling them.
            DeleteTableRows("tblCopyCheckedAccounts", DB, "[TaskName] = " & Quotes(TaskNm))

            'make connections to DB connection
            cnt = CreateObject("ADODB.Connection")
            HandleZero = NtfsSecurityReports.ReportHelpers.OpenConnection(cnt, DB)
        Else
            ' The SQL Server path uses a fixed prefixed table name here instead of a prefix looked
            ' up at run time, so this name must match the prefix the readers get from
            ' GetTableResName.
            NtfsSecurityReports.ReportHelpers.ZapSQLTable("[PermissionManagertblCopyCheckedAccounts]", DB, "[TaskName] = " & Quotes(TaskNm))

            'make connections to DB connection
            HandleZero = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(cnt, DB)
        End If

        ' HandleZero holds whether the connection opened, and nothing is written unless it did.
        If HandleZero Then
            ''get the record set
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rs = CreateObject("ADODB.Recordset")
                ' The condition 1=2 matches no rows, so this opens an empty recordset that still
                ' carries the table's columns for AddNew; the optimistic lock lets rows be added.
                RecordSetOpened = NtfsSecurityReports.ReportHelpers.OpenRecordSet(rs, "Select * from [tblCopyCheckedAccounts] where 1=2", cnt, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
            Else
                RecordSetOpened = OpenRecordsetEx(cnt, rs, "Select * from [PermissionManagertblCopyCheckedAccounts] where 1=2")
            End If

            If RecordSetOpened Then
                For Indx = 0 To GRdLVw.Items.Count - 1
                    If GRdLVw.Items(Indx).Checked = True Then
                        rs.AddNew()
                        ' A blank or all-space task name leaves the TaskName column unset.
                        If ISEmpty(Trim(TaskNm)) = False Then rs("TaskName").Value = TaskNm
                        rs("Account Name").Value = GRdLVw.Items(Indx).Text
                        rs("Access Type").value = GRdLVw.Items(Indx).SubItems(1).Text
                        rs("Rights").value = GRdLVw.Items(Indx).SubItems(2).Text
                        rs("IsInherited").value = GRdLVw.Items(Indx).SubItems(3).Text
                        ' ApplyTo and the two flag columns are written only when GetCheckedItem
                        ' names an existing directory; for a file or a missing path they stay
                        ' unset.
                        If Directory.Exists(GetCheckedItem) Then
                            rs("ApplyTo").Value = GRdLVw.Items(Indx).SubItems(4).Text

                            ' Both flags are copied only when the matching row of GRdLVwRight has
                            ' text in its first column and in subitem 1, so a half-filled row
                            ' writes neither flag.
                            If Not String.IsNullOrEmpty(GRdLVwRight.Items(Indx).Text) And Not String.IsNullOrEmpty(GRdLVwRight.Items(Indx).SubItems(1).Text) Then
                                rs("IFlg") = GRdLVwRight.Items(Indx).Text
                                rs("PFlg") = GRdLVwRight.Items(Indx).SubItems(1).Text
                            End If

                        End If

                        ' If GRdLVwSID has fewer items than GRdLVw, this read fails, Resume Next
                        ' skips it, and the row is still saved without a SID.
                        rs("AccountSID").Value = GRdLVwSID.Items(Indx).Text
                        rs("ReportID").Value = DestXRefID

                        ' Each row is committed on its own, so rows written before a failure stay
                        ' saved.
                        rs.Update()
                    End If
                Next

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseRecordset(rs)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rs)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.ReportHelpers.CloseConnection(cnt)
            Else
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(cnt)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Turns a pair of flag values into the "applies to" wording. When bFlg is 0 or 1, aFlg 3, 1
    ''' and 2 give the "This folder, ..." phrases; when bFlg is 2 or 3, the same aFlg values give
    ''' the "... only" phrases without this folder. aFlg 0 is mapped only when paired with bFlg 0.
    ''' For example, aFlg 1 with bFlg 3 gives "Subfolders only", and any pair not listed gives an
    ''' empty string.
    ''' </summary>
    Private Function GetInheritanceDescription(ByVal aFlg As Short, ByVal bFlg As Short) As String

        GetInheritanceDescription = String.Empty

        If aFlg = 0 And bFlg = 0 Then
            GetInheritanceDescription = "This folder only"
        ElseIf aFlg = 3 And bFlg = 0 Then
            GetInheritanceDescription = "This folder, subfolders and files"
        ElseIf aFlg = 1 And bFlg = 0 Then
            GetInheritanceDescription = "This folder and subfolders"
        ElseIf aFlg = 2 And bFlg = 0 Then
            GetInheritanceDescription = "This folder and files"
        ElseIf aFlg = 3 And bFlg = 2 Then
            GetInheritanceDescription = "Subfolders and files only"
        ElseIf aFlg = 1 And bFlg = 2 Then
            GetInheritanceDescription = "Subfolders only"
        ElseIf aFlg = 2 And bFlg = 2 Then
            GetInheritanceDescription = "Files only"
        ElseIf aFlg = 3 And bFlg = 1 Then
            GetInheritanceDescription = "This folder, subfolders and files"
        ElseIf aFlg = 1 And bFlg = 1 Then
            GetInheritanceDescription = "This folder and subfolders"
        ElseIf aFlg = 2 And bFlg = 1 Then
            GetInheritanceDescription = "This folder and files"
        ElseIf aFlg = 3 And bFlg = 3 Then
            GetInheritanceDescription = "Subfolders and files only"
        ElseIf aFlg = 1 And bFlg = 3 Then
            GetInheritanceDescription = "Subfolders only"
        ElseIf aFlg = 2 And bFlg = 3 Then
            GetInheritanceDescription = "Files only"
        End If
    End Function

    ''' <summary>
    ''' There is no error handling here, so an index outside the list raises
    ''' ArgumentOutOfRangeException to the caller.
    ''' </summary>
    Private Sub RemoveListItem(ByRef ListVw As ListView, ByRef IntIndex As Integer)
        ListVw.Items.RemoveAt(IntIndex)
    End Sub

    ''' <summary>
    ''' Runs whenever an item's check state changes, including changes made from code by the two
    ''' click handlers below. It sets SelectAllCheckBox to whether every item is ticked, and clears
    ''' the inherited-only or explicit-only box when the change breaks that filter.
    ''' </summary>
    Private Sub HandleAccountItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles FoldersListView.ItemChecked

        Try
            For _checkedItemIndex = 0 To FoldersListView.Items.Count - 1

                If FoldersListView.CheckedItems.Count <> FoldersListView.Items.Count Then
                    SelectAllCheckBox.Checked = False

                ElseIf FoldersListView.CheckedItems.Count = FoldersListView.Items.Count Then
                    SelectAllCheckBox.Checked = True

                End If

                ' Unticking an inherited row or ticking an explicit row clears InheritCheckBox2;
                ' ticking an inherited row or unticking an explicit row clears ReplaceCheckBox.
                ' The text is compared exactly, so any value other than "True" or "False" triggers
                ' none of these rules.
                If e.Item.SubItems.Count >= 2 Then

                    If e.Item.SubItems(3).Text = "True" And e.Item.Checked = False Then
                        InheritCheckBox2.Checked = False
                    End If

                    If e.Item.SubItems(3).Text = "True" And e.Item.Checked = True Then
                        ReplaceCheckBox.Checked = False
                    End If

                    If e.Item.SubItems(3).Text = "False" And e.Item.Checked = False Then
                        ReplaceCheckBox.Checked = False
                    End If

                    If e.Item.SubItems(3).Text = "False" And e.Item.Checked = True Then
                        InheritCheckBox2.Checked = False
                    End If

                End If

            Next

        Catch ex As Exception
            ' Inside a Catch block, Visual Basic fills Err from the caught exception, so the log
            ' gets its number and description.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "SelectAccounts_ItemChecked")
        End Try

    End Sub

    ''' <summary>
    ''' Applies the inherited-only filter. When the box is now ticked, it ticks every inherited row
    ''' and unticks every explicit row, and each of these changes also runs
    ''' HandleAccountItemChecked. When no inherited row exists, it clears the box, shows a message
    ''' and stops. When the box is now cleared, it unticks every inherited row.
    ''' </summary>
    Private Sub OnInheritedOnlyClick(sender As Object, e As EventArgs) Handles InheritCheckBox2.Click

        ' Both counters are shared fields and are reset on every click, so they only describe the
        ' current click.
        _inheritedCount = 0
        _childObjectCount = 0

        Try
            Dim intInheritedCheckedCount As Integer = FoldersListView.Items.Count

            If InheritCheckBox2.Checked = True Then

                For RowIndex = 0 To intInheritedCheckedCount - 1

                    If FoldersListView.Items(RowIndex).SubItems(3).Text = "True" Then
                        FoldersListView.Items(RowIndex).Checked = True
                        _inheritedCount += 1
                    End If

                Next

                If _inheritedCount <> 0 Then

                    For RowIndex = 0 To intInheritedCheckedCount - 1

                        If FoldersListView.Items(RowIndex).SubItems(3).Text = "False" Then
                            FoldersListView.Items(RowIndex).Checked = False
                        End If

                    Next

                Else

                    InheritCheckBox2.Checked = False
                    MsgBox("No inherited permission entry exists in source share/folder.", MsgBoxStyle.Information, GStr_MsgCap)
                    Exit Sub

                End If

            End If

            ' Counts the inherited rows that are ticked. On a ticking click this equals
            ' _inheritedCount, which keeps the box ticked.
            For RowIndex = 0 To intInheritedCheckedCount - 1

                If FoldersListView.Items(RowIndex).SubItems(3).Text = "True" And FoldersListView.Items(RowIndex).Checked Then
                    _childObjectCount += 1
                End If

            Next

            If _inheritedCount = _childObjectCount Then
                InheritCheckBox2.Checked = True
            End If

            ' When the box was just cleared, _inheritedCount is 0. If no inherited row is ticked
            ' either, both counts are 0: the box is first set by the check above, then cleared
            ' here, and the message is shown.
            If _inheritedCount = 0 And _childObjectCount = 0 Then
                InheritCheckBox2.Checked = False
                MsgBox("No inherited permission entry exists in source share/folder", MsgBoxStyle.Information, GStr_MsgCap)
            End If

            If InheritCheckBox2.Checked = False Then

                For RowIndex = 0 To intInheritedCheckedCount - 1

                    If FoldersListView.Items(RowIndex).SubItems(3).Text = "True" Then
                        FoldersListView.Items(RowIndex).Checked = False
                    End If

                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Select Inherited Permissions Only")
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of OnInheritedOnlyClick for explicit rows, where subitem 3 is "False", driven by
    ''' ReplaceCheckBox. When the box is now ticked, it ticks every explicit row and unticks every
    ''' inherited row; when no explicit row exists, it shows a message and stops.
    ''' </summary>
    Private Sub OnExplicitOnlyClick(sender As Object, e As EventArgs) Handles ReplaceCheckBox.Click

        _explicitCheckCount = 0
        _explicitMatchCount = 0

        Try
            Dim intInheritedCheckedCount As Integer = FoldersListView.Items.Count

            If ReplaceCheckBox.Checked = True Then

                For RowIndex = 0 To intInheritedCheckedCount - 1

                    If FoldersListView.Items(RowIndex).SubItems(3).Text = "False" Then
                        FoldersListView.Items(RowIndex).Checked = True
                        _explicitCheckCount += 1
                    End If

                Next

                If _explicitCheckCount <> 0 Then

                    For RowIndex = 0 To intInheritedCheckedCount - 1

                        If FoldersListView.Items(RowIndex).SubItems(3).Text = "True" Then
                            FoldersListView.Items(RowIndex).Checked = False
                        End If

                    Next

                Else

                    ReplaceCheckBox.Checked = False
                    MsgBox("No explicit permission entry exists in source share/folder.", MsgBoxStyle.Information, GStr_MsgCap)
                    Exit Sub

                End If

            End If

            ' Counts the explicit rows that are ticked, for comparison with _explicitCheckCount;
            ' both are 0 on an unticking click with no explicit row ticked, which shows the
            ' message below.
            For RowIndex = 0 To intInheritedCheckedCount - 1

                If FoldersListView.Items(RowIndex).SubItems(3).Text = "False" And FoldersListView.Items(RowIndex).Checked Then
                    _explicitMatchCount += 1
                End If

            Next

            If _explicitCheckCount = _explicitMatchCount Then
                ReplaceCheckBox.Checked = True
            End If

            If _explicitCheckCount = 0 And _explicitMatchCount = 0 Then
                ReplaceCheckBox.Checked = False
                MsgBox("No explicit permission entry exists in source share/folder", MsgBoxStyle.Information, GStr_MsgCap)
            End If

            If ReplaceCheckBox.Checked = False Then

                For RowIndex = 0 To intInheritedCheckedCount - 1

                    If FoldersListView.Items(RowIndex).SubItems(3).Text = "False" Then
                        FoldersListView.Items(RowIndex).Checked = False
                    End If

                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Select Explicit Permissions Only")
        End Try
    End Sub

    ''' <summary>
    ''' The argument is a path. An existing directory gets five columns, including SizeColumn; a
    ''' file or a missing path gets four. The columns are cleared first so that repeated calls do
    ''' not add the same headers again.
    ''' </summary>
    Private Sub SetColumnHeaders(ByVal IsDirectoryExists As String)

        FoldersListView.Columns.Clear()
        If Not Directory.Exists(IsDirectoryExists) Then
            FoldersListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {FolderNameColumn, FolderPathColumn, StatusColumn, TypeColumn})
        Else
            FoldersListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {FolderNameColumn, FolderPathColumn, StatusColumn, TypeColumn, SizeColumn})
        End If

    End Sub

    ''' <summary>
    ''' Lists each access rule of a file through AddFileAccountsToListView. A failure, such as a
    ''' missing file or denied access, is logged, and rows added before the failure stay in the
    ''' list.
    ''' </summary>
    Private Sub ShowFilePermissions(ByVal strFileName As String)

        Try
            Dim authRules As AuthorizationRuleCollection
            Dim objFileInfo As New FileInfo(strFileName)
            Dim objFileSecurity As FileSecurity = objFileInfo.GetAccessControl()

            ' Both explicit and inherited rules are returned, and identities come back as
            ' SecurityIdentifier values rather than account names.
            authRules = objFileSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))

            For Each objRule As FileSystemAccessRule In authRules
                AddFileAccountsToListView(objRule)
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "DisplayFilePermissions")
        End Try

    End Sub

End Class
End Namespace
