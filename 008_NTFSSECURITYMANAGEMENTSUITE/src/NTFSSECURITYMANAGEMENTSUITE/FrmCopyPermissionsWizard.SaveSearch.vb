' Builds the confirmation summary for the copy-permissions wizard and saves the wizard's current
' selections under a task name. LoadSelectionSummary reads the source and target grids, the
' checked accounts in FoldersListView and the rule radio buttons and check boxes, and writes them
' into LogRichTextBox as bold headings and normal lines. SaveSearch writes the same selections to
' the Permission Manager database through a fixed sequence of save helpers, including
' SaveSelectedApplyRules, which stores the rule choices as one Y/N row per task. Each database
' step chooses the MS Access or the SQL backend from ADConnectionManager.BackEndDatabase. Errors
' in all three methods are written to the log and not raised again.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

#Region "Variables and constants used"

#End Region

#Region "Methods and Functions called from Control's events "
    ''' <summary>
    ''' load selection summary
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadSelectionSummary()
        Try
            Dim TargetPath As String = Nothing
            Dim TargetServer As String = Nothing
            Dim ItemCount As Integer = 0
            Dim MaximumItem As Integer
            Dim SourceShare As String = Nothing
            Dim TargetShare As String = Nothing
            Dim PermissionDesc As String = Nothing
            ' The box is cleared first so that calling the summary again rebuilds it from the
            ' current selections instead of appending to earlier text.
            LogRichTextBox.Clear()
            'build list of folders and files to be displayed in the summary
            ReportHelpers.MakeBold(vbNewLine, LogRichTextBox)
            ReportHelpers.MakeBold("Source shared folder/file:" + vbNewLine, LogRichTextBox)
            'displays the selected source folder
            For _checkedItemCount = 0 To SourceGrid.Rows.Count - 1
                'Displays the folder where it is checked from the folder list
                If SourceGrid.Rows(_checkedItemCount).Cells(0).Value = True Then
                    ' Every checked row overwrites SourceShare, so only the last checked row is
                    ' shown. If no row is checked, SourceShare stays Nothing and the line below
                    ' prints only a space, because string concatenation treats Nothing as empty.
                    SourceShare = SourceGrid.Rows(_checkedItemCount).Cells(1).Value
                End If
            Next
            ReportHelpers.MakeNormal(Space(1) + SourceShare + vbNewLine, LogRichTextBox)
            ReportHelpers.MakeBold(vbNewLine, LogRichTextBox)
            ReportHelpers.MakeBold("Target shared folder(s)/file(s):" + vbNewLine, LogRichTextBox)
            'Display the selected share folder from the target folder list
            If TargetGrid.Rows.Count > 1 Then
                ' The loop uses the class field _checkedItemCount as its counter, and that
                ' zero-based row index is also the printed number. For example, rows A, B and the
                ' placeholder print "0. A" and "1. B", and the placeholder row is skipped.
                For _checkedItemCount = 0 To TargetGrid.Rows.Count - 1
                    'Displays when the select target folder from the list displays and avoid the add new shared folder option
                    If Not (TargetGrid.Rows(_checkedItemCount).Cells(0).Value = "Click here to add shared folder") Then
                        TargetShare = TargetGrid.Rows(_checkedItemCount).Cells(0).Value
                        ReportHelpers.MakeNormal(_checkedItemCount & "." & Space(1) & TargetShare + vbNewLine, LogRichTextBox)
                    End If
                Next
            Else
                ' This is the single-row case, and here the row is printed even if it is the
                ' placeholder. If the grid has no rows, Rows(0) throws, the Catch block logs the
                ' error and the summary stops after the source section.
                TargetShare = TargetGrid.Rows(0).Cells(0).Value
                ReportHelpers.MakeNormal(Space(1) + TargetShare + vbNewLine, LogRichTextBox)
            End If

            ReportHelpers.MakeBold(vbNewLine, LogRichTextBox)
            ReportHelpers.MakeBold("Selected Permissions/Access control entries:" & vbNewLine, LogRichTextBox)
            ' The numbering for accounts starts at 1, unlike the target list above, and it counts
            ' only checked items.
            ItemCount = 1
            'displays the selected user list with their permission description and modification type
            For Each Item As ListViewItem In FoldersListView.CheckedItems
                MaximumItem = Item.SubItems.Count
                ' _accountNameFilter is a class field, not a local, so after this loop it holds
                ' the trimmed name of the last checked account. Other code reading that field will
                ' see this value.
                _accountNameFilter = Item.Text.Trim
                PermissionDesc = Item.SubItems.Item(1).Text
                TargetPath = Item.SubItems.Item(2).Text
                ' A row with five sub-items carries a server name in column 4, and it is printed
                ' as a fourth part. Rows of any other length print only account, permission and
                ' path, which means that a row with fewer than three sub-items makes Item(2)
                ' throw.
                If MaximumItem = 5 Then
                    TargetServer = Item.SubItems.Item(4).Text
                    ReportHelpers.MakeNormal(ItemCount & "." & Space(1) & _accountNameFilter & _
                               "-->" & PermissionDesc & "-->" & TargetPath & _
                               "-->" & TargetServer & vbNewLine, LogRichTextBox)
                    ItemCount = ItemCount + 1
                Else
                    ReportHelpers.MakeNormal(ItemCount & "." & Space(1) & _accountNameFilter & _
                                   "-->" & PermissionDesc & "-->" & TargetPath & vbNewLine, LogRichTextBox)
                    ItemCount = ItemCount + 1
                End If
            Next
            ReportHelpers.MakeBold(vbNewLine, LogRichTextBox)
            ReportHelpers.MakeBold(vbNewLine, LogRichTextBox)
            ReportHelpers.MakeBold(vbNewLine, LogRichTextBox)

            ReportHelpers.MakeBold("Assignment Rule:" + vbNewLine, LogRichTextBox)
            ' The three options are tested in order and only the first checked one is printed. If
            ' none is checked, the "1." rule line is left out.
            If CopyAllRadioButton.Checked = True Then
                ReportHelpers.MakeNormal("1." + Space(1) + "Remove all existing Accounts in target share(s)/folder(s) and Replace with the selected Accounts and permissions" + vbNewLine, LogRichTextBox)
            ElseIf AllowOverwriteRadioButton.Checked = True Then
                ReportHelpers.MakeNormal("1." + Space(1) + "Replace the target Account's existing Permissions with the new permissions, If the selected Account already exists in the permissions list" + vbNewLine, LogRichTextBox)
            ElseIf SkipExistingRadioButton.Checked = True Then
                ReportHelpers.MakeNormal("1." + Space(1) + "Add the new Permissions to the target Account's existing permissions, If the selected Account already exists in the permissions list" + vbNewLine, LogRichTextBox)
            End If
            ' The inherit check box takes precedence: TargetRadioButton is reported only when
            ' InheritCheckBox is not checked. If neither is set, no "2." line appears.
            If InheritCheckBox.CheckState = CheckState.Checked Then
                ReportHelpers.MakeNormal("2." + Space(1) + "Replace all the child object existing permissions with the inheritable permissions from this object " + vbNewLine, LogRichTextBox)
            ElseIf TargetRadioButton.Checked = True Then
                ReportHelpers.MakeNormal("2." + Space(1) + "Also apply the above to subfolders and files that do not have inheritance set (non-inherited folders and files)" + vbNewLine, LogRichTextBox)
            End If

            'Inheritance Rule:
            If ReplaceExistingCheckBox.CheckState = CheckState.Checked Then
                ReportHelpers.MakeBold(vbNewLine, LogRichTextBox)
                ReportHelpers.MakeBold("Inheritance Rule:" + vbNewLine, LogRichTextBox)

                If InheritRadioButton.Checked = True Then
                    ReportHelpers.MakeNormal("Allow inherited permissions from the target object's parent" & vbNewLine, LogRichTextBox)
                ElseIf ModeRadioButton.Checked = True Then
                    ReportHelpers.MakeNormal("Copy inherited permissions from the target object's parent" & vbNewLine, LogRichTextBox)
                ElseIf PreviewRadioButton.Checked = True Then
                    ReportHelpers.MakeNormal("Remove inherited permissions from the target object's parent" & vbNewLine, LogRichTextBox)
                End If
            End If


        Catch ex As Exception
            ' The error is logged and the method returns, so the box keeps whatever lines were
            ' written before the failure.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "LoadSelectionSummary")
        End Try
    End Sub
    ''' <summary>
    ''' saves the selected apply rules
    ''' </summary>
    ''' <param name="strTaskName"></param>
    ''' <remarks></remarks>
    Private Sub SaveSelectedApplyRules(strTaskName As String, ByRef blnResetAllAccount As Boolean, ByRef blnRemoveExplicitAccount As Boolean,
                                    ByRef blnResetExistingAccount As Boolean, ByRef blnModifyExistingAccount As Boolean, ByRef blnAllowInheritance As Boolean,
                                    ByRef blnCopyInheritance As Boolean, ByRef blnRemoveInheritance As Boolean, ByRef blnSelectAll As Boolean,
                                    ByRef blnSelectExplicitOnly As Boolean, ByRef blnSelectInheritOnly As Boolean, ByRef blnIncludeDescendants As Boolean)
        ' Both objects are late-bound ADO objects held as Object, so member calls on them are
        ' resolved at run time. They start as Nothing so the Catch block can tell which ones were
        ' opened.
        Dim PMConnection As Object = Nothing
        Dim PMRecordset As Object = Nothing
        Dim blnSuccess As Boolean = False

        Dim strResetAllAccount As String = String.Empty
        Dim strRemoveExplicitAccount As String = String.Empty
        Dim strResetExistAccount As String = String.Empty
        Dim strModifyExistAccount As String = String.Empty
        Dim strAllowInheritance As String = String.Empty
        Dim strCopyInheritance As String = String.Empty
        Dim strRemoveInheritance As String = String.Empty
        Dim strIncludeDescendants As String = String.Empty
        Dim strSelectAll As String = String.Empty
        Dim StrSelectExplicitOnly As String = String.Empty
        Dim strSelectInheritOnly As String = String.Empty

        Try
            'open db connection
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Any earlier row for this task name is deleted before the insert, so each task
                ' keeps exactly one rules row. On Access the table is tblCopySelectedApplyRules,
                ' and on SQL it is the same table with the PermissionManager prefix.
                ReportHelpers.DeleteTableRows("tblCopySelectedApplyRules", StartupModule.GObj_DataHandler.DbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName)) 'delete previous task
                PMConnection = CreateObject("ADODB.Connection")
                blnSuccess = ReportHelpers.OpenConnection(PMConnection, StartupModule.GObj_DataHandler.DbName("Permission Manager"))
            Else
                ReportHelpers.ZapSQLTable("[PermissionManagertblCopySelectedApplyRules]", StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName)) 'delete previous task
                blnSuccess = ReportHelpers.OpenDBConnectionEx(PMConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))
            End If

            ' If the connection fails, nothing is inserted and nothing is closed. The earlier
            ' delete has already run, so the task is left with no rules row.
            If blnSuccess = True Then
                'open recordset object
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    PMRecordset = CreateObject("ADODB.Recordset")
                    ' The filter 1=2 matches no rows, so the recordset opens empty but still
                    ' carries the table's columns, which is enough for AddNew.
                    blnSuccess = ReportHelpers.OpenRecordSet(PMRecordset, "Select * from [tblCopySelectedApplyRules] where 1=2", PMConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    blnSuccess = mGlob.OpenRecordsetEx(PMConnection, PMRecordset, "Select * from [PermissionManagertblCopySelectedApplyRules] where 1=2")
                End If

                If blnSuccess = True Then
                    ' Each flag is stored as the text "Y" or "N". For example, a True
                    ' blnResetAllAccount writes "Y" to ResetAllAccountMode. The ByRef parameters
                    ' are only read here, never assigned.
                    strResetAllAccount = IIf(blnResetAllAccount = True, "Y", "N")
                    strResetExistAccount = IIf(blnResetExistingAccount = True, "Y", "N")
                    strModifyExistAccount = IIf(blnModifyExistingAccount = True, "Y", "N")
                    strRemoveExplicitAccount = IIf(blnRemoveExplicitAccount = True, "Y", "N")
                    strAllowInheritance = IIf(blnAllowInheritance = True, "Y", "N")
                    strCopyInheritance = IIf(blnCopyInheritance = True, "Y", "N")
                    strRemoveInheritance = IIf(blnRemoveInheritance = True, "Y", "N")
                    strIncludeDescendants = IIf(blnIncludeDescendants = True, "Y", "N")

                    strSelectAll = IIf(blnSelectAll = True, "Y", "N")
                    StrSelectExplicitOnly = IIf(blnSelectExplicitOnly = True, "Y", "N")
                    strSelectInheritOnly = IIf(blnSelectInheritOnly = True, "Y", "N")

                    'insert record into tblCopySelectedApplyRules
                    Err.Clear()
                    If Err.Number = 0 Then
                        ' AddNew fills one new row and Update writes it. The column names below
                        ' must match the table on both backends.
                        PMRecordset.AddNew()
                        PMRecordset("TaskName") = strTaskName
                        PMRecordset("ResetAllAccountMode") = strResetAllAccount
                        PMRecordset("ResetExistAccountMode") = strResetExistAccount
                        PMRecordset("ModifyExistAccountMode") = strModifyExistAccount
                        PMRecordset("RemoveExplicitAccount") = strRemoveExplicitAccount
                        PMRecordset("AllowInheritance") = strAllowInheritance
                        PMRecordset("CopyInheritance") = strCopyInheritance
                        PMRecordset("RemoveInheritance") = strRemoveInheritance
                        PMRecordset("IncludeDescendants") = strIncludeDescendants
                        PMRecordset("SelectAll") = strSelectAll
                        PMRecordset("SelectExplicitOnly") = StrSelectExplicitOnly
                        PMRecordset("SelectInheritOnly") = strSelectInheritOnly
                        PMRecordset.Update()
                    End If

                    'close recordset
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' The recordset is closed before the connection, and the close helper
                        ' differs by backend.
                        ReportHelpers.CloseRecordset(PMRecordset, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(PMRecordset)
                    End If
                End If

                'close connection
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(PMConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(PMConnection)
                End If

            End If
        Catch ex As Exception
            ' The cleanup in the Catch block wraps each close in its own empty Try, so a failure
            ' closing the recordset still lets the connection close.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "SaveSelectedApplyRules")
            Try
                If PMRecordset IsNot Nothing Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(PMRecordset, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(PMRecordset)
                    End If
                End If
            Catch
            End Try
            Try
                If PMConnection IsNot Nothing Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseConnection(PMConnection)
                    Else
                        ReportHelpers.CloseDBConnectionEx(PMConnection)
                    End If
                End If
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Saves every part of the wizard under one task name and hands that name back through
    ''' strSearchReportName. When blnProceedDataCollection is False, the method also prepares the
    ''' folder-permissions report.
    ''' </summary>
    Public Sub SaveSearch(blnProceedDataCollection As Boolean, Optional ByRef strSearchReportName As String = Nothing)

        Dim Data_in As List(Of String)
        Dim Data As String = ""
        Data_in = New List(Of String)()

        Dim dConsoleArgs As New Dictionary(Of String, List(Of String))

        Dim strTaskName As String = String.Empty
        Dim strDomain As String = String.Empty
        Dim strRuleName As String = String.Empty
        Dim strGroupName As String = String.Empty
        Dim Cstr_Arg As String = String.Empty
        Dim strProfileName As String = String.Empty

        Dim iSearchID As Integer = 0

        Try

            Dim Handle As IntPtr = Me.Handle
            ReportHelpers.LockWindowUpdate(Handle.ToInt32)
            ReportHelpers.LockWindowUpdate(0)
            strTaskName = strSearchReportName

            ' With no name given, the task is saved as "<New search(unsaved)>". Because the
            ' parameter is ByRef, the caller receives that name at the end.
            If String.IsNullOrEmpty(strTaskName) = True Then
                strTaskName = "<New search(unsaved)>"
            End If

            strRuleName = FilterTextBox.Text.Trim()

            ' IIf evaluates both of its branches, so both DbName and SingleSQLDbName are called
            ' here and only the one matching the backend is passed on. The same pattern repeats in
            ' each save call below.
            SaveSourceFoldersList(SourceGrid, REPORT_ID, strTaskName, CollectedShares, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Permission Manager"), StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupModule.GObj_DataHandler.GetTableResName("Permission Manager"))
            SaveTargetFoldersList(TargetGrid, REPORT_ID, strTaskName, CollectedShares, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Permission Manager"), StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupModule.GObj_DataHandler.GetTableResName("Permission Manager"))

            SaveShareIndex(SourceGrid, REPORT_ID, strTaskName, CollectedShares, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Permission Manager"), StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupModule.GObj_DataHandler.GetTableResName("Permission Manager"))

            ' Account indices come from the checked indices in FoldersListView, while the two save
            ' calls that follow take the whole list views.
            SaveAccountIndex(FoldersListView.CheckedIndices, REPORT_ID, strTaskName, CollectedShares, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Permission Manager"), StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupModule.GObj_DataHandler.GetTableResName("Permission Manager"))

            SaveSelectedAccounts(FoldersListView, _flagsListView, _accountListView2, strTaskName, REPORT_ID, CollectedShares, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Permission Manager"), StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupModule.GObj_DataHandler.GetTableResName("Permission Manager"))

            SaveCheckedAccounts(FoldersListView, _flagsListView, _accountListView2, strTaskName, REPORT_ID, CollectedShares, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Permission Manager"), StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupModule.GObj_DataHandler.GetTableResName("Permission Manager"))
            ' The arguments fill SaveSelectedApplyRules by position: CopyAll goes to
            ' ResetAllAccount, InheritCheckBox to RemoveExplicitAccount, AllowOverwrite to
            ' ResetExisting, SkipExisting to ModifyExisting, and the Inherit, Mode and Preview
            ' radios go to Allow, Copy and Remove inheritance. ReplaceCheckBox and
            ' InheritCheckBox2 go to SelectExplicitOnly and SelectInheritOnly, and
            ' TargetRadioButton goes to IncludeDescendants. These are the same choices
            ' LoadSelectionSummary prints.
            SaveSelectedApplyRules(strTaskName, CopyAllRadioButton.Checked, InheritCheckBox.CheckState = CheckState.Checked,
                                   AllowOverwriteRadioButton.Checked, SkipExistingRadioButton.Checked, InheritRadioButton.Checked,
                                   ModeRadioButton.Checked, PreviewRadioButton.Checked, SelectAllCheckBox.CheckState = CheckState.Checked,
                                   ReplaceCheckBox.CheckState = CheckState.Checked, InheritCheckBox2.CheckState = CheckState.Checked,
                                   TargetRadioButton.CheckState = CheckState.Checked)

            ' The group flag is stored inverted: "N" when at least one account is checked, "Y"
            ' when none are.
            If FoldersListView.CheckedItems.Count > 0 Then
                strGroupName = "N"
            Else
                strGroupName = "Y"
            End If


            'save template name if different from --Select a Profile--
            If SourceDriveComboBox.Text <> "--Select a Profile--" Then
                Cstr_Arg = SourceDriveComboBox.Text
            End If

            If TargetDriveComboBox.Text <> "--Select a Profile--" Then
                strProfileName = TargetDriveComboBox.Text
            End If


            ' strDomain is never assigned in this method, so an empty domain is always saved.
            SaveReportDetails(strTaskName, strRuleName, strGroupName, strDomain, IsUser, Cstr_Arg, strProfileName, IsLocalGroup, IsGlobalGroup)

            ' Each selected domain controller is saved with its key and the value looked up from
            ' SelectedDC. Because the key comes from the same dictionary, TryGetValue always finds
            ' it.
            For Each strKey In SelectedDC.Keys
                Dim strValue As String = String.Empty
                SelectedDC.TryGetValue(strKey, strValue)
                ReportHelpers.SaveSelectedServerForAccountEnumeration(strTaskName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Permission Manager"), StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupModule.GObj_DataHandler.GetTableResName("Permission Manager"), strKey, strValue, DCOption, "", "")
            Next

            ' Workstation entries pass empty controller fields and put the key in the workstation
            ' slot, with an empty extra-groups string.
            For Each strKey In SelectedWk.Keys
                Dim StrExtSearchGroups As String = String.Empty
                ReportHelpers.SaveSelectedServerForAccountEnumeration(strTaskName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Permission Manager"), StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager")), StartupModule.GObj_DataHandler.GetTableResName("Permission Manager"), "", "", DCOption, strKey, StrExtSearchGroups)
            Next


            ' The host settings are moved from the name the wizard was opened with to the name
            ' just saved, which matters when a task is renamed or an unsaved search receives a
            ' name.
            UpdateHostSettingsTaskName(_originalTaskName, strTaskName)
            strSearchReportName = strTaskName

            ' The report is prepared only when data collection does not go ahead right away.
            If Not blnProceedDataCollection Then
                PrepareFolderPermissionsReport(REPORT_ID, SourceGrid, TargetGrid, FoldersListView.CheckedItems, strTaskName)
            End If
            ' After a save, the form no longer counts as showing a loaded template.
            _isTemplateLoaded = False
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "SaveSearch")
        End Try
    End Sub
#End Region

End Class
End Namespace
