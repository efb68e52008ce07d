' Holds the state and entry points for bulk NTFS permission and central access policy changes over
' a list of paths, and declares the Win32 calls used for SID, account and share lookups. Callers
' first fill properties such as SharedFolderList, the selected accounts, rights, inheritance and
' level options. They then call one of the batch methods, and each batch method walks
' SharedFolderList in order and hands directories and files to separate per-item routines.
' Failures are not thrown back to the caller: they clear IsErrorFreeStatus, add text to
' ErrorDescription and are logged under ModuleName.
Imports System.DirectoryServices
Imports System.IO
Imports System.Resources
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class PermissionManager
#Region "Fields"
    ''' <summary>
    ''' Passed to every WriteToLog call as the module argument, so log entries from this class can
    ''' be told apart from those of other modules.
    ''' </summary>
    Private Const ModuleName As String = "DataCom-Permission Manager"
    ''' <summary>
    ''' The Win32 value -1 tells NetShareEnum to allocate a buffer large enough for all entries
    ''' instead of capping it at a byte count.
    ''' </summary>
    Private Const MAX_PREFERRED_LENGTH As Integer = -1
    ''' <summary>
    ''' Zero is the success result both for the NetApi functions (NERR_SUCCESS) and for general
    ''' Win32 calls (NO_ERROR), so NetShareEnum and NetShareGetInfo results are compared against it.
    ''' </summary>
    Private Const NERR_SUCCESS As Long = 0
    Private Const NO_ERROR As Long = 0
    Private Const ERROR_ACCESS_DENIED As Long = 5
    Private Const ERROR_NOT_ENOUGH_MEMORY As Long = 8
    Private Const ERROR_NETWORK_ACCESS_DENIED As Long = 65
    Private Const ERROR_INVALID_PARAMETER As Long = 87
    Private Const ERROR_BAD_NETPATH As Long = 53
    Private Const ERROR_INVALID_NAME As Long = 123
    Private Const ERROR_INVALID_LEVEL As Long = 124
    ''' <summary>
    ''' Returned by NetShareEnum when only part of the entries fit in the buffer; resume_handle then
    ''' lets a further call continue from where the last one stopped.
    ''' </summary>
    Private Const ERROR_MORE_DATA As Long = 234
    ''' <summary>
    ''' Network-management error codes start at 2100, and the NERR_ constants below are offsets from
    ''' this base; for example, NERR_BufTooSmall is 2100 + 23 = 2123.
    ''' </summary>
    Private Const NERR_BASE As Long = 2100
    Private Const NERR_NetNotStarted As Long = 2102
    Private Const NERR_RemoteOnly As Long = 2106
    Private Const NERR_ServerNotStarted As Long = 2114
    Private Const NERR_BufTooSmall As Long = 2123
    Private Const NERR_RemoteErr As Long = 2127
    Private Const NERR_WkstaNotStarted As Long = 2138
    Private Const NERR_BadTransactConfig As Long = 2141
    ''' <summary>
    ''' Share type of an ordinary disk share, as reported in the type field of the share information
    ''' structures.
    ''' </summary>
    Private Const STYPE_DISKTREE As Integer = 0
    Private _permissionManagerInfo As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
    Private _builtinReports As BuiltinReports = New BuiltinReports
    ''' <summary>
    ''' Declared WithEvents so handlers for the status dialog's events can be attached with Handles
    ''' clauses.
    ''' </summary>
    Private WithEvents objProcessingDlg As StatusDialogManager
    ''' <summary>
    ''' Public field created as an empty collection, so callers can add to it without creating it
    ''' first.
    ''' </summary>
    Public ShareDescentdetails As shareDescendentscollections = New shareDescendentscollections
    Private _getDAC As DynamicAccessControl.GetDAC = New DynamicAccessControl.GetDAC
    Private _isLocalDrive As Boolean = False
    Private _flag2 As Boolean = False
    Private _flag3 As Boolean = False
    Private _flag4 As Boolean = False
    Private _flag5 As Boolean = False
    Private _applyImmediate As Boolean = False
    Private _flag7 As Boolean = False
    Private _flag8 As Boolean = False
    Private _flag9 As Boolean = False
    Private _searchReportName As String = String.Empty
    Private _selectedApplyonto As String = String.Empty
    ''' <summary>
    ''' The list that every batch method iterates. It starts empty, so a batch run before it is
    ''' filled does nothing and records no error.
    ''' </summary>
    Private _sharedFolderList As List(Of String) = New List(Of String)()
    ''' <summary>
    ''' Stored as an Integer but exposed through a String property; see SharedFolderCounter.
    ''' </summary>
    Private _sharedFolderCounter As Integer
    Private _selectedAccountName As String
    Private _selectedAccountSid As SecurityIdentifier
    Private _sharedFolder As String
    Private _fileSystemRights As FileSystemRights
    Private _selectedAccounts As List(Of String) = New List(Of String)()
    Private _selectedAceTypes As String = String.Empty
    Private _policyName As String = String.Empty
    Private _policySid As String = String.Empty
    Private _accounts As ListView
    Private _selectedACE As ListView
    Private _applyOnTo As ListView
    ''' <summary>
    ''' These three ListViews start as Nothing and stay that way until the matching property is set.
    ''' </summary>
    Private _sid As ListView = Nothing
    Private _copyPermission As ListView = Nothing
    Private _flagsList As ListView = Nothing
    Private _applyPermissions As List(Of String) = New List(Of String)()
    Private _selectedAceTypeList As List(Of String) = New List(Of String)()
    Private _checkedCount As List(Of String) = New List(Of String)()
    Private _isGrantActive As Boolean
    Private _isCopyActive As Boolean
    Private _rights As ListView
    Private _intValue1 As Integer
    Private _intValue2 As Integer
    Private _replaceExistPermissions As Boolean
    Private _replaceNewPermissions As Boolean
    Private _selectedReplaceAccounts As List(Of String) = New List(Of String)()
    ''' <summary>
    ''' Unlike most lists here, this one, _lstSelectedIndex and _selectedAccountIndex have no
    ''' initializer, so their properties return Nothing until assigned.
    ''' </summary>
    Private _selectedOptions As List(Of String)
    Private _replaceOnNLevel As Boolean = False
    Private _replaceUptoNLevel As Boolean = False
    Private _replaceAfterNLevel As Boolean = False
    Private _searchStartStringList As List(Of String) = New List(Of String)()
    Private _searchEndStringList As List(Of String) = New List(Of String)()
    Private _directorySecurity As DirectorySecurity
    Private _sourceDirectorySecurity As DirectorySecurity
    Private _directoryInfo As DirectoryInfo
    Private _fileSecurity As FileSecurity
    Private _fileInfo As FileInfo
    Private _accessRule As FileSystemAccessRule
    Private _accessControlType As AccessControlType
    Private _inheritanceFlags As InheritanceFlags
    Private _propagationFlags As PropagationFlags
    Private _fileRights As FileSystemRights
    Private _newAccessRule As FileSystemAccessRule
    Private _folderPath As String = String.Empty
    Private _sourceFolder As String = String.Empty
    Private _accountName As String
    Private _domainName As String
    Private _accountSid As SecurityIdentifier
    Private _identityReference As IdentityReference
    Private _strSid As String
    Private _objValue As Object = Nothing
    Private _userName As String
    Private _strPath As String
    Private _sbReport As StringBuilder = New StringBuilder()
    Private _folderList As List(Of String) = New List(Of String)()
    Private _fileList As List(Of String) = New List(Of String)()
    Private _isInteractive As String = String.Empty
    Private _strMessage As String = String.Empty
    Private _separator As String = ","
    Private _allowPermissions As FileSystemRights
    Private _denyPermissions As FileSystemRights
    Private _inheritenceFlag As Short
    Private _propagationFlag As Short
    Private _lstSelectedIndex As List(Of Integer)
    Private _selectedAccountIndex As Dictionary(Of Integer, String)
    Private _rtbFolder As RichTextBox
    Private _rtbProcessing As RichTextBox
    Private _permissionReportFolderTextbox As RichTextBox = New RichTextBox()
    Private _permissionReportFolderProcessingTextbox As RichTextBox = New RichTextBox()
    Private _permissionReportProcessingTaskName As RichTextBox = New RichTextBox()
    ''' <summary>
    ''' Set by each batch method to the path being handled, before the status text is posted. After
    ''' a run it still holds the last path reached.
    ''' </summary>
    Private _currentFolder As String
    ''' <summary>
    ''' Kept as Object although MainWindowHandle exposes it as Integer; see that property.
    ''' </summary>
    Private _mainWindowHandle As Object
    Private _orphanedSID As List(Of String) = New List(Of String)()
    Private _shareCollection As ShareCollection
    Private _includeLevels As Boolean = False
    Private _applyOnNLevel As Boolean = False
    Private _applyUptoNLevel As Boolean = False
    Private _applyAfterNLevel As Boolean = False
    Private _subfolderLevel As Integer = 0
    ''' <summary>
    ''' Created as an empty dictionary, so entries can be added through selectedACEEntry without
    ''' assigning it first.
    ''' </summary>
    Private _selectedACEEntry As Dictionary(Of Integer, ShareEnumType) = New Dictionary(Of Integer, ShareEnumType)()
    ''' <summary>
    ''' Has no initializer, so a new instance starts at False. The batch methods in this class only
    ''' ever clear it and never set it back to True.
    ''' </summary>
    Private _isErrorFreeStatus As Boolean
    ''' <summary>
    ''' Collects failure messages across batch calls. Most methods check Contains before adding, so
    ''' identical text appears only once.
    ''' </summary>
    Private _errorDescription As List(Of String) = New List(Of String)()
    Private _selectedinheritanceoption As Integer
#End Region
#Region "API Declarations"
    ''' <summary>
    ''' Writes into ptrSid a pointer to a newly allocated string form of the SID. By the Win32 rule,
    ''' the caller must release that memory with LocalFree after reading it.
    ''' </summary>
    Public Declare Auto Function ConvertSidToStringSid Lib "advapi32.dll" (ByVal pSID As IntPtr, ByRef ptrSid As IntPtr) As Boolean
    ''' <summary>
    ''' Follows the usual Win32 two-call pattern. The first call passes a zero Sid pointer and zero
    ''' sizes so the function fills cbSid and cchReferencedDomainName with the sizes needed; the
    ''' caller then allocates and calls again. A False result on that first call is expected.
    ''' </summary>
    Private Declare Auto Function LookupAccountName Lib "advapi32.dll" (ByVal lpSystemName As String, ByVal lpAccountName As String, ByVal Sid As IntPtr, ByRef cbSid As Integer, ByVal ReferencedDomainName As String, ByRef cchReferencedDomainName As Integer, ByRef peUse As Integer) As Boolean
    ''' <summary>
    ''' ANSI entry point. Account and domain names come back in preallocated String buffers whose
    ''' lengths are passed by reference and updated by the call. psid is the SID in binary form, for
    ''' example from SecurityIdentifier.GetBinaryForm.
    ''' </summary>
    Public Declare Ansi Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA" (ByVal systemName As String, ByVal psid As Byte(), ByVal accountName As String, ByRef cbAccount As Integer, ByVal domainName As String, ByRef cbDomainName As Integer, ByRef use As Integer) As Boolean
    ''' <summary>
    ''' Releases a buffer allocated by NetShareEnum or NetShareGetInfo. Each successful call of
    ''' either function needs one call here with the BufPtr it returned.
    ''' </summary>
    Private Declare Unicode Function NetApiBufferFree Lib "netapi32.dll" (ByVal Buffer As IntPtr) As Long
    ''' <summary>
    ''' level chooses the share information structure laid out in the returned buffer. entriesread
    ''' counts the entries in this buffer and totalentries counts all that exist. A result of
    ''' ERROR_MORE_DATA means resume_handle must be passed back to read the rest.
    ''' </summary>
    Public Declare Unicode Function NetShareEnum Lib "netapi32.dll" (ByVal ServerName As String, ByVal level As Integer, ByRef BufPtr As IntPtr, ByVal prefmaxbufferlen As Integer, ByRef entriesread As Integer, ByRef totalentries As Integer, ByRef resume_handle As Integer) As Integer
    ''' <summary>
    ''' Returns information on one named share, in the structure for the given level, inside a
    ''' buffer that NetApiBufferFree must release.
    ''' </summary>
    Public Declare Unicode Function NetShareGetInfo Lib "netapi32.dll" (ByVal ServerName As String, ByVal ShareName As String, ByVal Level As Integer, ByRef BufPtr As IntPtr) As Integer
