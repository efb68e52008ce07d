' Shared helpers that read an installer state value, log errors to a file and to report databases,
' record report status rows, create a Jet database, delete table rows, and open and close ADO, OLE
' DB and SqlClient connections. The connection routines form a chain: a host may be pinged through
' local WMI, then bound over WMI or its domain reached over LDAP, and on an access failure the
' user is prompted for credentials kept in a connection manager keyed by domain name. Status
' writers choose between Access and SQL Server by reading ADConnectionManager.BackEndDatabase on
' every call.
Option Strict Off
Option Explicit On
Imports NTFSAuditorDataCom
Imports System.Runtime.InteropServices
Imports Pelvera.NTFSSecurityManagementSuite.Common.NTFSSecurityManagementSuiteCommon
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.DirectoryServices.ActiveDirectory
Imports System.DirectoryServices
Imports System.Windows.Forms
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace Global.NTFSAuditorDataComFunctions
''' <summary>
''' Being a Module, its Public and Friend members are callable from the rest of the project without
''' a qualifier, and its fields exist once per process, so a value such as
''' strUserNameCollectedDomains is shared by every caller.
''' </summary>
Module mFunctions
#Region "TYPES AND ENUMS"
    ''' <summary>
    ''' Each member is a distinct power of two, so values combine with Or and are tested with And;
    ''' for example Server Or SQLServer = 2 + 4 = 6, and (6 And DomainController) is 0, so that mask
    ''' does not include DomainController. The bit positions follow the server-type flags of the
    ''' NetServerEnum API declared below, whose servertype argument and the sv101_type field of
    ''' SERVER_INFO_101 carry the same kind of mask.
    ''' </summary>
    <FlagsAttribute>
    Public Enum ServerTypes
        Workstation = 1
        Server = 2
        SQLServer = 4
        DomainController = 8
        BackupDomainController = 16
        TimeSource = 32
        AppleFileProtocolServer = 64
        NovellServer = 128
        DomainMember = 256
        PrintServer = 512
        DialinServer = 1024
        UnixOrXenix = 2048
        NT_2K_XP = 4096
        WinForWorkgroups = 8192
        ServerFilePrintForNetware = 16384
        ServerNT = 32768
        PotentialBrowser = 65536
        BackupBrowser = 131072
        MasterBrowser = 262144
        DomainMaster = 524288
        ServerOSF = 1048576
        ServerVMS = 2097152
        Windows95OrHigher = 4194304
        DFSRoot = 8388608
        ClusterNode = 16777216
        TerminalServer = 33554432
        ''' <summary>
        ''' The highest flag is 2^26, and all 27 flags together sum to 2^27 - 1 = 134217727, which
        ''' still fits in a positive Integer, so a mask holding every flag does not overflow the
        ''' enum's underlying type.
        ''' </summary>
        ClusterVirtualServer = 67108864
    End Enum
#End Region
#Region "MODULE VARIABLES "
    ''' <summary>
    ''' Passed as the module argument of every WriteToLog call in this module so those log entries
    ''' can be traced back here; WriteToLogFile instead writes whatever module name its caller
    ''' supplies.
    ''' </summary>
    Private Const mstrModuleName As String = "DataCom-mFunctions"
    ' To check whether Backend database is SQL or Access.
    Private mIsADBASQL As Boolean
    Private mstrInstallationPath As String
    Public strUserNameCollectedDomains As String

#End Region
#Region "CONSTANTS"
    Public Const POWER_SEARCH_ALLOW As String = "Allow"
    Public Const POWER_SEARCH_DENY As String = "Deny"
    ''' <summary>
    ''' The NI variants hold the same text as POWER_SEARCH_ALLOW and POWER_SEARCH_DENY, so a
    ''' comparison against either constant of a pair gives the same result.
    ''' </summary>
    Public Const POWER_SEARCH_ALLOWNI As String = "Allow"
    Public Const POWER_SEARCH_DENYNI As String = "Deny"
