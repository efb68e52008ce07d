' Maps a resource name, where "." stands for the current resource, to a database name and a
' table-name prefix, and makes sure the SQL Server database and that resource's tables exist. It
' also has Jet/Access helpers that test for a table through ADOX, create an .mdb file and add the
' listener event tables to one. GStr_Path and GStr_Resource hold no state of their own; they pass
' through to GStr_AppPath and GStr_ResourceName, which this class does not declare.
' CheckSQLDBTables builds its names with GetSQLDbName and GetTableResName, then calls
' ResourceTableExists before creating tables. CheckSQLDBTables, MakeDefaultSQLTablesWithRes,
' ResourceTableExists and CheckForServiceTables log exceptions through WriteToLog instead of
' rethrowing them.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSecurityManagementSuiteCommon.mGlob

Namespace NTFSChangeAuditorAnalyser
<System.Runtime.InteropServices.ProgId("DataHandler_NET.DataHandler")>
Public Class DataHandler
    ''' <summary>
    ''' Source name passed to every WriteToLog call in this class, so log entries can be traced to
    ''' it.
    ''' </summary>
    Dim MStr_Filer As String
    Sub New()
        Me.MStr_Filer = "NTFSChangeAuditorAnalyser.DataHandler"
    End Sub
    Public GStr_Tab As String 'Selected Analyser Tab
    Public GStr_Interactive As String
    ''' <summary>
    ''' Reads and writes GStr_AppPath directly, so a value set here is seen by any other code that
    ''' uses that variable.
    ''' </summary>
    Public Property GStr_Path As String
        Get
            GStr_Path = GStr_AppPath
        End Get
        Set(value As String)
            GStr_AppPath = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes GStr_ResourceName. The methods below substitute this value whenever they
    ''' are given ".".
    ''' </summary>
    Public Property GStr_Resource As String
        Get
            GStr_Resource = GStr_ResourceName
        End Get
        Set(value As String)
            GStr_ResourceName = value
        End Set
    End Property

    'Collection Key
    Public Function CollectionKey() As String
        Dim AStr_CK As String
        ' Takes everything after the first "-", for example "Analyser-Shares" gives "Shares". With
        ' no "-", InStr returns 0 and Mid starts at 1, so the whole tab name is returned.
        AStr_CK = Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
        ' Example: "Tab-Shares-Enum" is cut to "Shares-Enum" above, and this check turns it into
        ' "Shares".
        If String.Equals(AStr_CK, "Shares-Enum") Then
            AStr_CK = "Shares"
        End If
        CollectionKey = AStr_CK
    End Function

    Public Function DbName(ByVal AStr_Resource As String) As String
        If AStr_Resource = "." Then
            AStr_Resource = GStr_Resource
        End If

        ' Only "Enumerator" has a file name. GStr_Path is joined without a separator, so it must
        ' already end in a backslash to give a file inside that folder. Any other resource gives
        ' an empty string.
        Select Case AStr_Resource
            Case "Enumerator"
                DbName = GStr_Path + "Enumeration.ark"
            Case Else
                DbName = ""
        End Select
    End Function

    'check db and tables exist or not. If not exists make it
    Public Function CheckSQLDBTables(ByVal AStr_Resource As String) As Boolean
        Dim AStr_DBName As String
        Dim AObj_ObjSqlConnection As Object
        Dim AStr_ResourceName As String

        Dim ABln_DBExists As Boolean

        Dim AStr_ErrorInfo As String
        ABln_DBExists = True
        AObj_ObjSqlConnection = Nothing
        AStr_ResourceName = String.Empty
        AStr_ErrorInfo = String.Empty

        Try
            If AStr_Resource = "." Then
                AStr_Resource = GStr_Resource
            End If
            AStr_DBName = GetSQLDbName(AStr_Resource)
            ' The return value briefly holds whether the database already exists. It is
            ' overwritten further down.
            CheckSQLDBTables = Database.DoesDatabaseExist(AStr_DBName)

            AStr_ResourceName = GetTableResName(AStr_Resource)
            If (Not CheckSQLDBTables) Then
                ' The database is created only when it is missing. Creating it first lets the
                ' connection below open against it.
                If (Database.CreateDatabase(AStr_DBName)) Then ABln_DBExists = False
            End If

            ' Reset so that only the success path further down can report True.
            CheckSQLDBTables = False

            If OpenDBConnectionEx(AObj_ObjSqlConnection, AStr_DBName) Then
                Select Case AStr_Resource
                    Case "Enumerator"
                        ' ResourceTableExists matches any object whose name starts with this
                        ' prefix, so one existing table, such as a default table from an earlier
                        ' run, is enough to skip creating all of them.
                        If Not ResourceTableExists(AObj_ObjSqlConnection, GetSQLTablesName & AStr_ResourceName) Then
                            AObj_ObjSqlConnection.Execute("Create Table  [" & GetSQLTablesName & AStr_ResourceName & "tblShares] ([DomainName] nvarchar(255), [ServerName] nvarchar(255), [Share Name] nvarchar(255), [Share Path] nvarchar(255))", , adExecuteNoRecords)
                            ' The error, status and comparison tables are created only for
                            ' "Enumerator", and only together with tblShares on a first run.
                            MakeDefaultSQLTablesWithRes(AObj_ObjSqlConnection, AStr_DBName, AStr_ResourceName)
                        End If
                    ' "ServerList" and "Domains" match no case here, so no tables are created for
                    ' them, but the method still returns True once the connection is open.
                    Case "DomainList"
                        If Not ResourceTableExists(AObj_ObjSqlConnection, GetSQLTablesName & AStr_ResourceName) Then
                            AObj_ObjSqlConnection.Execute("Create Table [" & GetSQLTablesName & AStr_ResourceName & "tblDomains]([Domain Name] nvarchar(255))", , adExecuteNoRecords)
                            AObj_ObjSqlConnection.Execute("Create Table [" & GetSQLTablesName & AStr_ResourceName & "tblServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , adExecuteNoRecords)
                            AObj_ObjSqlConnection.Execute("Create Table [" & GetSQLTablesName & AStr_ResourceName & "tblADDomains]([Domain Name] nvarchar(255),[Forest Name] nvarchar(100))", , adExecuteNoRecords)
                            AObj_ObjSqlConnection.Execute("Create Table [" & GetSQLTablesName & AStr_ResourceName & "tblADServers]([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Server Type] nvarchar(255))", , adExecuteNoRecords)
                        End If
                End Select
                CheckSQLDBTables = True
            Else
                If Not String.IsNullOrEmpty(AStr_ErrorInfo) Then
                    MsgBox(AStr_ErrorInfo, vbExclamation, "NTFS Change Auditor")
                End If
            End If
        Catch ex As Exception
            ' Err is still populated inside the Catch block, so its number and description
            ' describe the exception that was caught.
            WriteToLog(Err.Number, Err.Description, MStr_Filer, "CheckSQLDBTables")
        Finally
            ' Closes the connection whether table creation succeeded or threw. If it was never
            ' opened, the variable stays Nothing and the close is skipped.
            If AObj_ObjSqlConnection IsNot Nothing Then
                CloseDBConnectionEx(AObj_ObjSqlConnection)
            End If
        End Try
    End Function

    'get table resource name
    Public Function GetTableResName(ByVal AStr_Resource As String) As String
        If AStr_Resource = "." Then
            AStr_Resource = GStr_Resource
        End If
        Select Case AStr_Resource
            ' "DomainList" and "ServerList" share the "MainDB" prefix, so both refer to the same
            ' set of tables. An unknown resource gives "".
            Case "DomainList", "ServerList"
                GetTableResName = "MainDB"
            Case "Domains"
                GetTableResName = "StandardDom"
            Case "Enumerator"
                GetTableResName = "Enumeration"
            Case Else
                GetTableResName = ""
        End Select
    End Function

    'Create SQL default tables
    Public Sub MakeDefaultSQLTablesWithRes(ByRef ObjSqlConnection As Object, ByVal stDBName As String, ByVal strResourceName As String)
        Try
            ' The three CREATE statements run in order. If one fails, for example because the
            ' table already exists, the rest are skipped and the error is only logged.
            ObjSqlConnection.Execute("Create Table [" & GetSQLTablesName & strResourceName & "tblError]  (Src nvarchar(255), ReportName nvarchar(255), ErrorNumber bigint, ErrorItemName nvarchar(255), ErrorMessage nvarchar(max))", , adExecuteNoRecords)
            ObjSqlConnection.Execute("Create Table [" & GetSQLTablesName & strResourceName & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
            ObjSqlConnection.Execute("Create Table [" & GetSQLTablesName & strResourceName & "tblComparison] (Category nvarchar(255), Property nvarchar(255), Value1 nvarchar(max), Value2 nvarchar(max), Value3 nvarchar(max), Value4 nvarchar(max), Value5 nvarchar(max), Value6 nvarchar(max), Sno Integer)", , adExecuteNoRecords)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MStr_Filer, "MakeDefaultSQLTablesWithRes")
        End Try
    End Sub

    'Get SQL DB Name
    Public Function GetSQLDbName(ByVal AStr_Resource As String) As String
        ' Starts empty so that an unknown resource returns "" and skips the steps below.
        GetSQLDbName = String.Empty
        If AStr_Resource = "." Then
            AStr_Resource = GStr_Resource
        End If

        Select Case AStr_Resource
            Case "DomainList", "ServerList", "Domains", "Enumerator"
                GetSQLDbName = DBNameforSQL
                ' An empty configured name is only logged. The empty result then skips the global
                ' update and the suffix below.
                If ISEmpty(GetSQLDbName) Then WriteToLog(0, "Database name is empty", MStr_Filer, "GetSQLDbName")
        End Select

        If Not String.IsNullOrEmpty(GetSQLDbName) Then
            ' NTFS_AUDITOR receives the base name before any machine suffix is added.
            NTFS_AUDITOR = GetSQLDbName
            ' Example: base "Audit" on computer "HOST1" with MultipleDB set gives "Audit-HOST1",
            ' while NTFS_AUDITOR stays "Audit".
            If ADConnectionManager.SQLDatabaseCreation = NTFSSecurityManagementSuiteCommon.mGlob.SQLDatabaseCreation.MultipleDB Then
                GetSQLDbName = GetSQLDbName + "-" + My.Computer.Name
            End If
        End If
        Return GetSQLDbName
    End Function

    'To check resource tables are available or not
    Private Function ResourceTableExists(ByVal AObj_SqlConn As Object, ByRef AStr_ResourceName As String) As Boolean
        Dim ADoRs_TableNames As Object = Nothing
        Dim ASQL_Str As String
        Try
            ResourceTableExists = False
            ADoRs_TableNames = CreateObject("ADODB.Recordset")
            ' The pattern is the given prefix followed by %, so a single table such as
            ' "<prefix>tblError" makes the whole resource count as present.
            ASQL_Str = "Select count(*) as FldCount from sys.objects where name like " & Quotes(AStr_ResourceName & "%")
            ADoRs_TableNames = AObj_SqlConn.Execute(ASQL_Str)

            ' A nonzero State means the recordset opened. Otherwise the count is not read and the
            ' result stays False.
            If ADoRs_TableNames.state Then
                If ADoRs_TableNames("FldCount").Value = 0 Then
                    ResourceTableExists = False
                ElseIf ADoRs_TableNames("FldCount").Value > 0 Then
                    ResourceTableExists = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MStr_Filer, "ResourceTableExistsSQL")
        End Try
        Return ResourceTableExists
    End Function

    'To check tables are available or not
    Public Shared Function TableExists(ByVal strDBName As String, ByRef AStr_Table As String) As Boolean
        Dim AObj_Cat As Object, AObj_Tab As Object, AObj_Con As Object = Nothing
        TableExists = False
        If Len(strDBName) = 0 Then Exit Function

        AObj_Cat = CreateObject("ADOX.Catalog")
        AObj_Tab = CreateObject("ADOX.Table")

        AObj_Con = CreateObject("ADODB.Connection")
        AObj_Con.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBName)
        AObj_Cat.ActiveConnection = AObj_Con
        For Each AObj_Tab In AObj_Cat.Tables
            ' Only entries of type "TABLE" count, so system tables, views and linked tables with a
            ' matching name are ignored. The loop keeps going after a match.
            If AObj_Tab.Type = "TABLE" AndAlso AObj_Tab.Name = AStr_Table Then
                TableExists = True
            End If
        Next

        AObj_Cat = Nothing
        AObj_Tab = Nothing

        ' The catalog references are cleared before the connection they use is closed.
        CloseConnection(AObj_Con)
        AObj_Con = Nothing
    End Function

    Public Function CreateMDB(ByVal AStr_Path As String) As Boolean
        ' Any error from creating the catalog jumps to L0 and returns False. That includes the
        ' error raised when a file already exists at the path, so an existing database is never
        ' overwritten.
        On Error GoTo L0

        CreateMDB = True
        Dim AObj_DAT As Object = CreateObject("ADOX.Catalog")
        ' Creates a new, empty Jet 4.0 database file at the path.
        AObj_DAT.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_Path)
        AObj_DAT = Nothing
        Exit Function
