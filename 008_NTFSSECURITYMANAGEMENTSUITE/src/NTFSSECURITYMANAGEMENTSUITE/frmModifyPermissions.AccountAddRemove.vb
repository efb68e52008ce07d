' Removes one account from, or adds accounts to, the permissions of the selected path. It also has
' helpers that gather chosen account names from a grid or a checked tree into SelectedAccountlist.
' Both click handlers switch ADConnectionManager.BackEndDatabase to MSAccess for the operation and
' put SQLServer back afterwards if that was the value on entry. Both apply an evaluation task
' limit, hand a PermissionManagerinfo to PermissionAnalyser.Collect with an operation name, and
' then write a log entry and a report. They finish by re-enumerating the path with AddPathItem and
' refilling the grids with FillAccountGrids. The tree walkers share SelectedAccountlist, and
' AddSelectedUser keeps it free of duplicates; other helpers set toolbar images, list local drives
' and re-enable inherited access rules.
Imports System.IO
Imports System.Security.AccessControl
Imports NTFSManagerAnalyser
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Application.UI

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmModifyPermissions
    Inherits System.Windows.Forms.Form

#Region " Variable Declaration "

#End Region

#Region " Properties "



#End Region

#Region " Events "

    ''' <summary>
    ''' Removes the first selected GroupsGrid account from the path of shareEnum.Shares(0). Column 0
    ''' gives the account name and column 3 gives the integer index of that account's entry in
    ''' shareEnum.Shares. That index is passed to the analyser and is later used to read the removed
    ''' entry's rights, access type and inheritance for the log and the report.
    ''' </summary>
    Private Sub RemoveSelectedAccount(ByVal sender As Object, ByVal e As System.EventArgs) Handles TenthActionButton.Click
        Dim BRSelectionInfoObject As New PermissionManagerinfo
        Dim currentUser As String = String.Empty
        Dim strDsResultPath As String = String.Empty
        Dim accremovalresult As String = String.Empty
        ' True only when the backend was SQLServer on entry, so only in that case is SQLServer put
        ' back afterwards.
        Dim blnIsConnected As Boolean
        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                blnIsConnected = True
            End If
            ' Held at MSAccess for the whole operation; the Finally block restores SQLServer, so
            ' an exception cannot leave this setting changed.
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess

            ' lstindex and SelectedAccount are form-level and reused on each click, so they are
            ' cleared first; otherwise indices from an earlier removal would be sent to the
            ' analyser again.
            lstindex.Clear()
            SelectedAccount.Clear()

            Dim r As DataGridViewRow

            ' Reset on every click, so the evaluation limit message can appear again on each later
            ' attempt.
            _evalLimitWarned = False
            If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
                _isEvalVersion = True
            Else
                _isEvalVersion = False
            End If
            ' Evaluation builds jump to the Eval label, which sends control back to NonEval only
            ' while EvalRestrictioncount is below EvalRestrictionvalue.
            If _isEvalVersion Then
                GoTo Eval
            End If
