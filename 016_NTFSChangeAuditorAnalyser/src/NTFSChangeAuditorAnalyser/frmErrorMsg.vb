' Shows a dialog listing the errors recorded in an error table, read from either an Access or a
' SQL Server back end, and lets the user export them to a CSV file. Load creates three empty grid
' columns. Activated then calls LoadErrorInfo, which fills one grid row per record from the table
' named by mstr_ErrorTableName in mstr_DbName, so both public fields must be set before the form
' is activated. While the grid paints, MergeSelectedRow makes runs of equal values in the first
' two columns look like single merged cells.
Imports NTFSSecurityManagementSuiteCommon
Namespace NTFSChangeAuditorAnalyser
Friend Class frmErrormsg
    Inherits System.Windows.Forms.Form

    '**************************
    'Local variables/Enum ......
    Private boNoService As Boolean
    '***************************

    Public mstr_DbName, mstr_ErrorTableName As String

    ''' <summary>
    ''' Passed to WriteToLog so that log entries from this form can be told apart.
    ''' </summary>
    Private Const strModuleName As String = "NTFSChangeAuditorAnalyser.frmErrormsg"
    Private Const strErrDescription As String = "Unable to collect the following information:"


    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        Me.Close()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The file name comes from the current time to the second as dd_MM_yy_HH_mm_ss.csv under
    ''' gstr_AppPath, so two saves within the same second target the same name.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        ' Any error jumps to DeleteDBError, which reports and logs it and then resumes at
        ' Exit_Err, so the file is closed and the form closes on failure too.
        On Error GoTo DeleteDBError

        Dim lngVal As Short
        Dim lng, lngRowCount As Short

        Dim FileName As String
        Dim objAI As Object
        ' This late-bound COM object is used only for GetOs below, after its error log is pointed
        ' at the suite log in the application folder.
        objAI = CreateObject("NTFSSecSuiteSupport.ARKInfo")
        With objAI
            .ErrorLogFileName = gstr_AppPath & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
        End With
        FileName = gstr_AppPath & Now.ToString("dd_MM_yy_HH_mm_ss") & ".csv"

        ' Exit_Err closes the file only when lngVal is above zero, which covers errors raised
        ' before a file number was taken.
        lngVal = FreeFile()

        ' Dir returns a name only when the file exists, so a nonzero length means an earlier
        ' export with this exact name is deleted first.
        If (Len(Dir(FileName))) Then
            Kill(FileName)
        End If
        FileOpen(lngVal, FileName, OpenMode.Output)


        PrintLine(lngVal, "Pelvera NTFS Security Management Suite")
        PrintLine(lngVal, "-----------------------------------------------------------------------------------------------------------")
        PrintLine(lngVal, "Copyright © 2014-2016 Pelvera Software Systems Private Limited. All Rights Reserved.")
        PrintLine(lngVal, "-----------------------------------------------------------------------------------------------------------")
        PrintLine(lngVal, "Current Computer   : " & Environ("COMPUTERNAME"))
        PrintLine(lngVal, "Operating System : " & objAI.GetOs(Environ("COMPUTERNAME")))
        PrintLine(lngVal, "-----------------------------------------------------------------------------------------------------------")
        PrintLine(lngVal, "Date             : " & Today.ToString("MM-dd-yyyy"))
        PrintLine(lngVal, "Time             : " & TimeOfDay.ToString("HH:mm:ss"))
        PrintLine(lngVal, "-----------------------------------------------------------------------------------------------------------")

        With GrdErr
            ' Rows are written in grid order, which is src order from LoadErrorInfo's query.
            For lngRowCount = 0 To .RowCount - 1
                For lng = 0 To .ColumnCount - 1
                    ' Values are written each followed by a comma, quoted only when they hold a
                    ' comma, quote or line break, so every line ends with one, e.g. srv1,Share,Access denied,
                    Print(lngVal, CsvField(.Rows(lngRowCount).Cells(lng).Value & "") & ",")
                Next
                ' Ends the record line after the trailing comma of its last field.
                PrintLine(lngVal, "")
            Next
        End With

