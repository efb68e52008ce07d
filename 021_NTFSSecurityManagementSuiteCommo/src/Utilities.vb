' Groups Win32 networking calls with settings helpers used across the auditor. Net API lookups ask
' NetWkstaGetInfo for level-100 workstation data to learn a machine's NetBIOS domain and computer
' name. When that call is refused with ERROR_ACCESS_DENIED, EstablishSession opens an IPC$
' connection with the supplied credentials and the query is retried once. The settings helpers
' read SQLServerDetails.xml from the Settings folder into a DataSet and copy the first usable row
' into ADConnectionManager's shared properties, taking passwords from ProfileManagment. Smaller
' helpers run scalar queries against SQL Server or an .mdb file, validate e-mail text and flatten
' exception messages.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.IO
Imports System.Text

''' <summary>
''' This class is used for declare utility functions.
''' </summary>
''' <remarks>To handle all utility items of NTFSAuditor- this class is used. Its advantageous to maintain the entire source of this solution. It based on yellow page model.</remarks>
Public Class Utilities

    ''' <summary>
    ''' Passed as the module tag to every WriteToLog call in this class, so log entries can be
    ''' traced back here.
    ''' </summary>
    Private Const MODULE_NAME As String = "NTFSSecurityAuditorCommon.Utilities"
    ''' <summary>
    ''' Sequential layout keeps the fields in the native level-100 order, so Marshal.PtrToStructure
    ''' can read the buffer returned by NetWkstaGetInfo field by field.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure WKSTA_INFO_100
        Public wki100_platform_id As Integer
        ''' <summary>
        ''' Marshalled from a wide-string pointer in the native buffer; the lookup methods return it
        ''' as the NetBIOS computer name.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> Public wki100_computername As String
        ''' <summary>
        ''' Workgroup or domain the machine belongs to; the lookup methods return it as the NetBIOS
        ''' domain name.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> Public wki100_langroup As String
        Public wki100_ver_major As Integer
        Public wki100_ver_minor As Integer
    End Structure

    'Declare the API methods
    Private Declare Unicode Function NetWkstaGetInfo Lib "netapi32.dll" (ByVal servername As String, ByVal level As Integer, ByRef pbuf As IntPtr) As Integer

    ''' <summary>
    ''' Releases buffers allocated by NetWkstaGetInfo and NetGetDCName; each lookup must call it
    ''' once it has finished reading the pointer.
    ''' </summary>
    Private Declare Unicode Function NetApiBufferFree Lib "netapi32.dll" (ByVal pbuf As IntPtr) As Long

    ''' <summary>
    ''' Values mirror the Win32 RESOURCE_* scope constants, so the enum can be stored directly in
    ''' NETRESOURCE.dwScope.
    ''' </summary>
    Public Enum ResourceScope As Integer
        RESOURCE_CONNECTED = 1
        RESOURCE_GLOBALNET = 2
        RESOURCE_REMEMBERED = 3
        RESOURCE_RECENT = 4
        RESOURCE_CONTEXT = 5
    End Enum

    Public Enum ResourceType As Integer
        RESOURCETYPE_ANY = 0
        RESOURCETYPE_DISK = &H1
        RESOURCETYPE_PRINT = &H2
        RESOURCETYPE_RESERVED = &H3
    End Enum

    Public Enum ResourceDisplayType As Integer
        RESOURCEDISPLAYTYPE_GENERIC = 0
        RESOURCEDISPLAYTYPE_DOMAIN = 1
        RESOURCEDISPLAYTYPE_SERVER = 2
        RESOURCEDISPLAYTYPE_SHARE = 3
        RESOURCEDISPLAYTYPE_FILE = 4
        RESOURCEDISPLAYTYPE_GROUP = 5
        RESOURCEDISPLAYTYPE_NETWORK = 6
        RESOURCEDISPLAYTYPE_ROOT = 7
        RESOURCEDISPLAYTYPE_SHAREADMIN = 8
        RESOURCEDISPLAYTYPE_DIRECTORY = 9
        RESOURCEDISPLAYTYPE_TREE = 10
        RESOURCEDISPLAYTYPE_NDSCONTAINER = 11
    End Enum

    Public Enum ResourceUsage As Integer
        RESOURCEUSAGE_CONNECTABLE = 1
        RESOURCEUSAGE_CONTAINER = 2
        RESOURCEUSAGE_NOLOCALDEVICE = 4
        RESOURCEUSAGE_SIBLING = 8
        RESOURCEUSAGE_ATTACHED = &H10
        ''' <summary>
        ''' Combination of the CONNECTABLE, CONTAINER and ATTACHED flags: 1 + 2 + &amp;H10 =
        ''' &amp;H13.
        ''' </summary>
        RESOURCEUSAGE_ALL = &H13
    End Enum

    ''' <summary>
    ''' Stored in LOCALGROUP_MEMBERS_INFO_2.SidUsage to give the account kind of each local group
    ''' member.
    ''' </summary>
    Public Enum SidNameUse As Integer
        User = 1
        Group = 2
        WellKnownGroup = 3
        DeletedAccount = 4
        Unknown = 5
    End Enum

    ''' <summary>
    ''' Field order and types follow the native NETRESOURCE structure used by WNetAddConnection3;
    ''' LPTStr strings take the platform character set.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure NETRESOURCE
        Public dwScope As ResourceScope
        Public dwType As ResourceType
        Public dwDisplayType As ResourceDisplayType
        Public dwUsage As ResourceUsage
        <MarshalAs(UnmanagedType.LPTStr)>
        Public lpLocalName As String
        <MarshalAs(UnmanagedType.LPTStr)>
        Public lpRemoteName As String
        <MarshalAs(UnmanagedType.LPTStr)>
        Public lpComment As String
        <MarshalAs(UnmanagedType.LPTStr)>
        Public pProvider As String
    End Structure

    ''' <summary>
    ''' Sid and DomainAndName are raw pointers into the buffer that NetLocalGroupGetMembers returns,
    ''' so they can only be read while that buffer is still allocated.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure LOCALGROUP_MEMBERS_INFO_2
        Public Sid As IntPtr
        Public SidUsage As SidNameUse
        Public DomainAndName As IntPtr
    End Structure

    ''' <summary>
    ''' Only these two Net API codes get names; GetDCName compares the status against them and
    ''' handles every other code the same way.
    ''' </summary>
    Public Enum NetApiStatus As Integer
        Success = 0
        DCNotFound = 2453
    End Enum

    ''' <summary>
    ''' Returns the Win32 result code directly, with 0 meaning success; password and user name are
    ''' passed as VB by-reference strings, in that order.
    ''' </summary>
    <DllImport("mpr.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function WNetAddConnection3(ByVal hwndOwner As IntPtr,
                                               <MarshalAs(UnmanagedType.Struct)> ByRef lpNetResource As _
                                                        NETRESOURCE,
                                               <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpPassword As _
                                                        String,
                                               <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpUsername As _
                                                        String,
                                               ByVal dwFlags As Integer) As Integer
    End Function

    ''' <summary>
    ''' With fForce False, the cancel fails instead of closing the connection if files on it are
    ''' still open.
    ''' </summary>
    Private Declare Auto Function WNetCancelConnection2 Lib "mpr.dll" (ByVal lpName As String, ByVal dwFlags As Integer, ByVal fForce As Boolean) As Integer

    ''' <summary>
    ''' Level 2 fills an array of LOCALGROUP_MEMBERS_INFO_2 entries; entriesread, totalentries and
    ''' resume_handle let a caller page through large groups over repeated calls.
    ''' </summary>
    Public Declare Unicode Function NetLocalGroupGetMembers Lib "netapi32.dll" (ByVal ServerName As String, ByVal localGroupName As String, ByVal level As Integer, ByRef BufPtr As IntPtr, ByVal prefmaxbufferlen As Integer, ByRef entriesread As Integer, ByRef totalentries As Integer, ByRef resume_handle As Integer) As Integer

    ''' <summary>
    ''' Display strings used to report the state of a Windows service.
    ''' </summary>
    Public Class ServiceStatus
        Public Const SERVICE_STATUS_RUNNING As String = "Running"
        Public Const SERVICE_STATUS_STOPPED As String = "Stopped"
        Public Const SERVICE_STATUS_PAUSED As String = "Paused"
        Public Const SERVICE_STATUS_NOT_EXISTS As String = "Service not found"
    End Class

    ''' <summary>
    ''' On success, BufPtr receives an API-allocated string holding the domain controller name with
    ''' leading backslashes.
    ''' </summary>
    <DllImport("Netapi32.dll", EntryPoint:="NetGetDCName", CharSet:=CharSet.Unicode)>
    Private Shared Function NetGetDCName(ByVal ServerName As String, ByVal DomainName As String, ByRef BufPtr As IntPtr) As Utilities.NetApiStatus
    End Function

