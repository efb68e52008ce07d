' Walks a share tree view and, for every node whose ImageKey is "checked1", records selected
' shares in SelectedAccountsCollection and adds rows to grdFolders through
' AddCollectedSharedFolderToListView. Each top-level walker handles the root nodes itself and then
' passes each root to a recursive partner, which handles a node, then its children, then recurses
' into each child. The base pair skips nodes tagged "server" or "scanserver", also treats a
' "SERVER" grandparent as a host grouping, and handles "scanserver" children and "ShareList"
' profile nodes, which the "23" pair does not. Duplicate rows and entries are kept out by key and
' presence checks, not by the walk order.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Class ReportWizardForm
    Inherits System.Windows.Forms.Form

#Region "Generate users profile"

    ''' <summary>
    ''' Walks every top-level node and recurses into each one, checked or not. blnCollect True adds
    ''' checked shares to SelectedAccountsCollection, and blnIsCanelled False adds grid rows to grdFolders.
    ''' The two flags work independently.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strNodeTag As String = String.Empty
        Dim strTempHeader As String = String.Empty
        Dim shrFolderinfo As SharedFolderInfo
        Dim bIncludeSubFolders As Boolean = False
        Dim nAccessControlLevel As Integer = 0
        Dim strText As String
        Try
            ' The Try encloses the whole loop, so an exception thrown while handling one root node
            ' also skips every root node after it.
            For Each trnSharenode As TreeNode In trvShareFolder.Nodes
                ' Selection is read from the image key "checked1", not from TreeNode.Checked.
                ' Nodes tagged "server" or "scanserver" are excluded from both blocks below.
                If Not trnSharenode Is Nothing And trnSharenode.ImageKey = "checked1" And Not (trnSharenode.Tag = "server" Or trnSharenode.Tag = "scanserver") Then
                    strNodeTag = trnSharenode.Tag
                    If blnCollect = True Then
                        ' At the root level, collection needs the tag to be exactly "#SHARE#".
                        ' Descendants are collected when their tag starts with the marker prefix,
                        ' and that happens when this same node is passed to SearchSharesSubNodes
                        ' below.
                        If Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag = "#SHARE#" Then
                            shrFolderinfo = New SharedFolderInfo
                            shrFolderinfo.SharedFolderName = trnSharenode.Text
                            bIncludeSubFolders = shrFolderinfo.IncludeSubFolders
                            nAccessControlLevel = shrFolderinfo.SubFolderLevel
                            ' Entries are keyed by the lowercased node text, so "\\FS01\Data" and
                            ' "\\fs01\data" share the key "\\fs01\data" and only the first one is
                            ' added.
                            If Not Me.SelectedAccountsCollection.Contains(LCase(trnSharenode.Text)) Then
                                Me.SelectedAccountsCollection.Add(shrFolderinfo, LCase(trnSharenode.Text))
                            End If
                            shrFolderinfo = Nothing

                        End If
                    End If
                End If

                ' The grid block is separate from the collection block, so blnCollect False still
                ' allows rows to be added and blnIsCanelled True still allows collection.
                If trnSharenode.ImageKey = "checked1" And Not (trnSharenode.Tag = "server" Or trnSharenode.Tag = "scanserver") Then
                    strTempHeader = trnSharenode.Tag
                    If blnIsCanelled = False Then
                        If Not String.IsNullOrEmpty(strTempHeader) Then
                            If strTempHeader.StartsWith("*$^&@") Then
                                strText = strTempHeader.Replace("*$^&@", "").Trim
                                ' Picks the server label that is stored in the row Tag. If the
                                ' grandparent is tagged "WKC", "DC" or "SERVER", the
                                ' great-grandparent's text is used. Otherwise the grandparent's
                                ' text is used. For example, share → folder → "DC" node → "CORP"
                                ' gives "CORP".
                                If trnSharenode.Parent.Parent.Tag = "WKC" Or trnSharenode.Parent.Parent.Tag = "DC" Or trnSharenode.Parent.Parent.Tag = "SERVER" Then
                                    AddCollectedSharedFolderToListView(Me.grdFolders, trnSharenode.Text, trnSharenode.Parent.Parent.Parent.Text)
                                Else
                                    AddCollectedSharedFolderToListView(Me.grdFolders, trnSharenode.Text, trnSharenode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                End If
                ' SearchSharesSubNodes evaluates this same root node again as PresentNode. The key
                ' check in the collection and ListItemPresentBR in the row method stop it from
                ' being added twice.
                Call SearchSharesSubNodes(trnSharenode, blnIsCanelled, blnCollect)
            Next
        Catch oExp As Exception
            ' Inside the Catch block the VB Err object reflects the caught exception, so
            ' Err.Number and Err.Description describe the failure that was logged.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerExport", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Handles PresentNode, then handles each child in the loop, then recurses into each child,
    ''' which handles that child again as PresentNode. Every node below a root is therefore
    ''' evaluated twice per walk, and correct results depend on the duplicate checks.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strNodeTag As String = String.Empty
        Dim strTempHeader As String = String.Empty
        Dim shrFolderinfo As SharedFolderInfo
        Dim bIncludeSubFolders As Boolean = False
        Dim nAccessControlLevel As Integer = 0
        ' A new list is created on each call and is only filled by the "ShareList" branch below.
        Dim lstdomain As New List(Of ShareDomainWrapper)
        Try
            ' Because "scanserver" is excluded here, a "scanserver" node is only collected while
            ' its parent's child loop runs. A root node tagged "scanserver" is never collected by
            ' either walker.
            If Not (PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strNodeTag = PresentNode.Tag
                If blnCollect = True Then
                    If Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") Then
                        shrFolderinfo = New SharedFolderInfo
                        shrFolderinfo.SharedFolderName = PresentNode.Text
                        bIncludeSubFolders = shrFolderinfo.IncludeSubFolders
                        nAccessControlLevel = shrFolderinfo.SubFolderLevel
                        If Not Me.SelectedAccountsCollection.Contains(LCase(PresentNode.Text)) Then
                            Me.SelectedAccountsCollection.Add(shrFolderinfo, LCase(PresentNode.Text))
                        End If
                        shrFolderinfo = Nothing
                    End If
                End If
            End If
            ' strTempHeader stays empty unless the node is checked and is not a server node. So
            ' the grid block below, even though it sits outside this If, only acts on those nodes.
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strTempHeader = PresentNode.Tag
            End If
            If blnIsCancelled = False Then
                If Not String.IsNullOrEmpty(strTempHeader) Then
                    If strTempHeader.StartsWith("*$^&@") Then
                        If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Or PresentNode.Parent.Parent.Tag = "SERVER" Then
                            AddCollectedSharedFolderToListView(Me.grdFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                        Else
                            AddCollectedSharedFolderToListView(Me.grdFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)
                        End If
                    ElseIf Not String.IsNullOrEmpty(strTempHeader) AndAlso PresentNode.Tag = "ShareList" Then
                        ReportHelpers.GetSavedShareFolders(PresentNode.Text, lstdomain)
                        ShareDomainWrappers = lstdomain
                        AddSharesFromProfile(grdFolders, lstdomain)
                    End If
                End If
            End If

            ' Children are handled here with rules that differ from PresentNode: a checked
            ' "scanserver" child is both collected and listed.
            If PresentNode.Nodes.Count > 0 Then
                For Each SubNode As TreeNode In PresentNode.Nodes

                    If Not SubNode Is Nothing Then
                        strTempHeader = String.Empty
                        strTempHeader = SubNode.Tag
                        ' Child collection checks only blnCollect and the image key. The server
                        ' exclusion used for PresentNode is not applied to this branch.
                        If blnCollect = True AndAlso SubNode.ImageKey = "checked1" Then
                            If Not String.IsNullOrEmpty(strTempHeader) AndAlso strTempHeader.StartsWith("*$^&@") Then
                                shrFolderinfo = New SharedFolderInfo
                                shrFolderinfo.SharedFolderName = SubNode.Text
                                bIncludeSubFolders = shrFolderinfo.IncludeSubFolders
                                nAccessControlLevel = shrFolderinfo.SubFolderLevel
                                If Not Me.SelectedAccountsCollection.Contains(LCase(SubNode.Text)) Then
                                    Me.SelectedAccountsCollection.Add(shrFolderinfo, LCase(SubNode.Text))
                                End If
                                shrFolderinfo = Nothing
                            ElseIf Not String.IsNullOrEmpty(strTempHeader) AndAlso SubNode.Tag = "scanserver" Then
                                shrFolderinfo = New SharedFolderInfo
                                shrFolderinfo.SharedFolderName = SubNode.Text
                                bIncludeSubFolders = shrFolderinfo.IncludeSubFolders
                                nAccessControlLevel = shrFolderinfo.SubFolderLevel
                                If Not Me.SelectedAccountsCollection.Contains(LCase(SubNode.Text)) Then
                                    Me.SelectedAccountsCollection.Add(shrFolderinfo, LCase(SubNode.Text))
                                End If
                                shrFolderinfo = Nothing
                            End If
                        End If
                        strTempHeader = String.Empty
                        ' strTempHeader is reset above so that a tag read for the collection step
                        ' cannot feed this grid step when the child is unchecked.
                        If SubNode.ImageKey = "checked1" And Not (SubNode.Tag = "server" Or SubNode.Tag = "scanserver") Then
                            strTempHeader = SubNode.Tag
                            If blnIsCancelled = False Then
                                If Not String.IsNullOrEmpty(strTempHeader) Then
                                    If strTempHeader.StartsWith("*$^&@") Then
                                        If SubNode.Parent.Parent.Tag = "WKC" Or SubNode.Parent.Parent.Tag = "DC" Or SubNode.Parent.Parent.Tag = "SERVER" Then
                                            AddCollectedSharedFolderToListView(Me.grdFolders, SubNode.Text, SubNode.Parent.Parent.Parent.Text)
                                        Else
                                            AddCollectedSharedFolderToListView(Me.grdFolders, SubNode.Text, SubNode.Parent.Parent.Text)
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf SubNode.ImageKey = "checked1" And SubNode.Tag = "scanserver" Then
                            strTempHeader = SubNode.Tag
                            If blnIsCancelled = False Then
                                If Not String.IsNullOrEmpty(strTempHeader) Then
                                    AddCollectedSharedFolderToListView(Me.grdFolders, SubNode.Text, SubNode.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                    ' An exception inside this recursive call is caught by that call's own Try, so
                    ' sibling nodes are still visited.
                    Call SearchSharesSubNodes(SubNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch oExp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerExport", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as CollectSelectedShares, but without the "server"/"scanserver" exclusion, and
    ''' only "WKC" or "DC" grandparents move the server label up a level.
    ''' </summary>
    Public Sub CollectSelectedShares23(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strNodeTag As String = String.Empty
        Dim strTempHeader As String = String.Empty
        Dim shrFolderinfo As SharedFolderInfo
        Dim bIncludeSubFolders As Boolean = False
        Dim nAccessControlLevel As Integer = 0
        Dim strText As String

        Try
            For Each trnSharenode As TreeNode In trvShareFolder.Nodes
                ' Without the exclusion, a checked "server" node reaches these checks but matches
                ' neither "#SHARE#" nor the marker prefix, so nothing is added for it.
                If Not trnSharenode Is Nothing And trnSharenode.ImageKey = "checked1" Then
                    strNodeTag = trnSharenode.Tag
                    If blnCollect = True Then
                        If Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag = "#SHARE#" Then
                            shrFolderinfo = New SharedFolderInfo
                            shrFolderinfo.SharedFolderName = trnSharenode.Text
                            bIncludeSubFolders = shrFolderinfo.IncludeSubFolders
                            nAccessControlLevel = shrFolderinfo.SubFolderLevel
                            If Not Me.SelectedAccountsCollection.Contains(LCase(trnSharenode.Text)) Then
                                Me.SelectedAccountsCollection.Add(shrFolderinfo, LCase(trnSharenode.Text))
                            End If
                            shrFolderinfo = Nothing

                        End If
                    End If
                End If

                If trnSharenode.ImageKey = "checked1" Then
                    strTempHeader = trnSharenode.Tag
                    If blnIsCanelled = False Then
                        If Not String.IsNullOrEmpty(strTempHeader) Then
                            If strTempHeader.StartsWith("*$^&@") Then
                                strText = strTempHeader.Replace("*$^&@", "").Trim
                                ' A grandparent tagged "SERVER" is handled by the Else branch
                                ' here, so the label is the grandparent's own text.
                                If trnSharenode.Parent.Parent.Tag = "WKC" Or trnSharenode.Parent.Parent.Tag = "DC" Then
                                    AddCollectedSharedFolderToListView(Me.grdFolders, trnSharenode.Text, trnSharenode.Parent.Parent.Parent.Text)
                                Else
                                    AddCollectedSharedFolderToListView(Me.grdFolders, trnSharenode.Text, trnSharenode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                End If
                ' Descendants are handled by SearchSharesSubNodes23, so the rules of this variant
                ' apply at every level.
                Call SearchSharesSubNodes23(trnSharenode, blnIsCanelled, blnCollect)
            Next
        Catch oExp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerExport", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive partner of CollectSelectedShares23. It handles PresentNode, then each child, then
    ''' recurses, so each descendant is evaluated twice, as in SearchSharesSubNodes. There is no
    ''' "ShareList" or "scanserver" handling.
    ''' </summary>
    Public Sub SearchSharesSubNodes23(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strNodeTag As String = String.Empty
        Dim strTempHeader As String = String.Empty
        Dim shrFolderinfo As SharedFolderInfo
        Dim bIncludeSubFolders As Boolean = False
        Dim nAccessControlLevel As Integer = 0
        Try
            ' Only the image key is tested. Any checked node whose tag starts with the marker
            ' prefix is collected, whatever its server tag.
            If Not (PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" Then
                strNodeTag = PresentNode.Tag
                If blnCollect = True Then
                    If Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@") Then
                        shrFolderinfo = New SharedFolderInfo
                        shrFolderinfo.SharedFolderName = PresentNode.Text
                        bIncludeSubFolders = shrFolderinfo.IncludeSubFolders
                        nAccessControlLevel = shrFolderinfo.SubFolderLevel
                        If Not Me.SelectedAccountsCollection.Contains(LCase(PresentNode.Text)) Then
                            Me.SelectedAccountsCollection.Add(shrFolderinfo, LCase(PresentNode.Text))
                        End If
                        shrFolderinfo = Nothing
                    End If
                End If
            End If
            If PresentNode.ImageKey = "checked1" Then
                strTempHeader = PresentNode.Tag
            End If
            If blnIsCancelled = False Then
                If Not String.IsNullOrEmpty(strTempHeader) Then
                    If strTempHeader.StartsWith("*$^&@") Then
                        If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                            AddCollectedSharedFolderToListView(Me.grdFolders, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                        Else
                            AddCollectedSharedFolderToListView(Me.grdFolders, PresentNode.Text, PresentNode.Parent.Parent.Text)

                        End If
                    End If
                End If
            End If

            ' The child loop applies the same prefix and image-key rules as PresentNode. The
            ' collection and grid steps are independent.
            If PresentNode.Nodes.Count > 0 Then
                For Each SubNode As TreeNode In PresentNode.Nodes

                    If Not SubNode Is Nothing Then
                        strTempHeader = String.Empty
                        strTempHeader = SubNode.Tag
                        If blnCollect = True AndAlso SubNode.ImageKey = "checked1" Then
                            If Not String.IsNullOrEmpty(strTempHeader) AndAlso strTempHeader.StartsWith("*$^&@") Then
                                shrFolderinfo = New SharedFolderInfo
                                shrFolderinfo.SharedFolderName = SubNode.Text
                                bIncludeSubFolders = shrFolderinfo.IncludeSubFolders
                                nAccessControlLevel = shrFolderinfo.SubFolderLevel
                                If Not Me.SelectedAccountsCollection.Contains(LCase(SubNode.Text)) Then
                                    Me.SelectedAccountsCollection.Add(shrFolderinfo, LCase(SubNode.Text))
                                End If
                                shrFolderinfo = Nothing

                            End If
                        End If
                        strTempHeader = String.Empty
                        If SubNode.ImageKey = "checked1" Then
                            strTempHeader = SubNode.Tag
                            If blnIsCancelled = False Then
                                If Not String.IsNullOrEmpty(strTempHeader) Then
                                    If strTempHeader.StartsWith("*$^&@") Then
                                        ' The server label follows the same rule as above: a "WKC"
                                        ' or "DC" grandparent gives the great-grandparent's text,
                                        ' anything else gives the grandparent's.
                                        If SubNode.Parent.Parent.Tag = "WKC" Or SubNode.Parent.Parent.Tag = "DC" Then
                                            AddCollectedSharedFolderToListView(Me.grdFolders, SubNode.Text, SubNode.Parent.Parent.Parent.Text)
                                        Else
                                            AddCollectedSharedFolderToListView(Me.grdFolders, SubNode.Text, SubNode.Parent.Parent.Text)

                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
                    ' Recurses into SearchSharesSubNodes23, so all descendants follow the rules
                    ' of this variant.
                    Call SearchSharesSubNodes23(SubNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch oExp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerExport", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one five-column row (share label, include-subfolders flag, "All", "Edit...", "Remove")
    ''' for strShare, unless the grid already holds it. The walkers call it twice for most nodes.
    ''' </summary>
    Private Sub AddCollectedSharedFolderToListView(ByRef gdv As DataGridView, ByRef strShare As String, ByVal strServer As String)
        Try
            Dim strServerName As String = String.Empty
            Dim strText As String = String.Empty
            Dim shrFolderinfo As SharedFolderInfo
            Dim bIncludeSubFolders As Boolean = False
            Dim nAccessControlLevel As Integer = 0

            Dim nRow As Integer
            Dim gdvTarget As DataGridView
            Dim strShareName As String
            Dim sArrDummy() As String
            strText = ""
            If Not gdv Is Nothing Then
                Err.Clear()
                ' A row is only added when ListItemPresentBR returns False for strShare. This is
                ' what keeps repeated visits to a node from producing extra rows.
                If Not ReportHelpers.ListItemPresentBR(gdv, strShare) Then
                    If sArrDummy Is Nothing Then
                        Err.Clear()
                        shrFolderinfo = New SharedFolderInfo
                        shrFolderinfo.SharedFolderName = strShare
                        bIncludeSubFolders = shrFolderinfo.IncludeSubFolders
                        ' Cell 1 takes IncludeSubFolders from a newly constructed
                        ' SharedFolderInfo, so it shows that type's default.
                        nAccessControlLevel = shrFolderinfo.SubFolderLevel
                        ' When the call returns False, the label gets " (All Shares)" appended.
                        ' For example, "FS01" becomes "FS01 (All Shares)". When it returns True,
                        ' the share text is shown as it is.
                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strShare, strServerName) = False Then
                            strServerName = strShare
                            strText = " (All Shares)"
                        Else
                            strText = ""
                        End If
                        shrFolderinfo = Nothing

                        ' When called off the UI thread, the row is added through Invoke on the
                        ' grid's owning thread.
                        If gdv.InvokeRequired Then
                            gdvTarget = gdv
                            strShareName = strShare
                            ' VB lambdas cannot use ByRef parameters, so gdv and strShare are
                            ' copied into locals before being captured.
                            gdv.Invoke(New MethodInvoker(Sub() gdvTarget.Rows.Add(strShareName & strText, bIncludeSubFolders, "All", "Edit...", "Remove")))
                        Else
                            ' Rows.Add() returns the new row's index. That index is used to fill
                            ' each cell and to set the Tag.
                            nRow = gdv.Rows.Add()
                            gdv.Rows(nRow).Cells(0).Value = strShare & strText
                            gdv.Rows(nRow).Cells(1).Value = bIncludeSubFolders
                            gdv.Rows(nRow).Cells(2).Value = "All"
                            gdv.Rows(nRow).Cells(3).Value = "Edit..."
                            gdv.Rows(nRow).Cells(4).Value = "Remove"
                            ' The "Edit..." and "Remove" cells are drawn in blue, underlined
                            ' Tahoma 9 so they look like links.
                            gdv.Rows(nRow).Cells(3).Style.ForeColor = Color.Blue
                            gdv.Rows(nRow).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            gdv.Rows(nRow).Cells(4).Style.ForeColor = Color.Blue
                            gdv.Rows(nRow).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            ' The row Tag keeps the server label chosen by the caller, separate
                            ' from the visible share text.
                            gdv.Rows(nRow).Tag = strServer
                        End If
                    End If
                End If
            End If
        Catch exp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerExport", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Variant that reads root selection from TreeNode.Checked rather than the image key. It then
    ''' hands each root to the base SearchSharesSubNodes, where descendants follow the image-key
    ''' rules. blnCollect is used only there.
    ''' </summary>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strNodeTag As String = String.Empty
        Dim strTempHeader As String = String.Empty
        Dim bIncludeSubFolders As Boolean = False
        Dim nAccessControlLevel As Integer = 0
        Try
            For Each trnSharenode As TreeNode In trvShareFolder.Nodes
                If Not trnSharenode Is Nothing And trnSharenode.ImageKey = "checked1" Then
                    strTempHeader = trnSharenode.Tag
                End If
                If trnSharenode.Checked Then
                    strNodeTag = trnSharenode.Tag
                    If blnIsCanelled = False Then
                        If Not String.IsNullOrEmpty(strNodeTag) Then
                            If strNodeTag.StartsWith("*$^&@") Then
                                ' For a checked root with the marker prefix, the server label is
                                ' always the grandparent's text. No "WKC"/"DC"/"SERVER" check is
                                ' made here.
                                AddCollectedSharedFolderToListView(Me.grdFolders, trnSharenode.Text, trnSharenode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                End If
                ' This call runs for every root, checked or not, so checked descendants of
                ' unchecked roots are still found.
                Call SearchSharesSubNodes(trnSharenode, blnIsCanelled, blnCollect)
            Next
        Catch oExp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerExport", "CollectSelectedUsers")
        End Try
    End Sub
#End Region

End Class
End Namespace
