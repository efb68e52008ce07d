' Keeps report-selection state in XML files beside the executable, lists archived and CSV report
' names, maps report titles to category pairs, writes formatted runs into a RichTextBox, and
' builds an archive caption. The save routines rebuild a row of mainitem, itemcount and one column
' per chosen item, then add or merge it into the stored DataSet and rewrite the file. The lookup
' routines read that same layout back, using itemcount to tell how many item columns after the
' first two are filled. Nearly every routine swallows its own exceptions, so callers see an empty
' or partial result rather than an error.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Fills grp with the distinct values of the second column of the first table in the
    ''' export-settings XML, in file order. The list is cleared first, so a read failure leaves it
    ''' empty or holding only the values gathered before the error.
    ''' </summary>
    Public Sub GetArchiveReports(ByRef grp As List(Of String))

        Dim ds As New DataSet("Test")
        Dim exceptions As String = String.Empty
        Try
            grp.Clear()
            ds.ReadXml(mGlob.CurrentPath("NTFSAUDITOREXPORTSETTINGS.XML", True))
            Dim selectrows() As DataRow = ds.Tables(0).Select()
            Dim itm As DataRow
            Dim ExportfileName As String
            For Each itm In selectrows
                ExportfileName = String.Empty
                ' Contains keeps each name once even when several settings rows share it.
                If Not grp.Contains(itm(1).ToString()) Then
                    grp.Add(itm(1).ToString())
                End If

            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Stores one row per mainitem in ReferenceSelecteddetails.xml. With IsPresentAlready False a
    ''' new row is appended only when subitems is non-empty. With it True, rows for mainitem are
    ''' removed first, and a replacement row is added when subitems has entries.
    ''' </summary>
    Public Sub SaveSelectedItemsbyreports(ByVal mainitem As String, ByVal subitems As List(Of String), Optional ByVal IsPresentAlready As Boolean = False)

        Dim refds As New DataSet("ReferenceReportSelection")
        Dim reftbl As New DataTable("SelectedReportdetails")
        Dim reflng As Integer
        Try
            If IsPresentAlready = False Then
                If subitems.Count <> 0 Then
                    CheckCreateTempFileForReference()
                    refds.ReadXml(IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                    Dim dr As DataRow
                    If reftbl.Columns.Contains("mainitem") = False Then reftbl.Columns.Add("mainitem")
                    If reftbl.Columns.Contains("itemcount") = False Then reftbl.Columns.Add("itemcount")
                    ' The & operator binds looser than +, so the suffix is reflng + 1: three
                    ' subitems give columns selecteditem2, selecteditem3 and selecteditem4, which
                    ' follow mainitem and itemcount at ordinals 2 to 4.
                    For reflng = 1 To subitems.Count
                        If reftbl.Columns.Contains("selecteditem" & reflng + 1) = False Then reftbl.Columns.Add("selecteditem" & reflng + 1)
                    Next
                    dr = reftbl.NewRow
                    dr(0) = mainitem
                    dr(1) = subitems.Count
                    ' Ordinal reflng + 2 lands on the matching selecteditem column built above,
                    ' because the fresh table's columns were added in that order.
                    For reflng = 0 To subitems.Count - 1
                        dr(reflng + 2) = subitems(reflng).ToString
                    Next
                    reftbl.Rows.Add(dr)

                    dr = Nothing

                    ' A file holding no table yet gets this table as is. Otherwise Merge appends
                    ' the row and, by its default schema handling, adds any selecteditem columns
                    ' the stored table lacks, so a longer list than any before it still fits.
                    If Not refds.Tables.Contains(reftbl.TableName) Then
                        refds.Tables.Add(reftbl)
                    Else
                        refds.Merge(reftbl)
                    End If
                    refds.WriteXml(IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                    ' Leaves at once so the whole branch persists just one row per call.
                    Exit Sub
                End If
            Else
                Dim filter As String = String.Empty
                refds.ReadXml(IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                ' Doubling single quotes keeps the DataTable.Select literal intact: a mainitem of
                ' O'Brien becomes [mainitem] ='O''Brien'.
                filter = "[mainitem] ='" + Replace(mainitem, "'", "''") + "'"
                Dim selectrows() As DataRow = refds.Tables("SelectedReportdetails").Select(filter)
                Dim itm As DataRow
                ' Every earlier row for this mainitem is dropped, so a later row cannot duplicate
                ' it and the stored selection becomes the one passed in.
                For Each itm In selectrows
                    refds.Tables("SelectedReportdetails").Rows.Remove(itm)
                Next

                If subitems.Count <> 0 Then
                    CheckCreateTempFileForReference()
                    Dim dr As DataRow
                    If reftbl.Columns.Contains("mainitem") = False Then reftbl.Columns.Add("mainitem")
                    If reftbl.Columns.Contains("itemcount") = False Then reftbl.Columns.Add("itemcount")
                    For reflng = 1 To subitems.Count
                        If reftbl.Columns.Contains("selecteditem" & reflng + 1) = False Then reftbl.Columns.Add("selecteditem" & reflng + 1)
                    Next
                    dr = reftbl.NewRow
                    dr(0) = mainitem
                    dr(1) = subitems.Count
                    For reflng = 0 To subitems.Count - 1
                        dr(reflng + 2) = subitems(reflng).ToString
                    Next
                    reftbl.Rows.Add(dr)

                    dr = Nothing

                    If Not refds.Tables.Contains(reftbl.TableName) Then
                        refds.Tables.Add(reftbl)
                    Else
                        refds.Merge(reftbl)
                    End If
                    refds.WriteXml(IO.Path.Combine(My.Application.Info.DirectoryPath, "ReferenceSelecteddetails.xml"))
                End If

            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Writes an empty ComparedSelection DataSet when the file is absent. Read back, such a file
    ''' yields no tables, which is why the lookups below test the table count or rely on the caught
    ''' error.
    ''' </summary>
    Public Sub CheckCreateTempFileForCompared()
        Dim refds As New DataSet("ComparedSelection")
        Try
            If Not System.IO.File.Exists(IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml")) Then
                refds.WriteXml(IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same add or replace flow as SaveSelectedItemsbyreports, but against
    ''' ComparedSelecteddetails.xml and the Selecteddetails table, with the same mainitem,
    ''' itemcount, selecteditemN column layout.
    ''' </summary>
    Public Sub SaveSelectedItems_Compared(ByVal mainitem As String, ByVal subitems As List(Of String), Optional ByVal IsPresentAlready As Boolean = False)

        Dim refds As New DataSet("ComparedSelection")
        Dim reftbl As New DataTable("Selecteddetails")
        Dim reflng As Integer
        Try
            If IsPresentAlready = False Then
                If subitems.Count <> 0 Then
                    CheckCreateTempFileForReference()
                    refds.ReadXml(IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
                    Dim dr As DataRow
                    If reftbl.Columns.Contains("mainitem") = False Then reftbl.Columns.Add("mainitem")
                    If reftbl.Columns.Contains("itemcount") = False Then reftbl.Columns.Add("itemcount")
                    For reflng = 1 To subitems.Count
                        If reftbl.Columns.Contains("selecteditem" & reflng + 1) = False Then reftbl.Columns.Add("selecteditem" & reflng + 1)
                    Next
                    dr = reftbl.NewRow
                    dr(0) = mainitem
                    dr(1) = subitems.Count
                    For reflng = 0 To subitems.Count - 1
                        dr(reflng + 2) = subitems(reflng).ToString
                    Next
                    reftbl.Rows.Add(dr)

                    dr = Nothing

                    If Not refds.Tables.Contains(reftbl.TableName) Then
                        refds.Tables.Add(reftbl)
                    Else
                        refds.Merge(reftbl)
                    End If
                    refds.WriteXml(IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
                    Exit Sub
                End If
            Else
                Dim filter As String = String.Empty
                refds.ReadXml(IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
                filter = "[mainitem] ='" + Replace(mainitem, "'", "''") + "'"
                Dim selectrows() As DataRow = refds.Tables("Selecteddetails").Select(filter)
                Dim itm As DataRow
                For Each itm In selectrows
                    refds.Tables("Selecteddetails").Rows.Remove(itm)
                Next

                If subitems.Count <> 0 Then
                    CheckCreateTempFileForReference()
                    Dim dr As DataRow
                    If reftbl.Columns.Contains("mainitem") = False Then reftbl.Columns.Add("mainitem")
                    If reftbl.Columns.Contains("itemcount") = False Then reftbl.Columns.Add("itemcount")
                    For reflng = 1 To subitems.Count
                        If reftbl.Columns.Contains("selecteditem" & reflng + 1) = False Then reftbl.Columns.Add("selecteditem" & reflng + 1)
                    Next
                    dr = reftbl.NewRow
                    dr(0) = mainitem
                    dr(1) = subitems.Count
                    For reflng = 0 To subitems.Count - 1
                        dr(reflng + 2) = subitems(reflng).ToString
                    Next
                    reftbl.Rows.Add(dr)

                    dr = Nothing

                    If Not refds.Tables.Contains(reftbl.TableName) Then
                        refds.Tables.Add(reftbl)
                    Else
                        refds.Merge(reftbl)
                    End If
                    refds.WriteXml(IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
                End If

            End If
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' True when at least one Selecteddetails row has this mainitem. A missing file, a file with no
    ''' tables, or any read error leaves the result False.
    ''' </summary>
    Public Function IsAlreadySelected_Compared(ByVal mainitem As String) As Boolean
        Dim refds As New DataSet("ComparedSelection")
        Dim filter As String = String.Empty
        Dim bln As Boolean = False
        Try
            refds.ReadXml(IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
            filter = "[mainitem]='" & Replace(mainitem, "'", "''") & "'"
            ' A file created empty has zero tables, and indexing Tables("Selecteddetails") would
            ' then fail, so the lookup is only attempted when a table exists.
            If refds.Tables.Count > 0 Then
                Dim selectrows() As DataRow = refds.Tables("Selecteddetails").Select(filter)
                Dim itm As DataRow
                For Each itm In selectrows
                    bln = True
                Next
                If bln = False Then
                    bln = False
                End If
            End If

        Catch ex As Exception

        End Try
        Return bln


    End Function

    ''' <summary>
    ''' Appends the stored items for mainitem to selecteditems without clearing it first. When
    ''' several rows match, their items are appended one row after another.
    ''' </summary>
    Public Sub GetPreviousSelectedItems_Compared(ByVal mainitem As String, ByRef selecteditems As List(Of String))

        Dim refds As New DataSet("ComparedSelection")
        Dim filter As String = String.Empty
        Try
            refds.ReadXml(IO.Path.Combine(My.Application.Info.DirectoryPath, "ComparedSelecteddetails.xml"))
            filter = "[mainitem]='" & Replace(mainitem, "'", "''") & "'"
            Dim selectrows() As DataRow = refds.Tables("Selecteddetails").Select(filter)
            Dim itm As DataRow
            Dim cnt As Integer
            Dim cnt1 As Integer
            For Each itm In selectrows
                ' itemcount says how many item columns are filled. For a row with itemcount 3,
                ' ordinals 2, 3 and 4 are read, and columns added later for longer rows are
                ' skipped.
                cnt = CInt(itm(1).ToString)
                For cnt1 = 0 To cnt - 1
                    selecteditems.Add(itm(cnt1 + 2).ToString())
                Next
            Next

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Adds each .csv file name found directly in path, without its extension, to grp, skipping
    ''' names already there. A missing directory leaves grp untouched.
    ''' </summary>
    Public Sub LoadFiles(ByVal path As String, ByRef grp As List(Of String))
        Dim itm As String
        Try
            If IO.Directory.Exists(path) Then
                ' GetFiles without a search option looks only at the top directory, not
                ' subfolders.
                For Each itm In IO.Directory.GetFiles(path, "*.csv")
                    If Not grp.Contains(IO.Path.GetFileNameWithoutExtension(itm)) Then
                        grp.Add(IO.Path.GetFileNameWithoutExtension(itm))
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets RootCategory and SubRootcategory for a report title. Exact titles map to
    ''' Builtin-reports with a fixed sub-category. Otherwise a fragment match picks Domain reports
    ''' or Server reports, and the sub-category is taken from the title.
    ''' </summary>
    Public Sub GetCategoryForReports(ByVal ReportName As String, ByRef RootCategory As String, ByRef SubRootcategory As String)
        Try
            ' Only whole-title matches count here; an unlisted title leaves both outputs as the
            ' caller passed them.
            Select Case ReportName
                Case "List of permissions for specific users and groups on folders", "List of permissions for folders", "List of permissions for specific users and groups on files", "List of all permissions for folders (Inherited & Explicit)", "List of effective permissions for users and groups on folders", "List of effective permissions for specific users and groups on folders", "List of effective permissions for users and groups on files", "List of effective permissions for specific users and groups on files"
                    RootCategory = "Builtin-reports"
                    SubRootcategory = "Permission"
                Case "List of trusted and trusting domains", "List of machines with their OS and service pack", "List of Windows Servers", "List of Domain Controllers", "List of Application Servers (IIS, Exchange Server, SQL Server etc.)", "List of machines that run TCPIP services (FTP, telnet etc.)", "List of machines that have auditing enabled (or disabled)"
                    RootCategory = "Builtin-reports"
                    SubRootcategory = "Domains"
                Case "List of Shares", "List of Shares with permissions", "List of printers", "List of machines with their logical drives and their size", "List of scheduled tasks", "List of applications installed in a machine"
                    RootCategory = "Builtin-reports"
                    SubRootcategory = "Shares and Resources"
                Case "List of Users and Groups", "List of User accounts", "List of Local and Global groups", "List of disabled user accounts", "List of locked-out user accounts", "Password settings of all user accounts (Password never expires etc.)", "Members of Local Administrators group", "Log on rights assigned for all accounts (Log on locally etc.)", "List of currently logged on users", "Privileges assigned for all accounts"
                    RootCategory = "Builtin-reports"
                    SubRootcategory = "User and Groups"

            End Select

            ' The outputs are ByRef, so if the caller passes both already filled, the fragment
            ' matching below is skipped even for an unmatched title.
            If String.IsNullOrEmpty(RootCategory) = True Or String.IsNullOrEmpty(SubRootcategory) = True Then

                ' Domain fragments are tested before Server fragments, so a title containing one
                ' of each is classed as Domain reports. Substring matching also accepts titles
                ' with text around the fragment.
                If ReportName.Contains("Domains-Trust") Or ReportName.Contains("Current Status-Summary") Or ReportName.Contains("Display Configuration-Monitor Info") Or ReportName.Contains("Display Configuration-Video Adapter Info") Or ReportName.Contains("Domains-Applications") Or ReportName.Contains("Domains-Shares") Or ReportName.Contains("Domains-Summary") Or ReportName.Contains("Environment Info-Summary") Or ReportName.Contains("Hardware Info-BIOS Info") Or ReportName.Contains("Hardware Info-Disk Drives") Or ReportName.Contains("Hardware Info-Physical Memory") Or ReportName.Contains("Hardware Info-Processors") Or ReportName.Contains("Hardware Info-Summary") Or ReportName.Contains("Internet Explorer Configuration-Summary") Or ReportName.Contains("Network Configuration-IP Configuration") Or ReportName.Contains("Network Configuration-Login Profiles") Or ReportName.Contains("Network Configuration-Network Adapters") Or ReportName.Contains("Network Configuration-Network Protocols") Or ReportName.Contains("Operating System & Hot Fixes-Hot Fixes") Or ReportName.Contains("Operating System & Hot Fixes-Operating System Configuration") Or ReportName.Contains("Printer Info-Printers") Then
                    RootCategory = "Domain reports"
                    GetRootCategoryForStandardReports(ReportName, SubRootcategory)
                ElseIf ReportName.Contains("Events-Application") Or ReportName.Contains("Events-Security") Or ReportName.Contains("Events-System") Or ReportName.Contains("Policies-Account Lockout") Or ReportName.Contains("Policies-Audit") Or ReportName.Contains("Policies-IP Security") Or ReportName.Contains("Policies-Password") Or ReportName.Contains("Policies-Security Options") Or ReportName.Contains("Policies-User Rights Assignment") Or ReportName.Contains("Services-Control") Or ReportName.Contains("Services-Dependency") Or ReportName.Contains("Services-General") Or ReportName.Contains("Shares and Resources-Current Sessions") Or ReportName.Contains("Shares and Resources-Data Sources") Or ReportName.Contains("Shares and Resources-Disks") Or ReportName.Contains("Shares and Resources-Open Files") Or ReportName.Contains("Shares and Resources-Others") Or ReportName.Contains("Shares and Resources-Printers") Or ReportName.Contains("Shares and Resources-Replication") Or ReportName.Contains("Shares and Resources-Scheduled Tasks") Or ReportName.Contains("Shares and Resources-Shares") Or ReportName.Contains("Users and Groups-General") Or ReportName.Contains("Users and Groups-Group-Members") Or ReportName.Contains("Users and Groups-Logon") Or ReportName.Contains("Users and Groups-Privileges") Or ReportName.Contains("Users and Groups-Status") Or ReportName.Contains("Users and Groups-User-Groups") Then
                    RootCategory = "Server reports"
                    GetRootCategoryForStandardReports(ReportName, SubRootcategory)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the text after the first hyphen, or the whole name when there is none. For example
    ''' Hardware Info-BIOS Info gives BIOS Info.
    ''' </summary>
    Public Sub GetRootCategoryForStandardReports(ByVal ReportName As String, ByRef Rootname As String)
        Try
            ' And evaluates both sides, so a Nothing name still reaches Contains and throws, which
            ' lands in the logging handler.
            If ReportName <> "" And ReportName.Contains("-") = True Then

                ' Limiting the split to two parts keeps later hyphens: Users and
                ' Groups-Group-Members gives Group-Members.
                Dim splitreports() As String = Split(ReportName, "-", 2, CompareMethod.Binary)
                Rootname = splitreports(1)
            Else
                Rootname = ReportName
            End If
        Catch ex As Exception
            ' Unlike the other routines here, this failure is written to the log through
            ' mGlob.WriteToLog rather than ignored.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetRootCategoryForStandardReports")
        End Try
    End Sub
    ''' <summary>
    ''' Appends inputtext at the end of the box in bold 10-point Tahoma, black.
    ''' </summary>
    Public Sub MakeBold(ByVal inputtext As String, ByVal item As RichTextBox)
        Dim rText As RichTextBox
        rText = item
        ' Placing the caret at the end with an empty selection makes the next font and colour
        ' settings apply to the text inserted there.
        rText.SelectionStart = Len(rText.Text)
        rText.SelectionFont = New System.Drawing.Font("Tahoma", 10, FontStyle.Bold)
        rText.SelectionColor = System.Drawing.Color.Black
        ' Assigning SelectedText inserts the run at the caret with the formatting just set.
        rText.SelectedText = inputtext
        ' Moving the caret past the new text lets the next Make call append after it.
        rText.SelectionStart = Len(rText.Text)
        rText = Nothing
    End Sub

    ''' <summary>
    ''' Same append sequence as MakeBold, in regular weight.
    ''' </summary>
    Public Sub MakeNormal(ByVal inputtext As String, ByVal item As RichTextBox)
        Dim rText As RichTextBox
        rText = item
        rText.SelectionStart = Len(rText.Text)
        rText.SelectionFont = New System.Drawing.Font("Tahoma", 10, FontStyle.Regular)
        rText.SelectionColor = System.Drawing.Color.Black
        rText.SelectedText = inputtext
        rText.SelectionStart = Len(rText.Text)
        rText = Nothing
    End Sub
    ''' <summary>
    ''' Same append sequence as MakeBold, styled bold and underlined together.
    ''' </summary>
    Public Sub MakeUnderline(ByVal inputtext As String, ByVal item As RichTextBox)
        Dim rText As RichTextBox
        rText = item
        rText.SelectionStart = Len(rText.Text)
        rText.SelectionFont = New System.Drawing.Font("Tahoma", 10, FontStyle.Underline Or FontStyle.Bold)
        rText.SelectionColor = System.Drawing.Color.Black
        rText.SelectedText = inputtext
        rText.SelectionStart = Len(rText.Text)
        rText = Nothing
    End Sub
    ''' <summary>
    ''' Fills Columnnames with the non-empty Key1 to Key7 values from the tblPrimaryKeyList record
    ''' for Reportname, reading only the first returned record.
    ''' </summary>
    Private Sub GetReportKeys(ByVal Reportname As String, ByRef Columnnames As List(Of String))
        Dim conn As Object = New Object
        Dim rs As Object = New Object
        Dim SQLstr As String = String.Empty
        Dim cnt As Integer
        ' Cleared before the Try so a failed connection or query still leaves an empty list rather
        ' than stale keys.
        Columnnames.Clear()
        Try

            If OpenConnection(conn, mGlob.CurrentPath("NTFSSAInfo.src", True)) Then
                SQLstr = "Select * from [tblPrimaryKeyList] where [Report Name]=" & Quotes(Reportname)
                If OpenRecordSet(rs, SQLstr, conn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    If Not rs.Eof Then
                        ' Key columns are visited in order, so the list keeps their order with
                        ' blanks skipped.
                        For cnt = 1 To 7
                            If Not rs("Key" & cnt).value = "" Then
                                Columnnames.Add(rs("Key" & cnt).value)
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds a caption from the file name of inputpath: the export date in long date form, two
    ''' spaces, then the export time text. Any failure returns an empty string.
    ''' </summary>
    Public Function GetArchiveFormatDetails(ByVal inputpath As String) As String

        Dim fmtstr As String = String.Empty
        Dim exportdate As String = String.Empty, exporttime As String = String.Empty
        Try
            GetExportDateandTime(IO.Path.GetFileName(inputpath), exportdate, exporttime)
            ' CDate parses exportdate using the current culture, and a value it cannot parse
            ' throws before fmtstr is set.
            fmtstr = FormatDateTime(CDate(exportdate), vbLongDate)
            fmtstr = fmtstr & Space(2) & exporttime
        Catch ex As Exception

        End Try
        Return fmtstr
    End Function

End Module
End Namespace
