' Gathers the servers a user has checked in the selection trees, and fills the
' configured-file-server tree, for the enterprise selection form. CollectSelectedEvalServers walks
' the root nodes and hands each one to SearchSubNodes. SearchSubNodes recurses through the tree
' and passes checked nodes to AddSelecetedPermisisonstoDictionary, which builds a map from server
' to parent text. AddCheckedServersToSelected and SearchSubNodesForComputers instead copy checked
' server nodes into tvwSelected and collect bare server names, and the domain-report flag of
' gobjReportInfo limits how many nodes they copy. FillFileServerIntoTreeview builds the tree from
' ADConnectionManager.ConnectionTable, and the tree-walking and filling methods other than
' AddCheckedServersToSelected log exceptions through WriteToLog instead of raising them.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Friend Class EnterpriseSelectionForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the caller's dictionary in place and does not clear it first, so entries from an
    ''' earlier call remain. A root node may be offered here and again inside SearchSubNodes; the
    ''' duplicate-key check in AddSelecetedPermisisonstoDictionary absorbs the repeat.
    ''' </summary>
    Public Sub CollectSelectedEvalServers(ByRef tvwItems As TreeView, ByRef SelectedComputers As Dictionary(Of String, String))

        Try

            For Each CurrentNode As TreeNode In tvwItems.Nodes

                If CurrentNode.Checked Then
                    AddSelecetedPermisisonstoDictionary(CurrentNode, SelectedComputers)
                End If
                SearchSubNodes(CurrentNode, SelectedComputers)
            Next
        Catch ex As Exception
            ' An exception ends the walk early, and entries already added stay in the dictionary.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterprise", "CollectSelectedEvalServers")
        End Try

    End Sub

    ''' <summary>
    ''' Records only nodes whose Tag reads "server" in any letter case; an untagged node gives a
    ''' Nothing tag, which never matches. The key is the node text, and the value is the parent's
    ''' text, or an empty string for a root node. The first entry for a server name wins, so a
    ''' second node with the same text under another parent keeps the first parent.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))

        Dim FileServer As String = String.Empty
        Dim ItemType As String = String.Empty
        Dim DomainName As String = String.Empty

        Try

            ItemType = CStr(CurrentNode.Tag)

            If String.Equals("server", ItemType, StringComparison.InvariantCultureIgnoreCase) Then
                FileServer = CurrentNode.Text
                If CurrentNode.Parent IsNot Nothing Then
                    DomainName = CurrentNode.Parent.Text
                End If
                If (Not SelectedComputers.ContainsKey(FileServer)) Then
                    SelectedComputers.Add(FileServer, DomainName)
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterprise", "AddSelecetedPermisisonstoList")
        End Try
    End Sub


    ''' <summary>
    ''' Depth-first recursion: each child is offered to AddSelecetedPermisisonstoDictionary before
    ''' its own subtree is searched. The recursive call offers it again as PresentNode, so
    ''' duplicates rely on the key check.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Try
            If PresentNode.Checked Then
                AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each subnode As TreeNode In PresentNode.Nodes
                    If subnode.Checked Then
                        AddSelecetedPermisisonstoDictionary(subnode, SelectedComputers)
                    End If
                    SearchSubNodes(subnode, SelectedComputers)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterprise", "SearchSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Starts a sibling walk from every child of CurrentNode and follows NextNode to the last
    ''' sibling. A child is therefore reached from its own start and again from each earlier
    ''' sibling's start; the server-name collection ignores these repeats.
    ''' </summary>
    Private Sub AddCheckedServersToSelected(ByRef CurrentNode As TreeNode, ByRef IsstandardReport As Boolean)
        Dim subnode As TreeNode
        Dim coll As New Collection

        For Each selectedNode As TreeNode In CurrentNode.Nodes
            subnode = selectedNode
            ' Reset for each starting child. In domain standard reports, at most one checked
            ' server per sibling walk goes to tvwSelected.
            Dim blnAddedDomain As Boolean = False
            While subnode IsNot Nothing
                If subnode.Checked Then
                    ' Set by any checked node, whether it is a server or not.
                    _hasCheckedNodes = True
                    If gobjReportInfo.IsDomainReport And IsstandardReport Then
                        If Not blnAddedDomain Then
                            If subnode.Tag = "server" Then
                                tvwSelected.Nodes.Add(subnode.Name, subnode.Text)
                                blnAddedDomain = True
                            End If
                        End If
                    Else
                        If subnode.Tag = "server" Then
                            tvwSelected.Nodes.Add(subnode.Name, subnode.Text)
                        End If
                    End If
                    If subnode.Tag = "server" Then
                        ' Strips everything up to the first backslash: for "Dcorp\FS01", InStr
                        ' gives 6 and Mid from 7 gives "FS01". A name without a backslash has
                        ' InStr 0 and is kept whole. The stripped name serves as both key and
                        ' item, so Contains guards against repeats.
                        If Not coll.Contains(Mid(subnode.Name, InStr(subnode.Name, "\") + 1)) Then
                            coll.Add(Mid(subnode.Name, InStr(subnode.Name, "\") + 1), Mid(subnode.Name, InStr(subnode.Name, "\") + 1))
                        End If
                    End If
                End If
                subnode = subnode.NextNode
            End While
        Next
        ' Only a domain standard report with at least one checked server replaces the domain's
        ' hosts and sets its scan options, keyed by CurrentNode's text.
        If IsstandardReport And gobjReportInfo.IsDomainReport Then
            If coll.Count > 0 Then
                Me.ReplaceDomainHosts(CurrentNode.Text, coll)
                Me.SetDomainScanOptions(tvwApplyToReports, CurrentNode.Text, 1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Follows the same copying rules as AddCheckedServersToSelected, but recurses and uses a List.
    ''' Because blnaddedDomain is local, the one-server limit for domain standard reports covers
    ''' PresentNode and its direct children within a single call and starts fresh in each recursive
    ''' call.
    ''' </summary>
    Public Sub SearchSubNodesForComputers(ByRef PresentNode As TreeNode, ByRef colServers As List(Of String), ByRef blnStandardReport As Boolean)
        Try
            Dim blnaddedDomain As Boolean
            If PresentNode.Checked Then
                _hasCheckedNodes = True
                If gobjReportInfo.IsDomainReport And blnStandardReport Then
                    If Not blnaddedDomain Then
                        If PresentNode.Tag = "server" Then
                            tvwSelected.Nodes.Add(PresentNode.Name, PresentNode.Text)
                            blnaddedDomain = True
                        End If
                    End If
                Else
                    If PresentNode.Tag = "server" Then
                        tvwSelected.Nodes.Add(PresentNode.Name, PresentNode.Text)
                    End If
                End If
                If PresentNode.Tag = "server" Then
                    If Not colServers.Contains(Mid(PresentNode.Name, InStr(PresentNode.Name, "\") + 1)) Then
                        colServers.Add(Mid(PresentNode.Name, InStr(PresentNode.Name, "\") + 1))
                    End If
                End If

            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each subnode As TreeNode In PresentNode.Nodes
                    If subnode.Checked Then
                        _hasCheckedNodes = True
                        If gobjReportInfo.IsDomainReport And blnStandardReport Then
                            If Not blnaddedDomain Then
                                If subnode.Tag = "server" Then
                                    tvwSelected.Nodes.Add(subnode.Name, subnode.Text)
                                    blnaddedDomain = True
                                End If
                            End If
                        Else
                            If subnode.Tag = "server" Then
                                tvwSelected.Nodes.Add(subnode.Name, subnode.Text)
                            End If
                        End If
                        If subnode.Tag = "server" Then
                            If Not colServers.Contains(Mid(subnode.Name, InStr(subnode.Name, "\") + 1)) Then
                                colServers.Add(Mid(subnode.Name, InStr(subnode.Name, "\") + 1))
                            End If
                        End If
                    End If
                    ' The child is tested again as PresentNode inside this call, and colServers
                    ' skips the repeated name.
                    SearchSubNodesForComputers(subnode, colServers, blnStandardReport)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterprise", "SearchSubNodesForComputers")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the configured file servers to the TreeView
    ''' </summary>
    ''' <param name="tvwitems">TreeView to bind Data</param>
    Private Sub FillFileServerIntoTreeview(ByRef tvwitems As TreeView, Optional ByVal blnDisplayEnterprise As Boolean = False)
        Try

            With tvwitems

                Dim Forestlist As System.Windows.Forms.TreeNode
                Forestlist = New TreeNode
                ' The image keys used below come from the main form's 16-pixel image list.
                .ImageList = My.Forms.MainForm.img16by16
                ' Outside enterprise display, the tree is rebuilt from scratch with a bold root.
                ' In enterprise display the root must already exist; otherwise the lookup below
                ' yields Nothing, and the resulting exception is logged.
                If Not blnDisplayEnterprise Then
                    .Nodes.Clear()
                    If Not .Nodes.ContainsKey("Configured File Servers") Then

                        .Nodes.Add("Configured File Servers", "Configured File Servers", "net", "net")
                        .Nodes.Item("Configured File Servers").NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                    End If

                End If

                .Nodes.Item("Configured File Servers").Nodes.Clear()

                For Each drFileServer As DataRow In ADConnectionManager.ConnectionTable.Rows
                    ' Only rows whose IsServer is non-null and True become nodes. The null test
                    ' comes first because comparing DBNull to True would throw.
                    If Not IsDBNull(drFileServer.Item("IsServer")) AndAlso drFileServer.Item("IsServer") = True Then
                        ' On a worker thread, the node is added through Invoke, which runs
                        ' synchronously on the UI thread, keyed with "D", the forest name, a
                        ' backslash and the server name. On the UI thread, the node goes under
                        ' Nodes.Item(0) with the plain server key and a different image, and its
                        ' Name is then set to the same composite form that later methods split at
                        ' the backslash.
                        If (.InvokeRequired) Then
                            .Invoke(New MethodInvoker(Sub()

                                                          Forestlist = .Nodes.Item("Configured File Servers").Nodes.Add("D" & drFileServer("Forest Name").ToString() & "\" & drFileServer(0).ToString(), drFileServer(0).ToString(), "greencomputers", "greencomputers")
                                                          Forestlist.Name = "D" & drFileServer("Forest Name").ToString() & "\" & drFileServer(0).ToString()
                                                          Forestlist.Tag = drFileServer("Forest Name").ToString()
                                                      End Sub))
                        Else

                            Forestlist = .Nodes.Item(0).Nodes.Add(drFileServer(0).ToString(), drFileServer(0).ToString(), "unchecked1", "unchecked1")
                            Forestlist.Name = "D" & drFileServer("Forest Name").ToString() & "\" & drFileServer(0).ToString()
                            Forestlist.Tag = drFileServer("Forest Name").ToString()
                        End If
                    End If
                Next

                ' The link node is added in both branches. With no servers it is the only child,
                ' so Nodes(0) addresses it; otherwise it is looked up by key and sits after the
                ' servers. The early return has the same effect as falling through.
                If .Nodes.Item(0).Nodes.Count = 0 Then
                    .Nodes.Item("Configured File Servers").Nodes.Add("Click here to add servers", "Click here to add servers")
                    .Nodes.Item("Configured File Servers").Nodes(0).ForeColor = Color.Blue
                    .Nodes.Item("Configured File Servers").Nodes(0).NodeFont = New Font("Microsoft Sans Serif", 8, FontStyle.Underline)
                    Return
                Else
                    .Nodes.Item("Configured File Servers").Nodes.Add("Click here to add servers", "Click here to add servers")
                    .Nodes.Item("Configured File Servers").Nodes.Item("Click here to add servers").ForeColor = Color.Blue
                    .Nodes.Item("Configured File Servers").Nodes.Item("Click here to add servers").NodeFont = New Font("Microsoft Sans Serif", 8, FontStyle.Underline)
                End If

            End With

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-frmEnterprise", "FillFileServerIntoTreeview")
        End Try
    End Sub


    ''' <summary>
    ''' Shows Tooltips for Computer or Profile Process
    ''' </summary>
    Private Sub ShowComputerProfileTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles InfoButton.Click
        ' The scan-profile combo is passed for both control arguments.
        ReportHelpers.ShowTipForComputerProfile(InfoToolTip, cboScanProfiles, cboScanProfiles)
    End Sub

    ''' <summary>
    ''' Enables the enterprise tree according to the selected scan option
    ''' </summary>

    Private Sub OnScanOptionChanged2(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optScanOption0.CheckedChanged

        ' Only optScanOption0 is handled, but unchecking it also fires CheckedChanged, so
        ' switching to option 1 lands in the ElseIf. The profile combo stays enabled for both
        ' options, while the enterprise tree is enabled only for option 0. With neither option
        ' checked, nothing changes.
        If optScanOption0.Checked Then


            tvwEnterprise.Enabled = True
            cboScanProfiles.Enabled = True

        ElseIf optScanOption1.Checked Then

            tvwEnterprise.Enabled = False
            cboScanProfiles.Enabled = True

        End If

    End Sub

End Class
End Namespace
