' Drives part of a multi-step built-in report wizard: picking a report, listing accounts, stepping
' back, and importing UNC folder paths from a text or CSV file into the folder grid. Selecting a
' report sets TotalSteps from the number inside the report key, and the step label and
' ToggleFrames follow CurrentStep. Importing is split in two: ImportFromFile stores the chosen
' path in _importFilePath and shows a ProgressDialogController with this form as its data
' collector, and Prepare reads that same field and dialog, runs ImportUNCFolderPathListFromFile,
' then closes the dialog and reports the outcome. Each database helper branches on the back end,
' Access or SQL Server, to choose connection, recordset and table-name handling.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NtfsSecurityReports
Imports NtfsSecurityReports.ReportHelpers
Imports NtfsSecurityReports.StartupModule
Imports Pelvera.Windows.Application.UI

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizardForPermission
    Inherits Form

    Dim _isEnumerating As Boolean = False
    Dim _searchInfo As New SearchInfo
    Dim _domainControllers As New Dictionary(Of String, String)
    Dim _nameLookup As New Dictionary(Of String, String)
    Dim _folderLevelNames As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Declared WithEvents so methods of this form can attach to the updater's events through
    ''' Handles clauses.
    ''' </summary>
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(True)
    Dim _pendingCount As Integer = 0
    Dim _cancelRequested As Boolean = False
    Dim _importFilePath2 As String = String.Empty
    Dim _targetFilter As String = String.Empty
    Dim _selectedFolders As New List(Of String)
    Dim _hideIdentical As Boolean = False
    Dim _includeSid As Boolean = False
    Dim _includeMembers As Boolean = False
    Dim _excludeInherit As Boolean = False
    Dim _allowFilters As Boolean = False

    ''' <summary>
    ''' Lists accounts into lvwAccountsList: in folder mode by the first server under the "dc" node,
    ''' otherwise by the computers of the chosen settings profile.
    ''' </summary>
    Private Sub EnumerateAccounts(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdShowAccounts.Click
        Dim strSearchByName As String = String.Empty
        Dim lststrComputerList As New List(Of String)
        ' With all three account-type boxes unchecked there is nothing to list, so the user is
        ' warned and no query runs.
        If (chkUser.CheckState = System.Windows.Forms.CheckState.Unchecked) And (chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Unchecked) And (chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Unchecked) Then
            MsgBox("Select an account type", MsgBoxStyle.Exclamation, GStr_MsgCap)
            Exit Sub
        End If
        If FolderModeRadio.Checked Then
            ' If the "dc" node has no children, strSearchByName stays empty and only the later
            ' BuildAccountFilter call runs, with an empty name.
            If tvwSelected.Nodes("dc").GetNodeCount(False) > 0 Then
                strSearchByName = tvwSelected.Nodes("dc").FirstNode.Text
                ' Keeps only the part after the first backslash: "CORP\FS01" gives InStr 5, and
                ' Mid from 6 yields "FS01".
                If InStr(strSearchByName, "\") Then
                    strSearchByName = Mid(strSearchByName, InStr(strSearchByName, "\") + 1)
                End If
                PrepareUserGroupEnumeration()
                ' IIf evaluates both of its arguments, so DbName and SingleSQLDbName are both
                ' called for "Enumerator" before one result is chosen by the back end.
                BuildAccountFilter(Me.lvwAccountsList, strSearchByName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")))
            End If
        ElseIf AllAccountsRadio.Checked Then
            ' No selection or the placeholder entry means no profile was chosen, so no computers
            ' are loaded and the filter below gets an empty list.
            If Me.SettingsComboBox.SelectedItem IsNot Nothing AndAlso Me.SettingsComboBox.SelectedItem.ToString <> "--Select a Profile--" Then
                Call GetComputerListView(Me.SettingsComboBox.SelectedItem.ToString, lststrComputerList)
                Dim lststrTrusteesInReport As New List(Of String)
                ' Hosts that FindUnreportedHosts puts into lststrTrusteesInReport go to
                ' PrepareEnumerationTables only when at least one was returned.
                FindUnreportedHosts(lststrComputerList, "Reports-Enumeration-UserGroups", (IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))), lststrTrusteesInReport)
                If lststrTrusteesInReport.Count > 0 Then
                    PrepareEnumerationTables(lststrTrusteesInReport)
                End If
            End If
        End If


        If FolderModeRadio.Checked Then
            BuildAccountFilter(Me.lvwAccountsList, strSearchByName, (IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))))
        Else
            ' Reached in all-accounts mode, and also when neither radio is checked;
            ' lststrComputerList is then empty unless a profile was loaded above.
            BuildAccountTypeFilter(Me.lvwAccountsList, lststrComputerList, (IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator"))))
        End If
    End Sub

    ''' <summary>
    ''' cmdOK acts as the Back button and cmdCancel as Next in this wizard, so this steps back one
    ''' page and re-enables Next.
    ''' </summary>
    Private Sub GoToPreviousStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Me.HelpToolTip.RemoveAll()
        Me.StatusToolTip.RemoveAll()
        Me.HintToolTip.RemoveAll()
        ' Both branches lower CurrentStep by exactly one.
        If CurrentStep = TotalSteps Then
            CurrentStep = (CurrentStep - 1)
        Else
            CurrentStep = (CurrentStep - 1)
        End If
        ' When opened from the action pane the first step is not shown, so both numbers drop by
        ' one: CurrentStep 3 of 5 displays "Step 2 of 4".
        If IsInputFromActionPane Then
            lblInfo.Text = "Step " & CurrentStep - 1 & " of " & TotalSteps - 1
        Else
            lblInfo.Text = "Step " & CurrentStep & " of " & TotalSteps
        End If
        cmdCancel.Text = "&Next"
        cmdCancel.Enabled = True
        ToggleFrames()
    End Sub
    ''' <summary>
    ''' Errors here are written to the log and the click returns without a message.
    ''' </summary>
    Private Sub ImportFromFile(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdImportFolderUNCPathFromFile.Click
        On Error GoTo ErrHandler

        MainForm.dlgOpenFile.FileName = ""
        MainForm.dlgOpenFile.Filter = "Text And CSV Documents (*.txt,*.csv)| *.txt;*.csv"
        ' Cleared before the dialog so that cancelling leaves an empty path and nothing is
        ' imported.
        _importFilePath = String.Empty
        If MainForm.dlgOpenFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            _importFilePath = MainForm.dlgOpenFile.FileName
        End If
        If ISEmpty(_importFilePath) = False Then
            mobjProcessingDialog = New ProgressDialogController
            mobjProcessingDialog.DialogCaption = "Importing..."
            mobjProcessingDialog.DataCollectorObject = Me
            mobjProcessingDialog.ProgressDialog = ProgressDialog
            mobjProcessingDialog.ShowDialog()
        End If
        Exit Sub
ErrHandler:
        Call WriteToLog(Err.Number, Err.Description, "frmPowerExport", "cmdImportFolderUNCPathFromFile_Click")
    End Sub
    ''' <summary>
    ''' Removes by position; an index outside the Items range makes the ListView collection throw.
    ''' </summary>
    Private Sub RemoveListItemAt(ByRef objControl As ListView, ByRef pintIndex As Integer)
        objControl.Items.RemoveAt(pintIndex)
    End Sub

    ''' <summary>
    ''' The form starts with _isLoading set; OnReportNodeSelected later sets it again depending on
    ''' whether the selected node changed.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me._isLoading = True
    End Sub

    ''' <summary>
    ''' On step 1 records the chosen report and derives TotalSteps from its key; _isLoading becomes
    ''' true only when the selected node's name differs from _currentServer.
    ''' </summary>
    Private Sub OnReportNodeSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwBuiltinReport.AfterSelect
        If CurrentStep = 1 Then
            _reportSelection.ReportName = e.Node.Text
            _reportSelection.ReportKey = e.Node.Name
            If Me._currentServer <> Me.tvwBuiltinReport.SelectedNode.Name Then
                Me._isLoading = True
                Me._currentServer = Me.tvwBuiltinReport.SelectedNode.Name
            Else
                Me._isLoading = False
            End If
        End If
        ' An empty ReportKey leaves this at 0, which falls into the first branch and gives 3
        ' steps.
        Dim ComputerNumValue As Integer
        If _reportSelection.ReportKey <> "" Then
            ' Strips "Report" and converts the rest, for example "Report215" becomes 215 and gives
            ' 3 steps; a remainder that is not numeric makes CInt throw.
            ComputerNumValue = CInt(Replace(_reportSelection.ReportKey, "Report", ""))
        End If

        ' Below 100 gives 3 steps, 101 to 199 gives 4, 201 to 220 gives 3 (server, then folders)
        ' and 221 to 299 gives 5 (server, accounts, server, folders), as ToggleFrames runs them.
        ' Exactly 100, 200 and anything from 300 up fall to the last branch and give 2.
        If ComputerNumValue < 100 Then
            TotalSteps = 3
        ElseIf ComputerNumValue > 100 And ComputerNumValue < 200 Then
            TotalSteps = 4
        ElseIf ComputerNumValue > 200 And ComputerNumValue < 300 Then
            If ComputerNumValue > 220 Then
                TotalSteps = 5
            Else
                TotalSteps = 3
            End If
        Else
            TotalSteps = 2
        End If
        lblInfo.Text = "Step " & CurrentStep & " of " & TotalSteps
        If CurrentStep = 1 Then
            UpdateStepPrompts()
        End If
        If CurrentStep = 1 Then
            ' Only nodes with the "Report" image are reports; any other node disables Next and
            ' shows the prompt instead of a description.
            If e.Node.ImageKey = "Report" Then
                SubtitleLabel.Text = "Select a report from the available Built-in Reports."
                ' The node's Tag supplies the report description shown in FilterTextBox.
                FilterTextBox.Text = e.Node.Tag
                Me.Text = "Built-in Reports" & " - " & e.Node.Text
                Me.cmdCancel.Enabled = True
                _reportSelection.ReportName = e.Node.Text
                _reportSelection.ReportKey = e.Node.Name
            Else
                Me.cmdCancel.Enabled = False
                Me.Text = "Built-in Reports"
                FilterTextBox.Text = "Select a report from the available Built-in Reports."
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks or unchecks every row in grdFolders to match the box, then allows Next only while at
    ''' least one row is selected.
    ''' </summary>
    Private Sub SelectAllFoldersChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSelectAllFolders.CheckStateChanged
        ModifyListItemCheckStateBR(Me.grdFolders, (chkSelectAllFolders.CheckState = System.Windows.Forms.CheckState.Checked))
        cmdCancel.Enabled = IsAnySharedFolderSelectedInListviewBR(Me.grdFolders)
    End Sub

    ''' <summary>
    ''' Hides the cancel button so the import runs to the end, then shows the path in the dialog
    ''' before reading the file.
    ''' </summary>
    Public Sub Prepare()
        Dim blnImportUNCFolderList As Boolean
        If Not mobjProcessingDialog Is Nothing Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _importFilePath & """. Please wait...")

            blnImportUNCFolderList = ImportUNCFolderPathListFromFile(_importFilePath)
        End If
        mobjProcessingDialog.CloseDialog()
        UpdateControlStates()
        ' Stays False when no dialog exists, so the failure message is shown.
        If blnImportUNCFolderList Then
            MsgBox("Imported successfully.", MsgBoxStyle.Information, GStr_MsgCap)
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, GStr_MsgCap)
        End If
    End Sub
    ''' <summary>
    ''' Reads UNC paths from the file, validates each one, resolves its host's domain and adds
    ''' reachable paths to grdFolders; returns True if at least one row was added.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        On Error GoTo ErrHandler

        Dim intFileNum As Short, blnResult As Boolean
        Dim listDupValues As New List(Of String)
        Dim elstr As String = "", strRefineUNC As String = ""

        Dim strDomainName As String, strUserDomainName As String, objErrors As Object, strErrorDescription As String

        If ISEmpty(strFilePathName) Then GoTo ExitHere
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        intFileNum = FreeFile()
        ' Opened with the legacy VB file functions, which read delimited fields one at a time.
        FileOpen(intFileNum, strFilePathName, OpenMode.Input)
        Do Until EOF(intFileNum) 'Check for end of file.
            ' Input reads one comma- or newline-delimited field per call, so the Split below only
            ' yields several paths when a quoted field holds commas.
            Input(intFileNum, strRefineUNC)
            Dim elstrAll() As String
            elstrAll = Split(strRefineUNC, ",")
            For Each itmAll As String In elstrAll
                elstr = itmAll.Trim(" "c)
                elstr = Trim(elstr)
                ' A trailing backslash is dropped, so "\\srv\share\" becomes "\\srv\share".
                If Strings.Right(elstr, 1) = "\" Then
                    elstr = Mid(elstr, 1, Len(elstr) - 1)
                End If
                If IsValidUNCPath(Trim(elstr)) Then
                    If Not mobjProcessingDialog Is Nothing Then
                        mobjProcessingDialog.SetReportItemDescription(elstr)
                    End If
                    Dim strFolderName As String = String.Empty

                    strDomainName = String.Empty
                    strUserDomainName = String.Empty
                    objErrors = Nothing
                    strErrorDescription = String.Empty
                    ' Outside the full version the domain lookup runs here first; on success
                    ' control jumps to SkipGlobalFullVersion, which lies just before a second
                    ' identical lookup, so that lookup runs as well.
                    If Not GB_FullVersion Then
                        If GetComputerNameFromUncPath(elstr, strFolderName) Then
                            ' listDupValues holds only hosts whose lookup failed, so later paths
                            ' on such a host are skipped silently, while hosts that succeeded are
                            ' looked up again for every path.
                            If Not listDupValues.Contains(strFolderName) Then
                                If GetComputerDomainName(strFolderName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainName, strUserDomainName, objErrors) Then
                                    If ISEmpty(strDomainName) Then
                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                        ' ContinueNext sits after the For Each, so any failure
                                        ' also skips the remaining comma-separated entries of the
                                        ' current field and moves on to the next Input.
                                        GoTo ContinueNext
                                    Else
                                        GoTo SkipGlobalFullVersion
                                    End If
                                End If
                                strErrorDescription = "An unknown error occurred."
                                If Not IsNothing(objErrors) Then
                                    ' The element at index 1 of the returned error collection is
                                    ' used as the message text.
                                    strErrorDescription = objErrors(1)
                                    objErrors = Nothing
                                End If
                                MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strFolderName) & ":" & vbNewLine & strErrorDescription, MsgBoxStyle.Exclamation, GStr_MsgCap)
                                listDupValues.Add(strFolderName)
                                GoTo ContinueNext
                            End If
                        End If
                    End If
SkipGlobalFullVersion:

                    If GetComputerNameFromUncPath(elstr, strFolderName) Then
                        If Not listDupValues.Contains(strFolderName) Then
                            If GetComputerDomainName(strFolderName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainName, strUserDomainName, objErrors) Then
                                ' An empty domain warns but does not record the host in
                                ' listDupValues, so the same warning repeats for each path on that
                                ' host.
                                If ISEmpty(strDomainName) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                    GoTo ContinueNext
                                Else
                                    GoTo SkipGlobalGroupFailure
                                End If
                            End If
                            strErrorDescription = "An unknown error occurred."
                            If Not IsNothing(objErrors) Then
                                strErrorDescription = objErrors(1)
                                objErrors = Nothing
                            End If
                            MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strFolderName) & ":" & vbNewLine & strErrorDescription, MsgBoxStyle.Exclamation, GStr_MsgCap)
                            listDupValues.Add(strFolderName)
                            GoTo ContinueNext
                        End If
                    End If
