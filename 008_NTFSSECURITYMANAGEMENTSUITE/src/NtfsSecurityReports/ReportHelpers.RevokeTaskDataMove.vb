' Moves a scheduled task's saved report and revoke data between the manager info store and the
' temporary schedule store, in either direction. It resolves database names for the active
' backend, with the direction deciding which store is the source. Helpers then copy the rows that
' match the task name. For MS Access two helpers run in sequence; for SQL a single helper does the
' whole move.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.PowerPacks
Imports Pelvera.DirectoryServices
Imports System.DirectoryServices
Imports System.Windows.Forms.DataGridView
Imports Pelvera.Windows.Application

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' A strMoveDataTo of "Temp" moves data into the temporary schedule store; any other value
    ''' moves it back to the manager info store.
    ''' </summary>
    Public Sub MoveDataForRevokeTask(ByVal strMoveDataTo As String, ByRef ScheduledTaskInfo As ScheduledTaskInfo2)

        'Moves data between TempScheduled db and ManagerInfodb
        'If modalscheduler Is showed For Existing Scheduled Task, then all its related Data Is moved To TempScheduleInfo DB And finally
        'when Modalscheduler Is rejected, related data gets moved back To ManagerInfo DB.
        Dim strManagerInfoDbName As String = Nothing
        Dim strTempScheduleInfoDbName As String = Nothing
        ' Resource names stay empty unless the backend is SQL and the direction is "Temp", so a
        ' move back passes empty strings to the SQL helper.
        Dim strManagerInfoResName As String = Nothing
        Dim strTempScheduleInfoResName As String = Nothing
        Dim objConnection As Object = Nothing

        Dim strTaskName As String
        Dim blnHasCustomData As Boolean
        Dim blnGrantPermissionsTask As Boolean
        Dim blnRemovePermissionTask As Boolean

        strManagerInfoResName = String.Empty
        strTempScheduleInfoResName = String.Empty

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' The variables name roles, not stores: strManagerInfoDbName always holds the source
            ' and strTempScheduleInfoDbName the destination. For example, on a move back
            ' strManagerInfoDbName holds the TempScheduleInfo name.
            If strMoveDataTo = "Temp" Then
                strManagerInfoDbName = Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB)
                strTempScheduleInfoDbName = Gobj_Manager_DataHandler.DbName("TempScheduleInfo")
            Else
                strManagerInfoDbName = Gobj_Manager_DataHandler.DbName("TempScheduleInfo")
                strTempScheduleInfoDbName = Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB)
            End If
        Else
            If strMoveDataTo = "Temp" Then
                ' On SQL, both names are resolved with SingleSQLDbName instead of the Access
                ' DbName lookup.
                strManagerInfoDbName = Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB)
                strManagerInfoResName = Gobj_Manager_DataHandler.GetTableResName(MANAGER_INFO_DB)
                strTempScheduleInfoDbName = Gobj_Manager_DataHandler.SingleSQLDbName("TempScheduleInfo")
                strTempScheduleInfoResName = Gobj_Manager_DataHandler.GetTableResName("TempScheduleInfo")
            Else
                strManagerInfoDbName = Gobj_Manager_DataHandler.SingleSQLDbName("TempScheduleInfo")
                strTempScheduleInfoDbName = Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB)
            End If

        End If

        ' The task name is the key every helper below uses to select the rows to move.
        strTaskName = ScheduledTaskInfo.TaskName
        blnHasCustomData = ScheduledTaskInfo.HasCustomData

        If ScheduledTaskInfo.ScheduledPermissionCategory = PermissionCategory.PERMISSIONS_GRANT_PERMISSIONS Then
            blnGrantPermissionsTask = True
            blnRemovePermissionTask = False
        End If
        If ScheduledTaskInfo.ScheduledPermissionCategory = PermissionCategory.PERMISSIONS_REVOKE_PERMISSIONS Then
            blnGrantPermissionsTask = False
            blnRemovePermissionTask = True
        End If

        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' For Access, report rows are copied first. WriteRevokeTaskRecords then runs with
            ' flags saying whether the task's reports need a user list or a share list selection.
            CopyScheduledReportRows(strMoveDataTo, strManagerInfoDbName, strTempScheduleInfoDbName, strTaskName)
        Else
            MoveExportInfoOfPermissionsForTaskSQL(strMoveDataTo, strManagerInfoDbName, strTempScheduleInfoDbName, strManagerInfoResName, strTempScheduleInfoResName, strTaskName)
        End If

        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            WriteRevokeTaskRecords(strMoveDataTo, strManagerInfoDbName, strTempScheduleInfoDbName, strTaskName, ScheduledTaskInfo.HasReportRequiringUsersListSelection, ScheduledTaskInfo.HasReportRequiringSharesListSelection)
        Else
            'Nothing(for sql) as child data tables are linking 
        End If

        ' The default cursor comes back only if the helpers above return normally.
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
    End Sub

End Module
End Namespace
