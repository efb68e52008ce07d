Imports Microsoft.VisualBasic.Compatibility
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports Pelvera.Windows.Application.UI

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmAccountSelection

    ''' <summary>
    ''' Passed as the class label on each mGlob.WriteToLog call in this form, together with the name
    ''' of the procedure that failed.
    ''' </summary>
    Private Const ClassName As String = "NTFSMANAGER-Main-frmAccountSelection"
    Private Const ListViewForListing As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"

#Region "Constants"
    Public Const REPORT_ID As String = "Report255"
#End Region

#Region "Local Variables"
    Private bIsSelectedAccountOptionChangedByUser As Boolean = False
    Private bIsFirstColumnClicked As Short
    Private bIsSecondColumnClicked As Short
    Private bIsServerAsc As Boolean
    Private bIsAccountsAsc As Boolean
    Private bIsListView2Clicked As Short
    Private nColumnCount As Short
    Private nSelectedListViewItem As Short
    Private iCurrentSelectedTabFirstListViewItem As Short
    Private iCurrentSelectedTabSecondListViewItem As Short
    Private iListSubItemIndex As Short
    Private iListViewItem As Short
    Private bClearAccountList As Boolean
    Private bIsItemSelectedInBL As Boolean
    Private IsDomainChecked As Boolean
    Private IsServerChecked As Boolean
    Private intSelectedItemIndex As Integer
    Private strSelectedItemText As String
    Private Const UserEnumSavedProfiles As String = "shares"
    Private Const DirServer As String = "dc"
    Private Const USERNAMEFORMATUSER As Short = 1
    Private Const AccountSelectionMsgitems As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."


