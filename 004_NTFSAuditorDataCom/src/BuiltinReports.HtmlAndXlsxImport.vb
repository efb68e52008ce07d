' Reads an exported permission report, either an HTML page or an XLSX workbook, and appends its
' access rules to the shared table mdtCompareTargetRules as seven string columns. Each importer
' first reads the report's title text to check that the product name and one of four permission
' report names are present. It then builds a temporary DataTable from the report grid and copies
' selected columns across, skipping inherited entries when ExcludeInheritance is True. A rejection
' or any exception shows a message box and sets mblnExportFileValid to False. GetCellValue and
' GetColumnIndex serve the XLSX path by resolving shared strings and turning cell references into
' column offsets.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports
    ''' <summary>
    ''' Import status flag; the code here only ever assigns it False, on each rejection branch and
    ''' in each catch.
    ''' </summary>
    Private mblnExportFileValid As Boolean
    ''' <summary>
    ''' Rules collected from imported reports; both importers append to it and never clear it, so
    ''' importing two files in turn accumulates the rows of both.
    ''' </summary>
    Private mdtCompareTargetRules As New DataTable


    ''' <summary>
    ''' Reads the whole file as text and parses it with regular expressions rather than an HTML
    ''' parser. The first table holds the title cells, where cell 0 carries the product name and
    ''' cell 4 the report name. The second table holds the permission grid.
    ''' </summary>
    Private Sub ConvertHTMLToDataTable(ByVal ReportPath As String)
        Try
            Dim strHtml As String
            ' Each pattern captures the text between an opening and the first matching closing
            ' tag; Singleline lets (.*?) span line breaks, and the lazy match stops at the nearest
            ' closing tag.
            Dim strHtmlTablePattern As String = "<table[^>]*>(.*?)</table>"
            Dim strHtmlTH_Pattern As String = "<th[^>]*>(.*?)</th>"
            Dim strHtmlTR_Pattern As String = "<tr[^>]*>(.*?)</tr>"
            Dim strHtmlTD_Pattern As String = "<td[^>]*>(.*?)</td>"
            Dim htmlFont As String = "<Font[^>]*>(.*?)</Font>"
            ' Stays False throughout, so the skip branch inside the row loop is never taken; the
            ' header row is dropped by the IsNull test instead.
            Dim BooleanRowsHeader As Boolean = False
            Dim record As Integer = 0
            Dim j As Integer = 0
            Dim row As DataRow
            Dim dtable As DataTable
            ' The ListView serves only as an indexed list of strings for the title cells; it is
            ' never shown.
            Dim widgets As New ListView

            ' Columns are created only once, by whichever importer runs first, and both importers
            ' use the same seven names; for file reports the second column receives the file name.
            If mdtCompareTargetRules.Columns.Count = 0 Then
                mdtCompareTargetRules.Columns.Add("Folder Path", GetType(String))
                mdtCompareTargetRules.Columns.Add("Sub-Folders", GetType(String))
                mdtCompareTargetRules.Columns.Add("User Name", GetType(String))
                mdtCompareTargetRules.Columns.Add("Access Type", GetType(String))
                mdtCompareTargetRules.Columns.Add("Inherited", GetType(String))
                mdtCompareTargetRules.Columns.Add("Permissions", GetType(String))
                mdtCompareTargetRules.Columns.Add("Apply To", GetType(String))
            End If

            ' FileShare.ReadWrite allows the file to be read while another program still has it
            ' open for writing.
            Using strStream As New IO.FileStream(ReportPath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                Using reader As New StreamReader(strStream) ' Reading the file in same Shared mode as MS-Excel
                    reader.DiscardBufferedData()
                    strHtml = ""
                    strHtml = reader.ReadToEnd()
                End Using
                strStream.Dispose()
            End Using

            ' If the page has no table, indexing MatchResult(0) throws, and the catch block
            ' reports invalid content.
            Dim MatchResult As MatchCollection = Regex.Matches(strHtml, strHtmlTablePattern, RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Multiline)

            Dim strHtmlTable As Match = MatchResult(0)  ' From First Table
            ' Matches td cells of the first table in document order, which fixes the positions
            ' read below.
            Dim matchResult_TH As MatchCollection = Regex.Matches(strHtmlTable.Value, strHtmlTD_Pattern, RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Multiline)
            For Each m As Match In matchResult_TH
                widgets.Items.Add(m.Groups(1).ToString)
            Next
            Dim FirstString As String = widgets.Items(0).Text
            ' A title table with fewer than five td cells makes this index throw, which ends in
            ' the catch block.
            Dim ReportName As String = widgets.Items(4).Text
            If FirstString.Contains("NTFS Security Auditor") Then
                If ReportName.Contains("List of permissions for folders") Or ReportName.Contains("List of permissions for files") Or ReportName.Contains("List of permissions for specific users and groups on folders") Or ReportName.Contains("List of permissions for specific users and groups on files") Then
                    Dim strHtmlTable1 As Match = MatchResult(1)
                    dtable = New DataTable
                    ' Column names are the th texts taken verbatim; two identical header texts
                    ' make Columns.Add throw, which ends in the catch block.
                    Dim matchResult_1_TH As MatchCollection = Regex.Matches(strHtmlTable1.Value, strHtmlTH_Pattern, RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Multiline)
                    For Each m As Match In matchResult_1_TH
                        dtable.Columns.Add(m.Groups(1).ToString, GetType(String))
                    Next
                    Dim matchResult_1_TR As MatchCollection = Regex.Matches(strHtmlTable1.Value, strHtmlTR_Pattern, RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Multiline)
                    For Each x As Match In matchResult_1_TR
                        If j = 0 And BooleanRowsHeader = True Then
                        Else
                            row = dtable.NewRow
                            record = 0
                            ' Cells are placed by position, so the nth td lands in the nth column;
                            ' more td cells than header columns throws.
                            Dim matchResult_1_TD As MatchCollection = Regex.Matches(x.Value, strHtmlTD_Pattern, RegexOptions.Singleline Or RegexOptions.IgnoreCase Or RegexOptions.Multiline)
                            For Each y As Match In matchResult_1_TD
                                row(record) = y.Groups(1).ToString
                                record += 1 ' increase record count
                            Next
                            ' A header row contains only th cells, so no value is assigned and
                            ' column 0 stays DBNull; this is how the header row is dropped. Any
                            ' row with a first td cell is kept.
                            If row.IsNull(0) Then
                            Else
                                dtable.Rows.Add(row)
                            End If
                        End If
                        j = j + 1
                    Next

                    ' Select with no filter returns every row as an array.
                    Dim rows() As DataRow = dtable.Select

                    If ReportName.Contains("List of permissions for folders") Or ReportName.Contains("List of permissions for specific users and groups on folders") Then
                        For y = 0 To rows.Length - 1
                            Dim FLDRPath As String = rows(y).Item("Folder Path")
                            FLDRPath = FLDRPath.Replace("<Br/>", "")
                            Dim SubFoldes As String = rows(y).Item("Sub-Folders")
                            SubFoldes = SubFoldes.Replace("<Br/>", "")
                            Dim UserName As String = rows(y).Item("User Name")
                            UserName = UserName.Replace("<Br/>", "")
                            Dim AccessType As String = rows(y).Item("Access Type")
                            AccessType = AccessType.Replace("<Br/>", "")
                            Dim Inherited As String = rows(y).Item("Inherited")
                            Inherited = Inherited.Replace("<Br/>", "")
                            ' The permission text comes from the grid column headed "Security".
                            ' Line breaks become spaces rather than being removed, so
                            ' "Read<Br/>Write" becomes "Read Write", and Trim drops the trailing
                            ' space left by a final break.
                            Dim Changedpermission As String = rows(y).Item("Security")
                            Changedpermission = Changedpermission.Replace("<Br/>", " ")
                            Dim permission As String = Changedpermission.ToString().Trim()
                            Dim ApplyTo As String = rows(y).Item("Apply To")
                            ApplyTo = ApplyTo.Replace("<Br/>", "")
                            ' With ExcludeInheritance True, a row is skipped only when its
                            ' Inherited text equals YES exactly; any other text, including
                            ' differently cased text, is kept.
                            If ExcludeInheritance = True Then
                                If Inherited = YES Then
                                Else
                                    mdtCompareTargetRules.Rows.Add(FLDRPath, SubFoldes, UserName, AccessType, Inherited, permission, ApplyTo)
                                End If
                            Else
                                mdtCompareTargetRules.Rows.Add(FLDRPath, SubFoldes, UserName, AccessType, Inherited, permission, ApplyTo)
                            End If
                        Next
                    Else
                        For y = 0 To rows.Length - 1
                            ' File reports use the "Folder/File Path" and "Folder/File Name"
                            ' headers; the name goes into the shared "Sub-Folders" column.
                            Dim FLDRPath As String = rows(y).Item("Folder/File Path")
                            FLDRPath = FLDRPath.Replace("<Br/>", "")
                            Dim FLDRName As String = rows(y).Item("Folder/File Name")
                            FLDRName = FLDRName.Replace("<Br/>", "")
                            Dim UserName As String = rows(y).Item("User Name")
                            UserName = UserName.Replace("<Br/>", "")
                            Dim AccessType As String = rows(y).Item("Access Type")
                            AccessType = AccessType.Replace("<Br/>", "")
                            Dim Inherited As String = rows(y).Item("Inherited")
                            Inherited = Inherited.Replace("<Br/>", "")
                            Dim Changedpermission As String = rows(y).Item("Security")
                            Changedpermission = Changedpermission.Replace("<Br/>", " ")
                            Dim permission As String = Changedpermission.ToString().Trim()
                            Dim ApplyTo As String = rows(y).Item("Apply To")
                            ApplyTo = ApplyTo.Replace("<Br/>", "")
                            If ExcludeInheritance = True Then
                                If Inherited = YES Then
                                Else
                                    mdtCompareTargetRules.Rows.Add(FLDRPath, FLDRName, UserName, AccessType, Inherited, permission, ApplyTo)
                                End If
                            Else
                                mdtCompareTargetRules.Rows.Add(FLDRPath, FLDRName, UserName, AccessType, Inherited, permission, ApplyTo)
                            End If
                        Next
                    End If
                Else
                    MsgBox("Invalid Exported File." + vbCrLf + "The file must be generated from any one of the following built-in permission reports:" + vbCrLf + "1.List of permissions for folders." + vbCrLf + "2.List of permissions for specific users and groups on folders." + vbCrLf + "3.List of permissions for files." + vbCrLf + "4.List of permissions for specific users and groups on files.", MsgBoxStyle.Critical, mVariables.GStr_MsgCap)
                    ' mblnExportFileValid is set False on the two rejection paths and in the catch below, so
                    ' the caller collects nothing against a rejected file.
                    mblnExportFileValid = False
                    Exit Sub
                End If

            Else
                ' Reached when the first title cell lacks the product name.
                MsgBox("Invalid Exported File." + vbCrLf + vbCrLf + "The report file generated using NTFS Security Auditor can only be selected for comparison.", MsgBoxStyle.Critical, mVariables.GStr_MsgCap)
                mblnExportFileValid = False
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox("Invalid file content." + vbCrLf + "The file must be generated from any one of the following built-in permission reports:" + vbCrLf + "1.List of permissions for folders." + vbCrLf + "2.List of permissions for specific users and groups on folders." + vbCrLf + "3.List of permissions for files." + vbCrLf + "4.List of permissions for specific users and groups on files.", MsgBoxStyle.Critical, mVariables.GStr_MsgCap)
            ' Logs the Err.Number of the Visual Basic Err object together with the exception
            ' message.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ConvertHTMLToDataTable")
            mblnExportFileValid = False
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Opens the workbook read-only and walks every row of every sheet. Title cells are collected
    ''' into widgets, the first row holding a known header text defines the columns, and each later
    ''' row becomes a data row. The collected title text is then checked the same way as in the HTML
    ''' import before rows are copied into mdtCompareTargetRules.
    ''' </summary>
    Private Sub ConvertXLSXToDataTable(ByVal ReportPath As String)
        Try
            Dim drow As DataRow
            Dim j As Integer = 0
            Dim ColumnsRecordCount As Integer
            Dim HeaderStartColumn As Integer = 0
            Dim FinalStringTextArr() As String
            Dim NoOfTitle As Integer = 0
            Dim allLine As List(Of Object) = New List(Of Object)()
            Dim dtable As New DataTable
            Dim widgets As New ListView

            If mdtCompareTargetRules.Columns.Count = 0 Then
                mdtCompareTargetRules.Columns.Add("Folder Path", GetType(String))
                mdtCompareTargetRules.Columns.Add("Sub-Folders", GetType(String))
                mdtCompareTargetRules.Columns.Add("User Name", GetType(String))
                mdtCompareTargetRules.Columns.Add("Access Type", GetType(String))
                mdtCompareTargetRules.Columns.Add("Inherited", GetType(String))
                mdtCompareTargetRules.Columns.Add("Permissions", GetType(String))
                mdtCompareTargetRules.Columns.Add("Apply To", GetType(String))
            End If

            Using document As SpreadsheetDocument = SpreadsheetDocument.Open(ReportPath, False)
            Dim workbookpart As WorkbookPart = document.WorkbookPart
            For Each sheetpart As Sheet In workbookpart.Workbook.Descendants(Of Sheet)()
                Dim worksheetPart As WorksheetPart = DirectCast(workbookpart.GetPartById(sheetpart.Id), WorksheetPart)
                Dim objworksheet As Worksheet = worksheetPart.Worksheet
                Dim SheetData As Row() = objworksheet.Descendants(Of Row)().ToArray()
                For Each r As Row In objworksheet.Descendants(Of Row)()
                    Dim r1 As Row = r
                    For Each c As Cell In r1.Elements(Of Cell)()
                        Dim text As String = GetCellValue(document, c)
                        ' Title cells are appended in sheet order, so widgets(0) must be the
                        ' product line and widgets(1) the report name line for the checks below to
                        ' work.
                        If text.Contains("NTFS Security Auditor") Then
                            widgets.Items.Add(text)
                        ElseIf text.Contains("Report Name:") Then
                            widgets.Items.Add(text)
                        ElseIf text.Contains("Generated on:") Then
                            widgets.Items.Add(text)
                        ElseIf text.Contains("Folder Path") Or text.Contains("User Name") Or text.Contains("Folder/File Path") Then
                            ' Records where the header row starts so data cells can be shifted to
                            ' match. For example, a header starting in column B gives 1, and a
                            ' data cell D7 then maps to 3 - 1 = 2, the third column.
                            If r1.Elements(Of Cell)().First().CellReference IsNot Nothing Then HeaderStartColumn = GetColumnIndex(r1.Elements(Of Cell)().First().CellReference.Value)
                            For Each cc As Cell In r1.Elements(Of Cell)()
                                Dim ColumnCellText As String = GetCellValue(document, cc)
                                ' An empty-string default means cells absent from a sparse XLSX
                                ' row read back as "" rather than DBNull, so the String reads
                                ' below succeed.
                                dtable.Columns.Add(ColumnCellText, GetType(String)).DefaultValue = String.Empty
                            Next
                            ' The whole header row has just been consumed, so the remaining cells
                            ' of this row are not examined.
                            Exit For
                        Else
                            ' Rows before the header are ignored because no columns exist yet;
                            ' every later row that reaches this branch is loaded as data.
                            If dtable.Columns.Count > 0 Then
                                drow = dtable.NewRow
                                ColumnsRecordCount = 0
                                For Each cc As Cell In r1.Elements(Of Cell)()
                                    Dim ColumnCellText As String = GetCellValue(document, cc)
                                    ' Values are placed by their column reference when present,
                                    ' else by their order inside the row. A cell beyond the
                                    ' header columns throws.
                                    If cc.CellReference IsNot Nothing Then ColumnsRecordCount = GetColumnIndex(cc.CellReference.Value) - HeaderStartColumn
                                    drow(ColumnsRecordCount) = ColumnCellText
                                    ColumnsRecordCount += 1 ' increase record count
                                Next
                                dtable.Rows.Add(drow)
                                ' The full row was read inside the inner loop, so the outer cell
                                ' loop stops after the first unmatched cell.
                                Exit For
                            End If
                        End If
                    Next
                Next
            Next
            End Using
            ' Fewer than two collected title cells makes these indexes throw, which ends in the
            ' catch block.
            Dim NecessaryString As String = widgets.Items(0).Text
            ' Only the text before the first comma is kept, so "NTFS Security Auditor, Report"
            ' yields "NTFS Security Auditor".
            FinalStringTextArr = NecessaryString.Split(",")
            Dim ReportTitle1 As String = widgets.Items(1).Text
            Dim FinalString As String = FinalStringTextArr(0).ToString().Trim(" ")
            ' Removes the label with exactly one trailing space; the Contains tests below would
            ' match even if the label stayed.
            Dim reportName As String = ReportTitle1.Replace("Report Name: ", "")
            If FinalString.Contains("NTFS Security Auditor") Then
                If reportName.Contains("List of permissions for folders") Or reportName.Contains("List of permissions for specific users and groups on folders") Then
                    Dim row() As DataRow = dtable.Select
                    For x = 0 To row.Length - 1
                        Dim FolderPath As String = row(x).Item("Folder Path")
                        Dim SubFolders As String = row(x).Item("Sub-Folders")
                        Dim userName As String = row(x).Item("User Name")
                        Dim accessType As String = row(x).Item("Access Type")
                        Dim Inherited As String = row(x).Item("Inherited")
                        Dim changedpermission As String = row(x).Item("Security")
                        ' Line breaks inside an Excel cell are stored as LF; turning them into
                        ' spaces matches what the HTML import does with <Br/>.
                        changedpermission = Replace(changedpermission, vbLf, " ")
                        Dim permission As String = changedpermission.ToString().Trim()
                        Dim ApplyTo As String = row(x).Item("Apply To")


                        If ExcludeInheritance = True Then
                            If Inherited = YES Then
                            Else
                                mdtCompareTargetRules.Rows.Add(FolderPath, SubFolders, userName, accessType, Inherited, permission, ApplyTo)
                            End If
                        Else
                            mdtCompareTargetRules.Rows.Add(FolderPath, SubFolders, userName, accessType, Inherited, permission, ApplyTo)
                        End If

                    Next
                ElseIf reportName.Contains("List of permissions for files") Or reportName.Contains("List of permissions for specific users and groups on files") Then
                    ' Same mapping as the folder case, except that the file name goes into the
                    ' "Sub-Folders" column.
                    Dim row() As DataRow = dtable.Select
                    For x = 0 To row.Length - 1
                        Dim FolderPath As String = row(x).Item("Folder/File Path")
                        Dim folderName As String = row(x).Item("Folder/File Name")
                        Dim UserName As String = row(x).Item("User Name")
                        Dim AccessType As String = row(x).Item("Access Type")
                        Dim Inherited As String = row(x).Item("Inherited")
                        Dim Changedpermission As String = row(x).Item("Security")
                        Changedpermission = Replace(Changedpermission, vbLf, " ")
                        Dim permission As String = Changedpermission.ToString().Trim()
                        Dim ApplyTo As String = row(x).Item("Apply To")


                        If ExcludeInheritance = True Then
                            If Inherited = YES Then
                            Else
                                mdtCompareTargetRules.Rows.Add(FolderPath, folderName, UserName, AccessType, Inherited, permission, ApplyTo)
                            End If
                        Else
                            mdtCompareTargetRules.Rows.Add(FolderPath, folderName, UserName, AccessType, Inherited, permission, ApplyTo)
                        End If

                    Next
                Else
                    MsgBox("Invalid Exported File." + vbCrLf + "The file must be generated from any one of the following built-in permission reports:" + vbCrLf + "1.List of permissions for folders." + vbCrLf + "2.List of permissions for specific users and groups on folders." + vbCrLf + "3.List of permissions for files." + vbCrLf + "4.List of permissions for specific users and groups on files.", MsgBoxStyle.Critical, mVariables.GStr_MsgCap)
                    mblnExportFileValid = False
                    Exit Sub
                End If
            Else
                MsgBox("Invalid Exported File." + vbCrLf + vbCrLf + "The report file generated using NTFS Security Auditor can only be selected for comparison.", MsgBoxStyle.Critical, mVariables.GStr_MsgCap)
                ' Reached when the first title cell, cut at its first comma, lacks the product
                ' name.
                mblnExportFileValid = False
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox("Invalid file content." + vbCrLf + "The file must be generated from any one of the following built-in permission reports:" + vbCrLf + "1.List of permissions for folders." + vbCrLf + "2.List of permissions for specific users and groups on folders." + vbCrLf + "3.List of permissions for files." + vbCrLf + "4.List of permissions for specific users and groups on files.", MsgBoxStyle.Critical, mVariables.GStr_MsgCap)
            ' Logs the failure under this importer's name so the two import paths can be told
            ' apart in the log.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ConvertXLSXToDataTable")
            mblnExportFileValid = False
            Exit Sub
        End Try

    End Sub

    ' Get the data inside of a cell.
    Private Shared Function GetCellValue(document As SpreadsheetDocument, cell As Cell) As String

        ' Fetched before the null check; a workbook with no shared string table gives Nothing
        ' here, which is only dereferenced for shared-string cells.
        Dim stringTablePart As SharedStringTablePart = document.WorkbookPart.SharedStringTablePart
        Dim value As String

        If cell.CellValue Is Nothing Then
            Return String.Empty
        Else
            value = cell.CellValue.InnerText
            ' A shared-string cell stores an index into the table, so a value of "3" returns the
            ' text of the fourth entry; InnerText joins all runs of a rich-text entry. Other cell
            ' types return their raw stored text, such as a number as written in the file.
            If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.SharedString Then
                Return stringTablePart.SharedStringTable.ChildElements(Int32.Parse(value)).InnerText
            Else
                Return value
            End If
        End If
    End Function

    ' Zero-based column index from a cell reference, e.g. "C5" gives 2.
    Private Shared Function GetColumnIndex(cellReference As String) As Integer
        Dim index As Integer = 0
        ' Reading stops at the first non-letter, so only the column letters count and the row
        ' number is ignored.
        For Each ch As Char In cellReference
            If Not Char.IsLetter(ch) Then Exit For
            ' Letters are read as a base-26 number with A = 1. For example, "AB12" gives A = 1,
            ' then 1 * 26 + 2 = 28, so the function returns 27.
            index = index * 26 + (AscW(Char.ToUpperInvariant(ch)) - AscW("A"c) + 1)
        Next
        Return index - 1
    End Function

End Class
