' Manages the account-selection step of the power search wizard by handling cursor and selection
' behaviour on the two grids and by walking the share tree to collect checked entries.
' CollectSelectedUsers1 loops over the root nodes and hands each one to
' SearchSharesSubNodesUsers1, which recurses through every descendant. Checked nodes whose tag
' carries the "*$^&@" prefix are stored in the shared _accountsByServer dictionary, keyed by node
' text. Checked "UserList" nodes load saved accounts from a scan profile straight into
' SummaryGrid.
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.NTFSManager.Collector
Imports Pelvera.NTFSManager.Analyser
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Packaging
Imports System.Drawing.Printing
Imports Pelvera.DirectoryServices
Imports System.ComponentModel
Imports Pelvera.Windows.Application
Imports System.DirectoryServices
Imports System.Text.RegularExpressions
Imports Pelvera.Windows.Management
Imports System.ServiceProcess
Imports Microsoft.VisualBasic.PowerPacks
Imports Pelvera.ReportServices

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region "Other Control Events"

    ''' <summary>
    ''' Shows a hand cursor only over the two clickable cells: the add-accounts placeholder in
    ''' column 0 and a "Remove" cell in column 2.
    ''' </summary>
    Private Sub OnGridCellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles SummaryGrid.CellMouseMove
        Try
            ' RowIndex -1 is the column header row, so the cursor is left as it is there.
            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 0 Then
                    If SummaryGrid.Rows.Item(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                        SummaryGrid.Cursor = Cursors.Hand
                    Else
                        SummaryGrid.Cursor = Cursors.Default
                    End If
                ElseIf e.ColumnIndex = 2 Then
                    If SummaryGrid.Rows.Item(e.RowIndex).Cells(2).Value = "Remove" Then
                        SummaryGrid.Cursor = Cursors.Hand
                    Else
                        SummaryGrid.Cursor = Cursors.Default
                    End If
                Else
                    SummaryGrid.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "grdSelectedAccounts_CellMouseMove")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The placeholder row acts as a link, so if it is part of any selection the whole selection is
    ''' dropped, not just that row. Errors are swallowed without logging.
    ''' </summary>
    Private Sub ClearSharedFolderSelection(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResultsGrid.SelectionChanged
        Try
            Dim IsSelected As Boolean
            For Each mDataGridViewRow As DataGridViewRow In ResultsGrid.SelectedRows
                If mDataGridViewRow.Cells(0).Value = "Click here to add shared folder" Then
                    IsSelected = True
                End If
            Next
            If IsSelected = True Then
                ResultsGrid.ClearSelection()
            End If
        Catch exp As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as for ResultsGrid, applied to the account placeholder row in SummaryGrid.
    ''' </summary>
    Private Sub ClearUserSelection(ByVal sender As Object, ByVal e As System.EventArgs) Handles SummaryGrid.SelectionChanged
        Try
            Dim IsSelected As Boolean
            For Each mDataGridViewRow As DataGridViewRow In SummaryGrid.SelectedRows
                If mDataGridViewRow.Cells(0).Value = "Click here to add user or group accounts" Then
                    IsSelected = True
                End If
            Next
            If IsSelected = True Then
                SummaryGrid.ClearSelection()
            End If
        Catch exp As Exception
        End Try
    End Sub

#End Region

#Region "Declarations"

    ''' <summary>
    ''' Uses explicit values 0 to 2, so code that stores or compares the numbers depends on this
    ''' order.
    ''' </summary>
    Public Enum UserEnumMode
        Server = 0
        ComputerProfile = 1
        UserGroupProfile = 2
    End Enum

    ''' <summary>
    ''' Entry point for the tree walk. It applies the share check to each root node and then
    ''' recurses into it, which fills _accountsByServer and may add profile accounts to SummaryGrid.
    ''' </summary>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim blnIsFirstItem As Boolean
        Dim IntLoop As Integer
        Dim host As String
        Dim tag As String = String.Empty
        host = String.Empty
        blnIsFirstItem = False
        IntLoop = 0
        Try
            For Each childNode As TreeNode In trvShareFolder.Nodes
                ' Each root node has its own Try, so a failure on one node is logged and the loop
                ' moves on to the next root.
                Try
                If Not childNode Is Nothing And childNode.ImageKey = "checked1" And Not (childNode.Tag = "server" Or childNode.Tag = "scanserver") Then
                    host = CType(childNode.Tag, String)
                End If
                If childNode.ImageKey = "checked1" And Not (childNode.Tag = "server" Or childNode.Tag = "scanserver") Then
                    tag = CType(childNode.Tag, String)
                    ' Strips the prefix marker to get the share name, e.g. tag "*$^&@ Finance "
                    ' gives "Finance".
                    Dim share As String = tag.Replace("*$^&@", "").Trim()
                    If blnIsCanelled = False AndAlso String.IsNullOrEmpty(tag) = False AndAlso tag.StartsWith("*$^&@") Then
                        ' The first node seen with a given text wins. Later nodes with the same
                        ' text are ignored rather than overwriting the entry.
                        If _accountsByServer.ContainsKey(childNode.Text) = False Then
                            Dim users As List(Of String) = New List(Of String)
                            users.Add(share)
                            ' The stored list is always [share, parent text]. Root nodes have no
                            ' parent, so an empty string takes that slot.
                            users.Add(If(childNode.Parent Is Nothing, String.Empty, childNode.Parent.Text))
                            _accountsByServer.Add(childNode.Text, users)
                        End If


                    End If
                End If
                ' The recursive call checks this root node again, but the ContainsKey guard makes
                ' that second pass add nothing.
                SearchSharesSubNodesUsers1(childNode, blnIsCanelled, blnCollect)
                Catch childExp As Exception
                    WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedUsers1")
                End Try

            Next
        Catch exp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedUsers1")
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Processes one node and then recurses depth-first into its children. An exception logs and
    ''' exits, which skips the rest of that node's subtree but leaves the caller's loop running.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim blnIsFirstItem As Boolean
        Dim IntLoop As Integer
        Dim host As String
        Dim tag As String = String.Empty
        host = String.Empty
        blnIsFirstItem = False
        IntLoop = 0
        ' A fresh dictionary is made on every call, so each "UserList" node passes only its own
        ' profile's accounts to the grid.
        Dim allUserDictionary As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))
        Try
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                host = CType(PresentNode.Tag, String)
            End If
            ' The tag stays empty unless the node is checked and is not a server node. Both
            ' branches below need it to be non-empty, so unchecked nodes never add anything.
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                tag = CType(PresentNode.Tag, String)
            End If
            Dim share As String = tag.Replace("*$^&@", "").Trim()
            If blnIsCancelled = False AndAlso String.IsNullOrEmpty(tag) = False AndAlso tag.StartsWith("*$^&@") Then
                If _accountsByServer.ContainsKey(PresentNode.Text) = False Then
                    Dim users As List(Of String) = New List(Of String)
                    users.Add(share)
                    users.Add(PresentNode.Parent.Text)
                    _accountsByServer.Add(PresentNode.Text, users)
                End If
            ElseIf blnIsCancelled = False AndAlso String.IsNullOrEmpty(tag) = False AndAlso PresentNode.Tag = "UserList" Then
                objStatusUpdater.OnProcessStatusUpdate("Loading... user and group accounts from scan profiles")
                ' Fills allUserDictionary in place, and AddAccountsFromProfile then copies its
                ' contents into SummaryGrid.
                NtfsSecurityReports.ReportHelpers.GetSavedUserAccounts(PresentNode.Text, allUserDictionary)
                AddAccountsFromProfile(SummaryGrid, allUserDictionary)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each childNode As TreeNode In PresentNode.Nodes
                    If Not childNode Is Nothing Then
                        host = String.Empty
                        host = CType(childNode.Tag, String)
                        tag = String.Empty
                        ' Each child is checked here and then checked again by the recursive call
                        ' on it. The ContainsKey guard keeps the result to a single entry.
                        If childNode.ImageKey = "checked1" And Not (childNode.Tag = "server" Or childNode.Tag = "scanserver") Then
                            tag = CType(childNode.Tag, String)
                            Dim childShare As String = tag.Replace("*$^&@", "").Trim()
                            If blnIsCancelled = False AndAlso String.IsNullOrEmpty(tag) = False AndAlso tag.StartsWith("*$^&@") Then
                                If _accountsByServer.ContainsKey(childNode.Text) = False Then
                                    Dim users As List(Of String) = New List(Of String)
                                    users.Add(childShare)
                                    users.Add(childNode.Parent.Text)
                                    _accountsByServer.Add(childNode.Text, users)
                                End If
                            End If
                        End If
                    End If
                    ' Recursion happens for every child whether it is checked or not, so checked
                    ' nodes under an unchecked parent are still found.
                    SearchSharesSubNodesUsers1(childNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch exp As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSharesSubNodesUsers1")
            Exit Sub
        End Try
    End Sub

#End Region

End Class
End Namespace
