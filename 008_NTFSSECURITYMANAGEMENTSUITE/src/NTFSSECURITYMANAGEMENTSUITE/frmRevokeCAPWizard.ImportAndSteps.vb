' Imports comma-separated lists of UNC paths into the permission grid and runs the page-by-page
' flow of the central access policy revoke wizard. ImportUNCFolderPathListFromFile reads the file,
' checks each path, resolves the host's domain and adds rows through AddSharedFolderRow. Prepare
' wraps that import in the processing dialog and reports the result. The tab Enter handlers set
' the step captions and check the grid: shares must come from one domain, and at least one share
' is required. When a check fails they send the user back with WizardTabs.SelectTab. The grid
' handlers use the placeholder row text "Click here to add shared folder" to tell the add link
' apart from real share rows, whose domain is in column 1 and whose remove link is in column 2.
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NtfsSecurityReports
Imports Pelvera.Windows.Application.UI
Imports System.IO

Namespace NTFSSECURITYMANAGEMENTSUITE
    Partial Public Class frmRevokeCAP
        Inherits Form

        ''This function will import UNC path list from a file.
        Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
            ' Any runtime error jumps to Err_Renamed, which logs it, forces a False result and
            ' resumes at Cleanup so the file is still closed.
            On Error GoTo Err_Renamed
            Dim intFileNumber As Short
            Dim strFolderPath, strText As String
            Dim blnAdd As Boolean
            Dim blnStop As Boolean
            strFolderPath = ""
            strText = ""
            '' Create a new list
            Dim objUNCList As List(Of String) = New List(Of String)()
            If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilePathName) Then
                Cursor.Current = Cursors.WaitCursor
                ' FreeFile returns a number of 1 or more, so a nonzero intFileNumber at Cleanup
                ' means the file was opened.
                intFileNumber = FreeFile()
                FileOpen(intFileNumber, strFilePathName, OpenMode.Input)
                ' The flag is reset for each import. Prepare reads it afterwards to decide whether
                ' to show the success message.
                _evaluationWarningShown = False
                Do While Not EOF(intFileNumber)
                    ' Input reads one comma-delimited field at a time. Each field is split on
                    ' commas again, so one field can still yield several paths, and each piece is
                    ' trimmed before use.
                    Input(intFileNumber, strText)
                    For Each strText In Split(strText, ",")
                        strFolderPath = strText.Trim(" "c)
                        strFolderPath = Trim(strFolderPath)
                        ' Only one trailing backslash is removed, for example "\\srv\share\"
                        ' becomes "\\srv\share". This lets the duplicate check and the existence
                        ' checks compare the same form of the path.
                        If Strings.Right(strFolderPath, 1) = "\" Then
                            strFolderPath = Mid(strFolderPath, 1, Len(strFolderPath) - 1)
                        End If

                        ' A path already listed in the grid is skipped, so importing the same file
                        ' twice adds no duplicate rows.
                        If ReportHelpers.ListItemPresentBR(PermissionGrid, strFolderPath) Then
                            GoTo NextFolder
                        End If
                        ''Entering UNC path, not path with mapped drive.
                        If ReportHelpers.IsValidUNCPath(Trim(strFolderPath)) Then
                            If Not mobjProcessingDialog Is Nothing Then mobjProcessingDialog.SetReportItemDescription(strFolderPath)

                            Dim strComputer As String
                            Dim strDomain, strUser As String
                            strComputer = String.Empty
                            strDomain = String.Empty
                            strUser = String.Empty
                            Dim objSecure As Object = Nothing
                            Dim strErrorMessage As String
                            strErrorMessage = String.Empty
                            ' When GB_FullVersion is False, the domain lookup runs here first. On
                            ' success it jumps to CheckLicense, which repeats the same lookup for
                            ' every edition.
                            If Not NTFSSecurityManagementSuiteCommon.GB_FullVersion Then
                                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strFolderPath, strComputer) Then
                                    If Not objUNCList.Contains(strComputer) Then
                                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputer, Nothing, Nothing, True, Me.Handle.ToInt32, strDomain, strUser, objSecure) Then
                                            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomain) Then
                                                ' A host with no domain gets a message, but it is
                                                ' not added to objUNCList. Later paths on that host
                                                ' are therefore looked up and reported again.
                                                MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                                GoTo NextFolder
                                            Else
                                                GoTo CheckLicense
                                            End If
                                        Else
                                            strErrorMessage = "An unknown error occurred."
                                            ' When the lookup fails, objSecure can carry error
                                            ' details. Element 1 replaces the generic text when
                                            ' present.
                                            If Not IsNothing(objSecure) Then
                                                strErrorMessage = objSecure(1)
                                                objSecure = Nothing
                                            End If
                                            MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine + "The following error occurred while connecting to " & Trim(strComputer) & ":" & vbNewLine + strErrorMessage, MsgBoxStyle.Exclamation, GStr_MsgCap)
                                            ' The failed computer is remembered, so the checks at
                                            ' CheckLicense and PathChecking skip every later path
                                            ' on it.
                                            objUNCList.Add(strComputer)
                                            GoTo NextFolder
                                        End If
                                    End If
                                End If
                            End If
