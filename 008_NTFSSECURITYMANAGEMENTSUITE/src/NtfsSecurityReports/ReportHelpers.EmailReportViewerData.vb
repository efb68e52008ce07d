Imports Pelvera.Windows.Application
Imports Microsoft.Win32
Imports System.Net.Mail
Imports System.DirectoryServices
Imports System.Xml.Serialization
Imports Pelvera.DirectoryServices
Imports NTFSSecurityManagementSuiteCommon
Imports System.IO
Imports System.Xml
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Reflection
Imports System.Net.Sockets
Imports System.Security.Principal
Imports System.DateTime
Imports System.Data.SqlClient
Imports Pelvera.Common.Utils
Imports ZalvaVik
Imports Pelvera.Windows.Management
Imports Pelvera.ReportServices
Imports Pelvera.Analyser.Base


Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Serializes the SMTP server and sender address into EmailSettings.xml under the Settings
    ''' folder. A write or serialization failure is logged and not raised to the caller.
    ''' </summary>
    Public Sub StoreConfigSettings(ByVal SmtpServerName As String, ByVal emailaddress As String)

        Dim strConfigSettings As String
        Dim objEmailsettings As New EmailSettings
        Dim objSerialzr As XmlSerializer
        Dim objFile As StreamWriter = Nothing

        strConfigSettings = IO.Path.Combine(CurrentPath("Settings"), "EmailSettings.xml")

        Try
            objSerialzr = New XmlSerializer(GetType(EmailSettings))
            objEmailsettings.SMTPServer = SmtpServerName
            objEmailsettings.FromAddress = emailaddress

            ' Passing False overwrites the file instead of appending, so it holds only the latest
            ' serialized settings document.
            objFile = New StreamWriter(strConfigSettings, False)
            objSerialzr.Serialize(objFile, objEmailsettings)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "StoreConfigSettings")
        Finally
            ' The writer is closed in Finally so the file handle is released and buffered XML is
            ' flushed even when Serialize throws.
            If objFile IsNot Nothing Then objFile.Close()
            objSerialzr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Styles the caller's ToolTip as a plain rectangle with the given icon and title, then shows
    ''' msg over wnd. Properties are reassigned on every call, so earlier settings on the same
    ''' ToolTip instance do not carry over.
    ''' </summary>
    Public Sub ShowTip(ByVal infotip As ToolTip, ByVal msg As String, ByVal wnd As System.Windows.Forms.IWin32Window, ByVal title As String, ByVal icon As ToolTipIcon)
        Try

            With infotip
                .Active = True
                .OwnerDraw = False
                .ToolTipIcon = icon
                .ToolTipTitle = title
                ' With ShowAlways False the tip is shown only while its owner window is active.
                .ShowAlways = False
                .IsBalloon = False
                .BackColor = Color.AliceBlue
                .Show(msg, wnd)
            End With

        Catch Ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "ShowTip")
        End Try
    End Sub
    ''' <summary>
    ''' Same styling as ShowTip, but it places the tip at xpoint, ypoint relative to wnd. It has no
    ''' error handler, so exceptions reach the caller, and it does not touch Active.
    ''' </summary>
    Public Sub ShowTipTest(ByVal infotip As ToolTip, ByVal msg As String, ByVal wnd As System.Windows.Forms.IWin32Window, ByVal title As String, ByVal icon As ToolTipIcon, ByVal xpoint As Integer, ByVal ypoint As Integer)
        Dim WNDHandle As Integer = CInt(wnd.Handle)
        With infotip
            .OwnerDraw = False
            .ToolTipIcon = icon
            .ToolTipTitle = title
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show(msg, wnd, xpoint, ypoint)
        End With
    End Sub
    Public Function ResizeColumntoSetforMinimumWidth(ByVal grd As DataGridView) As Boolean
        Dim objRow As DataGridViewRow
        Dim objGrdCol As DataGridViewColumn

        Try

            If grd.Rows.Count = 1 Then

            ElseIf grd.Rows.Count > 1 Then
                objRow = grd.Rows(grd.Rows.Count - 1)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "ResizeColumntoSetforMinimumWidth")
            objGrdCol = Nothing
        Finally
            objGrdCol = Nothing
        End Try

    End Function
  
    ''' <summary>
    ''' Emails the result of strQuery. Permission reports always read the OLE DB database at
    ''' strDBFullPath, and other reports use the backend chosen in ADConnectionManager. ObjFrm is
    ''' late-bound and must expose ReportHeaderName and Handle. The Boolean result comes from
    ''' nRespo, assigned in Finally.
    ''' </summary>
    Public Function EmailReportViewerDataEX(ByVal ObjFrm As Object, ByVal strQuery As String, ByVal strDBFullPath As String, Optional ByVal FieldDisplayName As String = "", Optional ByVal strDomainName As String = "Nothing", Optional ByVal strHostName As String = "Nothing", Optional ByVal isregistryreport As Boolean = False, Optional ByVal IsPermissionReport As Boolean = False, Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean
        Dim objResultxmlDs As DataSet = Nothing
        Dim isEvaluation As Boolean
        Dim objAdapter As OleDbDataAdapter = Nothing
        Dim objSqlAdapter As SqlClient.SqlDataAdapter = Nothing
        Dim isConnectionOpened As Boolean
        Dim objConnection As OleDbConnection = Nothing
        Dim SqlConnection As SqlClient.SqlConnection = Nothing
        Dim objTable As Object = Nothing
        Dim nRespo As Short = 0
        Dim varResult As Object = New Object
        Dim strerrorMessage As String = ""
        Dim i As Integer
        Dim regPath As String = ""
        Dim strPreviousRegPath As String = ""
        Dim strPreviousSMTPServer As String = ""
        Dim arrdisplayvalue As String() = Nothing
        Dim objmailer As Pelvera.DirectoryServices.Mailer
        Try
            CheckEval(False, gstrCurrentModuleName, gstrCurrentModuleVersion)
            If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
                isEvaluation = True
            Else
                isEvaluation = False
            End If
            ' The form's report header name is reused as the mailer's report title and as the
            ' "Report Name" header value.
            strerrorMessage = ObjFrm.ReportHeaderName
            ' An empty query leaves the Try before the cursor and redraw state change, and Finally
            ' still sets the return value.
            If ISEmpty(strQuery) Then Exit Try

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' Suspends drawing of the form's window while data is loaded and the mailer is
            ' prepared.
            LockWindowUpdate(ObjFrm.Handle.ToInt32)

            ' Replaces characters that Windows rejects in file names with "_", e.g. "Perms:
            ' C:\Data" becomes "Perms_ C__Data". "<>" is replaced only as a pair, so a lone "<" or
            ' ">" is kept.
            If strerrorMessage.Contains("/") Or strerrorMessage.Contains("\") Or strerrorMessage.Contains("|") Or strerrorMessage.Contains("<>") Or strerrorMessage.Contains("*") Or strerrorMessage.Contains("?") Or strerrorMessage.Contains(":") Or strerrorMessage.Contains("""") Then
                strerrorMessage = strerrorMessage.Replace("/", "_")
                strerrorMessage = strerrorMessage.Replace("\", "_")
                strerrorMessage = strerrorMessage.Replace("|", "_")
                strerrorMessage = strerrorMessage.Replace("<>", "_")
                strerrorMessage = strerrorMessage.Replace("*", "_")
                strerrorMessage = strerrorMessage.Replace("?", "_")
                strerrorMessage = strerrorMessage.Replace(":", "_")
                strerrorMessage = strerrorMessage.Replace("""", "_")
            End If
            ' Fills regPath and the previous SMTP server by reference, and both go to the mailer
            ' constructor.
            GetPreviousSettings(regPath, strPreviousSMTPServer)

            Dim intEmailResult As Integer
            Dim strEmailSettingsCount As String = ""
            Dim strEmailSettingsText As String = ""

            ' The license unit count and license type come from whichever of the three module
            ' names matches, ignoring case. Any other module name leaves both empty.
            If String.Equals(gstrCurrentModuleName, "NTFS Security Manager", StringComparison.InvariantCultureIgnoreCase) Then
                strEmailSettingsCount = gstrManagerModuleTotalUnits
                strEmailSettingsText = NTFSSecurityManagementSuiteCommon.mGlob.gstrManagerLicenseType
            End If
            If String.Equals(gstrCurrentModuleName, "NTFS Security Auditor", StringComparison.InvariantCultureIgnoreCase) Then
                strEmailSettingsCount = gstrAuditorModuleTotalUnits
                strEmailSettingsText = NTFSSecurityManagementSuiteCommon.mGlob.gstrAuditorLicenseType
            End If
            If String.Equals(gstrCurrentModuleName, "NTFS Change Auditor", StringComparison.InvariantCultureIgnoreCase) Then
                strEmailSettingsCount = gstrChangeAuditorModuleTotalUnits
                strEmailSettingsText = NTFSSecurityManagementSuiteCommon.mGlob.gstrChangeAuditorLicenseType

            End If


            ' "Unlimited" maps to -1, and a numeric string converts implicitly, e.g. "500" gives
            ' 500. Empty falls back to EVAL_RECORD_COUNT. A non-numeric string throws here and
            ' ends in the Catch.
            Dim lngRecordCount As Long
            If strEmailSettingsCount = "Unlimited" Then
                lngRecordCount = -1
            ElseIf Not ISEmpty(strEmailSettingsCount) Then
                lngRecordCount = strEmailSettingsCount
            Else
                lngRecordCount = EVAL_RECORD_COUNT
            End If
            objmailer = New Pelvera.DirectoryServices.Mailer(gstrCurrentModuleName, gstrCurrentModuleShortName, gstrCurrentModuleVersion, strerrorMessage, CurrentPath(""), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), isEvaluation, lngRecordCount, regPath, strPreviousSMTPServer)
            ' If the backend is neither Access nor SQL Server on a non-permission report, no
            ' connection opens and no data is filled, but the email dialog below is still shown.
            If Not IsPermissionReport Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    isConnectionOpened = OpenOLEDBConnection(objConnection, strDBFullPath)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    isConnectionOpened = OpenSQLConnection(SqlConnection)
                End If
            Else
                isConnectionOpened = OpenOLEDBConnection(objConnection, strDBFullPath)
            End If
           
            If isConnectionOpened Then
                If Not IsPermissionReport Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        objAdapter = New OleDbDataAdapter(strQuery, objConnection)
                        objResultxmlDs = New DataSet
                        ' The table is named "ResultTable" because the column renaming below looks
                        ' it up by that name.
                        objAdapter.Fill(objResultxmlDs, "ResultTable")
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        objSqlAdapter = New SqlClient.SqlDataAdapter(strQuery, SqlConnection)
                        objResultxmlDs = New DataSet
                        objSqlAdapter.Fill(objResultxmlDs, "ResultTable")
                    End If

                Else
                    objAdapter = New OleDbDataAdapter(strQuery, objConnection)
                    objResultxmlDs = New DataSet
                    objAdapter.Fill(objResultxmlDs, "ResultTable")
                End If
                ' The SQL Server connection is closed right after the fill. OLE DB connections are
                ' closed further down together with the redraw release.
                If Not IsPermissionReport Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        objSqlAdapter = Nothing
                        CloseSQLConnection(SqlConnection)
                    End If
                End If
                ' FieldDisplayName is tab-separated, and element 0 is skipped: element i renames
                ' column i-1. For example "x<tab>Path<tab>User" names column 0 "Path" and column 1
                ' "User". More names than columns throws and is logged.
                If Not ISEmpty(FieldDisplayName) Then
                    arrdisplayvalue = FieldDisplayName.Split(vbTab)
                    For i = 1 To arrdisplayvalue.GetLength(0) - 1
                        objResultxmlDs.Tables("ResultTable").Columns(i - 1).ColumnName = arrdisplayvalue(i)

                    Next
                End If
                ' ":" and "/" were already turned into "_" above, so in practice only "=" changes
                ' to "-" here.
                strerrorMessage = strerrorMessage.Replace(":", "-")
                strerrorMessage = strerrorMessage.Replace("/", "-")
                strerrorMessage = strerrorMessage.Replace("=", "-")
                objmailer.AddReportHeader("Report Name", strerrorMessage)
                If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                    objmailer.AddReportHeader("Generated on", ReportGeneratedDate)
                End If
                ' "Nothing" is a sentinel string, not a null, and the header is skipped only when
                ' both arguments keep it. A non-empty domain gives a "Domain " header; otherwise
                ' the host gives a "Server " header, e.g. domain "" and host "SRV1" add Server =
                ' SRV1.
                If Not String.IsNullOrEmpty(strDomainName) Or Not String.IsNullOrEmpty(strHostName) Then
                    If Not strDomainName = "Nothing" Or Not strHostName = "Nothing" Then
                        If Not strDomainName = "" Then
                            objmailer.AddReportHeader("Domain ", strDomainName)
                        Else
                            objmailer.AddReportHeader("Server ", strHostName)
                        End If
                    End If
                End If
            End If
            ' The OLE DB connection is closed and window drawing is released on the Access path
            ' and for permission reports.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Or IsPermissionReport Then
                CloseOLEDBConnection(objConnection)
                LockWindowUpdate(0)
            End If
            ' The dialog variant depends only on the backend, so a permission report under SQL
            ' Server still goes through ShowEmailDialog with the SQL Server name and credentials.
            ' The mailer receives the query and database details rather than the DataSet filled
            ' here.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                intEmailResult = objmailer.ShowEmailDialogForMDB(strQuery, strDBFullPath, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", "", Nothing, strEmailSettingsText)
            Else
                intEmailResult = objmailer.ShowEmailDialog(strQuery, CType(ADConnectionManager.CurrentAuthMode, mGlob.AuthenticationMode), strDBFullPath, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", "", strEmailSettingsText)
            End If
            ' Dialog results 0 and 2 persist the mailer's SMTP server and sender, but only when a
            ' sender address is set.
            If intEmailResult = 2 Or intEmailResult = 0 Then
                If Not String.IsNullOrEmpty(objmailer.FromAddress) Then
                    StoreConfigSettings(objmailer.SMTPServerName, objmailer.FromAddress)
                End If
            End If

        Catch
            ' The bare Catch relies on the VB Err object, which the runtime fills from the caught
            ' exception.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "EmailReportViewerDataEx")
            nRespo = 0
        Finally
            objmailer = Nothing
            ' The Short nRespo converts to the Boolean result, with 0 becoming False.
            EmailReportViewerDataEX = nRespo
            objResultxmlDs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds a mailer and the same header lines as the query-based routine, but opens no database
    ''' connection and runs no query. isregistryreport and IsPermissionReport do not change its
    ''' path.
    ''' </summary>
    Public Function EmailReportViewerDataEXForPermissionData(ByVal ObjFrm As Object, ByVal DtResultTable As System.Data.DataTable, Optional ByVal FieldDisplayName As String = "", Optional ByVal strDomainName As String = "Nothing", Optional ByVal strHostName As String = "Nothing", Optional ByVal isregistryreport As Boolean = False, Optional ByVal IsPermissionReport As Boolean = False, Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean
        Dim intEmailResult As Integer
        Dim objResultxmlDs As DataSet = Nothing
        Dim isEvaluation As Boolean
        Dim isConnectionOpened As Boolean
        Dim objTable As Object = Nothing
        Dim nRespo As Short = 0
        Dim varResult As Object = New Object
        Dim strerrorMessage As String = ""
        Dim i As Integer = 0
        Dim regPath As String = ""
        Dim strPreviousRegPath As String = ""
        Dim strPreviousSMTPServer As String = ""
        Dim arrdisplayvalue As String() = Nothing
        Dim objmailer As Pelvera.DirectoryServices.Mailer
        Try
            CheckEval(False, gstrCurrentModuleName, gstrCurrentModuleVersion)
            If gFennodexEvalType = FENNODEXEvalType.Evaluation Then
                isEvaluation = True
            Else
                isEvaluation = False
            End If
            ' Unlike the query variant there is no early exit, so the form's header name is read
            ' and sanitized on every call.
            strerrorMessage = ObjFrm.ReportHeaderName
         
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            LockWindowUpdate(ObjFrm.Handle.ToInt32)

            If strerrorMessage.Contains("/") Or strerrorMessage.Contains("\") Or strerrorMessage.Contains("|") Or strerrorMessage.Contains("<>") Or strerrorMessage.Contains("*") Or strerrorMessage.Contains("?") Or strerrorMessage.Contains(":") Or strerrorMessage.Contains("""") Then
                strerrorMessage = strerrorMessage.Replace("/", "_")
                strerrorMessage = strerrorMessage.Replace("\", "_")
                strerrorMessage = strerrorMessage.Replace("|", "_")
                strerrorMessage = strerrorMessage.Replace("<>", "_")
                strerrorMessage = strerrorMessage.Replace("*", "_")
                strerrorMessage = strerrorMessage.Replace("?", "_")
                strerrorMessage = strerrorMessage.Replace(":", "_")
                strerrorMessage = strerrorMessage.Replace("""", "_")
            End If
            GetPreviousSettings(regPath, strPreviousSMTPServer)

            Dim strEmailSettingsCount As String = ""
            Dim strEmailSettingsText As String = ""

            If String.Equals(gstrCurrentModuleName, "NTFS Security Manager", StringComparison.InvariantCultureIgnoreCase) Then
                strEmailSettingsText = NTFSSecurityManagementSuiteCommon.mGlob.gstrManagerLicenseType
                strEmailSettingsCount = gstrManagerModuleTotalUnits
            End If
            If String.Equals(gstrCurrentModuleName, "NTFS Security Auditor", StringComparison.InvariantCultureIgnoreCase) Then
                strEmailSettingsCount = gstrAuditorModuleTotalUnits
                strEmailSettingsText = NTFSSecurityManagementSuiteCommon.mGlob.gstrAuditorLicenseType
            End If
            If String.Equals(gstrCurrentModuleName, "NTFS Change Auditor", StringComparison.InvariantCultureIgnoreCase) Then
                strEmailSettingsCount = gstrChangeAuditorModuleTotalUnits
                strEmailSettingsText = NTFSSecurityManagementSuiteCommon.mGlob.gstrChangeAuditorLicenseType

            End If

            Dim lngRecordCount As Long
            If strEmailSettingsCount = "Unlimited" Then
                lngRecordCount = -1
            ElseIf Not ISEmpty(strEmailSettingsCount) Then
                lngRecordCount = strEmailSettingsCount
            Else
                lngRecordCount = EVAL_RECORD_COUNT
            End If
            objmailer = New Pelvera.DirectoryServices.Mailer(gstrCurrentModuleName, gstrCurrentModuleShortName, gstrCurrentModuleVersion, strerrorMessage, CurrentPath(""), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), isEvaluation, lngRecordCount, regPath, strPreviousSMTPServer)
            ' Forcing isConnectionOpened to True makes the header block below run on every call.
            isConnectionOpened = True

            If isConnectionOpened Then
                strerrorMessage = strerrorMessage.Replace(":", "-")
                strerrorMessage = strerrorMessage.Replace("/", "-")
                strerrorMessage = strerrorMessage.Replace("=", "-")
                objmailer.AddReportHeader("Report Name", strerrorMessage)
                If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                    objmailer.AddReportHeader("Generated on", ReportGeneratedDate)
                End If
                If Not String.IsNullOrEmpty(strDomainName) Or Not String.IsNullOrEmpty(strHostName) Then
                    If Not strDomainName = "Nothing" Or Not strHostName = "Nothing" Then
                        If Not strDomainName = "" Then
                            objmailer.AddReportHeader("Domain ", strDomainName)
                        Else
                            objmailer.AddReportHeader("Server ", strHostName)
                        End If
                    End If
                End If
            End If
            ' intEmailResult is not assigned in this routine, so it keeps its default 0 and
            ' settings are stored whenever the mailer reports a sender address.
            If intEmailResult = 2 Or intEmailResult = 0 Then
                If Not String.IsNullOrEmpty(objmailer.FromAddress) Then
                    StoreConfigSettings(objmailer.SMTPServerName, objmailer.FromAddress)
                End If
            End If
            ' Re-enables drawing of the form's window, which was suspended after the header name
            ' was read.
            LockWindowUpdate(0)
        Catch
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "EmailReportViewerDataExForPermissionData")
            nRespo = 0
        Finally
            objmailer = Nothing
            EmailReportViewerDataEXForPermissionData = nRespo
            objResultxmlDs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds computerlist from every domain of the named scan profile, keeping the first
    ''' occurrence of each name. For example, domains A with PC1, PC2 and B with PC2, PC3 yield PC1,
    ''' PC2, PC3.
    ''' </summary>
    Public Sub GetComputerListView(ByVal profilename As String, ByRef computerlist As List(Of String))
        Dim domainList As New Object
        Dim NetbiosList As New Object
        Try
            ' The list is cleared before the lookup, so a failed domain lookup leaves it empty,
            ' and an error part-way leaves a partial list.
            computerlist.Clear()
            If ComputerBrowser.AppHelpers.GetDomainListForScanProfile(profilename, domainList, NetbiosList, CurrentPath(), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")) Then
                If domainList IsNot Nothing Then
                    Dim strdomain As Object

                    For Each strdomain In domainList

                        Dim objlist As New Object
                        Dim objnetbioslist As New Object
                        ComputerBrowser.AppHelpers.GetComputerListForScanProfile(profilename, strdomain, objlist, objnetbioslist, CurrentPath(), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"))
                        Dim strComputerName As String

                        ' The computer collection is enumerated late-bound as Object, and the
                        ' NetBIOS name lists returned alongside it are not used.
                        For Each strComputerName In objlist

                            ' Contains uses ordinal string equality, so names that differ only in
                            ' case are both kept.
                            If Not computerlist.Contains(strComputerName) Then
                                computerlist.Add(strComputerName)
                            End If
                        Next
                    Next

                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetComputerListView")
        End Try

    End Sub

    ''' <summary>
    ''' Reads the stored step-2 host input settings for a report, optionally narrowed to a task. The
    ''' schedule flag picks the temporary schedule database or the manager info database. It returns
    ''' the host input option and sets the profile name and type by reference. With no matching row,
    ''' or on any error, it returns 0 with the outputs left at Nothing and spTypeUnknown.
    ''' </summary>
    Public Function GetReportHostInputOption_UserScanProfile(ByVal strReportName As String, ByVal strTaskName As String, ByVal blnFromSchedule As Boolean, ByRef strProfileName As String, ByRef ProfileType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum) As Short

        ' Any runtime error jumps to L1, which logs it and resumes at L0, so the function still
        ' returns whatever option value was read so far.
        On Error GoTo L1

        Dim objConnection As Object
        Dim objRecordSet As Object
        Dim strDbPath As String = ""
        Dim strQuery As String = ""
        Dim lngHostOption As Short
        Dim strTable As String

        objConnection = Nothing
        objRecordSet = Nothing

        ' The outputs are reset before any lookup so callers never see values from a previous
        ' call.
        strProfileName = Nothing
        ProfileType = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown
        If blnFromSchedule Then
            strDbPath = GObj_DataHandler.DbName("TempScheduleInfo")
        Else
            strDbPath = GObj_DataHandler.DbName(MANAGER_INFO_DB)
        End If
        strTable = "[tblReportHostInputSettings]"
        ' The report name and task name are wrapped by Quotes before being concatenated into the
        ' WHERE clause.
        strQuery = " WHERE [Report Name] = " & Quotes(strReportName) & " and [StepNumber]=2"
        If Not ISEmpty(strTaskName) Then
            strQuery = strQuery & " And [TaskName] = " & Quotes(strTaskName)
        End If
        objConnection = CreateObject("ADODB.Connection")
        lngHostOption = 0
        If OpenConnection(objConnection, strDbPath) Then
            objRecordSet = CreateObject("ADODB.Recordset")
            If OpenRecordSet(objRecordSet, "SELECT [Host Input Option], [Profile Name], [Profile Type] FROM " & strTable & strQuery, objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                ' Only the first matching row is read, even if several match.
                If Not objRecordSet.EOF Then
                    lngHostOption = objRecordSet("Host Input Option").Value
                    strProfileName = objRecordSet("Profile Name").Value
                    ProfileType = objRecordSet("Profile Type").Value
                End If
                CloseRecordset(objRecordSet)
            End If
            CloseConnection(objConnection)
        End If
L0:
        GetReportHostInputOption_UserScanProfile = lngHostOption
        ' L0 closes the recordset and connection again after the normal close calls, and also on
        ' the error path where they may still be Nothing. The close helpers must therefore accept
        ' closed or Nothing objects.
        CloseRecordset(objRecordSet)
        CloseConnection(objConnection)
        Exit Function
L1:
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetReportHostInputOption_UserScanProfile")
        Resume L0

    End Function
    ''' <summary>
    ''' Accepts well-known SIDs outright. Any other name, after trimming, must have one backslash
    ''' that is neither first nor last, with no space beside it. The part after the backslash must
    ''' not be ".", the name must contain no invalid characters, and the domain and user parts must
    ''' differ. For example "CORP\alice" passes, while "CORP \alice", "\alice", "CORP\a\b", "CORP\."
    ''' and "alice\alice" fail.
    ''' </summary>
    Public Function IsValidAccountNameForPermissionReport(ByVal strAccountName As String) As Boolean
        Dim strName As String
        Dim intPos As Short
        Try
            ' FENNODEX2.0 : Have to trim the string to avoid "DOMAIN\User Name " problem.
            IsValidAccountNameForPermissionReport = False
            Dim strNewAccName As String = Trim(strAccountName)
            ' The well-known SID check is given the untrimmed input, while every later check uses
            ' the trimmed copy.
            If Not IsWellKnownSID(strAccountName) Then
                ' Check for header '\'
                intPos = strNewAccName.IndexOf("\")
                If ((Not String.IsNullOrEmpty(strNewAccName)) AndAlso (intPos > 0) AndAlso (intPos <> strNewAccName.Length - 1)) Then

                    ' Check for trailing space
                    Dim strDomName As String = strNewAccName.Substring(0, intPos)
                    Dim strUserName As String = strNewAccName.Substring(intPos + 1)
                    If Not strDomName.EndsWith(Space(1)) Then
                        If Not strUserName.StartsWith(Space(1)) Then
                            ' The name is rebuilt from the two trimmed parts with a single
                            ' backslash between them before the remaining checks.
                            strUserName = Trim(strDomName) & "\" & Trim(strUserName)
                            ' Check for the existence of '\' in username
                            If strUserName.IndexOf("\") = strUserName.LastIndexOf("\") Then
                                If Not strUserName.Substring(strUserName.IndexOf("\") + 1) = "." Then
                                    If Not HasInvalidAccountNameChars(strUserName) Then
                                        ' Mid and InStr are 1-based here: the left side is the
                                        ' text before the first backslash and the right side the
                                        ' text after the last one, compared with VB's = operator.
                                        If Not Mid(strUserName, 1, InStr(1, strUserName, "\") - 1) = Mid(strUserName, InStrRev(strUserName, "\") + 1) Then
                                            IsValidAccountNameForPermissionReport = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                IsValidAccountNameForPermissionReport = True

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "IsValidAccountName")
            IsValidAccountNameForPermissionReport = False
        Finally

        End Try
    End Function

End Module
End Namespace
