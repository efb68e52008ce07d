' Runs a SQL query against the suite's database and copies the result, cell by cell, into a grid
' passed in as a late-bound object. The query fills a DataSet table named "ResultTable", after
' which the connection is closed and the grid's columns are rebuilt from either the result's
' column captions or a tab-separated header string. On the "Resources-Folders" and
' "Resources-Files" tabs, rows whose "User Name" or "Security" value is "Same as parent" get the
' cell after the "Sub-Folders" column in bold. A progress control and the main form's status text
' track rows as they are added, while LockWindowUpdate suspends painting of the grid.
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Grid columns are matched to result fields by position, so the query's field order must
    ''' follow the header order. With blnClearGrid False, the existing columns and their headers are
    ''' left as they are.
    ''' </summary>
    Public Sub FillDGridSQL(ByRef Grd As Object, ByRef AStr_Query As String, ByRef AStr_DbFullPath As String, _
                           Optional ByRef AStr_GrdHeader As String = "", Optional ByRef blnMergeCol2 As Boolean = False, _
                           Optional ByRef blnClearGrid As Boolean = True)
        ' Every runtime error jumps to L0, which logs it and resumes at the next statement, so a
        ' failing cell or row does not stop the rest of the fill.
        On Error GoTo L0
        Dim SqlCn As SqlConnection = Nothing
        Dim SqlData As SqlDataAdapter = Nothing
        Dim strTableToFill As String = String.Empty
        Dim Ds As DataSet = Nothing
        Dim R As DataRow = Nothing
        Dim i As Integer
        Dim intArrRowCount As Short
        Dim StrArrHeader() As String = Nothing
        Dim arField As Object = New Object
        Dim objRet As Object = Nothing
        Dim myProgressControl As NTFSSecurityManagementSuite.FennodexProgressControl = Nothing
        Dim blnUserAppend As Boolean = False
        Dim blnSecurity As Boolean = False
        Dim blnSkipNext As Boolean = False

        ' Repaints the grid's container before the query runs, since the fill below can take a
        ' while.
        Grd.Parent.Refresh()

        If OpenSQLConnection(SqlCn, ADConnectionManager.GetSQLDBName()) Then
            SqlData = New SqlDataAdapter(AStr_Query, SqlCn)
            Ds = New DataSet
            'Lock Window activation to avoid flickering effect while filling the grid
            LockWindowUpdate(Grd.Handle.ToInt32())
            SqlData.Fill(Ds, "ResultTable")

            SqlData = Nothing
            ' The grid is filled from the in-memory DataSet, so the connection is closed before
            ' any rows are displayed.
            CloseSQLConnection(SqlCn, True)
            MainForm.ShowPbar()
            If Ds.Tables("ResultTable").Rows.Count > 0 Then
                MainForm.msg.Text = "Displaying details"
                myProgressControl = New NTFSSecurityManagementSuite.FennodexProgressControl
                myProgressControl.Initialize()

                ' The progress control is created only when there are rows. With an empty result
                ' the row loop never runs, so the control is never used while it is Nothing.
                myProgressControl.Maximum = Ds.Tables("ResultTable").Rows.Count
            End If

            With Grd
                blnSecurity = False
                blnUserAppend = False
                If blnClearGrid = True Then
                    Grd.ColumnCount = 0
                End If

                If blnClearGrid = True Then
                    If ISEmpty(AStr_GrdHeader) Then
                        .ColumnCount = Ds.Tables("ResultTable").Columns.Count
                    Else
                        .ColumnCount = Occurs(AStr_GrdHeader, vbTab) + 1
                    End If

                    'Add the column's header
                    If ISEmpty(AStr_GrdHeader) Then
                        For i = 0 To .ColumnCount - 1
                            .Columns(i).HeaderText = Ds.Tables("ResultTable").Columns(i).Caption
                            If GObj_DataHandler.GStr_Tab = "Resources-Folders" Or GObj_DataHandler.GStr_Tab = "Resources-Files" Then
                                If blnUserAppend = False Then
                                    ' While captions are copied, these flags record whether the
                                    ' result has "User Name" and "Security" columns, which decides
                                    ' whether each row is checked for inherited values.
                                    blnUserAppend = Ds.Tables("ResultTable").Columns(i).Caption = "User Name"
                                End If
                                If blnSecurity = False Then
                                    blnSecurity = (Ds.Tables("ResultTable").Columns(i).Caption = "Security")
                                End If
                            End If
                        Next

                    Else
                        'Add the column's header from AStrHeader
                        StrArrHeader = AStr_GrdHeader.Split(vbTab) 'Separate the Header Values into a String Array
                        ' The first tab-separated element is skipped, so "x<Tab>Name<Tab>Path"
                        ' yields two columns headed Name and Path. This count replaces the one set
                        ' from Occurs above.
                        .ColumnCount = StrArrHeader.GetLength(0) - 1
                        For intArrRowCount = 1 To StrArrHeader.GetLength(0) - 1
                            .Columns(intArrRowCount - 1).HeaderText = StrArrHeader(intArrRowCount)
                        Next


                    End If
                End If
                'Disable the 'Add' row
                .AllowUserToAddRows = False

                'Fill the Resultant Data into the Grid
                For Each R In Ds.Tables("ResultTable").Rows
                    ' Shows the count before the increment at the end of the loop, so the first
                    ' row reads "Displayed 0 of N".
                    MainForm.msg.Text = "Displayed " & myProgressControl.Value & " of " & myProgressControl.Maximum
                    ' The new row is the last one, addressed below as RowCount - 1.
                    .RowCount = .RowCount + 1 'Add a row in the datagrid for every new Result
                    blnSkipNext = False
                    If GObj_DataHandler.GStr_Tab = "Resources-Folders" Or GObj_DataHandler.GStr_Tab = "Resources-Files" Then
                        If blnUserAppend = True Then
                            blnSkipNext = R("User Name") = "Same as parent"
                        End If
                        If blnSecurity = True Then
                            ' When both columns exist, the Security test overwrites the User Name
                            ' result, so only Security decides the flag.
                            blnSkipNext = R("Security") = "Same as parent"
                        End If

                    End If
                    For i = 0 To .ColumnCount - 1
                        ' Field i of the record goes into grid column i, with ValueOrDefault
                        ' applied before CStr.
                        .Rows(.RowCount - 1).Cells(i).Value = CStr(ValueOrDefault(R(i)))
                        ' The cell after "Sub-Folders" is made current and given a bold font when
                        ' the row is "Same as parent", otherwise a regular one. The bound check
                        ' keeps a last-column "Sub-Folders" from indexing past the grid.
                        If .Columns(i).HeaderText = "Sub-Folders" Then
                            If i + 1 < .ColumnCount Then
                                .CurrentCell = .Rows(.RowCount - 1).Cells(i + 1)
                                If blnSkipNext = True Then
                                    .CurrentCell.Style.Font = New Font(Control.DefaultFont, FontStyle.Bold)
                                Else
                                    .CurrentCell.Style.Font = New Font(Control.DefaultFont, FontStyle.Regular)
                                End If
                            End If
                        End If
                    Next
                    myProgressControl.Increment()
                Next

            End With

            'Unlock Window activation
            LockWindowUpdate(0)
        End If
        ' Runs whether or not the connection opened, so the grid is repainted in both cases.
        Grd.Refresh()

        With Grd
            ' Every branch shows the headers. With RowCount 2 outside "Reports", the inner test
            ' RowCount > 1 is also true.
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
        MainForm.HidePbar()
        ' This tail also runs when OpenSQLConnection returned False, and it releases whatever
        ' objects were created.
        CloseSQLConnection(SqlCn, True)
        If SqlData IsNot Nothing Then
            SqlData.Dispose()
            SqlData = Nothing
        End If
        If Ds IsNot Nothing Then
            Ds.Dispose()
            Ds = Nothing
        End If
        If StrArrHeader IsNot Nothing Then
            StrArrHeader = Nothing
        End If


        myProgressControl = Nothing
        Exit Sub
L0:
        ' Each error is logged here first. Error 3265 then resumes directly, while any other error
        ' is logged a second time under a different module name before resuming.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "FillDGridSQL")
        ' Releases the painting lock so the grid is not left frozen if the error came while the
        ' lock was held.
        LockWindowUpdate(Nothing)
        If Err.Number <> 0 Then
            If Err.Number = 3265 Then
                Resume Next
            End If
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "FillGridSQL")
            ' Resume Next continues with the statement after the one that failed, inside the loops
            ' if that is where the failure happened.
            Resume Next
        End If
        LockWindowUpdate(Nothing)
        If SqlData IsNot Nothing Then
            SqlData.Dispose()
            SqlData = Nothing
        End If
        If Ds IsNot Nothing Then
            Ds.Dispose()
            Ds = Nothing
        End If
        CloseSQLConnection(SqlCn, True)
    End Sub


End Module
End Namespace
