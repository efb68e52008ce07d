' Collects the user and group accounts for a permission replace, and the options that control how
' far below a share the replace reaches, then hands them back to the caller through public
' properties. Accounts reach SelectedAccountsGrid from a typed name, a saved profile, the browse
' dialog, or the selection dialog opened from the grid's first row. Every route runs the
' ReportHelpers duplicate check before adding a row that ends in a "Remove" cell. Tree selections
' are walked by CollectSelectedUsers over the top-level nodes and by SearchSharesSubNodesUsers
' recursively below them. The Replace handler requires at least one real account, and the option
' dialogs seed from and write back to the same properties.
Imports NTFSSecurityManagementSuiteCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' Modal dialog whose result is read through its properties once ShowDialog returns; Replace gives
''' DialogResult.OK and Cancel gives DialogResult.Cancel.
''' </summary>
Public Class frmAccountSelectionforReplace
#Region "Declarations"
    ''' <summary>
    ''' Values are Server = 0, ComputerProfile = 1 and UserGroupProfile = 2, because each unassigned
    ''' member is one more than the member before it.
    ''' </summary>
    Public Enum UserEnumMode
        Server = 0
        ComputerProfile
        UserGroupProfile
    End Enum
    ''' <summary>
    ''' Passed as the module argument to every mGlob.WriteToLog call in this form, so log entries
    ''' can be traced back to it.
    ''' </summary>
    Private Const cMODULENAME As String = "NTFSMANAGER-Main-frmAccountSelectionforReplace"
    Private Const REPORT_NAME As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"
    Public Const REPORT_ID As String = "Report255"
    Private blnServiceSortAscending As Boolean = False
    Private _dataFilterResultCount As Short
    Private _RecordLoadMinLimit As Short
    Private _isFilterExists As Boolean
    Private _SearchInActiveDirectory As Boolean
    Private _dataFiltersearchResultCount As Short

    'Constant to denote the share scan level
    Private mintScanLevelServerShare As Short

    'Constant to denote the server scan level
    Private mintScanLevelServer As Short

    Private mintBrowseScanlevel As Short

    'Constant to denote the Domain scan level
    Private mintScanLevelDomain As Short
    Private mintScanLevelDC As Short
    Private mintScanLevelWK As Short

    Private blnHasActiveDirectory As Boolean
    Private blnIsCurrentDomain As Boolean
    Private mblnDateCancelled As Boolean
    Private mblExchangeScan As Boolean

    Private mintScanLevel As Integer
    Private mstrSelectedScanServer As String

    ' Const for Share Folder 
    Private Const C_XMLNODE_SHARES As String = "shares"

    ' Const for DC 
    Private Const C_XMLNODE_DC As String = "dc"

    Private Const INFINITE_SCAN_LEVEL As Short = 1

    ' ToolTip Value To Show For Search Shares/Folder
    Private Const toolTipText As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."

    Private WithEvents objStatusUpdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
    Private dateFormatIndex As Collection
    Private dateFormat As String

    Private OperationType As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
    Private mblnIsCancelled As Boolean
    Private mstrOperationStatus As String
    Private WithEvents mobjProcessingDialog As NtfsSecurityReports.ProgressDialogController
    Private mStrSelectedDomainSeverDC As String
    Private mNewSelectedDC As String
    Private mNewSelectedWk As String
    Private mblnIsFromCurrentLocationAP As Boolean
    Private mblnIsLocalUserGroupNodeSelected As Boolean
    Private mobjManagerInfo As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
    Private mobjSearchInfoCls As NTFSSecurityManagementSuiteCommon.SearchInfo = New NTFSSecurityManagementSuiteCommon.SearchInfo()

    Private mblnIsInputFromProgram As Boolean

    ' Holds the Search Report Name
    Private sSearchReportName As String = String.Empty
    Private mblnShowSearchShare As Boolean = False

#End Region
#Region "Subfl"


    ' ToolTip Value To Show For Import Option
    Private Const SubflStr As String = "Enter the full path of a Share or Shared Folder. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file. Select a folder in the list below and Click Edit Folder Options to modify the default properties for scanning each folder."
