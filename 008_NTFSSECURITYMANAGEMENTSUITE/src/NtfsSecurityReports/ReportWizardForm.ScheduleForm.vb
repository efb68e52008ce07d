' Builds and initialises the Power Export scheduling wizard, then restores a saved task's settings
' from the backend database (Access or SQL Server). InitializeScheduleForm makes sure the
' temporary schedule tables exist and resets the wizard frames and flags. It fills the format list
' and profile combos, shows a licence note, and sets up the layout for the task type. When an
' existing built-in permissions task is edited, it restores that task's options. It then calls
' LoadScheduledReport to read the task's export, print and mail settings into SecondaryStep, and
' finally calls cmdNext_Click to show the first step. LoadScheduledReport opens its own connection
' and closes it on every path.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports.ReportHelpers.TaskKind
Imports NtfsSecurityReports.ReportHelpers

Namespace NtfsSecurityReports
Partial Friend Class ReportWizardForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The order matters here: flags and frames are reset first, TxtTaskName is filled in edit mode
    ''' before LoadScheduledReport reads it, and the cmdNext_Click call comes last, after all state
    ''' is in place.
    ''' </summary>
    Private Sub InitializeScheduleForm(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim blnHideIdenticalPermissions As Boolean
        Dim blnHiligt As Boolean

        ' These locals are passed to GetFolderPermBuiltinReportLevelOptions and read after it
        ' returns to restore the checkboxes. When that call is skipped they keep these empty or
        ' False values.
        Dim strSummaryMessage As String = String.Empty
        Dim blnIncludeMembership As Boolean = False
        Dim blnIncludeSID As Boolean = False

        Dim strValidateError As String = String.Empty
        Dim strNoExportErrors As String = String.Empty
        Dim strSMTPServer As String = String.Empty
        Dim strEmailBody As String = String.Empty
        Dim strEmailSubject As String = String.Empty
        Dim strFromAddress As String = String.Empty
        Dim strToAddress As String = String.Empty
        Dim strChkErrors As String = String.Empty
        Dim strFilterError As String = String.Empty
        Dim BlnChkUnknown As Boolean = False
        Dim strFilterConditions As String = String.Empty
        Dim strCustomFields As String = String.Empty
        Dim blnIncludeMember As Boolean = False

        Dim blnUnkownAccounts As Boolean = False
        Dim blnDisabledAccount As Boolean = False
        Dim blnExpiredAccounts As Boolean = False

        Dim blnSelectFirstItem As Boolean = False

        IsCriteriaSet = True
        ' A new, empty Collection replaces any earlier report selection each time the form
        ' initialises.
        SelectedReportsCollection = New Collection()

        cmdAddFolder.Enabled = False
        CheckBox4.Visible = False

        'Check DB Tables
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            GObj_DataHandler.CheckDb("TempScheduleInfo")
            GObj_DataHandler.CheckDb("Enumerator")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            GObj_DataHandler.CheckSQLDBTables("TempScheduleInfo")
            GObj_DataHandler.CheckSQLDBTables("Enumerator")
        End If

        ' Only the report-selection frame starts visible. Every other wizard frame stays hidden
        ' until navigation shows it.
        fraReports.Visible = True
        fraDomainReport.Visible = False
        fraServerReport.Visible = False
        fraCriteria.Visible = False
        fraExportSettings.Visible = False
        fraScheduleSettings.Visible = False
        fraSummary.Visible = False
        fraServerSelForUserList.Visible = False
        fraUserListSelection.Visible = False
        fraServerSelForShareList.Visible = False

        IsDomainSelected = False
        IsNewTask = False
        IsScheduleValid = False

        SelectedReportName = ""
        cmdRemove.Enabled = False

        ' The SQL export format is offered only with a SQL Server backend. HTML is first in both
        ' lists, so selecting index 0 later picks HTML either way.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            Me.cbofileformat.Items.Clear()
            Me.cbofileformat.Items.Add("HTML")
            Me.cbofileformat.Items.Add("CSV")
            Me.cbofileformat.Items.Add("XLSX")
            Me.cbofileformat.Items.Add("SQL")
        Else
            Me.cbofileformat.Items.Clear()
            Me.cbofileformat.Items.Add("HTML")
            Me.cbofileformat.Items.Add("CSV")
            Me.cbofileformat.Items.Add("XLSX")
        End If

        ' The email controls are enabled or disabled to match the checkbox state before the
        ' default email settings are applied.
        EmailControls(chkemail.CheckState = CheckState.Checked)
        SetInitialEmailSettings()

        LoadSavedProfiles(Me.cboSavedProfiles)
        ' The same account profile list fills two separate combos.
        LoadSavedAccountProfiles(Me.cboSavedAccProfile)
        LoadSavedAccountProfiles(Me.cboSavedUserProfiiles)
        LoadSavedShareProfiles(Me.cboSavedShareProfiles)

        ' The step counter starts at -1, before the cmdNext_Click call at the end of this method.
        CurrentStepIndex = -1

        Me.Text = "Power Export"

        Dim strTotalUnits As String = mVariables.gstrAuditorModuleTotalUnits
        ' NFR and Consulting licences show the record-limit note unless the unit count is
        ' "Unlimited" in any letter case. Other licence types show it only when the version is not
        ' full. Example: a Consulting licence with "500" units gives "Note: This Consulting
        ' License  exports / e-mails only the first 500 records.", with the double space.
        If NTFSSecurityManagementSuiteCommon.mGlob.gstrAuditorLicenseType = "NFR License" Or NTFSSecurityManagementSuiteCommon.mGlob.gstrAuditorLicenseType = "Consulting License" Then
            If Not String.Equals(strTotalUnits, "Unlimited", StringComparison.InvariantCultureIgnoreCase) Then
                strSummaryMessage = "Note: This " & mGlob.gstrAuditorLicenseType & "  exports / e-mails only the first " & strTotalUnits & " records."
                Me.lblEvalInfo.Visible = True
                Me.lblEvalInfo.Text = strSummaryMessage
            Else
                Me.lblEvalInfo.Visible = False
            End If
        Else
            If mGlob.GB_FullVersion = False Then
                strSummaryMessage = "Note: This evaluation version exports / e-mails only the first " & mVariables.gstrAuditorModuleTotalUnits & " records."
                Me.lblEvalInfo.Visible = True
                Me.lblEvalInfo.Text = strSummaryMessage
            Else
                Me.lblEvalInfo.Visible = False
            End If
        End If

        Call FormatGrid(Me.grdDomains, True, "")
        Call FormatGrid(Me.grdServers, False, "")

        tvwDomainReports.ImageList = My.Forms.MainForm.img16by16
        tvwServerReports.ImageList = My.Forms.MainForm.img16by16
        tvwCriteriaSettings.ImageList = My.Forms.MainForm.img16by16
        IsSelectionChanged = False
        IsInitializing = False
        IsValidating = False
        IsLoadingReports = False
        NextStepIndex = 0

        lblInfo.Text = "Step " & CStr(NextStepIndex) & " of " & CStr(PreviousStepIndex)

        ' Places lblAction just right of lblInfo by working in twips: left plus width plus 10
        ' twips, converted back to pixels. At 15 twips per pixel, Left 20 and Width 100 give
        ' 300+1500+10=1810 twips, about 120.7 px, which CInt rounds to 121.
        lblAction.Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(lblInfo.Left) + VB6.PixelsToTwipsX(lblInfo.Width) + 10))

        Call PowerExportSummaryInfo()

        Call PopulateExportSettings()
        ' The wizard opens with Next labelled OK and disabled, and Back hidden and disabled.
        cmdBack.Text = "<&Back"
        cmdClose.Text = "Cancel"
        cmdNext.Text = "OK"
        cmdNext.Enabled = False
        cmdBack.Visible = False
        cmdBack.Enabled = False

        ' When editing an existing task, the task name is locked and the category cannot be
        ' changed.
        If gTaskSettings.Mode <> "Create" Then
            TxtTaskName.ReadOnly = True
            TxtTaskName.Text = gTaskSettings.TaskName
            cboReportCategory.Enabled = False
            cboReportCategory.BackColor = SystemColors.Control
        End If

        ' Any task type other than the standard one checks optReportType1.
        If gTaskSettings.TaskType = TaskTypeStandard Then
            Me.optReportType0.Checked = True
        Else
            Me.optReportType1.Checked = True
        End If

        IsAccountSelected = False

        If gTaskSettings.TaskType = TaskTypeBuiltin Then
            Me.tvwReports.HideSelection = True

            Me.cboReportCategory.Visible = False
            Me.tvwReports.Top = Me.cboReportCategory.Top
            ' The report tree moves up into the hidden category combo's place. Its height is
            ' worked out in twips from FraBottomsep's top, less a fixed margin, and converted back
            ' to pixels.
            Me.tvwReports.Height = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.FraBottomsep.Top) - VB6.PixelsToTwipsY(Me.tvwReports.Top) - 1350))

            Call InitializeBuiltinCategory(CShort(gTaskSettings.ScheduledReportCategory))
            ' Hide identical permissions defaults to checked. It is overwritten only when a saved
            ' permissions task is restored below.
            Me.chkHideIdenticalPermissions.CheckState = CheckState.Checked

            If gTaskSettings.Mode <> "Create" Then
                ' Saved options are restored only for the built-in permissions category, and only
                ' outside Create mode.
                If gTaskSettings.ScheduledReportCategory = ReportCategories.BuiltinReportCategory_PERMISSIONS_REPORTS Then
                    cboReportCategory.Enabled = False
                    cboReportCategory.BackColor = SystemColors.Control

                    Me.tvwReports.Enabled = False

                    ' The database name is picked by backend. The call reads the named task's
                    ' saved options into the locals and into SelectedErrors, SelectedPermissions
                    ' and SelectedAccountcategory.
                    Call GetFolderPermBuiltinReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"), StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), Nothing, blnHideIdenticalPermissions, StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo"), blnIncludeMembership, blnIncludeSID, strValidateError, strNoExportErrors, strSMTPServer, strEmailBody, strEmailSubject, strFromAddress, strToAddress, strChkErrors, SelectedErrors, SelectedPermissions, SelectedAccountcategory, strFilterError, BlnChkUnknown, strFilterConditions, strCustomFields, blnIncludeMember, blnUnkownAccounts, blnDisabledAccount, blnExpiredAccounts, blnSelectFirstItem, gTaskSettings.TaskName)

                    ' The restored values are copied to form properties so the later wizard steps
                    ' can read them.
                    FilterConditions = strFilterConditions
                    CustomFields = strCustomFields
                    UnknownAccounts = blnUnkownAccounts
                    DisabledAccounts = blnDisabledAccount
                    ExpiredAccounts = blnExpiredAccounts

                    '//Filter and Custom Fields
                    If Not String.IsNullOrWhiteSpace(FilterConditions) Then
                        Me.chkFilterUsers.Checked = True
                        Me.btnFilter.Enabled = True
                    Else
                        Me.chkFilterUsers.Checked = False
                        Me.btnFilter.Enabled = False
                    End If

                    ' The exclude-inherited-permissions box is driven by the BlnChkUnknown value
                    ' from the saved options.
                    Me.chkExcludeInheritedPermissions.CheckState = IIf(BlnChkUnknown, CheckState.Checked, CheckState.Unchecked)
                    Me.chkHideIdenticalPermissions.CheckState = IIf(blnHideIdenticalPermissions, CheckState.Checked, CheckState.Unchecked)
                    Me.chkIncludeMembership.CheckState = IIf(blnIncludeMembership, CheckState.Checked, CheckState.Unchecked)
                    Me.chkIncludeMember.CheckState = IIf(blnIncludeMember, CheckState.Checked, CheckState.Unchecked)
                    Me.chkIncludeSid.CheckState = IIf(blnIncludeSID, CheckState.Checked, CheckState.Unchecked)

                    chkValidateError.Checked = False
                    Me.chkValidateError.CheckState = IIf(strValidateError = "Y", CheckState.Checked, CheckState.Unchecked)
                    Me.CheckBox4.CheckState = IIf(blnSelectFirstItem, CheckState.Checked, CheckState.Unchecked)
                    '//Error Options
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        ' The IIf result is a CheckState converted to Boolean, so Checked (1)
                        ' becomes True and Unchecked (0) becomes False. The include-errors flag is
                        ' stored as "-1" on SQL Server and as "True" on Access.
                        blnHiligt = IIf(strChkErrors = "Y", CheckState.Checked, CheckState.Unchecked)
                        Me.chkIncludeErrors.Checked = IIf(strFilterError = "-1", CheckState.Checked, CheckState.Unchecked)
                    Else
                        blnHiligt = IIf(strChkErrors = "Y", CheckState.Checked, CheckState.Unchecked)
                        Me.chkIncludeErrors.Checked = IIf(strFilterError = "True", CheckState.Checked, CheckState.Unchecked)
                    End If

                    ' Highlighting is turned on only when the saved highlight flag is set and at
                    ' least one account category or permission was restored. If the flag is clear,
                    ' chkHighlightItems keeps its current state.
                    Call FillErrorTypes()
                    Call CheckSelectedPermissions()
                    Call CheckSelectedAccountCategory()

                    If blnHiligt Then
                        If Me.SelectedAccountcategory.Length > 0 Or Me.SelectedPermissions.Length > 0 Then
                            chkHighlightItems.Checked = True
                        Else
                            chkHighlightItems.Checked = False
                        End If
                    End If

                    ' "Y" in the saved no-export value selects skipping data collection. Any other
                    ' value selects collecting data.
                    If strNoExportErrors = "Y" Then
                        optCollectData.Checked = False
                        optSkipDataCollection.Checked = True
                    Else
                        optCollectData.Checked = True
                        optSkipDataCollection.Checked = False
                    End If

                    Me.ValidationEmailDetails.Enabled = optSkipDataCollection.Checked
                    ' The validation mail settings are copied to form properties for use by the
                    ' validation email details.
                    ValidationMailServer = strSMTPServer
                    ValidationMailBody = strEmailBody
                    ValidationMailSubject = strEmailSubject
                    ValidationFromAddress = strFromAddress
                    ValidationToAddress = strToAddress

                    ' Each dependent control is enabled to match its parent checkbox, both after a
                    ' restore and for new or other built-in tasks.
                    Me.optCollectData.Enabled = IIf(chkValidateError.Checked = True, True, False)
                    Me.optSkipDataCollection.Enabled = IIf(chkValidateError.Checked = True, True, False)
                    Me.tabHighlightItems.Enabled = IIf(chkHighlightItems.Checked = True, True, False)
                    Me.cmdErrorDetails.Enabled = IIf(chkIncludeErrors.Checked = True, True, False)

                End If
            Else
                Me.optCollectData.Enabled = IIf(chkValidateError.Checked = True, True, False)
                Me.optSkipDataCollection.Enabled = IIf(chkValidateError.Checked = True, True, False)
                Me.tabHighlightItems.Enabled = IIf(chkHighlightItems.Checked = True, True, False)
                Me.cmdErrorDetails.Enabled = IIf(chkIncludeErrors.Checked = True, True, False)
            End If

            ' Validation email details follow whether the skip option is enabled. This replaces
            ' the earlier setting, which was based on whether it was checked.
            Me.ValidationEmailDetails.Enabled = optSkipDataCollection.Enabled

            ' The built-in path starts with the share, server and domain report flags cleared.
            IsShareReport = False
            IsServerReport = False
            IsDomainReport = False

            chkGlobalGroup.CheckState = CheckState.Checked
            chkLocalGroup.CheckState = CheckState.Checked
            chkUser.CheckState = CheckState.Checked

            ' Whether to reuse the previous enumeration comes from the saved user settings.
            chkUsethisEnum.Checked = My.Settings.ReuseEnumeration
            Call FilterExpFields()
            Call SetViewType(lvwAccountsList, False)

            Call FillTreeWithDomains(tvwUserListServers, False, False, "computers", False)
        Else
            ' Standard tasks get the same tree relocation, without any of the built-in setup.
            Me.tvwReports.HideSelection = True

            Me.cboReportCategory.Visible = False
            Me.tvwReports.Top = Me.cboReportCategory.Top
            Me.tvwReports.Height = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.FraBottomsep.Top) - VB6.PixelsToTwipsY(Me.tvwReports.Top) - 1350))
        End If

        ' The caption names the task type and, outside Create mode, adds the task name in
        ' parentheses.
        Me.Text = "Power Export - " & IIf(gTaskSettings.TaskType = TaskTypeStandard, "Shares, Folders and Files", "Built-in Reports")

        If gTaskSettings.Mode <> "Create" Then
            Me.Text = Me.Text & " (" & gTaskSettings.TaskName & ")"
        End If

        ' This must run after TxtTaskName is set in edit mode. With a blank name,
        ' LoadScheduledReport only resets SecondaryStep.
        Call LoadScheduledReport(Trim(TxtTaskName.Text))

        IsPermissionsReport = False
        cbofileformat.SelectedIndex = 0
        ' Calling the Next handler directly moves the wizard off the initial -1 step index once
        ' all state is prepared.
        cmdNext_Click(cmdNext, New System.EventArgs())

        My.Forms.MainForm.msg.Text = ""

    End Sub

    ''' <summary>
    ''' Fills SecondaryStep and the form's mail fields from the scheduled-report row for the named
    ''' task. A blank name, a failed open or no matching row leaves SecondaryStep in its freshly
    ''' initialised state.
    ''' </summary>
    Private Sub LoadScheduledReport(ByRef strTaskName As String)

        Dim ObjConnection As Object = Nothing
        Dim ObjRecordset As Object = Nothing
        Dim Blnflag As Boolean = False
        Dim blnRetVal As Boolean = False
        Dim strReportTableName As String = String.Empty

        ' SecondaryStep is reset before any early exit, so stale values from an earlier task
        ' cannot carry over.
        SecondaryStep.Initialize()

        If Len(Trim(strTaskName)) = 0 Then
            Exit Sub
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Access goes through a late-bound ADODB connection. SQL Server uses
            ' OpenDBConnectionEx plus a per-table name part used to build the table name.
            ObjConnection = CreateObject("ADODB.Connection")
            Blnflag = OpenConnection(ObjConnection, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            Blnflag = OpenDBConnectionEx(ObjConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strReportTableName = StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If

        If Blnflag = True Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ObjRecordset = CreateObject("ADODB.Recordset")
                ' Only the first returned row is read, even if DISTINCT still yields several rows
                ' for the task.
                blnRetVal = OpenRecordSet(ObjRecordset, "select Distinct [Export], [Export Path], [Export Format], [Print], [Printer], [Email], [Email Format], [To Address], [From Address],[Mail Subject], [Mail Body], [SMTP Server], [Is Zip], [Display Name] from tblscheduledreports Where [TaskName] =  " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName), ObjConnection, CursorTypes.adOpenDynamic, LockTypes.adLockPessimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' The SQL Server table name is the configured tables name, then the resolved table
                ' name part, then tblscheduledreports, all inside one pair of brackets.
                blnRetVal = OpenRecordsetEx(ObjConnection, ObjRecordset, "select Distinct [Export], [Export Path], [Export Format], [Print], [Printer], [Email], [Email Format], [To Address], [From Address],[Mail Subject], [Mail Body], [SMTP Server], [Is Zip], [Display Name] from [" & ADConnectionManager.GetSQLTablesName() & strReportTableName & "tblscheduledreports] Where [TaskName] =  " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            End If

            If blnRetVal = True Then
                ' With no matching row, every SecondaryStep field keeps its initialised value.
                If Not ObjRecordset.EOF Then
                    ' Flag columns hold "Y" for true, and any other value reads as False.
                    SecondaryStep.ExportReport = (ObjRecordset.Fields("Export").Value = "Y")
                    SecondaryStep.PrintReport = (ObjRecordset.Fields("Print").Value = "Y")
                    SecondaryStep.ExportPath = ObjRecordset.Fields("Export Path").Value
                    SecondaryStep.ExportFormat = ObjRecordset.Fields("Export Format").Value
                    ' The printer column goes through ValueOrDefault, with an empty string as the
                    ' default.
                    SecondaryStep.PrinterName = ReportHelpers.ValueOrDefault(ObjRecordset.Fields("Printer").Value, "")
                    SecondaryStep.EmailReport = (ObjRecordset.Fields("Email").Value = "Y")
                    SecondaryStep.EmailFormat = ObjRecordset.Fields("Email Format").value
                    SecondaryStep.SentAddress = ObjRecordset.Fields("To Address").value
                    SecondaryStep.FromAddress = ObjRecordset.Fields("From Address").value
                    SecondaryStep.MailSubject = ObjRecordset.Fields("Mail Subject").value
                    SecondaryStep.MailBody = ObjRecordset.Fields("Mail Body").value
                    SecondaryStep.SMTPServer = ObjRecordset.Fields("SMTP Server").value
                    SecondaryStep.ISZIP = (ObjRecordset.Fields("Is Zip").Value = "Y")
                    SecondaryStep.DisplayName = ObjRecordset.Fields("Display Name").value

                    ' The mail settings are also copied into form-level fields, apart from
                    ' SecondaryStep.
                    strfromaddress = ObjRecordset.Fields("From Address").value
                    strmailsubject = ObjRecordset.Fields("Mail Subject").value
                    strmailbody = ObjRecordset.Fields("Mail Body").value
                    strmailserver = ObjRecordset.Fields("SMTP Server").value

                End If
                ' The recordset is closed with the helper that matches the backend, and only when
                ' it was opened successfully.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call CloseRecordset(ObjRecordset, True)
                Else
                    Call CloseRecordsetEx(ObjRecordset)
                End If
            End If
        End If

        ' The connection is closed with the backend's own helper, whether or not the open
        ' succeeded.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call CloseConnection(ObjConnection)
        Else
            Call CloseDBConnectionEx(ObjConnection)
        End If

    End Sub

End Class
End Namespace
