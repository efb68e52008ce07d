' Shows a summary of a permission or audit search in two views: the flxHosts grid and the
' SummaryTextBox rich text box. Each grid loader first calls LoadControlArray to set the column
' count and the tab-separated headers. It then appends one row per database record or dictionary
' entry, and LockWindowUpdate suspends redraw while database rows are added. Each summary loader
' clears SummaryTextBox and appends bold section titles and normal "-->" lines through
' ReportHelpers.MakeBold and MakeNormal. The search's choices come from the database by search
' name, or from in-memory selection objects in LoadNewSearchSummary. When a scan profile row is
' shown, its last cell is styled like a link, and clicking that column previews the profile named
' in the row's first cell.
Namespace NtfsSecurityReports
Friend Class SearchSettingsForm
    Inherits System.Windows.Forms.Form
    '-------------------------------------------------------------------------------
    ' This form will Display the Summary of search
    '-------------------------------------------------------------------------------

    Const cstrModuleName As String = "NTFSSecurityManagementSuite-Main-frmSearchSettings"


    ''' <summary>
    ''' Column count that matches the two-part, tab-separated headers. Both the host/domain grid and
    ''' the applied scan profile grid pass it to LoadControlArray.
    ''' </summary>
    Const mlngFullFieldColsCount As Short = 2
    Const mintMinCellsPerRowForScanProfile As Short = 250


    ''' <summary>
    ''' LoadControlArray splits this header on the tab character, giving two headers: "Domain Name"
    ''' for column 0 and "Server Name" for column 1. It is also LoadControlArray's default header.
    ''' </summary>
    Private Const cstrFullFieldHeader_Hosts_Domains As String = "Domain Name" & vbTab & "Server Name"


    Public gstrReportTitle As String
    Public gstrReportID As String
    Public gstrTaskName As String
    Public gTaskType As ReportHelpers.TaskKind
    Public gblnIsForSchdule As Boolean
    Private LoadPASettings As Boolean
    Private ScanProgId As Boolean
    Public gCurrentAction As NTFSSecurityManagementSuiteCommon.SearchInfo.PowerExportActionEnum

    '===============================================================================
    ' Declare varibles here
    '===============================================================================
    Private mvarControlCol As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
    ''' <summary>
    ''' Not read or written by any method shown here.
    ''' </summary>
    Private mlngRowSelected As Integer


    Const conMaxRows As Short = 1750


    ''' <summary>
    ''' Index of the grid column whose clicks open a scan profile preview. Only LoadScanProfileList
    ''' sets it, to the last column, so until that runs it keeps its default of 0.
    ''' </summary>
    Dim mintHSReportCol As Short


#Region "Private Methods"
    ''' <summary>
    ''' Styles one cell blue and underlined so it looks like a hyperlink. It only acts when the
    ''' given indexes are at or past the last row and the last column; any other cell is left
    ''' unchanged.
    ''' </summary>
    Private Sub DisplayOnBottomOfScrollBar(ByVal pintRowIndex As Short, ByVal pintColIndex As Short)

        'exit if required
        If flxHosts.RowCount - 1 <= pintRowIndex Then
            ' Both checks use "<=", so indexes equal to the last row and last column qualify. That
            ' is how LoadScanProfileList calls it.
            If flxHosts.ColumnCount - 1 <= pintColIndex Then
                Dim PintactionsCol As Short
                PintactionsCol = flxHosts.ColumnCount - 1

                flxHosts.Rows(pintRowIndex).Cells(pintColIndex).Style.ForeColor = Color.Blue
                ' The underline is built from Control.DefaultFont, so the link cell keeps the
                ' default face and size rather than any font set on the grid.
                flxHosts.Rows(pintRowIndex).Cells(pintColIndex).Style.Font = New Font(Control.DefaultFont, FontStyle.Underline)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Asks ReportHelpers.GetReportHostInputOption which kind of host input the report uses, then
    ''' shapes the grid to match. Return code 0 gives the empty two-column Domain/Server grid. Code
    ''' 1 shows the applied scan profile row. Any other code leaves the grid untouched.
    ''' </summary>
    Private Sub GetHostListFromDB(ByRef pstrServerName As String, ByRef pstrProviderName As String, ByRef pblnGetHostList As Boolean, ByRef pstrDatabase As String, ByRef pblnQueryJustCount As Boolean)
        Dim lngReturnCode As Short
        Dim objHosts As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum
        Dim strReportHosts As String = ""

        ' When a full host list is requested, the provider name is passed as Nothing. Otherwise
        ' the caller's provider is passed on.
        If pblnGetHostList Then
            lngReturnCode = ReportHelpers.GetReportHostInputOption(pstrDatabase, Nothing, pblnGetHostList, strReportHosts, objHosts)
        Else
            lngReturnCode = ReportHelpers.GetReportHostInputOption(pstrDatabase, pstrProviderName, pblnGetHostList, strReportHosts, objHosts)
        End If

        If lngReturnCode = 0 Then
            ' Only the headers are set on this path; no host rows are added here.
            LoadControlArray(True, cstrFullFieldHeader_Hosts_Domains, mlngFullFieldColsCount)
        ElseIf lngReturnCode = 1 Then
            LoadScanProfileList(pstrDatabase, strReportHosts, objHosts)
        End If
    End Sub
    ''' <summary>
    ''' Shows the applied scan profile as a two-column grid. The profile text goes in the first cell
    ''' of a new row, and a "Click here to preview" cell goes in the second, styled as a link. It
    ''' also records that second column as the click target for flxHosts_CellContentClick.
    ''' </summary>
    Private Sub LoadScanProfileList(ByRef pstrDatabase As String, ByRef pstrReportHosts As String, ByRef pobjHosts As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum)

        ' Any error jumps to ErrHandler, which only writes a log entry. A failure part-way can
        ' therefore leave the grid with headers but no row, or a row without link styling.
        On Error GoTo ErrHandler

        LoadControlArray(True, "Applied Scan Profile" & vbTab & "Servers/Domains", mlngFullFieldColsCount)


        mvarControlCol = Nothing
        ' The row count grows by one, so the profile row goes after any rows already in the grid
        ' rather than replacing them.
        flxHosts.RowCount = flxHosts.RowCount + 1
        flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = pstrReportHosts
        flxHosts.Rows(flxHosts.RowCount - 1).Cells(1).Value = "Click here to preview"
        ' The new row is the last row and the target column is the last column, so
        ' DisplayOnBottomOfScrollBar's guard passes and the link styling is applied.
        DisplayOnBottomOfScrollBar(flxHosts.RowCount - 1, flxHosts.ColumnCount - 1)

        ' The last column (index 1 with two columns) becomes the column whose clicks trigger a
        ' preview.
        mintHSReportCol = flxHosts.ColumnCount - 1


        Exit Sub

