' Walks the wizard's share-selection tree and turns selected share nodes into two outputs. When
' blnCollect is set, it adds SharedFolderInfo entries to the form-level _sharedFolderCollection.
' Unless the run is flagged as cancelled, it adds rows to ResultsGrid through
' AddSharedFolderToGrid. Each CollectSelectedShares variant loops over the root nodes and passes
' every root to SearchSharesSubNodes, which handles that node and its direct children and then
' recurses, so every variant descends through SearchSharesSubNodes. A share is recognised by a Tag
' string starting with "*$^&@", and nodes tagged "server" or "scanserver" are never taken as
' shares.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
    Partial Public Class frmManagerPowerSearchWizard
        Inherits System.Windows.Forms.Form

#Region "Shares"
        ''' <summary>
        ''' Top-level pass that differs from CollectSelectedShares in two ways: only "WKC" and "DC"
        ''' grandparents move the grid's third argument up to the great-grandparent, and no grid row
        ''' is selected afterwards. Descent below each root still runs through SearchSharesSubNodes,
        ''' which also honours "SERVER".
        ''' </summary>
        Public Sub CollectSelectedShares34(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
            Dim strSharename As String = String.Empty
            Dim strFolderName As String = String.Empty
            Dim blnIncludeSubfolder As Boolean = False
            Dim ilevel As Integer = 0

            Try
                For Each trvNode As TreeNode In trvShareFolder.Nodes
                    'share list collection
                    If (Not trvNode Is Nothing And trvNode.ImageKey = "checked1") And Not (trvNode.Tag = "server" Or trvNode.Tag = "scanserver") Then
                        strFolderName = trvNode.Tag
                        ' Root nodes are collected only when their Tag is exactly "#SHARE#",
                        ' whereas deeper nodes qualify through the "*$^&@" prefix, so the two
                        ' tests pick different nodes.
                        If blnCollect AndAlso Not String.IsNullOrEmpty(strFolderName) AndAlso strFolderName = "#SHARE#" Then
                            'add shares
                            Dim objSI As New SharedFolderInfo()
                            objSI.SharedFolderName = trvNode.Text
                            blnIncludeSubfolder = objSI.IncludeSubFolders
                            ilevel = objSI.SubFolderLevel

                            ' The key is the lower-cased node text, so "Docs" and "DOCS" share one
                            ' entry and the SharedFolderInfo stored first for that name is the one
                            ' kept.
                            If _sharedFolderCollection.Contains(LCase(trvNode.Text)) = False Then
                                _sharedFolderCollection.Add(objSI, LCase(trvNode.Text))
                            End If

                            objSI = Nothing

                        End If

                    End If

                    If trvNode.ImageKey = "checked1" And Not (trvNode.Tag = "server" Or trvNode.Tag = "scanserver") Then
                        strSharename = trvNode.Tag
                        If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strSharename) AndAlso strSharename.StartsWith("*$^&@") Then
                            Dim strShare As String = (strSharename.Replace("*$^&@", "").Trim())
                            ' The third argument depends on the grandparent's tag. For a path Z >
                            ' Y > X > Docs where Y is tagged "DC", the call passes "Docs" and "Z".
                            ' With any other tag on Y, it passes "Docs" and "Y".
                            If trvNode.Parent.Parent.Tag = "WKC" Or trvNode.Parent.Parent.Tag = "DC" Then
                                AddSharedFolderToGrid(ResultsGrid, trvNode.Text, trvNode.Parent.Parent.Parent.Text)

                            Else
                                AddSharedFolderToGrid(ResultsGrid, trvNode.Text, trvNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    ' Each root is handed to the recursive walker whether or not it qualified
                    ' above, so checked shares deeper in an unchecked branch are still reached.
                    SearchSharesSubNodes(trvNode, blnIsCanelled, blnCollect)
                Next
            Catch ex As Exception
                ' An exception ends the loop over the remaining roots. It is only logged, under
                ' the name CollectSelectedShares.
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedShares")
            End Try
        End Sub

        ''' <summary>
        ''' Handles one node and its direct children, then recurses into each child. The recursion
        ''' goes through SearchSharesSubNodes rather than this method, so only the top node here
        ''' uses the narrower "WKC"/"DC" rule.
        ''' </summary>
        Public Sub SearchSharesSubNodes34(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
            Dim strSharename As String = String.Empty
            Dim strFolderName As String = String.Empty
            Dim blnIncludeSubfolder As Boolean = False
            Dim ilevel As Integer = 0

            Try


                If (Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                    strFolderName = PresentNode.Tag
                    If blnCollect AndAlso Not String.IsNullOrEmpty(strFolderName) AndAlso strFolderName.StartsWith("*$^&@") Then
                        Dim objSI As New SharedFolderInfo()
                        objSI.SharedFolderName = PresentNode.Text
                        blnIncludeSubfolder = objSI.IncludeSubFolders
                        ilevel = objSI.SubFolderLevel

                        If _sharedFolderCollection.Contains(LCase(PresentNode.Text)) = False Then
                            _sharedFolderCollection.Add(objSI, LCase(PresentNode.Text))
                        End If

                        objSI = Nothing
                    End If
                End If
                If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                    strSharename = PresentNode.Tag
                End If
                ' strSharename stays empty unless the checked test above passed, so an unchecked
                ' node never reaches the grid at this step.
                If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSharename) AndAlso strSharename.StartsWith("*$^&@") Then
                    If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                        AddSharedFolderToGrid(ResultsGrid, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                    Else
                        AddSharedFolderToGrid(ResultsGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)
                    End If
                End If
                If PresentNode.Nodes.Count > 0 Then
                    For Each mNode As TreeNode In PresentNode.Nodes
                        If mNode IsNot Nothing Then
                            strFolderName = String.Empty
                            strFolderName = mNode.Tag
                            ' Unlike the test on PresentNode, this one ignores ImageKey, so a
                            ' child carrying the marker prefix is collected whether or not it
                            ' shows the checked image.
                            If blnCollect AndAlso Not String.IsNullOrEmpty(strFolderName) AndAlso strFolderName.StartsWith("*$^&@") Then
                                Dim objSI As New SharedFolderInfo()
                                objSI.SharedFolderName = mNode.Text
                                blnIncludeSubfolder = objSI.IncludeSubFolders
                                ilevel = objSI.SubFolderLevel

                                If _sharedFolderCollection.Contains(LCase(mNode.Text)) = False Then
                                    _sharedFolderCollection.Add(objSI, LCase(mNode.Text))
                                End If

                                objSI = Nothing

                            End If


                            strSharename = String.Empty

                            If mNode.ImageKey = "checked1" And Not (mNode.Tag = "server" Or mNode.Tag = "scanserver") Then
                                strSharename = mNode.Tag
                                If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSharename) AndAlso strSharename.StartsWith("*$^&@") Then
                                    If mNode.Parent.Parent.Tag = "WKC" Or mNode.Parent.Parent.Tag = "DC" Then
                                        AddSharedFolderToGrid(ResultsGrid, mNode.Text, mNode.Parent.Parent.Parent.Text)
                                    Else
                                        AddSharedFolderToGrid(ResultsGrid, mNode.Text, mNode.Parent.Parent.Text)
                                    End If
                                End If
                            End If


                        End If
                        ' Each child is processed again as PresentNode in this call. The Contains
                        ' guard keeps the collection from holding a second entry for it.
                        SearchSharesSubNodes(mNode, blnIsCancelled, blnCollect)
                    Next
                End If
            Catch ex As Exception
                ' Each recursive call has its own Try, so an exception here is logged and abandons
                ' only this subtree while the caller's loop continues with the next sibling.
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
            End Try
        End Sub

        ''' <summary>
        ''' Main entry for gathering the selection. blnCollect controls whether the collection is
        ''' filled, and blnIsCanelled suppresses only the grid rows, not the collecting.
        ''' </summary>
        Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
            Dim strSharename As String = String.Empty
            Dim strFolderName As String = String.Empty
            Dim blnIncludeSubfolder As Boolean = False
            Dim ilevel As Integer = 0

            Try
                For Each trvNode As TreeNode In trvShareFolder.Nodes
                    'share list collection
                    If (Not trvNode Is Nothing And trvNode.ImageKey = "checked1") And Not (trvNode.Tag = "server" Or trvNode.Tag = "scanserver") Then
                        strFolderName = trvNode.Tag
                        If blnCollect AndAlso Not String.IsNullOrEmpty(strFolderName) AndAlso strFolderName = "#SHARE#" Then
                            'add shares
                            Dim objSI As New SharedFolderInfo()
                            objSI.SharedFolderName = trvNode.Text
                            blnIncludeSubfolder = objSI.IncludeSubFolders
                            ilevel = objSI.SubFolderLevel

                            If _sharedFolderCollection.Contains(LCase(trvNode.Text)) = False Then
                                _sharedFolderCollection.Add(objSI, LCase(trvNode.Text))
                            End If

                            objSI = Nothing

                        End If

                    End If

                    If trvNode.ImageKey = "checked1" And Not (trvNode.Tag = "server" Or trvNode.Tag = "scanserver") Then
                        strSharename = trvNode.Tag
                        If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strSharename) AndAlso strSharename.StartsWith("*$^&@") Then
                            ' "SERVER" joins "WKC" and "DC" as the grandparent tags that cause the
                            ' great-grandparent's text to be passed instead of the grandparent's.
                            If trvNode.Parent.Parent.Tag = "WKC" Or trvNode.Parent.Parent.Tag = "DC" Or trvNode.Parent.Parent.Tag = "SERVER" Then
                                AddSharedFolderToGrid(ResultsGrid, trvNode.Text, trvNode.Parent.Parent.Parent.Text)

                            Else
                                AddSharedFolderToGrid(ResultsGrid, trvNode.Text, trvNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    ' All recursion below the roots happens here, so the order of grid rows
                    ' follows a depth-first walk of each root in turn.
                    SearchSharesSubNodes(trvNode, blnIsCanelled, blnCollect)
                Next

                ' Selects the first row once the walk has finished and any rows exist. An
                ' exception during the walk jumps past this step.
                If ResultsGrid.Rows.Count > 0 Then
                    ResultsGrid.Rows(0).Selected = True
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedShares")
            End Try
        End Sub

        ''' <summary>
        ''' Recursive worker used by every top-level variant. Besides marker-tagged shares, it
        ''' handles "ShareList" nodes by loading their saved shares into the grid.
        ''' </summary>
        Public Sub SearchSharesSubNodes(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
            Dim strSharename As String = String.Empty
            Dim strFolderName As String = String.Empty
            Dim blnIncludeSubfolder As Boolean = False
            Dim ilevel As Integer = 0

            ' A new list is created on every call. It is filled only when this node is a checked
            ' ShareList node.
            Dim savedsharefolder As New List(Of ShareDomainWrapper)
            Try

                ' The node must show the "checked1" image and not be a server entry before its Tag
                ' is examined for collecting.
                If (Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                    strFolderName = PresentNode.Tag
                    If blnCollect AndAlso Not String.IsNullOrEmpty(strFolderName) AndAlso strFolderName.StartsWith("*$^&@") Then
                        Dim objSI As New SharedFolderInfo()
                        objSI.SharedFolderName = PresentNode.Text
                        blnIncludeSubfolder = objSI.IncludeSubFolders
                        ilevel = objSI.SubFolderLevel

                        If _sharedFolderCollection.Contains(LCase(PresentNode.Text)) = False Then
                            _sharedFolderCollection.Add(objSI, LCase(PresentNode.Text))
                        End If

                        objSI = Nothing

                    End If
                End If

                ' strSharename is filled only for a checked, non-server node. That empty default
                ' is what keeps both grid branches below from running for anything else.
                If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                    strSharename = PresentNode.Tag
                End If
                ' The marker prefix is tested first. A "ShareList" tag lacks that prefix, so such
                ' a node falls through to the ElseIf.
                If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSharename) AndAlso strSharename.StartsWith("*$^&@") Then
                    If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Or PresentNode.Parent.Parent.Tag = "SERVER" Then
                        AddSharedFolderToGrid(ResultsGrid, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                    Else
                        AddSharedFolderToGrid(ResultsGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)
                    End If
                ElseIf Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSharename) AndAlso PresentNode.Tag = "ShareList" Then
                    ' The node text is passed along with the fresh list so that the saved share
                    ' folders for that name are loaded into it.
                    NtfsSecurityReports.ReportHelpers.GetSavedShareFolders(PresentNode.Text, savedsharefolder)
                    ' _shareDomains is repointed to this call's list. If several checked ShareList
                    ' nodes are visited, the list from the last one is left there.
                    _shareDomains = savedsharefolder
                    ' Rows for the loaded shares are added to the same ResultsGrid that single
                    ' shares go to.
                    AddSharesFromProfile(ResultsGrid, savedsharefolder)
                End If

                If PresentNode.Nodes.Count > 0 Then
                    For Each mNode As TreeNode In PresentNode.Nodes
                        If mNode IsNot Nothing Then
                            strFolderName = String.Empty
                            strFolderName = mNode.Tag
                            ' The same prefix rule as for PresentNode applies, with no ImageKey
                            ' check.
                            If blnCollect AndAlso Not String.IsNullOrEmpty(strFolderName) AndAlso strFolderName.StartsWith("*$^&@") Then
                                Dim objSI As New SharedFolderInfo()
                                objSI.SharedFolderName = mNode.Text
                                blnIncludeSubfolder = objSI.IncludeSubFolders
                                ilevel = objSI.SubFolderLevel
                                ' The collection is created here if it does not exist yet, so
                                ' child entries have somewhere to go.
                                If _sharedFolderCollection Is Nothing Then
                                    _sharedFolderCollection = New Collection
                                End If

                                If _sharedFolderCollection.Contains(LCase(mNode.Text)) = False Then
                                    _sharedFolderCollection.Add(objSI, LCase(mNode.Text))
                                End If

                                objSI = Nothing

                            End If


                            ' The value is reset per child, so a name left from the parent or an
                            ' earlier sibling cannot be reused.
                            strSharename = String.Empty

                            If mNode.ImageKey = "checked1" And Not (mNode.Tag = "server" Or mNode.Tag = "scanserver") Then
                                strSharename = mNode.Tag
                                If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSharename) AndAlso strSharename.StartsWith("*$^&@") Then
                                    ' Same tag rule as at the top of the method. A grandparent
                                    ' tagged "WKC", "DC" or "SERVER" moves the third argument up
                                    ' one more level.
                                    If mNode.Parent.Parent.Tag = "WKC" Or mNode.Parent.Parent.Tag = "DC" Or mNode.Parent.Parent.Tag = "SERVER" Then
                                        AddSharedFolderToGrid(ResultsGrid, mNode.Text, mNode.Parent.Parent.Parent.Text)
                                    Else
                                        AddSharedFolderToGrid(ResultsGrid, mNode.Text, mNode.Parent.Parent.Text)
                                    End If
                                End If
                            End If


                        End If
                        ' Recursing on every child, including unchecked ones, lets a checked share
                        ' under an unchecked folder still be found.
                        SearchSharesSubNodes(mNode, blnIsCancelled, blnCollect)
                    Next
                End If


            Catch ex As Exception
                ' Logged under SearchSharesSubNodes. The exception does not propagate, so callers
                ' cannot tell that a subtree was skipped.
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
            End Try
        End Sub

        ''' <summary>
        ''' Variant that uses the node's Checked property for grid rows, while still requiring the
        ''' "checked1" image for collecting "#SHARE#" roots.
        ''' </summary>
        Public Sub CollectSelectedShares_t(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
            Dim strSharename As String = String.Empty
            Dim strFolderName As String = String.Empty
            Dim blnIncludeSubfolder As Boolean = False
            Dim ilevel As Integer = 0

            Try
                For Each trvNode As TreeNode In trvShareFolder.Nodes
                    'share list collection
                    If (Not trvNode Is Nothing) And trvNode.ImageKey = "checked1" Then
                        strFolderName = trvNode.Tag
                        ' Collecting requires both blnCollect and the exact "#SHARE#" tag on a
                        ' root whose image is "checked1".
                        If blnCollect AndAlso Not String.IsNullOrEmpty(strFolderName) AndAlso strFolderName = "#SHARE#" Then
                            'add shares
                            Dim objSI As New SharedFolderInfo()
                            objSI.SharedFolderName = trvNode.Text
                            blnIncludeSubfolder = objSI.IncludeSubFolders
                            ilevel = objSI.SubFolderLevel

                            If _sharedFolderCollection.Contains(LCase(trvNode.Text)) = False Then
                                _sharedFolderCollection.Add(objSI, LCase(trvNode.Text))
                            End If

                            objSI = Nothing

                        End If

                    End If

                    ' Here the grid test reads Checked rather than ImageKey, so a root can be
                    ' listed while its image shows otherwise.
                    If trvNode.Checked Then
                        strSharename = trvNode.Tag
                        ' No server exclusion is needed here, because "server" and "scanserver"
                        ' tags never start with the marker prefix.
                        If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strSharename) AndAlso strSharename.StartsWith("*$^&@") Then
                            Dim strShare As String = (strSharename.Replace("*$^&@", "").Trim())
                            If trvNode.Parent.Parent.Tag = "WKC" Or trvNode.Parent.Parent.Tag = "DC" Then
                                AddSharedFolderToGrid(ResultsGrid, trvNode.Text, trvNode.Parent.Parent.Parent.Text)
                            Else
                                AddSharedFolderToGrid(ResultsGrid, trvNode.Text, trvNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    ' Descent uses the ImageKey-based SearchSharesSubNodes, so only the roots
                    ' follow the Checked rule.
                    SearchSharesSubNodes(trvNode, blnIsCanelled, blnCollect)
                Next
            Catch ex As Exception
                ' Logged under the same name as the main CollectSelectedShares, so log entries
                ' from the two cannot be told apart.
                WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedShares")
            End Try
        End Sub
#End Region
    End Class
End Namespace
