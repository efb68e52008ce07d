' Imports paths from a text or CSV file into FolderGrid, reads host and status rows from the
' Access or SQL Server backend through late-bound ADODB objects, lists central access rules for a
' chosen policy, and moves the wizard between its template and summary pages. An import starts in
' OnImportClick, which stores _importFilePath and shows a ProgressDialogController with this form
' as its DataCollectorObject. Prepare then runs ImportUNCFolderPathListFromFile, closes that
' dialog and reports the result. CollectWizardResults ends the wizard by copying grid rows,
' checkbox options and the chosen policy into _permissionManagerInfo.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports System.IO

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmApplyCAP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Late-bound parser; ParsePolicyEntry calls DACParse on it and iterates the result as a list
    ''' of strings.
    ''' </summary>
    Private _dacParser As Object
    ''' <summary>
    ''' Created anew for each import in OnImportClick. The import shows each path on it only when it
    ''' is set, and Prepare closes it afterwards.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As ProgressDialogController

    ''' <summary>
    ''' Appends each distinct, non-empty "Host Name" from tblHostsListForObjectEnum rows whose
    ''' TaskName matches to the caller's list. Entries already in the list are kept and never added
    ''' twice. Under SQL Server the table name is prefixed with the GetTableResName value inside one
    ''' bracket pair; under Access the bare table is used. If neither backend matches, no connection
    ''' is opened and nothing is read.
    ''' </summary>
    Private Sub LoadHostNames(ByVal mstrSelecteditemofSearch As String, ByRef HostsInfoArray As List(Of String))

        Dim objDBConnection As Object = Nothing
        Dim objRS As Object = Nothing
        Dim lLngError As Boolean = False
        Dim blnSuccess As Boolean = False
        Dim mstrTablename As String = String.Empty

        ' Both open calls return True on success, and the rest of the method runs only in that
        ' case.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objDBConnection = CreateObject("ADODB.Connection")
            lLngError = ReportHelpers.OpenConnection(objDBConnection, StartupModule.GObj_DataHandler.DbName("Power Search"))

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            lLngError = ReportHelpers.OpenDBConnectionEx(objDBConnection, _
                                              StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))

            mstrTablename = StartupModule.GObj_DataHandler.GetTableResName("Power Search")

        End If

        If lLngError = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objRS = CreateObject("ADODB.Recordset")
                ' TaskName is quoted through mGlob.Quotes. A forward-only, read-only cursor is
                ' enough because the rows are read once from start to end.
                blnSuccess = ReportHelpers.OpenRecordSet(objRS, "Select * from tblHostsListForObjectEnum where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(mstrSelecteditemofSearch), _
                                        objDBConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnSuccess = mGlob.OpenRecordsetEx(objDBConnection, objRS, "Select * from " _
                                             & "[" & mstrTablename & "tblHostsListForObjectEnum]" _
                                             & " where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(mstrSelecteditemofSearch))
            End If

            If blnSuccess = True Then
                While (Not objRS.eof)
                    Dim mstrFolderPath As String = String.Empty
                    mstrFolderPath = objRS("Host Name").value
                    If (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(mstrFolderPath) = False) Then
                        ' Contains keeps the list free of duplicates, including names that were
                        ' already in it before the call.
                        If (HostsInfoArray.Contains(mstrFolderPath) = False) Then
                            HostsInfoArray.Add(mstrFolderPath)
                        End If
                    End If
                    objRS.MoveNext()
                End While

                ' Recordset and connection are closed with the helper that matches the backend
                ' used to open them.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objRS, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objRS)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objDBConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(objDBConnection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as one host in mcolCompNames has no tblStatus row for its computer and
    ''' report name. An empty host list returns False. The report name is the text after the first
    ''' "-" in mstrFolderPath, so "Task-Weekly" gives "Weekly". When there is no "-", InStr returns
    ''' 0 and Mid(…, 1) keeps the whole string.
    ''' </summary>
    Private Function HasMissingStatus(ByRef mcolCompNames As List(Of String), ByRef mstrFolderPath As String, ByRef strDbName As String, ByVal strTableName As String) As Boolean

        Dim blnFound As Boolean = False
        Dim strSqlquery As String = String.Empty
        Dim Computerobjectname As String = String.Empty
        Dim bRecCount As Boolean = False
        Dim strPath As String = Mid(mstrFolderPath, InStr(mstrFolderPath, "-") + 1)

        If mcolCompNames.Count > 0 Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Access tables carry no prefix, so the prefix is cleared to query plain
                ' tblStatus. The parameter is ByVal, so the caller's value is unchanged.
                strTableName = String.Empty
            End If
            For Each strHostName As String In mcolCompNames

                ' A name with a backslash keeps only the text after the first one ("CORP\PC1"
                ' gives "PC1"). Otherwise the first character is dropped ("XPC1" gives "PC1"). The
                ' Src value is then matched as "\\" plus that name.
                If InStr(strHostName, "\") <> 0 Then
                    Computerobjectname = (Mid(strHostName, InStr(strHostName, "\") + 1))
                Else
                    Computerobjectname = (Mid(strHostName, 2))
                End If
                strSqlquery = "Select * from [" & strTableName & "tblStatus]" _
                               & "where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & Computerobjectname) _
                               & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strPath)

                bRecCount = ReportHelpers.HasData(strSqlquery, strDbName)
                If bRecCount = False Then
                    blnFound = True
                    ' Stops at the first host without a status row, so later hosts are not
                    ' queried.
                    GoTo Archifound
                End If
            Next
        End If
Archifound:
        Return blnFound
    End Function

    Private Sub OnImportClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportButton.Click
        On Error GoTo errHand

        ' MainForm's shared open-file dialog is reused. Clearing FileName keeps a previous
        ' selection from showing, and the filter allows only .txt and .csv files.
        My.Forms.MainForm.dlgOpenFile.FileName = ""
        My.Forms.MainForm.dlgOpenFile.Filter = "Text And CSV Documents (*.txt,*.csv)| *.txt;*.csv"

        If My.Forms.MainForm.dlgOpenFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            _importFilePath = My.Forms.MainForm.dlgOpenFile.FileName

            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(_importFilePath) = False Then
                ' The controller receives this form as its data collector. Prepare reads
                ' _importFilePath, which was set just above, and the controller created here.
                mobjProcessingDialog = New ProgressDialogController

                mobjProcessingDialog.DialogCaption = "Importing..."
                mobjProcessingDialog.DataCollectorObject = Me
                mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialog
                mobjProcessingDialog.ShowDialog()

            End If
        Else
            ' Cancelling the dialog returns before RemoveButton is touched.
            Exit Sub
        End If

        ' After the import, Remove is enabled only while rows besides the new-entry row remain.
        RemoveButton.Enabled = (FolderGrid.Rows.Count > 1)
        Exit Sub
errHand:
        ' Errors are logged under the name btnImport_Click.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "btnImport_Click")
    End Sub

    ''' <summary>
    ''' Reads the file field by field and splits each field on commas. Each entry is trimmed and
    ''' loses one trailing backslash ("\\srv\share\" gives "\\srv\share"). Entries already in
    ''' FolderGrid or not valid UNC paths are passed over. Entries whose computer's domain lookup
    ''' fails, or whose path does not exist as a directory or file, are skipped with a message. The
    ''' rest are added through AddShareRow. Returns True when at least one row was added. Any
    ''' runtime error returns False, even if rows were already added.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        Dim blnFound As Boolean
        Dim blnImported As Boolean
        Dim FileNumber As Short
        On Error GoTo errHand_Render
        Dim mstrResourcePath As String = ""
        Dim strFileLine As String = ""

        Dim strDomain As String = ""
        Dim strComputer As String = ""
        Dim strHostName As String = ""
        Dim strError As String = ""
        Dim errComputerName As Object = Nothing
        Dim FailedComputerNameList As New List(Of String)

        If (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilePathName)) Then
            GoTo archiFound
        End If

        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' On an empty file name the code jumps past here. FileNumber then stays 0, and the close
        ' at the end is skipped.
        FileNumber = FreeFile()
        FileOpen(FileNumber, strFilePathName, OpenMode.Input)
        ' Reset for each import; Prepare reads it afterwards to decide whether to show the success
        ' message.
        _evalLimitShown = False

        While EOF(FileNumber) = False
            ' Input reads one comma- or newline-delimited field, so quoted text containing commas
            ' arrives whole and is split below.
            Input(FileNumber, strFileLine)
            Dim arrPaths() As String = Split(strFileLine, ",")
            For Each locresource As String In arrPaths
                mstrResourcePath = locresource.Trim(" "c)
                mstrResourcePath = Trim(mstrResourcePath)
                If Strings.Right(mstrResourcePath, 1) = "\" Then
                    mstrResourcePath = Mid(mstrResourcePath, 1, Len(mstrResourcePath) - 1)
                End If

                ' A jump to lblNext leaves the For Each loop. Any remaining entries split from the
                ' same field are then skipped as well, and reading resumes with the next field.
                If ReportHelpers.ListItemPresentBR(FolderGrid, mstrResourcePath) Then
                    GoTo lblNext
                End If

                If ReportHelpers.IsValidUNCPath(Trim(mstrResourcePath)) Then
                    If Not mobjProcessingDialog Is Nothing Then
                        mobjProcessingDialog.SetReportItemDescription(mstrResourcePath)
                    End If

                    ' Cleared for each entry so that a domain, host or error from the previous
                    ' path cannot carry over.
                    strComputer = String.Empty
                    strDomain = String.Empty
                    strHostName = String.Empty
                    errComputerName = Nothing
                    strError = String.Empty

                    If (GB_FullVersion = False) Then
                        If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(mstrResourcePath, strComputer)) Then
                            If (FailedComputerNameList.Contains(strComputer) = False) Then
                                If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputer, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomain, strHostName, _
                                   errComputerName)) Then
                                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomain) Then
                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                        GoTo lblNext
                                    End If
                                Else
                                    strError = "An unknown error occurred."
                                    If (Not IsNothing(errComputerName)) Then
                                        ' When the lookup returns error details, element 1 holds
                                        ' the text shown to the user.
                                        strError = errComputerName(1)
                                        errComputerName = Nothing
                                    End If

                                    MsgBox("Unable to determine domain name to which the computer belongs." + vbCrLf + vbCrLf + _
                                           "The following error occurred while connecting to " & _
                                           Trim(strComputer) & ":" + vbCrLf + strError, MsgBoxStyle.Exclamation, _
                                           mVariables.GStr_MsgCap)
                                    ' Recording the computer means later paths on the same
                                    ' computer are skipped without another lookup or message.
                                    FailedComputerNameList.Add(strComputer)
                                    GoTo lblNext
                                End If
                            End If
                        End If
                    End If

                    ' Resolves the computer named in the path to its domain and host name. A
                    ' failed lookup shows the error, records the computer and skips the path. A
                    ' success with an empty domain shows a message and skips only this path.
                    If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(mstrResourcePath, strComputer)) Then
                        If (FailedComputerNameList.Contains(strComputer) = False) Then
                            If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputer, Nothing, Nothing, True, Me.Handle.ToInt32(), strDomain, strHostName, _
                               errComputerName)) Then
                                If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomain) Then
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    GoTo lblNext
                                End If
                            Else
                                strError = "An unknown error occurred."
                                If (Not IsNothing(errComputerName)) Then
                                    strError = errComputerName(1)
                                    errComputerName = Nothing
                                End If

                                MsgBox("Unable to determine domain name to which the computer belongs." + vbCrLf + vbCrLf + _
                                       "The following error occurred while connecting to " & _
                                       Trim(strComputer) & ":" + vbCrLf + strError, MsgBoxStyle.Exclamation, _
                                       mVariables.GStr_MsgCap)
                                FailedComputerNameList.Add(strComputer)
                                GoTo lblNext
                            End If
                        End If
                    End If

                    ' With both domain and host known, the row is added with the domain. Otherwise
                    ' it is added with an empty domain, provided the path exists either way.
                    If (FailedComputerNameList.Contains(strComputer) = False) Then
                        If (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomain) = False And NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strHostName) = False) Then
                            Dim strFolderPath As String = String.Empty
                            strFolderPath = "D" & strDomain & "\" & strHostName
                            ' The path must exist as a directory or as a file; otherwise the entry
                            ' is skipped with a message.
                            If (Directory.Exists(mstrResourcePath) = False And File.Exists(mstrResourcePath) = False) Then
                                MsgBox("Unable to access " & Chr(34) & mstrResourcePath & Chr(34), MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                GoTo lblNext
                            Else
                                ' AddShareRow sets blnFound by reference. True ends the whole
                                ' import at archiFound, keeping the rows added so far.
                                Call AddShareRow(FolderGrid, mstrResourcePath, _pendingFolders, strDomain, blnFound)
                                If (blnFound = True) Then
                                    GoTo archiFound
                                Else
                                    blnImported = True
                                End If
                            End If
                        Else
                            If (Directory.Exists(mstrResourcePath) = False And File.Exists(mstrResourcePath) = False) Then
                                MsgBox("Unable to access " & Chr(34) & mstrResourcePath & Chr(34), MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                GoTo lblNext
                            Else
                                Call AddShareRow(FolderGrid, mstrResourcePath, _pendingFolders, "", blnFound)
                                If (blnFound = True) Then
                                    GoTo archiFound
                                Else
                                    blnImported = True
                                End If
                            End If
                        End If

                    End If
                End If

            Next
lblNext:
        End While
archiFound:
        ' A nonzero file number means the file was opened, so only then is it closed.
        If FileNumber Then FileClose(FileNumber)
        Cursor.Current = System.Windows.Forms.Cursors.Default
        ImportUNCFolderPathListFromFile = blnImported
        Exit Function
errHand_Render:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "ImportUNCFolderPathListFromFile")
        ' Any error makes the function report failure, whatever was imported before it.
        blnImported = False
        Resume archiFound
    End Function


    ''' <summary>
    ''' Runs the import for the file chosen in OnImportClick while the progress dialog is shown,
    ''' with cancelling disabled. The failure message also appears when every entry was skipped, for
    ''' example when all paths were already in the grid. The success message is suppressed when
    ''' _evalLimitShown is True after the import.
    ''' </summary>
    Public Sub Prepare()
        Dim blnImported As Boolean

        If (mobjProcessingDialog Is Nothing = False) Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing " & Chr(34) & _importFilePath & Chr(34) & ". Please wait...")
            blnImported = ImportUNCFolderPathListFromFile(_importFilePath)
        End If

        mobjProcessingDialog.CloseDialog()
        If blnImported = True Then
            If _evalLimitShown = False Then
                MsgBox("Imported successfully.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
            End If
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
        End If
    End Sub

    Private Sub OnKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FolderPathTextBox.KeyDown
        ' KeyValue 13 is Enter, which adds the typed path as the Add button would.
        If e.KeyValue = 13 Then
            AddShare(AddButton, New EventArgs())
        End If
    End Sub

    Private Sub OnKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FolderPathTextBox.KeyPress
        Dim KeyAscii As Short

        ' Character code 13 (Enter) also triggers AddShare; a null character is marked handled so
        ' it never reaches the box.
        KeyAscii = Asc(e.KeyChar)
        If KeyAscii = 13 Then AddShare(AddButton, New EventArgs())
        e.KeyChar = ChrW(AscW(e.KeyChar))
        If KeyAscii = 0 Then e.Handled = True
    End Sub

    Private Sub OnPathTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FolderPathTextBox.TextChanged
        ' Add is enabled only when the text is not empty or all spaces.
        AddButton.Enabled = Not (Len(Trim(FolderPathTextBox.Text)) = 0)
    End Sub

    ''' <summary>
    ''' Rebuilds RulesTree for the policy picked in CapCombo. The first grid row supplies the
    ''' computer name from its path in cell 0 and, with cell 1, the domain controller found through
    ''' a late-bound NTFSSecAuditorRPT.ARKStandardReports object. That controller and the policy
    ''' name are passed to _dacClient, and each returned rule becomes a child of a single "CAR"
    ''' root. If FolderGrid has no rows, the Rows(0) access throws and the error is only logged.
    ''' </summary>
    Private Sub CollectAvailableCap(ByVal sender As Object, ByVal e As System.EventArgs) Handles CapCombo.SelectedIndexChanged
        Try
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim GstrSelectedDC As String = String.Empty
            Dim gstrCurrentDomainController As String = String.Empty
            NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(FolderGrid.Rows(0).Cells(0).Value, _computerName)


            Dim mobjReport As Object
            mobjReport = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
            mobjReport.WndHandle = 0
            mobjReport.GetDCName(FolderGrid.Rows(0).Cells(1).Value, FolderGrid.Rows(0).Cells(0).Value, AssignedDomainController)

            mobjReport = Nothing
            ' A returned name such as "\\DC1" becomes "DC1" before it is passed to _dacClient.
            AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim

            Dim gobjManagedDatahandler As List(Of String)
            gobjManagedDatahandler = _dacClient.GetallAvailableCARforCAP(AssignedDomainController, CapCombo.SelectedItem.ToString())

            RulesTree.Nodes.Clear()
            RulesTree.Nodes.Add("CAR", "Central Access Rules")
            For Each gval2 As String In gobjManagedDatahandler
                Dim objCAR As TreeNode
                ' Every child uses the key "Rules", so a lookup by that key finds only the first
                ' child; nodes are reached by index instead.
                objCAR = RulesTree.Nodes("CAR").Nodes.Add("Rules", gval2)
                objCAR.ImageKey = "Rule"
            Next

            RulesTree.ExpandAll()

            ' The first rule is selected only when at least one was returned.
            If (RulesTree.Nodes(0).Nodes.Count <> 0) Then
                RulesTree.SelectedNode = RulesTree.Nodes(0).Nodes(0)
            End If

            Cursor.Current = System.Windows.Forms.Cursors.Default

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "CollectAvailableCAP")
        End Try

    End Sub

    ''' <summary>
    ''' Each entry is read as "policy#ruleId#data", for example "PolicyA#id1#text". The first entry
    ''' whose policy matches TemlateSelectedCAP, ignoring case under the current culture, is passed
    ''' to ParsePolicyEntry, and the search stops there. Every entry checked needs at least two "#"
    ''' fields, and the matching one needs three.
    ''' </summary>
    Private Sub FindPolicyEntry(ByVal policyEntries As List(Of String), ByVal TemlateSelectedCAP As String)
        Dim strTemp() As String
        Dim strCarId As String = String.Empty
        Dim mcap As String = String.Empty
        For Each strSearchId As String In policyEntries
            strTemp = Split(strSearchId, "#")
            strCarId = strTemp(1)
            mcap = strTemp(0)
            If String.Equals(mcap, TemlateSelectedCAP, StringComparison.CurrentCultureIgnoreCase) Then
                ParsePolicyEntry(strCarId, mcap, strTemp(2))
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Adds one CapList row for each "&amp;&amp;"-separated piece of each parsed line that has at
    ''' least two "#" fields. The piece "Type: Allowed#Permissions: Read#Trustee: Users" yields
    ''' Allow, Users, Read. Right, trustee and permission are not reset between pieces, so a piece
    ''' lacking a part repeats the previous piece's value.
    ''' </summary>
    Private Sub ParsePolicyEntry(ByVal strCAR As String, ByVal TemplateCAP As String, ByVal strinput As String)
        Dim strCARList As New List(Of String)
        Dim strRule As String = String.Empty
        Dim strRight As String = String.Empty
        Dim strTrustee As String = String.Empty
        Dim strpermission As String = String.Empty
        Dim DACValues() As String

        strRight = String.Empty
        strpermission = String.Empty
        strTrustee = String.Empty
        strCARList = _dacParser.DACParse(strinput)
        For Each strline As String In strCARList
            DACValues = Split(strline, "&&")
            For Each strdt As String In DACValues
                Dim strGate() As String = Split(strdt, "#")
                If strGate.Length > 1 Then
                    If strGate(0).Contains("Type:") Then
                        If strGate(0).Contains("Allowed") Then
                            strRight = "Allow"
                        ElseIf strGate(0).Contains("Denied") Then
                            strRight = "Deny"
                        End If
                    End If
                    If strGate(1).Contains("Permissions:") Then
                        ' Substring(12) skips the 12 characters of "Permissions:", so the label
                        ' must start the field. Substring(8) below does the same for "Trustee:".
                        strpermission = Trim(strGate(1).Substring(12))
                    End If
                    If strGate.Length > 2 AndAlso strGate(2).Contains("Trustee:") Then
                        strTrustee = Trim(strGate(2).Substring(8))
                    End If
                    Dim itm As ListViewItem = CapList.Items.Add(strRight)
                    itm.SubItems.Add(strTrustee)
                    itm.SubItems.Add(strpermission)
                    itm = Nothing

                End If

            Next

        Next

    End Sub

    ''' <summary>
    ''' Entering the summary page checks that a new, non-empty template name passes
    ''' IsValidSearchReport. If it fails, the page reports that the template exists and returns to
    ''' tab index 2. Otherwise it fills the summary, shows and enables both export buttons, and
    ''' relabels Next as Finish.
    ''' </summary>
    Private Sub ShowSummaryStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageSummary.Enter
        If (Not IsSearchLoaded) AndAlso Not String.IsNullOrEmpty(ReportNameTextBox.Text.Trim) AndAlso Not IsValidSearchReport(ReportNameTextBox.Text.Trim) Then
            MessageBox.Show("Template already exists.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            MainTabs.SelectTab(2)
            Exit Sub
        End If
        lblStep.Text = "Step 4 of 4: Summary Report"
        lblDescrip.Text = "Shows the details of all the inputs provided in the wizard."
        LoadSelectionSummary()
        ExportCurrentCapButton.Visible = True
        ExportCurrentCapButton.Enabled = True
        ExportInfoButton.Visible = True
        ExportInfoButton.Enabled = True
        NextButton.Text = "&Finish"
    End Sub

    ''' <summary>
    ''' The export buttons belong only to the summary page, so they are hidden here. While
    ''' ChangeLink is still enabled and no saved search is loaded, the user is prompted to pick a
    ''' policy and sent back to tab index 1 before the step labels change.
    ''' </summary>
    Private Sub ShowSaveTemplateStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageTemplate.Enter
        ExportCurrentCapButton.Visible = False
        ExportCurrentCapButton.Enabled = False
        ExportInfoButton.Visible = False
        ExportInfoButton.Enabled = False
        If ChangeLink.Enabled = True And Not IsSearchLoaded Then
            MessageBox.Show("Click Change and select a central access policy which you want to apply to the selected shared folders/files.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            MainTabs.SelectTab(1)
            FrameRectangle.Enabled = True : FrameRectangle.Visible = True
            DividerLine.Enabled = True : DividerLine.Visible = True
            Exit Sub
        End If
        NextButton.Text = "&Next"
        lblStep.Text = "Step 3 of 4: Save as Template(Optional)"
        lblDescrip.Text = "Enter a name and description to save the input settings as a template. You may reuse this template later."


    End Sub

    ''' <summary>
    ''' Gathers the wizard's inputs into _permissionManagerInfo and sets DialogResult to OK, which
    ''' closes the form when it is shown modally. On an error the result is logged under
    ''' PrepareFolderPermissionsReport, and DialogResult is left unset.
    ''' </summary>
    Private Sub CollectWizardResults(ByRef Rptname As String, ByRef dgPermissions As DataGridView, ByRef AttrCombobox As ComboBox, ByVal strSearchReportname As String)
        On Error GoTo Errlabel
        Dim mstrResourceList As New List(Of String)
        Dim intRow As Short
        Dim resArr As New List(Of String)
        Dim ApplyCap As String = String.Empty
        Dim pCapId As String = String.Empty
        Refresh()
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Entries are "name#id"; the id is taken from the entry whose name matches the combo text,
        ' ignoring case. If several match, the last one wins, and if none match the id stays
        ' empty.
        For Each strSearchId As String In _applicableCaps
            Dim tmpCollection() As String = Split(strSearchId, "#")
            If String.Equals(tmpCollection(0), AttrCombobox.Text, StringComparison.InvariantCultureIgnoreCase) Then
                pCapId = tmpCollection(1)
            End If
        Next
        For intRow = 0 To dgPermissions.Rows.Count - 1
            ' The placeholder row's text is left out of the folder list.
            If Not dgPermissions.Rows(intRow).Cells(0).Value = "Click here to add shared folder" Then
                mstrResourceList.Add(dgPermissions.Rows(intRow).Cells(0).Value)
            End If

        Next
        ' The selected options are recorded by the checkboxes' caption text; ApplySubDirs and
        ' ApplySubFiles below carry the same choices as booleans.
        If ApplyToSubFoldersCheck.Checked Then
            resArr.Add(ApplyToSubFoldersCheck.Text)
        End If
        If IncludeFilesCheck.Checked Then
            resArr.Add(IncludeFilesCheck.Text)
        End If
        ApplyCap = AttrCombobox.Text
        _permissionManagerInfo.SharedFolderList = mstrResourceList
        _permissionManagerInfo.SelectedOptions = resArr
        _permissionManagerInfo.PolicyName = ApplyCap
        _permissionManagerInfo.PolicySid = pCapId
        _permissionManagerInfo.IsDialogCancelled = False
        _permissionManagerInfo.SearchReportName = strSearchReportname
        _permissionManagerInfo.ApplySubDirs = IIf(ApplyToSubFoldersCheck.CheckState = CheckState.Checked, True, False)
        _permissionManagerInfo.ApplySubFiles = IIf(IncludeFilesCheck.CheckState = CheckState.Checked, True, False)
        ReportHelpers.LockWindowUpdate(0)
        Me.DialogResult = Windows.Forms.DialogResult.OK

' Both the normal path and the error path end here, so the cursor is always restored.
Exitlabel:
        Cursor.Current = System.Windows.Forms.Cursors.Default
        ReportHelpers.LockWindowUpdate(0)
        Exit Sub
Errlabel:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmApplyCAPWizard", "PrepareFolderPermissionsReport")
        Resume Exitlabel
    End Sub


End Class
End Namespace
