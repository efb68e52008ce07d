' Imports a text file of UNC paths into the folder tree, removes one account's basic permissions,
' and applies inheritance choices to the selected folder or share. Both permission actions follow
' the same sequence. They check the evaluation task counter, fill a PermissionManagerinfo, and
' pass it to PermissionAnalyser.Collect with a named operation. They then raise the shared task
' counter, log and report the outcome, clear mGlob.shareEnum, and rebuild the grids through
' AddPathItem and FillAccountGrids. The form fields lstindex, SelectedAccount, _evalLimitWarned,
' _isEvalVersion, _password and _selectedNodePath carry state between these steps. BuildRightsText
' empties _addedAccounts before JoinAdvancedRights reads it, so the list must be refilled by
' SelectRight between those two steps.
Imports ntfsm = NTFSManagerAnalyser
Imports System.IO
Imports System.Text
Imports System.Security.AccessControl
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports Pelvera.Windows.Application.UI

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmModifyPermissions
    Inherits System.Windows.Forms.Form

#Region "Properties"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Runs the import only when the progress dialog exists: it hides the dialog's cancel button,
    ''' shows the file path, and then reports the result in a message box. An exception is only
    ''' logged, and no message is shown to the user.
    ''' </summary>
    Public Sub Prepare()
        Try
            ' The status starts as False, so if no progress dialog is present the failure message
            ' is shown.
            Dim bln_ImportStatus As Boolean
            If (mobjupdateDialog IsNot Nothing) Then
                mobjupdateDialog.ShowCancelButton(False)
                mobjupdateDialog.SetReportDescription("Processing """ & _importFilePath & """. Please wait...")
                bln_ImportStatus = ImportUNCFolderPathListFromFile(_importFilePath)
            End If
            ' The dialog is closed whether or not the import succeeded, before either result
            ' message appears.
            mobjupdateDialog.CloseDialog()
            If (bln_ImportStatus = True) Then
                MsgBox("Imported successfully.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
            Else
                MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Prepare")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when at least one entry was added and no missing path stopped the loop. It
    ''' returns False for an empty file name, a file with no usable entries, a path that does not
    ''' exist, or any runtime error. Entries added before a failure stay in the tree.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        Dim BooleanType As Boolean
        Dim shrtFornum As Short
        ' Any runtime error, including a failed FileOpen, jumps to ErrHand. That handler logs the
        ' error, sets the result to False, and resumes at Fin so the file number is still closed.
        On Error GoTo ErrHand
        Dim strImportString As String
        Dim StrDnsm As String
        Dim strDomainname As String
        Dim strMasterfolderPath As String
        Dim objDomainSetting As Object
        strImportString = ""
        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilePathName) = False Then
            Cursor.Current = Cursors.WaitCursor
            ' shrtFornum stays 0 when the file name is empty, so Fin skips FileClose in that case.
            shrtFornum = FreeFile()
            FileOpen(shrtFornum, strFilePathName, OpenMode.Input)
            While Not (EOF(shrtFornum))
                ' Input reads one field, ending at a comma or a line break, so a line holding
                ' several comma-separated paths produces several entries.
                Input(shrtFornum, strImportString)
                strImportString = Trim(strImportString)
                ' Only a single trailing backslash is removed, so "\\srv\share\dir\" becomes
                ' "\\srv\share\dir" before validation and before the existence checks.
                If Strings.Right(strImportString, 1) = "\" Then
                    strImportString = Mid(strImportString, 1, Len(strImportString) - 1)
                End If
                ' Entries that are not valid UNC paths are skipped without a message and do not
                ' change the result.
                If (ReportHelpers.IsValidUNCPath(Trim(strImportString))) Then
                    If mobjupdateDialog IsNot Nothing Then
                        mobjupdateDialog.SetReportItemDescription(strImportString)
                    End If
                    ' The outputs are reset before each lookup, so values from an earlier line
                    ' cannot let this entry pass the domain check below.
                    StrDnsm = String.Empty
                    strDomainname = String.Empty
                    strMasterfolderPath = String.Empty
                    objDomainSetting = Nothing
                    ' The host part of the UNC path is extracted first, and the domain lookup then
                    ' resolves the domain name and master folder path for that host.
                    NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strImportString, StrDnsm)
                    NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(StrDnsm, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomainname, strMasterfolderPath, objDomainSetting)
                    ' An entry is added only when both the domain name and the master folder path
                    ' came back non-empty. Otherwise it is skipped silently and the result stays
                    ' as it was.
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainname) And Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strMasterfolderPath) Then
                        ' Both folders and files that exist are added as custom nodes, and each
                        ' success sets the result to True.
                        If Directory.Exists(strImportString) Then
                            AddCustomFolderNode(FolderTree, strImportString)
                            BooleanType = True
                        ElseIf File.Exists(strImportString) Then
                            AddCustomFolderNode(FolderTree, strImportString)
                            BooleanType = True
                        Else
                            ' The first valid path that does not exist ends the whole import with
                            ' False, even if earlier lines were added.
                            MsgBox("The folder UNC path is incorrect.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                            BooleanType = False
                            GoTo Fin
                        End If
                    End If
                End If
            End While
        End If

' Normal completion, the early exit for a missing path, and the error handler all meet here, so
' the file is closed and the cursor is restored on every path.
Fin:
        If shrtFornum <> 0 Then
            FileClose(shrtFornum)
        End If
        Cursor.Current = Cursors.Default
        ImportUNCFolderPathListFromFile = BooleanType
        Exit Function
ErrHand:
        mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ImportUNCFolderPathListFromFile")
        BooleanType = False
        Resume Fin
    End Function

    ''' <summary>
    ''' Removes the account on the first selected UsersGrid row. It gathers every share entry with
    ''' the same name and SID and runs the analyser's "RemoveAccountforModifier" operation on them.
    ''' It then logs, reports, and reloads the grids for the share path.
    ''' </summary>
    Private Sub OnRemoveAccountClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SixthActionButton.Click
        Dim PartialpermManagerinfoobj As New NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
        Dim Fpath As String = String.Empty
        Dim AccountName As String = String.Empty
        Dim ReportErrorDescription As String = String.Empty
        Dim blnNetBiosEnabled As Boolean
        Try
            ' If the backend was SQL Server, this is recorded, and the backend is switched to
            ' MSAccess for the whole removal. Fin and Finally both switch it back. Any other
            ' starting backend is left as MSAccess afterwards.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnNetBiosEnabled = True
            End If
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
            ' The target path comes from the first shareEnum entry, so shareEnum must already be
            ' filled. An empty array raises an exception, which goes to the Catch block and is
            ' only logged.
            Fpath = mGlob.shareEnum.Shares(0).sharepath
            Dim i As Integer
            Dim AccountIndex As Integer
            lstindex.Clear()
            SelectedAccount.Clear()
            ' The warned flag is reset on every click. Reaching the limit therefore shows the
            ' evaluation message each time and exits without removing anything.
            _evalLimitWarned = False
            If mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
                _isEvalVersion = True
            Else
                _isEvalVersion = False
            End If
            If _isEvalVersion = True Then
                If (mGlob.EvalRestrictioncount >= EvalRestrictionvalue) Then
                    If _evalLimitWarned = False Then
                        _evalLimitWarned = True
                        MsgBox("The Evaluation version only allows to run 25 task for a session", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                        Exit Sub
                    Else
                        GoTo Fin
                    End If
                End If
            End If

            ' Only the first selected row is used, even when more than one row is selected.
            If (UsersGrid.SelectedRows.Count >= 1) Then
                AccountName = UsersGrid.SelectedRows(0).Cells(0).Value
                Dim confirmResult As DialogResult = MessageBox.Show("Are you sure want to remove '" & AccountName & "' account from the Basic Permissions list?", _
                                                                       mVariables.GStr_MsgCap, _
                                                                       MessageBoxButtons.YesNo, _
                                                                       MessageBoxIcon.Question)
                If (confirmResult = System.Windows.Forms.DialogResult.Yes) Then
                    AccountName = UsersGrid.SelectedRows(0).Cells(0).Value
                    ' Cells(1) holds the row's index into shareEnum.Shares, and that index
                    ' supplies the SID to compare. A share entry matches only if its name is equal
                    ' ignoring case and its SID is the same.
                    AccountIndex = UsersGrid.SelectedRows(0).Cells(1).Value
                    For i = mGlob.shareEnum.Shares.Length - 1 To 0 Step -1
                        If (String.Equals(AccountName, mGlob.shareEnum.Shares(i).AccountName, StringComparison.InvariantCultureIgnoreCase)) Then
                            If (mGlob.shareEnum.Shares(AccountIndex).Sidvalue = mGlob.shareEnum.Shares(i).Sidvalue) Then
                                ' The Contains check keeps each index unique, so
                                ' SelectedAccount.Add never receives a duplicate key from this
                                ' loop.
                                If Not (lstindex.Contains(mGlob.shareEnum.Shares(i).Index)) Then
                                    lstindex.Add(mGlob.shareEnum.Shares(i).Index)
                                    SelectedAccount.Add(mGlob.shareEnum.Shares(i).Index, mGlob.shareEnum.Shares(i).AccountName)
                                End If
                            End If
                        End If
                    Next
                    ' A tree path that begins with "Local Drives" marks the target as a local
                    ' drive for the analyser.
                    _selectedNodePath = FolderTree.SelectedNode.FullPath.ToString()
                    If _selectedNodePath.StartsWith("Local Drives") Then
                        PartialpermManagerinfoobj.IslocalDrive = True
                    Else
                        PartialpermManagerinfoobj.IslocalDrive = False
                    End If

                    PartialpermManagerinfoobj.SharedFolder = Fpath

                    PartialpermManagerinfoobj.lstSelectedIndex = lstindex
                    PartialpermManagerinfoobj.SelectedAccountIndex = SelectedAccount


                    Dim ManagerAnalyser As ntfsm.PermissionAnalyser = New ntfsm.PermissionAnalyser()
                    ManagerAnalyser.BRSelectionInfoObject = PartialpermManagerinfoobj
                    ManagerAnalyser.Collect("RemoveAccountforModifier")
                    ' The evaluation counter rises once per removal, whether or not the analyser
                    ' reported errors.
                    mGlob.EvalRestrictioncount = mGlob.EvalRestrictioncount + 1


                    Dim strReporterrorString As String
                    ' Error strings are joined after "Errors: " with no separator between them.
                    If PartialpermManagerinfoobj.IsErrorFreeStatus Then
                        ReportErrorDescription = "Task Completed Successfully"
                    Else
                        ReportErrorDescription = "Task completed with the following errors."
                        ReportErrorDescription = ReportErrorDescription & vbCrLf
                        ReportErrorDescription = ReportErrorDescription & "Errors: "
                        For Each strReporterrorString In PartialpermManagerinfoobj.ErrorDescription
                            ReportErrorDescription = ReportErrorDescription & strReporterrorString
                        Next
                    End If

                    ' The outcome is logged and reported before the share data is cleared and
                    ' reloaded.
                    mGlob.RemoveBasicAccountModifierLog("Remove Basic Account", Fpath, AccountName, ReportErrorDescription)
                    ReportHelpers.ModifierReport("Remove Basic Account", Fpath, AccountName, " ", True, " ", ReportErrorDescription, " ")
                    PartialpermManagerinfoobj = Nothing
                    ManagerAnalyser = Nothing
                    ' shareEnum is emptied so that AddPathItem can fill it again for Fpath.
                    ' FillAccountGrids then redraws both account grids. The grid panel is left
                    ' disabled and the rights option is reset.
                    mGlob.shareEnum.Clear()
                    AddPathItem(Fpath)
                    FillAccountGrids(UsersGrid, GroupsGrid)
                    DomainsGrid.Rows.Clear()
                    PermissionsGrid.Rows.Clear()
                    GridPanel.Enabled = False
                    cmboxRightsOption.Text = "This folder, subfolders and files"
                    GridPanel.Show()
                    GridPanel.BringToFront()
                End If
            Else
                MsgBox("Select at least one account to remove from the Basic Permissions accounts.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                Exit Sub
            End If

Fin:
            If blnNetBiosEnabled = True Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "btnRemoveAccount_Click", MODULE_NAME)
        Finally
            If blnNetBiosEnabled = True Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Returns True as soon as any row's column 5 holds "Check", compared ignoring case. An empty
    ''' grid returns False, and so does an exception, which is logged.
    ''' </summary>
    Private Function IsBasicAccountChecked(ByVal Accountsgrid As DataGridView) As Boolean
        Dim state As Boolean
        Dim currentCell As DataGridViewCell
        Dim accountsSelected As Boolean
        Dim rowIndex As Integer
        Try
            accountsSelected = False
            For rowIndex = 0 To Accountsgrid.Rows.Count - 1
                currentCell = Accountsgrid.Rows(rowIndex).Cells(5)
                If String.Equals(currentCell.Value, "Check", StringComparison.InvariantCultureIgnoreCase) Then
                    accountsSelected = True
                    Exit For
                End If
            Next
            state = accountsSelected
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsAccountSelected")
        End Try
        Return state
    End Function

    ''' <summary>
    ''' Works the same way as the basic check but reads column 3. These are the same columns that
    ''' CollectSelectedAccounts reads for group rows (5) and user rows (3).
    ''' </summary>
    Private Function IsAdvancedAccountChecked(ByVal Accountsgrid As DataGridView) As Boolean
        Dim state As Boolean
        Dim currentCell As DataGridViewCell
        Dim accountsSelected As Boolean
        Dim rowIndex As Integer
        Try
            accountsSelected = False
            For rowIndex = 0 To Accountsgrid.Rows.Count - 1
                currentCell = Accountsgrid.Rows(rowIndex).Cells(3)
                If String.Equals(currentCell.Value, "Check", StringComparison.InvariantCultureIgnoreCase) Then
                    accountsSelected = True
                    Exit For
                End If
            Next
            state = accountsSelected
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "IsAccountSelected")
        End Try
        Return state
    End Function

    ''' <summary>
    ''' Rebuilds lstindex and SelectedAccount from the checked rows and returns the SelectedAccount
    ''' field itself, not a copy. Group rows supply their index and name directly. User rows are
    ''' matched by name only, with no SID check, against every shareEnum entry.
    ''' </summary>
    Private Function CollectSelectedAccounts() As Dictionary(Of Integer, String)
        Dim SelectedAccountname As String
        SelectedAccountname = String.Empty
        SelectedAccount.Clear()
        lstindex.Clear()
        Dim j, i As Short
        Dim index As Integer
        For j = 0 To GroupsGrid.Rows.Count - 1
            If (String.Equals(GroupsGrid.Item(5, j).Value, "Check", StringComparison.InvariantCultureIgnoreCase)) Then
                ' Group indices are added first. The Contains check in the user loop then skips
                ' any index a group row has already added.
                lstindex.Add(CInt(GroupsGrid.Item(4, j).Value))
                SelectedAccount.Add(CInt(GroupsGrid.Item(4, j).Value), CStr(GroupsGrid.Item(1, j).Value))
            End If
        Next
        For i = 0 To UsersGrid.RowCount - 1
            If (String.Equals(UsersGrid.Item(3, i).Value, "Check", StringComparison.InvariantCultureIgnoreCase)) Then
                SelectedAccountname = UsersGrid.Item(1, i).Value
                ' The array is scanned from the end, so every shareEnum entry with a matching name
                ' is collected, not just the first one.
                For index = mGlob.shareEnum.Shares.Length - 1 To 0 Step -1
                    If (String.Equals(SelectedAccountname, mGlob.shareEnum.Shares(index).AccountName, StringComparison.InvariantCultureIgnoreCase)) Then
                        If Not (lstindex.Contains(mGlob.shareEnum.Shares(index).Index)) Then
                            lstindex.Add(mGlob.shareEnum.Shares(index).Index)
                            SelectedAccount.Add(mGlob.shareEnum.Shares(index).Index, mGlob.shareEnum.Shares(index).AccountName)
                        End If
                    End If
                Next
            End If
        Next
        Return SelectedAccount
    End Function

    ''' <summary>
    ''' A click on the fourth action button is handed on to UpdateButtonClick.
    ''' </summary>
    Private Sub OnInheritanceCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FourthActionButton.Click
        UpdateButtonClick(sender, e)
    End Sub

    ''' <summary>
    ''' Clears only the preview rows in PermissionsGrid. The account grids are left as they are.
    ''' </summary>
    Private Sub ClearPreviewRows(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ThirdActionButton.Click
        PermissionsGrid.Rows.Clear()
    End Sub

    ''' <summary>
    ''' The handler listens for MouseClick, so when ApplyInheritanceChoice sets Checked in code, the
    ''' handler is not raised again.
    ''' </summary>
    Private Sub OnInheritanceMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles InheritCheckBox.MouseClick
        ApplyInheritanceChoice()
    End Sub

    ''' <summary>
    ''' The checkbox state after the click decides the action. Checked asks for confirmation and
    ''' then allows inheritance. Unchecked opens frmInheritanceoptions so the user can choose to
    ''' copy or remove inherited entries. Both branches end by reloading the share data and grids.
    ''' </summary>
    Private Sub ApplyInheritanceChoice()
        Dim objrightsEnum As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo = New NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
        Dim ManagerObjinheritanceoption As frmInheritanceoptions = Nothing
        Dim ManagerAnalyserinhertanceoption As ntfsm.PermissionAnalyser = Nothing
        Dim ReportDescription As String = String.Empty
        Dim objmessageboxresult As MsgBoxResult
        Try
            ' The warned flag is reset here, so when the limit is reached Fin always shows the
            ' evaluation message once for this click.
            _evalLimitWarned = False
            If mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
                _isEvalVersion = True
            Else
                _isEvalVersion = False
            End If
            If _isEvalVersion = True Then
                If (mGlob.EvalRestrictioncount >= EvalRestrictionvalue) Then
                    GoTo Fin
                End If
            End If

            ' _password is set to the target path. It takes the first share entry's path when
            ' shareEnum has entries. Otherwise it uses the selected node's Name for Folder or File
            ' images, its Text for Shares, and LastSelectedPath in any other case.
            If mGlob.shareEnum.ShareCount <> 0 Then
                _password = mGlob.shareEnum.Shares(0).sharepath
            Else
                If String.Equals(FolderTree.SelectedNode.ImageKey, "Folder", StringComparison.InvariantCultureIgnoreCase) Or _
                    String.Equals(FolderTree.SelectedNode.ImageKey, "File", StringComparison.InvariantCultureIgnoreCase) Then
                    _password = FolderTree.SelectedNode.Name
                ElseIf String.Equals(FolderTree.SelectedNode.ImageKey, "Shares", StringComparison.InvariantCultureIgnoreCase) Then
                    _password = FolderTree.SelectedNode.Text
                Else
                    _password = LastSelectedPath
                End If
            End If
            ' The form-level status and error list are reset before each run. The same
            ' ErrorDescription collection is later assigned to objrightsEnum, so errors from the
            ' analyser appear in both.
            IsErrorFreeStatus = True
            ErrorDescription.Clear()

            _selectedNodePath = FolderTree.SelectedNode.FullPath.ToString()
            If InheritCheckBox.Checked Then
                objmessageboxresult = MsgBox("Are you sure you want to allow the inherited permissions from the parent to propagate to this object?", MsgBoxStyle.YesNo, mVariables.GStr_MsgCap)

                If objmessageboxresult = MsgBoxResult.Yes Then

                    ' For local drives the work goes through statusupdater.StartProcess, and the
                    ' report uses the form-level status fields rather than objrightsEnum. After
                    ' reloading the grids this branch returns early.
                    If _selectedNodePath.StartsWith("Local Drives") Then
                        statusupdater.StartProcess(Me, "Allowinheritance", Nothing)
                        mGlob.InheritanceLog("Allow Inheritance", _password)
                        mGlob.EvalRestrictioncount = mGlob.EvalRestrictioncount + 1
                        mGlob.TaskStatusReport(IsErrorFreeStatus, ErrorDescription)


                        Dim strReporterrorString As String
                        If IsErrorFreeStatus Then
                            ReportDescription = "Task Completed Successfully"
                        Else
                            ReportDescription = "Task completed with the following errors."
                            ReportDescription = ReportDescription & vbCrLf
                            ReportDescription = ReportDescription & "Errors: "
                            For Each strReporterrorString In ErrorDescription
                                ReportDescription = ReportDescription & strReporterrorString
                            Next
                        End If
                        ReportHelpers.ModifierReport("Allow Inheritance", _password, " ", " ", True, " ", ReportDescription, " ")
                        objrightsEnum = Nothing
                        ManagerObjinheritanceoption = Nothing
                        mGlob.shareEnum.Clear()
                        AddPathItem(_password)
                        DomainsGrid.Rows.Clear()
                        PermissionsGrid.Rows.Clear()
                        FillAccountGrids(UsersGrid, GroupsGrid)
                        GridPanel.Show()
                        GridPanel.BringToFront()
                        Exit Sub
                    End If

                    ' For non-local targets the Permissions option is applied directly through the
                    ' analyser, without showing the options dialog.
                    ManagerObjinheritanceoption = New frmInheritanceoptions
                    objrightsEnum.SharedFolder = _password
                    objrightsEnum.inheritanceoptions = InheritanceOptions.Permissions
                    objrightsEnum.IsErrorFreeStatus = IsErrorFreeStatus
                    objrightsEnum.ErrorDescription = ErrorDescription
                    ManagerAnalyserinhertanceoption = New ntfsm.PermissionAnalyser
                    ManagerAnalyserinhertanceoption.BRSelectionInfoObject = objrightsEnum
                    ManagerAnalyserinhertanceoption.Collect("ApplyselectedInheritanceoptions")
                    mGlob.EvalRestrictioncount = mGlob.EvalRestrictioncount + 1
                    mGlob.InheritanceLog("Allow Inheritance", _password)
                    mGlob.TaskStatusReport(objrightsEnum.IsErrorFreeStatus, objrightsEnum.ErrorDescription)

                    Dim strReporterrorString2 As String
                    If objrightsEnum.IsErrorFreeStatus Then
                        ReportDescription = "Task Completed Successfully"
                    Else
                        ReportDescription = "Task completed with the following errors."
                        ReportDescription = ReportDescription & vbCrLf
                        ReportDescription = ReportDescription & "Errors: "
                        For Each strReporterrorString2 In objrightsEnum.ErrorDescription
                            ReportDescription = ReportDescription & strReporterrorString2
                        Next
                    End If
                    ReportHelpers.ModifierReport("Allow Inheritance", _password, " ", " ", True, " ", ReportDescription, " ")
                    ManagerAnalyserinhertanceoption = Nothing
                Else
                    ' If the user declines, the box is unchecked again and the method returns
                    ' without applying anything or reloading.
                    InheritCheckBox.Checked = False
                    Exit Sub
                End If
            Else

                ' The dialog receives objrightsEnum, and after ShowDialog returns the code reads
                ' its IsDialogCancelled and inheritanceoptions values. If the dialog was
                ' cancelled, nothing is applied, but the grids below are still reloaded.
                objrightsEnum.SharedFolder = _password
                ManagerObjinheritanceoption = New frmInheritanceoptions
                ManagerObjinheritanceoption.ManagerSelectionInfoObject = objrightsEnum
                objrightsEnum.IsErrorFreeStatus = IsErrorFreeStatus
                objrightsEnum.ErrorDescription = ErrorDescription
                ManagerObjinheritanceoption.ShowDialog()

                If Not objrightsEnum.IsDialogCancelled AndAlso objrightsEnum.inheritanceoptions <> InheritanceOptions.CancelDialog Then
                    ManagerAnalyserinhertanceoption = New ntfsm.PermissionAnalyser
                    ManagerAnalyserinhertanceoption.BRSelectionInfoObject = objrightsEnum
                    ManagerAnalyserinhertanceoption.Collect("ApplyselectedInheritanceoptions")
                    mGlob.EvalRestrictioncount = mGlob.EvalRestrictioncount + 1

                    ' Only the CopyInher and removeExplicit choices are logged and reported. Any
                    ' other option that reaches this point is applied without a log entry or
                    ' report.
                    If objrightsEnum.inheritanceoptions = InheritanceOptions.CopyInher Then
                        mGlob.InheritanceLog("Copy Inheritance", _password)
                        mGlob.TaskStatusReport(objrightsEnum.IsErrorFreeStatus, objrightsEnum.ErrorDescription)

                        Dim strReporterrorString3 As String
                        If objrightsEnum.IsErrorFreeStatus Then
                            ReportDescription = "Task Completed Successfully"
                        Else
                            ReportDescription = "Task completed with the following errors."
                            ReportDescription = ReportDescription & vbCrLf
                            ReportDescription = ReportDescription & "Errors: "
                            For Each strReporterrorString3 In objrightsEnum.ErrorDescription
                                ReportDescription = ReportDescription & strReporterrorString3
                            Next
                        End If
                        ReportHelpers.ModifierReport("Copy Inheritance", _password, " ", " ", True, " ", ReportDescription, " ")
                    ElseIf objrightsEnum.inheritanceoptions = InheritanceOptions.removeExplicit Then
                        mGlob.InheritanceLog("Remove Inheritance", _password)
                        mGlob.TaskStatusReport(objrightsEnum.IsErrorFreeStatus, objrightsEnum.ErrorDescription)

                        Dim strReporterrorString4 As String
                        If objrightsEnum.IsErrorFreeStatus Then
                            ReportDescription = "Task Completed Successfully"
                        Else
                            ReportDescription = "Task completed with the following errors."
                            ReportDescription = ReportDescription & vbCrLf
                            ReportDescription = ReportDescription & "Errors: "
                            For Each strReporterrorString4 In objrightsEnum.ErrorDescription
                                ReportDescription = ReportDescription & strReporterrorString4
                            Next
                        End If
                        ReportHelpers.ModifierReport("Remove Inheritance", _password, " ", " ", True, " ", ReportDescription, " ")
                    End If
                    ManagerAnalyserinhertanceoption = Nothing
                End If
            End If
            ' Reload shared by the non-local allow branch and the dialog branch: share data is
            ' cleared, rebuilt for _password, and both account grids are redrawn.
            objrightsEnum = Nothing
            ManagerObjinheritanceoption = Nothing
            mGlob.shareEnum.Clear()
            AddPathItem(_password)
            DomainsGrid.Rows.Clear()
            PermissionsGrid.Rows.Clear()
            FillAccountGrids(UsersGrid, GroupsGrid)
            GridPanel.Show()
            GridPanel.BringToFront()
            Exit Sub
