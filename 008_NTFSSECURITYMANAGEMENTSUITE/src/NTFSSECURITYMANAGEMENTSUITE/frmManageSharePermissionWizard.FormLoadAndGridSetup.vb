' Sets up the share-permission wizard when the form loads. The load handler puts the form on its
' first step: the folder panel is shown, the later panels and the revoke button are hidden, and
' Back is disabled. It also calls the data handler's CheckDb, builds the folder grid, sets the
' step counter and picks default combo and radio choices. Helper methods set up a share-path
' ListView and a two-column folder grid seeded with Share_folder. A tree test looks for a checked
' node on the first two levels.
Imports NTFSSECURITYMANAGEMENTSUITECOMMON.mGlob
Imports NTFSSECURITYMANAGEMENTSUITECOMMON
Imports System.IO
Imports System.ServiceProcess
Imports Pelvera.Common.Win32.ServiceUIHelper
Imports Microsoft.VisualBasic.PowerPacks
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Data.OleDb
Imports Pelvera.NTFSManager.Collector
Imports Pelvera.Common.SimpleXML
Imports System.Drawing.Printing
Imports Pelvera.DirectoryServices.AccountManagement
Imports System.DirectoryServices
Imports Pelvera.Common.ACLManagement
Imports System.DirectoryServices.ActiveDirectory
Imports Pelvera.NTFSSuite.DomainScanner
Imports Pelvera.NTFSManager.Analyser
Imports System.Data.SqlClient
Imports Pelvera.NTFSChangeAuditor.Analyser
Imports Pelvera.NTFSChangeAuditor.Collector
Imports System.ServiceModel.Channels
Imports System.Management
Imports System.IO.FileNotFoundException
Imports Pelvera.ReportServices
Imports System.Diagnostics.Eventing.Reader
Imports System.Threading.Thread
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports Pelvera.Windows.Management
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManageSharePermissionWizard
    Inherits System.Windows.Forms.Form
#Region " Designer variables "
    Public WithEvents pnlFolders As System.Windows.Forms.Panel
    Friend WithEvents _chooseSharesButton As System.Windows.Forms.Button
    Public WithEvents cmdImportFolderUNCPathFromFile As System.Windows.Forms.Button
    Public WithEvents chkSelectAllFolders As System.Windows.Forms.CheckBox
    Public WithEvents txtFolderPath As System.Windows.Forms.TextBox
    Public WithEvents cmdAddFolder As System.Windows.Forms.Button
    Public WithEvents lvwFolders As System.Windows.Forms.ListView
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdBack As System.Windows.Forms.Button
    Public WithEvents cmdNext As System.Windows.Forms.Button
    Public WithEvents pnlAccountsSelection As System.Windows.Forms.Panel
    Public WithEvents ListView3 As System.Windows.Forms.ListView
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Public WithEvents Label18 As System.Windows.Forms.Label
    Public WithEvents pnlAccessType As System.Windows.Forms.Panel

