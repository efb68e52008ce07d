' The suite's Windows Task Scheduler settings (the change-auditor scheduler and evaluator, the
' uninstall wizard), registered through the Task Scheduler's own command, schtasks.exe.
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
        ''' Registers the task (replacing one of the same name) to run under UserName, with its first
        ''' trigger and action. When the Task Scheduler refuses it, errText holds the reason.
        ''' </summary>
        Public Sub SaveSettings(ByRef errText As String)
            errText = String.Empty
            Try
                Dim objTrigger As ScheduleTrigger = Triggers(0)
                Dim objAction As ScheduleTaskAction = Actions(0)
                Dim strArguments As String = String.Format("/Create /F /TN ""{0}"" /TR ""\""{1}\"" {2}"" /SD {3} /ST {4} /RU ""{5}"" /RP ""{6}""", ScheduleTaskName, objAction.ScheduleTaskRunnerAbsolutePath, objAction.ScheduleTaskRunnerArguments, objTrigger.StartDateTime.ToString(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern), objTrigger.StartDateTime.ToString("HH:mm"), UserName, Password)
                Select Case objTrigger.ScheduleRunType
                    Case ScheduleTaskRunType.Daily
                        strArguments &= " /SC DAILY /MO " & objTrigger.DaysInterval
                    Case ScheduleTaskRunType.Weekly
                        strArguments &= " /SC WEEKLY /MO " & objTrigger.WeeksInterval & " /D " & GetWeekDays(objTrigger.SelectedWeekDays)
                    Case Else
                        strArguments &= " /SC ONCE"
                End Select
                If RunHighestPrivileges Then strArguments &= " /RL HIGHEST"
                If RunSchTasks(strArguments, errText) = 0 AndAlso Not (EnableSchedule AndAlso objTrigger.EnableSchedule) Then
                    RunSchTasks(String.Format("/Change /TN ""{0}"" /DISABLE", ScheduleTaskName), errText)
                End If
            Catch ex As Exception
                errText = ex.Message
            End Try
        End Sub

        Public Function IsTaskExists(ByVal taskName As String) As Boolean
            Return RunSchTasks(String.Format("/Query /TN ""{0}""", taskName), String.Empty) = 0
        End Function

        Public Sub DeleteTask(ByVal taskName As String)
            Dim strError As String = String.Empty
            If RunSchTasks(String.Format("/Delete /F /TN ""{0}""", taskName), strError) <> 0 Then Throw New InvalidOperationException(strError)
        End Sub

        ''' <summary>Runs schtasks.exe; its error text comes back in strError when it fails.</summary>
        Private Shared Function RunSchTasks(ByVal strArguments As String, ByRef strError As String) As Integer
            Dim objStartInfo As New ProcessStartInfo("schtasks.exe", strArguments) With {.UseShellExecute = False, .CreateNoWindow = True, .RedirectStandardError = True, .RedirectStandardOutput = True}
            Using objProcess As Process = Process.Start(objStartInfo)
                objProcess.StandardOutput.ReadToEnd()
                Dim strStandardError As String = objProcess.StandardError.ReadToEnd()
                objProcess.WaitForExit()
                If objProcess.ExitCode <> 0 Then strError = strStandardError.Trim()
                Return objProcess.ExitCode
            End Using
        End Function

        ''' <summary>"Mon | Wed" gives "MON,WED"; a day is matched by its first three letters.</summary>
        Private Shared Function GetWeekDays(ByVal strWeekDays As String) As String
            Dim lstDays As New List(Of String)
            For Each strDay As String In strWeekDays.Split("|"c)
                strDay = strDay.Trim()
                If strDay.Length >= 3 Then lstDays.Add(strDay.Substring(0, 3).ToUpper())
            Next
            Return String.Join(",", lstDays)
        End Function
    End Class

End Namespace