L0:
        CreateMDB = False
        Exit Function

    End Function

    ''' <summary>
    ''' True only when the connection opened and every missing table was created. A failed CREATE is
    ''' caught below and leaves the default False.
    ''' </summary>
    Public Function CheckForServiceTables(ByVal strDBPath As String) As Boolean
        Dim MDBConnection As Object = Nothing
        Dim StrCreateQuery As String = ""
        Dim StrChangeEvent_TablesName As String = ""
        Dim StrAccessFileEvents_TablesName As String = ""
        Dim StrChangeShareEvent_TablesName As String = ""
        Dim StrChangeInfo_TablesName As String = ""
        Dim StrChangeAlert_TablesName As String = ""
        Try

            ' Each TableExists call below opens its own connection, so the file is open twice
            ' while it runs. The CREATE statements use this connection.
            If OpenConnection(MDBConnection, strDBPath) Then

                StrChangeEvent_TablesName = "NTFS_Listener_Change_Events"
                StrAccessFileEvents_TablesName = "NTFS_Listener_File_Events"
                StrChangeShareEvent_TablesName = "NTFS_Listener_Share_Events"
                StrChangeInfo_TablesName = "NTFS_Listener_Info"
                StrChangeAlert_TablesName = "NTFS_Listener_Alerts"


                ' Each table is checked and created on its own. Tables that already exist are left
                ' as they are, so running this again only adds what is missing.
                If Not TableExists(strDBPath, StrChangeShareEvent_TablesName) Then

                    StrCreateQuery = "CREATE TABLE [" & StrChangeShareEvent_TablesName & "]([Host Name] Text(255), [Domain Name] Text(25), [ReportGenerated Date] DateTime, [Change made by] Text(255), [Change made on] DateTime, [Share Name] MEMO, [Local Path] MEMO, [Object Type] Text(50), [Change Type] Text(30), [Client Address] Text(40), [Property Name] Text(50), [Old Value] MEMO, [New Value] MEMO, [Source] Text(255), [Category] Text(100), [Event ID]  Text(5), [Computer]  Text(255), [Description]  MEMO)"
                    MDBConnection.execute(StrCreateQuery, , adExecuteNoRecords)
                End If

                If Not TableExists(strDBPath, StrAccessFileEvents_TablesName) Then

                    StrCreateQuery = "CREATE TABLE [" & StrAccessFileEvents_TablesName & "]([Host Name] Text(255), [Domain Name] Text(25), [ReportGenerated Date] DateTime, [Change made by] Text(255), [Change made on] DateTime, [Object Name] MEMO, [Local Path] MEMO, [Object Type] Text(50), [Process Name] MEMO, [Accesses] Text(150), [Accesses Description] Text(255), [Change Type] Text(30), [Source] Text(255), [Category]  Text(100), [Event ID]  Text(10), [Computer]  Text(255), [Description]  MEMO)"
                    MDBConnection.execute(StrCreateQuery, , adExecuteNoRecords)
                End If

                If Not TableExists(strDBPath, StrChangeEvent_TablesName) Then

                    StrCreateQuery = "CREATE TABLE [" & StrChangeEvent_TablesName & "]([Host Name] Text(255), [Domain Name] Text(25), [ReportGenerated Date] DateTime, [Change made by] Text(255), [Change made on] DateTime, [Object Name] MEMO, [Local Path] MEMO, [Object Type] Text(50), [Property Name] Text(50), [Old Value] MEMO, [New Value] MEMO, [Change Type] Text(30), [Source] Text(255), [Category]  Text(100), [Event ID]  Text(10), [Computer]  Text(255), [Description]  MEMO)"
                    MDBConnection.execute(StrCreateQuery, , adExecuteNoRecords)
                End If

                If Not TableExists(strDBPath, StrChangeInfo_TablesName) Then

                    ' The table and column names are filled in by String.Format. The brackets let
                    ' names that contain spaces be used as identifiers.
                    StrCreateQuery = "CREATE TABLE [{0}] ([{1}] Text(255),[{2}] Text(255),[{3}] Text(255),[{4}] Text(20))"
                    StrCreateQuery = String.Format(StrCreateQuery, StrChangeInfo_TablesName, _
                                                     "Host Name", _
                                                     "Domain Name", _
                                                     "Status", _
                                                     "Log Path Name")
                    MDBConnection.execute(StrCreateQuery, , adExecuteNoRecords)
                End If

                If Not TableExists(strDBPath, StrChangeAlert_TablesName) Then

                    ' In Jet SQL, AUTOINCREMENT gives "Record Number" a counter value that is
                    ' assigned on every insert.
                    StrCreateQuery = "CREATE TABLE [{0}] ([{1}] AUTOINCREMENT PRIMARY KEY, [{2}] Text(255),[{3}] Text(255),[{4}] Text(255),[{5}] Text(20),[{6}] MEMO,[{7}] Text(255),[{8}] DateTime)"
                    StrCreateQuery = String.Format(StrCreateQuery, StrChangeAlert_TablesName, _
                                                   "Record Number", _
                                                   "Host Name", _
                                                   "Domain Name", _
                                                   "Event ID", _
                                                   "Log Path Name", _
                                                   "Event Message", _
                                                   "Mail Alert Status", _
                                                   "ReportGenerated Date")
                    MDBConnection.execute(StrCreateQuery, , adExecuteNoRecords)
                End If
                CheckForServiceTables = True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MStr_Filer, "CheckForServiceMDBTables")
        Finally
            If MDBConnection IsNot Nothing Then
                ' Closes the connection on both success and failure. It stays Nothing, and the
                ' close is skipped, if OpenConnection threw before assigning it.
                CloseConnection(MDBConnection)
            End If
        End Try
    End Function


End Class

End Namespace
