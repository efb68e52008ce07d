' Streams report rows into an .xlsx workbook through the Open XML SDK and spreads large exports
' over several worksheets. A caller sets InputFileName, XLSVersion, IsEval and any report headers,
' then calls StartReportProcessing to build the file and open one OpenXmlWriter on the first
' worksheet part. It then calls AppendRecordSet, AppendDataFromGridView or AppendDataFromDataTable
' any number of times, and finally EndReportProcessing to close the open elements and the
' document. The append methods share the writer, the open document, the worksheet list, the sheet
' index and the per-sheet row counter, and they use flags so the title, report headers and column
' header row are written once per export. When a sheet reaches RowsPerPage data rows, the writer
' is closed, a spare sheet is added and writing moves to the next worksheet part; with IsEval set,
' every append path stops after ten data rows in total.
Imports System.Data
Imports System.IO
Imports System.Text
Imports System.Windows.Forms

Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

''' <summary>
''' An instance holds the state of one export. The written-once flags, the evaluation counter and
''' the sheet index are never reset, so a second export on the same instance would skip its title
''' and headers and continue the old counts.
''' </summary>
Public Class CustomExcelExport

    ''' <summary>
    ''' Passed as the module argument to every WriteToLog call in this class, so log entries from
    ''' all methods share one module tag.
    ''' </summary>
    Public Const MODULE_NAME As String = "ExportToExcel"

    Private mblnRecordsetAdded As Boolean
    Private objItemWriter As StreamWriter
    ''' <summary>
    ''' Backs IsReportInitialized. It becomes True once the column header row is on the current
    ''' sheet, and a rollover clears it so the next sheet gets its own header row.
    ''' </summary>
    Private mintReportInitialized As Boolean
    ''' <summary>
    ''' Each entry becomes one row holding the single cell "key: value" under the title row. The
    ''' append methods read it only on their first call.
    ''' </summary>
    Private mdictReportHeaders As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Private mstrInputFileName As String = String.Empty
    ''' <summary>
    ''' Becomes True as soon as any append path writes its first data cell. It stays False when
    ''' every source was empty, so a caller can tell whether anything beyond titles and headers
    ''' reached the file.
    ''' </summary>
    Private mbDataAvailable As Boolean = False

    ''' <summary>
    ''' Set by whichever append method runs first, so the key/value header block appears once per
    ''' workbook, at the top of the first sheet only.
    ''' </summary>
    Private Property IsHeaderWritten As Boolean = False
    ''' <summary>
    ''' Guards the title row in the same way. Only the first append call of the instance writes it.
    ''' </summary>
    Private Property IsProductInfoWritten As Boolean = False
    ''' <summary>
    ''' Read by StartReportProcessing through GetRowsPerSheetInfo. Only the two exact strings tested
    ''' there change RowsPerPage.
    ''' </summary>
    Public Property XLSVersion As String
    ''' <summary>
    ''' Data rows allowed on one sheet before the append methods roll over to the next worksheet
    ''' part. The 65500 default stays in effect when XLSVersion matches neither known string. Title,
    ''' header and spacer rows are not counted.
    ''' </summary>
    Private Property RowsPerPage As Long = 65500
    ''' <summary>
    ''' Defaults to True. Unless the caller sets it to False before StartReportProcessing, an extra
    ''' sheet is created and all appends together stop after ten data rows.
    ''' </summary>
    Public Property IsEval As Boolean = True
    ''' <summary>
    ''' Counts data rows written by every append method of this instance together, not per call.
    ''' </summary>
    Private Property EvalCounter As Long = 0
    ''' <summary>
    ''' Once True it stays True. AppendRecordSet's loop condition and the row checks in the grid and
    ''' table methods then write nothing more.
    ''' </summary>
    Private Property EvalLimiter As Boolean = False


    ''' <summary>
    ''' Assumed that a file name has already been obtained and passed for the output file
    ''' Here, assumed that all SelBanner and Heading message have been exported once to the output file
    ''' </summary>
    ''' <remarks></remarks>
    Public Function AddReportHeader(HeaderName As String, HeaderValue As String) As Boolean

        ' Dictionary.Add throws ArgumentException on a duplicate key, and nothing here catches it.
        ' No value is assigned to the result, so it is the Boolean default False. Entries must be
        ' added before the first append call because the header block is written only once.
        ReportHeaders.Add(HeaderName, HeaderValue)

    End Function


    Public Property DataAvailable() As Boolean
        ' Called when a value is retrieved from the property. 
        Get
            Return mbDataAvailable
        End Get

        ' Called when a value is assigned to the property. 
        Set(value As Boolean)
            mbDataAvailable = value
        End Set
    End Property


    Public Property InputFileName() As String
        ' Called when a value is retrieved from the property. 
        Get
            Return mstrInputFileName
        End Get

        ' Called when a value is assigned to the property. 
        Set(value As String)
            mstrInputFileName = value
        End Set
    End Property

    Public Property IsRecordSetAdded() As Boolean
        ' Called when a value is retrieved from the property. 
        Get
            Return mblnRecordsetAdded
        End Get

        ' Called when a value is assigned to the property. 
        Set(value As Boolean)
            mblnRecordsetAdded = value
        End Set
    End Property

    Public Property IsReportInitialized() As Boolean
        ' Called when a value is retrieved from the property. 
        Get
            Return mintReportInitialized
        End Get

        ' Called when a value is assigned to the property. 
        Set(value As Boolean)
            mintReportInitialized = value
        End Set
    End Property


    Public Property ItemWriter() As StreamWriter
        ' Called when a value is retrieved from the property. 
        Get
            Return objItemWriter
        End Get

        ' Called when a value is assigned to the property. 
        Set(value As StreamWriter)
            objItemWriter = value
        End Set
    End Property

    Public Property ReportHeaders As Dictionary(Of String, String)
        Get
            Return mdictReportHeaders
        End Get
        Set(value As Dictionary(Of String, String))
            mdictReportHeaders = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the file, sets the row limit, adds the extra sheets, reopens the file and opens the
    ''' shared writer with Worksheet and SheetData start tags left open for the append methods. It
    ''' returns True on success. Any exception is logged and False is returned.
    ''' </summary>
    Public Function StartReportProcessing() As Boolean
        Try

            '' Create the new document
            CreateSpreadsheetWorkbook(InputFileName)
            ' Must run before any rows are appended, because every rollover check compares the row
            ' counter against RowsPerPage.
            GetRowsPerSheetInfo(XLSVersion)
            ' Insert  worksheets 

            If Not IsEval Then
                For i As Integer = 1 To 1
                    InsertWorksheet(InputFileName)
                Next
            Else
                For i As Integer = 1 To 2
                    InsertWorksheet(InputFileName)
                Next
            End If


            ' The file is reopened for editing only after the separate creates and inserts have
            ' saved and closed it. This handle is kept in myDoc until EndReportProcessing closes
            ' it or a rollover closes and reopens it.
            myDoc = SpreadsheetDocument.Open(InputFileName, True)
            workbookPart = myDoc.WorkbookPart
            ' A snapshot of the worksheet parts. StartIndex picks the part being written, and the
            ' list is rebuilt whenever a sheet is added.
            Items = workbookPart.WorksheetParts.Select(Function(it) it).ToList

            If Items.Count > 0 Then
                worksheetPartItem = Items(StartIndex)
            End If

            ' The writer streams new content into the chosen part. The Worksheet and SheetData
            ' elements opened next stay open across calls, so the append methods write Row
            ' elements directly and EndReportProcessing must close both.
            ExcelReportwriter = OpenXmlWriter.Create(worksheetPartItem)

            ExcelReportwriter.WriteStartElement(New Worksheet())
            ExcelReportwriter.WriteStartElement(New SheetData())

            Return True

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "StartReportProcessing")
            Return False

        End Try

    End Function

    ''' <summary>
    ''' The single writer shared by all append methods. It is replaced on each rollover, so code
    ''' must not keep its own reference to it.
    ''' </summary>
    Private Property ExcelReportwriter As OpenXmlWriter
    ''' <summary>
    ''' Rebuilt from the reopened document after each added sheet, so the entries always belong to
    ''' the current myDoc.
    ''' </summary>
    Private Property Items As List(Of WorksheetPart)
    Private Property worksheetPartItem As WorksheetPart
    Private Property myDoc As SpreadsheetDocument
    Private Property workbookPart As WorkbookPart
    ''' <summary>
    ''' Zero-based index into Items of the sheet now being written. It starts at 0, grows by one per
    ''' rollover and is never reset.
    ''' </summary>
    Private Property StartIndex As Long

    ''' <summary>
    ''' Data rows written on the current sheet. It is shared across append calls, so a sheet filled
    ''' partly by one call is continued by the next.
    ''' </summary>
    Private Property AddedRowIndex As Long

    Private Property RemoveItems As List(Of WorksheetPart)

    ''' <summary>
    ''' Reads an ADO recordset through late binding from its current position until EOF, the
    ''' evaluation limit or the end of available sheets. On first use it writes the title, the
    ''' report headers and a column header row, then one row per record, with every value stored as
    ''' a string cell. When IsHighlightNeeded is set, a record is highlighted if any field passes
    ''' any of the three checks. The recordset cursor is advanced as rows are written. No value is
    ''' assigned to the result, so it is always False.
    ''' </summary>
    Public Function AppendRecordSet(objRecordset As Object, IsHighlightNeeded As Boolean, ItemstoHiglight As List(Of String), PermissionstoHighlight As List(Of String), AccountstoHighlight As List(Of String)) As Boolean

        ' One buffer reused for every cell's text. It is cleared after each cell and each row, so
        ' no value leaks into the next cell.
        Dim sbItemPipeString As StringBuilder = New StringBuilder

        Dim IsRowHighLightNeeded = False

        ' These three flags are declared once per call rather than per record. They are passed to
        ' the check calls and then to GetHighlightcomments, so any value they take carries over to
        ' later records in the same call.
        Dim IsReportItemHighlighted As Boolean = False

        Dim IspermissionsHighlighted As Boolean = False

        Dim allAccountselectedforhighlighting As Boolean = False

        Dim HighlightedItemcomments As String = String.Empty

        Try

            '' Report Title
            If Not IsProductInfoWritten Then
                ' Written once per instance: a row whose one cell holds the module name, " v", the
                ' version, " , " and the current time, followed by an empty spacer row.
                IsProductInfoWritten = True

                Dim myrow As Row = New Row

                ExcelReportwriter.WriteStartElement(myrow)

                Dim myCell As Cell = New Cell()
                myCell.DataType = CellValues.String
                Dim cellValue As CellValue = New CellValue()
                ' DateTime.Now is turned into text by string concatenation, so its format follows
                ' the current culture.
                cellValue.Text = gstrCurrentModuleName & " v" & gstrCurrentModuleVersion & " , " & DateTime.Now
                myCell.Append(cellValue)
                ExcelReportwriter.WriteElement(myCell)

                ExcelReportwriter.WriteEndElement()

                Dim SecondRow As Row = New Row
                ExcelReportwriter.WriteStartElement(SecondRow)
                ExcelReportwriter.WriteEndElement()


            End If

            '' Report Header
            If Not IsHeaderWritten Then
                ' Each header key gives its own row. For example, the key "Scope" with the value
                ' "All" becomes the cell "Scope: All". One empty row follows the block.
                IsHeaderWritten = True

                For Each itm In ReportHeaders.Keys

                    '' First Header
                    Dim FirstRow As Row = New Row

                    ExcelReportwriter.WriteStartElement(FirstRow)


                    Dim FirstRowFirstData As String = String.Empty
                    ' The key comes from the dictionary's own key list, so the lookup always finds
                    ' it.
                    ReportHeaders.TryGetValue(itm, FirstRowFirstData)

                    Dim FirstRowFirstColVal As Cell = New Cell()
                    FirstRowFirstColVal.DataType = CellValues.String
                    Dim firstcolval As CellValue = New CellValue()
                    firstcolval.Text = itm + ": " + FirstRowFirstData
                    FirstRowFirstColVal.Append(firstcolval)
                    ExcelReportwriter.WriteElement(FirstRowFirstColVal)

                    ExcelReportwriter.WriteEndElement()

                Next

                Dim SecondRow As Row = New Row
                ExcelReportwriter.WriteStartElement(SecondRow)
                ExcelReportwriter.WriteEndElement()

            End If

            '' Write Field Name once here, Reuse the same for rest of the records

            If Not IsReportInitialized Then

                ' The header row has one cell per recordset field, in field order. A field named
                ' "Account Type" in any letter case is shown as "Account Type (Status)". With
                ' highlighting on, one extra "Highlight Comments" column is added after the last
                ' field.
                IsReportInitialized = True

                Dim sbHeaders As New StringBuilder

                Dim rwHeaderRow As Row = New Row
                ExcelReportwriter.WriteStartElement(rwHeaderRow)

                For Each fld As ADOR.Field In objRecordset.Fields

                    Dim FirstColumn As Cell = New Cell()
                    FirstColumn.DataType = CellValues.String
                    Dim cvFirstColumn As CellValue = New CellValue()

                    If String.Equals(fld.Name.ToString, "Account Type", StringComparison.InvariantCultureIgnoreCase) Then
                        cvFirstColumn.Text = "Account Type (Status)"
                    Else
                        cvFirstColumn.Text = fld.Name.ToString
                    End If

                    FirstColumn.Append(cvFirstColumn)
                    ExcelReportwriter.WriteElement(FirstColumn)

                Next

                If IsHighlightNeeded Then
                    Dim CommentsColumn As Cell = New Cell()
                    CommentsColumn.DataType = CellValues.String
                    Dim cvcmntFirstColumn As CellValue = New CellValue()
                    cvcmntFirstColumn.Text = "Highlight Comments"
                    CommentsColumn.Append(cvcmntFirstColumn)
                    ExcelReportwriter.WriteElement(CommentsColumn)
                End If

                ExcelReportwriter.WriteEndElement()

            End If

            ' EvalLimiter is part of the loop condition, so a call made after the ten-row limit
            ' was reached writes no data rows at all.
            Do While Not objRecordset.EOF AndAlso EvalLimiter = False 'Now to convert into xlsheet

                Dim myrow As Row = New Row
                ExcelReportwriter.WriteStartElement(myrow)

                '' added to check if highlight needed.

                For Each fld As ADOR.Field In objRecordset.Fields
                    ' The first pass decides the highlight for the whole record. It scans the
                    ' fields in order and leaves at the first field where any check matches, so if
                    ' field 2 matches, fields 3 onward are not checked. VB's Or evaluates all
                    ' three operands, so all three checks run for each field that is scanned.
                    IsRowHighLightNeeded = False
                    If IsHighlightNeeded = True Then
                        If IsListContaningItem(objRecordset(fld.Name).Value.ToString, ItemstoHiglight, fld.Name, IsReportItemHighlighted) Or
                            IsListContaningPermissioons(objRecordset(fld.Name).Value.ToString(), PermissionstoHighlight, fld.Name, IspermissionsHighlighted) Or
                            IsListContaningselectedAccounts(objRecordset(fld.Name).Value.ToString(), AccountstoHighlight, fld.Name, allAccountselectedforhighlighting) Then
                            IsRowHighLightNeeded = True
                            Exit For

                        End If
                    End If
                Next

                ' The second pass writes the values. On a highlighted record every cell gets
                ' StyleIndex 1, which selects CellFormats entry 1 in GenerateStyleSheet: font 1,
                ' bold with color FF0000.
                For Each fld As ADOR.Field In objRecordset.Fields

                    If DataAvailable = False Then
                        ' Set on the first cell of the first record of any call, then left True
                        ' for the rest of the export.
                        DataAvailable = True
                    End If

                    Dim celldata As Cell = New Cell()
                    celldata.DataType = CellValues.String
                    Dim cvcelldata As CellValue = New CellValue()

                    If IsDBNull(objRecordset(fld.Name).Value.ToString) Then
                        sbItemPipeString.Length = 0
                        sbItemPipeString.Append("")
                    Else
                        ' ToString is applied before the value is stored. DBNull.Value.ToString
                        ' gives an empty string, so a null field ends up as an empty cell.
                        sbItemPipeString.Append(objRecordset(fld.Name).Value.ToString)
                    End If

                    If IsRowHighLightNeeded = True Then
                        celldata.StyleIndex = 1UI
                    End If

                    cvcelldata.Text = sbItemPipeString.ToString

                    celldata.Append(cvcelldata)
                    ExcelReportwriter.WriteElement(celldata)

                    sbItemPipeString.Length = 0

                Next

                If IsRowHighLightNeeded Then
                    ' The comments cell follows the last field cell only for highlighted records
                    ' with non-empty text, and it uses style 1 as well. Other rows have no cell in
                    ' the Highlight Comments column.
                    HighlightedItemcomments = GetHighlightcomments(IsReportItemHighlighted, IspermissionsHighlighted, allAccountselectedforhighlighting)


                    If Not (String.IsNullOrEmpty(HighlightedItemcomments)) Then


                        Dim CommentsCell As Cell = New Cell()
                        CommentsCell.DataType = CellValues.String
                        Dim cvCommentsCell As CellValue = New CellValue()
                        cvCommentsCell.Text = HighlightedItemcomments
                        CommentsCell.Append(cvCommentsCell)
                        CommentsCell.StyleIndex = 1UI
                        ExcelReportwriter.WriteElement(CommentsCell)

                    End If

                End If

                'Now to check and take care end of a sheet
                AddedRowIndex += 1

                ' The check runs after the record's cells are written but before its Row end tag.
                ' For example, with RowsPerPage 65535 the 65535th data row completes the counter,
                ' is closed by the first end tag below and stays on the old sheet. The next record
                ' then lands on the new sheet after its header row and one empty row.
                If AddedRowIndex >= RowsPerPage Then
                    Dim relationshipId As String = workbookPart.GetIdOfPart(worksheetPartItem)

                    ' Create the Worksheet part and its contents.
                    StartIndex += 1
                    ' The counter restarts for the new sheet even when no sheet remains, so a
                    ' later call with no sheet left still counts from zero.
                    AddedRowIndex = 0

                    ' With IsEval False the file starts with 2 parts. The first rollover makes
                    ' StartIndex 1, and 2 > 1 passes. The added sheet raises the count to 3, so
                    ' the next rollover passes with StartIndex 2. One spare part stays ahead of
                    ' the index as long as each insert succeeds.
                    If StartIndex > 0 AndAlso Items.Count > StartIndex Then
                        AddedRowIndex = 0
                        ' Cleared so the header block below writes a column header row at the top
                        ' of the new sheet.
                        IsReportInitialized = False
                        'Close the current writer and start a new writer and new Excel Worksheet part
                        ExcelReportwriter.WriteEndElement()
                        ExcelReportwriter.WriteEndElement()
                        ExcelReportwriter.Close()

                        ' This rebuilds Items from the reopened document, so the Items(StartIndex)
                        ' lookup that follows refers to parts of the new myDoc.
                        InsertNewSheetAndUpdateSheetsIndex()

                        worksheetPartItem = Items(StartIndex)

                        ExcelReportwriter = OpenXmlWriter.Create(worksheetPartItem)

                        ExcelReportwriter.WriteStartElement(New Worksheet())
                        ExcelReportwriter.WriteStartElement(New SheetData())

                        ' This is always True here because the flag was just cleared. Later sheets
                        ' get raw field names as column titles, without the "Account Type
                        ' (Status)" label and without the Highlight Comments column.
                        If Not IsReportInitialized Then

                            IsReportInitialized = True

                            Dim myHeaderrow As Row = New Row
                            ExcelReportwriter.WriteStartElement(myHeaderrow)

                            For Each fld As ADOR.Field In objRecordset.Fields

                                Dim FirstColumn As Cell = New Cell()
                                FirstColumn.DataType = CellValues.String
                                Dim cvFirstColumn As CellValue = New CellValue()
                                cvFirstColumn.Text = fld.Name.ToString
                                FirstColumn.Append(cvFirstColumn)
                                ExcelReportwriter.WriteElement(FirstColumn)

                            Next

                            ExcelReportwriter.WriteEndElement()

                        End If
                        ' An empty row is opened so the end tag after this block has an element to
                        ' close. This keeps start and end tags paired and leaves one empty row
                        ' under the new header.
                        ExcelReportwriter.WriteStartElement(New Row())
                    Else
                        ' With no part left, the loop ends and the remaining records stay unread.
                        ' The recordset stays on the record just written, and the writer is left
                        ' for EndReportProcessing to close.
                        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Exiting since there are no more sheets to fill data")
                        GoTo closeCurrentWriter
                    End If

                End If

                ExcelReportwriter.WriteEndElement()

                ' The counter spans every append call. If a first call writes 7 rows, a second
                ' call stops after its 3rd row, when the count reaches 10.
                If IsEval = True Then
                    EvalCounter = EvalCounter + 1
                    If EvalCounter >= 10 Then
                        EvalLimiter = True
                        GoTo closeCurrentWriter
                    End If
                End If
                ' The cursor moves only after the row is closed and the evaluation check passes.
                ' On the ten-row stop, the recordset stays on the last written record.
                objRecordset.MoveNext()
                sbItemPipeString.Length = 0

            Loop

closeCurrentWriter:

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreateSpreadsheetWorkbook")

        End Try


    End Function

    ''' <summary>
    ''' A self-contained export that does not use the writer or the document from
    ''' StartReportProcessing. It opens InputFileName itself, always starts at the first worksheet
    ''' part with a zero row count, writes the report headers and a raw column header row, and then
    ''' writes one row per record. It writes no title row, spacer row, highlighting or evaluation
    ''' limit, and it closes everything before returning.
    ''' </summary>
    Public Function AppendRecordSet_orginal(objRecordset As Object) As Boolean

        ' These locals, together with the writer and document declared below, shadow the class
        ' members of the same names. Sheet position and counts from this method are therefore not
        ' shared with the other append paths.
        Dim AddedRowIndex As Long = 0

        Dim sbItemPipeString As StringBuilder = New StringBuilder

        Dim StartIndex As Long = New Long

        StartIndex = 0

        Try

            ' The Using block disposes the document on normal exit, when an exception reaches the
            ' Catch, and when GoTo jumps out of the block.
            Using myDoc As SpreadsheetDocument = SpreadsheetDocument.Open(InputFileName, True)
                Dim workbookPart = myDoc.WorkbookPart
                Dim Items As New List(Of WorksheetPart)
                Items = workbookPart.WorksheetParts.Select(Function(it) it).ToList

                Dim worksheetPartItem As WorksheetPart

                If Items.Count > 0 Then
                    worksheetPartItem = Items(StartIndex)
                End If

                Dim ExcelReportwriter As OpenXmlWriter = OpenXmlWriter.Create(worksheetPartItem)

                ExcelReportwriter.WriteStartElement(New Worksheet())
                ExcelReportwriter.WriteStartElement(New SheetData())
                '' Report Header
                If Not IsHeaderWritten Then

                    IsHeaderWritten = True

                    For Each itm In ReportHeaders.Keys

                        '' First Header
                        Dim FirstRow As Row = New Row

                        ExcelReportwriter.WriteStartElement(FirstRow)

                        Dim FirstRowFirstData As String = String.Empty
                        ReportHeaders.TryGetValue(itm, FirstRowFirstData)

                        Dim FirstRowFirstColVal As Cell = New Cell()
                        FirstRowFirstColVal.DataType = CellValues.String
                        Dim firstcolval As CellValue = New CellValue()
                        firstcolval.Text = itm + ": " + FirstRowFirstData
                        FirstRowFirstColVal.Append(firstcolval)
                        ExcelReportwriter.WriteElement(FirstRowFirstColVal)

                        ExcelReportwriter.WriteEndElement()

                    Next

                End If

                '' Write Field Name once here, Reuse the same for rest of the records

                If Not IsReportInitialized Then

                    IsReportInitialized = True

                    Dim sbHeaders As New StringBuilder

                    Dim rwHeaderRow As Row = New Row
                    ExcelReportwriter.WriteStartElement(rwHeaderRow)

                    For Each fld As ADOR.Field In objRecordset.Fields

                        Dim FirstColumn As Cell = New Cell()
                        FirstColumn.DataType = CellValues.String
                        Dim cvFirstColumn As CellValue = New CellValue()

                        cvFirstColumn.Text = fld.Name.ToString

                        FirstColumn.Append(cvFirstColumn)
                        ExcelReportwriter.WriteElement(FirstColumn)

                    Next

                    ExcelReportwriter.WriteEndElement()

                End If

                Do While Not objRecordset.EOF 'Now to convert into xlsheet

                    Dim myrow As Row = New Row
                    ExcelReportwriter.WriteStartElement(myrow)

                    For Each fld As ADOR.Field In objRecordset.Fields

                        If DataAvailable = False Then
                            DataAvailable = True
                        End If

                        Dim celldata As Cell = New Cell()
                        celldata.DataType = CellValues.String
                        Dim cvcelldata As CellValue = New CellValue()

                        If IsDBNull(objRecordset(fld.Name).Value.ToString) Then
                            sbItemPipeString.Length = 0
                            sbItemPipeString.Append("")
                        Else
                            sbItemPipeString.Append(objRecordset(fld.Name).Value.ToString)
                        End If

                        cvcelldata.Text = sbItemPipeString.ToString
                        celldata.Append(cvcelldata)
                        ExcelReportwriter.WriteElement(celldata)
                        sbItemPipeString.Length = 0

                    Next

                    'Now to check and take care end of a sheet

                    AddedRowIndex = AddedRowIndex + 1
                    If AddedRowIndex >= RowsPerPage Then
                        Dim relationshipId As String = workbookPart.GetIdOfPart(worksheetPartItem)

                        ' Create the Worksheet part and its contents.
                        StartIndex = StartIndex + 1
                        AddedRowIndex = 0

                        ' No sheet is added in this method, so rollover is limited to the parts
                        ' already in the file.
                        If StartIndex > 0 AndAlso Items.Count > StartIndex Then
                            AddedRowIndex = 0
                            IsReportInitialized = False
                            worksheetPartItem = Items(StartIndex)

                            ExcelReportwriter.WriteEndElement()
                            ExcelReportwriter.WriteEndElement()
                            ExcelReportwriter.Close()

                            ExcelReportwriter = OpenXmlWriter.Create(worksheetPartItem)

                            ExcelReportwriter.WriteStartElement(New Worksheet())
                            ExcelReportwriter.WriteStartElement(New SheetData())
                            If Not IsReportInitialized Then

                                IsReportInitialized = True

                                Dim myHeaderrow As Row = New Row
                                ExcelReportwriter.WriteStartElement(myHeaderrow)

                                For Each fld As ADOR.Field In objRecordset.Fields

                                    Dim FirstColumn As Cell = New Cell()
                                    FirstColumn.DataType = CellValues.String
                                    Dim cvFirstColumn As CellValue = New CellValue()
                                    cvFirstColumn.Text = fld.Name.ToString
                                    FirstColumn.Append(cvFirstColumn)
                                    ExcelReportwriter.WriteElement(FirstColumn)

                                Next

                                ExcelReportwriter.WriteEndElement()

                            End If
                            ExcelReportwriter.WriteStartElement(New Row())
                        Else
                            ' Three end tags close the Row, SheetData and Worksheet before the
                            ' writer is closed. The jump to the label after End Try then leaves
                            ' the Using block, which disposes the document.
                            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Exiting since there are no more sheets to fill data")
                            ExcelReportwriter.WriteEndElement()
                            ExcelReportwriter.WriteEndElement()
                            ExcelReportwriter.WriteEndElement()
                            ExcelReportwriter.Close()
                            GoTo closeCurrentWriter
                        End If

                    End If
                    ExcelReportwriter.WriteEndElement()

                    objRecordset.MoveNext()
                    sbItemPipeString.Length = 0

                Loop

                ' These close SheetData and Worksheet after the last record. The file is saved
                ' when the Using block disposes the document.
                ExcelReportwriter.WriteEndElement()
                ExcelReportwriter.WriteEndElement()
                ' Dispose the prior OpenXmlWriter objects.
                ExcelReportwriter.Dispose()
                'Close the writer from Using to take care unvalidated
                ExcelReportwriter.Close()

            End Using

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreateSpreadsheetWorkbook")

        End Try

