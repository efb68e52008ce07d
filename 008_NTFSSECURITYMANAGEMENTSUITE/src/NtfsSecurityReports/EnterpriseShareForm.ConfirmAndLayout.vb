' Handles the OK button of the enterprise-with-shares selection dialog. It checks that a usable
' selection exists and makes sure the report list tree holds at least one report node. It then
' passes the chosen hosts or scan profile to a save routine picked by report kind, host input
' option and back-end database. The host input option field, the shared gobjReportInfo object and
' the scan profile combo together decide the path, and the node Names in tvwApplyToReports serve
' as report keys for the save calls. A failed check shows a message and leaves the dialog open;
' success sets DialogResult to OK and closes it.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon.mGlob

Namespace NtfsSecurityReports
Partial Friend Class frmEnterpriseWithShares
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every early Exit Sub leaves the dialog open with DialogResult unchanged, so the user can
    ''' correct the selection. Only reaching the end sets OK and closes the form. An exception is
    ''' logged from Err and also leaves the dialog open.
    ''' </summary>
    Private Sub OkClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' GetScanProfileType fills this before any use, and it is then passed on to the save
            ' routines; the network paths pass spTypeUnknown instead.
            Dim profileType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum
            If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                ' IIf picks the enterprise tree on the first tab and the report tree on any other
                ' tab. Both of its arguments are evaluated and the result is Object, so the helper
                ' receives the tree late-bound.
                If HasCheckedNodeWithTag(IIf(MainTabs.SelectedIndex = 0, tvwEnterprise, ReportTreeView)) = False Then
                    If gobjReportInfo.AllowDomainSelection Then
                        MsgBox("Select Shares ", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        Exit Sub
                    Else
                        MsgBox("Select Shares", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        Exit Sub
                    End If
                End If
            End If

            Dim profileName As String
            If GB_FullVersion = False Then

                If gobjReportInfo.IsPermissionsReport = False Then
                    If Not _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                        If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                            If cboScanProfiles.Items.Count > 0 Then
                                If cboScanProfiles.SelectedIndex > -1 Then
                                    If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                        profileName = GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                        If gobjReportInfo.AllowDomainSelection = False Then
                            If tvwEnterprise.SelectedNode IsNot Nothing Then
                                GoTo AddReportNode
                            End If
                        End If
                    ElseIf _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                        If cboScanProfiles.Items.Count > 0 Then
                            If cboScanProfiles.SelectedIndex > -1 Then
                                If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                    profileName = GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
AddReportNode:
            ' The tree is seeded only when it is empty, so report nodes already in it are kept.
            ' For a name such as "Class|Report", InStr gives 6, the node text becomes "Class" and
            ' the node Name, which is the report key, becomes "Report". InStr returns 0 when there
            ' is no bar, and If treats that as False.
            If tvwApplyToReports.Nodes.Count = 0 Then
                If VB.InStr(gobjReportInfo.ReportName, "|") Then
                    Dim reportClassName = VB.Mid(gobjReportInfo.ReportName, 1, VB.InStr(gobjReportInfo.ReportName, "|") - 1)
                    Dim reportName = VB.Mid(gobjReportInfo.ReportName, VB.InStr(gobjReportInfo.ReportName, "|") + 1)
                    tvwApplyToReports.Nodes.Add(reportName, reportClassName)
                Else
                    ' Without a bar the whole report name is both the node's Name, which is read
                    ' later as the report key, and its text.
                    tvwApplyToReports.Nodes.Add(gobjReportInfo.ReportName, gobjReportInfo.ReportName)
                End If
            End If

            If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

                If HasCheckedNodeWithTag(IIf(MainTabs.SelectedIndex = 0, tvwEnterprise, ReportTreeView)) = False Then
                    If gobjReportInfo.AllowDomainSelection Then
                        MsgBox("Select a domain/server", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        Exit Sub
                    Else
                        MsgBox("Select a server", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        Exit Sub
                    End If
                End If

                ' This runs only for network input, after the checked-node test and before the
                ' save routines below, which read tvwSelected.
                RefreshSelectedTree(IIf(MainTabs.SelectedIndex = 0, tvwEnterprise, ReportTreeView), gobjReportInfo.IsStandardReport)
            End If

            ' Domain reports send network input through the trust check and SaveScheduleRecords.
            ' They send profile input through target validation and the back-end specific apply
            ' routines.
            If gobjReportInfo.IsDomainReport Then

                If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                    ' A False result from the trust check stops here before anything is saved. The
                    ' network path passes an empty profile name and spTypeUnknown because no
                    ' profile is involved.
                    If CheckTrustWarning(tvwApplyToReports, gobjReportInfo.IsDomainReport) = False Then Exit Sub
                    SaveScheduleRecords(tvwApplyToReports, tvwSelected, gobjReportInfo.IsStandardReport, _hostInputOption, "", NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
                ElseIf _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                    ' Targets are validated before the profile is read, and a False result leaves
                    ' the dialog open.
                    If ValidateScanProfileTargets(tvwApplyToReports, gobjReportInfo.IsDomainReport) = False Then Exit Sub
                    ' If the combo is empty, nothing is selected, or the item data is -1, the save
                    ' is skipped without a message and the dialog still closes with OK.
                    If cboScanProfiles.Items.Count > 0 Then
                        If cboScanProfiles.SelectedIndex > -1 Then
                            If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                profileName = GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                                ' Without a profile type the profile is not applied and the dialog
                                ' stays open.
                                If ReportHelpers.GetScanProfileType(profileName, profileType) = False Then
                                    MsgBox("Unable to retrive profile type for " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(profileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                    Exit Sub
                                End If

                                ' The back-end database picks the apply routine. For any other
                                ' back-end neither routine runs, yet the dialog still closes with
                                ' OK.
                                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                                    ApplyScanProfileToSelectedReports(tvwApplyToReports, _hostInputOption, profileName, profileType)
                                ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                                    ApplyScanProfileToSelectedReports2(tvwApplyToReports, _hostInputOption, profileName, profileType)
                                End If

                            End If
                        End If
                    End If
                End If

            Else
                ' Non-permissions reports use the schedule-record and apply paths, while
                ' permissions reports save host lists against the report instead.
                If gobjReportInfo.IsPermissionsReport = False Then
                    If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                        ' Non-domain reports with network input save from the selected nodes
                        ' through SaveScheduleRecordsFromNodes instead of SaveScheduleRecords.
                        SaveScheduleRecordsFromNodes(tvwApplyToReports, tvwSelected, gobjReportInfo.IsStandardReport, _hostInputOption, "", NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
                    ElseIf _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                        If cboScanProfiles.Items.Count > 0 Then
                            If cboScanProfiles.SelectedIndex > -1 Then
                                If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                    profileName = GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                                    If ReportHelpers.GetScanProfileType(profileName, profileType) = False Then
                                        MsgBox("Unable to retrive profile type for " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(profileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                        Exit Sub
                                    End If

                                    If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                                        ApplyScanProfileToSelectedReports(tvwApplyToReports, _hostInputOption, profileName, profileType)
                                    ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                                        ApplyScanProfileToSelectedReports2(tvwApplyToReports, _hostInputOption, profileName, profileType)
                                    End If

                                End If
                            End If
                        End If
                    End If
                Else
                    ' When OperationMode is False, the hosts go into the report tree. When it is
                    ' True, they are written to the report directly by name.
                    If gobjReportInfo.OperationMode = False Then
                        If _hostInputOption <> NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                            ' Non-profile input saves the selection in tvwSelected against the
                            ' report nodes for the report's enum object type.
                            SaveHostEnumSelection(tvwApplyToReports, tvwSelected, gobjReportInfo.EnumObjectType)
                        Else
                            If cboScanProfiles.Items.Count > 0 Then
                                If cboScanProfiles.SelectedIndex > -1 Then
                                    If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                        profileName = GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                                        If ReportHelpers.GetScanProfileType(profileName, profileType) = False Then
                                            MsgBox("Unable to retrive profile type for " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(profileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                            Exit Sub
                                        End If

                                        ' Collects one entry per domain and computer of the
                                        ' profile, built as "D", the domain, a backslash and the
                                        ' computer. For example, domain CORP with computer FS01
                                        ' gives "DCORP\FS01". Contains skips repeats using a
                                        ' case-sensitive match.
                                        Dim myList As New List(Of String)
                                        Dim computerList As Object = Nothing
                                        Dim domainList As Object = Nothing
                                        Dim domainInfo As Object = Nothing
                                        Dim computerInfo As Object = Nothing
                                        If GetDomainListForScanProfile(profileName, domainList, domainInfo) Then
                                            If Not IsNothing(domainList) Then
                                                Dim domainIndex As Int32
                                                ' UBound on the late-bound array gives its last
                                                ' index. For an empty array it gives -1 and the loop
                                                ' does not run.
                                                For domainIndex = 0 To UBound(domainList)
                                                    If GetComputerListForScanProfile(profileName, domainList(domainIndex), computerList, computerInfo) Then
                                                        If Not IsNothing(computerList) Then
                                                            Dim computerIndex As Int32
                                                            For computerIndex = 0 To UBound(computerList)
                                                                If Not myList.Contains("D" & domainList(domainIndex) & "\" & computerList(computerIndex)) Then myList.Add("D" & domainList(domainIndex) & "\" & computerList(computerIndex))
                                                            Next
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                        ' The tree is refreshed only when the profile produced at
                                        ' least one host.
                                        If myList.Count > 0 Then
                                            RefreshTreeHostEntries(tvwApplyToReports, gobjReportInfo.EnumObjectType, myList)
                                        End If

                                        If gobjReportInfo.IsPermissionsReport Then
                                            Dim reportKey As String = String.Empty
                                            Dim nodeIndex As Integer
                                            ' The option is saved under the Name of each node in
                                            ' the tree in turn.
                                            For nodeIndex = 0 To tvwApplyToReports.Nodes.Count - 1
                                                reportKey = tvwApplyToReports.Nodes(nodeIndex).Name
                                                ' Each report node gets the same profile name and
                                                ' type, with Nothing as the second argument and True
                                                ' as the third.
                                                ReportHelpers.SaveReportHostInputOption(reportKey, Nothing, True, _hostInputOption, profileName, profileType)
                                            Next
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    Else
                        If _hostInputOption <> NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                            If gobjReportInfo.IsSearchReport Then
                                ' Search reports save under TempReportName and all other reports
                                ' under ReportName.
                                SaveTreeHostsToReport(tvwSelected, gobjReportInfo.EnumObjectType, gobjReportInfo.TempReportName)
                            Else
                                SaveTreeHostsToReport(tvwSelected, gobjReportInfo.EnumObjectType, gobjReportInfo.ReportName)
                            End If
                        Else
                            If cboScanProfiles.Items.Count > 0 Then
                                If cboScanProfiles.SelectedIndex > -1 Then
                                    If GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                        profileName = GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)

                                        If ReportHelpers.GetScanProfileType(profileName, profileType) = False Then
                                            MsgBox("Unable to retrive profile type for " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(profileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                            Exit Sub
                                        End If

                                        ' This list is built the same way as the one in the
                                        ' OperationMode False branch, but it is saved straight to
                                        ' the report instead of into the tree.
                                        Dim scanHostList As New List(Of String)
                                        Dim computerList As Object = Nothing
                                        Dim domainList As Object = Nothing
                                        Dim domainInfo As Object = Nothing
                                        Dim computerInfo As Object = Nothing
                                        If GetDomainListForScanProfile(profileName, domainList, domainInfo) Then
                                            If Not IsNothing(domainList) Then
                                                Dim domainIndex As Int32
                                                For domainIndex = 0 To UBound(domainList)
                                                    If GetComputerListForScanProfile(profileName, domainList(domainIndex), computerList, computerInfo) Then
                                                        If Not IsNothing(computerList) Then
                                                            Dim computerIndex As Int32
                                                            For computerIndex = 0 To UBound(computerList)
                                                                If Not scanHostList.Contains("D" & domainList(domainIndex) & "\" & computerList(computerIndex)) Then scanHostList.Add("D" & domainList(domainIndex) & "\" & computerList(computerIndex))
                                                            Next
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                        ' An empty list saves no hosts, but the host input option
                                        ' below is still saved.
                                        If scanHostList.Count > 0 Then
                                            If gobjReportInfo.IsSearchReport Then
                                                SaveHostListToReport(gobjReportInfo.EnumObjectType, scanHostList, gobjReportInfo.TempReportName)
                                            Else
                                                SaveHostListToReport(gobjReportInfo.EnumObjectType, scanHostList, gobjReportInfo.ReportName)
                                            End If
                                        End If

                                        If gobjReportInfo.IsPermissionsReport Then
                                            Dim reportKey As String = String.Empty
                                            Dim nodeIndex As Integer
                                            For nodeIndex = 0 To tvwApplyToReports.Nodes.Count - 1
                                                reportKey = tvwApplyToReports.Nodes(nodeIndex).Name
                                            Next

                                            With gobjReportInfo
                                                ' A single call records the profile choice for the
                                                ' report as a whole, together with the current step,
                                                ' the search flag and the temporary report name.
                                                ReportHelpers.SavePermissionReportHostInputOption(.ReportName, _hostInputOption, profileName, profileType, gobjReportInfo.CurrentStep, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)
                                            End With
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' This is reached only when none of the checks above exited.
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
            Exit Sub
        Catch ex As Exception
            ' Err is filled from the caught exception, so its number and description are logged
            ' under this form and handler name.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "CmdOKClick")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when a top-level node of the tree has the text "Domains-Trust" while
    ''' _isProfileChanged is set and _isInitializationPending is clear, and tells the user the
    ''' servers may not suit every report. The tree is late-bound and passed ByRef, so any object
    ''' with a Nodes collection is accepted.
    ''' </summary>
    Private Function CheckTrustWarning(ByRef tree As Object, ByRef isDomainReport As Boolean) As Boolean
        Dim result As Boolean = True
        If isDomainReport = False Then Exit Function
        Dim nodeIndex As Int16
        For nodeIndex = 0 To tree.Nodes.Count - 1
            If tree.Nodes(nodeIndex).Text = "Domains-Trust" Then
                ' Comparison binds tighter than And, so this reads as _isProfileChanged And
                ' (_isInitializationPending = False). And evaluates both sides.
                If _isProfileChanged And _isInitializationPending = False Then
                    ' The loop does not stop at the first match, so the message is shown once for
                    ' each matching node.
                    MsgBox("Selected server(s) may not be applicable for all the reports", MsgBoxStyle.Information, GStr_MsgCap)
                    result = False
                End If
            End If
        Next
        CheckTrustWarning = result
    End Function

End Class
End Namespace
