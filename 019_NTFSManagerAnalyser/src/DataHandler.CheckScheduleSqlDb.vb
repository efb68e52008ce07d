' Makes sure the SQL database behind a resource exists and holds the tables that resource needs,
' with each table name prefixed by a caller-supplied timestamped string. CheckScheduleSQLDB maps
' the resource to a database name through SingleSQLDbName and asks mGlob.CheckSQLdbExistence
' whether that database is present. For seven list-style resources on an existing database, table
' work goes to CheckScheduleNewTablesSQL, and five of them also register primary keys and return
' early. Otherwise the database is created if absent, a second connection is opened, and Create
' Table statements run per resource, each guarded by a FieldExists check on the prefixed name.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic

Partial Public Class DataHandler

#Region "  Check SQLSheduleDB For the Existance of TimeStamped Table  "
    ''' <summary>
    ''' AStr_Resource picks both the database, through SingleSQLDbName, and the set of tables to
    ''' build. strTimeStampedName is placed in front of every table name, so a prefix of "Run1_"
    ''' makes the Domains branch create [Run1_tblDomainSummary] and the others in the same way.
    ''' Different prefixes therefore give separate table sets inside one database. A True result
    ''' comes only from the existing-database path taken by the seven list resources; every call
    ''' that reaches the table-creation section returns False.
    ''' </summary>
    Public Function CheckScheduleSQLDB(ByVal AStr_Resource As String, ByVal strTimeStampedName As String) As Boolean
        ' This is the value every exit hands back through Return. It starts False, takes the
        ' database-existence result, and is cleared again before table creation.
        Dim bCheckSheduleSQLDB As Boolean
        ' Opened only on the existing-database path, for CheckScheduleNewTablesSQL and
        ' RegisterPrimaryKeys. It is declared Object, so calls on it are resolved at run time.
        Dim objJetEx As Object
        ' This second connection is opened after any database creation and runs every Create Table
        ' and Alter Table below. Like objJetEx, it is declared Object and bound late.
        Dim GObj_DbCon As Object = Nothing

        ' The function-name variable is written here and twice more below, but each exit uses an
        ' explicit Return of bCheckSheduleSQLDB. The caller therefore always receives that flag,
        ' never this assignment.
        CheckScheduleSQLDB = True
        ' Starting at Nothing lets the close calls at the end and in the Catch block receive this
        ' variable even on paths that never open it.
        objJetEx = Nothing

        ' The whole method, early returns included, runs inside this Try. Exceptions are logged
        ' and not passed on to the caller.
        Try
            ' A resource of "." stands for the global GStr_Resource. The substitution happens
            ' before the database lookup and before every Select Case below, so none of those
            ' cases ever sees ".".
            If AStr_Resource = "." Then
                AStr_Resource = GStr_Resource
            End If

            ' Which database a resource uses is decided only by SingleSQLDbName. The same name
            ' then goes to the existence check, to CreateSQLDatabase and to both connection opens.
            Dim strSQLDBName As String = SingleSQLDbName(AStr_Resource)

            'Check the existence of the Database
            If Not String.IsNullOrEmpty(strSQLDBName) Then
                ' True here means the database is already present. It decides both whether
                ' CheckScheduleNewTablesSQL runs and whether CreateSQLDatabase runs.
                bCheckSheduleSQLDB = mGlob.CheckSQLdbExistence(strSQLDBName)
            Else
                ' Without a database name there is nothing to check or create. The method leaves
                ' at once with the flag still at its default False and without opening a
                ' connection.
                Return bCheckSheduleSQLDB
            End If

            ' Only these seven resources take the existing-database shortcut. Every other resource
            ' goes straight to the creation section, even when the database is present, and
            ' FieldExists decides there table by table.
            Select Case AStr_Resource
                Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList"
                    If bCheckSheduleSQLDB = True Then
                        ' Open Database Connection
                        If Not OpenDBConnectionEx(objJetEx, strSQLDBName) Then Return bCheckSheduleSQLDB
                        ' For these resources, table maintenance is left to
                        ' CheckScheduleNewTablesSQL, which gets the same database name, resource
                        ' and prefix. Their cases in the creation section below are empty, so
                        ' nothing there creates tables for them.
                        CheckScheduleNewTablesSQL(strSQLDBName, AStr_Resource, strTimeStampedName)
                        Select Case AStr_Resource
                            ' DomainList and ServerList are not in this list. After
                            ' CheckScheduleNewTablesSQL they fall through to the reset below and
                            ' return False, while these five return True here.
                            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                                If bCheckSheduleSQLDB Then
                                    ' Primary keys are registered through objJetEx while it is
                                    ' still open, after CheckScheduleNewTablesSQL has run. The
                                    ' connection is then closed directly and released before True
                                    ' is returned, skipping the creation section entirely.
                                    Call RegisterPrimaryKeys(objJetEx)
                                    objJetEx.Close()
                                    objJetEx = Nothing
                                    Return bCheckSheduleSQLDB
                                End If
                        End Select
                        ' Only DomainList and ServerList reach this line. Their connection is
                        ' closed here, and execution carries on into the creation section even
                        ' though the database exists.
                        Call CloseDBConnectionEx(objJetEx)
                    End If
            End Select

            '=============================================================
            ' If required table not exist then create a new table
            '=============================================================
            'Create Database
            If bCheckSheduleSQLDB = False Then
                ' The database is created by a separate NTFSAuditorManager.DataHandler instance,
                ' not by this class. Its result only sets the function-name variable, which is
                ' overwritten just below, so success or failure here does not change the returned
                ' value. Whether tables are made afterwards depends on the OpenDBConnectionEx call
                ' that follows.
                If New NTFSAuditorManager.DataHandler().CreateSQLDatabase(strSQLDBName) Then
                    CheckScheduleSQLDB = False
                End If
            End If

            ' Both flags are cleared whatever happened above, so the following If always runs.
            ' Every call that gets this far returns False, including one that ends in the Catch
            ' block.
            bCheckSheduleSQLDB = False
            CheckScheduleSQLDB = False
            ' Create new table
            If Not CheckScheduleSQLDB Then

                ' If this connection cannot be opened, no table is created and no error is raised.
                ' Both connections are still passed to CloseDBConnectionEx and the method returns
                ' False.
                If OpenDBConnectionEx(GObj_DbCon, strSQLDBName) Then

                    ' Only three groups create tables: Domains, Resources with Shares and
                    ' Resources, and Reports. The other named cases and Case Else are empty, so
                    ' for them this section only opens and closes the connection.
                    Select Case AStr_Resource
                        Case "DomainList", "ServerList"

                        Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "TempScheduleInfo"
                        ' The Domains set gives tblDisk, tblDiskSecurity and tblOther a [Domain
                        ' Name] column that the Resources set leaves out. A table is made only
                        ' when FieldExists reports its prefixed name missing, so whichever branch
                        ' first creates a table under a given prefix fixes its columns.
                        Case "Domains"
                            ' Create Default Tables
                            MakeDefaultScheduleSQLTables(GObj_DbCon, strSQLDBName, strTimeStampedName)

                            ' Every table below follows the same pattern: check the prefixed name
                            ' with FieldExists, then Execute a Create Table with
                            ' adExecuteNoRecords, which tells ADO no rows come back. An existing
                            ' table is never altered here, even if its columns differ.
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblDomainSummary") Then
                                GObj_DbCon.Execute("Create Table   [" & strTimeStampedName & "tblDomainSummary] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Attribute] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblDomainSummaryHostsList") Then
                                GObj_DbCon.Execute("Create Table   [" & strTimeStampedName & "tblDomainSummaryHostsList] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblServers") Then
                                ' This tblServers has narrow columns of 25, 65 and 15 characters,
                                ' unlike the two-column, 255-wide tblServers made by the Reports
                                ' branch. Data written here must fit those widths.
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblServers]([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblDisk") Then
                                ' Comment and Path are nvarchar(max). The use counts are stored as
                                ' nvarchar(15) text, not as numbers.
                                GObj_DbCon.Execute("Create Table   [" & strTimeStampedName & "tblDisk]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [maximum uses] nvarchar(15))", , adExecuteNoRecords)
                            End If

                            ' This table names its host column [Server Name], where the other
                            ' Domains tables use [Host Name].
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblDiskSecurity") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblDiskSecurity]([Domain Name] nvarchar(255),[Server Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblOther") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblOther]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [maximum uses] nvarchar(100), Path nvarchar(max))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblProfileComputerList") Then
                                ' tblProfileComputerList has the same four columns in all three
                                ' table-creating branches, so its layout does not depend on which
                                ' resource creates it first.
                                GObj_DbCon.Execute("Create Table   [" & strTimeStampedName & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            End If
                        ' Resources and Shares and Resources share one table set. Like Domains, it
                        ' starts with MakeDefaultScheduleSQLTables and then adds host-level tables
                        ' that have no [Domain Name] column.
                        Case "Resources", "Shares and Resources"
                            ' Create Default Tables
                            MakeDefaultScheduleSQLTables(GObj_DbCon, strSQLDBName, strTimeStampedName)

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblDisk") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblDisk]     ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [maximum uses] nvarchar(15))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblDiskSecurity") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblDiskSecurity]       ([Host Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblOther") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblOther]              ([Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [maximum uses] nvarchar(100), Path nvarchar(max))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblPrinter") Then
                                ' This tblPrinter uses spaced column names such as [Printer Name]
                                ' and [Host Name]. The Reports branch defines a tblPrinter with
                                ' DomainName and ServerName instead, so a prefix keeps whichever
                                ' layout was created first.
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblPrinter]            ([Host Name] nvarchar(255), [Printer Name] nvarchar(255), [Port Name] nvarchar(255), [Driver Name] nvarchar(255), Comment nvarchar(255), [Share Name] nvarchar(255), Location nvarchar(max))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblCurrent") Then
                                ' Opens, Time and Idle Time are bigint, while almost every other
                                ' column in this set is text.
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblCurrent]            ([Host Name] nvarchar(255), [Client] nvarchar(25), [User] nvarchar(255), [Opens] bigint, [Time] bigint, [Idle Time] bigint)", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblOpenFiles") Then
                                ' [Locks] is bigint, while [Read], [Write] and [Create] are
                                ' three-character text flags.
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblOpenFiles]          ([Host Name] nvarchar(255), [Open File] nvarchar(255), [Accessed By] nvarchar(255), [Locks] bigint, [Read] nvarchar(3), [Write] nvarchar(3), [Create] nvarchar(3))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblShares") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblShares]             ([Host Name] nvarchar(255), [Shares Name] nvarchar(255), [Shares Path] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFolders") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFolders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFolderSecurity") Then
                                ' Folder and file security tables pair each account and permission
                                ' with [Inherited], six characters wide, and [Apply To].
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFiles") Then
                                ' [SNo] is nvarchar(10) text here, whereas tblUserGroups-Files and
                                ' tblFiles-UserGroups in the Reports branch declare it as Int.
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFiles]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] nvarchar(10) )", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFileSecurity") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblProfileComputerList") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            End If
                        ' EvalSettings and Power Search are named cases but create nothing, so
                        ' only the connection open and close happen for them.
                        Case "EvalSettings"


                        ' Reports builds the largest set: domain, OS and status tables, paired
                        ' listing and security tables for folders and files, and the Manager and
                        ' RevokeManager option tables. Unlike Domains and Resources, it does not
                        ' call MakeDefaultScheduleSQLTables first.
                        Case "Reports"

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblDomainMaster") Then
                                ' ErrorNumber is the only numeric column here; the other four are
                                ' 255-character text.
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblDomainMaster] (DomainName nvarchar(255),ServerName   nvarchar(255),ServerType nvarchar(255),OSType nvarchar(255), [ErrorNumber] bigint)", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblOSDetails") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblOSDetails] ( DomainName nvarchar(255),ServerName nvarchar(255), SPack nvarchar(255),BNumber nvarchar(255) )", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblReportConfig") Then
                                ' TaskName and a 50-character ReportID appear together here and in
                                ' tblSharedFoldersList and tblAccountsList. The Manager and
                                ' RevokeManager tables further down carry TaskName as their first
                                ' column.
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblReportConfig] (TaskName nvarchar(255), ReportID nvarchar(50), Name nvarchar(255), Detail nvarchar(255), Detail1 nvarchar(255), [AccountName] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblStatus") Then
                                ' ReportStatus is two characters wide, and ReportDate is
                                ' nvarchar(100) text rather than a date type, so dates are held as
                                ' strings.
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblDomains") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblDomains]       ([Domain Name] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblServers") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblServers]       ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblShare") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblShare]([DomainName] nvarchar(255),[ServerName] nvarchar(255), [ShareName] nvarchar(255), [ShareType] nvarchar(30), Comment nvarchar(max), Path nvarchar(max), [MaximumUses] nvarchar(15))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblShareSecurity") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblShareSecurity]       (DomainName nvarchar(255),ServerName nvarchar(255), [SecShareName] nvarchar(255), [UserName] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblPrinter") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblPrinter]          (DomainName nvarchar(255),  ServerName nvarchar(255),  PrinterName nvarchar(255), ShareName nvarchar(255), PortName nvarchar(255),  DriverName nvarchar(255), Comment nvarchar(255))", , adExecuteNoRecords)
                            End If
                            ' Tables come in pairs: a listing table with host, share, sub-folder,
                            ' path and owner columns, then a matching security table. The security
                            ' table repeats host and share and adds [SecShareName],
                            ' [SecFolderName] and [SecFolderPath].
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblUserGroups-Folders") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblUserGroups-Folders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblUserGroups-FolderSecurity") Then
                                ' The user-group security layout extends the folder security
                                ' columns with [Access Type], [SID], [Account Type] and an
                                ' nvarchar(max) [Member of].
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblUserGroups-FolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFolders-UserGroups") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFolders-UserGroups]([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFolders-UserGroups-FolderSecurity") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFolders-UserGroups-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblSharedFoldersList") Then
                                ' [Folder Level] is int and [Include subFolders] is bit.
                                ' tblManagerSharedFoldersList below repeats this exact layout
                                ' under another name.
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblAccountsList") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFolders-Users-FolderPermissions") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFolders-Users-FolderPermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFolders-User-FolderPermissionsSecurity") Then
                                ' Here the last column is spelled [Type(Inherited & Explicit)],
                                ' with no space, while the effective-permissions tables below use
                                ' [Type (Inherited & Explicit)]. Queries must match each table's
                                ' spelling and keep the brackets.
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFolders-User-FolderPermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type(Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFolders-Specific-EffectivePermissions") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFolders-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFolders-Specific-EffectivePermissionsSecurity") Then
                                ' Effective-permissions security tables hold the account in
                                ' [User/Group Name] and the permissions in an nvarchar(max)
                                ' [Effective Permissions] column, instead of [User Name] and
                                ' [Security].
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFiles-Specific-EffectivePermissions") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFiles-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFiles-Specific-EffectivePermissionsSecurity") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFolders-Users-EffectivePermissions") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFolders-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFolders-User-EffectivePermissionsSecurity") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFolders-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFiles-Users-EffectivePermissions") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFiles-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFiles-User-EffectivePermissionsSecurity") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFiles-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblServers1") Then
                                ' tblServers1 copies the narrow Domains layout of tblServers,
                                ' while this branch's own tblServers is the wider two-column
                                ' version.
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblServers1]       ([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFolderPermReportLevelOptions") Then
                                ' The three options are stored as nvarchar(3) text flags, the same
                                ' form used by the Manager and RevokeManager option tables below.
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblUserGroups-Files") Then
                                ' [SNo] is Int in this table and in tblFiles-UserGroups, unlike
                                ' the nvarchar(10) [SNo] of tblFiles.
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblUserGroups-Files]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblUserGroups-FileSecurity") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblUserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFiles-UserGroups") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFiles-UserGroups]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(255), [Owner] nvarchar(255), [SNo] Int)", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblFiles-UserGroups-FileSecurity") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblFiles-UserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblDomains1") Then
                                ' tblDomains1 holds a 25-character domain name, against 255
                                ' characters in tblDomains above.
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblDomains1]       ([Domain Name] nvarchar(25))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblReportHostInputSettings") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] int, [Profile Name] nvarchar(150), [Profile Type] Int)", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblHostsListForObjectEnum") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Int,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblProfileComputerList") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Int, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblManagerSharedFoldersList") Then
                                ' Same columns as tblSharedFoldersList, kept under a separate
                                ' Manager name so the two lists are stored apart.
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblManagerSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblManagerAccountsList") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblManagerAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            End If
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblManagerPermissions") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblManagerAceTypes") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblManagerAceTypes]        ([TaskName] nvarchar(255),  [Name] nvarchar(25))", , adExecuteNoRecords)
                            End If
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblManagerApplyontoOption") Then
                                GObj_DbCon.Execute("Create Table  [" & strTimeStampedName & "tblManagerApplyontoOption]        ([TaskName] nvarchar(255),  [Name] nvarchar(255),  [Mode] nvarchar(3))", , adExecuteNoRecords)
                            End If
                            ' Of all these tables, only this one also gains a column after it
                            ' exists. SQLFieldExists, which takes the database name rather than
                            ' the open connection, checks for [ExportPermissions], and the column
                            ' is added when missing. A newly created table includes
                            ' [ExportPermissions] from the start, so both paths end with the
                            ' column present.
                            If FieldExists(GObj_DbCon, strTimeStampedName & "tblManagerSelectedApplyRules") Then
                                '' to check the column is existed or not.
                                If Not SQLFieldExists(strSQLDBName, "[" & strTimeStampedName & "tblManagerSelectedApplyRules]", "[ExportPermissions]") Then
                                    ' The lower-case execute still reaches Execute, because
                                    ' late-bound calls on an Object variable are matched by name
                                    ' without regard to case.
                                    GObj_DbCon.execute("alter table [" & strTimeStampedName & "tblManagerSelectedApplyRules] Add [ExportPermissions] nvarchar(3)", , adExecuteNoRecords)
                                End If
                            Else
                                GObj_DbCon.Execute("Create Table [" & strTimeStampedName & "tblManagerSelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [ExportPermissions] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3))", , adExecuteNoRecords)
                            End If

                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblRevokeManageroptions") Then
                                GObj_DbCon.Execute("Create Table [" & strTimeStampedName & "tblRevokeManageroptions ] ([TaskName] nvarchar(255),[RevokeAllAccount] nvarchar(3),[RevokeSelectedAccount] nvarchar(3),[RevokeAllAccountsoption] nvarchar(3),[RevokeSelectedAccountsoption] nvarchar(3),[RevokeAllpermissions] nvarchar(3),[RevokeSelectedpermissions] nvarchar(3),[ExactPermissionMode] nvarchar(3),[RevokeOrphanedAccount] nvarchar(3))", , adExecuteNoRecords)
                            End If
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblRevokeManagerOrphanedSIDs") Then
                                GObj_DbCon.Execute("Create Table [" & strTimeStampedName & "tblRevokeManagerOrphanedSIDs] ([TaskName] nvarchar(255), [SID] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblRevokeManagerSharedFoldersList") Then
                                ' This folder list puts ReportID second and adds [Include Files]
                                ' beside [Include subFolders], unlike the other shared-folder
                                ' lists.
                                GObj_DbCon.Execute("Create Table [" & strTimeStampedName & "tblRevokeManagerSharedFoldersList] ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Folder Path] nvarchar(255), [Folder Level] Integer, [Include subFolders] bit,  [Include Files] bit, [DomainName] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblRevokeManagerAccountsList") Then
                                GObj_DbCon.Execute("Create Table [" & strTimeStampedName & "tblRevokeManagerAccountsList]        ([TaskName] nvarchar(255), ReportID nvarchar(50), ServerName nvarchar(255),  [Account Name] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblRevokeManagerPermissions") Then
                                GObj_DbCon.Execute("Create Table [" & strTimeStampedName & "tblRevokeManagerPermissions]        ([TaskName] nvarchar(255),  [Permissions] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblRevokeManagerAceTypes") Then
                                GObj_DbCon.Execute("Create Table [" & strTimeStampedName & "tblRevokeManagerAceTypes]    ([TaskName] nvarchar(255), [Name] nvarchar(25))", , adExecuteNoRecords)
                            End If
                            'RevokeManagerFolderSearch
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblRevokeManagerFolderSearch") Then
                                GObj_DbCon.Execute("Create Table [" & strTimeStampedName & "tblRevokeManagerFolderSearch]   ([TaskName] nvarchar(255), [SearchStartString] nvarchar(255), [SearchEndString] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            If Not FieldExists(GObj_DbCon, strTimeStampedName & "tblRevokeManagerFolderLevels") Then
                                ' The level choices are nvarchar(3) flags, with [Subfolderlevel]
                                ' as the only Integer column.
                                GObj_DbCon.Execute("Create Table [" & strTimeStampedName & "tblRevokeManagerFolderLevels] ([TaskName] nvarchar(255),[ApplyUptoNlevel] nvarchar(3),[ApplyonNlevel] nvarchar(3),[ApplyafterNlevel] nvarchar(3),[ApplyLeafNodes] nvarchar(3),[Subfolderlevel] Integer,[RevokeSuffix] nvarchar(3))", , adExecuteNoRecords)
                            End If
                        Case "Power Search"


                        ' Any resource not listed ends up here and creates nothing; the connection
                        ' is still opened and then closed.
                        Case Else
                    End Select
                End If
            End If

            'Close Database Connection
            Call CloseDBConnectionEx(GObj_DbCon)
            ' On this normal path objJetEx is either still Nothing or was already passed to
            ' CloseDBConnectionEx for DomainList or ServerList. Both connections go through
            ' CloseDBConnectionEx before the flag is returned.
            Call CloseDBConnectionEx(objJetEx)
        Catch myerror As Exception
            ' In a VB Catch block, the Err object is filled from the caught exception, so
            ' Err.Number and Err.Description describe it. The function then returns the flag
            ' as it stood when the exception was thrown. That can be True if the exception
            ' came from CheckScheduleNewTablesSQL or the close on the existing-database path.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckScheduleSQLDB")

            'Close Database Connection
            Call CloseDBConnectionEx(GObj_DbCon)
            ' There is no Finally block, so the Catch repeats both close calls to cover a failure
            ' raised while either connection was open.
            Call CloseDBConnectionEx(objJetEx)
        End Try
        ' After the creation section this always yields False. The existing-database returns above
        ' are the only way the caller sees True.
        Return bCheckSheduleSQLDB
    End Function
#End Region

End Class
