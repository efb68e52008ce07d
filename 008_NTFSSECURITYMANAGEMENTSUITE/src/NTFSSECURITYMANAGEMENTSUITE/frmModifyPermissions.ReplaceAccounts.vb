' Handles the account-replacement actions and several small UI toggles of the permissions form.
' Both replace handlers follow one path: switch the shared back-end setting to MSAccess, check the
' evaluation task limit, gather share-entry indices for the chosen account from shareEnum, ask for
' new accounts in frmAccountSelectionforReplace, copy its options into a PermissionManagerinfo,
' run PermissionAnalyser.Collect, then log, report and rebuild the grids. They share form-level
' state (lstindex, SelectedAccount, SelectedAccountlist, shareEnum, EvalRestrictioncount), so each
' clears the index collections before use. The other methods show a folder owner, keep the form
' inside the main MDI window, take the last part of a UNC path and copy check box states into
' ADConnectionManager flags.
Imports NTFSManagerAnalyser
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmModifyPermissions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces the selected account in the Basic Permissions grid (UsersGrid) with the accounts
    ''' picked in the replace dialog. Every share entry whose account name and SID match the
    ''' selected row is handed to PermissionAnalyser, so all matching entries for that account are
    ''' replaced in one run.
    ''' </summary>
    Private Sub OnReplaceBasicAccountClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TwelfthActionButton.Click
        ' Records whether SQL Server was the back end on entry, so the Finally block can put it
        ' back after the MSAccess switch below.
        Dim BackupDatabase As Boolean
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                BackupDatabase = True
            End If

            ' The whole operation runs against MSAccess; the Finally block restores SQL Server
            ' even when an exception or Exit Sub leaves the method early.
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
            Dim ReplaceAccountinshare As String = String.Empty
            Dim Description As String = String.Empty
            Dim AppliedPermissionStr As String = String.Empty
            Dim selectedIndexFrmReplace As frmAccountSelectionforReplace = Nothing
            Dim PermissionChangeinfo As PermissionManagerinfo = Nothing
            Dim cursoraccname As String = String.Empty
            Dim replaceaccountDialog As DialogResult = New DialogResult
            PermissionChangeinfo = New PermissionManagerinfo
            ' These flags mark the run as a Permission Manager search report; the shared
            ' ReportHelpers flag below is set too, because ModifierReport at the end reads shared
            ' state rather than this object.
            PermissionChangeinfo.ReportCategory = "Permission Manager"
            PermissionChangeinfo.IspermissionReport = True
            PermissionChangeinfo.IsSearchReport = True
            NtfsSecurityReports.ReportHelpers.IsSearchReport = True
            ' lstindex and SelectedAccount are form-level and keep entries from the previous run,
            ' so they are emptied before new indices are gathered.
            lstindex.Clear()
            SelectedAccount.Clear()
            Dim sharename As String = LastSelectedPath
            selectedIndexFrmReplace = New frmAccountSelectionforReplace
            PermissionChangeinfo.IsDialogCancelled = True

            ' The warned flag is reset on every click, so the limit message below is shown each
            ' time the limit is reached, not only once per session.
            _evalLimitWarned = False
            ' The account being replaced comes from the form's current selection fields, not from
            ' the grid row read later.
            PermissionChangeinfo.SelectedAccountname = Me.selectedaccountname
            PermissionChangeinfo.SelectedAccountsid = Me.selectedaccountSid

            selectedIndexFrmReplace.SharePath = sharename

            ' Evaluation builds are capped by EvalRestrictionvalue tasks per session;
            ' EvalRestrictioncount is raised after each run that reaches Collect.
            If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
                _isEvalVersion = True

            Else
                _isEvalVersion = False

            End If
            If (_isEvalVersion = True) Then

                ' At or above the limit the method shows the message and exits; below it, GoTo
                ' jumps into the Else branch so evaluation and full builds share the same code
                ' from NextReplace on.
                If EvalRestrictioncount >= EvalRestrictionvalue Then
                    If _evalLimitWarned = False Then
                        _evalLimitWarned = True
                        MsgBox("The Evaluation version only allows to run 25 task for a session", MsgBoxStyle.Information, GStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    GoTo NextReplace
                End If

            Else
                'Check the listview have at least one row
NextReplace:
                ' Only the first selected row is used, even when several rows are selected.
                If UsersGrid.SelectedRows.Count >= 1 Then
                    _selectedNodePath = FolderTree.SelectedNode.FullPath.ToString
                    ' Tree nodes under the "Local Drives" root mark the path as local, which is
                    ' passed to the analyser as IslocalDrive.
                    If _selectedNodePath.StartsWith("Local Drives") Then
                        PermissionChangeinfo.IslocalDrive = True
                    Else
                        PermissionChangeinfo.IslocalDrive = False
                    End If
                    ' Nothing changes unless the dialog returns OK and the user then answers Yes;
                    ' either way the dialog is disposed after the If block.
                    replaceaccountDialog = selectedIndexFrmReplace.ShowDialog()
                    If replaceaccountDialog = Windows.Forms.DialogResult.OK Then

                        Dim msgresult As DialogResult = MessageBox.Show("Are you sure you want to replace '" & "" & selectedaccountname & "" & "' account in the Basic Permissions list?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                        If msgresult = Windows.Forms.DialogResult.Yes Then

                            ' Column 0 holds the account name and column 1 an index into
                            ' shareEnum.Shares that identifies the selected entry and its SID.
                            cursoraccname = UsersGrid.SelectedRows.Item(0).Cells.Item(0).Value
                            Dim selectedRowIndex As Integer = UsersGrid.SelectedRows.Item(0).Cells.Item(1).Value
                            ' Walks the shares backwards and keeps each entry with the same
                            ' account name (case-insensitive) and the same SID as the selected
                            ' entry. For example, if entries 2 and 5 both match, index 5 is added
                            ' first, then 2. The Contains check keeps each index only once in both
                            ' lstindex and SelectedAccount.
                            For Y As Integer = shareEnum.Shares.Length - 1 To 0 Step -1
                                If String.Equals(cursoraccname, shareEnum.Shares(Y).AccountName, StringComparison.InvariantCultureIgnoreCase) Then
                                    If (shareEnum.Shares(selectedRowIndex).Sidvalue = shareEnum.Shares(Y).Sidvalue) AndAlso (Not lstindex.Contains(shareEnum.Shares(Y).Index)) Then
                                        lstindex.Add(shareEnum.Shares(Y).Index)
                                        SelectedAccount.Add(shareEnum.Shares(Y).Index, shareEnum.Shares(Y).AccountName)
                                    End If
                                End If
                            Next
                            ' Reads the replacement accounts from the dialog's grid;
                            ' SelectedAccountlist is then passed on as the new accounts.
                            CollectSelectedUsersfromListview(selectedIndexFrmReplace.SelectedAccountsGrid)

                            ' AppliedPermissionStr builds a readable summary of the chosen options
                            ' for the log and report, such as "Replace Basic Account, Replace
                            ' accounts on sub-folders, Include files present inside folders".
                            AppliedPermissionStr = "Replace Basic Account"


                            PermissionChangeinfo.lstSelectedIndex = lstindex

                            PermissionChangeinfo.SelectedAccountIndex = SelectedAccount
                            PermissionChangeinfo.SelectedAccounts = SelectedAccountlist
                            PermissionChangeinfo.SharedFolder = sharename
                            PermissionChangeinfo.ApplySubDirs = selectedIndexFrmReplace.ApplySubDirs
                            If PermissionChangeinfo.ApplySubDirs = True Then
                                AppliedPermissionStr = AppliedPermissionStr & ", Replace accounts on sub-folders"
                            End If
                            PermissionChangeinfo.ApplySubFiles = selectedIndexFrmReplace.ApplySubFiles
                            If PermissionChangeinfo.ApplySubFiles = True Then
                                AppliedPermissionStr = AppliedPermissionStr & ", Include files present inside folders"
                            End If
                            PermissionChangeinfo.ApplyLeafNodes = selectedIndexFrmReplace.ApplyLeafNodes
                            If PermissionChangeinfo.ApplyLeafNodes = True Then
                                AppliedPermissionStr = AppliedPermissionStr & ", Replace accounts only on all leaf nodes in the shared folder"
                            End If

                            ' Prefix filters are numbered from 1 and each is followed by a space,
                            ' so ["a","b"] adds ", Replace sub-folders that start with: 1.a 2.b ".
                            PermissionChangeinfo.SearchStartStringList = selectedIndexFrmReplace.SearchStartStringlist
                            If selectedIndexFrmReplace.SearchStartStringlist.Count <> 0 Then
                                AppliedPermissionStr = AppliedPermissionStr + ", Replace sub-folders that start with: "
                                _listItemCounter = 1
                                For Each _item As String In selectedIndexFrmReplace.SearchStartStringlist
                                    AppliedPermissionStr = AppliedPermissionStr + CStr(_listItemCounter) + "." + _item + Space(1)
                                    _listItemCounter = _listItemCounter + 1
                                Next
                            End If
                            PermissionChangeinfo.SearchEndStringList = selectedIndexFrmReplace.SearchEndStringlist
                            If selectedIndexFrmReplace.SearchEndStringlist.Count <> 0 Then
                                AppliedPermissionStr = AppliedPermissionStr + ", Replace sub-folders that end with: "
                                _listItemCounter = 1
                                For Each _item As String In selectedIndexFrmReplace.SearchEndStringlist
                                    AppliedPermissionStr = AppliedPermissionStr + CStr(_listItemCounter) + "." + _item + Space(1)
                                    _listItemCounter = _listItemCounter + 1
                                Next
                            End If
                            ' Subfolderlevel and ReplaceSuffix are copied whichever level mode is
                            ' chosen; the three level checks below use them only in the summary
                            ' text of the modes that are set.
                            PermissionChangeinfo.Subfolderlevel = selectedIndexFrmReplace.Subfolderlevel
                            PermissionChangeinfo.ReplaceSuffix = selectedIndexFrmReplace.ReplaceSuffix
                            PermissionChangeinfo.IncludeLevels = selectedIndexFrmReplace.IncludeLevels
                            PermissionChangeinfo.ApplyUptoNlevel = selectedIndexFrmReplace.ApplyUptoNlevel
                            If PermissionChangeinfo.ApplyUptoNlevel = True Then
                                AppliedPermissionStr = AppliedPermissionStr + ", Apply upto " + PermissionChangeinfo.Subfolderlevel.ToString + " " + PermissionChangeinfo.ReplaceSuffix + " level of sub-folder(s) in the shared folder"
                            End If
                            PermissionChangeinfo.ApplyonNlevel = selectedIndexFrmReplace.ApplyonNlevel
                            If PermissionChangeinfo.ApplyonNlevel = True Then
                                AppliedPermissionStr = AppliedPermissionStr + ", Apply only " + PermissionChangeinfo.Subfolderlevel.ToString + " " + PermissionChangeinfo.ReplaceSuffix + " level of sub-folder(s) in the shared folder"
                            End If
                            PermissionChangeinfo.ApplyafterNlevel = selectedIndexFrmReplace.ApplyafterNlevel
                            If PermissionChangeinfo.ApplyafterNlevel = True Then
                                AppliedPermissionStr = AppliedPermissionStr + ", Apply folders after " + PermissionChangeinfo.Subfolderlevel.ToString + " " + PermissionChangeinfo.ReplaceSuffix + " level of sub-folder(s) in the shared folder"
                            End If
                            ' The analyser reads every option from BRSelectionInfoObject, so all
                            ' fields must be set before Collect is called.
                            Dim PermissionModify As New NTFSManagerAnalyser.PermissionAnalyser
                            PermissionModify.BRSelectionInfoObject = PermissionChangeinfo
                            Dim replaceaccountstring As String = Nothing
                            Dim replaceaccountstring1 As String = Nothing

                            ' Builds the report text "Old account: X -> New account: A, B".
                            ' replaceaccountstring1 starts as Nothing, which VB compares equal to
                            ' "", so no comma is added before the first account.
                            replaceaccountstring = "Old account: " & selectedaccountname & " -> New account: "


                            For Each account As String In SelectedAccountlist
                                If replaceaccountstring1 <> "" Then
                                    replaceaccountstring1 = replaceaccountstring1 & ", "
                                End If
                                replaceaccountstring1 = replaceaccountstring1 & account
                            Next

                            replaceaccountstring = replaceaccountstring & replaceaccountstring1

                            ' The action key names the operation to run; on return the analyser
                            ' has filled IsErrorFreeStatus and ErrorDescription on
                            ' PermissionChangeinfo.
                            PermissionModify.Collect("ReplaceAccountinSharesPermissionlist")

                            EvalRestrictioncount += 1

                            ' Messages are joined with no separator. A successful run still
                            ' appends any messages the analyser collected; a failed run lists them
                            ' after an "Errors: " line.
                            If (PermissionChangeinfo.IsErrorFreeStatus = True) Then
                                Description = "Task Completed Successfully. "
                                If PermissionChangeinfo.ErrorDescription.Count = 0 Then
                                Else
                                    For Each _error As String In PermissionChangeinfo.ErrorDescription
                                        Description = Description & _error
                                    Next
                                End If
                            Else
                                Description = "Task completed with the following errors."
                                Description = Description & vbNewLine
                                Description = Description & "Errors: "
                                For Each _error As String In PermissionChangeinfo.ErrorDescription
                                    Description = Description & _error
                                Next
                            End If
                            ' The Basic path passes single spaces for permission, access type and
                            ' inheritance, because a basic replacement covers all matched entries
                            ' rather than one rights entry.
                            ModifierLogforReplace(AppliedPermissionStr, sharename, selectedaccountname, SelectedAccountlist, " ", " ", " ", Description)
                            NtfsSecurityReports.ReportHelpers.ModifierReport(AppliedPermissionStr, sharename, replaceaccountstring, " ", True, " ", Description, " ")
                            PermissionChangeinfo = Nothing
                            PermissionModify = Nothing
                            ' The share cache is cleared and the path added again, so the grids
                            ' are rebuilt from the changed permissions instead of the old data.
                            shareEnum.Clear()

                            AddPathItem(sharename)

                            Me.FillAccountGrids(UsersGrid, GroupsGrid)
                            DomainsGrid.Rows.Clear()
                            PermissionsGrid.Rows.Clear()
                            GridPanel.Enabled = False
                            ' Returns the view to its idle state: grids cleared, panel disabled
                            ' and the rights option reset to its default text.
                            cmboxRightsOption.Text = "This folder, subfolders and files"
                            GridPanel.Show()
                            GridPanel.BringToFront()
                        End If
                    End If
                Else
                    MsgBox("Select at least one account to replace in Basic Permissions.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Exit Sub
                End If
            End If

            ' Reached after a finished run and also when the dialog is cancelled or the user
            ' answers No.
            selectedIndexFrmReplace.Dispose()
            selectedIndexFrmReplace = Nothing
            PermissionChangeinfo = Nothing
            If BackupDatabase = True Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If
        Catch ex As Exception
            ' Errors are only logged; the Finally block still restores the back-end setting.
            WriteToLog(Err.Number, Err.Description, Me.MODULE_NAME, "btnReplaceBasicAccount_Click")

        Finally
            If BackupDatabase = True Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Replaces one entry from the Advanced Permissions grid (GroupsGrid). Unlike the Basic
    ''' handler, it takes only the selected row's share index, and the log and report include that
    ''' entry's rights, Allow/Deny type and inheritance.
    ''' </summary>
    Private Sub OnReplaceAdvancedAccountClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ThirteenthActionButton.Click
        Dim BackupDatabase As Boolean
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                BackupDatabase = True
            End If

            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
            Dim gridAccountName As String = String.Empty
            Dim ReplaceAccountinshare As String = String.Empty
            Dim Description As String = String.Empty
            Dim AppliedPermissionStr As String = String.Empty
            Dim permissionflag As String
            Dim selectedIndexFrmReplace As frmAccountSelectionforReplace = Nothing
            Dim PermissionChangeinfo As PermissionManagerinfo = Nothing
            Dim replaceaccountDialog As DialogResult = New DialogResult

            PermissionChangeinfo = New PermissionManagerinfo
            PermissionChangeinfo.ReportCategory = "Permission Manager"
            PermissionChangeinfo.IspermissionReport = True
            PermissionChangeinfo.IsSearchReport = True
            NtfsSecurityReports.ReportHelpers.IsSearchReport = True
            ' These form-level collections hold indices from any earlier run and must be emptied
            ' before this run's entry is added.
            lstindex.Clear()
            SelectedAccount.Clear()

            Dim sharename As String = LastSelectedPath

            selectedIndexFrmReplace = New frmAccountSelectionforReplace

            PermissionChangeinfo.IsDialogCancelled = True

            ' Cleared on every click, so the limit message below appears each time the limit is
            ' reached.
            _evalLimitWarned = False

            PermissionChangeinfo.SelectedAccountname = Me.selectedaccountname
            PermissionChangeinfo.SelectedAccountsid = Me.selectedaccountSid
            selectedIndexFrmReplace.SharePath = sharename

            If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
                _isEvalVersion = True

            Else
                _isEvalVersion = False

            End If
            ' Below the limit, GoTo jumps to NextReplace inside the Else branch, so evaluation and
            ' full builds run the same code from there.
            If (_isEvalVersion = True) Then
                If EvalRestrictioncount >= EvalRestrictionvalue Then
                    If _evalLimitWarned = False Then
                        _evalLimitWarned = True
                        MsgBox("The Evaluation version only allows to run 25 task for a session", MsgBoxStyle.Information, GStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    GoTo NextReplace
                End If

            Else
NextReplace:
                If GroupsGrid.SelectedRows.Count >= 1 Then
                    ' Column 0 holds the account name and column 3 the index into
                    ' shareEnum.Shares; only this one index is sent to the analyser.
                    Dim selectedgridrow = GroupsGrid.SelectedRows.Item(0)
                    gridAccountName = selectedgridrow.Cells.Item(0).Value

                    ' The index is added before the dialog opens, so it stays collected even if
                    ' the user cancels.
                    lstindex.Add(selectedgridrow.Cells.Item(3).Value)
                    SelectedAccount.Add(selectedgridrow.Cells.Item(3).Value, gridAccountName)

                    _selectedNodePath = FolderTree.SelectedNode.FullPath.ToString
                    If _selectedNodePath.StartsWith("Local Drives") Then
                        PermissionChangeinfo.IslocalDrive = True
                    Else
                        PermissionChangeinfo.IslocalDrive = False
                    End If
                    replaceaccountDialog = selectedIndexFrmReplace.ShowDialog()
                    If replaceaccountDialog = Windows.Forms.DialogResult.OK Then

                        Dim msgresult As DialogResult = MessageBox.Show("Are you sure you want to replace '" & "" & selectedaccountname & "" & "' account in the Advanced permissions list?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                        If msgresult = Windows.Forms.DialogResult.Yes Then
                            ' Reads the new accounts from the dialog grid; SelectedAccountlist
                            ' then holds them for the analyser and the report string.
                            CollectSelectedUsersfromListview(selectedIndexFrmReplace.SelectedAccountsGrid)

                            ' Same summary format as the Basic handler, starting with "Replace
                            ' Advanced Account".
                            AppliedPermissionStr = "Replace Advanced Account"


                            PermissionChangeinfo.SelectedAccounts = SelectedAccountlist
                            PermissionChangeinfo.SharedFolder = sharename
                            PermissionChangeinfo.lstSelectedIndex = lstindex

                            PermissionChangeinfo.SelectedAccountIndex = SelectedAccount

                            PermissionChangeinfo.ApplySubDirs = selectedIndexFrmReplace.ApplySubDirs
                            If PermissionChangeinfo.ApplySubDirs = True Then
                                AppliedPermissionStr = AppliedPermissionStr & ", Replace accounts on sub-folders"
                            End If
                            PermissionChangeinfo.ApplySubFiles = selectedIndexFrmReplace.ApplySubFiles
                            If PermissionChangeinfo.ApplySubFiles = True Then
                                AppliedPermissionStr = AppliedPermissionStr & ", Include files present inside folders"
                            End If
                            PermissionChangeinfo.ApplyLeafNodes = selectedIndexFrmReplace.ApplyLeafNodes
                            If PermissionChangeinfo.ApplyLeafNodes = True Then
                                AppliedPermissionStr = AppliedPermissionStr & ", Replace accounts only on all leaf nodes in the shared folder"
                            End If

                            PermissionChangeinfo.SearchStartStringList = selectedIndexFrmReplace.SearchStartStringlist
                            ' Each prefix is numbered from 1 and followed by a space, so ["x"]
                            ' adds ", Replace sub-folders that start with: 1.x ".
                            If selectedIndexFrmReplace.SearchStartStringlist.Count <> 0 Then
                                AppliedPermissionStr = AppliedPermissionStr + ", Replace sub-folders that start with: "
                                _listItemCounter = 1
                                For Each _item As String In selectedIndexFrmReplace.SearchStartStringlist
                                    AppliedPermissionStr = AppliedPermissionStr + CStr(_listItemCounter) + "." + _item + Space(1)
                                    _listItemCounter = _listItemCounter + 1
                                Next
                            End If
                            PermissionChangeinfo.SearchEndStringList = selectedIndexFrmReplace.SearchEndStringlist
                            If selectedIndexFrmReplace.SearchEndStringlist.Count <> 0 Then
                                AppliedPermissionStr = AppliedPermissionStr + ", Replace sub-folders that end with: "
                                _listItemCounter = 1
                                For Each _item As String In selectedIndexFrmReplace.SearchEndStringlist
                                    AppliedPermissionStr = AppliedPermissionStr + CStr(_listItemCounter) + "." + _item + Space(1)
                                    _listItemCounter = _listItemCounter + 1
                                Next
                            End If
                            PermissionChangeinfo.Subfolderlevel = selectedIndexFrmReplace.Subfolderlevel
                            PermissionChangeinfo.ReplaceSuffix = selectedIndexFrmReplace.ReplaceSuffix
                            PermissionChangeinfo.IncludeLevels = selectedIndexFrmReplace.IncludeLevels
                            PermissionChangeinfo.ApplyUptoNlevel = selectedIndexFrmReplace.ApplyUptoNlevel
                            If PermissionChangeinfo.ApplyUptoNlevel = True Then
                                AppliedPermissionStr = AppliedPermissionStr + ", Apply upto " + PermissionChangeinfo.Subfolderlevel.ToString + " " + PermissionChangeinfo.ReplaceSuffix + " level of sub-folder(s) in the shared folder"
                            End If
                            PermissionChangeinfo.ApplyonNlevel = selectedIndexFrmReplace.ApplyonNlevel
                            If PermissionChangeinfo.ApplyonNlevel = True Then
                                AppliedPermissionStr = AppliedPermissionStr + ", Apply only " + PermissionChangeinfo.Subfolderlevel.ToString + " " + PermissionChangeinfo.ReplaceSuffix + " level of sub-folder(s) in the shared folder"
                            End If
                            PermissionChangeinfo.ApplyafterNlevel = selectedIndexFrmReplace.ApplyafterNlevel
                            If PermissionChangeinfo.ApplyafterNlevel = True Then
                                AppliedPermissionStr = AppliedPermissionStr + ", Apply folders after " + PermissionChangeinfo.Subfolderlevel.ToString + " " + PermissionChangeinfo.ReplaceSuffix + " level of sub-folder(s) in the shared folder"
                            End If

                            ' BRSelectionInfoObject must hold every option before Collect runs,
                            ' because the analyser reads them from it.
                            Dim PermissionModify As New PermissionAnalyser
                            PermissionModify.BRSelectionInfoObject = PermissionChangeinfo
                            Dim replaceaccountstring As String = Nothing
                            Dim replaceaccountstring1 As String = Nothing

                            ' Gives "Old account: X -> New account: A, B"; the Nothing start value
                            ' compares equal to "" in VB, so the first account gets no leading
                            ' comma.
                            replaceaccountstring = "Old account: " & selectedaccountname & " -> New account: "


                            For Each account As String In SelectedAccountlist

                                If replaceaccountstring1 <> "" Then
                                    replaceaccountstring1 = replaceaccountstring1 & ", "
                                End If
                                replaceaccountstring1 = replaceaccountstring1 & account

                            Next

                            replaceaccountstring = replaceaccountstring & replaceaccountstring1


                            ' After this call PermissionChangeinfo carries IsErrorFreeStatus and
                            ' ErrorDescription, which the description text below is built from.
                            PermissionModify.Collect("ReplaceAccountinSharesPermissionlist")

                            EvalRestrictioncount += 1

                            ' A successful run still appends any analyser messages, joined with no
                            ' separator; a failed run lists them after "Errors: ".
                            Description = String.Empty
                            If (PermissionChangeinfo.IsErrorFreeStatus = True) Then
                                Description = "Task Completed Successfully. "
                                If PermissionChangeinfo.ErrorDescription.Count = 0 Then

                                Else
                                    For Each _error As String In PermissionChangeinfo.ErrorDescription
                                        Description = Description & _error
                                    Next
                                End If
                            Else
                                Description = "Task completed with the following errors."
                                Description = Description & vbNewLine
                                Description = Description & "Errors: "
                                For Each _error As String In PermissionChangeinfo.ErrorDescription
                                    Description = Description & _error
                                Next
                            End If

                            ' Reads the rights text of the first (only) collected entry and drops
                            ' ", Synchronize", so "Modify, Synchronize" becomes "Modify". This
                            ' reads shareEnum before the Clear below; moving it after the Clear
                            ' would lose the entry.
                            permissionflag = shareEnum.Shares(lstindex.Item(0)).Permissions.ToString()
                            permissionflag = Replace(permissionflag, ", Synchronize", "")

                            ' AccessType 0 is written as "Allow" and any other value as "Deny";
                            ' the inheritance text is built from the entry's propagation and
                            ' inheritance flags for this share.
                            ModifierLogforReplace(AppliedPermissionStr, sharename, selectedaccountname, SelectedAccountlist, permissionflag, IIf(shareEnum.Shares(lstindex.Item(0)).AccessType = 0, "Allow", "Deny"), InheritanceDescription(sharename, shareEnum.Shares(lstindex.Item(0)).Propagationflag, shareEnum.Shares(lstindex.Item(0)).inheritanceflag), Description)
                            NtfsSecurityReports.ReportHelpers.ModifierReport(AppliedPermissionStr, sharename, replaceaccountstring, permissionflag, True, IIf(shareEnum.Shares(lstindex.Item(0)).AccessType = 0, "Allow", "Deny"), Description, InheritanceDescription(sharename, shareEnum.Shares(lstindex.Item(0)).Propagationflag, shareEnum.Shares(lstindex.Item(0)).inheritanceflag))

                            PermissionChangeinfo = Nothing
                            PermissionModify = Nothing

                            ' Clearing the share cache and adding the path again makes the grids
                            ' show the permissions as they are after the change.
                            shareEnum.Clear()
                            AddPathItem(sharename)

                            Me.FillAccountGrids(UsersGrid, GroupsGrid)
                            DomainsGrid.Rows.Clear()
                            PermissionsGrid.Rows.Clear()

                            ' Puts the view back in its idle state, as in the Basic handler.
                            GridPanel.Enabled = False
                            cmboxRightsOption.Text = "This folder, subfolders and files"
                            GridPanel.Show()

                            GridPanel.BringToFront()
                        End If
                    End If
                Else
                    MsgBox("Select at least one account to replace in Advanced Permissions.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Exit Sub
                End If
            End If
            ' Also reached when the dialog is cancelled or the user answers No.
            selectedIndexFrmReplace.Dispose()
            selectedIndexFrmReplace = Nothing
            PermissionChangeinfo = Nothing
            If BackupDatabase = True Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If
        Catch ex As Exception
            ' Only logs the error; the back end is still switched back in Finally.
            WriteToLog(Err.Number, Err.Description, Me.MODULE_NAME, "btnReplaceAdvancedAccount_Click")
        Finally

            If BackupDatabase = True Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Shows the owner of the folder at localitem in RightsLabel. The owner is read as a SID and
    ''' turned into an account name, with the computer name taken from the UNC path so the lookup is
    ''' made against that machine.
    ''' </summary>
    Private Sub ShowCurrentOwner(ByVal localitem As String)
        ' The label is reset first, so if reading the ACL throws (the exception goes to the
        ' caller) it shows the prefix without the old owner.
        RightsLabel.Text = "Current owner: "
        Dim dirinfo As New System.IO.DirectoryInfo(localitem)
        Dim dirsecurity As System.Security.AccessControl.DirectorySecurity
        dirsecurity = dirinfo.GetAccessControl()
        Dim localOwner As System.Security.Principal.SecurityIdentifier
        Dim cmpName As String = ""
        Dim fullpathname As String = localitem
        ' cmpName starts empty and is filled from the path before it is used in
        ' TranslateAccountSid below.
        mGlob.GetComputerNameFromUncPath(fullpathname, cmpName)
        ' The owner is asked for as a SecurityIdentifier rather than an account name, so the
        ' translation can be done with the chosen computer name.
        localOwner = CType(dirsecurity.GetOwner(GetType(System.Security.Principal.SecurityIdentifier)), System.Security.Principal.SecurityIdentifier)
        RightsLabel.Text = "Current owner: " & TranslateAccountSid(localOwner, cmpName, " ", " ")
    End Sub
    ''' <summary>
    ''' Runs on every move of the form, but acts only when the shared IsLocationChanged flag is set.
    ''' It puts the form back inside MainForm as an MDI child, making MainForm an MDI container
    ''' first if needed, and then refreshes it.
    ''' </summary>
    Private Sub EnsureMdiContainer(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        If NtfsSecurityReports.AppConstants.IsLocationChanged Then



            ' With no MDI parent the form is attached to MainForm. MainForm must already be an MDI
            ' container when MdiParent is set, so that is done first.
            If IsNothing(Me.MdiParent) Then
                My.Forms.MainForm.IsMdiContainer = True
                Me.MdiParent = My.Forms.MainForm
            End If

            ' Covers a parent that was attached earlier but no longer acts as a container.
            If Not Me.MdiParent.IsMdiContainer Then
                Me.MdiParent.IsMdiContainer = True
            End If

            Me.MdiParent.Refresh()

        End If
    End Sub
    ''' <summary>
    ''' Returns the last part of a UNC path: "\\srv\share\dir" loses its leading "\\", is split on
    ''' "\", and gives "dir"; "\\srv" gives "srv". A trailing backslash gives an empty last part,
    ''' and any path not starting with "\\" returns String.Empty.
    ''' </summary>
    Public Function GetPathNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
        GetPathNameFromUNCPath = String.Empty
        Try

            If ShareFolderUNCPath.StartsWith("\\") Then
                GetPathNameFromUNCPath = ShareFolderUNCPath.Remove(0, 2)
                Dim ServerNameParts() As String
                ServerNameParts = Split(GetPathNameFromUNCPath, "\")

                GetPathNameFromUNCPath = ServerNameParts(ServerNameParts.Count - 1)

            End If


        Catch ex As Exception
            ' On failure, for example a Nothing path making StartsWith throw, the result stays
            ' String.Empty, the form's error status is set and each distinct error text is
            ' recorded once.
            Me.IsErrorFreeStatus = False
            If Not Me.ErrorDescription.Contains(Err.Description) Then
                Me.ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetServerNameFromUNCPath")
        End Try

    End Function
    ''' <summary>
    ''' Shows or hides the action pane and widens or narrows AddServerPanel to match. When the pane
    ''' is shown the panel is the tool strip width plus 300; when it is hidden it is the tool strip
    ''' width alone.
    ''' </summary>
    Private Sub ToggleActionPane(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowActionFrameButton.Click
        Try
            If _isActionPaneVisible Then
                _isActionPaneVisible = False
                fraActionPane.Visible = False

                AddServerPanel.Width = ActionToolStrip.Width
            Else
                _isActionPaneVisible = True
                fraActionPane.Visible = True
                ' A pane of zero width would be visible but empty, so it gets the default 300, the
                ' same amount added to AddServerPanel below.
                If fraActionPane.Width = 0 Then
                    fraActionPane.Width = 300
                End If

                AddServerPanel.Width = ActionToolStrip.Width + 300
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tlpShowActionFrame_Click")
        End Try
    End Sub
    ''' <summary>
    ''' When the current-user box is checked, the user name and password inputs are disabled,
    ''' because the logged-on user's credentials are used instead.
    ''' </summary>
    Private Sub UpdateOptionControlStates(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurrentUserCheckBox.CheckedChanged
        If Not CurrentUserCheckBox.Checked Then
            UserNameComboBox.Enabled = True
            PasswordTextBox.Enabled = True
        Else
            UserNameComboBox.Enabled = False
            PasswordTextBox.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Copies the check box state into ADConnectionManager, which holds whether domain controllers
    ''' are included.
    ''' </summary>
    Private Sub OnDomainControllersCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdDomainControllersCheckBox.CheckedChanged
        If AdDomainControllersCheckBox.Checked Then
            ADConnectionManager.IsADDomainControllers = True

        Else
            ADConnectionManager.IsADDomainControllers = False

        End If
    End Sub
    ''' <summary>
    ''' Keeps ADConnectionManager.IsADServers equal to the check box state.
    ''' </summary>
    Private Sub OnServersCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdServersCheckBox.CheckedChanged
        If AdServersCheckBox.Checked Then
            ADConnectionManager.IsADServers = True

        Else
            ADConnectionManager.IsADServers = False

        End If
    End Sub
    ''' <summary>
    ''' Keeps ADConnectionManager.IsADWorkstations equal to the check box state.
    ''' </summary>
    Private Sub OnWorkstationsCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdWorkstationsCheckBox.CheckedChanged
        If AdWorkstationsCheckBox.Checked Then
            ADConnectionManager.IsADWorkstations = True

        Else
            ADConnectionManager.IsADWorkstations = False

        End If
    End Sub

End Class
End Namespace
