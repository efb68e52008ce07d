' Walks the wizard's share tree view to gather checked share nodes into the CollectedShares
' collection and to add them as rows to the source or target grid, and fills a list view with
' share entries. CollectSelectedShares handles the top-level nodes and hands each one to
' SearchSharesSubNodes, which recurses through every descendant, so one node can be visited more
' than once. The keyed Contains check on CollectedShares and the ListItemPresentBR check in
' AddFolderToGrid keep duplicates out. The selected wizard tab's caption chooses which grid gets a
' row, while the blnTargetgrd flag chooses the row layout. The two Process methods take the number
' out of REPORT_ID, load host names and request domain credentials when share enumeration is still
' pending.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scans the tree's top-level nodes. With blnCollect it records checked "#SHARE#" nodes in
    ''' CollectedShares, and unless blnIsCanelled is set it adds checked nodes with a
    ''' marker-prefixed tag to a grid. It then recurses into every node through
    ''' SearchSharesSubNodes.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, _
                                   ByVal blnCollect As Boolean, Optional ByVal blnTargetgrd As Boolean = False)

        Dim itm As System.Windows.Forms.TreeNode
        Dim objShareFolderInfo As SharedFolderInfo
        Dim strTag As String
        Dim strComputerName As String = String.Empty
        strTag = String.Empty
        Dim blnSubFolderVisiblity As Boolean = False
        Dim intLevel As Integer = 0

        ' One Try surrounds the whole loop, so an exception on any top-level node stops the
        ' remaining nodes and is only logged.
        Try
            For Each itm In trvShareFolder.Nodes
                ' Unchecked nodes and server-level nodes (Tag "server" or "scanserver") are
                ' skipped. At this level only nodes tagged exactly "#SHARE#" are collected,
                ' whereas SearchSharesSubNodes collects tags that start with the "*$^&@" prefix.
                If (Not itm Is Nothing And itm.ImageKey = "checked1" And Not (itm.Tag = "server" Or itm.Tag = "scanserver")) Then
                    strTag = itm.Tag
                    If (blnCollect) Then
                        If (Not String.IsNullOrEmpty(strTag)) Then
                            If (strTag = "#SHARE#") Then
                                objShareFolderInfo = New SharedFolderInfo
                                objShareFolderInfo.SharedFolderName = itm.Text
                                blnSubFolderVisiblity = objShareFolderInfo.IncludeSubFolders
                                intLevel = objShareFolderInfo.SubFolderLevel
                                ' CollectedShares is keyed by the lower-cased share text, so
                                ' "Data" and "DATA" count as one share and the first one added is
                                ' kept.
                                If (Not CollectedShares.Contains(LCase(itm.Text))) Then
                                    CollectedShares.Add(objShareFolderInfo, LCase(itm.Text))
                                End If
                                objShareFolderInfo = Nothing
                            End If
                        End If
                    End If
                End If
                ' A separate test on the same checked state drives the grid rows, so a node still
                ' goes into a grid when blnCollect is False. Cancelling suppresses only this grid
                ' step.
                If (itm.ImageKey = "checked1" And Not (itm.Tag = "server" Or itm.Tag = "scanserver")) Then
                    strComputerName = itm.Tag
                    If (Not blnIsCanelled) Then
                        If (Not String.IsNullOrEmpty(strComputerName)) Then
                            If (strComputerName.StartsWith("*$^&@")) Then
                                ' The tab caption is converted to an Integer. A caption that is
                                ' not a number throws, and the Catch logs it. Captions other than
                                ' 1 or 2 add nothing.
                                Dim tID As Integer = WizardTabs.SelectedTab.Text
                                If tID = "1" Then
                                    ' TargetGrid2 is a form field that is reassigned before each
                                    ' add. Tab 1 points it at SourceGrid.
                                    TargetGrid2 = SourceGrid
                                    ' The domain passed on comes from two or three levels above
                                    ' the share. If the grandparent is tagged WKC, DC or SERVER,
                                    ' the great-grandparent's text is used; otherwise the
                                    ' grandparent's text is used. For share S under P under G
                                    ' tagged DC, the value is G.Parent.Text; if G has any other
                                    ' tag, it is G.Text.
                                    If (itm.Parent.Parent.Tag = "WKC" Or itm.Parent.Parent.Tag = "DC" Or itm.Parent.Parent.Tag = "SERVER") Then
                                        AddFolderToGrid(TargetGrid2, itm.Text, itm.Parent.Parent.Parent.Text, blnTargetgrd)
                                    Else
                                        AddFolderToGrid(TargetGrid2, itm.Text, itm.Parent.Parent.Text, blnTargetgrd)
                                    End If

                                ElseIf tID = "2" Then
                                    ' Tab 2 points TargetGrid2 at TargetGrid, but the column
                                    ' layout still follows blnTargetgrd rather than which grid was
                                    ' chosen.
                                    TargetGrid2 = TargetGrid
                                    If (itm.Parent.Parent.Tag = "WKC" Or itm.Parent.Parent.Tag = "DC" Or itm.Parent.Parent.Tag = "SERVER") Then

                                        AddFolderToGrid(TargetGrid2, itm.Text, itm.Parent.Parent.Parent.Text, blnTargetgrd)
                                    Else

                                        AddFolderToGrid(TargetGrid2, itm.Text, itm.Parent.Parent.Text, blnTargetgrd)
                                    End If
                                End If

                            End If

                        End If
                    End If
                End If

                ' Every top-level node is passed on whether or not it is checked, and
                ' SearchSharesSubNodes examines the node itself again before its children. The
                ' duplicate checks make that second pass add nothing new.
                SearchSharesSubNodes(itm, blnIsCanelled, blnCollect, blnTargetgrd)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "CollectSelectedShares")
        End Try

    End Sub
    ''' <summary>
    ''' Requests domain credentials for the hosts of a report numbered above 220. Host names come
    ''' from the search report when a search is loaded and from the temporary report otherwise.
    ''' </summary>
    Public Sub ProcessSpecicUserShareInput()
        If CollectedShares Is Nothing Then
            ' Creates CollectedShares when it is missing, so the collecting methods have a
            ' collection to add to.
            CollectedShares = New Collection
        End If

        Dim strRepNo As Int16
        ' REPORT_ID has its "Report" text removed and the rest converted to Int16. For example,
        ' "Report221" gives 221 and passes the test below. A remainder that is not a number, or is
        ' above 32767, throws here, and this method has no handler for it.
        strRepNo = Replace(REPORT_ID, "Report", "")
        If strRepNo > 220 Then
            Dim strArryReportInfo As List(Of String) = New List(Of String)
            If (Not IsSearchLoaded) Then
                LoadHostNames(TempReportName, strArryReportInfo)
            Else
                LoadHostNames(SearchReportName, strArryReportInfo)
            End If

            ' The wait cursor covers the status check and the credential collection, and is reset
            ' afterward.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' IIf evaluates both of its arguments, so DbName and SingleSQLDbName are both called,
            ' and the one matching the MS Access or SQL back end is passed on. Credentials are
            ' collected only when HasPendingStatus reports pending share enumeration for these
            ' hosts.
            If HasPendingStatus(strArryReportInfo, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Enumerator"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), NtfsSecurityReports.StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) Then
                CollectDomainCredentials(strArryReportInfo)
            End If

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Counterpart for reports numbered below 220, loading host names from REPORT_ID itself. A
    ''' report numbered exactly 220 is handled by neither this method nor
    ''' ProcessSpecicUserShareInput.
    ''' </summary>
    Public Sub ProcessServerShareInput()
        Dim StrRepNo As Int16
        StrRepNo = Replace(REPORT_ID, "Report", "")
        If StrRepNo < 220 Then
            Dim strArryReportInfo As List(Of String) = New List(Of String)
            LoadHostNames(REPORT_ID, strArryReportInfo)

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            If HasPendingStatus(strArryReportInfo, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Enumerator"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), NtfsSecurityReports.StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) Then
                CollectDomainCredentials(strArryReportInfo)
            End If

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Adds one share to a list view, keyed by its lower-cased name, with one column for whether
    ''' subfolders are included and one for the subfolder level. In evaluation mode the list view
    ''' holds at most five items.
    ''' </summary>
    Private Sub AddCollectedFolderToListView(ByRef hListview As ListView, ByRef strShareFolder As String, ByVal strDomain As String)
        Try

            ' The mode is read from gFennodexEvalType on every call, so a change takes effect on the
            ' next add.
            If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
                IsEvaluationMode = True
            Else
                IsEvaluationMode = False
            End If

            If Not hListview Is Nothing Then

                Err.Clear()
                ' Items.Item with a string key returns Nothing when no item has that key, so an
                ' existing share is left untouched.
                Dim objitm As ListViewItem = hListview.Items.Item(LCase(strShareFolder))
                If objitm Is Nothing Then
                    Dim blnIsSubFolders As Boolean
                    Dim blnOption As Int16
                    If (Not IsEvaluationMode) Then
                        ' The three-string Add overload takes key, text and image key. So
                        ' strDomain becomes the item's image key, while the display text keeps its
                        ' original case.
                        objitm = hListview.Items.Add(LCase(strShareFolder), strShareFolder, strDomain)

                        Err.Clear()
                        ' SharedFolderInfo supplies the subfolder settings once SharedFolderName
                        ' is set, and only these two values are kept from it.
                        Dim objSharedFolderInfo As New SharedFolderInfo
                        objSharedFolderInfo.SharedFolderName = strShareFolder
                        blnIsSubFolders = objSharedFolderInfo.IncludeSubFolders
                        blnOption = objSharedFolderInfo.SubFolderLevel
                        objSharedFolderInfo = Nothing
                        ' A freshly added item has one subitem, its own text, so the Insert
                        ' branches run. The flag goes into column 1 as "True" or "False", and the
                        ' level then goes into column 2.
                        If (objitm.SubItems.Count > 1) Then
                            objitm.SubItems(0).Text = blnIsSubFolders
                        Else
                            objitm.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIsSubFolders))
                        End If
                        ' Level 0 is shown as "All"; any other level is shown as its number, so 3
                        ' becomes "3".
                        If (blnOption = 0) Then
                            If (objitm.SubItems.Count > 2) Then
                                objitm.SubItems(1).Text = "All"
                            Else
                                objitm.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                            End If
                        Else
                            If (objitm.SubItems.Count > 2) Then
                                objitm.SubItems(1).Text = blnOption
                            Else
                                objitm.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, blnOption))
                            End If
                        End If


                    Else
                        ' In evaluation mode the item is added the same way only while fewer than
                        ' five items exist, so the fifth add succeeds and the sixth is refused.
                        If hListview.Items.Count < 5 Then
                            objitm = hListview.Items.Add(LCase(strShareFolder), strShareFolder, strDomain)
                            Err.Clear()
                            Dim objSharedFolderInfo As New SharedFolderInfo
                            objSharedFolderInfo.SharedFolderName = strShareFolder
                            blnIsSubFolders = objSharedFolderInfo.IncludeSubFolders
                            blnOption = objSharedFolderInfo.SubFolderLevel
                            objSharedFolderInfo = Nothing
                            If (objitm.SubItems.Count > 1) Then
                                objitm.SubItems(0).Text = blnIsSubFolders
                            Else
                                objitm.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIsSubFolders))
                            End If
                            If (blnOption = 0) Then
                                If (objitm.SubItems.Count > 2) Then
                                    objitm.SubItems(1).Text = "All"
                                Else
                                    objitm.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                                End If
                            Else
                                If (objitm.SubItems.Count > 2) Then
                                    objitm.SubItems(1).Text = blnOption
                                Else
                                    objitm.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, blnOption))
                                End If
                            End If
                        Else
                            ' EvaluationLimitWarned makes the message appear once; later refused
                            ' adds return silently.
                            If Not EvaluationLimitWarned Then
                                EvaluationLimitWarned = True
                                MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, GStr_MsgCap)
                                Exit Sub
                            End If
                        End If
                    End If

                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Appends one folder row to a grid unless ListItemPresentBR already finds the folder there,
    ''' and stores the domain in the row's Tag. With blnTargetgrd the row is path then Remove;
    ''' otherwise it is a False cell, then the path, then Remove.
    ''' </summary>
    Private Sub AddFolderToGrid(ByRef hGrid As DataGridView, ByRef strFolder As String, ByVal strDomain As String, Optional ByVal blnTargetgrd As Boolean = False)
        Try
            Dim _grid As DataGridView
            Dim _folderPath As String
            Dim arrFolders() As String

            If Not hGrid Is Nothing Then
                Err.Clear()
                If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(hGrid, strFolder) Then
                    If arrFolders Is Nothing Then
                        Err.Clear()
                        Dim objSharedFolderInfo As New SharedFolderInfo
                        objSharedFolderInfo.SharedFolderName = strFolder
                        Dim blnIsSubFolders As Boolean = objSharedFolderInfo.IncludeSubFolders
                        Dim blnOption As Int16 = objSharedFolderInfo.SubFolderLevel
                        objSharedFolderInfo = Nothing
                        If blnTargetgrd Then
                            ' When called off the UI thread, the row is built through Invoke,
                            ' which runs the lambda on the grid's thread and waits for it to
                            ' finish. The grid and path are copied into locals first so the lambda
                            ' captures them.
                            If hGrid.InvokeRequired Then
                                _grid = hGrid
                                _folderPath = strFolder
                                hGrid.Invoke(New MethodInvoker(Sub()
                                                                   ' RowIndex is a form field, not a local, so the
                                                                   ' index returned by Rows.Add is written to shared
                                                                   ' state that the following lines read back.
                                                                   RowIndex = _grid.Rows.Add()
                                                                   _grid.Rows.Item(RowIndex).Cells(0).Value = _folderPath
                                                                   _grid.Rows.Item(RowIndex).Cells(1).Value = "Remove"
                                                                   _grid.Rows.Item(RowIndex).Cells(1).Style.ForeColor = Drawing.Color.Blue
                                                                   ' The Remove cell is styled like a link, in blue
                                                                   ' underlined Tahoma 9.
                                                                   _grid.Rows.Item(RowIndex).Cells(1).Style.Font = New System.Drawing.Font("Tahoma", 9, FontStyle.Underline)
                                                                   _grid.Rows.Item(RowIndex).Tag = strDomain
                                                               End Sub))
                            Else
                                RowIndex = hGrid.Rows.Add()
                                hGrid.Rows(RowIndex).Cells(0).Value = strFolder
                                hGrid.Rows(RowIndex).Cells(1).Value = "Remove"
                                hGrid.Rows(RowIndex).Cells(1).Style.ForeColor = Drawing.Color.Blue
                                hGrid.Rows(RowIndex).Cells(1).Style.Font = New System.Drawing.Font("Tahoma", 9, FontStyle.Underline)
                                hGrid.Rows(RowIndex).Tag = strDomain
                            End If
                        Else
                            If hGrid.InvokeRequired Then
                                _grid = hGrid
                                _folderPath = strFolder
                                hGrid.Invoke(New MethodInvoker(Sub()
                                                                   RowIndex = _grid.Rows.Add()
                                                                   ' The source layout puts False in the first cell,
                                                                   ' which moves the path to column 1 and Remove to
                                                                   ' column 2.
                                                                   _grid.Rows.Item(RowIndex).Cells(0).Value = False
                                                                   _grid.Rows.Item(RowIndex).Cells(1).Value = _folderPath
                                                                   _grid.Rows.Item(RowIndex).Cells(2).Value = "Remove"
                                                                   _grid.Rows.Item(RowIndex).Cells(2).Style.ForeColor = Drawing.Color.Blue
                                                                   _grid.Rows.Item(RowIndex).Cells(2).Style.Font = New System.Drawing.Font("Tahoma", 9, FontStyle.Underline)
                                                                   _grid.Rows.Item(RowIndex).Tag = strDomain
                                                               End Sub))
                            Else
                                RowIndex = hGrid.Rows.Add()
                                hGrid.Rows(RowIndex).Cells(0).Value = False
                                hGrid.Rows(RowIndex).Cells(1).Value = strFolder
                                hGrid.Rows(RowIndex).Cells(2).Value = "Remove"
                                hGrid.Rows(RowIndex).Cells(2).Style.ForeColor = Drawing.Color.Blue
                                hGrid.Rows(RowIndex).Cells(2).Style.Font = New System.Drawing.Font("Tahoma", 9, FontStyle.Underline)
                                hGrid.Rows(RowIndex).Tag = strDomain
                            End If
                        End If

                    End If

                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "AddFolderToListview")

        End Try
    End Sub
    ''' <summary>
    ''' Recursively processes one node and all its descendants. It collects marker-tagged shares,
    ''' adds checked shares to a grid, and loads saved share profiles for checked nodes tagged
    ''' ShareList.
    ''' </summary>
    Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean, Optional ByVal blnTargetgrd As Boolean = False)
        Dim objShareFolderInfo As SharedFolderInfo
        Dim itm As TreeNode
        Dim strComputerName As String = String.Empty
        Dim strTag As String
        strTag = String.Empty
        Dim blnSubFolderVisiblity As Boolean = False
        Dim intLevel As Integer = 0
        ' A new list is made on each call. When a ShareList node is reached, the list is filled
        ' and also stored in _profileShares, so that field and the grid fill use the same list.
        Dim sharesProfiles As List(Of ShareDomainWrapper) = New List(Of ShareDomainWrapper)

        Try

            If (Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then
                strTag = PresentNode.Tag

                If (blnCollect) Then
                    If (Not String.IsNullOrEmpty(strTag)) Then
                        ' Below the top level, a share is recognised by the "*$^&@" prefix on its
                        ' Tag rather than by an exact tag.
                        If (strTag.StartsWith("*$^&@")) Then
                            objShareFolderInfo = New SharedFolderInfo
                            objShareFolderInfo.SharedFolderName = PresentNode.Text
                            blnSubFolderVisiblity = objShareFolderInfo.IncludeSubFolders
                            intLevel = objShareFolderInfo.SubFolderLevel
                            ' Uses the same lower-cased key check as CollectSelectedShares, so
                            ' repeated visits to a node add it only once.
                            If (Not CollectedShares.Contains(LCase(PresentNode.Text))) Then
                                CollectedShares.Add(objShareFolderInfo, LCase(PresentNode.Text))
                            End If

                            objShareFolderInfo = Nothing
                        End If
                    End If
                End If

            End If
            ' strComputerName stays empty for an unchecked node, which rules out both the grid
            ' step and the ShareList branch below.
            If (PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver")) Then

                strComputerName = PresentNode.Tag

            End If
            If (Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strComputerName) AndAlso strComputerName.StartsWith("*$^&@")) Then
                ' The tab caption picks the grid the same way as in CollectSelectedShares: tab 1
                ' is SourceGrid, tab 2 is TargetGrid, and any other caption adds nothing.
                Dim vID As Integer = WizardTabs.SelectedTab.Text
                If vID = "1" Then
                    TargetGrid2 = SourceGrid
                    If (PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Or PresentNode.Parent.Parent.Tag = "SERVER") Then
                        AddFolderToGrid(TargetGrid2, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text, blnTargetgrd)
                    Else
                        AddFolderToGrid(TargetGrid2, PresentNode.Text, PresentNode.Parent.Parent.Text, blnTargetgrd)
                    End If

                ElseIf vID = "2" Then
                    TargetGrid2 = TargetGrid
                    If (PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Or PresentNode.Parent.Parent.Tag = "SERVER") Then
                        AddFolderToGrid(TargetGrid2, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text, blnTargetgrd)
                    Else
                        AddFolderToGrid(TargetGrid2, PresentNode.Text, PresentNode.Parent.Parent.Text, blnTargetgrd)
                    End If
                End If

            ElseIf Not blnIsCancelled AndAlso (Not String.IsNullOrEmpty(strComputerName) AndAlso PresentNode.Tag = "ShareList") Then
                NtfsSecurityReports.ReportHelpers.GetSavedShareFolders(PresentNode.Text, sharesProfiles)
                _profileShares = sharesProfiles
                IsTargetGridMode = blnTargetgrd
                If (blnTargetgrd) Then
                    AddSharesFromProfile(TargetGrid, sharesProfiles)
                Else
                    AddSharesFromProfile(SourceGrid, sharesProfiles)
                End If
            End If

            If (PresentNode.Nodes.Count > 0) Then
                For Each itm In PresentNode.Nodes

                    If Not (itm Is Nothing) Then
                        strTag = String.Empty
                        strTag = itm.Tag
                        ' Children are collected on their tag alone, without the checked test
                        ' applied to PresentNode above, so with blnCollect an unchecked child
                        ' share is still added.
                        If (blnCollect) Then
                            If (Not String.IsNullOrEmpty(strTag)) Then
                                If (strTag.StartsWith("*$^&@")) Then
                                    objShareFolderInfo = New SharedFolderInfo
                                    objShareFolderInfo.SharedFolderName = itm.Text
                                    blnSubFolderVisiblity = objShareFolderInfo.IncludeSubFolders
                                    intLevel = objShareFolderInfo.SubFolderLevel

                                    ' Creates the collection if it is missing before the first
                                    ' child share is added to it.
                                    If CollectedShares Is Nothing Then
                                        CollectedShares = New Collection
                                    End If

                                    If Not CollectedShares.Contains(LCase(itm.Text)) Then
                                        CollectedShares.Add(objShareFolderInfo, LCase(itm.Text))
                                    End If

                                    objShareFolderInfo = Nothing
                                End If

                            End If
                        End If
                        ' Reset for each child so that a previous sibling's tag cannot carry over.
                        strComputerName = String.Empty
                        ' A checked child share is added to a grid here, and again when the
                        ' recursive call treats it as PresentNode. The ListItemPresentBR check in
                        ' AddFolderToGrid stops the second row.
                        If (itm.ImageKey = "checked1" And Not (itm.Tag = "server" Or itm.Tag = "scanserver")) Then
                            strComputerName = itm.Tag
                            If (Not blnIsCancelled) Then
                                If (Not String.IsNullOrEmpty(strComputerName)) Then
                                    If (strComputerName.StartsWith("*$^&@")) Then
                                        Dim vID As Integer = WizardTabs.SelectedTab.Text
                                        If vID = "1" Then
                                            TargetGrid2 = SourceGrid
                                            If (itm.Parent.Parent.Tag = "WKC" Or itm.Parent.Parent.Tag = "DC" Or itm.Parent.Parent.Tag = "SERVER") Then
                                                AddFolderToGrid(TargetGrid2, itm.Text, itm.Parent.Parent.Parent.Text, blnTargetgrd)
                                            Else
                                                AddFolderToGrid(TargetGrid2, itm.Text, itm.Parent.Parent.Text, blnTargetgrd)
                                            End If

                                        ElseIf vID = "2" Then
                                            TargetGrid2 = TargetGrid
                                            If (itm.Parent.Parent.Tag = "WKC" Or itm.Parent.Parent.Tag = "DC" Or itm.Parent.Parent.Tag = "SERVER") Then
                                                AddFolderToGrid(TargetGrid2, itm.Text, itm.Parent.Parent.Parent.Text, blnTargetgrd)
                                            Else
                                                AddFolderToGrid(TargetGrid2, itm.Text, itm.Parent.Parent.Text, blnTargetgrd)
                                            End If
                                        End If

                                    End If

                                End If

                            End If
                        End If
                    End If

                    ' Each recursive call has its own Try, so an exception inside a child's
                    ' subtree is logged there and the loop moves on to the next sibling.
                    SearchSharesSubNodes(itm, blnIsCancelled, blnCollect, blnTargetgrd)

                Next itm
            End If
        Catch ex As Exception
            ' An exception raised while handling this node or its children before the recursive
            ' call ends the loop for the remaining siblings, and is logged here.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "SearchSharesSubNodes")
        End Try

    End Sub

End Class
End Namespace
