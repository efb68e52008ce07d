' Turns checked nodes of the wizard's tree views into grid and list rows. Shared folders go to
' ResultsGrid through AddSharedFolderToGrid, and accounts go to SummaryGrid through
' AddCollectedUsersToGrid and AddAccountRow. A node yields a row when its ImageKey is "checked1"
' and its Tag string starts with the marker prefix "*$^&@"; for accounts that prefix is stripped
' to form the qualifier stored with the row. CollectSelectedUsers walks the root nodes and hands
' each one to SearchSharesSubNodesUsers, which handles the node and its direct children and then
' calls itself on each child. Rows are looked up with ReportHelpers.ListItemPresentBR, or by
' lower-cased keys, before anything is added, and each method logs its own exceptions through
' WriteToLog.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Selects sub nodes of the file share tree view.
    ''' </summary>
    ''' <param name="PresentNode">The present node.</param>
    Public Sub SearchSharesSubNodes_t(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        ' strPath stays empty unless the node is checked, so for an unchecked node the grid step
        ' below is skipped.
        Dim strPath As String = String.Empty
        Dim currentTreenode As TreeNode
        Dim strCurrentPath As String = String.Empty

        Dim IncludeSubFolders As Boolean = False
        Dim SubFolderLevel As Integer = 0

        Try

            ' Collect step: when blnCollect is set and the checked node's tag carries the marker
            ' prefix, a SharedFolderInfo named after the node text is stored in
            ' _sharedFolderCollection.
            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" Then
                strCurrentPath = CStr(PresentNode.Tag)

                If blnCollect AndAlso Not String.IsNullOrEmpty(strCurrentPath) AndAlso strCurrentPath.StartsWith("*$^&@") Then

                    Dim objSharedFolderInfo As New NTFSSecurityManagementSuiteCommon.SharedFolderInfo()
                    objSharedFolderInfo.SharedFolderName = PresentNode.Text

                    IncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                    SubFolderLevel = objSharedFolderInfo.SubFolderLevel

                    ' Keys are the lower-cased node text, so once "Data" is stored, a later node
                    ' whose text is "data" is not added again.
                    If Not _sharedFolderCollection.Contains(LCase(PresentNode.Text)) Then
                        _sharedFolderCollection.Add(objSharedFolderInfo, LCase(PresentNode.Text))
                    End If

                    objSharedFolderInfo = Nothing

                End If

            End If

            ' The grid step does not depend on blnCollect; it runs whenever blnIsCancelled is
            ' false and the checked node's tag has the marker prefix.
            If PresentNode.ImageKey = "checked1" Then
                strPath = CStr(PresentNode.Tag)
            End If

            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strPath) AndAlso strPath.StartsWith("*$^&@") Then

                ' The server name stored in the row tag depends on the tree shape. If the
                ' grandparent's tag is "WKC" or "DC", the great-grandparent's text is used,
                ' otherwise the grandparent's. For a share S under P under G (tagged "DC") under
                ' root R, the row tag becomes R's text.
                If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                    AddSharedFolderToGrid(ResultsGrid, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                Else
                    AddSharedFolderToGrid(ResultsGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If

            End If

            ' Each direct child gets the same collect and grid steps as the node itself, and is
            ' then passed on to SearchSharesSubNodes with the same flags.
            If PresentNode.Nodes.Count > 0 Then
                For Each currentTreenode In PresentNode.Nodes
                    If Not currentTreenode Is Nothing Then
                        strCurrentPath = String.Empty
                        strCurrentPath = CStr(currentTreenode.Tag)

                        If blnCollect AndAlso Not String.IsNullOrEmpty(strCurrentPath) AndAlso strCurrentPath.StartsWith("*$^&@") Then
                            Dim objSharedFolderInfo As New NTFSSecurityManagementSuiteCommon.SharedFolderInfo()
                            objSharedFolderInfo.SharedFolderName = currentTreenode.Text

                            IncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                            SubFolderLevel = objSharedFolderInfo.SubFolderLevel

                            If Not _sharedFolderCollection.Contains(LCase(currentTreenode.Text)) Then
                                _sharedFolderCollection.Add(objSharedFolderInfo, LCase(currentTreenode.Text))
                            End If
                            objSharedFolderInfo = Nothing

                        End If

                        ' Reset for each child so a previous child's tag cannot send an unchecked
                        ' child to the grid.
                        strPath = String.Empty
                        If currentTreenode.ImageKey = "checked1" Then
                            strPath = CStr(currentTreenode.Tag)

                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strPath) AndAlso strPath.StartsWith("*$^&@") Then

                                ' Same server-name rule as for the node itself, applied from the
                                ' child's position in the tree.
                                If currentTreenode.Parent.Parent.Tag = "WKC" Or currentTreenode.Parent.Parent.Tag = "DC" Then
                                    AddSharedFolderToGrid(ResultsGrid, currentTreenode.Text, currentTreenode.Parent.Parent.Parent.Text)
                                Else
                                    AddSharedFolderToGrid(ResultsGrid, currentTreenode.Text, currentTreenode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If

                    SearchSharesSubNodes(currentTreenode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            ' An exception stops the walk of this node and its remaining children. It is logged
            ' under the name "SearchSharesSubNodes".
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try

    End Sub

    ''' <summary>
    ''' Adds the collected shared folder to the grid.
    ''' </summary>
    ''' <param name="lvFolder">The folder grid.</param>
    ''' <param name="strPath">The path of the shared folder</param>
    ''' <param name="ShareTag">The file server name stored in the row tag.</param>
    Private Sub AddSharedFolderToGrid(ByRef lvFolder As DataGridView, ByRef strPath As String, ByVal ShareTag As String) 'Added one more param for file server name
        Dim SubFolderLevel As Short
        Dim objDriveInfo As String()
        objDriveInfo = Nothing

        Try
            Dim IsAllowed As Boolean
            Dim RowIndex As Integer
            Dim Grid As DataGridView
            Dim AccountName As String

            If lvFolder IsNot Nothing Then

                Err.Clear()
                ' A row whose name matches strPath is looked for first; if one is found, no row is
                ' added.
                Dim ListItemPresent As Boolean = NtfsSecurityReports.ReportHelpers.ListItemPresentBR(lvFolder, strPath)

                'Added extra condition verification
                If Not ListItemPresent AndAlso objDriveInfo Is Nothing Then
                    Err.Clear()
                    Dim objSharedFolderInfo As New NTFSSecurityManagementSuiteCommon.SharedFolderInfo()
                    ' The second column shows the IncludeSubFolders value of a SharedFolderInfo
                    ' named after the share, while the level column is filled with the fixed text
                    ' "All".
                    objSharedFolderInfo.SharedFolderName = strPath

                    IsAllowed = objSharedFolderInfo.IncludeSubFolders
                    SubFolderLevel = objSharedFolderInfo.SubFolderLevel
                    objSharedFolderInfo = Nothing
                    ' Off the UI thread the row is built inside Invoke on the grid's thread. Grid
                    ' and AccountName copy the ByRef arguments because a VB lambda cannot use
                    ' ByRef parameters directly.
                    If lvFolder.InvokeRequired Then
                        Grid = lvFolder
                        AccountName = strPath
                        lvFolder.Invoke(New MethodInvoker(Sub()
                                                              ' Rows.Add returns the index of the new row. Every
                                                              ' cell below is addressed through it: 0 share name,
                                                              ' 1 include-subfolders flag, 2 level, 3 edit link, 4
                                                              ' remove link.
                                                              RowIndex = Grid.Rows.Add()

                                                              Grid.Rows(RowIndex).Cells(0).Value = AccountName
                                                              Grid.Rows(RowIndex).Cells(1).Value = IsAllowed
                                                              Grid.Rows(RowIndex).Cells(2).Value = "All"
                                                              Grid.Rows(RowIndex).Cells(3).Value = "Edit..."
                                                              Grid.Rows(RowIndex).Cells(4).Value = "Remove"

                                                              ' Columns 3 and 4 get blue, underlined Tahoma 9 so
                                                              ' they read as clickable links.
                                                              Grid.Rows(RowIndex).Cells(3).Style.ForeColor = Color.Blue
                                                              Grid.Rows(RowIndex).Cells(3).Style.Font = New Drawing.Font("Tahoma", 9, FontStyle.Underline)
                                                              Grid.Rows(RowIndex).Cells(4).Style.ForeColor = Color.Blue
                                                              Grid.Rows(RowIndex).Cells(4).Style.Font = New Drawing.Font("Tahoma", 9, FontStyle.Underline)
                                                              ' The row tag carries the file server name passed in
                                                              ' as ShareTag.
                                                              Grid.Rows(RowIndex).Tag = ShareTag
                                                          End Sub))
                    Else
                        ' Builds the same layout directly on the calling thread. This branch and
                        ' the invoked branch must be changed together when columns change.
                        RowIndex = lvFolder.Rows.Add()

                        lvFolder.Rows(RowIndex).Cells(0).Value = strPath
                        lvFolder.Rows(RowIndex).Cells(1).Value = IsAllowed
                        lvFolder.Rows(RowIndex).Cells(2).Value = "All"
                        lvFolder.Rows(RowIndex).Cells(3).Value = "Edit..."
                        lvFolder.Rows(RowIndex).Cells(4).Value = "Remove"

                        lvFolder.Rows(RowIndex).Cells(3).Style.ForeColor = Color.Blue
                        lvFolder.Rows(RowIndex).Cells(3).Style.Font = New Drawing.Font("Tahoma", 9, FontStyle.Underline)
                        lvFolder.Rows(RowIndex).Cells(4).Style.ForeColor = Color.Blue
                        lvFolder.Rows(RowIndex).Cells(4).Style.Font = New Drawing.Font("Tahoma", 9, FontStyle.Underline)
                        lvFolder.Rows(RowIndex).Tag = ShareTag
                    End If
                End If
            End If
        Catch ex As Exception
            ' Logged under the name "AddCollectedSharedFolderToListview".
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the collected shared folder to listview.
    ''' </summary>
    ''' <param name="lvFolder">The List view folder.</param>
    ''' <param name="strPath">The string path.</param>
    ''' <param name="ImageID">The image ID.</param>
    Private Sub AddSharedFolderToListView(ByRef lvFolder As ListView, ByRef strPath As String, ByVal ImageID As String)
        Try
            If lvFolder IsNot Nothing Then
                Err.Clear()
                Dim litem As Windows.Forms.ListViewItem
                ' Items are keyed by the lower-cased path, and the string indexer returns Nothing
                ' for a missing key. That way the same path in any letter case is added once.
                litem = lvFolder.Items.Item(LCase(strPath))
                If litem Is Nothing Then
                    ' The item is added with the lower-cased key, the original path as its text,
                    ' and ImageID as its image key.
                    litem = lvFolder.Items.Add(LCase(strPath), strPath, ImageID)
                    Err.Clear()

                    Dim IncludeSubFolders As Boolean
                    Dim SubFolderLevel As Short
                    Dim objSharedFolderInfo As New NTFSSecurityManagementSuiteCommon.SharedFolderInfo()
                    objSharedFolderInfo.SharedFolderName = strPath
                    IncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                    SubFolderLevel = objSharedFolderInfo.SubFolderLevel
                    objSharedFolderInfo = Nothing
                    ' A freshly added item holds only its own text as sub-item 0, so the Insert
                    ' branches put the include-subfolders flag at index 1 and the level at index
                    ' 2.
                    If litem.SubItems.Count > 1 Then
                        litem.SubItems(0).Text = IncludeSubFolders
                    Else
                        litem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, CStr(IncludeSubFolders)))
                    End If

                    ' Level 0 is shown as "All"; any other level is shown as its number, so a
                    ' level of 2 shows "2".
                    If SubFolderLevel = 0 Then
                        If litem.SubItems.Count > 2 Then
                            litem.SubItems(1).Text = "All"
                        Else
                            litem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If litem.SubItems.Count > 2 Then
                            litem.SubItems(1).Text = SubFolderLevel
                        Else
                            litem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, SubFolderLevel))
                        End If
                    End If

                    ' New entries start out checked.
                    litem.Checked = True
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the collected users to the grid.
    ''' </summary>
    ''' <param name="lvUsers">The lv users.</param>
    ''' <param name="strPath">The string path.</param>
    ''' <param name="ImageID">The image ID.</param>
    Private Sub AddFolderRowIfAbsent(ByRef lvUsers As ListView, ByRef strPath As String, ByVal ImageID As String)
        Try
            ' Works on SummaryGrid. When no row matches strPath, it adds an account row that uses
            ' the path as both name and qualifier, with an empty parent name, and then selects the
            ' grid's last row.
            If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(SummaryGrid, strPath) Then
                AddAccountRow(SummaryGrid, strPath, strPath, "")
                SummaryGrid.Rows(SummaryGrid.Rows.Count - 1).Selected = True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Collects the selected users.
    ''' </summary>
    ''' <param name="trvShareFolder">The TRVShaeFolder.</param>
    ''' <param name="blnIsCanelled">if set to <c>true</c> [BLN is canelled].</param>
    Public Sub CollectSelectedUsers23(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim strMachinePath As String = String.Empty
        Dim strPath As String = String.Empty

        Dim IncludeSubFolders As Boolean = False
        Dim SubFolderLevel As Integer = 0

        Dim PresentNode As TreeNode

        Try

            ' Root pass: a checked root with a prefixed tag is added with an empty parent name,
            ' and every root, checked or not, is then walked by SearchSharesSubNodesUsers.
            For Each PresentNode In trvShareFolder.Nodes
                If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" Then
                    strMachinePath = CStr(PresentNode.Tag)
                End If

                If PresentNode.ImageKey = "checked1" Then
                    strPath = CStr(PresentNode.Tag)
                    ' Replace removes every occurrence of the marker before Trim, so a tag of
                    ' "*$^&@ abc" gives the qualifier "abc".
                    Dim tempPath = strPath.Replace("*$^&@", "").Trim()
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strPath) AndAlso strPath.StartsWith("*$^&@") Then
                        AddCollectedUsersToGrid(ResultsGrid, PresentNode.Text, tempPath, "")
                    End If
                End If
                ' Runs for each root whatever its check state, so checked descendants of unchecked
                ' roots are still collected.
                SearchSharesSubNodesUsers(PresentNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedUsers")
        End Try

    End Sub

    ''' <summary>
    ''' Searches the shares sub nodes.
    ''' </summary>
    ''' <param name="PresentNode">The present node.</param>
    ''' <param name="blnIsCancelled">if set to <c>true</c> [BLN is cancelled].</param>
    Public Sub SearchSharesSubNodesUsers23(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim strPath As String = String.Empty

        Dim currentTreenode As TreeNode
        Dim strCurrentPath As String = String.Empty

        Dim IncludeSubFolders As Boolean = False
        Dim SubFolderLevel As Integer = 0

        Try

            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" Then
                strCurrentPath = CStr(PresentNode.Tag)
            End If

            If PresentNode.ImageKey = "checked1" Then
                strPath = CStr(PresentNode.Tag)
            End If

            ' For an unchecked node strPath is empty, so tempPath is empty and the prefix test
            ' below fails.
            Dim tempPath = strPath.Replace("*$^&@", "").Trim()
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strPath) AndAlso strPath.StartsWith("*$^&@") Then

                ' The parent name passed on is the grandparent's text.
                AddCollectedUsersToGrid(ResultsGrid, PresentNode.Text, tempPath, PresentNode.Parent.Parent.Text)

            End If


            If PresentNode.Nodes.Count > 0 Then
                For Each currentTreenode In PresentNode.Nodes
                    If Not currentTreenode Is Nothing Then
                        strCurrentPath = String.Empty
                        strCurrentPath = CStr(currentTreenode.Tag)

                        strPath = String.Empty
                        If currentTreenode.ImageKey = "checked1" Then
                            strPath = CStr(currentTreenode.Tag)

                            Dim tempChildPath = strPath.Replace("*$^&@", "").Trim()
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strPath) AndAlso strPath.StartsWith("*$^&@") Then

                                ' A child's grandparent is PresentNode's parent, so every child of
                                ' one node gets the same parent name.
                                AddCollectedUsersToGrid(ResultsGrid, currentTreenode.Text, tempChildPath, currentTreenode.Parent.Parent.Text)

                            End If


                        End If
                    End If
                    ' Each child is then walked by SearchSharesSubNodesUsers with the same flags.
                    SearchSharesSubNodesUsers(currentTreenode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try

    End Sub

    ''' <summary>
    ''' Collects the selected users.
    ''' </summary>
    ''' <param name="trvShareFolder">The TRVShaeFolder.</param>
    ''' <param name="blnIsCanelled">if set to <c>true</c> [BLN is canelled].</param>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim strMachinePath As String = String.Empty
        Dim strPath As String = String.Empty

        Dim IncludeSubFolders As Boolean = False
        Dim SubFolderLevel As Integer = 0

        Dim PresentNode As TreeNode

        Try

            For Each PresentNode In trvShareFolder.Nodes
                ' Unlike CollectSelectedUsers23, roots tagged "server" or "scanserver" are never
                ' treated as account nodes, even when checked.
                If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And
                    Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                    strMachinePath = CStr(PresentNode.Tag)
                End If

                If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                    strPath = CStr(PresentNode.Tag)
                    Dim tempPath = strPath.Replace("*$^&@", "").Trim()
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strPath) AndAlso strPath.StartsWith("*$^&@") Then
                        ' Root accounts carry an empty parent name.
                        AddCollectedUsersToGrid(ResultsGrid, PresentNode.Text, tempPath, "")
                    End If
                End If
                ' Every root is walked further, including the excluded server roots, so their
                ' checked descendants are still reached.
                SearchSharesSubNodesUsers(PresentNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedUsers")
        End Try

    End Sub

    ''' <summary>
    ''' Searches the shares sub nodes.
    ''' </summary>
    ''' <param name="PresentNode">The present node.</param>
    ''' <param name="blnIsCancelled">if set to <c>true</c> [BLN is cancelled].</param>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim strPath As String = String.Empty
        Dim currentTreenode As TreeNode
        Dim strCurrentPath As String = String.Empty

        Dim IncludeSubFolders As Boolean = False
        Dim SubFolderLevel As Integer = 0
        ' Receives the saved accounts of a "UserList" profile and is handed on to
        ' AddAccountsFromProfile.
        Dim dicUserDetails As New Dictionary(Of String, List(Of String))

        Dim tempPath As String

        Try
            ' Nodes tagged "server" or "scanserver" leave strPath empty here, so neither branch
            ' below fires for them.
            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And
                   Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strCurrentPath = CStr(PresentNode.Tag)

            End If

            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strPath = CStr(PresentNode.Tag)

            End If

            tempPath = strPath.Replace("*$^&@", "").Trim()
            ' Two cases. A prefixed tag adds a single account row, while a tag of "UserList" loads
            ' the saved profile named by the node text and adds its accounts to SummaryGrid.
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strPath) AndAlso strPath.StartsWith("*$^&@") Then

                ' For nested nodes, the parent name passed on is the grandparent's text. A node
                ' without a grandparent passes an empty parent name, as roots do.
                Dim strGrandParentText As String = String.Empty
                ' Both ancestors are checked before use, so a root-level node passes an empty
                ' parent name.
                If PresentNode.Parent IsNot Nothing AndAlso PresentNode.Parent.Parent IsNot Nothing Then strGrandParentText = PresentNode.Parent.Parent.Text
                AddCollectedUsersToGrid(ResultsGrid, PresentNode.Text, tempPath, strGrandParentText)

            ElseIf Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(strPath)) AndAlso PresentNode.Tag = "UserList" Then
                Call NtfsSecurityReports.ReportHelpers.GetSavedUserAccounts(PresentNode.Text, dicUserDetails)
                AddAccountsFromProfile(SummaryGrid, dicUserDetails)
            End If


            ' Each checked child with a prefixed tag is added here and then visited again as
            ' PresentNode by the recursive call. AddCollectedUsersToGrid checks SummaryGrid with
            ' ListItemPresentBR before each add. "UserList" children are handled only on that
            ' recursive visit.
            If PresentNode.Nodes.Count > 0 Then
                For Each currentTreenode In PresentNode.Nodes
                    If Not currentTreenode Is Nothing Then
                        strCurrentPath = String.Empty
                        strCurrentPath = CStr(currentTreenode.Tag)

                        strPath = String.Empty
                        If currentTreenode.ImageKey = "checked1" And Not (currentTreenode.Tag = "server" Or currentTreenode.Tag = "scanserver") Then
                            strPath = CStr(currentTreenode.Tag)

                            Dim tempChildPath = strPath.Replace("*$^&@", "").Trim()
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strPath) AndAlso strPath.StartsWith("*$^&@") Then

                                ' The child's grandparent is PresentNode's parent, so siblings
                                ' share one parent name.
                                AddCollectedUsersToGrid(ResultsGrid, currentTreenode.Text, tempChildPath, currentTreenode.Parent.Parent.Text)

                            End If

                        End If
                    End If
                    ' The recursion goes depth-first with the same cancel and collect flags.
                    SearchSharesSubNodesUsers(currentTreenode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            ' Logged under the name "SearchSharesSubNodes".
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try

    End Sub

    ''' <summary>
    ''' Adds the collected users to the grid.
    ''' </summary>
    ''' <param name="lvUsers">The lv users.</param>
    ''' <param name="strPath">The string path.</param>
    ''' <param name="strqualifier">The qualifier.</param>
    ''' <param name="strParentNode">The parent node text.</param>
    Private Sub AddCollectedUsersToGrid(ByRef lvUsers As DataGridView, ByRef strPath As String, ByRef strqualifier As String, ByVal strParentNode As String)
        Try
            ' Looks in SummaryGrid for a row with the account name strPath; the qualifier and
            ' parent name are only used when a new row is added.
            If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(SummaryGrid, strPath) Then
                AddAccountRow(SummaryGrid, strPath, strqualifier, strParentNode)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddCollectedUsersToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the list item. [Remove clk]
    ''' </summary>
    ''' <param name="lvFolder">The List view folder.</param>
    Public Sub RemoveListItem(ByRef lvFolder As ListView)
        Dim lItem As ListViewItem
        Dim intIndex As Integer = 0

        Try
            If lvFolder.SelectedItems.Count > 0 Then
                ' Each selected item is removed from the list view, and its text is removed from
                ' _sharedFolderCollection when that collection holds entries.
                For Each lItem In lvFolder.SelectedItems
                    intIndex = lItem.Index
                    lvFolder.Items.Remove(lItem)
                    If Not _sharedFolderCollection Is Nothing And _sharedFolderCollection.Count > 0 Then
                        _sharedFolderCollection.Remove(lItem.Text)
                    End If

                    ' Keeps a selection at the removed position. With 5 items and index 4 removed,
                    ' 4 items remain; 4 > 4 is false, so index 3, the new last item, is selected.
                    If lvFolder.Items.Count > 0 Then
                        If lvFolder.Items.Count > intIndex Then lvFolder.Items.Item(intIndex).Selected = True Else lvFolder.Items.Item(lvFolder.Items.Count - 1).Selected = True
                    End If
                Next
            Else
                ' With nothing selected, the last item is selected instead.
                If lvFolder.Items.Count > 0 Then
                    lvFolder.Items.Item(lvFolder.Items.Count - 1).Selected = True
                End If
            End If

            ' PreviousButton follows whether ResultsGrid has rows, not the list view's count.
            PreviousButton.Enabled = (ResultsGrid.Rows.Count > 0)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "RemoveListItem")
            ' After an error the last remaining item is selected, so the list still has a
            ' selection.
            If lvFolder.Items.Count > 0 Then
                lvFolder.Items.Item(lvFolder.Items.Count - 1).Selected = True
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Handles the Click event of the sldLTOpt control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub ShowSourceProfileTip(sender As Object, e As EventArgs) Handles ValidateButton.Click
        ' Shows the user-profile tip with DomainComboBox as both the anchor and the source when
        ' ValidateButton is clicked.
        NtfsSecurityReports.ReportHelpers.ShowTipForUserProfile(ToolTipNotes, DomainComboBox, DomainComboBox)
    End Sub

    Private Sub ShowTargetProfileTip(sender As Object, e As EventArgs) Handles ExportButton.Click
        ' Shows the same tip for ExportButton, taking the profile from ReportTypeComboBox.
        NtfsSecurityReports.ReportHelpers.ShowTipForUserProfile(ToolTipNotes, DomainComboBox, ReportTypeComboBox)
    End Sub

    ''' <summary>
    ''' Raises the 
    ''' <see cref="E:System.Windows.Forms.Form.Load"/>
    ''' event.
    ''' </summary>
    ''' <param name="e">An 
    ''' <see cref="T:System.EventArgs"/>
    ''' that contains the event data.</param>
    Protected Overrides Sub OnLoad(e As EventArgs)
        ' Saved share profiles are loaded into ReportTypeComboBox before the base OnLoad raises
        ' Load, so Load handlers already see the filled list.
        NtfsSecurityReports.ReportHelpers.LoadSavedShareProfiles(ReportTypeComboBox)
        MyBase.OnLoad(e)
    End Sub

End Class
End Namespace
