' Copies one scheduled task's stored data between the main manager database and the temporary
' schedule database, in the direction named by the first argument. It resolves a pair of database
' names for the active backend (Access or single SQL) and swaps their roles by direction. It then
' derives scan-kind flags from the task's type and report category. Those flags decide which
' per-backend helpers run, in a fixed order: export info, task settings, and then, for
' non-standard tasks only, criteria, custom data and permissions-report settings. The wait cursor
' is shown while this runs.
Imports NtfsSecurityReports.StartupModule
Imports NtfsSecurityReports.ReportWizardForm
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.Data.SqlClient
Namespace NtfsSecurityReports
Partial Module ReportHelpers
    Public Sub MoveDataForTaskEx(ByVal strMoveDataTo As String, ByRef ScheduledTaskInfo As TaskSettings)
        Dim blnIsStandardTask As Boolean, blnPermissionsScan As Boolean, blnDomainUserScan As Boolean, blnSecurityVulnerabilities As Boolean
        Dim blnSuccess As Object = Nothing, strDefaultDB As String, strTempDB As String
        Dim strSingleSQLDefaultTable As String = String.Empty, strSingleSQLTempTable As String = String.Empty

        strSingleSQLDefaultTable = String.Empty
        strSingleSQLTempTable = String.Empty

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            ' Only the exact string "Temp" makes the manager database the first of the pair; any
            ' other value, including empty or differently cased text, swaps the two.
            If (strMoveDataTo = "Temp") Then
                strDefaultDB = StartupModule.GObj_DataHandler.DbName(MANAGER_INFO_DB)
                strTempDB = StartupModule.GObj_DataHandler.DbName("TempScheduleInfo")
            Else
                strDefaultDB = StartupModule.GObj_DataHandler.DbName("TempScheduleInfo")
                strTempDB = StartupModule.GObj_DataHandler.DbName(MANAGER_INFO_DB)
            End If
        Else
            If (strMoveDataTo = "Temp") Then
                strDefaultDB = StartupModule.GObj_DataHandler.SingleSQLDbName(MANAGER_INFO_DB)
                ' Table names are resolved only in this branch; in the reverse SQL branch both
                ' stay empty and are passed on that way to the SQL helpers.
                strSingleSQLDefaultTable = StartupModule.GObj_DataHandler.GetTableResName(MANAGER_INFO_DB)
                strTempDB = StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
                strSingleSQLTempTable = StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            Else
                strDefaultDB = StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
                strTempDB = StartupModule.GObj_DataHandler.SingleSQLDbName(MANAGER_INFO_DB)
            End If
        End If

        Dim strTaskName As String = ScheduledTaskInfo.TaskName
        Dim blnHasCustomScheduleData As Boolean = ScheduledTaskInfo.HasCustomData

        ' The flags are set by successive independent checks, so a later match overrides an
        ' earlier one. For example, a standard task whose category is permissions reports ends
        ' with blnIsStandardTask and blnPermissionsScan both True.
        If (ScheduledTaskInfo.TaskType = TaskKind.TaskTypeStandard) Then
            blnIsStandardTask = True
            blnPermissionsScan = False
            blnDomainUserScan = False
        End If

        If (ScheduledTaskInfo.ScheduledReportCategory = ReportWizardForm.ReportCategories.BuiltinReportCategory_PERMISSIONS_REPORTS) Then
            blnPermissionsScan = True
            blnDomainUserScan = False
        End If

        ' Domain-user scans do not clear blnPermissionsScan, but the two categories are tested
        ' against one value, so at most one of these two blocks runs.
        If (ScheduledTaskInfo.ScheduledReportCategory = ReportWizardForm.ReportCategories.BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS) Then
            blnDomainUserScan = True
        End If

        ' This check runs last so it wins: a security-vulnerabilities task with the domain-user
        ' category first gets blnDomainUserScan True, which is then reset to False here.
        If (ScheduledTaskInfo.TaskType = TaskKind.TaskTypeSecurityVulnerabilities) Then
            blnIsStandardTask = False
            blnPermissionsScan = False
            blnDomainUserScan = False
            blnSecurityVulnerabilities = True
        End If

        ' #################### Moving Schedule Info from Old Database to New Empty temp Database #################### 

        If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            ' Export info is moved for every task. The Access and SQL helpers differ only in that
            ' the SQL one also takes the resolved table names.
            MoveExportInfoOfReportsForTask(strMoveDataTo, strDefaultDB, strTempDB, blnIsStandardTask, strTaskName)
        Else
            MoveExportInfoForTask(strMoveDataTo, strDefaultDB, strTempDB, blnIsStandardTask, strSingleSQLDefaultTable, strSingleSQLTempTable, strTaskName)
        End If


        ' ################### Moving Schedule report Info from Old Database to New Empty temp Database ####################

        If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            ' Task settings also move for every task; the scan flags tell the helper which kind of
            ' task record it is handling.
            SaveTaskSettings(strMoveDataTo, strDefaultDB, strTempDB, blnIsStandardTask, strTaskName, blnPermissionsScan, blnDomainUserScan, blnSecurityVulnerabilities)
        Else
            SaveTaskRecords(strMoveDataTo, strDefaultDB, strTempDB, blnIsStandardTask, strSingleSQLDefaultTable, strSingleSQLTempTable, strTaskName, blnPermissionsScan, blnDomainUserScan, blnSecurityVulnerabilities)
        End If

        ' ################### Moving Schedule report Info from Old Database to New Empty temp Database ####################

        If (blnIsStandardTask = False) Then

            ' Criteria info is skipped for security-vulnerabilities tasks, but the later steps
            ' still run for them.
            If (blnSecurityVulnerabilities = False) Then
                If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    MoveCriteriaInfoOfReportsForTask(strMoveDataTo, strDefaultDB, strTempDB, strTaskName)
                Else
                    MoveCriteriaInfoOfReportsForTask2(strMoveDataTo, strDefaultDB, strTempDB, strTaskName)
                End If
            End If
            ' Custom schedule data is moved only when the task reports having some. These helpers
            ' take no task name.
            If (blnHasCustomScheduleData = True) Then
                If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    MoveCustomDataForTask(strMoveDataTo, strDefaultDB, strTempDB)
                Else
                    MoveCustomDataForTask2(strMoveDataTo, strDefaultDB, strTempDB)
                End If
            End If

            ' Permissions-report settings move for every non-standard task. The three selection
            ' options come straight from the task object, not from the flags derived above.
            If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                MoveSettingsInfoOfPermissionsReportForTask(strMoveDataTo, strDefaultDB, strTempDB, strTaskName, ScheduledTaskInfo.HasReportRequiringUsersListSelection, ScheduledTaskInfo.HasReportRequiringSharesListSelection, ScheduledTaskInfo.HasReportRequiringSpecificFolderLevelOption)
            Else
                MoveSettingsInfoOfPermissionsReportForTask2(strMoveDataTo, strDefaultDB, strTempDB, strTaskName, ScheduledTaskInfo.HasReportRequiringUsersListSelection, ScheduledTaskInfo.HasReportRequiringSharesListSelection, ScheduledTaskInfo.HasReportRequiringSpecificFolderLevelOption)
            End If
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

End Module
End Namespace