#End Region
#Region "Declarations"
    ''' <summary>
    ''' Backing store for IsSearchLoaded; nothing in this form changes it after it is set to False
    ''' here.
    ''' </summary>
    Private mblnIsSearchLoaded As Boolean = False


    Private mblnIsLocalSelected As Boolean = False

    ''' <summary>
    ''' Backing stores for ApplyPermissionList, BasicPermissions, AdvancedPermissions and
    ''' CommonPermissions. Each starts as an empty list rather than Nothing, and the setters swap in
    ''' whatever list the caller supplies.
    ''' </summary>
    Private mlistApplyPermission As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)
    Private mlistBasicPermission As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)
    Private mlistAdvancedPermission As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)
    Private mlistCommonPermission As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)

    ''' <summary>
    ''' Backing store for SelectedUserEnumMode, keyed by integer; mdctserverUserEnumMode below does
    ''' the same for SelectedServerUserEnumMode.
    ''' </summary>
    Private mdctUserEnumMode As System.Collections.Generic.Dictionary(Of Integer, String) = New System.Collections.Generic.Dictionary(Of Integer, String)
    Private mblnIsUser As Boolean = False
    Private mblnIsLocalGroup As Boolean = False
    Private mblnIsGlobalGroup As Boolean = False

    ''' <summary>
    ''' Filled with a date-and-time name by the Load handler, which overwrites any value a caller
    ''' assigned before the form was shown.
    ''' </summary>
    Private mstrTempReportName As String = String.Empty

    Private mstrstatusBarmsg As String
    ''' <summary>
    ''' Backing stores for SelectedDC and SelectedWk. The getters return these same instances, so a
    ''' caller that edits the returned dictionary changes the form's copy too.
    ''' </summary>
    Private mdctDCName As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)
    Private mdctWKName As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)

    Private mdctserverUserEnumMode As System.Collections.Generic.Dictionary(Of Integer, String) = New System.Collections.Generic.Dictionary(Of Integer, String)

    ''' <summary>
    ''' Shown as the folder path in both the search pattern dialog and the folder level dialog.
    ''' </summary>
    Private msharepath As String = String.Empty
    ''' <summary>
    ''' Set from ReplaceDescendantsCheckBox and IncludeFilesCheckBox by the Replace handler.
    ''' </summary>
    Private _ApplySubDirs As Boolean = False
    Private _ApplySubFiles As Boolean = False
    Private _ApplyLeafNodes As Boolean = False
    ''' <summary>
    ''' Start and end patterns are seeded into frmFolderSearchOption and replaced by its lists when
    ''' it closes. The Replace handler resets both to new empty lists when the pattern button is
    ''' disabled.
    ''' </summary>
    Private mstrSearchStartStringList As List(Of String) = New List(Of String)
    Private mstrSearchEndStringList As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Level options are filled from frmFolderOptionLevels only when that dialog returns OK. The
    ''' Replace handler puts them back to these defaults when the level button is disabled.
    ''' </summary>
    Private mblnIncludeLevels As Boolean = False
    Private _applyonNlevel As Boolean = False
    Private _ApplyUptoNlevel As Boolean = False
    Private _applyafterNlevel As Boolean = False
    Private mintlevel As Integer = 0
    Private mstrReplaceSuffix As String = String.Empty
    ''' <summary>
    ''' InitializeComponent creates the designer controls, so it has to run before any handler or
    ''' property touches a control.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Level number used with whichever of ApplyonNlevel, ApplyUptoNlevel or ApplyafterNlevel is
    ''' True; cmdEditFolderLevels_Click copies it into the matching control of the level dialog.
    ''' </summary>
    Public Property Subfolderlevel() As Integer
        Get
            Return mintlevel
        End Get
        Set(value As Integer)
            mintlevel = value
        End Set
    End Property

    Public Property IncludeLevels As Boolean
        Get
            Return mblnIncludeLevels
        End Get
        Set(value As Boolean)
            mblnIncludeLevels = value
        End Set
    End Property

    Public Property ReplaceSuffix As String
        Get
            Return mstrReplaceSuffix
        End Get
        Set(value As String)
            mstrReplaceSuffix = value
        End Set
    End Property

    ''' <summary>
    ''' Only the first True flag in the order ApplyonNlevel, ApplyUptoNlevel, ApplyafterNlevel,
    ''' ApplyLeafNodes decides which radio button the level dialog opens with.
    ''' </summary>
    Public Property ApplyonNlevel() As Boolean
        Get
            Return _applyonNlevel
        End Get
        Set(value As Boolean)
            _applyonNlevel = value
        End Set
    End Property

    Public Property ApplyUptoNlevel() As Boolean
        Get
            Return _ApplyUptoNlevel
        End Get
        Set(value As Boolean)
            _ApplyUptoNlevel = value
        End Set
    End Property

    Public Property ApplyafterNlevel() As Boolean
        Get
            Return _applyafterNlevel
        End Get
        Set(value As Boolean)
            _applyafterNlevel = value
        End Set
    End Property



    ''' <summary>
    ''' Set by the caller before the dialog opens; the form only reads it to fill the folder path
    ''' boxes of its option dialogs.
    ''' </summary>
    Public Property SharePath As String
        Get
            Return msharepath
        End Get
        Set(value As String)
            msharepath = value
        End Set
    End Property

    ''' <summary>
    ''' This property sets the search start string to look for for searching folder pattern
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SearchStartStringlist() As List(Of String)
        Get
            Return Me.mstrSearchStartStringList
        End Get
        Set(value As List(Of String))
            Me.mstrSearchStartStringList = value
        End Set
    End Property
    ''' <summary>
    ''' This property sets the search end string to look for to search folder pattern
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SearchEndStringlist() As List(Of String)
        Get
            Return Me.mstrSearchEndStringList
        End Get
        Set(value As List(Of String))
            Me.mstrSearchEndStringList = value
        End Set
    End Property


    Public Property ApplySubFiles() As Boolean
        Get
            Return _ApplySubFiles
        End Get
        Set(value As Boolean)
            _ApplySubFiles = value
        End Set
    End Property

    Public Property ApplyLeafNodes() As Boolean
        Get
            Return _ApplyLeafNodes
        End Get
        Set(value As Boolean)
            _ApplyLeafNodes = value
        End Set
    End Property


    Public Property ApplySubDirs() As Boolean
        Get
            Return _ApplySubDirs
        End Get
        Set(value As Boolean)
            _ApplySubDirs = value
        End Set
    End Property
    Private _Modifysharename As String
    Public Property Modifysharename() As String
        Get
            Return _Modifysharename
        End Get
        Set(value As String)
            _Modifysharename = value
        End Set
    End Property
    Private _IsLoadfromModify As Boolean
    Public Property IsLoadfromModify() As Boolean
        Get
            Return _IsLoadfromModify
        End Get
        Set(value As Boolean)
            _IsLoadfromModify = value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' The setter replaces the dictionary reference instead of copying entries into the existing
    ''' one.
    ''' </summary>
    Public Property SelectedDC() As System.Collections.Generic.Dictionary(Of String, String)
        Get
            Return mdctDCName
        End Get
        Set(value As System.Collections.Generic.Dictionary(Of String, String))
            mdctDCName = value
        End Set
    End Property
    Public Property SelectedWk() As System.Collections.Generic.Dictionary(Of String, String)
        Get
            Return mdctWKName
        End Get
        Set(value As System.Collections.Generic.Dictionary(Of String, String))
            mdctWKName = value
        End Set
    End Property
    Public Property SelectedServerUserEnumMode() As System.Collections.Generic.Dictionary(Of Integer, String)
        Get
            Return mdctserverUserEnumMode
        End Get
        Set(value As System.Collections.Generic.Dictionary(Of Integer, String))
            mdctserverUserEnumMode = value
        End Set
    End Property
    Public Property SelectedUserEnumMode() As System.Collections.Generic.Dictionary(Of Integer, String)
        Get
            Return mdctUserEnumMode
        End Get
        Set(value As System.Collections.Generic.Dictionary(Of Integer, String))
            mdctUserEnumMode = value
        End Set
    End Property
    Public Property IsUser() As Boolean
        Get
            Return mblnIsUser
        End Get
        Set(value As Boolean)
            mblnIsUser = value
        End Set
    End Property
    Public Property IsLocalGroup() As Boolean
        Get
            Return mblnIsLocalGroup
        End Get
        Set(value As Boolean)
            mblnIsLocalGroup = value
        End Set
    End Property
    Public Property IsGlobalGroup() As Boolean
        Get
            Return mblnIsGlobalGroup
        End Get
        Set(value As Boolean)
            mblnIsGlobalGroup = value
        End Set
    End Property


#Region "Declarations"
    Public Property ApplyPermissionList() As System.Collections.Generic.List(Of String)
        Get
            Return mlistApplyPermission
        End Get
        Set(value As System.Collections.Generic.List(Of String))
            mlistApplyPermission = value
        End Set
    End Property
    Public Property BasicPermissions() As System.Collections.Generic.List(Of String)
        Get
            Return mlistBasicPermission
        End Get
        Set(value As System.Collections.Generic.List(Of String))
            mlistBasicPermission = value
        End Set
    End Property
    Public Property CommonPermissions() As System.Collections.Generic.List(Of String)
        Get
            Return mlistCommonPermission
        End Get
        Set(value As System.Collections.Generic.List(Of String))
            mlistCommonPermission = value
        End Set
    End Property
    Public Property AdvancedPermissions() As System.Collections.Generic.List(Of String)
        Get
            Return mlistAdvancedPermission
        End Get
        Set(value As System.Collections.Generic.List(Of String))
            mlistAdvancedPermission = value
        End Set
    End Property
    Public Property SearchReportName() As String
        Get
            Return sSearchReportName
        End Get
        Set(value As String)
            sSearchReportName = value
        End Set
    End Property
    Public Property IsSearchLoaded() As Boolean
        Get
            Return mblnIsSearchLoaded
        End Get
        Set(value As Boolean)
            mblnIsSearchLoaded = value
        End Set
    End Property
#End Region

    Public Property TempReportName() As String
        Get
            Return mstrTempReportName
        End Get
        Set(value As String)
            mstrTempReportName = value
        End Set
    End Property
    ''' <summary>
    ''' Write-only; the form keeps the object in mobjManagerInfo, and no getter exposes it again.
    ''' </summary>
    Public WriteOnly Property ManagerSelectionInfoObject() As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
        Set(value As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo)
            mobjManagerInfo = value
        End Set
    End Property

    Public Property IsInputFromActionPane() As Boolean
        Get
            Return mblnIsFromCurrentLocationAP
        End Get
        Set(value As Boolean)
            mblnIsFromCurrentLocationAP = value
        End Set
    End Property
    ''' <summary>
    ''' Declared As Object but stored in a Boolean field, so each assignment goes through VB's
    ''' conversion to Boolean. A value that cannot convert, such as non-numeric text, throws
    ''' InvalidCastException, and the getter returns the boxed Boolean.
    ''' </summary>
    Public Property IsInputFromProgram As Object
        Get
            Return mblnIsInputFromProgram
        End Get
        Set(value As Object)
            mblnIsInputFromProgram = value
        End Set
    End Property
    'Status bar msg object
    Public Property Statusbarmsg As String
        Get
            Return mstrstatusBarmsg
        End Get
        Set(value As String)
            mstrstatusBarmsg = value
        End Set
    End Property
    ''' <summary>
    ''' Clears the shared IsInputAlreadyGiven flag whenever the form closes, whether by Replace,
    ''' Cancel or the window's close box.
    ''' </summary>
    Private Sub frmAccountSelection_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = False
    End Sub
    ''' <summary>
    ''' Checks the database tables for "Enumerator" on the active backend, builds the account grid,
    ''' loads saved profiles and stamps a temporary report name. Any exception is logged, not shown,
    ''' and it skips whatever steps follow it.
    ''' </summary>
    Private Sub frmAccountSelection_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim sCaption As String = String.Empty

        Try
            ' Only the MS Access and SQL Server backends get a table check; any other
            ' BackEndDatabase value skips straight to building the grid.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            Call lvwUserAccountList()


            NtfsSecurityReports.ReportHelpers.LoadSavedAccountProfiles(SavedProfilesComboBox)
            ' The name is the formatted date, a space, then the time text with every colon turned
            ' into a dot. For example, a time converted to text as 2:05:09 PM becomes 2.05.09 PM;
            ' the exact text depends on the current culture.
            mstrTempReportName = VB6.Format(Today, "yyyy-mm-dd") + " " + Replace(TimeOfDay, ":", ".")

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, cMODULENAME, "frmAccountSelection_Load")
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds SelectedAccountsGrid from scratch with three columns and one placeholder row. Other
    ''' handlers depend on that row: fildatagrid counts it, and clicking it opens the account
    ''' selection dialog.
    ''' </summary>
    Private Sub lvwUserAccountList()
        Dim imgRemoveHeader As New DataGridViewImageColumn()
        With Me.SelectedAccountsGrid
            .AllowUserToAddRows = False
            .AllowUserToResizeRows = False
            .ReadOnly = True
            .RowHeadersVisible = False
            .Rows.Clear()
            .Columns.Clear()
            .Columns.Add("Account Name", "Account Name")
            .Columns.Add("Account Type", "Account Type")
            Dim deleteimage As System.Drawing.Image = My.Resources.deleteicon
            imgRemoveHeader.Image = deleteimage
            .Columns.Add("Remove", "Remove")
            .Columns("Remove").Resizable = DataGridViewTriState.[False]
            ' Widths round-trip through twips and come out at about 60, 30 and 9 percent of the
            ' grid width; a 400-pixel grid gives roughly 240, 120 and 36 pixels.
            .Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.SelectedAccountsGrid.Width) * 0.6)
            .Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.SelectedAccountsGrid.Width) * 0.3)
            .Columns(2).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.SelectedAccountsGrid.Width) * 0.09)
            ' The placeholder goes at row 0, and its text is compared literally by the click and
            ' mouse-move handlers, so a change here must be matched there.
            .Rows.Add("Click here to add user or group accounts")
            .Rows(0).Cells(0).Style.ForeColor = Color.Blue
            .Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
            .ClearSelection()
        End With
    End Sub
    ''' <summary>
    ''' Adds the typed account as a lowercase row with an empty type. An empty box leaves
    ''' blnIsValidAccount False, so the user gets the format message instead of an empty row.
    ''' </summary>
    Private Sub cmdAdUserAccounts_Click(sender As Object, e As EventArgs) Handles AddAccountButton.Click
        Dim blnIsValidAccount As Boolean
        Dim strAccountName As String
        Dim strActionInfo As String = String.Empty
        strAccountName = Trim(AccountNameTextBox.Text)

        If Not String.IsNullOrEmpty(strAccountName) Then
            ' "Everyone", in any letter case, is accepted without the Domain\Account check that
            ' mGlob.IsValidAccountName applies to other names.
            If Not String.Equals("Everyone", strAccountName, StringComparison.InvariantCultureIgnoreCase) Then
                blnIsValidAccount = mGlob.IsValidAccountName(strAccountName)
            Else
                blnIsValidAccount = True
            End If
        End If
        If blnIsValidAccount Then
            ' The duplicate check is given the text as typed, while the row stores it lowercased.
            If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(SelectedAccountsGrid, strAccountName) Then
                With Me.SelectedAccountsGrid
                    .Rows.Add(LCase(strAccountName), String.Empty, "Remove")
                End With
                AccountNameTextBox.Text = String.Empty
            Else
                MessageBox.Show(NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strAccountName) + " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
        ' Deselects the placeholder row so it does not look like the current selection, then
        ' returns focus to the text box for the next entry.
        If SelectedAccountsGrid.Rows.Count > 0 Then
            SelectedAccountsGrid.Rows(0).Selected = False
        End If

        If AccountNameTextBox.Enabled Then
            AccountNameTextBox.Focus()
        End If
    End Sub

    Private Sub cmdUserAcctInfo_Click(sender As Object, e As EventArgs) Handles UserAccountInfoButton.Click
        ' Each ChrW(13) & ChrW(10) pair is a CR LF line break inside the balloon text.
        ShowToolTip("Enter user or group account names for which you" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "would like to Grant permissions on files/folders. " & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "Example. " & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "For Builtin account, BUILTIN\Administrators" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "For domain account, <Domain Name>\<account Name>" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "For Local account, <Server Name>\<Account name>", Me.AccountNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Reuses the form's MainToolTip, updating its title, icon and colour on each call, and shows
    ''' the text next to widget for 15000 ms, which is 15 seconds. Setting the local variable to
    ''' Nothing only drops that reference; the shared tooltip keeps its settings.
    ''' </summary>
    Private Sub ShowToolTip(ByVal ToolTipString As String, ByRef widget As IWin32Window, Optional ByVal ToolTipTitle As String = "", Optional ByRef TipIcon As ToolTipIcon = ToolTipIcon.None)
        Dim ToolTip As ToolTip = Me.MainToolTip
        ToolTip.ToolTipTitle = ToolTipTitle
        ToolTip.ToolTipIcon = TipIcon
        ToolTip.ShowAlways = False
        ToolTip.BackColor = Color.AliceBlue
        ToolTip.Show(ToolTipString, widget, 15000)
        ToolTip = Nothing
    End Sub

    ''' <summary>
    ''' Opens frmAccLoadDlg, and on OK collects the checked accounts from the tree on its active
    ''' tab. The dialog is disposed once it has been read.
    ''' </summary>
    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles BrowseButton.Click
        Dim objAccountLoadDlg As frmAccLoadDlg = New frmAccLoadDlg
        Dim lResult As DialogResult = Nothing

        Try

            lResult = objAccountLoadDlg.ShowDialog()
            If (lResult = DialogResult.OK) Then
                ' Tab index 0 selects the server tree tvwUserListServers, and any other tab
                ' selects ScanProfilesTree. IIf evaluates both trees, which here are only field
                ' reads.
                CollectSelectedUsers(IIf(objAccountLoadDlg.FileServerTabs.SelectedIndex = 0, objAccountLoadDlg.tvwUserListServers, objAccountLoadDlg.ScanProfilesTree), False, False)
            End If
            objAccountLoadDlg.Dispose()
            objAccountLoadDlg = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, cMODULENAME, "cmdBrowse_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Walks only the top-level nodes here and hands each one to SearchSharesSubNodesUsers for the
    ''' subtree. A top node is therefore checked twice, and the duplicate test in
    ''' AddCollectedUsersToListview stops the second pass from adding it again. Passing True for
    ''' blnIsCanelled stops any row from being added.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim PresentSelectedNode As System.Windows.Forms.TreeNode
        Dim strNodeTag As String = String.Empty
        Dim strServerIP As String = String.Empty
        Dim shareName As String
        Dim blnIsIPThere As Boolean = False
        Dim intIndex As Integer = 0

        Try
            For Each PresentSelectedNode In trvShareFolder.Nodes
                ' A node counts as selected when its ImageKey is "checked1", which is how these
                ' trees record their check state, and its tag is neither "server" nor
                ' "scanserver".
                If (Not PresentSelectedNode Is Nothing) And (PresentSelectedNode.ImageKey = "checked1") And Not (PresentSelectedNode.Tag = "server" Or PresentSelectedNode.Tag = "scanserver") Then
                    strServerIP = PresentSelectedNode.Tag
                End If
                If (PresentSelectedNode.ImageKey = "checked1") And Not (PresentSelectedNode.Tag = "server" Or PresentSelectedNode.Tag = "scanserver") Then
                    strNodeTag = CType(PresentSelectedNode.Tag, String)
                    ' Every occurrence of the marker prefix is removed and the rest trimmed. That
                    ' remainder ends up in the Account Type column, and the node text becomes the
                    ' account name.
                    shareName = strNodeTag.Replace("*$^&@", "").Trim()
                    If (Not blnIsCanelled) AndAlso (Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@")) Then
                        Call AddCollectedUsersToListview(PresentSelectedNode.Text, shareName, "")
                    End If
                End If

                SearchSharesSubNodesUsers(PresentSelectedNode, blnIsCanelled, blnCollect)


            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, cMODULENAME, "CollectSelectedUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one collected account unless the grid already lists it. AddSelectedRsToListView clears
    ''' the selection, and the newly added last row is then selected.
    ''' </summary>
    Private Sub AddCollectedUsersToListview(ByRef strNodetext As String, ByRef strShareName As String, ByVal strServerName As String)
        Try

            If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(SelectedAccountsGrid, strNodetext) Then

                Call AddSelectedRsToListView(SelectedAccountsGrid, strNodetext, strShareName, strServerName)

                SelectedAccountsGrid.Rows(SelectedAccountsGrid.Rows.Count - 1).Selected = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, cMODULENAME, "AddCollectedUsersToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the account name, the type and the "Remove" text as one new row, then clears the
    ''' selection; the caller may select the new row afterwards.
    ''' </summary>
    Private Sub AddSelectedRsToListView(ByRef objListView As DataGridView, ByVal strname As String, ByVal straccType As String, ByVal SharePath As String)
        Try
            objListView.Rows.Add(strname, straccType, "Remove")
            objListView.ClearSelection()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, cMODULENAME, "AddSelectedRsToListView")
        End Try
    End Sub

    ''' <summary>
    ''' Handles PresentNode itself, then each direct child, then recurses into every child, so every
    ''' node in the subtree is visited. The node's own test needs ImageKey "checked1" and a
    ''' non-server tag, so an unchecked node has an empty strNodeTag and adds nothing.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As System.Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim strNodeTag As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim strServerIP As String = String.Empty
        Dim blnIsIPThere As Boolean = False
        Dim intIndex As Integer = 0
        Dim dctAccountInfo As New Generic.Dictionary(Of String, System.Collections.Generic.List(Of String))
        Dim shareName As String
        Try
            If (Not PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strServerIP = PresentNode.Tag
            End If
            If (PresentNode.ImageKey = "checked1") And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strNodeTag = PresentNode.Tag
            End If
            shareName = strNodeTag.Replace("*$^&@", "").Trim()

            If (Not blnIsCancelled) AndAlso (Not String.IsNullOrEmpty(strNodeTag) AndAlso strNodeTag.StartsWith("*$^&@")) Then
                ' The server name is read from the grandparent node when the node has one, and is
                ' left empty otherwise.
                Call AddCollectedUsersToListview(PresentNode.Text, shareName, If(PresentNode.Parent Is Nothing OrElse PresentNode.Parent.Parent Is Nothing, String.Empty, PresentNode.Parent.Parent.Text))
            ElseIf Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strNodeTag) AndAlso PresentNode.Tag = "UserList" Then
                NtfsSecurityReports.ReportHelpers.GetSavedUserAccounts(PresentNode.Text, dctAccountInfo)
                AddAccountsFromProfile(SelectedAccountsGrid, dctAccountInfo)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each ChildNode As System.Windows.Forms.TreeNode In PresentNode.Nodes
                    If Not ChildNode Is Nothing Then
                        strNodeTag = String.Empty
                        ' Unlike the parent's check, a child reaching the inner test needs only
                        ' the "checked1" image and a non-server tag.
                        strNodeTag = ChildNode.Tag
                        strServerName = String.Empty
                        If (ChildNode.ImageKey = "checked1") And Not (ChildNode.Tag = "server" Or ChildNode.Tag = "scanserver") Then
                            ' Despite its name, strServerName holds the child's tag here, and its
                            ' prefix-stripped form becomes the account type.
                            strServerName = ChildNode.Tag
                            shareName = strServerName.Replace("*$^&@", "").Trim()
                            If (Not blnIsCancelled) AndAlso (Not String.IsNullOrEmpty(strServerName) AndAlso strServerName.StartsWith("*$^&@")) Then

                                ' ChildNode.Parent is PresentNode and cannot be Nothing here. Only
                                ' the grandparent can be missing, and then the server text is
                                ' empty.
                                Call AddCollectedUsersToListview(ChildNode.Text, shareName, If(ChildNode.Parent.Parent Is Nothing, String.Empty, ChildNode.Parent.Parent.Text))

                            End If
                        End If
                    End If
                    ' The child is visited again as PresentNode in the recursive call; by then it
                    ' is already in the grid, so the duplicate test keeps it from being added
                    ' twice.
                    SearchSharesSubNodesUsers(ChildNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            ' Logged under the name SearchSharesSubNodes, which is what to search for in the log.
            mGlob.WriteToLog(Err.Number, Err.Description, cMODULENAME, "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the item at intIndex from a ListView; an index outside the item range makes
    ''' ListView.Items.RemoveAt throw ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub RemoveListItem(ByRef objListView As ListView, ByRef intIndex As Integer)
        objListView.Items.RemoveAt(intIndex)
    End Sub



    ''' <summary>
    ''' With no real account the message is shown and the form stays open with its properties
    ''' untouched. Otherwise DialogResult is set to OK and Close is called, and the rest of the
    ''' handler still runs, copying the check box states into the properties the caller reads.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles ReplaceButton.Click
        If (fildatagrid()) Then
            DialogResult = DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("Select at least one user/group account.", "Examplesoft NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' ApplySubDirs and ApplySubFiles simply mirror their check boxes; the If/ElseIf pairs
        ' cover both states.
        If ReplaceDescendantsCheckBox.Checked = False Then
            ApplySubDirs = False
        ElseIf ReplaceDescendantsCheckBox.Checked = True Then
            ApplySubDirs = True
        End If
        If IncludeFilesCheckBox.Checked = False Then
            ApplySubFiles = False
        ElseIf IncludeFilesCheckBox.Checked = True Then
            ApplySubFiles = True
        End If
        ' Both option buttons are disabled whenever the descendants box is unchecked. In that case
        ' any levels or patterns chosen earlier are reset, so the caller never sees options the
        ' user had switched off.
        If cmdEditFolderLevels.Enabled = False Then
            Subfolderlevel = 0
            IncludeLevels = False
            ApplyonNlevel = False
            ApplyUptoNlevel = False
            ApplyafterNlevel = False
            ApplyLeafNodes = False
            ReplaceSuffix = String.Empty
        End If
        If SearchPatternButton.Enabled = False Then
            SearchStartStringlist = New List(Of String)
            SearchEndStringlist = New List(Of String)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the grid has more than its placeholder row. The placeholder plus one
    ''' account gives Rows.Count = 2 and True; the placeholder alone gives 1 and False.
    ''' </summary>
    Private Function fildatagrid() As Boolean
        Dim Addeditem As Boolean
        ' The first row is the "Click here to add user or group accounts" entry
        If SelectedAccountsGrid.Rows.Count > 1 Then
            Addeditem = True
        Else
            Addeditem = False
        End If
        Return Addeditem
    End Function
    ''' <summary>
    ''' Leaves every property as it was and closes with DialogResult.Cancel.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles CancelButton.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Adds the accounts of the chosen saved profile. The "--Select a Profile--" entry and empty
    ''' text are ignored, so returning the combo box to its prompt adds nothing.
    ''' </summary>
    Private Sub cboSavedUserProfiiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SavedProfilesComboBox.SelectedIndexChanged
        Dim dctUserAccountInfo As New Generic.Dictionary(Of String, System.Collections.Generic.List(Of String))
        Try
            If (SavedProfilesComboBox.Items.Count > 0) And (SavedProfilesComboBox.Text.ToString <> "--Select a Profile--") And (Not SavedProfilesComboBox.Text.ToString = "") Then
                NtfsSecurityReports.ReportHelpers.GetSavedUserAccounts(SavedProfilesComboBox.Text, dctUserAccountInfo)
                AddAccountsFromProfile(SelectedAccountsGrid, dctUserAccountInfo)
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, cMODULENAME, "cboSavedUserProfiiles_SelectedIndexChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Adds one row per dictionary key, taking the first string of that key's list as the account
    ''' type and skipping names already in the grid. Unlike typed entries, these names keep their
    ''' stored letter case.
    ''' </summary>
    Public Sub AddAccountsFromProfile(ByRef objListView As DataGridView, ByVal dctUserAccounts As Generic.Dictionary(Of String, System.Collections.Generic.List(Of String)))
        Dim listSavedUserInfo As System.Collections.Generic.List(Of String)
        Dim strItemName As String
        Try

            If dctUserAccounts.Keys.Count > 0 Then
                For Each strItemName In dctUserAccounts.Keys
                    listSavedUserInfo = New System.Collections.Generic.List(Of String)
                    ' TryGetValue replaces the freshly created list with the stored one. If the
                    ' key has no value, the variable becomes Nothing.
                    dctUserAccounts.TryGetValue(strItemName, listSavedUserInfo)
                    If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(objListView, strItemName) Then
                        With objListView
                            ' Index 0 needs at least one element in the stored list. An empty list
                            ' throws, and the Catch logs it and ends the loop, so the remaining
                            ' keys are not added.
                            .Rows.Add(strItemName, listSavedUserInfo(0).ToString, "Remove")
                        End With
                    End If
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, cMODULENAME, "AddAccountFromProfile")
        End Try
    End Sub

    Private Sub ProfileInfoButton_Click(sender As Object, e As EventArgs) Handles ProfileInfoButton.Click
        NtfsSecurityReports.ReportHelpers.ShowTipForUserProfile(Me.InfoToolTip, Me.SavedProfilesComboBox, Me.SavedProfilesComboBox)
    End Sub

    ''' <summary>
    ''' Ties both option buttons to the descendants check box. The Replace handler reads their
    ''' Enabled state to decide whether to keep level and pattern options, so clearing the box
    ''' throws those options away at Replace time.
    ''' </summary>
    Private Sub chkReplaceDescendants_CheckedChanged(sender As Object, e As EventArgs) Handles ReplaceDescendantsCheckBox.CheckedChanged
        If ReplaceDescendantsCheckBox.Checked Then
            SearchPatternButton.Enabled = True
            cmdEditFolderLevels.Enabled = True
        ElseIf ReplaceDescendantsCheckBox.Checked = False Then
            SearchPatternButton.Enabled = False
            cmdEditFolderLevels.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Seeds frmFolderSearchOption with SharePath and the current start and end lists, shows it,
    ''' then takes its lists back however the dialog was closed. This differs from the level dialog,
    ''' which only copies back on OK.
    ''' </summary>
    Private Sub btnSearchPattern_Click(sender As Object, e As EventArgs) Handles SearchPatternButton.Click
        Dim searchStartString As String = String.Empty
        Dim searchEndString As String = String.Empty
        Try
            Dim searchPatternOption As frmFolderSearchOption = Nothing
            searchPatternOption = New frmFolderSearchOption()
            searchPatternOption.txtFolderPath.Text = SharePath
            'If exists then it will feed the items to the forms
            If (Me.SearchStartStringlist.Count) Then
                For Each searchStartString In Me.SearchStartStringlist
                    If (Not String.IsNullOrWhiteSpace(searchStartString.Trim())) Then
                        searchPatternOption.StartTextBox.Enabled = True
                        searchPatternOption.StartListView.Items.Add(searchStartString)
                        searchPatternOption.btnRemove.Enabled = True
                        searchPatternOption.btnReset.Enabled = True
                    End If
                Next
            End If
            If (Me.SearchEndStringlist.Count) Then
                For Each searchEndString In Me.SearchEndStringlist
                    If (Not String.IsNullOrWhiteSpace(searchEndString.Trim())) Then
                        searchPatternOption.EndTextBox.Enabled = True
                        searchPatternOption.EndListView.Items.Add(searchEndString)
                        searchPatternOption.btnEndRemove.Enabled = True
                        searchPatternOption.btnEndReset.Enabled = True
                    End If
                Next
            End If
            ' Empty lists explicitly disable remove and reset. A list that holds only blank
            ' strings leaves those buttons at the dialog's own initial state.
            If (Me.SearchStartStringlist.Count = 0) Then
                searchPatternOption.btnRemove.Enabled = False
                searchPatternOption.btnReset.Enabled = False
            End If
            If (Me.SearchEndStringlist.Count = 0) Then
                searchPatternOption.btnEndRemove.Enabled = False
                searchPatternOption.btnEndReset.Enabled = False
            End If
            searchPatternOption.ShowDialog()
            Me.SearchStartStringlist = searchPatternOption.SearchStartStringList
            Me.SearchEndStringlist = searchPatternOption.SearchEndStringList
            searchPatternOption = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, cMODULENAME, "btnSearchPattern_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Opens frmFolderOptionLevels with the current level choice preselected, and on OK copies all
    ''' seven level properties back from it. When no level flag is True, no radio button is set and
    ''' the dialog shows its own default.
    ''' </summary>
    Private Sub cmdEditFolderLevels_Click(sender As Object, e As EventArgs) Handles cmdEditFolderLevels.Click

        Try


            Dim editFolderOptionLevels As frmFolderOptionLevels = Nothing
            editFolderOptionLevels = New frmFolderOptionLevels

            editFolderOptionLevels.txtFolderPath.Text = SharePath
            If ApplyonNlevel = True Then
                editFolderOptionLevels.ApplyOnlyonRadio.Checked = True

                editFolderOptionLevels.UDApplyOnlyon.Value = Subfolderlevel

            ElseIf ApplyUptoNlevel = True Then
                editFolderOptionLevels.ApplyUptoRadio.Checked = True
                editFolderOptionLevels.UDApplyUpto.Value = Subfolderlevel

            ElseIf ApplyafterNlevel = True Then
                editFolderOptionLevels.ApplyAfterRadio.Checked = True
                editFolderOptionLevels.UDApplyafter.Value = Subfolderlevel

            ElseIf ApplyLeafNodes = True Then
                editFolderOptionLevels.ApplyLeafOnlyRadio.Checked = True

            End If
            ' The values are copied back only when OK closed the dialog; Cancel keeps the current
            ' ones.
            If editFolderOptionLevels.ShowDialog() = DialogResult.OK Then
                Subfolderlevel = editFolderOptionLevels.Subfolderlevel
                ReplaceSuffix = editFolderOptionLevels.ReplaceSuffix
                IncludeLevels = editFolderOptionLevels.IncludeLevels
                ApplyonNlevel = editFolderOptionLevels.ApplyonNlevel
                ApplyUptoNlevel = editFolderOptionLevels.ApplyUptoNlevel
                ApplyafterNlevel = editFolderOptionLevels.ApplyafterNlevel
                ApplyLeafNodes = editFolderOptionLevels.ApplyLeafNodes
            End If
            editFolderOptionLevels = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, cMODULENAME, "cmdEditFolderLevels_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Event raises when click any cell in the grid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub grdSelectedAccounts_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles SelectedAccountsGrid.CellContentClick
        Dim rowindex As Integer
        Dim dr As DialogResult = Nothing
        Dim objuserselection As frmUserSelection = Nothing
        Try

            If (e.RowIndex <> -1) Then
                If (e.ColumnIndex = 2) Then
                    If (SelectedAccountsGrid.Rows.Count > 1) Then
                        SelectedAccountsGrid.Rows.RemoveAt(e.RowIndex)
                    End If
                ElseIf ((e.ColumnIndex = 0) And (SelectedAccountsGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts")) Then
                    objuserselection = New frmUserSelection()
                    dr = objuserselection.ShowDialog()
                    If dr = DialogResult.OK Then
                        ' SelectedButtonIndex chooses the source: 0 copies the dialog's own grid
                        ' rows, 1 walks its domain tree and 2 walks its scan-profile tree, both
                        ' through CollectSelectedUsers.
                        If (objuserselection.SelectedButtonIndex = 0) Then
                            Dim row As DataGridViewRow
                            For Each row In objuserselection.SelectedAccountsGrid.Rows
                                ' Each account copied from the dialog is stored lowercased with an
                                ' empty type cell and a blue underlined "Remove" link. A duplicate
                                ' gets its own message box and the loop carries on with the next
                                ' row.
                                Dim selectedNode As String = row.Cells(0).Value
                                If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(SelectedAccountsGrid, selectedNode) Then
                                    rowindex = SelectedAccountsGrid.Rows.Add()
                                    SelectedAccountsGrid.Rows(rowindex).Cells(0).Value = LCase(selectedNode)
                                    SelectedAccountsGrid.Rows(rowindex).Cells(2).Value = "Remove"
                                    SelectedAccountsGrid.Rows(rowindex).Cells(2).Style.ForeColor = Color.Blue
                                    SelectedAccountsGrid.Rows(rowindex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                Else
                                    MessageBox.Show(NTFSSecurityManagementSuiteCommon.mGlob.Quotes(selectedNode) + " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                End If
                            Next
                            SelectedAccountsGrid.ClearSelection()
                        ElseIf (objuserselection.SelectedButtonIndex = 2) Then
                            CollectSelectedUsers(objuserselection.ScanProfilesTree, False, False)
                        ElseIf (objuserselection.SelectedButtonIndex = 1) Then
                            CollectSelectedUsers(objuserselection.UserDomainTree, False, False)
                        End If
                    End If
                    objuserselection = Nothing
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, cMODULENAME, "grdSelectedAccounts_CellContentClick")
        End Try
    End Sub
    ''' <summary>
    ''' Event raises when hover out the cell
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub grdSelectedAccounts_CellMouseLeave(sender As Object, e As DataGridViewCellEventArgs) Handles SelectedAccountsGrid.CellMouseLeave
        ' Returns the grid cursor to the arrow whenever the pointer leaves a cell, undoing the
        ' hand cursor set on mouse move.
        SelectedAccountsGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Event raises when hover is done on cell 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnAccountGridCellMouseMove(sender As Object, e As DataGridViewCellMouseEventArgs) Handles SelectedAccountsGrid.CellMouseMove
        Try


            ' Shows the hand cursor only over the placeholder link in column 0 and over "Remove"
            ' cells in column 2. Every other cell gets the default arrow, matching what
            ' CellContentClick acts on.
            If (e.ColumnIndex = 0) Then
                If (SelectedAccountsGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts") Then
                    SelectedAccountsGrid.Cursor = Cursors.Hand
                Else
                    SelectedAccountsGrid.Cursor = Cursors.Default
                End If
            ElseIf (e.ColumnIndex = 2) Then
                If (SelectedAccountsGrid.Rows(e.RowIndex).Cells(2).Value = "Remove") Then
                    SelectedAccountsGrid.Cursor = Cursors.Hand
                Else
                    SelectedAccountsGrid.Cursor = Cursors.Default
                End If
            Else
                SelectedAccountsGrid.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, cMODULENAME, "grdSelectedAccounts_CellMouseMove")
        End Try
    End Sub
End Class
End Namespace