' Reached both on normal completion and through Resume from the error handler.
Exit_Err:
        If lngVal > 0 Then
            FileClose(lngVal)
        End If

        objAI = Nothing
        Me.Close()
        Me.Refresh()
        Exit Sub

DeleteDBError:
        MsgBox("The following error occurred saving the report status:" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
        WriteToLog(Err.Number, Err.Description, strModuleName, "cmdSave")
        Resume Exit_Err

    End Sub

    ''' <summary>
    ''' Values without a comma, quote or line break come back unchanged; otherwise inner quotes are
    ''' doubled and the whole value is wrapped, e.g. a"b,c becomes "a""b,c".
    ''' </summary>
    Private Function CsvField(ByVal strValue As String) As String
        If InStr(strValue, ",") > 0 Or InStr(strValue, """") > 0 Or InStr(strValue, vbCr) > 0 Or InStr(strValue, vbLf) > 0 Then
            Return """" & Replace(strValue, """", """""") & """"
        End If
        Return strValue
    End Function

    ''' <summary>
    ''' Activated fires whenever the form regains focus, so the grid is cleared and reloaded each
    ''' time; once a load has failed, boNoService stops further attempts so the error box does not
    ''' reappear.
    ''' </summary>
    Private Sub frmErrorMsg_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        If boNoService Then
            Exit Sub
        End If
        Me.Refresh()
        LoadErrorInfo()
        Me.lblDescription.Text = "Unable to collect the following information:"
    End Sub

    Private Sub frmErrorMsg_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        boNoService = False
        Me.lblDescription.Text = "Loading report status..."
        ' Resetting to 0 and then 3 discards any existing columns and leaves exactly the three
        ' that GrdErrColumns and LoadErrorInfo index as 0 to 2.
        Me.GrdErr.ColumnCount = 0
        Me.GrdErr.ColumnCount = 3
        GrdErrColumns()
        Me.Text = "PelveraNTFSSecurityManagementSuite"
    End Sub

    ''' <summary>
    ''' Clears the grid, opens a connection for the configured back end, and appends the src,
    ''' ErrorItemName and ErrorMessage fields of each record as one grid row.
    ''' </summary>
    Private Sub LoadErrorInfo()
        On Error GoTo LoadError
        Dim lsdApp, lsdRec As Object

        lsdApp = Nothing
        lsdRec = Nothing

        GrdErr.Rows.Clear()
        ' For Access, mstr_DbName is used as the Jet data source path; for SQL Server, it is
        ' handed to OpenDBConnectionEx.
        If ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess Then
            lsdApp = CreateObject("ADODB.Connection")
            lsdRec = CreateObject("ADODB.Recordset")
            lsdApp.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mstr_DbName)
        ElseIf ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.SQLServer Then
            OpenDBConnectionEx(lsdApp, mstr_DbName)
        End If

        If lsdApp.State Then
            ' Doubling ] keeps the table name one bracketed identifier, e.g. Err]Tab becomes
            ' [Err]]Tab]; ordering by src keeps equal values adjacent, which the merged painting
            ' depends on.
            OpenRecordsetEx(lsdApp, lsdRec, "Select * from [" & Replace(mstr_ErrorTableName, "]", "]]") & "] order by src")
            If lsdRec.State Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                If Not lsdRec.EOF Then
                    Me.Cursor = Cursors.Default
                    ' Suspends redraw of the form while rows are added; Exit_Err releases it by
                    ' passing 0 on both the normal and the error path.
                    LockWindowUpdate(Me.Handle.ToInt32())

                    Dim lng As Short
                    Do While Not lsdRec.EOF
                        lng = 0
                        lbltext.Height = 15
                        ' Each record adds one row, whose index is then RowCount - 1.
                        GrdErr.RowCount = GrdErr.RowCount + 1
                        GrdErr.Rows(GrdErr.RowCount - 1).Cells(0).Value = lsdRec("src").Value
                        lbltext.Text = lsdRec("src").Value
                        GrdErr.Rows(GrdErr.RowCount - 1).Cells(1).Value = lsdRec("ErrorItemName").Value
                        lbltext.Text = lsdRec("ErrorItemName").Value
                        GrdErr.Rows(GrdErr.RowCount - 1).Cells(2).Value = lsdRec("ErrorMessage").Value
                        lbltext.Text = lsdRec("ErrorMessage").Value
                        lsdRec.MoveNext()
                    Loop
                End If

            End If
        End If
Exit_Err:
        LockWindowUpdate(0)
        ' Checks for Nothing first because an error can arrive before either object exists; a
        ' nonzero State means the object is open.
        If Not lsdRec Is Nothing AndAlso lsdRec.State Then
            lsdRec.Close()
        End If
        If Not lsdApp Is Nothing AndAlso lsdApp.State Then
            lsdApp.Close()
        End If
        lsdRec = Nothing
        lsdApp = Nothing
        Exit Sub

LoadError:
        ' Setting the flag makes later Activated events skip reloading.
        boNoService = True
        MsgBox("The following error occurred loading the report status:" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
        WriteToLog(Err.Number, Err.Description, strModuleName, "LoadErrorInfo")
        Resume Exit_Err

    End Sub

    ''' <summary>
    ''' Names the three columns created in frmErrorMsg_Load.
    ''' </summary>
    Private Sub GrdErrColumns()

        Dim objgr As Graphics
        objgr = GrdErr.CreateGraphics

        GrdErr.Columns(0).HeaderText = "Domain/Server"
        GrdErr.Columns(1).HeaderText = "Information"
        GrdErr.Columns(2).HeaderText = "Remarks"
    End Sub

    ''' <summary>
    ''' Draws a run of equal consecutive values in the given column as one cell: text appears only
    ''' on the run's first row, and a bottom line appears only where the next row differs. For
    ''' example, values A, A, B give text A on row 0, a blank row 1 with a bottom line, and text B
    ''' on row 2.
    ''' </summary>
    Public Sub MergeSelectedRow(ByVal DataGridView As DataGridView, ByVal ColumnIndex As Integer, ByVal e As DataGridViewCellPaintingEventArgs)
        ' A failing statement during painting is skipped instead of raising out of the paint
        ' event.
        On Error Resume Next
        ' RowIndex -1 is the header row, which keeps its default painting.
        If e.ColumnIndex = ColumnIndex AndAlso e.RowIndex <> -1 Then
            Using gridLineBrush As Brush = New SolidBrush(DataGridView.GridColor)
                Using backColorBrush As Brush = New SolidBrush(e.CellStyle.BackColor)
                    Using gridLinePen As New Pen(gridLineBrush)
                        ' Erase the cell.
                        e.Graphics.FillRectangle(backColorBrush, e.CellBounds)
                        ' Draw the bottom grid line for the cell.
                        If e.RowIndex < DataGridView.Rows.Count - 1 AndAlso Not DataGridView.Rows(e.RowIndex + 1).Cells(ColumnIndex).Value.ToString() = e.Value.ToString() Then
                            e.Graphics.DrawLine(gridLinePen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                        End If
                        ' Draw the right grid line for the cell.
                        e.Graphics.DrawLine(gridLinePen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)
                        ' Draw the text content of the cell, ignoring alignment.
                        If Not e.Value Is Nothing Then
                            ' If the row is > 0, and the previous row contains the same DomainName, then don't print name.
                            If Not (e.RowIndex > 0 AndAlso DataGridView.Rows(e.RowIndex - 1).Cells(ColumnIndex).Value.ToString() = e.Value.ToString()) Then
                                ' prints the short domain name
                                e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font, System.Drawing.Brushes.Black, CType((e.CellBounds.X + 2), Single), CType(e.CellBounds.Y + 5, Single), StringFormat.GenericDefault)
                            End If
                        End If
                    End Using
                End Using
            End Using

            ' Mark the event as handled, so the control's native Paint logic is not executed.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Only Domain/Server and Information are merged; Remarks keeps normal painting, and each call
    ''' acts only on the cell whose column matches its index.
    ''' </summary>
    Private Sub GrdErr_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles GrdErr.CellPainting
        MergeSelectedRow(sender, 0, e)
        MergeSelectedRow(sender, 1, e)
    End Sub

End Class
End Namespace
