Namespace NTFSManagerSchedule
Partial Friend Class frmManagerExport
    Inherits System.Windows.Forms.Form

#Region "Variable Declaration"

    Dim blnRefreshStatus As Boolean
#End Region

#Region "Function ExportasCSVUsingdatatable"

    ' PURPOSE:          Writes the rows of a DataTable to a CSV file
    ' CALLER:           none
    ' CALLS:            none
    ' PARAMETERS:       reportitle - file name, Filepath - target folder, objtable - data to write
    ' RETURNS:          True on success, False on failure

    Public Function ExportasCSVUsingdatatable(ByVal reportitle As String, ByVal Filepath As String, ByVal objtable As DataTable) As Boolean
        Dim strDirectoryName As String = String.Empty
        Dim FileObj As Long = 0
        Dim strRecord As String
        Dim writer As IO.StreamWriter

        Try

            'Generate a file handle for the file to be created.
            FileObj = FreeFile()

            'Calculate the path of the CSV file
            strDirectoryName = Filepath & "\" & reportitle & ".CSV"


            ' Dir matches hidden, read-only and system files too, so the empty file is created
            ' only when no file of that name exists at all.
            If Len(Dir(strDirectoryName, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System)) = 0 Then
                FileOpen(FileObj, strDirectoryName, OpenMode.Output)
                FileClose(FileObj)
            End If


            ' This writer replaces any existing content of the file.
            writer = New IO.StreamWriter(strDirectoryName)

            Using writer
                With writer
                    'Calculating file Header
                    .WriteLine(DoubleQuotes("Pelvera NTFS Security Management Suite") & Space(1) & "," & Space(1) & DoubleQuotes(Date.Now.ToString()))


                    ' WriteLine adds its own line end after vbCrLf, so two empty lines separate
                    ' the title line from the field names.
                    .WriteLine(vbCrLf)

                    'Calculating field names
                    Dim fieldName As String = String.Empty
                    Dim column As DataColumn

                    For Each column In objtable.Columns
                        fieldName = fieldName & DoubleQuotes(column.ColumnName) + ","
                    Next
                    ' The header and each data row lose the trailing comma added after their last
                    ' field.
                    If fieldName.EndsWith(",") = True Then
                        fieldName = fieldName.Remove(fieldName.Length - 1, 1)
                    End If
                    .WriteLine(fieldName)


                    'Calculating HistoryRecord from DataTable

                    Dim Rowncount As Integer
                    Dim colncount As Integer

                    For Rowncount = 0 To objtable.Rows.Count - 1
                        strRecord = String.Empty
                        For colncount = 0 To objtable.Columns.Count - 1

                            Dim ColumnData As String = String.Empty

                            ColumnData = objtable.Rows(Rowncount)(colncount).ToString()
                            ' Only the CRLF pair is replaced; a lone CR or LF stays in the field.
                            ' Commas become spaces so a value never splits into extra fields.
                            If ColumnData.Contains(vbCrLf) Then
                                ColumnData = ColumnData.Replace(vbCrLf, Space(1))
                            End If
                            If ColumnData.Contains(",") Then
                                ColumnData = ColumnData.Replace(",", Space(1))
                            End If

                            strRecord = strRecord & DoubleQuotes(ColumnData) & ","
                        Next
                        If strRecord.EndsWith(",") = True Then
                            strRecord = strRecord.Remove(strRecord.Length - 1, 1)
                        End If
                        .WriteLine(strRecord)

                    Next


                    .Close()
                End With
            End Using

            'Closing the ouput file.
            FileClose(FileObj)
            ExportasCSVUsingdatatable = True

        Catch exp As Exception
            ' The function result stays unassigned here, so callers get False when the export
            ' fails.
            WriteToLogFile(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "Schedule", "ExportasCSVUsingdatatable", "")
        End Try

    End Function

