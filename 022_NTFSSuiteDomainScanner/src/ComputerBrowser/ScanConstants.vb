' Declares shared constants and enumerations for the computer-browser scanning code: message
' captions, file names for saved profiles and host lists, short key strings, operating-system
' filter flags, report status codes and cursor, lock and execute option values. Nothing here runs
' on its own. Module members are reachable unqualified from code that imports the namespace. The
' processing dialog writes DB_REPORT_STATUS_CANCELLED into its hidden text box to signal a
' cancelled collection.
Imports Microsoft.VisualBasic.Compatibility
Imports Pelvera.NTFSSuite.Common
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Security.Permissions
Imports System.Data.Common
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime
Imports System
Imports System.Reflection
Namespace ComputerBrowser
Module ScanConstants

    ''' <summary>
    ''' Public module field, so every caller shares one value; nothing in this module assigns it, so
    ''' it stays Nothing until other code sets it.
    ''' </summary>
    Public gstrAppPath As String
    Public Const MsgBoxCaption As String = "Scan Profile (Computers)"

    Public Const PRODUCT_SHORT_NAME As String = "Pelvera NTFS Security Management Suite"
    Public Const DOM_CAPTION As String = "Domain Profile"
    ''' <summary>
    ''' Short flags that record whether a profile was edited: 1 for changed, 0 for unchanged.
    ''' </summary>
    Public Const FLAG_PROFILE_CHANGED As Short = 1
    Public Const FLAG_PROFILE_UNCHANGED As Short = 0
    ''' <summary>
    ''' Marks a host-info handle that does not refer to anything.
    ''' </summary>
    Public Const INVALID_HOSTINFO_HANDLE_VALUE As Short = -1
    Public Const ENTERPRISE_PROFILE_DB_NAME As String = "SavedProfiles.dat"
    Public Const ENTERPRISE_PROFILE_HOSTS_DB_NAME As String = "Hosts.lst"

    Public Const NTFS_AUDITOR As String = "PelveraNTFSSecurityManagementSuite"
    Public Const SAVED_PROFILES As String = "SAVEDPROF"
    Public Const SAVED_HOST As String = "SAVEDHOST"
    Public Const SCANPROF_COMPUTER As String = "SCPRCOMP"
    Public Const SCANPROF_USER As String = "SCPRUSER"
    Public Const SCANPROF_DOMAIN As String = "SCPRDOMAIN"
    Public Const SCANPROF_SHARE As String = "SCPRSHARE"

    Public Const ENUMERATOR_DB As String = "Enumeration"

    ''' <summary>
    ''' Each OS type after ALL is a distinct power of two, so several can be combined with Or and
    ''' tested with And. For example, 4 Or 32 gives 36, selecting 2000 Server and 2003 Server, and
    ''' 36 And 8 gives 0. OS_TYPE_ALL is 0, so it cannot be tested with And and must be compared
    ''' directly. The type is Short, whose largest value is 32767, so one more bit (16384) still
    ''' fits and the next would overflow.
    ''' </summary>
    Public Const OS_TYPE_ALL As Short = 0
    Public Const OS_TYPE_WINDOWS_NT_SERVER As Short = 1
    Public Const OS_TYPE_WINDOWS_NT_WORKSTATION As Short = 2
    Public Const OS_TYPE_WINDOWS_2000_SERVER As Short = 4
    Public Const OS_TYPE_WINDOWS_2000_PROFESSIONAL As Short = 8
    Public Const OS_TYPE_WINDOWS_XP_PROFESSIONAL As Short = 16
    Public Const OS_TYPE_WINDOWS_2003_SERVER As Short = 32
    Public Const OS_TYPE_WINDOWS_VISTA As Short = 64
    Public Const OS_TYPE_WINDOWS_2008_SERVER As Short = 128
    Public Const OS_TYPE_WINDOWS_7_ENTERPRISE As Short = 256
    Public Const OS_TYPE_WINDOWS_2008_R2 As Short = 512
    Public Const OS_TYPE_WINDOWS_8 As Short = 1024
    Public Const OS_TYPE_WINDOWS_2012 As Short = 2048
    Public Const OS_TYPE_WINDOWS_8_1 As Short = 4096
    Public Const OS_TYPE_WINDOWS_2012_R2 As Short = 8192

    ''' <summary>
    ''' Single-letter status codes; the processing dialog writes the cancelled code into its hidden
    ''' text box when Cancel is clicked.
    ''' </summary>
    Public Const DB_REPORT_STATUS_COLLECTED As String = "D"
    Public Const DB_REPORT_STATUS_CANCELLED As String = "C"
    ''' <summary>
    ''' Same value, 128, as ADO's adExecuteNoRecords option for commands that return no rows.
    ''' </summary>
    Public Const adExecuteNoRecords As Short = &H80S

    Public Const REPORT_FIELD_LEN As Short = 90


    Public Enum ConMGRConnectionStatusEnum
        ConMGRConnectionStatusUnknown = -1
        ConMGRConnectionStatusNotConnected = 0
        ConMGRConnectionStatusConnected = 1
    End Enum

    Public Enum ConMGRPropertyEnum
        ConMGRPropertyDomainName = 0
        ConMGRPropertyHostName = 1
        ConMGRPropertyUserName = 2
        ConMGRPropertyPassword = 3
        ConMGRPropertyLoginCanceled = 4
        ConMGRPropertyConnectionID = 5
        ConMGRPropertyConnectionStatus = 6
    End Enum

    Public Enum ScanProfileAdditionalInfoTypeEnum
        SP_ADDL_INFO_UNSPECIFIED = 0
        SP_ADDL_INFO_IPADDRESS = 1
    End Enum

    Public Enum ImportDataSourceEnum
        ImportDataSourceUnspecified = -1
        ImportDataFromDatabase = 0
        ImportDataFromTextFile = 1
    End Enum

    ''' <summary>
    ''' These three enums carry the same numbers as the ADO enums of the same names, so their values
    ''' can be passed straight to ADO connection and recordset settings.
    ''' </summary>
    Public Enum CursorLocationEnum
        adUseNone = 1
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

End Module
End Namespace
