' Loads saved report-level options and per-folder contact details from either an Access file or
' SQL Server, and runs the vulnerabilities report for shared folders. Each database routine picks
' its open and close helpers from ADConnectionManager.BackEndDatabase. RunVulnerabilitiesReport
' copies the connection settings from DataAccessHelper into ADConnectionManager before it calls
' the report object, so both classes report the same back end. Every routine reads at most the
' first row that matches its filter and writes that row into ByRef outputs. Both On Error routines
' send errors to a shared cleanup label that closes whatever is still open.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSAuditorManager

Partial Friend Class ReportExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the ByRef outputs from the first row of the folder-permission report-level options
    ''' table that matches the report ID and/or task name; strDBFullPath is not read, and when
    ''' nothing is found every output except blnHideIdenticalPermissions keeps the value the caller
    ''' passed in.
    ''' </summary>
    Public Sub GetFolderPermVulnerabilitiesReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String, ByRef blnIncludeMembership As Boolean, ByRef blnIncludeSid As Boolean, ByRef strValidate As String, ByRef strSkipCollection As String, ByRef ValdSMTPServer As String, ByRef ValdMailBody As String, ByRef ValdMailSubject As String, ByRef ValdFromAddress As String, ByRef ValdToAddress As String, ByRef CanHighlight As String, ByRef ItemsSelected As String, ByRef PermissionsSelected As String, ByRef AccountsSelected As String, ByRef CanIncludeErrors As String, ByRef ExcludeInheritance As Boolean, ByRef FilterConditions As String, ByRef CustomFields As String, ByRef blnIncludeMember As Boolean, ByRef blnUnknown As Boolean, ByRef blnDisabled As Boolean, ByRef blnExpired As Boolean, ByRef blnIncludefilesOwner As Boolean, Optional ByVal strTaskName As String = "")
        On Error GoTo ErrHandler
        Dim lcn_Conx As Object
        Dim rcd_Aux As Object
        Dim blnRetVal As Boolean
        Dim blnIsAllOK As Boolean
        Dim strCriteria As String
        Dim strSQL As String
        ' Clearing the handles first lets the cleanup section test them for Nothing even when an
        ' error occurs before anything is opened.
        lcn_Conx = Nothing
        rcd_Aux = Nothing
        blnRetVal = False
        blnIsAllOK = False
        ' This is the only output reset up front, so a missing row or a skipped query still
        ' returns a defined False for it.
        blnHideIdenticalPermissions = False
        ' The query runs only if at least one key is supplied; with both keys empty no database is
        ' touched.
        If Not ISEmpty(strReportID) Or Not ISEmpty(strTaskName) Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                lcn_Conx = CreateObject("ADODB.Connection")
                ' The Access back end reads its options from the NTFSSAInfo.src file under the
                ' current path, not from strDBFullPath.
                blnRetVal = OpenConnection(lcn_Conx, mGlob.CurrentPath("NTFSSAInfo.src", True))
                ' strResName is ByVal, so clearing it here only drops the resource prefix from the
                ' table name built below for the Access case.
                strResName = ""
            Else
                blnRetVal = OpenDBConnectionEx(lcn_Conx, ADConnectionManager.GetSQLDBName())
            End If
            If blnRetVal Then
                strCriteria = vbNullString
                ' The table name joins the configured table prefix, the resource name and the base
                ' name; with report ID R1 and task T1 the final query ends in WHERE [ReportID] =
                ' Quotes(R1) AND [TaskName] = Quotes(T1).
                strSQL = "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblFolderPermReportLevelOptions] "
                If Not ISEmpty(strReportID) Then
                    strCriteria = " WHERE [ReportID] = " & Quotes(strReportID)
                End If
                If Not ISEmpty(strTaskName) Then
                    ' With a report ID the task name is added to its filter; without one the
                    ' query filters on task name only.
                    If Not ISEmpty(strCriteria) Then
                        strCriteria = strCriteria & " AND [TaskName] = " & Quotes(strTaskName)
                    Else
                        strCriteria = " WHERE [TaskName] = " & Quotes(strTaskName)
                    End If
                End If
                strSQL = strSQL & strCriteria
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rcd_Aux = CreateObject("ADODB.Recordset")
                    ' The cursor is forward-only and read-only because the routine reads just one
                    ' row and changes nothing.
                    blnIsAllOK = OpenRecordSet(rcd_Aux, strSQL, lcn_Conx, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseServer)
                Else
                    blnIsAllOK = OpenRecordsetEx(lcn_Conx, rcd_Aux, strSQL)
                End If
                If blnIsAllOK Then
                    ' Only the first matching row is used; any extra rows for the same report or
                    ' task are ignored.
                    If Not rcd_Aux.EOF Then
                        ' Flag columns hold "Y" for true, so "Y" maps to True and any other value,
                        ' including "N", maps to False.
                        blnHideIdenticalPermissions = IIf(rcd_Aux("Hide Identical Permissions").Value = "Y", True, False)
                        blnIncludeMembership = IIf(rcd_Aux("Include Membership").Value = "Y", True, False)
                        blnIncludeSid = IIf(rcd_Aux("Include SID").Value = "Y", True, False)
                        strValidate = rcd_Aux("CanValidate").Value.ToString
                        strSkipCollection = rcd_Aux("SkipCollection").Value.ToString
                        ValdSMTPServer = rcd_Aux("ValdSMTPServer").Value.ToString
                        ValdMailBody = rcd_Aux("ValdMailBody").Value.ToString
                        ValdMailSubject = rcd_Aux("ValdMailSubject").Value.ToString
                        ValdFromAddress = rcd_Aux("ValdFromAddress").Value.ToString
                        ValdToAddress = rcd_Aux("ValdToAddress").Value.ToString
                        ' CanHighlight is a String, so the Boolean from IIf is stored as its text
                        ' form, "True" or "False".
                        CanHighlight = IIf(rcd_Aux("CanHighlight").Value = "Y", True, False)
                        ItemsSelected = rcd_Aux("ErrorDetails").Value.ToString
                        PermissionsSelected = rcd_Aux("PermissionDetails").Value.ToString
                        AccountsSelected = rcd_Aux("AccountDetails").Value.ToString
                        CanIncludeErrors = rcd_Aux("IncludeErrors").value.ToString
                        FilterConditions = rcd_Aux("FilterConditions").Value.ToString
                        CustomFields = rcd_Aux("CustomFields").Value.ToString
                        ExcludeInheritance = IIf(rcd_Aux("ExcludeInheritance").Value = "Y", True, False)
                        blnIncludeMember = IIf(rcd_Aux("Include Member").Value = "Y", True, False)
                        ' Unlike the "Y" flag columns, Unknown, Disabled and Expired are assigned
                        ' directly, so the stored value must convert to Boolean.
                        blnUnknown = rcd_Aux("Unknown").Value
                        blnDisabled = rcd_Aux("Disabled").Value
                        blnExpired = rcd_Aux("Expired").Value
                        blnIncludefilesOwner = IIf(rcd_Aux("Include Files").Value = "Y", True, False)
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call CloseRecordset(rcd_Aux, True)
                    Else
                        Call CloseRecordsetEx(rcd_Aux)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call CloseConnection(lcn_Conx)
                Else
                    Call CloseDBConnectionEx(lcn_Conx)
                End If
            End If
        End If
