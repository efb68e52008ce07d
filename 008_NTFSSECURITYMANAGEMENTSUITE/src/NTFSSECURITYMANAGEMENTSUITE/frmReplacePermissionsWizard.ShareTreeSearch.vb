' Walks a share tree view depth-first to turn selected share nodes into rows of PermissionsGrid
' and, when blnCollect is True, records each share node in _pathCollection keyed by its lowercased
' text. A share node is recognised by a Tag starting with the marker prefix, and the ancestor text
' sent to the grid comes from two or three levels up, depending on the grandparent's Tag. The four
' search variants differ in how a node counts as selected, which grandparent tags add a level, and
' whether ShareList nodes load saved shares. All four descend into children through
' SearchSharesSubNodes, so that method's rules govern every level below the first. The two Process
' methods pick host names by report number, above or below 220, trigger share enumeration
' collection when the check asks for it, and refresh the button states.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
    Partial Public Class frmReplacePermissionsWizard
        Inherits Form

        ''' <summary>
        ''' Handles PresentNode itself, then each direct child, then recurses into every child, so
        ''' each node is examined once in its parent's loop and again as PresentNode in its own
        ''' call. A node counts as selected when its ImageKey is "checked1" and its Tag is neither
        ''' "server" nor "scanserver". With blnIsCancelled True nothing reaches the grid, but
        ''' collection and recursion still go on.
        ''' </summary>
        Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

            Dim server As String = String.Empty
            Dim tagName As String = String.Empty
            Dim blnSubFolders As Boolean = False
            Dim intSubFolderLevel As Integer = 0
            Dim shareList As List(Of ShareDomainWrapper)
            Dim sharedFolderDetails As SharedFolderInfo
            shareList = New List(Of ShareDomainWrapper)()

            Try
                ' Collection step for the node itself: a selected node is recorded only when
                ' blnCollect is True and its Tag starts with the marker prefix.
                If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And (PresentNode.Tag <> "server" And PresentNode.Tag <> "scanserver") Then
                    tagName = PresentNode.Tag
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(tagName) Then
                            If tagName.StartsWith("*$^&@") Then
                                sharedFolderDetails = New SharedFolderInfo()
                                sharedFolderDetails.SharedFolderName = PresentNode.Text
                                blnSubFolders = sharedFolderDetails.IncludeSubFolders
                                intSubFolderLevel = sharedFolderDetails.SubFolderLevel
                                ' The key is the lowercased node text, so "Data" and "DATA" both
                                ' map to "data" and only the first is stored. The check also stops
                                ' the second visit of each node from reusing a key, which
                                ' Collection.Add rejects with an error.
                                If _pathCollection.Contains(LCase(PresentNode.Text)) = False Then
                                    _pathCollection.Add(sharedFolderDetails, LCase(PresentNode.Text))
                                End If
                                sharedFolderDetails = Nothing
                            End If
                        End If
                    End If
                End If

                ' server stays empty for unselected nodes, which skips the grid step below.
                If PresentNode.ImageKey = "checked1" And (PresentNode.Tag <> "server" And PresentNode.Tag <> "scanserver") Then
                    server = PresentNode.Tag
                End If
                If Not blnIsCancelled Then
                    If Not String.IsNullOrEmpty(server) Then

                        ' Marker-tagged nodes are shares; any other non-empty tag is tested only
                        ' against "ShareList".
                        If server.StartsWith("*$^&@") Then
                            ' The ancestor text normally comes from the grandparent. When the
                            ' grandparent's Tag is "WKC", "DC" or "SERVER", there is one more
                            ' grouping level, so the great-grandparent's text is used instead. For
                            ' a share whose grandparent is tagged "DC", the text of the node above
                            ' that "DC" node is passed.
                            If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Or PresentNode.Parent.Parent.Tag = "SERVER" Then
                                Call AddSharedFolderToGrid(PermissionsGrid, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                            Else
                                Call AddSharedFolderToGrid(PermissionsGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)
                            End If
                        ElseIf PresentNode.Tag = "ShareList" Then
                            NtfsSecurityReports.ReportHelpers.GetSavedShareFolders(PresentNode.Text, shareList)

                            _shareDomains = shareList
                            AddSharesFromProfile(PermissionsGrid, shareList)
                        End If
                    End If
                End If
                If PresentNode.Nodes.Count > 0 Then

                    ' Each child is collected and, if selected, added to the grid here before its
                    ' own recursive call repeats both steps for it.
                    For Each nodD As TreeNode In PresentNode.Nodes
                        If Not nodD Is Nothing Then


                            tagName = String.Empty
                            tagName = nodD.Tag
                            If blnCollect Then
                                If Not String.IsNullOrEmpty(tagName) Then
                                    If tagName.StartsWith("*$^&@") Then
                                        sharedFolderDetails = New SharedFolderInfo()
                                        sharedFolderDetails.SharedFolderName = nodD.Text
                                        blnSubFolders = sharedFolderDetails.IncludeSubFolders
                                        intSubFolderLevel = sharedFolderDetails.SubFolderLevel
                                        ' In this loop _pathCollection is created on first use,
                                        ' before the key check needs it.
                                        If _pathCollection Is Nothing Then
                                            _pathCollection = New Collection()
                                        End If
                                        If _pathCollection.Contains(LCase(nodD.Text)) = False Then
                                            _pathCollection.Add(sharedFolderDetails, LCase(nodD.Text))
                                        End If
                                        sharedFolderDetails = Nothing
                                    End If
                                End If
                            End If

                            ' Reset so the previous child's tag cannot carry over to this one.
                            server = String.Empty
                            If nodD.ImageKey = "checked1" And (nodD.Tag <> "server" And nodD.Tag <> "scanserver") Then
                                server = nodD.Tag
                                If Not blnIsCancelled Then
                                    If Not String.IsNullOrEmpty(server) Then
                                        If server.StartsWith("*$^&@") Then

                                            ' Same ancestor rule as for PresentNode: "WKC", "DC"
                                            ' or "SERVER" on the grandparent shifts the lookup one
                                            ' level higher.
                                            If nodD.Parent.Parent.Tag = "WKC" Or nodD.Parent.Parent.Tag = "DC" Or nodD.Parent.Parent.Tag = "SERVER" Then
                                                Call AddSharedFolderToGrid(PermissionsGrid, nodD.Text, nodD.Parent.Parent.Parent.Text)
                                            Else
                                                Call AddSharedFolderToGrid(PermissionsGrid, nodD.Text, nodD.Parent.Parent.Text)
                                            End If

                                        End If
                                    End If
                                End If
                            End If

                        End If
                        ' Runs for every child, null check or not, so the whole subtree below
                        ' PresentNode is visited depth-first.
                        SearchSharesSubNodes(nodD, blnIsCancelled, blnCollect)
                    Next
                End If
            Catch ex As Exception
                ' Any exception ends the walk at this level, skipping the remaining siblings. It
                ' is logged with the Err number and description.
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SearchSharesSubNodes")
            End Try

        End Sub
        ''' <summary>
        ''' Same walk as SearchSharesSubNodes except that only "WKC" and "DC" grandparents add the
        ''' extra level, and ShareList nodes are not loaded. Because children are recursed through
        ''' SearchSharesSubNodes, the three-tag rule and ShareList loading still apply from the next
        ''' level down.
        ''' </summary>
        Public Sub SearchSharesSubNodes34(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

            Dim server As String = String.Empty
            Dim tagName As String = String.Empty
            Dim blnSubFolders As Boolean = False
            Dim intSubFolderLevel As Integer = 0

            Dim sharedFolderDetails As SharedFolderInfo

            Try
                If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And (PresentNode.Tag <> "server" And PresentNode.Tag <> "scanserver") Then
                    tagName = PresentNode.Tag
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(tagName) Then
                            If tagName.StartsWith("*$^&@") Then
                                sharedFolderDetails = New SharedFolderInfo()
                                sharedFolderDetails.SharedFolderName = PresentNode.Text
                                blnSubFolders = sharedFolderDetails.IncludeSubFolders
                                intSubFolderLevel = sharedFolderDetails.SubFolderLevel
                                ' This method never creates _pathCollection, so it must exist
                                ' before any call with blnCollect True. Otherwise the error is
                                ' caught and logged, and the walk stops.
                                If _pathCollection.Contains(LCase(PresentNode.Text)) = False Then
                                    _pathCollection.Add(sharedFolderDetails, LCase(PresentNode.Text))
                                End If
                                sharedFolderDetails = Nothing
                            End If
                        End If
                    End If
                End If


                If PresentNode.ImageKey = "checked1" And (PresentNode.Tag <> "server" And PresentNode.Tag <> "scanserver") Then
                    server = PresentNode.Tag
                End If
                If Not blnIsCancelled Then
                    If Not String.IsNullOrEmpty(server) Then

                        If server.StartsWith("*$^&@") Then
                            ' A "SERVER" grandparent falls to the Else branch here, so the
                            ' grandparent's own text is passed.
                            If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                                Call AddSharedFolderToGrid(PermissionsGrid, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                            Else
                                Call AddSharedFolderToGrid(PermissionsGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)
                            End If

                        End If
                    End If
                End If
                If PresentNode.Nodes.Count > 0 Then

                    For Each nodD As TreeNode In PresentNode.Nodes
                        If Not nodD Is Nothing Then


                            tagName = String.Empty
                            tagName = nodD.Tag
                            If blnCollect Then
                                If Not String.IsNullOrEmpty(tagName) Then
                                    If tagName.StartsWith("*$^&@") Then
                                        sharedFolderDetails = New SharedFolderInfo()
                                        sharedFolderDetails.SharedFolderName = nodD.Text
                                        blnSubFolders = sharedFolderDetails.IncludeSubFolders
                                        intSubFolderLevel = sharedFolderDetails.SubFolderLevel
                                        ' Lowercased keys and the Contains check keep one entry
                                        ' per name across repeated visits.
                                        If _pathCollection.Contains(LCase(nodD.Text)) = False Then
                                            _pathCollection.Add(sharedFolderDetails, LCase(nodD.Text))
                                        End If
                                        sharedFolderDetails = Nothing
                                    End If
                                End If
                            End If

                            server = String.Empty
                            If nodD.ImageKey = "checked1" And (nodD.Tag <> "server" And nodD.Tag <> "scanserver") Then
                                server = nodD.Tag
                                If Not blnIsCancelled Then
                                    If Not String.IsNullOrEmpty(server) Then
                                        If server.StartsWith("*$^&@") Then

                                            ' Only two grandparent tags shift the lookup up a
                                            ' level in this loop, matching the PresentNode step
                                            ' above.
                                            If nodD.Parent.Parent.Tag = "WKC" Or nodD.Parent.Parent.Tag = "DC" Then
                                                Call AddSharedFolderToGrid(PermissionsGrid, nodD.Text, nodD.Parent.Parent.Parent.Text)
                                            Else
                                                Call AddSharedFolderToGrid(PermissionsGrid, nodD.Text, nodD.Parent.Parent.Text)
                                            End If

                                        End If
                                    End If
                                End If
                            End If

                        End If
                        ' Descends through SearchSharesSubNodes rather than this method, so deeper
                        ' levels follow that method's rules.
                        SearchSharesSubNodes(nodD, blnIsCancelled, blnCollect)
                    Next
                End If
            Catch ex As Exception
                ' Logged under the SearchSharesSubNodes name, the same label the other variants
                ' use.
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SearchSharesSubNodes")
            End Try

        End Sub

        ''' <summary>
        ''' Variant that treats a node as selected by its Checked property rather than its ImageKey,
        ''' with no "server" or "scanserver" exclusion. It always passes the grandparent's text with
        ''' the share, with no extra grouping level.
        ''' </summary>
        Public Sub SearchSharesSubNodes1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

            Dim server As String = String.Empty
            Dim tagName As String = String.Empty
            Dim blnSubFolders As Boolean = False
            Dim intSubFolderLevel As Integer = 0
            Dim sharedFolderDetails As SharedFolderInfo

            Try
                ' The node itself is collected whenever blnCollect is True and its Tag starts with
                ' the marker, whether or not it is checked.
                If PresentNode IsNot Nothing Then
                    tagName = PresentNode.Tag
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(tagName) Then
                            If tagName.StartsWith("*$^&@") Then
                                sharedFolderDetails = New SharedFolderInfo()
                                sharedFolderDetails.SharedFolderName = PresentNode.Text
                                blnSubFolders = sharedFolderDetails.IncludeSubFolders
                                intSubFolderLevel = sharedFolderDetails.SubFolderLevel
                                If _pathCollection.Contains(LCase(PresentNode.Text)) = False Then
                                    _pathCollection.Add(sharedFolderDetails, LCase(PresentNode.Text))
                                End If
                                sharedFolderDetails = Nothing
                            End If
                        End If
                    End If
                End If


                ' Selection here follows the tree's checkbox state, not the "checked1" image.
                If PresentNode.Checked = True Then
                    server = PresentNode.Tag

                End If
                If Not blnIsCancelled Then
                    If Not String.IsNullOrEmpty(server) Then

                        If server.StartsWith("*$^&@") Then

                            ' No grandparent tag is inspected, so a share two levels below a "DC"
                            ' node passes that "DC" node's text.
                            Call AddSharedFolderToGrid(PermissionsGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)


                        End If
                    End If
                End If
                If PresentNode.Nodes.Count > 0 Then

                    For Each nodD As TreeNode In PresentNode.Nodes
                        If Not nodD Is Nothing Then


                            tagName = String.Empty
                            tagName = nodD.Tag
                            ' Children, too, are collected regardless of their Checked state.
                            If blnCollect Then
                                If Not String.IsNullOrEmpty(tagName) Then
                                    If tagName.StartsWith("*$^&@") Then
                                        sharedFolderDetails = New SharedFolderInfo()
                                        sharedFolderDetails.SharedFolderName = nodD.Text
                                        blnSubFolders = sharedFolderDetails.IncludeSubFolders
                                        intSubFolderLevel = sharedFolderDetails.SubFolderLevel
                                        If _pathCollection.Contains(LCase(nodD.Text)) = False Then
                                            _pathCollection.Add(sharedFolderDetails, LCase(nodD.Text))
                                        End If
                                        sharedFolderDetails = Nothing
                                    End If
                                End If
                            End If

                            server = String.Empty
                            ' Only checked children with a marker tag reach the grid.
                            If nodD.Checked = True Then
                                server = nodD.Tag
                                If Not blnIsCancelled Then
                                    If Not String.IsNullOrEmpty(server) Then
                                        If server.StartsWith("*$^&@") Then

                                            Call AddSharedFolderToGrid(PermissionsGrid, nodD.Text, nodD.Parent.Parent.Text)


                                        End If
                                    End If
                                End If
                            End If

                        End If
                        ' Recursion goes through SearchSharesSubNodes, so grandchildren are judged
                        ' by ImageKey, not by Checked.
                        SearchSharesSubNodes(nodD, blnIsCancelled, blnCollect)
                    Next
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SearchSharesSubNodes")
            End Try

        End Sub


        ''' <summary>
        ''' Variant that selects by ImageKey "checked1" alone, without excluding "server" or
        ''' "scanserver". Neither of those tags starts with the marker, so dropping that test
        ''' changes no collection or grid outcome. As in SearchSharesSubNodes34, only "WKC" and "DC"
        ''' add the extra level, and ShareList nodes are not loaded.
        ''' </summary>
        Public Sub SearchSharesSubNodes_t(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

            Dim server As String = String.Empty
            Dim tagName As String = String.Empty
            Dim blnSubFolders As Boolean = False
            Dim intSubFolderLevel As Integer = 0

            Dim sharedFolderDetails As SharedFolderInfo

            Try

                If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" Then
                    tagName = PresentNode.Tag
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(tagName) Then
                            If tagName.StartsWith("*$^&@") Then
                                sharedFolderDetails = New SharedFolderInfo()
                                sharedFolderDetails.SharedFolderName = PresentNode.Text
                                blnSubFolders = sharedFolderDetails.IncludeSubFolders
                                intSubFolderLevel = sharedFolderDetails.SubFolderLevel
                                If _pathCollection.Contains(LCase(PresentNode.Text)) = False Then
                                    _pathCollection.Add(sharedFolderDetails, LCase(PresentNode.Text))
                                End If
                                sharedFolderDetails = Nothing
                            End If
                        End If
                    End If
                End If


                If PresentNode.ImageKey = "checked1" Then
                    server = PresentNode.Tag
                End If
                If Not blnIsCancelled Then
                    If Not String.IsNullOrEmpty(server) Then

                        If server.StartsWith("*$^&@") Then
                            ' A "SERVER" grandparent takes the Else branch and passes its own
                            ' text.
                            If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                                Call AddSharedFolderToGrid(PermissionsGrid, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                            Else
                                Call AddSharedFolderToGrid(PermissionsGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)
                            End If


                        End If
                    End If
                End If
                If PresentNode.Nodes.Count > 0 Then

                    For Each nodD As TreeNode In PresentNode.Nodes
                        If Not nodD Is Nothing Then


                            tagName = String.Empty
                            tagName = nodD.Tag
                            If blnCollect Then
                                If Not String.IsNullOrEmpty(tagName) Then
                                    If tagName.StartsWith("*$^&@") Then
                                        sharedFolderDetails = New SharedFolderInfo()
                                        sharedFolderDetails.SharedFolderName = nodD.Text
                                        blnSubFolders = sharedFolderDetails.IncludeSubFolders
                                        intSubFolderLevel = sharedFolderDetails.SubFolderLevel
                                        If _pathCollection.Contains(LCase(nodD.Text)) = False Then
                                            _pathCollection.Add(sharedFolderDetails, LCase(nodD.Text))
                                        End If
                                        sharedFolderDetails = Nothing
                                    End If
                                End If
                            End If

                            server = String.Empty
                            ' The image key alone decides selection for children as well.
                            If nodD.ImageKey = "checked1" Then
                                server = nodD.Tag
                                If Not blnIsCancelled Then
                                    If Not String.IsNullOrEmpty(server) Then
                                        If server.StartsWith("*$^&@") Then

                                            If nodD.Parent.Parent.Tag = "WKC" Or nodD.Parent.Parent.Tag = "DC" Then
                                                Call AddSharedFolderToGrid(PermissionsGrid, nodD.Text, nodD.Parent.Parent.Parent.Text)
                                            Else
                                                Call AddSharedFolderToGrid(PermissionsGrid, nodD.Text, nodD.Parent.Parent.Text)
                                            End If

                                        End If
                                    End If
                                End If
                            End If

                        End If
                        ' Deeper levels switch to SearchSharesSubNodes and its three-tag ancestor
                        ' rule.
                        SearchSharesSubNodes(nodD, blnIsCancelled, blnCollect)
                    Next
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SearchSharesSubNodes")
            End Try

        End Sub


        ''' <summary>
        ''' Cancel needs more than one grid row, or a share reported as selected in the grid by the
        ''' helper. Browse needs at least one row. With exactly one row and no selection, Cancel is
        ''' disabled and Browse enabled.
        ''' </summary>
        Private Sub UpdateButtonStates()

            CancelButton.Enabled = PermissionsGrid.Rows.Count > 1 Or NtfsSecurityReports.ReportHelpers.IsAnySharedFolderSelectedInListviewBR(PermissionsGrid)
            BrowseButton.Enabled = PermissionsGrid.Rows.Count > 0

        End Sub

        ''' <summary>
        ''' Runs only for reports numbered above 220. Report 220 itself is handled neither here nor
        ''' in ProcessServerShareInput.
        ''' </summary>
        Public Sub ProcessSpecicUserShareInput()
            Dim intReportID As Short
            Dim ArrDetails As List(Of String)
            ' Created here so the collection steps of the tree walks have a target.
            If _pathCollection Is Nothing Then
                _pathCollection = New Collection()
            End If
            ' Stripping "Report" and converting to Short turns "Report225" into 225. A non-numeric
            ' remainder, or one outside the Short range, raises a conversion error that this
            ' method does not catch.
            intReportID = Replace(REPORT_ID, "Report", "")
            If intReportID > 220 Then
                ArrDetails = New List(Of String)
                ' Host names come from TempReportName unless a search has been loaded, in which
                ' case SearchReportName is used. Either way they are appended to ArrDetails.
                If IsSearchLoaded = False Then
                    LoadHostNamesFromDatabase(TempReportName, ArrDetails)
                Else
                    LoadHostNamesFromDatabase(SearchReportName, ArrDetails)
                End If
                ' The wait cursor covers the check and collection. It returns to Default only when
                ' these steps finish without an exception.
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                ' The database name depends on the back end: DbName for MSAccess, SingleSQLDbName
                ' otherwise. IIf evaluates both arguments, so both lookups run every time. When
                ' the check returns True, share enumeration reports are collected for the hosts in
                ' ArrDetails.
                If HasMissingShareReports(ArrDetails, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Enumerator"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), NtfsSecurityReports.StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) Then
                    CollectShareEnumerationReports(ArrDetails)
                End If
                UpdateButtonStates()
                ' Overrides the Cancel state just set by UpdateButtonStates, using a threshold of
                ' more than zero rows instead of more than one, so a single grid row enables
                ' Cancel.
                CancelButton.Enabled = PermissionsGrid.Rows.Count > 0 Or NtfsSecurityReports.ReportHelpers.IsAnySharedFolderSelectedInListviewBR(PermissionsGrid)
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End If
        End Sub
        ''' <summary>
        ''' Counterpart for reports numbered below 220. It reads host names using REPORT_ID itself
        ''' and does not create _pathCollection.
        ''' </summary>
        Public Sub ProcessServerShareInput()
            Dim intReportID As Short
            Dim ArrDetails As List(Of String)
            ' Same conversion as in ProcessSpecicUserShareInput, with the same uncaught failure on
            ' a non-numeric or out-of-range remainder.
            intReportID = Replace(REPORT_ID, "Report", "")
            If intReportID < 220 Then
                ArrDetails = New List(Of String)
                LoadHostNamesFromDatabase(REPORT_ID, ArrDetails)
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                ' Same back-end choice for the database name, with both IIf arguments evaluated
                ' before the check runs.
                If HasMissingShareReports(ArrDetails, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Enumerator"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), NtfsSecurityReports.StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) Then
                    CollectShareEnumerationReports(ArrDetails)
                End If
                UpdateButtonStates()
                ' Again replaces the two-row Cancel rule from UpdateButtonStates with a one-row
                ' rule. Browse keeps the state UpdateButtonStates gave it.
                CancelButton.Enabled = PermissionsGrid.Rows.Count > 0 Or NtfsSecurityReports.ReportHelpers.IsAnySharedFolderSelectedInListviewBR(PermissionsGrid)
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End If
        End Sub

    End Class
End Namespace
