' Manages the scan-option controls of an enterprise selection dialog, copies the checked entries
' of a source tree into tvwSelected, and writes per-report and per-domain scan settings into the
' TempScheduleInfo database through late-bound ADODB objects. RefreshSelectedTree walks the
' top-level nodes and hands their children to CollectCheckedNodes. For domain reports that path
' ends in SaveDomainSummary and AddDomainScanOptions, which store the checked host names and a
' scan option for each report in tvwApplyToReports other than "Domains-Trust".
' ApplyScanProfileToSelectedReports replaces one tblSchedules row per report node, and
' ValidateScanProfileTargets warns about any "Domains-Trust" node among them. State is shared
' through form fields, the flags _isInitializationPending and _isProfileChanged, and the global
' gobjReportInfo.
Imports NTFSSecurityManagementSuiteCommon
Imports Microsoft.VisualBasic.Compatibility

Namespace NtfsSecurityReports
Partial Friend Class frmEnterpriseWithShares
    Inherits System.Windows.Forms.Form

#Region "Enterprise Tab Controls"
    ''' <summary>
    ''' Declared WithEvents so that Handles clauses can bind to their events.
    ''' </summary>
    Friend WithEvents MainTabs As System.Windows.Forms.TabControl
    Friend WithEvents ScanTab As System.Windows.Forms.TabPage
    Friend WithEvents ApplyTab As System.Windows.Forms.TabPage
    Friend WithEvents ScanAllCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ScanSelectedCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ScanNoneCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents HelpButton As System.Windows.Forms.Button
    Friend WithEvents SelectButton As System.Windows.Forms.Button
    Friend WithEvents ScanProfileRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ScanOptionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ReportTreeView As System.Windows.Forms.TreeView
    Friend WithEvents CloseButton As System.Windows.Forms.Button
#End Region

#Region "Enterprise Tab Subs & Functions"
    ''' <summary>
    ''' For each top-level node of reportsTree, deletes the tblSchedules row keyed by the node's
    ''' Name, records the host input option through SetReportHostInputOption, then inserts one new
    ''' row. Any runtime error jumps to L1, is logged, and resumes at L0, so the recordset and
    ''' connection are closed on both paths. Rows written before the error are kept.
    ''' </summary>
    Private Sub ApplyScanProfileToSelectedReports(ByRef reportsTree As Object, ByRef hostInputOption As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum, ByRef sourceName As String, ByRef listType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum)
        On Error GoTo L1
        Dim nodeIndex As Short

        Dim ODBCcnnTemp As Object = Nothing
        Dim objRSTemp As Object = Nothing

        ODBCcnnTemp = CreateObject("ADODB.Connection")
        objRSTemp = CreateObject("ADODB.Recordset")

        ' If the temporary schedule database cannot be opened, nothing is written, but the cleanup
        ' at L0 still runs.
        If ReportHelpers.OpenConnection(ODBCcnnTemp, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo")) Then
            For nodeIndex = 0 To reportsTree.Nodes.Count - 1
                Dim reportNode As Object = reportsTree.Nodes(nodeIndex)
                Dim tabName As String = reportNode.Name
                Dim reportLevel As String

                ' Deleting first means a reapplied profile replaces the row for this tab instead
                ' of adding a second one.
                ODBCcnnTemp.Execute("Delete from tblSchedules where [STab] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(tabName), , adExecuteNoRecords)

                ReportHelpers.SetReportHostInputOption(tabName, Nothing, True, hostInputOption, sourceName, listType)

                ' WHERE 1=2 matches no rows, so this opens an empty, updatable recordset whose
                ' only use is AddNew.
                If ReportHelpers.OpenRecordSet(objRSTemp, "SELECT * FROM tblSchedules WHERE 1=2", ODBCcnnTemp, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) Then
                    objRSTemp.AddNew()
                    objRSTemp("Src Name") = sourceName
                    ' RLevel is the text before the first "-". For "Shares-Perm", InStr gives 7
                    ' and Mid(…, 1, 6) gives "Shares". A name without "-" is used whole.
                    If tabName.Contains("-") Then
                        reportLevel = Mid(tabName, 1, InStr(tabName, "-") - 1)
                    Else
                        reportLevel = tabName
                    End If
                    objRSTemp("RLevel") = reportLevel
                    objRSTemp("STab") = tabName
                    objRSTemp("Host Input Option") = hostInputOption
                    objRSTemp.Update()
                    ' Closed on every pass so that OpenRecordSet can reopen it for the next node.
                    objRSTemp.Close()
                End If
            Next nodeIndex
        End If
' Reached both on normal completion and after an error has been logged.
L0:
        ReportHelpers.CloseConnection(objRSTemp)
        ReportHelpers.CloseConnection(ODBCcnnTemp)
        Exit Sub
L1:
        ' Logs the error number, description, module tag and method name. Resume L0 then clears
        ' the error and runs the cleanup.
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "ApplyScanProfileToSelectedReports")
        Resume L0
    End Sub

    ''' <summary>
    ''' Returns True at once when checkTargets is False. Otherwise it checks every top-level node
    ''' without stopping at the first match: each node whose Text is "Domains-Trust" shows its own
    ''' message, and any such node makes the result False.
    ''' </summary>
    Private Function ValidateScanProfileTargets(ByRef reportsTree As Object, ByRef checkTargets As Boolean) As Boolean
        Dim isValid As Boolean = True
        If checkTargets = False Then Return isValid

        For nodeIndex As Short = 0 To reportsTree.Nodes.Count - 1
            Dim reportNode As Object = reportsTree.Nodes(nodeIndex)
            If reportNode.text = "Domains-Trust" Then
                MsgBox("A Scan Profile cannot be applied to " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(reportsTree.Nodes(nodeIndex).Text) & " report.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)

                isValid = False
            End If
        Next nodeIndex

        Return isValid
    End Function

    ''' <summary>
    ''' Option 0 always enables OK. Option 1 requires a selected profile, and an entry whose item
    ''' data is -1 disables both OK and Edit. If neither radio button is checked, or option 1 has no
    ''' selection, both buttons keep their current state.
    ''' </summary>
    Private Sub UpdateScanOptionButtons()
        If optScanOption0.Checked Then
            cmdOK.Enabled = True
        ElseIf optScanOption1.Checked AndAlso cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex >= 0 Then
            If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) = -1 Then
                cmdOK.Enabled = False
                cmdEditProfile.Enabled = False
            Else
                cmdOK.Enabled = True
                cmdEditProfile.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the profile dialog in edit-existing mode only for a selected entry whose item data is
    ''' not -1. Focus returns to Edit only if the button is still enabled and visible after the
    ''' dialog.
    ''' </summary>
    Private Sub EditScanProfile(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditProfile.Click
        Dim returnedName As String
        Dim profileName As String = ""
        returnedName = ""
        If cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex >= 0 AndAlso VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
            profileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
            ReportHelpers.InvokeScanProfileDialog(cboScanProfiles, profileName, NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionEditExisting, returnedName, 1)
        End If
        If cmdEditProfile.Enabled And cmdEditProfile.Visible Then
            cmdEditProfile.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Always opens the dialog in create-new mode. The current valid selection, if there is one, is
    ''' passed as the starting profile name.
    ''' </summary>
    Private Sub CreateScanProfile(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNewProfile.Click
        Dim returnedName As String
        Dim profileName As String = ""
        returnedName = ""
        If cboScanProfiles.Items.Count > 0 AndAlso cboScanProfiles.SelectedIndex >= 0 AndAlso VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
            profileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
        End If
        ReportHelpers.InvokeScanProfileDialog(cboScanProfiles, profileName, NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionCreateNew, returnedName, 1)
    End Sub

    ''' <summary>
    ''' When scan options are off, hides the five scan-profile controls and stretches tvwEnterprise
    ''' into the space they leave.
    ''' </summary>
    Private Sub LayoutScanOptionsLegacy(ByVal showSelection As Boolean, ByVal showScanOptions As Boolean)
        If Not showScanOptions Then
            optScanOption0.Visible = False
            optScanOption1.Visible = False
            cboScanProfiles.Visible = False
            cmdNewProfile.Visible = False
            cmdEditProfile.Visible = False
            tvwEnterprise.Left = CInt(VB6.TwipsToPixelsX(100))
            ' The tree moves up to where the first radio button sat; that button's Top is still
            ' valid even though it is hidden.
            tvwEnterprise.Top = optScanOption0.Top
            ' Converts to twips, subtracts, then converts back, leaving a 100-twip gap above
            ' FraSeparator. With FraSeparator at 3000 twips and the tree top at 600 twips, the
            ' height is 3000 - 700 = 2300 twips.
            tvwEnterprise.Height = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraSeparator.Top) - (VB6.PixelsToTwipsY(tvwEnterprise.Top) + 100)))
            ' Because Left was set to 100 twips, this fills the client width with a 100-twip
            ' margin on each side.
            tvwEnterprise.Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - (VB6.PixelsToTwipsX(tvwEnterprise.Left) + 100)))
        End If
    End Sub

    Private Sub LayoutScanOptions(ByVal showSelection As Boolean, ByVal showScanOptions As Boolean, ByVal hideScanOptions As Boolean)
        ' Hides the options only when all four conditions hold: hideScanOptions is set,
        ' OperationMode is off, the report ID is Report222 through Report225, and Currentstep is
        ' 2.
        If hideScanOptions AndAlso Not gobjReportInfo.OperationMode AndAlso (gobjReportInfo.ReportID = "Report222" Or gobjReportInfo.ReportID = "Report223" Or gobjReportInfo.ReportID = "Report224" Or gobjReportInfo.ReportID = "Report225") AndAlso gobjReportInfo.Currentstep = 2 Then
            optScanOption0.Visible = False
            optScanOption1.Visible = False
            cboScanProfiles.Visible = False
            cmdNewProfile.Visible = False
            cmdEditProfile.Visible = False
            tvwEnterprise.Left = CInt(VB6.TwipsToPixelsX(100))
            ' Unlike the legacy layout, addstrip takes the radio button's place and the tree
            ' starts below it.
            addstrip.Top = optScanOption0.Top
            ' Bottom equals Top plus Height, so the tree begins directly under the strip.
            tvwEnterprise.Top = addstrip.Bottom
            tvwEnterprise.Height = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraSeparator.Top) - (VB6.PixelsToTwipsY(tvwEnterprise.Top) + 100)))
            tvwEnterprise.Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - (VB6.PixelsToTwipsX(tvwEnterprise.Left) + 100)))
        End If
        ' Checked independently of the layout above, so search reports lose cmdApplyTo in every
        ' step.
        If gobjReportInfo.IsSearchReport Then
            cmdApplyTo.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Keeps OK and Edit consistent with the newly selected profile.
    ''' </summary>
    Private Sub OnScanOptionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboScanProfiles.SelectedIndexChanged
        UpdateScanOptionButtons()
    End Sub

    ''' <summary>
    ''' Hands the default frmApplyTo instance the target report tree and the global source tree
    ''' before showing it modally.
    ''' </summary>
    Private Sub ShowApplyToDialog(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApplyTo.Click
        My.Forms.frmApplyTo.gApplyToReportsTree = tvwApplyToReports
        My.Forms.frmApplyTo.gSourceTree = gobjReportInfo.ReportsTreeview
        My.Forms.frmApplyTo.ShowDialog()
    End Sub

    Private Sub CancelDialog(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds tvwSelected starting from sourceTree.Nodes(0), so an empty source tree fails here.
    ''' There are three modes: domain reports, unlimited server selection (MaximumServerSelection =
    ''' -1), and single selection.
    ''' </summary>
    Private Sub RefreshSelectedTree(ByRef sourceTree As Object, ByRef saveDomainDetails As Boolean)
        tvwSelected.Nodes.Clear()
        Dim currentNode As System.Windows.Forms.TreeNode
        currentNode = sourceTree.Nodes(0)
        If gobjReportInfo.IsDomainReport Then
            Do While currentNode IsNot Nothing
                ' With saveDomainDetails, a checked domain is added whole and gets scan option 0
                ' for every report. An unchecked domain has its individual hosts examined by
                ' CollectCheckedNodes.
                If saveDomainDetails Then
                    If currentNode.Checked Then
                        _isInitializationPending = True
                        tvwSelected.Nodes.Add(currentNode.Name, currentNode.Text)
                        Me.AddDomainScanOptions(tvwApplyToReports, (currentNode.Text), 0)
                    Else
                        CollectCheckedNodes(currentNode, saveDomainDetails)
                    End If
                ElseIf currentNode.Checked Then
                    tvwSelected.Nodes.Add(currentNode.Name, currentNode.Text)
                End If
                currentNode = currentNode.NextNode
            Loop
        ElseIf gobjReportInfo.MaximumServerSelection = -1 Then
            Do While currentNode IsNot Nothing
                If currentNode.Checked Then
                    ' A first child with image key "torch" is treated as not yet expanded. The
                    ' computers are filled in, and every child is checked to match the parent so
                    ' that CollectCheckedNodes picks them up.
                    If currentNode.GetNodeCount(False) > 0 AndAlso currentNode.FirstNode.ImageKey = "torch" Then
                        ReportHelpers.FillTreeWithComputersEX(tvwEnterprise, currentNode, False, "unchecked", "", True)
                        ReportHelpers.SetChildNodes(currentNode, currentNode.Checked)
                    End If
                    CollectCheckedNodes(currentNode, saveDomainDetails)
                ElseIf currentNode.GetNodeCount(False) > 0 AndAlso currentNode.FirstNode.ImageKey <> "torch" Then
                    CollectCheckedNodes(currentNode, saveDomainDetails)
                End If
                currentNode = currentNode.NextNode
            Loop
        Else
            ' Single-selection mode ignores check boxes and sourceTree and copies tvwEnterprise's
            ' selected node, which must not be Nothing.
            tvwSelected.Nodes.Add(tvwEnterprise.SelectedNode.Name, tvwEnterprise.SelectedNode.Text)
        End If
    End Sub

    ''' <summary>
    ''' Stores scanOption for domainName against every report in reportsTree whose Name is not
    ''' "Domains-Trust". Callers pass 0 when the whole domain is checked and 1 when only some of its
    ''' hosts are.
    ''' </summary>
    Private Sub AddDomainScanOptions(ByRef reportsTree As Object, ByRef domainName As String, ByRef scanOption As Short)
        Dim nodeIndex As Short
        Dim reportName As String
        For nodeIndex = 0 To reportsTree.Nodes.Count - 1
            reportName = reportsTree.Nodes(nodeIndex).Name
            If reportName <> "Domains-Trust" Then
                ReportHelpers.SetDomainScanOption(domainName, scanOption, reportName, "", True)
            End If
        Next nodeIndex
    End Sub

    ''' <summary>
    ''' Walks the children of parentNode.Nodes(0), that is, parentNode's grandchildren, so
    ''' parentNode needs at least one child. Each checked node sets _isProfileChanged and adds the
    ''' part of its Name after the first "\" to the host list.
    ''' </summary>
    Private Sub CollectCheckedNodes(ByRef parentNode As System.Windows.Forms.TreeNode, ByRef saveDomainDetails As Boolean)
        Dim domainAdded As Boolean
        Dim childNode As System.Windows.Forms.TreeNode
        Dim hostNames As New Collection
        childNode = parentNode.Nodes(0).FirstNode
        domainAdded = False
        Do While childNode IsNot Nothing
            If childNode.Checked Then
                _isProfileChanged = True
                If gobjReportInfo.IsDomainReport And saveDomainDetails Then
                    ' In domain-save mode only the first checked child goes into tvwSelected, as
                    ' the domain's single entry. In every other mode each checked child is added.
                    If Not domainAdded Then
                        tvwSelected.Nodes.Add(childNode.Name, childNode.Text)
                        domainAdded = True
                    End If
                Else
                    tvwSelected.Nodes.Add(childNode.Name, childNode.Text)
                End If
                ' "DOM\PC1" gives InStr 4 and Mid from position 5, which is "PC1". A name without
                ' "\" gives InStr 0, so Mid from 1 keeps the whole name.
                hostNames.Add(Mid(childNode.Name, InStr(childNode.Name, "\") + 1))
            End If
            childNode = childNode.NextNode
        Loop
        ' Hosts are saved and option 1 is recorded only for domain reports in save mode that have
        ' at least one checked child.
        If saveDomainDetails And gobjReportInfo.IsDomainReport AndAlso hostNames.Count > 0 Then
            Me.SaveDomainSummary((parentNode.Text), hostNames)
            Me.AddDomainScanOptions(tvwApplyToReports, (parentNode.Text), 1)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the stored host list for domainName in tblDomainSummaryHostsList. On the SQLServer
    ''' back end the table name is built from GetSQLTablesName and the data handler's table prefix.
    ''' </summary>
    Private Sub SaveDomainSummary(ByRef domainName As String, ByRef hostNames As Collection)
        Dim isConnected As Boolean
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        isConnected = False
        Dim isRecordsetOpen As Boolean = False
        Dim tablePrefix As String = String.Empty
        ' A back-end value other than these two leaves isConnected False, so nothing is deleted or
        ' written.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            connection = CreateObject("ADODB.Connection")
            isConnected = ReportHelpers.OpenConnection(connection, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"))
            If isConnected Then
                recordset = CreateObject("ADODB.Recordset")
                isRecordsetOpen = ReportHelpers.OpenRecordSet(recordset, "Select * from tblDomainSummaryHostsList where 1=2", connection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            isConnected = ReportHelpers.OpenDBConnectionEx(connection, StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            If isConnected Then
                isRecordsetOpen = mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & tablePrefix & "tblDomainSummaryHostsList] where 1=2")
            End If
        End If
        If isConnected Then
            ' The delete runs even when the recordset failed to open, which then leaves the domain
            ' with no stored hosts.
            connection.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & tablePrefix & "tblDomainSummaryHostsList] where [Domain Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(domainName), , adExecuteNoRecords)
            If isRecordsetOpen Then
                ' Consumes the collection: each host is written, then removed at index 1
                ' (Collection is 1-based). The caller's hostNames is therefore empty afterwards.
                Do While hostNames.Count <> 0
                    recordset.AddNew()
                    recordset("Domain Name") = domainName
                    recordset("Host Name") = hostNames(1)
                    recordset.Update()
                    hostNames.Remove(1)
                Loop
                ' The close helpers are chosen to match how each back end opened the recordset and
                ' connection.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(recordset, True)
                Else
                    ReportHelpers.CloseRecordsetEx(recordset)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(connection)
            Else
                ReportHelpers.CloseDBConnectionEx(connection)
            End If
        End If
    End Sub

#End Region
End Class
End Namespace
