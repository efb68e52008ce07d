' Saves the replace-permissions wizard's current settings as a named search in the Permission
' Manager database, on either the Access or the SQL Server back end. SaveSearch is the entry
' point: it resolves the search name, stores the account lists and host lists for each selected
' enumeration mode, then calls a fixed series of save routines for folders, ACE choices, replace
' options, levels and search strings. It finishes with report details and domain-controller and
' workstation selections. Each save routine in this file deletes the rows already stored for the
' task name and then appends fresh ones, so saving again under the same name replaces the earlier
' data. Every routine catches its own exceptions and logs them instead of raising them.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stores every part of the wizard under one search name and hands that name back through the
    ''' ByRef strSearchReportName. When blnProceedDataCollection is False, the folder permissions
    ''' report is also prepared at the end; True skips that step.
    ''' </summary>
    Public Sub SaveSearch(ByVal blnProceedDataCollection As Boolean, Optional ByRef strSearchReportName As String = Nothing)
        Dim intReportID As Short

        ' Any exception in the steps below is written to the log and swallowed, so the caller gets
        ' no error and strSearchReportName keeps the value it came in with.
        Try
            If intReportID > 200 And intReportID < 300 Then
                If SelectAllButton.Text = "&Generate" And SelectAllButton.Enabled Then
                    If _isServerLoaded = True Then
                        Dim intResponse As Short
                        intResponse = MsgBox("You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." & vbNewLine & vbNewLine & "Do you wish to proceed?", vbYesNo + vbQuestion + vbDefaultButton2, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                        If intResponse = vbNo Then
                            Exit Sub
                        Else
                            _isServerLoaded = False
                        End If
                    End If
                End If
            End If

            ' Setting the value to 255 makes both range checks below pass (255 lies between 200
            ' and 300 and is above 220), so the full save branch runs.
            intReportID = 255

            ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32())
            ReportHelpers.LockWindowUpdate(&H0)

            intReportID = 255

            If intReportID > 200 And intReportID < 300 Then
                If intReportID > 220 Then
                    Dim strSearchName As String
                    Dim strSearchPath As String
                    Dim strAcctSearchStr As String
                    Dim strACLSearchStr As String
                    Dim strDcName As String

                    ' The name passed in by the caller is reused, so saving again under an
                    ' existing name overwrites that search's rows; a null or empty name falls back
                    ' to the fixed unsaved-search label.
                    strSearchName = strSearchReportName

                    If String.IsNullOrEmpty(strSearchName) Then
                        strSearchName = "<New search(unsaved)>"
                    End If

                    ' The source path is trimmed before it is stored in the report details further
                    ' down.
                    strSearchPath = Me.SourceTextBox.Text.Trim

                    strACLSearchStr = ""
                    strDcName = ""
                    strAcctSearchStr = ""

                    ' The account to copy from (SearchTextBox) is the one the user accounts list stores.
                    AccountListView.Items.Clear()
                    ' The list is rebuilt with a single entry whose key is the lower-cased account
                    ' text and whose displayed text keeps the original case.
                    AccountListView.Items.Add(LCase(SearchTextBox.Text.Trim), SearchTextBox.Text.Trim, "")
                    'Save Enumeration data for all users at once
                    If SelectedUserEnumMode.Keys.Count > 0 Then
                        ' SelectedUserEnumMode maps an enumeration mode to its stored string (a
                        ' profile name, group names or server names). Each mode present gets its
                        ' own save path, and if the dictionary is empty the Else branch below
                        ' saves the account lists with no servers.
                        For Each intSelectedEnumMode As Integer In SelectedUserEnumMode.Keys
                            ' Both profile-based modes share the account-list save at the end of
                            ' this block, so that save runs once for each of these two modes
                            ' present.
                            If intSelectedEnumMode = UserEnumMode.UserGroupProfile Or intSelectedEnumMode = UserEnumMode.ComputerProfile Then
                                If intSelectedEnumMode = UserEnumMode.ComputerProfile Then
                                    Dim strProfileName As String = String.Empty
                                    ' The key comes from the dictionary's own key list, so this
                                    ' lookup always finds a value.
                                    SelectedUserEnumMode.TryGetValue(intSelectedEnumMode, strProfileName)

                                    Dim sngProfileType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum
                                    ' If the profile type cannot be read, the user is warned and
                                    ' the whole method exits. Rows already written by earlier loop
                                    ' passes stay in place, and nothing from the later steps
                                    ' (folders, options, report details) is saved.
                                    If ReportHelpers.GetScanProfileType(strProfileName, sngProfileType) = False Then
                                        MsgBox("Unable to retrive profile type for " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                        Exit Sub
                                    End If

                                    ' Collects host entries in the form "D" & domain & "\" &
                                    ' computer, with no duplicates. For example, domain CORP and
                                    ' computer PC1 give "DCORP\PC1", and a second PC1 under CORP
                                    ' is not added again.
                                    Dim oParseUserGroups As New List(Of String)

                                    Dim sArrComputerList As Object = Nothing
                                    Dim sArrDomainList As Object = Nothing
                                    Dim objDomainInfo As Object = Nothing
                                    Dim objComputerInfo As Object = Nothing
                                    ' Domains are read first, then the computers of each domain,
                                    ' both for the same scan profile. A failed or empty lookup at
                                    ' either level simply adds nothing for that level.
                                    If ComputerBrowser.AppHelpers.GetDomainListForScanProfile(strProfileName, sArrDomainList, objDomainInfo, mGlob.CurrentPath(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")) Then
                                        If IsNothing(sArrDomainList) = False Then
                                            For iCount As Integer = 0 To UBound(sArrDomainList)
                                                If ComputerBrowser.AppHelpers.GetComputerListForScanProfile(strProfileName, sArrDomainList(iCount), sArrComputerList, objComputerInfo, mGlob.CurrentPath(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")) Then
                                                    If IsNothing(sArrComputerList) = False Then
                                                        For iTemp As Integer = 0 To UBound(sArrComputerList)
                                                            If oParseUserGroups.Contains("D" & sArrDomainList(iCount) & "\" & sArrComputerList(iTemp)) = False Then
                                                                oParseUserGroups.Add("D" & sArrDomainList(iCount) & "\" & sArrComputerList(iTemp))
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                    ' Hosts are written only when at least one was found. This
                                    ' call passes 1 and the profile name, where the server path
                                    ' below passes 0 and an empty string.
                                    If oParseUserGroups.Count > 0 Then
                                        AddHostsForPermissionsReportsInDBInteractiveScanProfile("Reports-Enumeration-UserGroups", oParseUserGroups, strSearchName, 1, strProfileName)
                                    End If
                                End If
                                ' For the user-group profile mode, the stored string is passed on
                                ' whole as the group names.
                                If intSelectedEnumMode = UserEnumMode.UserGroupProfile Then
                                    Dim strUserGroupNames As String = String.Empty
                                    SelectedUserEnumMode.TryGetValue(intSelectedEnumMode, strUserGroupNames)
                                    AddAccountProfileToDBUserEnumeration(strSearchName, "Reports-Enumeration-UserGroups", strUserGroupNames)
                                End If
                                ' Account lists go to the Access database file or to the SQL
                                ' database named from NTFS_AUDITOR and the machine name. If the
                                ' back end is neither of these, no account lists are saved.
                                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    SaveUserAccountsListForScanProfileReplace(AccountListView, strSearchName, REPORT_ID, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
                                    SaveAccountsListForScanProfileReplace(AccountsGrid, strSearchName, REPORT_ID, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
                                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                    SaveUserAccountsListForScanProfileSQLReplace(AccountListView, strSearchName, REPORT_ID, mGlob.NTFS_AUDITOR & "-" & My.Computer.Name)
                                    SaveAccountsListForScanProfileSQLReplace(AccountsGrid, strSearchName, REPORT_ID, mGlob.NTFS_AUDITOR & "-" & My.Computer.Name)
                                End If
                            Else
                                ' Server mode stores the servers, validates the profile against
                                ' them, and then saves both account lists with the same server
                                ' string attached.
                                If intSelectedEnumMode = UserEnumMode.Server Then
                                    Dim strServerNames As String = String.Empty
                                    SelectedUserEnumMode.TryGetValue(intSelectedEnumMode, strServerNames)

                                    ' The same server string is reused for the account-list saves
                                    ' below.
                                    AddServersForPermissionsReportsInDBInteractive(strServerNames, "Reports-Enumeration-UserGroups", strSearchName, 0, "")
                                    ValidateProfileAndStoreServers(strSearchName)
                                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                        SaveUserAccountsListForReplace(AccountListView, strSearchName, REPORT_ID, strServerNames, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
                                        SaveAccountsListForReplace(AccountsGrid, strSearchName, REPORT_ID, strServerNames, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
                                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                        SaveUserAccountsListSQLforReplace(AccountListView, strSearchName, REPORT_ID, strServerNames, mGlob.NTFS_AUDITOR & "-" & My.Computer.Name)
                                        SaveAccountsListSQLforReplace(AccountsGrid, strSearchName, REPORT_ID, strServerNames, mGlob.NTFS_AUDITOR & "-" & My.Computer.Name)
                                    End If
                                End If
                            End If
                        Next
                    Else
                        ' With no enumeration mode selected, the account lists are still saved,
                        ' with an empty server string.
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            SaveUserAccountsListForReplace(AccountListView, strSearchName, REPORT_ID, "", StartupModule.GObj_DataHandler.DbName("Permission Manager"))
                            SaveAccountsListForReplace(AccountsGrid, strSearchName, REPORT_ID, "", StartupModule.GObj_DataHandler.DbName("Permission Manager"))
                        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                            SaveUserAccountsListSQLforReplace(AccountListView, strSearchName, REPORT_ID, "", mGlob.NTFS_AUDITOR & "-" & My.Computer.Name)
                            SaveAccountsListSQLforReplace(AccountsGrid, strSearchName, REPORT_ID, "", mGlob.NTFS_AUDITOR & "-" & My.Computer.Name)
                        End If
                    End If

                    ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both called
                    ' here whichever back end is active; only the result matching the back end is
                    ' passed on. The two check boxes are passed as Booleans that are True only
                    ' when fully Checked.
                    SaveSharedFoldersForReplace(PermissionsGrid, REPORT_ID, strSearchName, _pathCollection, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Permission Manager"), StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupModule.GObj_DataHandler.GetTableResName("Permission Manager"), Me.ApplyToAllCheckBox.CheckState = System.Windows.Forms.CheckState.Checked, IncludeSubfoldersCheckBox.CheckState = System.Windows.Forms.CheckState.Checked)
                    SaveSelectedAceList(strSearchName, GetSelectedAceType())
                    SaveSelectedApplyontoOption(strSearchName, GetSelectedApplyonto(), InheritCheckBox.CheckState = System.Windows.Forms.CheckState.Checked)
                    ' CollectSelectedPermissions is called immediately before
                    ' SaveSelectedPermissions; keep that order when moving either call.
                    CollectSelectedPermissions()
                    SaveSelectedPermissions(strSearchName)
                    SaveReplaceOptions(strSearchName, ReplaceSelectedRadioButton.Checked, ReplaceAllRadioButton.Checked)
                    SaveReplaceLevels(strSearchName, ReplaceUptoNlevel, ReplaceonNlevel, ReplaceafterNlevel, ReplaceLeafNodes, Subfolderlevel, ReplaceSuffix)
                    ' Defined below: this replaces the stored start and end search strings for
                    ' this search name.
                    SaveReplaceSearchStrings(strSearchName)

                    ' "N" is stored when either account list holds a row, and "Y" when both are
                    ' empty.
                    If AccountListView.Items.Count > 0 Or (AccountsGrid.Rows.Count > 0) Then
                        strAcctSearchStr = "N"
                    Else
                        strAcctSearchStr = "Y"
                    End If

                    ' The placeholder text "--Select a Profile--" counts as no selection and
                    ' leaves the stored value as an empty string.
                    If Me.ModeComboBox.Text <> "--Select a Profile--" Then strDcName = Me.ModeComboBox.Text
                    If Me.SourceComboBox.Text <> "--Select a Profile--" Then strACLSearchStr = Me.SourceComboBox.Text

                    ' The strings built above are saved here together with the IsUser,
                    ' IsLocalGroup and IsGlobalGroup flags.
                    SaveReportDetails(strSearchName, strSearchPath, strAcctSearchStr, strDcName, IsUser, strACLSearchStr, IsLocalGroup, IsGlobalGroup)

                    ' Each domain in SelectedDC becomes one row holding the domain and its profile
                    ' name, with the computer fields left empty.
                    For Each strDomainName As String In SelectedDC.Keys
                        Dim strDCProfileName As String = String.Empty
                        SelectedDC.TryGetValue(strDomainName, strDCProfileName)
                        ReportHelpers.SaveSelectedServerForAccountEnumeration(strSearchName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Permission Manager"), StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupModule.GObj_DataHandler.GetTableResName("Permission Manager"), strDomainName, strDCProfileName, DCOption, "", "")
                    Next

                    ' Each computer in SelectedWk becomes one row holding the computer and its
                    ' profile name, with the domain fields left empty, so the two kinds of row can
                    ' be told apart.
                    For Each strComputer As String In SelectedWk.Keys
                        Dim strWKProfileName As String = String.Empty
                        SelectedWk.TryGetValue(strComputer, strWKProfileName)
                        ReportHelpers.SaveSelectedServerForAccountEnumeration(strSearchName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Permission Manager"), StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupModule.GObj_DataHandler.GetTableResName("Permission Manager"), "", "", DCOption, strComputer, strWKProfileName)
                    Next

                    ' Both updates are keyed by _copyFromAccount and the final search name.
                    UpdateReplaceServersForSearchReports(_copyFromAccount, strSearchName)
                    UpdateReplaceHostSettingsForSearchReports(_copyFromAccount, strSearchName)

                    ' The resolved name, including the unsaved-search label when none was given,
                    ' is handed back to the caller. This line is reached only if no earlier step
                    ' exited or threw.
                    strSearchReportName = strSearchName

                    ' The report is prepared from the grid and the tree under the same search name
                    ' that was just saved.
                    If blnProceedDataCollection = False Then
                        Call PrepareFolderPermissionsReport(REPORT_ID, PermissionsGrid, Me.PermissionTree, strSearchName)
                    End If
                End If

                ' Clearing _isValidated after every save that gets this far means validation has
                ' to run again before the next use.
                _isValidated = False
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description carry the caught exception's details into the log,
            ' together with the form and method names.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SaveSearch")
        End Try
    End Sub


    ''' <summary>
    ''' Rewrites the start and end search strings for one task. Start strings and end strings each
    ''' go into separate rows of the same table, and each row fills only its own column.
    ''' </summary>
    Private Sub SaveReplaceSearchStrings(ByVal strTaskName As String)
        Dim blnAdoCn As Boolean
        Dim adoCn As Object = Nothing
        Dim adoRs As Object = Nothing
        blnAdoCn = False

        Dim blnRet As Boolean = False
        Dim strExcludedAcctname As String
        Dim strExcludePath As String

        Try
            ' The existing rows for the task are deleted before a connection is opened, so if the
            ' open then fails the task is left with no rows in this table.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'Delete existing task
                ReportHelpers.DeleteTableRows("tblReplaceSearchStringlist", StartupModule.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                adoCn = CreateObject("ADODB.Connection")
                blnAdoCn = ReportHelpers.OpenConnection(adoCn, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            Else
                'Delete existing task
                ReportHelpers.ZapSQLTable("[PermissionManagertblReplaceSearchStringlist]", StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                blnAdoCn = ReportHelpers.OpenDBConnectionEx(adoCn, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If


            ' All writes are skipped when the connection did not open; the deletion above has
            ' already happened by then.
            If blnAdoCn = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    adoRs = CreateObject("ADODB.Recordset")
                    ' The "where 1=2" filter opens the recordset with the table's columns but no
                    ' rows, which is all that AddNew needs in order to append.
                    blnRet = ReportHelpers.OpenRecordSet(adoRs, "Select * from [tblReplaceSearchStringlist] where 1=2", adoCn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    blnRet = mGlob.OpenRecordsetEx(adoCn, adoRs, "Select * from [PermissionManagertblReplaceSearchStringlist] where 1=2")
                End If


                If blnRet = True Then
                    ' Each entry in SearchStartStringList becomes one row with TaskName and
                    ' StartStrings set. An empty list writes no start rows.
                    For Each strExcludePath In SearchStartStringList
                        Err.Clear()

                        If Err.Number = 0 Then
                            adoRs.AddNew()

                            adoRs("TaskName") = (strTaskName)
                            adoRs("StartStrings") = (strExcludePath)
                            adoRs.Update()
                        End If
                    Next

                    ' Each entry in SearchEndStringList becomes one row with TaskName and
                    ' EndStrings set, in the same table as the start rows.
                    For Each strExcludedAcctname In SearchEndStringList
                        Err.Clear()

                        If Err.Number = 0 Then
                            adoRs.AddNew()

                            adoRs("TaskName") = (strTaskName)
                            adoRs("EndStrings") = (strExcludedAcctname)
                            adoRs.Update()
                        End If
                    Next
                    ' The close call is matched to the call that opened the recordset for the
                    ' active back end.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(adoRs, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(adoRs)
                    End If
                End If


                ' The connection is closed only when it was opened, and with the helper that
                ' matches the active back end.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(adoCn)
                Else
                    ReportHelpers.CloseDBConnectionEx(adoCn)
                End If
            End If
        Catch ex As Exception
            ' After logging, the recordset is closed only if it was opened and the connection only
            ' if it was opened, so a failure part-way through does not leave them open.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SaveReplaceSearchStrings")
            If blnAdoCn = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If blnRet = True Then ReportHelpers.CloseRecordset(adoRs, True)
                    ReportHelpers.CloseConnection(adoCn)
                Else
                    If blnRet = True Then ReportHelpers.CloseRecordsetEx(adoRs)
                    ReportHelpers.CloseDBConnectionEx(adoCn)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites only the end search strings for one task, into their own table, using the same
    ''' delete-then-append steps as SaveReplaceSearchStrings.
    ''' </summary>
    Private Sub SaveReplaceEndSearchStrings(ByVal strTaskName As String)
        Dim blnAdoCn As Boolean
        Dim adoCn As Object = Nothing
        Dim adoRs As Object = Nothing
        blnAdoCn = False

        Dim blnRet As Boolean = False
        Dim strExcludedAcctname As String

        Try
            ' The rows already stored for this task are removed first, so the table ends up
            ' holding exactly the current SearchEndStringList.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'Delete existing task
                ReportHelpers.DeleteTableRows("tblReplaceEndSearchStrings", StartupModule.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                adoCn = CreateObject("ADODB.Connection")
                blnAdoCn = ReportHelpers.OpenConnection(adoCn, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            Else
                'Delete existing task
                ReportHelpers.ZapSQLTable("[PermissionManagertblReplaceEndSearchStrings]", StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))

                blnAdoCn = ReportHelpers.OpenDBConnectionEx(adoCn, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If


            If blnAdoCn = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    adoRs = CreateObject("ADODB.Recordset")
                    blnRet = ReportHelpers.OpenRecordSet(adoRs, "Select * from [tblReplaceEndSearchStrings] where 1=2", adoCn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    blnRet = mGlob.OpenRecordsetEx(adoCn, adoRs, "Select * from [PermissionManagertblReplaceEndSearchStrings] where 1=2")
                End If

                ' Each entry in SearchEndStringList becomes one row; an empty list leaves the task
                ' with no rows here.
                If blnRet = True Then
                    For Each strExcludedAcctname In SearchEndStringList
                        Err.Clear()

                        If Err.Number = 0 Then
                            adoRs.AddNew()

                            adoRs("TaskName") = (strTaskName)
                            adoRs("EndStrings") = (strExcludedAcctname)
                            adoRs.Update()
                        End If
                    Next
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(adoRs, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(adoRs)
                    End If
                End If


                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(adoCn)
                Else
                    ReportHelpers.CloseDBConnectionEx(adoCn)
                End If
            End If
        Catch ex As Exception
            ' Failures are logged under this method's name and are not passed on to the caller.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "SaveReplaceEndSearchStrings")
        End Try
    End Sub

End Class
End Namespace
