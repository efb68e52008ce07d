Imports Microsoft.Win32.TaskScheduler

' The suite's Windows Task Scheduler settings (the change-auditor scheduler and evaluator, the
' uninstall wizard), registered through the TaskScheduler package.
Namespace Global.PelveraTaskScheduler

    Public Enum ScheduleTaskRunType
        Once
        Daily
        Weekly
    End Enum

    Public Enum ScheduleTaskActionType
        StartProgram
    End Enum

    Public Class ScheduleTrigger
        Public Property EnableSchedule As Boolean
        Public Property ScheduleRunType As ScheduleTaskRunType
        Public Property StartDateTime As Date
        Public Property DaysInterval As Integer = 1
        Public Property WeeksInterval As Integer = 1
        ''' <summary>Day names separated by "|", e.g. "Mon | Wed".</summary>
        Public Property SelectedWeekDays As String = String.Empty
    End Class

    Public Class ScheduleTaskAction
        Public Property ActionType As ScheduleTaskActionType
        Public Property ScheduleTaskRunnerAbsolutePath As String
        Public Property ScheduleTaskRunnerArguments As String
    End Class

    Public Class ScheduleTaskSettings
        Public Property Triggers As List(Of ScheduleTrigger)
        Public Property Actions As List(Of ScheduleTaskAction)
        Public Property ScheduleTaskName As String
        Public Property UserName As String
        Public Property Password As String
        Public Property EnableSchedule As Boolean
        Public Property RunHighestPrivileges As Boolean

        ''' <summary>
        ''' Registers the task (replacing one of the same name) to run under UserName. When the Task
        ''' Scheduler refuses it, errText holds the reason and nothing is registered.
        ''' </summary>
        Public Sub SaveSettings(ByRef errText As String)
            errText = String.Empty
            Try
                Using objService As New TaskService
                    Dim objDefinition As TaskDefinition = objService.NewTask()
                    objDefinition.Settings.Enabled = EnableSchedule
                    If RunHighestPrivileges Then objDefinition.Principal.RunLevel = TaskRunLevel.Highest
                    For Each objTrigger As ScheduleTrigger In Triggers
                        Dim objTaskTrigger As Trigger
                        Select Case objTrigger.ScheduleRunType
                            Case ScheduleTaskRunType.Daily
                                objTaskTrigger = New DailyTrigger(CShort(objTrigger.DaysInterval))
                            Case ScheduleTaskRunType.Weekly
                                objTaskTrigger = New WeeklyTrigger(GetWeekDays(objTrigger.SelectedWeekDays), CShort(objTrigger.WeeksInterval))
                            Case Else
                                objTaskTrigger = New TimeTrigger()
                        End Select
                        objTaskTrigger.StartBoundary = objTrigger.StartDateTime
                        objTaskTrigger.Enabled = objTrigger.EnableSchedule
                        objDefinition.Triggers.Add(objTaskTrigger)
                    Next
                    For Each objAction As ScheduleTaskAction In Actions
                        objDefinition.Actions.Add(New ExecAction(objAction.ScheduleTaskRunnerAbsolutePath, objAction.ScheduleTaskRunnerArguments, IO.Path.GetDirectoryName(objAction.ScheduleTaskRunnerAbsolutePath)))
                    Next
                    objService.RootFolder.RegisterTaskDefinition(ScheduleTaskName, objDefinition, TaskCreation.CreateOrUpdate, UserName, Password, TaskLogonType.Password)
                End Using
            Catch ex As Exception
                errText = ex.Message
            End Try
        End Sub

        Public Function IsTaskExists(ByVal taskName As String) As Boolean
            Using objService As New TaskService
                Return objService.GetTask(taskName) IsNot Nothing
            End Using
        End Function

        Public Sub DeleteTask(ByVal taskName As String)
            Using objService As New TaskService
                objService.RootFolder.DeleteTask(taskName, False)
            End Using
        End Sub

        ''' <summary>"Mon | Wed" gives Monday and Wednesday; a name is matched by its first three letters.</summary>
        Private Shared Function GetWeekDays(ByVal strWeekDays As String) As DaysOfTheWeek
            Dim enmDays As DaysOfTheWeek = 0
            For Each strDay As String In strWeekDays.Split("|"c)
                strDay = strDay.Trim()
                If strDay.Length < 3 Then Continue For
                For Each enmDay As DayOfWeek In [Enum].GetValues(GetType(DayOfWeek))
                    If enmDay.ToString().StartsWith(strDay.Substring(0, 3), StringComparison.OrdinalIgnoreCase) Then
                        enmDays = enmDays Or CType(1 << CInt(enmDay), DaysOfTheWeek)
                    End If
                Next
            Next
            Return enmDays
        End Function
    End Class

End Namespace
