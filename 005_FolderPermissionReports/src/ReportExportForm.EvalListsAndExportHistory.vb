' Reads and writes local database files through late-bound ADO and ADOX COM objects. It reads
' evaluation limits from local data files, writes DataTable contents to CSV, and records each
' report export in both an XML settings file and an archive history table. The evaluation lookups
' share the form-level dictionary _evaluationComputers, and each lookup refills it through
' GetAppEvalComputerList before testing names against its keys. AppendExportDetailsXml calls
' CreateSettingsFileIfMissing first so that ReadXml always has a file to load.
' MaintainArchiveHistory stores the same task, report, path and category values as a database row,
' with an export date and a source name added. Errors are logged rather than raised, so a caller
' sees failure only through a False result, or not at all in the two Subs.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

    Public Function CreateMDB(ByVal strPath As String) As Boolean
        On Error GoTo ErrHand
        ' The result is preset to True so that the success path needs no further assignment, and
        ' only the error handler changes it to False.
        CreateMDB = True
        Dim L_AccessConnection As Object
        L_AccessConnection = CreateObject("ADOX.Catalog")
        ' ADOX Catalog.Create builds a new empty database file at strPath from the provider
        ' connection string; any COM error raised here is logged and makes the result False.
        L_AccessConnection.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath)
        L_AccessConnection = Nothing
        Exit Function
ErrHand:
        WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "CreateMDB", "")
        CreateMDB = False
    End Function
    ''' <summary>
    ''' Builds the DELETE by plain concatenation, so table "tblX" with condition "ID=5" runs "Delete
    ''' from tblX Where ID=5", and an empty condition removes every row. On error it closes the
    ''' connection and returns False without logging.
    ''' </summary>
    Public Function DeleteTableRows(ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean
        On Error GoTo ErrHand
        Dim L_AccessConnection As Object
        L_AccessConnection = CreateObject("ADODB.Connection")
        OpenConnection(L_AccessConnection, Astr_DbName)
        ' adExecuteNoRecords tells ADO that the command returns no rows, so no recordset is built.
        L_AccessConnection.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
        CloseConnection(L_AccessConnection)
        DeleteTableRows = True
        Exit Function
ErrHand:
        Call CloseConnection(L_AccessConnection)
        DeleteTableRows = False
    End Function
    ''' <summary>
    ''' Runs the same DELETE as DeleteTableRows but through OpenDBConnectionEx and a Try block. It
    ''' returns True only when the connection opened and Execute finished; every other path leaves
    ''' the function's default of False.
    ''' </summary>
    Public Function ZapSQLTable(ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean
        Dim strQryString As String = String.Empty
        Dim L_AccessConnection As Object = Nothing
        Try
            If OpenDBConnectionEx(L_AccessConnection, Astr_DbName) = True Then
                L_AccessConnection.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
                ZapSQLTable = True
            End If
        Catch ex As Exception
            ' VB sets Err from a caught exception as well, so Err.Number and Err.Description
            ' describe ex here.
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "ZapSQLTable", "")
        Finally
            ' Finally closes the connection on every path, including when opening it failed.
            CloseDBConnectionEx(L_AccessConnection)
        End Try
    End Function
    ''' <summary>
    ''' Subscribes to FontChanged with an empty body, so a font change triggers nothing here.
    ''' </summary>
    Private Sub HandleFormEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FontChanged
    End Sub
    ''' <summary>
    ''' Clears the ByRef argument, then takes "Domain Name" from the first row of tblEvalInfo only.
    ''' It returns True whenever the recordset opens, even when the table is empty, in which case
    ''' varEvaluationDomain stays "".
    ''' </summary>
    Public Function GetAppEvalDomain(ByRef varEvaluationDomain As String) As Boolean
        On Error GoTo ErrHand
        Dim L_AccessConnection As Object = Nothing
        Dim L_RecordSet As Object = Nothing
        Dim L_blnReturn As Boolean = False
        Dim L_blnConnect As Boolean = False
        Dim i As Short
        GetAppEvalDomain = L_blnConnect
        If varEvaluationDomain <> "" Then
            varEvaluationDomain = ""
        End If
        L_AccessConnection = CreateObject("ADODB.Connection")
        L_blnConnect = OpenConnection(L_AccessConnection, mGlob.CurrentPathNew("ARKevn.dat", True))
        If L_blnConnect = True Then
            L_RecordSet = CreateObject("ADODB.Recordset")
            L_RecordSet.CursorLocation = 3
            L_blnReturn = OpenRecordSet(L_RecordSet, "SELECT * FROM [tblEvalInfo]", L_AccessConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseServer)
            If L_blnReturn = True Then
                i = 0
                Do While Not L_RecordSet.EOF
                    varEvaluationDomain = Nvl(L_RecordSet("Domain Name").Value, Nothing)
                    i = i + 1
                    ' Exit Do leaves the loop after one pass, so at most the first row is read.
                    Exit Do
                Loop
                GetAppEvalDomain = True
            End If
        End If