#Region "Function to get domain controller name of a child domain"
    ''' <summary>
    ''' Returns the domain controller name without backslashes, or an empty string when the lookup
    ''' fails or throws.
    ''' </summary>
    Public Shared Function GetDCName(ByVal strServername As String, ByVal strDomainname As String) As String
        ' Starts as IntPtr.Zero so the Finally block has a defined value to pass when the API
        ' never filled the pointer.
        Dim int As IntPtr = IntPtr.Zero
        Dim netapistatus As Utilities.NetApiStatus
        Dim strDomainControllerName As String = String.Empty
        Try
            'Calling DLL 
            netapistatus = Utilities.NetGetDCName(strServername, strDomainname, int)

            'Checking the status and setting the controllername
            If netapistatus = NetApiStatus.Success Then
                ' Copies the native string into a managed string, so the buffer can be freed
                ' afterwards without losing the name.
                strDomainControllerName = Marshal.PtrToStringAuto(int)
                'Checking the pattern in Domain controller name
                If strDomainControllerName.StartsWith("\\") Then
                    ' Replace removes every "\\" pair in the string, not only the leading one; for
                    ' example "\\DC1" becomes "DC1".
                    strDomainControllerName = strDomainControllerName.Replace("\\", "").Trim()
                End If
            ElseIf netapistatus = NetApiStatus.DCNotFound Then
                'Error occured
                WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetDCName1")
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetDCName2")
        Finally
            ' Runs on success, failure and exception alike, so the API buffer is released on every
            ' path.
            NetApiBufferFree(int)
        End Try
        Return strDomainControllerName
    End Function
#End Region

