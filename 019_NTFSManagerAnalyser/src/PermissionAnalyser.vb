Option Explicit On


Imports NTFSSecurityManagementSuiteCommon
Imports NTFSManagerDataCom
Imports System.Windows.Forms
Imports System.Security.AccessControl
Imports Pelvera.Windows.Application.UI
Imports System.ComponentModel
''' <summary>
''' Copies the option set chosen for one operation into a PermissionManager, runs that manager's
''' calls in a fixed order, and hands the error state back. Interactive runs read options from
''' objSelectionInfo and report back there. The scheduler runs in the region below read this
''' object's own properties and report on this object.
''' </summary>
Public Class PermissionAnalyser

    ''' <summary>
    ''' This is replaced wholesale through BRSelectionInfoObject. Every interactive handler
    ''' reads its options from whatever instance is set when it runs.
    ''' </summary>
    Dim objSelectionInfo As New NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
    ''' <summary>
    ''' One manager instance serves every operation on this object. Each collector sets only the
    ''' properties its own operation uses.
    ''' </summary>
    Dim objNTFSPermissionManager As New PermissionManager
    ''' <summary>
    ''' The status updater drives dispatch by name. StartProcess hands it a process name, and
    ''' objStatusUpdater_ProcessStart switches on that name to pick a handler. The collectors also
    ''' post their "Collecting data..." text through it. Because the field is declared WithEvents,
    ''' assigning a new instance would move that event handler onto the new object.
    ''' </summary>
    Dim WithEvents objStatusUpdater As ProcessStatusUpdater = New ProcessStatusUpdater(False)
    ''' <summary>
    ''' Every handler hides the progress bar and cancel button through this dialog wrapper, sets a
    ''' title and takes its three text controls. Collect swaps in a new instance before showing the
    ''' dialog and sets the field to Nothing afterwards, so each handler uses whatever instance is
    ''' current when it runs. A handler that reaches this field while it is Nothing throws
    ''' NullReferenceException.
    ''' </summary>
    Dim WithEvents objProcessingDlg As StatusDialogManager = New StatusDialogManager
    Dim objReports As BuiltinReports = New BuiltinReports
    ''' <summary>
    ''' The backing fields from here down hold the options for one operation. Interactive handlers
    ''' overwrite the fields they use from objSelectionInfo at the start of each run. The scheduler
    ''' handlers read the fields exactly as the caller left them, so a value stays until something
    ''' assigns it again.
    ''' </summary>
    Dim m_SourceFolderName As String
    Dim m_SourceFolderOwner As String
    Dim m_PolicyName As String = String.Empty
    Dim m_Reserved1 As Boolean
    Dim m_AddwithExistAccPermissions As Boolean
    Dim m_ResetExistAccPermissions As Boolean
    Dim m_AllowInheritance As Boolean
    Dim m_CopyInheritance As Boolean
    Dim m_RemoveInheritance As Boolean
    Dim m_RemoveChildExplicity As Boolean
    Dim m_IncludeDescendants As Boolean
    Dim m_Reserved2 As Boolean
    Dim m_ResetAllPermissions As Boolean
    Dim m_ExactMatchPermissions As Boolean
    Dim m_RemoveAllAccount As Boolean
    Dim m_RemoveSelectedAccount As Boolean
    Dim m_RemoveAllAccountoption As Boolean
    Dim m_RemoveSelectedAccountoption As Boolean
    Dim m_RemoveallPermissionsEntry As Boolean
    Dim m_RemoveselectedPermissionsEntry As Boolean
    Dim m_RemoveoptionAllAccount As Boolean
    Dim m_RemoveoptionselectedAccount As Boolean
    Dim m_ListView As ListView
    Dim m_Basicpermission As Boolean
    Dim m_SpecialBasicAllowper As Boolean
    Dim m_SpecialBasicDenyper As Boolean
    Dim m_ApplySubDirs As Boolean
    Dim m_ApplySubFiles As Boolean
    Dim m_ApplyLeafNodes As Boolean
    Dim m_RevokeSpecifiedCAP As Boolean
    Dim m_RevokeCAP As Boolean

    Dim m_ReservedCount As Integer

    ''' <summary>
    ''' Both masks are FileSystemRights flag values, and 0 means no rights at all.
    ''' collectmodifymanagerdatatask fills them from the selection. Updatepermissions then tests
    ''' each mask against 0 to choose between update calls and empty-entry removal calls.
    ''' </summary>
    Dim m_Allowpermissions As FileSystemRights
    Dim m_Denypermissions As FileSystemRights
    ''' <summary>
    ''' These two Short fields back the public flag properties. On the modify path the manager
    ''' receives its flags straight from objSelectionInfo, so these fields are not what it gets
    ''' there.
    ''' </summary>
    Dim m_Inheritenceflag As Short
    Dim m_Propagationflag As Short

    ''' <summary>
    ''' These are the dialog's three status controls. GrantRules, GrantRulesTaskScheduler,
    ''' CopyAccountRules and every report method store them here before passing them to the manager.
    ''' The other handlers give the dialog's controls straight to the manager and leave these fields
    ''' unchanged.
    ''' </summary>
    Dim m_PermissionReportFolderTexbox As RichTextBox
    Dim m_PermissionReportFolderProcessingTexbox As RichTextBox
    Dim m_PermissionReportCurrentProcessingTaskTexbox As RichTextBox
    ''' <summary>
    ''' Each handler copies this Integer to the manager as MainWindowHandle before the manager runs.
    ''' Nothing here assigns it apart from the property setter.
    ''' </summary>
    Dim m_PermissionsReportFolderNameWindowHandle As Integer

    Dim m_SelectedShare As List(Of String)
    Dim m_CheckeditemCount As List(Of String)
    Dim m_RemoveOrphanedAccount As Boolean
    Dim m_ReplaceExistPermissions As Boolean
    Dim m_ReplaceNewPermissions As Boolean

    ''' <summary>
    ''' The search string lists start empty and the level flags start False. A scheduled revoke that
    ''' never sets them still passes real, empty lists to the manager. Subfolderlevel starts at 0.
    ''' </summary>
    Dim m_SearchStartStringlist As List(Of String) = New List(Of String)
    Dim m_SearchEndStringlist As List(Of String) = New List(Of String)
    Dim m_SearchStartString As String = String.Empty
    Dim m_SearchEndString As String = String.Empty
    Dim m_ReplaceonNlevel As Boolean = False
    Dim m_ReplaceUptoNlevel As Boolean = False
    Dim m_ReplaceafterNlevel As Boolean = False
    Dim m_ReplaceLeafNodes As Boolean
    Dim m_Subfolderlevel As Integer = 0

    Dim m_ConnectionManager As ConnectionManager = New ConnectionManager
    Dim m_TextBox_TaskScheduler As TextBox
    Dim m_PermissionReportTexbox_TaskScheduler As TextBox
    Dim _IsSQLExport As Boolean
    ''' <summary>
    ''' These lists and strings start as empty values rather than Nothing, so the scheduler
    ''' collectors give the manager empty collections when no caller has filled them. Assigning
    ''' Nothing through one of the setters removes that guarantee for the next scheduled run.
    ''' </summary>
    Dim m_SharedFolderList As List(Of String) = New List(Of String)
    Dim m_SelectedAccounts As List(Of String) = New List(Of String)
    Dim m_ApplyPermissions As List(Of String) = New List(Of String)
    Dim m_SelectedAceTypes As String = String.Empty
    Dim m_SelectedApplyonto As String = String.Empty
    Dim m_ApplyImmediate As Boolean = False
    Dim m_ApplyonNlevel As Boolean = False
    Dim m_ApplyUptoNlevel As Boolean = False
    Dim m_SelectedAceTypelist As List(Of String) = New List(Of String)
    Dim m_ApplyafterNlevel As Boolean = False
    Dim m_OrphanedSID As List(Of String) = New List(Of String)
    ''' <summary>
    ''' In both revoke paths this flag selects the replacement branch. It comes after
    ''' RemoveAllAccount and ahead of every removal pairing.
    ''' </summary>
    Dim m_ReplacePermissionsReport As Boolean
    ''' <summary>
    ''' The keys are lists, so any lookup would compare keys by reference. The code here only
    ''' enumerates the dictionary.
    ''' </summary>
    Dim m_ReplacePermissionsEntries As Dictionary(Of List(Of String), List(Of String))
    ''' <summary>
    ''' IsErrorFreeStatus is False until a handler resets it. The list below is the error list this
    ''' object gives to the manager. A scheduled run replaces it with the manager's list afterwards,
    ''' so later Clear calls act on whichever list is current.
    ''' </summary>
    Dim m_IsErrorFreeStatus As Boolean
    Dim m_ErrorDescription As List(Of String) = New List(Of String)

    Dim objDataHandler As DataHandler

    Public Property IsSQLExport() As Boolean
        Get
            Return _IsSQLExport
        End Get
        Set(ByVal value As Boolean)
            _IsSQLExport = value
        End Set
    End Property
    ''' <summary>
    ''' Only the scheduler methods read this list. Interactive handlers take their folder list from
    ''' objSelectionInfo.SharedFolderList instead, so setting this property has no effect on them.
    ''' </summary>
    Public Property SharedFolderList() As List(Of String)
        Get
            Return m_SharedFolderList
        End Get
        Set(ByVal value As List(Of String))
            m_SharedFolderList = value
        End Set
    End Property
    ''' <summary>
    ''' The scheduled grant and revoke collectors read this, and so do the account-filtered branches
    ''' of RevokeReportSchedule. Interactive handlers use objSelectionInfo.SelectedAccounts instead.
    ''' </summary>
    Public Property SelectedAccounts() As List(Of String)
        Get
            Return m_SelectedAccounts
        End Get
        Set(ByVal value As List(Of String))
            m_SelectedAccounts = value
        End Set
    End Property
    ''' <summary>
    ''' collectScheduleManagerDatatask and collectManagerDatatask1 pass this to the manager as
    ''' ApplyPermissions, unchanged.
    ''' </summary>
    Public Property ApplyPermissions() As List(Of String)
        Get
            Return m_ApplyPermissions
        End Get
        Set(ByVal value As List(Of String))
            m_ApplyPermissions = value
        End Set
    End Property
    ''' <summary>
    ''' Both scheduled collectors pass this single string to the manager. The scheduled revoke
    ''' collector passes SelectedAceTypelist alongside it.
    ''' </summary>
    Public Property SelectedAceTypes() As String
        Get
            Return m_SelectedAceTypes
        End Get
        Set(ByVal value As String)
            m_SelectedAceTypes = value
        End Set
    End Property
    ''' <summary>
    ''' collectManagerDatatask1 gives this to the manager as OrphanedSID. RevokeReportSchedule does
    ''' the same before it chooses a branch, so all three of its searches receive it.
    ''' </summary>
    Public Property OrphanedSID() As List(Of String)
        Get
            Return m_OrphanedSID
        End Get
        Set(ByVal value As List(Of String))
            m_OrphanedSID = value
        End Set
    End Property
    ''' <summary>
    ''' Only the scheduled revoke collector passes this list. The interactive revoke collector reads
    ''' SelectedAceTypeList from objSelectionInfo, which differs from this name only in letter case.
    ''' </summary>
    Public Property SelectedAceTypelist() As List(Of String)
        Get
            Return m_SelectedAceTypelist
        End Get
        Set(ByVal value As List(Of String))
            m_SelectedAceTypelist = value
        End Set
    End Property
    ''' <summary>
    ''' Both scheduled collectors give this string to the manager as SelectedApplyonto.
    ''' </summary>
    Public Property SelectedApplyonto() As String
        Get
            Return m_SelectedApplyonto
        End Get
        Set(ByVal value As String)
            m_SelectedApplyonto = value
        End Set
    End Property
    ''' <summary>
    ''' Only the scheduled grant collector reads this flag.
    ''' </summary>
    Public Property ApplyImmediate() As Boolean
        Get
            Return m_ApplyImmediate
        End Get
        Set(ByVal value As Boolean)
            m_ApplyImmediate = value
        End Set
    End Property
    ''' <summary>
    ''' The scheduled revoke collector and RevokeReportSchedule pass these three level flags to the
    ''' manager unchanged, together with Subfolderlevel and the search string lists. This class
    ''' never checks the flags against each other, so several can be True at once.
    ''' </summary>
    Public Property ApplyonNlevel() As Boolean
        Get
            Return m_ApplyonNlevel
        End Get
        Set(ByVal value As Boolean)
            m_ApplyonNlevel = value
        End Set
    End Property
    Public Property ApplyUptoNlevel() As Boolean
        Get
            Return m_ApplyUptoNlevel
        End Get
        Set(ByVal value As Boolean)
            m_ApplyUptoNlevel = value
        End Set
    End Property
    Public Property ApplyafterNlevel() As Boolean
        Get
            Return m_ApplyafterNlevel
        End Get
        Set(ByVal value As Boolean)
            m_ApplyafterNlevel = value
        End Set
    End Property
    ''' <summary>
    ''' The setter takes Object and, with Option Strict off, converts it to ConnectionManager at
    ''' run time. Any other type throws InvalidCastException.
    ''' </summary>
    Public WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal value As Object)
            ' Passing Nothing succeeds and leaves the field Nothing, because Nothing converts to
            ' any reference type.
            m_ConnectionManager = value
        End Set
    End Property
    ''' <summary>
    ''' This property uses m_PermissionReportTexbox_TaskScheduler. The property below, the one with
    ''' "Processing" in its name, uses m_TextBox_TaskScheduler.
    ''' </summary>
    Public Property PermissionReportFolderTexbox_TaskScheduler() As TextBox
        Get
            Return m_PermissionReportTexbox_TaskScheduler
        End Get
        Set(ByVal value As TextBox)
            m_PermissionReportTexbox_TaskScheduler = value
        End Set
    End Property
    Public Property PermissionReportFolderProcessingTexbox_TaskScheduler() As TextBox
        Get
            Return m_TextBox_TaskScheduler
        End Get
        Set(ByVal value As TextBox)
            m_TextBox_TaskScheduler = value
        End Set
    End Property
    ''' <summary>
    ''' Handlers that store the dialog controls overwrite this at the start of each run, so a value
    ''' a caller sets does not survive one of those runs.
    ''' </summary>
    Public Property PermissionReportFolderTexbox() As RichTextBox
        Get
            Return m_PermissionReportFolderTexbox
        End Get
        Set(ByVal value As RichTextBox)
            m_PermissionReportFolderTexbox = value
        End Set
    End Property
    Public Property PermissionReportFolderProcessingTexbox() As RichTextBox
        Get
            Return m_PermissionReportFolderProcessingTexbox
        End Get
        Set(ByVal value As RichTextBox)
            m_PermissionReportFolderProcessingTexbox = value
        End Set
    End Property
    Public Property PermissionReportCurrentProcessingTaskTexbox() As RichTextBox
        Get
            Return m_PermissionReportCurrentProcessingTaskTexbox
        End Get
        Set(ByVal value As RichTextBox)
            m_PermissionReportCurrentProcessingTaskTexbox = value
        End Set
    End Property
    ''' <summary>
    ''' The selection is write-only here: it can be replaced but not read back through this object.
    ''' The interactive handlers write IsErrorFreeStatus and ErrorDescription onto whichever
    ''' selection was last set here, so a caller that sets a new one reads results from that one.
    ''' </summary>
    Public WriteOnly Property BRSelectionInfoObject() As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
        Set(ByVal value As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo)
            objSelectionInfo = value
        End Set
    End Property
    ''' <summary>
    ''' Each handler copies this to the manager as MainWindowHandle before any manager call.
    ''' </summary>
    Public Property PermissionsReportFolderNameWindowHandle() As Integer
        Get
            Return m_PermissionsReportFolderNameWindowHandle
        End Get
        Set(ByVal value As Integer)
            m_PermissionsReportFolderNameWindowHandle = value
        End Set
    End Property
    ''' <summary>
    ''' CopyRules fills this from objSelectionInfo.Count. collectCheckedManagerDatatask gives the
    ''' manager the same source value as CheckedCount.
    ''' </summary>
    Public Property CheckeditemCount() As List(Of String)
        Get
            Return m_CheckeditemCount
        End Get
        Set(ByVal value As List(Of String))
            m_CheckeditemCount = value
        End Set
    End Property
    ''' <summary>
    ''' The apply flags are never set on the manager as properties. Handlers pass them as arguments
    ''' to each manager call that walks subfolders, files or leaf nodes.
    ''' </summary>
    Public Property ApplySubDirs() As Boolean
        Get
            Return m_ApplySubDirs
        End Get
        Set(ByVal value As Boolean)
            m_ApplySubDirs = value
        End Set
    End Property
    Public Property ApplySubFiles() As Boolean
        Get
            Return m_ApplySubFiles
        End Get
        Set(ByVal value As Boolean)
            m_ApplySubFiles = value
        End Set
    End Property
    ''' <summary>
    ''' Only the revoke, revoke-report and account-replace paths pass leaf-node scope through this
    ''' flag. The copy-account and replace-report paths use ReplaceLeafNodes instead.
    ''' </summary>
    Public Property ApplyLeafNodes() As Boolean
        Get
            Return m_ApplyLeafNodes
        End Get
        Set(ByVal value As Boolean)
            m_ApplyLeafNodes = value
        End Set
    End Property
    ''' <summary>
    ''' CAPReport and RevokeCAPRules each fill this from objSelectionInfo when they run. Scheduled
    ''' callers would need to set it themselves.
    ''' </summary>
    Public Property RevokeCAP() As Boolean
        Get
            Return m_RevokeCAP
        End Get
        Set(ByVal value As Boolean)
            m_RevokeCAP = value
        End Set
    End Property
    Public Property RevokeSpecifiedCAP() As Boolean
        Get
            Return m_RevokeSpecifiedCAP
        End Get
        Set(ByVal value As Boolean)
            m_RevokeSpecifiedCAP = value
        End Set
    End Property
    Public Property SelectedShare() As List(Of String)
        Get
            Return m_SelectedShare
        End Get
        Set(ByVal value As List(Of String))
            m_SelectedShare = value
        End Set
    End Property
    ''' <summary>
    ''' Every grant and copy handler tests the three root-mode flags in the same order: reset-all,
    ''' then add-to-existing, then reset-existing. The same three are also passed together to
    ''' ApplyPermissionOnDescendants.
    ''' </summary>
    Public Property ResetAllPermissions() As Boolean
        Get
            Return m_ResetAllPermissions
        End Get
        Set(ByVal value As Boolean)
            m_ResetAllPermissions = value
        End Set
    End Property
    Public Property AddwithExistAccPermissions() As Boolean
        Get
            Return m_AddwithExistAccPermissions
        End Get
        Set(ByVal value As Boolean)
            m_AddwithExistAccPermissions = value
        End Set
    End Property
    Public Property ResetExistAccPermissions() As Boolean
        Get
            Return m_ResetExistAccPermissions
        End Get
        Set(ByVal value As Boolean)
            m_ResetExistAccPermissions = value
        End Set
    End Property
    ''' <summary>
    ''' The grant and copy handlers test allow, copy and remove inheritance in that order, and only
    ''' the first flag that is set has an effect.
    ''' </summary>
    Public Property AllowInheritance() As Boolean
        Get
            Return m_AllowInheritance
        End Get
        Set(ByVal value As Boolean)
            m_AllowInheritance = value
        End Set
    End Property
    Public Property PolicyName() As String
        Get
            Return m_PolicyName
        End Get
        Set(ByVal value As String)
            m_PolicyName = value
        End Set
    End Property
    Public Property CopyInheritance() As Boolean
        Get
            Return m_CopyInheritance
        End Get
        Set(ByVal value As Boolean)
            m_CopyInheritance = value
        End Set
    End Property
    Public Property RemoveInheritance() As Boolean
        Get
            Return m_RemoveInheritance
        End Get
        Set(ByVal value As Boolean)
            m_RemoveInheritance = value
        End Set
    End Property
    ''' <summary>
    ''' When set, explicit entries are removed from child nodes after the root step and before
    ''' descendants receive permissions.
    ''' </summary>
    Public Property RemoveChildExplicity() As Boolean
        Get
            Return m_RemoveChildExplicity
        End Get
        Set(ByVal value As Boolean)
            m_RemoveChildExplicity = value
        End Set
    End Property
    Public Property IncludeDescendants() As Boolean
        Get
            Return m_IncludeDescendants
        End Get
        Set(ByVal value As Boolean)
            m_IncludeDescendants = value
        End Set
    End Property
    ''' <summary>
    ''' RevokeRules fills this from objSelectionInfo.ExactMatch, a member with a different name.
    ''' When True, revoke skips the pairing table and uses the three exact-match calls.
    ''' </summary>
    Public Property ExactMatchPermissions() As Boolean
        Get
            Return m_ExactMatchPermissions
        End Get
        Set(ByVal value As Boolean)
            m_ExactMatchPermissions = value
        End Set
    End Property
    ''' <summary>
    ''' RemoveAllAccount beats every other revoke choice. RemoveSelectedAccount is tested in the
    ''' revoke pairing table and, with RemoveSelectedAccountoption, in the report branches.
    ''' </summary>
    Public Property RemoveAllAccount() As Boolean
        Get
            Return m_RemoveAllAccount
        End Get
        Set(ByVal value As Boolean)
            m_RemoveAllAccount = value
        End Set
    End Property
    Public Property RemoveSelectedAccount() As Boolean
        Get
            Return m_RemoveSelectedAccount
        End Get
        Set(ByVal value As Boolean)
            m_RemoveSelectedAccount = value
        End Set
    End Property
    ''' <summary>
    ''' Only RevokeReport fills this pair, from the selection's RemoveoptionAllAccount and
    ''' RemoveoptionselectedAccount. The report branches test RemoveSelectedAccountoption.
    ''' </summary>
    Public Property RemoveAllAccountoption() As Boolean
        Get
            Return m_RemoveAllAccountoption
        End Get
        Set(ByVal value As Boolean)
            m_RemoveAllAccountoption = value
        End Set
    End Property
    Public Property RemoveSelectedAccountoption() As Boolean
        Get
            Return m_RemoveSelectedAccountoption
        End Get
        Set(ByVal value As Boolean)
            m_RemoveSelectedAccountoption = value
        End Set
    End Property
    ''' <summary>
    ''' The two entry flags choose, in the non-exact revoke pairings, between removing every
    ''' permission entry and removing only the selected entries.
    ''' </summary>
    Public Property RemoveallPermissionsEntry() As Boolean
        Get
            Return m_RemoveallPermissionsEntry
        End Get
        Set(ByVal value As Boolean)
            m_RemoveallPermissionsEntry = value
        End Set
    End Property
    Public Property RemoveselectedPermissionsEntry() As Boolean
        Get
            Return m_RemoveselectedPermissionsEntry
        End Get
        Set(ByVal value As Boolean)
            m_RemoveselectedPermissionsEntry = value
        End Set
    End Property
    ''' <summary>
    ''' The revoke rule paths combine this pair with the entry flags. For example,
    ''' RemoveoptionselectedAccount with RemoveallPermissionsEntry selects
    ''' RemoveselectedAccountwithoutpermissionSelection. In exact-match mode only
    ''' RemoveoptionselectedAccount is tested.
    ''' </summary>
    Public Property RemoveoptionAllAccount() As Boolean
        Get
            Return m_RemoveoptionAllAccount
        End Get
        Set(ByVal value As Boolean)
            m_RemoveoptionAllAccount = value
        End Set
    End Property
    Public Property RemoveoptionselectedAccount() As Boolean
        Get
            Return m_RemoveoptionselectedAccount
        End Get
        Set(ByVal value As Boolean)
            m_RemoveoptionselectedAccount = value
        End Set
    End Property
    ''' <summary>
    ''' CopyRules fills this. The copy collector gives the manager the same selection value as
    ''' SourceFolder.
    ''' </summary>
    Public Property SourceFolderName() As String
        Get
            Return m_SourceFolderName
        End Get
        Set(ByVal value As String)
            m_SourceFolderName = value
        End Set
    End Property
    Public Property SourceFolderOwner() As String
        Get
            Return m_SourceFolderOwner
        End Get
        Set(ByVal value As String)
            m_SourceFolderOwner = value
        End Set
    End Property
    ''' <summary>
    ''' ReplaceReport copies both replace flags onto this object. CopyAccountRules puts the
    ''' selection's values straight onto the manager instead, so this field is not updated there.
    ''' </summary>
    Public Property ReplaceExistPermissions() As Boolean
        Get
            Return m_ReplaceExistPermissions
        End Get
        Set(ByVal value As Boolean)
            m_ReplaceExistPermissions = value
        End Set
    End Property
    Public Property ReplaceNewPermissions() As Boolean
        Get
            Return m_ReplaceNewPermissions
        End Get
        Set(ByVal value As Boolean)
            m_ReplaceNewPermissions = value
        End Set
    End Property
    ''' <summary>
    ''' The scheduled revoke collector and RevokeReportSchedule pass these lists to the manager as
    ''' SearchStartStringList and SearchEndStringList.
    ''' </summary>
    Public Property SearchStartStringlist() As List(Of String)
        Get
            Return m_SearchStartStringlist
        End Get
        Set(ByVal value As List(Of String))
            m_SearchStartStringlist = value
        End Set
    End Property
    Public Property SearchEndStringlist() As List(Of String)
        Get
            Return m_SearchEndStringlist
        End Get
        Set(ByVal value As List(Of String))
            m_SearchEndStringlist = value
        End Set
    End Property
    Public Property SearchStartString() As String
        Get
            Return m_SearchStartString
        End Get
        Set(ByVal value As String)
            m_SearchStartString = value
        End Set
    End Property
    Public Property SearchEndString() As String
        Get
            Return m_SearchEndString
        End Get
        Set(ByVal value As String)
            m_SearchEndString = value
        End Set
    End Property
    ''' <summary>
    ''' The depth is an Integer and defaults to 0. The manager receives it together with the
    ''' on-level, up-to-level and after-level flags.
    ''' </summary>
    Public Property Subfolderlevel() As Integer
        Get
            Return m_Subfolderlevel
        End Get
        Set(ByVal value As Integer)
            m_Subfolderlevel = value
        End Set
    End Property
    ''' <summary>
    ''' This is the leaf-node argument for the copy-account removal call and for the replace-report
    ''' search.
    ''' </summary>
    Public Property ReplaceLeafNodes() As Boolean
        Get
            Return m_ReplaceLeafNodes
        End Get
        Set(ByVal value As Boolean)
            m_ReplaceLeafNodes = value
        End Set
    End Property
    Public Property ReplaceonNlevel() As Boolean
        Get
            Return m_ReplaceonNlevel
        End Get
        Set(ByVal value As Boolean)
            m_ReplaceonNlevel = value
        End Set
    End Property
    Public Property ReplaceUptoNlevel() As Boolean
        Get
            Return m_ReplaceUptoNlevel
        End Get
        Set(ByVal value As Boolean)
            m_ReplaceUptoNlevel = value
        End Set
    End Property
    Public Property ReplaceafterNlevel() As Boolean
        Get
            Return m_ReplaceafterNlevel
        End Get
        Set(ByVal value As Boolean)
            m_ReplaceafterNlevel = value
        End Set
    End Property
    ''' <summary>
    ''' Updatepermissions compares this with 0 to decide between updating allow rights and removing
    ''' the empty allow entry.
    ''' </summary>
    Public Property Allowpermissions() As FileSystemRights
        Get
            Return m_Allowpermissions
        End Get
        Set(ByVal value As FileSystemRights)
            m_Allowpermissions = value
        End Set
    End Property
    Public Property Denypermissions() As FileSystemRights
        Get
            Return m_Denypermissions
        End Get
        Set(ByVal value As FileSystemRights)
            m_Denypermissions = value
        End Set
    End Property
    ''' <summary>
    ''' The type is Short. On the modify path only the selection's own flag reaches the manager.
    ''' </summary>
    Public Property Inheritenceflag() As Short
        Get
            Return m_Inheritenceflag
        End Get
        Set(ByVal value As Short)
            m_Inheritenceflag = value
        End Set
    End Property
    Public Property Propagationflag() As Short
        Get
            Return m_Propagationflag
        End Get
        Set(ByVal value As Short)
            m_Propagationflag = value
        End Set
    End Property
    ''' <summary>
    ''' False selects the advanced branch of Updatepermissions. True selects the basic branch, which
    ''' also consults the two special flags.
    ''' </summary>
    Public Property Basicpermission() As Boolean
        Get
            Return m_Basicpermission
        End Get
        Set(ByVal value As Boolean)
            m_Basicpermission = value
        End Set
    End Property
    ''' <summary>
    ''' In basic mode, a special flag that is set next to a zero mask stops the empty-entry removal
    ''' for that side, and no update call is made for it.
    ''' </summary>
    Public Property SpecialBasicAllowper() As Boolean
        Get
            Return m_SpecialBasicAllowper
        End Get
        Set(ByVal value As Boolean)
            m_SpecialBasicAllowper = value
        End Set
    End Property
    Public Property SpecialBasicDenyper() As Boolean
        Get
            Return m_SpecialBasicDenyper
        End Get
        Set(ByVal value As Boolean)
            m_SpecialBasicDenyper = value
        End Set
    End Property
    Public Property RemoveOrphanedAccount() As Boolean
        Get
            Return m_RemoveOrphanedAccount
        End Get
        Set(ByVal value As Boolean)
            m_RemoveOrphanedAccount = value
        End Set
    End Property
    ''' <summary>
    ''' Each interactive rule handler resets this to True and gives it to the manager. Scheduled
    ''' handlers also overwrite it with the manager's result at the end.
    ''' </summary>
    Public Property IsErrorFreeStatus() As Boolean
        Get
            Return m_IsErrorFreeStatus
        End Get
        Set(ByVal value As Boolean)
            m_IsErrorFreeStatus = value
        End Set
    End Property
    ''' <summary>
    ''' The setter replaces the list reference. Several handlers call Clear on this list first, so
    ''' assigning Nothing here makes the next such handler fail at that Clear.
    ''' </summary>
    Public Property ErrorDescription() As List(Of String)
        Get
            Return m_ErrorDescription
        End Get
        Set(ByVal value As List(Of String))
            m_ErrorDescription = value
        End Set
    End Property
    Public Property ReplacePermissionsReport() As Boolean
        Get
            Return m_ReplacePermissionsReport
        End Get
        Set(ByVal value As Boolean)
            m_ReplacePermissionsReport = value
        End Set
    End Property
    ''' <summary>
    ''' Keys and values are both string lists. The revoke paths pass each pair, whole, to
    ''' RepalceExistpermission.
    ''' </summary>
    Public Property ReplacePermissionsEntries() As Dictionary(Of List(Of String), List(Of String))
        Get
            Return m_ReplacePermissionsEntries
        End Get
        Set(ByVal value As Dictionary(Of List(Of String), List(Of String)))
            m_ReplacePermissionsEntries = value
        End Set
    End Property

    ''' <summary>
    ''' This is the default indexed property, so analyser("Report211") reads it without naming
    ''' it.
    ''' </summary>
    Default ReadOnly Property GetReportCategoryIDForReport(ByVal strReportID As String) As Short


        Get
            ' The category starts at 0, which is PermissionCategory_Unknown, and stays there
            ' unless a branch below matches.
            Dim shtCategoryID As Short = 0
            ' Option Strict is off, so the report ID becomes a Short once "Report" is
            ' stripped. For example, "Report211" gives 211 and maps to the grant category (1).
            ' An ID that is not numeric after stripping throws InvalidCastException.
            Dim shtReportNumber As Short = Replace(strReportID, "Report", "")
            ' The Short is compared against string literals, which VB converts implicitly.
            ' Every number other than 211 or 222 falls through and returns 0
            ' (PermissionCategory_Unknown). That includes 233 and 244, which GetReportName
            ' does name.
            If shtReportNumber = "211" Then
                shtCategoryID = PermissionCategory.PermissionCategory_GRANT_PERMISSIONS
            ElseIf shtReportNumber = "222" Then
                shtCategoryID = PermissionCategory.PermissionCategory_REVOKE_PERMISSIONS
            End If
            ' The Short is returned unchanged, so callers compare it with the PermissionCategory
            ' values 1, 2 and 0.
            Return shtCategoryID
        End Get
    End Property
    ''' <summary>
    ''' The Object value is converted to DataHandler at run time, and anything else throws
    ''' InvalidCastException.
    ''' </summary>
    Public WriteOnly Property GObj_DataHandler() As Object
        Set(ByVal Value As Object)
            ' Nothing is accepted and leaves the field Nothing.
            objDataHandler = Value
        End Set
    End Property
    ''' <summary>
    ''' No return type is declared, so the value is an Object holding a String. An unrecognised
    ''' ID yields an empty string rather than Nothing.
    ''' </summary>
    ReadOnly Property GetReportName(ByVal strReportID As String)
        Get
            ' Each ID must match one of the four literals exactly. GetReportCategoryIDForReport
            ' gives a category for only the first two, so "Report233" gets a name here but
            ' category 0 there.
            Select Case strReportID
                Case "Report211"
                    Return "Grant Permissions"
                Case "Report222"
                    Return "Revoke Permissions"
                Case "Report233"
                    Return "Copy Permissions"
                Case "Report244"
                    Return "Replace Permissions"
                Case Else
                    Return ""
            End Select
        End Get

    End Property

    ''' <summary>
    ''' These values are what GetReportCategoryIDForReport returns. Grant is 1, revoke is 2, and
    ''' 0 means no category matched.
    ''' </summary>
    Private Enum PermissionCategory
        ''' <summary>
        ''' These values are cast to Short when assigned to shtCategoryID. Any new member must fit
        ''' in a Short.
        ''' </summary>
        PermissionCategory_Unknown = 0
        PermissionCategory_REVOKE_PERMISSIONS = 2
        PermissionCategory_GRANT_PERMISSIONS = 1
    End Enum

    ''' <summary>
    ''' Interactive grant. The method resets the error state, prepares the dialog and copies eight
    ''' flags from objSelectionInfo. It then runs the collector and applies the root, child,
    ''' descendant and inheritance steps in that order. Finally it writes the manager's result to
    ''' objSelectionInfo.
    ''' </summary>
    Public Sub GrantRules()
        Try

            ' The error state is reset before the collector passes it to the manager, so that
            ' a previous run's errors are not handed over. The collector below must run after
            ' this reset.
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()

            ' The progress bar and cancel button are hidden for every operation, so the
            ' marquee is the only activity shown.
            objProcessingDlg.ShowProgressBar(False)
            ' These three calls and the title run before the controls are fetched, so the dialog
            ' shows the grant title before any work starts.
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Grant Permissions...")
            objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportTasknameTextControl().Refresh()

            ' The dialog's three text controls are handed to the manager as its progress
            ' outputs. They are fetched after the refreshes above.
            Me.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
            Me.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
            Me.PermissionReportCurrentProcessingTaskTexbox = objProcessingDlg.GetReportTasknameTextControl

            ' The branches below test these eight flags. They are copied onto this object first,
            ' so every test reads the selection as it was at the start of the run.
            Me.ResetAllPermissions = Me.objSelectionInfo.ResetAllPermissions
            Me.AddwithExistAccPermissions = Me.objSelectionInfo.AddwithExistAccPermissions
            Me.ResetExistAccPermissions = Me.objSelectionInfo.ResetExistAccPermissions
            Me.RemoveChildExplicity = Me.objSelectionInfo.RemoveChildExplicity
            Me.IncludeDescendants = Me.objSelectionInfo.IncludeDescendants
            Me.AllowInheritance = Me.objSelectionInfo.AllowInheritance
            Me.CopyInheritance = Me.objSelectionInfo.CopyInheritance
            Me.RemoveInheritance = Me.objSelectionInfo.RemoveInheritance

            ' These assignments come before any manager call, so the manager already holds the
            ' dialog controls and window handle when the work starts.
            objNTFSPermissionManager.PermissionReportFolderTexboxORG = Me.PermissionReportFolderTexbox
            objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = Me.PermissionReportFolderProcessingTexbox
            objNTFSPermissionManager.PermissionReportProcessingTaskName = Me.PermissionReportCurrentProcessingTaskTexbox
            objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle

            ' The collector must run before any manager call, because it supplies the folder
            ' list, accounts and ACE selection those calls use.
            collectManagerDatatask()
            ' The three root modes are mutually exclusive. Precedence is reset-all, then
            ' add-to-existing, then reset-existing, and if none is set the root is not
            ' touched. Explicit entries are removed before the new permissions are applied, so
            ' the applied entries survive the reset.
            If Me.ResetAllPermissions Then
                objNTFSPermissionManager.RemoveAllExplicitPermission()
                objNTFSPermissionManager.ApplyPermissiontoshare()
            ElseIf Me.AddwithExistAccPermissions Then
                objNTFSPermissionManager.ApplyPermissiontoshare()
            ElseIf Me.ResetExistAccPermissions Then
                objNTFSPermissionManager.ResetExistpermission()
            End If

            ' Explicit entries are stripped from child nodes before descendants are processed,
            ' so the removal cannot undo what ApplyPermissionOnDescendants applies below.
            If Me.RemoveChildExplicity Then

                objNTFSPermissionManager.RemoveExplicitPermissionfromSubNode()
            End If
            If Me.IncludeDescendants Then


                ' The same three root-mode flags are passed on so that descendants follow the
                ' mode chosen for the root.
                objNTFSPermissionManager.ApplyPermissionOnDescendants(Me.AddwithExistAccPermissions, Me.ResetExistAccPermissions, Me.ResetAllPermissions)
            End If

            ' Only one inheritance action runs, with allow taking precedence over copy and
            ' copy over remove. It runs last, after all explicit entries are in place.
            If Me.AllowInheritance Then
                objNTFSPermissionManager.AllowInheritance()
            ElseIf Me.CopyInheritance Then
                objNTFSPermissionManager.CopyInheritance()
            ElseIf Me.RemoveInheritance Then
                objNTFSPermissionManager.RemoveInheritance()
            End If

            ' Interactive runs report their outcome through objSelectionInfo, which is the
            ' object the caller passed in. This object's own IsErrorFreeStatus is not updated
            ' here.
            Me.objSelectionInfo.IsErrorFreeStatus = objNTFSPermissionManager.IsErrorFreeStatus
            Me.objSelectionInfo.ErrorDescription = objNTFSPermissionManager.ErrorDescription

            ' The dialog is closed only after the status has been copied back, so the caller never
            ' sees a closed dialog with stale results.
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' The log entry uses VB's Err object, which the runtime fills from the caught
            ' exception. The message is then added to this object's list, and that list goes to
            ' objSelectionInfo with IsErrorFreeStatus False.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "GrantRules")
            Me.ErrorDescription.Add(ex.Message)
            Me.objSelectionInfo.IsErrorFreeStatus = False
            Me.objSelectionInfo.ErrorDescription = Me.ErrorDescription
            ' This Nothing check covers a run that starts after Collect has cleared the field.
            If objProcessingDlg IsNot Nothing Then
                objProcessingDlg.CloseDialog()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Copy-account removal. The selection's replace flags, account lists and level settings go to
    ''' the manager, and then RemoveSelectedReplaceAccounts runs once with the subfolder, file and
    ''' leaf flags. No case in objStatusUpdater_ProcessStart leads here.
    ''' </summary>
    Public Sub CopyAccountRules()
        Try
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()

            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Copy Account Permissions...")
            objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportTasknameTextControl().Refresh()

            Me.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
            Me.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
            Me.PermissionReportCurrentProcessingTaskTexbox = objProcessingDlg.GetReportTasknameTextControl

            ' The subfolder and file flags are kept on this object and passed as arguments.
            ' The two replace flags go straight onto the manager instead.
            Me.ApplySubDirs = Me.objSelectionInfo.ApplySubDirs
            Me.ApplySubFiles = Me.objSelectionInfo.ApplySubFiles
            objNTFSPermissionManager.ReplaceExistPermissions = Me.objSelectionInfo.ReplaceExistPermissions
            Me.objNTFSPermissionManager.ReplaceNewPermissions = Me.objSelectionInfo.ReplaceNewPermissions
            Me.ReplaceLeafNodes = Me.objSelectionInfo.ReplaceLeafNodes

            Me.objNTFSPermissionManager.PermissionReportFolderTexboxORG = Me.PermissionReportFolderTexbox
            Me.objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = Me.PermissionReportFolderProcessingTexbox
            Me.objNTFSPermissionManager.PermissionReportProcessingTaskName = Me.PermissionReportCurrentProcessingTaskTexbox
            Me.objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
            ' The controls and window handle are assigned before the collector runs, which is the
            ' same order as in the grant path.
            collectCopyRulesManagerDatatask()

            ' This runs after the copy collector, which must supply the replace account lists
            ' and level settings first.
            objNTFSPermissionManager.RemoveSelectedReplaceAccounts(Me.ApplySubDirs, Me.ApplySubFiles, Me.ReplaceLeafNodes)


            Me.objSelectionInfo.IsErrorFreeStatus = objNTFSPermissionManager.IsErrorFreeStatus
            Me.objSelectionInfo.ErrorDescription = objNTFSPermissionManager.ErrorDescription
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' The Catch only writes a log entry, tagged ReplaceRules, and does not add the message
            ' to ErrorDescription.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "ReplaceRules")
        End Try
    End Sub
    ''' <summary>
    ''' Interactive revoke. The method copies every revoke flag from objSelectionInfo and runs the
    ''' revoke collector. It then picks at most one removal or replacement path and writes the
    ''' manager's result back to objSelectionInfo.
    ''' </summary>
    Public Sub RevokeRules()
        Try
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()

            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Revoke Permissions...")
            objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportTasknameTextControl().Refresh()

            ' In this handler the dialog's controls go straight to the manager, so this object's
            ' three rich-text-box properties keep their earlier values.
            Me.objNTFSPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
            Me.objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
            Me.objNTFSPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
            Me.objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
            Me.ExactMatchPermissions = Me.objSelectionInfo.ExactMatch
            Me.RemoveSelectedAccount = Me.objSelectionInfo.RemoveSelectedAccount
            Me.RemoveAllAccount = Me.objSelectionInfo.RemoveAllAccount
            Me.RemoveallPermissionsEntry = Me.objSelectionInfo.RemoveallPermissionsEntry
            Me.RemoveselectedPermissionsEntry = Me.objSelectionInfo.RemoveselectedPermissionsEntry

            Me.RemoveoptionAllAccount = Me.objSelectionInfo.RemoveoptionAllAccount
            Me.RemoveoptionselectedAccount = Me.objSelectionInfo.RemoveoptionselectedAccount
            Me.RemoveOrphanedAccount = Me.objSelectionInfo.RemoveOrphanedAccount
            Me.ApplySubDirs = Me.objSelectionInfo.ApplySubDirs
            Me.ApplySubFiles = Me.objSelectionInfo.ApplySubFiles
            Me.ApplyLeafNodes = Me.objSelectionInfo.ApplyLeafNodes
            Me.ReplacePermissionsReport = Me.objSelectionInfo.ReplacePermissionsReport
            ' The dictionary reference is taken from the selection as it stands here. The
            ' replacement loop below enumerates that dictionary.
            Me.ReplacePermissionsEntries = Me.objSelectionInfo.ReplacePermissionsEntries
            ' The collector runs after the flags are copied and before any branch. Every branch
            ' below therefore finds the accounts, folders, ACE choices, levels and orphaned SIDs
            ' already on the manager.
            collectRevokeManagerDatatask()
            ' RemoveAllAccount takes precedence over every other revoke option.
            ' ReplacePermissionsReport is next, and replacement runs instead of removal when
            ' it is set. Only after those do the exact-match and non-exact-match paths apply.
            If Me.RemoveAllAccount Then
                ' This makes the same call, with the same arguments, as the first non-exact
                ' pairing. RemoveAllAccount therefore acts like RemoveoptionAllAccount combined
                ' with RemoveallPermissionsEntry, whatever the entry flags say.
                objNTFSPermissionManager.RemoveallAccountswithoutPermissionSelection(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
            ElseIf Me.ReplacePermissionsReport Then
                ' Each item is a KeyValuePair of two string lists, passed whole to
                ' RepalceExistpermission. If ReplacePermissionsEntries is Nothing, For Each
                ' throws and the Catch below logs the error.
                For Each ExistObject In Me.ReplacePermissionsEntries
                    objNTFSPermissionManager.RepalceExistpermission(ExistObject)
                Next
            ElseIf Me.ExactMatchPermissions = False Then

                ' These pairings are tested top to bottom and only the first match runs. If no
                ' pairing matches, nothing is removed in this branch. The orphaned-account
                ' pairing with selected entries is tested before the selected-account pairing,
                ' so when both flags are set the orphaned removal wins.
                If Me.RemoveoptionAllAccount And Me.RemoveallPermissionsEntry Then
                    objNTFSPermissionManager.RemoveallAccountswithoutPermissionSelection(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                ElseIf Me.RemoveoptionAllAccount And Me.RemoveselectedPermissionsEntry Then
                    objNTFSPermissionManager.RemoveAllaccountwithselectedPermissions(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                ElseIf Me.RemoveoptionselectedAccount And Me.RemoveallPermissionsEntry Then
                    objNTFSPermissionManager.RemoveselectedAccountwithoutpermissionSelection(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                ElseIf Me.RemoveOrphanedAccount And Me.RemoveselectedPermissionsEntry Then
                    objNTFSPermissionManager.RemoveOrphandAccountandPermissions(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                ElseIf Me.RemoveSelectedAccount And Me.RemoveselectedPermissionsEntry Then
                    objNTFSPermissionManager.RemoveSelectedAccountandPermissions(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                ElseIf Me.RemoveOrphanedAccount And Me.RemoveallPermissionsEntry Then
                    objNTFSPermissionManager.RemoveOrphanedAccountwithoutpermissionSelection(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                End If
            Else
                ' Exact-match mode has a default: when neither the selected-account flag nor
                ' the orphaned flag is set, removal applies to all accounts. So this branch
                ' always calls one of the three methods.
                If Me.RemoveoptionselectedAccount Then
                    objNTFSPermissionManager.RemoveSelectedAccountwithExactPermission(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)

                ElseIf Me.RemoveOrphanedAccount Then
                    objNTFSPermissionManager.RemoveOrphandAccountwithExactPermission(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                Else
                    objNTFSPermissionManager.RemoveAllAccountwithExactPermission(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                End If
            End If

            ' The manager's status and error list reach objSelectionInfo only on this success
            ' path.
            Me.objSelectionInfo.IsErrorFreeStatus = objNTFSPermissionManager.IsErrorFreeStatus
            Me.objSelectionInfo.ErrorDescription = objNTFSPermissionManager.ErrorDescription
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' The Catch only writes a log entry. Nothing is added to ErrorDescription here.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "RevokeRules")
        End Try
    End Sub

    ''' <summary>
    ''' The grant collector takes every value from objSelectionInfo except the error state. That
    ''' comes from this object, after the caller's reset, so the manager starts with an empty list
    ''' and True.
    ''' </summary>
    Private Sub collectManagerDatatask()
        Me.objNTFSPermissionManager.SelectedAccounts = Me.objSelectionInfo.SelectedAccounts
        Me.objNTFSPermissionManager.SharedFolderCounter = Me.objSelectionInfo.SharedFolderCounter
        Me.objNTFSPermissionManager.SharedFolderList = Me.objSelectionInfo.SharedFolderList
        Me.objNTFSPermissionManager.SelectedAceTypes = Me.objSelectionInfo.SelectedAceTypes
        Me.objNTFSPermissionManager.SelectedApplyonto = Me.objSelectionInfo.SelectedApplyonto
        Me.objNTFSPermissionManager.SearchReportName = Me.objSelectionInfo.SearchReportName
        Me.objNTFSPermissionManager.ApplyImmediate = Me.objSelectionInfo.ApplyImmediate
        Me.objNTFSPermissionManager.ApplyPermissions = Me.objSelectionInfo.ApplyPermissions
        ' This is the grant counterpart of the pair set in collectCheckedManagerDatatask.
        Me.objNTFSPermissionManager.IsGrantActive = True
        Me.objNTFSPermissionManager.IsCopyActive = False
        Me.objNTFSPermissionManager.ErrorDescription = Me.ErrorDescription
        Me.objNTFSPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus

    End Sub

    ''' <summary>
    ''' Besides the grant-style fields, this collector passes SelectedOptions,
    ''' SelectedReplaceAccounts and the replace level settings. It sets neither IsGrantActive nor
    ''' IsCopyActive, so the manager keeps whatever values an earlier collector left there.
    ''' </summary>
    Private Sub collectCopyRulesManagerDatatask()

        Call objStatusUpdater.OnProcessStatusUpdate("Collecting data...")

        Me.objNTFSPermissionManager.SelectedOptions = Me.objSelectionInfo.SelectedOptions
        Me.objNTFSPermissionManager.SelectedAccounts = Me.objSelectionInfo.SelectedAccounts
        Me.objNTFSPermissionManager.SelectedReplaceAccounts = Me.objSelectionInfo.SelectedReplaceAccounts
        Me.objNTFSPermissionManager.SharedFolderCounter = Me.objSelectionInfo.SharedFolderCounter
        Me.objNTFSPermissionManager.SharedFolderList = Me.objSelectionInfo.SharedFolderList
        Me.objNTFSPermissionManager.SelectedAceTypes = Me.objSelectionInfo.SelectedAceTypes
        Me.objNTFSPermissionManager.SelectedApplyonto = Me.objSelectionInfo.SelectedApplyonto
        Me.objNTFSPermissionManager.ApplyImmediate = Me.objSelectionInfo.ApplyImmediate
        Me.objNTFSPermissionManager.SearchReportName = Me.objSelectionInfo.SearchReportName
        Me.objNTFSPermissionManager.SearchStartStringList = Me.objSelectionInfo.SearchStartStringList
        Me.objNTFSPermissionManager.SearchEndStringList = Me.objSelectionInfo.SearchEndStringList
        Me.objNTFSPermissionManager.Subfolderlevel = Me.objSelectionInfo.Subfolderlevel
        Me.objNTFSPermissionManager.ReplaceonNlevel = Me.objSelectionInfo.ReplaceonNlevel
        Me.objNTFSPermissionManager.ReplaceUptoNlevel = Me.objSelectionInfo.ReplaceUptoNlevel
        Me.objNTFSPermissionManager.ReplaceafterNlevel = Me.objSelectionInfo.ReplaceafterNlevel
        Me.objNTFSPermissionManager.ApplyPermissions = Me.objSelectionInfo.ApplyPermissions
        Me.objNTFSPermissionManager.ErrorDescription = Me.ErrorDescription
        Me.objNTFSPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
    End Sub
    ''' <summary>
    ''' This collector passes the level flags, IncludeLevels, SearchReportName and OrphanedSID that
    ''' the revoke calls use. Like the copy-account collector, it leaves IsGrantActive and
    ''' IsCopyActive as they were.
    ''' </summary>
    Private Sub collectRevokeManagerDatatask()
        Call objStatusUpdater.OnProcessStatusUpdate("Collecting data...")
        Me.objNTFSPermissionManager.SelectedAccounts = Me.objSelectionInfo.SelectedAccounts
        Me.objNTFSPermissionManager.SharedFolderCounter = Me.objSelectionInfo.SharedFolderCounter
        Me.objNTFSPermissionManager.SharedFolderList = Me.objSelectionInfo.SharedFolderList
        ' The revoke path passes both the ACE type list and the single SelectedAceTypes
        ' string.
        Me.objNTFSPermissionManager.SelectedAceTypelist = Me.objSelectionInfo.SelectedAceTypeList
        Me.objNTFSPermissionManager.SearchReportName = Me.objSelectionInfo.SearchReportName
        Me.objNTFSPermissionManager.SearchStartStringList = Me.objSelectionInfo.SearchStartStringList
        Me.objNTFSPermissionManager.SearchEndStringList = Me.objSelectionInfo.SearchEndStringList
        Me.objNTFSPermissionManager.Subfolderlevel = Me.objSelectionInfo.Subfolderlevel
        Me.objNTFSPermissionManager.IncludeLevels = Me.objSelectionInfo.IncludeLevels
        Me.objNTFSPermissionManager.ApplyonNlevel = Me.objSelectionInfo.ApplyonNlevel
        Me.objNTFSPermissionManager.ApplyUptoNlevel = Me.objSelectionInfo.ApplyUptoNlevel
        Me.objNTFSPermissionManager.ApplyafterNlevel = Me.objSelectionInfo.ApplyafterNlevel
        Me.objNTFSPermissionManager.ApplyPermissions = Me.objSelectionInfo.ApplyPermissions
        Me.objNTFSPermissionManager.OrphanedSID = Me.objSelectionInfo.OrphanedSID
        Me.objNTFSPermissionManager.ErrorDescription = Me.ErrorDescription
        Me.objNTFSPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
        Me.objNTFSPermissionManager.SelectedAceTypes = Me.objSelectionInfo.SelectedAceTypes
        Me.objNTFSPermissionManager.SelectedApplyonto = Me.objSelectionInfo.SelectedApplyonto
    End Sub
    ''' <summary>
    ''' Any exception from the updater is logged under StartProcess and not passed back to the
    ''' caller.
    ''' </summary>
    Public Sub StartProcess(ByVal processname As String)
        Try

            ' The name passed here is expected to be one of the process names switched on in
            ' objStatusUpdater_ProcessStart.
            objStatusUpdater.StartProcess(Nothing, processname, Nothing)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "StartProcess")
        End Try
    End Sub
    ''' <summary>
    ''' The name "Collect" runs GrantReport, not the Collect method, and "CollectRevokeReport" runs
    ''' RevokeReport. CopyAccountRules, ReplaceReport and the scheduler methods have no case here,
    ''' so they can only be reached by calling them directly.
    ''' </summary>
    Private Sub objStatusUpdater_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        ' The marquee is switched on before any work starts, because the handlers hide the
        ' dialog's progress bar.
        objStatusUpdater.MarqueeStyle = True
        ' Process names are matched exactly and case-sensitively. An unmatched name runs
        ' nothing and raises no error.
        Select Case e.ProcessName
            Case "GRANT"
                GrantRules()
            Case "COPY"
                ' "COPY" runs CopyRules, not CopyAccountRules.
                CopyRules()
            Case "REVOKE"

                RevokeRules()
            Case "Collect"
                GrantReport()
            Case "CollectRevokeReport"
                RevokeReport()

            Case "Updatepermissions"
                Updatepermissions()
            Case "RemoveAccounts"
                RemoveAccountforModifier()
            Case "AddAccounts"
                AddAccountintoSharesPermissionlist()
            Case "ReplaceAccounts"
                ReplaceAccountinSharesPermissionlist()

            Case "InheritanceRules"
                ApplyselectedInheritanceoptions()
            Case "ApplyCAP"
                ApplyCAP()
            Case "RevokeCAP"
                RevokeCAPRules()
            Case "CAPReport"
                CAPReport()
        End Select

    End Sub
    ''' <summary>
    ''' Interactive grant report. The method runs SearchShareSubnodeExplicitpermissions over the
    ''' selected folders with the descendants flag. It does not reset this object's error state or
    ''' seed the manager's, so the status copied back is whatever the manager holds after the
    ''' search.
    ''' </summary>
    Public Sub GrantReport()
        Try

            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Collecting data...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            Me.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
            Me.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
            Me.PermissionReportCurrentProcessingTaskTexbox = objProcessingDlg.GetReportTasknameTextControl
            objNTFSPermissionManager.PermissionReportFolderTexboxORG = Me.PermissionReportFolderTexbox
            objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = Me.PermissionReportFolderProcessingTexbox
            objNTFSPermissionManager.PermissionReportProcessingTaskName = Me.PermissionReportCurrentProcessingTaskTexbox
            objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle

            objNTFSPermissionManager.SharedFolderList = Me.objSelectionInfo.SharedFolderList
            Me.IncludeDescendants = Me.objSelectionInfo.IncludeDescendants
            ' Grant reports use only the folder list and the descendants flag. No account or
            ' level filters are set.
            objNTFSPermissionManager.SearchShareSubnodeExplicitpermissions(Me.IncludeDescendants)
            Me.objSelectionInfo.IsErrorFreeStatus = objNTFSPermissionManager.IsErrorFreeStatus
            Me.objSelectionInfo.ErrorDescription = objNTFSPermissionManager.ErrorDescription

            ' The dialog is closed after the status is copied, matching the rule handlers.
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "GrantReport")
        End Try


    End Sub
    ''' <summary>
    ''' CAP report. The method sets the policy name and folder list on the manager and then runs
    ''' SearchselectedpathCAP with the subfolder and file flags. No status is copied back to
    ''' objSelectionInfo.
    ''' </summary>
    Public Sub CAPReport()
        Try

            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Collecting data...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            Me.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
            Me.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
            Me.PermissionReportCurrentProcessingTaskTexbox = objProcessingDlg.GetReportTasknameTextControl
            objNTFSPermissionManager.PermissionReportFolderTexboxORG = Me.PermissionReportFolderTexbox
            objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = Me.PermissionReportFolderProcessingTexbox
            objNTFSPermissionManager.PermissionReportProcessingTaskName = Me.PermissionReportCurrentProcessingTaskTexbox
            objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle

            ' The policy name must be on the manager before the search runs.
            objNTFSPermissionManager.PolicyName = Me.objSelectionInfo.PolicyName
            Me.RevokeCAP = Me.objSelectionInfo.RevokeCAP
            Me.RevokeSpecifiedCAP = Me.objSelectionInfo.RevokeSpecifiedCAP
            Me.ApplySubDirs = Me.objSelectionInfo.ApplySubDirs
            Me.ApplySubFiles = Me.objSelectionInfo.ApplySubFiles
            objNTFSPermissionManager.SharedFolderList = Me.objSelectionInfo.SharedFolderList


            ' RevokeCAP is read above but only the specified-policy flag is passed to the
            ' search.
            objNTFSPermissionManager.SearchselectedpathCAP(Me.ApplySubDirs, Me.ApplySubFiles, Me.RevokeSpecifiedCAP)

            ' The dialog is closed only on the success path. The Catch below only logs.
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' The log entry is tagged RevokeCAPReport.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "RevokeCAPReport")
        End Try


    End Sub
    ''' <summary>
    ''' Replace report. The method copies the replace flags onto this object, puts the account
    ''' lists, folder list and level settings on the manager, and runs the replace search. It writes
    ''' no status back to objSelectionInfo, and no ProcessStart case calls it.
    ''' </summary>
    Public Sub ReplaceReport()
        Try

            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Collecting data...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            Me.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
            Me.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
            Me.PermissionReportCurrentProcessingTaskTexbox = objProcessingDlg.GetReportTasknameTextControl
            objNTFSPermissionManager.PermissionReportFolderTexboxORG = Me.PermissionReportFolderTexbox
            objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = Me.PermissionReportFolderProcessingTexbox
            objNTFSPermissionManager.PermissionReportProcessingTaskName = Me.PermissionReportCurrentProcessingTaskTexbox
            objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
            ' ReplaceExistPermissions and ReplaceNewPermissions are stored only on this object.
            ' The search receives just the subfolder, file and leaf flags.
            Me.ReplaceExistPermissions = Me.objSelectionInfo.ReplaceExistPermissions
            Me.ReplaceNewPermissions = Me.objSelectionInfo.ReplaceNewPermissions
            Me.ReplaceLeafNodes = Me.objSelectionInfo.ReplaceLeafNodes
            Me.ApplySubDirs = Me.objSelectionInfo.ApplySubDirs
            Me.ApplySubFiles = Me.objSelectionInfo.ApplySubFiles

            objNTFSPermissionManager.SharedFolderList = Me.objSelectionInfo.SharedFolderList
            objNTFSPermissionManager.SelectedReplaceAccounts = Me.objSelectionInfo.SelectedReplaceAccounts
            objNTFSPermissionManager.SelectedAccounts = Me.objSelectionInfo.SelectedAccounts

            objNTFSPermissionManager.ReplaceUptoNlevel = Me.objSelectionInfo.ReplaceUptoNlevel
            objNTFSPermissionManager.ReplaceonNlevel = Me.objSelectionInfo.ReplaceonNlevel
            objNTFSPermissionManager.ReplaceafterNlevel = Me.objSelectionInfo.ReplaceafterNlevel
            objNTFSPermissionManager.Subfolderlevel = Me.objSelectionInfo.Subfolderlevel
            objNTFSPermissionManager.SearchStartStringList = Me.objSelectionInfo.SearchStartStringList
            objNTFSPermissionManager.SearchEndStringList = Me.objSelectionInfo.SearchEndStringList


            ' The level settings and start and end strings must already be on the manager when
            ' the search starts.
            objNTFSPermissionManager.SearchselectedReplaceAccountpathPermissions(Me.ApplySubDirs, Me.ApplySubFiles, Me.ReplaceLeafNodes)

            ' As in the other reports, only the dialog is closed here. The manager's status is not
            ' read back.
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "ReplaceReport")
        End Try


    End Sub
    ''' <summary>
    ''' Revoke report. The method copies the account and scope flags and puts the level settings and
    ''' orphaned SIDs on the manager. It then runs one of three searches and writes no status back
    ''' to objSelectionInfo.
    ''' </summary>
    Public Sub RevokeReport()
        Try


            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Collecting data...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            Me.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
            Me.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
            Me.PermissionReportCurrentProcessingTaskTexbox = objProcessingDlg.GetReportTasknameTextControl
            objNTFSPermissionManager.PermissionReportFolderTexboxORG = Me.PermissionReportFolderTexbox
            objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = Me.PermissionReportFolderProcessingTexbox
            objNTFSPermissionManager.PermissionReportProcessingTaskName = Me.PermissionReportCurrentProcessingTaskTexbox
            objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle

            ' These two, together with RemoveSelectedAccountoption below, feed the first branch
            ' test. The account-filtered search needs both selected-account flags to be set.
            Me.RemoveSelectedAccount = Me.objSelectionInfo.RemoveSelectedAccount
            Me.RemoveAllAccount = Me.objSelectionInfo.RemoveAllAccount
            ' The Removeoption* source flags are copied into the Remove*Accountoption
            ' properties.
            Me.RemoveSelectedAccountoption = Me.objSelectionInfo.RemoveoptionselectedAccount
            Me.RemoveAllAccountoption = Me.objSelectionInfo.RemoveoptionAllAccount
            Me.ApplySubDirs = Me.objSelectionInfo.ApplySubDirs
            Me.ApplySubFiles = Me.objSelectionInfo.ApplySubFiles

            ' The level settings and orphaned SIDs are assigned before the branch, so all three
            ' searches receive them.
            objNTFSPermissionManager.SearchStartStringList = Me.objSelectionInfo.SearchStartStringList
            objNTFSPermissionManager.SearchEndStringList = Me.objSelectionInfo.SearchEndStringList
            objNTFSPermissionManager.Subfolderlevel = Me.objSelectionInfo.Subfolderlevel
            objNTFSPermissionManager.IncludeLevels = Me.objSelectionInfo.IncludeLevels
            objNTFSPermissionManager.ApplyonNlevel = Me.objSelectionInfo.ApplyonNlevel
            objNTFSPermissionManager.ApplyUptoNlevel = Me.objSelectionInfo.ApplyUptoNlevel
            objNTFSPermissionManager.ApplyafterNlevel = Me.objSelectionInfo.ApplyafterNlevel
            Me.ApplyLeafNodes = Me.objSelectionInfo.ApplyLeafNodes
            Me.RemoveOrphanedAccount = Me.objSelectionInfo.RemoveOrphanedAccount
            objNTFSPermissionManager.OrphanedSID = Me.objSelectionInfo.OrphanedSID

            ' The account-filtered search needs both selected-account flags. Orphaned accounts
            ' come next, and everything else falls to an unfiltered path search.
            If Me.RemoveSelectedAccount And Me.RemoveSelectedAccountoption Then
                objNTFSPermissionManager.SharedFolderList = Me.objSelectionInfo.SharedFolderList
                objNTFSPermissionManager.SelectedAccounts = Me.objSelectionInfo.SelectedAccounts
                objNTFSPermissionManager.SearchselectedAccountpathPermissions("SearchselectedAccountpath", Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
            ElseIf Me.RemoveOrphanedAccount Then
                objNTFSPermissionManager.SharedFolderList = Me.objSelectionInfo.SharedFolderList
                objNTFSPermissionManager.SelectedAccounts = Me.objSelectionInfo.SelectedAccounts
                objNTFSPermissionManager.SearchOrphanedAccountpathPermissions("SearchOrphanedAccountpath", Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
            Else
                ' SelectedAccounts is not assigned in this branch. The manager keeps any value
                ' set by an earlier operation on this object.
                objNTFSPermissionManager.SharedFolderList = Me.objSelectionInfo.SharedFolderList
                objNTFSPermissionManager.SearchselectedpathPermissions("Searchselectedpath", Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
            End If


            ' Each branch ends here. The dialog is closed whichever search ran.
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "RevokeReport")
        End Try
    End Sub

    ''' <summary>
    ''' Modify. The collector copies the masks and flags onto this object and the manager. The
    ''' branch below then calls update or removal methods, the result goes to objSelectionInfo, and
    ''' the manager is replaced.
    ''' </summary>
    Public Sub Updatepermissions()
        Try
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()

            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Modify Permissions...")
            objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportTasknameTextControl().Refresh()

            objNTFSPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
            objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
            objNTFSPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
            objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
            collectmodifymanagerdatatask()
            ' collectmodifymanagerdatatask sets Basicpermission, both masks and both special flags
            ' just above, so these tests must stay after that call.
            If Me.Basicpermission = False Then
                ' FileSystemRights 0 means no rights at all. Advanced mode with both masks
                ' zero removes the account's empty-rights entries instead of updating them.
                If Me.Allowpermissions = 0 And Me.Denypermissions = 0 Then
                    objNTFSPermissionManager.RemoveAdvancedEmptyRightsAccount()
                ElseIf Me.Allowpermissions <> 0 Or Me.Denypermissions <> 0 Then
                    If Me.Allowpermissions <> 0 Then
                        objNTFSPermissionManager.UpdateAdvancedAllowpermissiononAccount()
                    End If
                    If Me.Denypermissions <> 0 Then
                        objNTFSPermissionManager.UpdateAdvancedDenypermissiononAccount()
                    End If
                End If
            Else
                ' In basic mode an account is removed only when both masks are zero and
                ' neither special flag is set. A special flag alone counts as a change and
                ' keeps the code in the update branch.
                If Me.Allowpermissions = 0 And Me.SpecialBasicAllowper = False And Me.Denypermissions = 0 And Me.SpecialBasicDenyper = False Then
                    objNTFSPermissionManager.RemoveBasicEmptyAllowRightsAccount()
                    objNTFSPermissionManager.RemoveBasicEmptyDenyRightsAccount()
                Else
                    If Me.Allowpermissions <> 0 Then
                        ' The special allow permissions are persisted only after the basic
                        ' allow update has run.
                        If Me.SpecialBasicAllowper Then
                            objNTFSPermissionManager.UpdateBasicAllowpermissiononAccount()
                            objNTFSPermissionManager.PersistSpecialAllowpermissions()
                        Else
                            objNTFSPermissionManager.UpdateBasicAllowpermissiononAccount()
                        End If
                    ElseIf Me.SpecialBasicAllowper = False Then
                        objNTFSPermissionManager.RemoveBasicEmptyAllowRightsAccount()
                    End If

                    ' When the deny mask is zero but SpecialBasicDenyper is set, no deny call
                    ' is made.
                    If Me.Denypermissions <> 0 Then
                        If Me.SpecialBasicDenyper Then
                            objNTFSPermissionManager.UpdateBasicDenypermissiononAccount()
                            objNTFSPermissionManager.PersistSpecialDenypermissions()
                        Else
                            objNTFSPermissionManager.UpdateBasicDenypermissiononAccount()
                        End If
                    ElseIf Me.SpecialBasicDenyper = False Then
                        objNTFSPermissionManager.RemoveBasicEmptyDenyRightsAccount()
                    End If

                End If
            End If


            ' The status goes back to objSelectionInfo before the manager is replaced, because the
            ' new manager would not hold this run's results.
            Me.objSelectionInfo.IsErrorFreeStatus = objNTFSPermissionManager.IsErrorFreeStatus
            Me.objSelectionInfo.ErrorDescription = objNTFSPermissionManager.ErrorDescription
            objProcessingDlg.CloseDialog()
            ' A fresh manager follows every successful modify run, so the next operation on this
            ' object starts with none of the properties set during this one. An exception skips
            ' this line and keeps the old manager.
            objNTFSPermissionManager = New PermissionManager
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "Updatepermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Account removal. The collector passes the folder, the two index values and the local-drive
    ''' flag, and then RemoveSelectedModifierAccountstoRemove runs once.
    ''' </summary>
    Public Sub RemoveAccountforModifier()
        Try
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()

            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Modify Permissions...")
            objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportTasknameTextControl().Refresh()


            objNTFSPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
            objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
            objNTFSPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
            objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
            collectRemoveModifierAccountManagerDatatask()
            objNTFSPermissionManager.RemoveSelectedModifierAccountstoRemove()

            Me.objSelectionInfo.IsErrorFreeStatus = objNTFSPermissionManager.IsErrorFreeStatus
            Me.objSelectionInfo.ErrorDescription = objNTFSPermissionManager.ErrorDescription
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "RemoveAccountforModifier")
        End Try
    End Sub
    ''' <summary>
    ''' Account addition has the same shape as removal, except that SelectedAccounts is passed
    ''' instead of the index values.
    ''' </summary>
    Public Sub AddAccountintoSharesPermissionlist()
        Try
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()

            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Modify Permissions...")
            objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportTasknameTextControl().Refresh()


            objNTFSPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
            objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
            objNTFSPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
            objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
            collectAddModifierAccountManagerDatatask()
            objNTFSPermissionManager.AddSelectedModifierAccounts()

            Me.objSelectionInfo.IsErrorFreeStatus = objNTFSPermissionManager.IsErrorFreeStatus
            Me.objSelectionInfo.ErrorDescription = objNTFSPermissionManager.ErrorDescription
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "AddAccountintoSharespermissionlist")
        End Try
    End Sub
    ''' <summary>
    ''' This method has no Try block. An exception leaves it and reaches
    ''' objStatusUpdater_ProcessStart, which has none either, so the exception goes on to whatever
    ''' raised the event.
    ''' </summary>
    Public Sub ReplaceAccountinSharesPermissionlist()

        Me.IsErrorFreeStatus = True
        Me.ErrorDescription.Clear()
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(False)
        objProcessingDlg.SetTitle("Replace accounts permissions...")
        objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
        objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()
        objProcessingDlg.GetReportTasknameTextControl().Refresh()

        objNTFSPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
        objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
        objNTFSPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
        objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle


        ' The collector's values, including the search strings and level settings, must be on the
        ' manager before ReplaceSelectedModifierAccounts runs.
        collectReplaceModifierAccountManagerDatatask()
        ' The flags are copied after the collector and passed as arguments together with the
        ' selected account SID.
        Me.ApplySubDirs = Me.objSelectionInfo.ApplySubDirs
        Me.ApplySubFiles = Me.objSelectionInfo.ApplySubFiles
        Me.ApplyLeafNodes = Me.objSelectionInfo.ApplyLeafNodes
        ' The account SID is read from objSelectionInfo at this call rather than stored on this
        ' object first.
        objNTFSPermissionManager.ReplaceSelectedModifierAccounts(Me.objSelectionInfo.SelectedAccountsid, Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)

        Me.objSelectionInfo.IsErrorFreeStatus = objNTFSPermissionManager.IsErrorFreeStatus
        Me.objSelectionInfo.ErrorDescription = objNTFSPermissionManager.ErrorDescription
        objProcessingDlg.CloseDialog()

    End Sub
    ''' <summary>
    ''' Inheritance change on one shared folder. The collector passes the folder and the option
    ''' code, and the code then picks at most one manager call.
    ''' </summary>
    Public Sub ApplyselectedInheritanceoptions()
        Try
            ' The initial 0 is always overwritten from the selection before the test below.
            Dim intInheritanceOption As Integer = 0
            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Modify Permissions...")

            objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportTasknameTextControl().Refresh()


            objNTFSPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
            objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
            objNTFSPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
            objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
            collectInheritenceManagerDatatask()

            ' The same value was already given to the manager as selectedinheritanceoption by
            ' the collector above.
            intInheritanceOption = Me.objSelectionInfo.inheritanceoptions

            ' Option codes: 0 copies inheritance, 1 removes it, 3 allows it. A value of 2, or
            ' any other value, leaves inheritance unchanged.
            If intInheritanceOption = 0 Then
                objNTFSPermissionManager.CopyinheritanceforModifier()

            ElseIf intInheritanceOption = 1 Then
                objNTFSPermissionManager.RemoveinheritanceforModifier()
            ElseIf intInheritanceOption = 3 Then
                objNTFSPermissionManager.AllowinheritanceforModifier()
            End If


            Me.objSelectionInfo.IsErrorFreeStatus = objNTFSPermissionManager.IsErrorFreeStatus
            Me.objSelectionInfo.ErrorDescription = objNTFSPermissionManager.ErrorDescription
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "ApplyselectedInheritanceoptions")
        End Try

    End Sub

    Private Sub collectInheritenceManagerDatatask()
        Call objStatusUpdater.OnProcessStatusUpdate("Collecting data...")
        ' Unlike the other collectors, this seeds the manager's error state from
        ' objSelectionInfo rather than from this object. The method above also does not reset
        ' IsErrorFreeStatus or clear ErrorDescription first.
        objNTFSPermissionManager.IsErrorFreeStatus = Me.objSelectionInfo.IsErrorFreeStatus
        objNTFSPermissionManager.ErrorDescription = Me.objSelectionInfo.ErrorDescription
        ' The modifier paths work on a single SharedFolder, not the SharedFolderList used by the
        ' grant, revoke and CAP paths.
        objNTFSPermissionManager.SharedFolder = Me.objSelectionInfo.SharedFolder
        objNTFSPermissionManager.selectedinheritanceoption = Me.objSelectionInfo.inheritanceoptions

    End Sub
    ''' <summary>
    ''' Removal passes lstSelectedIndex and SelectedAccountIndex rather than SelectedAccounts, and
    ''' seeds the error state from this object after the caller's reset.
    ''' </summary>
    Private Sub collectRemoveModifierAccountManagerDatatask()
        Call objStatusUpdater.OnProcessStatusUpdate("Collecting data...")
        objNTFSPermissionManager.SharedFolder = Me.objSelectionInfo.SharedFolder
        objNTFSPermissionManager.lstSelectedIndex = Me.objSelectionInfo.lstSelectedIndex
        objNTFSPermissionManager.SelectedAccountIndex = Me.objSelectionInfo.SelectedAccountIndex
        objNTFSPermissionManager.IslocalDrive = Me.objSelectionInfo.IslocalDrive
        objNTFSPermissionManager.ErrorDescription = Me.ErrorDescription
        objNTFSPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
    End Sub

    ''' <summary>
    ''' Addition passes SelectedAccounts and no index values. Its error state comes from this
    ''' object, as in removal.
    ''' </summary>
    Private Sub collectAddModifierAccountManagerDatatask()
        Call objStatusUpdater.OnProcessStatusUpdate("Collecting data...")
        objNTFSPermissionManager.SharedFolder = Me.objSelectionInfo.SharedFolder
        objNTFSPermissionManager.SelectedAccounts = Me.objSelectionInfo.SelectedAccounts
        objNTFSPermissionManager.IslocalDrive = Me.objSelectionInfo.IslocalDrive
        objNTFSPermissionManager.ErrorDescription = Me.ErrorDescription
        objNTFSPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
    End Sub

    ''' <summary>
    ''' Replacement passes the index values and SelectedAccounts, plus the search strings and level
    ''' settings that removal and addition do not use.
    ''' </summary>
    Private Sub collectReplaceModifierAccountManagerDatatask()
        Call objStatusUpdater.OnProcessStatusUpdate("Collecting data...")
        objNTFSPermissionManager.lstSelectedIndex = Me.objSelectionInfo.lstSelectedIndex
        objNTFSPermissionManager.SelectedAccountIndex = Me.objSelectionInfo.SelectedAccountIndex
        objNTFSPermissionManager.SharedFolder = Me.objSelectionInfo.SharedFolder
        objNTFSPermissionManager.SelectedAccounts = Me.objSelectionInfo.SelectedAccounts
        objNTFSPermissionManager.IslocalDrive = Me.objSelectionInfo.IslocalDrive
        objNTFSPermissionManager.SearchStartStringList = Me.objSelectionInfo.SearchStartStringList
        objNTFSPermissionManager.SearchEndStringList = Me.objSelectionInfo.SearchEndStringList
        objNTFSPermissionManager.Subfolderlevel = Me.objSelectionInfo.Subfolderlevel
        objNTFSPermissionManager.IncludeLevels = Me.objSelectionInfo.IncludeLevels
        objNTFSPermissionManager.ApplyonNlevel = Me.objSelectionInfo.ApplyonNlevel
        objNTFSPermissionManager.ApplyUptoNlevel = Me.objSelectionInfo.ApplyUptoNlevel
        objNTFSPermissionManager.ApplyafterNlevel = Me.objSelectionInfo.ApplyafterNlevel

        objNTFSPermissionManager.ErrorDescription = Me.ErrorDescription
        objNTFSPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
    End Sub

    ''' <summary>
    ''' During an interactive modify run, this is where Basicpermission, the masks and the special
    ''' flags are set on this object, and Updatepermissions branches on them. The selection's
    ''' SpecialAllowper and SpecialDenyper feed SpecialBasicAllowper and SpecialBasicDenyper.
    ''' </summary>
    Private Sub collectmodifymanagerdatatask()
        Call objStatusUpdater.OnProcessStatusUpdate("Collecting data...")
        Me.Allowpermissions = Me.objSelectionInfo.Allowpermissions
        Me.Denypermissions = Me.objSelectionInfo.Denypermissions
        Me.Basicpermission = Me.objSelectionInfo.Basicpermission
        Me.SpecialBasicAllowper = Me.objSelectionInfo.SpecialAllowper
        Me.SpecialBasicDenyper = Me.objSelectionInfo.SpecialDenyper
        ' The manager takes the masks directly from the selection, the same source just copied
        ' onto this object, so both sides hold the same values.
        objNTFSPermissionManager.Allowpermissions = Me.objSelectionInfo.Allowpermissions
        objNTFSPermissionManager.Denypermissions = Me.objSelectionInfo.Denypermissions
        objNTFSPermissionManager.Inheritenceflag = Me.objSelectionInfo.Inheritenceflag
        objNTFSPermissionManager.Propagationflag = Me.objSelectionInfo.Propagationflag
        objNTFSPermissionManager.SelectedAccountname = Me.objSelectionInfo.SelectedAccountname
        objNTFSPermissionManager.SelectedAccountSid = Me.objSelectionInfo.SelectedAccountsid
        objNTFSPermissionManager.SharedFolder = Me.objSelectionInfo.SharedFolder
        objNTFSPermissionManager.ApplyImmediate = Me.objSelectionInfo.ApplyImmediate
        objNTFSPermissionManager.lstSelectedIndex = Me.objSelectionInfo.lstSelectedIndex
        objNTFSPermissionManager.SelectedAccounts = Me.objSelectionInfo.SelectedAccounts
        objNTFSPermissionManager.IslocalDrive = Me.objSelectionInfo.IslocalDrive
        objNTFSPermissionManager.ErrorDescription = Me.ErrorDescription
        objNTFSPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
    End Sub

    ''' <summary>
    ''' Apply CAP. The method seeds the error state and sets the policy name, policy SID and folder
    ''' list on the manager before ApplyCAPtoshare runs. It writes the result to objSelectionInfo.
    ''' </summary>
    Public Sub ApplyCAP()
        Try
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()

            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Apply Central Access Policy...")
            objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportTasknameTextControl().Refresh()


            objNTFSPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
            objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
            objNTFSPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
            objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
            objNTFSPermissionManager.ErrorDescription = Me.ErrorDescription
            objNTFSPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
            ' The policy name and SID must both be on the manager before the first apply call.
            objNTFSPermissionManager.PolicyName = Me.objSelectionInfo.PolicyName
            objNTFSPermissionManager.PolicySid = Me.objSelectionInfo.PolicySid
            objNTFSPermissionManager.SharedFolderList = Me.objSelectionInfo.SharedFolderList
            Me.ApplySubDirs = Me.objSelectionInfo.ApplySubDirs
            Me.ApplySubFiles = Me.objSelectionInfo.ApplySubFiles
            ' The policy is applied to the share root first, then to subfolders, then to
            ' files, each step depending on its own flag.
            objNTFSPermissionManager.ApplyCAPtoshare()

            If Me.ApplySubDirs Then

                objNTFSPermissionManager.ApplyingCAPtoSubNode()

            End If
            If Me.ApplySubFiles Then

                objNTFSPermissionManager.ApplyingCAPtoSubFiles()
            End If
            Me.objSelectionInfo.IsErrorFreeStatus = objNTFSPermissionManager.IsErrorFreeStatus
            Me.objSelectionInfo.ErrorDescription = objNTFSPermissionManager.ErrorDescription
            ' This is reached only on success. The Catch below only logs.
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "ApplyCAP")
        End Try
    End Sub
    ''' <summary>
    ''' Revoke CAP has no Try block, so an exception leaves the method without a log entry here and
    ''' without closing the dialog.
    ''' </summary>
    Public Sub RevokeCAPRules()
        Me.IsErrorFreeStatus = True
        Me.ErrorDescription.Clear()
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(False)
        objProcessingDlg.SetTitle("Revoke Central Access Policy...")
        objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
        objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()
        objProcessingDlg.GetReportTasknameTextControl().Refresh()


        objNTFSPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
        objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
        objNTFSPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
        objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
        objNTFSPermissionManager.ErrorDescription = Me.ErrorDescription
        objNTFSPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
        objNTFSPermissionManager.PolicyName = Me.objSelectionInfo.PolicyName

        objNTFSPermissionManager.SharedFolderList = Me.objSelectionInfo.SharedFolderList
        Me.ApplySubDirs = Me.objSelectionInfo.ApplySubDirs
        Me.ApplySubFiles = Me.objSelectionInfo.ApplySubFiles
        Me.RevokeCAP = Me.objSelectionInfo.RevokeCAP
        Me.RevokeSpecifiedCAP = Me.objSelectionInfo.RevokeSpecifiedCAP
        ' These are two separate Ifs, so on the share root both the general revoke and the
        ' specified-policy revoke run when both flags are set.
        If Me.RevokeCAP Then
            objNTFSPermissionManager.RevokeCAPfromshare()
        End If
        If Me.RevokeSpecifiedCAP Then
            ' The policy name is read back from the manager, where it was assigned from
            ' objSelectionInfo just above. That assignment must stay before this call.
            objNTFSPermissionManager.RevokeSpecifiedCAPfromshare(objNTFSPermissionManager.PolicyName)
        End If
        If Me.ApplySubDirs Then
            ' Below the root, the specified policy wins over the general revoke because of the
            ' ElseIf. The two are never both applied to subfolders or files.
            If Me.RevokeSpecifiedCAP Then
                objNTFSPermissionManager.RevokingSpecifiedCAPfromSubNode(objNTFSPermissionManager.PolicyName)

            ElseIf Me.RevokeCAP Then
                objNTFSPermissionManager.RevokingCAPfromSubNode()
            End If

        End If
        If Me.ApplySubFiles Then
            If Me.RevokeSpecifiedCAP Then
                objNTFSPermissionManager.RevokingSpecifiedCAPfromSubFiles(objNTFSPermissionManager.PolicyName)

            ElseIf Me.RevokeCAP Then
                objNTFSPermissionManager.RevokingCAPfromSubFiles()
            End If

        End If

        Me.objSelectionInfo.IsErrorFreeStatus = objNTFSPermissionManager.IsErrorFreeStatus
        Me.objSelectionInfo.ErrorDescription = objNTFSPermissionManager.ErrorDescription
        ' The status is copied back before the dialog closes, as in the other rule handlers.
        objProcessingDlg.CloseDialog()


    End Sub
    ''' <summary>
    ''' "COPY" leads here. The method copies the source folder and the same eight root, child,
    ''' descendant and inheritance flags as GrantRules, runs the copy collector, and then applies
    ''' the steps in grant order.
    ''' </summary>
    Public Sub CopyRules()
        Try

            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()

            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Copy Permissions...")
            objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportTasknameTextControl().Refresh()
            objNTFSPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
            objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
            objNTFSPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
            objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle

            ' The checked count and source folder are taken here. The collector below passes
            ' the same source values to the manager.
            Me.CheckeditemCount = Me.objSelectionInfo.Count
            Me.SourceFolderName = Me.objSelectionInfo.SourceFolderName
            Me.ResetAllPermissions = Me.objSelectionInfo.ResetAllPermissions
            Me.AddwithExistAccPermissions = Me.objSelectionInfo.AddwithExistAccPermissions
            Me.ResetExistAccPermissions = Me.objSelectionInfo.ResetExistAccPermissions
            Me.RemoveChildExplicity = Me.objSelectionInfo.RemoveChildExplicity
            Me.IncludeDescendants = Me.objSelectionInfo.IncludeDescendants
            Me.AllowInheritance = Me.objSelectionInfo.AllowInheritance
            Me.CopyInheritance = Me.objSelectionInfo.CopyInheritance
            Me.RemoveInheritance = Me.objSelectionInfo.RemoveInheritance

            ' The copy collector must run after the error reset above, because it gives the
            ' manager this object's cleared list and True status.
            collectCheckedManagerDatatask()

            ' This follows the same order and precedence as GrantRules. The root is changed
            ' through AddPermissiontoshare and ResetExistpermissionforCopy instead of the
            ' grant variants.
            If Me.ResetAllPermissions Then
                objNTFSPermissionManager.RemoveAllExplicitPermission()
                objNTFSPermissionManager.AddPermissiontoshare()
            ElseIf Me.AddwithExistAccPermissions Then
                objNTFSPermissionManager.AddPermissiontoshare()
            ElseIf Me.ResetExistAccPermissions Then
                objNTFSPermissionManager.ResetExistpermissionforCopy()
            End If

            If Me.RemoveChildExplicity Then

                objNTFSPermissionManager.RemoveExplicitPermissionfromSubNode()
            End If
            If Me.IncludeDescendants Then


                objNTFSPermissionManager.ApplyPermissionOnDescendants(Me.AddwithExistAccPermissions, Me.ResetExistAccPermissions, Me.ResetAllPermissions)
            End If

            If Me.AllowInheritance Then
                objNTFSPermissionManager.AllowInheritance()
            ElseIf Me.CopyInheritance Then
                objNTFSPermissionManager.CopyInheritance()
            ElseIf Me.RemoveInheritance Then
                objNTFSPermissionManager.RemoveInheritance()
            End If

            Me.objSelectionInfo.IsErrorFreeStatus = objNTFSPermissionManager.IsErrorFreeStatus
            Me.objSelectionInfo.ErrorDescription = objNTFSPermissionManager.ErrorDescription
            ' The dialog is closed after the result is written to objSelectionInfo.
            objProcessingDlg.CloseDialog()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "CopyRules")
        End Try
    End Sub
    ''' <summary>
    ''' The copy collector passes the source folder, checked count, copy selection, flag list, SID,
    ''' ACE and apply-on-to choices, and rights, none of which the grant collector sets. It leaves
    ''' SelectedAceTypes, SelectedApplyonto, ApplyImmediate and ApplyPermissions as an earlier
    ''' collector set them.
    ''' </summary>
    Private Sub collectCheckedManagerDatatask()
        Call objStatusUpdater.OnProcessStatusUpdate("Collecting data...")
        objNTFSPermissionManager.SourceFolder = Me.objSelectionInfo.SourceFolderName
        objNTFSPermissionManager.CheckedCount = Me.objSelectionInfo.Count
        objNTFSPermissionManager.CopyPermission = Me.objSelectionInfo.CopyPermission
        objNTFSPermissionManager.FlagsList = Me.objSelectionInfo.Flaglist

        objNTFSPermissionManager.SID = Me.objSelectionInfo.SID
        objNTFSPermissionManager.SelectedAccounts = Me.objSelectionInfo.SelectedAccounts
        objNTFSPermissionManager.SharedFolderCounter = Me.objSelectionInfo.SharedFolderCounter
        objNTFSPermissionManager.SharedFolderList = Me.objSelectionInfo.SharedFolderList
        objNTFSPermissionManager.SelectedACE = Me.objSelectionInfo.SelectedACE
        objNTFSPermissionManager.ApplyOnTo = Me.objSelectionInfo.ApplyOnTo
        objNTFSPermissionManager.SearchReportName = Me.objSelectionInfo.SearchReportName
        objNTFSPermissionManager.Rights = Me.objSelectionInfo.Rights
        ' Grant and copy collectors always set IsGrantActive and IsCopyActive as opposite
        ' values. Keep them paired if another collector is added.
        objNTFSPermissionManager.IsGrantActive = False
        objNTFSPermissionManager.IsCopyActive = True
        objNTFSPermissionManager.ErrorDescription = Me.ErrorDescription
        objNTFSPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus

    End Sub
    ''' <summary>
    ''' Opens the status dialog for one task. The task name given here becomes the dialog's callback
    ''' procedure name.
    ''' </summary>
    Public Sub Collect(ByVal strTaskname As String)
        Try
            ' Each call creates a fresh dialog and manager pair, replacing the instance the
            ' field was initialised with. The WithEvents field rebinds to the new object.
            Dim oPD As Object = New frmStatusDialogManager
            objProcessingDlg = New StatusDialogManager
            ' The form is held as Object, so this assignment is checked at run time against the
            ' ProgressDialog property's type.
            objProcessingDlg.ProgressDialog = oPD
            ' The task name is handed to the dialog together with this object as
            ' DataCollectorObject.
            objProcessingDlg.CallBackProcedureName = strTaskname
            objProcessingDlg.DataCollectorObject = Me
            objProcessingDlg.ShowDialog()
            ' After the dialog returns, the field is Nothing. Any later handler that uses
            ' objProcessingDlg on this object needs another Collect call first.
            objProcessingDlg = Nothing
            oPD = Nothing
        Catch ex As Exception
            ' This Catch logs ex.Message rather than Err.Description.
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSManager-Manager-modglob", "Collect")
        End Try

    End Sub
    ''' <summary>
    ''' With an empty body, the function returns False, the Boolean default, whatever arguments it
    ''' gets.
    ''' </summary>
    Public Function SetStausText(ByVal Foldertext As String, ByVal Processingtext As String, ByVal uitext As String) As Boolean

    End Function


#Region "Task Scheduler Functions"

    ''' <summary>
    ''' Scheduled grant runs read every option from this object's properties, which must be set
    ''' before the call. Results come back on IsErrorFreeStatus and ErrorDescription rather than
    ''' on objSelectionInfo.
    ''' </summary>
    Public Sub GrantRulesTaskScheduler()
        Try

            ' The reset must come before collectScheduleManagerDatatask, which gives the manager
            ' this object's status and list.
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()
            ' Started and Ended entries bracket each step, so the log shows the last step a
            ' scheduled run reached.
            mGlob.WriteToLog(Err.Number, "objProcessingDlg - Started", "NTFSManager-Manager-modglob", "GrantRulesTaskScheduler")
            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Grant Permissions...")
            objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportTasknameTextControl().Refresh()
            mGlob.WriteToLog(Err.Number, "objProcessingDlg - Ended", "NTFSManager-Manager-modglob", "GrantRulesTaskScheduler")


            mGlob.WriteToLog(Err.Number, "Control - Started", "NTFSManager-Manager-modglob", "GrantRulesTaskScheduler")
            Me.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
            Me.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
            Me.PermissionReportCurrentProcessingTaskTexbox = objProcessingDlg.GetReportTasknameTextControl
            mGlob.WriteToLog(Err.Number, "Control - Ended", "NTFSManager-Manager-modglob", "GrantRulesTaskScheduler")

            objNTFSPermissionManager.PermissionReportFolderTexboxORG = Me.PermissionReportFolderTexbox
            objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = Me.PermissionReportFolderProcessingTexbox
            objNTFSPermissionManager.PermissionReportProcessingTaskName = Me.PermissionReportCurrentProcessingTaskTexbox
            objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle

            mGlob.WriteToLog(Err.Number, "collectManagerDatatask - Started", "NTFSManager-Manager-modglob", "GrantRulesTaskScheduler")
            ' This collector reads this object's properties, not objSelectionInfo. A scheduled
            ' caller must therefore set SharedFolderList, SelectedAccounts and the ACE choices
            ' before calling.
            collectScheduleManagerDatatask()
            mGlob.WriteToLog(Err.Number, "collectManagerDatatask - Ended", "NTFSManager-Manager-modglob", "GrantRulesTaskScheduler")

            ' Precedence and order are the same as in GrantRules.
            If Me.ResetAllPermissions Then
                objNTFSPermissionManager.RemoveAllExplicitPermission()
                objNTFSPermissionManager.ApplyPermissiontoshare()
            ElseIf Me.AddwithExistAccPermissions Then
                mGlob.WriteToLog(Err.Number, "ApplyPermissiontoshare - Started", "NTFSManager-Manager-modglob", "GrantRulesTaskScheduler")
                objNTFSPermissionManager.ApplyPermissiontoshare()
                mGlob.WriteToLog(Err.Number, "ApplyPermissiontoshare - Ended", "NTFSManager-Manager-modglob", "GrantRulesTaskScheduler")
            ElseIf Me.ResetExistAccPermissions Then
                objNTFSPermissionManager.ResetExistpermission()
            End If

            If Me.RemoveChildExplicity Then

                objNTFSPermissionManager.RemoveExplicitPermissionfromSubNode()
            End If
            If Me.IncludeDescendants Then


                objNTFSPermissionManager.ApplyPermissionOnDescendants(Me.AddwithExistAccPermissions, Me.ResetExistAccPermissions, Me.ResetAllPermissions)
            End If

            If Me.AllowInheritance Then
                objNTFSPermissionManager.AllowInheritance()
            ElseIf Me.CopyInheritance Then
                objNTFSPermissionManager.CopyInheritance()
            ElseIf Me.RemoveInheritance Then
                objNTFSPermissionManager.RemoveInheritance()
            End If

            ' The outcome is written to this object, which scheduled callers read once the
            ' method returns.
            Me.IsErrorFreeStatus = objNTFSPermissionManager.IsErrorFreeStatus
            ' The list reference is replaced with the manager's, so later reads of
            ' ErrorDescription, and the next Clear, use that list.
            Me.ErrorDescription = objNTFSPermissionManager.ErrorDescription
            mGlob.WriteToLog(Err.Number, "CloseDialog - Started", "NTFSManager-Manager-modglob", "GrantRulesTaskScheduler")
            objProcessingDlg.CloseDialog()
            mGlob.WriteToLog(Err.Number, "CloseDialog - Ended", "NTFSManager-Manager-modglob", "GrantRulesTaskScheduler")

        Catch ex As Exception
            ' Unlike the interactive grant, the failure is recorded on this object:
            ' IsErrorFreeStatus becomes False and the message is added to ErrorDescription.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "GrantRulesTaskScheduler")
            Me.IsErrorFreeStatus = False
            Me.ErrorDescription.Add(ex.Message)
            If objProcessingDlg IsNot Nothing Then
                objProcessingDlg.CloseDialog()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' This mirrors collectManagerDatatask but reads this object's properties and sets no
    ''' SearchReportName or SharedFolderCounter.
    ''' </summary>
    Private Sub collectScheduleManagerDatatask()
        ' Each value goes from the property of the same name on this object to the manager, one to
        ' one.
        objNTFSPermissionManager.SelectedAccounts = Me.SelectedAccounts

        objNTFSPermissionManager.SharedFolderList = Me.SharedFolderList
        objNTFSPermissionManager.SelectedAceTypes = Me.SelectedAceTypes
        objNTFSPermissionManager.SelectedApplyonto = Me.SelectedApplyonto
        objNTFSPermissionManager.ApplyImmediate = Me.ApplyImmediate
        objNTFSPermissionManager.ApplyPermissions = Me.ApplyPermissions
        objNTFSPermissionManager.IsGrantActive = True
        objNTFSPermissionManager.IsCopyActive = False
        objNTFSPermissionManager.ErrorDescription = Me.ErrorDescription
        objNTFSPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
    End Sub

    ''' <summary>
    ''' Scheduled revoke uses the same precedence as RevokeRules, with all flags read from this
    ''' object's properties.
    ''' </summary>
    Public Sub RevokeRulesTaskScheduler()
        ' Scheduled revoke. Only the error reset and the dialog setup happen before
        ' collectManagerDatatask1, and the branch flags are the ones the caller set.
        Try
            Me.IsErrorFreeStatus = True
            Me.ErrorDescription.Clear()

            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Revoke Permissions Task Scheduler...")

            objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()
            objProcessingDlg.GetReportTasknameTextControl().Refresh()

            objNTFSPermissionManager.PermissionReportFolderTexboxORG = objProcessingDlg.GetReportNameIndicatorTextControl
            objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = objProcessingDlg.GetReportItemIndicatorTextControl
            objNTFSPermissionManager.PermissionReportProcessingTaskName = objProcessingDlg.GetReportTasknameTextControl
            objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle

            ' This collector runs before the branch, so the manager already holds the accounts,
            ' folder list, ACE choices, levels and orphaned SIDs when any removal or replacement
            ' call runs.
            collectManagerDatatask1()

            If Me.RemoveAllAccount Then
                objNTFSPermissionManager.RemoveallAccountswithoutPermissionSelection(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
            ElseIf Me.ReplacePermissionsReport Then
                ' As in RevokeRules, the scheduler caller must set ReplacePermissionsEntries, or
                ' this For Each throws into the Catch.
                For Each ExistObject In Me.ReplacePermissionsEntries
                    objNTFSPermissionManager.RepalceExistpermission(ExistObject)
                Next

            ElseIf Me.ExactMatchPermissions = False Then

                If Me.RemoveoptionAllAccount And Me.RemoveallPermissionsEntry Then
                    objNTFSPermissionManager.RemoveallAccountswithoutPermissionSelection(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                ElseIf Me.RemoveoptionAllAccount And Me.RemoveselectedPermissionsEntry Then
                    objNTFSPermissionManager.RemoveAllaccountwithselectedPermissions(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                ElseIf Me.RemoveoptionselectedAccount And Me.RemoveallPermissionsEntry Then
                    objNTFSPermissionManager.RemoveselectedAccountwithoutpermissionSelection(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                ElseIf Me.RemoveOrphanedAccount And Me.RemoveselectedPermissionsEntry Then
                    objNTFSPermissionManager.RemoveOrphandAccountandPermissions(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                ElseIf Me.RemoveSelectedAccount And Me.RemoveselectedPermissionsEntry Then
                    objNTFSPermissionManager.RemoveSelectedAccountandPermissions(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                ElseIf Me.RemoveOrphanedAccount And Me.RemoveallPermissionsEntry Then
                    objNTFSPermissionManager.RemoveOrphanedAccountwithoutpermissionSelection(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                End If
            Else
                If Me.RemoveoptionselectedAccount Then

                    objNTFSPermissionManager.RemoveSelectedAccountwithExactPermission(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)

                ElseIf Me.RemoveOrphanedAccount Then
                    objNTFSPermissionManager.RemoveOrphandAccountwithExactPermission(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                Else
                    objNTFSPermissionManager.RemoveAllAccountwithExactPermission(Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
                End If

            End If


            ' The results land on this object only on the success path.
            Me.IsErrorFreeStatus = objNTFSPermissionManager.IsErrorFreeStatus
            Me.ErrorDescription = objNTFSPermissionManager.ErrorDescription

            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            ' The Catch only writes a log entry.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "RevokeRulesTaskScheduler")
        End Try
    End Sub
    ''' <summary>
    ''' Unlike collectRevokeManagerDatatask, this sets no IncludeLevels or SearchReportName.
    ''' </summary>
    Private Sub collectManagerDatatask1()
        ' The orphaned SIDs, level flags and search strings are read from this object, so they
        ' must be set before the scheduled revoke runs.
        Call objStatusUpdater.OnProcessStatusUpdate("Collecting data...")
        objNTFSPermissionManager.SelectedAccounts = Me.SelectedAccounts
        objNTFSPermissionManager.SharedFolderList = Me.SharedFolderList
        objNTFSPermissionManager.SelectedAceTypelist = Me.SelectedAceTypelist
        objNTFSPermissionManager.SearchStartStringList = Me.SearchStartStringlist
        objNTFSPermissionManager.SearchEndStringList = Me.SearchEndStringlist
        objNTFSPermissionManager.Subfolderlevel = Me.Subfolderlevel
        objNTFSPermissionManager.ApplyonNlevel = Me.ApplyonNlevel
        objNTFSPermissionManager.ApplyUptoNlevel = Me.ApplyUptoNlevel
        objNTFSPermissionManager.ApplyafterNlevel = Me.ApplyafterNlevel
        objNTFSPermissionManager.ApplyPermissions = Me.ApplyPermissions
        objNTFSPermissionManager.OrphanedSID = Me.OrphanedSID
        objNTFSPermissionManager.ErrorDescription = Me.ErrorDescription
        objNTFSPermissionManager.IsErrorFreeStatus = Me.IsErrorFreeStatus
        objNTFSPermissionManager.SelectedAceTypes = Me.SelectedAceTypes
        objNTFSPermissionManager.SelectedApplyonto = Me.SelectedApplyonto
    End Sub
    ''' <summary>
    ''' The descendants flag and folder list come from this object's properties.
    ''' </summary>
    Public Sub GrantReportSchedule()
        Try


            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Collecting data...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            Me.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
            Me.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
            Me.PermissionReportCurrentProcessingTaskTexbox = objProcessingDlg.GetReportTasknameTextControl
            objNTFSPermissionManager.PermissionReportFolderTexboxORG = Me.PermissionReportFolderTexbox
            objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = Me.PermissionReportFolderProcessingTexbox
            objNTFSPermissionManager.PermissionReportProcessingTaskName = Me.PermissionReportCurrentProcessingTaskTexbox
            objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle
            objNTFSPermissionManager.SharedFolderList = Me.SharedFolderList
            ' The descendants flag is whatever the caller last set on this object. This method
            ' never reads it from objSelectionInfo.
            objNTFSPermissionManager.SearchShareSubnodeExplicitpermissions(Me.IncludeDescendants)

            ' The results are written to this object, where scheduled callers read them.
            Me.IsErrorFreeStatus = objNTFSPermissionManager.IsErrorFreeStatus
            Me.ErrorDescription = objNTFSPermissionManager.ErrorDescription

            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "GrantReportSchedule")
        End Try


    End Sub
    ''' <summary>
    ''' Branch order matches RevokeReport. The last branch leaves SelectedAccounts unchanged on
    ''' the manager.
    ''' </summary>
    Public Sub RevokeReportSchedule()
        Try


            objProcessingDlg.ShowProgressBar(False)
            objProcessingDlg.ShowCancelButton(False)
            objProcessingDlg.SetTitle("Collecting data...")
            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
            objProcessingDlg.GetReportTasknameTextControl.Refresh()
            Me.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
            Me.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
            Me.PermissionReportCurrentProcessingTaskTexbox = objProcessingDlg.GetReportTasknameTextControl
            objNTFSPermissionManager.PermissionReportFolderTexboxORG = Me.PermissionReportFolderTexbox
            objNTFSPermissionManager.PermissionReportFolderProcessingTexboxORG = Me.PermissionReportFolderProcessingTexbox
            objNTFSPermissionManager.PermissionReportProcessingTaskName = Me.PermissionReportCurrentProcessingTaskTexbox
            objNTFSPermissionManager.MainWindowHandle = Me.PermissionsReportFolderNameWindowHandle

            ' The level settings and orphaned SIDs are assigned before the branch, so all three
            ' searches receive them, as in RevokeReport.
            objNTFSPermissionManager.SearchStartStringList = Me.SearchStartStringlist
            objNTFSPermissionManager.SearchEndStringList = Me.SearchEndStringlist
            objNTFSPermissionManager.Subfolderlevel = Me.Subfolderlevel
            objNTFSPermissionManager.ApplyonNlevel = Me.ApplyonNlevel
            objNTFSPermissionManager.ApplyUptoNlevel = Me.ApplyUptoNlevel
            objNTFSPermissionManager.ApplyafterNlevel = Me.ApplyafterNlevel
            objNTFSPermissionManager.OrphanedSID = Me.OrphanedSID
            ' Example: RemoveSelectedAccount True with RemoveSelectedAccountoption False fails
            ' this test. If RemoveOrphanedAccount is also False, only SharedFolderList is assigned
            ' and the unfiltered search runs.
            If Me.RemoveSelectedAccount And Me.RemoveSelectedAccountoption Then
                objNTFSPermissionManager.SharedFolderList = Me.SharedFolderList
                objNTFSPermissionManager.SelectedAccounts = Me.SelectedAccounts
                objNTFSPermissionManager.SearchselectedAccountpathPermissions("SearchselectedAccountpath", Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
            ElseIf Me.RemoveOrphanedAccount Then
                objNTFSPermissionManager.SharedFolderList = Me.SharedFolderList
                objNTFSPermissionManager.SelectedAccounts = Me.SelectedAccounts
                objNTFSPermissionManager.SearchOrphanedAccountpathPermissions("SearchOrphanedAccountpath", Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
            Else
                objNTFSPermissionManager.SharedFolderList = Me.SharedFolderList
                objNTFSPermissionManager.SearchselectedpathPermissions("Searchselectedpath", Me.ApplySubDirs, Me.ApplySubFiles, Me.ApplyLeafNodes)
            End If


            ' No status is copied back to this object here.
            objProcessingDlg.CloseDialog()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSManager-Manager-modglob", "RevokeReportSchedule")
        End Try


    End Sub

#End Region
End Class
