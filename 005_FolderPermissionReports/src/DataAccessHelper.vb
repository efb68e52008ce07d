Imports System.IO
Imports NTFSSecurityManagementSuiteCommon

''' <summary>
''' The scheduler's own helper module (its callers also name it DatabaseHelper): the back-end
''' settings of the running task, the export folder of the current report and the helpers the
''' common library does not hold. Quotes, Nvl, ISEmpty and the ADO open/close helpers are 021's
''' mGlob.
''' </summary>
Public Module DataAccessHelper

    Public BackEndDatabase As Integer
    Public SQLServerName As String = String.Empty
    Public SQLServerUserName As String = String.Empty
    Public SQLServerUserPassword As String = String.Empty
    Public CurrentAuthMode As Integer
    Public SQLExportTimeStamp As String = String.Empty
    Public ReportExportPath As String = String.Empty

    Public strUnitDisplayName As String
    Public strTotalUnits As String
    Public lngTotalUnits As Long

    ''' <summary>
    ''' Appends one line (time, error number, message, module, function, extra) to the log file.
    ''' A log that cannot be written is skipped, so logging never raises into an error handler.
    ''' </summary>
    Public Sub WriteToLogFile(ByVal strLogFile As String, ByVal lngErrorNumber As Long, ByVal strMessage As String, ByVal strModuleName As String, ByVal strFunctionName As String, Optional ByVal strExtra As String = "")
        Try
            File.AppendAllText(strLogFile, Format(Now, "MM-dd-yyyy HH:mm:ss") & "   " & strModuleName & "-" & strFunctionName & "   " & lngErrorNumber & "   " & strMessage & IIf(String.IsNullOrEmpty(strExtra), "", "   " & strExtra) & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the enumeration mode saved in Settings\SQLServerDetails.xml into ADConnectionManager
    ''' before the task's back end is read; a file without one keeps the default mode.
    ''' </summary>
    Public Function InitialADConnectionSettings() As Boolean
        Utilities.FindEnumSettings(Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), ADConnectionManager.EnumerationMode)
        Return True
    End Function

    ''' <summary>The text in double quotes, as a CSV field: abc gives "abc".</summary>
    Public Function DoubleQuotes(ByVal strText As String) As String
        Return Chr(34) & strText & Chr(34)
    End Function

    ''' <summary>
    ''' The file of that name in the export folder of the report being run.
    ''' </summary>
    Public Function ReportExportFolderPath(ByVal strFileName As String) As String
        Return ReportExportPath & "\" & strFileName
    End Function

    Public Function CreateFolder(ByVal strPath As String) As Boolean
        Try
            Directory.CreateDirectory(strPath)
            Return True
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, ex.Message, "Schedule", "CreateFolder", strPath)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs a query whose values are passed as parameters (adVarWChar, input) on an open
    ''' connection and returns its recordset.
    ''' </summary>
    Private Function ExecuteQuery(ByVal objCn As Object, ByVal strQuery As String, ByVal ParamArray values() As String) As Object
        Dim objCmd As Object = CreateObject("ADODB.Command")
        objCmd.ActiveConnection = objCn
        objCmd.CommandText = strQuery
        For Each strValue As String In values
            objCmd.Parameters.Append(objCmd.CreateParameter("", 202, 1, 255, strValue))
        Next
        Return objCmd.Execute()
    End Function

    ''' <summary>
    ''' The back end ("MDB" or the SQL setting) stored for the task in Schedules.XML by
    ''' mGlob.CheckandCreateTaskSettings, and its single-database flag; "" when the task is not there.
    ''' </summary>
    Public Function FindTaskBackEndDB(ByVal strFilePath As String, ByVal strTaskName As String, ByRef blnIsSingleDB As Boolean) As String
        Dim dsTasks As New DataSet(mGlob.SCHEDULE_PROFILE)
        Try
            dsTasks.ReadXml(strFilePath)
            If dsTasks.Tables.Count > 0 Then
                For Each drTask As DataRow In dsTasks.Tables(0).Rows
                    If String.Equals(drTask("TaskName").ToString(), strTaskName, StringComparison.OrdinalIgnoreCase) Then
                        blnIsSingleDB = CBool(drTask("IsSingleDatabaseSupported").ToString())
                        Return drTask("BackEnd").ToString()
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, ex.Message, "Schedule", "FindTaskBackEndDB", strTaskName)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' A SQL Server recordset (keyset, optimistic) on an open connection, made with the given
    ''' cursor location when none is passed in.
    ''' </summary>
    Public Function OpenRecordsetEx_WithLocation(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String, ByVal Location As mGlob.CursorLocationEnum) As Boolean
        Try
            If objRsSrc Is Nothing Then
                objRsSrc = CreateObject("ADODB.Recordset")
                objRsSrc.CursorLocation = Location
            End If
            If objRsSrc.State = 1 Then objRsSrc.Close()
            objRsSrc.Open(strQuery, objCnSrc, mGlob.CursorTypeEnum.adOpenKeyset, mGlob.LockTypeEnum.adLockOptimistic)
            Return True
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, ex.Message, "Schedule", "OpenRecordsetEx_WithLocation", strQuery)
            Return False
        End Try
    End Function

    Public Function GetDisplayTabNameFromInternalTabName(ByVal strTabName As String) As String
        Dim intPosition As Integer = InStr(strTabName, "-")
        If intPosition = 0 Then Return strTabName
        Dim strResourceID As String = Mid(strTabName, intPosition + 1)
        Select Case Mid(strTabName, 1, intPosition - 1)
            Case "SystemInfos"
                Return "System Info-" & strResourceID
            Case "Registrys"
                Return "Registry-" & strResourceID
            Case "Users"
                Return "Users and Groups-" & strResourceID
            Case "Resources"
                Return "Shares, Folders and Files-" & strResourceID
        End Select
        Return strTabName
    End Function

    ''' <summary>
    ''' The part of a standard report name after its resource, split at the first hyphen
    ''' ("Users and Groups-Group-Members" gives "Group-Members"); a name without one is its own.
    ''' </summary>
    Public Sub GetRootCategory_For_StandardReports(ByVal strReportName As String, ByRef strRootName As String)
        If strReportName.Contains("-") Then strRootName = Split(strReportName, "-", 2)(1) Else strRootName = strReportName
    End Sub

    ''' <summary>The category part of a report name, before its first hyphen.</summary>
    Public Sub GetCategoryForReports(ByVal strReportName As String, ByRef strCategory As String)
        strCategory = Split(strReportName, "-", 2)(0)
    End Sub

    ''' <summary>
    ''' The auditor's collector for a resource ("User", "Resource", "Domain"…), created by its
    ''' ProgId Name_NET.Name.
    ''' </summary>
    Public Function CreateObjectForARKManager(ByVal strName As String) As Object
        Return CreateObject(strName & "_NET." & strName)
    End Function

    ''' <summary>
    ''' The host input option saved for a scheduled report (0 network, 1 scan profile) from
    ''' tblReportHostInputSettings of the schedule database, with its profile name and type.
    ''' </summary>
    Public Function GetReportHostInputOption(ByVal strDatabase As String, ByVal strReportName As String, ByVal strTaskName As String, ByRef strProfileName As String, ByRef ProfileType As mVariables.ScanProfileTypeEnum) As Short
        Dim objCn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim strQuery As String
        GetReportHostInputOption = mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork
        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                strQuery = "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM [tblReportHostInputSettings]"
                objCn = CreateObject("ADODB.Connection")
                If Not mGlob.OpenConnection(objCn, strDatabase) Then Exit Function
            Else
                strQuery = "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM [" & ADConnectionManager.GetSQLTablesName() & "InfotblReportHostInputSettings]"
                If Not mGlob.OpenDBConnectionEx(objCn, strDatabase) Then Exit Function
            End If
            objRs = ExecuteQuery(objCn, strQuery & " WHERE [Report Name] = ? AND [TaskName] = ?", strReportName, strTaskName)
            If Not objRs.EOF Then
                GetReportHostInputOption = objRs("Host Input Option").Value
                strProfileName = mGlob.Nvl(objRs("Profile Name").Value, "")
                ProfileType = CInt(mGlob.Nvl(objRs("Profile Type").Value, 0))
            End If
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, ex.Message, "Schedule", "GetReportHostInputOption", strReportName)
        Finally
            mGlob.CloseRecordset(objRs)
            mGlob.CloseConnection(objCn)
        End Try
    End Function

    ''' <summary>
    ''' The domains of a saved scan profile (tblSavedProfileDetails of the auditor's SavedProfiles
    ''' database); False when the profile has none.
    ''' </summary>
    Public Function GetDomainListForScanProfile(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object, Optional ByVal strScheduleName As String = "") As Boolean
        Dim objCn As Object = CreateObject("ADODB.Connection")
        Dim objRs As Object = Nothing
        Dim lstDomains As New List(Of String)
        Try
            If mGlob.OpenConnection(objCn, New NTFSAuditorManager.DataHandler().DbName(mGlob.ScanComputerProfile)) Then
                objRs = ExecuteQuery(objCn, "SELECT DISTINCT [Domain Name] FROM [tblSavedProfileDetails] WHERE [Profile Name] = ?", strProfileName)
                Do While Not objRs.EOF
                    lstDomains.Add(objRs("Domain Name").Value)
                    objRs.MoveNext()
                Loop
            End If
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, ex.Message, "Schedule", "GetDomainListForScanProfile", strProfileName)
        Finally
            mGlob.CloseRecordset(objRs)
            mGlob.CloseConnection(objCn)
        End Try
        varEntriesRead = lstDomains.Count
        If lstDomains.Count = 0 Then Return False
        varDomainList = lstDomains.ToArray()
        Return True
    End Function

    ''' <summary>
    ''' Copies the computers a saved scan profile holds for one domain (tblSavedProfileDetails)
    ''' into the task's tblProfileComputerList, whose SQL name carries the table
    ''' stamp of the run.
    ''' </summary>
    Public Function SaveComputerListForScanProfile(ByVal strDatabase As String, ByVal strProfileName As String, ByVal ProfileType As mVariables.ScanProfileTypeEnum, ByVal strDomainName As String, ByVal strTableStamp As String) As Boolean
        Dim objSrcCn As Object = CreateObject("ADODB.Connection")
        Dim objSrcRs As Object = Nothing
        Dim objCn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim strTable As String = "[tblProfileComputerList]"
        Try
            If Not mGlob.OpenConnection(objSrcCn, New NTFSAuditorManager.DataHandler().DbName(mGlob.ScanComputerProfile)) Then Return False
            objSrcRs = ExecuteQuery(objSrcCn, "SELECT [Host Name] FROM [tblSavedProfileDetails] WHERE [Profile Name] = ? AND [Domain Name] = ?", strProfileName, strDomainName)
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objCn = CreateObject("ADODB.Connection")
                If Not mGlob.OpenConnection(objCn, strDatabase) Then Return False
            Else
                strTable = "[" & ADConnectionManager.GetSQLTablesName() & strTableStamp & "tblProfileComputerList]"
                If Not mGlob.OpenDBConnectionEx(objCn, strDatabase) Then Return False
            End If
            objRs = CreateObject("ADODB.Recordset")
            objRs.CursorLocation = mGlob.CursorLocationEnum.adUseClient
            objRs.Open("SELECT * FROM " & strTable & " WHERE 1 = 0", objCn, mGlob.CursorTypeEnum.adOpenKeyset, mGlob.LockTypeEnum.adLockOptimistic)
            Do While Not objSrcRs.EOF
                objRs.AddNew()
                objRs("Profile Name").Value = strProfileName
                objRs("Profile Type").Value = ProfileType
                objRs("Domain Name").Value = strDomainName
                objRs("Host Name").Value = objSrcRs("Host Name").Value
                objRs.Update()
                objSrcRs.MoveNext()
            Loop
            Return True
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, ex.Message, "Schedule", "SaveComputerListForScanProfile", strProfileName)
            Return False
        Finally
            mGlob.CloseRecordset(objSrcRs)
            mGlob.CloseConnection(objSrcCn)
            mGlob.CloseRecordset(objRs)
            mGlob.CloseConnection(objCn)
        End Try
    End Function

    ''' <summary>
    ''' Mails the report of a scheduled task: the report query runs against the task database
    ''' (the Access file strDatabase when blnFromMDB, else SQL Server) and the Mailer exports and
    ''' sends it. An evaluation copy sends the first 10 rows only.
    ''' </summary>
    Public Function SendPowerMail(ByVal strExportPath As String, ByVal strToAddress As String, ByVal strFromAddress As String, ByVal strSMTPServer As String, ByVal strSubject As String, ByVal strBody As String, ByVal strExportFormat As String, ByVal blnZip As Boolean, ByVal strHostName As String, ByVal strReportName As String, ByVal strQuery As String, ByVal strDatabase As String, ByVal blnFromMDB As Boolean, ByVal strGridHeader As String, ByVal blnUseTable As Boolean, ByVal dtReport As DataTable) As Boolean
        Dim objMailer As Pelvera.DirectoryServices.Mailer
        Try
            objMailer = New Pelvera.DirectoryServices.Mailer("NTFS Security Auditor", "NTFSSecurityAuditor", "4.1.3", strReportName, strExportPath, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Not mGlob.GB_FullVersion, 10, strSMTPServer, strFromAddress)
            If Not String.IsNullOrEmpty(strHostName) Then objMailer.AddReportHeader("Domain/Computer", strHostName)
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Or blnFromMDB Then
                Return objMailer.SendMailInScheduleModeUsingMDB(strToAddress, strSubject, strBody, strExportFormat, blnZip, strQuery, strDatabase, strExportPath, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", "", Nothing, mGlob.gstrLicenseType, False)
            End If
            Return objMailer.SendMailInScheduleMode(strToAddress, strSubject, strBody, strExportFormat, blnZip, strQuery, CurrentAuthMode, ADConnectionManager.GetSQLDBName(), SQLServerName, SQLServerUserName, SQLServerUserPassword, strExportPath, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", "", mGlob.gstrLicenseType, False)
        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, ex.Message, "Schedule", "SendPowerMail", strReportName)
            Return False
        End Try
    End Function

End Module
