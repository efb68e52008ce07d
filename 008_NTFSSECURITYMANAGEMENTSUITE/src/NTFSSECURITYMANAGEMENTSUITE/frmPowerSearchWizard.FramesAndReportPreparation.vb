' Drives the power search wizard's panels and turns its choices into report settings. ToggleFrames
' shows the panel for the current step and the DACL, SACL or ACL mode held in ACEOption. When the
' cancel button already reads "&Finish", ToggleFrames saves the search and closes the form.
' PrepareFolderPermissionsReport reads the folder and account grids plus many checkboxes and radio
' buttons into _reportSelection, and in SACL mode also into _auditSelection. SaveSharedFolders
' replaces a report's rows in tblSharedFoldersList with the checked items of a ListView through
' ADO.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region " Variables "

#End Region

#Region " Wizard UI procedure "

    ''' <summary>
    ''' Runs on each wizard move: it first finishes the wizard if the button already says
    ''' "&amp;Finish", then shows the panel for _currentStep and ACEOption, and at _lastStep
    ''' relabels the button so the next call saves and closes. Any exception is logged and the form
    ''' stays open.
    ''' </summary>
    Public Overloads Sub ToggleFrames()

        Dim Item As System.Windows.Forms.ListViewItem

        Dim StringToInt As Short
        Dim PreviousSelectedNodeKey As String = ""
        Dim PrevAccountSelected As String = ""

        Dim intCounter As Short = 0
        Dim ListForAce As List(Of String) = New List(Of String)()
        Dim selectesAceType As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))()
        Try

            ' The step text is refreshed before any panel changes, so it matches _currentStep even
            ' if a later step throws.
            UpdateSearchStepText()

            'Set initial button settings
            StringToInt = 255

            ' StringToInt was just set to 255, so this test passes and the Finish check below runs
            ' whenever the button reads "&Finish".
            If StringToInt > 200 And StringToInt < 300 Then

                If cmdCancel.Text = "&Finish" Then

                    ' The search name comes from ExcludeTextBox; a blank or all-space name is
                    ' saved under the "<New search(unsaved)>" label.
                    Dim strSearchName As String = Me.ExcludeTextBox.Text.Trim
                    If String.IsNullOrEmpty(strSearchName) Then
                        strSearchName = "<New search(unsaved)>"
                    End If
                    ' SaveSearch runs before DialogResult is set and the form closes; if it
                    ' throws, the Catch logs it and the form stays open.
                    SaveSearch(False, strSearchName)
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    Me.Close()
                End If

            End If

            ' A report key such as "Report225" becomes 225 once "Report" is removed. A key with no
            ' number after removal makes CType throw, which the Catch logs, and no panel changes
            ' take place.
            If _reportSelection.ReportKey <> "" Then
                StringToInt = CType(Replace(_reportSelection.ReportKey, "Report", ""), Short)
            End If

            ' Depending on what step you are processing, change the button
            ' settings.

            If _currentStep = 1 Then
                ' Step 1 shows only the folder panel, and BringToFront puts it over the panels
                ' that share its area.
                Me.pnlFolders.Visible = True
                Me.pnlFolders.BringToFront()
                Me.pnlAccountsSelection.Visible = False
                Me.PermissionsPanel.Visible = False
                AccountsPanel.Visible = False

                ' _selectedShares is created on demand so later steps can add to it without a null
                ' check.
                If _selectedShares Is Nothing Then _selectedShares = New Collection
                ' Only report numbers 221 to 299 reach ProcessSpecicUserShareInput. For example,
                ' 225 passes both tests, while 210 and the default 255 path both depend on the key
                ' read above.
                If StringToInt > 200 And StringToInt < 300 Then
                    If StringToInt > 220 Then
                        If GridFolderList.Rows.Count = 0 Then
                            Dim AnItemToAdd As New Object
                            IsInputFromProgram = True
                            IsInputFromProgram = False
                        End If

                        ProcessSpecicUserShareInput()
                    End If
                End If

            ElseIf _currentStep = 2 Then

                ' In step 2 the panel depends on the search mode: DACL shows permissions, SACL
                ' shows the filter panel, and ACL shows the preview with its details text.
                If ACEOption = "DACL" Then

                    pnlFolders.Visible = False
                    pnlAccountsSelection.Visible = False
                    AccountsPanel.Visible = False

                    PermissionsPanel.Visible = True

                    PermissionsPanel.BringToFront()

                    FolderTreeView.ExpandAll()

                ElseIf ACEOption = "SACL" Then
                    FilterPanel.Visible = True
                    pnlFolders.Visible = False
                    pnlAccountsSelection.Visible = False
                    PermissionsPanel.Visible = False
                    AccountsPanel.Visible = False

                    FilterPanel.BringToFront()

                    TrusteeTreeView.ExpandAll()
                ElseIf ACEOption = "ACL" Then
                    pnlFolders.Visible = False
                    pnlAccountsSelection.Visible = False
                    pnlACLAccountsSelection.Visible = False
                    AccountsPanel.Visible = False
                    RtbSearchDetails.Visible = True

                    Dim retval As Integer
                    'Select All accounts string 
                    retval = RtbSearchDetails.Find("all")
                    RtbSearchDetails.SelectionStart = retval
                    RtbSearchDetails.SelectionLength = 3
                    RtbSearchDetails.SelectionFont = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Underline)
                    RtbSearchDetails.SelectionLength = 0

                    PreviewPanel.Visible = True

                    PreviewPanel.BringToFront()

                    SecurityTreeView.ExpandAll()

                End If

            ElseIf _currentStep = 3 Then

                ' Step 3 shows account selection. ACL mode uses pnlAccountsSelection with the
                ' inherited checkbox and criteria text, SACL uses the same panel without them, and
                ' DACL uses pnlACLAccountsSelection.
                If ACEOption = "ACL" Then

                    pnlFolders.Visible = False
                    PermissionsPanel.Visible = False
                    PreviewPanel.Visible = False
                    AccountsPanel.Visible = False
                    CheckIncludeInherited.Visible = True
                    Me.RtbSearchCriteria.Visible = True
                    ' In ACL mode the label is reworded and bolded for the "do not have these
                    ' accounts" search. The other modes do not reset it here.
                    Me.Label4.Text = "Show folders/files that do not have these accounts"
                    Me.Label4.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Bold)
                    Dim retval As Integer
                    'Select All accounts string 
                    retval = RtbSearchCriteria.Find("all")
                    RtbSearchCriteria.SelectionStart = retval
                    RtbSearchCriteria.SelectionLength = 3
                    RtbSearchCriteria.SelectionFont = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Underline)
                    RtbSearchCriteria.SelectionLength = 0

                    pnlAccountsSelection.Visible = True
                    pnlAccountsSelection.BringToFront()

                ElseIf ACEOption = "SACL" Then
                    pnlFolders.Visible = False
                    PermissionsPanel.Visible = False
                    AccountsPanel.Visible = False
                    CheckIncludeInherited.Visible = False
                    Me.RtbSearchCriteria.Visible = False
                    pnlAccountsSelection.Visible = True
                    pnlAccountsSelection.BringToFront()
                ElseIf ACEOption = "DACL" Then

                    pnlFolders.Visible = False
                    PermissionsPanel.Visible = False
                    AccountsPanel.Visible = False
                    CheckIncludeInherited.Visible = False
                    Me.RtbSearchCriteria.Visible = False
                    pnlACLAccountsSelection.Visible = True
                    pnlACLAccountsSelection.BringToFront()
                End If

            ElseIf _currentStep = 4 Then
                ' Step 4 shows the accounts panel in every mode.
                AccountsPanel.Visible = True
                pnlFolders.Visible = False
                pnlAccountsSelection.Visible = False
                PermissionsPanel.Visible = False
                AccountsPanel.BringToFront()

            End If

            ' This only relabels the button. The save happens on the next call, through the
            ' "&Finish" check at the top.
            If _currentStep = _lastStep Then
                Me.cmdCancel.Text = "&Finish"
            End If

        Catch ex As System.Exception
            ' Inside the Catch, Err holds the caught exception's number and description, so the
            ' log records the failure from any step.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "ToggleFrames")
        End Try

    End Sub

    ''' <summary>
    ''' Rewrites the shared-folder rows for one report. Existing rows for strReportID are deleted
    ''' first, then one row is added per checked ListView item. With On Error Resume Next, a failing
    ''' call does not stop the method, so a failed delete or insert is not reported to the caller.
    ''' </summary>
    Private Sub SaveSharedFolders(ByRef objlist As ListView, ByRef strReportID As String, ByRef lstSharedFolderInformation As Collection, ByRef strDBFileName As String)
        On Error Resume Next
        Dim AccessDBconnection
        Dim ReportTableRecordset
        Dim j As Short
        Dim CurrentSelectedSharedFolderInfo As SharedFolderInfo
        Dim pObj
        Dim strDomainName As String
        Dim strServerName As String
        Dim strSharedFolderName As String

        ' The delete comes first so a second save of the same report replaces its folder list
        ' instead of adding duplicates.
        NtfsSecurityReports.ReportHelpers.DeleteTableRows("tblSharedFoldersList", strDBFileName, "[ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID))

        AccessDBconnection = CreateObject("ADODB.Connection") ' open the data connection 
        If NtfsSecurityReports.ReportHelpers.OpenConnection(AccessDBconnection, strDBFileName) Then
            ReportTableRecordset = CreateObject("ADODB.Recordset")
            ' The "where 1=2" filter opens an empty recordset that still carries the table's
            ' columns, ready for AddNew.
            If NtfsSecurityReports.ReportHelpers.OpenRecordSet(ReportTableRecordset, "Select * from [tblSharedFoldersList] where 1=2", AccessDBconnection, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockOptimistic) Then

                Dim i As Integer = 0
                For j = i To CType(objlist.Items.Count - 1, Short)
                    ' Err is cleared on every item so an error left by an earlier item cannot stop
                    ' this one.
                    Err.Clear()

                    If objlist.Items.Item(j).Checked = True Then
                        Err.Clear()
                        ' The collection is keyed by the item's path text. A missing key raises an
                        ' error, Err.Number becomes nonzero, and the item is skipped with no row
                        ' written.
                        CurrentSelectedSharedFolderInfo = lstSharedFolderInformation(objlist.Items.Item(j).Text)
                        If Err.Number = 0 Then

                            ReportTableRecordset.AddNew()
                            ' A backslash is appended, then the text runs from position 3 to the
                            ' next backslash. For example, "\\srv\share" becomes "\\srv\share\",
                            ' InStr(3, …) finds 6, and Mid(…, 3, 3) gives "srv"; a bare "\\srv"
                            ' also gives "srv".
                            strServerName = Mid(objlist.Items.Item(j).Text & "\", 3, InStr(3, objlist.Items.Item(j).Text & "\", "\", CompareMethod.Binary) - 3)
                            ' The domain name is taken from the item's ImageKey, not from its
                            ' text.
                            strDomainName = objlist.Items.Item(j).ImageKey
                            ReportTableRecordset("ServerName") = strServerName
                            ReportTableRecordset("Folder Path") = objlist.Items.Item(j).Text
                            ReportTableRecordset("Include subFolders") = CurrentSelectedSharedFolderInfo.IncludeSubFolders
                            ReportTableRecordset("Folder Level") = CurrentSelectedSharedFolderInfo.SubFolderLevel
                            ReportTableRecordset("ReportID") = strReportID
                            ReportTableRecordset("DomainName") = strDomainName
                            ReportTableRecordset.Update()
                        End If
                    End If
                Next
                ' The recordset is closed inside the success branch and the connection outside it,
                ' so the connection is still closed when opening the recordset fails.
                NtfsSecurityReports.ReportHelpers.CloseRecordset(ReportTableRecordset, True)
            End If
            NtfsSecurityReports.ReportHelpers.CloseConnection(AccessDBconnection)
        End If

    End Sub

    ''' <summary>
    ''' Fills _reportSelection, and in SACL mode _auditSelection, from the grids and controls for
    ''' the mode in ACEOption. DialogResult is set to OK only when no error occurs; on an error the
    ''' log is written and cleanup still runs through PROC_EXIT.
    ''' </summary>
    Private Sub PrepareFolderPermissionsReport(ByRef strReportID As String, ByRef objFolderGrid As DataGridView, ByRef objTree As TreeView, ByVal strReportName As String)
        On Error GoTo PROC_ERR

        Dim CurrentAceTypeIndex As Short
        Dim intcomnCounter As Integer
        Dim i As Short
        Dim strtemporary() As Object
        Dim selectedaccounts As New List(Of String)
        Dim strAceType As New List(Of String)
        Dim objNode As TreeNode

        Me.Refresh()
        ' The wait cursor stays up until PROC_EXIT resets it, on both success and error paths.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        intcomnCounter = 0

        If Me.ACEOption = "DACL" Then

            Dim j As Integer = 0
            For i = j To CType(objFolderGrid.Rows.Count - 1, Short)

                ' The prompt row that invites adding a server is not a folder and is never
                ' counted.
                If objFolderGrid.Rows(i).Cells(0).Value = "Click here to add server or shared folder" Then
                    'Do Nothing
                Else
                    intcomnCounter = intcomnCounter + 1
                    ' The array is sized to the new count, one more than the last index used. For
                    ' example, two folders give slots 0 to 2 with slot 2 empty, so
                    ' SharedFolderCounter, not the array length, holds the real number.
                    ReDim Preserve strtemporary(intcomnCounter)
                    strtemporary(intcomnCounter - 1) = objFolderGrid.Rows(i).Cells(0).Value
                End If
            Next
            Dim objupregvaluenode As DataGridViewRow
            For Each objupregvaluenode In GridAccountList.Rows
                ' An empty first cell is read as an empty string and skipped.
                If Not String.IsNullOrEmpty(Convert.ToString(objupregvaluenode.Cells(0).Value).Trim) Then
                    If objupregvaluenode.Cells(0).Value = "Click here to add user or group accounts" Then
                    Else
                        If Not selectedaccounts.Contains(objupregvaluenode.Cells(0).Value.Trim) Then
                            selectedaccounts.Add(objupregvaluenode.Cells(0).Value.Trim)
                        End If
                    End If
                End If
            Next


            ' The ACE types and CollectSelectedPermissions are both read before the With block,
            ' which then copies BasicPermissions, CommonPermissions and AdvancedPermissions.
            strAceType = Me.GetSelectedAceType

            Me.CollectSelectedPermissions()

            With _reportSelection
                .SharedFolderCounter = intcomnCounter
                .GroupsRequired = False
                .SharedFolderList = strtemporary
                .IsDialogCancelled = False
                .SelectedAceTypes = strAceType
                .BasicPermissions = BasicPermissions
                .CommonPermissions = CommonPermissions
                .AdvancedPermissions = AdvancedPermissions
                .SearchReportName = strReportName
                .IncludeFiles = IIf(ApplyPermissionsCheckBox.CheckState = CheckState.Checked, True, False)
                .ExactPermissions = IIf(InheritedOnlyCheckBox.CheckState = CheckState.Checked, True, False)
                .HideIdenticalPermissions = IIf(chkHideIdenticalPermissions.CheckState = CheckState.Checked, True, False)
                .IsDialogCancelled = False
                .SelectedAccounts = selectedaccounts
                .IsAuditReport = False
                .SearchStartStringlist = Me.SearchStartStringlist
                .SearchEndStringlist = Me.SearchEndStringlist
                .CustomFields = Me.CustomFields
                ' Each option here is copied from the control paired with it in this block.
                ' Changing a control means updating this pairing and the matching ones in the
                ' other two modes.
                .AccountType = IIf(RadioOtherPermissions.Checked = True, True, False)
                .OnlyGroup = IIf(CheckDenyPermissions.Checked = True, True, False)
                .OnlyUsers = IIf(CheckAuditPermissions.Checked = True, True, False)
                .ACLSelectAccount = IIf(RadioAllPermissions.Checked = True, True, False)
                .ACEType = ACEOption
                If SelectedFoldersRadioButton.Checked = True Then
                    .IsBasic = True
                Else
                    .IsBasic = False
                End If
                ' InheritanceMode becomes 0, 1 or 2 for the folders, files or subfolders radio. If
                ' none is checked, the value left from earlier stays.
                If FoldersRadioButton.Checked = True Then
                    .InheritanceMode = 0
                ElseIf FilesRadioButton.Checked = True Then
                    .InheritanceMode = 1
                ElseIf SubfoldersRadioButton.Checked = True Then
                    .InheritanceMode = 2
                End If

            End With
            ' LockWindowUpdate is called with 0 here and again in PROC_EXIT, so the call with 0
            ' also runs when an error skips this line.
            NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0)
        ElseIf Me.ACEOption = "SACL" Then

            With _reportSelection
                .IsDialogCancelled = False
            End With

            Dim j As Integer = 0
            For i = j To CType(objFolderGrid.Rows.Count - 1, Short)

                If objFolderGrid.Rows(i).Cells(0).Value = "Click here to add server or shared folder" Then
                    'Do Nothing
                Else
                    ' Each real folder row becomes a wrapper that takes its share name from the
                    ' cell value and its domain name from the cell Tag. Wrappers are appended to
                    ' _auditSelection.ShareWrapper, which is not cleared here.
                    Dim objShareWrapper As New ShareFolderWrapper
                    objShareWrapper.ShareName = objFolderGrid.Rows(i).Cells(0).Value
                    objShareWrapper.DomainName = objFolderGrid.Rows(i).Cells(0).Tag
                    _auditSelection.ShareWrapper.Add(objShareWrapper)
                End If
            Next
            Dim objupregvaluenode As DataGridViewRow
            ' SACL and ACL modes take accounts from GridSearchResults, while DACL mode uses
            ' GridAccountList.
            For Each objupregvaluenode In GridSearchResults.Rows
                If Not String.IsNullOrEmpty(objupregvaluenode.Cells(0).Value.Trim) Then
                    If objupregvaluenode.Cells(0).Value = "Click here to add user or group accounts" Then
                    Else
                        If Not selectedaccounts.Contains(objupregvaluenode.Cells(0).Value.Trim) Then
                            selectedaccounts.Add(objupregvaluenode.Cells(0).Value.Trim)
                        End If
                    End If
                End If
            Next

            Dim l As Integer = 0
            ' The folder grid is walked a second time to build the plain folder list for
            ' _reportSelection, in the same form as the DACL branch.
            For i = l To CType(objFolderGrid.Rows.Count - 1, Short)

                If objFolderGrid.Rows(i).Cells(0).Value = "Click here to add server or shared folder" Then
                    'Do Nothing
                Else
                    intcomnCounter = intcomnCounter + 1
                    ReDim Preserve strtemporary(intcomnCounter)
                    strtemporary(intcomnCounter - 1) = objFolderGrid.Rows(i).Cells(0).Value
                End If
            Next


            strAceType = Me.GetSelectedAceType

            Me.CollectSelectedPermissions()


            With _reportSelection
                .SharedFolderList = strtemporary
                .SearchReportName = strReportName
            End With

            ' Audit settings go on _auditSelection: permissions, accounts, report name, and the
            ' success, failure and all flags from their paired checkboxes.
            _auditSelection.Permissions = AdvancedPermissions
            _auditSelection.UserList = selectedaccounts
            _auditSelection.ReportName = strReportName
            _auditSelection.IsSuccess = OwnerCheckBox.Checked
            _auditSelection.IsFailure = GroupCheckBox.Checked
            _auditSelection.IsAll = DenyCheckBox.Checked
            ' _reportKey is written to both selections, so the audit data and the report share one
            ' ID.
            _auditSelection.ReportID = _reportKey
            With _reportSelection
                .ReportKey = _reportKey
                .IsAuditReport = True
                .IncludeFiles = IIf(ApplyPermissionsCheckBox.CheckState = CheckState.Checked, True, False)
                .ExactPermissions = IIf(ReadOnlyCheckBox.CheckState = CheckState.Checked, True, False)
                .HideIdenticalPermissions = IIf(chkHideIdenticalPermissions.CheckState = CheckState.Checked, True, False)
                .SearchStartStringlist = Me.SearchStartStringlist
                .SearchEndStringlist = Me.SearchEndStringlist
                .CustomFields = Me.CustomFields
                .ACEType = ACEOption
                ' In audit mode InheritanceMode is stored on _auditSelection, not
                ' _reportSelection: 0, 1 or 2 for the between, before or since radio.
                If BetweenRadioButton.Checked = True Then
                    _auditSelection.InheritanceMode = 0
                ElseIf BeforeRadioButton.Checked = True Then
                    _auditSelection.InheritanceMode = 1
                ElseIf SinceRadioButton.Checked = True Then
                    _auditSelection.InheritanceMode = 2
                End If
            End With

            _auditSelection.IsExactPermissions = ReadOnlyCheckBox.Checked
            _auditSelection.IncludeFiles = ApplyPermissionsCheckBox.Checked


        ElseIf Me.ACEOption = "ACL" Then

            Dim j As Integer = 0
            For i = j To CType(objFolderGrid.Rows.Count - 1, Short)

                If objFolderGrid.Rows(i).Cells(0).Value = "Click here to add server or shared folder" Then
                    'Do Nothing
                Else
                    intcomnCounter = intcomnCounter + 1
                    ReDim Preserve strtemporary(intcomnCounter)
                    strtemporary(intcomnCounter - 1) = objFolderGrid.Rows(i).Cells(0).Value
                End If
            Next

            Dim objupregvaluenode As DataGridViewRow
            For Each objupregvaluenode In GridSearchResults.Rows
                If Not String.IsNullOrEmpty(objupregvaluenode.Cells(0).Value.Trim) Then
                    If objupregvaluenode.Cells(0).Value = "Click here to add user or group accounts" Then
                    Else
                        If Not selectedaccounts.Contains(objupregvaluenode.Cells(0).Value.Trim) Then
                            selectedaccounts.Add(objupregvaluenode.Cells(0).Value.Trim)
                        End If
                    End If
                End If
            Next


            strAceType = Me.GetSelectedAceType

            Me.CollectSelectedPermissions()

            With _reportSelection
                .SharedFolderCounter = intcomnCounter
                .GroupsRequired = False
                .SharedFolderList = strtemporary
                .IsDialogCancelled = False
                .SelectedAceTypes = strAceType
                .BasicPermissions = BasicPermissions
                .CommonPermissions = CommonPermissions
                .AdvancedPermissions = AdvancedPermissions
                .SearchReportName = strReportName
                .IncludeFiles = IIf(ApplyPermissionsCheckBox.CheckState = CheckState.Checked, True, False)
                .ExactPermissions = IIf(ShowInheritedCheckBox.CheckState = CheckState.Checked, True, False)
                ' The ACL mode adds the account-match flags (ACLAllAccount, Exact, NotExact,
                ' ShowExactAccount, ExactAccount, NotExactAccount), each from its paired control.
                .ACLAllAccount = IIf(RadioSpecificPermissions.Checked = True, True, False)
                .ACLSelectAccount = IIf(RadioAllPermissions.Checked = True, True, False)
                .Exact = IIf(DenyRadioButton.Checked = True, True, False)
                .NotExact = IIf(AllowRadioButton.Checked = True, True, False)
                .OnlyUsers = IIf(CheckAuditPermissions.Checked = True, True, False)
                .ShowExactAccount = IIf(CheckIncludeInherited.Checked = True, True, False)
                .ExactAccount = IIf(RadioApplyToFiles.Checked = True, True, False)
                .NotExactAccount = IIf(RadioApplyToFolders.Checked = True, True, False)
                .CustomFields = Me.CustomFields
                .HideIdenticalPermissions = IIf(chkHideIdenticalPermissions.CheckState = CheckState.Checked, True, False)
                .IsDialogCancelled = False
                .SelectedAccounts = selectedaccounts
                .IsAuditReport = False
                .SearchStartStringlist = Me.SearchStartStringlist
                .SearchEndStringlist = Me.SearchEndStringlist
                .ACEType = ACEOption
                If ParentRadioButton.Checked = True Then
                    .IsBasic = True
                Else
                    .IsBasic = False
                End If
                ' ACL mode has four inheritance values: 3, 1, 2 and 0 for the unknown, none,
                ' inherited and explicit radios. If none is checked, the earlier value stays.
                If UnknownRadioButton.Checked = True Then
                    .InheritanceMode = 3
                ElseIf NoneRadioButton.Checked = True Then
                    .InheritanceMode = 1
                ElseIf InheritedRadioButton.Checked = True Then
                    .InheritanceMode = 2
                ElseIf ExplicitRadioButton.Checked = True Then
                    .InheritanceMode = 0
                End If

            End With
            NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0)
        End If

        ' This is reached only on the success path; an error jumps to PROC_ERR, which resumes at
        ' PROC_EXIT below this line.
        Me.DialogResult = DialogResult.OK
PROC_EXIT:
        ' The temporary folder array is erased on every exit, so nothing past this point can read
        ' it.
        If Not IsNothing(strtemporary) Then
            Erase strtemporary
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
        NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0)
        Exit Sub

PROC_ERR:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "PrepareFolderPermissionsReport")
        ' After logging, control returns to PROC_EXIT so the cursor and window lock are restored
        ' even when report preparation fails.
        Resume PROC_EXIT

    End Sub

#End Region

End Class
End Namespace
