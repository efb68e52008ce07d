' Runs when OK is clicked on the enterprise selection form: it checks the chosen hosts, records
' them for the current report, and then closes the form. The shared field _hostInputOption decides
' where hosts come from, either the checked network tree tvwEnterprise or the profile picked in
' cboScanProfiles. The checks run in a set order: that a host was chosen, the limits that apply
' when GB_FullVersion is False, filling in the list of reports to apply to, and then saving by
' report kind, which is domain, other non-permission, or permissions. Any check that fails shows a
' message and returns early, so the form stays open for the user to correct.
Imports NTFSSecurityManagementSuiteCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NtfsSecurityReports
Partial Friend Class EnterpriseSelectionForm
    Inherits System.Windows.Forms.Form
    'To get the report info
    'To store the selected host option

    'validate the selected trees on clicking OK
    Private Sub ConfirmSelections(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' Three pieces of state carry through the steps below: the profile text read for the
        ' domain check, the profile type filled in later, and the profile name used when saving.
        Dim strSelectedDomainList As String
        Dim HostInputOptionFromScanProfile As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum
        Dim strScanProfileName As String
        ' The network option needs at least one checked node. The message mentions domains only
        ' when the report lets domains be selected.
        If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
            If AnyEnterpriseNodeChecked() = False Then
                If gobjReportInfo.AllowDomainSelection = True Then
                    MsgBox("Select a domain/server", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                Else
                    MsgBox("Select a server", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                End If
                Exit Sub
            End If
        End If

        ' Host limits apply only when GB_FullVersion is False. Permissions reports check hosts
        ' differently from every other report kind.
        If mGlob.GB_FullVersion = False Then
            If gobjReportInfo.IsPermissionsReport = False Then
                If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                    ' For non-permission reports, every checked host in the network tree is
                    ' enumerated and validated together.
                    If EnumerateAndValidateHostSelection(tvwEnterprise, False) = False Then
                        ShowAppEvalDomainRestrictionMessage()
                        Exit Sub
                    End If
                ElseIf _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                    ' A profile is validated only when the combo has items, an entry is selected,
                    ' and that entry's item data is not -1. Any other state skips the check.
                    If cboScanProfiles.Items.Count > 0 Then
                        If cboScanProfiles.SelectedIndex > -1 Then
                            If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                ' The entry's display text is what gets checked as the domain
                                ' list. The same text is used further down as the profile name.
                                strSelectedDomainList = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                If IsValidScanProfileDomainList(strSelectedDomainList) = False Then
                                    ShowAppEvalDomainRestrictionMessage()
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                'in permission report
                If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                    ' Without domain selection, only the highlighted node (SelectedNode) is
                    ' validated, not the checked ones. If no node is highlighted, no check runs.
                    If gobjReportInfo.AllowDomainSelection = False Then
                        If Not tvwEnterprise.SelectedNode Is Nothing Then

                            If IsValidHostSelection(tvwEnterprise.SelectedNode) = False Then
                                ShowAppEvalDomainRestrictionMessage()
                                Exit Sub
                            End If
                        End If
                    Else
                        ' With domain selection allowed, the whole checked tree is validated, the
                        ' same way as for non-permission reports.
                        If EnumerateAndValidateHostSelection(tvwEnterprise, False) = False Then
                            ShowAppEvalDomainRestrictionMessage()
                            Exit Sub
                        End If
                    End If
                ElseIf _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                    ' Uses the same guard as the non-permission case: an empty combo, no
                    ' selection, or item data of -1 skips the domain check.
                    If cboScanProfiles.Items.Count > 0 Then
                        If cboScanProfiles.SelectedIndex > -1 Then
                            If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                strSelectedDomainList = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                If IsValidScanProfileDomainList(strSelectedDomainList) = False Then
                                    ShowAppEvalDomainRestrictionMessage()
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' The report list is filled in only when it is empty, so any entries already in it are
        ' kept unchanged.
        If tvwApplyToReports.Nodes.Count = 0 Then
            Dim strReportName As String
            Dim strSubReportName As String
            ' A name like "Access|Summary" becomes a node keyed "Summary" with the text "Access".
            ' A name without "|" is both the key, read further down as Nodes(i).Name, and the text.
            If InStr(gobjReportInfo.ReportName, "|") <> 0 Then
                strReportName = Mid(gobjReportInfo.ReportName, 1, InStr(gobjReportInfo.ReportName, "|") - 1)
                strSubReportName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
                tvwApplyToReports.Nodes.Add(strSubReportName, strReportName)
            Else
                tvwApplyToReports.Nodes.Add(gobjReportInfo.ReportName, gobjReportInfo.ReportName)
            End If
        End If

        ' The checked-node test runs again after the host limits, so the copy below happens only
        ' when at least one node is checked.
        If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
            If AnyEnterpriseNodeChecked() = False Then
                If gobjReportInfo.AllowDomainSelection = True Then
                    MsgBox("Select a domain/server", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                Else
                    MsgBox("Select a server", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                End If
                Exit Sub
            End If
            ' The checked nodes are copied using IsStandardReport. The save steps below read
            ' tvwSelected and tvwApplyToReports rather than tvwEnterprise.
            CopySelectedNodes(tvwEnterprise, gobjReportInfo.IsStandardReport)
        End If


        ' The report kinds are tested in order: domain reports first, then other non-permission
        ' reports, and permissions reports last.
        If gobjReportInfo.IsDomainReport = True Then
            If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                ' IsDomainReport is True in this branch. A False result here means the user was
                ' already told the selection may not fit every report, and the form stays open.
                If ValidateTrustNodes(tvwApplyToReports, gobjReportInfo.IsDomainReport) = False Then
                    Exit Sub
                End If
                ' Network input has no profile, so an empty profile name and spTypeUnknown are
                ' passed.
                RebuildScheduleRows(tvwApplyToReports, tvwSelected, gobjReportInfo.IsStandardReport, _hostInputOption, "", NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
            ElseIf _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                ' CanApplyProfileToNodes can stop the profile from being applied before any
                ' profile data is read. This check happens only for domain reports.
                If CanApplyProfileToNodes(tvwApplyToReports, gobjReportInfo.IsDomainReport) = False Then
                    Exit Sub
                End If
                If cboScanProfiles.Items.Count > 0 Then
                    If cboScanProfiles.SelectedIndex > -1 Then
                        If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                            strScanProfileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                            ' The type variable goes into GetScanProfileType and then on to the
                            ' apply call. If GetScanProfileType returns False, the user sees a
                            ' message and nothing is applied.
                            If GetScanProfileType(strScanProfileName, HostInputOptionFromScanProfile) = False Then
                                MsgBox("Unable to retrive profile type for " & Quotes(strScanProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                Exit Sub
                            End If
                            ' The backend database decides how the profile is applied. If it is
                            ' neither MSAccess nor SQLServer, nothing is applied, yet the form
                            ' still closes.
                            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                ApplyScanProfileToSelectedReports(tvwApplyToReports, _hostInputOption, strScanProfileName, HostInputOptionFromScanProfile)
                            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                ApplyScanProfileToSchedules(tvwApplyToReports, _hostInputOption, strScanProfileName, HostInputOptionFromScanProfile)
                            End If
                        End If
                    End If
                End If
            End If
        ElseIf gobjReportInfo.IsPermissionsReport = False Then
            If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                ' Other non-permission reports use RebuildScheduleRowsAlt and skip the trust-node
                ' check that domain reports get.
                RebuildScheduleRowsAlt(tvwApplyToReports, tvwSelected, gobjReportInfo.IsStandardReport, _hostInputOption, "", NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
            ElseIf _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                ' The same profile flow as for domain reports, except that CanApplyProfileToNodes
                ' is not consulted first.
                If cboScanProfiles.Items.Count > 0 Then
                    If cboScanProfiles.SelectedIndex > -1 Then
                        If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                            strScanProfileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                            If GetScanProfileType(strScanProfileName, HostInputOptionFromScanProfile) = False Then
                                MsgBox("Unable to retrive profile type for " & Quotes(strScanProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                Exit Sub
                            End If
                            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                ApplyScanProfileToSelectedReports(tvwApplyToReports, _hostInputOption, strScanProfileName, HostInputOptionFromScanProfile)
                            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                ApplyScanProfileToSchedules(tvwApplyToReports, _hostInputOption, strScanProfileName, HostInputOptionFromScanProfile)
                            End If
                        End If
                    End If
                End If
            End If
        Else
            ' Permissions reports: when OperationMode is False, saving goes through the report
            ' tree. When it is True, saving goes by report name.
            If gobjReportInfo.OperationMode = False Then

                If _hostInputOption <> NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                    ' Any option other than a scan profile saves straight from the report tree and
                    ' the selected-host tree.
                    SaveReportHostOptions(tvwApplyToReports, tvwSelected, gobjReportInfo.EnumObjectType)
                Else
                    If cboScanProfiles.Items.Count > 0 Then
                        If cboScanProfiles.SelectedIndex > -1 Then
                            If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                strScanProfileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                If GetScanProfileType(strScanProfileName, HostInputOptionFromScanProfile) = False Then
                                    MsgBox("Unable to retrive profile type for " & Quotes(strScanProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    Exit Sub
                                End If

                                ' Builds a flat host list from the profile, one entry for each
                                ' domain and server pair.
                                Dim slsDomainName As New List(Of String)
                                Dim strServers As Object = Nothing
                                Dim last_domain_dimensions As Object = Nothing
                                Dim arr_history_last_domain_dimensions As Object = Nothing
                                Dim last_server_dimensions As Object = Nothing
                                Dim serverindex As Integer
                                Dim domainIndex As Integer
                                ' If the domain lookup fails or returns no array, the list stays
                                ' empty.
                                If GetDomainListForScanProfile(strScanProfileName, last_domain_dimensions, arr_history_last_domain_dimensions) = True Then
                                    If (Not IsNothing(last_domain_dimensions)) = True Then
                                        ' For each domain, its servers are fetched. A domain whose
                                        ' server lookup fails, or returns nothing, adds no
                                        ' entries.
                                        For domainIndex = 0 To UBound(last_domain_dimensions, 1)
                                            If GetComputerListForScanProfile(strScanProfileName, last_domain_dimensions(domainIndex), strServers, last_server_dimensions) = True Then
                                                If (Not IsNothing(strServers)) = True Then
                                                    For serverindex = 0 To UBound(strServers, 1)
                                                        ' Entries take the form "D" + domain + "\" + server,
                                                        ' so domain CORP with server FS1 gives "DCORP\FS1".
                                                        ' The Contains test keeps each pair only once, even
                                                        ' when the profile lists it twice.
                                                        If slsDomainName.Contains("D" & last_domain_dimensions(domainIndex) & "\" & strServers(serverindex)) = False Then
                                                            slsDomainName.Add("D" & last_domain_dimensions(domainIndex) & "\" & strServers(serverindex))
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                                ' With an empty list nothing is written, but the host input option
                                ' is still saved below.
                                If slsDomainName.Count > 0 Then
                                    WriteReportHostList(tvwApplyToReports, gobjReportInfo.EnumObjectType, slsDomainName)
                                End If

                                If gobjReportInfo.IsPermissionsReport = True Then
                                    Dim strStoredReportName As String = String.Empty
                                    Dim i As Integer
                                    ' The option is stored under each node's key in turn.
                                    For i = 0 To tvwApplyToReports.Nodes.Count - 1
                                        strStoredReportName = tvwApplyToReports.Nodes(i).Name
                                        SaveReportHostInputOption(strStoredReportName, Nothing, True, _hostInputOption, strScanProfileName, HostInputOptionFromScanProfile)
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' When OperationMode is True, hosts are saved against a report name instead of the
                ' report tree.
                If _hostInputOption <> NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                    If gobjReportInfo.IsSearchReport = True Then
                        ' Search reports are saved under TempReportName, and all others under
                        ' ReportName.
                        SavePermissionReportHosts(tvwSelected, gobjReportInfo.EnumObjectType, gobjReportInfo.TempReportName)
                    Else
                        SavePermissionReportHosts(tvwSelected, gobjReportInfo.EnumObjectType, gobjReportInfo.ReportName)
                    End If
                Else
                    If cboScanProfiles.Items.Count > 0 Then
                        If cboScanProfiles.SelectedIndex > -1 Then
                            If VB6.GetItemData(cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                strScanProfileName = VB6.GetItemString(cboScanProfiles, cboScanProfiles.SelectedIndex)
                                If GetScanProfileType(strScanProfileName, HostInputOptionFromScanProfile) = False Then
                                    MsgBox("Unable to retrive profile type for " & Quotes(strScanProfileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    Exit Sub
                                End If

                                ' Builds the host list exactly as in the OperationMode False
                                ' branch, with the same entry format and the same de-duplication.
                                Dim slsDomainName As New List(Of String)
                                Dim strServers As Object = Nothing
                                Dim last_domain_dimensions As Object = Nothing
                                Dim arr_history_last_domain_dimensions As Object = Nothing
                                Dim last_server_dimensions As Object = Nothing
                                Dim serverindex As Integer
                                Dim domainIndex As Integer
                                If GetDomainListForScanProfile(strScanProfileName, last_domain_dimensions, arr_history_last_domain_dimensions) = True Then
                                    If (Not IsNothing(last_domain_dimensions)) = True Then
                                        For domainIndex = 0 To UBound(last_domain_dimensions, 1)
                                            If GetComputerListForScanProfile(strScanProfileName, last_domain_dimensions(domainIndex), strServers, last_server_dimensions) = True Then
                                                If (Not IsNothing(strServers)) = True Then
                                                    For serverindex = 0 To UBound(strServers, 1)
                                                        If slsDomainName.Contains("D" & last_domain_dimensions(domainIndex) & "\" & strServers(serverindex)) = False Then
                                                            slsDomainName.Add("D" & last_domain_dimensions(domainIndex) & "\" & strServers(serverindex))
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                                ' Enumerated hosts are saved under the same name choice as above:
                                ' TempReportName for search reports, ReportName otherwise.
                                If slsDomainName.Count > 0 Then
                                    If gobjReportInfo.IsSearchReport = True Then
                                        SaveEnumeratedHosts(gobjReportInfo.EnumObjectType, slsDomainName, gobjReportInfo.TempReportName)
                                    Else
                                        SaveEnumeratedHosts(gobjReportInfo.EnumObjectType, slsDomainName, gobjReportInfo.ReportName)
                                    End If
                                End If

                                If gobjReportInfo.IsPermissionsReport = True Then
                                    Dim strStoredReportName As String = String.Empty
                                    Dim i As Integer
                                    For i = 0 To tvwApplyToReports.Nodes.Count - 1
                                        strStoredReportName = tvwApplyToReports.Nodes(i).Name
                                    Next
                                    ' The option is saved once, under ReportName. Currentstep, the
                                    ' search flag and TempReportName are passed along so the right
                                    ' stored report is updated.
                                    SavePermissionReportHostInputOption(gobjReportInfo.ReportName, _hostInputOption, strScanProfileName, HostInputOptionFromScanProfile, gobjReportInfo.Currentstep, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Reached only when no check returned early, so closing the form means the selections were
        ' accepted.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns True, which lets the caller go on, unless the report tree has a root node whose text
    ''' is "Domains-Trust" while _hasCheckedNodes is True and _applyToPending is False. In that case
    ''' it shows an informational message and returns False, which stops ConfirmSelections. Both
    ''' arguments are late-bound and passed ByRef, but neither is changed here.
    ''' </summary>
    Private Function ValidateTrustNodes(ByRef ZwtProjectedTree As Object, ByRef ZsIsReportGlobal As Boolean) As Boolean
        Dim z_SuppressNotTaggeted As Boolean = True
        Dim Ns As Short
        ' Leaving here without setting a result returns the Boolean default, False, which the
        ' caller treats as a veto.
        If Not ZsIsReportGlobal Then
            Exit Function
        End If
        ' Only the top-level nodes are scanned. The text match is exact and case-sensitive.
        For Ns = 0 To ZwtProjectedTree.Nodes.Count - 1
            If ZwtProjectedTree.Nodes(Ns).Text = "Domains-Trust" Then
                ' And evaluates both flags, and the message needs both conditions to hold at once.
                If _hasCheckedNodes And (Not _applyToPending) Then
                    MsgBox("Selected server(s) may not be applicable for all the reports", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    ' If several root nodes match, the message appears once for each of them, but
                    ' the result is still just False.
                    z_SuppressNotTaggeted = False
                End If
            End If
        Next Ns

        ValidateTrustNodes = z_SuppressNotTaggeted
    End Function
End Class
End Namespace
