Namespace NtfsSecurityReports
Partial Class ReportWizardForm
    Inherits System.Windows.Forms.Form

    Public WithEvents lblScheduledTask As System.Windows.Forms.Label
    Public WithEvents ScheduleSettingsPanel As System.Windows.Forms.Panel
    Public WithEvents ReportCategoryComboBox As System.Windows.Forms.ComboBox
    Public WithEvents ExtraLabel18 As System.Windows.Forms.Label
    Public WithEvents ReportsPanel As System.Windows.Forms.Panel
    Public WithEvents ReportType1RadioButton As System.Windows.Forms.RadioButton
    Public WithEvents ReportType0RadioButton As System.Windows.Forms.RadioButton
    Public WithEvents ExtraLabel2 As System.Windows.Forms.Label
    Public WithEvents ExtraLabel1 As System.Windows.Forms.Label
    Public WithEvents ReportTypePanel As System.Windows.Forms.Panel
    Public WithEvents DomainReportsTreeView As System.Windows.Forms.TreeView
    Public WithEvents DomainList0Button As System.Windows.Forms.Button
    Public WithEvents DomainReportPanel As System.Windows.Forms.Panel
    Public WithEvents ServerReportsTreeView As System.Windows.Forms.TreeView
    Public WithEvents DomainList1Button As System.Windows.Forms.Button
    Public WithEvents ServerReportPanel As System.Windows.Forms.Panel
    Public WithEvents CriteriaDescriptionTextBox As System.Windows.Forms.TextBox
    Public WithEvents CriteriaSettingsButton As System.Windows.Forms.Button
    Public WithEvents CriteriaSettingsTreeView As System.Windows.Forms.TreeView
    Public WithEvents ExtraLabel19 As System.Windows.Forms.Label
    Public WithEvents ExtraLabel8 As System.Windows.Forms.Label
    Public WithEvents CriteriaPanel As System.Windows.Forms.Panel
    Public WithEvents ExportCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents ExportPathTextBox As System.Windows.Forms.TextBox
    Public WithEvents BrowseButton As System.Windows.Forms.Button
    Public WithEvents ExportPathLabel As System.Windows.Forms.Label
    Public WithEvents ExportSettingsPanel As System.Windows.Forms.Panel
    Public WithEvents ScheduleTextBox As System.Windows.Forms.TextBox
    Public WithEvents CaptionLabel As System.Windows.Forms.Label
    Public WithEvents ExtraLabel17 As System.Windows.Forms.Label
    Public WithEvents ExtraLabel16 As System.Windows.Forms.Label
    Public WithEvents ReportTypeLabel As System.Windows.Forms.Label
    Public WithEvents ExtraLabel14 As System.Windows.Forms.Label
    Public WithEvents ExtraLabel10 As System.Windows.Forms.Label
    Public WithEvents TaskNameLabel As System.Windows.Forms.Label
    Public WithEvents RunAsLabel As System.Windows.Forms.Label
    Public WithEvents SummaryPanel As System.Windows.Forms.Panel
    Public WithEvents SelectedLabel As System.Windows.Forms.Label
End Class
End Namespace
