' Drives the opening and forward movement of a permission-report wizard. On load it checks the
' report and enumeration databases for the active back end, builds the report tree for the
' selection's category, prepares the account grid, folder grid and server tree, and shows step 1.
' The handler on cmdCancel (captioned "&Next") validates the visible step, raises CurrentStep up
' to TotalSteps and calls ToggleFrames. UpdateStepPrompts then picks banner and subtitle text from
' CurrentStep and the number in the report key. AddFolder checks a typed UNC path and appends it
' to grdFolders and _selectedShares; the handlers share CurrentStep, TotalSteps, _reportSelection
' and the IsInputAlreadyGiven flag.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports.ReportHelpers
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

#Region "Member variables "

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' The prompt comes from two values: CurrentStep, and the report key with "Report" removed and
    ''' read as a number, so "Report225" gives 225. Keys from 201 to 220 follow the shared-folder
    ''' prompts; keys from 221 to 299 follow the server, account, server, folder prompts. Any other
    ''' key on step 2 or later leaves the labels as they were.
    ''' </summary>
    Private Sub UpdateStepPrompts()
        Dim tempKey As String
        Dim PermissionReportKey As Short
        ' The key is read only after step 1, since the report is picked on step 1; on step 1
        ' PermissionReportKey stays 0 and only the first branch is used.
        If CurrentStep > 1 Then
            tempKey = _reportSelection.ReportKey
            PermissionReportKey = CType(Replace(tempKey, "Report", ""), Short)
        End If
        If CurrentStep = 1 Then
            lblBanner.Text = ":  Select Report"
            SubtitleLabel.Text = "Select a report from the available Built-in Reports."
        ElseIf CurrentStep = 2 Then
            ' For example, key 215 shows the shared-folder server prompt here, while 250 asks for
            ' a server to read users and groups from.
            If PermissionReportKey > 200 And PermissionReportKey < 300 Then
                If PermissionReportKey > 220 Then
                    lblBanner.Text = ":  Select a server  to view users and groups"
                    SubtitleLabel.Text = "Select a server, to retrieve available users and groups from."
                Else
                    lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    SubtitleLabel.Text = "Select a server, to retrieve available Shared Folders-list from."
                End If
            End If
        ElseIf CurrentStep = 3 Then
            If PermissionReportKey > 200 And PermissionReportKey < 300 Then
                If PermissionReportKey > 220 Then
                    lblBanner.Text = ":  Select User/Group Account(s)"
                    SubtitleLabel.Text = "Select user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    lblBanner.Text = ": Select Shared Folder(s)"
                    SubtitleLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        ElseIf CurrentStep = 4 Then
            ' Steps 4 and 5 have prompts only for keys above 220, because the shared-folder flow
            ' ends at step 3.
            If PermissionReportKey > 200 And PermissionReportKey < 300 Then
                If PermissionReportKey > 220 Then
                    lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    SubtitleLabel.Text = "Select one or more servers to retrieve available shares."
                End If
            End If
        ElseIf CurrentStep = 5 Then
            If PermissionReportKey > 200 And PermissionReportKey < 300 Then
                If PermissionReportKey > 220 Then
                    lblBanner.Text = ":  Select Shared Folder(s)"
                    SubtitleLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the grid from scratch with five unsortable columns whose order other code reads by
    ''' index: path, sub-folder flag, level, options and remove. Any error is written to the log and
    ''' not raised again, so the caller goes on with the grid as far as it got.
    ''' </summary>
    Private Sub InitializeFolderListView(ByRef oListView As DataGridView, Optional ByVal IsFromExcel As Boolean = False)
        Dim objException As Exception
        Try
            oListView.Refresh()
            '' Perform View Initialization
            oListView.AllowUserToAddRows = False
            oListView.AllowUserToResizeRows = False
            oListView.ReadOnly = True
            oListView.RowHeadersVisible = False
            oListView.Rows.Clear() '// Clear All Columns and Items
            oListView.Columns.Clear()
            '' add Columns 
            oListView.Columns.Add("Server/Shared Folder path", "Server/Shared Folder path")
            oListView.Columns.Add("Include sub-folders", "Include sub-folders")
            oListView.Columns.Add("Folder level", "Folder level")
            oListView.Columns.Add("Folder options", "Folder options")
            oListView.Columns.Add("Remove", "Remove")
            '' Set Properties
            oListView.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            oListView.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            oListView.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
            oListView.Columns(3).SortMode = DataGridViewColumnSortMode.NotSortable
            oListView.Columns(4).SortMode = DataGridViewColumnSortMode.NotSortable
            ' Each width is a share of the grid width, taken to twips and back to pixels. With a
            ' 500 pixel grid, column 0 gets about 215 pixels and the five shares add up to 0.995
            ' of the width.
            oListView.Columns(0).Width = CInt((VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(oListView.Width) * 0.43)))
            oListView.Columns(1).Width = CInt((VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(oListView.Width) * 0.2)))
            oListView.Columns(2).Width = CInt((VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(oListView.Width) * 0.15)))
            oListView.Columns(3).Width = CInt((VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(oListView.Width) * 0.135)))
            oListView.Columns(4).Width = CInt((VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(oListView.Width) * 0.08)))
            ' Without IsFromExcel, row 0 becomes a blue, underlined prompt row and cmdCancel, the
            ' Next button, is disabled. With IsFromExcel the grid is left with no rows and the
            ' button state is untouched.
            If IsFromExcel = False Then
                oListView.Rows.Add("Click here to add server or shared folder")
                oListView.Rows(0).Cells(0).Style.ForeColor = Color.Blue
                oListView.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                oListView.ClearSelection()
                cmdCancel.Enabled = False
            End If
        Catch objException
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "InitializeFolderListView")
        End Try
    End Sub
    ''' <summary>
    ''' Sets up the selected-accounts grid with three unsortable columns (name, type, remove) sized
    ''' at 0.6, 0.315 and 0.08 of the grid width. It always adds the prompt row as row 0, so a row
    ''' count of 1 means no account is chosen; GoToNextStep relies on this. Errors are logged with
    ''' the exception message.
    ''' </summary>
    Private Sub InitializeUsersListView()
        Dim objException As Exception
        Try
            ''  Perform View Initialization for user/userlist
            grdSelectedAccounts.AllowUserToAddRows = False
            grdSelectedAccounts.AllowUserToResizeRows = False
            grdSelectedAccounts.ReadOnly = True
            grdSelectedAccounts.RowHeadersVisible = False
            grdSelectedAccounts.Rows.Clear() '// Clear All Columns and Items
            grdSelectedAccounts.Columns.Clear()
            '' add Coulmns
            grdSelectedAccounts.Columns.Add("Account Name", "Account Name")
            grdSelectedAccounts.Columns.Add("Account Type", "Account Type")
            grdSelectedAccounts.Columns.Add("Remove", "Remove")
            '' Set Properties 
            grdSelectedAccounts.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            grdSelectedAccounts.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            grdSelectedAccounts.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable

            grdSelectedAccounts.Columns(0).Width = CInt((VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(grdSelectedAccounts.Width) * 0.6)))
            grdSelectedAccounts.Columns(1).Width = CInt((VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(grdSelectedAccounts.Width) * 0.315)))
            grdSelectedAccounts.Columns(2).Width = CInt((VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(grdSelectedAccounts.Width) * 0.08)))
            grdSelectedAccounts.Rows.Add("Click here to add user or group accounts")
            grdSelectedAccounts.Rows(0).Cells(0).Style.ForeColor = Color.Blue
            grdSelectedAccounts.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
            grdSelectedAccounts.ClearSelection()
        Catch objException
            WriteToLog(Err.Number, objException.Message, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "InitializeUsersListViews")
        End Try
    End Sub
    ''' <summary>
    ''' Handles cmdClose. For a new task it marks the selection as cancelled, closes the form, and
    ''' then resets the scan profile and server settings stored for the report key when the
    ''' selection is a permission report. For an edited task it only closes and marks the cancel,
    ''' and no settings are reset.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        If blnIsEditTask = False Then
            _reportSelection.IsDialogCancelled = True
            Me.Close()
            '// reset all settings for permissionreport
            If _reportSelection.IspermissionReport = True Then
                ResetPermissionreportScanprofileSettings(_reportSelection.ReportKey)
                ResetPermissionreportServerSettings(_reportSelection.ReportKey)
            End If
        Else
            Me.Close()
            _reportSelection.IsDialogCancelled = True
        End If
    End Sub

    ''' <summary>
    ''' Load, as the DAC and power-search copies of this wizard hold it: the report and enumeration
    ''' databases are checked, the report list of the selection's category is filled, and the
    ''' buttons become Back and Next on step 1.
    ''' </summary>
    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The wait cursor covers the database checks and the tree load and is put back as the
        ' method's last step.
        Cursor.Current = Cursors.WaitCursor
        tvwBuiltinReport.ImageList = My.Forms.MainForm.ImgListTvw
        ' Only the Access and SQL Server back ends get a check; any other value skips straight to
        ' the step setup.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("Reports")
            NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("Enumerator")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("Reports")
            NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
        End If
        ' The wizard starts at "Step 1 of 2".
        CurrentStep = 1
        TotalSteps = 2
        lblInfo.Text = "Step " & CurrentStep & " of " & TotalSteps
        ' cmdOK serves as Back and cmdCancel as Next. Both start disabled; GoToNextStep enables
        ' cmdOK once it moves on.
        cmdOK.Text = "&Back"
        cmdCancel.Text = "&Next"
        cmdOK.Enabled = False
        cmdCancel.Enabled = False
        ' The grids and server tree are prepared before the report list, so later steps find them
        ' ready with their prompt rows.
        InitializeUsersListView()
        InitializeServerTree(tvwSelected)
        InitializeFolderListView(grdFolders, False)
        LoadReportCategory(_reportSelection.ReportCategory)
        tvwBuiltinReport.ExpandAll()
        ' Selects the first root node. In a tree that starts empty, this is the category node
        ' added by LoadReportCategory.
        tvwBuiltinReport.SelectedNode = tvwBuiltinReport.Nodes(0)
        ' Only the report-selection frame is shown; the four other step frames stay hidden until
        ' ToggleFrames shows them.
        fraReportSelection.Visible = True
        fraReportSelection.BringToFront()
        frUserListServerSelection.Visible = False
        frShareListServerSelection.Visible = False
        frSelectAccounts.Visible = False
        frFolders.Visible = False
        UpdateStepPrompts()
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>The category node and one node per report of the category (key, title, description).</summary>
    Private Sub LoadReportCategory(ByVal category As String)
        Dim index As Short
        ' Setting GStr_Tab to "Reports-" plus the category before GetReportTitles makes the data
        ' handler read that category's titles. Each title is split at its first ";": the part
        ' before it becomes the node text and the part after it becomes the node key. For example,
        ' "Share Permissions;Report210" becomes a node named "Report210" with the text "Share
        ' Permissions". The node's Tag holds the description looked up by that key.
        Dim objReports As New NTFSAuditorManager.Reports
        Dim reportTitles As Object
        Dim reportNode As TreeNode
        Dim categoryNode As TreeNode = tvwBuiltinReport.Nodes.Add("", category, category, category)
        objReports.GObj_DataHandler = NtfsSecurityReports.StartupModule.GObj_DataHandler
        NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Tab = "Reports-" & category
        reportTitles = objReports.GetReportTitles
        For index = 0 To UBound(reportTitles)
            reportNode = categoryNode.Nodes.Add(Mid(reportTitles(index), InStr(reportTitles(index), ";") + 1), Mid(reportTitles(index), 1, InStr(reportTitles(index), ";") - 1), "Report", "Report")
            reportNode.Tag = objReports.GetReportDescription(reportNode.Name)
        Next
    End Sub

    ''' <summary>
    ''' Activated: opened from the action pane on the folder step with no folder listed yet, the
    ''' input counts as given (as in the DAC copy).
    ''' </summary>
    Private Sub ValidateInputState(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        ' And does not short-circuit here, so all three conditions are evaluated. After On Error
        ' Resume Next, any error in the rest of the handler is skipped over.
        If Not NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven And IsInputFromActionPane And Me.Visible Then
            On Error Resume Next
            ' The flag is set only on step 2 when the folder grid has no rows at all. The
            ' non-Excel setup leaves a prompt row in the grid, and that row keeps this count at 1.
            If CurrentStep = 2 And grdFolders.Rows.Count = 0 Then
                NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = True
            End If
        End If
    End Sub

    ''' <summary>Closing clears the shared flag, so the next wizard starts without the input given.</summary>
    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = False
    End Sub

    ''' <summary>Closing, as in the DAC copy: Cancel and Finish set the selection's state before they close.</summary>
    Private Sub OnFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub
    ''' <summary>
    ''' Clears the tree before adding the "shares" and "dc" roots, so calling it again does not
    ''' duplicate them.
    ''' </summary>
    Private Sub InitializeServerTree(ByRef ThistreeView As TreeView)
        ThistreeView.Nodes.Clear()
        ThistreeView.Nodes.Add("shares", "shares")
        ThistreeView.Nodes.Add("dc", "dc")
    End Sub

    ''' <summary>
    ''' Handles cmdCancel, which shows "&amp;Next". Each check that fails shows a message and
    ''' returns with CurrentStep unchanged. Errors go to the log under the name cmdCancel_Click.
    ''' </summary>
    Private Sub GoToNextStep(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        On Error GoTo ErrHandler
        Dim lngPermissionReportKey As Short
        Dim tempKey As String
        HelpToolTip.RemoveAll()
        StatusToolTip.RemoveAll()
        HintToolTip.RemoveAll()
        ' In a build that is not the full version, the servers on the visible shared-folder server
        ' frame must pass host validation first; if they fail, the restriction message is shown
        ' and the wizard stays on this step.
        If mGlob.GB_FullVersion = False Then
            '//Do server list validation
            If frShareListServerSelection.Visible = True Then
                If EnumerateAndValidateHostSelection(tvwSharedFolderListServers, False) = False Then
                    ShowAppEvalDomainRestrictionMessage()
                    Exit Sub
                End If
            End If
        End If
        ' On step 2, account-based reports (keys above 220) need at least one account besides the
        ' prompt row. Row count 1 means only the prompt row is present.
        If CurrentStep = 2 Then
            tempKey = _reportSelection.ReportKey
            lngPermissionReportKey = CType(Replace(tempKey, "Report", ""), Short)
            If lngPermissionReportKey > 220 Then
                If grdSelectedAccounts.Rows.Count = 1 Then
                    MsgBox("Select at least one user/group account.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Exit Sub
                End If
            End If
        End If
        '' Add check for selected objects to exclude
        If Me.CurrentStep = 2 And chkFilterUsers.Checked = True And String.IsNullOrWhiteSpace(Me.FilterConditions) = True And Me.chkFilterUsers.Enabled = True And Me.chkFilterUsers.Visible = True Then
            MsgBox("Select at least one user/group account to exclude.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            Exit Sub
        End If
        ' While focus is in txtFolderPath with text in it, Next acts as Add: the folder is added
        ' and the step does not change. Blank text falls through and the wizard advances.
        If Me.ActiveControl IsNot Nothing Then
            If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
                If Len(Trim(txtFolderPath.Text)) = 0 Then
                Else
                    AddFolder(cmdAddFolder, New System.EventArgs())
                    Exit Sub
                End If
            End If
        End If
        ' CurrentStep never goes past TotalSteps, so pressing Next on the last step keeps the step
        ' and only refreshes the label and frames.
        If CurrentStep < TotalSteps Then
            CurrentStep = CurrentStep + 1
        End If
        '' Set the Info Label
        If IsInputFromActionPane Then
            lblInfo.Text = "Step " & CType(CurrentStep - 1, String) & " of " & CType(TotalSteps - 1, String)
        Else
            lblInfo.Text = "Step " & CType(CurrentStep, String) & " of " & CType(TotalSteps, String)
        End If
        cmdOK.Enabled = True
        ' ToggleFrames then shows the frame for the new CurrentStep.
        ToggleFrames()
        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cmdCancel_Click")
    End Sub
    ''' <summary>
    ''' Handles cmdAddFolder and is also called from GoToNextStep. The path is trimmed and must pass
    ''' the UNC check and must not already be in grdFolders. Only then is a row added to the grid
    ''' and to _selectedShares. Errors are logged under the name cmdAddFolder_Click.
    ''' </summary>
    Private Sub AddFolder(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFolder.Click

        On Error GoTo ErrHandler

        Dim strFullName As String ' Full path of 
        Dim strErrMsg As String

        Dim strServerName As String = ""
        Dim strShareName As String = ""
        Dim strDomain As String = ""

        Dim objServerInfo As Object = Nothing

        '// check whether the entered folder is server or not
        strErrMsg = ""
        strFullName = Trim(txtFolderPath.Text)

        ' One trailing backslash is removed, so "\\srv\share\" is handled as "\\srv\share" in the
        ' checks, the duplicate test and the new row.
        If Strings.Right(strFullName, 1) = "\" Then
            strFullName = Mid(strFullName, 1, Len(strFullName) - 1)
        End If

        If IsValidUNCPathBR(strFullName) = False Then
            MsgBox("The Server/Shared folder UNC path is incorrect.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            Exit Sub
        End If

        If ListItemPresentBR(grdFolders, strFullName) = True Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            Exit Sub
        End If

        ' In a build that is not the full version, the computer's domain must be found first. A
        ' lookup that fails, or one that returns an empty domain, stops the add with a message.
        If mGlob.GB_FullVersion = False Then
            ' If the path yields a computer name, that name is used. Otherwise the path minus its
            ' leading backslashes is used, so "\\srv" is looked up as "srv".
            If GetComputerNameFromUncPath(strFullName, strServerName) Then
                If GetComputerDomainName(strServerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomain, strShareName, objServerInfo) Then
                    If ISEmpty(strDomain) Then
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    strErrMsg = "An unknown error occurred."
                    If Not IsNothing(objServerInfo) Then
                        ' When the lookup fails, element 1 of objServerInfo holds the error text
                        ' shown to the user; without it the generic text stays.
                        strErrMsg = objServerInfo(1)
                        objServerInfo = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strServerName) & ":" & vbNewLine & strErrMsg, MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Exit Sub
                End If
            Else
                strServerName = strFullName.TrimStart("\"c)
                If GetComputerDomainName(strServerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomain, strShareName, objServerInfo) Then
                    If ISEmpty(strDomain) Then
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    strErrMsg = "An unknown error occurred."
                    If Not IsNothing(objServerInfo) Then
                        strErrMsg = objServerInfo(1)
                        objServerInfo = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strServerName) & ":" & vbNewLine & strErrMsg, MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Exit Sub
                End If
            End If

        End If

SetServerDomain:

        ' The lookup runs for every build, because the domain and share name decide how the row is
        ' added. The return values are not checked; the decision rests on strDomain and
        ' strShareName alone.
        GetComputerNameFromUncPath(strFullName, strServerName)
        GetComputerDomainName(strServerName, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomain, strShareName, objServerInfo)

        ' A row gets the domain only when both the domain and the share name are found; otherwise
        ' it is added with an empty domain.
        If Not ISEmpty(strDomain) And Not ISEmpty(strShareName) Then

            ' InStr from position 3 finds the first backslash after the leading "\\". For
            ' "\\srv\share" it returns 6, so the path must exist as a directory or file; for
            ' "\\srv" it returns 0 and the check is skipped.
            If InStr(3, strFullName, "\") > 2 Then
                'NOTE: after server name, it is considered as sub folder
                'in the given path.
                'If folder not accessled then inform the message to the user
                'and return.
                If Directory.Exists(strFullName) = False And File.Exists(strFullName) = False Then
                    MsgBox("Unable to access """ & strFullName & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                    ' When the path cannot be reached, no row is added and the text box keeps the
                    ' path so it can be corrected.
                    GoTo CleanUp
                End If
            End If
            AddShareRow(grdFolders, strFullName, _selectedShares, strDomain)
        Else
            'NOTE: after server name, it is considered as sub folder
            'in the given path.
            '
            'If folder not accessled then inform the message to the user
            'and return.
            If InStr(3, strFullName, "\") > 2 Then
                If Directory.Exists(strFullName) = False And File.Exists(strFullName) = False Then
                    MsgBox("Unable to access """ & strFullName & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                    GoTo CleanUp
                End If
            End If
            AddShareRow(grdFolders, strFullName, _selectedShares, "")
        End If

        ' After a row is added, the control states are refreshed and the text box is cleared for
        ' the next entry.
        UpdateControlStates()
        txtFolderPath.Text = Nothing
' CleanUp is reached after a successful add and after an access failure; both paths release
' objServerInfo and leave without logging.
CleanUp:
        If Not IsNothing(objServerInfo) Then objServerInfo = Nothing

        Exit Sub

ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cmdAddFolder_Click")
    End Sub

#End Region 'End of Private Functions ()

End Class
End Namespace
