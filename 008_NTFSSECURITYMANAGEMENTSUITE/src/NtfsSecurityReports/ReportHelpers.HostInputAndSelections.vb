' Manages per-report settings and the user's remembered selections. It stores or clears a report's
' host-input option row in tblReportHostInputSettings and clears rows in
' tblHostsListForObjectEnum, using the Access or SQL Server helpers according to
' ADConnectionManager.BackEndDatabase and targeting either the Reports or the power-search
' database. Remembered selections live in ReferenceSelecteddetails.xml in the application
' directory: CheckCreateTempFileForReference creates the file, SaveSelectedItems writes rows, the
' IsAlreadySelected and GetPrevious routines read them, the SelectPrevious routines re-check
' ListView items, and CleanupSettingsFile deletes the file. Most routines log or swallow their
' errors instead of raising them.
Option Strict Off
Option Explicit On
Imports System.Security.Cryptography
Imports System.IO
Imports System.Collections.Generic
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Net.Mail
Imports System.Data.OleDb
Imports NTFSSecurityManagementSuiteCommon
Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Replaces the settings row for one report by deleting its rows and then inserting one new row
    ''' on the same connection. IsSearchReport is not a parameter of this method, so the value read
    ''' here is whatever is in scope for the module at call time. That value picks the database, the
    ''' WHERE column (TaskName for search reports, Report Name otherwise) and whether TaskName is
    ''' filled in.
    ''' </summary>
    Public Sub SetPermissionReportHostInputOption(ByVal strReportName As String, ByVal HostInputOption As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum, ByVal strProfileName As String, ByVal ProfileType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum, ByVal strSearchReportName As String)
        Dim cn As Object
        Dim rs As Object

        ' Any runtime error jumps to L1, which logs it and resumes at L0. The connection and
        ' recordset are therefore released on both the success and failure paths.
        On Error GoTo L1
        Dim RecSaved As Boolean
        Dim strSQLCmd As String
        Dim Opn As Boolean
        Dim Strdbname As String
        Dim SinglesqlTableResName As String = String.Empty
        cn = Nothing
        rs = Nothing
        RecSaved = False
        Opn = False

        ' On Access, SinglesqlTableResName stays empty, so the table name is just the
        ' GetSQLTablesName prefix plus the fixed table name. On SQL Server, the resource name from
        ' GetTableResName is inserted between the prefix and the table name.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If IsSearchReport = False Then
                Strdbname = GObj_DataHandler.DbName("Reports")
            Else
                Strdbname = GObj_DataHandler.DbName(POWER_SEARCH)
            End If
        Else
            If IsSearchReport = False Then
                Strdbname = GObj_DataHandler.SingleSQLDbName("Reports")
                SinglesqlTableResName = GObj_DataHandler.GetTableResName("Reports")
            Else
                Strdbname = GObj_DataHandler.SingleSQLDbName(POWER_SEARCH)
                SinglesqlTableResName = GObj_DataHandler.GetTableResName(POWER_SEARCH)
            End If
        End If
        Dim strReportSettingstbl As String
        If IsSearchReport = False Then
            strReportSettingstbl = "[" & ADConnectionManager.GetSQLTablesName() & SinglesqlTableResName & "tblReportHostInputSettings]"
            ' The delete runs before the insert, so at most this call's row is left for the report
            ' key when both succeed. If the insert fails after the delete, the report is left with
            ' no settings row.
            strSQLCmd = "Delete from " & strReportSettingstbl & " WHERE [Report Name] = " & Quotes(strReportName) & ""
        Else
            strReportSettingstbl = "[" & ADConnectionManager.GetSQLTablesName() & SinglesqlTableResName & "tblReportHostInputSettings]"
            strSQLCmd = "Delete from " & strReportSettingstbl & " WHERE [TaskName] = " & Quotes(strSearchReportName) & ""
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            cn = CreateObject("ADODB.Connection")
            Opn = OpenConnection(cn, Strdbname)
        Else
            Opn = OpenDBConnectionEx(cn, Strdbname)
        End If

        If Opn = True Then
            cn.Execute(strSQLCmd, , adExecuteNoRecords)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rs = CreateObject("ADODB.Recordset")
                ' The WHERE 1=2 clause returns no rows but still exposes the table's columns,
                ' which gives AddNew an updatable recordset to write into without reading existing
                ' data.
                RecSaved = OpenRecordSet(rs, "SELECT * FROM " & strReportSettingstbl & " WHERE 1=2", cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
            Else
                RecSaved = mGlob.OpenRecordsetEx(cn, rs, "SELECT * FROM " & strReportSettingstbl & " WHERE 1=2")
            End If

            If RecSaved = True Then
                rs.AddNew()
                If IsSearchReport = True Then
                    ' TaskName is written only for search reports. For other reports the column is
                    ' left to the table's default.
                    rs("TaskName") = strSearchReportName
                End If
                rs("Report Name") = strReportName
                rs("Host Input Option") = HostInputOption
                rs("Profile Name") = strProfileName
                rs("Profile Type") = ProfileType
                rs.Update()
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rs, True)
                Else
                    CloseRecordsetEx(rs)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(cn)
            Else
                CloseDBConnectionEx(cn)
            End If
        End If
' L0 is reached both by falling through after a normal run and by Resume from L1. The close
' helpers are called here for rs and cn even when they were already closed above, or never opened
' (still Nothing).
L0:
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(rs, True)
            CloseConnection(cn)
        Else
            CloseRecordsetEx(rs)
            CloseDBConnectionEx(cn)
        End If
        Exit Sub
L1:
        mGlob.WriteToLog(Err().Number, Err().Description, "mGlob", "SetPermissionReportHostInputOption")
        Resume L0

    End Sub
    ''' <summary>
    ''' Clears the stored host-input row for a report and writes a new one only when the option is
    ''' HostInputOptionFromScanProfile. Any other option leaves the report with no row at all. The
    ''' ByRef parameters are only read here. There is no error handler, so exceptions from the
    ''' delete helpers reach the caller.
    ''' </summary>
    Public Sub SavePermissionReportHostInputOption(ByRef strReportName As String, ByRef ReportHostInputOption As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum, ByRef strProfileName As String, ByRef ScanProfileType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum, ByVal Stepno As Integer, Optional ByVal IsSearchReport As Boolean = False, Optional ByVal strSearchReportName As String = Nothing)
        Dim strSql As String
        Dim strDBname As String
        Dim strTableName As String
        Dim SinglesqlTableResName As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If IsSearchReport = False Then
                strDBname = GObj_DataHandler.DbName("Reports")
            Else
                strDBname = GObj_DataHandler.DbName(POWER_SEARCH)
            End If
        Else
            If IsSearchReport = False Then
                strDBname = GObj_DataHandler.SingleSQLDbName("Reports")
                SinglesqlTableResName = GObj_DataHandler.GetTableResName("Reports")
            Else
                strDBname = GObj_DataHandler.SingleSQLDbName(POWER_SEARCH)
                SinglesqlTableResName = GObj_DataHandler.GetTableResName(POWER_SEARCH)
            End If
        End If
        strTableName = "[" & ADConnectionManager.GetSQLTablesName() & SinglesqlTableResName & "tblReportHostInputSettings]"

        ' The delete key matches the one SetPermissionReportHostInputOption uses: Report Name for
        ' normal reports and TaskName for search reports.
        If IsSearchReport = False Then
            strSql = "[Report Name] = " & Quotes(strReportName)
        Else
            strSql = "[TaskName] = " & Quotes(strSearchReportName)
        End If

        strSql = strSql & ""

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            DeleteTableRows(strTableName, strDBname, strSql)
        Else
            ZapSQLTable(strTableName, strDBname, strSql)
        End If
        If ReportHostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
            ' The IsSearchReport argument is not forwarded. The called method decides search
            ' versus normal from its own IsSearchReport value, so the database it opens may differ
            ' from the one just cleared if the two values disagree.
            SetPermissionReportHostInputOption(strReportName, ReportHostInputOption, strProfileName, ScanProfileType, strSearchReportName)
        End If
    End Sub

    ''' <summary>
    ''' Deletes the host-input settings rows whose Report Name equals strReportName. Passing
    ''' REPORT_ID switches the target to the power-search database instead of Reports.
    ''' </summary>
    Public Sub ResetPermissionreportScanprofileSettings(ByVal strReportName As String)
        Dim strSql As String
        Dim strDBname As String
        Dim strTableName As String
        Dim SinglesqlTableResName As String = String.Empty
        strDBname = String.Empty
        strTableName = String.Empty
        strSql = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                If strReportName = REPORT_ID Then
                    strDBname = GObj_DataHandler.DbName(POWER_SEARCH)
                Else
                    strDBname = GObj_DataHandler.DbName("Reports")
                End If

            Else

                If strReportName = REPORT_ID Then
                    strDBname = GObj_DataHandler.SingleSQLDbName(POWER_SEARCH)
                    SinglesqlTableResName = GObj_DataHandler.GetTableResName(POWER_SEARCH)
                Else
                    strDBname = GObj_DataHandler.SingleSQLDbName("Reports")
                    SinglesqlTableResName = GObj_DataHandler.GetTableResName("Reports")
                End If

            End If

            strTableName = "[" & ADConnectionManager.GetSQLTablesName() & SinglesqlTableResName & "tblReportHostInputSettings]"

            strSql = "[Report Name] = " & Quotes(strReportName)

            ' Each backend is named explicitly, so a BackEndDatabase value that is neither
            ' MSAccess nor SQLServer deletes nothing. On SQL Server, both branches pass
            ' ADConnectionManager.GetSQLDBName() as the database, so strDBname only affects
            ' Access. SinglesqlTableResName still shapes the table name.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DeleteTableRows(strTableName, strDBname, strSql)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If strReportName = REPORT_ID Then
                    ZapSQLTable(strTableName, ADConnectionManager.GetSQLDBName(), strSql)
                Else
                    ZapSQLTable(strTableName, ADConnectionManager.GetSQLDBName(), strSql)
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "mGlob", "ResetPermissionreportScanprofileSettings")
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Mirrors ResetPermissionreportScanprofileSettings, but clears tblHostsListForObjectEnum, the
    ''' per-report host list, with the same REPORT_ID database switch and the same Report Name
    ''' filter.
    ''' </summary>
    Public Sub ResetPermissionreportServerSettings(ByVal strreportname As String)
        Dim strSql As String
        Dim strDBname As String
        Dim strTableName As String
        Dim SinglesqlTableResName As String = String.Empty
        strDBname = String.Empty
        strTableName = String.Empty
        strSql = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If strreportname = REPORT_ID Then
                    strDBname = GObj_DataHandler.DbName(POWER_SEARCH)
                Else
                    strDBname = GObj_DataHandler.DbName("Reports")
                End If

            Else
                If strreportname = REPORT_ID Then
                    strDBname = GObj_DataHandler.SingleSQLDbName(POWER_SEARCH)
                    SinglesqlTableResName = GObj_DataHandler.GetTableResName(POWER_SEARCH)
                Else
                    strDBname = GObj_DataHandler.SingleSQLDbName("Reports")
                    SinglesqlTableResName = GObj_DataHandler.GetTableResName("Reports")
                End If
            End If

            strTableName = "[" & ADConnectionManager.GetSQLTablesName() & SinglesqlTableResName & "tblHostsListForObjectEnum]"

            strSql = "[Report Name] = " & Quotes(strreportname)

            ' As in the scan-profile reset, the SQL Server path ignores strDBname and uses
            ' GetSQLDBName() on both branches.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DeleteTableRows(strTableName, strDBname, strSql)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If strreportname = REPORT_ID Then
                    ZapSQLTable(strTableName, ADConnectionManager.GetSQLDBName(), strSql)
                Else
                    ZapSQLTable(strTableName, ADConnectionManager.GetSQLDBName(), strSql)
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err().Number, Err().Description, "mGlob", "ResetPermissionreportServerSettings")
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Simple pass-through to _pendingText with no validation or side effects.
    ''' </summary>
    Public Property SelectedCategory() As String
        Get
            SelectedCategory = _pendingText
        End Get
        Set(ByVal value As String)
            _pendingText = value
        End Set
    End Property

    ''' <summary>
    ''' Removes both selection XML files so the next session starts without remembered selections. A
    ''' file that is missing is skipped. Any I/O error, such as a locked file, is swallowed, and the
    ''' second delete is skipped if the first one throws.
    ''' </summary>
    Public Sub CleanupSettingsFile()
        Try
            If File.Exists(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml")) = True Then
                File.Delete(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            End If
            If File.Exists(Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml")) = True Then
                File.Delete(Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fills Displayarea with one entry per distinct export time of the named archive, read from an
    ''' export-settings XML file. Column 3 of each matching row holds a path. Its file name is split
    ''' into a date part and a time part, and the display text becomes the long-form date plus a
    ''' space plus the time.
    ''' </summary>
    Public Sub LoadArchiveTimeDetails(archivename As String, Displayarea As ListView)
        Dim ds As DataSet
        ds = New DataSet("Test")
        Dim Filter As String = String.Empty
        Dim drray As DataRow()
        Dim testdates As String
        Dim testtimes As String
        Dim combvalue As String
        Dim dr As DataRow
        Dim itemx As ListViewItem
        Try
            Displayarea.Items.Clear()
            ' Single quotes are doubled so that names such as O'Neil stay inside the
            ' DataTable.Select string literal instead of ending it.
            Filter = "[ArchiveName]='" & Replace(archivename, "'", "''") & "'"
            ds.ReadXml("C:\Documents and Settings\All Users\Application Data\ARKWE 7.x\ARKWEEXPORTSETTINGS.XML")
            drray = ds.Tables(0).[Select](Filter)
            For Each dr In drray
                testdates = String.Empty
                testtimes = String.Empty
                GetExportDateandTime(Path.GetFileName(dr(3).ToString), testdates, testtimes)
                combvalue = String.Empty
                ' Under Option Strict Off, the date string is converted implicitly. A value that
                ' cannot be parsed as a date throws, which ends the whole loop at that row, and
                ' the catch keeps whatever items were already added.
                combvalue = FormatDateTime(testdates, VB.DateFormat.LongDate)
                combvalue = combvalue & Space(1) & testtimes
                ' The display text is used as both the text and the key. Tag keeps the full
                ' column-3 path, so callers can get the file back from the selected item.
                itemx = New ListViewItem(combvalue, combvalue)
                itemx.Tag = dr(3).ToString
                ' Rows that produce the same text, such as two exports in the same minute-level
                ' time string, are added once. The first row's Tag wins.
                If Displayarea.Items.ContainsKey(combvalue) = False Then
                    itemx.Name = combvalue
                    Displayarea.Items.Add(itemx)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Splits a fixed-layout name: the first 10 characters become outputstring and everything after
    ''' index 10 becomes times, so the character at index 10 is treated as a separator. For example,
    ''' "aaaaaaaaaa_bbbb" gives outputstring "aaaaaaaaaa" and times "bbbb".
    ''' </summary>
    Public Sub GetExportDateandTime(inputstring As String, ByRef outputstring As String, ByRef times As String)
        Try
            ' An empty input leaves both ByRef outputs unchanged. An input shorter than 11
            ' characters throws inside Substring. The catch swallows it, so outputstring may
            ' already be set while times keeps its old value.
            If inputstring <> "" Then
                outputstring = inputstring.Substring(0, 10)
                times = inputstring.Substring(11)
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns True when at least one Selecteddetails row in the reference XML has this mainitem. A
    ''' missing file, a file with no tables, or a file with only other tables raises or yields no
    ''' rows, and the result stays False.
    ''' </summary>
    Public Function IsAlreadySelected(mainitem As String) As Boolean
        Dim selecteditemds As DataSet
        selecteditemds = New DataSet("ReferenceSelection")
        Dim drRows As DataRow()
        Dim drow As DataRow
        Dim filter As String
        Dim result As Boolean
        filter = String.Empty
        result = False
        Try
            selecteditemds.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            filter = "[mainitem]='" & Replace(mainitem, "'", "''") & "'"
            If selecteditemds.Tables.Count > 0 Then
                drRows = selecteditemds.Tables("Selecteddetails").Select(filter)
                For Each drow In drRows

                    result = True
                Next
                If (result = False) Then
                    result = False
                End If
            End If
        Catch ex As Exception

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same lookup against the SelectedReportdetails table. It checks Tables.Contains first, so a
    ''' file without that table returns False without relying on an exception.
    ''' </summary>
    Public Function IsAlreadySelectedReport(mainitem As String) As Boolean
        Dim selecteditemds As DataSet
        selecteditemds = New DataSet("ReferenceSelection")
        Dim drRows As DataRow()
        Dim drow As DataRow
        Dim filter As String
        Dim result As Boolean
        filter = String.Empty
        result = False
        Try
            selecteditemds.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            filter = "[mainitem]='" & Replace(mainitem, "'", "''") & "'"
            If selecteditemds.Tables.Count > 0 Then
                If (selecteditemds.Tables.Contains("SelectedReportdetails")) Then
                    drRows = selecteditemds.Tables("SelectedReportdetails").Select(filter)
                    For Each drow In drRows

                        result = True
                    Next
                    If (result = False) Then
                        result = False
                    End If
                End If

            End If
        Catch ex As Exception

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Creates the reference XML from an empty DataSet named ReferenceSelection, so that later
    ''' ReadXml calls have a file to load. An existing file is never overwritten.
    ''' </summary>
    Public Sub CheckCreateTempFileForReference()
        Dim dsx As DataSet
        dsx = New DataSet("ReferenceSelection")
        Try
            If File.Exists(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml")) = True Then
                Return
            Else
                dsx.WriteXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stores one row per save: mainitem, itemcount, and then the sub-items in order. With
    ''' IsPresentAlready False, the row is appended to any existing rows for the same mainitem. With
    ''' True, those earlier rows are removed first, and an empty subitems list just saves the
    ''' removal.
    ''' </summary>
    Public Sub SaveSelectedItems(mainitem As String, subitems As List(Of String), Optional IsPresentAlready As Boolean = False)
        Dim dsxx As DataSet
        dsxx = New DataSet("ReferenceSelection")
        Dim dt As DataTable
        dt = New DataTable("Selecteddetails")
        Dim drm As DataRow
        Dim i As Integer
        Dim j As Integer
        Dim filterstring As String
        Dim drow() As DataRow
        Dim deleterows As DataRow
        Dim newdr As DataRow

        Try

            If IsPresentAlready = False Then
                ' An empty list on the append path writes nothing at all, and the file is not even
                ' created.
                If subitems.Count = 0 Then
                    Exit Sub
                End If
                CheckCreateTempFileForReference()
                dsxx.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                If (dt.Columns.Contains("mainitem") = False) Then
                    dt.Columns.Add("mainitem")
                End If
                If (dt.Columns.Contains("itemcount") = False) Then
                    dt.Columns.Add("itemcount")
                End If
                ' Columns are named from selecteditem2 up to selecteditem(n+1), but values are
                ' placed by position. With 3 sub-items, the row is mainitem, 3, then a, b, c in
                ' columns 2 to 4. The readers also go by position, so the name offset does not
                ' matter to them.
                For i = 1 To subitems.Count
                    If (dt.Columns.Contains("selecteditem" & CStr(i + 1)) = False) Then
                        dt.Columns.Add("selecteditem" & CStr(i + 1))
                    End If

                Next
                drm = dt.NewRow()
                drm(0) = mainitem
                drm(1) = subitems.Count
                For j = 0 To subitems.Count - 1
                    drm(j + 2) = subitems(j).ToString
                Next
                dt.Rows.Add(drm)
                drm = Nothing
                If Not dsxx.Tables.Contains(dt.TableName) Then
                    dsxx.Tables.Add(dt)
                Else
                    ' When Selecteddetails already exists, Merge appends the new row and adds any
                    ' selecteditemN columns the stored table lacks. Rows from a shorter earlier
                    ' save get empty values in those extra columns.
                    dsxx.Merge(dt)
                End If
                dsxx.WriteXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))


            Else
                filterstring = String.Empty
                ' This branch reads the file before CheckCreateTempFileForReference is called. A
                ' missing file, or one without a Selecteddetails table, throws here, the catch
                ' swallows it, and nothing is saved.
                dsxx.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                filterstring = "[mainitem] ='" & Replace(mainitem, "'", "''") & "'"
                drow = dsxx.Tables("Selecteddetails").Select(filterstring)

                For Each deleterows In drow
                    dsxx.Tables("Selecteddetails").Rows.Remove(deleterows)
                Next

                If subitems.Count = 0 Then
                    dsxx.WriteXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                    Exit Sub

                End If

                CheckCreateTempFileForReference()
                If (dt.Columns.Contains("mainitem") = False) Then
                    dt.Columns.Add("mainitem")
                End If
                If (dt.Columns.Contains("itemcount") = False) Then
                    dt.Columns.Add("itemcount")
                End If
                For i = 1 To subitems.Count
                    If (dt.Columns.Contains("selecteditem" & CStr(i + 1)) = False) Then
                        dt.Columns.Add("selecteditem" & CStr(i + 1))
                    End If

                Next
                newdr = dt.NewRow()
                newdr(0) = mainitem
                newdr(1) = subitems.Count
                For j = 0 To subitems.Count - 1
                    newdr(j + 2) = subitems(j).ToString
                Next

                dt.Rows.Add(newdr)
                newdr = Nothing
                If Not dsxx.Tables.Contains(dt.TableName) Then
                    dsxx.Tables.Add(dt)

                Else
                    dsxx.Merge(dt)

                End If


                dsxx.WriteXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Appends the stored sub-items for mainitem to the list passed in without clearing it first.
    ''' Each row contributes itemcount values taken from column 2 onward, so duplicate rows for one
    ''' mainitem add their items again.
    ''' </summary>
    Public Sub GetPreviousSelectedItems(mainitem As String, ByRef selecteditems As List(Of String))
        Dim itemsselectiondataset As DataSet
        itemsselectiondataset = New DataSet("ReferenceSelection")
        Dim filteritemname As String
        filteritemname = String.Empty
        Dim drowitem As DataRow()
        Dim count As Integer
        Dim drrow As DataRow
        Try
            itemsselectiondataset.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            filteritemname = "[mainitem]='" & Replace(mainitem, "'", "''") & "'"
            drowitem = itemsselectiondataset.Tables("Selecteddetails").Select(filteritemname)
            For Each drrow In drowitem
                ' itemcount decides how many positional columns are read. For example, a stored 2
                ' reads columns 2 and 3 and ignores any wider columns that a merge added.
                count = CInt(drrow(1).ToString)
                For j = 0 To count - 1
                    selecteditems.Add(drrow(j + 2).ToString)
                Next
            Next

        Catch ex As Exception


        End Try

    End Sub
    ''' <summary>
    ''' Same as GetPreviousSelectedItems but reads the SelectedReportdetails table. If that table is
    ''' absent, the exception is swallowed and the list is left unchanged.
    ''' </summary>
    Public Sub GetPreviousSelectedReportItems(mainitem As String, ByRef selecteditems As List(Of String))
        Dim itemsselectiondataset As DataSet
        itemsselectiondataset = New DataSet("ReferenceReportSelection")
        Dim filteritemname As String
        filteritemname = String.Empty
        Dim drowitem As DataRow()
        Dim count As Integer
        Dim drrow As DataRow
        Try
            itemsselectiondataset.ReadXml(Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
            filteritemname = "[mainitem]='" & Replace(mainitem, "'", "''") & "'"
            drowitem = itemsselectiondataset.Tables("SelectedReportdetails").Select(filteritemname)
            For Each drrow In drowitem
                count = CInt(drrow(1).ToString)
                For j = 0 To count - 1
                    selecteditems.Add(drrow(j + 2).ToString)
                Next
            Next

        Catch ex As Exception


        End Try

    End Sub
    ''' <summary>
    ''' Checks every ListView item whose Text exactly equals a saved item, using ordinal and
    ''' case-sensitive comparison. Items that do not match are left as they are and are never
    ''' unchecked, so callers must clear old checks themselves.
    ''' </summary>
    Public Sub SelectPreviousItems(items As List(Of String), displayarea As ListView)
        Dim previousitem As String
        Dim previousdisplayeditem As ListViewItem
        Try
            For Each previousitem In items
                For Each previousdisplayeditem In displayarea.Items
                    If (String.Equals(previousitem, previousdisplayeditem.Text)) Then
                        previousdisplayeditem.Checked = True
                    End If
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub
    Public Sub SelectPreviousItemsbygroup(items As List(Of String), displayarea As ListView, groupname As ListViewGroup)
        Dim previousitem As String
        Dim previousdisplayeditem As ListViewItem
        Try

            ' Matching runs only over the items in the given group.
            For Each previousitem In items
                For Each previousdisplayeditem In displayarea.Items

                    ' The group test uses Is, so it is reference identity: only items assigned to
                    ' that exact ListViewGroup instance can be checked, even if another group has
                    ' the same header.
                    If (String.Equals(previousitem, previousdisplayeditem.Text)) AndAlso previousdisplayeditem.Group Is groupname Then

                        previousdisplayeditem.Checked = True

                    End If
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds grp as the distinct list of root categories taken from column 1 of the
    ''' export-settings XML. The list is cleared first, so a read failure leaves it empty or partly
    ''' filled.
    ''' </summary>
    Public Sub GetArchiveRootCategory(ByRef grp As List(Of String))
        Dim ds As DataSet
        ds = New DataSet("Test")
        Dim Filter As String = String.Empty
        Dim drray As DataRow()
        Dim dr As DataRow
        Dim roootcategory As String
        Try
            grp.Clear()
            ds.ReadXml(mGlob.CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML", True))
            drray = ds.Tables(0).Select()
            For Each dr In drray
                roootcategory = String.Empty
                ' GetRootCategoryForStandardReports fills roootcategory by reference. The Contains
                ' check keeps the first occurrence of each category, in file order.
                GetRootCategoryForStandardReports(dr(1).ToString, roootcategory)
                If (Not grp.Contains(roootcategory)) Then
                    grp.Add(roootcategory)
                End If


            Next
        Catch ex As Exception

        End Try
    End Sub

End Module
End Namespace
