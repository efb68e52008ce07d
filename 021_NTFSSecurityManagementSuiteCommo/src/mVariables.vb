''' <summary>
''' Gathers the project's shared global state, fixed values and option enums into one VB module, so
''' every member is reachable from any code in the project without qualification. The mutable part
''' is a set of public variables: module names, message captions, unit-count and unit-name strings,
''' and two late-bound Object slots. The constants supply file names, setting key names and
''' on-screen text, and the enums name connection, scan-profile and report choices. Nothing here
''' runs logic or assigns values, so every variable starts at its type default (Nothing or 0) except
''' the six unit strings, which start empty.
''' </summary>
Public Module mVariables
    ''' <summary>
    ''' Declared As Object, so member access and indexing on it bind late at run time. It stays
    ''' Nothing until assigned, so any use must first check for Nothing.
    ''' </summary>
    Public gvarAppEvaluationDomainList As Object
    ''' <summary>
    ''' Int16 holds at most 32767. Under VB's default checked integer arithmetic, assigning a larger
    ''' count raises an OverflowException rather than wrapping.
    ''' </summary>
    Public giAppEvaluationDomainCount As Int16
    Public gstrCurrentModuleName As String
    Public gstrCurrentModuleShortName As String
    Public gstrCurrentModuleVersion As String
    ''' <summary>
    ''' gstrMsgCap and GStr_MsgCap are two separate strings that both start as Nothing. Assigning
    ''' one leaves the other unchanged.
    ''' </summary>
    Public gstrMsgCap As String
    Public GStr_MsgCap As String
    ''' <summary>
    ''' These six strings start as empty strings, not Nothing, so comparisons, Length and
    ''' concatenation on them work before any value is assigned.
    ''' </summary>
    Public gstrAuditorModuleTotalUnits As String = ""
    Public gstrAuditorModuleUnitDisplayName As String = ""
    Public gstrManagerModuleTotalUnits As String = ""
    Public gstrManagerModuleUnitDisplayName As String = ""
    Public gstrChangeAuditorModuleTotalUnits As String = ""
    Public gstrChangeAuditorModuleUnitDisplayName As String = ""

#Region "Constants"
    ''' <summary>
    ''' Has the same Int16 type as giAppEvaluationDomainCount, so the two compare without any
    ''' widening conversion.
    ''' </summary>
    Public Const MAX_EVALUATION_DOMAINS As Int16 = 1
    Public Const REPORT_FIELD_LEN As Int16 = 90
    ''' <summary>
    ''' Pairs with INVALID_SCAN_PROFILE_IETM below: one is the text for the no-profile case and the
    ''' other is the numeric marker. Matching this text is an exact comparison, including the dashes
    ''' and capitalisation.
    ''' </summary>
    Public Const NO_SCAN_PROFILE_APPLIED As String = "--Select a Profile--"
    ''' <summary>
    ''' -1 lies below every zero-based position, so it cannot clash with the index of a real entry.
    ''' </summary>
    Public Const INVALID_SCAN_PROFILE_IETM As Int16 = -1
    Public Const PRODUCT_VERSION_NUMBER As String = "2.4"
    ''' <summary>
    ''' The error log and UNINSTALL_ERROR_LOG_FILE_NAME share a base name but end in .Log and .txt,
    ''' so they name two distinct files.
    ''' </summary>
    Public Const ERROR_LOG_FILE_NAME As String = "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
    Public Const TASKCONFIG_LOG_FILE_NAME As String = "PelveraNTFSSecurityManagementSuiteTaskConfigLog.Log"
    Public Const MODIFIER_LOG_FILE_NAME As String = "Activitylog.log"
    Public Const UNINSTALL_ERROR_LOG_FILE_NAME As String = "PelveraNTFSSecurityManagementSuiteErrorLog.txt"
    Public Const HELP_FILE_NAME As String = "Pelvera NTFS Security Management Suite.chm"
    Public Const SYSTEM_INFO_REPORTS_NOTE As String = "Note: All System Info reports require WMI to be installed and enabled. Click here for more information..."
    ''' <summary>
    ''' Although it sits inside the Constants region, this is a mutable late-bound variable that
    ''' starts as Nothing. Regions only group code in the editor and change nothing at run time.
    ''' </summary>
    Public gobjConnectionMGR As Object

#Region "Settings application constants"
    Public Const SETTINGS_FILE_NAME As String = "NTFSAUDITOREXPORTSETTINGS.XML"
    Public Const CONFIG_SETTINGS_HEADER_STEP1 As String = "Welcome to Pelvera NTFS Security Management Suite configuration settings"
    Public Const CONFIG_SETTINGS_SUBTITLE_STEP1 As String = "Select a setting from the list of settings to configure."
    Public Const CONFIG_SETTINGS_SUBTITLE_AUDITING As String = "Select a setting from the list of settings to configure NTFS Security Auditor."
    Public Const CONFIG_SETTINGS_DB As String = "Select a setting from the list of settings to configure Database."
    Public Const CONFIG_SETTINGS_SUB_HEADER As String = "Welcome to Pelvera NTFS Security Management Suite configuration wizard. The wizard will guide you through the process of configuring Pelvera NTFS Security Management Suite."
    Public Const CONFIG_SETTINGS_HEADER_STEP2 As String = "E-mail Settings"
    Public Const CONFIG_SETTINGS_SUBTITLE_STEP2 As String = "Specify the SMTP Server name and Sender (From) e-mail address to send the generated reports through e-mail."
    Public Const COMPOSE_MAIL_HEADER As String = "Specify SMTP Server name, From Address, To address, Subject, Body of the e-mail message, attachment format and option to attach the report as zip file format."
#End Region
#Region "User Connection Profile Manager"
    Public Const PROFILE_MANAGER As String = "User Connection Profiles"
    Public Const PROFILE_MANAG_DESCRIP As String = "Pelvera NTFS Security Management Suite can store user credential information as user profiles for Directory Servers using Windows Stored User Name and Passwords applet. To add a user profile, click Add. To delete a user profile, click Remove."
    Public Const PROFILE_FOLDER As String = "Settings"
#End Region
#Region "FOREST MANAGER"
    Public Const SELECT_DOMAIN As String = "------SELECT A DOMAIN------"
    Public Const SELECT_FOREST As String = "------SELECT A FOREST------"
    Public Const CONNECTED As String = "Connected"
    Public Const DISCONNECTED As String = "Not Connected"
    Public Const CONNECTION_MANAGER_FILE As String = "ConnectionDetails.xml"
    Public Const FOREST_MANAGER_FILE As String = "ForestConnectionDetails.xml"

    Public Const DOM_ENUMERATION As String = "Computer Enumeration"
    Public Const DOM_ENUM_DECRIP As String = "Select an option for enumerating computers in your domain. In order to automatically enumerate computers in your network, the application may be configured to use either the Computer Browser Service (uses Windows Network APIs) or your Active Directory (queries your AD for Computer Accounts)."
    Public Const APPLICABLE_DESCRIPTION As String = "This option is applicable for enumerating computers in a domain using Active Directory Services."

    Public Const CONNECTION_MAN As String = "Domain/Server Credentials"
    ''' <summary>
    ''' The line continuations join the four literals at compile time into one constant. The
    ''' trailing space in each segment keeps the words at each join apart.
    ''' </summary>
    Public Const CONNECTION_MAN_HEADER As String = "This setting manages the credentials for domain and standalone servers. This credential will be used to view the network " & _
                                                         "shares and retrieve the Active Directory information like user status, group members and membership. The application, " & _
                                                         "by default, uses the currently logged on user context to perform this operation. Click 'Add' button option to add a domain " & _
                                                         "or standalone server by entering a domain or local user credential. Click 'Add domains from forest' option to enumerate domains from a different forest and then supply necessary credential for the selected domain."

    Public Const DOMAIN_NAME As String = "Domain Name"
    Public Const FOREST_NAME As String = "Forest Name"
    Public Const DC_NAME As String = "DC Name"
    ''' <summary>
    ''' Holds "DCName", which differs from DC_NAME only by the missing space. Because string matches
    ''' are exact, the two values are not interchangeable.
    ''' </summary>
    Public Const DC_NAME_TAB As String = "DCName"
    Public Const USER_NAME As String = "User Name"
    Public Const SERVER_NAME As String = "Server Name"
    Public Const PASSWORD_N As String = "Password"
    Public Const IS_LOCAL As String = "IsLocal"
    ''' <summary>
    ''' The value is "IsServer" despite the constant's name, so any match must use this exact text.
    ''' </summary>
    Public Const IS_SERVER_OR_DOMAIN As String = "IsServer"