#End Region
#Region "Properties"
    ''' <summary>
    ''' The depth used together with the on/upto/after level options; it is stored as given, with no
    ''' range check.
    ''' </summary>
    Public Property Subfolderlevel As Integer
        Get
            Return _subfolderLevel
        End Get
        Set(value As Integer)
            _subfolderLevel = value
        End Set
    End Property

    Public Property IncludeLevels As Boolean
        Get
            Return _includeLevels
        End Get

        Set
            _includeLevels = value
        End Set
    End Property

    ''' <summary>
    ''' The Apply…Nlevel and Replace…Nlevel options are independent Booleans, and nothing in these
    ''' setters stops more than one of them being True at once.
    ''' </summary>
    Public Property ApplyonNlevel As Boolean
        Get
            Return _applyOnNLevel
        End Get

        Set
            _applyOnNLevel = value
        End Set
    End Property

    Public Property ApplyUptoNlevel As Boolean
        Get
            Return _applyUptoNLevel
        End Get

        Set
            _applyUptoNLevel = value
        End Set
    End Property

    Public Property ApplyafterNlevel As Boolean
        Get
            Return _applyAfterNLevel
        End Get

        Set
            _applyAfterNLevel = value
        End Set
    End Property

    Public Property PermissionReportFolderProcessingTexboxORG As RichTextBox
        Get
            Return _permissionReportFolderProcessingTextbox
        End Get

        Set
            _permissionReportFolderProcessingTextbox = value
        End Set
    End Property

    Public Property PolicyName As String
        Get
            Return _policyName
        End Get

        Set
            _policyName = value
        End Set
    End Property

    Public Property PolicySid As String
        Get
            Return _policySid
        End Get

        Set
            _policySid = value
        End Set
    End Property

    Public Property PermissionReportFolderTexboxORG As RichTextBox
        Get
            Return _permissionReportFolderTextbox
        End Get

        Set
            _permissionReportFolderTextbox = value
        End Set
    End Property

    Public Property PermissionReportProcessingTaskName As RichTextBox
        Get
            Return _permissionReportProcessingTaskName
        End Get

        Set
            _permissionReportProcessingTaskName = value
        End Set
    End Property

    ''' <summary>
    ''' The getter converts the stored Object with CInt, so an unset handle reads as 0 because
    ''' CInt(Nothing) is 0. The setter stores the Integer boxed in the Object field.
    ''' </summary>
    Public Property MainWindowHandle As Integer
        Get
            Return CInt(_mainWindowHandle)
        End Get

        Set
            _mainWindowHandle = value
        End Set
    End Property

    Public Property selectedACEEntry As Dictionary(Of Integer, ShareEnumType)
        Get
            Return _selectedACEEntry
        End Get

        Set
            _selectedACEEntry = value
        End Set
    End Property

    Public Property IslocalDrive() As Boolean
        Get
            Return _isLocalDrive
        End Get
        Set
            _isLocalDrive = Value
        End Set
    End Property

    Public Property CheckedCount As List(Of String)
        Get
            Return _checkedCount
        End Get

        Set
            _checkedCount = value
        End Set
    End Property
    Public Property IsGrantActive() As Boolean
        Get
            Return _isGrantActive
        End Get
        Set
            _isGrantActive = Value
        End Set
    End Property
    Public Property IsCopyActive() As Boolean
        Get
            Return _isCopyActive
        End Get
        Set
            _isCopyActive = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing until assigned, because the backing field has no initializer.
    ''' </summary>
    Public Property SelectedOptions As List(Of String)
        Get
            Return _selectedOptions
        End Get
        Set
            _selectedOptions = Value
        End Set
    End Property

    Public Property SelectedReplaceAccounts As List(Of String)
        Get
            Return _selectedReplaceAccounts
        End Get
        Set
            _selectedReplaceAccounts = Value
        End Set
    End Property

    Public Property ReplaceExistPermissions() As Boolean
        Get
            Return _replaceExistPermissions
        End Get
        Set
            _replaceExistPermissions = Value
        End Set
    End Property
    Public Property ReplaceNewPermissions() As Boolean
        Get
            Return _replaceNewPermissions
        End Get
        Set
            _replaceNewPermissions = Value
        End Set
    End Property

    Public Property ReplaceonNlevel As Boolean
        Get
            Return _replaceOnNLevel
        End Get

        Set
            _replaceOnNLevel = value
        End Set
    End Property

    Public Property ReplaceUptoNlevel As Boolean
        Get
            Return _replaceUptoNLevel
        End Get

        Set
            _replaceUptoNLevel = value
        End Set
    End Property

    Public Property ReplaceafterNlevel As Boolean
        Get
            Return _replaceAfterNLevel
        End Get

        Set
            _replaceAfterNLevel = value
        End Set
    End Property

    Public Property SearchStartStringList As List(Of String)
        Get
            Return _searchStartStringList
        End Get
        Set
            _searchStartStringList = Value
        End Set
    End Property

    Public Property SearchEndStringList As List(Of String)
        Get
            Return _searchEndStringList
        End Get
        Set
            _searchEndStringList = Value
        End Set
    End Property
    Public Property CopyPermission() As ListView
        Get
            Return _copyPermission
        End Get
        Set
            _copyPermission = Value
        End Set
    End Property

    Public Property FlagsList() As ListView
        Get
            Return _flagsList
        End Get
        Set
            _flagsList = Value
        End Set
    End Property

    Public Property SID() As ListView
        Get
            Return _sid
        End Get
        Set
            _sid = Value
        End Set
    End Property


    Public Property ApplyImmediate As Boolean
        Get
            Return _applyImmediate
        End Get
        Set
            _applyImmediate = Value
        End Set
    End Property

    Public Property SelectedACE() As ListView
        Get
            Return _selectedACE
        End Get

        Set
            _selectedACE = Value
        End Set
    End Property

    Public Property ApplyOnTo() As ListView
        Get
            Return _applyOnTo
        End Get
        Set
            _applyOnTo = Value
        End Set
    End Property

    Public Property Rights As ListView
        Get
            Return _rights
        End Get
        Set
            _rights = Value
        End Set
    End Property


    Public Property SharedFolder() As String
        Get
            Return _sharedFolder
        End Get
        Set
            _sharedFolder = Value
        End Set
    End Property


    Public Property SelectedAccountname As String
        Get
            Return _selectedAccountName
        End Get

        Set
            _selectedAccountName = Value
        End Set
    End Property

    Public Property SelectedAccountSid As SecurityIdentifier
        Get
            Return _selectedAccountSid
        End Get
        Set
            _selectedAccountSid = Value
        End Set
    End Property


    ''' <summary>
    ''' The setter stores the caller's own list object, so any later change the caller makes to that
    ''' list is seen by the next batch run.
    ''' </summary>
    Public Property SharedFolderList As List(Of String)
        Get
            Return _sharedFolderList
        End Get

        Set
            _sharedFolderList = value
        End Set
    End Property

    ''' <summary>
    ''' Declared As String over an Integer field. Reading converts the count to text (3 becomes
    ''' "3"), and assigning converts text back, so assigning non-numeric text such as "abc" raises
    ''' InvalidCastException.
    ''' </summary>
    Public Property SharedFolderCounter As String
        Get
            Return _sharedFolderCounter
        End Get

        Set
            _sharedFolderCounter = value
        End Set
    End Property


    Public Property SelectedApplyonto As String
        Get
            Return _selectedApplyonto
        End Get

        Set
            _selectedApplyonto = value
        End Set
    End Property

    Public Property SelectedAceTypes As String
        Get
            Return _selectedAceTypes
        End Get

        Set
            _selectedAceTypes = value
        End Set
    End Property

    Public Property SearchReportName() As String
        Get
            Return _searchReportName
        End Get

        Set
            _searchReportName = Value
        End Set
    End Property

    Public Property SelectedAccounts As List(Of String)
        Get
            Return _selectedAccounts
        End Get

        Set
            _selectedAccounts = Value
        End Set
    End Property

    Public Property Accounts As ListView
        Get
            Return _accounts
        End Get
        Set
            _accounts = Value
        End Set
    End Property

    Public Property ApplyPermissions As List(Of String)
        Get
            Return _applyPermissions
        End Get
        Set
            _applyPermissions = Value
        End Set
    End Property

    Public Property SelectedAceTypelist As List(Of String)
        Get
            Return _selectedAceTypeList
        End Get
        Set
            _selectedAceTypeList = Value
        End Set
    End Property

    Public Property IsInteractive As String
        Get
            Return _isInteractive
        End Get

        Set
            _isInteractive = Value
        End Set
    End Property

    ''' <summary>
    ''' Allow and deny rights are kept as separate FileSystemRights flag sets, so either can hold a
    ''' combination such as Read Or Write.
    ''' </summary>
    Public Property Allowpermissions As FileSystemRights
        Get
            Return _allowPermissions
        End Get

        Set
            _allowPermissions = Value
        End Set
    End Property

    Public Property Denypermissions As FileSystemRights
        Get
            Return _denyPermissions
        End Get

        Set
            _denyPermissions = Value
        End Set
    End Property

    Public Property Inheritenceflag As Short
        Get
            Return _inheritenceFlag
        End Get
        Set
            _inheritenceFlag = Value
        End Set
    End Property

    Public Property Propagationflag As Short
        Get
            Return _propagationFlag
        End Get
        Set
            _propagationFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' Like SelectedAccountIndex, returns Nothing until assigned.
    ''' </summary>
    Public Property lstSelectedIndex As List(Of Integer)
        Get
            Return _lstSelectedIndex
        End Get
        Set
            _lstSelectedIndex = Value
        End Set
    End Property

    Public Property SelectedAccountIndex As Dictionary(Of Integer, String)
        Get
            Return _selectedAccountIndex
        End Get

        Set
            _selectedAccountIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Reads False after any batch item fails. Because no batch method sets it back to True, a
    ''' caller that reuses an instance has to reset it before the next run to get a fresh result.
    ''' </summary>
    Public Property IsErrorFreeStatus As Boolean
        Get
            Return _isErrorFreeStatus
        End Get

        Set
            _isErrorFreeStatus = value
        End Set
    End Property

    ''' <summary>
    ''' No method in this class clears this list, so messages from earlier runs remain unless the
    ''' caller clears or replaces it.
    ''' </summary>
    Public Property ErrorDescription As List(Of String)
        Get
            Return _errorDescription
        End Get

        Set
            _errorDescription = value
        End Set
    End Property

    Public Property SourceFolder() As String
        Get
            Return _sourceFolder
        End Get
        Set
            _sourceFolder = Value
        End Set
    End Property

    Public Property OrphanedSID As List(Of String)
        Get
            Return _orphanedSID
        End Get

        Set
            _orphanedSID = value
        End Set
    End Property

    Public Property selectedinheritanceoption As Integer
        Get
            Return _selectedinheritanceoption
        End Get
        Set(value As Integer)
            _selectedinheritanceoption = value
        End Set
    End Property

#End Region
#Region "ApplyingPermission's methods"

    ''' <summary>
    ''' Removes all Explicit permission from files/folders from all the shared folder last handle by the user.
    ''' </summary>
    Public Sub RemoveAllExplicitPermission()
        ' The Try wraps the whole loop, so an exception while handling one path ends the run and
        ' the remaining paths in SharedFolderList are skipped.
        Try
            ' Paths are handled in list order. For example, {"D:\Data", "D:\Data\a.txt",
            ' "D:\Gone"} sends the first path to RemoveDirectoryExplicitAccounts and the second to
            ' RemoveSpecificAccountallpermissionforFile, and records "D:\Gone not found".
            For Each strFolderName As String In Me.SharedFolderList
                _currentFolder = strFolderName
                ' Status is posted before the existence check, so a missing path still appears as
                ' the current item.
                SetStausTextnew(_currentFolder, "", "Removing all existing explicit permissions...", "")
                ' Directory.Exists is tested first, and File.Exists returns False for a directory,
                ' so each existing path matches exactly one branch.
                If Directory.Exists(strFolderName) Then
                    'remove explicit permissions from the directory
                    RemoveDirectoryExplicitAccounts(strFolderName)
                ElseIf File.Exists(strFolderName) Then
                    'remove explicit permissions from the file
                    RemoveSpecificAccountallpermissionforFile(strFolderName)
                Else
                    ' A missing path is not fatal: the flag is cleared, the message is recorded
                    ' once and the loop moves on to the next path.
                    Me.IsErrorFreeStatus = False
                    ' Contains compares the full text, so a path listed twice, or missing in two
                    ' runs, yields one entry.
                    If ErrorDescription.Contains(strFolderName + " not found") = False Then
                        ErrorDescription.Add(strFolderName + " not found")
                    End If
                    WriteToLog(Err.Number, strFolderName + " not found", ModuleName, "RemoveAllExplicitPermission")
                End If
            Next
        Catch ex As Exception
            ' In a Visual Basic Catch block the Err object reflects the caught exception, so
            ' Err.Description here is that exception's message.
            Me.IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, ModuleName, "RemoveAllExplicitPermission")
        End Try
    End Sub


    ''' <summary>
    ''' Uses the same loop shape, not-found handling and whole-loop exception handling as
    ''' RemoveAllExplicitPermission.
    ''' </summary>
    Public Sub ApplyPermissiontoshare()
        Try
            For Each strFolderName As String In Me.SharedFolderList
                _currentFolder = strFolderName
                SetStausTextnew(_currentFolder, "", "Applying new permissions to the share's existing permissions...", "")
                If Directory.Exists(strFolderName) Then
                    ' The directory routine and the file routine both receive True as their second
                    ' argument.
                    ApplynewPermissiontoDirectory(strFolderName, True)
                ElseIf File.Exists(strFolderName) Then
                    Applynewpermissiontofile(strFolderName, True)
                Else
                    Me.IsErrorFreeStatus = False
                    If ErrorDescription.Contains(strFolderName + " not found") = False Then
                        ErrorDescription.Add(strFolderName + " not found")
                    End If
                    WriteToLog(Err.Number, strFolderName + " not found", ModuleName, "ApplyPermissiontoshare")
                End If
            Next
        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, ModuleName, "ApplyPermissiontoshare")
        End Try
    End Sub

    ''' <summary>
    ''' Directories go to Replaceexistingaccountpermissions and files to
    ''' ReplaceAllImmediateChildrenOfFile. Missing paths and exceptions are handled as in the other
    ''' batch methods, and an exception stops the remaining paths.
    ''' </summary>
    Public Sub ResetExistpermission()
        Try
            For Each strFolderName As String In Me.SharedFolderList
                _currentFolder = strFolderName
                SetStausTextnew(_currentFolder, "", " Replacing existing account permissions with the new permissions...", "")
                If Directory.Exists(strFolderName) Then
                    Replaceexistingaccountpermissions(strFolderName)
                ElseIf File.Exists(strFolderName) Then
                    ReplaceAllImmediateChildrenOfFile(strFolderName)
                Else
                    Me.IsErrorFreeStatus = False
                    If ErrorDescription.Contains(strFolderName + " not found") = False Then
                        ErrorDescription.Add(strFolderName + " not found")
                    End If
                    WriteToLog(Err.Number, strFolderName + " not found", ModuleName, "ResetExistPermission")
                End If
            Next
        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, ModuleName, "ResetExistPermission")
        End Try
    End Sub

    ''' <summary>
    ''' Posts no status text and leaves _currentFolder unchanged, so both keep whatever the previous
    ''' batch left.
    ''' </summary>
    Public Sub RemoveExplicitPermissionfromSubNodeNew()
        Try
            For Each strFolderName As String In Me.SharedFolderList
                If Directory.Exists(strFolderName) Then
                ElseIf File.Exists(strFolderName) Then
                    ' Only paths that are existing files are handed on here.
                    RemoveSpecificAccountallpermissionforFile(strFolderName)
                Else
                    Me.IsErrorFreeStatus = False
                    ErrorDescription.Add(strFolderName + " not found")
                    WriteToLog(Err.Number, strFolderName + " not found", ModuleName, "RemoveallAccountswithoutPermissionSelection")
                End If
            Next
        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, ModuleName, "RemoveallAccountswithoutPermissionSelection")
        End Try
    End Sub

    ''' <summary>
    ''' The parameter policyname and the PolicyName property differ only in case, and Visual Basic
    ''' names are case-insensitive, so inside this method policyname refers to the argument, not the
    ''' property.
    ''' </summary>
    Public Sub RevokingSpecifiedCAPfromSubNode(policyname As String)
        Try
            For Each strFolderName As String In Me.SharedFolderList
                _currentFolder = strFolderName
                SetStausTextnew(_currentFolder, "", "Revoking central access policy from the sub-folders...", "")
                ' Only directories are acted on. An existing file path passes through with no
                ' change and no error entry, while a missing path is reported.
                If Directory.Exists(strFolderName) Then
                    SetCaptoSubFolder(strFolderName, policyname)
                ElseIf File.Exists(strFolderName) Then
                Else
                    Me.IsErrorFreeStatus = False
                    If ErrorDescription.Contains(strFolderName + " not found") = False Then
                        ErrorDescription.Add(strFolderName + " not found")
                    End If
                    WriteToLog(Err.Number, strFolderName + " not found", ModuleName, "RemovingSpecifiedCAPfromSubNode")
                End If
            Next
        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, ModuleName, "RemovingSpecifiedCAPfromSubNode")
        End Try
    End Sub

    ''' <summary>
    ''' Works like RevokingSpecifiedCAPfromSubNode, except that each directory goes to
    ''' SetCaptoSubFile; the parameter policyname shadows the property in the same way.
    ''' </summary>
    Public Sub RevokingSpecifiedCAPfromSubFiles(policyname As String)
        Try
            For Each strFolderName As String In Me.SharedFolderList
                _currentFolder = strFolderName
                SetStausTextnew(_currentFolder, "", "Revoking central access policy from files...", "")
                If Directory.Exists(strFolderName) Then
                    ' Existing files in the list are passed over with no change and no error.
                    SetCaptoSubFile(strFolderName, policyname)
                ElseIf File.Exists(strFolderName) Then
                Else
                    Me.IsErrorFreeStatus = False
                    If ErrorDescription.Contains(strFolderName + " not found") = False Then
                        ErrorDescription.Add(strFolderName + " not found")
                    End If
                    WriteToLog(Err.Number, strFolderName + " not found", ModuleName, "RemovingSpecifiedCAPfromSubFiles")
                End If
            Next
        Catch ex As Exception
            Me.IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, ModuleName, "RemovingSpecifiedCAPfromSubFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Takes no policy name, unlike the two methods above. Each existing directory is passed to
    ''' removeCAPfromfolder, files are passed over without error, and missing paths are reported.
    ''' </summary>
    Public Sub RevokingCAPfromSubNode()
        Try
            For Each strFolderName As String In Me.SharedFolderList
                _currentFolder = strFolderName
                SetStausTextnew(_currentFolder, "", "Revoking central access policy from the sub-folders...", "")
                If Directory.Exists(strFolderName) Then
                    removeCAPfromfolder(strFolderName)
                ElseIf File.Exists(strFolderName) Then
                Else
                    Me.IsErrorFreeStatus = False
                    If ErrorDescription.Contains(strFolderName + " not found") = False Then
                        ErrorDescription.Add(strFolderName + " not found")
                    End If
                    WriteToLog(Err.Number, strFolderName + " not found", ModuleName, "RemovingCAPfromSubNode")
                End If
            Next
        Catch ex As Exception
            ' As in the other batch methods, an exception ends the loop here, and paths after the
            ' failing one are not handled in this run.
            Me.IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, ModuleName, "RemovingCAPfromSubNode")
        End Try
    End Sub


#End Region

End Class
