' Saves the Power Search wizard's current settings as a named search report, using a separate save
' helper for each group of options. SaveSearch reads the selected enumeration modes, grids, check
' boxes and radio buttons. It sends each write to its MS Access or SQL Server variant, chosen by
' ADConnectionManager.BackEndDatabase. Shared form state decides which writes happen: ACEOption,
' _reportKey, CustomFields and SelectedUserEnumMode, with "DACL", "SACL" and "ACL" each choosing
' different grids, tables and flags. The report name is settled first, keys every write, and is
' handed back through the ByRef argument.
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NtfsSecurityReports
Imports NtfsSecurityReports.ReportHelpers
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes every part of the search under one report name; blnProceedDataCollection = False also
    ''' builds the folder permissions report at the end, and strSearchReportName receives the name
    ''' that was actually used.
    ''' </summary>
    Public Sub SaveSearch(ByVal blnProceedDataCollection As Boolean, Optional ByRef strSearchReportName As String = Nothing)
        Dim intWizardType As Short
        Dim enmProfileType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum
        Dim strAllAccounts As String = String.Empty
        Dim strReportName As String = String.Empty
        Dim strSearchText As String = String.Empty
        Dim strProfileName As String = String.Empty
        Dim intScanOption As Integer = 0
        Dim strParentOption As String
        Dim blnShowInherited, blnShowDeny, blnShowAllow As Boolean
        Dim intEnumMode As Integer
        Dim lstComputers As List(Of String)
        Dim strProfile As String
        Dim objComputers, objComputerTypes, objDomains, objDomainTypes As Object
        Dim intDomain, intComputer As Integer
        Dim strCustomProfile As String
        Dim strServers As String
        Try
            If intWizardType > 200 And intWizardType < 300 Then
                If cmdOK.Text = "&Generate" And cmdOK.Enabled Then
                    If _isEnumerating Then
                        If chkHideIdenticalPermissions.CheckState = Windows.Forms.CheckState.Unchecked Then
                            Dim dlgResult As Short = MsgBox("You have chosen to include files that have the same permissions as that of the parent folder for viewing. This may consume significantly high memory resources depending on the number of files processed." & vbNewLine & vbNewLine & "Do you wish to proceed?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, GStr_MsgCap)
                            If dlgResult = MsgBoxResult.No Then
                                Exit Sub
                            Else
                                _isEnumerating = False
                            End If
                        End If
                    End If
                End If
            End If
            intWizardType = 255
            mGlob.LockWindowUpdate(Me.Handle.ToInt32)
            mGlob.LockWindowUpdate(0)
            ' With the wizard type set to 255, both range checks below pass (255 is above 220 and
            ' below 300), so the save path always runs.
            intWizardType = 255
            If intWizardType > 200 And intWizardType < 300 Then
                If intWizardType > 220 Then
                    strReportName = strSearchReportName
                    ' A Nothing or empty name from the caller is replaced by a fixed placeholder,
                    ' so every later write still has a non-empty report key.
                    If String.IsNullOrEmpty(strReportName) Then
                        strReportName = "<New search(unsaved)>"
                    End If
                    strSearchText = SearchTextBox.Text.Trim()
                    ' SelectedUserEnumMode maps a mode number to its text: 0 holds a server
                    ' string, 1 a scan profile name and 2 a custom account profile; other keys are
                    ' skipped by the loop.
                    If SelectedUserEnumMode.Keys.Count > 0 Then
                        For Each intEnumMode In SelectedUserEnumMode.Keys
                            If intEnumMode = 2 Or intEnumMode = 1 Then
                                If intEnumMode = 1 Then
                                    strProfile = String.Empty
                                    SelectedUserEnumMode.TryGetValue(intEnumMode, strProfile)
                                    ' If the profile type cannot be read, the method returns
                                    ' without an exception, and writes already made for earlier
                                    ' keys in this loop stay in place.
                                    If Not GetScanProfileType(strProfile, enmProfileType) Then
                                        MsgBox("Unable to retrive profile type for " & Quotes(strProfile) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                        Exit Sub
                                    End If
                                    lstComputers = New List(Of String)
                                    objComputers = Nothing
                                    objDomains = Nothing
                                    objDomainTypes = Nothing
                                    objComputerTypes = Nothing
                                    ' Servers are collected across every domain of the profile;
                                    ' each entry is "D" plus domain plus "\" plus computer, e.g.
                                    ' domain CORP and computer FS01 give "DCORP\FS01", and
                                    ' Contains keeps each entry once.
                                    If NtfsSecurityReports.ReportHelpers.GetDomainListForScanProfile(strProfile, objDomains, objDomainTypes) AndAlso Not IsNothing(objDomains) Then
                                        For intDomain = 0 To UBound(objDomains, 1)
                                            If NtfsSecurityReports.ReportHelpers.GetComputerListForScanProfile(strProfile, CStr(objDomains(intDomain)), objComputers, objComputerTypes) AndAlso Not IsNothing(objComputers) Then
                                                For intComputer = 0 To UBound(objComputers, 1)
                                                    If Not lstComputers.Contains(CStr("D" & objDomains(intDomain) & "\" & objComputers(intComputer))) Then
                                                        lstComputers.Add(CStr("D" & objDomains(intDomain) & "\" & objComputers(intComputer)))
                                                    End If
                                                Next
                                            End If
                                        Next
                                    End If
                                    ' An empty list means the profile resolved to no computers, so
                                    ' no server row is written for mode 1.
                                    If lstComputers.Count > 0 Then
                                        AddServersForPermissionsReportsInDBInteractive(String.Join(",", lstComputers), "Reports-Enumeration-UserGroups", strReportName, 1, strProfile)
                                    End If
                                End If
                                ' Mode 2 stores the custom account profile instead of a server
                                ' list; the accounts save below still runs for both modes 1 and 2.
                                If intEnumMode = 2 Then
                                    strCustomProfile = String.Empty
                                    SelectedUserEnumMode.TryGetValue(intEnumMode, strCustomProfile)
                                    AddAccountProfileToDBUserEnumeration(strReportName, "Reports-Enumeration-UserGroups", strCustomProfile)
                                End If
                                ' Only MSAccess and SQLServer are handled; any other backend value
                                ' skips the accounts save for modes 1 and 2.
                                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    SaveAccountsListForScanProfileSearch(GridSearchResults, strReportName, _reportKey, StartupModule.GObj_DataHandler.DbName("Power Search"))
                                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                    SaveAccountsListForScanProfileSQLSearch(GridSearchResults, strReportName, _reportKey, ADConnectionManager.GetSQLDBName())
                                End If
                            ElseIf intEnumMode = 0 Then
                                ' Mode 0 passes its stored server string through unchanged, with
                                ' mode flag 0 and no profile, then validates it against the
                                ' report.
                                strServers = String.Empty
                                SelectedUserEnumMode.TryGetValue(intEnumMode, strServers)
                                AddServersForPermissionsReportsInDBInteractive(strServers, "Reports-Enumeration-UserGroups", strReportName, 0, "")
                                ValidateProfileAndStoreServers(strReportName)
                                ' ACL and SACL save accounts from GridSearchResults, while DACL
                                ' saves from GridAccountList, and only when neither audit nor deny
                                ' permissions are checked.
                                If ACEOption = "ACL" Or ACEOption = "SACL" Then
                                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                        SaveAccountsListForSearch(GridSearchResults, strReportName, _reportKey, strServers, StartupModule.GObj_DataHandler.DbName("Power Search"))
                                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                        SaveAccountsListSQLSearch(GridSearchResults, strReportName, _reportKey, strServers, ADConnectionManager.GetSQLDBName())
                                    End If
                                ElseIf ACEOption = "DACL" Then
                                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                        If Not (CheckAuditPermissions.Checked Or CheckDenyPermissions.Checked) Then
                                            SaveAccountsListForSearch(GridAccountList, strReportName, _reportKey, strServers, StartupModule.GObj_DataHandler.DbName("Power Search"))
                                        End If
                                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                        If Not (CheckAuditPermissions.Checked Or CheckDenyPermissions.Checked) Then
                                            SaveAccountsListSQLSearch(GridAccountList, strReportName, _reportKey, strServers, ADConnectionManager.GetSQLDBName())
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Else
                        ' With no enumeration mode selected, the same account saves run with an
                        ' empty server string.
                        If ACEOption = "ACL" Or ACEOption = "SACL" Then
                            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                SaveAccountsListForSearch(GridSearchResults, strReportName, _reportKey, "", StartupModule.GObj_DataHandler.DbName("Power Search"))
                            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                SaveAccountsListSQLSearch(GridSearchResults, strReportName, _reportKey, "", ADConnectionManager.GetSQLDBName())
                            End If
                        ElseIf ACEOption = "DACL" Then
                            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                If Not (CheckAuditPermissions.Checked Or CheckDenyPermissions.Checked) Then
                                    SaveAccountsListForSearch(GridAccountList, strReportName, _reportKey, "", StartupModule.GObj_DataHandler.DbName("Power Search"))
                                End If
                            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                If Not (CheckAuditPermissions.Checked Or CheckDenyPermissions.Checked) Then
                                    SaveAccountsListSQLSearch(GridAccountList, strReportName, _reportKey, "", ADConnectionManager.GetSQLDBName())
                                End If
                            End If
                        End If
                    End If
                    ' IIf evaluates both arguments, so DbName and SingleSQLDbName are both called
                    ' even though only the one matching the backend is used.
                    SaveSharedFolderListForSearch(GridFolderList, _reportKey, strReportName, _selectedShares, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Power Search"), StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))), StartupModule.GObj_DataHandler.GetTableResName("Power Search"))
                    blnShowInherited = False
                    blnShowDeny = False
                    blnShowAllow = False
                    ' The inherited flag comes from a different check box for each ACE option;
                    ' deny and allow flags are set only for ACL and otherwise stay False.
                    If ACEOption = "DACL" Then
                        blnShowInherited = InheritedOnlyCheckBox.Checked
                    ElseIf ACEOption = "SACL" Then
                        blnShowInherited = ReadOnlyCheckBox.Checked
                    ElseIf ACEOption = "ACL" Then
                        blnShowInherited = ShowInheritedCheckBox.Checked
                        blnShowDeny = DenyRadioButton.Checked
                        blnShowAllow = AllowRadioButton.Checked
                    End If
                    ' The four extra permission columns are appended to CustomFields itself, not a
                    ' copy, so the longer value stays after this method returns.
                    If CustomFields.Contains("[Permissions]") Then
                        CustomFields = CustomFields & ", "
                        CustomFields = CustomFields & "[Additional Permissions], [Special Permissions], [Special Extra Permissions], [Extra Permissions]"
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        SaveFolderPermBuiltinReportLevelOptionsForSearch(strReportName, StartupModule.GObj_DataHandler.DbName("Power Search"), _reportKey, chkHideIdenticalPermissions.CheckState = Windows.Forms.CheckState.Checked, ApplyPermissionsCheckBox.CheckState = Windows.Forms.CheckState.Checked, blnShowInherited, CustomFields, blnShowDeny, blnShowAllow)
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        SaveFolderPermBuiltinReportLevelOptionsSQLForSearch(strReportName, ADConnectionManager.GetSQLDBName(), _reportKey, chkHideIdenticalPermissions.CheckState = Windows.Forms.CheckState.Checked, ApplyPermissionsCheckBox.CheckState = Windows.Forms.CheckState.Checked, blnShowInherited, CustomFields, blnShowDeny, blnShowAllow)
                    End If
                    ' DACL and ACL choices go to tblSelectedAceTypes and SACL choices to
                    ' tblSelectedAuditTypes, all through the same GetSelectedAceType result.
                    If ACEOption = "DACL" Then
                        SaveSelectedAceList("tblSelectedAceTypes", strReportName, GetSelectedAceType())
                    ElseIf ACEOption = "SACL" Then
                        SaveSelectedAceList("tblSelectedAuditTypes", strReportName, GetSelectedAceType())
                    ElseIf ACEOption = "ACL" Then
                        SaveSelectedAceList("tblSelectedAceTypes", strReportName, GetSelectedAceType())
                    End If
                    ' Runs for every ACE option, before the common, basic and advanced permission
                    ' saves that follow.
                    CollectSelectedPermissions()
                    ' For DACL only the audit, deny, all and other flags are filled; specific,
                    ' inherited, files and folders are passed as empty strings.
                    If ACEOption = "DACL" Then
                        Dim strSpecific As String = String.Empty
                        Dim strAll As String = String.Empty
                        Dim strAudit As String = String.Empty
                        Dim strDeny As String = String.Empty
                        Dim strOther As String = String.Empty
                        Dim strInherited As String = String.Empty
                        Dim strFiles As String = String.Empty
                        Dim strFolders As String = String.Empty
                        strAudit = CStr(IIf(CheckAuditPermissions.Checked, "Y", "N"))
                        strDeny = CStr(IIf(CheckDenyPermissions.Checked, "Y", "N"))
                        strAll = CStr(IIf(RadioAllPermissions.Checked, "Y", "N"))
                        strOther = CStr(IIf(RadioOtherPermissions.Checked, "Y", "N"))
                        SaveSelectedCommonPermissions(strReportName)
                        SaveSelectedBasicPermissions(strReportName)
                        SaveExactAccountsListForSearch(strReportName, strSpecific, strOther, strAll, strAudit, strDeny, strFiles, strFolders, strInherited, _reportKey)
                    End If
                    ' ACL fills all eight flags as "Y" or "N" from its own controls before the
                    ' same three permission saves.
                    If ACEOption = "ACL" Then
                        Dim strSpecific As String = String.Empty
                        Dim strAll As String = String.Empty
                        Dim strAudit As String = String.Empty
                        Dim strDeny As String = String.Empty
                        Dim strOther As String = String.Empty
                        Dim strInherited As String = String.Empty
                        Dim strFiles As String = String.Empty
                        Dim strFolders As String = String.Empty
                        strAudit = CStr(IIf(CheckAuditPermissions.Checked, "Y", "N"))
                        strDeny = CStr(IIf(CheckDenyPermissions.Checked, "Y", "N"))
                        strSpecific = CStr(IIf(RadioSpecificPermissions.Checked, "Y", "N"))
                        strAll = CStr(IIf(RadioAllPermissions.Checked, "Y", "N"))
                        strOther = CStr(IIf(RadioOtherPermissions.Checked, "Y", "N"))
                        strInherited = CStr(IIf(CheckIncludeInherited.Checked, "Y", "N"))
                        strFiles = CStr(IIf(RadioApplyToFiles.Checked, "Y", "N"))
                        strFolders = CStr(IIf(RadioApplyToFolders.Checked, "Y", "N"))
                        SaveSelectedCommonPermissions(strReportName)
                        SaveSelectedBasicPermissions(strReportName)
                        SaveExactAccountsListForSearch(strReportName, strSpecific, strOther, strAll, strAudit, strDeny, strFiles, strFolders, strInherited, _reportKey)
                    End If
                    ' Advanced permissions are saved whatever the ACE option, unlike the common
                    ' and basic sets above.
                    SaveSelectedAdvancedPermissions(strReportName)
                    ' ACL and SACL mark all accounts ("Y") only when the results grid is empty,
                    ' e.g. three rows give "N".
                    If ACEOption = "ACL" Or ACEOption = "SACL" Then
                        If GridSearchResults.Rows.Count > 0 Then
                            strAllAccounts = "N"
                        Else
                            strAllAccounts = "Y"
                        End If
                    ElseIf ACEOption = "DACL" Then
                        ' The DACL checks run in order and a later match overwrites an earlier
                        ' one, so "T" wins if other permissions is checked; with all permissions
                        ' checked and no account rows the value stays an empty string.
                        If RadioSpecificPermissions.Checked Then
                            strAllAccounts = "Y"
                        End If
                        If RadioAllPermissions.Checked And GridAccountList.Rows.Count > 0 Then
                            strAllAccounts = "N"
                        End If
                        If RadioOtherPermissions.Checked Then
                            strAllAccounts = "T"
                        End If
                    End If
                    ' The placeholder text counts as no profile, leaving strProfileName empty.
                    If AccountComboBox.Text <> "--Select a Profile--" Then
                        strProfileName = AccountComboBox.Text
                    End If
                    ' If no radio button in the group is checked, intScanOption keeps its default
                    ' of 0; for ACL the order is Explicit 0, None 1, Inherited 2, Unknown 3.
                    If ACEOption = "DACL" Then
                        If FoldersRadioButton.Checked Then
                            intScanOption = 0
                        ElseIf FilesRadioButton.Checked Then
                            intScanOption = 1
                        ElseIf SubfoldersRadioButton.Checked Then
                            intScanOption = 2
                        End If
                    ElseIf ACEOption = "SACL" Then
                        If BetweenRadioButton.Checked Then
                            intScanOption = 0
                        ElseIf BeforeRadioButton.Checked Then
                            intScanOption = 1
                        ElseIf SinceRadioButton.Checked Then
                            intScanOption = 2
                        End If
                    ElseIf ACEOption = "ACL" Then
                        If UnknownRadioButton.Checked Then
                            intScanOption = 3
                        ElseIf NoneRadioButton.Checked Then
                            intScanOption = 1
                        ElseIf InheritedRadioButton.Checked Then
                            intScanOption = 2
                        ElseIf ExplicitRadioButton.Checked Then
                            intScanOption = 0
                        End If
                    End If
                    SaveFolderSearchOptions(strReportName, SearchStartStringlist, SearchEndStringlist)
                    strParentOption = String.Empty
                    ' DACL and SACL take the parent option from the selected folders button, ACL
                    ' from the parent button; any other ACE option saves an empty string.
                    If ACEOption = "DACL" Or ACEOption = "SACL" Then
                        strParentOption = CStr(IIf(SelectedFoldersRadioButton.Checked, "Y", "N"))
                    ElseIf ACEOption = "ACL" Then
                        strParentOption = CStr(IIf(ParentRadioButton.Checked, "Y", "N"))
                    End If
                    ' The report's main record combines the values worked out above with the
                    ' account type flags and the ACE option.
                    SaveReportDetails(strReportName, strSearchText, strAllAccounts, intScanOption, strProfileName, IsUser, IsLocalGroup, IsGlobalGroup, ACEOption, strParentOption)
                    ' Server and host settings stored under the last search term are moved to this
                    ' report name.
                    UpdateServersForSearchReports(_lastSearchTerm, strReportName)
                    UpdateHostSettingsForSearchReports(_lastSearchTerm, strReportName)
                    ' The final name, including the placeholder, is written back to the caller's
                    ' variable.
                    strSearchReportName = strReportName
                    ' When the caller goes on to data collection, the folder permissions report is
                    ' not prepared here.
                    If Not blnProceedDataCollection Then
                        PrepareFolderPermissionsReport(_reportKey, GridFolderList, FolderTreeView, strReportName)
                    End If
                End If
                ' The valid flag is cleared once the wizard type range check passes, which happens
                ' every time the method gets this far.
                _isValid = False
            End If
            Exit Sub
        Catch Ex As Exception
            ' Errors are logged and then rethrown, so the caller can tell a failed save from a
            ' successful one.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SaveSearch")
            Throw
        End Try
    End Sub

End Class
End Namespace
