' Holds the fixed strings and two enums the analyser code shares: tab captions, resource keys
' paired with readable names, short database identifiers and file names. Because the module is
' Friend, its members are usable unqualified anywhere in this assembly, and as constants their
' values are fixed when compiled.
Imports NTFSAuditorManager
Namespace Global.Analyser
Friend Module AnalyserConstants
    ''' <summary>
    ''' The members take the values 0 and 1 in declaration order, so reordering them changes any
    ''' stored or compared numbers.
    ''' </summary>
    Public Enum AuthenticationMode
        WindowsAuthentication
        SQLAuthentication
    End Enum
    Public Enum DatabaseType
        MDB
        SQL
    End Enum
    Public Const TAB_NAME_MONITOR_INFO As String = "Monitor Info"
    Public Const TAB_NAME_VIDEO_ADAPTER_INFO As String = "Video Adapter Info"
    ''' <summary>
    ''' Each RESOURCE_NAME key below has a matching RESOURCE_DISPLAY_NAME entry further down, keyed
    ''' by the same suffix.
    ''' </summary>
    Public Const RESOURCE_NAME_NETWORK_CONFIGURATION As String = "NetworkConfigurations"
    Public Const RESOURCE_NAME_OS_HOTFIXES As String = "OSInfos"
    Public Const RESOURCE_NAME_PRINTER_INFO As String = "PrinterInfos"
    Public Const RESOURCE_NAME_HARDWARE_INFO As String = "HardwareInfos"
    Public Const RESOURCE_NAME_IE_CONFIGURATION As String = "IEConfigurations"
    Public Const RESOURCE_NAME_DISPLAY_CONFIGURATION As String = "DisplayConfigurations"
    Public Const RESOURCE_NAME_COMPUTER_STATUS_INFO As String = "ComputerStatusInfos"
    Public Const RESOURCE_NAME_ENVIRONMENT_INFO As String = "EnvironmentInfos"
    ''' <summary>
    ''' Environment info has a separate tab caption as well as its resource and display names.
    ''' </summary>
    Public Const TAB_NAME_ENVIRONMENT_INFO As String = "Summary"
    Public Const RESOURCE_NAME_EVALUATION_SETTINGS As String = "EvalSettings"
    Public Const RESOURCE_DISPLAY_NAME_NETWORK_CONFIGURATION As String = "Network Configuration"
    Public Const RESOURCE_DISPLAY_NAME_OS_HOTFIXES As String = "Operating System & Hot Fixes"
    Public Const RESOURCE_DISPLAY_NAME_PRINTER_INFO As String = "Printer Info"
    Public Const RESOURCE_DISPLAY_NAME_HARDWARE_INFO As String = "Hardware Info"
    Public Const RESOURCE_DISPLAY_NAME_IE_CONFIGURATION As String = "Internet Explorer Configuration"
    Public Const RESOURCE_DISPLAY_NAME_DISPLAY_CONFIGURATION As String = "Display Configuration"
    Public Const RESOURCE_DISPLAY_NAME_COMPUTER_STATUS_INFO As String = "Current Status"
    Public Const RESOURCE_DISPLAY_NAME_ENVIRONMENT_INFO As String = "Environment Info"
    Public Const ARCHIVE_COMPARISON As String = "Archive"
    Public Const MAIN_DB As String = "MainDB"
    Public Const INFO_DB As String = "Info"
    Public Const DOM_DB As String = "StandardDom"
    Public Const RES_DB As String = "Resource"
    Public Const BR_DB As String = "BR"
    ''' <summary>
    ''' This holds the same text as INFO_DB, so the two cannot be told apart by value.
    ''' </summary>
    Public Const TEMPSCH_DB As String = "Info"
    Public Const ENUMERATOR_DB As String = "Enumeration"
    Public Const EVAL_DB As String = "Eval"
    Public Const POWER_DB As String = "PowerSearch"
    ''' <summary>
    ''' The dots on both sides allow plain joining, for example "Eval" &amp; DBO &amp; "T" gives
    ''' "Eval.dbo.T".
    ''' </summary>
    Public Const DBO As String = ".dbo."
    Public Const DB_NAME_SETTINGS_DATABASE As String = "NTFSSAInfo.src"
    Public Const POWER_SEARCH As String = "Power Search"
    Public Const POWER_SEARCH_DB As String = "PowerSearch.dat"
    Public Const PERMISSION_MANAGER As String = "Permission Manager"
End Module
End Namespace
