' Saves search-wizard settings to the Manager Power Search database and carries a task's new name
' across the tables that refer to it. Every method branches on
' ADConnectionManager.BackEndDatabase. MS Access goes through ReportHelpers.OpenConnection,
' OpenRecordSet and CloseRecordset, while SQL Server goes through the Ex variants and prefixed
' table names. The save methods first delete the task's existing rows and then append new ones
' through an empty recordset, so each save replaces the old data rather than merging with it. The
' rename methods move rows whose TaskName equals _lastFolderPath to the new name, either with one
' UPDATE statement or by walking a recordset row by row.
Option Strict Off
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
    Public Partial Class frmManagerPowerSearchWizard
        Inherits System.Windows.Forms.Form

        'The field holds the old task name to be
        'used in updating the server name when the
        'search task is renamed

        Private Sub SaveSharedFoldersList(ByRef DG As DataGridView, ByRef strReportName As String, ByRef pstrTaskName As String, ByRef pColFolders As Collection, ByRef pstrDBFullPath As String, ByVal strSource As String)
            ' Writes one tblSharedFoldersList row for each grid row of pstrTaskName, after
            ' deleting that task's old rows. With On Error Resume Next a failing statement is
            ' skipped and the next one runs, so an error in one row stops neither the loop nor the
            ' closing calls at the end.
            On Error Resume Next
            'Add the servers to the TBLSharedfolders
            Dim arow As Short
            Dim blnIncludeSubFolders As Boolean
            Dim intLevelForSubFolders As Short
            Dim objInnerDict As Object = Nothing
            Dim objConn As Object = Nothing
            Dim blnSharedFolder As SharedFolderInfo
            Dim strDomainName As String = String.Empty
            Dim strServerName As String = String.Empty
            Dim pblnSuccess As Boolean = False
            Dim blnOpended As Boolean = False
            Dim strReportId As String
            Dim strSourceTableName As String = ""

            If DG Is Nothing Then Exit Sub
            ' strSource is a table-name prefix used only on SQL Server; for example, a prefix X
            ' gives the table [XtblSharedFoldersList].
            strSourceTableName = strSource
            ' An empty grid exits before the delete below, so any rows saved earlier for this task
            ' stay in the table.
            If DG.Rows.Count = 0 Then
                Exit Sub
            End If
            ' Old rows for the task are removed before inserting, which makes each save a full
            ' replacement. The Access path deletes before opening its own connection; the SQL
            ' Server path deletes through ZapSQLTable using the prefixed table name.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                Call ReportHelpers.DeleteTableRows("tblSharedFoldersList", pstrDBFullPath, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(pstrTaskName))
                blnOpended = ReportHelpers.OpenConnection(objConn, pstrDBFullPath)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Call ReportHelpers.ZapSQLTable("[" & strSourceTableName & "tblSharedFoldersList]", pstrDBFullPath, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(pstrTaskName))
                blnOpended = ReportHelpers.OpenDBConnectionEx(objConn, pstrDBFullPath)
            End If
            ' If the connection did not open, nothing is inserted, but the delete above has
            ' already run.
            If blnOpended Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objInnerDict = CreateObject("ADODB.Recordset")
                    ' The WHERE 1=2 query returns no rows but carries the table's columns. That
                    ' gives an empty updatable recordset that AddNew can append to without reading
                    ' existing data.
                    pblnSuccess = ReportHelpers.OpenRecordSet(objInnerDict, "Select * from [tblSharedFoldersList] where 1=2", objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    pblnSuccess = OpenRecordsetEx(objConn, objInnerDict, "Select * from [" & strSourceTableName & "tblSharedFoldersList] where 1=2")
                End If
                If pblnSuccess Then
                    For arow = 0 To DG.Rows.Count - 1
                        ' The grid's placeholder row for adding a new entry is never saved.
                        If DG.Rows(arow).Cells(0).Value = "Click here to add shared folder" Then
                            Continue For
                        End If
                        strServerName = DG.Rows(arow).Cells(0).Value

                        ' Takes the text between the first two characters and the next backslash.
                        ' For \\SRV01\Data, InStr(3, path, "\") returns 8, so Mid(path, 3, 5)
                        ' yields SRV01, which is stored in the ServerName column.
                        strDomainName = Mid(strServerName, 3, InStr(3, strServerName, "\") - 3)
                        ' The row's Tag is written to the DomainName column, while strReportName
                        ' goes into ReportID.
                        strReportId = DG.Rows(arow).Tag

                        ' Settings held in pColFolders, keyed by the lower-cased folder path, take
                        ' precedence over the grid cells.
                        blnSharedFolder = pColFolders(LCase(strServerName))
                        If Not blnSharedFolder Is Nothing Then
                            blnIncludeSubFolders = blnSharedFolder.IncludeSubFolders
                            intLevelForSubFolders = blnSharedFolder.SubFolderLevel
                        Else
                            ' When the collection has no entry, the grid is used instead: column 1
                            ' holds the include flag and column 2 the level, and "All" or "Not
                            ' Applicable" is stored as 0. With two or fewer columns neither
                            ' variable is set here, so the previous row's values are written
                            ' (False and 0 on the first row).
                            If DG.Columns.Count > 2 Then
                                blnIncludeSubFolders = DG.Rows(arow).Cells(1).Value
                            End If
                            If DG.Columns.Count > 2 Then
                                If DG.Rows(arow).Cells(2).Value = "All" Or DG.Rows(arow).Cells(2).Value = "Not Applicable" Then
                                    intLevelForSubFolders = 0
                                Else
                                    intLevelForSubFolders = DG.Rows(arow).Cells(2).Value
                                End If
                            End If
                        End If
                        ' Each row is appended and committed with Update before the next grid row
                        ' is read.
                        objInnerDict.AddNew()
                        objInnerDict("TaskName").Value = pstrTaskName
                        objInnerDict("ReportID").Value = strReportName
                        objInnerDict("ServerName").Value = strDomainName
                        objInnerDict("Folder Path").Value = strServerName
                        objInnerDict("Folder Level").Value = intLevelForSubFolders
                        objInnerDict("Include subFolders").Value = blnIncludeSubFolders
                        objInnerDict("DomainName").Value = strReportId
                        objInnerDict.Update()
                    Next
                    ' The recordset is closed before the connection it was opened on, each with
                    ' the helper matching the backend.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseRecordset(objInnerDict, True)
                    Else
                        Call ReportHelpers.CloseRecordsetEx(objInnerDict)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseConnection(objConn)
                Else
                    Call ReportHelpers.CloseDBConnectionEx(objConn)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Replaces the single report-level options row for strTaskName with three flags stored as
        ''' Y or N. Nothing happens when the database path or report ID is empty. The ByRef flags
        ''' are only read here, and the SQL Server table name is fixed with the ManagerPowerSearch
        ''' prefix.
        ''' </summary>
        Public Sub SaveFolderPermBuiltinReportLevelOptionsForSearch(ByVal strTaskName As String, ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef blnIncludeFiles As Boolean, ByRef blnExactPermissions As Boolean)
            ' Any error jumps to L1, which logs it and resumes at L0 so the cleanup still runs.
            On Error GoTo L1
            Dim objConn As Object = Nothing
            Dim objReader As Object = Nothing
            Dim blnSuccess As Boolean = False
            Dim blnOpended As Boolean = False
            Dim strShowExactPermissions As String
            Dim strIncludeFiles As String
            Dim strHideidentical As String
            If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDBFullPath) And Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strReportID) Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The delete runs before the connection opens, so the task's old row is gone
                    ' even if the insert later fails.
                    Call ReportHelpers.DeleteTableRows("[tblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                    objConn = CreateObject("ADODB.Connection")
                    blnOpended = ReportHelpers.OpenConnection(objConn, strDBFullPath)
                Else
                    Call ReportHelpers.ZapSQLTable("[ManagerPowerSearchtblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                    blnOpended = ReportHelpers.OpenDBConnectionEx(objConn, strDBFullPath)
                End If

                If blnOpended Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        objReader = CreateObject("ADODB.Recordset")
                        blnSuccess = ReportHelpers.OpenRecordSet(objReader, "SELECT * FROM [tblFolderPermReportLevelOptions] WHERE 1=2", objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                    Else
                        blnSuccess = OpenRecordsetEx(objConn, objReader, "SELECT * FROM [ManagerPowerSearchtblFolderPermReportLevelOptions] WHERE 1=2")
                    End If
                    If blnSuccess Then
                        ' Each flag becomes Y or N text. For example, True, False, True is stored
                        ' as Y, N, Y in Hide Identical Permissions, Include Files and Show Exact
                        ' Permissions.
                        strHideidentical = IIf(blnHideIdenticalPermissions, "Y", "N")
                        strIncludeFiles = IIf(blnIncludeFiles, "Y", "N")
                        strShowExactPermissions = IIf(blnExactPermissions, "Y", "N")

                        objReader.AddNew()
                        objReader("TaskName").Value = strTaskName
                        objReader("ReportID").Value = strReportID
                        objReader("Hide Identical Permissions").Value = strHideidentical
                        objReader("Include Files").Value = strIncludeFiles
                        objReader("Show Exact Permissions").Value = strShowExactPermissions

                        objReader.Update()
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            Call ReportHelpers.CloseRecordset(objReader, True)
                        Else
                            Call ReportHelpers.CloseRecordsetEx(objReader)
                        End If
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseConnection(objConn)

                    Else
                        Call ReportHelpers.CloseDBConnectionEx(objConn)
                    End If
                End If
            End If
' L0 is reached both after normal completion and after an error. On the normal path the objects
' were already closed above but are still not Nothing, so the close helpers are called a second
' time on them.
L0:
            If Not objReader Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseRecordset(objReader, True)
                Else
                    Call ReportHelpers.CloseRecordsetEx(objReader)
                End If
            End If
            If Not objConn Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseConnection(objConn)
                Else
                    Call ReportHelpers.CloseDBConnectionEx(objConn)
                End If
            End If
            Exit Sub
L1:
            ' The log entry names the module and this method; Resume L0 then clears the error
            ' state before cleanup.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SaveFolderPermBuiltinReportLevelOptionsForSearch")
            Resume L0
        End Sub

        ''' <summary>
        ''' Renames the task in tblHostsListForObjectEnum with one UPDATE statement. The WHERE
        ''' clause matches _lastFolderPath rather than the strOldTaskName parameter. For example,
        ''' with _lastFolderPath "Old" and strNewTaskName "New", every row named Old becomes New.
        ''' </summary>
        Private Sub ExecuteHostsListRename(ByVal strOldTaskName As String, ByVal strNewTaskName As String)
            Dim objConn As Object = Nothing
            Dim objReader As Object = Nothing
            Dim blnSuccess As Boolean = False
            Dim blnOpended As Boolean = False
            Dim strSourceTableName As String = String.Empty
            Dim strSQLString As String = String.Empty
            Try
                ' Access uses the database from DbName and the plain table name. SQL Server uses
                ' SingleSQLDbName and puts the GetTableResName prefix in front of the table name;
                ' both look up the same "Manager Power Search" key.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objConn = CreateObject("ADODB.Connection")
                    blnOpended = ReportHelpers.OpenConnection(objConn, Gobj_Manager_DataHandler.DbName("Manager Power Search"))
                    strSQLString = "Update [tblHostsListForObjectEnum] Set [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strNewTaskName) & "where [TaskName]=" _
                                         & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_lastFolderPath)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnOpended = ReportHelpers.OpenDBConnectionEx(objConn, Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
                    strSourceTableName = Gobj_Manager_DataHandler.GetTableResName("Manager Power Search")
                    strSQLString = "Update [" & strSourceTableName & "tblHostsListForObjectEnum] Set [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strNewTaskName) & "where [TaskName]=" _
                                         & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_lastFolderPath)
                End If

                ' If neither backend matched or the open failed, blnOpended stays False and no
                ' statement runs.
                If blnOpended Then
                    objConn.Execute(strSQLString)
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseConnection(objConn)
                    Else
                        Call ReportHelpers.CloseDBConnectionEx(objConn)
                    End If
                End If
            Catch ex As Exception
                ' On failure the error is logged, and the connection is passed to
                ' CloseDbObjectsQuietly together with blnOpended.
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "UpdateServersForSearchReports")
                CloseDbObjectsQuietly(objConn, Nothing, False, blnOpended)
            End Try
        End Sub

        ''' <summary>
        ''' Performs the same rename as ExecuteHostsListRename but row by row: it opens a recordset
        ''' of the rows whose TaskName equals _lastFolderPath and rewrites each one.
        ''' </summary>
        Private Sub RenameHostsListRecords(ByVal strOldTaskName As String, ByVal strNewTaskName As String)
            Dim objConn As Object = Nothing
            Dim objReader As Object = Nothing
            Dim blnSuccess As Boolean = False
            Dim blnOpended As Boolean = False
            Dim strSQLString As String
            Try
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objConn = CreateObject("ADODB.Connection")
                    blnOpended = ReportHelpers.OpenConnection(objConn, Gobj_Manager_DataHandler.DbName("Manager Power Search"))
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnOpended = ReportHelpers.OpenDBConnectionEx(objConn, Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
                End If

                If blnOpended Then

                    strSQLString = "Update [tblHostsListForObjectEnum] Set [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strNewTaskName) & "where [TaskName]=" _
                                         & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_lastFolderPath)

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        objReader = CreateObject("ADODB.Recordset")
                        ' A forward-only cursor with optimistic locking lets each fetched row be
                        ' edited in place and saved with Update as the cursor moves forward.
                        blnSuccess = ReportHelpers.OpenRecordSet(objReader, "Select [TaskName] from tblHostsListForObjectEnum where [Taskname]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_lastFolderPath), objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        blnSuccess = OpenRecordsetEx(objConn, objReader, "Select [TaskName] from tblHostsListForObjectEnum where [Taskname]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_lastFolderPath))
                    End If

                    If blnSuccess Then
                        ' Each matching row gets the new name and is saved before MoveNext; three
                        ' rows named Old, for example, produce three updates. If no row matches,
                        ' EOF is already true and nothing changes.
                        While Not objReader.EOF
                            objReader("TaskName") = strNewTaskName
                            objReader.Update()
                            objReader.MoveNext()
                        End While
                        ' The recordset is released before the connection below.
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            Call ReportHelpers.CloseRecordset(objReader, True)
                        Else
                            Call ReportHelpers.CloseRecordsetEx(objReader)
                        End If

                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseConnection(objConn)
                    Else
                        Call ReportHelpers.CloseDBConnectionEx(objConn)
                    End If
                End If
            Catch ex As Exception
                ' The error is logged under the name UpdateServersForSearchReports.
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "UpdateServersForSearchReports")
            End Try
        End Sub

        ''' <summary>
        ''' Renames the task in tblReportHostInputSettings with one UPDATE, using the same backend
        ''' split and _lastFolderPath match as ExecuteHostsListRename.
        ''' </summary>
        Private Sub ExecuteHostInputSettingsRename(ByVal strOldTaskName As String, ByVal strNewTaskName As String)
            Dim objConn As Object = Nothing
            Dim objReader As Object = Nothing
            Dim blnSuccess As Boolean = False
            Dim blnOpended As Boolean = False
            Dim strSourceTableName As String = String.Empty
            Dim strSQLString As String = String.Empty
            Try
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objConn = CreateObject("ADODB.Connection")
                    blnOpended = ReportHelpers.OpenConnection(objConn, Gobj_Manager_DataHandler.DbName("Manager Power Search"))
                    strSQLString = "Update [tblReportHostInputSettings] Set [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strNewTaskName) & "where [TaskName]=" _
                                         & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_lastFolderPath)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnOpended = ReportHelpers.OpenDBConnectionEx(objConn, Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
                    ' On SQL Server the prefix from GetTableResName goes inside the brackets,
                    ' directly in front of the table name.
                    strSourceTableName = Gobj_Manager_DataHandler.GetTableResName("Manager Power Search")
                    strSQLString = "Update [" & strSourceTableName & "tblReportHostInputSettings] Set [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strNewTaskName) & "where [TaskName]=" _
                                         & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_lastFolderPath)
                End If

                If blnOpended Then
                    ' Execute runs the UPDATE directly, so all matching rows change in one
                    ' statement without a recordset.
                    objConn.Execute(strSQLString)
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseConnection(objConn)
                    Else
                        Call ReportHelpers.CloseDBConnectionEx(objConn)
                    End If
                End If
            Catch ex As Exception
                ' The error is logged under the name UpdateHostSettingsForSearchReports, and the
                ' connection is passed to CloseDbObjectsQuietly.
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "UpdateHostSettingsForSearchReports")
                CloseDbObjectsQuietly(objConn, Nothing, False, blnOpended)
            End Try
        End Sub

        ''' <summary>
        ''' Walks the rows of tblReportHostInputSettings whose TaskName equals _lastFolderPath and
        ''' sets each one to strNewTaskName. It is the recordset-based counterpart of
        ''' ExecuteHostInputSettingsRename.
        ''' </summary>
        Private Sub RenameHostInputSettingsRecords(ByVal strOldTaskName As String, ByVal strNewTaskName As String)
            Dim objConn As Object = Nothing
            Dim objReader As Object = Nothing
            Dim blnSuccess As Boolean = False
            Dim blnOpended As Boolean = False
            Try
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objConn = CreateObject("ADODB.Connection")
                    blnOpended = ReportHelpers.OpenConnection(objConn, Gobj_Manager_DataHandler.DbName("Manager Power Search"))
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnOpended = ReportHelpers.OpenDBConnectionEx(objConn, Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
                End If

                If blnOpended Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        objReader = CreateObject("ADODB.Recordset")
                        blnSuccess = ReportHelpers.OpenRecordSet(objReader, "Select [TaskName] from tblReportHostInputSettings where [Taskname]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_lastFolderPath), objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        blnSuccess = OpenRecordsetEx(objConn, objReader, "Select [TaskName] from tblReportHostInputSettings where [Taskname]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_lastFolderPath))
                    End If

                    If blnSuccess Then
                        ' Each row is set, saved with Update and then advanced with MoveNext; an
                        ' empty result leaves the table untouched.
                        While Not objReader.EOF
                            objReader("TaskName") = strNewTaskName
                            objReader.Update()
                            objReader.MoveNext()
                        End While
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            Call ReportHelpers.CloseRecordset(objReader, True)
                        Else
                            Call ReportHelpers.CloseRecordsetEx(objReader)
                        End If
                    End If
                    ' The connection is closed only inside the branch where it opened; the Catch
                    ' below only logs the error.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseConnection(objConn)
                    Else
                        Call ReportHelpers.CloseDBConnectionEx(objConn)
                    End If
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "UpdateHostSettingsForSearchReports")
            End Try
        End Sub
    End Class
End Namespace
