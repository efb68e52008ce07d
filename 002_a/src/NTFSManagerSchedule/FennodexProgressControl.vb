Namespace NTFSManagerSchedule
Public Class FennodexProgressControl
    Private m_Maximum As Integer
    Private m_passCount As Integer
    Private m_Value As Integer
    Private m_lastPercent As Integer
    Public Property Maximum() As Integer
        Get
            Return m_Maximum
        End Get
        Set(ByVal value As Integer)
            m_Maximum = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the grid into a one-row, 50-cell bar; setting ColumnCount to 0 first drops any cells
    ''' from an earlier run, and cell 25, the middle one, carries the percentage text. Call this
    ''' before Increment so the cells exist.
    ''' </summary>
    Public Sub Initialize()
        My.Forms.frmManagerExport.fennodexProgBar.ColumnCount = 0
        My.Forms.frmManagerExport.fennodexProgBar.RowCount = 1
        My.Forms.frmManagerExport.fennodexProgBar.ColumnCount = 50
        My.Forms.frmManagerExport.fennodexProgBar.Rows(0).Height = My.Forms.frmManagerExport.fennodexProgBar.Height
        My.Forms.frmManagerExport.fennodexProgBar.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        My.Forms.frmManagerExport.fennodexProgBar.DefaultCellStyle.BackColor = My.Forms.frmManagerExport.fennodexProgBar.BackgroundColor
        My.Forms.frmManagerExport.fennodexProgBar.AllowUserToResizeColumns = False
        My.Forms.frmManagerExport.fennodexProgBar.AllowUserToResizeRows = False
        My.Forms.frmManagerExport.fennodexProgBar.CellBorderStyle = DataGridViewCellBorderStyle.None
        My.Forms.frmManagerExport.fennodexProgBar.Columns(25).Width = 25
    End Sub

    ''' <summary>
    ''' m_Value counts filled cells out of 50, so doubling it gives the percent.
    ''' </summary>
    Public ReadOnly Property Value() As Integer
        Get
            Return Me.m_Value * 2
        End Get
    End Property

    Public Sub Increment()
        Me.m_passCount += 1
        ' Maps passes onto 50 cells, with CInt rounding half to even. With Maximum 200 and pass
        ' 50, 12.5 becomes 12 cells, shown as 24. A Maximum of 0 makes CInt overflow, and more
        ' passes than Maximum run past cell 49.
        Me.m_Value = CInt(Me.m_passCount / Me.m_Maximum * 100 / 2)
        If Me.m_Value > 0 Then
            For i As Integer = 0 To Me.m_Value - 1
                My.Forms.frmManagerExport.fennodexProgBar.Rows(0).Cells(i).Style.BackColor = Color.DarkBlue
            Next

            My.Forms.frmManagerExport.fennodexProgBar.Rows(0).Cells(25).Value = Me.m_Value * 2

            ' Repaints only when the shown percent changes, not on every pass.
            If Me.m_lastPercent <> Me.m_Value * 2 Then
                Me.m_lastPercent = Me.m_Value * 2
                My.Forms.frmManagerExport.fennodexProgBar.Refresh()
            End If
            ' Once the fill reaches the middle cell, white text stays readable on dark blue.
            If Me.m_Value >= 25 Then
                My.Forms.frmManagerExport.fennodexProgBar.Rows(0).Cells(25).Style.ForeColor = Color.White
            End If
            ' At a full bar the percentage text is cleared.
            If Me.m_Value = 50 Then
                My.Forms.frmManagerExport.fennodexProgBar.Rows(0).Cells(25).Value = String.Empty
            End If
        End If
    End Sub
End Class
End Namespace
