' Loads and saves the folder lists and account selections stored for a named copy-permissions
' task, and copies its saved apply rules onto the wizard's controls. Each database routine picks
' the MS Access or SQL Server path from ADConnectionManager.BackEndDatabase, opens a connection
' and a recordset filtered by TaskName, walks or fills it, then closes both with the helper pair
' for that backend. The account routines keep three list views in step, so item j of each
' describes the same account. SaveSelectedAccounts reads them by the index that
' LoadSelectedAccounts writes them in. Most routines run under On Error Resume Next, so a failing
' step is skipped instead of ending the routine.
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports NtfsSecurityReports.ReportHelpers

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends one grid row per folder stored for ReportName in tblCopySourceFoldersList, with a
    ''' check box set to True in column 0, the path in column 1 and a blue underlined "Remove" cell
    ''' in column 2. Rows already in the grid are kept.
    ''' </summary>
    Private Sub LoadCopySourceFolders(ByRef GridName As DataGridView, ByRef ReportName As String, ByRef Sourcecoll As Collection)

        ' With Resume Next, a failed step such as a Sourcecoll lookup on a path that is not a key
        ' moves on to the next statement, so the row is still added and the cleanup at the end is
        ' still reached.
        On Error Resume Next

        Dim folderpath As String
        Dim i As Boolean
        Dim rCounter As Integer
        Dim lresult As Boolean
        Dim rs As Object
        Dim cn As Object
        Dim IsReportExists As Boolean
        Dim sqlstr As String
        Dim ResName As String
        Dim Shared1 As SharedFolderInfo

        ResName = String.Empty

        Cursor.Current = Cursors.WaitCursor

        ' Redrawing of the grid is suspended while rows are added, and LockWindowUpdate(0) at the
        ' end releases it.
        LockWindowUpdate(GridName.Handle.ToInt32)

        ' Resets this shared form flag before each load.
        EvaluationLimitWarned = False

        ' On Access, a new ADODB connection opens the database file. On SQL Server, the helper
        ' supplies the connection and ResName, the prefix for table names. If the backend is
        ' neither, lresult stays False and nothing is loaded.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            cn = CreateObject("ADODB.Connection")
            lresult = OpenConnection(cn, StartupModule.GObj_DataHandler.DbName("Permission Manager"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            lresult = OpenDBConnectionEx(cn, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            ' Call Open Connection function
            ResName = StartupModule.GObj_DataHandler.GetTableResName("Permission Manager")

        End If


        If lresult Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                rs = CreateObject("ADODB.Recordset")

                sqlstr = "Select * from [tblCopySourceFoldersList] where [TaskName] = " & Quotes(ReportName)

                ' Call Open recordset function
                IsReportExists = OpenRecordSet(rs, sqlstr, cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                ' The SQL table name is ResName followed by the base name. For example, a ResName
                ' of "PermissionManager" gives [PermissionManagertblCopySourceFoldersList], the
                ' same form that SaveSelectedAccounts writes literally.
                sqlstr = "Select * from [" & ResName & "tblCopySourceFoldersList] where [TaskName] = " & Quotes(ReportName)

                ' Call Open recordset function
                IsReportExists = mGlob.OpenRecordsetEx(cn, rs, sqlstr)

            End If


            ' If the recordset did not open, only the connection is closed below.
            If IsReportExists Then

                'Check for records
                i = rs.EOF

                While Not rs.EOF

                    folderpath = rs("Folder Path").Value

                    ' Clear any existing error
                    Err.Clear()

                    ' Sourcecoll is keyed by lowercased path, so "D:\Data" and "d:\data" find the
                    ' same entry. The Err.Clear before this lookup stops an earlier error from
                    ' carrying over.
                    Shared1 = Sourcecoll.Item(LCase(folderpath))

                    ' Rows.Add returns the index of the new row, and the cells below are then
                    ' addressed by column position.
                    rCounter = GridName.Rows.Add

                    GridName.Rows(rCounter).Cells(0).Value = True
                    GridName.Rows(rCounter).Cells(1).Value = folderpath
                    GridName.Rows(rCounter).Cells(2).Value = "Remove"
                    GridName.Rows(rCounter).Cells(2).Style.ForeColor = Color.Blue
                    GridName.Rows(rCounter).Cells(2).Style.Font = New Font("Arial", 8, FontStyle.Underline)


                    rs.MoveNext()

                End While

                ' The recordset must be closed with the helper that matches the one that opened
                ' it.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    CloseRecordset(rs)

                Else

                    CloseRecordsetEx(rs)

                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                CloseConnection(cn)

            Else

                CloseDBConnectionEx(cn)

            End If

        End If

        LockWindowUpdate(0)

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Works like LoadCopySourceFolders but reads tblCopyTargetFoldersList and uses Targetcoll.
    ''' Each row has only two cells: the path in column 0 and the "Remove" link cell in column 1.
    ''' </summary>
    Private Sub LoadCopyTargetFolders(ByRef GridName As DataGridView, ByRef ReportName As String, ByRef Targetcoll As Collection)

        On Error Resume Next

        Dim folderpath As String
        Dim i As Boolean
        Dim lresult As Boolean
        Dim rs As Object
        Dim cn As Object
        Dim IsReportExists As Boolean
        Dim sqlstr As String
        Dim ResName As String
        Dim Shared1 As SharedFolderInfo

        ResName = String.Empty

        Cursor.Current = Cursors.WaitCursor

        LockWindowUpdate(GridName.Handle.ToInt32)

        EvaluationLimitWarned = False

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            cn = CreateObject("ADODB.Connection")
            lresult = OpenConnection(cn, StartupModule.GObj_DataHandler.DbName("Permission Manager"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            lresult = OpenDBConnectionEx(cn, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            ' Call Open Connection function
            ResName = StartupModule.GObj_DataHandler.GetTableResName("Permission Manager")

        End If


        If lresult Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                rs = CreateObject("ADODB.Recordset")

                sqlstr = "Select * from [tblCopyTargetFoldersList] where [TaskName] = " & Quotes(ReportName)

                ' Call Open recordset function
                IsReportExists = OpenRecordSet(rs, sqlstr, cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                sqlstr = "Select * from [" & ResName & "tblCopyTargetFoldersList] where [TaskName] = " & Quotes(ReportName)

                ' Call Open recordset function
                IsReportExists = mGlob.OpenRecordsetEx(cn, rs, sqlstr)

            End If


            If IsReportExists Then

                'Check for records
                i = rs.EOF

                While Not rs.EOF

                    folderpath = rs("Folder Path").Value

                    ' Clear any existing error
                    Err.Clear()

                    Shared1 = Targetcoll.Item(LCase(folderpath))

                    ' RowIndex is not declared in this method, so it is a class-level field, and
                    ' after the loop it holds the index of the last row added.
                    RowIndex = GridName.Rows.Add

                    GridName.Rows(RowIndex).Cells(0).Value = folderpath
                    GridName.Rows(RowIndex).Cells(1).Value = "Remove"
                    GridName.Rows(RowIndex).Cells(1).Style.ForeColor = Color.Blue
                    GridName.Rows(RowIndex).Cells(1).Style.Font = New Font("Arial", 8, FontStyle.Underline)


                    rs.MoveNext()

                End While

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    CloseRecordset(rs)

                Else

                    CloseRecordsetEx(rs)

                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                CloseConnection(cn)

            Else

                CloseDBConnectionEx(cn)

            End If

        End If

        LockWindowUpdate(0)

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Maps the rules saved for ReportName, as returned by GetSelectedApplyRulesforCopy, onto the
    ''' wizard's check boxes and radio buttons. The arguments are positional, and
    ''' bIsCheckCreatorOwnerACE comes after the two remove-identities flags, so any change to that
    ''' call must keep the callee's parameter order.
    ''' </summary>
    Public Sub InitializePermissionApplyRules(ByVal ReportName As String)

        Dim bIsWithDACLRights As Boolean
        Dim IsChkInheritance As Boolean
        Dim isTargetThisFolderOnly As Boolean
        Dim isTargetThisFolderAndSubFolders As Boolean
        Dim bIsCheckCreator As Boolean
        Dim bIsCheckCreatorOwnerACE As Boolean
        Dim bIsCheckRemoveIdentities As Boolean
        Dim bIsCheckRemoveIdentitiesAllExceptODACL As Boolean
        Dim bIsCheckIdentitiesWithDACL As Boolean
        Dim bIsUseExistingSIDHistory As Boolean
        Dim bIsApplyImmediate As Boolean

        GetSelectedApplyRulesforCopy(ReportName, _
                                 bIsWithDACLRights, _
                                 IsChkInheritance, _
                                 isTargetThisFolderOnly, _
                                 isTargetThisFolderAndSubFolders, _
                                 bIsCheckCreator, _
                                 bIsCheckRemoveIdentities, _
                                 bIsCheckRemoveIdentitiesAllExceptODACL, _
                                 bIsCheckCreatorOwnerACE, _
                                 bIsCheckIdentitiesWithDACL, _
                                 bIsUseExistingSIDHistory, _
                                 bIsApplyImmediate)


        ' The final state of CopyAllRadioButton comes from the assignment after this block. This
        ' block still decides CopySelectedRadioButton and enables the overwrite and skip options.
        If bIsWithDACLRights Then
            CopyAllRadioButton.Checked = True
            CopySelectedRadioButton.Checked = True
            AllowOverwriteRadioButton.Enabled = True
            SkipExistingRadioButton.Enabled = True

        Else
            CopyAllRadioButton.Checked = False

        End If

        CopyAllRadioButton.Checked = bIsWithDACLRights
        InheritCheckBox.Checked = IsChkInheritance
        TargetRadioButton.Checked = bIsApplyImmediate

        ' Controls are changed only when the flag is set, so a False flag leaves them as they
        ' were.
        If bIsCheckCreator Then
            ReplaceExistingCheckBox.CheckState = CheckState.Checked
            InheritRadioButton.Checked = bIsCheckCreator
        End If

        ' "This folder only" selects AllowOverwriteRadioButton, and "this folder and subfolders"
        ' selects SkipExistingRadioButton. If both flags are set, the folder-only case wins.
        If isTargetThisFolderOnly Or isTargetThisFolderAndSubFolders Then
            CopySelectedRadioButton.Checked = True
            AllowOverwriteRadioButton.Enabled = True
            SkipExistingRadioButton.Enabled = True

            If isTargetThisFolderOnly Then
                AllowOverwriteRadioButton.Checked = True
            Else
                SkipExistingRadioButton.Checked = True
            End If

        End If

        ' RemoveIdentities selects ModeRadioButton, and the AllExceptODACL flag alone selects
        ' PreviewRadioButton. If both are set, ModeRadioButton wins.
        If bIsCheckRemoveIdentities Or bIsCheckRemoveIdentitiesAllExceptODACL Then

            ReplaceExistingCheckBox.CheckState = CheckState.Checked
            ModeRadioButton.Enabled = True
            PreviewRadioButton.Enabled = True
            ReplaceRadioButton.Checked = True

            If bIsCheckRemoveIdentities Then
                ModeRadioButton.Checked = True
            Else
                PreviewRadioButton.Checked = True
            End If

        End If

        ' Unlike the blocks above, these three check boxes are set both ways, so a False flag
        ' clears them.
        If bIsCheckCreatorOwnerACE Then
            SelectAllCheckBox.Checked = True
        Else
            SelectAllCheckBox.Checked = False
        End If
        If bIsCheckIdentitiesWithDACL Then
            ReplaceCheckBox.Checked = True
        Else
            ReplaceCheckBox.Checked = False
        End If
        If bIsUseExistingSIDHistory Then
            InheritCheckBox2.Checked = True
        Else
            InheritCheckBox2.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Shows the task name read-only and the description editable. Any exception is logged under
    ''' this form and method name.
    ''' </summary>
    Public Sub InitializeReportInfo(ByVal ReportName As String, ByVal ReportDescription As String)

        Try

            CommentTextBox.Text = ReportName
            CommentTextBox.ReadOnly = True
            FilterTextBox.Text = ReportDescription

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "InitializeReportInfo")

        End Try

    End Sub

    ''' <summary>
    ''' Replaces the rows stored for ReportName in the selected-accounts table. It deletes the
    ''' existing rows, then inserts one row per LstViewUsers item, taking the SID-history flags and
    ''' the SID from the same index in the other two lists. Those lists must hold at least as many
    ''' items as LstViewUsers.
    ''' </summary>
    Private Sub SaveSelectedAccounts(ByRef LstViewUsers As ListView, ByRef LstViewSIDHistory As ListView, _
                                          ByRef lstViewSIDs As ListView, ByRef ReportName As String, _
                                          ByRef ReportDesc As String, ByRef SourceColl As Collection, _
                                          ByRef DBPath As String, ByVal CheckFlag As String)

        On Error Resume Next

        Dim i As Integer
        Dim bIsDBConnect As Boolean
        Dim rsAdd As Object
        Dim cnAdd As Object
        Dim j As Short
        Dim bIsRecordsetExist As Boolean

        i = 0

        bIsDBConnect = False

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            ' The delete comes before the inserts so that saving again does not duplicate rows.
            ' Both backends use DBPath, and the SQL Server table name is written with its prefix.
            Call DeleteTableRows("tblCopySelectedAccounts", DBPath, "[TaskName] = " & Quotes(ReportName))

            cnAdd = CreateObject("ADODB.Connection")

            bIsDBConnect = OpenConnection(cnAdd, DBPath)

        Else

            Call ZapSQLTable("[PermissionManagertblCopySelectedAccounts]", DBPath, "[TaskName] = " & Quotes(ReportName))
            bIsDBConnect = OpenDBConnectionEx(cnAdd, DBPath)

        End If

        If bIsDBConnect Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                rsAdd = CreateObject("ADODB.Recordset")
                ' The condition 1=2 matches no rows, so this opens an empty recordset with the
                ' table's columns, used only for AddNew. The optimistic lock lets the new rows be
                ' written.
                bIsRecordsetExist = OpenRecordSet(rsAdd, "Select * from [tblCopySelectedAccounts] where 1=2", cnAdd, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)

            Else

                bIsRecordsetExist = mGlob.OpenRecordsetEx(cnAdd, rsAdd, "Select * from [PermissionManagertblCopySelectedAccounts] where 1=2")

            End If

            If bIsRecordsetExist Then

                ' j is a Short, so the index can reach at most 32767.
                For j = 0 To LstViewUsers.Items.Count - 1

                    rsAdd.AddNew()

                    ' TaskName is left unset when ReportName is blank or only spaces.
                    If Not ISEmpty(Trim(ReportName)) Then
                        rsAdd("TaskName").Value = ReportName
                    End If

                    rsAdd("Account Name").Value = LstViewUsers.Items(j).Text

                    rsAdd("Access Type").value = LstViewUsers.Items(j).SubItems(1).Text
                    rsAdd("Rights").value = LstViewUsers.Items(j).SubItems(2).Text
                    rsAdd("IsInherited").value = LstViewUsers.Items(j).SubItems(3).Text

                    ' SubItems(0) is the item text, so a count of 5 means Access Type, Rights,
                    ' IsInherited and ApplyTo are all present. That happens when
                    ' LoadSelectedAccounts found a non-empty ApplyTo. The flags are saved only in
                    ' that case, and only if both are non-empty.
                    If (LstViewUsers.Items(j).SubItems.Count = 5) Then

                        rsAdd("ApplyTo").Value = LstViewUsers.Items(j).SubItems(4).Text

                        If (Not String.IsNullOrEmpty(LstViewSIDHistory.Items(j).Text) And (Not String.IsNullOrEmpty(LstViewSIDHistory.Items(j).SubItems(1).Text))) Then

                            rsAdd("IFlg") = LstViewSIDHistory.Items(j).Text
                            rsAdd("PFlg") = LstViewSIDHistory.Items(j).SubItems(1).Text

                        End If


                    End If

                    rsAdd("AccountSID").Value = lstViewSIDs.Items(j).Text

                    ' Update commits the row built since AddNew.
                    rsAdd.Update()

                    i = i


                Next

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    Call CloseRecordset(rsAdd)

                Else

                    CloseRecordsetEx(rsAdd)

                End If


            End If

            ' The connection is closed after the recordset and with the helper that matches the
            ' backend.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                Call CloseConnection(cnAdd)

            Else

                CloseDBConnectionEx(cnAdd)

            End If


        End If

    End Sub

    ''' <summary>
    ''' Appends the accounts stored for ReportName to three list views in step: name and details to
    ''' LstViewUsers, flags to LstViewSIDHistory and the SID to lstViewSIDs. If FoldersListView has
    ''' no columns yet, the first row read chooses its column set.
    ''' </summary>
    Private Sub LoadSelectedAccounts(ByRef LstViewUsers As ListView, ByRef LstViewSIDHistory As ListView, ByRef lstViewSIDs As ListView, ByRef ReportName As String)

        On Error Resume Next

        Dim j As Boolean
        Dim bIsDBConnect, bIsRecordsetExist As Boolean
        Dim rsAdd As Object
        Dim cnAdd As Object
        Dim ResName As String
        Dim AccName As String
        Dim GrpName As String
        Dim QuerStr As String
        Dim IsInherit, ApplyTo, IFlg, PFlg, Accsid, AccRights As String


        bIsDBConnect = False

        ResName = String.Empty

        Cursor.Current = Cursors.WaitCursor

        LockWindowUpdate(LstViewUsers.Handle.ToInt32)

        EvaluationLimitWarned = False

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            cnAdd = CreateObject("ADODB.Connection")
            bIsDBConnect = OpenConnection(cnAdd, StartupModule.GObj_DataHandler.DbName("Permission Manager"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            bIsDBConnect = OpenDBConnectionEx(cnAdd, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            ' Call Open database function
            ResName = StartupModule.GObj_DataHandler.GetTableResName("Permission Manager")

        End If


        If bIsDBConnect Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                rsAdd = CreateObject("ADODB.Recordset")
                QuerStr = "Select * from [tblCopySelectedAccounts] where [TaskName] = " & Quotes(ReportName)
                bIsRecordsetExist = OpenRecordSet(rsAdd, QuerStr, cnAdd, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                QuerStr = "Select * from [" & ResName & "tblCopySelectedAccounts] where [TaskName] = " & Quotes(ReportName)
                bIsRecordsetExist = mGlob.OpenRecordsetEx(cnAdd, rsAdd, QuerStr)

            End If

            If bIsRecordsetExist Then

                'Check for records
                j = rsAdd.EOF

                While Not rsAdd.EOF

                    ' Under Resume Next, a field that cannot be read into a String leaves the
                    ' variable unchanged.
                    AccName = rsAdd("Account Name").Value
                    GrpName = rsAdd("Access Type").Value
                    AccRights = rsAdd("Rights").value
                    IsInherit = rsAdd("IsInherited").Value
                    ApplyTo = rsAdd("ApplyTo").Value
                    Accsid = rsAdd("AccountSID").Value
                    IFlg = rsAdd("IFlg").Value
                    PFlg = rsAdd("PFlg").value

                    ' Clear any existing error
                    Err.Clear()

                    Dim itmX As System.Windows.Forms.ListViewItem

                    ' Only the first row decides the columns, because the count is no longer zero
                    ' afterward. A non-empty ApplyTo adds SizeColumn as a fifth column, and an
                    ' empty one gives four columns.
                    If FoldersListView.Columns.Count = 0 Then
                        If ApplyTo <> vbNullString Then
                            'Adds Details Columns Headers
                            FoldersListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {FolderNameColumn, _
                                 FolderPathColumn, StatusColumn, TypeColumn, SizeColumn})
                        Else
                            'Adds Details Columns Headers
                            FoldersListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {FolderNameColumn, _
                                 FolderPathColumn, StatusColumn, TypeColumn})
                        End If
                    End If

                    itmX = LstViewUsers.Items.Add(AccName)

                    itmX.SubItems.Add(GrpName)
                    itmX.SubItems.Add(AccRights)

                    itmX.SubItems.Add(IsInherit)

                    ' Adding ApplyTo only when it is non-empty makes SubItems.Count equal 5, which
                    ' is the test SaveSelectedAccounts uses.
                    If ApplyTo <> vbNullString Then

                        itmX.SubItems.Add(ApplyTo)

                    End If


                    itmX = Nothing

                    ' The SID history entry holds the flags only when both are non-empty; otherwise
                    ' an empty entry is added, so LstViewSIDHistory stays the same length as LstViewUsers.
                    If Not String.IsNullOrEmpty(IFlg) = True And Not String.IsNullOrEmpty(PFlg) = True Then
                        Dim itmY As Windows.Forms.ListViewItem = LstViewSIDHistory.Items.Add(IFlg)
                        itmY.SubItems.Add(PFlg)
                        itmY = Nothing
                    Else
                        LstViewSIDHistory.Items.Add(String.Empty).SubItems.Add(String.Empty)
                    End If

                    ' One SID is added per row, which keeps lstViewSIDs the same length as
                    ' LstViewUsers.
                    lstViewSIDs.Items.Add(Accsid)

                    ' The locals are cleared for each row, so a field that fails to read on the
                    ' next row gives an empty value instead of this row's value.
                    AccName = String.Empty
                    GrpName = String.Empty
                    AccRights = String.Empty
                    IsInherit = String.Empty
                    ApplyTo = String.Empty
                    Accsid = String.Empty
                    IFlg = String.Empty
                    PFlg = String.Empty

                    rsAdd.MoveNext()

                End While

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    CloseRecordset(rsAdd)

                Else

                    CloseRecordsetEx(rsAdd)

                End If


            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                CloseConnection(cnAdd)

            Else

                CloseDBConnectionEx(cnAdd)

            End If

        End If

        ' Restores redrawing and the cursor, and is reached even when earlier steps fail.
        LockWindowUpdate(0)

        Cursor.Current = Cursors.Default

    End Sub
End Class
End Namespace