#Region "Function to get the DomainName of computer using Net API's"
    ''' <summary>
    ''' This method returns the netbios domain name and computer name
    ''' </summary>
    ''' <param name="ServerName">Computer name which should be used to pull the information</param>
    ''' <param name="UserName">If ServerName belongs to another trusted domain user name an admin credentials.</param>
    ''' <param name="Password">Admin Password of other trusted domain machine </param>
    ''' <param name="DomainName">Returns the netbios domain name to the caller.</param>
    ''' <param name="DCName">Returns the NetBIOS name of the requested computer.</param>
    ''' <returns>True / False - get domain information's status</returns>
    ''' <remarks>This function uses another function to establish session to other machine for accessing the information's</remarks>
    Public Function GetNetBiosName(ByVal ServerName As String, ByRef UserName As String, ByRef Password As String, ByRef DomainName As String, ByRef DCName As String, ByRef ErrorMessage As String) As Boolean
        ' Returns True and fills DomainName and DCName from the level-100 record; otherwise it
        ' returns False and, when the API call itself failed, fills ErrorMessage.
        Dim info As WKSTA_INFO_100
        Dim ptr As IntPtr
        Dim Sts As Integer
        Dim SessionStatus As Integer
        ' Default result, so any path that does not reach the success branch reports False.
        GetNetBiosName = False
        Try
            ptr = IntPtr.Zero
            'Open a session to the local machine
            Sts = NetWkstaGetInfo(ServerName, 100, ptr)

            'Check the errorcode and establish the session.
            If Sts = ERROR_ACCESS_DENIED Then
                ' Opens an IPC$ session with the caller's credentials and retries once;
                ' SessionStatus is not checked, and only the status of the retry decides the
                ' outcome.
                Utilities.EstablishSession(ServerName, UserName, Password, SessionStatus)
                Sts = NetWkstaGetInfo(ServerName, 100, ptr)
            End If

            ' Win32Exception turns the numeric status into the system's message text for both the
            ' caller and the log.
            If Sts <> NERR_Success Then
                Dim win32Ex As Win32Exception
                win32Ex = New Win32Exception(Sts)
                ErrorMessage = win32Ex.Message
                WriteToLog(Err.Number, "Error occurred while binding to the computer: " & ServerName & "-" & win32Ex.Message, MODULE_NAME, "GetNetBiosName")
                win32Ex = Nothing
                GetNetBiosName = False
            ElseIf Sts = NERR_Success Then
                ' PtrToStructure copies the native record, including its strings, into managed
                ' memory before the buffer is freed below.
                info = DirectCast(Marshal.PtrToStructure(ptr, GetType(WKSTA_INFO_100)), WKSTA_INFO_100)
                DomainName = info.wki100_langroup
                DCName = info.wki100_computername
                GetNetBiosName = True
            End If
            info = New WKSTA_INFO_100()

            'Releasing the varables
            If Not IntPtr.Zero.Equals(ptr) Then
                NetApiBufferFree(ptr)
                ptr = IntPtr.Zero
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetNetBiosName")
            GetNetBiosName = False
        End Try
    End Function

    ''' <summary>
    ''' Create new session to connect to the resources in the other computer
    ''' </summary>
    ''' <param name="ServerName"></param>
    ''' <param name="UserName"></param>
    ''' <param name="Passowrd"></param>
    ''' <remarks>Its used to handle the session from NetBiosName function</remarks>
    Public Shared Sub EstablishSession(ByVal ServerName As String, ByVal UserName As String, ByVal Passowrd As String, ByRef lErrorCode As Integer)
        ' lErrorCode receives WNetAddConnection3's result, 0 on success, or -1 if an exception was
        ' thrown while connecting.
        Dim Sts As Integer
        Dim NetR As NETRESOURCE
        Try
            NetR = New NETRESOURCE
            ' The path has the form "\\" & ServerName & "\IPC$"; for example, server FS1 gives
            ' \\FS1\IPC$. Any existing connection to it is cancelled first, and the cancel status
            ' is discarded because Sts is overwritten by the add.
            Dim strResourcePath As String = ""
            'Drive letter not required for connecting IPC$ share
            strResourcePath = "\\" & ServerName & "\IPC$"
            'Cancel the old connection
            Sts = WNetCancelConnection2(strResourcePath, 0, False)
            'Connect to the Remove computer IPC$ share
            NetR.dwScope = ResourceScope.RESOURCE_GLOBALNET
            NetR.dwType = ResourceType.RESOURCETYPE_ANY
            NetR.dwDisplayType = ResourceDisplayType.RESOURCEDISPLAYTYPE_SERVER
            NetR.dwUsage = ResourceUsage.RESOURCEUSAGE_CONNECTABLE
            ' No local device name: IPC$ is connected without mapping a drive letter.
            NetR.lpLocalName = Nothing
            NetR.lpRemoteName = strResourcePath
            NetR.pProvider = Nothing
            ' Passes a zero window handle and zero flags, so the connection is not remembered for
            ' later logons.
            Sts = WNetAddConnection3(0, NetR, Passowrd, UserName, 0)

        Catch ex As Exception
            Sts = -1
        End Try
        lErrorCode = Sts
    End Sub

    ''' <summary>
    ''' Drops the IPC$ connection that EstablishSession opens; lErrorCode gets the cancel result, or
    ''' -1 on exception.
    ''' </summary>
    Private Shared Sub ClearConnection(ByVal ServerName As String, ByRef lErrorCode As Integer)
        Dim Sts As Integer
        Try
            'drive letter not required for connecting IPC$ share
            Dim strResourcePath As String = ""
            strResourcePath = "\\" & ServerName & "\IPC$"
            ' cancel the old connection
            Sts = WNetCancelConnection2(strResourcePath, 0, False)
        Catch ex As Exception
            Sts = -1
        End Try
        lErrorCode = Sts
    End Sub
#End Region

#Region "Get NetBios Domain Name of Computer using System.Diagnostics"
    ''' <summary>
    ''' Returns True only when the level-100 query still fails after the access-denied retry. It
    ''' returns False when the query succeeds, in which case DomainName and DCName are filled, and
    ''' also when an exception occurs.
    ''' </summary>
    Public Shared Function IsSessionRequriredForFileServer(ByVal strComputerName As String, ByRef UserName As String, ByRef Password As String, ByRef DomainName As String, ByRef DCName As String, ByRef ErrorMessage As String) As Boolean
        Dim sessionerror As Integer
        Dim info As WKSTA_INFO_100
        Dim ptr As IntPtr
        Dim retVal As Integer
        Dim Result As Boolean = False
        Try
            ptr = IntPtr.Zero
            ' open a session to the local machine                
            retVal = Utilities.NetWkstaGetInfo(strComputerName, 100, ptr)
            ' check the errorcode and establish the session
            If retVal = ERROR_ACCESS_DENIED Then
                Utilities.EstablishSession(strComputerName, UserName, Password, sessionerror)
                retVal = NetWkstaGetInfo(strComputerName, 100, ptr)
            End If
            If retVal <> NERR_Success Then
                Dim win32Ex As New Win32Exception(retVal)
                ErrorMessage = win32Ex.Message
                ' Log entries from this method carry the tag GetNetBiosName.
                WriteToLog(Err.Number, "Error occurred while binding to the computer: " & strComputerName & "-" & win32Ex.Message, MODULE_NAME, "GetNetBiosName")
                win32Ex = Nothing
                Return True
            ElseIf retVal = NERR_Success Then
                info = DirectCast(Marshal.PtrToStructure(ptr, GetType(WKSTA_INFO_100)), WKSTA_INFO_100)
                DomainName = info.wki100_langroup
                DCName = info.wki100_computername
                Result = False
            End If

        Catch ex As Exception
            Result = False
        End Try
        Return Result
    End Function

