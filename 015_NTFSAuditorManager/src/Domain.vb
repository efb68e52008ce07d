' Builds report queries and runs data collection for domain share, summary, trust and application
' reports, and for per-host folder and file permission reports, against either an Access or a SQL
' Server back end. Each query piece and the list of tables to clear are chosen by the tab name
' held in the data handler, so the handler must be assigned and its tab set before Fields, Query
' or a collect method is used. Collect first reads the stored report status, may delete old rows,
' then passes empty SQL recordsets (or an Access flag) to a late-bound COM collector object and
' reads the status again afterwards. Folder and file tabs are passed from Collect to
' CollectFolders and CollectFiles, which follow the same status, delete and collect sequence keyed
' by host instead of domain. Remote registry and network connection helpers let a caller test or
' set up access to a server before collecting.
Imports System.Runtime.InteropServices
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon

''' <summary>
''' Exposed to COM under the ProgID in its attribute, so callers can set its properties and call its
''' methods by late binding. An instance holds only per-report settings; the back end, database name
''' and table prefix come from static members of ADConnectionManager.
''' </summary>
<System.Runtime.InteropServices.ProgId("Domain_NET.Domain")> Public Class Domain
    ''' <summary>
    ''' Supplies the current tab, domain, host, table time stamp and database names to every query
    ''' property and collect method. It starts as a new DataHandler and is replaced whenever
    ''' GObj_DataHandler is set.
    ''' </summary>
    Dim lobj_DataHandler As New DataHandler
    Dim lobj_ConnectionMGRObject As Object
    Dim lstrConnectAsUserName As String
    Dim lstrConnectAsUserPassword As String
    Dim lint_EnumMode As Integer
    ''' <summary>
    ''' Set through ListOption. The value "Contents" switches the Resources-Folders field list, FROM
    ''' clause and GROUP BY to the folder table alone, and the value is also passed to
    ''' GetFolderDetails.
    ''' </summary>
    Dim lstr_Option As String
    ''' <summary>
    ''' Share list set through ListOfShares and passed unchanged to GetFolderDetails and
    ''' GetFileDetails.
    ''' </summary>
    Dim lstr_List As String
    ''' <summary>
    ''' Set through ListWhat and passed only to GetFolderDetails.
    ''' </summary>
    Dim lint_What As Short
    ''' <summary>
    ''' Set through Enumerate and passed to both GetFolderDetails and GetFileDetails.
    ''' </summary>
    Dim lbln_Enumerate As Boolean
    ''' <summary>
    ''' Set through HideIdenticalPermissions and passed to both folder and file collectors.
    ''' </summary>
    Dim lbln_HideIdenticalPermissions As Boolean
    ''' <summary>
    ''' Set through SubFolderLevel and passed to both folder and file collectors; any depth limit is
    ''' applied inside those calls, not in this class.
    ''' </summary>
    Dim lint_SubFolderLevel As Short

    ''' <summary>
    ''' Values as the Win32 networking API defines them: RESOURCETYPE_DISK requests a disk share,
    ''' CONNECT_INTERACTIVE lets the system prompt for credentials, and CONNECT_UPDATE_PROFILE
    ''' remembers the connection in the user profile.
    ''' </summary>
    Private Const RESOURCETYPE_DISK As Integer = 1
    Private Const CONNECT_INTERACTIVE As Integer = 8
    Private Const CONNECT_PROMPT As Integer = 16
    Private Const CONNECT_UPDATE_PROFILE As Integer = 1
    Private Const NO_ERROR As Integer = 0

    ''' <summary>
    ''' Auto selects the ANSI or Unicode entry point to match the platform, and the LPTStr string
    ''' fields of NETRESOURCE are marshalled with the same character width. The call returns 0 on
    ''' success or a Win32 error code.
    ''' </summary>
    Private Declare Auto Function WNetAddConnection3 Lib "mpr.dll" (ByVal hwnd As IntPtr, <MarshalAs(UnmanagedType.Struct)> ByRef lpNetResource As NETRESOURCE, ByVal lpPassword As String, ByVal lpUserName As String, ByVal dwFlags As Integer) As Integer
    ''' <summary>
    ''' Cancels a connection by its remote name; fForce True drops it even when files or jobs are
    ''' open on it.
    ''' </summary>
    Private Declare Auto Function WNetCancelConnection2 Lib "mpr.dll" (ByVal lpName As String, ByVal dwFlags As Integer, ByVal fForce As Boolean) As Integer

    ''' <summary>
    ''' Field order and types must match the native NETRESOURCE layout, because the structure is
    ''' passed by reference to WNetAddConnection3. Only dwType and lpRemoteName are filled here; the
    ''' other fields stay 0 or Nothing.
    ''' </summary>
    Private Structure NETRESOURCE
        Public dwScope As Integer
        Public dwType As Integer
        Public dwDisplayType As Integer
        Public dwUsage As Integer
        <MarshalAs(UnmanagedType.LPTStr)> Public lpLocalName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpRemoteName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpComment As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpProvider As String
    End Structure

    Public Property EnumMode() As Integer
        Get
            EnumMode = lint_EnumMode
        End Get
        Set(ByVal Value As Integer)
            lint_EnumMode = Value
        End Set
    End Property
    Public Property ConnectAsUserName() As String
        Get
            ConnectAsUserName = lstrConnectAsUserName
        End Get
        Set(ByVal Value As String)
            lstrConnectAsUserName = Value
        End Set
    End Property
    Public Property ConnectAsUserPassword() As String
        Get
            ConnectAsUserPassword = lstrConnectAsUserPassword
        End Get

        Set(ByVal Value As String)
            lstrConnectAsUserPassword = Value
        End Set
    End Property
    Public WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal Value As Object)
            lobj_ConnectionMGRObject = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed as Object so COM callers can pass the handler. The assignment converts it to
    ''' DataHandler at run time and fails if another type is supplied.
    ''' </summary>
    Public WriteOnly Property GObj_DataHandler() As Object
        Set(ByVal Value As Object)
            lobj_DataHandler = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns a copy of a one-element array, so a caller that changes the result cannot affect
    ''' later reads.
    ''' </summary>
    Public ReadOnly Property Categories() As String()
        Get
            Dim lobj_Report() As String = {"Shares"}
            Categories = VB6.CopyArray(lobj_Report)
        End Get
    End Property
    ''' <summary>
    ''' Same pattern as Categories, but with the single comparison category.
    ''' </summary>
    Public ReadOnly Property CompCategories() As String()
        Get
            Dim lobj_Report() As String = {"Trust"}
            CompCategories = VB6.CopyArray(lobj_Report)
        End Get
    End Property
    Public Property ListOfShares() As String
        Get
            ListOfShares = lstr_List
        End Get
        Set(ByVal Value As String)
            lstr_List = Value
        End Set
    End Property
    Public Property ListOption() As String
        Get
            ListOption = lstr_Option
        End Get
        Set(ByVal Value As String)
            lstr_Option = Value
        End Set
    End Property
    Public Property ListWhat() As Short
        Get
            ListWhat = lint_What
        End Get
        Set(ByVal Value As Short)
            lint_What = Value
        End Set
    End Property
    Public Property Enumerate() As Boolean
        Get
            Enumerate = lbln_Enumerate
        End Get
        Set(ByVal Value As Boolean)
            lbln_Enumerate = Value
        End Set
    End Property
    ''' <summary>
    ''' Read when CollectFolders or CollectFiles calls its collector, so it must be set before the
    ''' collect call to affect that run.
    ''' </summary>
    Public Property SubFolderLevel() As Short
        Get
            SubFolderLevel = lint_SubFolderLevel
        End Get
        Set(ByVal Value As Short)
            lint_SubFolderLevel = Value
        End Set
    End Property

    Public Property HideIdenticalPermissions() As Boolean
        Get
            HideIdenticalPermissions = lbln_HideIdenticalPermissions
        End Get
        Set(ByVal Value As Boolean)
            lbln_HideIdenticalPermissions = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds the FROM and WHERE part for the current tab. Access uses bare table names. SQL Server
    ''' uses [database].dbo.[prefix + time stamp + table], so each time-stamped set of tables is
    ''' addressed separately. An unknown tab gives an empty string, which leaves DefaultQuery and
    ''' Query without a FROM clause.
    ''' </summary>
    Private ReadOnly Property Str_FromClause() As String
        Get
            Select Case lobj_DataHandler.GStr_Tab
                Case "Domains-Shares-Enum"
                    ' Rows marked as admin shares and any share name containing a dollar sign are
                    ' excluded. When accounts are selected, rows are further limited to those user
                    ' names through an IN list.
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' A count of 0 means all accounts. BuildAccountList is only reached with
                        ' at least one name, so the IN list is never empty.
                        If lobj_DataHandler.Gstr_SelectedAccount.Count = 0 Then
                            Str_FromClause = " From tblDiskSecurity Where [Domain Name]=" & Quotes(lobj_DataHandler.GStr_Domain) & "And [Security] <> '[Admin Share]' And [SecShareName] not Like '%$%'"
                        Else
                            Str_FromClause = " From tblDiskSecurity Where [Domain Name]=" & Quotes(lobj_DataHandler.GStr_Domain) & "And [Security] <> '[Admin Share]' And [SecShareName] not Like '%$%'And [User Name] IN " & BuildAccountList(lobj_DataHandler.Gstr_SelectedAccount)
                        End If
                    Else
                        If lobj_DataHandler.Gstr_SelectedAccount.Count = 0 Then
                            Str_FromClause = " From [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity] Where [Domain Name]= " & Quotes(lobj_DataHandler.GStr_Domain) & "And [Security] <> '[Admin Share]' And [SecShareName] not Like '%$%'"
                        Else
                            Str_FromClause = " From [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity] Where [Domain Name]= " & Quotes(lobj_DataHandler.GStr_Domain) & "And [Security] <> '[Admin Share]' And [SecShareName] not Like '%$%'And [User Name] IN " & BuildAccountList(lobj_DataHandler.Gstr_SelectedAccount)
                        End If
                    End If

                ' Summary, trust and application tabs use bare table names on both back ends and
                ' filter only by GStr_Domain.
                Case "Domains-Summary"
                    Str_FromClause = " From tblDomainSummary Where [Domain Name]=" & Quotes(lobj_DataHandler.GStr_Domain)
                Case "Domains-Trust"
                    Str_FromClause = " From tblTrust Where [Domain Name]=" & Quotes(lobj_DataHandler.GStr_Domain)
                ' Both share tabs use one join: tblDisk and tblDiskSecurity are matched on domain,
                ' on host name to server name, and on share name. The filter uses
                ' GstrCustomDomainName rather than GStr_Domain.
                Case "Domains-Shares", "Resources-Shares"
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Str_FromClause = " From tblDisk, tblDiskSecurity Where tblDisk.[Domain Name]=" & Quotes(lobj_DataHandler.GstrCustomDomainName) & " And tblDisk.[Domain Name] = tblDiskSecurity.[Domain Name] And [Host Name] = [Server Name] And [Share Name]= [SecShareName]"
                    Else
                        ' [Domain Name] exists in both tables, so it is qualified with the full
                        ' three-part name on each side. The other join columns are left
                        ' unqualified.
                        Str_FromClause = " From [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblDisk],[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity] Where [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblDisk].[Domain Name]=" & Quotes(lobj_DataHandler.GstrCustomDomainName) & " And [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblDisk].[Domain Name] =[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity].[Domain Name] And [Host Name] = [Server Name] And [Share Name]= [SecShareName]"
                    End If
                Case "Domains-Applications"
                    Str_FromClause = " From tblApplicationSummary where [Domain Name]=" & Quotes(lobj_DataHandler.GStr_Domain)
                ' Host names are stored with a leading double backslash, so the filter adds it to
                ' GStr_Host; for example, host FS01 is matched as \\FS01.
                Case "Resources-Folders"
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' "Contents" reads folder rows only. Any other option joins the folder
                        ' security rows on folder name, folder path, share and host.
                        If (ListOption = "Contents") Then
                            Str_FromClause = " From tblFolders Where tblFolders.[Host Name]=" & Quotes("\\" & lobj_DataHandler.GStr_Host)
                        Else
                            Str_FromClause = " From tblFolders, tblFolderSecurity Where tblFolders.[Host Name]=" & Quotes("\\" & lobj_DataHandler.GStr_Host) & " And tblFolders.[Host Name] = tblFolderSecurity.[Host Name] And [Sub-Folders]= [SecFolderName] And [Folder Path]=[SecFolderPath] And [Share Name]=[SecShareName]"
                        End If
                    Else

                        If (ListOption = "Contents") Then
                            Str_FromClause = " From [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFolders] Where [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFolders].[Host Name]=" & Quotes("\\" & lobj_DataHandler.GStr_Host)
                        Else
                            ' The host column is qualified on both tables because it appears in
                            ' each. The other join columns are matched by their distinct names.
                            Str_FromClause = " From [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFolders],[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFolderSecurity] Where [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFolders].[Host Name]=" & Quotes("\\" & lobj_DataHandler.GStr_Host) & " And [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFolders].[Host Name] =[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFolderSecurity].[Host Name] And [Sub-Folders]= [SecFolderName] And [Folder Path]=[SecFolderPath] And [Share Name]=[SecShareName]"
                        End If
                    End If
                ' File rows are joined to their security rows on host, file or folder name, path
                ' and share name.
                Case "Resources-Files"
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Str_FromClause = " From tblFiles, tblFileSecurity Where tblFiles.[Host Name]=" & Quotes("\\" & lobj_DataHandler.GStr_Host) & " And tblFiles.[Host Name] = tblFileSecurity.[Host Name] And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]= [SecFolder/FilePath] And [Share Name]=[SecShareName]"
                    Else
                        Str_FromClause = " From [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFiles],[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFileSecurity] Where [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFiles].[Host Name]=" & Quotes("\\" & lobj_DataHandler.GStr_Host) & " And [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFiles].[Host Name] =[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo.[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFileSecurity].[Host Name] And [Folder/File Name]=[SecFolder/FileName] And [Folder/File Path]= [SecFolder/FilePath] And [Share Name]=[SecShareName]"
                    End If
                Case Else
                    Str_FromClause = ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Turns the selected account names into a SQL IN list and doubles each single quote, so a name
    ''' cannot end the string literal. Example: a and o'b become ('a','o''b'). Every item except the
    ''' last gets a trailing comma. An empty list would give (), which Str_FromClause avoids by
    ''' checking Count first.
    ''' </summary>
    Private Function BuildAccountList(ByVal _objSelectedaccount As List(Of String)) As String
        Dim strSelectedAccount As String = String.Empty
        Dim indxAccount As Integer = 0
        Dim indxAccountCount As Integer = 0
        ' indxAccountCount is always 0 here, so the loop runs over every item from the first one.
        For indxAccount = indxAccountCount To _objSelectedaccount.Count - 1
            If indxAccount <> _objSelectedaccount.Count - 1 Then
                strSelectedAccount = strSelectedAccount + "'" + Replace(_objSelectedaccount(indxAccount), "'", "''") + "',"
            Else
                strSelectedAccount = strSelectedAccount + "'" + Replace(_objSelectedaccount(indxAccount), "'", "''") + "'"
            End If
        Next
        strSelectedAccount = "(" + strSelectedAccount + ")"
        BuildAccountList = strSelectedAccount
    End Function

    ''' <summary>
    ''' Column list for the current tab. DefaultQuery always uses it, and Query uses it when no
    ''' custom column list is set. Its columns must exist in the tables that Str_FromClause names
    ''' for the same tab; an unknown tab gives an empty list.
    ''' </summary>
    Public ReadOnly Property Fields() As String
        Get
            Select Case lobj_DataHandler.GStr_Tab
                Case "Domains-Shares-Enum"
                    ' Builds a UNC path per row by string concatenation with +. For example,
                    ' server FS01 and share Data give \\FS01\Data.
                    Fields = " '\\' + [Server Name] + '\' + [SecShareName], [Domain Name]"
                Case "Domains-Summary"
                    Fields = "[Host Name], [Attribute]"
                Case "Domains-Trust"
                    Fields = "[Domain Names], [Trusted], [Trusting]"
                ' Domains-Shares includes Host Name; Resources-Shares returns the same columns
                ' without it.
                Case "Domains-Shares"
                    Fields = "[Host Name],[Share Name], [Path], [User Name], [Security], [maximum uses], [Comment]"
                Case "Resources-Shares"
                    Fields = "[Share Name], [Path], [User Name], [Security], [maximum uses], [Comment]"
                Case "Domains-Applications"
                    Fields = "[Host Name], [Application Name], [Version], [Path], [Installed Date],[Publisher],[Readme],[Size (KB)]"
                Case "Resources-Folders"
                    ' The "Contents" list must match the " GROUP BY [Folder Name], [Folder Path]"
                    ' built by Str_GroupBy, because each selected column has to be grouped.
                    If (ListOption = "Contents") Then
                        Fields = "[Folder Name], [Folder Path]"
                    Else
                        Fields = "[Share Name], [Folder Path], [Sub-Folders], [Owner], [User Name], [Security], [Inherited], [Apply To]"
                    End If
                Case "Resources-Files"
                    Fields = "[Share Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User Name], [Security], [Inherited], [Apply To]"
                Case Else
                    Fields = ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Lists the tables that Collect and CollectCustomizedShares clear before a forced or refreshed
    ''' run. On SQL Server the share tabs get prefixed, time-stamped names; the summary, trust and
    ''' application tabs return bare names on both back ends. Tabs without a case leave the array as
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property Tables() As String()
        Get
            Dim lstr_Tables() As String = Nothing
            Select Case lobj_DataHandler.GStr_Tab
                Case "Domains-Summary"
                    Dim astr_Temp() As String = {"tblDomainSummary"}
                    lstr_Tables = astr_Temp.Clone
                Case "Domains-Trust"
                    Dim astr_Temp() As String = {"tblTrust"}
                    lstr_Tables = astr_Temp.Clone
                Case "Domains-Shares", "Resources-Shares"
                    ' An upper bound of 2 gives three slots, one each for tblDisk, tblDiskSecurity
                    ' and tblOther.
                    ReDim lstr_Tables(2)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        lstr_Tables(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblDisk]"
                        lstr_Tables(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity]"
                        lstr_Tables(2) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblOther]"
                    Else
                        lstr_Tables(0) = "[tblDisk]"
                        lstr_Tables(1) = "[tblDiskSecurity]"
                        lstr_Tables(2) = "[tblOther]"
                    End If
                ' The enumeration tab clears the same three tables as the share tabs.
                Case "Domains-Shares-Enum"
                    ReDim lstr_Tables(2)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        lstr_Tables(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblDisk]"
                        lstr_Tables(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblDiskSecurity]"
                        lstr_Tables(2) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblOther]"
                    Else
                        lstr_Tables(0) = "[tblDisk]"
                        lstr_Tables(1) = "[tblDiskSecurity]"
                        lstr_Tables(2) = "[tblOther]"
                    End If
                ' The ReDim is replaced at once by a clone of the one-element array, so the result
                ' has a single table.
                Case "Domains-Applications"
                    ReDim lstr_Tables(0)
                    Dim astr_Temp() As String = {"tblApplicationSummary"}
                    lstr_Tables = astr_Temp.Clone

            End Select
            Tables = VB6.CopyArray(lstr_Tables)
        End Get
    End Property
    ''' <summary>
    ''' Custom column list from GetCustom; Query falls back to Fields when it is empty.
    ''' </summary>
    Private ReadOnly Property Str_1() As String
        Get
            Str_1 = GetCustom(lobj_DataHandler)
        End Get
    End Property
    ''' <summary>
    ''' Filter text from GetFilter; Query adds it after the WHERE conditions of the FROM clause.
    ''' </summary>
    Private ReadOnly Property Str_2() As String
        Get
            Str_2 = GetFilter(lobj_DataHandler)
        End Get
    End Property
    ''' <summary>
    ''' Unfiltered form: fields and FROM clause only, with no custom columns, filter, GROUP BY or
    ''' ORDER BY.
    ''' </summary>
    Public ReadOnly Property DefaultQuery() As String
        Get
            DefaultQuery = "Select  " & Fields & Str_FromClause
        End Get
    End Property
    ''' <summary>
    ''' Assembles the full report query. Each FROM clause for a known tab already ends in a WHERE
    ''' condition, so the filter is joined with And. Example for Domains-Trust with filter
    ''' [Trusted]='Yes': Select  [Domain Names], [Trusted], [Trusting] From tblTrust Where [Domain
    ''' Name]=... And [Trusted]='Yes'.
    ''' </summary>
    Public ReadOnly Property Query() As String
        Get
            Dim astr_1 As String
            Dim astr_2 As String

            astr_1 = Str_1
            If Len(astr_1) = 0 Then
                astr_1 = Fields
            End If

            astr_2 = Str_2
            ' Len returns an Integer, which converts to True for any non-zero length, so an empty
            ' filter adds nothing.
            If Len(astr_2) Then
                astr_2 = " And " & astr_2
            End If

            ' GROUP BY is non-empty only for the folder and file tabs, and ORDER BY only for four
            ' domain tabs, so no tab gets both.
            Query = "Select  " & astr_1 & Str_FromClause & astr_2 & Str_GroupBy & Str_OrderBy
        End Get
    End Property
    Private ReadOnly Property Str_OrderBy() As String
        Get
            ' Starts as Nothing. Tabs without a case add Nothing to the query string, which
            ' concatenates as an empty string.
            Str_OrderBy = Nothing
            Select Case lobj_DataHandler.GStr_Tab
                Case "Domains-Shares-Enum"
                    Str_OrderBy = " order by [Server Name],[SecShareName]"
                Case "Domains-Shares"
                    Str_OrderBy = " order by [Host Name],[Share Name]"
                Case "Domains-Applications"
                    Str_OrderBy = " order by [Host Name],[Application Name],[Installed Date]"
                Case "Domains-Summary"
                    Str_OrderBy = " order by [Host Name],[Attribute]"
            End Select
        End Get
    End Property
    ''' <summary>
    ''' The Integer length converts to Boolean: 0 gives False and any other length gives True.
    ''' </summary>
    Public ReadOnly Property IsFiltered() As Boolean
        Get
            IsFiltered = Len(GetFilter(lobj_DataHandler))
        End Get
    End Property
    ''' <summary>
    ''' Uses the same length-to-Boolean conversion as IsFiltered, applied to the custom column list.
    ''' </summary>
    Public ReadOnly Property IsCustomized() As Boolean
        Get
            IsCustomized = Len(GetCustom(lobj_DataHandler))
        End Get
    End Property
    ''' <summary>
    ''' Runs a domain share collection keyed by GStr_Domain, with the same status check, delete and
    ''' collect flow as Collect. It does not reset the grid, pass folder or file tabs to
    ''' CollectFolders or CollectFiles, or call the domain credential lookup, so strUserName and
    ''' strPassword go straight to GetDomainDetails. AStr_Status returns the status read after
    ''' collecting, or the status that stopped the run.
    ''' </summary>
    Public Function CollectCustomizedShares(ByVal strUserName As String, ByVal strPassword As String, ByRef AStr_Status As String, ByVal ABForced As Boolean, Optional ByRef AScanOption As Short = 0, Optional ByRef strScanProfileName As String = "", Optional ByRef GeneratedDate As String = Nothing) As Boolean
        On Error GoTo errHandler

        Dim Str_Resource As String
        Dim Str_collection As String

        Dim Str_DbName As String
        Dim lobj_data As Object
        Dim lobj_RS As Object
        Dim lobj_CN As Object
        Dim lobj_rs1 As Object
        Dim rsStatus As Object
        Dim rsShareothers As Object
        Dim rsErrorInfo As Object
        Dim rsEnumeration As Object
        Dim lintMsg As MsgBoxResult
        Dim lint_DummyCount As Int16
        Dim lstrQuery As String = String.Empty

        Str_Resource = lobj_DataHandler.GStr_Resource
        Str_collection = lobj_DataHandler.CollectionKey()
        Str_DbName = lobj_DataHandler.DbName(Str_Resource)

        ' Every object starts as Nothing, so the close calls at the end get Nothing for anything
        ' that was never opened.
        lobj_RS = Nothing
        lobj_data = Nothing
        lobj_CN = Nothing
        lobj_rs1 = Nothing
        rsStatus = Nothing
        rsShareothers = Nothing
        rsErrorInfo = Nothing
        rsEnumeration = Nothing

        With lobj_DataHandler
            ' The result is set to True before any check. Every early exit below, including a
            ' failed recordset open, returns True. Only Cancel in the dialog returns
            ' False.
            CollectCustomizedShares = True

            ' A forced run skips the status check and always deletes old rows before collecting.
            If ABForced = True Then
                GoTo ContinueCollector
            End If


            ' Access reads status from the report database file. SQL Server is given the prefixed,
            ' time-stamped tblError and tblStatus names explicitly.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                AStr_Status = GetReportStatus(.GStr_Domain, .CollectionKey, .DbName("."), (lobj_DataHandler.GStr_Interactive = "Y"), .GetTableResName("."), GeneratedDate)
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                AStr_Status = GetReportStatusWithTableName(.GStr_Domain, .CollectionKey, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), (lobj_DataHandler.GStr_Interactive = "Y"), "" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblError", "" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus", GeneratedDate)
            End If

            ' A previous run with status Error or Done is kept, and the method returns without
            ' collecting.
            If AStr_Status = "Error" Then Exit Function
            If AStr_Status = "Done" Then Exit Function
            If AStr_Status = "Canceled" Then
                If lobj_DataHandler.GStr_Interactive <> "Y" Then Exit Function
                ' OkCancel (1) plus AbortRetryIgnore (2) add up to 3, the value of YesNoCancel, so
                ' the dialog offers Yes, No and Cancel, and those are the results tested next.
                lintMsg = MsgBox("The previous data collection was canceled." & vbNewLine & "Do you want to refresh data ?", MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                If lintMsg = MsgBoxResult.Cancel Then
                    CollectCustomizedShares = False
                    Exit Function
                End If
                ' No keeps the existing data without collecting; Yes deletes it and collects
                ' again.
                If lintMsg = MsgBoxResult.No Then Exit Function
                If lintMsg = MsgBoxResult.Yes Then GoTo ContinueCollector
            End If
            ' Any other status collects without deleting rows first.
            GoTo StartCollector

ContinueCollector:
            ' Deletes this domain's rows from each table that Tables gives for the current tab,
            ' then its status row, so the next status read reflects only the new run.
            For lint_DummyCount = 0 To UBound(Tables)
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Zap(Tables(lint_DummyCount), .DbName("."), "[Domain Name]=" & Quotes(.GStr_Domain))
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ZapSQLTable(Tables(lint_DummyCount), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "[Domain Name]=" & Quotes(.GStr_Domain))
                End If
            Next
            ' The status row is matched by both Src (the domain) and ReportName (the collection
            ' key), so other reports for the same domain keep their status.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Zap("tblStatus", .DbName("."), "Src=" & Quotes(.GStr_Domain) & " And ReportName=" & Quotes(.CollectionKey))
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Src=" & Quotes(.GStr_Domain) & " And ReportName=" & Quotes(.CollectionKey))
            End If

' The forced and refresh paths fall through to here after the deletes; the ordinary path jumps
' here directly.
StartCollector:
            ' Late-bound COM object: its members are resolved at run time, so the property and
            ' method names used below must match the component exactly or a run-time error goes to
            ' errHandler.
            lobj_data = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            lobj_data.bstrInteractive = lobj_DataHandler.GStr_Interactive
            ' The error log file is placed in the handler's GStr_Path folder.
            lobj_data.ErrorLogFileName = lobj_DataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Each "where 1=2" query returns no rows but carries the table's columns. The
                ' collector gets these empty recordsets to append to. All of them share lobj_CN,
                ' which is closed last after collection, or at CloseCollector when an open fails.
                If GetSQLRecordSet(lobj_CN, lobj_RS, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblDisk] where 1=2") = False Then GoTo CloseCollector
                If GetSQLRecordSet(lobj_CN, lobj_rs1, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblDiskSecurity] where 1=2") = False Then GoTo CloseCollector
                If GetSQLRecordSet(lobj_CN, rsShareothers, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblOther] where 1=2") = False Then GoTo CloseCollector
                If GetSQLRecordSet(lobj_CN, rsStatus, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus] where 1=2") = False Then GoTo CloseCollector

                If GetSQLRecordSet(lobj_CN, rsErrorInfo, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblError] where 1=2") = False Then GoTo CloseCollector
                ' Scan option 1 reads the host list stored for the domain summary, and option 2
                ' reads the computer list saved under strScanProfileName for this domain. With 0,
                ' no enumeration recordset is opened and rsEnumeration stays Nothing.
                If AScanOption > 0 Then
                    If (AScanOption = 1) Then
                        lstrQuery = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblDomainSummaryHostsList] where [Domain Name]=" & Quotes(.GStr_Domain)
                    ElseIf (AScanOption = 2) Then
                        lstrQuery = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblProfileComputerList] where [Domain Name]=" & Quotes(.GStr_Domain) & " AND [Profile Name]=" & Quotes(strScanProfileName)
                    End If
                    If GetSQLRecordSet(lobj_CN, rsEnumeration, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), lstrQuery) = False Then GoTo CloseCollector
                End If


                ' On SQL Server the collector gets IsMDB False plus the six recordsets. On Access
                ' it gets IsMDB True and relies on the database name passed to GetDomainDetails.
                lobj_data.IsMDB = False
                lobj_data.rsSQLConnct = lobj_RS
                lobj_data.rsSQLConSec = lobj_rs1
                lobj_data.rsShareothers = rsShareothers
                lobj_data.rsStatus = rsStatus
                lobj_data.rsErrorInfo = rsErrorInfo
                lobj_data.rsEnumeration = rsEnumeration
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                lobj_data.IsMDB = True
            End If

            ' The recordsets and their connection are closed only after this call returns, so the
            ' collector can use them for the whole call.
            lobj_data.GetDomainDetails(.GStr_Domain, strUserName, strPassword, .CollectionKey, .DbName("."), AScanOption, strScanProfileName)
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                CloseRecordsetEx(lobj_RS)
                CloseRecordsetEx(lobj_rs1)
                CloseRecordsetEx(rsShareothers)
                CloseRecordsetEx(rsStatus)
                CloseRecordsetEx(rsErrorInfo)
                CloseRecordsetEx(rsEnumeration)
                CloseDBConnectionEx(lobj_CN)
            End If

            ' Status is read again after collection, so AStr_Status reports the outcome of this
            ' run.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                AStr_Status = GetReportStatus(.GStr_Domain, .CollectionKey, .DbName("."), (lobj_DataHandler.GStr_Interactive = "Y"), .GetTableResName("."), GeneratedDate)
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                AStr_Status = GetReportStatusWithTableName(.GStr_Domain, .CollectionKey, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), (lobj_DataHandler.GStr_Interactive = "Y"), "" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblError", "" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus", GeneratedDate)
            End If

            lobj_data = Nothing
        End With
        ' A normal run ends here, so errHandler is reached only by an error or a failed open.
        Exit Function