' Reached both after a normal finish and, through Resume, after an error, so any recordset or
' connection left open is closed here as well.
Hell:
        If Not rcd_Aux Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call CloseRecordset(rcd_Aux, True)
            Else
                Call CloseRecordsetEx(rcd_Aux)
            End If
        End If
        If Not lcn_Conx Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call CloseConnection(lcn_Conx)
            Else
                Call CloseDBConnectionEx(lcn_Conx)
            End If
        End If
        Exit Sub
ErrHandler:
        ' Errors are logged with their number and description and are not raised to the caller,
        ' which then sees partly filled outputs.
        Call mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")
        Resume Hell
    End Sub

    ''' <summary>
    ''' Builds the shared-folder list for the named report and hands it to the NTFSAuditorManager
    ''' report object, which produces the vulnerabilities report; bIncludeMembership is passed on
    ''' unchanged.
    ''' </summary>
    Private Sub RunVulnerabilitiesReport(ByVal strReportName As String, ByVal strDBFullPath As String, ByVal strTaskName As String, ByVal strResName As String, ByRef bIncludeMembership As Boolean)
        On Error GoTo ErrHandler
        Dim blnRetVal As Boolean, blnRetVal1 As Boolean, blnRetVal2 As Boolean, bAppendRowsOnOutput As Boolean, ExportExcel As Boolean, blnHideIdentical As Boolean, blnExcludeInheritance As Boolean, blnIncludeMember As Boolean, blnIncludeFiles As Boolean
        Dim CanIncludeErrors As String, sAccessType As String
        Dim oReports As Object
        Dim iRetVal As Integer
        Dim sTypeStr As String, strDocName As String, strSID As String, strPermAdv As String, strInclInh As String, strRunSysDate As String, sExcludeGroupStr As String, strInheritedFrom As String
        Dim aryTemp As Object() = Nothing
        Dim bIncludeErrors As Boolean
        blnRetVal = False
        blnRetVal1 = False
        blnRetVal2 = False
        iRetVal = 0
        strInheritedFrom = String.Empty
        strDocName = String.Empty
        CanIncludeErrors = String.Empty
        strRunSysDate = String.Empty
        strPermAdv = String.Empty
        strInclInh = String.Empty
        strSID = String.Empty
        sExcludeGroupStr = String.Empty
        bAppendRowsOnOutput = False
        sTypeStr = String.Empty
        sAccessType = String.Empty
        ExportExcel = False
        blnHideIdentical = False
        blnExcludeInheritance = False
        blnIncludeMember = False
        blnIncludeFiles = False
        ' Nothing runs unless the folder list can be prepared; PrepareSharedFoldersList fills
        ' aryTemp, which becomes the folder input of the report call.
        If PrepareSharedFoldersList(strReportName, strDBFullPath, strTaskName, aryTemp, strResName) Then
            If DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' The Access and SQL Server back ends each have their own check for the
                ' Vulnerabilities storage, and it runs before the report object is created.
                Call _dataHandler.CheckDb("Vulnerabilities")
            Else
                Call _dataHandler.CheckScheduleSQLDB("Vulnerabilities", _dataHandler.Gstr_TableTimeStamp, "")
            End If
            ' oReports is declared as Object, so its members are resolved at run time.
            oReports = New NTFSAuditorManager.Reports
            ' The data handler's tab name is set to "Reports-" plus the report name, for example
            ' "Reports-Shares" for a report named Shares, before the handler is passed to the
            ' report object.
            _dataHandler.GStr_Tab = "Reports-" & strReportName
            oReports.GObj_DataHandler = _dataHandler

            ' The report object receives the window handles of the status and current-folder text
            ' boxes, as integers.
            oReports.PermissionsReportStatusWindowHandle = txtStatus.Handle.ToInt32
            oReports.PermissionsReportFolderNameWindowHandle = txtFolderName.Handle.ToInt32

            ' ADConnectionManager is synchronised with DataAccessHelper here; the back-end test
            ' just below and the other routines in this class read ADConnectionManager, so this
            ' copy has to come first.
            ADConnectionManager.BackEndDatabase = DataAccessHelper.BackEndDatabase
            ADConnectionManager.SQLServerName = DataAccessHelper.SQLServerName
            ADConnectionManager.SQLServerUserName = DataAccessHelper.SQLServerUserName
            ADConnectionManager.SQLServerUserPassword = DataAccessHelper.SQLServerUserPassword
            ADConnectionManager.CurrentAuthMode = DataAccessHelper.CurrentAuthMode

            'Set a reference to the controls on this form to be used by the NTFSAuditor business objects for updating the UI for display to the user.
            oReports.PermissionReportFolderTexbox_PowerExport = txtStatus
            oReports.PermissionReportFolderProcessingTexbox_PowerExport = txtFolderName

            bIncludeErrors = False
            ' The error flag is compared as "True" for Access and "-1" for SQL Server, the two
            ' text forms the flag can take for each back end.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                bIncludeErrors = IIf(CanIncludeErrors = "True", True, False)
            Else
                bIncludeErrors = IIf(CanIncludeErrors = "-1", True, False)
            End If

            ' The call passes the report name, zero, False, the prepared folder array and the
            ' membership flag.
            oReports.VulnerabilitiesSharedFolderPermissions(strReportName, 0, False, aryTemp, bIncludeMembership)
            oReports = Nothing
        End If
' Cleanup runs after both success and error, releasing the folder array and the report object.
Hell:
        If Not IsNothing(aryTemp) Then
            'Clean up the array element
            aryTemp = Nothing
        End If
        oReports = Nothing
        Exit Sub
ErrHandler:
        ' Errors are written to an error log file in the report export folder, and then the
        ' routine finishes through the cleanup label.
        Call WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "ValidateVulnerabilitiesReportFolders", Nothing)
        Resume Hell
    End Sub

    ''' <summary>
    ''' Looks up the row for one folder path in the SOX permissions folder table and returns its
    ''' e-mail, group name, folder manager and folder name through ByRef arguments; if no row
    ''' matches, those arguments keep their incoming values.
    ''' </summary>
    Private Sub ReadFolderContacts(ByRef Strumail As String, ByRef Strtmail As String, ByRef Strbody As String, ByVal strFolderPath As String, ByVal StrExportType As String, ByRef strDBFullPath As String, ByVal StrResName As String, ByRef StrfdName As String)
        Dim mPos As Integer
        Dim lcnDB As Object = Nothing
        Dim rstMailID As Object = Nothing
        ' DBName is the text after the last backslash, so "C:\Data\Audit.mdb" gives "Audit.mdb";
        ' the SQL Server branch replaces it with the configured database name.
        Dim DBName As String = strDBFullPath.Substring(strDBFullPath.LastIndexOf("\") + 1)
        ' mPos is the position of the first backslash; for "C:\Data" it is 2, so the text before
        ' it is "C:".
        mPos = strDBFullPath.IndexOf("\")
        Dim Struser As String
        If mPos > 0 Then
            Struser = strDBFullPath.Substring(0, mPos)
        End If
        Dim strQuery As String
        Try
            ' Only the Access and SQL Server back ends are handled; for any other value no query
            ' runs and the outputs are left unchanged.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                lcnDB = CreateObject("ADODB.Connection")
                rstMailID = CreateObject("ADODB.Recordset")

                ' In the Access case strDBFullPath is opened directly, so it must name the
                ' database file that holds the folder table.
                If OpenConnection(lcnDB, strDBFullPath) Then
                    strQuery = "Select * from [tblFolders-SOXPermissions] where [Folder Path] =" & Quotes(strFolderPath)
                    If OpenRecordSet(rstMailID, "Select [Folder Name], [E-mail], [Group Name], [FolderManager] from [tblFolders-SOXPermissions] where [Folder Path] =" & Quotes(strFolderPath), lcnDB, mGlob.CursorTypeEnum.adOpenDynamic, mGlob.LockTypeEnum.adLockPessimistic, mGlob.CursorLocationEnum.adUseServer) Then
                        If Not rstMailID Is Nothing Then
                            ' State is non-zero only when the recordset is open, so a closed
                            ' recordset is skipped without reading any fields.
                            If rstMailID.State Then
                                If Not rstMailID.EOF Then
                                    Strumail = rstMailID("E-mail").Value().ToString
                                    Strtmail = rstMailID("Group Name").Value.ToString
                                    Strbody = rstMailID("FolderManager").Value.ToString
                                    StrfdName = rstMailID("Folder Name").Value.ToString
                                End If
                            End If
                        End If
                    End If
                    Call CloseRecordset(rstMailID, True)
                End If
                Call CloseConnection(lcnDB)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                DBName = ADConnectionManager.GetSQLDBName()
                If OpenDBConnectionEx(lcnDB, DBName) Then

                    ' In the SQL Server case the table name carries the configured table prefix
                    ' and the resource name, as the options query above does.
                    If OpenRecordsetEx(lcnDB, rstMailID, "Select [Folder Name], [E-mail], [Group Name], [FolderManager] from [" & ADConnectionManager.GetSQLTablesName() & StrResName & "tblFolders-SOXPermissions] where [Folder Path] =" & Quotes(strFolderPath)) Then
                        If Not rstMailID Is Nothing Then
                            If rstMailID.State Then
                                If Not rstMailID.EOF Then
                                    Strumail = rstMailID("E-mail").Value().ToString
                                    Strtmail = rstMailID("Group Name").Value.ToString
                                    Strbody = rstMailID("FolderManager").Value.ToString
                                    StrfdName = rstMailID("Folder Name").Value.ToString
                                End If
                            End If
                        End If
                    End If
                    Call CloseRecordsetEx(rstMailID)
                End If
                Call CloseDBConnectionEx(lcnDB)
            End If

        Catch ex As Exception
            ' The Catch block logs the error and then closes the recordset and connection that
            ' were opened before the failure, so a failed lookup leaves nothing open.
            mGlob.WriteToLog(Err.Number, Err.Description, "Schedule", "GetEmailforExport")
            If Not rstMailID Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call CloseRecordset(rstMailID, True)
                Else
                    Call CloseRecordsetEx(rstMailID)
                End If
            End If
            If Not lcnDB Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call CloseConnection(lcnDB)
                Else
                    Call CloseDBConnectionEx(lcnDB)
                End If
            End If
        End Try

    End Sub

End Class
