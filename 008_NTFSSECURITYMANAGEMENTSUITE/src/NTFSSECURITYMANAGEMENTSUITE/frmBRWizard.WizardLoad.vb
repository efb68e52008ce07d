' Prepares the built-in report wizard when the form loads. It resets step counters and working
' tables, checks the report and enumerator database tables for the configured back end, and picks
' the starting page. When the form opens for one preselected report, the number inside the report
' key sets how many steps the wizard has, and the first Next click is raised in code. Otherwise
' the report-selection page is shown, with a tree built from the report titles of the chosen
' category. BRSelectionInfoObject must be set before the form loads, because both paths read it.
Imports vb = Microsoft.VisualBasic
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.clsConstants
Imports NtfsSecurityReports
Imports Pelvera.Windows.Application.UI
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizard
    Inherits System.Windows.Forms.Form

    Friend WithEvents HeaderPicture As System.Windows.Forms.PictureBox
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents FooterPicture As System.Windows.Forms.PictureBox
    Friend WithEvents MainLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ButtonLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents fraServer As System.Windows.Forms.Panel
    Public WithEvents optDomServers0 As System.Windows.Forms.RadioButton
    Public WithEvents fraCriteria As System.Windows.Forms.Panel
    Public WithEvents frCriteria1 As System.Windows.Forms.GroupBox
    Public WithEvents tvwCriteria1 As System.Windows.Forms.TreeView
    Public WithEvents frCriteria2 As System.Windows.Forms.GroupBox
    Public WithEvents optInput2 As System.Windows.Forms.RadioButton
    Public WithEvents optInput1 As System.Windows.Forms.RadioButton
    Public WithEvents txtInput As System.Windows.Forms.TextBox
    Public WithEvents cboInput As System.Windows.Forms.ComboBox
    Public WithEvents optInput0 As System.Windows.Forms.RadioButton
    Public WithEvents tvwCriteria2 As System.Windows.Forms.TreeView
    Public WithEvents lblInput As System.Windows.Forms.Label
    Public WithEvents fraGroupsList As System.Windows.Forms.Panel
    Public WithEvents cmdRemove As System.Windows.Forms.Button
    Public WithEvents Frame_2 As System.Windows.Forms.GroupBox
    Public WithEvents Frame2 As System.Windows.Forms.Panel
    Public WithEvents txtDomName As System.Windows.Forms.TextBox
    Public WithEvents optDom0 As System.Windows.Forms.RadioButton
    Public WithEvents optDom1 As System.Windows.Forms.RadioButton
    Public WithEvents lblName As System.Windows.Forms.Label
    Public WithEvents Frame3 As System.Windows.Forms.GroupBox
    Public WithEvents txtAcctName As System.Windows.Forms.TextBox
    Public WithEvents optAcctType2 As System.Windows.Forms.RadioButton
    Public WithEvents optAcctType1 As System.Windows.Forms.RadioButton
    Public WithEvents optAcctType0 As System.Windows.Forms.RadioButton
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents cmdAdd As System.Windows.Forms.Button
    Public WithEvents tvwAccounts As System.Windows.Forms.TreeView
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents fraReportSelection As System.Windows.Forms.Panel
    Public WithEvents tvwBuiltinReports As System.Windows.Forms.TreeView
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents ActionButton As System.Windows.Forms.Button
    Friend WithEvents SecondActionButton As System.Windows.Forms.Button
    Friend WithEvents HintToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents StatusToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents ServerSelectButton As System.Windows.Forms.Button
    Friend WithEvents ProfileComboBox As System.Windows.Forms.ComboBox
    Public WithEvents optDomServers2 As System.Windows.Forms.RadioButton
    Public WithEvents optDomServers1 As System.Windows.Forms.RadioButton
    Public WithEvents tvwDomServers As System.Windows.Forms.TreeView
    Friend WithEvents DetailPanel As System.Windows.Forms.Panel
    Friend WithEvents ReportGrid As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' Declared WithEvents so that Handles clauses on this form can bind to the events of the
    ''' progress dialog and the status updater; neither is assigned in this code.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As ProgressDialogController

    Private WithEvents Updater As ProcessStatusUpdater

    ''' <summary>
    ''' Stores the report choice that Load reads through ReportKey, ReportName and ReportCategory;
    ''' if it is never set, LoadWizard fails on the first of those reads.
    ''' </summary>
    Public WriteOnly Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
        Set(ByVal value As BuiltinReportSelectionInfo)
            _reportSelection = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _isAllDomains. True sends LoadWizard down the preselected-report path, and False
    ''' shows the report-selection page.
    ''' </summary>
    Public Property IsInputFromActionPane() As Boolean
        Get
            Return _isAllDomains
        End Get
        Set(ByVal value As Boolean)
            _isAllDomains = value
        End Set
    End Property

#Region " "

    ''' <summary>
    ''' Empty handler, so activating the form has no effect.
    ''' </summary>
    Private Sub HandleNoOp(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    End Sub
#End Region

    ''' <summary>
    ''' Runs on Load. The step counters and _maxStep are set before the step label and caption are
    ''' built from them.
    ''' </summary>
    Private Sub LoadWizard(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        tvwBuiltinReports.ImageList = My.Forms.MainForm.ImgListTvw
        tvwDomServers.ImageList = Nothing

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        ConfigureServerGrid()


        ' Both tables in the file resolved by CurrentPath are emptied on every load, before any
        ' later step runs.
        ReportHelpers.DeleteTableRows("tblDomains", mGlob.CurrentPath("NTFSSAMain.lst", True), "")
        ReportHelpers.DeleteTableRows("tblServers", mGlob.CurrentPath("NTFSSAMain.lst", True), "")

        ' Reset here so that HasPrinter below decides the final value.
        _isCancelled = False


        HasPrinter()

        _criteriaCount = 0
        _checkedChildCount = 0
        _checkedGroupCount = 0


        ' The wizard starts at step 1 of 3; on the action-pane path, _maxStep can change below
        ' according to the report number.
        _currentStep = 1

        _maxStep = 3

        _isFinishing = False

        tvwDomServers.Enabled = False

        ' The Reports tables are checked only for an Access or SQL Server back end; any other back
        ' end skips the check.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            StartupModule.GObj_DataHandler.CheckDb("Reports")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            StartupModule.GObj_DataHandler.CheckSQLDBTables("Reports")
        End If


        If IsInputFromActionPane Then


            Dim intCount As Integer


            ' An empty key leaves intCount at 0, which falls in the first band. Otherwise "Report"
            ' is removed and the rest converts implicitly to Integer, so "Report150" gives 150;
            ' any other non-numeric text raises a conversion error.
            If _reportSelection.ReportKey <> "" Then
                intCount = Replace(_reportSelection.ReportKey, "Report", "")
            End If

            ' Bands: below 100 gives 3 steps, 101 to 199 gives 4, 201 to 220 gives 3 and 221 to
            ' 299 gives 5. Exactly 100, exactly 200, or 300 and above fall through to 2.
            If intCount < 100 Then
                _maxStep = 3
            ElseIf intCount > 100 And intCount < 200 Then

                _maxStep = 4
            ElseIf intCount > 200 And intCount < 300 Then


                If intCount > 220 Then
                    _maxStep = 5
                Else

                    _maxStep = 3
                End If
            Else

                _maxStep = 2

            End If


            ' This path shows both numbers one lower than the internal values, so _currentStep 1
            ' with _maxStep 4 reads "Step 0 of 3".
            lblInfo.Text = "Step " & _currentStep - 1 & " of " & _maxStep - 1

            UpdateStepCaption()

        Else

            lblInfo.Text = "Step " & _currentStep & " of " & _maxStep

            UpdateStepCaption()

        End If


        ' cmdOK and cmdCancel are reused as Back and Next. Both start disabled, and only the
        ' action-pane path turns Next back on.
        cmdOK.Text = "&Back"
        cmdCancel.Text = "&Next"

        cmdOK.Enabled = False
        cmdCancel.Enabled = False


        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            StartupModule.GObj_DataHandler.CheckDb("Enumerator")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
        End If


        ' A single dot is the starting value before any report has been picked.
        _previousReportKey = "."

        If IsInputFromActionPane Then

            fraServer.Visible = False
            fraCriteria.Visible = False

            fraReportSelection.Visible = False
            Me.Text = "Built-in report Wizard (" & _reportSelection.ReportName & ")"
            cmdCancel.Enabled = True


            ReportHelpers.LoadSavedProfiles(ProfileComboBox)

            ' This stays active for the rest of LoadWizard. An error raised in GoToNextStep or in
            ' the server-button code below is ignored, and execution continues with the next
            ' statement.
            On Error Resume Next

            ' Passing cmdCancel, now labelled Next, as the sender runs the step-advance handler as
            ' if the user had clicked Next, while all selection panels are hidden.
            GoToNextStep(cmdCancel, New System.EventArgs)


        Else
            fraServer.Visible = False
            fraGroupsList.Visible = False
            fraCriteria.Visible = False
            fraReportSelection.Visible = True
            ReportHelpers.LoadSavedProfiles(ProfileComboBox)

            ' On a fresh tree, Nodes(0) is the category root added by LoadReportTree, so after
            ' expansion the selection rests on that root.
            LoadReportTree(_reportSelection.ReportCategory)

            tvwBuiltinReports.ExpandAll()
            tvwBuiltinReports.SelectedNode = tvwBuiltinReports.Nodes(0)
            UpdateStepCaption()

        End If

        ' The server picker is shown only in AD enumeration mode, and it is enabled only while
        ' optDomServers1 is checked.
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
            ServerSelectButton.Visible = True
            If optDomServers1.Checked = True Then
                ServerSelectButton.Enabled = True
            Else
                ServerSelectButton.Enabled = False
            End If
        Else
            ServerSelectButton.Visible = False
        End If

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Sets _isCancelled to True when at least one installed printer is enumerated, and leaves it
    ''' unchanged otherwise. Any error during enumeration is skipped by On Error Resume Next.
    ''' </summary>
    Public Sub HasPrinter()

        On Error Resume Next

        Dim s As Object

        For Each s In System.Drawing.Printing.PrinterSettings.InstalledPrinters

            _isCancelled = True

        Next s

    End Sub

    ''' <summary>
    ''' Builds one root node for the category, with a child for each title returned by
    ''' NTFSAuditorManager.Reports; each child is keyed by its report ID and carries its description
    ''' in Tag.
    ''' </summary>
    Private Sub LoadReportTree(ByVal strReportCategory As String)

        '--------------------------------------Initializing Variable ---------------------------------------

        Dim objBRReports As NTFSAuditorManager.Reports
        ' A Short counter, so a title array with more than 32767 entries would overflow it.
        Dim nReportNo As Short
        Dim strReportID As String
        Dim strName As String
        Dim strText As Object


        Dim ReportTreeNode As TreeNode
        Dim ReportNode As TreeNode


        objBRReports = New NTFSAuditorManager.Reports
        objBRReports.GObj_DataHandler = StartupModule.GObj_DataHandler


        ' The root key is "Shares" whatever the category is; the shown text and both image keys
        ' use the category string.
        ReportTreeNode = tvwBuiltinReports.Nodes.Add("", "Shares", strReportCategory, strReportCategory)

        ' GStr_Tab is set on the shared data handler before GetReportTitles runs through that same
        ' handler.
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-" & strReportCategory


        ' Held as Object so the returned array can be indexed below; UBound raises an error if the
        ' call returns Nothing or a non-array.
        strText = objBRReports.GetReportTitles

        For nReportNo = 0 To UBound(strText)

            ' Each title is "Title;ReportID", e.g. "List of Shares;Report16": strReportID takes the
            ' title and strName the report ID. A title with no ";" gives Mid a length of -1, which
            ' raises an error.
            strReportID = vb.Mid(strText(nReportNo), 1, InStr(strText(nReportNo), ";") - 1)
            strName = Mid(strText(nReportNo), InStr(strText(nReportNo), ";") + 1)

            ' The node key is the report ID and the shown text is the title; the description lookup
            ' also uses the ID.
            ReportNode = ReportTreeNode.Nodes.Add(strName, strReportID, "Report", "Report")

            ' The description is looked up by report ID and kept on the node for later use.
            ReportNode.Tag = objBRReports.GetReportDescription(strName)

        Next

        ' Both references are released once the tree is built, since the children keep only keys,
        ' text and Tag values.
        objBRReports = Nothing
        strText = Nothing
    End Sub


End Class
End Namespace