#End Region

#Region "NetBiosDomain Name for server having IP Address"
    ''' <summary>
    ''' Returns False when the name is empty or whitespace. Otherwise it resolves the name through
    ''' DNS, pings the first address and then queries the NetBIOS domain under the original name.
    ''' </summary>
    Public Shared Function GetComputerDomainName(strComputerName As String, blnEstablishSession As Boolean, strUserName As String, strPassword As String, ByRef strNetBiosDomainName As String, ByRef varErrorInfo As Object) As Boolean

        Dim hostEntry As System.Net.IPHostEntry = Nothing
        Dim strComputerDomainName As String = Nothing
        Dim strNetBiosCompName As String = Nothing
        Dim blnReturn As Boolean = False

        If Not String.IsNullOrWhiteSpace(strComputerName) Then
            ' GetHostEntry throws for names it cannot resolve; nothing in this method catches
            ' that, so the exception reaches the caller.
            hostEntry = System.Net.Dns.GetHostEntry(strComputerName)
            If Not IsNothing(hostEntry) Then
                ' Expects at least one resolved address. The ping result is discarded, so an
                ' unreachable host still goes on to the Net API lookup.
                PingIPAddress(hostEntry.AddressList(0).ToString)
                blnReturn = GetNetBiosDomainName(strComputerName, strUserName, strPassword, strNetBiosDomainName, blnEstablishSession, varErrorInfo)
            End If
        End If

        Return blnReturn

    End Function
#End Region

#Region "Function to get the DomainName of computer using Net API's"
    ''' <summary>
    ''' Returns True with the domain name, and optionally the computer name, on success. On failure
    ''' it returns False and sets varErrorInfo to a two-element array of code and message.
    ''' </summary>
    Public Shared Function GetNetBiosDomainName(ByVal ServerName As String, ByRef UserName As String, ByRef Password As String,
                                                 ByRef NetBiosDomainName As String, ByVal blnEstablishSession As Boolean,
                                                 ByRef varErrorInfo As Object, Optional ByRef netBiosComputerName As String = Nothing) As Boolean
        Dim info As WKSTA_INFO_100
        Dim ptr As IntPtr
        Dim Sts As Integer
        Dim SessionStatus As Integer
        Dim blnReturn As Boolean = False
        Dim strErrorDesc As String = String.Empty
        Try
            ptr = IntPtr.Zero
            'Open a session to the local machine
            Sts = NetWkstaGetInfo(ServerName, 100, ptr)

            If Sts = ERROR_ACCESS_DENIED Then
                ' When blnEstablishSession is False, an access-denied status is reported as a
                ' failure and no IPC$ session is attempted.
                If blnEstablishSession Then
                    Utilities.EstablishSession(ServerName, UserName, Password, SessionStatus)
                    Sts = NetWkstaGetInfo(ServerName, 100, ptr)
                End If
            End If
            'Check the same condition again

            If Sts <> NERR_Success Then
                Dim win32Ex As Win32Exception
                win32Ex = New System.ComponentModel.Win32Exception(Sts)
                strErrorDesc = win32Ex.Message
                ' New Object(1) {} makes two slots, index 0 holding the numeric status and index 1
                ' the message text.
                varErrorInfo = New Object(1) {}
                varErrorInfo(0) = Sts
                varErrorInfo(1) = strErrorDesc
                WriteToLog(Err.Number, "Error occurred while binding to the computer: " & ServerName & "-" & win32Ex.Message, MODULE_NAME, "GetNetBiosDomainName")
                win32Ex = Nothing
                blnReturn = False
            ElseIf Sts = NERR_Success Then
                info = DirectCast(Marshal.PtrToStructure(ptr, GetType(WKSTA_INFO_100)), WKSTA_INFO_100)
                NetBiosDomainName = info.wki100_langroup
                netBiosComputerName = info.wki100_computername
                blnReturn = True
            End If
            info = New WKSTA_INFO_100()

            ' Runs after every success, whether or not a session was opened; the cancel result
            ' goes into SessionStatus and is not examined.
            If Sts = NERR_Success Then
                Utilities.ClearConnection(ServerName, SessionStatus)
            End If

            'Releasing the varables
            If Not IntPtr.Zero.Equals(ptr) Then
                If Not IsNothing(ptr) Then
                    NetApiBufferFree(ptr)
                End If
                ptr = IntPtr.Zero
            End If

        Catch ex As Exception
            varErrorInfo = New Object(1) {}
            varErrorInfo(0) = Err.Number
            varErrorInfo(1) = Err.Description
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetNetBiosDomainName")
            blnReturn = False
        End Try
        Return blnReturn
    End Function
