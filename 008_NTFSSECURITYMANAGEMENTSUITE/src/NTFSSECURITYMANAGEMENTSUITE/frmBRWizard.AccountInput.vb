' Drives the account-input side of the built-in reports wizard: picking a report sets how many
' steps the wizard has, the domain/server tree tracks checked counts, and the account list is
' loaded from report criteria plus saved custom rows in tbltCustomList. Adding an account
' validates the inputs, adds a tree node keyed by the lowercased DOMAIN\account text and inserts a
' matching row; removing one deletes that row and reselects a neighbour. The Next button
' (cmdCancel) is enabled only while a checked node is found, and cmdOK steps the wizard back.
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by a right-button press in tvwDomServers and read by the NodeMouseClick handler that
    ''' follows, so a right-click never toggles a node's check image or the counters.
    ''' </summary>
    Private _isStatusUpdating As Boolean = False

    Private Sub TrackRightButton(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwDomServers.MouseDown
        ' MouseButtons flags sit in the high word, so dividing by &H100000 gives 1 for Left and 2
        ' for Right; only the Right case arms the flag below.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        _isStatusUpdating = (Button = 2)
    End Sub

    ''' <summary>
    ''' Keeps the wizard's counters in step with a click: _checkedChildCount for leaves,
    ''' _checkedGroupCount for nodes with children, and _criteriaCount for both. tnChkfromsub starts
    ''' at 0 on every call, so a leaf click that leaves the parent unchanged adds only plus or minus
    ''' 1 to _criteriaCount.
    ''' </summary>
    Private Sub ToggleNodeCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwDomServers.NodeMouseClick
        Dim tn As TreeNode
        Dim tnChk As System.Windows.Forms.CheckState
        Dim tnChkfromsub As Short
        tn = eventArgs.Node
        ' A set _isStatusUpdating swallows exactly one click and is then cleared.
        If _isStatusUpdating Then
            _isStatusUpdating = False
            Exit Sub
        End If

        'handles image or any others property appropriately in case of not supported CheckBoxes property

        If tn.ImageKey = "unchecked1" Then
            tn.ImageKey = "checked1"
            tn.SelectedImageKey = "checked1"
        ElseIf tn.ImageKey = "checked1" Then
            tn.ImageKey = "unchecked1"
            tn.SelectedImageKey = "unchecked1"
        End If

        If tn.Checked And Not tn.IsExpanded Then
            tn.Expand()
            tn.Collapse(False)
        End If

        'check suppose the default domain's root node with sub-levels got
        'unchecked... then check started for its nearest child node and so on...
        'if checked node reaches 0 level, it checks the parent node (default domain root node).
        If tn.GetNodeCount(False) = 0 And Not tn.Parent Is Nothing Then
            ' The parent's state is captured before SetParentNode so any change it makes can be
            ' counted as a group gained or lost.
            tnChk = tn.Parent.Checked
            _checkedChildCount = _checkedChildCount + IIf(tn.Checked, 1, -1)
            ReportHelpers.SetParentNode(tn)
            If tnChk <> tn.Parent.Checked Then
                tnChkfromsub = IIf(tn.Parent.Checked, 1, -1)
                _checkedGroupCount = _checkedGroupCount + tnChkfromsub
            End If
        Else
            _checkedGroupCount = _checkedGroupCount + IIf(tn.Checked, 1, -1)
            ' SetChildNodes' return is signed by the new state; if it returns 3 when a group is
            ' checked, the child count rises by 3 and _criteriaCount by 1 + 3 = 4.
            tnChkfromsub = IIf(tn.Checked, 1, -1) * ReportHelpers.SetChildNodes(tn, tn.Checked)
            _checkedChildCount = _checkedChildCount + tnChkfromsub
        End If
        ' These snapshots are taken before the clamping below, so they can hold negative values.
        _lastStep = _checkedGroupCount
        _savedChildCount = _checkedChildCount

        ' A negative count is reset to 0, and _criteriaCount is reset as well before this click's
        ' change is added to it.
        If _checkedGroupCount < 0 Then
            _checkedGroupCount = 0 : _criteriaCount = 0
        End If

        If _checkedChildCount < 0 Then
            _checkedChildCount = 0 : _criteriaCount = 0
        End If

        _criteriaCount = _criteriaCount + IIf(tn.Checked, 1, -1) + tnChkfromsub
        If _criteriaCount < 0 Then _criteriaCount = 0
        cmdCancel.Enabled = HasCheckedLeaf(tvwDomServers)

    End Sub

    ''' <summary>
    ''' Runs ValidateAccountInput with the duplicate check and messages on, and does nothing when it
    ''' fails. The node key is the lowercased DOMAIN\account text, so a later lookup ignores case.
    ''' </summary>
    Private Sub AddAccount(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click

        Dim accountNameInNTFSFormat As String
        Dim objADcon As Object
        Dim tn As TreeNode
        Dim strNodeTag As String

        objADcon = Nothing
        strNodeTag = ""
        If ValidateAccountInput(False, True) = True Then
            accountNameInNTFSFormat = Trim(txtDomName.Text) & "\" & Trim(txtAcctName.Text)

            ' The tag is the first letter of the chosen domain option's text followed by the first
            ' letter of the chosen account type's text. RemoveAccount relies on it being non-empty
            ' to tell user-added nodes from loaded criteria.
            If optDom0.Checked Then
                strNodeTag = Strings.Left(optDom0.Text, 1)
            ElseIf optDom1.Checked Then
                strNodeTag = Strings.Left(optDom1.Text, 1)
            End If

            If optAcctType0.Checked Then
                strNodeTag = strNodeTag & Strings.Left(optAcctType0.Text, 1)
            ElseIf optAcctType1.Checked Then
                strNodeTag = strNodeTag & Strings.Left(optAcctType1.Text, 1)
            ElseIf optAcctType2.Checked Then
                strNodeTag = strNodeTag & Strings.Left(optAcctType2.Text, 1)
            End If

            tn = tvwAccounts.Nodes.Add(LCase$(accountNameInNTFSFormat), accountNameInNTFSFormat)
            tn.Tag = strNodeTag
            tvwAccounts.SelectedNode = tn
            tn.Checked = True
            tn.EnsureVisible()
            ' A synthetic click with no button and zero coordinates lets the selection handler
            ' react to the new node.
            OnServerNodeClicked(tvwAccounts, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tn, System.Windows.Forms.MouseButtons.None, 0, 0, 0))

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objADcon = CreateObject("ADODB.Connection")
                ' If the database cannot be opened, the insert is skipped but the node stays in
                ' the tree; the fields are still cleared below.
                If ReportHelpers.OpenConnection(objADcon, StartupModule.GObj_DataHandler.DbName("Schedule")) = False Then
                    GoTo ResetFields
                End If
                objADcon.Execute("insert into tbltCustomList (ReportID,NodeText,NodeTag) values (" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_reportSelection.ReportKey) & "," & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(accountNameInNTFSFormat) & "," & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strNodeTag) & ")", , mGlob.adExecuteNoRecords)
                ReportHelpers.CloseConnection(objADcon)
            Else
                If ReportHelpers.OpenDBConnectionEx(objADcon, StartupModule.GObj_DataHandler.SingleSQLDbName("Schedule")) = False Then
                    GoTo ResetFields
                End If
                objADcon.Execute("insert into [" & ADConnectionManager.GetSQLTablesName & StartupModule.GObj_DataHandler.GetTableResName("Schedule") & "tbltCustomList] (ReportID,NodeText,NodeTag) values (" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_reportSelection.ReportKey) & "," & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(accountNameInNTFSFormat) & "," & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strNodeTag) & ")", , mGlob.adExecuteNoRecords)
                ReportHelpers.CloseDBConnectionEx(objADcon)
            End If