' Reached only from the evaluation limit check. Flipping Checked back undoes the click that
' brought the user here.
Fin:
            If InheritCheckBox.Checked = True Then
                InheritCheckBox.Checked = False
            Else
                InheritCheckBox.Checked = True
            End If

            If _evalLimitWarned = False Then
                _evalLimitWarned = True
                MsgBox("The Evaluation version only allows to run 25 task for a session", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                Exit Sub
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkAllowinheritance_MouseClick")

        End Try
    End Sub

    ''' <summary>
    ''' Clears _basicPermissions and _addedAccounts, splits the rights value into names with
    ''' ExtractRightNames, and joins them with JoinAdvancedRights. An exception is logged and an
    ''' empty string is returned. Each call discards the names collected by the previous call.
    ''' </summary>
    Private Function BuildRightsText(ByVal Right As System.Security.AccessControl.FileSystemRights) As String
        Dim RightsBasic As String = String.Empty
        Dim listofRightsBasic As List(Of String) = Nothing
        Try
            _basicPermissions.Clear()
            _addedAccounts.Clear()
            listofRightsBasic = ExtractRightNames(Right)
            RightsBasic = JoinAdvancedRights(listofRightsBasic)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SeperateBasicandAdvancedPermission")
        End Try
        Return RightsBasic
    End Function


    ''' <summary>
    ''' Returns True when the rights contain every bit of any one of the five composite rights. For
    ''' example, Modify passes the Read test as well, because Modify includes all of Read's bits.
    ''' ReadData on its own lacks the other bits of Read and so returns False.
    ''' </summary>
    Private Function HasStandardRights(ByVal Rights As System.Security.AccessControl.FileSystemRights) As Boolean
        Dim AdvancedPermsExist As Boolean = False
        If (Rights And FileSystemRights.Write) = FileSystemRights.Write Or _
        (Rights And FileSystemRights.ReadAndExecute) = FileSystemRights.ReadAndExecute Or _
        (Rights And FileSystemRights.Read) = FileSystemRights.Read Or _
        (Rights And FileSystemRights.Modify) = FileSystemRights.Modify Or _
        (Rights And FileSystemRights.FullControl) = FileSystemRights.FullControl Then
            AdvancedPermsExist = True
        Else
            AdvancedPermsExist = False
        End If
        Return AdvancedPermsExist
    End Function

    ''' <summary>
    ''' Calls SelectRight for each name, then joins _addedAccounts with _listSeparator and puts no
    ''' separator after the last item. For example, two entries "Read" and "Write" give "Read", the
    ''' separator, then "Write". An empty list gives an empty string.
    ''' </summary>
    Private Function JoinAdvancedRights(ByVal listofRights As List(Of String)) As String

        Dim BasicPermsResult As String = String.Empty
        Dim builder As New StringBuilder()
        Try
            For Each rights As String In listofRights

                SelectRight(rights)
            Next
            For i As Short = 0 To _addedAccounts.Count - 1

                If (i <> _addedAccounts.Count - 1) Then
                    builder.Append(_addedAccounts(i).ToString()).Append(_listSeparator)
                Else
                    builder.Append(_addedAccounts(i).ToString())
                End If
            Next
            BasicPermsResult = builder.ToString()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "TraverseListandSeperateRights")
        End Try
        Return BasicPermsResult
    End Function

#End Region

End Class
End Namespace
