' Lets the copy-permissions wizard gather hosts and folder paths, either from the database, from
' share-selection dialogs or from an imported text or CSV file of UNC paths. LoadHostNames reads a
' task's host names over ADO from an Access or SQL Server back end. HasPendingStatus checks each
' of those hosts against a status table, and CollectDomainCredentials turns them into per-machine
' credential records for an enumerator. The two import click handlers store _importFilePath and
' create mobjProcessingDialog with this form as its data collector; Prepare then needs both in
' place to run ImportUNCFolderPathListFromFile and report the outcome. The TargetGrid handlers
' treat row 0 as an add link and column 1 as a remove link.
Imports System.IO
Imports Pelvera.NTFSManager.Collector
Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Application.UI
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the progress dialog for the current import; each import click replaces it, and Prepare
    ''' and the import read it to update the text shown while paths are processed.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As ProgressDialogController

    ''' <summary>
    ''' Appends the host names stored for one task to the caller's list, skipping empty names and
    ''' names already present, so repeated calls accumulate without duplicates; Contains is
    ''' case-sensitive, so "SRV1" and "srv1" are both kept. If the back end is neither Access nor
    ''' SQL Server, or the connection fails, the list is left as it was.
    ''' </summary>
    Private Sub LoadHostNames(ByVal ComputerThatHasDataMovedOrCopied As String, ByRef HostsList4Permission As List(Of String))

        Dim blnResult As Boolean
        Dim objConn As Object = Nothing, objRs As Object = Nothing
        blnResult = False
        Dim _IsOpenRecordSet As Boolean = False
        Dim strResourceName As String = String.Empty

        ' Access needs a late-bound ADO connection object before it is opened; for SQL Server the
        ' resource name is read as well, because its table names carry it as a prefix.
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConn = CreateObject("ADODB.Connection")
            blnResult = ReportHelpers.OpenConnection(objConn, StartupModule.GObj_DataHandler.DbName("Power Search"))
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnResult = ReportHelpers.OpenDBConnectionEx(objConn, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
            strResourceName = StartupModule.GObj_DataHandler.GetTableResName("Power Search")
        End If

        ' The recordset and connection are each closed with the helper that matches the back end
        ' that opened them, the recordset first and only if it opened.
        If blnResult = True Then

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objRs = CreateObject("ADODB.Recordset")
                ' A single forward pass is all the loop needs, hence the forward-only, read-only
                ' cursor; the task name goes through Quotes before it is placed in the SQL.
                _IsOpenRecordSet = ReportHelpers.OpenRecordSet(objRs, _
                                                         "Select * from tblHostsListForObjectEnum where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ComputerThatHasDataMovedOrCopied) _
                                                         , objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' The table name is the resource name glued to the base name, so a resource "R1_"
                ' gives [R1_tblHostsListForObjectEnum].
                _IsOpenRecordSet = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(objConn, objRs, "Select * from [" & strResourceName & "tblHostsListForObjectEnum" _
                                                         & "] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ComputerThatHasDataMovedOrCopied))
            End If

            If _IsOpenRecordSet = True Then
                Do While Not objRs.eof
                    Dim strHostName As String = String.Empty
                    ' The loop reads the "Host Name" field of each row through late binding, so a
                    ' missing column only fails at run time.
                    strHostName = CStr(objRs("Host Name").value)

                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strHostName) Then
                        If Not HostsList4Permission.Contains(strHostName) Then
                            HostsList4Permission.Add(strHostName)
                        End If
                    End If
                    objRs.MoveNext()
                Loop
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objRs, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objRs)
                End If
            End If
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objConn)
            Else
                ReportHelpers.CloseDBConnectionEx(objConn)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True as soon as one host has no row in the status table for this report, and False
    ''' when the list is empty or every host has a row. strTaskName is passed by value, so clearing
    ''' it for Access affects only the table name built here.
    ''' </summary>
    Private Function HasPendingStatus(ByRef HostsList4Permission As List(Of String), ByRef strTaskID As String, ByRef strMessageName As String, ByVal strTaskName As String) As Boolean
        Dim strQuery As String = String.Empty
        Dim blnResult As Boolean
        blnResult = False


        Dim strReportName As String
        ' The report name is the part after the first "-", so "Task-Report213" gives "Report213";
        ' with no "-", InStr returns 0 and Mid from 1 keeps the whole ID.
        strReportName = Mid(strTaskID, InStr(strTaskID, "-") + 1)


        If HostsList4Permission.Count > 0 Then
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' On Access the status table has no prefix, so the query targets [tblStatus].
                strTaskName = String.Empty
            End If

            For Each strHostnames As String In HostsList4Permission

                Dim strhost As String
                ' "DOMAIN\SRV1" becomes "SRV1"; a name with no backslash loses only its first
                ' character, so "XSRV1" becomes "SRV1".
                If InStr(strHostnames, "\") <> 0 Then
                    strhost = Mid(strHostnames, InStr(strHostnames, "\") + 1)
                Else
                    strhost = Mid(strHostnames, 2)
                End If

                ' The host is compared with "\\" in front, so the Src column is matched as
                ' "\\SRV1".
                strQuery = "Select * from [" & strTaskName & "tblStatus]" & _
                                    "where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strhost) & _
                                     "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName)

                If Not ReportHelpers.HasData(strQuery, strMessageName) Then

                    blnResult = True
                    Exit For

                End If

            Next

        End If

        HasPendingStatus = blnResult

    End Function
    ''' <summary>
    ''' Builds one credential record per host, in list order, and hands the whole list to a new
    ''' enumerator. The data handler's resource and tab globals are switched to the
    ''' share-enumeration report first, and the enumerator is given that same handler, so the
    ''' globals stay changed after the call. A Nothing list skips everything, including the table
    ''' check.
    ''' </summary>
    Private Sub CollectDomainCredentials(ByVal HostsList4Permission As List(Of String))

        Dim objUserselectedData As NTFSChangeAuditorAnalyser.Enumerator
        Dim objDomainSharesWrapper As List(Of NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo)
        Dim strEnumeratedFolders() As String = Nothing
        objDomainSharesWrapper = New List(Of NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo)
        StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        objUserselectedData = New NTFSChangeAuditorAnalyser.Enumerator
        objUserselectedData.GObj_DataHandler = StartupModule.GObj_DataHandler
        If Not HostsList4Permission Is Nothing Then
            If HostsList4Permission.Count > 0 Then
                ' ReDim is skipped for an empty list; the loop below then runs zero times, so the
                ' array is never indexed.
                ReDim strEnumeratedFolders(HostsList4Permission.Count - 1)
            End If
            Dim intSize As Integer
            For intSize = 0 To HostsList4Permission.Count - 1

                Dim strMachineName As String = String.Empty
                Dim strFolderNameWithServerName As String = String.Empty
                Dim objDomainUserNamePasswords As NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo
                Dim strDomainName As String
                strMachineName = HostsList4Permission(intSize).ToString()
                strFolderNameWithServerName = String.Empty
                strFolderNameWithServerName = strMachineName
                ' "DOMAIN\SRV1" splits into machine "SRV1" and domain "DOMAIN"; a plain "SRV1"
                ' keeps the whole name as the machine and leaves the domain empty.
                If InStr(strMachineName, "\") <> 0 Then
                    strMachineName = Mid(strMachineName, InStr(strMachineName, "\") + 1)
                End If
                strEnumeratedFolders(intSize) = strMachineName
                strDomainName = String.Empty
                If InStr(strFolderNameWithServerName, "\") <> 0 Then
                    strDomainName = Mid(strFolderNameWithServerName, 1, InStr(strFolderNameWithServerName, "\") - 1)
                End If
                objDomainUserNamePasswords = New NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo
                ' The form's window handle is passed along with the machine and domain to fetch
                ' that machine's credentials.
                objDomainUserNamePasswords = ReportHelpers.GetComputerDomainNameUserNamePasswordList(strMachineName, Me.Handle.ToInt32(), strDomainName)
                objDomainSharesWrapper.Add(objDomainUserNamePasswords)

            Next

            ' The Enumerator tables are checked on the active back end before collection starts
            ' writing results.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            objUserselectedData.CollectFolderWithDictionary(objDomainSharesWrapper, False)

        End If

        objUserselectedData = Nothing
        strEnumeratedFolders = Nothing

    End Sub
    ''' <summary>
    ''' Runs on ClearButton.Click under On Error Resume Next, so any failing statement is skipped
    ''' and the rest of the handler still runs. It fills _searchInfo for a permissions report with
    ''' shared-folder selection and shows the enterprise share picker modally. It then collects the
    ''' ticked shares and, unless the input comes from the program, passes them to the handler for
    ''' the current report.
    ''' </summary>
    Private Sub ShowEnterpriseShareSelection(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        On Error Resume Next
        Dim vntObjectEnumerationOptionsDLG As DialogResult
        vntObjectEnumerationOptionsDLG = Nothing
        ReportHelpers.IsInputAlreadyGiven = True

        EvaluationLimitWarned = False
        _searchInfo.IsPermissionsReport = True
        _searchInfo.ReportID = _permissionManagerInfo.ReportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _permissionManagerInfo.ReportKey
        _searchInfo.HostSelectionDescriptionType = NTFSSecurityManagementSuiteCommon.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        ' Report211, Report213, Report214 and Report222 enumerate object type 1; every other
        ' report key uses type 2.
        If (_permissionManagerInfo.ReportKey = "Report213" Or _permissionManagerInfo.ReportKey = "Report222") Or (_permissionManagerInfo.ReportKey = "Report211") Or (_permissionManagerInfo.ReportKey = "Report213") Or _permissionManagerInfo.ReportKey = "Report214" Then
            _searchInfo.EnumObjectType = 1
        Else
            _searchInfo.EnumObjectType = 2
        End If
        My.Forms.frmEnterpriseWithShares.gobjReportInfo = _searchInfo
        vntObjectEnumerationOptionsDLG = My.Forms.frmEnterpriseWithShares.ShowDialog
        If vntObjectEnumerationOptionsDLG = DialogResult.Cancel Then

            ' Setting the My.Forms default instance to Nothing disposes it, so the next use builds
            ' a fresh picker instead of reusing this one's tree state.
            My.Forms.frmEnterpriseWithShares = Nothing
            Exit Sub
        End If

        Dim BoolIsListClear As Boolean
        BoolIsListClear = False
        ' An empty CollectedShares tells CollectSelectedShares that the list starts clear.
        If CollectedShares.Count = 0 Then
            BoolIsListClear = True
        Else
            BoolIsListClear = False
        End If

        CollectSelectedShares(My.Forms.frmEnterpriseWithShares.tvwEnterprise, False, BoolIsListClear, False)
        My.Forms.frmEnterpriseWithShares = Nothing

        If Not IsInputFromProgram Then


            ' Report222 through Report225 go to the specific-user share path; note that Report222
            ' also got object type 1 above.
            If (_permissionManagerInfo.ReportKey = "Report222" Or _permissionManagerInfo.ReportKey = "Report223") Or (_permissionManagerInfo.ReportKey = "Report224") Or (_permissionManagerInfo.ReportKey = "Report225") Then
                ProcessSpecicUserShareInput()
            Else
                ProcessServerShareInput()
            End If

        End If
        DeselectAllButton.Enabled = True
        UpdateRemoveButtonState()

    End Sub
    ''' <summary>
    ''' Chooses the grid from the selected tab's caption: "1" gives SourceGrid and "2" gives
    ''' TargetGrid. Any other numeric caption leaves Grid as the caller passed it, and a non-numeric
    ''' caption makes CInt throw.
    ''' </summary>
    Private Sub GetActiveGrid(ByRef Grid As System.Windows.Forms.DataGridView)
        Dim intTabMatch As Integer
        intTabMatch = CInt(WizardTabs.SelectedTab.Text)
        If intTabMatch = "1" Then
            Grid = SourceGrid
        ElseIf intTabMatch = "2" Then
            Grid = TargetGrid
        End If
    End Sub
    ''' <summary>
    ''' Uses the same caption mapping as GetActiveGrid, choosing the source or target profile combo
    ''' box, and leaves cmbDomain unchanged for any other numeric caption.
    ''' </summary>
    Private Sub GetActiveProfileCombo(ByRef cmbDomain As System.Windows.Forms.ComboBox)
        Dim intTabMatch As Integer
        intTabMatch = CInt(WizardTabs.SelectedTab.Text)
        If intTabMatch = "1" Then
            cmbDomain = SourceDriveComboBox
        ElseIf intTabMatch = "2" Then
            cmbDomain = TargetDriveComboBox
        End If
    End Sub
    ''' <summary>
    ''' Runs on NextButton.Click. It reuses the main form's shared open-file dialog, clearing the
    ''' file name so an earlier choice is not offered again. On OK with a non-empty path it opens
    ''' the progress dialog that runs the import, then refreshes the wizard buttons. Cancel exits
    ''' without refreshing, and errors are logged under the "btnImport_Click" name.
    ''' </summary>
    Private Sub OnImportUncPathsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NextButton.Click
        ' to select the file has to be imported

        On Error GoTo Errorhandler
        My.Forms.MainForm.dlgOpenFile.FileName = ""
        My.Forms.MainForm.dlgOpenFile.Filter = "Text And CSV Documents (*.txt,*.csv)| *.txt;*.csv"

        Select Case My.Forms.MainForm.dlgOpenFile.ShowDialog()

            Case System.Windows.Forms.DialogResult.OK

                _importFilePath = My.Forms.MainForm.dlgOpenFile.FileName

                If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(_importFilePath) Then

                    mobjProcessingDialog = New ProgressDialogController
                    mobjProcessingDialog.DialogCaption = "Importing..."
                    mobjProcessingDialog.DataCollectorObject = Me
                    mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialog
                    mobjProcessingDialog.ShowDialog()

                End If

            Case Else

                Exit Sub

        End Select

        UpdateWizardButtons()
        UpdateButtonStates()

        Exit Sub

Errorhandler:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "btnImport_Click")

    End Sub
    ''' <summary>
    ''' Reads candidate UNC paths from the file and adds each new, reachable path to the active grid
    ''' with its domain string. Returns True once at least one row has been added, and False for an
    ''' empty file name, no added rows or any error. Every skip jumps to NextLine, which also drops
    ''' the remaining comma pieces of the value being read.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean

        On Error GoTo Errorhandler
        Dim strReadContents As String
        Dim FileHandle As Short
        Dim strDomainName, strComputerName As String
        Dim blnImportCompleted As Boolean
        Dim fileStrLine As String
        Dim computerNames As String()
        Dim strValue As String

        strReadContents = ""
        strValue = ""

        ' Holds computers whose domain lookup failed; later paths on those computers skip the
        ' lookup and are never added, so each failure shows only one message.
        Dim ColomputerCollection As New List(Of String)
        Dim pszDomainName As String, pszTrustedDomainName As String, pszComputerName As String, strErrorList As Object = Nothing

        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilePathName) Then
            ImportUNCFolderPathListFromFile = False
            GoTo ExitRoutine
        End If
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' The legacy file handle from FreeFile is non-zero once it is taken, and ExitRoutine
        ' relies on that to close the file on every exit path.
        FileHandle = FreeFile()
        FileOpen(FileHandle, strFilePathName, OpenMode.Input)

        ' Cleared so that Prepare's success message reflects only warnings raised during this
        ' import.
        EvaluationLimitWarned = False
        Do Until EOF(FileHandle)
            ' Each value read by Input is split again on commas, and every piece is treated as one
            ' candidate path.
            Input(FileHandle, fileStrLine)
            computerNames = Split(fileStrLine, ",")  'from text file
            For Each computerName As String In computerNames
                strReadContents = computerName
                strValue = strReadContents.Trim(" ")
                strValue = Trim(strValue)
                ' Only one trailing backslash is removed, so "\\SRV1\Share\" becomes
                ' "\\SRV1\Share".
                If Strings.Right(strValue, 1) = "\" Then
                    strValue = Mid(strValue, 1, Len(strValue) - 1)
                End If
                GetActiveGrid(TargetGrid2)
                ' A path already in the list view is not added twice.
                If ReportHelpers.ListItemPresent(_pathListView, strValue) Then
                    GoTo NextLine
                End If

                Dim sValue As String
                sValue = Trim(strValue)

                ' Strings that are not UNC paths are dropped without a message and do not count
                ' toward success.
                If ReportHelpers.IsValidUNCPath(sValue) Then
                    If Not (mobjProcessingDialog Is Nothing) Then
                        mobjProcessingDialog.SetReportItemDescription(strValue)
                    End If

                    ' The lookup outputs are reset for each path, so a domain found for an earlier
                    ' path cannot carry over to this one.
                    strComputerName = String.Empty
                    pszDomainName = String.Empty
                    pszTrustedDomainName = String.Empty
                    strErrorList = Nothing
                    pszComputerName = String.Empty

                    ' When GB_FullVersion is False, the domain lookup and its messages run here
                    ' first; a computer already in ColomputerCollection skips this block.
                    If NTFSSecurityManagementSuiteCommon.mGlob.GB_FullVersion = False Then
                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strValue, strComputerName) Then
                            If Not ColomputerCollection.Contains(strComputerName) Then
                                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, _
                                                          pszDomainName, pszTrustedDomainName, strErrorList) = True Then

                                    ' A lookup that succeeds but returns no domain shows a warning
                                    ' and skips the path; the computer is not recorded, so its
                                    ' next path is checked again.
                                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(pszDomainName) Then

                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                        GoTo NextLine

                                    End If
                                Else
                                    Dim strError As String = "An unknown error occurred."

                                    If Not IsNothing(strErrorList) Then
                                        ' The error text is taken from element 1 of the list the
                                        ' lookup returned.
                                        strError = strErrorList(1)
                                        strErrorList = Nothing
                                    End If
                                    MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine _
                                    & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & strError, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)

                                    'Add the computer to collection to avoid the checks for subsequent folder path
                                    ColomputerCollection.Add(strComputerName)
                                    GoTo NextLine
                                End If
                            End If
                        End If

                    End If

                    ' If no computer name can be taken from the path, no lookup runs, the domain
                    ' stays empty and the path is still added if it exists.
                    If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strValue, strComputerName) Then
                        If Not ColomputerCollection.Contains(strComputerName) Then

                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, _
                                                          pszDomainName, pszTrustedDomainName, strErrorList) = True Then

                                If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(pszDomainName) Then

                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                    GoTo NextLine

                                End If
                            Else
                                Dim strError As String = "An unknown error occurred."

                                If Not IsNothing(strErrorList) Then
                                    strError = strErrorList(1)
                                    strErrorList = Nothing
                                End If
                                MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine _
                                & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & strError, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)

                                'Add the computer to collection to avoid the checks for subsequent folder path
                                ColomputerCollection.Add(strComputerName)
                                GoTo NextLine
                            End If

                        End If
                    End If
                    If Not ColomputerCollection.Contains(strComputerName) Then


                        ' With both names known, the domain string is "D" + domain + "\" + trusted
                        ' domain, so CORP and ROOT give "DCORP\ROOT"; if either is empty an empty
                        ' string is passed instead.
                        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(pszDomainName) And Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(pszTrustedDomainName) Then
                            strDomainName = String.Empty
                            strDomainName = "D" & pszDomainName & "\" & pszTrustedDomainName

                            ' A path that exists neither as a folder nor as a file is reported and
                            ' skipped, in both branches.
                            If Not Directory.Exists(strValue) And Not File.Exists(strValue) Then
                                MsgBox("Unable to access """ & strValue & """", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                GoTo NextLine
                            End If
                            GetActiveGrid(TargetGrid2)
                            ' The last argument tells AddFolderRowSafe whether the active grid is
                            ' TargetGrid.
                            AddFolderRowSafe(TargetGrid2, strValue, CollectedShares, strDomainName, TargetGrid2 Is TargetGrid)
                        Else
                            If Not Directory.Exists(strValue) And Not File.Exists(strValue) Then
                                MsgBox("Unable to access """ & strValue & """", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                GoTo NextLine
                            End If
                            GetActiveGrid(TargetGrid2)
                            AddFolderRowSafe(TargetGrid2, strValue, CollectedShares, "", TargetGrid2 Is TargetGrid)
                        End If

                        blnImportCompleted = True
                    End If
                End If

            Next
NextLine:
        Loop

ExitRoutine:


        ' FileHandle is still 0 only when the empty-name check exits before FreeFile, so no file
        ' is closed then.
        If FileHandle Then
            FileClose(FileHandle)
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default
        ImportUNCFolderPathListFromFile = blnImportCompleted
        Exit Function

Errorhandler:

        ' After an error is logged, the result is forced to False even if rows were already added,
        ' and Resume ExitRoutine closes the file and restores the cursor.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "ImportUNCFolderPathListFromFile")
        blnImportCompleted = False
        Resume ExitRoutine

    End Function

    ''' <summary>
    ''' Runs the import for the stored _importFilePath with the cancel button hidden, closes the
    ''' progress dialog and tells the user the outcome. The success message is suppressed when
    ''' EvaluationLimitWarned was set during the import; a file whose entries were all duplicates,
    ''' invalid or unreachable gets the failure message.
    ''' </summary>
    Public Sub Prepare()
        Dim blnImportCompleted As Boolean
        If Not (mobjProcessingDialog Is Nothing) Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _importFilePath & """. Please wait...")
            blnImportCompleted = ImportUNCFolderPathListFromFile(_importFilePath)
        End If
        mobjProcessingDialog.CloseDialog()
        If blnImportCompleted Then
            If EvaluationLimitWarned = False Then
                MsgBox("Imported successfully.", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            End If
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
        End If

    End Sub
    ''' <summary>
    ''' Runs on BrowseTargetButton.Click and follows the same flow as the UNC import, but accepts
    ''' only .txt files and does not refresh the wizard buttons afterwards. Errors are logged under
    ''' the "btnTargetImport_Click" name.
    ''' </summary>
    Private Sub OnImportTargetClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseTargetButton.Click

        On Error GoTo Errorhandler

        My.Forms.MainForm.dlgOpenFile.FileName = ""
        My.Forms.MainForm.dlgOpenFile.Filter = "Text Documents (*.txt)|*.txt"

        Select Case My.Forms.MainForm.dlgOpenFile.ShowDialog()

            Case System.Windows.Forms.DialogResult.OK

                _importFilePath = My.Forms.MainForm.dlgOpenFile.FileName

                If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(_importFilePath) Then
                    mobjProcessingDialog = New ProgressDialogController
                    mobjProcessingDialog.DialogCaption = "Importing..."
                    mobjProcessingDialog.DataCollectorObject = Me
                    mobjProcessingDialog.ProgressDialog = My.Forms.ProgressDialog
                    mobjProcessingDialog.ShowDialog()
                    Exit Sub
                End If

            Case Else

                Exit Sub

        End Select

        Exit Sub

Errorhandler:

        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "btnTargetImport_Click")

    End Sub



    ''' <summary>
    ''' Handles clicks on the target grid; header clicks (row -1) are ignored. A click in column 1
    ''' removes the row, except for row 0 and except when only one row is left. A click on the
    ''' column-0 link opens the share picker, and what happens next depends on which picker button
    ''' was used.
    ''' </summary>
    Private Sub OnTargetGridCellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles TargetGrid.CellClick
        Dim vntObjectEnumerationOptionsDLG As DialogResult

        Try
            If e.RowIndex = -1 Then Exit Sub
            If e.ColumnIndex = 1 Then
                If e.RowIndex <> 0 Then
                    If TargetGrid.Rows.Count > 1 Then TargetGrid.Rows.RemoveAt(e.RowIndex)
                    If (TargetGrid.Rows.Count = 0) Then
                        DeselectAllButton.Enabled = False
                    End If
                End If
            ElseIf e.ColumnIndex = 0 And TargetGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add shared folder" Then
                ReportHelpers.IsInputAlreadyGiven = True
                Dim objfrmshareselection As New frmShareSelection
                objfrmshareselection.FileServerNotRequire = True
                vntObjectEnumerationOptionsDLG = Nothing
                frmShareSelection.blnNotEnumerateShare = False
                vntObjectEnumerationOptionsDLG = objfrmshareselection.ShowDialog
                If vntObjectEnumerationOptionsDLG = DialogResult.OK Then
                    ' Button 0 adds each picked share row, with the row's Tag as the domain
                    ' string; buttons 1 and 2 put the permission or favorites tree in
                    ' _folderTreeView for the CollectTargetSelectedShares step.
                    If objfrmshareselection.SelectedButtonIndex = 0 Then
                        For Each row As DataGridViewRow In objfrmshareselection.ShareGrid.Rows
                            AddFolderRow(TargetGrid, row.Cells(0).Value, CollectedShares, CStr(row.Tag), True)
                        Next
                    ElseIf objfrmshareselection.SelectedButtonIndex = 2 Then
                        Me._folderTreeView = objfrmshareselection.FavoritesTree
                        objStatusUpdater.StartProcess(Nothing, "CollectTargetSelectedShares", Nothing)
                    ElseIf objfrmshareselection.SelectedButtonIndex = 1 Then
                        Me._folderTreeView = objfrmshareselection.PermissionTree
                        objStatusUpdater.StartProcess(Nothing, "CollectTargetSelectedShares", Nothing)
                    End If
                End If
                ' The collection above has finished when StartProcess returns, so the dialog is released.
                objfrmshareselection.Dispose()
                objfrmshareselection = Nothing
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "grdTargetFolderPath_CellContentClick")

        End Try
    End Sub

    ''' <summary>
    ''' Handles TargetGrid.CellMouseLeave by putting back the default cursor that the mouse-move
    ''' handler may have changed.
    ''' </summary>
    Private Sub OnTargetGridCellExit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles TargetGrid.CellMouseLeave
        TargetGrid.Cursor = Cursors.Default
    End Sub


    ''' <summary>
    ''' Shows a hand cursor only over the add-link cell in column 0 and over "Remove" cells in
    ''' column 1, so the user can see which cells act as links.
    ''' </summary>
    Private Sub OnTargetGridCellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles TargetGrid.CellMouseMove
        Try
            If e.RowIndex = -1 Then Exit Sub
            If e.ColumnIndex = 0 Then
                If TargetGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add shared folder" Then
                    TargetGrid.Cursor = Cursors.Hand
                Else
                    TargetGrid.Cursor = Cursors.Default
                End If
            ElseIf e.ColumnIndex = 1 Then
                If TargetGrid.Rows(e.RowIndex).Cells(1).Value = "Remove" Then
                    TargetGrid.Cursor = Cursors.Hand
                Else
                    TargetGrid.Cursor = Cursors.Default
                End If
            Else
                TargetGrid.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "grdTargetFolderPath_CellMouseMove")
        End Try
    End Sub

    ''' <summary>
    ''' Handles TargetGrid.Enter by enabling CancelButton whenever the target grid gets focus.
    ''' </summary>
    Private Sub OnCooldownElapsed(ByVal sender As Object, ByVal e As System.EventArgs) Handles TargetGrid.Enter
        CancelButton.Enabled = True
    End Sub

    ''' <summary>
    ''' Handles TargetDriveComboBox.SelectedIndexChanged. When a real profile is chosen (not the
    ''' placeholder and not empty), its saved shares go into _profileShares before StartProcess runs
    ''' the AddTargetProfileShares step.
    ''' </summary>
    Private Sub OnScanProfileChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TargetDriveComboBox.SelectedIndexChanged
        Dim objList As New List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper)
        Try
            If TargetDriveComboBox.Items.Count > 0 Then
                If TargetDriveComboBox.Text.ToString <> "--Select a Profile--" AndAlso TargetDriveComboBox.Text.ToString <> "" Then
                    ReportHelpers.GetSavedShareFolders(TargetDriveComboBox.Text, objList)
                    _profileShares = objList
                    objStatusUpdater.StartProcess(Nothing, "AddTargetProfileShares", Nothing)
                    ' Cancel is enabled only if the grid holds a target beside the link row.
                    If TargetGrid.Rows.Count > 1 Then CancelButton.Enabled = True
                End If

            End If

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "cmbScanProfileTarget")
        End Try
    End Sub

End Class
End Namespace
