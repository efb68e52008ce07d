Namespace NtfsSecurityReports
''' <summary>
''' Picks the reports a selection also applies to: the reports of gSourceTree with check boxes;
''' OK puts the checked ones into gApplyToReportsTree (same key and text).
''' </summary>
Public Class frmApplyTo
    Inherits System.Windows.Forms.Form

    Public gApplyToReportsTree As TreeView
    Public gSourceTree As TreeView
    Private WithEvents tvwReports As New TreeView
    Private WithEvents cmdOK As New Button
    Private WithEvents cmdCancel As New Button

    Public Sub New()
        Me.Text = "Apply To"
        Me.ClientSize = New Size(360, 360)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        tvwReports.CheckBoxes = True
        tvwReports.SetBounds(8, 8, 344, 310)
        cmdOK.Text = "&OK"
        cmdOK.SetBounds(196, 326, 76, 25)
        cmdCancel.Text = "&Cancel"
        cmdCancel.SetBounds(276, 326, 76, 25)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.Controls.AddRange(New Control() {tvwReports, cmdOK, cmdCancel})
    End Sub

    Private Sub frmApplyTo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        tvwReports.Nodes.Clear()
        If gSourceTree Is Nothing Then Exit Sub
        For Each objNode As TreeNode In gSourceTree.Nodes
            tvwReports.Nodes.Add(CType(objNode.Clone(), TreeNode))
        Next
        tvwReports.ExpandAll()
        If Not gApplyToReportsTree Is Nothing Then
            For Each objNode As TreeNode In gApplyToReportsTree.Nodes
                For Each objFound As TreeNode In tvwReports.Nodes.Find(objNode.Name, True)
                    objFound.Checked = True
                Next
            Next
        End If
    End Sub

    Private Sub AddCheckedNodes(ByVal objNodes As TreeNodeCollection)
        For Each objNode As TreeNode In objNodes
            If objNode.Checked And objNode.Nodes.Count = 0 Then
                If Not gApplyToReportsTree.Nodes.ContainsKey(objNode.Name) Then gApplyToReportsTree.Nodes.Add(objNode.Name, objNode.Text)
            End If
            AddCheckedNodes(objNode.Nodes)
        Next
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If Not gApplyToReportsTree Is Nothing Then
            gApplyToReportsTree.Nodes.Clear()
            AddCheckedNodes(tvwReports.Nodes)
        End If
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
End Class
End Namespace
