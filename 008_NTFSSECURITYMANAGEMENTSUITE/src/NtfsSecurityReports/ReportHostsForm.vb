' Shows a read-only grid listing what a report or scheduled task is limited to: servers and
' domains, an applied scan profile, shared folders, or user and group accounts. The mode comes
' from gCurrentAction. Load sets the caption and layout for that mode and clears the grid.
' Activated then picks the database and table prefix and calls one loader. Each loader sets the
' grid's columns, opens a Microsoft Access or SQL Server connection, copies the query rows into
' the grid and closes everything. In scan-profile mode, one cell acts as a link whose column index
' is kept in colIx.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Friend Class frmReportHosts
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Module name passed to mGlob.WriteToLog so that logged errors can be traced to this form.
    ''' </summary>
    Const C_MODULE As String = "NTFSSecurityManagementSuite-Main-frmReportHosts"

    ''' <summary>
    ''' Default number of grid columns, matching the two tab-separated headers in C_H_GRID.
    ''' </summary>
    Private Const C_BaseColIndex As Short = 2

	Private Const M_INIT_COLS As Short = 250
	''' <summary>
	''' Tab-separated header text; AddReportColumns splits it at vbTab into one header per column.
	''' </summary>
	Private Const C_H_GRID As String = "Domain Name" & vbTab & "Server Name"

    ''' <summary>
    ''' The public g* fields are read by Load and Activated, so the caller has to set them before
    ''' the form is first shown.
    ''' </summary>
    Public gstrReportTitle As String
    Public gstrReportID As String
    Public gstrTaskName As String
    Public gTaskType As TaskKind
    Public gblnIsForSchdule As Boolean
    ''' <summary>
    ''' Chooses which of the three listing modes Load and Activated run; any other value leaves the
    ''' grid with no columns.
    ''' </summary>
    Public gCurrentAction As SearchInfo.PowerExportActionEnum
    ''' <summary>
    ''' Set in Activated for built-in reports only. LoadHostDomainDetail uses it to cut the grid to
    ''' a single domain column.
    ''' </summary>
    Private mblnIsOnlyDomainReport As Boolean
    ''' <summary>
    ''' Guards Activated so the listing loads only once, even though Activated fires each time the
    ''' form regains focus.
    ''' </summary>
    Private mblnProcessing As Boolean
    Private mAccessRightType As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
    ''' <summary>
    ''' Height of the window's non-client area (title bar and borders) in twips. Load adds it so the
    ''' client area fits the Close button plus a margin.
    ''' </summary>
    Private intDiffHeight As Integer
	Private Const C_WIDTH_OFF As Short = 1750
    ''' <summary>
    ''' Index of the column whose cells act as a preview link; -1 means no column does. Both grid
    ''' mouse handlers compare against it.
    ''' </summary>
    Private colIx As Short

    ''' <summary>
    ''' Makes a cell look like a hyperlink with blue underlined text. The test only passes for
    ''' indices at or past the last row and column. Its one caller passes exactly RowCount - 1 and
    ''' ColumnCount - 1, so the last cell is styled.
    ''' </summary>
    Private Sub SetCtlColor(ByVal intRow As Short, ByVal intCol As Short)
        If flxHosts.RowCount - 1 <= intRow AndAlso flxHosts.ColumnCount - 1 <= intCol Then
            flxHosts.Rows.Item(intRow).Cells(intCol).Style.ForeColor = Color.Blue
            flxHosts.Rows.Item(intRow).Cells(intCol).Style.Font = New Font(Control.DefaultFont, FontStyle.Underline)
        End If
    End Sub

    ''' <summary>
    ''' Asks GetReportHostInputOption how the report's hosts were chosen. A result of 0 lists
    ''' domains and servers in a two-column grid. A result of 1 shows the applied scan profile
    ''' instead. Any other result leaves the grid without columns. GStr_Table here is the table-name
    ''' prefix; vGStr_ReportForDomains is the database used to open the connection.
    ''' </summary>
    Private Sub ShowScanProfileOption(ByRef vGStr_ReportForDomains As String, ByRef GStr_TaskName As String, ByRef vblnIsForSchdule As Boolean, ByRef vGStr_ReportID As String, ByRef blnIsOnlyDomainReport As Boolean, ByVal GStr_Table As String)

        Dim intRetCode As Short
        Dim ComeFromID As String = ""
        Dim SearchScanProfileName As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum
        ' For a scheduled report, the task name is passed as Nothing, so only the report ID
        ' identifies it.
        If vblnIsForSchdule Then
            intRetCode = GetReportHostInputOption(vGStr_ReportID, Nothing, vblnIsForSchdule, ComeFromID, SearchScanProfileName)
        Else
            intRetCode = GetReportHostInputOption(vGStr_ReportID, GStr_TaskName, vblnIsForSchdule, ComeFromID, SearchScanProfileName)
        End If

        If intRetCode = 0 Then
            AddReportColumns(True, C_H_GRID, C_BaseColIndex)
            LoadHostDomainDetail(vGStr_ReportForDomains, GStr_TaskName, vGStr_ReportID, blnIsOnlyDomainReport, GStr_Table)
        ElseIf intRetCode = 1 Then

            LoadAppliedScanProfileForReport(vGStr_ReportID, ComeFromID, SearchScanProfileName)

        End If

    End Sub

    ''' <summary>
    ''' Fills a single row: the profile identifier in column 0 and the text "Click here to preview"
    ''' in column 1. That last cell is styled as a link, and colIx points at it. Clicking it sends
    ''' column 0 to PreviewScanProfile. Any runtime error is logged rather than raised.
    ''' </summary>
    Private Sub LoadAppliedScanProfileForReport(ByRef vGStr_ReportID As String, ByRef ComeFromID As String, ByRef SearchScanProfileName As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum)

        On Error GoTo LoadErrHandler
        AddReportColumns(True, "Applied Scan Profile" & vbTab & "Servers/Domains", C_BaseColIndex)


        flxHosts.RowCount = flxHosts.RowCount + 1
        flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(0).Value = ComeFromID
        flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(1).Value = "Click here to preview"

        SetCtlColor(CShort(flxHosts.RowCount - 1), CShort(flxHosts.ColumnCount - 1))

        ' Must run after the columns are set, because it captures the final column count; here 2 -
        ' 1 = 1.
        Me.colIx = flxHosts.ColumnCount - 1
        Exit Sub
LoadErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, C_MODULE, "LoadAppliedScanProfileForReport")
    End Sub


    ''' <summary>
    ''' Reads the schedule rows for the report and adds grid rows for each source. A source of the
    ''' form domain\server becomes one domain and server row. A bare domain name can expand into
    ''' that domain's summary host list or an "All Servers" row. Finally it trims the grid to one or
    ''' two columns according to the task type and to whether any server-level row was found.
    ''' </summary>
    Private Sub LoadHostDomainDetail(ByRef vGStr_ReportForDomains As String, ByRef GStr_TaskName As String, ByRef vGStr_ReportID As String, ByRef blnIsOnlyDomainReport As Boolean, ByVal GStr_Table As String)

        Dim strDomainName As String
        Dim strSvrName As String
        Dim blnFound As Boolean
        Dim rsData As Object
        Dim conData As Object
        Dim SqlDomScan As String
        Dim strStartDate As String
        Dim strEndDate As String
        Dim intRetcode As Short
        Dim intConnectionOpen As Boolean
        Dim blnRsData As Boolean

        Dim rsDataDomScan As Object
        Dim blnRsDataDomScan As Boolean

        rsData = Nothing
        conData = Nothing
        rsDataDomScan = Nothing

        intConnectionOpen = False
        blnRsData = False
        blnRsDataDomScan = False
        blnFound = False


        ' Stops the form from redrawing while rows are added; LockWindowUpdate(0) at the end turns
        ' redrawing back on.
        Call LockWindowUpdate(Me.Handle.ToInt32)

        ' Scheduled reports are matched on [STab] alone; task reports also need TaskName to match.
        If gblnIsForSchdule Then
            SqlDomScan = "Select [Src Name],[RLevel], [STab] from [" & ADConnectionManager.GetSQLTablesName() & GStr_Table & "tblSchedules] where [STab] = " & Quotes(vGStr_ReportID)
        Else
            SqlDomScan = "Select [Src Name],[RLevel], [STab] from [" & ADConnectionManager.GetSQLTablesName() & GStr_Table & "tblSchedules] where TaskName=" & Quotes(GStr_TaskName) & " and [STab] = " & Quotes(vGStr_ReportID)
        End If

        ' The Access path creates its own ADODB connection object. The SQL Server path lets
        ' OpenDBConnectionEx supply it. Each backend also closes its recordsets and connection
        ' with its own helpers below.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then


            conData = CreateObject("ADODB.Connection")
            intConnectionOpen = OpenConnection(conData, vGStr_ReportForDomains)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            intConnectionOpen = OpenDBConnectionEx(conData, vGStr_ReportForDomains)
        End If


        If intConnectionOpen Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then


                rsData = CreateObject("ADODB.Recordset")
                blnRsData = OpenRecordSet(rsData, SqlDomScan, conData, CursorTypes.adOpenDynamic, LockTypes.adLockPessimistic)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnRsData = mGlob.OpenRecordsetEx(conData, rsData, SqlDomScan)
            End If


            If blnRsData Then

                Do While Not rsData.EOF


                    ' The first character of the source name is skipped. For example, "xDOM\HOST"
                    ' has its backslash at position 5, so the domain is Mid(s, 2, 3) = "DOM" and
                    ' the server is Mid(s, 6) = "HOST".
                    If InStr(rsData("Src Name").value, "\") Then
                        strDomainName = Mid(rsData("Src Name").value, 2, InStr(rsData("Src Name").value, "\") - 2)
                        strSvrName = Mid(rsData("Src Name").value, InStr(rsData("Src Name").value, "\") + 1)

                        ' blnFound records that at least one server-level row was added; it later
                        ' decides whether the server column is kept for standard tasks.
                        blnFound = True
                        flxHosts.RowCount = flxHosts.RowCount + 1

                        flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(0).Value = strDomainName
                        flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(1).Value = strSvrName
                    Else
                        strDomainName = rsData("Src Name").value
                        If gTaskType = TaskKind.TaskTypeStandard Then

                            ' Splits the report ID at its first hyphen; "domains-summary", for
                            ' example, yields "domains" and "summary".
                            strStartDate = Mid(vGStr_ReportID, 1, InStr(vGStr_ReportID, "-") - 1)
                            strEndDate = Mid(vGStr_ReportID, InStr(vGStr_ReportID, "-") + 1)
                            ' Only these three domain-wide report IDs can expand a bare domain
                            ' into individual hosts; other standard report IDs add just the domain
                            ' name.
                            If LCase(vGStr_ReportID) = "domains-summary" Or LCase(vGStr_ReportID) = "domains-shares" Or LCase(vGStr_ReportID) = "domains-applications" Then

                                If gblnIsForSchdule = True Then

                                    intRetcode = GetDomainScanOption(strDomainName, vGStr_ReportID, "", gblnIsForSchdule)

                                Else
                                    intRetcode = GetDomainScanOption(strDomainName, vGStr_ReportID, GStr_TaskName, gblnIsForSchdule)

                                End If

                                ' A result of 0 from GetDomainScanOption means the whole domain
                                ' was scanned, shown as one "All Servers" row. Any other result
                                ' loads the specific hosts from tblDomainSummaryHostsList.
                                If intRetcode = 0 Then

                                    flxHosts.RowCount = flxHosts.RowCount + 1

                                    flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(0).Value = strDomainName
                                    flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(1).Value = "All Servers"

                                Else
                                    blnFound = True
                                    If gblnIsForSchdule Then
                                        ' The inner query reuses SqlDomScan. That is harmless
                                        ' because the outer recordset has already been opened with
                                        ' the earlier text.
                                        SqlDomScan = "Select * from [" & ADConnectionManager.GetSQLTablesName() & GStr_Table & "tblDomainSummaryHostsList] where [Domain Name] = " & Quotes(strDomainName)
                                    Else
                                        SqlDomScan = "Select * from [" & ADConnectionManager.GetSQLTablesName() & GStr_Table & "tblDomainSummaryHostsList] where [Domain Name] = " & Quotes(strDomainName) & " and [TaskName]=" & Quotes(GStr_TaskName)
                                    End If

                                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                                        rsDataDomScan = CreateObject("ADODB.Recordset")
                                        ' The inner recordset runs on the same connection, while
                                        ' the outer recordset is still open.
                                        blnRsDataDomScan = OpenRecordSet(rsDataDomScan, SqlDomScan, conData, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)

                                    Else

                                        blnRsDataDomScan = mGlob.OpenRecordsetEx(conData, rsDataDomScan, SqlDomScan)

                                    End If



                                    If blnRsDataDomScan Then


                                        Do While Not rsDataDomScan.EOF

                                            strDomainName = rsDataDomScan("Domain Name").value
                                            strSvrName = rsDataDomScan("Host Name").value

                                            flxHosts.RowCount = flxHosts.RowCount + 1

                                            flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(0).Value = strDomainName
                                            flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(1).Value = strSvrName

                                            rsDataDomScan.MoveNext()

                                        Loop

                                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then


                                            Call CloseRecordset(rsDataDomScan, True)

                                        Else
                                            CloseRecordsetEx(rsDataDomScan)
                                        End If

                                    End If


                                End If

                            Else
                                flxHosts.RowCount = flxHosts.RowCount + 1

                                flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(0).Value = strDomainName

                            End If

                        Else
                            flxHosts.RowCount = flxHosts.RowCount + 1

                            flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(0).Value = strDomainName
                            flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(1).Value = "All Servers"
                        End If

                    End If

                    rsData.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then


                    Call CloseRecordset(rsData, True)

                Else
                    CloseRecordsetEx(rsData)
                End If


            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then


                Call CloseConnection(conData)

            Else
                CloseDBConnectionEx(conData)
            End If


        End If

        ' Works out the final column count. A built-in domain-only report keeps 1 column. A
        ' standard task keeps 1 column when no server-level row was added, and 2 otherwise. Other
        ' task types always keep 2. Dropping to one column discards any values already written to
        ' column 1.
        If gTaskType = TaskKind.TaskTypeBuiltin Then 'only for builtin report
            If mblnIsOnlyDomainReport = True Then

                intRetcode = 1
            Else
                intRetcode = 2
            End If

        ElseIf gTaskType = TaskKind.TaskTypeStandard Then


            If Not blnFound Then
                intRetcode = 1
            Else
                intRetcode = 2
            End If

        Else

            intRetcode = 2

        End If

        ' Passing False changes only the column count and keeps the existing headers.
        AddReportColumns(False, C_H_GRID, intRetcode)


        LockWindowUpdate(0)
    End Sub


    Private Sub OnCloseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

	''' <summary>
	''' Runs the one-time load for the chosen mode. Built-in reports first query whether they are
	''' domain-only. Then the source is chosen: the "Schedule" store for task reports and
	''' "TempScheduleInfo" for scheduled ones. On Access, GStr_Table holds the database name and
	''' GStr_DBResName stays empty. On SQL Server, it also gets a table-name prefix. The wait cursor
	''' is shown throughout.
	''' </summary>
	Private Sub ReportHostsForm_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        Dim blnHideDuplicatePerm As Boolean = False
        Dim GStr_Table As String = String.Empty
        If mblnProcessing Then Exit Sub

        Dim blnIncludeMembership As Boolean = False
        Dim blnIncludeSid As Boolean = False
        Dim mblnInclude_SubFolder As Boolean = False
        Dim GStr_DBResName As String
        Dim strscanprofTitle As String = String.Empty
        Dim strScanProfForLevel As String = String.Empty
        Dim strScanProfForFolderPath As String = String.Empty
        Dim strScanProfForCredential As String = String.Empty
        Dim strSchDateRange As String = String.Empty
        Dim strTaskDateRange As String = String.Empty
        Dim strFolderName As String = String.Empty


        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Set before any loading work so that an Activated event raised during the load exits
        ' immediately; it is not reset afterward.
        mblnProcessing = True
        Me.Refresh()

        GStr_DBResName = String.Empty

        If gTaskType = TaskKind.TaskTypeBuiltin Then
            Dim objReportControl As Object
            objReportControl = New NTFSAuditorManager.Reports
            objReportControl.GObj_DataHandler = StartupModule.GObj_DataHandler
            ' The shared data handler's GStr_Tab is switched to this report before
            ' IsOnlyDomainReport is called.
            StartupModule.GObj_DataHandler.GStr_Tab = gstrReportID
            mblnIsOnlyDomainReport = objReportControl.IsOnlyDomainReport(gstrReportID)
            objReportControl = Nothing
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If gblnIsForSchdule = False Then
                GStr_Table = StartupModule.GObj_DataHandler.DbName("Schedule")
            Else
                GStr_Table = StartupModule.GObj_DataHandler.DbName("TempScheduleInfo")
            End If
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If gblnIsForSchdule = False Then
                GStr_Table = StartupModule.GObj_DataHandler.SingleSQLDbName("Schedule")
                GStr_DBResName = StartupModule.GObj_DataHandler.GetTableResName("Schedule")
            Else
                GStr_Table = StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
                GStr_DBResName = StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")
            End If
        End If

        If gCurrentAction = SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection Then

            ShowScanProfileOption(GStr_Table, gstrTaskName, gblnIsForSchdule, gstrReportID, mblnIsOnlyDomainReport, GStr_DBResName)

        ElseIf gCurrentAction = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection Then

            ShowSharedFolderPermScanProfileOption(GStr_Table, gstrTaskName, gstrReportID, GStr_DBResName)

            ' Reads the report's folder-permission options. The flag variables passed in are
            ' afterwards copied into the three check boxes.
            GetFolderPermBuiltinReportLevelOptions(GStr_Table, gstrReportID, blnHideDuplicatePerm, GStr_DBResName, blnIncludeMembership, blnIncludeSid, strscanprofTitle, strScanProfForLevel, strScanProfForFolderPath, strScanProfForCredential, strSchDateRange, strTaskDateRange, strFolderName, "", "", "", "", "", False, "", "", mblnInclude_SubFolder, False, False, False, False, gstrTaskName)

            Me.chkHideIdenticalPermissions.CheckState = IIf(blnHideDuplicatePerm = True, CheckState.Checked, CheckState.Unchecked)
            Me.chkIncludeMembership.CheckState = IIf(blnIncludeMembership = True, CheckState.Checked, CheckState.Unchecked)
            Me.chkIncludeSid.CheckState = IIf(blnIncludeSid = True, CheckState.Checked, CheckState.Unchecked)

        ElseIf gCurrentAction = SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection Then

            ShowAccountsOption(GStr_Table, gstrTaskName, gstrReportID, GStr_DBResName)



        End If


        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Sets up the layout for the mode. By default, the Close button moves up into the hidden check
    ''' box's place and the form shrinks to fit it with a 60-twip margin. Shared-folder mode shows
    ''' the check box and its label, worded for folders or files, and puts the button 200 twips
    ''' below it. The check box is left disabled. Finally it resets the processing guard, the
    ''' domain-only flag, the grid columns and colIx.
    ''' </summary>
    Private Sub ReportHostsForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The window and client heights differ by the border and title bar size, converted to
        ' twips so the later arithmetic can use twip margins.
        Me.intDiffHeight = CInt(VB6.PixelsToTwipsY(Me.Height) - VB6.PixelsToTwipsY(Me.ClientRectangle.Height))
        chkHideIdenticalPermissions.CheckState = CheckState.Unchecked

        cmdClose.Top = chkHideIdenticalPermissions.Top

        Me.Height = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(cmdClose.Top) + VB6.PixelsToTwipsY(cmdClose.Height) + Me.intDiffHeight + 60))

        chkHideIdenticalPermissions.Visible = False

        lblHideIdenticalPerm.Visible = False

        chkHideIdenticalPermissions.Enabled = False

        chkHideIdenticalPermissions.Image = MainForm.img16by16.Images.Item("checked")

        If gCurrentAction = SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection Then
            Me.Text = "Selected Servers/Domains"
        ElseIf gCurrentAction = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection Then
            Me.Text = "Selected shared folders"
            mAccessRightType = GetPermReportObjectTypeForID(gstrReportID)

            ' For any object type other than folders or files, the label keeps its existing text.
            If mAccessRightType = NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum.ObjectTypeFolders Then
                Me.lblHideIdenticalPerm.Text = "&Do not display folders that have the same permissions as the parent folder"

            ElseIf mAccessRightType = NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles Then
                Me.lblHideIdenticalPerm.Text = "&Do not display files that have the same permissions as the parent folder"

            End If
            chkHideIdenticalPermissions.Visible = True
            lblHideIdenticalPerm.Visible = True

            cmdClose.Top = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(chkHideIdenticalPermissions.Top) + VB6.PixelsToTwipsY(chkHideIdenticalPermissions.Height) + 200))
            Me.Height = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(cmdClose.Top) + VB6.PixelsToTwipsY(cmdClose.Height) + Me.intDiffHeight + 60))

        ElseIf gCurrentAction = SearchInfo.PowerExportActionEnum.PowerExportActionUserAndGroupSelection Then
            Me.Text = "Selected user/group accounts"
        End If

        mblnProcessing = False
        Me.mblnIsOnlyDomainReport = False

        txtReporName.Text = gstrReportTitle


        ' Starting with zero columns means a loader that adds nothing, such as an unexpected host
        ' option, leaves an empty grid.
        flxHosts.ColumnCount = 0
        Me.colIx = -1

    End Sub

    ''' <summary>
    ''' Sets the grid's column count, which adds or removes trailing columns and their data. When
    ''' vblnAddHead is True, it also enables word wrap and assigns headers from the tab-separated
    ''' string in order. The string must not have more parts than the column count, because each
    ''' part is written to Columns(index).
    ''' </summary>
    Private Sub AddReportColumns(ByRef vblnAddHead As Boolean, Optional ByRef Str_head As String = C_H_GRID, Optional ByRef intAddColumnCount As Short = C_BaseColIndex)
        Dim index As Short
        Dim arrHead() As String = Nothing
        With flxHosts
            .ColumnCount = intAddColumnCount
            If vblnAddHead Then

                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                arrHead = Str_head.Split(vbTab)
                For index = 0 To arrHead.GetLength(0) - 1
                    .Columns(index).HeaderText = arrHead(index)
                Next
                arrHead = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Lists the report's shared folders in three columns: path, include-subfolders flag and depth.
    ''' The query filters on TaskName only when a non-blank task name is given; otherwise it uses
    ''' ReportID alone. The connection is opened on GStr_Table, and GStr_DBResName is the table
    ''' prefix.
    ''' </summary>
    Private Sub ShowSharedFolderPermScanProfileOption(ByRef GStr_Table As String, ByRef GStr_TaskName As String, ByRef vGStr_ReportID As String, ByVal GStr_DBResName As String)
        Dim conData As Object = Nothing
        Dim rsData As Object = Nothing
        Dim intConnectionOpen As Boolean = False
        Dim boolRecOpen As Boolean = False
        Dim GStr_SqlQuery As String

        AddReportColumns(True, "Folder Path" & vbTab & "Include sub-" & "folders" & vbTab & "Folder level", 3)

        Call LockWindowUpdate(Me.Handle.ToInt32)


        If Len(Trim(GStr_TaskName)) <> 0 Then
            GStr_SqlQuery = "Select [Folder Path],[Folder Level], [Include subFolders] from [" & ADConnectionManager.GetSQLTablesName() & GStr_DBResName & "tblSharedFoldersList] where [TaskName] = " & Quotes(GStr_TaskName) & " And [ReportID] = " & Quotes(vGStr_ReportID)
        Else
            GStr_SqlQuery = "Select [Folder Path],[Folder Level], [Include subFolders] from [" & ADConnectionManager.GetSQLTablesName() & GStr_DBResName & "tblSharedFoldersList] where [ReportID] = " & Quotes(vGStr_ReportID)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then


            conData = CreateObject("ADODB.Connection")
            intConnectionOpen = OpenConnection(conData, GStr_Table)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            intConnectionOpen = OpenDBConnectionEx(conData, GStr_Table)
        End If


        If intConnectionOpen Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                rsData = CreateObject("ADODB.Recordset")
                boolRecOpen = OpenRecordSet(rsData, GStr_SqlQuery, conData, CursorTypes.adOpenDynamic, LockTypes.adLockPessimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                boolRecOpen = mGlob.OpenRecordsetEx(conData, rsData, GStr_SqlQuery)
            End If


            If boolRecOpen Then
                Do While Not rsData.EOF

                    flxHosts.RowCount = flxHosts.RowCount + 1


                    ' The caption label is resized to the first column's width and given each path
                    ' in turn, so after the loop it holds the last folder path.
                    lblCaption.Height = 15
                    lblCaption.Width = flxHosts.Columns(0).Width
                    lblCaption.Text = rsData("Folder Path").Value
                    flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(0).Value = rsData("Folder Path").Value
                    flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(1).Value = rsData("Include subfolders").Value

                    ' The depth column is "Not Applicable" when subfolders are excluded. With
                    ' subfolders included, a level of 0 shows "All" and a level of 3, for example,
                    ' shows 3.
                    If rsData("Include Subfolders").Value = True Then

                        If rsData("Folder Level").Value <> 0 Then

                            flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(2).Value = rsData("Folder Level").Value

                        Else

                            flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(2).Value = "All"
                        End If

                    Else

                        flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(2).Value = "Not Applicable"


                    End If
                    rsData.MoveNext()
                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call CloseRecordset(rsData, True)
                Else
                    CloseRecordsetEx(rsData)
                End If


            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call CloseConnection(conData)
            Else
                CloseDBConnectionEx(conData)
            End If

        End If

        Call LockWindowUpdate(0)

    End Sub
    ''' <summary>
    ''' Lists the account names stored for the report in a single column. It uses the same task-name
    ''' filter, connection handling and cleanup as the shared-folder listing.
    ''' </summary>
    Private Sub ShowAccountsOption(ByRef GStr_Table As String, ByRef GStr_TaskName As String, ByRef vGStr_ReportID As String, ByVal GStr_DBResName As String)

        Dim rsData As Object = Nothing
        Dim conData As Object = Nothing
        Dim intConnectionOpen As Boolean = False
        Dim blnRsData As Boolean = False
        Dim GStr_SqlQuery As String
        AddReportColumns(True, "Account Name", 1)

        Call LockWindowUpdate(Me.Handle.ToInt32)

        If Len(Trim(GStr_TaskName)) <> 0 Then
            GStr_SqlQuery = "Select [Account Name] from [" & ADConnectionManager.GetSQLTablesName() & GStr_DBResName & "tblAccountsList] where [TaskName] = " & Quotes(GStr_TaskName) & " And [ReportID] = " & Quotes(vGStr_ReportID)
        Else
            GStr_SqlQuery = "Select [Account Name] from [" & ADConnectionManager.GetSQLTablesName() & GStr_DBResName & "tblAccountsList] where [ReportID] = " & Quotes(vGStr_ReportID)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then


            conData = CreateObject("ADODB.Connection")
            intConnectionOpen = OpenConnection(conData, GStr_Table)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            intConnectionOpen = OpenDBConnectionEx(conData, GStr_Table)
        End If


        If intConnectionOpen Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                rsData = CreateObject("ADODB.Recordset")
                blnRsData = OpenRecordSet(rsData, GStr_SqlQuery, conData, CursorTypes.adOpenDynamic, LockTypes.adLockPessimistic)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnRsData = mGlob.OpenRecordsetEx(conData, rsData, GStr_SqlQuery)

            End If


            If blnRsData Then


                Do While Not rsData.EOF

                    flxHosts.RowCount = flxHosts.RowCount + 1

                    flxHosts.Rows.Item(flxHosts.RowCount - 1).Cells(0).Value = rsData("Account Name").Value

                    rsData.MoveNext()


                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then


                    Call CloseRecordset(rsData, True)

                Else
                    CloseRecordsetEx(rsData)

                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then


                Call CloseConnection(conData)

            Else

                CloseDBConnectionEx(conData)

            End If


        End If


        Call LockWindowUpdate(0)

    End Sub
    ''' <summary>
    ''' Only a click in the link column (colIx) of a data row opens a preview. The argument is the
    ''' trimmed column 0 of the current row, which is the applied scan profile identifier. Errors
    ''' are ignored.
    ''' </summary>
    Private Sub flxHosts_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles flxHosts.CellContentClick

        On Error Resume Next

        ' RowIndex -1 is the column header row, which has no preview.
        If e.RowIndex = -1 Then
            Exit Sub
        End If
        Dim tempFolderPath As String

        If e.RowIndex > -1 Then
            If e.ColumnIndex = colIx Then

                tempFolderPath = Trim(flxHosts.CurrentRow.Cells(0).Value)

                'Showing the Preview Scan profile
                Call PreviewScanProfile(tempFolderPath)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Shows a hand cursor over the link column's data cells and the default cursor everywhere
    ''' else. Errors are ignored.
    ''' </summary>
    Private Sub flxHosts_CellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles flxHosts.CellMouseMove

        On Error Resume Next

        Dim MousemovegraphcsName As Drawing.Graphics
        MousemovegraphcsName = flxHosts.CreateGraphics
        MousemovegraphcsName.Dispose()
        ' Reset on every move so the hand cursor does not stay after the pointer leaves the link
        ' column.
        flxHosts.Cursor = Cursors.Default
        With flxHosts

            If e.RowIndex > -1 Then

                If e.ColumnIndex = colIx Then

                    flxHosts.Cursor = Cursors.Hand

                End If

            End If

        End With

    End Sub

End Class
End Namespace
