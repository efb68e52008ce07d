' Holds shared, UI-bound state for Active Directory domain enumeration and starts background work
' through one ProcessStatusUpdater. Each Show* method copies its arguments into shared fields and
' then calls StartProcess with an id string. The fields must be set before that call, because the
' id is the only value passed along. Most properties wrap private shared fields, but several read
' and write mGlob fields directly, so both sides see the same value. GetDomainsAD reads the stored
' domain list from either an Access list file or SQL Server and adds one tree node per domain.
' LoadADDomainList_temp writes domains found through the WinNT provider into that same domain
' table.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.IO
Imports Pelvera.Windows.Management
Imports Pelvera.Windows.Application.UI
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.Runtime.InteropServices.ComTypes
Imports System.DirectoryServices

Partial Public Class ADConnectionManager

    '-----------------------------------------------------------------------
#Region "Variable Declarations"
    ''' <summary>
    ''' Backing field for isCancelled; it is False until a caller sets it, and no method here resets
    ''' it.
    ''' </summary>
    Private Shared ABoolCancel As Boolean

    'Module name
    Public Const MODULE_NAME As String = "NTFSSecurityManagementSuite-Main-ADConnectionManager"

    'Used to update the status
    Private Shared WithEvents processupdater As New ProcessStatusUpdater(False)
    ''' <summary>
    ''' Holds the id from ShowProcessStatus, ShowStatusEnumeration or ShowStatusEnumerationCombo;
    ''' ShowStatus, ShowStatusForAllDomains and ShowBinding leave it unchanged.
    ''' </summary>
    Private Shared StrCommonEventid As String = String.Empty
    ''' <summary>
    ''' Grid passed in by ShowProcessStatus or ShowStatus, kept here so the started process can
    ''' still reach it after the call returns.
    ''' </summary>
    Private Shared DgCommonGrid As DataGridView
    '------------
    'Used to bind the UI
    Private Shared processusername As String = String.Empty
    ''' <summary>
    ''' Credentials and binding flag for the next enumeration or bind, exposed as UserName, Password
    ''' and LocalBinding. ShowBinding sets the two credentials but not the flag, so the flag keeps
    ''' whatever an earlier enumeration call stored.
    ''' </summary>
    Private Shared processpassword As String = String.Empty
    Private Shared processbinding As Boolean = False

    ''' <summary>
    ''' Tree target and display options filled by ShowStatusEnumeration; BASARefenceCombo and
    ''' BASANodeDomainName are the combo-box counterparts filled by ShowStatusEnumerationCombo.
    ''' </summary>
    Private Shared BASATree As TreeView
    Private Shared BASANodeDomain As TreeNode
    Private Shared BASARefenceCombo As ComboBox
    Private Shared BASANodeDomainName As String
    Private Shared BASABWithSelectedPicture As Boolean
    Private Shared BASAStr_SelPict As String
    Private Shared BASAStr_DomainName As String
    Private Shared BASABWithRoot As Boolean

    ''' <summary>
    ''' Domain name used by both the AllDomains process and the BIND process;
    ''' ShowStatusForAllDomains and ShowBinding each overwrite it.
    ''' </summary>
    Private Shared StrBuildDomainName As String = String.Empty
    ''' <summary>
    ''' Domain controller name set by ShowStatusEnumerationCombo; it is private and has no property,
    ''' so it is read only from within this class.
    ''' </summary>
    Private Shared StrEnumerationTarget As String = String.Empty
    Private Shared BDadComputers As Dictionary(Of String, String)
    Private Shared StrBuildServerName As String = String.Empty
    ''' <summary>
    ''' Created up front so DomainTree returns a TreeView object even before any caller assigns one.
    ''' </summary>
    Private Shared BASADomainTree As TreeView = New TreeView()
    Private Shared BASABOnlyDomains As Boolean = False
    Private Shared BASABDomainWithRoot As Boolean = False
    Private Shared BASADomainSelPict As String = String.Empty
    Private Shared BASABDomainForced As Boolean = False

    ''' <summary>
    ''' The two connection tables share one TableName and the two profile tables share another, yet
    ''' they are four separate DataTable objects, each with its own property.
    ''' </summary>
    Private Shared DtForestConnectionTable As DataTable = New DataTable("Profile Details")
    Private Shared DtConnectionTable As DataTable = New DataTable("Profile Details")
    Private Shared DtTempProfileTable As DataTable = New DataTable("ProfileTable")
    Private Shared DtForestTempProfileTable As DataTable = New DataTable("ProfileTable")

    Private Shared IntBackEndDatabase As Integer = 0
    Private Shared IntDisplayModules As Integer = 0
    Private Shared StrSQLServerName As String = String.Empty
    Private Shared StrSQLServerUserName As String = String.Empty
    Private Shared IntCurrentAuthMode As Integer = 0
    Private Shared StrSQLServerUserPassword As String = String.Empty
    ''' <summary>
    ''' Forest and server enumeration credentials are separate pairs, apart from the UserName and
    ''' Password that the Show* methods set.
    ''' </summary>
    Private Shared StrForestEnumUserName As String = String.Empty
    Private Shared StrForestEnumPassword As String = String.Empty
    Private Shared StrServerEnumUserName As String = String.Empty
    Private Shared StrServerEnumPassword As String = String.Empty
    Private Shared BlnIsLocalBinding As Boolean = False
    Private Shared BlnLocal As Boolean = False
    Private Shared DctEnumeratedComputers As Dictionary(Of String, String)
    Private Shared StrADDomainName As String = String.Empty
    ''' <summary>
    ''' Value of a type declared in mGlob; SQLDatabaseCreation stores and returns it as is.
    ''' </summary>
    Private Shared _SQLDatabaseCreation As mGlob.SQLDatabaseCreation

    ''' <summary>
    ''' Win32 call that cancels a network connection by name; dwFlags and fForce go straight to the
    ''' API, which returns zero on success or an error code.
    ''' </summary>
    Private Declare Auto Function WNetCancelConnection2 Lib "mpr.dll" (ByRef lpName As String, ByVal dwFlags As Integer, ByVal fForce As Boolean) As Integer
#End Region
    '-------------------------------
#Region "Property Definitions"

    ''' <summary>
    ''' Wraps BlnLocal, a flag separate from both IsLocalBinding and LocalBinding; setting one of
    ''' the three leaves the others unchanged.
    ''' </summary>
    Public Shared Property blnIsLocal() As Boolean
        Get
            Return BlnLocal
        End Get
        Set(ByVal value As Boolean)
            BlnLocal = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by a field in mGlob rather than in this class, so a value set here or directly in
    ''' mGlob is seen by both. The same holds for LastlogonFilterDate, IncludeLastlogonFilterDate
    ''' and the IsAD* flags.
    ''' </summary>
    Public Shared Property EnumerationMode() As Integer
        Get
            Return mGlob.iEnumerationMode
        End Get
        Set(ByVal value As Integer)
            mGlob.iEnumerationMode = value
        End Set
    End Property

    Public Shared Property DomainName() As String
        Get
            Return StrADDomainName
        End Get
        Set(ByVal value As String)
            StrADDomainName = value
        End Set
    End Property

    Public Shared Property LastlogonFilterDate() As Integer
        Get
            Return mGlob.iLastlogonFilterDate
        End Get
        Set(ByVal value As Integer)
            mGlob.iLastlogonFilterDate = value
        End Set
    End Property

    Public Shared Property IncludeLastlogonFilterDate() As Boolean
        Get
            Return mGlob.blnIncludeLastlogonFilterDate
        End Get
        Set(ByVal value As Boolean)
            mGlob.blnIncludeLastlogonFilterDate = value
        End Set
    End Property

    Public Shared Property ForestEnumUserName() As String
        Get
            Return StrForestEnumUserName
        End Get
        Set(ByVal value As String)
            StrForestEnumUserName = value
        End Set
    End Property

    Public Shared Property ForestEnumPassword() As String
        Get
            Return StrForestEnumPassword
        End Get
        Set(ByVal value As String)
            StrForestEnumPassword = value
        End Set
    End Property

    Public Shared Property ServerEnumUserName() As String
        Get
            Return StrServerEnumUserName
        End Get
        Set(ByVal value As String)
            StrServerEnumUserName = value
        End Set
    End Property

    Public Shared Property ServerEnumPassword() As String
        Get
            Return StrServerEnumPassword
        End Get
        Set(ByVal value As String)
            StrServerEnumPassword = value
        End Set
    End Property

    Public Shared Property IsADDomainControllers() As Boolean
        Get
            Return mGlob.blnADDomainControllers
        End Get
        Set(ByVal value As Boolean)
            mGlob.blnADDomainControllers = value
        End Set
    End Property

    Public Shared Property IsADServers() As Boolean
        Get
            Return mGlob.blnADServers
        End Get
        Set(ByVal value As Boolean)
            mGlob.blnADServers = value
        End Set
    End Property

    Public Shared Property BackEndDatabase() As Integer
        Get
            ' Compared with mGlob.backendDatabase values to choose between the Access list file and
            ' SQL Server; any other value opens no connection in the methods below.
            Return IntBackEndDatabase

        End Get
        Set(ByVal value As Integer)
            IntBackEndDatabase = value
        End Set
    End Property

    Public Shared Property IsADWorkstations() As Boolean
        Get
            Return mGlob.blnADWorkstations
        End Get
        Set(ByVal value As Boolean)
            mGlob.blnADWorkstations = value
        End Set
    End Property

    Public Shared Property DisplayModules() As Integer
        Get
            Return IntDisplayModules

        End Get
        Set(ByVal value As Integer)
            IntDisplayModules = value
        End Set
    End Property

    Public Shared Property SQLServerName() As String
        Get
            Return StrSQLServerName

        End Get
        Set(ByVal value As String)
            StrSQLServerName = value
        End Set
    End Property

    Public Shared Property SQLServerUserPassword() As String
        Get
            Return StrSQLServerUserPassword
        End Get
        Set(ByVal value As String)
            StrSQLServerUserPassword = value
        End Set
    End Property

    Public Shared Property SQLServerUserName() As String
        Get
            Return StrSQLServerUserName
        End Get
        Set(ByVal value As String)
            StrSQLServerUserName = value
        End Set
    End Property

    Public Shared Property CurrentAuthMode() As Integer
        Get
            Return IntCurrentAuthMode
        End Get
        Set(ByVal value As Integer)
            IntCurrentAuthMode = value
        End Set
    End Property

    ''' <summary>
    ''' Wraps BlnIsLocalBinding, which is not the processbinding field behind LocalBinding that the
    ''' Show* methods set.
    ''' </summary>
    Public Shared Property IsLocalBinding() As Boolean
        Get
            Return BlnIsLocalBinding
        End Get
        Set(ByVal value As Boolean)
            BlnIsLocalBinding = value
        End Set
    End Property

    Public Shared Property ForestConnectionTable() As DataTable
        Get
            Return DtForestConnectionTable
        End Get
        Set(ByVal value As DataTable)
            DtForestConnectionTable = value
        End Set
    End Property

    Public Shared Property ForestTempProfileTable() As DataTable
        Get
            Return DtForestTempProfileTable
        End Get
        Set(ByVal value As DataTable)
            DtForestTempProfileTable = value
        End Set
    End Property

    Public Shared Property ConnectionTable() As DataTable
        Get
            Return DtConnectionTable
        End Get
        Set(ByVal value As DataTable)
            DtConnectionTable = value
        End Set
    End Property

    Public Shared Property TempProfileTable() As DataTable
        Get
            Return DtTempProfileTable
        End Get
        Set(ByVal value As DataTable)
            DtTempProfileTable = value
        End Set
    End Property

    ''' <summary>
    ''' GetDomainsAD does not read these four domain-tree fields; it takes ABForced, ABWithRoot,
    ''' AStr_SelPict and ABOnlyDomains as arguments instead.
    ''' </summary>
    Public Shared Property DomainForced() As Boolean
        Get
            Return BASABDomainForced
        End Get
        Set(ByVal value As Boolean)
            BASABDomainForced = value
        End Set
    End Property

    Public Shared Property DomainWithRoot() As Boolean
        Get
            Return BASABDomainWithRoot
        End Get
        Set(ByVal value As Boolean)
            BASABDomainWithRoot = value
        End Set
    End Property

    Public Shared Property DomainSelPict() As String
        Get
            Return BASADomainSelPict
        End Get
        Set(ByVal value As String)
            BASADomainSelPict = value
        End Set
    End Property

    Public Shared Property OnlyDomains() As Boolean
        Get
            Return BASABOnlyDomains
        End Get
        Set(ByVal value As Boolean)
            BASABOnlyDomains = value
        End Set
    End Property

    Public Shared Property DomainTree() As TreeView
        Get
            Return BASADomainTree
        End Get
        Set(ByVal value As TreeView)
            BASADomainTree = value
        End Set
    End Property

    Public Shared Property BuiltServerName() As String
        Get
            Return StrBuildServerName
        End Get
        Set(ByVal value As String)
            StrBuildServerName = value
        End Set
    End Property

    ''' <summary>
    ''' Shared cancel flag; none of the Show* methods clears it before starting a process.
    ''' </summary>
    Public Shared Property isCancelled() As Boolean
        Get
            Return ABoolCancel
        End Get
        Set(ByVal value As Boolean)
            ABoolCancel = value
        End Set
    End Property

    ''' <summary>
    ''' Stores and returns the dictionary object the caller gave, not a copy, so both sides work on
    ''' one instance.
    ''' </summary>
    Public Shared Property DomainMachines() As Dictionary(Of String, String)
        Get
            Return BDadComputers
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            BDadComputers = value
        End Set
    End Property

    Public Shared Property BuiltDomainName() As String
        Get
            Return StrBuildDomainName
        End Get
        Set(ByVal value As String)
            StrBuildDomainName = value
        End Set
    End Property

    Public Shared Property UserName() As String
        Get
            Return processusername
        End Get
        Set(ByVal value As String)
            processusername = value
        End Set
    End Property

    Public Shared Property Password() As String
        Get
            Return processpassword
        End Get
        Set(ByVal value As String)
            processpassword = value
        End Set
    End Property

    Public Shared Property LocalBinding() As Boolean
        Get
            Return processbinding
        End Get
        Set(ByVal value As Boolean)
            processbinding = value
        End Set
    End Property

    ''' <summary>
    ''' Inside GetDomainsAD, the parameters ATree, ABWithRoot and AStr_SelPict shadow the shared
    ''' properties of the same names, so there these names mean the arguments.
    ''' </summary>
    Public Shared Property ATree() As TreeView
        Get
            Return BASATree
        End Get
        Set(ByVal value As TreeView)
            BASATree = value
        End Set
    End Property

    Public Shared Property ReferenceCombo() As ComboBox
        Get
            Return BASARefenceCombo
        End Get
        Set(ByVal value As ComboBox)
            BASARefenceCombo = value
        End Set
    End Property

    Public Shared Property ANodeDomainName() As String
        Get
            Return BASANodeDomainName
        End Get
        Set(ByVal value As String)
            BASANodeDomainName = value
        End Set
    End Property

    Public Shared Property ANodeDomain() As TreeNode
        Get
            Return BASANodeDomain
        End Get
        Set(ByVal value As TreeNode)
            BASANodeDomain = value
        End Set
    End Property

    Public Shared Property ABWithSelectedPicture() As Boolean
        Get
            Return BASABWithSelectedPicture
        End Get
        Set(ByVal value As Boolean)
            BASABWithSelectedPicture = value
        End Set
    End Property

    Public Shared Property AStr_SelPict() As String
        Get
            Return BASAStr_SelPict
        End Get
        Set(ByVal value As String)
            BASAStr_SelPict = value
        End Set
    End Property

    Public Shared Property AStr_DomainName() As String
        Get
            Return BASAStr_DomainName
        End Get
        Set(ByVal value As String)
            BASAStr_DomainName = value
        End Set
    End Property

    Public Shared Property ABWithRoot() As Boolean
        Get
            Return BASABWithRoot
        End Get
        Set(ByVal value As Boolean)
            BASABWithRoot = value
        End Set
    End Property

    Public Shared Property CommonGrid() As DataGridView
        Get
            Return DgCommonGrid
        End Get
        Set(ByVal value As DataGridView)
            DgCommonGrid = value
        End Set
    End Property

    Public Shared Property CommonEventid() As String
        Get
            Return StrCommonEventid
        End Get
        Set(ByVal value As String)
            StrCommonEventid = value
        End Set
    End Property

    Public Shared Property SQLDatabaseCreation() As mGlob.SQLDatabaseCreation
        Get
            Return _SQLDatabaseCreation
        End Get
        Set(ByVal value As mGlob.SQLDatabaseCreation)
            _SQLDatabaseCreation = value
        End Set
    End Property

#End Region
    '-----------------------------------------------------------------------

    ''' <summary>
    ''' Calling Sub for processupdater to call module
    ''' </summary>

    Public Shared Sub ShowProcessStatus(ByVal id As String, ByRef dgGrid As DataGridView)
        ' The id and grid are stored before StartProcess so the process can read them through
        ' CommonEventid and CommonGrid. Errors are logged and not rethrown, so callers cannot tell
        ' a failed start from a successful one.
        Try
            CommonEventid = id
            CommonGrid = dgGrid
            processupdater.StartProcess(Nothing, id, Nothing)
        Catch Ex As Exception
            'Write error in log file...
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowProcessStatus")
        End Try
    End Sub

    Public Shared Sub AddRow(ByVal ContentGrid As DataGridView, ByVal values() As Object)
        Try
            ' CreateCells builds cells from the grid's column templates and fills them from values
            ' in column order, so the array should follow the grid's columns. On any exception the
            ' error is logged and no row is added.
            Dim row As New DataGridViewRow()
            ' Create the cells of the row.
            row.CreateCells(ContentGrid, values)
            ContentGrid.Rows.Add(row)
        Catch Ex As Exception
            'Write error in log file...
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddRow")
        End Try
    End Sub

    ''' <summary>
    ''' Processing method for loading the existing connections
    ''' </summary>
    ''' <param name="dgGrid">DataGridView</param>

    Public Shared Sub ShowStatus(ByRef dgGrid As DataGridView)
        ' Starts the process under the fixed id LoadExistingConnections without touching
        ' CommonEventid, which keeps whatever id an earlier call stored.
        Try
            CommonGrid = dgGrid
            processupdater.StartProcess(Nothing, "LoadExistingConnections", Nothing)
        Catch Ex As Exception
            'Write error in log file...
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatus")
        End Try
    End Sub

    Public Shared Sub ShowStatusEnumeration(ByVal id As String, ByVal stUserName As String, ByVal stPassword As String, ByVal blLocalBinding As Boolean, ByRef trATree As TreeView, ByRef tnANodeDomain As TreeNode, ByRef blABWithSelectedPicture As Boolean, ByRef stAStr_SelPict As String, Optional ByRef stAStr_DomainName As String = "", Optional ByRef blABWithRoot As Boolean = True)
        ' Every option is copied into its shared field before StartProcess, because the enumerate
        ' process receives only its id. The caller's id goes to CommonEventid, while the process
        ' id is always enumerate. When omitted, the domain name defaults to empty and ABWithRoot
        ' to True.
        Try
            CommonEventid = id
            UserName = stUserName
            Password = stPassword
            LocalBinding = blLocalBinding
            ATree = trATree
            ANodeDomain = tnANodeDomain
            ABWithSelectedPicture = blABWithSelectedPicture
            AStr_SelPict = stAStr_SelPict
            AStr_DomainName = stAStr_DomainName
            ABWithRoot = blABWithRoot
            processupdater.StartProcess(Nothing, "enumerate", Nothing)
        Catch Ex As Exception
            'Write error in log file...
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatusEnumeration")
        End Try

    End Sub
    Public Shared Sub ShowStatusEnumerationCombo(ByVal strDCName As String, ByVal id As String, ByVal stUserName As String, ByVal stPassword As String, ByVal blLocalBinding As Boolean, ByRef cboRefenceCombo As ComboBox, ByRef strANodeDomain As String, ByRef blABWithSelectedPicture As Boolean, ByRef stAStr_SelPict As String, Optional ByRef stAStr_DomainName As String = "", Optional ByRef blABWithRoot As Boolean = True)
        ' Same as ShowStatusEnumeration but targets a combo box and a domain name instead of a
        ' tree node, enumerating through the given domain controller.
        Try
            ' Unlike the tree variant, this leaves ATree and ANodeDomain as they were; the combo
            ' box and a domain name string take their place, and the controller name goes into
            ' StrEnumerationTarget.
            StrEnumerationTarget = strDCName
            CommonEventid = id
            UserName = stUserName
            Password = stPassword
            LocalBinding = blLocalBinding
            ReferenceCombo = cboRefenceCombo
            ANodeDomainName = strANodeDomain
            ABWithSelectedPicture = blABWithSelectedPicture
            AStr_SelPict = stAStr_SelPict
            AStr_DomainName = stAStr_DomainName
            ABWithRoot = blABWithRoot
            processupdater.StartProcess(Nothing, "enumerateCombo", Nothing)
        Catch Ex As Exception
            'Write error in log file...
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatusEnumerationCombo")
        End Try
    End Sub

    Public Shared Sub ShowStatusForAllDomains(ByVal strDomainName As String, ByRef dctMachines As Dictionary(Of String, String))
        ' The dictionary is stored by reference, so the AllDomains process sees the caller's own
        ' instance.
        Try
            BuiltDomainName = strDomainName
            DomainMachines = dctMachines
            processupdater.StartProcess(Nothing, "AllDomains", Nothing)
        Catch Ex As Exception
            'Write error in log file...
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowStatusForAllDomains")
        End Try
    End Sub


    Public Shared Sub ShowBinding(ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String)
        ' Sets only the domain and credentials, so LocalBinding and CommonEventid keep their
        ' earlier values when BIND starts.
        Try
            BuiltDomainName = strDomainName
            UserName = strUserName
            Password = strPassword
            processupdater.StartProcess(Nothing, "BIND", Nothing)
        Catch Ex As Exception
            'Write error in log file...
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowBinding")
        End Try
    End Sub


    ''' <summary>
    ''' Fills ATree with one node per distinct domain stored in tblADDomains. Depending on the
    ''' flags, it may first clear the stored lists, then refresh them through LoadADDomainList, then
    ''' read them back.
    ''' </summary>
    Public Shared Function GetDomainsAD(ByRef ATree As TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean
        ' Any runtime error jumps to L1, which logs it and resumes at CleanUp, so the recordset
        ' and connection are still closed.
        On Error GoTo L1

        ' These are late-bound Object variables, so one code path serves the ADODB objects created
        ' for Access and whatever OpenDBConnectionEx assigns for SQL Server.
        Dim ADOConnection As Object = Nothing
        Dim ADORecordSet As Object = Nothing
        Dim RootNode As TreeNode
        Dim blnConnectionOpen As Boolean
        Dim blnRecordsetOpen As Boolean
        Dim vttabName As Object

        vttabName = String.Empty

        ' The result is set here and not assigned again, so callers get True whether or not the
        ' error path runs.
        GetDomainsAD = True

        ' Starts as a detached empty node, so RootNode is not Nothing when the loop uses it, even
        ' if the first record adds no node.
        RootNode = New TreeNode

        blnConnectionOpen = False
        blnRecordsetOpen = False

        ' With ABForced, the stored domain and server lists are emptied through Zap or ZapSQLTable
        ' before LoadADDomainList runs.
        If ABForced = True Then

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                '--Reset lsit
                Zap("tblADDomains", CurrentPath("NTFSSAMain.lst", True), "")
                Zap("tblADServers", CurrentPath("NTFSSAMain.lst", True), "")
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' A SQL table name is the GetSQLTablesName prefix, then MainDB, then the Access
                ' table name, all in brackets; for example, a prefix P gives
                ' [PMainDBtblADDomains].
                ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADDomains]", GetSQLDBName(), "")
                ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADServers]", GetSQLDBName(), "")
            End If
        End If
        ' vttabName is used only in the SQL Server query below, where it supplies the MainDB part
        ' of the table name; for Access it stays empty.
        If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            vttabName = "MainDB"
        End If

        ' Only the greencomputer picture stamps TreeLastRefreshed with the current time; any other
        ' picture leaves it unchanged.
        If AStr_SelPict = "greencomputer" Then
            TreeLastRefreshed = Now
        End If

        ' LoadADDomainList runs before the domain table is opened, so anything it writes there is
        ' included in the read below.
        LoadADDomainList()

        ' Only Access creates ADODB objects here. For SQL Server, OpenDBConnectionEx receives
        ' ADOConnection while it is still Nothing. Any other backend value leaves
        ' blnConnectionOpen False, so the loop is skipped.
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ADOConnection = CreateObject("ADODB.Connection")
            ADORecordSet = CreateObject("ADODB.Recordset")
            blnConnectionOpen = OpenConnection(ADOConnection, CurrentPath("NTFSSAMain.lst", True))
        ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnConnectionOpen = OpenDBConnectionEx(ADOConnection, GetSQLDBName())
        End If

        If blnConnectionOpen = True Then

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Access uses a read-only, forward-only, client-side cursor because each row is
                ' read once. In both queries, distinct drops rows that repeat in every column.
                blnRecordsetOpen = OpenRecordSet(ADORecordSet, "Select distinct * from tblADDomains", ADOConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnRecordsetOpen = OpenRecordsetEx(ADOConnection, ADORecordSet, "Select distinct * from [" & GetSQLTablesName() & vttabName & "tblADDomains]")
            End If


            If blnRecordsetOpen = True Then
                Do While Not ADORecordSet.EOF

                    ' Example: on frmChooseComputers with ABOnlyDomains False, the row CORP gives
                    ' the key DCORP. The node is added with key CORP, gets a Searching
                    ' computers... child and is renamed DCORP, so a later call finds DCORP and
                    ' adds nothing.
                    Dim strNodeKey As String = ADORecordSet("Domain Name").Value
                    If ABOnlyDomains = False AndAlso ATree.FindForm.Name = "frmChooseComputers" Then
                        strNodeKey = "D" & strNodeKey
                    End If

                    ' With ABWithRoot, domains go under the tree's first node, so ATree.Nodes(0)
                    ' must already exist; otherwise they become top-level nodes.
                    If ABWithRoot = True Then
                        If Not ATree.Nodes(0).Nodes.ContainsKey(strNodeKey) Then
                            ' The key is the domain name (with the "D" prefix it gets below on the
                            ' computer chooser), so ContainsKey skips a domain already in the
                            ' tree, on top of the distinct query.
                            RootNode = ATree.Nodes(0).Nodes.Add(ADORecordSet("Domain Name").Value, ADORecordSet("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        End If
                    Else
                        If Not ATree.Nodes.ContainsKey(strNodeKey) Then
                            RootNode = ATree.Nodes.Add(ADORecordSet("Domain Name").Value, ADORecordSet("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                        End If
                    End If
                    ' The Searching computers... child with the torch picture gives the domain
                    ' node an expander before its computers are loaded; the ContainsKey check
                    ' keeps it to a single such child.
                    If ABOnlyDomains = False Then
                        If Not RootNode.Nodes.ContainsKey("Searching computers...") Then
                            RootNode.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                        End If


                        If ATree.FindForm.Name = "frmChooseComputers" Then
                            RootNode.Name = "D" & RootNode.Text
                        End If

                    Else
                        ' With ABOnlyDomains, the key is set to the plain domain text, matching
                        ' the unprefixed strNodeKey checked above.
                        RootNode.Name = RootNode.Text.ToString()

                    End If

                    ADORecordSet.MoveNext()
                Loop
            End If
        End If

' Reached both after a normal run and through Resume from L1. Both Exit Function branches stop
' execution from falling through into L1.
CleanUp:
        ' Any backend other than Access goes through the Ex close routines, including a value for
        ' which no connection was opened.
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(ADORecordSet, True)
        Else
            CloseRecordsetEx(ADORecordSet)
        End If

        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(ADOConnection)
            Exit Function
        Else
            CloseDBConnectionEx(ADOConnection)
            Exit Function
        End If

L1:
        ' Logs under the label NTFS AUDTIOR-mGlob rather than MODULE_NAME. Resume CleanUp then
        ' clears the error and runs the close steps.
        WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-mGlob", "GetDomainsAD")
        Resume CleanUp


    End Function
    ''' <summary>
    ''' Adds one row to the domain table for each named Domain entry the WinNT provider lists, using
    ''' the same backend switch as GetDomainsAD. Nothing is cleared first, so existing rows stay,
    ''' and exact repeats are hidden later by the distinct query in GetDomainsAD.
    ''' </summary>
    Public Shared Sub LoadADDomainList_temp()
        ' Created with no path; the WinNT: path is set only after a writable recordset is open.
        Dim en As DirectoryEntry = New DirectoryEntry()
        Dim ADOConnection As Object = Nothing
        Dim ADORecordSet As Object = Nothing
        Dim blnConnectionOpen As Boolean
        Dim blnRecordsetOpen As Boolean
        blnConnectionOpen = False
        blnRecordsetOpen = False

        Dim objEntry As DirectoryEntry
        Try

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ADOConnection = CreateObject("ADODB.Connection")
                ADORecordSet = CreateObject("ADODB.Recordset")
                blnConnectionOpen = OpenConnection(ADOConnection, CurrentPath("NTFSSAMain.lst", True))
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnConnectionOpen = OpenDBConnectionEx(ADOConnection, GetSQLDBName())
            End If

            If blnConnectionOpen = True Then

                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The where 1=2 filter matches no rows, giving an empty recordset with the
                    ' table's columns to which rows can be added; on the Access side, the
                    ' optimistic lock is what permits AddNew and Update.
                    blnRecordsetOpen = OpenRecordSet(ADORecordSet, "select * from [tblADDomains] where 1=2", ADOConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
                ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnRecordsetOpen = OpenRecordsetEx(ADOConnection, ADORecordSet, "select * from [" & GetSQLTablesName() & "MainDBtblADDomains]" & " where 1=2")
                End If

                If blnRecordsetOpen = True Then

                    ' With the WinNT: path, the children are the domains and workgroups visible on
                    ' the network; the SchemaClassName test keeps Domain entries whose name is not
                    ' empty.
                    en.Path = "WinNT:"

                    For Each objEntry In en.Children
                        If objEntry.SchemaClassName = "Domain" AndAlso Not String.IsNullOrEmpty(objEntry.Name) Then
                            ' Each AddNew, assignment and Update writes one row immediately rather
                            ' than batching the rows.
                            ADORecordSet.Addnew()
                            ADORecordSet("Domain Name") = objEntry.Name
                            ADORecordSet.Update()
                        End If
                        ' Each child entry is disposed inside the loop, whether or not a row was
                        ' written for it.
                        objEntry.Dispose()
                    Next

                End If

                ' The recordset is closed only inside the opened-connection branch, because only
                ' that branch can have opened it.
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(ADORecordSet, True)
                Else
                    CloseRecordsetEx(ADORecordSet)
                End If
            End If

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(ADOConnection)
            Else
                CloseDBConnectionEx(ADOConnection)
            End If

        Catch ex As Exception
            'Write error in log file...
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadADDomainList_temp")
            ' On an exception the normal close steps above are skipped, so the recordset and
            ' connection are closed from here instead.
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(ADORecordSet, True)
                CloseConnection(ADOConnection)
            Else
                CloseRecordsetEx(ADORecordSet)
                CloseDBConnectionEx(ADOConnection)
            End If
        Finally
            ' Disposes the last loop entry and the root entry whether the method succeeded or
            ' failed.
            If objEntry IsNot Nothing Then
                objEntry.Dispose()
            End If
            en.Dispose()

            ' Setting both variables to Nothing drops this method's references to the late-bound
            ' objects once they have been closed.
            If ADOConnection IsNot Nothing Then
                ADOConnection = Nothing
            End If

            If ADORecordSet IsNot Nothing Then
                ADORecordSet = Nothing
            End If
        End Try

    End Sub

End Class
