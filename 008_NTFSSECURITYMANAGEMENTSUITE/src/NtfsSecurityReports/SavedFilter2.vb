Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.Utilities
Imports NTFSChangeAuditorAnalyser
Imports NTFSChangeAuditorAnalyser.Database
Imports System.Data.SqlClient
Namespace NtfsSecurityReports
''' <summary>
''' Stores, lists, loads and deletes named report filters in a table with the columns Filter Name,
''' Report ID, Field and Condition. On every call it reads ADConnectionManager.BackEndDatabase to
''' choose between the Access file (through ADO or OLE DB) and SQL Server. One saved filter is one
''' row: Field holds the field-list text, and Condition holds the list-box conditions joined with
''' '|'. ParseFilterCondition rewrites each condition as it is saved and as it is loaded.
''' GetSQLQueryForFilter and GetAdvancedFilterQuery turn the row named by SavedFilterName and
''' ReportID back into query text.
''' </summary>
Friend Class SavedFilter2

#Region " Class Variables "
    ''' <summary>
    ''' Passed to mGlob.WriteToLog as the module label for each log entry in this class. It is a
    ''' public field, so any caller can change the label.
    ''' </summary>
    Public MODULE_NAME As String = "SavedFilter"
    ''' <summary>
    ''' Holds the report type as text produced by the ReportID setter's implicit conversion, and the
    ''' getter converts it back. Queries never read this field directly; they use
    ''' ReportID.ToString().
    ''' </summary>
    Private strReportID As String
    ''' <summary>
    ''' Stays at SavedFilterModeNone (0) until the Mode setter assigns New or Edit. While it is
    ''' None, SaveFilter writes no filter rows, although it still reports success.
    ''' </summary>
    Private strSavedFilterMode As FilterMode
    Private strFilterName As String
    ''' <summary>
    ''' The table that every query in this class targets. The constructor assigns it only on the SQL
    ''' Server path, with either a machine-prefixed or a plain name. Under Access it holds whatever
    ''' was given to FilterTable.
    ''' </summary>
    Private strFilterTable As String
    Private strReporttable As String
    ''' <summary>
    ''' These four fields and blnIsSQLServerDefaultInstance are passed to
    ''' GetSQLServerSettingsFromXML each time SQLDBName is read. Within this class, only
    ''' blnIsSQLServerDefaultInstance is examined afterwards, to pick the database name.
    ''' </summary>
    Private strSQLServerName As String
    Private strSQLUserName As String
    Private strSQLPassword As String
    Private blnIsSQLServerDefaultInstance As Boolean
    Private strSQLAuthenticationMethod As AuthenticationMode2
    ''' <summary>
    ''' Path of the Access database that every Access connection in this class opens. It stays empty
    ''' until a caller sets it or CreateMDBSaveFilterTables fills in the default ChangeAuditor.dat
    ''' path.
    ''' </summary>
    Private strMDBFileName As String
#End Region

#Region " Class Properties "

    'Get and Set MDB Filename
    Public Property MDBFileName() As String
        Get
            Return strMDBFileName
        End Get
        Set(ByVal value As String)
            strMDBFileName = value
        End Set
    End Property

    'Get and Set SavedFilter Mode
    Public Property Mode() As FilterMode
        Get
            Return strSavedFilterMode
        End Get
        Set(ByVal value As FilterMode)
            ' A None value is refused with a warning and the previous mode is kept. Because this
            ' setter is the only writer of the field, the mode can leave None but cannot return to
            ' it.
            If value <> FilterMode.SavedFilterModeNone Then
                strSavedFilterMode = value
            Else
                MessageBox.Show("Invalid mode value.",
                                "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Set
    End Property

    'Get and Set ReportID
    Public Property ReportID() As AuditReportType
        Get
            ' Converts the stored text back to the enum. The setter below stores the enum through
            ' implicit conversion to String, so the two directions must stay symmetric.
            Return CType(strReportID, AuditReportType)
        End Get
        Set(ByVal value As AuditReportType)
            strReportID = value
        End Set
    End Property

    'Get and Set Filter Table
    Public Property FilterTable() As String
        Get
            Return strFilterTable
        End Get
        Set(ByVal value As String)
            ' Replaces the table chosen by the constructor. Every query reads strFilterTable at
            ' call time, so the change applies to all later calls.
            strFilterTable = value
        End Set
    End Property

    'Get and Set Saved Filter Name
    Public Property SavedFilterName() As String
        Get
            Return strFilterName
        End Get
        Set(ByVal value As String)
            ' Read by GetSQLQueryForFilter, GetAdvancedFilterQuery and GetFieldstoSelect.
            ' SaveFilter and DeleteFilter take the name as an argument instead.
            strFilterName = value
        End Set
    End Property

    Public ReadOnly Property SQLDBName() As String
        Get
            ' Re-reads the server settings on every access, so each read costs a settings lookup.
            ' The constructor reads SQLDBName twice in a row.
            GetSQLServerSettingsFromXML(strSQLServerName, strSQLAuthenticationMethod, _
                                      strSQLUserName, strSQLPassword, _
                                      blnIsSQLServerDefaultInstance)

            ' Example with machine name HOST1: a default instance gives mGlob.NTFS_AUDITOR
            ' followed by "-HOST1", and any other instance gives the bare NTFS_AUDITOR name. The
            ' constructor and CreateSavedFilterTable test for that bare name when choosing the
            ' table name.
            If blnIsSQLServerDefaultInstance = True Then
                Return mGlob.NTFS_AUDITOR & "-" & My.Computer.Name
            Else
                Return mGlob.NTFS_AUDITOR
            End If
        End Get
    End Property

    ''' <summary>
    ''' Values the Mode property accepts. None is the unset default and is rejected by the setter.
    ''' New makes SaveFilter check for a duplicate before inserting, and Edit replaces the filter's
    ''' existing rows.
    ''' </summary>
    Public Enum FilterMode
        SavedFilterModeNone = 0
        SavedFilterModeNew = 1
        SavedFilterModeEdit = 2
    End Enum

#End Region

#Region " Class Constructor "

    ''' <summary>
    ''' Makes sure the saved-filter table exists as soon as an instance is built. Access goes
    ''' through CreateMDBSaveFilterTables. SQL Server opens its own connection, picks the table name
    ''' and creates the table when it is missing. Failures are not reported to the caller; a
    ''' connection that does not open just leaves strFilterTable unset.
    ''' </summary>
    Public Sub New()
        Dim strSQLQuery As String = ""
        Dim sqlcnFilterSQLCN As SqlConnection = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CreateMDBSaveFilterTables()
        Else

            If OpenSQLConnectionEx(SQLDBName, sqlcnFilterSQLCN, "", "") = True Then
                ' SQLDBName equals the bare NTFS_AUDITOR name only for a non-default instance.
                ' That case gets a table named after the machine, such as HOST1NTFS_Saved_Filters.
                ' The default-instance database, already named per machine, uses
                ' NTFS_Saved_Filters. CreateSavedFilterTable repeats this rule, so the two must
                ' agree.
                If String.Equals(SQLDBName, mGlob.NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase) Then
                    strFilterTable = System.Environment.MachineName & "NTFS_Saved_Filters"
                Else
                    strFilterTable = "NTFS_Saved_Filters"
                End If
                'check if the table exists
                If Not DoesTableExistsInDatabase(sqlcnFilterSQLCN, FilterTable) Then
                    ' String.Format has no placeholders here, so the result is just the
                    ' concatenated text. The four columns, in this order, are what the positional
                    ' INSERT in SaveFilterDetailsinDB fills. nvarchar(max) lets Field and
                    ' Condition hold a whole joined list.
                    strSQLQuery = String.Format("Create Table [" & FilterTable & "]([Filter Name] nvarchar(255), " &
                                                "[Report ID] nvarchar(50), [Field] nvarchar(max), [Condition] nvarchar(max))")

                    ExecuteQuery(strSQLQuery, sqlcnFilterSQLCN, "CreateSavedFilter")
                End If
            End If
            ' Closed whenever a connection object came back, whether or not the open succeeded.
            If Not sqlcnFilterSQLCN Is Nothing Then
                CloseSQLConnection(sqlcnFilterSQLCN, False)
            End If
        End If
    End Sub

#End Region

