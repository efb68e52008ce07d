Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.SqlClient

Namespace Global.Pelvera.ReportServices

    ''' <summary>
    ''' Writes a scheduled report to a file in the export folder through the common library's
    ''' CSV, HTML or Excel exporter. The constructor creates the exporter and starts the report,
    ''' the ScheduleReportExport calls append the rows of each query, and EndCustomExportprocess
    ''' closes it. In evaluation mode the exporters stop after ten rows.
    ''' </summary>
    Public Class ScheduleExporter

        ''' <summary>The report file written (folder, report name and the format's extension).</summary>
        Public ReadOnly Property ReportFileName As String

        Public Sub New(ByVal strProductLongName As String, ByVal strProductShortName As String, ByVal strProductVersion As String, ByVal strExportFolder As String,
                       ByVal strErrorLogFileName As String, ByVal IsEval As Boolean, ByVal strReportName As String, ByVal strGeneratedOn As String,
                       ByVal strExportFormat As String, ByRef objExport As Object, ByVal ReportHeaders As Dictionary(Of String, String),
                       ByVal EvalCount As Long, ByVal ColumnCount As Integer, ByVal strLicenseType As String)
            Dim strExtension As String
            ' The exporters head the report with the current module's name and version.
            mVariables.gstrCurrentModuleName = strProductLongName
            mVariables.gstrCurrentModuleShortName = strProductShortName
            mVariables.gstrCurrentModuleVersion = strProductVersion
            Select Case UCase(strExportFormat)
                Case "HTML", "HTM"
                    objExport = New CustomHTMLExport()
                    objExport.ReportName = strReportName
                    strExtension = ".html"
                Case "XLSX", "XLS", "EXCEL"
                    objExport = New CustomExcelExport()
                    objExport.XLSVersion = "Excel 2007 and above"
                    strExtension = ".xlsx"
                Case Else
                    objExport = New CustomCSVExport()
                    objExport.ReportName = strReportName
                    strExtension = ".csv"
            End Select
            Dim strFileName As String = strReportName
            For Each c As Char In Path.GetInvalidFileNameChars()
                strFileName = strFileName.Replace(c, "_"c)
            Next
            If Not Directory.Exists(strExportFolder) Then Directory.CreateDirectory(strExportFolder)
            ReportFileName = Path.Combine(strExportFolder, strFileName & strExtension)
            objExport.InputFileName = ReportFileName
            objExport.IsEval = IsEval
            If Not ReportHeaders Is Nothing Then
                For Each objHeader As KeyValuePair(Of String, String) In ReportHeaders
                    objExport.ReportHeaders(objHeader.Key) = objHeader.Value
                Next
            End If
            objExport.StartReportProcessing()
        End Sub

        ''' <summary>Appends the rows of a SQL Server query.</summary>
        Public Sub ScheduleReportExportSQL(ByRef objExport As Object, ByVal strExportQuery As String, ByVal strDataBaseName As String, ByVal sqlServerName As String,
                                           ByVal AuthenticationMode As mGlob.AuthenticationMode, ByVal sqluserName As String, ByVal sqluserPassword As String,
                                           Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing,
                                           Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing,
                                           Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing,
                                           Optional ByVal IsCompareACLs As Boolean = False, Optional ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing,
                                           Optional ByVal ColumnName As String = "", Optional ByVal IncludeGrouping As Boolean = True)
            Dim strConnection As String
            ' Mode 1 is a SQL Server login; any other mode uses Windows integrated security.
            If CInt(AuthenticationMode) = 1 Then
                strConnection = "Data Source=" & sqlServerName & ";Initial Catalog=" & strDataBaseName & ";User ID=" & sqluserName & ";Password=" & sqluserPassword
            Else
                strConnection = "Data Source=" & sqlServerName & ";Initial Catalog=" & strDataBaseName & ";Integrated Security=SSPI"
            End If
            Dim dsResult As New DataSet()
            Using objAdapter As New SqlDataAdapter(strExportQuery, strConnection)
                objAdapter.Fill(dsResult)
            End Using
            For Each dtResult As DataTable In dsResult.Tables
                objExport.AppendDataFromDataTable(dtResult)
            Next
        End Sub

        ''' <summary>Appends the rows of a query on a local database file.</summary>
        Public Sub ScheduleReportExportMDB(ByRef objExport As Object, ByVal strMDBFileName As String, ByVal strExportQuery As String,
                                           Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing,
                                           Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing,
                                           Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing,
                                           Optional ByVal IsCompareACLs As Boolean = False, Optional ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing,
                                           Optional ByVal ColumnName As String = "", Optional ByVal IsGridGrouping As Boolean = True)
            Dim objConnection As Object = Nothing
            Dim objRecordset As Object = Nothing
            Try
                If mGlob.OpenConnection(objConnection, strMDBFileName) AndAlso mGlob.OpenRecordSet(objRecordset, strExportQuery, objConnection) Then
                    objExport.AppendRecordSet(objRecordset, IsHighlightNeeded, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight)
                End If
            Finally
                mGlob.CloseRecordset(objRecordset)
                mGlob.CloseConnection(objConnection)
            End Try
        End Sub

        ''' <summary>Closes the report file.</summary>
        Public Sub EndCustomExportprocess(ByRef objExport As Object, ByVal Legends As String)
            objExport.EndReportProcessing()
        End Sub

    End Class

End Namespace
