' Builds the host and domain selection step for report scheduling: it records which hosts apply to
' which report tabs in a temporary schedule database and sets up the enterprise tree when the form
' opens. The Load handler runs first. It picks the description text, the tree style and the stored
' host input option for the report. The Activated handler then fills the tree once, either from
' the network or from a saved scan profile. The two rebuild routines take a reports tree and a
' hosts tree and, for each report tab, replace that tab's tblSchedules rows with one row per
' usable host. The checked-node helpers tell whether anything in the enterprise tree counts as
' selected.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Friend Class EnterpriseSelectionForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rewrites the TempScheduleInfo schedule rows for every node in reportsTree. Each tab's old
    ''' rows are deleted and one row is added per host in hostsTree. The trees are late-bound
    ''' Objects, so Nodes, Name and Text are resolved at run time. The Short counters limit each
    ''' tree to 32,767 nodes before the loop overflows. If the connection fails, or the back end is
    ''' neither Access nor SQL Server, nothing is written.
    ''' </summary>
    Private Sub RebuildScheduleRows(ByRef reportsTree As Object, ByRef hostsTree As Object, ByRef isHostInput As Boolean, ByRef hostInputOption As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum, Optional ByVal profileName As String = "", Optional ByVal listType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
        Dim reportIndex As Short
        Dim hostIndex As Short
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        Dim isConnected As Boolean = False
        Dim isRecordsetOpen As Boolean = False
        Dim tabName As String
        Dim sourceName As String
        Dim tablePrefix As String = String.Empty
        ' Uses the form's own tvwApplyToReports, not the reportsTree parameter, to decide once
        ' whether the "Domains-Trust" tab may be rebuilt.
        Dim allowTrustTab As Boolean = ValidateTrustNodes(tvwApplyToReports, gobjReportInfo.IsDomainReport)
        Dim processTab As Boolean
        ' On SQL Server the tables live in a shared database, so a resource prefix goes in front
        ' of the table name. On Access the prefix stays empty.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            connection = CreateObject("ADODB.Connection")
            isConnected = OpenConnection(connection, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            isConnected = OpenDBConnectionEx(connection, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If isConnected Then
            For reportIndex = 0 To reportsTree.Nodes.Count - 1
                tabName = reportsTree.Nodes(reportIndex).Name
                processTab = True
                ' For the trust tab, processTab is false when trust nodes are not allowed. Its
                ' existing rows are then kept, and no new rows are added to it.
                If tabName = "Domains-Trust" Then
                    processTab = allowTrustTab
                End If
                If processTab Then
                    ' Deleting first makes the rebuild replace the tab's host list instead of
                    ' appending duplicates to it.
                    connection.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & tablePrefix & "tblSchedules] where [STab] = " & Quotes(tabName), , adExecuteNoRecords)
                End If
                ' This runs for every tab, including a trust tab that was skipped, so the host
                ' input option is saved even when no rows change.
                Call SaveReportHostInputOption(tabName, vbNullString, True, hostInputOption, profileName, listType)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    recordset = CreateObject("ADODB.Recordset")
                    ' The "where 1=2" filter returns no rows. It gives an empty, updatable
                    ' recordset that carries the table's columns, ready for AddNew.
                    isRecordsetOpen = OpenRecordSet(recordset, "Select * from tblSchedules where 1=2", connection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    isRecordsetOpen = mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & tablePrefix & "tblSchedules] where 1=2")
                End If
                If isRecordsetOpen Then
                    For hostIndex = 0 To hostsTree.Nodes.Count - 1
                        ' Host node names without a backslash use the node's display text. Names
                        ' with one use the part between the first character and the backslash. For
                        ' example, "#SRV1\Data" gives "SRV1", because Mid starts at position 2 and
                        ' takes InStr-2 = 4 characters.
                        If InStr(hostsTree.Nodes(hostIndex).Name, "\") = 0 Then
                            sourceName = hostsTree.Nodes(hostIndex).Text
                        Else
                            sourceName = Mid(hostsTree.Nodes(hostIndex).Name, 2, InStr(hostsTree.Nodes(hostIndex).Name, "\") - 2)
                        End If
                        ' Skips empty names and the tree's placeholder entry, compared without
                        ' regard to case, so the placeholder never becomes a schedule row.
                        If processTab AndAlso (ISEmpty(sourceName) = False And sourceName.ToLower <> "No Servers/Workstations found".ToLower) Then
                            recordset.AddNew()
                            If isHostInput Then
                                recordset("Src Name") = sourceName
                                ' RLevel is the tab name up to its first hyphen. For example,
                                ' "Domains-Trust" gives "Domains".
                                recordset("RLevel") = Mid(tabName, 1, InStr(tabName, "-") - 1)
                                recordset("STab") = tabName
                                recordset("Host Input Option") = hostInputOption
                            Else
                                recordset("Src Name") = sourceName
                                ' Outside host-input mode every row gets the fixed level "Reports"
                                ' and the option "Selected", and the Host Input Option column
                                ' stays unset.
                                recordset("RLevel") = "Reports"
                                recordset("STab") = tabName
                                recordset("Option") = "Selected"
                            End If
                            recordset.Update()
                        End If
                    Next hostIndex
                    ' A recordset is opened and closed once per tab. Each back end must be closed
                    ' with its own helper.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(recordset, True)
                    Else
                        CloseRecordsetEx(recordset)
                    End If
                End If
            Next
            ' The connection stays open across all tabs and is closed with the helper that matches
            ' how it was opened.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(connection)
            Else
                CloseDBConnectionEx(connection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like RebuildScheduleRows, but with no trust-tab filter: every tab's rows are deleted
    ''' and rebuilt. The full host node name, backslash part included, is stored as the source name
    ''' instead of a trimmed prefix or the node text.
    ''' </summary>
    Private Sub RebuildScheduleRowsAlt(ByRef reportsTree As Object, ByRef hostsTree As Object, ByRef isHostInput As Boolean, ByRef hostInputOption As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum, Optional ByVal profileName As String = "", Optional ByVal listType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
        Dim reportIndex As Short
        Dim hostIndex As Short
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        Dim isConnected As Boolean = False
        Dim isRecordsetOpen As Boolean = False
        Dim shareName As String
        Dim hostName As String
        Dim tabName As String
        Dim tablePrefix As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            connection = CreateObject("ADODB.Connection")
            isConnected = OpenConnection(connection, GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            isConnected = OpenDBConnectionEx(connection, GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            tablePrefix = GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If isConnected Then
            For reportIndex = 0 To reportsTree.Nodes.Count - 1
                tabName = reportsTree.Nodes(reportIndex).Name
                ' Every tab is cleared here, "Domains-Trust" included, without any check of
                ' ValidateTrustNodes.
                connection.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & tablePrefix & "tblSchedules] where [STab] = " & Quotes(tabName), , adExecuteNoRecords)
                Call SaveReportHostInputOption(tabName, vbNullString, True, hostInputOption, profileName, listType)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    recordset = CreateObject("ADODB.Recordset")
                    isRecordsetOpen = OpenRecordSet(recordset, "Select * from tblSchedules where 1=2", connection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    isRecordsetOpen = mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & tablePrefix & "tblSchedules] where 1=2")
                End If
                If isRecordsetOpen Then
                    For hostIndex = 0 To hostsTree.Nodes.Count - 1
                        shareName = vbNullString
                        ' Src Name is set from the raw node Name. For example, "#SRV1\Data" is
                        ' written whole, where the other rebuild would write "SRV1".
                        hostName = hostsTree.Nodes(hostIndex).Name
                        shareName = Mid(hostName, InStr(hostName, "\") + 1)
                        ' As in the other rebuild, empty names and the placeholder entry add no
                        ' row.
                        If ISEmpty(hostName) = False And hostName.ToLower <> "No Servers/Workstations found".ToLower Then
                            recordset.AddNew()
                            If isHostInput Then
                                recordset("Src Name") = hostName
                                recordset("RLevel") = Mid(tabName, 1, InStr(tabName, "-") - 1)
                                recordset("STab") = tabName
                                recordset("Host Input Option") = hostInputOption
                            Else
                                recordset("Src Name") = hostName
                                recordset("RLevel") = "Reports"
                                recordset("STab") = tabName
                                recordset("Option") = "Selected"
                            End If
                            recordset.Update()
                        End If
                    Next hostIndex
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(recordset, True)
                    Else
                        CloseRecordsetEx(recordset)
                    End If
                End If
            Next
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(connection)
            Else
                CloseDBConnectionEx(connection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The answer depends on the selection mode. In locked mode the whole enterprise tree is
    ''' searched. Otherwise it is true only when _checkedCount is exactly 1, so a count of 0 or 2
    ''' returns False.
    ''' </summary>
    Private Function AnyEnterpriseNodeChecked() As Boolean

        Dim isChecked As Boolean = False
        Dim node As System.Windows.Forms.TreeNode

        ' A node counts as selected if its check box is ticked or if its image is "checked1". Both
        ' are tested because the tree may show selection either way, depending on whether
        ' CheckBoxes is on.
        If _isSelectionLocked Then
            For Each node In tvwEnterprise.Nodes
                If node.Checked = True Then
                    isChecked = True
                    Exit For
                End If
                If node.ImageKey = "checked1" Then
                    isChecked = True
                    Exit For
                End If
                FindCheckedNode(node, isChecked)
                If isChecked Then Exit For
            Next
        Else
            ' Only a count of exactly one is accepted here. Counts above one fall through as not
            ' checked.
            If _checkedCount = 1 Then
                isChecked = True
            End If
        End If
        AnyEnterpriseNodeChecked = isChecked
    End Function

    ''' <summary>
    ''' Searches depth-first. It tests the node itself, then each child in turn, and stops unwinding
    ''' as soon as isChecked becomes True. Callers should pass isChecked as False to get a
    ''' meaningful search.
    ''' </summary>
    Private Sub FindCheckedNode(ByVal parentNode As System.Windows.Forms.TreeNode, ByRef isChecked As Boolean)

        Dim childNode As System.Windows.Forms.TreeNode

        If parentNode.Checked = True Then
            isChecked = True
            Exit Sub
        End If
        If parentNode.ImageKey = "checked1" Then
            isChecked = True
            Exit Sub
        End If
        For Each childNode In parentNode.Nodes
            FindCheckedNode(childNode, isChecked)
            If isChecked Then Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' Activated fires each time the form regains focus. The _isActivated guard keeps the slow tree
    ''' loading to the first activation only. The cleanup at LockEnd runs on every activation.
    ''' </summary>
    Private Sub OnFormActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        On Error GoTo errHandler

        If _isActivated = False Then

            _isActivated = True

            ' Repaints the form before the long domain and server loading, so it does not show
            ' half-drawn in the meantime.
            Refresh()
            MainForm.msg.Text = "Loading available domains..."

            _allowDomainSelection = gobjReportInfo.AllowDomainSelection

            ' A maximum server selection of -1 turns on locked mode. AnyEnterpriseNodeChecked then
            ' searches the tree instead of trusting _checkedCount.
            _isSelectionLocked = (gobjReportInfo.MaximumServerSelection = -1)
            optScanOption0.Checked = True
            ' A domain report lists the program's domains (NTFSSAMain.lst), with check boxes, after
            ' the file servers.
            If gobjReportInfo.IsDomainReport Then tvwEnterprise.CheckBoxes = True
            ' File servers are added first. For domain reports the domain list is appended after
            ' them, so domains come after the servers in the tree.
            FillFileServerIntoTreeview(tvwEnterprise, False)
            If gobjReportInfo.IsDomainReport Then RefreshDomainTree(Me, EventArgs.Empty)
            If _isSelectionLocked Then
                tvwEnterprise.HideSelection = True
            Else
                tvwEnterprise.HideSelection = False
            End If
            MainForm.msg.Text = ""
            Dim ReportName As String
            If gobjReportInfo.IsSearchReport = False Then
                ' Takes the text after the first "|". For example, "Std|Share Permissions" gives
                ' "Share Permissions". With no "|", InStr returns 0 and Mid starting at 1 keeps
                ' the whole name.
                ReportName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
            Else
                ReportName = gobjReportInfo.TempReportName
            End If
            LoadSavedProfiles(cboScanProfiles)
            ' _hostInputOption was set by the Load handler, which runs before the first Activated.
            ' It decides whether the saved hosts come from the schedule data or from a scan
            ' profile.
            If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                If gobjReportInfo.IsDomainReport Then
                    MainForm.msg.Text = "Loading selected domains..."
                    LoadScheduleNodes(tvwEnterprise, ReportName, gobjReportInfo.IsStandardReport)
                Else
                    If gobjReportInfo.IsSearchReport Then
                        MainForm.msg.Text = "Loading selected servers..."
                        CheckHostsFromTask(tvwEnterprise, gobjReportInfo.TempReportName)
                    Else
                        MainForm.msg.Text = "Loading selected servers..."
                        ' For non-domain permission reports, no saved host selection is restored
                        ' from the schedule.
                        If Not gobjReportInfo.IsPermissionsReport Then
                            LoadScheduleNodes(tvwEnterprise, ReportName, gobjReportInfo.IsStandardReport)
                        End If
                    End If
                End If

            ElseIf _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                ' _currentProfileName was set during Load, alongside _hostInputOption.
                LoadSelectedScanProfile(_currentProfileName, cboScanProfiles)
            End If
            MainForm.msg.Text = ""

            ' Scrolls back to the first node only when the tree has more than one node.
            If tvwEnterprise.Nodes.Count > 1 Then tvwEnterprise.Nodes(0).EnsureVisible()
        End If
' Reached on normal exit and, through Resume, after any error. It releases any window-update lock
' and restores the default cursor in both cases.
LockEnd:
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
errHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterprise", "Form_Activate")
        Resume LockEnd

    End Sub

    ''' <summary>
    ''' Runs on Load, before the first Activated. It resets the one-time flags and fits the
    ''' description and tree style to the report's host selection type. It also reads the stored
    ''' host input option that the activation handler will act on.
    ''' </summary>
    Private Sub InitializeScanOptions(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        _isActivated = False
        _applyToPending = False
        _hasCheckedNodes = False
        ' Check boxes are turned on only for shared-folder selection. The user-and-group mode
        ' shows the main form's 16-pixel image list instead.
        If gobjReportInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection Then
            Me.lblDescription.Text = "Select one or more domains. Click on the Apply to Reports button in order to apply the same list of domains for all the selected Reports."
            tvwEnterprise.CheckBoxes = False
            tvwEnterprise.ImageList = Nothing
        ElseIf gobjReportInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection Then
            Me.lblDescription.Text = "Select a server to view available users and groups."
            tvwEnterprise.CheckBoxes = False
            tvwEnterprise.ImageList = MainForm.img16by16
        ElseIf gobjReportInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection Then
            Me.lblDescription.Text = ServerSelectionHint
            tvwEnterprise.CheckBoxes = True
            tvwEnterprise.ImageList = Nothing
        End If

        ' The domain-scan hint is appended only when the report is both a domain report and a
        ' standard report.
        If (gobjReportInfo.IsDomainReport And gobjReportInfo.IsStandardReport) Then
            Me.lblDescription.Text = Me.lblDescription.Text + " To generate the report for all servers in a domain, select the domain, or select a set of servers to restrict the domain scan. Or you may select a Scan Profile."
        End If
        If gobjReportInfo.EnableApplyToOption Then
            ' Apply To is enabled only when applying is allowed and the reports tree holds more
            ' than one node, so there is another report to copy the host list to.
            If gobjReportInfo.ReportsTreeview.Nodes.Count > 1 Then
                Me.cmdApplyTo.Enabled = True
            Else
                Me.cmdApplyTo.Enabled = False
            End If
        Else
            Me.cmdApplyTo.Enabled = False
        End If
        ApplyReportModeLayout(gobjReportInfo.IsDomainReport, gobjReportInfo.IsStandardReport, gobjReportInfo.IsPermissionsReport)
        Dim ReportName As String
        If gobjReportInfo.IsSearchReport = False Then
            ReportName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
        Else
            ReportName = gobjReportInfo.TempReportName
        End If

        If gobjReportInfo.OperationMode = False Then
            ' Permission-mode operations read the option through their own lookup. Both lookups
            ' receive _currentProfileName and _hostInputSubtype along with the report name.
            _hostInputOption = CInt(GetReportHostInputOption(ReportName, String.Empty, True, _currentProfileName, _hostInputSubtype))
        Else
            _hostInputOption = CInt(GetPermissionReportHostInputOption(ReportName, _currentProfileName, _hostInputSubtype))
        End If
        ' Any option other than "from network", including the scan-profile option, selects the
        ' second radio button. The Activated handler later sets optScanOption0 again before
        ' loading.
        If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
            optScanOption0.Checked = True
        Else
            optScanOption1.Checked = True
        End If
        ' The add strip is shown only when the enumeration mode is 1 and the network option is
        ' selected. In every other case it is hidden.
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = 1 And optScanOption0.Checked = True Then
            addstrip.Visible = True
        Else
            addstrip.Visible = False
        End If

    End Sub

End Class
End Namespace
