' Makes sure the Access database file behind a named resource exists with the tables that resource
' needs, and builds the file and its schema when it is not kept. The path comes from
' DbNameWithCount using the resource name and a count, so one resource can have several numbered
' database files, and "." stands for the resource held in GStr_Resource. Five names keep an
' existing file after opening it over ADO with the Jet 4.0 provider and running CheckNewTables and
' CheckPrimaryKeyTable on it. Every other path goes through CreateMDB and then one block of CREATE
' TABLE statements chosen by resource name. A single error handler resumes past any failing
' statement, so the result is decided only by the early return and by CreateMDB.
Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Security.Cryptography

Partial Public Class DataHandler

    ''' <summary>
    ''' Returns True when an existing file was kept or when the creation path ran to its end, and
    ''' False only when CreateMDB reports failure. Count is used only to build the file name, so
    ''' callers pass different counts to get separate copies of one resource's database. A resource
    ''' name that has no branch below still gets a file from CreateMDB, receives no tables from this
    ''' method, and the call returns True.
    ''' </summary>
    Function CheckDbWithCount(ByVal AStr_Resource As String, ByVal Count As Integer) As Boolean
        '//Procedure for checking database whether it is empty/corrupted. 
        '//If any one condition is failed then it re creates the tables.
        On Error GoTo PROC_ERR
        ' "." lets a caller work on whatever resource is current without knowing its name. After
        ' this swap every later Select Case sees the real name, so a GStr_Resource value that is
        ' not listed below takes the plain CreateMDB path.
        If AStr_Resource = "." Then
            AStr_Resource = GStr_Resource
        End If

        ' AbCtr_DB holds the result for the two early exits. It is True while an existing file is
        ' being kept, and it is set to False just before CreateMDB so that a failed create returns
        ' False. The successful end of the method assigns True directly and does not read this
        ' flag.
        Dim AbCtr_DB As Boolean
        AbCtr_DB = True
        ' Declared as Object and filled by CreateObject, so the connection is late bound under
        ' Option Strict Off. Open, Close and Execute are resolved at run time, and a call that
        ' fails there is caught by the handler at the end like any other run-time error.
        Dim AObj_DB As Object
        ' One name serves the existence test, the ADO data source, CheckNewTables and CreateMDB,
        ' so all of these act on the same file for a given resource and count.
        Dim AStr_DBFileName As String = DbNameWithCount(AStr_Resource, Count)

        ' Only these eleven names can find and open an existing file. Every other name, such as
        ' "Domains", "Resources", "Enumerator", "TempScheduleInfo", "Archive", "EvalSettings",
        ' "Permission Manager" or "ViewReport", goes straight to CreateMDB and its table list on
        ' each call.
        Select Case AStr_Resource
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList", "Power Search", "Manager Power Search", "Reports", "Vulnerabilities"
                ' Dir returns the file's name when the path exists and an empty string when it
                ' does not. With Option Strict Off the length converts to a Boolean, so any
                ' nonzero length counts as True. For example, an existing "x.mdb" gives length 5,
                ' which is True, while a missing file gives 0, which is False and skips to
                ' creation.
                If Len(Trim(Dir(AStr_DBFileName))) Then
                    AObj_DB = CreateObject("ADODB.Connection")
                    ' Opens the existing file through the Jet 4.0 OLE DB provider. If the open
                    ' fails, the handler resumes at the next line, and the calls that follow on
                    ' the unopened connection fail and are skipped in the same way.
                    AObj_DB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DBFileName)
                    ' CheckNewTables receives the file path rather than this connection, together
                    ' with the resolved resource name. It therefore runs while this connection
                    ' still has the same database open.
                    CheckNewTables(AStr_DBFileName, AStr_Resource)

                    ' Only the first five names return here with their file kept. For
                    ' "DomainList", "ServerList", "Power Search", "Manager Power Search",
                    ' "Reports" and "Vulnerabilities", CheckNewTables runs and the connection is
                    ' closed. Control then continues into CreateMDB and the table list for that
                    ' name, even though the file exists.
                    Select Case AStr_Resource
                        Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                            ' Tests for the file a second time, after CheckNewTables has run. If
                            ' the file is no longer there, the early return is skipped, the
                            ' connection is closed below and the file is built afresh.
                            If Len(Trim(Dir(AStr_DBFileName))) Then
                                ' Runs against the open connection of the existing file before it
                                ' is closed. The same call is made in the creation path for these
                                ' five names, so both paths apply it.
                                CheckPrimaryKeyTable(AObj_DB)
                                AObj_DB.Close()
                                AObj_DB = Nothing
                                ' AbCtr_DB is still True at this point, so a kept file reports
                                ' success without reaching CreateMDB or any CREATE TABLE.
                                CheckDbWithCount = AbCtr_DB
                                Exit Function
                            End If
                    End Select
                    ' Reached by the six listed names that do not return early, and when the
                    ' second file test fails. Closing here releases the file before CreateMDB runs
                    ' on the same path.
                    AObj_DB.Close()
                    AObj_DB = Nothing
                End If
        End Select

        ' From here on the result is False unless control reaches the end of the method. A
        ' CreateMDB failure is therefore the only case in which this method returns False.
        AbCtr_DB = False
        ' CreateMDB receives the same path that may still hold an existing file for the six
        ' fall-through names, and CreateMDB alone decides whether that file is replaced. If it is
        ' kept, each CREATE TABLE below that names a table already present raises an error, which
        ' the handler skips, and the existing table stays as it is.
        If Not CreateMDB(AStr_DBFileName) Then
            CheckDbWithCount = AbCtr_DB
            Exit Function
        End If

Re_Connect:
        ' A fresh connection is opened on the file CreateMDB has just handled. Every branch below
        ' uses this one connection, and it is closed once after the Select.
        AObj_DB = CreateObject("ADODB.Connection")
        AObj_DB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_DBFileName)

Continue_:
        ' Each branch creates the whole table set for one resource name. Several names reuse a
        ' table name with different columns. For example, tblSharedFoldersList stores [Folder
        ' Path] as Text(255) under "Vulnerabilities" but as memo under "Reports". Code that reads
        ' or writes a table must match the layout of the resource whose database it opened.
        Select Case AStr_Resource
            ' Every table in this branch has a TaskName column. It is the one column all of them
            ' share, so it is the only value that ties one scheduled task's rows together across
            ' the tables.
            Case "TempScheduleInfo"
                ' The third argument, 128, is ADO's adExecuteNoRecords option, which tells the
                ' provider that the statement returns no rows; the records-affected argument is
                ' left empty. Text(n) columns take at most n characters while memo columns have no
                ' such limit, so, for example, a 300-character path fits [To Address] but not
                ' [Export Path].
                AObj_DB.execute("Create Table [tblScheduledReports] " & " ([TaskName] Text(255), [Report Name] Text(55), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo,[CanValidate] Text(6),[SkipCollection] Text(6),[ValdSMTPServer] Text(50),[ValdMailBody] memo,[ValdMailSubject] Text(255),[ValdFromAddress] memo,[ValdToAddress] memo)", , 128)
                ' Same column layout as tblSchedules in the "Filter" group, so schedule rows have
                ' one shape in both databases.
                AObj_DB.execute("Create Table [tblSchedules]     ([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), [STab] Text(50), [Option] Text(50), [Host Input Option] Number)", , 128)
                AObj_DB.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , 128)
                AObj_DB.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , 128)
                AObj_DB.execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , 128)
                AObj_DB.execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Host Name] Text(255))", , 128)
                AObj_DB.execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , 128)
                ' tblHostsListForObjectEnum has exactly this definition in every branch that
                ' creates it: here, "Filter", "Reports", "Vulnerabilities", "Power Search" and
                ' "Manager Power Search".
                AObj_DB.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AObj_DB.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255),[IsEnumerateShare] text(6))", , 128)
                AObj_DB.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
                ' tblFolderPermReportLevelOptions changes from branch to branch. This one and the
                ' "Reports" one end with [IsGridGrouping]. The "Filter" one stops at [Include
                ' Files]. The "Reports" one has no [FilterConditions]. The "Vulnerabilities",
                ' "Power Search" and "Manager Power Search" ones have only a few columns. An
                ' insert must use only the columns the opened database has.
                AObj_DB.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3),[CanValidate] Text(6),[SkipCollection] Text(6),[ValdSMTPServer] Text(50),[ValdMailBody] memo,[ValdMailSubject] Text(255),[ValdFromAddress] memo,[ValdToAddress] memo,[CanHighlight] Text(15),[ErrorDetails] memo,[PermissionDetails] memo,[AccountDetails] memo,[IncludeErrors] Text(15),[ExcludeInheritance] Text(6),[FilterConditions] memo, [CustomFields] memo, [Include Member] Text(3), [Unknown] Text(15), [Disabled] Text(15), [Expired] Text(15),[Include Files] Text(3), [IsGridGrouping] Text(3))", , 128)
                ' This form has TaskName, as do the "Vulnerabilities", "Power Search" and "Manager
                ' Power Search" forms. The "Reports" form of tblReportHostInputSettings has no
                ' TaskName column.
                AObj_DB.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
            ' The settings database for the five names that can keep their file. It runs only when
            ' the file was absent, or when it disappeared after CheckNewTables. It holds filters,
            ' custom views, favourites, schedules, registry key history, tips, custom properties,
            ' report criteria, the primary key list, archive bookkeeping and configuration.
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                AObj_DB.execute("Create Table [tblFilter]        ([RLevel] Text(255), [Domain Name] Text(255), [Host Name] Text(255), [STab] Text(255), [Sno] Integer, [Conditions] Memo)", , 128)
                AObj_DB.execute("Create Table [tblCustomView]    ([RLevel] Text(255), [Domain Name] Text(255), [Host Name] Text(255), [STab] Text(255), [SFields] Memo )", , 128)
                ' Domain and host names in favourites must fit in 25 characters, far narrower than
                ' the 255 used by tblFilter and tblCustomView.
                AObj_DB.execute("Create Table [tblFavorites]     ([Domain Name] Text(25), [Host Name] Text(25))", , 128)
                AObj_DB.execute("Create Table [tblSchedules]     ([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), [STab] Text(50), [Option] Text(50), [Host Input Option] Number )", , 128)
                AObj_DB.execute("Create Table [tblScheduleMast]  ([TaskName] Text(255), [Src Name] Text(255), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)", , 128)
                AObj_DB.execute("Create Table [tblScheduleMain]  ([TaskName] Text(255), [TaskType] Text(50))", , 128)
                ' [Key Root] is stored as a number and [Key Name] as memo, so a key path longer
                ' than 255 characters is kept whole. [SNo] gives each history entry its own
                ' number.
                AObj_DB.execute("Create Table [tblRegKeyHistory] ([SNo] Number, [Key Root] Number, [Key Name] Memo)", , 128)
                AObj_DB.execute("Create Table [tblTipSetting]       ([ShowTips] Text(1))", , 128)
                AObj_DB.execute("Create Table [tblCustomPropertySettings]       ([Property Name] Text(50), [Property Value] Text(50))", , 128)
                AObj_DB.execute("create table [tblUsefulKeys] ([Key Name] Text(255))", , 128)
                AObj_DB.execute("Create table tblCriteria1 (TaskName Text(255), ReportID Text(50), [Criteria1] Text (255))", , 128)
                AObj_DB.execute("Create table tblCriteria2 (TaskName Text(255), ReportID Text(50), [Criteria2] Text (255))", , 128)
                AObj_DB.execute("Create table tbltCustomList (TaskName Text(255), ReportID Text(50), [NodeText] Text (255), [NodeTag] Text(50))", , 128)
                ' tblDomSummaryHostsList and tblDomScanOption are created next to the wider
                ' tblDomainSummaryHostsList and tblDomainScanOption below. The short pair has no
                ' [Report Name] and limits names to 25 characters. The long pair keys rows by
                ' TaskName and [Report Name].
                AObj_DB.execute("Create table tblDomSummaryHostsList (TaskName Text(255),[Domain Name] Text(25), [Host Name] Text(25))", , 128)
                AObj_DB.execute("Create table tblDomScanOption (TaskName Text(255),[Domain Name] Text(25), [Option Number] Integer)", , 128)
                AObj_DB.execute("Create table tblDomainSummaryHostsList ([TaskName] Text(255), [Report Name] Text(80),[Domain Name] Text(255), [Host Name] Text(255))", , 128)
                AObj_DB.execute("Create table tblDomainScanOption ([TaskName] Text(255), [Report Name] Text(80), [Domain Name] Text(255), [Scan Option] Integer)", , 128)
                AObj_DB.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AObj_DB.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo,[DomainName] text(255),[IsEnumerateShare] text(6))", , 128)
                AObj_DB.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ReportID Text(50), ServerName TEXT(255),  [Account Name] TEXT(255))", , 128)
                AObj_DB.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3),[CanValidate] Text(6),[SkipCollection] Text(6),[ValdSMTPServer] Text(50),[ValdMailBody] memo,[ValdMailSubject] Text(255),[ValdFromAddress] memo,[ValdToAddress] memo,[CanHighlight] Text(15),[ErrorDetails] memo,[PermissionDetails] memo,[AccountDetails] memo,[IncludeErrors] Text(15),[ExcludeInheritance] Text(6),[FilterConditions] memo, [CustomFields] memo, [Include Member] Text(3), [Unknown] Text(15), [Disabled] Text(15), [Expired] Text(15),[Include Files] Text(3))", , 128)
                AObj_DB.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [TaskName] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                ' Called here before tblPrimaryKeyList exists in the new file; it is the same call
                ' the keep path makes on an existing file. FillPrimaryKeyList runs only after the
                ' next statement has created that table, so it always has a target.
                Call CheckPrimaryKeyTable(AObj_DB)
                ' This form has seven key columns, while the "Archive" database has ten.
                ' FillPrimaryKeyList is called on both layouts.
                AObj_DB.execute("Create table [tblPrimaryKeyList] ([Report Name] Text(255),[Report Category] Text(255),[Key1] Text(255),[Key2] Text(255),[Key3] Text(255),[Key4] Text(255),[Key5] Text(255),[Key6] Text(255),[Key7] Text(255))", , 128)
                Call FillPrimaryKeyList(AObj_DB)
                ' tblArchiveList matches the "Archive" version column for column.
                ' tblArchiveHistory does not: here it has [ArchiveName] without a space and no
                ' [Exported Date] or [Source Name] columns.
                AObj_DB.execute("Create table [tblArchiveList] ([ArchiveName] Text(255),[ReportName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportCategory] Text(255),[ArchivedDate] Text(255),[ArchivedTime] Text(255))", , 128)
                AObj_DB.execute("Create table [tblArchiveHistory] ([ArchiveName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportName] Text(255),[ReportCategory] Text(255))", , 128)
                AObj_DB.execute("Create table [tblConfigSettings] ([Server Name] Text(255),[Email Address] Text(255))", , 128)

            ' List database for domains and servers. The AD pair repeats the plain pair, and
            ' tblADDomains adds [Forest Name]. Domain names must fit in 25 characters, host names
            ' in 65 and server types in 15.
            Case "DomainList", "ServerList"
                AObj_DB.execute("Create Table [tblDomains]       ([Domain Name] Text(25))", , 128)
                AObj_DB.execute("Create Table [tblServers]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , 128)
                AObj_DB.execute("Create Table [tblADDomains]       ([Domain Name] Text(25),[Forest Name] Text(100))", , 128)
                AObj_DB.execute("Create Table [tblADServers]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , 128)

            ' Domain-scoped collection database. MakeDefaultTables runs first here and in
            ' "Resources", but after the three tables in "Enumerator". Where it creates a name
            ' that a branch also creates, whichever statement runs first defines the table, and
            ' the later one raises an error that the handler skips.
            Case "Domains"
                Call MakeDefaultTables(AObj_DB)
                AObj_DB.execute("Create Table [tblDomainSummary] ([Domain Name] Text(255), [Host Name] Text(255), [Attribute] Text(255))", , 128)
                ' Here tblDomainSummaryHostsList has only domain and host columns, unlike the
                ' TaskName and [Report Name] form in the schedule and settings databases.
                AObj_DB.execute("Create table tblDomainSummaryHostsList ([Domain Name] Text(255), [Host Name] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblServers]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , 128)
                ' The share tables here add [Domain Name] as the first column to the layouts used
                ' by "Resources". tblDiskSecurity also names its host column [Server Name] here
                ' instead of [Host Name].
                AObj_DB.execute("Create Table [tblDisk]               ([Domain Name] Text(255),[Host Name] TEXT(255), [Share Name] TEXT(255), [Share Type] Text(30), Comment Memo, Provider TEXT(255), Path MEMO, [Current Uses] TEXT(15), [maximum uses] TEXT(15))", , 128)
                AObj_DB.execute("Create Table [tblDiskSecurity]       ([Domain Name] Text(255),[Server Name] TEXT(255), [SecShareName] TEXT(255), [User Name] TEXT(255), [Security] TEXT(255))", , 128)
                AObj_DB.execute("Create Table [tblOther]              ([Domain Name] Text(255),[Host Name] TEXT(255), [Resource Name] TEXT(255), [Source Type] TEXT(100), [maximum uses] TEXT(100), Path MEMO)", , 128)
                AObj_DB.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblShares]             ([Host Name] Text(255), [Shares Name] Text(255), [Shares Path] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblFolders]            ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblFolderSecurity]     ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , 128)
                ' [SNo] numbers each file row within tblFiles. The matching security rows in
                ' tblFileSecurity are tied to a file only by host, share, name and path text.
                AObj_DB.execute("Create Table [tblFiles]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , 128)
                AObj_DB.execute("Create Table [tblFileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , 128)

            ' Two names share one schema, keyed by host with no domain column. It adds printers,
            ' current sessions and open files, none of which the "Domains" branch creates.
            Case "Resources", "Shares and Resources"
                Call MakeDefaultTables(AObj_DB)
                AObj_DB.execute("Create Table [tblDisk]               ([Host Name] TEXT(255), [Share Name] TEXT(255), [Share Type] Text(30), Comment Memo, Provider TEXT(255), Path MEMO, [Current Uses] TEXT(15), [maximum uses] TEXT(15))", , 128)
                AObj_DB.execute("Create Table [tblDiskSecurity]       ([Host Name] TEXT(255), [SecShareName] TEXT(255), [User Name] TEXT(255), [Security] TEXT(255))", , 128)
                AObj_DB.execute("Create Table [tblOther]              ([Host Name] TEXT(255), [Resource Name] TEXT(255), [Source Type] TEXT(100), [maximum uses] TEXT(100), Path MEMO)", , 128)
                AObj_DB.execute("Create Table [tblPrinter]            ([Host Name] TEXT(255), [Printer Name] TEXT(255), [Port Name] TEXT(255), [Driver Name] TEXT(255), Comment TEXT(255), [Share Name] TEXT(255), Location MEMO)", , 128)
                ' [Opens], [Time] and [Idle Time] are Long, so each must fit in a 32-bit signed
                ' integer. [Client] holds at most 25 characters.
                AObj_DB.execute("Create Table [tblCurrent]            ([Host Name] TEXT(255), [Client] TEXT(25), [User] TEXT(255), [Opens] LONG, [Time] LONG, [Idle Time] LONG)", , 128)
                AObj_DB.execute("Create Table [tblOpenFiles]          ([Host Name] TEXT(255), [Open File] TEXT(255), [Accessed By] TEXT(255), [Locks] Long, [Read] TEXT(3), [Write] TEXT(3), [Create] TEXT(3))", , 128)
                AObj_DB.execute("Create Table [tblShares]             ([Host Name] Text(255), [Shares Name] Text(255), [Shares Path] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblFolders]            ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblFolderSecurity]     ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblFiles]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , 128)
                AObj_DB.execute("Create Table [tblFileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , 128)

            ' Account enumeration database. tblDCAllAccounts stores [Account Name] as memo, while
            ' tblAllAccounts limits it to 255 characters. Both store the SID as text. tblShares
            ' here uses [Share Name] and [Share Path], unlike [Shares Name] in the collection
            ' databases.
            Case "Enumerator"
                AObj_DB.execute("Create Table [tblAllAccounts] ([DomainName] Text(255),[ServerName] Text(255), [Account Name] Text(255), [Account Type] Text(25),[Account SID] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblDCAllAccounts] ([DomainName] Text(255),[ServerName] Text(255), [Account Name] memo, [Account Type] Text(25),[Account SID] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblShares]      ([DomainName] Text(255), [ServerName] Text(255), [Share Name] Text(255), [Share Path] Text(255))", , 128)
                Call MakeDefaultTables(AObj_DB)

            ' Report data database. Most folder and file report tables come in pairs: a property
            ' table and a matching Security table. Many columns are memo, so long paths and
            ' membership lists are not cut at 255 characters. This list also runs when the file
            ' already existed, because "Reports" never returns early.
            Case "Reports"
                AObj_DB.execute("Create table tblDomainMaster (DomainName text(255),ServerName   text(255),ServerType text(255),OSType text(255), [ErrorNumber] long)", , 128)
                AObj_DB.execute("Create table tblOSDetails ( DomainName text(255),ServerName text(255), SPack text(255),BNumber text(255) )", , 128)
                AObj_DB.execute("Create table tblReportConfig (TaskName Text(255), ReportID text(50), Name text(255), Detail text(255), Detail1 text(255), [AccountName] Text(255))", , 128)
                AObj_DB.execute("Create table tblUser(DomainName text(255),ServerName text(255),GroupName memo,UserName text(255),Type text(50),Status text(100),AccountStatus text(100),Exist text(100),Profile text(100),PwdStatus text(100),Privilege Text(255), ReportID Text(50))", , 128)
                AObj_DB.execute("Create table tblAudit (DomainName text(255),ServerName   text(255),AuditStatus text(255))", , 128)
                ' ReportStatus holds at most two characters. This tblStatus has no TaskName,
                ' unlike the "Vulnerabilities", "Power Search" and "Manager Power Search" forms,
                ' which put TaskName first.
                AObj_DB.execute("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , 128)
                AObj_DB.execute("Create Table [tblDomains]       ([Domain Name] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblServers]       ([Domain Name] Text(255), [Host Name] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblShare]               (DomainName text(255),ServerName text(255), [ShareName] TEXT(255), [ShareType] Text(30), Comment Memo, Path MEMO, [MaximumUses] TEXT(15))", , 128)
                AObj_DB.execute("Create Table [tblShareSecurity]       (DomainName text(255),ServerName text(255), [SecShareName] TEXT(255), [UserName] TEXT(255), [Access Type] TEXT(255) , [Security] TEXT(255))", , 128)
                AObj_DB.execute("Create Table [tblLoggedOnUsers]    (DomainName text(255), ServerName text(255), UserName text(255))", , 128)
                AObj_DB.execute("Create Table [tblPrinter]          (DomainName Text(255),  ServerName TEXT(255),  PrinterName TEXT(255), ShareName TEXT(255), PortName TEXT(255),  DriverName TEXT(255), Comment TEXT(255))", , 128)
                ' [Capacity] is a SINGLE number, while [UsedSpace] and [FreeSpace] are stored as
                ' text.
                AObj_DB.execute("Create Table [tblDrive]([DomainName] Text(255), [ServerName] TEXT(255), [Drive] TEXT(255), [Capacity] SINGLE, [UsedSpace] Text(50), [FreeSpace] Text(50))", , 128)
                AObj_DB.execute("Create Table [tblPrivileges] ([DomainName] Text(255),[ServerName] Text(255), [Privilege] Text(255), [AccountName] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblUserGroups-Folders] ([Host Name] TEXT(255), [Share Name] memo, [Sub-Folders] memo, [Folder Path] memo, [Owner] Text(255), [Share Path] Text(255),[Full Path] memo)", , 128)
                AObj_DB.execute("Create Table [tblUserGroups-FolderSecurity]     ([Host Name] TEXT(255), [SecShareName] memo,[SecFolderName] memo, [SecFolderPath] memo,[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)
                AObj_DB.execute("Create Table [tblFolders-UserGroups]([Host Name] TEXT(255), [Share Name] memo, [Sub-Folders] memo, [Folder Path] memo, [Owner] Text(255), [Share Path] Text(255),[Full Path] memo)", , 128)
                AObj_DB.execute("Create Table [tblFolders-UserGroups-FolderSecurity]([Host Name] TEXT(255), [SecShareName] memo,[SecFolderName] memo, [SecFolderPath] memo,[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)
                AObj_DB.execute("Create Table [tblFolders-SOXUserGroups]([Host Name] TEXT(255), [Share Name] memo, [Sub-Folders] memo, [Folder Path] memo, [Owner] Text(255), [Share Path] Text(255),[Full Path] memo)", , 128)
                AObj_DB.execute("Create Table [tblFolders-SOXUserGroups-FolderSecurity]([Host Name] TEXT(255), [SecShareName] memo,[SecFolderName] memo, [SecFolderPath] memo,[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)
                AObj_DB.execute("Create table [tblFolders-SOXPermissions] ([Folder Path] Text(255), [Folder Name] Text(255), [Group Name] Text(255), [ManagedBy(Dn)] Memo, [E-mail] Text(255), [FolderManager] nvarchar(255))", , 128)
                ' Here ReportID comes after [Include subFolders] and [Folder Path] is memo. The
                ' "TempScheduleInfo" and "Filter" forms place ReportID second, so any insert that
                ' lists no column names depends on which database is open.
                AObj_DB.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] memo, [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255),[IsEnumerateShare] text(6))", , 128)
                AObj_DB.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AObj_DB.execute("Create Table [tblFolders-Users-FolderPermissions] ([Host Name] TEXT(255), [Share Name] memo, [Sub-Folders] memo, [Folder Path] memo, [Owner] Text(255),[Share Path] Text(255),[Full Path] memo)", , 128)
                AObj_DB.execute("Create Table [tblFolders-User-FolderPermissionsSecurity]([Host Name] TEXT(255), [SecShareName] memo,[SecFolderName] memo, [SecFolderPath] memo,[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo,[Account Type] Text(255),[Access Type] Text(255),[FullFolderPath] memo)", , 128)
                AObj_DB.execute("Create Table [tblFolders-Specific-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] memo, [Sub-Folders] memo, [Folder Path] memo, [Owner] Text(255),[Share Path] Text(255),[Full Path] memo)", , 128)
                AObj_DB.execute("Create Table [tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] memo,[SecFolderName] memo, [SecFolderPath] memo,[User/Group Name] TEXT(255), [Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo, [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)
                AObj_DB.execute("Create Table [tblFiles-Specific-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] memo, [Folder/File Name] memo,[Folder/File Type] TEXT(35), [Folder/File Path] memo, [Owner] Text(255),[Share Path] Text(255),[Full Path] memo)", , 128)
                AObj_DB.execute("Create Table [tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] memo,[SecFolder/FileName] memo, [SecFolder/FilePath] memo,[User/Group Name] TEXT(255), [Effective Permissions] memo,[Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo, [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)
                AObj_DB.execute("Create Table [tblFolders-Users-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] memo, [Sub-Folders] memo, [Folder Path] memo, [Owner] Text(255),[Share Path] Text(255),[Full Path] memo)", , 128)
                AObj_DB.execute("Create Table [tblFolders-User-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] memo,[SecFolderName] memo, [SecFolderPath] memo,[User/Group Name] TEXT(255), [Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo, [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)
                AObj_DB.execute("Create Table [tblFiles-Users-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] memo, [Folder/File Name] memo,[Folder/File Type] TEXT(35), [Folder/File Path] memo, [Owner] Text(255),[Share Path] Text(255),[Full Path] memo)", , 128)
                AObj_DB.execute("Create Table [tblFiles-User-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] memo,[SecFolder/FileName] memo, [SecFolder/FilePath] memo,[User/Group Name] TEXT(255), [Effective Permissions] memo,[Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo,[Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)
                ' tblServers1 and tblDomains1 copy the layouts of tblServers and tblDomains in the
                ' "DomainList" database, not the wider tblServers and tblDomains created earlier
                ' in this branch.
                AObj_DB.execute("Create Table [tblServers1]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , 128)
                AObj_DB.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3),[CanValidate] Text(6),[SkipCollection] Text(6),[ValdSMTPServer] Text(50),[ValdMailBody] memo,[ValdMailSubject] Text(255),[ValdFromAddress] memo,[ValdToAddress] memo,[CanHighlight] Text(15),[ErrorDetails] memo,[PermissionDetails] memo, [AccountDetails] memo,[IncludeErrors] Text(15),ExcludeInheritance Text(6),[CustomFields] memo,[Include Member] Text(3), [Unknown] Text(15), [Disabled] Text(15), [Expired] Text(15),[Include Files] Text(3), [IsGridGrouping] Text(3))", , 128)
                AObj_DB.execute("Create Table [tblUserGroups-Files]        ([Host Name] TEXT(255), [Share Name] memo, [Folder/File Name] memo, [Folder/File Type] TEXT(35), [Folder/File Path] memo, [Owner] Text(255), [SNo] Number, [Share Path] Text(255),[Full Path] memo)", , 128)
                AObj_DB.execute("Create Table [tblUserGroups-FileSecurity] ([Host Name] TEXT(255), [SecShareName] memo,[SecFolder/FileName] memo, [SecFolder/FilePath] memo, [User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)
                AObj_DB.execute("Create Table [tblFiles-UserGroups]        ([Host Name] TEXT(255), [Share Name] memo, [Folder/File Name] memo, [Folder/File Type] TEXT(35), [Folder/File Path] memo, [Owner] Text(255), [SNo] Number, [Share Path] Text(255),[Full Path] memo)", , 128)
                AObj_DB.execute("Create Table [tblFiles-UserGroups-FileSecurity] ([Host Name] TEXT(255), [SecShareName] memo,[SecFolder/FileName] memo, [SecFolder/FilePath] memo, [User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[FullFolderPath] memo)", , 128)
                AObj_DB.execute("Create Table [tblDomains1]       ([Domain Name] Text(25))", , 128)
                ' This form has no TaskName column, so its rows are found by domain and report
                ' name only.
                AObj_DB.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                AObj_DB.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AObj_DB.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , 128)
                ' Unlike its sibling folder tables in this branch, every text column here is
                ' Text(255) and none is memo.
                AObj_DB.execute("Create Table [tblFolders-Users-DACFolderPermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255),[Share Path] Text(255),[Full Path] Text(255))", , 128)
            ' Each vulnerability category gets a Folder table and a FolderSecurity table, and each
            ' security table has an [Object Type] column. tblIndirectInherited-FolderSecurity
            ' instead carries [Inherited From] and no membership columns.
            ' tblVulnerabilitiesFolderLevels holds the folder-depth choices.
            Case "Vulnerabilities"
                AObj_DB.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255),[IsEnumerateShare] text(6))", , 128)
                AObj_DB.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                ' A short tblFolderPermReportLevelOptions with [Show Exact Permissions] and no
                ' mail or validation columns.
                AObj_DB.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3), [Include Files] Text(3), [Include Member] Text(3), [Show Exact Permissions] Text(3),[CanHighlight] Text(15),[ErrorDetails] memo,[IncludeErrors] Text(15))", , 128)
                AObj_DB.execute("Create table [tblReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                AObj_DB.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                ' This tblStatus starts with TaskName, so status rows can be told apart by task.
                AObj_DB.execute("Create Table [tblStatus] ([TaskName] Text(255),Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , 128)
                AObj_DB.execute("Create Table [tblExplicit-Folder] ([Host Name] TEXT(255), [Share Name] TEXT(255), [Sub-Folders] TEXT (255), [Folder Path] Text (255), [Owner] Text (255))", 128)
                AObj_DB.execute("Create Table [tblExplicit-FolderSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255), [Access Type] Text(255), [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10))", , 128)
                AObj_DB.execute("Create Table [tblBrokenInheritance-Folder] ([Host Name] TEXT(255), [Share Name] TEXT(255), [Sub-Folders] TEXT (255), [Folder Path] Text (255), [Owner] Text (255))", 128)
                AObj_DB.execute("Create Table [tblBrokenInheritance-FolderSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255), [Access Type] Text(255), [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10))", , 128)
                AObj_DB.execute("Create Table [tblOrphaned-Folder] ([Host Name] TEXT(255), [Share Name] TEXT(255), [Sub-Folders] TEXT (255), [Folder Path] Text (255), [Owner] Text (255))", 128)
                AObj_DB.execute("Create Table [tblOrphaned-FolderSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255), [Access Type] Text(255), [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10))", , 128)
                AObj_DB.execute("Create Table [tblDisabledAccount-Folder] ([Host Name] TEXT(255), [Share Name] TEXT(255), [Sub-Folders] TEXT (255), [Folder Path] Text (255), [Owner] Text (255))", 128)
                AObj_DB.execute("Create Table [tblDisabledAccount-FolderSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255), [Access Type] Text(255), [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10))", , 128)
                AObj_DB.execute("Create Table [tblDestructiveAccess-Folder] ([Host Name] TEXT(255), [Share Name] TEXT(255), [Sub-Folders] TEXT (255), [Folder Path] Text (255), [Owner] Text (255))", 128)
                AObj_DB.execute("Create Table [tblDestructiveAccess-FolderSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255), [Access Type] Text(255), [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10))", , 128)
                AObj_DB.execute("Create Table [tblDenyAccess-Folder] ([Host Name] TEXT(255), [Share Name] TEXT(255), [Sub-Folders] TEXT(255),[Folder Path] Text(255), [Owner] Text(255))", 128)
                AObj_DB.execute("Create Table [tblDenyAccess-FolderSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255), [Access Type] Text(255), [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10))", , 128)
                ' The effective-permissions security table stores its result as [Effective
                ' Permissions] memo next to [Type (Inherited & Explicit)], instead of the
                ' [Security] and [Access Type] columns used by the other categories.
                AObj_DB.execute("Create Table [tblEffectivePermissions-Folder] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblEffectivePermissions-FolderSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User/Group Name] TEXT(255), [Account Type] Text(255), [Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo,[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10))", , 128)
                AObj_DB.execute("Create Table [tblIndirectInherited-Folder] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblIndirectInherited-FolderSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Inherited From] memo, [Account Type] Text(255), [Access Type] Text(255), [Object Type] Text(10))", , 128)
                AObj_DB.execute("Create Table [tblHiddenGroup-Folder] ([Host Name] TEXT(255), [Share Name] TEXT(255), [Sub-Folders] TEXT (255), [Folder Path] Text (255), [Owner] Text (255))", 128)
                AObj_DB.execute("Create Table [tblHiddenGroup-FolderSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] memo, [Inherited] Text(6), [Apply To] Text(255), [Access Type] Text(255), [Account Type] Text(255),[Members] memo,[Member Type] memo,[Sub-Group Members] memo,[Object Type] Text(10))", , 128)
                ' Level choices are YesNo flags with an Integer depth and a three-character
                ' [Suffix Value]. tblRevokeFolderLevels and tblReplaceLevels store the same kind
                ' of choice as Text(3) flags.
                AObj_DB.execute("Create Table [tblVulnerabilitiesFolderLevels] ([Task Name] Text(255), [Folder Path] Text(255), ReportID Text(50), [Include Upto] YesNo,[Include OnlyOn] YesNo,[Include After] YesNo,[Include LeafNodes] YesNo,[Sub-Folder Levels] Integer,[Suffix Value] Text(3))", , 128)


            ' Evaluation settings. [Domain Name] in tblEvalInfo is limited to 32 characters, while
            ' tblEvalComputerInfo allows 255.
            Case "EvalSettings"
                AObj_DB.execute("Create Table [tblEvalInfo] ([Domain Name] Text(32), [Domain DNS Name] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblEvalComputerInfo] ([Domain Name] Text(255), [Server Name] Text(255))", , 128)


            ' Archive database. tblPrimaryKeyList must be created before FillPrimaryKeyList runs
            ' at the end of this branch, or the fill would target a table that is not there.
            Case "Archive"
                AObj_DB.execute("Create table [tblPrimaryKeyList] ([Report Name] Text(255),[Report Category] Text(255),[Key1] Text(255),[Key2] Text(255),[Key3] Text(255),[Key4] Text(255),[Key5] Text(255),[Key6] Text(255),[Key7] Text(255),[Key8] Text(255),[Key9] Text(255),[Key10] Text(255))", , 128)
                AObj_DB.execute("Create table [tblArchiveList] ([ArchiveName] Text(255),[ReportName] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportCategory] Text(255),[ArchivedDate] Text(255),[ArchivedTime] Text(255))", , 128)
                ' This tblArchiveHistory spells [Archive Name] with a space and adds [Exported
                ' Date] and [Source Name], unlike the settings database's form.
                AObj_DB.execute("Create table [tblArchiveHistory] ([Archive Name] Text(255),[ServerReportName] Text(255),[ExportPath] Text(255),[ReportName] Text(255),[ReportCategory] Text(255),[Exported Date] text(255),[Source Name] text(255))", , 128)
                Call FillPrimaryKeyList(AObj_DB)


            ' Power Search database. Selection tables for ACE types, common, basic and advanced
            ' permissions, and audit types are keyed by TaskName. Results are stored in property
            ' and security table pairs for both the normal search and the audit search. tblError
            ' records an error number, item and message for each task.
            Case "Power Search"
                AObj_DB.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255),[IsEnumerateShare] text(6))", , 128)
                AObj_DB.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AObj_DB.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Files] Text(3),[Show Exact Permissions] Text(3), [Exact] Text(3), [Not Exact] Text(3), [CustomFields] memo)", , 128)
                ' Each account option is a three-character text flag.
                ' tblFolderPermReportLevelOptions above carries the matching [Exact] and [Not
                ' Exact] flags.
                AObj_DB.execute("Create Table [tblExactAccountsList]        ([TaskName] Text(255), ServerName TEXT(255), [All Account] Text(3), [Account Type] Text(3), [Select Account] Text(3), [User Account] Text(3), [Group Account] Text(3), [ExactAccount] TEXT(3), [NotExactAccount] TEXT(3), [ShowExactAccount] TEXT(3), ReportID Text(50))", , 128)
                AObj_DB.execute("Create table [tblReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                AObj_DB.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AObj_DB.execute("Create Table [tblStatus] ([TaskName] Text(255),Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , 128)
                AObj_DB.execute("Create Table [tblError]  ([TaskName] Text(255),Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , 128)
                AObj_DB.execute("Create Table [tblSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AObj_DB.execute("Create Table [tblSelectedCommonPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                AObj_DB.execute("Create Table [tblSelectedBasicPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                AObj_DB.execute("Create Table [tblSelectedAdvancedPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                AObj_DB.execute("Create Table [tblFolders-PowerSearch-Property] ([TaskName] text(255),[Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Path] Text(255), [Owner] Text(255), [Share Path] Text(255), [Full Path] memo)", , 128)
                AObj_DB.execute("Create Table [tblFolders-PowerSearch-Security]([TaskName] text(255),[Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Permissions] memo,[Extra Permissions] memo,[Special Permissions] memo,[Special Extra Permissions] memo, [Access Control Type] Text(25),[Inherited] Text(6),[SID] Text(255),[Object Type] Text(10), [FullFolderPath] memo)", , 128)
                AObj_DB.execute("Create Table [tblAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                ' Written Execute here and execute elsewhere. VB late binding looks up member
                ' names without regard to case, so both reach the same ADO method.
                AObj_DB.Execute("Create Table [tblSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[Inheritance Mode] Integer,[UserProfile] Text(255),[User] Text(5),[LocalGroup] Text(5),[GlobalGroup] Text(5),[ReportType] Text(10),[IsBasic] text(10))", , 128)
                AObj_DB.execute("Create Table [tblSelectedAuditTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AObj_DB.execute("Create Table [tblAuditSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                AObj_DB.execute("Create Table [tblFolders-AuditPowerSearch-Property] ([TaskName] text(255),[Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Path] Text(255), [Owner] Text(255), [Share Path] Text(255), [Full Path] memo)", , 128)
                AObj_DB.execute("Create Table [tblFolders-AuditPowerSearch-Security]([TaskName] text(255),[Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Permissions] memo,[Additional Permissions] memo, [Access Control Type] Text(25),[Inherited] Text(6),[SID] Text(255),[Object Type] Text(10), [FullFolderPath] memo)", , 128)

            ' Differs from "Power Search" in these ways: tblSharedFoldersList has no
            ' [IsEnumerateShare], the property table has no [Share Path], and there are no audit
            ' or exact-account tables. tblPowerSearchFolderSearchoption holds the start and end
            ' search strings.
            Case "Manager Power Search"
                AObj_DB.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AObj_DB.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AObj_DB.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Files] Text(3),[Show Exact Permissions] Text(3))", , 128)
                AObj_DB.execute("Create table [tblReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                AObj_DB.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AObj_DB.execute("Create Table [tblStatus] ([TaskName] Text(255),Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , 128)
                AObj_DB.execute("Create Table [tblError]  ([TaskName] Text(255),Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , 128)
                AObj_DB.execute("Create Table [tblSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AObj_DB.execute("Create Table [tblSelectedCommonPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                AObj_DB.execute("Create Table [tblSelectedBasicPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                AObj_DB.execute("Create Table [tblSelectedAdvancedPermissions]    ([TaskName] Text(255), [Name] Text(255),[Type] Text(5))", , 128)
                AObj_DB.Execute("Create Table [tblSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[Inheritance Mode] Integer,[UserProfile] Text(255),[User] Text(5),[LocalGroup] Text(5),[GlobalGroup] Text(5),[ReportType] Text(10),[IsBasic] text(10))", , 128)
                AObj_DB.execute("Create Table [tblFolders-PowerSearch-Property] ([TaskName] text(255),[Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Path] Text(255), [Owner] Text(255), [Full Path] memo)", , 128)
                AObj_DB.execute("Create Table [tblFolders-PowerSearch-Security]([TaskName] text(255),[Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Permissions] memo,[Extra Permissions] memo,[Special Permissions] memo,[Special Extra Permissions] memo, [Access Control Type] Text(25),[Inherited] Text(6),[SID] Text(255),[Object Type] Text(10), [FullFolderPath] memo)", , 128)
                AObj_DB.execute("Create Table [tblAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                AObj_DB.execute("Create Table [tblPowerSearchFolderSearchoption]([TaskName] text(255),[SearchStartString] TEXT(255), [SearchEndString] TEXT(255))", , 128)


            ' Permission Manager database; this name never keeps an existing file. Tables are
            ' grouped by operation prefix: Grant, Revoke, Copy, Replace, ApplyCAP and RevokeCAP.
            ' Each operation has its own folder list, account list, host input and enumeration
            ' tables, so one operation's saved settings live apart from another's.
            Case "Permission Manager"

                AObj_DB.execute("Create Table [tblGrantSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AObj_DB.execute("Create Table [tblGrantAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AObj_DB.execute("Create table [tblGrantReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                AObj_DB.execute("Create Table [tblGrantHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AObj_DB.execute("Create Table [tblGrantSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                ' [Mode] holds at most three characters per selected apply-onto option.
                AObj_DB.execute("Create Table [tblGrantSelectedApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                ' Each apply rule is a three-character text flag in one row per task.
                AObj_DB.execute("Create Table [tblGrantSelectedApplyRules]    ([TaskName] Text(255), [ResetAllAccountMode] Text(3), [ResetExistAccountMode] Text(3), [ModifyExistAccountMode] Text(3), [RemoveExplicitAccount] Text(3), [IncludeDescendants] Text(3), [AllowInheritance] Text(3), [CopyInheritance] Text(3), [RemoveInheritance] Text(3))", , 128)
                AObj_DB.execute("Create Table [tblGrantSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , 128)
                AObj_DB.Execute("Create Table [tblGrantSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
                AObj_DB.execute("Create Table [tblGrantAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                AObj_DB.execute("Create Table [tblManagerReports] ([Folder/File Path] TEXT(255),[User/Group Name] TEXT(255), [Permissions] Memo, [Inherited] Text(255), [ApplyTo] Text(255),[Access control Type] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblManagerError]  ([TaskName] Text(255),Src Text(255), ReportName Text(255), ErrorNumber Long, ErrorItemName Text(255), ErrorMessage Memo)", , 128)

                ' Revoke choices are three-character text flags in one row per task.
                AObj_DB.execute("Create Table [tblRevokeoptions] ([TaskName] Text(255),[RevokeAllAccount] Text(3),[RevokeSelectedAccount] Text(3),[RevokeAllAccountsoption] Text(3),[RevokeSelectedAccountsoption] Text(3),[RevokeAllpermissions] Text(3),[RevokeSelectedpermissions] Text(3),[ExactPermissionMode] Text(3))", , 128)
                ' The Revoke and Replace folder lists add an [Include Files] YesNo column that the
                ' Grant and Copy lists do not have.
                AObj_DB.execute("Create Table [tblRevokeSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AObj_DB.execute("Create Table [tblRevokeAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AObj_DB.execute("Create table [tblRevokeReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                AObj_DB.execute("Create Table [tblRevokeHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AObj_DB.execute("Create Table [tblRevokeSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AObj_DB.execute("Create Table [tblRevokeFolderSearch]   ([TaskName] Text(255), [SearchStartString] Text(255), [SearchEndString] Text(255))", , 128)
                ' Level choices as Text(3) flags with an Integer depth and a three-character
                ' suffix, the Revoke counterpart of tblReplaceLevels.
                AObj_DB.execute("Create Table [tblRevokeFolderLevels] ([TaskName] Text(255),[ApplyUptoNlevel] Text(3),[ApplyonNlevel] Text(3),[ApplyafterNlevel] Text(3),[ApplyLeafNodes] Text(3),[Subfolderlevel] Integer,[RevokeSuffix] Text(3))", , 128)
                AObj_DB.execute("Create Table [tblRevokeSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , 128)
                AObj_DB.Execute("Create Table [tblRevokeSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
                AObj_DB.execute("Create Table [tblRevokeAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)

                ' Copy has one host list and one host input table but separate source and target
                ' folder lists, and tblCopySearchReports stores a share profile for each side.
                AObj_DB.execute("Create Table [tblCopyHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AObj_DB.execute("Create table [tblCopyReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                AObj_DB.execute("Create Table [tblCopySourceFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AObj_DB.execute("Create Table [tblCopyTargetFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AObj_DB.Execute("Create Table [tblCopySearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[SourceShareProfile] Text(255),[TargetShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
                ' Uses nvarchar instead of Text, and adds selection flags for explicit-only and
                ' inherit-only entries to the rule set that Grant uses.
                AObj_DB.execute("Create Table [tblCopySelectedApplyRules]    ([TaskName] nvarchar(255), [ResetAllAccountMode] nvarchar(3), [ResetExistAccountMode] nvarchar(3), [ModifyExistAccountMode] nvarchar(3), [RemoveExplicitAccount] nvarchar(3), [IncludeDescendants] nvarchar(3), [AllowInheritance] nvarchar(3), [CopyInheritance] nvarchar(3), [RemoveInheritance] nvarchar(3),[SelectAll] nvarchar(3),[SelectExplicitOnly] nvarchar(3),[ExcludeExplicitOnly] nvarchar(3),[SelectInheritOnly] nvarchar(3),[ExcludeInheritOnly] nvarchar(3))", , 128)
                ' tblCopyAccountIndex has the same columns as tblCopyShareIndex, including the
                ' column named ShareIndex.
                AObj_DB.execute("Create Table [tblCopyShareIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , 128)
                AObj_DB.execute("Create Table [tblCopyAccountIndex] ([TaskName] Text(255), [ReportID] Text(255), ServerName TEXT(255), [ShareIndex] Integer, [DomainName] TEXT(255))", , 128)
                ' tblCopyCheckedAccounts repeats these columns, limits [Access Type] to 20
                ' characters instead of 50, and adds [Index] and [ReportID].
                AObj_DB.execute("Create Table [tblCopySelectedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(50), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50),[AccountSID] Text(255),[IFlg] Text(50),[PFlg] Text(50))", , 128)
                AObj_DB.execute("Create Table [tblCopyCheckedAccounts] ([TaskName] Text(255), [Account Name] Text(255), [Access Type] Text(20), [Rights] Text(255), [IsInherited] Text(50), [ApplyTo] Text(50),[AccountSID] Text(255),[IFlg] Text(50),[PFlg] Text(50), [Index] Integer, [ReportID] Text(50))", , 128)
                AObj_DB.execute("Create Table [tblReplaceoptions] ([TaskName] Text(255),[ReplaceExistAccount] Text(3), [ReplaceNewAccount] Text(3))", , 128)
                AObj_DB.execute("Create Table [tblReplaceSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, [Include Files] YesNo, ReportID Text(50),[DomainName] text(255))", , 128)
                AObj_DB.execute("Create Table [tblReplaceAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AObj_DB.execute("Create Table [tblReplaceUserAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , 128)
                AObj_DB.execute("Create table [tblReplaceReportHostInputSettings] ([TaskName] Text(255),[Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , 128)
                AObj_DB.execute("Create Table [tblReplaceHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , 128)
                AObj_DB.execute("Create Table [tblReplaceSelectedAceTypes]    ([TaskName] Text(255), [Name] Text(25))", , 128)
                AObj_DB.execute("Create Table [tblReplaceSelectedApplyontoOption]    ([TaskName] Text(255), [Name] Text(255), [Mode] Text(3))", , 128)
                AObj_DB.execute("Create Table [tblReplaceSelectedPermissions]    ([TaskName] Text(255), [Name] Text(255))", , 128)
                AObj_DB.Execute("Create Table [tblReplaceSearchReports]    ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[UserProfile] Text(255),[User] Text(5),[ShareProfile] Text(255),[LocalGroup] Text(5),[GlobalGroup] Text(5))", , 128)
                AObj_DB.execute("Create Table [tblReplaceAccountEnumerationInfo]([TaskName] text(255),[DCDomainName] TEXT(255), [DCServerName] Text(255),[DCOption] Number,[WkDomainName] TEXT(255), [WkServerName] Text(255),[WkOption] Number)", , 128)
                AObj_DB.execute("Create Table [tblReplaceLevels] ([TaskName] Text(255),[ReplaceUpto] Text(3),[ReplaceOnlyon] Text(3),[ReplaceAfter] Text(3),[ReplaceLeafnodes] Text(3),[SubFolderLevel] Integer,[ReplaceSuffix] Text(3))", , 128)
                ' Start and end strings for Replace folder searches, one row per pair under a
                ' task.
                AObj_DB.execute("Create Table [tblReplaceSearchStringlist]   ([TaskName] Text(255), [StartStrings] Text(255), [EndStrings] Text(255))", , 128)

                ' ApplyCAP and RevokeCAP each get a search report table, a policy details table
                ' and a folder list with the same layouts. Their include flags are nvarchar(3)
                ' rather than YesNo.
                AObj_DB.Execute("Create Table [tblApplyCAPSearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[ShareProfile] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblCentralPolicyDetails] ([TaskName] text(255), [Policy Name] Text(255), [Selected Policy] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblApplyCAPSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID Text(50),[DomainName] text(255))", , 128)

                AObj_DB.Execute("Create Table [tblRevokeCAPSearchReports] ([TaskName] Text(255), [Description] Text(255),[Type] Text(5),[ShareProfile] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblRevokeCentralPolicyDetails] ([TaskName] text(255), [Policy Name] Text(255), [Selected Policy] Text(255))", , 128)
                AObj_DB.execute("Create Table [tblRevokeCAPSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Include subFolders] nvarchar(3), [Include Files] nvarchar(3), ReportID Text(50),[DomainName] text(255))", , 128)

                AObj_DB.execute("Create Table [tblRevokeCAPOptions]    ([TaskName] nvarchar(255), [RevokeCAP] nvarchar(3), [RevokeSpecifiedCAP] nvarchar(3))", , 128)
                ' [CAP Name] is memo, so one row per path can hold a long policy name.
                AObj_DB.execute("Create Table [tblManagerCAPReports] ([Folder/File Path] TEXT(255), [CAP Name] Memo)", , 128)

            ' History database. [Date] columns use the Date type, while almost every other column
            ' is memo, so names and paths are not cut at 255 characters.
            Case "ViewReport"
                AObj_DB.execute("Create Table [tblViewReport] ([TaskName] Memo, [Account Name] Memo, [Date] Date, [Share Path] Memo,[Permissions] Memo,[AccessType] Memo,[ApplyOnTo] Memo, [Action Performed] Memo, [Task Status] Memo)", , 128)
                AObj_DB.execute("Create Table [tblCAPHistory] ([TaskName] Memo, [Date] Date, [Share Path] Memo,[Policy Name] TEXT(255), [Action Performed] Memo, [Task Status] Memo)", , 128)
        End Select

        ' A single close covers every branch, including names with no branch. If an earlier
        ' statement failed, the handler has already moved past it, so this close still runs.
        AObj_DB.Close()
        ' True is returned whenever control reaches this line, whether or not each CREATE TABLE
        ' succeeded, because the handler swallowed their errors.
        CheckDbWithCount = True

        ' Stops normal flow before the handler label, so the Resume Next below runs only after an
        ' error.
        Exit Function

PROC_ERR:
        ' Resume Next continues at the statement after the one that failed. An error in one CREATE
        ' TABLE therefore leaves the rest of the branch to run, and errors raised here or in the
        ' helpers called above never reach the caller.
        Resume Next
    End Function
End Class
