' Builds the SQL text for a resource-report grid and runs data collection for that report on one
' host. The active tab string comes from the shared DataHandler with its "Resources-" prefix
' removed. That value selects the field list, the FROM/WHERE join, the grouping and the ordering,
' and Query combines them with any custom field list and filter returned by ARK_Support. Collect
' sends the "Resources-Folders" and "Resources-Files" tabs to CollectFolders and CollectFiles and
' handles every other tab itself. All three read the stored report status, may prompt the user or
' delete the host's old rows, give a late-bound collector object the target database details, and
' then read the status again. Every property reads the handler and the list options at call time,
' so they must be set before Query or a collect method is called.
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' The ProgId attribute registers the class for COM under this name, so callers can create it
''' late-bound from that string instead of referencing the type.
''' </summary>
<System.Runtime.InteropServices.ProgId("Resource_NET.Resource")> Public Class Resource
	''' <summary>
	''' When this equals "Contents", the Folders tab lists only folder names and paths with no
	''' security join. Any other value makes Fields, FromClause and Groupstring produce permission
	''' rows. CollectFolders also passes the value to the collector, so one setting controls both
	''' what is gathered and which columns are queried.
	''' </summary>
	Private mStr_ListOption As String
	''' <summary>
	''' ListOfShares, ListWhat, Enumerate, SubFolderLevel and HideIdenticalPermissions are only
	''' stored in this class. CollectFolders and CollectFiles pass them unchanged to the collector,
	''' and nothing here validates or reads them otherwise.
	''' </summary>
	Private mStr_ListOfShares As String
	Private mInt_ListWhat As Short
	Private mBln_Enumerate As Boolean
	Private mBln_HideIdenticalPermissions As Boolean
	Private mInt_SubFolderLevel As Short
    ''' <summary>
    ''' Starts as a new DataHandler, so properties can be read before the setter runs. Every query
    ''' and collect step reads the tab, host, table timestamp and database names from this object at
    ''' the moment it runs, so replacing it changes all later output.
    ''' </summary>
    Private mObj_DataHandler As New DataHandler

    ''' <summary>
    ''' Write-only entry point for the shared handler, typed as Object for late-bound callers. CType
    ''' throws InvalidCastException when the value is not a DataHandler, and in that case the
    ''' previous handler stays in place.
    ''' </summary>
    Public WriteOnly Property GObj_DataHandler As Object
        Set(value As Object)
            mObj_DataHandler = CType(value, DataHandler)
        End Set
    End Property

	Public Property ListOfShares() As String
		Get
			ListOfShares = mStr_ListOfShares
		End Get
		Set(ByVal Value As String)
			mStr_ListOfShares = Value
		End Set
	End Property
	
	''' <summary>
	''' Read by Fields, FromClause and Groupstring as well as by CollectFolders. A change between
	''' collecting and querying therefore changes the columns requested without changing the data
	''' that was stored.
	''' </summary>
	Public Property ListOption() As String
		Get
			ListOption = mStr_ListOption
		End Get
		Set(ByVal Value As String)
			mStr_ListOption = Value
		End Set
	End Property
	
	Public Property ListWhat() As Short
		Get
			ListWhat = mInt_ListWhat
		End Get
		Set(ByVal Value As Short)
			mInt_ListWhat = Value
		End Set
	End Property
	
	Public Property Enumerate() As Boolean
		Get
			Enumerate = mBln_Enumerate
		End Get
		Set(ByVal Value As Boolean)
			mBln_Enumerate = Value
		End Set
	End Property
	
	Public Property SubFolderLevel() As Short
		Get
			SubFolderLevel = mInt_SubFolderLevel
		End Get
		Set(ByVal Value As Short)
			mInt_SubFolderLevel = Value
		End Set
	End Property
	
	Public Property HideIdenticalPermissions() As Boolean
		Get
			HideIdenticalPermissions = mBln_HideIdenticalPermissions
		End Get
		Set(ByVal Value As Boolean)
			mBln_HideIdenticalPermissions = Value
		End Set
	End Property
	
	''' <summary>
	''' Returns a new one-element copy on each call, so a caller that changes the array does not
	''' affect later calls.
	''' </summary>
	Public ReadOnly Property Categories() As String()
		Get
            Dim StrArr_Categories(0) As String

            StrArr_Categories(0) = "Shares"

            Categories = VB6.CopyArray(StrArr_Categories)
        End Get
	End Property
	
	''' <summary>
	''' Four computer-level category labels, copied in the same way as Categories. Each label
	''' matches a tab name handled by both Fields and FromClause, so a category chosen from this
	''' list has a query definition.
	''' </summary>
	Public ReadOnly Property CompCategories() As String()
		Get
            Dim StrArr_CompCategories(3) As String
            
            StrArr_CompCategories(0) = "Disks"
            StrArr_CompCategories(1) = "Printers"
            StrArr_CompCategories(2) = "Data Sources"
            StrArr_CompCategories(3) = "Scheduled Tasks"
            
            CompCategories = VB6.CopyArray(StrArr_CompCategories)
        End Get
	End Property
	
    ''' <summary>
    ''' Adds grouping only for the Folders and Files tabs. Each grouping list repeats the selected
    ''' columns, so identical rows produced by the security join collapse into one. Every other tab
    ''' gets an empty string, which adds nothing to Query.
    ''' </summary>
    Private ReadOnly Property Groupstring() As String
        Get
            ' based on the tab, set the group strings.
            Select Case Replace(mObj_DataHandler.GStr_Tab, "Resources-", "")
                Case "Folders"
                    ' Contents mode groups on the two columns it selects. The permission mode
                    ' groups on all eight permission columns, matching Fields exactly.
                    If ListOption = "Contents" Then
                        Groupstring = " GROUP BY [Folder Name], [Folder Path]"
                    Else
                        Groupstring = " GROUP BY [Share Name], [Folder Path], [Sub-Folders], [Owner], [User Name], [Security], [Inherited], [Apply To]"
                    End If
                Case "Files"
                    ' Also groups by [SNo], which Fields does not select. The clause from orderby
                    ' sorts on [SNo], and a grouped query can only order by grouped columns.
                    Groupstring = " GROUP BY [Share Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User Name], [Security], [Inherited], [Apply To], [SNo]"
                Case Else
                    Groupstring = ""
            End Select
        End Get
    End Property


    Private ReadOnly Property orderby() As String
        Get
            ' Starts as Nothing, which concatenates as an empty string in Query, so only the Files
            ' tab gets an ORDER BY.
            orderby = Nothing
            Select Case Replace(mObj_DataHandler.GStr_Tab, "Resources-", "")
                Case "Files"
                    ' Sorts by [SNo] first. Rows with equal numbers are then ordered by
                    ' [Folder/File Type] values, descending.
                    orderby = " ORDER BY [SNo], [Folder/File Type] DESC"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Each branch returns the FROM part and also opens a WHERE clause on the host. That open WHERE
    ''' is why Query joins a filter with " And ". Access branches use bare table names. SQL Server
    ''' branches qualify each table as [database].dbo.[prefix + timestamp + table], so with database
    ''' D, prefix P_ and timestamp T1_, tblDisk becomes [D].dbo.[P_T1_tblDisk].
    ''' </summary>
    Private ReadOnly Property FromClause() As String
		Get
            Select Case Replace(mObj_DataHandler.GStr_Tab, "Resources-", "")
                Case "Shares"
                    ' Host values are compared with two backslashes in front: host SRV1 is matched
                    ' as \\SRV1 after passing through Quotes. The same prefix is used when old
                    ' rows are deleted and when status is read.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' Pairs each disk row with the security rows on the same host whose
                        ' SecShareName equals the row's [Share Name], giving one output row per
                        ' share and security entry.
                        FromClause = " From tblDisk, tblDiskSecurity Where tblDisk.[Host Name]=" & _
                        Quotes("\\" & mObj_DataHandler.GStr_Host) & _
                        " And tblDisk.[Host Name] = tblDiskSecurity.[Host Name]" & _
                        " And [Share Name]=SecShareName"
                    Else
                        ' Same join as the Access branch, except that every table reference,
                        ' including the columns in the host comparison, is qualified by database,
                        ' dbo schema and the prefixed, timestamped table name.
                        FromClause = " From [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblDisk],[" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity] " & _
                        "Where [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblDisk].[Host Name]=" & Quotes("\\" & mObj_DataHandler.GStr_Host) & " And [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblDisk].[Host Name] =[" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity].[Host Name] And [Share Name]=SecShareName"
                    End If
                Case "Folders"
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' Contents mode reads tblFolders alone, because the security table is
                        ' needed only for the permission columns selected in the other mode.
                        If ListOption = "Contents" Then
                            FromClause = " From tblFolders Where tblFolders.[Host Name]=" & _
                            Quotes("\\" & mObj_DataHandler.GStr_Host)
                        Else
                            ' Security rows must match on host, share, folder path and sub-folder
                            ' name together. This keeps the entries of one folder from attaching
                            ' to a folder with the same name under another path or share.
                            FromClause = " From tblFolders, tblFolderSecurity Where tblFolders.[Host Name]=" & _
                            Quotes("\\" & mObj_DataHandler.GStr_Host) & _
                            " And tblFolders.[Host Name] = tblFolderSecurity.[Host Name]" & _
                            " And [Sub-Folders]= [SecFolderName]" & _
                            " And [Folder Path]=[SecFolderPath]" & _
                            " And [Share Name]=[SecShareName]"
                        End If
                    Else
                        If ListOption = "Contents" Then
                            ' Contents mode on SQL Server, again without the security table,
                            ' filtering only by the qualified host column.
                            FromClause = " From [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders] " & _
                                    "Where [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders].[Host Name]=" & Quotes("\\" & mObj_DataHandler.GStr_Host)
                        Else
                            FromClause = " From [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders],[" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolderSecurity] " & _
                           "Where [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders].[Host Name]=" & Quotes("\\" & mObj_DataHandler.GStr_Host) & " And [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders].[Host Name] =[" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolderSecurity].[Host Name] And [Sub-Folders]= [SecFolderName] And [Folder Path]=[SecFolderPath] And [Share Name]=[SecShareName]"
                        End If
                    End If
                Case "Files"
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' File security rows are matched on host, share, path and name, in the
                        ' same way as the folder join. Name and path alone would pair same-named
                        ' files across shares.
                        FromClause = " From tblFiles, tblFileSecurity Where tblFiles.[Host Name]=" & _
                        Quotes("\\" & mObj_DataHandler.GStr_Host) & _
                        " And tblFiles.[Host Name] = tblFileSecurity.[Host Name]" & _
                        " And [Folder/File Name]=[SecFolder/FileName]" & _
                        " And [Folder/File Path]= [SecFolder/FilePath]" & _
                        " And [Share Name]=[SecShareName]"
                    Else
                        FromClause = " From [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFiles],[" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFileSecurity] " & _
                            "Where [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFiles].[Host Name]=" & Quotes("\\" & mObj_DataHandler.GStr_Host) & " And [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFiles].[Host Name] =[" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFileSecurity].[Host Name] And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]= [SecFolder/FilePath] And [Share Name]=[SecShareName]"
                    End If
                ' The Disks and Replication branches use the bare table name on both back ends.
                Case "Disks"
                    FromClause = " From tblDrive Where [Host Name]=" & _
                     Quotes("\\" & mObj_DataHandler.GStr_Host)
                Case "Printers"
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        FromClause = " From tblPrinter Where [Host Name]=" & _
                    Quotes("\\" & mObj_DataHandler.GStr_Host)
                    Else
                        ' The Printers, Current Sessions, Open Files, Data Sources, Scheduled
                        ' Tasks and Others branches differ only in table name. On SQL Server the
                        ' host filter is on an unqualified column, because only one table is read.
                        FromClause = " From [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblPrinter] Where [Host Name]=" & Quotes("\\" & mObj_DataHandler.GStr_Host)
                    End If
                Case "Current Sessions"
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        FromClause = " From tblCurrent Where [Host Name]=" & _
                    Quotes("\\" & mObj_DataHandler.GStr_Host)
                    Else
                        FromClause = " From [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblCurrent] Where [Host Name]=" & Quotes("\\" & mObj_DataHandler.GStr_Host)
                    End If
                Case "Replication"
                    FromClause = " From tblReplications Where [Host Name]=" & _
                Quotes("\\" & mObj_DataHandler.GStr_Host)
                Case "Open Files"
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        FromClause = " From tblOpenFiles Where [Host Name]=" & _
                    Quotes("\\" & mObj_DataHandler.GStr_Host)
                    Else
                        FromClause = " From [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblOpenFiles] Where [Host Name]=" & Quotes("\\" & mObj_DataHandler.GStr_Host)
                    End If
                Case "Data Sources"
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        FromClause = " From tblDSN Where [Host Name]=" & _
                    Quotes("\\" & mObj_DataHandler.GStr_Host)
                    Else
                        FromClause = " From [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblDSN] Where [Host Name]=" & Quotes("\\" & mObj_DataHandler.GStr_Host)
                    End If
                Case "Scheduled Tasks"
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        FromClause = " From tblScheduledTasks Where [Host Name]=" & _
                    Quotes("\\" & mObj_DataHandler.GStr_Host)
                    Else
                        FromClause = " From [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblScheduledTasks] Where [Host Name]=" & Quotes("\\" & mObj_DataHandler.GStr_Host)
                    End If
                Case "Others"
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        FromClause = " From tblOther Where [Host Name]=" & _
                       Quotes("\\" & mObj_DataHandler.GStr_Host)
                    Else
                        FromClause = " From [" & ADConnectionManager.GetSQLDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblOther] Where [Host Name]=" & Quotes("\\" & mObj_DataHandler.GStr_Host)
                    End If
                ' An unrecognised tab gets an empty clause, so Query and DefaultQuery produce no
                ' FROM part at all.
                Case Else
                    FromClause = ""
            End Select
        End Get
	End Property


    ''' <summary>
    ''' Lists the bracketed table names whose rows for this host Collect deletes before a refresh.
    ''' For single-table tabs on SQL Server, Collect also uses element 0 to open the schema
    ''' recordset. Shares, Disks and Others share the same three tables, matching the three
    ''' recordsets Collect opens for those tabs.
    ''' </summary>
    Public ReadOnly Property Tables() As String()
        Get
            ' Starts as Nothing. Tabs not listed below, including Folders and Files, leave it so;
            ' Collect sends those two tabs elsewhere before it reads this property.
            Dim StrArr_Tables() As String = Nothing
            Select Case Replace(mObj_DataHandler.GStr_Tab, "Resources-", "")
                Case "Shares", "Disks", "Others"
                    ' ReDim with upper bound 2 gives three slots, indexes 0 to 2, matching the
                    ' three assignments in each branch and the loop bound that Collect takes from
                    ' UBound.
                    ReDim StrArr_Tables(2)
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        StrArr_Tables(0) = "[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblDisk]"
                        StrArr_Tables(1) = "[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity]"
                        StrArr_Tables(2) = "[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblOther]"
                    Else
                        StrArr_Tables(0) = "[tblDisk]"
                        StrArr_Tables(1) = "[tblDiskSecurity]"
                        StrArr_Tables(2) = "[tblOther]"
                    End If

                Case "Printers"
                    ReDim StrArr_Tables(0)
                    ' Printers switches names by back end. The single-table tabs below always
                    ' build the prefixed, timestamped form.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        StrArr_Tables(0) = "[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblPrinter]"
                    Else
                        StrArr_Tables(0) = "[tblPrinter]"
                    End If

                Case "Scheduled Tasks"
                    ReDim StrArr_Tables(0)
                    StrArr_Tables(0) = "[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblScheduledTasks]"

                Case "Current Sessions"
                    ReDim StrArr_Tables(0)
                    StrArr_Tables(0) = "[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblCurrent]"

                Case "Replication"
                    ReDim StrArr_Tables(0)
                    StrArr_Tables(0) = "[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblReplications]"

                Case "Open Files"
                    ReDim StrArr_Tables(0)
                    StrArr_Tables(0) = "[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblOpenFiles]"

                Case "Data Sources"
                    ReDim StrArr_Tables(0)
                    StrArr_Tables(0) = "[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblDSN]"

            End Select
            ' Returns a copy, so a caller that edits the array cannot change the names used by a
            ' later call.
            Tables = VB6.CopyArray(StrArr_Tables)
        End Get
    End Property
	
	''' <summary>
	''' Column list for the Select. Query replaces it with a custom list whenever ARK_Support
	''' returns a non-empty one, and DefaultQuery always uses it.
	''' </summary>
	Public ReadOnly Property Fields() As String
		Get
            Select Case Replace(mObj_DataHandler.GStr_Tab, "Resources-", "")
                Case "Shares"
                    Fields = "[Share Name], [Path], [User Name], [Security], [maximum uses], [Comment]"
                Case "Folders"
                    ' Both lists must stay identical to the matching lists in Groupstring, because
                    ' each non-aggregated selected column has to appear in the GROUP BY.
                    If ListOption = "Contents" Then
                        Fields = "[Folder Name], [Folder Path]"
                    Else
                        Fields = "[Share Name], [Folder Path], [Sub-Folders], [Owner], [User Name], [Security], [Inherited], [Apply To]"
                    End If
                Case "Files"
                    ' Must match the Files grouping list except for [SNo], which is grouped and
                    ' sorted on but not selected.
                    Fields = "[Share Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User Name], [Security], [Inherited], [Apply To]"
                Case "Disks"
                    ' Only Capacity is renamed, to [Capacity (MB)]. The other disk columns already
                    ' carry their display names.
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
                    ' Selects every task column in display order. The grid shows them in the order
                    ' listed here.
                    Fields = "[Task Name], [Application], [Start in], [Run As], [Enabled], [Comments], [Schedule Description], [Next Run Time], [Last Run Time], [Status], [Last Result], [Creator],[Delete if not scheduled again],[Start if idle],[Stop if ceases to idle],[Dont start if on batteries],[Stop if going on batteries],[Wake computer to run task]"
                Case "Others"
                    Fields = "[Resource Name], [maximum uses], [Path]"
                Case Else
                    Fields = ""
            End Select

		End Get
	End Property
	
	
	
    ''' <summary>
    ''' Tables emptied for this host by CollectFolders before a folder refresh: shares, folders and
    ''' folder security. Each name carries the SQL prefix and the table timestamp.
    ''' </summary>
    Private ReadOnly Property ProductFiles() As String()
        Get
            Dim StrArr_ProductFiles(2) As String
            StrArr_ProductFiles(0) = "[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblShares]"
            StrArr_ProductFiles(1) = "[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolders]"
            StrArr_ProductFiles(2) = "[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFolderSecurity]"
            ProductFiles = VB6.CopyArray(StrArr_ProductFiles)
        End Get
    End Property

    ''' <summary>
    ''' File counterpart of ProductFiles, emptied by CollectFiles. It shares tblShares with the
    ''' folder list, so a refresh of either kind removes the host's share rows.
    ''' </summary>
    Private ReadOnly Property FPProductFiles() As String()
        Get
            Dim StrArr_FPProductFiles(2) As String
            StrArr_FPProductFiles(0) = "[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblShares]"
            StrArr_FPProductFiles(1) = "[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFiles]"
            StrArr_FPProductFiles(2) = "[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFileSecurity]"
            FPProductFiles = VB6.CopyArray(StrArr_FPProductFiles)
        End Get
    End Property

    ''' <summary>
    ''' Custom field list from ARK_Support for the current handler. When it is empty, Query falls
    ''' back to Fields.
    ''' </summary>
    Private ReadOnly Property CustomQuery() As String
        Get
            CustomQuery = ARK_Support.GetCustom(mObj_DataHandler)
        End Get
    End Property
	
    ''' <summary>
    ''' Filter condition from ARK_Support without a leading keyword. Query adds " And " because
    ''' FromClause has already opened the WHERE clause.
    ''' </summary>
    Private ReadOnly Property Filter() As String
		Get
            Filter = ARK_Support.GetFilter(mObj_DataHandler)
		End Get
	End Property
	
	''' <summary>
	''' Select with the standard field list and host condition only. It ignores custom fields,
	''' filters, grouping and ordering, so for Folders and Files it can return duplicate joined rows
	''' that Query would group.
	''' </summary>
	Public ReadOnly Property DefaultQuery() As String
		Get
            If (Replace(mObj_DataHandler.GStr_Tab, "Resources-", "") = "Disk") Then
                DefaultQuery = "Select  [Drive], Capacity, SpaceUsed, SpaceFree" & FromClause()
            Else
                DefaultQuery = "Select  " & Fields & FromClause()
            End If
		End Get
	End Property
	
	''' <summary>
	''' Builds the full grid query from five parts in a fixed order: field list, FROM/WHERE, filter,
	''' GROUP BY, ORDER BY. The order matters because the filter extends the WHERE that FromClause
	''' opened, and grouping must follow it.
	''' </summary>
	Public ReadOnly Property Query() As String
		Get
            Dim StrQuery As String
            Dim StrFilter As String
            Dim StrField As String
			' The custom text replaces the whole field list rather than adding to it. A custom
			' list on the Folders or Files tab must therefore still fit the fixed GROUP BY that
			' follows.
			StrQuery = CustomQuery
			StrField = StrQuery
			
			If Len(StrField) = 0 Then
				StrField = Fields
			End If
			StrFilter = Filter
			' An empty filter adds nothing, so the host condition stands alone.
			If Len(StrFilter) <> 0 Then
				StrFilter = " And " & StrFilter
			End If
			
            ' Example on Access: tab Resources-Printers, host SRV1, no custom list, filter [Port
            ' Name]='LPT1:' gives Select  [Printer Name], [Share Name], [Port Name], [Comment],
            ' [Driver Name] From tblPrinter Where [Host Name]=(\\SRV1 through Quotes) And [Port
            ' Name]='LPT1:', with no grouping or ordering added.
            Query = "Select  " & StrField & FromClause() & StrFilter & Groupstring() & orderby()
		End Get
	End Property
	
	''' <summary>
	''' Both flags call ARK_Support again rather than caching, so they reflect the handler's state
	''' at the moment they are read.
	''' </summary>
	Public ReadOnly Property IsFiltered() As Boolean
		Get
			IsFiltered = Not (Len(ARK_Support.GetFilter(mObj_DataHandler)) = 0)
        End Get
	End Property
	
	Public ReadOnly Property IsCustomized() As Boolean
		Get
			IsCustomized = Not (Len(ARK_Support.GetCustom(mObj_DataHandler)) = 0)
		End Get
	End Property
	
    ''' <summary>
    ''' Returns True in every case except when the user picks Cancel at the canceled-collection
    ''' prompt, or when a folder or file route returns False. AStr_Status and ReportGeneratedDate
    ''' are ByRef outputs filled from the stored report status.
    ''' </summary>
    Public Function Collect(ByRef AStr_Status As String, ByVal ABForced As Boolean, Optional ByRef ReportGeneratedDate As String = "") As Boolean
        Dim StrMDBPath As String
        Dim IntIdx As Short
        Dim Obj_Collectionobject As Object
        Dim Dlg_Result As MsgBoxResult

        StrMDBPath = String.Empty
        Dim RstSQLConnect As Object = Nothing
        Dim RstSQLConSecurity As Object = Nothing
        Dim RstSQLConShother As Object = Nothing
        Dim RstStatus As Object = Nothing
        Dim RstErrorInfo As Object = Nothing
        Dim RstOleDBCon As Object = Nothing

        Dim BlnInteractive As Boolean

        BlnInteractive = False

        With mObj_DataHandler
            ' BlnInteractive copies the "Y" flag. In this method it is used only for the status
            ' read after collection; the earlier read and the prompts test the flag directly.
            If (.GStr_Interactive = "Y") Then
                BlnInteractive = True
            Else
                BlnInteractive = False
            End If

            ' Removes the grid's columns before any collection path runs, including the folder and
            ' file routes below.
            If (Not .GGrid Is Nothing) Then .GGrid.ColumnCount = 0

            ' Folders and files use their own tables and collector calls, so they are handed off
            ' before any status check or deletion here.
            If .GStr_Tab = "Resources-Folders" Then
                Return CollectFolders(AStr_Status, ABForced, ReportGeneratedDate:=ReportGeneratedDate)

            ElseIf .GStr_Tab = "Resources-Files" Then
                Return CollectFiles(AStr_Status, ABForced, ReportGeneratedDate)

            Else
                ' Set early, so the exits for Error, Done, a No answer, a non-interactive stop or
                ' a failed recordset open all return True.
                Collect = True
                ' StrMDBPath holds the Access database path or the SQL Server database name. Both
                ' status reads below use it.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    'Call Function to check data was already collected or not?
                    StrMDBPath = .DbName(".")
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    StrMDBPath = .SingleSQLDbName(".")
                End If
                ' Without ABForced, the stored status decides. Error stops. Done stops unless an
                ' interactive user asks to refresh. Canceled prompts or stops. Any other status
                ' continues to a new collection without deleting old rows, because Dlg_Result
                ' keeps its zero default.
                If Not ABForced Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        AStr_Status = GetReportStatus("\\" & .GStr_Host, .CollectionKey, StrMDBPath, (mObj_DataHandler.GStr_Interactive = "Y"), .GetTableResName("."), ReportGeneratedDate)
                    Else
                        AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, StrMDBPath, (mObj_DataHandler.GStr_Interactive = "Y"), ADConnectionManager.GetSQLTablesName & .Gstr_TableTimeStamp & "tblError", ADConnectionManager.GetSQLTablesName & .Gstr_TableTimeStamp & "tblStatus", ReportGeneratedDate)
                    End If
                    ' Stops with the status left as Error and the function result True.
                    If AStr_Status = "Error" Then Exit Function
                    ' For a finished report, an interactive user may choose a refresh. Yes deletes
                    ' the host's rows from every table in Tables and its status row, sets the
                    ' status to Not Collected, and continues to collection.
                    If AStr_Status = "Done" Then
                        If (mObj_DataHandler.GStr_Interactive = "Y") Then
                            Dim ObdlgResult As DialogResult
                            ObdlgResult = New DialogResult
                            ' ReportGeneratedDate was filled by the status read above, so the
                            ' prompt shows the date of the stored report.
                            ObdlgResult = MessageBox.Show("The report has been collected on " & ReportGeneratedDate & ". Do you want to refresh the report?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            If ObdlgResult = Windows.Forms.DialogResult.Yes Then
                                'case 2 refresh main applicaton on no active frame
                                AStr_Status = "Not Collected"
                                For IntIdx = 0 To UBound(Tables)
                                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                        Zap(Tables(IntIdx), .DbName("."), "[Host Name]=" & _
                                       Quotes("\\" & .GStr_Host))
                                    Else
                                        ZapSQLTable(Tables(IntIdx), .SingleSQLDbName("."), "[Host Name]=" & _
                                       Quotes("\\" & .GStr_Host))
                                    End If
                                Next
                                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    Zap("tblStatus", .DbName("."), "Src=" & Quotes("\\" & .GStr_Host) & " And ReportName=" & Quotes(.CollectionKey))
                                Else
                                    ZapSQLTable(ADConnectionManager.GetSQLTablesName & .Gstr_TableTimeStamp & "tblStatus", .SingleSQLDbName("."), "Src=" & Quotes("\\" & .GStr_Host) & " And ReportName=" & Quotes(.CollectionKey))
                                End If
                            Else
                                ' A No answer keeps the existing report and does no collection.
                                Exit Function
                            End If
                        Else
                            ' A non-interactive run never refreshes a finished report unless
                            ' ABForced is set.
                            Exit Function
                        End If
                    End If

                    If AStr_Status = "Canceled" Then
                        If (mObj_DataHandler.GStr_Interactive = "Y") Then
                            ' OkCancel (1) plus AbortRetryIgnore (2) gives style value 3, the
                            ' YesNoCancel button set, so the answer can be Yes, No or Cancel.
                            Dlg_Result = MsgBox("The previous data collection was canceled." _
                            & vbCrLf & "Do you want to refresh data ?", MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, mVariables.GStr_MsgCap)

                            ' Cancel returns False. No returns True and keeps the old data. Yes
                            ' falls through to the deletion block below.
                            If Dlg_Result = MsgBoxResult.Cancel Then
                                Collect = False
                                Exit Function
                            ElseIf Dlg_Result = MsgBoxResult.No Then
                                Exit Function
                            End If
                        Else
                            ' A non-interactive run stops at a canceled collection rather than
                            ' deciding to refresh.
                            Exit Function
                        End If
                    End If
                End If

                ' Deletes old data when forced, or after a Yes at the canceled prompt. After the
                ' Done prompt, Dlg_Result is still zero (MsgBoxResult.Yes is 6), so the deletion
                ' that path already did is not repeated.
                If ABForced OrElse Dlg_Result = MsgBoxResult.Yes Then
                    For IntIdx = 0 To UBound(Tables)
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            Zap(Tables(IntIdx), .DbName("."), "[Host Name]=" & _
                           Quotes("\\" & .GStr_Host))
                        Else
                            ZapSQLTable(Tables(IntIdx), .SingleSQLDbName("."), "[Host Name]=" & _
                           Quotes("\\" & .GStr_Host))
                        End If
                    Next
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' Status rows are keyed by Src (the backslash-prefixed host) and
                        ' ReportName (the collection key), so only this host's entry for this
                        ' report is removed.
                        Zap("tblStatus", .DbName("."), "Src=" & Quotes("\\" & .GStr_Host) & " And ReportName=" & Quotes(.CollectionKey))
                    Else
                        ZapSQLTable(ADConnectionManager.GetSQLTablesName & .Gstr_TableTimeStamp & "tblStatus", .SingleSQLDbName("."), "Src=" & Quotes("\\" & .GStr_Host) & " And ReportName=" & Quotes(.CollectionKey))
                    End If
                End If

                ' Late-bound COM collector. Every member below is resolved at run time, so a
                ' misspelled member or a missing registration fails only when that line runs.
                Obj_Collectionobject = CreateObject("NTFSSecSuiteSupport.ARKInfo")

                Obj_Collectionobject.bstrInteractive = mObj_DataHandler.GStr_Interactive
                ' The log name is appended straight to GStr_Path, so that path must already end
                ' with a separator.
                Obj_Collectionobject.ErrorLogFileName = mObj_DataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    Select Case Replace(mObj_DataHandler.GStr_Tab, "Resources-", "")
                        Case "Shares", "Disks", "Others"
                            ' The condition 1=2 returns no rows, giving recordsets that carry only
                            ' each table's columns. Each open receives the same RstOleDBCon
                            ' variable. If any open fails, the method returns True with the status
                            ' unchanged and no collection.
                            If Not GetSQLRecordSet(RstOleDBCon, RstSQLConnect, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblDisk] where 1=2") Then Exit Function
                            If Not GetSQLRecordSet(RstOleDBCon, RstSQLConSecurity, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity] where 1=2") Then Exit Function
                            If Not GetSQLRecordSet(RstOleDBCon, RstSQLConShother, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblOther] where 1=2") Then Exit Function
                            Obj_Collectionobject.rsSQLConnct = RstSQLConnect
                            Obj_Collectionobject.rsSQLConSec = RstSQLConSecurity
                            Obj_Collectionobject.rsShareothers = RstSQLConShother
                        Case Else
                            ' Single-table tabs get one recordset, opened on the first name from
                            ' Tables.
                            If Not GetSQLRecordSet(RstOleDBCon, RstSQLConnect, ADConnectionManager.GetSQLDBName, "Select * from " & Tables(0) & " where 1=2") Then Exit Function
                            Obj_Collectionobject.rsSQLConnct = RstSQLConnect
                    End Select

                    ' Every SQL Server run also gets status and error recordsets, whatever the
                    ' tab.
                    If Not GetSQLRecordSet(RstOleDBCon, RstStatus, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblStatus] where 1=2") Then Exit Function
                    If Not GetSQLRecordSet(RstOleDBCon, RstErrorInfo, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblError] where 1=2") Then Exit Function

                    ' IsMDB tells the collector which back end the run targets. Only the SQL
                    ' Server path sets the recordset members.
                    Obj_Collectionobject.IsMDB = False
                    Obj_Collectionobject.rsStatus = RstStatus
                    Obj_Collectionobject.rsErrorInfo = RstErrorInfo

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Obj_Collectionobject.IsMDB = True
                End If

                Dim StrUserName As String = String.Empty
                Dim StrPassword As String = String.Empty
                Dim BytError_Count As Short = 1
                Dim StrErrorString As String = String.Empty

                'get the user name and password for the domain
                ADConnectionManager.GetUserNamePasswordForDomain(.GstrCustomDomainName, StrUserName, StrPassword)

                'get the user name and password for host
                If String.IsNullOrEmpty(StrUserName) Or String.IsNullOrEmpty(StrPassword) Then
                    ' Falls back to the credentials stored for the host when the custom-domain
                    ' lookup left either the user name or the password empty.
                    ADConnectionManager.GetUserNamePasswordForDomain(.GStrHost, StrUserName, StrPassword)
                End If

                ' Passes the host without the backslash prefix, unlike the status and delete
                ' calls. It also passes the Access path from DbName on both back ends.
                Obj_Collectionobject.GetResourceDetails(.GStr_Host, StrUserName, StrPassword, .CollectionKey, .DbName("."))

                '**Objects are to be closed very fast.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ' Closes the recordsets first and the connection they were opened on last.
                    ' Access runs opened none, so nothing is closed for them.
                    Call CloseRecordsetEx(RstSQLConnect)
                    Call CloseRecordsetEx(RstSQLConSecurity)
                    Call CloseRecordsetEx(RstSQLConShother)
                    Call CloseRecordsetEx(RstStatus)
                    Call CloseRecordsetEx(RstErrorInfo)
                    Call CloseDBConnectionEx(RstOleDBCon)
                End If

                'Last collected date may be changed.
                Obj_Collectionobject = Nothing

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Reads the status again, so AStr_Status and ReportGeneratedDate describe the
                    ' run that just finished rather than the earlier state.
                    AStr_Status = GetReportStatus("\\" & .GStr_Host, .CollectionKey, StrMDBPath, BlnInteractive, .GetTableResName("."), ReportGeneratedDate)
                Else
                    AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, StrMDBPath, BlnInteractive, ADConnectionManager.GetSQLTablesName & .Gstr_TableTimeStamp & "tblError", ADConnectionManager.GetSQLTablesName & .Gstr_TableTimeStamp & "tblStatus", ReportGeneratedDate)
                End If

            End If
        End With
    End Function

    ''' <summary>
    ''' Follows the Collect flow for folder permissions, with three differences. A finished report
    ''' returns at once with no refresh prompt. The deleted tables come from ProductFiles. The
    ''' collector receives every list option.
    ''' </summary>
    Public Function CollectFolders(ByRef AStr_Status As String, ByVal ABForced As Boolean, ByRef ReportGeneratedDate As String) As Boolean
        Dim StrMDBPath As String
        Dim IntIdx As Short
        Dim Obj_Collectionobject As Object
        Dim Dlg_Result As MsgBoxResult

        Dim RstSQLConnect As Object = Nothing
        Dim RstSQLConSecurity As Object = Nothing
        Dim RstStatus As Object = Nothing
        Dim RstErrorInfo As Object = Nothing
        Dim RstOleDBCon As Object = Nothing

        Dim BlnInteractive As Boolean

        StrMDBPath = String.Empty
        With mObj_DataHandler
            If Not .GGrid Is Nothing Then
                .GGrid.ColumnCount = 0
            End If
            If (.GStr_Interactive = "Y") Then
                BlnInteractive = True
            Else
                BlnInteractive = False
            End If
            CollectFolders = True

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'Call Function to check data was already collected or not?
                StrMDBPath = .DbName(".")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StrMDBPath = .SingleSQLDbName(".")
            End If
            If Not ABForced Then
                ' IIf chooses the database and table names for each back end. IIf evaluates both
                ' of its branches, so the SQL names are built even on Access, though only the
                ' matching one is passed.
                AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), StrMDBPath), BlnInteractive, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, "tblError", ADConnectionManager.GetSQLTablesName & .Gstr_TableTimeStamp & "tblError"), IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, "tblStatus", ADConnectionManager.GetSQLTablesName & .Gstr_TableTimeStamp & "tblStatus"), ReportGeneratedDate)
                If AStr_Status = "Error" Then Exit Function
                ' A finished report is kept without asking; only ABForced or a Yes after a
                ' canceled run leads to deletion.
                If AStr_Status = "Done" Then Exit Function

                If AStr_Status = "Canceled" Then
                    If mObj_DataHandler.GStr_Interactive = "Y" Then
                        Dlg_Result = MsgBox("The previous data collection was canceled." _
                        & vbCrLf & "Do you want to refresh data ?", MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, mVariables.GStr_MsgCap)

                        ' Same three-way answer as in Collect: Cancel returns False, No returns
                        ' True, and Yes continues to deletion.
                        If Dlg_Result = MsgBoxResult.Cancel Then
                            CollectFolders = False
                            Exit Function
                        ElseIf Dlg_Result = MsgBoxResult.No Then
                            Exit Function
                        End If
                    Else
                        Exit Function
                    End If
                End If
            End If

            ' Dlg_Result is zero unless a Yes was given, so an unforced run with any other status
            ' collects without deleting.
            If ABForced OrElse Dlg_Result = MsgBoxResult.Yes Then
                'case 2 refresh main applicaton on no active frame
                For IntIdx = 0 To UBound(ProductFiles)
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Zap(ProductFiles(IntIdx), StrMDBPath, "[Host Name]=" & _
                       Quotes("\\" & .GStr_Host))
                    Else
                        ZapSQLTable(ProductFiles(IntIdx), StrMDBPath, "[Host Name]=" & _
                       Quotes("\\" & .GStr_Host))
                    End If
                Next
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Zap("tblStatus", .DbName("."), "Src=" & Quotes("\\" & .GStr_Host) & " And ReportName=" & Quotes(.CollectionKey))
                Else
                    ' Removes only this host's status row for this collection key, so other
                    ' reports in the same table are untouched.
                    ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & .Gstr_TableTimeStamp & "tblStatus]", StrMDBPath, "Src=" & Quotes("\\" & .GStr_Host) & " And ReportName=" & Quotes(.CollectionKey))
                End If
            End If

            Obj_Collectionobject = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            Obj_Collectionobject.bstrInteractive = mObj_DataHandler.GStr_Interactive
            Obj_Collectionobject.ErrorLogFileName = mObj_DataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                'For Sql Server Connection
                If Not GetSQLRecordSet(RstOleDBCon, RstSQLConnect, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & .Gstr_TableTimeStamp & "tblFolders] where 1=2") Then Exit Function
                If Not GetSQLRecordSet(RstOleDBCon, RstSQLConSecurity, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & .Gstr_TableTimeStamp & "tblFolderSecurity] where 1=2") Then Exit Function
                If Not GetSQLRecordSet(RstOleDBCon, RstStatus, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & .Gstr_TableTimeStamp & "tblStatus] where 1=2") Then Exit Function
                If Not GetSQLRecordSet(RstOleDBCon, RstErrorInfo, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & .Gstr_TableTimeStamp & "tblError] where 1=2") Then Exit Function
                Obj_Collectionobject.IsMDB = False
                Obj_Collectionobject.rsSQLConnct = RstSQLConnect
                Obj_Collectionobject.rsSQLConSec = RstSQLConSecurity
                Obj_Collectionobject.rsStatus = RstStatus
                Obj_Collectionobject.rsErrorInfo = RstErrorInfo
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Obj_Collectionobject.IsMDB = True
            End If

            ' On Access, StrMDBPath carries the database file path; on SQL Server it carries the
            ' database name.
            Obj_Collectionobject.GetFolderDetails(.GStr_Host, .CollectionKey, ListOfShares, ListOption, ListWhat, Enumerate, SubFolderLevel, HideIdenticalPermissions, StrMDBPath)
            '**Objects are to be closed very fast.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Call CloseRecordsetEx(RstSQLConnect)
                Call CloseRecordsetEx(RstSQLConSecurity)
                Call CloseRecordsetEx(RstStatus)
                Call CloseRecordsetEx(RstErrorInfo)
                Call CloseDBConnectionEx(RstOleDBCon)
            End If

            ' Drops the collector reference after the recordsets and connection are closed.
            Obj_Collectionobject = Nothing

            ' Reads the status again with the same back-end choice as the first read, refreshing
            ' both ByRef outputs.
            AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), StrMDBPath), BlnInteractive, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, "tblError", ADConnectionManager.GetSQLTablesName & .Gstr_TableTimeStamp & "tblError"), IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, "tblStatus", ADConnectionManager.GetSQLTablesName & .Gstr_TableTimeStamp & "tblStatus"), ReportGeneratedDate)

        End With
    End Function

    ''' <summary>
    ''' Mirrors CollectFolders for file permissions, deleting FPProductFiles instead. Its date
    ''' output is named ReportGenerated.
    ''' </summary>
    Public Function CollectFiles(ByRef AStr_Status As String, ByVal ABForced As Boolean, ByRef ReportGenerated As String) As Boolean
        Dim StrMDBPath As String
        Dim IntIdx As Short
        Dim Obj_Collectionobject As Object
        Dim Dlg_Result As MsgBoxResult

        Dim RstSQLConnect As Object = Nothing
        Dim RstSQLConSecurity As Object = Nothing
        Dim RstStatus As Object = Nothing
        Dim RstErrorInfo As Object = Nothing
        Dim RstOleDBCon As Object = Nothing
        StrMDBPath = String.Empty
        Dim BlnInteractive As Boolean

        With mObj_DataHandler
            If Not .GGrid Is Nothing Then
                .GGrid.ColumnCount = 0
            End If
            CollectFiles = True
            If (.GStr_Interactive = "Y") Then
                BlnInteractive = True
            Else
                BlnInteractive = False
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'Call Function to check data was already collected or not?
                StrMDBPath = .DbName(".")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StrMDBPath = .SingleSQLDbName(".")
            End If

            If Not ABForced Then
                ' Unlike CollectFolders, this read always passes the SQL-style error and status
                ' table names.
                AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, StrMDBPath, BlnInteractive, ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblError", ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblStatus", ReportGenerated)
                If AStr_Status = "Error" Then Exit Function
                ' As with folders, a finished report ends the call and keeps the old data.
                If AStr_Status = "Done" Then Exit Function

                If AStr_Status = "Canceled" Then
                    If mObj_DataHandler.GStr_Interactive = "Y" Then
                        Dlg_Result = MsgBox("The previous data collection was canceled." _
                        & vbCrLf & "Do you want to refresh data ?", MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, mVariables.GStr_MsgCap)

                        If Dlg_Result = MsgBoxResult.Cancel Then
                            CollectFiles = False
                            Exit Function
                        ElseIf Dlg_Result = MsgBoxResult.No Then
                            Exit Function
                        End If
                    Else
                        Exit Function
                    End If
                End If
            End If

            ' Runs only when forced or after a Yes; otherwise any stored rows stay and the
            ' collector adds to them.
            If ABForced OrElse Dlg_Result = MsgBoxResult.Yes Then
                'case 2 refresh main applicaton on no active frame
                For IntIdx = 0 To UBound(FPProductFiles)
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' On Access, deletion uses DbName directly, while the SQL branch uses
                        ' StrMDBPath.
                        Zap(FPProductFiles(IntIdx), .DbName("."), "[Host Name]=" & _
                       Quotes("\\" & .GStr_Host))
                    Else
                        ZapSQLTable(FPProductFiles(IntIdx), StrMDBPath, "[Host Name]=" & _
                       Quotes("\\" & .GStr_Host))
                    End If
                Next

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Zap("tblStatus", .DbName("."), "Src=" & Quotes("\\" & .GStr_Host) & " And ReportName=" & Quotes(.CollectionKey))
                Else
                    ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblStatus]", StrMDBPath, "Src=" & Quotes("\\" & .GStr_Host) & " And ReportName=" & Quotes(.CollectionKey))
                End If
            End If


            Obj_Collectionobject = CreateObject("NTFSSecSuiteSupport.ARKInfo")

            Obj_Collectionobject.bstrInteractive = mObj_DataHandler.GStr_Interactive
            Obj_Collectionobject.ErrorLogFileName = mObj_DataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                'For Sql Server Connection
                If Not GetSQLRecordSet(RstOleDBCon, RstSQLConnect, ADConnectionManager.GetSQLDBName, "Select * from  [" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFiles] where 1=2") Then Exit Function
                If Not GetSQLRecordSet(RstOleDBCon, RstSQLConSecurity, ADConnectionManager.GetSQLDBName, "Select * from  [" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblFileSecurity] where 1=2") Then Exit Function
                If Not GetSQLRecordSet(RstOleDBCon, RstStatus, ADConnectionManager.GetSQLDBName, "Select * from  [" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblStatus] where 1=2") Then Exit Function
                If Not GetSQLRecordSet(RstOleDBCon, RstErrorInfo, ADConnectionManager.GetSQLDBName, "Select * from  [" & ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblError] where 1=2") Then Exit Function
                Obj_Collectionobject.IsMDB = False
                Obj_Collectionobject.rsSQLConnct = RstSQLConnect
                Obj_Collectionobject.rsSQLConSec = RstSQLConSecurity
                Obj_Collectionobject.rsStatus = RstStatus
                Obj_Collectionobject.rsErrorInfo = RstErrorInfo
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Obj_Collectionobject.IsMDB = True
            End If

            ' Unlike the folder call, this passes no ListOption or ListWhat, so those properties
            ' do not affect file collection.
            Obj_Collectionobject.GetFileDetails(.GStr_Host, .CollectionKey, ListOfShares, Enumerate, SubFolderLevel, HideIdenticalPermissions, StrMDBPath)

            '**Objects are to be closed very fast.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Closing order matches the folder path: recordsets first, then the connection.
                Call CloseRecordsetEx(RstSQLConnect)
                Call CloseRecordsetEx(RstSQLConSecurity)
                Call CloseRecordsetEx(RstStatus)
                Call CloseRecordsetEx(RstErrorInfo)
                Call CloseDBConnectionEx(RstOleDBCon)
            End If
            Obj_Collectionobject = Nothing
            ' The final status read refreshes AStr_Status and ReportGenerated from the tables the
            ' collector just wrote.
            AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, StrMDBPath, BlnInteractive, ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblError", ADConnectionManager.GetSQLTablesName & mObj_DataHandler.Gstr_TableTimeStamp & "tblStatus", ReportGenerated)
        End With
    End Function

End Class
