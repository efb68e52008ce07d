Option Explicit On

Imports NTFSSecurityManagementSuiteCommon.WinApi
Imports Microsoft.Win32

Imports Pelvera.NTFSSecurityManager.UserProgramInterop.AuditLibrary
Imports System.Security
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.NTFSAuditor.Collector
Imports Pelvera.NTFSAuditor.Analyser
Imports Pelvera.NTFSAuditor.DAC
Imports Microsoft.VisualBasic.Compatibility.VB6
<System.Runtime.InteropServices.ProgId("Reports_NET.Reports")>
Partial Public Class Reports

    Dim objDataHandler As DataHandler

    'constants used internally
    Private Const cstrEnumerator As String = "Enumerator"
    Private Const cstrSameAsParent As String = "Same as parent"

    'window handle of status window shown during reports generation
    Private iPermissionsReportStatusWindowHandle As Integer
    'window handle of FolderName label in status window shown during Permissions reports generation
    Private iPermissionsReportFolderNameWindowHandle As Integer
    Private txtPermissionReportFolder As RichTextBox
    Private txtPermissionReportFolderProcessing As RichTextBox
    'FolderName textbox in status window shown during reports generation (used only for Power edition)
    Private txtPermissionReportFolder_PowerExport As TextBox

    Private txtPermissionReportFolderProcessing_PowerExport As TextBox
    'the 'Cancel' textbox in status window shown during permissions reports generation
    Private txtPermissionReportCancel As TextBox
    'window handle of the 'Cancel' button in status window shown during permissions reports generation
    Private iPermissionsReportCancelWindowHandle As Integer

    Private lstShareACEInformation As List(Of ACE_ShareInformation)
    Private lstShareACEInformation2 As List(Of ACE_ShareInformation)

    Private objConnectionManager As ConnectionManager
    Private strConnectAsUserName As String
    Private strConnectAsUserPassword As String

    Private strCurrentWindowHandle As String
    Private iEnumMode As Integer

    Private lstSelectedAceTypes As List(Of String)
    Private lstBasicPermissions As List(Of String)   'Permissions from Basic Ace Types list
    Private lstAdvancedPermissions As List(Of String)   'Permissions from Advanced Ace Types
    Private lstCommonPermissions As List(Of String)   'Common Permissions 
    Private strReportName As String


    Private blnIsSearchReport As Boolean
    Private blnIncludeFiles As Boolean
    Private blnExactPermissions As Boolean
    Private iInheritanceMode As Int32
    Private blnIncludeSID As Boolean
    Private blnIncludeMembership As Boolean
    Private blnIncludeMember As Boolean
    Private blnIsAuditReport As Boolean
    Private blnIsBasic As Boolean

    Private objAuditReportInfoSelection As AuditInfoSelection

    Private _ValidatorInfo As ValidatorStreamInfo

    Private _IncludeErrorDetails As Boolean

    Private _ExcludeInheritance As Boolean


    Private lstSearchStartStrings As List(Of String)   'list of search start strings
    Private lstSearchEndStrings As List(Of String)   'list of search end strings
    Private strFilterString As String
    Private strCustomFields As String

    Private blnExact As Boolean
    Private blnNotExact As Boolean

    Private blnOnlyUsers As Boolean
    Private blnOnlyGroup As Boolean

    'Report Options - user account
    Private blnShowExactAccount As Boolean
    Private blnExactAccount As Boolean
    Private blnNotExactAccount As Boolean
    Private blnAccountType As Boolean
    Private blnACLAllAccount As Boolean
    Private blnACLSelectAccount As Boolean
    Private blnUnknownAccounts As Boolean
    Private blnDisabledAccounts As Boolean
    Private blnExpiredAccounts As Boolean


    Private blnIncludefilesOwner As Boolean

    Private blnISGridGrouping As Boolean

    Private strACEType As String
    Private objEnumeratedSharedFoldersList As Object
    Private strItems() As String
    Private strValue As String

    Private iCount As Integer
    Private _IsSQLExport As Boolean

    Private strUNCFolderPathName As String

    Public Property ValidatorInfo() As ValidatorStreamInfo
        Get
            ValidatorInfo = _ValidatorInfo
        End Get
        Set(ByVal Value As ValidatorStreamInfo)
            _ValidatorInfo = Value
        End Set
    End Property

    Public Property IncludeErrorDetails() As Boolean
        Get
            IncludeErrorDetails = _IncludeErrorDetails
        End Get
        Set(ByVal Value As Boolean)
            _IncludeErrorDetails = Value
        End Set
    End Property

    Public Property ExcludeInheritance() As Boolean
        Get
            ExcludeInheritance = _ExcludeInheritance
        End Get
        Set(ByVal Value As Boolean)
            _ExcludeInheritance = Value
        End Set
    End Property

    Public Property FilterString() As String
        Get
            FilterString = strFilterString
        End Get
        Set(ByVal Value As String)
            strFilterString = Value
        End Set
    End Property

    Public Property AuditReportInfoSelection() As AuditInfoSelection
        Get
            AuditReportInfoSelection = objAuditReportInfoSelection
        End Get
        Set(ByVal Value As AuditInfoSelection)
            objAuditReportInfoSelection = Value
        End Set
    End Property

    Public Property IsBasic() As Boolean
        Get
            IsBasic = blnIsBasic
        End Get
        Set(ByVal Value As Boolean)
            blnIsBasic = Value
        End Set
    End Property

    Public Property IncludeSID() As Boolean
        Get
            IncludeSID = blnIncludeSID
        End Get
        Set(ByVal Value As Boolean)
            blnIncludeSID = Value
        End Set
    End Property

    Public Property IncludeMembership() As Boolean
        Get
            IncludeMembership = blnIncludeMembership
        End Get
        Set(ByVal Value As Boolean)
            blnIncludeMembership = Value
        End Set
    End Property

    Public Property IncludefilesOwner() As Boolean
        Get
            IncludefilesOwner = blnIncludefilesOwner
        End Get
        Set(ByVal Value As Boolean)
            blnIncludefilesOwner = Value
        End Set
    End Property

    ''' <summary>The folder list the latest collection enumerated (dobj_SharedFoldersArray, with its trailing empty slot).</summary>
    Public Property varEnumeratedSharedFoldersList() As Object
        Get
            varEnumeratedSharedFoldersList = dobj_SharedFoldersArray
        End Get
        Set(ByVal Value As Object)
            dobj_SharedFoldersArray = Value
        End Set
    End Property

    Public Property ISGridGrouping() As Boolean
        Get
            ISGridGrouping = blnISGridGrouping
        End Get
        Set(ByVal Value As Boolean)
            blnISGridGrouping = Value
        End Set
    End Property

    Public Property ACEType() As String
        Get
            ACEType = strACEType
        End Get
        Set(ByVal Value As String)
            strACEType = Value
        End Set
    End Property

    Public Property IncludeMember() As Boolean
        Get
            IncludeMember = blnIncludeMember
        End Get
        Set(ByVal Value As Boolean)
            blnIncludeMember = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a plain integer with no range check. Any value the caller sets is kept as
    ''' given.
    ''' </summary>
    Public Property InheritanceMode() As Integer
        Get
            InheritanceMode = iInheritanceMode
        End Get
        Set(ByVal Value As Integer)
            iInheritanceMode = Value
        End Set
    End Property

    Public Property ExactPermissions() As Boolean
        Get
            ExactPermissions = blnExactPermissions
        End Get
        Set(ByVal Value As Boolean)
            blnExactPermissions = Value
        End Set
    End Property

    Public Property IncludeFiles() As Boolean
        Get
            IncludeFiles = blnIncludeFiles
        End Get
        Set(ByVal Value As Boolean)
            blnIncludeFiles = Value
        End Set
    End Property

    Public Property IsAuditReport() As Boolean
        Get
            IsAuditReport = blnIsAuditReport
        End Get
        Set(ByVal Value As Boolean)
            blnIsAuditReport = Value
        End Set
    End Property

    Public Property IsSearchReport() As Boolean
        Get
            IsSearchReport = blnIsSearchReport
        End Get
        Set(ByVal Value As Boolean)
            blnIsSearchReport = Value
        End Set
    End Property

    Public Property ReportName() As String
        Get
            ReportName = strReportName
        End Get
        Set(ByVal Value As String)
            strReportName = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored list itself, not a copy. Adding to or clearing the
    ''' returned list changes this setting, and Nothing is returned if it was never set.
    ''' </summary>
    Public Property SelectedAceTypes() As List(Of String)
        Get
            SelectedAceTypes = lstSelectedAceTypes
        End Get
        Set(ByVal Value As List(Of String))
            lstSelectedAceTypes = Value
        End Set
    End Property

    Public Property BasicPermissions() As List(Of String)
        Get
            BasicPermissions = lstBasicPermissions
        End Get
        Set(ByVal Value As List(Of String))
            lstBasicPermissions = Value
        End Set
    End Property

    Public Property CommonPermissions() As List(Of String)
        Get
            CommonPermissions = lstCommonPermissions
        End Get
        Set(ByVal Value As List(Of String))
            lstCommonPermissions = Value
        End Set
    End Property

    Public Property AdvancedPermissions() As List(Of String)
        Get
            AdvancedPermissions = lstAdvancedPermissions
        End Get
        Set(ByVal Value As List(Of String))
            lstAdvancedPermissions = Value
        End Set
    End Property

    Public Property EnumMode() As Integer
        Get
            EnumMode = iEnumMode
        End Get
        Set(ByVal Value As Integer)
            iEnumMode = Value
        End Set
    End Property

    Public Property ConnectAsUserName() As String
        Get
            ConnectAsUserName = strConnectAsUserName
        End Get
        Set(ByVal Value As String)
            strConnectAsUserName = Value
        End Set
    End Property

    Public Property ConnectAsUserPassword() As String
        Get
            ConnectAsUserPassword = strConnectAsUserPassword
        End Get
        Set(ByVal Value As String)
            strConnectAsUserPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' The start and end lists are separate. Nothing here keeps them the same length or pairs
    ''' their entries by index.
    ''' </summary>
    Public Property SearchStartStringlist() As List(Of String)
        Get
            SearchStartStringlist = lstSearchStartStrings
        End Get
        Set(ByVal Value As List(Of String))
            lstSearchStartStrings = Value
        End Set
    End Property

    Public Property SearchEndStringlist() As List(Of String)
        Get
            SearchEndStringlist = lstSearchEndStrings
        End Get
        Set(ByVal Value As List(Of String))
            lstSearchEndStrings = Value
        End Set
    End Property

    Public Property CustomFields() As String
        Get
            CustomFields = strCustomFields
        End Get
        Set(ByVal Value As String)
            strCustomFields = Value
        End Set
    End Property

    ''' <summary>
    ''' Exact and NotExact are independent flags. This class does not stop both being True or
    ''' both False.
    ''' </summary>
    Public Property Exact() As Boolean
        Get
            Exact = blnExact
        End Get
        Set(ByVal Value As Boolean)
            blnExact = Value
        End Set
    End Property

    Public Property NotExact() As Boolean
        Get
            NotExact = blnNotExact
        End Get
        Set(ByVal Value As Boolean)
            blnNotExact = Value
        End Set
    End Property

    Public Property OnlyUsers() As Boolean
        Get
            OnlyUsers = blnOnlyUsers
        End Get
        Set(ByVal Value As Boolean)
            blnOnlyUsers = Value
        End Set
    End Property

    Public Property OnlyGroup() As Boolean
        Get
            OnlyGroup = blnOnlyGroup
        End Get
        Set(ByVal Value As Boolean)
            blnOnlyGroup = Value
        End Set
    End Property

    Public Property ShowExactAccount() As Boolean
        Get
            ShowExactAccount = blnShowExactAccount
        End Get
        Set(ByVal Value As Boolean)
            blnShowExactAccount = Value
        End Set
    End Property

    ''' <summary>
    ''' ExactAccount and NotExactAccount are independent flags. Nothing here keeps them mutually
    ''' exclusive.
    ''' </summary>
    Public Property ExactAccount() As Boolean
        Get
            ExactAccount = blnExactAccount
        End Get
        Set(ByVal Value As Boolean)
            blnExactAccount = Value
        End Set
    End Property

    Public Property NotExactAccount() As Boolean
        Get
            NotExactAccount = blnNotExactAccount
        End Get
        Set(ByVal Value As Boolean)
            blnNotExactAccount = Value
        End Set
    End Property

    Public Property AccountType() As Boolean
        Get
            AccountType = blnAccountType
        End Get
        Set(ByVal Value As Boolean)
            blnAccountType = Value
        End Set
    End Property

    Public Property ACLAllAccount() As Boolean
        Get
            ACLAllAccount = blnACLAllAccount
        End Get
        Set(ByVal Value As Boolean)
            blnACLAllAccount = Value
        End Set
    End Property

    Public Property ACLSelectAccount() As Boolean
        Get
            ACLSelectAccount = blnACLSelectAccount
        End Get
        Set(ByVal Value As Boolean)
            blnACLSelectAccount = Value
        End Set
    End Property

    Public Property UnknownAccounts() As Boolean
        Get
            UnknownAccounts = blnUnknownAccounts
        End Get
        Set(ByVal Value As Boolean)
            blnUnknownAccounts = Value
        End Set
    End Property

    Public Property DisabledAccounts() As Boolean
        Get
            DisabledAccounts = blnDisabledAccounts
        End Get
        Set(ByVal Value As Boolean)
            blnDisabledAccounts = Value
        End Set
    End Property

    Public Property ExpiredAccounts() As Boolean
        Get
            ExpiredAccounts = blnExpiredAccounts
        End Get
        Set(ByVal Value As Boolean)
            blnExpiredAccounts = Value
        End Set
    End Property

    Public Property IsSQLExport() As Boolean
        Get
            IsSQLExport = _IsSQLExport
        End Get
        Set(ByVal Value As Boolean)
            _IsSQLExport = Value
        End Set
    End Property

    Sub PutUNCFolderPathName(ByVal strPath As String)
        ' The path is stored as given, with no check for empty or malformed UNC form. Every query
        ' property then reads the rows of this folder (GetSQL's [Share Path] or path condition).
        strUNCFolderPathName = strPath
    End Sub

    Private Function GetUNCFolderPathNameSQLCondition(ByVal strUNCPath As String, Optional ByVal strFolderHeading As String = "[Folder Path]") As String
        On Error GoTo Err_Handler
        Dim str As String = Nothing
        ' A path that ISEmpty treats as empty yields Nothing, so callers must handle a missing
        ' condition rather than an empty clause.
        If ISEmpty(strUNCPath) = False Then
            ' Search reports always filter on [Share Path] and ignore strFolderHeading. Other
            ' reports use the caller's column, [Folder Path] by default. For example, the
            ' default gives "([Folder Path] = " followed by Quotes(path) and ")".
            If Me.IsSearchReport = False Then
                ' The outer parentheses let the caller join this with other conditions using
                ' AND or OR without changing precedence.
                str = "(" & strFolderHeading & " = " & Quotes(strUNCPath) & ")"
            Else
                str = "([Share Path] = " & Quotes(strUNCPath) & ")"
            End If
        End If
ExitHandler:
        GetUNCFolderPathNameSQLCondition = str
        Exit Function
Err_Handler:
        ' Any error is logged and the function returns Nothing, the same result as an empty
        ' path.
        WriteToLog(Err.Number, Err.Description, "Reports", "GetUNCFolderPathNameSQLCondition")
        str = Nothing
        Resume ExitHandler

    End Function

    WriteOnly Property GObj_DataHandler() As Object
        Set(ByVal Value As Object)
            ' The value arrives as Object and is converted to DataHandler on assignment. An
            ' object of another type throws InvalidCastException at this point, not later.
            objDataHandler = Value
        End Set
    End Property

    'prop: PermissionsReportStatusWindowHandle (set by the CAP)
    'window handle of status window shown during permissions reports generation
    Public Property PermissionsReportStatusWindowHandle() As Integer
        Get
            PermissionsReportStatusWindowHandle = iPermissionsReportStatusWindowHandle
        End Get
        Set(ByVal Value As Integer)
            iPermissionsReportStatusWindowHandle = Value
        End Set
    End Property
    'prop: PermissionsReportFolderNameWindowHandle (set by the CAP)
    'window handle of FolderName label in status window shown during Permissions reports generation
    Public Property PermissionsReportFolderNameWindowHandle() As Integer
        Get
            PermissionsReportFolderNameWindowHandle = iPermissionsReportFolderNameWindowHandle
        End Get
        Set(ByVal Value As Integer)
            iPermissionsReportFolderNameWindowHandle = Value
        End Set
    End Property


    Public Property PermissionReportFolderTexbox() As RichTextBox
        Get
            PermissionReportFolderTexbox = txtPermissionReportFolder
        End Get
        Set(ByVal Value As RichTextBox)
            txtPermissionReportFolder = Value
        End Set
    End Property

    Public Property PermissionReportFolderProcessingTexbox() As RichTextBox
        Get
            PermissionReportFolderProcessingTexbox = txtPermissionReportFolderProcessing
        End Get
        Set(ByVal Value As RichTextBox)
            txtPermissionReportFolderProcessing = Value
        End Set
    End Property

    'PermissionReportFolderTexbox'--power
    Public Property PermissionReportFolderTexbox_PowerExport() As TextBox
        Get
            PermissionReportFolderTexbox_PowerExport = txtPermissionReportFolder_PowerExport
        End Get
        Set(ByVal Value As TextBox)
            txtPermissionReportFolder_PowerExport = Value
        End Set
    End Property
    'PermissionReportFolderProcessingTexbox'--power
    Public Property PermissionReportFolderProcessingTexbox_PowerExport() As TextBox
        Get
            PermissionReportFolderProcessingTexbox_PowerExport = txtPermissionReportFolderProcessing_PowerExport
        End Get
        Set(ByVal Value As TextBox)
            txtPermissionReportFolderProcessing_PowerExport = Value
        End Set
    End Property

    'prop: PermissionsReportCancelWindowHandle (set by the CAP)
    'window handle of the 'Cancel' button in status window shown during permissions reports generation
    Public Property PermissionsReportCancelWindowHandle() As Integer
        Get
            PermissionsReportCancelWindowHandle = iPermissionsReportCancelWindowHandle
        End Get
        Set(ByVal Value As Integer)
            iPermissionsReportCancelWindowHandle = Value
        End Set
    End Property

    Public Property PermissionReportCancel() As TextBox
        Get
            PermissionReportCancel = txtPermissionReportCancel
        End Get
        Set(ByVal Value As TextBox)
            txtPermissionReportCancel = Value
        End Set
    End Property

    ''' <summary>
    ''' The handle is kept as a String, unlike the Integer handles above, so any conversion is
    ''' left to the code that reads it.
    ''' </summary>
    Public Property CurrentWindowHandle() As String
        Get
            CurrentWindowHandle = strCurrentWindowHandle
        End Get
        Set(ByVal Value As String)
            strCurrentWindowHandle = Value
        End Set
    End Property

    WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal Value As Object)
            ' As with GObj_DataHandler, the Object is converted to ConnectionManager here, so
            ' a wrong type fails on assignment. The compare collectors (Reports.CompareAcls) hand it on.
            objConnectionManager = Value
            mObjConnection = objConnectionManager
        End Set
    End Property


    'PROPERTY: GetReportDescription
    'DESCRIPTION:
    'This property gets the Report ID and returns Report description
    'ARGUMENTS:
    'strReportID - Report ID
    'RETURN VALUES:
    'Report description
    Default Public ReadOnly Property GetReportDescription(ByVal strReportID As String)
        Get
            ' Declared as Object, and the property has no As clause, so callers receive an
            ' Object holding a String. An unknown or differently cased ID returns "" rather
            ' than raising an error.
            Dim strDescription As Object = ""
            ' As the Default property, callers can write reports("Report211") to reach this
            ' lookup. Matching is exact and case-sensitive on the full ID string.
            Select Case strReportID
                Case "Report1"      'Domain Trust Report
                    strDescription = "This report lists the trusted and trusting domains."
                Case "Report2"      'Server OS Configuration Report
                    strDescription = "This report lists all servers with their OS Type, Server Type, Service Pack and Build Number."
                Case "Report3"      'Windows Server Report
                    strDescription = "This report lists all servers with the installed Windows Operating System."
                Case "Report4"      'Domain Controller Report
                    strDescription = "This report lists all Domain Controllers (PDC and BDC)."
                Case "Report5"      'Application Server Report
                    strDescription = "This report lists all Servers running with IIS, Exchange Server and SQL Server."
                Case "Report6"      'TCP/IP Service Report
                    strDescription = "This report lists all Servers running with TCP/IP,FTP and Telnet services."
                Case "Report7"      'Domain Audit Settings Report
                    strDescription = "This report list all Servers that have AUDITING Enabled or Disabled."
                Case "Report8"      'User or Group Report
                    strDescription = "This report lists all Built-in and Custom User accounts, and Local and Global Group accounts in a machine."
                Case "Report9"      'User Report
                    strDescription = "This report lists all Built-in and Custom User accounts in a machine."
                Case "Report10"      'Group Report
                    strDescription = "This report lists all Local and Global Group accounts in a machine."
                Case "Report11"     'Account Status Report
                    strDescription = "This report lists all Built-in and Custom User accounts that are Disabled or Active."
                Case "Report12"      'Account LockOut Report
                    strDescription = "This report lists all Built-in and Custom User accounts that are locked-out or not locked-out."
                Case "Report13"      'Password Setting Report
                    strDescription = "This report lists all Built-in and Custom User accounts with their password settings (Password never expires, User must change password at next logon and User cannot change password)."
                ' The ID is 114, not 14. It must stay identical to the ID in the Users and
                ' Groups title list, and being below 200 it resolves to category 1.
                Case "Report114"    '(Group Membership Report)Members of Local Administrators group 
                    strDescription = "This report lists the User and Group accounts that belong to a Built-in or Custom Group."
                Case "Report15"     'User Rights Report
                    strDescription = "This report lists all User and Group accounts with their Log on rights (Log on locally, Log on as a service and Log on as a batch job)."
                Case "Report16"     'Share Report
                    strDescription = "This report lists all shares with their Path, maximum uses and comment."
                Case "Report17"     'Permission For Shares Report
                    strDescription = "This report lists all shares with their corresponding permissions."
                Case "Report210"       'File Ownership Report
                    strDescription = "This report lists all files and folders and their ownership."
                Case "Report219"     'Permission Report
                    strDescription = "This report lists all permissions on a specified folder"
                Case "Report301"    'Currently Logged on Users
                    strDescription = "This report lists all machines with their currently logged on User account."
                Case "Report304"    'Scheduled Tasks Report
                    strDescription = "This report lists all scheduled tasks in a machine."
                Case "Report305"    'Installed Applications Report
                    strDescription = "This report lists all installed applications in a machine."
                Case "Report318"
                    strDescription = "This report lists the privileges assigned for all accounts in a machine."
                Case "Report222"    'List of permissions assigned to a specific user or group for hierarchical folders
                    strDescription = "This report lists the folder permissions assigned to a specific user/group account."
                Case "Report224"
                    strDescription = "This report lists the effective permissions assigned to a specific user/group account for a set of folders."
                Case "Report225"     'List of effective permissions derived for a specific user or group from all available files under the given folders path.
                    strDescription = "This report lists the effective permissions assigned to a specific user/group account for files available in a set of folders."
                Case "Report211"    'List of permissions assigned to given folder
                    strDescription = "This report lists the permissions assigned to a specific folder."
                Case "Report213"    'List of permissions assigned to the group of users for given folder
                    strDescription = "This report lists the permissions (explicit and inherit) assigned to the users for a set of folders."
                Case "Report214"    'List of effective permissions derived for the specified group of users for the given folder.  
                    strDescription = "This report lists the effective permissions for users and groups assigned to set of folders."
                Case "Report215"    'List of effective permissions derived for the set of users for all available files under the folders path.
                    strDescription = "This report lists the effective permissions for users and groups assigned to files available in a set of folders."
                Case "Report223"    'List of permissions assigned to a specific user or group for hierarchical files
                    strDescription = "This report lists the file permissions assigned to a specific user/group account."
                Case "Report212"    'List of permissions for all available files under the given folders path
                    strDescription = "This report lists the permissions assigned to files under a specific folder."
                Case "Report226"    'List of Effective Permission assigned to a specific user or Group for the Files
                    strDescription = "This report lists the effective DAC permissions for the specified users and groups."
                Case "Report216"  'DAC Active  Qualifying Access Control Entries(ACEs) for Selected files
                    strDescription = "This report lists the effective DAC permissions for the specified folders."
                Case "Report217"  'DAC policy
                    strDescription = " This report lists the Central Access Policies (CAP) and Central Access Rules configured for a domain."
                Case "Report218"   'DAC policy affected ,Not Affected resource Properties
                    strDescription = "This report lists the folders affected/not affected by the DAC Central Access Policy and Central Access Rules."
                Case "Report231"    'List of Permissions on Folders(no inheritance in the level of the folder)
                    strDescription = "This report lists explicit permissions assigned to folders"
                Case "Report232"    'List of permissions on folders with broken inheritence
                    strDescription = "This report lists the permissions for folders with broken inheritance"
                Case "Report233"    'List of orphaned Permissions on folders
                    strDescription = "This report lists the permissions for orphaned accounts on folders"
                Case "Report234"    'List of disabled users permissions on folders
                    strDescription = "This report lists the permissions for disabled user accounts on folders"
                Case "Report235"    'List of full control,delete and destructive permissions(username/group name,path)
                    strDescription = "This report allows you to view users and groups having destructive access permissions (Full Control, Delete etc.) on folders"
                Case "Report236"    'List of explicit Deny permissions on folders
                    strDescription = "This report lists Deny permissions assigned to folders"
                Case "Report237"    'List of Folders which are indirectly accessible by member of nested groups
                    strDescription = "This report allows you to view the user accounts that have indirect access permissions on folders because of any nested group membership"
                Case "Report238"    'List of folders to which a particular user can access
                    strDescription = "This report lists the effective permissions of a specific user/group account on folders"
                Case "Report239"        'List of Folders With Permissions For 'Everyone'
                    strDescription = "This report lists folders that have permissions for the 'Everyone' group"
                Case "Report240"        ' List Of Different Child Permissions
                    strDescription = "This report lists folders and files that have different permissions from parent folder"
                ' An empty description is the only result for IDs not listed, so callers
                ' cannot distinguish an unknown ID from a report without text.
                Case Else
                    strDescription = ""
            End Select

            GetReportDescription = strDescription
        End Get
    End Property

    'read property GetReportCategories
    'Report categories
    '  This property returns the available report categories. The return type is an array of strings
    ReadOnly Property GetReportCategories() As String()
        Get
            Dim strReportsCategories(1) As String
            strReportsCategories(0) = "Permissions"
            strReportsCategories(1) = "Shares and Resources"

            GetReportCategories = Support.CopyArray(strReportsCategories)
        End Get
    End Property
    Public ReadOnly Property GetDisplayNameOfReportCategories() As String()
        Get
            ' The order here is the reverse of GetReportCategories. Index 0 is category 1
            ' here, while index 0 there is "Permissions", so the two arrays cannot be paired
            ' by index.
            Dim strReportsCategories(1) As String
            ' Each entry is "display name;category ID". The numbers 1 and 2 are the values
            ' returned by GetReportCategoryIDForReport and accepted by
            ' GetReportCategoryNamesForID.
            strReportsCategories(0) = "Domains, Users and Groups and Shares and Resources;1"
            strReportsCategories(1) = "Permissions;2"
            GetDisplayNameOfReportCategories = Support.CopyArray(strReportsCategories)
        End Get
    End Property

    'read property GetReportCategoryIDForReport
    'Report categories id for the report
    '  This property returns the category ID to which the given report ID belongs.
    'Arguments:
    '   Report ID
    'Return:
    '   Report Category ID
    ReadOnly Property GetReportCategoryIDForReport(ByVal strReportID As String) As Int16
        Get
            Dim iCategoryID As Int16 = 0
            Dim iReportNo As Int16
            ' The ID must be the literal prefix "Report" followed by digits. Replace matches
            ' case-sensitively here, so "report12" stays non-numeric. CShort then throws, and
            ' this property has no error handler to catch it. Values above 32767 also fail,
            ' because the result is an Int16.
            iReportNo = CShort(Replace(strReportID, "Report", ""))
            ' Both bounds are strict, so only 201 to 299 map to Permissions. 200 and 300 fall
            ' to category 1. For example, "Report222" gives 222 and category 2. "Report114",
            ' "Report301" and "Report304" all give category 1.
            If iReportNo > 200 And iReportNo < 300 Then
                iCategoryID = 2    'Permissions
            Else
                ' Every ID outside 201 to 299 lands here. That includes Domains and Users and
                ' Groups reports such as Report1 and Report318, despite the label.
                iCategoryID = 1 'Shares and Resources
            End If
            GetReportCategoryIDForReport = iCategoryID
        End Get
    End Property

    'read property GetReportCategoryNamesForID
    'Report category names from the category ID
    '  This property returns the report category name for the given category ID.
    'Arguments:
    '   Report Category ID
    'Return:
    '   Report Category Name
    ReadOnly Property GetReportCategoryNamesForID(ByVal iCategoryID As Int16) As String()
        Get
            Dim strReportCategoryNames() As String = Nothing
            ' Only IDs 1 and 2 are handled. Any other value, including 0, leaves the array as
            ' Nothing.
            Select Case iCategoryID
                Case 1  'Shares and Resources
                    ' Category 1 expands to three names, matching the three display groups
                    ' joined in the category 1 entry of GetDisplayNameOfReportCategories.
                    ReDim strReportCategoryNames(2)
                    strReportCategoryNames(0) = "Domains"
                    strReportCategoryNames(1) = "Users and Groups"
                    strReportCategoryNames(2) = "Shares and Resources"
                Case 2  'Permissions
                    ReDim strReportCategoryNames(0)
                    strReportCategoryNames(0) = "Permissions"
            End Select
            GetReportCategoryNamesForID = Support.CopyArray(strReportCategoryNames)
        End Get
    End Property
    'read property GetReportTitles
    'All report titles for each categories 
    '  This property returns all the report categories name , report title and report id for the available reports.
    'Arguments:
    'nil
    'Return:
    '   Report Category Name and Report Title
    ReadOnly Property GetReportTitles() As String()
        Get
            ' A tab name that matches no Case leaves this array as Nothing, and that is what
            ' gets passed on.
            Dim strReportTitles() As String = Nothing
            With objDataHandler
                ' The GObj_DataHandler setter must run first. Otherwise objDataHandler is
                ' Nothing and reading GStr_Tab throws. Only the "Reports-" prefix is removed,
                ' so "Reports-Domains1" must match "Domains1" exactly, including the trailing
                ' digit. Case labels compare case-sensitively.
                Select Case Replace(.GStr_Tab, "Reports-", "")
                    Case "Domains1"   'Report titles and report descriptions for "Domains" report category
                        ' Each ReDim upper bound equals the highest index filled below. Adding
                        ' a title means raising the bound, or the new index throws
                        ' IndexOutOfRangeException.
                        ReDim strReportTitles(6)
                        ' Each entry is "title;ReportID". The ID after the semicolon must be a
                        ' Case in GetReportDescription, and it must parse in
                        ' GetReportCategoryIDForReport. A semicolon inside a title would make
                        ' the entry ambiguous to split.
                        strReportTitles(0) = "List of trusted and trusting domains;Report1"   'Domain Trust Report
                        strReportTitles(1) = "List of machines with their OS and service pack;Report2"   'Server OS Configuration Report
                        strReportTitles(2) = "List of Windows Servers;Report3"   'Windows Server Report
                        strReportTitles(3) = "List of Domain Controllers;Report4"   'Domain Controller Report
                        strReportTitles(4) = "List of Application Servers (IIS, Exchange Server, SQL Server etc.);Report5"   'Application Server Report
                        strReportTitles(5) = "List of machines that run TCPIP services (FTP, telnet etc.);Report6"   'TCP/IP Service Report
                        strReportTitles(6) = "List of machines that have auditing enabled (or disabled);Report7"   'Domain Audit Settings Report
                    Case "Users and Groups1"  'Report titles and report descriptions for "Users and Groups" report category
                        ReDim strReportTitles(9)
                        strReportTitles(0) = "List of Users and Groups;Report8"   'User or Group Report
                        strReportTitles(1) = "List of User accounts;Report9"      'User Report
                        strReportTitles(2) = "List of Local and Global groups;Report10"     'Group Report
                        strReportTitles(3) = "List of disabled user accounts;Report11"     'Account Status Report
                        strReportTitles(4) = "List of locked-out user accounts;Report12"    'Account LockOut Report
                        strReportTitles(5) = "Password settings of all user accounts (Password never expires etc.);Report13"    'Password Setting Report
                        strReportTitles(6) = "Members of Local Administrators group;Report114"  'Group Membership Report
                        strReportTitles(7) = "Log on rights assigned for all accounts (Log on locally etc.);Report15"   'User Rights Report
                        strReportTitles(8) = "List of currently logged on users;Report301"   'Currently Logged on Users
                        strReportTitles(9) = "Privileges assigned for all accounts;Report318"
                    Case "Shares and Resources"   'Report titles and report descriptions for "Shares and Resources" report category
                        ReDim strReportTitles(1)
                        strReportTitles(0) = "List of Shares;Report16"   'Share Report
                        strReportTitles(1) = "List of Shares with permissions;Report17"  'Permission For Shares
                    Case "Permissions"  'Report titles and report descriptions for "Permissions" report category
                        ReDim strReportTitles(10)
                        strReportTitles(0) = "List of permissions for specific users and groups on folders;Report222"  'List of permission assigned to a specific user and group for hierarchical folders
                        strReportTitles(1) = "List of permissions for folders;Report211"   'List of permissions assigned to given folder
                        strReportTitles(2) = "List of permissions for specific users and groups on files;Report223"  'List of permission assigned to a specific user and group for hierarchical files
                        strReportTitles(3) = "List of permissions for files;Report212"  'List of permissions for all available files under the given folders path

                        strReportTitles(4) = "List of all permissions for folders (Inherited & Explicit);Report213"   'List of permissions assigned to the group of users for given folder
                        strReportTitles(5) = "List of effective permissions for users and groups on folders;Report214"
                        strReportTitles(6) = "List of effective permissions for users and groups on files;Report215"
                        strReportTitles(7) = "List of effective permissions for specific users and groups on folders;Report224"
                        strReportTitles(8) = "List of effective permissions for specific users and groups on files;Report225"
                        strReportTitles(9) = "File and Folder Ownership;Report210"
                        strReportTitles(10) = "Data Owner’s SOX permissions;Report219"
                    Case "DAC Reports"  'Report titles and report descriptions for "DAC Reports" report category
                        ReDim strReportTitles(3)
                        strReportTitles(0) = "Effective DAC permissions for specific users and groups on folders;Report226"
                        strReportTitles(1) = "Effective DAC permissions for Accounts having permissions on specific folders;Report216"
                        strReportTitles(2) = "List of Central Access Policies (CAP) and Central Access Rules on the Domain;Report217"
                        strReportTitles(3) = "Folders affected/not affected by DAC Central Access Policies;Report218"
                    Case "Security Vulnerabilities"  'Report titles and report descriptions for "Security Vulnerabilities" report category
                        ReDim strReportTitles(9)
                        strReportTitles(0) = "List of all explicit permissions for folders;Report231"
                        strReportTitles(1) = "List of folders with broken inheritance and their permissions;Report232"
                        strReportTitles(2) = "List of permissions for orphaned accounts on folders;Report233"
                        strReportTitles(3) = "List of permissions for disabled user accounts on folders;Report234"
                        strReportTitles(4) = "List of permissions for accounts having destructive access on folders;Report235"
                        strReportTitles(5) = "List of folders that have Deny permissions set (both Explicit and Inherited);Report236"
                        strReportTitles(6) = "List of user accounts that have indirect access to folders due to nested group membership;Report237"
                        strReportTitles(7) = "List of Effective Access for specific user and groups on folders;Report238"
                        strReportTitles(8) = "List of folders that have permissions for 'Everyone' group;Report239"
                        strReportTitles(9) = "List of folders that have different permissions from parent folder;Report240"
                End Select
            End With
            GetReportTitles = Support.CopyArray(strReportTitles)
        End Get
    End Property
End Class
