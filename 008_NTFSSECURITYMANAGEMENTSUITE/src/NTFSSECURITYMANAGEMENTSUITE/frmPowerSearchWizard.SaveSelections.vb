' Saves the Power Search wizard's selections for a named task, either to an Access database or to
' SQL Server tables, depending on ADConnectionManager.BackEndDatabase. Each routine first deletes
' the rows already stored under the task name and then opens a connection. It then opens an empty
' recordset, inserts the new rows, and closes the recordset and connection with the helpers that
' match the back end. The three permission routines write one row per entry of the
' BasicPermissions, AdvancedPermissions or CommonPermissions collection. SaveReportDetails writes
' a single row of report settings. The report-level options routine always writes to a SQL table,
' using a database path the caller supplies. Errors are only logged, so callers never see a
' failure.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces the stored basic permission names for strTaskName. Rows are deleted before the
    ''' connection is opened, so if the open fails the task is left with no basic permission rows.
    ''' </summary>
    Private Sub SaveSelectedBasicPermissions(ByVal strTaskName As String)

        Dim blnIsLibraryOpen As Boolean = False
        Dim objLib As Object = Nothing

        Dim objRS As Object = Nothing
        Dim blnRSOpen As Boolean = False

        Dim BasicPermission As String

        Try

            ' Access uses plain table names. SQL Server prefixes each table with GetSQLTablesName
            ' plus "PowerSearch", so both branches must name the same logical table.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' Quotes wraps the task name for the WHERE clause. Deleting the task's rows first
                ' means that saving the same task again replaces its permissions instead of adding
                ' to them.
                ReportHelpers.DeleteTableRows("tblSelectedBasicPermissions", StartupModule.GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                ' Only the Access path creates the ADODB connection object here; the SQL path
                ' hands objLib to OpenDBConnectionEx while it is still Nothing.
                objLib = CreateObject("ADODB.Connection")

                blnIsLibraryOpen = ReportHelpers.OpenConnection(objLib, StartupModule.GObj_DataHandler.DbName("Power Search"))

            Else

                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblSelectedBasicPermissions]", StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                blnIsLibraryOpen = ReportHelpers.OpenDBConnectionEx(objLib, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))

            End If

            ' If the connection did not open, nothing is inserted and nothing is closed; the
            ' earlier delete still stands.
            If blnIsLibraryOpen = True Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    objRS = CreateObject("ADODB.Recordset")

                    ' The condition 1=2 matches no rows, so the recordset is empty but carries the
                    ' table's columns, and AddNew can append to it. The cursor is forward-only
                    ' with optimistic locking.
                    blnRSOpen = ReportHelpers.OpenRecordSet(objRS, "Select * from [tblSelectedBasicPermissions] where 1=2", objLib, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)

                Else
                    blnRSOpen = mGlob.OpenRecordsetEx(objLib, objRS, "Select * from [" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblSelectedBasicPermissions] where 1=2")

                End If

                ' The recordset is closed only inside this branch, because it was opened only if
                ' blnRSOpen is True.
                If blnRSOpen = True Then
                    For Each BasicPermission In BasicPermissions
                        ' This routine does not clear Err beforehand. A nonzero Err.Number already
                        ' present when the loop starts therefore skips every entry, whereas
                        ' SaveReportDetails calls Err.Clear first.
                        If Err.Number = 0 Then
                            ' Each entry becomes one row of TaskName and Name. For example, task
                            ' "T1" with entries "Read" and "Write" yields rows (T1, Read) and (T1,
                            ' Write). Duplicate entries give duplicate rows, and an empty
                            ' collection leaves the task with no rows.
                            objRS.AddNew

                            objRS("TaskName") = strTaskName

                            objRS("Name") = BasicPermission

                            objRS.Update

                        End If
                    Next

                    ' The close helper must match the open helper: CloseRecordset(objRS, True) for
                    ' the Access path, and CloseRecordsetEx for the recordset from
                    ' OpenRecordsetEx.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRS, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRS)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objLib)
                Else
                    ReportHelpers.CloseDBConnectionEx(objLib)
                End If
            End If

        Catch ex As Exception
            ' The exception is swallowed after logging, so callers get no sign that the save
            ' failed and cannot tell whether the old rows were already deleted.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SaveSelectedBasicPermissions")
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same delete, open, insert and close sequence as SaveSelectedBasicPermissions,
    ''' but uses the advanced permission table and the AdvancedPermissions collection.
    ''' </summary>
    Private Sub SaveSelectedAdvancedPermissions(ByVal strTaskName As String)

        Dim blnIsLibraryOpen As Boolean = False
        Dim objLib As Object = Nothing

        Dim objRS As Object = Nothing
        Dim blnRSOpen As Boolean = False

        Dim AdvancedPermission As String

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ReportHelpers.DeleteTableRows("tblSelectedAdvancedPermissions", StartupModule.GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                objLib = CreateObject("ADODB.Connection")

                blnIsLibraryOpen = ReportHelpers.OpenConnection(objLib, StartupModule.GObj_DataHandler.DbName("Power Search"))

            Else

                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblSelectedAdvancedPermissions]", StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                blnIsLibraryOpen = ReportHelpers.OpenDBConnectionEx(objLib, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))

            End If

            If blnIsLibraryOpen = True Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    objRS = CreateObject("ADODB.Recordset")

                    blnRSOpen = ReportHelpers.OpenRecordSet(objRS, "Select * from [tblSelectedAdvancedPermissions] where 1=2", objLib, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)

                Else
                    blnRSOpen = mGlob.OpenRecordsetEx(objLib, objRS, "Select * from [" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblSelectedAdvancedPermissions] where 1=2")

                End If

                If blnRSOpen = True Then
                    ' One row per entry, holding the task name and the entry, as in the basic
                    ' routine; a leftover nonzero Err.Number skips them all.
                    For Each AdvancedPermission In AdvancedPermissions
                        If Err.Number = 0 Then
                            objRS.AddNew

                            objRS("TaskName") = strTaskName

                            objRS("Name") = AdvancedPermission

                            objRS.Update

                        End If
                    Next

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRS, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRS)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objLib)
                Else
                    ReportHelpers.CloseDBConnectionEx(objLib)
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SaveSelectedAdvancedPermissions")
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same delete, open, insert and close sequence as the other permission routines,
    ''' but uses the common permission table and the CommonPermissions collection.
    ''' </summary>
    Private Sub SaveSelectedCommonPermissions(ByVal strTaskName As String)

        Dim blnIsLibraryOpen As Boolean = False
        Dim objLib As Object = Nothing

        Dim objRS As Object = Nothing
        Dim blnRSOpen As Boolean = False

        Dim CommoiPermission As String

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ReportHelpers.DeleteTableRows("tblSelectedCommonPermissions", StartupModule.GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                objLib = CreateObject("ADODB.Connection")

                blnIsLibraryOpen = ReportHelpers.OpenConnection(objLib, StartupModule.GObj_DataHandler.DbName("Power Search"))

            Else

                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblSelectedCommonPermissions]", StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                blnIsLibraryOpen = ReportHelpers.OpenDBConnectionEx(objLib, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))

            End If

            If blnIsLibraryOpen = True Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    objRS = CreateObject("ADODB.Recordset")

                    blnRSOpen = ReportHelpers.OpenRecordSet(objRS, "Select * from [tblSelectedCommonPermissions] where 1=2", objLib, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)

                Else
                    blnRSOpen = mGlob.OpenRecordsetEx(objLib, objRS, "Select * from [" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblSelectedCommonPermissions] where 1=2")

                End If

                If blnRSOpen = True Then
                    ' One row per entry of CommonPermissions, each tagged with strTaskName.
                    For Each CommoiPermission In CommonPermissions
                        If Err.Number = 0 Then
                            objRS.AddNew

                            objRS("TaskName") = strTaskName

                            objRS("Name") = CommoiPermission

                            objRS.Update

                        End If
                    Next

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRS, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRS)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objLib)
                Else
                    ReportHelpers.CloseDBConnectionEx(objLib)
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SaveSelectedCommonPermissions")
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the single tblSearchReports row for strTaskName with the settings passed in.
    ''' Despite its prefix, strInheritanceMode is an Integer and is stored as given. IsBasic and
    ''' ReportType are stored as the strings passed.
    ''' </summary>
    Private Sub SaveReportDetails(ByVal strTaskName As String,
                                  ByVal strDescription As String,
                                  ByVal strType As String,
                                  ByVal strInheritanceMode As Integer,
                                  ByVal Userprofile As String,
                                  ByVal blnIsUser As Boolean,
                                  ByVal blnIsLocalGroup As Boolean,
                                  ByVal blnIsGlobalGroup As Boolean,
                                  ByVal ReportType As String,
                                  ByVal IsBasic As String)


        Dim blnIsLibraryOpen As Boolean = False
        Dim objLib As Object = Nothing

        Dim objRS As Object = Nothing
        Dim blnRSOpen As Boolean = False

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' The old report row is removed before the connection opens, so a failed open
                ' leaves the task without a report row.
                ReportHelpers.DeleteTableRows("tblSearchReports", StartupModule.GObj_DataHandler.DbName("Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                objLib = CreateObject("ADODB.Connection")

                blnIsLibraryOpen = ReportHelpers.OpenConnection(objLib, StartupModule.GObj_DataHandler.DbName("Power Search"))

            Else

                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblSearchReports]", StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                blnIsLibraryOpen = ReportHelpers.OpenDBConnectionEx(objLib, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))

            End If

            If blnIsLibraryOpen = True Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    objRS = CreateObject("ADODB.Recordset")

                    blnRSOpen = ReportHelpers.OpenRecordSet(objRS, "Select * from [tblSearchReports] where 1=2", objLib, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)

                Else
                    blnRSOpen = mGlob.OpenRecordsetEx(objLib, objRS, "Select * from [" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblSearchReports] where 1=2")

                End If

                If blnRSOpen = True Then
                    ' Clearing Err immediately before the check means the following test always
                    ' passes, so exactly one row is added whenever the recordset opened.
                    Err.Clear()

                    If Err.Number = 0 Then
                        objRS.AddNew

                        objRS("TaskName") = strTaskName

                        objRS("Description") = strDescription

                        objRS("TYPE") = strType

                        ' Field names containing spaces, such as "Inheritance Mode", work here
                        ' because they are looked up by string.
                        objRS("Inheritance Mode") = strInheritanceMode

                        objRS("UserProfile") = Userprofile

                        ' Each Boolean is stored as "Y" or "N". For example, blnIsUser True and
                        ' blnIsLocalGroup False give User "Y" and LocalGroup "N".
                        objRS("User") = IIf(blnIsUser, "Y", "N")

                        objRS("LocalGroup") = IIf(blnIsLocalGroup, "Y", "N")

                        objRS("GlobalGroup") = IIf(blnIsGlobalGroup, "Y", "N")

                        objRS("ReportType") = ReportType

                        objRS("IsBasic") = IsBasic

                        objRS.Update

                    End If

                    ' The close helper is chosen by back end, as in the permission routines.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRS, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRS)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objLib)
                Else
                    ReportHelpers.CloseDBConnectionEx(objLib)
                End If
            End If

        Catch ex As Exception
            ' The error is logged and not rethrown.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SaveReportDetails")
        End Try

    End Sub

    ''' <summary>
    ''' Always targets the SQL table at strDBFullPath, whatever BackEndDatabase is. The ByRef flags
    ''' and Customfields are only read, never assigned. Uses On Error GoTo rather than Try so that
    ''' the cleanup at L0 runs on both the normal and the error path.
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptionsSQLForSearch(ByVal strTaskName As String,
                                                                   ByVal strDBFullPath As String,
                                                                   ByVal strReportID As String,
                                                                   ByRef blnHideIdenticalPermissions As Boolean,
                                                                   ByRef IncludeFiles As Boolean,
                                                                   ByRef blnExactPermissions As Boolean,
                                                                   ByRef Customfields As String,
                                                                   Optional Exact As Boolean = False,
                                                                   Optional NotExact As Boolean = False)

        On Error GoTo L1

        Dim objLib As Object = Nothing
        Dim objRS As Object = Nothing
        Dim strHideIdenticalPermissions As String
        Dim strIncludeFiles As String
        Dim strExactPermissions As String
        Dim strExact As String
        Dim strNotExact As String

        strIncludeFiles = String.Empty
        strExactPermissions = String.Empty
        strHideIdenticalPermissions = String.Empty
        strExact = String.Empty

        ' If the path or the report ID is empty, nothing happens at all, not even the delete. The
        ' task name itself is not checked.
        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDBFullPath) = False And NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strReportID) = False Then

            ' Removes the task's earlier options row so that the insert below replaces it.
            ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblFolderPermReportLevelOptions]", strDBFullPath, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

            If ReportHelpers.OpenDBConnectionEx(objLib, strDBFullPath) = True Then

                If mGlob.OpenRecordsetEx(objLib, objRS, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName & "PowerSearchtblFolderPermReportLevelOptions] WHERE 1=2") = True Then

                    ' Each flag is turned into "Y" or "N". With the optional arguments omitted,
                    ' Exact and NotExact default to False and are stored as "N".
                    strHideIdenticalPermissions = IIf(blnHideIdenticalPermissions = True, "Y", "N")
                    strIncludeFiles = IIf(IncludeFiles = True, "Y", "N")
                    strExactPermissions = IIf(blnExactPermissions = True, "Y", "N")
                    strExact = IIf(Exact = True, "Y", "N")
                    strNotExact = IIf(NotExact = True, "Y", "N")

                    ' A single row holds the task name, the report ID, the five flags and
                    ' Customfields as passed.
                    objRS.AddNew()
                    objRS("TaskName").Value = strTaskName
                    objRS("ReportID").Value = strReportID
                    objRS("Hide Identical Permissions").Value = strHideIdenticalPermissions
                    objRS("Include Files").Value = strIncludeFiles
                    objRS("Show Exact Permissions").Value = strExactPermissions
                    objRS("Exact").value = strExact
                    objRS("Not Exact").value = strNotExact
                    objRS("CustomFields").value = Customfields
                    objRS.Update()
                    ' The L0 block below runs after this normal path too. It closes objRS and
                    ' objLib again whenever they are not Nothing.
                    ReportHelpers.CloseRecordsetEx(objRS)
                End If
                ReportHelpers.CloseDBConnectionEx(objLib)
            End If
        End If

' Reached by falling through on success and by Resume L0 after an error, so the close helpers run
' whether or not the insert finished.
L0:
        If objRS Is Nothing = False Then
            ReportHelpers.CloseRecordsetEx(objRS)
        End If

        If objLib Is Nothing = False Then
            ReportHelpers.CloseDBConnectionEx(objLib)
        End If

        Exit Sub

' Logs the current Err values for this routine before cleanup.
L1:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SaveFolderPermBuiltinReportLevelOptionsSQLForSearch")
        ' Resume clears the error and continues at L0, so an open recordset or connection is still
        ' closed, and the caller sees no error.
        Resume L0

    End Sub

End Class
End Namespace
