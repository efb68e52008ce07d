' Drives the step-by-step navigation of the replace-permissions wizard form and gathers its
' selections. Next and Back clicks validate the current step, move _currentStep up or down, and
' then call ToggleFrames. ToggleFrames shows the panel for that step and, once _currentStep
' reaches _domainIndex, relabels the forward button to Finish. The Finish work itself runs on the
' following forward click. Tree helpers walk a TreeView depth-first, sharing a ByRef flag or
' counter with their recursive partners so a search stops at the first answer. The
' CollectSelectedShares variants read marked top-level share nodes into _pathCollection and
' PermissionsGrid, and hand each node on to SearchSharesSubNodes.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSECURITYMANAGEMENTSUITE.clsPermissionManagerDef


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits System.Windows.Forms.Form

#Region "Module Level Declaration"

#End Region

    ''' <summary>
    ''' Runs any pending Finish work, then shows the panel for _currentStep, so callers change
    ''' _currentStep first and call this afterwards. The Finish block fires only when the forward
    ''' button already reads "&amp;Finish", which this method sets at its end. For _domainIndex 4,
    ''' the click that moves from step 3 to 4 relabels the button, and the next click, which leaves
    ''' the step at 4, saves or builds the report.
    ''' </summary>
    Public Sub ToggleFrames()

        Dim strReportKey As String
        Dim strTimePeriod As String
        Dim strSearchName As String
        Dim strAccountOrGroup As String
        Dim intReportId As Short
        Dim intExecutionLogId As Short
        Dim colAccountOrGroup As List(Of String)

        strSearchName = ""
        strTimePeriod = ""
        intExecutionLogId = 0
        colAccountOrGroup = New List(Of String)()
        Dim hshTimePeriod As New Dictionary(Of String, List(Of String))

        Dim strTargetN As String

        Try
            ' 255 lies between 200 and 300, so the Finish block below is always entered;
            ' intReportId is then overwritten from the report key.
            intReportId = 255
            If intReportId > 200 And intReportId < 300 Then
                strTargetN = Me.TargetTextBox.Text.Trim

                ' A loaded search is saved again and flagged as a search report. Each of the three
                ' Finish cases first disables the forward button and hides Advanced and Help.
                If Me.CancelButton.Text = "&Finish" And Me.IsSearchLoaded Then
                    Me.CancelButton.Enabled = False
                    Me.AdvancedButton.Visible = False
                    Me.HelpButton.Visible = False
                    SaveSearch(False, strTargetN)
                    Me._searchInfo.IsSearchReport = True
                ElseIf Me.CancelButton.Text = "&Finish" Then
                    ' With an empty target name the report is built under the placeholder name and
                    ' the form closes with DialogResult.Yes; only this case closes the form, while
                    ' the other two leave it open.
                    If String.IsNullOrEmpty(strTargetN) Then
                        strTargetN = "<New search(unsaved)>"
                        Me.CancelButton.Enabled = False
                        Me.AdvancedButton.Visible = False
                        Me.HelpButton.Visible = False
                        PrepareFolderPermissionsReport(REPORT_ID, PermissionsGrid, PermissionTree, strTargetN)
                        Me.DialogResult = System.Windows.Forms.DialogResult.Yes
                        Me.Close()
                    Else
                        Me.CancelButton.Enabled = False
                        Me.AdvancedButton.Visible = False
                        Me.HelpButton.Visible = False
                        SaveSearch(False, strTargetN)
                    End If
                End If
            End If
            UpdateWizardBanner()

            If Me._permissionManagerInfo.ReportKey <> "" Then
                ' The key's "Report" text is removed and the rest converted to Short, so
                ' "Report12" gives 12; a remainder that is not a number raises, and the Catch logs
                ' it before any panel is switched.
                intReportId = Replace(Me._permissionManagerInfo.ReportKey, "Report", "")
            End If

            ' Each step makes its own panel visible, hides the other panels it lists, and uses
            ' BringToFront to place its panel above overlapping ones; a step value outside 1 to 4
            ' leaves the panels as they were.
            If _currentStep = 1 Then
                Me.OptionsPanel.Visible = True
                Me.FolderPanel.Visible = False
                Me.SummaryPanel.Visible = False
                Me.AccountsPanel.Visible = False
                Me.TargetPanel.Visible = False
                Me.ListPanel.Visible = False

                Me.OptionsPanel.BringToFront()
                Me.AdvancedButton.Visible = False
                Me.HelpButton.Visible = False
            ElseIf _currentStep = 2 Then
                Me.SummaryPanel.Visible = True
                Me.OptionsPanel.Visible = False
                Me.FolderPanel.Visible = False
                Me.TargetPanel.Visible = False
                Me.ListPanel.Visible = False
                Me.SummaryPanel.BringToFront()

                Me.AdvancedButton.Visible = False
                Me.HelpButton.Visible = False
                ' No destination row is left selected when this step's panel opens.
                AccountsGrid.ClearSelection()

            ElseIf _currentStep = 3 Then
                ' The template name and description (optional), which Finish reads.
                Me.TargetPanel.Visible = True
                Me.OptionsPanel.Visible = False
                Me.SummaryPanel.Visible = False
                Me.ListPanel.Visible = False
                Me.TargetPanel.BringToFront()
            ElseIf _currentStep = 4 Then
                ' The summary is loaded before the list panel is made visible, so the panel
                ' appears already filled.
                LoadSelectionSummary()
                Me.ListPanel.Visible = True
                Me.OptionsPanel.Visible = False
                Me.FolderPanel.Visible = False
                Me.SummaryPanel.Visible = False
                Me.TargetPanel.Visible = False
                Me.ListPanel.BringToFront()
            End If

            ' On the last step both buttons are relabelled; OnBackClicked resets the forward
            ' button to "&Next" when the user steps back.
            If _currentStep = _domainIndex Then
                Me.CancelButton.Text = "&Finish"
                Me.NextButton.Text = "&Close"
            End If

        Catch ex As Exception
            ' Any failure in this method is logged with the VB Err values, which the Catch fills
            ' from the exception, and is not rethrown.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
            "NTFSMANAGER-Main-frmReplacePermissionWizard", "ToggleFrames")
        End Try

    End Sub

    ''' <summary>
    '''Handles the Next and Finish button
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>

    Private Sub OnNextClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton.Click
        ' Forward button handler: validates the current step, turns Enter in the folder path box
        ' into an Add Folder action, and otherwise advances _currentStep by one up to _domainIndex
        ' and redraws via ToggleFrames. A runtime error jumps to ErrorHandler, and an error raised
        ' before the step change leaves the step unchanged.
        Dim strPerResult As String
        On Error GoTo ErrorHandler
        Dim viewState As Object = Nothing

        ' Tooltips from the current step are cleared first, even when validation then stops the
        ' move.
        HelpToolTip.RemoveAll()
        StatusToolTip.RemoveAll()

        '-----------------Validations
        If _currentStep = 1 Then

            ' Exactly one row in PermissionsGrid refuses the move, except when focus is in
            ' txtFolderPath with non-blank text, so a typed path can still reach the Add Folder
            ' handling below.
            If Me.PermissionsGrid.Rows.Count = 1 AndAlso Not (Me.ActiveControl IsNot Nothing AndAlso LCase(Me.ActiveControl.Name) = "txtfolderpath" AndAlso Len(Trim(txtFolderPath.Text)) > 0) Then
                MessageBox.Show("Add at least one shared folder/file", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

        ElseIf _currentStep = 2 Then

            If String.IsNullOrWhiteSpace(Me.SearchTextBox.Text.Trim) Then
                MsgBox("Enter a user/group account to copy permissions From", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                Exit Sub
            End If

            ' ValidateAccountInput returning False ends the click with no further message from
            ' this handler.
            If ValidateAccountInput() Then
                If Me.AccountsGrid.Rows.Count <> 0 Then
                    'Check wheterThe Source accont existis in the destination account
                    Dim item As System.Windows.Forms.DataGridViewRow
                    ' The source account in SearchTextBox is compared with column 0 of every
                    ' destination row, ignoring case, so "Admins" and "ADMINS" count as the same
                    ' account.
                    For Each item In Me.AccountsGrid.Rows
                        If String.Equals(item.Cells(0).Value, Me.SearchTextBox.Text.Trim, StringComparison.InvariantCultureIgnoreCase) Then
                            MsgBox("Source account must not be included in the destination account list.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                            Exit Sub
                        End If
                    Next
                End If
                ' This count check runs after the duplicate scan, so with a single row that
                ' matches the source, the duplicate message is shown instead.
                If Me.AccountsGrid.Rows.Count = 1 Then
                    MessageBox.Show("Add at least one account to Copy permissions To", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Else
                Return
            End If
        End If

        ' If the user hits Enter after filling the Add Folder, then handle the additional click event
        If Me.ActiveControl IsNot Nothing Then
            ' A non-empty path with focus in the folder box becomes an Add Folder click, and the
            ' step does not advance. An empty box falls through to the normal move forward. On
            ' step 1 the folder count check lets a typed path reach this point.
            If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
                If Len(Trim(txtFolderPath.Text)) = 0 Then
                Else
                    Call AddFolderFromPath(Me.cmdAddFolder, New System.EventArgs())
                    Exit Sub
                End If
            End If
        End If
        ' The step never passes _domainIndex; on the last step a forward click keeps the step and
        ' lets ToggleFrames run the Finish work.
        If _currentStep < _domainIndex Then
            _currentStep = _currentStep + 1
        End If
        ' Any forward move re-enables Back, which OnBackClicked disables again on step 1.
        Me.SelectAllButton.Enabled = True

        ToggleFrames()
        Exit Sub

ErrorHandler:
        ' Logged under the name cmdNext_Click; no step change or redraw follows the error.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
        "NTFSMANAGER-Main-frmReplacePermissionWizard", "cmdNext_Click")

    End Sub

    ''' <summary>
    ''' Returns True if any checked node anywhere in the tree has the text "Advanced Permissions",
    ''' compared without case. Top-level nodes are tested here, then each is handed to
    ''' FindAdvancedPermission, which tests it again along with its descendants and shares the ByRef
    ''' flag, so both loops stop at the first hit.
    ''' </summary>
    Private Function IsAdvancedPermissionChecked(trv As TreeView) As Boolean
        Dim blnHasAdvancedPer As Boolean = False
        For Each tvwTreeNode As TreeNode In trv.Nodes
            If tvwTreeNode.Checked Then
                ' A checked top-level node with any other text does not end the search; its
                ' descendants are still searched below.
                If Not String.Equals(tvwTreeNode.Text, "Advanced Permissions", StringComparison.InvariantCultureIgnoreCase) Then
                Else
                    blnHasAdvancedPer = True
                    Exit For
                End If
            End If
            FindAdvancedPermission(tvwTreeNode, blnHasAdvancedPer)
            If blnHasAdvancedPer Then
                Exit For
            End If
        Next
        Return blnHasAdvancedPer
    End Function

    ''' <summary>
    ''' Depth-first pre-order search: a node is tested before its children, and unchecked nodes are
    ''' still descended into, so a checked match under an unchecked parent is found. The flag is
    ''' only ever set here, never cleared, so it must start False.
    ''' </summary>
    Private Sub FindAdvancedPermission(trvNode As TreeNode, ByRef blnHasAdvancedPer As Boolean)
        Dim trvChildNode As TreeNode
        If trvNode.Checked Then
            Dim blnchk = trvNode.Checked
            If String.Equals(trvNode.Text, "Advanced Permissions", StringComparison.InvariantCultureIgnoreCase) Then
                blnHasAdvancedPer = True
                Exit Sub
            End If
        End If
        For Each trvChildNode In trvNode.Nodes
            FindAdvancedPermission(trvChildNode, blnHasAdvancedPer)
            If blnHasAdvancedPer Then
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True once two checked nodes are found anywhere in the tree. A checked top-level node
    ''' is counted here, and SinglemostNode counts only its descendants, so it is not counted twice.
    ''' An unchecked one goes to CountCheckedNodes, which tests it and its descendants. Example:
    ''' unchecked top node A with one checked child, then checked top node B, gives 1 after A and 2
    ''' at B, so True.
    ''' </summary>
    Private Function HasMultipleCheckedNodes(trv As TreeView) As Boolean
        Dim i As Integer = 0
        Dim blnMoreThanOneNode As Boolean = False
        For Each tvwTreeNode As TreeNode In trv.Nodes
            If tvwTreeNode.Checked Then
                i = i + 1
                SinglemostNode(tvwTreeNode, i)
            Else
                CountCheckedNodes(tvwTreeNode, i)
            End If
            If i > 1 Then
                blnMoreThanOneNode = True
                Exit For
            End If
        Next
        Return blnMoreThanOneNode
    End Function
    ''' <summary>
    ''' Counts checked descendants of a node the caller has already counted, stopping as soon as the
    ''' shared count exceeds 1.
    ''' </summary>
    Private Sub SinglemostNode(trvNode As TreeNode, ByRef i As Integer)
        For Each trvChildNode As TreeNode In trvNode.Nodes
            CountCheckedNodes(trvChildNode, i)
            If i > 1 Then
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds one for this node if checked, then recurses into its children. The early exit once the
    ''' count passes 1 leaves a lower bound, which is all the caller's more-than-one test needs.
    ''' </summary>
    Private Sub CountCheckedNodes(trvNode As TreeNode, ByRef i As Integer)

        If trvNode.Checked Then
            i = i + 1
        End If

        For Each trvChildNode As TreeNode In trvNode.Nodes
            CountCheckedNodes(trvChildNode, i)
            If i > 1 Then
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns True if any node in the tree is checked; a checked top-level node ends the loop
    ''' without descending.
    ''' </summary>
    Private Function HasAnyCheckedNode(ByRef trv As TreeView) As Boolean
        Dim blnHasChecked As Boolean = False
        For Each tvwTreeNode As TreeNode In trv.Nodes
            If tvwTreeNode.Checked Then
                blnHasChecked = True
                Exit For
            End If
            FindCheckedNode(tvwTreeNode, blnHasChecked)
            If blnHasChecked Then
                Exit For
            End If
        Next
        Return blnHasChecked
    End Function
    ''' <summary>
    ''' A checked node sets the flag without visiting its children, since one checked node is
    ''' enough; only unchecked nodes are searched deeper.
    ''' </summary>
    Private Sub FindCheckedNode(trvNode As TreeNode, ByRef blnHasChecked As Boolean)
        If trvNode.Checked Then
            blnHasChecked = True
        Else
            Dim trvChildNode As TreeNode
            For Each trvChildNode In trvNode.Nodes
                FindCheckedNode(trvChildNode, blnHasChecked)
                If blnHasChecked Then
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Back button handler: clears tooltips, moves _currentStep down by one and disables Back on
    ''' step 1. It also resets the forward button to an enabled "&amp;Next", so leaving the last
    ''' step drops the Finish label before ToggleFrames redraws.
    ''' </summary>
    Private Sub OnBackClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SelectAllButton.Click

        HelpToolTip.RemoveAll()
        StatusToolTip.RemoveAll()

        If _currentStep = _domainIndex Then
            _currentStep = _currentStep - 1
        Else
            _currentStep = _currentStep - 1
        End If
        If _currentStep = 1 Then
            Me.SelectAllButton.Enabled = False
        End If
        Me.CancelButton.Text = "&Next"
        Me.CancelButton.Enabled = True
        ToggleFrames()

    End Sub

    ''' <summary>
    ''' Walks only the top-level nodes of trvShareFolder and passes each to SearchSharesSubNodes.
    ''' With blnCollect, a node whose ImageKey is "checked1" and whose Tag is exactly "#SHARE#" adds
    ''' a SharedFolderInfo named by its text to _pathCollection. The entry is keyed by the
    ''' lowercased text, so names differing only in case are kept once. Errors are logged as
    ''' CollectSelectedShares and end the walk.
    ''' </summary>
    Public Sub CollectSelectedShares_t(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strTagName As String = String.Empty
        Dim strFieldValue As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim lngSubFolderLevel As Integer = 0

        Try

            For Each trvTopNode As TreeNode In trvShareFolder.Nodes
                If Not trvTopNode Is Nothing And trvTopNode.ImageKey = "checked1" Then
                    strFieldValue = CStr(trvTopNode.Tag)
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(strFieldValue) Then
                            If strFieldValue = "#SHARE#" Then
                                Dim objSharedFolderInfo As New SharedFolderInfo
                                objSharedFolderInfo.SharedFolderName = trvTopNode.Text
                                blnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                                lngSubFolderLevel = objSharedFolderInfo.SubFolderLevel

                                If _pathCollection.Contains(LCase(trvTopNode.Text)) = False Then
                                    _pathCollection.Add(objSharedFolderInfo, LCase(trvTopNode.Text))
                                End If
                                objSharedFolderInfo = Nothing
                            End If
                        End If
                    End If
                End If

                ' Unless blnIsCanelled is True, a checked node whose Tag begins with the prefix is
                ' added to PermissionsGrid. The third argument is the text of the node two levels
                ' up, or three levels up when that grandparent's Tag is "WKC" or "DC".
                If trvTopNode.Checked Then
                    strTagName = CStr(trvTopNode.Tag)
                    If blnIsCanelled = False Then
                        If Not String.IsNullOrEmpty(strTagName) Then
                            If strTagName.StartsWith("*$^&@") Then
                                Dim strTemp As String = strTagName.Replace("*$^&@", "").Trim
                                If trvTopNode.Parent.Parent.Tag = "WKC" Or trvTopNode.Parent.Parent.Tag = "DC" Then
                                    Me.AddSharedFolderToGrid(PermissionsGrid, trvTopNode.Text, trvTopNode.Parent.Parent.Parent.Text)
                                Else
                                    Me.AddSharedFolderToGrid(PermissionsGrid, trvTopNode.Text, trvTopNode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                End If
                SearchSharesSubNodes(trvTopNode, blnIsCanelled, blnCollect)
            Next
        Catch exp As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
            "NTFSMANAGER-Main-frmReplacePermissionWizard", "CollectSelectedShares")
        End Try

    End Sub

    ''' <summary>
    ''' Same walk as CollectSelectedShares_t with three differences: collection ignores ImageKey, it
    ''' takes nodes whose Tag begins with the prefix instead of "#SHARE#", and the grid entry always
    ''' uses the grandparent's text.
    ''' </summary>
    Public Sub CollectSelectedShares1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strTagName As String = String.Empty
        Dim strFieldValue As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim lngSubFolderLevel As Integer = 0

        Try

            For Each trvTopNode As TreeNode In trvShareFolder.Nodes
                If Not trvTopNode Is Nothing Then
                    strFieldValue = CStr(trvTopNode.Tag)
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(strFieldValue) Then
                            If strFieldValue.StartsWith("*$^&@") Then
                                Dim objSharedFolderInfo As New SharedFolderInfo
                                objSharedFolderInfo.SharedFolderName = trvTopNode.Text
                                blnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                                lngSubFolderLevel = objSharedFolderInfo.SubFolderLevel

                                If _pathCollection.Contains(LCase(trvTopNode.Text)) = False Then
                                    _pathCollection.Add(objSharedFolderInfo, LCase(trvTopNode.Text))
                                End If
                                objSharedFolderInfo = Nothing
                            End If
                        End If
                    End If
                End If

                If trvTopNode.Checked Then
                    strTagName = CStr(trvTopNode.Tag)
                    If blnIsCanelled = False Then
                        If Not String.IsNullOrEmpty(strTagName) Then
                            If strTagName.StartsWith("*$^&@") Then
                                Me.AddSharedFolderToGrid(PermissionsGrid, trvTopNode.Text, trvTopNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                End If
                SearchSharesSubNodes(trvTopNode, blnIsCanelled, blnCollect)

            Next
        Catch exp As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
            "NTFSMANAGER-Main-frmReplacePermissionWizard", "CollectSelectedShares")
        End Try

    End Sub

    ''' <summary>
    ''' Same walk as CollectSelectedShares_t, except that both collection and the grid entry require
    ''' ImageKey "checked1" and skip nodes tagged "server" or "scanserver". The grid entry therefore
    ''' no longer depends on the node's Checked state.
    ''' </summary>
    Public Sub CollectSelectedShares34(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strTagName As String = String.Empty
        Dim strFieldValue As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim lngSubFolderLevel As Integer = 0

        Try

            For Each trvTopNode As TreeNode In trvShareFolder.Nodes
                If Not trvTopNode Is Nothing And trvTopNode.ImageKey = "checked1" And Not (trvTopNode.Tag = "server" Or trvTopNode.Tag = "scanserver") Then
                    strFieldValue = CStr(trvTopNode.Tag)
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(strFieldValue) Then
                            If strFieldValue = "#SHARE#" Then
                                Dim objSharedFolderInfo As New SharedFolderInfo
                                objSharedFolderInfo.SharedFolderName = trvTopNode.Text
                                blnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                                lngSubFolderLevel = objSharedFolderInfo.SubFolderLevel

                                If _pathCollection.Contains(LCase(trvTopNode.Text)) = False Then
                                    _pathCollection.Add(objSharedFolderInfo, LCase(trvTopNode.Text))
                                End If
                                objSharedFolderInfo = Nothing
                            End If
                        End If
                    End If
                End If

                If trvTopNode.ImageKey = "checked1" And Not (trvTopNode.Tag = "server" Or trvTopNode.Tag = "scanserver") Then
                    strTagName = CStr(trvTopNode.Tag)
                    If blnIsCanelled = False Then
                        If Not String.IsNullOrEmpty(strTagName) Then
                            If strTagName.StartsWith("*$^&@") Then
                                Dim strTemp As String = strTagName.Replace("*$^&@", "").Trim
                                If trvTopNode.Parent.Parent.Tag = "WKC" Or trvTopNode.Parent.Parent.Tag = "DC" Then
                                    Me.AddSharedFolderToGrid(PermissionsGrid, trvTopNode.Text, trvTopNode.Parent.Parent.Parent.Text)
                                Else
                                    Me.AddSharedFolderToGrid(PermissionsGrid, trvTopNode.Text, trvTopNode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                End If
                SearchSharesSubNodes(trvTopNode, blnIsCanelled, blnCollect)
            Next
        Catch exp As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
            "NTFSMANAGER-Main-frmReplacePermissionWizard", "CollectSelectedShares")
        End Try

    End Sub
    ''' <summary>
    ''' Like CollectSelectedShares34, with "SERVER" added to the grandparent tags that make the grid
    ''' entry take the great-grandparent's text, and with the first grid row selected after the
    ''' walk.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strTagName As String = String.Empty
        Dim strFieldValue As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim lngSubFolderLevel As Integer = 0

        Try

            For Each trvTopNode As TreeNode In trvShareFolder.Nodes
                If Not trvTopNode Is Nothing And trvTopNode.ImageKey = "checked1" And Not (trvTopNode.Tag = "server" Or trvTopNode.Tag = "scanserver") Then
                    strFieldValue = CStr(trvTopNode.Tag)
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(strFieldValue) Then
                            If strFieldValue = "#SHARE#" Then
                                Dim objSharedFolderInfo As New SharedFolderInfo
                                objSharedFolderInfo.SharedFolderName = trvTopNode.Text
                                blnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                                lngSubFolderLevel = objSharedFolderInfo.SubFolderLevel

                                If _pathCollection.Contains(LCase(trvTopNode.Text)) = False Then
                                    _pathCollection.Add(objSharedFolderInfo, LCase(trvTopNode.Text))
                                End If
                                objSharedFolderInfo = Nothing
                            End If
                        End If
                    End If
                End If

                If trvTopNode.ImageKey = "checked1" And Not (trvTopNode.Tag = "server" Or trvTopNode.Tag = "scanserver") Then
                    strTagName = CStr(trvTopNode.Tag)
                    If blnIsCanelled = False Then
                        If Not String.IsNullOrEmpty(strTagName) Then
                            If strTagName.StartsWith("*$^&@") Then
                                If trvTopNode.Parent.Parent.Tag = "WKC" Or trvTopNode.Parent.Parent.Tag = "DC" Or _
                               trvTopNode.Parent.Parent.Tag = "SERVER" Then
                                    Me.AddSharedFolderToGrid(PermissionsGrid, trvTopNode.Text, trvTopNode.Parent.Parent.Parent.Text)
                                Else
                                    Me.AddSharedFolderToGrid(PermissionsGrid, trvTopNode.Text, trvTopNode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                End If
                SearchSharesSubNodes(trvTopNode, blnIsCanelled, blnCollect)
            Next
            ' Selecting row 0 after the walk leaves a row selected whenever the grid has any rows,
            ' including rows that were present before this call.
            If PermissionsGrid.Rows.Count > 0 Then
                PermissionsGrid.Rows(0).Selected = True
            End If
        Catch exp As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, _
            "NTFSMANAGER-Main-frmReplacePermissionWizard", "CollectSelectedShares")
        End Try

    End Sub

End Class
End Namespace
