Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' The compare wizard's selection (frmCompareWizard, frmCRWizard), read by the compare report
''' viewer frmCompareReports: the report, the two shares or files compared and the options.
''' </summary>
Public Class CompareReportInputs
    Public Property ReportKey As String
    Public Property BaseShareName As String
    Public Property CompareShareName As String
    Public Property CompareExportFile As String
    Public Property SharedFolderList As Object
    Public Property ExcludeInheritance As Boolean
    Public Property ApplySubFolders As Boolean
    Public Property IsDialogCancelled As Boolean = True
End Class
End Namespace
