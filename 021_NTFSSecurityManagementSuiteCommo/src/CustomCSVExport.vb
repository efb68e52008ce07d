' Writes report data to a CSV file in stages. StartReportProcessing creates or overwrites the file
' with a title line and key/value header rows. The Append methods then add a column-name row and
' data rows from an ADO recordset, a DataGridView or a DataTable, and EndReportProcessing appends
' a notice when no data row was written. Each stage opens its own StreamWriter on InputFileName
' and closes it again, so the calls must come in that order, and only the start call truncates the
' file. Instance flags carry state between the calls, and errors are logged through WriteToLog
' instead of being rethrown.
#Region " Import "
Imports ADOR
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
#End Region

''' <summary>
''' One instance covers one output file: nothing in the class sets its flags or counter back, so a
''' new report needs a new instance.
''' </summary>
Public Class CustomCSVExport

#Region "Declarations"
    ''' <summary>
    ''' Passed to WriteToLog as the source, together with the name of the failing method.
    ''' </summary>
    Dim callerPath As String = "ExportToCSV"

    Private _ReportName As String
    Private _InputFileName As String
    ''' <summary>
    ''' Filled by AddReportHeader and written by StartReportProcessing as one "name","value" line
    ''' per entry, in the dictionary's enumeration order.
    ''' </summary>
    Private _ReportHeaders As New Dictionary(Of String, String)
    ''' <summary>
    ''' On by default, so the Append methods stop after 10 data rows in total unless the caller sets
    ''' IsEval to False before appending.
    ''' </summary>
    Private _IsEval As Boolean = True
    ''' <summary>
    ''' Set as soon as any Append method starts a data row; EndReportProcessing writes its notice
    ''' only while this is still False.
    ''' </summary>
    Private _DataAvailable As Boolean
    ''' <summary>
    ''' Shared by all three Append methods, so the column-name row is written once, by whichever
    ''' append runs first and from that source's columns.
    ''' </summary>
    Private _IsReportInitialized As Boolean
    Private _IsRecordSetAdded As Boolean
    ''' <summary>
    ''' Replaced by a new writer in every method; none keeps the file open between calls.
    ''' </summary>
    Private _CSVWriter As StreamWriter
    ''' <summary>
    ''' Counts rows across all Append calls, not per call; EvalLimiter latches to True once it
    ''' reaches 10.
    ''' </summary>
    Private _EvalCounter As Long = 0
    Private _EvalLimiter As Boolean = False

#End Region

#Region "Methods"

#Region "Public Properties"

    Public Property ReportName() As String
        Get
            Return _ReportName
        End Get
        Set(ByVal value As String)
            _ReportName = value
        End Set
    End Property

    Public Property InputFileName() As String
        Get
            Return _InputFileName
        End Get
        Set(ByVal value As String)
            _InputFileName = value
        End Set
    End Property

    Public Property ReportHeaders() As Dictionary(Of String, String)
        Get
            Return _ReportHeaders
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _ReportHeaders = value
        End Set
    End Property

    Public Property IsEval() As Boolean
        Get
            Return _IsEval
        End Get
        Set(ByVal value As Boolean)
            _IsEval = value
        End Set
    End Property

