' Walks the wizard's share-folder TreeView and turns checked share nodes into two results:
' SharedFolderInfo entries in _accountCollection, keyed by the lower-cased node text, and rows in
' SourceGrid. CollectSelectedShares and CollectSelectedShares_t loop over the root nodes and pass
' each one to SearchSharesSubNodes, which recurses down the tree. blnCollect controls whether
' entries are collected, and a false blnIsCancelled is needed for rows to reach the grid. Grid
' rows go through AddSharedFolderToGrid, which skips folders already listed and limits the count
' in the evaluation edition, or through AddSharesFromProfile for saved share lists.
' AddSharedFolderToListView and AddCollectedSharedFolder fill a ListView and TargetGrid with the
' same duplicate check.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Friend Class RevokePermissionWizard
    Inherits Form

#Region "Methods"

    ''' <summary>
    ''' Root-level pass over trvShareFolder. A node counts as selected when its image key is
    ''' "checked1" and its tag is neither "server" nor "scanserver". At this level a node is
    ''' collected only when its tag is exactly "#SHARE#", while deeper nodes are collected by tag
    ''' prefix in SearchSharesSubNodes. An exception in this loop body is logged and stops the
    ''' remaining roots, but SearchSharesSubNodes catches its own exceptions.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        'Collect Selected Shared folder from the TreeView
        Dim strShareTag As String = String.Empty
        Dim strTagValue As String = String.Empty
        Dim blnIncludeSubFolder As Boolean = False
        Dim lngSubfolderLevel As Integer = 0
        Dim varSharedFolder As SharedFolderInfo
        Try
            For Each nodItem As TreeNode In trvShareFolder.Nodes
                If nodItem IsNot Nothing And nodItem.ImageKey = "checked1" And (Not (nodItem.Tag = "server" Or nodItem.Tag = "scanserver")) Then
                    strShareTag = nodItem.Tag
                    If blnCollect And Not String.IsNullOrEmpty(strShareTag) Then
                        If strShareTag = "#SHARE#" Then
                            varSharedFolder = New SharedFolderInfo()
                            varSharedFolder.SharedFolderName = nodItem.Text
                            blnIncludeSubFolder = varSharedFolder.IncludeSubFolders
                            lngSubfolderLevel = varSharedFolder.SubFolderLevel
                            ' The key is the lower-cased node text, so two nodes whose text
                            ' differs only by case map to one entry, and the second one is
                            ' skipped.
                            If Not (_accountCollection.Contains(LCase(nodItem.Text))) Then
                                _accountCollection.Add(varSharedFolder, LCase(nodItem.Text))
                            End If
                            varSharedFolder = Nothing
                        End If
                    End If
                End If
                If nodItem.ImageKey = "checked1" And (Not (nodItem.Tag = "server" Or nodItem.Tag = "scanserver")) Then
                    strTagValue = nodItem.Tag
                    If Not blnIsCanelled And Not String.IsNullOrEmpty(strTagValue) Then
                        If strTagValue.StartsWith("*$^&@") Then
                            ' The domain passed to the grid depends on the grandparent's tag.
                            ' Under a "WKC", "DC" or "SERVER" grandparent it is the
                            ' great-grandparent's text; otherwise it is the grandparent's own
                            ' text. A node with fewer than two ancestors throws here, and the
                            ' Catch logs it.
                            If (nodItem.Parent.Parent.Tag = "WKC" Or nodItem.Parent.Parent.Tag = "DC" Or nodItem.Parent.Parent.Tag = "SERVER") Then
                                AddSharedFolderToGrid(SourceGrid, nodItem.Text, nodItem.Parent.Parent.Parent.Text)
                            Else
                                AddSharedFolderToGrid(SourceGrid, nodItem.Text, nodItem.Parent.Parent.Text)
                            End If
                        End If
                    End If
                End If
                ' The recursive call handles this root again and then all of its descendants. The
                ' Contains check and ListItemPresentBR keep the repeat from adding an entry or row
                ' twice.
                SearchSharesSubNodes(nodItem, blnIsCanelled, blnCollect)
            Next
            ' Once the walk is done, the first row is selected whenever anything was added, so the
            ' grid has a current row.
            If SourceGrid.Rows.Count > 0 Then
                SourceGrid.Rows(0).Selected = True
            End If
        Catch ex As Exception
            ' Inside the Catch, Err.Number and Err.Description come from the caught exception, so
            ' the log gets its code and message along with the form and method labels.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Handles one node and then its subtree. A checked node whose tag starts with "*$^&amp;@" is
    ''' collected and added to SourceGrid. A checked node tagged "ShareList" is instead expanded
    ''' into the shares saved under its text. Each child is then checked inline and also passed back
    ''' into this method, so descendants at any depth are reached.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        '--------------------------------------------------------------------------
        'MODULE NAME:   SearchSharesSubNodes
        '
        'DESCRIPTION:   This is used for searching Shares' Sub Nodes
        '
        'PARAMETERS :   PresentNode    Present TreeNode
        '------------------------------------------------------------------------
        Dim strShareTag As String = String.Empty
        Dim strTagValue As String = String.Empty
        Dim blnIncludeSubFolder As Boolean = False
        Dim lngSubfolderLevel As Integer = 0
        Dim varSharedFolder As SharedFolderInfo
        ' A fresh list on each call, filled only in the ShareList branch, so _shareDomains is
        ' replaced rather than added to.
        Dim lstSF As List(Of ShareDomainWrapper) = New List(Of ShareDomainWrapper)()
        Try

            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                strShareTag = PresentNode.Tag
                If blnCollect And Not String.IsNullOrEmpty(strShareTag) Then
                    If strShareTag.StartsWith("*$^&@") Then
                        varSharedFolder = New SharedFolderInfo()
                        varSharedFolder.SharedFolderName = PresentNode.Text
                        blnIncludeSubFolder = varSharedFolder.IncludeSubFolders
                        lngSubfolderLevel = varSharedFolder.SubFolderLevel
                        If Not (_accountCollection.Contains(LCase(PresentNode.Text))) Then
                            _accountCollection.Add(varSharedFolder, LCase(PresentNode.Text))
                        End If
                        varSharedFolder = Nothing
                    End If
                End If
            End If
            ' strTagValue stays empty unless the node is checked and is not a server node. Both
            ' branches below need it to be non-empty, so an unchecked node adds nothing to the
            ' grid here.
            If PresentNode.ImageKey = "checked1" And (Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                strTagValue = PresentNode.Tag
            End If
            ' AndAlso short-circuits, so StartsWith runs only on a non-empty tag and only when the
            ' wizard was not cancelled.
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strTagValue) AndAlso strTagValue.StartsWith("*$^&@") Then
                If (PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Or PresentNode.Parent.Parent.Tag = "SERVER") Then
                    AddSharedFolderToGrid(SourceGrid, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                Else
                    AddSharedFolderToGrid(SourceGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If
            ElseIf Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strTagValue) AndAlso PresentNode.Tag = "ShareList" Then
                ReportHelpers.GetSavedShareFolders(PresentNode.Text, lstSF)
                _shareDomains = lstSF
                AddSharesFromProfile(SourceGrid, lstSF)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each nodSharesSubNode As TreeNode In PresentNode.Nodes
                    If nodSharesSubNode IsNot Nothing Then
                        strShareTag = String.Empty
                        strShareTag = nodSharesSubNode.Tag
                        ' For a child, the collection test checks only blnCollect and the tag
                        ' prefix, not the check image. The grid step below does also require
                        ' "checked1".
                        If blnCollect And Not String.IsNullOrEmpty(strShareTag) Then
                            If strShareTag.StartsWith("*$^&@") Then
                                varSharedFolder = New SharedFolderInfo()
                                varSharedFolder.SharedFolderName = nodSharesSubNode.Text
                                blnIncludeSubFolder = varSharedFolder.IncludeSubFolders
                                lngSubfolderLevel = varSharedFolder.SubFolderLevel
                                ' _accountCollection is created here when it is still Nothing.
                                If _accountCollection Is Nothing Then
                                    _accountCollection = New Collection()
                                End If
                                If Not (_accountCollection.Contains(LCase(nodSharesSubNode.Text))) Then
                                    _accountCollection.Add(varSharedFolder, LCase(nodSharesSubNode.Text))
                                End If
                                varSharedFolder = Nothing
                            End If
                        End If
                        ' Cleared for each child, so a tag left over from the previous sibling
                        ' does not carry into an unchecked child.
                        strTagValue = String.Empty
                        If nodSharesSubNode.ImageKey = "checked1" And (Not (nodSharesSubNode.Tag = "server" Or nodSharesSubNode.Tag = "scanserver")) Then
                            strTagValue = nodSharesSubNode.Tag
                            ' A non-empty tag here already passed the check-image and server
                            ' tests, so only the cancel flag and the prefix are left to test.
                            If Not blnIsCancelled And Not String.IsNullOrEmpty(strTagValue) Then
                                If strTagValue.StartsWith("*$^&@") Then
                                    ' Same domain rule as for the root: a "WKC", "DC" or "SERVER"
                                    ' grandparent moves the lookup one level higher.
                                    If (nodSharesSubNode.Parent.Parent.Tag = "WKC" Or nodSharesSubNode.Parent.Parent.Tag = "DC" Or nodSharesSubNode.Parent.Parent.Tag = "SERVER") Then
                                        AddSharedFolderToGrid(SourceGrid, nodSharesSubNode.Text, nodSharesSubNode.Parent.Parent.Parent.Text)
                                    Else
                                        AddSharedFolderToGrid(SourceGrid, nodSharesSubNode.Text, nodSharesSubNode.Parent.Parent.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' The child goes through this same method, which repeats the checks on it and
                    ' then walks its own children. The keyed Contains test and ListItemPresentBR
                    ' absorb the repeated pass.
                    SearchSharesSubNodes(nodSharesSubNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            ' Errors are logged under this method's label. Because the Catch covers the whole
            ' subtree walk, children after the failing one are not reached.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Root-level walk that differs from CollectSelectedShares in three tests. The collection step
    ''' does not exclude "server" or "scanserver" tags, the grid step uses the node's Checked
    ''' property instead of its image key, and only a "WKC" or "DC" grandparent moves the domain
    ''' lookup up a level. Descendants still go through SearchSharesSubNodes, and no grid row is
    ''' selected afterwards.
    ''' </summary>
    Public Sub CollectSelectedShares_t(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        'Collect Selected Shared folder from the TreeView
        Dim strShareTag As String = String.Empty
        Dim strTagValue As String = String.Empty
        Dim blnIncludeSubFolder As Boolean = False
        Dim lngSubfolderLevel As Integer = 0
        Dim varSharedFolder As SharedFolderInfo
        Try
            For Each nodItem As TreeNode In trvShareFolder.Nodes

                If nodItem IsNot Nothing And nodItem.ImageKey = "checked1" Then
                    strShareTag = nodItem.Tag
                    If blnCollect And Not String.IsNullOrEmpty(strShareTag) Then
                        If strShareTag = "#SHARE#" Then
                            varSharedFolder = New SharedFolderInfo()
                            varSharedFolder.SharedFolderName = nodItem.Text
                            blnIncludeSubFolder = varSharedFolder.IncludeSubFolders
                            lngSubfolderLevel = varSharedFolder.SubFolderLevel
                            If Not (_accountCollection.Contains(LCase(nodItem.Text))) Then
                                _accountCollection.Add(varSharedFolder, LCase(nodItem.Text))
                            End If
                            varSharedFolder = Nothing
                        End If
                    End If
                End If
                ' This test reads the TreeNode Checked property, not the "checked1" image key, so
                ' the two can disagree for the same node.
                If nodItem.Checked Then
                    strTagValue = nodItem.Tag
                    If Not blnIsCanelled And Not String.IsNullOrEmpty(strTagValue) Then
                        If strTagValue.StartsWith("*$^&@") Then
                            Dim strShareText As String
                            strShareText = strTagValue.Replace("*$^&@", "")
                            strShareText = strShareText.Trim()
                            If (nodItem.Parent.Parent.Tag = "WKC" Or nodItem.Parent.Parent.Tag = "DC") Then
                                AddSharedFolderToGrid(SourceGrid, nodItem.Text, nodItem.Parent.Parent.Parent.Text)
                            Else
                                AddSharedFolderToGrid(SourceGrid, nodItem.Text, nodItem.Parent.Parent.Text)
                            End If
                        End If
                    End If
                End If
                SearchSharesSubNodes(nodItem, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            ' The same method label as CollectSelectedShares is logged, so log entries from the
            ' two cannot be told apart by that label.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Subtree walk like SearchSharesSubNodes but without the server-tag exclusion and without the
    ''' ShareList branch. Only a "WKC" or "DC" grandparent moves the domain lookup up one level.
    ''' Children are recursed through SearchSharesSubNodes, so the levels below follow that method's
    ''' rules.
    ''' </summary>
    Public Sub SearchSharesSubNodes_t(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        '--------------------------------------------------------------------------
        'MODULE NAME:   SearchSharesSubNodes
        '
        'DESCRIPTION:   This is used for searching Shares' Sub Nodes
        '
        'PARAMETERS :   PresentNode    Present TreeNode
        '------------------------------------------------------------------------
        Dim strShareTag As String = String.Empty
        Dim strTagValue As String = String.Empty
        Dim blnIncludeSubFolder As Boolean = False
        Dim lngSubfolderLevel As Integer = 0
        Dim varSharedFolder As SharedFolderInfo
        Try


            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" Then
                strShareTag = PresentNode.Tag
                If blnCollect And Not String.IsNullOrEmpty(strShareTag) Then
                    If strShareTag.StartsWith("*$^&@") Then
                        varSharedFolder = New SharedFolderInfo()
                        varSharedFolder.SharedFolderName = PresentNode.Text
                        blnIncludeSubFolder = varSharedFolder.IncludeSubFolders
                        lngSubfolderLevel = varSharedFolder.SubFolderLevel
                        If Not (_accountCollection.Contains(LCase(PresentNode.Text))) Then
                            _accountCollection.Add(varSharedFolder, LCase(PresentNode.Text))
                        End If
                        varSharedFolder = Nothing
                    End If
                End If
            End If
            If PresentNode.ImageKey = "checked1" Then
                strTagValue = PresentNode.Tag
            End If
            ' And does not short-circuit, but StartsWith sits in the nested If, so it runs only
            ' after the empty-tag test has passed.
            If Not blnIsCancelled And Not String.IsNullOrEmpty(strTagValue) Then
                If strTagValue.StartsWith("*$^&@") Then

                    If (PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC") Then
                        AddSharedFolderToGrid(SourceGrid, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                    Else
                        AddSharedFolderToGrid(SourceGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)
                    End If

                End If
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each nodSharesSubNode As TreeNode In PresentNode.Nodes
                    If nodSharesSubNode IsNot Nothing Then
                        strShareTag = String.Empty
                        strShareTag = nodSharesSubNode.Tag
                        If blnCollect And Not String.IsNullOrEmpty(strShareTag) Then
                            If strShareTag.StartsWith("*$^&@") Then
                                varSharedFolder = New SharedFolderInfo()
                                varSharedFolder.SharedFolderName = nodSharesSubNode.Text
                                blnIncludeSubFolder = varSharedFolder.IncludeSubFolders
                                lngSubfolderLevel = varSharedFolder.SubFolderLevel
                                If Not (_accountCollection.Contains(LCase(nodSharesSubNode.Text))) Then
                                    _accountCollection.Add(varSharedFolder, LCase(nodSharesSubNode.Text))
                                End If
                                varSharedFolder = Nothing
                            End If
                        End If
                        strTagValue = String.Empty
                        ' Unlike the collection step just above, the grid step needs the child to
                        ' carry the "checked1" image.
                        If nodSharesSubNode.ImageKey = "checked1" Then
                            strTagValue = nodSharesSubNode.Tag
                            If Not blnIsCancelled And Not String.IsNullOrEmpty(strTagValue) Then
                                If strTagValue.StartsWith("*$^&@") Then
                                    If (nodSharesSubNode.Parent.Parent.Tag = "WKC" Or nodSharesSubNode.Parent.Parent.Tag = "DC") Then
                                        AddSharedFolderToGrid(SourceGrid, nodSharesSubNode.Text, nodSharesSubNode.Parent.Parent.Parent.Text)
                                    Else
                                        AddSharedFolderToGrid(SourceGrid, nodSharesSubNode.Text, nodSharesSubNode.Parent.Parent.Text)
                                    End If

                                End If
                            End If
                        End If
                    End If


                    ' The recursion goes to SearchSharesSubNodes, so children of this node are
                    ' judged with that method's server exclusion and ShareList handling.
                    SearchSharesSubNodes(nodSharesSubNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one share row to a DataGridView unless ListItemPresentBR already finds it there.
    ''' AddAccountRow gets the folder name for both of its name arguments and parentDomain as the
    ''' domain. In the evaluation edition a row is added while Rows.Count - 1 is below 5. With 5
    ''' rows the value is 4 and the row is added; with 6 rows it is 5 and the limit branch runs
    ''' instead.
    ''' </summary>
    Private Sub AddSharedFolderToGrid(ByRef objListView As DataGridView, ByRef strSharedFolder As String, ByVal parentDomain As String)
        Dim strItem() As String
        Try

            ' The edition is read from gFennodexEvalType on every call, so it follows any change to
            ' that global.
            If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
                _isEvaluationEdition = True
            Else
                _isEvaluationEdition = False
            End If

            ' A grid passed as Nothing is ignored without an error.
            If Not (objListView Is Nothing) Then
                Err.Clear()
                If Not ReportHelpers.ListItemPresentBR(objListView, strSharedFolder) = True Then
                    If strItem Is Nothing Then
                        If _isEvaluationEdition = True Then
                            Dim intListEntry As Integer = objListView.Rows.Count - 1
                            If intListEntry < 5 Then

                                Err.Clear()
                                Dim varShare As New SharedFolderInfo()

                                varShare.SharedFolderName = strSharedFolder
                                Dim blnincludeSubFolder As Boolean = varShare.IncludeSubFolders
                                Dim intsubFolderLevel As Short = varShare.SubFolderLevel
                                varShare = Nothing
                                AddAccountRow(objListView, strSharedFolder, strSharedFolder, parentDomain)
                            Else
                                ' _folderPathChanged makes the limit message show only once. On
                                ' later over-limit calls neither branch adds a row, so the share
                                ' is dropped without notice.
                                If Not _folderPathChanged Then
                                    _folderPathChanged = True

                                    MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, mVariables.GStr_MsgCap)

                                    Exit Sub
                                End If
                            End If
                        Else
                            ' Outside the evaluation edition the number of rows is not limited.
                            Err.Clear()
                            Dim varShare As New SharedFolderInfo()

                            varShare.SharedFolderName = strSharedFolder
                            Dim blnincludeSubFolder As Boolean = varShare.IncludeSubFolders
                            Dim intsubFolderLevel As Short = varShare.SubFolderLevel
                            varShare = Nothing
                            AddAccountRow(objListView, strSharedFolder, strSharedFolder, parentDomain)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' The two methods below log under this same label.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a share to a ListView keyed by its lower-cased name, so the Items(key) lookup finds an
    ''' existing entry whatever its case and skips it. A new item gets the original text,
    ''' parentDomain as its image key, an include-subfolders column and a level column, and it
    ''' starts checked.
    ''' </summary>
    Private Sub AddSharedFolderToListView(ByRef objListView As ListView, ByRef strSharedFolder As String, ByVal parentDomain As String)
        '------------------------------------------------------------------------------------
        'MODULE NAME:   AddSharedFolderToListView
        '
        'DESCRIPTION:   This method is used to Add Collected Shared Folder to the ListView.
        '
        'PARAMETERS:    objListView->           ListView To Be Inserted The Collected Shared Folder.
        '               strSharedFolder->      Shared Folder to be inserted.
        '               parentDomain->          Image key of the inserted Shared Folder.
        '------------------------------------------------------------------------------------
        Dim blnIncludeSubFolder As Boolean
        Dim lngsubFolderLevel As Short
        Try
            If Not (objListView Is Nothing) Then
                Err.Clear()
                ' Looking up a missing key in Items returns Nothing rather than throwing, which is
                ' what the test below relies on.
                Dim objLstItm As ListViewItem = objListView.Items(LCase(strSharedFolder))
                If objLstItm Is Nothing Then
                    ' Items.Add stores the lower-cased key, the display text as given and
                    ' parentDomain as the image key.
                    objLstItm = objListView.Items.Add(LCase(strSharedFolder), strSharedFolder, parentDomain)
                    Err.Clear()
                    Dim varShare As New SharedFolderInfo()
                    varShare.SharedFolderName = strSharedFolder
                    blnIncludeSubFolder = varShare.IncludeSubFolders
                    lngsubFolderLevel = varShare.SubFolderLevel
                    varShare = Nothing
                    ' A newly added item holds only its own text as subitem 0, so Count is 1 and
                    ' the Insert branch adds the include flag at position 1.
                    If objLstItm.SubItems.Count > 1 Then
                        objLstItm.SubItems(0).Text = blnIncludeSubFolder
                    Else
                        ' The Boolean is turned into its text form, "True" or "False", by implicit
                        ' conversion.
                        objLstItm.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolder))
                    End If
                    ' A level of 0 is shown as "All"; any other level is shown as its number, so 3
                    ' appears as "3".
                    If lngsubFolderLevel = 0 Then
                        If objLstItm.SubItems.Count > 2 Then
                            objLstItm.SubItems(1).Text = "All"
                        Else
                            ' Position 2 follows the text and include-flag subitems, so the level
                            ' becomes the third column.
                            objLstItm.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If objLstItm.SubItems.Count > 2 Then
                            objLstItm.SubItems(1).Text = lngsubFolderLevel
                        Else
                            objLstItm.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, lngsubFolderLevel))
                        End If
                    End If
                    objLstItm.Checked = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' This sub procedure is used to add a shared folder
    ''' to the target data grid view.
    ''' </summary>
    ''' <param name="objListView"></param>
    ''' <param name="strSharedFolder"></param>
    ''' <param name="parentDomain"></param>
    ''' <remarks></remarks>
    Private Sub AddCollectedSharedFolder(ByRef objListView As ListView, ByRef strSharedFolder As String, ByVal parentDomain As String)
        ' The row always goes to TargetGrid with an empty domain string, and only when
        ' ListItemPresentBR does not already find the folder there. After the add, the last row of
        ' TargetGrid is selected.
        Try
            If Not ReportHelpers.ListItemPresentBR(TargetGrid, strSharedFolder) Then
                AddAccountRow(TargetGrid, strSharedFolder, strSharedFolder, "")
                TargetGrid.Rows(TargetGrid.Rows.Count - 1).Selected = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub
#End Region

End Class
End Namespace
