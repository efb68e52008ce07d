' Compares two sets of folder access entries and stores the entries of both sides with a change
' label. ComparisonTable pairs each source row with each destination row whose column 4 matches,
' ignoring case. For each pair it names which of columns 5 to 8 differ, and it keeps one labeled
' row per distinct value set, in a source-side working table and a destination-side working table.
' Rows not accounted for afterwards are added with an empty label. Both sides are then sorted by
' UserName and handed to StoreComparisonFolderSecurity, together with the class fields
' strCompResultTableName and intCompareCount. Both input tables are cleared on exit, so a caller
' must refill them before another call.
Imports System.Data.SqlClient

Imports System.IO.Packaging
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Wordprocessing
Imports OVML = DocumentFormat.OpenXml.Vml.Office


Imports System.Data.OleDb
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports System.Threading.Tasks.Dataflow
Imports System.Xml.Linq
Imports System.Text.RegularExpressions.Regex
Imports System.Drawing.Text
Imports System.Web
Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.Win32
Imports System.DirectoryServices.DirectoryEntry
Imports System.Data
Imports Pelvera.NTFSAuditor.DynamicAccessControl
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Runtime.CompilerServices


Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Windows.Forms

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted literal of a DataTable.Select
    ''' filter. For example, Admin's becomes Admin''s, which the filter reads back as Admin's. Every
    ''' value placed in the filters of ComparisonTable passes through here, because an unescaped
    ''' quote would end the literal early and make Select throw. ToString is called on Value
    ''' directly, so Value must not be Nothing.
    ''' </summary>
    Private Function EscapeFilterValue(ByVal Value As Object) As String
        Return Value.ToString().Replace("'", "''")
    End Function

    ''' <summary>
    ''' SourceTable and DestinationTable must each have at least nine columns. Columns 0 to 8 are
    ''' read by position and copied into HostName through ApplyTo of the working tables, so column
    ''' order, not column name, decides what each value means. Both tables are changed in place:
    ''' rows are removed during the run, and the Finally block clears them. The caller's objects
    ''' therefore end up empty whether or not the comparison succeeds.
    ''' </summary>
    Private Sub ComparisonTable(ByVal SourceTable As DataTable, ByVal DestinationTable As DataTable)
        ' Holds YES or NO for this call and becomes the ColorType value of every row added to
        ' either working table below.
        Dim Flag As String
        ' FilterTHEN always describes the source row of the current pair and FilterELSE the
        ' destination row. Each branch rebuilds them before use, so a value left from an earlier
        ' pair is never read.
        Dim FilterTHEN As String
        Dim FilterELSE As String
        ' FinalTable collects the labeled source-side rows and FinalTable1 the destination-side
        ' rows. Both are local and start empty on each call, so labels from an earlier comparison
        ' never reach this one.
        Dim FinalTable As New DataTable
        Dim FinalTable1 As New DataTable
        Flag = String.Empty
        FilterTHEN = String.Empty
        FilterELSE = String.Empty
        Try
            ' intCompareCount is a class-level counter kept across calls. It is bumped before any work, so its
            ' parity alternates from call to call even when a call fails. The same value is passed
            ' to every InsertFileSecurity call of this run.
            intCompareCount = intCompareCount + 1
            'creating Finaltable Columns
            If FinalTable.Columns.Count = 0 Then
                ' FinalTable is created just above, so this block runs on every call. The eleven
                ' columns take input columns 0 to 8 by position, followed by ChangeType at index 9
                ' and ColorType at index 10. The ItemArray(9) checks and the
                ' StoreComparisonFolderSecurity arguments below depend on this exact order.
                FinalTable.Columns.Add("HostName", GetType(String))
                FinalTable.Columns.Add("ShareName", GetType(String))
                FinalTable.Columns.Add("SubFolders", GetType(String))
                FinalTable.Columns.Add("FolderPath", GetType(String))
                FinalTable.Columns.Add("UserName", GetType(String))
                FinalTable.Columns.Add("Permissions", GetType(String))
                FinalTable.Columns.Add("AccessType", GetType(String))
                FinalTable.Columns.Add("Inherited", GetType(String))
                FinalTable.Columns.Add("ApplyTo", GetType(String))
                FinalTable.Columns.Add("ChangeType", GetType(String))
                FinalTable.Columns.Add("ColorType", GetType(String))

            End If
            'creating FinaltableOld Columns

            If FinalTable1.Columns.Count = 0 Then
                ' Same layout as FinalTable, because destination rows are read by the same indexes
                ' and stored through the same call. A column change here must be matched in the
                ' list above.
                FinalTable1.Columns.Add("HostName", GetType(String))
                FinalTable1.Columns.Add("ShareName", GetType(String))
                FinalTable1.Columns.Add("SubFolders", GetType(String))
                FinalTable1.Columns.Add("FolderPath", GetType(String))
                FinalTable1.Columns.Add("UserName", GetType(String))
                FinalTable1.Columns.Add("Permissions", GetType(String))
                FinalTable1.Columns.Add("AccessType", GetType(String))
                FinalTable1.Columns.Add("Inherited", GetType(String))
                FinalTable1.Columns.Add("ApplyTo", GetType(String))
                FinalTable1.Columns.Add("ChangeType", GetType(String))
                FinalTable1.Columns.Add("ColorType", GetType(String))

            End If
            'cloning an empty table
            If AMResultTable.Columns.Count = 0 Then
                ' Runs only while AMResultTable has no columns, so the first call fixes its layout
                ' and later calls leave it as it is. Clone copies the eleven string columns
                ' without any rows, and SNo is then appended as an Integer at index 11.
                AMResultTable = FinalTable.Clone
                AMResultTable.Columns.Add("SNo", GetType(Integer))
            End If

            ' Odd intCompareCount gives YES and even intCompareCount gives NO: intCompareCount 1, 3, 5 give YES and 2, 4, 6 give NO.
            ' The value goes into ColorType of every row this call writes, so consecutive
            ' comparisons carry alternating flags.
            If intCompareCount Mod 2 = 0 Then
                Flag = NO
            Else
                Flag = YES
            End If

            ' Every source row is compared with every destination row, so the work grows with the
            ' product of the row counts. For example, 3 source rows and 4 destination rows give 12
            ' pairs. Each pair that shares column 4 also costs two Select scans of the working
            ' tables.
            For Each DRoriginal As DataRow In SourceTable.Rows
                ' DestinationTable and SourceTable are not changed during these nested loops. Rows
                ' are removed only in the pruning loops after these loops end, so both
                ' enumerations see fixed collections.
                For Each DRduplicate As DataRow In DestinationTable.Rows
                    ' Column 4 is the only pairing key, and it is also the value the filters below
                    ' treat as UserName. Columns 0 to 3 play no part in pairing, so entries with
                    ' the same column 4 on different folders are still paired and labeled against
                    ' each other.
                    Dim FolderPathValue As String = DRoriginal(4).ToString()
                    Dim sourceFolderPath As String = DRduplicate(4).ToString()
                    If String.Equals(FolderPathValue, sourceFolderPath, StringComparison.InvariantCultureIgnoreCase) Then

                        ' The branches test columns 5 to 8 (Permissions, AccessType, Inherited,
                        ' ApplyTo) for equality, and together they cover all sixteen equal/unequal
                        ' combinations, so exactly one branch runs per pair. This first branch is
                        ' the all-equal case. Every other branch names its differing columns in
                        ' column order; for example, only 8 differing gives Modified [Apply To],
                        ' and 5 and 6 differing gives Modified [Permissions], [Access Type]. VB
                        ' And evaluates every operand, so all four comparisons run even after one
                        ' fails.
                        If String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                         And String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            ' The filter matches on columns 2 to 8 only. HostName and ShareName
                            ' are left out, so two source rows that differ only in host or share
                            ' count as one entry. The new FinalTable has CaseSensitive set to
                            ' False by default, so the string comparisons of Select also ignore
                            ' case, in line with the pairing test.
                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            ' Within the pairing loops, no filter value set ever has more than one
                            ' row in FinalTable. Modified branches add only when Select finds
                            ' none, this branch adds only when the count is not one (and counts
                            ' start at zero), and the replacement below keeps the count at one. So
                            ' Length is 0 or 1 here.
                            Dim FilteredRowsContinuefinaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            ' One hit means an earlier pair has already labeled this entry. Its
                            ' label is replaced only if it is not Matched yet, so a Matched label
                            ' is never downgraded.
                            If FilteredRowsContinuefinaltable.Length = 1 Then
                                Dim ChangeType As String = FilteredRowsContinuefinaltable(0).ItemArray(9).ToString()
                                ' Matched overrides any Modified label, whatever the order. If
                                ' source row A first meets destination B1 with different
                                ' Permissions, A is stored as Modified [Permissions]. When A later
                                ' meets B2 with all four columns equal, the single hit is found
                                ' here and replaced by a Matched row. In the opposite order, the
                                ' Modified branch finds the Matched row and adds nothing.
                                If Not String.Equals(ChangeType, "Matched", StringComparison.InvariantCultureIgnoreCase) Then
                                    Dim FoundRow1 As DataRow = Nothing
                                    ' This search finds the row the filter returned, so FoundRow1
                                    ' is set before Remove. Another entry of the same account
                                    ' stored with the same label is left in place.
                                    For Each row As DataRow In FinalTable.Rows
                                        If row Is FilteredRowsContinuefinaltable(0) Then
                                            FoundRow1 = row
                                            Exit For
                                        End If
                                    Next

                                    ' The row is removed and re-added instead of having its cell
                                    ' edited. The new row takes all its values from the current
                                    ' source row, including this call's Flag, and goes to the end
                                    ' of FinalTable. Position there does not matter, because rows
                                    ' are sorted by UserName before storing.
                                    FinalTable.Rows.Remove(FoundRow1)
                                    FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Matched", Flag)
                                End If
                            Else
                                ' Reached when no row with these values exists yet, so the entry
                                ' goes in as Matched directly.
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Matched", Flag)
                            End If
                            ' The destination side mirrors the source side, using FinalTable1 and
                            ' the destination row's own values. A pair therefore gives both of its
                            ' rows the same label, subject on each side to the same rules: the
                            ' first Modified label stays, and Matched replaces it.
                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowsContinuefinaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            ' Same one-hit rule as on the source side: an existing non-Matched row
                            ' of this destination entry is swapped for a Matched one.
                            If FilteredRowsContinuefinaltable1.Length = 1 Then
                                Dim ChangeType1 As String = FilteredRowsContinuefinaltable1(0).ItemArray(9).ToString()
                                If Not String.Equals(ChangeType1, "Matched", StringComparison.InvariantCultureIgnoreCase) Then
                                    Dim FoundRow As DataRow = Nothing

                                    ' As on the source side, the search finds the filtered row
                                    ' itself, so FoundRow is set before Remove.
                                    For Each row As DataRow In FinalTable1.Rows
                                        If row Is FilteredRowsContinuefinaltable1(0) Then
                                            FoundRow = row
                                            Exit For
                                        End If
                                    Next

                                    FinalTable1.Rows.Remove(FoundRow)
                                    FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Matched", Flag)
                                End If
                            Else
                                ' First time this destination value set is met in an all-equal
                                ' pair, so it is added as Matched.
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Matched", Flag)
                            End If
                        ElseIf String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            'Apply To
                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            ' Every Modified branch adds only when Select finds nothing, so the
                            ' first label given to an entry stays. If source row A differs from B1
                            ' in ApplyTo and from B3 in Inherited, whichever destination row the
                            ' inner loop visits first decides A's label. Only a later all-equal
                            ' partner can replace it, through the Matched branch.
                            Dim FilteredRowscontinuefinaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            If FilteredRowscontinuefinaltable.Length = 0 Then
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Modified [Apply To]", Flag)
                            End If

                            ' Tested against FinalTable1 with the destination row's own values, so
                            ' the two sides keep separate histories. A destination entry can carry
                            ' a label from a different pair than its source partner's.
                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowsContinuefinaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            If FilteredRowsContinuefinaltable1.Length = 0 Then
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Modified [Apply To]", Flag)
                            End If
                        ElseIf String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And Not String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            'Inherited
                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            ' Only column 7 differs in this pair. The entry is added under this
                            ' label only if neither side already has a row for its values.
                            Dim FilteredRowscontinuefinaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            If FilteredRowscontinuefinaltable.Length = 0 Then
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Modified [Inherited]", Flag)
                            End If

                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowslatestfinaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            If FilteredRowslatestfinaltable1.Length = 0 Then
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Modified [Inherited]", Flag)
                            End If
                            'Access Type
                            'Case 4
                        ElseIf String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And Not String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then

                            ' Only column 6 differs here. The same add-if-absent rule applies on
                            ' each side.
                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            Dim FilteredRowsTHENfinaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            If FilteredRowsTHENfinaltable.Length = 0 Then
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Modified [Access Type]", Flag)
                            End If

                            ' Mirrored add for the destination entry under the same label.
                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowsTHENfinaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            If FilteredRowsTHENfinaltable1.Length = 0 Then
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Modified [Access Type]", Flag)
                            End If
                            'Permissions
                            'Case 5

                        ElseIf Not String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then

                            ' Only column 5 differs, so the label names Permissions alone. Columns
                            ' 6 to 8 were equal for this pair.
                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            Dim FilteredRowsCase1finaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            If FilteredRowsCase1finaltable.Length = 0 Then
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Modified [Permissions]", Flag)
                            End If

                            ' Destination counterpart, again added only if FinalTable1 has no row
                            ' with these seven values.
                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowslatestfinaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            If FilteredRowslatestfinaltable1.Length = 0 Then
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Modified [Permissions]", Flag)
                            End If
                        ElseIf String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And Not String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And Not String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            'Inherited
                            'Apply To

                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            ' Columns 7 and 8 differ while 5 and 6 match. As in every Modified
                            ' branch, an entry already present under any label is left unchanged.
                            Dim FilteredRowsCase1finaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            If FilteredRowsCase1finaltable.Length = 0 Then
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Modified [Inherited], [Apply To]", Flag)
                            End If

                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowsCase1finaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            If FilteredRowsCase1finaltable1.Length = 0 Then
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Modified [Inherited], [Apply To]", Flag)
                            End If
                        ElseIf Not String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And Not String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            ' Permissions
                            'Access Type

                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            ' Columns 5 and 6 differ while 7 and 8 match.
                            Dim FilteredRowsCase1finaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            If FilteredRowsCase1finaltable.Length = 0 Then
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Modified [Permissions], [Access Type]", Flag)
                            End If

                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowsCase1finaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            If FilteredRowsCase1finaltable1.Length = 0 Then
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Modified [Permissions], [Access Type]", Flag)
                            End If
                        ElseIf Not String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And Not String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        And String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            ' Permissions 
                            'Inherited

                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            ' Columns 5 and 7 differ while 6 and 8 match.
                            Dim FilteredRowsPermissionfinaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            If FilteredRowsPermissionfinaltable.Length = 0 Then
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Modified [Permissions], [Inherited]", Flag)
                            End If

                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowsPermissionfinaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            If FilteredRowsPermissionfinaltable1.Length = 0 Then
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Modified [Permissions], [Inherited]", Flag)
                            End If
                            'Case 6
                        ElseIf String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then

                            'Access Type
                            'Apply To

                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            ' Columns 6 and 8 differ while 5 and 7 match.
                            Dim FilteredRowsContinuefinaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            If FilteredRowsContinuefinaltable.Length = 0 Then
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Modified [Access Type], [Apply To]", Flag)
                            End If
                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowsContinuefinaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            If FilteredRowsContinuefinaltable1.Length = 0 Then
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Modified [Access Type], [Apply To]", Flag)
                            End If

                        ElseIf String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then

                            'Access Type
                            'Inherited

                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            ' Columns 6 and 7 differ while 5 and 8 match.
                            Dim FilteredRowsCase5finaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            If FilteredRowsCase5finaltable.Length = 0 Then
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Modified [Access Type], [Inherited]", Flag)
                            End If

                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowsCase5finaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            If FilteredRowsCase5finaltable1.Length = 0 Then
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Modified [Access Type], [Inherited]", Flag)
                            End If

                        ElseIf Not String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            'Permissions
                            'Apply To
                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            ' Columns 5 and 8 differ while 6 and 7 match.
                            Dim FilteredRowsCase6finaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            If FilteredRowsCase6finaltable.Length = 0 Then
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Modified [Permissions], [Apply To]", Flag)
                            End If

                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowsCase5finaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            If FilteredRowsCase5finaltable1.Length = 0 Then
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Modified [Permissions], [Apply To]", Flag)
                            End If
                        ElseIf String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            'Case 14
                            ' Permissions =
                            'Access Type 
                            ',Inherited
                            ',Apply To

                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            ' Three columns differ and only column 5 matches, so Permissions is
                            ' absent from the label.
                            Dim FilteredRowsCase14finaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            If FilteredRowsCase14finaltable.Length = 0 Then
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Modified [Access Type], [Inherited], [Apply To]", Flag)
                            End If

                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowsCase14finaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            If FilteredRowsCase14finaltable1.Length = 0 Then
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Modified [Access Type], [Inherited], [Apply To]", Flag)
                            End If
                        ElseIf Not String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            'Case 15
                            'permissions
                            'Inherited
                            'apply To
                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            ' Columns 5, 7 and 8 differ and only column 6 matches.
                            Dim FilteredRowsCase15finaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            If FilteredRowsCase15finaltable.Length = 0 Then
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Modified [Permissions], [Inherited], [Apply To]", Flag)
                            End If

                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowsCase15finaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            If FilteredRowsCase15finaltable1.Length = 0 Then
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Modified [Permissions], [Inherited], [Apply To]", Flag)
                            End If

                        ElseIf Not String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            'case 16
                            'permissions
                            'AccessType
                            'Apply To
                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            ' Columns 5, 6 and 8 differ and only column 7 matches.
                            Dim FilteredRowsCase16finaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            If FilteredRowsCase16finaltable.Length = 0 Then
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Modified [Permissions], [Access Type], [Apply To]", Flag)
                            End If

                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowsCase16finaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            If FilteredRowsCase16finaltable1.Length = 0 Then
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Modified [Permissions], [Access Type], [Apply To]", Flag)
                            End If
                        ElseIf Not String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            'Case 17
                            'Permissions
                            'Access Type
                            'Inherited
                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            ' Columns 5, 6 and 7 differ and only column 8 matches.
                            Dim FilteredRowsCase17finaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            If FilteredRowsCase17finaltable.Length = 0 Then
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Modified [Permissions], [Access Type], [Inherited]", Flag)
                            End If

                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowsCase17finaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            If FilteredRowsCase17finaltable1.Length = 0 Then
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Modified [Permissions],[Access Type],[Inherited]", Flag)
                            End If
                        ElseIf Not String.Equals(DRoriginal(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) _
                       And Not String.Equals(DRoriginal(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            'Permissions
                            'AccessType
                            'Inherited
                            'Apply To
                            FilterTHEN = "SubFolders ='" + EscapeFilterValue(DRoriginal(2)) + "' And FolderPath ='" + EscapeFilterValue(DRoriginal(3)) + "' And UserName ='" + EscapeFilterValue(DRoriginal(4)) + "' And Permissions ='" + EscapeFilterValue(DRoriginal(5)) + "' And AccessType ='" + EscapeFilterValue(DRoriginal(6)) + "' And Inherited ='" + EscapeFilterValue(DRoriginal(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRoriginal(8)) + "'"
                            ' All four compared columns differ, so only the shared column 4 links
                            ' the two rows. Both still get a row, labeled with every column.
                            Dim FilteredRowsCase17finaltable As DataRow() = FinalTable.Select(FilterTHEN)
                            If FilteredRowsCase17finaltable.Length = 0 Then
                                FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "Modified [Permissions], [Access Type], [Inherited], [Apply To]", Flag)
                            End If

                            FilterELSE = "SubFolders ='" + EscapeFilterValue(DRduplicate(2)) + "' And FolderPath ='" + EscapeFilterValue(DRduplicate(3)) + "' And UserName ='" + EscapeFilterValue(DRduplicate(4)) + "' And Permissions ='" + EscapeFilterValue(DRduplicate(5)) + "' And AccessType ='" + EscapeFilterValue(DRduplicate(6)) + "' And Inherited ='" + EscapeFilterValue(DRduplicate(7)) + "' And ApplyTo = '" + EscapeFilterValue(DRduplicate(8)) + "'"
                            Dim FilteredRowsCase17finaltable1 As DataRow() = FinalTable1.Select(FilterELSE)
                            If FilteredRowsCase17finaltable1.Length = 0 Then
                                FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "Modified [Permissions], [Access Type], [Inherited], [Apply To]", Flag)
                            End If
                        End If
                    End If

                Next
            Next
            'Checking for New Permission Entries in Orginal table
            For Each DRFinaltable As DataRow In FinalTable.Rows
                ' For each labeled source-side row, removes the first SourceTable row with equal
                ' columns 4 to 8. Rows whose column 4 met no destination row never entered
                ' FinalTable, so they stay. For example, if 3 source rows have 2 paired among them
                ' with distinct columns 2 to 8, FinalTable holds 2 rows, those are pruned, and the
                ' third is added back below with an empty label.
                For Each DRoriginal As DataRow In SourceTable.Rows
                    ' Columns 0 to 3 are not compared, unlike the filters that built FinalTable.
                    ' The row removed can therefore be a different path's entry with the same
                    ' account and rights.
                    If String.Equals(DRFinaltable(4).ToString(), DRoriginal(4).ToString(), StringComparison.InvariantCultureIgnoreCase) And String.Equals(DRFinaltable(5).ToString(), DRoriginal(5).ToString(), StringComparison.InvariantCultureIgnoreCase) And String.Equals(DRFinaltable(6).ToString(), DRoriginal(6).ToString(), StringComparison.InvariantCultureIgnoreCase) And String.Equals(DRFinaltable(7).ToString(), DRoriginal(7).ToString(), StringComparison.InvariantCultureIgnoreCase) And String.Equals(DRFinaltable(8).ToString(), DRoriginal(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                        ' Exit For right after Remove ends the enumeration of SourceTable.Rows
                        ' before it can move over a changed collection, which would throw. It also
                        ' limits removal to one source row per FinalTable row.
                        SourceTable.Rows.Remove(DRoriginal)
                        ' AcceptChanges commits the whole caller-owned table, so all of its row
                        ' states are reset to Unchanged as a side effect.
                        SourceTable.AcceptChanges()
                        Exit For
                    End If
                Next

            Next
            ' Same pruning for the destination side against FinalTable1. FinalTable1 itself is not
            ' changed while it is being enumerated.
            For Each DRFinaltable1 As DataRow In FinalTable1.Rows
                For Each DRduplicate As DataRow In DestinationTable.Rows
                    If String.Equals(DRFinaltable1(4).ToString(), DRduplicate(4).ToString(), StringComparison.InvariantCultureIgnoreCase) And String.Equals(DRFinaltable1(5).ToString(), DRduplicate(5).ToString(), StringComparison.InvariantCultureIgnoreCase) And String.Equals(DRFinaltable1(6).ToString(), DRduplicate(6).ToString(), StringComparison.InvariantCultureIgnoreCase) And String.Equals(DRFinaltable1(7).ToString(), DRduplicate(7).ToString(), StringComparison.InvariantCultureIgnoreCase) And String.Equals(DRFinaltable1(8).ToString(), DRduplicate(8).ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                        DestinationTable.Rows.Remove(DRduplicate)
                        DestinationTable.AcceptChanges()
                        Exit For
                    End If
                Next
            Next

            ' Leftover source rows, those never paired or not pruned, are added with an empty
            ' ChangeType and this call's Flag. The Count check only skips an empty loop.
            If SourceTable.Rows.Count > 0 Then
                For Each DRoriginal As DataRow In SourceTable.Rows
                    FinalTable.Rows.Add(DRoriginal(0), DRoriginal(1), DRoriginal(2), DRoriginal(3), DRoriginal(4), DRoriginal(5), DRoriginal(6), DRoriginal(7), DRoriginal(8), "", Flag)
                Next
            End If
            ' Same for leftover destination rows, which go into FinalTable1.
            If DestinationTable.Rows.Count > 0 Then
                For Each DRduplicate As DataRow In DestinationTable.Rows
                    FinalTable1.Rows.Add(DRduplicate(0), DRduplicate(1), DRduplicate(2), DRduplicate(3), DRduplicate(4), DRduplicate(5), DRduplicate(6), DRduplicate(7), DRduplicate(8), "", Flag)
                Next
            End If
            ' An empty filter selects every row, and the sort puts rows by UserName, which holds
            ' input column 4. Rows of one account are therefore handed on together.
            Dim SortedResult As DataRow() = FinalTable.Select("", "UserName ASC")
            ' CopyToDataTable throws InvalidOperationException when the array is empty, so with no
            ' source-side rows an empty copy of the table's layout is taken instead. The
            ' destination call below still throws on an empty array, after every row is
            ' written.
            Dim Results As DataTable = If(SortedResult.Length > 0, SortedResult.CopyToDataTable(), FinalTable.Clone())
            ' Runs zero times when SortedResult is empty, so no source-side rows are stored and
            ' control moves on to the destination side. Each call passes the eleven values in
            ' column order, then intCompareCount and False.
            For intVariable As Integer = 0 To SortedResult.Length - 1
                ' CType to String throws InvalidCastException for a DBNull cell; the Catch then
                ' logs it and the rest of both sides is not written. Source rows go in first,
                ' sorted by UserName, then destination rows. All of them carry this call's
                ' strCompResultTableName and intCompareCount.
                StoreComparisonFolderSecurity(strCompResultTableName, CType(SortedResult(intVariable)(0), String), CType(SortedResult(intVariable)(1), String), CType(SortedResult(intVariable)(2), String), CType(SortedResult(intVariable)(3), String), CType(SortedResult(intVariable)(4), String), CType(SortedResult(intVariable)(5), String), CType(SortedResult(intVariable)(6), String), CType(SortedResult(intVariable)(7), String), CType(SortedResult(intVariable)(8), String), CType(SortedResult(intVariable)(9), String), CType(SortedResult(intVariable)(10), String), intCompareCount, False)

            Next

            ''Checking for New Permission Entries in the Destination table

            Dim SortedResult1 As DataRow() = FinalTable1.Select("", "UserName ASC")
            Dim Results1 As DataTable = SortedResult1.CopyToDataTable()
            ' Destination rows go through the same call with the same strCompResultTableName,
            ' intCompareCount and False argument as source rows. Nothing in the arguments marks
            ' which side a row came from except their values and the order of the calls.
            For intVariable As Integer = 0 To SortedResult1.Length - 1
                StoreComparisonFolderSecurity(strCompResultTableName, CType(SortedResult1(intVariable)(0), String), CType(SortedResult1(intVariable)(1), String), CType(SortedResult1(intVariable)(2), String), CType(SortedResult1(intVariable)(3), String), CType(SortedResult1(intVariable)(4), String), CType(SortedResult1(intVariable)(5), String), CType(SortedResult1(intVariable)(6), String), CType(SortedResult1(intVariable)(7), String), CType(SortedResult1(intVariable)(8), String), CType(SortedResult1(intVariable)(9), String), CType(SortedResult1(intVariable)(10), String), intCompareCount, False)

            Next


        Catch ex As Exception


            ' Any exception from pairing, pruning or storing ends up here. It is logged under
            ' Built-in Reports and ComparisonTable and not rethrown, so the caller returns
            ' normally and rows already stored stay stored.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ComparisonTable")


        Finally

            ' Runs on success and failure alike. Clearing SourceTable and DestinationTable empties
            ' the caller's own tables, since only references were passed. FinalTable and
            ' FinalTable1 are local and hold nothing needed after the call.
            SourceTable.Clear()
            DestinationTable.Clear()
            FinalTable.Clear()
            FinalTable1.Clear()
        End Try
    End Sub

End Class
