Imports System.Drawing.Printing

Namespace ARKPreview

    ''' <summary>
    ''' The report printer component (ProgID ARKPreview.IARKPrinter): prints or previews a report
    ''' grid under up to three title lines through System.Drawing.Printing, the header row and first
    ''' column shaded when asked. An evaluation printout stops after the evaluation's rows and ends
    ''' with the evaluation message.
    ''' </summary>
    Public Class IARKPrinter

        Public Property ProductName As String
        Public Property EvalMsg As String
        Public Property Evalversion As Boolean
        Public Property FixedColShade As Boolean
        Public Property FixedRowShade As Boolean
        Public Property TitleSeprator As Boolean
        Public Property SourceGrid As DataGridView

        ''' <summary>Title lines: text, alignment (0 centre, 1 left, 2 right) and font size.</summary>
        Private ReadOnly _titles(2) As Tuple(Of String, Integer, Single)
        Private _nextRow As Integer

        Public Sub Title1(ByVal Text As String, Optional ByVal Alignment As Integer = 0, Optional ByVal Reserved As Object = Nothing, Optional ByVal FontSize As Single = 10)
            _titles(0) = Tuple.Create(Text, Alignment, FontSize)
        End Sub

        Public Sub Title2(ByVal Text As String, Optional ByVal Alignment As Integer = 0, Optional ByVal Reserved As Object = Nothing, Optional ByVal FontSize As Single = 10)
            _titles(1) = Tuple.Create(Text, Alignment, FontSize)
        End Sub

        Public Sub Title3(ByVal Text As String, Optional ByVal Alignment As Integer = 0, Optional ByVal Reserved As Object = Nothing, Optional ByVal FontSize As Single = 10)
            _titles(2) = Tuple.Create(Text, Alignment, FontSize)
        End Sub

        Public Sub ShowPreview()
            Using objPreview As New PrintPreviewDialog With {.Document = NewDocument(), .Text = ProductName}
                objPreview.ShowDialog()
            End Using
        End Sub

        Public Sub PrintReport()
            NewDocument().Print()
        End Sub

        Private Function NewDocument() As PrintDocument
            Dim objDocument As New PrintDocument With {.DocumentName = ProductName}
            AddHandler objDocument.BeginPrint, Sub() _nextRow = 0
            AddHandler objDocument.PrintPage, AddressOf PrintPage
            Return objDocument
        End Function

        Private Sub PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
            Dim rctPage As Rectangle = e.MarginBounds
            Dim sngTop As Single = rctPage.Top
            Dim lstColumns As List(Of DataGridViewColumn) = SourceGrid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
            Dim sngWidth As Single = CSng(rctPage.Width / Math.Max(1, lstColumns.Count))
            Dim nLastRow As Integer = SourceGrid.Rows.Count
            If Evalversion Then nLastRow = Math.Min(nLastRow, mGlob.EVAL_RECORD_COUNT)
            Using objFont As New Font("Tahoma", 8)
                If _nextRow = 0 Then
                    For Each objTitle As Tuple(Of String, Integer, Single) In _titles
                        If objTitle Is Nothing Then Continue For
                        Using objTitleFont As New Font("Tahoma", objTitle.Item3, FontStyle.Bold)
                            Dim objFormat As New StringFormat With {.Alignment = If(objTitle.Item2 = 1, StringAlignment.Near, If(objTitle.Item2 = 2, StringAlignment.Far, StringAlignment.Center))}
                            e.Graphics.DrawString(objTitle.Item1, objTitleFont, Brushes.Black, New RectangleF(rctPage.Left, sngTop, rctPage.Width, objTitleFont.GetHeight(e.Graphics)), objFormat)
                            sngTop += objTitleFont.GetHeight(e.Graphics)
                        End Using
                    Next
                    If TitleSeprator Then e.Graphics.DrawLine(Pens.Black, rctPage.Left, sngTop + 2, rctPage.Right, sngTop + 2)
                    sngTop += 6
                End If
                Dim sngRow As Single = objFont.GetHeight(e.Graphics) + 4
                ' The header row, then as many rows as the page holds.
                For i As Integer = 0 To lstColumns.Count - 1
                    PrintCell(e.Graphics, lstColumns(i).HeaderText, objFont, rctPage.Left + i * sngWidth, sngTop, sngWidth, sngRow, FixedRowShade)
                Next
                sngTop += sngRow
                Do While _nextRow < nLastRow AndAlso sngTop + sngRow <= rctPage.Bottom
                    For i As Integer = 0 To lstColumns.Count - 1
                        PrintCell(e.Graphics, CStr(SourceGrid.Rows(_nextRow).Cells(lstColumns(i).Index).FormattedValue), objFont, rctPage.Left + i * sngWidth, sngTop, sngWidth, sngRow, FixedColShade AndAlso i = 0)
                    Next
                    sngTop += sngRow
                    _nextRow += 1
                Loop
                e.HasMorePages = _nextRow < nLastRow
                If Not e.HasMorePages AndAlso Evalversion Then e.Graphics.DrawString(EvalMsg, objFont, Brushes.Black, New RectangleF(rctPage.Left, sngTop + 4, rctPage.Width, rctPage.Bottom - sngTop))
            End Using
        End Sub

        Private Shared Sub PrintCell(ByVal g As Graphics, ByVal strText As String, ByVal objFont As Font, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single, ByVal blnShade As Boolean)
            If blnShade Then g.FillRectangle(Brushes.LightGray, x, y, w, h)
            g.DrawRectangle(Pens.Gray, x, y, w, h)
            g.DrawString(strText, objFont, Brushes.Black, New RectangleF(x + 2, y + 2, w - 4, h - 4))
        End Sub

    End Class

End Namespace

Namespace ARKPreview_MSH

    ''' <summary>The printer component for the Resources grids (ProgID ARKPreview_MSH.IARKPrinter_MSH).</summary>
    Public Class IARKPrinter_MSH
        Inherits ARKPreview.IARKPrinter
    End Class

End Namespace
