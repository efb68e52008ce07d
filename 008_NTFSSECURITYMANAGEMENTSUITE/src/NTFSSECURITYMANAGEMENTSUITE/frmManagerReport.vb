' Shows NTFS permission reports in a grid and supports exporting, emailing, filtering and
' searching them. Collect hands this form to a new ProgressDialogController as its data collector
' and shows that dialog modally. Prepare sets up the dialog, runs CollectReport with the refresh
' flag that Collect stored, and then closes it. CollectReport configures an
' NTFSAuditorManager.Reports collector from the BuiltinReportSelectionInfo, lets it gather rows
' into the Access or SQL Server backend, and fills Grd1 from the collector's query. The query and
' database name of the last fill stay in ReportViewerSQLQuery and ReportDBName, so export, email,
' filter and refill all depend on a fill having run first.
Imports NTFSSECURITYMANAGEMENTSUITE.MANAGEDACL
Imports NTFSSECURITYMANAGEMENTSUITE.NTFSSECURITYMANAGEMENTSUITECOMMON
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmManagerReport
    ''' <summary>
    ''' Module name that CreateMDB passes to WriteToLog when it logs an error.
    ''' </summary>
    Const THISMODULE As String = "NTFSMANAGER-Main-frmPowerSearchReports"
    Dim mstrReportHeaderName As String
    Dim mstrReportViewerSQLQuery As String
    Dim mstrReportDBName As String
    Dim mstrFieldDisplayName As String
    ''' <summary>
    ''' Must be assigned through BRSelectionInfoObject before the form collects or shows a status.
    ''' CollectReport, the status panel title, email and the settings summary all dereference it.
    ''' </summary>
    Dim mBRSelectionInfoObject As BuiltinReportSelectionInfo
    ''' <summary>
    ''' Replaced on each Collect call. The search-report branch of CollectReport reads window
    ''' handles and text controls from it, so that branch needs Collect to have run first.
    ''' </summary>
    Private WithEvents objProcessingDlg As ProgressDialogController
    ''' <summary>
    ''' Written by Collect and read back by Prepare, which forwards it to CollectReport as the
    ''' refresh argument.
    ''' </summary>
    Private mblnIsRefresh As Boolean = False

    ''' <summary>
    ''' Passed to ReportHelpers.GetBuiltinReportStatus during CollectReport. It is shown on
    ''' GeneratedLabel and sent with exports and emails as the generation date.
    ''' </summary>
    Private mReportDate As String = String.Empty
    Property ReportDate() As String
        Get
            Return mReportDate
        End Get
        Set(ByVal value As String)
            mReportDate = value
        End Set
    End Property

    Property isReferesh() As Boolean
        Get
            Return mblnIsRefresh
        End Get
        Set(ByVal value As Boolean)
            mblnIsRefresh = value
        End Set
    End Property
    Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
        Get
            Return mBRSelectionInfoObject
        End Get
        Set(ByVal value As BuiltinReportSelectionInfo)
            mBRSelectionInfoObject = value
        End Set
    End Property
    ''' <summary>
    ''' Title used for exports and emails. CollectReport sets it to the selection's ReportName, and
    ''' the export and email buttons overwrite it before they use it.
    ''' </summary>
    Property ReportHeaderName() As String
        Get
            ReportHeaderName = mstrReportHeaderName
        End Get
        Set(ByVal Value As String)
            mstrReportHeaderName = Value
        End Set
    End Property
    ''' <summary>
    ''' The query behind the current grid contents. Every fill path stores its query here, so
    ''' export, email and CollectFilterQuery act on whatever was filled last.
    ''' </summary>
    Property ReportViewerSQLQuery() As String
        Get
            ReportViewerSQLQuery = mstrReportViewerSQLQuery
        End Get
        Set(ByVal Value As String)
            mstrReportViewerSQLQuery = Value
        End Set
    End Property
    ''' <summary>
    ''' Database that ReportViewerSQLQuery runs against. Export, email and the Access refill use it.
    ''' </summary>
    Property ReportDBName() As String
        Get
            ReportDBName = mstrReportDBName
        End Get
        Set(ByVal Value As String)
            mstrReportDBName = Value
        End Set
    End Property
    ''' <summary>
    ''' Grid header list that the collector reports. CollectReport sets it only in its non-search
    ''' branch, and the email button passes it on.
    ''' </summary>
    Property FieldDisplayName() As String
        Get
            FieldDisplayName = mstrFieldDisplayName
        End Get
        Set(ByVal Value As String)
            mstrFieldDisplayName = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs on FormClosed and clears the shared StopMerge flag.
    ''' </summary>
    Private Sub Form_Unload(ByVal Cancel As Object, ByVal UnloadMode As Object) Handles Me.FormClosed
        Me.Text = "Permissions Manager Report"
        StopMerge = False
    End Sub

    ''' <summary>
    ''' The Enter key (KeyCode 13) in the find box runs the same search as the find button, over
    ''' Grd1.
    ''' </summary>
    Private Sub frmPowerSearchReports_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = CShort(e.KeyCode)
        Dim Shift As Short = CShort((e.KeyData \ &H10000))

        If KeyCode = 13 And txtFind.Focused Then

            'call to Search routine
            SearchData(txtFind.Text.Trim, Grd1)

        End If

    End Sub

    Private Sub frmPowerSearchReports_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave

    End Sub

    ''' <summary>
    ''' The grid and toolbar go through locals to the shared setup helpers and are then assigned
    ''' back. An empty grid brings the description frame to the front instead.
    ''' </summary>
    Private Sub frmPowerSearchReports_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objDataGrid As DataGridView = Grd1
        InitializeDataGridView(objDataGrid, True)
        Grd1 = objDataGrid
        Dim objToolStrip As ToolStrip = Me.tbrTools
        SetToolBarButtonsImage(objToolStrip, My.Forms.MainForm.img16by16)
        tbrTools = objToolStrip
        If Grd1.Rows.Count <= 0 Then
            FraDescription.Visible = True
            FraDescription.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' The frame is resized only when the window is maximized: 4 pixels wider and 20 pixels shorter
    ''' than the grid. Grd1_Resize also calls this, so resizing the grid alone also keeps the frame
    ''' in step.
    ''' </summary>
    Private Sub Form_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Maximized Then
            FraDescription.Width = Grd1.Width + 4
            FraDescription.Height = Grd1.Height - 20
        End If
    End Sub

    ''' <summary>
    ''' True shows the status panel over the grid's position, hides the description and forces a
    ''' repaint before the long collection starts. False only hides the panel and sends it back.
    ''' </summary>
    Private Sub SetProgrssStatusIndicatorDisplaySettings(ByVal blnVisible As Boolean)
        If blnVisible Then
            StatusPanel.Visible = True
            txtStatusTitle.Text = "Generating search report '" & mBRSelectionInfoObject.SearchReportName & "'." & vbNewLine & "This may take several minutes to complete. Please wait..."
            StatusPanel.BringToFront()
            StatusPanel.Location = Grd1.Location
            txtStatus.Text = ""
            txtCurrentlyProcessedFolderName.Text = ""
            FraDescription.Visible = False
            ' With VirtualMode off, the grid keeps the rows it is given instead of asking for cell
            ' values on demand.
            Grd1.VirtualMode = False
            Me.Refresh()
            ' The panel is raised a second time after the repaint so that it stays on top of the
            ' grid.
            StatusPanel.BringToFront()
            ' A visible warning label on the main form means an earlier run was marked as
            ' cancelled, so that mark is cleared for the new run.
            If My.Forms.MainForm.WarningLabel.Visible Then
                My.Forms.MainForm.SetCancelled(False)
            End If
        Else
            StatusPanel.Visible = False
            StatusPanel.SendToBack()
        End If
    End Sub
    ''' <summary>
    ''' Work done inside the dialog that Collect shows. The dialog gets a cancel button but no
    ''' progress bar, the report is collected with the stored refresh flag, and the dialog closes
    ''' only after CollectReport returns.
    ''' </summary>
    Sub Prepare()
        Dim strReportkey As String = String.Empty
        objProcessingDlg.ShowProgressBar(False)

        objProcessingDlg.ShowCancelButton(True)

        objProcessingDlg.SetTitle("Collecting data...")
        strReportkey = mBRSelectionInfoObject.ReportKey

        CollectReport(isReferesh)

        objProcessingDlg.CloseDialog()

        Grd1.Refresh()

    End Sub
    ''' <summary>
    ''' Entry point for a run. The refresh toolbar button calls it with True. A new controller
    ''' replaces any previous one, and ShowDialog blocks until the dialog is closed.
    ''' </summary>
    Sub Collect(Optional ByVal blnRefresh As Boolean = False)
        isReferesh = blnRefresh
        Dim objDlgOptions As Object = New ProgressDialog

        objProcessingDlg = New ProgressDialogController

        objProcessingDlg.ProgressDialog = objDlgOptions

        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowDialog()
    End Sub
    ''' <summary>
    ''' Fills the grid with folder paths and CAP names. The backend chooses the source: the
    ''' PermissionManager.dat file in the application path for Access, or a database named from the
    ''' NTFS_AUDITOR prefix, a hyphen and the computer name for SQL Server.
    ''' </summary>
    Sub FillCAPDataReportonGrid()
        Dim strQuery As String = String.Empty
        Dim strDBName As String = String.Empty
        Dim blnSetColumnWidth As Boolean = True

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strDBName = CurrentPath("PermissionManager.dat")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strDBName = NTFS_AUDITOR & "-" & My.Computer.Name
        End If

        ' With any other backend both strings stay empty, no fill runs, and empty values are
        ' stored in the query and database properties.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            strQuery = "Select [Folder/File Path],[CAP Name] from [tblManagerCAPReports]"

            FillDGrid(Grd1, strQuery, strDBName, , , blnSetColumnWidth)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            ' SQL Server queries name the database and the dbo schema in full, so they do not
            ' depend on the connection's default database.
            strQuery = "Select [Folder/File Path],[CAP Name] from [" & strDBName & "].dbo.[tblManagerCAPReports]"

            FillDGridSQL(Grd1, strQuery, strDBName, , , blnSetColumnWidth)

        End If

        ReportViewerSQLQuery = strQuery
        ReportDBName = strDBName
    End Sub
    ''' <summary>
    ''' Access branch: strCondition is appended directly after the table name. It must therefore
    ''' start with a space, as in " WHERE [Share Name]='X'", or be empty to return every row.
    ''' </summary>
    Sub FillDataReportToGridForManagePermission(ByVal strCondition As String)
        Dim strQuery As String = String.Empty
        Dim strDBName As String = String.Empty
        Dim blnSetColumnWidth As Boolean = True

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strDBName = CurrentPath("SharePermissionManager.dat")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strDBName = NTFS_AUDITOR & "-" & My.Computer.Name
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            strQuery = "Select [Share Path],[Share Name] , [Account Name] ,[Permissions] ,[Access Type] from [tblAccountsList]" & strCondition

            FillDGrid(Grd1, strQuery, strDBName, , , blnSetColumnWidth)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            strQuery = "Select [Folder/File Path],[Permissions],[Access control Type],[Inherited],[ApplyTo],[User/Group Name] from [" & strDBName & "].dbo.[tblManagerReports]"

            FillDGridSQL(Grd1, strQuery, strDBName, , , blnSetColumnWidth)

        End If

        ReportViewerSQLQuery = strQuery
        ReportDBName = strDBName
    End Sub
    ''' <summary>
    ''' Same flow as FillCAPDataReportonGrid, but it reads the six permission columns of
    ''' tblManagerReports.
    ''' </summary>
    Sub FillDataReportonGrid()
        Dim strQuery As String = String.Empty
        Dim strDBName As String = String.Empty
        Dim blnSetColumnWidth As Boolean = True

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strDBName = CurrentPath("PermissionManager.dat")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strDBName = NTFS_AUDITOR & "-" & My.Computer.Name
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            strQuery = "Select [Folder/File Path],[Permissions],[Access control Type],[Inherited],[ApplyTo],[User/Group Name] from [tblManagerReports]"

            FillDGrid(Grd1, strQuery, strDBName, , , blnSetColumnWidth)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            strQuery = "Select [Folder/File Path],[Permissions],[Access control Type],[Inherited],[ApplyTo],[User/Group Name] from [" & strDBName & "].dbo.[tblManagerReports]"

            FillDGridSQL(Grd1, strQuery, strDBName, , , blnSetColumnWidth)

        End If

        ReportViewerSQLQuery = strQuery
        ReportDBName = strDBName
    End Sub

    ''' <summary>
    ''' Two paths. Search permission reports go through the progress dialog's controls and fill the
    ''' grid once per shared folder. All other reports collect by domain, server or group lists and
    ''' fill once. Both paths then set the grid or description view, the cancel status and the
    ''' generated date.
    ''' </summary>
    Public Sub CollectReport(Optional ByVal blnRefresh As Boolean = False)
        Dim iCntr As Integer = 0

        Dim strQuery As String = String.Empty
        Dim strDBName As String = String.Empty
        Dim strCreateQuery As String = String.Empty
        Dim strScanOption As String = String.Empty

        Dim blnFirst As Boolean

        ' A fresh collector for each run. It is released at the end, so nothing it holds outlives
        ' the call.
        Dim objReports As NTFSAuditorManager.Reports
        objReports = New NTFSAuditorManager.Reports

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            GObj_DataHandler.Gstr_TableTimeStamp = "PowerSearch"
        End If

        objReports.GObj_DataHandler = GObj_DataHandler

        ' Tab label for the data handler, built from the report key; for example, key Report255
        ' gives "Reports-Report255".
        GObj_DataHandler.GStr_Tab = "Reports" & "-" & mBRSelectionInfoObject.ReportKey

        ' The status panel is shown before collecting so that progress text has somewhere to
        ' appear.
        SetProgrssStatusIndicatorDisplaySettings(True)
        ' The collectors of both branches work on the data handler's grid and resource: this
        ' window's, as the other report windows bind it.
        Call SetDataHandler(Me, "Reports")
        ' The auditor's product line of this window's exports, as the other auditor report windows set it.
        NTFSSecurityManagementSuiteCommon.mVariables.gstrCurrentModuleName = "NTFS Security Auditor"
        NTFSSecurityManagementSuiteCommon.mVariables.gstrCurrentModuleShortName = "NTFSSecurityAuditor"
        NTFSSecurityManagementSuiteCommon.mVariables.gstrCurrentModuleVersion = "4.1.0"

        ' VB's And evaluates both flags. The branch runs only when the selection is both a
        ' permission report and a search report.
        If mBRSelectionInfoObject.IspermissionReport And mBRSelectionInfoObject.IsSearchReport = True Then
            ' The collector gets the dialog's window handles for the report name, the current item
            ' and a hidden cancel box, plus this form's handle as text, so it can post progress
            ' and notice cancellation while it runs.
            objReports.PermissionsReportStatusWindowHandle = objProcessingDlg.GetReportNameIndicatorHWND()
            objReports.PermissionsReportFolderNameWindowHandle = objProcessingDlg.GetReportItemIndicatorHWND
            objReports.PermissionsReportCancelWindowHandle = objProcessingDlg.GetHiddenTextBoxHWND()
            objReports.CurrentWindowHandle = Me.Handle.ToString()
            ' These boxes are made visible here because the Visible checks below decide which
            ' dialog controls are handed to the collector.
            txtStatus.Visible = True
            txtStatus.Refresh()

            txtCurrentlyProcessedFolderName.Visible = True

            txtCurrentlyProcessedFolderName.Refresh()

            objProcessingDlg.GetReportNameIndicatorTextControl.Refresh()

            objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()

            ' Control.Visible reads False while the form itself is not shown, so the cancel
            ' control is handed over only when this window is on screen.
            If txtStatus.Visible Then

                objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl

            End If
            Dim strReportKey As String = String.Empty
            strReportKey = mBRSelectionInfoObject.ReportKey
            If Not mBRSelectionInfoObject.IsSearchReport And String.Equals(strReportKey, "Report214") Then
                objReports.ConnectionMGRObject = NTFSSecurityManagementSuiteCommon.mVariables.gobjConnectionMGR
                If txtStatus.Visible Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                End If
                If txtCurrentlyProcessedFolderName.Visible Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                End If

            ElseIf (Not mBRSelectionInfoObject.IsSearchReport And String.Equals(strReportKey, "Report215")) Or String.Equals(strReportKey, "Report225") Then
                objReports.ConnectionMGRObject = NTFSSecurityManagementSuiteCommon.mVariables.gobjConnectionMGR
                If txtStatus.Visible Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                End If

                If txtCurrentlyProcessedFolderName.Visible Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                End If
            ElseIf mBRSelectionInfoObject.IsSearchReport And String.Equals(strReportKey, "Report255") Then
                objReports.ConnectionMGRObject = NTFSSecurityManagementSuiteCommon.mVariables.gobjConnectionMGR
                objReports.SelectedAceTypes = mBRSelectionInfoObject.SelectedAceTypes
                objReports.BasicPermissions = mBRSelectionInfoObject.BasicPermissions
                objReports.AdvancedPermissions = mBRSelectionInfoObject.AdvancedPermissions
                objReports.CommonPermissions = mBRSelectionInfoObject.CommonPermissions
                objReports.ReportName = mBRSelectionInfoObject.SearchReportName
                objReports.IncludeFiles = mBRSelectionInfoObject.IncludeFiles
                objReports.ExactPermissions = mBRSelectionInfoObject.ExactPermissions
                objReports.InheritanceMode = mBRSelectionInfoObject.InheritanceMode
                If txtStatus.Visible Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                End If
                If txtCurrentlyProcessedFolderName.Visible Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl

                End If

            End If
            ' Collects for all shared folders at once. The cancel dialog handle lets the dialog
            ' stop the work, and strCreateQuery is still empty at this point. When the call
            ' returns, the rows are in the backend.
            objReports.Collect(mBRSelectionInfoObject.ReportKey, objProcessingDlg.GetCancelDialogHWND, blnRefresh, , , , mBRSelectionInfoObject.SharedFolderList, strCreateQuery, , mBRSelectionInfoObject.IsSearchReport)
            txtCurrentlyProcessedFolderName.Visible = False
            txtStatus.Text = "Loading data..."
            ' Suspends painting of this window while the grid is rebuilt. The same lock is taken
            ' in the other branch, and the single LockWindowUpdate(0) near the end releases it, so
            ' every path must reach that call.
            ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'get database name here
                strDBName = GObj_DataHandler.DbName("Reports")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strDBName = NTFS_AUDITOR & "-" & My.Computer.Name
            End If
            ' One fill per folder. For the list {"A", "", "B"}: A fills with blnFirst True, the
            ' blank entry is skipped, and B fills with False. The stored query ends up as B's,
            ' because each non-blank folder overwrites it. An empty array gives UBound -1 and no
            ' fills.
            For iCntr = 0 To UBound(mBRSelectionInfoObject.SharedFolderList)
                ' True only for index 0. If entry 0 is blank, no fill receives True.
                blnFirst = iCntr = 0

                If Not ISEmpty(Trim(mBRSelectionInfoObject.SharedFolderList(iCntr))) Then

                    ' Setting the folder path changes the collector's Query, so each folder gets
                    ' its own query.
                    objReports.PutUNCFolderPathName(mBRSelectionInfoObject.SharedFolderList(iCntr))
                    strQuery = objReports.Query

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                        FillDGrid(Grd1, strQuery, strDBName, objReports.GetGridHeader, , blnFirst)

                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                        FillDGridSQL(Grd1, strQuery, strDBName, objReports.GetGridHeader, , blnFirst)

                    End If
                    ReportViewerSQLQuery = strQuery
                    ReportDBName = strDBName
                    ReportHeaderName = mBRSelectionInfoObject.ReportName

                End If
            Next
            txtStatus.Visible = False
            txtCurrentlyProcessedFolderName.Visible = False
        Else
            ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32)
            objReports.EnumMode = ADConnectionManager.EnumerationMode
            ' The counters choose which lists Collect receives. Domain and server lists go
            ' together when both counts are positive; otherwise only the list whose count is
            ' positive is passed. The blank positional arguments keep GroupsList in the sixth
            ' position. When GroupsRequired is true the groups list is added.
            If mBRSelectionInfoObject.ServerCounter > 0 And mBRSelectionInfoObject.DomainCounter > 0 Then
                If Not mBRSelectionInfoObject.GroupsRequired Then

                    objReports.Collect(mBRSelectionInfoObject.ReportKey, Me.Handle.ToInt32, blnRefresh, mBRSelectionInfoObject.DomainList, mBRSelectionInfoObject.ServerList)
                Else

                    objReports.Collect(mBRSelectionInfoObject.ReportKey, Me.Handle.ToInt32, blnRefresh, mBRSelectionInfoObject.DomainList, mBRSelectionInfoObject.ServerList, mBRSelectionInfoObject.GroupsList)
                End If
            ElseIf mBRSelectionInfoObject.DomainCounter > 0 Then

                If Not mBRSelectionInfoObject.GroupsRequired Then

                    objReports.Collect(mBRSelectionInfoObject.ReportKey, Me.Handle.ToInt32, blnRefresh, mBRSelectionInfoObject.DomainList)

                Else

                    objReports.Collect(mBRSelectionInfoObject.ReportKey, Me.Handle.ToInt32, blnRefresh, mBRSelectionInfoObject.DomainList, , mBRSelectionInfoObject.GroupsList)

                End If
            ElseIf mBRSelectionInfoObject.ServerCounter > 0 Then
                If Not mBRSelectionInfoObject.GroupsRequired Then

                    objReports.Collect(mBRSelectionInfoObject.ReportKey, Me.Handle.ToInt32, blnRefresh, , mBRSelectionInfoObject.ServerList)

                Else

                    objReports.Collect(mBRSelectionInfoObject.ReportKey, Me.Handle.ToInt32, blnRefresh, , mBRSelectionInfoObject.ServerList, mBRSelectionInfoObject.GroupsList)

                End If
            ElseIf mBRSelectionInfoObject.IspermissionReport Then
                ' A built-in permission report collects the shared folders its wizard chose.
                objReports.Collect(mBRSelectionInfoObject.ReportKey, objProcessingDlg.GetCancelDialogHWND, blnRefresh, , , , mBRSelectionInfoObject.SharedFolderList)
            End If
            ' The SQL Server fill uses SingleSQLDbName, while ReportDBName below stores DbName for
            ' both backends. RefreshGridWithoutCollection follows the same split and uses
            ' ReportDBName only for Access.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                FillDGrid(Grd1, objReports.Query, GObj_DataHandler.DbName("Reports"), objReports.GetGridHeader, gblnSortColumn2, True)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                FillDGridSQL(Grd1, objReports.Query, GObj_DataHandler.SingleSQLDbName("Reports"), objReports.GetGridHeader, gblnSortColumn2, True)

            End If

            ReportViewerSQLQuery = objReports.Query
            ReportDBName = GObj_DataHandler.DbName("Reports")

            ReportHeaderName = mBRSelectionInfoObject.ReportName

            FieldDisplayName = objReports.GetGridHeader

        End If


        If Grd1.RowCount >= 1 Then
            My.Forms.MainForm.SetDataAvailable(False)

        End If
        ' Any rows show the grid and enable preview, export and email. An empty result shows the
        ' description frame where the grid was and disables them. The status panel is hidden in
        ' both cases.
        If Grd1.RowCount >= 1 Then
            Grd1.Visible = True
            FraDescription.Visible = False
            StatusPanel.Visible = False
            SetMenuLblState(True)
        Else
            Grd1.Visible = False
            FraDescription.Visible = True
            StatusPanel.Visible = False
            FraDescription.Location = Grd1.Location

            SetMenuLblState(False)
        End If
        ' Reads entry 0 of SharedFolderList, so the list must have at least one element. The scan
        ' options and status come from the first folder only.
        If Not ISEmpty(Trim(mBRSelectionInfoObject.SharedFolderList(0))) Then
            ' Assigning Nothing to a Boolean gives False.
            Dim blnScanFiles As Boolean = Nothing
            Dim intFileScanDepth As Short = 0
            Dim blnScanSubFolders As Boolean = Nothing
            strScanOption = ""
            Dim strFolderScanOptions As String = String.Empty
            ' IIf evaluates both of its arguments, so DbName and SingleSQLDbName are both called
            ' whichever backend is active.
            ReportHelpers.GetFolderPermReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), mBRSelectionInfoObject.ReportKey, blnScanSubFolders, GObj_DataHandler.GetTableResName("Power Search"))
            ReportHelpers.GetFolderOptionsForSharedFolder(mBRSelectionInfoObject.SharedFolderList(0), IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), mBRSelectionInfoObject.ReportKey, blnScanFiles, intFileScanDepth, GObj_DataHandler.GetTableResName("Power Search"))
            ' Fields are joined with "|", and Booleans become "True" or "False". For example,
            ' folder A with files scanned, depth 2 and no subfolders gives "A|True|2|False".
            strFolderScanOptions = mBRSelectionInfoObject.SharedFolderList(0) & "|" & blnScanFiles & "|" & intFileScanDepth & "|" & blnScanSubFolders
            ReportHelpers.GetBuiltinReportStatus(strFolderScanOptions, mBRSelectionInfoObject.SearchReportName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search")), strScanOption, GObj_DataHandler.GetTableResName("Power Search"), ReportDate)
        End If
        ' Only "C" marks the run as cancelled. Any other value counts as success, including the
        ' empty string left when entry 0 was blank and no status was read.
        If strScanOption = "C" Then
            My.Forms.MainForm.SetCancelled(True)
            StatusLabel.Text = "Status: Canceled"
        Else
            My.Forms.MainForm.SetCancelled(False)
            StatusLabel.Text = "Status: Success"
        End If
        GeneratedLabel.Text = "Generated on: " & ReportDate
        ReportHelpers.LockWindowUpdate(0)
        objReports = Nothing

        ' Non-search permission reports clear their stored scan profile and server settings after
        ' every run, so the next run starts from the defaults.
        If mBRSelectionInfoObject.IspermissionReport And Not mBRSelectionInfoObject.IsSearchReport Then
            ReportHelpers.ResetPermissionreportScanprofileSettings(mBRSelectionInfoObject.ReportKey)
            ReportHelpers.ResetPermissionreportServerSettings(mBRSelectionInfoObject.ReportKey)
        End If

    End Sub 'CollectReport(Optional blnRefresh As Boolean = False)

    ''' <summary>
    ''' Toolbar items are dispatched by their Name. Any runtime error is logged and then resumes at
    ''' the exit label, so a failing action leaves the form open.
    ''' </summary>
    Private Sub tbrTools_ButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles refreshex.Click, print.Click, export.Click, filter.Click, customize.Click, exportplus.Click, printplus.Click, favorites.Click, preview.Click, email.Click

        Dim objTB As ToolStripItem = CType(sender, ToolStripItem)
        On Error GoTo Err_Here
        Select Case objTB.Name
            Case "refreshex"
                ' Clearing the columns lets the refreshed collection rebuild them. Collect(True)
                ' passes the refresh flag through Prepare.
                Grd1.ColumnCount = 0
                Collect(True)
            Case "export"
                Dim objExportSettingsInfo As ExportSettingsInfo
                ' Export always titles the report "New search(unsaved)" and overwrites
                ' ReportHeaderName. The email button below uses the saved search name instead.
                ReportHeaderName = "New search(unsaved)"
                objExportSettingsInfo = New ExportSettingsInfo

                With objExportSettingsInfo
                    .ReportName = ReportHeaderName
                    .Grd = Grd1
                    .ParentForm = Me
                    .ReportGenerateDate = ReportDate

                    .ApplicationDirectoryPath = CurrentPath("")
                    objExportSettingsInfo.IsSQLExportSupported = True
                    ' Export re-runs the stored query against ReportDBName, so it reflects the
                    ' last fill rather than any later edits to the grid.
                    .SQLQueryListExpEmail.Add(ReportViewerSQLQuery)
                    ExportReportUsingReportServices(objExportSettingsInfo, ReportDBName, ReportViewerSQLQuery, False, False, Grd1.ColumnCount)
                End With

                objExportSettingsInfo = Nothing

            ' These items have no action in this window.
            Case "preview", "print", "filter", "customize"

            Case "email"
                ' A case-insensitive match on the unsaved placeholder title with angle brackets
                ' gives the header "New search(unsaved)", without brackets.
                If String.Equals(mBRSelectionInfoObject.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase) Then
                    ReportHeaderName = "New search(unsaved)"
                Else
                    ReportHeaderName = mBRSelectionInfoObject.SearchReportName
                End If


                ' Permission reports email a DataTable copied from the grid as displayed. Other
                ' reports email by re-running the stored query against ReportDBName.
                If mBRSelectionInfoObject.IspermissionReport Then

                    Dim resultTable As DataTable = New DataTable()

                    SavePermissionDataInTableForReportViwer(Grd1, resultTable)

                    EmailReportViewerDataEXForPermissionData(Me, resultTable, FieldDisplayName, _
                                                          "Nothing", "Nothing", False, True, ReportDate)
                Else

                    EmailReportViewerDataEX(Me, mstrReportViewerSQLQuery, ReportDBName, FieldDisplayName, _
                                        "Nothing", "Nothing", False, False, ReportDate)

                End If

        End Select

Err_cmdExportReports_Click:
        Exit Sub

Err_Here:
        WriteToLog(Err.Number, Err.Description, "frmManagerReport", "tbrTools_ButtonClick")
        Resume Err_cmdExportReports_Click
    End Sub

    Private Sub SetMenuLblState(ByVal blnEnableItems As Boolean)

        If blnEnableItems = True Then
            preview.Enabled = True
            export.Enabled = True
            email.Enabled = True

        Else
            preview.Enabled = False
            export.Enabled = False
            email.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' Runs for every painted cell. Column 0, column 1 when gblnSortColumn2 is set, and the later
    ''' columns are passed to the merge helper, so merged cells are redrawn each time.
    ''' </summary>
    Private Sub Grd1_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting

        App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, 0, e)
        If gblnSortColumn2 Then App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, 1, e)

        For i As Integer = 1 To Grd1.ColumnCount

            App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, i, e)


        Next


        ' The last column fills the remaining width but never shrinks below 200 pixels. It is set
        ' again on every paint.
        Grd1.Columns(Grd1.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Grd1.Columns(Grd1.Columns.Count - 1).MinimumWidth = 200


    End Sub

    ''' <summary>
    ''' Resizing the grid reuses the form's resize logic, which keeps the description frame matched
    ''' to the grid.
    ''' </summary>
    Private Sub Grd1_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Grd1.Resize

        Form_Resize(Me, New System.EventArgs())

    End Sub

    Private Sub txtStatus_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStatus.Enter
        txtStatus.Refresh()

    End Sub
    ''' <summary>
    ''' Repainting and pumping messages lets status text appear while collection runs on this
    ''' thread. It also lets other queued input, such as clicks, run at that moment.
    ''' </summary>
    Private Sub txtStatus_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStatus.TextChanged
        txtStatus.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Private Sub txtCurrentlyProcessedFolderName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurrentlyProcessedFolderName.Enter
        txtCurrentlyProcessedFolderName.Refresh()
    End Sub
    Private Sub txtCurrentlyProcessedFolderName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurrentlyProcessedFolderName.TextChanged
        txtCurrentlyProcessedFolderName.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Private Sub Grd1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown
        ' A right click shows the main window's grid menu, prepared for this window, as on the
        ' other report windows.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Grd1.Focus()
            SetMenuFor("Grid", 0, 0)
            Grd1.ContextMenuStrip = My.Forms.MainForm.mnuContextMenu
            Grd1.ContextMenuStrip.Show(Grd1, New Point(e.X, e.Y))
            Grd1.ContextMenuStrip.Close()
        End If
    End Sub

    ''' <summary>
    ''' Writes the grid into a new Access file for the report viewer. The numeric part of the report
    ''' key chooses the table layout. An unknown key, an empty key (left as 0) or a failed create
    ''' returns False. Any exception is logged and also returns False, and Finally closes the
    ''' connection and recordset on every exit.
    ''' </summary>
    Public Function SavePermissionDataInMDBForReportViwer(ByVal objGrid As System.Windows.Forms.DataGridView) As Boolean
        Dim arrItems As Object
        Dim objAccess As Object = Nothing
        Dim objRs As Object = Nothing
        Dim iRow As Integer
        Dim strDBPath As String
        Dim i As Integer
        Dim iReportKey As Integer
        Dim strStatement As String
        Dim strColList As String
        Dim strDbName As String
        strDbName = "TempPermissionForPrint.ark"
        strDBPath = CurrentPath(strDbName)
        SavePermissionDataInMDBForReportViwer = False

        Try
            ' Dir returns an empty string for a missing file, so a non-zero length means an
            ' earlier file exists. It is deleted so that the new database is created at a free
            ' path.
            If Len(Dir(strDBPath, FileAttribute.Normal)) Then
                Kill(strDBPath)
            End If

            ' Plain headers are used as field names, so they must match the created table's column
            ' names after Trim. A header that contains a comma would split into two names.
            strColList = GetColumnHeader(objGrid, True)

            arrItems = strColList.Split(",")

            If Not mBRSelectionInfoObject.ReportKey = "" Then
                ' For example, "Report214" becomes "214", which converts to 214. A key whose
                ' remainder is not numeric raises an error, which reaches the Catch.
                iReportKey = Replace(mBRSelectionInfoObject.ReportKey, "Report", "")
            End If

            If iReportKey = 222 Then
                strStatement = "Create table [tblPermissions] ([User Name] Text(255), [Folder Path] Text(255), [Sub-Folders] Text(255), " & _
                                     "[Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf iReportKey = 211 Then
                strStatement = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), " & _
                                      "[User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"

            ElseIf iReportKey = 223 Then
                strStatement = "Create table [tblPermissions] ([User name] Text(255), [Folder/File Path] Text(255), [Folder/File Name] Text(255), [Folder/File Type] " & _
                                " Text(35), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf iReportKey = 212 Then
                strStatement = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255)," & _
                            "[Folder/File Type] Text(255), [Owner] Text(255), [User Name] Text(255), [Security] TEXT(255), " & _
                            "[Inherited] Text(6), [Apply To] Text(255))"
            ElseIf iReportKey = 214 Then
                strStatement = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), " & _
                                     "[User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf iReportKey = 224 Then
                strStatement = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), " & _
                                    "[User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf iReportKey = 215 Then
                strStatement = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255)," & _
                          "[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf iReportKey = 225 Then
                strStatement = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255)," & _
                        "[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), " & _
                                    "[Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"


            ElseIf iReportKey = 213 Then
                strStatement = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), " & _
                                        "[User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo)"
            Else
                Exit Function
            End If

            If CreateMDB(strDBPath) Then
                objAccess = CreateObject("ADODB.Connection")
                objRs = CreateObject("ADODB.RecordSet")

                If OpenConnection(objAccess, strDBPath) = True Then
                    objAccess.execute(strStatement, , adExecuteNoRecords)
                    ' The condition 1=2 returns no rows, which gives an empty recordset with the
                    ' table's fields for AddNew.
                    If OpenRecordSet(objRs, "SELECT * FROM [tblPermissions] WHERE 1=2", objAccess, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) = True Then
                        For iRow = 0 To (objGrid.RowCount - 1)
                            Err.Clear()
                            objRs.AddNew()
                            For i = 0 To (objGrid.ColumnCount - 1)
                                ' Cell i is written to the field named by header i, so the grid's
                                ' column order must line up with its headers.
                                objRs(Trim(arrItems(i))) = objGrid.Rows(iRow).Cells(i).Value
                            Next
                            objRs.Update()
                            If Err.Number <> 0 Then
                                SavePermissionDataInMDBForReportViwer = False
                                WriteToLog(Err.Number, Err.Description, "frmBuiltinReport", "SaveInsightDataInMDBForReportViwer")
                                Exit For
                            End If
                        Next iRow

                        SavePermissionDataInMDBForReportViwer = True
                    End If
                End If
            End If

            Exit Function

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "frmPowerSearchReport", "SavePermissionDataInMDBForReportViewer")

            SavePermissionDataInMDBForReportViwer = False
        Finally

            CloseConnection(objAccess)
            CloseRecordset(objRs)
        End Try
    End Function
    ''' <summary>
    ''' Joins the grid's column headers with commas, either bracketed or plain. For example, Owner
    ''' and Security give "[Owner],[Security]" or "Owner,Security". A grid with no columns returns
    ''' Nothing, and a caller's Split on it then throws.
    ''' </summary>
    Private Function GetColumnHeader(ByRef objGrid As DataGridView, Optional ByVal blnRemoveComma As Boolean = False) As String
        Dim iColCount As Short
        Dim strColList As String = Nothing

        If objGrid.ColumnCount > 0 Then
            If Not blnRemoveComma Then
                strColList = strColList & "[" & (objGrid.Columns(0).HeaderText) & "]"
                For iColCount = 1 To (objGrid.ColumnCount - 1)
                    strColList = strColList & ",[" & (objGrid.Columns(iColCount).HeaderText) & "]"
                Next
            Else
                strColList = strColList & (objGrid.Columns(0).HeaderText)
                For iColCount = 1 To (objGrid.ColumnCount - 1)
                    strColList = strColList & "," & (objGrid.Columns(iColCount).HeaderText)
                Next

            End If
        End If
        GetColumnHeader = strColList
        Exit Function
    End Function
    ''' <summary>
    ''' Copies the grid, as displayed, into ResultTable, with one column per header and one row per
    ''' grid row. Cell iCol goes to column iCol. If ResultTable already has a column with a header's
    ''' name, or two headers are identical, Columns.Add throws, and the Catch returns False.
    ''' </summary>
    Public Function SavePermissionDataInTableForReportViwer(ByVal objGrid As System.Windows.Forms.DataGridView, ByRef ResultTable As DataTable) As Boolean
        Dim arrItems As Object
        Dim iRow As Integer = 0
        Dim iCol As Integer = 0
        Dim strColList As String

        SavePermissionDataInTableForReportViwer = False

        Try
            'Adding data in datatable

            strColList = GetColumnHeader(objGrid, True)

            arrItems = strColList.Split(",")

            Dim stringArrItems As String

            For Each stringArrItems In arrItems

                ResultTable.Columns.Add(stringArrItems)

            Next

            For iRow = 0 To (objGrid.RowCount - 1)
                Err.Clear()
                Dim dt As DataRow = ResultTable.NewRow

                For iCol = 0 To (objGrid.ColumnCount - 1)

                    dt(iCol) = objGrid.Rows(iRow).Cells(iCol).Value

                Next

                ResultTable.Rows.Add(dt)

                If Err.Number <> 0 Then
                    SavePermissionDataInTableForReportViwer = False
                    WriteToLog(Err.Number, Err.Description, "frmPowerSearchReport", "SaveInsightDataInTableForReportViwer")
                    Exit For
                End If
            Next iRow

            SavePermissionDataInTableForReportViwer = True

            Exit Function

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "frmPowerSearchReports", "SavePermissionDataInTableForReportViewer")

            SavePermissionDataInTableForReportViwer = False

        Finally

        End Try
    End Function
    ''' <summary>
    ''' Creates an empty Access database file at strPath through ADOX with the Jet 4.0 provider. It
    ''' returns True unless that fails; a failure is logged and returns False.
    ''' </summary>
    Function CreateMDB(ByVal strPath As String) As Boolean
        On Error GoTo Err_Here
        CreateMDB = True
        'create a new Access (MDB) database
        Dim ojbADOXObject As Object
        ojbADOXObject = CreateObject("ADOX.Catalog")
        ojbADOXObject.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath)
        ojbADOXObject = Nothing
        Exit Function
