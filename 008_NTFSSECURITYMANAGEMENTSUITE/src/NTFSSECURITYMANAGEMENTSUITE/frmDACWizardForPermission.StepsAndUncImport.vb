' Runs the DAC report wizard: the user picks a report in a tree, and the number in its key sets
' how many steps follow and which panel each step shows (server grid, account selection or folder
' grid). Back and Next move _currentStep, and ToggleFrames redraws the panels, the buttons and the
' step label after each move. On the last step Next becomes Finish, which writes the chosen
' folders or servers into _reportSelection and closes the form. Folders come from typed UNC paths
' or from a text/CSV import run under a progress dialog; each imported path gets a domain lookup
' and an existence check before a grid row is added. Account lists are built from a domain or from
' a profile's computers, and the database helpers at the end read host lists and status rows from
' an Access or a SQL Server back end.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Application.UI
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
        ' _isLoading starts True; OnReportTreeSelected later sets it True only when a different
        ' report node than the last one is chosen, and False when the same node is picked again.
        _isLoading = True
    End Sub

#Region "Form Level Declarations"
    Private _isInitialized As Boolean = False
    Private _searchInfo As New SearchInfo
    Private _accountNames As New Dictionary(Of String, String)
    Private _groupNames As New Dictionary(Of String, String)
    Private _reportTitles As New Dictionary(Of Integer, String)
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(True)
    Private _pendingCount As Integer = 0
    Private _cancelRequested As Boolean = False


