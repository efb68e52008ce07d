' Turns the check marks in the wizard's share tree and user tree into a share selection and grid
' rows. CollectSelectedShares and CollectSelectedUsers scan the root nodes and hand each root to
' SearchSharesSubNodes or SearchSharesSubNodesUsers, which recurse to every depth. A node counts
' only when its ImageKey is "checked1". A tag starting with the "*$^&@" marker marks a share or an
' account, while "ShareList" and "UserList" tags load a saved profile instead. Share nodes fill
' _selectedShares when blnCollect is set, and fill grdFolders through AddSharedFolderRow; account
' nodes reach grdSelectedAccounts through AddUserIfAbsent. Most nodes are examined twice, so both
' paths rely on their duplicate checks.
Imports System.ServiceProcess
Imports Microsoft.VisualBasic.PowerPacks
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteAnalyser
Imports NTFSSecurityManagementSuiteCollector
Imports NTFSSecurityManagementSuiteDomainScanner
Imports System.IO

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizardForPermission
    Inherits Form

    ''' <summary>
    ''' Walks the top-level nodes of the share tree. blnCollect fills _selectedShares; when not
    ''' cancelled, checked share nodes also get a row in grdFolders. Nodes tagged "server" or "scanserver"
    ''' are never collected at this level.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim sShareName As String = String.Empty
        Dim sNodeTag As String = String.Empty
        Dim folderShare As SharedFolderInfo
        Dim includeSubFolders As Boolean = False
        Dim subFolderLevel As Integer = 0
        Try

            ' Only the root level is scanned here. Each root, checked or not, is still handed to
            ' SearchSharesSubNodes at the end, so checked nodes below an unchecked root are found
            ' as well.
            For Each TreeNodes As TreeNode In trvShareFolder.Nodes
              Try
                If TreeNodes IsNot Nothing And TreeNodes.ImageKey = "checked1" And Not (TreeNodes.Tag = "server" Or TreeNodes.Tag = "scanserver") Then

                    sNodeTag = TreeNodes.Tag
                    If blnCollect AndAlso (Not String.IsNullOrEmpty(sNodeTag)) Then
                        ' At the root a share is recognised by the exact tag "#SHARE#". The deeper
                        ' levels look for the "*$^&@" prefix instead.
                        If sNodeTag = "#SHARE#" Then
                            ' The stored object carries just the node text as SharedFolderName.
                            folderShare = New SharedFolderInfo
                            folderShare.SharedFolderName = TreeNodes.Text
                            includeSubFolders = folderShare.IncludeSubFolders
                            subFolderLevel = folderShare.SubFolderLevel
                            ' The key is the lowercased node text, so "\\FS01\Data" and
                            ' "\\fs01\data" give one entry. The Contains test keeps Collection.Add
                            ' from throwing on a key stored by an earlier visit.
                            If (_selectedShares.Contains(LCase(TreeNodes.Text)) = False) Then
                                _selectedShares.Add(folderShare, LCase(TreeNodes.Text))
                            End If
                            folderShare = Nothing
                        End If
                    End If
                End If
                ' This test runs whether or not blnCollect is set, so rows can be added without
                ' touching _selectedShares. Only blnIsCanelled suppresses it.
                If (TreeNodes.ImageKey = "checked1") And Not (TreeNodes.Tag = "server" Or TreeNodes.Tag = "scanserver") Then
                    sNodeTag = TreeNodes.Tag
                    If Not blnIsCanelled AndAlso (Not String.IsNullOrEmpty(sNodeTag) AndAlso sNodeTag.StartsWith("*$^&@")) Then
                        Dim sSharePath As String = "" & sNodeTag.Replace("*$^&@", "").Trim
                        ' When the grandparent is tagged "WKC", "DC" or "SERVER", the row path is
                        ' the text of the node above it; otherwise it is the grandparent's own
                        ' text. For example, a share whose grandparent is tagged "DC" and sits
                        ' under a node "DomainA" gets the path "DomainA".
                        If (TreeNodes.Parent.Parent.Tag = "WKC") Or (TreeNodes.Parent.Parent.Tag = "DC") Or (TreeNodes.Parent.Parent.Tag = "SERVER") Then
                            AddSharedFolderRow(grdFolders, TreeNodes.Text, TreeNodes.Parent.Parent.Parent.Text)
                        Else
                            AddSharedFolderRow(grdFolders, TreeNodes.Text, TreeNodes.Parent.Parent.Text)
                        End If

                    End If
                End If
                ' This call is made even when the node failed the tests above. The callee applies
                ' its own tests and catches its own exceptions, so a fault deep in the subtree
                ' never reaches this node's Catch.
                Call SearchSharesSubNodes(TreeNodes, blnIsCanelled, blnCollect)
              Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "CollectSelectedShares")
              End Try
            Next
        Catch ex As Exception
            ' An exception in one node skips only that node. It is only logged, so the caller
            ' sees no failure.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Handles PresentNode itself, then each direct child, then recurses into each child. A child
    ''' is therefore examined once in its parent's loop and again as PresentNode, and the Contains
    ''' and ListItemPresentBR checks keep that from adding twice. Because the Try wraps the whole
    ''' loop, an exception on one child ends the walk of its later siblings and their subtrees.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim sNodeTag As String = String.Empty
        Dim sShareName As String = String.Empty
        Dim folderShare As SharedFolderInfo
        Dim includeSubFolders As Boolean = False
        Dim subFolderLevel As Integer = 0
        ' This list is filled only for a "ShareList" node and is then handed to _shareDomains, so
        ' each call starts from a fresh empty list.
        Dim savedSharePaths As New List(Of ShareDomainWrapper)
        Try
            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                sNodeTag = PresentNode.Tag
                If blnCollect AndAlso (Not String.IsNullOrEmpty(sNodeTag)) Then
                    ' Below the root a share is any node whose tag starts with the marker.
                    If sNodeTag.StartsWith("*$^&@") Then
                        folderShare = New SharedFolderInfo
                        folderShare.SharedFolderName = PresentNode.Text
                        includeSubFolders = folderShare.IncludeSubFolders
                        subFolderLevel = folderShare.SubFolderLevel
                        If (_selectedShares.Contains(LCase(PresentNode.Text)) = False) Then
                            _selectedShares.Add(folderShare, LCase(PresentNode.Text))
                        End If
                        folderShare = Nothing
                    End If
                End If
            End If
            ' For an unchecked node sNodeTag stays String.Empty, which makes both branches below
            ' false. An unchecked node therefore adds no row and loads no profile.
            If (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                sNodeTag = PresentNode.Tag
            End If
            If Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(sNodeTag) AndAlso sNodeTag.StartsWith("*$^&@")) Then
                If (PresentNode.Parent.Parent.Tag = "WKC") Or (PresentNode.Parent.Parent.Tag = "DC") Or (PresentNode.Parent.Parent.Tag = "SERVER") Then
                    AddSharedFolderRow(grdFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                Else
                    AddSharedFolderRow(grdFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If
            ElseIf Not blnIsCancelled AndAlso String.IsNullOrEmpty(sNodeTag) = False AndAlso PresentNode.Tag = "ShareList" Then
                NtfsSecurityReports.ReportHelpers.GetSavedShareFolders(PresentNode.Text, savedSharePaths)
                _shareDomains = savedSharePaths
                AddSharesFromProfile(grdFolders, savedSharePaths)
            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each TreeNodes As TreeNode In PresentNode.Nodes
                    If TreeNodes IsNot Nothing Then
                        sNodeTag = String.Empty
                        sNodeTag = TreeNodes.Tag
                        ' A child is collected only when it is checked and tagged. A checked
                        ' "scanserver" child is collected here, which is the only place it
                        ' happens, because as PresentNode it fails the tests above.
                        If blnCollect AndAlso TreeNodes.ImageKey = "checked1" AndAlso (Not String.IsNullOrEmpty(sNodeTag)) Then
                            If sNodeTag.StartsWith("*$^&@") Then
                                folderShare = New SharedFolderInfo
                                folderShare.SharedFolderName = TreeNodes.Text
                                includeSubFolders = folderShare.IncludeSubFolders
                                subFolderLevel = folderShare.SubFolderLevel
                                If (_selectedShares.Contains(LCase(TreeNodes.Text)) = False) Then
                                    _selectedShares.Add(folderShare, LCase(TreeNodes.Text))
                                End If
                                folderShare = Nothing

                            ElseIf blnCollect AndAlso (Not String.IsNullOrEmpty(sNodeTag)) AndAlso TreeNodes.Tag = "scanserver" Then
                                folderShare = New SharedFolderInfo
                                folderShare.SharedFolderName = TreeNodes.Text
                                includeSubFolders = folderShare.IncludeSubFolders
                                subFolderLevel = folderShare.SubFolderLevel
                                If (_selectedShares.Contains(LCase(TreeNodes.Text)) = False) Then
                                    _selectedShares.Add(folderShare, LCase(TreeNodes.Text))
                                End If
                                folderShare = Nothing
                            End If
                        End If

                        ' This is cleared so a child that fails the checked test below starts
                        ' without the tag read above.
                        sNodeTag = String.Empty
                        If (TreeNodes.ImageKey = "checked1") And Not (TreeNodes.Tag = "server" Or TreeNodes.Tag = "scanserver") Then
                            sNodeTag = TreeNodes.Tag
                            If Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(sNodeTag) AndAlso sNodeTag.StartsWith("*$^&@")) Then
                                If (TreeNodes.Parent.Parent.Tag = "WKC") Or (TreeNodes.Parent.Parent.Tag = "DC") Or (TreeNodes.Parent.Parent.Tag = "SERVER") Then
                                    AddSharedFolderRow(grdFolders, TreeNodes.Text, TreeNodes.Parent.Parent.Parent.Text)
                                Else
                                    AddSharedFolderRow(grdFolders, TreeNodes.Text, TreeNodes.Parent.Parent.Text)
                                End If
                            End If
                        ElseIf (TreeNodes.ImageKey = "checked1") And TreeNodes.Tag = "scanserver" Then
                            sNodeTag = TreeNodes.Tag
                            If Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(sNodeTag)) Then
                                AddSharedFolderRow(grdFolders, TreeNodes.Text, TreeNodes.Parent.Text)
                            End If
                        End If
                    End If
                    Call SearchSharesSubNodes(TreeNodes, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Appends one five-column row for a share name unless ListItemPresentBR already finds it. The
    ''' columns are the display name, the include-subfolders flag, "All", and link-styled "Edit..."
    ''' and "Remove" cells, and path is kept in the row Tag. It can be called from either thread.
    ''' </summary>
    Private Sub AddSharedFolderRow(ByRef lstvwUsers As DataGridView, ByRef strName As String, ByVal path As String)
        Dim itemIndex As Integer
        Dim subFolderLevel As Short
        Dim strComputerName As String = String.Empty
        Dim customStyle As String = String.Empty
        Dim blnSharedFolder As Boolean
        Dim folderShare As SharedFolderInfo
        Dim grid As DataGridView
        Dim shareName As String
        Try

            If (Not (lstvwUsers Is Nothing)) Then
                Err.Clear()

                If (NtfsSecurityReports.ReportHelpers.ListItemPresentBR(lstvwUsers, strName) = False) Then
                    Err.Clear()
                    ' The SharedFolderInfo exists here only to read its default IncludeSubFolders,
                    ' which becomes column 1.
                    folderShare = New SharedFolderInfo
                    folderShare.SharedFolderName = strName
                    blnSharedFolder = folderShare.IncludeSubFolders
                    subFolderLevel = folderShare.SubFolderLevel
                    ' When GetComputerNameFromUncPath returns False, the name is treated as a
                    ' whole computer and the display gets the " (All Shares)" suffix, so "FS01"
                    ' shows as "FS01 (All Shares)". When it returns True, the name shows
                    ' unchanged.
                    If mGlob.GetComputerNameFromUncPath(strName, strComputerName) = False Then
                        strComputerName = strName
                        customStyle = " (All Shares)"
                    Else
                        customStyle = String.Empty
                    End If

                    folderShare = Nothing

                    ' Off the UI thread the row is built through Invoke, which waits until the UI
                    ' thread has run the lambda. grid and shareName copy the ByRef parameters
                    ' because a VB lambda cannot use a ByRef parameter.
                    If (lstvwUsers.InvokeRequired) Then

                        grid = lstvwUsers
                        shareName = strName
                        lstvwUsers.Invoke(New MethodInvoker(Sub()

                                                                itemIndex = grid.Rows.Add

                                                                grid.Rows(itemIndex).Cells(0).Value = shareName & customStyle
                                                                grid.Rows(itemIndex).Cells(1).Value = blnSharedFolder
                                                                grid.Rows(itemIndex).Cells(2).Value = "All"
                                                                grid.Rows(itemIndex).Cells(3).Value = "Edit..."
                                                                grid.Rows(itemIndex).Cells(4).Value = "Remove"
                                                                ' Columns 3 and 4 are drawn blue, underlined and in
                                                                ' Tahoma 9 so they read as links. The Invoke branch
                                                                ' and the direct branch set the same values and must
                                                                ' stay in step.
                                                                grid.Rows(itemIndex).Cells(3).Style.ForeColor = Color.Blue
                                                                grid.Rows(itemIndex).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                                grid.Rows(itemIndex).Cells(4).Style.ForeColor = Color.Blue
                                                                grid.Rows(itemIndex).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                                grid.Rows(itemIndex).Tag = path


                                                            End Sub))

                    Else

                        ' This is the same row build, done directly because the caller is already
                        ' on the UI thread.
                        itemIndex = lstvwUsers.Rows.Add

                        lstvwUsers.Rows(itemIndex).Cells(0).Value = strName & customStyle
                        lstvwUsers.Rows(itemIndex).Cells(1).Value = blnSharedFolder
                        lstvwUsers.Rows(itemIndex).Cells(2).Value = "All"
                        lstvwUsers.Rows(itemIndex).Cells(3).Value = "Edit..."
                        lstvwUsers.Rows(itemIndex).Cells(4).Value = "Remove"
                        lstvwUsers.Rows(itemIndex).Cells(3).Style.ForeColor = Color.Blue
                        lstvwUsers.Rows(itemIndex).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                        lstvwUsers.Rows(itemIndex).Cells(4).Style.ForeColor = Color.Blue
                        lstvwUsers.Rows(itemIndex).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)

                        lstvwUsers.Rows(itemIndex).Tag = path

                    End If

                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddCollectedSharedFolderToListview")
        End Try
    End Sub
    ''' <summary>
    ''' Same walk as CollectSelectedShares, but for the user tree. Checked nodes with the marker
    ''' prefix become rows in grdSelectedAccounts; blnCollect is only passed on.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim sNodeTag As String = String.Empty
        Dim sShareName As String = String.Empty
        Dim folderShare As SharedFolderInfo
        Dim includeSubFolders As Boolean = False
        Dim subFolderLevel As Integer = 0
        Try
            For Each TreeNodes As TreeNode In trvShareFolder.Nodes
                If TreeNodes IsNot Nothing And TreeNodes.ImageKey = "checked1" And Not (TreeNodes.Tag = "server" Or TreeNodes.Tag = "scanserver") Then
                    sNodeTag = TreeNodes.Tag
                End If
                If (TreeNodes.ImageKey = "checked1") And Not (TreeNodes.Tag = "server" Or TreeNodes.Tag = "scanserver") Then
                    sNodeTag = TreeNodes.Tag

                    ' Prefixing "" turns a Nothing tag into an empty string before Replace. What
                    ' remains after stripping the marker and spaces is passed on as the account's
                    ' domain name, so the tag "*$^&@ DomainA" gives "DomainA".
                    sShareName = ("" & sNodeTag).Replace("*$^&@", "").Trim
                    If Not blnIsCanelled AndAlso (Not String.IsNullOrEmpty(sNodeTag) AndAlso sNodeTag.StartsWith("*$^&@")) Then
                        AddUserIfAbsent(grdSelectedAccounts, TreeNodes.Text, sShareName, TreeNodes.Parent.Text)

                    End If
                End If
                Call SearchSharesSubNodesUsers(TreeNodes, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "CollectSelectedUsers")
        End Try
    End Sub
    ''' <summary>
    ''' Has the same shape as SearchSharesSubNodes but works on the user tree: the node itself, then
    ''' its children, then recursion into each child, with AddUserIfAbsent's presence check
    ''' absorbing the second visit. blnCollect is passed down but never read.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim sNodeTag As String = String.Empty
        Dim sShareName As String = String.Empty
        Dim folderShare As SharedFolderInfo
        Dim includeSubFolders As Boolean = False
        Dim subFolderLevel As Integer = 0
        Dim savedUserAccounts As New Dictionary(Of String, List(Of String))()
        Try

            ' Only "server" is excluded for the node itself, so a checked "scanserver" node keeps
            ' its tag here. It still adds nothing, since that tag neither starts with the marker
            ' nor equals "UserList".
            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server") Then
                sNodeTag = PresentNode.Tag
            End If
            If (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server") Then
                sNodeTag = PresentNode.Tag

            End If
            ' For an unchecked node sNodeTag is String.Empty, so Replace yields an empty name and
            ' neither branch below runs.
            sShareName = sNodeTag.Replace("*$^&@", "").Trim

            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(sNodeTag) AndAlso sNodeTag.StartsWith("*$^&@") Then
                AddUserIfAbsent(grdFolders, PresentNode.Text, sShareName, PresentNode.Parent.Text)
            ElseIf Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(sNodeTag) AndAlso PresentNode.Tag = "UserList" Then
                NtfsSecurityReports.ReportHelpers.GetSavedUserAccounts(PresentNode.Text, savedUserAccounts)
                AddAccountsFromProfile(grdSelectedAccounts, savedUserAccounts)
            End If


            If PresentNode.Nodes.Count > 0 Then
                For Each TreeNodes As TreeNode In PresentNode.Nodes
                    If TreeNodes IsNot Nothing Then
                        sNodeTag = String.Empty
                        sNodeTag = TreeNodes.Tag

                        sNodeTag = String.Empty
                        ' Children skip both "server" and "scanserver". Each account child uses
                        ' its direct parent's text as its path, one level up, unlike the
                        ' grandparent rule used for shares.
                        If (TreeNodes.ImageKey = "checked1") And Not (TreeNodes.Tag = "server" Or TreeNodes.Tag = "scanserver") Then
                            sNodeTag = TreeNodes.Tag
                            sShareName = sNodeTag.Replace("*$^&@", "").Trim
                            If Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(sNodeTag) AndAlso sNodeTag.StartsWith("*$^&@")) Then
                                AddUserIfAbsent(grdFolders, TreeNodes.Text, sShareName, TreeNodes.Parent.Text)

                            End If

                        End If
                    End If
                    Call SearchSharesSubNodesUsers(TreeNodes, blnIsCancelled, blnCollect)

                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "SearchSharesSubNodesUsers")
        End Try
    End Sub

    ''' <summary>
    ''' This is the ListView counterpart of adding an account. The item key is the lowercased name,
    ''' so a name already present in any letter case is left alone, and path is given to Items.Add
    ''' as the item's image key.
    ''' </summary>
    Private Sub AddUserToListView(ByRef lstvwUsers As ListView, ByRef strUserName As String, path As String)
        Dim itemIndex As Short

        Dim blnWKUserGroup As Boolean
        Dim subFolderLevel As Integer
        Dim lvwItem As ListViewItem

        Try
            If (Not (lstvwUsers Is Nothing)) Then
                Err.Clear()
                ' Items.Item with a string key returns Nothing when no item has that key, which is
                ' the signal to add a new one.
                lvwItem = lstvwUsers.Items.Item(LCase(strUserName))
                If (lvwItem Is Nothing) Then
                    lvwItem = lstvwUsers.Items.Add(LCase(strUserName), strUserName, path)
                    Err.Clear()
                    Dim folderShare As New SharedFolderInfo
                    folderShare.SharedFolderName = strUserName
                    blnWKUserGroup = folderShare.IncludeSubFolders
                    subFolderLevel = folderShare.SubFolderLevel
                    folderShare = Nothing
                    ' A newly added item holds only its own text in SubItems, so the Insert
                    ' branches run. They put the include-subfolders flag at index 1 and the level
                    ' at index 2.
                    If (lvwItem.SubItems.Count > 1) Then
                        lvwItem.SubItems(0).Text = blnWKUserGroup
                    Else
                        lvwItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnWKUserGroup))
                    End If
                    ' A SubFolderLevel of 0 is shown as "All"; any other value is shown as its
                    ' number, so a level of 2 shows "2".
                    If (subFolderLevel = 0) Then
                        If (lvwItem.SubItems.Count > 2) Then
                            lvwItem.SubItems(1).Text = "All"
                        Else
                            lvwItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If (lvwItem.SubItems.Count > 2) Then
                            lvwItem.SubItems(1).Text = subFolderLevel
                        Else
                            lvwItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, subFolderLevel))
                        End If
                    End If
                    ' New items start checked. An item that already exists is not changed or
                    ' rechecked.
                    lvwItem.Checked = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddCollectedUsersToListview")
        End Try
    End Sub
    ''' <summary>
    ''' Both the presence check and the add use grdSelectedAccounts, whatever grid is passed in. Callers passing grdFolders
    ''' still fill grdSelectedAccounts.
    ''' </summary>
    Private Sub AddUserIfAbsent(ByRef lstvwUsers As DataGridView, ByRef strUserName As String, ByRef strDomainName As String, path As String)

        Try
            ' Only strUserName takes part in the presence test. The domain and path are just
            ' carried into the new row, so the same name under another domain adds nothing.
            If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(grdSelectedAccounts, strUserName) = False Then
                Call AddRowToGrid(grdSelectedAccounts, strUserName, strDomainName, path)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddCollectedUsersToListview")
        End Try
    End Sub


End Class
End Namespace