' The normal path and Resume L1 after an error both arrive here, so the recordset and connection
' are closed on both paths.
L1:
        Call CloseRecordset(L_RecordSet, True)
        Call CloseConnection(L_AccessConnection)
        Exit Function
ErrHand:
        WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "GetAppEvalDomain", "Checking Evaluation Domain")
        GetAppEvalDomain = False
        Resume L1
    End Function
    ''' <summary>
    ''' Counts rows in tblEvalComputerInfo but stops at 3, so giAppEvaluationcount ends between 0
    ''' and 3; a table of 5 rows gives 3. The count is assigned only when the recordset opens,
    ''' otherwise the caller's value is kept.
    ''' </summary>
    Public Function GetAppEvalComputerListCount(ByRef giAppEvaluationcount As Short) As Boolean
        On Error GoTo ErrHand
        Dim L_AccessConnection As Object = Nothing
        Dim L_RecordSet As Object = Nothing
        Dim L_blnReturn As Boolean = False
        Dim L_blnConnect As Boolean = False
        Dim i As Short
        GetAppEvalComputerListCount = L_blnConnect
        L_AccessConnection = CreateObject("ADODB.Connection")
        L_blnConnect = OpenConnection(L_AccessConnection, mGlob.CurrentPathNew("NTFSSAevn.dat", True))
        If L_blnConnect = True Then
            L_RecordSet = CreateObject("ADODB.Recordset")
            L_RecordSet.CursorLocation = 3
            L_blnReturn = OpenRecordSet(L_RecordSet, "SELECT * FROM [tblEvalComputerInfo]", L_AccessConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseServer)
            If L_blnReturn = True Then
                i = 0
                ' VB's And evaluates both sides, which is harmless here because both checks are
                ' cheap and neither moves the cursor.
                Do While Not L_RecordSet.EOF And i < 3
                    i = i + 1
                    L_RecordSet.MoveNext()
                Loop
                GetAppEvalComputerListCount = True
                giAppEvaluationcount = i
            End If
        End If
L0:
        ' The recordset and connection are closed only when ADConnectionManager reports the MS
        ' Access backend.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call CloseRecordset(L_RecordSet, True)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call CloseConnection(L_AccessConnection)
        End If
        Exit Function
ErrHand:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "Schedule", "GetAppEvalComputerListCount")
        GetAppEvalComputerListCount = False
        Resume L0
    End Function
    'Loading Evaluation Version Computer List
    Public Function GetAppEvalComputerList(ByRef EvaluationComputerList As Dictionary(Of String, String)) As Boolean
        ' Adds up to three distinct server names, each as a key with its domain name as the value,
        ' to the caller's dictionary. Entries already present are kept and are not counted toward
        ' the three. For rows A, A, B, C, D it adds A, B and C, then stops before D.
        On Error GoTo ErrHand
        Dim L_AccessConnection As Object = Nothing
        Dim L_RecordSet As Object = Nothing
        Dim L_blnReturn As Boolean = False
        Dim L_blnConnect As Boolean = False
        Dim i As Short
        GetAppEvalComputerList = L_blnConnect
        L_AccessConnection = CreateObject("ADODB.Connection")
        L_blnConnect = OpenConnection(L_AccessConnection, mGlob.CurrentPathNew("NTFSSAevn.dat", True))
        If L_blnConnect = True Then
            L_RecordSet = CreateObject("ADODB.Recordset")
            L_RecordSet.CursorLocation = 3
            L_blnReturn = OpenRecordSet(L_RecordSet, "SELECT * FROM [tblEvalComputerInfo]", L_AccessConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseServer)
            If L_blnReturn = True Then
                i = 0
                Do While Not L_RecordSet.EOF And i < 3
                    ' The key is checked before Add because Dictionary.Add throws on a duplicate
                    ' key, which would jump to ErrHand and return False. A skipped duplicate still
                    ' advances the cursor at 143.
                    If (Not EvaluationComputerList.ContainsKey(L_RecordSet("Server Name").Value)) Then
                        EvaluationComputerList.Add(L_RecordSet("Server Name").Value, L_RecordSet("Domain Name").Value)
                        i = i + 1
                    End If
                    L_RecordSet.MoveNext()
                Loop
                GetAppEvalComputerList = True
            End If
        End If
L0:
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call CloseRecordset(L_RecordSet, True)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call CloseConnection(L_AccessConnection)
        End If
        Exit Function
ErrHand:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "Schedule", "GetAppEvalComputerList")
        GetAppEvalComputerList = False
        Resume L0
    End Function
    Public Function LookupEvaluationComputerList(ByVal strComputerName As String) As Boolean
        On Error GoTo ErrHand
        Dim blnRetSts As Boolean = False
        ' The result of the refill is not checked, so if loading fails the dictionary keeps
        ' whatever it already held.
        GetAppEvalComputerList(_evaluationComputers)
        Dim strEvalComputername As String
        For Each strEvalComputername In _evaluationComputers.Keys
            ' The comparison uses the invariant culture and ignores case, so "SERVER1" matches a
            ' stored "server1" whatever comparer the dictionary uses.
            If String.Equals(strEvalComputername, strComputerName, StringComparison.InvariantCultureIgnoreCase) Then
                blnRetSts = True
            End If
        Next
L0:
        LookupEvaluationComputerList = blnRetSts
        Exit Function
ErrHand:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "Schedule", "LookupEvaluationComputerList")
        Resume L0
    End Function
    ''' <summary>
    ''' Returns True only when every key of ComputerNames is found in the freshly refilled
    ''' _evaluationComputers. The first missing key sets False and stops the loop, and an empty
    ''' ComputerNames skips the loop and returns False.
    ''' </summary>
    Public Function LookupEvaluationListtoSelectedList(ByVal ComputerNames As Dictionary(Of String, String)) As Boolean
        On Error GoTo ErrHand
        Dim blnRetSts As Boolean = False
        GetAppEvalComputerList(_evaluationComputers)
        Dim strEvalComputername As String
        For Each strEvalComputername In ComputerNames.Keys
            ' ContainsKey follows the dictionary's own comparer, so case handling here can differ
            ' from the explicit case-insensitive test in LookupEvaluationComputerList.
            If _evaluationComputers.ContainsKey(strEvalComputername) Then
                blnRetSts = True
            Else
                blnRetSts = False
                Exit For
            End If
        Next
