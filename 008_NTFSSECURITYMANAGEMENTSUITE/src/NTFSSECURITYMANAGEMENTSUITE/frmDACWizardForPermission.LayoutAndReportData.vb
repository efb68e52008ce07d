' Builds the domain, server and credential lists for the chosen report from the domain tree view,
' stores them on _reportSelection, and then closes the wizard. One of two passes runs. When
' optDomServers1 is checked, only checked domains and the checked servers under any domain are
' taken. Otherwise every top-level domain node is taken and, in ADModeEnumeration, may be expanded
' into its machines. The lists are parallel arrays grown one slot at a time, with credentials from
' ADConnectionManager, while the enumeration mode and report key decide which arrays are filled
' and which one goes to ADTableZap. The form fields _domainCount and _serverCount are the shared
' counters, and window painting stays locked for the whole run.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form


    Private Sub CollectReportData()
        ' Any statement that raises an error is skipped and execution carries on with the next
        ' one, so a failed lookup or late-bound call leaves its slot unfilled instead of stopping
        ' the report; code added to this method behaves the same way.
        On Error Resume Next

        Dim arrselDomain(0) As String
        Dim varComputerName As Object = Nothing
        Dim varUserName As Object = Nothing
        Dim varDomain As Object = Nothing
        Dim varDomainName As Object = Nothing
        Dim varDomainUserName As Object = Nothing
        Dim varDomainPassword As Object = Nothing
        Dim varServerUserName As Object = Nothing
        Dim varServerPassword As Object = Nothing

        Dim objTvwDomNode As Windows.Forms.TreeNode = Nothing
        Dim objTvwSubNode As Windows.Forms.TreeNode = Nothing

        ' Nothing in this method fills arrselGroup, so GroupsList is handed Nothing.
        Dim arrselGroup As String() = Nothing

        ' Keys are machine names and values are the domain each machine belongs to, as read back
        ' with TryGetValue below. It gathers servers from every domain node before any of them is
        ' copied into the arrays.
        Dim htServer As New System.Collections.Generic.Dictionary(Of String, String)

        Me.Refresh()

        Cursor.Current = Cursors.WaitCursor
        ' Suppresses drawing of the form until LockWindowUpdate(0) near the end, so any early exit
        ' placed between the two calls would leave the window frozen.
        NtfsSecurityReports.ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32) 'Lock the window for refreshing

        ' Selected-items pass: only checked domains and checked servers count, whereas the Else
        ' branch takes every domain node.
        If optDomServers1.Checked = True Then

            _domainCount = 0
            _serverCount = 0

            ' Each array is sized to its counter plus one, so with both counters at zero each
            ' array holds one empty slot; the counters, not the array lengths, say how many
            ' entries are real.
            ReDim Preserve varComputerName(_serverCount)
            ReDim Preserve varDomain(_domainCount)
            ReDim Preserve varDomainUserName(_domainCount)
            ReDim Preserve varDomainPassword(_domainCount)
            ReDim Preserve varServerUserName(_serverCount)
            ReDim Preserve varServerPassword(_serverCount)

            ' With an empty tree, Item(0) raises an error that is resumed past, objTvwDomNode
            ' stays Nothing and the walk below is skipped.
            objTvwDomNode = tvwDomServers.Nodes.Item(0)
            Dim mCounter As Int16 = 0
            Dim DomainCounter As Int16 = 0


            Do While objTvwDomNode IsNot Nothing

                ' The children of each top-level domain node are handed one by one to
                ' GetSelectedServersInTreeView together with the shared dictionary.
                objTvwSubNode = objTvwDomNode.FirstNode()

                ' A node showing the domainerror image is treated like an unchecked one: it is
                ' never added as a whole domain, but the Else branch still gathers the checked
                ' servers under it.
                If objTvwDomNode.Checked = True AndAlso Not objTvwDomNode.ImageKey = "domainerror" Then
                    If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                        Dim intServersBefore As Integer = htServer.Count
                        Do While objTvwSubNode IsNot Nothing
                            GetSelectedServersInTreeView(objTvwSubNode, htServer)
                            objTvwSubNode = objTvwSubNode.NextNode()
                        Loop
                        ' htServer gathers servers across all domain nodes, so only the servers
                        ' added under this node count. When none was selected here, the checked
                        ' domain is added as a whole.
                        If htServer.Count = intServersBefore Then

                            ' Example: the first whole domain raises _domainCount to 1, resizes
                            ' the three domain arrays to upper bound 1 and writes slot 0, which
                            ' leaves slot 1 as the spare.
                            _domainCount = _domainCount + 1
                            ReDim Preserve varDomain(_domainCount)
                            ReDim Preserve varDomainUserName(_domainCount)
                            ReDim Preserve varDomainPassword(_domainCount)

                            ' The credential strings start empty, so a lookup that fails under On
                            ' Error Resume Next stores empty strings in the slots.
                            Dim strDomainUserName As String = String.Empty
                            Dim strDomainPassword As String = String.Empty

                            varDomain(_domainCount - 1) = objTvwDomNode.Text
                            mCounter = mCounter + 1
                            ADConnectionManager.GetUserNamePasswordForDomain(objTvwDomNode.Text, strDomainUserName, strDomainPassword)
                            varDomainUserName(_domainCount - 1) = strDomainUserName
                            varDomainPassword(_domainCount - 1) = strDomainPassword

                        End If
                    ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                        Dim ht As New Dictionary(Of String, String)
                        ' ht is replaced by ADConnectionManager.DomainMachines straight after the
                        ' status call, so the dictionary passed in is not the one kept.
                        ADConnectionManager.ShowStatusForAllDomains(objTvwDomNode.Text, ht)
                        ht = ADConnectionManager.DomainMachines

                        ' For Report2, Report3, Report5, Report6 and Report7, a checked domain in
                        ' this mode records nothing in this pass, neither its servers nor the
                        ' domain itself.
                        If Not (_reportSelection.ReportKey = "Report2" Or
                                _reportSelection.ReportKey = "Report3" Or
                                _reportSelection.ReportKey = "Report5" Or
                                _reportSelection.ReportKey = "Report6" Or
                                _reportSelection.ReportKey = "Report7"
                                ) Then

                            Dim intServersBefore As Integer = htServer.Count
                            Do While objTvwSubNode IsNot Nothing
                                GetSelectedServersInTreeView(objTvwSubNode, htServer)
                                objTvwSubNode = objTvwSubNode.NextNode()
                            Loop
                            If htServer.Count = intServersBefore Then

                                _domainCount = _domainCount + 1
                                ReDim Preserve varDomain(_domainCount)
                                ReDim Preserve varDomainUserName(_domainCount)
                                ReDim Preserve varDomainPassword(_domainCount)

                                Dim strDomainUserName As String = String.Empty
                                Dim strDomainPassword As String = String.Empty

                                varDomain(_domainCount - 1) = objTvwDomNode.Text
                                mCounter = mCounter + 1
                                ADConnectionManager.GetUserNamePasswordForDomain(objTvwDomNode.Text, strDomainUserName, strDomainPassword)
                                varDomainUserName(_domainCount - 1) = strDomainUserName
                                varDomainPassword(_domainCount - 1) = strDomainPassword
                            End If
                        End If

                    End If
                Else
                    ' Domains that are unchecked or in error still contribute whichever of their
                    ' servers are checked.
                    Do While objTvwSubNode IsNot Nothing
                        GetSelectedServersInTreeView(objTvwSubNode, htServer)
                        objTvwSubNode = objTvwSubNode.NextNode()
                    Loop

                End If
                ' NextNode returns Nothing after the last top-level node, which ends the walk, so
                ' objTvwDomNode is Nothing from here on.
                objTvwDomNode = objTvwDomNode.NextNode()
            Loop
            If htServer.Count > 0 Then

                ' Each gathered server adds one server entry and also one domain entry for its own
                ' domain. Example: one whole domain plus servers A and B of domain D gives
                ' _domainCount 3 and _serverCount 2, with D appearing twice in varDomain.
                For Each strMachine As String In htServer.Keys
                    _serverCount = _serverCount + 1
                    ReDim Preserve varComputerName(_serverCount)
                    ReDim Preserve varServerUserName(_serverCount)
                    ReDim Preserve varServerPassword(_serverCount)

                    Dim strDomainName As String = String.Empty
                    Dim strDomainPassword As String = String.Empty
                    Dim strDomain As String = String.Empty

                    varComputerName(_serverCount - 1) = strMachine
                    ' The dictionary value is the server's domain, used both for the credential
                    ' lookup and as the matching domain entry.
                    htServer.TryGetValue(strMachine, strDomain)
                    ADConnectionManager.GetUserNamePasswordForDomain(strDomain, strDomainName, strDomainPassword)

                    ' Server credentials are the ones stored for the server's domain; no
                    ' per-machine account is looked up.
                    varServerUserName(_serverCount - 1) = strDomainName
                    varServerPassword(_serverCount - 1) = strDomainPassword

                    _domainCount = _domainCount + 1
                    ReDim Preserve varDomain(_domainCount)
                    ReDim Preserve varDomainUserName(_domainCount)
                    ReDim Preserve varDomainPassword(_domainCount)

                    Dim strDomName As String = String.Empty
                    Dim strDomPassword As String = String.Empty

                    varDomain(_domainCount - 1) = strDomain
                    mCounter = mCounter + 1
                    ADConnectionManager.GetUserNamePasswordForDomain(objTvwDomNode.Text, strDomName, strDomPassword)

                    ' The domain credential slots receive strDomainName and strDomainPassword, the
                    ' values returned by the first lookup in this iteration.
                    varDomainUserName(_domainCount - 1) = strDomainName
                    varDomainPassword(_domainCount - 1) = strDomainPassword

                Next


            End If


            ' ADTableZap is called on one array chosen by mode and report key. In
            ' NTFS_DOMAIN_ENUMERATION mode it runs on the domain list and on the computer list,
            ' each only when its counter is above zero.
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                If _domainCount > 0 Then
                    Call ADTableZap(varDomain)
                End If
                If _serverCount > 0 Then
                    Call ADTableZap(varComputerName)
                End If
            ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration And Not (_reportSelection.ReportKey = "Report1" Or
                                                                                          _reportSelection.ReportKey = "Report4") Then
                ' Reports 2, 3, 5, 6 and 7 pass varDomainName, and the other reports outside
                ' Report1 and Report4 pass the computer list.
                If (_reportSelection.ReportKey = "Report2" Or
                                _reportSelection.ReportKey = "Report3" Or
                                _reportSelection.ReportKey = "Report5" Or
                                _reportSelection.ReportKey = "Report6" Or
                                _reportSelection.ReportKey = "Report7"
                                ) Then

                    Call ADTableZap(varDomainName)

                Else

                    Call ADTableZap(varComputerName)

                End If

            ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration And
                    (_reportSelection.ReportKey = "Report1" Or
                    _reportSelection.ReportKey = "Report4") Then
                ' Report1 and Report4 in ADModeEnumeration work on the domain list.
                Call ADTableZap(varDomain)
            End If

        Else

            ' All-items pass: every top-level domain node is used whether it is checked or not.
            _serverCount = 0
            _domainCount = 0
            objTvwDomNode = tvwDomServers.Nodes.Item(0)

            Do While objTvwDomNode IsNot Nothing
                ' _isProcessing only changes how ADModeEnumeration domains are expanded; in
                ' NTFS_DOMAIN_ENUMERATION mode both branches record the domain and its credentials
                ' the same way.
                If _isProcessing = False Then
                    If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                        _domainCount = _domainCount + 1
                        ReDim Preserve varDomain(_domainCount)
                        varDomain(_domainCount - 1) = objTvwDomNode.Text
                        ReDim Preserve varDomainUserName(_domainCount)
                        ReDim Preserve varDomainPassword(_domainCount)

                        Dim strDomainUserName As String = String.Empty
                        Dim strDomainPassword As String = String.Empty

                        ADConnectionManager.GetUserNamePasswordForDomain(objTvwDomNode.Text, strDomainUserName, strDomainPassword)
                        varDomainUserName(_domainCount - 1) = strDomainUserName
                        varDomainPassword(_domainCount - 1) = strDomainPassword

                    ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                        Dim ht As New Dictionary(Of String, String)
                        ADConnectionManager.ShowStatusForAllDomains(objTvwDomNode.Text, ht)
                        ht = ADConnectionManager.DomainMachines
                        ' Every machine of the domain becomes a server entry with its domain's
                        ' credentials. No domain entry is written in this branch, so it leaves
                        ' _domainCount unchanged.
                        For Each strMachine As String In ht.Keys

                            _serverCount = _serverCount + 1
                            ReDim Preserve varComputerName(_serverCount)
                            ReDim Preserve varServerUserName(_serverCount)
                            ReDim Preserve varServerPassword(_serverCount)

                            Dim strDomainName As String = String.Empty
                            Dim strDomainPassword As String = String.Empty
                            Dim strDomain As String = String.Empty

                            ' Names get a leading double backslash, the UNC server form. Names
                            ' from the selected pass are stored exactly as the dictionary holds
                            ' them.
                            varComputerName(_serverCount - 1) = "\\" & strMachine
                            ht.TryGetValue(strMachine, strDomain)
                            ADConnectionManager.GetUserNamePasswordForDomain(strDomain, strDomainName, strDomainPassword)

                            varServerUserName(_serverCount - 1) = strDomainName
                            varServerPassword(_serverCount - 1) = strDomainPassword
                        Next
                    End If
                Else
                    If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                        _domainCount = _domainCount + 1
                        ReDim Preserve varDomain(_domainCount)
                        varDomain(_domainCount - 1) = objTvwDomNode.Text
                        ReDim Preserve varDomainUserName(_domainCount)
                        ReDim Preserve varDomainPassword(_domainCount)

                        Dim strDomainUserName As String = String.Empty
                        Dim strDomainPassword As String = String.Empty

                        ADConnectionManager.GetUserNamePasswordForDomain(objTvwDomNode.Text, strDomainUserName, strDomainPassword)
                        varDomainUserName(_domainCount - 1) = strDomainUserName
                        varDomainPassword(_domainCount - 1) = strDomainPassword

                    ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then

                        ' Report1 and Report4 need only the domain name, so only varDomain is
                        ' resized and the credential arrays keep their current size.
                        If _reportSelection.ReportKey = "Report1" Or
                            _reportSelection.ReportKey = "Report4" Then
                            _domainCount = _domainCount + 1
                            ReDim Preserve varDomain(_domainCount)
                            varDomain(_domainCount - 1) = objTvwDomNode.Text
                        Else
                            ' Receives every list together with both counters and this domain's
                            ' name.
                            Call GetAllInDomainServersFormat(objTvwDomNode.Text, varComputerName, varDomain, varDomainName, _serverCount, _domainCount, varDomainUserName, varDomainPassword, varServerUserName, varServerPassword)
                        End If
                    End If
                End If

                objTvwDomNode = objTvwDomNode.NextNode()

            Loop

            ' Picks the array for ADTableZap with the same rules as the selected pass.
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                If _domainCount > 0 Then
                    Call ADTableZap(varDomain)
                End If
                If _serverCount > 0 Then
                    Call ADTableZap(varComputerName)
                End If
            ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration And Not (_reportSelection.ReportKey = "Report1" Or
                                                                                          _reportSelection.ReportKey = "Report4") Then
                    If _reportSelection.ReportKey = "Report2" Or
                    _reportSelection.ReportKey = "Report3" Or
                    _reportSelection.ReportKey = "Report5" Or
                    _reportSelection.ReportKey = "Report6" Or
                    _reportSelection.ReportKey = "Report7" Then

                        Call ADTableZap(varDomainName)
                    Else
                        Call ADTableZap(varComputerName)
                    End If

                ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration And
                    (_reportSelection.ReportKey = "Report1" Or
                     _reportSelection.ReportKey = "Report4") Then
                    Call ADTableZap(varDomain)
                End If
            End If
        End If

        ' Declared As Object, so the member calls on this NTFSAuditorManager.Reports instance are
        ' resolved late, at run time.
        Dim ObjDataHdlr As Object = New NTFSAuditorManager.Reports
        ObjDataHdlr.GObj_DataHandler = NtfsSecurityReports.StartupModule.GObj_DataHandler
        ' The tab name is Reports- followed by the key, for example Reports-Report4, and the
        ' report object shares the startup module's data handler set just above.
        NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Tab = "Reports-" & _reportSelection.ReportKey


        Dim BoolPermissions As Boolean = ObjDataHdlr.IsCriteriaRequiredToCollect(_reportSelection.ReportKey)

        ' The counters give the number of real entries while each array carries a trailing spare
        ' slot, so readers should loop to the counter rather than to the array length.
        _reportSelection.DomainCounter = _domainCount
        _reportSelection.ServerCounter = _serverCount
        _reportSelection.GroupsRequired = True
        _reportSelection.DomainList = varDomain
        _reportSelection.ServerList = varComputerName
        ' GroupsRequired is set True while GroupsList is Nothing, because this method gathers no
        ' group selection.
        _reportSelection.GroupsList = arrselGroup
        _reportSelection.IsDialogCancelled = False
        _reportSelection.DomainUserNameList = varDomainUserName
        _reportSelection.DomainPasswordList = varDomainPassword
        _reportSelection.ServerUserNameList = varServerUserName
        _reportSelection.ServerPasswordList = varServerPassword
        ' Passing 0 releases the paint lock taken at the start; this happens before the form
        ' closes.
        NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0)
        Me.Close()

        ' Runs after Close, using only the report object and shared module state rather than any
        ' control on the form.
        NtfsSecurityReports.StartupModule.gblnSortColumn2 = ObjDataHdlr.MergeColumn2
        ObjDataHdlr = Nothing

        ' Restores the cursor that was switched to the wait cursor at the start.
        Cursor.Current = Cursors.Default


        varComputerName = Nothing
        varDomain = Nothing

    End Sub

End Class
End Namespace