closeCurrentWriter:

    End Function

    ''' <summary>
    ''' Ends an export started by StartReportProcessing. It closes the SheetData and Worksheet
    ''' elements opened there or at the last rollover, then closes the writer and the document,
    ''' which writes the streamed content to the file. It must run once after the last append, or
    ''' myDoc stays open. Failures are logged, and the result is always the default False.
    ''' </summary>
    Public Function EndReportProcessing() As Boolean
        Try

            'Use this to close the writer resource
            ExcelReportwriter.WriteEndElement()
            ExcelReportwriter.WriteEndElement()
            ExcelReportwriter.Close()
            'Now use this to close the document resource
            myDoc.Close()

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EndReportProcessing")

        End Try
    End Function

    ''' <summary>
    ''' Creates the workbook at filepath with one Sheets list and one empty worksheet registered as
    ''' id 1, then adds the styles part. The document is closed at the end, so StartReportProcessing
    ''' can reopen the file by path.
    ''' </summary>
    Public Sub CreateSpreadsheetWorkbook(filepath As String)
        Try

            Dim spreadsheetDoc As SpreadsheetDocument = SpreadsheetDocument.Create(filepath, SpreadsheetDocumentType.Workbook)

            Dim newWorkbookPart As WorkbookPart = spreadsheetDoc.AddWorkbookPart()
            newWorkbookPart.Workbook = New Workbook()

            Dim newWorksheetPart As WorksheetPart = newWorkbookPart.AddNewPart(Of WorksheetPart)()
            newWorksheetPart.Worksheet = New Worksheet(New SheetData())

            Dim newSheets As Sheets = spreadsheetDoc.WorkbookPart.Workbook.AppendChild(Of Sheets)(New Sheets())

            Dim newSheet As Sheet = New Sheet()
            ' The sheet entry points to its worksheet part through the relationship id the
            ' workbook part assigned to that part.
            newSheet.Id = spreadsheetDoc.WorkbookPart.GetIdOfPart(newWorksheetPart)
            newSheet.SheetId = 1UI
            ' SheetId 1 gives the name "Sheet1". InsertWorksheet and InsertNewWorksheets continue
            ' numbering from the highest existing id.
            newSheet.Name = "Sheet" + newSheet.SheetId.ToString()
            newSheets.Append(newSheet)

            newWorkbookPart.Workbook.Save()

            ' The styles part must exist for StyleIndex 1 on highlighted cells to resolve to a
            ' real format.
            Dim stylesPart As WorkbookStylesPart = newWorkbookPart.AddNewPart(Of WorkbookStylesPart)()
            stylesPart.Stylesheet = GenerateStyleSheet()
            stylesPart.Stylesheet.Save()

            spreadsheetDoc.Close()

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreateSpreadsheetWorkbook")

        End Try
    End Sub

    ''' <summary>
    ''' Opens the file on its own handle, so no other open handle on the same file may be active. It
    ''' adds an empty worksheet part and registers it as the next sheet, then saves and closes
    ''' through the Using block. Errors are logged, not thrown.
    ''' </summary>
    Public Sub InsertWorksheet(docName As String)
        Try

            Using spreadSheet As SpreadsheetDocument = SpreadsheetDocument.Open(docName, True)

                Dim newWorksheetPart As WorksheetPart = spreadSheet.WorkbookPart.AddNewPart(Of WorksheetPart)()
                newWorksheetPart.Worksheet = New Worksheet(New SheetData())
                newWorksheetPart.Worksheet.Save()

                Dim allSheets As Sheets = spreadSheet.WorkbookPart.Workbook.GetFirstChild(Of Sheets)()
                Dim relationshipId As String = spreadSheet.WorkbookPart.GetIdOfPart(newWorksheetPart)

                Dim sheetId As UInteger = 1
                ' The next id is the highest existing id plus one. With ids 1 and 2 present, the
                ' new sheet gets id 3 and the name "Sheet3". With no sheets it gets id 1.
                If allSheets.Elements(Of Sheet)().Count() > 0 Then
                    sheetId = allSheets.Elements(Of Sheet)().Select(Function(s) s.SheetId.Value).Max() + 1
                End If

                Dim sheetName As String = "Sheet" & sheetId

                Dim newSheet As Sheet = New Sheet()
                newSheet.Id = relationshipId
                newSheet.SheetId = sheetId
                newSheet.Name = sheetName
                allSheets.Append(newSheet)

                spreadSheet.WorkbookPart.Workbook.Save()

            End Using

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InsertWorksheet")

        End Try
    End Sub

    ''' <summary>
    ''' Opens InputFileName as a workbook and writes each text line read from the file named by
    ''' InputFileName as one row of string cells split by SplitCsvLine. It writes no title, no
    ''' header row and no styles. It uses only worksheet parts already in the file, moving to the
    ''' next part every 1,000,000 rows.
    ''' </summary>
    Public Sub ExportContentsToExcelUsingCSV()

        Dim AddedRowIndex As Long = 0

        Dim StartIndex As Long = New Long

        StartIndex = 0

        Try

            Using myDoc As SpreadsheetDocument = SpreadsheetDocument.Open(InputFileName, True)
                Dim workbookPart As WorkbookPart = myDoc.WorkbookPart
                Dim Items As New List(Of WorksheetPart)
                Items = workbookPart.WorksheetParts.Select(Function(it) it).ToList

                Dim worksheetPartItem As WorksheetPart

                If Items.Count > 0 Then
                    worksheetPartItem = Items(StartIndex)
                End If

                Dim ExcelReportwriter As OpenXmlWriter = OpenXmlWriter.Create(worksheetPartItem)

                ExcelReportwriter.WriteStartElement(New Worksheet())
                ExcelReportwriter.WriteStartElement(New SheetData())

                Using csvReader As New StreamReader(InputFileName)

                    Do While Not csvReader.EndOfStream

                        Dim myrow As Row = New Row
                        ExcelReportwriter.WriteStartElement(myrow)

                        Dim csvLine As String = csvReader.ReadLine()
                        ' Splits on commas outside double quotes, keeps empty fields, and removes
                        ' the enclosing quotes. For a,"b,c",,d this gives four cells: a, b,c, an
                        ' empty cell, d.
                        Dim lineValues As IEnumerable(Of String) = SplitCsvLine(csvLine)

                        For Each lineValue As String In lineValues

                            Dim celldata As Cell = New Cell()
                            celldata.DataType = CellValues.String
                            Dim cvcelldata As CellValue = New CellValue()
                            cvcelldata.Text = lineValue
                            celldata.Append(cvcelldata)
                            ExcelReportwriter.WriteElement(celldata)

                        Next

                        'Now to check and take care end of a sheet
                        AddedRowIndex = AddedRowIndex + 1
                        ' The 1,000,000-row limit is fixed here and does not follow RowsPerPage or
                        ' XLSVersion.
                        If AddedRowIndex >= 1000000 Then
                            Dim relationshipId As String = workbookPart.GetIdOfPart(worksheetPartItem)

                            StartIndex = StartIndex + 1
                            AddedRowIndex = 0

                            ' No sheet is inserted on this path, so the export ends when the parts
                            ' already in the file run out.
                            If StartIndex > 0 AndAlso Items.Count > StartIndex Then
                                AddedRowIndex = 0
                                worksheetPartItem = Items(StartIndex)

                                ExcelReportwriter.WriteEndElement()
                                ExcelReportwriter.WriteEndElement()
                                ExcelReportwriter.Close()

                                ExcelReportwriter = OpenXmlWriter.Create(worksheetPartItem)

                                ExcelReportwriter.WriteStartElement(New Worksheet())
                                ExcelReportwriter.WriteStartElement(New SheetData())
                                ' An empty row is opened so the end tag after this block stays
                                ' paired, which leaves one empty row at the top of the new sheet.
                                ExcelReportwriter.WriteStartElement(New Row())
                            Else
                                WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Exiting since there are no more sheets to fill data")
                                ExcelReportwriter.WriteEndElement()
                                ExcelReportwriter.WriteEndElement()
                                ExcelReportwriter.WriteEndElement()
                                ExcelReportwriter.Close()
                                ' Exit Sub leaves both Using blocks, so the reader and the
                                ' document are disposed on the way out.
                                Exit Sub
                            End If
                        End If

                        ExcelReportwriter.WriteEndElement()

                    Loop

                End Using

                ' These close SheetData and Worksheet after the last line. The document is saved
                ' when its Using block ends.
                ExcelReportwriter.WriteEndElement()
                ExcelReportwriter.WriteEndElement()
                ExcelReportwriter.Close()

            End Using

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CreateSpreadsheetWorkbook")

        End Try
    End Sub

    ''' <summary>
    ''' Walks the line once, keeping a quote state. A comma outside quotes ends a field, and quote
    ''' characters toggle the state without being copied, so ab"c,d"e gives the single field abc,de.
    ''' An empty line gives one empty field, and "a," gives "a" and an empty field.
    ''' </summary>
    Private Function SplitCsvLine(csvLine As String) As List(Of String)
        Dim values As New List(Of String)
        Dim field As New StringBuilder
        Dim inQuotes As Boolean = False
        For i As Integer = 0 To csvLine.Length - 1
            Dim ch As Char = csvLine(i)
            If ch = """"c Then
                ' Inside quotes, two quotes in a row stand for one literal quote, so "a""b" gives
                ' a"b.
                If inQuotes AndAlso i + 1 < csvLine.Length AndAlso csvLine(i + 1) = """"c Then
                    field.Append(""""c)
                    ' Changing the loop variable inside a VB For loop moves the loop on, so the
                    ' second quote of the pair is not read again.
                    i += 1
                Else
                    inQuotes = Not inQuotes
                End If
            ElseIf ch = ","c AndAlso Not inQuotes Then
                values.Add(field.ToString())
                field.Length = 0
            Else
                field.Append(ch)
            End If
        Next
        ' The last field has no comma after it, so it is added after the loop. This is also why an
        ' empty line still yields one field.
        values.Add(field.ToString())
        Return values
    End Function

    ''' <summary>
    ''' Sets RowsPerPage from an exact, case-sensitive match on XLSVersion. "Pre-Excel 2007" gives
    ''' 65535 and "Excel 2007 and above" gives 1048576. Any other value, including Nothing, leaves
    ''' the current value, 65500 by default.
    ''' </summary>
    Public Sub GetRowsPerSheetInfo(ByRef XLSVersion As String)
        Try

            Select Case XLSVersion
                Case "Pre-Excel 2007"
                    RowsPerPage = 65535
                Case "Excel 2007 and above"
                    RowsPerPage = 1048576
            End Select

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetRowsPerSheetInfo")

        End Try
    End Sub

    ''' <summary>
    ''' Same layout and rollover as AppendRecordSet, but the source is a DataGridView. Column titles
    ''' come from HeaderText and cell text from each value's ToString, with no highlighting. Columns
    ''' are visited by index over grd.Columns, so hidden columns are exported too. No value is
    ''' assigned to the result, so it is always False.
    ''' </summary>
    Public Function AppendDataFromGridView(grd As DataGridView) As Boolean

        Dim sbItemPipeString As StringBuilder = New StringBuilder

        Try

            '' Report Title
            If Not IsProductInfoWritten Then
                IsProductInfoWritten = True

                Dim myrow As Row = New Row

                ExcelReportwriter.WriteStartElement(myrow)

                Dim myCell As Cell = New Cell()
                myCell.DataType = CellValues.String
                Dim cellValue As CellValue = New CellValue()
                cellValue.Text = gstrCurrentModuleName & " v" & gstrCurrentModuleVersion & " , " & DateTime.Now
                myCell.Append(cellValue)
                ExcelReportwriter.WriteElement(myCell)

                ExcelReportwriter.WriteEndElement()

                Dim SecondRow As Row = New Row
                ExcelReportwriter.WriteStartElement(SecondRow)
                ExcelReportwriter.WriteEndElement()

            End If

            '' Report Header
            If Not IsHeaderWritten Then
                IsHeaderWritten = True

                For Each itm In ReportHeaders.Keys

                    '' First Header
                    Dim FirstRow As Row = New Row

                    ExcelReportwriter.WriteStartElement(FirstRow)

                    Dim FirstRowFirstData As String = String.Empty
                    ReportHeaders.TryGetValue(itm, FirstRowFirstData)

                    Dim FirstRowFirstColVal As Cell = New Cell()
                    FirstRowFirstColVal.DataType = CellValues.String
                    Dim firstcolval As CellValue = New CellValue()
                    firstcolval.Text = itm + ": " + FirstRowFirstData
                    FirstRowFirstColVal.Append(firstcolval)
                    ExcelReportwriter.WriteElement(FirstRowFirstColVal)

                    ExcelReportwriter.WriteEndElement()

                Next

                Dim SecondRow As Row = New Row
                ExcelReportwriter.WriteStartElement(SecondRow)
                ExcelReportwriter.WriteEndElement()

            End If

            '' Write Field Name once here, Reuse the same for rest of the records

            If Not IsReportInitialized Then

                IsReportInitialized = True

                Dim sbHeaders As New StringBuilder

                Dim rwHeaderRow As Row = New Row
                ExcelReportwriter.WriteStartElement(rwHeaderRow)

                For Each gridColumn As DataGridViewColumn In grd.Columns

                    Dim FirstColumn As Cell = New Cell()
                    FirstColumn.DataType = CellValues.String
                    Dim cvFirstColumn As CellValue = New CellValue()
                    cvFirstColumn.Text = gridColumn.HeaderText.ToString
                    FirstColumn.Append(cvFirstColumn)
                    ExcelReportwriter.WriteElement(FirstColumn)

                Next

                ExcelReportwriter.WriteEndElement()

            End If

            ' DataGridView.Rows includes the new-row placeholder when the grid allows adding rows.
            ' Its empty values become a row of empty cells.
            For Each gridRow As DataGridViewRow In grd.Rows

                ' After the evaluation limit is reached, later calls still enumerate the grid but
                ' skip every row.
                If Not EvalLimiter Then

                    Dim myrow As Row = New Row
                    ExcelReportwriter.WriteStartElement(myrow)

                    For i As Integer = 0 To grd.Columns.Count - 1

                        If DataAvailable = False Then
                            DataAvailable = True
                        End If

                        Dim celldata As Cell = New Cell()
                        celldata.DataType = CellValues.String
                        Dim cvcelldata As CellValue = New CellValue()

                        ' Nothing is tested first. OrElse then skips the DBNull test, so both
                        ' cases give an empty cell.
                        If gridRow.Cells(i).Value Is Nothing OrElse IsDBNull(gridRow.Cells(i).Value) Then
                            sbItemPipeString.Length = 0
                            sbItemPipeString.Append("")
                        Else
                            sbItemPipeString.Append(gridRow.Cells(i).Value.ToString)
                        End If

                        cvcelldata.Text = sbItemPipeString.ToString
                        celldata.Append(cvcelldata)
                        ExcelReportwriter.WriteElement(celldata)
                        sbItemPipeString.Length = 0

                    Next

                    'Now to check and take care end of a sheet
                    AddedRowIndex += 1

                    ' Same rollover as in AppendRecordSet. Later sheets get HeaderText titles
                    ' again because the grid supplies no renamed field.
                    If AddedRowIndex >= RowsPerPage Then

                        StartIndex += 1
                        AddedRowIndex = 0

                        If StartIndex > 0 AndAlso Items.Count > StartIndex Then
                            AddedRowIndex = 0
                            IsReportInitialized = False
                            'Close the current writer and start a new writer and new Excel Worksheet part
                            ExcelReportwriter.WriteEndElement()
                            ExcelReportwriter.WriteEndElement()
                            ExcelReportwriter.Close()

                            InsertNewSheetAndUpdateSheetsIndex()

                            worksheetPartItem = Items(StartIndex)

                            ExcelReportwriter = OpenXmlWriter.Create(worksheetPartItem)

                            ExcelReportwriter.WriteStartElement(New Worksheet())
                            ExcelReportwriter.WriteStartElement(New SheetData())

                            If Not IsReportInitialized Then

                                IsReportInitialized = True

                                Dim myHeaderrow As Row = New Row
                                ExcelReportwriter.WriteStartElement(myHeaderrow)

                                For Each gridColumn As DataGridViewColumn In grd.Columns

                                    Dim FirstColumn As Cell = New Cell()
                                    FirstColumn.DataType = CellValues.String
                                    Dim cvFirstColumn As CellValue = New CellValue()
                                    cvFirstColumn.Text = gridColumn.HeaderText.ToString
                                    FirstColumn.Append(cvFirstColumn)
                                    ExcelReportwriter.WriteElement(FirstColumn)

                                Next

                                ExcelReportwriter.WriteEndElement()

                            End If
                            ' An empty row is opened so the end tag after this block stays paired,
                            ' which leaves one empty row under the new header.
                            ExcelReportwriter.WriteStartElement(New Row())
                        Else
                            ' With no part left, the remaining grid rows are not written, and the
                            ' writer is left for EndReportProcessing.
                            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Exiting since there are no more sheets to fill data")
                            GoTo closeCurrentWriter
                        End If

                    End If

                    ExcelReportwriter.WriteEndElement()

                    ' The count is shared with the other append methods, so rows already written
                    ' by an earlier call use up part of the ten-row limit.
                    If IsEval = True Then
                        EvalCounter = EvalCounter + 1
                        If EvalCounter >= 10 Then
                            EvalLimiter = True
                            GoTo closeCurrentWriter
                        End If
                    End If

                    sbItemPipeString.Length = 0

                End If

            Next

