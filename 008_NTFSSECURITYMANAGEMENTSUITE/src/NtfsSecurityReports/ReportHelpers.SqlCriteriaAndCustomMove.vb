' Copies report criteria rows and custom list rows from the Sm database to the Dm database,
' tagging them with a task name. Each routine opens both connections and starts a transaction on
' the Dm connection. It clears the target rows, then reads the source rows and inserts them one at
' a time through that same connection before committing. En selects which side is filtered: "Temp"
' clears the whole table and reads only the task's rows, while any other value clears only the
' task's rows and reads the whole table. Errors are logged and go to an exit block that rolls back
' an open transaction and releases the recordset and connections.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports System.IO.File
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System
Imports System.Security.Principal
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports System.DirectoryServices
Imports System.ComponentModel
Imports System.Diagnostics.Eventing.Reader
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

#Region "Move Reports Info"

    ''' <summary>
    ''' Copies both criteria tables from the Sm database to the Dm database. Both sides use the same
    ''' bracketed table names in the same SQL database, so rows are read and written through Dm.
    ''' </summary>
    Private Sub MoveCriteriaInfoOfReportsForTask2(ByRef En As String, ByRef Sm As String, ByRef Dm As String, Optional ByRef TaskName As String = "")
        ' Any runtime error jumps to ErrHandle, which logs it and resumes at ExitHandle, so
        ' cleanup runs on the error path as well as the normal one.
        On Error GoTo ErrHandle
        Dim SrcCon As Object = Nothing
        Dim DCon As Object = Nothing
        Dim SrcRS As Object = Nothing
        ' True only between BeginTrans and CommitTrans; ExitHandle reads it to decide whether a
        ' rollback is still owed.
        Dim InTrans As Boolean = False
        ' If either connection fails to open, nothing is deleted or copied and control falls
        ' through to ExitHandle.
        If OpenDBConnectionEx(SrcCon, Sm) Then
            If OpenDBConnectionEx(DCon, Dm) Then
                DCon.BeginTrans()
                InTrans = True
                Dim DSQL1 As String
                Dim DSQL2 As String
                Dim InfotblCriteria1 As String
                Dim InfotblCriteria2 As String
                Dim SrcSQL1 As String
                Dim SrcSQL2 As String
                ' The two branches differ only in where TaskName filters: "Temp" empties both
                ' tables and selects the task's rows, the other branch deletes the task's rows and
                ' selects every row.
                If En = "Temp" Then
                    InfotblCriteria1 = "[" & ADConnectionManager.GetSQLTablesName() & "InfotblCriteria1]"
                    DSQL1 = InfotblCriteria1
                    InfotblCriteria2 = "[" & ADConnectionManager.GetSQLTablesName() & "InfotblCriteria2]"
                    DSQL2 = InfotblCriteria2
                    SrcSQL1 = "Select * from " & InfotblCriteria1 & " Where [TaskName] = " & Quotes(TaskName)
                    SrcSQL2 = "Select * from " & InfotblCriteria2 & " Where [TaskName] = " & Quotes(TaskName)
                    ' 128 is ADO's adExecuteNoRecords. The deletes run before any row is copied,
                    ' inside the transaction that is rolled back if the copy does not complete.
                    DCon.Execute("Delete from " & DSQL1, , adExecuteNoRecords)
                    DCon.Execute("Delete from " & DSQL2, , adExecuteNoRecords)
                Else
                    InfotblCriteria1 = "[" & ADConnectionManager.GetSQLTablesName() & "InfotblCriteria1]"
                    DSQL1 = InfotblCriteria1
                    InfotblCriteria2 = "[" & ADConnectionManager.GetSQLTablesName() & "InfotblCriteria2]"
                    DSQL2 = InfotblCriteria2
                    SrcSQL1 = "Select * from " & InfotblCriteria1
                    SrcSQL2 = "Select * from " & InfotblCriteria2
                    ' Example: with En other than "Temp" and TaskName "T1", rows tagged T1 are
                    ' removed here, then every remaining row is read and inserted again under T1.
                    DCon.Execute("Delete from " & DSQL1 & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                    DCon.Execute("Delete from " & DSQL2 & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                End If
                ' Sm and Dm name the same SQL database and the tables are the same, so the rows are
                ' read through DCon: a read on SrcCon would wait on the locks of the open transaction.
                If OpenRecordsetEx(DCon, SrcRS, SrcSQL1) Then
                    Do While Not SrcRS.EOF
                        ' When ISEmpty reports TaskName empty, the TaskName column is left out of
                        ' the insert, so the new row takes whatever the table supplies for that
                        ' column.
                        If Not ISEmpty(TaskName) Then
                            DCon.Execute("Insert into " & DSQL1 _
                                & "([TaskName],[ReportID],[Criteria1]) values(" _
                                & Quotes(TaskName) & "," _
                                & Quotes(SrcRS("ReportID").value) & "," _
                                & Quotes(SrcRS("Criteria1").value) & ")")
                        Else
                            DCon.Execute("Insert into " & DSQL1 _
                                & "([ReportID],[Criteria1]) values(" _
                                & Quotes(SrcRS("ReportID").value) & "," _
                                & Quotes(SrcRS("Criteria1").value) & ")")
                        End If
                        SrcRS.MoveNext()
                    Loop
                    SrcRS.Close()
                End If
                ' The second table follows the same pattern, copying Criteria2 instead of
                ' Criteria1.
                If OpenRecordsetEx(DCon, SrcRS, SrcSQL2) Then
                    Do While Not SrcRS.EOF
                        If Not ISEmpty(TaskName) Then
                            DCon.Execute("Insert into " & DSQL2 _
                                & "([TaskName],[ReportID],[Criteria2]) values(" _
                                & Quotes(TaskName) & "," _
                                & Quotes(SrcRS("ReportID").value) & "," _
                                & Quotes(SrcRS("Criteria2").value) & ")")
                        Else
                            DCon.Execute("Insert into " & DSQL2 _
                                & "([ReportID],[Criteria2]) values(" _
                                & Quotes(SrcRS("ReportID").value) & "," _
                                & Quotes(SrcRS("Criteria2").value) & ")")
                        End If
                        SrcRS.MoveNext()
                    Loop
                    CloseRecordsetEx(SrcRS)
                End If
                ' The commit comes only after both tables are copied, so a failure in either loop
                ' rolls back the deletes too; clearing InTrans right after keeps ExitHandle from
                ' rolling back committed work.
                DCon.CommitTrans()
                InTrans = False
                CloseDBConnectionEx(DCon)
            End If
            CloseDBConnectionEx(SrcCon)
        End If
' Reached on both the normal path and after an error; the Nothing checks skip objects that were
' never created.
ExitHandle:
        If InTrans Then
            InTrans = False
            DCon.RollbackTrans()
        End If
        If Not SrcRS Is Nothing Then CloseRecordsetEx(SrcRS)
        If Not SrcCon Is Nothing Then CloseDBConnectionEx(SrcCon)
        If Not DCon Is Nothing Then CloseDBConnectionEx(DCon)
        Exit Sub
ErrHandle:
        ' The error is logged under the module name "mGlob" and the routine name
        ' "MoveCriteriaInfoOfReportsForTaskSQL".
        WriteToLog(Err.Number, Err.Description, "mGlob", "MoveCriteriaInfoOfReportsForTaskSQL")
        Resume ExitHandle
    End Sub

#End Region

#Region "Move ReportsEx for task"
    ''' <summary>
    ''' Same copy-under-transaction pattern as the routine above, applied to the custom list table;
    ''' the task name is fixed to "Task" instead of being passed in.
    ''' </summary>
    Private Sub MoveCustomDataForTask2(ByRef En As String, ByRef Sm As String, ByRef Dm As String)
        On Error GoTo ErrHandle
        Dim SrcCon As Object = Nothing
        Dim DCon As Object = Nothing
        Dim SrcRS As Object = Nothing
        Dim InTrans As Boolean = False
        If OpenDBConnectionEx(SrcCon, Sm) Then
            If OpenDBConnectionEx(DCon, Dm) Then
                DCon.BeginTrans()
                InTrans = True
                Dim SrcSQL As String
                Dim DSQL As String
                Dim InfotbltCustomList As String
                If En = "Temp" Then
                    InfotbltCustomList = "[" & ADConnectionManager.GetSQLTablesName() & "InfotbltCustomList]"
                    DSQL = InfotbltCustomList
                    ' "Temp" empties the whole table and selects only rows tagged "Task"; the
                    ' other branch deletes the "Task" rows and selects every row.
                    SrcSQL = "Select * from " & InfotbltCustomList & " Where [TaskName] = " & Quotes("Task")
                    DCon.Execute("Delete from " & DSQL, , adExecuteNoRecords)
                Else
                    InfotbltCustomList = "[" & ADConnectionManager.GetSQLTablesName() & "InfotbltCustomList]"
                    DSQL = InfotbltCustomList
                    SrcSQL = "Select * from " & InfotbltCustomList
                    DCon.Execute("Delete from " & DSQL & " Where [TaskName] =" & Quotes("Task"), , adExecuteNoRecords)
                End If
                If OpenRecordsetEx(DCon, SrcRS, SrcSQL) Then
                    Do While Not SrcRS.EOF
                        ' Every copied row is written with TaskName "Task" and ReportID
                        ' "Report114"; only NodeText and NodeTag are taken from the source row.
                        DCon.Execute("Insert into " & DSQL _
                        & "([TaskName],[ReportID],[NodeText],[NodeTag]) values(" _
                        & Quotes("Task") & "," _
                        & Quotes("Report114") & "," _
                        & Quotes(SrcRS("NodeText").value) & "," _
                        & Quotes(SrcRS("NodeTag").value) & ")")
                        SrcRS.MoveNext()
                    Loop
                    CloseRecordsetEx(SrcRS)
                End If
                ' The commit follows the full copy, so any failure before this point rolls back
                ' the delete as well.
                DCon.CommitTrans()
                InTrans = False
                CloseDBConnectionEx(DCon)
            End If
            CloseDBConnectionEx(SrcCon)
        End If
ExitHandle:
        ' InTrans is still True only if an error struck after BeginTrans and before the commit.
        If InTrans Then
            InTrans = False
            DCon.RollbackTrans()
        End If
        If Not SrcRS Is Nothing Then CloseRecordsetEx(SrcRS)
        If Not SrcCon Is Nothing Then CloseDBConnectionEx(SrcCon)
        If Not DCon Is Nothing Then CloseDBConnectionEx(DCon)
        Exit Sub
ErrHandle:
        ' The error is logged under "mGlob" and the routine name "MoveCustomDataForTaskSQL", then
        ' control resumes at the cleanup block.
        WriteToLog(Err.Number, Err.Description, "mGlob", "MoveCustomDataForTaskSQL")
        Resume ExitHandle
    End Sub
#End Region

End Module
End Namespace
