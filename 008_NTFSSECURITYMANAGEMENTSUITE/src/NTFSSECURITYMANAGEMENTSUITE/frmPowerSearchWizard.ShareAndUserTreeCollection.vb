' Walks the share and user selection trees of the power-search wizard and copies the nodes the
' user picked into the form's grids and share collection. A node counts as picked when its
' ImageKey is "checked1", except at the root level of the share walk, where the Checked flag is
' also read. A Tag beginning with "*$^&@" marks a node that carries a share or a user list, and
' the text after that prefix is the payload. The Collect* methods loop over a tree's root nodes
' and hand each one to a recursive SearchSharesSubNodes* walker, which handles the node, then its
' direct children, then recurses into each child. Every method catches all exceptions and only
' logs them, so a failure partway through a tree keeps whatever was added before it.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits Form

    ''' <summary>
    ''' Runs two independent steps on each root node, then passes the root to the recursive walker.
    ''' The first step stores the share in _selectedShares when blnCollect is True. The second adds
    ''' a grid row when blnIsCanelled is False.
    ''' </summary>
    Public Sub CollectSelectedShares_t(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim trvNode As TreeNode
        Dim strTagText As String
        Dim strToolTip As String = String.Empty
        Dim strSharedFolder As String = String.Empty
        Dim sShareFolder As SharedFolderInfo
        Dim strTagText1 As String
        Dim blnShareFolderIncludeSubFolders As Boolean = False
        Dim iShareFolderSubFolderLevel As Integer = 0
        Try
            For Each trvNode In trvShareFolder.Nodes
                ' Only nodes drawn with the "checked1" image are collected, and here the Tag must
                ' equal "#SHARE#" exactly, while SearchSharesSubNodes_t matches the "*$^&@" prefix
                ' instead.
                If Not trvNode Is Nothing And trvNode.ImageKey = "checked1" Then
                    strTagText = trvNode.Tag
                    If blnCollect = True Then
                        If Not String.IsNullOrEmpty(strTagText) Then
                            If strTagText = "#SHARE#" Then
                                sShareFolder = New SharedFolderInfo
                                sShareFolder.SharedFolderName = trvNode.Text
                                blnShareFolderIncludeSubFolders = sShareFolder.IncludeSubFolders
                                iShareFolderSubFolderLevel = sShareFolder.SubFolderLevel
                                ' The key is the lower-cased node text, so names differing only in
                                ' case count as one share, and testing Contains first means a
                                ' share reached twice is stored once.
                                If Not _selectedShares.Contains(LCase(trvNode.Text)) Then
                                    _selectedShares.Add(sShareFolder, LCase(trvNode.Text))
                                End If
                                sShareFolder = Nothing
                            End If
                        End If
                    End If
                End If

                ' This grid step tests the node's Checked property, not its image, so it runs
                ' regardless of the collection step above and also when blnCollect is False.
                If trvNode.Checked Then
                    strToolTip = trvNode.Tag
                    If blnIsCanelled = False Then
                        If Not String.IsNullOrEmpty(strToolTip) Then
                            If strToolTip.StartsWith("*$^&@") Then
                                strTagText1 = strToolTip.Replace("*$^&@", "").Trim()
                                ' The row Tag comes from the grandparent's text, or from the
                                ' great-grandparent's when the grandparent is tagged "WKC" or
                                ' "DC". A node must therefore sit at least two levels deep, or
                                ' three under those tags, for this lookup to succeed.
                                If trvNode.Parent.Parent.Tag = "WKC" Or trvNode.Parent.Parent.Tag = "DC" Then
                                    AddSharedFolderToGrid(GridFolderList, trvNode.Text, trvNode.Parent.Parent.Parent.Text)
                                Else
                                    AddSharedFolderToGrid(GridFolderList, trvNode.Text, trvNode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                End If

                ' Every root is passed on whether or not it was selected, so checked descendants
                ' of unchecked roots are still found.
                SearchSharesSubNodes(trvNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "CollectSelectedShares")
        End Try
    End Sub
    ''' <summary>
    ''' Handles PresentNode itself, then each direct child, then recurses into each child through
    ''' SearchSharesSubNodes, passing both flags down unchanged.
    ''' </summary>
    Public Sub SearchSharesSubNodes_t(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim ChildNode As TreeNode
        Dim strTagText As String
        Dim strToolTip As String = String.Empty
        Dim strSharedFolder As String = String.Empty
        Dim sShareFolder As SharedFolderInfo
        Dim strTagText1 As String
        Dim blnShareFolderIncludeSubFolders As Boolean = False
        Dim iShareFolderSubFolderLevel As Integer = 0
        Try

            ' At this level a share is recognised by the "*$^&@" tag prefix rather than by
            ' "#SHARE#".
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then
                strTagText = PresentNode.Tag
                If blnCollect = True Then
                    If Not String.IsNullOrEmpty(strTagText) Then
                        If strTagText.StartsWith("*$^&@") Then
                            sShareFolder = New SharedFolderInfo
                            sShareFolder.SharedFolderName = PresentNode.Text
                            blnShareFolderIncludeSubFolders = sShareFolder.IncludeSubFolders
                            iShareFolderSubFolderLevel = sShareFolder.SubFolderLevel
                            If Not _selectedShares.Contains(LCase(PresentNode.Text)) Then
                                _selectedShares.Add(sShareFolder, LCase(PresentNode.Text))
                            End If
                            sShareFolder = Nothing
                        End If
                    End If
                End If
            End If

            If PresentNode.ImageKey = "checked1" Then
                strToolTip = PresentNode.Tag
            End If
            ' strToolTip stays empty unless the node carries the "checked1" image, so an
            ' unselected node reaches no grid call.
            If blnIsCancelled = False Then
                If Not String.IsNullOrEmpty(strToolTip) Then
                    If strToolTip.StartsWith("*$^&@") Then
                        If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                            AddSharedFolderToGrid(GridFolderList, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                        Else
                            AddSharedFolderToGrid(GridFolderList, PresentNode.Text, PresentNode.Parent.Parent.Text)
                        End If
                    End If
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each ChildNode In PresentNode.Nodes
                    If Not ChildNode Is Nothing Then
                        strTagText = String.Empty
                        strTagText = ChildNode.Tag
                        If blnCollect = True Then
                            If Not String.IsNullOrEmpty(strTagText) Then
                                If strTagText.StartsWith("*$^&@") Then
                                    sShareFolder = New SharedFolderInfo
                                    sShareFolder.SharedFolderName = ChildNode.Text
                                    blnShareFolderIncludeSubFolders = sShareFolder.IncludeSubFolders
                                    iShareFolderSubFolderLevel = sShareFolder.SubFolderLevel
                                    If Not _selectedShares.Contains(LCase(ChildNode.Text)) Then
                                        _selectedShares.Add(sShareFolder, LCase(ChildNode.Text))
                                    End If
                                    sShareFolder = Nothing
                                End If
                            End If
                        End If
                        ' Resetting strToolTip for each child keeps a previous child's tag from
                        ' carrying over into the grid step.
                        strToolTip = String.Empty
                        If ChildNode.ImageKey = "checked1" Then
                            strToolTip = ChildNode.Tag
                            If blnIsCancelled = False Then
                                If Not String.IsNullOrEmpty(strToolTip) Then
                                    If strToolTip.StartsWith("*$^&@") Then
                                        ' Same ancestor rule as for PresentNode: the grandparent's
                                        ' text, or one level higher under "WKC" or "DC".
                                        If ChildNode.Parent.Parent.Tag = "WKC" Or ChildNode.Parent.Parent.Tag = "DC" Then
                                            AddSharedFolderToGrid(GridFolderList, ChildNode.Text, ChildNode.Parent.Parent.Parent.Text)
                                        Else
                                            AddSharedFolderToGrid(GridFolderList, ChildNode.Text, ChildNode.Parent.Parent.Text)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Each child is recursed into regardless of its own selection, so checked
                    ' nodes below unchecked children are still reached.
                    SearchSharesSubNodes(ChildNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Appends one row for share m to the grid unless ReportHelpers.ListItemPresentBR already finds
    ''' it, and stores o, the ancestor name the tree walkers pass, as the row Tag.
    ''' </summary>
    Private Sub AddSharedFolderToGrid(ByRef e As DataGridView, ByRef m As String, ByVal o As String)
        Try
            If Not e Is Nothing Then
                'Check already user selected and added to the listbox
                Err.Clear()
                ' A match ends the method here, so each share name is listed once in the grid.
                If ReportHelpers.ListItemPresentBR(e, m) Then Exit Sub
                Err.Clear()
                Dim sFolder As New SharedFolderInfo
                Dim blnIncludeSubFolder As Boolean = False
                Dim iSubFolderLevel As Short
                Dim strDisplay As String = String.Empty
                Dim strTemp As String = String.Empty

                Dim iIndex As Integer
                ' A fresh SharedFolderInfo supplies the default include-subfolders flag written
                ' into column 1 of the new row.
                sFolder.SharedFolderName = m
                blnIncludeSubFolder = sFolder.IncludeSubFolders
                iSubFolderLevel = sFolder.SubFolderLevel
                ' When GetComputerNameFromUncPath does not return True for m, the row text becomes
                ' m followed by " (All Shares)", while an entry the helper accepts is shown
                ' unchanged.
                If Not mGlob.GetComputerNameFromUncPath(m, strTemp) Then
                    strTemp = m
                    strDisplay = " (All Shares)"
                Else
                    strDisplay = ""
                End If
                sFolder = Nothing
                ' Rows must be created on the grid's own UI thread. When called from another
                ' thread, the same row-building code runs through Invoke, which waits until the
                ' row exists.
                If e.InvokeRequired Then
                    ' m and e are ByRef parameters, which a Visual Basic lambda cannot use, so
                    ' they are copied into locals the lambda can capture.
                    Dim strPrefix As String = m
                    Dim dgvGrid As DataGridView = e
                    e.Invoke(DirectCast(Sub()
                                            ' Columns are filled as 0 display name, 1
                                            ' include-subfolders flag, 2 level text "All", and 3
                                            ' and 4 the link-styled "Edit..." and "Remove"
                                            ' actions.
                                            iIndex = dgvGrid.Rows.Add()
                                            dgvGrid.Rows(iIndex).Cells(0).Value = strPrefix & strDisplay
                                            dgvGrid.Rows(iIndex).Cells(1).Value = blnIncludeSubFolder
                                            dgvGrid.Rows(iIndex).Cells(2).Value = "All"
                                            dgvGrid.Rows(iIndex).Cells(3).Value = "Edit..."
                                            dgvGrid.Rows(iIndex).Cells(4).Value = "Remove"
                                            dgvGrid.Rows(iIndex).Cells(3).Style.ForeColor = Color.Blue
                                            dgvGrid.Rows(iIndex).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                            dgvGrid.Rows(iIndex).Cells(4).Style.ForeColor = Color.Blue
                                            dgvGrid.Rows(iIndex).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                            dgvGrid.Rows(iIndex).Tag = o
                                        End Sub, MethodInvoker))
                Else
                    iIndex = e.Rows.Add()
                    e.Rows(iIndex).Cells(0).Value = m & strDisplay
                    e.Rows(iIndex).Cells(1).Value = blnIncludeSubFolder
                    e.Rows(iIndex).Cells(2).Value = "All"
                    e.Rows(iIndex).Cells(3).Value = "Edit..."
                    e.Rows(iIndex).Cells(4).Value = "Remove"
                    e.Rows(iIndex).Cells(3).Style.ForeColor = Color.Blue
                    e.Rows(iIndex).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                    e.Rows(iIndex).Cells(4).Style.ForeColor = Color.Blue
                    e.Rows(iIndex).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                    e.Rows(iIndex).Tag = o
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub
    ''' <summary>
    ''' ListView counterpart of AddSharedFolderToGrid: when no item has the lower-cased key yet,
    ''' adds one with text m and image key o, fills the subfolder columns and checks it.
    ''' </summary>
    Private Sub AddSharedFolderToListView(ByRef e As ListView, ByRef m As String, ByVal o As String)
        Try
            If Not e Is Nothing Then
                'Check already user selected and added to the listbox
                Err.Clear()
                ' The string indexer yields Nothing for a missing key, which is what marks m as
                ' new.
                Dim ListItem As ListViewItem = e.Items(LCase(m))

                If ListItem Is Nothing Then
                    ListItem = e.Items.Add(LCase(m), m, o)
                    Err.Clear()
                    Dim sFolder As New SharedFolderInfo
                    Dim blnIncludeSubFolder As Boolean = False
                    Dim iSubFolderLevel As Short
                    sFolder.SharedFolderName = m
                    blnIncludeSubFolder = sFolder.IncludeSubFolders
                    iSubFolderLevel = sFolder.SubFolderLevel
                    sFolder = Nothing

                    ' A newly added item holds only its main sub-item, so the Insert branches run:
                    ' sub-item 1 gets the include flag and sub-item 2 the level.
                    If ListItem.SubItems.Count > 1 Then
                        ListItem.SubItems(0).Text = blnIncludeSubFolder
                    Else
                        ListItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolder))
                    End If

                    ' A level of 0 is shown as "All"; any other value shows its number, so level 2
                    ' shows "2".
                    If iSubFolderLevel = 0 Then
                        If ListItem.SubItems.Count > 2 Then
                            ListItem.SubItems(1).Text = "All"
                        Else
                            ListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If ListItem.SubItems.Count > 2 Then
                            ListItem.SubItems(1).Text = CStr(iSubFolderLevel)
                        Else
                            ListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, CStr(iSubFolderLevel)))
                        End If
                    End If
                    ListItem.Checked = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub
    ''' <summary>
    ''' Adds m to GridSearchResults through AddAccountRow, passing it as both of the first two
    ''' values, unless ListItemPresentBR already finds it there.
    ''' </summary>
    Private Sub AddAndSelectSharedFolder(ByRef e As ListView, ByRef m As String, ByVal o As String)
        Try
            If ReportHelpers.ListItemPresentBR(GridSearchResults, m) = False Then
                AddAccountRow(GridSearchResults, m, m, "")
                ' Selects the grid's last row, the position an appended row takes.
                GridSearchResults.Rows(GridSearchResults.Rows.Count - 1).Selected = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub
    ''' <summary>
    ''' For each root carrying "checked1" and a "*$^&amp;@"-prefixed tag, sends the node text and
    ''' the tag's remainder to AddCollectedUsersToListview with an empty parent name. Each root is
    ''' then passed to SearchSharesSubNodesUsers.
    ''' </summary>
    Public Sub CollectSelectedUsers23(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim trvNode As TreeNode
        Dim strTagText As String
        Dim strToolTip As String = String.Empty
        Dim strSharedFolder As String = String.Empty
        Dim sShareFolder As SharedFolderInfo
        Dim strTagText1 As String
        Dim blnShareFolderIncludeSubFolders As Boolean = False
        Dim iShareFolderSubFolderLevel As Integer = 0
        Try
            For Each trvNode In trvShareFolder.Nodes
                If Not trvNode Is Nothing And trvNode.ImageKey = "checked1" Then
                    strSharedFolder = trvNode.Tag
                End If
                If trvNode.ImageKey = "checked1" Then
                    strToolTip = trvNode.Tag
                    ' The prefix is stripped before the tag is tested, so strTagText1 is only used
                    ' once the prefix check below has passed.
                    strTagText1 = strToolTip.Replace("*$^&@", "").Trim()
                    If blnIsCanelled = False Then
                        If Not String.IsNullOrEmpty(strToolTip) Then
                            If strToolTip.StartsWith("*$^&@") Then

                                AddCollectedUsersToListview(GridFolderList, trvNode.Text, strTagText1, "")
                            End If
                        End If
                    End If
                End If

                SearchSharesSubNodesUsers(trvNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "CollectSelectedUsers")
        End Try
    End Sub
    ''' <summary>
    ''' Same node-then-children walk as SearchSharesSubNodesUsers, but passes the grandparent's text
    ''' as the parent name. It has no "UserList" handling and no server exclusion.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers23(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim ChildNode As TreeNode
        Dim strTagText As String
        Dim strToolTip As String = String.Empty
        Dim strSharedFolder As String = String.Empty
        Dim sShareFolder As SharedFolderInfo
        Dim strTagText1 As String
        Dim blnShareFolderIncludeSubFolders As Boolean = False
        Dim iShareFolderSubFolderLevel As Integer = 0

        Try

            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then
                strSharedFolder = PresentNode.Tag
            End If
            If PresentNode.ImageKey = "checked1" Then
                strToolTip = PresentNode.Tag
            End If
            strTagText1 = strToolTip.Replace("*$^&@", "").Trim()
            If blnIsCancelled = False Then
                If Not String.IsNullOrEmpty(strToolTip) Then
                    If strToolTip.StartsWith("*$^&@") Then
                        AddCollectedUsersToListview(GridFolderList, PresentNode.Text, strTagText1, PresentNode.Parent.Parent.Text)
                    End If
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each ChildNode In PresentNode.Nodes
                    If Not ChildNode Is Nothing Then
                        strSharedFolder = String.Empty
                        strSharedFolder = ChildNode.Tag
                        strToolTip = String.Empty
                        If ChildNode.ImageKey = "checked1" Then
                            strToolTip = ChildNode.Tag
                            Dim strUserList As String = strToolTip.Replace("*$^&@", "").Trim()
                            If blnIsCancelled = False Then
                                If Not String.IsNullOrEmpty(strToolTip) Then
                                    If strToolTip.StartsWith("*$^&@") Then
                                        AddCollectedUsersToListview(GridFolderList, ChildNode.Text, strUserList, ChildNode.Parent.Parent.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    SearchSharesSubNodesUsers(ChildNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Differs from CollectSelectedUsers23 in three ways: it skips roots tagged "server" or
    ''' "scanserver", tolerates a Nothing tag, and passes the node's parent text, which is empty for
    ''' a root.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim trvNode As TreeNode
        Dim strTagText As String
        Dim strToolTip As String = String.Empty
        Dim strSharedFolder As String = String.Empty
        Dim sShareFolder As SharedFolderInfo
        Dim strTagText1 As String
        Dim blnShareFolderIncludeSubFolders As Boolean = False
        Dim iShareFolderSubFolderLevel As Integer = 0
        Try
            For Each trvNode In trvShareFolder.Nodes
                ' Server nodes are excluded even when checked, so only their descendants, reached
                ' through the recursive walk, can contribute users.
                If Not trvNode Is Nothing And trvNode.ImageKey = "checked1" And Not (trvNode.Tag = "server" Or trvNode.Tag = "scanserver") Then
                    strSharedFolder = trvNode.Tag
                End If
                If trvNode.ImageKey = "checked1" And Not (trvNode.Tag = "server" Or trvNode.Tag = "scanserver") Then
                    strToolTip = trvNode.Tag
                    ' If(strToolTip, String.Empty) keeps Replace from running on Nothing when the
                    ' tag is unset.
                    strTagText1 = If(strToolTip, String.Empty).Replace("*$^&@", "").Trim()
                    If blnIsCanelled = False Then
                        If Not String.IsNullOrEmpty(strToolTip) Then
                            If strToolTip.StartsWith("*$^&@") Then
                                ' A root has no parent, so the guard turns the parent name into ""
                                ' instead of failing.
                                AddCollectedUsersToListview(GridFolderList, trvNode.Text, strTagText1, If(trvNode.Parent Is Nothing, "", trvNode.Parent.Text))
                            End If
                        End If
                    End If
                End If

                ' Every root, server or not, is passed on, so checked user nodes below a server
                ' are reached.
                SearchSharesSubNodesUsers(trvNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "CollectSelectedUsers")
        End Try
    End Sub
    ''' <summary>
    ''' Recursive user walk. A "*$^&amp;@" tag on PresentNode adds its user list under the parent's
    ''' text. A checked node tagged "UserList" instead loads the saved accounts named by its text
    ''' and adds them to a grid chosen by ACEOption. Each direct child with a prefixed tag is then
    ''' added under PresentNode's text, and the walk recurses into every child.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim ChildNode As TreeNode
        Dim strTagText As String
        Dim strToolTip As String = String.Empty
        Dim strSharedFolder As String = String.Empty
        Dim sShareFolder As SharedFolderInfo
        Dim strTagText1 As String
        Dim blnShareFolderIncludeSubFolders As Boolean = False
        Dim iShareFolderSubFolderLevel As Integer = 0
        ' dictProfile is created per call, so accounts loaded for one node are not mixed into
        ' another node's.
        Dim dictProfile As New Dictionary(Of String, List(Of String))
        Try

            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strSharedFolder = PresentNode.Tag
            End If
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strToolTip = PresentNode.Tag
            End If
            ' The Nothing guard keeps Replace safe when no tag was taken from the node above.
            strTagText1 = If(strToolTip, String.Empty).Replace("*$^&@", "").Trim()
            If blnIsCancelled = False Then
                If Not String.IsNullOrEmpty(strToolTip) Then
                    If strToolTip.StartsWith("*$^&@") Then
                        AddCollectedUsersToListview(GridFolderList, PresentNode.Text, strTagText1, If(PresentNode.Parent Is Nothing, "", PresentNode.Parent.Text))
                    ElseIf Not blnIsCancelled Then
                        If Not String.IsNullOrEmpty(strToolTip) Then
                            If PresentNode.Tag = "UserList" Then
                                Call ReportHelpers.GetSavedUserAccounts(PresentNode.Text, dictProfile)
                                ' "DACL" sends the loaded accounts to GridAccountList; any other
                                ' ACEOption value sends them to GridSearchResults.
                                If ACEOption = "DACL" Then
                                    AddAccountsFromProfile(GridAccountList, dictProfile)
                                Else
                                    AddAccountsFromProfile(GridSearchResults, dictProfile)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each ChildNode In PresentNode.Nodes
                    If Not ChildNode Is Nothing Then
                        strSharedFolder = String.Empty
                        strSharedFolder = ChildNode.Tag

                        strToolTip = String.Empty
                        ' Children repeat the checked and server tests, and since ChildNode.Parent
                        ' is PresentNode, PresentNode's text becomes the parent name.
                        If ChildNode.ImageKey = "checked1" And Not (ChildNode.Tag = "server" Or ChildNode.Tag = "scanserver") Then
                            strToolTip = ChildNode.Tag
                            Dim strUserList As String = strToolTip.Replace("*$^&@", "").Trim()
                            If blnIsCancelled = False Then
                                If Not String.IsNullOrEmpty(strToolTip) Then
                                    If strToolTip.StartsWith("*$^&@") Then
                                        AddCollectedUsersToListview(GridFolderList, ChildNode.Text, strUserList, ChildNode.Parent.Text)
                                    End If
                                End If
                            End If

                        End If
                    End If
                    ' The recursive call handles ChildNode again as PresentNode, which is also
                    ' where a child tagged "UserList" gets its saved accounts loaded.
                    SearchSharesSubNodesUsers(ChildNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub
End Class
End Namespace
