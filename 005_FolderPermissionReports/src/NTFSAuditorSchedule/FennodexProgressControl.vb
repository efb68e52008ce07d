' Uses a one-row, 50-column DataGridView on ReportExportForm as a progress bar. Set Maximum to the
' total number of steps and call Initialize to build the grid before any Increment. Each Increment
' counts one step, shades the columns up to the fraction reached, and writes the percentage into
' middle cell 25.
Imports FolderPermissionReports
Namespace Global.NTFSAuditorSchedule
Public Class FennodexProgressControl

    Private intMax As Integer

    Public Overloads Property Maximum() As Integer
        Get
            Return intMax
        End Get
        Set(ByVal Value As Integer)
            intMax = Value
        End Set
    End Property

    Public Sub Initialize()

        My.Forms.ReportExportForm.fennodexProgBar.ColumnCount = 0
        My.Forms.ReportExportForm.fennodexProgBar.RowCount = 1
        My.Forms.ReportExportForm.fennodexProgBar.ColumnCount = 50
        My.Forms.ReportExportForm.fennodexProgBar.Rows(0).Height = My.Forms.ReportExportForm.fennodexProgBar.Height
        My.Forms.ReportExportForm.fennodexProgBar.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        My.Forms.ReportExportForm.fennodexProgBar.DefaultCellStyle.BackColor = My.Forms.ReportExportForm.fennodexProgBar.BackgroundColor
        My.Forms.ReportExportForm.fennodexProgBar.AllowUserToResizeColumns = False
        My.Forms.ReportExportForm.fennodexProgBar.AllowUserToResizeRows = False
        My.Forms.ReportExportForm.fennodexProgBar.CellBorderStyle = DataGridViewCellBorderStyle.None

        My.Forms.ReportExportForm.fennodexProgBar.Columns(25).Width = 25
    End Sub

    Private cntr As Integer

    Private num As Integer

    Public ReadOnly Property Value As Integer
        Get
            Return cntr * 2
        End Get
    End Property

    Public Sub Increment()

        Try
            num += 1
            ' Each column stands for 2 percent, so for example 30 steps of 120 gives 25 percent,
            ' then 12.5, which CInt rounds to 12 shaded columns.
            cntr = CInt((num / intMax * 100) / 2)

            If cntr > 0 Then
                For i As Integer = 0 To cntr - 1
                    My.Forms.ReportExportForm.fennodexProgBar.Rows(0).Cells(i).Style.BackColor = Drawing.Color.DarkBlue
                Next
                My.Forms.ReportExportForm.fennodexProgBar.Rows(0).Cells(25).Value = cntr * 2
                ' The grid is redrawn only when the displayed percentage changes.
                If OldCntr <> cntr * 2 Then OldCntr = cntr * 2 : My.Forms.ReportExportForm.fennodexProgBar.Refresh()
                ' Once the shading reaches cell 25, its text turns white to stay readable on dark
                ' blue.
                If cntr = 25 Then My.Forms.ReportExportForm.fennodexProgBar.Rows(0).Cells(25).Style.ForeColor = Drawing.Color.White
                If cntr = 50 Then My.Forms.ReportExportForm.fennodexProgBar.Rows(0).Cells(25).Value = String.Empty
            End If
        Catch ex As Exception
        End Try

    End Sub
    Private OldCntr As Integer

End Class
End Namespace
