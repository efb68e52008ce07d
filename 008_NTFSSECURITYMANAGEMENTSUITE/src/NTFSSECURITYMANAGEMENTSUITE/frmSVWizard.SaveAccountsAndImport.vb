' Saves the wizard's account grid into a report's accounts table, imports a file of UNC folder
' paths into the folder grid, and opens the folder-depth options dialog for the selected folder.
' Both save routines first delete the rows already stored under the report ID and then add one row
' per grid entry, so saving twice for the same report leaves one set. Prepare runs the import
' behind the processing dialog and reports the result. The import resolves each path's server and
' domain before passing the path, FolderGridView and SharedFolders to AddSharedFolderToListview.
' The options handler reads the selected row's depth text, hands it and the shared collections to
' frmSVFolderOptions, and copies the chosen settings back into this form's fields.
Imports System.Text.RegularExpressions
Imports VB = Microsoft.VisualBasic

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmSVWizard
    Inherits System.Windows.Forms.Form

#Region "Global Declarations"

#End Region

#Region "SaveAccountsList"

    ''' <summary>
    ''' Writes to the table whose name carries the prefix from GetSQLTablesName. Because of On Error
    ''' Resume Next, a failure at any step, including opening the connection, moves on to the next
    ''' statement, and no error reaches the caller.
    ''' </summary>
    Public Sub SaveAccountsListForVulnerabilitiesSQL(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, Optional ByVal blnHideIdenticalPermissions As Boolean = True)
        On Error Resume Next
        Dim lngIndex As Short
        Dim rsAccountsList As Object
        Dim cn As Object

        cn = Nothing
        rsAccountsList = Nothing

        ' Clearing the report's old rows first makes the save replace the set stored for this
        ' ReportID rather than add to it.
        NtfsSecurityReports.ReportHelpers.ZapSQLTable("[" + NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + "SVtblAccountsList]", strDBName, "[ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID))

        If NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(cn, strDBName) Then

            ' The filter 1=2 matches no row, so the recordset opens empty and serves only to take
            ' AddNew/Update inserts against the table's columns.
            If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(cn, rsAccountsList, "Select * from [" + NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + "SVtblAccountsList] where 1=2") Then

                For lngIndex = 0 To objListView.Rows.Count - 1

                    ' The grid's placeholder row, whose first cell holds the prompt text, is not
                    ' an account and is never saved.
                    If Not objListView.Rows.Item(lngIndex).Cells(0).Value = "Click here to add user or group accounts" Then

                        rsAccountsList.AddNew()

                        ' TaskName is set only when the task name is not blank after trimming;
                        ' otherwise the column keeps its default.
                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(VB.Trim(strTaskName)) = False Then
                            rsAccountsList("TaskName").Value = strTaskName
                        End If

                        Dim strServerName As String = String.Empty

                        ' The row's Tag holds the server path. A leading double backslash is
                        ' dropped, so a Tag of "\\FS01" is stored as "FS01", and a row with no Tag
                        ' stores an empty string.
                        strServerName = objListView.Rows.Item(lngIndex).Tag

                        If Not String.IsNullOrEmpty(strServerName) Then
                            If strServerName.StartsWith("\\") Then
                                strServerName = strServerName.Remove(0, 2)
                            End If
                        End If

                        If IsNothing(strServerName) Then
                            strServerName = ""
                        End If

                        rsAccountsList("ServerName").Value = strServerName
                        rsAccountsList("Account Name").Value = objListView.Rows.Item(lngIndex).Cells(0).Value

                        rsAccountsList("ReportID").Value = strReportID

                        rsAccountsList.Update()

                    End If

                Next

                ' The recordset is closed before the connection it was opened on.
                NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rsAccountsList)

            End If

            NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(cn)

        End If

        rsAccountsList = Nothing

    End Sub

    ''' <summary>
    ''' Performs the same save against the plain tblAccountsList table through late-bound ADODB
    ''' objects, with errors likewise passed over by On Error Resume Next.
    ''' </summary>
    Public Sub SaveAccountsListForVulnerabilities(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, Optional ByVal blnHideIdenticalPermissions As Boolean = True)
        On Error Resume Next
        Dim lngIndex As Short
        Dim rsAccountsList As Object
        Dim cn As Object

        cn = Nothing
        rsAccountsList = Nothing

        NtfsSecurityReports.ReportHelpers.DeleteTableRows("tblAccountsList", strDBName, "[ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportID))

        cn = CreateObject("ADODB.Connection")

        If NtfsSecurityReports.ReportHelpers.OpenConnection(cn, strDBName) Then

            rsAccountsList = CreateObject("ADODB.Recordset")

            ' A forward-only cursor with optimistic locking is enough because rows are only added,
            ' and the 1=2 filter keeps the recordset empty.
            If NtfsSecurityReports.ReportHelpers.OpenRecordSet(rsAccountsList, "Select * from [tblAccountsList] where 1=2", cn, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockOptimistic) Then

                For lngIndex = 0 To objListView.Rows.Count - 1

                    If Not objListView.Rows.Item(lngIndex).Cells(0).Value = "Click here to add user or group accounts" Then

                        rsAccountsList.AddNew()

                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(VB.Trim(strTaskName)) = False Then
                            rsAccountsList("TaskName").Value = strTaskName
                        End If

                        Dim strServerName As String = String.Empty

                        strServerName = objListView.Rows.Item(lngIndex).Tag

                        ' Nothing becomes an empty string before the prefix check, so the stored
                        ' values match those of the SQL variant.
                        If IsNothing(strServerName) Then
                            strServerName = ""
                        End If

                        If Not String.IsNullOrEmpty(strServerName) Then
                            If strServerName.StartsWith("\\") Then
                                strServerName = strServerName.Remove(0, 2)
                            End If
                        End If

                        rsAccountsList("ServerName").Value = strServerName
                        rsAccountsList("Account Name").Value = objListView.Rows.Item(lngIndex).Cells(0).Value

                        rsAccountsList("ReportID").Value = strReportID

                        rsAccountsList.Update()

                    End If

                Next

                NtfsSecurityReports.ReportHelpers.CloseRecordset(rsAccountsList, True)

            End If

            NtfsSecurityReports.ReportHelpers.CloseConnection(cn)

        End If

    End Sub

#End Region

#Region "Prepare Folder Selection"

    ''' <summary>
    ''' The import runs only while mobjProcessingDialog exists. Without it, blnResult stays False
    ''' and the failure message is shown although no file was read.
    ''' </summary>
    Sub Prepare()

        Dim blnResult As Boolean

        If mobjProcessingDialog IsNot Nothing Then

            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _importFilePath & """. Please wait...")

            blnResult = ImportUNCFolderPathListFromFile(_importFilePath)

            mobjProcessingDialog.CloseDialog()

        End If

        ' Buttons are refreshed whether or not the import succeeded, because some paths may have
        ' been added before it stopped.
        UpdateButtonStates()

        If blnResult = True Then
            MsgBox("Imported successfully.", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
        End If

    End Sub

#End Region

#Region "Background Routines"

    ''' <summary>
    ''' Reads the file with the legacy FileOpen/Input functions, where each Input call returns the
    ''' next comma- or newline-delimited field and Split then breaks that field on any remaining
    ''' commas. Returns True once at least one path has been added. A run-time error is logged and
    ''' returns False, even if earlier paths were added.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean

        On Error GoTo PROC_ERR

        Dim strComputer As String = ""

        Dim intFileNumber As Int16

        Dim myLine As String = ""

        Dim blnResult As Boolean

        ' Holds the servers whose domain lookup failed. Any later path on a listed server is
        ' skipped with no further lookup or message. Servers that resolved are not recorded, so
        ' their lookup repeats for every path.
        Dim collComputerNamesListAll As New List(Of String)

        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilePathName) = False Then

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' FreeFile supplies an unused file number. The number stays 0 when no file name is
            ' given, and the cleanup relies on that to tell that no file was opened.
            intFileNumber = FreeFile()

            FileOpen(intFileNumber, strFilePathName, OpenMode.Input, OpenAccess.Default)

            While Not EOF(intFileNumber)

                Input(intFileNumber, myLine)

                Dim strArray As String() = Split(myLine, ",")

                For Each strCurrentDomainMember As String In strArray

                    strComputer = strCurrentDomainMember

                    ' Spaces are trimmed and then a single trailing backslash is removed, so "
                    ' \\FS01\Share\ " becomes "\\FS01\Share".
                    strComputer = strComputer.Trim(" "c)
                    strComputer = VB.Trim(strComputer)

                    If VB.Right(strComputer, 1) = "\" Then
                        strComputer = Mid(strComputer, 1, Len(strComputer) - 1)
                    End If

                    Dim strTempPath As String = VB.Trim(strComputer)

                    ' Entries that fail the UNC check are ignored without a message and leave the
                    ' result unchanged.
                    If NtfsSecurityReports.ReportHelpers.IsValidUNCPath(strTempPath) Then

                        If mobjProcessingDialog IsNot Nothing Then
                            mobjProcessingDialog.SetReportItemDescription(strComputer)
                        End If

                        Dim strDomainName As String = String.Empty
                        Dim strDomainNetbiosName As String = String.Empty
                        Dim strErrDescription As String = String.Empty
                        Dim arrMessages As Object = Nothing

                        Dim strServerName As String = String.Empty

                        ' When GB_FullVersion is False, the server and domain are resolved here
                        ' first, and a success jumps to AddServerDetails1, where the same lookup
                        ' runs again. The full version goes straight to that second block.
                        If NTFSSecurityManagementSuiteCommon.mGlob.GB_FullVersion = False Then

                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strComputer, strServerName) Then

                                If Not collComputerNamesListAll.Contains(strServerName) Then

                                    If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strServerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainNetbiosName, strDomainName, arrMessages) = True Then

                                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainNetbiosName) Then
                                            MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                            ' AddServerDetails sits at the end of the While body,
                                            ' so the remaining entries of the current field are
                                            ' skipped and reading continues with the next field.
                                            GoTo AddServerDetails
                                        Else
                                            GoTo AddServerDetails1
                                        End If

                                    Else

                                        strErrDescription = "An unknown error occurred."

                                        If Not IsNothing(arrMessages) Then
                                            ' When the lookup returns messages, element 1 supplies
                                            ' the text shown in place of the generic description.
                                            strErrDescription = arrMessages(1)
                                            arrMessages = Nothing
                                        End If

                                        MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strServerName) & ":" & vbNewLine & strErrDescription, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)

                                        ' Recording the server here stops the same error from
                                        ' being shown for each later path on it.
                                        collComputerNamesListAll.Add(strServerName)

                                        GoTo AddServerDetails

                                    End If

                                End If

                            End If

                        End If

