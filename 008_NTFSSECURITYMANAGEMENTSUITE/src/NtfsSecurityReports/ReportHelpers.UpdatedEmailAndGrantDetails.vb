' Prepares report query results for the mail dialog and stores or reads grant task settings, using
' either an Access or a SQL Server back end as chosen by ADConnectionManager.BackEndDatabase. Both
' email functions follow the same path: refresh the evaluation state with CheckEval, clean the
' form's report title, load the saved reply-to and SMTP values, derive a record limit from the
' module's unit count, build the mailer and its report headers, then show the dialog that fits the
' back end. When that dialog returns cancel or zero with a sender set, the SMTP server and sender
' are saved for the next run. The form's redraw is locked during this and released on both the
' normal and the error path. The two grant routines open a connection and a recordset through
' shared helpers, write or read a row keyed by task name, and close the recordset before the
' connection; the Catch closes whatever the flags still mark as open.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers
    'Report state


    Public Function EmailReportViewerDataEXForPermissionDataUpdated(ByRef lstQuery As List(Of String), ByVal ObjFrm As Object, ByVal strDBFullPath As String, ByVal strModuleLongName As String, ByVal strModuleShortName As String, ByVal strModuleVersion As String, Optional ByVal FieldDisplayName As String = "", Optional ByVal strDomainName As String = "Nothing", Optional ByVal strHostName As String = "Nothing", Optional ByVal isregistryreport As Boolean = False, Optional ByVal IsPermissionReport As Boolean = False, Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean
        ' The result is True only when an error was caught. intError holds 0 or 1 and is assigned
        ' to the Boolean result in Finally, where 0 converts to False and 1 to True. lstQuery
        ' reaches the mailer twice on the Access path: once merged by MakeQueryForMultiple and
        ' once as the list itself.
        Dim blnEval As Boolean
        Dim flgMailerObject As Boolean

        Dim intError As Short

        Dim strDomain As String = String.Empty

        Dim rs As DataSet = Nothing

        Dim obj_grd As Object = Nothing
        Dim obj_grp As New Object
        Dim objMailer As Pelvera.DirectoryServices.Mailer
        Dim strTitle As String = "" ' Title of the current Form
        Dim intReportId As Integer = 0 ' Variable to hold temporary report id
        Dim strNameList() As String = Nothing ' Nothing array to hold field and column names
        Dim strNTReplyToVal As String = String.Empty
        Dim strNTSMTPServer As String = String.Empty
        flgMailerObject = False
        intError = 0 ' Set intError=0, No error
        Try
            'Check Evaluation period
            CheckEval(False, gstrCurrentModuleName, gstrCurrentModuleVersion)
            ' gFennodexEvalType is read only after CheckEval has run. Only DiagFENNODEXEvaluation counts as
            ' evaluation here.
            If gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
                blnEval = True
            Else
                blnEval = False
            End If

            ' ObjFrm is late bound, so it must expose ReportHeaderName and Handle; if either
            ' member is missing, the Catch logs the error and the function returns True.
            strTitle = ObjFrm.ReportHeaderName
            'Lock the Window
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' Redraw of the form is frozen while the dialog is prepared and shown, and released by
            ' LockWindowUpdate(0) near the end of the Try block or in the Catch.
            LockWindowUpdate(ObjFrm.Handle.ToInt32)

            ' Each listed character becomes an underscore, and "<>" is replaced only as a pair, so
            ' a lone "<" or ">" stays. For example, "Share: A/B" becomes "Share_ A_B". The
            ' Contains test only skips the work, because Replace does nothing when the text is
            ' absent.
            If strTitle.Contains("/") Or strTitle.Contains("\") Or strTitle.Contains("|") Or strTitle.Contains("<>") Or strTitle.Contains("*") Or strTitle.Contains("?") Or strTitle.Contains(":") Or strTitle.Contains("""") Then
                strTitle = strTitle.Replace("/", "_")
                strTitle = strTitle.Replace("\", "_")
                strTitle = strTitle.Replace("|", "_")
                strTitle = strTitle.Replace("<>", "_")
                strTitle = strTitle.Replace("*", "_")
                strTitle = strTitle.Replace("?", "_")
                strTitle = strTitle.Replace(":", "_")
                strTitle = strTitle.Replace("""", "_")
            End If
            ' The reply-to and SMTP values loaded here go into the mailer constructor;
            ' StoreConfigSettings near the end writes the values the user kept in the dialog.
            Call GetPreviousSettings(strNTReplyToVal, strNTSMTPServer)
            ''create object for a mailer class

            Dim intMailerStatus As Integer
            Dim strEvalLimit As Long
            Dim strReportLicenseType As String
            Dim strUnits As String = ""
            strReportLicenseType = ""

            ' The unit count and license type are chosen by a case-insensitive match on the
            ' module's long name against three module names. An unmatched name leaves strUnits
            ' empty, which selects EVAL_RECORD_COUNT below, and leaves the license type empty.
            If String.Equals(strModuleLongName, "NTFS Security Manager", StringComparison.InvariantCultureIgnoreCase) = True Then
                strUnits = gstrManagerModuleTotalUnits
                strReportLicenseType = gstrManagerLicenseType
            End If
            If String.Equals(strModuleLongName, "NTFS Security Auditor", StringComparison.InvariantCultureIgnoreCase) = True Then
                strUnits = gstrAuditorModuleTotalUnits
                strReportLicenseType = gstrAuditorLicenseType
            End If
            If String.Equals(strModuleLongName, "NTFS Change Auditor", StringComparison.InvariantCultureIgnoreCase) = True Then
                strUnits = gstrChangeAuditorModuleTotalUnits
                strReportLicenseType = gstrChangeAuditorLicenseType
            End If

            ' "Unlimited" maps to -1. Any other non-empty value must parse as a number, so "500"
            ' gives 500, while text such as "abc" throws in CLng and ends in the Catch.
            If strUnits = "Unlimited" Then
                strEvalLimit = -1 'Unlimited
            ElseIf ISEmpty(strUnits) = False Then
                strEvalLimit = CLng(strUnits)
            Else
                strEvalLimit = EVAL_RECORD_COUNT
            End If
            ' CInt narrows the Long limit, so a unit count beyond the Integer range throws here
            ' and is handled by the Catch. The mailer receives the underscore-cleaned title; the
            ' dash replacement below affects only the header text.
            objMailer = New Pelvera.DirectoryServices.Mailer(strModuleLongName, strModuleShortName, strModuleVersion, strTitle, mGlob.CurrentPath("Export", True), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), blnEval, CInt(strEvalLimit), strNTReplyToVal, strNTSMTPServer)

            flgMailerObject = True

            ' The flag is set on the line before, so this block runs whenever the constructor did
            ' not throw.
            If flgMailerObject = True Then
                ' The earlier pass has already removed ":" and "/", so only "=" changes in
                ' practice; for example, "Owner=Admin" becomes "Owner-Admin".
                strTitle = strTitle.Replace(":", "-")
                strTitle = strTitle.Replace("/", "-")
                strTitle = strTitle.Replace("=", "-")

                objMailer.AddReportHeader("Report Name", strTitle)
                If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                    objMailer.AddReportHeader("Generated on", ReportGeneratedDate)
                End If
                ' The literal string "Nothing" is the default for an argument the caller did not
                ' supply. The Server header is written when strDomainName is an empty string or
                ' left at "Nothing"; any other domain value is written under Domain.
                If (String.IsNullOrEmpty(strDomainName) = False Or String.IsNullOrEmpty(strHostName) = False) AndAlso (strDomainName <> "Nothing" Or strHostName <> "Nothing") Then
                    If strDomainName <> "" AndAlso strDomainName <> "Nothing" Then
                        objMailer.AddReportHeader("Domain ", strDomainName)
                    Else
                        objMailer.AddReportHeader("Server ", strHostName)
                    End If
                End If
            End If
            intMailerStatus = 0
            ' The Access path passes the database file path and the raw query list. The SQL Server
            ' path passes the authentication mode, database, server and credentials held by
            ' ADConnectionManager.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                intMailerStatus = objMailer.ShowEmailDialogForMDB(objMailer.MakeQueryForMultiple(lstQuery), strDBFullPath, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", "", lstQuery, strReportLicenseType)
            Else
                intMailerStatus = objMailer.ShowEmailDialog(objMailer.MakeQueryForMultiple(lstQuery), ADConnectionManager.CurrentAuthMode, ADConnectionManager.GetSQLDBName, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", "", strReportLicenseType)
            End If

            ' Settings are saved only when the dialog status is cancel or zero and the mailer
            ' reports a non-empty sender. Any other status leaves the stored configuration
            ' unchanged.
            If (intMailerStatus = vbCancel Or intMailerStatus = 0) AndAlso Not String.IsNullOrEmpty(objMailer.FromAddress) Then
                Call StoreConfigSettings(objMailer.SMTPServerName, objMailer.FromAddress)
            End If

            ' This releases the redraw lock set earlier; the Catch releases it too, so the form is
            ' not left frozen after an error.
            LockWindowUpdate(0)
        Catch
            ' Err.Number and Err.Description carry the caught exception's details; the log source
            ' names the updated permission-data email routine.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "EmailReportViewerDataExForPermissionDataUpdated")
            LockWindowUpdate(0)
            intError = 1
        Finally
            objMailer = Nothing
            ' The result is assigned in Finally, so it is set on both the success path and the
            ' error path.
            EmailReportViewerDataEXForPermissionDataUpdated = intError
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same mail flow for a single query string. The license lookup uses gstrCurrentModuleName and
    ''' checks only the Manager and Auditor names. The mailer identity is fixed to the Auditor
    ''' values, and the output folder comes from CurrentPath with an empty name instead of "Export".
    ''' The result is True only when the Catch ran.
    ''' </summary>
    Public Function EmailReportViewerDataEXUpdated(ByRef grd As DataGridView, ByVal ObjFrm As Object, ByVal strQuery As String, ByVal strDBFullPath As String, Optional ByVal FieldDisplayName As String = "", Optional ByVal strDomainName As String = "Nothing", Optional ByVal strHostName As String = "Nothing", Optional ByVal isregistryreport As Boolean = False, Optional ByVal IsPermissionReport As Boolean = False, Optional ByVal ReportGeneratedDate As String = Nothing) As Boolean
        Dim blnEval As Boolean
        Dim flgMailerObject As Boolean

        Dim intError As Short
        Dim oleConnect As OleDbConnection = Nothing ' Connection object
        Dim oleAdapter As OleDbDataAdapter = Nothing ' Data Adapter object

        Dim sqlConnect As SqlConnection = Nothing ' Connection object
        Dim sqlAdapter As SqlDataAdapter = Nothing  ' Data Adapter object

        Dim strDomain As String = String.Empty
        Dim rs As DataSet = Nothing

        Dim obj_grd As Object = Nothing
        Dim obj_grp As New Object

        Dim objMailer As Pelvera.DirectoryServices.Mailer
        Dim strTitle As String = "" ' Title of the current Form
        Dim strNameList() As String = Nothing ' Nothing array to hold field and column names
        Dim strNTReplyToVal As String = String.Empty
        Dim strNTSMTPServer As String = String.Empty
        flgMailerObject = False
        intError = 0 ' Set intError=0, No error
        Try
            'Check Evaluation period

            CheckEval(False, gstrCurrentModuleName, gstrCurrentModuleVersion)
            If gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
                blnEval = True
            Else
                blnEval = False
            End If

            strTitle = ObjFrm.ReportHeaderName
            ' An empty query leaves before the window is locked, so no unlock is needed. Finally
            ' still runs and sets the result from intError, which is 0, so the caller gets False
            ' and no dialog is shown.
            If (ISEmpty(strQuery)) Then Exit Function

            'Lock the Window
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            LockWindowUpdate(ObjFrm.Handle.ToInt32)

            If strTitle.Contains("/") Or strTitle.Contains("\") Or strTitle.Contains("|") Or strTitle.Contains("<>") Or strTitle.Contains("*") Or strTitle.Contains("?") Or strTitle.Contains(":") Or strTitle.Contains("""") Then
                strTitle = strTitle.Replace("/", "_")
                strTitle = strTitle.Replace("\", "_")
                strTitle = strTitle.Replace("|", "_")
                strTitle = strTitle.Replace("<>", "_")
                strTitle = strTitle.Replace("*", "_")
                strTitle = strTitle.Replace("?", "_")
                strTitle = strTitle.Replace(":", "_")
                strTitle = strTitle.Replace("""", "_")
            End If

            Call GetPreviousSettings(strNTReplyToVal, strNTSMTPServer)
            ''create object for a mailer class
            Dim intMailerStatus As Integer
            Dim strEvalLimit As Long
            Dim strReportLicenseType As String
            Dim strUnits As String = ""
            strReportLicenseType = ""

            ' Any other current module name leaves strUnits empty, so the limit falls back to
            ' EVAL_RECORD_COUNT and the license type stays empty.
            If String.Equals(gstrCurrentModuleName, "NTFS Security Manager", StringComparison.InvariantCultureIgnoreCase) = True Then
                strReportLicenseType = gstrManagerLicenseType
                strUnits = gstrManagerModuleTotalUnits
            End If
            If String.Equals(gstrCurrentModuleName, "NTFS Security Auditor", StringComparison.InvariantCultureIgnoreCase) = True Then
                strUnits = gstrAuditorModuleTotalUnits
                strReportLicenseType = gstrAuditorLicenseType
            End If

            If strUnits = "Unlimited" Then
                strEvalLimit = -1 'Unlimited
            ElseIf ISEmpty(strUnits) = False Then
                strEvalLimit = CLng(strUnits)
            Else
                strEvalLimit = EVAL_RECORD_COUNT  'counts for evaluation period count
            End If
            ' These values identify the module to the mailer regardless of strModuleName or
            ' gstrCurrentModuleName.
            Dim strModuleLongName As String = "NTFS Security Auditor"
            Dim strModuleShortName As String = "NTFSSecurityAuditor"
            Dim strModuleVersion As String = "4.1.0"
            Dim strMessage As String = strTitle
            Dim strModuleTitle As String = ""
            Dim strModulePath As String = mGlob.CurrentPath(strModuleTitle, True)


            ' strMessage holds the title after underscore cleaning, before the dash replacement
            ' that follows, so the mailer and the "Report Name" header can differ where "="
            ' appears.
            objMailer = New Pelvera.DirectoryServices.Mailer(strModuleLongName, strModuleShortName, strModuleVersion, strMessage, strModulePath, mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), blnEval, CInt(strEvalLimit), strNTReplyToVal, strNTSMTPServer)
            strTitle = strTitle.Replace(":", "-")
            strTitle = strTitle.Replace("/", "-")
            strTitle = strTitle.Replace("=", "-")

            objMailer.AddReportHeader("Report Name", strTitle)
            If Not String.IsNullOrEmpty(ReportGeneratedDate) Then
                objMailer.AddReportHeader("Generated on", ReportGeneratedDate)
            End If
            ' Example trace: domain left at "Nothing" and host "FS01" passes both tests and fails
            ' the domain check, so the header is "Server " with "FS01". When both arguments stay
            ' at "Nothing", the second test fails and no location header is added.
            If (String.IsNullOrEmpty(strDomainName) = False Or String.IsNullOrEmpty(strHostName) = False) AndAlso (strDomainName <> "Nothing" Or strHostName <> "Nothing") Then
                If strDomainName <> "" AndAlso strDomainName <> "Nothing" Then
                    objMailer.AddReportHeader("Domain ", strDomainName)
                Else
                    objMailer.AddReportHeader("Server ", strHostName)
                End If
            End If
            ' Unlike the list-based function, the query string goes to either dialog unchanged,
            ' and the Access dialog receives Nothing in place of a query list.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                intMailerStatus = objMailer.ShowEmailDialogForMDB(strQuery, strDBFullPath, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", "", Nothing, strReportLicenseType)
            Else
                intMailerStatus = objMailer.ShowEmailDialog(strQuery, ADConnectionManager.CurrentAuthMode, ADConnectionManager.GetSQLDBName, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, ADConnectionManager.SQLServerUserPassword, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", "", strReportLicenseType)
            End If

            ' This mirrors the list-based function: only a cancel or zero status with a non-empty
            ' sender stores the SMTP server and sender.
            If (intMailerStatus = vbCancel Or intMailerStatus = 0) AndAlso Not String.IsNullOrEmpty(objMailer.FromAddress) Then
                Call StoreConfigSettings(objMailer.SMTPServerName, objMailer.FromAddress)
            End If
            LockWindowUpdate(0)
        Catch
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "EmailReportViewerDataExUpdated")
            LockWindowUpdate(0)
            intError = 1
        Finally
            objMailer = Nothing
            ' Both exits, success and failure, reach this assignment, including the early exit on
            ' an empty query.
            EmailReportViewerDataEXUpdated = intError
            rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Replaces the stored account-enumeration servers for one grant task. Existing rows with that
    ''' task name are deleted, then one new row holds the domain-controller and workstation server
    ''' and domain names plus the selected DC option. strResName is used only on SQL Server, as a
    ''' prefix of the table name.
    ''' </summary>
    Public Sub SaveSelectedServerForAccountEnumerationforGrant(ByRef strTaskName As String, ByRef strDBName As String, ByVal strResName As String, ByVal strDCServerName As String, ByVal strDCDomainName As String, ByVal DCOptionSlected As Integer, ByVal strWkServerName As String, ByVal strWkDomainName As String)

        Dim blnOpenConnection As Boolean = False
        Dim objConnection As Object
        Dim objRecordset As Object
        Dim blnRet As Boolean = False

        objConnection = Nothing
        objRecordset = Nothing

        Try
            ' If the back end is neither Access nor SQL Server, blnOpenConnection stays False and
            ' the routine writes nothing.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                ' Rows are deleted through a separate helper before this connection is opened, so
                ' the delete does not depend on the connection opened next.
                DeleteTableRows("tblGrantAccountEnumerationInfo", strDBName, "[TaskName] = " & Quotes(strTaskName))
                blnOpenConnection = OpenConnection(objConnection, strDBName)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' On SQL Server the table name is strResName followed by
                ' tblGrantAccountEnumerationInfo, enclosed in brackets; for example, a prefix
                ' "PermissionManager" targets [PermissionManagertblGrantAccountEnumerationInfo].
                ZapSQLTable("[" & strResName & "tblGrantAccountEnumerationInfo" & "]", strDBName, "[TaskName] = " & Quotes(strTaskName))
                blnOpenConnection = OpenDBConnectionEx(objConnection, strDBName)
            End If

            If blnOpenConnection = True Then

                '---------------------------------------------------
                'Open the tblGrantAccountEnumerationInfo table
                '---------------------------------------------------
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    ' The filter "1=2" matches no row, so the recordset carries the table's
                    ' columns with no data and serves only as a target for AddNew.
                    blnRet = OpenRecordSet(objRecordset, "Select * from [tblGrantAccountEnumerationInfo] where 1=2", objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnRet = OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & strResName & "tblGrantAccountEnumerationInfo" & "] where 1=2")
                End If

                If blnRet = True Then

                    ' AddNew followed by Update writes exactly one row per call; together with the
                    ' delete above, each task name keeps at most the row written by its latest
                    ' successful call.
                    objRecordset.AddNew()

                    objRecordset("TaskName").Value = strTaskName
                    objRecordset("DCServerName").Value = strDCServerName
                    objRecordset("DCDomainName").Value = strDCDomainName
                    objRecordset("DCOption").Value = DCOptionSlected
                    objRecordset("WkServerName").Value = strWkServerName
                    objRecordset("WkDomainName").Value = strWkDomainName
                    objRecordset.Update()
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(objRecordset, True)
                    Else
                        CloseRecordsetEx(objRecordset)
                    End If
                    ' Clearing blnRet after the close means the Catch will not close the recordset
                    ' a second time if a later step fails.
                    blnRet = False
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "SaveSelectedServerForAccountEnumeration")
            ' The two flags record what is still open. blnRet is True only between opening and
            ' closing the recordset, and the recordset is closed before the connection, matching
            ' the normal path.
            If blnRet = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objRecordset, True)
                Else
                    CloseRecordsetEx(objRecordset)
                End If
            End If
            If blnOpenConnection = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Loads the saved grant search report for a task name into the ByRef arguments. The text flags
    ''' Type, User, LocalGroup and GlobalGroup become Booleans, and Description and both profile
    ''' names are copied as text. Only the first matching row is read.
    ''' </summary>
    Public Sub GetReportDetailsforGrant(ByVal ReportName As String, ByRef blnIsAllUsers As Boolean, ByRef UserProfileName As String, ByRef ShareProfileName As String, Optional ByRef Description As String = Nothing, Optional ByRef User As Boolean = True, Optional ByRef LocalGroup As Boolean = True, Optional ByRef GlobalGroup As Boolean = True)

        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnOpenConnection As Boolean = False
        Dim blnRet As Boolean = False
        Dim blnIsAllUserstext As String = String.Empty
        Dim UserTypetext As String = String.Empty
        Dim LocalGrouptext As String = String.Empty
        Dim GlobalGrouptext As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                ' Both back ends use the database registered for PERMISSION_MANAGER. On SQL Server
                ' the table name carries the fixed PermissionManager prefix instead of a
                ' caller-supplied one.
                blnOpenConnection = OpenConnection(objConnection, GObj_DataHandler.DbName(PERMISSION_MANAGER))
            Else
                blnOpenConnection = OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If blnOpenConnection = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRecordset = CreateObject("ADODB.Recordset")
                    ' The task name is joined into the filter through Quotes; the forward-only
                    ' cursor is enough because only the current row is read.
                    blnRet = OpenRecordSet(objRecordset, "Select * from [tblGrantSearchReports] where [TaskName]=" & Quotes(ReportName), objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnRet = OpenRecordsetEx(objConnection, objRecordset, "Select * from [PermissionManagertblGrantSearchReports] where [TaskName]=" & Quotes(ReportName))
                End If
                If blnRet = True Then

                    Err.Clear()
                    If Err.Number = 0 Then

                        ' ToString turns a null field into an empty string. If a read throws, the
                        ' Catch logs it, outputs assigned before that read keep their new values,
                        ' and the rest keep the caller's values.
                        Description = objRecordset("Description").value.ToString
                        blnIsAllUserstext = objRecordset("Type").value.ToString
                        UserProfileName = objRecordset("UserProfile").value.ToString
                        ShareProfileName = objRecordset("ShareProfile").value.ToString
                        UserTypetext = objRecordset("User").value.ToString
                        LocalGrouptext = objRecordset("LocalGroup").value.ToString
                        GlobalGrouptext = objRecordset("GlobalGroup").value.ToString

                        ' Only an exact "Y" gives True. For example, Type "Y" and User "N" set
                        ' blnIsAllUsers to True and User to False, and an empty or lowercase "y"
                        ' value also gives False.
                        blnIsAllUsers = IIf(blnIsAllUserstext = "Y", True, False)
                        User = IIf(UserTypetext = "Y", True, False)
                        LocalGroup = IIf(LocalGrouptext = "Y", True, False)
                        GlobalGroup = IIf(GlobalGrouptext = "Y", True, False)
                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(objRecordset, True)
                    Else
                        CloseRecordsetEx(objRecordset)
                    End If
                    ' As in the save routine, clearing the flag keeps the Catch from closing this
                    ' recordset again.
                    blnRet = False

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetReportDetailsforGrant")
            ' Cleanup mirrors the normal path: the recordset is closed if still open, then the
            ' connection, each with the helper for the active back end.
            If blnRet = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objRecordset, True)
                Else
                    CloseRecordsetEx(objRecordset)
                End If
            End If
            If blnOpenConnection = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If

        End Try

    End Sub
End Module
End Namespace
