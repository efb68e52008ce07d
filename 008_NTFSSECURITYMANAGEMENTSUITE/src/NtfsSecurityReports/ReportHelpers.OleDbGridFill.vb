' Fills a DataGridView from an OLE DB query against a Jet database file, with helpers that open
' and close that connection and a cell painter that draws runs of equal values as one merged cell.
' FillDGrid opens a connection through OpenOLEDBConnection, loads the result into a DataSet, and
' builds the headers from the query's captions or from a tab-separated string. It then copies each
' row into the grid and releases the connection through CloseOLEDBConnection. MergeSelectedRowex
' is meant to be called from a grid's CellPainting handler and reads neighbouring rows' values to
' decide what to draw.
Imports VB = Microsoft.VisualBasic

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Shared by every FillDGrid call, so a font is not created for each styled cell; bold marks
    ''' rows whose access is the same as the parent.
    ''' </summary>
    Private ReadOnly _subFoldersBoldFont As New Font(Control.DefaultFont, FontStyle.Bold)
    Private ReadOnly _subFoldersRegularFont As New Font(Control.DefaultFont, FontStyle.Regular)

    ''' <summary>
    ''' With blnClearGrid False, the existing columns are kept and the new rows are appended after
    ''' the rows already in the grid.
    ''' </summary>
    Public Sub FillDGrid(ByRef Grd As Object, ByRef AStr_Query As String, ByRef AStr_DbFullPath As String, Optional ByRef AStr_GrdHeader As String = "", Optional ByRef blnMergeCol2 As Boolean = False, Optional ByRef blnClearGrid As Boolean = True)
        On Error GoTo errHandler
        Dim _dbConnection As System.Data.OleDb.OleDbConnection = Nothing
        Dim _dbDataAdapter As System.Data.OleDb.OleDbDataAdapter = Nothing
        Dim _strSql As String = String.Empty
        Dim _dbDataSet As DataSet = Nothing
        Dim _dbDataTable As Object = Nothing
        Dim _dbDataRow As DataRow
        Dim _grdRows As Object
        Dim i As Integer
        Dim _grdColIndex As Short
        Dim _refreshGridLock As Object
        Dim _brkStrng As String()
        Dim _vsspcGrd As NTFSSECURITYMANAGEMENTSUITE.FennodexProgressControl
        Dim _blnUserNamePresent As Boolean
        Dim _blnPermPresent As Boolean
        Dim _blnFinalSig As Boolean

        _refreshGridLock = New Object
        _brkStrng = Nothing
        _vsspcGrd = Nothing
        Grd.Parent.Refresh()
        If OpenOLEDBConnection(_dbConnection, AStr_DbFullPath) Then
            _dbDataAdapter = New OleDb.OleDbDataAdapter(AStr_Query, _dbConnection)
            _dbDataSet = New DataSet
            LockWindowUpdate(Grd.Handle.ToInt32)
            _dbDataAdapter.Fill(_dbDataSet, "ResultTable")
            Call My.Forms.MainForm.ShowPbar()
            If _dbDataSet.Tables("ResultTable").Rows.Count > 0 Then
                My.Forms.MainForm.msg.Text = "Displaying details"
                _vsspcGrd = New NTFSSECURITYMANAGEMENTSUITE.FennodexProgressControl
                _vsspcGrd.Initialize()
                _vsspcGrd.Maximum = _dbDataSet.Tables("ResultTable").Rows.Count
            End If
            ' Late-bound alias of Grd; all column and row work below goes through it.
            _grdRows = Grd
            _blnUserNamePresent = False
            _blnPermPresent = False
            ' Setting ColumnCount to 0 removes the existing columns before they are rebuilt.
            If blnClearGrid Then Grd.ColumnCount = 0
            If blnClearGrid Then
                If ISEmpty(AStr_GrdHeader) Then
                    _grdRows.ColumnCount = _dbDataSet.Tables("ResultTable").Columns.Count
                Else
                    _grdRows.ColumnCount = Occurs(AStr_GrdHeader, vbTab) + 1
                End If
                If ISEmpty(AStr_GrdHeader) Then
                    For i = 0 To _grdRows.ColumnCount - 1
                        _grdRows.Columns(i).HeaderText = _dbDataSet.Tables("ResultTable").Columns(i).Caption
                        ' On the two resource tabs, this records whether "User Name" or "Security"
                        ' columns exist, so the row loop can test their values without a
                        ' missing-column error.
                        If GObj_DataHandler.GStr_Tab = "Resources-Folders" Or GObj_DataHandler.GStr_Tab = "Resources-Files" Then
                            If _blnUserNamePresent = False Then
                                _blnUserNamePresent = _dbDataSet.Tables("ResultTable").Columns(i).Caption = "User Name"
                            End If
                            If _blnPermPresent = False Then
                                _blnPermPresent = _dbDataSet.Tables("ResultTable").Columns(i).Caption = "Security"
                            End If
                        End If
                    Next
                Else
                    _brkStrng = AStr_GrdHeader.Split(vbTab)
                    _grdRows.ColumnCount = _brkStrng.GetLength(0) - 1
                    For _grdColIndex = 1 To _brkStrng.GetLength(0) - 1
                        _grdRows.Columns(_grdColIndex - 1).HeaderText = _brkStrng(_grdColIndex)
                    Next
                End If
            End If
            Grd.AllowUserToAddRows = False
            For Each _dbDataRow In _dbDataSet.Tables("ResultTable").Rows
                My.Forms.MainForm.msg.Text = "Displayed " & _vsspcGrd.Value & " of " & _vsspcGrd.Maximum
                _grdRows.RowCount = _grdRows.RowCount + 1
                _blnFinalSig = False
                If GObj_DataHandler.GStr_Tab = "Resources-Folders" Or GObj_DataHandler.GStr_Tab = "Resources-Files" Then
                    If _blnUserNamePresent = True Then
                        ' If both columns exist, the Security test runs last and decides the flag.
                        ' For example, User Name "Same as parent" with Security "Full" gives
                        ' False.
                        _blnFinalSig = _dbDataRow.Item("User Name") = "Same as parent"
                    End If
                    If _blnPermPresent = True Then
                        _blnFinalSig = _dbDataRow.Item("Security") = "Same as parent"
                    End If
                End If

                For i = 0 To _grdRows.ColumnCount - 1
                    ' Values are copied by position, so grid column i must line up with query
                    ' column i. A header string with more columns than the query raises an error,
                    ' which the handler resumes past.
                    _grdRows.Rows(_grdRows.RowCount - 1).Cells(i).Value = CStr(ValueOrDefault(_dbDataRow.Item(i), ""))
                    ' When a "Sub-folders" column is not the last one, the cell to its right
                    ' becomes current and gets bold or regular font according to the row's "Same
                    ' as parent" flag.
                    If _grdRows.Columns(i).HeaderText = "Sub-folders" AndAlso i < _grdRows.ColumnCount - 1 Then
                        If _grdRows.ColumnCount > 1 Then
                            _grdRows.CurrentCell = _
                            _grdRows.Rows( _
                            _grdRows.RowCount - 1). _
                            Cells(i + 1)
                        End If
                        If _blnFinalSig = True Then
                            _grdRows.CurrentCell.Style.Font = _
                            _subFoldersBoldFont
                        Else
                            _grdRows.CurrentCell.Style.Font = _
                            _subFoldersRegularFont
                        End If
                    End If
                Next i
                _vsspcGrd.Increment()
            Next _dbDataRow
            _grdRows = Nothing
            LockWindowUpdate(0&)
        End If
        Grd.Refresh()
        With Grd
            ' Every branch here leaves the column headers visible, since a RowCount of 2 also
            ' passes the inner test.
            If .RowCount = 2 And GObj_DataHandler.GStr_Resource <> "Reports" Then
                If .RowCount > 1 Then
                    .ColumnHeadersVisible = True
                End If
            ElseIf .RowCount >= 1 Then
                .ColumnHeadersVisible = True
            Else
                .ColumnHeadersVisible = True
            End If
        End With
        ' Cleanup runs on the normal path whether or not the connection opened.
        ' CloseOLEDBConnection tolerates a connection that was never opened.
        Call My.Forms.MainForm.HidePbar()
        CloseOLEDBConnection(_dbConnection)
        If _dbDataAdapter IsNot Nothing Then
            _dbDataAdapter.Dispose()
            _dbDataAdapter = Nothing
        End If
        If _dbDataSet IsNot Nothing Then
            _dbDataSet.Dispose()
            _dbDataSet = Nothing
        End If
        If _brkStrng IsNot Nothing Then
            _brkStrng = Nothing
        End If
        _vsspcGrd = Nothing
        Exit Sub
