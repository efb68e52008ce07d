Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Registers a Power Export task with the Task Scheduler (021's PelveraTaskScheduler): the
    ''' scheduled report runner (005, or strRunner, which reads the task name from its command line) under the
    ''' run-as account, on the schedule chosen on the wizard's schedule page. "Daily" and "Weekly"
    ''' keep their interval and days; the other kinds run once at the start time. A refusal is
    ''' logged and shown, and gives False.
    ''' </summary>
    Public Function SaveScheduledTask(ByVal strTaskName As String, ByVal strRunAs As String, ByVal strPassword As String, ByVal strScheduleType As String, ByVal dtStart As Date, ByVal iInterval As Integer, ByVal strWeekDays As String, Optional ByVal strRunner As String = mGlob.SCHEDULER_NAME) As Boolean
        Dim objTrigger As New PelveraTaskScheduler.ScheduleTrigger With {.EnableSchedule = True, .StartDateTime = dtStart, .DaysInterval = iInterval, .WeeksInterval = iInterval, .SelectedWeekDays = strWeekDays}
        Select Case strScheduleType
            Case "Daily" : objTrigger.ScheduleRunType = PelveraTaskScheduler.ScheduleTaskRunType.Daily
            Case "Weekly" : objTrigger.ScheduleRunType = PelveraTaskScheduler.ScheduleTaskRunType.Weekly
            Case Else : objTrigger.ScheduleRunType = PelveraTaskScheduler.ScheduleTaskRunType.Once
        End Select
        Dim objAction As New PelveraTaskScheduler.ScheduleTaskAction With {.ActionType = PelveraTaskScheduler.ScheduleTaskActionType.StartProgram, .ScheduleTaskRunnerAbsolutePath = Application.StartupPath & "\" & strRunner, .ScheduleTaskRunnerArguments = strTaskName}
        Dim objSettings As New PelveraTaskScheduler.ScheduleTaskSettings With {.ScheduleTaskName = strTaskName, .UserName = strRunAs, .Password = strPassword, .EnableSchedule = True, _
            .Triggers = New List(Of PelveraTaskScheduler.ScheduleTrigger) From {objTrigger}, .Actions = New List(Of PelveraTaskScheduler.ScheduleTaskAction) From {objAction}}
        Dim strError As String = String.Empty
        objSettings.SaveSettings(strError)
        If strError <> "" Then
            WriteToLog(0, strError, "NTFSSecurityManagementSuite-Main-frmPowerExport", "SaveScheduledTask")
            MsgBox("Unable to schedule the task " & Quotes(strTaskName) & ":" & vbNewLine & strError, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
        End If
        Return strError = ""
    End Function

    ''' <summary>The table's name in the task database given by name (prefixed on SQL Server).</summary>
    Public Function TaskTableName(ByVal strDbName As String, ByVal strTable As String) As String
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then Return "[" & strTable & "]"
        Return "[" & ADConnectionManager.GetSQLTablesName() & StartupModule.GObj_DataHandler.GetTableResName(strDbName) & strTable & "]"
    End Function

    Public Function OpenTaskConnection(ByVal strDbName As String, ByRef objConn As Object) As Boolean
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConn = CreateObject("ADODB.Connection")
            Return OpenConnection(objConn, StartupModule.GObj_DataHandler.DbName(strDbName))
        End If
        Return OpenDBConnectionEx(objConn, StartupModule.GObj_DataHandler.SingleSQLDbName(strDbName))
    End Function

    ''' <summary>Runs SQL on the open connection with its "?" placeholders bound to the values, in order.</summary>
    Public Function ExecuteTaskSQL(ByVal objConn As Object, ByVal strSQL As String, ByVal ParamArray values() As String) As Object
        Dim objCommand As Object = CreateObject("ADODB.Command")
        objCommand.ActiveConnection = objConn
        objCommand.CommandText = strSQL
        For Each strValue As String In values
            ' 202 is adVarWChar and 1 adParamInput; ADO needs a positive size.
            objCommand.Parameters.Append(objCommand.CreateParameter("", 202, 1, Math.Max(1, Len(strValue)), strValue))
        Next
        Return objCommand.Execute()
    End Function

    ''' <summary>An empty, writable recordset of the table for AddNew.</summary>
    Public Function OpenTaskTableForAdd(ByVal strDbName As String, ByVal strTable As String, ByVal objConn As Object, ByRef objRs As Object) As Boolean
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objRs = CreateObject("ADODB.Recordset")
            Return OpenRecordSet(objRs, "SELECT * FROM " & TaskTableName(strDbName, strTable) & " WHERE 1=2", objConn, CursorTypes.adOpenDynamic, LockTypes.adLockOptimistic)
        End If
        Return OpenRecordsetEx(objConn, objRs, "SELECT * FROM " & TaskTableName(strDbName, strTable) & " WHERE 1=2")
    End Function

    Public Sub CloseTaskTable(ByRef objConn As Object, ByRef objRs As Object)
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If objRs IsNot Nothing Then CloseRecordset(objRs, True)
            If objConn IsNot Nothing Then CloseConnection(objConn)
        Else
            If objRs IsNot Nothing Then CloseRecordsetEx(objRs)
            If objConn IsNot Nothing Then CloseDBConnectionEx(objConn)
        End If
    End Sub

    ''' <summary>
    ''' Writes one report of a Power Export task with its export, print and mail settings into
    ''' tblScheduledReports of the task database (TempScheduleInfo until the task is moved), as the
    ''' scheduled report runner, the wizard's LoadScheduledReport and LoadTaskReport read them back.
    ''' </summary>
    Public Sub SaveTaskReport(ByVal strTaskName As String, ByVal strReportID As String, ByVal strDisplayName As String, ByVal objExport As ExportSettings)
        Dim objConn As Object = Nothing, objRs As Object = Nothing
        If Not OpenTaskConnection("TempScheduleInfo", objConn) Then Exit Sub
        ExecuteTaskSQL(objConn, "DELETE FROM " & TaskTableName("TempScheduleInfo", "tblScheduledReports") & " WHERE [TaskName] = ? AND [Report Name] = ?", strTaskName, strReportID)
        If OpenTaskTableForAdd("TempScheduleInfo", "tblScheduledReports", objConn, objRs) Then
            objRs.AddNew()
            objRs("TaskName").Value = strTaskName
            objRs("Report Name").Value = strReportID
            objRs("Export").Value = IIf(objExport.ExportReport, "Y", "N")
            objRs("Export Path").Value = objExport.ExportPath
            objRs("Export Format").Value = objExport.ExportFormat
            objRs("Print").Value = IIf(objExport.PrintReport, "Y", "N")
            ' No printer is kept as empty text: the move between the task stores quotes it as text.
            objRs("Printer").Value = objExport.PrinterName & ""
            objRs("File Name").Value = objExport.FileName & ""
            objRs("Report Title").Value = objExport.ReportTitle & ""
            objRs("Email").Value = IIf(objExport.EmailReport, "Y", "N")
            objRs("Email Format").Value = objExport.EmailFormat
            objRs("To Address").Value = objExport.SentAddress
            objRs("From Address").Value = objExport.FromAddress
            objRs("Mail Subject").Value = objExport.MailSubject
            objRs("Mail Body").Value = objExport.MailBody
            objRs("SMTP Server").Value = objExport.SMTPServer
            objRs("Is Zip").Value = IIf(objExport.ISZIP, "Y", "N")
            objRs("Display Name").Value = strDisplayName
            objRs.Update()
        End If
        CloseTaskTable(objConn, objRs)
    End Sub

    ''' <summary>The export, print and mail settings SaveTaskReport wrote for a report of the task, for its edit.</summary>
    Public Sub LoadTaskReport(ByVal strTaskName As String, ByVal strReportID As String, ByVal objExport As ExportSettings)
        Dim objConn As Object = Nothing, objRs As Object = Nothing
        If OpenTaskConnection("TempScheduleInfo", objConn) Then
            objRs = ExecuteTaskSQL(objConn, "SELECT * FROM " & TaskTableName("TempScheduleInfo", "tblScheduledReports") & " WHERE [TaskName] = ? AND [Report Name] = ?", strTaskName, strReportID)
            If Not objRs.EOF Then
                objExport.ExportReport = (ValueOrDefault(objRs("Export").Value) = "Y")
                objExport.ExportPath = ValueOrDefault(objRs("Export Path").Value)
                objExport.ExportFormat = ValueOrDefault(objRs("Export Format").Value)
                objExport.PrintReport = (ValueOrDefault(objRs("Print").Value) = "Y")
                objExport.PrinterName = ValueOrDefault(objRs("Printer").Value)
                objExport.FileName = ValueOrDefault(objRs("File Name").Value)
                objExport.ReportTitle = ValueOrDefault(objRs("Report Title").Value)
                objExport.EmailReport = (ValueOrDefault(objRs("Email").Value) = "Y")
                objExport.EmailFormat = ValueOrDefault(objRs("Email Format").Value)
                objExport.SentAddress = ValueOrDefault(objRs("To Address").Value)
                objExport.FromAddress = ValueOrDefault(objRs("From Address").Value)
                objExport.MailSubject = ValueOrDefault(objRs("Mail Subject").Value)
                objExport.MailBody = ValueOrDefault(objRs("Mail Body").Value)
                objExport.SMTPServer = ValueOrDefault(objRs("SMTP Server").Value)
                objExport.ISZIP = (ValueOrDefault(objRs("Is Zip").Value) = "Y")
            End If
        End If
        CloseTaskTable(objConn, objRs)
    End Sub

    ''' <summary>
    ''' Writes the servers and shared folders of a report's grid (first column, placeholder row
    ''' skipped) into tblSharedFoldersList of the task database, replacing the report's earlier rows.
    ''' </summary>
    Public Sub SaveTaskShares(ByVal objGrid As DataGridView, ByVal strTaskName As String, ByVal strReportID As String)
        Dim objConn As Object = Nothing, objRs As Object = Nothing
        Dim strServer As String = String.Empty
        If Not OpenTaskConnection("TempScheduleInfo", objConn) Then Exit Sub
        ExecuteTaskSQL(objConn, "DELETE FROM " & TaskTableName("TempScheduleInfo", "tblSharedFoldersList") & " WHERE [TaskName] = ? AND [ReportID] = ?", strTaskName, strReportID)
        If OpenTaskTableForAdd("TempScheduleInfo", "tblSharedFoldersList", objConn, objRs) Then
            For Each objRow As DataGridViewRow In objGrid.Rows
                Dim strPath As String = CStr(ValueOrDefault(objRow.Cells(0).Value, ""))
                If strPath = "" OrElse strPath.StartsWith("Click here") Then Continue For
                ' A server with no share path stands for all its shares (IsEnumerateShare).
                Dim blnEnumerateShare As Boolean = Not mGlob.GetComputerNameFromUncPath(strPath, strServer)
                If blnEnumerateShare Then strServer = strPath.TrimStart("\"c)
                objRs.AddNew()
                objRs("TaskName").Value = strTaskName
                objRs("ReportID").Value = strReportID
                objRs("ServerName").Value = strServer
                objRs("Folder Path").Value = strPath
                objRs("Folder Level").Value = 0
                objRs("Include subFolders").Value = True
                objRs("IsEnumerateShare").Value = blnEnumerateShare
                objRs.Update()
            Next
        End If
        CloseTaskTable(objConn, objRs)
    End Sub

    ''' <summary>The folder paths saved for a report of the task (tblSharedFoldersList of the task database).</summary>
    Public Function GetTaskShares(ByVal strTaskName As String, ByVal strReportID As String) As List(Of String)
        Dim objConn As Object = Nothing, objRs As Object = Nothing
        Dim lstPaths As New List(Of String)
        If OpenTaskConnection("TempScheduleInfo", objConn) Then
            objRs = ExecuteTaskSQL(objConn, "SELECT [Folder Path] FROM " & TaskTableName("TempScheduleInfo", "tblSharedFoldersList") & " WHERE [TaskName] = ? AND [ReportID] = ?", strTaskName, strReportID)
            Do Until objRs.EOF
                lstPaths.Add(CStr(objRs("Folder Path").Value))
                objRs.MoveNext()
            Loop
        End If
        CloseTaskTable(objConn, objRs)
        Return lstPaths
    End Function

    ''' <summary>The report IDs saved for the task (tblScheduledReports of the task database).</summary>
    Public Function GetTaskReports(ByVal strTaskName As String) As List(Of String)
        Dim objConn As Object = Nothing, objRs As Object = Nothing
        Dim lstReports As New List(Of String)
        If OpenTaskConnection("TempScheduleInfo", objConn) Then
            objRs = ExecuteTaskSQL(objConn, "SELECT [Report Name] FROM " & TaskTableName("TempScheduleInfo", "tblScheduledReports") & " WHERE [TaskName] = ?", strTaskName)
            Do Until objRs.EOF
                lstReports.Add(CStr(objRs("Report Name").Value))
                objRs.MoveNext()
            Loop
        End If
        CloseTaskTable(objConn, objRs)
        Return lstReports
    End Function

    ''' <summary>The export page of a Power Export form, kept in the task's export settings.</summary>
    Public Sub StoreExportPage(ByVal objSettings As ExportSettings, ByVal chkExport As CheckBox, ByVal txtPath As TextBox, ByVal cboFormat As ComboBox, ByVal chkMail As CheckBox, ByVal txtTo As TextBoxBase, ByVal chkZip As CheckBox)
        objSettings.ExportReport = chkExport.Checked
        objSettings.ExportPath = txtPath.Text
        objSettings.ExportFormat = cboFormat.Text
        objSettings.EmailReport = chkMail.Checked
        objSettings.EmailFormat = cboFormat.Text
        objSettings.SentAddress = txtTo.Text
        objSettings.ISZIP = chkZip.Checked
    End Sub

    ''' <summary>The task's saved reports in the Power Export form's (hidden) report list.</summary>
    Public Sub LoadTaskReportList(ByVal objCombo As ComboBox, ByVal strTaskName As String)
        objCombo.Items.Clear()
        objCombo.Items.AddRange(GetTaskReports(strTaskName).ToArray())
    End Sub

    ''' <summary>
    ''' The report's "do not display identical permissions" choice ("Y"/"N") in its row of
    ''' tblFolderPermReportLevelOptions of the task database.
    ''' </summary>
    Public Sub SaveReportDisplayOptions(ByVal strTaskName As String, ByVal strReportID As String, ByVal strDbFullPath As String, ByVal strResName As String, ByVal blnHideIdentical As Boolean)
        Dim objConn As Object = Nothing, objRs As Object = Nothing
        If OpenTaskConnection("TempScheduleInfo", objConn) Then
            ExecuteTaskSQL(objConn, "UPDATE " & TaskTableName("TempScheduleInfo", "tblFolderPermReportLevelOptions") & " SET [Hide Identical Permissions] = ? WHERE [ReportID] = ?", IIf(blnHideIdentical, "Y", "N"), strReportID)
        End If
        CloseTaskTable(objConn, objRs)
    End Sub

    ''' <summary>
    ''' The Power Export forms' share grid (path, include sub-folders, level, options link, remove
    ''' link) and account grid (name, type, remove link), each starting with its "Click here" row.
    ''' </summary>
    Public Sub InitializeTaskGrids(ByVal objFolderGrid As DataGridView, ByVal objAccountGrid As DataGridView)
        For Each objGrid As DataGridView In New DataGridView() {objFolderGrid, objAccountGrid}
            InitializeDataGridView(objGrid)
            objGrid.Rows.Clear()
            objGrid.Columns.Clear()
        Next
        For Each strColumn As String In New String() {"Server/Shared Folder path", "Include sub-folders", "Folder level", "Folder options", "Remove"}
            objFolderGrid.Columns.Add(strColumn, strColumn)
        Next
        For Each strColumn As String In New String() {"Account Name", "Account Type", "Remove"}
            objAccountGrid.Columns.Add(strColumn, strColumn)
        Next
        objFolderGrid.Rows.Add("Click here to add server or shared folder")
        objAccountGrid.Rows.Add("Click here to add user or group accounts")
        For Each objGrid As DataGridView In New DataGridView() {objFolderGrid, objAccountGrid}
            objGrid.Rows(0).Cells(0).Style.ForeColor = Color.Blue
            objGrid.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
            objGrid.ClearSelection()
        Next
    End Sub

End Module
End Namespace