#End Region
#Region "Objects"
    ''' <summary>
    ''' Declared WithEvents so that objStatusUpdater_ProcessStart receives its ProcessStart event;
    ''' calling StartProcess with the process name "CollectSelectedUsers" is how the tree picked in
    ''' frmUserSelection gets collected.
    ''' </summary>
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(False)
    Private objUserInfoServer As Collection
    Private mstrServerName As String
    Private enmObjectType As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
    Private bIsAccountListLoaded As Boolean
    Private strDCSelectedMode As String
#End Region
#Region "Public Properties."
    Private WithEvents mobjProcessingDialog As ProgressDialogController
    Private strSelectedDomain As String
    Private strSelectedServer As String
    Private strSelectedProfile As String
    Private m_IsInputFromActionPane As Boolean
    Private bIsInputChanged As Boolean
    Private m_objManagerSelectionInfo As PermissionManagerinfo
    Private objSearchInfo As New SearchInfo()
    Private m_IsInputFromProgram As Boolean
    Private m_SearchReportName As String = String.Empty
    Private bIsSearchCancelled As Boolean = False
    Private m_IsSearchLoaded As Boolean = False
    Private bIsSearchCompleted As Boolean = False

    Public Property Modifysharename() As String
    Public Property IsLoadfromModify() As Boolean

    ''' <summary>
    ''' Like the other collection properties below, this starts as an empty instance, so a caller
    ''' can add to it without first checking for Nothing; the setter replaces the whole instance by
    ''' reference and does not copy entries into the old one.
    ''' </summary>
    Private m_dctSelectedDC As New Dictionary(Of String, String)
    Public Property SelectedDC As Dictionary(Of String, String)
        Get
            Return m_dctSelectedDC
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            m_dctSelectedDC = value
        End Set
    End Property

    Private m_dctSelectedWk As New Dictionary(Of String, String)
    Public Property SelectedWk As Dictionary(Of String, String)
        Get
            Return m_dctSelectedWk
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            m_dctSelectedWk = value
        End Set
    End Property

    Private m_dctSERVERUSERENUMMOD As New Dictionary(Of Integer, String)
    Public Property SelectedServerUserEnumMode As Dictionary(Of Integer, String)
        Get
            Return m_dctSERVERUSERENUMMOD
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            m_dctSERVERUSERENUMMOD = value
        End Set
    End Property


    Private m_dctUserEnumMode As New Dictionary(Of Integer, String)
    Public Property SelectedUserEnumMode As Dictionary(Of Integer, String)
        Get
            Return m_dctUserEnumMode
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            m_dctUserEnumMode = value
        End Set
    End Property

    Private m_IsUser As Boolean = False
    Public Property IsUser As Boolean
        Get
            Return m_IsUser
        End Get
        Set(ByVal value As Boolean)
            m_IsUser = value
        End Set
    End Property

    Private m_IsLocalGroup As Boolean = False
    Public Property IsLocalGroup As Boolean
        Get
            Return m_IsLocalGroup
        End Get
        Set(ByVal value As Boolean)
            m_IsLocalGroup = value
        End Set
    End Property

    Private m_IsGlobalGroup As Boolean = False
    Public Property IsGlobalGroup As Boolean
        Get
            Return m_IsGlobalGroup
        End Get
        Set(ByVal value As Boolean)
            m_IsGlobalGroup = value
        End Set
    End Property

    Private m_lstApplyPermissionList As New List(Of String)
    Public Property ApplyPermissionList As List(Of String)
        Get
            Return m_lstApplyPermissionList
        End Get
        Set(ByVal value As List(Of String))
            m_lstApplyPermissionList = value
        End Set
    End Property

    Private m_lstBasicPermissions As New List(Of String)
    Public Property BasicPermissions As List(Of String)
        Get
            Return m_lstBasicPermissions
        End Get
        Set(ByVal value As List(Of String))
            m_lstBasicPermissions = value
        End Set
    End Property

    Private m_lstAdvancedPermissions As New List(Of String)
    Private m_lstCommonPermissions As New List(Of String)
    Public Property CommonPermissions As List(Of String)
        Get
            Return m_lstCommonPermissions
        End Get
        Set(ByVal value As List(Of String))
            m_lstCommonPermissions = value
        End Set
    End Property

    Public Property AdvancedPermissions As List(Of String)
        Get
            Return m_lstAdvancedPermissions
        End Get
        Set(ByVal value As List(Of String))
            m_lstAdvancedPermissions = value
        End Set
    End Property

    Public Property SearchReportName As String
        Get
            Return m_SearchReportName
        End Get
        Set(ByVal value As String)
            m_SearchReportName = value
        End Set
    End Property

    Public Property IsSearchLoaded As Boolean
        Get
            Return m_IsSearchLoaded
        End Get
        Set(ByVal value As Boolean)
            m_IsSearchLoaded = value
        End Set
    End Property

    Private m_TempReportName As String = String.Empty
    Public Property TempReportName As String
        Get
            Return m_TempReportName
        End Get
        Set(ByVal value As String)
            m_TempReportName = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only: a caller hands in the PermissionManagerinfo, which is kept in
    ''' m_objManagerSelectionInfo and cannot be read back through this property.
    ''' </summary>
    Public WriteOnly Property ManagerSelectionInfoObject As PermissionManagerinfo
        Set(ByVal value As PermissionManagerinfo)
            m_objManagerSelectionInfo = value
        End Set
    End Property

    Public Property IsInputFromActionPane As Boolean
        Get
            Return m_IsInputFromActionPane
        End Get
        Set(ByVal value As Boolean)
            m_IsInputFromActionPane = value
        End Set
    End Property

    ''' <summary>
    ''' Typed as Object but stored as a Boolean through CBool, so True, a nonzero number or the
    ''' string "True" all read back as True, while 0 or "False" read back as False; a string that
    ''' CBool cannot convert, such as "abc", throws InvalidCastException from the setter.
    ''' </summary>
    Public Property IsInputFromProgram() As Object
        Get
            Return m_IsInputFromProgram
        End Get
        Set(ByVal value As Object)
            m_IsInputFromProgram = CBool(value)
        End Set
    End Property

    Private m_Statusbarmsg As String
    Public Property Statusbarmsg As String
        Get
            Return m_Statusbarmsg
        End Get
        Set(ByVal value As String)
            m_Statusbarmsg = value
        End Set
    End Property

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Clears the shared ReportHelpers.IsInputAlreadyGiven flag every time the form closes, whether
    ''' through OK, Cancel or the window's close box.
    ''' </summary>
    Private Sub frmAccountSelection_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ReportHelpers.IsInputAlreadyGiven = False
    End Sub


    ''' <summary>
    ''' Prepares the form: checks the backing store for the "Enumerator" tables, builds the grid,
    ''' fills the saved-profile list and stamps a temporary report name.
    ''' </summary>
    Private Sub frmAccountSelection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strProcedureName As String = String.Empty

        Try

            ' Only the MS Access and SQL Server backends get a table check here; any other backend
            ' value skips straight to building the grid.
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            ' InitAccountList must run before anything else touches the grid, because it clears
            ' both its rows and its columns; an account added earlier would be wiped out.
            InitAccountList()
            Call LoadSavedAccountProfiles(Me.SavedProfilesComboBox)
            ' The name is today's date in yyyy-mm-dd form, a space, then the time of day as text
            ' with every ':' replaced by '.', so the result contains no colons.
            Me.TempReportName = VB6.Format(Today(), "yyyy-mm-dd") & " " & Replace(TimeOfDay, ":", ".")
        Catch ex As Exception
            ' Any failure here is only logged; the form still opens, possibly with an empty grid
            ' or profile list.
            Call mGlob.WriteToLog(Err.Number, Err.Description, ClassName, "frmAccountSelection_Load")
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds SelectedAccountsGrid from nothing into three read-only, unsortable columns and puts
    ''' the link row at index 0; clearing both columns and rows first means calling it again never
    ''' leaves duplicate columns behind.
    ''' </summary>
    Private Sub InitAccountList()
        Me.SelectedAccountsGrid.AllowUserToAddRows = False
        Me.SelectedAccountsGrid.AllowUserToResizeRows = False
        Me.SelectedAccountsGrid.ReadOnly = True
        Me.SelectedAccountsGrid.RowHeadersVisible = False
        Me.SelectedAccountsGrid.Rows.Clear()
        Me.SelectedAccountsGrid.Columns.Clear()
        'Create Columns
        Me.SelectedAccountsGrid.Columns.Add("Account Name", "Account Name")
        Me.SelectedAccountsGrid.Columns.Add("Account Type", "Account Type")
        Me.SelectedAccountsGrid.Columns.Add("Remove", "Remove")
        'Disable sorting
        Me.SelectedAccountsGrid.Columns.Item(0).SortMode = DataGridViewColumnSortMode.NotSortable
        Me.SelectedAccountsGrid.Columns.Item(1).SortMode = DataGridViewColumnSortMode.NotSortable
        Me.SelectedAccountsGrid.Columns.Item(2).SortMode = DataGridViewColumnSortMode.NotSortable

        'Add "Click here to add user or group" option in a row
        Me.SelectedAccountsGrid.Rows.Add(New Object() {"Click here to add user or group accounts"})

        Me.SelectedAccountsGrid.Rows.Item(0).Cells(0).Style.ForeColor = Color.Blue
        Me.SelectedAccountsGrid.Rows.Item(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
        Me.SelectedAccountsGrid.ClearSelection()
        ' Each column width is a fraction of the grid width, converted to twips and back to
        ' pixels: for a 500-pixel grid the columns come to about 300, 150 and 45 pixels, together
        ' 99% of the width.
        Me.SelectedAccountsGrid.Columns.Item(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(CDbl(Me.SelectedAccountsGrid.Width)) * 0.6)
        Me.SelectedAccountsGrid.Columns.Item(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(CDbl(Me.SelectedAccountsGrid.Width)) * 0.3)
        Me.SelectedAccountsGrid.Columns.Item(2).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(CDbl(Me.SelectedAccountsGrid.Width)) * 0.09)
    End Sub


    ''' <summary>
    ''' Adds the typed account name to the grid after validating it; the text box is cleared only
    ''' when the add succeeds, so a rejected name stays in place for editing.
    ''' </summary>
    Private Sub cmdAdUserAccounts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdUserAccountsButton.Click
        Dim bIsValidName As Boolean
        Dim username As String = String.Empty
        Dim inputtext As String

        inputtext = Trim(AccountNameTextBox.Text)

        ' An empty or all-blank entry never sets bIsValidName, so it falls through to the "Enter a
        ' valid account name" message rather than being added.
        If Not String.IsNullOrEmpty(inputtext) Then
            'Check get IsValidAccountName for Everyone generic account name,as nothing to 
            'validate if we give this account name we directly add to grid
            If Not String.Equals("Everyone", inputtext, StringComparison.InvariantCultureIgnoreCase) Then
                bIsValidName = mGlob.IsValidAccountName(inputtext)
            Else
                'directly add Everyone user name
                bIsValidName = True
            End If
        End If
        If bIsValidName Then
            If Not ListItemPresentBR(Me.SelectedAccountsGrid, inputtext) Then
                ' Rows.Add with a single value fills only the Account Name cell, lower-cased, so a
                ' typed account has no type text, no Remove label and no Tag; clicking its Remove
                ' column still deletes it because grd_ListMouseClick tests only the column index.
                Me.SelectedAccountsGrid.Rows.Add(LCase(inputtext))
                AccountNameTextBox.Text = String.Empty
            Else
                MessageBox.Show(Quotes(inputtext) & " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        'Unselect all the rows
        If (Me.SelectedAccountsGrid.Rows.Count > 0) Then Me.SelectedAccountsGrid.Rows(0).Selected = False
        If AccountNameTextBox.Enabled = True Then AccountNameTextBox.Focus()

    End Sub

    Private Sub cmdUserAcctInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserAccountInfoButton.Click
        ShowBallonTip("Enter user or group account names." & vbCrLf & _
                      "Example. " & vbCrLf & _
                      "For Builtin account, BUILTIN\Administrators" & vbCrLf & _
                      "For domain account, <Domain Name>\<account Name>" & vbCrLf & _
                      "For Local account, <Server Name>\<Account name>", AccountNameTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)

    End Sub

    ''' <summary>
    ''' Shows the balloon over the given control for 15000 ms, or 15 seconds, with the AliceBlue
    ''' background and the optional title and icon; with the defaults it shows no title and no icon.
    ''' </summary>
    Private Sub ShowBallonTip(ByVal msg As String, ByRef ctrl As System.Windows.Forms.IWin32Window, Optional ByVal title As String = "", Optional ByRef Icon As ToolTipIcon = ToolTipIcon.None)
        With AccountToolTip
            .ToolTipTitle = title
            .ToolTipIcon = Icon
            .ShowAlways = False
            .BackColor = Color.AliceBlue
            .Show(msg, ctrl, 15000)
        End With
    End Sub

    ''' <summary>
    ''' Opens frmAccLoadDlg and, on OK, collects from the server tree when its first tab is active
    ''' and from the scan-profile tree otherwise; unlike the frmUserSelection path this walk runs
    ''' directly in the click handler without a progress display.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        Dim objfrmAccLoadDlg As frmAccLoadDlg = New frmAccLoadDlg()
        Dim result As DialogResult = Nothing
        Try
            result = objfrmAccLoadDlg.ShowDialog()
            If result = Windows.Forms.DialogResult.OK Then
                Me.CollectSelectedUsers(IIf(objfrmAccLoadDlg.FileServerTabs.SelectedIndex = 0, objfrmAccLoadDlg.tvwUserListServers, objfrmAccLoadDlg.ScanProfilesTree), False, False)
            End If
            ' Dispose is reached only when ShowDialog and the collection do not throw; an
            ' exception jumps to the log call and skips it.
            objfrmAccLoadDlg.Dispose()
            objfrmAccLoadDlg = Nothing
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, ClassName, "cmdBrowse_Click")
        End Try
    End Sub
    Private Const ShareFolderMsgitems As String = "Enter the full path of a Share or Shared Folder. Click Add From to load the list of shares, Import to import a list of UNC folder paths from a text file. Select a folder in the list below and Click Edit Folder Options to modify the default properties for scanning each folder."


    ''' <summary>
    ''' Walks every top-level node of the tree, adds each checked, non-server node whose Tag starts
    ''' with the marker, then hands each top-level node to SearchSharesSubNodesUsers to cover its
    ''' descendants.
    ''' </summary>
    Public Sub CollectSelectedUsers(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim IsInputAdded As Boolean
        Dim subitemindex As Integer
        Dim strInputText As String = String.Empty
        Dim strTempServer As String = String.Empty
        Dim strTempAccountName As String


        IsInputAdded = False
        subitemindex = 0
        Try
            For Each objTreenode As TreeNode In trvShareFolder.Nodes
                If (Not objTreenode Is Nothing) And objTreenode.ImageKey = "checked1" And Not (objTreenode.Tag = "server" Or objTreenode.Tag = "scanserver") Then
                    strTempServer = CType(objTreenode.Tag, String)
                End If
                If objTreenode.ImageKey = "checked1" And Not (objTreenode.Tag = "server" Or objTreenode.Tag = "scanserver") Then
                    strInputText = CType(objTreenode.Tag, String)
                    ' The grid gets the node's Text as the account name and its Tag, with every
                    ' copy of the marker removed and trimmed, as the account type: a Tag of "*$^&@
                    ' User" gives "User", with an empty server name.
                    strTempAccountName = strInputText.Replace("*$^&@", "").Trim
                    ' The marker test runs on the untrimmed Tag, so a Tag with blanks in front of
                    ' the marker is skipped even though the Replace and Trim above would have
                    ' cleaned it.
                    If (Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strInputText) AndAlso (strInputText.StartsWith("*$^&@"))) Then
                        Call AddCollectedUsersToListview(objTreenode.Text, strTempAccountName, "")
                    End If

                End If

                ' Every top-level node is passed on, checked or not, and SearchSharesSubNodesUsers
                ' looks at that same node again, so a checked node reaches
                ' AddCollectedUsersToListview twice and relies on its presence check to skip the
                ' repeat.
                Call SearchSharesSubNodesUsers(objTreenode, blnIsCanelled, blnCollect)
            Next

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, ClassName, "CollectSelectedUsers")
        End Try

    End Sub

    ''' <summary>
    ''' Adds the account only when ListItemPresentBR does not already find its name in the grid, so
    ''' names already in the list are skipped without any message.
    ''' </summary>
    Private Sub AddCollectedUsersToListview(ByRef strAccountName As String, ByRef strAccountText As String, ByVal strServerName As String)
        Dim BlnIsUserExist As Boolean
        Try
            BlnIsUserExist = ListItemPresentBR(Me.SelectedAccountsGrid, strAccountName)
            If Not BlnIsUserExist Then
                Call AddSelectedUserToDataGrid(Me.SelectedAccountsGrid, strAccountName, strAccountText, strServerName)

            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, ClassName, "AddCollectedUsersToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Appends one account row with its name, type, a blue underlined "Remove" label and the server
    ''' name in the row's Tag, then clears the selection.
    ''' </summary>
    Private Sub AddSelectedUserToDataGrid(ByRef datagrid As DataGridView, ByVal strAccountName As String, ByVal strAccountType As String, ByVal strServerName As String)
        Dim intindex As Integer
        Dim dgvAccounts As DataGridView
        Try
            ' When called from a thread other than the grid's own, the row is built inside Invoke;
            ' the ByRef parameter is first copied into a local because Visual Basic does not allow
            ' a lambda to use a ByRef parameter.
            If (datagrid.InvokeRequired) Then
                dgvAccounts = datagrid
                ' Invoke waits for the delegate to finish, so the row is in the grid before this
                ' method returns on either path.
                datagrid.Invoke(New MethodInvoker(
                                                Sub()
                                                    intindex = dgvAccounts.Rows.Add
                                                    dgvAccounts.Rows(intindex).Cells(0).Value = strAccountName
                                                    dgvAccounts.Rows(intindex).Cells(1).Value = strAccountType
                                                    dgvAccounts.Rows(intindex).Cells(2).Value = "Remove"
                                                    dgvAccounts.Rows(intindex).Cells(2).Style.ForeColor = Color.Blue
                                                    dgvAccounts.Rows(intindex).Cells(2).Style.Font = New Font("Arial", 8, FontStyle.Underline)
                                                    ' The server name goes into the row's Tag, not into
                                                    ' a visible cell.
                                                    dgvAccounts.Rows(intindex).Tag = strServerName
                                                    dgvAccounts.ClearSelection()
                                                End Sub))
            Else
                intindex = datagrid.Rows.Add
                datagrid.Rows(intindex).Cells(0).Value = strAccountName
                datagrid.Rows(intindex).Cells(1).Value = strAccountType
                datagrid.Rows(intindex).Cells(2).Value = "Remove"
                datagrid.Rows(intindex).Cells(2).Style.ForeColor = Color.Blue
                datagrid.Rows(intindex).Cells(2).Style.Font = New Font("Arial", 8, FontStyle.Underline)
                datagrid.Rows(intindex).Tag = strServerName
                datagrid.ClearSelection()
            End If

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, ClassName, "AddSelectedRsToListView")
        End Try
    End Sub


    ''' <summary>
    ''' Handles one node and its whole subtree for the grid: a checked marker node is added with its
    ''' grandparent's text as server name, a checked "UserList" node adds every account of the saved
    ''' profile named by its text, and each child is handled and then recursed into.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim IsInputAdded As Boolean
        Dim accountstable As Dictionary(Of String, List(Of String))
        Dim subitemindex As Integer
        Dim strServerName As String
        Dim strTemp As String = String.Empty
        Dim strTempAccountText As String = String.Empty


        IsInputAdded = False
        subitemindex = 0
        accountstable = New Dictionary(Of String, List(Of String))

        Try
            If (Not PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strTemp = CType(PresentNode.Tag, String)
            End If
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strTempAccountText = CType(PresentNode.Tag, String)
                strServerName = strTempAccountText.Replace("*$^&@", "").Trim
                If (Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strTempAccountText) AndAlso (strTempAccountText.StartsWith("*$^&@"))) Then
                    ' The server name is read from PresentNode.Parent.Parent, so the node must sit
                    ' at least two levels deep; for a shallower node the access throws, the
                    ' exception is logged and the rest of this subtree is not walked.
                    Call AddCollectedUsersToListview(PresentNode.Text, strServerName, PresentNode.Parent.Parent.Text)
                ElseIf Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strTempAccountText) AndAlso PresentNode.Tag = "UserList" Then
                    ReportHelpers.GetSavedUserAccounts(PresentNode.Text, accountstable)
                    Call AddAccountsFromProfile(Me.SelectedAccountsGrid, accountstable)
                End If
            End If

            ' Each child is handled twice: once in this loop, which only looks at marker nodes,
            ' and again as PresentNode in the recursive call below, which also handles "UserList"
            ' nodes. For a server, group and account chain, the account is checked in the group's
            ' loop and then in its own call.
            If PresentNode.Nodes.Count > 0 Then
                For Each SubNode As TreeNode In PresentNode.Nodes
                    If Not SubNode Is Nothing Then
                        strTemp = String.Empty
                        strTemp = CType(SubNode.Tag, String)
                        strTempAccountText = String.Empty
                        If SubNode.ImageKey = "checked1" And Not (SubNode.Tag = "server" Or SubNode.Tag = "scanserver") Then
                            strTempAccountText = CType(SubNode.Tag, String)
                            strServerName = strTempAccountText.Replace("*$^&@", "").Trim
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strTempAccountText) AndAlso (strTempAccountText.StartsWith("*$^&@")) Then
                                Call AddCollectedUsersToListview(SubNode.Text, strServerName, SubNode.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    Call SearchSharesSubNodesUsers(SubNode, blnIsCancelled, blnCollect)
                Next
            End If

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, ClassName, "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the item at iIndex with no bounds check; an index outside the list throws
    ''' ArgumentOutOfRangeException to the caller, since there is no Try here.
    ''' </summary>
    Private Sub RemoveSelectedComboItem(ByRef objListview As ListView, ByRef iIndex As Integer)

        objListview.Items.RemoveAt(iIndex)
    End Sub

    ''' <summary>
    ''' Closes with DialogResult.OK only after ValidateUserSelection passes; otherwise the form
    ''' stays open with a prompt.
    ''' </summary>
    Private Sub CmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddButton.Click

        If ValidateUserSelection() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("Select at least one user/group account.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' The count must exceed 1 because row 0 is the link row: a grid holding only that row gives 1
    ''' and fails, and one real account gives 2 and passes.
    ''' </summary>
    Private Function ValidateUserSelection() As Boolean

        If Me.SelectedAccountsGrid.Rows.Count > 1 Then Return True Else Return False

    End Function

    ''' <summary>
    ''' Sets DialogResult.Cancel before closing so the caller can tell this apart from OK.
    ''' </summary>
    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    ''' <summary>
    ''' Adds every account from the chosen saved profile on top of those already in the grid; the
    ''' "--Select a Profile--" prompt and empty text are ignored.
    ''' </summary>
    Private Sub cboSavedUserProfiiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SavedProfilesComboBox.SelectedIndexChanged
        Dim accountstable As New Dictionary(Of String, List(Of String))

        Try
            If Me.SavedProfilesComboBox.Items.Count > 0 And SavedProfilesComboBox.Text.ToString() <> "--Select a Profile--" And SavedProfilesComboBox.Text.ToString() <> "" Then
                Call ReportHelpers.GetSavedUserAccounts(Me.SavedProfilesComboBox.Text, accountstable)
                Call AddAccountsFromProfile(Me.SelectedAccountsGrid, accountstable)
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, ClassName, "cboSavedUserProfiiles_SelectedIndexChanged")
        End Try

    End Sub

    ''' <summary>
    ''' Each dictionary key is an account name whose value list holds the account type at index 0
    ''' and the text stored in the row's Tag at index 1; names ListItemPresentBR already finds in
    ''' the grid are skipped.
    ''' </summary>
    Public Sub AddAccountsFromProfile(ByRef objListView As DataGridView, ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))
        Dim iIndex As Integer
        Dim dgvAccounts As DataGridView
        Dim strAccountName As String
        Dim lstAccounts As List(Of String)
        Try

            ' An empty dictionary adds nothing. A value list with fewer than two entries makes the
            ' index throw; the exception is logged and the remaining keys are not added.
            If (dctUserAccounts.Keys.Count > 0) Then

                For Each strKey As String In dctUserAccounts.Keys
                    lstAccounts = New List(Of String)
                    ' TryGetValue replaces the freshly made list with the dictionary's own list,
                    ' and because the key comes from the same dictionary the lookup finds it.
                    dctUserAccounts.TryGetValue(strKey, lstAccounts)
                    strAccountName = String.Empty
                    strAccountName = strKey

                    If Not ListItemPresentBR(objListView, strAccountName) Then

                        If objListView.InvokeRequired Then

                            ' Copied to a local because the lambda cannot use the ByRef parameter;
                            ' Invoke runs the row build on the grid's thread and waits for it to
                            ' finish.
                            dgvAccounts = objListView
                            objListView.Invoke(New MethodInvoker(
                                                     Sub()
                                                         iIndex = dgvAccounts.Rows.Add
                                                         dgvAccounts.Rows(iIndex).Cells(0).Value = strAccountName
                                                         dgvAccounts.Rows(iIndex).Cells(1).Value = lstAccounts(0).ToString()
                                                         dgvAccounts.Rows(iIndex).Cells(2).Value = "Remove"
                                                         dgvAccounts.Rows(iIndex).Cells(2).Style.ForeColor = Color.Blue
                                                         dgvAccounts.Rows(iIndex).Cells(2).Style.Font = New Font("Arial", 8, FontStyle.Underline)
                                                         dgvAccounts.Rows(iIndex).Tag = lstAccounts(1).ToString()
                                                         dgvAccounts.ClearSelection()
                                                     End Sub))
                        Else
                            iIndex = objListView.Rows.Add
                            objListView.Rows(iIndex).Cells(0).Value = strAccountName
                            objListView.Rows(iIndex).Cells(1).Value = lstAccounts(0).ToString()
                            objListView.Rows(iIndex).Cells(2).Value = "Remove"
                            objListView.Rows(iIndex).Cells(2).Style.ForeColor = Color.Blue
                            objListView.Rows(iIndex).Cells(2).Style.Font = New Font("Arial", 8, FontStyle.Underline)

                            objListView.Rows(iIndex).Tag = lstAccounts(1).ToString()
                            objListView.ClearSelection()

                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, ClassName, "AddAccountFromProfile")
        End Try
    End Sub


    ''' <summary>
    ''' The tip is drawn by ShowTipForUserProfile through InfoToolTip, anchored on the profile combo
    ''' box.
    ''' </summary>
    Private Sub ProfileInfoButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProfileInfoButton.Click
        Call ShowTipForUserProfile(Me.InfoToolTip, SavedProfilesComboBox, SavedProfilesComboBox)
    End Sub


#End Region

    ''' <summary>
    ''' Restores the default cursor when the pointer leaves a cell, undoing the hand cursor set by
    ''' the mouse-move handler.
    ''' </summary>
    Private Sub grdSelectedAccounts_CellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SelectedAccountsGrid.CellMouseLeave
        SelectedAccountsGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows a hand cursor only over the link text in column 0 and over cells reading "Remove" in
    ''' column 2, matching the two cells grd_ListMouseClick acts on.
    ''' </summary>
    Private Sub OnAccountGridCellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles SelectedAccountsGrid.CellMouseMove
        Try
            ' A row index of -1 is the header row, which is ignored and keeps whatever cursor was
            ' last set.
            If (e.RowIndex <> -1) Then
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
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, ClassName, "grdSelectedAccounts_CellMouseMove")
        End Try

    End Sub

    ''' <summary>
    ''' Column 2 removes the clicked row, but never row 0, the link row; column 0 of the link row
    ''' opens frmUserSelection and adds what was chosen there.
    ''' </summary>
    Private Sub grd_ListMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SelectedAccountsGrid.CellClick
        Dim dlgResult As New DialogResult
        Dim RowId As Integer
        Dim objSelectUser As frmUserSelection

        Try
            If (e.RowIndex <> -1) Then
                If (e.ColumnIndex = 2) Then
                    If e.RowIndex <> 0 Then
                        If SelectedAccountsGrid.Rows.Count > 1 Then
                            SelectedAccountsGrid.Rows.RemoveAt(e.RowIndex)
                        End If
                    End If
                ElseIf (e.ColumnIndex = 0) And (SelectedAccountsGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts") Then
                    objSelectUser = New frmUserSelection()

                    dlgResult = objSelectUser.ShowDialog()
                    If dlgResult = DialogResult.OK Then
                        ' SelectedButtonIndex picks the source: 0 copies the rows of
                        ' frmUserSelection's grid directly, 1 collects from its domain tree and 2
                        ' from its scan-profile tree.
                        If objSelectUser.SelectedButtonIndex = 0 Then

                            For Each row As DataGridViewRow In objSelectUser.SelectedAccountsGrid.Rows
                                Dim accountName As String = CType(row.Cells(0).Value, String)
                                If Not ListItemPresentBR(SelectedAccountsGrid, accountName) Then

                                    ' Rows added this way hold the lower-cased name and the Remove
                                    ' label only, with no account type or Tag, and use the Tahoma
                                    ' font of the link row rather than the Arial used by the other
                                    ' add paths.
                                    RowId = SelectedAccountsGrid.Rows.Add
                                    SelectedAccountsGrid.Rows(RowId).Cells(0).Value = LCase(accountName)
                                    SelectedAccountsGrid.Rows(RowId).Cells(2).Value = "Remove"

                                    SelectedAccountsGrid.Rows(RowId).Cells(2).Style.ForeColor = Color.Blue
                                    SelectedAccountsGrid.Rows(RowId).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                Else
                                    MessageBox.Show(Quotes(accountName) & " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                End If
                            Next

                            Me.SelectedAccountsGrid.ClearSelection()
                        ElseIf (objSelectUser.SelectedButtonIndex = 2) Then
                            ' objSelectedTreeView must be assigned before StartProcess, because
                            ' the ProcessStart handler reads it as the tree to walk.
                            objSelectedTreeView = objSelectUser.ScanProfilesTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                        ElseIf (objSelectUser.SelectedButtonIndex = 1) Then
                            objSelectedTreeView = objSelectUser.UserDomainTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                        End If
                    End If
                    objSelectUser = Nothing
                End If
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, ClassName, "grdSelectedAccounts_CellContentClick")
        End Try

    End Sub

    ''' <summary>
    ''' Runs the background collection: the run cannot be cancelled and shows a marquee bar; any
    ''' exception ends it without being logged.
    ''' </summary>
    Private Sub objStatusUpdater_ProcessStart(ByVal sender As Object, ByVal args As ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Dim intProgress As Integer = 0
        Dim intCount As Integer
        Dim strAccountName As String
        Dim lstinput As List(Of String)
        Try
            Select Case args.ProcessName
                Case "CollectSelectedUsers"
                    ' The dictionary is reset on each run, so accounts gathered in an earlier run
                    ' are not added again.
                    If IsNothing(m_dctDCSelectedUsers) Then
                        m_dctDCSelectedUsers = New Dictionary(Of String, List(Of String))
                    Else
                        m_dctDCSelectedUsers.Clear()
                    End If

                    ' Gathering and adding are separate steps: the whole tree is walked into the
                    ' dictionary first, then each entry is added to the grid with a progress
                    ' message.
                    Call CollectSelectedUsers1(objSelectedTreeView, False, False)
                    If m_dctDCSelectedUsers.Count > 0 Then
                        strAccountName = ""
                        intCount = m_dctDCSelectedUsers.Count
                        For Each strkey As KeyValuePair(Of String, List(Of String)) In m_dctDCSelectedUsers
                            intProgress = intProgress + 1
                            ' For three gathered accounts the status reads "Adding user or group
                            ' accounts 1 of 3", then "2 of 3" and "3 of 3".
                            objStatusUpdater.OnProcessStatusUpdate("Adding user or group accounts " & intProgress & " of " & intCount)
                            lstinput = strkey.Value
                            strAccountName = strkey.Key
                            ' Passes the key as account name, list entry 0 as account type and
                            ' entry 1, the parent node's text, as the server name kept in the
                            ' row's Tag.
                            AddCollectedUsersToListview(strkey.Key, lstinput(0).ToString, lstinput(1).ToString)
                        Next
                    End If
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Filled by CollectSelectedUsers1 and SearchSharesSubNodesUsers1: the key is the node's Text
    ''' and the value is the Tag without the marker followed by the parent node's text; ContainsKey
    ''' checks mean the first node seen with a given text wins.
    ''' </summary>
    Dim m_dctDCSelectedUsers As Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' The tree walked by the next "CollectSelectedUsers" process run; set in grd_ListMouseClick
    ''' just before StartProcess.
    ''' </summary>
    Private objSelectedTreeView As TreeView

    ''' <summary>
    ''' Same walk as CollectSelectedUsers, but each checked marker node is recorded in
    ''' m_dctDCSelectedUsers instead of being added to the grid, which must already be created
    ''' before this is called.
    ''' </summary>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim IsInputAdded As Boolean
        Dim subitemindex As Integer
        Dim strInputText As String = String.Empty
        Dim strTempServer As String = String.Empty
        Dim strTempAccountName As String


        IsInputAdded = False
        subitemindex = 0
        Try
            For Each objTreenode As TreeNode In trvShareFolder.Nodes
                If (Not objTreenode Is Nothing) And objTreenode.ImageKey = "checked1" And Not (objTreenode.Tag = "server" Or objTreenode.Tag = "scanserver") Then
                    strTempServer = CType(objTreenode.Tag, String)
                End If
                If objTreenode.ImageKey = "checked1" And Not (objTreenode.Tag = "server" Or objTreenode.Tag = "scanserver") Then
                    strInputText = CType(objTreenode.Tag, String)
                    strTempAccountName = strInputText.Replace("*$^&@", "").Trim
                    If (Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strInputText) AndAlso (strInputText.StartsWith("*$^&@"))) Then
                        If Not m_dctDCSelectedUsers.ContainsKey(objTreenode.Text) Then
                            Dim userdetailslist As New List(Of String)
                            userdetailslist.Add(strTempAccountName)
                            userdetailslist.Add(objTreenode.Parent.Text)
                            m_dctDCSelectedUsers.Add(objTreenode.Text, userdetailslist)
                        End If
                    End If

                End If

                ' As in CollectSelectedUsers, the top-level node is seen again by
                ' SearchSharesSubNodesUsers1; the ContainsKey check keeps the second visit from
                ' adding a duplicate key.
                Call SearchSharesSubNodesUsers1(objTreenode, blnIsCanelled, blnCollect)
            Next

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, ClassName, "CollectSelectedUsers1")
        End Try

    End Sub

    ''' <summary>
    ''' Same subtree walk as SearchSharesSubNodesUsers, except that marker nodes are recorded in
    ''' m_dctDCSelectedUsers with the immediate parent's text as second entry, rather than the
    ''' grandparent's text being written to the grid.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim IsInputAdded As Boolean
        Dim accountstable As Dictionary(Of String, List(Of String))
        Dim subitemindex As Integer
        Dim strServerName As String
        Dim strTemp As String = String.Empty
        Dim strTempAccountText As String = String.Empty


        IsInputAdded = False
        subitemindex = 0
        accountstable = New Dictionary(Of String, List(Of String))

        Try
            If (Not PresentNode Is Nothing) And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strTemp = CType(PresentNode.Tag, String)
            End If
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strTempAccountText = CType(PresentNode.Tag, String)
                strServerName = strTempAccountText.Replace("*$^&@", "").Trim
                If (Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strTempAccountText) AndAlso (strTempAccountText.StartsWith("*$^&@"))) Then
                    If Not m_dctDCSelectedUsers.ContainsKey(PresentNode.Text) Then
                        Dim userdetailslist As New List(Of String)
                        userdetailslist.Add(strServerName)
                        userdetailslist.Add(PresentNode.Parent.Text)
                        m_dctDCSelectedUsers.Add(PresentNode.Text, userdetailslist)
                    End If
                ElseIf Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strTempAccountText) AndAlso PresentNode.Tag = "UserList" Then
                    ' "UserList" nodes bypass the dictionary and go straight to the grid through
                    ' AddAccountsFromProfile, so their accounts appear before the dictionary
                    ' entries, which are added only after the whole walk ends.
                    objStatusUpdater.OnProcessStatusUpdate("Loading... user and group accounts from scan profiles")
                    ReportHelpers.GetSavedUserAccounts(PresentNode.Text, accountstable)
                    Call AddAccountsFromProfile(Me.SelectedAccountsGrid, accountstable)
                End If
            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each SubNode As TreeNode In PresentNode.Nodes
                    If Not SubNode Is Nothing Then
                        strTemp = String.Empty
                        strTemp = CType(SubNode.Tag, String)
                        strTempAccountText = String.Empty
                        If SubNode.ImageKey = "checked1" And Not (SubNode.Tag = "server" Or SubNode.Tag = "scanserver") Then
                            strTempAccountText = CType(SubNode.Tag, String)
                            strServerName = strTempAccountText.Replace("*$^&@", "").Trim
                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strTempAccountText) AndAlso (strTempAccountText.StartsWith("*$^&@")) Then
                                ' Without this check, Dictionary.Add would throw on a repeated
                                ' node text and abort the rest of the walk, since each child is
                                ' visited both here and in its own recursive call.
                                If Not m_dctDCSelectedUsers.ContainsKey(SubNode.Text) Then
                                    Dim userdetailslist As New List(Of String)
                                    userdetailslist.Add(strServerName)
                                    userdetailslist.Add(SubNode.Parent.Text)
                                    m_dctDCSelectedUsers.Add(SubNode.Text, userdetailslist)
                                End If
                            End If
                        End If
                    End If
                    Call SearchSharesSubNodesUsers1(SubNode, blnIsCancelled, blnCollect)
                Next
            End If

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, ClassName, "SearchSharesSubNodesUsers1")
        End Try
    End Sub

    ''' <summary>
    ''' If the link row is among the selected rows, the whole selection is cleared, including any
    ''' accounts selected with it: selecting rows 0 and 3 together leaves neither selected.
    ''' </summary>
    Private Sub grdSelectedAccounts_SelectionChanged(sender As Object, e As EventArgs) Handles SelectedAccountsGrid.SelectionChanged
        Dim isAddUser As Boolean
        Try
            For Each row As DataGridViewRow In SelectedAccountsGrid.SelectedRows
                If (row.Cells(0).Value = "Click here to add user or group accounts") Then
                    isAddUser = True
                End If
            Next
            If (isAddUser) Then
                SelectedAccountsGrid.ClearSelection()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Enum UserEnumMode As Integer
        Server = 0
        ComputerProfile = 1
        UserGroupProfile = 2
    End Enum
End Class
End Namespace
