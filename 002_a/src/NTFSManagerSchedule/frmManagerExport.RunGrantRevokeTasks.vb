' Runs scheduled grant and revoke permission tasks and exports a report for each record of
' objADORecordsetExport. Each Run method builds one timestamped folder under the task folder
' before its loop, so all reports of a run land together. For each record it sets the file name,
' path and format on objExport, appends to a TaskStatus.txt log through ValidatorInfo, and calls
' the matching Collect method. A Collect method clears the grid, prepares the backend tables, runs
' a fixed series of collection steps, then prepares the report from the current record. After the
' loop the run deletes .dat files and drops the task SQL tables.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Namespace NTFSManagerSchedule
Partial Friend Class frmManagerExport
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Advanced once after each collection step, so it moves 12 times per revoke report and 7 times
    ''' per grant report.
    ''' </summary>
    Private objProgressBar As NTFSManagerSchedule.FennodexProgressControl 'used for progress bar


    Private Sub RunRevokePermissionsTask()
        ' Any runtime error skips to the next statement, so a failed step, such as opening the
        ' log, does not stop the loop.
        On Error Resume Next
        Dim Lobj_NTFSPermission As NTFSManagerAnalyser.PermissionAnalyser
        Dim Lstr_TaskFolder As String

        Lobj_NTFSPermission = New NTFSManagerAnalyser.PermissionAnalyser()
        With objExport
            ' Read before the loop, so every record uses the first record's Export Path. For
            ' example, "D:\Reports" with task "Weekly" gives "D:\Reports\Weekly".
            Lstr_TaskFolder = CStr(objADORecordsetExport("Export Path").value & "\" & Me.strTaskName)
            ' MkDir raises an error when the folder already exists, and Err.Clear discards that
            ' error.
            MkDir(Lstr_TaskFolder)
            Err.Clear()
            ' Colons in the time are not valid in Windows folder names, so a time of 14:05:09
            ' becomes "14.05.09" after the formatted date.
            .Gstr_ExportPath = Lstr_TaskFolder & "\" & Format(Today(), "yyyy-MM-dd") & " " & Replace(TimeOfDay, ":", ".")

            ' CreateDirectory also creates any missing parent folders.
            If Directory.Exists(.Gstr_ExportPath) = False Then
                Directory.CreateDirectory(.Gstr_ExportPath)
            End If
            ' Every record of objADORecordsetExport is one report. All reports in a run share the dated folder set
            ' above.
            While Not objADORecordsetExport.EOF
                ' A fresh analyser is made for each record only to turn the Report Name into a
                ' file name. The connection settings are copied into ADConnectionManager before it
                ' is used.
                Lobj_NTFSPermission = New NTFSManagerAnalyser.PermissionAnalyser()
                Lobj_NTFSPermission.GObj_DataHandler = objExport
                ADConnectionManager.BackEndDatabase = BackEndDatabase
                ADConnectionManager.SQLServerName = SQLServerName
                ADConnectionManager.SQLServerUserName = SQLServerUserName
                ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
                ADConnectionManager.CurrentAuthMode = CurrentAuthMode
                .GStr_FileName = Lobj_NTFSPermission.GetReportName(objADORecordsetExport("Report Name").value)
                Lobj_NTFSPermission = Nothing
                ' The trailing backslash lets TaskStatus.txt and the "*.dat" mask be appended
                ' directly.
                .GStr_Path = .Gstr_ExportPath & "\"
                .Gstr_ExportFormat = objADORecordsetExport("Export Format").value

                ValidatorInfo = New ValidatorStreamInfo()
                ' Append mode is set to True, so every record adds to the same TaskStatus.txt
                ' instead of overwriting it.
                ValidatorInfo.OpenStream = New StreamWriter(.GStr_Path & "TaskStatus.txt", True)
                InitTaskLog(.GStr_Path & "TaskStatus.txt", ValidatorInfo.OpenStream)
                ValidatorInfo.OpenStream.WriteLine("Task Name: " & Me.strTaskName)
                ' The start time is kept as a string on ValidatorInfo, alongside the end time
                ' written after the collection.
                ValidatorInfo.TaskStartTime = DateTime.Now.ToLocalTime().ToString()
                ValidatorInfo.OpenStream.WriteLine("Started at: " & ValidatorInfo.TaskStartTime)
                ValidatorInfo.OpenStream.WriteLine()

                'Call the function
                CollectManagerRevokePermissionsData()

                ValidatorInfo.TaskEndTime = DateTime.Now.ToLocalTime().ToString()
                ValidatorInfo.OpenStream.WriteLine("Ended at: " & ValidatorInfo.TaskEndTime)
                ValidatorInfo.OpenStream.WriteLine("Total Time Elapsed: " & ValidatorInfo.GetTotalTimeElapsed())
                ' The stream is flushed and closed before the next record, so the next
                ' StreamWriter can reopen the same file.
                ValidatorInfo.OpenStream.Flush()
                ValidatorInfo.OpenStream.Close()

                ' Without MoveNext the While loop would never reach EOF.
                objADORecordsetExport.MoveNext()

            End While
            ' All records share one path, so this clears the .dat files of the whole run. If no
            ' file matches, Kill raises an error that Resume Next skips.
            Kill(.GStr_Path + "*.dat")

            ' The task SQL tables are dropped only once, after every report of the run is done.
            Me.DropTaskSQLTables_test(objExport.SingleSQLDbName("."))
        End With


    End Sub


    ''' <summary>
    ''' Works on the current record of objADORecordsetExport and on Gstr_ExportPath, both set by
    ''' RunRevokePermissionsTask before each call.
    ''' </summary>
    Public Sub CollectManagerRevokePermissionsData()
        On Error Resume Next
        Dim Lstr_Resource As String
        Dim Lobj_NTFSPermission As NTFSManagerAnalyser.PermissionAnalyser
        Dim itr As Integer

        Lstr_Resource = ""
        'Clear the grid values
        With objExport

            With .GFrm
                ' Setting ColumnCount to 0 empties the grid left by the previous report.
                .Grd1.ColumnCount = 0
            End With

            .GStr_Resource = "Permission Manager"

            ' Copies the dated export folder into ReportExportPath for the report preparation
            ' step.
            ReportExportPath = .Gstr_ExportPath

            Me.txtStatus.Text = "Collecting permissions settings..."
            ' Refresh repaints the form so the status text appears before the long collection
            ' steps start.
            Me.Refresh()
            Lobj_NTFSPermission = New NTFSManagerAnalyser.PermissionAnalyser()
            Lobj_NTFSPermission.GObj_DataHandler = objExport
            ADConnectionManager.BackEndDatabase = BackEndDatabase
            ADConnectionManager.SQLServerName = SQLServerName
            ADConnectionManager.SQLServerUserName = SQLServerUserName
            ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
            ADConnectionManager.CurrentAuthMode = CurrentAuthMode


            ' With an Access backend, CheckDb runs once, then CheckDbWithCount runs for itr 1
            ' through 12 (11 + 1). With a SQL backend, tables are checked under the current table
            ' timestamp.
            If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                objExport.CheckDb("Permission Manager")
                For itr = 1 To 11 + 1
                    objExport.CheckDbWithCount("Permission Manager", itr)
                Next
            Else
                objExport.CheckScheduleSQLDB("Permission Manager", objExport.Gstr_TableTimeStamp)
            End If

            ' The steps run in this fixed order, each followed by one progress increment.
            Add_RevokePermissions()

            objProgressBar.Increment()
            CopyRevokeManagerAccounts()
            objProgressBar.Increment()
            Add_RevokeOrphanedSID()
            objProgressBar.Increment()
            Add_RevokeSharedFoldersList()
            objProgressBar.Increment()

            Add_RevokeFolderLevels()
            objProgressBar.Increment()
            Add_RevokeFldrSearch()
            objProgressBar.Increment()

            Add_RevokeOptions()
            objProgressBar.Increment()

            Add_RevokeAceTypes()
            objProgressBar.Increment()

            Add_ReplaceAceTypes()
            objProgressBar.Increment()

            Add_ReplaceApplyontoOption()
            objProgressBar.Increment()

            Add_ReplaceSelectedEntries()
            objProgressBar.Increment()

            Me.txtStatus.Text = "Collecting permissions..."
            Me.Refresh()
            ' IIf evaluates both branches, so DbName and SingleSQLDbName are both called whatever
            ' the backend; only the matching result is passed. The call also passes the record's
            ' Report Name and Export fields, the task name and the table timestamp.
            Me.PrepareRevokeFolderPermissionsReportEx(objADORecordsetExport("Report Name").Value, Me.strTaskName, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, objExport.DbName("Permission Manager"), objExport.SingleSQLDbName("Permission Manager")), objExport.Gstr_TableTimeStamp, objADORecordsetExport("Export").value)
            objProgressBar.Increment()
            ' GStr_Tab gets the same resolved report name that the caller put in GStr_FileName.
            .GStr_Tab = Lobj_NTFSPermission.GetReportName(objADORecordsetExport("Report Name").value)
            Lobj_NTFSPermission = Nothing

        End With

    End Sub
    ''' <summary>
    ''' Follows the same per-record loop as RunRevokePermissionsTask, but also brings the form to
    ''' the front before processing.
    ''' </summary>
    Private Sub RunGrantPermissionsTask()
        On Error Resume Next
        Dim Lobj_NTFSPermission As NTFSManagerAnalyser.PermissionAnalyser
        Dim Lstr_TaskFolder As String

        Lobj_NTFSPermission = New NTFSManagerAnalyser.PermissionAnalyser()
        With objExport
            Lstr_TaskFolder = CStr(objADORecordsetExport("Export Path").value & "\" & Me.strTaskName)
            MkDir(Lstr_TaskFolder)
            Err.Clear()
            .Gstr_ExportPath = Lstr_TaskFolder & "\" & Format(Today(), "yyyy-MM-dd") & " " & Replace(TimeOfDay, ":", ".")
            ' Shows, repaints and raises the form so status updates are visible during the run.
            Me.Show()
            Me.Refresh()
            Me.BringToFront()

            If Directory.Exists(.Gstr_ExportPath) = False Then
                Directory.CreateDirectory(.Gstr_ExportPath)
            End If
            While Not objADORecordsetExport.EOF
                Lobj_NTFSPermission = New NTFSManagerAnalyser.PermissionAnalyser()
                Lobj_NTFSPermission.GObj_DataHandler = objExport
                ADConnectionManager.BackEndDatabase = BackEndDatabase
                ADConnectionManager.SQLServerName = SQLServerName
                ADConnectionManager.SQLServerUserName = SQLServerUserName
                ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
                ADConnectionManager.CurrentAuthMode = CurrentAuthMode
                .GStr_FileName = Lobj_NTFSPermission.GetReportName(objADORecordsetExport("Report Name").value)
                Lobj_NTFSPermission = Nothing
                .GStr_Path = .Gstr_ExportPath & "\"
                .Gstr_ExportFormat = objADORecordsetExport("Export Format").value

                ValidatorInfo = New ValidatorStreamInfo()
                ' Append mode keeps every grant report's log entries in one TaskStatus.txt.
                ValidatorInfo.OpenStream = New StreamWriter(.GStr_Path & "TaskStatus.txt", True)
                InitTaskLog(.GStr_Path & "TaskStatus.txt", ValidatorInfo.OpenStream)
                ValidatorInfo.OpenStream.WriteLine("Task Name: " & Me.strTaskName)
                ValidatorInfo.TaskStartTime = DateTime.Now.ToLocalTime().ToString()
                ValidatorInfo.OpenStream.WriteLine("Started at: " & ValidatorInfo.TaskStartTime)
                ValidatorInfo.OpenStream.WriteLine()


                'Call the function
                CollectManagerGrantPermissionsData()

                ValidatorInfo.TaskEndTime = DateTime.Now.ToLocalTime().ToString()
                ValidatorInfo.OpenStream.WriteLine("Ended at: " & ValidatorInfo.TaskEndTime)
                ValidatorInfo.OpenStream.WriteLine("Total Time Elapsed: " & ValidatorInfo.GetTotalTimeElapsed())
                ValidatorInfo.OpenStream.Flush()
                ' Closed before MoveNext so the next record can reopen the log.
                ValidatorInfo.OpenStream.Close()

                objADORecordsetExport.MoveNext()

            End While
            ' Removes the run's .dat files from the shared export folder. A missing match is
            ' ignored through Resume Next.
            Kill(.GStr_Path + "*.dat")

            Me.DropTaskSQLTables_test(objExport.SingleSQLDbName("."))
        End With


    End Sub

    ''' <summary>
    ''' Mirrors CollectManagerRevokePermissionsData but runs six grant steps, ending with
    ''' ApplyRules, before preparing the report.
    ''' </summary>
    Public Sub CollectManagerGrantPermissionsData()
        On Error Resume Next
        Dim Lstr_Resource As String
        Dim Lobj_NTFSPermission As NTFSManagerAnalyser.PermissionAnalyser
        Dim itr As Integer

        Lstr_Resource = ""
        'Clear the grid values
        With objExport

            With .GFrm
                .Grd1.ColumnCount = 0
            End With

            .GStr_Resource = "Permission Manager"

            ReportExportPath = .Gstr_ExportPath

            Me.txtStatus.Text = "Collecting permissions settings..."
            Me.Refresh()
            Lobj_NTFSPermission = New NTFSManagerAnalyser.PermissionAnalyser()
            Lobj_NTFSPermission.GObj_DataHandler = objExport
            ADConnectionManager.BackEndDatabase = BackEndDatabase
            ADConnectionManager.SQLServerName = SQLServerName
            ADConnectionManager.SQLServerUserName = SQLServerUserName
            ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
            ADConnectionManager.CurrentAuthMode = CurrentAuthMode


            ' Uses the same backend check as the revoke path: Access runs CheckDb plus 12 counted
            ' checks, while SQL checks tables under the table timestamp.
            If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                objExport.CheckDb("Permission Manager")
                For itr = 1 To 11 + 1
                    objExport.CheckDbWithCount("Permission Manager", itr)
                Next
            Else
                objExport.CheckScheduleSQLDB("Permission Manager", objExport.Gstr_TableTimeStamp)
            End If

            Add_ManagerPermissions()
            objProgressBar.Increment()

            CopyManagerAccounts()
            objProgressBar.Increment()

            Add_ManagerAceTypes()
            objProgressBar.Increment()

            Add_ManagerSharedFoldersList()
            objProgressBar.Increment()

            Add_ManagerApplyontoOption()
            objProgressBar.Increment()

            ' ApplyRules runs after the other five steps have added their data, just before the
            ' report is prepared.
            ApplyRules()
            objProgressBar.Increment()

            Me.txtStatus.Text = "Collecting permissions..."
            Me.Refresh()

            ' Both IIf branches are evaluated here too. The database name passed depends on
            ' BackEndDatabase.
            Me.PrepareGrantFolderPermissionsReportEx(objADORecordsetExport("Report Name").Value, Me.strTaskName, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, objExport.DbName("Permission Manager"), objExport.SingleSQLDbName("Permission Manager")), objExport.Gstr_TableTimeStamp, objADORecordsetExport("Export").value)
            objProgressBar.Increment()
            .GStr_Tab = Lobj_NTFSPermission.GetReportName(objADORecordsetExport("Report Name").value)
            Lobj_NTFSPermission = Nothing

        End With

    End Sub

End Class
End Namespace
