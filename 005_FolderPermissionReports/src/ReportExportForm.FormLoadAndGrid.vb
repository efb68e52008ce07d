' Loads a scheduled export task for this form and copies a query's rows into a grid. The load
' handler takes the task name from the command line and checks the schedule and settings XML
' files. It picks Access or SQL Server as the back end, copies those connection settings onto
' ADConnectionManager, then reads the task's type from its main schedule row. That type sets
' _exportCount, which decides which status controls are visible and the maximum of the progress
' control. _connection and _reportSource stay open after loading and are released by the
' FormClosed handler, which is also called directly before the process ends early. FillDGrid opens
' its own connection and fills a DataGridView, naming columns from the field names or from a
' tab-separated header string.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon

Partial Friend Class ReportExportForm
    Inherits Form

#Region "Variable Declaration"

#End Region

    ''' <summary>
    ''' _isCancelled starts True, and every failed check below sets it to False before Exit Sub. A
    ''' task with no schedule record stops the whole process with End instead.
    ''' </summary>
    Private Sub HandleFormLoad(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim mstrDBName As String
        Dim blnFlaged As Boolean
        Dim SQLResult As String = String.Empty
        Dim GBool_CDConfig As Boolean = False

        _isLoading = False

        _isCancelled = True
        _autoStart = True

        _exportCount = 0

        ' Command() returns the whole command-line argument text as one string, and all of it is
        ' used as the task name.
        _taskName = Command()
        Me.Text = "PelveraNTFSSecurityManagementSuite - Power Export Task - " & _taskName

        If Not InitialADConnectionSettings() Then
            _isCancelled = False
            Exit Sub
        End If

        '---Check the backend database-----
        '----Check the schedule entry is in XML-------
        If Len(Dir(mGlob.CurrentPath("Schedules.XML", True))) = 0 Then
            DataAccessHelper.WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), 0, "Could not find the Schedule database information(XML).", "Schedule", "form_load", Nothing)
            _isCancelled = False
            Exit Sub
        End If
        '--find the task database path------
        SQLResult = DataAccessHelper.FindTaskBackEndDB(mGlob.CurrentPath("Schedules.XML", True), _taskName, GBool_CDConfig)
        ' An empty result stops the load. The value "MDB" selects Access further down, and any
        ' other non-empty value selects SQL Server.
        If String.IsNullOrEmpty(SQLResult) Then
            _isCancelled = False
            Exit Sub
        End If

        ' The SQL Server settings file must exist even for an Access task, because this check runs
        ' before the back end is chosen.
        If Len(Dir(Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"))) = 0 Then
            DataAccessHelper.WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), 0, "Could not find the Schedule database information(XML).", "Schedule", "form_load", Nothing)
            _isCancelled = False
            Exit Sub
        Else
            blnFlaged = False
            If SQLResult = "MDB" Then
                DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess
            Else
                DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.SQLServer ' SQL
            End If
        End If
        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.SQLServer Then ' SQL database backup
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            ' GBool_CDConfig true selects the single-database layout and false the
            ' multiple-database layout. The database names computed below depend on this choice.
            If GBool_CDConfig Then
                ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.SingleDB
            Else
                ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.MultipleDB
            End If

            mstrDBName = Utilities.FindDatabaseSettings(Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), blnFlaged, DataAccessHelper.SQLServerName, DataAccessHelper.SQLServerUserName, Nothing)
            ' When FindDatabaseSettings sets blnFlaged, auth mode 0 is used and no password is
            ' fetched. Otherwise mode 1 is used and the password comes from the stored profile for
            ' the user name it returned.
            If blnFlaged Then
                DataAccessHelper.CurrentAuthMode = 0
            Else
                DataAccessHelper.CurrentAuthMode = 1
                DataAccessHelper.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(DataAccessHelper.SQLServerUserName)
            End If

        End If

        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If Len(Dir(mGlob.CurrentPath("NTFSSAInfo.src", True))) = 0 Then
                DataAccessHelper.WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), 0, "Could not find the Schedule information database.", "Schedule", "form_load", Nothing)
                _isCancelled = False
                Exit Sub
            End If
        End If

        LblStatus.Text = "Initializing..."
        txtStatus.Text = "Initializing..."


        '---IF backend database is SQLSERVER then set the Properties Value for ADConnectionmanager
        ADConnectionManager.BackEndDatabase = DataAccessHelper.BackEndDatabase
        ' These copies run after the SQL settings are read. For an Access task they carry whatever
        ' values DataAccessHelper already held.
        ADConnectionManager.SQLServerName = DataAccessHelper.SQLServerName
        ADConnectionManager.SQLServerUserName = DataAccessHelper.SQLServerUserName
        ADConnectionManager.SQLServerUserPassword = DataAccessHelper.SQLServerUserPassword
        ADConnectionManager.CurrentAuthMode = DataAccessHelper.CurrentAuthMode

        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            mGlob.DBNameforSQL = mGlob.GetDBNameForSQL(ADConnectionManager.SQLDatabaseCreation)
            mGlob.TempDBNameforSQL = mGlob.GetTempDBNameForSQL(ADConnectionManager.SQLDatabaseCreation)
        End If

        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Both sides are lowercased, so the task lookup ignores case. If no row matches, End
            ' terminates the process at once.
            If Not RecordExists("Select * from tblScheduleMain where lcase(TaskName) = " & mGlob.Quotes(LCase(_taskName)), mGlob.CurrentPath("NTFSSAInfo.src", True)) Then
                End
            End If
        Else
            If Not RecordExists("Select * from [" & ADConnectionManager.GetSQLTablesName() & "InfotblScheduleMain] where LOWER(TaskName) = " & mGlob.Quotes(LCase(_taskName)), ADConnectionManager.GetSQLDBName()) Then
                End
            End If
        End If
        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            _connection = CreateObject("ADODB.Connection")
            _reportSource = CreateObject("ADODB.Recordset")
            _connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSSAInfo.src", True))
            ' 3 is the ADO client-side cursor. The Open arguments 2 and 3 are a dynamic cursor and
            ' optimistic locking.
            _reportSource.CursorLocation = 3
            _reportSource.Open("Select * from tblScheduleMain where lcase(TaskName) = " & mGlob.Quotes(LCase(_taskName)), _connection, 2, 3)
        Else
            If mGlob.OpenDBConnectionEx(_connection, ADConnectionManager.GetSQLDBName()) Then
                DataAccessHelper.OpenRecordsetEx_WithLocation(_connection, _reportSource, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "InfotblScheduleMain] where LOWER(TaskName) = " & mGlob.Quotes(LCase(_taskName)), mGlob.CursorLocationEnum.adUseClient)
            Else
                End
            End If
        End If

        ' The TaskType of the first matching row is stored in _folderPath, which drives the
        ' branches below. Closing the recordset keeps the object, so it can be reopened on the
        ' same connection.
        _folderPath = _reportSource.Fields("TaskType").value
        _reportSource.Close()

        ' Any other task type leaves _exportCount at 0 and falls into the first branch below. A
        ' standard task of the report catalogue's IDs (as the Power Export wizard stores them) gets
        ' their category too, 1 for the domain, user and resource reports.
        If _folderPath = "Built-in" Or _folderPath = "Standard" Then
            GetUserAndShareListSelectionProperties(_taskName, mGlob.CurrentPath("NTFSSAInfo.src", True), _exportCount, _hasDetailFlag, _hasSummaryFlag)
        ElseIf _folderPath = "Security Vulnerabilities" Then ''securtyaudittask
            GetScheduledReportUserAndShareListProperties(_taskName, mGlob.CurrentPath("NTFSSAInfo.src", True), _hasDetailFlag, _hasSummaryFlag)
            ' Security vulnerability tasks are always category 3, whatever the catalogue lookup
            ' would give.
            _exportCount = 3
        End If

        ' Categories 0 and 1 use the progress bar, with one maximum step pair per schedule row.
        ' Categories 2 and 3 use the text boxes with a fixed maximum of 6. Any other value creates
        ' no progress control here.
        If _exportCount = 0 Or _exportCount = 1 Then ''Permission audit,Report
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                _reportSource.Open("Select * From tblSchedules Where lcase(TaskName) = " & mGlob.Quotes(LCase(_taskName)), _connection, 2, 3)
            Else
                DataAccessHelper.OpenRecordsetEx_WithLocation(_connection, _reportSource, "Select * From [" & ADConnectionManager.GetSQLTablesName() & "InfotblSchedules] Where LOWER(TaskName) = " & mGlob.Quotes(LCase(_taskName)), mGlob.CursorLocationEnum.adUseClient)
            End If
            ' End stops the process without raising FormClosed. The close handler is therefore
            ' called by hand first, so the recordset and connection are released.
            If _reportSource.EOF Then
                HandleFormClosed(Me, New System.Windows.Forms.FormClosedEventArgs(CloseReason.UserClosing))
                End
            End If
            _progressControl = New NTFSAuditorSchedule.FennodexProgressControl
            _progressControl.Initialize()
            ' RecordCount is available here because of the client-side cursor. For example, 5
            ' schedule rows give a maximum of 10.
            _progressControl.Maximum = _reportSource.recordcount * 2
            _reportSource.Close()


            txtStatus.Visible = False
            txtFolderName.Visible = False
            fennodexProgBar.Visible = True
            LblStatus.Visible = True
        ElseIf _exportCount = 2 Or _exportCount = 3 Then ''Scanning,Security Audit Report
            txtStatus.Text = ""
            txtFolderName.Text = ""

            txtStatus.Visible = True
            txtFolderName.Visible = True
            LblStatus.Visible = False

            _progressControl = New NTFSAuditorSchedule.FennodexProgressControl
            _progressControl.Initialize()
            _progressControl.Maximum = 6
        End If
    End Sub


    ''' <summary>
    ''' With IncludeBackSlash, a "\" is added only when StartupPath does not already end with one,
    ''' so "Tools" plus "a.xml" becomes "Tools\a.xml". Without it, the two strings are joined
    ''' directly.
    ''' </summary>
    Public Function ProgramFilePath(ByRef AStr_FileName As String, Optional ByVal IncludeBackSlash As Boolean = True) As String
        If IncludeBackSlash Then
            ProgramFilePath = System.Windows.Forms.Application.StartupPath & IIf(Not Strings.Right(System.Windows.Forms.Application.StartupPath, 1) = "\", "\", "") & AStr_FileName
        Else
            ProgramFilePath = System.Windows.Forms.Application.StartupPath & AStr_FileName
        End If
    End Function


    Private Sub HandleFormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Releases the two objects that the load handler leaves open.
        mGlob.CloseRecordset(_reportSource, True)
        mGlob.CloseConnection(_connection)
    End Sub

    ''' <summary>
    ''' AStr_DbFullPath is a file path for Access but is used as the database name for SQL Server. A
    ''' custom header begins with a tab, so element 0 is skipped: "\tName\tSize" gives two columns,
    ''' headed Name and Size, matching the two tabs counted.
    ''' </summary>
    Public Sub FillDGrid(ByRef Grd As System.Windows.Forms.DataGridView, ByVal AStr_Query As String, ByRef AStr_DbFullPath As String, Optional ByRef AStr_GrdHeader As String = "", Optional ByRef blnMergeCol2 As Boolean = False, Optional ByRef blnClearGrid As Boolean = True)
        '<EhHeader>
        On Error GoTo FillDGrid_Err
        '</EhHeader>
        Dim lngCols As Short

        Dim AConPr As Object 'ADODB.Connection
        Dim ARsPr As Object
        Dim GrdHdr() As String

        AConPr = Nothing
        ARsPr = Nothing


        If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            AConPr = CreateObject("ADODB.Connection")
            ARsPr = CreateObject("ADODB.Recordset")

            Grd.Parent.Refresh()
            AConPr.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DbFullPath)
            ARsPr.CursorLocation = 3
            ARsPr.Open(AStr_Query, AConPr, 2, 3)
        Else
            If mGlob.OpenDBConnectionEx(AConPr, AStr_DbFullPath) Then
                DataAccessHelper.OpenRecordsetEx_WithLocation(AConPr, ARsPr, AStr_Query, mGlob.CursorLocationEnum.adUseClient)
            End If
        End If

        ' Requery reruns the query before the row count is checked.
        ARsPr.Requery()
        ' With no rows the method goes to the closing steps before the grid is touched.
        If ARsPr.recordcount > 0 Then

        Else
            GoTo FillDGrid_Err
        End If


        ' Errors while sizing columns and setting headers are ignored, for example a header string
        ' that names more columns than the grid was given.
        On Error Resume Next

        With Grd
            If blnClearGrid Then .ColumnCount = 0
            If AStr_GrdHeader = "" Then
                .ColumnCount = ARsPr.Fields.Count
            Else
                .ColumnCount = CountOccurrences(AStr_GrdHeader, vbTab)
            End If

            If AStr_GrdHeader = "" Then
                For lngCols = 0 To .ColumnCount - 1
                    .Columns.Item(lngCols).HeaderText = ARsPr.Fields.Item(lngCols).Name
                Next
            Else
                ' With a custom header, one row already exists before the copy loop, so the first
                ' record lands in row index 1 and row 0 stays empty.
                .RowCount = 1
                GrdHdr = AStr_GrdHeader.Split(vbTab)
                For lngCols = 1 To UBound(GrdHdr)
                    .Columns.Item(lngCols - 1).HeaderText = GrdHdr(lngCols)
                Next
                Erase GrdHdr
            End If
        End With

        ' An error while copying rows now jumps to the cleanup. Rows already added stay in the
        ' grid.
        On Error GoTo FillDGrid_Err

        With Grd
            Do Until ARsPr.EOF
                ' Each record adds one row and fills it column by column, by position. The grid's
                ' column count limits how many fields are read.
                .RowCount = .RowCount + 1
                For lngCols = 0 To .ColumnCount - 1
                    ' Values equal to "Yes" or "No" are stored as the field value itself. Every
                    ' other value goes through Nvl, so a null cell becomes an empty string.
                    If mGlob.Nvl(ARsPr.Fields.Item(lngCols).value, "") = "Yes" Or mGlob.Nvl(ARsPr.Fields.Item(lngCols).value, "") = "No" Then
                        .Rows(.RowCount - 1).Cells(lngCols).value = ARsPr.Fields.Item(lngCols).value
                    Else
                        .Rows(.RowCount - 1).Cells(lngCols).value = mGlob.Nvl(ARsPr.Fields.Item(lngCols).value, "")
                    End If

                Next
                ARsPr.MoveNext()
            Loop
        End With

FillDGrid_Err:
        ' The cleanup runs after both success and error. Resume Next stops closing an object that
        ' never opened from raising a new error.
        On Error Resume Next

        With Grd
            If _dataHandler.GStr_Resource = "Reports" Then
            ElseIf _dataHandler.GStr_Tab = "Resources-Folders" Or _dataHandler.GStr_Tab = "Resources-Files" Then
            End If
        End With

        ARsPr.Close()
        AConPr.Close()
        ARsPr = Nothing
        AConPr = Nothing
    End Sub

End Class