closeCurrentWriter:

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AppendDataFromGridView")

        End Try

    End Function

    ''' <summary>
    ''' Same layout, rollover and evaluation limit as AppendDataFromGridView, but the source is a
    ''' DataTable. Column titles come from ColumnName and values are read by column index. No value
    ''' is assigned to the result, so it is always False.
    ''' </summary>
    Public Function AppendDataFromDataTable(grd As DataTable) As Boolean

        Dim sbItemPipeString As StringBuilder = New StringBuilder

        Try

            '' Report Title
            If Not IsProductInfoWritten Then
                IsProductInfoWritten = True

                Dim myrow As Row = New Row

                ExcelReportwriter.WriteStartElement(myrow)

                Dim myCell As Cell = New Cell()
                myCell.DataType = CellValues.String
                Dim cellValue As CellValue = New CellValue()
                cellValue.Text = gstrCurrentModuleName & " v" & gstrCurrentModuleVersion & " , " & DateTime.Now
                myCell.Append(cellValue)
                ExcelReportwriter.WriteElement(myCell)

                ExcelReportwriter.WriteEndElement()

                Dim SecondRow As Row = New Row
                ExcelReportwriter.WriteStartElement(SecondRow)
                ExcelReportwriter.WriteEndElement()

            End If

            '' Report Header
            If Not IsHeaderWritten Then
                IsHeaderWritten = True

                For Each itm In ReportHeaders.Keys

                    '' First Header
                    Dim FirstRow As Row = New Row

                    ExcelReportwriter.WriteStartElement(FirstRow)

                    Dim FirstRowFirstData As String = String.Empty
                    ReportHeaders.TryGetValue(itm, FirstRowFirstData)

                    Dim FirstRowFirstColVal As Cell = New Cell()
                    FirstRowFirstColVal.DataType = CellValues.String
                    Dim firstcolval As CellValue = New CellValue()
                    firstcolval.Text = itm + ": " + FirstRowFirstData
                    FirstRowFirstColVal.Append(firstcolval)
                    ExcelReportwriter.WriteElement(FirstRowFirstColVal)

                    ExcelReportwriter.WriteEndElement()

                Next

                Dim SecondRow As Row = New Row
                ExcelReportwriter.WriteStartElement(SecondRow)
                ExcelReportwriter.WriteEndElement()

            End If

            '' Write Field Name once here, Reuse the same for rest of the records

            If Not IsReportInitialized Then

                IsReportInitialized = True

                Dim sbHeaders As New StringBuilder

                Dim rwHeaderRow As Row = New Row
                ExcelReportwriter.WriteStartElement(rwHeaderRow)

                For Each tableColumn As DataColumn In grd.Columns

                    Dim FirstColumn As Cell = New Cell()
                    FirstColumn.DataType = CellValues.String
                    Dim cvFirstColumn As CellValue = New CellValue()
                    cvFirstColumn.Text = tableColumn.ColumnName.ToString
                    FirstColumn.Append(cvFirstColumn)
                    ExcelReportwriter.WriteElement(FirstColumn)

                Next

                ExcelReportwriter.WriteEndElement()

            End If

            For Each tableRow As DataRow In grd.Rows

                If Not EvalLimiter Then

                    Dim myrow As Row = New Row
                    ExcelReportwriter.WriteStartElement(myrow)

                    For i As Integer = 0 To grd.Columns.Count - 1

                        If DataAvailable = False Then
                            DataAvailable = True
                        End If

                        Dim celldata As Cell = New Cell()
                        celldata.DataType = CellValues.String
                        Dim cvcelldata As CellValue = New CellValue()

                        ' Here the raw field value is tested, so DBNull gives an empty cell before
                        ' any ToString is applied.
                        If IsDBNull(tableRow(i)) Then
                            sbItemPipeString.Length = 0
                            sbItemPipeString.Append("")
                        Else
                            sbItemPipeString.Append(tableRow(i).ToString)
                        End If

                        cvcelldata.Text = sbItemPipeString.ToString
                        celldata.Append(cvcelldata)
                        ExcelReportwriter.WriteElement(celldata)
                        sbItemPipeString.Length = 0

                    Next

                    'Now to check and take care end of a sheet
                    AddedRowIndex += 1

                    ' The counter carries over from earlier calls of any append method, so a table
                    ' can begin part-way through a sheet and roll over after fewer of its own
                    ' rows.
                    If AddedRowIndex >= RowsPerPage Then
                        Dim relationshipId As String = workbookPart.GetIdOfPart(worksheetPartItem)

                        StartIndex += 1
                        AddedRowIndex = 0

                        If StartIndex > 0 AndAlso Items.Count > StartIndex Then
                            AddedRowIndex = 0
                            IsReportInitialized = False
                            'Close the current writer and start a new writer and new Excel Worksheet part
                            ExcelReportwriter.WriteEndElement()
                            ExcelReportwriter.WriteEndElement()
                            ExcelReportwriter.Close()

                            ' A spare sheet is added on each rollover, as in the other append
                            ' paths, so the Items.Count test keeps passing while inserts succeed.
                            InsertNewSheetAndUpdateSheetsIndex()

                            worksheetPartItem = Items(StartIndex)

                            ExcelReportwriter = OpenXmlWriter.Create(worksheetPartItem)

                            ExcelReportwriter.WriteStartElement(New Worksheet())
                            ExcelReportwriter.WriteStartElement(New SheetData())

                            If Not IsReportInitialized Then

                                IsReportInitialized = True

                                Dim myHeaderrow As Row = New Row
                                ExcelReportwriter.WriteStartElement(myHeaderrow)

                                For Each tableColumn As DataColumn In grd.Columns

                                    Dim FirstColumn As Cell = New Cell()
                                    FirstColumn.DataType = CellValues.String
                                    Dim cvFirstColumn As CellValue = New CellValue()
                                    cvFirstColumn.Text = tableColumn.ColumnName.ToString
                                    FirstColumn.Append(cvFirstColumn)
                                    ExcelReportwriter.WriteElement(FirstColumn)

                                Next

                                ExcelReportwriter.WriteEndElement()

                            End If
                            ExcelReportwriter.WriteStartElement(New Row())
                        Else
                            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Exiting since there are no more sheets to fill data")
                            GoTo closeCurrentWriter
                        End If

                    End If

                    ExcelReportwriter.WriteEndElement()

                    If IsEval = True Then
                        EvalCounter = EvalCounter + 1
                        If EvalCounter >= 10 Then
                            EvalLimiter = True
                            GoTo closeCurrentWriter
                        End If
                    End If

                    sbItemPipeString.Length = 0

                End If

            Next

closeCurrentWriter:

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AppendDataFromGridView")

        End Try

    End Function

    ''' <summary>
    ''' Works on the document held in myDoc, so it can only run while StartReportProcessing's
    ''' document is open. It removes the named sheet's entry and part, any defined names that refer
    ''' to it, and its calculation-chain entries, then saves the workbook. A name that matches no
    ''' sheet changes nothing. There is no Try here, so exceptions reach the caller.
    ''' </summary>
    Private Sub DeleteWorkSheet(fileName As String, sheetToDelete As String)

        Dim Sheetid As String = ""

        Dim wbPart As WorkbookPart = myDoc.WorkbookPart

        ' The name comparison is exact and case-sensitive. Only the first matching sheet is
        ' removed.
        Dim theSheet As Sheet = wbPart.Workbook.Descendants(Of Sheet)().Where(Function(s) CStr(s.Name) = sheetToDelete).FirstOrDefault()

        If theSheet IsNot Nothing Then

            ' The numeric sheet id is kept as text because the calculation-chain filter below
            ' compares ids as strings.
            Sheetid = theSheet.SheetId

            Dim sheetPart As WorksheetPart = CType(wbPart.GetPartById(theSheet.Id), WorksheetPart)

            theSheet.Remove()
            wbPart.DeletePart(sheetPart)

            Dim definedNames As Object = wbPart.Workbook.Descendants(Of DefinedNames)().FirstOrDefault()
            If definedNames IsNot Nothing Then
                For Each Item As DefinedName In definedNames
                    ' A defined name whose text holds the sheet name followed by "!", such as
                    ' Sheet2!$A$1:$C$9 for the sheet Sheet2, is removed.
                    If Item.Text.Contains(sheetToDelete + "!") Then
                        Item.Remove()
                    End If
                Next
            End If

            Dim calChainPart As CalculationChainPart = wbPart.CalculationChainPart
            If calChainPart IsNot Nothing Then
                Dim calChainEntries As Object = calChainPart.CalculationChain.Descendants(Of CalculationCell)().Where(Function(c) CStr(c.SheetId) = Sheetid)
                For Each Item As CalculationCell In calChainEntries
                    Item.Remove()
                Next
                ' If removing entries leaves the calculation chain with no children, the whole
                ' part is deleted rather than kept empty.
                If calChainPart.CalculationChain.Count() = 0 Then
                    wbPart.DeletePart(calChainPart)
                End If
            End If

            wbPart.Workbook.Save()

        End If

    End Sub

    ''' <summary>
    ''' Same removal as DeleteWorkSheet on myDoc, but it leaves the calculation chain alone and logs
    ''' errors instead of throwing. If no sheet has the given name, the sheet lookup yields Nothing
    ''' and the exception that follows is caught and logged.
    ''' </summary>
    Private Sub DeleteAWorkSheet(fileName As String, sheetToDelete As String)

        Dim definedNames As Object
        Dim Sheetid As String

        Try

            Sheetid = ""

            Dim wbPart As WorkbookPart = myDoc.WorkbookPart

            Dim theSheet As Sheet = wbPart.Workbook.Descendants(Of Sheet)().Where(Function(s) CStr(s.Name) = sheetToDelete).FirstOrDefault()

            Sheetid = theSheet.SheetId

            Dim sheetPart As WorksheetPart = CType(wbPart.GetPartById(theSheet.Id), WorksheetPart)

            theSheet.Remove()
            wbPart.DeletePart(sheetPart)

            definedNames = wbPart.Workbook.Descendants(Of DefinedNames)().FirstOrDefault()
            If definedNames IsNot Nothing Then
                For Each Item As DefinedName In definedNames
                    If Item.Text.Contains(sheetToDelete + "!") Then
                        Item.Remove()
                    End If
                Next
            End If

            wbPart.Workbook.Save()

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DeleteAWorkSheet")

        End Try

    End Sub

    ''' <summary>
    ''' Callers must close the current writer first. This closes myDoc, which saves what was
    ''' streamed so far, appends a sheet through a separate open, then reopens the file. The part
    ''' is then left in worksheetPartItem as Items(StartIndex) for the caller's new writer.
    ''' </summary>
    Private Sub InsertNewSheetAndUpdateSheetsIndex()
        Try

            myDoc.Close()

            ' The loop runs exactly once, so each rollover adds one sheet.
            For i As Integer = 1 To 1
                InsertNewWorksheets(InputFileName)
            Next

            ' After the reopen, workbookPart and Items describe the new handle. Every part
            ' reference taken from the old handle must be replaced, which is why worksheetPartItem
            ' is looked up again.
            myDoc = SpreadsheetDocument.Open(InputFileName, True)
            workbookPart = myDoc.WorkbookPart
            Items = workbookPart.WorksheetParts.Select(Function(it) it).ToList

            If Items.Count > 0 Then
                worksheetPartItem = Items(StartIndex)
            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InsertNewSheetAndUpdateSheetsIndex")

        End Try
    End Sub

    ''' <summary>
    ''' Same steps as InsertWorksheet: a separate open, an empty worksheet part, and a new sheet
    ''' entry with id max plus one named "Sheet" plus that id. InsertNewSheetAndUpdateSheetsIndex
    ''' calls it while myDoc is closed.
    ''' </summary>
    Public Sub InsertNewWorksheets(docName As String)
        Try

            Using spreadSheet As SpreadsheetDocument = SpreadsheetDocument.Open(docName, True)

                Dim newWorksheetPart As WorksheetPart = spreadSheet.WorkbookPart.AddNewPart(Of WorksheetPart)()
                newWorksheetPart.Worksheet = New Worksheet(New SheetData())
                newWorksheetPart.Worksheet.Save()

                Dim allSheets As Sheets = spreadSheet.WorkbookPart.Workbook.GetFirstChild(Of Sheets)()
                Dim relationshipId As String = spreadSheet.WorkbookPart.GetIdOfPart(newWorksheetPart)

                Dim sheetId As UInteger = 1
                If allSheets.Elements(Of Sheet)().Count() > 0 Then
                    sheetId = allSheets.Elements(Of Sheet)().Select(Function(s) s.SheetId.Value).Max() + 1
                End If

                Dim sheetName As String = "Sheet" & sheetId

                Dim newSheet As Sheet = New Sheet()
                newSheet.Id = relationshipId
                newSheet.SheetId = sheetId
                newSheet.Name = sheetName
                allSheets.Append(newSheet)

                spreadSheet.WorkbookPart.Workbook.Save()

            End Using

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InsertWorksheet")

        End Try
    End Sub

    ''' <summary>
    ''' Builds a minimal stylesheet and assigns it to the given part. It holds one Calibri 11
    ''' theme-color font, the none and gray125 fills, one empty border, one cell format and the
    ''' Normal cell style. With a single cell format, only StyleIndex 0 has an entry under this
    ''' stylesheet. Each Count attribute is set by hand and equals the number of children appended
    ''' to that collection.
    ''' </summary>
    Private Sub GenerateWorkbookStylesPartContent(workbookStylesPart1 As WorkbookStylesPart)

        Dim stylesheet1 As Stylesheet = New Stylesheet() With {.MCAttributes = New MarkupCompatibilityAttributes() With {.Ignorable = "x14ac"}}

        Dim fonts1 As Fonts = New Fonts() With {.Count = 1UI, .KnownFonts = True}

        Dim font1 As Spreadsheet.Font = New Spreadsheet.Font()
        Dim fontSize1 As FontSize = New FontSize() With {.Val = 11.0R}
        Dim color1 As Spreadsheet.Color = New Spreadsheet.Color() With {.Theme = 1UI}
        Dim fontName1 As FontName = New FontName() With {.Val = "Calibri"}
        Dim fontFamilyNumbering1 As FontFamilyNumbering = New FontFamilyNumbering() With {.Val = 2}
        Dim fontScheme1 As FontScheme = New FontScheme() With {.Val = FontSchemeValues.Minor}

        font1.Append(fontSize1)
        font1.Append(color1)
        font1.Append(fontName1)
        font1.Append(fontFamilyNumbering1)
        font1.Append(fontScheme1)

        fonts1.Append(font1)

        Dim fills1 As Fills = New Fills() With {.Count = 2UI}

        Dim fill1 As Fill = New Fill()
        Dim patternFill1 As PatternFill = New PatternFill() With {.PatternType = PatternValues.None}
        fill1.Append(patternFill1)

        Dim fill2 As Fill = New Fill()
        Dim patternFill2 As PatternFill = New PatternFill() With {.PatternType = PatternValues.Gray125}
        fill2.Append(patternFill2)

        fills1.Append(fill1)
        fills1.Append(fill2)

        Dim borders1 As Borders = New Borders() With {.Count = 1UI}

        Dim border1 As Border = New Border()
        Dim leftBorder1 As LeftBorder = New LeftBorder()
        Dim rightBorder1 As RightBorder = New RightBorder()
        Dim topBorder1 As TopBorder = New TopBorder()
        Dim bottomBorder1 As BottomBorder = New BottomBorder()
        Dim diagonalBorder1 As DiagonalBorder = New DiagonalBorder()

        border1.Append(leftBorder1)
        border1.Append(rightBorder1)
        border1.Append(topBorder1)
        border1.Append(bottomBorder1)
        border1.Append(diagonalBorder1)

        borders1.Append(border1)

        Dim cellStyleFormats1 As CellStyleFormats = New CellStyleFormats() With {.Count = 1UI}
        Dim cellFormat1 As CellFormat = New CellFormat() With {.NumberFormatId = 0UI, .FontId = 0UI, .FillId = 0UI, .BorderId = 0UI}
        cellStyleFormats1.Append(cellFormat1)

        Dim cellFormats1 As CellFormats = New CellFormats() With {.Count = 1UI}
        Dim cellFormat2 As CellFormat = New CellFormat() With {.NumberFormatId = 0UI, .FontId = 0UI, .FillId = 0UI, .BorderId = 0UI, .FormatId = 0UI}
        cellFormats1.Append(cellFormat2)

        Dim cellStyles1 As CellStyles = New CellStyles() With {.Count = 1UI}
        Dim cellStyle1 As CellStyle = New CellStyle() With {.Name = "Normal", .FormatId = 0UI, .BuiltinId = 0UI}
        cellStyles1.Append(cellStyle1)

        Dim differentialFormats1 As DifferentialFormats = New DifferentialFormats() With {.Count = 0UI}

        stylesheet1.Append(fonts1)
        stylesheet1.Append(fills1)
        stylesheet1.Append(borders1)
        stylesheet1.Append(cellStyleFormats1)
        stylesheet1.Append(cellFormats1)
        stylesheet1.Append(cellStyles1)
        stylesheet1.Append(differentialFormats1)

        workbookStylesPart1.Stylesheet = stylesheet1

    End Sub

    ''' <summary>
    ''' Builds the stylesheet used by CreateSpreadsheetWorkbook. A cell's StyleIndex is its position
    ''' in CellFormats: 0 plain, 1 bold FF0000 font, 2 italic, 3 16-point Times New Roman, 4 solid
    ''' fill FFFFFF00, 5 centered both ways, 6 thin border on four sides. Fonts, fills and borders
    ''' are also referenced by position, and fills 0 and 1 are the none and gray125 patterns, so the
    ''' solid fill is index 2. Inserting an entry before an existing one shifts every later index,
    ''' including the style 1 used for highlighting.
    ''' </summary>
    Private Function GenerateStyleSheet() As Stylesheet
        Return New Stylesheet(
            New Fonts(
                New Spreadsheet.Font(
                    New FontSize() With {.Val = 11.0R},
                    New Spreadsheet.Color() With {.Rgb = New HexBinaryValue() With {.Value = "000000"}},
                    New FontName() With {.Val = "Calibri"}),
                New Spreadsheet.Font(
                    New Bold(),
                    New FontSize() With {.Val = 11.0R},
                    New Spreadsheet.Color() With {.Rgb = New HexBinaryValue() With {.Value = "FF0000"}},
                    New FontName() With {.Val = "Calibri"}),
                New Spreadsheet.Font(
                    New Italic(),
                    New FontSize() With {.Val = 11.0R},
                    New Spreadsheet.Color() With {.Rgb = New HexBinaryValue() With {.Value = "000000"}},
                    New FontName() With {.Val = "Calibri"}),
                New Spreadsheet.Font(
                    New FontSize() With {.Val = 16.0R},
                    New Spreadsheet.Color() With {.Rgb = New HexBinaryValue() With {.Value = "000000"}},
                    New FontName() With {.Val = "Times New Roman"})),
            New Fills(
                New Fill(
                    New PatternFill() With {.PatternType = PatternValues.None}),
                New Fill(
                    New PatternFill() With {.PatternType = PatternValues.Gray125}),
                New Fill(
                    New PatternFill(
                        New ForegroundColor() With {.Rgb = New HexBinaryValue() With {.Value = "FFFFFF00"}}) With {.PatternType = PatternValues.Solid})),
            New Borders(
                New Border(
                    New LeftBorder(),
                    New RightBorder(),
                    New TopBorder(),
                    New BottomBorder(),
                    New DiagonalBorder()),
                New Border(
                    New LeftBorder(
                        New Spreadsheet.Color() With {.Auto = True}) With {.Style = BorderStyleValues.Thin},
                    New RightBorder(
                        New Spreadsheet.Color() With {.Auto = True}) With {.Style = BorderStyleValues.Thin},
                    New TopBorder(
                        New Spreadsheet.Color() With {.Auto = True}) With {.Style = BorderStyleValues.Thin},
                    New BottomBorder(
                        New Spreadsheet.Color() With {.Auto = True}) With {.Style = BorderStyleValues.Thin},
                    New DiagonalBorder())),
            New CellFormats(
                New CellFormat() With {.FontId = 0UI, .FillId = 0UI, .BorderId = 0UI},
                New CellFormat() With {.FontId = 1UI, .FillId = 0UI, .BorderId = 0UI, .ApplyFont = True},
                New CellFormat() With {.FontId = 2UI, .FillId = 0UI, .BorderId = 0UI, .ApplyFont = True},
                New CellFormat() With {.FontId = 3UI, .FillId = 0UI, .BorderId = 0UI, .ApplyFont = True},
                New CellFormat() With {.FontId = 0UI, .FillId = 2UI, .BorderId = 0UI, .ApplyFill = True},
                New CellFormat(
                    New Alignment() With {.Horizontal = HorizontalAlignmentValues.Center, .Vertical = VerticalAlignmentValues.Center}) With {.FontId = 0UI, .FillId = 0UI, .BorderId = 0UI, .ApplyAlignment = True},
                New CellFormat() With {.FontId = 0UI, .FillId = 0UI, .BorderId = 1UI, .ApplyBorder = True}))
    End Function

End Class
