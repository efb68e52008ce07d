' Copies per-report criteria from an info store into the reports database's tblReportConfig table,
' and sizes grid columns to fit their text. Both copy routines pick a pair of Jet file connections
' or SQL Server connections from DataAccessHelper.BackEndDatabase. They then select the criteria
' rows for _taskName and the report named in _reportSource, insert one config row per criteria
' row, and close and release the ADO objects. Criteria1 values go to the Name column, and
' Criteria2 values go to the Detail column, reshaped according to the report number.
' AutoSizeGridColumns measures cell text through the grid's Parent and caps each column at half
' the grid width.
Partial Class ReportExportForm
    Inherits System.Windows.Forms.Form

    Private Sub CopyCriteria1()

        Dim infoConnection As Object = Nothing
        Dim reportsConnection As Object = Nothing
        Dim criteriaRecordset As Object = Nothing

        ' On the Jet path both databases are files: the info file is located through CurrentPath
        ' and the reports file through _dataHandler.DbName, with the ADO objects created
        ' late-bound through COM.
        If (DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            infoConnection = CreateObject("ADODB.Connection")
            reportsConnection = CreateObject("ADODB.Connection")
            criteriaRecordset = CreateObject("ADODB.Recordset")
            infoConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAInfo.src", True))
            reportsConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
        ElseIf mGlob.OpenDBConnectionEx(infoConnection, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName()) Then
            ' On SQL Server the reports connection is opened only after the info connection opened
            ' successfully.
            mGlob.OpenDBConnectionEx(reportsConnection, _dataHandler.SingleSQLDbName("Reports"))
        End If

        ' ADO State is nonzero once the connection is open, so the copy runs only when the info
        ' source was reached.
        If infoConnection.State Then
            If (DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                ' Cursor type 0 and lock type 1 are ADO's forward-only and read-only settings,
                ' which suit the single pass made below.
                criteriaRecordset.Open("Select * from tblCriteria1 where TaskName = " & mGlob.Quotes(_taskName) & " and ReportID = " & mGlob.Quotes(_reportSource("Report Name").value), infoConnection, 0, 1)
            Else
                ' SQL tables carry the shared table-name prefix plus "Info" ahead of the Jet table
                ' name.
                mGlob.OpenRecordsetEx(infoConnection, criteriaRecordset, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblCriteria1] where TaskName = " & mGlob.Quotes(_taskName) & " and ReportID = " & mGlob.Quotes(_reportSource("Report Name").value))
            End If
            If criteriaRecordset.State Then
                Do While Not criteriaRecordset.EOF
                    ' The target name inserts _dataHandler.Gstr_TableTimeStamp between the prefix
                    ' and tblReportConfig. Each criteria row becomes one config row with its
                    ' Criteria1 text in Name.
                    reportsConnection.Execute("Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Name) values (" & mGlob.Quotes(_taskName) & "," & mGlob.Quotes(criteriaRecordset("ReportID").value) & "," & mGlob.Quotes(criteriaRecordset("Criteria1").value) & ")")
                    criteriaRecordset.MoveNext()
                Loop
                criteriaRecordset.Close()
            End If
            infoConnection.Close()
        End If
        reportsConnection.Close()
        infoConnection = Nothing
        criteriaRecordset = Nothing
        reportsConnection = Nothing
    End Sub

    Private Sub CopyCriteria2()

        Dim reportNumber As Short
        Dim infoConnection As Object = Nothing
        Dim reportsConnection As Object = Nothing
        Dim criteriaRecordset As Object = Nothing
        Dim detail As String = ""

        If (DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            infoConnection = CreateObject("ADODB.Connection")
            reportsConnection = CreateObject("ADODB.Connection")
            criteriaRecordset = CreateObject("ADODB.Recordset")
            infoConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAInfo.src", True))
            reportsConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _dataHandler.DbName("Reports"))
        ElseIf mGlob.OpenDBConnectionEx(infoConnection, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName()) Then
            mGlob.OpenDBConnectionEx(reportsConnection, _dataHandler.SingleSQLDbName("Reports"))
        End If

        If infoConnection.State Then
            ' Report names take the form "Report150": removing "Report" leaves "150", which is
            ' converted implicitly to the Short 150 that decides below how Criteria2 is stored.
            reportNumber = Replace(_reportSource("Report Name").value, "Report", "")
            If (DataAccessHelper.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                criteriaRecordset.Open("Select * from tblCriteria2 where TaskName = " & mGlob.Quotes(_taskName) & " and ReportID = " & mGlob.Quotes(_reportSource("Report Name").value), infoConnection, 0, 1)
            Else
                mGlob.OpenRecordsetEx(infoConnection, criteriaRecordset, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "InfotblCriteria2] where TaskName = " & mGlob.Quotes(_taskName) & " and ReportID = " & mGlob.Quotes(_reportSource("Report Name").value))
            End If
            If criteriaRecordset.State Then
                Do While Not criteriaRecordset.EOF
                    ' Below 100 the criteria text is stored unchanged.
                    If (reportNumber < 100) Then
                        detail = criteriaRecordset("Criteria2").value
                    ElseIf (reportNumber > 100 And reportNumber < 300) Then
                        ' For report numbers 101 to 299, a leading ".." is dropped, so "..Sub"
                        ' becomes "Sub".
                        If (Strings.Left(criteriaRecordset("Criteria2").value, 2) = "..") Then
                            detail = Mid(criteriaRecordset("Criteria2").value, 3)
                        Else
                            ' Otherwise everything up to and including the first backslash is
                            ' dropped. For "C:\Data\X" InStr gives 3, so Mid from 4 yields
                            ' "Data\X"; with no backslash InStr is 0 and the whole text is kept.
                            detail = Mid(criteriaRecordset("Criteria2").value, InStr(criteriaRecordset("Criteria2").value, "\") + 1)
                        End If
                    End If
                    ' Writes to the same timestamped target as CopyCriteria1, but this copy fills
                    ' Detail instead of Name.
                    reportsConnection.Execute("Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & _dataHandler.Gstr_TableTimeStamp & "tblReportConfig] (TaskName,ReportID,Detail) values (" & mGlob.Quotes(_taskName) & "," & mGlob.Quotes(criteriaRecordset("ReportID").value) & "," & mGlob.Quotes(detail) & ")")
                    criteriaRecordset.MoveNext()
                Loop
                criteriaRecordset.Close()
            End If
            infoConnection.Close()
        End If
        reportsConnection.Close()
        infoConnection = Nothing
        criteriaRecordset = Nothing
        reportsConnection = Nothing
    End Sub

    Private Sub AutoSizeGridColumns(ByRef grid As Object)

        ' Indexes run from 0 to Cols, yet column 0 is never measured or resized because both loops
        ' start at 1.
        Dim columnWidths(grid.Cols) As Double
        Dim row As Short
        Dim textWidth As Short
        Dim col As Short
        Dim rowHeight As Short

        With grid
            ' An empty grid is left untouched.
            If (.Rows = 0) Then
            Else
                For row = 0 To .Rows - 1
                    For col = 1 To .Cols - 1
                        ' Width is measured in the parent's current font, with four trailing
                        ' spaces as padding.
                        textWidth = grid.Parent.TextWidth(grid.get_TextMatrix(row, col) & "    ")
                        .Row = row
                        .Col = col
                        ' Selecting the cell exposes its CellFontBold. Bold cells are measured
                        ' again with the parent switched to bold and one extra space, then the
                        ' parent's font is set back.
                        If .CellFontBold Then
                            grid.Parent.FontBold = True
                            textWidth = grid.Parent.TextWidth(grid.get_TextMatrix(row, col) & "     ")
                            grid.Parent.FontBold = False
                        End If
                        If (columnWidths(col) < textWidth) Then
                            columnWidths(col) = textWidth
                        End If
                    Next col
                Next row

                ' The height of row 0 serves as the reference single-row height.
                rowHeight = .get_RowHeight(0)

                For col = 1 To .Cols - 1
                    ' Columns wider than half the grid are capped at half width, and each row
                    ' still at the reference height is doubled. A row already doubled for one wide
                    ' column no longer matches the reference, so it is not doubled again for the
                    ' next.
                    If (columnWidths(col) > .Width / 2) Then
                        .set_ColWidth(col, .Width / 2)
                        For row = 1 To .Rows - 1
                            If (.get_RowHeight(row) = rowHeight) Then
                                .set_RowHeight(row, rowHeight * 2)
                            End If
                        Next row
                    Else
                        grid.set_ColWidth(col, columnWidths(col))
                    End If
                Next col
            End If
        End With

    End Sub
End Class
