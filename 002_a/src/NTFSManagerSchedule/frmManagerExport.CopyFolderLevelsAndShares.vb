' Copies per-task settings rows into the Permission Manager export database: folder-level revoke
' options in one method and the shared-folder list in the other. BackEndDatabase chooses the
' backend, either Access files through OpenConnection/OpenRecordSet or SQL Server tables through
' the Ex helpers. Each method opens a source and a destination connection, then a read-only source
' recordset filtered by strTaskName and an empty destination recordset used only for appending,
' and copies fields row by row. On SQL Server the revoke copy also reads objADORecordsetExport, so
' that recordset must be open and on a row before the call.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSManagerSchedule
Partial Friend Class frmManagerExport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Late-bound ADO recordset; its current row's "Report Name" value becomes the ReportID filter
    ''' in the SQL Server branch of Add_RevokeFolderLevels.
    ''' </summary>
    Private objADORecordsetExport As Object

    ''' <summary>
    ''' Copies the folder-level revoke options of task strTaskName from the settings source into the
    ''' Permission Manager database, one new row per source row.
    ''' </summary>
    Private Sub Add_RevokeFolderLevels()

        ' Errors do not reach the caller. A failed open, a missing column or a rejected Update
        ' moves on to the next statement, so the cleanup blocks at the end still run.
        On Error Resume Next
        Dim objmun As Object = Nothing
        Dim objSecond As Object = Nothing
        Dim rsDestination As Object
        Dim rsSource As Object = Nothing
        rsDestination = Nothing
        Dim isConnectionOpenedSource As Boolean = False
        Dim isRecordSetOpenedSource As Boolean = False
        Dim isConnectionOpenedNTFSAudit As Boolean = False
        Dim isRecordSetOpenedDestination As Boolean = False
        ' The Access source is the NTFSManagerInfo.src file under CurrentPath and the destination
        ' is the file from objExport.DbName. The source is client-side, forward-only and
        ' read-only. The destination is server-side and optimistic so AddNew/Update can write.
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            isConnectionOpenedSource = OpenConnection(objmun, mGlob.CurrentPath("NTFSManagerInfo.src", True))
            isConnectionOpenedNTFSAudit = OpenConnection(objSecond, objExport.DbName("Permission Manager"))
            isRecordSetOpenedSource = OpenRecordSet(rsSource, "SELECT * FROM [tblRevokeManagerFolderLevels] WHERE TaskName = " & Quotes(Me.strTaskName), objmun, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
            ' WHERE 1=2 matches no rows, so the recordset carries the table's columns for AddNew
            ' without loading any existing destination rows.
            isRecordSetOpenedDestination = OpenRecordSet(rsDestination, "SELECT * FROM [tblRevokeManagerFolderLevels] WHERE 1=2", objSecond, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseServer)
        Else
            isConnectionOpenedSource = OpenDBConnectionEx(objmun, ADConnectionManager.GetSQLDBName)
            isConnectionOpenedNTFSAudit = OpenDBConnectionEx(objSecond, objExport.SingleSQLDbName("Permission Manager"))
            ' On SQL Server the source is also filtered by ReportID taken from objADORecordsetExport("Report Name"),
            ' so only rows for that report are copied.
            isRecordSetOpenedSource = OpenRecordsetEx(objmun, rsSource, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & "InfotblRevokeManagerFolderLevels] WHERE TaskName = " & Quotes(Me.strTaskName) & " AND ReportID = " & Quotes(Me.objADORecordsetExport("Report Name").value))
            ' The destination table name carries the Gstr_TableTimeStamp prefix, while the source
            ' reads the Info-prefixed table, so the two names differ even for the same base table.
            isRecordSetOpenedDestination = OpenRecordsetEx(objSecond, rsDestination, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & objExport.Gstr_TableTimeStamp & "tblRevokeManagerFolderLevels] WHERE 1=2")
        End If

        ' The four flags are checked in order, and nothing inside runs unless every earlier open
        ' succeeded. If the source connection fails, none of the nested closes run and only the
        ' trailing blocks release what was opened.
        If isConnectionOpenedSource = True Then
            If isConnectionOpenedNTFSAudit = True Then
                If isRecordSetOpenedSource = True Then
                    If isRecordSetOpenedDestination = True Then
                        ' Each source row produces one AddNew/Update pair. For example, three rows
                        ' for the task give three new destination rows, and a source already at
                        ' EOF writes nothing.
                        While Not rsSource.EOF
                            rsDestination.AddNew()
                            ' Fields are matched by name, so both tables need these seven columns.
                            ' Destination columns not listed keep their defaults.
                            rsDestination("TaskName").Value = rsSource("TaskName").Value
                            rsDestination("ApplyUptoNlevel").Value = rsSource("ApplyUptoNlevel").Value
                            rsDestination("ApplyonNlevel").Value = rsSource("ApplyonNlevel").Value
                            rsDestination("ApplyafterNlevel").Value = rsSource("ApplyafterNlevel").Value
                            rsDestination("ApplyLeafNodes").Value = rsSource("ApplyLeafNodes").Value
                            rsDestination("Subfolderlevel").Value = rsSource("Subfolderlevel").Value
                            rsDestination("RevokeSuffix").Value = rsSource("RevokeSuffix").Value
                            ' Each row is committed separately with no transaction, so a failure
                            ' on a later row leaves earlier copied rows in place.
                            rsDestination.Update()
                            rsSource.MoveNext()
                        End While
                        ' Each close must match the helper family that opened the object:
                        ' CloseRecordset(..., True) for Access, CloseRecordsetEx for SQL Server.
                        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            CloseRecordset(rsDestination, True)
                        Else
                            CloseRecordsetEx(rsDestination)
                        End If
                    End If
                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsSource, True)
                    Else
                        CloseRecordsetEx(rsSource)
                    End If
                End If
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objSecond)
                Else
                    CloseDBConnectionEx(objSecond)
                End If
            End If
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objmun)
            Else
                CloseDBConnectionEx(objmun)
            End If
        End If
        ' These blocks run on every path and close any object that is not Nothing, including ones
        ' the nested branch already closed. Errors from a repeated close are passed over by On
        ' Error Resume Next.
        If Not rsSource Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(rsSource, True)
            Else
                CloseRecordsetEx(rsSource)
            End If
        End If
        If Not rsDestination Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(rsDestination, True)
            Else
                CloseRecordsetEx(rsDestination)
            End If
        End If
        If Not objmun Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objmun)
            Else
                CloseDBConnectionEx(objmun)
            End If
        End If
        ' The destination connection is closed last, after both recordsets that used the
        ' connections are released.
        If Not objSecond Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objSecond)
            Else
                CloseDBConnectionEx(objSecond)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the shared-folder list of task strTaskName into the Permission Manager database in the
    ''' same way as Add_RevokeFolderLevels.
    ''' </summary>
    Private Sub Add_ManagerSharedFoldersList()

        ' Same error handling as Add_RevokeFolderLevels: failures are skipped, and the cleanup
        ' blocks below always run.
        On Error Resume Next
        Dim objmun As Object = Nothing
        Dim objSecond As Object = Nothing
        Dim rsDestination As Object
        Dim rsSource As Object = Nothing
        rsDestination = Nothing
        Dim isConnectionOpenedSource As Boolean = False
        Dim isRecordSetOpenedSource As Boolean = False
        Dim isConnectionOpenedNTFSAudit As Boolean = False
        Dim isRecordSetOpenedDestination As Boolean = False
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            isConnectionOpenedSource = OpenConnection(objmun, mGlob.CurrentPath("NTFSManagerInfo.src", True))
            isConnectionOpenedNTFSAudit = OpenConnection(objSecond, objExport.DbName("Permission Manager"))
            ' The Access source is again NTFSManagerInfo.src, filtered by TaskName alone; the
            ' destination opens the same table name in the Permission Manager file.
            isRecordSetOpenedSource = OpenRecordSet(rsSource, "SELECT * FROM [tblManagerSharedFoldersList] WHERE TaskName = " & Quotes(Me.strTaskName), objmun, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
            isRecordSetOpenedDestination = OpenRecordSet(rsDestination, "SELECT * FROM [tblManagerSharedFoldersList] WHERE 1=2", objSecond, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseServer)
        Else
            isConnectionOpenedSource = OpenDBConnectionEx(objmun, ADConnectionManager.GetSQLDBName)
            isConnectionOpenedNTFSAudit = OpenDBConnectionEx(objSecond, objExport.SingleSQLDbName("Permission Manager"))
            ' On SQL Server the source is InfotblManagerSharedFoldersList, filtered by task name
            ' only, so it must expose the same seven columns copied below.
            isRecordSetOpenedSource = OpenRecordsetEx(objmun, rsSource, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & "InfotblManagerSharedFoldersList] WHERE TaskName = " & Quotes(Me.strTaskName))
            ' WHERE 1=2 yields an empty, writable recordset for the timestamp-prefixed destination
            ' table; only new rows are appended.
            isRecordSetOpenedDestination = OpenRecordsetEx(objSecond, rsDestination, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & objExport.Gstr_TableTimeStamp & "tblManagerSharedFoldersList] WHERE 1=2")
        End If

        If isConnectionOpenedSource = True Then
            If isConnectionOpenedNTFSAudit = True Then
                If isRecordSetOpenedSource = True Then
                    If isRecordSetOpenedDestination = True Then
                        ' There is one appended row per source row, and an empty source writes
                        ' nothing. Unlike the revoke copy, no ReportID filter is applied, so rows
                        ' for every report under this task are copied.
                        While Not rsSource.EOF
                            rsDestination.AddNew()
                            rsDestination("TaskName").Value = rsSource("TaskName").Value
                            ' ReportID is copied from the source row rather than used as a filter,
                            ' so each row keeps the report it belonged to.
                            rsDestination("ReportID").Value = rsSource("ReportID").Value
                            rsDestination("ServerName").Value = rsSource("ServerName").Value
                            rsDestination("Folder Path").Value = rsSource("Folder Path").Value
                            rsDestination("Folder Level").Value = rsSource("Folder Level").Value
                            rsDestination("Include subFolders").Value = rsSource("Include subFolders").Value
                            rsDestination("DomainName").Value = rsSource("DomainName").Value
                            ' Rows are committed one at a time; a failing Update is skipped and
                            ' the loop continues with MoveNext.
                            rsDestination.Update()
                            rsSource.MoveNext()
                        End While
                        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            CloseRecordset(rsDestination, True)
                        Else
                            CloseRecordsetEx(rsDestination)
                        End If
                    End If
                    ' The source recordset is closed even when the destination recordset failed to
                    ' open, because this sits outside the destination check.
                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rsSource, True)
                    Else
                        CloseRecordsetEx(rsSource)
                    End If
                End If
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objSecond)
                Else
                    CloseDBConnectionEx(objSecond)
                End If
            End If
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objmun)
            Else
                CloseDBConnectionEx(objmun)
            End If
        End If
        ' As in the revoke copy, these blocks release whatever remains assigned regardless of
        ' which open failed, using the close helper that matches the backend.
        If Not rsSource Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(rsSource, True)
            Else
                CloseRecordsetEx(rsSource)
            End If
        End If
        If Not rsDestination Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(rsDestination, True)
            Else
                CloseRecordsetEx(rsDestination)
            End If
        End If
        If Not objmun Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objmun)
            Else
                CloseDBConnectionEx(objmun)
            End If
        End If
        If Not objSecond Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objSecond)
            Else
                CloseDBConnectionEx(objSecond)
            End If
        End If
    End Sub
End Class
End Namespace