#End Region
#Region "Events"
    Private Sub IgnoreEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

    End Sub

    Private Sub ShowFolderStep(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Back is disabled because there is no earlier step to return to from the folder step.
        cmdBack.Enabled = False : cmdNext.Enabled = True
        pnlFolders.Visible = True
        ' CheckDb is called with "SharePermissionManager" before any grid or panel in the wizard
        ' is filled.
        NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("SharePermissionManager")
        pnlAccountsSelection.Visible = False : pnlAccessType.Visible = False : _revokeButton.Visible = False
        SetupFolderGrid(_shareFoldersGrid)
        ' The step counter is set to 1 before UpdateStepBanner runs, so the banner is refreshed
        ' while the form is on the first step.
        _currentStep2 = 1
        Call UpdateStepBanner()
        _inheritanceComboBox.SelectedIndex = 0
        ' The third entry of the applies-to list is the default, while the inheritance and domain
        ' lists start on their first entries.
        _appliesToComboBox.SelectedIndex = 2
        _domainComboBox.SelectedIndex = 0
        _readOnlyRadio.Checked = True : InitializeShareGrid()
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Leaves the list in details view with full-row selection and no label editing. It ends empty,
    ''' with a single "Share Path" column.
    ''' </summary>
    Private Sub SetupSharePathList(ByRef Obj_ListView As System.Windows.Forms.ListView)
        Obj_ListView.Refresh()
        Obj_ListView.Sorting = System.Windows.Forms.SortOrder.Ascending
        Obj_ListView.Sort()
        Obj_ListView.LabelEdit = False
        Obj_ListView.FullRowSelect = True
        Obj_ListView.HideSelection = False
        Obj_ListView.View = View.Details
        Obj_ListView.Items.Clear()
        Obj_ListView.Columns.Clear()
        Obj_ListView.Columns.Add("Share Path")
        ' The round trip through twips gives about 99% of the list width, so a 400-pixel list gets
        ' a column of about 396 pixels.
        Obj_ListView.Columns(0).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(Obj_ListView.Width) * 0.99))
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch as read-only, with a path column and a Remove column. Users
    ''' cannot add rows or resize them.
    ''' </summary>
    Private Sub SetupFolderGrid(ByRef Obj_DataGridView As System.Windows.Forms.DataGridView)
        Obj_DataGridView.Refresh()
        Obj_DataGridView.AllowUserToAddRows = False
        Obj_DataGridView.AllowUserToResizeRows = False
        Obj_DataGridView.ReadOnly = True
        Obj_DataGridView.RowHeadersVisible = False
        Obj_DataGridView.Rows.Clear()
        Obj_DataGridView.Columns.Clear()
        Obj_DataGridView.Columns.Add("Share Path", "Share Path")
        Obj_DataGridView.Columns.Add("Remove", "Remove")
        Obj_DataGridView.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
        Obj_DataGridView.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
        ' The columns take about 91.5% and 8% of the grid width, so a 500-pixel grid gives about
        ' 458 and 40 pixels, leaving a little slack at the edge.
        Obj_DataGridView.Columns(0).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(Obj_DataGridView.Width) * 0.915))
        Obj_DataGridView.Columns(1).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(Obj_DataGridView.Width) * 0.08))
        ' This adds the only row, so the styling below can safely refer to row 0.
        Obj_DataGridView.Rows.Add(Share_folder)
        Obj_DataGridView.Rows(0).Cells(0).Style.ForeColor = Color.Blue
        ' The blue underlined Tahoma font makes the first path cell look like a link.
        Obj_DataGridView.Rows(0).Cells(0).Style.Font = New System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Underline)
        ' Clearing the selection keeps the seeded row from showing as selected when the form
        ' opens.
        Obj_DataGridView.ClearSelection()
    End Sub

    ''' <summary>
    ''' Returns True as soon as a root node or a direct child of one is checked. Deeper descendants
    ''' are never examined, and an empty tree gives False.
    ''' </summary>
    Private Function HasCheckedNode(ByVal Obj_TreeView As TreeView) As Boolean
        Dim b_State As Boolean
        Try
            b_State = False
            For Each Obj_TreeNode As System.Windows.Forms.TreeNode In Obj_TreeView.Nodes
                If Obj_TreeNode.Checked Then
                    b_State = True : Return b_State
                End If
                For Each obj_subtreeNode As System.Windows.Forms.TreeNode In Obj_TreeNode.Nodes
                    If obj_subtreeNode.Checked Then
                        b_State = True : Return b_State
                    End If
                Next
                If b_State Then
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' Errors are logged under the name "IsNodeChecked", and the function then falls
            ' through to return False.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "IsNodeChecked")
        End Try
        ' This line is reached only when no checked node was found or an exception occurred, so it
        ' returns False.
        Return b_State
    End Function
#End Region
End Class
End Namespace
