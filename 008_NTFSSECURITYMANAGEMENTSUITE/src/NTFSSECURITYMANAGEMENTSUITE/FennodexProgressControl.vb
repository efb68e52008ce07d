' Turns a one-row, 25-column DataGridView on the main form into a block progress bar, where each
' filled block is worth 4 percent. Set Maximum and call Initialize before calling Increment. Each
' Increment counts one step, colors the filled cells dark blue and writes the percentage into the
' middle cell, index 12. The counters are private state, and Initialize resets them.
Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class FennodexProgressControl
    Private _maximum As Integer
    Private _count As Integer
    Private _filledBlocks As Integer
    Private _lastPercent As Integer

    Public Sub New()
    End Sub

    Public Property Maximum() As Integer
        Get
            Return _maximum
        End Get
        Set(ByVal value As Integer)
            _maximum = value
        End Set
    End Property

    Public Sub Initialize()
        _count = 0
        _filledBlocks = 0
        _lastPercent = 0
        ' Setting ColumnCount to zero first discards the old columns, so cells colored in an
        ' earlier run come back unfilled.
        My.Forms.MainForm.fennodexProgBar.ColumnCount = 0
        My.Forms.MainForm.fennodexProgBar.RowCount = 1
        My.Forms.MainForm.fennodexProgBar.ColumnCount = 25
        My.Forms.MainForm.fennodexProgBar.Rows(0).Height = My.Forms.MainForm.fennodexProgBar.Height
        My.Forms.MainForm.fennodexProgBar.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        My.Forms.MainForm.fennodexProgBar.DefaultCellStyle.BackColor = My.Forms.MainForm.fennodexProgBar.BackgroundColor
        My.Forms.MainForm.fennodexProgBar.AllowUserToResizeColumns = False
        My.Forms.MainForm.fennodexProgBar.AllowUserToResizeRows = False
        My.Forms.MainForm.fennodexProgBar.CellBorderStyle = DataGridViewCellBorderStyle.None
        ' Widens the middle cell so it can show the percentage text.
        My.Forms.MainForm.fennodexProgBar.Columns(12).Width = 30
    End Sub

    Public ReadOnly Property Value() As Integer
        Get
            Return _filledBlocks * 4
        End Get
    End Property

    Public Sub Increment()
        _count = _count + 1
        ' The division is floating-point, so Maximum must be nonzero. With Maximum 50 and 10
        ' steps, 10/50*100/4 gives 5 blocks and a Value of 20.
        _filledBlocks = CInt(_count / _maximum * 100 / 4)
        If _filledBlocks > 0 Then
            For i As Integer = 0 To _filledBlocks - 1
                My.Forms.MainForm.fennodexProgBar.Rows(0).Cells(i).Style.BackColor = Color.DarkBlue
            Next
            My.Forms.MainForm.fennodexProgBar.Rows(0).Cells(12).Value = CStr(_filledBlocks * 4)
            ' Repaints only when the shown percentage changes, which avoids a redraw on every
            ' step.
            If _lastPercent <> _filledBlocks * 4 Then
                _lastPercent = _filledBlocks * 4
                My.Forms.MainForm.fennodexProgBar.Refresh()
            End If
            ' From 11 blocks (44%) onward, the label text switches to white.
            If _filledBlocks >= 11 Then
                My.Forms.MainForm.fennodexProgBar.Rows(0).Cells(12).Style.ForeColor = Color.White
            Else
                My.Forms.MainForm.fennodexProgBar.Rows(0).Cells(12).Style.ForeColor = SystemColors.WindowText
            End If
            ' At 24 blocks (96%), the percentage label is cleared.
            If _filledBlocks = 24 Then
                My.Forms.MainForm.fennodexProgBar.Rows(0).Cells(12).Value = String.Empty
            End If
        End If
    End Sub
End Class
End Namespace
