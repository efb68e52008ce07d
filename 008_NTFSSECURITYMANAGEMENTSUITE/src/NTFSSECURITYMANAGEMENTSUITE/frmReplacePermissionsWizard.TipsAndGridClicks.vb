' Handles the wizard's help tips, the ticking and clearing of rights in PermissionTree, and clicks
' and pointer moves over its folder and account grids. Most tip handlers pass fixed text and an
' anchor control to ShowToolTip or ShowPlainToolTip, which set up the shared HelpToolTip; a mouse
' press on the form or on AccountTextBox clears it. CheckPermissionSubset hands name lists to
' CheckMatchingNodes and CheckChildNodes, while UncheckAllNodes and UncheckNodeRecursive clear the
' whole tree when copy mode is chosen. In each grid, a cell holding the add prompt opens a
' selection dialog and a Remove link deletes its row. The two option dialogs load and store the
' form's search-pattern and folder-level fields.
Imports Microsoft.VisualBasic.FileIO
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.NTFSManager.Collector
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.NTFSSuite.Ribbon
Imports Pelvera.Windows.Application.UI
Imports Pelvera.Windows.Management


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits System.Windows.Forms.Form


#Region "Event Handlers"

    ''' <summary>
    ''' Handles Aces checked and unchecked entries in other Aces
    ''' </summary>
    ''' <param name="Node">Specifies the Ace node whose included Aces were to be checked</param>
    Private Sub CheckPermissionSubset(ByVal Node As TreeNode)

        ' The match is on the node's display text, and only these five compound names have a case.
        ' Any other text, including an atomic right, does nothing. Every branch only checks and
        ' never unchecks. The lists are not expanded here. For Full Control the names include Read
        ' but not List Folder/Read Data, so this method alone ticks only the names it lists.
        Select Case Node.Text
            Case "Full Control"
                Dim strAceNames As String() _
                    = {"Modify", "Read", "Write", "Read and Execute (List folder contents)", "Delete", _
                       "Delete Subfolders and Files", "Change Permissions", "Take Ownership"}
                ' The eight names cover every compound and special right below Full Control, so
                ' ticking it ticks them all where they appear at the first two tree levels.
                CheckMatchingNodes(strAceNames, True)
            Case "Modify"
                Dim strAceNames As String() = {"Read", "Write", "Read and Execute (List folder contents)", "Delete"}
                CheckMatchingNodes(strAceNames, True)
            Case "Read and Execute (List folder contents)"
                Dim strAceNames As String() = {"Read", "Traverse Folder/Execute File"}
                CheckMatchingNodes(strAceNames, True)
            Case "Read"
                Dim strAceNames As String() = {"List Folder/Read Data", "Read Attributes", "Read Extended Attributes", _
       "Read Permissions"}
                CheckMatchingNodes(strAceNames, True)
            Case "Write"
                Dim strAceNames As String() = {"Create Files/Write Data", "Create Folders/Append Data", "Write Attributes", _
       "Write Extended Attributes"}
                CheckMatchingNodes(strAceNames, True)
        End Select
    End Sub

    ''' <summary>
    ''' Checks/Unchecks the specified Aces
    ''' </summary>
    ''' <param name="strAceNames">Specifies Ace Names which were to be checked/unchecked</param>
    ''' <param name="Checked">Specifies whether Items were checked/unchecked</param>
    Private Sub CheckMatchingNodes(ByVal strAceNames As String(), ByVal Checked As Boolean)
        ' Only root nodes and, through CheckChildNodes, their direct children are searched, so a
        ' matching name at the third level or deeper is never set. Matching ignores case under the
        ' invariant culture. A name missing from the tree is skipped quietly, and a duplicate name
        ' only sets the same node twice.
        Dim iNode As TreeNode
        Dim strAceItemName As String

        ' The work is roots × names × children. For example, 4 roots with 3 children each and the
        ' two Read and Execute names give 8 root comparisons and 24 child comparisons.
        For Each iNode In PermissionTree.Nodes

            For Each strAceItemName In strAceNames
                'Set check status for Access mask items
                If String.Equals(iNode.Text, strAceItemName, StringComparison.InvariantCultureIgnoreCase) Then
                    iNode.Checked = Checked
                End If
                ' This runs for every name whether or not the root matched, so a child whose text
                ' matches is set even when its parent does not match.
                CheckChildNodes(iNode, strAceItemName, Checked)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets each direct child of Node whose text equals ItemName, ignoring case, to Checked. It
    ''' does not recurse. The Count guard makes a leaf node a no-op.
    ''' </summary>
    Private Sub CheckChildNodes(ByVal Node As TreeNode, ByVal ItemName As String, ByVal Checked As Boolean)
        Dim Tnode As TreeNode

        If Node.Nodes.Count > 0 Then
            For Each Tnode In Node.Nodes
                If String.Equals(Tnode.Text, ItemName, StringComparison.InvariantCultureIgnoreCase) Then
                    Tnode.Checked = Checked
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Displays tooltip for the account to copy permissions from
    ''' </summary>
    Private Sub ShowCopyFromAccountTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles RefreshButton.Click

        ' The tip is anchored to SearchTextBox and stays for 15 seconds through ShowToolTip. The
        ' vbCrLf pairs break the text into separate lines inside the tip.
        ShowToolTip("Enter user or group account name for which you" & vbCrLf & _
                    "would like to copy permissions From." & vbCrLf & vbCrLf & _
                    "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
                    "For domain account, <Domain Name>\<Account Name>" & vbCrLf & _
                    "For Local account, <Server Name>\<Account name>", SearchTextBox, "Specify User/Group Account", ToolTipIcon.Info)


    End Sub

    ''' <summary>
    ''' Displays tooltip for replace accounts
    ''' </summary>
    Private Sub ShowReplaceAccountsTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoadButton.Click

        ShowToolTip("Enter user or group account names for which you" & vbCrLf & _
                    "would like to Replace permissions in the files/folders. " & vbCrLf & vbCrLf & _
                    "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
                    "For domain account, <Domain Name>\<Account Name>" & vbCrLf & _
                    "For Local account, <Server Name>\<Account name>", FilterTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)


    End Sub

    ''' <summary>
    ''' Sets the title, the icon and the AliceBlue background on the shared HelpToolTip, then shows
    ''' the text beside objControl for 15000 ms. IsBalloon is never set here, so the tip keeps
    ''' whatever style was last set. After any ShowPlainToolTip call, it also appears as a plain
    ''' rectangle.
    ''' </summary>
    Private Sub ShowToolTip(ByVal ToolTipText As String, ByRef objControl As IWin32Window, Optional ByVal strTitle As String = "", Optional ByRef ToolTipImage As ToolTipIcon = ToolTipIcon.None)
        With HelpToolTip
            .ToolTipTitle = strTitle
            .ToolTipIcon = ToolTipImage
            .ShowAlways = False
            .BackColor = Color.AliceBlue
            .Show(ToolTipText, objControl, 15000)
        End With
    End Sub

    ''' <summary>
    ''' Works like ShowToolTip, but always forces a non-balloon tip and a shorter 10000 ms display.
    ''' This suits the longer, multi-line path examples.
    ''' </summary>
    Private Sub ShowPlainToolTip(ByVal ToolTipText As String, ByRef objControl As IWin32Window, Optional ByVal strTitle As String = "", Optional ByRef ToolTipImage As ToolTipIcon = ToolTipIcon.None)
        With HelpToolTip
            .ToolTipTitle = strTitle
            .ToolTipIcon = ToolTipImage
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(ToolTipText, objControl, 10000)
        End With
    End Sub

    ''' <summary>
    ''' The base handler runs first, so MouseDown subscribers still fire. RemoveAll then hides every
    ''' HelpToolTip tip when the user clicks bare form surface.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        HelpToolTip.RemoveAll()
    End Sub

    ''' <summary>
    ''' Only the Enter key is tested here, and nothing follows the test.
    ''' </summary>
    Private Sub HandleEnterKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles AccountTextBox.KeyDown
        If e.KeyValue = Keys.Enter Then
        End If
    End Sub

    ''' <summary>
    ''' A click inside a child control goes to that control and not to the form's OnMouseDown, so
    ''' AccountTextBox needs its own handler to clear the tips.
    ''' </summary>
    Private Sub HandleMouseDownHideTips(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AccountTextBox.MouseDown
        HelpToolTip.RemoveAll()
    End Sub

    Private Sub ShowUserProfileTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        ' The tip goes through ReportHelpers on StatusToolTip rather than HelpToolTip, so the
        ' RemoveAll calls in this file do not clear it.
        Call NtfsSecurityReports.ReportHelpers.ShowTipForUserProfile(StatusToolTip, ModeComboBox, ModeComboBox)
    End Sub

    ''' <summary>
    ''' Displays tooltip for share permission page -> Copy replace account permission to another account
    ''' </summary>
    Private Sub ShowCopySharePermissionsTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitWizardButton.Click

        ' Anchored to ReplaceSelectedRadioButton, whose CheckedChanged handler below clears and
        ' disables the permission controls for copy mode.
        ShowToolTip("This option will be useful when you want to retain and grant the same permissions" & vbCrLf & "of a replace account in the specified shared folder(s)/file(s) to the replacement account(s).", ReplaceSelectedRadioButton, "Copy the current share/folder permissions of replace account to the replacement account(s)", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Displays tooltip for share permission page -> Grant permissions to new account
    ''' </summary>
    Private Sub ShowGrantPermissionsTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles ApplyPermissionsButton.Click

        ' Anchored to ReplaceAllRadioButton, whose CheckedChanged handler turns the permission,
        ' principal and inherit controls back on.
        ShowToolTip("This option will discard the existing permissions of replace account and assign the selected set of permissions" & vbCrLf & "to the selected replacement account(s) in the specified shared folder(s)/file(s).", ReplaceAllRadioButton, "Grant a new set of permissions to the replacement account(s)", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Displays tooltip for the replace permissions account textbox
    ''' </summary>
    Private Sub ShowReplaceAccountTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        ' Uses the same example account formats as the other account tips, but anchors to
        ' AccountTextBox.
        ShowToolTip("Enter user or group account name for which you" & vbCrLf & _
                    "would like to replace permissions in the files/folders. " & vbCrLf & vbCrLf & _
                    "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
                    "For domain account, <Domain Name>\<Account Name>" & vbCrLf & _
                    "For Local account, <Server Name>\<Account name>", AccountTextBox, "Specify User/Group Account", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Displays tooltip for replace permissions -> Member of Usercombo
    ''' </summary>
    Private Sub ShowTargetProfileTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptionsButton.Click

        ' Uses the same helper and StatusToolTip as ShowUserProfileTip, here anchored to
        ' SourceComboBox.
        Call NtfsSecurityReports.ReportHelpers.ShowTipForUserProfile(StatusToolTip, SourceComboBox, SourceComboBox)

    End Sub

    ''' <summary>
    ''' Displays tooltip for txtFolder path
    ''' </summary>
    Private Sub ShowAddSharePathTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles ValidateButton.Click
        ' Uses the plain style because the UNC examples span several lines and read better in a
        ' rectangle than in a balloon.
        ShowPlainToolTip("Add shared folder/file UNC path to the list for which you" & vbCrLf & _
                       "would like to replace permissions. The share UNC path " & vbCrLf & _
                     " should be in the format '\\ComputerName\SharedFolder'" & vbCrLf & vbCrLf & _
                      "Example. " & vbCrLf & "\\fs01.example\sample folder" & vbCrLf & "\\fs02.example\test folder" & vbCrLf, txtFolderPath, "Add UNC share path", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Displays tooltip for cmdImportFolderUNCPathFromFile button
    ''' </summary>
    Private Sub ShowImportSharePathsTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles PreviewButton.Click
        ' Anchored to the import button, so the file-format rules appear next to the control that
        ' reads the file.
        ShowPlainToolTip("The file should contain the UNC sharepath" & vbCrLf & _
                      "in the format '\\ComputerName\SharedFolder' with each entry in a separate line." & vbCrLf & vbCrLf & _
                      "Example. " & vbCrLf & "\\fs02.example\sample folder" & vbCrLf & "\\fs01.example\test folder" & vbCrLf, cmdImportFolderUNCPathFromFile, "Import UNC sharepaths list", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Displays tooltip for exporting current permissions
    ''' </summary>
    Private Sub ShowExportPermissionsTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdvancedButton.Click
        ' The tip for export is anchored to HelpButton.
        ShowPlainToolTip("This command will show and export the current permissions of the selected" & vbCrLf & _
                    "account(s) in the selected shared folder(s)/file(s).", HelpButton, "Export Current Permissions", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Loads Search Pattern options
    ''' </summary>
    Private Sub OpenSearchOptions(ByVal sender As Object, ByVal e As EventArgs) Handles UndoButton.Click
        ' These loop variables are declared outside the Try so they keep the last value read,
        ' though nothing uses them after the loops.
        Dim StrSearchstring As String = String.Empty
        Dim StrEndString As String = String.Empty
        Try

            Dim objFrmReplaceFolderSearchOption As frmReplaceFolderSearchOption = Nothing
            objFrmReplaceFolderSearchOption = New frmReplaceFolderSearchOption
            ' When a saved search is loaded, ReportHelpers fills both lists from SearchReportName
            ' first, so the dialog opens with the saved patterns instead of the current session's.
            If IsSearchLoaded = True Then
                Call NtfsSecurityReports.ReportHelpers.GetSelectedSearchoptions(SearchReportName, SearchStartStringList, SearchEndStringList)
            End If

            ' Entries that are blank or only whitespace are skipped. A list with no usable entry
            ' leaves that side's controls as the dialog set them.
            If SearchStartStringList.Count <> 0 Then
                For Each StrSearchstring In SearchStartStringList
                    If Not String.IsNullOrWhiteSpace(StrSearchstring.Trim) Then
                        objFrmReplaceFolderSearchOption.StartSearchTextBox.Enabled = True
                        objFrmReplaceFolderSearchOption.StartStringsView.Items.Add(StrSearchstring)
                        objFrmReplaceFolderSearchOption.btnRemove.Enabled = True
                        objFrmReplaceFolderSearchOption.btnReset.Enabled = True
                    End If

                Next

            End If
            If SearchEndStringList.Count <> 0 Then
                For Each StrEndString In SearchEndStringList
                    If Not String.IsNullOrWhiteSpace(StrEndString.Trim) Then
                        objFrmReplaceFolderSearchOption.EndSearchTextBox.Enabled = True
                        objFrmReplaceFolderSearchOption.EndStringsView.Items.Add(StrEndString)
                        objFrmReplaceFolderSearchOption.btnEndRemove.Enabled = True
                        objFrmReplaceFolderSearchOption.btnEndReset.Enabled = True
                    End If
                Next

            End If
            ' An empty list turns off the remove and reset buttons outright. A list holding only
            ' blank entries does not reach this branch.
            If SearchStartStringList.Count = 0 Then
                objFrmReplaceFolderSearchOption.btnRemove.Enabled = False
                objFrmReplaceFolderSearchOption.btnReset.Enabled = False
            End If
            If SearchEndStringList.Count = 0 Then
                objFrmReplaceFolderSearchOption.btnEndRemove.Enabled = False
                objFrmReplaceFolderSearchOption.btnEndReset.Enabled = False
            End If
            ' The dialog result is not checked, so the lists below are read back even when the
            ' dialog is closed without confirming.
            objFrmReplaceFolderSearchOption.ShowDialog()

            ' Both form fields are replaced with the dialog's lists. Whatever the dialog holds on
            ' close becomes the patterns used from here on.
            SearchStartStringList = objFrmReplaceFolderSearchOption.SearchStartStringList
            SearchEndStringList = objFrmReplaceFolderSearchOption.SearchEndStringList
            objFrmReplaceFolderSearchOption = Nothing
        Catch ex As Exception
            ' Any failure while seeding or showing the dialog is only logged, with the legacy
            ' handler name. It is not rethrown, and the lists keep their previous values.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "btnSearchPattern_Click")
        End Try

    End Sub

    Private Sub ToggleSubfolderControls(sender As Object, e As EventArgs) Handles ApplyToAllCheckBox.CheckedChanged

        ' The search-pattern button (UndoButton) and the folder-level button (ConfirmButton) make
        ' sense only when the change applies to subfolders, so both follow this check box.
        If ApplyToAllCheckBox.Checked Then

            UndoButton.Enabled = True
            ConfirmButton.Enabled = True
        ElseIf Not ApplyToAllCheckBox.Checked Then

            UndoButton.Enabled = False
            ConfirmButton.Enabled = False
        End If

    End Sub

    Private Sub EditFolderLevels(sender As Object, e As EventArgs) Handles ConfirmButton.Click

        Try
            Dim objFrmFolderoption As frmReplaceFolderOptionLevels = Nothing
            objFrmFolderoption = New frmReplaceFolderOptionLevels
            ' A loaded saved search overwrites all six level fields from SearchReportName before
            ' the dialog is seeded.
            If IsSearchLoaded = True Then
                Call NtfsSecurityReports.ReportHelpers.GetSelectedReplaceLevels(SearchReportName, ReplaceUptoNlevel, ReplaceonNlevel, ReplaceafterNlevel, ReplaceLeafNodes, _
               Subfolderlevel, ReplaceSuffix)
            End If
            ' The ElseIf order sets the priority: on-level, then up-to, then after, then leaf
            ' nodes. For example, if both ReplaceonNlevel and ReplaceUptoNlevel are True with
            ' Subfolderlevel 3, the dialog opens on "only on" with its counter at 3. If no flag is
            ' True, the dialog keeps its own defaults.
            If ReplaceonNlevel = True Then
                objFrmFolderoption.rdoReplaceonlyon.Checked = True
                objFrmFolderoption.UDApplyOnlyon.Value = Subfolderlevel
            ElseIf ReplaceUptoNlevel = True Then
                objFrmFolderoption.rdoReplaceUpto.Checked = True
                objFrmFolderoption.UDApplyUpto.Value = Subfolderlevel
            ElseIf ReplaceafterNlevel = True Then
                objFrmFolderoption.rdoReplaceafter.Checked = True
                objFrmFolderoption.UDApplyafter.Value = Subfolderlevel
            ElseIf ReplaceLeafNodes = True Then
                ' The leaf-node option has no level, so Subfolderlevel is not passed to the
                ' dialog.
                objFrmFolderoption.rdoReplaceLeafnodes.Checked = True
            End If

            ' All six values are read back only when OK closed the dialog; a cancel keeps the
            ' current setting.
            If objFrmFolderoption.ShowDialog() = DialogResult.OK Then
                Subfolderlevel = objFrmFolderoption.Subfolderlevel
                ReplaceSuffix = objFrmFolderoption.ReplaceSuffix
                ReplaceonNlevel = objFrmFolderoption.ReplaceonNlevel
                ReplaceUptoNlevel = objFrmFolderoption.ReplaceUptoNlevel
                ReplaceafterNlevel = objFrmFolderoption.ReplaceafterNlevel
                ReplaceLeafNodes = objFrmFolderoption.ReplaceLeafNodes
            End If
            objFrmFolderoption = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "cmdEditFolderLevels_Click")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Unlike CheckMatchingNodes, this walks every level of the tree, so no right is left ticked at
    ''' any depth. Only nodes that are checked are written.
    ''' </summary>
    Private Sub UncheckAllNodes()
        Dim objNode As TreeNode
        For Each objNode In PermissionTree.Nodes
            If objNode.Checked = True Then
                objNode.Checked = False
            End If
            UncheckNodeRecursive(objNode)
        Next

    End Sub

    ''' <summary>
    ''' Recursion depth equals the tree depth, and a leaf ends the recursion through the Count
    ''' guard.
    ''' </summary>
    Private Sub UncheckNodeRecursive(ByVal objNode As TreeNode)
        Dim objcutNode As TreeNode
        If objNode.Nodes.Count > 0 Then
            For Each objcutNode In objNode.Nodes
                If objcutNode.Checked = True Then
                    objcutNode.Checked = False
                End If
                UncheckNodeRecursive(objcutNode)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Copy mode reuses the replace account's existing rights. The tree is therefore cleared and
    ''' the rights, principal and inherit controls are disabled. Allow, Deny and Inherit are also
    ''' reset, so no stale choice carries over if grant mode is picked again.
    ''' </summary>
    Private Sub OnCopyPermissionsChecked(sender As Object, e As EventArgs) Handles ReplaceSelectedRadioButton.CheckedChanged
        If ReplaceSelectedRadioButton.Checked Then
            Call UncheckAllNodes()
            GroupBox1.Enabled = False
            GroupBox2.Enabled = False
            PrincipalLabel.Enabled = False
            PrincipalComboBox.Enabled = False
            InheritCheckBox.Enabled = False
            DenyRadioButton.Checked = False
            AllowRadioButton.Checked = False
            InheritCheckBox.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Grant mode only re-enables the controls. It does not restore the ticks or the Allow/Deny
    ''' choice that copy mode cleared, so the user must pick them again.
    ''' </summary>
    Private Sub OnGrantPermissionsChecked(sender As Object, e As EventArgs) Handles ReplaceAllRadioButton.CheckedChanged
        If ReplaceAllRadioButton.Checked Then

            GroupBox1.Enabled = True
            GroupBox2.Enabled = True
            PrincipalLabel.Enabled = True
            PrincipalComboBox.Enabled = True
            InheritCheckBox.Enabled = True


        End If
    End Sub

    ''' <summary>
    ''' Trims SearchTextBox and accepts "Everyone" in any case without a lookup. Any other name goes
    ''' to mGlob.IsValidAccountName. For example, "  everyone " trims to "everyone" and passes. On
    ''' success it returns a boxed True, deselects the first AccountsGrid row and moves focus to
    ''' FilterTextBox if that box is enabled. On failure it shows a message and returns Nothing, not
    ''' False.
    ''' </summary>
    Private Function ValidateAccountInput() As Object

        Dim isValidFromUser As Boolean = Nothing
        Dim strSourceAccount As String = String.Empty

        strSourceAccount = Trim(SearchTextBox.Text)
        If Not String.IsNullOrEmpty(strSourceAccount) Then
            If Not String.Equals("Everyone", strSourceAccount, StringComparison.InvariantCultureIgnoreCase) Then
                isValidFromUser = mGlob.IsValidAccountName(strSourceAccount)
            Else
                isValidFromUser = True
            End If
        End If

        ' isValidFromUser starts as Nothing, which is False for a Boolean. Empty text is never
        ' looked up, so it falls into this message too.
        If Not isValidFromUser Then

            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Return Nothing
        End If

        If AccountsGrid.Rows.Count > 0 Then
            AccountsGrid.Rows(0).Selected = False
        End If
        If FilterTextBox.Enabled Then
            FilterTextBox.Focus()
        End If

        Return isValidFromUser

    End Function


    ''' <summary>
    ''' Clicks on the header row (index -1) are ignored. Column 1 holds the Remove link, and column
    ''' 0 of the prompt row opens the share picker.
    ''' </summary>
    Private Sub HandleFolderCellClick(sender As Object, e As DataGridViewCellEventArgs) Handles PermissionsGrid.CellClick
        Try
            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 1 Then
                    ' Row 0 is never removed, and a row is removed only while more than one
                    ' exists, so the grid always keeps at least one row.
                    If e.RowIndex <> 0 Then
                        If PermissionsGrid.Rows.Count > 1 Then
                            PermissionsGrid.Rows.RemoveAt(e.RowIndex)
                        End If

                        If PermissionsGrid.Rows.Count = 0 Then
                            CancelButton.Enabled = False

                        End If
                    End If


                ElseIf e.ColumnIndex = 0 And PermissionsGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add shared folder" Then
                    Dim objFrmShareSelection As frmShareSelection
                    objFrmShareSelection = New frmShareSelection()
                    Dim blnShareSelected As Boolean = Nothing
                    objFrmShareSelection.FileServerNotRequire = True
                    Dim result As DialogResult = Nothing
                    ' This flag is set through the form's type name, not on objFrmShareSelection,
                    ' before the dialog is shown.
                    frmShareSelection.blnNotEnumerateShare = False
                    result = objFrmShareSelection.ShowDialog()

                    If result = DialogResult.OK Then
                        ' SelectedButtonIndex says how the user picked shares. 0 copies each
                        ' dialog row's path and Tag into PermissionsGrid and _pathCollection. 2
                        ' takes the favorites tree and 1 the dialog's PermissionTree. Either tree
                        ' is placed in _domainTree before "CollectSelectedShares" is started. Only
                        ' the favorites path clears _enumerationPending. Any other index adds
                        ' nothing.
                        If objFrmShareSelection.SelectedButtonIndex = 0 Then
                            For Each objRowFromDialog As DataGridViewRow In objFrmShareSelection.ShareGrid.Rows
                                AddSharedFolderToGridAndCollection(PermissionsGrid, objRowFromDialog.Cells(0).Value, _pathCollection, CStr(objRowFromDialog.Tag), blnShareSelected)
                            Next
                        ElseIf objFrmShareSelection.SelectedButtonIndex = 2 Then


                            _domainTree = objFrmShareSelection.FavoritesTree
                            _enumerationPending = False
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)

                        ElseIf objFrmShareSelection.SelectedButtonIndex = 1 Then
                            _domainTree = objFrmShareSelection.PermissionTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)

                        End If
                    End If
                    objFrmShareSelection = Nothing
                    ' Button states are refreshed after every visit to the dialog, including a
                    ' cancel, because rows may have been added by either path.
                    UpdateButtonStates()
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "grdFolders_CellContentClick")
        End Try
    End Sub

    ''' <summary>
    ''' The account grid's Remove link is in column 2, not column 1 as in the folder grid. The add
    ''' prompt still sits in column 0.
    ''' </summary>
    Private Sub HandleAccountCellClick(sender As Object, e As DataGridViewCellEventArgs) Handles AccountsGrid.CellClick
        Dim result As DialogResult = Nothing
        Try
            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 2 Then
                    If e.RowIndex <> 0 Then
                        If AccountsGrid.Rows.Count > 1 Then
                            AccountsGrid.Rows.RemoveAt(e.RowIndex)

                        End If
                        If AccountsGrid.Rows.Count = 0 Then
                            CancelButton.Enabled = False
                        End If
                    End If

                ElseIf e.ColumnIndex = 0 And AccountsGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                    Dim objFrmUserSelection As frmUserSelection
                    objFrmUserSelection = New frmUserSelection()
                    Dim strAccountName As String
                    Dim intRowIndex As Integer

                    ' The selection is cleared before the dialog opens, so no row appears
                    ' highlighted while accounts are being chosen.
                    AccountsGrid.ClearSelection()
                    result = objFrmUserSelection.ShowDialog()
                    If result = DialogResult.OK Then

                        If objFrmUserSelection.SelectedButtonIndex = 0 Then
                            For Each objRowFromDialog As DataGridViewRow In objFrmUserSelection.SelectedAccountsGrid.Rows
                                strAccountName = CStr(objRowFromDialog.Cells(0).Value)
                                ' Each selected name is checked against the grid through
                                ' ListItemPresentBR. A new row stores the name in lower case with
                                ' a blue, underlined Tahoma 9 Remove link, so
                                ' "BUILTIN\Administrators" becomes "builtin\administrators". Each
                                ' duplicate shows its own message box, so three existing names
                                ' mean three boxes.
                                If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(AccountsGrid, strAccountName) Then

                                    intRowIndex = AccountsGrid.Rows.Add()
                                    AccountsGrid.Rows(intRowIndex).Cells(0).Value = LCase(strAccountName)
                                    AccountsGrid.Rows(intRowIndex).Cells(2).Value = "Remove"
                                    AccountsGrid.Rows(intRowIndex).Cells(2).Style.ForeColor = Color.Blue
                                    AccountsGrid.Rows(intRowIndex).Cells(2).Style.Font = New Drawing.Font("Tahoma", 9, FontStyle.Underline)

                                Else
                                    MessageBox.Show(mGlob.Quotes(strAccountName) & " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                End If
                            Next
                            AccountsGrid.ClearSelection()

                        ElseIf objFrmUserSelection.SelectedButtonIndex = 2 Then
                            ' The profile-scan and domain choices both store their tree in
                            ' _domainTree and then start "CollectSelectedUsers", as the share grid
                            ' does with its trees.
                            _domainTree = objFrmUserSelection.ScanProfilesTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)


                        ElseIf objFrmUserSelection.SelectedButtonIndex = 1 Then
                            _domainTree = objFrmUserSelection.UserDomainTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)


                        End If

                    End If


                    objFrmUserSelection = Nothing

                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "grdSelectedAccounts_CellContentClick")
        End Try
    End Sub


    ''' <summary>
    ''' Enter in FilterTextBox runs AddAccountToList with RunButton as the sender, the same as
    ''' clicking that button.
    ''' </summary>
    Private Sub OnAccountKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FilterTextBox.KeyDown
        If e.KeyValue = Keys.Enter Then

            AddAccountToList(RunButton, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Restores the default cursor when the pointer leaves a cell, so the hand cursor set below
    ''' never stays over a cell that does nothing.
    ''' </summary>
    Private Sub ResetFolderCursor(sender As Object, e As DataGridViewCellEventArgs) Handles PermissionsGrid.CellMouseLeave
        PermissionsGrid.Cursor = Cursors.Default
    End Sub

    Private Sub HandleFolderCellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles PermissionsGrid.CellMouseMove
        Try
            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 0 Then
                    ' The hand cursor appears only over the cells that HandleFolderCellClick acts
                    ' on: the add prompt in column 0 and the Remove text in column 1. A cell with
                    ' no value compares unequal and gets the default cursor.
                    If PermissionsGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add shared folder" Then
                        PermissionsGrid.Cursor = Cursors.Hand
                    Else

                        PermissionsGrid.Cursor = Cursors.Default
                    End If


                ElseIf e.ColumnIndex = 1 Then
                    If PermissionsGrid.Rows(e.RowIndex).Cells(1).Value = "Remove" Then
                        PermissionsGrid.Cursor = Cursors.Hand
                    Else

                        PermissionsGrid.Cursor = Cursors.Default
                    End If

                Else

                    PermissionsGrid.Cursor = Cursors.Default
                End If

            End If
        Catch ex As Exception
            ' Cursor errors are only logged, so a failed hover never interrupts the user.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "grdFolders_CellMouseMove")
        End Try
    End Sub

    Private Sub ResetAccountCursor(sender As Object, e As DataGridViewCellEventArgs) Handles AccountsGrid.CellMouseLeave
        AccountsGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Mirrors the folder-grid hover logic, but checks column 2 for Remove to match
    ''' HandleAccountCellClick.
    ''' </summary>
    Private Sub HandleAccountCellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles AccountsGrid.CellMouseMove
        Try
            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 0 Then
                    If AccountsGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                        AccountsGrid.Cursor = Cursors.Hand
                    Else
                        AccountsGrid.Cursor = Cursors.Default
                    End If
                ElseIf e.ColumnIndex = 2 Then
                    If AccountsGrid.Rows(e.RowIndex).Cells(2).Value = "Remove" Then
                        AccountsGrid.Cursor = Cursors.Hand
                    Else

                        AccountsGrid.Cursor = Cursors.Default
                    End If
                Else
                    AccountsGrid.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "grdSelectedAccounts_CellMouseMove")
        End Try
    End Sub
End Class
End Namespace