#Region "SQL Connection"
    Public Const SQL_SERV_HEADER As String = "Database Settings"
    Public Const MDB_DB_HEADER As String = "Database Settings (NTFS Security Manager)"
    Public Const CHANGE_AUDITOR_DESCRIPTION As String = "Enter a SQL server running SQL Server 2005 / 2008 / 2012 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges to connect, create and delete database in the specified SQL server."
    Public Const SQL_SERV_DESCRIPTION As String = "Select an option for storing the application data either in MS Access or SQL server. If you choose SQL server, enter a SQL server running SQL Server 2005 / 2008 / 2012 (Enterprise / Standard / Express) edition and the user credential having sufficient privileges to connect, create and delete database in the specified SQL server."
    Public Const MDB_DB_DESCRIPTION As String = "NTFS Security Manager Module stores its data in MS Access Only."
    Public Const SQLSERVER As String = "SQLServerName"
    Public Const SQLSERVER_USER As String = "SQLUserName"
    Public Const SQLSERVER_ISWINDOWS As String = "SQLISWINDOWS"
#End Region
    Public Const FOREST_SETTINGS_HEADER As String = "Domain Enumeration Manager"
    Public Const FOREST_SETTINGS_DESCRIPTION As String = "Use the Enumeration Manager to manage forest through the application. Click Add to add a new forest. Select a forest in the List to Edit/Delete and Connect to the forest."
    Public Const OPTION_SELECTED As String = "Option Selected"
    Public Const IS_LOGON_CONTEXT As String = "Is LogonContext"
    Public Const IS_CREDENTIAL_SAVED As String = "Is Credential Saved"
    Public Const CONNECTION_STATUS As String = "Connection Status"
    ''' <summary>
    ''' Unlike SETTINGS_FILE_NAME, this file name is mixed case. On Windows file systems the case
    ''' does not change which file is opened.
    ''' </summary>
    Public Const DATABASE_SETTINGS As String = "NTFSAuditorDatabase.xml"

    Public Const DOM_APPLICABLE_DESCRIPTION As String = "This option is applicable for enumerating domains in a forest using Active Directory Service Interfaces."
    Public Const DOMAIN_PROFILE_DB_NAME As String = "DomainProfiles.dat"
    Public Const RESOURCE_NAME_ENVIRONMENT_INFO As String = "EnvironmentInfos"
    Public Const RESOURCE_NAME_EVALUATION_SETTINGS As String = "EvalSettings"
    Public Const DB_NAME_ENUMERATION_DATABASE As String = "NTFSSAMain.lst"
    Public Const DB_NAME_SETTINGS_DATABASE As String = "NTFSSAInfo.src"
    Public Const DB_NAME_TEMP_SCHEDULE_DATABASE As String = "tmpSchduleInfo.ark"
    Public Const DB_NAME_EVAL_SETTINGS_DATABASE As String = "NTFSSAevn.dat"
    Public Const DB_NAME_BUILTIN_REPORTS As String = "NTFSSABR.ark"
    Public Const DisplayModules As String = "Module Listing"
    Public Const DisplayModules_Description As String = "Select an option to show/hide the unlicensed modules in the Pelvera NTFS Security Management Suite, after they reach the license period limit."
