Namespace NtfsSecurityReports
''' <summary>
''' Exports a report grid as the export options dialog set it up (folder, name, format, Excel
''' version, evaluation flag) through the common library's CSV, HTML or Excel exporter, or into
''' a SQL table; in evaluation the exporters stop after the evaluation's rows.
''' </summary>
Public Class InteractiveExportProcess
    Public objExportSettingsInfo As ExportSettingsInfo

    Public Sub ExportFromGridView()
        Dim objExport As Object
        With objExportSettingsInfo
            If UCase(.ExportFormat) = "SQL" Then
                Dim objSQLExport As New SQLExportInfo
                objSQLExport.lngTotalUnits = IIf(.IsEval, .MaxEvalRecordCount, -1)
                objSQLExport.ExportDataGridContentsToSQL(.Grd, .ReportName, DateTime.Now.ToString(Globalization.CultureInfo.InvariantCulture), "", Nothing)
                Exit Sub
            End If
            Select Case UCase(.ExportFormat)
                Case "HTML", "HTM"
                    objExport = New CustomHTMLExport()
                    objExport.ReportName = .ReportName
                Case "XLS", "XLSX", "EXCEL"
                    objExport = New CustomExcelExport()
                    objExport.XLSVersion = .XLSVersion
                Case Else
                    objExport = New CustomCSVExport()
                    objExport.ReportName = .ReportName
            End Select
            objExport.InputFileName = .ApplicationDirectoryPath & "\" & .ReportName & "." & .ExportFormat
            objExport.IsEval = .IsEval
            objExport.StartReportProcessing()
            objExport.AppendDataFromGridView(.Grd)
            objExport.EndReportProcessing()
        End With
    End Sub
End Class
End Namespace
