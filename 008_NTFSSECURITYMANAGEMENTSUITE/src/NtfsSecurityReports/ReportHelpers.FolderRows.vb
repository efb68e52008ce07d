Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Adds a row to a wizard's folder grid: the folder, its include-subfolders flag, "All", the blue
    ''' "Edit..." and "Remove" links, and the domain in the row's Tag. The wizards run it through
    ''' Invoke when the grid belongs to another thread.
    ''' </summary>
    Public Sub AddFolderOptionsRow(ByVal objGrid As DataGridView, ByVal strFolder As String, ByVal blnIncludeSubFolders As Boolean, ByVal strTag As String)
        Dim intRow As Integer = objGrid.Rows.Add()
        objGrid.Rows(intRow).Cells(0).Value = strFolder
        objGrid.Rows(intRow).Cells(1).Value = blnIncludeSubFolders
        objGrid.Rows(intRow).Cells(2).Value = "All"
        objGrid.Rows(intRow).Cells(3).Value = "Edit..."
        objGrid.Rows(intRow).Cells(4).Value = "Remove"
        objGrid.Rows(intRow).Cells(3).Style.ForeColor = Color.Blue
        objGrid.Rows(intRow).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
        objGrid.Rows(intRow).Cells(4).Style.ForeColor = Color.Blue
        objGrid.Rows(intRow).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
        objGrid.Rows(intRow).Tag = strTag
    End Sub

End Module
End Namespace
