' Partial form code for the security vulnerabilities report wizard that loads account and share
' lists into its grids, opens the folder options dialog, stores per-report options and moves
' between wizard steps. Accounts come from an Access or SQL Server back end chosen by
' ADConnectionManager.BackEndDatabase, and shares come from a saved scan profile after their UNC
' path, domain and reachability are checked. _currentStep and _totalSteps are shared by the Next
' and Back handlers, which adjust the step, refresh the step label and then call OnNextClicked to
' render it. The option savers replace any earlier row for a report ID with a single fresh row.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.DirectoryServices
Imports Microsoft.VisualBasic.PowerPacks
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmSVWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills AccountGridView with every account stored for one server, skipping names already in
    ''' the grid and selecting each new row. On Error Resume Next means a failing statement is
    ''' skipped and the loop carries on, so partial results can remain in the grid.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByRef strServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim strSQLDCAllAccount As String = String.Empty
        Dim conDCAllAccount As Object = Nothing
        Dim rstDCAllAccount As Object = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Stored server names carry a UNC prefix, so a server named FS01 is matched against
            ' \\FS01. The Access query reads tblDCAllAccounts in the file given by strDBName.
            strSQLDCAllAccount = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' On SQL Server, strDBName becomes part of the database name after the
            ' GetSQLTablesName prefix, and the table read is EnumerationtblDCAllAccounts.
            strSQLDCAllAccount = "Select [Account Name],[Account Type],[ServerName] from [" & ADConnectionManager.GetSQLTablesName & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " & Quotes("\\" & strServerName)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            conDCAllAccount = CreateObject("ADODB.Connection")
            rstDCAllAccount = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenConnection(conDCAllAccount, strDBName) Then
                If ReportHelpers.OpenRecordSet(rstDCAllAccount, strSQLDCAllAccount, conDCAllAccount, CursorTypes.adOpenForwardOnly, LockTypes.adLockBatchOptimistic) Then
                    Do While Not rstDCAllAccount.EOF
                        ' _cancelRequested is checked before each record, so a cancel stops the
                        ' load after the current row and keeps the rows already added.
                        If _cancelRequested = True Then
                            Exit Do
                        End If
                        ' Duplicates are detected by account name only, so the same name with
                        ' another type or server is not added twice.
                        If Not ListItemPresentBR(AccountGridView, rstDCAllAccount("Account Name").value.ToString) Then
                            AddUserRow(AccountGridView, rstDCAllAccount("Account Name").value.ToString, rstDCAllAccount("Account Type").value.ToString, rstDCAllAccount("ServerName").value.ToString)
                            ' The row just added is always the last one, so Rows.Count - 1 selects
                            ' it.
                            AccountGridView.Rows(AccountGridView.Rows.Count - 1).Selected = True
                        End If
                        rstDCAllAccount.MoveNext()
                    Loop
                End If
            End If
            ' On the Access path the connection is closed whether or not it opened.
            ReportHelpers.CloseConnection(conDCAllAccount)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' On the SQL Server path, the close below runs only when the connection opened.
            If ReportHelpers.OpenDBConnectionEx(conDCAllAccount, strDBName) Then
                If OpenRecordsetEx(conDCAllAccount, rstDCAllAccount, strSQLDCAllAccount) Then
                    Do While Not rstDCAllAccount.EOF
                        If _cancelRequested = True Then
                            Exit Do
                        End If
                        If Not ListItemPresentBR(AccountGridView, rstDCAllAccount("Account Name").value.ToString) Then
                            AddUserRow(AccountGridView, rstDCAllAccount("Account Name").value.ToString, rstDCAllAccount("Account Type").value.ToString, rstDCAllAccount("ServerName").value.ToString)
                            AccountGridView.Rows(AccountGridView.Rows.Count - 1).Selected = True
                        End If
                        rstDCAllAccount.MoveNext()
                    Loop
                End If
                ReportHelpers.CloseDBConnectionEx(conDCAllAccount)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds each share in a scan profile to objListView after checking its path, its computer's
    ''' domain and that the path can be reached. Failures show a message box and go on to the next
    ''' share instead of stopping the whole load.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByRef objListView As System.Windows.Forms.DataGridView, ByVal dctUserAccounts As List(Of ShareDomainWrapper))
        Try
            Dim strComputerName As String = String.Empty

            Dim objErrMsg As Object
            Dim strDomainServer As String
            objErrMsg = Nothing
            Dim strErrMessage As String = String.Empty
            ' Holds computers whose domain lookup failed, so later shares on the same computer
            ' skip the lookup, show no further message and are not added.
            Dim strServerList As New List(Of String)

            If dctUserAccounts.Count > 0 Then
                For Each shr As ShareDomainWrapper In dctUserAccounts
                    Me.objStatusUpdater.OnProcessStatusUpdate("Loading shares from the Scan profile")
                    strDomainServer = shr.SharePath

                    ' A trailing backslash is removed for checks and duplicate matching, so
                    ' \\srv\data\ is tested as \\srv\data.
                    If VB.Right(strDomainServer, 1) = "\" Then
                        strDomainServer = Mid(strDomainServer, 1, Len(strDomainServer) - 1)
                    End If

                    If Not IsValidUNCPath(strDomainServer) Then
                        MsgBox("The share/folder UNC path """ & strDomainServer & """ is incorrect.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                        Continue For
                    End If
                    ' A share already shown in FolderGridView is skipped silently.
                    If ListItemPresentBR(FolderGridView, strDomainServer) = True Then
                        Continue For
                    End If

                    Dim domainName = String.Empty
                    Dim strErrDescription As String = String.Empty
                    ' Outside the full version the domain lookup runs here as well as in the block
                    ' below, with the same rules both times.
                    If Not (GB_FullVersion) Then
                        If GetComputerNameFromUncPath(strDomainServer, strComputerName) Then
                            If strServerList.Contains(strComputerName) Then
                            Else
                                If GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, domainName, strErrDescription, objErrMsg) Then
                                    ' Success with an empty domain name still rejects the share,
                                    ' but the computer is not added to strServerList, so a later
                                    ' share on it is looked up again.
                                    If Not (ISEmpty(domainName)) Then
                                    Else
                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                        ReportTypeComboBox.Text = "--Select a Profile--"
                                        Continue For
                                    End If
                                Else
                                    strErrMessage = "An unknown error occurred."
                                    If Not (IsNothing(objErrMsg)) Then
                                        ' Element 1 of the returned error object holds the message
                                        ' text; it is cleared so a later failure does not reuse
                                        ' it.
                                        strErrMessage = CStr(objErrMsg(1))
                                        objErrMsg = Nothing
                                    End If
                                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrMessage, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                    ' Resetting the combo box text shows that the profile did not
                                    ' load cleanly.
                                    ReportTypeComboBox.Text = "--Select a Profile--"
                                    strServerList.Add(strComputerName)
                                    Continue For
                                End If
                            End If
                        End If
                    End If


                    If GetComputerNameFromUncPath(strDomainServer, strComputerName) Then
                        If strServerList.Contains(strComputerName) Then
                        Else
                            If GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, domainName, strErrDescription, objErrMsg) Then
                                If Not (ISEmpty(domainName)) Then
                                Else
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                    ReportTypeComboBox.Text = "--Select a Profile--"
                                    Continue For
                                End If
                            Else
                                strErrMessage = "An unknown error occurred."
                                If Not (IsNothing(objErrMsg)) Then
                                    strErrMessage = CStr(objErrMsg(1))
                                    objErrMsg = Nothing
                                End If
                                MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbCrLf & strErrMessage, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                ReportTypeComboBox.Text = "--Select a Profile--"
                                strServerList.Add(strComputerName)
                                Continue For
                            End If
                        End If
                    End If
                    ' Shares whose computer failed its domain lookup end here without being added.
                    If Not strServerList.Contains(strComputerName) Then
                        If SharedFolders Is Nothing Then
                            ' SharedFolders is created on first use so AddSharedFolderToListview
                            ' always receives a collection.
                            SharedFolders = New Microsoft.VisualBasic.Collection
                        End If
                        ' A path is accepted when it exists as either a folder or a file; only
                        ' when neither exists is the user told it cannot be reached.
                        If (Not (IO.Directory.Exists(strDomainServer))) And (Not (IO.File.Exists(strDomainServer))) Then
                            MsgBox("Unable to access """ & strDomainServer & """", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                        Else
                            ' The share is passed with its path as stored in the profile,
                            ' including any trailing backslash, plus the domain recorded in the
                            ' profile.
                            AddSharedFolderToListview(objListView, shr.SharePath, SharedFolders, shr.DomainName)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any exception is only logged, so shares handled before it stay in the grid.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "AddSharesFromProfile")
        End Try
    End Sub
    Public Sub AddAllItems()
        Try

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "AddAllItems")
        End Try
    End Sub
    ''' <summary>
    ''' Loads saved share profiles into ReportTypeComboBox before the base OnLoad raises the Load
    ''' event, so Load handlers already see the filled list.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)

        LoadSavedShareProfiles(ReportTypeComboBox)
        MyBase.OnLoad(e)
    End Sub
    ''' <summary>
    ''' Opens the folder options dialog for the first selected folder row, passing its current
    ''' settings and the shared folder collection and grid so the dialog can work on them.
    ''' </summary>
    Private Sub OnShowFolderOptionsClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdEditFolderSettings.Click
        If FolderGridView.SelectedRows.Count > 0 Then

            Dim folderSelectedInfo As New SharedFolderInfo
            folderSelectedInfo.SharedFolderName = CStr(FolderGridView.SelectedRows(0).Cells(0).Value)
            folderSelectedInfo.IncludeSubFolders = CBool(FolderGridView.SelectedRows(0).Cells(1).Value)
            ' The level column holds either a number or the text All or Not Applicable; both texts
            ' map to level 0, and a value such as "3" becomes 3.
            If FolderGridView.SelectedRows(0).Cells(2).Value = "All" Or FolderGridView.SelectedRows(0).Cells(2).Value = "Not Applicable" Then
                folderSelectedInfo.SubFolderLevel = 0
            Else
                folderSelectedInfo.SubFolderLevel = CShort(FolderGridView.SelectedRows(0).Cells(2).Value)
            End If
            ' The collection and grid are passed as references, not copies, so changes the dialog
            ' makes to them show up in this form.
            folderSelectedInfo.SharedFoldersListCollection = SharedFolders
            folderSelectedInfo.SourceSharedFoldersDataGridView = FolderGridView

            frmFolderOptions.gSharedFolderInfo = folderSelectedInfo

            frmFolderOptions.ShowDialog()
            frmFolderOptions = Nothing
            folderSelectedInfo = Nothing

        Else
            MessageBox.Show("Select a folder in the list", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
    End Sub
    ''' <summary>
    ''' Stores the Include Files and Include Member choices for one report as a single row, first
    ''' deleting any row with the same ReportID so each report keeps one options row.
    ''' </summary>
    Private Sub SaveFolderPermLevelForSecurityVulnerabilities(ByVal strAdCacheFile As String, ByVal strReportId As String, ByVal strReportGenSessionID As String, ByVal blnIncludeFiles As Boolean, ByVal blnIncludeMember As Boolean)
        On Error GoTo err_Renamed
        Dim blnOK As Boolean
        Dim conADCache As Object = Nothing
        Dim rstADCache As Object
        Dim strIncludeFiles As String = String.Empty
        Dim strIncludeMember As String = String.Empty
        blnOK = False
        Dim blnOpen As Boolean

        rstADCache = Nothing
        ' Nothing is written when the database path or report ID is empty.
        If Not ISEmpty(strAdCacheFile) And Not ISEmpty(strReportId) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DeleteTableRows("[tblFolderPermReportLevelOptions]", strAdCacheFile, "[ReportID] = " & Quotes(strReportId))
                conADCache = CreateObject("ADODB.Connection")
                blnOK = ReportHelpers.OpenConnection(conADCache, strAdCacheFile)
            Else
                ' On SQL Server the table name joins the GetSQLTablesName prefix, the report
                ' session ID and the base table name, giving each generation session its own
                ' table.
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & strReportGenSessionID & "tblFolderPermReportLevelOptions]", strAdCacheFile, "[ReportID] = " & Quotes(strReportId))
                blnOK = ReportHelpers.OpenDBConnectionEx(conADCache, strAdCacheFile)
            End If
            If blnOK Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rstADCache = CreateObject("ADODB.Recordset")
                    ' WHERE 1=2 matches no rows; it opens an empty recordset with the table's
                    ' columns so AddNew can append one row.
                    blnOpen = ReportHelpers.OpenRecordSet(rstADCache, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE 1=2", conADCache, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnOpen = OpenRecordsetEx(conADCache, rstADCache, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & strReportGenSessionID & "tblFolderPermReportLevelOptions] WHERE 1=2")
                End If
                If blnOpen Then
                    ' Flags are stored as Y or N text, for example True and False become Y and N.
                    strIncludeFiles = IIf(blnIncludeFiles, "Y", "N")
                    strIncludeMember = IIf(blnIncludeMember, "Y", "N")
                    rstADCache.AddNew()
                    rstADCache("ReportID").Value = strReportId
                    rstADCache("Include Files") = strIncludeFiles
                    rstADCache("Include Member") = strIncludeMember
                    rstADCache.Update()
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(rstADCache, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(rstADCache)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(conADCache)
                Else
                    ReportHelpers.CloseDBConnectionEx(conADCache)
                End If
            End If
        End If

' Cleanup point reached both after normal completion and through Resume after an error, so open
' objects are closed on either path.
Reset_rec:
        If Not (rstADCache Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseRecordset(rstADCache, True)
            Else
                ReportHelpers.CloseRecordsetEx(rstADCache)
            End If
        End If

        If Not (conADCache Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(conADCache)
            Else
                ReportHelpers.CloseDBConnectionEx(conADCache)
            End If
        End If
        Exit Sub
' Errors are logged and control resumes at the cleanup label; no error is raised to the caller.
err_Renamed:
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "SaveFolderPermLevelForSecurityVulnerabilities")
        Resume Reset_rec
    End Sub
    ''' <summary>
    ''' SQL Server-only form of the options saver, writing to the SVtblFolderPermReportLevelOptions
    ''' table under the GetSQLTablesName prefix without a session ID. The ID's old row is deleted,
    ''' then a new row is added through an empty WHERE 1=2 recordset.
    ''' </summary>
    Private Sub SaveFolderPermLevelForSecurityVulnerabilitiesSql(ByVal strAdCacheDB As String, ByVal strReportId As String, ByVal strReportGenSessionID As String, ByVal blnIncludeFiles As Boolean, ByVal blnIncludeMember As Boolean)
        On Error GoTo err_Renamed
        Dim conADCache As Object = Nothing
        Dim rstADCache As Object = Nothing
        Dim strIncludeFiles As String = String.Empty
        Dim strIncludeMember As String = String.Empty
        If Not ISEmpty(strAdCacheDB) And Not ISEmpty(strReportId) Then
            ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "SVtblFolderPermReportLevelOptions]", strAdCacheDB, "[ReportID] = " & Quotes(strReportId))
            If ReportHelpers.OpenDBConnectionEx(conADCache, strAdCacheDB) Then
                If OpenRecordsetEx(conADCache, rstADCache, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & "SVtblFolderPermReportLevelOptions] WHERE 1=2") Then
                    strIncludeFiles = IIf(blnIncludeFiles, "Y", "N")
                    strIncludeMember = IIf(blnIncludeMember, "Y", "N")
                    rstADCache.AddNew()
                    rstADCache("ReportID").Value = strReportId
                    rstADCache("Include Files") = strIncludeFiles
                    rstADCache("Include Member") = strIncludeMember
                    rstADCache.Update()
                    ReportHelpers.CloseRecordsetEx(rstADCache)
                End If
                ReportHelpers.CloseDBConnectionEx(conADCache)
            End If
        End If

' This cleanup still branches on the configured back end, although the main path above only uses
' the SQL Server helpers.
Resume_rec:
        If Not (rstADCache Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseRecordset(rstADCache, True)
            Else
                ReportHelpers.CloseRecordsetEx(rstADCache)
            End If
        End If

        If Not (conADCache Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(conADCache)
            Else
                ReportHelpers.CloseDBConnectionEx(conADCache)
            End If
        End If
        Exit Sub
err_Renamed:
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "SaveFolderPermLevelForSecurityVulnerabilitiesSQL")
        Resume Resume_rec
    End Sub
    ''' <summary>
    ''' Refreshes the tooltip describing the selected profile when RefreshButton is clicked.
    ''' </summary>
    Private Sub ShowProfileTooltip(eventSender As System.Object, eventArgs As System.EventArgs) Handles RefreshButton.Click
        ShowTipForUserProfile(ReportToolTip, ReportTypeComboBox, ReportTypeComboBox)
    End Sub

    Private Sub ConfirmWizardClose(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdClose.Click
        ' DefaultButton2 makes No the default answer, so pressing Enter does not close the wizard.
        If MsgBox("Are you sure you want to close the Security Vulnerabilities Report Wizard?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap) = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Moves the wizard forward one step; this handler is bound to cmdCancel's click, and cmdCancel
    ''' is the button whose text Back resets to Next.
    ''' </summary>
    Private Sub GoToNextStep(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        On Error GoTo err_Renamed
        Dim objTemp As Object = Nothing
        MainToolTip.RemoveAll()
        SecondaryToolTip.RemoveAll()
        ReportToolTip.RemoveAll()

        ' For Report238 at step 2, the wizard will not advance while the account grid holds
        ' exactly one row.
        If _selectedReport.ReportKey = "Report238" AndAlso _currentStep = 2 Then
            If AccountGridView.Rows.Count = 1 Then
                MsgBox("Select at least one user/group account.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                Exit Sub
            End If
        End If

        If Not (Me.ActiveControl Is Nothing) Then
            ' When the folder path box has focus and holds text, the click adds that folder and
            ' stays on the current step instead of advancing.
            If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
                If Len(Trim(txtFolderPath.Text)) <> 0 Then
                    AddFolder(cmdAddFolder, New System.EventArgs())
                    Exit Sub
                End If
            End If
        End If
        ' The step never rises past _totalSteps, so clicking Next on the last step only redraws
        ' it.
        If _currentStep < _totalSteps Then
            _currentStep = _currentStep + 1
        End If
        If Me.IsInputFromActionPane Then
            ' When opened from the action pane the first step is hidden, so numbers shift down by
            ' one: step 3 of 5 shows as Step 2 of 4.
            lblInfo.Text = "Step " & CStr(_currentStep - 1) & " of " & CStr(_totalSteps - 1)
        Else
            lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_totalSteps)
        End If
        ' Going forward always makes a step to return to, so the Back button (cmdOK) is enabled.
        cmdOK.Enabled = True
        UpdateStepBanner()
        ' OnNextClicked draws the step stored in _currentStep; Back uses the same call.
        OnNextClicked()
        Exit Sub
err_Renamed:
        ' Errors are logged under the name cmdCancel_Click, the button this handler serves.
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "cmdCancel_Click")
    End Sub
    ''' <summary>
    ''' Moves the wizard back one step when cmdOK is clicked; both branches below decrement
    ''' _currentStep by one.
    ''' </summary>
    Private Sub GoToPreviousStep(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        MainToolTip.RemoveAll()
        SecondaryToolTip.RemoveAll()
        ReportToolTip.RemoveAll()
        If _currentStep = _totalSteps Then
            _currentStep = _currentStep - 1
        Else
            _currentStep = _currentStep - 1
        End If
        ' Uses the same action-pane offset as the Next handler so both directions show matching
        ' step numbers.
        If Me.IsInputFromActionPane Then
            lblInfo.Text = "Step " & CStr(_currentStep - 1) & " of " & CStr(_totalSteps - 1)
        Else
            lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps
        End If
        ' After going back there is always a later step, so the forward button is relabelled Next
        ' and enabled.
        cmdCancel.Text = "&Next"
        cmdCancel.Enabled = True
        OnNextClicked()
    End Sub
End Class
End Namespace
