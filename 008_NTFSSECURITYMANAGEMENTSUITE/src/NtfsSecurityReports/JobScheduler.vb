Namespace NTFSSecSuiteScheduleMgr

    ''' <summary>
    ''' The schedule component (ProgID NTFSSecSuiteScheduleMgr.JobScheduler): reads and deletes the
    ''' program's tasks in the Windows Task Scheduler (service "Schedule.Service", root folder).
    ''' Where there is no Task Scheduler the calls raise the error the service gives, and the
    ''' callers' own error handling takes over.
    ''' </summary>
    Public Class JobScheduler

        ''' <summary>The caller's handle for the component; kept as given.</summary>
        Public Property ScheduleHandle As String

        Private Function RootFolder() As Object
            Dim service As Object = CreateObject("Schedule.Service")
            service.Connect()
            Return service.GetFolder("\")
        End Function

        ''' <summary>The scheduled task of this name; raises an error when there is none.</summary>
        Public Function Job(ByVal TaskName As String) As ScheduledJob
            Return New ScheduledJob(RootFolder().GetTask(TaskName))
        End Function

        Public Sub DeleteTask(ByVal TaskName As String)
            RootFolder().DeleteTask(TaskName, 0)
        End Sub

    End Class

    ''' <summary>One scheduled task: its run-as account, schedules (triggers) and idle settings.</summary>
    Public Class ScheduledJob

        Private ReadOnly _task As Object

        Public Sub New(ByVal task As Object)
            _task = task
        End Sub

        Public ReadOnly Property Account As String
            Get
                Return CStr(_task.Definition.Principal.UserId)
            End Get
        End Property

        ''' <summary>The schedule at this 1-based position.</summary>
        Public Function Schedule(ByVal Index As Integer) As JobSchedule
            Return New JobSchedule(_task.Definition.Triggers.Item(Index))
        End Function

        ''' <summary>One line of text per schedule of the task.</summary>
        Public Function GetSchedules(ByVal Reserved As Object) As String()
            Dim count As Integer = CInt(_task.Definition.Triggers.Count)
            Dim texts(Math.Max(count, 1) - 1) As String
            texts(0) = String.Empty
            For i As Integer = 1 To count
                texts(i - 1) = Schedule(i).Description
            Next
            Return texts
        End Function

        ''' <summary>Minutes the computer must be idle, and minutes to wait for it.</summary>
        Public Sub GetTaskIdleTime(ByRef IdleMinutes As Object, ByRef DeadlineMinutes As Object)
            IdleMinutes = JobSchedule.Minutes(_task.Definition.Settings.IdleSettings.IdleDuration)
            DeadlineMinutes = JobSchedule.Minutes(_task.Definition.Settings.IdleSettings.WaitTimeout)
        End Sub

    End Class

    ''' <summary>
    ''' One schedule (trigger). ScheduleType: 0 daily, 1 weekly, 2 monthly (dates), 3 monthly
    ''' (day of week), 4 once, 5 at system start, 6 at logon, 7 when idle.
    ''' </summary>
    Public Class JobSchedule

        Private ReadOnly _trigger As Object

        Public Sub New(ByVal trigger As Object)
            _trigger = trigger
        End Sub

        Friend Shared Function Minutes(ByVal isoDuration As Object) As Integer
            If String.IsNullOrEmpty(CStr(isoDuration)) Then Return 0
            Return CInt(System.Xml.XmlConvert.ToTimeSpan(CStr(isoDuration)).TotalMinutes)
        End Function

        Private Shared Function Boundary(ByVal value As Object) As String
            If String.IsNullOrEmpty(CStr(value)) Then Return String.Empty
            Return CStr(value)
        End Function

        Public ReadOnly Property ScheduleType As Integer
            Get
                ' Task Scheduler trigger types: 1 time, 2 daily, 3 weekly, 4 monthly,
                ' 5 monthly day-of-week, 6 idle, 8 boot, 9 logon.
                Select Case CInt(_trigger.Type)
                    Case 2 : Return 0
                    Case 3 : Return 1
                    Case 4 : Return 2
                    Case 5 : Return 3
                    Case 1 : Return 4
                    Case 8 : Return 5
                    Case 9 : Return 6
                    Case 6 : Return 7
                    Case Else : Return -1
                End Select
            End Get
        End Property

        ''' <summary>The date part (yyyy-MM-dd) of a boundary.</summary>
        Private Shared Function DateOf(ByVal value As Object) As String
            Dim b As String = Boundary(value)
            Return If(b.Length >= 10, b.Substring(0, 10), b)
        End Function

        Public ReadOnly Property StartDate As String
            Get
                Return DateOf(_trigger.StartBoundary)
            End Get
        End Property

        Public ReadOnly Property EndDate As String
            Get
                Return DateOf(_trigger.EndBoundary)
            End Get
        End Property

        Public ReadOnly Property StartTime As String
            Get
                Dim b As String = Boundary(_trigger.StartBoundary)
                Return If(b.Length >= 16, b.Substring(11, 5), String.Empty)
            End Get
        End Property

        Public Sub GetDaysInterval(ByRef Interval As Object)
            Interval = CInt(_trigger.DaysInterval)
        End Sub

        Public Sub GetWeekInfo(ByRef Interval As Object, ByRef DaysOfWeek As Object)
            Interval = CInt(_trigger.WeeksInterval)
            DaysOfWeek = CInt(_trigger.DaysOfWeek)
        End Sub

        Public Sub GetMonthlyDateInfo(ByRef DaysOfMonth As Object, ByRef MonthsOfYear As Object)
            DaysOfMonth = CInt(_trigger.DaysOfMonth)
            MonthsOfYear = CInt(_trigger.MonthsOfYear)
        End Sub

        Public Sub GetMonthlyDOWInfo(ByRef WeeksOfMonth As Object, ByRef DaysOfWeek As Object, ByRef MonthsOfYear As Object)
            WeeksOfMonth = CInt(_trigger.WeeksOfMonth)
            DaysOfWeek = CInt(_trigger.DaysOfWeek)
            MonthsOfYear = CInt(_trigger.MonthsOfYear)
        End Sub

        ''' <summary>Repeat every Interval minutes for Duration minutes; Flag: stop at the end.</summary>
        Public Sub GetRepeatTask(ByRef Interval As Object, ByRef Duration As Object, ByRef Flag As Object)
            Interval = Minutes(_trigger.Repetition.Interval)
            Duration = Minutes(_trigger.Repetition.Duration)
            Flag = CBool(_trigger.Repetition.StopAtDurationEnd)
        End Sub

        Public ReadOnly Property Description As String
            Get
                Dim text As String
                Select Case ScheduleType
                    Case 0 : text = "At " & StartTime & " every " & CInt(_trigger.DaysInterval) & " day(s)"
                    Case 1 : text = "At " & StartTime & " every " & CInt(_trigger.WeeksInterval) & " week(s)"
                    Case 2, 3 : text = "At " & StartTime & " monthly"
                    Case 4 : text = "At " & StartTime & " on " & StartDate
                    Case 5 : Return "At system startup"
                    Case 6 : Return "At logon"
                    Case 7 : Return "When computer is idle"
                    Case Else : Return String.Empty
                End Select
                If ScheduleType <> 4 Then text = text & ", starting " & StartDate
                Return text
            End Get
        End Property

    End Class

End Namespace
