Imports PelveraTaskScheduler
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
''' <summary>
''' Dialog that reads one server's schedule settings from the command line and asks for the task
''' account password twice. On OK it registers a daily or weekly scheduled task and saves the
''' schedule to Settings\NTFSCAScheduleInfo.xml.
''' </summary>
Public Class frmTaskScheduler
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Module name recorded with every log entry from this form.
    ''' </summary>
    Dim moduleName As String = "frmTaskScheduler"

    '/***********************************************************
    ' * Purpose  : To store the TaskName
    ' * Inputs   : TaskName
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _taskName As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the HostName
    ' * Inputs   : HostName
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _hostName As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the DomainName
    ' * Inputs   : DomainName
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _domainName As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the EventIDs
    ' * Inputs   : EventIDs
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _selectedEvents As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the DateRange
    ' * Inputs   : DateRange
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _dateRange As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the FromDate
    ' * Inputs   : FromDate
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _fromDate As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the FromTime
    ' * Inputs   : FromTime
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _fromTime As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the ToDate
    ' * Inputs   : ToDate
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _toDate As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the ToTime
    ' * Inputs   : ToTime
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _toTime As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the Interactive or Scheduled option
    ' * Inputs   : Interactive or Scheduled option
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _isInteractiveOrSchedule As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the Schedule Type
    ' * Inputs   : Schedule Type
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _scheduleType As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the Schedule StartTime
    ' * Inputs   : Schedule StartTime
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _schedulestartTime As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the Every time
    ' * Inputs   : Every Time
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _every As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the WeekDays
    ' * Inputs   : WeekDays
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _weekdays As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the User Name for Schedule
    ' * Inputs   : User Name for Schedule
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _userNameForTask As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the Password for Task
    ' * Inputs   : Password for Task
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _passwordForTask As String = String.Empty

    '/***********************************************************
    ' * Purpose  : To store the schedule settings
    ' * Inputs   : schedule settings
    ' * Outputs  : NA
    ' ***********************************************************/
    Private _connectionTable As New DataTable("NTFSCAScheduleSettings")

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the schedule settings
    ' * Inputs   : schedule settings
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property ConnectionTable() As DataTable
        Get
            Return _connectionTable
        End Get
        Set(ByVal value As DataTable)
            _connectionTable = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the TaskName
    ' * Inputs   : TaskName
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property TaskName() As String
        Get
            Return _taskName
        End Get
        Set(ByVal value As String)
            _taskName = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the HostName
    ' * Inputs   : HostName
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property HostName() As String
        Get
            Return _hostName
        End Get
        Set(ByVal value As String)
            _hostName = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the DomainName
    ' * Inputs   : DomainName
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property DomainName() As String
        Get
            Return _domainName
        End Get
        Set(ByVal value As String)
            _domainName = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the SelectedEvents
    ' * Inputs   : SelectedEvents
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property SelectedEvents() As String
        Get
            Return _selectedEvents
        End Get
        Set(ByVal value As String)
            _selectedEvents = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the DateRange
    ' * Inputs   : DateRange
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property DateRange() As String
        Get
            Return _dateRange
        End Get
        Set(ByVal value As String)
            _dateRange = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the Fromdate
    ' * Inputs   : Fromdate
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property FromDate() As String
        Get
            Return _fromDate
        End Get
        Set(ByVal value As String)
            _fromDate = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the Fromtime
    ' * Inputs   : Fromtime
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property FromTime() As String
        Get
            Return _fromTime
        End Get
        Set(ByVal value As String)
            _fromTime = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the Todate
    ' * Inputs   : Todate
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property ToDate() As String
        Get
            Return _toDate
        End Get
        Set(ByVal value As String)
            _toDate = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the Totime
    ' * Inputs   : Totime
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property ToTime() As String
        Get
            Return _toTime
        End Get
        Set(ByVal value As String)
            _toTime = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the IsInteractiveOrSchedule
    ' * Inputs   : IsInteractiveOrSchedule
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property IsInteractiveOrSchedule() As String
        Get
            Return _isInteractiveOrSchedule
        End Get
        Set(ByVal value As String)
            _isInteractiveOrSchedule = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the Schedule Type
    ' * Inputs   : Schedule type
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property ScheduleType() As String
        Get
            Return _scheduleType
        End Get
        Set(ByVal value As String)
            _scheduleType = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the StartTime
    ' * Inputs   : StartTime
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property SchStartTime() As String
        Get
            Return _schedulestartTime
        End Get
        Set(ByVal value As String)
            _schedulestartTime = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set Every
    ' * Inputs   : Every
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property [Every]() As String
        Get
            Return _every
        End Get
        Set(ByVal value As String)
            _every = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the weekdays
    ' * Inputs   : weekdays
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property Weekdays() As String
        Get
            Return _weekdays
        End Get
        Set(ByVal value As String)
            _weekdays = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the Username for Schedule
    ' * Inputs   : Username for Schedule
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property UserNameForTask() As String
        Get
            Return _userNameForTask
        End Get
        Set(ByVal value As String)
            _userNameForTask = value
        End Set
    End Property

    '/***********************************************************
    ' * Purpose  : This property is used to get & set the Password for Schedule
    ' * Inputs   : Password for Schedule
    ' * Outputs  : NA
    ' ***********************************************************/
    Public Property PasswordForTask() As String
        Get
            Return _passwordForTask
        End Get
        Set(ByVal value As String)
            _passwordForTask = value
        End Set
    End Property


    Private Sub frmTaskScheduler_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try


            ' Re-disables OK on each activation while the confirm box is empty, even if the
            ' password box already has text.
            If txtConfirmPass.Text.Length <= 0 Then
                btnOk.Enabled = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, moduleName, "frmTaskScheduler_Activated")
        End Try
    End Sub

    '/***********************************************************
    ' * Purpose  : This function is used to read the schedule settings
    ' * from the command line arguments
    ' * Inputs   : sender, eventargs
    ' * Outputs  : void
    ' ***********************************************************/
    Private Sub frmTaskScheduler_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        Dim strCommands() As String = Nothing
        Dim commandArgs As String()
        Dim cmdDelimiter As String
        Dim commandIndex As Integer
        Dim arrSelectedEvents As String()
        Dim command As String
        Dim arg As String
        Try
            cmdDelimiter = "|"
            commandArgs = Environment.GetCommandLineArgs()
            ' Index 0 is the program path, so nothing is read unless at least one real argument
            ' follows it.
            If IsNothing(commandArgs) = False AndAlso commandArgs.Length > 1 Then
                command = String.Empty
                commandIndex = 0
                For Each arg In commandArgs
                    If commandIndex <> 0 Then
                        If command = "" Then
                            command = arg
                        Else
                            ' Arguments are joined with nothing between them, so any spaces the
                            ' shell split on are lost. For example, "a|Last" "7" "days|b" becomes
                            ' "a|Last7days|b" before the split on "|".
                            command = command & arg
                        End If
                    End If
                    commandIndex = commandIndex + 1
                Next
                ' At least 14 fields are needed (indexes 0 to 13); extra fields are ignored. If
                ' there are fewer, the read fails at the first missing index. The error is logged,
                ' fields already read keep their values, and the rest stay empty.
                arrSelectedEvents = command.Split(cmdDelimiter)
                _hostName = arrSelectedEvents(0).Trim
                _domainName = arrSelectedEvents(1).Trim
                _selectedEvents = arrSelectedEvents(2).Trim
                _dateRange = arrSelectedEvents(3).Trim
                _fromDate = arrSelectedEvents(4).Trim
                _fromTime = arrSelectedEvents(5).Trim
                _toDate = arrSelectedEvents(6).Trim
                _toTime = arrSelectedEvents(7).Trim
                _isInteractiveOrSchedule = arrSelectedEvents(8).Trim
                _scheduleType = arrSelectedEvents(9).Trim
                _schedulestartTime = arrSelectedEvents(10).Trim
                ' Moves an AM or PM marker to the end after one space. For example, "10:30AM"
                ' becomes "10:30 AM" and "PM10:30" becomes "10:30 PM".
                If _schedulestartTime.Contains("AM") Then
                    _schedulestartTime = _schedulestartTime.Replace("AM", "")
                    _schedulestartTime = _schedulestartTime & " AM"
                ElseIf _schedulestartTime.Contains("PM") Then
                    _schedulestartTime = _schedulestartTime.Replace("PM", "")
                    _schedulestartTime = _schedulestartTime & " PM"
                End If
                strCommands = _schedulestartTime.Split(":")
                ' All colon-separated parts are kept and rejoined with colons only. For example,
                ' "10:30:00 PM" stays "10:30:00 PM", keeping the seconds and the marker. With no
                ' colon, strCommands(1) throws, so Every, Weekdays and UserNameForTask stay empty.
                _schedulestartTime = strCommands(0) & ":" & strCommands(1) & If(strCommands.Length > 2, ":" & String.Join(":", strCommands, 2, strCommands.Length - 2), "")
                _every = arrSelectedEvents(11).Trim
                _weekdays = arrSelectedEvents(12).Trim
                _userNameForTask = arrSelectedEvents(13).Trim
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, moduleName, "frmTaskScheduler_Load")
        End Try
    End Sub

    '/***********************************************************
    ' * Purpose  : This function is used to create the scheduled task,
    ' * store its details and close this dialog box
    ' * Inputs   : sender, eventargs
    ' * Outputs  : void
    ' ***********************************************************/
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim taskPass As String
        Try
            Dim taskScheduler As String
            Dim xmlConnectionDetails As String
            taskPass = String.Empty
            ' Both boxes are compared after trimming, so leading and trailing spaces never count.
            ' The trimmed confirm value is the one stored as the task password.
            If txtTaskPass.Text.Trim <> txtConfirmPass.Text.Trim Then
                MessageBox.Show("Password and confirm password must be same", "Connection", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            PasswordForTask = txtConfirmPass.Text.Trim()
            ' The name depends only on domain and host. For example, domain "CORP" and host
            ' "SRV01" give "Pelvera_Ntfsca_CORP_SRV01", so a rerun for the same server reuses the
            ' same task name and XML row.
            _TaskName = String.Format("{0}_{1}_{2}", "Pelvera_Ntfsca", _DomainName, _HostName)
            ' taskPass is filled ByRef when SaveSettings returns a message or when an exception
            ' inside CreateScheduleTask is logged there, so either one stops the steps below.
            CreateScheduleTask(_scheduleType, _schedulestartTime, [Every], _weekdays, _userNameForTask, _passwordForTask, _TaskName, taskPass)
            'This is because the task scheduler does not create the task. Please give the appropriate password.
            If taskPass <> "" Then
                MessageBox.Show(Me, taskPass, "NTFS Change Auditor", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' Reloads the file into a fresh table before the row is added. Rows for other tasks
            ' are kept, and the row for this task name is replaced rather than added twice.
            GetScheduleInformationfromXML()
            'To add the task details in xml.
            WriteTaskDetailstoXML(_hostName, _TaskName, _domainName, _selectedEvents, _scheduleType, _schedulestartTime, _weekdays, _dateRange, _fromDate, _fromTime, _toDate, _toTime)
            taskScheduler = "Settings"
            xmlConnectionDetails = Path.Combine(mGlob.CurrentPath(taskScheduler, True), "NTFSCAScheduleInfo.xml")
            ' Writes every row in the table, so the file always holds the full set of saved
            ' schedules, not just this task.
            _connectionTable.WriteXml(xmlConnectionDetails)
            MessageBox.Show(Me, "Task created successfully.", "NTFS Change Auditor", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Setting OK tells the caller a task was created. Cancel is set by CloseBtn's
            ' DialogResult in the designer.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, moduleName, "btnOk_Click")
        End Try
    End Sub

    '/***********************************************************
    ' * Purpose  : This function is used to enable the OK button. In order to
    ' * enable it the text length of the box must be greater than zero
    ' * Inputs   : sender, eventargs
    ' * Outputs  : void
    ' ***********************************************************/
    Private Sub txtTaskPass_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtTaskPass.TextChanged, txtConfirmPass.TextChanged
        Try

            ' Only the box that raised the event is checked, so OK can be enabled while the other
            ' box is empty. The equality check in btnOk_Click is what rejects that case.
            If sender.Text.Length > 0 Then
                btnOk.Enabled = True
            Else
                btnOk.Enabled = False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, moduleName, "txtTaskPass_TextChanged")
        End Try
    End Sub

    '/***********************************************************
    ' * Purpose  : This function is used as the default way if the task is exist in the task scheduler
    ' * section then it will be deleted.
    ' * Inputs   : taskName
    ' * Outputs  : void
    ' ***********************************************************/
    Private Sub DeleteScheduleTask(ByVal taskName As String)
        Dim scheduleTaskSettings As New [ScheduleTaskSettings]
        Try

            ' Deletes only when the task exists, so an unknown name does nothing.
            If scheduleTaskSettings.IsTaskExists(taskName) Then
                scheduleTaskSettings.DeleteTask(taskName)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, moduleName, "DeleteScheduleTask")
        Finally
            scheduleTaskSettings = Nothing
        End Try
    End Sub

    '/***********************************************************
    ' * Purpose  : This function is used as the default way To add
    ' * all the configuration(Which is given by user) to task scheduler
    ' * Inputs   : scheduleType, scheduleStartTime, every, weekDays, userName, userPassword, taskName, taskPass
    ' * Outputs  : void
    ' ***********************************************************/
    Private Sub CreateScheduleTask(ByVal scheduleType As String, ByVal scheduleStartTime As String, ByVal [every] As String, ByVal weekDays As String, ByVal userName As String, ByVal userPassword As String, ByVal taskName As String, ByRef taskPass As String)
        Dim scheduleSettings As New ScheduleTaskSettings
        Try
            scheduleSettings.Triggers = New List(Of [ScheduleTrigger])()
            Dim scheduleTaskAction As [ScheduleTaskAction]
            Dim objScheduleTrigger As [ScheduleTrigger]
            ' Inferred as String from the empty literal; SaveSettings writes its failure message
            ' here.
            Dim taskPassCode = ""
            objScheduleTrigger = New [ScheduleTrigger]()
            objScheduleTrigger.EnableSchedule = True
            ' The match is case-sensitive. Any other schedule type adds a trigger with only
            ' EnableSchedule set.
            If scheduleType = "Daily" Then
                objScheduleTrigger.ScheduleRunType = [ScheduleTaskRunType].Daily
                ' Reads the Every property, not the every parameter; the caller passes the same
                ' value. An empty or non-numeric value throws FormatException, which the outer
                ' Catch logs, and SaveSettings is never reached.
                objScheduleTrigger.DaysInterval = Convert.ToInt32(Me.Every)
                ' Today has no time part, so GeneralDate gives the short date in the current
                ' culture. A space and the start time from the command line follow it.
                objScheduleTrigger.StartDateTime = FormatDateTime(Today, DateFormat.GeneralDate) & " " & scheduleStartTime
            ElseIf scheduleType = "Weekly" Then
                ' Turns a comma list into the form given to SelectedWeekDays. For example,
                ' "Mon,Wed" becomes "Mon | Wed".
                weekDays = weekDays.Replace(",", " | ")
                objScheduleTrigger.ScheduleRunType = [ScheduleTaskRunType].Weekly
                objScheduleTrigger.WeeksInterval = Convert.ToInt32(Me.Every)
                objScheduleTrigger.SelectedWeekDays = weekDays
                objScheduleTrigger.StartDateTime = FormatDateTime(Today, DateFormat.GeneralDate) & " " & scheduleStartTime
            End If

            ' Add trigger to the Trigger's list.
            scheduleSettings.Triggers.Add(objScheduleTrigger)

            scheduleSettings.ScheduleTaskName = taskName
            scheduleSettings.UserName = userName
            scheduleSettings.Password = userPassword
            scheduleSettings.EnableSchedule = True

            scheduleTaskAction = New [ScheduleTaskAction]()
            scheduleSettings.Actions = New List(Of [ScheduleTaskAction])()
            scheduleTaskAction.ActionType = [ScheduleTaskActionType].StartProgram
            ' The runner must sit in the application's startup folder. Its only argument is the
            ' task name, which is also the TaskName key of the row saved to
            ' NTFSCAScheduleInfo.xml.
            scheduleTaskAction.ScheduleTaskRunnerAbsolutePath = Application.StartupPath & "\NTFSChangeAuditorSchedule.exe"
            scheduleTaskAction.ScheduleTaskRunnerArguments = taskName 'TaskName'
            ' Add action to the Action's list.
            scheduleSettings.Actions.Add(scheduleTaskAction)

            ' The task is registered to run with highest privileges under the given account.
            scheduleSettings.RunHighestPrivileges = True
            Try
                ' A failure to register the task can come back as a message in taskPassCode
                ' instead of an exception. Both are handled here.
                scheduleSettings.SaveSettings(taskPassCode)
                ' An empty taskPassCode is read as success, which lets btnOk_Click go on to save
                ' the XML.
                If Not String.IsNullOrEmpty(taskPassCode) Then
                    taskPass = taskPassCode
                    'This is because the task scheduler does not create the task. Please give the appropriate password.
                    mGlob.WriteToLog(Err.Number, taskPassCode, moduleName, "Task does not created.")
                End If
            Catch ex As Exception
                taskPass = ex.Message
                mGlob.WriteToLog(Err.Number, ex.Message, moduleName, "CreateScheduleTask - 1")
            End Try
        Catch ex As Exception
            taskPass = ex.Message
            mGlob.WriteToLog(Err.Number, ex.Message, moduleName, "CreateScheduleTask")
        End Try
    End Sub

    '/***********************************************************
    ' * Purpose  : This function is used to store the Task details to xml file
    ' * Inputs   : host, taskName, domainName, selectedEventIDs, scheduleType,
    ' * scheduleStartTime, weekDays, dateRange, fromDate, fromTime, toDate, toTime
    ' * Outputs  : void
    ' ***********************************************************/
    Private Sub WriteTaskDetailstoXML(ByVal host As String, ByVal taskName As String, ByVal domainName As String, ByVal selectedEventIDs As String, ByVal scheduleType As String, ByVal scheduleStartTime As String, ByVal weekDays As String, ByVal dateRange As String, ByVal fromDate As String, ByVal fromTime As String, ByVal toDate As String, ByVal toTime As String)
        Try
            Dim rowRecord As DataRow = Nothing
            Dim rowTask As DataRow
            ' Task names are matched without regard to case, so the file holds one row per task
            ' name.
            Dim linqRowQuery As IEnumerable(Of DataRow) = From rowData As DataRow In ConnectionTable.Rows Where String.Equals(taskName, CStr(rowData("TaskName")), StringComparison.InvariantCultureIgnoreCase) Select rowData
            rowRecord = linqRowQuery.FirstOrDefault

            ' assign the table columns when its not assigned
            If ConnectionTable.Columns.Count = 0 Then
                AddDataTableColumns()
            End If
            If rowRecord Is Nothing Then
                rowTask = ConnectionTable.NewRow()

                ' Positional indexes must follow the column order in AddDataTableColumns.
                ' Reordering either one shifts values into the wrong columns.
                rowTask(0) = host
                rowTask(1) = taskName
                rowTask(2) = domainName
                rowTask(3) = selectedEventIDs
                rowTask(4) = scheduleType
                rowTask(5) = scheduleStartTime
                rowTask(6) = weekDays
                rowTask(7) = dateRange
                rowTask(8) = fromDate
                rowTask(9) = fromTime
                rowTask(10) = toDate
                rowTask(11) = toTime


                ConnectionTable.Rows.Add(rowTask)
            Else
                rowRecord(0) = host
                rowRecord(1) = taskName
                rowRecord(2) = domainName
                rowRecord(3) = selectedEventIDs
                rowRecord(4) = scheduleType
                rowRecord(5) = scheduleStartTime
                rowRecord(6) = weekDays
                rowRecord(7) = dateRange
                rowRecord(8) = fromDate
                rowRecord(9) = fromTime
                rowRecord(10) = toDate
                rowRecord(11) = toTime
                ' Edits to an existing row are made in place, so no new row is added for a
                ' matching task name.
                rowRecord.EndEdit()
            End If

            ' Marks all rows unchanged. WriteXml writes current values either way.
            ConnectionTable.AcceptChanges()
            rowTask = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, moduleName, "WriteTaskDetailstoXML")
        End Try
    End Sub

    '/***********************************************************
    ' * Purpose  : This function is used to add the columns 
    ' * in the table. 
    ' * Inputs   : NIL
    ' * Outputs  : void
    ' ***********************************************************/
    Private Sub AddDataTableColumns()
        Try

            ' This order is the contract for every positional index in WriteTaskDetailstoXML and
            ' GetScheduleInformationfromXML. It must only run on a table with no columns, because
            ' a second call throws DuplicateNameException and that is only logged.
            ConnectionTable.Columns.Add("ServerName")
            ConnectionTable.Columns.Add("TaskName")
            ConnectionTable.Columns.Add("DomainName")
            ConnectionTable.Columns.Add("EventID")
            ConnectionTable.Columns.Add("ScheduleType")
            ConnectionTable.Columns.Add("ScheduleStartTime")
            ConnectionTable.Columns.Add("WeekDays")
            ConnectionTable.Columns.Add("DateRange")
            ConnectionTable.Columns.Add("FromDate")
            ConnectionTable.Columns.Add("FromTime")
            ConnectionTable.Columns.Add("ToDate")
            ConnectionTable.Columns.Add("ToTime")
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, moduleName, "AddDataTableColumns")
        End Try
    End Sub

    '/***********************************************************
    ' * Purpose  : This function is used to get all the Schedule
    ' * information from xml and assign it to dataset.
    ' * Inputs   : NIL
    ' * Outputs  : void
    ' ***********************************************************/
    Private Sub GetScheduleInformationfromXML()
        Dim xmlTaskScheduleDetails As String
        Try
            Dim xmlDescendants As IEnumerable(Of XElement)
            Dim xmlDocument As XDocument
            Dim taskScheduler As DataRow
            Dim rowData
            Dim settingsFolder As String
            ' Replaces any table set through ConnectionTable, including its rows, with an empty
            ' one named "NTFSCAScheduleSettings".
            ConnectionTable = New DataTable("NTFSCAScheduleSettings")
            AddDataTableColumns()

            settingsFolder = "Settings"
            xmlTaskScheduleDetails = Path.Combine(mGlob.CurrentPath(settingsFolder, True), "NTFSCAScheduleInfo.xml")
            ' With no file yet, the table stays empty with its columns set. The first saved task
            ' then creates the file at 636.
            If File.Exists(xmlTaskScheduleDetails) Then
                xmlDocument = XDocument.Load(xmlTaskScheduleDetails)
                ' The element name must match the table name given at 841. DataTable.WriteXml
                ' names each row element after the table, and this is the file written in
                ' btnOk_Click.
                xmlDescendants = xmlDocument.Descendants("NTFSCAScheduleSettings")
                For Each rowData In xmlDescendants
                    taskScheduler = ConnectionTable.NewRow
                    ' Every row element must contain all twelve child elements. A missing one
                    ' makes Element return Nothing and throws. Loading then stops, keeping only
                    ' the rows read before it.
                    taskScheduler(0) = rowData.Element("ServerName").Value.ToString
                    taskScheduler(1) = rowData.Element("TaskName").Value.ToString
                    taskScheduler(2) = rowData.Element("DomainName").Value.ToString
                    taskScheduler(3) = rowData.Element("EventID").Value.ToString
                    taskScheduler(4) = rowData.Element("ScheduleType").Value.ToString
                    taskScheduler(5) = rowData.Element("ScheduleStartTime").Value.ToString
                    taskScheduler(6) = rowData.Element("WeekDays").Value.ToString
                    taskScheduler(7) = rowData.Element("DateRange").Value.ToString
                    taskScheduler(8) = rowData.Element("FromDate").Value.ToString
                    taskScheduler(9) = rowData.Element("FromTime").Value.ToString
                    taskScheduler(10) = rowData.Element("ToDate").Value.ToString
                    taskScheduler(11) = rowData.Element("ToTime").Value.ToString

                    ConnectionTable.Rows.Add(taskScheduler)
                    ConnectionTable.AcceptChanges()
                    taskScheduler = Nothing
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, moduleName, "GetScheduleInformationfromXML")
        End Try
    End Sub

    Private Sub CloseBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CloseBtn.Click
        Try
            Me.Close()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, moduleName, "GetScheduleInformationfromXML")
        End Try
    End Sub

End Class
