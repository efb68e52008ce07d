' Gives the folder and account grids of the wizard pointer and selection feedback, sends
' double-clicks on the security report tree to the next wizard step, adds host shares to the
' folder grid, and walks the share tree to gather checked shares. The gathering starts in
' CollectSelectedUsers1, which loops over top-level nodes and hands each one to
' SearchSharesSubNodesUsers1, which recurses through every descendant. Both methods add to the
' form's shared CollectedNodes dictionary, keyed by node text, so a node reached more than once is
' stored only once. Checked "UserList" nodes load saved accounts into AccountGridView instead of
' adding a share.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports NTFSSuiteGlobal = NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmSVWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets the hand pointer only over cells that act as links: the placeholder row's first cell,
    ''' and the Edit/Remove cells; every other cell gets the default pointer.
    ''' </summary>
    Private Sub HighlightFolderCell(ByVal e As Object, ByVal m As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles FolderGridView.CellMouseMove
        Try
            ' Row index -1 is the column header row, so the pointer is left unchanged there.
            If m.RowIndex <> -1 Then
                If m.ColumnIndex = 0 Then
                    If FolderGridView.Rows(m.RowIndex).Cells(0).Value = "Click here to add server or shared folder" Then
                        FolderGridView.Cursor = Cursors.Hand
                    Else
                        FolderGridView.Cursor = Cursors.Default
                    End If
                ElseIf m.ColumnIndex = 3 Then
                    ' The hand also shows over column 3 when the row's column 4 holds "Remove",
                    ' even if column 3 has no "Edit..." text.
                    If FolderGridView.Rows(m.RowIndex).Cells(3).Value = "Edit..." Or FolderGridView.Rows(m.RowIndex).Cells(4).Value = "Remove" Then
                        FolderGridView.Cursor = Cursors.Hand
                    Else
                        FolderGridView.Cursor = Cursors.Default
                    End If
                ElseIf m.ColumnIndex = 4 Then
                    If FolderGridView.Rows(m.RowIndex).Cells(4).Value = "Remove" Then
                        FolderGridView.Cursor = Cursors.Hand
                    Else
                        FolderGridView.Cursor = Cursors.Default
                    End If
                Else
                    FolderGridView.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            NTFSSuiteGlobal.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "grdFolders_CellMouseMove")
        End Try
    End Sub

    ''' <summary>
    ''' Add the shared folders of the given hosts to the folder grid
    ''' </summary>
    Private Sub AddItemsToListView(ByVal objLViCol As List(Of HostShareInfo))
        ' Passes each host's share path and domain on, together with the form's SharedFolders
        ' collection; an empty list adds nothing, and an exception stops the remaining items and
        ' is logged.
        Dim loclLVSubItem2 As ListViewItem = Nothing
        Dim Index As New List(Of Integer)
        Try

            For Each item As HostShareInfo In objLViCol
                AddSharedFolderToListview(FolderGridView, item.SharePath, SharedFolders, item.DomainName)
            Next

        Catch ex As Exception
            NTFSSuiteGlobal.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-frmSVWizard", "AddItemsToListView")
        End Try

    End Sub

    ''' <summary>
    ''' Restores the default pointer when the mouse leaves an account cell, so the hand set by
    ''' HighlightAccountCell does not stay behind.
    ''' </summary>
    Private Sub OnAccountsCellClick(ByVal e As Object, ByVal m As System.Windows.Forms.DataGridViewCellEventArgs) Handles AccountGridView.CellMouseLeave
        AccountGridView.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Same pointer rule as the folder grid, but the account grid has its "Remove" link in column 2
    ''' and its own placeholder text.
    ''' </summary>
    Private Sub HighlightAccountCell(ByVal e As Object, ByVal m As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles AccountGridView.CellMouseMove
        Try
            If m.RowIndex <> -1 Then
                If m.ColumnIndex = 0 Then
                    If AccountGridView.Rows(m.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                        AccountGridView.Cursor = Cursors.Hand
                    Else
                        AccountGridView.Cursor = Cursors.Default
                    End If
                ElseIf m.ColumnIndex = 2 Then
                    If AccountGridView.Rows(m.RowIndex).Cells(2).Value = "Remove" Then
                        AccountGridView.Cursor = Cursors.Hand
                    Else
                        AccountGridView.Cursor = Cursors.Default
                    End If
                Else
                    AccountGridView.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            NTFSSuiteGlobal.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "grdSelectedAccounts_CellMouseMove")
        End Try
    End Sub

    Private Sub OnNoOpEvent(ByVal e As Object, ByVal m As System.EventArgs)
    End Sub

    Private Sub OnShareNodeMouseClick(ByVal e As Object, ByVal m As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwSecurityReport.NodeMouseDoubleClick
        Try
            ' Root nodes (no parent) and the "Security Vulnerabilities" node are ignored; both
            ' conditions are evaluated because And does not short-circuit.
            If m.Node.Text <> "Security Vulnerabilities" And Not IsNothing(m.Node.Parent) Then
                ' Selecting the node first makes the double-clicked node the current selection
                ' when GoToNextStep runs.
                tvwSecurityReport.SelectedNode = m.Node
                GoToNextStep(e, m)
            End If
        Catch ex As Exception
            NTFSSuiteGlobal.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "tvwSecurityReport_NodeMouseDoubleClick")
        End Try

    End Sub

    ''' <summary>
    ''' To collect the selected Sub Sub subhsarefolders through recursive function
    ''' </summary>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim ischecked As Boolean
        Dim numberoffolders As Integer
        Dim strServerSharefolderPath As String
        Dim strSharefolderPath As String
        Dim objListName As List(Of String)

        strServerSharefolderPath = String.Empty
        strSharefolderPath = String.Empty
        ischecked = False
        numberoffolders = 0

        Try

            ' Each top-level node is checked here and then passed to SearchSharesSubNodesUsers1,
            ' which checks it again; the ContainsKey guard makes the second pass add nothing.
            For Each tnode As TreeNode In trvShareFolder.Nodes
                If Not tnode Is Nothing And tnode.ImageKey = "checked1" And Not (tnode.Tag = "server" Or tnode.Tag = "scanserver") Then
                    strSharefolderPath = CType(tnode.Tag, String)
                End If

                If tnode.ImageKey = "checked1" And Not (tnode.Tag = "server" Or tnode.Tag = "scanserver") Then
                    strServerSharefolderPath = CType(tnode.Tag, String)
                    ' The "*$^&@" prefix is removed wherever it occurs and the result is trimmed,
                    ' for example a tag of "*$^&@\\srv\data " yields "\\srv\data".
                    Dim strActualPath As String = CType(strServerSharefolderPath.Replace("*$^&@", "").Trim, String)
                    ' Only tags that begin with the prefix are collected, and nothing is collected
                    ' when the caller passes a cancelled flag.
                    If Not blnIsCanelled AndAlso String.IsNullOrEmpty(strServerSharefolderPath) = False AndAlso strServerSharefolderPath.StartsWith("*$^&@") Then
                        ' On a duplicate node text the first entry is kept; each value is a
                        ' two-item list of the cleaned path followed by the parent node's text.
                        If CollectedNodes.ContainsKey(tnode.Text) = False Then
                            objListName = New List(Of String)
                            objListName.Add(strActualPath)
                            objListName.Add(tnode.Parent.Text)
                            CollectedNodes.Add(tnode.Text, objListName)
                        End If

                    End If
                End If
                ' Recursion covers the whole subtree of this top-level node.
                SearchSharesSubNodesUsers1(tnode, blnIsCanelled, blnCollect)
            Next

        Catch ex As Exception
            NTFSSuiteGlobal.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "CollectSelectedUsers1")
        End Try


    End Sub

    ''' <summary>
    ''' To add the selected share's collected user's level by level recursively
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim strServerSharefoldername As String
        Dim strSharefoldername As String
        Dim ServerAdded As Boolean
        Dim numberoffolders As Integer
        ' Filled by GetSavedUserAccounts for a "UserList" node and then passed to
        ' AddAccountsFromProfile.
        Dim objContainsAccounts As New Dictionary(Of String, List(Of String))
        Dim objListName As List(Of String)

        strServerSharefoldername = String.Empty
        strSharefoldername = String.Empty
        ServerAdded = False
        numberoffolders = 0

        Try
            ' A node counts as selected only when its ImageKey is "checked1" and its Tag is
            ' neither "server" nor "scanserver"; otherwise strSharefoldername stays empty and
            ' nothing below is collected.
            If Not (PresentNode Is Nothing) And (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strServerSharefoldername = PresentNode.Tag
            End If

            If (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strSharefoldername = PresentNode.Tag
            End If


            Dim strActualPath As String = CType(strSharefoldername.Replace("*$^&@", "").Trim, String)

            ' For a checked node tagged "UserList", strSharefoldername becomes "UserList", which
            ' lacks the prefix, so control falls to the ElseIf branch below; an unchecked UserList
            ' node loads nothing.
            If Not blnIsCancelled AndAlso String.IsNullOrEmpty(strSharefoldername) = False AndAlso strSharefoldername.StartsWith("*$^&@") Then

                If CollectedNodes.ContainsKey(PresentNode.Text) = False Then
                    objListName = New List(Of String)
                    objListName.Add(strActualPath)
                    objListName.Add(PresentNode.Parent.Text)
                    CollectedNodes.Add(PresentNode.Text, objListName)
                End If

            ElseIf Not blnIsCancelled AndAlso String.IsNullOrEmpty(strSharefoldername) = False AndAlso PresentNode.Tag = "UserList" Then
                ' Reports progress before loading the saved accounts named by this node's text and
                ' adding them to the account grid.
                objStatusUpdater.OnProcessStatusUpdate("Loading... user and group accounts from scan profiles")
                NtfsSecurityReports.ReportHelpers.GetSavedUserAccounts(PresentNode.Text, objContainsAccounts)
                AddAccountsFromProfile(AccountGridView, objContainsAccounts)


            End If

            ' Each child is tested here with the same checked and tag rules, then visited again
            ' through the recursive call, where ContainsKey keeps the entry from being added
            ' twice.
            If PresentNode.Nodes.Count > 0 Then
                For Each childNode As TreeNode In PresentNode.Nodes
                    If Not (childNode Is Nothing) Then

                        strServerSharefoldername = String.Empty
                        strServerSharefoldername = CType(childNode.Tag, String)

                        strSharefoldername = String.Empty

                        ' The cleaned path is recomputed per child so a value left from the parent
                        ' or an earlier sibling is not reused.
                        If (childNode.ImageKey = "checked1") And Not (childNode.Tag = "server" Or childNode.Tag = "scanserver") Then

                            strSharefoldername = childNode.Tag

                            strActualPath = CType(strSharefoldername.Replace("*$^&@", "").Trim, String)

                            If Not blnIsCancelled AndAlso String.IsNullOrEmpty(strSharefoldername) = False AndAlso strSharefoldername.StartsWith("*$^&@") Then
                                If CollectedNodes.ContainsKey(childNode.Text) = False Then
                                    objListName = New List(Of String)
                                    objListName.Add(strActualPath)
                                    objListName.Add(childNode.Parent.Text)
                                    CollectedNodes.Add(childNode.Text, objListName)
                                End If
                            End If
                        End If

                    End If
                    ' Each recursive call has its own Try block, so an exception inside one
                    ' child's subtree is logged there and the loop goes on with the next sibling.
                    Me.SearchSharesSubNodesUsers1(childNode, blnIsCancelled, blnCollect)

                Next
            End If

        Catch ex As Exception
            NTFSSuiteGlobal.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "SearchSharesSubNodesUsers1")
        End Try


    End Sub

    ''' <summary>
    ''' If the placeholder row is among the selected rows, the whole selection is cleared, including
    ''' any real rows selected with it; errors are ignored.
    ''' </summary>
    Private Sub ClearFolderPlaceholderSelection(ByVal e As Object, ByVal m As System.EventArgs) Handles FolderGridView.SelectionChanged
        Dim blnSelected As Boolean
        Try
            ' Checks all selected rows, not just the current one, so a multi-row selection that
            ' includes the placeholder is also caught.
            For Each row As DataGridViewRow In FolderGridView.SelectedRows
                If row.Cells(0).Value = "Click here to add server or shared folder" Then
                    blnSelected = True
                End If
            Next
            If blnSelected = True Then
                FolderGridView.ClearSelection()
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the account placeholder row from appearing selected, using the same clear-all rule as
    ''' the folder grid.
    ''' </summary>
    Private Sub ClearAccountPlaceholderSelection(ByVal e As Object, ByVal m As System.EventArgs) Handles AccountGridView.SelectionChanged
        Dim blnSelected As Boolean
        Try
            For Each row As DataGridViewRow In AccountGridView.SelectedRows
                If row.Cells(0).Value = "Click here to add user or group accounts" Then
                    blnSelected = True
                End If
            Next
            ' ClearSelection raises SelectionChanged again, but with no rows selected the loop
            ' finds nothing and no further clear happens.
            If blnSelected = True Then
                AccountGridView.ClearSelection()
            End If
        Catch ex As Exception
        End Try

    End Sub

End Class

End Namespace