errHandler:
        ' Error 3265 resumes at the next statement after one log entry. Any other error is logged
        ' a second time and also resumes, so the fill carries on past failing rows or cells.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGolb", "FillDGrid")
        LockWindowUpdate(CInt(IntPtr.Zero))
        If Err.Number <> 0 Then
            If Err.Number = 3265 Then
                Resume Next
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "FillGrid")
            Resume Next
        End If
        LockWindowUpdate(0&)
        CloseOLEDBConnection(_dbConnection)
    End Sub

    ''' <summary>
    ''' Takes the connection ByRef so the caller's variable is set to Nothing. Passing Nothing
    ''' throws at the State check, and that exception is swallowed.
    ''' </summary>
    Public Sub CloseOLEDBConnection(ByRef dbConnection As System.Data.OleDb.OleDbConnection)
        Try
            If dbConnection.State = System.Data.ConnectionState.Open Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
            ' Handles a connection that exists but is not open, such as one whose Open call
            ' failed.
            If dbConnection IsNot Nothing Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' On failure the method returns False. dbConnection may still hold the new unopened connection
    ''' object, which CloseOLEDBConnection disposes.
    ''' </summary>
    Public Function OpenOLEDBConnection(ByRef dbConnection As System.Data.OleDb.OleDbConnection, ByVal DataSource As String) As Boolean
        OpenOLEDBConnection = False
        Try
            ' The Jet 4.0 provider reads the database file named by DataSource.
            dbConnection = New System.Data.OleDb.OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
            dbConnection.Open()
            OpenOLEDBConnection = True
        Catch Ex As Exception
            OpenOLEDBConnection = False
        End Try
    End Function

    ''' <summary>
    ''' Paints cells of the given column so consecutive rows with equal text look like one cell. For
    ''' example, with A, A, B in rows 0 to 2, row 0 draws "A" with no bottom line, row 1 draws no
    ''' text but a bottom line, and row 2 draws "B". e.Handled stops the default painting.
    ''' </summary>
    Public Sub MergeSelectedRowex(ByVal DataGridView As DataGridView, _
         ByVal ColumnIndex As Integer, _
         ByVal e As DataGridViewCellPaintingEventArgs)

        ' Any failure, such as a Nothing value in a neighbouring cell, moves on to the next
        ' statement instead of breaking the paint event.
        On Error Resume Next
        If e.ColumnIndex = ColumnIndex AndAlso e.RowIndex <> -1 Then

            Using gridBrush As Brush = _
               New SolidBrush(DataGridView.GridColor), _
               backColorBrush As Brush = _
               New SolidBrush(e.CellStyle.BackColor)

                Using gridLinePen As New Pen(gridBrush)

                    e.Graphics.FillRectangle( _
                       backColorBrush, e.CellBounds)

                    ' The bottom border is drawn only where the next row's value differs, so equal
                    ' runs have no separating line. The last row skips this line.
                    If e.RowIndex < _
                       DataGridView.Rows.Count - 1 AndAlso _
                       DataGridView.Rows(e.RowIndex + 1). _
                       Cells(ColumnIndex).Value.ToString() <> _
                       e.Value.ToString() Then

                        e.Graphics.DrawLine(gridLinePen, _
                           e.CellBounds.Left, _
                           e.CellBounds.Bottom - 1, _
                           e.CellBounds.Right - 1, _
                           e.CellBounds.Bottom - 1)
                    End If

                    ' The right border is always drawn, because the default painting that would
                    ' draw it is suppressed.
                    e.Graphics.DrawLine(gridLinePen, _
                       e.CellBounds.Right - 1, _
                       e.CellBounds.Top, _
                       e.CellBounds.Right - 1, _
                       e.CellBounds.Bottom)

                    If Not e.Value Is Nothing Then
                        ' Text is drawn only in the first row of a run of equal values. It is
                        ' offset 2 pixels right and 5 pixels down from the cell's corner, always
                        ' in black.
                        If Not (e.RowIndex > 0 AndAlso _
                           DataGridView.Rows(e.RowIndex - 1). _
                           Cells(ColumnIndex).Value.ToString() = _
                           e.Value.ToString()) Then

                            e.Graphics.DrawString(e.Value, _
                               e.CellStyle.Font, Brushes.Black, _
                               e.CellBounds.X + 2, _
                               e.CellBounds.Y + 5, _
                               StringFormat.GenericDefault)
                        End If
                    End If

                    e.Handled = True
                End Using
            End Using
        End If
    End Sub
End Module
End Namespace
