' Saves wizard selections to the back-end database and imports UNC folder paths from a text file.
' Each save routine follows one pattern: clear the rows already stored for the task, open an empty
' recordset on the target table, add one row per item, then close the recordset and the
' connection. Access or SQL Server helpers are chosen from ADConnectionManager.BackEndDatabase.
' Prepare runs ImportUNCFolderPathListFromFile, which resolves each path's computer domain, checks
' that the path exists and hands it to AddSharedFolderToGridAndCollection. Prepare then refreshes
' the button states and reports the outcome, using the _evaluationLimitShown flag that the import
' resets.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Writes one row per list view item into [PowerSearchtblAccountsList], using the SQL Server
    ''' helpers only, after removing the rows already stored for the same task name. Each row takes
    ''' the item text as the account name and the second subitem's Tag as the server name. Errors do
    ''' not stop the method: On Error Resume Next lets each failing step fall through to the next
    ''' line.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSQLSearch(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        Dim intCtr As Short
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing

        On Error Resume Next

        ' Clearing first makes repeated saves for one task replace its rows rather than add
        ' duplicates.
        Call ReportHelpers.ZapSQLTable("[PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

        If ReportHelpers.OpenDBConnectionEx(objConnection, strDBName) Then
            ' The 1=2 filter can never match, so the recordset opens with the table's columns but
            ' no rows, ready for AddNew.
            If mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [PowerSearchtblAccountsList] where 1=2") Then
                Dim strAccount As String

                ' An empty list gives an upper bound of -1, so the loop body never runs and the
                ' table is only cleared.
                For intCtr = 0 To System.Convert.ToInt16(objListView.Items.Count - 1)
                    Call objRecordSet.AddNew()

                    ' A blank or whitespace-only task name leaves the TaskName column unset on the
                    ' new row.
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) Then
                        objRecordSet("TaskName").Value = strTaskName
                    End If

                    strAccount = String.Empty

                    strAccount = CStr(objListView.Items.Item(CInt(intCtr)).SubItems(1).Tag)

                    ' Strips a leading double backslash so that only the name is stored, e.g.
                    ' "\\SRV01" becomes "SRV01"; a null or empty Tag is stored as it is.
                    If Not String.IsNullOrEmpty(strAccount) Then
                        If strAccount.StartsWith("\\") Then
                            strAccount = strAccount.Remove(0, 2)
                        End If
                    End If

                    objRecordSet("ServerName").Value = strAccount
                    objRecordSet("Account Name").Value = objListView.Items.Item(CInt(intCtr)).Text
                    objRecordSet("ReportID").Value = strReportID

                    Call objRecordSet.Update()

                Next intCtr

                Call ReportHelpers.CloseRecordsetEx(objRecordSet)

            End If

            Call ReportHelpers.CloseDBConnectionEx(objConnection)


        End If

        objRecordSet = Nothing

    End Sub
    ''' <summary>
    ''' Does the same save as the method above but for either back end, and every row gets the
    ''' single strHostName as its server name instead of a per-item Tag. Access uses
    ''' [tblAccountsList] through DeleteTableRows and an ADODB connection created here; SQL Server
    ''' uses [PowerSearchtblAccountsList] through the Ex helpers. The backend flag is read again at
    ''' each open and close so the matching helper pair is used.
    ''' </summary>
    Public Sub SaveAccountsListForSearch(ByRef objListView As System.Windows.Forms.ListView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strHostName As String, ByVal strDBName As String)
        Dim bOpenConnection As Boolean
        Dim intCtr As Short
        Dim objConnection As Object = Nothing : Dim objRecordSet As Object = Nothing
        Dim bOpenRecordSet As Boolean
        Dim bCloseRecordset As Boolean


        bOpenConnection = False : bOpenRecordSet = False : bCloseRecordset = False

        ' This backend check picks both the table and the helper set, and each later check must
        ' choose the same branch so that rows go to the table whose old rows were deleted.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call ReportHelpers.DeleteTableRows("tblAccountsList", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

            objConnection = CreateObject("ADODB.Connection")

            bOpenConnection = ReportHelpers.OpenConnection(objConnection, strDBName)
        Else
            Call ReportHelpers.ZapSQLTable("[PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

            bOpenConnection = ReportHelpers.OpenDBConnectionEx(objConnection, strDBName)
        End If

        ' When the connection fails nothing is written, but the task's old rows have already been
        ' removed above.
        If (bOpenConnection = True) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objRecordSet = CreateObject("ADODB.Recordset")

                ' A forward-only cursor with optimistic locking is enough here because rows are
                ' only appended, never read back.
                bOpenRecordSet = ReportHelpers.OpenRecordSet(objRecordSet, "Select * from [tblAccountsList] where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            Else
                bOpenRecordSet = mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [PowerSearchtblAccountsList] where 1=2")
            End If

            If (bOpenRecordSet = True) Then
                For intCtr = 0 To System.Convert.ToInt16(objListView.Items.Count - 1)
                    Call objRecordSet.AddNew()

                    If Not (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName))) Then
                        objRecordSet("TaskName").Value = strTaskName
                    End If

                    objRecordSet("ServerName").Value = strHostName
                    objRecordSet("Account Name").Value = objListView.Items.Item(CInt(intCtr)).Text

                    objRecordSet("ReportID").Value = strReportID

                    Call objRecordSet.Update()
                Next intCtr

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    bCloseRecordset = True : Call ReportHelpers.CloseRecordset(objRecordSet, bCloseRecordset)
                Else
                    Call ReportHelpers.CloseRecordsetEx(objRecordSet)
                End If
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseConnection(objConnection)
            Else
                Call ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If

        ' This cleanup runs whether or not the connection opened, so the objects are released on
        ' every path out of the method.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            bCloseRecordset = True : Call ReportHelpers.CloseRecordset(objRecordSet, bCloseRecordset)
        Else
            Call ReportHelpers.CloseRecordsetEx(objRecordSet)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call ReportHelpers.CloseConnection(objConnection)
        Else
            Call ReportHelpers.CloseDBConnectionEx(objConnection)
        End If
    End Sub
    ''' <summary>
    ''' Stores a single profile entry for a task: it deletes the task's existing rows for the given
    ''' enum object type, then inserts one row with an empty Host Name, HostOption 2 and the profile
    ''' name. Access and SQL Server use differently prefixed tables with the same columns. Any
    ''' exception is logged, and the handler closes the recordset and the connection.
    ''' </summary>
    Private Sub AddAccountProfileToDBUserEnumeration(ByVal strReportName As String, ByRef strEnumObjectType As String, ByVal strProfileName As String)
        Dim objConnection As Object = Nothing
        Dim bOpenConnection As Boolean
        Dim objRecordSet As Object = Nothing
        Dim bOpenRecordset As Boolean
        Dim strSQL As String = String.Empty
        Dim strTaskName As String = String.Empty : Dim strEnumHostType As String = String.Empty
        bOpenConnection = False

        bOpenRecordset = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                bOpenConnection = ReportHelpers.OpenConnection(objConnection, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            Else
                bOpenConnection = ReportHelpers.OpenDBConnectionEx(objConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If

            If bOpenConnection = True Then
                strTaskName = strReportName

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The delete is scoped to task name and enum object type together, so rows for
                    ' other object types of the same task are kept.
                    objConnection.Execute("Delete from [tblReplaceHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)

                    objRecordSet = CreateObject("ADODB.Recordset")
                    bOpenRecordset = ReportHelpers.OpenRecordSet(objRecordSet, "Select * from tblReplaceHostsListForObjectEnum where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    objConnection.Execute("Delete from [PermissionManagertblReplaceHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEnumObjectType), , mGlob.adExecuteNoRecords)
                    bOpenRecordset = mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [PermissionManagertblReplaceHostsListForObjectEnum] where 1=2")
                End If

                If bOpenRecordset = True Then
                    Call objRecordSet.AddNew()

                    ' Only one row is written, with an empty Host Name; the profile name and the
                    ' HostOption value 2 are stored alongside it.
                    objRecordSet("Host Name") = String.Empty
                    objRecordSet("TaskName") = strTaskName
                    objRecordSet("Enum Object Type") = strEnumObjectType
                    objRecordSet("HostOption") = 2
                    objRecordSet("ProfileName") = strProfileName

                    Call objRecordSet.Update()

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseRecordset(objRecordSet, True)
                    Else
                        Call ReportHelpers.CloseRecordsetEx(objRecordSet)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseConnection(objConnection)
                Else
                    Call ReportHelpers.CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            ' In a Catch block the VB Err object is filled from the caught exception, so
            ' Err.Number and Err.Description describe it in the log.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "AddAccountProfileToDBUserEnumeration")
            ' These close calls can run on objects that were never created or opened, depending on
            ' where the exception was raised.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseRecordset(objRecordSet, True)
                Call ReportHelpers.CloseConnection(objConnection)
            Else
                Call ReportHelpers.CloseRecordsetEx(objRecordSet)
                Call ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the host list stored for a task and enum host type: the matching rows are deleted,
    ''' then one row is added for each entry in colHosts, each carrying the same report name, enum
    ''' type, host option and profile name. This method has an explicit SQLServer branch, so any
    ''' other backend value opens nothing and the method returns without writing.
    ''' </summary>
    Private Sub AddHostsForPermissionsReportsInDBInteractiveScanProfile(ByRef strEnumHostType As String, ByRef colHosts As System.Collections.Generic.List(Of String), ByVal strReportName As String, ByVal intHostOption As Integer, ByVal strProfileName As String)
        Dim bOpenConnection As Boolean
        Dim objConnection As Object = Nothing : Dim objRecordSet As Object = Nothing
        Dim bOpenRecordset As Boolean
        Dim strTaskName As String
        bOpenConnection = False : bOpenRecordset = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                bOpenConnection = ReportHelpers.OpenConnection(objConnection, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                bOpenConnection = ReportHelpers.OpenDBConnectionEx(objConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If

            If bOpenConnection = True Then
                strTaskName = strReportName

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objConnection.Execute("Delete from [tblReplaceHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEnumHostType), , mGlob.adExecuteNoRecords)

                    objRecordSet = CreateObject("ADODB.Recordset")
                    bOpenRecordset = ReportHelpers.OpenRecordSet(objRecordSet, "Select * from tblReplaceHostsListForObjectEnum where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    objConnection.Execute("Delete from [PermissionManagertblReplaceHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEnumHostType), , mGlob.adExecuteNoRecords)
                    bOpenRecordset = mGlob.OpenRecordsetEx(objConnection, objRecordSet, "Select * from [PermissionManagertblReplaceHostsListForObjectEnum] where 1=2")
                End If

                ' An empty colHosts leaves the task with no rows for this enum type, because the
                ' delete has already run.
                If (bOpenRecordset = True) Then
                    ' Each host string is stored unchanged in Host Name; TaskName and Report Name
                    ' both receive strReportName, since strTaskName was copied from it. For
                    ' example, two hosts give two rows that differ only in Host Name.
                    For Each str As String In colHosts
                        Dim strHost As String = Nothing, strValue As String = str
                        strHost = Mid(strValue, InStr(strValue, "\") + 1)

                        Call objRecordSet.AddNew()

                        objRecordSet("TaskName") = strReportName
                        objRecordSet("Host Name") = strValue
                        objRecordSet("Report Name") = strTaskName
                        objRecordSet("Enum Object Type") = strEnumHostType
                        objRecordSet("HostOption") = intHostOption
                        objRecordSet("ProfileName") = strProfileName

                        Call objRecordSet.Update()
                    Next


                    If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        Call ReportHelpers.CloseRecordset(objRecordSet, True)
                    Else
                        Call ReportHelpers.CloseRecordsetEx(objRecordSet)
                    End If
                End If

                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    Call ReportHelpers.CloseConnection(objConnection)
                Else
                    Call ReportHelpers.CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "AddHostsForPermissionsReportsInDBInteractiveScanProfile")
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                Call ReportHelpers.CloseRecordset(objRecordSet, True)
                Call ReportHelpers.CloseConnection(objConnection)
            Else
                Call ReportHelpers.CloseRecordsetEx(objRecordSet)
                Call ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Reads a text file of UNC paths and adds each reachable one to PermissionsGrid and
    ''' _pathCollection. Returns True when at least one entry was added. Returns False for an empty
    ''' file name, for a file with no usable entries or after any runtime error, which is logged
    ''' before the file is closed. Every return passes through CloseFile, which also restores the
    ''' default cursor.
    ''' </summary>
    Public Function ImportUNCFolderPathListFromFile(ByVal strFilePathName As String) As Boolean
        Dim bItemAdded, bRootValidationSucceeded As Boolean
        Dim intFileNumber As Short
        On Error GoTo CatchException
        Dim col As New System.Collections.Generic.List(Of String)
        Dim strPath As String = "", strTemp As String = ""
        Dim strActualDomainName, strHostDomainName As String
        Dim varServer As Object
        Dim strComputer As String = String.Empty
        Dim strErrDescription As String
        If Not (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilePathName)) Then
            Cursor.Current = Cursors.WaitCursor
            ' FreeFile gives a nonzero handle, so the check at CloseFile can tell whether a file
            ' was opened.
            intFileNumber = FreeFile()
            FileOpen(intFileNumber, strFilePathName, OpenMode.Input)
            _evaluationLimitShown = False
            Do Until EOF(intFileNumber)
                ' Input reads one value per call; each value is split on commas again so that a
                ' value holding several paths yields each of them.
                Input(intFileNumber, strTemp)
                For Each strUNCPath As String In Split(strTemp, ",")
                    strPath = strUNCPath.Trim(" "c)
                    strPath = Trim(strPath)
                    ' A trailing backslash is dropped, e.g. "\\SRV01\Share\" becomes
                    ' "\\SRV01\Share".
                    If Microsoft.VisualBasic.Right(strPath, 1) = "\" Then
                        strPath = Mid(strPath, 1, Len(strPath) - 1)
                    End If


                    ' Entries that fail IsValidUNCPath are skipped without any message and do not
                    ' affect the result.
                    If ReportHelpers.IsValidUNCPath(Trim(strPath)) Then
                        If Not mobjProcessingDialog Is Nothing Then
                            mobjProcessingDialog.SetReportItemDescription(strPath)
                        End If

                        ' Per-entry state is reset so that a domain, error text or computer name
                        ' from the previous entry cannot carry over into this one.
                        varServer = Nothing : strComputer = String.Empty : strActualDomainName = String.Empty : strHostDomainName = String.Empty : strErrDescription = String.Empty

                        ' When GB_FullVersion is False the domain lookup is also run here first,
                        ' with the same outcomes as the lookup below.
                        If mGlob.GB_FullVersion = False Then

                            If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strPath, strComputer)) Then
                                ' col holds the computers whose domain lookup has already failed;
                                ' later entries on those computers skip the lookup and are not
                                ' added at the check further down.
                                If Not col.Contains(strComputer) Then
                                    If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputer, Nothing, Nothing, True, Me.Handle.ToInt32(), strActualDomainName, strHostDomainName, varServer) Then
                                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strActualDomainName) Then
                                            MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                            ' Exit For abandons only the remaining entries on the
                                            ' current line of the file; reading continues with the
                                            ' next line.
                                            Exit For
                                        End If
                                    Else
                                        strErrDescription = "An unknown error occurred."

                                        If Not IsNothing(varServer) Then
                                            ' On failure the second element of varServer carries
                                            ' the error text shown to the user; when varServer is
                                            ' Nothing a generic message is used.
                                            strErrDescription = varServer(1) : varServer = Nothing
                                        End If

                                        MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strComputer) & ":" & vbNewLine & strErrDescription, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                        ' Recording the computer means the user sees this failure
                                        ' once per computer rather than once per path.
                                        col.Add(strComputer)
                                        Exit For
                                    End If
                                End If
                            End If
                        End If

                        If (NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strPath, strComputer)) Then
                            If Not col.Contains(strComputer) Then
                                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputer, Nothing, Nothing, True, Me.Handle.ToInt32(), strActualDomainName, strHostDomainName, varServer) Then
                                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strActualDomainName) Then
                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                        Exit For
                                    End If
                                Else
                                    strErrDescription = "An unknown error occurred."

                                    If Not IsNothing(varServer) Then
                                        strErrDescription = varServer(1) : varServer = Nothing
                                    End If

                                    MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strComputer) & ":" & vbNewLine & strErrDescription, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    col.Add(strComputer)
                                    Exit For
                                End If
                            End If
                        End If

                        If Not col.Contains(strComputer) Then
                            ' When both domain names are known they are passed on as "D" + actual
                            ' domain + "\" + host domain, e.g. CORP and CORP give "DCORP\CORP";
                            ' otherwise an empty string is passed.
                            If ((Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strActualDomainName)) And (Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strHostDomainName))) Then
                                strTemp = String.Empty
                                strTemp = "D" & strActualDomainName & "\" & strHostDomainName

                                ' The path must exist as a folder or a file from this machine;
                                ' otherwise the user is told and the rest of the line is skipped.
                                If (Not (Directory.Exists(strPath))) And (Not (File.Exists(strPath))) Then
                                    MsgBox("Unable to access """ & strPath & """", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    Exit For
                                Else
                                    ' If the call sets bRootValidationSucceeded to True, the whole
                                    ' import ends at once: control jumps to CloseFile, past all
                                    ' remaining entries and lines, without marking this entry as
                                    ' added.
                                    Call Me.AddSharedFolderToGridAndCollection(PermissionsGrid, strPath, _pathCollection, strTemp, bRootValidationSucceeded)
                                    If bRootValidationSucceeded = True Then
                                        GoTo CloseFile
                                    End If
                                End If
                            Else
                                If (Not (Directory.Exists(strPath))) And (Not (File.Exists(strPath))) Then
                                    MsgBox("Unable to access """ & strPath & """", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    Exit For
                                Else
                                    Call Me.AddSharedFolderToGridAndCollection(PermissionsGrid, strPath, _pathCollection, "", bRootValidationSucceeded)
                                    If bRootValidationSucceeded = True Then
                                        GoTo CloseFile
                                    End If
                                End If
                            End If

                            ' This line is reached only after an entry was handed to the grid
                            ' without ending the import, and it is what makes the function return
                            ' True.
                            bItemAdded = True
                        End If

                    End If

                Next strUNCPath
            Loop
        End If

CloseFile:
        ' A Short compared with Nothing compares with zero, so the file is closed only when
        ' FreeFile assigned a handle.
        If intFileNumber <> Nothing Then
            FileClose(intFileNumber)
        End If

        Cursor.Current = Cursors.Default
        ImportUNCFolderPathListFromFile = bItemAdded
        Exit Function
' Any runtime error lands here: it is logged, the result is forced to False, and Resume CloseFile
' closes the file and restores the cursor before returning.
CatchException:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "ImportUNCFolderPathListFromFile")
        bItemAdded = False

        Resume CloseFile
    End Function
    ''' <summary>
    ''' Imports _importFilePath while the processing dialog is shown, then updates the wizard
    ''' buttons and tells the user the outcome. Without a processing dialog no import runs,
    ''' bItemAdded stays False and the failure message is shown.
    ''' </summary>
    Public Sub Prepare()
        Dim bItemAdded As Boolean
        If Not mobjProcessingDialog Is Nothing Then
            mobjProcessingDialog.ShowCancelButton(False)
            mobjProcessingDialog.SetReportDescription("Processing """ & _importFilePath & """. Please wait...")

            bItemAdded = ImportUNCFolderPathListFromFile(_importFilePath)
            mobjProcessingDialog.CloseDialog()
        End If

        Call Me.UpdateButtonStates()

        If bItemAdded = True Then
            ' The success message appears only if _evaluationLimitShown stayed False; the import
            ' resets it to False before it starts reading.
            If _evaluationLimitShown = False Then
                MsgBox("Imported successfully.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
            End If
        Else
            MsgBox("Unable to import list of UNC paths to folders. The file is either invalid or does not contain valid entries.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
        End If
    End Sub
End Class
End Namespace