L0:
        LookupEvaluationListtoSelectedList = blnRetSts
        Exit Function
ErrHand:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "Schedule", "LookupEvaluationListtoSelectedList")
        Resume L0
    End Function
    ''' <summary>
    ''' Writes a file holding only an empty DataSet named ARKHIVEEXPORT when nothing exists at the
    ''' path; an existing file is left untouched.
    ''' </summary>
    Private Sub CreateSettingsFileIfMissing(ByVal AstrPath As String)
        Dim arkhivedataset As New DataSet("ARKHIVEEXPORT")
        Try
            If Not File.Exists(AstrPath) Then
                arkhivedataset.WriteXml(AstrPath)
            End If
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "CheckandCreateSettings", "")
        Finally
            arkhivedataset = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Builds a one-row exportdetails table, loads the existing settings XML, adds or merges that
    ''' table, and rewrites the whole file. The row carries the task name, report name, path and two
    ''' looked-up categories.
    ''' </summary>
    Private Sub AppendExportDetailsXml(ByVal AstrReportName As String, ByVal AstrReportCategory As String, ByVal astrPath As String, ByVal Astrexportformat As String, ByVal AstrExportdate As String, ByVal astrSourcename As String)
        Dim arkhivedataset As New DataSet("ARKHIVEEXPORT")
        Dim arkive As New DataTable("exportdetails")
        Dim strcategory As String = String.Empty
        Dim strStandardrepcategory As String = String.Empty
        Try
            CreateSettingsFileIfMissing(mGlob.CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML"))
            ' The table is new, so each Contains check is False and the five columns are created
            ' in this fixed order. That order is what makes the indexes row(0) to row(4) mean
            ' ArchiveName through ReportCategory.
            If Not arkive.Columns.Contains("ArchiveName") Then
                arkive.Columns.Add("ArchiveName")
            End If
            If Not arkive.Columns.Contains("ServerReportName") Then
                arkive.Columns.Add("ServerReportName")
            End If
            If Not arkive.Columns.Contains("ExportPath") Then
                arkive.Columns.Add("ExportPath")
            End If
            If Not arkive.Columns.Contains("ReportName") Then
                arkive.Columns.Add("ReportName")
            End If
            If Not arkive.Columns.Contains("ReportCategory") Then
                arkive.Columns.Add("ReportCategory")
            End If
            Dim row As DataRow = arkive.NewRow()
            row(0) = _taskName.ToString()
            row(1) = AstrReportName.ToString()
            ' The ExportPath column receives the path argument. The archive database
            ' row is filled the same way.
            row(2) = astrPath.ToString()
            ' ReportName receives the root category looked up from the report name, and
            ' ReportCategory is then looked up from that root category, so these two lookups must
            ' run in this order.
            GetRootCategory_For_StandardReports(AstrReportName.ToString(), strStandardrepcategory)
            row(3) = strStandardrepcategory.ToString()
            GetCategoryForReports(strStandardrepcategory.ToString(), strcategory)
            row(4) = strcategory.ToString()
            arkive.Rows.Add(row)
            row = Nothing
            ' ReadXml loads whatever tables the file already holds, and AcceptChanges marks those
            ' loaded rows as unchanged before the new table is combined with them.
            arkhivedataset.ReadXml(mGlob.CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML"))
            arkhivedataset.AcceptChanges()
            ' A file from CreateSettingsFileIfMissing has no exportdetails table, so the new table
            ' is added whole. Otherwise Merge appends the row, because the table has no primary
            ' key to match existing rows against.
            If Not arkhivedataset.Tables.Contains(arkive.TableName) Then
                arkhivedataset.Tables.Add(arkive)
            Else
                arkhivedataset.Merge(arkive)
            End If
            ' WriteXml rewrites the entire file, so every earlier export row is written out again
            ' together with the new one.
            arkhivedataset.WriteXml(mGlob.CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML"))
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "CreateXML File", "")
        Finally
            arkhivedataset = Nothing
            arkive = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Writes Filepath\reportitle.CSV in this order: a title line with the current time, a spacer,
    ''' a quoted header row, then one line per data row. It returns True only after every row is
    ''' written; any exception is logged and leaves False.
    ''' </summary>
    Public Function ExportasCSVUsingdatatable(ByVal reportitle As String, ByVal Filepath As String, ByVal objtable As DataTable) As Boolean
        Dim strfilepath As String = String.Empty
        Dim intfilecount As Long = 0
        Try
            intfilecount = FreeFile()
            strfilepath = Filepath & "\" & reportitle & ".CSV"
            ' Dir with attribute mask 7 also finds hidden, system and read-only files, and returns
            ' "" when the file is absent. Opening for Output then creates an empty file, which the
            ' StreamWriter below overwrites anyway.
            If Len(Dir(strfilepath, 7)) = 0 Then
                FileOpen(CInt(intfilecount), strfilepath, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
                FileClose(CInt(intfilecount))
            End If
            Using objClsStreamWriter As New StreamWriter(strfilepath)
                objClsStreamWriter.WriteLine("" & DoubleQuotes("Pelvera NTFS Security Management Suite") & Space(1) & "," & Space(1) & DoubleQuotes(Date.Now.ToString) & "")
                ' WriteLine of a NewLine emits two line breaks, which leaves one empty line
                ' between the title and the header.
                objClsStreamWriter.WriteLine(ControlChars.NewLine)
                Dim T_Header As String = String.Empty
                For Each objcolumnsheader As DataColumn In objtable.Columns
                    T_Header = T_Header & DoubleQuotes(objcolumnsheader.ColumnName) & ","
                Next
                ' The trailing comma is removed from the header only; each data line keeps its
                ' trailing comma from 295.
                If T_Header.EndsWith(",") Then
                    T_Header = T_Header.Remove(T_Header.Length - 1, 1)
                End If
                objClsStreamWriter.WriteLine(T_Header)
                Dim Row_Count As Integer
                Dim Col_Count As Integer
                Dim FinalItemtoWrite As String
                Dim ItemasString As String
                For Row_Count = 0 To objtable.Rows.Count - 1
                    FinalItemtoWrite = String.Empty
                    For Col_Count = 0 To objtable.Columns.Count - 1
                        ItemasString = String.Empty
                        ItemasString = objtable.Rows(Row_Count)(Col_Count).ToString
                        ' CRLF pairs and commas inside a cell are each replaced by a space, so a
                        ' value cannot split a line or a field. For example, "a,b" followed by
                        ' CRLF and "c" becomes "a b c"; a lone LF is not changed.
                        If ItemasString.Contains(ControlChars.NewLine) Then
                            ItemasString = ItemasString.Replace(ControlChars.NewLine, Space$(1))
                        End If
                        If ItemasString.Contains(",") Then
                            ItemasString = ItemasString.Replace(",", Space$(1))
                        End If
                        FinalItemtoWrite = FinalItemtoWrite & DoubleQuotes(ItemasString) & ","
                    Next
                    objClsStreamWriter.WriteLine(FinalItemtoWrite)
                Next
                objClsStreamWriter.Close()
            End Using
            FileClose(CInt(intfilecount))
            ExportasCSVUsingdatatable = True
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "ExportasCSVUsingdatatable", "")
        End Try
    End Function
    ''' <summary>
    ''' Adds one row to tblArchiveHistory in the archive data file holding the task name, report
    ''' name, path, both looked-up categories, the export date and the source name. Update commits
    ''' the new row.
    ''' </summary>
    Private Sub MaintainArchiveHistory(ByVal AstrReportName As String, ByVal AstrReportCategory As String, ByVal astrPath As String, ByVal Astrexportformat As String, ByVal AstrExportdate As String, ByVal astrSourcename As String)
        Dim L_objConnArkivehive As Object = Nothing
        Dim L_objRsArkhivetbl As Object = Nothing
        Dim strQryTrackTbl As String = String.Empty
        Dim strcategory As String
        Dim strStandardrepcategory As String = String.Empty
        strcategory = String.Empty
        Try
            GetRootCategory_For_StandardReports(AstrReportName.ToString(), strStandardrepcategory)
            GetCategoryForReports(strStandardrepcategory.ToString(), strcategory)
            If OpenConnection(L_objConnArkivehive, mGlob.CurrentPath("Archive.src")) Then
                strQryTrackTbl = "Select * from [tblArchiveHistory]"
                ' Optimistic locking is requested because the recordset must accept AddNew and
                ' Update, which a read-only lock would reject.
                If OpenRecordSet(L_objRsArkhivetbl, strQryTrackTbl, L_objConnArkivehive, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseServer) = True Then
                    L_objRsArkhivetbl.AddNew()
                    L_objRsArkhivetbl("Archive Name").Value = _taskName.ToString()
                    L_objRsArkhivetbl("ServerReportName").Value = AstrReportName.ToString()
                    L_objRsArkhivetbl("ExportPath").Value = astrPath.ToString()
                    L_objRsArkhivetbl("ReportName").Value = strStandardrepcategory.ToString()
                    L_objRsArkhivetbl("ReportCategory").Value = strcategory.ToString()
                    L_objRsArkhivetbl("Exported Date").Value = AstrExportdate.ToString()
                    L_objRsArkhivetbl("Source Name").value = astrSourcename.ToString()
                    L_objRsArkhivetbl.Update()
                End If
            End If
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "MaintainHistoryInMDB", "")
        Finally
            ' Finally closes the recordset and connection on every path, including when the
            ' connection or recordset never opened.
            Call CloseRecordset(L_objRsArkhivetbl, True)
            Call CloseConnection(L_objConnArkivehive)
        End Try
    End Sub
End Class
