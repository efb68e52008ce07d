Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' Picks the host, its shares or folders and files below them for an event's data collection:
''' the host node is \\server, its shares come from the network share list of the server and a
''' share or folder lists its entries when it is expanded. OK adds the ticked paths to the list
''' the caller passed in. The CSV and listener paths of the caller are kept as given.
''' </summary>
Public Class frmBrowseShare
    Inherits System.Windows.Forms.Form

    Private mstrDomain As String
    Private mstrServer As String
    Private mstrCSVPath As String
    Private mstrListenerPath As String
    Private mlstSelected As List(Of String)
    Private WithEvents SharesTreeView As New TreeView With {.Left = 10, .Top = 10, .Width = 360, .Height = 300, .CheckBoxes = True, .PathSeparator = "\"}
    Private WithEvents OKActionButton As New Button With {.Left = 214, .Top = 320, .Text = "&OK"}
    Private CancelActionButton As New Button With {.Left = 295, .Top = 320, .Text = "&Cancel", .DialogResult = DialogResult.Cancel}

    Friend Sub New(ByVal strDomain As String, ByVal strServer As String, ByVal strCSVPath As String, ByVal strListenerPath As String, ByVal lstSelected As List(Of String))
        mstrDomain = strDomain
        mstrServer = strServer
        mstrCSVPath = strCSVPath
        mstrListenerPath = strListenerPath
        mlstSelected = lstSelected
        Me.Text = "Browse Shares - " & strServer
        Me.ClientSize = New System.Drawing.Size(380, 355)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Controls.AddRange(New Control() {SharesTreeView, OKActionButton, CancelActionButton})
        Me.AcceptButton = OKActionButton
        Me.CancelButton = CancelActionButton

        Dim objHost As TreeNode = SharesTreeView.Nodes.Add("\\" & strServer, "\\" & strServer)
        Dim arrShares() As String = Nothing
        If New NTFSChangeAuditorDataCom.NetworkShare().GetSharesInServer(strServer, NTFSChangeAuditorDataCom.NetworkShare.ShareFolderType.SHARES_VISIBLE, arrShares) = 0 AndAlso arrShares IsNot Nothing Then
            For Each strShare As String In arrShares
                objHost.Nodes.Add(objHost.Name & "\" & strShare, strShare).Nodes.Add(String.Empty)
            Next
        End If
        objHost.Expand()
    End Sub

    ' A share or folder lists its folders and files when first expanded.
    Private Sub SharesTreeView_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles SharesTreeView.BeforeExpand
        If e.Node.Nodes.Count <> 1 OrElse e.Node.Nodes(0).Name <> String.Empty Then Exit Sub
        e.Node.Nodes.Clear()
        Try
            For Each strEntry As String In System.IO.Directory.GetFileSystemEntries(e.Node.Name)
                Dim objEntry As TreeNode = e.Node.Nodes.Add(strEntry, System.IO.Path.GetFileName(strEntry))
                If System.IO.Directory.Exists(strEntry) Then objEntry.Nodes.Add(String.Empty)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "frmBrowseShare", "SharesTreeView_BeforeExpand")
        End Try
    End Sub

    Private Sub OKActionButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKActionButton.Click
        AddCheckedNodes(SharesTreeView.Nodes)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub AddCheckedNodes(ByVal objNodes As TreeNodeCollection)
        For Each objNode As TreeNode In objNodes
            If objNode.Checked AndAlso objNode.Name <> String.Empty Then mlstSelected.Add(objNode.Name)
            AddCheckedNodes(objNode.Nodes)
        Next
    End Sub
End Class
End Namespace
