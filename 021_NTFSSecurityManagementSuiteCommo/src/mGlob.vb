' Holds the suite's shared constants and mutable globals: file, database and table names, module
' names, licensing fields and UI flags. Three path properties load themselves on first read and
' keep the result. CommonAppDataPath reads the install state, CommonUserDataPath and
' CommonApplicationPath read the configuration, and ConfigurationFilePath is built on top of
' CommonAppDataPath. The account-name checks follow a fixed chain: IsValidAccountName splits a
' "domain\account" string, tests its shape, and then calls HasInvalidAccountNameChars. The module
' also declares the Win32 imports used for shell, window, caret, domain controller and SID work,
' and any caught error is reported through WriteToLog under LOG_SOURCE_NAME.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System.Text
Imports System.Data.SqlClient
Imports DocumentFormat.OpenXml


Partial Public Module mGlob

#Region "Declaration Section"
    ''' <summary>
    ''' Every Catch block in this module passes this value to WriteToLog as the source, so log
    ''' entries from these helpers can be grouped by it.
    ''' </summary>
    Const LOG_SOURCE_NAME As String = "NTFSSecurityManagementSuite-Common-mGlob"
    Public Const adExecuteNoRecords As Short = &H80
    Public Const ABM_GETTASKBARPOS As Short = &H5
    ''' <summary>
    ''' Matches the Windows MAX_PATH limit, which is the buffer size SHGetPathFromIDList and
    ''' SHGetFolderPath expect for their output path.
    ''' </summary>
    Public Const MAX_PATH As Short = 260

    Public Const EVAL_RECORD_COUNT As Long = 10
    Public Const TV_FIRST As Short = &H1100
    ''' <summary>
    ''' Works out to &amp;H1100 + 25 = &amp;H1119 (4377), which is the tree-view message that
    ''' returns the control's tooltip window handle.
    ''' </summary>
    Public Const TVM_GETTOOLTIPS As Integer = TV_FIRST + 25
    ''' <summary>
    ''' Index passed to GetWindowLong to read a window's style bits; WS_DISABLED below is one bit of
    ''' that value.
    ''' </summary>
    Public Const GWL_STYLE As Short = -16
    ''' <summary>
    ''' Test it with (GetWindowLong(hwnd, GWL_STYLE) And WS_DISABLED) &lt;&gt; 0; a nonzero result
    ''' means the window is disabled.
    ''' </summary>
    Public Const WS_DISABLED As Integer = &H8000000
    Public Const SHARES_ENUMERATION_TABNAME As String = "Reports-Enumeration-Shares"
    Public Const USERGROUP_ENUMERATION_TABNAME As String = "Reports-Enumeration-UserGroups"
    Public Const ALL_SUBFOLDERS As String = "All"
    Public Const NOT_APPLICABLE As String = "Not Applicable"
    Public Const BIF_RETURNONLYFSDIRS As Short = &H1
    Public Const VersionNumber As String = "2.4"
    Public Const DefaultCaption As String = "Pelvera NTFS Security Management Suite"
    Public Const SEPERATOR As String = "*$^&@"
    Public Const PROFILE_SETTINGS As String = "ProfileDetails.xml"
    Public Const SQL_SERVER_SETTINGS As String = "SQLServerDetails.xml"
    Public Const EMAIL_SETTINGS As String = "EmailSettings.xml"
    Public Const CONFIG_FILE As String = "NTFSSecurityManagementSuiteConfiguration.xml"
    Public Const SCHEDULER_NAME As String = "NTFSAuditorSchedule.exe"
    ''' <summary>
    ''' Declared as a property rather than a constant, so it starts empty and can be assigned at run
    ''' time.
    ''' </summary>
    Public Property NTFS_AUDITOR As String = ""
    'Database Name Constants
    Public Const MAIN_DB As String = "MainDB"
    Public Const INFO_DB As String = "Info"
    Public Const DOM_DB As String = "StandardDom"
    Public Const RES_DB As String = "Resource"
    Public Const BR_DB As String = "BR"
    Public Const SV_DB As String = "SV"
    Public Const CR_DB As String = "CR"
    ''' <summary>
    ''' Holds the same text as INFO_DB, so either name refers to the same database.
    ''' </summary>
    Public Const TEMPSCH_DB As String = "Info"
    Public Const ENUMERATOR_DB As String = "Enumeration"
    Public Const EVAL_DB As String = "Eval"
    Public Const POWER_DB As String = "PowerSearch"
    Public Const MANAGER_POWER_DB As String = "ManagerPowerSearch"

    Public Const SELECT_SERVER As String = "--SELECT A WORKSTATION--"
    Public Const SELECT_DC As String = "--SELECT A DC--"
    Public Const COMMA As String = ","
    Public Const DATABASE_PROFILE As String = "DATABASEPROFILE"
    Public Const DATABASE_PROFILE_FILE As String = "DATABASEPROFILE.XML"
    Public Const DATABASE_DETAILS As String = "Database Details"
    ''' <summary>
    ''' Has the same value as SQL_EXPORT, so a string comparison against either constant matches the
    ''' same input.
    ''' </summary>
    Public Const SQL_DATABASE As String = "SQL"
    Public Const MDB_DATABASE As String = "MDB"
    Public Const SCHEDULE_DETAILS As String = "Schedules.XML"
    Public Const SCHEDULE_PROFILE As String = "Schedules"
    ''' <summary>
    ''' Holds the same text as DATABASE_DETAILS even though the name is different.
    ''' </summary>
    Public Const SCHEDULES As String = "Database Details"
    Public Const REPORT_ID As String = "Report255"
    Public Const PERMISSION_MANAGER_DB As String = "PermissionManager.dat"
    Public Const View_Report_DB As String = "ViewReport.dat"
    Public Const PERMISSION_DB As String = "PermissionManager"
    Public Const ViewReport_DB As String = "ViewReport"
    ''' <summary>
    ''' Has no file extension, unlike SHAREPERMISSION_DB further down, which adds ".dat" to the same
    ''' base name.
    ''' </summary>
    Public Const SHARE_PERMISSION_DB As String = "SharePermissionManager"
    'ENT. PROFILE 
    Public Const ENTERPRISE_PROFILE_DB_NAME As String = "SavedProfiles.dat"
    Public Const ENTERPRISE_PROFILE_HOSTS_DB_NAME As String = "Hosts.lst"
    'ENT. USER-GROUPPROFILE
    Public Const ENTERPRISE_USER_PROFILE_DATABASE As String = "SavedUserProfile.dat"
    Public Const ENTERPRISE_USER_PROFILE_HOSTS_DB_NAME As String = "UserprofileHost.lst"
    Public Const POWER_SEARCH As String = "Power Search"
    Public Const POWER_SEARCH_DB As String = "PowerSearch.dat"

    Public Const MANAGER_POWER_SEARCH As String = "Manager Power Search"
    Public Const MANAGER_POWER_SEARCH_DB As String = "ManagerPowerSearch.dat"


    ' SHARE AUDIT
    Public Const ScanShareProfile As String = "SavedShareProfile"
    Public Const ScanShareProfile_DB As String = "SavedShareProfile.dat"

    Public Const ScanUserProfile As String = "SavedUserProfile"
    Public Const ScanUserProfile_DB As String = "SavedUserProfile.dat"
    Public Const ScanComputerProfile As String = "SavedProfiles"
    Public Const ScanComputerProfile_DB As String = "SavedProfiles.dat"


    Public Const APPDATA_FOLDER As String = "Pelvera NTFS Security Management Suite"
    Public Const NTFS_AUDITOR_APP_PATH As String = "Pelvera NTFS Security Management Suite"
    Public Const UNSAVED_SEARCH As String = "<New search(unsaved)>"
    Public Const SCANPROF_SHARE As String = "SCPRSHARE"
    Public Const SCANPROF_COMPUTER As String = "SCPRCOMP"
    Public Const SCANPROF_USER As String = "SCPRUSER"
    Public Const gstrProductLongName As String = "Pelvera NTFS Security Management Suite"
    Public Const gstrProductShortName As String = "PelveraNTFSSecurityManagementSuite"
    ''' <summary>
    ''' A plain field, not a constant, so code can change it at run time, unlike
    ''' gstrProductLongName, which holds the same text.
    ''' </summary>
    Public PRODUCT_NAME As String = "Pelvera NTFS Security Management Suite"
    Public Const gstrNTFSManagerModuleName As String = "NTFS Security Manager"
    Public Const gstrNTFSManagerModuleShortName As String = "NTFSSecurityManager"
    Public Const gstrNTFSManagerModuleVersion As String = "3.1.2"
    Public Const Gstr_NTFSSM_MsgCap As String = "NTFS Security Manager"
    Public Const gstrNTFSAuditorModuleShortName As String = "NTFSSecurityAuditor"
    Public Const gstrNTFSAuditorModuleName As String = "NTFS Security Auditor"
    Public Const Gstr_NTFSSA_MsgCap As String = "NTFS Security Auditor"
    Public Const gstrNTFSAuditorModuleVersion As String = "4.1.3"
    'NTFS CHANGE AUDITOR CONSTANT
    Public Const gstrNTFSChangeAuditorModuleName As String = "NTFS Change Auditor"
    Public Const gstrNTFSChangeAuditorModuleShortName As String = "NTFSChangeAuditor"
    Public Const Gstr_NTFSCA_MsgCap As String = "NTFS Change Auditor"
    Public Const gstrNTFSChangeAuditorModuleVersion As String = "2.1.1"
    Public Const CHANGE_AUDITOR_DB As String = "ChangeAuditor.dat"


    Public Const CONTACT As String = "Email: support@productsupport.example   Web: www.productsupport.example"

    Public Const SHAREPERMISSION_DB As String = "SharePermissionManager.dat"
    'Domain Tree Nodes' Name data and relevant Messages for those nodes in Enterprise Tree view
    Public Const DC_KEY As String = "DC"
    Public Const WK_KEY As String = "WKC"
    Public Const SC_KEY As String = "SERVER"
    Public Const SC_TEXT As String = "Servers"
    Public Const DC_TEXT As String = "Domain Controllers"
    Public Const WK_TEXT As String = "Workstations"
    ''' <summary>
    ''' The two tag values are wrapped in '#' characters, so they can be found inside longer text
    ''' without matching ordinary words.
    ''' </summary>
    Public Const SHARE_TAG As String = "#SHARE#"
    Public Const USER_TAG As String = "#USER_NAME#"
    Public Const SCANPROFILE_ROOT As String = "SCANROOT"
    Public Const SCANPROFILE_USER_ROOT As String = "SCANUSERROOT"
    Public Const ROOT_SCAN As String = "rootscan"
    Public Const EMPTY_PROFILE As String = "<No Profile found.>"
    Public gSource As String
    Public Const DACL As String = "DACL"
    Public Const SACL As String = "SACL"
    Public Const ACL As String = "ACL"
    Public Const SUCCESS As String = "Success"
    Public Const FAILURE As String = "Failure"
    Public Const BOTH As String = "Both Success and Failure"
    Public Const PROCESS_FILE As String = "Validation Info.txt"
    Public Const TASK_INFO As String = "TaskInfo.txt"
    Public Const TASK_STATUS As String = "TaskStatus.txt"
    ''' <summary>
    ''' The long display texts and the short codes PRE_EXCEL/POS_EXCEL are separate values, so a
    ''' comparison must use the same kind of value that was stored.
    ''' </summary>
    Public Const PRE_EXCEL_2007 As String = "Pre-Excel 2007"
    Public Const POST_EXCEL_2007 As String = "Excel 2007 and above"
    Public Const PRE_EXCEL As String = "PRE"
    Public Const POS_EXCEL As String = "POS"
    Public Const HTML_EXPORT As String = "HTML"
    Public Const CSV_EXPORT As String = "CSV"
    Public Const XLS_EXPORTX As String = "XLSX"
    Public Const XLS_EXPORT As String = "XLS"
    Public Const SQL_EXPORT As String = "SQL"
    Public ReportName As String

    ''' <summary>
    ''' Created once when the module loads, and every caller shares this one collection instance.
    ''' </summary>
    Public shareEnum As New PermissionManagerinfo.ShareCollection

    Public TreeLastRefreshed As Date

    'Number of active Windows forms in the application
    Public GI_ActiveWindows As Short

    'ADS
    Public Processing As Boolean

    'GLOBFUNC
    Public Const MANAGER_SCHEDULER_NAME As String = "NTFSManagerSchedule.exe"
    Public Const TOKEN_EVALUATOR_EXE_NAME As String = "NTFSTokenEvaluator.exe"
    Public Const SAVED_FILTERS_TABLE_NAME As String = "NTFS_Saved_Filters"


    'MSDomain
    Public glNumLicenses As Integer

    'ntfssecuritymanagersuite_datapro
    Public isReportCancelled As Boolean
    ''' <summary>
    ''' Starts False on every process start, and nothing in this module sets it.
    ''' </summary>
    Public IsFirstTimeLoad As Boolean = False
    Private mstrReserved1 As String = String.Empty
    Public Const BYDATE As String = "By Date"
    Public Const ByREPORT As String = "By reports"

    '************************** NTFSCHANGEAUDITOR ***************************************************
    Public Const SERVICE_EVENT_LISTENER_NAME As String = "NTFS Listener Service"
    Public Const SERVICE_EVENT_LISTENER_DESCRIPTION As String = "Listens to the security event logs of subscribed hosts defined in NTFS Change Auditor."
    Public Const LISTENER_SERVICE_INFO_TABLE As String = "NTFS_Listener_Info"
    Public Const LISTENER_FILE_EVENTS_TABLE As String = "NTFS_Listener_File_Events"
    Public Const LISTENER_SHARE_EVENTS_TABLE As String = "NTFS_Listener_Share_Events"
    Public Const LISTENER_CHANGE_EVENTS_TABLE As String = "NTFS_Listener_Change_Events"
    Public Const LISTENER_FILE_EVENTS_DUMPS_TABLE As String = "NTFS_File_Events_Dumps"
    Public Const LISTENER_SHARE_EVENTS_DUMPS_TABLE As String = "NTFS_Share_Events_Dumps"
    Public Const LISTENER_CHANGE_EVENTS_DUMPS_TABLE As String = "NTFS_Change_Events_Dumps"
    Public Const LISTENER_ALERTS_TABLE_NAME As String = "NTFS_Listener_Alerts"
    Public Const LISTENER_SUBSCRIPTION_TABLE As String = "NTFS_Listener_Status"
    Public Const LISTENER_ALERTS_SETTINGS_FILE_NAME As String = "EventLogAlertSettings.xml"
    Public Const LISTENER_STATUS_SUBSCRIBED As String = "Subscribed"
    Public Const LISTENER_STATUS_STOPPED As String = "Stopped"
    Public Const XML_NAMESPACE_ALERT_SETTINGS As String = "arn:adc:files:alertsettings"
    Public Const STARTUP_ERROR_DETAILS_FILE_NAME As String = "StartUpServiceErrorDetails.xml"
    Public Const EVENTLOG_BOOKMARK_EXTENSION As String = "bookmark.stream"
    Public Const BOOKMARK_FOLDER_NAME As String = "Bookmarks"
    Public Const SEARCH_EVENTS_TEMPLATES_SETTINGS_FILE_NAME As String = "SearchEventsTemplatesSettings.xml"
    Public Const WCF_HOST_SETTINGS_FILE_NAME As String = "WCFHostSettings.xml"
    '**************************End NTFSCHANGEAUDITOR ***************************************************

    'New Native Option Constant
    Public Const DOMAIN_SHARES As String = "Domains - Shares"
    Public Const DOMAIN_SERVER_SHARES As String = "Shares and Resources-Shares"
    ''' <summary>
    ''' Holds exactly the same text as DOMAIN_SERVER_SHARES, so a check against either constant
    ''' behaves the same.
    ''' </summary>
    Public Const DOMAIN_SERVER_SHARES_DUPLICATE As String = "Shares and Resources-Shares"
    Public Const DOMAIN_SERVER_FOLDERS As String = "Shares and Resources - Folders"
    Public Const DOMAIN_SERVER_FILES As String = "Shares and Resources - Files"
    Public Const BUILTIN_SHARES As String = "List of Shares"
    Public Const BUILTIN_SHARES_PERMISSION As String = "List of Shares with permissions"

    ''' <summary>
    ''' An event declared in a module is shared by the whole application; handlers attach with
    ''' AddHandler because a module cannot be used WithEvents.
    ''' </summary>
    Public Event test As testEventHandler
    Public strmailsubject As String = String.Empty
    Public strfromaddress As String = String.Empty
    Public strmailbody As String = String.Empty
    Public strmailserver As String = String.Empty

    Private mblnIsInputAlreadyGiven As Boolean
    Private mblnStopMerge As Boolean

    Public objSQLExportInfo As SQLExportInfo
    Public DBNameforSQL As String
    Public TempDBNameforSQL As String
    Public Const UNKNOWN_ACCOUNT As String = "Unknown Account"
    ''' <summary>
    ''' Both queries read every column of their table, so a column added to the table shows up in
    ''' their results.
    ''' </summary>
    Public Const NTFS_MDB_DOMAIN_QUERY As String = "Select * from [tblDomains]"
    Public Const NTFS_MDB_COMPUTER_QUERY As String = "Select * from [tblServers]"

    'Licensing details
    Public gFennodexEvalType As FENNODEXEvalType
    Public GB_FullVersion As Boolean
    Public gStr_EvalMesg As String
    Public gstrCustomerName As String
    Public gstrLicenseDescription As String
    Public gstrLicenseDisplayName As String
    Public gstrLicenseType As String
    Public gstrModuleName As String
    Public gstrModuleversion As String
    Public gstrAuditorLicenseType As String
    Public gstrManagerLicenseType As String
    Public gstrChangeAuditorLicenseType As String
    ''' <summary>
    ''' Begins with a space, so it can be added straight after another sentence without a separator.
    ''' </summary>
    Public Const gStr_EvalRequest As String = " Please purchase the product to activate all features. Thank you for evaluating PelveraNTFSSecurityManagementSuite."
    Public GStr_EvalExpMesg As String
    ''' <summary>
    ''' Short fields, so day counts above 32767 would not fit.
    ''' </summary>
    Public giMaxEvalDays As Short
    Public giNthEvalDay As Short

    Private mstrStoredValue1 As String
    Private mstrStoredValue2 As String
    Private mstrStoredValue3 As String
    Private mstrCommonAppDataPath As String
    Private mstrCommonUserDataPath As String
    Private mstrCommonApplicationPath As String
    Private mstrConfigurationFilePath As String
    Private mstrReserved2 As String = String.Empty

    ''' <summary>
    ''' Wraps the public field lstModules, so writing through either one replaces the same ListView
    ''' that the other one sees.
    ''' </summary>
    Public Property Modules() As ListView
        Get
            Return lstModules
        End Get
        Set(ByVal Value As ListView)
            lstModules = Value
        End Set
    End Property

    ''' <summary>
    ''' The backing field starts False, and only this setter changes it within this module.
    ''' </summary>
    Public Property IsInputAlreadyGiven() As Boolean
        Get
            Return mblnIsInputAlreadyGiven
        End Get
        Set(ByVal Value As Boolean)
            mblnIsInputAlreadyGiven = Value
        End Set
    End Property


    Public Property StopMerge() As Boolean
        Get
            Return mblnStopMerge
        End Get
        Set(ByVal Value As Boolean)
            mblnStopMerge = Value
        End Set
    End Property

    ''' <summary>
    ''' A value for which ISEmpty(Trim(Value)) is true is ignored and the previous value is kept, so
    ''' this setter cannot clear the field; a non-blank value is stored untrimmed, for example " a "
    ''' stays " a ".
    ''' </summary>
    Friend Property StoredValue1() As String
        Get
            Return mstrStoredValue1
        End Get
        Set(ByVal Value As String)
            If Not ISEmpty(Trim(Value)) Then
                mstrStoredValue1 = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same rule as StoredValue1: a blank or whitespace-only value leaves the stored value
    ''' unchanged.
    ''' </summary>
    Friend Property StoredValue2() As String
        Get
            Return mstrStoredValue2
        End Get
        Set(ByVal Value As String)
            If Not ISEmpty(Trim(Value)) Then
                mstrStoredValue2 = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same rule as StoredValue1: a blank or whitespace-only value leaves the stored value
    ''' unchanged.
    ''' </summary>
    Friend Property StoredValue3() As String
        Get
            Return mstrStoredValue3
        End Get
        Set(ByVal Value As String)
            If Not ISEmpty(Trim(Value)) Then
                mstrStoredValue3 = Value
            End If
        End Set
    End Property

    'Function to check presence of invalid characters in account name
    Public Function HasInvalidAccountNameChars(ByVal strAccountName As String) As Boolean
        ' If an exception occurs, for example because the input is Nothing, control falls through
        ' to End Function, and the False set on the next line is what the function returns.
        Try
            HasInvalidAccountNameChars = False

            ' IndexOfAny returns -1 only when none of these 15 characters appears, so "corp\admin"
            ' passes but "corp\ad@min" fails; the backslash is not in the set, which lets
            ' domain-qualified names through.
            If strAccountName.IndexOfAny(New [Char]() {"/"c, """"c, "["c, "]"c, ":"c, "|"c, "<"c,
                                                       ">"c, "+"c, "="c, ";"c, ","c, "?"c, "*"c, "@"c}) <> -1 Then

                HasInvalidAccountNameChars = True
            Else
                HasInvalidAccountNameChars = False
            End If

            Return HasInvalidAccountNameChars
        Catch ex As Exception
            ' The function returns no explicit value after logging, so callers get the False
            ' assigned at the start.
            WriteToLog(Err.Number, Err.Description, LOG_SOURCE_NAME, "HasInvalidAccountNameChars")
        End Try
    End Function

    'Function to check account name validity
    Public Function IsValidAccountName(ByVal strAccountName As String) As Boolean
        Try
            ' Short limits the index: a backslash beyond position 32767 makes CShort throw, and
            ' the Catch turns that into False.
            Dim nCharPos As Short
            Dim sDomain As String
            Dim sAccount As String

            IsValidAccountName = False

            ' VB's Trim turns Nothing into an empty string, so a null input reaches IndexOf
            ' safely, yields -1, and fails the next check.
            strAccountName = Trim(strAccountName)
            nCharPos = CShort(strAccountName.IndexOf("\"))
            'Check for '\' presence, also for whether it is the last character 
            If Not String.IsNullOrEmpty(strAccountName) AndAlso nCharPos > 0 AndAlso nCharPos <> strAccountName.Length - 1 Then
                sDomain = strAccountName.Substring(0, nCharPos)
                sAccount = strAccountName.Substring(nCharPos + 1)
                If Not sDomain.EndsWith(Space(1)) AndAlso Not sAccount.StartsWith(Space(1)) Then
                    sAccount = Trim(sDomain) & "\" & Trim(sAccount)

                    'Early Check for account name validity
                    If sAccount.IndexOf("\") = sAccount.LastIndexOf("\") AndAlso
                        sAccount.Substring(sAccount.IndexOf("\") + 1) <> "." AndAlso
                        Not HasInvalidAccountNameChars(sAccount) AndAlso
                        Mid(sAccount, 1, InStr(1, sAccount, "\") - 1) <> Mid(sAccount, InStrRev(sAccount, "\") + 1) Then

                        IsValidAccountName = True
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception during parsing is logged and reported as an invalid name rather than
            ' passed on to the caller.
            WriteToLog(Err.Number, Err.Description, LOG_SOURCE_NAME, "IsValidAccountNamer")
            IsValidAccountName = False
        End Try
        Return IsValidAccountName
    End Function

    'Show a balloon tooltip over the input parameter value
    Public Sub ShowTip(ByVal infotip As ToolTip,
                                ByVal msg As String,
                                ByVal wnd As IWin32Window,
                                ByVal title As String,
                                ByVal icon As ToolTipIcon)
        Try
            ' Every property is set again on each call, so settings left on a reused ToolTip from
            ' an earlier caller are overwritten before the tip is shown.
            With infotip
                .OwnerDraw = False
                .ToolTipIcon = icon
                .ToolTipTitle = title
                ' With ShowAlways False, the tip appears only while the owning form is active.
                .ShowAlways = False
                .IsBalloon = False
                .BackColor = Color.AliceBlue
                .Show(msg, wnd)
            End With
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, LOG_SOURCE_NAME, "ShowTip")
        End Try
    End Sub


    ''' <summary>
    ''' Backed by _EvalRestrictioncount, which starts at 0; this module only stores the value and
    ''' never checks it.
    ''' </summary>
    Public Property EvalRestrictioncount() As Integer
        Get
            Return _EvalRestrictioncount
        End Get
        Set(ByVal Value As Integer)
            _EvalRestrictioncount = Value
        End Set
    End Property

    Private _EvalRestrictioncount As Integer = 0

    Public Property ConfigurationFilePath() As String
        Get
            ' The getter rebuilds the path from CommonAppDataPath on every read, which overwrites
            ' any value the setter assigned. Reading it also triggers the first load of
            ' CommonAppDataPath.
            mstrConfigurationFilePath = Path.Combine(CommonAppDataPath, CONFIG_FILE)
            Return mstrConfigurationFilePath
        End Get
        Set(ByVal Value As String)
            mstrConfigurationFilePath = Value
        End Set
    End Property

    Public Property CommonAppDataPath() As String
        Get
            ' The value is loaded lazily: RetrieveDataFromInstallState runs only while the cache
            ' is Nothing or empty, so an empty result is fetched again on the next read, and
            ' setting the property to "" forces a reload.
            If String.IsNullOrEmpty(mstrCommonAppDataPath) Then
                mstrCommonAppDataPath = RetrieveDataFromInstallState("ProgramData")
            End If
            Return mstrCommonAppDataPath
        End Get
        Set(ByVal Value As String)
            mstrCommonAppDataPath = Value
        End Set
    End Property

    Public Property CommonUserDataPath() As String
        Get
            ' Loads from RetrieveDataFromConfiguration on first read. It is cached separately from
            ' CommonApplicationPath, so setting one of them does not change the other.
            If String.IsNullOrEmpty(mstrCommonUserDataPath) Then
                mstrCommonUserDataPath = RetrieveDataFromConfiguration()
            End If
            Return mstrCommonUserDataPath
        End Get
        Set(ByVal Value As String)
            mstrCommonUserDataPath = Value
        End Set
    End Property

    Public Property CommonApplicationPath() As String
        Get
            ' Uses the same source and lazy rule as CommonUserDataPath: the configuration value is
            ' fetched only while the cache is empty.
            If String.IsNullOrEmpty(mstrCommonApplicationPath) Then
                mstrCommonApplicationPath = RetrieveDataFromConfiguration()
            End If
            Return mstrCommonApplicationPath
        End Get
        Set(ByVal Value As String)
            mstrCommonApplicationPath = Value
        End Set
    End Property

    ''' <summary>
    ''' The standard registry key under which Windows lists installed programs, each one as a
    ''' subkey.
    ''' </summary>
    Public Const DEFAULT_REGISTRY_PATH As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
#End Region

#Region "Functions "
    ''' <summary>
    ''' The ANSI entry point with VBByRefStr marshalling passes the VB strings by reference, and the
    ''' window handle is declared as a 32-bit Integer.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("shell32.dll", EntryPoint:="ShellExecuteA", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Public Function ShellExecute(ByVal hwnd As Integer, <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpOperation As String, <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpFile As String, <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpParameters As String, <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    End Function

    ''' <summary>
    ''' Takes an ABM_ message such as ABM_GETTASKBARPOS together with an APPBARDATA structure, which
    ''' the call fills in place through ByRef.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("shell32.dll", EntryPoint:="SHAppBarMessage", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Private Function SHAppBarMessage(ByVal dwMessage As Integer, ByRef pData As APPBARDATA) As Integer
    End Function

    ''' <summary>
    ''' Returns an item-ID list pointer as an Integer; zero means the dialog was cancelled. A caller
    ''' turns the pointer into a path with SHGetPathFromIDList and then releases it with
    ''' CoTaskMemFree.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("shell32", EntryPoint:="SHBrowseForFolder", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Public Function SHBrowseForFolder(ByRef lpbi As BrowseInfo) As Integer
    End Function

    ''' <summary>
    ''' Releases memory the shell allocated, such as the ID list from SHBrowseForFolder; it must be
    ''' called only after SHGetPathFromIDList has read that list.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("ole32.dll", EntryPoint:="CoTaskMemFree", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Public Sub CoTaskMemFree(ByVal hMem As Integer)
    End Sub

    ''' <summary>
    ''' lpBuffer must already hold at least MAX_PATH characters, because the API writes the path
    ''' into it in place and then returns nonzero on success.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("shell32", EntryPoint:="SHGetPathFromIDList", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Public Function SHGetPathFromIDList(ByVal pidList As Integer, <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpBuffer As String) As Integer
    End Function
    ''' <summary>
    ''' Kept private so callers go through the LockWindowUpdate wrapper below; passing 0 releases an
    ''' existing lock.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("user32", EntryPoint:="LockWindowUpdate", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Private Function LockWindowUpdateNative(ByVal hwndLock As Integer) As Integer
    End Function

    ''' <summary>
    ''' Where user32 is absent (Mono on Linux) redrawing is simply not frozen and 0 is returned, so
    ''' the tree fills that lock and unlock around their work, also in their error exits, run on.
    ''' </summary>
    Public Function LockWindowUpdate(ByVal hwndLock As Integer) As Integer
        ' Only a missing library or a missing entry point is absorbed; any other exception from
        ' the native call still reaches the caller.
        Try
            Return LockWindowUpdateNative(hwndLock)
        Catch ex As DllNotFoundException
            Return 0
        Catch ex As EntryPointNotFoundException
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Moves hWndChild under hWndNewParent and returns the previous parent handle, or 0 on failure.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("user32", EntryPoint:="SetParent", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Public Function SetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    End Function

    ''' <summary>
    ''' Two overloads share the SendMessageA entry point, and the type of lParam decides which one
    ''' is used: this one marshals a string as an ANSI BSTR.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("user32", EntryPoint:="SendMessageA", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Public Function SendMessage(ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.AnsiBStr)> ByRef lParam As String) As Integer
    End Function

    ''' <summary>
    ''' This overload passes a pointer to a 64-bit Long, so the message can write a result back into
    ''' the caller's variable.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("user32", EntryPoint:="SendMessageA", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Public Function SendMessage(ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Long) As Integer
    End Function

    <System.Runtime.InteropServices.DllImportAttribute("user32", EntryPoint:="GetWindowLongA", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Public Function GetWindowLong(ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    End Function

    ''' <summary>
    ''' An fEnable value of 0 disables the window and any nonzero value enables it; the return value
    ''' reports whether the window was disabled before the call.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("user32", EntryPoint:="EnableWindow", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Public Function EnableWindow(ByVal hwnd As Integer, ByVal fEnable As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImportAttribute("user32", EntryPoint:="ReleaseCapture", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Public Function ReleaseCapture() As Integer
    End Function

    ''' <summary>
    ''' Hiding is cumulative in Win32: each HideCaret needs a matching ShowCaret before the caret
    ''' becomes visible again.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("user32", EntryPoint:="HideCaret", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Public Function HideCaret(ByVal hwnd As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImportAttribute("user32", EntryPoint:="ShowCaret", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Public Function ShowCaret(ByVal hwnd As Integer) As Integer
    End Function


    Public gblnEvalExpired As Boolean


    Public GB_IsCorporate As Boolean
    Public blnIsPathChanged As Boolean = False

    'SEARCHTREE
    Public iEnumerationMode As Integer = 0 ' 0 Show Not enumerated nodes ,1 Hide not enumerated nodes
    Public iLastlogonFilterDate As Integer = 30 'Default 30 Days filter on Last logon/Last logoff Date
    Public blnIncludeLastlogonFilterDate As Boolean = True 'Default checked when the functionality is checked
    ''' <summary>
    ''' The single ListView shared through the Modules property; it is created when the module
    ''' loads, so it is never Nothing unless code assigns Nothing.
    ''' </summary>
    Public lstModules As New ListView

    Public blnADDomainControllers As Boolean
    Public blnADServers As Boolean
    Public blnADWorkstations As Boolean

    Public IsOptionFromNewDialog As Boolean = False
    ''' <summary>
    ''' Created when the module loads and shared by every caller, so entries stay in it until code
    ''' removes them.
    ''' </summary>
    Public lstofstrHasData As New System.Collections.Generic.List(Of String)

    ''' <summary>
    ''' pszPath needs a capacity of at least MAX_PATH; the function returns an HRESULT, which is 0
    ''' on success.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("shell32.dll", EntryPoint:="SHGetFolderPath")>
    Private Function SHGetFolderPath(ByVal hwndOwner As IntPtr, ByVal nFolder As Integer, ByVal hToken As IntPtr, ByVal dwFlags As Integer, ByVal pszPath As System.Text.StringBuilder) As Integer
    End Function

#End Region

    Public Function CurrentPath(Optional ByRef AStr_FileName As String = "", Optional ByVal IncludeBackSlash As Boolean = True) As String
        If IncludeBackSlash Then
            ' Appends a backslash only if the configured folder lacks one. "C:\App" with "a.xml"
            ' becomes "C:\App\a.xml", and "C:\App\" gains no second slash.
            ' RetrieveDataFromConfiguration is called twice on this path.
            CurrentPath = RetrieveDataFromConfiguration() & IIf(Right(RetrieveDataFromConfiguration(), 1) <> "\", "\", "") & AStr_FileName
        Else
            ' Joins the two strings directly, so "C:\App" and "a.xml" become "C:\Appa.xml"; the
            ' caller must supply the separator.
            CurrentPath = RetrieveDataFromConfiguration() & AStr_FileName
        End If
    End Function

    ''' <summary>
    ''' Builds the path the same way as CurrentPath, except the file name is required; the ByRef
    ''' argument is never changed.
    ''' </summary>
    Public Function CurrentPath1(ByRef AStr_FileName As String, Optional ByVal IncludeBackSlash As Boolean = True) As String
        If IncludeBackSlash Then
            CurrentPath1 = RetrieveDataFromConfiguration() & IIf(Right(RetrieveDataFromConfiguration(), 1) <> "\", "\", "") & AStr_FileName
        Else
            CurrentPath1 = RetrieveDataFromConfiguration() & AStr_FileName
        End If
    End Function

    Public Function ProgramFilePath(ByRef AStr_FileName As String, Optional ByVal IncludeBackSlash As Boolean = True) As String
        If IncludeBackSlash Then
            ' Uses Path.DirectorySeparatorChar, so on Linux "/opt/app" and "x.dat" become
            ' "/opt/app/x.dat", whereas CurrentPath always checks for "\".
            ProgramFilePath = Application.StartupPath & IIf(Right(Application.StartupPath, 1) <> Path.DirectorySeparatorChar, Path.DirectorySeparatorChar, "") & AStr_FileName
        Else
            ProgramFilePath = Application.StartupPath & AStr_FileName
        End If
    End Function

    ' Simplifies null checking of variant variables, so a Len(Variable) type syntax
    ' doesn't have to be used. If the AData argument is null, then the function 
    ' will return the default value given in AStr_Default.
    ' AData = the data to be tested for null
    ' AStr_Default = the variable to return if AData is null
    Public Function Nvl(ByVal AData As Object, ByRef AStr_Default As String) As Object
        ' Only DBNull is replaced with the default; Nothing is not DBNull, so it passes through
        ' unchanged, and AStr_Default is never written even though it is ByRef.
        If IsDBNull(AData) Then
            Nvl = AStr_Default
        Else
            Nvl = AData
        End If
    End Function

    ''' <summary>
    ''' Returns 0 on success; the structure returned in DomainControllerInfo is allocated by the
    ''' system and must be released with NetApiBufferFree.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("Netapi32.dll", EntryPoint:="DsGetDcName", CharSet:=System.Runtime.InteropServices.CharSet.Unicode)>
    Private Function DsGetDcName(ByVal ComputerName As String, ByVal DomainName As String, ByVal DomainGuid As Integer, ByVal SiteName As String, ByVal Flags As DSGETDCNAME_FLAGS, ByRef DomainControllerInfo As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Frees buffers allocated by NetApi calls such as DsGetDcName; a pointer must not be read
    ''' after it has been freed.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("Netapi32.dll", EntryPoint:="NetApiBufferFree")>
    Private Function NetApiBufferFree(ByVal Buffer As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' The accountName and domainName buffers must be preallocated to the sizes given in cbAccount
    ''' and cbDomainName, which the call updates; the use argument receives the account type.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("advapi32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, EntryPoint:="LookupAccountSidA", ExactSpelling:=True)>
    Public Function LookupAccountSid(<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef systemName As String, ByVal psid As Byte(), <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef accountName As String, ByRef cbAccount As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef domainName As String, ByRef cbDomainName As Integer, ByRef use As Integer) As Boolean
    End Function

    ''' <summary>
    ''' If the Sid buffer is too small, the call fails and writes the required sizes into cbSid and
    ''' cchReferencedDomainName, so callers usually call it once to size the buffers and again to
    ''' fill them.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("advapi32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
    Public Function LookupAccountName(<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpSystemName As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpAccountName As String, ByVal Sid As IntPtr, ByRef cbSid As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpReferenceDomainName As String, ByRef cchReferencedDomainName As Integer, ByRef peUse As Integer) As Boolean
    End Function

    ''' <summary>
    ''' On success, ptrSid points to a system-allocated string that must be read with Marshal and
    ''' then freed with LocalFree.
    ''' </summary>
    <System.Runtime.InteropServices.DllImportAttribute("advapi32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
    Public Function ConvertSidToStringSid(ByVal pSID As IntPtr, ByRef ptrSid As IntPtr) As Boolean
    End Function


End Module
