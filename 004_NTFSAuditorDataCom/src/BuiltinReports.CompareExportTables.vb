' Compares two permission tables and records, for each entry, whether it matched the other side,
' which of its access type, inherited, permissions and apply-to columns differ, or that it had no
' counterpart. Rows are paired on their first three columns by case-insensitive text comparison.
' Each side's result goes into its own nine-column working table, with a change label and a status
' flag. Paired rows are then removed from the caller's two input tables, and whatever is left is
' added to the results with an empty label. Both result sets are sorted by user name and passed
' row by row to StoreComparisonFolderSecurityByPath, together with the shared call counter
' intCompareCount.
Partial Public Class BuiltinReports

	''' <summary>
	''' Both inputs are read by position, columns 0 to 6, as text, so each needs at least seven
	''' columns. If a table has fewer, the indexing fails and the Catch below takes over. Results
	''' built from dtActual rows go to dtExportMain, and results built from dtExport rows go to
	''' dtActualMain. Both input tables are changed in place: rows that took part in a pairing are
	''' removed from them. Errors are logged and not rethrown. The Finally block clears the shared
	''' tables dtTable_M and dtTable_D on every exit, whether the call succeeds or fails.
	''' </summary>
	Private Sub CompareExportAndSharedFolderDataTables(ByVal dtActual As DataTable, ByVal dtExport As DataTable)

		Dim Status As String = String.Empty
		' Holds one result row for each distinct seven-value row taken from dtActual. Column 7
		' gets its change label and column 8 gets this call's Status.
		Dim dtExportMain As New DataTable()
		' Holds the matching results for rows taken from dtExport, in the same nine-column layout
		' as dtExportMain.
		Dim dtActualMain As New DataTable()
		' Filter text that is rebuilt for each pair. It is only used to look up existing rows in
		' dtExportMain.
		Dim strFindRowExportQr As String = String.Empty
		' Filter text used to look up existing rows in dtActualMain. It is rebuilt for each pair.
		Dim strFindActualRowQr As String = String.Empty
		Try
			' intCompareCount is a class-level counter that outlives this call. It is raised once
			' per call, before any row is handled. Its parity then picks Status, and the raised
			' value is passed on with every stored row.
			intCompareCount += 1
			' Both working tables are created just above, so this block runs on every call.
			' Positions 0 to 6 mirror the input columns, and positions 7 and 8 hold the change
			' label and Status.
			If dtExportMain.Columns.Count = 0 Then
				dtExportMain.Columns.Add("FolderPath", GetType(String))
				dtExportMain.Columns.Add("SubFolders", GetType(String))
				dtExportMain.Columns.Add("UserName", GetType(String))
				dtExportMain.Columns.Add("AccessType", GetType(String))
				dtExportMain.Columns.Add("Inherited", GetType(String))
				dtExportMain.Columns.Add("Permissions", GetType(String))
				dtExportMain.Columns.Add("ApplyTo", GetType(String))
				dtExportMain.Columns.Add("ChangeType", GetType(String))
				dtExportMain.Columns.Add("ColorType", GetType(String))
			End If
			' Uses the same layout as dtExportMain, so rows from either side are stored through
			' identical column positions.
			If dtActualMain.Columns.Count = 0 Then
				dtActualMain.Columns.Add("FolderPath", GetType(String))
				dtActualMain.Columns.Add("SubFolders", GetType(String))
				dtActualMain.Columns.Add("UserName", GetType(String))
				dtActualMain.Columns.Add("AccessType", GetType(String))
				dtActualMain.Columns.Add("Inherited", GetType(String))
				dtActualMain.Columns.Add("Permissions", GetType(String))
				dtActualMain.Columns.Add("ApplyTo", GetType(String))
				dtActualMain.Columns.Add("ChangeType", GetType(String))
				dtActualMain.Columns.Add("ColorType", GetType(String))
			End If
			' Status depends on the counter's parity after the increment. For example, a count of
			' 4 gives NO and a count of 5 gives YES. Every row added or replaced in this call
			' carries the same Status, so the value alternates between consecutive calls.
			If intCompareCount Mod 2 = 0 Then
				Status = NO
			Else
				Status = YES
			End If
			' The outer loop walks dtActual, whose rows are named ExportRow here. The inner loop
			' walks dtExport, whose rows are named ActualRow. Every pair of rows is examined, and
			' each pair whose key matches also runs two Select scans over the result tables.
			For Each ExportRow As DataRow In dtActual.Rows

				For Each ActualRow As DataRow In dtExport.Rows

					' ToString turns a DBNull cell into an empty string, so a null value and an
					' empty value compare as equal throughout these tests.
					Dim strExportFolderPath As String = ExportRow.Item(0).ToString
					Dim strActualFolderPath As String = ActualRow.Item(0).ToString
					' A pair goes on only if columns 0, 1 and 2 are equal, ignoring case under the
					' invariant culture. For example, "C:\Data" pairs with "c:\DATA". Pairs that
					' fail this key test are skipped. A row that never passes it with any partner
					' is added later as a leftover with an empty label.
					If String.Equals(strExportFolderPath, strActualFolderPath, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(1).ToString, ActualRow.Item(1).ToString, StringComparison.InvariantCultureIgnoreCase) AndAlso String.Equals(ExportRow.Item(2).ToString, ActualRow.Item(2).ToString, StringComparison.InvariantCultureIgnoreCase) Then

						' This is the Matched branch: columns 3 to 6 are all equal, and column 5
						' is compared after trimming, so "Read " equals "Read" here. The branches
						' below compare column 5 without trimming. So when column 5 differs only
						' in whitespace and another column also differs, Permissions is reported
						' as changed too. The fifteen ElseIf tests cover every other pattern of
						' equal and unequal values in columns 3 to 6. As a result, each
						' key-matched pair lands in exactly one branch.
						If String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(5).ToString.Trim, ActualRow.Item(5).ToString.Trim, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' The filter names all seven values, with each single quote doubled so
							' the literal stays closed. For example, O'Brien becomes O''Brien.
							' ChangeType and ColorType are not in the filter, so the row is found
							' whatever label it already carries.
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							' This table is not part of a DataSet, so its CaseSensitive setting
							' stays at the default of False. Select therefore compares these
							' strings without regard to case, in line with the String.Equals tests
							' above.
							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							' Exactly one hit means these values were recorded earlier, possibly
							' under a Modified label. Any other count, including none, appends a
							' new Matched row.
							If DRowExport.Length = 1 Then
								Dim Change As String = DRowExport(0).ItemArray(7).ToString

								' A row that is already Matched is left alone. Otherwise its label
								' is replaced, so Matched wins over any Modified label for the
								' same seven values, whichever order the pairs arrive in.
								If Not String.Equals(Change, "Matched", StringComparison.InvariantCultureIgnoreCase) Then
									Dim ExportRowMatch As DataRow = Nothing
									' Picks the row the filter returned, which carries the
									' earlier label.
									For Each ExportRowM As DataRow In dtExportMain.Rows
										If ExportRowM Is DRowExport(0) Then
											ExportRowMatch = ExportRowM
											Exit For
										End If
									Next
									' Removing the row and adding it again moves it to the end of
									' the table. The replacement takes its values from the current
									' input row and its Status from this call.
									dtExportMain.Rows.Remove(ExportRowMatch)
									dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Matched", Status)
								End If
							Else
								' No row was found for these values, so this is their first entry
								' and it is recorded as Matched.
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Matched", Status)
							End If

							' Does the same lookup for the inner row against dtActualMain, so both
							' sides of a Matched pair are recorded.
							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							' Follows the same rule as the dtExportMain side: a single existing
							' row that is not Matched is replaced, and any other count appends a
							' new row.
							If DRowActual.Length = 1 Then
								Dim Change As String = DRowActual(0).ItemArray(7).ToString

								If Not String.Equals(Change, "Matched", StringComparison.InvariantCultureIgnoreCase) Then
									' This loop locates the row instance that Select returned, so
									' that the removal below targets that exact row.
									Dim ActualRowMatch As DataRow = Nothing
									For Each ActualRowM As DataRow In dtActualMain.Rows
										If ActualRowM Is DRowActual(0) Then
											ActualRowMatch = ActualRowM
											Exit For
										End If
									Next
									dtActualMain.Rows.Remove(ActualRowMatch)
									dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Matched", Status)
								End If
							Else
								' This is the first entry for the inner row's values, and it is
								' labelled Matched.
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Matched", Status)
							End If

						ElseIf String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(5).ToString, ActualRow.Item(5).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' Only column 6 differs, for example "This folder only" against "This
							' folder and subfolders". Both rows are then labelled "Modified [Apply
							' To]".
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							' A row is added only when none with these seven values exists. An
							' existing row keeps its label, whether that is Matched or the first
							' Modified label it was given. Modified labels are replaced only by
							' the Matched path above.
							If DRowExport.Length = 0 Then
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Modified [Apply To]", Status)
							End If

							' Mirrors the lookup for the inner row against dtActualMain, under the
							' same add-only-if-absent rule and with the same label.
							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							If DRowActual.Length = 0 Then
								' The inner row's values are recorded with the same label as the
								' outer row's, so the two working tables show the pair side by
								' side.
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Modified [Apply To]", Status)
							End If

						ElseIf String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(5).ToString, ActualRow.Item(5).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' Only column 5 differs, for example "Read" against "Modify". Column 5
							' is compared untrimmed, so a difference in whitespace alone also
							' counts here. Both rows get "Modified [Permissions]".
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							If DRowExport.Length = 0 Then
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Modified [Permissions]", Status)
							End If

							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							' The inner row is added only if dtActualMain has no row with the same
							' seven values.
							If DRowActual.Length = 0 Then
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Modified [Permissions]", Status)
							End If

						ElseIf String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(5).ToString, ActualRow.Item(5).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' Only column 4 differs, as with a row that is inherited on one side
							' and explicit on the other. Both rows get "Modified [Inherited]".
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							If DRowExport.Length = 0 Then
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Modified [Inherited]", Status)
							End If

							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							' This follows the same rule for the inner row: an existing row keeps
							' whatever label it already has.
							If DRowActual.Length = 0 Then
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Modified [Inherited]", Status)
							End If

						ElseIf Not String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(5).ToString, ActualRow.Item(5).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' Only column 3 differs, for example Allow on one side and Deny on the
							' other. Both rows get "Modified [Access Type]".
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							If DRowExport.Length = 0 Then
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Modified [Access Type]", Status)
							End If

							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							If DRowActual.Length = 0 Then
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Modified [Access Type]", Status)
							End If

						ElseIf String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(5).ToString, ActualRow.Item(5).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' Columns 4 and 6 differ, while columns 3 and 5 are equal. The label
							' lists Inherited before Apply To.
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							If DRowExport.Length = 0 Then
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Modified [Inherited],[Apply To]", Status)
							End If

							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							If DRowActual.Length = 0 Then
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Modified [Inherited],[Apply To]", Status)
							End If

						ElseIf Not String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(5).ToString, ActualRow.Item(5).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' Columns 3 and 5 differ, while columns 4 and 6 are equal. This label
							' lists Permissions before Access Type, unlike the column order.
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							If DRowExport.Length = 0 Then
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Modified [Permissions],[Access Type]", Status)
							End If

							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							If DRowActual.Length = 0 Then
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Modified [Permissions],[Access Type]", Status)
							End If

						ElseIf String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(5).ToString, ActualRow.Item(5).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' Columns 5 and 6 differ, while columns 3 and 4 are equal. Both rows
							' get "Modified [Permissions],[Apply To]".
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							If DRowExport.Length = 0 Then
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Modified [Permissions],[Apply To]", Status)
							End If

							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							If DRowActual.Length = 0 Then
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Modified [Permissions],[Apply To]", Status)
							End If

						ElseIf Not String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(5).ToString, ActualRow.Item(5).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' Columns 3 and 4 differ, while columns 5 and 6 are equal. Both rows
							' get "Modified [Access Type],[Inherited]".
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							If DRowExport.Length = 0 Then
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Modified [Access Type],[Inherited]", Status)
							End If

							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							If DRowActual.Length = 0 Then
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Modified [Access Type],[Inherited]", Status)
							End If

						ElseIf String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(5).ToString, ActualRow.Item(5).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' Columns 4 and 5 differ, while columns 3 and 6 are equal. Both rows
							' get "Modified [Inherited],[Permissions]".
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							If DRowExport.Length = 0 Then
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Modified [Inherited],[Permissions]", Status)
							End If

							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							If DRowActual.Length = 0 Then
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Modified [Inherited],[Permissions]", Status)
							End If

						ElseIf Not String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(5).ToString, ActualRow.Item(5).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' Columns 3 and 6 differ, while columns 4 and 5 are equal. Both rows
							' get "Modified [Access Type],[Apply To]".
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							If DRowExport.Length = 0 Then
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Modified [Access Type],[Apply To]", Status)
							End If

							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							If DRowActual.Length = 0 Then
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Modified [Access Type],[Apply To]", Status)
							End If

						ElseIf String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(5).ToString, ActualRow.Item(5).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' Columns 4, 5 and 6 differ, and only column 3 matches. The label
							' lists Permissions first, then Inherited and Apply To.
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							If DRowExport.Length = 0 Then
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Modified [Permissions],[Inherited],[Apply To]", Status)
							End If

							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							If DRowActual.Length = 0 Then
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Modified [Permissions],[Inherited],[Apply To]", Status)
							End If

						ElseIf Not String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(5).ToString, ActualRow.Item(5).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' Columns 3, 5 and 6 differ, and only column 4 matches. The label
							' lists Permissions, Access Type, then Apply To.
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							If DRowExport.Length = 0 Then
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Modified [Permissions],[Access Type],[Apply To]", Status)
							End If

							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							If DRowActual.Length = 0 Then
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Modified [Permissions],[Access Type],[Apply To]", Status)
							End If

						ElseIf Not String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(5).ToString, ActualRow.Item(5).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' Columns 3, 4 and 6 differ, and only column 5 matches. Both rows get
							' "Modified [Access Type],[Inherited],[Apply To]".
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							If DRowExport.Length = 0 Then
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Modified [Access Type],[Inherited],[Apply To]", Status)
							End If

							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							If DRowActual.Length = 0 Then
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Modified [Access Type],[Inherited],[Apply To]", Status)
							End If

						ElseIf Not String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(5).ToString, ActualRow.Item(5).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' Columns 3, 4 and 5 differ, and only column 6 matches. The label
							' lists Permissions, Access Type, then Inherited.
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							If DRowExport.Length = 0 Then
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Modified [Permissions],[Access Type],[Inherited]", Status)
							End If

							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							If DRowActual.Length = 0 Then
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Modified [Permissions],[Access Type],[Inherited]", Status)
							End If

						ElseIf Not String.Equals(ExportRow.Item(3).ToString, ActualRow.Item(3).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(4).ToString, ActualRow.Item(4).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(5).ToString, ActualRow.Item(5).ToString, StringComparison.InvariantCultureIgnoreCase) And Not String.Equals(ExportRow.Item(6).ToString, ActualRow.Item(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then

							' All four compared columns differ while the key matches. This is the
							' last combination, and its label names all four columns.
							strFindRowExportQr = "FolderPath ='" & ExportRow.Item(0).ToString.Replace("'", "''") & "' And SubFolders ='" & ExportRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ExportRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ExportRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ExportRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ExportRow.Item(5).ToString.Replace("'", "''") & "' And ApplyTo = '" & ExportRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowExport() As DataRow = dtExportMain.Select(strFindRowExportQr)
							If DRowExport.Length = 0 Then
								dtExportMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "Modified [Permissions],[Access Type],[Inherited],[Apply To]", Status)
							End If

							strFindActualRowQr = "FolderPath ='" & ActualRow.Item(0).ToString.Replace("'", "''") & "'And SubFolders ='" & ActualRow.Item(1).ToString.Replace("'", "''") & "' And UserName ='" & ActualRow.Item(2).ToString.Replace("'", "''") & "' And AccessType ='" & ActualRow.Item(3).ToString.Replace("'", "''") & "' And Inherited ='" & ActualRow.Item(4).ToString.Replace("'", "''") & "' And Permissions ='" & ActualRow.Item(5).ToString.Replace("'", "''") & " ' And ApplyTo = '" & ActualRow.Item(6).ToString.Replace("'", "''") & "'"

							Dim DRowActual() As DataRow = dtActualMain.Select(strFindActualRowQr)
							If DRowActual.Length = 0 Then
								dtActualMain.Rows.Add(ActualRow(0), ActualRow(1), ActualRow(2), ActualRow(3), ActualRow(4), ActualRow(5), ActualRow(6), "Modified [Permissions],[Access Type],[Inherited],[Apply To]", Status)
							End If
						End If
					End If
				Next

			Next
			' For each result row built from dtActual, this removes the first row in dtActual
			' whose seven columns equal it, ignoring case and without trimming. If dtActual holds
			' two identical rows, the results hold only one row for them. Only one input row is
			' removed, so the other stays behind and is added again below as a leftover.
			For Each actualFound As DataRow In dtExportMain.Rows

				For Each rowCompare As DataRow In dtActual.Rows
					If String.Equals(actualFound(0).ToString, rowCompare(0).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(actualFound(1).ToString, rowCompare(1).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(actualFound(2).ToString, rowCompare(2).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(actualFound(3).ToString, rowCompare(3).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(actualFound(4).ToString, rowCompare(4).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(actualFound(5).ToString, rowCompare(5).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(actualFound(6).ToString, rowCompare(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then
						' This removes the row from the caller's own table, so the caller sees
						' dtActual shrink after the call.
						dtActual.Rows.Remove(rowCompare)
						' AcceptChanges commits every pending change in dtActual, not only this
						' removal, including any the caller had left uncommitted.
						dtActual.AcceptChanges()
						' The inner loop is left straight after the removal, so the enumeration of
						' dtActual.Rows does not continue over a collection that has just changed.
						Exit For
					End If
				Next
			Next
			' Mirrors the pass above: for each result row built from dtExport, the first equal row
			' is removed from the caller's dtExport.
			For Each exportFound As DataRow In dtActualMain.Rows

				For Each rowCompare As DataRow In dtExport.Rows
					If String.Equals(exportFound(0).ToString, rowCompare(0).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(exportFound(1).ToString, rowCompare(1).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(exportFound(2).ToString, rowCompare(2).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(exportFound(3).ToString, rowCompare(3).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(exportFound(4).ToString, rowCompare(4).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(exportFound(5).ToString, rowCompare(5).ToString, StringComparison.InvariantCultureIgnoreCase) And String.Equals(exportFound(6).ToString, rowCompare(6).ToString, StringComparison.InvariantCultureIgnoreCase) Then
						dtExport.Rows.Remove(rowCompare)
						dtExport.AcceptChanges()
						Exit For
					End If
				Next
			Next
			' Rows still in dtActual never had a result row that matched them, because no
			' key-matched partner recorded them. They are added with an empty ChangeType and this
			' call's Status.
			If dtActual.Rows.Count > 0 Then
				For Each OriginalRow As DataRow In dtActual.Rows
					dtExportMain.Rows.Add(OriginalRow(0), OriginalRow(1), OriginalRow(2), OriginalRow(3), OriginalRow(4), OriginalRow(5), OriginalRow(6), "", Status)
				Next

			End If
			' Leftover dtExport rows go into dtActualMain in the same way, with an empty label.
			If dtExport.Rows.Count > 0 Then
				For Each ExportRow As DataRow In dtExport.Rows
					dtActualMain.Rows.Add(ExportRow(0), ExportRow(1), ExportRow(2), ExportRow(3), ExportRow(4), ExportRow(5), ExportRow(6), "", Status)
				Next

			End If
			' The empty filter selects every row, and the sort string orders them by UserName in
			' ascending order.
			Dim drc() As DataRow = dtExportMain.Select("", "UserName ASC")
			' CopyToDataTable throws when given no rows, so an empty selection takes an
			' empty copy of the table's layout instead.
			Dim actualMatchedFolder As DataTable = If(drc.Length > 0, drc.CopyToDataTable(), dtExportMain.Clone())

			' Each sorted row is passed on with "(B)" appended directly to its folder path, so
			' "D:\Share" becomes "D:\Share(B)". Columns 1 to 8 follow in order, then the counter
			' and False.
			For RowA As Integer = 0 To drc.Length - 1
				StoreComparisonFolderSecurityByPath(mstrPermissionTable, drc(RowA)(0) & "(B)", drc(RowA)(1), drc(RowA)(2), drc(RowA)(3), drc(RowA)(4), drc(RowA)(5), drc(RowA)(6), drc(RowA)(7), drc(RowA)(8), intCompareCount, False)
			Next
			' Selects all rows of dtActualMain, ordered by UserName in ascending order, exactly as
			' for dtExportMain.
			Dim drc1() As DataRow = dtActualMain.Select("", "UserName ASC")
			Dim exportMatchedFolder As DataTable = drc1.CopyToDataTable()

			For RowB As Integer = 0 To drc1.Length - 1
				' Rows from dtActualMain are passed on with "(C)" appended to the path, so they
				' are stored apart from the "(B)" rows of the same folder.
				StoreComparisonFolderSecurityByPath(mstrPermissionTable, drc1(RowB)(0) & "(C)", drc1(RowB)(1), drc1(RowB)(2), drc1(RowB)(3), drc1(RowB)(4), drc1(RowB)(5), drc1(RowB)(6), drc1(RowB)(7), drc1(RowB)(8), intCompareCount, False)
			Next
		Catch ex As Exception
			' The error is logged under this method's name and is not passed to the caller. By
			' this point the input tables may already have lost some rows, and some results may
			' already have been stored.
			WriteToLog(Err.Number, ex.Message, "Built-in Reports", "CompareExportAndSharedFolderDataTables")
		Finally
			' These clears run whether or not an error occurred. They happen after all rows have
			' been handed to StoreComparisonFolderSecurityByPath.
			dtExportMain.Rows.Clear()
			dtActualMain.Rows.Clear()
			' The shared tables dtTable_M and dtTable_D are emptied at the end of every
			' comparison, regardless of its outcome.
			dtTable_M.Clear()
			dtTable_D.Clear()
		End Try

	End Sub
End Class