' Clears every input and the remembered account type in optDom0.Tag, so the next entry starts with
' no option chosen.
ResetFields:
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            txtDomName.Text = ""
            txtAcctName.Text = ""
            optAcctType0.Enabled = True
            optDom0.Tag = ""
            optDom0.Checked = False
            optDom1.Checked = False
            optAcctType0.Checked = False
            optAcctType1.Checked = False
            optAcctType2.Checked = False
        End If
    End Sub

    Private Sub RemoveAccount(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click
        Dim strNextOrPrevNodeKey As String
        Dim strLCaseKey As String

        If tvwAccounts.SelectedNode Is Nothing Then Exit Sub
        ' Nodes loaded from report criteria have an empty tag, so only accounts added in this
        ' dialog can be removed.
        If tvwAccounts.SelectedNode.Tag = "" Then Exit Sub

        ' The neighbour is found before removal so the selection can move to the next node, or to
        ' the previous one when the last node is removed.
        strLCaseKey = tvwAccounts.SelectedNode.Name
        If tvwAccounts.Nodes.Item(strLCaseKey).NextNode Is Nothing Then
            strNextOrPrevNodeKey = tvwAccounts.Nodes.Item(strLCaseKey).PrevNode.Name
        Else
            strNextOrPrevNodeKey = tvwAccounts.Nodes.Item(strLCaseKey).NextNode.Name
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Matches the row by report, a null TaskName and a case-insensitive NodeText, the same
        ' rows LoadAccounts reads back.
        ReportHelpers.DeleteTableRows("tbltCustomList", StartupModule.GObj_DataHandler.DbName("Schedule"), "[ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_reportSelection.ReportKey) & " and [TaskName] is null and lcase([NodeText]) = " & LCase$(NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strLCaseKey)))
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        tvwAccounts.Nodes.RemoveByKey((strLCaseKey))
        tvwAccounts.SelectedNode = tvwAccounts.Nodes.Item(strNextOrPrevNodeKey)
        Call OnServerNodeClicked(tvwAccounts, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwAccounts.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        ' Counts are rebuilt from the tree because the removed node may have been checked.
        Call CountCheckedNodes(Me.tvwAccounts)

        Me.cmdCancel.Enabled = Me.HasCheckedLeaf(Me.tvwAccounts)
    End Sub

    ''' <summary>
    ''' While optDom0 is checked, its Tag remembers the chosen account type: 0 for optAcctType0, 1
    ''' for optAcctType1, and -1 for anything else. EnableAccountTypes restores the choice from it.
    ''' </summary>
    Private Sub SyncAccountTypeFromDomain(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optAcctType2.CheckedChanged, optAcctType1.CheckedChanged, optAcctType0.CheckedChanged
        Dim intIndex As Short

        If eventSender.Checked Then
            intIndex = eventSender.TabIndex
            If optDom0.Checked Then
                optDom0.Tag = IIf(optAcctType0.Checked, 0, IIf(optAcctType1.Checked, 1, -1))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Re-enables the account types when a domain option is picked. For a sender with TabIndex 0
    ''' the remembered type in optDom0.Tag is restored, and "" or -1 clears both options; for any
    ''' other sender optAcctType1 is forced on.
    ''' </summary>
    Private Sub EnableAccountTypes(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDom0.CheckedChanged, optDom1.CheckedChanged
        Dim intIndex As Short

        If eventSender.Checked Then
            intIndex = eventSender.TabIndex
            optAcctType0.Enabled = (intIndex = 58)
            optAcctType1.Enabled = True
            If intIndex = 0 Then
                If CStr(optDom0.Tag) = "" Or CStr(optDom0.Tag) = "-1" Then
                    optAcctType0.Checked = False
                    optAcctType1.Checked = False
                Else
                    If optDom0.Tag = 0 Then optAcctType0.Checked = True
                    If optDom0.Tag = 1 Then optAcctType1.Checked = True
                End If
            Else
                optAcctType1.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Goes back one step. When the wizard was opened from the action pane, the label shows one
    ''' step fewer: with _currentStep 3 and _maxStep 4 it reads "Step 2 of 3". The Next button is
    ''' then re-enabled and ToggleFrames shows the matching frame.
    ''' </summary>
    Private Sub GoToPreviousStep(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        HintToolTip.RemoveAll()
        StatusToolTip.RemoveAll()

        If _currentStep = _maxStep Then
            _currentStep = _currentStep - 1
        Else
            _currentStep = _currentStep - 1
        End If
        If IsInputFromActionPane Then
            Me.lblInfo.Text = "Step " & (_currentStep - 1) & " of " & _maxStep - 1
        Else
            Me.lblInfo.Text = "Step " & _currentStep & " of " & _maxStep
        End If

        Me.cmdCancel.Text = "&Next"
        Me.cmdCancel.Enabled = True
        Me.ToggleFrames()
    End Sub

    Private Sub ConfirmClose(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click

        ' From step 2 onward the user must confirm, with No as the default button; earlier steps
        ' close at once. Either way IsDialogCancelled is set before Close so the caller sees a
        ' cancel.
        If _currentStep >= 2 Then
            If MsgBox("Are you sure you want to close the Built-in Reports Wizard?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, mVariables.GStr_MsgCap) = MsgBoxResult.Yes Then
                _reportSelection.IsDialogCancelled = True
                Me.Close()
            End If
        Else
            _reportSelection.IsDialogCancelled = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Checks, in order: a domain option is chosen, the domain name is non-empty with no backslash,
    ''' the account name is too, and an account type is chosen. In the default mode Next is disabled
    ''' first, so any early exit leaves it off, and at least one checked account node is also
    ''' required; the other mode runs the duplicate checks instead.
    ''' </summary>
    Private Function ValidateAccountInput(Optional ByVal blnOnlyCheckAcctFields As Boolean = True, Optional ByVal blnShowMsg As Boolean = False) As Boolean

        Dim intOpt As Short

        ValidateAccountInput = False

        If blnOnlyCheckAcctFields Then
            Me.cmdCancel.Enabled = False
        End If

        If Me.optDom0.Checked Then
            intOpt = 0
        ElseIf Me.optDom1.Checked = False Then
            intOpt = 2
        Else
            intOpt = 1
        End If

        If intOpt > 1 Then
            If blnShowMsg Then
                MsgBox("Please select either Domain or Server option", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            End If
            Exit Function
        End If

        If Len(Trim(txtDomName.Text)) = 0 Then
            If blnShowMsg Then
                MsgBox(IIf(optDom0.Checked, "Domain", "Server") & " name cannot be empty", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                txtDomName.Focus()
            End If
            Exit Function
        End If

        If InStr(Trim(txtDomName.Text), "\") Then
            If blnShowMsg Then
                MsgBox("Invalid '\' character in " & IIf(optDom0.Checked, "Domain", "Server") & " name", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                txtDomName.Focus()
            End If
            Exit Function
        End If

        If Len(Trim(txtAcctName.Text)) = 0 Then
            If blnShowMsg Then
                MsgBox("Account name cannot be empty", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                txtAcctName.Focus()
            End If
            Exit Function
        End If

        If InStr(Trim(txtAcctName.Text), "\") Then
            If blnShowMsg Then
                MsgBox("Invalid '\' character in account name", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                txtAcctName.Focus()
            End If
            Exit Function
        End If

        If optAcctType0.Checked Then
            intOpt = 0
        ElseIf Me.optAcctType1.Checked Then
            intOpt = 1
        ElseIf Me.optAcctType2.Checked Then
            intOpt = 2
        Else
            intOpt = 3
        End If

        If intOpt > 2 Then
            If blnShowMsg Then
                MsgBox("Please select an account type", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            End If
            Exit Function
        End If
        'dupe chk
        If blnOnlyCheckAcctFields = False Then
            ' A missing key makes Nodes.Item return Nothing, so reading .Text raises an error that
            ' Resume Next records in Err; an error here means the name is not yet in the list.
            On Error Resume Next
            Err.Clear()
            Dim strDupeChk1 As String
            strDupeChk1 = tvwAccounts.Nodes.Item(Trim$(LCase$(txtAcctName.Text))).Text
            If Err.Number Then
                GoTo CheckQualifiedName
            End If
            If blnShowMsg Then
                MsgBox("The specified account name already exists in the list", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            End If
            Exit Function
' The second lookup tries the lowercased DOMAIN\account key, the form AddAccount uses for new
' nodes.
CheckQualifiedName:
            Err.Clear()
            strDupeChk1 = Trim$(txtDomName.Text) & "\" & Trim$(txtAcctName.Text)
            strDupeChk1 = tvwAccounts.Nodes.Item(LCase$(strDupeChk1)).Text
            If Err.Number = 0 Then
                If blnShowMsg Then
                    MsgBox("The specified account name already exists in the list", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                End If
                Exit Function
            End If
        End If
        On Error GoTo 0

        If blnOnlyCheckAcctFields Then
            ' If no node is checked the loop leaves intOpt equal to the node count, for example 3
            ' with three nodes, which is past the last index 2, so validation fails.
            For intOpt = 0 To tvwAccounts.Nodes.Count - 1
                If tvwAccounts.Nodes.Item(intOpt).Checked Then Exit For
            Next
            If intOpt > tvwAccounts.Nodes.Count - 1 Then
                Exit Function
            End If
        End If
        ValidateAccountInput = True
    End Function

    Public Sub New()
        MyBase.New()

        Updater = New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Starting with _isLoading set makes the first report selection act as a fresh load.
        _isLoading = True
    End Sub

    ''' <summary>
    ''' Rebuilds tvwAccounts. Report criteria become untagged nodes that cannot be removed, then
    ''' saved custom rows for this report with a null TaskName are added with their stored tags.
    ''' Keys are lowercased text, matching AddAccount. The first node is checked at the end.
    ''' </summary>
    Private Sub LoadAccounts()
        Dim intIncr As Short
        Dim objRpt As Object
        Dim strAcc() As String

        Dim objADCon, objRs As Object
        Dim tnX As TreeNode

        objADCon = Nothing
        objRs = Nothing

        tvwAccounts.Nodes.Clear()

        objRpt = New NTFSAuditorManager.Reports()
        objRpt.GObj_DataHandler = StartupModule.GObj_DataHandler
        ' The data handler's tab name is set to this report before the criteria are read.
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-" & _reportSelection.ReportKey

        strAcc = VB6.CopyArray(objRpt.GetCriteria2)

        For intIncr = 0 To UBound(strAcc)
            tnX = tvwAccounts.Nodes.Add(LCase$(strAcc(intIncr)), strAcc(intIncr))
            tnX.Tag = ""
        Next
        strAcc = Nothing
        objADCon = CreateObject("ADODB.Connection")
        objRs = CreateObject("ADODB.Recordset")

        ReportHelpers.OpenConnection(objADCon, StartupModule.GObj_DataHandler.DbName("Schedule"))
        ' 3 is ADO's client-side cursor location.
        objRs.CursorLocation = 3
        ReportHelpers.OpenRecordSet(objRs, "Select * from tbltCustomList where [ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_reportSelection.ReportKey) & " and  [TaskName] is null", objADCon, ReportHelpers.CursorTypes.adOpenDynamic, ReportHelpers.LockTypes.adLockPessimistic)

        While Not objRs.EOF
            tnX = tvwAccounts.Nodes.Add(LCase(objRs("NodeText").value), objRs("NodeText").Value)
            tnX.Tag = objRs("NodeTag").Value
            objRs.MoveNext()
        End While
        ReportHelpers.CloseRecordset(objRs, True)
        ReportHelpers.CloseConnection(objADCon)

        tvwAccounts.Nodes.Item(0).Checked = True
        objRpt = Nothing
    End Sub

    Private Sub OnReportSelected(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwBuiltinReports.AfterSelect
        Dim Node As System.Windows.Forms.TreeNode = eventArgs.Node
        _reportSelection.ReportName = Node.Text
        _reportSelection.ReportKey = Node.Name

        ' _isLoading is set only when a different report is chosen; selecting the same report
        ' again clears it.
        If _previousReportKey <> tvwBuiltinReports.SelectedNode.Name Then
            _isLoading = True

            _previousReportKey = tvwBuiltinReports.SelectedNode.Name
        Else
            _isLoading = False

        End If

        Dim intRptKeyVal As Integer

        ' The step count comes from the number in the key: "Report150" gives 150, so 4 steps.
        ' Below 100 gives 3, 101 to 199 gives 4, 221 to 299 gives 5, 201 to 220 gives 3, and
        ' anything else (100, 200, 300 and up) gives 2. An empty key leaves 0, so 3 steps.
        If _reportSelection.ReportKey <> "" Then intRptKeyVal = Replace(_reportSelection.ReportKey, "Report", "")
        If intRptKeyVal < 100 Then
            _maxStep = 3
        ElseIf intRptKeyVal > 100 And intRptKeyVal < 200 Then
            _maxStep = 4
        ElseIf intRptKeyVal > 200 And intRptKeyVal < 300 Then
            If intRptKeyVal > 220 Then
                _maxStep = 5
            Else
                _maxStep = 3
            End If
        Else
            _maxStep = 2
        End If

        Me.lblInfo.Text = "Step " & _currentStep & " of " & _maxStep

        Call UpdateStepCaption()
        ' Only nodes with the "Report" image enable Next; other nodes are groups whose description
        ' asks the user to pick a child report.
        If Node.ImageKey = "Report" Then
            Me.lblDescription.Text = Space(13) & Node.Tag
            Me.Text = "Built-in Reports - " & Node.Text
            Me.cmdCancel.Enabled = True
            _reportSelection.ReportName = Node.Text
            _reportSelection.ReportKey = Node.Name
        Else
            Me.lblDescription.Text = Space(13) & Node.Text & vbCrLf & "        ......Select any of the child reports to proceed"
            Me.cmdCancel.Enabled = False
            Me.Text = "Built-in Reports"
        End If
    End Sub

    ''' <summary>
    ''' Uppercases each typed character in place; a character with code 0 is marked as handled.
    ''' </summary>
    Private Sub UppercaseKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        KeyAscii = Asc(UCase(Chr(KeyAscii)))
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as a top-level node shows the "checked1" image; otherwise
    ''' HasCheckedNode searches that node's subtree and sets the ByRef result. It reads image keys,
    ''' not the Checked property.
    ''' </summary>
    Private Function HasCheckedLeaf(ByRef tvw As Object) As Boolean
        HasCheckedLeaf = False

        For Each tn As TreeNode In tvw.nodes
            If tn.ImageKey = "checked1" AndAlso Not (tn.ImageKey = "domainerror" Or tn.ImageKey = "computererror") Then HasCheckedLeaf = True : Exit Function
            HasCheckedNode(tn, HasCheckedLeaf) : If HasCheckedLeaf Then Exit Function
        Next

    End Function

End Class

End Namespace