NonEval:
            ' The target path comes from the first enumerated share entry, not from the tree
            ' selection; the tree is read only to set IslocalDrive.
            strDsResultPath = mGlob.shareEnum.Shares(0).sharepath
            ' Only SelectedRows(0) is handled, even when several rows are selected.
            If GroupsGrid.SelectedRows.Count >= 1 Then

                r = GroupsGrid.SelectedRows(0)
                currentUser = r.Cells(0).Value
                ' Answering No exits before anything is recorded or counted; the Finally block
                ' still restores the backend.
                Dim result As DialogResult = MessageBox.Show("Are you sure want to remove the Account '" & currentUser & "' from " & strDsResultPath & "'s permissions list?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If result <> DialogResult.Yes Then
                    Exit Sub
                End If

                ' The same index feeds both collections. For example, a row with column 3 = 2 and
                ' name 'Users' gives lstindex {2} and SelectedAccount mapping 2 to 'Users'.
                lstindex.Add(CInt(r.Cells(3).Value))
                SelectedAccount.Add(CInt(r.Cells(3).Value), currentUser)
                _selectedNodePath = FolderTree.SelectedNode.FullPath.ToString()
                ' Paths under the tree's 'Local Drives' root are flagged as local; any other path
                ' is treated as a share.
                If _selectedNodePath.StartsWith("Local Drives") Then
                    BRSelectionInfoObject.IslocalDrive = True
                Else
                    BRSelectionInfoObject.IslocalDrive = False
                End If

                BRSelectionInfoObject.SharedFolder = strDsResultPath
                BRSelectionInfoObject.lstSelectedIndex = lstindex
                BRSelectionInfoObject.SelectedAccountIndex = SelectedAccount

                Dim PermissionAnalyserObject As New PermissionAnalyser
                PermissionAnalyserObject.BRSelectionInfoObject = BRSelectionInfoObject
                ' The operation name chooses what the analyser does; it reports back through
                ' IsErrorFreeStatus and ErrorDescription on the same info object.
                PermissionAnalyserObject.Collect("RemoveAccountforModifier")
                ' Counted after the attempt whatever its outcome, so a removal that ends with
                ' errors also uses up an evaluation task.
                mGlob.EvalRestrictioncount += 1
                If BRSelectionInfoObject.IsErrorFreeStatus Then
                    accremovalresult = "Task Completed Successfully"
                Else
                    accremovalresult = "Task completed with the following errors."
                    accremovalresult = accremovalresult & vbCrLf
                    accremovalresult = accremovalresult & "Errors: "
                    ' Error strings are joined with no separator between them.
                    For Each errorstring As String In BRSelectionInfoObject.ErrorDescription
                        accremovalresult = accremovalresult & errorstring
                    Next
                End If
                ' Read before shareEnum is cleared below, because the index points into the
                ' enumeration of the ACL before the change. The ', Synchronize' part is removed
                ' from the rights text, so 'ReadAndExecute, Synchronize' becomes 'ReadAndExecute'.
                Dim accremovablePerm As String = mGlob.shareEnum.Shares(lstindex(0)).Permissions.ToString()
                accremovablePerm = Replace(accremovablePerm, ", Synchronize", "")
                ' Any access type other than Allow is recorded as Deny. The log and the report are
                ' given the same rights, type and inheritance text, so both describe the same
                ' entry.
                mGlob.RemoveAdvancedAccountModifierLog("Remove Advanced Account", strDsResultPath, currentUser, accremovablePerm, IIf(mGlob.shareEnum.Shares(lstindex(0)).AccessType <> AccessControlType.Allow, "Deny", "Allow"), InheritanceDescription(strDsResultPath, mGlob.shareEnum.Shares(lstindex(0)).Propagationflag, mGlob.shareEnum.Shares(lstindex(0)).inheritanceflag), accremovalresult)
                NtfsSecurityReports.ReportHelpers.ModifierReport("Remove Advanced Account", strDsResultPath, currentUser, accremovablePerm, False, IIf(mGlob.shareEnum.Shares(lstindex(0)).AccessType <> AccessControlType.Allow, "Deny", "Allow"), accremovalresult, InheritanceDescription(strDsResultPath, mGlob.shareEnum.Shares(lstindex(0)).Propagationflag, mGlob.shareEnum.Shares(lstindex(0)).inheritanceflag))
                BRSelectionInfoObject = Nothing
                PermissionAnalyserObject = Nothing
                ' Clears the cached entries and enumerates the path again, so the grids show the
                ' ACL after the removal. The domain and permission grids are emptied and the panel
                ' is disabled until a new account is picked.
                mGlob.shareEnum.Clear()
                AddPathItem(strDsResultPath)
                FillAccountGrids(UsersGrid, GroupsGrid)
                DomainsGrid.Rows.Clear()
                PermissionsGrid.Rows.Clear()
                GridPanel.Enabled = False
                cmboxRightsOption.Text = "This folder, subfolders and files"
                GridPanel.Show()
                GridPanel.BringToFront()

            Else
                ' Nothing is removed or counted when no row is selected.
                MsgBox("Select at least one account to remove from the Advanced Permissions accounts.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                Exit Sub
            End If
            GoTo NextStep
Eval:
            ' Below the limit, control goes back to NonEval. At or above it, the message is shown
            ' and the handler exits.
            If mGlob.EvalRestrictioncount < EvalRestrictionvalue Then
                GoTo NonEval
            Else
                If _evalLimitWarned = False Then
                    _evalLimitWarned = True
                    MsgBox("The Evaluation version only allows to run 25 task for a session", MsgBoxStyle.Information, GStr_MsgCap)
                    Exit Sub
                End If
            End If

NextStep:
            ' Restores the backend on the normal path; the Finally block does the same, and
            ' setting the same value again has no further effect.
            If blnIsConnected Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If
        Catch ex As Exception
            ' Failures are only logged; the user sees no message.
            mGlob.WriteToLog(Err.Number, Err.Description, "btnRemoveAccount_Click", MODULE_NAME)
        Finally
            If blnIsConnected Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If
        End Try
    End Sub
#End Region

#Region " Methods "

    ''' <summary>
    ''' method used to get list of selected users from listview
    ''' </summary>
    ''' <param name="lvwSelectedAccounts"></param>
    ''' <remarks></remarks>
    Public Sub CollectSelectedUsersfromListview(ByRef lvwSelectedAccounts As DataGridView)
        ' Rebuilds SelectedAccountlist from column 0 of each grid row. Blank cells and the
        ' placeholder prompt row are skipped, names are trimmed, and a trimmed name already in the
        ' list is not added again, so 'Users ' and 'Users' give one entry.
        SelectedAccountlist.Clear()
        For Each item As DataGridViewRow In lvwSelectedAccounts.Rows
            ' Convert.ToString turns a Nothing cell value into an empty string, so empty cells are
            ' skipped before Trim is called on the raw value.
            If Not String.IsNullOrEmpty(Convert.ToString(item.Cells(0).Value).Trim()) Then
                If (item.Cells(0).Value <> ("Click here to add user or group accounts")) Then
                    If Not (SelectedAccountlist.Contains(item.Cells(0).Value.Trim())) Then
                        SelectedAccountlist.Add(item.Cells(0).Value.Trim())
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' used to traverse the root node and collect selected users
    ''' </summary>
    ''' <param name="trvShareFolder"></param>
    ''' <param name="blnIsCanelled"></param>
    ''' <param name="blnCollect"></param>
    ''' <remarks></remarks>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strSharePath As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim blnIsDomain As Boolean = False
        Dim intDomainName As Integer = 0

        Try

            ' Each root node is tested for the 'checked1' image key and for a Tag other than
            ' server or scanserver. If its Tag starts with the marker prefix, the node's Text is
            ' collected as an account. A cancelled run collects nothing, but the walk still runs.
            For Each nodCurrentNode As TreeNode In trvShareFolder.Nodes
                If (Not nodCurrentNode Is Nothing) And (nodCurrentNode.ImageKey = "checked1") And Not (nodCurrentNode.Tag = "server" Or nodCurrentNode.Tag = "scanserver") Then
                    strServerName = CStr(nodCurrentNode.Tag)
                End If
                If (nodCurrentNode.ImageKey = "checked1") And Not (nodCurrentNode.Tag = "server" Or nodCurrentNode.Tag = "scanserver") Then
                    strSharePath = CStr(nodCurrentNode.Tag)
                    Dim strTempPath As String = strSharePath.Replace("*$^&@", "").Trim()

                    If blnIsCanelled = False Then
                        If Not String.IsNullOrEmpty(strSharePath) Then
                            If (strSharePath.StartsWith("*$^&@")) Then
                                AddSelectedUser(nodCurrentNode.Text)
                            End If
                        End If
                    End If
                End If
                ' The recursive call tests this root node again as PresentNode; AddSelectedUser's
                ' duplicate check keeps the name from being listed twice.
                SearchSharesSubNodesUsers(nodCurrentNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectSelectedUsers")
        End Try
    End Sub

    Private Sub AddSelectedUser(ByVal ParentNode As String)
        ' Adds the name only when it is not already present, so repeated visits to the same node
        ' add it only once.
        If Not (SelectedAccountlist.Contains(ParentNode)) Then
            SelectedAccountlist.Add(ParentNode)
        End If
    End Sub

    Private Sub AddCollectedUsersToListview(ByRef lvwSelectedAccounts As ListView, ByRef strSharePath As String, ByRef strServerName As String, ByVal strDomainName As String)
        Try
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddCollectedUsersToListview")
        End Try
    End Sub

    ''' <summary>
    ''' used to traverse the child nodes of a root node and collect selected users
    ''' </summary>
    ''' <param name="PresentNode"></param>
    ''' <remarks></remarks>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim strSharePath As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim blnIsDomain As Boolean = False
        Dim intDomainName As Integer = 0

        Try

            ' Tests PresentNode with the same checked, Tag and marker rules, then tests each
            ' direct child and recurses into it. Each child is therefore tested here and again as
            ' PresentNode in the recursive call, and AddSelectedUser filters out the repeats.
            If (Not PresentNode Is Nothing) And (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strServerName = CStr(PresentNode.Tag)
            End If

            ' A server or scanserver Tag leaves strSharePath empty, so such nodes never add an
            ' account.
            If (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strSharePath = CStr(PresentNode.Tag)
            End If
            Dim strTempPath As String = strSharePath.Replace("*$^&@", "").Trim()
            If blnIsCancelled = False Then
                If Not String.IsNullOrEmpty(strSharePath) Then
                    If (strSharePath.StartsWith("*$^&@")) Then
                        AddSelectedUser(PresentNode.Text)
                    End If
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each CurrentNode As TreeNode In PresentNode.Nodes
                    If CurrentNode IsNot Nothing Then
                        strServerName = String.Empty
                        strServerName = CStr(CurrentNode.Tag)
                        strSharePath = String.Empty
                        If (CurrentNode.ImageKey = "checked1") And Not (CurrentNode.Tag = "server" Or CurrentNode.Tag = "scanserver") Then
                            strSharePath = CStr(CurrentNode.Tag)
                            Dim strTempPaths As String = strSharePath.Replace("*$^&@", "").Trim()
                            If blnIsCancelled = False Then
                                If Not String.IsNullOrEmpty(strSharePath) Then
                                    If (strSharePath.StartsWith("*$^&@")) Then
                                        AddSelectedUser(CurrentNode.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' The recursion goes as deep as the tree, and cancellation is passed down
                    ' unchanged.
                    SearchSharesSubNodesUsers(CurrentNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the same sender and arguments to AddBasicAccount.
    ''' </summary>
    Private Sub OnAddBasicAccount(ByVal sender As Object, ByVal e As EventArgs)
        AddBasicAccount(sender, e)
    End Sub

    ''' <summary>
    ''' Opens frmAccountSelection and, after the user confirms, adds the chosen accounts to
    ''' LastSelectedPath with ReadandExecute rights for this folder, subfolders and files. It writes
    ''' the log entry before the analyser runs and the report after it.
    ''' </summary>
    Private Sub AddBasicAccount(ByVal sender As Object, ByVal e As EventArgs) Handles EleventhActionButton.Click
        Dim BRSelectionInfoObject As PermissionManagerinfo = Nothing
        Dim usrselectionname As String = String.Empty
        Dim objAccountSelection As frmAccountSelection = Nothing
        Dim ermes As String = String.Empty
        Dim result As DialogResult
        Dim blnIsConnected As Boolean
        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                blnIsConnected = True
            End If
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
            BRSelectionInfoObject = New PermissionManagerinfo
            BRSelectionInfoObject.ReportCategory = "Permission Manager"
            BRSelectionInfoObject.IspermissionReport = True
            BRSelectionInfoObject.IsSearchReport = True
            NtfsSecurityReports.ReportHelpers.IsSearchReport = True

            ' The target is captured from LastSelectedPath before the dialog opens, so the same
            ' path is used throughout the operation.
            usrselectionname = LastSelectedPath

            objAccountSelection = New frmAccountSelection
            BRSelectionInfoObject.IsDialogCancelled = True

            _evalLimitWarned = False
            If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
                _isEvalVersion = True
            Else
                _isEvalVersion = False
            End If
            If _isEvalVersion Then
                GoTo Eval
            End If
NonEval:
            _selectedNodePath = FolderTree.SelectedNode.FullPath.ToString()
            If _selectedNodePath.StartsWith("Local Drives") Then
                BRSelectionInfoObject.IslocalDrive = True
            Else
                BRSelectionInfoObject.IslocalDrive = False
            End If
            ' ShowDialog throws if the form is already visible, so Visible is set to False before
            ' it is shown modally.
            objAccountSelection.Visible = False
            result = objAccountSelection.ShowDialog()
            If result = DialogResult.OK Then
                Dim AddConfirmation As DialogResult = MessageBox.Show("Are you sure want to add the selected account(s) to the Basic Permissions list?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If AddConfirmation = DialogResult.Yes Then
                    ' Fills SelectedAccountlist from the dialog's grid. The same list object is
                    ' given to the info object, so the analyser sees exactly these names.
                    Call CollectSelectedUsersfromListview(objAccountSelection.SelectedAccountsGrid)
                    BRSelectionInfoObject.SelectedAccounts = SelectedAccountlist
                    BRSelectionInfoObject.SharedFolder = usrselectionname
                    Dim PermissionAnalyserObject As New PermissionAnalyser
                    PermissionAnalyserObject.BRSelectionInfoObject = BRSelectionInfoObject
                    ' The log entry is written before Collect runs, so it is recorded even when
                    ' the addition then fails.
                    mGlob.AddAccountsModifierLog("Add new Accounts", usrselectionname, SelectedAccountlist, "ReadandExecute", "This folder, Subfolders and files")

                    ' Builds a comma-separated list, so {'A','B'} gives 'A, B'. The starting
                    ' Nothing compares equal to "" in Visual Basic, so no leading separator is
                    ' added.
                    Dim strSelectedAccount As String = Nothing
                    For Each account As String In SelectedAccountlist
                        If Not (strSelectedAccount = "") Then
                            strSelectedAccount = strSelectedAccount & ", "
                        End If
                        strSelectedAccount = strSelectedAccount & account
                    Next
                    PermissionAnalyserObject.Collect("AddAccountintoSharesPermissionlist")
                    mGlob.EvalRestrictioncount += 1
                    mGlob.TaskStatusReport(BRSelectionInfoObject.IsErrorFreeStatus, BRSelectionInfoObject.ErrorDescription)
                    ' On success, any messages the analyser still recorded are added after the
                    ' success line.
                    If BRSelectionInfoObject.IsErrorFreeStatus Then
                        ermes = "Task Completed Successfully. "
                        ermes = ermes & vbCrLf
                        If BRSelectionInfoObject.ErrorDescription.Count <> 0 Then
                            For Each errorstring As String In BRSelectionInfoObject.ErrorDescription
                                ermes = ermes & errorstring
                            Next
                        End If
                    Else
                        ermes = "Task completed with the following errors."
                        ermes = ermes & vbCrLf
                        ermes = ermes & "Errors: "
                        For Each errorstring As String In BRSelectionInfoObject.ErrorDescription
                            ermes = ermes & errorstring
                        Next
                    End If
                    ' The report always states ReadandExecute with Allow and this folder,
                    ' subfolders and files, the same fixed values used in the log entry.
                    NtfsSecurityReports.ReportHelpers.ModifierReport("Add new Accounts", usrselectionname, strSelectedAccount, "ReadandExecute", True, "Allow", ermes, "This folder, subfolders and files")
                    BRSelectionInfoObject = Nothing
                    PermissionAnalyserObject = Nothing
                    mGlob.shareEnum.Clear()
                    AddPathItem(usrselectionname)
                    FillAccountGrids(UsersGrid, GroupsGrid)
                    DomainsGrid.Rows.Clear()
                    PermissionsGrid.Rows.Clear()
                    GridPanel.Enabled = False
                    cmboxRightsOption.Text = "This folder, subfolders and files"
                    GridPanel.Show()
                    GridPanel.BringToFront()
                End If
                ' Both Cancel in the dialog and No in the confirmation continue to NextStep, which
                ' disposes the dialog and restores the backend.
                GoTo NextStep
            End If
            GoTo NextStep
Eval:
            ' Same evaluation check as in RemoveSelectedAccount: below the limit, control returns
            ' to NonEval; otherwise the message is shown and the handler exits.
            If mGlob.EvalRestrictioncount < EvalRestrictionvalue Then
                GoTo NonEval
            Else
                If _evalLimitWarned = False Then
                    _evalLimitWarned = True
                    MsgBox("The Evaluation version only allows to run 25 task for a session", MsgBoxStyle.Information, GStr_MsgCap)
                    Exit Sub
                End If
            End If

NextStep:
            objAccountSelection.Dispose()
            objAccountSelection = Nothing
            BRSelectionInfoObject = Nothing
            If blnIsConnected Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnAddBasicAccount_Click")
        Finally
            ' Runs on every exit, including the early Exit Sub at the evaluation limit, so the
            ' dialog is disposed on that path too.
            If objAccountSelection IsNot Nothing Then
                objAccountSelection.Dispose()
            End If
            If blnIsConnected Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If
        End Try

    End Sub

    ''' <summary>
    ''' used for setting toolbar image
    ''' </summary>
    ''' <param name="objToolBar"></param>
    ''' <param name="objImageList"></param>
    ''' <remarks></remarks>
    Public Sub SetToolButtonsImage(ByRef objToolBar As ToolStrip, ByRef objImageList As Object)
        ' On Error Resume Next makes any failing statement, such as the cast of a non-ImageList
        ' argument, continue with the next statement instead of throwing.
        On Error Resume Next
        objToolBar.ImageList = CType(objImageList, ImageList)
        Dim itmBar As ToolStripItemCollection = objToolBar.Items
        Dim i As Short

        For i = 0 To itmBar.Count - 1
            ' An item with a non-empty Tag uses it as its ImageKey in the assigned ImageList.
            ' Items whose Tag is empty or Nothing keep their current image, because Nothing
            ' compares equal to "" here.
            If itmBar.Item(i).Tag <> "" Then
                itmBar.Item(i).ImageKey = itmBar.Item(i).Tag
            End If
        Next i
        itmBar = Nothing
    End Sub

    ''' <summary>
    ''' to collect the local drives and create nodes
    ''' </summary>
    ''' <param name="trvShareFolder"></param>
    ''' <remarks></remarks>
    Private Sub PopulateLocalDrives(ByRef trvShareFolder As TreeView)

        ' Adds a 'Local Drives' root, created only if it is missing, and under it one node per
        ' logical drive. Each drive node gets a placeholder child tagged '#FOLDER#'.
        Dim loggeddrv() As String = Directory.GetLogicalDrives

        Dim objnodeparent As TreeNode
        Dim objshare As TreeNode
        Dim drive As String
        ' No root is created when no logical drives are reported.
        If loggeddrv.Count > 0 Then
            If (Not trvShareFolder.Nodes.ContainsKey("LOCAL DRIVES")) Then
                trvShareFolder.Nodes.Add("LOCAL DRIVES", "Local Drives")
                trvShareFolder.Nodes("LOCAL DRIVES").ImageKey = "System"
                trvShareFolder.Nodes("LOCAL DRIVES").SelectedImageKey = "System"
                trvShareFolder.Nodes("LOCAL DRIVES").NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                Dim objNodeShare As TreeNode = trvShareFolder.Nodes("LOCAL DRIVES")
                objNodeShare.Text = objNodeShare.Text + String.Empty
            End If
            For Each drive In loggeddrv
                If trvShareFolder.Nodes.ContainsKey("LOCAL DRIVES") Then
                    ' Every drive node is added with the key 'RootDir', and the drive string, such
                    ' as 'C:\', is its text.
                    objnodeparent = trvShareFolder.Nodes("LOCAL DRIVES").Nodes.Add("RootDir", drive)
                    objnodeparent.ImageKey = "RootDir"
                End If
                ' The drive node was just created with no children, so each drive receives one
                ' placeholder.
                If Not (objnodeparent.Nodes.ContainsKey("#FOLDER#")) Then
                    objshare = objnodeparent.Nodes.Add("#FOLDER#", "Folder")
                    objshare.Tag = "#FOLDER#"
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clears ACL protection on a directory or file so that it inherits entries from its parent
    ''' again. Failures go into IsErrorFreeStatus and ErrorDescription instead of being thrown.
    ''' </summary>
    Private Sub EnableInheritance(ByVal strSharePath As String)

        Try

            statusupdater.OnProcessStatusUpdate("Allowing inheritance...")

            If Directory.Exists(strSharePath) Then

                Dim ds As DirectorySecurity = Directory.GetAccessControl(strSharePath, AccessControlSections.Access)
                Dim dsi As DirectoryInfo = New DirectoryInfo(strSharePath)

                ' With isProtected False the rule protection is removed; the second argument only
                ' matters when protection is turned on.
                ds.SetAccessRuleProtection(False, True)
                Directory.SetAccessControl(strSharePath, ds)
                dsi.SetAccessControl(ds)

            Else
                ' A path that is neither a directory nor a file is recorded once in
                ' ErrorDescription, IsErrorFreeStatus is cleared, and the method returns without
                ' throwing.
                If (File.Exists(strSharePath)) Then
                    Dim ds As FileSecurity = File.GetAccessControl(strSharePath, AccessControlSections.Access)
                    Dim dsi As FileInfo = New FileInfo(strSharePath)

                    ds.SetAccessRuleProtection(False, True)
                    File.SetAccessControl(strSharePath, ds)
                    dsi.SetAccessControl(ds)
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains((strSharePath & " not found")) Then
                        ErrorDescription.Add((strSharePath & " not found"))
                    End If
                    mGlob.WriteToLog(Err.Number, strSharePath & " not found", MODULE_NAME, "AllowinheritedpermissionfromParent")
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            ' Exceptions, such as a denied ACL write, are recorded the same way: the status is
            ' cleared and each distinct description is stored once.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AllowInheritedPermissionfromparent")
        End Try
    End Sub

#End Region

#Region " Events "

    Private Sub UpdateAddButtonState(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmboxRightsOption.SelectedIndexChanged
        ' The checkbox is enabled for every rights option except 'This folder only' and an empty
        ' selection.
        If Not (cmboxRightsOption.Text = "This folder only" Or cmboxRightsOption.Text = String.Empty) Then
            EnableCheckBox.Enabled = True
        Else
            EnableCheckBox.Enabled = False
        End If
    End Sub

#End Region

End Class
End Namespace
