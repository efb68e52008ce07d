' Carries report export settings as plain auto-properties, with no behaviour of its own.
Imports System.Windows.Forms

Public Class ExportSettingsInfo
    Public Property EvalRecordInfo As Integer
    Public Property ReportName As String
    Public Property ApplicationDirectoryPath As String
    Public Property IsEval As Boolean
    Public Property MaxEvalRecordCount As Integer
    Public Property ExportFormat As String
    Public Property Grd As DataGridView
    Public Property ReportGenerateDate As String
    Public Property DomainName As String
    Public Property ServerName As String
    Public Property ParentForm As Form
    Public Property XLSVersion As String

    ''' <summary>
    ''' Both query lists are created with each instance, so callers can add to them without a null
    ''' check; IsSQLExportSupported starts False until set.
    ''' </summary>
    Public Property SQLQueryList As New List(Of String)
    Public Property IsSQLExportSupported As Boolean = False
    Public Property SQLQueryListExpEmail As New List(Of String)

    Public Property SourceName As String
End Class
