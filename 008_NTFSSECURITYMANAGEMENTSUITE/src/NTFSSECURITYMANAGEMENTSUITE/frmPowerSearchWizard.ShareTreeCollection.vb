' Handles the power search wizard's account help and account browse buttons, the folder-scope
' radio buttons, and a walk over a share TreeView that gathers checked shares.
' CollectSelectedShares loops over the root nodes and passes each one to SearchSharesSubNodes,
' which recurses through every descendant. Checked nodes feed two pieces of form state: the
' _selectedShares Collection, keyed by lowercased node text so each name is stored once, and rows
' added to GridFolderList. blnCollect gates the Collection and blnIsCancelled gates the grid rows,
' so a caller can fill either one alone. The variants suffixed 34 walk the tree the same way but
' choose the owner text differently, and they recurse into SearchSharesSubNodes, not into
' themselves.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form


#Region "Collect Shares"

    ''' <summary>
    ''' Runs on BrowseButton.Click and shows an information tooltip anchored on AccountTextBox that
    ''' lists the accepted account name formats.
    ''' </summary>
    Private Sub ShowAccountHelpTip(ByVal e As Object, ByVal m As EventArgs) Handles BrowseButton.Click
        ShowAccountToolTip("Enter user or group account names for which you" & vbCrLf & "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & "For domain account, <Domain Name>\<Account Name>" & vbCrLf & "For WellKnown SID, <Account Name>" & vbCrLf & "For Local account, <Server Name>\<Account Name>", AccountTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Runs on ResetButton.Click and opens frmAccLoadDlg modally. Only an OK result copies the
    ''' checked accounts from the dialog's active tree into this form. The filter state is reset
    ''' after any result that does not throw.
    ''' </summary>
    Private Sub OnBrowseAccountsClick(ByVal e As Object, ByVal m As EventArgs) Handles ResetButton.Click
        Dim dgrResult As DialogResult
        Dim frmAccLoadDlg As New frmAccLoadDlg
        dgrResult = DialogResult.Cancel
        Try
            dgrResult = frmAccLoadDlg.ShowDialog
            If dgrResult = DialogResult.OK Then
                ' The tab index picks the source tree: tab 0 gives tvwUserListServers and any
                ' other tab gives ScanProfilesTree. Both False flags are passed unchanged to
                ' CollectSelectedUsers.
                CollectSelectedUsers(IIf(frmAccLoadDlg.FileServerTabs.SelectedIndex = 0, frmAccLoadDlg.tvwUserListServers, frmAccLoadDlg.ScanProfilesTree), False, False)
            End If
            frmAccLoadDlg.Dispose()
            ' Clearing the reference after Dispose lets the Finally block skip a second Dispose on
            ' the normal path. If an exception occurs before this line, the Finally block still
            ' disposes the dialog.
            frmAccLoadDlg = Nothing
            ResetFilterState()
        Catch ex As Exception
            ' Err.Number and Err.Description are filled from the caught exception by the VB
            ' runtime. They are logged together with a form identifier and a handler identifier.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "cmdBrowse_Click_Click")
        Finally
            If frmAccLoadDlg IsNot Nothing Then frmAccLoadDlg.Dispose()
        End Try
    End Sub

#End Region


#Region " Option Changed & Checked Conditions "

    ''' <summary>
    ''' Handles CheckedChanged for both radio buttons and reads both of their states, so it reaches
    ''' the same result whichever button raised the event. Example: with ACEOption "DACL" and
    ''' AllFoldersRadioButton checked, FolderTreeView is enabled and PermissionTreeView is disabled.
    ''' With any other ACEOption, neither tree's Enabled state is touched.
    ''' </summary>
    Private Sub OnAdvPermissionCheckedChanged(ByVal e As Object, ByVal m As EventArgs) Handles AllFoldersRadioButton.CheckedChanged, SelectedFoldersRadioButton.CheckedChanged
        Try

            If ACEOption = "DACL" Then
                PermissionTreeView.Enabled = IIf(SelectedFoldersRadioButton.Checked = True, True, False)
                FolderTreeView.Enabled = IIf(AllFoldersRadioButton.Checked = True, True, False)
            End If


        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "optAdvPermission_CheckedChanged")
        End Try
    End Sub

    Private Sub OnTreeViewAfterCheck(ByVal e As Object, ByVal m As TreeViewEventArgs) Handles PermissionTreeView.AfterCheck
        Try

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "trvBasicPermissions_AfterCheck")
        End Try
    End Sub

#End Region

#Region " Search Shares on Network "
    ''' <summary>
    ''' Walks only the root nodes directly, then hands every root node, checked or not, to
    ''' SearchSharesSubNodes for its descendants. Only nodes whose ImageKey is "checked1" and whose
    ''' Tag is neither "server" nor "scanserver" are considered here.
    ''' </summary>
    Public Sub CollectSelectedShares34(ByRef trvShareFolder As TreeView, blnIsCanelled As Boolean, blnCollect As Boolean)
        Dim sfi As SharedFolderInfo
        Dim stTag As String = String.Empty
        Dim stDC As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Try
            For Each PresentNode As TreeNode In trvShareFolder.Nodes
                If Not PresentNode Is Nothing And (PresentNode.ImageKey = "checked1") And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                    stTag = PresentNode.Tag
                    If blnCollect And Not String.IsNullOrEmpty(stTag) Then
                        ' At root level a node is collected only when its Tag is exactly
                        ' "#SHARE#". The prefix test used for the grid rows below is separate from
                        ' this one.
                        If stTag = "#SHARE#" Then
                            sfi = New SharedFolderInfo
                            sfi.SharedFolderName = PresentNode.Text
                            blnIncludeSubFolders = sfi.IncludeSubFolders
                            intSubFolderLevel = sfi.SubFolderLevel
                            ' The key is the lowercased node text, so "Data" and "DATA" become one
                            ' entry and the first one seen is kept. Collection.Add throws on a
                            ' duplicate key, so this Contains check keeps a repeated share name
                            ' from ending the loop in the Catch block.
                            If Not _selectedShares.Contains(LCase(PresentNode.Text)) Then
                                _selectedShares.Add(sfi, LCase(PresentNode.Text))
                            End If
                            sfi = Nothing
                        End If
                    End If
                End If
                If (PresentNode.ImageKey = "checked1") And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                    stDC = PresentNode.Tag
                    If Not blnIsCanelled And Not String.IsNullOrEmpty(stDC) Then
                        If stDC.StartsWith("*$^&@") Then
                            Dim stDomainName As String = stDC.Replace("*$^&@", "").Trim
                            ' Picks the owner text shown in the grid. Example: if the
                            ' grandparent's Tag is "WKC" or "DC", the great-grandparent's Text is
                            ' used; otherwise the grandparent's Text is used. The node therefore
                            ' needs at least two ancestors, or the resulting exception is logged
                            ' and the remaining roots are skipped.
                            If (PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC") Then
                                AddSharedFolderToGrid(GridFolderList, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)

                            Else
                                AddSharedFolderToGrid(GridFolderList, PresentNode.Text, PresentNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                End If

                SearchSharesSubNodes(PresentNode, blnIsCanelled, blnCollect)
            Next

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Handles one node and then each of its direct children. Each child is recursed into through
    ''' SearchSharesSubNodes, so every child is examined both in this loop and again as that call's
    ''' PresentNode. The Contains guards are what keep that second visit from adding a duplicate
    ''' key.
    ''' </summary>
    Public Sub SearchSharesSubNodes34(ByRef PresentNode As TreeNode, blnIsCancelled As Boolean, blnCollect As Boolean)
        Dim sfi As SharedFolderInfo
        Dim stTag As String = String.Empty
        Dim stDC As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0

        Try
            If Not PresentNode Is Nothing And (PresentNode.ImageKey = "checked1") And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                stTag = PresentNode.Tag
                If blnCollect And Not String.IsNullOrEmpty(stTag) Then
                    If stTag.StartsWith("*$^&@") Then
                        sfi = New SharedFolderInfo
                        sfi.SharedFolderName = PresentNode.Text
                        blnIncludeSubFolders = sfi.IncludeSubFolders
                        intSubFolderLevel = sfi.SubFolderLevel
                        If Not _selectedShares.Contains(LCase(PresentNode.Text)) Then
                            _selectedShares.Add(sfi, LCase(PresentNode.Text))
                        End If
                        sfi = Nothing
                    End If
                End If
            End If
            If (PresentNode.ImageKey = "checked1") And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                stDC = PresentNode.Tag
            End If
            ' stDC is still empty unless the node above was checked and not a server node, so
            ' unchecked nodes never produce a grid row.
            If Not blnIsCancelled And Not String.IsNullOrEmpty(stDC) Then
                If stDC.StartsWith("*$^&@") Then
                    If (PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC") Then
                        AddSharedFolderToGrid(GridFolderList, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                    Else
                        AddSharedFolderToGrid(GridFolderList, PresentNode.Text, PresentNode.Parent.Parent.Text)
                    End If
                End If
            End If

            If PresentNode.Nodes.Count > 0 Then
                Dim NotePresent As TreeNode
                For Each NotePresent In PresentNode.Nodes
                    If Not NotePresent Is Nothing Then
                        stTag = String.Empty
                        stTag = NotePresent.Tag
                        ' For children, collection does not test ImageKey: any child whose Tag
                        ' starts with the prefix is added to _selectedShares. The grid step below
                        ' does require "checked1".
                        If blnCollect And Not String.IsNullOrEmpty(stTag) Then
                            If stTag.StartsWith("*$^&@") Then
                                sfi = New SharedFolderInfo
                                sfi.SharedFolderName = NotePresent.Text
                                blnIncludeSubFolders = sfi.IncludeSubFolders
                                intSubFolderLevel = sfi.SubFolderLevel
                                If Not _selectedShares.Contains(LCase(NotePresent.Text)) Then
                                    _selectedShares.Add(sfi, LCase(NotePresent.Text))
                                End If
                                sfi = Nothing
                            End If
                        End If
                        ' Reset for each child so a Tag read from the previous sibling cannot
                        ' produce a grid row for this one.
                        stDC = String.Empty
                        If (NotePresent.ImageKey = "checked1") And (Not (NotePresent.Tag = "server" Or NotePresent.Tag = "scanserver")) Then
                            stDC = NotePresent.Tag
                            If Not blnIsCancelled And Not String.IsNullOrEmpty(stDC) Then
                                If stDC.StartsWith("*$^&@") Then
                                    If (NotePresent.Parent.Parent.Tag = "WKC" Or NotePresent.Parent.Parent.Tag = "DC") Then
                                        AddSharedFolderToGrid(GridFolderList, NotePresent.Text, NotePresent.Parent.Parent.Parent.Text)
                                    Else
                                        AddSharedFolderToGrid(GridFolderList, NotePresent.Text, NotePresent.Parent.Parent.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    SearchSharesSubNodes(NotePresent, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try


    End Sub


    ''' <summary>
    ''' Public entry point for the walk. It matches CollectSelectedShares34, except that the grid
    ''' owner is always the great-grandparent's Text, and it selects the first grid row once the
    ''' walk ends.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, blnIsCanelled As Boolean, blnCollect As Boolean)
        Dim sfi As SharedFolderInfo
        Dim stTag As String = String.Empty
        Dim stDC As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Try
            For Each PresentNode As TreeNode In trvShareFolder.Nodes
                If Not PresentNode Is Nothing And (PresentNode.ImageKey = "checked1") And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                    stTag = PresentNode.Tag
                    If blnCollect And Not String.IsNullOrEmpty(stTag) Then
                        If stTag = "#SHARE#" Then
                            sfi = New SharedFolderInfo
                            sfi.SharedFolderName = PresentNode.Text
                            blnIncludeSubFolders = sfi.IncludeSubFolders
                            intSubFolderLevel = sfi.SubFolderLevel
                            If Not _selectedShares.Contains(LCase(PresentNode.Text)) Then
                                _selectedShares.Add(sfi, LCase(PresentNode.Text))
                            End If
                            sfi = Nothing
                        End If
                    End If
                End If
                If (PresentNode.ImageKey = "checked1") And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                    stDC = PresentNode.Tag
                    If Not blnIsCanelled And Not String.IsNullOrEmpty(stDC) Then
                        If stDC.StartsWith("*$^&@") Then
                            ' Uses the great-grandparent's Text as the owner, so a prefixed node
                            ' must sit at least three levels deep. If it does not, the exception
                            ' is logged and the remaining roots are skipped.
                            AddSharedFolderToGrid(GridFolderList, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                        End If
                    End If
                End If

                SearchSharesSubNodes(PresentNode, blnIsCanelled, blnCollect)
            Next
            ' Selecting row 0 gives the grid an initial selection whenever at least one share or
            ' profile row was added. With no rows, nothing is selected.
            If GridFolderList.Rows.Count > 0 Then
                GridFolderList.Rows(0).Selected = True
            End If

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive step used by every walk in this file. It processes PresentNode itself, then each
    ''' direct child, then recurses into each child. Compared with the 34 variant, it also expands
    ''' "ShareList" nodes from saved data. It also collects and shows "scanserver" children and
    ''' creates _selectedShares if it is still Nothing.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, blnIsCancelled As Boolean, blnCollect As Boolean)
        Dim sfi As SharedFolderInfo
        Dim stTag As String = String.Empty
        Dim stDC As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        ' A new list is made on each call, so each "ShareList" node gets its own list of saved
        ' share folders.
        Dim dsWKSIDs As New List(Of ShareDomainWrapper)

        Try
            If Not PresentNode Is Nothing And (PresentNode.ImageKey = "checked1") And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                stTag = PresentNode.Tag
                If blnCollect And Not String.IsNullOrEmpty(stTag) Then
                    If stTag.StartsWith("*$^&@") Then
                        sfi = New SharedFolderInfo
                        sfi.SharedFolderName = PresentNode.Text
                        blnIncludeSubFolders = sfi.IncludeSubFolders
                        intSubFolderLevel = sfi.SubFolderLevel
                        If Not _selectedShares.Contains(LCase(PresentNode.Text)) Then
                            _selectedShares.Add(sfi, LCase(PresentNode.Text))
                        End If
                        sfi = Nothing
                    End If
                End If
            End If

            If (PresentNode.ImageKey = "checked1") And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                stDC = PresentNode.Tag
            End If

            If Not blnIsCancelled And Not String.IsNullOrEmpty(stDC) Then
                ' A prefixed Tag yields one grid row owned by the great-grandparent's Text.
                ' Otherwise a checked node tagged "ShareList" is expanded from the saved share
                ' folders named by its Text.
                If stDC.StartsWith("*$^&@") Then
                    AddSharedFolderToGrid(GridFolderList, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                ElseIf Not blnIsCancelled And Not String.IsNullOrEmpty(stDC) AndAlso PresentNode.Tag = "ShareList" Then
                    NtfsSecurityReports.ReportHelpers.GetSavedShareFolders(PresentNode.Text, dsWKSIDs)
                    ' _profileShares is replaced for each "ShareList" node visited, so after the
                    ' walk it holds the list of the last such node.
                    _profileShares = dsWKSIDs
                    AddSharesFromProfile(GridFolderList, dsWKSIDs)
                End If
            End If


            If PresentNode.Nodes.Count > 0 Then
                Dim NotePresent As TreeNode
                For Each NotePresent In PresentNode.Nodes
                    If Not NotePresent Is Nothing Then
                        stTag = String.Empty
                        stTag = NotePresent.Tag
                        ' Unlike the 34 variant, children here are collected only when checked. A
                        ' prefixed Tag and a "scanserver" Tag both store the child's Text as the
                        ' share name.
                        If blnCollect And Not String.IsNullOrEmpty(stTag) And (NotePresent.ImageKey = "checked1") Then
                            If stTag.StartsWith("*$^&@") Then
                                sfi = New SharedFolderInfo
                                sfi.SharedFolderName = NotePresent.Text
                                blnIncludeSubFolders = sfi.IncludeSubFolders
                                intSubFolderLevel = sfi.SubFolderLevel
                                ' Creates the Collection on first use, so collection works even if
                                ' _selectedShares was never set up before the walk.
                                If _selectedShares Is Nothing Then
                                    _selectedShares = New Collection
                                End If
                                If Not _selectedShares.Contains(LCase(NotePresent.Text)) Then
                                    _selectedShares.Add(sfi, LCase(NotePresent.Text))
                                End If
                                sfi = Nothing
                            ElseIf blnCollect And Not String.IsNullOrEmpty(stTag) And (NotePresent.Tag = "scanserver") Then
                                sfi = New SharedFolderInfo
                                sfi.SharedFolderName = NotePresent.Text
                                blnIncludeSubFolders = sfi.IncludeSubFolders
                                intSubFolderLevel = sfi.SubFolderLevel
                                If _selectedShares Is Nothing Then
                                    _selectedShares = New Collection
                                End If
                                If Not _selectedShares.Contains(LCase(NotePresent.Text)) Then
                                    _selectedShares.Add(sfi, LCase(NotePresent.Text))
                                End If
                                sfi = Nothing
                            End If
                        End If
                        ' Cleared per child so the grid step below sees only this child's Tag.
                        stDC = String.Empty
                        If (NotePresent.ImageKey = "checked1") And (Not (NotePresent.Tag = "server" Or NotePresent.Tag = "scanserver")) Then
                            stDC = NotePresent.Tag
                            If Not blnIsCancelled And Not String.IsNullOrEmpty(stDC) Then
                                If stDC.StartsWith("*$^&@") Then
                                    AddSharedFolderToGrid(GridFolderList, NotePresent.Text, NotePresent.Parent.Parent.Parent.Text)
                                End If
                            End If
                        ElseIf (NotePresent.ImageKey = "checked1") And (NotePresent.Tag = "scanserver") Then
                            stDC = NotePresent.Tag
                            If Not blnIsCancelled And Not String.IsNullOrEmpty(stDC) Then
                                AddSharedFolderToGrid(GridFolderList, NotePresent.Text, NotePresent.Parent.Text)
                            End If
                        End If
                    End If
                    ' Recursion depth follows the tree depth. The child is processed again as
                    ' PresentNode, so a checked prefixed child can reach AddSharedFolderToGrid
                    ' both in this loop and in the recursive call.
                    SearchSharesSubNodes(NotePresent, blnIsCancelled, blnCollect)
                Next
            End If

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try

    End Sub


#End Region

End Class
End Namespace
