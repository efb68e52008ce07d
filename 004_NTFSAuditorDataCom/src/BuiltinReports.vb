' Holds the options and working state for a built-in permissions report run, plus the entry points
' that start it. Callers set the public properties, then call CollectPermissions. It copies its
' folder lists, table names and hide-identical flag into fields, builds a ProcessingDialog around
' a ProgressForm, gives the dialog this object as its DataCollectorObject and shows it.
' PrepareReport works on that same dialog, so it needs CollectPermissions to have created it; it
' disables the dialog's controls, closes it, marks the run complete unless it was cancelled and
' records a D or C status through mFunctions.SetReportStatus. A few setters reach beyond their own
' field: AppPath also sets Common.gstrAppPath, ConnectionMGRObject shares one ConnectionManager
' across three fields, and ErrorLogFileName derives LogDirectory.
Imports DocumentFormat.OpenXml
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports CollectorShared
Partial Public Class BuiltinReports

    ''' <summary>
    ''' Module name passed to WriteToLog by both error handlers in this file, together with the
    ''' method name, so every log entry from this class carries the same tag.
    ''' </summary>
    Private Const msMODULE As String = "Built-in Reports"
    Private Const conOption_Not_Selected As String = "Option not selected"
    Private mstrAppPath As String
    Private mstrConnectionString As String
    Private mstrConProviderName As String
    Private mstrDomainName As String
    Private mstrMachineName As String
    Private mstrErrorLogFileName As String
    Private mstrStatusKey As String
    Private mstrStatusText As String
    Private mintExpIndex As Short
    Private mintReportMode As Integer
    Private mblnReportProcessingCancelled As Boolean
    Private mblnReportCompleted As Boolean
    ''' <summary>
    ''' Recreated on every CollectPermissions call. WithEvents lets Handles clauses in the class
    ''' attach to whichever instance is current, and PrepareReport reaches the same instance to
    ''' disable its controls and close it.
    ''' </summary>
    Private WithEvents objProcessingDlg As ProcessingDialog
    Private mobjTempReports As List(Of Object) = New List(Of Object)
    Private mstrReportFileName As String
    ''' <summary>
    ''' These tables and the column are created empty at construction, so code that reads them never
    ''' meets Nothing even before any data is loaded.
    ''' </summary>
    Private mdtBasicTextTbl As DataTable = New DataTable
    Private mdtBasicTextTblTemp As DataTable = New DataTable
    Private mdtBasicTextTblColumn As DataColumn = New DataColumn
    ''' <summary>
    ''' Separate from mintSubfolderLevelOption; the Subfolderlevel property writes that other field,
    ''' not this one.
    ''' </summary>
    Private mintSubFolderLevel As Integer
    Private mlsvFilesCombineContent As ListView = New ListView()
    Private mintConfigItemsIdx As Integer
    Private mstrFolderPermission As String
    Private mstrSubFolderPermission As String
    Private mstrNestedGroupPermission As String
    Private mstrExcludeString As String
    Private mblnGetADInfo As Boolean
    Private mdtCurrentUsers As DataTable = New DataTable
    Private mdtNonLocalUsers As DataTable = New DataTable
    Private mdtLocalUsers As DataTable = New DataTable
    Private mdt As DataTable = New DataTable
    Private mstrSQLRPT As String
    Private mstrSQLDAT As String
    Private mstrReportFilePath As String
    ''' <summary>
    ''' Typed as ConnectionManager but only set through the write-only ConnectionMGRObject, which
    ''' casts the incoming Object into it.
    ''' </summary>
    Private mobjConnectionMgr As NTFSSecurityManagementSuiteCommon.ConnectionManager
    ''' <summary>
    ''' Held as Object, so the MainWindowHandle setter boxes an Integer into it; see that getter for
    ''' what an unset handle returns.
    ''' </summary>
    Private mobjMainWindowHandle As Object
    Private mstrMainTable As String
    Private mstrFolderSecurityTable As String
    ''' <summary>
    ''' These text controls and the cancel box are created without being placed on any form, so
    ''' their getters return a usable control until a caller replaces it.
    ''' </summary>
    Private mrtbPermissionReportFolder As New Windows.Forms.RichTextBox
    Private mrtbPermissionReportFolderProcessing As New Windows.Forms.RichTextBox
    Private mtxtPermissionReportFolder_PowerExport As New Windows.Forms.TextBox
    Private mtxtPermissionReportFolderProcessing_PowerExport As New Windows.Forms.TextBox
    Private mtxtPermissionReportCancel As New Windows.Forms.TextBox
    ''' <summary>
    ''' Public fields that the AssignedServerName, AssignedDomainName and AssignedDomainController
    ''' properties also read and write, so both routes change the same value. Each starts as an
    ''' empty string, not Nothing.
    ''' </summary>
    Public _ServerName As String = String.Empty
    Public _Userdomainname As String = String.Empty
    Public _DomainController As String = String.Empty

    ''' <summary>
    ''' Public constants, so code outside this class can use the same literals. ALLOW, DENY,
    ''' SUCCESS, ALL and FAILURE carry a leading dollar sign, while the *_ONLY variants hold the
    ''' plain words.
    ''' </summary>
    Public Const INHERITEDFRO As String = "Inherited from:"
    Public Const ALLOW As String = "$Allow"
    Public Const DENY As String = "$Deny"
    Public Const SUCCESS As String = "$Success"
    Public Const ALL As String = "$ALL"
    Public Const ALL_ONLY As String = "All"
    Public Const FAILURE As String = "$Failure"
    Public Const SUCCESS_ONLY As String = "Success"
    Public Const FAILURE_ONLY As String = "Failure"
    Public Const NOTINHERITED As String = "NI"
    Public Const INHERITED As String = "I"
    ''' <summary>
    ''' SEPERATOR is a five-character string, not a single character, so any split on it must use a
    ''' string overload; PERM_SEPERATOR is a single character.
    ''' </summary>
    Public Const SEPERATOR As String = "*$^&@"
    Public Const SAME_AS_PARENT As String = "Same as parent"
    Public Const YES As String = "Yes"
    Public Const NO As String = "No"
    Public Const SPECIAL As String = "Special"
    Public Const PERM_SEPERATOR As String = "#"
    Public Const UNKNOWN_ACCOUNT As String = "Unknown Account"
    Public Const TYPE_FOLDER As String = "Folder"
    Public Const TYPE_FILE As String = "File"
    Public Const READ_AND_WRITE As String = "Read and Write"
    Public Const READ As String = "Read"
    Public Const WRITE As String = "Write"
    Public Const ALLOW_ONLY As String = "Allow"
    Public Const DENY_ONLY As String = "Deny"
    ''' <summary>
    ''' Public and initially Nothing, so readers must check for Nothing until a parent folder's
    ''' DirectorySecurity and its rule collection are stored here.
    ''' </summary>
    Public objparentdirectorysecurity As System.Security.AccessControl.DirectorySecurity = Nothing
    Public objAuthorizationcollectionforparent As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
    ''' <summary>
    ''' Fourteen display names in a fixed order, with Full control at index 0 and Take ownership at
    ''' index 13. Any code that indexes into the array depends on that order.
    ''' </summary>
    Private mstrAdvancedPermissionNames As String() = {"Full control", "Traverse folder / execute file", "List folder / read data", "Read attributes", "Read extended attributes", "Create files / write data", "Create folders / append data", "Write attributes", "Write extended attributes", "Delete subfolders and files", "Delete", "Read permissions", "Change permissions", "Take ownership"}
    Private mblnDataCollected As Boolean = False
    Private mstrIsInteractive As String = String.Empty
    Private mlngRecordCount As Long = 0
    Private mstrReportId As String = String.Empty
    Private mvarShareFoldersList As Object()
    Private mvarFolderLevelList As Object()
    Private mvarSubFolderLevelList As Object()
    Private mblnHideIdenticalPermissions As Boolean
    Private mblnHasErrors As Boolean = False
    ''' <summary>
    ''' Created with the default string comparer, so folder keys that differ only in case are stored
    ''' as separate entries.
    ''' </summary>
    Private mdictFolderPermissions As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))
    Private mlstSelectedAceTypes As List(Of String) = New List(Of String)
    Private mlstBasicPermissions As List(Of String) = New List(Of String)
    Private mlstAdvancedPermissions As List(Of String) = New List(Of String)
    Private mlstCommonPermissions As List(Of String) = New List(Of String)
    Private mstrReportName As String = String.Empty
    Private mblnSearchReportState As Boolean = False
    Private mblnDACReportState As Boolean = False
    Private mblnExactPermission As Boolean = False
    Private mstrTimeStampName As String = String.Empty
    Private mstrBRTaskName As String = String.Empty
    Private mInheritanceMode As Integer = 0
    Private mintSubfolderLevelOption As Integer = 0
    Private mblnIncludeSID As Boolean
    Private mblnBasic As Boolean
    Private mblnMemberships As Boolean
    Private mblnMembers As Boolean
    Private mlstSearchStartStrings As List(Of String) = New List(Of String)
    Private mlstSearchEndStrings As List(Of String) = New List(Of String)
    Private mAuditReportInfoSelection As NTFSSecurityManagementSuiteCommon.AuditInfoSelection
    Private mobjReportSync As Object = New ReportSyncObject
    Private mblnFilesOwner As Boolean
    Private mstrACEType As String
    Private _IncludeErrorDetails As Boolean
    Private _ValidatorInfo As NTFSSecurityManagementSuiteCommon.ValidatorStreamInfo
    Private _IsAuditReport As Boolean
    Private _ExcludeInheritance As Boolean
    Private _IncludeSubFolder As Boolean
    ''' <summary>
    ''' Unlike the collections created at declaration, this dictionary, mdictACEDetails and
    ''' _dictDomainsSecurityIdentifiers stay Nothing until something in the class assigns them.
    ''' </summary>
    Private msidiMemberResultDictionary As Dictionary(Of String, List(Of String))
    Private mblnIncludeFile As Boolean
    Private mstrMemberExclusions As String()
    Private mblnExact As Boolean = False
    Private mblnNotExact As Boolean = False
    Private mblnOnlyUsers As Boolean = False
    Private mblnOnlyGroup As Boolean = False
    Private mblnShowExactAccount As Boolean = False
    Private mblnExactAccount As Boolean = False
    Private mblnNotExactAccount As Boolean = False
    Private mblnAccountType As Boolean = False
    Private mblnExcInherited As Boolean = False
    Private mblnExcExplicit As Boolean = False
    Private mblnAccountCheckMatch As Boolean = False
    Private mblnPermissionCheckMatch As Boolean = False
    Private mblnACLAllAccount As Boolean = False
    Private mblnACLSelectAccount As Boolean = False
    Private mblnIncludeUpto As Boolean = False
    Private mblnIncludeAfter As Boolean = False
    Private mblnIncludeOnlyOn As Boolean = False
    Private mblnIncludeLeaf As Boolean = False
    Private mintFolderLevel As Integer = 0
    Private mblnCheckUserAccounts As Boolean = False
    Private mblnUnknownAccounts As Boolean = False
    Private mblnDisabledAccounts As Boolean = False
    Private mblnExpiredAccounts As Boolean = False
    Private mblnMachineSIDLoaded As Boolean
    Private mdictACEDetails As Dictionary(Of String, ACE_Details)
    Private _dictDomainsSecurityIdentifiers As Dictionary(Of String, DomainDCInfo)
    Private mListGroupMemberInfo As List(Of GroupMemeberInfo) = New List(Of GroupMemeberInfo)
    ''' <summary>
    ''' Created at construction with the default case-sensitive comparer. It is paired with
    ''' mblnMembershipLoaded, which starts False.
    ''' </summary>
    Private msidiMemberMemebershipResultDictionary As Dictionary(Of String, MemberShipInformation) = New Dictionary(Of String, MemberShipInformation)
    Private mblnMembershipLoaded As Boolean = False
    Private _MachineSID As System.Security.Principal.SecurityIdentifier
    Private Const conFirstRecord As Long = 1
    Private _DatabaseName As String
    ''' <summary>
    ''' Six dataflow stages, each a BufferBlock paired with an ActionBlock over
    ''' FolderPipeline.FolderWorkItem. All twelve blocks are only declared here and stay Nothing
    ''' until the pipeline code builds and links them.
    ''' </summary>
    Private mbufStage1 As System.Threading.Tasks.Dataflow.BufferBlock(Of FolderPipeline.FolderWorkItem)
    Private mactStage1 As System.Threading.Tasks.Dataflow.ActionBlock(Of FolderPipeline.FolderWorkItem)
    Private mbufStage2 As System.Threading.Tasks.Dataflow.BufferBlock(Of FolderPipeline.FolderWorkItem)
    Private mactStage2 As System.Threading.Tasks.Dataflow.ActionBlock(Of FolderPipeline.FolderWorkItem)
    Private mbufStage3 As System.Threading.Tasks.Dataflow.BufferBlock(Of FolderPipeline.FolderWorkItem)
    Private mactStage3 As System.Threading.Tasks.Dataflow.ActionBlock(Of FolderPipeline.FolderWorkItem)
    Private mbufStage4 As System.Threading.Tasks.Dataflow.BufferBlock(Of FolderPipeline.FolderWorkItem)
    Private mactStage4 As System.Threading.Tasks.Dataflow.ActionBlock(Of FolderPipeline.FolderWorkItem)
    Private mbufStage5 As System.Threading.Tasks.Dataflow.BufferBlock(Of FolderPipeline.FolderWorkItem)
    Private mactStage5 As System.Threading.Tasks.Dataflow.ActionBlock(Of FolderPipeline.FolderWorkItem)
    Private mbufStage6 As System.Threading.Tasks.Dataflow.BufferBlock(Of FolderPipeline.FolderWorkItem)
    Private mactStage6 As System.Threading.Tasks.Dataflow.ActionBlock(Of FolderPipeline.FolderWorkItem)

    ''' <summary>
    ''' Ansi entry point. accountName and domainName are ByVal strings that act as caller-sized
    ''' buffers. The ByRef counts carry the buffer sizes in and the written or required sizes back
    ''' out, so a too-small buffer makes the call return False with the needed sizes filled in.
    ''' </summary>
    Public Declare Ansi Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA" (ByVal systemName As String, ByVal psid As Byte(), ByVal accountName As String, ByRef cbAccount As Integer, ByVal domainName As String, ByRef cbDomainName As Integer, ByRef use As Integer) As Boolean
    ''' <summary>
    ''' Auto resolves to the wide-character entry point on NT-based Windows. Sid is a raw pointer,
    ''' so the caller allocates cbSid bytes and frees them; a first call with a zero size reports
    ''' the size required.
    ''' </summary>
    Private Declare Auto Function LookupAccountName Lib "advapi32.dll" Alias "LookupAccountName" (ByVal lpSystemName As String, ByVal lpAccountName As String, ByVal Sid As IntPtr, ByRef cbSid As Integer, ByVal ReferencedDomainName As String, ByRef cchReferencedDomainName As Integer, ByRef peUse As Integer) As Boolean
    ''' <summary>
    ''' On success ptrSid points to a string allocated by the system, which the caller must read and
    ''' then release with LocalFree.
    ''' </summary>
    Public Declare Auto Function ConvertSidToStringSid Lib "advapi32.dll" Alias "ConvertSidToStringSid" (ByVal pSID As IntPtr, ByRef ptrSid As IntPtr) As Boolean
    ''' <summary>
    ''' Returns a network status code, zero on success. The buffer placed in pBuf is allocated by
    ''' the API and must be released with NetApiBufferFree; entriesread can be smaller than
    ''' totalentries when prefmaxlen limits the buffer.
    ''' </summary>
    Private Declare Auto Function NetGroupGetUsers Lib "Netapi32.dll" Alias "NetGroupGetUsers" (<MarshalAs(UnmanagedType.LPWStr)> ByVal serverName As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal groupName As String, ByVal level As Integer, ByRef pBuf As IntPtr, ByVal prefmaxlen As Integer, ByRef entriesread As Integer, ByRef totalentries As Integer, ByVal ResumeHandle As IntPtr) As Integer
    ''' <summary>
    ''' On success the pointer receives a DOMAIN_CONTROLLER_INFO block allocated by the API, which
    ''' must be released with NetApiBufferFree. A nonzero return means no usable controller was
    ''' returned.
    ''' </summary>
    Private Declare Auto Function DsGetDcName Lib "Netapi32.dll" Alias "DsGetDcName" (ByVal lpServer As String, ByVal lpDomain As String, ByVal DomainGuid As Integer, ByVal SiteName As String, ByVal flags As DsGetDcNameFlags, ByRef pDOMAIN_CONTROLLER_INFO As IntPtr) As Integer
    ''' <summary>
    ''' Lists the local groups a user belongs to on serverName, with the same zero-on-success return
    ''' and API-owned buffer as NetGroupGetUsers.
    ''' </summary>
    Private Declare Auto Function NetUserGetLocalGroups Lib "Netapi32.dll" Alias "NetUserGetLocalGroups" (ByVal serverName As String, ByVal UserName As String, ByVal level As Integer, ByVal flags As Integer, ByRef bufPtr As IntPtr, ByVal prefmaxlen As Integer, ByRef entriesread As Integer, ByRef totalentries As Integer) As Integer
    ''' <summary>
    ''' Frees the buffers handed back by the Net and DsGetDcName calls above. Each pointer must be
    ''' freed once and only with this call.
    ''' </summary>
    Private Declare Auto Function NetApiBufferFree Lib "Netapi32.dll" Alias "NetApiBufferFree" (ByVal Buffer As IntPtr) As Integer

    ''' <summary>
    ''' Like the other option properties through ExpiredAccounts, this only stores the value.
    ''' Nothing validates or combines the flags, so for example IncludeUpto, IncludeAfter and
    ''' IncludeOnlyon can all be true at once.
    ''' </summary>
    Public Property IncludeErrorDetails() As Boolean
        Get
            Return _IncludeErrorDetails
        End Get
        Set(ByVal Value As Boolean)
            _IncludeErrorDetails = Value
        End Set
    End Property

    Public Property ValidatorInfo() As NTFSSecurityManagementSuiteCommon.ValidatorStreamInfo
        Get
            Return _ValidatorInfo
        End Get
        Set(ByVal Value As NTFSSecurityManagementSuiteCommon.ValidatorStreamInfo)
            _ValidatorInfo = Value
        End Set
    End Property

    Public Property IsAuditReport() As Boolean
        Get
            Return _IsAuditReport
        End Get
        Set(ByVal Value As Boolean)
            _IsAuditReport = Value
        End Set
    End Property

    Public Property ExcludeInheritance() As Boolean
        Get
            Return _ExcludeInheritance
        End Get
        Set(ByVal Value As Boolean)
            _ExcludeInheritance = Value
        End Set
    End Property

    Public Property IncludeSubFolder() As Boolean
        Get
            Return _IncludeSubFolder
        End Get
        Set(ByVal Value As Boolean)
            _IncludeSubFolder = Value
        End Set
    End Property

    Public Property IncludeUpto() As Boolean
        Get
            Return Me.mblnIncludeUpto
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnIncludeUpto = Value
        End Set
    End Property

    Public Property IncludeOnlyon() As Boolean
        Get
            Return Me.mblnIncludeOnlyOn
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnIncludeOnlyOn = Value
        End Set
    End Property

    Public Property IncludeAfter() As Boolean
        Get
            Return Me.mblnIncludeAfter
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnIncludeAfter = Value
        End Set
    End Property

    Public Property IncludeLeaf() As Boolean
        Get
            Return Me.mblnIncludeLeaf
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnIncludeLeaf = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes mintFolderLevel, which starts at 0. No range is enforced, so a negative level is
    ''' stored as given.
    ''' </summary>
    Public Property folderlevel() As Integer
        Get
            Return Me.mintFolderLevel
        End Get
        Set(ByVal Value As Integer)
            Me.mintFolderLevel = Value
        End Set
    End Property

    Public Property IncludeFile() As Boolean
        Get
            Return Me.mblnIncludeFile
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnIncludeFile = Value
        End Set
    End Property

    Public Property AuditReportInfoSelection() As NTFSSecurityManagementSuiteCommon.AuditInfoSelection
        Get
            Return Me.mAuditReportInfoSelection
        End Get
        Set(ByVal Value As NTFSSecurityManagementSuiteCommon.AuditInfoSelection)
            Me.mAuditReportInfoSelection = Value
        End Set
    End Property

    Public Property IsBasic() As Boolean
        Get
            Return Me.mblnBasic
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnBasic = Value
        End Set
    End Property

    Public Property IncludeSID() As Boolean
        Get
            Return Me.mblnIncludeSID
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnIncludeSID = Value
        End Set
    End Property

    Public Property IncludeMembership() As Boolean
        Get
            Return Me.mblnMemberships
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnMemberships = Value
        End Set
    End Property

    Public Property IncludeMember() As Boolean
        Get
            Return Me.mblnMembers
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnMembers = Value
        End Set
    End Property

    Public Property IncludefilesOwner() As Boolean
        Get
            Return Me.mblnFilesOwner
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnFilesOwner = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer mode with a default of 0; what each value means is decided by the code that reads
    ''' mInheritanceMode, not here.
    ''' </summary>
    Public Property InheritanceMode() As Integer
        Get
            Return Me.mInheritanceMode
        End Get
        Set(ByVal Value As Integer)
            Me.mInheritanceMode = Value
        End Set
    End Property

    Public Property TimeStampName() As String
        Get
            Return Me.mstrTimeStampName
        End Get
        Set(ByVal Value As String)
            Me.mstrTimeStampName = Value
        End Set
    End Property

    Public Property BRTaskName() As String
        Get
            Return Me.mstrBRTaskName
        End Get
        Set(ByVal Value As String)
            Me.mstrBRTaskName = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes mblnExactPermission, which is separate from mblnExact behind Exact and from
    ''' mblnExactAccount behind ExactAccount.
    ''' </summary>
    Public Property ExactPermissions() As Boolean
        Get
            Return Me.mblnExactPermission
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnExactPermission = Value
        End Set
    End Property

    Public Property IsDACReport() As Boolean
        Get
            Return Me.mblnDACReportState
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnDACReportState = Value
        End Set
    End Property

    Public Property IsSearchReport() As Boolean
        Get
            Return Me.mblnSearchReportState
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnSearchReportState = Value
        End Set
    End Property

    Public Property ReportName() As String
        Get
            Return Me.mstrReportName
        End Get
        Set(ByVal Value As String)
            Me.mstrReportName = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands back the instance's own list, so a caller that adds to it changes this
    ''' object's selection. The setter swaps the reference, so assigning Nothing replaces the empty
    ''' list created at declaration.
    ''' </summary>
    Public Property SelectedAceTypes() As List(Of String)
        Get
            Return Me.mlstSelectedAceTypes
        End Get
        Set(ByVal Value As List(Of String))
            Me.mlstSelectedAceTypes = Value
        End Set
    End Property

    ''' <summary>
    ''' The same sharing rule as SelectedAceTypes applies to this list and to CommonPermissions and
    ''' AdvancedPermissions.
    ''' </summary>
    Public Property BasicPermissions() As List(Of String)
        Get
            Return Me.mlstBasicPermissions
        End Get
        Set(ByVal Value As List(Of String))
            Me.mlstBasicPermissions = Value
        End Set
    End Property

    Public Property CommonPermissions() As List(Of String)
        Get
            Return Me.mlstCommonPermissions
        End Get
        Set(ByVal Value As List(Of String))
            Me.mlstCommonPermissions = Value
        End Set
    End Property

    Public Property AdvancedPermissions() As List(Of String)
        Get
            Return Me.mlstAdvancedPermissions
        End Get
        Set(ByVal Value As List(Of String))
            Me.mlstAdvancedPermissions = Value
        End Set
    End Property

    ''' <summary>
    ''' Backs mintSubfolderLevelOption, not mintSubFolderLevel; both fields exist, and only this one
    ''' is reachable from outside.
    ''' </summary>
    Public Property Subfolderlevel() As Integer
        Get
            Return Me.mintSubfolderLevelOption
        End Get
        Set(ByVal Value As Integer)
            Me.mintSubfolderLevelOption = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the public _ServerName field. The machine name that PrepareReport prefixes
    ''' with two backslashes comes from mstrMachineName instead.
    ''' </summary>
    Public Property AssignedServerName() As String
        Get
            Return _ServerName
        End Get
        Set(ByVal Value As String)
            _ServerName = Value
        End Set
    End Property

    Public Property AssignedDomainName() As String
        Get
            Return _Userdomainname
        End Get
        Set(ByVal Value As String)
            _Userdomainname = Value
        End Set
    End Property

    Public Property AssignedDomainController() As String
        Get
            Return _DomainController
        End Get
        Set(ByVal Value As String)
            _DomainController = Value
        End Set
    End Property

    ''' <summary>
    ''' Private wrapper and the only property over mstrSQLDAT; mstrSQLRPT has no property.
    ''' </summary>
    Private Property DataSQL() As String
        Get
            Return Me.mstrSQLDAT
        End Get
        Set(ByVal Value As String)
            Me.mstrSQLDAT = Value
        End Set
    End Property

    ''' <summary>
    ''' CollectPermissions overwrites this from its strTableName1 argument, so a value set here
    ''' beforehand does not survive that call. FolderSecurityTable is replaced the same way from
    ''' strTableName2.
    ''' </summary>
    Public Property MainTable() As String
        Get
            Return Me.mstrMainTable
        End Get
        Set(ByVal Value As String)
            Me.mstrMainTable = Value
        End Set
    End Property

    Public Property FolderSecurityTable() As String
        Get
            Return Me.mstrFolderSecurityTable
        End Get
        Set(ByVal Value As String)
            Me.mstrFolderSecurityTable = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only and takes Object. CType raises InvalidCastException for any other type, while
    ''' Nothing passes through and leaves all three connection fields Nothing.
    ''' </summary>
    Public WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal value As Object)
            mobjConnectionMgr = CType(value, NTFSSecurityManagementSuiteCommon.ConnectionManager)
            ' The folder, compare, vulnerability and DAC walks ask it for the domain's connection,
            ' the DAC collector of BuiltinReports.ShareDacPermissions.vb under its own name.
            mobjDomainConnectionManager = mobjConnectionMgr
            ' The same instance also goes here, so after this setter three fields point at one
            ' ConnectionManager object.
            xcmADConnectionmanager = mobjConnectionMgr
        End Set
    End Property

    ''' <summary>
    ''' The setter also copies the path into Common.gstrAppPath so code outside this instance sees
    ''' it. The getter still returns only the instance copy, which can differ if the shared value is
    ''' changed elsewhere.
    ''' </summary>
    Public Property AppPath() As String
        Get
            Return Me.mstrAppPath
        End Get
        Set(ByVal Value As String)
            Me.mstrAppPath = Value
            Common.gstrAppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' The field holds a boxed Integer. If the setter has never run it is Nothing, and
    ''' CType(Nothing, Integer) returns 0, so an unset handle reads as 0.
    ''' </summary>
    Public Property MainWindowHandle() As Integer
        Get
            Return CType(Me.mobjMainWindowHandle, Integer)
        End Get
        Set(ByVal Value As Integer)
            Me.mobjMainWindowHandle = Value
        End Set
    End Property

    ''' <summary>
    ''' Held as a String, not a Boolean, and starts as an empty string.
    ''' </summary>
    Public Property IsInteractive() As String
        Get
            Return Me.mstrIsInteractive
        End Get
        Set(ByVal Value As String)
            Me.mstrIsInteractive = Value
        End Set
    End Property

    Public WriteOnly Property ErrorLogFileName() As String
        Set(ByVal Value As String)
            ' Example: for C:\Data\err.log the last backslash is at index 7, so Substring(0, 8)
            ' gives C:\Data\ with its trailing separator. A bare file name gives -1 + 1 = 0 and an
            ' empty LogDirectory, and Nothing throws at Substring.
            Me.mstrErrorLogFileName = Value
            ' The log's folder is the data folder CurrentPath names the log and the report databases in.
            Me.LogDirectory = Value.Substring(0, Value.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
        End Set
    End Property

    ''' <summary>
    ''' The default controls from the field initialisers are returned until a caller supplies its
    ''' own; the _PowerExport and Processing variants below follow the same pattern.
    ''' </summary>
    Public Property PermissionReportFolderTexboxORG() As System.Windows.Forms.RichTextBox
        Get
            Return Me.mrtbPermissionReportFolder
        End Get
        Set(ByVal Value As System.Windows.Forms.RichTextBox)
            Me.mrtbPermissionReportFolder = Value
        End Set
    End Property

    Public Property PermissionReportFolderTexboxORG_PowerExport() As System.Windows.Forms.TextBox
        Get
            Return Me.mtxtPermissionReportFolder_PowerExport
        End Get
        Set(ByVal Value As System.Windows.Forms.TextBox)
            Me.mtxtPermissionReportFolder_PowerExport = Value
        End Set
    End Property

    Public Property PermissionReportCancel() As System.Windows.Forms.TextBox
        Get
            Return Me.mtxtPermissionReportCancel
        End Get
        Set(ByVal Value As System.Windows.Forms.TextBox)
            Me.mtxtPermissionReportCancel = Value
        End Set
    End Property

    Public Property PermissionReportFolderProcessingTexboxORG() As System.Windows.Forms.RichTextBox
        Get
            Return Me.mrtbPermissionReportFolderProcessing
        End Get
        Set(ByVal Value As System.Windows.Forms.RichTextBox)
            Me.mrtbPermissionReportFolderProcessing = Value
        End Set
    End Property

    Public Property PermissionReportFolderProcessingTexboxORG_PowerExport() As System.Windows.Forms.TextBox
        Get
            Return Me.mtxtPermissionReportFolderProcessing_PowerExport
        End Get
        Set(ByVal Value As System.Windows.Forms.TextBox)
            Me.mtxtPermissionReportFolderProcessing_PowerExport = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the live list, so callers adding start strings change this object
    ''' directly; SearchEndStringlist works the same way.
    ''' </summary>
    Public Property SearchStartStringlist() As List(Of String)
        Get
            Return Me.mlstSearchStartStrings
        End Get
        Set(ByVal Value As List(Of String))
            Me.mlstSearchStartStrings = Value
        End Set
    End Property

    Public Property SearchEndStringlist() As List(Of String)
        Get
            Return Me.mlstSearchEndStrings
        End Get
        Set(ByVal Value As List(Of String))
            Me.mlstSearchEndStrings = Value
        End Set
    End Property

    Public Property ACEType() As String
        Get
            Return Me.mstrACEType
        End Get
        Set(ByVal Value As String)
            Me.mstrACEType = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only. It stores mstrDomainName, which is separate from the _Userdomainname field
    ''' behind AssignedDomainName.
    ''' </summary>
    Public WriteOnly Property DomainName() As String
        Set(ByVal Value As String)
            Me.mstrDomainName = Value
        End Set
    End Property

    ''' <summary>
    ''' Private. Whether the SID has been filled is tracked separately by mblnMachineSIDLoaded.
    ''' </summary>
    Private Property MachineSID() As System.Security.Principal.SecurityIdentifier
        Get
            Return _MachineSID
        End Get
        Set(ByVal Value As System.Security.Principal.SecurityIdentifier)
            _MachineSID = Value
        End Set
    End Property

    Public Property ReportId() As String
        Get
            Return Me.mstrReportId
        End Get
        Set(ByVal Value As String)
            Me.mstrReportId = Value
        End Set
    End Property

    ''' <summary>
    ''' DatabaseName
    ''' </summary>
    ''' <value>The name of the DatabaseName</value>
    ''' <returns>returns DatabaseName</returns>
    Public Property DatabaseName() As String
        Get
            Return _DatabaseName
        End Get
        Set(ByVal value As String)
            _DatabaseName = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the exact account.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this OLC will be exact; otherwise, <c>false</c>.
    ''' </value>
    Public Property Exact() As Boolean
        Get
            Return Me.mblnExact
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnExact = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the not exact account.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this OLC will be not exact; otherwise, <c>false</c>.
    ''' </value>
    Public Property NotExact() As Boolean
        Get
            Return Me.mblnNotExact
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnNotExact = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the only users.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this OLC will be only users; otherwise, <c>false</c>.
    ''' </value>
    Public Property OnlyUsers() As Boolean
        Get
            Return Me.mblnOnlyUsers
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnOnlyUsers = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the only group.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this OLC will be only group; otherwise, <c>false</c>.
    ''' </value>
    Public Property OnlyGroup() As Boolean
        Get
            Return Me.mblnOnlyGroup
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnOnlyGroup = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the show exact account.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this OLC will display exact account; otherwise, <c>false</c>.
    ''' </value>
    Public Property ShowExactAccount() As Boolean
        Get
            Return Me.mblnShowExactAccount
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnShowExactAccount = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the exact account.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this OLC will be exact account; otherwise, <c>false</c>.
    ''' </value>
    Public Property ExactAccount() As Boolean
        Get
            Return Me.mblnExactAccount
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnExactAccount = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the not exact account.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this OLC will be no exact account; otherwise, <c>false</c>.
    ''' </value>
    Public Property NotExactAccount() As Boolean
        Get
            Return Me.mblnNotExactAccount
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnNotExactAccount = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the account type.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this OLC will be account type; otherwise, <c>false</c>.
    ''' </value>
    Public Property AccountType() As Boolean
        Get
            Return Me.mblnAccountType
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnAccountType = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the exc inherited.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this OLC will be exc inherited; otherwise, <c>false</c>.
    ''' </value>
    Public Property ExcInherited() As Boolean
        Get
            Return Me.mblnExcInherited
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnExcInherited = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the exc explicit permission.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this OLC will be exc explicit permission; otherwise, <c>false</c>.
    ''' </value>
    Public Property ExcExplicit() As Boolean
        Get
            Return Me.mblnExcExplicit
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnExcExplicit = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the account check match.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this OLC will be account check match; otherwise, <c>false</c>.
    ''' </value>
    Public Property AccountCheckMatch() As Boolean
        Get
            Return Me.mblnAccountCheckMatch
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnAccountCheckMatch = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the permission check match.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this OLC will be permission check match; otherwise, <c>false</c>.
    ''' </value>
    Public Property PermissionCheckMatch() As Boolean
        Get
            Return Me.mblnPermissionCheckMatch
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnPermissionCheckMatch = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the  ACL all account.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this OLC will be ACL all account; otherwise, <c>false</c>.
    ''' </value>
    Public Property ACLAllAccount() As Boolean
        Get
            Return Me.mblnACLAllAccount
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnACLAllAccount = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the ACL select account.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this OLC will be ACL select account; otherwise, <c>false</c>.
    ''' </value>
    Public Property ACLSelectAccount() As Boolean
        Get
            Return Me.mblnACLSelectAccount
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnACLSelectAccount = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the check user accounts permission.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if user accounts are checked; otherwise, <c>false</c>.
    ''' </value>
    Public Property CheckUserAccounts() As Boolean
        Get
            Return Me.mblnCheckUserAccounts
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnCheckUserAccounts = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the unknow accounts permission.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if unknown accounts are included; otherwise, <c>false</c>.
    ''' </value>
    Public Property UnknownAccounts() As Boolean
        Get
            Return Me.mblnUnknownAccounts
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnUnknownAccounts = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the unknow disabled accounts.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if disabled accounts are included; otherwise, <c>false</c>.
    ''' </value>
    Public Property DisabledAccounts() As Boolean
        Get
            Return Me.mblnDisabledAccounts
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnDisabledAccounts = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the expired accounts.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if expired accounts are included; otherwise, <c>false</c>.
    ''' </value>
    Public Property ExpiredAccounts() As Boolean
        Get
            Return Me.mblnExpiredAccounts
        End Get
        Set(ByVal Value As Boolean)
            Me.mblnExpiredAccounts = Value
        End Set
    End Property

    ''' <summary>
    ''' Collects the permissions of the given folders.
    ''' </summary>
    ''' <param name="varShareFoldersList">The var share folders list.</param>
    ''' <param name="varEnumShareFolderslevel">The var enum share folderslevel.</param>
    ''' <param name="varSubFolderlevelList">The var sub folderlevel list.</param>
    ''' <param name="strTableName1">Name of the string table1.</param>
    ''' <param name="strTableName2">Name of the string table2.</param>
    ''' <param name="blnHideIdenticalPermissons">if set to <c>true</c> identical permissions are hidden.</param>
    ''' <remarks></remarks>
    Public Sub CollectPermissions(ByVal varShareFoldersList As Object(), ByVal varEnumShareFolderslevel As Object(), ByVal varSubFolderlevelList As Object(), ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean)
        ' Any runtime error in the body jumps to L0, which logs it and leaves the Sub without
        ' Resume, so the dialog may never have been shown.
        On Error GoTo L0
        ' The arguments are kept in fields because the dialog receives only this object, not the
        ' values, so fields are the way other members reach them.
        Me.mvarShareFoldersList = varShareFoldersList
        Me.mvarFolderLevelList = varEnumShareFolderslevel
        Me.mvarSubFolderLevelList = varSubFolderlevelList
        Me.mstrMainTable = strTableName1
        Me.mstrFolderSecurityTable = strTableName2
        Me.mblnHideIdenticalPermissions = blnHideIdenticalPermissons
        ' Each call builds a new dialog and replaces the previous one. PrepareReport later reaches
        ' this same instance, so it depends on this call having run first; otherwise its first
        ' statement raises and is only logged.
        Me.objProcessingDlg = New ProcessingDialog
        ' The ProgressForm becomes the dialog's visible form, titled Working.
        Dim objWorkingForm As System.Windows.Forms.Form = New ProgressForm
        objWorkingForm.Text = "Working"
        Me.objProcessingDlg.ProgressDialog = objWorkingForm
        ' The progress bar and cancel button are hidden and the cancel button is also disabled, so
        ' the user cannot cancel from this dialog.
        Me.objProcessingDlg.ShowProgressBar(False)
        ' Gives the dialog a back-reference to this object, so whatever it does next works on the
        ' fields just set.
        Me.objProcessingDlg.DataCollectorObject = Me
        Me.objProcessingDlg.ShowCancelButton(False)
        Me.objProcessingDlg.CancelButtonEnabled = False
        Me.objProcessingDlg.ShowDialog()
        ' Exit Sub keeps the success path from falling into the logging handler.
        Exit Sub
L0:
        ' Logs the failing statement's error number and description under this module and method
        ' name. No Resume follows, so the error ends the Sub.
        Me.WriteToLog(Err.Number, Err.Description, msMODULE, "CollectPermissions")
    End Sub


    ''' <summary>
    ''' Prepares the report and records its status.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PrepareReport()
        ' Errors jump to L1, which logs them and resumes at L0, so the cursor step at L0 runs on
        ' both the success and the failure path.
        On Error GoTo L1
        ' Cancel is disabled and the progress bar hidden again before the description changes, so
        ' the dialog shows only the text during this step.
        Me.objProcessingDlg.EnableCancelButton(False)
        Me.objProcessingDlg.ShowProgressBar(False)
        Me.objProcessingDlg.SetReportDescription("Preparing to collect report...")
        ' The arrow cursor applies only to the steps below; L0 switches to WaitCursor before
        ' leaving, on both paths.
        Windows.Forms.Cursor.Current = Cursors.Arrow
        Select Case Me.ReportId
            Case "Report214"
            Case "Report215"
        End Select
        ' The dialog is closed before the completion check and the status write, so the status is
        ' recorded after it is gone.
        Me.objProcessingDlg.CloseDialog()
        ' Completion is flagged only when mblnReportProcessingCancelled is False.
        If Not Me.mblnReportProcessingCancelled Then
            Me.mblnReportCompleted = True
        End If
        ' Mode code sent with the status: D when the report completed, otherwise C. A cancelled
        ' run with mblnReportCompleted still False is therefore recorded with C.
        Dim reportAsDACMode As String = "D"
        If Me.mblnReportCompleted = False Then
            reportAsDACMode = "C"
        End If
        ' The machine name gets two leading backslashes, so SRV01 becomes \\SRV01. A Nothing name
        ' yields just the two backslashes, because & treats Nothing as an empty string. The status
        ' key is passed as both the second and third arguments.
        mFunctions.SetReportStatus("\\" & Me.mstrMachineName, Me.mstrStatusKey, Me.mstrStatusKey, Me.mstrStatusText, reportAsDACMode)

' Common exit, reached directly on success and through Resume L0 after an error.
L0:
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Exit Sub
L1:
        ' Logs under PrepareReport; Resume L0 then clears the error and continues at the cursor
        ' reset.
        Me.WriteToLog(Err.Number, Err.Description, msMODULE, "PrepareReport")
        Resume L0
    End Sub

End Class
