' Walks the permission wizard's share tree and user tree and copies the selected entries into its
' grids. Share nodes become rows in FolderGrid and account nodes become rows in UserGrid; checked
' profile nodes tagged ShareList or UserList load saved lists into those grids.
' CollectSelectedShares and CollectSelectedUsers handle the root nodes and pass each one to
' SearchSharesSubNodes or SearchSharesSubNodesUsers, which recurse through every descendant. Most
' additions require an ImageKey of "checked1", a Tag that is not a server tag, and a Tag starting
' with the marker prefix. When blnCollect is set, the share walk also fills
' _sharedFoldersCollection, keyed by lower-cased node text; blnIsCancelled suppresses every grid
' addition.
Imports System.ServiceProcess
Imports System.IO.Directory
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form

#Region ""

    ''' <summary>
    ''' Handles only the root nodes of the tree. Every root is then passed to SearchSharesSubNodes
    ''' whether or not it is checked, so checked descendants of unchecked roots are still found. The
    ''' Try surrounds the whole loop, so an exception on one root is logged and the remaining roots
    ''' are skipped.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, blnIsCanelled As Boolean, blnCollect As Boolean)
        Dim strCurrentShareFolder As String = String.Empty
        Dim strCurrenttag As String = String.Empty
        Dim blnIncludeSubfolder As Boolean = False
        Dim Level As Integer = 0
        Try
            Dim objShareFoldInfo As SharedFolderInfo
            For Each otrv As TreeNode In trvShareFolder.Nodes
                ' Root collection needs the exact tag "#SHARE#", while the deeper walk collects
                ' any tag that starts with the marker prefix.
                If otrv IsNot Nothing And otrv.ImageKey = "checked1" And Not (otrv.Tag = "server" Or otrv.Tag = "scanserver") Then
                    strCurrenttag = otrv.Tag
                    If blnCollect AndAlso Not String.IsNullOrEmpty(strCurrenttag) AndAlso strCurrenttag = "#SHARE#" Then
                        objShareFoldInfo = New SharedFolderInfo()
                        objShareFoldInfo.SharedFolderName = otrv.Text
                        blnIncludeSubfolder = objShareFoldInfo.IncludeSubFolders
                        Level = objShareFoldInfo.SubFolderLevel
                        ' Adding an existing key to a Visual Basic Collection throws, so this
                        ' Contains check lets repeated visits pass quietly. Because keys are
                        ' lower-cased, names that differ only in letter case share one entry and
                        ' the first one added is kept.
                        If Not _sharedFoldersCollection.Contains(LCase(otrv.Text)) Then

                            _sharedFoldersCollection.Add(objShareFoldInfo, LCase(otrv.Text))
                        End If
                        objShareFoldInfo = Nothing
                    End If
                End If
                ' Second test on the same node, this time for the grid. It depends on
                ' blnIsCancelled rather than blnCollect, so collecting and displaying are switched
                ' independently.
                If otrv.ImageKey = "checked1" And Not (otrv.Tag = "server" Or otrv.Tag = "scanserver") Then
                    strCurrentShareFolder = otrv.Tag
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strCurrentShareFolder) AndAlso strCurrentShareFolder.StartsWith("*$^&@") Then
                        Dim strDomainName As String = strCurrentShareFolder.Replace("*$^&@", "").Trim()
                        ' The domain for the row comes from the node's ancestry. When the
                        ' grandparent is tagged WKC, DC or SERVER, the great-grandparent's text is
                        ' used; otherwise the grandparent's text is used. Example: share S under
                        ' P, under G tagged "SERVER", under D gives a row tagged with D's text; if
                        ' G had any other tag, the row would carry G's text.
                        If otrv.Parent.Parent.Tag = "WKC" Or otrv.Parent.Parent.Tag = "DC" Or otrv.Parent.Parent.Tag = "SERVER" Then
                            AddSharedFolderRow(FolderGrid, otrv.Text, otrv.Parent.Parent.Parent.Text)
                        Else
                            AddSharedFolderRow(FolderGrid, otrv.Text, otrv.Parent.Parent.Text)
                        End If
                    End If
                End If

                SearchSharesSubNodes(otrv, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            ' Inside a Catch, Visual Basic fills Err.Number and Err.Description from the caught
            ' exception, so the log entry describes ex.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "CollectSelectedShares")
        End Try
    End Sub
    ''' <summary>
    ''' Recursive worker for one node and its subtree. First the node itself is tested for
    ''' collection, for a grid row, or for a saved-profile load. Then each child is examined in the
    ''' loop and is also passed back into this method as PresentNode, so every descendant is looked
    ''' at twice. The Contains check and the ListItemPresentBR test in AddSharedFolderRow stand
    ''' between that second look and a duplicate entry.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, blnIsCancelled As Boolean, blnCollect As Boolean)
        Dim blnIncludeSubfolder As Boolean = False
        Dim Level As Integer = 0
        Dim objShareFoldInfo As SharedFolderInfo
        Dim strCurrentShare As String = String.Empty
        Dim strCurrenttag As String = String.Empty
        Dim lstDomainWrapper As New List(Of ShareDomainWrapper)

        Try
            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strCurrenttag = PresentNode.Tag
                ' PresentNode is collected only when it is checked, is not a server node, and its
                ' tag carries the marker prefix.
                If blnCollect AndAlso Not String.IsNullOrEmpty(strCurrenttag) AndAlso strCurrenttag.StartsWith("*$^&@") Then
                    objShareFoldInfo = New SharedFolderInfo()
                    objShareFoldInfo.SharedFolderName = PresentNode.Text
                    blnIncludeSubfolder = objShareFoldInfo.IncludeSubFolders
                    Level = objShareFoldInfo.SubFolderLevel
                    If Not _sharedFoldersCollection.Contains(LCase(PresentNode.Text)) Then
                        _sharedFoldersCollection.Add(objShareFoldInfo, LCase(PresentNode.Text))
                    End If
                    objShareFoldInfo = Nothing
                End If
            End If
            ' strCurrentShare stays empty for an unchecked or server node, which disables both
            ' branches below.
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strCurrentShare = PresentNode.Tag
            End If

            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strCurrentShare) AndAlso strCurrentShare.StartsWith("*$^&@") Then

                If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Or PresentNode.Parent.Parent.Tag = "SERVER" Then
                    AddSharedFolderRow(FolderGrid, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                Else
                    AddSharedFolderRow(FolderGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If

            ElseIf Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strCurrentShare) AndAlso PresentNode.Tag = "ShareList" Then

                ' A checked node tagged ShareList is a saved profile named by its text. Its shares
                ' are loaded into a fresh list, stored in _profileShares and added to FolderGrid.
                ' Each such profile replaces the previous one, so the last one visited is the one
                ' kept.
                NtfsSecurityReports.ReportHelpers.GetSavedShareFolders(PresentNode.Text, lstDomainWrapper)
                _profileShares = lstDomainWrapper
                AddSharesFromProfile(FolderGrid, lstDomainWrapper)
            End If

            If PresentNode.Nodes.Count > 0 Then
                Dim Node As TreeNode
                For Each Node In PresentNode.Nodes
                    If Node IsNot Nothing Then
                        strCurrenttag = String.Empty
                        strCurrenttag = Node.Tag
                        ' Unlike the tests on PresentNode, this collection test ignores the
                        ' child's check image and server tags; only blnCollect and the marker
                        ' prefix decide.
                        If blnCollect AndAlso Not String.IsNullOrEmpty(strCurrenttag) AndAlso strCurrenttag.StartsWith("*$^&@") Then
                            objShareFoldInfo = New SharedFolderInfo()
                            objShareFoldInfo.SharedFolderName = Node.Text
                            blnIncludeSubfolder = objShareFoldInfo.IncludeSubFolders
                            Level = objShareFoldInfo.SubFolderLevel
                            If Not _sharedFoldersCollection.Contains(LCase(Node.Text)) Then
                                _sharedFoldersCollection.Add(objShareFoldInfo, LCase(Node.Text))
                            End If
                            objShareFoldInfo = Nothing
                        End If
                        ' Reset for each child so an earlier child's tag cannot carry over into
                        ' this child's test.
                        strCurrentShare = String.Empty
                        If Node.ImageKey = "checked1" And Not (Node.Tag = "server" Or Node.Tag = "scanserver") Then
                            strCurrentShare = Node.Tag
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strCurrentShare) AndAlso strCurrentShare.StartsWith("*$^&@") Then

                                ' Same ancestry rule for the domain as in CollectSelectedShares.
                                If Node.Parent.Parent.Tag = "WKC" Or Node.Parent.Parent.Tag = "DC" Or Node.Parent.Parent.Tag = "SERVER" Then
                                    AddSharedFolderRow(FolderGrid, Node.Text, Node.Parent.Parent.Parent.Text)
                                Else
                                    AddSharedFolderRow(FolderGrid, Node.Text, Node.Parent.Parent.Text)
                                End If

                            End If
                        ElseIf Node.ImageKey = "checked1" And Node.Tag = "scanserver" Then
                            ' A checked scanserver child takes its parent's text as the domain and
                            ' needs no marker prefix. This is the only path that gives a
                            ' scanserver node a row, since the PresentNode tests and the root
                            ' tests exclude that tag.
                            strCurrentShare = Node.Tag
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strCurrentShare) Then

                                AddSharedFolderRow(FolderGrid, Node.Text, Node.Parent.Text)
                            End If
                        End If
                    End If
                    ' Recursion happens for every child, checked or not, so selections deep under
                    ' unchecked folders are still reached.
                    SearchSharesSubNodes(Node, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "SearchSharesSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Adds one row to the share grid unless ListItemPresentBR reports Key as present. Column 0
    ''' holds the share name plus an optional suffix and column 1 the include-subfolders flag read
    ''' from a new SharedFolderInfo. Column 2 holds the fixed text "All", columns 3 and 4 hold
    ''' link-styled Edit... and Remove cells, and the row Tag holds the domain name.
    ''' </summary>
    Private Sub AddSharedFolderRow(ByRef lsv As DataGridView, ByRef Key As String, ByVal Domainname As String)
        Try
            Dim objShareFoldInfo As SharedFolderInfo
            Dim Level As Short
            Dim arrColValue As String()
            Dim strGroupDisplayname As String = String.Empty
            Dim lsvTarget As DataGridView
            Dim strShareName As String
            If Not lsv Is Nothing Then
                Err.Clear()
                Dim intpos As Integer
                If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(lsv, Key) Then
                    ' arrColValue is never assigned before this test, so this block runs whenever
                    ' the key is absent.
                    If arrColValue Is Nothing Then
                        Err.Clear()
                        objShareFoldInfo = New SharedFolderInfo()
                        objShareFoldInfo.SharedFolderName = Key
                        Dim IncludeSubFolder As Boolean = objShareFoldInfo.IncludeSubFolders
                        Level = objShareFoldInfo.SubFolderLevel
                        Dim strUnc As String = String.Empty
                        ' When GetComputerNameFromUncPath returns False, the key is shown with a "
                        ' (All Shares)" suffix, so a key "X" appears as "X (All Shares)". When it
                        ' returns True, the key is shown unchanged.
                        If mGlob.GetComputerNameFromUncPath(Key, strUnc) = False Then
                            strUnc = Key
                            strGroupDisplayname = " (All Shares)"

                        Else

                            strGroupDisplayname = ""
                        End If
                        objShareFoldInfo = Nothing
                        ' Grid rows must be created on the control's owning thread, so calls from
                        ' another thread are marshalled through Invoke, which waits for the work
                        ' to finish. The ByRef parameters lsv and Key are first copied into
                        ' lsvTarget and strShareName because Visual Basic does not allow ByRef
                        ' parameters inside a lambda. Domainname is ByVal and can be used
                        ' directly.
                        If lsv.InvokeRequired Then
                            lsvTarget = lsv
                            strShareName = Key
                            lsv.Invoke(New MethodInvoker(Sub()
                                                             intpos = lsvTarget.Rows.Add()
                                                             lsvTarget.Rows(intpos).Cells(0).Value = strShareName & strGroupDisplayname
                                                             lsvTarget.Rows(intpos).Cells(1).Value = IncludeSubFolder
                                                             lsvTarget.Rows(intpos).Cells(2).Value = "All"
                                                             lsvTarget.Rows(intpos).Cells(3).Value = "Edit..."
                                                             lsvTarget.Rows(intpos).Cells(4).Value = "Remove"
                                                             lsvTarget.Rows(intpos).Cells(3).Style.ForeColor = Color.Blue
                                                             lsvTarget.Rows(intpos).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                             lsvTarget.Rows(intpos).Cells(4).Style.ForeColor = Color.Blue
                                                             lsvTarget.Rows(intpos).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                             lsvTarget.Rows(intpos).Tag = Domainname
                                                         End Sub))
                        Else
                            ' Same row layout as the marshalled branch, run directly on the owning
                            ' thread.
                            intpos = lsv.Rows.Add()
                            lsv.Rows(intpos).Cells(0).Value = Key & strGroupDisplayname
                            lsv.Rows(intpos).Cells(1).Value = IncludeSubFolder
                            lsv.Rows(intpos).Cells(2).Value = "All"
                            lsv.Rows(intpos).Cells(3).Value = "Edit..."
                            lsv.Rows(intpos).Cells(4).Value = "Remove"
                            lsv.Rows(intpos).Cells(3).Style.ForeColor = Color.Blue
                            lsv.Rows(intpos).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            lsv.Rows(intpos).Cells(4).Style.ForeColor = Color.Blue
                            lsv.Rows(intpos).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            lsv.Rows(intpos).Tag = Domainname
                        End If


                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddCollectedSharedFolderToListview")
        End Try
    End Sub
    ''' <summary>
    ''' User counterpart of CollectSelectedShares for the root nodes. A user row takes the node's
    ''' parent text as its domain, and every root is passed to SearchSharesSubNodesUsers whatever
    ''' its state. As above, one exception ends the loop.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView, blnIsCanelled As Boolean, blnCollect As Boolean)
        Dim strCurrentShare As String = String.Empty
        Dim strCurrenttag As String = String.Empty
        Dim blnIncludeSubfolder As Boolean = False
        Dim Level As Integer = 0
        Try
            Dim actualuser As String
            For Each otrv As TreeNode In trvShareFolder.Nodes

                If otrv IsNot Nothing And otrv.ImageKey = "checked1" And Not (otrv.Tag = "server" Or otrv.Tag = "scanserver") Then
                    strCurrenttag = otrv.Tag
                End If
                If otrv.ImageKey = "checked1" And Not (otrv.Tag = "server" Or otrv.Tag = "scanserver") Then
                    strCurrentShare = otrv.Tag
                    ' If turns a Nothing tag into an empty string before Replace. The marker
                    ' prefix is removed and the rest trimmed, so a tag "*$^&@ user1 " yields
                    ' "user1" as the account name.
                    actualuser = If(strCurrentShare, String.Empty).Replace("*$^&@", "").Trim()
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strCurrentShare) AndAlso strCurrentShare.StartsWith("*$^&@") Then
                        AddUserToGrid(FolderGrid, otrv.Text, actualuser, otrv.Parent.Text)
                    End If
                End If
                SearchSharesSubNodesUsers(otrv, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive worker for the user tree. As in the share walk, each child is examined in the loop
    ''' and then again as PresentNode. The ListItemPresentBR test in AddUserToGrid decides whether
    ''' that second look adds another row.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, blnIsCancelled As Boolean, blnCollect As Boolean)
        Dim strCurrentShare As String = String.Empty
        Dim strCurrenttag As String = String.Empty
        Dim blnIncludeSubfolder As Boolean = False
        Dim Level As Integer = 0
        Dim lstDomainWrapper As New Dictionary(Of String, List(Of String))
        Dim actualuser As String

        Try
            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server") Then
                strCurrenttag = PresentNode.Tag
            End If
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server") Then
                strCurrentShare = PresentNode.Tag
            End If

            ' Same prefix removal as in CollectSelectedUsers; the result is only used when the tag
            ' carried the prefix.
            actualuser = strCurrentShare.Replace("*$^&@", "").Trim()
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strCurrentShare) AndAlso strCurrentShare.StartsWith("*$^&@") Then
                AddUserToGrid(FolderGrid, PresentNode.Text, actualuser, PresentNode.Parent.Text)
            ElseIf Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strCurrentShare) AndAlso PresentNode.Tag = "UserList" Then

                ' A checked node tagged UserList is a saved profile named by its text. Its
                ' accounts are read into a dictionary of string lists and added to UserGrid.
                NtfsSecurityReports.ReportHelpers.GetSavedUserAccounts(PresentNode.Text, lstDomainWrapper)
                AddAccountsFromProfile(UserGrid, lstDomainWrapper)
            End If

            If PresentNode.Nodes.Count > 0 Then
                Dim Node As TreeNode
                For Each Node In PresentNode.Nodes
                    If Node IsNot Nothing Then
                        strCurrenttag = String.Empty
                        strCurrenttag = Node.Tag
                        strCurrentShare = String.Empty

                        If Node.ImageKey = "checked1" And Not (Node.Tag = "server" Or Node.Tag = "scanserver") Then
                            strCurrentShare = Node.Tag
                            actualuser = strCurrentShare.Replace("*$^&@", "").Trim()
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strCurrentShare) AndAlso strCurrentShare.StartsWith("*$^&@") Then
                                ' The domain is the child's parent, which is PresentNode itself.
                                AddUserToGrid(FolderGrid, Node.Text, actualuser, Node.Parent.Text)
                            End If
                        End If

                    End If
                    ' Every child is recursed into, checked or not, so selected accounts under
                    ' unchecked groups are still reached.
                    SearchSharesSubNodesUsers(Node, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "SearchSharesSubNodesUsers")
        End Try
    End Sub
    ''' <summary>
    ''' Adds a share to a ListView keyed by the lower-cased name. The string indexer returns Nothing
    ''' when no item has that key, so an existing entry in any letter case is left untouched. The
    ''' three-string Add overload takes a key, a text and an image key, so Domainname becomes the
    ''' new item's image key.
    ''' </summary>
    Private Sub AddShareToListView(ByRef lsv As ListView, ByRef Key As String, ByVal Domainname As String)
        Try
            If Not lsv Is Nothing Then
                Err.Clear()
                Dim ListItem As ListViewItem = lsv.Items(LCase(Key))
                If ListItem Is Nothing Then
                    ListItem = lsv.Items.Add(LCase(Key), Key, Domainname)
                    Err.Clear()
                    Dim objShareFoldInfo As New SharedFolderInfo()
                    objShareFoldInfo.SharedFolderName = Key
                    Dim IncludeSubFolder As Boolean = objShareFoldInfo.IncludeSubFolders
                    Dim Level As Short = objShareFoldInfo.SubFolderLevel
                    objShareFoldInfo = Nothing
                    ' A freshly added item has one sub-item, its own text, so the Insert branches
                    ' run. They put the include-subfolders flag at index 1 and the level at index
                    ' 2; level 0 is shown as "All" and, for example, level 3 as "3".
                    If ListItem.SubItems.Count > 1 Then
                        ListItem.SubItems(0).Text = IncludeSubFolder
                    Else
                        ListItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, IncludeSubFolder))
                    End If
                    If Level = 0 Then
                        If ListItem.SubItems.Count > 2 Then
                            ListItem.SubItems(1).Text = "All"
                        Else
                            ListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If ListItem.SubItems.Count > 2 Then
                            ListItem.SubItems(1).Text = Level
                        Else
                            ListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, Level))
                        End If
                    End If
                    ' New items are added already checked.
                    ListItem.Checked = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddCollectedUsersToListview")
        End Try
    End Sub
    ''' <summary>
    ''' Tests and fills UserGrid, skipping Key when ListItemPresentBR reports it. The account row
    ''' itself is built by AddAccountRow from the node text, the account name and the domain.
    ''' </summary>
    Private Sub AddUserToGrid(ByRef lsv As DataGridView, ByRef Key As String, ByRef actualuser As String, ByVal Domainname As String)
        Try
            If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(UserGrid, Key) Then

                AddAccountRow(UserGrid, Key, actualuser, Domainname)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddCollectedUsersToListview")
        End Try
    End Sub


#End Region

End Class

End Namespace
