' Compares two CSV reports and sorts the rows that differ into Added, Deleted and Modified tables.
' CompareGivenInputs drives the run: each input is copied into a cleaned file under
' ProcessedFiles, the two copies are unioned through the Jet text driver so only rows found in one
' file survive, and that result is written under Results. Null primary-key values are then
' replaced with "-", and FilterData queries the result by primary-key counts to fill
' ComparedDataset. Module-level fields carry paths, keys and report columns from one step to the
' next, so the steps must run in that order.
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Data.OleDb
Imports NTFSSecurityManagementSuiteCommon
Namespace NtfsSecurityReports

Module ComparisonModule


#Region "Variables and Constants"

    'Folder names to be used
    Public Const COMPARE_ALL As String = "Compare all"
    Public Const APP_ROOT_NODE As String = "ArchiveNamesRootNode"
    Public Const APP_SUB_NODE As String = "ArchiveNamesSubNodes"
    Public Const APP_SUB_NODE_FURTHER As String = "ArchiveNamesSubNodes1"

    '-------------------------------------------------------------------------------------------------------------
    Public Const ADDED_RECORDS As String = "Added records"
    Public Const DELETED_RECORDS As String = "Deleted records"
    Public Const MODIFIED_RECORDS As String = "Modified records"
    ''' <summary>
    ''' Table names inside ComparedDataset; FilterData and CollectComparedData create each table on
    ''' first use under these names and merge rows into it.
    ''' </summary>
    Public Const ADDED As String = "Added"
    Public Const DELETED As String = "Deleted"
    Public Const MODIFIED As String = "Modified"
    ''' <summary>
    ''' WriteToCsv writes this text as the only data line when a table has no rows. HasCompareData
    ''' and CollectComparedData test for this exact text, so all three places must agree.
    ''' </summary>
    Public Const NO_DATA_AVAILABLE As String = "No data is available"
    '-------------------------------------------------------------------------------------------------------------

    'Comparision database name
    Public Const COMPARISON_DB As String = "Archive.src"

    'Aliased column names
    Public Const _FILE_PATH_COLUMN_ALIAS As String = "Compared Folder Name"
    ''' <summary>
    ''' Both aliases also appear as literal bracketed names inside the query strings of
    ''' BuildQueryForComparison and CollectComparedDataIntoDataset, so renaming one here alone would
    ''' leave the queries producing columns these constants no longer match.
    ''' </summary>
    Public Const _FOLDER_DATE_COLUMN_ALIAS As String = "Report Date and Time"

    ''' <summary>
    ''' Used as prefixes of the processed file names. The differing prefixes keep the reference and
    ''' target copies apart when both are made within the same second.
    ''' </summary>
    Public Const REF_ID As String = "REF"
    Public Const COMP_ID As String = "TGT"
    Public Const _OUTPUT_FILE_FOLDER_NAME As String = "Results"
    Private Const MODULE_NAME As String = "NTFSSecurityManagementSuite-Main-modComparison"
    Public Const RESOURCE As String = "Shares"
    '-------------------------------------------------------------------------------------------------
    'String variables
    Private _processedReferenceFile As String = String.Empty
    Private _processedComparedFile As String = String.Empty
    ''' <summary>
    ''' Path of the comparison result. WriteToCsv replaces it when the target name is already taken,
    ''' so later readers follow the newest numbered file rather than the first one.
    ''' </summary>
    Private _outputFilePath As String = String.Empty
    Private _appDataPath As String = String.Empty
    Private filterQueryDB As New DataSet
    '-------------------------------------------------------------------------------------------------
    'Listbox and collection 
    Private _lstPrimaryKeys As New List(Of String)
    ''' <summary>
    ''' Column names read from the header of the processed reference file by
    ''' BuildQueryForComparison. WriteComparedFile, ExecuteFilterQueryForResults and FilterData size
    ''' and trim tables by its count, so it only holds meaningful values after that query has been
    ''' built.
    ''' </summary>
    Private _lstReportFields As New List(Of String)
    Private _absoluteReferenceFile As String = String.Empty
    Private _absoluteTargetFile As String = String.Empty
    Private _comparedResource As String = String.Empty
    '-------------------------------------------------------------------------------------------------
    'Dataset to contain compared data
    Public ComparedDataset As New DataSet()
    ''' <summary>
    ''' Grows across calls and nothing in this module clears it; DeleteResultFiles skips entries
    ''' whose file is already gone.
    ''' </summary>
    Private _filesToDeleteList As New List(Of String)

    ''' <summary>
    ''' Result files to be deleted after comparison
    ''' </summary>
    Public Property FilesToDeleteList() As List(Of String)
        Get
            Return _filesToDeleteList
        End Get
        Set(value As List(Of String))
            _filesToDeleteList = value
        End Set
    End Property

    ''' <summary>
    ''' Compared resource
    ''' </summary>
    Public Property ComparedResource() As String
        Get
            Return _comparedResource
        End Get
        Set(value As String)
            _comparedResource = value
        End Set
    End Property

    ''' <summary>
    ''' Reference file path
    ''' </summary>
    Public Property AbsoluteReferenceFile() As String
        Get
            Return _absoluteReferenceFile
        End Get
        Set(value As String)
            _absoluteReferenceFile = value
        End Set
    End Property

    ''' <summary>
    ''' Target file path
    ''' </summary>
    Public Property AbsoluteTargetFile() As String
        Get
            Return _absoluteTargetFile
        End Get
        Set(value As String)
            _absoluteTargetFile = value
        End Set
    End Property

    ''' <summary>
    ''' To hold primary keys mentioned by user
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PrimaryKeys() As List(Of String)
        Get
            Return _lstPrimaryKeys
        End Get
        Set(value As List(Of String))
            _lstPrimaryKeys = value
        End Set
    End Property

    ''' <summary>
    ''' Application data path
    ''' </summary>
    Public Property AppDataPath() As String
        Get
            Return _appDataPath
        End Get
        Set(value As String)
            _appDataPath = value
        End Set
    End Property

    ''' <summary>
    ''' Compared output file path
    ''' </summary>
    Public Property OutPutFilePath() As String
        Get
            Return _outputFilePath
        End Get
        Set(value As String)
            _outputFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' Processed reference file path
    ''' </summary>
    Public Property ProcessedReferenceFile() As String
        Get
            Return _processedReferenceFile
        End Get
        Set(value As String)
            _processedReferenceFile = value
        End Set
    End Property

    ''' <summary>
    ''' Processed target file path
    ''' </summary>
    Public Property ProcessedComparedFile() As String
        Get
            Return _processedComparedFile
        End Get
        Set(value As String)
            _processedComparedFile = value
        End Set
    End Property

    ''' <summary>
    ''' Add a result file to the list of files to be deleted
    ''' </summary>
    ''' <param name="strfilepath"></param>
    ''' <remarks></remarks>
    Public Sub AddResultFiles(ByVal strfilepath As String)
        Try
            ' Duplicates are skipped, so CompareGivenInputs can add the same output path twice,
            ' before and after null substitution, and the file is still listed once.
            If Not _filesToDeleteList.Contains(strfilepath) Then
                _filesToDeleteList.Add(strfilepath)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "AddResultFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Delete the given result files
    ''' </summary>
    ''' <param name="resultfile"></param>
    ''' <remarks></remarks>
    Public Sub DeleteResultFiles(ByVal resultfile As List(Of String))
        Dim strFile As String
        Try
            ' An exception ends the loop and leaves the remaining files in place; the error is
            ' only logged.
            For Each strFile In resultfile
                If File.Exists(strFile) Then
                    File.Delete(strFile)
                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "DeleteResultFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Delete the processed reference and target files
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteProcessedFiles()
        Try
            ' Both paths come from PrepareProcessedFile. An empty or Nothing path makes
            ' File.Exists return False, so nothing is deleted for it.
            If File.Exists(_processedReferenceFile) Then
                File.Delete(_processedReferenceFile)
            End If
            If File.Exists(_processedComparedFile) Then
                File.Delete(_processedComparedFile)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "DeleteProcessedFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Build query for comparison
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function BuildQueryForComparison() As String
        ' Returns an empty string when the reference header yields no field names or any step
        ' throws; PrepareComparedFile treats an empty query as nothing to compare.
        Dim strQuery As String = String.Empty
        Dim strField As String = String.Empty
        Dim strFile1 As String = String.Empty
        Dim strFile2 As String = String.Empty
        Dim strRefTxt As String = "Reference - "
        Dim strTgtTxt As String = "Target - "
        Dim strFileNameRef, strFileNameTgt As String
        Dim strDirectoryRef As String = String.Empty
        Dim strDirectoryTgt As String = String.Empty
        Dim strCreationDateRef As String = String.Empty
        Dim strCreationDateTgt As String = String.Empty
        strFileNameRef = String.Empty
        strFileNameTgt = String.Empty
        Try
            'Get file name and directory for Reference file
            strFileNameRef = strRefTxt + IO.Path.GetFileName(AbsoluteReferenceFile)
            strFileNameTgt = strTgtTxt + IO.Path.GetFileName(AbsoluteTargetFile)
            ' The folders of the original files, not of the processed copies, are tagged onto each
            ' row as Compared Folder Name. CollectComparedDataIntoDataset later tells Added from
            ' Deleted by matching this value against the same folders.
            strDirectoryRef = IO.Path.GetDirectoryName(AbsoluteReferenceFile)
            strDirectoryTgt = IO.Path.GetDirectoryName(AbsoluteTargetFile)
            'Get the report generated dates of both the reference and target file path
            strCreationDateRef = IO.File.GetLastWriteTime(AbsoluteReferenceFile)
            ' The last-write times are converted to text in the current culture and embedded as
            ' string literals, so every row from one file carries the same report time.
            strCreationDateTgt = IO.File.GetLastWriteTime(AbsoluteTargetFile)
            'get the avaialbe columns from reference and target file
            If _lstReportFields IsNot Nothing Then _lstReportFields.Clear()
            ' The field list comes from the reference header alone. The target file must carry
            ' every one of these columns, because TGT.[field] is selected for each of them.
            If _processedReferenceFile.Length <> 0 Then
                GetAvailableFieldNames(ProcessedReferenceFile, _lstReportFields)
            End If
            If _lstReportFields.Count > 0 Then
                ' These names replace the ones built above. The query reads the processed copies,
                ' which sit in one folder, so a single Jet connection can see both as tables.
                strFileNameRef = IO.Path.GetFileName(_processedReferenceFile)
                strFileNameTgt = IO.Path.GetFileName(_processedComparedFile)
                'This query compare all the fields based on primary keys and display the REF and TGT data along with FilePath and FilePath column. There are duplicate records in REF and TGT, because of this we have used Count()=1 to avoid the future mismatch by adding the report date time for REF and TGT
                strQuery = "SELECT MIN([Compared Folder Name]) AS [Compared Folder Name],MIN([Report Date and Time]) AS [Report Date and Time]"
                For Each strField In _lstReportFields
                    strQuery = strQuery + ",[" + strField.ToString + "]"
                Next
                ' Single quotes in the folder path are doubled so the path stays a valid SQL
                ' string literal.
                strQuery = strQuery + " FROM ( " & _
                                    "SELECT '" & Replace(strDirectoryRef, "'", "''") & "' AS [Compared Folder Name],'" & _
                                    strCreationDateRef & "' AS [Report Date and Time]"
                For Each strField In _lstReportFields
                    strQuery = strQuery + ",REF.[" + strField.ToString + "]"
                Next
                strQuery = strQuery + " FROM  [" + strFileNameRef.ToString + "] AS REF UNION ALL " & _
                                    "SELECT '" & Replace(strDirectoryTgt, "'", "''") & "' AS [Compared Folder Name],'" & _
                                        strCreationDateTgt & "' AS [Report Date and Time]"
                For Each strField In _lstReportFields
                    strQuery = strQuery + ",TGT.[" + strField.ToString + "]"

                Next
                ' Grouping uses the report fields only. Folder and date are aggregated with MIN,
                ' so they never split a group, and each surviving single-row group keeps its own
                ' file's tag.
                strQuery = strQuery + " FROM [" + strFileNameTgt.ToString + "] AS TGT) GROUP BY "
                For Each strField In _lstReportFields
                    strQuery = strQuery + "[" + strField.ToString + "],"
                Next
                ' Mid drops the trailing comma left by the loop, e.g. "GROUP BY [F1],[F2],"
                ' becomes "GROUP BY [F1],[F2]".
                strQuery = Mid(strQuery, 1, Len(strQuery) - 1)
                strQuery = strQuery & " HAVING Count(*)=1"
            End If
        Catch ex As Exception
            strQuery = ""
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "BuildQueryForComparison")
        End Try
        Return strQuery
    End Function
    ''' <summary>
    ''' This function collects field names from CSV file
    ''' </summary>
    ''' <param name="strCsvFilePath"></param>
    ''' <param name="outFieldValues"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAvailableFieldNames(ByVal strCsvFilePath As String, ByRef outFieldValues As List(Of String)) As Boolean
        ' Reads only the first record of the CSV and appends its non-empty names to outFieldValues
        ' without clearing the list, so callers clear it first. Returns False when the file is
        ' missing or has no header record.
        Dim strField As String = String.Empty
        Dim blnRetValue As Boolean = False
        Dim currentRow As String() = Nothing
        Dim Filter As String = Nothing
        Try
            If File.Exists(strCsvFilePath) Then
                'create TextFieldParser
                Using csvReader As New TextFieldParser(strCsvFilePath)
                    csvReader.TextFieldType = FieldType.Delimited
                    csvReader.SetDelimiters(",")
                    currentRow = csvReader.ReadFields
                    If currentRow IsNot Nothing AndAlso currentRow.Length > 0 Then
                        If outFieldValues Is Nothing Then outFieldValues = New List(Of String)()
                        For Each strField In currentRow
                            If strField.Length > 0 Then
                                ' Names containing NoName are skipped; CollectComparedData removes
                                ' a column of that name as well, so neither place treats it as a
                                ' report field.
                                If Not strField.Contains("NoName") Then
                                    outFieldValues.Add(strField.ToString())
                                End If
                            End If
                        Next
                        blnRetValue = True
                    End If
                End Using
            End If
        Catch ex As Exception
            blnRetValue = False
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "GetAvailableFieldNames")
        Finally
            If currentRow IsNot Nothing Then currentRow = Nothing
        End Try
        Return blnRetValue
    End Function

    ''' <summary>
    ''' Writes the first table of dsCompared as a quoted CSV, putting a comma after each value, and
    ''' returns True on success. When filePath already exists, it writes to a numbered name beside
    ''' it and records that path in _outputFilePath, so later steps read the newest file.
    ''' </summary>
    Private Function WriteToCsv(ByVal filePath As String, ByVal dsCompared As DataSet) As Boolean
        Dim swReportFile As StreamWriter = Nothing
        Dim dtTable As DataTable = Nothing
        Dim columnCount As Integer = Nothing
        Dim columnIndex As Integer = 0
        Dim rowCount As Integer = 0
        Dim dataColumn As DataColumn = Nothing
        Dim dateTime As DateTime
        Dim blnRetValue As Boolean = False
        Dim dataRow As DataRow = Nothing
        Dim strDataToBeWritten As String = ""
        Try
            If File.Exists(filePath) Then
                ''Create a file if already is exists then create with different name.
                Dim lngIndex As Long = 0
                Dim strModFilePath As String = String.Empty
                Dim strPath As String = String.Empty
                ' Tries name(1).CSV, name(2).CSV and so on until a name is free. For example, with
                ' (stamp).csv and (stamp)(1).CSV already present, the output goes to
                ' (stamp)(2).CSV.
                While (lngIndex >= 0)
                    lngIndex = lngIndex + 1
                    strPath = Path.GetDirectoryName(filePath)

                    strModFilePath = Path.Combine(strPath, Path.GetFileNameWithoutExtension(filePath) & "(" & lngIndex & ")" & ".CSV")
                    If Not File.Exists(strModFilePath) Then
                        filePath = strModFilePath
                        _outputFilePath = filePath
                        Exit While
                    End If
                End While
            End If
            swReportFile = File.CreateText(filePath)
            ' Taking cloumncount from the table
            columnCount = dsCompared.Tables(0).Columns.Count()
            ' rowCount starts at the table's row count and rises once per row written, so it is
            ' zero after the loop only when the table is empty.
            rowCount = dsCompared.Tables(0).Rows.Count()
            With swReportFile
                ''Write the reports header 
                For Each dtTable In dsCompared.Tables
                    For Each dataColumn In dtTable.Columns
                        columnIndex = columnIndex + 1
                        If columnIndex <= columnCount Then
                            .Write(MakeSafeForCsv(dataColumn.ToString) & ",")
                        End If
                    Next
                Next
                columnIndex = 0
                .WriteLine("")
                ''Following code for adding data in the report from selected table.
                For Each dataRow In dsCompared.Tables(0).Rows
                    For Each dataColumn In dsCompared.Tables(0).Columns
                        columnIndex = columnIndex + 1
                        ' A DBNull cell is written as an empty quoted value, so every row keeps
                        ' its column positions.
                        If IsDBNull(dataRow(dataColumn.ToString)) Then
                            strDataToBeWritten = ""
                            .Write(MakeSafeForCsv(strDataToBeWritten) + ",")
                        Else
                            strDataToBeWritten = dataRow.Item(dataColumn.ToString).ToString
                            ' The report date is read from column index 1, so that column must be
                            ' second and hold a value convertible to Date. The formatted text is
                            ' also stored back into the row before it is written.
                            If dataColumn.ToString = _FOLDER_DATE_COLUMN_ALIAS Then
                                dateTime = dataRow.Item(1)
                                dataRow.Item(1) = Format(dateTime, "dddd, MMM d yyyy hh:mm:ss tt")
                                strDataToBeWritten = dataRow.Item(1)
                            End If
                            If columnIndex <= columnCount Then
                                .Write(MakeSafeForCsv(strDataToBeWritten) + ",")
                            End If
                        End If
                    Next
                    rowCount = rowCount + 1
                    .WriteLine("")
                    columnIndex = 0
                Next

                ' An empty result still yields a header plus this marker line, which
                ' HasCompareData reads back as the first data row.
                If rowCount = 0 Then
                    .WriteLine(NO_DATA_AVAILABLE)
                End If
7:              .Close()
                blnRetValue = True
            End With
        Catch ex As Exception
            blnRetValue = False
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "WriteToCsv")
        Finally
            ' Close in Finally covers the exception path; on success the writer has already been
            ' closed inside the With block.
            If swReportFile IsNot Nothing Then swReportFile.Close()
            dtTable = Nothing
        End Try
        Return blnRetValue
    End Function
    ''' <summary>
    ''' Enclose the value in double quotes for the CSV file
    ''' </summary>
    ''' <param name="inputString">Input value</param>
    ''' <returns>Quoted string</returns>
    ''' <remarks></remarks>
    Private Function MakeSafeForCsv(ByVal inputString As Object) As String
        ' Wrapping each value in quotes keeps commas inside a value from being read as separators
        ' when the file is loaded again through the Jet text driver.
        Return """" & inputString.ToString() & """"
    End Function

    ''' <summary>
    ''' To check whether there are any NULL fields in generated CSV file
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ProcessComparedFileForNullValueSubstitution() As Boolean
        ' First collects every primary key that has a null in the current output file, then
        ' rewrites the file once per such key. Returns True when there is no output file, no
        ' configured keys or nothing to substitute.
        Dim dtResultTable As DataTable = Nothing
        Dim oleDbAdapter As OleDbDataAdapter = Nothing

        Dim retValue As Boolean = False
        Dim columns As DataColumnCollection = Nothing
        Dim lstPrimarykeys As List(Of String) = Nothing
        Dim index As Integer
        Dim key As String = Nothing

        Try
            ' Starts True, so the result is False only when an exception occurs or a
            ' DoSubstitution call fails.
            retValue = True
            'Get all the primary keys
            If File.Exists(_outputFilePath) AndAlso (_lstPrimaryKeys IsNot Nothing AndAlso _lstPrimaryKeys.Count > 0) Then
                If GetPrimaryKeysForSubstitution(lstPrimarykeys) Then
                    If lstPrimarykeys IsNot Nothing AndAlso lstPrimarykeys.Count > 0 Then
                        For index = 0 To lstPrimarykeys.Count - 1
                            key = lstPrimarykeys(index)
                            If key IsNot Nothing Then
                                ' Each DoSubstitution reads _outputFilePath afresh, and WriteToCsv
                                ' moves that path to a new numbered file, so each key is applied
                                ' on top of the previous substitution.
                                If Not DoSubstitution(key) Then retValue = False
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            retValue = False
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "ProcessComparedFileForNullVlaueSubstitution")
        End Try
        Return retValue

    End Function
    ''' <summary>
    ''' get the primary keys if they contain Null fields.
    ''' </summary>
    ''' <param name="lstPrimarykeys"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetPrimaryKeysForSubstitution(ByRef lstPrimarykeys As List(Of String)) As Boolean
        ' Runs one "is null" query per configured key against the output file and returns, in
        ' lstPrimarykeys, the keys that matched at least one row. On an exception the list is
        ' emptied and False is returned, which makes the caller skip substitution altogether.
        Dim strUniqueKey As String = Nothing
        Dim strQuery As String = Nothing
        Dim index As Integer
        Dim retValue As Boolean = False
        Try
            'Initializing list
            lstPrimarykeys = New List(Of String)()
            For index = 0 To _lstPrimaryKeys.Count - 1
                strUniqueKey = _lstPrimaryKeys(index)
                If strUniqueKey IsNot Nothing Then
                    'Build query to know if there are any null values default set to null
                    strQuery = BuildQueryForPrimaryKeySubstitution(strUniqueKey)
                    If strQuery.Length > 0 Then
                        'Check for null values against each primary key
                        If ExecuteFilterQueryForSubstitution(strQuery) Then
                            lstPrimarykeys.Add(strUniqueKey)
                        End If
                        strUniqueKey = ""
                    End If
                End If
            Next
            retValue = True
        Catch ex As Exception
            retValue = False
            lstPrimarykeys.Clear()
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "GetPrimaryKeysForSubstitution")
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' Build a query to extract columns with reference of primarykeys
    ''' </summary>
    ''' <param name="primaryKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function BuildQueryForPrimaryKeySubstitution(ByVal primaryKey As String) As String
        ' Example: key Owner with output Results\(stamp).csv gives SELECT * FROM [(stamp).csv]
        ' WHERE [Owner] is null. The folder is not part of the query; the Jet text connection
        ' supplies it.
        Dim strQuery As String
        Dim fileName As String = Nothing
        Try
            fileName = Path.GetFileName(_outputFilePath)
            strQuery = "SELECT * FROM [" & fileName & "] WHERE [" & primaryKey & "] is null"
        Catch ex As Exception
            strQuery = ""
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "BuildQueryForPrimaryKeySubstitution")
        End Try
        Return strQuery
    End Function

    ''' <summary>
    ''' Substitute the NULL values of the primary key with ' - '
    ''' </summary>
    ''' <param name="primaryKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DoSubstitution(primaryKey As String) As Boolean
        ' Loads the whole output file through the Jet text driver, sets every null cell of
        ' primaryKey to "-", and writes the table back through WriteComparedFile. Null keys matter
        ' because standard SQL counts skip nulls and a null never equals another value in a join,
        ' so BuildFilterQuery would leave such rows out. Returns False when the file has no rows.
        Dim dtResultTable As DataTable = Nothing
        Dim oleDbAdapter As OleDbDataAdapter = Nothing
        Dim index As Long
        Dim primaryKeyFolder As String = Nothing
        Dim primaryKeyFile As String = Nothing
        Dim primaryKeyStringConnection As String = Nothing
        Dim sqlQuery As String = Nothing
        Dim retValue As Boolean = False
        Dim dsResult As DataSet = Nothing
        Try
            'creating a connection
            primaryKeyFolder = IO.Path.GetDirectoryName(_outputFilePath)
            primaryKeyFile = IO.Path.GetFileName(_outputFilePath)

            ' For the Jet text driver, Data Source is the folder and each CSV in it is a table
            ' named by its file name. HDR=Yes takes the first line as column names.
            primaryKeyStringConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & primaryKeyFolder & "\;Extended Properties='text;HDR=Yes'"
            'Build query to extract columns with reference of primarykeys
            sqlQuery = "SELECT * FROM [" & primaryKeyFile & "]"
            oleDbAdapter = New OleDbDataAdapter(sqlQuery, primaryKeyStringConnection)
            dtResultTable = New DataTable()
            ''Fil data into table from data apter
            oleDbAdapter.Fill(dtResultTable)
            If dtResultTable IsNot Nothing AndAlso dtResultTable.Rows.Count > 0 Then
                ' When the key is not a column, the table is still rewritten unchanged, which
                ' produces a new numbered output file all the same.
                If dtResultTable.Columns.Contains(primaryKey) Then
                    For index = 0 To dtResultTable.Rows.Count - 1
                        If IsDBNull(dtResultTable.Rows(index)(primaryKey)) Then
                            dtResultTable.Rows(index)(primaryKey) = "-"
                        End If
                    Next
                End If
                retValue = WriteComparedFile(dtResultTable)
            End If

        Catch ex As Exception
            retValue = False
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "DoSubstitution")
        Finally
            If dtResultTable IsNot Nothing Then dtResultTable.Dispose()
            If oleDbAdapter IsNot Nothing Then oleDbAdapter.Dispose()

        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' Write the substituted table to the compared file
    ''' </summary>
    ''' <param name="dtResult"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function WriteComparedFile(ByVal dtResult As DataTable) As Boolean
        ' Puts dtResult into a new DataSet so WriteToCsv can take it. A DataTable belongs to at
        ' most one DataSet, so the table passed in must not already be owned by another.
        Dim dsMain As DataSet = Nothing
        Dim retValue As Boolean = False
        Try
            dsMain = New DataSet()
            dsMain.Tables.Add(dtResult)
            If dsMain IsNot Nothing Then
                ' Removes the column at index report-field count + 3 only when the table is wider
                ' than that. With 4 report fields, an 8-column table loses its last column, index
                ' 7, while a 7-column table is left whole.
                If dsMain.Tables.Count > 0 AndAlso dsMain.Tables(0).Columns.Count > (_lstReportFields.Count + 3) Then
                    dsMain.Tables(0).Columns.RemoveAt(_lstReportFields.Count + 3)
                End If
                retValue = WriteToCsv(_outputFilePath, dsMain)
            End If

        Catch ex As Exception
            retValue = False
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "WriteComparedFile")
        End Try
        Return retValue
    End Function
    ''' <summary>
    ''' Execute the query to check null values in fields
    ''' </summary>
    ''' <param name="strSqlQuery"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExecuteFilterQueryForSubstitution(ByVal strSqlQuery As String) As Boolean
        ' Returns True when the query returns at least one row. Connection errors or a missing
        ' column are logged and reported as False, which simply leaves that key out of
        ' substitution.
        Dim dtResultTable As DataTable = Nothing
        Dim oleDbAdapter As OleDbDataAdapter = Nothing
        Dim retValue As Boolean = False
        Dim strDataSourceFolder As String = Nothing
        Dim strConnection As String = Nothing
        Try
            strDataSourceFolder = IO.Path.GetDirectoryName(_outputFilePath)
            strConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDataSourceFolder & "\;Extended Properties='text;HDR=Yes'"
            ' The connection string is built before the folder is checked. With an empty folder no
            ' query runs, and the result is False.
            If strDataSourceFolder.Length > 0 Then
                oleDbAdapter = New OleDbDataAdapter(strSqlQuery, strConnection)
                dtResultTable = New DataTable()
                oleDbAdapter.Fill(dtResultTable)
            End If
            If dtResultTable IsNot Nothing AndAlso dtResultTable.Rows.Count > 0 Then
                retValue = True
            End If
        Catch ex As Exception
            retValue = False
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "ExecuteFilterQueryForSubstitution")
        Finally
            If dtResultTable IsNot Nothing Then

                dtResultTable.Dispose()
            End If
            If oleDbAdapter IsNot Nothing Then
                oleDbAdapter.Dispose()
            End If
        End Try
        Return retValue
    End Function

#End Region

#Region "Preparing and Comparison of the files"
    ''' <summary>
    ''' Check whether there is data
    ''' </summary>
    ''' <param name="strFilePath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasCompareData(ByVal strFilePath As String) As Boolean
        ' Reads the file through the Jet text driver, taking its first line as the header. Returns
        ' True when at least one data row exists and its first cell is not the no-data marker that
        ' WriteToCsv writes for empty results. A missing file is logged and gives False.
        Dim strConnectionString As String
        Dim dtbAdapter As OleDbDataAdapter = Nothing
        Dim dtsSet As DataSet = Nothing
        Dim strFileNmae As String
        Dim strFolderName As String
        Dim strSql As String
        Dim bHasData As Boolean = False

        Try
            If IO.File.Exists(strFilePath) Then
                strFolderName = IO.Path.GetDirectoryName(strFilePath)
                strFileNmae = IO.Path.GetFileName(strFilePath)
                If (strFolderName.Length > 0 And strFileNmae.Length > 0) Then
                    strConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFolderName & "\;Extended Properties='text;HDR=Yes'"
                    strSql = "SELECT * FROM [" & strFileNmae & "]"
                    dtbAdapter = New OleDbDataAdapter(strSql, strConnectionString)
                    If dtbAdapter IsNot Nothing Then
                        dtsSet = New DataSet()
                        dtbAdapter.Fill(dtsSet)
                        If dtsSet IsNot Nothing AndAlso dtsSet.Tables.Count > 0 AndAlso dtsSet.Tables(0).Rows.Count > 0 Then
                            If Not dtsSet.Tables(0).Rows(0)(0) = NO_DATA_AVAILABLE Then
                                bHasData = True
                            End If
                        End If
                    End If
                End If
            Else
                bHasData = False
                mGlob.WriteToLog(Nothing, "Unable to find the output file.", "NTFSSecurityManagementSuite-Main-modComparison", "HasData")
            End If

        Catch ex As Exception
            bHasData = False
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "HasData")
        Finally
            If dtbAdapter IsNot Nothing Then
                dtbAdapter.Dispose()
            End If
            If dtsSet IsNot Nothing Then
                dtsSet.Dispose()
            End If
        End Try
        Return bHasData
    End Function

    ''' <summary>
    ''' Remove the header informations present in CSV file.
    ''' </summary>
    ''' <param name="strApllicationDataPath">Application Data path</param>
    ''' <param name="strSourceFilePath">Report file path</param>
    ''' <param name="strReportName">Report name</param>
    ''' <param name="strReportID">Reference or target</param>
    ''' <param name="lngLinesToRemove">Total number of lines to remove in the beginning</param>
    ''' <param name="strproductName">Name of the product </param>
    ''' <returns>Path to new processed file.</returns>
    ''' <remarks></remarks>
    Public Function PrepareProcessedFile(ByVal strApllicationDataPath As String, ByVal strSourceFilePath As String, ByVal strReportName As String, ByVal strReportID As String, ByVal lngLinesToRemove As Long, Optional ByVal strproductName As String = Nothing) As String
        ' Copies the source report line by line into a new file named by PrepareProcessedFilePath
        ' and returns that path, or Nothing when the source path is empty. Read or write errors
        ' are logged, and the path computed so far is still returned.
        Dim srReport As StreamReader = Nothing
        Dim srWriteProcessedFile As StreamWriter = Nothing
        Dim strFileLineData As String
        Dim lngLineIndex As Long = 1
        Dim strTargetFilePath As String = Nothing

        Try
            If strSourceFilePath.Length > 0 Then
                ''Prepare a output file path
                strTargetFilePath = PrepareProcessedFilePath(strApllicationDataPath, strSourceFilePath, strReportName, strReportID)
                srReport = New StreamReader(strSourceFilePath)
                srWriteProcessedFile = New StreamWriter(strTargetFilePath)
                Dim commaCount As Integer = 0
                ' commaCount is a running total over all lines read so far and is never reset.
                ' Counting stops for good once the first blank line has been seen.
                Dim isDuplicateBlankLine As Integer = 0
                Dim blnBlankLine As Boolean
                ''Read the content from source file and write into desitation file
                Do
                    Dim chrContent As Char
                    blnBlankLine = False
                    strFileLineData = srReport.ReadLine()
                    ''check whether the line contains any content.
                    If isDuplicateBlankLine = 0 AndAlso Not strFileLineData Is Nothing Then
                        For Each chrContent In strFileLineData
                            If chrContent = "," Then
                                commaCount = commaCount + 1
                            End If
                        Next
                    End If
                    ''Based on comma count validate each line reading from source file.
                    ''If comma count is less then 2 then it is a blank line and we need to remove the line along with duplicate blank line.
                    If commaCount < 2 Then
                        ' Trace for the lines "Title", "", "Run info", "", "A,B,C", "1,2,3":
                        ' "Title" has no comma, and the first "" stops counting at 0. The second
                        ' "" brings the blank count to 2, so "A,B,C" and "1,2,3" are written by
                        ' the branch below, while "Title" and "Run info" are dropped. A file that
                        ' starts with "A,B,C" reaches 2 commas at once and is copied by the Else
                        ' branch instead, minus its empty lines.
                        If strFileLineData = "" Then
                            isDuplicateBlankLine = isDuplicateBlankLine + 1
                        End If
                        ''Write only one blank line in the target file.
                        If isDuplicateBlankLine >= 2 And Not strFileLineData = "" Then
                            srWriteProcessedFile.WriteLine(strFileLineData)
                        End If
                    Else
                        ''Write the content to target file.
                        If lngLineIndex > lngLinesToRemove And Not strFileLineData Is Nothing And Not strFileLineData = "" Then
                            ' Lines whose 1-based index is at most lngLinesToRemove are skipped.
                            ' CompareGivenInputs passes 0, so no line is skipped by index there.
                            srWriteProcessedFile.WriteLine(strFileLineData)
                        End If
                    End If
                    lngLineIndex = lngLineIndex + 1
                Loop While Not strFileLineData Is Nothing
                ' Flushes the writer before Finally closes it; the source file is only ever opened
                ' for reading.
                srWriteProcessedFile.Flush()
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "PrepareProcessedFile")
        Finally
            If srWriteProcessedFile IsNot Nothing Then
                srWriteProcessedFile.Close()
                srWriteProcessedFile.Dispose()
            End If
            If srReport IsNot Nothing Then
                srReport.Close()
                srReport.Dispose()
            End If
        End Try
        Return strTargetFilePath
    End Function

    ''' <summary>
    ''' Prepare output csv file path.
    ''' </summary>
    ''' <param name="strApllicationDataPath">Application data path</param>
    ''' <param name="strSourceFilePath">Source file path</param>
    ''' <param name="strReportName">Name of the report</param>
    ''' <param name="strReportID">Type of the report(Reference or target)</param>
    ''' <returns> Prepared output path.</returns>
    ''' <remarks></remarks>
    Private Function PrepareProcessedFilePath(ByVal strApllicationDataPath As String, ByVal strSourceFilePath As String, ByVal strReportName As String, ByVal strReportID As String) As String

        ' Builds appdata\ProcessedFiles\ID(day-Mon-year h'm's).csv and creates the folder if
        ' needed. Apostrophes separate the time parts because a file name cannot hold colons, and
        ' no part is zero-padded. The same ID within the same second gives the same path, and the
        ' StreamWriter then overwrites that file.
        Dim strOutPutFilePath As String
        Dim strOutPutFolderPath As String
        Dim objDirectory As IO.DirectoryInfo = Nothing
        Dim strOutPutFileNm As String
        Dim strDateTime As Date
        Dim strDate As String = Nothing
        Dim strOnlyDate As String = Nothing
        Dim strOnlyTime As String = Nothing
        Dim strDateTimeName As String = Nothing
        strOutPutFilePath = Nothing
        strOutPutFolderPath = Nothing
        objDirectory = Nothing
        strOutPutFileNm = Nothing
        strDateTime = Nothing

        Try
            If Not (IO.Directory.Exists(strApllicationDataPath & "\ProcessedFiles")) Then
                objDirectory = IO.Directory.CreateDirectory(strApllicationDataPath & "\ProcessedFiles")
            End If
            ''---------------------------------------------------------------------------
            strOnlyDate = ((Now.Day.ToString + "-" & MonthName(Now.Month, True) + "-" & Now.Year.ToString))
            strOnlyTime = ((Now.Hour.ToString + "'" & Now.Minute.ToString + "'" & Now.Second.ToString))
            ''----------------------------------------------------------------------------
            strDateTimeName = strOnlyDate + " " + strOnlyTime

            strOutPutFilePath = strApllicationDataPath & "\ProcessedFiles\" & strReportID & "(" & strDateTimeName & ").csv"
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "PrepareProcessedFilePath")
        Finally
            If objDirectory IsNot Nothing Then objDirectory = Nothing
        End Try
        Return strOutPutFilePath
    End Function

    ''' <summary>
    ''' Compare a reference file with a target file
    ''' </summary>
    ''' <returns>Success Status</returns>
    ''' <remarks></remarks>
    Public Function PrepareComparedFile() As Boolean

        ' Runs the union query from BuildQueryForComparison over both processed files and writes
        ' the result to a fresh timestamped file under Results, storing its path in
        ' OutPutFilePath. Returns False when either processed file is missing, the query is empty,
        ' or the result lacks any configured primary-key column.
        Dim strQuery As String = Nothing
        Dim strConnectionString As String = Nothing
        Dim objDataAdapter As OleDbDataAdapter = Nothing
        Dim dsComparedData As New DataSet()
        Dim retValue As Boolean = False
        Try
            If IO.File.Exists(ProcessedReferenceFile) And IO.File.Exists(ProcessedComparedFile) Then
                'Frame the query to compare array of field values
                strQuery = BuildQueryForComparison()
                If strQuery.Length > 0 Then
                    ' The connection points at the reference copy's folder. The target copy is
                    ' reachable through it only because PrepareProcessedFilePath puts both copies
                    ' under the same ProcessedFiles folder.
                    Dim strFolder As String = IO.Path.GetDirectoryName(ProcessedReferenceFile)
                    strConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFolder & "\;Extended Properties='text;HDR=Yes'"
                    objDataAdapter = New OleDbDataAdapter(strQuery, strConnectionString)
                    If objDataAdapter IsNot Nothing Then
                        'fill the out table with reference file
                        If dsComparedData IsNot Nothing Then
                            dsComparedData.Dispose()
                            dsComparedData = New DataSet()
                        Else
                            dsComparedData = New DataSet()
                        End If
                        objDataAdapter.Fill(dsComparedData, "ComparedData")
                        ' With no configured keys, HasPrimaryKeyFields returns False, so nothing
                        ' is written and OutPutFilePath keeps its earlier value.
                        If dsComparedData IsNot Nothing AndAlso HasPrimaryKeyFields(dsComparedData) Then
                            OutPutFilePath = PrepareOutPutFilePath()
                            retValue = WriteToCsv(OutPutFilePath, dsComparedData)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            retValue = False
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "PrepareComparedFile")
        Finally
            If objDataAdapter IsNot Nothing Then objDataAdapter.Dispose()
            dsComparedData.Dispose()
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' Prepare an output file path.
    ''' </summary>
    ''' <returns>Prepared output file path.</returns>
    ''' <remarks></remarks>
    Private Function PrepareOutPutFilePath() As String
        ' Returns AppDataPath\Results\(timestamp).csv, using the same timestamp pattern as the
        ' processed files. A name clash within the same second is handled later by the numbered
        ' suffix in WriteToCsv.
        Dim strOutPutFilePath As String = Nothing
        Dim objDirectory As IO.DirectoryInfo = Nothing
        Dim strOutPutFileNm As String = Nothing
        Dim strDateTime As Date
        Dim strOnlyDate As String = Nothing
        Dim strOnlyTime As String = Nothing
        Dim strDateTimeName As String = Nothing
        Try
            If Not (IO.Directory.Exists(AppDataPath & "\Results")) Then
                objDirectory = IO.Directory.CreateDirectory(AppDataPath & "\Results")
            End If
            If _processedReferenceFile.Length > 0 Then
                strOutPutFileNm = IO.Path.GetFileNameWithoutExtension(_processedReferenceFile)
            End If
            ''---------------------------------------------------------------------------
            strOnlyDate = ((Now.Day.ToString + "-" & MonthName(Now.Month, True) + "-" & Now.Year.ToString))
            strOnlyTime = ((Now.Hour.ToString + "'" & Now.Minute.ToString + "'" & Now.Second.ToString))
            ''----------------------------------------------------------------------------
            strDateTimeName = strOnlyDate + " " + strOnlyTime
            strOutPutFileNm = Replace(strOutPutFileNm, " ", "")

            strOutPutFilePath = AppDataPath & "\Results\" & "(" & strDateTimeName & ")" & ".csv"
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "PrepareOutPutFilePath")
        Finally
            If objDirectory IsNot Nothing Then objDirectory = Nothing
        End Try
        Return strOutPutFilePath
    End Function
    ''' <summary>
    ''' Fuction to check if primary key field exist or not
    ''' </summary>
    ''' <param name="dsCompared"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function HasPrimaryKeyFields(ByVal dsCompared As DataSet) As Boolean
        ' An empty key list leaves the result False, which stops PrepareComparedFile from writing
        ' any output.
        Dim key As String = Nothing
        Dim retValue As Boolean = False
        Dim index As Integer
        Try
            If dsCompared IsNot Nothing AndAlso dsCompared.Tables.Count > 0 AndAlso dsCompared.Tables(0).Columns.Count > 0 Then
                For index = 0 To _lstPrimaryKeys.Count - 1
                    key = _lstPrimaryKeys(index)
                    If key IsNot Nothing Then
                        ' The loop stops at the first missing key, so True means every
                        ' non-Nothing key is present.
                        retValue = dsCompared.Tables(0).Columns.Contains(key)
                        If Not retValue Then Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            retValue = False
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "HasPrimaryKeyFields")
        End Try
        Return retValue
    End Function
    ''' <summary>
    ''' Highlight the modified values
    ''' </summary>
    ''' <param name="dgReportData">Result datagrid view body</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HighlightModifiedValues(ByVal dgReportData As DataGridView) As Boolean
        ' Takes the grid rows in adjacent pairs (0 with 1, 2 with 3, and so on) and compares them
        ' from column 2 onward, skipping the first two columns. Differing cells in both rows of a
        ' pair turn red, bold and underlined, and then the row backgrounds alternate. Returns
        ' False for an empty grid.
        Dim iColumnIndex As Integer
        Dim retValue As Boolean = False
        Dim blnChange As Boolean
        Dim iRowIndex As Long
        Dim iColumnCount As Integer
        Try

            If dgReportData.Rows.Count > 0 Then
                'Initially, mark the missing fields
                For iRowIndex = 0 To dgReportData.Rows.Count - 1
                    ' DBNull cells become empty strings first, so the pairwise <> comparison below
                    ' always compares text with text.
                    For iColumnIndex = 2 To dgReportData.ColumnCount - 1
                        If IsDBNull(dgReportData.Rows(iRowIndex).Cells(iColumnIndex).Value) Then dgReportData.Rows(iRowIndex).Cells(iColumnIndex).Value = ""
                    Next
                Next
                'Second, check for modified fields
                For iRowIndex = 0 To dgReportData.Rows.Count - 2 Step 2
                    For iColumnIndex = 2 To dgReportData.ColumnCount - 1
                        If dgReportData.Rows(iRowIndex).Cells(iColumnIndex).Value <> dgReportData.Rows(iRowIndex + 1).Cells(iColumnIndex).Value Then
                            dgReportData.Rows(iRowIndex).Cells(iColumnIndex).Style.ForeColor = Color.Red
                            dgReportData.Rows(iRowIndex + 1).Cells(iColumnIndex).Style.ForeColor = Color.Red
                            dgReportData.Rows(iRowIndex).Cells(iColumnIndex).Style.Font = New Font(dgReportData.DefaultCellStyle.Font, FontStyle.Underline Or FontStyle.Bold)
                            dgReportData.Rows(iRowIndex + 1).Cells(iColumnIndex).Style.Font = New Font(dgReportData.DefaultCellStyle.Font, FontStyle.Underline Or FontStyle.Bold)
                        End If
                    Next
                Next
                iColumnCount = 0
                For iRowIndex = 0 To dgReportData.Rows.Count - 1
                    ' blnChange starts False, so row 0 gets LightGray, row 1 White, row 2
                    ' LightGray, and so on, one row at a time.
                    If blnChange Then
                        dgReportData.Rows(iRowIndex).DefaultCellStyle.BackColor = Color.White
                        blnChange = False
                    Else
                        dgReportData.Rows(iRowIndex).DefaultCellStyle.BackColor = Color.LightGray
                        blnChange = True
                    End If
                Next
                dgReportData.Refresh()
                retValue = True
            End If
        Catch ex As Exception
            retValue = False
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "HighlightModifiedValues")
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' Appends ** to the header of each column whose name matches a key, ignoring case. Exit For
    ''' keeps one marker per column even when the key list repeats a name, but a second call on the
    ''' same grid appends another **.
    ''' </summary>
    Public Sub HighlightPrimaryKeys(ByVal dgReportData As DataGridView, ByVal UniqueKeyList As List(Of String))
        Try
            Dim columnIndex As Integer
            Dim uniqueKeyIndex As Integer
            For columnIndex = 0 To dgReportData.ColumnCount - 1
                For uniqueKeyIndex = 0 To UniqueKeyList.Count - 1
                    If (dgReportData.Columns(columnIndex).Name.ToLower = UniqueKeyList(uniqueKeyIndex).ToLower) Then
                        dgReportData.Columns(columnIndex).HeaderText += "**"
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "BuildFilterQueryForResults")
            Exit Sub
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Collect the added, deleted or modified records into the compared dataset
    ''' </summary>
    ''' <param name="comparisonType"></param>
    ''' <remarks></remarks>
    Public Function FilterData(ByVal comparisonType As ComparisonType, Optional ByVal filepath As String = Nothing) As Boolean
        ' Turns the compared output into one ComparedDataset table for the given type. When
        ' BuildFilterQuery returns an empty string because there are no primary keys, an empty
        ' table with folder, date and report-field columns is merged instead, so the result table
        ' still exists. When the query returns no rows, nothing is merged.
        Dim strQuery As String = Nothing
        Dim dsComparedDataset As DataSet = Nothing
        Dim resultType As Integer
        Dim retValue As Boolean = False
        Try
            ' Only Added, Deleted and Modified are mapped here; resultType then selects the
            ' ComparedDataset table in CollectComparedData.
            If comparisonType = ComparisonType.Added Then
                resultType = 0
            ElseIf comparisonType = ComparisonType.Deleted Then
                resultType = 1
            ElseIf comparisonType = ComparisonType.Modified Then
                resultType = 2
            End If
            Dim outPutFileName As String = Path.GetFileName(OutPutFilePath)
            strQuery = BuildFilterQuery(outPutFileName, comparisonType)
            If strQuery IsNot Nothing AndAlso strQuery.Length > 0 Then
                dsComparedDataset = New DataSet()
                If ExecuteFilterQueryForResults(dsComparedDataset, strQuery) AndAlso dsComparedDataset IsNot Nothing Then
                    If dsComparedDataset.Tables.Count > 0 AndAlso dsComparedDataset.Tables(0).Rows.Count > 0 Then
                        ' Added and Deleted keep only the rows tagged with the target or reference
                        ' folder. For Modified the filter text is empty, which DataTable.Select
                        ' treats as no filter, so every row passes. When no row passes, the first
                        ' table is emptied and still merged, so the result table gets its columns.
                        If CollectComparedDataIntoDataset(dsComparedDataset, comparisonType) Then
                            CollectComparedData(dsComparedDataset.Tables("FinalResult"), resultType)
                            retValue = True
                        Else
                            dsComparedDataset.Tables(0).Rows.Clear()
                            CollectComparedData(dsComparedDataset.Tables(0), resultType)
                            retValue = True
                        End If
                    End If
                End If
            Else
                ''Code here to add the empty table.
                Dim dtEmptyData As New DataTable()
                Dim columnIndex As Integer = 0
                dtEmptyData.Columns.Add(_FILE_PATH_COLUMN_ALIAS)
                dtEmptyData.Columns.Add(_FOLDER_DATE_COLUMN_ALIAS)
                For columnIndex = 0 To _lstReportFields.Count - 1
                    dtEmptyData.Columns.Add(_lstReportFields.Item(columnIndex))
                Next
                If resultType = 0 Then
                    If (ComparedDataset.Tables.Contains(ADDED) = False) Then
                        ComparedDataset.Tables.Add(ADDED)
                    End If
                    ComparedDataset.Tables(ADDED).Merge(dtEmptyData)
                ElseIf resultType = 1 Then
                    If (ComparedDataset.Tables.Contains(DELETED) = False) Then
                        ComparedDataset.Tables.Add(DELETED)
                    End If
                    ComparedDataset.Tables(DELETED).Merge(dtEmptyData)
                ElseIf resultType = 2 Then
                    If (ComparedDataset.Tables.Contains(MODIFIED) = False) Then
                        ComparedDataset.Tables.Add(MODIFIED)
                    End If
                    ComparedDataset.Tables(MODIFIED).Merge(dtEmptyData)
                End If
            End If
        Catch ex As Exception
            retValue = False
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "FilterData")
        Finally
            ' Sets the cursor back to the arrow on every exit, whether or not the queries
            ' succeeded.
            Cursor.Current = Cursors.Arrow
            If dsComparedDataset IsNot Nothing Then
                dsComparedDataset.Tables.Clear()
                dsComparedDataset = Nothing
            End If
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' Build query to collect unique row, newly inserted and updated field
    ''' </summary>
    ''' <param name="dsComparedDataset"></param>
    ''' <param name="comparisonType"></param>
    ''' <returns>Success status</returns>
    ''' <remarks></remarks>
    Private Function CollectComparedDataIntoDataset(ByRef dsComparedDataset As DataSet, ByVal comparisonType As ComparisonType) As Boolean
        ' Copies the rows of the first table that match the folder filter into a new table named
        ' FinalResult. Its columns are added by name only, so values are carried over without the
        ' source column types. Returns True only when at least one row was copied.
        Dim dataRowResult() As DataRow = Nothing
        Dim dataColumn As DataColumn = Nothing
        Dim dataRow As DataRow = Nothing
        Dim strQuery As String = String.Empty
        Dim blnRetValue As Boolean = False
        Dim rootPath As String = String.Empty
        Dim admPath As String = String.Empty
        Try
            Select Case comparisonType
                Case ComparisonType.Added
                    ' Check if this row exist only in Target File 
                    admPath = IO.Path.GetDirectoryName(AbsoluteTargetFile)
                    ' A row found only in the target was tagged with the target file's folder by
                    ' BuildQueryForComparison, so that folder marks added rows; the Deleted branch
                    ' uses the reference folder the same way. When both files share one folder,
                    ' each filter matches every row.
                    strQuery = "[Compared Folder Name]='" & Replace(admPath, "'", "''") & "'"
                Case ComparisonType.Deleted
                    ' Check if this row exist only in Reference File
                    rootPath = IO.Path.GetDirectoryName(AbsoluteReferenceFile)
                    strQuery = "[Compared Folder Name]='" & Replace(rootPath, "'", "''") & "'"
            End Select
            dataRowResult = dsComparedDataset.Tables(0).Select(strQuery)
            If dataRowResult IsNot Nothing AndAlso dataRowResult.Length >= 0 Then

                dsComparedDataset.Tables.Add("FinalResult")
                For Each dataColumn In dsComparedDataset.Tables(0).Columns
                    dsComparedDataset.Tables("FinalResult").Columns.Add(dataColumn.ToString)
                Next
                For Each dataRow In dataRowResult
                    dsComparedDataset.Tables("FinalResult").Rows.Add(dataRow.ItemArray)
                    blnRetValue = True
                Next
            End If
        Catch ex As Exception
            blnRetValue = False
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "BuildFilterQueryForResults")
        Finally
            If dataRowResult IsNot Nothing Then dataRowResult = Nothing
        End Try
        Return blnRetValue
    End Function


    ''' <summary>
    ''' colelcts the compared dataset into global datawhich is used when generating the APPDATA.
    ''' </summary>
    ''' <param name="dsComparedDataset">Dataset which contains the compared data</param>
    ''' <param name="resultType">Holds whether a folder frequency is added, modified or deleted.</param>
    ''' <remarks></remarks>
    Private Sub CollectComparedData(ByVal dsComparedDataset As DataTable, ByVal resultType As Integer)
        Dim intIndex As Integer
        Dim drRow As DataRow
        Dim strFilePath As String
        Try
            If dsComparedDataset IsNot Nothing Then
                ' The NoName column and the report date are dropped. Each folder path is cut to
                ' its last segment by Path.GetFileName, so D:\Data\Run2 becomes Run2.
                If (dsComparedDataset.Columns.Contains("NoName")) Then
                    dsComparedDataset.Columns.Remove("NoName")
                End If
            End If
            ''This is to modify data view only filePath
            If (dsComparedDataset IsNot Nothing) Then
                If dsComparedDataset.Columns.Contains(_FILE_PATH_COLUMN_ALIAS) AndAlso dsComparedDataset.Columns.Contains(_FOLDER_DATE_COLUMN_ALIAS) Then
                    dsComparedDataset.Columns.Remove(_FOLDER_DATE_COLUMN_ALIAS)                      'Remove report date and time
                    For Each drRow In dsComparedDataset.Rows
                        If drRow.Item(_FILE_PATH_COLUMN_ALIAS) IsNot Nothing AndAlso Not drRow.Item(_FILE_PATH_COLUMN_ALIAS) = NO_DATA_AVAILABLE Then
                            strFilePath = Path.GetFileName(drRow.Item(_FILE_PATH_COLUMN_ALIAS))         'Get only the file name
                            drRow.Item(_FILE_PATH_COLUMN_ALIAS) = strFilePath                           'Update the file name instead of path
                        End If
                    Next
                End If
            End If
            'Here we are collecting all comared data which is later used to build APPDATA. 
            Select Case resultType
                ' Added and Deleted merge onto whatever rows their tables already hold, while
                ' Modified is emptied first, so only the Modified table is replaced by this call.
                Case 0
                    Dim dsComparedDataTable As DataTable
                    dsComparedDataTable = dsComparedDataset
                    If (ComparedDataset.Tables.Contains(ADDED) = False) Then
                        ComparedDataset.Tables.Add(ADDED)
                    End If
                    ComparedDataset.Tables(ADDED).Merge(dsComparedDataTable)
                Case 1
                    Dim dsComparedDataTable As DataTable
                    dsComparedDataTable = dsComparedDataset
                    If (ComparedDataset.Tables.Contains(DELETED) = False) Then
                        ComparedDataset.Tables.Add(DELETED)
                    End If
                    ComparedDataset.Tables(DELETED).Merge(dsComparedDataTable)
                Case 2
                    Dim dsComparedDataTable As DataTable
                    dsComparedDataTable = dsComparedDataset
                    If (ComparedDataset.Tables.Contains(MODIFIED) = False) Then
                        ComparedDataset.Tables.Add(MODIFIED)
                    End If
                    ComparedDataset.Tables(MODIFIED).Rows.Clear()
                    ComparedDataset.Tables(MODIFIED).Merge(dsComparedDataTable)
            End Select
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "CollectComparedData")
        Finally
            ' Clear also empties the caller's table, because the parameter refers to the same
            ' DataTable; Merge has already copied the rows into ComparedDataset.
            dsComparedDataset.Clear()
            dsComparedDataset = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Build query for getting the compared data
    ''' </summary>
    ''' <param name="strCompareFile">Output compare file path</param>
    ''' <param name="comparisonType">Comparison type(Added,deleted or modified)</param>
    ''' <returns>Sql query to get the expected comparison</returns>
    ''' <remarks></remarks>
    Friend Function BuildFilterQuery(ByVal strCompareFile As String, ByVal comparisonType As ComparisonType) As String
        ' Builds a self-join of the compared output on the primary keys, with an inner query that
        ' groups rows by all keys. BuildQueryForComparison has already removed rows that are
        ' identical in both files. A key group of one row therefore exists in only one file (Added
        ' or Deleted), and a larger group means the same keys with differing other fields
        ' (Modified). Returns an empty string when there are no keys.
        Dim strQuery As String = String.Empty
        Dim strPrimary As String = String.Empty
        Try
            If _lstPrimaryKeys IsNot Nothing AndAlso _lstPrimaryKeys.Count > 0 Then
                'SELECT REF.* FROM [10-Jun-2013 02'50'19 (1).csv] AS REF,(SELECT [File Path] FROM [10-Jun-2013 02'50'19 (1).csv] GROUP BY [File Path] HAVING count([File Path])=1) AS TGT WHERE REF.[File Path]=TGT.[File Path]
                strQuery = "SELECT REF.* FROM [" + strCompareFile.ToString() + "] AS REF,(SELECT "
                For Each strPrimary In _lstPrimaryKeys
                    If Not strPrimary Is Nothing Then
                        strQuery = strQuery + "[" + strPrimary.ToString + "],"
                    End If
                Next
                ' Mid with Len-1 removes the trailing comma; the later Len-4 calls remove a
                ' trailing " AND".
                strQuery = Mid(strQuery, 1, Len(strQuery) - 1)
                strQuery = strQuery + " FROM [" + strCompareFile.ToString() + "] GROUP BY "
                For Each strPrimary In _lstPrimaryKeys
                    If Not strPrimary Is Nothing Then
                        strQuery = strQuery + "[" + strPrimary.ToString + "],"
                    End If
                Next
                strQuery = Mid(strQuery, 1, Len(strQuery) - 1)
                strQuery = strQuery + " HAVING"
                ' Worked example with keys K1,K2 for Added: "... GROUP BY [K1],[K2] HAVING
                ' count([K1])=1 AND count([K2])=1) AS TGT WHERE REF.[K1]=TGT.[K1] AND
                ' REF.[K2]=TGT.[K2]". Modified uses >1 in place of =1.
                If comparisonType = ComparisonType.Added Or comparisonType = ComparisonType.Deleted Then
                    For Each strPrimary In _lstPrimaryKeys
                        If Not strPrimary Is Nothing Then
                            strQuery = strQuery + " count([" + strPrimary.ToString + "])=1 AND"
                        End If
                    Next
                ElseIf comparisonType = ComparisonType.Modified Then
                    For Each strPrimary In _lstPrimaryKeys
                        If Not strPrimary Is Nothing Then
                            strQuery = strQuery + " count([" + strPrimary.ToString + "])>1 AND"
                        End If
                    Next
                End If
                ' Cuts the " AND" left after the last condition; four characters match " AND"
                ' exactly.
                strQuery = Mid(strQuery, 1, Len(strQuery) - 4)
                strQuery = strQuery + ") AS TGT WHERE"
                For Each strPrimary In _lstPrimaryKeys
                    If Not strPrimary Is Nothing Then
                        strQuery = strQuery + " REF.[" + strPrimary.ToString + "]=TGT.[" + strPrimary.ToString + "] AND"
                    End If
                Next
                strQuery = Mid(strQuery, 1, Len(strQuery) - 4)
            Else
                strQuery = ""
            End If

        Catch ex As Exception
            strQuery = ""
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "BuildFilterQueryForResults")
        End Try
        Return strQuery
    End Function
    ''' <summary>
    ''' Method used to execute query based on the input file for comparison
    ''' </summary>
    ''' <param name="dsCompared"></param>
    ''' <param name="strSqlQuery"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExecuteFilterQueryForResults(ByRef dsCompared As DataSet, ByVal strSqlQuery As String) As Boolean
        ' Fills dsCompared from the query, replacing the caller's DataSet through ByRef. It then
        ' trims columns from the end until report-field count + 2 remain: folder, date and the
        ' report fields. Returns True only when the table was wider than that.
        Dim columnCount As Long
        Dim lngTotalColumns As Long
        Dim strConnectionString As String = Nothing
        Dim oleDbAdapter As New OleDbDataAdapter
        Dim strFetchFolder As String
        Dim retValue As Boolean = False
        Try
            If OutPutFilePath.Length > 0 Then
                strFetchFolder = IO.Path.GetDirectoryName(OutPutFilePath)
                strConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFetchFolder & "\;Extended Properties='text;HDR=Yes'"
                If strFetchFolder.Length > 0 And strConnectionString.Length > 0 Then
                    oleDbAdapter = New OleDbDataAdapter(strSqlQuery, strConnectionString)
                    If oleDbAdapter IsNot Nothing Then
                        If dsCompared IsNot Nothing Then
                            dsCompared.Dispose()
                            dsCompared = New DataSet()
                        Else
                            dsCompared = New DataSet()
                        End If
                        oleDbAdapter.Fill(dsCompared)
                        If dsCompared IsNot Nothing AndAlso dsCompared.Tables.Count > 0 AndAlso dsCompared.Tables(0).Columns.Count > (_lstReportFields.Count + 2) Then
                            retValue = True
                            columnCount = (dsCompared.Tables(0).Columns.Count - (_lstReportFields.Count + 2))
                            lngTotalColumns = dsCompared.Tables(0).Columns.Count
                            ' Removing from the end keeps the earlier indexes valid. With 4 report
                            ' fields and 8 columns, columnCount is 2, so index 7 and then index 6
                            ' are removed, leaving 6 columns.
                            For i As Integer = 1 To columnCount
                                dsCompared.Tables(0).Columns.RemoveAt(lngTotalColumns - i)
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            retValue = False
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "ExecuteFilterQueryForResults")
        Finally
            If oleDbAdapter IsNot Nothing Then oleDbAdapter.Dispose()
        End Try
        Return retValue
    End Function