' Shows the error text, then falls through into CloseCollector because nothing exits between them.
' The result keeps its last value.
errHandler:
        MsgBox(Err.Description, , "Domain - Collect")
' Releases the SQL recordsets and the connection left open by a failed open or an error.
CloseCollector:
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            CloseRecordsetEx(lobj_RS)
            CloseRecordsetEx(lobj_rs1)
            CloseRecordsetEx(rsShareothers)
            CloseRecordsetEx(rsStatus)
            CloseRecordsetEx(rsErrorInfo)
            CloseRecordsetEx(rsEnumeration)
            CloseDBConnectionEx(lobj_CN)
        End If
    End Function

    ''' <summary>
    ''' Entry point for every report tab. Folder and file tabs are passed to CollectFolders and
    ''' CollectFiles; all other tabs collect domain data for GstrCustomDomainName. The result is
    ''' False when the user picks Cancel in the refresh dialog, or when an error occurs before the
    ''' result is set to True.
    ''' </summary>
    Public Function Collect(ByVal strUserName As String, ByVal strPassword As String, ByRef AStr_Status As String, ByVal ABForced As Boolean, Optional ByRef AScanOption As Short = 0, Optional ByRef strScanProfileName As String = "", Optional ByRef GeneratedDate As String = Nothing) As Boolean
        On Error GoTo errHandler

        Dim Str_Resource As String
        Dim Str_collection As String

        Dim Str_DbName As String
        Dim lobj_data As Object
        Dim lobj_RS As Object
        Dim lobj_CN As Object
        Dim lobj_rs1 As Object
        Dim rsStatus As Object
        Dim rsShareothers As Object
        Dim rsErrorInfo As Object
        Dim rsEnumeration As Object
        Dim lintMsg As MsgBoxResult
        Dim lint_DummyCount As Int16
        Dim lstrQuery As String = String.Empty

        Str_Resource = lobj_DataHandler.GStr_Resource
        Str_collection = lobj_DataHandler.CollectionKey()
        Str_DbName = lobj_DataHandler.DbName(Str_Resource)

        lobj_RS = Nothing
        lobj_data = Nothing
        lobj_CN = Nothing
        lobj_rs1 = Nothing
        rsStatus = Nothing
        rsShareothers = Nothing
        rsErrorInfo = Nothing
        rsEnumeration = Nothing

        With lobj_DataHandler
            ' Clears the grid's columns before any collection, including the folder and file tabs,
            ' so no columns from the previous report remain.
            If (Not .GGrid Is Nothing) Then
                .GGrid.ColumnCount = 0
            End If

            ' These checks run before Collect is set, so both the result and the status come
            ' entirely from the folder or file collector.
            If .GStr_Tab = "Resources-Folders" Then
                Return CollectFolders(AStr_Status, ABForced, GeneratedDate)
            End If

            If .GStr_Tab = "Resources-Files" Then
                Return CollectFiles(AStr_Status, ABForced, GeneratedDate)
            End If

            ' Set before the status check, so a run stopped by an Error or Done status still
            ' returns True.
            Collect = True

            If ABForced = True Then
                GoTo ContinueCollector
            End If


            ' Status is keyed by the custom domain name and the collection key, matching the rows
            ' deleted at ContinueCollector.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                AStr_Status = GetReportStatus(.GstrCustomDomainName, .CollectionKey, .DbName("."), (lobj_DataHandler.GStr_Interactive = "Y"), .GetTableResName("."), GeneratedDate)
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                AStr_Status = GetReportStatusWithTableName(.GstrCustomDomainName, .CollectionKey, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), (lobj_DataHandler.GStr_Interactive = "Y"), "" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblError", "" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus", GeneratedDate)
            End If

            If AStr_Status = "Error" Then Exit Function
            If AStr_Status = "Done" Then Exit Function
            If AStr_Status = "Canceled" Then
                If lobj_DataHandler.GStr_Interactive <> "Y" Then Exit Function
                ' Same three-way dialog as in CollectCustomizedShares: Cancel returns False, No
                ' keeps the existing data, and Yes deletes it before collecting.
                lintMsg = MsgBox("The previous data collection was canceled." & vbNewLine & "Do you want to refresh data ?", MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                If lintMsg = MsgBoxResult.Cancel Then
                    Collect = False
                    Exit Function
                End If
                If lintMsg = MsgBoxResult.No Then Exit Function
                If lintMsg = MsgBoxResult.Yes Then GoTo ContinueCollector
            End If
            GoTo StartCollector

ContinueCollector:
            ' UBound(Tables) is 2 for the share tabs and 0 for the summary, trust and application
            ' tabs, so either three tables or one are cleared for the domain.
            For lint_DummyCount = 0 To UBound(Tables)
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Zap(Tables(lint_DummyCount), .DbName("."), "[Domain Name]=" & Quotes(.GstrCustomDomainName))
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ZapSQLTable(Tables(lint_DummyCount), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "[Domain Name]=" & Quotes(.GstrCustomDomainName))
                End If
            Next
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Removing the status row matters: without it, the status read after collection
                ' could still find the old Canceled or Done entry for this domain and key.
                Zap("tblStatus", .DbName("."), "Src=" & Quotes(.GstrCustomDomainName) & " And ReportName=" & Quotes(.CollectionKey))
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Src=" & Quotes(.GstrCustomDomainName) & " And ReportName=" & Quotes(.CollectionKey))
            End If

' Reached directly on the ordinary path, or after the deletes on the forced and refresh paths.
StartCollector:
            lobj_data = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            lobj_data.bstrInteractive = lobj_DataHandler.GStr_Interactive
            lobj_data.ErrorLogFileName = lobj_DataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Each "where 1=2" query returns no rows but carries the table's columns, so the
                ' collector can append to it. All of them share lobj_CN, which is closed after
                ' GetDomainDetails, or at CloseCollector when an open fails.
                If GetSQLRecordSet(lobj_CN, lobj_RS, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblDisk] where 1=2") = False Then GoTo CloseCollector
                If GetSQLRecordSet(lobj_CN, lobj_rs1, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblDiskSecurity] where 1=2") = False Then GoTo CloseCollector
                If GetSQLRecordSet(lobj_CN, rsShareothers, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblOther] where 1=2") = False Then GoTo CloseCollector
                If GetSQLRecordSet(lobj_CN, rsStatus, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus] where 1=2") = False Then GoTo CloseCollector

                If GetSQLRecordSet(lobj_CN, rsErrorInfo, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblError] where 1=2") = False Then GoTo CloseCollector
                ' As in CollectCustomizedShares, option 1 reads the domain summary host list,
                ' option 2 reads the profile computer list, and 0 leaves rsEnumeration as Nothing.
                If AScanOption > 0 Then
                    If (AScanOption = 1) Then
                        lstrQuery = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblDomainSummaryHostsList] where [Domain Name]=" & Quotes(.GstrCustomDomainName)
                    ElseIf (AScanOption = 2) Then
                        lstrQuery = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblProfileComputerList] where [Domain Name]=" & Quotes(.GstrCustomDomainName) & " AND [Profile Name]=" & Quotes(strScanProfileName)
                    End If
                    If GetSQLRecordSet(lobj_CN, rsEnumeration, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), lstrQuery) = False Then GoTo CloseCollector
                End If


                lobj_data.IsMDB = False
                lobj_data.rsSQLConnct = lobj_RS
                lobj_data.rsSQLConSec = lobj_rs1
                lobj_data.rsShareothers = rsShareothers
                lobj_data.rsStatus = rsStatus
                lobj_data.rsErrorInfo = rsErrorInfo
                lobj_data.rsEnumeration = rsEnumeration
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                lobj_data.IsMDB = True
            End If

            ' Runs after the recordsets are opened and before collection, with the same two
            ' credential variables that are then passed to GetDomainDetails.
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(.GstrCustomDomainName, strUserName, strPassword)

            lobj_data.GetDomainDetails(.GstrCustomDomainName, strUserName, strPassword, .CollectionKey, .DbName("."), AScanOption, strScanProfileName)
            ' On a normal run the SQL recordsets and their shared connection are closed here, so
            ' CloseCollector runs only after a failed open or an error.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                CloseRecordsetEx(lobj_RS)
                CloseRecordsetEx(lobj_rs1)
                CloseRecordsetEx(rsShareothers)
                CloseRecordsetEx(rsStatus)
                CloseRecordsetEx(rsErrorInfo)
                CloseRecordsetEx(rsEnumeration)
                CloseDBConnectionEx(lobj_CN)
            End If

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                AStr_Status = GetReportStatus(.GstrCustomDomainName, .CollectionKey, .DbName("."), (lobj_DataHandler.GStr_Interactive = "Y"), .GetTableResName("."), GeneratedDate)
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                AStr_Status = GetReportStatusWithTableName(.GstrCustomDomainName, .CollectionKey, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), (lobj_DataHandler.GStr_Interactive = "Y"), "" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblError", "" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus", GeneratedDate)
            End If

            ' Releases the reference to the COM collector before the final exit.
            lobj_data = Nothing
        End With
        Exit Function
