' Makes sure the SQL Server database for a resource kind exists and holds that kind's tables,
' creating the database and any absent table and widening some path columns to nvarchar(max). The
' database name is resolved and checked first, and a few kinds with an existing database only get
' CheckSQLTable_Exist and return. Otherwise an absent database is created, a second connection is
' opened, and each table that IsTableExist reports absent is created. Table names join the
' GetSQLTablesName prefix, an optional task name, the timestamp and a suffix, so callers must
' repeat those strings to reach the same tables. Option Strict Off lets the Object-typed
' connections be late-bound.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.IO.Path
Imports Microsoft.VisualBasic.FileIO
Imports NTFSSecurityManagementSuiteCommon
Imports System.Data.OleDb
Imports Microsoft.Win32

Partial Public Class DataHandler
#Region "CHECK SQL DATABASE AND TABLES IN IT  AND IF TABLES DONT EXIST CREATE IT"

    ''' <summary>
    ''' Gets its result in stages. It starts at the default False, then takes the existence result
    ''' from CheckSQLdbExistence, then is set to a fixed False once the creation stage starts. True
    ''' comes back when the database existed and either the first connection failed to open or the
    ''' kind is Filter, CustomView, CustomReport, Favorites or Schedule. It also comes back when an
    ''' exception is raised before that reset. strTimeStampedName goes into every table name.
    ''' strTaskName is used only by Reports and Vulnerabilities, which also copy it into the shared
    ''' Gstr_TableTaskName.
    ''' </summary>
    Public Function CheckScheduleSQLDB(ByVal AStr_Resource As String, ByVal strTimeStampedName As String, Optional ByVal strTaskName As String = "") As Boolean

        ' Gate for the table-creation block. It is set to False just before that block whatever
        ' happened earlier, so the block runs on every call that gets that far. Whether the
        ' database existed beforehand does not decide whether tables are checked.
        Dim bDBExists As Boolean
        ' First connection. It is opened only for the table-check kinds whose database already
        ' exists. The five early-return kinds release it before leaving. DomainList, ServerList,
        ' Reports and Vulnerabilities keep it open into the creation block, where the
        ' Vulnerabilities column alterations run on it, and the closing code frees it at the end.
        Dim res As Object
        ' Second connection, opened for table creation. It starts unassigned, and the code relies
        ' on OpenDBConnectionEx to assign it through its first argument, as it does for res,
        ' before the late-bound Execute calls use it.
        Dim ConSchd As Object
        ' Database name for the resource kind. The existence check, both connection opens,
        ' CreateSQLDatabase, IsColumnAlterRequired and IsTableExistInDB all take this name, so
        ' every step works on the same database.
        Dim cStrSingleSQL_DBName As String

        bDBExists = True

        ' Cleared up front so the closing code, which tests res for Nothing, skips it when the
        ' first connection was never opened.
        res = Nothing

        ' Any exception from a helper or from a failing Execute ends the whole method. The Catch
        ' logs it and closes both connections, and no further tables are attempted. The return
        ' value is whatever was last assigned, which is False once the creation stage has begun.
        Try
            ' A resource of "." is replaced by the value held in GStr_Resource. The replacement
            ' happens before the name lookup and before both Select statements, so the database
            ' name and the table set both follow that value.
            If AStr_Resource = "." Then
                AStr_Resource = GStr_Resource
            End If
            cStrSingleSQL_DBName = SingleSQLDbName(AStr_Resource)
            ' Without a database name nothing can be checked or opened. Exit Function returns the
            ' default False, and since no connection exists yet, the closing code is not needed.
            If String.IsNullOrEmpty(cStrSingleSQL_DBName) = True Then
                Exit Function
            End If

            ' The existence result is stored straight into the return value, and the Select below
            ' reads it through the function name, so this must run before that test. When the
            ' database is absent, later code creates it.
            CheckScheduleSQLDB = mGlob.CheckSQLdbExistence(cStrSingleSQL_DBName)

            ' Only these kinds get CheckSQLTable_Exist on an existing database. Filter,
            ' CustomView, CustomReport, Favorites and Schedule return from inside this branch.
            ' DomainList, ServerList, Reports and Vulnerabilities fall through with res still open
            ' and go on to the creation stage, as do all kinds not listed.
            Select Case AStr_Resource
                Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule", "DomainList", "ServerList", "Reports", "Vulnerabilities"

                    If CheckScheduleSQLDB = True Then
                        ' If the connection cannot be opened, Exit Function returns the value
                        ' still held, True from the existence check. It leaves without passing the
                        ' closing code at the end.
                        If NTFSSecurityManagementSuiteCommon.mGlob.OpenDBConnectionEx(res, cStrSingleSQL_DBName) = False Then
                            Exit Function
                        End If

                        ' Checks tables for this kind, passing the database name, the resource
                        ' kind and the timestamp string. Its result is not read, so the return
                        ' value still reflects only whether the database exists.
                        CheckSQLTable_Exist(cStrSingleSQL_DBName, AStr_Resource, strTimeStampedName)

                        Select Case AStr_Resource
                            ' These five kinds stop here when the database existed: the table
                            ' check above is all they get, and the function returns True. The
                            ' inner test repeats the outer one, so for them it holds at this
                            ' point.
                            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                                If CheckScheduleSQLDB = True Then
                                    mGlob.CloseDBConnectionEx(res)
                                    res.Close()
                                    ' Cleared before the early exit. This path returns without
                                    ' reaching the closing code at the end, so res is released
                                    ' here.
                                    res = Nothing
                                    Exit Function
                                End If
                        End Select
                    End If
                ' Every other kind, such as Domains, Resources, Shares and Resources,
                ' TempScheduleInfo, EvalSettings and Power Search, opens nothing at this stage and
                ' goes on to database creation.
                Case Else
            End Select

            ' The database is created only when the existence check found none. Whether or not
            ' CreateSQLDatabase succeeds, the connection attempt below decides whether any tables
            ' get made.
            If (CheckScheduleSQLDB = False) Then
                If CreateSQLDatabase(cStrSingleSQL_DBName) = True Then
                    bDBExists = False
                End If
            End If

            ' From here every path returns False: after tables are created, when they all already
            ' exist, when the kind has no table set, and when the second connection fails to open.
            CheckScheduleSQLDB = False
            ' Forcing the gate open makes the table checks below run on each call. A table absent
            ' from an existing database is therefore recreated, and older path columns can be
            ' widened.
            bDBExists = False


            'IF  DATABASE AND TABLE WASN'T PRESENT . CREATE THE DATABASE AND TABLES
            If bDBExists = False Then
                ' Opens a separate connection even when res is still open, so the Reports,
                ' Vulnerabilities, DomainList and ServerList paths can hold two connections to the
                ' same database at once. If the open fails, no tables are made and execution goes
                ' on to the closing code.
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenDBConnectionEx(ConSchd, cStrSingleSQL_DBName) = True Then
                    ' Picks the table set for the resource kind. Each table follows one pattern:
                    ' ask IsTableExist whether the unbracketed name exists and, if not, run CREATE
                    ' TABLE with the name in square brackets, which lets names hold hyphens,
                    ' slashes or spaces. Existing tables are left as they are, so a changed column
                    ' list here does not reach them.
                    Select Case AStr_Resource
                        ' DomainList and ServerList build no tables here. When their database
                        ' existed, their check already ran through CheckSQLTable_Exist.
                        Case "DomainList", "ServerList"
                        ' The five early-return kinds arrive here only when their database did not
                        ' exist before this call. It has just been created; this function adds no
                        ' tables to it and skips CheckSQLTable_Exist for them.
                        Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"
                        ' TempScheduleInfo gets no tables from this function.
                        Case "TempScheduleInfo"

                        ' Domains tables carry no task name: each name is prefix, then timestamp,
                        ' then suffix. With a prefix P and a timestamp 20, the first table is
                        ' [P20tblDomainSummary]. Suffixes such as tblDisk and tblOther are also
                        ' used by the Resources case with different columns. Since only the name
                        ' is checked, whichever kind creates such a table first under a given
                        ' prefix and timestamp fixes its shape.
                        Case "Domains"
                            ' Runs before the Domains-specific tables, on the same connection and
                            ' with the same database name and timestamp.
                            MakeDefaultScheduleSQLTables(ConSchd, cStrSingleSQL_DBName, strTimeStampedName)
                            ' Summary table with domain, host and a free Attribute column, each up
                            ' to 255 characters.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblDomainSummary") = False Then
                                ConSchd.Execute("Create Table   [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblDomainSummary] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255), [Attribute] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            ' Holds only the domain and host pairs, the same two columns as the
                            ' summary table without the attribute.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblDomainSummaryHostsList") = False Then
                                ConSchd.Execute("Create Table   [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblDomainSummaryHostsList] ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            ' Unlike the other Domains tables, tblServers uses narrow columns: 25
                            ' characters for the domain name, 65 for the host name and 15 for the
                            ' server type. The Reports case builds tblServers1 with the same
                            ' narrow layout, while its own tblServers has two 255-character
                            ' columns.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblServers") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblServers]([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , adExecuteNoRecords)
                            End If
                            ' This tblDisk starts with a [Domain Name] column, which the Resources
                            ' version lacks. Comment and Path are nvarchar(max), while the use
                            ' counts are kept as 15-character text, not numbers.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblDisk") = False Then
                                ConSchd.Execute("Create Table   [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblDisk]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [maximum uses] nvarchar(15))", , adExecuteNoRecords)
                            End If

                            ' This security table names the machine column [Server Name], where
                            ' the Resources version uses [Host Name] and has no domain column.
                            ' Code reading it must match the layout the table was created with.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblDiskSecurity") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblDiskSecurity]([Domain Name] nvarchar(255),[Server Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            ' Other resources per host. Here [maximum uses] is 100-character text,
                            ' unlike the 15 characters used in tblDisk.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblOther") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblOther]([Domain Name] nvarchar(255),[Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [maximum uses] nvarchar(100), Path nvarchar(max))", , adExecuteNoRecords)
                            End If
                            ' Profile rows with [Profile Type] as an integer. The Resources and
                            ' Reports cases create the same four columns under their own names.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblProfileComputerList") = False Then
                                ConSchd.Execute("Create Table   [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            End If

                        ' Resources and Shares and Resources share one table set. Like Domains,
                        ' this case calls MakeDefaultScheduleSQLTables first. It then adds
                        ' host-level tables with no domain column, and for tblFiles and
                        ' tblFileSecurity it widens the path column of an already existing table.
                        Case "Resources", "Shares and Resources"
                            MakeDefaultScheduleSQLTables(ConSchd, cStrSingleSQL_DBName, strTimeStampedName)
                            ' Resources layout of tblDisk, with [Host Name] as the first column
                            ' and no domain column.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblDisk") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblDisk]     ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Share Type] nvarchar(30), Comment nvarchar(max), Provider nvarchar(255), Path nvarchar(max), [Current Uses] nvarchar(15), [maximum uses] nvarchar(15))", , adExecuteNoRecords)
                            End If

                            ' Share security without a domain column, keyed by host and share
                            ' name.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblDiskSecurity") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblDiskSecurity]       ([Host Name] nvarchar(255), [SecShareName] nvarchar(255), [User Name] nvarchar(255), [Security] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            ' Other resources per host, without the domain column of the Domains
                            ' version.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblOther") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblOther]              ([Host Name] nvarchar(255), [Resource Name] nvarchar(255), [Source Type] nvarchar(100), [maximum uses] nvarchar(100), Path nvarchar(max))", , adExecuteNoRecords)
                            End If

                            ' Printers per host. Location is nvarchar(max) and the other text
                            ' columns are 255 characters.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblPrinter") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblPrinter]            ([Host Name] nvarchar(255), [Printer Name] nvarchar(255), [Port Name] nvarchar(255), [Driver Name] nvarchar(255), Comment nvarchar(255), [Share Name] nvarchar(255), Location nvarchar(max))", , adExecuteNoRecords)
                            End If

                            ' Sessions per host. [Opens], [Time] and [Idle Time] are bigint, so
                            ' callers store them as numbers, while [Client] is limited to 25
                            ' characters.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblCurrent") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblCurrent]            ([Host Name] nvarchar(255), [Client] nvarchar(25), [User] nvarchar(255), [Opens] bigint, [Time] bigint, [Idle Time] bigint)", , adExecuteNoRecords)
                            End If
                            ' Open files per host. [Locks] is bigint, and Read, Write and Create
                            ' are each three-character text columns.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblOpenFiles") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblOpenFiles]          ([Host Name] nvarchar(255), [Open File] nvarchar(255), [Accessed By] nvarchar(255), [Locks] bigint, [Read] nvarchar(3), [Write] nvarchar(3), [Create] nvarchar(3))", , adExecuteNoRecords)
                            End If

                            ' Shares per host with name and path, both limited to 255 characters.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblShares") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblShares]             ([Host Name] nvarchar(255), [Shares Name] nvarchar(255), [Shares Path] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            ' Folder rows per host and share. [Folder Path] is nvarchar(max) and
                            ' the other text columns are 255 characters.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblFolders") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblFolders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255))", , adExecuteNoRecords)
                            End If


                            ' Folder security rows. [Inherited] holds at most 6 characters and
                            ' [SecFolderPath] is nvarchar(max).
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblFolderSecurity") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblFolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            ' When tblFiles is absent it is created with [Folder/File Path] as
                            ' nvarchar(max) and [SNo] as 10-character text. When it exists,
                            ' IsColumnAlterRequired is asked whether that path column needs
                            ' changing.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblFiles") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblFiles]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255), [SNo] nvarchar(10) )", , adExecuteNoRecords)
                            Else
                                ' IsColumnAlterRequired takes the database name and bracketed
                                ' table and column names, unlike IsTableExist, which takes the
                                ' connection and an unbracketed name. When it returns True, the
                                ' column is altered in place to nvarchar(max), which keeps the
                                ' existing rows.
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblFiles]", "[Folder/File Path]") = True Then
                                    ConSchd.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblFiles] alter column [Folder/File Path] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If


                            ' Same create-or-widen pattern as tblFiles, here applied to
                            ' [SecFolder/FilePath].
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblFileSecurity") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblFileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max), [User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255))", , adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblFileSecurity]", "[SecFolder/FilePath]") = True Then
                                    ConSchd.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblFileSecurity] alter column [SecFolder/FilePath] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If

                            ' Same profile table as the Domains case. A database used by both
                            ' kinds with one timestamp gets it from whichever kind runs first.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTimeStampedName & "tblProfileComputerList") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTimeStampedName & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Integer, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            End If

                        ' EvalSettings gets no tables from this function.
                        Case "EvalSettings"

                        ' Reports writes the task name into the shared Gstr_TableTaskName, then
                        ' puts it between prefix and timestamp in every table name. With prefix P,
                        ' task Job and timestamp 20, the first table is [PJob20tblDomainMaster],
                        ' so each task and timestamp pair gets its own set. This case only creates
                        ' absent tables, never widens columns, and does not call
                        ' MakeDefaultScheduleSQLTables.
                        Case "Reports"
                            Gstr_TableTaskName = strTaskName
                            ' Domain and server master rows with OS type and a bigint
                            ' [ErrorNumber].
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblDomainMaster") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDomainMaster] (DomainName nvarchar(255),ServerName   nvarchar(255),ServerType nvarchar(255),OSType nvarchar(255), [ErrorNumber] bigint)", , adExecuteNoRecords)
                            End If
                            ' Service pack and build number per server, both stored as text.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblOSDetails") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblOSDetails] ( DomainName nvarchar(255),ServerName nvarchar(255), SPack nvarchar(255),BNumber nvarchar(255) )", , adExecuteNoRecords)
                            End If

                            ' Report configuration rows keyed by TaskName and a ReportID of up to
                            ' 50 characters.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblReportConfig") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblReportConfig] (TaskName nvarchar(255), ReportID nvarchar(50), Name nvarchar(255), Detail nvarchar(255), Detail1 nvarchar(255), [AccountName] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            ' Report status rows. ReportStatus holds at most 2 characters, and
                            ' ReportDate is kept as text, so sorting on it compares strings, not
                            ' dates. The Vulnerabilities version adds a leading TaskName column.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblStatus") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblStatus] (Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            End If


                            ' One column of domain names up to 255 characters. tblDomains1 below
                            ' uses the same column at 25 characters.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblDomains") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDomains]       ([Domain Name] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            ' Domain and host pairs at 255 characters each, without the server
                            ' type kept in tblServers1.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblServers") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblServers]       ([Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            ' Share rows whose column names are written without spaces, such as
                            ' [DomainName] and [ShareName], unlike the Domains and Resources
                            ' tables.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblShare") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblShare]([DomainName] nvarchar(255),[ServerName] nvarchar(255), [ShareName] nvarchar(255), [ShareType] nvarchar(30), Comment nvarchar(max), Path nvarchar(max), [MaximumUses] nvarchar(15))", , adExecuteNoRecords)
                            End If
                            ' Share permissions per account, with an [Access Type] column next to
                            ' [Security].
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblShareSecurity") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblShareSecurity]       (DomainName nvarchar(255),ServerName nvarchar(255), [SecShareName] nvarchar(255), [UserName] nvarchar(255), [Access Type] nvarchar(255) , [Security] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            ' Printers per domain and server, without the Location column of the
                            ' Resources version.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblPrinter") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblPrinter]          (DomainName nvarchar(255),  ServerName nvarchar(255),  PrinterName nvarchar(255), ShareName nvarchar(255), PortName nvarchar(255),  DriverName nvarchar(255), Comment nvarchar(255))", , adExecuteNoRecords)
                            End If

                            ' Folder rows for the user and group report. The same seven columns,
                            ' ending in [Share Path] and [Full Path], recur in every Folders table
                            ' in this case and in the Vulnerabilities Folder tables.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblUserGroups-Folders") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblUserGroups-Folders]            ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            ' Folder security for the user and group report. Unlike the Resources
                            ' tblFolderSecurity, [Security] is nvarchar(max), and SID, account
                            ' type and membership columns are added. The File, SOX and
                            ' Vulnerabilities security tables reuse most of this layout.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblUserGroups-FolderSecurity") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblUserGroups-FolderSecurity]     ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            End If
                            ' Folder rows for the folder-to-user-group report, with the same
                            ' layout as tblUserGroups-Folders.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFolders-UserGroups") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFolders-UserGroups]([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            ' Security rows paired with tblFolders-UserGroups, with the same
                            ' layout as tblUserGroups-FolderSecurity.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFolders-UserGroups-FolderSecurity") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFolders-UserGroups-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            ' Folder rows for the SOX user group report, in the same seven-column
                            ' folder layout.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFolders-SOXUserGroups") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFolders-SOXUserGroups]([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            ' Security rows paired with tblFolders-SOXUserGroups, in the same
                            ' membership layout.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFolders-SOXUserGroups-FolderSecurity") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFolders-SOXUserGroups-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            ' Per-folder group rows. Here [Folder Path] is limited to 255
                            ' characters, unlike the nvarchar(max) paths in the other folder
                            ' tables, and [ManagedBy(Dn)] is nvarchar(max).
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFolders-SOXPermissions") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFolders-SOXPermissions]([Folder Path] nvarchar(255), [Folder Name] nvarchar(255), [Group Name] nvarchar(255), [ManagedBy(Dn)] nvarchar(max), [E-mail] nvarchar(255), [FolderManager] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            ' Folder inputs per task. [Folder Level] is an int, and [Include
                            ' subFolders] and [IsEnumerateShare] are bit flags. The
                            ' Vulnerabilities case creates the same table and can widen its
                            ' [Folder Path] column.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblSharedFoldersList") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(max), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255),[IsEnumerateShare] bit)", , adExecuteNoRecords)
                            End If
                            ' Account inputs per task, server and ReportID.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblAccountsList") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            End If

                            ' Folder rows for the folder permissions report, in the same
                            ' seven-column folder layout.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFolders-Users-FolderPermissions") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFolders-Users-FolderPermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            ' Security rows for the folder permissions report. [Security] stays at
                            ' 255 characters, and [Type(Inherited & Explicit)] is added, written
                            ' without the space used in the effective-permissions tables. There
                            ' are no membership columns.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFolders-User-FolderPermissionsSecurity") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFolders-User-FolderPermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type(Inherited & Explicit)] nvarchar(max), [Account Type] nvarchar(255), [Access Type] nvarchar(255),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            End If


                            ' Folder rows for the specific effective permissions report.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFolders-Specific-EffectivePermissions") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFolders-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            End If


                            ' Effective permissions for specific folders. The account column is
                            ' [User/Group Name], and the rights go in [Effective Permissions] as
                            ' nvarchar(max).
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFolders-Specific-EffectivePermissionsSecurity") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max), [Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            End If


                            ' File rows for the specific effective permissions report, with
                            ' [Folder/File Type] at 35 characters.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFiles-Specific-EffectivePermissions") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFiles-Specific-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            End If


                            ' File counterpart of the specific effective permissions security
                            ' table, keyed by [SecFolder/FilePath].
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFiles-Specific-EffectivePermissionsSecurity") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max), [Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            End If


                            ' Folder rows for the per-user effective permissions report.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFolders-Users-EffectivePermissions") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFolders-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            ' Per-user effective permissions on folders, with the same columns as
                            ' the specific-folder version.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFolders-User-EffectivePermissionsSecurity") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFolders-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max),[Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            End If


                            ' File rows for the per-user effective permissions report.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFiles-Users-EffectivePermissions") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFiles-Users-EffectivePermissions] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            ' Per-user effective permissions on files, with the same columns as
                            ' the specific-file version.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFiles-User-EffectivePermissionsSecurity") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFiles-User-EffectivePermissionsSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max),[User/Group Name] nvarchar(255), [Effective Permissions] nvarchar(max),[Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max), [Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            End If

                            ' Same narrow layout as the Domains tblServers: 25, 65 and 15
                            ' characters.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblServers1") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblServers1]       ([Domain Name] nvarchar(25), [Host Name] nvarchar(65), [Server Type] nvarchar(15))", , adExecuteNoRecords)
                            End If


                            ' Per-report options keyed by TaskName and ReportID. Most option
                            ' columns are short text of 3, 6 or 15 characters, and the mail and
                            ' detail columns are max-length. ErrorDetails, PermissionDetails and
                            ' AccountDetails are varchar, not nvarchar, so the characters they can
                            ' hold depend on the database collation.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFolderPermReportLevelOptions") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Membership] nvarchar(3),[Include SID] nvarchar(3),[Canvalidate] nvarchar(6),[SkipCollection] nvarchar(6),[ValdSMTPServer] nvarchar(50),[ValdMailBody]nvarchar(max),[ValdMailSubject]nvarchar(255),[ValdFromAddress] nvarchar(max),[ValdToAddress] nvarchar(max),[IncludeErrors] varchar(15),[CanHighlight] varchar(15),[ErrorDetails] varchar(max),[PermissionDetails] varchar(max),[AccountDetails] varchar(max),[ExcludeInheritance] nvarchar(6),[FilterConditions] nvarchar(max),[CustomFields] nvarchar(max),[Include Member] nvarchar(3), [Unknown] nvarchar(15), [Disabled] nvarchar(15), [Expired] nvarchar(15),[Include Files] nvarchar(3), [IsGridGrouping] nvarchar(3))", , adExecuteNoRecords)
                            End If
                            ' File rows for the user and group report. Here [SNo] is an Int, where
                            ' the Resources tblFiles keeps it as 10-character text.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblUserGroups-Files") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblUserGroups-Files]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255), [SNo] Int, [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            End If
                            ' File security rows for the user and group report, in the same
                            ' membership layout as the folder version but keyed by
                            ' [SecFolder/FilePath].
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblUserGroups-FileSecurity") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblUserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max), [User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            End If
                            ' File rows for the file-to-user-group report, with the same layout as
                            ' tblUserGroups-Files.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFiles-UserGroups") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFiles-UserGroups]        ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Folder/File Name] nvarchar(255), [Folder/File Type] nvarchar(35), [Folder/File Path] nvarchar(max), [Owner] nvarchar(255), [SNo] Int, [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            End If
                            ' Security rows paired with tblFiles-UserGroups.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFiles-UserGroups-FileSecurity") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFiles-UserGroups-FileSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolder/FileName] nvarchar(255), [SecFolder/FilePath] nvarchar(max), [User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Access Type] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            End If
                            ' Domain names limited to 25 characters, unlike the 255 characters of
                            ' tblDomains.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblDomains1") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDomains1]       ([Domain Name] nvarchar(25))", , adExecuteNoRecords)
                            End If
                            ' Host input settings per domain and report, with [Host Input Option]
                            ' and [Profile Type] as ints. The Vulnerabilities version adds a
                            ' leading TaskName column.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblReportHostInputSettings") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblReportHostInputSettings] ([Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] int, [Profile Name] nvarchar(150), [Profile Type] Int)", , adExecuteNoRecords)
                            End If
                            ' Hosts to enumerate per task and report, with [Enum Object Type] up
                            ' to 40 characters and an int [HostOption].
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblHostsListForObjectEnum") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Int,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            ' Same four-column profile table as in the Domains and Resources
                            ' cases, here under the task-specific name.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblProfileComputerList") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblProfileComputerList] ([Profile Name] nvarchar(150), [Profile Type] Int, [Domain Name] nvarchar(255), [Host Name] nvarchar(255))", , adExecuteNoRecords)
                            End If

                            ' Folder level rules per task and ReportID: four bit flags, an int
                            ' level count and a six-character suffix. [Folder Path] here is 255
                            ' characters, while tblVulnerabilitiesFolderLevels uses nvarchar(max).
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblFolderLevelsBR") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblFolderLevelsBR] ([TaskName] nvarchar(255),[Folder Path] nvarchar(255), ReportID nvarchar(50), [Include Upto] bit, [Include OnlyOn] bit, [Include After] bit, [Include LeafNodes] bit, [Sub-Folder Levels] Int, [Suffix Value] nvarchar(6))", , adExecuteNoRecords)
                            End If
                        ' Power Search gets no tables from this function.
                        Case "Power Search"
                        ' Vulnerabilities also stores the task name in Gstr_TableTaskName and uses
                        ' task-specific names. Most of its tables follow create-or-widen: an
                        ' absent table is created, and an existing one has its path column widened
                        ' to nvarchar(max) when IsColumnAlterRequired says so. Those ALTER
                        ' statements run on res, the connection kept open from the table-check
                        ' stage, not on ConSchd.
                        Case "Vulnerabilities"
                            Gstr_TableTaskName = strTaskName

                            ' Hosts to enumerate, in the same layout as the Reports case.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblHostsListForObjectEnum") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblHostsListForObjectEnum]     ([TaskName] nvarchar(255), [Host Name] nvarchar(255), [Report Name] nvarchar(50), [Enum Object Type] nvarchar(40),[HostOption] Int,[ProfileName] nvarchar(255))", , adExecuteNoRecords)
                            End If
                            ' Same folder input table as the Reports case. For an existing table,
                            ' [Folder Path] is widened through res.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblSharedFoldersList") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblSharedFoldersList] ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Folder Path] nvarchar(max), [Folder Level] int, [Include subFolders] bit, ReportID nvarchar(50),[DomainName] nvarchar(255),[IsEnumerateShare] bit)", , adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblSharedFoldersList]", "[Folder Path]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblSharedFoldersList] alter column [Folder Path] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If

                            ' Account inputs, in the same layout as the Reports case.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblAccountsList") = False Then
                                ConSchd.Execute("Create Table  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblAccountsList]        ([TaskName] nvarchar(255), ServerName nvarchar(255),  [Account Name] nvarchar(255), ReportID nvarchar(50))", , adExecuteNoRecords)
                            End If
                            ' A shorter options table than the Reports one under the same suffix,
                            ' with [Show Exact Permissions] and nvarchar detail columns. Because
                            ' both kinds build the name from task and timestamp, calling Reports
                            ' and Vulnerabilities with the same pair finds whichever layout was
                            ' created first. The final argument 128 is the ADO adExecuteNoRecords
                            ' value written as a Short literal.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName & strTimeStampedName & "tblFolderPermReportLevelOptions") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & _
                                                "tblFolderPermReportLevelOptions] ([TaskName] nvarchar(255), ReportID nvarchar(50), [Hide Identical Permissions] nvarchar(3),[Include Files] nvarchar(3), [Include Member] nvarchar(3)," & _
                                                "[Show Exact Permissions] nvarchar(3),[CanHighlight] nvarchar(15),[ErrorDetails] nvarchar(max),[IncludeErrors] nvarchar(15))", , 128S)
                            End If
                            ' Host input settings with a leading TaskName column that the Reports
                            ' version lacks.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblReportHostInputSettings") = False Then
                                ConSchd.Execute("Create table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblReportHostInputSettings] ([TaskName] nvarchar(255),[Domain Name] nvarchar(255), [Report Name] nvarchar(55), [Host Input Option] int, [Profile Name] nvarchar(150), [Profile Type] int)", , adExecuteNoRecords)
                            End If
                            ' Status rows with a leading TaskName column that the Reports version
                            ' lacks. The same shared-name rule applies as for the options table.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblStatus") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblStatus] ([TaskName] nvarchar(255),Src nvarchar(255), ReportName nvarchar(255), ReportStatus nvarchar(2), [Folder Path] nvarchar(max),[CurrentWindowHandle] nvarchar(255),[ReportDate] nvarchar(100))", , adExecuteNoRecords)
                            End If

                            ' Explicit-permission folder rows in the seven-column folder layout.
                            ' An existing table has [Folder Path] widened when needed.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblExplicit-Folder") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblExplicit-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblExplicit-Folder]", "[Folder Path]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblExplicit-Folder] alter column [Folder Path] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If
                            ' Security rows for the explicit-permission folders, with an [Object
                            ' Type] of up to 10 characters added after the membership columns. An
                            ' existing table has [SecFolderPath] widened when needed.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblExplicit-FolderSecurity") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblExplicit-FolderSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255), [Members] nvarchar(max), [Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblExplicit-FolderSecurity]", "[SecFolderPath]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblExplicit-FolderSecurity] alter column [SecFolderPath] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If

                            ' Broken-inheritance folder rows, following the same create-or-widen
                            ' pattern as the explicit folders.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblBrokenInheritance-Folder") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblBrokenInheritance-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblBrokenInheritance-Folder]", "[Folder Path]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblBrokenInheritance-Folder] alter column [Folder Path] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If
                            ' Security rows for broken-inheritance folders, in the same layout as
                            ' the explicit-permission security table.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblBrokenInheritance-FolderSecurity") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblBrokenInheritance-FolderSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255), [Members] nvarchar(max), [Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblBrokenInheritance-FolderSecurity]", "[SecFolderPath]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblBrokenInheritance-FolderSecurity] alter column [SecFolderPath] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If

                            ' Orphaned folder rows, following the same create-or-widen pattern on
                            ' [Folder Path].
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblOrphaned-Folder") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblOrphaned-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblOrphaned-Folder]", "[Folder Path]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblOrphaned-Folder] alter column [Folder Path] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If
                            ' Security rows for orphaned folders, in the same layout and with the
                            ' same widening of [SecFolderPath].
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblOrphaned-FolderSecurity") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblOrphaned-FolderSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255), [Members] nvarchar(max), [Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblOrphaned-FolderSecurity]", "[SecFolderPath]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblOrphaned-FolderSecurity] alter column [SecFolderPath] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If
                            ' Disabled-account folder rows, following the same pattern.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblDisabledAccount-Folder") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDisabledAccount-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDisabledAccount-Folder]", "[Folder Path]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDisabledAccount-Folder] alter column [Folder Path] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If
                            ' Security rows for disabled-account folders, in the same membership
                            ' layout.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblDisabledAccount-FolderSecurity") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDisabledAccount-FolderSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255), [Members] nvarchar(max), [Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDisabledAccount-FolderSecurity]", "[SecFolderPath]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDisabledAccount-FolderSecurity] alter column [SecFolderPath] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If

                            ' Destructive-access folder rows, following the same pattern.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblDestructiveAccess-Folder") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDestructiveAccess-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDestructiveAccess-Folder]", "[Folder Path]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDestructiveAccess-Folder] alter column [Folder Path] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If
                            ' Security rows for destructive-access folders, in the same membership
                            ' layout.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblDestructiveAccess-FolderSecurity") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDestructiveAccess-FolderSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255),[Members] nvarchar(max), [Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDestructiveAccess-FolderSecurity]", "[SecFolderPath]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDestructiveAccess-FolderSecurity] alter column [SecFolderPath] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If
                            ' Deny-access folder rows, following the same pattern.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblDenyAccess-Folder") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDenyAccess-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDenyAccess-Folder]", "[Folder Path]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDenyAccess-Folder] alter column [Folder Path] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If
                            ' Security rows for deny-access folders, in the same membership
                            ' layout.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblDenyAccess-FolderSecurity") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDenyAccess-FolderSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255),[Members] nvarchar(max), [Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDenyAccess-FolderSecurity]", "[SecFolderPath]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblDenyAccess-FolderSecurity] alter column [SecFolderPath] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If

                            ' Effective-permission folder rows, following the same create-or-widen
                            ' pattern.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblEffectivePermissions-Folder") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblEffectivePermissions-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblEffectivePermissions-Folder]", "[Folder Path]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblEffectivePermissions-Folder] alter column [Folder Path] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If
                            ' Effective permissions use [User/Group Name] and [Effective
                            ' Permissions] instead of [User Name] and [Security]. They add [Type
                            ' (Inherited & Explicit)] and have no [Access Type] column.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblEffectivePermissions-FolderSecurity") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblEffectivePermissions-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User/Group Name] nvarchar(255), [Account Type] nvarchar(255), [Effective Permissions] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Type (Inherited & Explicit)] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblEffectivePermissions-FolderSecurity]", "[SecFolderPath]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblEffectivePermissions-FolderSecurity] alter column [SecFolderPath] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If

                            ' Indirectly inherited folder rows, following the same pattern.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblIndirectInherited-Folder") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblIndirectInherited-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", , adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblIndirectInherited-Folder]", "[Folder Path]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblIndirectInherited-Folder] alter column [Folder Path] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If
                            ' Security rows for indirect inheritance. [Security] stays at 255
                            ' characters, and [Inherited From] records the source as
                            ' nvarchar(max), with no membership columns.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblIndirectInherited-FolderSecurity") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblIndirectInherited-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Inherited From] nvarchar(max), [Account Type] nvarchar(255), [Access Type] nvarchar(255),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblIndirectInherited-FolderSecurity]", "[SecFolderPath]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblIndirectInherited-FolderSecurity] alter column [SecFolderPath] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblIndirectInherited-FolderSecurity") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblIndirectInherited-FolderSecurity]([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255),[Inherited From] nvarchar(max), [Account Type] nvarchar(255), [Access Type] nvarchar(255),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblIndirectInherited-FolderSecurity]", "[SecFolderPath]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblIndirectInherited-FolderSecurity] alter column [SecFolderPath] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If
                            ' Hidden-group folder rows, following the same pattern.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblHiddenGroup-Folder") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblHiddenGroup-Folder] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar (255), [Folder Path] nvarchar(max), [Owner] nvarchar (255), [Share Path] nvarchar(255),[Full Path] nvarchar(max))", adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblHiddenGroup-Folder]", "[Folder Path]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblHiddenGroup-Folder] alter column [Folder Path] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If

                            ' Security rows for hidden-group folders, in the same membership
                            ' layout as the explicit-permission table.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblHiddenGroup-FolderSecurity") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblHiddenGroup-FolderSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [SecFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(max), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[Object Type] nvarchar(10),[FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblHiddenGroup-FolderSecurity]", "[SecFolderPath]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblHiddenGroup-FolderSecurity] alter column [SecFolderPath] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If

                            ' These two checks use IsTableExistInDB with the database name instead
                            ' of IsTableExist on the connection. They only create tables; an
                            ' existing table is never widened.
                            If IsTableExistInDB(cStrSingleSQL_DBName, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblParentFolder-FoldersFiles") = False Then
                                ConSchd.execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblParentFolder-FoldersFiles] ([Host Name] nvarchar(255), [Share Name] nvarchar(255), [Sub-Folders] nvarchar(255), [Folder Path] nvarchar(max), [Owner] nvarchar(255), [Share Path] nvarchar(255), [Full Path] nvarchar(max))", adExecuteNoRecords)
                            End If

                            If IsTableExistInDB(cStrSingleSQL_DBName, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblParentFolder-FoldersFilesSecurity") = False Then
                                ' Parent-folder security keeps the membership columns at 255
                                ' characters, where the other Vulnerabilities security tables use
                                ' nvarchar(max).
                                ConSchd.execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblParentFolder-FoldersFilesSecurity] ([Host Name] nvarchar(255), [SecShareName] nvarchar(255),[SecFolderName] nvarchar(255), [secFolderPath] nvarchar(max),[User Name] nvarchar(255), [Security] nvarchar(255), [Inherited] nvarchar(6), [Apply To] nvarchar(255), [Access Type] nvarchar(255), [Account Type] nvarchar(255),[Members] nvarchar(255),[Member Type] nvarchar(255),[Sub-Group Members] nvarchar(255),[Object Type] nvarchar(10), [FullFolderPath] nvarchar(max))", , adExecuteNoRecords)
                            End If
                            ' Folder level rules for this kind, with [Folder Path] as
                            ' nvarchar(max) from the start and widened on older tables. Otherwise
                            ' the layout matches tblFolderLevelsBR.
                            If IsTableExist(ConSchd, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() + strTaskName + strTimeStampedName & "tblVulnerabilitiesFolderLevels") = False Then
                                ConSchd.Execute("Create Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblVulnerabilitiesFolderLevels] ([TaskName] nvarchar(255),[Folder Path] nvarchar(max), ReportID nvarchar(50),  [Include Upto] bit,[Include OnlyOn] bit,[Include After] bit,[Include LeafNodes] bit,[Sub-Folder Levels] Int,[Suffix Value] nvarchar(6))", , adExecuteNoRecords)
                            Else
                                If IsColumnAlterRequired(cStrSingleSQL_DBName, "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblVulnerabilitiesFolderLevels]", "[Folder Path]") = True Then
                                    res.execute("alter Table [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTaskName & strTimeStampedName & "tblVulnerabilitiesFolderLevels] alter column [Folder Path] nvarchar(max)", , adExecuteNoRecords)
                                End If
                            End If
                        ' Unrecognised kinds get no tables, though the second connection is still
                        ' opened and then closed.
                        Case Else
                    End Select
                End If
            End If

            ' ConSchd is passed to the closing helper unconditionally. res is closed only when it
            ' was opened, as for DomainList, ServerList, Reports and Vulnerabilities on an
            ' existing database.
            mGlob.CloseDBConnectionEx(ConSchd)
            If res IsNot Nothing Then
                mGlob.CloseDBConnectionEx(res)
                res = Nothing
            End If
        Catch ex As Exception
            ' In a VB Catch block the Err object reflects the caught exception, so its number and
            ' description go to the log with MODULE_NAME and the method name. The same closing
            ' steps follow, so neither connection stays open after a failure.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckScheduleSQLDB")
            mGlob.CloseDBConnectionEx(ConSchd)
            If res IsNot Nothing Then
                mGlob.CloseDBConnectionEx(res)
                res = Nothing
            End If
        End Try
    End Function
#End Region

End Class
