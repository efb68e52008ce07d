Namespace NtfsSecurityReports
''' <summary>
''' A Power Export task as the export wizards create or edit it (Mode "Create" or "Edit").
''' </summary>
Friend Class TaskSettings
    Public Property TaskName As String = vbNullString
    Public Property Mode As String = vbNullString
    Public Property TaskType As ReportHelpers.TaskKind = ReportHelpers.TaskKind.TaskTypeUnknown
    Public Property IsDirty As Boolean
    Public Property TaskError As Boolean
    Public Property HasCustomData As Boolean
    Public Property ScheduledReportCategory As Integer
    Public Property HasReportRequiringUsersListSelection As Boolean
    Public Property HasReportRequiringSharesListSelection As Boolean
    Public Property HasReportRequiringSpecificFolderLevelOption As Boolean
End Class

''' <summary>
''' The schedule of a task as read from and written to the task scheduler.
''' </summary>
Friend Class ReportSettings
    Public m_strTaskName As String
    Public m_strTaskParameters As String
    Public m_strRunAs As String
    Public m_strPassword As String
    Public m_lScheduleType As Integer
    Public m_strStartDate As String
    Public m_strStartTime As String
    Public m_strEndDate As String
    Public m_blnEndDate As Boolean
    Public m_varvnInterval As Object
    Public m_varvmsMax As Object
    Public m_varMonthsSel As Object
    Public m_lRunWeek As Object
    Public m_lWeekDays As Object
    Public m_blnRepeat As Boolean
    Public m_varRepeatCnt As Object
    Public m_varRepeatDur As Object
    Public m_blnIsReCreated As Boolean
End Class
End Namespace
