' Drives the central-access-policy revoke wizard: it gathers shared folders and options, looks up
' policies and rules from a domain controller, and records the user's choices. Clicking the help
' link starts the "CollectCAP" process; the ProcessStart handler then runs
' CollectAvailableCentralPolicy, which fills ReportComboBox with policy names. Choosing a policy
' loads its rules into FolderTreeView, and choosing a rule fills the condition, description and
' permission panes. Each lookup resolves AssignedDomainController again from the first
' PermissionGrid row. SaveSearch stores the choices and can hand them to
' PrepareFolderPermissionsReport, which fills PermissionInfo and ends the dialog with OK.
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Application.UI
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmRevokeCAP
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Declared as Object, so the DACParse call in ParseAndFillPermissions is late-bound and
    ''' resolved at run time.
    ''' </summary>
    Dim m_objCollector As Object

    ''' <summary>
    ''' Copies the wizard's choices into the shared PermissionInfo object. Only shared-folder cell 0
    ''' and the CentralPolicy combo text are read from the ByRef arguments, and strReportID is not
    ''' read.
    ''' </summary>
    Private Sub PrepareFolderPermissionsReport(ByRef strReportID As String, ByRef Shares As DataGridView, ByRef CentralPolicy As ComboBox, ByVal strSearchReportName As String)
        ' Any run-time error jumps to Err_Handler, which logs it and resumes at Exit_Handler. If
        ' the error happens before DialogResult is set, the form is not marked OK.
        On Error GoTo Err_Handler

        Dim UncpathCollection As New Generic.List(Of String)
        Dim intRowCount As Int16
        Dim strCentralPolicy As String = String.Empty
        Dim CheckedOptions As New Generic.List(Of String)

        Me.Refresh()

        Cursor.Current = Cursors.WaitCursor

        ' Every grid row is visited, and the add-folder prompt row is skipped so only real UNC
        ' paths are collected.
        For intRowCount = 0 To Shares.Rows.Count - 1
            If Not Shares.Rows(intRowCount).Cells(0).Value = "Click here to add shared folder" Then
                UncpathCollection.Add(CType(Shares.Rows(intRowCount).Cells(0).Value, String))
            End If
        Next
        ' SelectedOptions holds the display text of each checked control, in this fixed order. The
        ' Boolean flags below carry the same choices separately.
        If ManualRadioButton.Checked Then
            CheckedOptions.Add(ManualRadioButton.Text)
        End If
        If ModeRadioButton.Checked Then
            CheckedOptions.Add(ModeRadioButton.Text)
        End If
        If ConfirmCheckBox.Checked Then
            CheckedOptions.Add(ConfirmCheckBox.Text)
        End If
        If IncludeCheckBox.Checked Then
            CheckedOptions.Add(IncludeCheckBox.Text)
        End If

        strCentralPolicy = CentralPolicy.Text

        PermissionInfo.SharedFolderList = UncpathCollection
        PermissionInfo.PolicyName = strCentralPolicy
        PermissionInfo.SelectedOptions = CheckedOptions
        PermissionInfo.IsDialogCancelled = False
        PermissionInfo.SearchReportName = strSearchReportName

        ' Each IIf turns one control's state into a flag. For example, ModeRadioButton checked
        ' gives RevokeCAP False and RevokeSpecifiedCAP True.
        PermissionInfo.RevokeCAP = IIf(ManualRadioButton.Checked = True, True, False)
        PermissionInfo.RevokeSpecifiedCAP = IIf(ModeRadioButton.Checked = True, True, False)
        PermissionInfo.ApplySubDirs = IIf(ConfirmCheckBox.CheckState = CheckState.Checked, True, False)
        PermissionInfo.ApplySubFiles = IIf(IncludeCheckBox.CheckState = CheckState.Checked, True, False)
        ReportHelpers.LockWindowUpdate(0)
        ' When the form is shown with ShowDialog, setting DialogResult closes it and returns OK to
        ' the caller.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
' This point is reached on both the success and the error paths, so the cursor and window-update
' lock are always reset.
Exit_Handler:
        Cursor.Current = Cursors.Default
        ReportHelpers.LockWindowUpdate(0)
        Exit Sub
Err_Handler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "PrepareFolderPermissionsReport")
        Resume Exit_Handler
    End Sub

    ''' <summary>
    ''' Fills ReportComboBox with the names of policies applicable on the domain controller for the
    ''' first shared folder. AvailableCaps is fetched too but is not used to fill the combo here.
    ''' </summary>
    Private Sub CollectAvailableCentralPolicy()
        Dim objARKReport As Object
        Try
            Dim StrPolicyname As String
            Dim strpolicy As String()
            Dim ncprofileforcap As New Generic.List(Of String)
            ReportComboBox.Items.Clear()
            AvailableCaps.Clear()
            ApplicableCaps.Clear()
            objStatusUpdater.OnProcessStatusUpdate("Collecting Available Central Access Policies...")

            ' Row 0 supplies the UNC path in cell 0 and a second value in cell 1. Both go to
            ' GetDCName, which writes AssignedDomainController.
            mGlob.GetComputerNameFromUncPath(PermissionGrid.Rows(0).Cells(0).Value, ComputerName)
            ' A COM object is created by ProgID and used late-bound, and its reference is dropped
            ' once the DC name is obtained.
            objARKReport = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
            objARKReport.WndHandle = 0
            objARKReport.GetDCName(PermissionGrid.Rows(0).Cells(1).Value, PermissionGrid.Rows(0).Cells(0).Value, AssignedDomainController)
            objARKReport = Nothing
            ' Leading backslashes are removed, so a returned "\\DC01" becomes "DC01" before it is
            ' passed to DacService.
            AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim

            AvailableCaps = DacService.GetallavailableCAP(AssignedDomainController)
            ApplicableCaps = DacService.GetallapplicableCAP(AssignedDomainController)

            ' Each entry is '#'-delimited and only its first field is shown. For example,
            ' "PolicyA#rest" adds "PolicyA".
            For Each StrPolicyname In ApplicableCaps

                strpolicy = Split(StrPolicyname, "#")
                ReportComboBox.Items.Add(strpolicy(0))

            Next

            ' The link is disabled only when collection succeeds. After an exception it stays
            ' enabled so collection can be started again.
            HelpLinkLabel.Enabled = False
            ReportComboBox.Enabled = True
        Catch myex As Exception

            Dim errDialog As New ErrorDialog
            errDialog.Error = myex
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "CollectAvailableCentralPolicy")
            ' An "Access is denied" message, compared without regard to case, is shown through
            ' ErrorDialog with the exception itself. Any other failure goes to
            ' ShowCollectionError. Both run through Invoke on the form's thread.
            If Not String.Equals(errDialog.Error.Message.ToString(), "Access is denied", StringComparison.InvariantCultureIgnoreCase) Then
                Invoke(New ResultDelegate(Of MsgBoxResult)(AddressOf ShowCollectionError))
            Else
                Invoke(New ResultDelegate(Of MsgBoxResult)(AddressOf errDialog.ShowError))
            End If

        End Try
    End Sub

    Private Sub OnCollectLinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles HelpLinkLabel.LinkClicked
        Try
            ' The process name must match a Case in OnProcessStarted. When more than one policy is
            ' loaded, the first is then selected, which raises SelectedIndexChanged and runs
            ' LoadRulesForPolicy.
            objStatusUpdater.StartProcess(Nothing, "CollectCAP", Nothing)
            If ReportComboBox.Items.Count > 1 Then
                ReportComboBox.SelectedItem = ReportComboBox.Items(0)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "StartProcess")
        End Try
    End Sub

    ''' <summary>
    ''' Routes named processes started through objStatusUpdater to their work methods. The names
    ''' must match those passed to StartProcess, and unknown names do nothing.
    ''' </summary>
    Private Sub OnProcessStarted(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        Dim reportProcess As String
        objStatusUpdater.MarqueeStyle = True
        reportProcess = e.ProcessName

        Select Case reportProcess
            Case "CollectCAP"
                CollectAvailableCentralPolicy()
            Case "AddProfileShares"
                AddSharesFromProfile(PermissionGrid, ProfileShares)
            Case "CollectSelectedShares"
                ' SelectedShares is created on first use so its Count can be read. When it is
                ' empty, the third argument tells CollectSelectedShares that nothing was selected
                ' before.
                If IsNothing(SelectedShares) Then
                    SelectedShares = New Microsoft.VisualBasic.Collection
                End If
                objStatusUpdater.OnProcessStatusUpdate("Loading shares....")
                CollectSelectedShares(ShareTree, False, IIf(SelectedShares.Count = 0, True, False))
        End Select
    End Sub


#Region "To Collect Central access rules of the selected policy"

    ''' <summary>
    ''' Rebuilds the rule tree whenever the policy selection changes. It resolves the domain
    ''' controller the same way as CollectAvailableCentralPolicy and needs a selected item to read
    ''' its text.
    ''' </summary>
    Private Sub LoadRulesForPolicy(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportComboBox.SelectedIndexChanged

        Cursor.Current = Cursors.WaitCursor
        Dim objARKReport As Object
        Dim strpolicy As String = String.Empty
        Dim strDomainDCName As String = String.Empty
        mGlob.GetComputerNameFromUncPath(PermissionGrid.Rows(0).Cells(0).Value, ComputerName)
        objARKReport = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
        objARKReport.WndHandle = 0
        objARKReport.GetDCName(PermissionGrid.Rows(0).Cells(1).Value, PermissionGrid.Rows(0).Cells(0).Value, AssignedDomainController)
        objARKReport = Nothing
        AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim

        Dim CARresult As List(Of String)
        CARresult = DacService.GetallAvailableCARforCAP(AssignedDomainController, ReportComboBox.SelectedItem.ToString())
        FolderTreeView.Nodes.Clear()
        ' The root node is keyed "CAR". Rule nodes get ImageKey "Rule", and LoadCarDetails relies
        ' on that key to tell rules apart from the root.
        FolderTreeView.Nodes.Add("CAR", "Central Access Rules")

        For Each rule As String In CARresult

            Dim node As TreeNode = FolderTreeView.Nodes("CAR").Nodes.Add("Rules", rule)
            node.ImageKey = "Rule"
        Next
        FolderTreeView.ExpandAll()
        ' Selecting the first rule raises AfterSelect, so its details load straight away. With no
        ' rules, the detail panes keep their current contents.
        If FolderTreeView.Nodes(0).Nodes.Count <> 0 Then
            FolderTreeView.SelectedNode = FolderTreeView.Nodes(0).Nodes(0)
        End If

        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Collapsing any node empties the permission list and both text panes.
    ''' </summary>
    Private Sub ClearRuleLists(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles FolderTreeView.AfterCollapse
        PreviewListView.Items.Clear()
        CommentTextBox.Clear()
        PathTextBox.Clear()
    End Sub
    ''' <summary>
    ''' Shows the selected rule's conditions, descriptions and permission entries. Selecting the
    ''' root instead clears all three panes.
    ''' </summary>
    Private Sub LoadCarDetails(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles FolderTreeView.AfterSelect
        Try
            Cursor.Current = Cursors.WaitCursor
            ConditionText = String.Empty
            DescriptionText = String.Empty
            PreviewListView.Items.Clear()
            CapConditions.Clear()
            CapDescriptions.Clear()
            If FolderTreeView.SelectedNode.ImageKey = "Rule" Then
                Dim strConditon As String
                Dim strdescr As String


                Dim objARKReport As Object
                mGlob.GetComputerNameFromUncPath(PermissionGrid.Rows(0).Cells(0).Value, ComputerName)
                objARKReport = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
                objARKReport.WndHandle = 0
                objARKReport.GetDCName(PermissionGrid.Rows(0).Cells(1).Value, PermissionGrid.Rows(0).Cells(0).Value, AssignedDomainController)
                objARKReport = Nothing
                AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim
                CapConditions = DacService.GetAvailableCARcondition(AssignedDomainController, FolderTreeView.SelectedNode.Text, ReportComboBox.SelectedItem.ToString())
                CapDescriptions = DacService.GetAvailableCARdescription(AssignedDomainController, FolderTreeView.SelectedNode.Text, ReportComboBox.SelectedItem.ToString())


                ' Joins the entries with newlines and no trailing separator. For example,
                ' ["A","B"] gives "A" + vbNewLine + "B".
                For Each strConditon In CapConditions

                    If Not ConditionText = String.Empty Then
                        ConditionText = ConditionText + vbNewLine + strConditon.ToString()
                    Else
                        ConditionText = strConditon.ToString()
                    End If

                Next
                ' CommentTextBox shows the joined conditions and PathTextBox shows the joined
                ' descriptions.
                CommentTextBox.Clear()
                CommentTextBox.Text = ConditionText
                For Each strdescr In CapDescriptions
                    If Not DescriptionText = String.Empty Then
                        DescriptionText = DescriptionText + vbNewLine + strdescr.ToString()
                    Else
                        DescriptionText = strdescr.ToString()
                    End If
                Next
                PathTextBox.Clear()
                PathTextBox.Text = DescriptionText
                ' Fetches every rule with its permissions for the controller, and
                ' ShowCarPermissionsFor then keeps only the entry for the selected rule.
                CapsWithPermissions = DacService.GetallAvailableCARwithpermissions(AssignedDomainController)
                ShowCarPermissionsFor(CapsWithPermissions, FolderTreeView.SelectedNode.Text)

            Else
                PreviewListView.Items.Clear()
                CommentTextBox.Clear()
                PathTextBox.Clear()
            End If
            Cursor.Current = Cursors.Default
        Catch Ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "GetCARDetails")

        End Try

    End Sub

    ''' <summary>
    ''' Each ListViewData entry has the form "rule#policy#sddl". The first entry whose first field
    ''' matches CAPName, ignoring case, is parsed, and the loop stops there. For example,
    ''' "R1#P1#sddl" matches CAPName "r1".
    ''' </summary>
    Private Sub ShowCarPermissionsFor(ByVal ListViewData As List(Of String), ByVal CAPName As String)

        Dim Detailsforcap As String()
        Dim NameofPolicy As String = String.Empty
        Dim strTrustee As String = String.Empty
        Dim RowSDDL As String
        For Each RowSDDL In ListViewData
            Detailsforcap = Split(RowSDDL, "#")
            NameofPolicy = Detailsforcap(1)
            strTrustee = Detailsforcap(0)

            If String.Equals(strTrustee, CAPName, StringComparison.CurrentCultureIgnoreCase) Then

                Call ParseAndFillPermissions(NameofPolicy, strTrustee, Detailsforcap(2))

                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Adds one PreviewListView row (type, trustee, permissions) for each parsed ACE with at least
    ''' two '#' fields. Entries from DACParse may hold several ACEs joined by "&amp;&amp;".
    ''' </summary>
    Private Sub ParseAndFillPermissions(ByVal strPolicyName As String, ByVal strRuleName As String, ByVal aceSDDL As String)

        Dim aceList As New Generic.List(Of String)
        Dim strResultString As String = String.Empty
        Dim strtype As String = String.Empty
        Dim strPermission As String = String.Empty
        Dim StrTrustee As String = String.Empty
        aceList = m_objCollector.DACParse(aceSDDL)

        For Each RowSDDL As String In aceList
            Dim ri() As String = Split(RowSDDL, "&&")
            For Each aceString As String In ri

                Dim acestringarray() As String = Split(aceString, "#")

                If acestringarray.Length > 1 Then

                    ' Only "Allowed" and "Denied" set the type. strtype and StrTrustee are
                    ' declared outside the loops, so an ACE missing either field reuses the
                    ' previous ACE's value.
                    If acestringarray(0).Contains("Type:") Then
                        If acestringarray(0).Contains("Allowed") Then
                            strtype = "Allow"
                        ElseIf acestringarray(0).Contains("Denied") Then
                            strtype = "Deny"
                        End If

                    End If
                    If acestringarray(1).Contains("Permissions:") Then
                        ' Substring(12) skips the 12 characters of "Permissions:", and
                        ' Substring(8) below skips "Trustee:". Both assume the label begins its
                        ' field.
                        strPermission = Trim(acestringarray(1).Substring(12))

                    End If
                    If acestringarray.Length > 2 AndAlso acestringarray(2).Contains("Trustee:") Then

                        StrTrustee = Trim(acestringarray(2).Substring(8))

                    End If
                    With PreviewListView.Items.Add(strtype)
                        .SubItems.Add(StrTrustee)
                        .SubItems.Add(strPermission)
                    End With

                End If
            Next
        Next
    End Sub
#End Region


    ''' <summary>
    ''' Writes a summary of the revoke mode, the checked options, the folders and, for
    ''' ModeRadioButton, the policy name into DescriptionTextBox. Headings are bold and entries are
    ''' normal text.
    ''' </summary>
    Private Sub LoadSelectionSummary()
        Try
            Dim i As Integer = 0
            Dim RowIndex As Integer = 0

            Dim OptionSelected As String = Nothing
            Dim choice As String = Nothing
            Dim CentralPolicyNameSelected As String = Nothing
            Dim FolderName As String = Nothing

            DescriptionTextBox.Clear()

            ReportHelpers.MakeBold(vbNewLine, DescriptionTextBox)
            ReportHelpers.MakeBold("Selected Revoke Mode:" & vbNewLine, DescriptionTextBox)
            If ManualRadioButton.Checked = True Then

                ReportHelpers.MakeNormal(Space(1) & ManualRadioButton.Text & vbNewLine, DescriptionTextBox)

                If ConfirmCheckBox.Checked Then
                    ReportHelpers.MakeNormal(Space(1) & ConfirmCheckBox.Text & vbNewLine, DescriptionTextBox)
                End If
                If IncludeCheckBox.Checked Then
                    ReportHelpers.MakeNormal(Space(1) & IncludeCheckBox.Text & vbNewLine, DescriptionTextBox)
                End If

            ElseIf ModeRadioButton.Checked = True Then
                ReportHelpers.MakeNormal(Space(1) & ModeRadioButton.Text & vbNewLine, DescriptionTextBox)

                If ConfirmCheckBox.Checked Then
                    ReportHelpers.MakeNormal(Space(1) & ConfirmCheckBox.Text & vbNewLine, DescriptionTextBox)
                End If
                If IncludeCheckBox.Checked Then
                    ReportHelpers.MakeNormal(Space(1) & IncludeCheckBox.Text & vbNewLine, DescriptionTextBox)
                End If
            End If
            ReportHelpers.MakeBold(vbNewLine, DescriptionTextBox)
            ReportHelpers.MakeBold("Shared folder(s)/file(s):" & vbNewLine, DescriptionTextBox)

            ' Numbering counts the listed folders apart from the row index, since a new wizard's
            ' grid starts with the add-folder row and a loaded search's grid does not. With a
            ' single row, only row 0 is checked and it is printed without a number.
            If PermissionGrid.Rows.Count > 1 Then
                ' For example, rows [add-folder prompt, \\s\a, \\s\b] print "1. \\s\a" and "2.
                ' \\s\b".
                For RowIndex = 0 To PermissionGrid.Rows.Count - 1
                    If Not PermissionGrid.Rows(RowIndex).Cells(0).Value = "Click here to add shared folder" Then
                        FolderName = PermissionGrid.Rows(RowIndex).Cells(0).Value
                        i += 1
                        ReportHelpers.MakeNormal(i & "." & Space(1) & FolderName & vbNewLine, DescriptionTextBox)
                    End If
                Next
            ElseIf Not PermissionGrid.Rows(RowIndex).Cells(0).Value = "Click here to add shared folder" Then
                FolderName = PermissionGrid.Rows(0).Cells(0).Value
                ReportHelpers.MakeNormal(Space(1) & FolderName & vbNewLine, DescriptionTextBox)
            End If

            ' The policy name is listed only in ModeRadioButton mode, which is the same condition
            ' SaveSearch uses to store policy details.
            If ModeRadioButton.Checked Then
                ReportHelpers.MakeBold(vbNewLine, DescriptionTextBox)
                ReportHelpers.MakeBold("Central Access Policy Name:" & vbNewLine, DescriptionTextBox)
                ReportHelpers.MakeNormal(Space(1) & ReportComboBox.Text & vbNewLine, DescriptionTextBox)
                ReportHelpers.MakeBold(vbNewLine, DescriptionTextBox)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "LoadSelectionSummary")
        End Try
    End Sub

    ''' <summary>
    ''' Saves the current search in database.
    ''' </summary>
    ''' <param name="blnProceedDataCollection">True to proceed to data collection, false otherwise</param>
    Public Sub SaveSearch(ByVal blnProceedDataCollection As Boolean, Optional ByRef strSearchReportName As String = Nothing)
        Dim strUncpath As String = ""
        Dim strFolderCollection As New Generic.List(Of String)
        Dim FileCollFolderKey As New Dictionary(Of String, Generic.List(Of String))
        Dim strReportName As String = String.Empty
        Dim strDescription As String = String.Empty
        Dim strCriteria As String = String.Empty
        Dim strPolicyname As String = String.Empty
        Dim strProfilename As String = String.Empty
        Dim k As Integer = 0
        Try

            ' Window redraw is locked and then released at once.
            Call ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32)
            Call ReportHelpers.LockWindowUpdate(0)

            strReportName = strSearchReportName
            If String.IsNullOrEmpty(strReportName) Then
                strReportName = "<New search(unsaved)>"
            End If
            strDescription = ScopeTextBox.Text.Trim()

            ' The database name depends on the backend: DbName for MS Access, otherwise
            ' SingleSQLDbName. Both use the "Permission Manager" key.
            Me.SaveSharedFolders(PermissionGrid, ConfirmCheckBox.CheckState = CheckState.Checked, IncludeCheckBox.CheckState = CheckState.Checked, ReportHelpers.REPORT_ID, strReportName, SelectedShares, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Permission Manager"), (StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))), StartupModule.GObj_DataHandler.GetTableResName("Permission Manager"))

            If ModeRadioButton.Checked = True Then
                ' Policy details are saved only in ModeRadioButton mode, and a selected combo item
                ' is required there.
                Me.SaveCentralPolicyDetails(ReportComboBox, ReportHelpers.REPORT_ID, strReportName, ReportComboBox.SelectedItem.ToString(), IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Permission Manager"), (StartupModule.GObj_DataHandler.SingleSQLDbName("Permission Manager"))), StartupModule.GObj_DataHandler.GetTableResName("Permission Manager"))
            End If


            Me.SaveSelectedOptions(strReportName, (ManualRadioButton.Checked), (ModeRadioButton.Checked))

            ' The profile placeholder text counts as no profile, so an empty name is saved.
            If DomainComboBox.Text <> "--Select a Profile--" Then
                strProfilename = DomainComboBox.Text
            End If
            SaveReportDetails(strReportName, strDescription, strCriteria, strProfilename)

            strSearchReportName = strReportName

            ' PrepareFolderPermissionsReport runs only when blnProceedDataCollection is False. It
            ' then sets PermissionInfo and DialogResult OK under the saved name.
            If Not blnProceedDataCollection Then
                Me.PrepareFolderPermissionsReport(ReportHelpers.REPORT_ID, PermissionGrid, ReportComboBox, strReportName)
            End If
            _isClosing = False
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "SaveSearch")
        End Try

    End Sub

End Class
End Namespace
