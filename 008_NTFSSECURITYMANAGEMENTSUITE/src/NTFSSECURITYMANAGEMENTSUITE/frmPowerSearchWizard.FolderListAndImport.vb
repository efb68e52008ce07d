' Drives the folder-list step of the search wizard. It also handles moving back a step, importing
' UNC folder paths from a text or CSV file, and reading host and status rows from the Power Search
' database. An import starts in OnImportFileClick, which stores the chosen file path in
' _currentShare and opens a ProgressDialogController with this form as its data collector. Prepare
' then reads _currentShare and hands it to ImportUNCFolderPathListFromFile, which adds rows to
' GridFolderList and _selectedShares through AddShareRow. Navigation depends on the shared
' _currentStep counter and on ACEOption, which together pick the panel shown.
Option Strict Off
Option Explicit On

Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form
    Private _reportKey As String = "Report255"
    Private _auditSelection As New AuditInfoSelection
    Private _searchInfo As New SearchInfo
    Private _exportFilePath As String = String.Empty
    Private WithEvents objStatusUpdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(True)
    Private _isCancelled2 As Boolean = False
    Private _hasServers As Boolean = False
    Private _isAllFoldersSelected As Boolean = False
    Private _hostNameList As New List(Of String)
    Private _computerNameList As New List(Of String)
    Private _accountNames As New List(Of String)
    Private _levelNames As New Dictionary(Of Integer, String)
    Private _isDomainResolved As Boolean = False
    Private _isAuditEnabled As Boolean = False
    Private _isListSorted As Boolean = False
    Private _lastSearchTerm As String = String.Empty
    Private _domainByComputer As New Dictionary(Of String, String)
    Private _domainByPath As New Dictionary(Of String, String)
    Private _errorMessagesByIndex As New Dictionary(Of Integer, String)
    Private _domainList As New List(Of String)
    Private _skippedPathList As New List(Of String)
    Private _importCount As Integer = 0
    Private _lastTaskName As String = String.Empty
    Private _excludedFolders As New List(Of String)

    Public Sub New()
        InitializeComponent()
        ' The flag is set only after InitializeComponent returns, so it is still False while the
        ' designer code assigns control properties and raises their change events.
        _isInitialized = True
    End Sub

    Public Sub New(ByVal ACEType As String)
        InitializeComponent()
        ' ACEOption ("DACL", "SACL" or "ACL") chooses which panels GoToPreviousStep shows at steps
        ' 2 and 3; the parameterless constructor leaves it at its declared default.
        ACEOption = ACEType
        _isInitialized = True
    End Sub

    'disables Add Folder button when the textbox is empty
    Private Sub UpdateAddFolderButtonState(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFolderPath.TextChanged
        ' Trim makes whitespace-only text count as empty, so "   " gives length 0 and the button
        ' stays disabled.
        cmdAddFolder.Enabled = Len(Trim(txtFolderPath.Text)) <> 0
    End Sub

    Private Sub FolderPathKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFolderPath.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        ' Enter (character 13) acts as a click on Add Folder, so a path can be added from the
        ' keyboard.
        If KeyAscii = 13 Then
            AddFolderButton_Click(cmdAddFolder, New System.EventArgs())
        End If
        eventArgs.KeyChar = ChrW(AscW(eventArgs.KeyChar))
        ' KeyAscii is 0 only for a NUL character, which is then marked handled so the textbox
        ' ignores it.
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub HandleNoOp(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    End Sub

    Private Sub EditSelectedFolder(sender As Object, e As System.EventArgs) Handles cmdEditFolderSettings.Click
        If GridFolderList.SelectedRows.Count > 0 Then
            Dim objSharedFolder As New SharedFolderInfo
            ' Column 0 holds the folder name, column 1 the include-subfolders flag and column 2
            ' the level text; only the first selected row is edited.
            objSharedFolder.SharedFolderName = GridFolderList.SelectedRows(0).Cells(0).Value
            objSharedFolder.IncludeSubFolders = GridFolderList.SelectedRows(0).Cells(1).Value
            ' "All" and "Not Applicable" both map to level 0; any other text is converted
            ' implicitly under Option Strict Off, so a non-numeric value would raise a conversion
            ' error.
            If GridFolderList.SelectedRows(0).Cells(2).Value = "All" Or GridFolderList.SelectedRows(0).Cells(2).Value = "Not Applicable" Then
                objSharedFolder.SubFolderLevel = 0
            Else
                objSharedFolder.SubFolderLevel = GridFolderList.SelectedRows(0).Cells(2).Value
            End If
            ' The dialog receives the share collection and the source grid by reference, along
            ' with the folder info.
            objSharedFolder.SharedFoldersListCollection = _selectedShares
            objSharedFolder.SourceSharedFoldersDataGridView = GridFolderList
            frmFolderOptions.gSharedFolderInfo = objSharedFolder
            frmFolderOptions.ShowDialog()
            frmFolderOptions = Nothing
            objSharedFolder = Nothing
        Else
            MessageBox.Show("Select a folder in the list", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub AddListViewItemView(ByRef objLW As ListView, ByRef vObjLI As ListViewItem)
        Dim lsvItem As ListViewItem

        ' A newly added ListViewItem has exactly one subitem, its own text, so the Else branch
        ' below is the one that runs for a fresh item.
        lsvItem = objLW.Items.Add(vObjLI.Name, vObjLI.Text, "")

        'Set the value to the new column
        If lsvItem.SubItems.Count > 1 Then
            lsvItem.SubItems(0).Text = vObjLI.SubItems(0).Text
        Else
            ' Inserts the second column; SubItems(0) of the source item is its main text, so the
            ' new column repeats vObjLI.Text.
            lsvItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, vObjLI.SubItems(0).Text))
        End If
    End Sub

    Private Sub AddGridRowToListView(ByRef objLW As ListView, ByRef objDataGridViewRow As DataGridViewRow)
        Dim lsvItem As ListViewItem
        ' Cell values are turned into text with ToString, so a row whose cell 0 or cell 1 is
        ' Nothing raises an exception here.
        lsvItem = objLW.Items.Add(objDataGridViewRow.Cells(0).Value.ToString, objDataGridViewRow.Cells(0).Value.ToString, "")

        'Set the value to the new column
        If lsvItem.SubItems.Count > 1 Then
            lsvItem.SubItems(0).Text = objDataGridViewRow.Cells(1).Value.ToString
        Else
            ' For a row ("\\srv\share", True) the item text becomes "\\srv\share" and the inserted
            ' second column becomes "True".
            lsvItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, objDataGridViewRow.Cells(1).Value.ToString))
        End If
    End Sub

    Private Sub RefreshButtonStates(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ResetFilterState()
        ' cmdCancel works as the wizard's Next button (GoToPreviousStep sets its caption to
        ' "&Next"), so it is enabled only when the results grid has rows.
        cmdCancel.Enabled = GridSearchResults.Rows.Count > 0
    End Sub

    ''' <summary>
    ''' cmdOK works as the Back button; each click moves exactly one step back and re-shows that
    ''' step's panel.
    ''' </summary>
    Private Sub GoToPreviousStep(sender As Object, e As System.EventArgs) Handles cmdOK.Click
        ' Tooltips are cleared so hints from the step being left do not remain attached to its
        ' controls.
        HeaderToolTip.RemoveAll()
        FieldToolTip.RemoveAll()
        TipToolTip.RemoveAll()

        ' Both branches decrement by one, so the result does not depend on whether the wizard was
        ' on its last step.
        If _currentStep = _lastStep Then
            _currentStep -= 1
        Else
            _currentStep -= 1
        End If
        If _currentStep = 1 Then
            ' Step 1 is the first step, so Back is disabled there.
            cmdOK.Enabled = False
        End If
        ' Going back always leaves a later step, so Next is restored with its normal caption and
        ' enabled.
        cmdCancel.Text = "&Next"
        cmdCancel.Enabled = True

        ' Panels are brought to the front rather than hiding the others. An ACEOption outside the
        ' three known values shows no panel at step 2, and steps above 4 show none.
        If _currentStep = 1 Then
            pnlFolders.Visible = True
            pnlFolders.BringToFront()
        ElseIf _currentStep = 2 Then
            If ACEOption = "DACL" Then
                PermissionsPanel.Visible = True
                PermissionsPanel.BringToFront()
                FolderTreeView.ExpandAll()
            ElseIf ACEOption = "SACL" Then
                FilterPanel.Visible = True
                FilterPanel.BringToFront()
                TrusteeTreeView.ExpandAll()
            ElseIf ACEOption = "ACL" Then
                PreviewPanel.Visible = True
                PreviewPanel.BringToFront()
                SecurityTreeView.ExpandAll()
            End If
        ElseIf _currentStep = 3 Then
            If ACEOption = "DACL" Then
                pnlACLAccountsSelection.Visible = True
                pnlACLAccountsSelection.BringToFront()
            Else
                pnlAccountsSelection.Visible = True
                pnlAccountsSelection.BringToFront()
            End If
        ElseIf _currentStep = 4 Then
            AccountsPanel.Visible = True
            AccountsPanel.BringToFront()
        End If
        UpdateSearchStepText()
    End Sub

    'Imports a list of UNC folder path from a txt / csv file
    Private Sub OnImportFileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click

        On Error GoTo ErrorHandler

        MainForm.dlgOpenFile.FileName = ""
		MainForm.dlgOpenFile.Filter = "Text And CSV Documents (*.txt,*.csv)| *.txt;*.csv"

        ' Cleared before the dialog opens, so cancelling it leaves the path empty and no import
        ' runs.
        _currentShare = String.Empty

        If MainForm.dlgOpenFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            _currentShare = MainForm.dlgOpenFile.FileName
		End If

		If Not ISEmpty(_currentShare) Then
            ' The progress dialog gets this form as its data collector; ShowDialog is modal, so
            ' this handler waits until the import dialog closes.
            mobjProcessingDialog = New ProgressDialogController
            mobjProcessingDialog.DialogCaption = "Importing..."
            mobjProcessingDialog.DataCollectorObject = Me
            mobjProcessingDialog.ProgressDialog = ProgressDialog
            mobjProcessingDialog.ShowDialog()
        End If
        Exit Sub
ErrorHandler:
        ' Any error in this handler is only logged; the user sees no message.
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "cmdImportFolderUNCPathFromFile_Click")
    End Sub

	Private Sub RemoveListViewItemAt(ByRef vWhichList As ListView, ByRef vWhatKey As Integer)
        ' An index outside the list raises ArgumentOutOfRangeException.
        vWhichList.Items.RemoveAt(vWhatKey)
	End Sub

	Private Sub ToggleAllFoldersSelection(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkSelectAllFolders.CheckStateChanged
        ' The whole grid is checked or unchecked to match the Select All box.
        ModifyListItemCheckStateBR(GridFolderList, chkSelectAllFolders.CheckState = System.Windows.Forms.CheckState.Checked)

        ' Next is enabled whenever the grid holds rows or a shared folder is reported as selected.
        cmdCancel.Enabled = GridFolderList.Rows.Count > 0 Or (IsAnySharedFolderSelectedInListviewBR(GridFolderList))
	End Sub

    Public Sub Prepare()
        Dim blnTaskProcessed As Boolean

        If Not mobjProcessingDialog Is Nothing Then
            ' Set the appropriate properties
            mobjProcessingDialog.ShowCancelButton(False)
            ' Cancel is hidden because the import loop has no cancellation check.
            mobjProcessingDialog.SetReportDescription("Processing """ & _currentShare & """. Please wait...")
            blnTaskProcessed = ImportUNCFolderPathListFromFile(_currentShare)
        End If

        mobjProcessingDialog.CloseDialog()
		Call UpdateButtonStates()
		' The message depends on the import's return value, which is True only when at least one
		' row was added to the grid.
		If blnTaskProcessed Then
			MsgBox("Imported successfully.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
		Else
			MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
		End If
	End Sub

    ''' <summary>
    ''' Returns True once any valid, reachable path has been added. An error returns False even if
    ''' rows were added before it, and those rows stay in the grid.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        Dim blnEntriesFound As Boolean
        Dim KeyAscii As Short
        Dim strUNCPath As String = ""
        Dim strLine As String = ""
        Dim arrComputerList As New List(Of String)
        Dim strComputerName As String
        Dim strDomainNetbiosName As String
        Dim strDomainName As String
        Dim pvtArrVals As Object
        Dim strErrorDescription As String

        ' Errors jump to the handler, which logs them and resumes at ProcedureExit so the file is
        ' still closed and the cursor restored.
        On Error GoTo ErrorHandler

        If Not ISEmpty(strFilePathName) Then


            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            'Get the next free file descriptor index for importing entries from the file
            KeyAscii = FreeFile()

            'Open the file for reading
            FileOpen(KeyAscii, strFilePathName, OpenMode.Input)

            'Traverse the entries till end of file
            Do While Not EOF(KeyAscii)
                ' Input reads one comma- or line-delimited field per call, so the Split below
                ' mostly sees a single value; a quoted field may still contain commas.
                Input(KeyAscii, strLine)

                'Split the line into individual folder path separated by comma
                For Each strUNCPath In Split(strLine, ",")

                    strUNCPath = strUNCPath.Trim(" ")
                    strUNCPath = Trim(strUNCPath)
                    If Microsoft.VisualBasic.Right(strUNCPath, 1) = "\" Then
                        ' Only one trailing backslash is removed: "\\srv\share\" becomes
                        ' "\\srv\share".
                        strUNCPath = Mid(strUNCPath, 1, Len(strUNCPath) - 1)
                    End If

                    'Make sure the value is a valid UNC path
                    If IsValidUNCPath(Trim(strUNCPath)) Then
                        'Display the current line being processed in the dialog
						If Not mobjProcessingDialog Is Nothing Then mobjProcessingDialog.SetReportItemDescription(strUNCPath)

						' Per-entry results are reset so domain values from the previous path
						' cannot carry over to this one.
						strComputerName = String.Empty
						strDomainNetbiosName = String.Empty
						strDomainName = String.Empty
						pvtArrVals = Nothing
                        strErrorDescription = String.Empty

                        ' In the non-full version the domain lookup below runs in this block,
                        ' before the shared one that follows.
                        If Not mGlob.GB_FullVersion Then

                            If GetComputerNameFromUncPath(strUNCPath, strComputerName) Then    ' whether it is computer or not

                                If Not arrComputerList.Contains(strComputerName) Then

                                    If GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainNetbiosName, strDomainName, pvtArrVals) Then
                                        If Not ISEmpty(strDomainNetbiosName) Then
                                        Else
                                            MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                            Continue For
                                        End If
                                    Else
                                        strErrorDescription = "An unknown error occurred."
                                        ' On failure the lookup's output array carries the error
                                        ' text at index 1; without it a generic message is shown.
                                        If Not IsNothing(pvtArrVals) Then
                                            strErrorDescription = pvtArrVals(1)
                                            pvtArrVals = Nothing
                                        End If
                                        MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrorDescription, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                        ' A computer whose lookup failed is remembered, so later
                                        ' paths on the same computer skip the lookup and are not
                                        ' added at the check below.
                                        arrComputerList.Add(strComputerName)

                                        Continue For
                                    End If
                                End If
                            End If

                        End If

                        ' This block runs in every version. A lookup that succeeds but returns an
                        ' empty NetBIOS name is not remembered, so each later path on that
                        ' computer repeats the lookup and the message.
                        If GetComputerNameFromUncPath(strUNCPath, strComputerName) Then    ' whether it is computer or not

                            If Not arrComputerList.Contains(strComputerName) Then
                                If GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainNetbiosName, strDomainName, pvtArrVals) Then
                                    If Not ISEmpty(strDomainNetbiosName) Then
                                    Else
                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                        Continue For
                                    End If
                                Else
                                    strErrorDescription = "An unknown error occurred."
                                    If Not IsNothing(pvtArrVals) Then
                                        strErrorDescription = pvtArrVals(1)
                                        pvtArrVals = Nothing
                                    End If
                                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrorDescription, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    arrComputerList.Add(strComputerName)

                                    Continue For
                                End If
                            End If
                        End If


                        ' Paths on a computer recorded as failed are dropped without a further
                        ' message.
                        If Not arrComputerList.Contains(strComputerName) Then

                            If Not ISEmpty(strDomainNetbiosName) And Not ISEmpty(strDomainName) Then
                                Dim strDomainAndUserName As String = String.Empty
                                ' Built as "D", the NetBIOS name, a backslash, then the domain
                                ' name: "CORP" and "corp.local" give "DCORP\corp.local". It is
                                ' passed to AddShareRow.
                                strDomainAndUserName = "D" & strDomainNetbiosName & "\" & strDomainName

                                Dim bValidPath As Boolean = True
                                ' The path must exist as a directory or a file; otherwise a
                                ' message is shown and the entry is skipped.
                                If Not IO.Directory.Exists(strUNCPath) And Not IO.File.Exists(strUNCPath) Then
                                    MsgBox("Unable to access """ & strUNCPath & """", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    bValidPath = False
                                    Continue For
                                End If
                                If bValidPath Then
                                    AddShareRow(GridFolderList, strUNCPath, _selectedShares, strDomainAndUserName)
                                End If
                            Else
                                ' When no domain was resolved, the row is added with an empty
                                ' domain string after the same existence check.
                                Dim bValidPath As Boolean = True
                                If Not IO.Directory.Exists(strUNCPath) And Not IO.File.Exists(strUNCPath) Then
                                    MsgBox("Unable to access """ & strUNCPath & """", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    bValidPath = False
                                    Continue For
                                End If
                                If bValidPath Then
                                    AddShareRow(GridFolderList, strUNCPath, _selectedShares, "")
                                End If
                            End If

                            ' Reached only after AddShareRow, because every rejected entry leaves
                            ' earlier through Continue For.
                            blnEntriesFound = True
                        End If


                    End If

                Next strUNCPath
            Loop
        End If
ProcedureExit:
        ' KeyAscii is nonzero only after FreeFile ran; with an empty path no file number was taken
        ' and nothing is closed.
        If KeyAscii Then
            FileClose(KeyAscii)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ImportUNCFolderPathListFromFile = blnEntriesFound
        Exit Function
ErrorHandler:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "ImportUNCFolderPathListFromFile")
        blnEntriesFound = False
        Resume ProcedureExit
	End Function

    ''' <summary>
    ''' Get host list for collect object type
    ''' </summary>
    Private Sub LoadHostsForTask(ByVal strTaskName As String, ByRef blObjectTypeHostList As List(Of String))
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim bConnection As Boolean

        Dim blnIsCreated As Boolean = False
        Dim strSQLServerTableName As String = String.Empty
        Dim strHostName As String = String.Empty


        bConnection = False
        ' The backend type chooses both the connection helper and the query form: Access opens the
        ' Power Search database directly, while SQL Server also needs a table-name prefix.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            bConnection = ReportHelpers.OpenConnection(objConnection, StartupModule.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            bConnection = ReportHelpers.OpenDBConnectionEx(objConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
            strSQLServerTableName = StartupModule.GObj_DataHandler.GetTableResName("Power Search")
        End If

        If bConnection Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objRecordSet = CreateObject("ADODB.Recordset")
                ' The task name is passed through Quotes before it is placed in the WHERE clause.
                blnIsCreated = ReportHelpers.OpenRecordSet(objRecordSet, "Select * from tblHostsListForObjectEnum" & " where [TaskName] = " & Quotes(strTaskName), objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnIsCreated = mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [" & ADConnectionManager.GetSQLTablesName & strSQLServerTableName & "tblHostsListForObjectEnum]" & " where [TaskName] = " & Quotes(strTaskName))
            End If

            If blnIsCreated Then
                Do Until objRecordSet.eof
                    strHostName = String.Empty
                    strHostName = objRecordSet("Host Name").value
                    ' Empty host names and duplicates are skipped. The caller's list is appended
                    ' to and never cleared, so hosts already in it are kept.
                    If Not ISEmpty(strHostName) AndAlso Not blObjectTypeHostList.Contains(strHostName) Then
                        blObjectTypeHostList.Add(strHostName)
                    End If
                    objRecordSet.MoveNext()
                Loop

                ' The recordset and connection are closed with helpers that match the backend they
                ' were opened with.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objRecordSet, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objRecordSet)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as one host has no status row for the report, and False for an empty
    ''' host list.
    ''' </summary>
    Private Function HasPendingReportStatus(ByRef blObjectTypeHostList As List(Of String), ByRef strTaskName As String, ByRef strDatabaseName As String, ByVal strSQLServerTableName As String) As Boolean
        Dim blnPending As Boolean
        Dim strHostName As String
        Dim strSQL As String = String.Empty

        blnPending = False
        ' The report name is the text after the first "-": "Scan-Folders" gives "Folders". With no
        ' "-", InStr returns 0 and the whole task name is used.
        Dim strReportName As String = Mid(strTaskName, InStr(strTaskName, "-") + 1)

        If blObjectTypeHostList.Count > 0 Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Access has no table prefix; the parameter is ByVal, so blanking it does not
                ' affect the caller.
                strSQLServerTableName = String.Empty
            End If

            For Each strHost As String In blObjectTypeHostList
                ' "CORP\SRV1" gives "SRV1" (text after the first backslash); a name without a
                ' backslash loses its first character, so "XSRV1" gives "SRV1".
                If InStr(strHost, "\") <> 0 Then
                    strHostName = Mid(strHost, InStr(strHost, "\") + 1)
                Else
                    strHostName = Mid(strHost, 2)
                End If
                ' Status rows record the source as a UNC host, so the host is queried with a "\\"
                ' prefix, e.g. "\\SRV1".
                strSQL = "Select * from [" & ADConnectionManager.GetSQLTablesName & strSQLServerTableName & "tblStatus]where [Src] = " & Quotes("\\" & strHostName) & "  And [ReportName] = " & Quotes(strReportName)
                ' The loop stops at the first host without a status row, so later hosts are not
                ' queried.
                If Not ReportHelpers.HasData(strSQL, strDatabaseName) Then
                    blnPending = True
                    Exit For
                End If
            Next
        End If

        Return blnPending
    End Function
End Class
End Namespace