AddServerDetails1:
                        If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strComputer, strServerName) Then

                            If Not collComputerNamesListAll.Contains(strServerName) Then

                                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strServerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainNetbiosName, strDomainName, arrMessages) = True Then

                                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainNetbiosName) Then
                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                        GoTo AddServerDetails
                                    Else
                                        ' A NetBIOS domain name was found, so the path goes on to
                                        ' be added. The DNS name is checked below.
                                        GoTo AddServerDetails1a
                                    End If

                                Else

                                    strErrDescription = "An unknown error occurred."

                                    If Not IsNothing(arrMessages) Then
                                        strErrDescription = arrMessages(1)
                                        arrMessages = Nothing
                                    End If

                                    MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strServerName) & ":" & vbNewLine & strErrDescription, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)

                                    collComputerNamesListAll.Add(strServerName)

                                    GoTo AddServerDetails

                                End If

                            End If

                        End If

AddServerDetails1a:
                        ' Listed servers are also skipped here, which covers the case where both
                        ' lookup blocks were bypassed.
                        If Not collComputerNamesListAll.Contains(strServerName) Then

                            ' The NetBIOS domain is passed on only when both domain names are
                            ' known; otherwise the path is added with an empty domain.
                            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainNetbiosName) = False And NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainName) = False Then

                                Dim strDomainComputerOld As String

                                strDomainComputerOld = String.Empty

                                strDomainComputerOld = ("D") & strDomainNetbiosName & "\" & strDomainName

                                ' The path must exist as a folder or file from this machine. An
                                ' unreachable path shows a message and skips the rest of the
                                ' field.
                                If Not System.IO.Directory.Exists(strComputer) And Not System.IO.File.Exists(strComputer) Then
                                    MsgBox("Unable to access """ & strComputer & """", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                    GoTo AddServerDetails
                                End If

                                AddSharedFolderToListview(FolderGridView, strComputer, SharedFolders, strDomainNetbiosName)

                            Else

                                If Not System.IO.Directory.Exists(strComputer) And Not System.IO.File.Exists(strComputer) Then
                                    MsgBox("Unable to access """ & strComputer & """", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                    GoTo AddServerDetails
                                End If

                                AddSharedFolderToListview(FolderGridView, strComputer, SharedFolders, "")

                            End If

                            ' Set for each added path, so one success is enough for a True result.
                            blnResult = True

                        End If

                    End If

                Next

AddServerDetails:
            End While

        End If

PROC_ERR_RESUME:

        ' A nonzero file number means FileOpen was reached, so the file is closed on both the
        ' normal path and the error path.
        If intFileNumber Then
            FileClose(intFileNumber)
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default

        ImportUNCFolderPathListFromFile = blnResult

        Exit Function
PROC_ERR:

        ' The error is logged, and execution resumes at the cleanup label so that the file is
        ' closed and the cursor restored before False is returned.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "ImportUNCFolderPathListFromFile")
        blnResult = False
        Resume PROC_ERR_RESUME

    End Function

#End Region

    ''' <summary>
    ''' Runs when RunButton is clicked. Opens the folder options dialog preloaded with the selected
    ''' folder row and, once it closes, copies the chosen depth settings into this form's fields.
    ''' </summary>
    Private Sub FolderLevelsClick(sender As Object, e As EventArgs) Handles RunButton.Click

        Dim frmFolderOptions As frmSVFolderOptions = Nothing
        Dim SuffixText() As String

        Try
            frmFolderOptions = New frmSVFolderOptions

            If FolderGridView.SelectedRows.Count > 0 Then

                Dim g_SharedFolderDetails As New NTFSSecurityManagementSuiteCommon.SharedFolderInfo

                g_SharedFolderDetails.SharedFolderName = FolderGridView.SelectedRows(0).Cells(0).Value
                g_SharedFolderDetails.IncludeSubFolders = FolderGridView.SelectedRows(0).Cells(1).Value

                ' Column 2 holds the depth text. The "Upto", "Only" and "After" checks are
                ' case-sensitive and tested in that order, so "Leaf nodes only" matches none of
                ' them and reaches the last branch.
                If FolderGridView.SelectedRows(0).Cells(2).Value.ToString.Contains("Upto") Then
                    g_SharedFolderDetails.SubFolderLevelUpto = True
                    ' Splitting on runs of non-digits leaves only the digit groups: "Upto 3
                    ' levels" gives "", "3", "" and the cell is rewritten to "3". With several
                    ' numbers the last one wins, and the grid cell itself is changed.
                    SuffixText = Regex.Split(FolderGridView.SelectedRows(0).Cells(2).Value.ToString, "\D+")
                    For Each Value As String In SuffixText
                        If String.IsNullOrEmpty(Value) = False Then
                            Dim number As Integer = Integer.Parse(Value)
                            FolderGridView.SelectedRows(0).Cells(2).Value = number.ToString()
                        End If
                    Next
                ElseIf FolderGridView.SelectedRows(0).Cells(2).Value.ToString.Contains("Only") Then
                    g_SharedFolderDetails.SubFolderLevelOnly = True
                    SuffixText = Regex.Split(FolderGridView.SelectedRows(0).Cells(2).Value.ToString, "\D+")
                    For Each Value As String In SuffixText
                        If String.IsNullOrEmpty(Value) = False Then
                            Dim number As Integer = Integer.Parse(Value)
                            FolderGridView.SelectedRows(0).Cells(2).Value = number.ToString()
                        End If
                    Next
                ElseIf FolderGridView.SelectedRows(0).Cells(2).Value.ToString.Contains("After") Then
                    g_SharedFolderDetails.SubFolderLevelAfter = True
                    SuffixText = Regex.Split(FolderGridView.SelectedRows(0).Cells(2).Value.ToString, "\D+")
                    For Each Value As String In SuffixText
                        If String.IsNullOrEmpty(Value) = False Then
                            Dim number As Integer = Integer.Parse(Value)
                            FolderGridView.SelectedRows(0).Cells(2).Value = number.ToString()
                        End If
                    Next
                ElseIf FolderGridView.SelectedRows(0).Cells(2).Value.ToString.Contains("Leaf nodes only") Then
                    g_SharedFolderDetails.SubFolderLevelLeafNodes = True
                End If

                ' "All" and leaf-node modes use level 0. Any other value, by now the bare number
                ' written above, is converted to the level.
                If FolderGridView.SelectedRows(0).Cells(2).Value = "All" Or FolderGridView.SelectedRows(0).Cells(2).Value.ToString.Contains("Leaf nodes only") Then
                    g_SharedFolderDetails.SubFolderLevelVulnerabilities = 0
                Else
                    g_SharedFolderDetails.SubFolderLevelVulnerabilities = FolderGridView.SelectedRows(0).Cells(2).Value
                End If

                ' The dialog receives this form's SharedFolders collection and FolderGridView
                ' along with the selected row's settings.
                g_SharedFolderDetails.SharedFoldersListCollection = SharedFolders
                g_SharedFolderDetails.SourceSharedFoldersDataGridView = FolderGridView

                frmFolderOptions.gSharedFolderInfo = g_SharedFolderDetails
                ' ShowDialog blocks until the dialog closes, so the values read below are the
                ' user's final choices.
                frmFolderOptions.ShowDialog()

                Subfolderlevel = frmFolderOptions.Subfolderlevel
                _currentDescription = frmFolderOptions.ReplaceSuffix
                IncludeUptoNlevel = frmFolderOptions.IncludeUptoNlevel
                IncludeafterNlevel = frmFolderOptions.IncludeafterNlevel
                IncludeonNlevel = frmFolderOptions.IncludeonNlevel
                IncludeLeafNodes = frmFolderOptions.IncludeLeafNodes

                ' The dialog is disposed and the default form instance cleared, so the next click
                ' builds a new dialog.
                frmFolderOptions.Dispose()
                frmFolderOptions = Nothing
                My.Forms.frmFolderOptions = Nothing

                g_SharedFolderDetails = Nothing

            Else
                MessageBox.Show("Select a folder in the list", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            ' Errors are logged under the name cmdFolderLevels_Click, and nothing is shown to the
            ' user.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-frmSVWizard", "cmdFolderLevels_Click")
        End Try

    End Sub
End Class
End Namespace
