' Runs a query against an OLE DB database file and streams the rows from a data reader straight
' into a late-bound grid, showing progress on the main form. Columns come either from the reader's
' field names or from a tab-separated header string, and cell values are copied by field position.
' On the two resource tabs, a row whose "User Name" or "Security" field reads "Same as parent"
' gets a bold cell just after the "Sub-folders" column. Window redraw is locked during the fill,
' and an On Error handler logs failures.
Imports System.Data.OleDb

Namespace NtfsSecurityReports
Partial Module ReportHelpers
    ''' <summary>
    ''' Grd is used late-bound, so any grid exposing ColumnCount, RowCount, Columns, Rows,
    ''' CurrentCell and Handle works here.
    ''' </summary>
    Public Sub FillDGridReader(ByRef Grd As Object, ByRef AStr_Query As String, ByRef AStr_DbFullPath As String, Optional ByRef AStr_GrdHeader As String = "", Optional ByRef blnMergeCol2 As Boolean = False, Optional ByRef blnClearGrid As Boolean = True)
        On Error GoTo ErrHandler
        Dim OleDbReader As OleDb.OleDbDataReader
        Dim lngNumOfRows As Integer

        Dim intColIndex As Integer
        Dim intHdrIndex As Short
        Dim FoundCol As Boolean
        Dim SameAsParent As Boolean
        Dim ShowMoreIndication As Boolean
        Dim blnReading As Boolean = False
        Dim oleDbConnection As OleDb.OleDbConnection = Nothing
        Dim oleDbAdapter As OleDbDataAdapter = Nothing, dtaSet As DataSet = Nothing

        Dim strSQL As String = String.Empty
        Dim adoRS As Object = Nothing
        Dim dtaTbl As Object
        dtaTbl = New Object
        Dim Grid As Object

        Dim rowsHdrArr() As String = Nothing

        Dim pb As NTFSSECURITYMANAGEMENTSUITE.FennodexProgressControl
        pb = Nothing
        ' Repaints the grid's container before the query runs, which may take a while.
        Grd.Parent.Refresh()

        lngNumOfRows = 0
        If OpenOLEDBConnection(oleDbConnection, AStr_DbFullPath) Then
            Dim sqlcmd As New OleDb.OleDbCommand(AStr_Query, oleDbConnection)
            OleDbReader = sqlcmd.ExecuteReader()
            ' Redraw of the grid stays suspended until LockWindowUpdate(0) is called after the
            ' read loop.
            LockWindowUpdate(Grd.Handle.ToInt32) ' Lock the window to avoid flickering.
            My.Forms.MainForm.ShowPbar()
            If OleDbReader.HasRows Then
                My.Forms.MainForm.msg.Text = "Displaying details"
                pb = New NTFSSECURITYMANAGEMENTSUITE.FennodexProgressControl
                pb.Initialize()
                pb.Maximum = 0
            Else
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, String.Concat("Zero records occurred for ", AStr_Query), "NTFSSecurityManagementSuite-Main-mGlob", "FillDGridSQLReader")
            End If
            Grid = Grd
            ShowMoreIndication = False
            FoundCol = False
            ' When blnClearGrid is False, the existing columns are kept and new rows are appended
            ' below the current ones.
            If blnClearGrid Then Grd.ColumnCount = 0
            ' Create the columns of the grid
            If blnClearGrid Then
                If ISEmpty(AStr_GrdHeader) Then
                    Grid.ColumnCount = OleDbReader.FieldCount
                Else
                    ' This count is replaced below once the header string is split.
                    Grid.ColumnCount = Occurs(AStr_GrdHeader, vbTab) + 1
                End If
                With Grid
                    If ISEmpty(AStr_GrdHeader) Then
                        For intColIndex = 0 To .ColumnCount - 1
                            .Columns(intColIndex).HeaderText = OleDbReader.GetName(intColIndex)
                            ' The two marker columns are only looked for on the resource tabs, and
                            ' these flags choose which field the loop reads for each row.
                            If GObj_DataHandler.GStr_Tab = "Resources-Folders" Or GObj_DataHandler.GStr_Tab = "Resources-Files" Then
                                If ShowMoreIndication = False Then ShowMoreIndication = OleDbReader.GetName(intColIndex) = "User Name"
                                If FoundCol = False Then FoundCol = OleDbReader.GetName(intColIndex) = "Security"
                            End If
                        Next
                    Else
                        ' Create the columns using the header string.
                        rowsHdrArr = AStr_GrdHeader.Split(vbTab)
                        ' The first tab-separated part is skipped, e.g. "x\tOwner\tRights" splits
                        ' into 3 parts, giving 2 columns headed "Owner" and "Rights".
                        .ColumnCount = rowsHdrArr.GetLength(0) - 1
                        For intHdrIndex = 1 To rowsHdrArr.GetLength(0) - 1
                            .Columns(intHdrIndex - 1).HeaderText = rowsHdrArr(intHdrIndex)
                        Next
                    End If
                End With
            End If
            Grd.AllowUserToAddRows = False
            ' blnReading is True only around each Read call and False while a row is filled. This
            ' lets the handler tell a read failure from a cell failure.
            blnReading = True
            While OleDbReader.Read
                blnReading = False
                lngNumOfRows = lngNumOfRows + 1
                pb.Maximum = lngNumOfRows
                ' The value is read before Increment, so the first row shows "Displayed 0 of 1".
                My.Forms.MainForm.msg.Text = "Displayed " & pb.Value & " of " & pb.Maximum
                Grid.RowCount = Grid.RowCount + 1
                SameAsParent = False
                If GObj_DataHandler.GStr_Tab = "Resources-Folders" Or GObj_DataHandler.GStr_Tab = "Resources-Files" Then
                    If ShowMoreIndication = True Then
                        ' If both marker columns exist, the "Security" check below overrides this
                        ' result.
                        SameAsParent = OleDbReader("User Name").ToString = "Same as parent"
                    End If
                    If FoundCol = True Then
                        SameAsParent = OleDbReader("Security").ToString = "Same as parent"
                    End If
                End If

                For intColIndex = 0 To Grid.ColumnCount - 1
                    ' Grid column i always takes reader field i. With a custom header, only the
                    ' first ColumnCount fields are shown.
                    Grid.Rows(Grid.RowCount - 1).Cells(intColIndex).Value = CStr(ValueOrDefault(OleDbReader.Item(intColIndex)))
                    If Grid.Columns(intColIndex).HeaderText = "Sub-folders" Then
                        ' The styled cell is the one right of "Sub-folders", so that column must
                        ' not be the last one.
                        Grid.CurrentCell = Grid.Rows(Grid.RowCount - 1).Cells(intColIndex + 1)
                        If SameAsParent = True Then
                            Grid.CurrentCell.Style.Font = New Font(Control.DefaultFont, FontStyle.Bold)
                        Else
                            Grid.CurrentCell.Style.Font = New Font(Control.DefaultFont, FontStyle.Regular)
                        End If
                    End If
                Next

                pb.Increment()
                blnReading = True
            End While
            blnReading = False
            Grid = Nothing
            LockWindowUpdate(0)
        End If

        Grd.Refresh()
        ' Every branch leaves the column headers visible.
        If (Grd.RowCount = 2) And Not (GObj_DataHandler.GStr_Resource = "Reports") Then
            If Grd.RowCount > 1 Then
                Grd.ColumnHeadersVisible = True
            End If
        ElseIf Grd.RowCount >= 1 Then
            Grd.ColumnHeadersVisible = True
        Else
            Grd.ColumnHeadersVisible = True
        End If

        My.Forms.MainForm.HidePbar()
        ' The reader is disposed only after its connection is closed.
        CloseOLEDBConnection(oleDbConnection)

        If Not oleDbAdapter Is Nothing Then
            oleDbAdapter.Dispose()
            oleDbAdapter = Nothing
        End If
        If Not dtaSet Is Nothing Then
            dtaSet.Dispose()
            dtaSet = Nothing
        End If
        If Not OleDbReader Is Nothing Then
            OleDbReader.Dispose()
            OleDbReader = Nothing
        End If

        If Not rowsHdrArr Is Nothing Then rowsHdrArr = Nothing
        pb = Nothing
        Exit Sub
ErrHandler:
        ' Errors are logged and execution resumes at the next statement, so a failing cell or row
        ' is skipped and filling continues. A failing read ends the fill.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGolb", "FillGridReader")
        ' A read failure releases the redraw lock, the progress bar and the connection here,
        ' because the normal cleanup above is skipped.
        If blnReading Then
            LockWindowUpdate(0)
            My.Forms.MainForm.HidePbar()
            CloseOLEDBConnection(oleDbConnection)
            Exit Sub
        End If
        Resume Next
        LockWindowUpdate(IntPtr.Zero) ' To unlock the locked window
        If Err.Number <> 0 Then
            If Err.Number = 3265 Then
                Resume Next
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "FillGrid")
            Resume Next
        End If
        LockWindowUpdate(0)
        CloseOLEDBConnection(oleDbConnection)
    End Sub
End Module
End Namespace
