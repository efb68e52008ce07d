' Checks the user's host choice in a dialog, saves it to the report database, and then closes the
' dialog with DialogResult.OK. The hosts come from shares or servers picked in a tree, or from a
' saved scan profile. The click handler first fixes the Active Directory enumeration mode and the
' database settings. It then branches three ways: on whether the report is a domain report, on
' whether it is a permissions report, and on whether hosts come from the network tree or from a
' scan profile. SelectedButtonIndex picks the source tree, tvwApplyToReports holds the target
' reports, and tvwSelected is handed to the host-saving routines. CheckTrustedDomains is a gate
' that only domain reports fed from the network pass through.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports NtfsSecurityReports.AppConstants
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmCompareShares
    Inherits System.Windows.Forms.Form
#Region "Variables"
    ''' <summary>
    ''' Read only by CheckTrustedDomains, where a True value stops the trusted-domain warning. As a
    ''' form field it starts as False.
    ''' </summary>
    Dim gblnProfile As Boolean
#End Region
#Region "Properties"
    ''' <summary>
    ''' Picks the source tree for the network checks: 0 means tvwEnterprise and any other value
    ''' means ReportTree.
    ''' </summary>
    Public Property SelectedButtonIndex As Integer
#End Region
#Region "Events"
    ''' <summary>
    ''' Each validation failure leaves through Exit Sub without setting DialogResult, so the dialog
    ''' stays open for correction. Only a run that reaches the end closes with OK. Scan-profile
    ''' paths that find no usable combo entry save nothing and still close with OK.
    ''' </summary>
    Private Sub OkButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' Filled through the ByRef argument of ReportHelpers.GetScanProfileType, then passed
            ' on with profileName so the stored option records both.
            Dim profileType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum
            Dim reportKey, reportText As String
            Dim hostList As List(Of String)
            ' These late-bound Objects are filled by the ByRef lookups and walked with UBound, so
            ' the lookups must return an array or Nothing.
            Dim computerList, computerInfo, domainList, domainInfo As Object
            Dim domainIndex, computerIndex As Integer
            Dim profileName As String
            Dim hostNames As List(Of String)
            Dim computers, domains, domainData, computerData As Object
            Dim domainIdx, computerIdx As Integer
            Dim lastNodeName As String
            Dim nodeIndex As Integer

            ' In a single-line If the trailing Else If is nested inside the Else. When neither
            ' option is checked, EnumerationMode keeps whatever value it already had.
            If EnterpriseOption.Checked Then ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Else If ReportsOption.Checked Then ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration
            ' This runs after the mode is set, because the mode and the AD filter settings are
            ' passed along with the Settings\SQLServerDetails.xml path.
            mGlob.CheckandCreateDatabaseSettings(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), "MDB", False, "", "", ADConnectionManager.EnumerationMode, False, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, "ShowAll", ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, True)

            If _currentProfile = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                ' IIf evaluates both tree arguments and returns an Object, and HasSharesNode
                ' receives the tree picked by SelectedButtonIndex. Scan-profile input skips this
                ' check.
                If Not HasSharesNode(IIf(SelectedButtonIndex = 0, tvwEnterprise, ReportTree)) Then
                    If gobjReportInfo.AllowDomainSelection Then
                        MsgBox("Select Shares ", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                        Exit Sub
                    Else
                        MsgBox("Select Shares", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                        Exit Sub
                    End If
                End If
            End If

            ' In the non-full version with scan-profile input, the selected combo entry's name is
            ' read into profileName. Both the permissions branch and the other branch do the same,
            ' and network input reads nothing here.
            If mGlob.GB_FullVersion = False Then
                If gobjReportInfo.IsPermissionsReport = False Then
                    If _currentProfile = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                    ElseIf _currentProfile = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                        If cboScanProfiles.Items.Count > 0 Then
                            If cboScanProfiles.SelectedIndex > -1 Then
                                ' A combo entry whose item data is -1 is never taken as a profile
                                ' name.
                                If VB6.GetItemData(Me.cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                    profileName = VB6.GetItemString(Me.cboScanProfiles, cboScanProfiles.SelectedIndex)
                                End If
                            End If
                        End If
                    End If
                Else
                    If _currentProfile = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                    ElseIf _currentProfile = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                        If cboScanProfiles.Items.Count > 0 Then
                            If cboScanProfiles.SelectedIndex > -1 Then
                                If VB6.GetItemData(Me.cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                    profileName = VB6.GetItemString(Me.cboScanProfiles, cboScanProfiles.SelectedIndex)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' If no target report was listed, the current report becomes the only target, so the
            ' loops below always have at least one node.
            If Me.tvwApplyToReports.Nodes.Count = 0 Then
                If InStr(gobjReportInfo.ReportName, "|") <> 0 Then
                    ' ReportName is split at its first "|" into text and key. For "Compare|R01",
                    ' InStr gives 8, so the text is Mid(…,1,7) = "Compare" and the key is "R01". A
                    ' name without "|" is used as both key and text.
                    reportText = Mid(gobjReportInfo.ReportName, 1, InStr(gobjReportInfo.ReportName, "|") - 1)
                    reportKey = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
                    Me.tvwApplyToReports.Nodes.Add(reportKey, reportText)
                Else
                    Me.tvwApplyToReports.Nodes.Add(gobjReportInfo.ReportName, gobjReportInfo.ReportName)
                End If
            End If

            ' Here the message depends on AllowDomainSelection: "domain/server" when domains may
            ' be chosen, otherwise "server".
            If _currentProfile = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                If Not HasSharesNode(IIf(SelectedButtonIndex = 0, tvwEnterprise, ReportTree)) Then
                    If gobjReportInfo.AllowDomainSelection Then
                        MsgBox("Select a domain/server", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                        Exit Sub
                    Else
                        MsgBox("Select a server", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                        Exit Sub
                    End If
                End If

                ' Runs before the host-saving calls below, which are passed tvwSelected, and only
                ' for network input.
                RebuildSelectedTree(IIf(SelectedButtonIndex = 0, tvwEnterprise, ReportTree), gobjReportInfo.IsStandardReport)
            End If


            If gobjReportInfo.IsDomainReport Then
                If _currentProfile = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                    ' A False result aborts before any hosts are written.
                    If Not CheckTrustedDomains(Me.tvwApplyToReports, gobjReportInfo.IsDomainReport) Then Exit Sub
                    ' No scan profile applies to network input, so an empty profile name and
                    ' spTypeUnknown are passed.
                    AddHostsForDomainReportsInDB(Me.tvwApplyToReports, Me.tvwSelected, gobjReportInfo.IsStandardReport, _currentProfile, "", NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
                ElseIf _currentProfile = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                    ' For domain reports, CanApplyScanProfile must approve the targets before the
                    ' combo is read at all.
                    If Not CanApplyScanProfile(Me.tvwApplyToReports, gobjReportInfo.IsDomainReport) Then Exit Sub
                    If cboScanProfiles.Items.Count > 0 Then
                        If cboScanProfiles.SelectedIndex > -1 Then
                            If VB6.GetItemData(Me.cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                profileName = VB6.GetItemString(Me.cboScanProfiles, cboScanProfiles.SelectedIndex)
                                ' If the profile's type cannot be found, the save is aborted,
                                ' because the type is stored with the profile name.
                                If Not ReportHelpers.GetScanProfileType(profileName, profileType) Then
                                    MsgBox("Unable to retrive profile type for " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(profileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                                    Exit Sub
                                End If
                                ' The backend picks the writer. A BackEndDatabase value other than
                                ' MSAccess or SQLServer applies nothing, yet the dialog still
                                ' closes with OK.
                                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                    ApplyScanProfileToSelectedReports(Me.tvwApplyToReports, _currentProfile, profileName, profileType)
                                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                    ApplyScanProfileToSelectedReportsSql(Me.tvwApplyToReports, _currentProfile, profileName, profileType)
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' Server-level reports follow the same network and scan-profile split as domain
                ' reports, but without the trust or CanApplyScanProfile gates.
                If gobjReportInfo.IsPermissionsReport = False Then
                    If _currentProfile = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
                        AddHostsForServerReportsInDB(Me.tvwApplyToReports, Me.tvwSelected, gobjReportInfo.IsStandardReport, _currentProfile, "", NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
                    ElseIf _currentProfile = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                        If cboScanProfiles.Items.Count > 0 Then
                            If cboScanProfiles.SelectedIndex > -1 Then
                                If VB6.GetItemData(Me.cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                    profileName = VB6.GetItemString(Me.cboScanProfiles, cboScanProfiles.SelectedIndex)
                                    If Not ReportHelpers.GetScanProfileType(profileName, profileType) Then
                                        MsgBox("Unable to retrive profile type for " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(profileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                                        Exit Sub
                                    End If
                                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                        ApplyScanProfileToSelectedReports(Me.tvwApplyToReports, _currentProfile, profileName, profileType)
                                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                        ApplyScanProfileToSelectedReportsSql(Me.tvwApplyToReports, _currentProfile, profileName, profileType)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' When OperationMode is False, hosts are stored against the target nodes in
                    ' tvwApplyToReports. When it is True, they are stored against a single report
                    ' name: TempReportName for search reports, ReportName otherwise.
                    If gobjReportInfo.OperationMode = False Then
                        If _currentProfile <> NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                            ' Any input other than a scan profile, including network input, is
                            ' saved from tvwSelected filtered by EnumObjectType.
                            AddHostsForPermissionsReportsInDB(Me.tvwApplyToReports, Me.tvwSelected, gobjReportInfo.EnumObjectType)
                        ElseIf cboScanProfiles.Items.Count > 0 Then
                            If cboScanProfiles.SelectedIndex > -1 Then
                                If VB6.GetItemData(Me.cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                    profileName = VB6.GetItemString(Me.cboScanProfiles, cboScanProfiles.SelectedIndex)
                                    If Not ReportHelpers.GetScanProfileType(profileName, profileType) Then
                                        MsgBox("Unable to retrive profile type for " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(profileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                                        Exit Sub
                                    End If
                                    ' The lists are reset to Nothing so that the IsNothing checks
                                    ' below treat a profile with no domains, or a domain with no
                                    ' computers, as empty.
                                    hostList = New List(Of String)
                                    computerList = Nothing
                                    domainList = Nothing
                                    domainInfo = Nothing
                                    computerInfo = Nothing
                                    If GetDomainListForScanProfile(profileName, domainList, domainInfo) Then
                                        If Not IsNothing(domainList) Then
                                            ' Each domain of the profile is asked for its own
                                            ' computers. Both lookups must return True for the
                                            ' domain's hosts to be collected.
                                            For domainIndex = 0 To UBound(domainList)
                                                If Me.GetComputerListForScanProfile(profileName, domainList(domainIndex), computerList, computerInfo) Then
                                                    If Not IsNothing(computerList) Then
                                                        For computerIndex = 0 To UBound(computerList)
                                                            ' Each host is keyed as "D" + domain + "\" +
                                                            ' computer, so domain CORP and computer FS01 give
                                                            ' "DCORP\FS01". Contains drops a computer listed
                                                            ' twice.
                                                            If hostList.Contains("D" & domainList(domainIndex) & "\" & computerList(computerIndex)) = False Then hostList.Add("D" & domainList(domainIndex) & "\" & computerList(computerIndex))
                                                        Next
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                    ' An empty collection writes nothing, but the option is still
                                    ' saved below.
                                    If hostList.Count > 0 Then
                                        AddHostsForScanProfileInDB(Me.tvwApplyToReports, gobjReportInfo.EnumObjectType, hostList)
                                    End If
                                    ' In this branch IsPermissionsReport is already True, so the
                                    ' option is always saved.
                                    If gobjReportInfo.IsPermissionsReport Then
                                        lastNodeName = String.Empty
                                        ' The option is saved against the Name of each target
                                        ' node in turn.
                                        For nodeIndex = 0 To Me.tvwApplyToReports.Nodes.Count() - 1
                                            lastNodeName = tvwApplyToReports.Nodes(nodeIndex).Name
                                            ' The option is written once per target report, keyed
                                            ' by the node's Name rather than its Text.
                                            ReportHelpers.SaveReportHostInputOption(lastNodeName, Nothing, True, _currentProfile, profileName, profileType)
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    ElseIf _currentProfile <> NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                        If gobjReportInfo.IsSearchReport Then
                            ' Search reports are stored under TempReportName, and all other
                            ' reports under ReportName.
                            AddServerForPermissionsReportInDBInteractive(Me.tvwSelected, gobjReportInfo.EnumObjectType, gobjReportInfo.TempReportName)
                        Else
                            AddServerForPermissionsReportInDBInteractive(Me.tvwSelected, gobjReportInfo.EnumObjectType, gobjReportInfo.ReportName)
                        End If
                    Else
                        If cboScanProfiles.Items.Count > 0 Then
                            If cboScanProfiles.SelectedIndex > -1 Then
                                If VB6.GetItemData(Me.cboScanProfiles, cboScanProfiles.SelectedIndex) <> -1 Then
                                    profileName = VB6.GetItemString(Me.cboScanProfiles, cboScanProfiles.SelectedIndex)
                                    If Not ReportHelpers.GetScanProfileType(profileName, profileType) Then
                                        MsgBox("Unable to retrive profile type for " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(profileName) & ". The profile cannot be applied.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
                                        Exit Sub
                                    End If
                                    hostNames = New List(Of String)
                                    computers = Nothing
                                    domains = Nothing
                                    domainData = Nothing
                                    computerData = Nothing
                                    ' Hosts are gathered in the same "D" + domain + "\" + computer
                                    ' form and deduplicated as in the OperationMode False path.
                                    If GetDomainListForScanProfile(profileName, domains, domainData) Then
                                        If Not IsNothing(domains) Then
                                            For domainIdx = 0 To UBound(domains)
                                                If Me.GetComputerListForScanProfile(profileName, domains(domainIdx), computers, computerData) Then
                                                    If Not IsNothing(computers) Then
                                                        For computerIdx = 0 To UBound(computers)
                                                            If hostNames.Contains("D" & domains(domainIdx) & "\" & computers(computerIdx)) = False Then
                                                                hostNames.Add("D" & domains(domainIdx) & "\" & computers(computerIdx))
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                    If hostNames.Count > 0 Then
                                        If gobjReportInfo.IsSearchReport Then
                                            ' Hosts are written under TempReportName for a search
                                            ' report and under ReportName otherwise, matching the
                                            ' interactive network path.
                                            AddHostsToReportDb(gobjReportInfo.EnumObjectType, hostNames, gobjReportInfo.TempReportName)
                                        Else
                                            AddHostsToReportDb(gobjReportInfo.EnumObjectType, hostNames, gobjReportInfo.ReportName)
                                        End If
                                    End If
                                    If gobjReportInfo.IsPermissionsReport Then
                                        Dim lastNode As String = String.Empty
                                        Dim nodeIdx As Integer
                                        For nodeIdx = 0 To Me.tvwApplyToReports.Nodes.Count() - 1
                                            lastNode = tvwApplyToReports.Nodes(nodeIdx).Name
                                        Next
                                        ' Saved once against ReportName, together with the current
                                        ' step, the search flag and the temporary name, instead of
                                        ' once per target node.
                                        ReportHelpers.SavePermissionReportHostInputOption(gobjReportInfo.ReportName, _currentProfile, profileName, profileType, gobjReportInfo.Currentstep, gobjReportInfo.IsSearchReport, gobjReportInfo.TempReportName)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Setting DialogResult before Close lets the caller tell a completed save from a
            ' cancel.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' On any exception only the error number and description are logged. DialogResult is
            ' never set to OK and the form stays open.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "CmdOKClick")
        End Try
    End Sub
    ''' <summary>
    ''' Returns False, after showing a message for each match, when a target node's Text is exactly
    ''' "Domains-Trust" while a host node is selected and gblnProfile is False. Otherwise it returns
    ''' True.
    ''' </summary>
    Private Function CheckTrustedDomains(ByRef targetTree As Object, ByRef isDomainReport As Boolean) As Boolean
        Dim result As Boolean = True
        Dim nodeIndex As Int16
        ' Leaving before the result is assigned makes a non-domain report return the Boolean
        ' default, False.
        If isDomainReport = False Then Exit Function
        ' The Int16 counter limits the loop to 32767 nodes; a larger tree would overflow it.
        For nodeIndex = 0 To targetTree.Nodes.Count - 1
            With targetTree.Nodes(nodeIndex)
                ' Every node is checked even after a match, so the message can appear more than
                ' once. The inner And evaluates both flags.
                If (.Text = "Domains-Trust") AndAlso ((_hostNodeSelected = True) And (gblnProfile = False)) Then
                    MsgBox("Selected server(s) may not be applicable for all the reports", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    result = False
                End If
            End With
        Next nodeIndex
        ' The result is assigned once, after all nodes have been checked, so any single match
        ' makes the return value False.
        CheckTrustedDomains = result
    End Function
#End Region

End Class
End Namespace
