' Compares two comma-separated reports, a reference and a target, and keeps the rows that differ.
' Each source is copied into a working file under AppDataPath\ProcessedFiles without its title
' lines. Both copies are then queried through the OLE DB text driver with a UNION ALL grouped on
' every column, so only unmatched rows survive, each tagged with its source folder. The result is
' shown in m_ReportGrid, written to a timestamped CSV under Results, and re-read to fill null key
' cells and to split rows into added, deleted and modified views. Module fields carry paths, field
' names, keys and the output path between these steps, so earlier steps must set them first.
Imports System.IO
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Windows.Forms
Module modComparison
    Private Const MODULE_NAME As String = "modComparison"
    ''' <summary>
    ''' Separator used to join many values into one string and split them back into arrays. A value
    ''' that itself contains this sequence would split into extra items and shift every later index.
    ''' </summary>
    Public Const SPLIT_CHARACTER As String = "^&@*#"
    ''' <summary>
    ''' Passed as the fileId to PrepareProcessedFile and becomes the prefix of the working file
    ''' name. Both working files get the same timestamp to the second, so these two different
    ''' prefixes are what keep their names apart.
    ''' </summary>
    Public Const REF_ID As String = "REF"
    Public Const COMP_ID As String = "TGT"
    ''' <summary>
    ''' Column added by the comparison query that holds the folder of the source file each row came
    ''' from. Every later split into reference or target side compares this column with the folder
    ''' of AbsoluteReferenceFile or AbsoluteTargetFile.
    ''' </summary>
    Public Const _FILE_PATH_COLUMN_ALIAS As String = "Compared Folder Name"
    ''' <summary>
    ''' Column added by the comparison query holding the source file's last write time. The query
    ''' places it second, and WriteToCsv relies on that by rewriting row item 1 whenever it meets
    ''' this column.
    ''' </summary>
    Public Const _FOLDER_DATE_COLUMN_ALIAS As String = "Report Date and Time"
    ''' <summary>
    ''' Results subfolder name used by Removetable when it clears output files.
    ''' PrepareOutPutFilePath spells the same folder name literally, so the two must be kept equal.
    ''' </summary>
    Public Const _OUTPUT_FILE_FOLDER_NAME As String = "Results"
    Public Const APPLICATION_SETTINGS_FILE As String = "applicationsettings.xml"

    ''' <summary>
    ''' Rows returned by the comparison query, held in table "ComparedData". PrepareComparedFile
    ''' disposes and recreates it on each run, and the Added and Deleted views filter it without
    ''' going back to disk.
    ''' </summary>
    Private m_ComparedData As DataSet
    Private m_ProcessedReferenceFile As String = [String].Empty
    Private m_ProcessedComparedFile As String = [String].Empty
    ''' <summary>
    ''' Path of the results CSV. It is set by PrepareComparedFile and replaced by WriteToCsv when
    ''' that file already exists, and every later query reads the folder and file name from this
    ''' field.
    ''' </summary>
    Private m_OutputFilePath As String = [String].Empty
    Private m_AppDataPath As String = [String].Empty
    ''' <summary>
    ''' Grid that shows results. Every display method writes DataSource on it directly, so it must
    ''' refer to a grid before PrepareComparedFile or any Show handler runs; otherwise those calls
    ''' fail with an exception.
    ''' </summary>
    Private m_ReportGrid As DataGridView
    Private m_ModifiedData As New DataSet
    ''' <summary>
    ''' Key column names used to decide whether a comparison is usable and to group rows in the
    ''' added, deleted and modified queries. Names must match the CSV header text of the processed
    ''' files.
    ''' </summary>
    Private m_PrimaryKeys As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Selects which side filter and which HAVING condition the query builders use. Only Added,
    ''' Deleted and Modified are tested by any branch here; ProcessComparison leaves tableIndex at 0
    ''' for any other value.
    ''' </summary>
    Public Enum ComparisonType
        ''' <summary>
        ''' This represents the entries added to other file.
        ''' </summary>
        ''' <remarks></remarks>
        Added = 0
        ''' <summary>
        ''' represents the deleted entries from other file.
        ''' </summary>
        ''' <remarks></remarks>
        Deleted
        ''' <summary>
        ''' Represents the modifed entries in the other file.
        ''' </summary>
        ''' <remarks></remarks>
        Modified
        Summary
        AllTypes
    End Enum
    ''' <summary>
    ''' Header names of the processed reference file, excluding empty names and names containing
    ''' "NoName". Their count is the baseline for column arithmetic elsewhere: a result row is
    ''' expected to have this count plus 2 columns, the two alias columns.
    ''' </summary>
    Private m_FieldNames As List(Of String) = New List(Of String)
    Private m_AbsoluteReferenceFile As String = String.Empty
    Private m_AbsoluteTargetFile As String = String.Empty
    ''' <summary>
    ''' ComparedResource and CompareResource read and write the same field. The value becomes part
    ''' of column names such as "Reference " plus this value, so the property and column-building
    ''' code must agree on it.
    ''' </summary>
    Public Property ComparedResource() As String
        Get
            Return m_ComparedResource
        End Get
        Set(ByVal value As String)
            m_ComparedResource = value
        End Set
    End Property
    Private m_ComparedResource As String = String.Empty
    Private m_PastProduct As String = String.Empty
    ''' <summary>
    ''' Holds the LastusedProduct value that SetProductName read just before overwriting it in the
    ''' settings file.
    ''' </summary>
    Public Property PastProduct() As String
        Get
            Return m_PastProduct
        End Get
        Set(ByVal value As String)
            m_PastProduct = value
        End Set
    End Property
    ''' <summary>
    ''' Holds tables named "Added", "Deleted" and "Modified", built by ProcessComparison through
    ''' MergeResultTable. BuildModifiedTable, BuildPropertyTable and the list-based value readers
    ''' read the "Modified" table.
    ''' </summary>
    Private m_ComparisonResult As New DataSet
    Public Property CompareResource() As String
        Get
            Return m_ComparedResource
        End Get
        Set(ByVal value As String)
            m_ComparedResource = value
        End Set
    End Property
    Public Property AbsoluteReferenceFile() As String
        Get
            Return m_AbsoluteReferenceFile
        End Get
        Set(ByVal value As String)
            m_AbsoluteReferenceFile = value
        End Set
    End Property
    Public Property AbsoluteTargetFile() As String
        Get
            Return m_AbsoluteTargetFile
        End Get
        Set(ByVal value As String)
            m_AbsoluteTargetFile = value
        End Set
    End Property
    ''' <summary>
    ''' The setter replaces the list reference itself, so SetDefaultPrimaryKeys then clears and
    ''' refills whichever list was last assigned here, including a list the caller still holds.
    ''' </summary>
    Public Property PrimaryKeys() As List(Of String)
        Get
            Return m_PrimaryKeys
        End Get
        Set(ByVal value As List(Of String))
            m_PrimaryKeys = value
        End Set
    End Property

    ''' <summary>
    ''' Root folder under which the ProcessedFiles and Results subfolders are created, and where
    ''' GetPrimarykeys looks for the settings file.
    ''' </summary>
    Public Property AppDataPath() As String
        Get
            Return m_AppDataPath
        End Get
        Set(ByVal value As String)
            m_AppDataPath = value
        End Set
    End Property
    Public Property OutPutFilePath() As String
        Get
            Return m_OutputFilePath
        End Get
        Set(ByVal value As String)
            m_OutputFilePath = value
        End Set
    End Property
    Public Property ProcessedReferenceFile() As String
        Get
            Return m_ProcessedReferenceFile
        End Get
        Set(ByVal value As String)
            m_ProcessedReferenceFile = value
        End Set
    End Property

    Public Property ProcessedComparedFile() As String
        Get
            Return m_ProcessedComparedFile
        End Get
        Set(ByVal value As String)
            m_ProcessedComparedFile = value
        End Set
    End Property
    ''' <summary>
    ''' Runs the whole pipeline once with fixed inputs, report name "A" and no skipped lines. The
    ''' working files are deleted only when PrepareComparedFile succeeds; if it fails they stay in
    ''' ProcessedFiles.
    ''' </summary>
    Private Sub CompareButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim isProcessed As Boolean = False
        AppDataPath = "C:\Documents and Settings\All Users\Application Data\TestUAC"
        AbsoluteReferenceFile = "D:\Sample Comparision\Reference web sites\A.csv"
        AbsoluteTargetFile = "D:\Sample Comparision\compared1\A.csv"
        ' ProcessedReferenceFile must be set before PrepareComparedFile runs, because that method
        ' checks both working files exist and reads the field names from the reference copy.
        ProcessedReferenceFile = PrepareProcessedFile(AppDataPath, AbsoluteReferenceFile, "A", REF_ID, 0)
        ProcessedComparedFile = PrepareProcessedFile(AppDataPath, AbsoluteTargetFile, "A", COMP_ID, 0)
        If PrepareComparedFile() = True Then
            ' Null substitution runs only when the output file holds real rows; HasData returns
            ' False for the "No data is available" marker line that WriteToCsv writes for an empty
            ' result.
            If HasData(m_OutputFilePath) = True Then
                isProcessed = ProcessComparedFileForNullValueSubstitution()
            End If
            DeleteProcessedFiles()
        End If
    End Sub

    ''' <summary>
    ''' Copies sourceFile into a new working file, dropping title lines, and returns the new path.
    ''' It returns Nothing when sourceFile is empty or path building fails. Errors are shown in a
    ''' message box rather than rethrown, so a partial file can remain and its path is still
    ''' returned.
    ''' </summary>
    Private Function PrepareProcessedFile(ByVal appDataFolder As String, ByVal sourceFile As String, ByVal reportName As String, ByVal fileId As String, ByVal linesToSkip As Long, Optional ByVal tableName As String = Nothing) As String
        Dim refDataTable As DataTable
        Dim reader As StreamReader = Nothing
        Dim writer As StreamWriter = Nothing
        Dim line As String
        Dim lineNumber As Long = 1
        Dim processedFile As String = Nothing
        refDataTable = New DataTable("RefDataTable")
        Try
            If sourceFile.Length > 0 Then
                processedFile = PrepareProcessedFilePath(appDataFolder, sourceFile, reportName, fileId)
                reader = New StreamReader(sourceFile)
                writer = New StreamWriter(processedFile)
                Dim commaCount As Integer = 0
                Dim blankLineCount As Integer = 0
                Do
                    Dim isHeader As Boolean = False
                    line = reader.ReadLine()
                    ' commaCount is a running total across lines, and it grows only until the
                    ' first blank line. After that the branch chosen below no longer changes.
                    If blankLineCount = 0 Then
                        If Not line Is Nothing Then
                            Dim character As Char
                            For Each character In line
                                If character = "," Then
                                    commaCount = commaCount + 1
                                End If
                            Next
                        End If
                    End If
                    ' A heading section with fewer than two commas before its first blank line is
                    ' treated as a title block. Only non-blank lines after the second blank line
                    ' are kept. For example, reading "Title", "", "Note", "", "A,B,C", "1,2,3":
                    ' counting stops at the first blank with 0 commas, "Note" is dropped at
                    ' blankLineCount 1, and "A,B,C" and "1,2,3" are written.
                    If commaCount < 2 Then
                        If line = "" Then
                            blankLineCount += 1
                        End If
                        If blankLineCount >= 2 And Not line = "" Then
                            writer.WriteLine(line)
                        End If
                    Else
                        ' When the first lines already contain two or more commas, the file is
                        ' taken as plain CSV. Every non-empty line after the first linesToSkip
                        ' lines is copied; lineNumber starts at 1, so linesToSkip 0 keeps the
                        ' header row.
                        If lineNumber > linesToSkip And Not line Is Nothing And Not line = "" Then
                            writer.WriteLine(line)
                        End If
                    End If
                    lineNumber += 1
                Loop Until line Is Nothing
                writer.Flush()
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "PrepareProcessedFile")
        Finally
            ' Both streams are closed in Finally so the working file is released even after an
            ' error. The text driver must later open it and DeleteProcessedFiles must remove it.
            If Not writer Is Nothing Then
                writer.Close()
                writer.Dispose()
            End If
            If Not reader Is Nothing Then
                reader.Close()
                reader.Dispose()
            End If
        End Try
        Return processedFile
    End Function

    ''' <summary>
    ''' Builds appDataFolder\ProcessedFiles\fileId(day-Mon-year h'm's).csv, creating ProcessedFiles
    ''' if needed. Time parts are not zero-padded, so 9:05:03 is written as 9'5'3, and apostrophes
    ''' stand in for colons, which file names cannot contain. The month abbreviation comes from
    ''' MonthName and follows the current culture. On failure the result is Nothing.
    ''' </summary>
    Private Function PrepareProcessedFilePath(ByVal appDataFolder As String, ByVal sourceFile As String, ByVal reportName As String, ByVal fileId As String) As String
        Dim dateText As String
        Dim timeText As String
        Dim processedFolder As IO.DirectoryInfo
        Dim currentDate As Date = New Date
        Dim fileName As String = Nothing
        Dim processedFilePath As String = Nothing
        processedFolder = Nothing
        dateText = Nothing
        timeText = Nothing
        Dim timeStamp As String = Nothing
        Try
            If IO.Directory.Exists(appDataFolder + "\ProcessedFiles") = False Then
                processedFolder = IO.Directory.CreateDirectory(appDataFolder + "\ProcessedFiles")
            End If
            dateText = Now.Day() & "-" & MonthName(Now.Month(), True) & "-" & Now.Year
            timeText = Now.Hour & "'" & Now.Minute & "'" & Now.Second
            timeStamp = dateText & " " & timeText ' for time in 24 hour format
            processedFilePath = appDataFolder & "\ProcessedFiles\" & fileId & "(" + timeStamp + ").csv"
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "PrepareProcessedFilePath")
        Finally
            If Not processedFolder Is Nothing Then
                processedFolder = Nothing
            End If
        End Try
        Return processedFilePath
    End Function

    ''' <summary>
    ''' Runs the comparison query over both working files, shows the result and writes it to a new
    ''' output CSV. It returns True only when that write succeeds; it returns False when a file is
    ''' missing, the query is empty, a key column is absent, or an error occurs.
    ''' </summary>
    Private Function PrepareComparedFile() As Boolean
        Dim query As String = Nothing
        Dim connectionString As String = Nothing
        Dim adapter As OleDbDataAdapter = Nothing
        Dim folderPath As String
        Dim isPrepared As Boolean = False
        Try
            If IO.File.Exists(ProcessedReferenceFile) = True And IO.File.Exists(ProcessedComparedFile) Then
                query = BuildQueryForComparison()
                If query.Length > 0 Then
                    folderPath = IO.Path.GetDirectoryName(ProcessedReferenceFile)
                    ' The connection points at a folder and the query names files inside it, so
                    ' both working files must sit in the same folder. HDR=Yes makes the first line
                    ' of each file the column names.
                    connectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & folderPath & "\;Extended Properties='text;HDR=Yes'"
                    adapter = New OleDbDataAdapter(query, connectionString)
                    If adapter Is Nothing = False Then
                        If Not m_ComparedData Is Nothing Then
                            m_ComparedData.Dispose()
                            m_ComparedData = New DataSet
                        Else
                            m_ComparedData = New DataSet
                        End If
                        adapter.Fill(m_ComparedData, "ComparedData")
                        If m_ComparedData Is Nothing = False Then
                            ' If any key column is missing from the result, nothing is displayed
                            ' or written and the method returns False. Later steps that need
                            ' m_OutputFilePath then have no file to read.
                            If ContainsPrimaryKeys(m_ComparedData) = True Then
                                m_ReportGrid.DataSource = Nothing
                                m_ReportGrid.DataSource = m_ComparedData.Tables("ComparedData")
                                ' The output path is computed only here. WriteToCsv may still move
                                ' it to a numbered name if a file with this name already exists.
                                m_OutputFilePath = PrepareOutPutFilePath()
                                isPrepared = WriteToCsv(m_OutputFilePath, m_ComparedData)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            isPrepared = False
            System.Windows.Forms.MessageBox.Show(ex.Message, "PrepareComparedFile")
        Finally
            If Not adapter Is Nothing Then
                adapter.Dispose()
            End If
        End Try
        Return isPrepared
    End Function

    ''' <summary>
    ''' Returns AppDataPath\Results\(timestamp).csv, creating Results when needed. The name holds
    ''' only the time to the second, so two runs in the same second get the same name; WriteToCsv
    ''' then appends (1), (2) and so on.
    ''' </summary>
    Private Function PrepareOutPutFilePath() As String
        Dim outputFilePath As String = Nothing
        Dim resultsFolder As IO.DirectoryInfo = Nothing
        Dim referenceName As String = Nothing
        Dim dateText As String = Nothing
        Dim timeText As String = Nothing
        Dim timeStamp As String = Nothing
        Try
            If IO.Directory.Exists(AppDataPath + "\" + "Results") = False Then
                resultsFolder = IO.Directory.CreateDirectory(AppDataPath + "\" + "Results")
            End If
            If m_ProcessedReferenceFile.Length > 0 Then
                referenceName = IO.Path.GetFileNameWithoutExtension(m_ProcessedReferenceFile)
            End If
            dateText = Now.Day() & "-" & MonthName(Now.Month(), True) & "-" & Now.Year
            timeText = Now.Hour & "'" & Now.Minute & "'" & Now.Second
            timeStamp = dateText & " " & timeText
            referenceName = Replace(referenceName, " ", "", 1, -1)
            outputFilePath = AppDataPath + "\" + "Results" + "\" + "(" + timeStamp + ")" + ".csv"
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "PrepareOutPutFilePath")
        Finally
            If Not resultsFolder Is Nothing Then
                resultsFolder = Nothing
            End If
        End Try
        Return outputFilePath
    End Function

    ''' <summary>
    ''' Returns True only when every non-Nothing key in m_PrimaryKeys is a column of the first
    ''' table. The loop stops at the first missing key. An empty key list leaves the result False,
    ''' so keys must be set before comparing. Example: keys Owner, Security against columns with
    ''' Owner only gives True then False, and the method returns False.
    ''' </summary>
    Private Function ContainsPrimaryKeys(ByVal data As DataSet) As Boolean
        Dim keyName As String = Nothing
        Dim containsKeys As Boolean = False
        Try
            If Not data Is Nothing Then
                If data.Tables.Count > 0 Then
                    If data.Tables(0).Columns.Count > 0 Then
                        Dim startIndex As Integer = 0
                        Dim index As Integer
                        For index = startIndex To m_PrimaryKeys.Count - 1
                            keyName = m_PrimaryKeys(index)
                            If Not keyName Is Nothing Then
                                containsKeys = data.Tables(0).Columns.Contains(keyName)
                                If Not containsKeys Then Exit For
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            containsKeys = False
        End Try
        Return containsKeys
    End Function

    ''' <summary>
    ''' Reads the reference header into m_FieldNames and builds one query over both working files.
    ''' It returns Nothing when no field names are found and an empty string after an error. The
    ''' target file is read using the reference column names, so both files must share those
    ''' headers.
    ''' </summary>
    Private Function BuildQueryForComparison() As String
        Dim query As String = Nothing
        Dim fieldName As String
        Dim referenceFileName As String
        Dim comparedFileName As String
        Dim referencePrefix As String = "Reference - "
        Dim referenceTitle As String
        Dim referenceFolder As String
        Dim referenceDate As String
        Dim targetPrefix As String = "Target - "
        Dim targetTitle As String
        Dim targetFolder As String
        Dim targetDate As String
        Try
            referenceTitle = referencePrefix & IO.Path.GetFileName(AbsoluteReferenceFile)
            targetTitle = targetPrefix & IO.Path.GetFileName(AbsoluteTargetFile)
            referenceFolder = IO.Path.GetDirectoryName(AbsoluteReferenceFile)
            targetFolder = IO.Path.GetDirectoryName(AbsoluteTargetFile)
            ' Last write times are converted to strings and embedded as text literals, so the date
            ' column holds culture-formatted text rather than a date value.
            referenceDate = IO.File.GetLastWriteTime(AbsoluteReferenceFile)
            targetDate = IO.File.GetLastWriteTime(AbsoluteTargetFile)
            If Not m_FieldNames Is Nothing Then
                ' GetAvailableFieldNames appends without clearing, so the list is emptied here to
                ' keep names from a previous run out of the query.
                m_FieldNames.Clear()
            End If
            If m_ProcessedReferenceFile.Length <> 0 Then
                GetAvailableFieldNames(ProcessedReferenceFile, m_FieldNames)
            End If
            If m_FieldNames.Count > 0 Then
                referenceFileName = IO.Path.GetFileName(m_ProcessedReferenceFile)
                comparedFileName = IO.Path.GetFileName(m_ProcessedComparedFile)
                ' Each group below holds identical rows, so MIN just returns that group's single
                ' folder and date. The outer select therefore keeps each surviving row's own
                ' source tag.
                query = "SELECT MIN([" + _FILE_PATH_COLUMN_ALIAS + "]) AS [" + _FILE_PATH_COLUMN_ALIAS + "]," & "MIN([" + _FOLDER_DATE_COLUMN_ALIAS + "]) AS [" + _FOLDER_DATE_COLUMN_ALIAS + "]"
                For Each fieldName In m_FieldNames
                    query = query & ",[" & fieldName.ToString & "]"
                Next
                ' Single quotes in the folder path are doubled so the path stays one SQL string
                ' literal. The folder becomes the row's source tag, so the reference and target
                ' sides can only be told apart when they lie in different folders.
                query = query & " FROM ( " & "SELECT '" & Replace(referenceFolder, "'", "''") & "' AS [" & _FILE_PATH_COLUMN_ALIAS & "],'" & referenceDate & "' AS [" & _FOLDER_DATE_COLUMN_ALIAS & "]"
                For Each fieldName In m_FieldNames
                    query = query & ",REF.[" & fieldName.ToString & "]"
                Next

                ' UNION ALL keeps duplicate rows from both files so the GROUP BY below can count
                ' them; a plain UNION would merge them first and remove the differences the count
                ' relies on.
                query = query & " FROM  [" & referenceFileName.ToString & "] AS REF UNION ALL " & "SELECT '" & Replace(targetFolder, "'", "''") & "' AS [" & _FILE_PATH_COLUMN_ALIAS & "],'" & targetDate & "' AS [" & _FOLDER_DATE_COLUMN_ALIAS & "]"
                For Each fieldName In m_FieldNames
                    query = query & ",TGT.[" & fieldName.ToString & "]"
                Next
                ' Grouping on every field puts a row present unchanged in both files into a group
                ' of 2. Example: reference row (a,b) and target row (a,c) form two groups of 1 and
                ' both survive, one tagged with each folder. A row repeated inside one file also
                ' counts 2 and is dropped.
                query = query & " FROM [" & comparedFileName.ToString & "] AS TGT)" & " GROUP BY "
                For Each fieldName In m_FieldNames
                    query = query & "[" & fieldName.ToString & "],"
                Next
                ' Removes the trailing comma left by the GROUP BY loop.
                query = Mid(query, 1, Len(query) - 1)
                query = query & " HAVING Count(*)=1"
            End If
        Catch ex As Exception
            query = ""
            System.Windows.Forms.MessageBox.Show(ex.Message, "BuildQueryForComparison")
        End Try
        Return query
    End Function

    ''' <summary>
    ''' Reads only the first record of filePath as comma-delimited fields, honouring quoted fields,
    ''' and appends usable names to fieldNames. It returns True when that record had at least one
    ''' field. The list is passed ByRef so a Nothing list can be replaced with a new one.
    ''' </summary>
    Private Function GetAvailableFieldNames(ByVal filePath As String, ByRef fieldNames As List(Of String)) As Boolean
        Dim fieldName As String
        Dim fields() As String = Nothing
        Dim unusedText As String = Nothing
        Dim isRead As Boolean = False
        Try
            If IO.File.Exists(filePath) = True Then
                Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(filePath)
                    parser.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
                    parser.SetDelimiters(",")
                    fields = parser.ReadFields()
                    If Not fields Is Nothing Then
                        If fields.Length > 0 Then
                            If fieldNames Is Nothing Then
                                fieldNames = New List(Of String)()
                            End If
                            For Each fieldName In fields
                                If fieldName.Length > 0 Then
                                    ' Empty names and names containing "NoName" are left out, so
                                    ' the query never selects an unnamed column.
                                    If Not fieldName.Contains("NoName") Then
                                        fieldNames.Add(fieldName.ToString)
                                    End If
                                End If
                            Next
                            isRead = True
                        End If
                    End If
                End Using
            End If
        Catch ex As Exception
            isRead = False
            System.Windows.Forms.MessageBox.Show(ex.Message, "GetAvailableFieldNames")
        Finally
            If Not fields Is Nothing Then
                fields = Nothing
            End If
        End Try
        Return isRead
    End Function

    ''' <summary>
    ''' Writes the first table of data as a CSV with every value quoted. It returns True after a
    ''' successful write. If filePath exists, the first free name with (1), (2) and so on before
    ''' ".CSV" is used instead, and m_OutputFilePath is moved to it so later reads open the new
    ''' file.
    ''' </summary>
    Private Function WriteToCsv(ByVal filePath As String, ByVal data As DataSet) As Boolean
        Dim cellValue As String = ""
        Dim column As DataColumn
        Dim columnIndex As Integer
        Dim row As DataRow
        Dim rowIndex As Integer
        Dim isWritten As Boolean = False
        Dim writer As System.IO.StreamWriter = Nothing
        Dim table As DataTable
        Dim columnCount As Integer
        Dim rowCount As Integer
        Dim reportDate As Date
        Try
            If IO.File.Exists(filePath) = True Then
                Dim fileIndex As Long = 0
                Dim newFilePath As String = String.Empty
                Dim folderPath As String = String.Empty
                While fileIndex >= 0
                    fileIndex = fileIndex + 1
                    folderPath = IO.Path.GetDirectoryName(filePath)
                    newFilePath = IO.Path.Combine(folderPath, IO.Path.GetFileNameWithoutExtension(filePath) & "(" & fileIndex & ")" & ".CSV")
                    If IO.File.Exists(newFilePath) = False Then
                        filePath = newFilePath
                        m_OutputFilePath = filePath
                        Exit While
                    End If
                End While
            End If
1:          writer = IO.File.CreateText(filePath)
            ' columnCount caps header and cell output at the width of the first table. The header
            ' loop runs over every table, but its counter is shared, so columns past that width
            ' are skipped.
            columnCount = data.Tables(0).Columns.Count
            rowCount = data.Tables(0).Rows.Count
            With writer
                For Each table In data.Tables
                    For Each column In table.Columns
                        columnIndex = columnIndex + 1
                        If columnIndex <= columnCount Then
                            ' Each value is followed by a comma, so every written line ends with
                            ' one extra empty field. The readers of this file trim columns beyond
                            ' the expected count when loading it back.
                            .Write(QuoteValue(column.ToString) & ",")
                        End If
                    Next
                Next
                columnIndex = 0
                .WriteLine("")
6:              For Each row In data.Tables(0).Rows
                    For Each column In data.Tables(0).Columns
                        columnIndex = columnIndex + 1
                        If IsDBNull(row.Item(column.ToString)) Then
                            cellValue = ""
                            .Write(QuoteValue(cellValue) & ",")
                        Else
                            cellValue = row.Item(column.ToString).ToString
                            ' The date column is rewritten in the row itself as "dddd, MMM d yyyy
                            ' hh:mm:ss tt". The DataSet passed in, which may be m_ComparedData
                            ' bound to the grid, therefore shows the new text too. Item 1 is used
                            ' because the comparison query puts this column second.
                            If column.ToString = _FOLDER_DATE_COLUMN_ALIAS Then
                                reportDate = CDate(row.Item(1))
                                row.Item(1) = Format(reportDate, "dddd, MMM d yyyy hh:mm:ss tt")
                                cellValue = row.Item(1)
                            End If
                            If columnIndex <= columnCount Then
                                .Write(QuoteValue(cellValue) & ",")
                            End If
                        End If
                    Next
                    rowIndex += 1
                    .WriteLine("")
                    columnIndex = 0
                Next
                ' An empty result still gets a header line followed by this marker line, which
                ' HasData tests for.
                If rowCount = 0 Then
                    .WriteLine("No data is available")
                End If
7:              .Close()
                isWritten = True
            End With
        Catch ex As Exception
            isWritten = False
            System.Windows.Forms.MessageBox.Show(ex.Message, "WriteToCsv")
        Finally
            If Not writer Is Nothing Then
                writer.Close()
            End If
        End Try
        Return isWritten
    End Function

    ''' <summary>
    ''' Wraps value's text in double quotes; quote characters inside the value are written as they
    ''' are.
    ''' </summary>
    Private Function QuoteValue(ByVal value As Object) As String
        Return """" & value.ToString & """"
    End Function

    ''' <summary>
    ''' Replaces the key list with seven fixed column names. These must match the header text of the
    ''' compared reports exactly, or ContainsPrimaryKeys rejects the comparison.
    ''' </summary>
    Private Sub SetDefaultPrimaryKeys(ByVal sender As Object, ByVal e As System.EventArgs)
        m_PrimaryKeys.Clear()
        m_PrimaryKeys.Add("Folder/File Path")
        m_PrimaryKeys.Add("Folder/File Name")
        m_PrimaryKeys.Add("Folder/File Type")
        m_PrimaryKeys.Add("Owner")
        m_PrimaryKeys.Add("User Name")
        m_PrimaryKeys.Add("Security")
        m_PrimaryKeys.Add("Inherited")
    End Sub

    ''' <summary>
    ''' Reads the output CSV back through the text driver and returns True when its first data row
    ''' exists and its first cell is not the "No data is available" marker. With HDR=Yes that marker
    ''' line counts as the first data row. A missing file is reported in a message box.
    ''' </summary>
    Private Function HasData(ByVal filePath As String) As Boolean
        Dim adapter As OleDbDataAdapter = Nothing
        Dim data As DataSet = Nothing
        Dim connectionString As String
        Dim containsData As Boolean = False
        Dim folderPath As String
        Dim fileName As String
        Try
            If IO.File.Exists(filePath) Then
                folderPath = IO.Path.GetDirectoryName(filePath)
                fileName = IO.Path.GetFileName(filePath)
                If folderPath.Length > 0 And fileName.Length > 0 Then
                    connectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & folderPath & "\" & ";Extended Properties='text;HDR=Yes'"
                    adapter = New OleDbDataAdapter("SELECT * FROM [" & fileName & "]", connectionString)
                    Dim resultTable As New DataTable
                    If adapter Is Nothing = False Then
                        data = New DataSet
                        adapter.Fill(data)
                        If Not data Is Nothing Then
                            If data.Tables.Count > 0 Then
                                If Not data.Tables.Count = 0 Then
                                    If Not data.Tables(0).Rows.Count = 0 Then
                                        If data.Tables(0).Rows(0).Item(0) <> "No data is available" Then
                                            containsData = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    containsData = False
                End If
            Else
                containsData = False
                System.Windows.Forms.MessageBox.Show("Unable to find the output file.", "HasData")
            End If
        Catch ex As Exception
            containsData = False
            System.Windows.Forms.MessageBox.Show(ex.Message, "HasData")
        Finally
            If Not adapter Is Nothing Then
                adapter.Dispose()
            End If
            If Not data Is Nothing Then
                data.Dispose()
            End If
        End Try
        Return containsData
    End Function

    ''' <summary>
    ''' Replaces nulls with "-" in each key column that has any null in the output file. The join in
    ''' BuildResultQuery matches keys with "=", and a null equals nothing, so rows with empty keys
    ''' would otherwise drop out of the added, deleted and modified results. The return value shows
    ''' only whether an exception was raised.
    ''' </summary>
    Private Function ProcessComparedFileForNullValueSubstitution() As Boolean
        Dim adapter As OleDbDataAdapter
        Dim table As DataTable = Nothing
        Dim columnName As String
        Dim columns As DataColumnCollection = Nothing
        Dim isProcessed As Boolean = False
        Dim nullColumns As List(Of String) = Nothing
        Try
            table = Nothing
            adapter = Nothing
            columns = Nothing
            isProcessed = False
            nullColumns = Nothing
            If IO.File.Exists(m_OutputFilePath) = True Then
                If Not m_PrimaryKeys Is Nothing Then
                    If m_PrimaryKeys.Count > 0 Then
                        If GetColumnsWithNullValues(nullColumns) = True Then
                            If Not nullColumns Is Nothing Then
                                If nullColumns.Count > 0 Then
                                    Dim startIndex As Integer = 0
                                    Dim index As Integer
                                    For index = startIndex To nullColumns.Count - 1
                                        columnName = nullColumns(index)
                                        If Not columnName Is Nothing Then
                                            ' Each substitution rewrites the output file, and
                                            ' WriteToCsv moves m_OutputFilePath to a new numbered
                                            ' file because the old one exists. The next column is
                                            ' therefore read from the newest file, and changes
                                            ' build up across columns.
                                            isProcessed = SubstituteNullValues(columnName)
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            isProcessed = True
        Catch ex As Exception
            isProcessed = False
            System.Windows.Forms.MessageBox.Show(ex.Message, "ProcessComparedFileForNullVlaue Substitution")
        End Try
        Return isProcessed
    End Function

    ''' <summary>
    ''' Returns, through nullColumns, the keys for which a "WHERE key is null" query over the output
    ''' file finds rows. It uses one query per key, and the list is recreated on every call. On
    ''' failure the list is emptied and False is returned.
    ''' </summary>
    Private Function GetColumnsWithNullValues(ByRef nullColumns As List(Of String)) As Boolean
        Dim query As String
        Dim keyName As String = Nothing
        Dim isChecked As Boolean = False
        Try
            nullColumns = New List(Of String)
            For index As Integer = 0 To m_PrimaryKeys.Count - 1
                keyName = m_PrimaryKeys.Item(index)
                If Not keyName Is Nothing Then
                    query = BuildNullValueQuery(keyName)
                    If query.Length > 0 Then
                        If HasRows(query) = True Then
                            nullColumns.Add(keyName)
                        End If
                        keyName = ""
                    End If
                End If
            Next
            isChecked = True
        Catch ex As Exception
            isChecked = False
            nullColumns.Clear()
        End Try
        Return isChecked
    End Function

    Private Function BuildNullValueQuery(ByVal columnName As String) As String
        Dim query As String
        Dim fileName As String
        Try
            fileName = IO.Path.GetFileName(m_OutputFilePath)
            ' Only the file name is used; HasRows supplies the folder as the connection's data
            ' source.
            query = "SELECT * FROM [" & fileName & "]" & " WHERE [" & columnName & "]" & " is null"
        Catch ex As Exception
            query = ""
        End Try
        Return query
    End Function

    ''' <summary>
    ''' Loads the whole output file, sets DBNull cells of columnName to "-", and writes the table
    ''' back through RewriteOutputFile. It returns that write's result. The rewrite happens whenever
    ''' the file has rows, even if columnName is not one of its columns.
    ''' </summary>
    Private Function SubstituteNullValues(ByVal columnName As String) As Boolean
        Dim adapter As OleDbDataAdapter = Nothing
        Dim folderPath As String
        Dim connectionString As String
        Dim fileName As String
        Dim query As String
        Dim table As DataTable = Nothing
        Dim data As DataSet = Nothing
        Dim isSubstituted As Boolean = False
        Try
            folderPath = IO.Path.GetDirectoryName(m_OutputFilePath)
            fileName = IO.Path.GetFileName(m_OutputFilePath)
            connectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & folderPath & "\" & ";Extended Properties='text;HDR=Yes'"
            query = "SELECT * FROM [" & fileName & "]"
            adapter = New OleDbDataAdapter(query, connectionString)
            table = New DataTable
            adapter.Fill(table)
            If Not table Is Nothing Then
                If table.Rows.Count > 0 Then
                    If table.Columns.Contains(columnName) Then
                        For rowIndex As Long = 0 To table.Rows.Count - 1
                            If IsDBNull(table.Rows(rowIndex)(columnName)) Then
                                table.Rows(rowIndex)(columnName) = "-"
                            End If
                        Next
                    End If
                    isSubstituted = RewriteOutputFile(table)
                End If
            End If
        Catch ex As Exception
            isSubstituted = False
        Finally
            If Not table Is Nothing Then
                table.Dispose()
            End If
            If Not adapter Is Nothing Then
                adapter.Dispose()
            End If
        End Try
        Return isSubstituted
    End Function

    ''' <summary>
    ''' Wraps table in a new DataSet and removes the column at index m_FieldNames.Count + 3 when the
    ''' table is wider than that, then writes it through WriteToCsv. Tables.Add requires that table
    ''' not already belong to another DataSet.
    ''' </summary>
    Private Function RewriteOutputFile(ByVal table As DataTable) As Boolean
        Dim isWritten As Boolean = False
        Try
            Dim data As New DataSet
            data.Tables.Add(table)
            If Not data Is Nothing Then
                If data.Tables.Count > 0 Then
                    If data.Tables(0).Columns.Count > m_FieldNames.Count + 3 Then
                        data.Tables(0).Columns.RemoveAt(m_FieldNames.Count + 3)
                    End If
                End If
                isWritten = WriteToCsv(m_OutputFilePath, data)
            End If
        Catch ex As Exception
            isWritten = False
        End Try
        Return isWritten
    End Function

    ''' <summary>
    ''' Runs query against the folder of m_OutputFilePath and returns True when it yields at least
    ''' one row. Any failure, such as a column name the file lacks, returns False. The caller
    ''' therefore treats an unknown key as having no nulls.
    ''' </summary>
    Private Function HasRows(ByVal query As String) As Boolean
        Dim connectionString As String
        Dim adapter As OleDbDataAdapter
        Dim containsRows As Boolean
        Dim table As DataTable = Nothing
        Dim folderPath As String
        Dim unusedText As String
        adapter = Nothing
        containsRows = False
        Try
            folderPath = IO.Path.GetDirectoryName(m_OutputFilePath)
            connectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + folderPath + "\" + ";Extended Properties='text;HDR=Yes'"
            If folderPath.Length > 0 Then
                adapter = New OleDbDataAdapter(query, connectionString)
                table = New DataTable
                adapter.Fill(table)
            End If
            If Not table Is Nothing Then
                If table.Rows.Count > 0 Then
                    containsRows = True
                End If
            End If
        Catch ex As Exception
            containsRows = False
        Finally
            If Not table Is Nothing Then
                table.Dispose()
            End If
            If Not adapter Is Nothing Then
                adapter.Dispose()
            End If
        End Try
        Return containsRows
    End Function

    ''' <summary>
    ''' Shows the rows of m_ComparedData tagged with the target folder: rows found only in the
    ''' target, or whose target version differs from the reference.
    ''' </summary>
    Private Sub ShowAdded_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim outputFileName As String = IO.Path.GetFileName(OutPutFilePath)
        Dim filteredData As New DataSet
        filteredData = ProcessDataSetToFilterData(m_ComparedData, ComparisonType.Added)
        m_ReportGrid.DataSource = filteredData.Tables("FinalResult")
    End Sub

    ''' <summary>
    ''' Builds a self-join over fileName. With keys Owner and Security and Added, the text is SELECT
    ''' REF.* FROM [f] AS REF,(SELECT [Owner],[Security] FROM [f] GROUP BY [Owner],[Security] HAVING
    ''' count([Owner])=1 AND count([Security])=1) AS TGT WHERE REF.[Owner]=TGT.[Owner] AND
    ''' REF.[Security]=TGT.[Security]. Modified uses &gt;1 instead, selecting key sets that occur in
    ''' several rows, one per side.
    ''' </summary>
    Friend Function BuildComparisonQuery(ByVal fileName As String, ByVal comparison As ComparisonType) As String
        Dim keyName As String = [String].Empty
        Dim query As String = [String].Empty
        Try
            If Not (m_PrimaryKeys Is Nothing) Then
                If m_PrimaryKeys.Count > 0 Then
                    query = "SELECT REF.* FROM [" & fileName.ToString & "] AS REF,(SELECT "
                    For Each keyName In m_PrimaryKeys
                        If Not keyName Is Nothing Then
                            query = query & "[" & keyName.ToString & "],"
                        End If
                    Next
                    query = Mid(query, 1, Len(query) - 1)
                    query = query & " FROM [" & fileName.ToString & "] GROUP BY "
                    For Each keyName In m_PrimaryKeys
                        If Not keyName Is Nothing Then
                            query = query & "[" & keyName.ToString & "],"
                        End If
                    Next
                    query = Mid(query, 1, Len(query) - 1)
                    query = query & " HAVING"
                    If comparison = ComparisonType.Added Or comparison = ComparisonType.Deleted Then
                        For Each keyName In m_PrimaryKeys
                            If Not keyName Is Nothing Then
                                query = query & " count([" & keyName.ToString & "])=1 AND"
                            End If
                        Next
                    ElseIf comparison = ComparisonType.Modified Then
                        For Each keyName In m_PrimaryKeys
                            If Not keyName Is Nothing Then
                                query = query & " count([" & keyName.ToString & "])>1 AND"
                            End If
                        Next
                    End If
                    ' Removes the trailing " AND" (four characters) left by the HAVING loop; the
                    ' same trim follows the WHERE loop below.
                    query = Mid(query, 1, Len(query) - 4)
                    query = query & ") AS TGT WHERE"
                    For Each keyName In m_PrimaryKeys
                        If Not keyName Is Nothing Then
                            query = query & " REF.[" & keyName.ToString & "]=TGT.[" & keyName.ToString & "] AND"
                        End If
                    Next
                    query = Mid(query, 1, Len(query) - 4)
                End If
            Else
                query = ""
            End If
        Catch ex As Exception
            query = ""
        End Try
        Return query
    End Function


    ''' <summary>
    ''' Runs query against the folder of OutPutFilePath, replaces data with a fresh DataSet, and
    ''' drops columns past m_FieldNames.Count + 2 from the end. Example: 5 fields expect 7 columns;
    ''' 8 returned gives columnsToRemove 1 and removes index 7. It returns True only when such extra
    ''' columns were found and removed.
    ''' </summary>
    Private Function FillComparisonData(ByRef data As DataSet, ByVal query As String) As Boolean
        Dim columnsToRemove As Long
        Dim connectionString As String
        Dim adapter As New OleDb.OleDbDataAdapter
        Dim isFilled As Boolean = False
        Try
            If OutPutFilePath.Length > 0 Then
                Dim folderPath As String = IO.Path.GetDirectoryName(OutPutFilePath)
                connectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & folderPath & "\" & ";Extended Properties='text;HDR=Yes'"
                If folderPath.Length > 0 And connectionString.Length > 0 Then
                    adapter = New OleDb.OleDbDataAdapter(query, connectionString)
                    If adapter Is Nothing = False Then
                        If Not data Is Nothing Then
                            data.Dispose()
                            data = New DataSet
                        Else
                            data = New DataSet
                        End If
                        adapter.Fill(data)
                        If Not data Is Nothing Then
                            If data.Tables.Count > 0 Then
                                If data.Tables(0).Columns.Count > (m_FieldNames.Count + 2) Then
                                    isFilled = True
                                    columnsToRemove = data.Tables(0).Columns.Count - (m_FieldNames.Count + 2)
                                    Dim totalColumns As Long = data.Tables(0).Columns.Count
                                    Dim index As Integer
                                    ' totalColumns is captured before removal, so each pass
                                    ' removes the current last column: index total-1 first, then
                                    ' total-2.
                                    For index = 1 To columnsToRemove
                                        data.Tables(0).Columns.RemoveAt(totalColumns - index)
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            isFilled = False
        Finally
            If Not adapter Is Nothing Then
                adapter.Dispose()
            End If
        End Try
        Return isFilled
    End Function

    ''' <summary>
    ''' Copies rows of data's first table whose folder column matches one side into a new
    ''' "FinalResult" table with string columns. Added selects the target folder and Deleted the
    ''' reference folder. Any other value leaves the filter empty, and Select with an empty filter
    ''' returns all rows. A new DataSet is returned even after an error.
    ''' </summary>
    Private Function ProcessDataSetToFilterData(ByRef data As DataSet, ByVal comparison As ComparisonType) As DataSet
        Dim filter As String = String.Empty
        Dim filteredData As New DataSet
        Dim selectedRows() As DataRow = Nothing
        Dim selectedFolder As String = String.Empty
        Dim referenceFolder As String = String.Empty
        Dim targetFolder As String = String.Empty
        Dim isFiltered As Boolean = False
        Try
            Select Case comparison
                Case ComparisonType.Added
                    targetFolder = IO.Path.GetDirectoryName(AbsoluteTargetFile)
                    ' Single quotes are doubled so the folder stays one string literal inside the
                    ' DataTable.Select expression.
                    filter = "[" & _FILE_PATH_COLUMN_ALIAS & "]='" & Replace(targetFolder, "'", "''") & "'"
                Case ComparisonType.Deleted
                    referenceFolder = IO.Path.GetDirectoryName(AbsoluteReferenceFile)
                    filter = "[" & _FILE_PATH_COLUMN_ALIAS & "]='" & Replace(referenceFolder, "'", "''") & "'"
            End Select
            selectedRows = data.Tables(0).Select(filter)
            If Not selectedRows Is Nothing Then
                If selectedRows.Length >= 0 Then
                    If Not filteredData.Tables.Contains("FinalResult") Then
                        filteredData.Tables.Add("FinalResult")
                    End If
                    Dim column As DataColumn
                    For Each column In data.Tables(0).Columns
                        If Not filteredData.Tables("FinalResult").Columns.Contains(column.ToString) Then
                            filteredData.Tables("FinalResult").Columns.Add(column.ToString)
                        End If
                    Next
                    Dim row As DataRow
                    For Each row In selectedRows
                        filteredData.Tables("FinalResult").Rows.Add(row.ItemArray)
                        isFiltered = True
                    Next
                End If
            End If
        Catch ex As Exception
            isFiltered = False
            System.Windows.Forms.MessageBox.Show(ex.Message, "ProcessDataSetToFilterData")
        Finally
            If Not (selectedRows Is Nothing) Then
                selectedRows = Nothing
            End If
        End Try
        Return filteredData
    End Function

    Private Sub ShowDeleted_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim outputFileName As String = IO.Path.GetFileName(OutPutFilePath)
        Dim filteredData As New DataSet
        filteredData = ProcessDataSetToFilterData(m_ComparedData, ComparisonType.Deleted)
        m_ReportGrid.DataSource = filteredData.Tables("FinalResult")
    End Sub

    ''' <summary>
    ''' Queries the output file for key sets present on both sides and shows those rows. It then
    ''' marks key headers and highlights the cells that differ. The grid is bound whenever a table
    ''' came back, whatever FillComparisonData returned.
    ''' </summary>
    Private Sub ShowModified_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim outputFileName As String = IO.Path.GetFileName(OutPutFilePath)
        Dim query As String = BuildComparisonQuery(outputFileName, ComparisonType.Modified)
        FillComparisonData(m_ModifiedData, query)
        Dim resultData As New DataSet
        If m_ModifiedData Is Nothing OrElse m_ModifiedData.Tables.Count = 0 Then
            Exit Sub
        End If
        m_ReportGrid.DataSource = m_ModifiedData.Tables(0)
        HighlightPrimaryKeys(m_ReportGrid, m_PrimaryKeys)
        HighlightModifiedValues(m_ReportGrid)
    End Sub

    ''' <summary>
    ''' Appends "**" to the header text of each grid column whose Name matches a key, ignoring case.
    ''' Calling it again on the same grid appends a second "**". Errors are ignored.
    ''' </summary>
    Public Sub HighlightPrimaryKeys(ByVal dgReportData As DataGridView, ByVal UniqueKeyList As List(Of String))
        Try
            For ColIndex As Integer = 0 To dgReportData.ColumnCount - 1
                For KeyIndex As Integer = 0 To UniqueKeyList.Count - 1
                    If dgReportData.Columns(ColIndex).Name.ToLower = UniqueKeyList(KeyIndex).ToLower Then
                        dgReportData.Columns(ColIndex).HeaderText = dgReportData.Columns(ColIndex).HeaderText & "**"
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Compares rows in grid order in pairs, each even-indexed row against the next. Columns 0 and
    ''' 1, the source folder and date, are skipped because they differ between the two sides.
    ''' Differing cells in both rows turn red, bold and underlined. With 5 rows, pairs (0,1) and
    ''' (2,3) are compared and row 4 is not. It returns True when the grid has rows and no error
    ''' occurs.
    ''' </summary>
    Public Function HighlightModifiedValues(ByVal dgReportData As DataGridView) As Boolean
        Dim cellIndex As Integer
        Dim highlightRow1 As Boolean
        Dim NoOfKeys As Integer
        Dim ReturnValue As Boolean = False
        'Complete the work in 3 loops.
        Try
            If dgReportData.Rows.Count > 0 Then
                'Loop 1: Replace null cell values with empty strings
                For Index As Long = 0 To dgReportData.Rows.Count - 1
                    ' DBNull cells become empty strings first, so the comparison in the next loop
                    ' compares strings rather than DBNull values.
                    For cellIndex = 2 To dgReportData.ColumnCount - 1
                        If IsDBNull(dgReportData.Rows(Index).Cells(cellIndex).Value) Then
                            dgReportData.Rows(Index).Cells(cellIndex).Value = ""
                        End If
                    Next

                Next

                'Loop 2: Highlight modified values for each pair of rows
                For Index As Long = 0 To dgReportData.Rows.Count - 2 Step 2
                    For cellIndex = 2 To dgReportData.ColumnCount - 1
                        ' Only cells from column 2 onward are compared, the data fields after the
                        ' two alias columns.
                        If dgReportData.Rows(Index).Cells(cellIndex).Value <> dgReportData.Rows(Index + 1).Cells(cellIndex).Value Then
                            dgReportData.Rows(Index).Cells(cellIndex).Style.ForeColor = Color.Red
                            dgReportData.Rows(Index + 1).Cells(cellIndex).Style.ForeColor = Color.Red
                            dgReportData.Rows(Index).Cells(cellIndex).Style.Font = New Font(dgReportData.DefaultCellStyle.Font, FontStyle.Bold Or FontStyle.Underline)
                            dgReportData.Rows(Index + 1).Cells(cellIndex).Style.Font = New Font(dgReportData.DefaultCellStyle.Font, FontStyle.Bold Or FontStyle.Underline)
                        End If
                    Next
                Next

                'Loop 3: Separate the each row with alternative color
                NoOfKeys = 0
                ' Rows alternate light gray and white one row at a time, starting with gray
                ' because highlightRow1 starts False.
                For Index As Long = 0 To dgReportData.Rows.Count - 1
                    If highlightRow1 = True Then
                        'clear the highlighted color
                        dgReportData.Rows(Index).DefaultCellStyle.BackColor = Color.White
                        highlightRow1 = False
                    Else
                        'highlight the row
                        dgReportData.Rows(Index).DefaultCellStyle.BackColor = Color.LightGray
                        highlightRow1 = True
                    End If
                Next
                dgReportData.Refresh()
                ReturnValue = True
            End If
        Catch ex As Exception
            ReturnValue = False
        End Try
        Return ReturnValue
    End Function


    Private Sub Highlight_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        HighlightModifiedValues(m_ReportGrid)
    End Sub

    ''' <summary>
    ''' Adds a frozen button column at display position 0 whose buttons all show the column's Text,
    ''' because UseColumnTextForButtonValue is set.
    ''' </summary>
    Public Sub AddButtonColumn()
        Dim AcolumnButton As New DataGridViewButtonColumn()
        Try
            With AcolumnButton
                .HeaderText = "Click here"
                .DisplayIndex = 0
                .Frozen = True
                .UseColumnTextForButtonValue = True
                .Text = "Click here to enable"
            End With
            'attach the button column into the datagrid view.
            m_ReportGrid.Columns.Add(AcolumnButton)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "Add Button Column")
        End Try
    End Sub

    Public Sub Disablebutton(ByVal rowindex As Integer)
        Dim col1 As DataGridViewColumn
        For Each col1 In m_ReportGrid.Columns
            System.Windows.Forms.MessageBox.Show(col1.GetType.ToString)
        Next
    End Sub


    ''' <summary>
    ''' Late-bound: source must expose ComparedDataset with a "Modified" table. Rows whose folder
    ''' equals the reference folder go to the reference outputs, all others to the compared outputs.
    ''' Each value is followed by the separator, so Split leaves one empty trailing element: values
    ''' a and b give a&lt;sep&gt;b&lt;sep&gt;, which splits into {a, b, ""}. row(2) is the first
    ''' data field after the two alias columns.
    ''' </summary>
    Private Sub GetModifiedValues(ByVal propertyName As String, ByRef referenceValues() As String, ByRef comparedValues() As String, ByRef referenceItems() As String, ByVal comparedItems() As String, ByVal source As Object)
        Dim referenceText As String = String.Empty
        Dim comparedText As String = String.Empty
        Dim referenceItemText As String = String.Empty
        Dim comparedItemText As String = String.Empty
        Dim row As DataRow
        Try
            If Not (source Is Nothing) Then
                If source.ComparedDataset.Tables.Count > 0 Then
                    If source.ComparedDataset.Tables("Modified").Rows.Count > 0 Then
                        For Each row In source.ComparedDataset.Tables("Modified").Rows
                            If row.Item(_FILE_PATH_COLUMN_ALIAS) = IO.Path.GetDirectoryName(AbsoluteReferenceFile) Then
                                referenceText = referenceText & row(propertyName) & SPLIT_CHARACTER
                                referenceItemText = referenceItemText & row(2).ToString & SPLIT_CHARACTER
                            Else
                                comparedText = comparedText & row(propertyName) & SPLIT_CHARACTER
                                comparedItemText = comparedItemText & row(2).ToString & SPLIT_CHARACTER
                            End If
                        Next
                        referenceValues = Split(referenceText, SPLIT_CHARACTER)
                        comparedValues = Split(comparedText, SPLIT_CHARACTER)
                        referenceItems = Split(referenceItemText, SPLIT_CHARACTER)
                        comparedItems = Split(comparedItemText, SPLIT_CHARACTER)
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub AddModifiedRows(ByVal propertyName As String, ByVal source As Object, ByVal resultTable As DataTable)
        Dim referenceValues() As String = Nothing
        Dim comparedValues() As String = Nothing
        Dim referenceItems() As String = Nothing
        Dim comparedItems() As String = Nothing
        Dim index As Integer
        Dim newRow As DataRow
        Try
            GetModifiedValues(propertyName, referenceValues, comparedValues, referenceItems, comparedItems, source)
            ' Length - 2 skips the empty trailing element left by the split. comparedValues and
            ' referenceItems are read at the same index, so an index they lack raises an
            ' exception; the catch ends the loop, and rows added so far stay.
            For index = 0 To referenceValues.Length - 2
                newRow = Nothing
                newRow = resultTable.NewRow()
                newRow.Item("Properties") = propertyName
                If referenceValues(index) <> "" Then
                    newRow.Item("Reference" & Space(1) & CompareResource) = referenceValues(index)
                End If
                If comparedValues(index) <> "" Then
                    newRow.Item("Compared" & Space(1) & CompareResource) = comparedValues(index)
                End If
                If referenceItems(index) <> "" Then
                    newRow.Item(CompareResource & "(s)") = referenceItems(index)
                End If
                resultTable.Rows.Add(newRow)

            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds one row per reference value of propertyName, placing the reference and compared
    ''' values side by side. The column names built from CompareResource must already exist in
    ''' resultTable.
    ''' </summary>
    Private Sub AddPropertyRows(ByVal propertyName As String, ByVal source As Object, ByVal resultTable As DataTable)
        Dim referenceValues() As String = Nothing
        Dim comparedValues() As String = Nothing
        Dim index As Integer
        Dim newRow As DataRow
        Try
            GetPropertyValues(propertyName, referenceValues, comparedValues, source)
            For index = 0 To referenceValues.Length - 2
                newRow = Nothing
                newRow = resultTable.NewRow()
                newRow.Item("Properties") = propertyName
                If referenceValues(index) <> "" Then
                    newRow.Item("Reference" & Space(1) & CompareResource) = referenceValues(index)
                End If
                If comparedValues(index) <> "" Then
                    newRow.Item("Compared" & Space(1) & CompareResource) = comparedValues(index)
                End If
                resultTable.Rows.Add(newRow)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Removes the "CUSTOM" table from both settings XML files and saves them. When
    ''' ComparedFilesList.xml and the Results folder both exist, it deletes that list and every file
    ''' in Results permanently, without the recycle bin. Errors are ignored.
    ''' </summary>
    Public Sub Removetable(ByVal ApplicationDataPath As String)
        Dim comparisonSettings As New DataSet
        Dim applicationSettings As New DataSet
        Dim outputFile As String
        Try
            If IO.File.Exists(ApplicationDataPath & "\" & "ComparisonSettings.xml") Then
                comparisonSettings.ReadXml(ApplicationDataPath & "\" & "ComparisonSettings.xml")
                If comparisonSettings.Tables.Contains("CUSTOM") Then
                    comparisonSettings.Tables.Remove("CUSTOM")
                End If
                comparisonSettings.WriteXml(ApplicationDataPath & "\" & "ComparisonSettings.xml")
            End If

            If (IO.File.Exists(ApplicationDataPath & "\" & "applicationsettings.xml")) Then
                applicationSettings.ReadXml(ApplicationDataPath & "\" & "applicationsettings.xml")
                If applicationSettings.Tables.Contains("CUSTOM") Then
                    applicationSettings.Tables.Remove("CUSTOM")
                End If
                applicationSettings.WriteXml(ApplicationDataPath & "\" & "applicationsettings.xml")
            End If
            If IO.File.Exists(ApplicationDataPath & "\" & "ComparedFilesList.xml") AndAlso IO.Directory.Exists(ApplicationDataPath & "\" & _OUTPUT_FILE_FOLDER_NAME) Then
                IO.File.Delete(ApplicationDataPath & "\" & "ComparedFilesList.xml")
                For Each outputFile In My.Computer.FileSystem.GetFiles(ApplicationDataPath & "\" & _OUTPUT_FILE_FOLDER_NAME)
                    My.Computer.FileSystem.DeleteFile(outputFile, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)

                Next
            End If
        Catch ex As Exception
        Finally
            comparisonSettings.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Saves one report definition under a table named after Productname in both settings files,
    ''' after making sure the files exist and recording Productname as the last used product. With
    ''' two keys the comparison table gets No_Of_Lines_To_Be_Removed, Report, Key1 and Key2. The
    ''' tables have no primary key, so Merge appends another row on each call, even for a report
    ''' already recorded.
    ''' </summary>
    Public Sub SetReportInfo(ByVal Lines_To_Remove As Long, ByVal Reportname As String, ByVal primarykey As List(Of String), ByVal Appdatapath As String, Optional ByVal Productname As String = "CUSTOM", Optional ByVal RootNodeName As String = "User-Defined", Optional ByVal subNodeName As String = "Custom Reports")
        Dim comparisonSettings As New DataSet
        Dim applicationSettings As New DataSet
        Dim comparisonTable As New DataTable
        Dim applicationTable As New DataTable
        Dim keyIndex As Long
        Try
            InitializeComparisonSettingsFile(Appdatapath)

            SetProductName(Productname, Appdatapath)
            If IO.File.Exists(Appdatapath & "\" & "ComparisonSettings.xml") Then
                comparisonSettings.ReadXml(Appdatapath & "\" & "ComparisonSettings.xml")
                comparisonTable.Clear()
                comparisonTable.TableName = Productname
                comparisonTable.Columns.Add("No_Of_Lines_To_Be_Removed")
                comparisonTable.Columns.Add("Report")
                For keyIndex = 1 To primarykey.Count
                    comparisonTable.Columns.Add("Key" & keyIndex)
                Next

                comparisonTable.Rows.Add()
                comparisonTable.Rows(comparisonTable.Rows.Count - 1).Item(0) = Lines_To_Remove
                comparisonTable.Rows(comparisonTable.Rows.Count - 1).Item(1) = Reportname
                Dim columnIndex As Integer = 2
                For Each keyName As String In primarykey
                    comparisonTable.Rows(comparisonTable.Rows.Count - 1).Item(columnIndex) = keyName.ToString
                    columnIndex = columnIndex + 1
                    ' The loop stops once every key has a cell. With 2 keys, columnIndex reaches 4
                    ' after the second key and the loop exits.
                    If columnIndex = primarykey.Count + 2 Then
                        Exit For
                    End If
                Next
                ' A new product table is added whole; an existing one takes the new row by Merge,
                ' which also adds any Key columns it lacked.
                If Not comparisonSettings.Tables.Contains(comparisonTable.TableName) Then
                    comparisonSettings.Tables.Add(comparisonTable)
                Else
                    comparisonSettings.Tables(comparisonTable.TableName).Merge(comparisonTable)
                End If

                comparisonSettings.WriteXml(Appdatapath & "\" & "ComparisonSettings.xml")
            End If

            If (IO.File.Exists(Appdatapath & "\" & "applicationsettings.xml")) Then
                applicationSettings.ReadXml(Appdatapath & "\" & "applicationsettings.xml")
                applicationTable.Clear()
                applicationTable.TableName = Productname
                applicationTable.Columns.Add("No_Of_Lines_To_Be_Removed")
                applicationTable.Columns.Add("RootCategory")
                applicationTable.Columns.Add("Category")
                applicationTable.Columns.Add("Report")
                For keyIndex = 1 To primarykey.Count
                    applicationTable.Columns.Add("Key" & keyIndex)
                Next
                applicationTable.Rows.Add()
                applicationTable.Rows(comparisonTable.Rows.Count - 1).Item(0) = Lines_To_Remove
                applicationTable.Rows(comparisonTable.Rows.Count - 1).Item(1) = RootNodeName
                applicationTable.Rows(comparisonTable.Rows.Count - 1).Item(2) = subNodeName
                applicationTable.Rows(comparisonTable.Rows.Count - 1).Item(3) = Reportname
                Dim columnIndex As Integer = 4
                For Each keyName As String In primarykey
                    applicationTable.Rows(applicationTable.Rows.Count - 1).Item(columnIndex) = keyName.ToString
                    columnIndex = columnIndex + 1
                    If columnIndex = primarykey.Count + 4 Then
                        Exit For
                    End If
                Next
                If Not applicationSettings.Tables.Contains(applicationTable.TableName) Then
                    applicationSettings.Tables.Add(applicationTable)
                Else
                    applicationSettings.Tables(applicationTable.TableName).Merge(applicationTable)
                End If

                applicationSettings.WriteXml(Appdatapath & "\" & "applicationsettings.xml")
            End If

        Catch ex As Exception
        Finally
            comparisonSettings.Dispose()
            applicationSettings.Dispose()
            comparisonTable.Dispose()
            applicationTable.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Creates missing settings files without touching existing ones. A new applicationsettings.xml
    ''' is given a Product table whose LastusedProduct is "CUSTOM" and a LastUsedFolder table whose
    ''' Folder is "Desktop". SetProductName depends on that Product row existing.
    ''' </summary>
    Public Sub InitializeComparisonSettingsFile(ByVal ApplicationDataPath As String)
        Dim applicationSettings As New DataSet
        Dim comparisonSettings As New DataSet
        Try
            If Not IO.File.Exists(IO.Path.Combine(ApplicationDataPath, "ComparisonSettings.xml")) Then
                comparisonSettings.WriteXml(IO.Path.Combine(ApplicationDataPath, "ComparisonSettings.xml"))
            End If
            If Not IO.File.Exists(IO.Path.Combine(ApplicationDataPath, "applicationsettings.xml")) Then
                applicationSettings.WriteXml(IO.Path.Combine(ApplicationDataPath, "applicationsettings.xml"))
                ' The empty file is written first and then read back, so the tables are added to a
                ' DataSet loaded from disk before everything is saved again.
                applicationSettings = Nothing
                Dim settings As New DataSet
                settings.ReadXml(IO.Path.Combine(ApplicationDataPath, "applicationsettings.xml"))
                If Not settings.Tables.Contains("Product") Then
                    settings.Tables.Add("Product")
                End If
                If Not settings.Tables.Contains("LastUsedFolder") Then
                    settings.Tables.Add("LastUsedFolder")
                End If
                If Not settings.Tables("Product").Columns.Contains("LastusedProduct") Then
                    settings.Tables("Product").Columns.Add("LastusedProduct")
                End If
                Dim productRow As DataRow = settings.Tables("Product").NewRow()
                productRow.Item("LastusedProduct") = "CUSTOM"
                settings.Tables("Product").Rows.Add(productRow)
                productRow = Nothing
                If Not settings.Tables("LastUsedFolder").Columns.Contains("Folder") Then
                    settings.Tables("LastUsedFolder").Columns.Add("Folder")
                End If
                Dim folderRow As DataRow = settings.Tables("LastUsedFolder").NewRow()
                folderRow.Item("Folder") = "Desktop"
                settings.Tables("LastUsedFolder").Rows.Add(folderRow)
                folderRow = Nothing
                settings.AcceptChanges()
                settings.WriteXml(IO.Path.Combine(ApplicationDataPath, "applicationsettings.xml"))
                settings = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes both working files. Both deletes share one Try, so if the first fails the second is
    ''' skipped. Errors are ignored.
    ''' </summary>
    Private Sub DeleteProcessedFiles()
        Try
            File.Delete(m_ProcessedReferenceFile)
            File.Delete(m_ProcessedComparedFile)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Saves the first cell of the Product table's first row into m_PastProduct, then overwrites
    ''' that cell with product and saves the file. Without that table, column or row, nothing is
    ''' written and the error is ignored.
    ''' </summary>
    Public Sub SetProductName(ByVal product As String, ByVal appdatapath As String)
        Dim settings As New DataSet
        Try
            If File.Exists(System.IO.Path.Combine(appdatapath, "applicationsettings.xml")) Then
                settings.ReadXml(System.IO.Path.Combine(appdatapath, "applicationsettings.xml"))
                If settings.Tables.Contains("Product") Then
                    If settings.Tables("product").Columns.Contains("LastusedProduct") Then
                        m_PastProduct = settings.Tables("Product").Rows(0).Item(0).ToString
                        settings.Tables("Product").Rows(0).Item(0) = product
                        settings.WriteXml(System.IO.Path.Combine(appdatapath, "applicationsettings.xml"))

                    End If

                End If
            End If
        Catch ex As Exception

        Finally
            settings.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Builds a table with one row per property per reference row of m_ComparisonResult "Modified",
    ''' with Properties, item, Reference and Compared columns. The two alias columns and "Web Site
    ''' Name" are not listed as properties. resultTable must be passed in, because it is cleared and
    ''' merged at the end. The wait cursor is restored in Finally.
    ''' </summary>
    Private Sub BuildModifiedTable(Optional ByRef resultTable As DataTable = Nothing)
        Cursor.Current = Cursors.WaitCursor
        Dim modifiedTable As New DataTable
        Dim propertyNames As New List(Of String)
        Dim column As DataColumn

        Try
            If Not modifiedTable.Columns.Contains("Properties") Then
                modifiedTable.Columns.Add("Properties")
            End If
            If Not modifiedTable.Columns.Contains(ComparedResource & "(s)") Then
                modifiedTable.Columns.Add(ComparedResource & "(s)")
            End If
            If Not modifiedTable.Columns.Contains("Reference" & Space(1) & ComparedResource) Then
                modifiedTable.Columns.Add("Reference" & Space(1) & ComparedResource)
            End If
            If Not modifiedTable.Columns.Contains("Compared" & Space(1) & ComparedResource) Then
                modifiedTable.Columns.Add("Compared" & Space(1) & ComparedResource)
            End If

            If m_ComparisonResult.Tables.Count > 0 Then
                If m_ComparisonResult.Tables("Modified").Rows.Count > 0 Then
                    If m_ComparisonResult.Tables("Modified").Columns.Count > 0 Then
                        For Each column In m_ComparisonResult.Tables("Modified").Columns
                            If Not propertyNames.Contains(column.ToString) And column.ToString <> _FILE_PATH_COLUMN_ALIAS And column.ToString <> _FOLDER_DATE_COLUMN_ALIAS And column.ToString <> "Web Site Name" Then
                                propertyNames.Add(column.ToString)
                            End If
                        Next
                        For Each propertyName As String In propertyNames
                            ' Resolves to the list-based overload, which reads m_ComparisonResult
                            ' rather than a late-bound source.
                            AddModifiedRows(propertyName, modifiedTable)
                        Next
                        resultTable.Clear()
                        resultTable.Merge(modifiedTable)
                    End If
                End If
            End If
        Catch ex As Exception
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Adds one row per reference value, with the matching compared value and item label at the
    ''' same index. A compared list shorter than the reference list raises an exception; the catch
    ''' ends the loop and keeps the rows already added.
    ''' </summary>
    Private Sub AddModifiedRows(ByVal propertyName As String, ByVal resultTable As DataTable)
        Dim referenceValues As New List(Of String)
        Dim comparedValues As New List(Of String)
        Dim referenceItems As New List(Of String)
        Dim comparedItems As New List(Of String)
        Dim index As Integer
        Dim newRow As DataRow
        Try
            GetModifiedValues(propertyName, referenceValues, comparedValues, referenceItems, comparedItems)
            For index = 0 To referenceValues.Count - 1
                newRow = Nothing
                newRow = resultTable.NewRow()
                newRow.Item("Properties") = propertyName
                If Not String.IsNullOrEmpty(referenceValues(index)) Then
                    newRow.Item("Reference" & Space(1) & ComparedResource) = referenceValues(index)
                End If
                If Not String.IsNullOrEmpty(comparedValues(index)) Then
                    newRow.Item("Compared" & Space(1) & ComparedResource) = comparedValues(index)
                End If

                If referenceItems(index) <> "" Then
                    newRow.Item(ComparedResource & "(s)") = referenceItems(index)
                End If
                resultTable.Rows.Add(newRow)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills lists from m_ComparisonResult "Modified", split by whether the folder column equals
    ''' the reference folder. ToString turns DBNull into an empty string, which the callers skip
    ''' with IsNullOrEmpty. Unlike the split-string versions, no trailing empty entry is produced,
    ''' so callers loop to Count - 1. All four lists must already exist, because they are cleared
    ''' first.
    ''' </summary>
    Private Sub GetModifiedValues(ByVal propertyName As String, ByRef referenceValues As List(Of String), ByRef comparedValues As List(Of String), ByRef referenceItems As List(Of String), ByVal comparedItems As List(Of String))
        Dim row As DataRow
        Try
            referenceValues.Clear()
            referenceItems.Clear()
            comparedValues.Clear()
            comparedItems.Clear()
            If m_ComparisonResult.Tables.Count > 0 Then
                If m_ComparisonResult.Tables("Modified").Rows.Count > 0 Then
                    For Each row In m_ComparisonResult.Tables("Modified").Rows
                        If row.Item(_FILE_PATH_COLUMN_ALIAS) = IO.Path.GetDirectoryName(AbsoluteReferenceFile) Then
                            referenceValues.Add(row(propertyName).ToString)
                            referenceItems.Add(row(2).ToString)
                        Else
                            comparedValues.Add(row(propertyName).ToString)
                            comparedItems.Add(row(2).ToString)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Array form of GetModifiedValues over m_ComparisonResult. Each value is followed by the
    ''' separator, so every resulting array ends with one empty element.
    ''' </summary>
    Private Sub SplitModifiedValues(ByVal propertyName As String, ByRef referenceValues() As String, ByRef comparedValues() As String, ByRef referenceItems() As String, ByVal comparedItems() As String)
        Dim referenceText As String = String.Empty
        Dim comparedText As String = String.Empty
        Dim referenceItemText As String = String.Empty
        Dim comparedItemText As String = String.Empty
        Dim row As DataRow
        Try
            If m_ComparisonResult.Tables.Count > 0 Then
                If m_ComparisonResult.Tables("Modified").Rows.Count > 0 Then
                    For Each row In m_ComparisonResult.Tables("Modified").Rows
                        If row.Item(_FILE_PATH_COLUMN_ALIAS) = IO.Path.GetDirectoryName(AbsoluteReferenceFile) Then
                            referenceText = referenceText & row(propertyName) & SPLIT_CHARACTER
                            referenceItemText = referenceItemText & row(2).ToString & SPLIT_CHARACTER
                        Else
                            comparedText = comparedText & row(propertyName) & SPLIT_CHARACTER
                            comparedItemText = comparedItemText & row(2).ToString & SPLIT_CHARACTER
                        End If
                    Next
                    referenceValues = Split(referenceText, SPLIT_CHARACTER)
                    comparedValues = Split(comparedText, SPLIT_CHARACTER)
                    referenceItems = Split(referenceItemText, SPLIT_CHARACTER)
                    comparedItems = Split(comparedItemText, SPLIT_CHARACTER)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Late-bound counterpart of the list-based GetPropertyValues. source must expose
    ''' ComparedDataset with a "Modified" table, and each returned array ends with an empty element
    ''' after Split.
    ''' </summary>
    Private Sub GetPropertyValues(ByVal propertyName As String, ByRef referenceValues() As String, ByRef comparedValues() As String, ByVal source As Object)
        Dim referenceText As String = String.Empty
        Dim comparedText As String = String.Empty
        Dim row As DataRow
        Try
            If Not (source Is Nothing) Then
                If source.ComparedDataset.Tables.Count > 0 Then
                    If source.ComparedDataset.Tables("Modified").Rows.Count > 0 Then
                        For Each row In source.ComparedDataset.Tables("Modified").Rows
                            If row.Item(_FILE_PATH_COLUMN_ALIAS) = IO.Path.GetDirectoryName(AbsoluteReferenceFile) Then
                                referenceText = referenceText & row(propertyName) & SPLIT_CHARACTER
                            Else
                                comparedText = comparedText & row(propertyName) & SPLIT_CHARACTER
                            End If
                        Next
                        referenceValues = Split(referenceText, SPLIT_CHARACTER)
                        comparedValues = Split(comparedText, SPLIT_CHARACTER)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a property table with Properties, Reference and Compared columns from
    ''' m_ComparisonResult "Modified", excluding only the two alias columns. resultTable is cleared
    ''' and merged even when there are no modified rows, so it ends up with just the empty schema.
    ''' </summary>
    Private Sub BuildPropertyTable(Optional ByRef resultTable As DataTable = Nothing)
        Cursor.Current = Cursors.WaitCursor
        Dim propertyTable As New DataTable
        Dim propertyNames As New List(Of String)
        Dim column As DataColumn

        Try
            If Not propertyTable.Columns.Contains("Properties") Then
                propertyTable.Columns.Add("Properties")
            End If
            If Not propertyTable.Columns.Contains("Reference" & Space(1) & ComparedResource) Then
                propertyTable.Columns.Add("Reference" & Space(1) & ComparedResource)
            End If
            If Not propertyTable.Columns.Contains("Compared" & Space(1) & ComparedResource) Then
                propertyTable.Columns.Add("Compared" & Space(1) & ComparedResource)
            End If

            If m_ComparisonResult.Tables.Count > 0 Then
                If m_ComparisonResult.Tables("Modified").Rows.Count > 0 Then
                    If m_ComparisonResult.Tables("Modified").Columns.Count > 0 Then
                        For Each column In m_ComparisonResult.Tables("Modified").Columns
                            If Not propertyNames.Contains(column.ToString) And column.ToString <> _FILE_PATH_COLUMN_ALIAS And column.ToString <> _FOLDER_DATE_COLUMN_ALIAS Then
                                propertyNames.Add(column.ToString)
                            End If
                        Next
                        For Each propertyName As String In propertyNames
                            AddPropertyRows(propertyName, propertyTable)
                        Next
                    End If
                End If
            End If
            resultTable.Clear()
            resultTable.Merge(propertyTable)
        Catch ex As Exception
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Adds one row per reference value of propertyName, with the compared value at the same index.
    ''' A shorter compared list ends the loop through the ignored exception.
    ''' </summary>
    Private Sub AddPropertyRows(ByVal propertyName As String, ByVal resultTable As DataTable)
        Dim referenceValues As New List(Of String)
        Dim comparedValues As New List(Of String)
        Dim index As Integer
        Dim newRow As DataRow
        Try
            GetPropertyValues(propertyName, referenceValues, comparedValues)
            For index = 0 To referenceValues.Count - 1
                newRow = Nothing
                newRow = resultTable.NewRow()
                newRow.Item("Properties") = propertyName
                If Not String.IsNullOrEmpty(referenceValues(index)) Then
                    newRow.Item("Reference" & Space(1) & ComparedResource) = referenceValues(index)
                End If
                If Not String.IsNullOrEmpty(comparedValues(index)) Then
                    newRow.Item("Compared" & Space(1) & ComparedResource) = comparedValues(index)
                End If
                resultTable.Rows.Add(newRow)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Collects the values of propertyName from m_ComparisonResult "Modified" into two lists, split
    ''' by whether the row's folder column equals the reference folder. Both lists are cleared
    ''' first, so they must not be Nothing.
    ''' </summary>
    Private Sub GetPropertyValues(ByVal propertyName As String, ByRef referenceValues As List(Of String), ByRef comparedValues As List(Of String))
        Dim row As DataRow
        Try
            referenceValues.Clear()
            comparedValues.Clear()
            If Not (m_ComparisonResult Is Nothing) Then
                If m_ComparisonResult.Tables.Count > 0 Then
                    If m_ComparisonResult.Tables("Modified").Rows.Count > 0 Then
                        For Each row In m_ComparisonResult.Tables("Modified").Rows
                            If row.Item(_FILE_PATH_COLUMN_ALIAS) = IO.Path.GetDirectoryName(AbsoluteReferenceFile) Then
                                referenceValues.Add(row(propertyName).ToString)
                            Else
                                comparedValues.Add(row(propertyName).ToString)
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the "Added", "Deleted" or "Modified" table of m_ComparisonResult from the output file.
    ''' Added and Deleted keep only their side's rows, while Modified keeps all rows the query
    ''' returns. When the query cannot be built, an empty table with the two alias columns and every
    ''' field is merged instead, so the target table still has its expected columns.
    ''' </summary>
    Private Function ProcessComparison(ByVal comparison As ComparisonType, Optional ByVal filter As String = Nothing) As Boolean
        Dim tableIndex As Integer
        Dim query As String
        Dim result As DataSet = Nothing
        Dim isProcessed As Boolean = False
        Try
            If comparison = ComparisonType.Added Then
                tableIndex = 0
            ElseIf comparison = ComparisonType.Deleted Then
                tableIndex = 1
            ElseIf comparison = ComparisonType.Modified Then
                tableIndex = 2
            End If
            Dim outputFileName As String = IO.Path.GetFileName(m_OutputFilePath)
            query = BuildResultQuery(outputFileName, comparison)
            If Not (query Is Nothing) AndAlso query.Length > 0 Then
                result = New DataSet
                ' FillResultData reports True only when it trimmed extra columns. A result with
                ' exactly the expected width is therefore not merged here.
                If FillResultData(result, query) = True Then
                    If Not (result Is Nothing) Then
                        If result.Tables.Count > 0 Then
                            If result.Tables(0).Rows.Count > 0 Then
                                If FilterResultData(result, comparison) = True Then
                                    MergeResultTable(result.Tables("FinalResult"), tableIndex)
                                    isProcessed = True
                                Else
                                    ' When no row matched the side filter, an emptied copy of the
                                    ' query result is merged, so the target table still receives
                                    ' the columns.
                                    result.Tables(0).Rows.Clear()
                                    MergeResultTable(result.Tables(0), tableIndex)
                                    isProcessed = True
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                Dim emptyTable As DataTable = New DataTable
                Dim index As Integer = 0
                emptyTable.Columns.Add(_FILE_PATH_COLUMN_ALIAS)
                emptyTable.Columns.Add(_FOLDER_DATE_COLUMN_ALIAS)
                For index = 0 To m_FieldNames.Count - 1
                    emptyTable.Columns.Add(m_FieldNames.Item(index))
                Next
                If tableIndex = 0 Then
                    If m_ComparisonResult.Tables.Contains("Added") = False Then
                        m_ComparisonResult.Tables.Add("Added")
                    End If
                    m_ComparisonResult.Tables("Added").Merge(emptyTable)
                ElseIf tableIndex = 1 Then
                    If m_ComparisonResult.Tables.Contains("Deleted") = False Then
                        m_ComparisonResult.Tables.Add("Deleted")
                    End If
                    m_ComparisonResult.Tables("Deleted").Merge(emptyTable)
                ElseIf tableIndex = 2 Then
                    If m_ComparisonResult.Tables.Contains("Modified") = False Then
                        m_ComparisonResult.Tables.Add("Modified")
                    End If
                    m_ComparisonResult.Tables("Modified").Merge(emptyTable)
                End If

            End If
        Catch ex As Exception
            isProcessed = False
        Finally
            Cursor.Current = Cursors.Arrow
            If Not (result Is Nothing) Then
                result.Tables.Clear()
                result = Nothing
            End If
        End Try
        Return isProcessed
    End Function


    ''' <summary>
    ''' Adds a "FinalResult" table to result holding copies of the rows of its first table from one
    ''' side, chosen by the folder column. Modified and other values use an empty filter and copy
    ''' every row. Tables.Add fails if result already has a "FinalResult", so callers pass a fresh
    ''' DataSet. It returns True only when at least one row was copied.
    ''' </summary>
    Private Function FilterResultData(ByRef result As DataSet, ByVal comparison As ComparisonType) As Boolean
        Dim filter As String = String.Empty
        Dim selectedRows() As DataRow = Nothing
        Dim selectedFolder As String = String.Empty
        Dim isFiltered As Boolean = False
        Dim targetFolder As String = String.Empty
        Dim referenceFolder As String
        Try
            Select Case comparison
                Case ComparisonType.Added
                    targetFolder = IO.Path.GetDirectoryName(AbsoluteTargetFile)
                    filter = "[" & _FILE_PATH_COLUMN_ALIAS & "]='" & Replace(targetFolder, "'", "''") & "'"

                Case ComparisonType.Deleted
                    referenceFolder = IO.Path.GetDirectoryName(AbsoluteReferenceFile)
                    filter = "[" & _FILE_PATH_COLUMN_ALIAS & "]='" & Replace(referenceFolder, "'", "''") & "'"
            End Select
            selectedRows = result.Tables(0).Select(filter)
            If Not selectedRows Is Nothing Then
                If selectedRows.Length >= 0 Then
                    result.Tables.Add("FinalResult")
                    Dim column As DataColumn
                    For Each column In result.Tables(0).Columns
                        result.Tables("FinalResult").Columns.Add(column.ToString)
                    Next
                    Dim row As DataRow
                    For Each row In selectedRows
                        result.Tables("FinalResult").Rows.Add(row.ItemArray)
                        isFiltered = True
                    Next
                End If
            End If
        Catch ex As Exception
            isFiltered = False
        Finally
            If Not (selectedRows Is Nothing) Then
                selectedRows = Nothing
            End If
        End Try
        Return isFiltered
    End Function

    Private Sub MergeResultTable(ByVal resultTable As DataTable, ByVal tableIndex As Integer)
        Try
            If Not resultTable Is Nothing Then
                ' Drops the "NoName" column if the text driver produced it, so it is not merged
                ' into m_ComparisonResult.
                If resultTable.Columns.Contains("NoName") Then
                    resultTable.Columns.Remove("NoName")
                End If
            End If
            Select Case tableIndex
                Case 0
                    If m_ComparisonResult.Tables.Contains("Added") Then
                    Else
                        If Not m_ComparisonResult.Tables.Contains("Added") Then
                            m_ComparisonResult.Tables.Add("Added")
                        End If
                    End If
                    m_ComparisonResult.Tables("Added").Merge(resultTable)
                Case 1
                    If Not m_ComparisonResult.Tables.Contains("Deleted") Then
                        m_ComparisonResult.Tables.Add("Deleted")
                    End If
                    m_ComparisonResult.Tables("Deleted").Merge(resultTable)
                Case 2
                    If Not m_ComparisonResult.Tables.Contains("Modified") Then
                        m_ComparisonResult.Tables.Add("Modified")
                    End If
                    ' The Modified table is emptied before each merge and holds only the latest
                    ' result, while Added and Deleted keep building up across calls.
                    m_ComparisonResult.Tables("Modified").Rows.Clear()
                    m_ComparisonResult.Tables("Modified").Merge(resultTable)
            End Select
        Catch ex As Exception
        Finally
            ' Merge has already copied the rows into m_ComparisonResult, so clearing the caller's
            ' table here leaves the stored results intact.
            resultTable.Clear()
            resultTable = Nothing
        End Try
        Return
    End Sub

    ''' <summary>
    ''' Builds the same self-join text as BuildComparisonQuery, grouping fileName on the key columns
    ''' with count = 1 for Added and Deleted and count &gt; 1 for Modified.
    ''' </summary>
    Friend Function BuildResultQuery(ByVal fileName As String, ByVal comparison As ComparisonType) As String
        Dim keyName As String = [String].Empty
        Dim query As String = [String].Empty
        Try
            If Not (m_PrimaryKeys Is Nothing) Then
                If m_PrimaryKeys.Count > 0 Then
                    query = "SELECT REF.* FROM [" & fileName.ToString & "] AS REF,(SELECT "
                    For Each keyName In m_PrimaryKeys
                        If Not keyName Is Nothing Then
                            query = query & "[" & keyName.ToString & "],"
                        End If
                    Next
                    query = Mid(query, 1, Len(query) - 1)
                    query = query & " FROM [" & fileName.ToString & "] GROUP BY "
                    For Each keyName In m_PrimaryKeys
                        If Not keyName Is Nothing Then
                            query = query & "[" & keyName.ToString & "],"
                        End If
                    Next
                    query = Mid(query, 1, Len(query) - 1)
                    query = query & " HAVING"
                    If comparison = ComparisonType.Added Or comparison = ComparisonType.Deleted Then
                        For Each keyName In m_PrimaryKeys
                            If Not keyName Is Nothing Then
                                query = query & " count([" & keyName.ToString & "])=1 AND"
                            End If
                        Next
                    ElseIf comparison = ComparisonType.Modified Then
                        For Each keyName In m_PrimaryKeys
                            If Not keyName Is Nothing Then
                                query = query & " count([" & keyName.ToString & "])>1 AND"
                            End If
                        Next
                    End If
                    query = Mid(query, 1, Len(query) - 4)
                    query = query & ") AS TGT WHERE"
                    For Each keyName In m_PrimaryKeys
                        If Not keyName Is Nothing Then
                            query = query & " REF.[" & keyName.ToString & "]=TGT.[" & keyName.ToString & "] AND"
                        End If
                    Next
                    query = Mid(query, 1, Len(query) - 4)
                End If
            Else
                query = ""
            End If
        Catch ex As Exception
            query = ""
        End Try
        Return query
    End Function

    ''' <summary>
    ''' Same as FillComparisonData but reads m_OutputFilePath directly. It returns True only when
    ''' columns beyond m_FieldNames.Count + 2 were found and removed from the end.
    ''' </summary>
    Private Function FillResultData(ByRef data As DataSet, ByVal query As String) As Boolean
        Dim columnsToRemove As Long
        Dim connectionString As String
        Dim adapter As New OleDb.OleDbDataAdapter
        Dim isFilled As Boolean = False
        Try
            If m_OutputFilePath.Length > 0 Then
                Dim folderPath As String = IO.Path.GetDirectoryName(m_OutputFilePath)
                connectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & folderPath & "\" & ";Extended Properties='text;HDR=Yes'"
                If folderPath.Length > 0 And connectionString.Length > 0 Then
                    adapter = New OleDb.OleDbDataAdapter(query, connectionString)
                    If adapter Is Nothing = False Then
                        If Not data Is Nothing Then
                            data.Dispose()
                            data = New DataSet
                        Else
                            data = New DataSet
                        End If
                        adapter.Fill(data)
                        If Not data Is Nothing Then
                            If data.Tables.Count > 0 Then
                                If data.Tables(0).Columns.Count > (m_FieldNames.Count + 2) Then
                                    isFilled = True
                                    columnsToRemove = data.Tables(0).Columns.Count - (m_FieldNames.Count + 2)
                                    Dim totalColumns As Long = data.Tables(0).Columns.Count
                                    Dim index As Integer
                                    For index = 1 To columnsToRemove
                                        data.Tables(0).Columns.RemoveAt(totalColumns - index)
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            isFilled = False
        Finally
            If Not adapter Is Nothing Then
                adapter.Dispose()
            End If
        End Try
        Return isFilled
    End Function


    ''' <summary>
    ''' Reads the settings file under AppDataPath and selects rows of its first table whose Report
    ''' column equals reportName, doubling single quotes for the Select literal. Each cell of each
    ''' matching row is shown in a message box. Errors are passed to mGlob.WriteToLog with this
    ''' module's name.
    ''' </summary>
    Public Function GetPrimarykeys(ByVal reportName As String) As List(Of String)
        Dim pks As New List(Of String)
        Dim grid As New DataSet
        Dim settingsfile As String
        settingsfile = String.Empty
        Dim rows() As DataRow
        Dim items As Integer
        Try
            settingsfile = IO.Path.Combine(AppDataPath, APPLICATION_SETTINGS_FILE)
            If IO.File.Exists(settingsfile) Then
                grid.ReadXml(settingsfile)
                rows = grid.Tables(0).Select("[Report]='" + Replace(reportName, "'", "''") + "'")
                If rows.Length > 0 Then
                    For Each row As DataRow In rows
                        For items = 0 To row.ItemArray.Length - 1
                            System.Windows.Forms.MessageBox.Show(row(items).ToString)
                        Next
                    Next
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetPrimaryKeys")
        End Try
        Return pks
    End Function


End Module