ErrHandler:
        ' Logs the VB error number and description under this module's name, then returns normally
        ' to the caller.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, cstrModuleName, "LoadAppliedScanProfileForReport")
    End Sub

#End Region


    Private Sub OnCloseClick(sender As Object, e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub


    '===============================================================================
    ' Subroutine:   Form_Activated
    '===============================================================================
    Private Sub SearchSettingsForm_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' Puts the default cursor back once the form is active, in case a caller set a wait cursor
        ' while loading data.
        Cursor.Current = Cursors.Default
    End Sub

    '===============================================================================
    ' Subroutine:   Form_Load
    '===============================================================================
    Private Sub SearchSettingsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load



    End Sub

    ' Subroutine:   LoadControlArray
    ' Action   :    Loads the summary information box based on the report selected
    '**************************************************************************************************
    Private Sub LoadControlArray(ByRef pblnLoadControls As Boolean,
    Optional ByRef pstrFullFieldHeader As String = cstrFullFieldHeader_Hosts_Domains,
    Optional ByRef plngMaxColCount As Short = mlngFullFieldColsCount)
        ' Holds the header captions, one per column, split from the tab-separated header string.
        Dim varItems As String()
        Dim lngColIndex As Short

        With flxHosts

            ' The column count is set before headers are written, so each header index has a
            ' column. The header string must not have more tab-separated parts than
            ' plngMaxColCount.
            .ColumnCount = plngMaxColCount

            ' When False, only the column count changes; cell wrapping and header text are left as
            ' they were.
            If pblnLoadControls Then


                ' Wrapping lets long values, such as folder paths or scan profile text, show on
                ' several lines within a cell instead of being cut off.
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True


                ' Example: "Folder Path" & vbTab & "Include sub-folders" & vbTab & "Folder level"
                ' splits into three captions. They fill columns 0, 1 and 2 when the column count
                ' is 3.
                varItems = pstrFullFieldHeader.Split(vbTab)
                For lngColIndex = 0 To varItems.GetLength(0) - 1
                    .Columns(lngColIndex).HeaderText = varItems(lngColIndex)
                Next
                varItems = Nothing
            End If
        End With
    End Sub


    ''' <summary>
    ''' Fills a one-column "Account Name" grid from tblAccountsList, one row per record that matches
    ''' the report. If the connection or the recordset cannot be opened, only the header is shown.
    ''' </summary>
    Private Sub LoadScanProfile(ByRef pstrProviderName As String, ByRef pstrReportName As String, ByRef pstrReportID As String)

        Dim rsLocal As Object
        Dim cnLocal As Object
        Dim strSQL As String

        Call LoadControlArray(True, "Account Name", 1)


        ' Suspends window redraw while rows are added one by one. The matching LockWindowUpdate(0)
        ' at the end releases it.
        ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32)


        ' A non-empty trimmed name gives a non-zero length, which counts as True. The query then
        ' filters on both TaskName and ReportID; a blank name filters on ReportID alone.
        If Len(Trim(pstrReportName)) Then
            strSQL = "Select [Account Name] from [tblAccountsList] " & "where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(pstrReportName) & " And [ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(pstrReportID)
        Else
            strSQL = "Select [Account Name] from [tblAccountsList] " & "where [ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(pstrReportID)
        End If

        cnLocal = CreateObject("ADODB.Connection")

        If ReportHelpers.OpenConnection(cnLocal, pstrProviderName) Then
            rsLocal = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenRecordSet(rsLocal, strSQL, cnLocal, ReportHelpers.CursorTypes.adOpenDynamic, ReportHelpers.LockTypes.adLockPessimistic) Then

                ' Walks the recordset to EOF. Each record appends a new row at the bottom, so
                ' existing rows stay.
                Do While rsLocal.EOF = False

                    flxHosts.RowCount = flxHosts.RowCount + 1
                    flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = rsLocal("Account Name").Value

                    rsLocal.MoveNext()
                Loop

                ReportHelpers.CloseRecordset(rsLocal, True)

            End If

            ' The connection is closed only when it was opened. The recordset is closed inside the
            ' inner block for the same reason.
            ReportHelpers.CloseConnection(cnLocal)

        End If

        ReportHelpers.LockWindowUpdate(0)
    End Sub
    ''' <summary>
    ''' Fills a three-column grid from tblSharedFoldersList: folder path, the include-sub-folders
    ''' value, and a derived folder-level column. As in LoadScanProfile, the grid only gets headers
    ''' when the database cannot be opened.
    ''' </summary>
    Private Sub LoadSharedFolders(ByRef pstrProviderName As String, ByRef pstrReportName As String, ByRef pstrReportID As String)

        Dim rsLocal As Object
        Dim cnLocal As Object
        Dim strSQL As String

        Call LoadControlArray(True, "Folder Path" & vbTab & "Include sub-folders" & vbTab & "Folder level", 3)


        ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32)


        ' Same report filter as LoadScanProfile: TaskName is added only when the trimmed report
        ' name is not empty.
        If Len(Trim(pstrReportName)) Then
            strSQL = "Select [Folder Path],[Folder Level], [Include subFolders] from [tblSharedFoldersList] " & "where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(pstrReportName) & " And [ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(pstrReportID)
        Else
            strSQL = "Select [Folder Path],[Folder Level], [Include subFolders] from [tblSharedFoldersList] " & "where [ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(pstrReportID)
        End If

        cnLocal = CreateObject("ADODB.Connection")

        If ReportHelpers.OpenConnection(cnLocal, pstrProviderName) Then
            rsLocal = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenRecordSet(rsLocal, strSQL, cnLocal, ReportHelpers.CursorTypes.adOpenDynamic, ReportHelpers.LockTypes.adLockPessimistic) Then

                Do While rsLocal.EOF = False

                    flxHosts.RowCount = flxHosts.RowCount + 1
                    flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = rsLocal("Folder Path").Value
                    ' Column 1 shows the stored Include subFolders value as it is. Field names are
                    ' matched here in a different letter case from the SELECT list.
                    flxHosts.Rows(flxHosts.RowCount - 1).Cells(1).Value = rsLocal("Include subfolders").Value
                    ' Column 2 is derived. With sub-folders included, a non-zero level is shown as
                    ' the level itself (stored 2 shows 2), and level 0 shows "All". Without
                    ' sub-folders it shows "Not Applicable", whatever the level.
                    If rsLocal("Include Subfolders").Value = True Then
                        If rsLocal("Folder Level").Value <> 0 Then
                            flxHosts.Rows(flxHosts.RowCount - 1).Cells(2).Value = rsLocal("Folder Level").Value
                        Else
                            flxHosts.Rows(flxHosts.RowCount - 1).Cells(2).Value = "All"
                        End If
                    Else

                        flxHosts.Rows(flxHosts.RowCount - 1).Cells(2).Value = "Not Applicable"
                    End If

                    rsLocal.MoveNext()
                Loop

                ReportHelpers.CloseRecordset(rsLocal, True)

            End If

            ReportHelpers.CloseConnection(cnLocal)

        End If


        ' Releases the redraw lock taken at the start, whether or not any rows were read.
        ReportHelpers.LockWindowUpdate(0)
    End Sub

    '===============================================================================
    ' Function     :    flxHosts_CellContentClick
    ' Purpose      :    Previews the scan profile of the clicked row
    ' Parameters   :    Object (Sender), DataGridViewCellEventArgs(Original Parameters)
    '===============================================================================

    Private Sub flxHosts_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles flxHosts.CellContentClick
        ' Every error in this handler is ignored, so a failed preview does nothing visible.
        On Error Resume Next

        ' Row index -1 is the column header row. Clicks there never trigger a preview.
        If e.RowIndex = -1 Then
            Exit Sub
        End If

        If e.RowIndex > -1 Then


            ' Only the column recorded in mintHSReportCol opens a preview. The profile name is
            ' read from the current row's first cell, which LoadScanProfileList filled with the
            ' scan profile text.
            If e.ColumnIndex = mintHSReportCol Then
                Dim ScanProfileName As String

                ScanProfileName = Trim(flxHosts.CurrentRow.Cells(0).Value)
                ReportHelpers.PreviewScanProfile(ScanProfileName)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Shows any key/value pairs as a two-column Properties/Value grid. Each dictionary entry
    ''' becomes one appended row, in the order the dictionary enumerates its keys.
    ''' </summary>
    Public Sub SetDataSource(ByVal Items As Collections.Generic.Dictionary(Of String, String))
        ' Any exception, such as Items being Nothing, is caught and dropped. The grid keeps
        ' whatever headers and rows were added before the failure.
        Try
            Call LoadControlArray(True, "Properties" & vbTab & "Value", 2)

            Dim strItemsKey As String
            Dim strItemsValue As String
            For Each strItemsKey In Items.Keys
                strItemsValue = String.Empty
                ' The key comes from Items.Keys, so the lookup finds it. The value written is the
                ' dictionary's value for that key.
                Items.TryGetValue(strItemsKey, strItemsValue)
                flxHosts.RowCount = flxHosts.RowCount + 1
                flxHosts.Rows(flxHosts.RowCount - 1).Cells(0).Value = strItemsKey
                flxHosts.Rows(flxHosts.RowCount - 1).Cells(1).Value = strItemsValue
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the text summary of a saved manager search, read by name through the ReportHelpers
    ''' "Manager" queries. The sections appear in a fixed order: search name, shares/folders/files,
    ''' access control types, basic permissions, advanced permissions, and security principals. The
    ''' basic and advanced sections appear only when they have entries.
    ''' </summary>
    Public Sub LoadManagerSearchSummary(ByVal strReportName As String)

        Dim vntchildAccountsList As Generic.List(Of String)
        Dim vntFolderList As New Generic.List(Of String)
        Dim vntAccList As New Generic.List(Of String)
        Dim ExactAccountFlag As Boolean = False
        Dim ExactAccountlist As New Generic.List(Of String)
        Dim AdvancedAccessList As New Generic.List(Of String)
        Dim BasicAccessList As New Generic.List(Of String)
        Dim SelectedACECHkList As New Generic.List(Of String)
        Dim strhostName As String = String.Empty
        Dim intRetention As Integer = 0
        Try

            ' The box is cleared first, so each call replaces the previous summary instead of
            ' adding to it.
            SummaryTextBox.Clear()
            'Will show search name information over here
            ReportHelpers.MakeBold("Search Name:" & Space(1) & strReportName & vbNewLine, SummaryTextBox)
            ' The folder list is fetched before the blank separator and the section title are
            ' written, and it is printed just below them.
            ReportHelpers.GetManagerSavedSearchShareFolderList(strReportName, vntFolderList)


            ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)

            ReportHelpers.MakeBold("Selected shares/folders/files:" & vbNewLine, SummaryTextBox)

            For Each vntAcc In vntFolderList
                ReportHelpers.MakeNormal("-->" & Space(1) & vntAcc & vbNewLine, SummaryTextBox)
            Next
            ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)

            ReportHelpers.MakeBold("Access Control Type:" & vbNewLine, SummaryTextBox)
            ReportHelpers.GetManagerSelectedAceList(strReportName, SelectedACECHkList)
            For Each vntAcc In SelectedACECHkList
                ReportHelpers.MakeNormal("-->" & Space(1) & vntAcc & vbNewLine, SummaryTextBox)
            Next

            ReportHelpers.GetManagerSelectedBasicPermissions(strReportName, BasicAccessList)
            If BasicAccessList.Count > 0 Then
                ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)

                ReportHelpers.MakeBold("Basic Permissions:" & vbNewLine, SummaryTextBox)
                For Each vntAcc In BasicAccessList
                    ReportHelpers.MakeNormal("-->" & Space(1) & vntAcc & vbNewLine, SummaryTextBox)
                Next
            End If


            ReportHelpers.GetManagerSelectedAdvancedPermissions(strReportName, AdvancedAccessList)
            Dim commonPerm As New Generic.List(Of String)
            ' The common permissions are always fetched, but they are printed only inside the
            ' advanced permissions block. When the advanced list is empty they are not shown.
            ReportHelpers.GetManagerSelectedCommonPermissions(strReportName, commonPerm)
            If AdvancedAccessList.Count > 0 Then
                ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)
                ReportHelpers.MakeBold("Advanced Permissions:" & vbNewLine, SummaryTextBox)
                For Each vntAcc In AdvancedAccessList
                    ReportHelpers.MakeNormal("-->" & Space(1) & vntAcc & vbNewLine, SummaryTextBox)
                Next

                For Each vntACC In commonPerm
                    ReportHelpers.MakeNormal("-->" & Space(1) & vntACC & vbNewLine, SummaryTextBox)
                Next
            End If

            ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)
            ReportHelpers.MakeBold("Selected Security Principals:" & vbNewLine, SummaryTextBox)
            ' Called only for its ByRef outputs. ExactAccountFlag decides the principals section,
            ' and the report type is passed as the literal "DACL".
            ReportHelpers.GetManagerReportDetails(strReportName, ExactAccountFlag, intRetention, strhostName, Nothing, True, True, True, "DACL", Nothing)
            ' False lists each selected account. True prints a single line saying all principals
            ' on the ACE list are covered.
            If ExactAccountFlag = False Then
                vntchildAccountsList = ReportHelpers.GetManagerSelectedAccountsForSearch(strReportName)
                For Each vntACC In vntchildAccountsList
                    ReportHelpers.MakeNormal(Space(1) & vntACC & vbNewLine, SummaryTextBox)
                Next
            Else
                ReportHelpers.MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbNewLine, SummaryTextBox)
            End If

        Catch ex As Exception
            ' Any failure stops the summary where it was, keeps the text already written, and logs
            ' under "LoadManagerSearchSummary".
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, cstrModuleName, "LoadManagerSearchSummary")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the text summary of a saved search, read by name from the database. The report type
    ''' from GetReportDetails decides the type caption, which table the access control types come
    ''' from, the advanced permissions title, and how the security principals section is worked out.
    ''' </summary>
    Public Sub LoadSearchSummary(ByVal strReportName As String)

        Dim vntchildAccountsList As Generic.List(Of String)
        Dim vntFolderList As New Generic.List(Of String)
        Dim vntAccList As New Generic.List(Of String)
        Dim ExactAccountFlag As Boolean = False
        Dim ExactAccountlist As New Generic.List(Of String)
        Dim AdvancedAccessList As New Generic.List(Of String)
        Dim BasicAccessList As New Generic.List(Of String)
        Dim SelectedACECHkList As New Generic.List(Of String)
        Dim strhostName As String = String.Empty
        Dim intRetention As Integer = 0
        Dim strReportType As String = String.Empty
        Dim strTableName As String = String.Empty
        Dim strReportTypeTemp As String = String.Empty
        Try

            SummaryTextBox.Clear()
            'Will show search name information over here
            ReportHelpers.MakeBold("Search Name:" & Space(1) & strReportName & vbNewLine, SummaryTextBox)

            ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)

            ' Fills ExactAccountFlag and strReportTypeTemp through ByRef arguments. Everything
            ' below branches on those two values.
            ReportHelpers.GetReportDetails(strReportName, ExactAccountFlag, intRetention, strhostName, Nothing, True, True, True, strReportTypeTemp, strTableName, Nothing)

            ' The stored code maps to a caption: "DACL" becomes "Permissions (DACL)", "SACL"
            ' becomes "Auditing (SACL)", and "ACL" becomes "Exceptions (DACL)". Any other code
            ' prints no Report Type line.
            If strReportTypeTemp = "DACL" Then
                ReportHelpers.MakeBold("Report Type:" & Space(1) & "Permissions (DACL)" & vbNewLine, SummaryTextBox)
            ElseIf strReportTypeTemp = "SACL" Then
                ReportHelpers.MakeBold("Report Type:" & Space(1) & "Auditing (SACL)" & vbNewLine, SummaryTextBox)
            ElseIf strReportTypeTemp = "ACL" Then
                ReportHelpers.MakeBold("Report Type:" & Space(1) & "Exceptions (DACL)" & vbNewLine, SummaryTextBox)
            End If

            ReportHelpers.GetSavedSearchShareFolderList(strReportName, vntFolderList)


            ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)

            ReportHelpers.MakeBold("Selected shares/folders/files:" & vbNewLine, SummaryTextBox)

            For Each vntAcc In vntFolderList
                ReportHelpers.MakeNormal("-->" & Space(1) & vntAcc & vbNewLine, SummaryTextBox)
            Next
            ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)

            ReportHelpers.MakeBold("Access Control Type:" & vbNewLine, SummaryTextBox)
            ' DACL and ACL read access control types from tblSelectedAceTypes, and SACL reads them
            ' from tblSelectedAuditTypes. Any other code leaves the table name as an empty string.
            If strReportTypeTemp = "DACL" Then
                strReportType = "tblSelectedAceTypes"
            ElseIf strReportTypeTemp = "SACL" Then
                strReportType = "tblSelectedAuditTypes"
            ElseIf strReportTypeTemp = "ACL" Then
                strReportType = "tblSelectedAceTypes"
            End If
            ReportHelpers.GetSelectedAceList(strReportType, strReportName, SelectedACECHkList)
            For Each vntAcc In SelectedACECHkList
                ReportHelpers.MakeNormal("-->" & Space(1) & vntAcc & vbNewLine, SummaryTextBox)
            Next


            ReportHelpers.GetSelectedBasicPermissions(strReportName, BasicAccessList)
            If BasicAccessList.Count > 0 Then
                ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)

                ReportHelpers.MakeBold("Basic Permissions:" & vbNewLine, SummaryTextBox)
                For Each vntAcc In BasicAccessList
                    ReportHelpers.MakeNormal("-->" & Space(1) & vntAcc & vbNewLine, SummaryTextBox)
                Next
            End If


            ReportHelpers.GetSelectedAdvancedPermissions(strReportName, AdvancedAccessList)
            Dim commonPerm As New Generic.List(Of String)
            ' As in the manager summary, the common permissions are shown only when the advanced
            ' list has at least one entry.
            ReportHelpers.GetSelectedCommonPermissions(strReportName, commonPerm)
            If AdvancedAccessList.Count > 0 Then
                ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)
                ' The title follows the report type. SACL searches say "Permissions:", DACL and
                ' ACL say "Advanced Permissions:", and other codes print the entries with no
                ' title.
                If strReportTypeTemp = "DACL" Then
                    ReportHelpers.MakeBold("Advanced Permissions:" & vbNewLine, SummaryTextBox)
                ElseIf strReportTypeTemp = "SACL" Then
                    ReportHelpers.MakeBold("Permissions:" & vbNewLine, SummaryTextBox)
                ElseIf strReportTypeTemp = "ACL" Then
                    ReportHelpers.MakeBold("Advanced Permissions:" & vbNewLine, SummaryTextBox)
                End If
                For Each vntAcc In AdvancedAccessList
                    ReportHelpers.MakeNormal("-->" & Space(1) & vntAcc & vbNewLine, SummaryTextBox)
                Next
                For Each vntACC In commonPerm
                    ReportHelpers.MakeNormal("-->" & Space(1) & vntACC & vbNewLine, SummaryTextBox)
                Next
            End If

            Dim AccessType As String = String.Empty
            Dim OnlyUesr As String = String.Empty
            Dim SelectSPAcc As String = String.Empty
            Dim onlyGroup As String = String.Empty
            Dim SPGroupAcc As String = String.Empty
            Dim ExactSPAcc As String = String.Empty
            Dim SPNotExactAcc As String = String.Empty
            Dim SPShowExactAcc As String = String.Empty
            ' The arguments are matched by position. AccessType receives the All Account column,
            ' OnlyUesr receives Account Type, and SelectSPAcc receives Select Account. SPGroupAcc
            ' receives User Account, and onlyGroup receives Group Account. The method also writes
            ' the ReportID column back into ReportHelpers.REPORT_ID.
            GetSelectedExactAccountlist(strReportName, AccessType, OnlyUesr, SelectSPAcc, SPGroupAcc, onlyGroup, ExactSPAcc, SPNotExactAcc, SPShowExactAcc, ReportHelpers.REPORT_ID)

            ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)
            ReportHelpers.MakeBold("Selected Security Principals:" & vbNewLine, SummaryTextBox)
            ' For ACL searches this branch is empty, and the principals are written by the ACL
            ' block after it.
            If strReportTypeTemp = "ACL" Then


            Else
                ' When the flag is False and neither SPGroupAcc nor onlyGroup is "Y", the selected
                ' accounts are listed. If that list is empty, the all-principals line follows. If
                ' either flag is "Y", the listing is skipped; with OnlyUesr also "Y", only "User
                ' Accounts" and/or "Group Accounts" lines appear.
                If ExactAccountFlag = False Then
                    If SPGroupAcc <> "Y" And onlyGroup <> "Y" Then
                        vntchildAccountsList = ReportHelpers.GetSelectedAccountsForSearch(strReportName)

                        ' The returned list replaces the empty starting list, so the Count check
                        ' below sees how many accounts were actually listed.
                        vntAccList = vntchildAccountsList
                        For Each vntACC In vntchildAccountsList
                            ReportHelpers.MakeNormal(Space(1) & vntACC & vbNewLine, SummaryTextBox)
                        Next
                    End If
                    If OnlyUesr = "Y" Then

                        If SPGroupAcc = "Y" Then
                            ReportHelpers.MakeNormal(Space(1) & "User Accounts" & vbNewLine, SummaryTextBox)
                        End If
                        If onlyGroup = "Y" Then
                            ReportHelpers.MakeNormal(Space(1) & "Group Accounts" & vbNewLine, SummaryTextBox)
                        End If
                    End If

                    If SPGroupAcc <> "Y" And onlyGroup <> "Y" Then
                        If vntAccList.Count <= 0 Then

                            'But all security principals
                            ReportHelpers.MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbNewLine, SummaryTextBox)
                        End If
                    End If
                Else
                    'But all security principals
                    ReportHelpers.MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbNewLine, SummaryTextBox)
                End If
            End If

            ' ACL principals. An AccessType of "Y" prints the all-principals line. A SelectSPAcc
            ' of "Y" lists the accounts, and both can appear.
            If strReportTypeTemp = "ACL" Then

                If AccessType = "Y" Then
                    'But all security principals
                    ReportHelpers.MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbNewLine, SummaryTextBox)
                End If
                If SelectSPAcc = "Y" Then

                    vntchildAccountsList = ReportHelpers.GetSelectedAccountsForSearch(strReportName)

                    vntAccList = vntchildAccountsList
                    For Each vntACC In vntchildAccountsList
                        ReportHelpers.MakeNormal(Space(1) & vntACC & vbNewLine, SummaryTextBox)
                    Next
                End If
                ' vntAccList is filled only when SelectSPAcc is "Y" and is otherwise still empty
                ' here. With AccessType "Y" the all-principals line was already written above.
                If AccessType <> "Y" And vntAccList.Count <= 0 Then

                    'But all security principals
                    ReportHelpers.MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbNewLine, SummaryTextBox)
                End If
            End If

        Catch ex As Exception
            ' Logs under "LoadSearchSummary" and keeps the text written before the failure.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, cstrModuleName, "LoadSearchSummary")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the summary from in-memory selection objects rather than the database.
    ''' mobjReportSeleInfo supplies everything for permission reports. AsaclInfo supplies
    ''' principals, shares and access types for audit reports and may be Nothing. The sections are
    ''' report type, principals, shares, access control types, basic and advanced permissions, and
    ''' the include-files flag.
    ''' </summary>
    Public Sub LoadNewSearchSummary(ByVal mobjReportSeleInfo As NTFSSECURITYMANAGEMENTSUITE.BuiltinReportSelectionInfo, ByVal AsaclInfo As NTFSSecurityManagementSuiteCommon.AuditInfoSelection)

        Try
            Dim FirstRun As Boolean = False
            Dim strLastFolderPath As String = String.Empty
            SummaryTextBox.Clear()
            'Will show search name information over here
            ReportHelpers.MakeBold("Report Name:" & Space(1) & mobjReportSeleInfo.SearchReportName & vbNewLine, SummaryTextBox)

            ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)

            ' Permission reports are split by NotExact: False gives "Permissions (DACL)" and True
            ' gives "Exceptions (DACL)". The audit check runs only when the first test fails.
            If mobjReportSeleInfo.IspermissionReport = True And mobjReportSeleInfo.NotExact = False Then
                ReportHelpers.MakeBold("Report Type:" & Space(1) & "Permissions (DACL)" & vbNewLine, SummaryTextBox)
                ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)
            ElseIf mobjReportSeleInfo.IsAuditReport Then
                ReportHelpers.MakeBold("Report Type:" & Space(1) & "Auditing (SACL)" & vbNewLine, SummaryTextBox)
                ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)
            End If
            If mobjReportSeleInfo.IspermissionReport = True And mobjReportSeleInfo.NotExact = True Then
                ReportHelpers.MakeBold("Report Type:" & Space(1) & "Exceptions (DACL)" & vbNewLine, SummaryTextBox)
                ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)
            End If

            ReportHelpers.MakeBold("Selected Security Principals:" & vbNewLine, SummaryTextBox)
            ' For non-audit reports, ACLAllAccount takes priority, and AccountType is used only
            ' when ACLAllAccount is False. The ACLSelectAccount branch writes nothing; listing the
            ' accounts is handled by the check after this chain.
            If mobjReportSeleInfo.IsAuditReport = False Then
                If mobjReportSeleInfo.ACLAllAccount = True Then
                    'Then show all security principals
                    ReportHelpers.MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbNewLine, SummaryTextBox)
                ElseIf mobjReportSeleInfo.AccountType = True Then
                    If mobjReportSeleInfo.OnlyUsers = True Then
                        ReportHelpers.MakeNormal(Space(1) & "User Accounts" & vbNewLine, SummaryTextBox)
                    End If
                    If mobjReportSeleInfo.OnlyGroup = True Then
                        ReportHelpers.MakeNormal(Space(1) & "Group Accounts" & vbNewLine, SummaryTextBox)
                    End If
                ElseIf mobjReportSeleInfo.ACLSelectAccount = True Then
                End If

                ' Accounts are listed only when neither the users-only nor the groups-only option
                ' is set. Example: OnlyUsers True prints "User Accounts" above and skips the list.
                If mobjReportSeleInfo.OnlyUsers = False And mobjReportSeleInfo.OnlyGroup = False Then

                    If mobjReportSeleInfo.SelectedAccounts.Count > 0 Then
                        For Each strsingleACL As String In mobjReportSeleInfo.SelectedAccounts
                            ' The prompt text stored among the selected accounts is skipped, so
                            ' only real account names are printed.
                            If strsingleACL <> "Click here to add user or group accounts" Then
                                ReportHelpers.MakeNormal(Space(1) & strsingleACL & vbNewLine, SummaryTextBox)
                            End If
                        Next
                    End If
                End If
            Else
                ' Audit reports take principals from AsaclInfo.UserList. An empty list, or no
                ' AsaclInfo at all, prints the all-principals line.
                If Not (AsaclInfo Is Nothing) Then
                    If AsaclInfo.UserList.Count > 0 Then
                        For Each singleACL As String In AsaclInfo.UserList
                            ReportHelpers.MakeNormal(Space(1) & singleACL & vbNewLine, SummaryTextBox)
                        Next
                    Else
                        'But all security principals
                        ReportHelpers.MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbNewLine, SummaryTextBox)
                    End If
                Else
                    'But all security principals
                    ReportHelpers.MakeNormal(Space(1) & "All security principals assigned to the ACE list" & vbNewLine, SummaryTextBox)
                End If
            End If
            ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)
            ReportHelpers.MakeBold("Selected shares/folders/files:" & vbNewLine, SummaryTextBox)
            If mobjReportSeleInfo.IsAuditReport = False Then
                For Each vntAcc As String In mobjReportSeleInfo.SharedFolderList
                    ' Empty or Nothing folder entries are skipped, so blank items in the list do
                    ' not produce bare "-->" lines.
                    If String.IsNullOrEmpty(vntAcc) = False Then
                        ReportHelpers.MakeNormal("-->" & Space(1) & vntAcc & vbNewLine, SummaryTextBox)
                    End If
                Next
            Else
                ' For audit reports, shares come from the ShareName of each wrapper in
                ' AsaclInfo.ShareWrapper. With no AsaclInfo the section has a title and no
                ' entries.
                If Not (AsaclInfo Is Nothing) Then
                    If AsaclInfo.ShareWrapper.Count > 0 Then
                        For Each sharecoll As NTFSSecurityManagementSuiteCommon.ShareFolderWrapper In AsaclInfo.ShareWrapper
                            If String.IsNullOrEmpty(sharecoll.ShareName) = False Then
                                ReportHelpers.MakeNormal("-->" & Space(1) & sharecoll.ShareName & vbNewLine, SummaryTextBox)
                            End If
                        Next
                    End If
                End If
            End If

            ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)
            ReportHelpers.MakeBold("Access Control Type:" & vbNewLine, SummaryTextBox)
            If mobjReportSeleInfo.IsAuditReport = False Then
                For Each vntAcc As String In mobjReportSeleInfo.SelectedAceTypes
                    If String.IsNullOrEmpty(vntAcc) = False Then
                        ReportHelpers.MakeNormal("-->" & Space(1) & vntAcc & vbNewLine, SummaryTextBox)
                    End If
                Next
            Else
                If Not (AsaclInfo Is Nothing) Then
                    ' The three audit flags are checked separately, so any mix of the "Success",
                    ' "Failure" and "Both" lines can appear.
                    If AsaclInfo.IsSuccess = True Then
                        ReportHelpers.MakeNormal("-->" & Space(1) & "Success" & vbNewLine, SummaryTextBox)
                    End If
                    If AsaclInfo.IsFailure = True Then
                        ReportHelpers.MakeNormal("-->" & Space(1) & "Failure" & vbNewLine, SummaryTextBox)
                    End If
                    If AsaclInfo.IsAll = True Then
                        ReportHelpers.MakeNormal("-->" & Space(1) & "Both" & vbNewLine, SummaryTextBox)
                    End If
                End If
            End If
            ' Basic permissions are shown only for non-audit reports. The "All Permissions" line
            ' appears only when both the basic and the advanced lists are empty, and it is written
            ' with no blank line before it.
            If mobjReportSeleInfo.IsAuditReport = False Then
                If mobjReportSeleInfo.BasicPermissions.Count > 0 Then

                    ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)

                    ReportHelpers.MakeBold("Basic Permissions:" & vbNewLine, SummaryTextBox)
                    For Each vntAcc As String In mobjReportSeleInfo.BasicPermissions
                        If String.IsNullOrEmpty(vntAcc) = False Then
                            ReportHelpers.MakeNormal("-->" & Space(1) & vntAcc & vbNewLine, SummaryTextBox)
                        End If
                    Next
                ElseIf mobjReportSeleInfo.AdvancedPermissions.Count <= 0 Then
                    ReportHelpers.MakeBold("Basic Permissions: All Permissions" & vbNewLine, SummaryTextBox)
                End If
            End If

            ' This check runs for every report type, audit included. Example: an audit report with
            ' no advanced permissions ends this section with "Advanced Permissions: All
            ' Permissions".
            If mobjReportSeleInfo.AdvancedPermissions.Count > 0 Then
                ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)
                ReportHelpers.MakeBold("Advanced Permissions:" & vbNewLine, SummaryTextBox)
                For Each vntAcc As String In mobjReportSeleInfo.AdvancedPermissions
                    If String.IsNullOrEmpty(vntAcc) = False Then
                        ReportHelpers.MakeNormal("-->" & Space(1) & vntAcc & vbNewLine, SummaryTextBox)
                    End If
                Next
            Else
                ReportHelpers.MakeBold("Advanced Permissions: All Permissions" & vbNewLine, SummaryTextBox)
            End If

            ' Both branches write a blank separator line first, then the include-files value as
            ' True or False.
            If mobjReportSeleInfo.IncludeFiles = True Then
                ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)
                ReportHelpers.MakeBold("Include Files: True" & vbNewLine, SummaryTextBox)
            Else
                ReportHelpers.MakeBold(vbNewLine, SummaryTextBox)
                ReportHelpers.MakeBold("Include Files: False" & vbNewLine, SummaryTextBox)
            End If



        Catch ex As Exception
            ' This method logs under the name "LoadSearchSummary", so its log entries share that
            ' name with LoadSearchSummary's.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, cstrModuleName, "LoadSearchSummary")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the principal-selection settings of a saved search from tblExactAccountsList into its
    ''' ByRef string arguments. The query opens through either the Access or the SQL back end. Only
    ''' the first matching record is read. Callers compare the returned values with "Y".
    ''' </summary>
    Public Sub GetSelectedExactAccountlist(ByVal ReportName As String, ByRef AllAccount As String, ByRef AccountType As String, ByRef SelectAccount As String, ByRef onlyUsers As String, ByRef onlyGroup As String, ByRef ExactAccount As String, ByRef NotExactAccount As String, ByRef ShowExactAccount As String, ByRef ReportID As String)
        Dim cnLocal As Object = Nothing
        Dim rsLocal As Object = Nothing
        Dim blnResult As Boolean
        Dim blnInitial As Boolean
        Dim blnOpen As Boolean
        blnInitial = False
        blnOpen = False
        Try
            ' The back-end setting decides everything that follows. Access uses an ADODB
            ' connection to the "Power Search" database file. The other back end uses
            ' OpenDBConnectionEx with the single SQL database name.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnLocal = CreateObject("ADODB.Connection")
                'Open database
                blnResult = ReportHelpers.OpenConnection(cnLocal, StartupModule.GObj_DataHandler.DbName("Power Search"))
            Else
                blnResult = ReportHelpers.OpenDBConnectionEx(cnLocal, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If

            If blnResult = True Then

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsLocal = CreateObject("ADODB.Recordset")
                    ' Access reads the table name as it is. The other back end builds the table
                    ' name from GetSQLTablesName(), then the "Power Search" table prefix, then
                    ' "tblExactAccountsList", all inside one bracketed identifier.
                    blnOpen = ReportHelpers.OpenRecordSet(rsLocal, "Select * from [tblExactAccountsList] where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName), cnLocal, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    blnOpen = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(cnLocal, rsLocal, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & StartupModule.GObj_DataHandler.GetTableResName("Power Search") & "tblExactAccountsList] where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ReportName))
                End If

                If blnOpen = True Then
                    Err.Clear()
                    If Err.Number = 0 Then
                        Try
                            ' Only the current, first record is read, because there is no
                            ' MoveNext. If no record matches, this read throws, the inner catch
                            ' logs it, and the ByRef arguments keep the values passed in.
                            AllAccount = rsLocal("All Account").value.ToString
                            AccountType = rsLocal("Account Type").value.ToString
                            SelectAccount = rsLocal("Select Account").value.ToString
                            onlyUsers = rsLocal("User Account").value.ToString
                            onlyGroup = rsLocal("Group Account").value.ToString
                            ExactAccount = rsLocal("ExactAccount").value.ToString
                            NotExactAccount = rsLocal("NotExactAccount").value.ToString
                            ShowExactAccount = rsLocal("ShowExactAccount").value.ToString
                            ReportID = rsLocal("ReportID").value.ToString
                        Catch exRead As Exception
                            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, cstrModuleName, "GetSelectedExactAccountlist")
                        End Try
                    End If
                    ' The recordset is closed with the helper that matches the back end that
                    ' opened it.
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(rsLocal, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(rsLocal)
                    End If
                End If

                ' The connection is closed only when it was opened, again with the helper that
                ' matches the back end.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(cnLocal)
                Else
                    ReportHelpers.CloseDBConnectionEx(cnLocal)
                End If
            End If
        Catch ex As Exception
            ' Connection or query failures are logged and not rethrown, so the caller carries on
            ' with the values it passed in.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, cstrModuleName, "GetSelectedExactAccountlist")
        End Try
    End Sub

End Class
End Namespace