#End Region

#Region "PING operation"
    ''' <summary>
    ''' Sends one ICMP echo carrying the 11 ASCII bytes of "Data Buffer" with a 120 ms timeout and
    ''' DontFragment set. Returns True only on IPStatus.Success; exceptions are logged and give
    ''' False.
    ''' </summary>
    Public Shared Function PingIPAddress(ByVal strIpAddress As String) As Boolean
        Dim Ping As System.Net.NetworkInformation.PingOptions
        Dim iPing As System.Net.NetworkInformation.Ping
        Dim PingReply As System.Net.NetworkInformation.PingReply
        Dim buffer As Byte()
        Dim blnReturn As Boolean = False
        iPing = New System.Net.NetworkInformation.Ping()
        Ping = New System.Net.NetworkInformation.PingOptions()
        buffer = System.Text.Encoding.ASCII.GetBytes("Data Buffer")

        'Ping the host with a timeout of 120 milliseconds
        Try
            Ping.DontFragment = True
            PingReply = iPing.Send(strIpAddress, 120, buffer, Ping)

            If PingReply.Status = System.Net.NetworkInformation.IPStatus.Success Then
                blnReturn = True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "PingIPAddress")
        End Try
        Return blnReturn
    End Function

#End Region

#Region "NetBIOS domain name Look up using IP"
    ''' <summary>
    ''' Uses the IP address itself as the server name, with empty credentials and session setup
    ''' disabled, so an access-denied host simply returns False.
    ''' </summary>
    Public Function LookupIPAddress(ByVal strIPaddress As String, ByVal blnEstablishSession As Boolean,
                                    ByRef strNetbiosDomainName As String, ByRef strNETBIOSComputerName As String, ByRef VarerrInfo As Object) As Boolean
        Dim strUsername As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim strComputerName As String = String.Empty
        LookupIPAddress = False
        Try
            ' The ping result is ignored, so the lookup runs even when the host does not answer.
            PingIPAddress(strIPaddress)
            If Utilities.GetNetBiosDomainName(strIPaddress, strUsername, strPassword, strNetbiosDomainName, False, VarerrInfo, strNETBIOSComputerName) Then
                LookupIPAddress = True
            Else
                LookupIPAddress = False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LookupIPAddress")
            VarerrInfo = New Object(1) {}
            VarerrInfo(0) = Err.Number
            VarerrInfo(1) = Err.Description
        End Try
    End Function
#End Region

#Region "Checking DataBase Settings XML file is available or not"
    ''' <summary>
    ''' Makes sure the Settings folder and SQLServerDetails.xml exist, then loads the database
    ''' settings into ADConnectionManager. Returns True on success; an exception is logged and
    ''' leaves the Function's default value of False.
    ''' </summary>
    Public Shared Function IsDataBaseSettingsAvailable() As Boolean
        Dim strAuthenticationMode As String
        Try
            If Not Directory.Exists(CurrentPath("Settings", True)) Then
                MkDir(CurrentPath("Settings", True))
            End If
            If Not File.Exists(Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml")) Then
                ' A missing file is created with the "MDB" backend and the enumeration and filter
                ' values currently held by ADConnectionManager.
                Call CheckandCreateDatabaseSettings(Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml"), "MDB", True, "", "", ADConnectionManager.EnumerationMode, False, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, "ShowAll", ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)
            End If
            Dim IsSQLDatabase As Boolean = False
            Dim IsMultipleDB As Boolean = False
            Dim SQLServerName As String
            Dim SqlServerUser As String

            ' The current values are preloaded because FindDatabaseSettings assigns its ByRef
            ' arguments only when a row matches, so they survive a file with no usable row.
            SQLServerName = ADConnectionManager.SQLServerName
            SqlServerUser = ADConnectionManager.SQLServerUserName
            strAuthenticationMode = FindDatabaseSettings(Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml"), IsSQLDatabase, SQLServerName, SqlServerUser, IsMultipleDB)

            ADConnectionManager.SQLServerUserName = SqlServerUser
            ADConnectionManager.SQLServerName = SQLServerName

            ' Exactly "MDB" selects Access. Any other value selects SQL Server, and that includes
            ' the empty result returned when no row matched.
            If strAuthenticationMode = "MDB" Then
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
            Else
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            End If
            ' IsMultipleDB comes from the IsSingleDatabaseSupported column, or is True when the
            ' table lacks that column.
            If IsMultipleDB Then
                ADConnectionManager.SQLDatabaseCreation = SQLDatabaseCreation.MultipleDB
            Else
                ADConnectionManager.SQLDatabaseCreation = SQLDatabaseCreation.SingleDB
            End If

            ' IsSQLDatabase holds the Iswindows column. False means SQL authentication, and the
            ' password is then fetched from the stored profile for the configured user.
            If Not IsSQLDatabase Then
                ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication
                ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(ADConnectionManager.SQLServerUserName)
            Else
                ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If Not IsSQLDatabase Then
                    ' Or evaluates all three tests. A SQL Server backend using SQL authentication
                    ' with no server, user or password marks the run as a first-time load.
                    If String.IsNullOrEmpty(ADConnectionManager.SQLServerName) Or String.IsNullOrEmpty(ADConnectionManager.SQLServerUserName) Or String.IsNullOrEmpty(ADConnectionManager.SQLServerUserPassword) Then
                        IsFirstTimeLoad = True
                    End If
                End If
            End If
            ' Reads the file a second time to pull EnumMode into
            ' ADConnectionManager.EnumerationMode.
            FindEnumSettings(Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml"), ADConnectionManager.EnumerationMode)
            Return True
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "IsDataBaseSettingsAvailable")
        End Try
    End Function
#End Region

#Region "Finding Databasename from Sql serverdetails.xml file"
    ''' <summary>
    ''' Reads the "Database Details" table and uses only the first row with a DATABASE value, since
    ''' both branches exit the loop. Returns that value, or an empty string when the file, table or
    ''' row is missing or an error occurs.
    ''' </summary>
    Public Shared Function FindDatabaseSettings(ByVal FilePath As String, ByRef blnIsWindows As Boolean, ByRef strSQLServerName As String, ByRef strSQlServerUserName As String, ByRef IsMUltipleDb As Boolean) As String
        Dim strAuthenticationMode As String = String.Empty
        Dim mydata As New DataSet("DATABASEPROFILE")
        Try
            If File.Exists(FilePath) Then
                mydata.ReadXml(FilePath)
                If mydata.Tables.Count > 0 Then
                    Dim SQlDrow As DataRow()
                    ' If the DataSet has no table named "Database Details", this throws, and the
                    ' Catch logs it and returns the empty default.
                    SQlDrow = mydata.Tables("Database Details").Select("[DATABASE]<>" & Quotes(""))
                    For Each drow As DataRow In SQlDrow
                        strAuthenticationMode = drow("DATABASE").ToString()
                        ' CBool throws on text that is not a Boolean; fields assigned before the
                        ' failure keep their new values.
                        blnIsWindows = CBool(drow("Iswindows").ToString())
                        strSQLServerName = drow("SQLServerName").ToString()
                        strSQlServerUserName = drow("SQLServerUserName").ToString()
                        ' A column count above five is taken to mean the IsSingleDatabaseSupported
                        ' column exists. With five or fewer columns, IsMUltipleDb defaults to
                        ' True.
                        If mydata.Tables("Database Details").Columns.Count > 5 Then
                            IsMUltipleDb = CBool(drow("IsSingleDatabaseSupported").ToString())
                            Exit For
                        Else
                            IsMUltipleDb = True
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindDatabase")
        End Try
        Return strAuthenticationMode
    End Function
#End Region

#Region "Find Enum Settings from SqlServerDetails.xml"
    ''' <summary>
    ''' Copies EnumMode from the first row with a DATABASE value and returns True only when such a
    ''' row exists; otherwise EnumMode is left unchanged.
    ''' </summary>
    Public Shared Function FindEnumSettings(ByVal FilePath As String, ByRef EnumMode As Integer) As Boolean
        Dim strAuthenticationMode As String = String.Empty
        Dim mydata As New DataSet("DATABASEPROFILE")
        Dim blnEunmModeFInd As Boolean = False
        Try
            If File.Exists(FilePath) Then
                mydata.ReadXml(FilePath)
                If mydata.Tables.Count > 0 Then
                    Dim SQlDrow As DataRow()
                    SQlDrow = mydata.Tables("Database Details").Select("[DATABASE]<>" & Quotes(""))
                    For Each drow As DataRow In SQlDrow
                        strAuthenticationMode = drow("DATABASE").ToString()
                        ' Implicit conversion from the cell's Object value; text that is not
                        ' numeric throws, and the exception is logged, giving False.
                        EnumMode = drow("EnumMode")
                        blnEunmModeFInd = True
                        Exit For
                    Next
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindEnumMode")
        End Try
        Return blnEunmModeFInd
    End Function
#End Region

#Region "Reading the Sql server name from the sqlserver details xml"

    ''' <summary>
    ''' Reads server name, authentication mode, single-database flag and, for SQL authentication,
    ''' user and password. Returns True whenever the table has rows, even if none has a server name.
    ''' </summary>
    Public Shared Function GetSQLServerSettingsFromXML(ByRef SQLServerName As String, ByRef AuthenticationMode As AuthenticationMode, ByRef UserName As String, ByRef Password As String, ByRef IsSingleDBSupported As Boolean) As Boolean

        Dim dsSQLServer As New DataSet("SQLPROFILE")
        Dim dtSqlDetails As New DataTable("Database Details")
        Dim blnIswindowsAuthentication As Boolean = True
        Dim SQlDrow() As DataRow = Nothing
        Dim blnReturnvalue As Boolean = False

        Try
            Dim sqlSettingsPath As String = Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml")
            If File.Exists(sqlSettingsPath) Then

                dsSQLServer.ReadXml(sqlSettingsPath)
                dtSqlDetails = dsSQLServer.Tables("Database Details")

                If Not dtSqlDetails Is Nothing Then
                    If dtSqlDetails.Rows.Count > 0 Then
                        ' The loop has no Exit For, so when several rows have a server name, the
                        ' last one wins.
                        SQlDrow = dtSqlDetails.Select("[SQLServerName]<>''")
                        For Each drow As DataRow In SQlDrow
                            SQLServerName = drow("SQLServerName").ToString()
                            blnIswindowsAuthentication = CBool(drow("Iswindows").ToString())
                            ' A file without the IsSingleDatabaseSupported column makes this
                            ' lookup throw, so the method logs the error and returns False.
                            IsSingleDBSupported = CBool(drow("IsSingleDatabaseSupported").ToString())
                            If blnIswindowsAuthentication Then
                                AuthenticationMode = mGlob.AuthenticationMode.WindowsAuthentication
                            Else
                                AuthenticationMode = mGlob.AuthenticationMode.SQLAuthentication
                                UserName = drow("SQLServerUserName").ToString()
                                ' Without a stored profile, Password keeps the caller's value and
                                ' the problem is only logged, under the tag OpenConnection.
                                If ProfileManagment.IsProfileExists(UserName) Then
                                    Dim NW As System.Net.NetworkCredential
                                    NW = ProfileManagment.GetNetworkCredential(UserName)
                                    Password = NW.Password
                                    NW = Nothing
                                Else
                                    WriteToLog(Err.Number, "Stored profile for the username '" & UserName & "' not available.", MODULE_NAME, "OpenConnection")
                                End If
                            End If
                        Next
                        blnReturnvalue = True
                    End If
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "GetSQLServerSettingsFromXML")
        Finally
            ' Set in Finally so the result is assigned on both the normal and the exception path.
            GetSQLServerSettingsFromXML = blnReturnvalue
            If Not dtSqlDetails Is Nothing Then
                dtSqlDetails.Dispose()
                dsSQLServer.Dispose()
            End If
            SQlDrow = Nothing
        End Try
    End Function
#End Region

#Region "Checking the SQL database for provided"
    ''' <summary>
    ''' This method is used to check existence of database in the sql server  machine. 
    ''' </summary>
    ''' <param name="strDBname"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SQLDatabaseExistence(strDBname) As Boolean
        ' Counts matching rows in sys.databases through a connection to master, passing the name
        ' as a parameter rather than building it into the SQL text. Returns False when the backend
        ' is not SQL Server or the connection cannot be opened.
        Dim blnDBExistence As Boolean = False
        Dim objcn As New SqlClient.SqlConnection
        Dim SQLQuery As String = String.Empty
        Dim objCmd As Object = Nothing
        Dim intackCount As Integer = 0
        Dim strInfo As String = String.Empty
        Dim blnCheckSQL As Boolean = False
        Dim strError As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                SQLQuery = "Select count(*) from sys.databases where name= @DBName"
                If OpenSQLConnection(objcn, "Master") Then
                    objCmd = New SqlClient.SqlCommand(SQLQuery, objcn)
                    objCmd.Parameters.AddWithValue("@DBName", Convert.ToString(strDBname))
                    ' Return inside Try still runs the Finally block, so the connection is closed
                    ' on every path.
                    intackCount = objCmd.ExecuteScalar
                    If intackCount > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckSQLExistence")
            CloseSQLConnection(objcn, False)
        Finally
            CloseSQLConnection(objcn, False)
            objcn = Nothing
            objCmd = Nothing
        End Try
    End Function
#End Region

#Region "Check whether SQL server settings xml is available and the SQL Server Name is stored there or not"
    ''' <summary>
    ''' True only when a server name is stored and either Windows authentication is used or SQL
    ''' authentication comes with a non-empty password. Every other case falls through to
    ''' blnAvailable, which is never assigned, so it returns False.
    ''' </summary>
    Public Shared Function IsSQLServerSettingsAvailable() As Boolean
        Dim AuthenticationMode As AuthenticationMode
        Dim IsSingleDBSupported As Boolean
        Dim SQLServerName As String
        Dim blnAvailable As Boolean
        Dim UserName As String
        Dim Password As String

        SQLServerName = ""
        UserName = ""
        Password = ""
        If GetSQLServerSettingsFromXML(SQLServerName, AuthenticationMode, UserName, Password, IsSingleDBSupported) Then
            If Not String.IsNullOrEmpty(SQLServerName) Then
                If AuthenticationMode = mGlob.AuthenticationMode.WindowsAuthentication Then
                    'Nothing to do.
                    Return True
                ElseIf AuthenticationMode = mGlob.AuthenticationMode.SQLAuthentication Then
                    If Not String.IsNullOrEmpty(Password) Then
                        Return True
                    End If
                Else
                    Return False
                End If
            End If

        End If
        Return blnAvailable
    End Function
#End Region

#Region "Email ID Validation test"
    ''' <summary>
    ''' This method validates the email id.
    ''' </summary>
    ''' <param name="EmailID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsValidEmailID(ByVal EmailID As String) As Boolean
        ' Null or empty input skips validation and returns the Function's default value of False;
        ' other text is checked by RegexUtilities.IsValidEmail.
        Dim objRegularExpression As RegexUtilities
        If Not String.IsNullOrEmpty(EmailID) Then
            objRegularExpression = New RegexUtilities()
            Return objRegularExpression.IsValidEmail(EmailID)
        End If
    End Function

#End Region

#Region "Reading Email alert settings from the XML file"
    ''' <summary>
    ''' Deserializes the alert list from EventLogAlertSettings.xml and fills in passwords and alert
    ''' flags. Returns Nothing when the file is missing, the list is empty or an error occurs.
    ''' </summary>
    Public Shared Function GetEmailAlertSettingsFromXML() As List(Of Channel.ListenerMissionSettings)
        Dim lstListenerMissionSettings As List(Of Channel.ListenerMissionSettings) = Nothing
        Dim filePath As String
        Dim oXmlSerialize As System.Xml.Serialization.XmlSerializer
        Try

            filePath = Path.Combine(CurrentPath("Settings", True), "EventLogAlertSettings.xml")

            If System.IO.File.Exists(filePath) Then
                Using stream As New System.IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read)
                    oXmlSerialize = Nothing
                    oXmlSerialize = New System.Xml.Serialization.XmlSerializer(GetType(List(Of Channel.ListenerMissionSettings)))
                    lstListenerMissionSettings = CType(oXmlSerialize.Deserialize(stream), List(Of Channel.ListenerMissionSettings))
                    stream.Close()
                End Using

                If Not lstListenerMissionSettings Is Nothing AndAlso lstListenerMissionSettings.Count > 0 Then
                    For ilmCount As Integer = 0 To lstListenerMissionSettings.Count - 1
                        With lstListenerMissionSettings.Item(ilmCount)
                            ' Each Password is replaced by the vault value for the entry's
                            ' UserName, which is an empty string when no profile is found.
                            .Password = GetPassWordFromVault(lstListenerMissionSettings.Item(ilmCount).UserName)
                            For idxEvLogINfo As Integer = 0 To .EventIDInfo.Count - 1
                                ' Every event entry gets IsEnhanceADChange set; IsAlertChanges is
                                ' also set only for entries with a non-empty Sender.
                                If .EventIDInfo.Item(idxEvLogINfo).Sender = "" Then
                                    .EventIDInfo.Item(idxEvLogINfo).IsEnhanceADChange = True
                                Else
                                    .EventIDInfo.Item(idxEvLogINfo).IsEnhanceADChange = True
                                    .EventIDInfo.Item(idxEvLogINfo).IsAlertChanges = True
                                End If
                            Next
                        End With
                    Next
                    Return lstListenerMissionSettings
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "GetEmailAlertSettingsFromXML")
        End Try
    End Function
#End Region

#Region "Reading password from the credential Vault"
    ''' <summary>
    ''' Get the password for the specified user name from the credential vault.
    ''' </summary>
    ''' <param name="UserName">User name for searching the value in the credential vault</param>
    ''' <returns>Returns the value if the value presents in the vault else returns an empty string</returns>
    ''' <remarks></remarks>
    Public Shared Function GetPassWordFromVault(ByVal UserName As String) As String
        ' Returns the stored password, or an empty string for an empty user name, a missing
        ' profile, a Nothing credential, an empty password or an exception.
        Try
            If Not String.IsNullOrEmpty(UserName) Then
                If ProfileManagment.IsProfileExists(UserName) Then
                    Dim NW As System.Net.NetworkCredential
                    NW = ProfileManagment.GetNetworkCredential(UserName)
                    ' Exit Try leaves the block and reaches the final Return, so a Nothing
                    ' credential also yields an empty string.
                    If NW Is Nothing Then Exit Try
                    If Not String.IsNullOrEmpty(NW.Password) Then
                        Return NW.Password
                    Else
                        WriteToLog(Err.Number, String.Format("User name - '{0}' returned empty password from vault", UserName), MODULE_NAME, "GetPassWordFromVault")
                        Return String.Empty
                    End If
                Else
                    WriteToLog(Err.Number, String.Format("User name - '{0}' does not exists", UserName), MODULE_NAME, "GetPassWordFromVault")
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "GetPassWordFromVault")
        End Try
        Return String.Empty
    End Function
