' Builds the SQL text that reports resource data for one host, and drives collection of that data
' into either an Access database or a SQL Server database. Every query part keys off the handler's
' GStr_Tab with its "Resources-" prefix removed, so Fields, strTable, strFolderGroups and strOrder
' must recognise the same tab names; Query joins them into one statement. Collect reads the stored
' report status and may ask the user before deleting the host's old rows. It then hands a
' late-bound collector object empty recordsets and credentials, and reads the status again. The
' Folders and Files tabs go through CollectFolders and CollectFiles, which follow the same steps
' with their own table lists and collector calls.
Option Strict Off
Option Explicit On

Imports Pelvera.Windows.Application
Imports Collector = NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Holds the collection options set by the caller together with the data handler that every query
''' and collection method reads.
''' </summary>
Public Class Resource
    ''' <summary>
    ''' These back the public properties. ListOption also picks between the "Contents" layout and
    ''' the permissions layout of the Folders query. Otherwise these values are only forwarded to
    ''' the collector: CollectFolders passes all six, and CollectFiles passes neither ListOption nor
    ''' ListWhat.
    ''' </summary>
    Private GStrListOption As String
    Private GStrListOfShares As String
    Private GStrListWhat As Short
    Private GboolEnumerate As Boolean
    Private GboolHideIdenticalPermissions As Boolean
    Private GintSubFolderLevel As Short

    ''' <summary>
    ''' Starts as a fresh DataHandler, so the query properties can be read before a handler is
    ''' injected. Every method reads the tab, host and table timestamp from whatever object this
    ''' field holds at call time.
    ''' </summary>
    Private mObj_DataHandler As New DataHandler

    ''' <summary>
    ''' Takes an Object, and with Option Strict Off the assignment to the DataHandler field is
    ''' converted at run time, so passing something that is not a DataHandler fails here rather than
    ''' at compile time. There is no getter.
    ''' </summary>
    Public WriteOnly Property GObj_DataHandler() As Object
        Set(ByVal Value As Object)
            mObj_DataHandler = Value
        End Set
    End Property

    ''' <summary>
    ''' Forwarded unchanged to GetFolderDetails and GetFileDetails; this class never parses it.
    ''' </summary>
    Public Property ListOfShares() As String
        Get
            ListOfShares = GStrListOfShares
        End Get
        Set(ByVal Value As String)
            GStrListOfShares = Value
        End Set
    End Property
    Public Property ListOption() As String
        Get
            ListOption = GStrListOption
        End Get
        Set(ByVal Value As String)
            GStrListOption = Value
        End Set
    End Property
    ''' <summary>
    ''' Typed Short, and passed only to GetFolderDetails.
    ''' </summary>
    Public Property ListWhat() As Short
        Get
            ListWhat = GStrListWhat
        End Get
        Set(ByVal Value As Short)
            GStrListWhat = Value
        End Set
    End Property
    Public Property Enumerate() As Boolean
        Get
            Enumerate = GboolEnumerate
        End Get
        Set(ByVal Value As Boolean)
            GboolEnumerate = Value
        End Set
    End Property
    Public Property SubFolderLevel() As Short
        Get
            SubFolderLevel = GintSubFolderLevel
        End Get
        Set(ByVal Value As Short)
            GintSubFolderLevel = Value
        End Set
    End Property

    Public Property HideIdenticalPermissions() As Boolean
        Get
            HideIdenticalPermissions = GboolHideIdenticalPermissions
        End Get
        Set(ByVal Value As Boolean)
            GboolHideIdenticalPermissions = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns a copy made by VB6.CopyArray, so a caller that changes the returned array does not
    ''' alter later results; here it holds the single entry "Shares".
    ''' </summary>
    Public ReadOnly Property Categories() As String()
        Get

            Dim Lstr_FolderCategories(0) As String
            Lstr_FolderCategories(0) = "Shares"

            Categories = CType(VB6.CopyArray(Lstr_FolderCategories), String())
        End Get
    End Property

    ''' <summary>
    ''' The four computer-level categories, copied the same way as Categories so that each call
    ''' hands out a new array.
    ''' </summary>
    Public ReadOnly Property CompCategories() As String()
        Get
            Dim Lstr_FolderCategories(3) As String
            Lstr_FolderCategories(0) = "Disks"
            Lstr_FolderCategories(1) = "Printers"
            Lstr_FolderCategories(2) = "Data Sources"
            Lstr_FolderCategories(3) = "Scheduled Tasks"


            CompCategories = CType(VB6.CopyArray(Lstr_FolderCategories), String())

        End Get
    End Property

    ''' <summary>
    ''' The GROUP BY lists exactly the columns that Fields selects for the same tab, so identical
    ''' rows coming out of the data-to-security join collapse into one. Tabs other than Folders and
    ''' Files get an empty string and no grouping.
    ''' </summary>
    Private ReadOnly Property strFolderGroups() As String
        Get
            ' The prefix is stripped, so both "Resources-Folders" and a bare "Folders" select the
            ' same case; the case labels must match those in Fields and strTable.
            Select Case Replace(mObj_DataHandler.GStr_Tab, "Resources-", "")

                Case "Folders"
                    If ListOption = "Contents" Then
                        strFolderGroups = " GROUP BY [Folder Name], [Folder Path]"
                    Else
                        strFolderGroups = " GROUP BY [Share Name], [Folder Path], [Sub-Folders], [Owner], [User Name], [Security], " & _
                        "[Inherited], [Apply To]"
                    End If

                Case "Files"
                    ' [SNo] is grouped even though Fields does not select it, because strOrder
                    ' sorts by [SNo], and a grouped query may only sort on grouped or aggregated
                    ' columns.
                    strFolderGroups = " GROUP BY [Share Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], " & _
                    "[Owner], [User Name], [Security], [Inherited], [Apply To], [SNo]"

                Case Else
                    strFolderGroups = ""
            End Select
        End Get
    End Property
    Private ReadOnly Property strOrder() As String
        Get
            ' Starts as Nothing. When Query appends it, VB string concatenation treats Nothing as
            ' empty, so tabs other than Files add no ORDER BY.
            strOrder = Nothing
            Select Case Replace(mObj_DataHandler.GStr_Tab, "Resources-", "")
                Case "Files"
                    ' Sorts by [SNo] first; rows that share an [SNo] are ordered by the type
                    ' column, descending.
                    strOrder = " ORDER BY [SNo], [Folder/File Type] DESC"
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Produces the FROM and WHERE part, and each recognised tab's WHERE filters on the host, so
    ''' Query can append a filter with " And ". The host is compared in UNC form: for GStr_Host
    ''' "SRV1" the value passed to Quotes is "\\SRV1". On SQL Server, tables are qualified by a
    ''' database named from NTFS_AUDITOR and the local computer's name, not the audited host's.
    ''' </summary>
    Private ReadOnly Property strTable() As String
        Get
            Select Case Replace(mObj_DataHandler.GStr_Tab, "Resources-", "")
                Case "Shares"
                    ' Shares joins the share table with its security table on host name and share
                    ' name. A share therefore appears once per matching security row, and a share
                    ' with no security row is dropped.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        strTable = " From " & "tblDisk" & ", " & "tblDiskSecurity" & " Where " & "tblDisk" & "." & "[Host Name]" & "=" & Collector.Quotes("\\" + mObj_DataHandler.GStr_Host) & " And " & "tblDisk" & "." & "[Host Name] = " & "tblDiskSecurity" & "." & "[Host Name]" & " And [Share Name]=SecShareName"
                    Else
                        ' The SQL Server form repeats the full database, schema and
                        ' timestamp-prefixed table name in every column reference, so each
                        ' condition names its table explicitly.
                        strTable = " From [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDisk]," & "[" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity]" & " Where [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDisk].[Host Name]=" & Collector.Quotes("\\" & mObj_DataHandler.GStr_Host) & " And [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDisk].[Host Name] =[" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity].[Host Name] And [Share Name]=SecShareName"
                    End If

                Case "Folders"
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        ' "Contents" reads folder rows alone, without the security join, which
                        ' matches the two-column Fields list and GROUP BY for that option.
                        If ListOption = "Contents" Then
                            strTable = " From " & "tblFolders" & " Where " & "tblFolders" & "." & "[Host Name]" & "=" & Collector.Quotes("\\" + mObj_DataHandler.GStr_Host)
                        Else
                            ' Any other ListOption joins folders to their security rows on host,
                            ' sub-folder name, folder path and share name, so a folder with no
                            ' security row does not appear.
                            strTable = " From " & "tblFolders" & ", " & "tblFolderSecurity" & " Where " & "tblFolders" & "." & "[Host Name]" & "=" & Collector.Quotes("\\" + mObj_DataHandler.GStr_Host) & " And " & "tblFolders" & "." & "[Host Name] = " & "tblFolderSecurity" & "." & "[Host Name]" & " And [Sub-Folders]= [SecFolderName] And [Folder Path]=[SecFolderPath] And [Share Name]=[SecShareName]"
                        End If
                    Else
                        If ListOption = "Contents" Then
                            strTable = " From [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders]" & " Where [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders]" & ".[Host Name]=" & Collector.Quotes("\\" + mObj_DataHandler.GStr_Host)
                        Else
                            strTable = " From [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders]," & "[" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolderSecurity]" & " Where [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders].[Host Name]=" & Collector.Quotes("\\" & mObj_DataHandler.GStr_Host) & " And [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders].[Host Name] =[" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolderSecurity].[Host Name] And [Sub-Folders]= [SecFolderName] And [Folder Path]=[SecFolderPath] And [Share Name]=[SecShareName]"
                        End If

                    End If
                Case "Files"
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' Files pairs each file with its security rows on host, file name, file
                        ' path and share name.
                        strTable = " From " & "tblFiles" & ", " & "tblFileSecurity" & " Where " & "tblFiles" & "." & "[Host Name]" & "=" & Collector.Quotes("\\" + mObj_DataHandler.GStr_Host) & " And " & "tblFiles" & "." & "[Host Name] = " & "tblFileSecurity" & "." & "[Host Name]" & " And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]= [SecFolder/FilePath] And [Share Name]=[SecShareName]"
                    Else
                        strTable = " From [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFiles]," & "[" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFileSecurity]" & " Where [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFiles].[Host Name]=" & Collector.Quotes("\\" & mObj_DataHandler.GStr_Host) & " And [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFiles].[Host Name] =[" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFileSecurity].[Host Name] And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]= [SecFolder/FilePath] And [Share Name]=[SecShareName]"
                    End If

                ' Disks, Replication, Data Sources and Scheduled Tasks use the plain table name on
                ' both backends, unlike the other tabs.
                Case "Disks"
                    strTable = " From " & "tblDrive" & " Where " & "[Host Name]" & "=" & Collector.Quotes("\\" + mObj_DataHandler.GStr_Host)
                Case "Printers"
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        strTable = " From " & "tblPrinter" & " Where " & "[Host Name]" & "=" & Collector.Quotes("\\" + mObj_DataHandler.GStr_Host)
                    Else
                        ' Single-table tabs filter on an unqualified [Host Name], since only one
                        ' table is read.
                        strTable = " From [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblPrinter] Where [Host Name]=" & Collector.Quotes("\\" & mObj_DataHandler.GStr_Host)
                    End If

                Case "Current Sessions"
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        strTable = " From " & "tblCurrent" & " Where " & "[Host Name]" & "=" & Collector.Quotes("\\" + mObj_DataHandler.GStr_Host)
                    Else
                        strTable = " From [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblCurrent] Where [Host Name]=" & Collector.Quotes("\\" & mObj_DataHandler.GStr_Host)
                    End If

                Case "Replication"
                    strTable = " From " & "tblReplications" & " Where " & "[Host Name]" & "=" & Collector.Quotes("\\" + mObj_DataHandler.GStr_Host)
                Case "Open Files"
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        strTable = " From " & "tblOpenFiles" & " Where " & "[Host Name]" & "=" & Collector.Quotes("\\" + mObj_DataHandler.GStr_Host)
                    Else
                        strTable = " From [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblOpenFiles] Where [Host Name]=" & Collector.Quotes("\\" & mObj_DataHandler.GStr_Host)
                    End If

                Case "Data Sources"
                    strTable = " From " & "tblDSN" & " Where " & "[Host Name]" & "=" & Collector.Quotes("\\" + mObj_DataHandler.GStr_Host)
                Case "Scheduled Tasks"
                    strTable = " From " & "tblScheduledTasks" & " Where " & "[Host Name]" & "=" & Collector.Quotes("\\" + mObj_DataHandler.GStr_Host)
                Case "Others"
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        strTable = " From " & "tblOther" & " Where " & "[Host Name]" & "=" & Collector.Quotes("\\" + mObj_DataHandler.GStr_Host)
                    Else
                        strTable = " From [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblOther] Where [Host Name]=" & Collector.Quotes("\\" & mObj_DataHandler.GStr_Host)
                    End If


                ' Unrecognised tabs get an empty string.
                Case Else
                    strTable = ""
            End Select
        End Get
    End Property


    ''' <summary>
    ''' Lists the tables from which Collect deletes this host's rows before a fresh collection.
    ''' Folders, Files and unrecognised tabs leave the array unset; Collect sends Folders and Files
    ''' elsewhere before reading it.
    ''' </summary>
    Public ReadOnly Property Tables() As String()
        Get
            Dim Arr_Table() As String = Nothing
            Select Case Replace(mObj_DataHandler.GStr_Tab, "Resources-", "")
                ' These three tabs are filled by the same collector call, which gets all three
                ' recordsets in Collect, so a refresh of any one of them clears all three tables
                ' for the host.
                Case "Shares", "Disks", "Others"
                    ReDim Arr_Table(2)
                    ' For these tabs only SQL Server names carry the timestamp; Access uses the
                    ' plain bracketed names.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        Arr_Table(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDisk]"
                        Arr_Table(1) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity]"
                        Arr_Table(2) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblOther]"

                    Else
                        Arr_Table(0) = "[" & "tblDisk" & "]"
                        Arr_Table(1) = "[" & "tblDiskSecurity" & "]"
                        Arr_Table(2) = "[" & "tblOther" & "]"
                    End If

                Case "Printers"
                    ReDim Arr_Table(0)
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        Arr_Table(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblPrinter]"
                    Else
                        Arr_Table(0) = "[" & "tblPrinter" & "]"
                    End If

                ' This tab and the ones below use the timestamp prefix on either backend.
                Case "Scheduled Tasks"
                    ReDim Arr_Table(0)
                    Arr_Table(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblScheduledTasks" & "]"
                Case "Current Sessions"
                    ReDim Arr_Table(0)
                    Arr_Table(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblCurrent" & "]"

                Case "Replication"
                    ReDim Arr_Table(0)
                    Arr_Table(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblReplications" & "]"

                Case "Open Files"
                    ReDim Arr_Table(0)
                    Arr_Table(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblOpenFiles" & "]"
                Case "Data Sources"
                    ReDim Arr_Table(0)
                    Arr_Table(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDSN" & "]"
            End Select
            ' Each read of Tables rebuilds and copies the array, so the loops in Collect, which
            ' index it on each pass, rebuild it every time.
            Tables = CType(VB6.CopyArray(Arr_Table), String())
        End Get
    End Property
    ''' <summary>
    ''' Returns the select list for each tab, without the SELECT keyword. Query uses it when no
    ''' custom column list is stored, and the Folders and Files lists must stay in step with
    ''' strFolderGroups.
    ''' </summary>
    Public ReadOnly Property Fields() As String
        Get
            Select Case Replace(mObj_DataHandler.GStr_Tab, "Resources-", "")

                Case "Shares"
                    Fields = "[Share Name], [Path], [User Name], [Security], [maximum uses], [Comment]"

                Case "Folders"

                    ' "Contents" lists only folder names and paths; any other option adds the
                    ' share, owner and permission columns.
                    If ListOption = "Contents" Then
                        Fields = "[Folder Name], [Folder Path]"
                    Else
                        Fields = "[Share Name], [Folder Path], [Sub-Folders], [Owner], [User Name], [Security], [Inherited], [Apply To]"
                    End If

                Case "Files"
                    Fields = "[Share Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User Name], [Security], [Inherited], [Apply To]"

                Case "Disks"
                    ' Capacity is renamed to [Capacity (MB)] in the result, while the other two
                    ' columns already carry their display names.
                    Fields = "[Drive], Capacity As [Capacity (MB)], [Space Used (MB)], [Space Free (MB)]"

                Case "Printers"
                    Fields = "[Printer Name], [Share Name], [Port Name], [Comment], [Driver Name]"

                Case "Current Sessions"
                    Fields = "[Client], [User], [Opens], [Time], [Idle Time]"

                Case "Replication"
                    Fields = "[Type], [Path], [Locks], [Lock Time], [Extent], [Integrity], [Last Update]"


                Case "Open Files"
                    Fields = "[Open File], [Accessed By],[Locks], [Read], [Write], [Create]"

                Case "Data Sources"
                    Fields = "[DSN Type], [DSN Name], [Description], [Driver Name], [Driver Version]"

                Case "Scheduled Tasks"
                    Fields = "[Task Name], [Application], [Start in], [Run As], [Enabled], [Comments], [Schedule Description], " & _
                    "[Next Run Time], [Last Run Time], [Status], [Last Result], [Creator]," & _
                    "[Delete if not scheduled again],[Start if idle],[Stop if ceases to idle]," & _
                    "[Dont start if on batteries],[Stop if going on batteries],[Wake computer to run task]"

                Case "Others"
                    Fields = "[Resource Name], [maximum uses], [Path]"
                Case Else
                    Fields = ""

            End Select

        End Get

    End Property
    ''' <summary>
    ''' Tables that CollectFolders clears before a forced or confirmed refresh: shares, folders and
    ''' folder security, each with the timestamp prefix on both backends.
    ''' </summary>
    Private ReadOnly Property Categkeytables() As String()
        Get
            Dim Arr_Categkeytables(2) As String
            Arr_Categkeytables(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblShares]"
            Arr_Categkeytables(1) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders]"
            Arr_Categkeytables(2) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolderSecurity]"
            Categkeytables = CType(VB6.CopyArray(Arr_Categkeytables), String())
        End Get
    End Property
    ''' <summary>
    ''' The Files counterpart used by CollectFiles: shares, files and file security.
    ''' </summary>
    Private ReadOnly Property Filekeytables() As String()
        Get
            Dim Arr_Categkeytables(2) As String
            Arr_Categkeytables(0) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblShares]"
            Arr_Categkeytables(1) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFiles]"
            Arr_Categkeytables(2) = "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFileSecurity]"
            Filekeytables = CType(VB6.CopyArray(Arr_Categkeytables), String())
        End Get
    End Property
    ''' <summary>
    ''' The custom column list stored by ARK_Support for the current handler. An empty string means
    ''' there is none, and Query falls back to Fields.
    ''' </summary>
    Private ReadOnly Property strCustom() As String
        Get
            strCustom = NTFSAuditorManager.ARK_Support.GetCustom(mObj_DataHandler)
        End Get
    End Property
    ''' <summary>
    ''' Filter text from ARK_Support, without a leading operator; Query adds " And " to join it onto
    ''' the WHERE that strTable builds.
    ''' </summary>
    Private ReadOnly Property strFilter() As String
        Get
            strFilter = NTFSAuditorManager.ARK_Support.GetFilter(mObj_DataHandler)
        End Get
    End Property
    ''' <summary>
    ''' The plain query: Fields plus strTable, with no custom columns, filter, grouping or ordering.
    ''' </summary>
    Public ReadOnly Property DefaultQuery() As String
        Get
            ' Only a stripped tab of exactly "Disk" takes this branch with raw column names;
            ' "Disks" and every other tab use Fields.
            If Replace(mObj_DataHandler.GStr_Tab, "Resources-", "") = "Disk" Then
                DefaultQuery = "Select " & " [Drive], Capacity, SpaceUsed, SpaceFree" & strTable
            Else
                DefaultQuery = "Select " & " " & Fields & strTable
            End If

        End Get
    End Property

    ''' <summary>
    ''' Builds the report SQL in the order SELECT, FROM/WHERE, filter, GROUP BY, ORDER BY. For the
    ''' Files tab with a filter [Owner]='X' the result is "Select [Share Name], ... From tblFiles,
    ''' tblFileSecurity Where ... And ([Owner]='X') GROUP BY ... ORDER BY [SNo], [Folder/File Type]
    ''' DESC".
    ''' </summary>
    Public ReadOnly Property Query() As String
        Get
            Dim Lstr_Cust As String
            Dim Lstr_Filter As String

            ' ARK_Support is asked once per Query for each of the custom list and the filter.
            Lstr_Cust = strCustom

            ' Len is zero for both an empty string and Nothing, so either case selects the default
            ' Fields list.
            If Len(Lstr_Cust) = 0 Then Lstr_Cust = Fields

            Lstr_Filter = strFilter

            ' Under Option Strict Off the length converts to Boolean, so any non-zero length adds
            ' the joining " And ".
            If Len(Lstr_Filter) Then Lstr_Filter = " And " & Lstr_Filter


            Query = "Select " & " " & Lstr_Cust & (strTable & Lstr_Filter & strFolderGroups & strOrder)
        End Get
    End Property

    ''' <summary>
    ''' Calls ARK_Support directly rather than through strFilter, with the same emptiness test that
    ''' Query uses.
    ''' </summary>
    Public ReadOnly Property IsFiltered() As Boolean
        Get
            IsFiltered = Len(NTFSAuditorManager.ARK_Support.GetFilter(mObj_DataHandler)) <> 0
        End Get
    End Property

    ''' <summary>
    ''' The custom-list counterpart of IsFiltered.
    ''' </summary>
    Public ReadOnly Property IsCustomized() As Boolean
        Get
            IsCustomized = Len(NTFSAuditorManager.ARK_Support.GetCustom(mObj_DataHandler)) <> 0
        End Get
    End Property

    ''' <summary>
    ''' Entry point for collecting the current tab for the host. It returns True unless the user
    ''' cancels at the "canceled" prompt, and AStr_Status carries the report status back to the
    ''' caller. When ABForced is True, the status check is skipped and the method goes straight to
    ''' deleting the old rows.
    ''' </summary>
    Public Function Collect(ByRef AStr_Status As String, ByVal ABForced As Boolean, Optional ByRef ReportGeneratedDate As String = "") As Boolean
        Dim LInt_Index As Short
        Dim LVar_Resp As Object
        Dim Result As MsgBoxResult
        Dim lrsSQLConnct As Object = Nothing
        Dim lrsSQLConSec As Object = Nothing
        Dim lrsShareothers As Object = Nothing
        Dim lrsStatus As Object = Nothing
        Dim lrsresources As Object = Nothing
        Dim lrsErrorInfo As Object = Nothing
        Dim boolInteractive As Boolean = False
        Dim strReportName As String
        Dim ObjDataHandler As DataHandler
        Dim strPassword As String, strUserName As String
        strReportName = String.Empty
        ' ObjDataHandler and mObj_DataHandler refer to the same object; both names are used below.
        ObjDataHandler = mObj_DataHandler
        If mObj_DataHandler.GStr_Interactive = "Y" Then
            boolInteractive = True
        Else
            boolInteractive = False
        End If

        ' Resets the attached grid's column count to zero before any collection; nothing is done
        ' when no grid is set.
        If Not ObjDataHandler.GGrid Is Nothing Then
            ObjDataHandler.GGrid.ColumnCount = 0
        End If

        ' Compares the full tab name, prefix included. Folders and Files use their own table sets
        ' and collector calls, so CollectFolders and CollectFiles handle them entirely.
        If ObjDataHandler.GStr_Tab = "Resources-Folders" Then
            Collect = CollectFolders(AStr_Status, ABForced, ReportGeneratedDate)
            Exit Function
        ElseIf ObjDataHandler.GStr_Tab = "Resources-Files" Then
            Collect = CollectFiles(AStr_Status, ABForced, ReportGeneratedDate)
            Exit Function
        End If

        ' Set before any later return, so every path after this point reports True except Cancel
        ' at the canceled prompt.
        Collect = True
        ' The report name is the handler's database name. It stays empty if the backend is neither
        ' Access nor SQL Server.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strReportName = ObjDataHandler.DbName(".")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strReportName = ObjDataHandler.SingleSQLDbName(".")
        End If
        ' A forced run never reads the old status, so it never prompts.
        If ABForced = True Then
            GoTo BeginCollection
        End If

        ' Access reads the status through the result table name, and SQL Server through the
        ' timestamped error and status tables. ReportGeneratedDate is passed along and later shown
        ' in the refresh prompt.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            AStr_Status = NTFSAuditorManager.ReportStatus.GetReportStatus("\\" & ObjDataHandler.GStr_Host, ObjDataHandler.CollectionKey(), strReportName, (mObj_DataHandler.GStr_Interactive = "Y"), ObjDataHandler.GetTableResName("."), ReportGeneratedDate)
        Else
            AStr_Status = NTFSAuditorManager.ReportStatus.GetReportStatusWithTableName("\\" & ObjDataHandler.GStr_Host, ObjDataHandler.CollectionKey(), strReportName, (mObj_DataHandler.GStr_Interactive = "Y"), ObjDataHandler.Gstr_TableTimeStamp & "tblError", ObjDataHandler.Gstr_TableTimeStamp & "tblStatus", ReportGeneratedDate)
        End If
        ' Any status other than these three, such as "Not Collected", falls through to collection
        ' without deleting anything.
        If AStr_Status = "Error" Then
            Exit Function
        ElseIf AStr_Status = "Done" Then
            ' A finished report is kept unless an interactive user asks to refresh it;
            ' non-interactive runs return with "Done".
            If mObj_DataHandler.GStr_Interactive = "Y" Then
                Dim MsgBoxResult As DialogResult = New DialogResult()
                MsgBoxResult = MessageBox.Show("The report has been collected on " & ReportGeneratedDate & ". Do you want to refresh the report?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If MsgBoxResult = DialogResult.Yes Then
                    ' The status is reset before deletion, so a return after this point, for
                    ' example when a recordset fails to open, reports "Not Collected" rather than
                    ' "Done".
                    AStr_Status = "Not Collected"
                    ' Deletes only this host's rows from each table of the tab, then this host's
                    ' status row. It mirrors the BeginCollection block, which control then skips.
                    For LInt_Index = 0 To UBound(Tables)
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            Collector.Zap(Tables(LInt_Index), ObjDataHandler.DbName("."), "[Host Name]=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host))
                        Else
                            Collector.ZapSQLTable(Tables(LInt_Index), ObjDataHandler.SingleSQLDbName("."), "[Host Name]=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host))
                        End If
                    Next

                    ' On Access the status table is named plainly, and on SQL Server with the
                    ' timestamp prefix. Rows are matched by Src, the host in UNC form, and by
                    ' ReportName, the collection key.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Collector.Zap("tblStatus", ObjDataHandler.DbName("."), "Src=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host) & " And ReportName=" & Collector.Quotes(ObjDataHandler.CollectionKey()))
                    Else
                        Collector.ZapSQLTable(ObjDataHandler.Gstr_TableTimeStamp & "tblStatus", ObjDataHandler.SingleSQLDbName("."), "Src=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host) & " And ReportName=" & Collector.Quotes(ObjDataHandler.CollectionKey()))
                    End If

                Else
                    ' Answering No keeps the existing data and returns True with status "Done".
                    Exit Function
                End If
            Else
                Exit Function
            End If
        ElseIf AStr_Status = "Canceled" Then
            ' Non-interactive runs leave a canceled collection as it is.
            If mObj_DataHandler.GStr_Interactive = "Y" Then
                ' Yes refreshes, and No keeps the old data and returns True; Cancel is the only
                ' answer that makes Collect return False.
                Result = MsgBox("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question, mVariables.GStr_MsgCap)
                If Result = MsgBoxResult.Cancel Then
                    Collect = False
                    Exit Function
                ElseIf Result = MsgBoxResult.No Then
                    Exit Function
                ElseIf Result = MsgBoxResult.Yes Then
                    GoTo BeginCollection
                End If
            Else
                Exit Function
            End If
        End If
        ' Reached after the Done-refresh deletion, or when the status called for neither deletion
        ' nor a return; it skips the BeginCollection block.
        GoTo BeginCollection2
BeginCollection:
        ' Reached by a forced run or by Yes at the canceled prompt. Every table of the tab loses
        ' its rows for this host, followed by the status row for this host and collection key.
        For LInt_Index = 0 To UBound(Tables)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Collector.Zap(Tables(LInt_Index), ObjDataHandler.DbName("."), "[Host Name]=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host))
            Else
                Collector.ZapSQLTable(Tables(LInt_Index), ObjDataHandler.SingleSQLDbName("."), "[Host Name]=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host))
            End If
        Next
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Collector.Zap("tblStatus", ObjDataHandler.DbName("."), "Src=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host) & " And ReportName=" & Collector.Quotes(ObjDataHandler.CollectionKey()))
        Else
            Collector.ZapSQLTable(ObjDataHandler.Gstr_TableTimeStamp & "tblStatus", ObjDataHandler.SingleSQLDbName("."), "Src=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host) & " And ReportName=" & Collector.Quotes(ObjDataHandler.CollectionKey()))
        End If

BeginCollection2:
        ' A late-bound COM object created by ProgID. With Option Strict Off, each property and
        ' method below is resolved at run time, so a misspelled member fails only when it
        ' executes.
        LVar_Resp = CreateObject(("NTFSSecSuiteSupport.ARKInfo"))
        LVar_Resp.bstrInteractive = mObj_DataHandler.GStr_Interactive
        ' GStr_Path is joined directly to the file name, so it must already end with a path
        ' separator.
        LVar_Resp.ErrorLogFileName = mObj_DataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
        ' On SQL Server the collector is given recordsets opened here; on Access it is only told
        ' IsMDB, and it receives the database name in the call below.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            Select Case Replace(mObj_DataHandler.GStr_Tab, "Resources-", "")

                Case "Shares", "Disks", "Others"
                    ' "where 1=2" is never true, so each recordset holds no rows, only the table's
                    ' columns. lrsresources is passed to every open call and is closed last. If
                    ' any open fails, the method returns before the collector is called.
                    If mGlob.GetSQLRecordSet(lrsresources, lrsSQLConnct, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDisk]" & " where 1=2") = False Then Exit Function
                    If mGlob.GetSQLRecordSet(lrsresources, lrsSQLConSec, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity]" & " where 1=2") = False Then Exit Function
                    If mGlob.GetSQLRecordSet(lrsresources, lrsShareothers, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblOther]" & " where 1=2") = False Then Exit Function
                    LVar_Resp.rsSQLConnct = lrsSQLConnct
                    LVar_Resp.rsSQLConSec = lrsSQLConSec
                    LVar_Resp.rsShareothers = lrsShareothers
                Case Else
                    ' Single-table tabs open only Tables(0), which on SQL Server is already
                    ' bracketed and timestamped.
                    If mGlob.GetSQLRecordSet(lrsresources, lrsSQLConnct, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & Tables(0) & " where 1=2") = False Then Exit Function
                    LVar_Resp.rsSQLConnct = lrsSQLConnct
            End Select

            ' The status and error recordsets are opened for every tab on SQL Server, in addition
            ' to the tab's own tables.
            If mGlob.GetSQLRecordSet(lrsresources, lrsStatus, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblStatus]" & " where 1=2") = False Then Exit Function
            If mGlob.GetSQLRecordSet(lrsresources, lrsErrorInfo, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & "[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblError]" & " where 1=2") = False Then Exit Function
            LVar_Resp.IsMDB = False
            LVar_Resp.rsStatus = lrsStatus
            LVar_Resp.rsErrorInfo = lrsErrorInfo
        Else
            ' Within this Else only Access sets IsMDB; any other backend leaves it unset on the
            ' object.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                LVar_Resp.IsMDB = True
            End If
        End If


        ' The credentials start empty and are given to GetUserNamePasswordForDomain for the
        ' handler's custom domain. They are then passed to the collector with the host, the
        ' collection key and the database name.
        strUserName = String.Empty
        strPassword = String.Empty
        ADConnectionManager.GetUserNamePasswordForDomain(ObjDataHandler.GstrCustomDomainName, strUserName, strPassword)
        LVar_Resp.GetResourceDetails(ObjDataHandler.GStr_Host, strUserName, strPassword, ObjDataHandler.CollectionKey(), ObjDataHandler.DbName("."))

        ' The recordsets are closed before the shared connection object, in the order they were
        ' opened.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            mGlob.CloseRecordsetEx(lrsSQLConnct)
            mGlob.CloseRecordsetEx(lrsSQLConSec)
            mGlob.CloseRecordsetEx(lrsShareothers)
            mGlob.CloseRecordsetEx(lrsStatus)
            mGlob.CloseRecordsetEx(lrsErrorInfo)
            mGlob.CloseDBConnectionEx(lrsresources)
        End If


        ' Releases this method's reference to the COM object.
        LVar_Resp = Nothing

        ' The status is read again after collection, so AStr_Status reflects the outcome of this
        ' run; this call uses the interactive flag computed at the top.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            AStr_Status = NTFSAuditorManager.ReportStatus.GetReportStatus("\\" & ObjDataHandler.GStr_Host, ObjDataHandler.CollectionKey(), strReportName, boolInteractive, ObjDataHandler.GetTableResName("."), ReportGeneratedDate)
        Else
            AStr_Status = NTFSAuditorManager.ReportStatus.GetReportStatusWithTableName("\\" & ObjDataHandler.GStr_Host, ObjDataHandler.CollectionKey(), strReportName, boolInteractive, ObjDataHandler.Gstr_TableTimeStamp & "tblError", ObjDataHandler.Gstr_TableTimeStamp & "tblStatus", ReportGeneratedDate)
        End If
    End Function
    ''' <summary>
    ''' The Folders counterpart of Collect. A "Done" report returns at once without a prompt, the
    ''' status is read through the timestamped error and status tables on both backends, and the old
    ''' rows are cleared from Categkeytables. GetFolderDetails receives every public option.
    ''' </summary>
    Public Function CollectFolders(ByRef AStr_Status As String, ByVal ABForced As Boolean, ByRef ReportGeneratedDate As String) As Boolean
        Dim LInt_Index As Short
        Dim LVar_Resp As Object
        Dim Result As MsgBoxResult
        Dim lrsSQLConnct As Object = Nothing
        Dim lrsSQLConSec As Object = Nothing
        Dim lrsShareothers As Object = Nothing
        Dim lrsStatus As Object = Nothing
        Dim lrsresources As Object = Nothing
        Dim lrsErrorInfo As Object = Nothing
        Dim boolInteractive As Boolean = False
        Dim strReportName As String
        strReportName = String.Empty
        Dim ObjDataHandler As DataHandler
        ObjDataHandler = mObj_DataHandler
        If Not ObjDataHandler.GGrid Is Nothing Then
            ObjDataHandler.GGrid.ColumnCount = 0
        End If
        If ObjDataHandler.GStr_Interactive = "Y" Then
            boolInteractive = True
        Else
            boolInteractive = False
        End If
        ' Returns True on every path except Cancel at the canceled prompt.
        CollectFolders = True
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strReportName = ObjDataHandler.DbName(".")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strReportName = ObjDataHandler.SingleSQLDbName(".")
        End If
        If ABForced = True Then
            GoTo BeginCollection
        End If
        ' Unlike Collect, this uses the table-name form of the status call on both backends.
        AStr_Status = NTFSAuditorManager.ReportStatus.GetReportStatusWithTableName("\\" & ObjDataHandler.GStr_Host, ObjDataHandler.CollectionKey(), strReportName, boolInteractive, ObjDataHandler.Gstr_TableTimeStamp & "tblError", ObjDataHandler.Gstr_TableTimeStamp & "tblStatus", ReportGeneratedDate)
        If AStr_Status = "Error" Then
            Exit Function
        ElseIf AStr_Status = "Done" Then
            ' A completed folder report is returned as it is; only ABForced or Yes at the canceled
            ' prompt clears it.
            Exit Function
        ElseIf AStr_Status = "Canceled" Then
            If mObj_DataHandler.GStr_Interactive = "Y" Then
                Result = MsgBox("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question, mVariables.GStr_MsgCap)
                If Result = MsgBoxResult.Cancel Then
                    CollectFolders = False
                    Exit Function
                ElseIf Result = MsgBoxResult.No Then
                    Exit Function
                ElseIf Result = MsgBoxResult.Yes Then
                    GoTo BeginCollection
                End If
            Else
                Exit Function
            End If
        End If
        GoTo BeginCollection2
BeginCollection:
        ' On Access, Zap is given strReportName, which was set from DbName(".") above, so both
        ' backends delete this host's rows from the report database.
        For LInt_Index = 0 To UBound(Categkeytables)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Collector.Zap(Categkeytables(LInt_Index), strReportName, "[Host Name]=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host))
            Else
                Collector.ZapSQLTable(Categkeytables(LInt_Index), strReportName, "[Host Name]=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host))
            End If
        Next

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Collector.Zap("tblStatus", ObjDataHandler.DbName("."), "Src=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host) & " And ReportName=" & Collector.Quotes(ObjDataHandler.CollectionKey()))
        Else
            Collector.ZapSQLTable("[" & ObjDataHandler.Gstr_TableTimeStamp & "tblStatus]", strReportName, "Src=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host) & " And ReportName=" & Collector.Quotes(ObjDataHandler.CollectionKey()))
        End If


BeginCollection2:
        LVar_Resp = CreateObject(("NTFSSecSuiteSupport.ARKInfo"))
        LVar_Resp.bstrInteractive = mObj_DataHandler.GStr_Interactive
        LVar_Resp.ErrorLogFileName = mObj_DataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
        ' Opens empty recordsets for folders, folder security, status and error through one shared
        ' connection; any failure returns before the collector runs.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If mGlob.GetSQLRecordSet(lrsresources, lrsSQLConnct, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & "[" & ObjDataHandler.Gstr_TableTimeStamp & "tblFolders]" & " where 1=2") = False Then Exit Function
            If mGlob.GetSQLRecordSet(lrsresources, lrsSQLConSec, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & "[" & ObjDataHandler.Gstr_TableTimeStamp & "tblFolderSecurity]" & " where 1=2") = False Then Exit Function
            If mGlob.GetSQLRecordSet(lrsresources, lrsStatus, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & "[" & ObjDataHandler.Gstr_TableTimeStamp & "tblStatus]" & " where 1=2") = False Then Exit Function
            If mGlob.GetSQLRecordSet(lrsresources, lrsErrorInfo, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & "[" & ObjDataHandler.Gstr_TableTimeStamp & "tblError]" & " where 1=2") = False Then Exit Function

            LVar_Resp.IsMDB = False
            LVar_Resp.rsSQLConnct = lrsSQLConnct
            LVar_Resp.rsSQLConSec = lrsSQLConSec
            LVar_Resp.rsStatus = lrsStatus
            LVar_Resp.rsErrorInfo = lrsErrorInfo
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            LVar_Resp.IsMDB = True

        End If
        ' The collector receives the option properties as they stand at call time, so they must be
        ' assigned before CollectFolders runs.
        LVar_Resp.GetFolderDetails(ObjDataHandler.GStr_Host, ObjDataHandler.CollectionKey(), ListOfShares, ListOption, ListWhat, Enumerate, SubFolderLevel, HideIdenticalPermissions, ObjDataHandler.DbName("."))
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            mGlob.CloseRecordsetEx(lrsSQLConnct)
            mGlob.CloseRecordsetEx(lrsSQLConSec)
            mGlob.CloseRecordsetEx(lrsStatus)
            mGlob.CloseRecordsetEx(lrsErrorInfo)
            mGlob.CloseDBConnectionEx(lrsresources)
        End If
        LVar_Resp = Nothing

        ' Read again so the caller sees the status written by this collection.
        AStr_Status = NTFSAuditorManager.ReportStatus.GetReportStatusWithTableName("\\" & ObjDataHandler.GStr_Host, ObjDataHandler.CollectionKey(), strReportName, boolInteractive, ObjDataHandler.Gstr_TableTimeStamp & "tblError", ObjDataHandler.Gstr_TableTimeStamp & "tblStatus", ReportGeneratedDate)
    End Function
    ''' <summary>
    ''' The Files counterpart of CollectFolders. It clears Filekeytables and calls GetFileDetails,
    ''' which takes the share list, Enumerate, SubFolderLevel and HideIdenticalPermissions but not
    ''' ListOption or ListWhat. ReportGenerated plays the role of ReportGeneratedDate.
    ''' </summary>
    Public Function CollectFiles(ByRef AStr_Status As String, ByVal ABForced As Boolean, ByRef ReportGenerated As String) As Boolean
        Dim LInt_Index As Short
        Dim LVar_Resp As Object
        Dim Result As MsgBoxResult
        Dim lrsSQLConnct As Object = Nothing
        Dim lrsSQLConSec As Object = Nothing
        Dim lrsShareothers As Object = Nothing
        Dim lrsStatus As Object = Nothing
        Dim lrsresources As Object = Nothing
        Dim strReportName As String = String.Empty
        Dim lrsErrorInfo As Object = Nothing
        Dim boolInteractive As Boolean = False
        Dim ObjDataHandler As DataHandler
        ObjDataHandler = mObj_DataHandler
        If Not ObjDataHandler.GGrid Is Nothing Then
            ObjDataHandler.GGrid.ColumnCount = 0
        End If
        CollectFiles = True
        If ObjDataHandler.GStr_Interactive = "Y" Then
            boolInteractive = True
        Else
            boolInteractive = False
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strReportName = ObjDataHandler.DbName(".")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strReportName = ObjDataHandler.SingleSQLDbName(".")
        End If
        If ABForced = True Then
            GoTo BeginCollection
        End If
        ' A "Done" or "Error" status returns True at once, with no refresh prompt.
        AStr_Status = NTFSAuditorManager.ReportStatus.GetReportStatusWithTableName("\\" & ObjDataHandler.GStr_Host, ObjDataHandler.CollectionKey(), strReportName, boolInteractive, mObj_DataHandler.Gstr_TableTimeStamp & "tblError", mObj_DataHandler.Gstr_TableTimeStamp & "tblStatus", ReportGenerated)
        If AStr_Status = "Error" Then
            Exit Function
        ElseIf AStr_Status = "Done" Then
            Exit Function
        ElseIf AStr_Status = "Canceled" Then
            If mObj_DataHandler.GStr_Interactive = "Y" Then
                Result = MsgBox("The previous data collection was canceled." & vbCrLf & "Do you want to refresh data ?", MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question, mVariables.GStr_MsgCap)
                If Result = MsgBoxResult.Cancel Then
                    CollectFiles = False
                    Exit Function
                ElseIf Result = MsgBoxResult.No Then
                    Exit Function
                ElseIf Result = MsgBoxResult.Yes Then
                    GoTo BeginCollection
                End If
            Else
                Exit Function
            End If
        End If
        GoTo BeginCollection2
BeginCollection:
        ' Each pass reads Filekeytables again, which rebuilds the three timestamped names.
        For LInt_Index = 0 To UBound(Filekeytables)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Collector.Zap(Filekeytables(LInt_Index), ObjDataHandler.DbName("."), "[Host Name]=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host))
            Else
                Collector.ZapSQLTable(Filekeytables(LInt_Index), strReportName, "[Host Name]=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host))
            End If
        Next
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Collector.Zap("tblStatus", ObjDataHandler.DbName("."), "Src=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host) & " And ReportName=" & Collector.Quotes(ObjDataHandler.CollectionKey()))
        Else
            Collector.ZapSQLTable("[" & mObj_DataHandler.Gstr_TableTimeStamp & "tblStatus]", strReportName, "Src=" & Collector.Quotes("\\" & ObjDataHandler.GStr_Host) & " And ReportName=" & Collector.Quotes(ObjDataHandler.CollectionKey()))
        End If

BeginCollection2:
        LVar_Resp = CreateObject(("NTFSSecSuiteSupport.ARKInfo"))
        LVar_Resp.bstrInteractive = mObj_DataHandler.GStr_Interactive
        LVar_Resp.ErrorLogFileName = mObj_DataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
        '''''Build the Connection to the backend SQL Database
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' The same pattern as CollectFolders, using the files and file-security tables.
            If mGlob.GetSQLRecordSet(lrsresources, lrsSQLConnct, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & " [" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFiles]" & " where 1=2") = False Then Exit Function
            If mGlob.GetSQLRecordSet(lrsresources, lrsSQLConSec, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & " [" & mObj_DataHandler.Gstr_TableTimeStamp & "tblFileSecurity]" & " where 1=2") = False Then Exit Function
            If mGlob.GetSQLRecordSet(lrsresources, lrsStatus, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & " [" & mObj_DataHandler.Gstr_TableTimeStamp & "tblStatus]" & " where 1=2") = False Then Exit Function
            If mGlob.GetSQLRecordSet(lrsresources, lrsErrorInfo, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from " & " [" & mObj_DataHandler.Gstr_TableTimeStamp & "tblError]" & " where 1=2") = False Then Exit Function

            LVar_Resp.IsMDB = False
            LVar_Resp.rsSQLConnct = lrsSQLConnct
            LVar_Resp.rsSQLConSec = lrsSQLConSec
            LVar_Resp.rsStatus = lrsStatus
            LVar_Resp.rsErrorInfo = lrsErrorInfo
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            LVar_Resp.IsMDB = True
        End If

        ' The collector receives the current property values, so the share list and depth options
        ' must be set before the call.
        LVar_Resp.GetFileDetails(ObjDataHandler.GStr_Host, ObjDataHandler.CollectionKey(), ListOfShares, Enumerate, SubFolderLevel, HideIdenticalPermissions, ObjDataHandler.DbName("."))
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            mGlob.CloseRecordsetEx(lrsSQLConnct)
            mGlob.CloseRecordsetEx(lrsSQLConSec)
            mGlob.CloseRecordsetEx(lrsStatus)
            mGlob.CloseRecordsetEx(lrsErrorInfo)
            mGlob.CloseDBConnectionEx(lrsresources)
        End If
        LVar_Resp = Nothing

        ' Read again so the caller sees the status written by this file collection.
        AStr_Status = NTFSAuditorManager.ReportStatus.GetReportStatusWithTableName("\\" & ObjDataHandler.GStr_Host, ObjDataHandler.CollectionKey(), strReportName, boolInteractive, mObj_DataHandler.Gstr_TableTimeStamp & "tblError", mObj_DataHandler.Gstr_TableTimeStamp & "tblStatus", ReportGenerated)
    End Function
End Class