#End Region

    ''' <summary>
    ''' Builds the account list for the accounts step. At least one of the user, global group and
    ''' local group boxes must be checked, or a warning shows and nothing is built. Option two reads
    ''' the domain from the first child of the "dc" node. Option one takes the chosen profile's
    ''' computers and first passes any of them that lack a user/group enumeration status to
    ''' PrepareUserGroupEnumeration.
    ''' </summary>
    Private Sub OnNextClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShowAccounts.Click
        Dim strDomainName As String = String.Empty
        Dim ListComputers As List(Of String)
        ListComputers = New List(Of String)
        If chkUser.CheckState = System.Windows.Forms.CheckState.Unchecked And chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Unchecked And chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            MsgBox("Select an account type", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        If RadioOptionTwo.Checked = True Then
            If Me.tvwSelected.Nodes("dc").GetNodeCount(False) > 0 Then
                strDomainName = Me.tvwSelected.Nodes("dc").FirstNode.Text
                ' Keeps only the part after the first backslash, so "DOMAIN\HOST" becomes "HOST";
                ' text without a backslash is used whole.
                If InStr(strDomainName, "\") <> 0 Then strDomainName = Mid(strDomainName, InStr(strDomainName, "\") + 1)
                InitializeEnumeration()
                ' The enumerator database name depends on the back end: DbName for Access,
                ' SingleSQLDbName otherwise. Each BuildAccountTypeFilter call below makes the same
                ' choice.
                BuildAccountTypeFilter(lvwAccountsList, strDomainName, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))))
            End If
        ElseIf RadioOptionOne.Checked = True Then
            ' No selection or the placeholder entry means no profile was chosen.
            If Me.CmbSharePermission.SelectedItem IsNot Nothing AndAlso Me.CmbSharePermission.SelectedItem.ToString() <> "--Select a Profile--" Then
                ReportHelpers.GetComputerListView(Me.CmbSharePermission.SelectedItem.ToString, ListComputers)
                Dim HostsColl As New List(Of String)
                ' Collects into HostsColl those profile computers that have no status for the
                ' user/group enumeration report; enumeration is prepared only when at least one is
                ' missing.
                FindMissingStatusHosts(ListComputers, "Reports-Enumeration-UserGroups", CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))), HostsColl)
                If HostsColl.Count > 0 Then
                    PrepareUserGroupEnumeration(HostsColl)
                End If
            End If
        End If

        ' The filter is built here for both options. Option two passes strDomainName, which stays
        ' empty when the "dc" node has no children; any other case passes ListComputers, which
        ' stays empty when no profile was chosen.
        If RadioOptionTwo.Checked = True Then
            BuildAccountTypeFilter(lvwAccountsList, strDomainName, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))))
        Else
            BuildAccountTypeFilter(lvwAccountsList, ListComputers, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))))
        End If
    End Sub

    ''' <summary>
    ''' Back button (cmdOK): lowers _currentStep by one and redraws. ToggleFrames disables this
    ''' button on step 1, and on step 2 when the wizard came from the action pane, which keeps the
    ''' step from dropping below the first shown step.
    ''' </summary>
    Private Sub OnBackClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ToolTipHints.RemoveAll()
        ToolTipHelp.RemoveAll()
        ToolTipFolder.RemoveAll()
        'determine previous page:
        If _currentStep = _selectedServerIndex Then
            _currentStep = _currentStep - 1
        Else
            _currentStep -= 1
        End If
        ' From the action pane the first step is not counted, so the label shows one less on both
        ' numbers: step 3 of 4 reads "Step 2 of 3".
        If IsInputFromActionPane Then
            lblInfo.Text = "Step " & _currentStep - 1 & " of " & _selectedServerIndex - 1
        Else
            lblInfo.Text = "Step " & _currentStep & " of " & _selectedServerIndex
        End If
        ' Moving back always leaves the last step, so Finish reverts to Next; ToggleFrames sets
        ' the same text again from the new step.
        cmdCancel.Text = "&Next"
        cmdCancel.Enabled = True
        Call ToggleFrames()
    End Sub

    ''' <summary>
    ''' The Next button (cmdCancel; also reached from a double-click in the report
    ''' tree and when the action pane opens the wizard). With text in the folder box it adds
    ''' that folder and stays; on the last step (Finish) it hands the selection over and closes:
    ''' the server list (GetGridViewElements) or the checked domains/servers (GetTreeElements).
    ''' </summary>
    Private Sub GoToNextStep(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        On Error GoTo ErrHandler
        ToolTipHints.RemoveAll()
        ToolTipHelp.RemoveAll()
        ToolTipFolder.RemoveAll()
        ' Pressing Next while the folder box has focus and holds text acts as Add: the folder is
        ' added and the step does not change.
        If Me.ActiveControl IsNot Nothing AndAlso LCase(Me.ActiveControl.Name) = "txtfolderpath" AndAlso Len(Trim(txtFolderPath.Text)) > 0 Then
            AddFolder(cmdAddFolder, New System.EventArgs())
            Exit Sub
        End If
        ' On Finish the visible panel decides the hand-over: the folder grid first, then a server
        ' grid with more than one row, otherwise the tree.
        If cmdCancel.Text = "&Finish" Then
            If frFolders.Visible Then
                CommitFolderSelection()
            ElseIf ServerGrid.Rows.Count > 1 Then
                GetGridViewElements()
            Else
                GetTreeElements()
            End If
            Exit Sub
        End If
        ' The step never passes _selectedServerIndex, which holds the step count set in
        ' OnReportTreeSelected.
        If _currentStep < _selectedServerIndex Then _currentStep = _currentStep + 1
        If IsInputFromActionPane Then
            lblInfo.Text = "Step " & _currentStep - 1 & " of " & _selectedServerIndex - 1
        Else
            lblInfo.Text = "Step " & _currentStep & " of " & _selectedServerIndex
        End If
        ' Leaving step 1 makes Back usable; ToggleFrames then applies the action-pane rule to it.
        cmdOK.Enabled = True
        ToggleFrames()
        Exit Sub
ErrHandler:
        ' An error in this handler is only logged; no message is shown.
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmDACWizardForPermission", "cmdCancel_Click")
    End Sub

    ''' <summary>
    ''' Shows the panel of the current step as UpdateStepInfo names the steps: the report list, then
    ''' the servers (217), the folders (the other reports to 220), or the accounts and then the
    ''' folders (221 and up); the last step turns Next into Finish.
    ''' </summary>
    Private Sub ToggleFrames()
        ' Val turns the digits left after removing "Report" into the number, so "Report217" gives
        ' 217; a key with no leading digits gives 0.
        Dim reportNumber As Integer = CInt(Val(Replace(_reportSelection.ReportKey, "Report", "")))
        fraReportSelection.Visible = (_currentStep = 1)
        ' With report 217, step 2 shows the server panel. With reports above 220, step 2 shows
        ' accounts and step 3 falls to the folders: report 250 has three steps, so step 2 is
        ' accounts and step 3 is folders with Finish.
        fraServer.Visible = (_currentStep = 2 And reportNumber = 217)
        frSelectAccounts.Visible = (_currentStep = 2 And reportNumber > 220)
        frUserListServerSelection.Visible = False
        frShareListServerSelection.Visible = False
        ' Folders fill every step after the first that neither panel above claims, e.g. step 2 of
        ' report 210.
        frFolders.Visible = (_currentStep > 1 And Not fraServer.Visible And Not frSelectAccounts.Visible)
        If fraServer.Visible Then fraServer.BringToFront()
        If frSelectAccounts.Visible Then frSelectAccounts.BringToFront()
        If frFolders.Visible Then frFolders.BringToFront()
        ' Back is off on step 1 and, from the action pane, on step 2, which that mode labels as
        ' step 1.
        cmdOK.Enabled = _currentStep > 1 And Not (IsInputFromActionPane And _currentStep = 2)
        ' Finish appears exactly when the step equals the step count, e.g. on step 2 of 2 for
        ' report 217.
        cmdCancel.Text = IIf(_currentStep = _selectedServerIndex, "&Finish", "&Next")
        UpdateStepInfo()
    End Sub

    ''' <summary>The Add button of the folder box: adds the typed UNC path to the folder grid.</summary>
    Private Sub AddFolder(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFolder.Click
        ' Only text starting with two backslashes is accepted; anything else gets a warning and
        ' the box keeps its text.
        Dim strFullName As String = Trim(txtFolderPath.Text)
        Dim strComputer As String = String.Empty
        If Not strFullName.StartsWith("\\") Then
            MsgBox("Enter the folder as a UNC path, e.g. \\server\share\folder.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        ' A path already in the grid is skipped without a message; either way the box is cleared
        ' and the share buttons are refreshed.
        If Not ReportHelpers.ListItemPresentBR(FolderGrid, strFullName) Then
            ' The computer name parsed from the path becomes the fourth argument of the new row.
            NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strFullName, strComputer)
            ' The collection is created on first use, so AddSharedFolderRow receives an object
            ' here.
            If _sharedFoldersCollection Is Nothing Then _sharedFoldersCollection = New Collection()
            AddSharedFolderRow(FolderGrid, strFullName, _sharedFoldersCollection, strComputer)
        End If
        txtFolderPath.Text = String.Empty
        UpdateShareButtonStates()
    End Sub

    ''' <summary>
    ''' Finish on the folder step, as in the BR original: the grid's folders (not its link row)
    ''' become the selection's folder list and the wizard closes; with none it asks for one.
    ''' </summary>
    Private Sub CommitFolderSelection()
        Dim lstFolders As New List(Of Object)
        For Each row As DataGridViewRow In FolderGrid.Rows
            ' The first cell holds the folder path on every row except the link row, which is
            ' recognised by its text and left out.
            If CStr(row.Cells(0).Value) <> "Click here to add server or shared folder" Then lstFolders.Add(row.Cells(0).Value)
        Next
        ' With no folder the wizard stays open and _reportSelection is left untouched.
        If lstFolders.Count = 0 Then
            MessageBox.Show("Select atleast one shared Folder", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        _reportSelection.SharedFolderCounter = lstFolders.Count
        _reportSelection.SharedFolderList = lstFolders.ToArray()
        ' Close follows only after the count, the list and the cancelled flag are all set.
        _reportSelection.IsDialogCancelled = False
        Me.Close()
    End Sub

    ''' <summary>The Cancel button (cmdClose): the selection counts as cancelled and the wizard closes.</summary>
    Private Sub CancelButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        _reportSelection.IsDialogCancelled = True
        Me.Close()
    End Sub

    ''' <summary>The account grid: account, type and a Remove link, with the link row first.</summary>
    Private Sub InitializeUsersListView()
        ' The grid is read-only and has no new-row line, so rows come only from code. The link row
        ' is added first, at index 0, and is styled blue and underlined to look like a link.
        UserGrid.AllowUserToAddRows = False
        UserGrid.ReadOnly = True
        UserGrid.RowHeadersVisible = False
        UserGrid.Rows.Clear()
        UserGrid.Columns.Clear()
        UserGrid.Columns.Add("Account Name", "Account Name")
        UserGrid.Columns.Add("Account Type", "Account Type")
        UserGrid.Columns.Add("Remove", "Remove")
        UserGrid.Rows.Add("Click here to add user or group accounts")
        UserGrid.Rows(0).Cells(0).Style.ForeColor = Color.Blue
        UserGrid.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
        UserGrid.ClearSelection()
    End Sub

    ''' <summary>
    ''' Adds two root nodes keyed "shares" and "dc"; OnNextClicked looks up the "dc" node by this
    ''' key, so the keys must stay as written.
    ''' </summary>
    Private Sub InitializeServerTree(ByRef ThistreeView As TreeView)
        ThistreeView.Nodes.Clear()
        ThistreeView.Nodes.Add("shares", "shares")
        ThistreeView.Nodes.Add("dc", "dc")
    End Sub

    ''' <summary>
    ''' Lets the user pick a .txt or .csv file and keeps its path in _currentDomainName, which
    ''' Prepare reads. Cancelling the file dialog leaves that field empty, and then no progress
    ''' dialog opens.
    ''' </summary>
    Private Sub OnImportFromFileClicked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click

        On Error GoTo EventHandlerForm_Error

        MainForm.dlgOpenFile.FileName = ""
        MainForm.dlgOpenFile.Filter = "Text And CSV Documents (*.txt,*.csv)| *.txt;*.csv"
        _currentDomainName = String.Empty
        If (MainForm.dlgOpenFile.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then _currentDomainName = MainForm.dlgOpenFile.FileName
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(_currentDomainName) Then
            ' A new controller is made for each import and given this form as its data collector
            ' object, together with the form's ProgressDialog.
            mobjProcessingDialog = New ProgressDialogController
            mobjProcessingDialog.DialogCaption = "Importing..."
            mobjProcessingDialog.DataCollectorObject = Me
            mobjProcessingDialog.ProgressDialog = ProgressDialog
            mobjProcessingDialog.ShowDialog()
        End If
        Exit Sub

EventHandlerForm_Error:
        ' Errors are logged under the names given here; no message is shown.
        WriteToLog(Err.Number, Err.Description, "frmPowerExport", "cmdImportFolderUNCPathFromFile_Click")

    End Sub

    ''' <summary>
    ''' Removes the item at the given index; an index outside the list raises
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub RemoveListViewItem(ByRef ListViewName As System.Windows.Forms.ListView, ByRef ChoiceView As Integer)

        ListViewName.Items.RemoveAt(ChoiceView)

    End Sub

    ''' <summary>
    ''' Records the chosen report on step 1 and derives the wizard's step count from the number in
    ''' the report key.
    ''' </summary>
    Private Sub OnReportTreeSelected(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwBuiltinReport.AfterSelect
        Dim intRepNo As Integer

        If _currentStep = 1 Then
            _reportSelection.ReportName = eventArgs.Node.Text
            _reportSelection.ReportKey = eventArgs.Node.Name
            ' _currentProfileName holds the name of the last selected node, which is how a
            ' repeated selection of the same node is recognised.
            If _currentProfileName <> Me.tvwBuiltinReport.SelectedNode.Name Then
                _isLoading = True
                _currentProfileName = Me.tvwBuiltinReport.SelectedNode.Name
            Else
                _isLoading = False
            End If
        End If

        ' With an empty key intRepNo stays 0 and the report counts as below 100; otherwise the key
        ' must be "Report" followed by a number for CInt to succeed.
        If _reportSelection.ReportKey <> "" Then
            intRepNo = CInt(Replace(_reportSelection.ReportKey, "Report", ""))
        End If

        ' Step counts by number: below 100 gives 3, 101 to 199 gives 4, 201 to 220 gives 2, 221 to
        ' 300 gives 3, 301 to 303 gives 2. Everything else, including exactly 100 and 200, gives
        ' 2. Example: "Report250" gives 3.
        If intRepNo < 100 Then
            _selectedServerIndex = 3
        ElseIf intRepNo > 100 And intRepNo < 200 Then
            _selectedServerIndex = 4
        ElseIf intRepNo > 200 And intRepNo < 304 Then
            If intRepNo > 220 Then
                If intRepNo < 301 Then
                    _selectedServerIndex = 3
                Else
                    _selectedServerIndex = 2
                End If
            Else
                _selectedServerIndex = 2
            End If
        Else
            _selectedServerIndex = 2
        End If
        lblInfo.Text = "Step " & _currentStep & " of " & _selectedServerIndex
        If _currentStep = 1 Then
            Call UpdateStepInfo()
        End If

        'display selected report description:
        If _currentStep = 1 Then

            ' Only nodes with the "Report" image key are reports. Choosing one enables Next and
            ' shows its Tag as the description, while any other node disables Next.
            If eventArgs.Node.ImageKey = "Report" Then
                Me.HeaderLabel.Text = "Select a report from the available DAC Reports."
                Me._txtAccountFilter.Text = CStr(eventArgs.Node.Tag)
                Me.Text = "DAC Reports" & " - " & eventArgs.Node.Text
                cmdCancel.Enabled = True
                _reportSelection.ReportName = eventArgs.Node.Text
                _reportSelection.ReportKey = eventArgs.Node.Name
            Else
                cmdCancel.Enabled = False
                Me.Text = "DAC Reports"
                Me._txtAccountFilter.Text = "Select a report from the available DAC Reports."
            End If
        End If
    End Sub

#Region "Check/Uncheck all folders in listview"
    ''' <summary>
    ''' Sets the check state of every folder row to match the box, then enables Next only if some
    ''' shared folder ends up selected.
    ''' </summary>
    Private Sub OnSelectAllFoldersChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkSelectAllFolders.CheckStateChanged
        Call ReportHelpers.ModifyListItemCheckStateBR(Me.FolderGrid, Me.chkSelectAllFolders.CheckState = System.Windows.Forms.CheckState.Checked)
        Me.cmdCancel.Enabled = ReportHelpers.IsAnySharedFolderSelectedInListviewBR(Me.FolderGrid)
    End Sub
#End Region

    ''' <summary>
    ''' Preparing objects for processing dialog.
    ''' </summary>
    Public Sub Prepare()
        ' Runs the import for the file in _currentDomainName with the dialog's Cancel button
        ' hidden, then closes the dialog, refreshes the share buttons and reports the outcome.
        Dim blnStatus As Boolean
        If Not mobjProcessingDialog Is Nothing Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _currentDomainName & """. Please wait...")
            blnStatus = ImportUNCFolderPathListFromFile(_currentDomainName)
        End If
        mobjProcessingDialog.CloseDialog()
        UpdateShareButtonStates()
        ' Success means at least one path was added; a file whose entries were all skipped, or an
        ' error partway through, shows the failure message.
        If blnStatus Then
            MsgBox("Imported successfully.", MsgBoxStyle.Information, GStr_MsgCap)
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, GStr_MsgCap)
        End If

    End Sub

    ''' <summary>
    ''' Reads UNC paths from a text or CSV file and adds each reachable one to the folder grid,
    ''' returning True when at least one row was added.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        Dim blnItemWasAdded As Boolean
        Dim intFileNo As Short

        On Error GoTo EventHandlerForm_Error

        Dim strNextItem As String = ""
        Dim strLine As String = ""
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilePathName) Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' FreeFile supplies an unused file number. The file is closed at the exit label, which
            ' both the normal path and the error handler reach.
            intFileNo = FreeFile()
            FileOpen(intFileNo, strFilePathName, OpenMode.Input)
            While Not EOF(intFileNo)
                ' Input reads the next comma- or line-delimited field with its surrounding quotes
                ' removed, so the Split below only divides a quoted field that itself contains
                ' commas.
                Input(intFileNo, strLine)
                Dim splitData() As String = Split(strLine, ",")
                For Each items As String In splitData
                    strNextItem = items.Trim(" "c)
                    strNextItem = Trim(strNextItem)
                    ' A trailing backslash is dropped before validation, so "\\srv\share\" becomes
                    ' "\\srv\share".
                    If Microsoft.VisualBasic.Right(strNextItem, 1) = "\" Then strNextItem = Mid(strNextItem, 1, Len(strNextItem) - 1)
                    ' Pieces that ReportHelpers.IsValidUNCPath rejects are passed over without a
                    ' message.
                    If ReportHelpers.IsValidUNCPath(Trim(strNextItem)) Then

                        If Not mobjProcessingDialog Is Nothing Then mobjProcessingDialog.SetReportItemDescription(strNextItem)

                        Dim hwnd As IntPtr = Handle
                        Dim strServerName As String = String.Empty
                        Dim blnGetDomainName As Boolean
                        Dim strNetBIOSDomainName As String = String.Empty
                        Dim strDNSDomainName As String = String.Empty
                        Dim objBindInfo As Object = Nothing
                        Dim strErrorMsg As String = String.Empty

                        ' Outside the full version, the domain lookup and its checks run here once
                        ' before the common lookup below; a failure at either point skips to the
                        ' next field.
                        If GB_FullVersion = False Then
                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strNextItem, strServerName) Then
                                blnGetDomainName = NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strServerName, Nothing, Nothing, True, hwnd.ToInt32(), strNetBIOSDomainName, strDNSDomainName, objBindInfo)
                                If blnGetDomainName Then
                                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strNetBIOSDomainName) Then
                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                        ' Jumps to the label at the end of the While body, so the
                                        ' remaining pieces of this field are not processed and
                                        ' reading continues with the next field in the file.
                                        GoTo ProgressBarVisibility
                                    End If
                                Else
                                    strErrorMsg = "An unknown error occurred."
                                    ' When the lookup returns bind info, its element 1 is shown as
                                    ' the error text; otherwise a generic message is used.
                                    If Not IsNothing(objBindInfo) Then
                                        strErrorMsg = objBindInfo(1)
                                        objBindInfo = Nothing
                                    End If
                                    MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strServerName) & ":" & vbNewLine & strErrorMsg, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    GoTo ProgressBarVisibility
                                End If
                            End If
                        End If

                        ' If no computer name can be parsed from the path, no lookup runs and both
                        ' domain names stay empty, so the path is added with an empty fourth
                        ' argument.
                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strNextItem, strServerName) Then
                            blnGetDomainName = NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strServerName, Nothing, Nothing, True, hwnd.ToInt32(), strNetBIOSDomainName, strDNSDomainName, objBindInfo)
                            If blnGetDomainName Then
                                If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strNetBIOSDomainName) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    GoTo ProgressBarVisibility
                                End If
                            Else
                                strErrorMsg = "An unknown error occurred."
                                If Not IsNothing(objBindInfo) Then
                                    strErrorMsg = objBindInfo(1)
                                    objBindInfo = Nothing
                                End If
                                MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & _
                                       "The following error occurred while connecting to " & Trim(strServerName) & ":" & vbNewLine & strErrorMsg, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                GoTo ProgressBarVisibility
                            End If
                        End If

                        ' With both the NetBIOS and DNS names known, the row's fourth argument is
                        ' "D", then the NetBIOS name, a backslash and the DNS name; otherwise it
                        ' is empty. In both cases the path must exist as a folder or a file, or a
                        ' message is shown and the field is skipped.
                        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strNetBIOSDomainName) And Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDNSDomainName) Then
                            Dim UserName As String = String.Empty
                            UserName = "D" & strNetBIOSDomainName & "\" & strDNSDomainName
                            If Not Directory.Exists(strNextItem) And Not File.Exists(strNextItem) Then
                                MsgBox("Unable to access """ & strNextItem & """", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                GoTo ProgressBarVisibility
                            End If
                            AddSharedFolderRow(Me.FolderGrid, strNextItem, _sharedFoldersCollection, UserName)
                        Else
                            If Not Directory.Exists(strNextItem) And Not File.Exists(strNextItem) Then
                                MsgBox("Unable to access """ & strNextItem & """", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                GoTo ProgressBarVisibility
                            End If
                            AddSharedFolderRow(Me.FolderGrid, strNextItem, _sharedFoldersCollection, "")
                        End If

                        ' Set once any row is added; entries skipped later do not clear it.
                        blnItemWasAdded = True
                    End If
                Next
ProgressBarVisibility:
            End While
        End If

EventHandlerForm_Exit:
        ' A non-zero file number means FreeFile ran, so the file is closed here; the wait cursor
        ' set above is also restored.
        If intFileNo Then FileClose(intFileNo)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ImportUNCFolderPathListFromFile = blnItemWasAdded
        Exit Function

EventHandlerForm_Error:
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "ImportUNCFolderPathListFromFile")
        ' Any runtime error makes the whole import return False, even if rows were already added.
        blnItemWasAdded = False
        Resume EventHandlerForm_Exit
    End Function

    ''' <summary>
    ''' Fills collItems with the distinct, non-empty host names stored for the given report in
    ''' tblHostsListForObjectEnum. Access opens the Reports database through ADODB objects; SQL
    ''' Server uses the Ex helpers and prefixes the table with GetSQLTablesName and the Reports
    ''' table prefix. If the connection or recordset cannot be opened, the list is left as it was.
    ''' </summary>
    Private Sub LoadHostsForReport(ByVal strRepName As String, ByRef collItems As List(Of String))

        Dim rs As Object = Nothing
        Dim cn As Object = Nothing
        Dim blnDBConnection As Boolean = False
        Dim blnIsRsOpen As Boolean = False
        Dim strSQLTableName As String = String.Empty


        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            cn = CreateObject("ADODB.Connection")
            blnDBConnection = ReportHelpers.OpenConnection(cn, GObj_DataHandler.DbName("Reports"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnDBConnection = ReportHelpers.OpenDBConnectionEx(cn, GObj_DataHandler.SingleSQLDbName("Reports"))
            strSQLTableName = GObj_DataHandler.GetTableResName("Reports")
        End If

        If blnDBConnection Then
            Dim strHostName As String
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rs = CreateObject("ADODB.Recordset")
                blnIsRsOpen = ReportHelpers.OpenRecordSet(rs, "Select * from tblHostsListForObjectEnum where [Report Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strRepName), cn, ReportHelpers.CursorTypes.adOpenForwardOnly,
                ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnIsRsOpen = OpenRecordsetEx(cn, rs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strSQLTableName & "tblHostsListForObjectEnum] where [Report Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strRepName))
            End If
            If blnIsRsOpen Then
                While Not rs.eof
                    strHostName = String.Empty

                    strHostName = rs("Host Name").value

                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strHostName) Then
                        If Not collItems.Contains(strHostName) Then collItems.Add(strHostName)
                    End If
                    rs.MoveNext()
                End While
                ' The recordset and the connection are closed with the helpers that match the back
                ' end that opened them.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(rs, True)
                Else
                    ReportHelpers.CloseRecordsetEx(rs)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(cn)
            Else
                ReportHelpers.CloseDBConnectionEx(cn)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when any host in the list has no status record for the given report.
    ''' </summary>
    Private Function HasMissingReportStatus(ByRef HostsColl As List(Of String), ByRef strReportName As String, ByRef strSQLTableName As String) As Boolean
        ' Hosts are checked in order against the status table. The first host without a status row
        ' ends the search with True; an empty host list returns False.
        Dim TempString As String = String.Empty
        Dim ComputerName As String = String.Empty
        Dim HasData As Boolean
        '
        HasMissingReportStatus = False
        '
        Dim strReportName2 As String = Mid(strReportName, InStr(strReportName, "-") + 1)
        '
        If HostsColl.Count > 0 Then
            ' The status report name is the part after the first hyphen, so
            ' "Reports-Enumeration-UserGroups" becomes "Enumeration-UserGroups"; without a hyphen
            ' InStr gives 0 and the whole name is used.
            For Each Computer As String In HostsColl
                ' "DOMAIN\PC1" is reduced to "PC1"; without a backslash the first character is
                ' dropped, so "XPC1" also gives "PC1". The name is then matched as "\\PC1" in the
                ' Src column.
                If InStr(Computer, "\") <> 0 Then
                    ComputerName = Mid(Computer, InStr(Computer, "\") + 1)
                Else
                    ComputerName = Mid(Computer, 2)
                End If
                '
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Access reads tblStatus; SQL Server reads BRtblStatus with the configured
                    ' table prefix.
                    TempString = "Select * from [" & "tblStatus" & "] where [Src]" & " = " & _
                    NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ComputerName) & "  And [ReportName]" & " = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName2)
                Else
                    TempString = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "BRtblStatus" & "] where [Src]" & " = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ComputerName) & _
                    "  And [ReportName]" & " = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName2)
                End If
                ' ReportHelpers.HasData runs the query, and strSQLTableName is passed through to
                ' it.
                HasData = ReportHelpers.HasData(TempString, strSQLTableName)
                If HasData = False Then
                    HasMissingReportStatus = True
                    Exit Function
                End If
            Next
        End If
    End Function

End Class
End Namespace