#End Region

#Region "Getting Counting value from the table"
    ''' <summary>
    ''' The caller supplies and owns the connection, which must already be open. Returns the first
    ''' column of the first row, or Nothing on error; callingFunction is prefixed to the log tag.
    ''' </summary>
    Public Overloads Shared Function GetSingleValueFromTable(ByVal SQLQuery As String, ByRef objcn As SqlClient.SqlConnection, Optional ByVal callingFunction As String = Nothing) As Object
        Dim objCmd As SqlClient.SqlCommand = Nothing
        Try
            objCmd = New SqlClient.SqlCommand(SQLQuery, objcn)
            Return objCmd.ExecuteScalar
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, callingFunction & " - " & "GetSingleValueFromTable")
        Finally
            If Not objCmd Is Nothing Then
                objCmd.Dispose()
            End If
        End Try
        Return Nothing
    End Function
#End Region

#Region "Getting Total count value from the table for MDB file"
    ''' <summary>
    ''' Opens a Jet 4.0 OLE DB connection to the .mdb file and returns the scalar result, 0 if the
    ''' connection is not open, or Nothing after a logged exception. The Jet 4.0 provider is
    ''' available only to 32-bit processes.
    ''' </summary>
    Public Shared Function GetTotalCountFromTable(ByVal strQuery As String, ByVal MDBPath As String)
        Dim objcmd As OleDb.OleDbCommand = Nothing
        Dim objCount As Object
        Dim objcn As OleDb.OleDbConnection = Nothing
        Try
            objcn = New OleDb.OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & MDBPath)
            objcn.Open()
            If objcn.State = ConnectionState.Open Then
                objcmd = New OleDb.OleDbCommand(strQuery, objcn)
                objCount = objcmd.ExecuteScalar
                Return objCount
            Else
                Return 0
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "GetTotalCountFromTable")
        End Try
    End Function

#End Region

#Region "Getting Exception detail message"
    ''' <summary>
    ''' Display the exception.
    ''' </summary>
    ''' <param name="OccuredExcepton"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDetailedTextForException(ByVal OccuredExcepton As Exception) As String
        ' Joins the exception's message with the message of its direct inner exception, with no
        ' separator. For example, "Failed." and "Timeout." become "Failed.Timeout."; deeper inner
        ' exceptions are not included.
        Dim strbuilder As New StringBuilder()
        strbuilder.Append(OccuredExcepton.Message)
        If OccuredExcepton.InnerException IsNot Nothing Then
            strbuilder.Append(OccuredExcepton.InnerException.Message)
        End If
        Return strbuilder.ToString()
    End Function

#End Region

End Class
