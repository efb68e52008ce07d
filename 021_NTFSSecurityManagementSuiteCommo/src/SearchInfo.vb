' Holds the options and state for one report or search run. These cover the report's identity and
' name, which kind of report it is, limits on host selection, and references to the tree view,
' list view and grid view it works with. Each property reads or writes its field directly, with no
' validation or change notification. The report-kind flags are independent booleans, so nothing
' here stops several being true at once. Only the constructor sets defaults beyond field
' initializers, through InitializeInstanceVariables.
Imports System.Windows.Forms

Public Class SearchInfo

	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	'''''''''''''''''' Declaration of Member variables ''''''''''''''''''''''''''''
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private m_LoadOnlyDomain As Boolean
	Private m_IsStandardReport As Boolean
	''' <summary>
	''' Typed as Object but assigned only through ReportsTreeview, whose setter takes a TreeView, so
	''' the cast in the getter succeeds for any value set there.
	''' </summary>
	Private m_ReportsTreeview As Object
	Private m_ReportName As String
	Private m_ReportID As String
	Private m_IsDomainReport As Boolean
	Private m_AllowDomainSelection As Boolean
	Private m_MaximumServerSelection As Short
	Private m_enableApplyToOption As Boolean
	Private m_enumObjectType As String
	Private m_HostSelectionDescriptionType As PowerExportActionEnum
	''' <summary>
	''' The constructor selects PowerExportActionDefaultHostSelection (0), which is also the value a
	''' fresh field of this enum holds.
	''' </summary>
	Public Enum PowerExportActionEnum
		PowerExportActionDefaultHostSelection = 0
		PowerExportActionUserAndGroupSelection = 1
		PowerExoprtActionSharedFolderSelection = 2
	End Enum
	Private m_IsSearchReport As Boolean
	Private m_IsPermissionsReport As Boolean
	Private m_IsComparisonReport As Boolean
	Private m_TempReportName As String
	''' <summary>
	''' Starts at 0 and is never advanced by this class, so step tracking depends on callers writing
	''' Currentstep.
	''' </summary>
	Private m_Currentstep As Integer = 0
	''' <summary>
	''' Initialized to String.Empty rather than Nothing, so SearchReportName reads as empty text
	''' until assigned.
	''' </summary>
	Private m_SearchReportName As String = String.Empty
	Private m_IsSearchLoaded As Boolean = False
	Private m_OperationMode As Boolean
	Private m_ParentListview As ListView
	Private m_ParentGridView As DataGridView
	Private m_IsSecurityVulnerabilitiesReport As Boolean
	Public Property ReferenceListView() As ListView
		Get
			Return m_ParentListview
		End Get
		Set
			m_ParentListview = Value
		End Set
	End Property
	Public Property ReferenceGridView() As DataGridView
		Get
			Return m_ParentGridView
		End Get
		Set
			m_ParentGridView = Value
		End Set
	End Property
	Public Property IsSearchLoaded() As Boolean
		Get
			Return m_IsSearchLoaded
		End Get
		Set
			m_IsSearchLoaded = Value
		End Set
	End Property
	Public Property SearchReportName() As String
		Get
			Return m_SearchReportName
		End Get
		Set
			m_SearchReportName = Value
		End Set
	End Property
	Public Property OperationMode() As Boolean
		Get
			Return m_OperationMode
		End Get
		Set
			m_OperationMode = Value
		End Set
	End Property
	Public Property Currentstep() As Integer
		Get
			Return m_Currentstep

		End Get
		Set
			m_Currentstep = Value
		End Set
	End Property
	Public Property LoadOnlyDomain() As Boolean
		Get
			Return m_LoadOnlyDomain
		End Get
		Set
			m_LoadOnlyDomain = Value
		End Set
	End Property
	Public Property IsSecurityVulnerabilitiesReport() As Boolean
		Get
			Return m_IsSecurityVulnerabilitiesReport
		End Get
		Set
			m_IsSecurityVulnerabilitiesReport = Value
		End Set
	End Property
	Public Property IsStandardReport() As Boolean
		Get
			Return m_IsStandardReport
		End Get
		Set
			m_IsStandardReport = Value
		End Set
	End Property
	Public Property ReportsTreeview() As System.Windows.Forms.TreeView
		Get
			' CType returns Nothing when the field is Nothing, so the getter yields Nothing before
			' a tree view is assigned.
			Return CType(m_ReportsTreeview, System.Windows.Forms.TreeView)
		End Get
		Set
			m_ReportsTreeview = Value
		End Set
	End Property
	Public Property ReportName() As String
		Get
			Return m_ReportName
		End Get
		Set
			m_ReportName = Value
		End Set
	End Property
	Public Property ReportID() As String
		Get
			Return m_ReportID
		End Get
		Set
			m_ReportID = Value
		End Set
	End Property
	Public Property IsDomainReport() As Boolean
		Get
			Return m_IsDomainReport
		End Get
		Set
			m_IsDomainReport = Value
		End Set
	End Property
	Public Property IsPermissionsReport() As Boolean
		Get
			Return m_IsPermissionsReport
		End Get
		Set
			m_IsPermissionsReport = Value
		End Set
	End Property
	Public Property IsComparisonReport() As Boolean
		Get
			Return m_IsComparisonReport
		End Get
		Set
			m_IsComparisonReport = Value
		End Set
	End Property
	Public Property AllowDomainSelection() As Boolean
		Get
			Return m_AllowDomainSelection
		End Get
		Set
			m_AllowDomainSelection = Value
		End Set
	End Property
	Public Property MaximumServerSelection() As Short
		Get
			Return m_MaximumServerSelection
		End Get
		Set
			m_MaximumServerSelection = Value
		End Set
	End Property
	Public Property EnableApplyToOption() As Boolean
		Get
			' VB names are case-insensitive, so m_EnableApplyToOption is the field declared as
			' m_enableApplyToOption; the same holds for m_EnumObjectType below.
			Return m_EnableApplyToOption
		End Get
		Set
			m_EnableApplyToOption = Value
		End Set
	End Property
	Public Property EnumObjectType() As String
		Get
			Return m_EnumObjectType
		End Get
		Set
			m_EnumObjectType = Value
		End Set
	End Property
	Public Property HostSelectionDescriptionType() As PowerExportActionEnum
		Get
			Return m_HostSelectionDescriptionType
		End Get
		Set
			m_HostSelectionDescriptionType = Value
		End Set
	End Property

	''' <summary>
	''' Sets the defaults that differ from type defaults: MaximumServerSelection becomes -1 instead
	''' of 0, domain selection and the apply-to option are allowed, and the default host-selection
	''' mode is chosen. Other fields keep their declared initializers or type defaults.
	''' </summary>
	Private Sub InitializeInstanceVariables()
		m_MaximumServerSelection = -1
		m_AllowDomainSelection = True
		m_EnableApplyToOption = True
		m_HostSelectionDescriptionType = PowerExportActionEnum.PowerExportActionDefaultHostSelection
	End Sub

	''' <summary>
	''' Field initializers run before this body, then InitializeInstanceVariables applies the
	''' defaults above.
	''' </summary>
	Public Sub New()
		InitializeInstanceVariables()
	End Sub
	Public Property IsSearchReport() As Boolean
		Get
			Return m_IsSearchReport
		End Get
		Set
			m_IsSearchReport = Value
		End Set
	End Property
	Public Property TempReportName() As String
		Get
			Return m_TempReportName
		End Get
		Set
			m_TempReportName = Value
		End Set
	End Property

End Class
