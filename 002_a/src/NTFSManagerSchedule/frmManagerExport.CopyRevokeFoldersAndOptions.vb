' Copies one task's saved revoke settings, its shared-folder list and its revoke options, from a
' settings source database into the task's working database. BackEndDatabase selects either an
' Access or a SQL Server back end. Each method opens one connection to each side and reads the
' source rows whose TaskName matches strTaskName. It then opens an empty recordset on the target
' table and appends one row per source row, copying named columns. Both methods depend on the form
' fields objExport and strTaskName being set beforehand. Errors are absorbed by On Error Resume
' Next, and a final cleanup closes every object still set, whichever path was taken.
Imports NTFSManagerAnalyser
Imports System.IO
Imports Microsoft.Win32
Imports VB = Microsoft.VisualBasic
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSManagerSchedule
Partial Friend Class frmManagerExport
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Late-bound export helper whose members resolve at run time. DbName and SingleSQLDbName give
    ''' the target database, and Gstr_TableTimeStamp gives the SQL Server table prefix, so it must
    ''' be set before either method runs.
    ''' </summary>
    Dim objExport As Object
    ''' <summary>
    ''' Task whose rows are copied, used as the TaskName filter on the source queries; a value that
    ''' matches nothing leaves the copy loops with no rows.
    ''' </summary>
    Dim strTaskName As String
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''Purpose   : Saves the Revoke Shared Folders Information In tblRevokeManagerSharedFoldersList Table
    '''Arguments : none
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub Add_RevokeSharedFoldersList()

        ' From here on, any failing statement is skipped and execution continues. A failed open
        ' therefore shows up only as a False flag, and a failed field copy still lets Update run
        ' for that row.
        On Error Resume Next
        Dim RetValS, RetValIN As Boolean
        Dim DBObjSS, DBObjIN As Object
        Dim tmpRsFSIN, tmpRsFSSS As Object
        ' Objects start as Nothing so the checks at the end can tell which ones were actually
        ' created.
        DBObjSS = Nothing : DBObjIN = Nothing
        tmpRsFSIN = Nothing : tmpRsFSSS = Nothing
        RetValS = False : RetValIN = False
        Dim locssrecOpen As Boolean = False
        Dim locinforecOpen As Boolean = False
        ' The source is the saved settings store and the target is the task's working database. On
        ' SQL Server the source table carries an "Info" prefix and the target table the timestamp
        ' prefix from objExport.
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            RetValS = OpenConnection(DBObjSS, mGlob.CurrentPath("NTFSManagerInfo.src", True))
            RetValIN = OpenConnection(DBObjIN, objExport.DbName("Permission Manager"))
            ' Despite its name, tmpRsFSIN reads from the source connection DBObjSS. It is
            ' forward-only and read-only because it is walked once from first to last row.
            locssrecOpen = OpenRecordSet(tmpRsFSIN, "SELECT * FROM [tblRevokeManagerSharedFoldersList] WHERE TaskName = " & Quotes(strTaskName) & "", DBObjSS, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            ' WHERE 1=2 matches no row, so this recordset carries only the target table's columns
            ' and serves as the destination for AddNew. Its optimistic lock allows rows to be
            ' written.
            locinforecOpen = OpenRecordSet(tmpRsFSSS, "SELECT * FROM [tblRevokeManagerSharedFoldersList] WHERE 1=2", DBObjIN, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseServer)
        Else
            RetValS = OpenDBConnectionEx(DBObjSS, ADConnectionManager.GetSQLDBName)
            RetValIN = OpenDBConnectionEx(DBObjIN, objExport.SingleSQLDbName("Permission Manager"))
            ' SQL Server names are built by concatenation: with a table prefix P, the source table
            ' is [PInfotblRevokeManagerSharedFoldersList].
            locssrecOpen = OpenRecordsetEx(DBObjSS, tmpRsFSIN, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & "InfotblRevokeManagerSharedFoldersList] WHERE TaskName = " & Quotes(strTaskName) & "")
            ' With the same prefix P and a value T from Gstr_TableTimeStamp, the target table
            ' becomes [PTtblRevokeManagerSharedFoldersList].
            locinforecOpen = OpenRecordsetEx(DBObjIN, tmpRsFSSS, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & objExport.Gstr_TableTimeStamp & "tblRevokeManagerSharedFoldersList] WHERE 1=2")
        End If
        ' Rows are copied only when both connections and both recordsets opened. Closing inside
        ' follows the same nesting, innermost object first.
        If RetValS Then '#1
            If RetValIN Then '#2
                If locssrecOpen Then '#3
                    If locinforecOpen Then '#4
                        ' If the task has no source rows, EOF is true at once and the target gains
                        ' nothing.
                        Do While Not tmpRsFSIN.EOF
                            With tmpRsFSSS
                                ' Each source row becomes one new target row, and Update saves it
                                ' before the next source row is read, so rows written before a
                                ' later failure stay written.
                                .AddNew()
                                ' Columns are matched by name, so both tables need these eight
                                ' column names; a missing one fails only that assignment,
                                ' silently.
                                .Fields("TaskName").Value = tmpRsFSIN.Fields("TaskName").Value
                                .Fields("ReportID").Value = tmpRsFSIN.Fields("ReportID").Value
                                .Fields("ServerName").Value = tmpRsFSIN.Fields("ServerName").Value
                                .Fields("Folder Path").Value = tmpRsFSIN.Fields("Folder Path").Value
                                .Fields("Folder Level").Value = tmpRsFSIN.Fields("Folder Level").Value
                                .Fields("Include subFolders").Value = tmpRsFSIN.Fields("Include subFolders").Value
                                .Fields("Include Files").Value = tmpRsFSIN.Fields("Include Files").Value
                                .Fields("DomainName").Value = tmpRsFSIN.Fields("DomainName").Value
                                .Update()
                            End With
                            tmpRsFSIN.MoveNext()
                        Loop
                        ' The writer is closed before the target connection it was opened on.
                        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            CloseRecordset(tmpRsFSSS, True)
                        Else
                            CloseRecordsetEx(tmpRsFSSS)
                        End If
                    End If
                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(tmpRsFSIN, True)
                    Else
                        CloseRecordsetEx(tmpRsFSIN)
                    End If
                End If
                ' The target connection is closed whenever it opened, even if a recordset on it
                ' failed.
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(DBObjIN)
                Else
                    CloseDBConnectionEx(DBObjIN)
                End If
            End If
            ' The source connection is closed last, after everything on the target side.
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(DBObjSS)
            Else
                CloseDBConnectionEx(DBObjSS)
            End If
        End If
        ' This cleanup runs on every path, including when an outer check failed but a recordset
        ' was still created. It does not know whether the nested block already closed an object,
        ' and any error from closing again is passed over.
        If Not tmpRsFSIN Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(tmpRsFSIN, True)
            Else
                CloseRecordsetEx(tmpRsFSIN)
            End If
        End If
        If Not tmpRsFSSS Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(tmpRsFSSS, True)
            Else
                CloseRecordsetEx(tmpRsFSSS)
            End If
        End If

        ' Connections are closed after their recordsets, matching the order used in the nested
        ' block.
        If Not DBObjSS Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(DBObjSS)
            Else
                CloseDBConnectionEx(DBObjSS)
            End If
        End If
        If Not DBObjIN Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(DBObjIN)
            Else
                CloseDBConnectionEx(DBObjIN)
            End If
        End If

    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''Purpose   : Saves the Revoke Options In tblRevokeManageroptions Table
    '''Arguments : none
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub Add_RevokeOptions()

        ' Same flow as Add_RevokeSharedFoldersList, applied to the revoke options table instead of the shared folders
        ' list.
        On Error Resume Next
        Dim RetValS, RetValIN As Boolean
        Dim DBObjSS, DBObjIN As Object
        Dim tmpRsFSIN, tmpRsFSSS As Object
        DBObjSS = Nothing : DBObjIN = Nothing
        tmpRsFSIN = Nothing : tmpRsFSSS = Nothing
        RetValS = False : RetValIN = False
        Dim locssrecOpen As Boolean = False
        Dim locinforecOpen As Boolean = False
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            RetValS = OpenConnection(DBObjSS, mGlob.CurrentPath("NTFSManagerInfo.src", True))
            RetValIN = OpenConnection(DBObjIN, objExport.DbName("Permission Manager"))
            ' Reads every options row saved for the task; the loop below copies however many come
            ' back.
            locssrecOpen = OpenRecordSet(tmpRsFSIN, "SELECT * FROM [tblRevokeManageroptions] WHERE TaskName = " & Quotes(strTaskName) & "", DBObjSS, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            ' Empty recordset used only to append rows, as with WHERE 1=2 in Add_RevokeSharedFoldersList.
            locinforecOpen = OpenRecordSet(tmpRsFSSS, "SELECT * FROM [tblRevokeManageroptions] WHERE 1=2", DBObjIN, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseServer)
        Else
            RetValS = OpenDBConnectionEx(DBObjSS, ADConnectionManager.GetSQLDBName)
            RetValIN = OpenDBConnectionEx(DBObjIN, objExport.SingleSQLDbName("Permission Manager"))
            ' The same naming pattern applies here: prefix P gives the source table
            ' [PInfotblRevokeManageroptions].
            locssrecOpen = OpenRecordsetEx(DBObjSS, tmpRsFSIN, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & "InfotblRevokeManageroptions] WHERE TaskName = " & Quotes(strTaskName) & "")
            ' With timestamp value T the target is [PTtblRevokeManageroptions], so both methods
            ' write into tables sharing the same P and T.
            locinforecOpen = OpenRecordsetEx(DBObjIN, tmpRsFSSS, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & objExport.Gstr_TableTimeStamp & "tblRevokeManageroptions] WHERE 1=2")
        End If
        ' Nothing is written unless both connections and both recordsets opened.
        If RetValS Then '#1
            If RetValIN Then '#2
                If locssrecOpen Then '#3
                    If locinforecOpen Then '#4
                        Do While Not tmpRsFSIN.EOF
                            With tmpRsFSSS
                                ' One target row per source options row, each saved by Update
                                ' straight away.
                                .AddNew()
                                ' Ten columns are copied by name, from the task name through the
                                ' revoke, permission-mode and replace flags. Values pass through
                                ' unchanged, with no conversion.
                                .Fields("TaskName").Value = tmpRsFSIN.Fields("TaskName").Value
                                .Fields("RevokeAllAccount").Value = tmpRsFSIN.Fields("RevokeAllAccount").Value
                                .Fields("RevokeSelectedAccount").Value = tmpRsFSIN.Fields("RevokeSelectedAccount").Value
                                .Fields("RevokeAllAccountsoption").Value = tmpRsFSIN.Fields("RevokeAllAccountsoption").Value
                                .Fields("RevokeSelectedAccountsoption").Value = tmpRsFSIN.Fields("RevokeSelectedAccountsoption").Value
                                .Fields("RevokeAllpermissions").Value = tmpRsFSIN.Fields("RevokeAllpermissions").Value
                                .Fields("RevokeSelectedpermissions").Value = tmpRsFSIN.Fields("RevokeSelectedpermissions").Value
                                .Fields("ExactPermissionMode").Value = tmpRsFSIN.Fields("ExactPermissionMode").Value
                                .Fields("RevokeOrphanedAccount").Value = tmpRsFSIN.Fields("RevokeOrphanedAccount").Value
                                .Fields("ReplacePermissions").Value = tmpRsFSIN.Fields("ReplacePermissions").Value
                                .Update()
                            End With
                            tmpRsFSIN.MoveNext()
                        Loop
                        ' The writer is closed before the reader and both connections.
                        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            CloseRecordset(tmpRsFSSS, True)
                        Else
                            CloseRecordsetEx(tmpRsFSSS)
                        End If
                    End If
                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(tmpRsFSIN, True)
                    Else
                        CloseRecordsetEx(tmpRsFSIN)
                    End If
                End If
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(DBObjIN)
                Else
                    CloseDBConnectionEx(DBObjIN)
                End If
            End If
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(DBObjSS)
            Else
                CloseDBConnectionEx(DBObjSS)
            End If
        End If
        ' Every object still set is closed again, with any error skipped, whatever happened above.
        If Not tmpRsFSIN Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(tmpRsFSIN, True)
            Else
                CloseRecordsetEx(tmpRsFSIN)
            End If
        End If
        If Not tmpRsFSSS Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(tmpRsFSSS, True)
            Else
                CloseRecordsetEx(tmpRsFSSS)
            End If
        End If

        If Not DBObjSS Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(DBObjSS)
            Else
                CloseDBConnectionEx(DBObjSS)
            End If
        End If
        If Not DBObjIN Is Nothing Then
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(DBObjIN)
            Else
                CloseDBConnectionEx(DBObjIN)
            End If
        End If

    End Sub
End Class
End Namespace
