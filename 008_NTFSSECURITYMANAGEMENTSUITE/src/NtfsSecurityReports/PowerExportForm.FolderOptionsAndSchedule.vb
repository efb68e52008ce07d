' Saves per-folder sub-folder level options for a report, and loads a scheduled task's settings
' into the form's schedule controls. The save routine first deletes the report's existing rows
' from the specific-levels table. It then walks the folder grid, looks each folder up in the
' passed collection and adds one row per match, picking the Access or SQL helper by
' ADConnectionManager.BackEndDatabase at each step. The load routine first resets the schedule
' controls to defaults through ApplyDefaultSchedule, then reads the task's details and overwrites
' the controls only when the task already exists. The two monthly option handlers switch between
' the day-of-month control and the relative-week controls.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

#Region "SPECIFIC LEVELS OF A FOLDER"

    'Start of SaveFolderLevelOptionsForSecurityVulnerabilities


    Private Sub SaveFolderLevelOptionsForSecurityVulnerabilities(ByVal dbPath As String, ByVal reportName As String, ByVal reportId As String, _
                                ByVal tablePrefix As String, ByRef includeUpto As Boolean, _
                                ByRef includeOnlyOn As Boolean, ByRef includeAfter As Boolean, _
                                ByRef includeLeafNodes As Boolean, ByRef subFolderLevels As Integer, _
                                ByRef suffixValue As String, ByRef sharedFolders As Collection)

        On Error GoTo ThisError

        Dim conn As Object = Nothing
        Dim rs As Object = Nothing
        Dim upToText As String = String.Empty
        Dim onlyOnText As String = String.Empty
        Dim afterText As String = String.Empty
        Dim leafNodesText As String = String.Empty


        Dim suffixText As String = String.Empty

        Dim folderInfo As SharedFolderInfo

        Dim connOpened As Boolean = False
        Dim rsOpened As Boolean = False

        Dim nameParts() As String

        Dim rowIndex As Integer

        Dim levels As Integer

        ' Nothing is deleted or written unless ISEmpty reports neither the database path nor the
        ' report id as empty. The old rows are removed before the connection below is opened.
        If (Not ISEmpty(dbPath) And Not ISEmpty(reportId)) Then

            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                DeleteTableRows("[tblFolderPermSpecificLevels]", dbPath, "[ReportID] = " & Quotes(reportId))
                conn = CreateObject("ADODB.Connection")
                connOpened = OpenConnection(conn, dbPath)
            Else
                ' The SQL Server table name joins GetSQLTablesName(), tablePrefix and the base
                ' table name, and the recordset query below builds it the same way.
                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & tablePrefix & "tblFolderPermSpecificLevels]", dbPath, "[ReportID] = " & Quotes(reportId))
                connOpened = OpenDBConnectionEx(conn, dbPath)
            End If

            If (connOpened) Then

                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    rs = CreateObject("ADODB.Recordset")
                    ' WHERE 1=2 returns no rows, so the recordset is opened only to get the
                    ' table's columns for AddNew.
                    rsOpened = OpenRecordSet(rs, "SELECT * FROM [tblFolderPermSpecificLevels] WHERE 1=2", conn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    rsOpened = OpenRecordsetEx(conn, rs, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & tablePrefix & "tblFolderPermSpecificLevels] WHERE 1=2")
                End If

                If (rsOpened) Then

                    For rowIndex = 0 To grdFolders.Rows.Count - 1
                        ' Clearing Err for each row makes the Err.Number test below reflect only
                        ' this row's reads.
                        Err.Clear()
                        ' The grid's placeholder row for adding entries is not a folder and is
                        ' never saved.
                        If (grdFolders.Rows(rowIndex).Cells(0).Value = "Click here to add server or shared folder") Then Continue For
                        ' An entry such as "SRV1 (All Shares)" is split at "(" and trimmed to
                        ' "SRV1". The grid cell itself is rewritten, so both the collection lookup
                        ' and the saved Folder Path use the bare name.
                        If (grdFolders.Rows(rowIndex).Cells(0).Value.Contains(" (All Shares)")) Then
                            nameParts = grdFolders.Rows(rowIndex).Cells(0).Value.Split("(")
                            grdFolders.Rows(rowIndex).Cells(0).Value = nameParts(0).Trim
                        End If

                        ' A name that is not a key in sharedFolders is skipped and the remaining
                        ' rows are still saved.
                        If Not sharedFolders.Contains(grdFolders.Rows(rowIndex).Cells(0).Value) Then Continue For
                        folderInfo = sharedFolders(grdFolders.Rows(rowIndex).Cells(0).Value)

                        ' The four flags are stored as the strings "True" or "False" rather than
                        ' as booleans.
                        upToText = IIf(folderInfo.SubFolderLevelUpto, "True", "False")
                        onlyOnText = IIf(folderInfo.SubFolderLevelOnly, "True", "False")
                        afterText = IIf(folderInfo.SubFolderLevelAfter, "True", "False")
                        leafNodesText = IIf(folderInfo.SubFolderLevelLeafNodes, "True", "False")

                        levels = folderInfo.SubFolderLevelVulnerabilities
                        suffixText = folderInfo.SuffixValue

                        If (Err.Number = 0) Then

                            rs.AddNew()

                            rs("Folder Path") = grdFolders.Rows(rowIndex).Cells(0).Value
                            rs("ReportID").Value = reportId

                            rs("Include Upto") = upToText
                            rs("Include OnlyOn") = onlyOnText
                            rs("Include After") = afterText
                            rs("Include LeafNodes") = leafNodesText

                            rs("Sub-Folder Levels") = levels
                            rs("Suffix Value") = suffixText

                            rs.Update()

                        End If

                    Next rowIndex

                    ' The recordset is closed with the helper matching the back end that opened
                    ' it.
                    If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(rs, True)
                    Else
                        CloseRecordsetEx(rs)
                    End If

                End If

                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseConnection(conn)
                Else
                    CloseDBConnectionEx(conn)
                End If

            End If

        End If

' Reached both on normal completion and from the error handler, so the recordset and connection
' are released with the matching back-end helper either way.
ThisExit:
        If Not rs Is Nothing Then
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                CloseRecordset(rs, True)
            Else
                CloseRecordsetEx(rs)
            End If
        End If
        If Not conn Is Nothing Then
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                CloseConnection(conn)
            Else
                CloseDBConnectionEx(conn)
            End If
        End If
        Exit Sub

ThisError:
        ' Logs the error under this form and routine name, then resumes at ThisExit so the objects
        ' are still closed.
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerExport", "SaveFolderLevelOptionsForSecurityVulnerabilities")
        Resume ThisExit

    End Sub

#End Region

#Region " Scheduler Task"

    ''' <summary>
    ''' Returns False only when ApplyDefaultSchedule or LoadTaskDetails does. Under On Error Resume
    ''' Next, any other runtime error skips the failing statement, leaving that control at its
    ''' default, and the function still returns True.
    ''' </summary>
    Private Function LoadScheduleTask(ByRef taskName As String, ByRef task As ReportSettings) As Boolean

        On Error Resume Next

        ' The wait cursor is set back to the default on each return path.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim result As Boolean = ApplyDefaultSchedule(task)
        If (Not result) Then
            LoadScheduleTask = result
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Exit Function
        End If

        Err.Clear()

        ' Existence is checked before LoadTaskDetails runs, and m_blnIsReCreated is set True when
        ' no task named taskName existed at that point.
        Dim taskExists As Boolean = IsTaskExists(taskName)

        result = LoadTaskDetails(taskName, task)
        If (Not result) Then
            LoadScheduleTask = result
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Exit Function
        End If

        task.m_blnIsReCreated = Not taskExists

        Me.TxtTaskName.Text = task.m_strTaskName
        Me.txtRunas.Text = task.m_strRunAs

        ' Without an existing task, the controls keep the defaults set by ApplyDefaultSchedule.
        If taskExists Then
            ' Schedule types 0 to 2 map to the same combo index and later types shift down one. So
            ' types 2 and 3 both select index 2 and type 4 selects index 3, and the Monthly branch
            ' below tells types 2 and 3 apart.
            Me.cboScheduleTask.SelectedIndex = IIf(task.m_lScheduleType < 3, task.m_lScheduleType, task.m_lScheduleType - 1)
            Select Case Me.cboScheduleTask.Text
                Case "Daily"
                    Me.UDDay.Value = task.m_varvnInterval
                Case "Weekly"
                    Me.WeekIntervalUpDown.Value = task.m_varvnInterval
                    ' Each weekday box is checked when its caption, upper-cased and with the "&"
                    ' mnemonic removed, occurs anywhere in m_varvmsMax.
                    Me.chkday0.CheckState = IIf(InStr(task.m_varvmsMax, UCase(Replace(Me.chkday0.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                    Me.chkday1.CheckState = IIf(InStr(task.m_varvmsMax, UCase(Replace(Me.chkday1.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                    Me.chkday2.CheckState = IIf(InStr(task.m_varvmsMax, UCase(Replace(Me.chkday2.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                    Me.chkday3.CheckState = IIf(InStr(task.m_varvmsMax, UCase(Replace(Me.chkday3.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                    Me.chkday4.CheckState = IIf(InStr(task.m_varvmsMax, UCase(Replace(Me.chkday4.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                    Me.chkday5.CheckState = IIf(InStr(task.m_varvmsMax, UCase(Replace(Me.chkday5.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                    Me.chkday6.CheckState = IIf(InStr(task.m_varvmsMax, UCase(Replace(Me.chkday6.Text, "&", ""))) > 0, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                Case "Monthly"
                    If task.m_lScheduleType = 2 Then
                        Me.OptDay.Checked = True
                        ' The handler is called directly because OptDay is already checked from
                        ' the defaults, and setting Checked again raises no CheckedChanged event.
                        OnMonthlyDayChecked(Me.OptDay, New System.EventArgs())
                        Me.UDMonthDay.Value = task.m_varvnInterval
                    Else
                        Me.OptThe.Checked = True
                        ' Called directly so the relative-week controls are enabled before their
                        ' indexes are set.
                        OnMonthlyRelativeChecked(Me.OptThe, New System.EventArgs())
                        Me.WeekOrdinalComboBox.SelectedIndex = task.m_lRunWeek
                        Me.cboday.SelectedIndex = task.m_lWeekDays
                    End If
                Case "Once"
                    Me.DtpOnce.Value = CDate(task.m_strStartDate)
                ' These schedule types have no extra settings to load.
                Case "At System startup", "At Logon"
                Case "When idle"
                    Me.UDMin.Value = task.m_varvnInterval
            End Select

            ' Only the first four combo indexes use a start time. The start date and time strings
            ' are joined inside # delimiters and converted with CDate.
            Select Case Me.cboScheduleTask.SelectedIndex
                Case 0, 1, 2, 3
                    Me.dtpStartTime.Value = CDate("#" & task.m_strStartDate & " " & task.m_strStartTime & "#")
            End Select

        End If

        LoadScheduleTask = True
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Function

    ''' <summary>
    ''' Acts only once _isInitialized2 is set and only when OptDay becomes checked. Unchecking is
    ''' left to OnMonthlyRelativeChecked, which enables its own controls. Checked is read late-bound
    ''' from eventSender.
    ''' </summary>
    Private Sub OnMonthlyDayChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptDay.CheckedChanged

        If (Not _isInitialized2) Then
            Exit Sub
        End If
        If (eventSender.Checked) Then
            UpdateScheduleSummary()
            Me.cboday.Enabled = False
            Me.cboday.BackColor = System.Drawing.SystemColors.Control
            Me.WeekOrdinalComboBox.Enabled = False
            Me.WeekOrdinalComboBox.BackColor = System.Drawing.SystemColors.Control
            Me.UDMonthDay.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Counterpart of OnMonthlyDayChecked but with no _isInitialized2 check. It enables the weekday
    ''' and week-ordinal combos with a window background and disables the day-of-month spinner.
    ''' </summary>
    Private Sub OnMonthlyRelativeChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptThe.CheckedChanged

        If (eventSender.Checked) Then
            UpdateScheduleSummary()
            Me.UDMonthDay.Enabled = False
            Me.cboday.Enabled = True
            Me.cboday.BackColor = System.Drawing.SystemColors.Window
            Me.WeekOrdinalComboBox.Enabled = True
            Me.WeekOrdinalComboBox.BackColor = System.Drawing.SystemColors.Window
        End If

    End Sub

    ''' <summary>
    ''' Fills run-as and start time from GetDefaultSchedule and resets the other schedule controls
    ''' to fixed defaults: daily, intervals of 1, day 1 of the month, first list entries and 10 idle
    ''' minutes. The controls are reset even when GetDefaultSchedule reports failure, and its result
    ''' is what is returned.
    ''' </summary>
    Private Function ApplyDefaultSchedule(ByRef task As ReportSettings) As Boolean

        Dim defaultLoaded As Boolean

        defaultLoaded = GetDefaultSchedule(task)

        Me.txtRunas.Text = task.m_strRunAs
        Me.dtpStartTime.Value = CDate(task.m_strStartTime)

        Me.cboScheduleTask.SelectedIndex = 0
        Me.UDDay.Value = 1
        Me.WeekIntervalUpDown.Value = 1
        ' ClearWeekdayChecks runs before chkday0 is checked, so the check set next is kept.
        ClearWeekdayChecks()
        Me.chkday0.CheckState = System.Windows.Forms.CheckState.Checked
        Me.OptDay.Checked = True
        ' Called directly because setting OptDay.Checked raises CheckedChanged only when the value
        ' actually changes.
        Call OnMonthlyDayChecked(Me.OptDay, New System.EventArgs())
        Me.UDMonthDay.Value = 1
        Me.WeekOrdinalComboBox.SelectedIndex = 0
        Me.cboday.SelectedIndex = 0
        ' The one-time run defaults to the current moment.
        Me.DtpOnce.Value = Now
        Me.UDMin.Value = 10

        ApplyDefaultSchedule = defaultLoaded

    End Function

#End Region

End Class
End Namespace
