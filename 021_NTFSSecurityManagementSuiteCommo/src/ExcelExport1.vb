' Writes DataTable contents and product header rows into xlsx workbooks through the Open XML SDK.
' CreateSpreadsheetWorkbook makes a file with one empty sheet, and InsertWorksheet adds more.
' ExportContentsToExcel then streams rows into the existing sheets in order, starting a new sheet
' every ExportLimitPerPage rows. The writers stream XML with OpenXmlWriter instead of building
' each sheet in memory. InitProductInformation writes the header block, and
' IsProductInfoInitialized makes sure it appears only once per instance, at the top of the first
' sheet written.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Public Class ExcelExport1
    Const ModuleName As String = "Excel Export"
    Public Property IsProductInfoInitialized As Boolean = False
    Public Property IsPageColumnInfoInitialized As Boolean
    Public Property ExportFileName As String
    Public Property ReportName As String
    Public Property ExportLimitPerPage As Long = 1000
    ''' <summary>
    ''' The initializer runs when the instance is constructed, so the timestamp is the object's
    ''' creation time, not the export time.
    ''' </summary>
    Public Property ProductHeader As String = mGlob.PRODUCT_NAME + " v2.4 ," + DateTime.Now.ToString()
    ''' <summary>
    ''' Needs ExportFileName to name an existing workbook with enough worksheet parts prepared
    ''' beforehand, because this method never adds sheets. For example, with the limit at 1000 and
    ''' 2500 rows: sheet one gets the product block, the column header row and 1000 rows; sheet two
    ''' gets 1000 rows; sheet three gets 500 rows. Only the first sheet gets the column header row.
    ''' </summary>
    Public Sub ExportContentsToExcel(InputTable As DataTable)

        Dim RowCount As Long = 0
        Dim RowIndex As Long
        Dim CurrentSheetIndex As Long = 0
        RowIndex = 0

        Try

            Using document As SpreadsheetDocument = SpreadsheetDocument.Open(ExportFileName, True)
                Dim workbookPart As WorkbookPart = document.WorkbookPart
                Dim Partlist As New List(Of WorksheetPart)()
                ' Sheets are filled in the order the package lists its worksheet parts, not
                ' necessarily in the order shown by the Sheets element.
                Partlist = workbookPart.WorksheetParts.Select(Function(s) s).ToList()
                Dim currentPart As WorksheetPart = Nothing
                If Partlist.Count > 0 Then
                    currentPart = Partlist(CInt(CurrentSheetIndex))
                End If
                ' Creating the writer on the part replaces that part's content with whatever is
                ' streamed. If the list is empty, currentPart stays Nothing, so the file must hold
                ' at least one worksheet part.
                Dim oxw As OpenXmlWriter = OpenXmlWriter.Create(currentPart)
                oxw.WriteStartElement(New Worksheet())
                oxw.WriteStartElement(New SheetData())
                ' Must come right after SheetData is opened so the header rows come before the
                ' column header and data rows.
                InitProductInformation(currentPart, oxw)

                Dim HeaderRow As New Row()
                oxw.WriteStartElement(HeaderRow)
                For Each cl As DataColumn In InputTable.Columns
                    Dim cell As New Cell()
                    cell.DataType = CellValues.String
                    Dim val As New CellValue()
                    val.Text = cl.ColumnName
                    cell.Append(val)
                    oxw.WriteElement(cell)
                Next
                oxw.WriteEndElement()
                For Each dr As DataRow In InputTable.Rows

                    Dim RowContent As New Row
                    oxw.WriteStartElement(RowContent)
                    For Each cl As DataColumn In InputTable.Columns
                        Dim cell As New Cell()
                        cell.DataType = CellValues.String
                        Dim val As New CellValue()
                        val.Text = dr.Item(cl).ToString()
                        cell.Append(val)
                        oxw.WriteElement(cell)
                    Next
                    oxw.WriteEndElement()
                    RowCount += 1
                    ' Once a sheet holds the limit of data rows, the writer moves to the next
                    ' part. If none is left, the remaining rows are not written. With only two
                    ' sheets and 2500 rows, the loop stops after row 2000.
                    If RowCount >= ExportLimitPerPage Then
                        Dim RelationID As String
                        RelationID = workbookPart.GetIdOfPart(currentPart)
                        CurrentSheetIndex += 1
                        If CurrentSheetIndex > 0 AndAlso Partlist.Count > CurrentSheetIndex Then
                            RowCount = 0
                            currentPart = Partlist(CInt(CurrentSheetIndex))
                            ' SheetData and then Worksheet must be closed before the writer is
                            ' closed, or the finished part would not be well-formed XML.
                            oxw.WriteEndElement()
                            oxw.WriteEndElement()
                            oxw.Close()
                            oxw = OpenXmlWriter.Create(currentPart)
                            oxw.WriteStartElement(New Worksheet())
                            oxw.WriteStartElement(New SheetData())
                        Else
                            mGlob.WriteToLog(Err.Number, Err.Description, ModuleName, "Exiting since there are no more sheets to fill data")
                            Exit For
                        End If
                    End If
                Next

                ' Closes the elements of whichever sheet was last open, including after the Exit
                ' For above, because no switch happened in that case.
                oxw.WriteEndElement()
                oxw.WriteEndElement()
                oxw.Close()
            End Using


        Catch ex As Exception
            ' Logs the error and rethrows it, so the caller still sees the exception.
            WriteToLog(Err.Number, Err.Description, ModuleName, "CreateSpreadsheetWorkbook")
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Builds a new workbook holding one empty sheet and saves it to filepath, overwriting any file
    ''' already there. The sheet name is built from the relationship ID, not from SheetId. Errors
    ''' are logged and rethrown.
    ''' </summary>
    Public Sub CreateSpreadsheetWorkbook(ByVal filepath As String)
        Try

            ' Create a spreadsheet document by supplying the filepath.
            ' By default, AutoSave = true, Editable = true, and Type = xlsx.
            Dim spreadsheetDocument As SpreadsheetDocument = SpreadsheetDocument.Create(filepath, SpreadsheetDocumentType.Workbook)

            ' Add a WorkbookPart to the document.
            Dim workbookpart As WorkbookPart = spreadsheetDocument.AddWorkbookPart()
            workbookpart.Workbook = New Workbook()

            ' Add a WorksheetPart to the WorkbookPart.
            Dim worksheetPart As WorksheetPart = workbookpart.AddNewPart(Of WorksheetPart)()
            worksheetPart.Worksheet = New Worksheet(New SheetData())

            ' Add Sheets to the Workbook.
            Dim sheets As Sheets = spreadsheetDocument.WorkbookPart.Workbook.AppendChild(Of Sheets)(New Sheets())

            ' Append a new worksheet and associate it with the workbook.
            Dim sheet As New Sheet()
            ' The Sheet entry is linked to its part through the relationship ID that the workbook
            ' part assigned to it.
            sheet.Id = spreadsheetDocument.WorkbookPart.GetIdOfPart(worksheetPart)
            sheet.SheetId = 1
            sheet.Name = "Sheet" + sheet.Id.ToString()
            sheets.Append(sheet)

            ' The workbook XML must be saved before Close, or the new Sheets element would not be
            ' written to the package.
            workbookpart.Workbook.Save()

            ' Close the document.
            spreadsheetDocument.Close()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, ModuleName, "CreateSpreadsheetWorkbook")
            Throw
        End Try

    End Sub

    ' Insert a WorksheetPart into a SpreadsheetDocument WorkbookPart, and 
    ' provide a unique name. 
    Public Sub InsertWorksheet(docName As String)
        ' Adds an empty worksheet part to an existing file and registers it in the Sheets list
        ' under the name "Sheet" plus its SheetId. Unlike the export and create methods, it logs
        ' errors and does not rethrow them.
        Dim worksheetPart2 As WorksheetPart
        Try
            ' Open the document for editing.
            Using spreadsheetDocument As SpreadsheetDocument = SpreadsheetDocument.Open(docName, True)

                ' Insert the new worksheet part into the document.
                worksheetPart2 = spreadsheetDocument.WorkbookPart.AddNewPart(Of WorksheetPart)()
                worksheetPart2.Worksheet = New Worksheet(New SheetData())

                ' Save the new worksheet part.
                worksheetPart2.Worksheet.Save()
                ' Relies on the workbook already having a Sheets element, like the one
                ' CreateSpreadsheetWorkbook adds.
                Dim sheets As Sheets = spreadsheetDocument.WorkbookPart.Workbook.GetFirstChild(Of Sheets)()
                Dim relationshipId As String = spreadsheetDocument.WorkbookPart.GetIdOfPart(worksheetPart2)
                ' Get a unique ID for the new sheet.

                Dim sheetId As UInteger = 1

                ' SheetId is one more than the highest existing value, so IDs 1 and 3 produce 4
                ' and the name "Sheet4". A list with no sheets starts at 1.
                If sheets.Elements(Of Sheet)().Count() > 0 Then
                    sheetId = sheets.Elements(Of Sheet)().[Select](Function(s) s.SheetId.Value).Max() + 1
                End If

                ' Append the new worksheet and associate it with the workbook.
                Dim sheetName As String = "Sheet" & sheetId
                Dim sheet As New Sheet()
                sheet.Id = relationshipId
                sheet.SheetId = sheetId
                sheet.Name = sheetName
                sheets.Append(sheet)

                spreadsheetDocument.WorkbookPart.Workbook.Save()
            End Using
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, ModuleName, "InsertWorksheet")
        End Try



    End Sub
    ''' <summary>
    ''' Writes four rows: the product header, a dashed separator, the report name and an empty
    ''' spacer row. It must be called while SheetData is open and before any other row. The flag is
    ''' set only after all four rows are written, so later calls on the same instance, even for
    ''' other sheets, write nothing.
    ''' </summary>
    Public Sub InitProductInformation(sheetpart As WorksheetPart, Writer As OpenXmlWriter)

        Try
            If IsProductInfoInitialized = False Then

                Dim RowContent As New Row
                Writer.WriteStartElement(RowContent)
                Dim cell As New Cell()
                cell.DataType = CellValues.String
                Dim val As New CellValue()
                val.Text = ProductHeader
                cell.Append(val)
                Writer.WriteElement(cell)
                Writer.WriteEndElement()

                Dim RowContent1 As New Row
                Writer.WriteStartElement(RowContent1)
                Dim cell1 As New Cell()
                cell1.DataType = CellValues.String
                Dim val1 As New CellValue()
                val1.Text = "-----------------------------------------------------------"
                cell1.Append(val1)
                Writer.WriteElement(cell1)
                Writer.WriteEndElement()

                Dim RowContent2 As New Row
                Writer.WriteStartElement(RowContent2)
                Dim cell2 As New Cell()
                cell2.DataType = CellValues.String
                Dim val2 As New CellValue()
                val2.Text = "Report Name: " + ReportName
                cell2.Append(val2)
                Writer.WriteElement(cell2)
                Writer.WriteEndElement()

                Dim RowContent3 As New Row
                Writer.WriteStartElement(RowContent3)
                Writer.WriteEndElement()
                IsProductInfoInitialized = True
            End If

        Catch ex As Exception
            ' Errors are logged and swallowed, so the caller keeps writing with the same writer.
            WriteToLog(Err.Number, Err.Description, ModuleName, "InitProductInformation")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the content of every worksheet part in the file with noOfRows rows of noOfColumns
    ''' text cells. Because of the shared flag, only the first part written gets the product header.
    ''' </summary>
    Private Sub WriteRandomValuesSAX(ByVal fileName As String, ByVal noOfRows As Integer, ByVal noOfColumns As Integer, ParamArray modifiedResourceArray As String())
        Try

            Using document = SpreadsheetDocument.Open(fileName, True)
                Dim workbookPart = document.WorkbookPart

                For Each partitem As WorksheetPart In workbookPart.WorksheetParts

                    Dim Writer = OpenXmlWriter.Create(partitem)
                    Writer.WriteStartElement(New DocumentFormat.OpenXml.Spreadsheet.Worksheet())
                    Writer.WriteStartElement(New SheetData())
                    InitProductInformation(partitem, Writer)


                    ' With noOfRows at zero, each sheet still gets an empty SheetData after the
                    ' header rows.
                    For rowNo = 0 To noOfRows - 1
                        Dim row = New Row()
                        Writer.WriteStartElement(row)

                        For colNo = 0 To noOfColumns - 1
                            Dim cell = New Cell()
                            Dim rnd = New Random()
                            cell.DataType = CellValues.String
                            Dim val = New CellValue()
                            ' Each cell holds its column index converted to text, so two rows of
                            ' three columns both read "0", "1", "2".
                            val.Text = colNo
                            cell.Append(val)
                            Writer.WriteElement(cell)
                        Next

                        Writer.WriteEndElement()
                    Next
                    Writer.WriteEndElement()
                    Writer.WriteEndElement()
                    ' Each part gets its own writer, which must be closed before moving to the
                    ' next part, or that part's XML stays incomplete.
                    Writer.Close()
                Next
            End Using
        Catch ex As Exception
            ' As in InitProductInformation, failures here are logged but not rethrown.
            WriteToLog(Err.Number, Err.Description, ModuleName, "WriteRandomValuesSAX")
        End Try
    End Sub
End Class
