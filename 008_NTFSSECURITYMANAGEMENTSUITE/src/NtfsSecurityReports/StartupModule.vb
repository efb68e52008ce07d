' Starts up the reports application behind a splash screen. It checks that required COM components
' and two system OCX files are present, smoke-tests ADOX and ADO by building and deleting a
' throwaway Jet database, and prepares the Export and Settings folders. It then has data handlers
' create or check the local databases and, when SQL Server is the backend and its inputs validate,
' the SQL tables. Settings are read from XML files in the Settings folder into shared
' ADConnectionManager properties, which every later step reads to choose between the MS Access and
' SQL Server paths, so they must be loaded before the database checks. Three module-wide
' DataHandler instances are shared with the rest of the program.
Option Explicit On
Option Strict Off

Imports System.IO
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Friend Module StartupModule

    Private Const cModuleName = "NTFSSecurityManagementSuite-mMain"

    ''' <summary>
    ''' ANSI entry point of the Win32 call; it returns the file's attribute bits, which can be
    ''' tested against the FILE_ATTRIBUTE_* constants below with And.
    ''' </summary>
    Public Declare Function GetFileAttributes& Lib "kernel32" Alias "GetFileAttributesA" (ByVal lpFileName As String)

    ''' <summary>
    ''' Win32 file attribute bit values; each is a distinct single bit, so they combine with Or,
    ''' e.g. HIDDEN Or SYSTEM gives 6.
    ''' </summary>
    Public Const FILE_ATTRIBUTE_ARCHIVE As Short = 32
    Public Const FILE_ATTRIBUTE_HIDDEN As Short = 2
    Public Const FILE_ATTRIBUTE_READONLY As Short = 1
    Public Const FILE_ATTRIBUTE_SYSTEM As Short = 4
    Public giCheckEval As Short
    Public Const GB_EnableCompareTool As Boolean = False
    Public gblnSortColumn2 As Boolean
    ''' <summary>
    ''' Writes the shared Windows directory into lpBuffer and returns the number of characters
    ''' written, or 0 on failure; GetSysWinDir treats 0 as failure.
    ''' </summary>
    Private Declare Function GetSystemWindowsDirectory& Lib "kernel32" Alias "GetSystemWindowsDirectoryA" (ByVal lpBuffer As String, ByVal uSize As Integer)
    Private Const cDefaultCount As Short = 10

    ''' <summary>
    ''' Created when the module is first used; Initialize and InitializeForAppChanges assign fresh
    ''' instances to this field and the next one, so references taken earlier keep pointing at the
    ''' old objects.
    ''' </summary>
    Public GObj_DataHandler As New NTFSAuditorManager.DataHandler()
    Public Gobj_Manager_DataHandler As New NTFSManagerAnalyser.DataHandler()
    ''' <summary>
    ''' Unlike the two fields above, this handler is not reassigned anywhere in this module.
    ''' </summary>
    Public GObj_ChangeAudit_DataHandler As New NTFSChangeAuditorAnalyser.DataHandler()
    Public iEnumerationMode As Integer = 0

    ''' <summary>
    ''' Shows the About dialog modally, then returns False only when the global evaluation type
    ''' equals None and True for any other value.
    ''' </summary>
    Public Function AskForRegister() As Boolean
        AboutForm.ShowDialog()
        ' Resetting the default instance means the next use of AboutForm creates a new form.
        AboutForm = Nothing
        AskForRegister = IIf(mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.None, False, True)
    End Function

    ''' <summary>
    ''' Probes each ProgID in the list with CreateObject. Any failure sets the result to False and
    ''' appends one line to a report, which is then appended to the error log and shown in a message
    ''' box. On Error Resume Next absorbs every error, so Err.Number after each call is the only
    ''' failure signal.
    ''' </summary>
    Public Function CheckRequiredDlls_tmp() As Boolean
        On Error Resume Next
        Const cMSHFlxGrdOCX As String = "FENNODEXUserCtrl.FENNODEXProgBar"
        Dim lIndex As Short
        CheckRequiredDlls_tmp = True
        Dim lObj As Object 'dll Object
        Dim lErrStr As String
        Dim lRequiredDlls As Object
        lRequiredDlls = New Object() {"ADODB.Connection", "ADOX.Catalog", "ADODB.Recordset", "NTFSSecAuditorRPT.ARKStandardReports", "NTFSSecSuiteSupport.ARKInfo", "NTFSSecSuiteScheduleMgr.JobScheduler", "FennodexARK70Lic.Fennodex_ARK70Evaluation"}
        lErrStr = "Date: " & Now & vbCrLf & "The following dll(s)/ocx(s) not found/not registered properly" & vbCrLf & vbCrLf

        For lIndex = 0 To UBound(lRequiredDlls)
            ' Clearing before each attempt keeps an error left by the previous ProgID from being
            ' counted against this one.
            Err.Clear()
            lObj = CreateObject(CStr(lRequiredDlls(lIndex)))
            If Err.Number Then
                CheckRequiredDlls_tmp = False
                If lRequiredDlls(lIndex) <> cMSHFlxGrdOCX Then
                    ' Left up to the first dot keeps the dot, so "ADODB.Connection" (InStr returns
                    ' 6) gives "ADODB." and the line reads "ADODB.dll - <hex code> -
                    ' <description>".
                    lErrStr = lErrStr & Left(lRequiredDlls(lIndex), InStr(lRequiredDlls(lIndex), ".")) & "dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
                Else
                    ' This branch writes the error number in decimal rather than hex.
                    lErrStr = lErrStr & Left(lRequiredDlls(lIndex), InStr(lRequiredDlls(lIndex), ".")) & "OCX - " & Err.Number & " - " & Err.Description & vbCrLf
                End If
            End If
            lObj = Nothing
        Next

        ' These handlers are created with New, not CreateObject; the checks below only add text to
        ' the report and leave the return value alone, so by themselves they never trigger the log
        ' write or the message.
        lObj = New NTFSAuditorManager.DataHandler()
        If lObj Is Nothing Then
            lErrStr = lErrStr & "NTFSAuditorManager.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
        End If
        lObj = Nothing
        lObj = New NTFSSuiteDomainScanner.ScanProfile()
        If lObj Is Nothing Then
            lErrStr = lErrStr & "ARKDomainScanner70.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
        End If
        lObj = Nothing
        lObj = New NTFSSecurityManagementSuiteCommon.ConnectionManager
        If lObj Is Nothing Then
            lErrStr = lErrStr & "ARKConnMgr70.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
        End If
        lObj = Nothing

        ' The report is written only when a ProgID failed; it then also carries any lines the New
        ' checks added.
        If CheckRequiredDlls_tmp = False Then
            Dim lInt As Short
            ' FreeFile supplies an unused file number; opening for Append creates the log if
            ' needed and keeps earlier entries.
            lInt = FreeFile()
            FileOpen(lInt, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), OpenMode.Append)
            PrintLine(lInt, lErrStr)
            FileClose(lInt)
            MsgBox(lErrStr, MsgBoxStyle.OkOnly, "PelveraNTFSSecurityManagementSuite - Error")
        End If

    End Function

    ''' <summary>
    ''' Same probing as CheckRequiredDlls_tmp, with a different last ProgID and one more New-based
    ''' check for the manager analyser handler; a failed domain scanner check is also written to the
    ''' log straight away.
    ''' </summary>
    Public Function CheckRequiredDlls() As Boolean
        On Error Resume Next
        Const cMSHFlxGrdOCX As String = "FENNODEXUserCtrl.FENNODEXProgBar"

        Dim lIndex As Short
        CheckRequiredDlls = True
        Dim lObj As Object 'dll Object
        Dim lErrStr As String
        Dim lRequiredDlls As Object

        lRequiredDlls = New Object() {"ADODB.Connection", "ADOX.Catalog", "ADODB.Recordset", "NTFSSecAuditorRPT.ARKStandardReports", "NTFSSecSuiteSupport.ARKInfo", "NTFSSecSuiteScheduleMgr.JobScheduler", "NTFSSecDomainScannerHelper.ScanProfileHelper"}
        lErrStr = "Date: " & Now & vbCrLf & "The following dll(s)/ocx(s) not found/not registered properly" & vbCrLf & vbCrLf

        For lIndex = 0 To UBound(lRequiredDlls)
            Err.Clear()
            lObj = CreateObject(CStr(lRequiredDlls(lIndex)))
            If Err.Number Then
                CheckRequiredDlls = False
                If lRequiredDlls(lIndex) <> cMSHFlxGrdOCX Then
                    lErrStr = lErrStr & Left(lRequiredDlls(lIndex), InStr(lRequiredDlls(lIndex), ".")) & "dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
                Else
                    lErrStr = lErrStr & Left(lRequiredDlls(lIndex), InStr(lRequiredDlls(lIndex), ".")) & "OCX - " & Err.Number & " - " & Err.Description & vbCrLf
                End If
            End If
            lObj = Nothing
        Next

        lObj = New NTFSAuditorManager.DataHandler()
        If lObj Is Nothing Then
            lErrStr = lErrStr & "NTFSAuditorManager.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
        End If
        lObj = Nothing
        lObj = New NTFSSuiteDomainScanner.ScanProfile()
        If lObj Is Nothing Then
            lErrStr = lErrStr & "NTFSSecurityManagementSuiteDomainScanner.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
            ' Err still holds the number and description from the failed construction at this
            ' point, so they go to the log unchanged.
            mGlob.WriteToLog(Err.Number, Err.Description, "check domain scanner", "test")
        End If
        lObj = Nothing
        lObj = New NTFSSecurityManagementSuiteCommon.ConnectionManager
        If lObj Is Nothing Then
            lErrStr = lErrStr & "NTFSAuditorConnMgr.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
        End If
        lObj = Nothing

        lObj = New NTFSManagerAnalyser.DataHandler
        If lObj Is Nothing Then
            lErrStr = lErrStr & "Pelvera.NTFSManager.Analyser.dll - " & Hex(Err.Number) & " - " & Err.Description & vbCrLf
        End If
        lObj = Nothing

        If CheckRequiredDlls = False Then
            Dim lInt As Short
            lInt = FreeFile()
            FileOpen(lInt, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), OpenMode.Append)
            PrintLine(lInt, lErrStr)
            FileClose(lInt)
            MsgBox(lErrStr, MsgBoxStyle.OkOnly, "PelveraNTFSSecurityManagementSuite - Error")
        End If

    End Function

    ''' <summary>
    ''' Looks in System32 under the Windows directory for each listed OCX file and returns the full
    ''' paths of those not found, each followed by vbCrLf. The result is empty when all files exist
    ''' or when no Windows directory can be found.
    ''' </summary>
    Public Function CheckOtherOcx() As String
        On Error Resume Next
        Dim strFile As String
        Dim lIndex As Short
        Dim OtherOCX As String
        Dim lerrStr As String
        Dim lObj As Object
        Dim FilesToCheck As Object
        Dim lWinDir As New FixedLengthString(255)
        Dim strWinDir As String

        strWinDir = ""
        lerrStr = ""
        strFile = ""
        FilesToCheck = New Object() {"MSFLXGRD.OCX", "MSHFLXGD.OCX"}
        CheckOtherOcx = ""
        OtherOCX = ""
        ' The Win32 call is tried first and the SystemRoot variable is the fallback; only the
        ' fallback warns the user, and only when the variable exists but trims to nothing.
        If GetSysWinDir(strWinDir) Then
            strWinDir = strWinDir & "\System32\"
        ElseIf GetEnvVariable("SystemRoot", strWinDir) Then
            If Len(Trim(strWinDir)) = 0 Then
                MsgBox("Unable to retrieve the Windows Directory for checking existence of Windows System files." & vbCrLf & "PelveraNTFSSecurityManagementSuite may not work properly.", MsgBoxStyle.Information, "PelveraNTFSSecurityManagementSuite - Error")
                Exit Function
            End If
            strWinDir = strWinDir & "\System32\"
        Else
            Exit Function
        End If

        'Check WinDir for ocx file existence
        OtherOCX = ""
        For lIndex = 0 To UBound(FilesToCheck)
            ' Including ReadOnly, Hidden and System lets Dir$ also match files that carry those
            ' attributes, which a plain Dir$ call skips; an empty result means the file is
            ' missing. With C:\Windows the first probe is C:\Windows\System32\MSFLXGRD.OCX.
            If Len(Dir$(strWinDir & FilesToCheck(lIndex), FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
                OtherOCX = OtherOCX & strWinDir & FilesToCheck(lIndex) & vbCrLf
            End If
        Next

        If Len(OtherOCX) > 0 Then
            CheckOtherOcx = OtherOCX
        End If
    End Function

    ''' <summary>
    ''' Reads an environment variable into a 255-character buffer. A return of 0 gives False with
    ''' lValue empty; otherwise NUL characters are removed from the buffer text and True is
    ''' returned. Any runtime error is logged and also gives False.
    ''' </summary>
    Private Function GetEnvVariable(ByVal lRegKey As Object, ByRef lValue As String) As Boolean
        On Error GoTo EH
        Dim lRet As Integer
        Dim lData As New FixedLengthString(255)
        GetEnvVariable = True
        lValue = ""

        ' A positive return from the API is the only success test used.
        lRet = GetEnvironmentVariable(CStr(lRegKey), lData.Value, 255)
        If lRet > 0 Then
            lValue = Replace(lData.Value, vbNullChar, "", , , vbBinaryCompare)
        Else
            lValue = ""
            Return (False)
        End If
        Exit Function
EH:
        mGlob.WriteToLog(Err.Number, Err.Description, "mMain", "GetEnvVariable")
        Return (False)
    End Function

    Public Declare Function GetEnvironmentVariable& Lib "kernel32" Alias "GetEnvironmentVariableA" (ByVal lpName As String, ByVal lpBuffer As String, ByVal nSize As Integer)

    ''' <summary>
    ''' Same pattern as GetEnvVariable for the Windows directory: 0 from the API gives False and an
    ''' empty strPath, otherwise NULs are stripped from the buffer text and True is returned.
    ''' </summary>
    Public Function GetSysWinDir(ByRef strPath As String) As Boolean
        On Error GoTo EH
        Dim lRet As Integer
        Dim lData As New FixedLengthString(255)
        GetSysWinDir = True

        lRet = GetSystemWindowsDirectory(lData.Value, 255)
        If lRet > 0 Then
            strPath = Replace(lData.Value, vbNullChar, "", , , vbBinaryCompare)
        Else
            strPath = ""
            Return (False)
        End If
        Exit Function
EH:
        mGlob.WriteToLog(Err.Number, Err.Description, "mMain", "GetSysWinDir")
        Return (False)
    End Function

    ''' <summary>
    ''' Deletes leftover database files and proves that ADOX and ADO with the Jet 4.0 provider can
    ''' create, open, write to and remove a database. It then has a fresh auditor DataHandler check
    ''' the local databases and, for a validated SQL Server backend, the SQL tables. Each smoke-test
    ''' failure shows a message and ends the whole process with End.
    ''' </summary>
    Public Sub CheckMDAC()
        On Error Resume Next
        Dim lCat As Object
        Dim lConn As Object
        Dim objDataHandler As NTFSAuditorManager.DataHandler

        frmSplash.Lbldbcheck.Text = "Removing old information"
        frmSplash.Refresh()

        ' Wildcard deletes in the application folder; when nothing matches, Kill raises an error
        ' that On Error Resume Next absorbs, and the Err.Clear below discards it so the next check
        ' starts clean.
        Kill(mGlob.CurrentPath("*.ldb", True))
        Kill(mGlob.CurrentPath("*.ark", True))
        Kill(mGlob.CurrentPath("*.mdb", True))

        Err.Clear()

        frmSplash.Lbldbcheck.Text = "Checking data access components..."
        frmSplash.Refresh()
        ' Creating the catalog object first confirms ADOX is registered before any file is
        ' written.
        lCat = CreateObject("ADOX.Catalog")
        If Err.Number Then
            MsgBox("Unable to create MDAC component." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            End
        End If
        ' Creates an empty Jet database file named Test.mdb in the application folder.
        lCat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source =" & mGlob.CurrentPath("Test.mdb", True))
        If Err.Number Then
            MsgBox("Unable to create test database." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            ' Removes any partial file before the process ends.
            Kill(mGlob.CurrentPath("test.mdb", True))
            lCat = Nothing
            End
        End If
        lCat = Nothing

        lConn = CreateObject("ADODB.Connection")
        If Err.Number Then
            MsgBox("Unable to create MDAC component." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            End
        End If
        ' DoEvents lets the splash form repaint between the slow steps.
        System.Windows.Forms.Application.DoEvents()

        If Not ReportHelpers.OpenConnection(lConn, mGlob.CurrentPath("Test.mdb", True)) Then
            MsgBox("Unable to open the test database." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            ReportHelpers.CloseConnection(lConn)
            Kill(mGlob.CurrentPath("test.mdb", True))
            End
        End If
        System.Windows.Forms.Application.DoEvents()

        ' The table has text, integer, logical and memo columns so each Jet type is exercised; the
        ' insert below writes one row with a value for every column.
        lConn.Execute("Create table [test table] ([field one] text(12), [field two] integer, [field three] logical, [field four] Memo)")
        If Err.Number Then
            MsgBox("Unable to create table." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical)
            ReportHelpers.CloseConnection(lConn)
            Kill(mGlob.CurrentPath("test.mdb", True))
            End
        End If
        System.Windows.Forms.Application.DoEvents()

        lConn.Execute("insert into [test table] values ('one', 2, true,'Test')")
        If Err.Number Then
            MsgBox("Unable to insert data.", MsgBoxStyle.Critical)
            ReportHelpers.CloseConnection(lConn)
            Kill(mGlob.CurrentPath("test.mdb", True))
            End
        End If
        ' The connection is closed before the delete because Jet keeps the database file open
        ' while connected.
        ReportHelpers.CloseConnection(lConn)

        Kill(mGlob.CurrentPath("test.mdb", True))

        Err.Clear()
        frmSplash.Lbldbcheck.Text = "Checking default databases...."
        frmSplash.Refresh()
        Err.Clear()
        ' Under On Error Resume Next a failed constructor only leaves Err set, so Err is cleared
        ' just above and tested here.
        objDataHandler = New NTFSAuditorManager.DataHandler()
        If Err.Number Then
            MsgBox("The dependency file, NTFSAuditorManager.dll is missing", MsgBoxStyle.Critical, mVariables.GStr_MsgCap)
            End
        End If
        ' GStr_Path is assigned before any CheckDb call, the same order every routine in this
        ' module uses.
        objDataHandler.GStr_Path = mGlob.CurrentPath("", True)
        ' The archive's report keys (Archive.src) come first: the Filter file fills its
        ' tblPrimaryKeyList from them.
        objDataHandler.CheckDb("Archive")
        ' Called on the shared manager handler rather than objDataHandler, between the Archive and
        ' Filter checks.
        Gobj_Manager_DataHandler.UpdateNewPrimaryKeys()
        objDataHandler.CheckDb("DomainList")
        objDataHandler.CheckDb("Filter")
        objDataHandler.CheckDb("TempScheduleInfo")
        objDataHandler.CheckDb("EvalSettings")

        ' SQL database names are derived from the creation mode first; the SQL tables are checked
        ' only when IsValidDBInputs accepts the server, auth flag and credentials. CurrentAuthMode
        ' 0 is passed as True, the mode InitializeForAppChanges sets for Windows authentication.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            mGlob.DBNameforSQL = mGlob.GetDBNameForSQL(ADConnectionManager.SQLDatabaseCreation)
            mGlob.TempDBNameforSQL = mGlob.GetTempDBNameForSQL(ADConnectionManager.SQLDatabaseCreation)
            If ReportHelpers.IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = 0, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                objDataHandler.CheckSQLDBTables("DomainList")
                objDataHandler.CheckSQLDBTables("Filter")
                objDataHandler.CheckSQLDBTables("TempScheduleInfo")
                objDataHandler.CheckSQLDBTables("EvalSettings")
            End If
        End If

        objDataHandler = Nothing


    End Sub

    ''' <summary>
    ''' Prepares folders, the shared connection manager, the data handlers and the databases for a
    ''' session. ADConnectionManager's backend type and SQL credentials must already be filled,
    ''' since every SQL branch reads them. On Error Resume Next lets later steps run after a failed
    ''' one; the only early exit is when the SQL recordset cannot be opened.
    ''' </summary>
    Public Sub Initialize()
        On Error Resume Next

        Dim objARKInfo As Object
        Dim lRs As Object = Nothing
        Dim lCon As Object = Nothing

        Dim bttbl As String
        ' MkDir raises an error when the folder already exists, so existence is tested first.
        If Not System.IO.Directory.Exists(mGlob.CurrentPath("Export", True)) Then
            MkDir(mGlob.CurrentPath("Export", True))

        End If

        If Not System.IO.Directory.Exists(mGlob.CurrentPath("Settings", True)) Then
            MkDir(mGlob.CurrentPath("Settings", True))
        End If

        ' A new connection manager replaces any earlier one before the scan profiles are rebuilt
        ' from favorites.
        NTFSSecurityManagementSuiteCommon.mVariables.gobjConnectionMGR = New ConnectionManager()
        ReportHelpers.CreateScanProfileFromFavorites()

        ' Fresh handlers replace the module-level instances.
        GObj_DataHandler = New NTFSAuditorManager.DataHandler()
        Gobj_Manager_DataHandler = New NTFSManagerAnalyser.DataHandler()
        frmSplash.Refresh()
        ' The same four tables are emptied in the local NTFSSAMain.lst database here and, for SQL
        ' Server, through ZapSQLTable at the end of the routine, so domain and server lists start
        ' empty on either backend.
        bttbl = "tblDomains"
        ReportHelpers.DeleteTableRows(bttbl, mGlob.CurrentPath("NTFSSAMain.lst", True), "")
        bttbl = "tblServers"
        ReportHelpers.DeleteTableRows(bttbl, mGlob.CurrentPath("NTFSSAMain.lst", True), "")
        bttbl = "tblADDomains"
        ReportHelpers.DeleteTableRows(bttbl, mGlob.CurrentPath("NTFSSAMain.lst", True), "")
        bttbl = "tblADServers"
        ReportHelpers.DeleteTableRows(bttbl, mGlob.CurrentPath("NTFSSAMain.lst", True), "")



        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            mGlob.DBNameforSQL = mGlob.GetDBNameForSQL(ADConnectionManager.SQLDatabaseCreation)
            mGlob.TempDBNameforSQL = mGlob.GetTempDBNameForSQL(ADConnectionManager.SQLDatabaseCreation)
            If ReportHelpers.IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = 0, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                frmSplash.Lbldbcheck.Text = "Creating SQL databases..."
                frmSplash.Refresh()


                GObj_DataHandler.CheckSQLDBTables("DomainList")
                GObj_DataHandler.CheckSQLDBTables("Filter")
                GObj_DataHandler.CheckSQLDBTables("TempScheduleInfo")
                GObj_DataHandler.CheckSQLDBTables("EvalSettings")
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
                GObj_DataHandler.CheckSQLDBTables("Power Search")
                GObj_DataHandler.CheckSQLDBTables("SavedShareProfile")
                GObj_DataHandler.CheckSQLDBTables("SavedUserProfile")
                GObj_DataHandler.CheckSQLDBTables("SavedProfiles")
            End If
        End If

        ReportHelpers.TreeLastRefreshed = Now

        ' Late-bound COM helper: its members are resolved at run time, so a missing member shows
        ' up only as an error that On Error Resume Next absorbs.
        objARKInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
        objARKInfo.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)

        ' With MS Access the helper is marked as MDB and reads the local list file; with SQL
        ' Server it is given an open recordset on the domains table instead.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objARKInfo.IsMDB = True
            objARKInfo.GetDomainList(mGlob.CurrentPath("NTFSSAMain.lst", True))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = 0, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                objARKInfo.IsMDB = False

                GObj_DataHandler.CheckSQLDBTables("DomainList")

                ' WHERE 1=2 matches no rows, so the recordset carries only the table's columns. If
                ' it cannot be opened, Initialize ends here, skipping the printer check, the local
                ' CheckDb calls and the SQL cleanup below.
                If ReportHelpers.GetSQLRecordSet(lCon, lRs, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & "MainDBtblDomains] where 1=2") = False Then
                    Exit Sub
                End If
                objARKInfo.rsSQLConnct = lRs
                objARKInfo.GetDomainList(mGlob.CurrentPath("NTFSSAMain.lst", True))
            End If
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ReportHelpers.CloseRecordsetEx(lRs)
            ReportHelpers.CloseDBConnectionEx(lCon)
        End If
        objARKInfo = Nothing

        If mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
        End If
        frmSplash.Refresh()
        ' Reset first because HasPrinter only ever sets the flag to True.
        MainForm.ISPrinterAvailable = False
        Call HasPrinter()
        ' Each handler gets its own GStr_Path before its CheckDb calls; the auditor handler checks
        ' more databases than the manager handler here.
        GObj_DataHandler.GStr_Path = mGlob.CurrentPath("", True)
        GObj_DataHandler.CheckDb("Filter")
        Gobj_Manager_DataHandler.GStr_Path = mGlob.CurrentPath("", True)
        Gobj_Manager_DataHandler.CheckDb("Filter")
        frmSplash.Lbldbcheck.Text = "Creating databases..."
        frmSplash.Refresh()
        GObj_DataHandler.CheckDb("DomainList")
        GObj_DataHandler.CheckDb("Enumerator")
        GObj_DataHandler.CheckDb("Power Search")
        GObj_DataHandler.CheckDb("SavedShareProfile")
        GObj_DataHandler.CheckDb("SavedUserProfile")
        GObj_DataHandler.CheckDb("SavedProfiles")
        GObj_DataHandler.CheckDb("Hosts")
        Gobj_Manager_DataHandler.CheckDb("DomainList")
        Gobj_Manager_DataHandler.CheckDb("Enumerator")
        Gobj_Manager_DataHandler.CheckDb("Power Search")
        Gobj_Manager_DataHandler.CheckDb("Manager Power Search")

        ' SQL counterparts of the four DeleteTableRows calls above; each name is built from the
        ' GetSQLTablesName prefix plus the table name and wrapped in brackets so it stays one
        ' identifier.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = 0, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "MainDBtblDomains]", ADConnectionManager.GetSQLDBName, "")
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "MainDBtblServers]", ADConnectionManager.GetSQLDBName, "")
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "MainDBtblADDomains]", ADConnectionManager.GetSQLDBName, "")
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "MainDBtblADServers]", ADConnectionManager.GetSQLDBName, "")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets MainForm.ISPrinterAvailable to True when at least one printer is installed. With none,
    ''' the loop body never runs and the flag keeps its earlier value, which is why both callers
    ''' reset it to False first.
    ''' </summary>
    Public Sub HasPrinter()
        On Error Resume Next
        Dim lV As Object
        For Each lV In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            MainForm.ISPrinterAvailable = True
        Next

    End Sub

    ''' <summary>
    ''' Creates the error log with a header on first use; later calls open and close the file
    ''' without writing anything.
    ''' </summary>
    Public Sub InitLog()
        On Error Resume Next
        Dim lInt As Short
        Dim lNewFile As Boolean

        lInt = FreeFile()
        ' Existence is tested before FileOpen because opening for Append creates the file, after
        ' which it would always look existing.
        lNewFile = (Len(Dir(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))) = 0)
        FileOpen(lInt, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), OpenMode.Append)

        If lNewFile Then
            PrintLine(lInt, Space(24) & "Pelvera NTFS Security Management Suite" & Space(1) & "Error Log")
            PrintLine(lInt, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(lInt, "Copyright © 2014-2016 Pelvera Software Systems Private Limited. All Rights Reserved.")
            PrintLine(lInt, "-----------------------------------------------------------------------------------------------------------")
            PrintLine(lInt, "Current Computer   : " & Environ("COMPUTERNAME"))
            ' GetOs is given the local computer name read from the COMPUTERNAME environment
            ' variable.
            PrintLine(lInt, "Operating System : " & GObj_DataHandler.GetOs(Environ("COMPUTERNAME")))
            PrintLine(lInt, "-----------------------------------------------------------------------------------------------------------")
        End If
        FileClose(lInt)

    End Sub

    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Public Const SW_SHOWNORMAL As Short = 1

    ''' <summary>
    ''' Loads saved domain connection profiles from an XML file into
    ''' ADConnectionManager.ConnectionTable, replacing the previous table. A missing file or a file
    ''' with no tables leaves the current table as it was. Exceptions are logged and swallowed; rows
    ''' processed before a failure keep their changes.
    ''' </summary>
    Public Sub ReadExistingConnection(ByVal strFilePath As String)
        Dim blnIsValidLogon As Boolean
        Dim blnIsCredentialSaved As Boolean
        Dim objConnection As New DataSet("CONNECTIONPROFILE")
        Dim objRows As DataRow()
        Dim dr As DataRow
        Dim ex As Exception
        Try
            If Not File.Exists(strFilePath) Then
                Exit Sub
            End If
            objConnection.ReadXml(strFilePath)
            If objConnection.Tables.Count <= 0 Then
                Exit Sub
            End If
            If objConnection.Tables.Count > 0 Then
                ' Tables returns Nothing when no table is named Profile Details; ConnectionTable
                ' becomes Nothing and the next line throws into the catch.
                ADConnectionManager.ConnectionTable = objConnection.Tables("Profile Details")

                ' A primary key on Domain Name allows lookups with Rows.Find; setting it throws if
                ' two rows share a domain name.
                If ADConnectionManager.ConnectionTable.Columns.Contains("Domain Name") Then
                    ADConnectionManager.ConnectionTable.PrimaryKey = New DataColumn() {ADConnectionManager.ConnectionTable.Columns("Domain Name")}
                End If

                ' Files without an IsServer column get one added, holding DBNull in every existing
                ' row.
                If Not ADConnectionManager.ConnectionTable.Columns.Contains("IsServer") Then
                    ADConnectionManager.ConnectionTable.Columns.Add("IsServer", Type.GetType("System.Boolean"))
                End If

                For Each dr In ADConnectionManager.ConnectionTable.Rows
                    blnIsValidLogon = CBool(dr("Is LogonContext"))
                    blnIsCredentialSaved = CBool(dr("Is Credential Saved"))

                    ' A row keeps its saved status only when both flags are True; for example a
                    ' logon-context row without a saved credential is marked Not Connected. CBool
                    ' on DBNull throws, ending the loop through the catch.
                    If Not blnIsValidLogon Or Not blnIsCredentialSaved Then
                        dr.Item("Connection Status") = "Not Connected"
                    End If
                Next
            End If

            If ADConnectionManager.ConnectionTable.Rows.Count <= 0 Then
                Exit Sub
            End If


        Catch ex
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "LoadExistingConnection")
        Finally
            objRows = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes ConnectionTable back to the XML file only if that file already exists; when it is
    ''' missing nothing is written.
    ''' </summary>
    Public Sub WriteExistingConnection(ByVal strFilePath As String)
        Try
            If Not File.Exists(strFilePath) Then
                Exit Sub
            End If
            Call ADConnectionManager.ConnectionTable.WriteXml(strFilePath)
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "WriteExistingConnection")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as ReadExistingConnection for forest profiles, keyed on DC Name and without adding
    ''' an IsServer column.
    ''' </summary>
    Public Sub ReadExistingForestConnection(ByVal strFilePath As String)
        Dim blnIsValidLogon As Boolean
        Dim blnIsCredentialSaved As Boolean
        Dim objConnection As New DataSet("FORESTPROFILE")
        Dim objRows As DataRow()
        Dim dr As DataRow
        Dim ex As Exception
        Try
            If Not File.Exists(strFilePath) Then
                Exit Sub
            End If
            objConnection.ReadXml(strFilePath)
            If objConnection.Tables.Count <= 0 Then
                Exit Sub
            End If
            If objConnection.Tables.Count > 0 Then
                ADConnectionManager.ForestConnectionTable = objConnection.Tables("Profile Details")

                If ADConnectionManager.ForestConnectionTable.Columns.Contains("DC Name") Then
                    ADConnectionManager.ForestConnectionTable.PrimaryKey = New DataColumn() {ADConnectionManager.ForestConnectionTable.Columns("DC Name")}
                End If

                For Each dr In ADConnectionManager.ForestConnectionTable.Rows
                    blnIsValidLogon = CBool(dr("Is LogonContext"))
                    blnIsCredentialSaved = CBool(dr("Is Credential Saved"))

                    If Not blnIsValidLogon Or Not blnIsCredentialSaved Then
                        dr.Item("Connection Status") = "Not Connected"
                    End If
                Next
            End If

            If ADConnectionManager.ForestConnectionTable.Rows.Count <= 0 Then
                Exit Sub
            End If
        Catch ex
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "ReadExistingForestConnection")
        Finally
            objRows = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as WriteExistingConnection: only an existing file is overwritten.
    ''' </summary>
    Public Sub WriteExistingForestConnection(ByVal strFilePath As String)
        Try
            If Not File.Exists(strFilePath) Then
                Exit Sub
            End If
            Call ADConnectionManager.ForestConnectionTable.WriteXml(strFilePath)
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "WriteExistingForestConnection")
        End Try
    End Sub

    ''' <summary>
    ''' Reads SQL Server settings by column position from the first table: 0 is the server name, 1
    ''' the user name, 2 a flag choosing the auth mode. Every row overwrites the same properties, so
    ''' the last row wins.
    ''' </summary>
    Public Sub ReadExistingSettingsInfo(ByVal strFilePath As String)
        Dim objConnection As New DataSet("SQLServerPROFILE")
        Dim objRows As DataRow()
        Dim objCon As DataTable
        Dim dr As DataRow
        Dim ex As Exception
        Try
            If Not File.Exists(strFilePath) Then
                Exit Sub
            End If
            objConnection.ReadXml(strFilePath)
            If objConnection.Tables.Count <= 0 Then
                Exit Sub
            End If
            If objConnection.Tables.Count > 0 Then
                objCon = objConnection.Tables(0)
                If objCon Is Nothing Then Exit Sub
                For Each dr In objCon.Rows
                    ADConnectionManager.SQLServerName = dr.Item(0).ToString()
                    ' The comparison ignores letter case, so "True" or "TRUE" gives mode 1, while
                    ' "false" or "yes" gives mode 0.
                    If String.Equals(CStr(dr.Item(2)), "true", StringComparison.InvariantCultureIgnoreCase) Then
                        ADConnectionManager.CurrentAuthMode = 1
                    Else
                        ADConnectionManager.CurrentAuthMode = 0
                    End If
                    ADConnectionManager.SQLServerUserName = dr.Item(1).ToString()
                Next
            End If

        Catch ex
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "ReadExistingSettingsInfo")
        Finally
            objRows = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the DATABASE text of the first row in Database Details whose DATABASE value differs
    ''' from the one built by mGlob.Quotes; the ByRef arguments receive the auth flag, server name,
    ''' user name and database-count flag from that same row. With no file, no tables or no matching
    ''' row the ByRef arguments stay unchanged. A missing Database Details table makes Tables return
    ''' Nothing and the call throws into the catch.
    ''' </summary>
    Public Function FindDatabase(ByVal FilePath As String, ByRef blnIsWindows As Boolean, ByRef strSQLServerName As String, ByRef strSQlServerUserName As String, ByRef IsMUltipleDb As Boolean) As String
        Dim objConnection As DataSet
        Dim objRows As DataRow()
        Dim strStr As String
        strStr = String.Empty
        objConnection = New DataSet("DATABASEPROFILE")
        Dim dr As DataRow
        Dim ex As Exception
        Try
            If Not File.Exists(FilePath) Then
                Return strStr
            End If
            objConnection.ReadXml(FilePath)
            If objConnection.Tables.Count <= 0 Then
                Return strStr
            End If
            objRows = objConnection.Tables("Database Details").Select("[DATABASE]<>" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(""))
            For Each dr In objRows
                strStr = dr("DATABASE").ToString()
                blnIsWindows = CBool(dr("Iswindows").ToString())
                strSQLServerName = dr("SQLServerName").ToString()
                strSQlServerUserName = dr("SQLServerUserName").ToString()
                ' Files with more than five columns carry IsSingleDatabaseSupported; files with
                ' five or fewer get True. InitializeForAppChanges maps True to SingleDB.
                If objConnection.Tables("Database Details").Columns.Count > 5 Then
                    IsMUltipleDb = CBool(dr("IsSingleDatabaseSupported").ToString())
                Else
                    IsMUltipleDb = True
                End If
                ' Returning inside the loop means only the first matching row is used.
                Return strStr

            Next

        Catch ex
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-mMain", "FindDatabase")
        End Try
        Return strStr
    End Function


    ''' <summary>
    ''' Same lookup as FindDatabase, but it filters on ShowModules and returns that column from the
    ''' first matching row.
    ''' </summary>
    Public Function FindShowModules(ByVal FilePath As String) As String
        Dim objConnection As DataSet
        Dim objRows As DataRow()
        Dim strStr As String
        strStr = String.Empty
        objConnection = New DataSet("DATABASEPROFILE")
        Dim dr As DataRow
        Dim ex As Exception
        Try
            If Not File.Exists(FilePath) Then
                Return strStr
            End If
            objConnection.ReadXml(FilePath)
            If objConnection.Tables.Count <= 0 Then
                Return strStr
            End If
            objRows = objConnection.Tables("Database Details").Select("[ShowModules]<>" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(""))
            For Each dr In objRows
                strStr = dr("ShowModules").ToString()
                Return strStr

            Next

        Catch ex
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-mMain", "ShowModules")
        End Try
        Return strStr
    End Function


    ''' <summary>
    ''' Returns True only after both values are read from the first matching row. A missing or
    ''' unconvertible column is logged and gives False, though LastlogonFilterDate may already be
    ''' set when only the second read fails.
    ''' </summary>
    Public Function FindLastlogonFilterDate(ByVal FilePath As String, ByRef LastlogonFilterDate As Integer, ByRef IncludeLastlogonFilterDate As Boolean) As Boolean
        Dim objConnection As DataSet
        Dim blnIsReadSuceess As Boolean
        Dim objRows As DataRow()
        Dim strStr As String
        strStr = String.Empty
        objConnection = New DataSet("DATABASEPROFILE")
        Dim dr As DataRow
        blnIsReadSuceess = False
        Dim ex As Exception
        Try
            If Not File.Exists(FilePath) Then
                Return blnIsReadSuceess
            End If
            objConnection.ReadXml(FilePath)
            If objConnection.Tables.Count <= 0 Then Return blnIsReadSuceess
            objRows = objConnection.Tables("Database Details").Select("[DATABASE]<>" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(""))
            For Each dr In objRows
                strStr = dr("DATABASE").ToString()
                LastlogonFilterDate = CInt(dr("LastlogonFilterDate"))
                IncludeLastlogonFilterDate = CBool(dr("IncludeLastlogonFilterDate"))
                blnIsReadSuceess = True
                Return blnIsReadSuceess

            Next
        Catch ex
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-mMain", "FindLastlogonFilterDate")
        End Try
        Return blnIsReadSuceess
    End Function

    ''' <summary>
    ''' Reads EnumMode from the first matching row; True means EnumMode was set. A missing or
    ''' non-numeric EnumMode is logged and gives False.
    ''' </summary>
    Public Function FindEnumMode(ByVal FilePath As String, ByRef EnumMode As Integer) As Boolean
        Dim objConnection As DataSet
        Dim blnIsReadSuceess As Boolean
        Dim objRows As DataRow()
        Dim strStr As String
        strStr = String.Empty
        objConnection = New DataSet("DATABASEPROFILE")
        Dim dr As DataRow
        blnIsReadSuceess = False
        Dim ex As Exception
        Try
            If Not File.Exists(FilePath) Then
                Return blnIsReadSuceess
            End If
            objConnection.ReadXml(FilePath)
            If objConnection.Tables.Count <= 0 Then Return blnIsReadSuceess
            objRows = objConnection.Tables("Database Details").Select("[DATABASE]<>" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(""))
            For Each dr In objRows
                strStr = dr("DATABASE").ToString()
                EnumMode = CInt(dr("EnumMode"))
                blnIsReadSuceess = True
                Return blnIsReadSuceess

            Next
        Catch ex
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-mMain", "FindEnumMode")
        End Try
        Return blnIsReadSuceess
    End Function

    ''' <summary>
    ''' Each flag is read only when its column exists, so with a file lacking some columns those
    ''' arguments keep the caller's values and the function still returns True for the first
    ''' matching row.
    ''' </summary>
    Public Function FindEnumSettingsforAD(ByVal FilePath As String, ByRef IsADDomainControllers As Boolean, ByRef IsADServers As Boolean, ByRef IsADWorkstations As Boolean) As Boolean
        Dim objConnection As DataSet
        Dim blnIsReadSuceess As Boolean
        Dim objRows As DataRow()
        Dim strStr As String
        strStr = String.Empty
        objConnection = New DataSet("DATABASEPROFILE")
        Dim dr As DataRow
        blnIsReadSuceess = False
        Dim ex As Exception
        Try
            If Not File.Exists(FilePath) Then
                Return blnIsReadSuceess
            End If
            objConnection.ReadXml(FilePath)
            If objConnection.Tables.Count <= 0 Then Return blnIsReadSuceess
            objRows = objConnection.Tables("Database Details").Select("[DATABASE]<>" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(""))
            For Each dr In objRows
                strStr = dr("DATABASE").ToString()
                If objConnection.Tables("Database Details").Columns.Contains("IsADDomainControllers") Then
                    IsADDomainControllers = CBool(dr("IsADDomainControllers"))
                End If
                If objConnection.Tables("Database Details").Columns.Contains("IsADServers") Then
                    IsADServers = CBool(dr("IsADServers"))
                End If
                If objConnection.Tables("Database Details").Columns.Contains("IsADWorkstations") Then
                    IsADWorkstations = CBool(dr("IsADWorkstations"))
                End If
                blnIsReadSuceess = True
                Return blnIsReadSuceess

            Next
        Catch ex
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-mMain", "FindEnumSettingsforAD")
        End Try
        Return blnIsReadSuceess
    End Function
    ''' <summary>
    ''' Re-initialises after settings change. It ensures the folders exist, writes default settings
    ''' if the settings file is missing, and loads backend type, auth mode and credentials into
    ''' ADConnectionManager. It then runs the evaluation checks and rebuilds the handlers, domain
    ''' list and databases much as Initialize does, finally reloading saved connection profiles. The
    ''' settings are loaded first because every backend branch after them reads them.
    ''' </summary>
    Public Sub InitializeForAppChanges()
        On Error Resume Next

        Dim objARKInfo As Object
        Dim lRs As Object = Nothing
        Dim lCon As Object = Nothing

        Dim bttbl As String

        Dim blnIsWindows As Boolean
        Dim blnIsMultipleDb As Boolean
        Dim strSQLServerName As String
        Dim strSQlServerUserName As String
        Dim strDBType = ""
        If Not System.IO.Directory.Exists(mGlob.CurrentPath("Export", True)) Then
            MkDir(mGlob.CurrentPath("Export", True))

        End If

        If Not System.IO.Directory.Exists(mGlob.CurrentPath("Settings", True)) Then
            MkDir(mGlob.CurrentPath("Settings", True))
        End If

        ' A missing settings file is written with "MDB" as the database type plus the current
        ' enumeration, last-logon and AD values; DisplayModules 0 is stored as ShowAll and any
        ' other value as LicensedOnly. IsFirstTimeLoad records that defaults were just written.
        If Not IO.File.Exists(IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")) Then
            mGlob.CheckandCreateDatabaseSettings(IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), "MDB", False, "", "", ADConnectionManager.EnumerationMode, False, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, IIf(ADConnectionManager.DisplayModules = 0, "ShowAll", "LicensedOnly"), ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)

            ReportHelpers.IsFirstTimeLoad = True
        End If

        blnIsWindows = False
        blnIsMultipleDb = False
        Dim strFilePath = IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")


        ' FindDatabase writes the server and user names straight into ADConnectionManager through
        ' ByRef; only the text "MDB" selects MS Access, and any other text selects SQL Server.
        strDBType = FindDatabase(strFilePath, blnIsWindows, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, blnIsMultipleDb)
        Select Case strDBType
            Case "MDB"
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
            Case Else
                ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        End Select
        ' True from FindDatabase maps to SingleDB and False to MultipleDB, so a file without the
        ' extra column gives SingleDB.
        If blnIsMultipleDb Then
            ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.SingleDB
        Else
            ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.MultipleDB
        End If
        ' SQL authentication is mode 1 and takes its password from the stored profile for the user
        ' name; Windows authentication is mode 0, which IsValidDBInputs later receives as True.
        If Not blnIsWindows Then
            ADConnectionManager.CurrentAuthMode = 1
            ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(ADConnectionManager.SQLServerUserName)
        Else
            ADConnectionManager.CurrentAuthMode = 0
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If Not blnIsWindows Then
                ' A missing server name, user name or password under SQL authentication sets the
                ' same first-time flag as a freshly created settings file.
                If String.IsNullOrEmpty(ADConnectionManager.SQLServerName) Or String.IsNullOrEmpty(ADConnectionManager.SQLServerUserName) Or String.IsNullOrEmpty(ADConnectionManager.SQLServerUserPassword) Then
                    ReportHelpers.IsFirstTimeLoad = True
                End If
            End If
        End If


        ' The evaluation check runs for each of the two product modules before any handler is
        ' created.
        CheckEval(False, "NTFS Security Manager", "3.1.0")
        CheckEval(False, "NTFS Security Auditor", "4.1.0")

        Call ReportHelpers.CreateScanProfileFromFavorites()

        GObj_DataHandler = New NTFSAuditorManager.DataHandler()
        Gobj_Manager_DataHandler = New NTFSManagerAnalyser.DataHandler()
        bttbl = "tblDomains"

        ReportHelpers.DeleteTableRows(bttbl, mGlob.CurrentPath("NTFSSAMain.lst", True), "")
        bttbl = "tblServers"
        ReportHelpers.DeleteTableRows(bttbl, mGlob.CurrentPath("NTFSSAMain.lst", True), "")
        bttbl = "tblADDomains"
        ReportHelpers.DeleteTableRows(bttbl, mGlob.CurrentPath("NTFSSAMain.lst", True), "")
        bttbl = "tblADServers"
        ReportHelpers.DeleteTableRows(bttbl, mGlob.CurrentPath("NTFSSAMain.lst", True), "")
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = 0, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then

                ' Only four SQL table sets are checked here, fewer than Initialize checks.
                GObj_DataHandler.CheckSQLDBTables("DomainList")
                GObj_DataHandler.CheckSQLDBTables("Filter")
                GObj_DataHandler.CheckSQLDBTables("TempScheduleInfo")
                GObj_DataHandler.CheckSQLDBTables("EvalSettings")

            End If
        End If


        ReportHelpers.TreeLastRefreshed = Now

        objARKInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
        objARKInfo.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objARKInfo.IsMDB = True
            objARKInfo.GetDomainList(mGlob.CurrentPath("NTFSSAMain.lst", True))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = 0, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                objARKInfo.IsMDB = False
                GObj_DataHandler.CheckSQLDBTables("DomainList")
                ' Same schema-only query as in Initialize; on failure the routine ends here,
                ' skipping the local database checks, the SQL cleanup and the connection profile
                ' reload.
                If ReportHelpers.GetSQLRecordSet(lCon, lRs, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & "MainDBtblDomains] where 1=2") = False Then
                    Exit Sub
                End If
                objARKInfo.rsSQLConnct = lRs
                objARKInfo.GetDomainList(mGlob.CurrentPath("NTFSSAMain.lst", True))
            End If
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ReportHelpers.CloseRecordsetEx(lRs)
            ReportHelpers.CloseDBConnectionEx(lCon)
        End If
        objARKInfo = Nothing

        If mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then

        End If
        MainForm.ISPrinterAvailable = False
        Call HasPrinter()
        ' Unlike Initialize, both handlers check the same eight databases, including Schedule and
        ' Reports.
        GObj_DataHandler.GStr_Path = mGlob.CurrentPath("", True)
        GObj_DataHandler.CheckDb("Filter")
        GObj_DataHandler.CheckDb("DomainList")
        GObj_DataHandler.CheckDb("Schedule")
        GObj_DataHandler.CheckDb("Enumerator")
        GObj_DataHandler.CheckDb("TempScheduleInfo")
        GObj_DataHandler.CheckDb("Reports")
        GObj_DataHandler.CheckDb("Power Search")
        GObj_DataHandler.CheckDb("Manager Power Search")

        Gobj_Manager_DataHandler.GStr_Path = mGlob.CurrentPath("", True)
        Gobj_Manager_DataHandler.CheckDb("Filter")
        Gobj_Manager_DataHandler.CheckDb("DomainList")
        Gobj_Manager_DataHandler.CheckDb("Schedule")
        Gobj_Manager_DataHandler.CheckDb("Enumerator")
        Gobj_Manager_DataHandler.CheckDb("TempScheduleInfo")
        Gobj_Manager_DataHandler.CheckDb("Reports")
        Gobj_Manager_DataHandler.CheckDb("Power Search")
        Gobj_Manager_DataHandler.CheckDb("Manager Power Search")

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.IsValidDBInputs(ADConnectionManager.SQLServerName, IIf(ADConnectionManager.CurrentAuthMode = 0, True, False), ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword) Then
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "MainDBtblDomains]", ADConnectionManager.GetSQLDBName, "")
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "MainDBtblServers]", ADConnectionManager.GetSQLDBName, "")
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "MainDBtblADDomains]", ADConnectionManager.GetSQLDBName, "")
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "MainDBtblADServers]", ADConnectionManager.GetSQLDBName, "")
            End If
        End If


        ' Saved connection profiles are reloaded last, and only when the routine was not left
        ' early above.
        ReadExistingConnection(IO.Path.Combine(mGlob.CurrentPath("Settings", True), "ConnectionDetails.xml"))


    End Sub


End Module
End Namespace
