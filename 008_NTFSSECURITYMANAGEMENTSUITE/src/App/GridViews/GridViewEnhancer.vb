' Sets up DataGridView controls for display and paints one column so that runs of equal values
' look like merged cells. GetDataGridEnhanced resets the grid through
' AssignDefaultGridPropertyValues and then applies the settings of the chosen mode.
' MergeSelectedRow is meant to be called from a grid's CellPainting handler, once per cell. It
' decides each cell's borders and text by comparing the cell with its neighbours in the rows above
' and below.
Imports System.Drawing
Imports System.Windows.Forms
Imports NtfsSecurityReports

Namespace App.GridViews
Friend Class GridViewEnhancer

    ''' <summary>
    ''' Each recognised mode starts from the same reset, so any columns or bound data already on the
    ''' grid are discarded. A Nothing grid, or a mode value not listed here, leaves everything
    ''' untouched.
    ''' </summary>
    Public Shared Sub GetDataGridEnhanced(ByRef GridView As DataGridView, ByVal EnhanceMentType As AppConstants.ListViewEnhanceMode)

        If GridView Is Nothing Then Return

        Select Case EnhanceMentType

            Case AppConstants.ListViewEnhanceMode.DefaultEnhance

                AssignDefaultGridPropertyValues(GridView)
                ' Fill shares the available width among the columns. DefaultEnhanceWithScrollBars
                ' skips this, so AutoSizeColumnsMode keeps whatever value the grid already had.
                GridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                GridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing

            Case AppConstants.ListViewEnhanceMode.DefaultEnhanceWithScrollBars

                AssignDefaultGridPropertyValues(GridView)

            Case AppConstants.ListViewEnhanceMode.ColumnSizeToBeDefined

                AssignDefaultGridPropertyValues(GridView)
                GridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                ' Undoes the wrapping that the reset turns on, so cells stay on a single line.
                GridView.DefaultCellStyle.WrapMode = DataGridViewTriState.False

        End Select

    End Sub

    ''' <summary>
    ''' Because the data source and columns are cleared here, callers must bind data or add columns
    ''' after enhancing, not before. The result is a read-only, single-row, full-row-select grid
    ''' that fills its parent and has no row headers.
    ''' </summary>
    Private Shared Sub AssignDefaultGridPropertyValues(ByRef GridView As DataGridView)

        With GridView

            .DataSource = Nothing
            .Columns.Clear()

            .ColumnCount = 0
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = True
            .AllowUserToResizeRows = False

            .MultiSelect = False
            .ReadOnly = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True

            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            .Dock = DockStyle.Fill
            .RowHeadersVisible = False

        End With

    End Sub

    ''' <summary>
    ''' Paints a cell only when it is in the watched column. The cell's bottom border is drawn only
    ''' where a group ends, and its text only where a group starts. Example for column 1 holding
    ''' "X","X","Y": row 0 shows "X" with no bottom line, row 1 shows no text but gets a bottom
    ''' line, and row 2 shows "Y".
    ''' </summary>
    Public Shared Sub MergeSelectedRow(ByVal DGridView As DataGridView, ByVal ColumnIndex As Integer, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)
        ' Any failing drawing or indexing statement is skipped and painting goes on, so a bad cell
        ' never raises out of the paint handler.
        On Error Resume Next
        If e.ColumnIndex = ColumnIndex Then

            ' The header row has index -1 and is left to the grid's default painting.
            If e.RowIndex <> -1 Then

                Using LineBrush As Brush = New SolidBrush(DGridView.GridColor),
                          backColorBrush As Brush = New SolidBrush(e.CellStyle.BackColor),
                          LinePen As Pen = New Pen(LineBrush)

                    ' The background is filled first because the default painting is suppressed,
                    ' and the lines and text are then drawn over it.
                    e.Graphics.FillRectangle(backColorBrush, e.CellBounds)

                    ' The guard keeps the lookup at row + 1 inside the grid. The next-row
                    ' comparison is made only for rows before the last one.
                    If e.RowIndex < DGridView.Rows.Count - 1 Then
                        If Convert.ToString(DGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex).Value) <> Convert.ToString(e.Value) Then
                            e.Graphics.DrawLine(LinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                        End If
                    End If

                    ' A group also ends where any column to the left changes. Example: column 0
                    ' holding "A","B" with column 1 holding "X","X" still gives row 0 of column 1
                    ' a bottom line.
                    If (e.ColumnIndex > 0) Then
                        Dim i As Integer
                        For i = ColumnIndex - 1 To 0 Step -1
                            If e.RowIndex < DGridView.Rows.Count - 1 Then
                                If ((e.ColumnIndex > 0) AndAlso (Convert.ToString(DGridView.Rows(e.RowIndex + 1).Cells(i).Value) <> Convert.ToString(DGridView.Rows(e.RowIndex).Cells(i).Value))) Then
                                    e.Graphics.DrawLine(LinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    ' The right border is drawn on every painted cell, so column separators stay
                    ' visible through merged runs.
                    e.Graphics.DrawLine(LinePen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)

                    If Not (e.Value Is Nothing) Then

                        ' Text is drawn when this is the first row or the value differs from the
                        ' row above. Values are compared as strings through Convert.ToString.
                        If e.RowIndex > 0 AndAlso (Convert.ToString(DGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex).Value) = Convert.ToString(e.Value)) Then
                        Else
                            e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, System.Drawing.Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, StringFormat.GenericDefault)
                        End If

                        If (e.ColumnIndex > 0) AndAlso (e.RowIndex <= DGridView.Rows.Count - 1) Then

                            Dim i As Integer
                            ' Walks the columns to the left. The text is drawn again at the first
                            ' column whose value differs from the row above, or right away on row
                            ' 0, so that a new parent group shows its value again.
                            For i = ColumnIndex - 1 To 0 Step -1
                                If e.RowIndex > 0 Then
                                    If ((Convert.ToString(DGridView.Rows(e.RowIndex - 1).Cells(i).Value) = Convert.ToString(DGridView.Rows(e.RowIndex).Cells(i).Value))) Then
                                        Continue For
                                    End If
                                End If
                                e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, System.Drawing.Brushes.Black, e.CellBounds.X + 2, e.CellBounds.Y + 5, StringFormat.GenericDefault)
                                Exit For
                            Next

                        End If

                    End If

                    ' Marks the cell as handled, which stops the grid from painting it again over
                    ' this custom drawing.
                    e.Handled = True
                End Using

            End If

        End If

    End Sub

End Class
End Namespace
