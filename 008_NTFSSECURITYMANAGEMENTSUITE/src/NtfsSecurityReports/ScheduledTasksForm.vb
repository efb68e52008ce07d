' Lists the grant and revoke permission tasks kept in the Schedule database, shows their details,
' and lets the user edit or delete a task or open what its runs exported. On its first activation
' the form builds a tree with a "Scheduled Tasks" root (empty key) and one child per database row
' that the JobScheduler COM object can still open, then a five-column grid with one row per such
' task. Clicking a task node shows the task frame and a formatted summary read back through
' ReportHelpers getters; clicking the root rebuilds the grid. ReportType, sFixedDemographiText and
' the two selection flags are refreshed for the selected task and then steer the summary, the
' row-click dialogs and the edit wizards. The database code here branches on
' ADConnectionManager.BackEndDatabase between an Access file opened through ADODB and SQL Server
' tables whose names carry a prefix.
Imports Microsoft.VisualBasic.PowerPacks
Imports NTFSManagerAnalyser
Imports NTFSSecurityManagementSuiteCommon
Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.IO

Namespace NtfsSecurityReports
Friend Class frmScheduleTask

    Private Const item_HEIGHT As Short = 250
    Private Const TAB_CAPTION As Short = 6
    Private Const CMD_CAPTION As Short = 5
    ''' <summary>
    ''' Declared with the same name as the Visual Basic constant, so inside this class each vbCrLf
    ''' that ends a summary line or a message-box line resolves to this carriage-return plus
    ''' line-feed pair.
    ''' </summary>
    Private Const vbCrLf As String = Chr(13) & Chr(10)
    Private sSelectedTaskType As String
    Private strTaskName As String
    ''' <summary>
    ''' Guard for ScheduledTasksForm_Activated: Load resets it to False and the first activation
    ''' sets it, so tree and grid loading happens once per form instance while later activations
    ''' only repaint.
    ''' </summary>
    Private blnTabActivate As Boolean
    Private blnIsFromCreateTask As Boolean
    ''' <summary>
    ''' Settings object reused for the selected task: ShowLowerFrame and cmdEditServ_Click both call
    ''' Initialize on it, and the edit path fills it, hands the same instance to the grant or revoke
    ''' wizard, then reads IsDirty back from it.
    ''' </summary>
    Private mScheduleSettings As New ScheduledTaskInfo2
    Private mblnReLoadGrid As Boolean
    ''' <summary>
    ''' Starts as PERMISSIONS_UNKNOWN at load and is passed to
    ''' GetManagerScheduledReportUserAndShareListSelectionProperties for the selected task;
    ''' LoadTaskProperties maps it to sFixedDemographiText and cmdEditServ_Click uses it to choose
    ''' the grant or revoke wizard.
    ''' </summary>
    Private ReportType As ReportHelpers.PermissionCategory
    ''' <summary>
    ''' Passed with the next flag to the selection-properties lookup in ShowLowerFrame;
    ''' cmdEditServ_Click passes Nothing there instead and copies whatever these two hold from the
    ''' last ShowLowerFrame into the task settings.
    ''' </summary>
    Private mblnHasReportRequiringUsersListSelection As Boolean
    Private mblnHasReportRequiringSharesListSelection As Boolean
    Private mblnTaskReportType As Boolean
    ''' <summary>
    ''' Holds "Grant Permissions" or "Revoke Permissions"; tvwEnterprise_NodeMouseClick compares
    ''' against those exact strings to pick a summary, and for any other ReportType it keeps its
    ''' previous value, so neither summary writer runs while it is still unset.
    ''' </summary>
    Private sFixedDemographiText As String
    Public mb_RefreshGrid As Boolean
    Public mb_RefreshTree As Boolean
    ''' <summary>The data handler whose Schedule database the list reads: the manager's, or the auditor's (Power Export) when the auditor's Scheduled Tasks open it.</summary>
    Public gScheduleDataHandler As Object = StartupModule.Gobj_Manager_DataHandler


    ''' <summary>
    ''' Builds only the designer controls; data loading is left to the first Activated event.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs the one-time loading of the form: point the manager data handler at the current path,
    ''' fill the tree from the scheduler and database, select the root node, fill the grid and set
    ''' the edit and delete buttons. Any runtime error jumps to a message box captioned "Form
    ''' Activate" that shows the error text.
    ''' </summary>
    Private Sub ScheduledTasksForm_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated

        On Error GoTo ErrHandler
        ' Sits before the guard so every activation repaints even though loading is skipped after
        ' the first.
        Me.Refresh()

        If blnTabActivate Then Exit Sub
        blnTabActivate = True
        ' Drops any columns so FillFlexWithTaskDetails starts from a grid with no layout.
        flxSchDetails.ColumnCount = 0
        ' Sets GStr_Path on the manager data handler before any Schedule database name is asked of
        ' it; gScheduleDataHandler is not touched here.
        StartupModule.Gobj_Manager_DataHandler.GStr_Path = mGlob.CurrentPath(, True)

        ' Same mapping as in LoadTaskProperties; any category other than grant or revoke leaves
        ' sFixedDemographiText as it was.
        If ReportType = ReportHelpers.PermissionCategory.PERMISSIONS_GRANT_PERMISSIONS Then
            sFixedDemographiText = "Grant Permissions"
        ElseIf ReportType = ReportHelpers.PermissionCategory.PERMISSIONS_REVOKE_PERMISSIONS Then
            sFixedDemographiText = "Revoke Permissions"
        End If

        ' FillTreeWithTasks returns False only when the JobScheduler object cannot be created or
        ' given its handle; failures while reading rows are resumed past inside it, so in that
        ' case the grid is still filled afterwards.
        If Not FillTreeWithTasks() Then
            Me.flxSchDetails.Visible = False
            GetNumberOfSelectedNodes()
            MsgBox("Unable to load Scheduled Tasks for '" & Environ("COMPUTERNAME") & "'", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
            Exit Sub
        End If

        Call ReportHelpers.EnableTreeviewTooltips(Me.tvwEnterprise)
        ' The root is selected so the all-tasks view is active: the cell handlers test the
        ' selected node's "tasks" image key or Nodes(0).IsSelected to decide which columns react.
        If (tvwEnterprise.Nodes.Count > 0) Then tvwEnterprise.SelectedNode = tvwEnterprise.Nodes(0)
        Call FillFlexWithTaskDetails()
        ' Disables edit and delete when the grid came back without rows.
        ManageRowsVisibility((flxSchDetails.RowCount = 0))
        GetNumberOfSelectedNodes()
        Exit Sub
ErrHandler:
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Form Activate")

    End Sub

    Private Sub cmdExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExit.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Prepares the tree's images and resets the per-task state; the slower scheduler and database
    ''' loading waits for Activated.
    ''' </summary>
    Private Sub ScheduledTasksForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        lblExportedFiles.ForeColor = Color.Blue

        blnTabActivate = False
        ' The image list is assigned first so the image keys used here and by the nodes resolve;
        ' the root and task nodes pass "tasks" and "task" themselves when they are added.
        tvwEnterprise.ImageList = StatusImages
        tvwEnterprise.ImageKey = "tasks"
        tvwEnterprise.SelectedImageKey = "tasks"
        ' With ReportType unknown, the first Activated leaves sFixedDemographiText unset; a task's
        ' real category is looked up only when ShowLowerFrame runs for a clicked node.
        ReportType = ReportHelpers.PermissionCategory.PERMISSIONS_UNKNOWN
        mblnHasReportRequiringUsersListSelection = False
        mblnHasReportRequiringSharesListSelection = False

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Looks up the export folder recorded for a task: opens the Schedule database through the
    ''' manager data handler, selects distinct [Export Path] from tblManagerScheduledReports for the
    ''' quoted task name, and returns the first value read. The result is vbNullString when the
    ''' backend is neither kind, the connection or recordset does not open, or no row matches;
    ''' callers either test Len(Trim(...)) or append the task name regardless.
    ''' </summary>
    Private Function GetExportFilesLocation(ByRef strTaskName As String) As String

        Dim blnWasOpened As Boolean = False
        Dim blnRsOpen As Boolean = False
        Dim dbObj As Object = Nothing
        Dim rst As Object = Nothing
        Dim strExportLocation As String = vbNullString
        Dim strTableResName As String = String.Empty
        ' Access opens an ADODB connection on the database file; SQL Server opens through
        ' OpenDBConnectionEx and also fetches the table-name part that is inserted between the
        ' shared prefix and the table name.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            dbObj = CreateObject("ADODB.Connection")
            blnWasOpened = ReportHelpers.OpenConnection(dbObj, StartupModule.Gobj_Manager_DataHandler.DbName("Schedule"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnWasOpened = ReportHelpers.OpenDBConnectionEx(dbObj, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Schedule"))
            strTableResName = StartupModule.Gobj_Manager_DataHandler.GetTableResName("Schedule")
        End If
        If blnWasOpened Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rst = CreateObject("ADODB.Recordset")
                ' The task name goes through mGlob.Quotes before being concatenated into the WHERE
                ' clause, here and in the SQL Server query.
                blnRsOpen = ReportHelpers.OpenRecordSet(rst, "Select distinct [Export Path] from tblManagerScheduledReports Where TaskName = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName), dbObj, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' On SQL Server the table name becomes [prefix + resource part +
                ' tblManagerScheduledReports], the same pattern the tblScheduleMain queries in
                ' this form use.
                blnRsOpen = mGlob.OpenRecordsetEx(dbObj, rst, "Select distinct [Export Path] from [" & ADConnectionManager.GetSQLTablesName & strTableResName & "tblManagerScheduledReports] Where TaskName = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
            End If
            If blnRsOpen Then
                ' If more than one distinct path exists, only the first row read is returned.
                If Not rst.EOF Then
                    strExportLocation = CStr(rst("Export Path").value)
                End If
                ' Each recordset and connection is closed with the helper pair that matches how it
                ' was opened.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(rst, True)
                Else
                    ReportHelpers.CloseRecordsetEx(rst)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(dbObj)
            Else
                ReportHelpers.CloseDBConnectionEx(dbObj)
            End If
        End If
        GetExportFilesLocation = strExportLocation

    End Function

    ''' <summary>
    ''' Rebuilds the tree: one root and one child per tblScheduleMain row whose task the
    ''' JobScheduler object still returns. Rows whose task it cannot open are deleted from
    ''' tblScheduleMain, tblManagerScheduledReports and tblSchedules, so loading the list also
    ''' prunes stale entries. Runtime errors are resumed past; the function reports False only when
    ''' the scheduler object itself cannot be set up.
    ''' </summary>
    Private Function FillTreeWithTasks() As Boolean

        On Error Resume Next
        Dim ScheduleObj As Object
        Dim TaskName As Object
        Dim rst As Object = Nothing
        Dim dbObj As Object = Nothing
        Dim nRoot As Object = Nothing
        Dim naTodayTask As Object = Nothing
        Dim strTableResName As String = String.Empty

        ' LockWindowUpdate stops the form from repainting until it is called with 0, which happens
        ' on both the failure exit and the normal end; only one window can hold this lock at a
        ' time.
        ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32())
        FillTreeWithTasks = True
        Call Err.Clear()
        ' Creating the object and setting ScheduleHandle are checked together by the single Err
        ' test that follows, with Err cleared just before.
        ScheduleObj = CreateObject("NTFSSecSuiteScheduleMgr.JobScheduler")
        ScheduleObj.ScheduleHandle = "NTFSSecSuiteScheduleMgrLIB_1286"
        If Err.Number <> 0 Then
            ReportHelpers.LockWindowUpdate(0&)
            FillTreeWithTasks = False
            mGlob.WriteToLog(Err.Number, Err.Description, "frmScheduleTask", "FillTreeWithTasks1")
            Exit Function
        End If

        Me.tvwEnterprise.Nodes.Clear()
        ' The root is added with an empty key, so its Name is "", while each task node's key is
        ' its trimmed task name; tvwEnterprise_NodeMouseClick, DeleteTaskItem and
        ' cmdEditServ_Click use that empty Name to tell the root from a task.
        nRoot = Me.tvwEnterprise.Nodes.Add("", "Scheduled Tasks", "tasks")
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            dbObj = CreateObject("ADODB.Connection")
            rst = CreateObject("ADODB.Recordset")
            ' The database is reached through gScheduleDataHandler, unlike GetExportFilesLocation,
            ' ShowLowerFrame and cmdEditServ_Click, which use the manager data handler directly.
            ReportHelpers.OpenConnection(dbObj, gScheduleDataHandler.DbName("Schedule"))
            ReportHelpers.OpenRecordSet(rst, "Select * From tblScheduleMain", dbObj, ReportHelpers.CursorTypes.adOpenDynamic, ReportHelpers.LockTypes.adLockPessimistic)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' On SQL Server the recordset is requested only when the connection to
            ' gScheduleDataHandler's single SQL database opens.
            If ReportHelpers.OpenDBConnectionEx(dbObj, gScheduleDataHandler.SingleSQLDbName("Schedule")) = True Then
                strTableResName = gScheduleDataHandler.GetTableResName("Schedule")
                mGlob.OpenRecordsetEx(dbObj, rst, "Select * From [" & ADConnectionManager.GetSQLTablesName & strTableResName & "tblScheduleMain]")
            End If
        End If
        ' Status text on the main form while the loop runs; it is cleared at the end.
        My.Forms.MainForm.msg.Text = "Searcing for scheduled Jobs..."

        While Not rst.EOF
            Call Err.Clear()
            ' Err is cleared before each lookup so that an error from Job for this row's name is
            ' not confused with an earlier one; such an error is treated as a task missing from
            ' the scheduler.
            TaskName = ScheduleObj.Job(rst("TaskName").value)
            If Err.Number <> 0 Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The Access file named by gScheduleDataHandler loses this task's rows in the
                    ' three tables, matched on [TaskName].
                    ReportHelpers.DeleteTableRows("tblScheduleMain", gScheduleDataHandler.DbName("Schedule"), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(rst("TaskName")))
                    ReportHelpers.DeleteTableRows("tblManagerScheduledReports", gScheduleDataHandler.DbName("Schedule"), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(rst("TaskName")))
                    ReportHelpers.DeleteTableRows("tblSchedules", gScheduleDataHandler.DbName("Schedule"), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(rst("TaskName").Value))
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ' On SQL Server the same three tables are cleared in ADConnectionManager's
                    ' database, using names of the form prefix + "Info" + table rather than the
                    ' data handler's resource part.
                    ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblScheduleMain]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(rst("TaskName")))
                    ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblManagerScheduledReports]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(rst("TaskName")))
                    ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblSchedules]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(rst("TaskName").Value))
                End If
            Else
                Call Err.Clear()
                ' Key and text are both the trimmed task name; the node uses the "task" image for
                ' both its normal and selected state.
                naTodayTask = nRoot.Nodes.Add(Trim(rst("TaskName").Value), Trim(rst("TaskName").Value), "task", "task")
                If Err.Number <> 0 Then mGlob.WriteToLog(Err.Number, Err.Description, "frmScheduleTask", "FillTreeWithTasks-2")
                ' Only the first character of TaskType is kept; flxSchDetails_CellMouseClick tests
                ' it against "S" to send the report-hosts form a revoke type, anything else
                ' meaning grant.
                naTodayTask.Tag = Strings.Left(rst("TaskType").Value, 1)
            End If
            ' MoveNext runs for deleted and kept rows alike, so each row is visited once.
            rst.MoveNext()
        End While
        ' The root added above is expanded so the task nodes are visible.
        If Me.tvwEnterprise.Nodes.Count > 0 Then
            Me.tvwEnterprise.Nodes(0).Expand()
        End If
        ScheduleObj = Nothing
        TaskName = Nothing
        Call ReportHelpers.LockWindowUpdate(0&)
        My.Forms.MainForm.msg.Text = ""

    End Function

    ''' <summary>
    ''' Rebuilds the grid for the root view: for each tblScheduleMain row whose task the
    ''' JobScheduler object returns, it appends one row with the task name, the run-as account, the
    ''' first schedule string, the stored TaskType and a "Click here to view" link. Rows the
    ''' scheduler cannot open are skipped without being deleted, unlike FillTreeWithTasks. It
    ''' finishes by selecting the first row and setting the edit and delete buttons from the row
    ''' count.
    ''' </summary>
    Private Sub FillFlexWithTaskDetails()

        On Error Resume Next
        Dim ScheduleObj As Object = Nothing
        Dim dbObj As Object = Nothing
        Dim Schedule As Object = Nothing
        Dim TaskDetails As Object = Nothing
        Dim Task As String
        Dim blnRsOpen As Boolean
        Dim rst As Object = Nothing
        Dim Schedules As Object = Nothing
        Dim strTaskName As String
        Dim sRunAs As String
        Dim strSecondColumnData As String
        Dim strTableResName As String = String.Empty
        Dim iSelectedTaskType As Short

        Me.flxSchDetails.Visible = True
        Me.SummaryTextBox.Visible = False
        ' Setting ColumnCount to 0 also removes every existing row, so no row from an earlier fill
        ' survives.
        Me.flxSchDetails.ColumnCount = 0

        Call FillFlexWithTaskDetailsColumnLayout()
        Me.Cursor = Cursors.WaitCursor
        ' Called before this method takes the window lock, because ManageFrameVisibility ends with
        ' LockWindowUpdate(0), which would release a lock taken earlier.
        Call ManageFrameVisibility(False)
        Call ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32())
        Call Err.Clear()
        ScheduleObj = CreateObject("NTFSSecSuiteScheduleMgr.JobScheduler")
        ScheduleObj.ScheduleHandle = "NTFSSecSuiteScheduleMgrLIB_1286"
        If Err.Number <> 0 Then
            mGlob.WriteToLog(Err.Number, Err.Description, "frmScheduleTask", "FillTreeWithTasks - retrieve RunAs")
            Exit Sub
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            dbObj = CreateObject("ADODB.Connection")
            Schedule = CreateObject("ADODB.Recordset")
            ReportHelpers.OpenConnection(dbObj, gScheduleDataHandler.DbName("Schedule"))
            ReportHelpers.OpenRecordSet(Schedule, "Select * From tblScheduleMain", dbObj, ReportHelpers.CursorTypes.adOpenDynamic, ReportHelpers.LockTypes.adLockPessimistic)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenDBConnectionEx(dbObj, gScheduleDataHandler.SingleSQLDbName("Schedule")) = True Then
                strTableResName = gScheduleDataHandler.GetTableResName("Schedule")
                mGlob.OpenRecordsetEx(dbObj, Schedule, "Select * From [" & ADConnectionManager.GetSQLTablesName & strTableResName & "tblScheduleMain]")
            End If
        End If

        My.Forms.MainForm.msg.Text = "Searcing for scheduled Jobs..."
        While Not Schedule.EOF
            Call Err.Clear()
            blnRsOpen = False
            ' Task is cleared on each pass so that, when reading Account fails, the Run as cell is
            ' left blank rather than holding the previous task's account.
            Task = Nothing
            TaskDetails = ScheduleObj.Job(Schedule("TaskName").value)
            ' An error from Job means the task is not in the scheduler; the row is skipped and the
            ' error cleared so the next pass starts clean.
            If Err.Number <> 0 Then
                Call Err.Clear()
            Else
                strTaskName = Schedule("TaskName").Value
                Task = TaskDetails.Account
                ' A failed Account read is logged but the row is still added.
                If Err.Number <> 0 Then
                    mGlob.WriteToLog(Err.Number, Err.Description, "frmScheduleTask", "LoadTaskDetails")
                End If
                Schedules = TaskDetails.GetSchedules(rst)
                ' Only the first entry of the array GetSchedules returns is shown in the Schedule
                ' column.
                strSecondColumnData = Schedules(0)
                With Me.flxSchDetails
                    ' create a new row.
                    .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                    .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
                    ' AllowUserToAddRows is False from the column layout, so after RowCount grows
                    ' by one the last index, RowCount - 1, is the new row; with a placeholder row
                    ' present it would not be.
                    .RowCount = .RowCount + 1
                    .Rows(.RowCount - 1).Cells(0).Value = strTaskName
                    .Rows(.RowCount - 1).Cells(1).Value = Task
                    Me.lblCaption.Text = String.Empty
                    Me.lblCaption.Height = 15
                    Me.lblCaption.Width = .Columns(3).Width
                    ' now sets the text for the cell
                    Me.lblCaption.Text = strSecondColumnData
                    .Rows(.RowCount - 1).Cells(2).Value = strSecondColumnData
                    .Rows(.RowCount - 1).Cells(3).Value = Schedule("TaskType").Value
                    .Rows(.RowCount - 1).Cells(4).Value = "Click here to view"
                    ' Making the link cell current lets its style be set through CurrentCell; the
                    ' blue underlined font applies to that cell only, and column 4 is the one
                    ' flxSchDetails_CellMouseClick opens when the root is selected.
                    .CurrentCell = .Rows(.RowCount - 1).Cells(4)
                    .CurrentCell.Style.ForeColor = Color.Blue
                    .CurrentCell.Style.Font = New Font(DefaultFont, FontStyle.Underline)
                End With
                strTaskName = ""
                strSecondColumnData = ""
                iSelectedTaskType = 0
            End If
            Schedule.MoveNext()
        End While

        My.Forms.MainForm.msg.Text = ""
        ' Row 0 is selected after the loop because DeleteTaskItem and cmdEditServ_Click read
        ' SelectedRows(0) when the root is selected.
        If flxSchDetails.RowCount >= 1 Then
            flxSchDetails.Rows(0).Selected = True
        End If
        ' Releases the window lock taken before the scheduler object was created.
        Call ReportHelpers.LockWindowUpdate(0)
        Me.Cursor = Cursors.Default
        ManageRowsVisibility((flxSchDetails.RowCount = 0))

        ScheduleObj = Nothing
        TaskDetails = Nothing
        ' Closes the Schedule recordset and connection with the helpers that match the backend
        ' that opened them.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ReportHelpers.CloseRecordset(Schedule, True)
            ReportHelpers.CloseConnection(dbObj)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ReportHelpers.CloseRecordsetEx(Schedule)
            ReportHelpers.CloseDBConnectionEx(dbObj)
        End If

    End Sub
    ''' <summary>
    ''' Makes sure some node is selected, choosing the first node (the root) when none is, so later
    ''' code can read SelectedNode.
    ''' </summary>
    Private Sub GetNumberOfSelectedNodes()
        If Me.tvwEnterprise.Nodes.Count > 0 Then
            If Me.tvwEnterprise.SelectedNode Is Nothing Then Me.tvwEnterprise.SelectedNode = Me.tvwEnterprise.Nodes(0)
            If Me.tvwEnterprise.SelectedNode.ImageKey = "tasks" Then
            End If
        End If
    End Sub

    ''' <summary>
    ''' IsEmpty True disables the edit and delete buttons and False enables them; the default True
    ''' means a call without an argument disables both.
    ''' </summary>
    Private Sub ManageRowsVisibility(Optional IsEmpty As Boolean = True)
        cmdEditServ.Enabled = Not (IsEmpty)
        cmdDelServ.Enabled = Not (IsEmpty)
    End Sub

    ''' <summary>
    ''' Five columns, indexed 0 to 4: the row handlers read the task name from column 0 and treat
    ''' column 4 as the change-log link. Setting ColumnCount to 0 first throws away any earlier
    ''' columns, including ones from FillFlexWithColumns.
    ''' </summary>
    Private Sub FillFlexWithTaskDetailsColumnLayout()

        Me.flxSchDetails.ColumnCount = 0
        Me.flxSchDetails.AllowUserToResizeColumns = True
        Me.flxSchDetails.AllowUserToResizeRows = True
        Me.flxSchDetails.ColumnCount = 5
        Me.flxSchDetails.AllowUserToAddRows = False
        Me.flxSchDetails.Columns(0).HeaderText = "Task Name"
        Me.flxSchDetails.Columns(1).HeaderText = "Run as"
        Me.flxSchDetails.Columns(2).HeaderText = "Schedule"
        Me.flxSchDetails.Columns(3).HeaderText = "Task Type"
        Me.flxSchDetails.Columns(4).HeaderText = "Change log"

    End Sub

    ''' <summary>
    ''' Writes the grant summary for a task node into SummaryTextBox: each section has a bold
    ''' heading written through MakeBold and numbered normal lines written through MakeNormal, and
    ''' each section's data comes from a ReportHelpers getter keyed on the node. Sections for
    ''' permissions, apply-to and inheritance appear only when their data is present; the folder,
    ''' account, access-type and assignment headings are written even when their data is empty. Any
    ''' exception stops the writing, leaving the text written so far, and is logged.
    ''' </summary>
    Public Sub LoadSearchSummaryforGrantManager(ByVal Node As TreeNode)
        Dim lstSharedFolderList As New List(Of String)
        Dim blnPermissionsToReplaceExist As Boolean
        Dim lstAccountList As New List(Of String)
        Dim blnIncludeInheritable As Boolean
        Dim iCount As Integer
        Dim lstPermissionList As New List(Of String)
        Dim lstpermapplyto As New List(Of String)
        Dim strSelectedPermApplyName As String = String.Empty
        Dim strReportType As String = ""
        Dim strExportFormat As String
        Dim strAceString As String = (String.Empty)
        Dim lstFailedResolvedUserstobeSkipped As New List(Of String)
        Dim strApplyto As String = String.Empty
        Dim lstSecondColumnData As New List(Of String)
        Dim blnapplyontosubfolders As Boolean
        Dim blnRemoveAllReplacement As Boolean
        Dim blnReplaceExisting As Boolean
        Dim blnAddnewperm As Boolean
        Dim blnApplyToThisObj As Boolean
        Dim blnApplyToThisContainer As Boolean
        Dim blnChildObjPerm As Boolean
        Dim strApplyresult As String
        Dim strExportFilesLocation As String
        Dim blnallowinheritsep As Boolean
        Dim blnCopyinheritsep As Boolean
        Dim blnConverttoExplicit As Boolean

        Try
            SummaryTextBox.Clear()
            ' Node.Name is the node's key, which FillTreeWithTasks set to the trimmed task name.
            ReportHelpers.MakeBold("Task Name:" & Space(1) & Node.Name & vbCrLf, SummaryTextBox)
            ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)

            ReportHelpers.GetManagerGrantShareFolderListSchedule(Node, lstSharedFolderList)
            ReportHelpers.MakeBold("Selected shared folder(s)/file(s):" & vbCrLf, SummaryTextBox)
            iCount = 1
            ' Items are numbered from 1 with a space on each side of the number, so folders "A"
            ' and "B" produce " 1. A" and " 2. B".
            For Each strList As String In lstSharedFolderList
                ReportHelpers.MakeNormal(Space(1) & iCount & "." & Space(1) & strList & vbCrLf, SummaryTextBox)
                iCount = iCount + 1
            Next strList

            ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
            ReportHelpers.MakeBold("Selected Account(s):" & vbCrLf, SummaryTextBox)

            ReportHelpers.GetManagerGrantAccountListSchedule(Node, lstAccountList)
            iCount = 1
            For Each strList As String In lstAccountList
                ' Account lines put the name straight after the period, giving " 1.name" rather
                ' than the spaced form used for folders.
                ReportHelpers.MakeNormal(Space(1) & iCount & "." & strList & vbCrLf, SummaryTextBox)
                iCount = iCount + 1
            Next strList

            ReportHelpers.GetManagerGrantPermissionsSchedule(Node, lstPermissionList)
            If lstPermissionList.Count > 0 Then
                ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
                ReportHelpers.MakeBold("Selected Permissions:" & vbCrLf, SummaryTextBox)
                iCount = 1
                For Each strList As String In lstPermissionList
                    ReportHelpers.MakeNormal(Space(1) & iCount & "." & Space(1) & strList & vbCrLf, SummaryTextBox)
                    iCount = iCount + 1
                Next strList
            End If

            ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
            ReportHelpers.MakeBold("Access Control Type:" & vbCrLf, SummaryTextBox)
            ReportHelpers.GetManagerGrantAceListSchedule(Node, strAceString)
            ' The access-control type is printed as one line exactly as the getter returns it.
            ReportHelpers.MakeNormal(Space(1) & strAceString & vbCrLf, SummaryTextBox)

            ' An empty apply-to name skips the whole section, including the container-only note
            ' that depends on blnApplyToThisContainer.
            ReportHelpers.GetManagerGrantApplyontooptionSchedule(Node, strSelectedPermApplyName, blnApplyToThisContainer)
            If strSelectedPermApplyName <> String.Empty Then
                ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
                ReportHelpers.MakeBold("Apply to:" & vbCrLf, SummaryTextBox)
                ReportHelpers.MakeNormal(Space(1) & strSelectedPermApplyName & vbCrLf, SummaryTextBox)
                If blnApplyToThisContainer = True Then
                    ReportHelpers.MakeNormal(Space(1) & "(Apply these Permission to this objects and /or containers within this container only.)" & vbCrLf, SummaryTextBox)
                End If
            End If

            ' One getter fills all eight rule flags in a single call; the blocks below read them.
            ReportHelpers.GetManagerGrantApplyRulesSchedule(Node, blnRemoveAllReplacement, blnChildObjPerm, blnReplaceExisting, blnAddnewperm, blnallowinheritsep, blnCopyinheritsep, blnConverttoExplicit, blnapplyontosubfolders)
            ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
            ReportHelpers.MakeBold("Assignment Rule:" & vbCrLf, SummaryTextBox)
            ' Only the first true flag of remove-all, replace-existing and add-new is printed as
            ' rule 1; when none is true the heading appears with no line under it.
            If blnRemoveAllReplacement = True Then
                ReportHelpers.MakeNormal(Space(1) & "1." & Space(1) & "Remove all existing Accounts and Replace with the selected Accounts and Permissions" & vbCrLf, SummaryTextBox)
            ElseIf blnReplaceExisting = True Then
                ReportHelpers.MakeNormal(Space(1) & "1." & Space(1) & "Replace the Account's existing Permissions with the new permissions, If the selected Account already exist in the permissions list" & vbCrLf, SummaryTextBox)
            ElseIf blnAddnewperm = True Then
                ReportHelpers.MakeNormal(Space(1) & "1." & Space(1) & "Add the new Permissions to Account's existing permissions, If the selected Account already exist in the permissions list" & vbCrLf, SummaryTextBox)
            End If

            ' Rule 2 shows the child-object replacement when set, otherwise the subfolder option,
            ' and nothing when neither is set.
            If blnChildObjPerm = True Then
                ReportHelpers.MakeNormal(Space(1) & "2." & Space(1) & "Replace all child objects existing permissions with the inheritable permissions from this object " & vbCrLf, SummaryTextBox)
            ElseIf blnapplyontosubfolders = True Then
                ReportHelpers.MakeNormal(Space(1) & "2." & Space(1) & "Also apply the above to subfolders and files that do not have inheritance set (non-inherited folders and files)" & vbCrLf, SummaryTextBox)
            End If

            ' The inheritance heading is written only when at least one of the three flags is set,
            ' and then one line is chosen in the order allow, copy, remove.
            If blnallowinheritsep Or blnCopyinheritsep Or blnConverttoExplicit Then
                ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
                ReportHelpers.MakeBold("Inheritance Rule:" & vbCrLf, SummaryTextBox)
                If blnallowinheritsep Then
                    ReportHelpers.MakeNormal(Space(1) & "Allow Inherited permissions from the current object's parent" & vbCrLf, SummaryTextBox)
                ElseIf blnCopyinheritsep Then
                    ReportHelpers.MakeNormal(Space(1) & "Copy Inherited permissions from the current object's parent" & vbCrLf, SummaryTextBox)
                ElseIf blnConverttoExplicit Then
                    ReportHelpers.MakeNormal(Space(1) & "Remove Inherited permissions from the current object's parent" & vbCrLf, SummaryTextBox)
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, " ", "LoadSearchSummaryforGrantManager")
        End Try

    End Sub

    ''' <summary>
    ''' Writes the revoke summary for a task node into SummaryTextBox. It reads the revoke options,
    ''' folder-name filters, depth settings and share list up front, then writes the revoke mode,
    ''' filters, depth lines and shares; the account and permission sections appear only when
    ''' blnApplyselectedtype is set, and the replacement section only when
    ''' blnReplaceallinstanceofperm is set. Exceptions stop the writing and are logged.
    ''' </summary>
    Public Sub LoadSearchSummaryforRevokeManager(ByVal Node As TreeNode)
        Dim lstSharedFolderList As New List(Of String)
        Dim blnIncludeInheritable As Boolean
        Dim blnPermissionsToReplaceExist As Boolean
        Dim sAccountName As String
        Dim blnexact As Boolean
        Dim blnComponent As Boolean
        Dim lstAccountList As New List(Of String)
        Dim iCount As Integer
        Dim lstSelectedAccountList As New List(Of String)
        Dim blnOrphanedSIDsExist As Boolean
        Dim lstAceList As New List(Of String)
        Dim lstEnteredFolderSearch As New List(Of String)
        Dim lstEnteredFolderName As New List(Of String)
        Dim lstPermList As New List(Of String)
        Dim blnGetAllExplicitAccounts As Boolean
        Dim lstRemovedAccountList As New List(Of String)
        Dim lstReplaceAccountSharefolderaccountList As New Dictionary(Of List(Of String), List(Of String))
        Dim strReplaceAccountAceList As String = String.Empty
        Dim strRevokeAceOption As String
        Dim blnApplyontosubfolder As Boolean
        Dim blnerror As Boolean
        Dim lstselectedperm As New List(Of String)
        Dim blnApplyToThisObj As Boolean
        Dim blnApplyToThisContainer As Boolean
        Dim strReportType As String = ""
        Dim blnStartswith As Boolean
        Dim blnEndswith As Boolean
        Dim blnApplyfertherlevels As Boolean
        Dim blnApplyafterfirst As Boolean
        Dim blnAppliesonlyonlevel As Boolean
        Dim blnleafNode As Boolean
        Dim iDepth As Integer
        Dim sdepthstring As String = String.Empty
        Dim strReplaceapplytc As String
        Dim strReplaceapplytp As String = String.Empty
        Dim strexportFormat As String
        Dim lstReplaceAccountList As New List(Of String)
        Dim lstAllowedAce As New List(Of String)
        Dim lstAccountselection As New List(Of String)
        Dim strPermissionSelection As String
        Dim blnRemoveallinstanceofperm, blnApplyexactperm, blnApplybothtype, blnApplyAllAcetype, blnApplypermselected, blnApplyselectedtype As Boolean
        Dim lstpermissionchangetype As New List(Of String)
        Dim strRevokeAcestring As New List(Of String)
        Dim blnCombie As Boolean
        Dim lstSecondColumnData As New List(Of String)
        Dim strExportFilesLocation As String
        Dim lstSelectedAcePerm As New List(Of String)
        Dim blnReplaceallinstanceofperm As Boolean
        Dim lstpermapplytoob As New List(Of String)
        Dim lstfailedtoresolverevokeuser As New List(Of String)


        Try
            SummaryTextBox.Clear()
            ReportHelpers.MakeBold("Task Name:" & Space(1) & Node.Name & vbCrLf, SummaryTextBox)
            ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)

            ' The options getter fills nine flags in one call, and the later branches read them in
            ' combination.
            ReportHelpers.GetSelectedRevokeOptionsSchedule(Node, blnApplyexactperm, blnApplyselectedtype, blnApplybothtype, blnApplyAllAcetype, blnApplypermselected, blnRemoveallinstanceofperm, blnexact, blnOrphanedSIDsExist, blnReplaceallinstanceofperm)
            ReportHelpers.GetSelectedRevokeFolderSearchSchedule(Node, lstEnteredFolderSearch, lstEnteredFolderName)
            ReportHelpers.GetSelectedRevokeLevelsSchedule(Node, blnApplyfertherlevels, blnAppliesonlyonlevel, blnApplyafterfirst, blnleafNode, iDepth, sdepthstring)
            ReportHelpers.GetManagerRevokeShareFolderListSchedule(Node, lstSharedFolderList, blnApplyontosubfolder, blnApplyToThisContainer)

            ReportHelpers.MakeBold("Selected Revoke Mode:" & vbCrLf, SummaryTextBox)

            ' Exact revoke wins over replace-all; when neither is set the selected-accounts
            ' wording is used.
            If blnApplyexactperm = True Then
                ReportHelpers.MakeNormal(Space(1) & "Revoke all existing Accounts and their Permissions from the selected shared folder(s)/file(s) permissions list." & vbCrLf, SummaryTextBox)
            ElseIf blnReplaceallinstanceofperm = True Then
                ReportHelpers.MakeNormal(Space(1) & "Revoke all existing permissions for accounts and replace them with new permissions." & vbCrLf, SummaryTextBox)
            Else
                ReportHelpers.MakeNormal(Space(1) & "Revoke the selected set of Accounts and their permissions from the selected shared folder(s)/file(s) permissions list." & vbCrLf, SummaryTextBox)
            End If
            If blnApplyontosubfolder = True Then
                ReportHelpers.MakeNormal(Space(1) & "Apply to sub-folders." & vbCrLf, SummaryTextBox)
            End If


            ' Blank or whitespace-only entries are skipped and do not use up a number, so entries
            ' "Temp", " " and "Old" print as " 1. Temp" and " 2. Old".
            If lstEnteredFolderSearch.Count <> 0 Then
                ReportHelpers.MakeNormal(Space(1) & "Revoke sub-folders that start with: " & vbCrLf, SummaryTextBox)
                iCount = 1

                For Each strList As String In lstEnteredFolderSearch
                    If Not String.IsNullOrWhiteSpace(strList.Trim) Then

                        ReportHelpers.MakeNormal(Space(1) & iCount & "." & Space(1) & strList & vbCrLf, SummaryTextBox)
                        iCount = iCount + 1
                    End If
                Next strList
            End If

            ' Same rule as the starts-with list, applied to the ends-with filter entries.
            If lstEnteredFolderName.Count <> 0 Then
                ReportHelpers.MakeNormal(Space(1) & "Revoke sub-folders that end with: " & vbCrLf, SummaryTextBox)
                iCount = 1
                For Each strList As String In lstEnteredFolderName
                    If Not String.IsNullOrWhiteSpace(strList.Trim) Then

                        ReportHelpers.MakeNormal(Space(1) & iCount & "." & Space(1) & strList & vbCrLf, SummaryTextBox)
                        iCount = iCount + 1
                    End If
                Next strList
            End If

            ' The depth number and sdepthstring are joined with no space, so depth 3 with a suffix
            ' "rd" reads "Apply upto 3rd level". The three level flags are tested separately, so
            ' more than one of these lines can appear.
            If blnApplyfertherlevels = True Then
                ReportHelpers.MakeNormal(Space(1) & "Apply upto " & iDepth.ToString & sdepthstring & " level of sub-folder(s) in the shared folder.  " & vbCrLf, SummaryTextBox)
            End If
            If blnAppliesonlyonlevel = True Then
                ReportHelpers.MakeNormal(Space(1) & "Apply only on " & iDepth.ToString & sdepthstring & " level of sub-folder(s) in the shared folder.  " & vbCrLf, SummaryTextBox)
            End If
            If blnApplyafterfirst = True Then
                ReportHelpers.MakeNormal(Space(1) & "Apply after " & iDepth.ToString & sdepthstring & " level of sub-folder(s) in the shared folder.  " & vbCrLf, SummaryTextBox)
            End If
            If blnleafNode = True Then
                ReportHelpers.MakeNormal(Space(1) & "Revoke accounts only from all leaf nodes in the shared folder.  " & vbCrLf, SummaryTextBox)
            End If

            ' blnApplyToThisContainer here comes from the share-list getter and is reported as
            ' including files inside folders.
            If blnApplyToThisContainer = True Then
                ReportHelpers.MakeNormal(Space(1) & "Include files present inside folders. " & vbCrLf, SummaryTextBox)
            End If

            ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
            ReportHelpers.MakeBold("Selected shared folder(s)/file(s):" & vbCrLf, SummaryTextBox)
            iCount = 1
            For Each strList As String In lstSharedFolderList
                ReportHelpers.MakeNormal(Space(1) & iCount & "." & Space(1) & strList & vbCrLf, SummaryTextBox)
                iCount = iCount + 1
            Next strList

            ' The account and permission sections below are written only in the selected-type
            ' mode.
            If blnApplyselectedtype = True Then
                If blnApplyselectedtype = True Then
                    ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
                    ReportHelpers.MakeBold("Account Selection Mode:" & vbCrLf, SummaryTextBox)
                    ' The selection-mode label takes all-explicit accounts first, then orphaned
                    ' SIDs, and selected accounts otherwise.
                    If blnApplybothtype = True Then
                        ReportHelpers.MakeNormal(Space(1) & "All existing explicit Accounts." & vbCrLf, SummaryTextBox)
                    ElseIf blnOrphanedSIDsExist = True Then
                        ReportHelpers.MakeNormal(Space(1) & "OrphanedSIDs." & vbCrLf, SummaryTextBox)
                    Else
                        ReportHelpers.MakeNormal(Space(1) & "Selected Accounts." & vbCrLf, SummaryTextBox)
                    End If
                End If
                ' With orphaned SIDs, the principals come from GetManagerRevokeOrphanedSIDs rather
                ' than from the selected-accounts list.
                If blnOrphanedSIDsExist = True Then
                    ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
                    ReportHelpers.MakeBold("Selected Security Principals:" & vbCrLf, SummaryTextBox)
                    ReportHelpers.GetManagerRevokeOrphanedSIDs(Node, lstRemovedAccountList)
                    iCount = 1
                    For Each strList As String In lstRemovedAccountList
                        ReportHelpers.MakeNormal(Space(1) & iCount & "." & Space(1) & strList & vbCrLf, SummaryTextBox)
                        iCount = iCount + 1
                    Next strList
                Else
                    ' Named principals are listed only when the mode is neither all-explicit nor
                    ' exact; otherwise the accounts actually removed are listed share by share.
                    If blnApplybothtype = False And blnApplyexactperm = False Then
                        ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
                        ReportHelpers.MakeBold("Selected Security Principals:" & vbCrLf, SummaryTextBox)
                        ReportHelpers.GetManagerRevokeAccountListSchedule(Node, lstSelectedAccountList)
                        iCount = 1
                        For Each strList As String In lstSelectedAccountList
                            ReportHelpers.MakeNormal(Space(1) & iCount & "." & strList & vbCrLf, SummaryTextBox)
                            iCount = iCount + 1
                        Next strList
                    Else
                        ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
                        ReportHelpers.MakeBold("Removed Security Principals:" & vbCrLf, SummaryTextBox)
                        ' For each share, GetRevokedShareAccount fills lstRemovedAccountList for
                        ' this task and share; numbering restarts at 1 under each share heading,
                        ' and "Nil" is printed when the list is empty.
                        For Each strList As String In lstSharedFolderList
                            Call ReportHelpers.GetRevokedShareAccount(Node.Name, strList, lstRemovedAccountList)
                            iCount = 1
                            ReportHelpers.MakeBold(Space(1) & strList & " Removed Accounts: " & vbCrLf, SummaryTextBox)

                            If lstRemovedAccountList.Count > 0 Then
                                For Each strAccountName As String In lstRemovedAccountList
                                    ' Removed-account lines use two spaces after the period.
                                    ReportHelpers.MakeNormal(Space(1) & iCount & "." & Space(2) & strAccountName & vbCrLf, SummaryTextBox)
                                    iCount = iCount + 1
                                Next strAccountName
                            Else
                                ReportHelpers.MakeNormal(Space(1) & "Nil" & vbCrLf, SummaryTextBox)
                            End If
                        Next
                    End If
                End If

                If blnApplyselectedtype = True Then

                    ' The options are read again into the same flags before the permission section
                    ' is written.
                    ReportHelpers.GetSelectedRevokeOptionsSchedule(Node, blnApplyexactperm, blnApplyselectedtype, blnApplybothtype, blnApplyAllAcetype, blnApplypermselected, blnRemoveallinstanceofperm, blnexact, blnOrphanedSIDsExist, blnReplaceallinstanceofperm)
                    ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
                    ReportHelpers.MakeBold("Permissions Selection Mode:" & vbCrLf, SummaryTextBox)
                    ' blnApplypermselected False means specific permissions were chosen, and they
                    ' are listed with their access types; True prints only "All permissions".
                    If blnApplypermselected = False Then
                        ReportHelpers.MakeNormal(Space(1) & "Seleted permissions and Access control type" & vbCrLf, SummaryTextBox)
                        ReportHelpers.GetManagerRevokePermissionsSchedule(Node, lstSelectedAcePerm)
                        If lstSelectedAcePerm.Count > 0 Then
                            ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
                            ReportHelpers.MakeBold("Selected Permissions:" & vbCrLf, SummaryTextBox)
                            iCount = 1
                            For Each strList As String In lstSelectedAcePerm
                                ReportHelpers.MakeNormal(Space(1) & iCount & "." & Space(1) & strList & vbCrLf, SummaryTextBox)
                                iCount = iCount + 1
                            Next strList
                        End If
                        ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
                        ReportHelpers.MakeBold("Access Control Type:" & vbCrLf, SummaryTextBox)
                        ReportHelpers.GetManagerRevokeAceListSchedule(Node, strRevokeAcestring)

                        ' Entries equal to "Both", in any letter case, are shown as "Allow and
                        ' Deny"; other entries are printed as they are.
                        For Each strrevoke As String In strRevokeAcestring
                            If String.Equals(strrevoke, "Both", StringComparison.InvariantCultureIgnoreCase) Then
                                ReportHelpers.MakeNormal(Space(1) & "Allow and Deny" & vbCrLf, SummaryTextBox)
                            Else
                                ReportHelpers.MakeNormal(Space(1) & strrevoke & vbCrLf, SummaryTextBox)
                            End If
                        Next

                        ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
                        ReportHelpers.MakeBold("Permissions Revoke Mode:" & vbCrLf, SummaryTextBox)

                        ' A revoke-mode line appears only when blnRemoveallinstanceofperm is set,
                        ' with blnexact choosing the match-exactly or with-permissions wording;
                        ' otherwise the heading stands alone.
                        If blnRemoveallinstanceofperm = True And blnexact = True Then
                            ReportHelpers.MakeNormal(Space(1) & "Revoke the Account only,if the Account's permissions should match to the selected permissions" & vbCrLf, SummaryTextBox)
                        ElseIf blnRemoveallinstanceofperm = True And blnexact = False Then
                            ReportHelpers.MakeNormal(Space(1) & "Revoke the Account with the selected permissions." & vbCrLf, SummaryTextBox)
                        End If
                    Else
                        ReportHelpers.MakeNormal(Space(1) & "All permissions" & vbCrLf, SummaryTextBox)
                    End If
                End If
            End If


            ' The replacement section is written independently of the selected-type block, for
            ' tasks that revoke and replace.
            If blnReplaceallinstanceofperm = True Then
                ReportHelpers.GetManagerReplaceSelectedEntriesForSchedule(Node, lstReplaceAccountSharefolderaccountList)
                ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
                ReportHelpers.MakeBold("Selected Account(s):" & vbCrLf, SummaryTextBox)
                ' The dictionary is keyed by lists, and the first item of each value list is the
                ' account; lstReplaceAccountList records names already printed, so values whose
                ' first items are X, X and Y print X and Y once each.
                For Each strList As KeyValuePair(Of List(Of String), List(Of String)) In lstReplaceAccountSharefolderaccountList
                    If Not lstReplaceAccountList.Contains(strList.Value.Item(0).ToString) Then
                        ReportHelpers.MakeNormal(Space(1) & strList.Value.Item(0).ToString & vbCrLf, SummaryTextBox)
                        lstReplaceAccountList.Add(strList.Value.Item(0).ToString)
                    End If
                Next strList

                'SelectedRevokePermissions
                ReportHelpers.GetManagerRevokePermissionsSchedule(Node, lstSelectedAcePerm)
                ' The permission list comes from the same getter used for the revoke permissions
                ' above.
                If lstSelectedAcePerm.Count > 0 Then
                    ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
                    ReportHelpers.MakeBold("Selected Permission(s):" & vbCrLf, SummaryTextBox)
                    iCount = 1
                    For Each strList As String In lstSelectedAcePerm
                        ReportHelpers.MakeNormal(Space(1) & iCount & "." & Space(1) & strList & vbCrLf, SummaryTextBox)
                        iCount = iCount + 1
                    Next strList
                End If

                ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
                ReportHelpers.MakeBold("Access Control Type:" & vbCrLf, SummaryTextBox)

                ' The replacement access type is one string, printed as the getter returns it.
                ReportHelpers.GetManagerReplaceAceOptionSchedule(Node, strReplaceAccountAceList)
                ReportHelpers.MakeNormal(Space(1) & strReplaceAccountAceList & vbCrLf, SummaryTextBox)

                ' The apply-to section is written only when the getter returns a non-empty name.
                ReportHelpers.GetManagerReplacePermApplyontooptionSchedule(Node, strReplaceapplytp, blnApplyToThisObj)
                If strReplaceapplytp <> String.Empty Then
                    ReportHelpers.MakeBold(vbCrLf, SummaryTextBox)
                    ReportHelpers.MakeBold("Apply to:" & vbCrLf, SummaryTextBox)
                    ReportHelpers.MakeNormal(Space(1) & strReplaceapplytp & vbCrLf, SummaryTextBox)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, " ", "LoadSearchSummaryforManager")
        End Try
    End Sub

    ''' <summary>
    ''' Handles a click on a tree node and is also called directly by DeleteTaskItem with a
    ''' synthetic event. A task node (non-empty Name) hides the grid, shows the task frame and
    ''' writes the grant or revoke summary; the root (empty Name) hides the summary and rebuilds the
    ''' grid.
    ''' </summary>
    Private Sub tvwEnterprise_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        Dim selectedNode As TreeNode
        selectedNode = e.Node
        Dim lstSummary As New List(Of String)
        ' SelectedNode is set from the clicked node because ShowLowerFrame and the other handlers
        ' read SelectedNode rather than e.Node.
        tvwEnterprise.SelectedNode = selectedNode
        If selectedNode.Name <> "" Then
            flxSchDetails.Visible = False
            ' ShowLowerFrame runs before the summary choice: it passes ReportType to the
            ' selection-properties lookup and then LoadTaskProperties sets sFixedDemographiText
            ' from ReportType, which the branch below compares.
            ShowLowerFrame()
            SummaryTextBox.Visible = True
            If sFixedDemographiText = "Grant Permissions" Then
                LoadSearchSummaryforGrantManager(selectedNode)
            ElseIf sFixedDemographiText = "Revoke Permissions" Then
                LoadSearchSummaryforRevokeManager(selectedNode)
            End If
        Else
            SummaryTextBox.Visible = False
            flxSchDetails.Visible = True
            ' Rebuilding the grid also hides the task frame and moves the grid back up to the
            ' tree's top through ManageFrameVisibility(False).
            FillFlexWithTaskDetails()
        End If
        GetNumberOfSelectedNodes()
    End Sub

    ''' <summary>
    ''' Resets the grid to iCount columns whose headers come from the tab-separated sSplitChar, but
    ''' only while a tree node is selected; with no selection the grid is left with no columns. For
    ''' example "Host" &amp; vbTab &amp; "Status" with iCount 2 gives headers Host and Status; when
    ''' there are fewer parts than columns the rest keep their default headers.
    ''' </summary>
    Private Sub FillFlexWithColumns(ByRef sSplitChar As String, ByRef iCount As Short)

        Dim splitValues() As String = Nothing
        Dim iIndex As Short
        Dim itemCount As Short
        With Me.flxSchDetails
            .ColumnCount = 0
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            If Not tvwEnterprise.SelectedNode Is Nothing Then
                .ColumnCount = iCount
                splitValues = sSplitChar.Split(vbTab)
                For iIndex = 0 To splitValues.GetLength(0) - 1
                    .Columns(iIndex).HeaderText = splitValues(iIndex)
                Next iIndex
                splitValues = Nothing
                itemCount = 300
            End If
        End With

    End Sub

    ''' <summary>
    ''' Fills the task frame for sTaskName: task name, report-type text, first schedule string and
    ''' run-as account from the JobScheduler object. It also sets sFixedDemographiText from
    ''' ReportType, which tvwEnterprise_NodeMouseClick relies on after ShowLowerFrame. When the
    ''' scheduler object cannot be set up it logs and returns before any label changes; when Job
    ''' fails, the schedule and run-as labels keep their earlier values.
    ''' </summary>
    Private Sub LoadTaskProperties(ByRef sTaskName As String)

        On Error Resume Next
        Dim ScheduleObj As Object
        Dim Task As Object = Nothing
        Dim TaskDetails As Object = Nothing
        Dim Schedules As Object = Nothing

        ScheduleObj = CreateObject("NTFSSecSuiteScheduleMgr.JobScheduler")
        ScheduleObj.ScheduleHandle = "NTFSSecSuiteScheduleMgrLIB_1286"
        If Err.Number <> 0 Then
            mGlob.WriteToLog(Err.Number, Err.Description, "frmScheduleTask", "LoadTaskProperties")
            Exit Sub
        End If
        If ReportType = ReportHelpers.PermissionCategory.PERMISSIONS_GRANT_PERMISSIONS Then
            sFixedDemographiText = "Grant Permissions"
        ElseIf ReportType = ReportHelpers.PermissionCategory.PERMISSIONS_REVOKE_PERMISSIONS Then
            sFixedDemographiText = "Revoke Permissions"
        End If
        Me.lblTaskName.Text = sTaskName
        Me.lblReportType.Text = sFixedDemographiText

        ' Under On Error Resume Next, the Err test right after Job decides whether the schedule
        ' and account are read.
        TaskDetails = ScheduleObj.Job(sTaskName)
        If Err.Number = 0 Then
            Schedules = TaskDetails.GetSchedules(Task)
            Me.txtSchedule.Text = Schedules(0)
            Me.lblRunAs.Text = TaskDetails.Account
        End If

        ScheduleObj = Nothing
        TaskDetails = Nothing

    End Sub

    ''' <summary>
    ''' Switches to the task view for the selected node: shows the task frame above the grid,
    ''' reinitialises the shared settings, looks up the task's report type and user/share selection
    ''' flags, then fills the frame labels through LoadTaskProperties.
    ''' </summary>
    Private Sub ShowLowerFrame()

        Dim itemCount As Short
        Dim selectedNode As TreeNode
        Dim dbObj As Object = Nothing
        Dim rst As Object = Nothing
        Dim objAnalyser As Object = Nothing
        Dim strReportName As String = String.Empty
        Dim strTableResName As String = String.Empty

        Me.Cursor = Cursors.WaitCursor
        ' Called before the window lock below, since ManageFrameVisibility releases the lock when
        ' it finishes.
        ManageFrameVisibility(True)

        Call ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32())
        mScheduleSettings.Initialize()

        selectedNode = Me.tvwEnterprise.SelectedNode
        Dim strTaskName As String = selectedNode.Text
        ' IIf evaluates both of its value arguments, so DbName and SingleSQLDbName are both called
        ' whatever the backend, and the one matching the backend is kept.
        Dim DBName As String = IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.Gobj_Manager_DataHandler.DbName("Schedule"), StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Schedule"))
        strTableResName = StartupModule.Gobj_Manager_DataHandler.GetTableResName("Schedule")
        ' The lookup receives ReportType and both selection-flag fields, which LoadTaskProperties
        ' and cmdEditServ_Click read afterwards.
        Call ReportHelpers.GetManagerScheduledReportUserAndShareListSelectionProperties(strTaskName, DBName, strTableResName, ReportType, mblnHasReportRequiringUsersListSelection, mblnHasReportRequiringSharesListSelection)
        selectedNode.Text = strTaskName

        ' LoadTaskProperties is given the node's text, the same task name used for the lookup
        ' above.
        Call LoadTaskProperties(Me.tvwEnterprise.SelectedNode.Text)


        mblnReLoadGrid = False
        If strReportName <> "Standard" Then
            objAnalyser = New NTFSManagerAnalyser.PermissionAnalyser
        End If
        itemCount = 0

        ' Releases the lock taken at the start.
        Call ReportHelpers.LockWindowUpdate(0&)

        Me.Cursor = Cursors.Default
        objAnalyser = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ReportHelpers.CloseRecordset(rst, True)
            ReportHelpers.CloseConnection(dbObj)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ReportHelpers.CloseRecordsetEx(rst)
            ReportHelpers.CloseDBConnectionEx(dbObj)
        End If

    End Sub

    ''' <summary>
    ''' Shows or hides the task-description frame and moves the grid to fit: when shown, the grid's
    ''' Top is the frame's height plus 3; when hidden, it starts at the tree's top. In both cases
    ''' its bottom stops 3 pixels above LineSep1, so with a frame height of 120 and LineSep1.Top of
    ''' 400 the grid gets Top 123 and Height 274. It ends with LockWindowUpdate(0), which releases
    ''' any lock a caller took, so callers invoke it before locking.
    ''' </summary>
    Private Sub ManageFrameVisibility(ByRef blnDirection As Boolean)

        With Me.flxSchDetails
            Call ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32())
            fraTaskDesc.Visible = blnDirection
            If blnDirection = True Then
                .Top = fraTaskDesc.Height + 3
                .Height = LineSep1.Top - .Top - 3
            Else
                .Top = tvwEnterprise.Top
                .Height = LineSep1.Top - .Top - 3
            End If
            Call ReportHelpers.LockWindowUpdate(0&)
            Me.Refresh()
        End With

    End Sub

    ''' <summary>
    ''' Opens an export folder in the Windows shell. Dir with the Directory and Hidden attributes
    ''' returns an empty string when nothing matches, which is reported as a task that may not have
    ''' run yet; any runtime error is logged and reported as an unavailable location.
    ''' </summary>
    Private Sub OpenExportFolder(ByRef sFolderToOpen As String)

        On Error GoTo ErrHandler
        If Len(Dir(sFolderToOpen, FileAttribute.Directory + FileAttribute.Hidden)) = 0 Then
            lblExportedFiles.Cursor = Cursors.Default
            MsgBox("Unable to locate the export directory:" & vbCrLf & sFolderToOpen & vbCrLf & "The task may not have run yet.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
            lblExportedFiles.Cursor = Cursors.Default
            Exit Sub
        End If
        ' Process.Start on a folder path opens it with the shell's default handler.
        Process.Start(sFolderToOpen)
        Exit Sub

ErrHandler:
        Dim lerrno As Integer = Err.Number
        Dim lErrDesc As String = Err.Description
        mGlob.WriteToLog(lerrno, lErrDesc, "frmScheduleTask", "OpenExportFolder")
        MsgBox("The export folder " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sFolderToOpen) & " refers to a location that is unavailable.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
        Exit Sub

    End Sub

    ''' <summary>
    ''' Shows the TaskStatus.txt file from the newest run of an export folder in TaskProgressDialog.
    ''' The path is built as folder\latest subfolder\TaskStatus.txt, so "D:\Out\Weekly" with latest
    ''' subfolder "Run2" becomes "D:\Out\Weekly\Run2\TaskStatus.txt". Because sFolderToOpen is
    ''' ByRef, the caller's variable ends up holding that file path, and the later messages show it.
    ''' </summary>
    Private Sub OpenExportStatusFile(ByRef sFolderToOpen As String)

        On Error GoTo ErrHandler
        If Len(Dir(sFolderToOpen, FileAttribute.Directory + FileAttribute.Hidden)) = 0 Then
            lblExportedFiles.Cursor = Cursors.Default
            MsgBox("Unable to locate the export directory:" & vbCrLf & sFolderToOpen & vbCrLf & "The task may not have run yet.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
            lblExportedFiles.Cursor = Cursors.Default
            Exit Sub
        End If
        If String.IsNullOrEmpty(ReportHelpers.ReportName) Then
            sFolderToOpen = sFolderToOpen & "\" & GetLatestTimeStampFolder(sFolderToOpen) & "\" & "TaskStatus.txt"

        Else
            sFolderToOpen = sFolderToOpen & "\" & GetLatestTimeStampFolder(sFolderToOpen) & "\" & "TaskStatus.txt"
        End If
        If System.IO.File.Exists(sFolderToOpen) = False Then
            lblExportedFiles.Cursor = Cursors.Default
            MsgBox("Unable to locate the task status file:" & vbCrLf & sFolderToOpen & vbCrLf & "The task may not have run yet.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
            lblExportedFiles.Cursor = Cursors.Default
            Exit Sub
        End If
        ' ShowDialog blocks until the dialog closes; the dialog is given the full status-file
        ' path.
        Dim objProgressDialogue As NTFSSECURITYMANAGEMENTSUITE.TaskProgressDialog = New NTFSSECURITYMANAGEMENTSUITE.TaskProgressDialog(sFolderToOpen)
        objProgressDialogue.ShowDialog()
        objProgressDialogue = Nothing
        Exit Sub

ErrHandler:
        Dim lerrno As Integer = Err.Number
        Dim lErrDesc As String = Err.Description
        mGlob.WriteToLog(lerrno, lErrDesc, "frmScheduleTask", "OpenExportStatusFile")
        MsgBox("The export folder " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sFolderToOpen) & " refers to a location that is unavailable.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
        Exit Sub

    End Sub

    ''' <summary>
    ''' Same checks as OpenExportStatusFile, but opens the file with its default application and can
    ''' target a different file: with no sTaskInfo it is TaskStatus.txt, otherwise
    ''' TaskInfo(sTaskInfo).txt, so sTaskInfo "Errors" gives TaskInfo(Errors).txt inside the newest
    ''' subfolder.
    ''' </summary>
    Private Sub OpenExportStatusFile_Analyze(ByRef sFolderToOpen As String, Optional ByVal sTaskInfo As String = Nothing)

        On Error GoTo ErrHandler
        If Len(Dir(sFolderToOpen, FileAttribute.Directory + FileAttribute.Hidden)) = 0 Then
            lblExportedFiles.Cursor = Cursors.Default
            MsgBox("Unable to locate the export directory:" & vbCrLf & sFolderToOpen & vbCrLf & "The task may not have run yet.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
            lblExportedFiles.Cursor = Cursors.Default
            Exit Sub
        End If
        If String.IsNullOrEmpty(sTaskInfo) = True Then
            sFolderToOpen = sFolderToOpen & "\" & GetLatestTimeStampFolder(sFolderToOpen) & "\" & "TaskStatus.txt"
        Else
            sFolderToOpen = sFolderToOpen & "\" & GetLatestTimeStampFolder(sFolderToOpen) & "\" & "TaskInfo(" & sTaskInfo & ").txt"
        End If
        If System.IO.File.Exists(sFolderToOpen) = False Then
            lblExportedFiles.Cursor = Cursors.Default
            MsgBox("Unable to locate the task status file:" & vbCrLf & sFolderToOpen & vbCrLf & "The task may not have run yet.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
            lblExportedFiles.Cursor = Cursors.Default
            Exit Sub
        End If
        Process.Start(sFolderToOpen)
        Exit Sub

ErrHandler:
        Dim lerrno As Integer = Err.Number
        Dim lErrDesc As String = Err.Description
        mGlob.WriteToLog(lerrno, lErrDesc, "frmScheduleTask", "OpenExportStatusFile")
        MsgBox("The export folder " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sFolderToOpen) & " refers to a location that is unavailable.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
        Exit Sub

    End Sub

    ''' <summary>
    ''' Opens the newest run subfolder of an export folder in the shell. When the folder has no
    ''' subfolders, GetLatestTimeStampFolder returns "", the path becomes the folder followed by a
    ''' backslash, Directory.Exists still finds it, and the export folder itself is opened.
    ''' </summary>
    Private Sub OpenExportFolder_Analyze(ByRef sFolderToOpen As String, Optional ByVal sTaskInfo As String = Nothing)

        On Error GoTo ErrHandler
        If Len(Dir(sFolderToOpen, FileAttribute.Directory + FileAttribute.Hidden)) = 0 Then
            lblExportedFiles.Cursor = Cursors.Default
            MsgBox("Unable to locate the export directory:" & vbCrLf & sFolderToOpen & vbCrLf & "The task may not have run yet.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
            lblExportedFiles.Cursor = Cursors.Default
            Exit Sub
        End If
        If String.IsNullOrEmpty(sTaskInfo) = True Then
            sFolderToOpen = sFolderToOpen & "\" & GetLatestTimeStampFolder(sFolderToOpen)
        Else
            sFolderToOpen = sFolderToOpen & "\" & GetLatestTimeStampFolder(sFolderToOpen)
        End If
        If System.IO.Directory.Exists(sFolderToOpen) = False Then
            lblExportedFiles.Cursor = Cursors.Default
            MsgBox("Unable to locate the export folder:" & vbCrLf & sFolderToOpen & vbCrLf & "The task may not have run yet.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
            lblExportedFiles.Cursor = Cursors.Default
            Exit Sub
        End If
        Process.Start(sFolderToOpen)
        Exit Sub

ErrHandler:
        Dim lerrno As Integer = Err.Number
        Dim lErrDesc As String = Err.Description
        mGlob.WriteToLog(lerrno, lErrDesc, "frmScheduleTask", "OpenExportStatusFile")
        MsgBox("The export folder " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sFolderToOpen) & " refers to a location that is unavailable.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, mVariables.GStr_MsgCap)
        Exit Sub

    End Sub
    ''' <summary>
    ''' Returns the name, not the full path, of the subfolder of path that sorts last under
    ''' CompareFolderDates, or "" when there are no subfolders or anything fails, such as a missing
    ''' folder; failures are logged, not raised.
    ''' </summary>
    Private Function GetLatestTimeStampFolder(ByVal path As String) As String
        Dim latestDate As String = String.Empty
        Try
            Dim dirStr As [String]() = Directory.GetDirectories(path)
            Array.Sort(dirStr, New NTFSSECURITYMANAGEMENTSUITE.CompareFolderDates)
            If dirStr.Length > 0 Then
                latestDate = CStr(dirStr.GetValue(dirStr.Length - 1))
                ' DirectoryInfo.Name strips the parent path, so "D:\Out\Weekly\Run2" yields "Run2"
                ' for the callers to append.
                Dim dr As New DirectoryInfo(latestDate)
                latestDate = dr.Name
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "FrmSchedule", "GetLatestTimeStampFolder")
        End Try
        Return latestDate
    End Function

    ''' <summary>
    ''' Reads [Export Format] for sTaskName from tblManagerScheduledReports in the database
    ''' sDatabase and writes it to the ByRef strExportFormat, which is left unchanged when the
    ''' connection or recordset does not open. On SQL Server the table name is built from the shared
    ''' prefix and strTableResName.
    ''' </summary>
    Private Function GetTaskInformation(ByRef sTaskName As String, ByRef sDatabase As String, ByRef strExportFormat As String, ByVal strTableResName As String) As Boolean

        Dim blnWasOpened As Boolean = False
        Dim blnRsOpen As Boolean = False
        Dim db As Object = Nothing
        Dim Rst As Object = Nothing


        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            db = CreateObject("ADODB.Connection")
            blnWasOpened = ReportHelpers.OpenConnection(db, sDatabase)
        Else
            blnWasOpened = ReportHelpers.OpenDBConnectionEx(db, sDatabase)
        End If

        If blnWasOpened Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Rst = CreateObject("ADODB.Recordset")
                blnRsOpen = ReportHelpers.OpenRecordSet(Rst, "Select [Export Format] from [tblManagerScheduledReports] where taskname=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName), db, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            Else
                blnRsOpen = mGlob.OpenRecordsetEx(db, Rst, "Select [Export Format] from [" & ADConnectionManager.GetSQLTablesName & _
                                            strTableResName & "tblManagerScheduledReports] where taskname=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
            End If
            If blnRsOpen Then
                strExportFormat = CStr(Rst("Export Format").value)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(Rst, True)
                Else
                    ReportHelpers.CloseRecordsetEx(Rst)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(db)
            Else
                ReportHelpers.CloseDBConnectionEx(db)
            End If
        End If

        Rst = Nothing

    End Function

    ''' <summary>
    ''' Deletes the task picked either from the selected task node or, with the root selected, from
    ''' column 0 of the grid's selected row. After a Yes/No confirmation that defaults to No, it
    ''' removes the task from the scheduler and the database, rebuilds the tree and grid, resets the
    ''' buttons and removes the task from Schedules.XML; an empty name does nothing.
    ''' </summary>
    Private Sub DeleteTaskItem(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelServ.Click

        Dim strTaskName As String = ""

        If tvwEnterprise.SelectedNode.Name <> "" Then
            strTaskName = tvwEnterprise.SelectedNode.Text
        Else
            ' In the root view the grid's selected row, set by FillFlexWithTaskDetails, supplies
            ' the name.
            If flxSchDetails.SelectedRows(0).Cells(0).Value <> "" Then strTaskName = flxSchDetails.SelectedRows(0).Cells(0).Value
        End If
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strTaskName) Then
            If MsgBox("Are you sure you want to delete the task '" & strTaskName & "'?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, mVariables.GStr_MsgCap) = MsgBoxResult.No Then Exit Sub

            ' The task is deleted before the tree is rebuilt so the new tree no longer lists it.
            Call DeleteScheduledTask(strTaskName)
            Call FillTreeWithTasks()
            ' The root is selected and the click handler invoked directly with MouseButtons.None,
            ' so its root branch rebuilds the grid from the updated database.
            tvwEnterprise.SelectedNode = tvwEnterprise.Nodes.Item(0)
            Call tvwEnterprise_NodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            ' GetNodeCount(True) counts the root and all its descendants, so a count of 1 or less
            ' means only the root is left and edit and delete are disabled; the root plus one
            ' remaining task gives 2 and keeps them enabled.
            ManageRowsVisibility(tvwEnterprise.GetNodeCount(True) <= 1)
            Dim sSchedulesFileName As String = "Schedules.XML"
            ' The XML file is located under the current path through mGlob.CurrentPath, and the
            ' task's entry is removed after the database cleanup.
            mGlob.RemoveFromTaskXML(mGlob.CurrentPath(sSchedulesFileName, True), strTaskName)
        End If


    End Sub

    ''' <summary>
    ''' Removes a task from the JobScheduler object and deletes its rows, matched on [TaskName],
    ''' from each listed settings table of the grant and revoke managers. A scheduler error is
    ''' cleared rather than reported, so the database cleanup runs even when the scheduler no longer
    ''' has the task. The Access branch works on the NTFSManagerInfo.src file under the current
    ''' path; the SQL Server branch works on ADConnectionManager's database with "Info"-prefixed
    ''' table names.
    ''' </summary>
    Private Sub DeleteScheduledTask(ByRef sTaskName As String)

        On Error Resume Next
        Dim ScheduleObj As Object
        With Me.flxSchDetails

            ScheduleObj = CreateObject("NTFSSecSuiteScheduleMgr.JobScheduler")
            ScheduleObj.ScheduleHandle = "NTFSSecSuiteScheduleMgrLIB_1286"
            ScheduleObj.DeleteTask(sTaskName)
            If Err.Number <> 0 Then
                Call Err.Clear()
            End If
            ScheduleObj = Nothing
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                Call ReportHelpers.DeleteTableRows("tblScheduleMain", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblSchedules", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblManagerScheduledReports", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblHostsListForObjectEnum", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblManagerSharedFoldersList", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblManagerAccountsList", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblManagerPermissions", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblManagerAceTypes", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblManagerApplyontoOption", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblManagerSelectedApplyRules", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblRevokeManageroptions", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblRevokeManagerOrphanedSIDs", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblRevokeManagerSharedFoldersList", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblRevokeManagerAccountsList", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblRevokeManagerPermissions", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblRevokeManagerAceTypes", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblRevokeManagerFolderSearch", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                Call ReportHelpers.DeleteTableRows("tblRevokeManagerFolderLevels", mGlob.CurrentPath("NTFSManagerInfo.src", True), "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
            Else
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblScheduleMain]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblSchedules]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblManagerScheduledReports]", ADConnectionManager.GetSQLDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblHostsListForObjectEnum]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblManagerSharedFoldersList]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblManagerAccountsList]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblManagerAceTypes]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblManagerApplyontoOption]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblManagerSelectedApplyRules]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblRevokeManageroptions]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblRevokeManagerOrphanedSIDs]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblRevokeManagerSharedFoldersList]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblRevokeManagerAccountsList]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblRevokeManagerAceTypes]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblRevokeManagerFolderSearch]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
                ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "InfotblRevokeManagerFolderLevels]", ADConnectionManager.GetSQLDBName, "[TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sTaskName))
            End If
            ' The grid has not been refreshed yet and still holds the deleted task's row, so a
            ' RowCount of 1 or less means no task remains; DeleteTaskItem sets the buttons again
            ' from the tree afterwards.
            ManageRowsVisibility((flxSchDetails.RowCount <= 1))
        End With
        ScheduleObj = Nothing

    End Sub

    Private Sub flxSchDetails_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

    End Sub

    Private Sub flxSchDetails_CellMouseMoveEmpty(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)

    End Sub

    ''' <summary>
    ''' Opens the export folder of the selected task: the stored export path with the task name
    ''' appended, adding a backslash only when the path does not already end with one, so "D:\Out"
    ''' and "D:\Out\" both become "D:\Out\Weekly" for a task named Weekly. An empty stored path
    ''' yields "\Weekly", which then goes to the existence check.
    ''' </summary>
    Private Sub lblExportedFiles_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblExportedFiles.Click

        Dim strExportFolder As String
        strExportFolder = GetExportFilesLocation(tvwEnterprise.SelectedNode.Text)
        If Strings.Right(strExportFolder, 1) <> "\" Then
            strExportFolder = strExportFolder & "\" & tvwEnterprise.SelectedNode.Text
        Else
            strExportFolder = strExportFolder & tvwEnterprise.SelectedNode.Text
        End If
        OpenExportFolder(strExportFolder)

    End Sub
    ''' <summary>
    ''' Like lblExportedFiles_Click, but only when the stored export path is not blank, and it shows
    ''' the task's status file from the newest run instead of the folder.
    ''' </summary>
    Private Sub lblExportedFiles_Click_Analyze(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Dim strExportFolder As String
        Dim sTaskName As String = tvwEnterprise.SelectedNode.Text

        strExportFolder = GetExportFilesLocation(sTaskName)

        If Len(Trim(strExportFolder)) > 0 Then
            If Strings.Right(strExportFolder, 1) <> "\" Then
                strExportFolder = strExportFolder & "\" & sTaskName
            Else
                strExportFolder = strExportFolder & sTaskName
            End If
            OpenExportStatusFile(strExportFolder)
        End If

    End Sub

    ''' <summary>
    ''' Handles clicks on grid cell content; header clicks (RowIndex -1) are ignored. In the root
    ''' view only column 4, the change-log link, reacts, opening the export folder of that row's
    ''' task. Otherwise a click counts only while CellMouseMove has set the hand cursor: column 6
    ''' opens the newest run folder, column 5 opens the status file when an export path is stored,
    ''' and clicks that fall past these open frmReportHosts for the selected task.
    ''' </summary>
    Private Sub flxSchDetails_CellMouseClick(sender As Object, e As DataGridViewCellEventArgs) Handles flxSchDetails.CellContentClick


        Dim sCaption As String
        Dim sLogFile As String
        If e.RowIndex >= 0 Then

            ' The root node carries the "tasks" image key and task nodes carry "task", so this
            ' tells the all-tasks grid from a single task's view.
            If tvwEnterprise.SelectedNode.ImageKey = "tasks" Then
                If e.ColumnIndex = 4 Then
                    sCaption = Me.flxSchDetails.Rows(e.RowIndex).Cells(0).Value
                    sLogFile = GetExportFilesLocation(sCaption)
                    If Len(Trim(sLogFile)) > 0 Then
                        If Strings.Right(sLogFile, 1) <> "\" Then
                            sLogFile = sLogFile & "\" & sCaption
                        Else
                            sLogFile = sLogFile & sCaption
                        End If
                        OpenExportFolder(sLogFile)
                    End If
                End If
            Else
                ' Not (Cursor <> Hand) is true only while the grid shows the hand cursor.
                If Not (Me.flxSchDetails.Cursor <> Cursors.Hand) Then
                    ' Columns 1 and 2 go straight to the report-hosts dialog, as does column 5
                    ' when no export path is found.
                    If e.ColumnIndex <> 1 AndAlso e.ColumnIndex <> 2 Then
                        If e.ColumnIndex = 5 Then
                            sCaption = tvwEnterprise.SelectedNode.Text
                            sLogFile = GetExportFilesLocation(sCaption)
                            If Len(Trim(sLogFile)) > 0 Then
                                If Strings.Right(sLogFile, 1) <> "\" Then
                                    sLogFile = sLogFile & "\" & sCaption
                                Else
                                    sLogFile = sLogFile & sCaption
                                End If
                                OpenExportStatusFile(sLogFile)
                                Exit Sub
                            End If
                        ElseIf e.ColumnIndex = 6 Then
                            sCaption = tvwEnterprise.SelectedNode.Text
                            sLogFile = GetExportFilesLocation(sCaption)
                            OpenExportFolder_Analyze(sLogFile)
                            Exit Sub
                        End If
                    End If


                    My.Forms.frmReportHosts.gstrReportID = Nothing
                    My.Forms.frmReportHosts.gblnIsForSchdule = False
                    ' The node's Tag, the first letter of TaskType, selects revoke for "S" and
                    ' grant otherwise; CInt turns the Object from IIf into an Integer.
                    My.Forms.frmReportHosts.gTaskType = CInt(IIf(tvwEnterprise.SelectedNode.Tag = "S", ReportHelpers.PermissionType.PermissionTypeRevoke, ReportHelpers.PermissionType.PermissionTypeGrant))
                    ' The report title comes from column 0 of the grid's current row and the task
                    ' name from the selected node.
                    My.Forms.frmReportHosts.gstrReportTitle = flxSchDetails.CurrentRow.Cells(0).Value
                    My.Forms.frmReportHosts.gstrTaskName = tvwEnterprise.SelectedNode.Text
                    My.Forms.frmReportHosts.ShowDialog(Me)
                    ' Setting the default instance to Nothing discards the dialog, so the next use
                    ' of My.Forms.frmReportHosts creates a fresh form with fresh fields.
                    My.Forms.frmReportHosts = Nothing

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Chooses the grid cursor per cell, which also gates clicks: flxSchDetails_CellMouseClick
    ''' reacts in the task view only while the hand cursor shows. The tooltip is cleared on every
    ''' move.
    ''' </summary>
    Private Sub flxSchDetails_CellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles flxSchDetails.CellMouseMove

        On Error Resume Next
        Dim myGraphics As System.Drawing.Graphics

        myGraphics = flxSchDetails.CreateGraphics()
        myGraphics.Dispose()
        Me.ToolTip1.SetToolTip(flxSchDetails, String.Empty)
        With Me.flxSchDetails

            ' Root view: only column 4 below the header shows the hand.
            If Me.tvwEnterprise.Nodes(0).IsSelected = True Then
                If e.ColumnIndex = 4 And Not e.RowIndex = -1 Then
                    .Cursor = Cursors.Hand
                Else
                    .Cursor = Cursors.Default
                End If
            Else
                ' And binds tighter than Or, so the header-row test applies only to column 6;
                ' columns 1, 2 and 5 show the hand on the header row too.
                If e.ColumnIndex = 1 Or e.ColumnIndex = 2 Or e.ColumnIndex = 5 Or e.ColumnIndex = 6 And Not e.RowIndex = -1 Then
                    .Cursor = Cursors.Hand
                Else
                    .Cursor = Cursors.Default
                End If
            End If
        End With
        ' Clears any error left by On Error Resume Next so it does not linger in Err.
        Err.Clear()

    End Sub

    ''' <summary>
    ''' Opens the grant or revoke wizard to edit the task picked from the selected node or, in the
    ''' root view, from the grid's selected row. It looks up the task's report type and export
    ''' format, prepares mScheduleSettings in Edit mode, moves the stored task data for the matching
    ''' wizard, and shows that wizard modally unless the export format is "Archive". When the
    ''' settings come back dirty, the task frame or the grid is reloaded; errors clear the status
    ''' text and are logged.
    ''' </summary>
    Private Sub cmdEditServ_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditServ.Click

        On Error GoTo ErrHandler
        Dim blnForSchedule As Boolean = True
        Dim reportname As String
        Dim strTableResName As String = String.Empty
        Dim strExportFormat As String = String.Empty
        If tvwEnterprise.SelectedNode.Name <> "" Then
            reportname = tvwEnterprise.SelectedNode.Text
        Else
            reportname = CStr(flxSchDetails.SelectedRows(0).Cells(0).Value)
        End If
        My.Forms.MainForm.msg.Text = "Loading details of " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(reportname) & "..."

        ' IIf calls both DbName and SingleSQLDbName before keeping the one for the current
        ' backend.
        Dim DBName As String = IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.Gobj_Manager_DataHandler.DbName("Schedule"), StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Schedule"))
        strTableResName = StartupModule.Gobj_Manager_DataHandler.GetTableResName("Schedule")
        ' Nothing is passed for the two selection flags, so the values copied into the settings
        ' below are the ones last stored by ShowLowerFrame.
        ReportHelpers.GetManagerScheduledReportUserAndShareListSelectionProperties(reportname, DBName, strTableResName, ReportType, Nothing, Nothing)
        ' mScheduleSettings.TaskExportFormat is passed to a ByRef parameter, so Visual Basic
        ' copies the value GetTaskInformation writes back into the property when the call returns.
        GetTaskInformation(reportname, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.Gobj_Manager_DataHandler.DbName("Schedule"), StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Schedule")), mScheduleSettings.TaskExportFormat, strTableResName)

        mScheduleSettings.Initialize()

        mScheduleSettings.Mode = "Edit"
        mScheduleSettings.TaskName = reportname
        mScheduleSettings.HasReportRequiringSharesListSelection = mblnHasReportRequiringSharesListSelection
        mScheduleSettings.HasReportRequiringUsersListSelection = mblnHasReportRequiringUsersListSelection
        mScheduleSettings.ScheduledPermissionCategory = ReportType

        ' The data move runs for either category before the export format is checked, so it also
        ' happens for an "Archive" task that opens no wizard; an unknown category moves nothing.
        If mScheduleSettings.ScheduledPermissionCategory = ReportHelpers.PermissionCategory.PERMISSIONS_GRANT_PERMISSIONS Then
            My.Forms.GrantPermissionWizard.ScheduleTaskName = "Grant Permissions"
            My.Forms.GrantPermissionWizard.blnEditSchedule = blnForSchedule
            ReportHelpers.MoveDataForGrantTask("Temp", mScheduleSettings)
        ElseIf mScheduleSettings.ScheduledPermissionCategory = ReportHelpers.PermissionCategory.PERMISSIONS_REVOKE_PERMISSIONS Then
            My.Forms.RevokePermissionWizard.ScheduleTaskName = "Revoke Permissions"
            My.Forms.RevokePermissionWizard.blnEditSchedule = blnForSchedule
            ReportHelpers.MoveDataForRevokeTask("Temp", mScheduleSettings)
        End If

        ' An "Archive" export format skips the wizard and only repaints.
        If mScheduleSettings.TaskExportFormat = "Archive" Then
            Refresh()
        ElseIf mScheduleSettings.ScheduledPermissionCategory = ReportHelpers.PermissionCategory.PERMISSIONS_GRANT_PERMISSIONS Then
            My.Forms.GrantPermissionWizard.gTaskSettings = mScheduleSettings

            My.Forms.GrantPermissionWizard.ShowDialog()
            ' Clearing the default instance makes the next edit create a new wizard form.
            My.Forms.GrantPermissionWizard = Nothing
            Refresh()
        ElseIf mScheduleSettings.ScheduledPermissionCategory = ReportHelpers.PermissionCategory.PERMISSIONS_REVOKE_PERMISSIONS Then
            My.Forms.RevokePermissionWizard.gTaskSettings = mScheduleSettings

            My.Forms.RevokePermissionWizard.ShowDialog()
            My.Forms.RevokePermissionWizard = Nothing
            Refresh()
        End If

        ' IsDirty on the shared settings decides whether to reload: the task frame when a task
        ' node is selected, else the whole grid.
        If mScheduleSettings.IsDirty = True Then
            If tvwEnterprise.SelectedNode.Name <> "" Then
                Call ShowLowerFrame()
            Else
                Call FillFlexWithTaskDetails()
            End If
        End If
        Exit Sub
ErrHandler:
        My.Forms.MainForm.msg.Text = vbNullString
        mGlob.WriteToLog(Err.Number, Err.Description, "frmScheduleTask", "cmdEditServ_Click")

    End Sub

End Class
End Namespace