CheckLicense:
                            ' A host already in objUNCList skips the lookup. It then falls to
                            ' PathChecking with empty domain and user, where the outer Contains
                            ' test skips it as well.
                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strFolderPath, strComputer) Then
                                If Not objUNCList.Contains(strComputer) Then
                                    If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputer, Nothing, Nothing, True, Me.Handle.ToInt32, strDomain, strUser, objSecure) Then
                                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomain) Then
                                            MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                            GoTo NextFolder
                                        Else
                                            GoTo PathChecking
                                        End If
                                    Else
                                        strErrorMessage = "An unknown error occurred."
                                        If Not IsNothing(objSecure) Then
                                            strErrorMessage = objSecure(1)
                                            objSecure = Nothing
                                        End If
                                        MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine + "The following error occurred while connecting to " & Trim(strComputer) & ":" & vbNewLine + strErrorMessage, MsgBoxStyle.Exclamation, GStr_MsgCap)
                                        objUNCList.Add(strComputer)
                                        GoTo NextFolder
                                    End If
                                End If
                            End If
PathChecking:
                            ' Only hosts without a failed lookup get here. If
                            ' GetComputerNameFromUncPath returned False, strDomain stays empty and
                            ' the path takes the Else branch with no domain.
                            If Not objUNCList.Contains(strComputer) Then
                                If Not (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomain)) And Not (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strUser)) Then
                                    Dim strUserNameFull As String
                                    strUserNameFull = String.Empty
                                    strUserNameFull = "D" & strDomain & "\" & strUser

                                    ' The path must exist as a directory or a file. Otherwise the
                                    ' user is told and the path is skipped.
                                    If Not Directory.Exists(strFolderPath) And Not File.Exists(strFolderPath) Then
                                        MsgBox("Unable to access """ & strFolderPath & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                        GoTo NextFolder
                                    Else
                                        ' AddSharedFolderRow can set blnStop. In that case the
                                        ' whole import ends at Cleanup, keeping whatever blnAdd
                                        ' already holds.
                                        AddSharedFolderRow(PermissionGrid, strFolderPath, SelectedShares, strDomain, blnStop)
                                        ' On success this jumps to the Added label in the Else
                                        ' branch, so both branches mark the import as having added
                                        ' at least one row.
                                        If blnStop Then GoTo Cleanup Else GoTo Added
                                    End If
                                Else
                                    If Not Directory.Exists(strFolderPath) And Not File.Exists(strFolderPath) Then
                                        MsgBox("Unable to access """ & strFolderPath & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                        GoTo NextFolder
                                    Else
                                        ' A row is still added when the domain or user could not
                                        ' be resolved, but with an empty domain value.
                                        AddSharedFolderRow(PermissionGrid, strFolderPath, SelectedShares, "", blnStop)
                                        If blnStop Then GoTo Cleanup
Added:
                                        blnAdd = True
                                    End If
                                End If
                            End If
                        End If
' Every skip inside the inner loop lands here and moves on to the next comma-separated piece.
NextFolder:
                    Next
                Loop
            End If
Cleanup:
            ' An error before FreeFile leaves intFileNumber at 0, so no close is attempted on an
            ' unopened number.
            If intFileNumber Then FileClose(intFileNumber)
            Cursor.Current = Cursors.Default

            ' The result is True only if at least one row was added. A file whose every entry was
            ' skipped returns False.
            ImportUNCFolderPathListFromFile = blnAdd
            Exit Function
Err_Renamed:
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "ImportUNCFolderPathListFromFile")
            ' After an error the result is False even if earlier rows were already added to the
            ' grid.
            blnAdd = False
            Resume Cleanup
        End Function

        Public Sub Prepare()
            Dim blnAdded As Boolean

            ' The import only runs while a processing dialog exists. Without one, blnAdded stays
            ' False and the failure message is shown.
            If Not mobjProcessingDialog Is Nothing Then
                mobjProcessingDialog.ShowCancelButton(False)
                mobjProcessingDialog.SetReportDescription("Processing """ & _importFileName & """. Please wait...")
                blnAdded = ImportUNCFolderPathListFromFile(_importFileName)
                mobjProcessingDialog.CloseDialog()
            End If

            If blnAdded = True Then
                ' The success message is suppressed when _evaluationWarningShown was set during
                ' the import.
                If _evaluationWarningShown = False Then MsgBox("Imported successfully.", MsgBoxStyle.Information, GStr_MsgCap)
            Else
                MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            End If
        End Sub

        Private Sub HandleKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SearchTextBox.KeyPress
            ' Pressing Enter (code 13) in the search box runs AddShareClick as if RefreshButton
            ' had been clicked. A key code of 0 marks the key as handled so the text box ignores
            ' it.
            Dim intKeyAscii As Short = CShort(Asc(e.KeyChar))
            If intKeyAscii = 13 Then
                AddShareClick(RefreshButton, New System.EventArgs())
            End If
            e.KeyChar = Chr(intKeyAscii)
            If intKeyAscii = 0 Then
                e.Handled = True
            End If
        End Sub

        Private Sub HandleNameTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchTextBox.TextChanged
            ' The refresh button is enabled only when the search text has a non-blank character.
            RefreshButton.Enabled = Not (Len(Trim(SearchTextBox.Text)) = 0)
        End Sub

        Private Sub ShowSummaryStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResultsTabPage.Enter
            ' TemplateExists returns True only when no template uses the name. A False result,
            ' whether for a taken name or a failed query, shows the message and sends the user
            ' back to tab 3 unless a saved search is loaded.
            If Not IsSearchLoaded AndAlso Not String.IsNullOrEmpty(ReportNameTextBox.Text.Trim()) AndAlso Not TemplateExists(ReportNameTextBox.Text.Trim()) Then
                MessageBox.Show("Template already exists.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                WizardTabs.SelectTab(3)
                Exit Sub
            End If
            ' Manual mode has three wizard steps and the other mode has four, so the summary
            ' caption carries the matching total.
            If ManualRadioButton.Checked Then
                lblStep.Text = "Step 3 of 3: Summary Report"
            Else
                lblStep.Text = "Step 4 of 4: Summary Report"
            End If
            lblDescrip.Text = "Shows the details of all the inputs provided in the wizard."
            CopyButton.Visible = True
            CopyButton.Enabled = True
            ApplyButton.Visible = True
            ApplyButton.Enabled = True
            LoadSelectionSummary()
            FinishButton.Text = "&Finish"
        End Sub

        ''' <summary>
        ''' Counts rows in tblRevokeCAPSearchReports with the given TaskName. It returns True only
        ''' when the count is zero; it returns False when a row matches, when the connection does
        ''' not open or when an exception occurs.
        ''' </summary>
        Private Function TemplateExists(ByVal strTemplateName As String) As Boolean
            Dim blnConnected As Boolean
            Dim objConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            blnConnected = False
            Dim blnFound As Boolean = False
            Dim blnValid As Boolean = False
            Dim strQuery As String = String.Empty
            Try
                objConnection = CreateObject("ADODB.Connection")
                blnConnected = ReportHelpers.OpenConnection(objConnection, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
                If blnConnected Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    Dim objCommand As Object = CreateObject("ADODB.Command")
                    objCommand.ActiveConnection = objConnection
                    strQuery = "Select count(*) as FldCount from [tblRevokeCAPSearchReports] where [TaskName]=?"
                    objCommand.CommandText = strQuery
                    ' The name is bound as a parameter of ADO type adVarWChar (202) and direction
                    ' adParamInput (1). The size is at least 1, so an empty name does not give a
                    ' zero-length parameter.
                    objCommand.Parameters.Append(objCommand.CreateParameter("TaskName", 202, 1, Math.Max(1, Len(strTemplateName)), strTemplateName))
                    objRecordset = objCommand.Execute()
                    ' A nonzero state means the recordset opened. Otherwise blnValid keeps its
                    ' initial False.
                    If objRecordset.state Then
                        If objRecordset("FldCount").Value = 0 Then
                            blnValid = True
                        ElseIf objRecordset("FldCount").Value > 0 Then
                            blnValid = False
                        End If
                    End If
                End If
                ' The recordset and connection are released with helpers that depend on whether
                ' the backend is MS Access or another database.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objRecordset, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objRecordset)
                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConnection)
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "IsValidSearchReport")
            End Try
            Return blnValid
        End Function

        ''' <summary>
        ''' One click handler serves both links. Column 2 removes the clicked row, and column 0 on
        ''' the placeholder row opens the share selection dialog.
        ''' </summary>
        Private Sub HandleCellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles PermissionGrid.CellClick
            Dim blnStop As Boolean
            Dim dlgResult As DialogResult
            Dim frmSelection As frmShareSelection
            Dim strDomain, strShare As String
            Dim objRow As DataGridViewRow
            Try
                If e.RowIndex <> -1 Then
                    If e.ColumnIndex = 2 Then
                        ' Row 0 is never removed, and a row is removed only while more than one
                        ' remains.
                        If e.RowIndex <> 0 Then
                            If PermissionGrid.Rows.Count > 1 Then
                                PermissionGrid.Rows.RemoveAt(e.RowIndex)
                            End If
                            If PermissionGrid.Rows.Count = 0 Then
                                FinishButton.Enabled = False
                            End If
                        End If
                    ElseIf e.ColumnIndex = 0 And PermissionGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add shared folder" Then
                        ReportHelpers.IsInputAlreadyGiven = True
                        frmSelection = New frmShareSelection()
                        dlgResult = Nothing
                        ' This flag is set on the shared frmShareSelection member, not on the new
                        ' instance. The dialog is told to enumerate shares.
                        frmShareSelection.blnNotEnumerateShare = False
                        frmSelection.FileServerNotRequire = True
                        PermissionGrid.ClearSelection()
                        dlgResult = frmSelection.ShowDialog()
                        If dlgResult = DialogResult.OK Then
                            If IsNothing(SelectedShares) Then
                                SelectedShares = New Collection()
                            End If
                            strShare = ""
                            strDomain = ""
                            ' SelectedButtonIndex 0 adds each row of the dialog's ShareGrid
                            ' directly, using the row Tag as the domain. Indexes 1 and 2 hand a
                            ' tree to ShareTree and run CollectSelectedShares by name through
                            ' objStatusUpdater.
                            If frmSelection.SelectedButtonIndex = 0 Then
                                For Each objRow In frmSelection.ShareGrid.Rows
                                    AddSharedFolderRow(PermissionGrid, objRow.Cells(0).Value, SelectedShares, objRow.Tag, blnStop)
                                Next
                            ElseIf frmSelection.SelectedButtonIndex = 2 Then
                                ShareTree = frmSelection.FavoritesTree
                                objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                            ElseIf frmSelection.SelectedButtonIndex = 1 Then
                                ShareTree = frmSelection.PermissionTree
                                objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                            End If
                        End If
                        ' The default My.Forms instance of the selection form is cleared after the
                        ' dialog closes, whatever the dialog result.
                        My.Forms.frmShareSelection = Nothing
                    End If
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "grdFolderPath_CellContentClick")
            End Try
        End Sub

        'Cursor back to default
        Private Sub ResetGridCursor(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles PermissionGrid.CellMouseLeave
            PermissionGrid.Cursor = System.Windows.Forms.Cursors.Default
        End Sub

        'Cursor change depending on mouse move over the cell
        Private Sub UpdateGridCursor(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles PermissionGrid.CellMouseMove
            ' A hand cursor marks the two clickable cells: the placeholder link in column 0 and
            ' the "Remove" text in column 2. Every other cell gets the default cursor.
            Try
                If e.RowIndex <> -1 Then
                    If e.ColumnIndex = 0 Then
                        If PermissionGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add shared folder" Then
                            PermissionGrid.Cursor = System.Windows.Forms.Cursors.Hand
                        Else
                            PermissionGrid.Cursor = System.Windows.Forms.Cursors.Default
                        End If
                    ElseIf e.ColumnIndex = 2 Then
                        If PermissionGrid.Rows(e.RowIndex).Cells(2).Value = "Remove" Then
                            PermissionGrid.Cursor = System.Windows.Forms.Cursors.Hand
                        Else
                            PermissionGrid.Cursor = System.Windows.Forms.Cursors.Default
                        End If
                    Else
                        PermissionGrid.Cursor = System.Windows.Forms.Cursors.Default
                    End If
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "grdFolderPath_CellMouseMove")
            End Try
        End Sub

        Private Sub EnableBrowseButton(ByVal sender As Object, ByVal e As System.EventArgs) Handles PermissionGrid.Enter
            AddButton.Enabled = True
        End Sub

        ''' <summary>
        ''' Runs when ScopeTabPage is entered. In manual mode it checks that the listed shares share
        ''' one domain and that at least one exists, then sets the template step captions.
        ''' </summary>
        Private Sub ValidateFolderPageNext(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScopeTabPage.Enter
            Dim blnDuplicate As Boolean
            Dim intRowCount As Integer
            Dim intIndex As Integer
            Dim gstrAccountExist = String.Empty
            Dim lstDomains As List(Of String) = New List(Of String)()
            intRowCount = PermissionGrid.Rows.Count
            intIndex = 0
            Try
                CopyButton.Visible = False
                CopyButton.Enabled = False
                ApplyButton.Visible = False
                ApplyButton.Enabled = False
                If ManualRadioButton.Checked Then
                    lstDomains.Clear()
                    ' Domains come from column 1 of every row except the placeholder. With one
                    ' placeholder row, lstDomains has intRowCount - 1 entries.
                    For intIndex = 0 To intRowCount - 1
                        ''get the domain of the shared folder
                        If Not (PermissionGrid.Rows(intIndex).Cells(0).Value = "Click here to add shared folder") Then
                            lstDomains.Add(PermissionGrid.Rows(intIndex).Cells(1).Value)
                        End If
                    Next
                    For intIndex = 0 To intRowCount - 1
                        ' Adjacent domains are compared while intIndex + 1 is at most intRowCount
                        ' - 2. For example, 4 grid rows give 3 domains, compared as pairs 0-1 and
                        ' 1-2, so all of them must match ignoring case.
                        If (intRowCount - 2 >= intIndex + 1) Then
                            If Not String.Equals(lstDomains(intIndex).ToString(), lstDomains(intIndex + 1).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                                blnDuplicate = False
                                MsgBox("For the Revoke CAP feature, you must enter shares from the same domain.", MsgBoxStyle.Information, GStr_MsgCap)
                                WizardTabs.SelectTab(1)
                                Exit Sub
                            End If
                        End If
                    Next
                    ' One row means only the placeholder is present, so no share has been added.
                    If intRowCount = 1 Then
                        MsgBox("Add at least one share/folder to the list.", MsgBoxStyle.Information, GStr_MsgCap)
                        WizardTabs.SelectTab(1)
                        Exit Sub
                    End If
                End If
                FinishButton.Text = "&Next"
                ' While HelpLinkLabel is enabled, no saved search is loaded and ModeRadioButton is
                ' checked, the user is sent to tab 2 to choose a policy before continuing.
                If HelpLinkLabel.Enabled And Not IsSearchLoaded And ModeRadioButton.Checked Then
                    MessageBox.Show("Click Change and select a central access policy which you want to remove from the selected shared folders/files.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    WizardTabs.SelectTab(2)
                    HeaderRectangle.Enabled = True
                    HeaderRectangle.Visible = True
                    DividerLine.Enabled = True
                    DividerLine.Visible = True
                    Exit Sub
                End If
                If ManualRadioButton.Checked Then
                    lblStep.Text = "Step 2 of 3: Save as Template(Optional)"
                Else
                    lblStep.Text = "Step 3 of 4: Save as Template(Optional)"
                End If
                lblDescrip.Text = "Enter a name and description to save the input settings as a template. You may reuse this template later."
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "CheckDomainName")
            Finally
                gstrAccountExist = Nothing
                lstDomains = Nothing
                blnDuplicate = Nothing
                intRowCount = Nothing
                intIndex = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Runs when ReportTabPage is entered. It applies the same domain and non-empty checks as
        ''' ValidateFolderPageNext in every mode, then sets the four-step policy captions.
        ''' </summary>
        Private Sub ShowPolicyStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportTabPage.Enter
            Dim blnDuplicate As Boolean
            Dim intRowCount As Integer
            Dim intIndex As Integer
            Dim gstrAccountExist = String.Empty
            Dim lstDomains As List(Of String) = New List(Of String)()
            intRowCount = PermissionGrid.Rows.Count
            intIndex = 0
            Try
                lstDomains.Clear()
                For intIndex = 0 To intRowCount - 1
                    ''get the domain of the shared folder
                    If Not (PermissionGrid.Rows(intIndex).Cells(0).Value = "Click here to add shared folder") Then
                        lstDomains.Add(PermissionGrid.Rows(intIndex).Cells(1).Value)
                    End If
                Next
                For intIndex = 0 To intRowCount - 1
                    ' The comparison uses the same adjacent-pair bound as ValidateFolderPageNext,
                    ' so every listed domain must match ignoring case.
                    If (intRowCount - 2 >= intIndex + 1) Then
                        If Not String.Equals(lstDomains(intIndex).ToString(), lstDomains(intIndex + 1).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            blnDuplicate = False
                            MsgBox("For the Revoke CAP feature, you must enter shares from the same domain.", MsgBoxStyle.Information, GStr_MsgCap)
                            WizardTabs.SelectTab(1)
                            Exit Sub
                        End If
                    End If
                Next
                If intRowCount = 1 Then
                    MsgBox("Add at least one share/folder to the list.", MsgBoxStyle.Information, GStr_MsgCap)
                    WizardTabs.SelectTab(1)
                    Exit Sub
                End If
                lblStep.Text = "Step 2 of 4: Select Central Access Policy"
                lblDescrip.Text = "Select a Central Access Policy to revoke from the share(s)/folder(s). Click Change to view available Central Access Policies that can be applied to the selected objects."
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "CheckDomainName")
            Finally
                gstrAccountExist = Nothing
                lstDomains = Nothing
                blnDuplicate = Nothing
                intRowCount = Nothing
                intIndex = Nothing
            End Try
        End Sub

        Private Sub ShowOptionStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles IntroTabPage.Enter
            ' Neither option chosen sends the user back to tab 0 with a prompt. Once an option is
            ' chosen, the caption shows a total of three steps for manual mode or four otherwise.
            If Not ManualRadioButton.Checked And Not ModeRadioButton.Checked Then
                MsgBox("Select a RevokeCAP option", MsgBoxStyle.Information, GStr_MsgCap)
                WizardTabs.SelectTab(0)
                Exit Sub
            End If
            If ManualRadioButton.Checked Then
                lblStep.Text = "Step 1 of 3: Configure shared folder-list"
            Else
                lblStep.Text = "Step 1 of 4: Configure shared folder-list"
            End If
            lblDescrip.Text = "Use the link 'Click here to add shared folder' to add the name of the specific share folders. This will bring up a dialog to input shares in several different ways. After selection, your list of shared folders will be displayed here."
            BackButton.Enabled = True
            PermissionGrid.ClearSelection()
        End Sub

        ''' <summary>
        ''' Entering ConfirmTabPage returns the wizard to option selection. It clears the step
        ''' caption, disables Back and sets the main button to Next.
        ''' </summary>
        Private Sub ResetToOptionsStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConfirmTabPage.Enter
            FinishButton.Text = "&Next"
            BackButton.Enabled = False
            lblStep.Text = " "
            lblDescrip.Text = "Select any one of the options to revoke a central access policy from the shared folder(s)/file(s)."
        End Sub
    End Class
End Namespace
