' Writes the hosts picked in a pair of tree views into the tblSchedules table of the temporary
' schedule database, and handles the form's load, activation, close and scan-option events. Both
' writers pick the connection, recordset and close helpers by the back-end setting, Access or SQL
' Server, and use matching helpers to open and close. For each category node they first delete
' that category's rows, then append one row per host node. A recursive search reports whether any
' tree node carries the "Shares" image. Several flags, above all _isActivated, are reset on load
' and read by the activation and scan-option handlers.
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmCompareShares


    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Set to False on each load.
    ''' </summary>
    Private mThreadsInitiated As Boolean

    ''' <summary>
    ''' For every category node in cTV, replaces that category's tblSchedules rows with one row per
    ''' host node in sTV; the trusted-domain category is written only when CheckTrustedDomains
    ''' reports it as visible. An error stops the remaining categories, but rows already updated
    ''' stay in the table.
    ''' </summary>
    Private Sub AddHostsForDomainReportsInDB(ByRef cTV As Object, ByRef sTV As Object, ByRef AddOnNoHost As Boolean, ByRef inputOption As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum, Optional ByVal reportType As String = "", Optional ByVal reportSubType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
        Dim tempRecordSet As Object = Nothing
        Dim tempDb As Object = Nothing

        Dim isConnected As Boolean = False

        Dim tableResName As String = String.Empty
        Try
            Dim domainTrustVisible As Boolean
            ' Checked once, before the loop, and applied only to the "Domains-Trust" category.
            domainTrustVisible = Me.CheckTrustedDomains(Me.tvwApplyToReports, gobjReportInfo.IsDomainReport)
            ' If the back end is neither Access nor SQL Server, isConnected stays False and
            ' nothing is written.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                tempDb = CreateObject("ADODB.Connection")
                isConnected = NtfsSecurityReports.ReportHelpers.OpenConnection(tempDb, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"))
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                isConnected = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(tempDb, NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                ' The resource prefix is only set for SQL Server; for Access it stays empty.
                tableResName = NtfsSecurityReports.StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If

            If isConnected Then

                Dim nodeIndex As Short
                For nodeIndex = 0 To cTV.Nodes.Count - 1
                    Dim subCategoryName As String
                    subCategoryName = cTV.Nodes(nodeIndex).Name

                    Dim addSchedule As Boolean
                    addSchedule = True
                    If subCategoryName = "Domains-Trust" Then
                        addSchedule = domainTrustVisible
                    End If
                    If addSchedule Then
                        ' Deleting first makes a repeat call replace the category's rows instead
                        ' of adding duplicates. A skipped Domains-Trust category keeps its old
                        ' rows.
                        tempDb.Execute("Delete from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & tableResName & "tblSchedules] where [STab] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(subCategoryName), , adExecuteNoRecords)
                    End If
                    Dim noOption As String = Nothing
                    Dim TVSelected As Boolean = True
                    ' Runs for every category, including a Domains-Trust category whose rows are
                    ' not rewritten.
                    NtfsSecurityReports.ReportHelpers.SaveReportHostInputOption(subCategoryName, noOption, TVSelected, inputOption, reportType, reportSubType)

                    Dim isOpenedRecSet As Boolean = False
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        tempRecordSet = CreateObject("ADODB.Recordset")

                        ' The condition 1=2 returns no rows, so the recordset only supplies the
                        ' table's columns for AddNew.
                        isOpenedRecSet = NtfsSecurityReports.ReportHelpers.OpenRecordSet(tempRecordSet, "Select * from tblSchedules where 1=2", tempDb, _
                            NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockOptimistic)
                    ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        isOpenedRecSet = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(tempDb, tempRecordSet, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & tableResName & "tblSchedules] where 1=2")

                    End If
                    If isOpenedRecSet Then

                        Dim cTVindex As Short
                        For cTVindex = 0 To sTV.Nodes.Count - 1

                            Dim cTVMember As String
                            ' Without a backslash the node's Text is used; with one, the
                            ' characters from the second up to the first backslash. Example: Name
                            ' "XHOST\data" has its backslash at 6, so Mid(Name, 2, 4) gives
                            ' "HOST".
                            If InStr(sTV.Nodes(cTVindex).Name, "\") = 0 Then
                                cTVMember = sTV.Nodes(cTVindex).Text
                            Else
                                cTVMember = Mid(sTV.Nodes(cTVindex).Name, 2, InStr(sTV.Nodes(cTVindex).Name, "\") - 2)
                            End If

                            If addSchedule Then

                                ' Skips empty host names and the placeholder entry, compared
                                ' case-insensitively.
                                If (Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(cTVMember)) And Not (cTVMember.ToLower = "No Servers/Workstations found".ToLower) Then
                                    tempRecordSet.AddNew()
                                    If AddOnNoHost = True Then
                                        tempRecordSet("Src Name") = cTVMember
                                        ' RLevel is the category name before its first hyphen:
                                        ' "Domains-Trust" has the hyphen at 8, so Mid(..., 1, 7)
                                        ' gives "Domains". With no hyphen the length is -1, Mid
                                        ' raises an error, and the Catch block handles it.
                                        tempRecordSet("RLevel") = Mid(subCategoryName, 1, InStr(subCategoryName, "-") - 1)
                                        tempRecordSet("STab") = subCategoryName
                                        tempRecordSet("Host Input Option") = inputOption

                                    Else
                                        ' Without AddOnNoHost the row gets the fixed level
                                        ' "Reports" and Option "Selected" in place of the input
                                        ' option.
                                        tempRecordSet("Src Name") = cTVMember
                                        tempRecordSet("RLevel") = "Reports"
                                        tempRecordSet("STab") = subCategoryName
                                        tempRecordSet("Option") = "Selected"

                                    End If
                                    tempRecordSet.Update()

                                End If
                            End If

                        Next

                        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            Call NtfsSecurityReports.ReportHelpers.CloseRecordset(tempRecordSet, True)
                        Else
                            NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(tempRecordSet)
                        End If
                        ' Clearing the variable keeps the Catch block from closing this recordset
                        ' a second time.
                        tempRecordSet = Nothing

                    End If

                Next

                ' The connection is shared by all categories and closed once, after the last one.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseConnection(tempDb)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(tempDb)
                End If

            End If

        Catch ex As Exception
            ' Logs the error, then closes whichever of the recordset and connection is still open,
            ' with the helpers for the current back end.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AddHostsForDomainReportsInDB")
            If tempRecordSet IsNot Nothing Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call NtfsSecurityReports.ReportHelpers.CloseRecordset(tempRecordSet, True)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(tempRecordSet)
                End If
            End If
            If isConnected Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseConnection(tempDb)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(tempDb)
                End If
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Does the same work as AddHostsForDomainReportsInDB, with three differences: no category is
    ''' skipped, each row stores the host node's full Name, and a null host is passed when the input
    ''' option is saved.
    ''' </summary>
    Private Sub AddHostsForServerReportsInDB(ByRef cTV As Object, ByRef sTV As Object, ByRef AddOnNoHost As Boolean, ByRef inputOption As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum, Optional ByVal reportType As String = "", Optional ByVal reportSubType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
        Dim tempRecordSet As Object = Nothing
        Dim tempDb As Object = Nothing

        Dim isConnected As Boolean = False

        Dim tableResName As String = String.Empty
        Try
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                tempDb = CreateObject("ADODB.Connection")
                isConnected = NtfsSecurityReports.ReportHelpers.OpenConnection(tempDb, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"))
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                isConnected = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(tempDb, NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                tableResName = NtfsSecurityReports.StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If

            If isConnected Then
                Dim nodeIndex As Short
                For nodeIndex = 0 To cTV.Nodes.Count - 1
                    Dim subCategoryName As String
                    Dim host As String = Nothing
                    subCategoryName = cTV.Nodes(nodeIndex).Name
                    ' Every category's old rows are deleted before the new ones are added.
                    tempDb.Execute("Delete from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & tableResName & "tblSchedules] where [STab] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(subCategoryName), , adExecuteNoRecords)

                    NtfsSecurityReports.ReportHelpers.SaveReportHostInputOption(subCategoryName, host, True, inputOption, reportType, reportSubType)

                    Dim isOpenedRecSet As Boolean = False
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        tempRecordSet = CreateObject("ADODB.Recordset")

                        isOpenedRecSet = NtfsSecurityReports.ReportHelpers.OpenRecordSet(tempRecordSet, "Select * from tblSchedules where 1=2", tempDb, _
                            NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockOptimistic)
                    ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                        ' The condition 1=2 gives an empty recordset that only supplies the
                        ' columns for AddNew.
                        isOpenedRecSet = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(tempDb, tempRecordSet, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & tableResName & "tblSchedules] where 1=2")

                    End If
                    If isOpenedRecSet Then

                        Dim cTVindex As Short
                        For cTVindex = 0 To sTV.Nodes.Count - 1
                            Dim cTVMember1 As String
                            Dim cTVMember As String
                            cTVMember1 = Nothing
                            cTVMember = sTV.Nodes(cTVindex).Name
                            ' Keeps the text after the first backslash: "HOST\data" gives "data".
                            ' With no backslash InStr returns 0, so the whole name is kept. The
                            ' rows below store cTVMember, not this value.
                            cTVMember1 = Mid(cTVMember, InStr(cTVMember, "\") + 1)
                            ' Empty names and the placeholder entry are skipped, compared
                            ' case-insensitively.
                            If (Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(cTVMember)) And Not (cTVMember.ToLower = "No Servers/Workstations found".ToLower) Then
                                tempRecordSet.AddNew()
                                If AddOnNoHost = True Then
                                    tempRecordSet("Src Name") = cTVMember
                                    ' RLevel is the category name up to its first hyphen. A name
                                    ' without a hyphen makes Mid fail, and the Catch block logs
                                    ' it.
                                    tempRecordSet("RLevel") = Mid(subCategoryName, 1, InStr(subCategoryName, "-") - 1)
                                    tempRecordSet("STab") = subCategoryName
                                    tempRecordSet("Host Input Option") = inputOption
                                Else
                                    tempRecordSet("Src Name") = cTVMember
                                    tempRecordSet("RLevel") = "Reports"
                                    tempRecordSet("STab") = subCategoryName
                                    tempRecordSet("Option") = "Selected"
                                End If
                                tempRecordSet.Update()
                            End If
                        Next
                        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            Call NtfsSecurityReports.ReportHelpers.CloseRecordset(tempRecordSet, True)
                        Else
                            NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(tempRecordSet)
                        End If
                        ' Cleared so the Catch block does not close this recordset again.
                        tempRecordSet = Nothing


                    End If
                Next
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseConnection(tempDb)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(tempDb)
                End If

            End If

        Catch ex As Exception
            ' Logs the error and closes whatever the loop left open; later categories are not
            ' processed.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AddHostsForServerReportsInDB")
            If tempRecordSet IsNot Nothing Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call NtfsSecurityReports.ReportHelpers.CloseRecordset(tempRecordSet, True)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(tempRecordSet)
                End If
            End If
            If isConnected Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseConnection(tempDb)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(tempDb)
                End If
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Depth-first search over all root nodes and their descendants. It returns True as soon as any
    ''' node has ImageKey "Shares", and False for an empty tree.
    ''' </summary>
    Private Function HasSharesNode(ByRef treeView As System.Windows.Forms.TreeView) As Boolean
        Dim node As System.Windows.Forms.TreeNode
        Dim nodeValue As String

        Dim found As Boolean
        For Each node In treeView.Nodes
            nodeValue = CType(node.Tag, String)
            If node.ImageKey = "Shares" Then
                found = True
                Exit For
            Else
                ' MarkSharesNode checks this root again, then searches its subtree.
                MarkSharesNode(node, found)
                If found Then Exit For
            End If
        Next
        HasSharesNode = found
    End Function


    ''' <summary>
    ''' Sets the shared ByRef flag at the first matching node. Each level exits its loop once the
    ''' flag is set, so the search stops without visiting the rest of the tree.
    ''' </summary>
    Private Sub MarkSharesNode(ByVal theParentNode As System.Windows.Forms.TreeNode, ByRef found As Boolean)
        Dim theChildNode As System.Windows.Forms.TreeNode
        Dim theChildNodeValue As String

        theChildNodeValue = CType(theParentNode.Tag, String)
        If theParentNode.ImageKey = "Shares" Then
            found = True
            Exit Sub
        End If

        For Each theChildNode In theParentNode.Nodes
            MarkSharesNode(theChildNode, found)
            If found Then
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Refreshes only on the first activation after a load. Later activations exit early and skip
    ''' the cleanup below.
    ''' </summary>
    Private Sub FormActivated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated

        On Error GoTo ExitFun

        If Me._isActivated Then
            Exit Sub
        Else
            If Not Me._isActivated Then
                Me._isActivated = True
                Me.Refresh()
            End If
        End If
ExitFunReturn:
        ' The first activation and the error path both come here to reset window drawing and the
        ' cursor.
        NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
        Exit Sub
ExitFun:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "Form_Activate")
        ' Sends the error path through the same cleanup as a normal first activation.
        Resume ExitFunReturn
    End Sub

    ''' <summary>
    ''' Resets the state flags before ShowNetworkShares runs, so activation and the scan-option
    ''' handler start from a fresh state.
    ''' </summary>
    Private Sub FormLoad(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Me._isActivated = False
        mThreadsInitiated = False
        Me._hostNodeSelected = False
        Me._isCancelled = False

        Me._hasPendingChanges = False

        ShowNetworkShares(eventSender, eventArgs)
    End Sub

    Private Sub HandleFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Drops the report info's reference to the reports tree once the form is gone.
        Me.gobjReportInfo.ReportsTreeview = Nothing
    End Sub

    ''' <summary>
    ''' Fires for both radio buttons, whether they are checked or unchecked. Only the checked one
    ''' updates the controls; the addstrip check below runs every time.
    ''' </summary>
    Private Sub ScanOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optScanOption0.CheckedChanged, optScanOption1.CheckedChanged

        If eventSender.Checked Then
            ' The option is identified by the sender's TabIndex. Only a TabIndex of 2 enables the
            ' profile controls.
            Dim index As Short = eventSender.TabIndex
            tvwEnterprise.Enabled = (index = 0)
            ' This overrides the line above, so the enterprise tree stays enabled for every
            ' option.
            tvwEnterprise.Enabled = True

            cboScanProfiles.Enabled = (index = 2)
            cmdNewProfile.Enabled = (index = 2)
            cmdEditProfile.Enabled = (index = 2)

            If index = 2 Then
                _currentProfile = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile
            Else
                ' For any index other than 2, the index itself is stored as the host input option.
                _currentProfile = index
            End If

            ' Focus is moved only after the first activation, so events raised while the form
            ' loads do not move focus.
            If Me._isActivated Then
                If index = 0 Then
                    If tvwEnterprise.Enabled Then tvwEnterprise.Focus()
                ElseIf index = 2 Then
                    If cboScanProfiles.Enabled Then cboScanProfiles.Focus()
                End If
            End If

            EnableOKButton()

        End If

        ' The strip is shown only when EnumerationMode is 1 and the first option is checked.
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = 1 And optScanOption0.Checked = True Then
            addstrip.Visible = True
        Else
            addstrip.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Marks the form busy and drops any pending check-state change when a tree node is selected.
    ''' </summary>
    Private Sub TreeViewSelected(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs)
        _isBusy = True
        _isCheckChangePending = False
    End Sub

End Class
End Namespace
