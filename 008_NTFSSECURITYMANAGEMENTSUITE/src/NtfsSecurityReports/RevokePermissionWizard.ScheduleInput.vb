' Handles the schedule page of the revoke-permission wizard. LoadTaskDetails reads a saved job
' through a late-bound scheduler object and copies its settings into a ReportSettings instance,
' calling FormatDateString for one schedule type. OnScheduleTypeChanged shows the panel that
' matches the chosen schedule type. ValidateInput and IsValidRunAsName check what the user entered
' before the task is saved. ShowPasswordDialog passes the shared _credentials object to the
' password form.
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support

Namespace NtfsSecurityReports
Partial Friend Class RevokePermissionWizard
    Inherits Form

    ''' <summary>
    ''' Returns False when details is Nothing or when creating the scheduler raises an error. Under
    ''' On Error Resume Next, a failing late-bound call does not stop the method; execution moves to
    ''' the next statement.
    ''' </summary>
    Private Function LoadTaskDetails(ByRef taskName As String, ByRef details As ReportSettings) As Boolean
        On Error Resume Next
        Dim lObjschd As Object = Nothing
        Dim lvarschd As Object = Nothing
        Dim lvartask As Object = Nothing
        Dim lvarfuls As Object = Nothing
        Dim lvarint As Object = Nothing
        Dim lvarmax As Object = Nothing
        Dim lvardom As Object = Nothing
        Dim lvarmot As Object = Nothing
        LoadTaskDetails = True

        If details Is Nothing Then
            LoadTaskDetails = False
            Exit Function
        End If

        Err.Clear()
        ' The scheduler is created from its ProgID, and its ScheduleHandle is set before any job
        ' is looked up.
        lObjschd = CreateObject("NTFSSecSuiteScheduleMgr.JobScheduler", "")
        lObjschd.ScheduleHandle = "NTFSSecSuiteScheduleMgrLIB_1286"

        ' A nonzero Err.Number counts as True here. The error is logged and the result becomes
        ' False, but the method goes on to read the job.
        If Err.Number Then
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "ModGlob", "GetTaskDetails")
            Err.Clear()
            LoadTaskDetails = False
        End If

        details.m_strTaskName = taskName
        lvartask = lObjschd.Job(taskName)
        ' Only the schedule at index 1 of the job is read; the account comes from the job itself.
        lvarschd = lvartask.Schedule(1)
        details.m_strRunAs = lvartask.Account
        details.m_lScheduleType = lvarschd.ScheduleType

        ' This first Select copies the fields that belong to each schedule type. Types 5 and 6
        ' copy nothing here.
        Select Case lvarschd.ScheduleType

            Case 0 ' Daily
                lvarschd.GetDaysInterval(details.m_varvnInterval)

            Case 1 ' Weekly
                lvarschd.GetWeekInfo(lvarint, lvarmax)
                details.m_varvnInterval = lvarint
                details.m_varvmsMax = lvarmax

            Case 2   ' Monthly
                lvarschd.GetMonthlyDateInfo(lvarint, lvarfuls)
                details.m_varvnInterval = lvarint
                details.m_varMonthsSel = lvarfuls

            Case 3   ' Monthly-DOW
                lvarschd.GetMonthlyDOWInfo(lvardom, lvarmot, lvarfuls)
                details.m_lRunWeek = lvardom
                details.m_lWeekDays = lvarmot
                details.m_varMonthsSel = lvarfuls

            Case 4
                details.m_strStartDate = FormatDateString(lvarschd.StartDate)

            Case 5
            Case 6

            ' For type 7 the idle values come from the task object, not the schedule, and go into
            ' the same interval and max fields used by type 1.
            Case 7
                lvartask.GetTaskIdleTime(lvarint, lvarfuls)
                details.m_varvnInterval = lvarint
                details.m_varvmsMax = lvarfuls

        End Select

        ' Types 0 to 4 carry dates, a start time and repeat settings; every other type has the
        ' end-date and repeat flags cleared.
        Select Case lvarschd.ScheduleType

            Case 0, 1, 2, 3, 4
                details.m_strStartDate = VB6.Format(lvarschd.StartDate, "MM/dd/yyyy")
                details.m_strEndDate = VB6.Format(lvarschd.EndDate, "MM/dd/yyyy")

                details.m_strStartTime = lvarschd.StartTime
                ' The end-date flag is set only when the scheduler reports a non-empty EndDate.
                details.m_blnEndDate = (lvarschd.EndDate <> "")

                Dim repeatCount As Object = Nothing
                Dim repeatDuration As Object = Nothing
                Dim repeatFlag As Object = Nothing
                lvarschd.GetRepeatTask(repeatCount, repeatDuration, repeatFlag)
                details.m_varRepeatCnt = CInt(repeatCount)
                details.m_varRepeatDur = CInt(repeatDuration)
                ' Repeat is on only when both values are nonzero. For example, count 3 with
                ' duration 0 gives False. If GetRepeatTask leaves the outputs Nothing, CInt turns
                ' them into 0, so repeat stays off.
                details.m_blnRepeat = (details.m_varRepeatCnt <> 0 And details.m_varRepeatDur <> 0)

            Case Else
                details.m_blnEndDate = False
                details.m_blnRepeat = False
        End Select

        ' Drops the late-bound references to the schedule, the job and the scheduler.
        lvarschd = Nothing
        lvartask = Nothing
        lObjschd = Nothing
        lObjschd = Nothing
    End Function

    ''' <summary>
    ''' Takes three numbers split by "/" or "-", where the first is the month. It rebuilds them as
    ''' second-MonthName(first)-third, so a first field of 7 produces July in the middle.
    ''' </summary>
    Private Function FormatDateString(ByVal dir As String) As String
        On Error Resume Next

        Dim pos1 As Short
        Dim pos2 As Short
        Dim pos3 As Short

        Err.Clear()
        ' When the text has no "/", InStr returns 0, and Mid with a length of -1 raises an error.
        ' That error sends parsing to the "-" branch below.
        pos1 = CShort(Mid(dir, 1, InStr(dir, "/") - 1))

        If Err.Number = 0 Then
            dir = Mid(dir, InStr(dir, "/") + 1)

            pos2 = CShort(Mid(dir, 1, InStr(dir, "/") - 1))

            dir = Mid(dir, InStr(dir, "/") + 1)
            pos3 = CShort(dir)
        Else
            Err.Clear()
            pos1 = CShort(Mid(dir, 1, InStr(dir, "-") - 1))

            If Err.Number = 0 Then
                dir = Mid(dir, InStr(dir, "-") + 1)
                pos2 = CShort(Mid(dir, 1, InStr(dir, "-") - 1))

                dir = Mid(dir, InStr(dir, "-") + 1)
                pos3 = CShort(dir)
            End If
        End If

        FormatDateString = CStr(pos2) & "-" _
            & MonthName(pos1) _
            & "-" _
            & CStr(pos3)
    End Function

    ''' <summary>
    ''' An empty or null name and a name that fails IsValidAccountName both return False and show a
    ''' tip on txtRunas. Any exception is logged, and the False set at the start is returned.
    ''' </summary>
    Public Function IsValidRunAsName(ByVal strRunAsUserName As String) As Boolean
        Dim varRetVal As Boolean = False
        Try
            If Not String.IsNullOrEmpty(strRunAsUserName) Then
                If NTFSSecurityManagementSuiteCommon.mGlob.IsValidAccountName(strRunAsUserName) Then
                    varRetVal = True
                Else
                    varRetVal = False
                    ReportHelpers.ShowTip(PathToolTip, "Enter a valid user name in domain\username format.", txtRunas, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, ToolTipIcon.Info)

                    ReportHelpers.ShowTip(PathToolTip, "Enter a valid user name in domain\username format.", txtRunas, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, ToolTipIcon.Info)
                End If
            Else
                varRetVal = False
                ReportHelpers.ShowTip(PathToolTip, "Enter a value for 'Run As'.", txtRunas, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, ToolTipIcon.Info)
                ReportHelpers.ShowTip(PathToolTip, "Enter a value for 'Run As'.", txtRunas, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, ToolTipIcon.Info)
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "IsValidRunAsName")
        End Try
        Return varRetVal
    End Function

    ''' <summary>
    ''' List index 0 to 3 shows the frame with the same number, and index 6 shows FrmScheduleInfo4.
    ''' Indexes 4 and 5 show no frame, and they also disable the start time and the Advanced button.
    ''' </summary>
    Private Sub OnScheduleTypeChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScheduleTask.SelectedIndexChanged
        FrmScheduleInfo0.Visible = (cboScheduleTask.SelectedIndex = 0)
        FrmScheduleInfo1.Visible = (cboScheduleTask.SelectedIndex = 1)
        FrmScheduleInfo2.Visible = (cboScheduleTask.SelectedIndex = 2)
        FrmScheduleInfo3.Visible = (cboScheduleTask.SelectedIndex = 3)
        FrmScheduleInfo4.Visible = (cboScheduleTask.SelectedIndex = 6)
        Select Case cboScheduleTask.SelectedIndex
            Case 0, 1, 2, 3
                dtpStartTime.Enabled = True
                cmdAdvanced.Enabled = True
            Case 4, 5, 6
                dtpStartTime.Enabled = False
                cmdAdvanced.Enabled = False
        End Select
        ShowScheduleFrame()
    End Sub

    ''' <summary>
    ''' Each Exit Function leaves the function at its default of False. Only in Create mode is the
    ''' task name checked, and a bad name moves focus to the name box only if that box can take it.
    ''' The branch is picked by the combo text, not its index.
    ''' </summary>
    Private Function ValidateInput(ByVal taskName As String, ByVal mode As String) As Boolean
        Dim BlnRetVal As Boolean = False
        Dim blnStatus As Boolean = False
        Dim strDays As String

        If mode = "Create" Then

            blnStatus = ReportHelpers.IsTaskNameValid(taskName, mode)

            If Not blnStatus Then
                If TxtTaskName.Enabled And TxtTaskName.Visible Then
                    TxtTaskName.Focus()
                End If

                Exit Function
            End If
        End If

        Select Case cboScheduleTask.Text
            Case "Monthly"

                If OptDay.Checked Then
                    ' ioint goes to ValidDayofMonth together with the selected months from
                    ' _credentials and is then written back to UDMonthDay. Any change the helper
                    ' makes to ioint therefore shows in the control.
                    Dim ioint As Short = UDMonthDay.Value

                    Dim blnDay As Boolean = ReportHelpers.ValidDayofMonth(CStr(_credentials.m_varMonthsSel), ioint)
                    UDMonthDay.Value = ioint
                    If blnDay = False Then Exit Function
                End If
            Case "Weekly"
                ' A short list of the checked day names is built, but only whether it is empty is
                ' tested. With no day checked, a message box appears and False is returned.
                strDays = ""

                If chkday0.CheckState = CheckState.Checked Then strDays = strDays & VB.Left(chkday0.Text, 3) & ", "
                If chkday1.CheckState = CheckState.Checked Then strDays = strDays & VB.Left(chkday1.Text, 3) & ", "
                If chkday2.CheckState = CheckState.Checked Then strDays = strDays & VB.Left(chkday2.Text, 3) & ", "
                If chkday3.CheckState = CheckState.Checked Then strDays = strDays & VB.Left(chkday3.Text, 3) & ", "
                If chkday4.CheckState = CheckState.Checked Then strDays = strDays & VB.Left(chkday4.Text, 3) & ", "
                If chkday5.CheckState = CheckState.Checked Then strDays = strDays & VB.Left(chkday5.Text, 3) & ", "
                If chkday6.CheckState = CheckState.Checked Then strDays = strDays & VB.Left(chkday6.Text, 3) & ", "
                If strDays = "" Then
                    MsgBox("Invalid weekly task. Ensure one or more days are checked", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                    Exit Function
                End If
        End Select
        BlnRetVal = True
        ValidateInput = BlnRetVal
    End Function

    Private Sub ShowPasswordDialog(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSetpassword.Click
        ' The password form receives the same _credentials object, so whatever it sets on
        ' m_TaskPWD can be seen from this form.
        My.Forms.frmPassword.m_TaskPWD = _credentials
        With My.Forms.frmPassword
            ' Works in twips and converts back to pixels. The top is this form's top, plus the
            ' client height minus the summary panel height, plus the label's top minus its height,
            ' plus 15 twips.
            .Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Top) + (VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(SummaryPanel.Height)) + (VB6.PixelsToTwipsY(lblScheduledTask.Top) - VB6.PixelsToTwipsY(lblScheduledTask.Height)) + 15)
            .Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Left) + VB6.PixelsToTwipsX(SummaryPanel.Left) + VB6.PixelsToTwipsX(lblScheduledTask.Left) + 30)
            .ShowDialog()
        End With
        ' Setting a My.Forms default instance to Nothing disposes it, so the next call gets a new
        ' password form.
        My.Forms.frmPassword = Nothing
        Me.Refresh()
    End Sub
End Class
End Namespace
