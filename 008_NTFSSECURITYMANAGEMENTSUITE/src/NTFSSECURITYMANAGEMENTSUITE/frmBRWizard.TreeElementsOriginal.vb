' Turns the wizard's choices into the list of domains and servers a report will scan, and saves
' that list through SaveReportSelections. There are three ways to pick targets: a saved scan
' profile, the checked nodes of tvwDomServers, or every top-level domain node.
' ADConnectionManager.EnumerationMode and the report key decide whether a domain stays one entry
' or is expanded into its machines. Each save is preceded by deleting the tblReportConfig rows
' that have no TaskName. A reports object then says whether account criteria are needed, and the
' results are copied into _reportSelection before the form closes.
#Region " Imports "

Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Imports AuditProfile = NTFSSecurityManagementSuiteCommon.NTFSObjectsAnalysisProfileFactory
Imports AuditReportProfile = NTFSSecurityManagementSuiteCommon.ReportProfileFactory


Imports NTFSAuditorManager.Analysis
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

#End Region

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizard
    Inherits Form

    ''' <summary>
    ''' Fills _reportSelection with the domain list, the server list, their counters and the
    ''' optional account list. The counters _checkedGroupCount and _checkedChildCount are form
    ''' fields, so they are overwritten here and read again when _reportSelection is filled at the
    ''' end.
    ''' </summary>
    Public Sub GetTreeElements_Orginal()
        ' Because of On Error Resume Next, a runtime error does not stop the method; execution
        ' continues with the next statement. Such errors include an empty tree, where
        ' Nodes.Item(0) throws, or no selected profile, where SelectedItem.ToString fails.
        On Error Resume Next
        Dim SNo As Short, CG_2 As Short, CG_3 As Short
        Dim ServerStatus As Boolean
        Dim Temp_Entry() As String = New String(0) {}
        ' Temp_Scan and ServerInfo hold late-bound Object arrays. Temp_Scan gets "\\machine" paths
        ' or "domain\machine" entries, and ServerInfo gets the "\\machine" form of the same
        ' machines.
        Dim Temp_Scan, ServerInfo As Object
        Dim Temp3 As String
        Dim RootNode_Master As TreeNode
        Dim RootNode_Dclaration As TreeNode
        Dim Temp1 As String
        Dim Temp2 As Object
        Dim ReportProfiler As Object
        ' rc stays Nothing unless an account node is checked, and that later decides whether the
        ' dialog closes.
        Dim rc() As String = Nothing
        Temp1 = Nothing
        Temp2 = Nothing

        ' The form is repainted before the wait cursor is set, because enumerating domains and
        ' machines can take a while.
        Me.Refresh()
        Cursor.Current = Cursors.WaitCursor

        Dim WindowHandle As IntPtr = Me.Handle
        ' Redraw of the form is frozen while the lists are built. It is released by passing 0 just
        ' before each Close, and also when the dialog stays open.
        ReportHelpers.LockWindowUpdate(WindowHandle.ToInt32)

        ' Scan-profile option: targets come from the profile selected in ProfileComboBox rather
        ' than from the tree.
        If (optDomServers2.Checked = True) Then

            _checkedChildCount = 1
            _checkedGroupCount = 0

            ' Non-domain report: each server of the profile becomes a UNC path. For example,
            ' servers A and B give Temp_Scan = {"\\A", "\\B"} and _checkedChildCount = 2, while
            ' Temp2 is a single empty slot.
            If (_isDomainReport = False) Then
                Dim ServersListInfo As New List(Of String)
                ReportHelpers.GetComputerListView(ProfileComboBox.SelectedItem.ToString(), ServersListInfo)
                _checkedChildCount = ServersListInfo.Count
                ' With an empty server list the upper bound is -1, which yields a zero-length
                ' array rather than an error.
                Temp_Scan = New Object(_checkedChildCount - 1) {}
                Temp2 = New Object(_checkedGroupCount) {}

                For index = 0 To ServersListInfo.Count() - 1
                    Temp_Scan(index) = "\\" & ServersListInfo(index).ToString()
                Next


                ' Untitled rows (TaskName null) are removed first, so the save that follows
                ' replaces the previous untitled selection for the report.
                ReportHelpers.DeleteTableRows("tblReportConfig", StartupModule.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")
                ' The numeric part of the key sets the flag: "Report250" becomes 250, so True is
                ' passed; "Report300" passes False.
                SNo = Replace(_reportSelection.ReportKey, "Report", "")
                Call SaveReportSelections(_reportSelection.ReportKey, (SNo < 300), Temp_Scan)

            ElseIf (ADConnectionManager.EnumerationMode = 0) Then

                Dim DomainsListInfo As New Object()
                Dim CountInfo As New Object()

                ReportHelpers.GetDomainListForScanProfile(ProfileComboBox.SelectedItem.ToString(), DomainsListInfo, CountInfo)

                ' Each pass raises the count and then resizes Temp2 to that upper bound, so the
                ' array always ends with one spare slot. For example, two domains give indices 0
                ' to 2, with names at 0 and 1.
                For index As Integer = 0 To CountInfo - 1
                    _checkedGroupCount = _checkedGroupCount + 1
                    ReDim Preserve Temp2(_checkedGroupCount)
                    Temp2(index) = DomainsListInfo(index)

                Next

                ReportHelpers.DeleteTableRows("tblReportConfig", StartupModule.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")

                SNo = Replace(_reportSelection.ReportKey, "Report", "")
                Call SaveReportSelections(_reportSelection.ReportKey, (SNo < 300), Temp2)

            ElseIf (ADConnectionManager.EnumerationMode = 1) Then
                ' In enumeration mode 1, Report1 still works on whole domains; every other report
                ' is expanded into machines from the profile.
                If _reportSelection.ReportKey = "Report1" Then

                    Dim DomainsListInfo As New Object()
                    Dim CountInfo As New Object()

                    ReportHelpers.GetDomainListForScanProfile(ProfileComboBox.SelectedItem.ToString(), DomainsListInfo, CountInfo)

                    For index As Integer = 0 To CountInfo - 1
                        _checkedGroupCount = _checkedGroupCount + 1
                        ReDim Preserve Temp2(_checkedGroupCount)
                        Temp2(index) = DomainsListInfo(index)

                    Next

                    ReportHelpers.DeleteTableRows("tblReportConfig", StartupModule.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")

                    SNo = Replace(_reportSelection.ReportKey, "Report", "")
                    Call SaveReportSelections(_reportSelection.ReportKey, (SNo < 300), Temp2)
                Else

                    Dim DomainsListInfo As New Object()
                    Dim CountInfo As New Object()
                    Dim ServersListInfo As New List(Of String)()
                    Dim DomainListInfo1 As New List(Of String)()
                    Dim DomainListCount As Long = 0

                    ' ServerInfo receives the profile's servers as UNC paths, and only ServerInfo
                    ' is saved on this branch.
                    ReportHelpers.GetComputerListView(ProfileComboBox.SelectedItem.ToString(), ServersListInfo)
                    _checkedChildCount = ServersListInfo.Count
                    ServerInfo = New Object(_checkedChildCount - 1) {}
                    Temp2 = New Object(_checkedGroupCount) {}

                    For index = 0 To ServersListInfo.Count() - 1
                        ServerInfo(index) = "\\" & ServersListInfo(index).ToString()
                    Next

                    ' Temp_Scan is sized exactly to the domain-with-computer list (no spare slot).
                    ' It is not saved here, but it is what later becomes
                    ' _reportSelection.ServerList.
                    ReportHelpers.GetDomianwithComputerListView(ProfileComboBox.SelectedItem.ToString(), DomainListInfo1)
                    DomainListCount = DomainListInfo1.Count()
                    ReDim Preserve Temp_Scan(DomainListCount - 1)
                    Temp2 = New Object(_checkedGroupCount) {}

                    For index = 0 To DomainListInfo1.Count() - 1
                        Temp_Scan(index) = DomainListInfo1(index).ToString()
                    Next

                    ReportHelpers.DeleteTableRows("tblReportConfig", StartupModule.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")
                    SNo = Replace(_reportSelection.ReportKey, "Report", "")
                    Call SaveReportSelections(_reportSelection.ReportKey, (SNo < 300), ServerInfo)
                End If
            End If

        ElseIf optDomServers1.Checked = True Then
            _checkedGroupCount = 0
            _checkedChildCount = 0
            ' One-slot starter arrays give ReDim Preserve something to grow. Since each append
            ' raises the count and then resizes to it, a trailing empty slot remains; for example,
            ' two servers give entries at 0 and 1 and an upper bound of 2.
            Temp_Scan = New Object(_checkedChildCount) {}
            Temp2 = New Object(_checkedGroupCount) {}

            RootNode_Master = tvwDomServers.Nodes.Item(0)
            CG_2 = 0
            CG_3 = 0
            Do While Not (RootNode_Master Is Nothing)
                ' The first child is captured before the checked test but is walked only when the
                ' domain node itself is unchecked.
                RootNode_Dclaration = RootNode_Master.FirstNode
                If (RootNode_Master.Checked = True) Then
                    ' Report1 always takes the domain name, whatever the enumeration mode.
                    If _reportSelection.ReportKey = "Report1" Then
                        _checkedGroupCount = _checkedGroupCount + 1
                        ReDim Preserve Temp2(_checkedGroupCount)
                        Temp2(_checkedGroupCount - 1) = RootNode_Master.Text
                        CG_3 = CG_3 + 1
                    ElseIf ADConnectionManager.EnumerationMode = 0 Then
                        _checkedGroupCount = _checkedGroupCount + 1
                        ReDim Preserve Temp2(_checkedGroupCount)
                        Temp2(_checkedGroupCount - 1) = RootNode_Master.Text
                        CG_3 = CG_3 + 1

                    ElseIf ADConnectionManager.EnumerationMode = 1 Then
                        'Report1 Not in ADConnectionManager.EnumerationMode , as it is AD objects

                        Dim DomainMachines = New Dictionary(Of String, String)()

                        ' The machines are read back from ADConnectionManager.DomainMachines after
                        ' the call, and its keys are the machine names.
                        ADConnectionManager.ShowStatusForAllDomains(RootNode_Master.Text, DomainMachines)
                        DomainMachines = (ADConnectionManager.DomainMachines)

                        ' Reports other than Report2 store only "\\machine" in Temp_Scan.
                        If _reportSelection.ReportKey <> "Report2" Then

                            For Each domainMachine As String In DomainMachines.Keys()
                                _checkedChildCount = _checkedChildCount + 1
                                ReDim Preserve Temp_Scan(_checkedChildCount)
                                Temp_Scan(_checkedChildCount - 1) = "\\" & domainMachine
                            Next

                        ElseIf _reportSelection.ReportKey = "Report2" Then
                            ' Report2 keeps two parallel lists. ServerInfo gets "\\machine" and
                            ' Temp_Scan gets "Domain\machine"; for example, domain CORP and
                            ' machine FS1 give "\\FS1" and "CORP\FS1".
                            For Each domainMachine As String In DomainMachines.Keys()

                                _checkedChildCount = _checkedChildCount + 1
                                ReDim Preserve Temp_Scan(_checkedChildCount)
                                ReDim Preserve ServerInfo(_checkedChildCount)
                                ServerInfo(_checkedChildCount - 1) = "\\" & domainMachine
                                Temp_Scan(_checkedChildCount - 1) = RootNode_Master.Text & "\" & domainMachine
                            Next

                        End If

                    End If
                Else
                    ' Checked child servers go into both Temp_Scan and ServerInfo as UNC paths at
                    ' the same index.
                    Do While Not (RootNode_Dclaration Is Nothing)
                        If (RootNode_Dclaration.Checked = True) Then
                            _checkedChildCount = _checkedChildCount + 1
                            ReDim Preserve Temp_Scan(_checkedChildCount)
                            ReDim Preserve ServerInfo(_checkedChildCount)
                            Temp_Scan(_checkedChildCount - 1) = "\\" & RootNode_Dclaration.Text
                            ServerInfo(_checkedChildCount - 1) = "\\" & RootNode_Dclaration.Text
                            CG_2 = CG_2 + 1
                        End If
                        RootNode_Dclaration = RootNode_Dclaration.NextNode()
                    Loop
                End If
                RootNode_Master = RootNode_Master.NextNode()
            Loop

            ' In mode 1, Report2 saves the UNC list ServerInfo, and every other report except
            ' Report1 saves Temp_Scan.
            If ADConnectionManager.EnumerationMode = 1 And _reportSelection.ReportKey <> "Report1" Then

                ReportHelpers.DeleteTableRows("tblReportConfig", StartupModule.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")

                SNo = Replace(_reportSelection.ReportKey, "Report", "")

                If _reportSelection.ReportKey = "Report2" Then

                    Call SaveReportSelections(_reportSelection.ReportKey, (SNo < 300), ServerInfo)

                Else

                    Call SaveReportSelections(_reportSelection.ReportKey, (SNo < 300), Temp_Scan)

                End If


            ElseIf ADConnectionManager.EnumerationMode = 1 And _reportSelection.ReportKey = "Report1" Then

                ReportHelpers.DeleteTableRows("tblReportConfig", StartupModule.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")

                SNo = Replace(_reportSelection.ReportKey, "Report", "")
                Call SaveReportSelections(_reportSelection.ReportKey, (SNo < 300), Temp2)
            ElseIf ADConnectionManager.EnumerationMode = 0 Then

                ReportHelpers.DeleteTableRows("tblReportConfig", StartupModule.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")

                SNo = Replace(_reportSelection.ReportKey, "Report", "")
                If _checkedGroupCount > 0 Then
                    Call SaveReportSelections(_reportSelection.ReportKey, (SNo < 300), Temp2)
                End If

                If _checkedChildCount > 0 Then
                    Call SaveReportSelections(_reportSelection.ReportKey, (SNo < 300), Temp_Scan)
                End If
            End If


        Else

            ' All-domains option: every top-level node is taken regardless of its check state, and
            ' child nodes are never visited.
            _checkedChildCount = 0
            _checkedGroupCount = 0

            RootNode_Master = tvwDomServers.Nodes.Item(0)

            Do While Not (RootNode_Master Is Nothing)

                ' For a non-domain report, mode 0 still collects domain names, while mode 1
                ' expands each domain into its machines as "\\machine".
                If _isDomainReport = False Then
                    If ADConnectionManager.EnumerationMode = 0 Then
                        _checkedGroupCount = _checkedGroupCount + 1
                        ReDim Preserve Temp2(_checkedGroupCount)
                        Temp2(_checkedGroupCount - 1) = RootNode_Master.Text

                    ElseIf ADConnectionManager.EnumerationMode = 1 Then

                        Dim MachineSyncInfo = New Dictionary(Of String, String)()

                        ADConnectionManager.ShowStatusForAllDomains(RootNode_Master.Text, MachineSyncInfo)
                        MachineSyncInfo = (ADConnectionManager.DomainMachines)

                        For Each machineName$ In MachineSyncInfo.Keys()

                            _checkedChildCount = _checkedChildCount + 1
                            ReDim Preserve Temp_Scan(_checkedChildCount)
                            Temp_Scan(_checkedChildCount - 1) = "\\" & machineName
                        Next
                    End If
                Else

                    If ADConnectionManager.EnumerationMode = 0 Then

                        _checkedGroupCount = _checkedGroupCount + 1
                        ReDim Preserve Temp2(_checkedGroupCount)
                        Temp2(_checkedGroupCount - 1) = RootNode_Master.Text

                    ElseIf ADConnectionManager.EnumerationMode = 1 Then

                        ' Report1 keeps the domain as a single entry even in mode 1, as on the
                        ' tree path.
                        If _reportSelection.ReportKey = "Report1" Then
                            _checkedGroupCount = _checkedGroupCount + 1
                            ReDim Preserve Temp2(_checkedGroupCount)
                            Temp2(_checkedGroupCount - 1) = RootNode_Master.Text

                        Else

                            Dim MachineSyncInfo = New Dictionary(Of String, String)()

                            ADConnectionManager.ShowStatusForAllDomains(RootNode_Master.Text, MachineSyncInfo)
                            MachineSyncInfo = (ADConnectionManager.DomainMachines)


                            If _reportSelection.ReportKey <> "Report2" Then

                                For Each machineName$ In MachineSyncInfo.Keys()

                                    _checkedChildCount = _checkedChildCount + 1
                                    ReDim Preserve Temp_Scan(_checkedChildCount)
                                    Temp_Scan(_checkedChildCount - 1) = "\\" & machineName

                                Next

                            Else

                                ' As on the tree path, Report2 keeps "\\machine" in ServerInfo and
                                ' "Domain\machine" in Temp_Scan at matching indices.
                                For Each machineName$ In MachineSyncInfo.Keys()

                                    _checkedChildCount = _checkedChildCount + 1
                                    ReDim Preserve Temp_Scan(_checkedChildCount)
                                    ReDim Preserve ServerInfo(_checkedChildCount)
                                    ServerInfo(_checkedChildCount - 1) = "\\" & machineName
                                    Temp_Scan(_checkedChildCount - 1) = RootNode_Master.Text & "\" & machineName

                                Next

                            End If

                        End If

                    End If

                End If

                RootNode_Master = RootNode_Master.NextNode()

            Loop

            ' Saving mirrors the tree path: in mode 0 each non-empty list is saved separately.
            If ADConnectionManager.EnumerationMode = 0 Then

                ' Same filter as the bracketed "[TaskName] is null" used elsewhere, written
                ' without brackets.
                ReportHelpers.DeleteTableRows("tblReportConfig", StartupModule.GObj_DataHandler.DbName("Reports"), "TaskName is null")

                SNo = Replace(_reportSelection.ReportKey, "Report", "")
                If _checkedGroupCount > 0 Then
                    Call SaveReportSelections(_reportSelection.ReportKey, (SNo < 300), Temp2)
                End If

                If _checkedChildCount > 0 Then
                    Call SaveReportSelections(_reportSelection.ReportKey, (SNo < 300), Temp_Scan)
                End If

            ElseIf ADConnectionManager.EnumerationMode = 1 Then

                ' Mode 1 is already known here, so only the report key chooses which list is
                ' saved.
                If ADConnectionManager.EnumerationMode = 1 And _reportSelection.ReportKey <> "Report1" Then
                    ReportHelpers.DeleteTableRows("tblReportConfig", StartupModule.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")
                    SNo = Replace(_reportSelection.ReportKey, "Report", "")

                    If _reportSelection.ReportKey = "Report2" Then

                        Call SaveReportSelections(_reportSelection.ReportKey, (SNo < 300), ServerInfo)

                    Else

                        Call SaveReportSelections(_reportSelection.ReportKey, (SNo < 300), Temp_Scan)

                    End If


                ElseIf ADConnectionManager.EnumerationMode = 1 And _reportSelection.ReportKey = "Report1" Then
                    ReportHelpers.DeleteTableRows("tblReportConfig", StartupModule.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")
                    SNo = Replace(_reportSelection.ReportKey, "Report", "")
                    Call SaveReportSelections(_reportSelection.ReportKey, (SNo < 300), Temp2)
                End If

            End If

        End If

        ' The late-bound reports object shares the data handler, and GStr_Tab is set to, for
        ' example, "Reports-Report5" before the criteria question is asked.
        ReportProfiler = New NTFSAuditorManager.Reports()
        ReportProfiler.GObj_DataHandler = StartupModule.GObj_DataHandler
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-" & _reportSelection.ReportKey
        ServerStatus = ReportProfiler.IsCriteriaRequiredToCollect(_reportSelection.ReportKey)

        ' When account criteria are needed, each checked node of tvwAccounts adds an entry to rc
        ' and may replace the scan target.
        If ServerStatus = True Then

            CG_2 = 0

            For CG_3 = 0 To tvwAccounts.Nodes.Count - 1 Step 1

                Temp3 = ""
                If tvwAccounts.Nodes.Item(CG_3).Checked = True Then
                    ' rc grows to CG_3 + 1 so that index CG_3 always fits, and unchecked nodes
                    ' leave Nothing slots. For example, checking nodes 0 and 2 gives four slots,
                    ' filled at 0 and 2.
                    ReDim Preserve rc(CG_3 + 1)
                    ' The node Tag acts as a prefix. An empty Tag stores ".." followed by the full
                    ' text, so "CORP\Admins" becomes "..CORP\Admins". Otherwise the Tag is joined
                    ' to the text after the first backslash, giving Tag & "Admins".
                    Temp1 = tvwAccounts.Nodes.Item(CG_3).Tag
                    If Temp1 = "" Then
                        Temp3 = tvwAccounts.Nodes.Item(CG_3).Text
                    Else
                        Temp3 = Mid(tvwAccounts.Nodes.Item(CG_3).Text, CInt(InStr(tvwAccounts.Nodes.Item(CG_3).Text, "\")) + 1)
                    End If
                    rc(CG_3) = IIf(Temp1 = "", ".." & Temp3, Temp1 & Temp3)

                    ' Only the first character of the Tag is tested: "D" makes the account's
                    ' domain the target, and "S" makes its server the target. Each such account
                    ' resets the counters and saves on its own, without a prior delete, so the
                    ' final lists reflect the last D- or S-tagged account checked.
                    If Strings.Left(Temp1, CInt("1")) = "D" Then
                        _checkedGroupCount = 0
                        _checkedChildCount = 0
                        Temp_Entry(0) = Mid(tvwAccounts.Nodes.Item(CG_3).Text, 1, InStr(tvwAccounts.Nodes.Item(CG_3).Text, "\") - 1)
                        Temp_Entry(0) = ""

                        If Len(Trim(Temp_Entry(0))) <> 0 Then
                            _checkedChildCount = 1
                            Temp_Scan = New Object(0) {}
                            Temp_Scan(0) = "\\" & Temp_Entry(0)
                            Call SaveReportSelections(_reportSelection.ReportKey, False, Temp_Scan)

                        Else
                            ' The text before the first backslash becomes the only domain. For
                            ' example, "CORP\Admins" sets Temp2(0) = "CORP", and Temp2 keeps a
                            ' second empty slot.
                            _checkedGroupCount = 1
                            _checkedChildCount = 0
                            Temp2 = New Object(_checkedGroupCount) {}
                            Temp2(0) = Mid(tvwAccounts.Nodes.Item(CG_3).Text, 1, InStr(tvwAccounts.Nodes.Item(CG_3).Text, "\") - 1)
                            Call SaveReportSelections(_reportSelection.ReportKey, False, Temp2)
                        End If

                    ElseIf Strings.Left(Temp1, CInt("1")) = "S" Then
                        ' For a server account the prefix becomes a UNC path: "SRV01\Users" gives
                        ' Temp_Scan = {"\\SRV01"}.
                        _checkedGroupCount = 0
                        _checkedChildCount = 1
                        Temp_Scan = New Object(0) {}
                        Temp_Scan(0) = "\\" & Mid(tvwAccounts.Nodes.Item(CG_3).Text, 1, InStr(tvwAccounts.Nodes.Item(CG_3).Text, "\") - 1)
                        Call SaveReportSelections(_reportSelection.ReportKey, False, Temp_Scan)

                    End If
                    CG_2 = CG_2 + 1
                End If
            Next

            ' If criteria are required but no account is checked, _reportSelection is left
            ' untouched and the dialog stays open with redraw released, so accounts can still be
            ' chosen.
            If Not rc Is Nothing Then
                _reportSelection.DomainCounter = _checkedGroupCount
                _reportSelection.ServerCounter = _checkedChildCount
                _reportSelection.GroupsRequired = True
                _reportSelection.DomainList = Temp2
                _reportSelection.ServerList = Temp_Scan
                _reportSelection.GroupsList = rc
                _reportSelection.IsDialogCancelled = False
                ReportHelpers.LockWindowUpdate(0)


                Me.Close()
            Else
                ReportHelpers.LockWindowUpdate(0)
            End If

        Else

            ' Without account criteria, rc is still Nothing here, so GroupsList is set to Nothing
            ' and GroupsRequired to False.
            _reportSelection.DomainCounter = _checkedGroupCount
            _reportSelection.ServerCounter = _checkedChildCount
            _reportSelection.GroupsRequired = False
            _reportSelection.DomainList = Temp2
            _reportSelection.ServerList = Temp_Scan
            _reportSelection.GroupsList = rc
            _reportSelection.IsDialogCancelled = False
            ReportHelpers.LockWindowUpdate(0)

            Me.Close()

        End If

        ' These lines run even after Close, because Close returns and the method continues. The
        ' profiler's sort setting is copied to the module before its reference is dropped.
        StartupModule.gblnSortColumn2 = ReportProfiler.MergeColumn2
        ReportProfiler = Nothing
        Cursor.Current = Cursors.Default

        ' Only the local references are released; _reportSelection keeps the arrays assigned to
        ' it.
        Temp_Scan = Nothing
        Temp2 = Nothing

    End Sub

End Class
End Namespace