SkipGlobalGroupFailure:

                    ' When both domain values are known, the domain name goes into the row;
                    ' otherwise the row is added with an empty domain. In both cases the path must
                    ' exist as a directory or a file.
                    If listDupValues.Contains(strFolderName) = False Then
                        If ISEmpty(strDomainName) = False And ISEmpty(strUserDomainName) = False Then
                            Dim UserDomainString As String = String.Empty
                            UserDomainString = "D" & strDomainName & "\" & strUserDomainName
                            If Directory.Exists(elstr) = False And File.Exists(elstr) = False Then
                                MsgBox("Unable to access """ & elstr & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                GoTo ContinueNext
                            End If
                            AddShareRow(Me.grdFolders, elstr, _selectedShares, strDomainName)
                        Else
                            If Directory.Exists(elstr) = False And File.Exists(elstr) = False Then
                                MsgBox("Unable to access """ & elstr & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                GoTo ContinueNext
                            End If
                            AddShareRow(Me.grdFolders, elstr, _selectedShares, "")
                        End If
                        ' Set once any row is added; later failures in the same file do not reset
                        ' it.
                        blnResult = True
                    End If
                End If
            Next
ContinueNext:
        Loop

ExitHere:
        ' intFileNum is still 0 after the early exit on an empty path, so no close is attempted in
        ' that case.
        If intFileNum <> Nothing Then FileClose(intFileNum)
        Cursor.Current = System.Windows.Forms.Cursors.Default
        ImportUNCFolderPathListFromFile = blnResult
        Exit Function
' Any runtime error logs, forces a False result and resumes at ExitHere, so the file is closed and
' the cursor restored even after rows were added.
ErrHandler:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "ImportUNCFolderPathListFromFile")
        blnResult = False
        Resume ExitHere
    End Function

    ''' <summary>
    ''' Appends to the caller's list, without duplicates, each non-empty host name stored for
    ''' reportKey in tblHostsListForObjectEnum; entries already in the list are kept.
    ''' </summary>
    Private Sub LoadHostNamesForReport(ByVal reportKey As String, ByRef lststrHostList As List(Of String))

        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnOpen As Boolean = False
        Dim blnIsRecordSetOpen As Boolean = False
        Dim errSource As String = String.Empty
        Dim strHostName As String

        ' With neither back end matched, blnOpen stays False and the list is left unchanged.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            blnOpen = ReportHelpers.OpenConnection(objConnection, GObj_DataHandler.DbName("Reports"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnOpen = ReportHelpers.OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Reports"))
            ' On SQL Server the table name is built from the GetSQLTablesName prefix followed by
            ' this resource name.
            errSource = GObj_DataHandler.GetTableResName("Reports")
        End If
        If blnOpen Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objRecordset = CreateObject("ADODB.Recordset")
                blnIsRecordSetOpen = ReportHelpers.OpenRecordSet(objRecordset, "Select * from tblHostsListForObjectEnum where [Report Name] = " & Quotes(reportKey), objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnIsRecordSetOpen = OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & GetSQLTablesName() & errSource & "tblHostsListForObjectEnum] where [Report Name] = " & Quotes(reportKey))
            End If
            If blnIsRecordSetOpen Then
                While Not objRecordset.eof
                    strHostName = String.Empty
                    strHostName = objRecordset("Host Name").value
                    If ISEmpty(strHostName) = False Then
                        If Not lststrHostList.Contains(strHostName) Then
                            lststrHostList.Add(strHostName)
                        End If
                    End If
                    objRecordset.MoveNext()
                End While
                ' Each back end closes its recordset and connection with its own helper pair,
                ' matching how they were opened.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objRecordset, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objRecordset)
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
    ''' host list or when every host has one.
    ''' </summary>
    Private Function AnySourceMissingStatus(ByRef strHostList As List(Of String), ByRef strReportName As String, ByRef strFolderName As String) As Boolean
        Dim strHostName As String, strTableName As String
        Dim strSQL As String = String.Empty
        Dim blnStatusMissing As Boolean = False

        ' Takes the text after the first dash: "Reports-Enumeration-UserGroups" gives
        ' "Enumeration-UserGroups"; with no dash InStr is 0 and the whole name is kept.
        strTableName = Mid(strReportName, InStr(strReportName, "-") + 1)
        If strHostList.Count > 0 Then
            For Each itmreportKey As String In strHostList
                ' Entries with a backslash keep the part after it; any other entry loses its first
                ' character, so "Xhost" becomes "host".
                If InStr(itmreportKey, "\") Then
                    strHostName = Mid(itmreportKey, InStr(itmreportKey, "\") + 1)
                Else
                    strHostName = Mid(itmreportKey, 2)
                End If
                ' Access reads tblStatus, while SQL Server reads BRtblStatus with the table
                ' prefix; both match Src against "\\" plus the host name.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    strSQL = "Select * from [" & "tblStatus] where " & "[Src]" & " = " & Quotes("\\" & strHostName) & "  And " & "[" & "ReportName" & "]" & " = " & Quotes(strTableName)
                Else
                    strSQL = "Select * from [" & GetSQLTablesName() & "BRtblStatus] where " & "[Src]" & " = " & Quotes("\\" & strHostName) & "  And " & "[" & "ReportName" & "]" & " = " & Quotes(strTableName)
                End If
                ' HasData is given the query together with strFolderName; the first host without
                ' data ends the loop through ExitNow.
                If Not ReportHelpers.HasData(strSQL, strFolderName) Then
                    blnStatusMissing = True
                    GoTo ExitNow
                End If
            Next
        End If
ExitNow:
        AnySourceMissingStatus = blnStatusMissing
    End Function

End Class
End Namespace
