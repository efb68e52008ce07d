' Builds a TreeView of the computers listed in saved scan profiles, under a "Scan Profile
' (Computers)" node with one child node per profile. For each profile name from GetSavedProfiles,
' it asks ComputerBrowser.AppHelpers for the profile's domains and then for each domain's
' computers. Computer nodes are added only when ABWithRoot is False; otherwise only the root
' network node is added, expanded and selected. Redrawing is locked and the Processing flag is set
' for the whole fill.
Namespace NtfsSecurityReports
Partial Module ReportHelpers



    ' PROFILES



    Public Sub FillTreeWithScanProfileComputers(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
        Dim i_p As Short
        Dim tn_TreeNodeSM As TreeNode = New System.Windows.Forms.TreeNode
        Dim tn_r As TreeNode = New System.Windows.Forms.TreeNode
        Dim colDomainList As Object = Nothing, obt_ProfileList As Object = Nothing, str_ProfileName As String
        Dim colComputerList As Object = Nothing, arrObj_DomainList As Object = Nothing, arrObj_ComputerList As Object = Nothing
        Dim i_dom As Integer, i_comp As Integer

        Cursor.Current = Cursors.WaitCursor


        ATTreeView.Refresh()
        ' Stops the form from redrawing until LockWindowUpdate(0) runs at the end, so the two
        ' calls must stay paired.
        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
        Processing = True

        ' Without AB_Forced, existing nodes are kept and the ContainsKey checks below skip
        ' anything already present.
        If AB_Forced Then
            ATTreeView.Nodes.Clear()
        End If

        ' AddRootTreeNode fills tn_TreeNodeSM by reference; the node is styled only when that call
        ' returns True.
        If (ABWithRoot) AndAlso AddRootTreeNode(ATTreeView, GObj_DataHandler.GStr_Resource, tn_TreeNodeSM, "net") Then

            If ATTreeView.FindForm.Name = "frmChooseComputers" Then tn_TreeNodeSM.Text = "Enterprise"

            tn_TreeNodeSM.ForeColor = SystemColors.Highlight
            tn_TreeNodeSM.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)


            tn_TreeNodeSM.Text &= ""

        End If



        DomainProfileName = String.Empty

        If GetSavedProfiles(obt_ProfileList) Then



            For i_p = 0 To UBound(obt_ProfileList)

                ' Resets every list for each profile, so a failed lookup cannot reuse the previous
                ' profile's domains or computers.
                arrObj_DomainList = Nothing
                colComputerList = Nothing
                arrObj_ComputerList = Nothing
                colDomainList = Nothing
                str_ProfileName = String.Empty


                str_ProfileName = obt_ProfileList(i_p)

                ' Each lookup is given the current path and an error log file path.
                If ComputerBrowser.AppHelpers.GetDomainListForScanProfile(str_ProfileName, arrObj_DomainList, colDomainList, CurrentPath(), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")) Then
                    If Not IsNothing(arrObj_DomainList) Then

                        For i_dom = 0 To UBound(arrObj_DomainList)

                            If ComputerBrowser.AppHelpers.GetComputerListForScanProfile(str_ProfileName, arrObj_DomainList(i_dom), arrObj_ComputerList, colComputerList, CurrentPath(), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")) Then



                                If Not IsNothing(arrObj_ComputerList) Then

                                    For i_comp = 0 To UBound(arrObj_ComputerList)

                                        ' Nodes are built only in this branch, so a call with
                                        ' ABWithRoot True adds no profile or computer nodes.
                                        If Not ABWithRoot Then
                                            If Not ATTreeView.Nodes.ContainsKey(SCANPROFILE_ROOT) Then
                                                ATTreeView.Nodes.Add(SCANPROFILE_ROOT, "Scan Profile (Computers)")
                                            End If

                                            ' Nodes are keyed by profile name, so a profile with
                                            ' several domains gets one node.
                                            If Not ATTreeView.Nodes.Item(SCANPROFILE_ROOT).Nodes.ContainsKey(obt_ProfileList(i_p)) Then


                                                tn_r = ATTreeView.Nodes.Item(SCANPROFILE_ROOT).Nodes.Add(obt_ProfileList(i_p), obt_ProfileList(i_p), AStr_SelPict, AStr_SelPict)

                                            End If


                                            ' Keyed by computer name: if domains D1 and D2 of a
                                            ' profile both list SRV1, only one SRV1 node is added.
                                            If Not ATTreeView.Nodes.Item(SCANPROFILE_ROOT).Nodes.Item(obt_ProfileList(i_p)).Nodes.ContainsKey(arrObj_ComputerList(i_comp)) Then
                                                Dim tn_mac As New TreeNode
                                                tn_mac = ATTreeView.Nodes.Item(SCANPROFILE_ROOT).Nodes.Item(obt_ProfileList(i_p)).Nodes.Add(arrObj_ComputerList(i_comp), arrObj_ComputerList(i_comp))
                                                tn_mac.Tag = "scanserver"
                                                ' A placeholder child under SHARE_TAG lets the
                                                ' computer node show an expand arrow before any
                                                ' shares are listed.
                                                tn_mac.Nodes.Add(SHARE_TAG, "Searching for shares.....")
                                            End If

                                        End If

                                    Next i_comp


                                End If

                            End If


                        Next i_dom

                    End If

                End If


            Next i_p

        End If

        If (ABWithRoot) AndAlso Not tn_TreeNodeSM Is Nothing Then

            tn_TreeNodeSM.Expand()
            ATTreeView.SelectedNode = tn_TreeNodeSM


        End If


        ' Reverses the Processing flag and the redraw lock set at the start.
        Processing = False
        LockWindowUpdate(0)


        Cursor.Current = Cursors.Default

    End Sub


End Module
End Namespace
