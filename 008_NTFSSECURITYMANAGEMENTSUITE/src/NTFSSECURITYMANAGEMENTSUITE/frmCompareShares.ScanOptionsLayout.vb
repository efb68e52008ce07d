' Lays out the scan-option area of the compare-shares form and turns the checked nodes of a scan
' tree into the list of chosen targets in tvwSelected. UpdateScanOptionsLayout rearranges controls
' for a few reports. RebuildSelectedTree walks the top-level nodes and uses
' SelectCheckedChildNodes for host-level checks. For domain reports that ignore access denied, it
' also records per-report scan options through AddDomainScanOptions. SaveDomainHostSummary writes
' each domain's checked hosts to tblDomainSummaryHostsList. The flags mTreeDomain and
' _hostNodeSelected are set during this walk and are never cleared here.
Imports Microsoft.VisualBasic.PowerPacks
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.ReportSheduler
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmCompareShares
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to True when a whole checked domain is added in the ignore-access-denied path of
    ''' RebuildSelectedTree.
    ''' </summary>
    Private mTreeDomain As Boolean

    ''' <summary>
    ''' Only Enabled and gobjReportInfo affect the result; the two tree flags are not read.
    ''' </summary>
    Private Sub UpdateScanOptionsLayout(ByVal treedomain As Boolean, ByVal treeenterprise As Boolean, ByVal Enabled As Boolean)
        If Enabled Then
            ' The layout changes only when OperationMode is False, the report ID is one of these
            ' four, and Currentstep is 2.
            If (gobjReportInfo.OperationMode = False) AndAlso (gobjReportInfo.ReportID = "Report222" Or gobjReportInfo.ReportID = "Report223" Or gobjReportInfo.ReportID = "Report224" Or gobjReportInfo.ReportID = "Report225") Then
                If gobjReportInfo.Currentstep = 2 Then
                    optScanOption0.Visible = False
                    optScanOption1.Visible = False
                    cboScanProfiles.Visible = False
                    cmdNewProfile.Visible = False
                    cmdEditProfile.Visible = False

                    tvwEnterprise.Left = VB6.TwipsToPixelsX(100)
                    ' addstrip takes the place of the hidden option button, and it must be moved
                    ' first because the tree's Top is read from addstrip.Bottom.
                    addstrip.Top = optScanOption0.Top
                    tvwEnterprise.Top = addstrip.Bottom
                    ' The value goes through twips to leave a 100-twip gap above FraSeparator. At
                    ' 15 twips per pixel, a separator at 400 px (6000 twips) and a tree top at 100
                    ' px (1500 twips) give 6000 - 1600 = 4400 twips, about 293 px.
                    tvwEnterprise.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(FraSeparator.Top) - (VB6.PixelsToTwipsY(tvwEnterprise.Top) + 100))
                    tvwEnterprise.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - (VB6.PixelsToTwipsX(tvwEnterprise.Left) + 100))

                End If
            End If
        End If

        ' This runs whatever Enabled is, so search reports never show the Apply To button.
        If gobjReportInfo.IsSearchReport Then
            cmdApplyTo.Visible = False
        End If
    End Sub
    Private Sub OnRefreshRequested(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScanProfiles.SelectedIndexChanged
        EnableOKButton()
    End Sub

    Private Sub OpenApplyToDialog(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyTo.Click
        ' Both trees are handed to frmApplyTo before ShowDialog, so the dialog can read them when
        ' it opens.
        frmApplyTo.gApplyToReportsTree = tvwApplyToReports
        frmApplyTo.gSourceTree = gobjReportInfo.ReportsTreeview
        frmApplyTo.ShowDialog()
    End Sub

    Private Sub CancelAndClose(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' DialogResult is set before Close so the caller sees Cancel.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub RebuildSelectedTree(ByRef treetreeview As Object, ByRef ignoreaccessdenied As Boolean)
        Dim curNode As TreeNode
        tvwSelected.Nodes.Clear()
        ' Reading Nodes(0) needs a non-empty tree. The loop then visits only top-level siblings
        ' through NextNode.
        curNode = treetreeview.Nodes(0)
        If gobjReportInfo.IsDomainReport Then
            Do While curNode IsNot Nothing
                ' With ignoreaccessdenied, a checked domain becomes one entry with scan flag 0,
                ' and an unchecked domain is searched for checked hosts. Without it, only checked
                ' top-level nodes are copied.
                If ignoreaccessdenied Then
                    If curNode.Checked Then
                        mTreeDomain = True
                        tvwSelected.Nodes.Add(curNode.Name, curNode.Text)
                        AddDomainScanOptions(tvwApplyToReports, (curNode.Text), 0)
                    Else
                        Call SelectCheckedChildNodes(curNode, ignoreaccessdenied)
                    End If
                Else
                    If curNode.Checked Then
                        tvwSelected.Nodes.Add(curNode.Name, curNode.Text)
                    End If
                End If
                curNode = curNode.NextNode
            Loop
        Else
            ' A value of -1 allows several servers. Any other value adds only tvwEnterprise's
            ' selected node, which must not be Nothing.
            If gobjReportInfo.MaximumServerSelection = -1 Then
                'Not Single Server Selection

                Do While Not curNode Is Nothing
                    If curNode.Checked Then
                        If curNode.GetNodeCount(False) > 0 Then
                            ' When a checked node's first child has image key "torch", computers
                            ' are filled under it and its children take its checked state before
                            ' they are collected. An unchecked node whose first child is "torch"
                            ' is skipped.
                            If curNode.FirstNode.ImageKey = "torch" Then
                                ReportHelpers.FillTreeWithComputersEX(tvwEnterprise, curNode, False, "unchecked", "", True)
                                ReportHelpers.SetChildNodes(curNode, curNode.Checked)
                            End If
                        End If
                        Call SelectCheckedChildNodes(curNode, ignoreaccessdenied)
                    ElseIf curNode.GetNodeCount(False) > 0 Then
                        If curNode.FirstNode.ImageKey <> "torch" Then
                            Call SelectCheckedChildNodes(curNode, ignoreaccessdenied)
                        End If
                    End If

                    curNode = curNode.NextNode
                Loop
            Else
            tvwSelected.Nodes.Add(tvwEnterprise.SelectedNode.Name, tvwEnterprise.SelectedNode.Text)
            End If

        End If

    End Sub
    ''' <summary>
    ''' Each root node of targetTree except "Domains-Trust" gets SetDomainScanOption for this
    ''' domain. The flag is 0 when the whole domain was checked and 1 when the call comes from a
    ''' host list.
    ''' </summary>
    Private Sub AddDomainScanOptions(ByRef targetTree As Object, ByRef strText As String, ByRef ScanningNonCheckedHosts As Short)
        Dim tmpnode As String
        Dim counter As Short
        For counter = 0 To targetTree.Nodes.Count - 1
            tmpnode = targetTree.Nodes(counter).Name
            If tmpnode <> "Domains-Trust" Then

                ReportHelpers.SetDomainScanOption(strText, ScanningNonCheckedHosts, tmpnode, "", True)
            End If
        Next counter

    End Sub

    ''' <summary>
    ''' Hosts are read from the children of node's first child, so node must have at least one
    ''' child.
    ''' </summary>
    Private Sub SelectCheckedChildNodes(ByRef node As TreeNode, ByRef ignoreaccessdenied As Boolean)
        Dim coll As Collection
        Dim tmpnode As TreeNode
        Dim addedcount As Boolean
        coll = New Collection
        tmpnode = node.Nodes(0).FirstNode

        addedcount = False
        Do While tmpnode IsNot Nothing
            If tmpnode.Checked Then
                _hostNodeSelected = True
                ' For a domain report that ignores access denied, only the first checked host is
                ' added to tvwSelected, but every checked host still goes into coll.
                If gobjReportInfo.IsDomainReport And ignoreaccessdenied Then
                    If addedcount = False Then
                        tvwSelected.Nodes.Add(tmpnode.Name, tmpnode.Text)
                        addedcount = True
                    End If
                Else
                    tvwSelected.Nodes.Add(tmpnode.Name, tmpnode.Text)
                End If

                ' The text after the first backslash is kept, so "DOM\HOST1" becomes "HOST1". A
                ' name without a backslash gives InStr 0 and is kept whole.
                coll.Add(Mid$(tmpnode.Name, InStr(tmpnode.Name, "\") + 1))
            End If
            tmpnode = tmpnode.NextNode
        Loop

        ' The host list is saved and the flag-1 scan options recorded only when at least one host
        ' was checked.
        If ignoreaccessdenied And gobjReportInfo.IsDomainReport Then
            If coll.Count > 0 Then
                Call SaveDomainHostSummary((node.Text), coll)
                AddDomainScanOptions(tvwApplyToReports, (node.Text), 1)
            End If

        End If

    End Sub
    Private Sub SaveDomainHostSummary(ByRef DomainName As String, ByRef coll As Collection)
        Dim adocn As Object
        Dim adoRs As Object
        Dim blnOk As Boolean
        Dim blnOk1 As Boolean
        blnOk = False
        blnOk1 = False
        Dim strtime As String = String.Empty
        adocn = Nothing
        adoRs = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            adocn = CreateObject("ADODB.Connection")
            blnOk = ReportHelpers.OpenConnection(adocn, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"))
            If blnOk = True Then
                adoRs = CreateObject("ADODB.Recordset")
                ' The condition 1=2 returns no rows, which leaves an empty updatable recordset
                ' used only for AddNew.
                blnOk1 = ReportHelpers.OpenRecordSet(adoRs, "Select * from tblDomainSummaryHostsList where 1=2", adocn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            End If

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnOk = ReportHelpers.OpenDBConnectionEx(adocn, StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            strtime = StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            If blnOk = True Then
                blnOk1 = OpenRecordsetEx(adocn, adoRs, "Select * from [" & GetSQLTablesName() & strtime & "tblDomainSummaryHostsList] where 1=2")
            End If
        End If
        If blnOk = True Then
            ' The domain's old rows are deleted first, so saving the same domain again replaces
            ' its list instead of duplicating it. &H80 is ADO's adExecuteNoRecords.
            adocn.Execute("Delete from [" & GetSQLTablesName() & strtime & "tblDomainSummaryHostsList] where [Domain Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(DomainName), , &H80S)

            If blnOk1 = True Then
                ' Collection indexes start at 1, and removing item 1 each pass empties coll, so
                ' the caller's collection is consumed.
                Do While coll.Count <> 0
                    adoRs.AddNew()
                    adoRs("Domain Name") = DomainName
                    adoRs("Host Name") = coll(1)
                    adoRs.Update()
                    coll.Remove(1)
                Loop
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseRecordset(adoRs, True)
                Else
                    Call ReportHelpers.CloseRecordsetEx(adoRs)
                End If
            End If

            ' Each connection is closed by the helper that matches the backend that opened it.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseConnection(adocn)
            Else
                Call ReportHelpers.CloseDBConnectionEx(adocn)
            End If
        End If
    End Sub
End Class
End Namespace
