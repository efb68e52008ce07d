Namespace NtfsSecurityReports
Friend Class ExportSettings
	Private m_blnIsDirty As Boolean
	Private m_strExportFormat As String
	Private m_blnIsStandardReport As Boolean
	Private m_strTaskName As String
	Private m_strReportName As String
	Private m_blnExportReport As Boolean
	Private m_blnPrintReport As Boolean
	Private m_strExportPath As String
	Private m_strPrinterName As String
	Private m_strCriteriaDesc As String
	Private m_strFileName As String
	Private m_strReportTitle As String
	Private m_strReserved1 As String
	Private m_strReserved2 As String
	Private m_strCustomGroupsList As String
	Private m_objApplyExportSettingsTo As Object
	Private m_strReportID As String
	Private m_strExportRootPath As String
	
	Public Sub Initialize()
		m_blnIsDirty = False
    m_strExportFormat = "HTML"
    m_blnPrintReport = False
    Dim strDefaultFolderName As String = "Export"
    m_strExportRootPath = NTFSSECURITYMANAGEMENTSUITECOMMON.mGlob.CurrentPath(strDefaultFolderName, _
          True)
    Dim strManagerFolderName As String = "Export\Manager"
    If Not System.IO.Directory.Exists(NTFSSECURITYMANAGEMENTSUITECOMMON.mGlob.CurrentPath(strManagerFolderName, _
                     True)) Then
      Call _
        MkDir(NTFSSECURITYMANAGEMENTSUITECOMMON.mGlob.CurrentPath(("Export\Manager"), _
                        True))
    End If

    m_strExportPath = m_strExportRootPath & "\Manager"

    m_blnExportReport = False
    m_strPrinterName = vbNullString
    m_blnIsStandardReport = False
    m_strTaskName = vbNullString
    m_strReportName = vbNullString
    m_strCriteriaDesc = vbNullString
    m_strFileName = vbNullString
    m_strReportTitle = vbNullString
    m_strReserved1 = vbNullString
    m_strReserved2 = vbNullString
    m_strCustomGroupsList = vbNullString
    m_objApplyExportSettingsTo = Nothing
    m_strReportID = vbNullString
  End Sub
	
	Public Property ReportID() As String
		Get
			'Gets the Report's ReportID
			
			ReportID = m_strReportID
		End Get
		Set(ByVal Value As String)
			'Sets the Report's ReportID
			
			m_strReportID = Value
		End Set
	End Property
	
	Public Property ApplyExportSettingsTo() As String
		Get
			ApplyExportSettingsTo = CStr(m_objApplyExportSettingsTo)
		End Get
		Set(ByVal Value As String)
			m_objApplyExportSettingsTo = Value
		End Set
	End Property
	
	Public Property CustomGroupsList() As String
		Get
			'Gets the Custom Group list in comma separated format.
			
			CustomGroupsList = m_strCustomGroupsList
		End Get
		Set(ByVal Value As String)
			'Sets the Custom Group list in comma separated format.
			
			m_strCustomGroupsList = Value
		End Set
	End Property
	
	Public Property IsDirty() As Boolean
		Get
			'Gets whether the Report configuration is dirty or not.
			
			IsDirty = m_blnIsDirty
		End Get
		Set(ByVal Value As Boolean)
			'Sets the Report configuration as dirty.
			
			m_blnIsDirty = Value
		End Set
	End Property
	
	Public Property IsStandardReport() As Boolean
		Get
			'Gets whether the current Report is a standard Report or not.
			
			IsStandardReport = m_blnIsStandardReport
		End Get
		Set(ByVal Value As Boolean)
			'Sets whether the current Report is a standard Report or not.
			
			m_blnIsStandardReport = Value
		End Set
	End Property
	
	Public Property TaskName() As String
		Get
			'Gets the Full Task Name.
			
			TaskName = m_strTaskName
		End Get
		Set(ByVal Value As String)
			'Sets the Full Task Name.
			
			m_strTaskName = Value
		End Set
	End Property
	
	Public Property FileName() As String
		Get
			'Gets the Report pack file name.
			
			FileName = m_strFileName
		End Get
		Set(ByVal Value As String)
			'Sets the Report pack file name.
			
			m_strFileName = Value
		End Set
	End Property
	
	Public Property ReportTitle() As String
		Get
			'Gets the Report Title.
			
			ReportTitle = m_strReportTitle
		End Get
		Set(ByVal Value As String)
			'Sets the Report Title.
			
			m_strReportTitle = Value
		End Set
	End Property
	
	Public Property CriteriaDesc() As String
		Get
			'Gets the Search criteria description.
			
			CriteriaDesc = m_strCriteriaDesc
		End Get
		Set(ByVal Value As String)
			'Sets the Search criteria description.
			
			m_strCriteriaDesc = Value
		End Set
	End Property

	Public Property ReportName() As String
		Get
			'Gets the Report Name.
			
			ReportName = m_strReportName
		End Get
		Set(ByVal Value As String)
			'Sets the Report Name.
			
			m_strReportName = Value
		End Set
	End Property

	Public Property ExportPath() As String
		Get
			'Gets the Export Path.
			
			ExportPath = m_strExportPath
		End Get
		Set(ByVal Value As String)
			'Sets the Export Path.
			
			m_strExportPath = Value
		End Set
	End Property
	
	Public Property ExportReport() As Boolean
		Get
			'Gets the Export Report flag.
			
			ExportReport = m_blnExportReport
		End Get
		Set(ByVal Value As Boolean)
			'Sets the Export Report flag.
			
			m_blnExportReport = Value
		End Set
	End Property
	
	Public Property PrintReport() As Boolean
		Get
			'Gets the Print Report Flag.
			
			PrintReport = m_blnPrintReport
		End Get
		Set(ByVal Value As Boolean)
			'Sets the Print Report Flag.
			
			m_blnPrintReport = Value
		End Set
	End Property
	
	Public Property PrinterName() As String
		Get
			'Gets the Printer Name.
			
			PrinterName = m_strPrinterName
		End Get
		Set(ByVal Value As String)
			'Sets the Printer Name.
			
			m_strPrinterName = Value
		End Set
	End Property
	
	Public Property ExportFormat() As String
		Get
			'Gets the Export Format Description.
			
			ExportFormat = m_strExportFormat
		End Get
		Set(ByVal Value As String)
			'Sets the Export Format Description.
			
			m_strExportFormat = Value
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
	' E-mail of the exported report, and the report's criteria texts.
	Public Property EmailReport As Boolean
	Public Property EmailFormat As String
	Public Property SentAddress As String
	Public Property FromAddress As String
	Public Property MailSubject As String
	Public Property MailBody As String
	Public Property SMTPServer As String
	Public Property ISZIP As Boolean
	Public Property DisplayName As String
	Public Property Criteria1 As String
	Public Property Criteria2 As String
End Class
End Namespace
