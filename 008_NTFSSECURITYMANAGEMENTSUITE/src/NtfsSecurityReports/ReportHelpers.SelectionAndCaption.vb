' Tracks the user's tab and tree-node selections in shared data-handler state and builds window
' captions from that state. Each selection routine writes the resource, tab, host or domain into
' either GObj_DataHandler or Gobj_Manager_DataHandler, then rebuilds the caption from that same
' handler. FormActivate binds the handler, refreshes the tree only when its refresh stamp is
' stale, and replays the node click. FormUnLoad resets the main form's flags and lowers the
' open-window count.
Namespace NtfsSecurityReports
Partial Module ReportHelpers

    Public Sub SetTabSel(ByRef AFrm As Object, ByVal AStr_Resource As String, Optional ByRef ABForced As Boolean = False)

        If AFrm.tabMode.Selectedtab Is Nothing Then Return

        ' The tab key is the resource, a hyphen and the trimmed tab text; for example, "Users"
        ' with tab " Groups " gives "Users-Groups".
        GObj_DataHandler.GStr_Tab = AStr_Resource & "-" & Trim(AFrm.tabMode.Selectedtab.Text)
        SetCaption(AFrm, ABForced)

    End Sub

    ''' <summary>
    ''' Mirrors SetTabSel but writes to Gobj_Manager_DataHandler and calls SetCaptionForManager.
    ''' </summary>
    Public Sub SetTabSelForManager(ByRef AFrm As Object, ByVal AStr_Resource As String, Optional ByRef ABForced As Boolean = False)

        If AFrm.tabMode.Selectedtab Is Nothing Then Return

        Gobj_Manager_DataHandler.GStr_Tab = AStr_Resource & "-" & Trim(AFrm.tabMode.Selectedtab.Text)
        SetCaptionForManager(AFrm, ABForced)

    End Sub

    Public Sub SetNodeSel(ByRef ANode As TreeNode)

        Dim IsDomainSelected As Boolean

        ' Only the Domains and EnvironmentInfos resources treat the clicked node as a domain;
        ' every other resource treats it as a host.
        If GObj_DataHandler.GStr_Resource = "Domains" Or GObj_DataHandler.GStr_Resource = "EnvironmentInfos" Then
            IsDomainSelected = True
        Else
            IsDomainSelected = False
        End If

        If IsDomainSelected = False Then
            If InStr(ANode.Name, "\") = 0 Then
                GObj_DataHandler.GStr_Host = ANode.Text
            Else
                ' Keeps the text after the first backslash; for example, a node named "CORP\SRV01"
                ' gives InStr 5, so Mid from 6 yields "SRV01".
                GObj_DataHandler.GStr_Host = Mid(ANode.Name, InStr(ANode.Name, "\") + 1)
            End If
        Else
            GObj_DataHandler.GStr_Domain = ANode.Text
        End If

        ' The caption is rebuilt on the active MDI child, not on a form passed in by the caller.
        SetCaption(My.Forms.MainForm.ActiveMdiChild)

    End Sub

    ''' <summary>
    ''' Mirrors SetNodeSel against the manager data handler.
    ''' </summary>
    Public Sub SetNodeSelForManager(ByRef ANode As TreeNode)

        Dim IsDomainSelected As Boolean

        If Gobj_Manager_DataHandler.GStr_Resource = "Domains" Or Gobj_Manager_DataHandler.GStr_Resource = "EnvironmentInfos" Then
            IsDomainSelected = True
        Else
            IsDomainSelected = False
        End If

        If IsDomainSelected = False Then
            If InStr(ANode.Name, "\") = 0 Then
                Gobj_Manager_DataHandler.GStr_Host = ANode.Text
            Else
                Gobj_Manager_DataHandler.GStr_Host = Mid(ANode.Name, InStr(ANode.Name, "\") + 1)
            End If
        Else
            Gobj_Manager_DataHandler.GStr_Domain = ANode.Text
        End If

        SetCaptionForManager(My.Forms.MainForm.ActiveMdiChild)

    End Sub

    Public Sub SetImages(ByRef AFrm As Object, ByRef AImageList As ImageList)

        With AFrm.tabMode
            .ImageList = AImageList

            Dim LI_Index As Short

            For LI_Index = 0 To .TabPages.Count - 1
                ' A tab's Tag is used as its image key only when the Tag is non-empty, so untagged
                ' tabs keep their current image.
                If .Tabpages(LI_Index).tag <> "" Then .Tabpages(LI_Index).Imagekey = .Tabpages(LI_Index).tag
            Next LI_Index

        End With

    End Sub

    Public Sub FormActivate(ByRef AFrm As Object, ByRef AStr_Resource As String)

        Dim LblnDomain As Boolean
        Dim LStr_Tab As String = String.Empty
        Dim LStr_Domain_Host As String = String.Empty

        With AFrm

            ' The handler and status are set before the Reports check, so report windows still get
            ' them.
            SetDataHandler(AFrm, AStr_Resource)
            SetStatus()

            If GObj_DataHandler.GStr_Resource = "Domains" Or GObj_DataHandler.GStr_Resource = "EnvironmentInfos" Then
                LblnDomain = True
            Else
                LblnDomain = False
            End If

            If AStr_Resource = "Reports" Then Exit Sub

            ' The tree is refilled only when this form's stamp differs from the shared
            ' TreeLastRefreshed. Copying the stamp afterwards stops later activations from
            ' refilling it again.
            If .GDt_TreeLastRefresh <> TreeLastRefreshed Then

                FillTreeWithDomains(.tvwEnterprise, LblnDomain, True, "computers", False)
                .GDt_TreeLastRefresh = TreeLastRefreshed

                If GObj_DataHandler.GStr_Resource = "Domains" Or GObj_DataHandler.GStr_Resource = "Resources" Then
                    NodeClicked(AFrm, True, .ReportDate, .ReportStatus, True)
                Else
                    ' Both string arguments here are still empty, because nothing assigns them
                    ' earlier in this method.
                    NodeClicked(AFrm, True, LStr_Tab, LStr_Domain_Host, True)
                End If

            End If

        End With

    End Sub

    Public Sub FormUnLoad()

        My.Forms.MainForm.SetCancelled(False)

        My.Forms.MainForm.SetFiltered(False)
        My.Forms.MainForm.SetCustomized(False)

        ' This keeps the shared open-window count in step with form loads.
        GI_ActiveWindows = GI_ActiveWindows - 1

        My.Forms.MainForm.SetDataAvailable(False)

    End Sub

    Public Sub SetCaption(ByRef AFrm As Object, Optional ByRef ABForced As Boolean = False)

        With AFrm

            If .tabMode.Selectedtab Is Nothing Then .tabMode.SelectedTab = .tabMode.tabpages(0)

            If Not (GObj_DataHandler.GStr_Resource = "SystemInfos" Or GObj_DataHandler.GStr_Resource = "Registrys" Or _
                GObj_DataHandler.GStr_Resource = "EnvironmentInfos") Then
                If GObj_DataHandler.GStr_Resource = "Users" Then
                    .Text = "Users and Groups - " & Trim(.tabMode.Selectedtab.Text)
                ElseIf GObj_DataHandler.GStr_Resource = "Resources" Then
                    .Text = "Shares, Folders and Files - " & Trim(.tabMode.Selectedtab.Text)
                Else
                    .Text = GObj_DataHandler.GStr_Resource & " - " & Trim(.tabMode.Selectedtab.Text)
                End If
            Else
                If GObj_DataHandler.GStr_Resource = "SystemInfos" Then
                    ' Dropping the last character turns "SystemInfos" into "SystemInfo"; the same
                    ' rule turns "Registrys" into "Registry".
                    .Text = Left(GObj_DataHandler.GStr_Resource, Len(GObj_DataHandler.GStr_Resource) - 1) & " - " & Trim(.tabMode.Selectedtab.Text)
                Else
                    ' A forced call blanks the tab text, so the caption ends with "- ".
                    If ABForced Then .tabMode.Selectedtab.Text = ""
                    .Text = Left(GObj_DataHandler.GStr_Resource, Len(GObj_DataHandler.GStr_Resource) - 1) & " - " & Trim(.tabMode.Selectedtab.Text)
                End If
            End If


            ' The report header is captured before the host or domain suffix is appended.
            .ReportHeaderName = .text

            If .tvwEnterprise.SelectedNode IsNot Nothing Then
                SetDomain_Host(.tvwEnterprise, GObj_DataHandler.GStr_Resource)

                If AFrm.Name <> "frmRegistry" Then
                    ' The domain is preferred when it is non-empty and the host otherwise;
                    ' frmRegistry reverses that order.
                    .Text = .Text & " " & "(" & IIf(Len(GObj_DataHandler.GStr_Domain) <> 0, GObj_DataHandler.GStr_Domain, GObj_DataHandler.GStr_Host) & ")"
                Else
                    .Text = .Text & " " & "(" & IIf(Len(GObj_DataHandler.GStr_Host) <> 0, GObj_DataHandler.GStr_Host, GObj_DataHandler.GStr_Domain) & ")"
                End If

            End If

        End With

    End Sub

End Module
End Namespace
