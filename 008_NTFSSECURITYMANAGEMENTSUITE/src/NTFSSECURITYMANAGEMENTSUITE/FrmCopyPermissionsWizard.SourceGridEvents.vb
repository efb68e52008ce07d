' Handles clicks, cursor changes and selection on the wizard's source and target folder grids, and
' loads the permissions of the folder chosen as source. Clicking a source row's first column works
' like a single-choice checkbox: rows with other paths are cleared, the clicked row toggles, and
' if it ends up checked, LoadPermissions refills the permission lists for that path. Clicking the
' placeholder row's path cell opens the share selection dialog and adds the chosen shares as rows.
' The Remove column deletes rows. The cursor and selection handlers keep the placeholder row from
' looking like, or staying, a normal selected row.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Application.UI

Namespace NTFSSECURITYMANAGEMENTSUITE


Partial Public Class FrmCopyPermissionsWizard
    Inherits Form

#Region "Private Members"

#End Region

#Region "Public Members"

    Public Enum UserEnumMode
        Server
        ComputerProfile
        UserGroupProfile
    End Enum

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Resets both option checkboxes and empties every list before filling them, so results from
    ''' the previously loaded folder never mix in. Errors are logged, and the Finally block restores
    ''' the cursor even when loading fails.
    ''' </summary>
    Private Sub LoadPermissions(ByVal sFolder As String)
        Try
            Cursor.Current = Cursors.WaitCursor
            ReplaceCheckBox.Checked = False
            InheritCheckBox2.Checked = False
            FoldersListView.Items.Clear()
            _flagsListView.View = View.Details
            ' Columns are added only on the first load, so repeated loads do not duplicate the
            ' headers.
            If _flagsListView.Columns.Count = 0 Then
                _flagsListView.Columns.Add("IFlag")
                _flagsListView.Columns.Add("PFlag")
            End If
            If _flagsListView.Items.Count <> 0 Then
                _flagsListView.Items.Clear()
            End If
            If _accountListView2.Items.Count <> 0 Then
                _accountListView2.Items.Clear()
            End If
            SetColumnHeaders(sFolder)
            ' Directory.Exists is also false for missing or unreachable paths, so those go to
            ' ShowFilePermissions too, not only real files.
            If Not Directory.Exists(sFolder) Then
                ShowFilePermissions(sFolder)
            Else
                DisplayDirectoryPermissions(sFolder)
            End If
            ' Every loaded folder row starts checked, and the select-all box is set to match that
            ' state.
            For RowIndex = 0 To FoldersListView.Items.Count - 1
                FoldersListView.Items(RowIndex).Checked = True
            Next
            SelectAllCheckBox.Checked = True
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "NTFSMANAGER-Main-frmCopyPermissionWizard", "ItemChecked")
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Row index -1 is the column header, which is ignored.
    ''' </summary>
    Private Sub HandleFolderPathCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SourceGrid.CellClick
        Dim blnAddAsTarget As Boolean
        Try
            If e.RowIndex = -1 Then
                Exit Sub
            End If
            If e.ColumnIndex = 0 Then
                If Not (SourceGrid.Rows(e.RowIndex).Cells(1).Value = "Click here to add shared folder") Then
                    Dim objSelectedRow As DataGridViewRow = SourceGrid.Rows(e.RowIndex)
                    For Each objRow As DataGridViewRow In SourceGrid.Rows
                        ' Rows whose path equals the clicked row's path keep their check value.
                        ' All other rows are cleared, so at most one distinct path stays checked.
                        If objSelectedRow.Cells(1).Value = objRow.Cells(1).Value Then
                        Else
                            objRow.Cells(0).Value = False
                        End If
                    Next
                    ' The check is toggled, so clicking an already checked row unchecks it.
                    ' Nothing is then reloaded, and the lists keep the last folder's permissions.
                    If SourceGrid.Rows(e.RowIndex).Cells(0).Value = True Then
                        SourceGrid.Rows(e.RowIndex).Cells(0).Value = False
                    Else
                        SourceGrid.Rows(e.RowIndex).Cells(0).Value = True
                    End If
                    If SourceGrid.Rows(e.RowIndex).Cells(0).Value = True Then
                        LoadPermissions(SourceGrid.Rows(e.RowIndex).Cells(1).Value())
                    End If
                    SourceGrid.ClearSelection()
                Else
                    ' The placeholder row's checkbox is forced off, so it can never become the
                    ' source.
                    SourceGrid.Rows(e.RowIndex).Cells(0).Value = False
                    SourceGrid.ClearSelection()
                End If
            ElseIf e.ColumnIndex = 1 And (SourceGrid.Rows(e.RowIndex).Cells(1).Value = "Click here to add shared folder") Then
                'ADD new row & select the shares
                NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = True
                ' The shared flag and the class-level blnNotEnumerateShare are set before the
                ' dialog is shown modally.
                Dim FileServerForm As New frmShareSelection
                FileServerForm.FileServerNotRequire = True
                Dim objDialogResult As New DialogResult
                frmShareSelection.blnNotEnumerateShare = False
                objDialogResult = FileServerForm.ShowDialog()

                If objDialogResult = DialogResult.OK Then
                    ' Button index 0 adds one folder row per row of the dialog's share grid,
                    ' carrying its Tag. blnAddAsTarget is never assigned here, so it always passes
                    ' False.
                    If FileServerForm.SelectedButtonIndex = 0 Then
                        For Each dgvr As DataGridViewRow In FileServerForm.ShareGrid.Rows
                            AddFolderRow(SourceGrid, dgvr.Cells(0).Value, CollectedShares, dgvr.Tag, blnAddAsTarget)
                        Next
                    ElseIf FileServerForm.SelectedButtonIndex = 2 Then
                        ' Indices 2 and 1 store the favorites tree or the permission tree in
                        ' _folderTreeView before starting CollectSelectedShares through the status
                        ' updater.
                        _folderTreeView = FileServerForm.FavoritesTree
                        objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                    ElseIf FileServerForm.SelectedButtonIndex = 1 Then
                        _folderTreeView = FileServerForm.PermissionTree
                        objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                    End If

                End If
                ' The collection above has finished when StartProcess returns, so the dialog is released.
                FileServerForm.Dispose()
                FileServerForm = Nothing
            ElseIf e.ColumnIndex = 2 AndAlso e.RowIndex <> 0 AndAlso SourceGrid.Rows.Count > 1 Then
                SourceGrid.Rows.RemoveAt(e.RowIndex)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "grdFolderPath_CellContentClick")
        End Try
    End Sub

    ''' <summary>
    ''' Restores the default cursor when the mouse leaves a cell, undoing any hand cursor set by
    ''' UpdateCellCursor.
    ''' </summary>
    Private Sub ResetGridCursor(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SourceGrid.CellMouseLeave
        SourceGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows a hand cursor only over the two clickable cells: the placeholder path cell and a cell
    ''' reading Remove. All other cells get the default cursor.
    ''' </summary>
    Private Sub UpdateCellCursor(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles SourceGrid.CellMouseMove
        Try
            If e.RowIndex = -1 Then
                Exit Sub
            End If
            If e.ColumnIndex = 1 Then
                If SourceGrid.Rows(e.RowIndex).Cells(1).Value = "Click here to add shared folder" Then
                    SourceGrid.Cursor = Cursors.Hand
                Else
                    SourceGrid.Cursor = Cursors.Default
                End If
            ElseIf e.ColumnIndex = 2 Then
                If SourceGrid.Rows(e.RowIndex).Cells(2).Value = "Remove" Then
                    SourceGrid.Cursor = Cursors.Hand
                Else
                    SourceGrid.Cursor = Cursors.Default
                End If
            Else
                SourceGrid.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "grdFolders_CellMouseMove")
        End Try
    End Sub

    ''' <summary>
    ''' If any selected row is the placeholder, the whole selection is cleared, not just that row.
    ''' Exceptions are silently ignored.
    ''' </summary>
    Private Sub ClearAddFolderSelection(ByVal sender As Object, ByVal e As System.EventArgs) Handles SourceGrid.SelectionChanged
        Try
            Dim blnIsAvailable As Boolean
            For Each objRow As DataGridViewRow In SourceGrid.SelectedRows
                If objRow.Cells(1).Value = "Click here to add shared folder" Then
                    blnIsAvailable = True
                End If
            Next
            If blnIsAvailable Then
                SourceGrid.ClearSelection()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ClearAddFolderSelectionInList(ByVal sender As Object, ByVal e As System.EventArgs) Handles TargetGrid.SelectionChanged
        Try
            Dim blnIsAvailable As Boolean
            For Each objRow As DataGridViewRow In Me.TargetGrid.SelectedRows
                ' In the target grid the placeholder text is checked in column 0, not column 1 as
                ' in the source grid.
                If objRow.Cells(0).Value = "Click here to add shared folder" Then
                    blnIsAvailable = True
                End If
            Next
            If blnIsAvailable Then
                Me.TargetGrid.ClearSelection()
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
End Namespace