#End Region
#Region "API METHODS "

    ''' <summary>
    ''' Returns nonzero on success. Passing a window handle freezes drawing of that window and
    ''' passing 0 releases the lock; only one window can be locked at a time, so each lock needs a
    ''' matching call with 0.
    ''' </summary>
    Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer

    ''' <summary>
    ''' Auto marshals strings as Unicode on NT-based Windows, which matches the LPTStr fields of
    ''' SERVER_INFO_101. On return resultbuf points at an unmanaged array of readentries records of
    ''' the requested level, and totalentries reports how many exist in all; at level 101 each
    ''' record has the SERVER_INFO_101 layout, and servertype is a mask built from ServerTypes.
    ''' </summary>
    Declare Auto Function NetServerEnum Lib "Netapi32" (ByVal servername As String, ByVal level As Integer, ByRef resultbuf As IntPtr, ByVal maxlen As Integer, ByRef readentries As Integer, ByRef totalentries As Integer, ByVal servertype As Integer, ByRef domainname As String, ByVal resukltptr As IntPtr) As Integer

    ''' <summary>
    ''' Ansi marshals servername as a single-byte string; resultbuf receives a pointer to an
    ''' unmanaged record whose layout depends on the level requested.
    ''' </summary>
    Declare Ansi Function NetServerGetInfo Lib "Netapi32" (ByVal servername As String, ByVal level As Integer, ByRef resultbuf As IntPtr) As Integer

    ''' <summary>
    ''' Sequential layout keeps the fields in declaration order with native alignment, so a record
    ''' can be read with Marshal.PtrToStructure. A record is 24 bytes in a 32-bit process (six
    ''' 4-byte fields) and 40 bytes in a 64-bit process (4 + 4 padding + 8 + 4 + 4 + 4 + 4 padding +
    ''' 8), so walking an array returned by NetServerEnum must step by Marshal.SizeOf of this type,
    ''' not by a fixed size.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure SERVER_INFO_101
        Public sv101_platform_id As Integer
        <MarshalAs(UnmanagedType.LPTStr)> Public sv101_name As String
        Public sv101_version_major As Integer
        Public sv101_version_minor As Integer
        ''' <summary>
        ''' Holds the same kind of bit mask as ServerTypes; for example 4099 splits into 4096 + 2 +
        ''' 1, which is NT_2K_XP, Server and Workstation together.
        ''' </summary>
        Public sv101_type As Integer
        <MarshalAs(UnmanagedType.LPTStr)> Public sv101_comment As String
    End Structure

    ''' <summary>
    ''' A VB Structure defaults to sequential layout, so this field order is the order handed to
    ''' WNetAddConnection3. ShowWindowsConnectionDialog fills only dwType and lpRemoteName; the
    ''' other integers stay 0 and the other strings stay Nothing, which marshal as zero and as null
    ''' pointers.
    ''' </summary>
    Private Structure NETRESOURCE
        Public dwScope As Integer
        Public dwType As Integer
        Public dwDisplayType As Integer
        Public dwUsage As Integer
        <MarshalAs(UnmanagedType.LPTStr)> Public lpLocalName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpRemoteName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpComment As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpProvider As String
    End Structure

    ''' <summary>
    ''' Opens a registry subkey through the wide-character entry point. The sam argument combines
    ''' the access constants below; for instance KEY_READ Or KEY_WOW64_64KEY = 131097 + 256 = 131353
    ''' asks for read access to the 64-bit registry view even from a 32-bit process. On success
    ''' phkResult receives the opened key handle.
    ''' </summary>
    Public Declare Unicode Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExW" (ByVal hkey As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef subkey As String, ByVal options As UInt32, ByVal sam As Integer, ByRef phkResult As IntPtr) As Long
    Public Const KEY_WOW64_64KEY As Integer = 256
    Public Const KEY_READ As Integer = 131097
    Public Const KEY_QUERY_VALUE As Integer = 1
    Private Const RESOURCETYPE_DISK As Integer = 1
    ''' <summary>
    ''' ShowWindowsConnectionDialog passes CONNECT_INTERACTIVE + CONNECT_UPDATE_PROFILE = 8 + 1 = 9,
    ''' letting the system prompt for credentials and asking it to remember the connection in the
    ''' user profile.
    ''' </summary>
    Private Const CONNECT_INTERACTIVE As Integer = 8
    Private Const CONNECT_PROMPT As Integer = 16
    Private Const CONNECT_UPDATE_PROFILE As Integer = 1
    ''' <summary>
    ''' ThrowIfError treats this value as success; any other return code from the WNet calls becomes
    ''' a Win32Exception.
    ''' </summary>
    Private Const ERROR_NO_ERROR As Integer = 0
    ''' <summary>
    ''' Arguments follow the native order: owner window, resource description, password, user name,
    ''' flags. Passing Nothing for both password and user name makes the system use the current
    ''' default credentials, and with CONNECT_INTERACTIVE it may show its own logon dialog parented
    ''' to the owner window. A return of 0 means the connection was made.
    ''' </summary>
    Private Declare Auto Function WNetAddConnection3 Lib "mpr.dll" _
     (ByVal p0 As IntPtr, <MarshalAs(UnmanagedType.Struct)> ByRef p1 As NETRESOURCE, _
      <MarshalAs(UnmanagedType.VBByRefStr)> ByRef p2 As String, _
      <MarshalAs(UnmanagedType.VBByRefStr)> ByRef p3 As String, _
      ByVal p4 As Integer) As Integer
    ''' <summary>
    ''' Arguments are the resource name, flags and a force flag; the Catch in
    ''' ShowWindowsConnectionDialog passes flags 0 and force True so the connection to the server
    ''' root is dropped even if files are open on it.
    ''' </summary>
    Private Declare Auto Function WNetCancelConnection2 Lib "mpr.dll" _
            (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef p0 As String, _
            ByVal p1 As Integer, _
            ByVal p2 As Boolean) As Integer
#End Region
#Region "WMI FUNCTIONS "
    ''' <summary>
    ''' Returns the value stored under propertyName in the installer state file beside the
    ''' executable, or a default folder under CommonApplicationData whenever the file is absent,
    ''' cannot be opened, is not in the expected shape, or lacks the property. The caller cannot
    ''' tell a found value from the default by the return value alone.
    ''' </summary>
    Public Function RetrieveDataFromInstallState(ByVal propertyName As String) As String

        Dim strErrorMessage As String
        Dim strInstallationPath As String = String.Empty

        Try

            strErrorMessage = String.Empty

            ' Default result, preset so every exit below that finds nothing returns it:
            ' CommonApplicationData combined with the application's folder name.
            strInstallationPath = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Pelvera NTFS Security Management Suite")
            ' The state file is looked up in Application.StartupPath, the folder of the running
            ' executable, so it is only found when the program runs from the folder the installer
            ' wrote it to.
            Dim instalstatefilePath As String = System.IO.Path.Combine(Application.StartupPath, "NTFSAUDITORInstaller.InstallState")


            If System.IO.File.Exists(instalstatefilePath) Then

                Dim installState_FStream As System.IO.Stream = Nothing

                Dim isPropExist As Boolean = False

                Dim installState_FBinary As System.Runtime.Serialization.Formatters.Soap.SoapFormatter
                Dim deserializedHashTable As Hashtable

                Try
                    ' Read access with FileShare.None opens the file exclusively; if another
                    ' process holds it open, the constructor throws and the inner Catch returns
                    ' the default folder.
                    installState_FStream = New System.IO.FileStream(instalstatefilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.None)
                    installState_FBinary = New System.Runtime.Serialization.Formatters.Soap.SoapFormatter
                    ' The file is SOAP-serialized and its root object must be a Hashtable;
                    ' anything else makes CType throw InvalidCastException, which also lands in
                    ' the inner Catch.
                    deserializedHashTable = CType(installState_FBinary.Deserialize(installState_FStream), Hashtable)


                    ' The saved state keeps per-installer dictionaries as an array under this
                    ' reserved key; the code expects exactly IDictionary() there, and any other
                    ' type makes CType throw into the inner Catch.
                    If Not deserializedHashTable Is Nothing And deserializedHashTable.ContainsKey("_reserved_nestedSavedStates") Then
                        'NEXT, PULL OUT THE LIST OF "NESTEDSAVEDSTATES"
                        Dim nestedSavedStates As IDictionary() = CType(deserializedHashTable.Item("_reserved_nestedSavedStates"), IDictionary())

                        If Not nestedSavedStates Is Nothing Then

                            'NEXT, LOOP THROUGH EACH STATE SAVE LOCATION AND LOOK FOR OUR PROPERTY
                            For Each savedState As IDictionary In nestedSavedStates

                                ' The first saved state holding the key wins and Exit For skips
                                ' the rest, so with two nested states both carrying the property
                                ' the earlier one's value is returned. A key present with a
                                ' Nothing value makes ToString throw, which the inner Catch turns
                                ' into the default folder.
                                If savedState.Contains(propertyName) Then
                                    strInstallationPath = savedState.Item(propertyName).ToString

                                    isPropExist = True
                                    Exit For
                                End If
                            Next

                        End If

                    End If

                    ' When no saved state had the property, strInstallationPath still holds the
                    ' default set before the file was read, so the CommonApplicationData folder is
                    ' returned.
                    If isPropExist = False Then

                        strErrorMessage = String.Format("The INSTALLSTATE file '{0}' does not contain '{1}' information.", instalstatefilePath, propertyName)
                    End If

                Catch ex As Exception
                    ' Any failure while reading or parsing replaces the result with the default
                    ' folder, even if a value had already been found.
                    strErrorMessage = ex.Message
                    strInstallationPath = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Pelvera NTFS Security Management Suite")
                Finally
                    ' Runs on every path so the exclusive handle is released before returning;
                    ' otherwise a later call could not open the file.
                    If Not installState_FStream Is Nothing Then

                        installState_FStream.Flush()
                        installState_FStream.Close()
                        installState_FStream = Nothing
                    End If

                    installState_FBinary = Nothing
                    deserializedHashTable = Nothing
                End Try

            Else

                ' No state file beside the executable, so the default folder is returned.
                strErrorMessage = String.Format("The INSTALLSTATE file '{0}' is not found in the installation folder.", instalstatefilePath)
                strInstallationPath = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Pelvera NTFS Security Management Suite")
            End If


        Catch ex As Exception
            ' Covers failures outside the file handling, such as resolving the special folder or
            ' combining the paths, and again falls back to the default folder.
            strErrorMessage = ex.Message
            strInstallationPath = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Pelvera NTFS Security Management Suite")
        End Try
        Return strInstallationPath
    End Function

    'This function WILL RETURN THE RECORD COUNT
    Function GetRecordCount(ByRef strTableName As String, ByRef strDatabase As String, Optional ByVal strCondition As String = "") As Integer

        '-----------------------------------------------------------------------------
        '
        ' SUB NAME              :   GetRecordCount
        '
        ' DATE WRITTEN          :   18th Octoer 2005
        '
        ' PURPOSE               :   THIS FUNCTION WILL RETURN THE RECORD COUNT
        '
        ' INPUT PARAMETERS      :   strTableName    - Name of the Table
        '                           strDatabase     - DB Name
        '                           strCondition    - Condition
        '
        ' RETURNS               :   Integer     - No. of records
        '
        '-----------------------------------------------------------------------------

        On Error GoTo ErrHandle

        Dim bReturn As Boolean
        Dim cnn1 As Object = Nothing
        Dim oRS As Object = Nothing
        ' Runs SELECT count(*) on the table through OpenConnection and reads the single Field1
        ' value. Any failure, including a bad table name or condition, is logged and returns 0, so
        ' a 0 result means either no matching rows or an error.
        GetRecordCount = 0

        ' CONNECT TO DB
        bReturn = OpenConnection(cnn1, strDatabase)
        ' The query is built by concatenation: table tblServers with condition [Domain Name]='X'
        ' runs Select count(*) as Field1 from tblServers Where [Domain Name]='X', and an empty
        ' condition drops the Where clause. The condition is inserted as written, so literals in
        ' it must already be quoted, for example with Quotes.
        If bReturn Then
            'OPEN RECORDSET
            oRS = cnn1.Execute("Select count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))
            If Not (oRS Is Nothing) Then
                ' State is nonzero when the recordset is open; an Execute that yields no open
                ' rowset leaves the count at 0.
                If oRS.State Then
                    ' count(*) returns one row even for an empty table, so EOF is normally False;
                    ' the field value is converted to Integer by late binding.
                    If Not oRS.EOF Then GetRecordCount = oRS("Field1").Value
                    'CLOSE RECORDSET
                    Call CloseRecordset(oRS, True)
                End If
            End If
            ' CLOSE CONNECTION
            Call CloseConnection(cnn1)
        End If
' Reached both by falling through after the normal path and by Resume from ErrHandle, so the
' cleanup below runs on either path.
ExitHandle:

        If Not (cnn1 Is Nothing) Then
            'CLOSE CONNECTION
            Call CloseConnection(cnn1)
        End If
        If Not (cnn1 Is Nothing) Then
            'CLOSE RECORDSET
            Call CloseRecordset(oRS, True)
        End If
        Exit Function
ErrHandle:
        ' REPORT ERROR
        Call WriteToLog(Err.Number, Err.Description, mstrModuleName, "GetRecordCount")
        ' Overrides any partial value so every error path returns 0.
        GetRecordCount = 0
        Resume ExitHandle

    End Function

    'THIS SUBROUTINE WRITES THE ERROR INFO INTO THE ERROR LOG FILE
    Private Sub WriteToLogFile(ByVal strHostName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, ByVal strErrorItemDesc As String, ByVal strModuleName As String, ByVal strFunctionName As String)

        ' Logging must not raise into its caller, so each failing statement is skipped; if the
        ' file cannot be opened, the header and the entry are silently lost.
        On Error Resume Next

        Dim blnNewFile As Boolean
        Dim intFileNumber As Short
        Dim intSpaces As Short

        ' Dir with the ReadOnly, Hidden and System attributes also matches files that carry those
        ' attributes; an empty result means the file does not exist, and only then is the
        ' four-line header written before the first entry.
        If Len(Dir(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
            blnNewFile = True
        Else
            blnNewFile = False
        End If

        ' FreeFile returns the next unused file number so this entry does not collide with other
        ' files open through the VB file functions; FileOpen in Append mode creates the file when
        ' it is absent.
        intFileNumber = FreeFile()
        FileOpen(intFileNumber, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), OpenMode.Append)

        If blnNewFile Then
            PrintLine(intFileNumber, Space(24) & "Pelvera NTFS Security Management Suite" & Space(1) & "Error Log")
            PrintLine(intFileNumber, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(intFileNumber, "Copyright © 2014-2019 Pelvera Software Systems Private Limited. All Rights Reserved.")
            PrintLine(intFileNumber, "-----------------------------------------------------------------------------------------------------------")
        End If

        intSpaces = 90 - Len(strModuleName & "-" & strFunctionName & Space(8) & strHostName)

        ' Print writes without a line break, so the date, the time and the entry written by
        ' PrintLine share one line. Month, day, hour, minute and second are padded to two digits,
        ' so hour 9 and minute 5 appear as 09:05, while the year keeps its four digits.
        Print(intFileNumber, VB6.Format(Month(Now), "0#") & "-" & VB6.Format(DateAndTime.Day(Now), "0#") & "-" & VB6.Format(Year(Now), "####"))
        Print(intFileNumber, " " & VB6.Format(Hour(Now), "0#") & ":" & VB6.Format(Minute(Now), "0#") & ":" & VB6.Format(Second(Now), "0#"))
        ' After the module-function pair the fields are tab-separated in the order host, error
        ' number, message, item description, which keeps each entry splittable on tabs.
        PrintLine(intFileNumber, Space(3) & strModuleName & "-" & strFunctionName & vbTab & strHostName & vbTab & lngErrorNumber & vbTab & strErrorMessage & vbTab & strErrorItemDesc)

        ' Closing after each entry writes the line out and frees the file number for the next
        ' call.
        FileClose(intFileNumber)
    End Sub

    'THIS SUBROUTINE WILL SET THE ERROR INFO
    Sub SetErrorInfo(ByVal strReportDBName As String, ByVal strHostName As String, ByVal strReportID As String, ByVal strErrorItemDesc As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, ByVal strModuleName As String, ByVal strFunctionName As String)
        '-----------------------------------------------------------------------------
        '
        ' SUB NAME              :   SetErrorInfo
        '
        ' DATE WRITTEN          :   23rd September 2005
        '
        ' PURPOSE               :   THIS SUB WILL INSERT ERROR RECORDS IN tblError
        '                           TABLE IN REPORTS DATABASE.
        '
        ' INPUT PARAMETERS      :   strHostName        - Name of the Host
        '                           strErrorItemDesc    - Error Item Description
        '                           strReportID         - Report ID
        '                           lngErrorNumber      - Error number
        '                           strErrorMessage     - Error Message
        '                           strModuleName       - Name of the Module
        '                           strFunctionName     - Name of the Funtion
        '
        ' RETURNS               :   None
        '
        '-----------------------------------------------------------------------------

        On Error GoTo ErrHandle

        ' Records the error twice: first in the log file, which needs no database, then as a row
        ' in tblError of strReportDBName, with the host in Src and the report ID in the ReportName
        ' column. Failures in the database part are logged through WriteToLog and never reach the
        ' caller.
        Dim strSQL As String
        Dim cnn1 As Object = Nothing
        ' The recordset is opened with the condition 1=2, which never matches, so it carries only
        ' the table's columns; AddNew then appends a fresh row and Update writes it through the
        ' client-side optimistic cursor.
        Dim rs1 As Object = Nothing

        ' WRITE ERROR MESSAGE INTO LOG FILE
        WriteToLogFile(strHostName, lngErrorNumber, strErrorMessage, strErrorItemDesc, strModuleName, strFunctionName)

        'CONNECT TO DB
        If OpenConnection(cnn1, strReportDBName) Then

            ' OPEN RECORD SET
            If OpenRecordSet(rs1, "Select * from [tblError] where 1=2", cnn1, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient) Then

                ' ADD THE RECORD
                rs1.AddNew()
                ' SET VALUES
                rs1("Src") = strHostName
                rs1("ReportName") = strReportID
                rs1("ErrorNumber") = lngErrorNumber
                rs1("ErrorItemName") = strErrorItemDesc
                rs1("ErrorMessage") = strErrorMessage

                ' UPDATE ROW
                rs1.Update()
                ' CLOSE RECORD SET
                Call CloseRecordset(rs1, True)
            End If
            ' CLOSE CONNECTION
            Call CloseConnection(cnn1)
        End If
' Reached after the normal path and after Resume from ErrHandle, so a connection or recordset left
' open by an error is closed here.
ExitHandle:
        If Not (cnn1 Is Nothing) Then
            'CLOSE CONNECTION
            Call CloseConnection(cnn1)
        End If
        If Not (rs1 Is Nothing) Then
            ' CLOSE RECORD SET
            Call CloseRecordset(rs1, True)
        End If
        Exit Sub
ErrHandle:
        ' REPORT ERROR
        Call WriteToLog(Err.Number, Err.Description, mstrModuleName, "SetErrorInfo")
        Resume ExitHandle
    End Sub
    ''' <summary>
    ''' Inserts one row into tblStatus of the report database, always through the ADO connection and
    ''' OpenConnection regardless of the configured backend. The domain name goes to Src, the report
    ''' name to ReportName and the status to ReportStatus; CheckDB creates ReportStatus as Text(2),
    ''' so a status written to a database built there must fit in two characters.
    ''' </summary>
    Sub SetReportCollectionStatus(ByRef strDomainName As String, ByRef strHostName As String, ByRef strReportID As String, ByRef strReportName As String, ByRef strReportDBName As String, ByRef strStatus As String)

        '---------------------------------------------------------------------
        '   Purpose: Report Status
        '---------------------------------------------------------------------
        Dim strSQLQuery As String
        Dim cnnDatabaseConnection As Object = Nothing
        Dim lngErrNum As Integer

        On Error GoTo ErrHandle

        'Add to the DB...

        cnnDatabaseConnection = CreateObject("ADODB.Connection")

        ' Values pass through Quotes, so a value like it's becomes 'it''s' and does not end the
        ' literal early; adExecuteNoRecords tells ADO not to build a result set for the insert.
        If OpenConnection(cnnDatabaseConnection, strReportDBName) Then

            cnnDatabaseConnection.Execute("Insert into tblStatus ([Src], [ReportName], [ReportStatus]) Values(" & Quotes(strDomainName) & "," & Quotes(strReportName) & "," & Quotes(strStatus) & ")", , adExecuteNoRecords)

            ' Close connection ----------
            Call CloseConnection(cnnDatabaseConnection)
            ' ---------------------------

        End If

' Shared by the normal path and by Resume from ErrHandle, so the connection is closed even when
' the insert failed.
ExitHandle:
        If Not (cnnDatabaseConnection Is Nothing) Then

            ' Close connection ----------
            Call CloseConnection(cnnDatabaseConnection)
            ' ---------------------------

        End If
        Exit Sub
ErrHandle:
        Call WriteToLog(Err.Number, Err.Description, mstrModuleName, "SetReportCollectionStatus")
        Resume ExitHandle
    End Sub

    ''' <summary>
    ''' Writes the same status row as SetReportCollectionStatus but with the host name in Src, and
    ''' picks the route from ADConnectionManager.BackEndDatabase: the Access route creates an ADODB
    ''' connection and opens it with OpenConnection, any other backend passes the still-empty
    ''' variable by reference to OpenDBConnectionEx.
    ''' </summary>
    Sub SetReportStatus(ByRef strHostName As String, ByRef strReportID As String, ByRef strReportName As String, ByRef strReportDBName As String, ByRef strStatus As String)

        ''---------------------------------------------------------------------
        ''   Purpose: Report Status for Host level info
        ''---------------------------------------------------------------------
        Dim strSQLQuery As String
        Dim cnnDatabaseConnection As Object = Nothing
        Dim lngErrNum As Integer
        Dim SQLServerConnection As SqlConnection


        On Error GoTo ErrHandle

        'Add to the DB...

        If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
            cnnDatabaseConnection = CreateObject("ADODB.Connection")
            If OpenConnection(cnnDatabaseConnection, strReportDBName) Then
                cnnDatabaseConnection.Execute("Insert into tblStatus ([Src], [ReportName], [ReportStatus]) Values(" & Quotes(strHostName) & "," & Quotes(strReportName) & "," & Quotes(strStatus) & ")", , adExecuteNoRecords)
                ' Close connection ----------
                Call CloseConnection(cnnDatabaseConnection)
                ' ---------------------------
            End If
        Else
            If OpenDBConnectionEx(cnnDatabaseConnection, strReportDBName) Then
                cnnDatabaseConnection.Execute("Insert into [tblStatus] ([Src], [ReportName], [ReportStatus]) Values(" & Quotes(strHostName) & "," & Quotes(strReportName) & "," & Quotes(strStatus) & ")", , adExecuteNoRecords)
                ' Close connection ----------
                CloseDBConnectionEx(cnnDatabaseConnection)
                ' ---------------------------
            End If
        End If


' The closer is chosen by backend again so each connection goes back through the routine matching
' how it was opened; because BackEndDatabase is read a second time, the setting must not change
' between opening and closing.
ExitHandle:
        If Not (cnnDatabaseConnection Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                CloseDBConnectionEx(cnnDatabaseConnection)
            Else
                ' Close connection ----------
                Call CloseConnection(cnnDatabaseConnection)
                ' ---------------------------
            End If
        End If
        Exit Sub
ErrHandle:
        Call WriteToLog(Err.Number, Err.Description, mstrModuleName, "SetReportStatus")
        Resume ExitHandle
    End Sub
    ''' <summary>
    ''' Same as SetReportStatus except on SQL Server, where the row goes to a table named by
    ''' GetSQLTablesName() followed by EnumerationtblStatus; if that call returns X_, the insert
    ''' targets [X_EnumerationtblStatus]. The Access route still writes to plain tblStatus.
    ''' </summary>
    Sub SetReportStatusForEnumeration(ByRef strHostName As String, ByRef strReportID As String, ByRef strReportName As String, ByRef strReportDBName As String, ByRef strStatus As String)

        ''---------------------------------------------------------------------
        ''   Purpose: Report Status for Host level info
        ''---------------------------------------------------------------------
        Dim strSQLQuery As String
        Dim cnnDatabaseConnection As Object = Nothing
        Dim lngErrNum As Integer

        On Error GoTo ErrHandle

        'Add to the DB...

        If ADConnectionManager.BackEndDatabase = backendDatabase.MSAccess Then
            cnnDatabaseConnection = CreateObject("ADODB.Connection")
            If OpenConnection(cnnDatabaseConnection, strReportDBName) Then
                cnnDatabaseConnection.Execute("Insert into tblStatus ([Src], [ReportName], [ReportStatus]) Values(" & Quotes(strHostName) & "," & Quotes(strReportName) & "," & Quotes(strStatus) & ")", , adExecuteNoRecords)
                ' Close connection ----------
                Call CloseConnection(cnnDatabaseConnection)
                ' ---------------------------
            End If
        Else
            If OpenDBConnectionEx(cnnDatabaseConnection, strReportDBName) Then
                cnnDatabaseConnection.Execute("Insert into [" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblStatus] ([Src], [ReportName], [ReportStatus]) Values(" & Quotes(strHostName) & "," & Quotes(strReportName) & "," & Quotes(strStatus) & ")", , adExecuteNoRecords)
                ' Close connection ----------
                CloseDBConnectionEx(cnnDatabaseConnection)
                ' ---------------------------
            End If
        End If

