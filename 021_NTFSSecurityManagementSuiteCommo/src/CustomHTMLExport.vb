' Builds an HTML report file in three phases that share state. StartReportProcessing empties the
' file and writes the page head, styles, a title bar and a key/value header table, then opens the
' data table and leaves its first row open. The first call to any append method (recordset,
' DataGridView or DataTable) writes the column header cells and closes that row; every append call
' then writes one row per record with escaped cell text. EndReportProcessing closes the table and
' the page. Each phase opens the file in its own StreamWriter, so calls must come in that order,
' and flags for header, data seen and the evaluation row cap carry across calls.
Imports System.Text
Imports System.IO
Imports System.Windows.Forms
''' <summary>
''' Holds the state of one report; reusing an instance for a second file keeps the header, data and
''' evaluation flags from the first.
''' </summary>
Public Class CustomHTMLExport
    Public Property ReportName As String
    Public Property InputFileName As String
    ''' <summary>
    ''' Header entries are written in the dictionary's enumeration order by StartReportProcessing,
    ''' so they must be added before it runs; a duplicate name makes Add throw, and the error is
    ''' only logged.
    ''' </summary>
    Public Property ReportHeaders As New Dictionary(Of String, String)
    ''' <summary>
    ''' When True, the append methods together write at most 10 data rows for the whole report, not
    ''' 10 per call.
    ''' </summary>
    Public Property IsEval As Boolean = True

    ''' <summary>
    ''' Set once any append call writes a row; EndReportProcessing uses it to decide whether to
    ''' print the "No data is available" note.
    ''' </summary>
    Private Property DataAvailable As Boolean
    ''' <summary>
    ''' Makes sure the &lt;Th&gt; header cells and the closing of the open header row are written
    ''' only by the first append call, whichever of the three it is.
    ''' </summary>
    Private Property IsReportInitialized As Boolean
    Private Property IsRecordSetAdded As Boolean
    ''' <summary>
    ''' Counts rows written across all append calls while IsEval is True.
    ''' </summary>
    Private Property EvalCounter As Long = 0
    ''' <summary>
    ''' Once True, every later append call writes no rows, though a first call would still write the
    ''' column headers.
    ''' </summary>
    Private Property EvalLimiter As Boolean = False
    ''' <summary>
    ''' Reassigned to a new writer by each public method, which also closes it before returning.
    ''' </summary>
    Private Property HTMLWriter As StreamWriter

    ''' <summary>
    ''' Only collects the pair; nothing reaches the file until StartReportProcessing runs.
    ''' </summary>
    Public Function AddReportHeader(ByVal HeaderName As String, ByVal HeaderValue As String) As Boolean
        Try
            Me.ReportHeaders.Add(HeaderName, HeaderValue)
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, callerPath, "AddReportHeader")
        End Try
    End Function
    ''' <summary>
    ''' Writes the recordset's rows from its current position onward, coloring a row red and adding
    ''' a reason cell when any field matches one of the three highlight lists.
    ''' </summary>
    Public Function AppendRecordSet(ByRef objRecordset As ADOR.Recordset, ByVal IsHighlightNeeded As Boolean, ByVal ItemstoHiglight As List(Of String), ByVal PermissionstoHighlight As List(Of String), ByVal AccounttoHighlight As List(Of String)) As Boolean
        Dim sb As New StringBuilder
        Dim RowCounter As Long
        Dim RowContaining As Boolean = False
        Dim colDetailHighlightReason As String
        Dim isItemToHighlight As Boolean = False
        Dim isPermissiontoHighlight As Boolean = False
        Dim isAccountToHighlight As Boolean = False
        colDetailHighlightReason = Nothing
        Try
            ' The True argument appends, so this output goes after what StartReportProcessing
            ' wrote and nothing earlier is lost.
            Me.HTMLWriter = New StreamWriter(Me.InputFileName, True)
            With Me.HTMLWriter
                ' Only the first append call writes header cells; later calls assume they have the
                ' same columns.
                If IsReportInitialized = False Then
                    Me.IsReportInitialized = True
                    For Each Field As ADOR.Field In objRecordset.Fields
                        If objRecordset.Fields.Count >= 1 Then
                            ' The "Account Type" column gets a different header label; the match
                            ' ignores case.
                            If String.Equals(Field.Name, "Account Type", StringComparison.InvariantCultureIgnoreCase) Then
                                HTMLWriter.WriteLine("     <Th> Account Type (Status) </Th>")
                            Else
                                HTMLWriter.WriteLine("     <Th>" & Field.Name & "</Th>")
                            End If

                        End If
                    Next
                    ' The extra header column is added only when highlighting is requested for
                    ' this first call.
                    If IsHighlightNeeded Then
                        HTMLWriter.WriteLine("  <Th>Highlight Comments </Th>")
                    End If

                    ' Closes the <Tr> that StartReportProcessing left open.
                    HTMLWriter.WriteLine("    </Tr>")
                End If
                ' Stops at the end of the recordset or when the evaluation cap is reached,
                ' whichever comes first.
                While objRecordset.EOF = False AndAlso EvalLimiter = False
                    If Me.DataAvailable = False Then
                        Me.DataAvailable = True
                    End If
                    .WriteLine("    <Tr Class='Tr'>")
                    For Each item As ADOR.Field In objRecordset.Fields
                        RowContaining = False
                        ' Tests each field in turn and stops at the first one that matches.
                        ' Because Or does not short-circuit, all three checks run for that field,
                        ' so each one can set its own flag before GetHighlightcomments reads them.
                        If IsHighlightNeeded AndAlso (mGlob.IsListContaningItem(objRecordset.Fields(item.Name).Value.ToString, ItemstoHiglight, item.Name, isItemToHighlight) Or
                            mGlob.IsListContaningPermissioons(objRecordset.Fields(item.Name).Value.ToString, PermissionstoHighlight, item.Name, isPermissiontoHighlight) Or
                            mGlob.IsListContaningselectedAccounts(objRecordset.Fields(item.Name).Value.ToString, AccounttoHighlight, item.Name, isAccountToHighlight)) Then
                            RowContaining = True
                            Exit For
                        End If
                    Next

                    For Each Field As ADOR.Field In objRecordset.Fields
                        If objRecordset.Fields.Count >= 1 Then
                            If IsDBNull(objRecordset.Fields(Field.Name).Value.ToString) Then
                                ' The cell text has < and > escaped and CRLF turned into line
                                ' breaks. For example, "a<b" becomes "a&lt;b".
                                sb.Append(Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                ' An empty cell gets &nbsp; so the cell still renders with its
                                ' border.
                                If sb.ToString = "" Then sb.Append("&nbsp;")
                                .WriteLine("     <Td >" & sb.ToString & "</Td>")
                            Else
                                sb.Append(Replace(Replace(Replace(objRecordset.Fields(Field.Name).Value.ToString, "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                If sb.ToString = "" Then sb.Append("&nbsp;")
                                ' Every cell of a matched row is red, not only the field that
                                ' matched.
                                If RowContaining Then
                                    .WriteLine("     <Td> <font color=red>" & sb.ToString & "</font></Td>")
                                Else
                                    .WriteLine("     <Td>" & sb.ToString & "</Td>")
                                End If
                            End If


                        End If
                        ' Empties the builder so the next cell starts from an empty string.
                        sb.Length = 0
                    Next
                    If RowContaining Then
                        ' The reason cell is written only for matched rows with a non-empty
                        ' reason, so those rows have one more <Td> than the others.
                        colDetailHighlightReason = GetHighlightcomments(isItemToHighlight, isPermissiontoHighlight, isAccountToHighlight)
                        If Not String.IsNullOrEmpty(colDetailHighlightReason) Then
                            .WriteLine("     <Td> <font color=red>" & colDetailHighlightReason.ToString & "</font></Td>")
                        End If
                    End If

                    .WriteLine("    </Tr>")
                    RowCounter += 1

                    ' The cap stops the loop before MoveNext, so the recordset stays on the last
                    ' row that was written.
                    If Me.IsEval Then
                        Me.EvalCounter = Me.EvalCounter + 1
                        If Me.EvalCounter >= 10 Then
                            Me.EvalLimiter = True
                            Exit While
                        End If
                    End If
                    ' Moves to the next record; without it the loop would write the same row until
                    ' the cap or forever.
                    objRecordset.MoveNext()
                    sb.Length = 0
                End While
            End With
            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, callerPath, "AppendRecordSet")
        End Try
    End Function
    ''' <summary>
    ''' Closes the data table and the page; call it last, after all append calls.
    ''' </summary>
    Public Function EndReportProcessing() As Boolean
        Try
            Me.HTMLWriter = New StreamWriter(Me.InputFileName, True)
            With Me.HTMLWriter

                ' When no append call wrote a row, the table is closed early and a red note is
                ' printed; the closing tags below are still written after it.
                If Me.DataAvailable = False Then
                    .WriteLine("   </Table>")
                    .WriteLine("   <Br/>")
                    .WriteLine("   <Font Color='Red'>No data is available</Font><Br><Br>")
                End If

                .WriteLine("   </Table>")
                .WriteLine("   <Br/>")
                .WriteLine("   <Br/><Font style='width:100%;background-color:#ffeee0;text-align:center'>End of report</Font>")
                .WriteLine(" </Body>")
                .WriteLine("</Html>")

            End With
            HTMLWriter.Flush()
            HTMLWriter.Close()
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, callerPath, "EndReportProcessing")

        End Try
    End Function
    ''' <summary>
    ''' Must run first: it opens the file without append, so an existing file of that name is
    ''' overwritten.
    ''' </summary>
    Public Function StartReportProcessing() As Boolean
        Try
            Me.HTMLWriter = New StreamWriter(Me.InputFileName, False)
            With Me.HTMLWriter
                .WriteLine("<Html>")
                .WriteLine(" <Head>")
                .WriteLine("  <Title>" & Me.ReportName & "</Title>")
                .WriteLine(" </Head>")
                .WriteLine("  <Style>")
                .WriteLine("  <!--")
                .WriteLine("  HR     {Height:1Px;Width:100%;}")
                .WriteLine("  Table  {Width:100%;Border-Collapse:Collapse;Border:1px Outset}")
                .WriteLine("  TH     {background-color:#d4d0c8;Border:1Px Outset}")
                .WriteLine("  TR     {Text-Align:Left;Vertical-Align:Top;Font-Size:14;Font-Weight:regular}")
                .WriteLine("  TD     {Border-Right:1Px Solid;;Vertical-Align:Top;Font-Size:16;}")
                .WriteLine("  .TableNone {Width:100%;Border:0Px}")
                .WriteLine("  .TableInfo {Width:0%;Border:0Px}")
                .WriteLine("  .TdNone {Border:0Px}")
                .WriteLine("  .Tr0    {BackGround-Color:#FFFFFF}")
                .WriteLine("  .Tr1    {BackGround-Color:#EEEEEE}")
                .WriteLine("  -->")
                .WriteLine("  </Style>")
                .WriteLine(" <Body>")
                .WriteLine("  <Table Class='TableNone'Border='1'>")
                .WriteLine("    <Tr>")
                ' The title bar shows the module name and version from shared globals, and the
                ' current date and time in the current culture's format.
                .WriteLine("    <Td Class='TdNone'><Font Size='4'><B>" & gstrCurrentModuleName & " v" & gstrCurrentModuleVersion & "</B></Font></Td>")
                .WriteLine("    <Td Class='TdNone' Align='Right'>" & Date.Now & "</Td>")
                .WriteLine("    </Tr>")
                .WriteLine("    <Tr><Td Class='TdNone' Colspan='3'><Hr/></Td></Tr>")
                .WriteLine("    <Tr>")
                .WriteLine("    <Td Class='TdNone' ColSpan='3'>")
                .WriteLine("    <Table Border='1' Class='TableInfo'>")
                .WriteLine("    </Tr>")
                Dim counter As Integer
                counter = 0
                ' Writes one two-cell row per header: the bold key and the value.
                For Each strKey As String In Me.ReportHeaders.Keys
                    ' With more than three headers, a horizontal rule and a new inner table start
                    ' before the 4th and the 8th entries. For example, 9 headers give groups of 3,
                    ' 4 and 2; with 3 or fewer there is one group.
                    If Me.ReportHeaders.Keys.Count > 3 AndAlso (counter = 3 Or counter = 7) Then
                        .WriteLine("  <Table Class='TableNone'>")
                        .WriteLine("   <Tr><Td Class='TdNone' Colspan='2'><Hr/></Td></Tr>")
                        .WriteLine("  </Table>")
                        .WriteLine("    <Tr>")
                        .WriteLine("    <Td Class='TdNone' ColSpan='3'>")
                        .WriteLine("    <Table Border='1' Class='TableInfo'>")
                        .WriteLine("    </Tr>")
                    End If
                    Dim strHeaderValue As String
                    strHeaderValue = String.Empty
                    ' The key comes from the dictionary's own Keys, so the lookup finds it and
                    ' strHeaderValue gets the stored value.
                    Me.ReportHeaders.TryGetValue(strKey, strHeaderValue)
                    .WriteLine("    <Tr>")
                    .WriteLine("    <Td Class='TdNone' VAlign='Top'><B>" & strKey & ":&nbsp;</B></Td>")
                    ' Angle brackets in the value are escaped so they show as text instead of
                    ' being read as tags.
                    .WriteLine("    <Td Class='TdNone'>" & strHeaderValue.Replace("<", "&lt;").Replace(">", "&gt;") & "</Td>")
                    .WriteLine("    </Tr>")
                    counter = counter + 1
                Next
                .WriteLine("    </Table>")
                .WriteLine("    </Td>")
                .WriteLine("    </Table>")
                .WriteLine("   <Br>")
                ' Opens the data table and its header row; the first append call fills that row
                ' with <Th> cells.
                .WriteLine("   <Table>")
                .WriteLine("    <Tr>")
            End With
            HTMLWriter.Close()
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, callerPath, "StartReportProcessing")
        End Try
    End Function
    ''' <summary>
    ''' Writes the grid's rows as table rows, taking header text from the column headers and cell
    ''' text from each cell's value.
    ''' </summary>
    Public Function AppendDataFromGridView(ByRef objRecords As DataGridView) As Boolean
        Dim sb As New StringBuilder
        Dim RowCounter As Long
        Try
            HTMLWriter = New StreamWriter((InputFileName), True)
            With HTMLWriter

                If IsReportInitialized = False Then
                    IsReportInitialized = True
                    For Each Column As DataGridViewColumn In objRecords.Columns
                        If objRecords.Columns.Count >= 1 Then
                            HTMLWriter.WriteLine("     <Th>" & Column.HeaderText & "</Th>")
                        End If
                    Next

                    HTMLWriter.WriteLine("    </Tr>")
                End If
                ' Rows are still enumerated once the cap is set, but the check below writes
                ' nothing for them.
                For Each row As DataGridViewRow In objRecords.Rows
                    If EvalLimiter = False Then
                        If DataAvailable = False Then
                            DataAvailable = True
                        End If
                        .WriteLine("    <Tr Class='Tr'>")

                        ' Cells are read by column index, so the output follows the grid's column
                        ' collection order.
                        For i = 0 To objRecords.Columns.Count - 1
                            If objRecords.Columns.Count >= 1 Then
                                If IsDBNull(Convert.ToString(row.Cells(i).Value)) Then
                                    sb.Append(Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                    If sb.ToString = "" Then sb.Append("&nbsp;")
                                    .WriteLine("     <Td>" & sb.ToString & "</Td>")
                                Else
                                    sb.Append(Replace(Replace(Replace(Convert.ToString(row.Cells(i).Value), "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                    If sb.ToString = "" Then sb.Append("&nbsp;")
                                    .WriteLine("     <Td>" & sb.ToString & "</Td>")
                                End If

                            End If
                            sb.Length = 0
                        Next

                        .WriteLine("    </Tr>")
                        RowCounter += 1

                        ' At the 10th row in evaluation mode the loop exits, and later calls write
                        ' no rows.
                        If Me.IsEval Then
                            EvalCounter = EvalCounter + 1
                            If EvalCounter >= 10 Then
                                EvalLimiter = True

                                Exit For
                            End If
                        End If
                        sb.Length = 0
                    End If
                Next
            End With

            HTMLWriter.Flush()
            HTMLWriter.Close()

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, callerPath, "AppendDataFromGridView")
        Finally
            ' Closes the writer even when an exception skipped the Close above; closing a
            ' StreamWriter twice has no further effect.
            If HTMLWriter IsNot Nothing Then HTMLWriter.Close()
        End Try
    End Function
    ''' <summary>
    ''' Same layout as AppendDataFromGridView, but the headers come from column names and the values
    ''' from DataRow items.
    ''' </summary>
    Public Function AppendDataFromDataTable(ByRef objRecords As DataTable) As Boolean
        Dim sb As New StringBuilder
        Dim RowCounter As Long
        Try
            HTMLWriter = New StreamWriter(Me.InputFileName, True)
            With HTMLWriter

                If IsReportInitialized = False Then
                    IsReportInitialized = True
                    For Each Column As DataColumn In objRecords.Columns
                        If objRecords.Columns.Count >= 1 Then
                            HTMLWriter.WriteLine("     <Th>" & Column.ColumnName & "</Th>")
                        End If
                    Next

                    HTMLWriter.WriteLine("    </Tr>")
                End If
                For Each row As DataRow In objRecords.Rows
                    If EvalLimiter = False Then
                        If DataAvailable = False Then
                            DataAvailable = True
                        End If
                        .WriteLine("    <Tr Class='Tr'>")

                        For i = 0 To objRecords.Columns.Count - 1
                            If objRecords.Columns.Count >= 1 Then
                                If IsDBNull(row(i).ToString) Then
                                    sb.Append(Replace(Replace(Replace("", "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                    If sb.ToString = "" Then sb.Append("&nbsp;")
                                    .WriteLine("     <Td>" & sb.ToString & "</Td>")
                                Else
                                    ' A DBNull value turns into an empty string here, so it
                                    ' renders as &nbsp; on the next line.
                                    sb.Append(Replace(Replace(Replace(row(i).ToString, "<", "&lt;"), ">", "&gt;"), vbCrLf, "<Br/>"))
                                    If sb.ToString = "" Then sb.Append("&nbsp;")
                                    .WriteLine("     <Td>" & sb.ToString & "</Td>")
                                End If

                            End If
                            sb.Length = 0
                        Next

                        .WriteLine("    </Tr>")
                        RowCounter += 1

                        If Me.IsEval Then
                            EvalCounter = EvalCounter + 1
                            If EvalCounter >= 10 Then
                                EvalLimiter = True

                                Exit For
                            End If
                        End If
                        sb.Length = 0
                    End If
                Next
            End With

            HTMLWriter.Flush()
            HTMLWriter.Close()

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, callerPath, "AppendDataFromGridView")
        End Try
    End Function
    ''' <summary>
    ''' Passed to every WriteToLog call from this class as the caller-path argument.
    ''' </summary>
    Dim callerPath As String = "ExportToHTML"
End Class