' Shows the error text and falls through into CloseCollector to release any SQL recordsets and the
' connection.
errHandler:
        MsgBox(Err.Description, , "Domain - Collect")
' Releases the SQL recordsets and the connection left open by a failed open or an error.
CloseCollector:
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            CloseRecordsetEx(lobj_RS)
            CloseRecordsetEx(lobj_rs1)
            CloseRecordsetEx(rsShareothers)
            CloseRecordsetEx(rsStatus)
            CloseRecordsetEx(rsErrorInfo)
            CloseRecordsetEx(rsEnumeration)
            CloseDBConnectionEx(lobj_CN)
        End If
    End Function
    ''' <summary>
    ''' Checks that a server can be reached. If its remote registry cannot be opened, asks Windows
    ''' to connect to \\Servername with an interactive credential prompt. Returns True when registry
    ''' access already works or the connection succeeds. A non-zero connection result is raised by
    ''' ShowError and caught, and the catch cancels the connection to that path and returns False.
    ''' </summary>
    Public Function ShowWindowsConnectionDialog(ByVal handle As Integer, ByVal Servername As String) As Boolean
        Dim nr As NETRESOURCE
        Dim errStatus As Integer

        Dim NetPath As String = String.Empty
        Dim Registrypath As String
        nr = New NETRESOURCE
        ShowWindowsConnectionDialog = False

        Try
            NetPath = "\\" & Servername
            nr.dwType = RESOURCETYPE_DISK
            nr.lpRemoteName = NetPath
            ' Used only as the probe path: IsRegistryAccessAllowed returns True once the remote
            ' base key opens, whether or not this key exists.
            Registrypath = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"

            If IsRegistryAccessAllowed(Servername, Registrypath) = False Then
                ' User name and password are Nothing and CONNECT_INTERACTIVE is set, so Windows
                ' may show its credential dialog owned by the given window handle.
                ' CONNECT_UPDATE_PROFILE keeps the connection in the user profile.
                errStatus = WNetAddConnection3(New IntPtr(handle), nr, Nothing, Nothing, CONNECT_INTERACTIVE Or CONNECT_UPDATE_PROFILE)
                ShowError(errStatus)
                ShowWindowsConnectionDialog = True
            Else
                ShowWindowsConnectionDialog = True
            End If

        Catch ex As Exception
            ' Force-cancels any connection to the same UNC path, so none is left after the
            ' failure; its own result is ignored.
            errStatus = WNetCancelConnection2(NetPath, 0, True)
            ShowWindowsConnectionDialog = False
        End Try
    End Function

    ''' <summary>
    ''' Turns a non-zero Win32 code into a Win32Exception whose message describes that code; 0 means
    ''' success and returns without throwing.
    ''' </summary>
    Private Sub ShowError(ByVal nError As Integer)
        If nError = 0 Then
            Exit Sub
        End If
        Throw New System.ComponentModel.Win32Exception(nError)
    End Sub
    ''' <summary>
    ''' Opens HKEY_LOCAL_MACHINE on the remote host and tries the given subkey read-only. Returns
    ''' True once the base key opens, even if the subkey is missing, because OpenSubKey then returns
    ''' Nothing. On any exception it writes a log entry and returns the default, False.
    ''' </summary>
    Public Function IsRegistryAccessAllowed(ByVal strHostName As String, ByVal Registrypath As String) As Boolean
        Dim rgKey As Microsoft.Win32.RegistryKey

        Dim lintErr As Long
        Dim strError As String = String.Empty
        Dim m_regaccess As Boolean = False
        Try

            ' Using disposes the base key on every path. The subkey, if found, is closed at once
            ' because only access is being tested.
            Using rgBaseKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, strHostName)
                rgKey = rgBaseKey.OpenSubKey(Registrypath, False)
                If Not rgKey Is Nothing Then rgKey.Close()
            End Using
            m_regaccess = True
            Return m_regaccess
        Catch ex As Exception
            lintErr = Err.Number
            strError = Err.Description
            ' Err is filled from the caught exception. Number 5 gets an access-denied message that
            ' names the host; any other error gets its description with the host name appended
            ' directly.
            If Err.Number = 5 Then
                strError = "Access is Denied for" & Space(1) & strHostName
            Else
                strError = strError & strHostName
            End If
            m_regaccess = False
            WriteToLog(lintErr, strError, "Domain", "Remote Registry Access")
        End Try

    End Function



    ''' <summary>
    ''' Tables cleared by CollectFolders before a refresh: shares, folders and folder security,
    ''' always with the SQL prefix and time stamp. Each read builds a new array, and the delete loop
    ''' reads it once per pass.
    ''' </summary>
    Private ReadOnly Property Deprecated_Tables() As String()
        Get
            Dim lstr_Tables(2) As String
            lstr_Tables(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblShares]"
            lstr_Tables(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFolders]"
            lstr_Tables(2) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFolderSecurity]"
            Deprecated_Tables = VB6.CopyArray(lstr_Tables)
        End Get
    End Property
    ''' <summary>
    ''' File counterpart of Deprecated_Tables, used by CollectFiles: shares, files and file security
    ''' with the SQL prefix and time stamp.
    ''' </summary>
    Private ReadOnly Property Deprecated_FTables() As String()
        Get
            Dim lstr_Tables(2) As String
            lstr_Tables(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblShares]"
            lstr_Tables(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFiles]"
            lstr_Tables(2) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lobj_DataHandler.Gstr_TableTimeStamp & "tblFileSecurity]"
            Deprecated_FTables = VB6.CopyArray(lstr_Tables)
        End Get
    End Property

    ''' <summary>
    ''' GROUP BY for the Resources- tabs. Replace removes the Resources- prefix, so
    ''' Resources-Folders matches Folders. For folders the list repeats every selected column, so
    ''' identical rows from the join come back once. For files it also groups by [SNo], which is not
    ''' selected, so rows that differ only in SNo stay separate.
    ''' </summary>
    Private ReadOnly Property Str_GroupBy() As String
        Get
            With lobj_DataHandler
                Select Case Replace(.GStr_Tab, "Resources-", "")
                    Case "Folders"
                        If (ListOption = "Contents") Then
                            Str_GroupBy = " GROUP BY [Folder Name], [Folder Path]"
                        Else
                            Str_GroupBy = " GROUP BY [Share Name], [Folder Path], [Sub-Folders], [Owner], [User Name], [Security], [Inherited], [Apply To]"
                        End If
                    Case "Files"
                        Str_GroupBy = " GROUP BY [Share Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User Name], [Security], [Inherited], [Apply To], [SNo]"
                    Case Else
                        Str_GroupBy = ""
                End Select
            End With
        End Get
    End Property
    ''' <summary>
    ''' Collects folder and permission data for one host, GStr_Host, using the same status check,
    ''' optional delete and collect sequence as Collect, keyed by \\host instead of a domain.
    ''' ListOfShares, ListOption, ListWhat, Enumerate, SubFolderLevel and HideIdenticalPermissions
    ''' must be set first, because they are passed straight to GetFolderDetails.
    ''' </summary>
    Public Function CollectFolders(ByRef AStr_Status As String, ByVal ABForced As Boolean, ByRef ReportGeneratedDate As String) As Boolean
        Dim lbln_Interactive As Boolean
        Dim lintLoop As Short
        Dim lobj_data As Object = Nothing
        Dim lobj_RS As Object = Nothing
        Dim lobj_CN As Object = Nothing
        Dim lobj_rs1 As Object = Nothing
        Dim lobj_rsStatus As Object = Nothing
        Dim lobj_rsErrorInfo As Object = Nothing
        Dim lintMsg As MsgBoxResult
        Dim Str_DbName As String = String.Empty
        With lobj_DataHandler

            lbln_Interactive = False

            ' The grid is also cleared in Collect before it calls this method; clearing it here as
            ' well covers direct callers.
            If .GGrid IsNot Nothing Then
                .GGrid.ColumnCount = 0
            End If

            If .GStr_Interactive = "Y" Then
                lbln_Interactive = True
            Else
                lbln_Interactive = False
            End If

            CollectFolders = True

            ' Access uses the report database file name. SQL Server uses SingleSQLDbName, which is
            ' then passed to the status reads, the deletes and GetFolderDetails.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Str_DbName = .DbName(".")

            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Str_DbName = .SingleSQLDbName(".")
            End If

            If ABForced = True Then
                GoTo ContinueCollector1
            End If
            ' IIf evaluates all its arguments, so both table-name forms are built every time, but
            ' only the one matching the back end is passed.
            AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), Str_DbName), lbln_Interactive, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, "tblError", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblError"), IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, "tblStatus", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus"), ReportGeneratedDate)

            If AStr_Status = "Error" Then
                Exit Function
            End If

            ' As in Collect, an Error or Done status keeps the existing data and returns True.
            If AStr_Status = "Done" Then
                Exit Function
            End If

            If AStr_Status = "Canceled" Then
                If lobj_DataHandler.GStr_Interactive <> "Y" Then Exit Function
                ' The style values add up to YesNoCancel, so Cancel returns False, No keeps the
                ' data and Yes deletes it first.
                lintMsg = MsgBox("The previous data collection was canceled." & vbNewLine & "Do you want to refresh data ?", MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                If lintMsg = MsgBoxResult.Cancel Then
                    CollectFolders = False
                    Exit Function
                End If
                If lintMsg = MsgBoxResult.No Then
                    Exit Function
                End If
                If lintMsg = MsgBoxResult.Yes Then GoTo ContinueCollector1
            End If
            GoTo StartCollector1


ContinueCollector1:
            ' Clears this host's rows from the shares, folders and folder security tables, then
            ' its status row. Example: host FS01 deletes rows where [Host Name] is \\FS01.
            For lintLoop = 0 To UBound(Deprecated_Tables)
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Zap(Deprecated_Tables(lintLoop), Str_DbName, "[Host Name]=" & Quotes("\\" & .GStr_Host))

                Else
                    ZapSQLTable(Deprecated_Tables(lintLoop), Str_DbName, "[Host Name]=" & Quotes("\\" & .GStr_Host))
                End If
            Next
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Zap("tblStatus", .DbName("."), "Src=" & Quotes("\\" & .GStr_Host) & " And ReportName=" & Quotes(.CollectionKey))

            Else
                ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus]", Str_DbName, "Src=" & Quotes("\\" & .GStr_Host) & " And ReportName=" & Quotes(.CollectionKey))
            End If


