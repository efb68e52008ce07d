' Copies one task's saved settings from a source ADO database to a target one, using late-bound
' connection and recordset objects, which is why Option Strict is off. tblSchedules is always
' copied; the domain scan option and domain host list tables, and the report host input table, are
' copied only when their flags are set. Each table follows the same order: delete the matching
' target rows, read the source, then insert row by row. strDbType flips the filtering: "Temp"
' filters the source by task name and empties the target, while any other value copies the whole
' source and replaces only that task's rows in the target. A single recordset object is reused for
' each table in turn.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Reflection
Imports Pelvera.Windows.Application
Imports Pelvera.NTFSSuite.DomainScanner
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports Pelvera.NTFSChangeAuditor.Analyser
Imports Pelvera.NTFSChangeAuditor.Utility.BeforeAfterCompareUtility
Imports Pelvera.NTFSChangeAuditor.Collector


Imports Pelvera.NTFSSecurityManagementSuite.Common.DirectHelper
Imports Pelvera.NTFSSecurityManagementSuite.Common.SharedHelper


Namespace NtfsSecurityReports
Partial Module ReportHelpers


    ''' <summary>
    ''' None of the ByRef parameters is assigned here, so callers' variables come back unchanged. An
    ''' empty strTaskName still copies schedules, but without a TaskName column, and it skips the
    ''' domain tables.
    ''' </summary>
    Private Sub SaveTaskSettings( _
                     ByRef strDbType As String, _
                     ByRef strSourceDb As String, _
                     ByRef strTargetDb As String, _
                     ByRef blnDomainScan As Boolean, _
                     Optional ByRef strTaskName As String = "", _
                     Optional ByRef blnHostInput1 As Boolean = False, _
                     Optional ByRef blnHostInput2 As Boolean = False, Optional ByRef blnHostInput3 As Boolean = False)

        ' Any failing open, delete, insert or field read stops the copy; the error is logged and
        ' the connections are closed.
        On Error GoTo SaveTaskSettingsErr

        Dim objCnnFromDb As Object
        Dim objCnnToDb As Object, objRS As Object

        ' The objects are created before any connection opens, so the error handler can always
        ' refer to them, even when an open fails.
        objCnnFromDb = CreateObject("ADODB.Connection")
        objCnnToDb = CreateObject("ADODB.Connection")
        objRS = CreateObject("ADODB.Recordset")

        ' The target is opened only after the source opens, and the closes near the end mirror
        ' this nesting.
        If OpenConnection(objCnnFromDb, strSourceDb) = True Then

            If OpenConnection(objCnnToDb, strTargetDb) = True Then

                Dim strTblDomainScanOption As String, strTblDomainSummaryHostsList As String

                Dim strTableToShow As String, strTableToDlt As String

                Dim strSQL As String, strSQL2 As String

                Dim strTblSchedules As String

                ' Trim lets a padded " Temp " still match. Example: with task "A", target
                ' tblSchedules is emptied and only source rows with TaskName "A" are read, so the
                ' target ends up holding just task A.
                If Trim(strDbType) = "Temp" Then

                    strTblSchedules = "tblSchedules"
                    strTableToDlt = strTblSchedules 'set table name

                    strSQL2 = "Select * from " & strTblSchedules & " Where [TaskName] = " & Quotes(strTaskName)
                    objCnnToDb.Execute("Delete from " & strTableToDlt, , adExecuteNoRecords)

                Else

                    strTblSchedules = "tblSchedules"
                    strTableToDlt = strTblSchedules 'set table name

                    strSQL2 = "Select * from " & strTblSchedules
                    ' Outside Temp mode the whole source table is read, but only the target rows
                    ' for this task are deleted. Other tasks' rows in the target survive, and
                    ' rerunning the copy does not duplicate this task's rows.
                    objCnnToDb.Execute("Delete from " & strTableToDlt & " Where [TaskName] =" & Quotes(strTaskName), , adExecuteNoRecords)

                End If

                ' Forward-only, read-only access is enough because each row is read once and
                ' written to the other connection.
                If OpenRecordSet(objRS, strSQL2, objCnnFromDb, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) = True Then

                    Do Until objRS.EOF = True

                        If blnDomainScan = True Then
                            ' With a task name, every copied row is stamped with it in place of
                            ' whatever TaskName the source row carried. Without one, the column is
                            ' not written at all.
                            If ISEmpty(strTaskName) = False Then
                                objCnnToDb.Execute("Insert into " & strTableToDlt & "([TaskName],[Src Name],[RLevel],[STab],[Host Input Option]) " & _
                                                   "values(" & Quotes(strTaskName) & "," & _
                                                   Quotes(objRS("Src Name").Value) & "," & _
                                                   Quotes(objRS("RLevel").Value) & "," & _
                                                   Quotes(objRS("STab").Value) & "," & _
                                                   Quotes(ValueOrDefault(objRS("Host Input Option").Value, 0)) & _
                                                   ")")
                            Else
                                objCnnToDb.Execute("Insert into " & strTableToDlt & "([Src Name],[RLevel],[STab],[Host Input Option]) " & _
                                                   "values(" & Quotes(objRS("Src Name").Value) & "," & _
                                                   Quotes(objRS("RLevel").Value) & "," & _
                                                   Quotes(objRS("STab").Value) & "," & _
                                                   Quotes(ValueOrDefault(objRS("Host Input Option").Value, 0)) & _
                                                   ")")
                            End If

                        Else
                            If ISEmpty(strTaskName) = False Then
                                objCnnToDb.Execute("Insert into " & strTableToDlt & "([TaskName],[Src Name],[RLevel],[STab], [Host Input Option]) " & _
                                                  "values(" & Quotes(strTaskName) & "," & _
                                                  Quotes(objRS("Src Name").Value) & "," & _
                                                  Quotes(objRS("RLevel").Value) & "," & _
                                                  Quotes(objRS("STab").Value) & "," & _
                                                  Quotes(ValueOrDefault(objRS("Host Input Option").Value, 0)) & ")")
                            Else
                                objCnnToDb.Execute("Insert into " & strTableToDlt & "([Src Name],[RLevel],[STab], [Host Input Option]) " & _
                                                  "values(" & Quotes(objRS("Src Name").Value) & "," & _
                                                  Quotes(objRS("RLevel").Value) & "," & _
                                                  Quotes(objRS("STab").Value) & "," & _
                                                  Quotes(ValueOrDefault(objRS("Host Input Option").Value, 0)) & ")")
                            End If

                        End If
                        ' Without MoveNext the loop would never reach EOF and would insert the
                        ' same row forever.
                        objRS.MoveNext()
                    Loop
                    ' Closing here lets the same recordset object be opened again for the next
                    ' table; ADO refuses to open a recordset that is already open.
                    objRS.Close()
                End If


                ' These two tables are handled only when a task name exists, because their inserts
                ' always write strTaskName.
                If blnDomainScan = True And ISEmpty(strTaskName) = False Then
                    If Trim(strDbType) = "Temp" Then


                        strTblDomainScanOption = "tblDomainScanOption"
                        ' strTableToDlt is reassigned here, and from now on it is also the insert
                        ' target for the domain scan option copy.
                        strTableToDlt = strTblDomainScanOption 'domain scan option table

                        strTblDomainSummaryHostsList = "tblDomainSummaryHostsList"
                        strTableToShow = strTblDomainSummaryHostsList
                        strSQL = "Select * from " & strTblDomainScanOption & " Where [TaskName] = " & Quotes(strTaskName)
                        strSQL2 = "Select * from " & strTblDomainSummaryHostsList & " Where [TaskName] = " & Quotes(strTaskName)
                        ' In Temp mode both domain tables are emptied before either is filled.
                        objCnnToDb.Execute("Delete from " & strTableToDlt, , adExecuteNoRecords)

                        objCnnToDb.Execute("Delete from " & strTableToShow, , adExecuteNoRecords)

                    Else

                        strTblDomainScanOption = "tblDomainScanOption"
                        strTableToDlt = strTblDomainScanOption 'domain scan option table

                        strTblDomainSummaryHostsList = "tblDomainSummaryHostsList"
                        strTableToShow = strTblDomainSummaryHostsList
                        strSQL = "Select * from " & strTblDomainScanOption
                        strSQL2 = "Select * from " & strTblDomainSummaryHostsList
                        ' The same per-task delete as for schedules, applied to both domain tables
                        ' so that other tasks' domain settings are kept.
                        objCnnToDb.Execute("Delete from " & strTableToDlt & " Where [TaskName] =" & Quotes(strTaskName), , adExecuteNoRecords)

                        objCnnToDb.Execute("Delete from " & strTableToShow & " Where [TaskName] =" & Quotes(strTaskName), , adExecuteNoRecords)

                    End If

                    ' strSQL selects domain scan options; strSQL2, overwritten above, now selects
                    ' host list rows rather than schedules.
                    If OpenRecordSet(objRS, strSQL, objCnnFromDb, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) = True Then

                        Do Until objRS.EOF = True

                            ' Report, domain and scan option values are copied as read, and
                            ' TaskName is replaced with strTaskName.
                            objCnnToDb.Execute("Insert into " & strTableToDlt & "([TaskName],[Report Name],[Domain Name],[Scan Option]) " & _
                                               "values(" & Quotes(strTaskName) & "," & _
                                               Quotes(objRS("Report Name").Value) & "," & _
                                               Quotes(objRS("Domain Name").Value) & "," & _
                                               Quotes(objRS("Scan Option").Value) & ")")

                            objRS.MoveNext()
                        Loop

                        objRS.Close()
                    End If


                    ' Each host row is stored with its domain, so one task can list hosts from
                    ' several domains.
                    If OpenRecordSet(objRS, strSQL2, objCnnFromDb, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) = True Then

                        Do Until objRS.EOF = True

                            objCnnToDb.Execute("Insert into " & strTableToShow & "([TaskName],[Domain Name],[Host Name]) " & _
                                               "values(" & Quotes(strTaskName) & "," & _
                                               Quotes(objRS("Domain Name").Value) & "," & _
                                               Quotes(objRS("Host Name").Value) & ")")

                            objRS.MoveNext()
                        Loop

                        objRS.Close()

                    End If

                End If

                ' This block runs when any of the four flags is set, even if the task name is
                ' empty. In that case Temp mode filters the source on the empty name, and every
                ' insert writes that empty name.
                If blnDomainScan = True Or blnHostInput1 = True Or blnHostInput2 = True Or blnHostInput3 = True Then

                    Dim strTblReportsStruct As String, strTblReportHostInputSettings As String
                    Dim strTableToInsert As String

                    If Trim(strDbType) = "Temp" Then

                        strTblReportHostInputSettings = "tblReportHostInputSettings"
                        ' Both variables name the same table, so data is read from and written to
                        ' tables of the same name, one in each database.
                        strTblReportsStruct = "tblReportHostInputSettings"

                        strTableToInsert = strTblReportsStruct
                        strSQL = "SELECT * FROM " & strTblReportHostInputSettings & " WHERE [TaskName] = " & Quotes(strTaskName)
                        objCnnToDb.Execute("DELETE FROM " & strTableToInsert, , adExecuteNoRecords)

                    Else

                        strTblReportHostInputSettings = "tblReportHostInputSettings"
                        strTblReportsStruct = "tblReportHostInputSettings"

                        strTableToInsert = strTblReportsStruct
                        strSQL = "SELECT * FROM " & strTblReportHostInputSettings
                        ' Only this task's host input rows are removed from the target, as with
                        ' the other tables outside Temp mode.
                        objCnnToDb.Execute("DELETE FROM " & strTableToInsert & " WHERE [TaskName] =" & Quotes(strTaskName), , adExecuteNoRecords)

                    End If

                    If OpenRecordSet(objRS, strSQL, objCnnFromDb, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) = True Then

                        Do Until objRS.EOF = True


                            ' Host Input Option, Profile Name and Profile Type are copied as read.
                            ' Report Name ties each row back to a report.
                            objCnnToDb.Execute("INSERT INTO " & strTableToInsert & "([TaskName], [Report Name], [Host Input Option], [Profile Name], [Profile Type]) VALUES(" & _
                                                Quotes(strTaskName) & "," & _
                                                Quotes(objRS("Report Name").Value) & "," & _
                                                Quotes(objRS("Host Input Option").Value) & "," & _
                                                Quotes(objRS("Profile Name").Value) & "," & _
                                                Quotes(objRS("Profile Type").Value) & ")")

                            objRS.MoveNext()

                        Loop
                    End If

                End If

                ' The target is closed inside this block because it is only open here. The source
                ' is closed afterwards whether or not the target opened.
                CloseConnection(objCnnToDb)

            End If
            CloseConnection(objCnnFromDb)

        End If
        ' Releasing the references frees the late-bound ADO objects once the copy finishes.
        objRS = Nothing
        objCnnFromDb = Nothing

        objCnnToDb = Nothing
        Exit Sub

SaveTaskSettingsErr:
        WriteToLog(Err.Number, Err.Description, "mGlob", "SaveTaskSettings")
        ' GoTo -1 clears the active error so that Resume Next takes effect. Each cleanup call
        ' below may then fail without stopping the others, for example closing a recordset or
        ' connection that never opened.
        On Error GoTo -1
        On Error Resume Next
        objRS.Close()
        CloseConnection(objCnnToDb)
        CloseConnection(objCnnFromDb)
        objRS = Nothing
        objCnnFromDb = Nothing
        objCnnToDb = Nothing

    End Sub


End Module
End Namespace
