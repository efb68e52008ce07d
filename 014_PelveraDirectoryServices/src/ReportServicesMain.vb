Option Strict Off
Option Explicit On

Namespace Global.Pelvera.ReportServices

    ''' <summary>
    ''' The interactive export of a report window: the same file export as ScheduleExporter (the
    ''' common library's HTML, Excel or CSV exporter, ten rows in evaluation), and once the report is
    ''' closed the file is opened for the user. The report headers come as a dictionary; other
    ''' header objects are not listed.
    ''' </summary>
    Public Class Main
        Inherits ScheduleExporter

        ''' <summary>True when the report goes to SQL Server (format "SQL") rather than to a file.</summary>
        Public ReadOnly Property IsSQLFormatSelected As Boolean

        Public Sub New(ByVal strProductLongName As String, ByVal strProductShortName As String, ByVal strProductVersion As String, ByVal strExportFolder As String,
                       ByVal strErrorLogFileName As String, ByVal IsEval As Boolean, ByVal strReportName As String, ByVal strGeneratedOn As String,
                       ByRef objExport As Object, ByVal ReportHeaders As Object, ByVal EvalCount As Long, ByVal strExportFormat As String,
                       ByVal SQLExportMode As Integer, ByVal ColumnCount As Integer, ByVal strLicenseType As String, ByVal IsScheduled As Boolean)
            MyBase.New(strProductLongName, strProductShortName, strProductVersion, strExportFolder, strErrorLogFileName, IsEval, strReportName, strGeneratedOn,
                       strExportFormat, objExport, TryCast(ReportHeaders, Dictionary(Of String, String)), EvalCount, ColumnCount, strLicenseType)
            IsSQLFormatSelected = (UCase(strExportFormat) = "SQL")
        End Sub

        Public Sub ExportReportsInteractivewithMDB(ByRef objExport As Object, ByVal strMDBFileName As String, ByVal strExportQuery As String,
                                                   Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing,
                                                   Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing,
                                                   Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing,
                                                   Optional ByVal IsCompareACLs As Boolean = False, Optional ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing,
                                                   Optional ByVal ColumnName As String = "", Optional ByVal lstQuery As List(Of String) = Nothing)
            ScheduleReportExportMDB(objExport, strMDBFileName, strExportQuery, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight,
                                    PermissionstoHighlight, AccounttoHighlight, IsCompareACLs, ItemstoHighlightwithBackColor, ColumnName)
        End Sub

        Public Sub ExportReportsInteractivewithSQL(ByRef objExport As Object, ByVal strExportQuery As String, ByVal strDataBaseName As String, ByVal sqlServerName As String,
                                                   ByVal AuthenticationMode As mGlob.AuthenticationMode, ByVal sqluserName As String, ByVal sqluserPassword As String,
                                                   Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing,
                                                   Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing,
                                                   Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing,
                                                   Optional ByVal IsCompareACLs As Boolean = False, Optional ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing,
                                                   Optional ByVal ColumnName As String = "", Optional ByVal lstQuery As List(Of String) = Nothing)
            ScheduleReportExportSQL(objExport, strExportQuery, strDataBaseName, sqlServerName, AuthenticationMode, sqluserName, sqluserPassword, IsHighlightNeeded,
                                    ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, IsCompareACLs,
                                    ItemstoHighlightwithBackColor, ColumnName)
        End Sub

        ''' <summary>Closes the report file and opens it.</summary>
        Public Overloads Sub EndCustomExportprocess(ByRef objExport As Object, Optional ByVal Legends As String = "")
            MyBase.EndCustomExportprocess(objExport, Legends)
            System.Diagnostics.Process.Start(ReportFileName)
        End Sub

    End Class

End Namespace