' Reached directly on the ordinary path, or after the deletes on the forced and refresh paths.
StartCollector1:
            lobj_data = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            lobj_data.bstrInteractive = lobj_DataHandler.GStr_Interactive
            lobj_data.ErrorLogFileName = lobj_DataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                ' A failed open ends the method at once with result True and no collection.
                If GetSQLRecordSet(lobj_CN, lobj_RS, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblFolders] where 1=2") = False Then Exit Function
                If GetSQLRecordSet(lobj_CN, lobj_rs1, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblFolderSecurity] where 1=2") = False Then Exit Function
                If GetSQLRecordSet(lobj_CN, lobj_rsStatus, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus] where 1=2") = False Then Exit Function
                If GetSQLRecordSet(lobj_CN, lobj_rsErrorInfo, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblError] where 1=2") = False Then Exit Function

                ' Folder collection gets four recordsets: folders, folder security, status and
                ' errors; there is no enumeration or other-shares recordset.
                lobj_data.IsMDB = False
                lobj_data.rsSQLConnct = lobj_RS
                lobj_data.rsSQLConSec = lobj_rs1
                lobj_data.rsStatus = lobj_rsStatus
                lobj_data.rsErrorInfo = lobj_rsErrorInfo

            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                lobj_data.IsMDB = True
            End If

            ' All six per-instance list settings and the back-end database name are passed here.
            ' On SQL Server the collector also holds the four recordsets set above.
            lobj_data.GetFolderDetails(.GStr_Host, .CollectionKey, ListOfShares, ListOption, ListWhat, Enumerate, SubFolderLevel, HideIdenticalPermissions, Str_DbName)
            ' Recordsets and the shared connection are closed only after GetFolderDetails returns.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                CloseRecordsetEx(lobj_RS)
                CloseRecordsetEx(lobj_rs1)
                CloseRecordsetEx(lobj_rsStatus)
                CloseRecordsetEx(lobj_rsErrorInfo)
                CloseDBConnectionEx(lobj_CN)
            End If

            lobj_data = Nothing


            ' Reads the status for \\host again, so the caller sees the outcome of this run.
            AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, .DbName("."), Str_DbName), lbln_Interactive, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, "tblError", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblError"), IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, "tblStatus", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus"), ReportGeneratedDate)

        End With
    End Function
    ''' <summary>
    ''' File counterpart of CollectFolders. It checks the status for \\GStr_Host, clears the shares,
    ''' files and file security rows when the run is forced or refreshed, then calls GetFileDetails.
    ''' The result is False only when the user picks Cancel in the refresh dialog.
    ''' </summary>
    Public Function CollectFiles(ByRef AStr_Status As String, ByVal ABForced As Boolean, ByRef ReportGenerated As String) As Boolean
        Dim lbln_Interactive As Boolean
        Dim Str_DbName As String = String.Empty
        Dim lobj_data As Object = Nothing
        Dim lobj_RS As Object = Nothing
        Dim lobj_CN As Object = Nothing
        Dim lobjr_sshares As Object = Nothing
        Dim rsStatus As Object = Nothing
        Dim rsErrorInfo As Object = Nothing
        Dim lintMsg As MsgBoxResult
        Dim lintLoop As Short

        With lobj_DataHandler

            lbln_Interactive = False


            If Not .GGrid Is Nothing Then
                .GGrid.ColumnCount = 0
            End If

            CollectFiles = True

            If lobj_DataHandler.GStr_Interactive = "Y" Then
                lbln_Interactive = True
            Else
                lbln_Interactive = False
            End If

            ' Str_DbName follows the back end: the Access file name, or SingleSQLDbName for SQL
            ' Server. It is used for the status reads, the SQL deletes and GetFileDetails.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Str_DbName = .DbName(".")

            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Str_DbName = .SingleSQLDbName(".")
            End If

            ' A forced run skips the status check and goes straight to the deletes.
            If ABForced = True Then
                GoTo ContinueCollector
            End If
            AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, Str_DbName, lbln_Interactive, "" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblError", "" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus", ReportGenerated)

            If AStr_Status = "Error" Then Exit Function
            If AStr_Status = "Done" Then Exit Function
            ' Canceled runs ask the user only in interactive mode; otherwise the existing data is
            ' kept and the method returns True.
            If AStr_Status = "Canceled" Then
                If lobj_DataHandler.GStr_Interactive <> "Y" Then Exit Function
                lintMsg = MsgBox("The previous data collection was canceled." & vbNewLine & "Do you want to refresh data ?", MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                If lintMsg = MsgBoxResult.Cancel Then
                    CollectFiles = False
                    Exit Function
                End If
                If lintMsg = MsgBoxResult.No Then Exit Function
                If lintMsg = MsgBoxResult.Yes Then GoTo ContinueCollector
            End If
            GoTo StartCollector


ContinueCollector:
            ' UBound(Deprecated_FTables) is 2, so three tables are cleared for the host before its
            ' status row.
            For lintLoop = 0 To UBound(Deprecated_FTables)
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Zap(Deprecated_FTables(lintLoop), .DbName("."), "[Host Name]=" & Quotes("\\" & .GStr_Host))
                Else
                    ZapSQLTable(Deprecated_FTables(lintLoop), Str_DbName, "[Host Name]=" & Quotes("\\" & .GStr_Host))
                End If
            Next
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Zap("tblStatus", .DbName("."), "Src=" & Quotes("\\" & .GStr_Host) & " And ReportName=" & Quotes(.CollectionKey))
            Else
                ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus]", Str_DbName, "Src=" & Quotes("\\" & .GStr_Host) & " And ReportName=" & Quotes(.CollectionKey))
            End If


' Reached directly on the ordinary path, or after the deletes on the forced and refresh paths.
StartCollector:
            lobj_data = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            lobj_data.bstrInteractive = lobj_DataHandler.GStr_Interactive
            lobj_data.ErrorLogFileName = lobj_DataHandler.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                ' A failed open ends the method with result True and no collection.
                If GetSQLRecordSet(lobj_CN, lobj_RS, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblFiles] where 1=2") = False Then Exit Function
                If GetSQLRecordSet(lobj_CN, lobjr_sshares, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblFileSecurity] where 1=2") = False Then Exit Function
                If GetSQLRecordSet(lobj_CN, rsStatus, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus] where 1=2") = False Then Exit Function
                If GetSQLRecordSet(lobj_CN, rsErrorInfo, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from  [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblError] where 1=2") = False Then Exit Function

                ' The file security recordset is passed as rsSQLConSec, the same slot the folder
                ' and domain collectors use for their security rows.
                lobj_data.IsMDB = False
                lobj_data.rsSQLConnct = lobj_RS
                lobj_data.rsSQLConSec = lobjr_sshares
                lobj_data.rsStatus = rsStatus
                lobj_data.rsErrorInfo = rsErrorInfo
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                lobj_data.IsMDB = True
            End If
            ' ListOption and ListWhat are not passed here. File collection takes only the share
            ' list, the enumeration flag, the subfolder depth and the hide setting.
            lobj_data.GetFileDetails(.GStr_Host, .CollectionKey, ListOfShares, Enumerate, SubFolderLevel, HideIdenticalPermissions, Str_DbName)
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                CloseRecordsetEx(lobj_RS)
                CloseRecordsetEx(lobjr_sshares)
                CloseRecordsetEx(rsStatus)
                CloseRecordsetEx(rsErrorInfo)
                CloseDBConnectionEx(lobj_CN)
            End If

            lobj_data = Nothing


            ' Reads the status for \\host again after collection, so AStr_Status and the report
            ' date reflect this run.
            AStr_Status = GetReportStatusWithTableName("\\" & .GStr_Host, .CollectionKey, Str_DbName, lbln_Interactive, "" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblError", "" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & .Gstr_TableTimeStamp & "tblStatus", ReportGenerated)
        End With
    End Function

End Class
