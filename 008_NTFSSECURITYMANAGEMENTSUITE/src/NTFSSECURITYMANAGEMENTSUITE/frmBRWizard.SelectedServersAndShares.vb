' Walks the wizard's tree views recursively to gather the servers and shares the user has marked.
' Results go either into a dictionary keyed by machine name, whose value is domain text read from
' an ancestor node, or into new rows of ReportGrid. Each method reads selection in one of three
' ways: the Checked property with a "greencomputer" SelectedImageKey, the Checked property with a
' "server" Tag, or an ImageKey of "checked1". Each walker examines a node and then passes that
' same node to its recursive helper, so many nodes are seen twice, and ContainsKey or
' ListItemPresentBR suppresses the repeats. The grid handlers add servers through
' frmConfigureServers, remove rows through column 1 and set the pointer shape over those cells.
Imports NTFSSecurityManagementSuiteCommon


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizard
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Fills SelectedComputers from the whole tree in pre-order. A checked root is added here and
    ''' then again inside SearchSubNodes, which tests the same node first, so the ContainsKey guard
    ''' in AddSelecetedPermisisonstoDictionary is what keeps one entry per name.
    ''' </summary>
    Sub CollectSelectedEvalServers(ByRef tvwItems As TreeView, ByRef SelectedComputers As Dictionary(Of String, String))
        Try

            Dim childNode As TreeNode
            For Each childNode In tvwItems.Nodes
                If childNode.Checked = True Then
                    ' For a root node Parent is Nothing, so the stored domain value is
                    ' String.Empty.
                    AddSelecetedPermisisonstoDictionary(CurrentNode:=childNode, SelectedComputers:=SelectedComputers)
                End If

                ' Runs for every root, checked or not, because a checked computer can sit under an
                ' unchecked parent.
                SearchSubNodes(PresentNode:=childNode, SelectedComputers:=SelectedComputers)
            Next

            Exit Sub
        Catch ex As Exception
            ' In Visual Basic, entering a Catch fills the Err object from the exception, so
            ' Err.Number and Err.Description describe ex here.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "CollectSelectedEvalServers")
        End Try
    End Sub
    ''' <summary>
    ''' Adds only nodes whose SelectedImageKey is "greencomputer", compared ignoring case, so other
    ''' checked nodes such as domains are skipped. The key is the node text and the value is its
    ''' parent's text. For example, "FS01" under "DOMAIN1" gives ("FS01", "DOMAIN1"). When a name is
    ''' already present, the first domain recorded is kept.
    ''' </summary>
    Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Dim strParentNode As String = String.Empty
        Dim strChildNode As String = String.Empty
        Dim strDomainName As String = String.Empty
        Try

            strChildNode = CurrentNode.SelectedImageKey

            If String.Equals("greencomputer", strChildNode, StringComparison.InvariantCultureIgnoreCase) Then
                strParentNode = CurrentNode.Text

                If CurrentNode.Parent IsNot Nothing Then
                    strDomainName = CurrentNode.Parent.Text
                End If

                If Not SelectedComputers.ContainsKey(strParentNode) Then
                    SelectedComputers.Add(strParentNode, strDomainName)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "AddSelecetedPermisisonstoDictionary")
        End Try
    End Sub
    ''' <summary>
    ''' Each recursive call has its own Try, so an exception in one subtree is logged there and the
    ''' loop over its siblings keeps going.
    ''' </summary>
    Sub SearchSubNodes(ByRef PresentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Try
            If PresentNode.Checked = True Then
                ' A child is tested by its parent's loop and then again at the start of its own
                ' call, so a checked node reaches the add method twice and relies on the duplicate
                ' check.
                AddSelecetedPermisisonstoDictionary(CurrentNode:=PresentNode, SelectedComputers:=SelectedComputers)
            End If

            If PresentNode.Nodes.Count > 0 Then
                Dim iChildNode As TreeNode
                For Each iChildNode In PresentNode.Nodes
                    If iChildNode.Checked = True Then
                        AddSelecetedPermisisonstoDictionary(CurrentNode:=iChildNode, SelectedComputers:=SelectedComputers)
                    End If
                    SearchSubNodes(iChildNode, SelectedComputers)
                Next
            End If
            Exit Sub
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "SearchSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Collects checked "server" nodes below tvwReference, keyed with a UNC-style "\\" prefix. For
    ''' example, "FS01" whose grandparent is "DOMAIN1" becomes ("\\FS01", "DOMAIN1"). Nodes whose
    ''' ImageKey is "domainerror" are skipped.
    ''' </summary>
    Sub GetSelectedServersInTreeView(ByRef tvwReference As TreeNode, ByRef varServer As Dictionary(Of String, String))
        Dim currnode As TreeNode
        Try
            If tvwReference.Nodes.Count > 0 Then
                For Each currnode In tvwReference.Nodes
                    ' Tag is an Object, so comparing it with "server" is resolved at run time; a
                    ' node with no Tag does not equal "server" and is skipped.
                    If currnode.Checked = True And Not currnode.ImageKey = "domainerror" Then
                        If currnode.Tag = "server" Then
                            If Not varServer.ContainsKey("\\" & currnode.Text) Then
                                ' Reads the grandparent's text. If the node has fewer than two
                                ' ancestors, this throws, the Catch logs it, and the rest of this
                                ' loop is abandoned.
                                varServer.Add("\\" & currnode.Text, currnode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    ' Called for every child, checked or not, so deeper servers are still found.
                    ' The helper re-tests the child, and the ContainsKey check absorbs that.
                    GetSelectedServerinSubNodes(currnode, varServer)
                Next
            Else
                ' With no children, selection is judged by ImageKey "checked1" instead of Checked,
                ' and the value stored is the node's own Tag rather than an ancestor's text.
                If tvwReference.ImageKey = "checked1" And Not tvwReference.ImageKey = "domainerror" Then
                    If Not varServer.ContainsKey("\\" & tvwReference.Text) Then
                        varServer.Add("\\" & tvwReference.Text, tvwReference.Tag)
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "GetSelectedServersInTreeView")
        End Try
    End Sub
    ''' <summary>
    ''' A recursive pre-order walk with the same rules as the loop above. Its own Try means a
    ''' failure is logged and only the rest of this node's subtree is skipped.
    ''' </summary>
    Sub GetSelectedServerinSubNodes(ByRef tvwChildReference As TreeNode, ByRef varServer As Dictionary(Of String, String))
        Dim ParentCurrNode As TreeNode
        Try
            If tvwChildReference.Checked = True And Not tvwChildReference.ImageKey = "domainerror" Then
                If tvwChildReference.Tag = "server" Then
                    If Not varServer.ContainsKey("\\" & tvwChildReference.Text) Then
                        varServer.Add("\\" & tvwChildReference.Text, tvwChildReference.Parent.Parent.Text)
                    End If

                End If
            End If
            If tvwChildReference.Nodes.Count > 0 Then
                For Each ParentCurrNode In tvwChildReference.Nodes
                    GetSelectedServerinSubNodes(ParentCurrNode, varServer)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "GetSelectedServerinSubNodes")
        End Try
    End Sub

    Private Sub ShowComputerProfileTip(sender As System.Object, e As System.EventArgs) Handles cmdInfo.Click
        ' Passes ProfileComboBox as both the tip's control arguments, so the tip is tied to the
        ' profile selector.
        NtfsSecurityReports.ReportHelpers.ShowTipForComputerProfile(Me.StatusToolTip, Me.ProfileComboBox, Me.ProfileComboBox)

    End Sub

    ''' <summary>
    ''' Here "checked1" in ImageKey marks a selection, not the Checked property. Keys are bare node
    ''' text, unlike the "\\" prefixed keys built above. Exceptions here and in the recursive helper
    ''' end up in the Catch, so a failure is logged and stops the collection.
    ''' </summary>
    Private Sub CollectCheckedServers(ByVal tvwTreeview As TreeView, ByRef valSelectedItems As Dictionary(Of String, String))
        Dim progressitem As Object, root As String
        Dim ItemsExist As Boolean

        Try
            For Each progressitem In tvwTreeview.Nodes
                ' progressitem is typed Object, so Tag, ImageKey and Text are resolved at run
                ' time, and passing it to the helper converts it to TreeNode at run time.
                root = CType(progressitem.Tag, String)
                If progressitem.ImageKey = "checked1" Then
                    If Not valSelectedItems.ContainsKey(progressitem.Text) Then
                        ' A root node has no grandparent, so the value stored here is
                        ' String.Empty.
                        valSelectedItems.Add(progressitem.Text, GetGrandparentText(progressitem))
                    End If
                    ItemsExist = True
                End If
                ' Called for every root, selected or not. The helper tests the same root again
                ' before its children, so the ContainsKey check keeps a single entry.
                CollectCheckedServersInNodes(progressitem, ItemsExist, valSelectedItems)

            Next
            Exit Sub
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "CollectCheckedServers")
        End Try

    End Sub

    ''' <summary>
    ''' Returns String.Empty for root and first-level nodes instead of throwing. For example, "FS01"
    ''' under "Servers" under "DOMAIN1" returns "DOMAIN1".
    ''' </summary>
    Private Function GetGrandparentText(ByVal node As TreeNode) As String
        If node.Parent Is Nothing OrElse node.Parent.Parent Is Nothing Then Return String.Empty
        Return node.Parent.Parent.Text
    End Function

    ''' <summary>
    ''' Walks in pre-order with no Try of its own. ItemsExist is passed ByRef so any selected node
    ''' found at any depth sets the caller's flag to True, and it is never set back to False.
    ''' </summary>
    Private Sub CollectCheckedServersInNodes(ByVal CurrentNode As TreeNode, ByRef ItemsExist As Boolean, ByRef valSelectedItems As Dictionary(Of String, String))
        Dim progressnode As TreeNode
        Dim rootprogressnode As String

        rootprogressnode = CType(CurrentNode.Tag, String)
        If CurrentNode.ImageKey = "checked1" Then
            If Not valSelectedItems.ContainsKey(CurrentNode.Text) Then
                valSelectedItems.Add(CurrentNode.Text, GetGrandparentText(CurrentNode))
            End If
            ItemsExist = True
        End If
        For Each progressnode In CurrentNode.Nodes
            CollectCheckedServersInNodes(progressnode, ItemsExist, valSelectedItems)

        Next
    End Sub


    ''' <summary>
    ''' Handles both radio buttons. Toggling fires CheckedChanged on each of them, but each call
    ''' reads the current states, so the last call settles which of the server tree and the profile
    ''' list is enabled. If neither button is checked, neither control changes.
    ''' </summary>
    Private Sub OnDomServerOptionChanged(sender As System.Object, e As System.EventArgs) Handles optDomServers2.CheckedChanged, optDomServers1.CheckedChanged
        If optDomServers1.Checked = True Then
            tvwDomServers.Enabled = True
            Me.ProfileComboBox.Enabled = False
        ElseIf optDomServers2.Checked = True Then
            tvwDomServers.Enabled = False
            Me.ProfileComboBox.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Appends a ReportGrid row for each marked node, then walks its subtree. Rows added for roots
    ''' get no "Remove" text in column 1, unlike rows added for children further down.
    ''' </summary>
    Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, blnIsCanelled As Boolean, blnCollect As Boolean)
        Dim strDomName As String = String.Empty

        Dim blnCheckedParent As Boolean
        Dim returnValue As Integer = 0

        blnCheckedParent = False

        Try
            For Each iParentNode As TreeNode In trvShareFolder.Nodes
                ' Roots have no parent, so in both branches below the row's Tag ends up as
                ' String.Empty.
                If Not iParentNode Is Nothing And iParentNode.ImageKey = "checked1" Then
                    strDomName = iParentNode.Tag

                    If strDomName = "server" Then
                        ' The row is added only when ListItemPresentBR returns False for the node
                        ' text; the later visit of the same node in SearchSharesSubNodes depends
                        ' on this guard.
                        If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(Me.ReportGrid, iParentNode.Text) Then
                            Dim adrow As Integer = Me.ReportGrid.Rows.Add
                            Me.ReportGrid.Rows.Item(adrow).Cells.Item(0).Value = iParentNode.Text
                            Me.ReportGrid.Rows.Item(adrow).Tag = GetGrandparentText(iParentNode)
                        End If
                    Else
                        If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(Me.ReportGrid, iParentNode.Text) Then
                            Dim adrow As Integer = Me.ReportGrid.Rows.Add
                            Me.ReportGrid.Rows.Item(adrow).Cells.Item(0).Value = iParentNode.Text
                            Me.ReportGrid.Rows.Item(adrow).Tag = If(iParentNode.Parent Is Nothing, String.Empty, iParentNode.Parent.Text)
                        End If
                    End If
                End If

                ' Runs for every root, marked or not, so marked shares and servers under unmarked
                ' roots are still collected.
                SearchSharesSubNodes(PresentNode:=iParentNode, blnIsCancelled:=blnIsCanelled, blnCollect:=blnCollect)

            Next


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "CollectSelectedShares")
        End Try

    End Sub

    ''' <summary>
    ''' Adds rows for PresentNode and its marked children, then recurses into each child, so rows
    ''' appear in pre-order. A child handled in this loop is examined again at the start of its own
    ''' call, and the ListItemPresentBR check stops it being added twice.
    ''' </summary>
    Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, blnIsCancelled As Boolean, blnCollect As Boolean)
        Dim blnHasChecked As Boolean

        Dim strDomName As String = String.Empty
        Dim strNodeKey As String = String.Empty

        blnHasChecked = False

        Dim IprogressItem As List(Of ShareDomainWrapper) = New List(Of ShareDomainWrapper)
        Dim returnValue As Integer = 0

        Try
            ' strDomName still holds its String.Empty initial value here, so the second branch is
            ' the one taken for PresentNode.
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then
                If strDomName = "server" Then
                    If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(Me.ReportGrid, PresentNode.Text) Then
                        Dim adrow As Integer = Me.ReportGrid.Rows.Add
                        Me.ReportGrid.Rows.Item(adrow).Cells.Item(0).Value = PresentNode.Text
                        Me.ReportGrid.Rows.Item(adrow).Tag = PresentNode.Parent.Parent.Text

                    End If
                Else
                    If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(Me.ReportGrid, PresentNode.Text) Then
                        Dim adrow As Integer = Me.ReportGrid.Rows.Add
                        Me.ReportGrid.Rows.Item(adrow).Cells.Item(0).Value = PresentNode.Text
                        ' Reads the parent's text, which throws for a root node. The Catch below
                        ' then logs and ends this call.
                        Me.ReportGrid.Rows.Item(adrow).Tag = PresentNode.Parent.Text
                    End If
                End If
            End If


            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strNodeKey = PresentNode.Tag
            End If
            If PresentNode.Nodes.Count > 0 Then
                Dim progressnode As TreeNode

                For Each progressnode In PresentNode.Nodes
                    If Not progressnode Is Nothing Then
                        strDomName = String.Empty

                        strDomName = progressnode.Tag
                        ' A marked child with Tag "server" takes its domain from its grandparent;
                        ' any other marked child takes PresentNode's text. Both get a blue,
                        ' underlined "Remove" entry in column 1, which the cell click handler
                        ' treats as a delete action.
                        If progressnode.ImageKey = "checked1" Then
                            strNodeKey = progressnode.Tag
                            If strDomName = "server" Then
                                If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(Me.ReportGrid, progressnode.Text) Then
                                    Dim adrow As Integer = Me.ReportGrid.Rows.Add
                                    Me.ReportGrid.Rows.Item(adrow).Cells.Item(0).Value = progressnode.Text
                                    Me.ReportGrid.Rows.Item(adrow).Cells.Item(1).Value = "Remove"
                                    Me.ReportGrid.Rows.Item(adrow).Cells.Item(1).Style.ForeColor = Color.Blue
                                    Me.ReportGrid.Rows.Item(adrow).Cells.Item(1).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                    Me.ReportGrid.Rows.Item(adrow).Tag = progressnode.Parent.Parent.Text
                                End If
                            Else
                                If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(Me.ReportGrid, progressnode.Text) Then
                                    Dim adrow As Integer = Me.ReportGrid.Rows.Add
                                    Me.ReportGrid.Rows.Item(adrow).Cells.Item(0).Value = progressnode.Text
                                    Me.ReportGrid.Rows.Item(adrow).Cells.Item(1).Value = "Remove"
                                    Me.ReportGrid.Rows.Item(adrow).Cells.Item(1).Style.ForeColor = Color.Blue
                                    Me.ReportGrid.Rows.Item(adrow).Cells.Item(1).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                    Me.ReportGrid.Rows.Item(adrow).Tag = progressnode.Parent.Text
                                End If
                            End If
                        ElseIf progressnode.ImageKey = "checked1" And progressnode.Tag = "scanserver" Then

                            strNodeKey = progressnode.Tag
                            If strDomName = "server" Then
                                If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(Me.ReportGrid, progressnode.Text) Then
                                    Dim adrow As Integer = Me.ReportGrid.Rows.Add
                                    Me.ReportGrid.Rows.Item(adrow).Cells.Item(0).Value = progressnode.Text

                                    Me.ReportGrid.Rows.Item(adrow).Tag = progressnode.Parent.Parent.Text
                                End If
                            Else
                                If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(Me.ReportGrid, progressnode.Text) Then
                                    Dim adrow As Integer = Me.ReportGrid.Rows.Add
                                    Me.ReportGrid.Rows.Item(adrow).Cells.Item(0).Value = progressnode.Text

                                    Me.ReportGrid.Rows.Item(adrow).Tag = progressnode.Parent.Text
                                End If
                            End If

                        End If
                    End If
                    ' Recurses for every child, marked or not. A failure inside the child's call
                    ' is logged there, so this loop carries on with the next sibling.
                    SearchSharesSubNodes(PresentNode:=progressnode, blnIsCancelled:=blnIsCancelled, blnCollect:=blnCollect)

                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "SearchSharesSubNodes")
        End Try

    End Sub

    Private Sub OnServersGridCellClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ReportGrid.CellClick
        ' With On Error Resume Next, a failing statement is skipped and the handler goes on, so
        ' errors in this handler are never logged.
        On Error Resume Next
        ' RowIndex -1 is the column header row, which has no cells to act on.
        If e.RowIndex = -1 Then Return
        ' The cell holding "Click here to add servers" opens frmConfigureServers modally. It
        ' starts with an empty ServerInfo list, and its result is merged only when the dialog
        ' returns OK.
        If e.ColumnIndex = 0 And Me.ReportGrid.Rows(e.RowIndex).Cells.Item(0).Value = "Click here to add servers" Then
            Dim iForm As New frmConfigureServers
            iForm.ServerInfo = New List(Of HostShareInfo)
            Me.ReportGrid.ClearSelection()


            Dim result As DialogResult = iForm.ShowDialog()
            If result = Windows.Forms.DialogResult.OK Then
                ' SelectedButtonIndex 0 copies names and row Tags from the dialog's GrdServers.
                ' Indexes 1 and 2 copy HostName and DomainName from ServerInfo. Any other index
                ' adds nothing.
                If iForm.SelectedButtonIndex = 0 Then
                    For Each iRow As DataGridViewRow In iForm.GrdServers.Rows

                        If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(Me.ReportGrid, iRow.Cells.Item(0).Value) Then
                            Dim adrow As Integer = Me.ReportGrid.Rows.Add
                            Me.ReportGrid.Rows.Item(adrow).Cells.Item(0).Value = iRow.Cells.Item(0).Value
                            Me.ReportGrid.Rows.Item(adrow).Cells.Item(1).Value = "Remove"
                            Me.ReportGrid.Rows.Item(adrow).Cells.Item(1).Style.ForeColor = Color.Blue
                            Me.ReportGrid.Rows.Item(adrow).Cells.Item(1).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            ' Row Tag carries the domain name, the same convention used for rows
                            ' built from the tree.
                            Me.ReportGrid.Rows.Item(adrow).Tag = iRow.Tag
                        End If
                    Next
                ElseIf iForm.SelectedButtonIndex = 1 Then
                    If iForm.ServerInfo.Count > 0 Then
                        For Each i As HostShareInfo In iForm.ServerInfo
                            If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(Me.ReportGrid, i.HostName) Then
                                Dim adrow As Integer = Me.ReportGrid.Rows.Add
                                Me.ReportGrid.Rows.Item(adrow).Cells.Item(0).Value = i.HostName
                                Me.ReportGrid.Rows.Item(adrow).Tag = i.DomainName
                                Me.ReportGrid.Rows.Item(adrow).Cells.Item(1).Value = "Remove"
                                Me.ReportGrid.Rows.Item(adrow).Cells.Item(1).Style.ForeColor = Color.Blue
                                Me.ReportGrid.Rows.Item(adrow).Cells.Item(1).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)

                            End If
                        Next
                    End If
                ElseIf iForm.SelectedButtonIndex = 2 Then
                    If iForm.ServerInfo.Count > 0 Then
                        For Each i As HostShareInfo In iForm.ServerInfo
                            If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(Me.ReportGrid, i.HostName) Then
                                Dim adrow As Integer = Me.ReportGrid.Rows.Add
                                Me.ReportGrid.Rows.Item(adrow).Cells.Item(0).Value = i.HostName
                                Me.ReportGrid.Rows.Item(adrow).Tag = i.DomainName
                                Me.ReportGrid.Rows.Item(adrow).Cells.Item(1).Value = "Remove"
                                Me.ReportGrid.Rows.Item(adrow).Cells.Item(1).Style.ForeColor = Color.Blue
                                Me.ReportGrid.Rows.Item(adrow).Cells.Item(1).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)

                            End If
                        Next
                    End If
                End If
            End If
            ' Disposed after the dialog returns, whether or not OK was pressed.
            iForm.Dispose()
        Else
            ' Any click in column 1 deletes the row, except at row 0 or when the grid has at most
            ' one row.
            If e.ColumnIndex = 1 Then
                If e.RowIndex <> 0 Then
                    If Me.ReportGrid.Rows.Count <= 1 Then
                        Return
                    End If
                    Me.ReportGrid.Rows.RemoveAt(e.RowIndex)
                    Me.ReportGrid.ClearSelection()

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets the pointer when it leaves a cell, so the hand shape from the mouse-move handler does
    ''' not persist.
    ''' </summary>
    Private Sub ResetServersGridCursor(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ReportGrid.CellMouseLeave
        Me.ReportGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows a hand only over the two kinds of cell that the click handler acts on: the add-servers
    ''' cell in column 0 and a cell reading "Remove" in column 1.
    ''' </summary>
    Private Sub OnServersGridCellMouseMove(sender As System.Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles ReportGrid.CellMouseMove
        Try
            ' On the header row no cell value is read; the pointer is reset instead.
            If e.RowIndex = -1 Then
                Me.ReportGrid.Cursor = Cursors.Default
                Exit Sub
            End If
            If e.ColumnIndex = 0 Then
                If Me.ReportGrid.Rows(e.RowIndex).Cells.Item(0).Value = "Click here to add servers" Then
                    Me.ReportGrid.Cursor = Cursors.Hand
                Else
                    Me.ReportGrid.Cursor = Cursors.Default
                End If
            ElseIf e.ColumnIndex = 1 Then
                If Me.ReportGrid.Rows(e.RowIndex).Cells.Item(1).Value = "Remove" Then
                    Me.ReportGrid.Cursor = Cursors.Hand
                Else
                    Me.ReportGrid.Cursor = Cursors.Default
                End If
            Else
                Me.ReportGrid.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "grdServers_CellMouseMove")
        End Try
    End Sub


    ''' <summary>
    ''' A double-click on a root node or on a node labelled "Shares" does nothing.
    ''' </summary>
    Private Sub OnBuiltinReportNodeDoubleClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwBuiltinReports.NodeMouseDoubleClick
        Try
            If Not e.Node.Text = "Shares" And Not IsNothing(e.Node.Parent) Then
                ' The clicked node is made the selection before GoToNextStep runs.
                Me.tvwBuiltinReports.SelectedNode = e.Node
                GoToNextStep(sender, e)

            End If
            Exit Sub
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "tvwBuiltinReports_NodeMouseDoubleClick")
        End Try
    End Sub

End Class
End Namespace