#End Region

    ''' <summary>
    ''' The grid is late bound, and its Parent must provide TextWidth and FontBold, which are used
    ''' for measuring.
    ''' </summary>
    Private Sub SSTab_SelectedIndexChanged(ByRef grid As Object)

        ' PURPOSE:          This Sub sizes the columns of a grid to fit their text.
        ' PARAMETERS:       grid - the grid whose columns are sized
        Dim col_wid(grid.Cols) As Double
        Dim r As Short
        Dim c As Short
        Dim msk As Short
        Dim txt As Short

        If grid.Rows = 0 Then Exit Sub
        With grid

            ' Measure the widest text in each column.
            For r = 0 To .Rows - 1
                ' Column 0 is never measured or resized.
                For c = 1 To .Cols - 1
                    msk = grid.Parent.TextWidth(grid.get_TextMatrix(r, c) & "    ")
                    .Row = r
                    .Col = c
                    ' Row and Col are set first so CellFontBold reads this cell, which is then
                    ' measured in bold with one extra space of padding.
                    If .CellFontBold Then
                        grid.Parent.FontBold = True
                        msk = grid.Parent.TextWidth(grid.get_TextMatrix(r, c) & "     ")
                        grid.Parent.FontBold = False
                    End If

                    If col_wid(c) < msk Then col_wid(c) = msk
                Next c
            Next r

            ' Set the columns to the measured widths, at most half the grid width.
            txt = .get_RowHeight(0)
            For c = 1 To .Cols - 1
                ' A capped column may wrap its text, so rows still at row 0's height are doubled.
                ' Row 0 itself is left unchanged.
                If col_wid(c) > .Width / 2 Then
                    .set_ColWidth(c, .Width / 2)
                    For r = 1 To .Rows - 1
                        If .get_RowHeight(r) = txt Then
                            .set_RowHeight(r, txt * 2)
                        End If
                    Next r
                Else
                    grid.set_ColWidth(c, col_wid(c))
                End If
            Next c

        End With

    End Sub

    Private Sub txtFolderName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtFolderName.TextChanged

        If (blnRefreshStatus) Then
            txtFolderName.Refresh()
            ' DoEvents repaints the form during long work, but it also handles any queued user
            ' input.
            Application.DoEvents()

        End If

    End Sub

    Private Sub txtStatus_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtStatus.TextChanged

        If (blnRefreshStatus) Then

            txtStatus.Refresh()
            Application.DoEvents()
        End If

    End Sub

    Private Function TableHasRecords(ByRef strTableName As String, ByRef strActiveDBPath As String) As Boolean
        ' PURPOSE: To check whether the requested table holds any records
        '
        ' PARAMETERS: strTableName - Table to be opened as recordset
        '             strActiveDBPath - Database to be opened

        Dim objDBConnection As Object = Nothing
        Dim objRecSet As Object = Nothing

        ' Any error skips the result and goes to cleanup, so the function returns False.
        On Error GoTo ErrorHandler

        TableHasRecords = False

        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objDBConnection = CreateObject("ADODB.Connection")
            objRecSet = CreateObject("ADODB.Recordset")
            objDBConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strActiveDBPath)
            ' open recordset forward-only, read-only
            objRecSet.Open(strTableName, objDBConnection, 0, 1)
        Else
            If OpenDBConnectionEx(objDBConnection, strActiveDBPath) Then
                OpenRecordsetEx(objDBConnection, objRecSet, strTableName)
            End If
        End If

        ' If the connection failed, objRecSet is Nothing, and this line raises an error that goes
        ' to the handler.
        TableHasRecords = Not objRecSet.EOF

' Success also runs into this label, so cleanup happens on every path.
ErrorHandler:
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objRecSet, True)
            CloseConnection(objDBConnection)
        Else
            CloseRecordsetEx(objRecSet)
            CloseDBConnectionEx(objDBConnection)
        End If

    End Function

End Class
End Namespace