#Region "Informational Messages"
    ''' <summary>
    ''' The two vbNewLine pairs put one blank line between the warning and the question. The whole
    ''' expression is a constant, so it is joined at compile time.
    ''' </summary>
    Public Const PERM_REPORT_WARNING_MSG As String = "You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." & vbNewLine & vbNewLine & _
                                                     "Do you wish to proceed?"
    ''' <summary>
    ''' On a Windows Forms control, the leading &amp; marks the next letter as the keyboard access
    ''' key and is not itself drawn. Shown elsewhere, for example in a message box, the &amp;
    ''' appears literally.
    ''' </summary>
    Public Const OPTION_FILES As String = "&Do not display files that have the same permissions as the parent folder"
    Public Const OPTION_FOLDERS As String = "&Do not display folders that have the same permissions as the parent folder"
#End Region
#End Region
#End Region

#Region "enums"
    ''' <summary>
    ''' The members take the implicit values 0 through 8 in declaration order. Inserting a member in
    ''' the middle renumbers every member after it.
    ''' </summary>
    Public Enum ConMGRPropertyEnum
        ConMGRPropertyDomainName
        ConMGRPropertyHostName
        ConMGRPropertyUserName
        ConMGRPropertyPassword
        ConMGRPropertyLoginCanceled
        ConMGRPropertyConnectionID
        ConMGRPropertyConnectionStatus
        ConMGRPropertyLastConnectionError
        ConMGRPropertyLastConnectionErrorDesc
    End Enum

    ''' <summary>
    ''' Because Unknown is -1, a variable of this type left at its default 0 reads as
    ''' ConMGRConnectionStatusNotConnected, not as Unknown.
    ''' </summary>
    Public Enum ConMGRConnectionStatusEnum
        ConMGRConnectionStatusUnknown = -1
        ConMGRConnectionStatusNotConnected = 0
        ConMGRConnectionStatusConnected = 1
        ConMGRConnectionStatusCancelled = 2
    End Enum

    ''' <summary>
    ''' The implicit values are 0, 1 and 2, so a variable left at its default means SCAN_OPTION_ALL.
    ''' </summary>
    Public Enum ScanOptionEnum
        SCAN_OPTION_ALL
        SCAN_OPTION_SELECTED
        SCAN_OPTION_FROM_SCAN_PROFILE
    End Enum

    ''' <summary>
    ''' The values are 0 and 1, and the enum carries no Flags attribute. A default variable
    ''' therefore means SP_FLAG_DONT_CHECK_COMPUTER_EXISTENCE.
    ''' </summary>
    Public Enum ScanProfileFlagsEnum
        SP_FLAG_DONT_CHECK_COMPUTER_EXISTENCE
        SP_FLAG_TEST_COMPUTER_EXISTENCE
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so a variable of this type left at its default 0 matches neither
    ''' member. Code that tests it against the two members finds no match in that case.
    ''' </summary>
    Public Enum ScanProfileCreationDispositionEnum
        spDispositionCreateNew = 1
        spDispositionEditExisting = 2
    End Enum

    ''' <summary>
    ''' spDialogResultCancel is 0, so a result variable that is never set reads as cancel.
    ''' </summary>
    Public Enum ScanProfileDialogResultEnum
        spDialogResultCancel
        spDialogResultApply
    End Enum

    Public Enum ScanProfileDialogStyleEnum
        spDialogStyleApplyCancel
        spDialogStyleOKCancel
        spDialogStyleClose
    End Enum

    ''' <summary>
    ''' spTypeUnknown is 0, so a default variable reads as unknown, and the four real types are 1
    ''' through 4.
    ''' </summary>
    Public Enum ScanProfileTypeEnum
        spTypeUnknown
        spTypeImportedComputerList
        spTypeSelectedComputerList
        spTypeGenericOSFilterWithDomains
        spTypeGenericOSFilterWithoutDomains
    End Enum

    ''' <summary>
    ''' The trailing comments record the implicit values: ToUnicode 0, FromUniCode 1, TOLowerCase 2,
    ''' ToUpperCase 3. They stay correct only while the declaration order is kept.
    ''' </summary>
    Public Enum ConversionEnum
        ToUnicode
        FromUniCode '= 1
        TOLowerCase '2
        ToUpperCase '3
    End Enum

    ''' <summary>
    ''' SourceControlNothing takes 0, and the comments give the implicit 1 and 2 for the tree view
    ''' and grid members.
    ''' </summary>
    Public Enum SourceControlEnum
        SourceControlNothing
        SourceControlTreeView '1
        SourceControlGrid '2
    End Enum

    ''' <summary>
    ''' The commented 0 and 1 are the implicit values. Adding a member above them would shift both.
    ''' </summary>
    Public Enum ReportHostTypeEnum
        ReportHostTypeDomain '0
        ReportHostTypeComputer '1
    End Enum

    Public Enum ReportHostInputOptionEnum
        HostInputOptionFromNetwork '0
        HostInputOptionFromScanProfile '1
    End Enum

    ''' <summary>
    ''' ShowExportDialog is 0, so a default variable selects the export dialog.
    ''' </summary>
    Public Enum ReportViewerShowTypeEnum
        ShowExportDialog
        ShowReportViewWindow
    End Enum

    ''' <summary>
    ''' ObjectTypeUnknown is 0, so folders are 1 and files are 2.
    ''' </summary>
    Public Enum ObjectTypeEnum
        ObjectTypeUnknown
        ObjectTypeFolders
        ObjectTypeFiles
    End Enum

    ''' <summary>
    ''' DialogButtonClose is 0, so a default variable selects the close style.
    ''' </summary>
    Public Enum DialogButtonStyleEnum
        DialogButtonClose
        DialogButtonStart
    End Enum

#End Region
End Module