#Region " Class Functions "

    ''' <summary>
    ''' Loads the combo object with the supplied fields list
    ''' </summary>
    ''' <param name="objCombo">Combo box object</param>
    ''' <param name="strFieldsList">String array that holds the list of fields</param>
    ''' <returns>Boolean</returns>
    Public Function LoadFieldsToCombo(ByRef objCombo As ComboBox, Optional ByRef strFieldsList() As String = Nothing) As Boolean
        ' A Nothing or empty array leaves the combo untouched and still returns True; False comes
        ' only from a logged exception. When items exist, index 0 becomes the "--Select--"
        ' placeholder, so array element i lands at combo index i + 1.
        Try
            If (strFieldsList IsNot Nothing) Then
                If strFieldsList.Length > 0 Then
                    objCombo.Items.Clear()
                    objCombo.Items.Add("--Select--")
                    For Each element As String In strFieldsList
                        ' Each field is trimmed before it is added, so padded names appear without
                        ' surrounding spaces.
                        objCombo.Items.Add(element.Trim())
                    Next

                    Return True
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, exp.Message, MODULE_NAME, "LoadFieldsToCombo")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Populates the supplied combo box with the list of operators
    ''' which would be applicable for the given field type
    ''' </summary>
    ''' <param name="objCombo">Combo box object</param>
    ''' <param name="iFieldType">Field type (as available in ADO)</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function LoadFilterOperatorsToCombo(ByRef objCombo As ComboBox, ByVal iFieldType As Short) As Boolean

        Dim blnSuccess As Boolean = False

        ' -1 means no field type: the combo is left exactly as it was and the function returns
        ' False.
        If iFieldType <> -1 Then
            objCombo.Items.Clear()
            ' The typed text is cleared as well, so an operator entered for the previous field
            ' does not linger.
            objCombo.Text = ""
            ' Codes follow ADO's DataTypeEnum. 200, 201 and 202 are text types and get the pattern
            ' operators. 7 is adDate and gets ordering comparisons. Any other code gets only
            ' equality and inequality.
            Select Case iFieldType
                Case 200, 201, 202
                    objCombo.Items.Add("=")
                    objCombo.Items.Add("<>")
                    ' These six operator texts are compared literally in ParseFilterCondition and
                    ' PrepareFilterCondition. Renaming one here stops it from being translated
                    ' into LIKE.
                    objCombo.Items.Add("starts with")
                    objCombo.Items.Add("does not start with")
                    objCombo.Items.Add("ends with")
                    objCombo.Items.Add("does not end with")
                    objCombo.Items.Add("contains")
                    objCombo.Items.Add("does not contain")
                Case 7
                    objCombo.Items.Add("=")
                    objCombo.Items.Add("<>")
                    objCombo.Items.Add(">")
                    objCombo.Items.Add(">=")
                    objCombo.Items.Add("<")
                    objCombo.Items.Add("<=")
                Case Else
                    objCombo.Items.Add("=")
                    objCombo.Items.Add("<>")
            End Select
            blnSuccess = True
        End If

        LoadFilterOperatorsToCombo = blnSuccess
    End Function

    ''' <summary>
    ''' Loads the conditions stored in database for the
    ''' supplied filter name and saves it to a consolidated
    ''' string array
    ''' </summary>
    ''' <param name="strFilterName">Saved filter name</param>
    ''' <param name="strReportID">Report ID</param>
    ''' <param name="objListBox">List box object to store the filter conditions</param>
    ''' <remarks></remarks>
    Public Function LoadFilterConditions(ByRef strFilterName As String, ByRef strReportID As AuditReportType, ByRef objListBox As ListBox) As Boolean

        Dim varFilterConditions As Object = Nothing
        Dim blnSuccess As Boolean = False
        Dim i As Short
        Dim iFlags As Short
        LoadFilterConditions = False
        ' The list box is cleared before loading, so it is left empty on any failure.
        objListBox.Items.Clear()

        ' Flags 9 is 8 + 1. Bit 1 makes ParseFilterCondition turn stored ANSI date text that
        ' IsDate rejects into a Date for display. ISFilterApplied is passed as False.
        iFlags = 9
        If GetFilterConditions(strFilterTable, strFilterName, strReportID, varFilterConditions, iFlags, False) = True Then
            If IsNothing(varFilterConditions) = False Then
                For i = 0 To UBound(varFilterConditions)
                    ' VB's string comparison treats Nothing as empty, so unfilled array slots are
                    ' skipped along with empty strings.
                    If varFilterConditions(i) <> String.Empty Then
                        objListBox.Items.Add(varFilterConditions(i))
                    End If
                Next

                ' True requires both a successful read and a non-Nothing array. A filter with no
                ' stored condition text returns False and leaves the list empty.
                blnSuccess = True
            End If
        End If

        LoadFilterConditions = blnSuccess
    End Function

    ''' <summary>
    ''' Function that creates SavedFilter table in database
    ''' </summary>
    ''' <param name="sqlcn">SQLConnection</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function CreateSavedFilterTable(ByVal sqlcn As SqlConnection) As Boolean
        Dim strSQLQuery As String = ""
        Dim strTableName As String = ""
        Try
            ' Only an open connection is used; a closed one falls through and returns the default
            ' False. True is returned when the table already exists, or once CREATE TABLE has been
            ' issued, without checking ExecuteQuery's result.
            If sqlcn.State = ConnectionState.Open Then
                ' Uses the same naming rule as the constructor, but computes the name into a
                ' local, so this method does not update strFilterTable.
                If String.Equals(SQLDBName, mGlob.NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase) Then
                    strTableName = System.Environment.MachineName & "NTFS_Saved_Filters"
                Else
                    strTableName = "NTFS_Saved_Filters"
                End If
                'check if the table exists
                If Not DoesTableExistsInDatabase(sqlcn, strTableName) Then
                    strSQLQuery = String.Format("Create Table [" & strTableName & "]([Filter Name] nvarchar(255), " &
                                                "[Report ID] nvarchar(50),[Field] nvarchar(max),[Condition] nvarchar(max))")

                    Call ExecuteQuery(strSQLQuery, sqlcn, "CreateSavedFilter")
                End If
                Return True
            End If
        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, exp.Message, MODULE_NAME, "CreateSavedFilterTable")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates SavedFilters tables in database
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function CreateMDBSaveFilterTables() As Boolean

        Dim strSQLQuery As String = ""
        Dim strTable As String = ""
        Dim objADOMDBConnection As Object

        Try
            ' ADO is late-bound through COM, so Execute, State and Close are resolved at run time.
            objADOMDBConnection = CreateObject("ADODB.Connection")

            'set the path to mdb, if not set
            If String.IsNullOrEmpty(MDBFileName) Then
                ' Fills in the default Access path through the MDBFileName property, so later
                ' calls on this instance reuse it.
                MDBFileName = mGlob.CurrentPath("ChangeAuditor.dat", True)
            End If

            If OpenConnection(objADOMDBConnection, MDBFileName) Then
                'set the table name
                strTable = "NTFS_Saved_Filters"
                ' Under Access the table name is fixed here and is not copied into strFilterTable.
                ' TEXT and MEMO mirror the SQL Server nvarchar columns in the same order, which
                ' keeps the positional INSERT valid on both backends.
                If DataHandler.TableExists(MDBFileName, strTable) = False Then
                    strSQLQuery = String.Format("Create Table [" & strTable & "]([Filter Name] TEXT(255), " &
                                                "[Report ID] TEXT(50), [Field] MEMO, [Condition] MEMO)")

                    objADOMDBConnection.Execute(strSQLQuery, , adExecuteNoRecords) 'create the table
                End If
                ' True only when the file opened; if it cannot be opened, the result stays at the
                ' default False.
                CreateMDBSaveFilterTables = True
            End If

        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, exp.Message, MODULE_NAME, "CreateMDBSaveFilterTables")
            CreateMDBSaveFilterTables = False
        Finally
            ' State 0 is ADO's closed state, so Close runs only for an open connection. This
            ' Finally runs on both success and error.
            If objADOMDBConnection IsNot Nothing AndAlso objADOMDBConnection.State <> 0 Then objADOMDBConnection.Close()
        End Try

    End Function

    ''' <summary>
    ''' Saves a filter to database
    ''' </summary>
    ''' <param name="strFilterName">Saved filter name</param>
    ''' <param name="objFilterConditionsListBox">List box object which contains the filter conditions</param>
    ''' <param name="objFieldsListComboBox">Combo box contains the list of fields</param>
    ''' <param name="strFieldList">string array holding the field list</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function SaveFilter(ByVal strFilterName As String, ByRef objFilterConditionsListBox As ListBox, ByRef objFieldsListComboBox As ComboBox, _
        Optional ByVal strFieldList As String = "") As Boolean

        Dim blnSuccess As Boolean = False
        Dim sqlCon As SqlConnection = Nothing
        SaveFilter = False

        Try

            ' An empty name exits inside Try, so the Finally still runs: the result is False and
            ' any connection is closed.
            If String.IsNullOrEmpty(strFilterName) Then
                MessageBox.Show("Filter name cannot be empty.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            If String.IsNullOrEmpty(ReportID.ToString()) Then
                MessageBox.Show("Invalid report type.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            ' Access path: make sure the table exists, then refuse a New name already used for
            ' this report. For Edit, SaveFilterDetailsinDB deletes the old rows itself before
            ' inserting.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'create SavedFilters table if not present
                CreateMDBSaveFilterTables()

                If String.IsNullOrEmpty(strFilterName) = False AndAlso Mode = FilterMode.SavedFilterModeNew Then
                    ' The duplicate check uses filter name plus report ID, so the same name can
                    ' exist once per report type. Locate returns False when its query fails, which
                    ' lets the save go ahead.
                    If Locate(strFilterTable, strFilterName, ReportID) = True Then
                        MessageBox.Show("A saved filter called " & Quotes(strFilterName) & " already exists.",
                        "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Function
                    End If
                    SaveFilterDetailsinDB(strFilterName, strFieldList, objFilterConditionsListBox, ReportID)
                End If

                If Mode = FilterMode.SavedFilterModeEdit Then
                    SaveFilterDetailsinDB(strFilterName, strFieldList, objFilterConditionsListBox, ReportID)
                End If

                ' Success here means the steps ran. SaveFilterDetailsinDB shows its own
                ' confirmation and rethrows its errors into the Catch below, which turns the
                ' result False.
                blnSuccess = True
            Else
                'open SQLConnection and check for the existence of Saved Filter tables

                If OpenSQLConnectionEx(SQLDBName, sqlCon, "", "") = True Then
                    'check if the table exists
                    If DoesTableExistsInDatabase(sqlCon, strFilterTable) = False Then
                        ' The table is created over this connection, which stays open until the
                        ' Finally. Locate and SaveFilterDetailsinDB open connections of their own.
                        CreateSavedFilterTable(sqlCon)
                    End If
                End If

                ''STE: End: 591830

                If String.IsNullOrEmpty(strFilterName) = False AndAlso Mode = FilterMode.SavedFilterModeNew Then
                    If Locate(strFilterTable, strFilterName, ReportID) = True Then
                        MessageBox.Show("A saved filter called " & Quotes(strFilterName) & " already exists.",
                        "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Function
                    End If
                    SaveFilterDetailsinDB(strFilterName, strFieldList, objFilterConditionsListBox, ReportID)
                End If

                blnSuccess = True

                If Mode = FilterMode.SavedFilterModeEdit Then
                    ' On SQL Server, Edit removes the filter's rows here, and
                    ' SaveFilterDetailsinDB deletes them again before its INSERT. The insert
                    ' therefore starts from no rows for that name and report.
                    Call ZapSQLTable(strFilterTable, SQLDBName, "[Filter Name] =" & Quotes(strFilterName) & "AND [Report ID] = " & Quotes(ReportID.ToString()))
                    Call SaveFilterDetailsinDB(strFilterName, strFieldList, objFilterConditionsListBox, ReportID)
                End If
            End If

        Catch exp As Exception
            ' Any exception, including the one SaveFilterDetailsinDB rethrows after logging, is
            ' shown to the user, logged again, and turns the result False.
            blnSuccess = False
            MessageBox.Show(exp.Message, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            mGlob.WriteToLog(Err.Number, exp.Message, MODULE_NAME, "SaveFilter")
        Finally
            ' Assigning the result in Finally makes every exit, including the Exit Function paths,
            ' return blnSuccess.
            SaveFilter = blnSuccess
            If sqlCon IsNot Nothing Then
                CloseSQLConnection(sqlCon, False)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Locates the search criteria (filter name) in the supplied tables
    ''' </summary>
    ''' <param name="strTable">Table name</param>
    ''' <param name="strFilterName">Saved filter name</param>
    ''' <param name="strReportID">Report ID</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function Locate(ByVal strTable As String, ByVal strFilterName As String, ByVal strReportID As AuditReportType) As Boolean

        Dim blnSuccess As Boolean = False
        Dim blnFound As Boolean = False
        Dim strQuery As String
        Dim strWhereClause As String = String.Empty
        Dim objOleDBConnection As OleDb.OleDbConnection

        Try
            blnFound = False
            blnSuccess = False

            ' An enum's ToString gives its member name, and that text is what [Report ID] holds.
            ' Matches therefore depend on the AuditReportType member names staying unchanged.
            If String.IsNullOrEmpty(strReportID.ToString()) = False Then
                strWhereClause = " AND [Report ID] = " & Quotes(strReportID.ToString())
            End If

            ' The query always targets the strFilterTable field, with both values delimited by
            ' Quotes. Example: name F1 and report R1 give SELECT [Filter Name] FROM [table] WHERE
            ' [Filter Name] = quoted F1 AND [Report ID] = quoted R1.
            strQuery = "SELECT [Filter Name] FROM [" & strFilterTable & "]" &
                        " WHERE [Filter Name] = " & Quotes(strFilterName)

            strQuery = strQuery & strWhereClause
            ' Access runs the check over an OLE DB connection to MDBFileName. For SQL Server,
            ' HasDataExists receives the database name, and no connection is opened in this
            ' method.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If OpenOLEDBConnection(objOleDBConnection, MDBFileName) = True Then
                    blnSuccess = HasDataExistsinMDB(strFilterTable, objOleDBConnection, strQuery)
                End If
            Else
                blnSuccess = HasDataExists(SQLDBName, strFilterTable, strQuery)
            End If
        Catch exp As Exception
            ' Errors are shown and become False, so a caller cannot tell a failed lookup from a
            ' missing filter.
            blnSuccess = False
            MessageBox.Show(exp.Message, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            blnFound = blnSuccess
            ' objOleDBConnection is assigned only on the Access path; on SQL Server it stays
            ' Nothing and nothing is closed here.
            If objOleDBConnection IsNot Nothing Then
                CloseOLEDBConnection(objOleDBConnection)
            End If
            strQuery = Nothing
            strWhereClause = Nothing
        End Try

        Locate = blnFound

    End Function

    ''' <summary>
    ''' Saves the filter values to the respective database
    ''' </summary>
    ''' <param name="strFilterName">Saved filter name</param>
    ''' <param name="strFieldList">String array holding the field list</param>
    ''' <param name="objFilterConditionsListBox">list object store filter conditions</param>
    ''' <param name="strReportID">Report ID</param>
    ''' <remarks></remarks>
    Private Sub SaveFilterDetailsinDB(ByVal strFilterName As String,
                                      ByVal strFieldList As String, _
                                      ByRef objFilterConditionsListBox As ListBox, _
                                      ByVal strReportID As AuditReportType)

        Dim strSQLQuery As String = String.Empty
        Dim strDeleteQuery As String = String.Empty
        Dim sqlDataReader As SqlDataReader = Nothing
        Dim objADOReturn As Object = Nothing
        Dim i As Short
        Dim iFlags As Integer
        Dim sqlConn As SqlConnection = Nothing
        Dim strFilterCondition As String = String.Empty
        Dim strFieldsList As String = String.Empty
        Dim strFilterConditionList As String = String.Empty
        Dim strFormattedFilterCondition As String = String.Empty

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objADOReturn = CreateObject("ADODB.Connection")
                If OpenConnection(objADOReturn, MDBFileName) = True Then
                    ' The delete uses the ReportID property while the INSERT below uses the
                    ' strReportID argument. SaveFilter passes ReportID to both, so they match.
                    ' Deleting first keeps one row per name and report.
                    If Len(Trim(strFilterName)) > 0 Then
                        'Delete existing conditions
                        strDeleteQuery = String.Format("DELETE FROM [{0}] WHERE [Filter Name] = {1} AND [Report ID] = {2}", strFilterTable, Quotes(strFilterName), Quotes(ReportID.ToString()))
                        objADOReturn.Execute(strDeleteQuery, , adExecuteNoRecords)
                    End If

                    strFieldsList = strFieldList.Trim().ToString()
                    ' The rows above are deleted even when the field list is blank, but nothing is
                    ' inserted in that case, so saving with no fields removes the stored filter.
                    If Len(strFieldsList) > 0 Then
                        strFilterConditionList = ""
                        'for each condition, prepare the condition to save in database
                        For i = 0 To objFilterConditionsListBox.Items.Count - 1
                            'format the condition for number/date formatting
                            strFilterCondition = CType(objFilterConditionsListBox.Items.Item(i), String)
                            'flag 10 to convert UI date format to that acceptable to data source
                            iFlags = 10
                            ' Flags 10 is 8 + 2. Conditions delimited by # or using a pattern
                            ' operator make ParseFilterCondition return True, and its rebuilt text
                            ' replaces the list text. A plain comparison such as [Path] = 'x'
                            ' returns False and is stored unchanged. The item goes through CStr,
                            ' so the ByRef rewrite inside the parser leaves the list box alone.
                            If Me.ParseFilterCondition(CStr(objFilterConditionsListBox.Items.Item(i)), strFormattedFilterCondition, CType(iFlags, Short), strReportID) = True Then
                                'condition = formatted value
                                strFilterCondition = strFormattedFilterCondition
                            End If

                            If String.IsNullOrEmpty(strFilterConditionList) = False Then
                                ' Conditions are joined with '|', the separator
                                ' GetFilterConditions splits on, so a condition containing '|'
                                ' comes back as two entries. Example: items [A] = 'x' and AND [B]
                                ' = 'y' are stored as [A] = 'x'|AND [B] = 'y'.
                                strFilterConditionList = strFilterConditionList & "|" & strFilterCondition
                            Else
                                strFilterConditionList = strFilterCondition
                            End If
                        Next i

                        ' Values are positional and follow the column order Filter Name, Report
                        ' ID, Field, Condition used when the table is created.
                        strSQLQuery = "INSERT INTO [" & strFilterTable & "] Values(" & Quotes(strFilterName) & "," & Quotes(strReportID.ToString()) & "," & Quotes(strFieldsList) & "," & Quotes(strFilterConditionList) & ")"
                        objADOReturn.Execute(strSQLQuery, , adExecuteNoRecords)

                        ' On Access the confirmation follows Execute without checking a result. An
                        ' Execute error skips it and goes to the Catch instead.
                        MessageBox.Show("Filter settings saved successfully.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        mGlob.WriteToLog(Err.Number, "Filter Settings saved successfully", MODULE_NAME, "SaveFilterDetailsinDB")
                    End If
                End If
            Else
                If OpenSQLConnectionEx(SQLDBName, sqlConn, "", "") = True Then
                    'Delete existing conditions
                    If Len(Trim(strFilterName)) > 0 Then
                        ' ZapSQLTable receives the table, the database name and a WHERE text for
                        ' this filter's rows. Apart from the delete and execute calls, the SQL
                        ' Server branch mirrors the Access branch step for step.
                        Call ZapSQLTable(strFilterTable, SQLDBName, "[Filter Name] = " & Quotes(strFilterName) & " AND[Report ID] = " & Quotes(ReportID.ToString()))
                    End If

                    strFieldsList = strFieldList.Trim().ToString()
                    If Len(strFieldsList) > 0 Then
                        strFilterConditionList = ""
                        'for each condition, prepare the condition to save in database
                        For i = 0 To objFilterConditionsListBox.Items.Count - 1
                            strFilterCondition = CType(objFilterConditionsListBox.Items.Item(i), String)
                            'flag 10 to convert UI date format to that acceptable to data source
                            iFlags = 10
                            If Me.ParseFilterCondition(CStr(objFilterConditionsListBox.Items.Item(i)), strFormattedFilterCondition, CType(iFlags, Short), strReportID) = True Then
                                'condition = formatted value
                                strFilterCondition = strFormattedFilterCondition
                            End If

                            If String.IsNullOrEmpty(strFilterConditionList) = False Then
                                strFilterConditionList = strFilterConditionList & "|" & strFilterCondition
                            Else
                                strFilterConditionList = strFilterCondition
                            End If
                        Next i
                        strSQLQuery = "INSERT INTO [" & strFilterTable & "] Values(" & Quotes(strFilterName) & "," & Quotes(strReportID.ToString()) & "," & Quotes(strFieldsList) & "," & Quotes(strFilterConditionList) & ")"
                        ' The confirmation appears only when ExecuteQuery returns True; a False
                        ' result ends without a message.
                        If ExecuteQuery(strSQLQuery, sqlConn, "SaveFilterDetailsinDB") = True Then
                            MessageBox.Show("Filter settings saved successfully.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            mGlob.WriteToLog(Err.Number, "Filter Settings saved successfully", MODULE_NAME, "SaveFilterDetailsinDB")
                        End If
                    End If

                End If
            End If
        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, exp.Message, MODULE_NAME, "SaveFilterDetailsinDB")
            ' Logs and then rethrows, so SaveFilter's Catch can show the message and return False.
            Throw
        Finally
            If Not sqlConn Is Nothing Then
                CloseSQLConnection(sqlConn, False)
            End If

            'release memory used

            If objADOReturn IsNot Nothing Then
                ' Closes whichever ADO connection this call opened, on success or after the
                ' rethrow.
                If objADOReturn.State <> 0 Then objADOReturn.Close()
                objADOReturn = Nothing
            End If

            'STE: End


            strSQLQuery = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the supplied filter from database
    ''' </summary>
    ''' <param name="strFilterName">Saved filter name</param>
    ''' <param name="strReportID">Report ID</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function DeleteFilter(ByVal strFilterName As String, ByVal strReportID As AuditReportType) As Boolean
        Dim strWhereClause As String = ""
        Dim strSQLQuery As String
        Dim blnSuccess As Boolean
        Dim sqlConn As SqlConnection = Nothing
        Dim objADOConnection As Object = Nothing

        Try

            blnSuccess = False

            ' Blank or whitespace-only names are refused. The Exit Function still passes through
            ' Finally, which returns False.
            If Len(Trim(strFilterName)) = 0 Then
                MessageBox.Show("Filter name cannot be empty.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                objADOConnection = CreateObject("ADODB.Connection")
                If OpenConnection(objADOConnection, MDBFileName) = True Then
                    ' Removes every row with this name and report, which covers all rows
                    ' SaveFilterDetailsinDB could have written for them.
                    strWhereClause = " and [Report ID] = " & Quotes(strReportID.ToString)

                    strSQLQuery = "Delete from [" & strFilterTable & "] where [Filter Name] = " & Quotes(strFilterName)

                    strSQLQuery = strSQLQuery & strWhereClause
                    objADOConnection.Execute(strSQLQuery, , adExecuteNoRecords)
                    ' True means the delete was issued; nothing about the affected rows is
                    ' checked.
                    blnSuccess = True
                End If
            Else
                'open SQlConnection and delete the saved filter
                If OpenSQLConnectionEx(SQLDBName, sqlConn, "", "") = True Then
                    strWhereClause = " and [Report ID] = " & Quotes(strReportID.ToString)

                    strSQLQuery = "Delete from [" & strFilterTable & "] where [Filter Name] = " & Quotes(strFilterName)

                    strSQLQuery = strSQLQuery & strWhereClause
                    Call ExecuteQuery(strSQLQuery, sqlConn, "Delete Filter")
                    ' As on Access, True means the statement was issued; ExecuteQuery's return
                    ' value is not consulted.
                    blnSuccess = True
                End If
                'STE: End 591830
            End If
        Catch exp As Exception
            ' Errors are shown, logged under DeleteFilterSettings, and make the result False
            ' through the Finally.
            MessageBox.Show(exp.Message, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            mGlob.WriteToLog(Err.Number, exp.Message, MODULE_NAME, "DeleteFilterSettings")
            blnSuccess = False
        Finally
            DeleteFilter = blnSuccess

            If sqlConn IsNot Nothing Then
                CloseSQLConnection(sqlConn, False)
            End If

            'release memory used

            If objADOConnection IsNot Nothing Then
                If objADOConnection.State <> 0 Then objADOConnection.Close()
                objADOConnection = Nothing
            End If

            'STE: End
        End Try

    End Function

    ''' <summary>
    ''' Parses the filter condition
    ''' </summary>
    ''' <param name="strFilterCondition">Filter condition</param>
    ''' <param name="strFormattedDateValue">Filter condition after formatting the date value and extending wildcard values</param>
    ''' <param name="iFilterConditionProcessingFlags">represents the changes needs to be done with the filter condition</param>
    ''' <param name="ReportID">Report id</param>
    ''' <param name="ISFilterApplied">Boolean value</param>
    ''' <returns>Boolean</returns>
    ''' <remarks>iFilterConditionProcessingFlags can have the following flags
    '''             # - date flag to identify date values
    '''             ' - string flag to identify string values
    '''             iDate_Parenthesis_At_Beginning represents number of parenthesis used at the beginning of the condition
    '''             iDate_Parenthesis_At_End represents number of parenthesis used at the end of the condition
    '''             iFlags can have the following flags
    '''             1 - Convert date string to actual date value
    '''             2 - Convert date value to date string
    '''             4- Identify the string value enclosed in single quotes ('0000') and keep it as it is
    '''             8- Do nothing
    '''             16- Keep the condition as it is without any field name
    ''' </remarks>
    Public Function ParseFilterCondition(ByRef strFilterCondition As String, ByRef strFormattedDateValue As String, ByVal iFilterConditionProcessingFlags As Short,
                                ByVal ReportID As AuditReportType, Optional ByVal ISFilterApplied As Boolean = False) As Boolean

        Dim isDateValue As Boolean
        Dim iDate_Parenthesis_At_Beginning As Short
        Dim iDate_Parenthesis_At_End As Short
        Dim i As Short
        Dim strFieldName As String
        Dim strOperator As String
        Dim strDateValue As String
        Dim strLogicalOperator As String
        Dim strFormattedValue As String
        Dim dtAfterProcessingDateValue As Date
        Dim strChar As String = ""
        Dim strChangedOnFormattedDateValue As Date
        Dim dtAfterProcessingChangedOn As Date
        ' Any runtime error jumps to ErrHandler, which returns False with a message box. The ByRef
        ' outputs keep whatever they held at that moment.
        On Error GoTo ErrHandler

        Dim strFilterConditionValue As String = String.Empty
        strDateValue = String.Empty
        strLogicalOperator = String.Empty
        ' The output is cleared first, so a condition that reaches no formatting branch returns an
        ' empty string.
        strFormattedDateValue = String.Empty
        strOperator = String.Empty
        'Check logical operators for filter conditions that comes to save from List Box(Condition Added)

        If Mid(strFilterCondition, 1, 3) = "AND" Then
            ' 'OR' is padded to four characters like 'AND ', so the single Mid(..., 5) below
            ' strips either prefix with its space. Example: OR [A] = 'x' leaves [A] = 'x' with
            ' operator 'OR  '. strFilterCondition is ByRef, so the caller sees the stripped text.
            strLogicalOperator = "AND "
        ElseIf Mid(strFilterCondition, 1, 2) = "OR" Then
            strLogicalOperator = "OR  "
        End If

        If Not String.IsNullOrEmpty(strLogicalOperator) Then
            strFilterCondition = Mid(strFilterCondition, 5)
        End If

        strFieldName = String.Empty
        ' Counts the leading '(' and trailing ')' after the operator is removed, so AddParenthesis
        ' can restore them. Each count starts from the variable's default 0. Example: (([A] =
        ' 'x')) gives 2 and 2.
        iDate_Parenthesis_At_Beginning = GetCharCount(strFilterCondition, iDate_Parenthesis_At_Beginning, "(", False)
        iDate_Parenthesis_At_End = GetCharCount(strFilterCondition, iDate_Parenthesis_At_End, ")", True)

        ' With leading parentheses, everything before the first '[' is set aside and parsing
        ' restarts at the bracketed field name. The count above is what gets re-added at the end.
        If Mid(strFilterCondition, 1, 1) = "(" Then
            i = InStr(strFilterCondition, "[")
            strFieldName = Mid(strFilterCondition, 1, i - 1)
            strFilterCondition = Mid(strFilterCondition, i)
        End If
        ' The field is everything up to and including the first ']', so field names must be
        ' bracketed and contain no ']'. Example: [Path] contains 'abc' gives field [Path] and
        ' remainder contains 'abc'.
        i = InStr(strFilterCondition, "]")
        'get the field name
        strFilterConditionValue = Mid(strFilterCondition, 1, i)
        strFilterCondition = Trim(Mid(strFilterCondition, i + 1))
        i = 0
        'following logic collects the operator characters until the value delimiter (' or #) is reached
        isDateValue = True
        ' Collects characters into the operator until the first ' or # value delimiter, keeping
        ' spaces and trimming afterwards. For contains 'abc' the loop stops at i = 10, giving
        ' operator contains. isDateValue serves as the loop flag and leaves the loop False.
        Do While isDateValue

            strChar = Mid(strFilterCondition, i + 1, 1)
            i = i + 1
            If Trim(strChar) <> "'" And Trim(strChar) <> "#" Then
                strOperator = strOperator & strChar
            Else
                isDateValue = False
            End If
        Loop

        strOperator = Trim(strOperator)
        ' Mid from i keeps the opening delimiter, so the remainder starts with ' or #; in the
        ' example it becomes 'abc'.
        strFilterCondition = Mid(strFilterCondition, i)

        ' # marks a date: the text between the first and second # becomes strDateValue and
        ' isDateValue becomes True. A ' value is extracted the same way but leaves isDateValue
        ' False. Example: 'abc' gives i = 5 and value abc.
        If Left(strFilterCondition, 1) = "#" Then
            'can contain both date and time
            isDateValue = True
            i = InStr(2, strFilterCondition, "#")
            strDateValue = Mid(strFilterCondition, 2, i - 2)
        ElseIf Left(strFilterCondition, 1) = "'" Then
            i = InStr(2, strFilterCondition, "'")
            strDateValue = Mid(strFilterCondition, 2, i - 2)
        End If

        If isDateValue = True Then
            If Len(strFilterCondition) > i Then
                strFormattedValue = Mid(strFilterCondition, i + 1)
            End If

            ' Only the lowest of bits 1, 2 and 4 that is set is acted on, because the checks form
            ' an ElseIf chain. Flags 9 take bit 1 (ANSI text becomes a Date written as text).
            ' Flags 10 take bit 2 (a recognisable date becomes yyyyMMddHHmmss). Flags 20 take bit
            ' 4 (non-date text kept, dates converted to ANSI text).
            strChar = String.Empty
            'get the field value part and check if it needs any conversion

            'check if we need to convert the date string to actual date value
            If (iFilterConditionProcessingFlags And 1) = 1 Then
                'check if date value extracted from condition is valid
                If Not IsDate(strDateValue) Then
                    'convert the date string (in ANSI format) to date value as saved in data sources
                    strChar = ConvertANSIDateStringToDate(strDateValue)
                End If
            ElseIf (iFilterConditionProcessingFlags And 2) = 2 Then
                'check if date value extracted from condition is valid
                If IsDate(strDateValue) Then
                    'get the date value from string
                    dtAfterProcessingDateValue = CDate(strDateValue)
                    'convert the date value to ANSI date format string
                    strChar = ConvertDateToANSIDateString(dtAfterProcessingDateValue)
                End If
            ElseIf (iFilterConditionProcessingFlags And 4) = 4 Then
                If Not IsDate(strDateValue) Then
                    strChar = strDateValue
                Else
                    dtAfterProcessingDateValue = CDate(strDateValue)
                    strChar = ConvertDateToANSIDateString(dtAfterProcessingDateValue)
                End If
            End If

            'with the flags as checked earlier, now we know if the
            'value extracted was string value.. if so, we don't need
            'to put the quotes
            If String.IsNullOrEmpty(strChar) = False Then
                ' A non-empty strChar means one of the branches produced a value. With bit 4 it is
                ' quoted; without bit 4 it is wrapped in # as a date literal.
                If (iFilterConditionProcessingFlags And 4) = 4 Then
                    strFormattedDateValue = strLogicalOperator & strFilterConditionValue & strOperator & Space(1) & Quotes(strChar)
                Else
                    strFormattedDateValue = strLogicalOperator & strFilterConditionValue & Space(1) & strOperator & Space(1) & "#" & strChar & "#"
                End If
            End If

        End If

        ' The six pattern operators become LIKE text through PrepareFilterCondition, using type
        ' code 200 so its text branch applies; isDateValue becomes True, so these report a rewrite
        ' too. With bit 16 the LIKE text itself is returned, after the logical operator and a
        ' space. Without bit 16 the readable operator form is rebuilt. Example: [Path] contains
        ' 'abc' under flags 20 becomes [Path] like followed by Quotes of %abc%.
        If strOperator = "starts with" Or strOperator = "ends with" Or strOperator = "does not start with" Or strOperator = "does not end with" Or strOperator = "contains" Or strOperator = "does not contain" Then
            isDateValue = True
            strChar = PrepareFilterCondition(strFilterConditionValue, 200, strOperator, strDateValue)
            If Not String.IsNullOrEmpty(strChar) Then
                If (iFilterConditionProcessingFlags And 16) = 16 Then
                    If String.IsNullOrEmpty(strLogicalOperator) Then
                        strFormattedDateValue = strChar
                    Else
                        strFormattedDateValue = strLogicalOperator & Space(1) & strChar
                    End If
                Else
                    If String.IsNullOrEmpty(strLogicalOperator) Then
                        strFormattedDateValue = strFilterConditionValue & Space(1) & strOperator & Space(1) & Quotes(strDateValue)
                    Else
                        strFormattedDateValue = strLogicalOperator & strFilterConditionValue & Space(1) & strOperator & Space(1) & Quotes(strDateValue)
                    End If
                End If
            End If

        Else

            ' For every other operator the string is rebuilt here from the raw value, replacing
            ' whatever the date block produced. Only on Access, and only for [Change made on]
            ' (matched ignoring case), is the value parsed with CDate. It is then written as
            ' #yyyy-MM-dd hh:mm:ss tt#, a 12-hour clock with an AM/PM designator. All other cases
            ' quote the raw value.
            If String.IsNullOrEmpty(strLogicalOperator) Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If String.Equals(strFilterConditionValue, "[Change made on]", StringComparison.InvariantCultureIgnoreCase) Then
                        strChangedOnFormattedDateValue = CDate(strDateValue)
                        strFormattedDateValue = strFilterConditionValue & Space(1) & strOperator & Space(1) & "#" & strChangedOnFormattedDateValue.ToString("yyyy-MM-dd hh:mm:ss tt") & "#"
                    Else
                        strFormattedDateValue = strFilterConditionValue & Space(1) & strOperator & Space(1) & Quotes(strDateValue)
                    End If
                Else
                    strFormattedDateValue = strFilterConditionValue & Space(1) & strOperator & Space(1) & Quotes(strDateValue)
                End If
            Else
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If String.Equals(strFilterConditionValue, "[Change made on]", StringComparison.InvariantCultureIgnoreCase) Then
                        dtAfterProcessingChangedOn = CDate(strDateValue)
                        strFormattedDateValue = strLogicalOperator & strFilterConditionValue & Space(1) & strOperator & Space(1) & "#" & dtAfterProcessingChangedOn.ToString("yyyy-MM-dd hh:mm:ss tt") & "#"
                    Else
                        strFormattedDateValue = strLogicalOperator & strFilterConditionValue & Space(1) & strOperator & Space(1) & Quotes(strDateValue)
                    End If
                Else
                    strFormattedDateValue = strLogicalOperator & strFilterConditionValue & Space(1) & strOperator & Space(1) & Quotes(strDateValue)
                End If
            End If
            ' strFilterCondition is ByRef, so the caller's variable now holds the rebuilt text.
            ' For the pattern operators it keeps only the value part cut out above.
            strFilterCondition = strFormattedDateValue
        End If

        'add the parenthesis
        Call AddParenthesis(strFormattedDateValue, strLogicalOperator, iDate_Parenthesis_At_Beginning, iDate_Parenthesis_At_End)

        ' Returns True for #-delimited values and for the six pattern operators, and False for a
        ' plain quoted comparison. GetFilterConditions uses the formatted text either way;
        ' SaveFilterDetailsinDB takes it only on True.
        ParseFilterCondition = isDateValue

        Exit Function

ErrHandler:
        ' The message shows Err.Description, and the formatted output may be partly built or
        ' empty.
        ParseFilterCondition = False
        MessageBox.Show(Err.Description, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Function

    ''' <summary>
    ''' Adds the supplied number of parenthesis to the string
    ''' </summary>
    ''' <param name="strCriteria">Input string</param>
    ''' <param name="strLogicalOperatorUsed">Stores the value of logical operator used in advanced filter</param>
    ''' <param name="iDate_Parenthesis_At_Beginning">Specifies the parenthesis used at the beginning</param>
    ''' <param name="iDate_Parenthesis_At_End">Specifies the parenthesis used at the end</param>
    ''' <remarks>This will make sure that the end result string should
    ''' be reordered with the parenthesis as indicated by the user</remarks>
    Private Sub AddParenthesis(ByRef strCriteria As String, ByVal strLogicalOperatorUsed As String,
                               ByVal iDate_Parenthesis_At_Beginning As Short, ByVal iDate_Parenthesis_At_End As Short)

        Dim i As Short
        Dim strParenthesis_At_Beginning As String = String.Empty
        Dim strParenthesis_At_End As String = String.Empty

        'append parenthesis at the start of the condition
        If iDate_Parenthesis_At_Beginning > 0 Then
            ' Builds runs of '(' and ')' of the counted lengths. Example: counts 2 and 1 with
            ' operator 'AND ' turn AND [A] = 'x' into AND (([A] = 'x').
            For i = 0 To (iDate_Parenthesis_At_Beginning - 1)
                strParenthesis_At_Beginning = strParenthesis_At_Beginning & "("
            Next i
        End If

        'append parenthesis at the end of the condition
        If iDate_Parenthesis_At_End > 0 Then
            For i = 0 To (iDate_Parenthesis_At_End - 1)
                strParenthesis_At_End = strParenthesis_At_End & ")"
            Next i
        End If

        If strParenthesis_At_Beginning.Length > 0 Then

            If String.IsNullOrEmpty(strLogicalOperatorUsed) Then
                strCriteria = strParenthesis_At_Beginning & strCriteria
            Else
                ' With a logical operator, the opening run is inserted after the operator's length
                ' (4 for both 'AND ' and 'OR  '). The parentheses therefore stay inside the clause
                ' instead of landing before AND or OR.
                strCriteria = strCriteria.Insert(strLogicalOperatorUsed.Length, strParenthesis_At_Beginning)
            End If
        End If

        If strParenthesis_At_End.Length > 0 Then
            ' The closing run is simply appended, after any value or LIKE text.
            strCriteria = strCriteria & strParenthesis_At_End
        End If

    End Sub

    ''' <summary>
    ''' Returns the occurences of search char in the supplied string
    ''' </summary>
    ''' <param name="strSample_1">String to be search</param>
    ''' <param name="iPosition">PassByRef int value specifies the number of time a parenthesis occurred</param>
    ''' <param name="strSearchChar">Input string</param>
    ''' <param name="blnScanTillEnd">Boolean param used to determine the position of the parenthesis</param>
    ''' <returns>Short value</returns>
    ''' <remarks></remarks>
    Private Function GetCharCount(ByVal strSample_1 As String, ByRef iPosition As Short, ByVal strSearchChar As String, Optional ByVal blnScanTillEnd As Boolean = False) As Short

        ' Stays at its default 0 and is returned for Nothing or empty input, in which case
        ' iPosition is left untouched.
        Dim iStartChar As Short

        If Not strSample_1 Is Nothing Then
            If strSample_1.Length > 0 Then
                Dim i As Short = 0
                ' Scans backwards from the last character when blnScanTillEnd is True, otherwise
                ' forwards from the first. Only consecutive matches count; the first non-matching
                ' character stops the loop. The count is added to the incoming iPosition, so
                ' callers pass a variable that starts at 0.
                If blnScanTillEnd = True Then
                    i = strSample_1.Length - 1
                Else
                    i = 0
                End If

                'loop through each character till we reach the search character
                Do While String.Compare(strSample_1(i), strSearchChar) = 0

                    'increase the character count
                    iPosition = iPosition + 1

                    'when moving from end of the string, decrease the character init pos else increase
                    If blnScanTillEnd = True Then
                        i = i - 1
                    Else
                        i = i + 1
                    End If
                Loop

                'return the character pos
                GetCharCount = iPosition
                Exit Function
            End If
        End If

        ' Reached only for Nothing or empty input.
        GetCharCount = iStartChar
        Exit Function
    End Function

    ''' <summary>
    ''' Gets the list of filters saved for the given report type
    ''' </summary>
    ''' <param name="strReportID">Report id</param>
    ''' <param name="varListofSavedFilters">String array holdinf the list the SavedFilters</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function GetSavedFilters(ByVal strReportID As AuditReportType, ByRef varListofSavedFilters As Object) As Boolean

        Dim blnSuccess As Boolean

        Try
            GetSavedFilters = False
            blnSuccess = False

            ' Clears the caller's previous list first, so the caller gets Nothing on failure or
            ' when no filters exist.
            If IsNothing(varListofSavedFilters) = False Then
                varListofSavedFilters = Nothing
            End If

            ' Passes the strFilterTable field ByRef; PrepareSavedFiltersList reads it but does not
            ' reassign it.
            blnSuccess = PrepareSavedFiltersList(strFilterTable, strReportID, varListofSavedFilters)

            GetSavedFilters = blnSuccess

        Catch exp As Exception
            MessageBox.Show(exp.Message, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            mGlob.WriteToLog(Err.Number, exp.Message, MODULE_NAME, "GetSavedFilters")
            blnSuccess = False
            GetSavedFilters = blnSuccess
        End Try
    End Function

    ''' <summary>
    ''' Prepares the saved filters list for the supplied report ID
    ''' and saves it to a string array
    ''' </summary>
    ''' <param name="strFilterTable">SavedFilters table name</param>
    ''' <param name="strReportID">Report id</param>
    ''' <param name="varListofSavedFilters">Stores the saved filter list for an report</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function PrepareSavedFiltersList(ByRef strFilterTable As String, ByVal strReportID As AuditReportType, ByRef varListofSavedFilters As Object) As Boolean

        Dim blnSuccess As Boolean
        Dim oleConnection As OleDb.OleDbConnection
        Dim dtFilters As New DataTable
        Dim i As Short

        Dim rowFilters As DataRow
        Dim sqlConn As SqlConnection = Nothing

        Try
            PrepareSavedFiltersList = False
            blnSuccess = False

            Dim strQuery As String

            ' Only the Access and SQL Server backends are handled; any other value leaves the
            ' result False.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If OpenOLEDBConnection(oleConnection, MDBFileName) = True Then

                    strQuery = "Select [Filter Name] from [" &
                                strFilterTable & "] " &
                                "Where [Report ID] = " & Quotes(strReportID.ToString())

                    dtFilters = OpenMDBDataTableWithQuery(strQuery, oleConnection, "PrepareSavedFiltersList")

                    If (dtFilters IsNot Nothing) Then
                        If dtFilters.Rows.Count > 0 Then
                            i = 0
                            ' The array is sized to the row count and filled in row order, one
                            ' filter name per row. With zero rows no array is created and the
                            ' result stays False.
                            ReDim varListofSavedFilters(dtFilters.Rows.Count - 1)
                            For Each rowFilters In dtFilters.Rows
                                varListofSavedFilters(i) = rowFilters("Filter Name").ToString
                                i = i + 1
                            Next
                            blnSuccess = True
                        End If
                    End If
                End If
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                If OpenSQLConnectionEx(SQLDBName, sqlConn, "", "") = True Then
                    'prepare the filter from sql table
                    strQuery = "Select [Filter Name] from [" &
                                strFilterTable & "] " &
                                "Where [Report ID] = " & Quotes(strReportID.ToString())

                    ' Same query and same filling as the Access branch, run over a SQL connection
                    ' to SQLDBName.
                    dtFilters = OpenDataTableWithQuery(strQuery, sqlConn, "PrepareSavedFiltersList")

                    If (dtFilters IsNot Nothing) Then
                        If dtFilters.Rows.Count > 0 Then
                            i = 0
                            ReDim varListofSavedFilters(dtFilters.Rows.Count - 1)
                            For Each rowFilters In dtFilters.Rows
                                varListofSavedFilters(i) = rowFilters("Filter Name").ToString
                                i = i + 1
                            Next
                            blnSuccess = True
                        End If
                    End If
                End If
            End If

        Catch exp As Exception
            blnSuccess = False
            mGlob.WriteToLog(Err.Number, exp.Message, MODULE_NAME, "PrepareSavedFiltersList")
        Finally
            If (dtFilters IsNot Nothing) Then
                dtFilters = Nothing
            End If

            ' The result is set in Finally so the Catch path returns False. Whichever connection
            ' was opened is closed here.
            PrepareSavedFiltersList = blnSuccess
            If oleConnection IsNot Nothing Then
                CloseOLEDBConnection(oleConnection)
            End If
            If sqlConn IsNot Nothing Then
                CloseSQLConnection(sqlConn, False)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Gets the SQL query for the supplied filter name
    ''' </summary>
    ''' <param name="strReporttable">Report table name</param>
    ''' <param name="strFilterSQLQuery">Filter SQL query</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSQLQueryForFilter(ByVal strReporttable As String, ByRef strFilterSQLQuery As String,
                                         Optional ByVal IncludeDistinct As Boolean = False) As Boolean

        Dim iFlags As Short
        Dim strFilteredData As String = ""
        Dim varFilterConditions As Object = Nothing
        Dim strData As String = ""
        Dim strFilter As String = ""
        Dim blnSuccess As Boolean = False
        Dim blnFound As Boolean = False

        ' Cleared first, so every early exit leaves an empty query and returns False.
        strFilterSQLQuery = String.Empty

        'retrieve the fields list requested additional fields and filtered data set
        If strReporttable.Trim().Length = 0 Then
            ' A report table name is required because it becomes the FROM target of the built
            ' query.
            MessageBox.Show("Reports table name cannot be empty.",
                               "NTFS Change Auditor",
                               MessageBoxButtons.OK,
                               MessageBoxIcon.Warning)
            Exit Function
        End If

        'locate the filter saved for the report
        blnFound = Locate(strFilterTable, SavedFilterName, ReportID)

        'check if we found the filter to retrieve the search condition
        If blnFound = False Then
            ' The lookup uses SavedFilterName and ReportID, so both properties must be set before
            ' calling. A filter that is not found is reported, and the function returns False.
            MessageBox.Show("Unable to find the filter " & Quotes(SavedFilterName) & ".",
                               "NTFS Change Auditor",
                               MessageBoxButtons.OK,
                               MessageBoxIcon.Warning)
            Exit Function
        End If

        'get the list of requested fields from the saved filter
        If GetFieldstoSelect(SavedFilterName, ReportID, strFilter) = False Then
            ' GetFieldstoSelect returns True even when no row matched, in which case strFilter
            ' stays empty.
            Exit Function
        End If

        'retrieve the data we saved at the "field" level
        'open the table and get the data for the required search condition
        iFlags = 20
        'retrieve the saved search condition
        If GetFilterConditions(strFilterTable, SavedFilterName, ReportID, varFilterConditions, iFlags, True) = True Then

            ' Flags 20 is 16 + 4: pattern conditions come back as LIKE text and values stay
            ' quoted. The pieces are concatenated with no separator, so each stored condition's
            ' own leading AND or OR text is what joins it to the previous one.
            If Not varFilterConditions Is Nothing Then
                For Each element As String In varFilterConditions
                    strFilteredData = strFilteredData & element
                Next
            End If

            If IncludeDistinct = True Then
                ' Example: field text [A], [B] and table T give SELECT [A], [B] FROM [T], with
                ' DISTINCT added only when requested.
                strFilterSQLQuery = "SELECT DISTINCT " & strFilter & " FROM  [" & strReporttable & "]"
            Else
                strFilterSQLQuery = "SELECT " & strFilter & " FROM [" & strReporttable & "]"
            End If

            If Len(Trim(strFilteredData)) > 0 Then
                ' The whole condition text is wrapped in one outer pair of parentheses after
                ' WHERE, so any grouping inside it is kept.
                strFilterSQLQuery = strFilterSQLQuery & " WHERE (" & strFilteredData & ")"
            End If
        End If

        ' True exactly when a query was built, which needs GetFilterConditions to succeed. A
        ' filter without conditions still yields a SELECT with no WHERE.
        If Len(Trim(strFilterSQLQuery)) > 0 Then
            'filter the results based on the search condition
            blnSuccess = True
        End If

        GetSQLQueryForFilter = blnSuccess
    End Function

    ''' <summary>
    ''' Gets the fields to be selected for the supplied filter name
    ''' </summary>
    ''' <param name="strFilterName">Saved filter name</param>
    ''' <param name="strReportID">Report Id</param>
    ''' <param name="strFieldsList">Stores the list of fields supplied in the filter</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function GetFieldstoSelect(ByVal strFilterName As String, ByVal strReportID As AuditReportType, ByRef strFieldsList As String) As Boolean

        ' Any runtime error shows a message, logs, and resumes at ExitFunction, so the cleanup
        ' there runs on both paths.
        On Error GoTo ErrHandler

        Dim strQuery As String
        Dim sqlDataReader As SqlDataReader = Nothing
        Dim oleConnection As OleDb.OleDbConnection = Nothing
        Dim oleDataReader As OleDb.OleDbDataReader = Nothing
        Dim blnSuccess As Boolean = False
        Dim sqlConn As SqlConnection = Nothing

        strFieldsList = String.Empty

        ' The choice between = and IS NULL looks at the SavedFilterName property, while the =
        ' branch quotes the strFilterName argument. GetSQLQueryForFilter passes SavedFilterName,
        ' so the two agree for that caller.
        If SavedFilterName.Trim().Length > 0 Then
            strQuery = "Select * from [" & strFilterTable & "] " & "where [Filter Name] = " & Quotes(strFilterName)
        Else
            strQuery = "Select * from [" & strFilterTable & "] " & "where [Filter Name] is NULL"
        End If

        strQuery = strQuery & " AND [Report ID] = " & Quotes(strReportID.ToString())

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            If OpenOLEDBConnection(oleConnection, MDBFileName) = True Then
                oleDataReader = OpenMDBDataReaderWithQuery(strQuery, oleConnection, "GetFilterColumnsList")

                If (oleDataReader IsNot Nothing) Then
                    If oleDataReader.HasRows Then
                        'get the field list
                        Do While oleDataReader.Read()
                            ' Only the first row's Field value is taken; Exit Do stops after it.
                            strFieldsList = oleDataReader("Field").ToString()
                            Exit Do
                        Loop

                    End If
                End If

                ' Success means the connection opened and the query ran without error, even if no
                ' row matched and strFieldsList stayed empty.
                blnSuccess = True
            End If
        Else

            If OpenSQLConnectionEx(SQLDBName, sqlConn, "", "") = True Then

                sqlDataReader = OpenDataReaderWithQuery(strQuery, sqlConn, "GetFilterColumnsList")

                If (sqlDataReader IsNot Nothing) Then
                    If sqlDataReader.HasRows Then
                        'get the field list
                        Do While sqlDataReader.Read()
                            strFieldsList = sqlDataReader("Field").ToString()
                            Exit Do
                        Loop
                    End If
                End If

                ' Mirrors the Access branch over a SQL connection to SQLDBName.
                blnSuccess = True
            End If
        End If

ExitFunction:
        ' The shared exit: the normal path and the Resume from ErrHandler both set the result and
        ' clean up here. Connections are closed, and the reader variables are set to Nothing.
        GetFieldstoSelect = blnSuccess

        If sqlConn IsNot Nothing Then
            CloseSQLConnection(sqlConn, False)
        End If

        If sqlDataReader IsNot Nothing Then
            sqlDataReader = Nothing
        End If

        If oleConnection IsNot Nothing Then
            CloseOLEDBConnection(oleConnection)
        End If

        If oleDataReader IsNot Nothing Then
            oleDataReader = Nothing
        End If

        Exit Function

ErrHandler:
        MessageBox.Show(Err.Description, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetFilterColumnsList")

        ' Reset before Resume, so the shared exit returns False.
        blnSuccess = False
        Resume ExitFunction
    End Function

    ''' <summary>
    ''' Gets the filter conditions for the supplied filter name
    ''' </summary>
    ''' <param name="strTable">SavedFilters table name</param>
    ''' <param name="strFilterName">Saved filter name</param>
    ''' <param name="strReportID">Report ID</param>
    ''' <param name="varFilterConditions"></param>
    ''' <param name="iFlags">Used to process the date value</param>
    ''' <param name="ISFilterApplied">Boolean value</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function GetFilterConditions(ByVal strTable As String,
                                     ByVal strFilterName As String, ByVal strReportID As AuditReportType,
                                     ByRef varFilterConditions As Object, ByVal iFlags As Short,
                                     Optional ByVal ISFilterApplied As Boolean = True) As Boolean

        Dim dtFilterData As New DataTable
        Dim rowFilterValues As DataRow = Nothing
        Dim iFilterCount As Short = 0
        Dim varConditions As Object = Nothing
        Dim strTempFilter As String = ""
        Dim strFormattedValue As String = ""
        Dim strQuery As String
        Dim blnSuccess As Boolean
        Dim sqlConn As SqlConnection = Nothing
        Dim oleConn As OleDb.OleDbConnection = Nothing

        Try
            GetFilterConditions = False
            blnSuccess = False

            ' Blank names are refused before any query runs. The Exit Function passes through
            ' Finally, which returns False.
            If Len(Trim(strFilterName)) = 0 Then
                MessageBox.Show("Filter name cannot be empty.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            ' Selects all rows for this filter and report. SaveFilterDetailsinDB deletes before it
            ' inserts, so normally there is a single row.
            strQuery = "Select * from [" &
                         strTable & "] " &
                          "where [Filter Name] = " &
                          Quotes(strFilterName)
            strQuery = strQuery & "AND [Report ID] = " & Quotes(strReportID.ToString)

            'get the filter conditions
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                'open the database connection
                If OpenOLEDBConnection(oleConn, MDBFileName) = True Then
                    dtFilterData = OpenMDBDataTableWithQuery(strQuery, oleConn, "GetFilterConditions")

                    If dtFilterData IsNot Nothing Then
                        If dtFilterData.Rows.Count > 0 Then

                            ' The caller's previous array is dropped only once rows exist. After
                            ' the loop it is replaced by varConditions, which is Nothing when no
                            ' row carried condition text.
                            If IsNothing(varFilterConditions) = False Then
                                varFilterConditions = Nothing
                            End If

                            iFilterCount = 0

                            For Each rowFilterValues In dtFilterData.Rows
                                strFormattedValue = CType(ValueOrDefault(rowFilterValues("Condition").ToString, ""), String)

                                If Not String.IsNullOrEmpty(strFormattedValue) Then
                                    ' A '|' means several conditions: the array is sized to the
                                    ' number of pieces, and each piece is parsed with iFlags.
                                    ' Example: [A] = 'x'|AND [B] contains 'y' yields two entries.
                                    If strFormattedValue.Contains("|") Then
                                        Dim filters As String() = strFormattedValue.Split(New Char() {"|"c})

                                        ReDim varConditions(filters.Length - 1)

                                        For Each filterCondition As String In filters
                                            'get the condition

                                            If ParseFilterCondition(filterCondition, strTempFilter, iFlags, strReportID, ISFilterApplied) = True Then
                                                ' The formatted text is kept whether
                                                ' ParseFilterCondition returns True or False,
                                                ' because it rebuilds plain comparisons as well.
                                                ' After an error inside it, the text may be partial
                                                ' or empty.
                                                varConditions(iFilterCount) = strTempFilter
                                            Else
                                                varConditions(iFilterCount) = strTempFilter
                                            End If

                                            iFilterCount = iFilterCount + 1
                                        Next
                                    Else
                                        'single filter condition
                                        ReDim varConditions(dtFilterData.Rows.Count - 1)

                                        ' Without '|', the row holds a single condition, and the
                                        ' array gets one slot per row.
                                        If ParseFilterCondition(strFormattedValue, strTempFilter, iFlags, strReportID, ISFilterApplied) = True Then
                                            varConditions(iFilterCount) = strTempFilter
                                        Else
                                            varConditions(iFilterCount) = strTempFilter
                                        End If

                                        iFilterCount = iFilterCount + 1
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' True once the connection opened, even if no row or condition was found, so
                    ' callers test the returned array for Nothing.
                    blnSuccess = True
                    ' The array is handed to the ByRef parameter before Finally sets the local
                    ' varConditions to Nothing. Only the local variable is cleared, so the caller
                    ' keeps its reference.
                    varFilterConditions = varConditions
                End If
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then

                'Open SQLConnection

                If OpenSQLConnectionEx(SQLDBName, sqlConn, "", "") = True Then
                    'prepare the filter from sql table
                    dtFilterData = OpenDataTableWithQuery(strQuery, sqlConn, "GetFilterConditions")

                    If (dtFilterData IsNot Nothing) Then
                        If dtFilterData.Rows.Count > 0 Then

                            If IsNothing(varFilterConditions) = False Then
                                varFilterConditions = Nothing
                            End If

                            iFilterCount = 0

                            For Each rowFilterValues In dtFilterData.Rows
                                ' Same splitting and parsing as the Access branch, over a SQL
                                ' connection to SQLDBName.
                                strFormattedValue = CType(ValueOrDefault(rowFilterValues("Condition").ToString, ""), String)

                                If Not String.IsNullOrEmpty(strFormattedValue) Then
                                    If strFormattedValue.Contains("|") Then
                                        Dim filters As String() = strFormattedValue.Split(New Char() {"|"c})

                                        ReDim varConditions(filters.Length - 1)

                                        For Each filterCondition As String In filters
                                            'get the condition

                                            If ParseFilterCondition(filterCondition, strTempFilter, iFlags, strReportID, ISFilterApplied) = True Then
                                                varConditions(iFilterCount) = strTempFilter
                                            Else
                                                varConditions(iFilterCount) = strTempFilter
                                            End If

                                            iFilterCount = iFilterCount + 1
                                        Next
                                    Else
                                        'single filter condition
                                        ReDim varConditions(dtFilterData.Rows.Count - 1)

                                        If ParseFilterCondition(strFormattedValue, strTempFilter, iFlags, strReportID, ISFilterApplied) = True Then
                                            varConditions(iFilterCount) = strTempFilter
                                        Else
                                            varConditions(iFilterCount) = strTempFilter
                                        End If

                                        iFilterCount = iFilterCount + 1
                                    End If
                                End If
                            Next
                        End If
                    End If

                    blnSuccess = True
                    varFilterConditions = varConditions
                End If
            End If

        Catch exp As Exception
            blnSuccess = False
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, "NTFS Change Auditor")
            mGlob.WriteToLog(Err.Number, exp.Message, MODULE_NAME, "GetFilterConditions")
        Finally
            ' Set in Finally so every path returns blnSuccess, including the blank-name exit and
            ' the Catch.
            GetFilterConditions = blnSuccess
            strQuery = String.Empty
            strTempFilter = String.Empty
            strFormattedValue = String.Empty
            varConditions = Nothing
            iFilterCount = 0

            If Not sqlConn Is Nothing Then
                CloseSQLConnection(sqlConn, False)
            End If

            If Not oleConn Is Nothing Then
                CloseOLEDBConnection(oleConn)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Converts the given date to ANSI date format (YYYYMMDD)
    ''' </summary>
    ''' <param name="dtDateValue">Date value to convert</param>
    ''' <returns>Date string in YYYYMMDD</returns>
    ''' <remarks></remarks>
    Public Function ConvertDateToANSIDateString(ByVal dtDateValue As Date, Optional ByVal blnIncludeTimeInfo As Boolean = True) As String

        Dim iYear As Short
        Dim iMonth As Short
        Dim iDay As Short
        Dim iHour As Short
        Dim iMinutes As Short
        Dim iSeconds As Short

        iYear = Year(dtDateValue)
        iMonth = Month(dtDateValue)
        iDay = dtDateValue.Day

        If blnIncludeTimeInfo = True Then
            'get the hour
            iHour = Hour(dtDateValue)

            'get the minutes
            iMinutes = Minute(dtDateValue)

            'get the seconds
            iSeconds = Second(dtDateValue)
        End If

        Dim strDateValue As String
        ' Formats the date part as yyyyMMdd. With time info the whole value is reformatted as
        ' yyyyMMddHHmmss, a 14-character string on a 24-hour clock. Example: a time of 3:05:09 PM
        ' ends the string with 150509.
        strDateValue = dtDateValue.ToString("yyyyMMdd")

        If blnIncludeTimeInfo = True Then
            strDateValue = dtDateValue.ToString("yyyyMMddHHmmss")
        End If

        ConvertDateToANSIDateString = strDateValue

    End Function

    ''' <summary>
    ''' Converts an ANSI format date string to date value
    ''' </summary>
    ''' <param name="strANSIDate">Date string in YYYYMMDD</param>
    ''' <returns>Date value</returns>
    ''' <remarks></remarks>
    Public Function ConvertANSIDateStringToDate(ByVal strANSIDate As String, Optional ByVal blnIncludeTimeInfo As Boolean = True) As Date

        Dim dtDateValue As Date
        ' Starts from the base date below and adds offsets to it, so blank or whitespace input
        ' returns that base date unchanged.
        dtDateValue = #1/1/1601#

        If Len(Trim(strANSIDate)) > 0 Then
            ' Slices are read by position: year 1–4, month 5–6, day 7–8, hour 9–10, minute 11–12
            ' and second 13–14. Month and day offsets are one less than their digits, because the
            ' base is the first day of the first month. Example: month digits 12 add 11 months,
            ' reaching December. With time info all 14 digits are needed, since each slice goes
            ' through CDbl.
            dtDateValue = DateAdd(DateInterval.Year, CDbl(Mid(strANSIDate, 1, 4)) - 1601, dtDateValue)
            dtDateValue = DateAdd(DateInterval.Month, CDbl(Mid(strANSIDate, 5, 2)) - 1, dtDateValue)
            dtDateValue = DateAdd(DateInterval.Day, CDbl(Mid(strANSIDate, 7, 2)) - 1, dtDateValue)

            If blnIncludeTimeInfo = True Then
                dtDateValue = DateAdd(DateInterval.Hour, CDbl(Mid(strANSIDate, 9, 2)), dtDateValue)
                dtDateValue = DateAdd(DateInterval.Minute, CDbl(Mid(strANSIDate, 11, 2)), dtDateValue)
                dtDateValue = DateAdd(DateInterval.Second, CDbl(Mid(strANSIDate, 13, 2)), dtDateValue)
            End If
        End If

        ConvertANSIDateStringToDate = dtDateValue
    End Function

    ''' <summary>
    ''' Gets the sql query for advanced filter
    ''' </summary>
    ''' <param name="strFilterSQLQuery">Filter SQL query</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function GetAdvancedFilterQuery(ByRef strFilterSQLQuery As String) As Boolean

        Dim iFlags As Short
        Dim strFilteredData As String = ""
        Dim blnFound As Boolean
        Dim blnSuccess As Boolean
        Dim varFilterConditions As Object = Nothing
        Dim strData As String = ""
        Dim strFilter As String = ""

        blnSuccess = False
        blnFound = False
        strFilterSQLQuery = String.Empty

        'locate the filter saved for the report
        blnFound = Locate(strFilterTable, SavedFilterName, ReportID)

        'check if we found the filter to retrieve the search condition
        If blnFound = False Then
            ' Like GetSQLQueryForFilter, this needs SavedFilterName and ReportID, but it returns
            ' only the condition text, without SELECT or WHERE.
            MessageBox.Show("Unable to find the filter " & Quotes(SavedFilterName) & ".",
                                   "NTFS Change Auditor",
                                   MessageBoxButtons.OK,
                                   MessageBoxIcon.Warning)
            Exit Function
        End If

        iFlags = 20
        'retrieve the saved search condition
        If GetFilterConditions(strFilterTable, SavedFilterName, ReportID, varFilterConditions, iFlags, True) = True Then

            ' Each piece is prefixed with one space, so the result begins with a space. Example:
            ' entries [A] = 'x' and AND [B] = 'y' give a leading space, then [A] = 'x', a space,
            ' and AND [B] = 'y'.
            If Not varFilterConditions Is Nothing Then
                For Each element As String In varFilterConditions
                    strFilteredData = strFilteredData & Space(1) & element
                Next
            End If
        End If

        ' True only when some non-blank condition text came back; otherwise the output stays
        ' empty.
        If Len(Trim(strFilteredData)) > 0 Then
            strFilterSQLQuery = strFilteredData
            blnSuccess = True
        End If

        GetAdvancedFilterQuery = blnSuccess

    End Function

    ''' <summary>
    ''' Prepares a filter condition for the given field
    ''' </summary>
    ''' <param name="strFieldName">Field name</param>
    ''' <param name="iFieldType">Field datatype</param>
    ''' <param name="strOperator">Operator to operate on the field</param>
    ''' <param name="strSearchCondition">Search condition</param>
    ''' <returns>String value</returns>
    ''' <remarks></remarks>
    Public Function PrepareFilterCondition(ByVal strFieldName As String,
                                           ByVal iFieldType As Short,
                                           ByVal strOperator As String,
                                           ByVal strSearchCondition As String) As String

        Dim strCriteria As String = String.Empty
        Dim strModifiedSearchCondition As String
        'form the final string based on the operator
        PrepareFilterCondition = String.Empty
        ' Blank search text yields an empty string, which ParseFilterCondition treats as no
        ' rewrite.
        If Len(Trim(strSearchCondition)) = 0 Then
            Exit Function
        End If

        ' Only the text type codes 130 and 200–203 produce criteria; any other type returns an
        ' empty string. ParseFilterCondition passes 200.
        Select Case iFieldType
            'char, varchar and nvarchar types
            Case 130, 200, 201, 202, 203
                Select Case strOperator
                    'handle operators like like or not like
                    Case "like", "not like"
                        ' Turns the user wildcards * and ? into SQL LIKE's % and _. Example: a*b?
                        ' becomes a%b_.
                        strModifiedSearchCondition = Replace(strSearchCondition, "*", "%")
                        strModifiedSearchCondition = Replace(strModifiedSearchCondition, "?", "_")
                        strCriteria = strFieldName & Space(1) & strOperator & Quotes(strModifiedSearchCondition)

                    Case "starts with"
                        ' Appends % so LIKE matches any tail; abc becomes abc%. The negated form
                        ' uses not like with the same pattern.
                        strModifiedSearchCondition = strSearchCondition & "%"
                        strCriteria = strFieldName & " like " & Quotes(strModifiedSearchCondition)

                    Case "does not start with"
                        strModifiedSearchCondition = strSearchCondition & "%"
                        strCriteria = strFieldName & " not like " & Quotes(strModifiedSearchCondition)

                    Case "ends with"
                        ' Prefixes % so only the ending has to match; abc becomes %abc.
                        strCriteria = strFieldName & " like " & Quotes("%" & strSearchCondition)

                    Case "does not end with"
                        strCriteria = strFieldName & " not like " & Quotes("%" & strSearchCondition)

                    Case "contains"
                        ' Wraps the text in % on both sides, so abc matches anywhere as %abc%.
                        strCriteria = strFieldName & " like " & Quotes("%" & strSearchCondition & "%")

                    Case "does not contain"
                        strCriteria = strFieldName & " not like " & Quotes("%" & strSearchCondition & "%")

                    Case Else
                        ' Any other operator, such as =, is joined as the field, a space, the
                        ' operator and the quoted text.
                        strCriteria = strFieldName & Space(1) & strOperator & Quotes(strSearchCondition)
                End Select
        End Select

        PrepareFilterCondition = strCriteria
    End Function    'PrepareFilterCondition

#End Region

End Class

End Namespace
