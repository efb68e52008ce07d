' Reads a pipe-separated parameter string from the command line when the form loads, then runs a
' background worker that builds an XPath query for the Security log, checks the back-end database
' and starts an event listener for each matching listener mission in parallel. Control passes from
' Load to Activated/Shown, then to the worker's DoWork, and from there through query construction,
' the database check and parallel listening, after which the worker closes the form. The fields
' filled in Load carry the parameters to the worker thread, strEachEventText carries the query to
' the parallel tasks, and blnListeningFailed carries any failure back. Because the worker thread
' cannot touch controls directly, every progress update and the final Close go through Invoke.
Imports System.Diagnostics.Eventing.Reader
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSChangeAuditorAnalyser
Imports NTFSChangeAuditorDataCom.EventLogs
Imports PelveraTaskScheduler
Public Class frmProcessingEvents

    Private MetroFormName As String = "frmProgressingEvents"
    Private strEachHost As String = String.Empty
    Private strEachDomain As String = String.Empty
    Private strEachEventID As String = String.Empty
    Private strTimeSpan As String = String.Empty
    Private strFromDateaandTime As String = String.Empty
    Private strFromTimeSpan As String = String.Empty
    Private strToDateandTime As String = String.Empty
    Private strToDateandTimeSpan As String = String.Empty
    Private strEachEventIdValue As String = String.Empty
    Private strEachHostDomain As String = String.Empty
    Private strSessionDomain As String = String.Empty
    Private strSessionUserName As String = String.Empty
    Private strSessionPassWord As String = String.Empty
    Private strEachTimeLimit As String = String.Empty
    Private strEachEventIsSelected As String = String.Empty
    ''' <summary>
    ''' Set to True only inside ExecutionOfEventQuery, once the worker has reached the listening
    ''' stage, so that later activations of the form start no new collection.
    ''' </summary>
    Private IstobeClosed As Boolean = False
    Private strEachEventText As String = String.Empty
    Private strBackEndDatabase As String = String.Empty
    ''' <summary>
    ''' Set by any parallel task whose listener throws something other than
    ''' OperationCanceledException; it is read once, after Parallel.ForEach returns, to choose which
    ''' completion message to show.
    ''' </summary>
    Private blnListeningFailed As Boolean = False

    Private WithEvents objbgworker As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Each matching parallel task assigns a new listener to this one field, so with several
    ''' matching missions it ends up holding the last listener assigned.
    ''' </summary>
    Private EvtLogListen As EventLogListening = Nothing
    ''' <summary>
    ''' Created lazily by IsSQLServerSettingsAvailable; StartParalleEventTasking uses its own local
    ''' Audit instead of this field.
    ''' </summary>
    Private objAuditor As Audit
    ''' <summary>
    ''' Handles both Activated and Shown, and starts the worker only while IstobeClosed is still
    ''' False.
    ''' </summary>
    Private Sub frmProcessingEvents_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.Shown


        Try
            If IstobeClosed = False Then
                StartCollectingDataRecursively()
            End If
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, objException.Message(), MetroFormName, "frmProcessingEvents_Activated")
        End Try

    End Sub
    ''' <summary>
    ''' Runs on a thread-pool thread, so everything FetchandCollectData calls must reach the form's
    ''' controls through Invoke.
    ''' </summary>
    Private Sub objbgworker_Dowork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles objbgworker.DoWork
        Try
            ' CancelAsync throws unless this is True. It is also set when the worker is created,
            ' so a Cancel click before DoWork runs is supported.
            objbgworker.WorkerSupportsCancellation = True
            FetchandCollectData()

        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, objException.Message(), mGlob.gstrModuleName, "objbgworker_Dowork")
        End Try
    End Sub

    Private Sub frmProcessingEvents_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            btnCancel.Focus()
            Dim strPiped As String = "|"
            Dim arrCmdLineArgs As String() = Environment.GetCommandLineArgs()
            txtProgress.Text = "Initializing... "
            ' Index 0 is the executable path, so parameters exist only when there are at least two
            ' entries.
            If arrCmdLineArgs IsNot Nothing AndAlso arrCmdLineArgs.Length > 1 Then
                Dim strArgs As String = String.Empty
                Dim intIndex As Int32 = 0
                ' Skips the executable path and joins the remaining arguments with no separator,
                ' so "a|b" and "c|d" become "a|bc|d", and any space at which the shell split a
                ' value is lost.
                For Each arg As String In arrCmdLineArgs
                    If intIndex <> 0 Then
                        If strArgs = "" Then
                            strArgs = arg
                        Else
                            strArgs = strArgs & arg
                        End If
                    End If
                    intIndex = intIndex + 1
                Next
                ' Expects 16 fields, 0 to 15. With fewer fields an IndexOutOfRangeException is
                ' caught and logged, fields assigned before the missing index keep their values,
                ' and the rest stay empty. Field 2 is a comma-separated list of event IDs, field 3
                ' the time-span keyword, fields 4 to 7 the custom range's dates and times, and
                ' field 15 selects SQL as the back end.
                Dim arrParam As String() = strArgs.Split(strPiped)
                strEachDomain = arrParam(0).Trim()
                strEachHost = arrParam(1).Trim()
                strEachEventID = arrParam(2).Trim()
                strTimeSpan = arrParam(3).Trim()
                strFromDateaandTime = arrParam(4).Trim()
                strFromTimeSpan = arrParam(5).Trim()
                strToDateandTime = arrParam(6).Trim()
                strToDateandTimeSpan = arrParam(7).Trim()
                strEachEventIdValue = arrParam(8).Trim()
                strEachHostDomain = arrParam(9).Trim()
                strSessionDomain = arrParam(10).Trim()
                strSessionUserName = arrParam(11).Trim()
                strSessionPassWord = arrParam(12).Trim()
                strEachTimeLimit = arrParam(13).Trim()
                strEachEventIsSelected = arrParam(14).Trim()
                strBackEndDatabase = arrParam(15).Trim()
            End If
            ' Marquee style because the listeners report no count against which progress could be
            ' measured.
            prgEvents.Style = ProgressBarStyle.Marquee
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, objException.Message(), MetroFormName, "frmProcessingEvents_Load")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the query, then runs it only when both the query is non-empty and the database check
    ''' passes. The form is closed afterwards in every case, on the UI thread through Invoke.
    ''' </summary>
    Private Sub FetchandCollectData()

        Try
            Dim strEventQuery As String = String.Empty
            Try
                strEventQuery = ConstructEventLogQuery()
                'Now Execute the query.
                If IsSQLServerSettingsAvailable() Then
                    If strEventQuery <> "" Then
                        ExecutionOfEventQuery(strEventQuery)
                    End If
                End If
                Me.Invoke(New MethodInvoker(AddressOf Me.Close))
            Catch objException As Exception
                mGlob.WriteToLog(Err.Number, objException.Message(), mGlob.gstrModuleName, "objbgworker_Dowork")
            End Try
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, objException.Message(), MetroFormName, "objbgworker_Dowork")
        End Try
    End Sub
    ''' <summary>
    ''' Turns field 2 and the time-span keyword into a QueryList XML string for the Security log. It
    ''' returns an empty string for an unknown keyword or on an exception.
    ''' </summary>
    Private Function ConstructEventLogQuery() As String
        Dim strXMLQuery As String = String.Empty
        Dim FinalEventIDs As String = String.Empty
        Dim CustomFromtimeandDate As String = String.Empty
        Dim CustomToDateandTime As String = String.Empty
        Dim dLimit As Double
        Dim eachEventnum() As String = Nothing
        Try
            Me.Invoke(New MethodInvoker(Sub() txtProgress.Text = "Constructing event query... "))
            If strEachEventID <> "" Then
                ' The IDs are not trimmed here, so "4663, 4656" keeps the space before the second
                ' ID. "4663,4656" gives "EventID=4663 or EventID=4656".
                eachEventnum = strEachEventID.Split(",")
                Select Case eachEventnum.Length
                    Case 1
                        FinalEventIDs = "EventID=" & eachEventnum(0)
                    Case Else
                        For i As Integer = 0 To eachEventnum.Length - 1
                            If i = eachEventnum.Length - 1 Then 'deriving last element for the eventId's
                                FinalEventIDs = FinalEventIDs & "EventID=" & eachEventnum(i)
                            Else
                                FinalEventIDs = FinalEventIDs & "EventID=" & eachEventnum(i) & " or "
                            End If
                        Next
                End Select
            End If
            Dim currentTime As DateTime = DateTime.Now
            Dim threshold As DateTime = DateTime.Now
            Dim differ As New TimeSpan
            ' "Anytime" leaves dLimit at 0 and adds no time condition to the query.
            If strTimeSpan = "Anytime" Then
            ElseIf strTimeSpan = "Lasthour" Then
                ' dLimit is in milliseconds because the XPath function timediff(@SystemTime)
                ' measures the event's age in milliseconds, so 3600000 keeps events from the last
                ' hour.
                dLimit = 3600000
            ElseIf strTimeSpan = "Last12hours" Then
                dLimit = 43200000
            ElseIf strTimeSpan = "Last24hours" Then
                dLimit = 86400000
            ElseIf strTimeSpan = "Last7days" Then
                dLimit = 604800000
            ElseIf strTimeSpan = "Last30days" Then
                dLimit = 2592000000.0
            ElseIf strTimeSpan = "Customrange" Then
                ' The date comes from one field and the time from another. The two are combined
                ' and converted to UTC before the "Z" suffix is added; at UTC+2, 09:00:00 local
                ' becomes 07:00:00. The .000 and .999 fractions make both the start and end
                ' seconds inclusive.
                Dim StdCustomFromtimeandDate As DateTime = DateTime.Parse(strFromDateaandTime).Date.Add(DateTime.Parse(strFromTimeSpan).TimeOfDay).ToUniversalTime
                CustomFromtimeandDate = StdCustomFromtimeandDate.ToString("yyyy-MM-dd") & "T" & StdCustomFromtimeandDate.ToString("HH:mm:ss") & ".000Z"
                Dim StdCustomToDateandTime As DateTime = DateTime.Parse(strToDateandTime).Date.Add(DateTime.Parse(strToDateandTimeSpan).TimeOfDay).ToUniversalTime
                CustomToDateandTime = StdCustomToDateandTime.ToString("yyyy-MM-dd") & "T" & StdCustomToDateandTime.ToString("HH:mm:ss") & ".999Z"
            End If
            If strTimeSpan = "Lasthour" Or _
                strTimeSpan = "Last12hours" Or _
                strTimeSpan = "Last24hours" Or _
                strTimeSpan = "Last7days" Or _
                strTimeSpan = "Last30days" Then
                ' The XPath sits inside XML, so "<=" and ">=" must be written as &lt;= and &gt;=.
                strXMLQuery = String.Format("<QueryList><Query Id= ""0"" Path=""Security""><Select Path=""{0}"">*[System[({1}) and TimeCreated[timediff(@SystemTime) &lt;= {2}]]]</Select></Query></QueryList>", "Security", FinalEventIDs, dLimit.ToString)
            ElseIf strTimeSpan = "Anytime" Then
                ' With no event IDs and no time limit the selector "*" returns every event in the
                ' log.
                If FinalEventIDs = "" Then
                    strXMLQuery = String.Format("<QueryList><Query Id=""0"" Path=""Security""><Select Path=""{0}"">*</Select></Query></QueryList>", "Security")
                Else
                    strXMLQuery = String.Format("<QueryList><Query Id=""0"" Path=""Security""><Select Path=""{0}"">*[System[({1})]]</Select></Query></QueryList>", "Security", FinalEventIDs)
                End If
            ElseIf strTimeSpan = "Customrange" Then
                ' Compares the ISO UTC strings built above against the event's SystemTime
                ' attribute.
                strXMLQuery = String.Format("<QueryList><Query Id=""0"" Path=""Security""><Select Path=""{0}"">*[System[({1}) and TimeCreated[@SystemTime&gt;='{2}' and @SystemTime&lt;='{3}']]]</Select></Query></QueryList>", "Security", FinalEventIDs, CustomFromtimeandDate, CustomToDateandTime)
            End If
            ' With no event IDs the time ranges keep only their time condition.
            strXMLQuery = strXMLQuery.Replace("System[() and ", "System[")
        Catch objException As Exception
            ' An unparsable custom date or time lands here before strXMLQuery is assigned, so the
            ' empty result makes FetchandCollectData skip execution.
            mGlob.WriteToLog(Err.Number, objException.Message(), MetroFormName, "ConstructEventLogQuery")
        End Try
        Return strXMLQuery
    End Function
    Private Sub ExecutionOfEventQuery(ByVal xmlQuery As String)
        Dim msConn As OleDb.OleDbConnection = Nothing
        Dim SQLConnSMC As SqlClient.SqlConnection = Nothing
        Dim objSession As EventLogSession = Nothing
        Try
            ' Set before listening begins, so the Activated events raised when the result message
            ' box closes do not restart the worker.
            IstobeClosed = True
            ' Stored in a field because Parallel.ForEach passes only the mission to
            ' StartParalleEventTasking, and the query must reach it through shared state.
            strEachEventText = xmlQuery

            ' Returns only after Parallel.ForEach has finished with every mission, so
            ' blnListeningFailed is complete when it is tested below.
            StartListeningForEventsFromXML()
            Me.Invoke(New MethodInvoker(Sub() txtProgress.Text = "Completing the data collection... "))
            If blnListeningFailed Then
                MessageBox.Show(Me, "Data Collection failed.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(Me, "Data Collection completed successfully.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, objException.Message(), MetroFormName, "ExecutionOfEventQuery")
        End Try
    End Sub

    ''' <summary>
    ''' FUNCTION to share the event information to the calling app domain.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StartListeningForEventsFromXML()
        Try
            ' The missions come from the settings XML; a Nothing result skips listening and is
            ' only logged.
            Dim lstEventLogSettings As List(Of NTFSSecurityManagementSuiteCommon.Channel.ListenerMissionSettings) = GetListenerMissionDetails()
            ' Fills in default event IDs before the missions are handed to the listeners.
            InitializeDefaultEventInfo(lstEventLogSettings)
            ' The text box is read on the UI thread through a Func so that its current text can be
            ' returned to this worker thread.
            EventLogListening.StatusText = CStr(Me.Invoke(New Func(Of String)(Function() txtProgress.Text)))
            Me.Invoke(New MethodInvoker(Sub() txtProgress.Text = "Collecting Event Information... "))
            If lstEventLogSettings IsNot Nothing AndAlso lstEventLogSettings.Count > 0 Then

                ' Runs StartParalleEventTasking for each mission concurrently and blocks until all
                ' of them return.
                System.Threading.Tasks.Parallel.ForEach(lstEventLogSettings, AddressOf StartParalleEventTasking)

            Else
                mGlob.WriteToLog(Err.Number, "Settings for event listening returned null.", MetroFormName, "StartListeningForEventsFromXML")
            End If
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, objException.Message(), MetroFormName, "StartListeningForEventsFromXML")
        End Try
    End Sub

    ''' <summary>
    ''' SUB Procedure to listen to a machines parallelly
    ''' </summary>
    ''' <param name="objSettings"></param>
    ''' <remarks></remarks>
    Private Sub StartParalleEventTasking(ByVal objSettings As NTFSSecurityManagementSuiteCommon.Channel.ListenerMissionSettings)
        ' Only a mission whose HostName equals field 0, compared case-insensitively, gets a
        ' listener; every other mission returns without doing anything.
        Dim IsWindowsSystem As Boolean
        Dim strSQLServerName As String = String.Empty
        Dim strSQLUserName As String = String.Empty
        Dim strSQLPassword As String = String.Empty
        Dim objAuditor As New NTFSChangeAuditorAnalyser.Audit
        Try
            If String.Equals(strEachDomain, objSettings.HostName, StringComparison.InvariantCultureIgnoreCase) Then
                With objSettings
                    ' The listener is given the mission's own credentials together with the shared
                    ' query string.
                    EvtLogListen = New EventLogListening(.HostName, .DomainName, .UserName, .Password, strEachEventText)
                    ' Writes to the shared ADConnectionManager settings, and each matching task
                    ' repeats these writes.
                    If strBackEndDatabase = "SQL" Then
                        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
                        mGlob.DBNameforSQL = mGlob.GetDBNameForSQL(ADConnectionManager.SQLDatabaseCreation)
                        EvtLogListen.SQLDBName = ADConnectionManager.GetSQLDBName()
                        ' The comparison is case-sensitive; only an exact match with
                        ' mGlob.NTFS_AUDITOR counts as a single-instance database.
                        If String.Equals(ADConnectionManager.GetSQLDBName(), mGlob.NTFS_AUDITOR, StringComparison.InvariantCulture) Then
                            EvtLogListen.IsMultiInstanceDB = False
                        Else
                            EvtLogListen.IsMultiInstanceDB = True
                        End If
                        ' Fills in the authentication kind, the server and the user from the first
                        ' qualifying row of SQLServerDetails.xml.
                        Dim strDataBaseName As String = FindDatabase(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), IsWindowsSystem, strSQLServerName, strSQLUserName)
                        ADConnectionManager.SQLServerName = strSQLServerName
                        ADConnectionManager.SQLServerUserName = strSQLUserName
                        ' With Windows authentication no password is needed; otherwise the
                        ' password is fetched from the stored profile for the user name read from
                        ' the file.
                        If IsWindowsSystem Then
                            ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication
                        Else
                            ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication
                            ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(strSQLUserName)
                        End If
                    End If
                    objAuditor.CheckDataServiceTables()
                    Dim LogSettings As New Channel.EventLogSettings
                    With LogSettings
                        ' One bookmark file per host, named "<host>-bookmark.stream" in the
                        ' Bookmarks folder. Path.Combine given a one-element array returns that
                        ' element unchanged.
                        .BookmarkLocation = System.IO.Path.Combine({System.IO.Path.Combine(mGlob.CurrentPath("Bookmarks", True), (String.Concat(objSettings.HostName, "-", "bookmark.stream")))})
                        .EventIDs = objSettings.EventIDInfo
                        .LogPathName = "Security"
                        .PathType = PathType.LogName
                        .ReadExistingEvents = False
                        .TolerateQueryErrors = True
                        .IsWaitForHostIfNotReachable = True
                        .RefreshInterval = 1
                        ' The same XML query as the one built in ConstructEventLogQuery.
                        .EventQuery = strEachEventText
                    End With
                    EvtLogListen.LogSettings = LogSettings
                End With
                EvtLogListen.StartListening()
            End If
        Catch objException As OperationCanceledException
            mGlob.WriteToLog(Err.Number, objException.Message(), MetroFormName, "StartParalleEventTasking")
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, objException.Message(), MetroFormName, "StartParalellEventTasking")
            blnListeningFailed = True
        End Try
    End Sub

    ''' <summary>
    ''' FUNCTION to create Listener Mission Informations.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetListenerMissionDetails() As List(Of Channel.ListenerMissionSettings)
        ' Returns a new list holding the same mission objects, so changes made later by
        ' InitializeDefaultEventInfo affect those objects. It returns Nothing when the source is
        ' Nothing or an exception occurs, and an empty list when the source is empty.
        Dim lstListener As List(Of Channel.ListenerMissionSettings) = Nothing

        Try
            Dim lstDefinedMissions As List(Of Channel.ListenerMissionSettings) = Utilities.GetEmailAlertSettingsFromXML()

            If lstDefinedMissions Is Nothing Then
                Return Nothing
            End If

            lstListener = New List(Of Channel.ListenerMissionSettings)
            If lstDefinedMissions IsNot Nothing AndAlso lstDefinedMissions.Count > 0 Then
                lstListener.AddRange(lstDefinedMissions)
            End If

            Return lstListener
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, objException.Message(), MetroFormName, "GetListenerMissionDetails")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' A mission that names no event IDs of its own takes the ones of the command line (field 2),
    ''' without e-mail alerts.
    ''' </summary>
    Private Sub InitializeDefaultEventInfo(ByVal lstEventLogSettings As List(Of Channel.ListenerMissionSettings))
        If lstEventLogSettings Is Nothing Then Exit Sub
        For Each objSettings As Channel.ListenerMissionSettings In lstEventLogSettings
            ' Missions that already have event IDs are left unchanged.
            If objSettings.EventIDInfo Is Nothing OrElse objSettings.EventIDInfo.Count = 0 Then
                objSettings.EventIDInfo = New List(Of Channel.EventInfoSpecification)
                ' The IDs are trimmed here, unlike in the query. An empty field 2 yields one
                ' specification with an empty ID.
                For Each strEventID As String In strEachEventID.Split(","c)
                    objSettings.EventIDInfo.Add(New Channel.EventInfoSpecification(strEventID.Trim(), "", "False", "No", "", "", "", 0, ""))
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns True only when the Access data file is found or the SQL database check passes; any
    ''' other back-end value returns False. The back end tested here is the one already held by
    ''' ADConnectionManager, since field 15 is applied only later, in StartParalleEventTasking.
    ''' </summary>
    Private Function IsSQLServerSettingsAvailable() As Boolean
        Dim SQLConnSMC As SqlClient.SqlConnection = Nothing
        Dim errMessage As String = String.Empty
        Try
            If objAuditor Is Nothing Then objAuditor = New Audit
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If objAuditor.CheckForMDB("ChangeAuditor.dat") Then
                    Return True
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                mGlob.DBNameforSQL = mGlob.GetDBNameForSQL(ADConnectionManager.SQLDatabaseCreation)
                If objAuditor.CheckDB(NTFSChangeAuditorAnalyser.Database.SQLDBName) Then
                    Return True
                Else
                    errMessage = "Failed to create application database."
                    Return False
                End If
            End If
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, objException.Message(), MetroFormName, "IsSQLServerSettingsAvailable")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Creates the worker only once. Assigning it to the WithEvents field attaches the DoWork
    ''' handler.
    ''' </summary>
    Private Sub StartCollectingDataRecursively()
        Try
            If IsNothing(objbgworker) Then
                objbgworker = New System.ComponentModel.BackgroundWorker
                objbgworker.WorkerSupportsCancellation = True
            End If
            ' RunWorkerAsync throws InvalidOperationException while the worker is busy; the
            ' exception is caught and logged below.
            objbgworker.RunWorkerAsync()
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, objException.Message(), mGlob.gstrModuleName, "GenerateReport-FrmMonitor")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a one-time task, starting now, that runs NTFSChangeAuditorSchedule.exe from the
    ''' startup folder with the task name as its argument and with the highest privileges. Errors
    ''' are reported through errText and the log.
    ''' </summary>
    Private Sub CreateScheduleTaskRight(ByVal strTaskName As String, ByVal strUserName As String, ByVal strPassword As String, ByRef errText As String)
        Dim objSchedulerSetting As ScheduleTaskSettings = New ScheduleTaskSettings
        Try

            Try
                objSchedulerSetting.Triggers = New List(Of ScheduleTrigger)
                Dim objScheduleTigger As New ScheduleTrigger
                objScheduleTigger.EnableSchedule = True
                objScheduleTigger.ScheduleRunType = ScheduleTaskRunType.Once
                objScheduleTigger.StartDateTime = DateTime.Now
                objSchedulerSetting.Triggers.Add(objScheduleTigger)
                objSchedulerSetting.ScheduleTaskName = strTaskName
                objSchedulerSetting.UserName = strUserName    'provide direct username.
                objSchedulerSetting.Password = strPassword    'provide direct password
                objSchedulerSetting.EnableSchedule = True
                Dim taskActionInfo As New ScheduleTaskAction
                objSchedulerSetting.Actions = New List(Of ScheduleTaskAction)
                taskActionInfo.ActionType = ScheduleTaskActionType.StartProgram                               'provide execution
                taskActionInfo.ScheduleTaskRunnerAbsolutePath = Application.StartupPath & "\NTFSChangeAuditorSchedule.exe"            'your application path
                taskActionInfo.ScheduleTaskRunnerArguments = strTaskName  'parameters
                objSchedulerSetting.Actions.Add(taskActionInfo)
                objSchedulerSetting.RunHighestPrivileges = True
                Try
                    objSchedulerSetting.SaveSettings(errText)
                Catch objException As Exception
                    mGlob.WriteToLog(Err.Number, objException.Message(), MetroFormName, "SaveScheduleTaskSettings")
                End Try
            Catch objException As Exception
                mGlob.WriteToLog(Err.Number, objException.Message(), MetroFormName, "SaveScheduleTaskSettings")
            End Try
        Finally
            objSchedulerSetting = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' On failure objSession keeps the value it was passed, and the error is only logged.
    ''' </summary>
    Private Sub ConstructSessionForRemoteMachine(ByVal strHost As String, ByVal strAccessDomain As String, ByVal strAccessUserName As String, ByVal strAccessPwd As String, ByRef objSession As EventLogSession)
        Dim SecPwd As Security.SecureString = Nothing
        Try
            SecPwd = New Security.SecureString
            ' The password is copied into a SecureString one character at a time, because
            ' EventLogSession takes the password only in that form.
            Dim sPassword() As Char = strAccessPwd.ToCharArray()
            For Each letter As Char In sPassword
                SecPwd.AppendChar(letter)
            Next
            Dim strUserName As String = String.Empty
            If strAccessUserName.Contains("\") Then
                Dim strArrSplits() As String = strAccessUserName.Split("\")
                strUserName = strArrSplits(1)
            Else
                strUserName = strAccessUserName
            End If
            objSession = New EventLogSession(strHost, strAccessDomain, strUserName, SecPwd, SessionAuthentication.Negotiate)


        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, objException.Message(), MetroFormName, "ConstructSessionForRemoteMachine")
        End Try
    End Sub
    ''' <summary>
    ''' Returns the database name from the first row the filter selects and fills the ByRef outputs
    ''' from that same row. When the file, the table or a matching row is missing, the outputs keep
    ''' their incoming values and an empty string is returned.
    ''' </summary>
    Private Function FindDatabase(ByVal path As String, ByRef IsWindowsSystem As Boolean, ByRef strSQLServerName As String, ByRef strSQLServerUserName As String) As String
        Dim strDataBaseName As String = String.Empty
        Dim sdtDatabaseProfile As DataSet = New DataSet("DATABASEPROFILE")

        Try
            If System.IO.File.Exists(path) Then
                sdtDatabaseProfile.ReadXml(path)
                If sdtDatabaseProfile.Tables.Count > 0 Then
                    ' If the file has no "Database Details" table, the indexer returns Nothing and
                    ' the resulting exception is caught and logged.
                    Dim sdrData() As DataRow = sdtDatabaseProfile.Tables("Database Details").Select("[DATABASE]<>" & mGlob.Quotes(""))
                    For Each sdataRow As DataRow In sdrData
                        strDataBaseName = sdataRow("DATABASE").ToString
                        ' CType from String to Boolean accepts "True" or "False"; any other text
                        ' throws and is logged.
                        IsWindowsSystem = CType(sdataRow("Iswindows").ToString, Boolean)
                        strSQLServerName = sdataRow("SQLServerName").ToString
                        strSQLServerUserName = sdataRow("SQLServerUserName").ToString
                        Exit For
                    Next
                End If

            End If
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, objException.Message(), MetroFormName, "FindDatabase")
        End Try
        Return strDataBaseName
    End Function
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            ' CancelAsync only sets CancellationPending on the worker; the form is then closed
            ' straight away.
            objbgworker.CancelAsync()
            Me.Close()
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, objException.Message(), MetroFormName, "btnCancel_Click")
        End Try

    End Sub

End Class