ExitHandle:
        If Not (cnnDatabaseConnection Is Nothing) Then
            If ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                CloseDBConnectionEx(cnnDatabaseConnection)
            Else
                ' Close connection ----------
                Call CloseConnection(cnnDatabaseConnection)
                ' ---------------------------
            End If
        End If
        Exit Sub
ErrHandle:
        Call WriteToLog(Err.Number, Err.Description, mstrModuleName, "SetReportStatusForEnumeration")
        Resume ExitHandle
    End Sub

    ''' <summary>
    ''' True only for these three error codes; any other value, including 0, gives False.
    ''' </summary>
    Function IsCriticalErrorCode(ByVal lngErrorCode As Integer) As Boolean

        IsCriticalErrorCode = False

        If lngErrorCode = -2147016646 Or _
           lngErrorCode = -2147016689 Or _
           lngErrorCode = -2147016672 Then

            IsCriticalErrorCode = True

        End If

    End Function

    ' Function open a WMI class object.
    Function WMIOpenObjectEx(ByVal strHostName As String, _
                             ByVal strWMINameSpace As String, _
                             ByVal strUserName As String, _
                             ByVal strPassword As String, _
                             ByRef objBindedObjectReference As Object, _
                             ByRef varErrorInfo As Object) As Boolean
        '-----------------------------------------------------------------------------
        '
        ' FUNCTION NAME         :   WMIOpenObjectEx
        '
        ' DATE WRITTEN          :   23rd September 2005
        '
        ' PURPOSE               :   Function open a WMI class object.
        '                           lngErrorCode   - Error number
        '                           strErrorMessage - Error Message
        '                           varErrorInfo    - Array containing
        '                                             o Error Number
        '                                             o Error Message
        '
        ' INPUT PARAMETERS      :   strHostName, strWMINameSpace,
        '                           strUserName, strPassword
        '
        ' RETURNS               :   objBindedObjectReference - WMI object
        '
        '-----------------------------------------------------------------------------

        On Error Resume Next
        ' Runs under On Error Resume Next, so a failing statement does not jump anywhere and the
        ' outcome is read from Err after the connect attempts. Returns True unless Err is nonzero
        ' at that check, and on failure fills varErrorInfo with a two-element array of number and
        ' description.
        Dim bExitStatus As Boolean
        Dim lngErrorCode As Integer
        Dim strErrorMessage As String
        Dim blnReturnValue As Boolean = True

        bExitStatus = True

        Dim objLocator As Object = CreateObject("WbemScripting.SWbemLocator")

        If Not objLocator Is Nothing Then
            ' Connect to the remote CIM object manager
            ' Set to nothing here to force the Err object to clear.
            Err.Clear()

            ' SWbemLocator.ConnectServer takes server, namespace, user and password; a Nothing
            ' server name binds to the local computer, which is how IsHostAvailable uses this
            ' function.
            objBindedObjectReference = objLocator.ConnectServer(strHostName, strWMINameSpace, strUserName, strPassword)

            ' On this one error code the call is retried with the server omitted and empty user
            ' and password, binding the namespace on the local computer under the caller's own
            ' identity. Err is cleared first, so the check below reflects only the retry.
            If Err.Number = -2147217308 Then

                Err.Clear()

                objBindedObjectReference = objLocator.ConnectServer(, strWMINameSpace, "", "")

            End If

            If Err.Number <> 0 Then
                ' Element 0 holds Err.Number, while element 1 holds Err.Description.
                lngErrorCode = Err.Number
                strErrorMessage = Err.Description
                ReDim varErrorInfo(1)
                varErrorInfo(0) = lngErrorCode
                varErrorInfo(1) = strErrorMessage

                bExitStatus = False
            End If

            ' Impersonation level 3 is applied through the bound service's Security_ object before
            ' it is handed back, so later queries made through it run with that level.
            If (Not objBindedObjectReference Is Nothing) Then
                objBindedObjectReference.Security_.ImpersonationLevel = 3

            End If

        End If
        blnReturnValue = bExitStatus

        Return blnReturnValue

    End Function

    Public Function OpenLDAPConnectionEx(ByVal strHostName As String, _
                                        ByVal strUserName As String, _
                                        ByVal strPassword As String, ByVal blnlocal As Boolean) As Boolean

        '-----------------------------------------------------------------------------
        '
        ' FUNCTION NAME : OpenLDAPConnectinEx
        '
        ' DATE WRITTEN  : 17th Nov 2004
        '
        ' PURPOSE       : This Function will open LDAP connection and return true.
        '
        ' RETURNS       : TRUE  : IF SUCCESSFUL
        '                 FALSE : FAILURE
        '
        '!!! ALWAYS ADD NEW VARIABLES AFTER THIS LINE !!!

        ' ----------------------------------------
        ' ERROR TRAP
        ' ----------------------------------------
        Dim objentry As DirectoryEntry = Nothing
        Dim blnRetVal As Boolean = False
        Try
            If (String.IsNullOrEmpty(strUserName) And String.IsNullOrEmpty(strPassword)) Or blnlocal = True Then
                objentry = New DirectoryEntry("LDAP://" + strHostName)
            Else
                objentry = New DirectoryEntry("LDAP://" + strHostName, strUserName, strPassword)
            End If

            If Not objentry Is Nothing Then
                ' DirectoryEntry binds lazily, so reading Guid is what forces the connection; a
                ' failed bind throws here and the Catch returns False, while a successful read
                ' leads to True.
                If Not objentry.Guid.ToString Is Nothing Then
                    If Not String.IsNullOrEmpty(objentry.Guid.ToString) Then
                        blnRetVal = True
                    End If
                End If
            End If
        Catch ex As Exception
            ' WRITE ERROR REPORT        ***
            Call WriteToLog(Err.Number, Err.Description, mstrModuleName, "OpenLDAPConnectionEx for domain=" & strHostName)
            ' Inside a VB Catch the Err object is filled from the caught exception, so the
            ' WriteToLog call above records its number and message together with the host.
            blnRetVal = False
        Finally
            If Not objentry Is Nothing Then objentry.Dispose()
        End Try
        OpenLDAPConnectionEx = blnRetVal
    End Function


    ''' <summary>
    ''' Deletes rows, not the table itself, by running Delete from &lt;table&gt; [Where
    ''' &lt;condition&gt;] over OpenConnection; table tblServers with condition [Domain Name]='X'
    ''' removes only that domain's rows, and an empty condition empties the table. Returns True only
    ''' when the connection opened and the delete ran; a failed open returns False without a log
    ''' entry.
    ''' </summary>
    Function Zap(ByVal strTableName As String, ByVal strDBName As String, Optional ByVal strCondition As String = "") As Boolean
        '-----------------------------------------------------------------------------
        '
        ' SUB NAME              :   Zap
        '
        ' DATE WRITTEN          :   18th Octoer 2005
        '
        ' PURPOSE               :   THIS FUNCTION WILL DELETE THE GIVEN TABLE
        '
        ' INPUT PARAMETERS      :   strTableName    - Name of the Table
        '                           strDBName       - DB Name
        '                           strCondition    - Condition
        '
        ' RETURNS               :   None
        '
        '-----------------------------------------------------------------------------

        On Error GoTo ErrHandle

        Dim cnn1 As Object = Nothing
        If OpenConnection(cnn1, strDBName) Then
            cnn1.Execute("Delete from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""), , adExecuteNoRecords)
            ' CLOSE CONNECTION
            Call CloseConnection(cnn1)
            Zap = True
        End If
        Exit Function
ErrHandle:
        ' REPORT ERROR
        Call WriteToLog(Err.Number, Err.Description, mstrModuleName, "Zap")
        ' The error path closes the connection itself, because leaving through here skips the
        ' normal close after the delete.
        If Not (cnn1 Is Nothing) Then Call CloseConnection(cnn1)
        Zap = False
    End Function

    ''' <summary>
    ''' Pings through the local WMI service by querying Win32_PingStatus for the address, so the
    ''' ping is sent from this computer. The function returns True whenever the query yields at
    ''' least one instance, whatever its status, so only lngStatusCode = 0 shows that a reply came
    ''' back; ConnectToComputer tests exactly that.
    ''' </summary>
    Public Function IsHostAvailable(ByVal strTargetHostName As String, _
                                     ByRef lngStatusCode As Integer, _
                                     ByRef varErrorInfo As Object) As Boolean
        '-----------------------------------------------------------------------------
        '
        ' FUNCTION NAME         :   IsHostAvailable
        '
        ' DATE WRITTEN          :   23rd September 2005
        '
        ' PURPOSE               :   Check whether the strTargetHostName is available
        '                           on the network.
        '
        ' INPUT PARAMETERS      :   strTargetHostName - Target host to be verified.
        '                           varErrorInfo      - Array containing
        '                                             o Error Number
        '                                             o Error Message
        '
        ' RETURNS               :   True or False
        '                           lngStatusCode
        '                                   - If status code is 0, then Address is available
        '                                   - If status code is 11003, then  Address is not available
        '
        ' EXAMPLE               :   IsHostAvailable("SERVER01")
        '
        '-----------------------------------------------------------------------------

        On Error GoTo ErrorHandler

        Dim objWMICollection As Object
        Dim objWMIInstance As Object
        Dim lngErrorCode As Integer
        Dim strErrorMessage As String
        Dim bReturnValue As Boolean

        Dim objWMIService As Object = Nothing

        lngStatusCode = -1
        ' ---------------------------------------------------
        ' BIND TO ROOT\CIMV2 WMI namespace
        ' ---------------------------------------------------
        If WMIOpenObjectEx(Nothing, "root\cimv2", Nothing, Nothing, objWMIService, varErrorInfo) Then

            ' The address is wrapped by Quotes, so a name containing an apostrophe stays a single
            ' WQL string literal.
            objWMICollection = objWMIService.ExecQuery("SELECT * FROM Win32_PingStatus WHERE Address = " & _
                                                        Quotes(strTargetHostName))


            For Each objWMIInstance In objWMICollection
                If Not IsDBNull(objWMIInstance.StatusCode) Then
                    ' StatusCode is read late-bound from each instance; when several instances
                    ' come back, the last one's code is kept, and a null code is recorded as
                    ' 11003.
                    lngStatusCode = objWMIInstance.StatusCode
                Else
                    lngStatusCode = 11003
                End If

            Next objWMIInstance

            ' The code is still -1 only when the query returned no instances, which leaves the
            ' result False.
            If lngStatusCode >= 0 Then
                IsHostAvailable = True
            End If
        End If

' Shared by the normal path and by Resume from ErrorHandler; dropping the references releases the
' WMI objects.
ExitHandler:

        objWMIService = Nothing
        objWMICollection = Nothing

        Exit Function

' Any runtime error, such as a failing WMI query, is logged, copied into varErrorInfo as number
' and description, and makes the result False.
ErrorHandler:

        lngErrorCode = Err.Number
        strErrorMessage = Err.Description

        ' CALL COMMON ROUTINE TO WRITE THE ERROR TO THE LOG
        Call WriteToLog(lngErrorCode, strErrorMessage, mstrModuleName, "IsHostAvailable")

        ReDim varErrorInfo(1)
        varErrorInfo(0) = lngErrorCode
        varErrorInfo(1) = strErrorMessage

        IsHostAvailable = False
        Resume ExitHandler

    End Function

    'THIS FUNCTION WILL RETURN THE DATA FROM THE GIVEN FIELD WITH QUOTES
    'Purpose: To Insert three apostrophe mark if data has a apostrophe mark.
    Function Quotes(ByVal varData As Object) As String

        '-----------------------------------------------------------------------------
        '
        ' FUNCTION NAME         :   Quotes
        '
        ' DATE WRITTEN          :   05 Jan 2004
        '
        ' PURPOSE               :   THIS FUNCTION WILL RETURN THE DATA FROM THE GIVEN
        '                           FIELD WITH QUOTES
        '
        ' INPUT PARAMETERS      :   varData - String on which conversion has to be done
        '
        ' RETURNS               :   Quote conversion string
        '
        ' EXAMPLE               :   Quotes("ABCD")
        '
        '-----------------------------------------------------------------------------

        Quotes = "'" & Replace(CType(varData, String), "'", "''") & "'"

    End Function

    ''' <summary>
    ''' Opens its own Jet 4.0 connection to strDbFullName instead of using OpenConnection, runs
    ''' strQuery and returns True when the query yields a row. Any error jumps straight to
    ''' ExitHandle, leaving the result at its default False.
    ''' </summary>
    Public Function HasData(ByRef strQuery As String, ByRef strDbFullName As String) As Boolean

        On Error GoTo ExitHandle

        Dim HasDataConnection As Object = Nothing
        Dim HasDataRecordset As Object = Nothing

        ' INIT
        HasDataConnection = CreateObject("ADODB.Connection")

        ' OPEN CONNECTION
        HasDataConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDbFullName)

        If HasDataConnection.State Then

            HasDataRecordset = HasDataConnection.Execute(strQuery)

            If (HasDataRecordset IsNot Nothing) Then
                If HasDataRecordset.State Then
                    ' Only the presence of a row matters: EOF False right after Execute means the
                    ' query matched at least one row.
                    HasData = Not HasDataRecordset.EOF
                    HasDataRecordset.Close()
                End If
            End If

            HasDataConnection.Close()

        End If

' Reached after the normal path and after an error; the State checks skip objects that are already
' closed so Close is not called on them again.
ExitHandle:

        If HasDataRecordset IsNot Nothing Then
            If HasDataRecordset.State Then
                HasDataRecordset.Close()
            End If
        End If
        If HasDataConnection.State Then
            HasDataConnection.Close()
        End If

        HasDataRecordset = Nothing
        HasDataConnection = Nothing

        Exit Function

    End Function

    'THIS FUNCTION WILL GET THE COMPUTERS IN DOMAIN

    Public Sub GetComputersInDomain(ByVal strDomainName As String, _
                                    ByVal strDatabaseName As String)

        '-----------------------------------------------------------------------------
        '
        ' SUB NAME              :   GetComputersInDomain
        '
        ' DATE WRITTEN          :   5th Dec 2002
        '
        ' PURPOSE               :   THIS FUNCTION WILL GET THE COMPUTERS IN DOMAIN
        '
        ' INPUT PARAMETERS      :   strDomainName   - Domain Name
        '                           strDatabaseName  - Database to fill
        '
        ' RETURNS               :   None
        '
        '-----------------------------------------------------------------------------

        Dim strSQLQuery As String
        ' Fills the servers table for a domain only once: when tblServers already has any row for
        ' strDomainName the call does nothing, so reloading a domain needs its rows deleted first,
        ' for example with Zap.
        Dim objArkInfo As Object

        On Error GoTo ErrHandle

        strSQLQuery = "Select * from tblServers where [Domain Name]=" & Quotes(strDomainName)
        If Not HasData(strSQLQuery, strDatabaseName) Then

            ' The enumeration is delegated to a COM component created by ProgID; if it cannot be
            ' created, the error is raised here and logged by ErrHandle.
            objArkInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")

            'THE FOLLOWING LINE IS ADDED TO
            'INCLUDE THE CREATION OF CUSTOM REPORT IN THE ERROR LOG FILE.
            objArkInfo.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)

            ' The component receives the target database and writes into it itself; it was pointed
            ' just above at the same log file WriteToLogFile uses, so its errors appear alongside
            ' this module's entries.
            Call objArkInfo.GetComputersInDomain(strDomainName, strDatabaseName, 0)

        End If
ExitHandle:
        objArkInfo = Nothing
        Exit Sub
ErrHandle:
        ' REPORT ERROR
        Call WriteToLog(Err.Number, Err.Description, mstrModuleName, "GetComputersInDomain")
        Resume ExitHandle
    End Sub

    'THE FOLLOWING FUNCTION CONVERTS THE GIVEN DATE INTO THE STRING VALUE.
    Function WMIDateToString(ByVal dtmDate) As Date

        '-----------------------------------------------------------------------------
        '
        ' FUNCTION NAME         :   WMIDateToString
        '
        ' DATE WRITTEN          :   Feb 2003
        '
        ' PURPOSE               :   THIS FUNCTION WILL CONVERT THE GIVEN DATE
        '                           INTO THE STRING VALUE
        '
        ' INPUT PARAMETERS      :   dtmDate - String
        '
        ' RETURNS               :   Formatted Date String
        '
        ' EXAMPLE               :   WMIDateToString("2002-10-20")
        '

        On Error GoTo ErrHandle

        ' Parses a WMI datetime string by fixed positions and returns a Date, not text: characters
        ' 1-4 are the year, 5-6 the month, 7-8 the day, and 9-10, 11-12 and 13-14 the hour,
        ' minutes and seconds. Anything after position 14, such as fractions of a second or the
        ' offset, is ignored, so the clock time is taken exactly as written.
        Dim strDay As String
        Dim strMonth As String
        Dim strYear As String
        Dim strHour As String
        Dim strMinutes As String
        Dim strSeconds As String
        Dim strDate As String
        Dim lngMonth As Integer
        Dim dtDateValue As Date

        strMonth = Mid(CStr(dtmDate), 5, 2)

        strDay = Mid(CStr(dtmDate), 7, 2)

        strYear = Left(CStr(dtmDate), 4)

        strHour = Mid(CStr(dtmDate), 9, 2)

        strMinutes = Mid(CStr(dtmDate), 11, 2)

        strSeconds = Mid(CStr(dtmDate), 13, 2)

        ' The month number is turned into its name, so digits 07 become July and the text no
        ' longer depends on the culture's day and month order. A month containing an asterisk
        ' stays as digits, and an empty month, from input shorter than five characters, skips this
        ' step.
        If Not ISEmpty(strMonth) Then
            If InStr(strMonth, "*") = 0 Then
                lngMonth = CInt(strMonth)
                strMonth = MonthName(lngMonth)
            End If
        End If

        strDate = strDay & "/" & strMonth & "/" & strYear & " " & strHour & ":" & strMinutes & ":" & strSeconds

        ' Asterisks in unused fields become zeros, so hour ** becomes 00; a wildcard month also
        ' becomes 00, which cannot convert, so such input ends in ErrHandle.
        strDate = Replace(strDate, "*", "0")

        ' Option Strict Off lets the string be assigned to a Date, parsing it with the current
        ' culture; a string that does not parse raises into ErrHandle.
        dtDateValue = strDate

        strDate = FormatDateTime(dtDateValue, vbGeneralDate)

ExitHandle:
        ' Return value of the function.
        WMIDateToString = dtDateValue

        Exit Function
ErrHandle:
        ' Any parse failure returns this fixed fallback Date instead of raising, so callers must
        ' compare against it to detect bad input.
        dtDateValue = #1/1/1601#
        ' REPORT ERROR
        Call WriteToLog(Err.Number, Err.Description, mstrModuleName, "WMIDateToString")
        Resume ExitHandle
    End Function

    'THIS FUNCTION CONNECTS TO COMPUTER
    Function ConnectToComputer(ByRef objConnMGR As Object, _
                                ByVal strDomainName As String, _
                                ByVal strHostName As String, _
                                ByVal strWMINameSpace As String, _
                                ByVal strUserName As String, _
                                ByVal strPassword As String, _
                                ByRef objBindedObjectReference As Object, _
                                ByRef blnCanPingHost As Boolean, _
                                ByVal lngWndHandle As Integer, _
                                ByRef ConnectionStatusValue As mVariables.ConMGRConnectionStatusEnum, _
                                ByRef blnConnectionObjectAdded As Boolean, _
                                ByRef varErrorInfo As Object, ByRef blnLocalConnection As Boolean) As Boolean
        '-----------------------------------------------------------------------------
        '
        ' FUNCTION NAME         :   ConnectToComputer
        '
        ' DATE WRITTEN          :   5th Dec 2002
        '
        ' PURPOSE               :   This function will bind to a WMI object  on
        '                           strHostName by the given strWMINameSpace
        '                           If the computer is not connected then It will
        '                           attempt to connect to the computer
        '
        ' INPUT PARAMETERS      :   strHostName         - Host name
        '                           strUserName         - User name
        '                           strPassword         - Password
        '                           strWMINameSpace     - WMI object to be opened
        '                           objConnMGR          - Connection manager object
        '                           ConnectionStatus    - Connection status object
        '                           lngWndHandle        - Window handle
        '                           blnCanPingHost      - Send a ping to the given
        '                                                 host or not
        '
        ' RETURNS               :   True/False based on the success/failure of the
        '                           function and the following parameters...
        '                           blnConnectionObjectAdded - Flag to indicate
        '                                                      whether an object
        '                                                      added to
        '                                                      Connectionmanager or
        '                                                      NOT
        '                           ConnectionStatusValue    - Conn status value
        '                           objBindedObjectReference - WMI object reference
        '                                                      that was bound
        '                           varErrorInfo             - Array containing
        '                                                      o Error Number
        '                                                      o Error Message
        '-----------------------------------------------------------------------------
        On Error GoTo ErrorHandler

        ' Takes one of two routes depending on whether strHostName is empty. With no host, domain
        ' controllers are tried over LDAP, or the user is asked for domain credentials, and the
        ' result is stored in objConnMGR. With a host, a WMI bind is attempted, and on one of
        ' three access errors with a nonzero window handle the user is asked for credentials that
        ' are stored for later use. Runtime errors are logged and return False.
        Dim strRetAccount As String
        Dim strRetAuthInfo As String
        Dim objConnectAs As Object = Nothing
        Dim strConnectionID As String
        Dim lngLastError As Integer
        Dim lngErrorCode As Integer
        Dim strErrorDescription As String
        Dim lngErrorNumber As Integer
        Dim strErrorMessage As String
        Dim bReturnValue As Boolean

        Dim lngStatusCode As Integer

        Dim currentconnectionstatus As mVariables.ConMGRConnectionStatusEnum

        ' POSITIVE ACTION PLAN
        ' Initialize variables.
        bReturnValue = False
        ' bReturnValue and blnConnectionObjectAdded start False, so any path that does not
        ' register a connection or complete a bind reports failure; lngStatusCode stays -1 unless
        ' a ping runs.
        lngStatusCode = -1
        ' Works on a copy of the caller's status that the connection manager's stored status may
        ' replace; the caller's own value changes only when a connection is registered or the
        ' dialog closes without a login.
        currentconnectionstatus = ConnectionStatusValue
        blnConnectionObjectAdded = False

        ' blnCanPingHost is ByRef, so the caller's flag is overwritten with the reachability
        ' result; a failed ping does not stop the routes below.
        If blnCanPingHost = True Then

            ' ---------------------------------------------------
            ' Check whether the host name is reachable.
            ' ---------------------------------------------------
            blnCanPingHost = IsHostAvailable(strHostName, lngStatusCode, varErrorInfo)
            ' ---------------------------------------------------
            ' If the Host is not available then log the error and
            ' do not connect to the host.
            ' ---------------------------------------------------
            If blnCanPingHost = False Then
                ' The ping error is logged with the host appended and then cleared, so it does not
                ' remain in varErrorInfo for the caller.
                If Not IsNothing(varErrorInfo) Then
                    ' Add an entry into the log.

                    WriteToLog(varErrorInfo(0), varErrorInfo(1) & " - pinged " & strHostName, mstrModuleName, "ConnectToComputer")
                    ' Reinitialize the variable after writing to log.
                    varErrorInfo = Nothing
                End If

            End If
        End If
        ' The condition groups as (user and password both non-blank) Or (domain equals the current
        ' user's domain); otherwise the prompting branch below runs. String.Equals here is ordinal
        ' and case-sensitive, so CORP and corp do not match, although EnumerateDCsFromDomain
        ' compares them ignoring case.
        If String.IsNullOrEmpty(strHostName) Then
            If Not ISEmpty(strUserName) And Not ISEmpty(strPassword) Or (String.Equals(strDomainName, Environment.UserDomainName)) Then
                Dim lstdomaincontrollers As New List(Of String)
                Dim errordescription As Object = Nothing
                lstdomaincontrollers = EnumerateDCsFromDomain(strDomainName, strUserName, strPassword, errordescription)
                ' Controllers are tried in enumeration order and the first one that accepts an
                ' LDAP bind is recorded as connected; blnLocalConnection True makes each bind use
                ' the current identity.
                For Each strDCName As String In lstdomaincontrollers
                    If (OpenLDAPConnectionEx(strDCName, strUserName, strPassword, blnLocalConnection) = True) Then
                        objConnectAs = New ConnectAsInfo
                        objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName, strDCName)
                        objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName, strUserName)
                        objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword, strPassword)
                        objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyConnectionStatus, mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusConnected)
                        Exit For
                    End If
                Next
                ' If no controller accepted a bind, or enumeration returned an empty list,
                ' objConnectAs is still Nothing here, the late-bound GetInfo call raises, and
                ' ErrorHandler logs it and returns False.
                strRetAccount = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                strRetAuthInfo = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                strHostName = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName)
                ' The connection is registered under the domain name, the same key
                ' GetConnectionObject uses for lookups, and a non-blank returned ID is what marks
                ' success.
                strConnectionID = AddUserContextInfoOfDomainToConnMGR(objConnMGR, strDomainName, strHostName, strRetAccount, strRetAuthInfo, mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusConnected)

                If Not ISEmpty(strConnectionID) Then
                    ' Mark as an object is added
                    blnConnectionObjectAdded = True

                    ' Say the connect is available
                    ConnectionStatusValue = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusConnected

                    ' Return true
                    bReturnValue = True
                End If
            Else
                ' Only an incoming status of NotConnected leads anywhere in this branch; any other
                ' status returns False without prompting. A stored connection for the domain
                ' supplies its own status, and if that is anything but NotConnected the dialog is
                ' skipped.
                If currentconnectionstatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected Then
                    ' ---------------------------------------------------
                    ' Create an object of ConnectAs class.
                    ' ---------------------------------------------------
                    objConnectAs = New ConnectAsInfo

                    ' ---------------------------------------------------
                    ' check whether the strHost is already connected
                    ' ---------------------------------------------------
                    If objConnMGR.GetConnectionObject(strDomainName, objConnectAs) Then

                        ' ---------------------------------------------------
                        ' Load the connection information
                        ' ---------------------------------------------------
                        currentconnectionstatus = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyConnectionStatus)

                        ' ---------------------------------------------------
                        ' Store the conn info
                        ' ---------------------------------------------------
                        strRetAccount = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                        strRetAuthInfo = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)

                        ' ---------------------------------------------------
                        ' Destroy the connect as object
                        ' ---------------------------------------------------
                        objConnectAs = Nothing
                    End If

                    ' ---------------------------------------------------
                    ' Create an object of ConnectAs class.
                    ' ---------------------------------------------------
                    If currentconnectionstatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected Then
                        objConnectAs = New ConnectAsInfo

                        ' ---------------------------------------------------
                        ' Initialize the ConnectAs Object - set the HostName
                        ' ---------------------------------------------------
                        objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyDomainName, strDomainName)
                        objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName, strHostName)

                        ' ---------------------------------------------------
                        ' Show the credentials dialog and retrieve user supplied
                        ' account and authentication info, if canceled, do nothing
                        ' ---------------------------------------------------

                        Dim frmcredentials As New frmConnectAs
                        frmcredentials.ConnectAsInfoObject = objConnectAs
                        ' The dialog is modal with no owner and writes the user's choices back
                        ' into objConnectAs, which is read afterwards; the host name is also read
                        ' back, so the user can change which host is stored.
                        frmcredentials.ShowDialog()

                        If objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled) = False Then
                            strRetAccount = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                            strRetAuthInfo = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                            strHostName = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName)

                            ' ----------------------------------------
                            ' Add the connection information to the ConnectionMgr object
                            ' ----------------------------------------
                            strConnectionID = AddUserContextInfoOfDomainToConnMGR(objConnMGR, strDomainName, strHostName, strRetAccount, strRetAuthInfo, mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusConnected)

                            ' ----------------------------------------
                            ' Check whether the connection is added successfully.
                            ' ----------------------------------------
                            If Not ISEmpty(strConnectionID) Then
                                ' Mark as an object is added
                                blnConnectionObjectAdded = True

                                ' Say the connect is available
                                ConnectionStatusValue = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusConnected

                                ' Return true
                                bReturnValue = True
                            End If
                        Else
                            ' After a cancel, the last connection error recorded by the dialog
                            ' decides the outcome, and zero is handled as a plain cancel.
                            lngLastError = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMgrPropertyLastConnectionError)

                            If lngLastError Then
                                ' Only this code sets the status to NotConnected and returns the
                                ' dialog's own error description; any other nonzero error is
                                ' reported like a cancel.
                                If lngLastError = -2147221164 Then
                                    '       ERR_CLASS_NOT_REGISTERED
                                    ConnectionStatusValue = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
                                    ReDim varErrorInfo(1)
                                    varErrorInfo(0) = lngLastError
                                    varErrorInfo(1) = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMgrPropertyLastConnectionErrorDesc)

                                Else
                                    ' ---------------------------------------------------
                                    ' The error is assumed to be error due to user has clicked
                                    ' the cancel button. Set the status to cancel do not proceed
                                    ' with the Connect operation. No error is raised and operation
                                    ' is remained unreported.
                                    ' ---------------------------------------------------
                                    ConnectionStatusValue = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusCancelled
                                    ReDim varErrorInfo(1)
                                    ' Error 1223 with the fixed cancel message lets callers tell a
                                    ' user cancel from a failed bind by reading varErrorInfo(0).
                                    varErrorInfo(0) = 1223S
                                    varErrorInfo(1) = "The operation was canceled by the user."

                                End If
                            Else
                                ' ---------------------------------------------------
                                ' The error is assumed to be error due to user has clicked
                                ' the cancel button. Set the status to cancel do not proceed
                                ' with the Connect operation. No error is raised and operation
                                ' is remained unreported.
                                ' ---------------------------------------------------
                                ConnectionStatusValue = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusCancelled
                                ReDim varErrorInfo(1)
                                varErrorInfo(0) = 1223S
                                varErrorInfo(1) = "The operation was canceled by the user."


                            End If

                        End If

                    End If
                End If
            End If
        Else
            ' A passive action plan
            ' OR If the host is available then Bind to a remote object
            If (blnCanPingHost = False) Or (lngStatusCode = 0) Then
                ' Reached when no ping was requested or the ping could not run (blnCanPingHost
                ' False), or when the ping replied with status 0; a ping that ran and reported any
                ' other status, such as 11003, goes to the final Else instead.
                bReturnValue = WMIOpenObjectEx(strHostName, strWMINameSpace, strUserName, strPassword, objBindedObjectReference, varErrorInfo)

                ' The credentials prompt is offered only with a nonzero window handle; with handle
                ' 0 a failed bind is returned as it is.
                If Not lngWndHandle = 0 Then
                    ' -------------------------------------------------------------
                    ' IF THE CONNECTION IS FAILED THEN...
                    ' Check whether the wnd handle is not zero.
                    ' If wnd handle is non zero then try to get connect as object
                    ' and show the dialog in to modal. Get account and auth info
                    ' used to connect and used for later connection.
                    ' -------------------------------------------------------------
                    If bReturnValue = False Then
                        ' Check whether access is denied.
                        If Not IsNothing(varErrorInfo) Then
                            ' These hex literals are Integer values: &H80070000 is -2147024896 and
                            ' &H80070005 is -2147024891, compared with the error number stored by
                            ' WMIOpenObjectEx. Any other failure code skips the prompt.
                            If varErrorInfo(0) = &H80070000 Or (varErrorInfo(0) = -2147217405) Or (varErrorInfo(0) = &H80070005) Then
                                ' The manager is consulted first; when it already holds an entry
                                ' for the domain whose status is not NotConnected, no dialog is
                                ' shown and the function returns False.
                                If Not objConnMGR Is Nothing Then

                                    ' ---------------------------------------------------
                                    ' Check whether the strHost is already connected
                                    ' ---------------------------------------------------
                                    If objConnMGR.GetConnectionObject(strDomainName, objConnectAs) Then

                                        ' ---------------------------------------------------
                                        ' Load the connection information
                                        ' ---------------------------------------------------
                                        currentconnectionstatus = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyConnectionStatus)

                                        ' ---------------------------------------------------
                                        ' Store the conn info
                                        ' ---------------------------------------------------
                                        strRetAccount = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                                        strRetAuthInfo = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)

                                        ' ---------------------------------------------------
                                        ' Destroy the connect as object
                                        ' ---------------------------------------------------
                                        objConnectAs = Nothing
                                    End If

                                    ' ---------------------------------------------------
                                    ' Create an object of ConnectAs class.
                                    ' ---------------------------------------------------
                                    If currentconnectionstatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected Then
                                        objConnectAs = New ConnectAsInfo

                                        ' ---------------------------------------------------
                                        ' Initialize the ConnectAs Object - set the HostName
                                        ' ---------------------------------------------------
                                        objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyDomainName, strDomainName)
                                        objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName, strHostName)

                                        ' ---------------------------------------------------
                                        ' Show the credentials dialog and retrieve user supplied
                                        ' account and authentication info, if canceled, do nothing
                                        ' ---------------------------------------------------

                                        Dim frmcredentials As New frmConnectAs
                                        frmcredentials.ConnectAsInfoObject = objConnectAs
                                        frmcredentials.ShowDialog()

                                        ' True from this branch means the credentials were stored
                                        ' in the manager; no new WMI bind is made in this call, so
                                        ' objBindedObjectReference holds whatever the failed bind
                                        ' left.
                                        If objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled) = False Then
                                            strRetAccount = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                                            strRetAuthInfo = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                                            strHostName = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName)
                                            ' ----------------------------------------
                                            ' Add the connection information to the ConnectionMgr object
                                            ' ----------------------------------------
                                            strConnectionID = AddUserContextInfoOfDomainToConnMGR(objConnMGR, strDomainName, strHostName, strRetAccount, strRetAuthInfo, mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusConnected)

                                            ' ----------------------------------------
                                            ' Check whether the connection is added successfully.
                                            ' ----------------------------------------
                                            If Not ISEmpty(strConnectionID) Then
                                                ' Mark as an object is added
                                                blnConnectionObjectAdded = True

                                                ' Say the connect is available
                                                ConnectionStatusValue = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusConnected

                                                ' Return true
                                                bReturnValue = True
                                            End If
                                        Else
                                            lngLastError = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMgrPropertyLastConnectionError)

                                            If lngLastError Then
                                                If lngLastError = -2147221164 Then
                                                    '       ERR_CLASS_NOT_REGISTERED
                                                    ConnectionStatusValue = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
                                                    ReDim varErrorInfo(1)
                                                    varErrorInfo(0) = lngLastError
                                                    varErrorInfo(1) = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMgrPropertyLastConnectionErrorDesc)

                                                Else

                                                    ' ---------------------------------------------------
                                                    ' The error is assumed to be error due to user has clicked
                                                    ' the cancel button. Set the status to cancel do not proceed
                                                    ' with the Connect operation. No error is raised and operation
                                                    ' is remained unreported.
                                                    ' ---------------------------------------------------
                                                    ConnectionStatusValue = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusCancelled
                                                    ReDim varErrorInfo(1)
                                                    varErrorInfo(0) = 1223S
                                                    varErrorInfo(1) = "The operation was canceled by the user."


                                                End If
                                            Else

                                                ' ---------------------------------------------------
                                                ' The error is assumed to be error due to user has clicked
                                                ' the cancel button. Set the status to cancel do not proceed
                                                ' with the Connect operation. No error is raised and operation
                                                ' is remained unreported.
                                                ' ---------------------------------------------------
                                                ConnectionStatusValue = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusCancelled
                                                ReDim varErrorInfo(1)
                                                varErrorInfo(0) = 1223S
                                                varErrorInfo(1) = "The operation was canceled by the user."

                                            End If

                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' A ping that ran without status 0 ends here, with the ping's status code, for
                ' example 11003, as the error number and no bind attempt.
                bReturnValue = False
                ReDim varErrorInfo(1)
                varErrorInfo(0) = lngStatusCode
                varErrorInfo(1) = "Unable to Bind to computer"
            End If
        End If
' Shared exit for every route, including after ErrorHandler; the function result is assigned only
' here.
ExitHandler:
        ' ---------------------------------------------------
        ' Destroy all objects.
        ' ---------------------------------------------------
        objConnectAs = Nothing

        ConnectToComputer = bReturnValue

        Exit Function
ErrorHandler:
        ' REPORT ERROR
        Call WriteToLog(Err.Number, Err.Description, mstrModuleName, "ConnectToComputer")
        Resume ExitHandler
    End Function

    Function ConnectToComputer_WMIRegistry(ByRef objConnMGR As Object, _
                                ByVal strDomainName As String, _
                                ByVal strHostName As String, _
                                ByVal strWMINameSpace As String, _
                                ByVal strUserName As String, _
                                ByVal strPassword As String, _
                                ByRef objBindedObjectReference As Object, _
                                ByRef blnCanPingHost As Boolean, _
                                ByVal lngWndHandle As Integer, _
                                ByRef ConnectionStatusValue As mVariables.ConMGRConnectionStatusEnum, _
                                ByRef blnConnectionObjectAdded As Boolean, _
                                ByRef varErrorInfo As Object, Optional ByVal currentowner As Form = Nothing) As Boolean

        '-----------------------------------------------------------------------------
        '
        ' FUNCTION NAME         :   ConnectToComputer_WMIRegistry
        '
        ' DATE WRITTEN          :   5th Dec 2002
        '
        ' PURPOSE               :   This function will bind to a WMI object  on
        '                           strHostName by the given strWMINameSpace
        '                           If the computer is not connected then It will
        '                           attempt to connect to the computer
        '
        ' INPUT PARAMETERS      :   strHostName         - Host name
        '                           strUserName         - User name
        '                           strPassword         - Password
        '                           strWMINameSpace     - WMI object to be opened
        '                           objConnMGR          - Connection manager object
        '                           ConnectionStatus    - Connection status object
        '                           lngWndHandle        - Window handle
        '                           blnCanPingHost      - Send a ping to the given
        '                                                 host or not
        '
        ' RETURNS               :   True/False based on the success/failure of the
        '                           function and the following parameters...
        '                           blnConnectionObjectAdded - Flag to indicate
        '                                                      whether an object
        '                                                      added to
        '                                                      Connectionmanager or
        '                                                      NOT
        '                           ConnectionStatusValue    - Conn status value
        '                           objBindedObjectReference - WMI object reference
        '                                                      that was bound
        '                           varErrorInfo             - Array containing
        '                                                      o Error Number
        '                                                      o Error Message
        '-----------------------------------------------------------------------------
        On Error GoTo ErrorHandler

        ' Follows the host route of ConnectToComputer without the empty-host domain route, with
        ' three differences: the credentials dialog is owned by currentowner, the host name is not
        ' read back from the dialog, so the original strHostName is stored, and an existing
        ' Connected entry sets blnConnectionObjectAdded True while the result stays False. Its log
        ' entries carry the name ConnectToComputer.
        Dim strRetAccount As String
        Dim strRetAuthInfo As String
        Dim objConnectAs As Object = Nothing
        Dim strConnectionID As String
        Dim lngLastError As Integer
        Dim lngErrorCode As Integer
        Dim strErrorDescription As String
        Dim lngErrorNumber As Integer
        Dim strErrorMessage As String
        Dim bReturnValue As Boolean

        Dim lngStatusCode As Integer

        Dim currentconnectionstatus As mVariables.ConMGRConnectionStatusEnum

        ' POSITIVE ACTION PLAN
        ' Initialize variables.
        bReturnValue = False
        lngStatusCode = -1
        currentconnectionstatus = ConnectionStatusValue
        blnConnectionObjectAdded = False

        If blnCanPingHost = True Then

            ' ---------------------------------------------------
            ' Check whether the host name is reachable.
            ' ---------------------------------------------------
            blnCanPingHost = IsHostAvailable(strHostName, lngStatusCode, varErrorInfo)
            ' ---------------------------------------------------
            ' If the Host is not available then log the error and
            ' do not connect to the host.
            ' ---------------------------------------------------
            If blnCanPingHost = False Then
                If Not IsNothing(varErrorInfo) Then
                    ' Add an entry into the log.

                    WriteToLog(varErrorInfo(0), varErrorInfo(1) & " - pinged " & strHostName, mstrModuleName, "ConnectToComputer")

                    ' Reinitialize the variable after writing to log.
                    varErrorInfo = Nothing
                End If

            End If
        End If

        ' A passive action plan
        ' OR If the host is available then Bind to a remote object
        If (blnCanPingHost = False) Or (lngStatusCode = 0) Then
            ' As in ConnectToComputer, a ping that ran with a status other than 0 skips the bind
            ' and returns that status as the error number.
            bReturnValue = WMIOpenObjectEx(strHostName, strWMINameSpace, strUserName, strPassword, objBindedObjectReference, varErrorInfo)

            If Not lngWndHandle = 0 Then
                ' -------------------------------------------------------------
                ' IF THE CONNECTION IS FAILED THEN...
                ' Check whether the wnd handle is not zero.
                ' If wnd handle is non zero then try to get connect as object
                ' and show the dialog in to modal. Get account and auth info
                ' used to connect and used for later connection.
                ' -------------------------------------------------------------
                If bReturnValue = False Then
                    ' Check whether access is denied.
                    If Not IsNothing(varErrorInfo) Then
                        If varErrorInfo(0) = &H80070000 Or (varErrorInfo(0) = -2147217405) Or (varErrorInfo(0) = &H80070005) Then
                            If Not objConnMGR Is Nothing Then

                                ' ---------------------------------------------------
                                ' Check whether the strHost is already connected
                                ' ---------------------------------------------------
                                If objConnMGR.GetConnectionObject(strDomainName, objConnectAs) Then

                                    ' ---------------------------------------------------
                                    ' Load the connection information
                                    ' ---------------------------------------------------
                                    currentconnectionstatus = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyConnectionStatus)

                                    ' ---------------------------------------------------
                                    ' Store the conn info
                                    ' ---------------------------------------------------
                                    strRetAccount = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                                    strRetAuthInfo = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)

                                    ' ---------------------------------------------------
                                    ' Destroy the connect as object
                                    ' ---------------------------------------------------
                                    objConnectAs = Nothing
                                End If

                                ' ---------------------------------------------------
                                ' Create an object of ConnectAs class.
                                ' ---------------------------------------------------
                                If currentconnectionstatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected Then
                                    objConnectAs = New ConnectAsInfo

                                    ' ---------------------------------------------------
                                    ' Initialize the ConnectAs Object - set the HostName
                                    ' ---------------------------------------------------
                                    objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyDomainName, strDomainName)
                                    objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName, strHostName)

                                    ' ---------------------------------------------------
                                    ' Show the credentials dialog and retrieve user supplied
                                    ' account and authentication info, if canceled, do nothing
                                    ' ---------------------------------------------------

                                    Dim frmcredentials As New frmConnectAs
                                    frmcredentials.ConnectAsInfoObject = objConnectAs
                                    ' CType of a Nothing owner gives a Nothing IWin32Window, so
                                    ' the call still works when currentowner was omitted.
                                    frmcredentials.ShowDialog(CType(currentowner, IWin32Window))

                                    If objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled) = False Then
                                        strRetAccount = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                                        strRetAuthInfo = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)

                                        ' ----------------------------------------
                                        ' Add the connection information to the ConnectionMgr object
                                        ' ----------------------------------------
                                        strConnectionID = AddUserContextInfoOfDomainToConnMGR(objConnMGR, strDomainName, strHostName, strRetAccount, strRetAuthInfo, mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusConnected)

                                        ' ----------------------------------------
                                        ' Check whether the connection is added successfully.
                                        ' ----------------------------------------
                                        If Not ISEmpty(strConnectionID) Then
                                            ' Mark as an object is added
                                            blnConnectionObjectAdded = True

                                            ' Say the connect is available
                                            ConnectionStatusValue = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusConnected

                                            ' Return true
                                            bReturnValue = True
                                        End If
                                    Else
                                        lngLastError = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMgrPropertyLastConnectionError)

                                        If lngLastError Then
                                            If lngLastError = -2147221164 Then
                                                '       ERR_CLASS_NOT_REGISTERED
                                                ConnectionStatusValue = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
                                                ReDim varErrorInfo(1)
                                                varErrorInfo(0) = lngLastError
                                                varErrorInfo(1) = objConnectAs.GetInfo(mVariables.ConMGRPropertyEnum.ConMgrPropertyLastConnectionErrorDesc)

                                            Else

                                                ' ---------------------------------------------------
                                                ' The error is assumed to be error due to user has clicked
                                                ' the cancel button. Set the status to cancel do not proceed
                                                ' with the Connect operation. No error is raised and operation
                                                ' is remained unreported.
                                                ' ---------------------------------------------------
                                                ConnectionStatusValue = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusCancelled
                                                ReDim varErrorInfo(1)
                                                varErrorInfo(0) = 1223S
                                                varErrorInfo(1) = "The operation was canceled by the user."


                                            End If
                                        Else

                                            ' ---------------------------------------------------
                                            ' The error is assumed to be error due to user has clicked
                                            ' the cancel button. Set the status to cancel do not proceed
                                            ' with the Connect operation. No error is raised and operation
                                            ' is remained unreported.
                                            ' ---------------------------------------------------
                                            ConnectionStatusValue = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusCancelled
                                            ReDim varErrorInfo(1)
                                            varErrorInfo(0) = 1223S
                                            varErrorInfo(1) = "The operation was canceled by the user."

                                        End If

                                    End If
                                ElseIf currentconnectionstatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusConnected Then
                                    ' An existing Connected entry counts as an added connection
                                    ' object while bReturnValue stays False, so the two outputs
                                    ' can disagree: blnConnectionObjectAdded True with a False
                                    ' result.
                                    blnConnectionObjectAdded = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Else
            bReturnValue = False
            ReDim varErrorInfo(1)
            varErrorInfo(0) = lngStatusCode
            varErrorInfo(1) = "Unable to Bind to computer"
        End If

ExitHandler:
        ' ---------------------------------------------------
        ' Destroy all objects.
        ' ---------------------------------------------------
        objConnectAs = Nothing

        ConnectToComputer_WMIRegistry = bReturnValue

        Exit Function
ErrorHandler:
        ' REPORT ERROR
        Call WriteToLog(Err.Number, Err.Description, mstrModuleName, "ConnectToComputer")
        Resume ExitHandler
    End Function

    ''' <summary>
    ''' Registers the credentials in the connection manager under the domain name, which doubles as
    ''' the connection ID. Returns that ID, for example CORP for domain CORP, when AddConnection
    ''' succeeds, and Nothing when it fails or when objConMGR is Nothing; callers test the result
    ''' with ISEmpty, which treats Nothing as blank.
    ''' </summary>
    Function AddUserContextInfoOfDomainToConnMGR(ByRef objConMGR As Object, ByVal strDomainName As String, ByVal strHostName As String, ByVal strAccount As String, ByVal strAuthInfo As String, ByVal ConnectionStatusValue As mVariables.ConMGRConnectionStatusEnum) As String
        '-----------------------------------------------------------------------------
        '
        ' FUNCTION NAME         :   AddUserContextInfoOfDomainToConnMGR
        '
        ' DATE WRITTEN          :   5th June 2002
        '
        ' PURPOSE               :   This function will add the connection and
        '                           retrieve the connection id. If the connection
        '                           already exists then, it will return the string
        '                           of connection id.
        '
        ' INPUT PARAMETERS      :   strHost         - Host name
        '                           strAccount      - Account
        '                           strAuthInfo     - Authentication info
        '                           ConnectionStatusValue    - Current connection
        '                                         status
        '                           objConMGR       - Connection manager object
        '
        ' RETURNS               :   Connection ID if the connection exists
        '                           empty string
        '
        '-----------------------------------------------------------------------------
        Dim objConnectAs As Object
        Dim vConnectionID As Object

        ' INIT
        ' Check whether the connection manager object is Nothing.

        If Not objConMGR Is Nothing Then
            Dim strDefDomainName As String = strDomainName
            Dim strDefUserName As String = strAccount
            ' Create an object of ConnectAs class.
            objConnectAs = New ConnectAsInfo
            ' Initialize the ConnectAs Object - set the Connection ID
            objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMgrPropertyConnectionID, strDefDomainName)

            ' Initialize the ConnectAs Object - set the DomainName
            objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyDomainName, strDomainName)

            ' Initialize the ConnectAs Object - set the HostName
            objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName, strHostName)

            ' Initialize the ConnectAs Object - set the DefUserName
            objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName, strDefUserName)

            ' Initialize the ConnectAs Object - set the DefPassword
            objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword, strAuthInfo)

            ' Initialize the ConnectAs Object - set the ConnectionStatus
            objConnectAs.SetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyConnectionStatus, ConnectionStatusValue)


            ' Add a new connection
            If objConMGR.AddConnection(objConnectAs) Then
                ' Return connection id
                AddUserContextInfoOfDomainToConnMGR = strDefDomainName
            Else
                AddUserContextInfoOfDomainToConnMGR = Nothing
            End If
        End If
        ' ---------------------------------------------------
        ' Destroy all the objects.
        ' ---------------------------------------------------
        objConnectAs = Nothing

    End Function

    ' This function is used to check wether string is empty or not
    Function ISEmpty(ByVal strName As String) As Boolean
        ' VB Trim turns Nothing into an empty string, so Nothing, empty and space-only strings all
        ' count as empty; only spaces are trimmed, so a string holding just a tab is not empty.
        If Trim(strName) = "" Then ISEmpty = True Else ISEmpty = False
    End Function

    ''' <summary>
    ''' Opens HKEY_LOCAL_MACHINE on the remote host and then the given subkey read-only. The result
    ''' is True as soon as the base key opens, whether or not the subkey exists, so it tests remote
    ''' registry reachability rather than the path. On failure the error is logged and no Return
    ''' runs, so the function yields the default False.
    ''' </summary>
    Public Function IsRegistryAccessAllowed(ByVal strHostName As String, ByVal Registrypath As String) As Boolean
        Dim blnIsRegistryAccessAllowed As Boolean = False

        Try
            Using regBaseKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, strHostName)
                Dim regKeynew As Microsoft.Win32.RegistryKey = regBaseKey.OpenSubKey(Registrypath, False)
                If Not regKeynew Is Nothing Then regKeynew.Close()
            End Using
            blnIsRegistryAccessAllowed = True
            Return blnIsRegistryAccessAllowed
        Catch ex As Exception
            Dim lngErrorCode As Long
            Dim strErrorMessage As String
            lngErrorCode = Err.Number
            strErrorMessage = Err.Description
            ' Error number 5 gets a fixed access-denied message naming the host; for any other
            ' error the host name is appended straight to the message, with no separator.
            If Err.Number = 5 Then
                strErrorMessage = "Access is Denied for" + Space(1) + strHostName
            Else
                strErrorMessage += strHostName
            End If
            blnIsRegistryAccessAllowed = False
            WriteToLog(lngErrorCode, strErrorMessage, mstrModuleName, "Remote Registry Access")
        End Try


    End Function

    ''' <summary>
    ''' Makes sure this process can reach the server: if the remote registry already opens, it
    ''' returns True without prompting. Otherwise it connects to the server root \\Servername with
    ''' default credentials, letting Windows show its own logon prompt owned by handle, where 0
    ''' means no owner. A nonzero result becomes a Win32Exception, after which any connection to
    ''' that name is forcibly cancelled and False is returned.
    ''' </summary>
    Public Function ShowWindowsConnectionDialog(ByVal handle As Integer, ByVal Servername As String) As Boolean
        Dim objNW As New NETRESOURCE
        Dim result As Integer
        Dim strShareName As String
        ShowWindowsConnectionDialog = False
        strShareName = String.Empty
        Try

            strShareName = "\\" + Servername
            objNW.dwType = RESOURCETYPE_DISK
            objNW.lpRemoteName = strShareName
            Dim strRegKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"

            If IsRegistryAccessAllowed(Servername, strRegKey) = False Then
                result = WNetAddConnection3(New IntPtr(handle), objNW, _
                       Nothing, Nothing, CONNECT_INTERACTIVE + CONNECT_UPDATE_PROFILE)
                ThrowIfError(result)
                ShowWindowsConnectionDialog = True
            Else
                ShowWindowsConnectionDialog = True
            End If
        Catch ex As Exception
            ' Called whether or not the add had already succeeded, so no connection to the server
            ' root is left behind; its own return code is not checked.
            result = WNetCancelConnection2(strShareName, 0, True)
            ShowWindowsConnectionDialog = False
        End Try
    End Function

    ''' <summary>
    ''' Turning a nonzero code into a Win32Exception keeps the system error number in
    ''' NativeErrorCode and lets the caller's Catch handle every failure in one place.
    ''' </summary>
    Private Sub ThrowIfError(ByVal returnValue As Integer)
        If returnValue = ERROR_NO_ERROR Then Exit Sub
        Throw New System.ComponentModel.Win32Exception(returnValue)
    End Sub

    ''' <summary>
    ''' With ispowerexport False the user may be prompted through ShowWindowsConnectionDialog when
    ''' the remote registry is unreachable; with True only the silent registry check runs. Errors
    ''' are logged and return False.
    ''' </summary>
    Public Function Checkconnectionstatus(ByVal servername As String, ByVal ispowerexport As Boolean) As Boolean
        Dim blnIsAvailable As Boolean = False
        Try
            If ispowerexport = False Then
                Dim isIPC As Boolean = IsRegistryAccessAllowed(servername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall")
                If isIPC = True Then
                    blnIsAvailable = True
                Else
                    Dim boolwindowconnected As Boolean = ShowWindowsConnectionDialog(0, servername)
                    If (boolwindowconnected = True) Then
                        blnIsAvailable = True
                    Else
                        blnIsAvailable = False
                    End If
                End If
            Else
                Dim isIPC As Boolean = IsRegistryAccessAllowed(servername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall")
                If isIPC = True Then
                    blnIsAvailable = True
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrModuleName, "Checkconnectionstatus")
        End Try

        Checkconnectionstatus = blnIsAvailable
    End Function

    ''' <summary>
    ''' Same checks as Checkconnectionstatus, but the prompting case is reversed and driven by text:
    ''' only the exact string Y allows a prompt, while y, N or Nothing run the silent registry check
    ''' only.
    ''' </summary>
    Public Function CheckSessionStatus(ByVal servername As String, ByVal ispowerexport As String) As Boolean
        Dim blnIsAvailable As Boolean = False
        Try
            If ispowerexport = "Y" Then
                Dim isIPC As Boolean = IsRegistryAccessAllowed(servername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall")
                If isIPC = True Then
                    blnIsAvailable = True
                Else
                    Dim boolwindowconnected As Boolean = ShowWindowsConnectionDialog(0, servername)
                    If (boolwindowconnected = True) Then
                        blnIsAvailable = True
                    Else
                        blnIsAvailable = False
                    End If
                End If
            Else
                Dim isIPC As Boolean = IsRegistryAccessAllowed(servername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall")
                If isIPC = True Then
                    blnIsAvailable = True
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrModuleName, "CheckSessionStatus")
        End Try

        CheckSessionStatus = blnIsAvailable
    End Function


    ''' <summary>
    ''' Same as CheckSessionStatus, except that a prompt is owned by the given window handle.
    ''' </summary>
    Public Function CheckSessionStatusWithHandle(ByVal handle As Integer, ByVal servername As String, ByVal ispowerexport As String) As Boolean
        Dim blnIsAvailable As Boolean = False
        Try
            If ispowerexport = "Y" Then
                Dim isIPC As Boolean = IsRegistryAccessAllowed(servername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall")
                If isIPC = True Then
                    blnIsAvailable = True
                Else
                    Dim boolwindowconnected As Boolean = ShowWindowsConnectionDialog(handle, servername)
                    If (boolwindowconnected = True) Then
                        blnIsAvailable = True
                    Else
                        blnIsAvailable = False
                    End If
                End If
            Else
                Dim isIPC As Boolean = IsRegistryAccessAllowed(servername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall")
                If isIPC = True Then
                    blnIsAvailable = True
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrModuleName, "CheckSessionStatusWithHandle")
        End Try

        CheckSessionStatusWithHandle = blnIsAvailable
    End Function

    '-----------------------------------------------------------------------------
    '
    ' FUNCTION NAME: OpenSQLConnection
    '
    ' DATE WRITTEN: 04-June-07
    '
    ' PURPOSE: This function open the ADO connection object to SQL server
    '
    ' INPUT PARAMETERS: strDatabaseName as string - The name of the database which need to be
    '                   connected to
    '
    ' RETURNS: If connected to the database then Function returns True else returns false
    '
    '-----------------------------------------------------------------------------


    Public Function OpenSQLConnection(ByRef objConnectionObject As SqlConnection, Optional ByVal strDatabaseName As String = "Master") As Boolean

        ' Builds the connection string from ADConnectionManager: with Windows authentication,
        ' server SQL01 and the default database it becomes Data Source=SQL01;Initial
        ' Catalog=Master;Integrated Security=SSPI, and with SQL authentication the stored user ID
        ' and password take the place of Integrated Security. The caller gets an open connection
        ' to close, for example with CloseSQLConnection; failures are logged and return False.
        Dim _ApplicationStatus As Boolean = False
        Dim strConStr As String = String.Empty
        Try
            Select Case ADConnectionManager.CurrentAuthMode ' Check applciation mode
                Case AuthenticationMode.SQLAuthentication 'SQL Auth mode

                    strConStr = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";User ID=" & ADConnectionManager.SQLServerUserName & ";Password=" & ADConnectionManager.SQLServerUserPassword

                Case AuthenticationMode.WindowsAuthentication 'Windows mode

                    strConStr = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";Integrated Security=SSPI"

            End Select
            objConnectionObject = New SqlConnection(strConStr)
            objConnectionObject.Open()
            _ApplicationStatus = True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrModuleName, "OpenSQLConnection")
            _ApplicationStatus = False
        Finally

        End Try
        Return _ApplicationStatus

    End Function

    ''' <summary>
    ''' Returns True only when it actually closed an open connection; Nothing or an already closed
    ''' connection gives False. With SetNothing True the caller's variable is cleared in Finally,
    ''' even when Close raised.
    ''' </summary>
    Function CloseSQLConnection(ByRef objConnectionObject As SqlConnection, Optional ByVal SetNothing As Boolean = False) As Boolean
        'Function CloseConnection
        '-----------------------------------------------------------------------------
        ' PURPOSE: Function will close the given database connection.
        '
        ' INPUT PARAMETERS: objConnectionObject - Conn object
        '
        ' RETURNS: True:- If Sucesss
        '          False : if failue
        '
        '-----------------------------------------------------------------------------
        Dim _Status As Boolean = False
        Try
            If Not IsNothing(objConnectionObject) Then
                If objConnectionObject.State = ConnectionState.Open Then
                    objConnectionObject.Close()
                    _Status = True

                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrModuleName, "CloseSQLConnection")
            _Status = False
        Finally
            If SetNothing = True Then objConnectionObject = Nothing
        End Try
        Return _Status

    End Function

    ''' <summary>
    ''' Opens the Jet database at DataSource for the report writers; False when it cannot be opened.
    ''' </summary>
    Public Function OpenOLEDBConnection(ByRef dbConnection As System.Data.OleDb.OleDbConnection, ByVal DataSource As String) As Boolean
        ' dbConnection is assigned before Open, so on failure the caller still holds an unopened
        ' connection object that CloseOLEDBConnection can dispose.
        OpenOLEDBConnection = False
        Try
            dbConnection = New System.Data.OleDb.OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
            dbConnection.Open()
            OpenOLEDBConnection = True
        Catch Ex As Exception
            WriteToLog(Err.Number, Ex.Message, mstrModuleName, "OpenOLEDBConnection")
            OpenOLEDBConnection = False
        End Try
    End Function

    ''' <summary>
    ''' Closes, disposes and clears the caller's variable through ByRef, so calling it again on the
    ''' same variable does nothing.
    ''' </summary>
    Public Sub CloseOLEDBConnection(ByRef dbConnection As System.Data.OleDb.OleDbConnection)
        Try
            If dbConnection IsNot Nothing Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, mstrModuleName, "CloseOLEDBConnection")
        End Try
    End Sub

    ''' <summary>
    ''' SQL Server counterpart of Zap over OpenDBConnectionEx: table [tblServers] with condition
    ''' [Domain Name]='X' runs Delete from [tblServers] Where [Domain Name]='X'. The table name is
    ''' used exactly as given, so any prefix or brackets come from the caller. Returns True only
    ''' when the delete ran; errors are logged and return False.
    ''' </summary>
    Public Function ZapSQLTable(ByVal Astr_TableName As String, ByVal Astr_DbName As String, _
                        Optional ByVal astrCondition As String = "") As Boolean

        ' Delete records in SQL table
        Dim SQL_Str As String = String.Empty
        Dim _ApplicationStatus As Boolean
        Dim cnn1 As Object = Nothing

        Try
            If OpenDBConnectionEx(cnn1, Astr_DbName) Then
                cnn1.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
                ' CLOSE CONNECTION
                Call CloseDBConnectionEx(cnn1)
                _ApplicationStatus = True
            End If
            Call CloseConnection(cnn1)


        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, mstrModuleName, "ZapSQLTable")
            If Not (cnn1 Is Nothing) Then Call CloseDBConnectionEx(cnn1)
        End Try

        Return _ApplicationStatus

    End Function
    ''THIS FUNCTION checks whether creds are valid for given input
    Public Function IsValidDBInputs(ByVal Servername As String, ByVal IsWindows As Boolean, ByVal Username As String, ByVal password As String)
        ' Checks only that values are present, not that they work: a server name is always
        ' required, user name and password only when IsWindows is False, and Exit Try jumps past
        ' the Catch with the result still False. Server SQL01 with Windows authentication and an
        ' empty user gives True, while SQL authentication with an empty password gives False.
        Dim validInputs As Boolean = False
        Try
            If (String.IsNullOrEmpty(Servername)) Then Exit Try
            If IsWindows = False Then
                If (String.IsNullOrEmpty(Username)) Then Exit Try
                If (String.IsNullOrEmpty(password)) Then Exit Try
            End If
            validInputs = True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, mstrModuleName, "IsValidDBInputs")

        End Try
        Return validInputs
    End Function


    ''' <summary>
    ''' Returns the distinct names of the domain's controllers. The current user's domain, compared
    ''' ignoring case, is queried with the current identity, and any other domain with the given
    ''' credentials. On failure the error is logged, VarErrorInfo receives number and message, and
    ''' the names collected so far are returned, usually none, so callers must handle an empty list.
    ''' </summary>
    Public Function EnumerateDCsFromDomain(ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String, ByRef VarErrorInfo As Object) As List(Of String)
        Dim lstEnumeratedDCs As New List(Of String)
        Try


            Dim DCFromDomain As Object
            Dim domaincontext As DirectoryContext
            Dim objDomain As Object
            If (String.Equals(strDomainName, Environment.UserDomainName, StringComparison.InvariantCultureIgnoreCase)) Then
                domaincontext = New DirectoryContext(DirectoryContextType.Domain, strDomainName)
                objDomain = Domain.GetDomain(domaincontext)
                DCFromDomain = objDomain.FindAllDomainControllers()
            Else
                domaincontext = New DirectoryContext(DirectoryContextType.Domain, strDomainName, strUserName, strPassword)
                objDomain = Domain.GetDomain(domaincontext)
                DCFromDomain = objDomain.FindAllDomainControllers()
            End If

            For Each name As DomainController In DCFromDomain
                ' Contains compares names exactly, so a controller reported twice under an
                ' identical name is added once, while names differing only in case are both kept.
                If lstEnumeratedDCs.Contains(name.Name) = False Then

                    lstEnumeratedDCs.Add(name.Name)

                End If
            Next
        Catch ex As Exception
            Dim lngErrorCode As Integer
            Dim strErrorMessage As String

            lngErrorCode = Err.Number
            strErrorMessage = ex.Message

            VarErrorInfo = New Object(1) {}
            VarErrorInfo(0) = lngErrorCode
            VarErrorInfo(1) = strErrorMessage
            WriteToLog(Err.Number, ex.Message, mstrModuleName, "EnumerateDCsFromDomain for domain=" & strDomainName)

        End Try

        Return lstEnumeratedDCs

    End Function

    ''' <summary>
    ''' Creates a new Jet database at strDBName with its fixed set of report tables. ADOX refuses to
    ''' create over an existing file, so for an existing path CreateMDB returns False and so does
    ''' this, without touching the file. A failing CREATE TABLE stops the rest, is logged and
    ''' returns False, leaving a partly built file.
    ''' </summary>
    Function CheckDB(ByVal strDBName As String) As Boolean

        ' ---------------------------------------------------
        ' LOCAL VARIABLES
        ' ---------------------------------------------------
        Dim objConnection As Object = Nothing
        Try
            If CreateMDB(strDBName) = True Then
                objConnection = CreateObject("ADODB.Connection")
                objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBName)
                objConnection.execute("Create table tblDomainMaster (DomainName text(255),ServerName   text(255),ServerType text(255),OSType text(255), [ErrorNumber] long)", , adExecuteNoRecords)
                objConnection.execute("Create table tblOSDetails ( DomainName text(255),ServerName text(255), SPack text(255),BNumber text(255) )", , adExecuteNoRecords)
                objConnection.execute("Create table tblReportConfig (TaskName Text(255), ReportID text(50), Name text(255), Detail text(255), Detail1 text(255), [AccountName] Text(255))", , adExecuteNoRecords)
                objConnection.execute("Create table tblUser(DomainName text(255),ServerName text(255),GroupName memo,UserName text(255),Type text(50),Status text(100),AccountStatus text(100),Exist text(100),Profile text(100),PwdStatus text(100),Privilege Text(255), ReportID Text(50))", , adExecuteNoRecords)
                objConnection.execute("Create table tblAudit (DomainName text(255),ServerName   text(255),AuditStatus text(255))", , adExecuteNoRecords)
                ' ReportStatus is only two characters wide, which limits the status values the
                ' status writers above can store in databases built here.
                objConnection.execute("Create Table [tblStatus] (Src Text(255), ReportName Text(255), ReportStatus Text(2), [Folder Path] Memo,[CurrentWindowHandle] text(255),[ReportDate] Text(100))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblDomains]       ([Domain Name] Text(255))", , adExecuteNoRecords)
                ' GetComputersInDomain checks this table by [Domain Name] to decide whether a
                ' domain's servers are already loaded.
                objConnection.execute("Create Table [tblServers]       ([Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblShare]               (DomainName text(255),ServerName text(255), [ShareName] TEXT(255), [ShareType] Text(30), Comment Memo, Path MEMO, [MaximumUses] TEXT(15))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblShareSecurity]       (DomainName text(255),ServerName text(255), [SecShareName] TEXT(255), [UserName] TEXT(255), [Security] TEXT(255))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblLoggedOnUsers]    (DomainName text(255), ServerName text(255), UserName text(255))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblPrinter]          (DomainName Text(255),  ServerName TEXT(255),  PrinterName TEXT(255), ShareName TEXT(255), PortName TEXT(255),  DriverName TEXT(255), Comment TEXT(255))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblDrive]([DomainName] Text(255), [ServerName] TEXT(255), [Drive] TEXT(255), [Capacity] SINGLE, [UsedSpace] Text(50), [FreeSpace] Text(50))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblPrivileges] ([DomainName] Text(255),[ServerName] Text(255), [Privilege] Text(255), [AccountName] Text(255))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblUserGroups-Folders]            ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblUserGroups-FolderSecurity]     ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFolders-UserGroups]([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFolders-UserGroups-FolderSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFolders-SOXPermissions] ([Folder Path] TEXT(255),[Folder Name] TEXT(255), [Group Name] Text(255), [ManagedBy(Dn)] Memo, [E-mail] Text(255), [FolderManager] Text(255))", , adExecuteNoRecords)
                ' YesNo is the Jet boolean type, and a Jet Integer such as [Folder Level] is a
                ' 16-bit value.
                objConnection.execute("Create Table [tblSharedFoldersList] ([TaskName] Text(255), ServerName TEXT(255),  [Folder Path] TEXT(255), [Folder Level] Integer, [Include subFolders] YesNo, ReportID Text(50),[DomainName] text(255))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblAccountsList]        ([TaskName] Text(255), ServerName TEXT(255),  [Account Name] TEXT(255), ReportID Text(50))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFolders-Users-FolderPermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFolders-User-FolderPermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo)", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFolders-Specific-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFolders-Specific-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFiles-Specific-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255),[Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFiles-Specific-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo,[Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFolders-Users-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Sub-Folders] TEXT(255), [Folder Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFolders-User-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolderName] TEXT(255), [SecFolderPath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo, [Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFiles-Users-EffectivePermissions] ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255),[Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFiles-User-EffectivePermissionsSecurity]([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255),[User/Group Name] TEXT(255), [Effective Permissions] memo,[Inherited] Text(6), [Apply To] Text(255),[Type (Inherited & Explicit)] memo)", , adExecuteNoRecords)
                ' Narrower variant of tblServers: domain names are limited to 25 characters, host
                ' names to 65 and server types to 15.
                objConnection.execute("Create Table [tblServers1]       ([Domain Name] Text(25), [Host Name] Text(65), [Server Type] Text(15))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFolderPermReportLevelOptions] ([TaskName] Text(255), ReportID Text(50), [Hide Identical Permissions] Text(3),[Include Membership] Text(3),[Include SID] Text(3))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblUserGroups-Files]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblUserGroups-FileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFiles-UserGroups]        ([Host Name] TEXT(255), [Share Name] Text(255), [Folder/File Name] TEXT(255), [Folder/File Type] TEXT(35), [Folder/File Path] Text(255), [Owner] Text(255), [SNo] Number)", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblFiles-UserGroups-FileSecurity] ([Host Name] TEXT(255), [SecShareName] Text(255),[SecFolder/FileName] TEXT(255), [SecFolder/FilePath] Text(255), [User Name] TEXT(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255),[Access Type] Text(255),[SID] Text(255),[Account Type] Text(255),[Member of] memo)", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblDomains1]       ([Domain Name] Text(25))", , adExecuteNoRecords)
                objConnection.execute("Create table [tblReportHostInputSettings] ([Domain Name] Text(255), [Report Name] Text(55), [Host Input Option] Number, [Profile Name] Text(150), [Profile Type] Number)", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblHostsListForObjectEnum]     ([TaskName] Text(255), [Host Name] Text(255), [Report Name] Text(50), [Enum Object Type] Text(40),[HostOption] Number,[ProfileName] text(255))", , adExecuteNoRecords)
                objConnection.execute("Create Table [tblProfileComputerList] ([Profile Name] Text(150), [Profile Type] Number, [Domain Name] Text(255), [Host Name] Text(255))", , adExecuteNoRecords)
                ' Set only after every table was created, so any failure above leaves the result
                ' False.
                CheckDB = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, mstrModuleName, "CheckDB")
        Finally
            ' Closes the connection whether or not table creation finished; a State of 0 means it
            ' is already closed.
            If Not objConnection Is Nothing Then
                If objConnection.State <> 0 Then objConnection.Close()
                objConnection = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Creates an empty Jet 4.0 database file at the given path through ADOX.Catalog; any error,
    ''' such as an existing file or a folder that cannot be written, returns False without logging.
    ''' </summary>
    Public Function CreateMDB(ByRef AStr_Path As String) As Boolean
        On Error GoTo ErrorMessage

        ' Starts True and only the error handler sets it False, so reaching the normal Exit
        ' Function means the file was created.
        CreateMDB = True

        Dim lConnectionObj As Object
        lConnectionObj = CreateObject("ADOX.Catalog")
        lConnectionObj.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AStr_Path)

        lConnectionObj = Nothing

        Exit Function

ErrorMessage:

        CreateMDB = False
        Exit Function


    End Function

#End Region
End Module
End Namespace