#Region "Private Properties"

    Private Property DataAvailable() As Boolean
        Get
            Return _DataAvailable
        End Get
        Set(ByVal value As Boolean)
            _DataAvailable = value
        End Set
    End Property

    Private Property IsReportInitialized() As Boolean
        Get
            Return _IsReportInitialized
        End Get
        Set(ByVal value As Boolean)
            _IsReportInitialized = value
        End Set
    End Property

    Private Property IsRecordSetAdded() As Boolean
        Get
            Return _IsRecordSetAdded
        End Get
        Set(ByVal value As Boolean)
            _IsRecordSetAdded = value
        End Set
    End Property

    Private Property CSVWriter() As StreamWriter
        Get
            Return _CSVWriter
        End Get
        Set(ByVal value As StreamWriter)
            _CSVWriter = value
        End Set
    End Property

    Private Property EvalCounter() As Long
        Get
            Return _EvalCounter
        End Get
        Set(ByVal value As Long)
            _EvalCounter = value
        End Set
    End Property

    Private Property EvalLimiter() As Boolean
        Get
            Return _EvalLimiter
        End Get
        Set(ByVal value As Boolean)
            _EvalLimiter = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Name and value are stored as given and quoted when StartReportProcessing writes them. A
    ''' duplicate name makes Dictionary.Add throw; the error is logged and the first value is kept.
    ''' </summary>
    Public Function AddReportHeader(ByVal HeaderName As String, ByVal HeaderValue As String) As Boolean
        Try
            Me.ReportHeaders.Add(HeaderName, HeaderValue)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, callerPath, "AddReportHeader")
        End Try
    End Function

    ''' <summary>
    ''' Produces a single-quoted literal with embedded single quotes doubled, for example O'Neil
    ''' becomes 'O''Neil'.
    ''' </summary>
    Public Function Quotes(ByVal data) As String
        Quotes = "'" & Replace(data.ToString(), "'", "''") & "'"
    End Function

    ''' <summary>
    ''' Wraps the value's ToString text in double quotes and changes nothing else, for example 42
    ''' becomes "42"; data must not be Nothing, since ToString is called on it.
    ''' </summary>
    Public Function DblQuotes(ByVal data) As String
        DblQuotes = """" & data.ToString & """"
    End Function

    ''' <summary>
    ''' Writes the recordset from its current position to EOF, one CSV line per record, leaving the
    ''' recordset at the last position read. When IsHighlightNeeded is set, a record that matches
    ''' any of the three lists gets a marker on its first value and a trailing comment column.
    ''' </summary>
    Public Function AppendRecordSet(ByRef objRecordset As ADOR.Recordset, ByVal IsHighlightNeeded As Boolean, ByVal ItemstoHiglight As List(Of String), ByVal PermissionstoHighlight As List(Of String), ByVal AccountstoHighlight As List(Of String)) As Boolean

        Dim strData As New StringBuilder
        Dim strHeader As StringBuilder
        Dim index As Long
        Dim IsHighlightedRecord As Boolean = False
        Dim IsHighlightedPermissionAdded As Boolean = False
        Dim IsItemExists As Boolean = False
        Dim IsSelectedPermissionsExists As Boolean = False
        Dim IsselectedAccountsExists As Boolean = False
        Dim fld As ADOR.Field
        Dim strHighlight As String = String.Empty

        Dim existingcolorKey As String
        Dim existingRowKey As String
        Try
            ' Opened in append mode so rows land after the title and header lines that
            ' StartReportProcessing wrote.
            CSVWriter = New System.IO.StreamWriter(Me.InputFileName, True)
            With CSVWriter

                If Not Me.IsReportInitialized Then
                    Me.IsReportInitialized = True

                    'Write the heading row

                    strHeader = New StringBuilder()
                    For Each fld In objRecordset.Fields
                        ' This column is renamed in the heading and written without the
                        ' surrounding quotes that every other name gets.
                        If String.Equals(fld.Name, "Account Type", StringComparison.InvariantCultureIgnoreCase) Then
                            strHeader.Append("Account Type (Status)").Append(",")
                            Continue For
                        End If
                        strHeader.Append(Me.DblQuotes(fld.Name)).Append(",")
                    Next
                    ' The extra heading only appears when highlighting is requested, matching the
                    ' comment value that highlighted rows add at the end.
                    If IsHighlightNeeded Then
                        strHeader.Append(Me.DblQuotes("Highlight Comments")).Append(",")
                    End If
                    ' Each name is followed by a comma, so the last one is dropped; with no fields
                    ' and no highlight column the heading line is empty.
                    If strHeader.ToString.EndsWith(",") Then
                        strHeader.Remove(strHeader.Length - 1, 1)
                    End If
                    .WriteLine(strHeader.ToString())
                End If
                ' Also checks EvalLimiter, so once an earlier call reached the evaluation limit no
                ' further record is written.
                While Not objRecordset.EOF AndAlso Not EvalLimiter
                    If Not DataAvailable Then
                        DataAvailable = True
                    End If
                    ' First pass only decides whether the record is highlighted. Or (not OrElse)
                    ' runs all three list checks for each field, and the pass stops at the first
                    ' field that matches.
                    For Each fld In objRecordset.Fields
                        IsHighlightedRecord = False
                        IsHighlightedPermissionAdded = False
                        If IsHighlightNeeded AndAlso CBool(IsListContaningItem(objRecordset.Fields(fld.Name).Value.ToString(), ItemstoHiglight, fld.Name, IsItemExists) Or IsListContaningPermissioons(objRecordset.Fields(fld.Name).Value.ToString(), PermissionstoHighlight, fld.Name, IsSelectedPermissionsExists) Or IsListContaningselectedAccounts(objRecordset.Fields(fld.Name).Value.ToString(), AccountstoHighlight, fld.Name, IsselectedAccountsExists)) Then
                            IsHighlightedRecord = True
                            Exit For
                        End If
                    Next
                    ' Second pass writes every field value, quoted and comma-separated, in field
                    ' order.
                    For Each fld In objRecordset.Fields
                        If objRecordset.Fields.Count >= 1 Then
                            ' CRLF pairs inside a value are replaced by spaces so that one record
                            ' stays on one CSV line.
                            If objRecordset.Fields(fld.Name).Value.ToString().Contains(vbNewLine) Then
                                existingRowKey = String.Empty
                                existingRowKey = objRecordset.Fields(fld.Name).Value.ToString().Replace(vbNewLine, " ")
                                ' The marker goes only on the first field written, because the
                                ' flag is set right after it. For a multi-line first value,
                                ' IsItemExists replaces the whole text with the error marker;
                                ' otherwise the text is prefixed.
                                If IsHighlightedRecord AndAlso Not IsHighlightedPermissionAdded Then
                                    If Not IsItemExists Then
                                        existingRowKey = "***Highlighted " & existingRowKey
                                    Else
                                        existingRowKey = "***ERROR "
                                    End If

                                    IsHighlightedPermissionAdded = True
                                End If
                                strData.Append(DblQuotes(existingRowKey)).Append(",")
                            Else
                                existingcolorKey = String.Empty
                                existingcolorKey = objRecordset.Fields(fld.Name).Value.ToString()
                                ' Same single-marker rule as above for values without line breaks,
                                ' using the selected prefix.
                                If IsHighlightedRecord AndAlso Not IsHighlightedPermissionAdded Then
                                    'Apply Highlight only for column having item needs to be highlighted
                                    existingcolorKey = "***SELECTED " & existingcolorKey
                                    IsHighlightedPermissionAdded = True
                                End If
                                strData.Append(DblQuotes(existingcolorKey)).Append(",")
                            End If
                        End If
                    Next
                    ' Only highlighted records get the comment value, and only when
                    ' GetHighlightcomments returns text; other rows end one field short of a
                    ' heading that includes the highlight column.
                    If IsHighlightedRecord Then
                        strHighlight = GetHighlightcomments(IsItemExists, IsSelectedPermissionsExists, IsselectedAccountsExists)
                        If Not String.IsNullOrEmpty(strHighlight) Then
                            strData.Append(Me.DblQuotes(strHighlight)).Append(",")
                        End If
                    End If
                    If (strData.ToString.EndsWith(",")) Then
                        strData.Remove(strData.Length - 1, 1)
                    End If
                    .WriteLine(strData.ToString())
                    ' Example: with IsEval on, a first call writing 7 rows leaves the counter at
                    ' 7; a second call writes 3 more, reaches 10, sets the limiter and leaves the
                    ' loop before MoveNext.
                    If Me.IsEval Then
                        Me.EvalCounter = Me.EvalCounter + 1
                        If Me.EvalCounter >= 10 Then
                            Me.EvalLimiter = True
                            Exit While
                        End If
                    End If
                    index += 1
                    ' Advances to the next record, and the builder is emptied so each line holds
                    ' exactly one record.
                    objRecordset.MoveNext()
                    strData.Length = 0
                End While
            End With
            CSVWriter.Flush()
            CSVWriter.Close()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, callerPath, "AppendRecordSet")
        End Try
    End Function


    ''' <summary>
    ''' Opens the file in append mode and adds the notice line only when no Append call started a
    ''' data row, for example when every source was empty. A column-name row written by an earlier
    ''' append then stays above the notice.
    ''' </summary>
    Public Function EndReportProcessing() As Boolean

        Try
            CSVWriter = New System.IO.StreamWriter(Me.InputFileName, True)
            With CSVWriter
                If Not Me.DataAvailable Then
                    .WriteLine("No data is available")
                End If
            End With
            CSVWriter.Flush()
            CSVWriter.Close()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, callerPath, "EndReportProcessing")
        End Try
    End Function

    ''' <summary>
    ''' Must be the first call, because it opens the file with append set to False and so discards
    ''' any earlier content. Writes the module name and version with the current time in the current
    ''' culture's format, then a blank line, the header pairs and another blank line.
    ''' </summary>
    Public Function StartReportProcessing() As Boolean

        Dim key As String
        Dim value As String
        Try
            CSVWriter = New System.IO.StreamWriter(Me.InputFileName, False)
            With CSVWriter
                .WriteLine(DblQuotes(gstrCurrentModuleName + " v" + gstrCurrentModuleVersion) & "," & DblQuotes(DateTime.Now))
                .WriteLine()
                ' Each key is looked up again with TryGetValue; value starts empty so a failed
                ' lookup would write an empty quoted value.
                For Each key In Me.ReportHeaders.Keys
                    value = String.Empty
                    Me.ReportHeaders.TryGetValue(key, value)
                    .WriteLine(DblQuotes(key) & "," & DblQuotes(value))
                Next
                .WriteLine()
            End With
            CSVWriter.Close()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, callerPath, "StartReportProcessing")
        End Try
    End Function

    ''' <summary>
    ''' Grid variant of the row writer: headings come from HeaderText, and each row's cells are
    ''' written in column-index order. Convert.ToString turns Nothing and DBNull cell values into
    ''' empty strings, so those cells are written as "".
    ''' </summary>
    Public Function AppendDataFromGridView(ByRef grd As DataGridView) As Boolean

        Dim strData As New StringBuilder()
        Dim strHeader As StringBuilder
        Dim index As Long
        Try
            CSVWriter = New System.IO.StreamWriter(Me.InputFileName, True)
            With CSVWriter
                If Not Me.IsReportInitialized Then
                    Me.IsReportInitialized = True

                    'Write the heading row
                    strHeader = New StringBuilder()
                    For Each col As DataGridViewColumn In grd.Columns
                        strHeader.Append(Me.DblQuotes(col.HeaderText)).Append(",")
                    Next
                    If strHeader.ToString.EndsWith(",") Then
                        strHeader.Remove(strHeader.Length - 1, 1)
                    End If
                    .WriteLine(strHeader.ToString())
                End If

                For Each row As DataGridViewRow In grd.Rows
                    ' Checked before each row, so a limit reached in an earlier call stops this
                    ' call before writing anything.
                    If EvalLimiter Then
                        Exit For
                    End If
                    If Not DataAvailable Then
                        DataAvailable = True
                    End If

                    Dim x As Integer
                    Dim strCellData As String
                    For x = 0 To grd.Columns.Count - 1
                        If grd.Columns.Count >= 1 Then
                            ' Same CRLF-to-space replacement as for recordsets, keeping each grid
                            ' row on a single line.
                            If Convert.ToString(row.Cells(x).Value).Contains(vbNewLine) Then
                                strCellData = String.Empty
                                strCellData = Convert.ToString(row.Cells(x).Value).Replace(vbNewLine, " ")
                                strData.Append(DblQuotes(strCellData)).Append(",")
                            Else
                                strData.Append(DblQuotes(Convert.ToString(row.Cells(x).Value))).Append(",")
                            End If
                        End If

                    Next
                    If strData.ToString.EndsWith(",") Then
                        strData.Remove(strData.Length - 1, 1)
                    End If
                    .WriteLine(strData.ToString())
                    ' Shares the counter with the other Append methods, so the 10-row limit spans
                    ' every source appended to this file.
                    If Me.IsEval Then
                        Me.EvalCounter = Me.EvalCounter + 1
                        If Me.EvalCounter >= 10 Then
                            Me.EvalLimiter = True
                            Exit For
                        End If
                    End If


                    index += 1
                    strData.Length = 0

                Next
            End With
            CSVWriter.Flush()
            CSVWriter.Close()


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, callerPath, "AppendDataFromGridView")
        Finally
            ' Runs on both the normal and the error path, so the writer is closed even when
            ' writing a row throws.
            If CSVWriter IsNot Nothing Then CSVWriter.Close()
        End Try
    End Function

    ''' <summary>
    ''' DataTable variant: headings are the ColumnName values and each row is written by column
    ''' index; DBNull.ToString gives an empty string, so null fields become "".
    ''' </summary>
    Public Function AppendDataFromDatatable(ByRef grd As DataTable) As Boolean

        Dim strData As New StringBuilder()
        Dim strHeader As StringBuilder
        Dim index As Long
        Try
            CSVWriter = New System.IO.StreamWriter(Me.InputFileName, True)
            With CSVWriter
                If Not Me.IsReportInitialized Then
                    Me.IsReportInitialized = True

                    'Write the heading row
                    strHeader = New StringBuilder()
                    For Each col As DataColumn In grd.Columns
                        strHeader.Append(Me.DblQuotes(col.ColumnName)).Append(",")
                    Next
                    If strHeader.ToString.EndsWith(",") Then
                        strHeader.Remove(strHeader.Length - 1, 1)
                    End If
                    .WriteLine(strHeader.ToString())
                End If

                For Each row As DataRow In grd.Rows
                    ' Stops at once when the evaluation limit was already reached by an earlier
                    ' Append call.
                    If EvalLimiter Then
                        Exit For
                    End If
                    If Not DataAvailable Then
                        DataAvailable = True
                    End If

                    Dim x As Integer
                    Dim strCellData As String
                    For x = 0 To grd.Columns.Count - 1
                        If grd.Columns.Count >= 1 Then
                            ' Values containing CRLF get those pairs replaced by spaces before
                            ' quoting, as in the other Append methods.
                            If row(x).ToString().Contains(vbNewLine) Then
                                strCellData = String.Empty
                                strCellData = row(x).ToString().Replace(vbNewLine, " ")
                                strData.Append(DblQuotes(strCellData)).Append(",")
                            Else
                                strData.Append(DblQuotes(row(x).ToString())).Append(",")
                            End If
                        End If

                    Next
                    If strData.ToString.EndsWith(",") Then
                        strData.Remove(strData.Length - 1, 1)
                    End If
                    .WriteLine(strData.ToString())
                    ' Counts this row toward the shared evaluation total and leaves the loop when
                    ' the total reaches 10.
                    If Me.IsEval Then
                        Me.EvalCounter = Me.EvalCounter + 1
                        If Me.EvalCounter >= 10 Then
                            Me.EvalLimiter = True
                            Exit For
                        End If
                    End If


                    index += 1
                    strData.Length = 0

                Next
            End With
            CSVWriter.Flush()
            CSVWriter.Close()


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, callerPath, "AppendDataFromGridView")
        End Try
    End Function

#End Region

#End Region

End Class
