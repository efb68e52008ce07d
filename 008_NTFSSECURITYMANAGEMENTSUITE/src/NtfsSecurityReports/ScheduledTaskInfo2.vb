Namespace NtfsSecurityReports
Friend Class ScheduledTaskInfo2
	Private m_strTaskName As String
	Private m_strMode As String
	Private m_blnModifyFlag As Boolean
	Private m_strReserved As String
  Private m_enmTaskType As ReportHelpers.TaskKind
	Private m_blnHasCustomData As Boolean
	Private m_blnExportReportNow As Boolean
	Private m_blnTaskError As Boolean
	Private m_enmPermissionCategory As ReportHelpers.PermissionCategory
	Private m_blnReportRequiringSidUsers As Boolean
	Private m_blnReportRequiringSharesList As Boolean
	Private m_blnReportRequiringPermission As Boolean
  Private m_strTaskExportFormat As String = String.Empty


	Public Sub Initialize()
    'Initializes the Class.
    m_blnTaskError = False
    m_strTaskName = vbNullString
    m_strMode = vbNullString
    m_blnModifyFlag = False
    m_enmTaskType = ReportHelpers.TaskKind.TaskTypeUnknown
    m_blnHasCustomData = False
    m_blnExportReportNow = False
    m_enmPermissionCategory = ReportHelpers.PermissionCategory.PERMISSIONS_UNKNOWN
    m_blnReportRequiringSidUsers = False
    m_blnReportRequiringSharesList = False
    m_blnReportRequiringPermission = False
  End Sub

  Public Property TaskType() As ReportHelpers.PermissionType
		Get
			'Gets or Sets the Task Type.
			
			TaskType = CType(m_enmTaskType, ReportHelpers.PermissionType)
		End Get
		
		Set(ByVal Value As ReportHelpers.PermissionType)
			'Gets or Sets the Task Type.
			
			m_enmTaskType = CType(Value, ReportHelpers.TaskKind)
		End Set
	End Property
	
	Public Property TaskName() As String
		Get
			'Gets the Schedule Task Name.
			
			TaskName = m_strTaskName
		End Get
		
		Set(ByVal Value As String)
			'Sets the Schedule Task Name.
			
			m_strTaskName = Value
		End Set
	End Property
	
	Public Property Mode() As String
		Get
			'Gets the Access Mode in the case of standard Reports.
			
			Mode = m_strMode
		End Get
		
		Set(ByVal Value As String)
			'Sets the Access Mode in the case of standard Reports.
			
			m_strMode = Value
		End Set
	End Property
	
	Public Property IsDirty() As Boolean
		Get
			'Gets whether the ScheduleTask is dirty or not.
			
			IsDirty = m_blnModifyFlag
		End Get
		
		Set(ByVal Value As Boolean)
			'Sets whether the ScheduleTask is dirty or not.
			
			m_blnModifyFlag = Value
		End Set
	End Property
	
	Public Property TaskError() As Boolean
		Get
			'Gets whether the error occured during dealyed logic execution.
			
			TaskError = m_blnTaskError
		End Get
		
		Set(ByVal Value As Boolean)
			'Sets whether the error occured during dealyed logic execution.
			
			m_blnTaskError = Value
		End Set
	End Property
	
	Public Property ExportReportNow() As Boolean
		Get
			ExportReportNow = m_blnExportReportNow
		End Get
		
		Set(ByVal Value As Boolean)
			m_blnExportReportNow = Value
		End Set
	End Property
	
	Public Property HasCustomData() As Boolean
		Get
			'Gets whether the ScheduleTask has custom Information.
			
			HasCustomData = m_blnHasCustomData
		End Get
		
		Set(ByVal Value As Boolean)
			'Sets whether the ScheduleTask has custom Information.
			
			m_blnHasCustomData = Value
		End Set
	End Property
	
	Public Property ScheduledPermissionCategory() As ReportHelpers.PermissionCategory
		Get
			'Gets or Sets the Scheduled Permission Category.
			
			ScheduledPermissionCategory = m_enmPermissionCategory
		End Get
		
		Set(ByVal Value As ReportHelpers.PermissionCategory)
			'Gets or Sets the Scheduled Permission Category.
			
			m_enmPermissionCategory = Value
		End Set
	End Property
	
	Public Property HasReportRequiringPermissionSelection() As Boolean
		Get
			'Gets whether the ScheduleTask has a Report requiring permission selection.
			
			HasReportRequiringPermissionSelection = m_blnReportRequiringPermission
		End Get
		
		Set(ByVal Value As Boolean)
			'Sets whether the ScheduleTask has a Report requiring permission selection.
			
			m_blnReportRequiringPermission = Value
		End Set
	End Property
	
	Public Property HasReportRequiringUsersListSelection() As Boolean
		Get
			'Gets whether the ScheduleTask has a Report requiring users list selection.
			
			HasReportRequiringUsersListSelection = m_blnReportRequiringSidUsers
		End Get
		
		Set(ByVal Value As Boolean)
			'Sets whether the ScheduleTask has a Report requiring users list selection.
			
			m_blnReportRequiringSidUsers = Value
		End Set
	End Property
	
	Public Property HasReportRequiringSharesListSelection() As Boolean
		Get
			'Gets whether the ScheduleTask has a Report requiring shares list selection.
			
			HasReportRequiringSharesListSelection = m_blnReportRequiringSharesList
		End Get
		
		Set(ByVal Value As Boolean)
			'Sets whether the ScheduleTask has a Report requiring shares list selection.
			
			m_blnReportRequiringSharesList = Value
		End Set
	End Property
	
	Public Property TaskExportFormat() As String
		Get
			TaskExportFormat = m_strTaskExportFormat
		End Get
		Set(ByVal Value As String)
			m_strTaskExportFormat = Value
		End Set
	End Property


  Private Sub class_initialize_Renamed()
    'Initializes the Class.
    Initialize()
  End Sub
	Public Sub New()
    MyBase.New()
    class_initialize_Renamed()
	End Sub
	
End Class
End Namespace
