' Reads a scheduled job's settings through a late-bound scheduler object into a ReportSettings
' record, writes the form's current schedule choices as one readable sentence in lblSelected, and
' keeps the export-path and mail controls in step with the chosen file format and checkboxes.
' UpdateScheduleSummary reads repeat, month and date fields from _currentTask, the same
' ReportSettings fields that LoadTaskDetails fills. FormatDateString and FormatTimeOfDay turn raw
' date and time values into display text. Both control handlers subscribe to
' cbofileformat.SelectedIndexChanged, so a format change runs both, and they overlap on the
' export-path controls.
Namespace NtfsSecurityReports
Partial Friend Class PowerExportForm
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so that Handles clauses in this class can bind to their events; the
    ''' export label, box and browse button are always enabled or disabled together.
    ''' </summary>
    Public WithEvents txtExportPath As System.Windows.Forms.TextBox
    Public WithEvents CmdBrowse As System.Windows.Forms.Button
    Public WithEvents lblExportPath As System.Windows.Forms.Label
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents lblSelected As System.Windows.Forms.Label

    ''' <summary>
    ''' Returns False when details is Nothing, and also when the job, its first schedule, the
    ''' account or the schedule type cannot be read. A failure to create or configure the scheduler
    ''' is logged and makes the result False, but the method carries on.
    ''' </summary>
    Private Function LoadTaskDetails(ByRef taskName As String, _
                         ByRef details As ReportSettings) As Boolean
        ' With On Error Resume Next, any failing late-bound call is skipped and the next line
        ' runs. The result reflects the scheduler creation step and the job and schedule reads,
        ' and fields whose reads fail keep their prior values.
        On Error Resume Next
        Dim success As Boolean
        Dim job As Object
        Dim scheduler As Object = Nothing, schedule As Object = Nothing
        Dim runWeek As Object = Nothing, maxValue As Object = Nothing
        Dim interval As Object = Nothing, monthsSel As Object = Nothing
        Dim weekDays As Object = Nothing


        ' Exit Function below returns the function's own return value, not success, and that value
        ' is still the default False.
        success = True
        If details Is Nothing Then
            success = False
            Exit Function
        End If
        ' Clears any earlier error so that the check below reports only failures from creating the
        ' scheduler and setting ScheduleHandle.
        Err.Clear()
        scheduler = CreateObject("NTFSSecSuiteScheduleMgr.JobScheduler")
        scheduler.ScheduleHandle = "YOUR_SCHEDULER_LICENSE_KEY"
        If Err.Number <> 0 Then
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "ModGlob", "GetTaskDetails")
            Err.Clear()
            success = False
        End If
        ' The task name is stored before the job lookup, so details keeps it even when the lookup
        ' fails.
        details.m_strTaskName = taskName
        job = scheduler.Job(taskName)
        schedule = job.Schedule(1)
        details.m_strRunAs = job.Account
        details.m_lScheduleType = schedule.ScheduleType
        ' Catches an error from any of the four reads above; if the scheduler was never created,
        ' each call fails and this path returns False.
        If Err.Number <> 0 Then
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "ModGlob", "GetTaskDetails")
            Err.Clear()
            Return False
        End If
        ' Each schedule type reuses the same few fields for different data; for example, type 7
        ' stores the two idle-time values in m_varvnInterval and m_varvmsMax. Types 5 and 6 read
        ' nothing here.
        Select Case schedule.ScheduleType
            Case 0
                schedule.GetDaysInterval(details.m_varvnInterval)
            Case 1
                schedule.GetWeekInfo(interval, maxValue)
                details.m_varvnInterval = interval
                details.m_varvmsMax = maxValue
            Case 2
                schedule.GetMonthlyDateInfo(interval, monthsSel)
                details.m_varvnInterval = interval
                details.m_varMonthsSel = monthsSel
            Case 3
                schedule.GetMonthlyDOWInfo(runWeek, weekDays, monthsSel)
                details.m_lRunWeek = runWeek
                details.m_lWeekDays = weekDays
                details.m_varMonthsSel = monthsSel
            Case 4
                details.m_strStartDate = FormatDateString(schedule.StartDate)
            Case 5
            Case 6
            Case 7
                job.GetTaskIdleTime(interval, monthsSel)
                details.m_varvnInterval = interval
                details.m_varvmsMax = monthsSel
        End Select
        ' Only types 0 to 4 carry dates, a start time and repeat data. For type 4, the start date
        ' set above is replaced here in the current culture's form, which CDate reads back.
        Select Case schedule.ScheduleType
            Case 0 To 4
                Dim repeatCount As Object = Nothing, repeatDuration As Object = Nothing, repeatEnd As Object = Nothing
                details.m_strStartDate = FormatDateTime(CDate(schedule.StartDate), DateFormat.GeneralDate)
                details.m_strEndDate = FormatDateTime(CDate(schedule.EndDate), DateFormat.GeneralDate)
                details.m_strStartTime = schedule.StartTime
                ' The end-date flag depends only on whether the scheduler returns a non-empty
                ' EndDate string.
                details.m_blnEndDate = (schedule.EndDate <> "")
                schedule.GetRepeatTask(repeatCount, repeatDuration, repeatEnd)
                details.m_varRepeatCnt = repeatCount
                details.m_varRepeatDur = repeatDuration
                ' Repeat counts as set only when both count and duration are non-zero; either one
                ' alone leaves it off.
                details.m_blnRepeat = (details.m_varRepeatCnt <> 0 And details.m_varRepeatDur <> 0)
            Case Else
                details.m_blnEndDate = False
                details.m_blnRepeat = False
        End Select
        schedule = Nothing
        job = Nothing
        scheduler = Nothing
        scheduler = Nothing
        Return success
    End Function
    ''' <summary>
    ''' Splits the text into month, day and year on "/" and, if that fails, on "-", then rebuilds it
    ''' day first with the full month name; month 3 and day 14 give "14-March-" followed by the
    ''' year.
    ''' </summary>
    Private Function FormatDateString(ByVal dateText As String) As String

        On Error Resume Next

        Err.Clear()
        Dim day, month As Short
        Dim year As Short
        ' When the text has no "/", InStr gives 0, Mid gets a length of -1 and raises, which
        ' leaves Err set and sends the parse to the "-" branch.
        month = Mid(dateText, 1, InStr(dateText, "/") - 1)
        If Err.Number = 0 Then
            dateText = Mid(dateText, InStr(dateText, "/") + 1)
            day = Mid(dateText, 1, InStr(dateText, "/") - 1)
            dateText = Mid(dateText, InStr(dateText, "/") + 1)
            year = dateText
        Else
            Err.Clear()
            month = Mid(dateText, 1, InStr(dateText, "-") - 1)
            If Err.Number = 0 Then
                dateText = Mid(dateText, InStr(dateText, "-") + 1)
                day = Mid(dateText, 1, InStr(dateText, "-") - 1)
                dateText = Mid(dateText, InStr(dateText, "-") + 1)
                year = dateText
            End If
        End If
        Return day & "-" & MonthName(month, False) & "-" & year
    End Function
    ''' <summary>
    ''' Unchecks all seven weekday boxes, so a weekly summary lists no days until some box is
    ''' checked again.
    ''' </summary>
    Private Sub ClearWeekdayChecks()

        chkday0.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday1.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday2.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday3.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday4.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday5.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkday6.CheckState = System.Windows.Forms.CheckState.Unchecked
    End Sub
    ''' <summary>
    ''' Does nothing until _isInitialized2 is set. It builds a time prefix, adds the pattern for the
    ''' selected schedule kind, and then adds start and end dates taken from _currentTask rather
    ''' than from the date controls.
    ''' </summary>
    Private Sub UpdateScheduleSummary()

        If _isInitialized2 = False Then Exit Sub
        Dim monthIndex As Short
        Dim monthNames() As String
        Dim text As String
        Dim task As ReportSettings: task = _currentTask
        lblSelected.Text = ""
        ' Only the first four combo entries get a time prefix; the startup, logon and idle cases
        ' further down replace the whole text anyway.
        If cboScheduleTask.SelectedIndex < 4 Then
            If task.m_blnRepeat Then
                lblSelected.Text = "Every "
                ' Repeat values are in minutes: 120 shows as "Every 2 hour(s)", while 90 stays
                ' "Every 90 minute(s)".
                If (task.m_varRepeatCnt Mod 60) = 0 Then
                    lblSelected.Text = lblSelected.Text & task.m_varRepeatCnt / 60 & " hour(s)"
                Else
                    lblSelected.Text = lblSelected.Text & task.m_varRepeatCnt & " minute(s)"
                End If
                lblSelected.Text = lblSelected.Text & " from "
                lblSelected.Text = lblSelected.Text & FormatTimeOfDay(dtpStartTime.Value) & " for "
                ' The duration follows the same rule, so 180 reads "for 3 hour(s)" and 45 reads
                ' "for 45 minute(s)".
                If (task.m_varRepeatDur Mod 60) = 0 Then
                    lblSelected.Text = lblSelected.Text & task.m_varRepeatDur / 60 & " hour(s)"
                Else
                    lblSelected.Text = lblSelected.Text & task.m_varRepeatDur & " minute(s)"
                End If
            Else
                lblSelected.Text = "At "
                lblSelected.Text = lblSelected.Text & FormatTimeOfDay(dtpStartTime.Value)
            End If
        End If
        Select Case cboScheduleTask.Text
            Case "Daily"
                lblSelected.Text = lblSelected.Text & " every "
                If UDDay.Value = 1 Then
                    lblSelected.Text = lblSelected.Text & "day"
                Else
                    lblSelected.Text = lblSelected.Text & UDDay.Value & " days"
                End If
            Case "Weekly"
                text = ""
                ' Each checked day adds the first three characters of its caption and ", "; the
                ' trailing separator is removed below.
                If chkday0.CheckState = System.Windows.Forms.CheckState.Checked Then text = text & Microsoft.VisualBasic.Left(chkday0.Text, 3) & ", "
                If chkday1.CheckState = System.Windows.Forms.CheckState.Checked Then text = text & Microsoft.VisualBasic.Left(chkday1.Text, 3) & ", "
                If chkday2.CheckState = System.Windows.Forms.CheckState.Checked Then text = text & Microsoft.VisualBasic.Left(chkday2.Text, 3) & ", "
                If chkday3.CheckState = System.Windows.Forms.CheckState.Checked Then text = text & Microsoft.VisualBasic.Left(chkday3.Text, 3) & ", "
                If chkday4.CheckState = System.Windows.Forms.CheckState.Checked Then text = text & Microsoft.VisualBasic.Left(chkday4.Text, 3) & ", "
                If chkday5.CheckState = System.Windows.Forms.CheckState.Checked Then text = text & Microsoft.VisualBasic.Left(chkday5.Text, 3) & ", "
                If chkday6.CheckState = System.Windows.Forms.CheckState.Checked Then text = text & Microsoft.VisualBasic.Left(chkday6.Text, 3) & ", "
                ' If no weekday is checked, the weekly case adds nothing after the time prefix.
                If text <> "" Then
                    text = Microsoft.VisualBasic.Left(text, Len(text) - 2)
                    lblSelected.Text = lblSelected.Text & " every " & text & " of every "
                    If WeekIntervalUpDown.Value = 1 Then
                        lblSelected.Text = lblSelected.Text & "week"
                    Else
                        lblSelected.Text = lblSelected.Text & WeekIntervalUpDown.Value & " weeks"
                    End If
                End If
            Case "Monthly"
                lblSelected.Text = lblSelected.Text & " on "
                If OptDay.Checked = True Then
                    lblSelected.Text = lblSelected.Text & "day " & UDMonthDay.Value
                Else
                    If OptThe.Checked = True Then
                        lblSelected.Text = lblSelected.Text & "the " & LCase(WeekOrdinalComboBox.Text) & " " & Microsoft.VisualBasic.Left(cboday.Text, 3)
                    End If
                End If
                text = "every month"
                ' A list of exactly twelve "|"-separated entries (UBound 11) keeps "every month".
                ' Any other list is shortened name by name, so " january" becomes "Jan".
                monthNames = Split(task.m_varMonthsSel, "|")
                If UBound(monthNames) <> 11 Then
                    text = ""
                    For monthIndex = 0 To UBound(monthNames)
                        monthNames(monthIndex) = Trim(monthNames(monthIndex))
                        text = text & UCase(Microsoft.VisualBasic.Left(monthNames(monthIndex), 1)) & LCase(Mid(monthNames(monthIndex), 2, 2)) & ", "
                    Next monthIndex
                    ' Len returns 0 for an empty list, so the trailing ", " is stripped only when
                    ' at least one name was added.
                    If Len(text) Then text = Microsoft.VisualBasic.Left(text, Len(text) - 2)
                End If
                lblSelected.Text = lblSelected.Text & " of " & text
            Case "Once"
                ' Once and the three event-triggered kinds leave early, so they never get the
                ' starting and ending dates appended below.
                lblSelected.Text = lblSelected.Text & " on " & DtpOnce.Value.Date
                Exit Sub
            Case "At System startup"
                lblSelected.Text = "Run at system startup"
                Exit Sub
            Case "At Logon"
                lblSelected.Text = "Run at user logon"
                Exit Sub
            Case "When idle"
                lblSelected.Text = "Run When idle"
                Exit Sub
        End Select
        ' The stored start date is parsed back with CDate under the current culture before it is
        ' reformatted.
        If task.m_strStartDate <> "" Then
            lblSelected.Text = lblSelected.Text & ", starting " & FormatDateTime(CDate(task.m_strStartDate), DateFormat.GeneralDate)
        End If
        ' An end date is shown only when the flag is set and the stored text is not empty
        ' according to mGlob.ISEmpty.
        If task.m_blnEndDate Then
            If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(task.m_strEndDate) Then
                lblSelected.Text = lblSelected.Text & " and ending " & FormatDateTime(CDate(task.m_strEndDate), DateFormat.GeneralDate)
            End If
        End If
        task = Nothing
    End Sub
    ''' <summary>
    ''' Converts to a 12-hour clock: hour 0 becomes 12 AM, hour 12 stays 12 PM and hour 13 becomes
    ''' 01 PM. Because the suffix already starts with a space, the result has two spaces before AM
    ''' or PM.
    ''' </summary>
    Private Function FormatTimeOfDay(ByVal value As DateTime) As String
        Dim hour, minute As Short
        Dim suffix As String
        hour = DateAndTime.Hour(value)
        minute = DateAndTime.Minute(value)
        suffix = IIf(hour <= 11, " AM", " PM")
        If hour > 12 Then hour = hour - 12
        If hour = 0 Then hour = 12
        FormatTimeOfDay = Format(hour, "0#") & ":" & Format(minute, "0#") & " " & suffix
    End Function
    ''' <summary>
    ''' Runs when the file format changes and when the mail box is toggled. XLS shows the Excel
    ''' version picker and selects its first entry. SQL disables the path and mail controls, and any
    ''' other format enables them again.
    ''' </summary>
    Private Sub OnExportFormatChanged(ByVal sender As Object, _
                       ByVal e As System.EventArgs) Handles cbofileformat.SelectedIndexChanged, chkemail.CheckedChanged
        Dim optionsEnabled As Boolean = False
        ' This test is case-sensitive, while the SQL test below ignores case.
        If cbofileformat.Text = "XLS" Then
            cmbExcelVersion.Visible = True
            lblExcelVersion.Visible = True
            If cmbExcelVersion.Items.Count > 0 Then
                cmbExcelVersion.SelectedIndex = 0
            End If
        Else
            cmbExcelVersion.Visible = False
            lblExcelVersion.Visible = False
        End If
        If String.Equals(cbofileformat.Text, "SQL", System.StringComparison.InvariantCultureIgnoreCase) Then
            lblExportPath.Enabled = False
            txtExportPath.Enabled = False
            CmdBrowse.Enabled = False
            ' If chkemail was checked, unchecking it raises CheckedChanged, which runs this
            ' handler again; that second pass takes the SQL branch too and finds nothing left to
            ' change.
            chkemail.Checked = False
            chkemail.Enabled = False
            lbltoaddress.Enabled = False
            txttoaddress.Enabled = False
            _additionalMailSettings.lblMailSubject.Enabled = False
            _additionalMailSettings.txtMailSubject.Enabled = False
            cmdAdditionalSettings.Enabled = False
        Else
            ' Path controls are enabled here only when export is checked; otherwise they keep the
            ' state that UpdateExportControls gave them.
            If ChkExport.Checked Then
                lblExportPath.Enabled = True
                txtExportPath.Enabled = True
                CmdBrowse.Enabled = True
            End If
            chkemail.Enabled = True
            lbltoaddress.Enabled = True
            txttoaddress.Enabled = True
            _additionalMailSettings.lblMailSubject.Enabled = True
            _additionalMailSettings.txtMailSubject.Enabled = True
            cmdAdditionalSettings.Enabled = True
        End If
        ' This runs last, so the mail detail controls always end up following chkemail. That
        ' overrides the enabling just above, while chkemail itself stays as set.
        If chkemail.Checked Then
            optionsEnabled = True
        Else
            optionsEnabled = False
        End If
        lbltoaddress.Enabled = optionsEnabled
        txttoaddress.Enabled = optionsEnabled
        _additionalMailSettings.txtMailSubject.Enabled = optionsEnabled
        _additionalMailSettings.lblMailSubject.Enabled = optionsEnabled
        cmdAdditionalSettings.Enabled = optionsEnabled
    End Sub

#Region "******** Export Tab Events ********"

    ''' <summary>
    ''' Enables the export path only when export is checked and the format is not SQL. A disabled
    ''' path box also gets the control background colour so that it looks greyed out.
    ''' </summary>
    Private Sub UpdateExportControls(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkExport.CheckedChanged, cbofileformat.SelectedIndexChanged
        ' Hides any tooltip still showing on the mail address box before the export controls
        ' change.
        If ToolTip1.Active = True Then
            ToolTip1.Hide(txttoaddress)
        End If
        Dim Flag As Boolean
        Flag = (ChkExport.CheckState = CheckState.Checked And Not String.Equals(cbofileformat.Text, "SQL", System.StringComparison.InvariantCultureIgnoreCase))
        lblExportPath.Enabled = Flag
        CmdBrowse.Enabled = Flag
        txtExportPath.Enabled = Flag
        ' IIf evaluates both colour arguments, and the chosen OLE value is converted back to a
        ' Color for BackColor.
        txtExportPath.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(Flag = True, System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Window), System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control))))
    End Sub

#End Region

End Class
End Namespace
