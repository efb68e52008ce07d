Imports System.Data.SqlClient
Imports System.Runtime.InteropServices

''' <summary>
''' The enums, structures and helpers that the mGlob fragments and the other parts use under
''' mGlob. Each stands once here; the other spellings in this library point at these.
''' </summary>
Partial Public Module mGlob

    ' The data folder and resource name a DataHandler instance sets (GStr_Path, GStr_Resource),
    ' shared by every DataHandler of the process.
    Public GStr_AppPath As String
    Public GStr_ResourceName As String

    ''' <summary>
    ''' The account as a SID string ("S-1-5-..."), looked up on systemname (this computer when
    ''' empty); an empty string when it cannot be resolved.
    ''' </summary>
    Public Function GetAccountSid(ByVal username As String, ByVal systemname As String) As String
        Dim cbSid As Integer = 0
        Dim cchDomain As Integer = 0
        Dim peUse As Integer
        Dim pSid As IntPtr = IntPtr.Zero
        Dim pStr As IntPtr = IntPtr.Zero
        Dim result As String = String.Empty
        Try
            ' The first call only reports the buffer sizes needed.
            ActiveDirectoryObjectParser.LookupAccountName(systemname, username, IntPtr.Zero, cbSid, Nothing, cchDomain, peUse)
            If cbSid > 0 Then
                pSid = Marshal.AllocHGlobal(cbSid)
                Dim domain As New String(" "c, cchDomain)
                If ActiveDirectoryObjectParser.LookupAccountName(systemname, username, pSid, cbSid, domain, cchDomain, peUse) Then
                    If ActiveDirectoryObjectParser.ConvertSidToStringSid(pSid, pStr) Then
                        result = Marshal.PtrToStringAuto(pStr)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mGlob", "GetAccountSid")
        Finally
            If pSid <> IntPtr.Zero Then Marshal.FreeHGlobal(pSid)
            If pStr <> IntPtr.Zero Then Marshal.FreeHGlobal(pStr)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The back end held in ADConnectionManager.BackEndDatabase: 0 is the local Access file, 1 is
    ''' SQL Server.
    ''' </summary>
    Public Enum backendDatabase
        MSAccess = 0
        SQLServer = 1
    End Enum

    ''' <summary>
    ''' Written to and read from the IsSingleDatabaseSupported column of SQLServerDetails.xml:
    ''' True reads back as MultipleDB.
    ''' </summary>
    Public Enum SQLDatabaseCreation
        SingleDB = 0
        MultipleDB = 1
        ALREADY_EXISTS = SingleDB
        REQUIRED_CREATION = MultipleDB
    End Enum

    ''' <summary>ADConnectionManager.EnumerationMode: 0 is domain (network) enumeration, 1 is AD.</summary>
    Public Enum ADEnumerationMode
        NTFS_DOMAIN_ENUMERATION = 0
        ADModeEnumeration = 1
    End Enum

    ''' <summary>ADConnectionManager.CurrentAuthMode: 0 is Windows, 1 is SQL Server logon.</summary>
    Public Enum AuthenticationMode
        WindowsAuthentication = 0
        SQLAuthentication = 1
    End Enum

    ''' <summary>ADConnectionManager.DisplayModules, from the ShowModules column ("ShowAll" or not).</summary>
    Public Enum ModulesToDisplay
        ShowAll = 0
        ShowSpecified = 1
    End Enum

    ''' <summary>
    ''' The licence state CheckEval leaves in gFennodexEvalType. The program runs as an evaluation;
    ''' nothing sets None.
    ''' </summary>
    Public Enum FENNODEXEvalType
        None = 0
        Evaluation = 1
    End Enum

    ' ADO values, so these pass straight to the recordset objects.
    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    Public Enum CursorLocationEnum
        adUseNone = 1
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum SID_NAME_USAGE
        SidTypeUser = 1
        SidTypeGroup
        SidTypeDomain
        SidTypeAlias
        SidTypeWellKnownGroup
        SidTypeDeletedAccount
        SidTypeInvalid
        SidTypeUnknown
        SidTypeComputer
    End Enum

    Public Delegate Sub testEventHandler()

    Public Const NERR_Success As Integer = 0
    Public Const ERROR_ACCESS_DENIED As Integer = 5

    Public Enum Win32RetunvalueErrorCodeEnum
        ErrorSuccess = 0
    End Enum

    <Flags()>
    Public Enum DSGETDCNAME_FLAGS As Integer
        DS_FLAGS_NONE = 0
    End Enum

    Public Enum DSAddressType As Integer
        DS_INET_ADDRESS = 1
        DS_NETBIOS_ADDRESS = 2
    End Enum

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Public Structure DomainControllerInfo
        Public DomainControllerName As String
        Public DomainControllerAddress As String
        Public DomainControllerAddressType As DSAddressType
        Public DomainGuid As Guid
        Public DomainName As String
        Public DnsForestName As String
        Public Flags As Integer
        Public DcSiteName As String
        Public ClientSiteName As String
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure APPBARDATA
        Public cbSize As Integer
        Public hwnd As Integer
        Public uCallbackMessage As Integer
        Public uEdge As Integer
        Public rc As RECT
        Public lParam As Integer
    End Structure

    Public Structure BrowseInfo
        Public hWndOwner As Integer
        Public pIDLRoot As Integer
        Public pszDisplayName As Integer
        Public lpszTitle As Integer
        Public ulFlags As Integer
        Public lpfnCallback As Integer
        Public lParam As Integer
        Public iImage As Integer
    End Structure

    ' The About dialog's callbacks (see ShowAboutDialog).
    Private ReadOnly AppDataFolderChangedCallback As New ZalvaVikLib.VerifyLicense.UpdateApplicationFolder(AddressOf OnAppDataFolderChanged)
    Private ReadOnly LicenseActivatedCallback As New ZalvaVikLib.VerifyLicense.LicenseActivated(Sub(evalType, bSend) OnLicenseActivated(CType(evalType, FENNODEXEvalType), bSend))
    Private ReadOnly ProductUpgradeCallback As New ZalvaVikLib.VerifyLicense.UpgradeNow(AddressOf OnProductUpgrade)

    ''' <summary>
    ''' Sets the licence globals for a module. The program runs as an evaluation counted from its
    ''' first run (the record ZalvaVikLib keeps in the data folder, as EvalValidation does): the
    ''' evaluation type, the day of it, its length and whether it has expired. blnActivate opens the
    ''' activation, which always refuses.
    ''' </summary>
    Public Sub CheckEval(ByVal blnActivate As Boolean, ByVal strModuleName As String, ByVal strModuleVersion As String)
        Dim oLic As ZalvaVikLib.VerifyLicense
        Try
            If blnActivate Then
                Using frmActivate As New ZalvaVikLib.LicenseForm()
                    frmActivate.ShowDialog()
                End Using
            End If
            oLic = New ZalvaVikLib.VerifyLicense(CommonApplicationPath)
            gstrModuleName = strModuleName
            gstrModuleversion = strModuleVersion
            gFennodexEvalType = FENNODEXEvalType.Evaluation
            GB_FullVersion = False
            gstrLicenseType = "Evaluation"
            gstrLicenseDisplayName = "Evaluation"
            Select Case strModuleName
                Case "NTFS Security Auditor"
                    gstrAuditorLicenseType = gstrLicenseType
                Case "NTFS Security Manager"
                    gstrManagerLicenseType = gstrLicenseType
                Case "NTFS Change Auditor"
                    gstrChangeAuditorLicenseType = gstrLicenseType
            End Select
            giMaxEvalDays = ZalvaVikLib.VerifyLicense.EvaluationDays
            giNthEvalDay = CShort(Math.Min(oLic.GetCurrentDay(), Short.MaxValue))
            gblnEvalExpired = oLic.islicExpired
            gStr_EvalMesg = String.Format("This is day {0} of the {1}-day evaluation of {2}.", giNthEvalDay, giMaxEvalDays, strModuleName)
            GStr_EvalExpMesg = String.Format("The {0}-day evaluation of {1} has expired.", giMaxEvalDays, strModuleName)
            gstrLicenseDescription = gStr_EvalMesg
        Catch ex As Exception
            gblnEvalExpired = True
            WriteToLog(Err.Number, ex.Message, LOG_SOURCE_NAME, "CheckEval")
        End Try
    End Sub

    ''' <summary>Runs a statement on an open SQL connection; False when it is not open or fails.</summary>
    Public Function ExecuteQuery(ByVal SQLQuery As String, ByRef objcn As SqlConnection, Optional ByVal callingFunction As String = "") As Boolean
        Try
            If objcn IsNot Nothing AndAlso objcn.State = ConnectionState.Open Then
                Using objcmd As New SqlCommand(SQLQuery, objcn)
                    objcmd.CommandTimeout = 0
                    objcmd.ExecuteNonQuery()
                End Using
                Return True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message & "-" & SQLQuery & "Calling Function-" & callingFunction, LOG_SOURCE_NAME, "ExecuteQuery")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Base name of the suite's SQL Server database (as 019 DataHandler.SingleSQLDbName names it).
    ''' The machine suffix for one database per computer is added later by
    ''' ADConnectionManager.GetSQLDBName, so it is not added here.
    ''' </summary>
    Public Function GetDBNameForSQL(ByVal DatabaseCreation As SQLDatabaseCreation) As String
        Return "PelveraNTFSSecurityManagementSuite"
    End Function

    ''' <summary>The SQL Server database that holds the temporary (schedule-input) tables.</summary>
    Public Function GetTempDBNameForSQL(ByVal DatabaseCreation As SQLDatabaseCreation) As String
        Return GetDBNameForSQL(DatabaseCreation) & "Temp"
    End Function

    ''' <summary>Runs a statement on an open Access (OLE DB) connection; False when it fails.</summary>
    Public Function ExecuteOLEDBQuery(ByVal SQLQuery As String, ByRef objcn As OleDb.OleDbConnection, Optional ByVal callingFunction As String = "") As Boolean
        Try
            If objcn IsNot Nothing AndAlso objcn.State = ConnectionState.Open Then
                Using objcmd As New OleDb.OleDbCommand(SQLQuery, objcn)
                    objcmd.ExecuteNonQuery()
                End Using
                Return True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message & "-" & SQLQuery & "Calling Function-" & callingFunction, LOG_SOURCE_NAME, "ExecuteOLEDBQuery")
        End Try
        Return False
    End Function

    ''' <summary>Fills a table from an open SQL connection; Nothing when the query fails.</summary>
    Public Function OpenDataTableWithQuery(ByVal query As String, ByRef objCn As SqlConnection, Optional ByVal callingFunction As String = "") As DataTable
        Dim objdt As New DataTable
        Try
            If objCn IsNot Nothing AndAlso objCn.State = ConnectionState.Open Then
                Using objAdapter As New SqlDataAdapter(query, objCn)
                    objAdapter.Fill(objdt)
                End Using
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message & " - " & query, LOG_SOURCE_NAME, "OpenDataTableWithQuery() -" & callingFunction)
            objdt = Nothing
        End Try
        Return objdt
    End Function

End Module
