' Keeps the permissions-modifier form's account grids, custom folder tree and rights text in step.
' Clicking or arrowing through SecondaryGrid or SelectionGrid stores the chosen entry's index into
' mGlob.shareEnum.Shares, its name and its SID in form fields. It also clears the other grid's
' highlight and reloads the permission view for that entry. Folders reach FolderTree either one at
' a time from a folder browser or in bulk from a text file: OnImportFromFileClick stores the file
' name and opens a progress dialog with the form as its data collector, and Prepare runs the
' import and reports the outcome. Rights labels become one separator-joined string by clearing
' _accessLabels and _separatedRights, then letting AppendRightIfNotCovered drop each label that a
' broader right in _accessLabels already covers.
Imports System.Security.AccessControl
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Selecting a row in SecondaryGrid makes that single share entry the current selection: column
    ''' 3 holds its index into mGlob.shareEnum.Shares and column 0 holds its display name. Header
    ''' clicks arrive with RowIndex -1 and are ignored.
    ''' </summary>
    Private Sub OnAdvancedAccountCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SecondaryGrid.CellClick
        Try
            If (e.RowIndex >= 0) Then
                Dim cell As DataGridViewCell
                ' Clearing the basic grid's highlight leaves only one grid looking selected; if
                ' SelectionGrid has no current cell this throws and the error is logged.
                SelectionGrid.CurrentCell.Selected = False

                Me.ButtonPanel.Enabled = True
                Dim selectedaccountname As String = String.Empty
                ' Records that the current account came from the advanced grid, not the basic one.
                Me.IsBasicAccountSelected = False

                If (e.RowIndex >= 0) Then
                    cell = Me.SecondaryGrid.Rows(e.RowIndex).Cells(3)
                    ' _rowCount is used as the Shares index, not as a count; the late-bound cell
                    ' value is converted to an integer here.
                    _rowCount = cell.Value
                    selectedaccountname = SecondaryGrid.Rows.Item(e.RowIndex).Cells(0).Value.ToString()
                    Me.selectedaccountname = selectedaccountname
                    Me.selectedaccountSid = NTFSSecurityManagementSuiteCommon.mGlob.shareEnum.Shares(_rowCount).Sidvalue
                    ' Only this entry's index remains in lstindex, and SelectedAccount starts
                    ' empty.
                    Me.lstindex.Clear()
                    Me.lstindex.Add(_rowCount)
                    Me.SelectedAccount.Clear()
                    ' InitializeAdvancedPermissionGrid runs before ShowSelectedShareInfo, which
                    ' receives the same name and Shares index just stored in the fields.
                    InitializeAdvancedPermissionGrid()
                    ShowSelectedShareInfo(selectedaccountname, _rowCount)
                    Me.GridPanel.Enabled = True
                    Me.RightsGrid.CurrentCell.Selected = False

                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdAdvancedAccounts_CellClick")
        End Try
    End Sub

    ''' <summary>
    ''' Arrow keys in SelectionGrid reload the basic view for the row the cursor is about to reach.
    ''' KeyDown fires before the grid moves its current cell, so the target row is computed by hand
    ''' as the current row plus or minus one.
    ''' </summary>
    Private Sub OnBasicAccountsKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SelectionGrid.KeyDown
        Try
            If (e.KeyCode = Keys.Down Or e.KeyCode = Keys.Up) Then
                If (SelectionGrid.RowCount > 0) Then

                    SecondaryGrid.CurrentCell.Selected = False

                    ' Skips Up on the first row and Down on the last, where the grid will not
                    ' move; for example, with 4 rows and the cursor on row 3, Down is ignored
                    ' while Up targets row 2.
                    If (Not (SelectionGrid.CurrentCell.RowIndex = 0 And e.KeyCode = Keys.Up) And Not (SelectionGrid.CurrentCell.RowIndex = (SelectionGrid.Rows.Count - 1) And e.KeyCode = Keys.Down)) Then


                        Dim rowIndex As Integer
                        If (e.KeyCode = Keys.Down) Then
                            rowIndex = SelectionGrid.CurrentCell.RowIndex + 1
                        Else
                            rowIndex = SelectionGrid.CurrentCell.RowIndex - 1
                        End If


                        Dim selectedaccountname As String = String.Empty
                        Dim columnIndex As Integer = SelectionGrid.CurrentCell.ColumnIndex
                        Dim cell As DataGridViewCell

                        cell = Me.SelectionGrid.Rows(rowIndex).Cells(columnIndex)
                        ' In this grid column 1 carries the Shares index used for the SID lookup,
                        ' while the name comes from whichever column the cursor is in.
                        Dim groupIndexCell As DataGridViewCell = Me.SelectionGrid.Rows(rowIndex).Cells(1)
                        _rowCount = groupIndexCell.Value
                        Me.selectedaccountname = selectedaccountname
                        Me.selectedaccountSid = mGlob.shareEnum.Shares(_rowCount).Sidvalue
                        Me.IsBasicAccountSelected = True

                        ' The name field is set to the target cell's value after the SID lookup,
                        ' so both fields describe the target row before the reload below.
                        selectedaccountname = cell.Value
                        Me.selectedaccountname = selectedaccountname

                        Me.lstindex.Clear()
                        Me.SelectedAccount.Clear()
                        ' Basic rows are reloaded and the matching share is located by name and
                        ' SID; lstindex and SelectedAccount stay empty rather than being seeded as
                        ' in the advanced handlers.
                        LoadBasicPermissionRows()
                        SelectMatchingShare(selectedaccountname, Me.selectedaccountSid)
                        Me.PermissionsGrid.CurrentCell.Selected = False

                    End If

                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdBasicAccounts_KeyDown")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same target-row logic as the basic handler, applied to SecondaryGrid, and the same
    ''' steps as a mouse click there, except that selectedaccountSid and GridPanel are not updated.
    ''' </summary>
    Private Sub OnAdvancedAccountsKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SecondaryGrid.KeyDown

        Try
            If (e.KeyCode = Keys.Down Or e.KeyCode = Keys.Up) Then
                If (SecondaryGrid.RowCount > 0) Then

                    SelectionGrid.CurrentCell.Selected = False

                    If (Not (SecondaryGrid.CurrentCell.RowIndex = 0 And e.KeyCode = Keys.Up) And Not (SecondaryGrid.CurrentCell.RowIndex = (SecondaryGrid.Rows.Count - 1) And e.KeyCode = Keys.Down)) Then


                        Dim rowIndex As Integer
                        If (e.KeyCode = Keys.Down) Then
                            rowIndex = SecondaryGrid.CurrentCell.RowIndex + 1
                        Else
                            rowIndex = SecondaryGrid.CurrentCell.RowIndex - 1
                        End If


                        Dim selectedaccountname As String = String.Empty
                        Dim cell As DataGridViewCell
                        Me.IsBasicAccountSelected = False

                        Me.ButtonPanel.Enabled = True
                        ' Column 3 of the target row gives the Shares index and column 0 gives the
                        ' name.
                        cell = Me.SecondaryGrid.Rows(rowIndex).Cells(3)
                        _rowCount = cell.Value
                        selectedaccountname = SecondaryGrid.Rows.Item(rowIndex).Cells(0).Value.ToString()
                        Me.selectedaccountname = selectedaccountname
                        Me.lstindex.Clear()
                        Me.lstindex.Add(_rowCount)
                        Me.SelectedAccount.Clear()
                        InitializeAdvancedPermissionGrid()
                        ShowSelectedShareInfo(selectedaccountname, _rowCount)
                        Me.RightsGrid.CurrentCell.Selected = False

                    End If

                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdAdvancedAccounts_KeyDown")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the folder browser and, on OK, keeps the chosen path in _resultText before handing it
    ''' to AddCustomFolder; any other dialog result does nothing.
    ''' </summary>
    Private Sub OnBrowseFolderClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Folder As DialogResult
        Folder = FolderBrowser.ShowDialog
        If Folder = Windows.Forms.DialogResult.OK Then
            Me._resultText = FolderBrowser.SelectedPath
            Call AddCustomFolder(Me._resultText)
        End If
    End Sub
    ''' <summary>
    ''' Adds a single browsed path to FolderTree after checking that its computer resolves to a
    ''' domain and an account name and that the path exists.
    ''' </summary>
    Private Sub AddCustomFolder(ByVal Path As String)
        Dim ComputerName As String = ""
        Dim shareName As String = ""
        Dim domainAccountName As String = ""
        Dim domainName As String = ""
        Dim UNCPath As String
        Dim localShare As Object = Nothing
        Try
            UNCPath = Path
            ' This branch only validates the text with ReportHelpers.IsValidUNCPath and returns on
            ' failure; it adds no node.
            If (String.Equals(CStr(UNCPath.IndexOf(1)), "/", StringComparison.InvariantCultureIgnoreCase)) Then
                If Not ReportHelpers.IsValidUNCPath(UNCPath) Then
                    MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                    Return
                End If
            Else
                ' The computer name is parsed out of the path and then resolved; domainName and
                ' domainAccountName are read back after the call.
                NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(UNCPath, ComputerName)
                NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(ComputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), domainName, domainAccountName, localShare)
                ' When either value is empty, the method returns silently with no message and no
                ' node.
                If Not (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(domainName)) And Not (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(domainAccountName)) Then
                    ' An existing directory and an existing file are both accepted and added the
                    ' same way; anything else shows an error.
                    If (IO.Directory.Exists(UNCPath)) Then
                        Call AddCustomFolderNode(Me.FolderTree, UNCPath)

                    ElseIf (IO.File.Exists(UNCPath)) Then
                        Call AddCustomFolderNode(Me.FolderTree, UNCPath)
                    Else
                        MsgBox("The folder UNC path is incorrect.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                        Return
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Addcustomfoldertolist")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected FolderTree node only when its parent is named Custom, compared without
    ''' case.
    ''' </summary>
    Private Sub OnRemoveFolderClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            Dim count As Int16
            Dim DirNode As System.Windows.Forms.TreeNode = Nothing
            count = FolderTree.SelectedNode.GetNodeCount(True)
            ' count <> Nothing compares with 0, so removal runs only when the selected node has at
            ' least one descendant. GetNodeCount(True) counts the whole subtree: a node with 2
            ' children that each have 1 child gives 4.
            If (count <> Nothing) Then
                With FolderTree.SelectedNode
                    If ((String.Equals(.Parent.Name, "Custom", StringComparison.InvariantCultureIgnoreCase))) Then
                        ' When this is the last child, the Custom node is removed too; DirNode is
                        ' captured first because a removed node no longer has a Parent.
                        If (.Parent.Nodes.Count <= 1) Then
                            DirNode = .Parent
                            .Remove()
                            DirNode.Remove()
                        Else
                            .Remove()
                            ' Refreshes the form's parent control after removing a node that still
                            ' has siblings.
                            Me.Parent.Refresh()
                        End If
                    Else
                        MsgBox("Unable to Remove the selected Folder path.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                    End If
                End With
            End If
        Catch ex As exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnRemove_Click""")
        End Try
    End Sub

    ''' <summary>
    ''' Picks a .txt file with MainForm's shared open-file dialog and starts the import under a
    ''' progress dialog. The file name is stored in _selectedDomain, which Prepare reads.
    ''' </summary>
    Private Sub OnImportFromFileClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        My.Forms.MainForm.dlgOpenFile.FileName = ""
        My.Forms.MainForm.dlgOpenFile.Filter = "Text Documents (*.txt)|*.txt"
        If My.Forms.MainForm.dlgOpenFile.ShowDialog() = DialogResult.OK Then
            Me._selectedDomain = My.Forms.MainForm.dlgOpenFile.FileName
        End If
        ' On Cancel the field keeps whatever value it held before, so this check sees that earlier
        ' value.
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Me._selectedDomain) Then
            mobjupdateDialog = New ProgressDialogController
            mobjupdateDialog.DialogCaption = "Importing..."
            ' The form itself is passed as the data collector, and mobjupdateDialog is kept in a
            ' field so Prepare and the import loop can update it.
            mobjupdateDialog.DataCollectorObject = Me
            mobjupdateDialog.ProgressDialog = My.Forms.ProgressDialog
            mobjupdateDialog.ShowDialog()
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' Runs the import for the file in _selectedDomain while the progress dialog is open, then
    ''' closes the dialog and reports success or failure in a message box.
    ''' </summary>
    Public Sub Prepare()
        Try
            Dim Reportstatus As Boolean
            If (mobjupdateDialog IsNot Nothing) Then
                ' The import loop has no cancel check, and the cancel button is hidden for the
                ' run.
                mobjupdateDialog.ShowCancelButton(False)
                mobjupdateDialog.SetReportDescription("Processing """ & Me._selectedDomain & """. Please wait...")
                Reportstatus = ImportUNCFolderPathListFromFile(Me._selectedDomain)
            End If
            ' CloseDialog sits outside the If, so with no dialog object this line throws and goes
            ' to the log without any message box.
            mobjupdateDialog.CloseDialog()
            ' Reportstatus stays False when no import ran, which produces the failure message.
            If Reportstatus Then
                MsgBox("Imported successfully.", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            Else
                MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Prepare")
        End Try
    End Sub

    ''' <summary>
    ''' Reads UNC paths from a text file and adds each one that resolves and exists to FolderTree.
    ''' Returns True only if at least one entry was added and no resolved entry pointed at a missing
    ''' path.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        On Error GoTo ErrHandler

        Dim bIsImportSuccessfull As Boolean
        Dim strUNCFolderPath As String = ""
        Dim intFileNumber As Short

        ' The function name is set here, but the Return statements hand back bIsImportSuccessfull,
        ' so that local decides the result.
        ImportUNCFolderPathListFromFile = False

        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilePathName) Then
            Cursor.Current = Cursors.WaitCursor
            ' FreeFile gives an unused file number of 1 or more; the number stays 0 when the path
            ' is empty, and the exit block uses that to skip FileClose.
            intFileNumber = FreeFile()

            ' Opening file for user input
            FileOpen(intFileNumber, strFilePathName, OpenMode.Input)

            ' Input reads one delimited field per call, so a comma or quotes inside a line split
            ' it into separate values.
            Do Until EOF(intFileNumber)
                ' Reading data from text file 
                Input(intFileNumber, strUNCFolderPath)
                strUNCFolderPath = Trim(strUNCFolderPath)

                ' One trailing backslash is dropped before validation, so \\server\share\ becomes
                ' \\server\share; a second trailing backslash would remain.
                If Strings.Right(strUNCFolderPath, 1) = "\" Then
                    strUNCFolderPath = Mid(strUNCFolderPath, 1, Len(strUNCFolderPath) - 1)
                End If

                ' Lines that fail the UNC check are skipped without a message and do not change
                ' the result.
                If ReportHelpers.IsValidUNCPath(Trim(strUNCFolderPath)) Then
                    If Not (mobjupdateDialog Is Nothing) Then mobjupdateDialog.SetReportItemDescription(strUNCFolderPath)
                    Dim ComputerName As String = String.Empty
                    Dim domainName As String = String.Empty
                    Dim domainAccountName As String = String.Empty
                    Dim localshare As Object = Nothing
                    NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strUNCFolderPath, ComputerName)
                    NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(ComputerName, Nothing, Nothing, True, Me.Handle.ToInt32(), domainName, domainAccountName, localshare)
                    ' Entries whose computer does not resolve to both a domain and an account name
                    ' are also skipped silently.
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(domainName) And Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(domainAccountName) Then
                        If (IO.Directory.Exists(strUNCFolderPath)) Then
                            Call AddCustomFolderNode(Me.FolderTree, strUNCFolderPath)
                            bIsImportSuccessfull = True

                        ElseIf (IO.File.Exists(strUNCFolderPath)) Then
                            Call AddCustomFolderNode(Me.FolderTree, strUNCFolderPath)
                            bIsImportSuccessfull = True
                        Else
                            MsgBox("The folder UNC path is incorrect.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                            bIsImportSuccessfull = False
                            ' A resolved path that is neither a directory nor a file stops the
                            ' whole import with False, even if earlier entries were already added
                            ' to the tree.
                            GoTo ErrHandler_Exit
                        End If
                    End If
                End If
            Loop
        End If
ErrHandler_Exit:
        ' Every exit, normal or through the error handler, passes here to close the file and
        ' restore the cursor.
        If Not intFileNumber = Nothing Then FileClose(intFileNumber)
        Cursor.Current = Cursors.Default
        Return bIsImportSuccessfull
' Any runtime error is logged, forces False, and resumes at the exit block so the file is still
' closed.
ErrHandler:
        Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ImportUNCFolderPathListFromFile")
        bIsImportSuccessfull = False
        Resume ErrHandler_Exit
    End Function

    ''' <summary>
    ''' Scans column 5 for the text Check in any case and stops at the first match. On an exception
    ''' the error is logged and the function falls through, returning the Boolean default False.
    ''' </summary>
    Private Function HasBasicAccountChecked(ByVal datagridname As DataGridView) As Boolean
        Try
            Dim accntselected As Boolean
            Dim cell As DataGridViewCell
            Dim rowcount As Integer
            accntselected = False
            For rowcount = 0 To (datagridname.Rows.Count - 1) Step 1
                cell = datagridname.Rows(rowcount).Cells(5)
                If String.Equals(CStr(cell.Value), "Check", StringComparison.InvariantCultureIgnoreCase) Then
                    accntselected = True
                    Exit For
                End If
            Next
            Return accntselected
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsAccountSelected")
        End Try
    End Function

    ''' <summary>
    ''' Same scan as HasBasicAccountChecked but on column 3; an empty grid gives False.
    ''' </summary>
    Private Function HasAdvancedAccountChecked(ByVal datagridname As DataGridView) As Boolean
        Try
            Dim accntselected As Boolean
            Dim cell As DataGridViewCell
            Dim rowcount As Integer
            accntselected = False
            For rowcount = 0 To (datagridname.Rows.Count - 1) Step 1
                cell = datagridname.Rows(rowcount).Cells(3)
                If String.Equals(CStr(cell.Value), "Check", StringComparison.InvariantCultureIgnoreCase) Then
                    accntselected = True
                    Exit For
                End If
            Next
            Return accntselected
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsAccountSelected")
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds lstindex and SelectedAccount from the checked rows of both grids and returns the
    ''' SelectedAccount field itself. Keys are Shares indexes and values are account names.
    ''' </summary>
    Private Function CollectCheckedAccounts() As Dictionary(Of Integer, String)

        ' With Int16 counters, a grid of more than 32767 rows raises an overflow, and with no
        ' handler here it reaches the caller.
        Dim count, basicCount As Int16
        Dim indexcount As Integer
        Dim accntName As String = String.Empty
        SelectedAccount.Clear()
        lstindex.Clear()

        Dim StartIndex As Integer = 0
        For count = StartIndex To (SecondaryGrid.Rows.Count - 1) Step 1
            ' Advanced rows: column 5 is the check mark, column 4 the Shares index and column 1
            ' the name. Two checked rows with the same index make Dictionary.Add throw.
            If String.Equals(CStr(SecondaryGrid.Item(5, count).Value), "Check", StringComparison.InvariantCultureIgnoreCase) Then
                lstindex.Add(SecondaryGrid.Item(4, count).Value)
                SelectedAccount.Add(SecondaryGrid.Item(4, count).Value, SecondaryGrid.Item(1, count).Value)
            End If

        Next

        Dim StartIndex1 As Integer = 0

        For basicCount = StartIndex1 To (SelectionGrid.RowCount - 1) Step 1
            ' Basic rows: a check in column 3 selects every Shares entry whose AccountName matches
            ' column 1 ignoring case, so one basic row can yield several indexes.
            If String.Equals(CStr(SelectionGrid.Item(3, basicCount).Value), "Check", StringComparison.InvariantCultureIgnoreCase) Then
                accntName = SelectionGrid.Item(1, basicCount).Value
                ' Scans from the last Shares entry to the first; if entries 2 and 7 match, 7 is
                ' added before 2.
                For indexcount = (mGlob.shareEnum.Shares.Length - 1) To 0 Step -1
                    If String.Equals(accntName, mGlob.shareEnum.Shares(indexcount).AccountName, StringComparison.InvariantCultureIgnoreCase) Then
                        ' lstindex skips indexes already taken from the advanced grid or from an
                        ' earlier basic row, which keeps SelectedAccount's keys unique here.
                        If (Not (lstindex.Contains(mGlob.shareEnum.Shares(indexcount).Index))) Then
                            lstindex.Add(mGlob.shareEnum.Shares(indexcount).Index)
                            SelectedAccount.Add(mGlob.shareEnum.Shares(indexcount).Index, mGlob.shareEnum.Shares(indexcount).AccountName)
                        End If
                    End If
                Next
            End If
        Next

        Return SelectedAccount
    End Function

    ''' <summary>
    ''' Handles btnRefresh.Click by emptying PermissionsGrid's rows; no other state changes.
    ''' </summary>
    Private Sub OnClearBasicRows(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        Me.PermissionsGrid.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Turns a FileSystemRights value into display text. Both shared lists are cleared before
    ''' GetRightsLabels runs, and AppendRightIfNotCovered later decides what to suppress from
    ''' whatever _accessLabels holds at that point. An exception leaves the empty string.
    ''' </summary>
    Private Function GetSeparatedRightsText(ByVal permission As FileSystemRights) As String
        Dim sepPermission As String = String.Empty
        Dim Advancedpermissionlist As List(Of String) = Nothing
        Try
            _accessLabels.Clear()
            _separatedRights.Clear()
            Advancedpermissionlist = GetRightsLabels(permission)
            sepPermission = JoinRightNames(Advancedpermissionlist)

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SeperateBasicandAdvancedPermission")
        End Try
        Return sepPermission
    End Function

    ''' <summary>
    ''' True when the value contains every bit of at least one of Write, ReadAndExecute, Read,
    ''' Modify or FullControl. FileSystemRights.Read combines ReadData, ReadExtendedAttributes,
    ''' ReadAttributes and ReadPermissions, so ReadData plus ReadAttributes alone gives False, while
    ''' FullControl gives True.
    ''' </summary>
    Private Function HasStandardRights(ByVal permission As FileSystemRights) As Boolean
        Dim AllowedBasicOrNOt As Boolean = False
        If ((permission And FileSystemRights.Write) = FileSystemRights.Write) Or ((permission And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute) Or ((permission And FileSystemRights.Read) = FileSystemRights.Read) Or ((permission And FileSystemRights.Modify) = FileSystemRights.Modify) Or ((permission And FileSystemRights.FullControl) = FileSystemRights.FullControl) Then
            AllowedBasicOrNOt = True
        Else
            AllowedBasicOrNOt = False
        End If
        Return AllowedBasicOrNOt

    End Function

    ''' <summary>
    ''' Passes each label through AppendRightIfNotCovered and joins the survivors in
    ''' _separatedRights with _listSeparator between items and none after the last. _separatedRights
    ''' is not cleared here, so the caller must clear it first, as GetSeparatedRightsText does.
    ''' </summary>
    Private Function JoinRightNames(ByVal AdvancedRightList As List(Of String)) As String
        Dim Sepadvncpermission As String = String.Empty
        Dim currntpermission As New System.Text.StringBuilder
        Dim permissionlistcount As Int16
        Dim advnpermissionname As String

        Try
            For Each advnpermissionname In AdvancedRightList
                AppendRightIfNotCovered(advnpermissionname)
            Next
            ' For example, with survivors Modify and Delete and a comma as the separator, the text
            ' is Modify,Delete; an empty list gives the empty string.
            For permissionlistcount = 0 To (_separatedRights.Count - 1) Step 1
                If permissionlistcount <> (_separatedRights.Count - 1) Then
                    currntpermission.Append(_separatedRights(permissionlistcount).ToString()).Append(_listSeparator)
                Else
                    currntpermission.Append(_separatedRights(permissionlistcount).ToString())

                End If
            Next
            Sepadvncpermission = currntpermission.ToString()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "TraverseListandSeperateRights")
        End Try
        Return Sepadvncpermission
    End Function

    ''' <summary>
    ''' Appends one label to _separatedRights unless a broader right already in _accessLabels covers
    ''' it; labels matching no case are dropped. Suppression reads _accessLabels, not
    ''' _separatedRights, so label order does not change the outcome, and a repeated label is
    ''' appended twice.
    ''' </summary>
    Private Sub AppendRightIfNotCovered(ByVal permission As String)
        Dim checkpermission As String = String.Empty
        Try
            Select Case permission
                ' Full Control is always kept.
                Case "Full Control"
                    _separatedRights.Add("Full Control")
                    checkpermission = "Full Control"
                Case "Modify"
                    If Not _accessLabels.Contains("Full Control") Then
                        _separatedRights.Add("Modify")
                        checkpermission = "Modify"
                    End If
                Case "ReadAndExecute"
                    If Not (_accessLabels.Contains("Full Control") Or _accessLabels.Contains("Modify")) Then
                        _separatedRights.Add("ReadAndExecute")
                        checkpermission = "ReadAndExecute"
                    End If
                Case "Read"
                    If Not (_accessLabels.Contains("Full Control") Or _accessLabels.Contains("Modify") Or _accessLabels.Contains("ReadAndExecute")) Then
                        _separatedRights.Add("Read")
                        checkpermission = "Read"
                    End If
                Case "Write"
                    If Not (_accessLabels.Contains("Full Control") Or _accessLabels.Contains("Modify")) Then
                        _separatedRights.Add("Write")
                        checkpermission = "Write"
                    End If
                Case "Traverse Folder / Execute File"
                    If Not (_accessLabels.Contains("Full Control") Or _accessLabels.Contains("Modify") Or _accessLabels.Contains("ReadAndExecute")) Then
                        _separatedRights.Add("Traverse Folder / Execute File")
                        checkpermission = "Traverse Folder / Execute File"
                    End If
                Case "List Folder / Read Data"
                    If Not (_accessLabels.Contains("Full Control") Or _accessLabels.Contains("Modify") Or _accessLabels.Contains("ReadAndExecute") Or _accessLabels.Contains("Read")) Then
                        _separatedRights.Add("List Folder / Read Data")
                        checkpermission = "List Folder / Read Data"
                    End If
                ' For example, with _accessLabels holding Read, Write and Read Attributes, the
                ' labels Read and Write are kept and Read Attributes is dropped because Read
                ' covers it.
                Case "Read Attributes"
                    If Not (_accessLabels.Contains("Full Control") Or _accessLabels.Contains("Modify") Or _accessLabels.Contains("ReadAndExecute") Or _accessLabels.Contains("Read")) Then
                        _separatedRights.Add("Read Attributes")
                        checkpermission = "Read Attributes"
                    End If
                Case "Read Extended Attributes"
                    If Not (_accessLabels.Contains("Full Control") Or _accessLabels.Contains("Modify") Or _accessLabels.Contains("ReadAndExecute") Or _accessLabels.Contains("Read")) Then
                        _separatedRights.Add("Read Extended Attributes")
                        checkpermission = "Read Extended Attributes"
                    End If
                ' The write-detail rights are covered by Write, Modify or Full Control, mirroring
                ' the read-detail rights above.
                Case "Create Files / Write Data"
                    If Not (_accessLabels.Contains("Full Control") Or _accessLabels.Contains("Modify") Or _accessLabels.Contains("Write")) Then
                        _separatedRights.Add("Create Files / Write Data")
                        checkpermission = "Create Files / Write Data"
                    End If
                Case "Create Folders / Append Data"
                    If Not (_accessLabels.Contains("Full Control") Or _accessLabels.Contains("Modify") Or _accessLabels.Contains("Write")) Then
                        _separatedRights.Add("Create Folders / Append Data")
                        checkpermission = "Create Folders / Append Data"
                    End If

                Case "Write Attributes"
                    If Not (_accessLabels.Contains("Full Control") Or _accessLabels.Contains("Modify") Or _accessLabels.Contains("Write")) Then
                        _separatedRights.Add("Write Attributes")
                        checkpermission = "Write Attributes"
                    End If
                Case "Write Extended Attributes"
                    If Not (_accessLabels.Contains("Full Control") Or _accessLabels.Contains("Modify") Or _accessLabels.Contains("Write")) Then
                        _separatedRights.Add("Write Extended Attributes")
                        checkpermission = "Write Extended Attributes"
                    End If
                ' Delete Subfolders and Files, Change Permissions and Take Ownership are covered
                ' only by Full Control, so they still appear next to Modify; plain Delete is also
                ' covered by Modify.
                Case "Delete Subfolders and Files"
                    If Not _accessLabels.Contains("Full Control") Then
                        _separatedRights.Add("Delete Subfolders and Files")
                        checkpermission = "Delete Subfolders and Files"
                    End If
                Case "Delete"
                    If Not (_accessLabels.Contains("Full Control") Or _accessLabels.Contains("Modify")) Then
                        _separatedRights.Add("Delete")
                        checkpermission = "Delete"
                    End If
                Case "Read Permissions"
                    If Not (_accessLabels.Contains("Full Control") Or _accessLabels.Contains("Modify") Or _accessLabels.Contains("ReadAndExecute") Or _accessLabels.Contains("Read")) Then
                        _separatedRights.Add("Read Permissions")
                        checkpermission = "Read Permissions"
                    End If
                Case "Change Permissions"
                    If Not _accessLabels.Contains("Full Control") Then
                        _separatedRights.Add("Change Permissions")
                        checkpermission = "Change Permissions"
                    End If
                Case "Take Ownership"
                    If Not _accessLabels.Contains("Full Control") Then
                        _separatedRights.Add("Take Ownership")
                        checkpermission = "Take Ownership"
                    End If
            End Select
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SeperateallRights")
        End Try
    End Sub

End Class
End Namespace
