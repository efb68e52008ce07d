' Appends one row to a DataGridView, with one writer class per grid layout. The caller must fill a
' writer's public fields, including Grid or Owner, before calling AddRow, which reads them without
' checks. AddRow adds a row, keeps the index it gets back, fills cells by fixed column position,
' makes the action cells blue and underlined, and stores a key in the row's Tag. The list writer
' has no grid of its own: it writes through its ListRows owner's Grid and RowIndex, so every
' writer sharing one owner also shares that index.
Namespace NtfsSecurityReports
    Partial Friend Class PowerExportForm
        Inherits Form

        Partial Friend Class EntryRows

            Partial Friend Class EntryRowWriter
                Public Suffix As String
                Public Enabled As Boolean
                Public RowIndex As Integer
                Public Prefix As String
                Public Grid As DataGridView
                Public Owner As PowerExportForm.EntryRows

                Public Sub AddRow()
                    RowIndex = Grid.Rows.Add()
                    Grid.Rows(RowIndex).Cells(0).Value = Prefix & Suffix
                    Grid.Rows(RowIndex).Cells(1).Value = Enabled
                    Grid.Rows(RowIndex).Cells(2).Value = "All"
                    Grid.Rows(RowIndex).Cells(3).Value = "Edit..."
                    Grid.Rows(RowIndex).Cells(4).Value = "Remove"
                    Grid.Rows(RowIndex).Cells(3).Style.ForeColor = Color.Blue
                    Grid.Rows(RowIndex).Cells(3).Style.Font = New Font("Tahoma", 9.0F, FontStyle.Underline)
                    Grid.Rows(RowIndex).Cells(4).Style.ForeColor = Color.Blue
                    Grid.Rows(RowIndex).Cells(4).Style.Font = New Font("Tahoma", 9.0F, FontStyle.Underline)
                    ' The Tag comes from the owning EntryRows, so each row that one owner's
                    ' writers add gets the same tag.
                    Grid.Rows(RowIndex).Tag = Owner.RowTag
                End Sub
            End Class

        End Class

        Friend Class RowWriter
            Public RowIndex As Integer
            Public Key As String
            Public Title As String
            Public Detail As String
            Public Grid As DataGridView

            Public Sub AddRow()
                RowIndex = Grid.Rows.Add()
                Grid.Rows(RowIndex).Cells(0).Value = Title
                Grid.Rows(RowIndex).Cells(1).Value = Detail
                Grid.Rows(RowIndex).Cells(2).Value = "Remove"
                Grid.Rows(RowIndex).Cells(2).Style.ForeColor = Color.Blue
                Grid.Rows(RowIndex).Cells(2).Style.Font = New Font("Tahoma", 9.0F, FontStyle.Underline)
                ' Key goes into the row's Tag, not into a visible cell.
                Grid.Rows(RowIndex).Tag = Key
                Grid.ClearSelection()
            End Sub
        End Class

        Friend Class ListRows
            Public RowIndex As Integer
            Public Grid As DataGridView

            Friend Class ListEntryRowWriter
                Public Values As List(Of String)
                Public Name As String
                Public Owner As PowerExportForm.ListRows

                ''' <summary>
                ''' Copies Name and the reference to Values, not the list's items, so both writers
                ''' see later changes to that list. Owner is not copied and must be set before
                ''' AddRow.
                ''' </summary>
                Public Sub New(ByVal other As PowerExportForm.ListRows.ListEntryRowWriter)
                    If other IsNot Nothing Then
                        Name = other.Name
                        Values = other.Values
                    End If
                End Sub

                Public Sub AddRow()
                    Owner.RowIndex = Owner.Grid.Rows.Add()
                    Owner.Grid.Rows(Owner.RowIndex).Cells(0).Value = Name
                    ' Values needs at least two items: item 0 is shown in column 1 and item 1
                    ' becomes the row's Tag. With fewer items, indexing throws
                    ' ArgumentOutOfRangeException.
                    Owner.Grid.Rows(Owner.RowIndex).Cells(1).Value = Values(0).ToString()
                    Owner.Grid.Rows(Owner.RowIndex).Cells(2).Value = "Remove"
                    Owner.Grid.Rows(Owner.RowIndex).Cells(2).Style.ForeColor = Color.Blue
                    Owner.Grid.Rows(Owner.RowIndex).Cells(2).Style.Font = New Font("Tahoma", 9.0F, FontStyle.Underline)
                    Owner.Grid.Rows(Owner.RowIndex).Tag = Values(1).ToString()
                    Owner.Grid.ClearSelection()
                End Sub
            End Class
        End Class

    End Class
End Namespace