Err_Here:
        WriteToLog(Err.Number, Err.Description, THISMODULE, "CreateMDB")
        CreateMDB = False
    End Function

    ''' <summary>
    ''' The find button runs the same search as pressing Enter in the box.
    ''' </summary>
    Private Sub txtFind_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles find.Click
        'call to Search routine
        SearchData(txtFind.Text.Trim, Grd1)
    End Sub

    ''' <summary>
    ''' Reads the ReportStatus stored for the given window handle: from tblStatus in PowerSearch.dat
    ''' for Access, or from PowerSearchtblStatus in the auditor database for SQL Server. Only the
    ''' first matching row is used, and no match leaves strStatus empty. If the SQL Server
    ''' connection fails, strStatus keeps the value the caller passed.
    ''' </summary>
    Sub GetPowerSearchDataCollectionStatus(ByRef windowhandle As String, ByRef strStatus As String)
        On Error GoTo Err_Here
        Dim cnt As Object = Nothing
        Dim rs As Object = Nothing
        Dim strQuery As String
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strStatus = ""
            strQuery = "Select [ReportStatus] from tblStatus where [CurrentWindowHandle]=" & Quotes(windowhandle)
            cnt = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.Recordset")

            If OpenConnection(cnt, CurrentPath("PowerSearch.dat")) = True Then

                If OpenRecordSet(rs, strQuery, cnt, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic) = True Then

                    If Not rs.Eof Then
                        strStatus = rs("ReportStatus").value
                    End If

                End If
                CloseRecordset(rs)
            End If
            CloseConnection(cnt)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If OpenDBConnectionEx(cnt, NTFS_AUDITOR & "-" & My.Computer.Name) Then
                strStatus = String.Empty
                strQuery = "Select [ReportStatus] from [PowerSearchtblStatus] where [CurrentWindowHandle]=" & Quotes(windowhandle)
                If OpenRecordsetEx(cnt, rs, strQuery) = True Then
                    If Not rs.Eof Then
                        strStatus = rs("ReportStatus").value
                    End If
                End If
                CloseRecordsetEx(rs)
            End If
            CloseDBConnectionEx(cnt)
        End If
' The error path resumes here, so the Access connection and recordset are closed even when a step
' fails partway.
Exit_Here:
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If cnt IsNot Nothing Then
                CloseConnection(cnt)
            End If
            If rs IsNot Nothing Then
                CloseRecordset(rs)
            End If
        End If
        Exit Sub
Err_Here:
        WriteToLog(Err.Number, Err.Description, "modglob", "GetPowerSearchReportDataCollectionStatus")
        Resume Exit_Here
    End Sub

    ''' <summary>
    ''' Shows the current selection's search settings in a modal summary dialog. Errors are logged,
    ''' and the window carries on.
    ''' </summary>
    Private Sub cmdShowSummary_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SearchSettingsButton.Click
        Dim objPowerSearchSummary As SearchSummaryForm
        objPowerSearchSummary = New SearchSummaryForm
        Try
            objPowerSearchSummary.LoadNewSearchSummaryforManagerReport(mBRSelectionInfoObject)
            objPowerSearchSummary.ShowDialog()
            objPowerSearchSummary = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchReports", "cmdShowSummary_Click")
            Exit Sub
        End Try


    End Sub

    Public Sub CollectExportQueryforManagerReport(ByRef InputExportSettings As NTFSSECURITYMANAGEMENTSUITECOMMON.ExportSettingsInfo)

    End Sub

    ''' <summary>
    ''' Appends the query the grid was filled from (015 Reports.Query), whose columns and values
    ''' the Filter dialog offers.
    ''' </summary>
    Sub CollectFilterQuery(ByRef strFilterQuery As List(Of String), Optional ByVal IncludeOrderBy As Boolean = True)
        strFilterQuery.Add(ReportViewerSQLQuery)
    End Sub

    ''' <summary>
    ''' Refills the grid from the rows already stored, through the report's query, which carries
    ''' the filter FilterForm saved; nothing is collected again.
    ''' </summary>
    Sub RefreshGridWithoutCollection(ByVal blnFilterApplied As Boolean, Optional ByVal strFilterString As String = "")
        Dim objReports As New NTFSAuditorManager.Reports
        objReports.GObj_DataHandler = GObj_DataHandler
        ' The query comes from a fresh collector that shares the global data handler, and it
        ' replaces the stored query. Access refills from the stored ReportDBName; SQL Server uses
        ' SingleSQLDbName("Reports").
        ReportViewerSQLQuery = objReports.Query
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            FillDGrid(Grd1, ReportViewerSQLQuery, ReportDBName, objReports.GetGridHeader, gblnSortColumn2, True)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            FillDGridSQL(Grd1, ReportViewerSQLQuery, GObj_DataHandler.SingleSQLDbName("Reports"), objReports.GetGridHeader, gblnSortColumn2, True)
        End If
    End Sub

End Class
End Namespace
