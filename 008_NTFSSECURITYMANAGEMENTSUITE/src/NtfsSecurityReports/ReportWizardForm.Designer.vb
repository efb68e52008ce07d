Namespace NtfsSecurityReports
Partial Class ReportWizardForm
    Inherits System.Windows.Forms.Form

    Public WithEvents lblScheduledTask As System.Windows.Forms.Label
    Public WithEvents ScheduleSettingsPanel As System.Windows.Forms.Panel
    Public WithEvents ReportCategoryComboBox As System.Windows.Forms.ComboBox
    Public WithEvents Label18 As System.Windows.Forms.Label
    Public WithEvents ReportsPanel As System.Windows.Forms.Panel
    Public WithEvents optReportType1 As System.Windows.Forms.RadioButton
    Public WithEvents optReportType0 As System.Windows.Forms.RadioButton
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents fraReportType As System.Windows.Forms.Panel
    Public WithEvents DomainReportsTreeView As System.Windows.Forms.TreeView
    Public WithEvents cmdDomainList0 As System.Windows.Forms.Button
    Public WithEvents DomainReportPanel As System.Windows.Forms.Panel
    Public WithEvents ServerReportsTreeView As System.Windows.Forms.TreeView
    Public WithEvents cmdDomainList1 As System.Windows.Forms.Button
    Public WithEvents ServerReportPanel As System.Windows.Forms.Panel
    Public WithEvents txtCriteriaDesc As System.Windows.Forms.TextBox
    Public WithEvents cmdCriteriaSettings As System.Windows.Forms.Button
    Public WithEvents CriteriaSettingsTreeView As System.Windows.Forms.TreeView
    Public WithEvents Label19 As System.Windows.Forms.Label
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents CriteriaPanel As System.Windows.Forms.Panel
    Public WithEvents ExportCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents txtExportPath As System.Windows.Forms.TextBox
    Public WithEvents CmdBrowse As System.Windows.Forms.Button
    Public WithEvents lblExportPath As System.Windows.Forms.Label
    Public WithEvents ExportSettingsPanel As System.Windows.Forms.Panel
    Public WithEvents ScheduleTextBox As System.Windows.Forms.TextBox
    Public WithEvents lblCaption As System.Windows.Forms.Label
    Public WithEvents Label17 As System.Windows.Forms.Label
    Public WithEvents Label16 As System.Windows.Forms.Label
    Public WithEvents lblReportType As System.Windows.Forms.Label
    Public WithEvents Label14 As System.Windows.Forms.Label
    Public WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents lblTaskName As System.Windows.Forms.Label
    Public WithEvents lblRunAs As System.Windows.Forms.Label
    Public WithEvents SummaryPanel As System.Windows.Forms.Panel
    Public WithEvents lblSelected As System.Windows.Forms.Label
End Class
End Namespace
