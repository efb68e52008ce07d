Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
''' <summary>
''' The stored choices of a Grant template (Saved Templates' Edit: IsSearchLoaded, SearchReportName)
''' or of a Grant task (Scheduled Tasks' Edit: blnEditSchedule, gTaskSettings in Edit mode, its rows
''' staged in TempScheduleInfo) fill the steps the user fills, as the C# twin's Load does.
''' </summary>
Partial Friend Class GrantPermissionWizard

    ''' <summary>The template's rows in the Permission Manager's tblGrant tables.</summary>
    Public Sub LoadExistingSearch(ByVal strReportName As String)
        Dim objChoices As New PermissionManagerinfo
        Try
            With objChoices
                ReportHelpers.GetSavedShareFolderListforGrant(strReportName, .SharedFolderList)
                .SelectedAccounts = ReportHelpers.GetSelectedAccountsForGrant(strReportName)
                ReportHelpers.GetSelectedPermissionsforGrant(strReportName, .ApplyPermissions)
                ReportHelpers.GetSelectedAceListforGrant(strReportName, .SelectedAceTypes)
                ReportHelpers.GetSelectedApplyontooptionforGrant(strReportName, .SelectedApplyonto, .ApplyImmediate)
                ReportHelpers.GetSelectedApplyRules(strReportName, .ResetAllPermissions, .RemoveChildExplicity, .ResetExistAccPermissions, .AddwithExistAccPermissions, .AllowInheritance, .CopyInheritance, .RemoveInheritance, .IncludeDescendants)
            End With
            ShowChoices(objChoices)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, _wizardFormKey, "LoadExistingSearch")
        End Try
    End Sub

    ''' <summary>
    ''' The task's rows as Scheduled Tasks' Edit staged them in TempScheduleInfo (its folders from the
    ''' task store); the run-later step shows the task's name, so that Finish stores it again under it.
    ''' </summary>
    Private Sub LoadExistingTask(ByVal strTaskName As String)
        Dim objChoices As New PermissionManagerinfo
        Dim strDBName As String = Gobj_Manager_DataHandler.DbName("TempScheduleInfo")
        Dim strResName As String = String.Empty
        ' The accounts reader's grid: account, type, Remove.
        Dim objAccounts As New DataGridView With {.AllowUserToAddRows = False}
        objAccounts.Columns.Add("Account", "")
        objAccounts.Columns.Add("Type", "")
        objAccounts.Columns.Add("Remove", "")
        Try
            If ADConnectionManager.BackEndDatabase <> mGlob.backendDatabase.MSAccess Then
                strDBName = Gobj_Manager_DataHandler.SingleSQLDbName("TempScheduleInfo")
                strResName = Gobj_Manager_DataHandler.GetTableResName("TempScheduleInfo")
            End If
            With objChoices
                ReportHelpers.GetManagerGrantShareFolderListSchedule(New TreeNode With {.Name = strTaskName}, .SharedFolderList)
                ReportHelpers.LoadAccountsListForGrantTaskSchedulerBR(objAccounts, strTaskName, REPORT_ID, strDBName, strResName)
                For Each objRow As DataGridViewRow In objAccounts.Rows
                    .SelectedAccounts.Add(objRow.Cells(0).Value)
                Next
                ReportHelpers.LoadPermissionsforGrantTaskScheduler(.ApplyPermissions, strTaskName, REPORT_ID, strDBName, strResName)
                ReportHelpers.LoadAceTypeListForGrantTaskScheduler(.SelectedAceTypes, strTaskName, REPORT_ID, strDBName, strResName)
                ReportHelpers.LoadApplyOntoForGrantTaskScheduler(.SelectedApplyonto, .ApplyImmediate, strTaskName, REPORT_ID, strDBName, strResName)
                ReportHelpers.LoadApplyRulesForGrantTaskScheduler(.ResetAllPermissions, .RemoveChildExplicity, .ResetExistAccPermissions, .AddwithExistAccPermissions, .IncludeDescendants, .AllowInheritance, .CopyInheritance, .RemoveInheritance, strTaskName, REPORT_ID, strDBName, strResName)
            End With
            ShowChoices(objChoices)
            TxtTaskName.Text = strTaskName
            rdobtnSchedulelater.Checked = True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, _wizardFormKey, "LoadExistingTask")
        End Try
    End Sub

    ''' <summary>
    ''' The stored choices on the steps' controls, as CollectChoices reads them back: folders and
    ''' accounts below the grids' link rows (evaluation: five folders; the account type is not
    ''' stored), the permission tree, access type, Apply onto and the assignment rules.
    ''' </summary>
    Private Sub ShowChoices(ByVal objChoices As PermissionManagerinfo)
        With objChoices
            For Each strFolder As String In .SharedFolderList
                If gFennodexEvalType = FENNODEXEvalType.Evaluation And GridColumnValues(grdFolders).Count >= 5 Then Exit For
                grdFolders.Rows.Add(strFolder)
            Next
            For Each strAccount As String In .SelectedAccounts
                grdSelectedAccounts.Rows.Add(strAccount, "")
            Next
            For Each objNode As TreeNode In FolderTree.Nodes
                CheckStoredNodes(objNode, .ApplyPermissions)
            Next
            InheritRadioButton.Checked = (.SelectedAceTypes = "Deny")
            NoInheritRadioButton.Checked = Not InheritRadioButton.Checked
            If Not ISEmpty(.SelectedApplyonto) Then ScopeComboBox.Text = .SelectedApplyonto
            ApplyToSubfoldersCheckBox.Checked = .ApplyImmediate
            AllowRadioButton.Checked = .ResetAllPermissions
            WriteRadioButton.Checked = Not .ResetAllPermissions
            OwnerRadioButton.Checked = .ResetExistAccPermissions
            GroupRadioButton.Checked = .AddwithExistAccPermissions
            EnableCheckBox.Checked = .RemoveChildExplicity
            ShowHiddenCheckBox.Checked = .IncludeDescendants
            RecursiveCheckBox.Checked = .AllowInheritance Or .CopyInheritance Or .RemoveInheritance
            ReadRadioButton.Checked = .AllowInheritance
            DenyRadioButton.Checked = .CopyInheritance Or .RemoveInheritance
            CustomRadioButton.Checked = .CopyInheritance
            EveryoneRadioButton.Checked = .RemoveInheritance
        End With
    End Sub

    Private Sub CheckStoredNodes(ByVal objNode As TreeNode, ByVal lstTexts As List(Of String))
        If lstTexts.Contains(objNode.Text) Then objNode.Checked = True
        For Each objChild As TreeNode In objNode.Nodes
            CheckStoredNodes(objChild, lstTexts)
        Next
    End Sub

End Class
End Namespace