#End Region

    ''' <summary>
    ''' Get the primary keys from application settings file
    ''' </summary>
    ''' <param name="reportName"></param>
    ''' <param name="Productname"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPrimarykeys(ByVal reportName As String, ByVal Productname As String) As List(Of String)
        ' Reads applicationsettings.xml from AppDataPath into a DataSet and takes the table named
        ' after the product. For every row whose Report equals reportName, it returns all values
        ' from the third column onward. A missing file, table or row gives an empty list and the
        ' error is logged; a DBNull cell becomes an empty string.
        Dim lstPrimaryKeys As New List(Of String)
        Dim dataSet As New DataSet
        Dim strSettingsFile As String = String.Empty
        Dim drColumns() As DataRow
        Dim drColumn As DataRow
        Dim index As Integer
        Try
            strSettingsFile = IO.Path.Combine(AppDataPath, "applicationsettings.xml")
            If File.Exists(strSettingsFile) Then
                dataSet.ReadXml(strSettingsFile)
                ' Single quotes in reportName are doubled so the Select filter stays valid.
                drColumns = dataSet.Tables(Productname).Select("[Report]='" & Replace(reportName, "'", "''") & "'")
                If drColumns.Length > 0 Then
                    For Each drColumn In drColumns
                        For index = 2 To drColumn.ItemArray.Length - 1
                            lstPrimaryKeys.Add(drColumn(index).ToString())
                        Next
                    Next
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "GetPrimarykeysFromSettingsFile")
        Finally
            dataSet = Nothing
        End Try
        Return lstPrimaryKeys
    End Function

    ''' <summary>
    ''' Compares given two files.
    ''' </summary>
    ''' <param name="strReportName">Report name</param>
    ''' <param name="strReferencefile">Reference file path</param>
    ''' <param name="strTargetFile">Target file path</param>
    ''' <param name="lstPrimaryKeys">List of primary keys in report</param>
    ''' <returns>Success status</returns>
    ''' <remarks></remarks>
    Public Function CompareGivenInputs(ByVal strReportName As String, ByVal strReferencefile As String, ByVal strTargetFile As String, ByVal lstPrimaryKeys As List(Of String), ByVal strAppDataPath As String, ByRef dsResults As DataSet, Optional ByVal strComparedResource As String = "Shares") As Boolean
        ' Returns True only when the comparison produced an output with data and every null-key
        ' substitution succeeded. When there are no differences it returns False, even though
        ' dsResults is still set.
        Dim retValue As Boolean
        ' PrimaryKeys.Clear below empties the list kept from the previous call, which is that
        ' caller's own instance because the setter stores the reference. Passing the same list
        ' again skips the clear and keeps its keys.
        Try
            'clears contents in dataset
            ComparedDataset.Clear()
            'clear primary keys
            If PrimaryKeys IsNot lstPrimaryKeys Then PrimaryKeys.Clear()
            'add primary keys to list
            PrimaryKeys = lstPrimaryKeys
            'initiailize the variables
            AppDataPath = strAppDataPath
            AbsoluteReferenceFile = strReferencefile
            AbsoluteTargetFile = strTargetFile
            ComparedResource = strComparedResource
            ' Both processed copies must exist before PrepareComparedFile runs, because it checks
            ' for both files and reads their headers through BuildQueryForComparison.
            ProcessedReferenceFile = PrepareProcessedFile(AppDataPath, AbsoluteReferenceFile, strReportName, REF_ID, 0)
            ProcessedComparedFile = PrepareProcessedFile(AppDataPath, AbsoluteTargetFile, strReportName, COMP_ID, 0)
            If PrepareComparedFile() Then
                If HasCompareData(OutPutFilePath) Then
                    ' The path is recorded before substitution because WriteToCsv then moves
                    ' OutPutFilePath to a numbered file; the second AddResultFiles records that
                    ' newer path.
                    AddResultFiles(OutPutFilePath)
                    retValue = ProcessComparedFileForNullValueSubstitution()
                End If
                AddResultFiles(OutPutFilePath)
                ' The processed copies are removed only when the comparison succeeded; otherwise
                ' they stay under ProcessedFiles.
                DeleteProcessedFiles()
            End If
            ' FilterData runs even when the comparison failed, reading whatever OutPutFilePath
            ' holds. Modified runs first; its table is replaced, while the other two tables are
            ' merged.
            FilterData(ComparisonType.Modified, OutPutFilePath)
            FilterData(ComparisonType.Added, OutPutFilePath)
            FilterData(ComparisonType.Deleted, OutPutFilePath)

            DeleteResultFiles(FilesToDeleteList)
            ' dsResults receives the module's own ComparedDataset object, which the next call's
            ' Clear empties.
            dsResults = ComparedDataset
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-modComparison", "CompareGivenInputs")
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' FilterData maps only Added, Deleted and Modified; Summary and AllTypes have no branch there.
    ''' </summary>
    Public Enum ComparisonType As Integer
        Added = 0
        Deleted = 1
        Modified = 2
        Summary = 3
        AllTypes = 4
    End Enum

End Module
End Namespace
