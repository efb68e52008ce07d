' Drives the share-selection dialog: loading sets up one of two panel layouts, reloads saved
' profiles and servers and rebuilds the share grid, and the OK handler checks whichever selection
' mode is chosen before closing with DialogResult.OK. Server and credential checks run in a chain,
' ValidateServerName then ValidateContextDetails, and each shows its own message box on failure.
' For a typed server, ProcessManualUserServerInput looks for stored status rows and runs share
' enumeration through CollectSharedFolders when needed. It then reads the enumerated shares back
' from the Access or SQL Server backend into a tree view. Tree helpers walk nodes depth-first to
' decide whether anything usable is checked.
Imports Microsoft.VisualBasic.PowerPacks
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Application.UI
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmShareSelection
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each selection mode is identified by the caption text of SelectedValue, including its &amp;
    ''' accelerator, and has its own check. Any failed check shows a message and exits without
    ''' closing, so the dialog stays open for correction. Only falling through all checks reaches
    ''' the OK result.
    ''' </summary>
    Private Sub HandleOkClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfirmButton.Click
        Dim strComp As String = ""
        Try
            strComp = SelectedValue

            ' Server mode first checks the typed server and credentials. It then requires either a
            ' live connection (specific shares) or a non-empty mHostShareInfo (all shares).
            If strComp = "Se&lect shares from server" Then
                If ValidateServerName() Then

                    If SpecificSharesRadio.Checked Then
                        If DomainComboBox.Text = "Enter the name of a server" Then
                            MessageBox.Show("Enter a valid server name", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        Else
                            ' _connectionEstablished2 is read right after StartProcess returns, so
                            ' the "MakeConnection" work must have set it by then; if it is False
                            ' the dialog stays open.
                            Updater.StartProcess(Nothing, "MakeConnection", Nothing)
                            If _connectionEstablished2 = False Then
                                Exit Sub
                            End If
                        End If
                    ElseIf AllSharesRadio.Checked Then
                        If mHostShareInfo.Count = 0 Then
                            MessageBox.Show("Select Shares", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                    End If
                Else
                    Exit Sub
                End If
            ElseIf strComp = "&Manually enter Share/ folder path" Then


                ' Manual mode only requires at least one row in ShareGrid; the rows themselves are
                ' not checked here.
                If ShareGrid.Rows.Count = 0 Then
                    MessageBox.Show("Please add atleast one share", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            ElseIf strComp = "Scan &Profiles" Then
                If (HasCheckedServerNodes(FavoritesTree)) = False Then
                    MessageBox.Show("Select Shares", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            ElseIf strComp = "Brows&e Network domains to select Servers and Shares" Then


                ' Enumeration mode is chosen from the two radio buttons; if neither is checked,
                ' the current EnumerationMode is kept and written out unchanged.
                If (HasCheckedServerNodes(PermissionTree)) = True Then

                    If RemoteOnlyRadio.Checked Then
                        NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration
                    ElseIf LocalOnlyRadio.Checked Then
                        NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
                    End If
                    Dim DirectoryPath As String = "Settings"
                    ' Persists settings to Settings\SQLServerDetails.xml. It passes "MDB" for an
                    ' Access backend and "SQL" for any other, together with the current
                    ' enumeration mode and the AD domain controller, server and workstation flags.
                    NTFSSecurityManagementSuiteCommon.mGlob.CheckandCreateDatabaseSettings(IO.Path.Combine(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(DirectoryPath, True), "SQLServerDetails.xml"), IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, "MDB", "SQL"), False, "", "", NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode, True, 30, True, "ShowAll", NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsADDomainControllers, NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsADServers, NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsADWorkstations, True)

                Else
                    MessageBox.Show("Select Shares", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            End If
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            ' Errors are logged under "btnOK_Click" and the dialog is left open.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "btnOK_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first search that stops at the first checked node whose ImageKey is neither
    ''' "domainerror" nor "computererror". A checked node carrying an error key does not count, but
    ''' its descendants are still searched, so a valid checked child under an error domain still
    ''' returns True.
    ''' </summary>
    Private Function HasCheckedNodes(ByRef objTree As Object) As Boolean

        Dim mFound As Boolean = False
        For Each Node As TreeNode In objTree.nodes
            If Node.Checked = True AndAlso Not (Node.ImageKey() = "domainerror" Or Node.ImageKey() = "computererror") Then
                mFound = True
                Exit For
            Else
                ' mFound is passed ByRef so the recursion can report a hit back up; the loop exits
                ' as soon as it is set.
                HasCheckedChildNode(Node, mFound)
                If mFound Then
                    Exit For
                End If
            End If
        Next
        Return mFound
    End Function

    ''' <summary>
    ''' Tests the node itself before its children. A top-level node that failed the test in
    ''' HasCheckedNodes is tested again here, with the same result, before its children are visited.
    ''' </summary>
    Private Sub HasCheckedChildNode(ByVal objNode As System.Windows.Forms.TreeNode, ByRef mFound As Boolean)
        If objNode.Checked = True AndAlso Not (objNode.ImageKey() = "domainerror" Or objNode.ImageKey() = "computererror") Then
            mFound = True
            Exit Sub
        End If
        For Each Node As TreeNode In objNode.Nodes
            HasCheckedChildNode(Node, mFound)
            ' Stops walking siblings once any descendant has set the flag.
            If mFound Then
                Exit Sub
            End If
        Next
    End Sub

    Private Sub OnCancelClicked(ByVal sender As Object, ByVal e As EventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Resets the selection state flags, then picks one of two layouts. With _isCurrentUser the
    ''' progress panel is shown and the shares grid loader runs; otherwise credentials are hidden,
    ''' the action panel is shown and OnSharesLoaded runs.
    ''' </summary>
    Private Sub OnFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            _isDomainSelected = False
            _isAuditing = False
            _connectionEstablished = False
            _isManualEntry = False
            ' The placeholder text set here is the same string that the OK handler and
            ' ValidateServerName reject as a server name.
            DomainComboBox.Text = "Enter the name of a server"
            If _isCurrentUser Then
                ActionPanel.Visible = False
                ProgressPanel.Visible = True
                If IsSharePath Then
                    StopButton.Text = "&Manually enter Share path"

                End If
                OnSharesGridLoad(sender, e)
            Else
                pnlCredentials.Visible = False
                ActionPanel.Visible = True
                ProgressPanel.Visible = False
                OnSharesLoaded(sender, e)
            End If

            ' OK starts disabled; ProcessManualUserServerInput sets it again from whether a shared
            ' folder is selected in FavoritesTree.
            ConfirmButton.Enabled = False
            DomainComboBox.Focus()
            NTFSSecurityManagementSuiteCommon.mGlob.LoadExistingProfiles(ServerComboBox)
            NTFSSecurityManagementSuiteCommon.mGlob.LoadExistingServer(DomainComboBox)
            ' Runs after the load handlers and clears ShareGrid's rows and columns, so the grid
            ' always starts empty with its path and Remove columns.
            ConfigureShareGrid(ShareGrid)
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmCredentials_Load")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch; the path column header reads "Share path" or "Share/folder
    ''' path" depending on IsSharePath. Widths are set by index, so the path column must be added
    ''' before Remove, giving 300 and 51 pixels.
    ''' </summary>
    Private Sub ConfigureShareGrid(ByRef dgvShares As DataGridView)
        dgvShares.Refresh()
        dgvShares.Rows.Clear()
        dgvShares.Columns.Clear()
        If IsSharePath Then
            dgvShares.Columns.Add("Share path", "Share path")
        Else
            dgvShares.Columns.Add("Share/folder path", "Share/folder path")
        End If

        ' Users cannot add or edit rows directly, so rows can only come from code.
        dgvShares.AllowUserToAddRows = False
        dgvShares.AllowUserToResizeRows = False
        dgvShares.ReadOnly = True
        dgvShares.RowHeadersVisible = False
        dgvShares.Columns.Add("Remove", "Remove")
        dgvShares.Columns("Remove").Resizable = DataGridViewTriState.False
        dgvShares.Columns(0).Width = 300
        dgvShares.Columns(1).Width = 51
    End Sub


    ''' <summary>
    ''' Rejects an empty or placeholder server name, then lets ValidateContextDetails decide the
    ''' final result. Any exception is logged, and the function returns whatever mReturn held at
    ''' that point.
    ''' </summary>
    Private Function ValidateServerName() As Boolean
        Dim mReturn As Boolean = False
        Try

            If String.IsNullOrEmpty(DomainComboBox.Text.Trim.ToString) = True Or DomainComboBox.Text.Trim.ToString = "Enter the name of a server" Then
                MessageBox.Show("Enter a valid server name.", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                mReturn = False
                ' Switching back to SpecificSharesRadio puts the user on the option that uses the
                ' server box before that box gets focus.
                SpecificSharesRadio.Checked = True
                DomainComboBox.Focus()
                Exit Function
            Else
                mReturn = True
            End If

            'Validate User Entered Credentials
            If ValidateContextDetails() = True Then
                mReturn = True
            Else
                mReturn = False
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateConnectionDetails")
        End Try
        Return mReturn
    End Function


    ''' <summary>
    ''' To validate user entered context details
    ''' </summary>
    Public Function ValidateContextDetails() As Boolean

        ' Credentials are only checked when IncludeHiddenCheck is unchecked; when it is checked,
        ' the function returns True at once. Otherwise the user name in ServerComboBox must be
        ' non-empty and pass IsValidAccountName, and PathTextBox must be non-empty. The first
        ' failure shows a warning and returns False.
        Dim mReturn As Boolean = False

        Try

            If IncludeHiddenCheck.Checked = False Then
                If String.IsNullOrEmpty(ServerComboBox.Text.Trim.ToString) = True Then
                    MessageBox.Show("Enter a valid user name in domain\username format.", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    mReturn = False
                    Exit Function
                End If

                'to check  valid user account name


                If NTFSSecurityManagementSuiteCommon.mGlob.IsValidAccountName(ServerComboBox.Text.Trim.ToString) = True Then
                    mReturn = True

                    ' Only reached when the account name is valid, so an invalid name never
                    ' reaches the password message.
                    If String.IsNullOrEmpty(PathTextBox.Text.Trim.ToString) = True Then
                        MessageBox.Show("Password field cannot be empty.", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        mReturn = False
                        SpecificSharesRadio.Checked = True
                        PathTextBox.Focus()
                        Exit Function
                    Else
                        mReturn = True

                    End If

                Else

                    mReturn = False
                    MessageBox.Show("Enter a valid user name in domain\username format.", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Function
                End If
            Else
                mReturn = True
            End If


        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateContextDetails")

        End Try
        Return mReturn
    End Function

    ''' <summary>
    ''' Searches top-level PermissionTree nodes for one whose ImageKey is "checked1" and whose Tag
    ''' is one of the listed node kinds or starts with a fixed marker prefix. Other nodes are handed
    ''' to HasCheckedShareNode, which reports back through mReturn ByRef. mReturn starts False, so
    ''' an empty tree returns False.
    ''' </summary>
    Private Function HasCheckedServerNode() As Boolean

        Dim mReturn As Boolean
        For Each Node1 As TreeNode In PermissionTree.Nodes


            ' Tag is taken as a string here so the prefix test below can use StartsWith.
            Dim mFullPath As String = Node1.Tag

            If Node1.ImageKey() = "checked1" AndAlso (Node1.Tag = "server" Or Node1.Tag = "scanserver" Or Node1.Tag = "domainname" Or Node1.Tag = "profilename" Or Node1.Tag = "ShareList" Or Node1.Tag = "rootscan" Or mFullPath.StartsWith("*$^&@")) Then
                mReturn = True
                Exit For
            Else
                HasCheckedShareNode(Node1, mReturn)
                If mReturn Then
                    Exit For
                End If
            End If
        Next
        Return mReturn
    End Function

    ''' <summary>
    ''' Handles a server typed by the user. It builds a one-entry server list, decides whether
    ''' shares need enumerating, loads the stored shares under ReferenceNode, and sets the OK button
    ''' from FavoritesTree.
    ''' </summary>
    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ReferenceNode As TreeNode, ISProfile As Boolean)

        If colSharedFoldersInfo Is Nothing Then
            colSharedFoldersInfo = New Collection
        End If
        Dim mReportId As Short

        ' The numeric part of the report id is taken by removing "Report" and converting to Short.
        ' For example, "Report230" gives 230 and continues, while 220 or less returns before any
        ' work, leaving the cursor and tree unchanged.
        mReportId = Replace(ReportHelpers.REPORT_ID, "Report", "")
        If mReportId <= 220 Then
            Exit Sub
        End If

        Dim mServerArrayList As List(Of String) = New List(Of String)
        Dim mUserandPasswordDictionary As New Dictionary(Of String, String)()

        If Not mServerArrayList.Contains(strServerName) Then
            mServerArrayList.Add(strServerName)
        End If
        Cursor.Current = Cursors.WaitCursor

        ' Without a refresh, enumeration runs only if some server has no status row for this
        ' report; a refresh always re-enumerates. The database name comes from DbName for Access
        ' and from SingleSQLDbName otherwise.
        If blnIsRefresh = False Then
            Dim mFlagServer As Boolean = AnyShareWithoutStatus(mServerArrayList, "Reports-Enumeration-Shares", IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupModule.GObj_DataHandler.GetTableResName("Enumerator"))

            If mFlagServer = True Then
                CollectSharedFolders(mServerArrayList, False)
            End If
        Else
            CollectSharedFolders(mServerArrayList, True)

        End If

        ' Shares are loaded from the database in both cases, so when no new enumeration ran the
        ' tree shows what was stored earlier.
        LoadSharesToTreeView(mServerArrayList, ReferenceNode, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupModule.GObj_DataHandler.GetTableResName("Enumerator"), True, ISProfile)
        ConfirmButton.Enabled = ReportHelpers.IsAnySharedFolderSelectedInTreeview(FavoritesTree)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns True as soon as one server lacks a tblStatus row for the report, and False for an
    ''' empty list or when every server has one. The report key is the text after the first dash, so
    ''' "Reports-Enumeration-Shares" becomes "Enumeration-Shares".
    ''' </summary>
    Private Function AnyShareWithoutStatus(ByRef mServerList As List(Of String), ByRef mReportName As String, ByRef mDbName As String, mTablePrefix As String) As Boolean
        Dim mServers As String = String.Empty
        Dim mStrCollec As String

        Dim mFlag As Boolean = False
        Dim mReportNameVer As String = Mid(mReportName, InStr(mReportName, "-") + 1)

        If mServerList.Count > 0 Then
            ' Access tables have no prefix, so the prefix is cleared and only the GetSQLTablesName
            ' part remains in the table name.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mTablePrefix = String.Empty
            End If

            For Each srvName As String In mServerList

                Dim strCol As String
                ' "DOM\SRV" is matched as "\\SRV". A name without a backslash is used whole,
                ' so "SRV" is also matched as "\\SRV".
                If InStr(srvName, "\") <> 0 Then
                    strCol = Mid(srvName, InStr(srvName, "\") + 1)

                Else
                    strCol = srvName

                End If
                ' Matches rows by the UNC form "\\" plus the server part and by the shortened
                ' report name, both quoted with mGlob.Quotes.
                mStrCollec = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName & mTablePrefix & "tblStatus]where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strCol) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(mReportNameVer)

                If ReportHelpers.HasData(mStrCollec, mDbName) = False Then
                    mFlag = True
                    Exit For
                End If
            Next
        End If

        Return mFlag
    End Function


    ''' <summary>
    ''' For each server it strips any "DOMAIN\" part, gets stored credentials for that computer and
    ''' domain, and tests them with GetNetBiosDomainName. Passing credentials are queued, and
    ''' failing ones open frmSession. The queued list goes to the enumerator in a single call after
    ''' the backend tables are checked.
    ''' </summary>
    Private Sub CollectSharedFolders(ByVal ServerArrayList As List(Of String), blnIsRefresh As Boolean)
        Dim mResult As Windows.Forms.DialogResult
        Dim mEnumerator As NTFSChangeAuditorAnalyser.Enumerator
        Dim mScanArrayList As New List(Of DomainUserNameandPasswordInfo)
        Dim arrTemp As String() = Nothing

        ' Sets the data handler's resource and tab before the handler is shared with the
        ' enumerator.
        StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"

        mEnumerator = New NTFSChangeAuditorAnalyser.Enumerator
        mEnumerator.GObj_DataHandler = StartupModule.GObj_DataHandler

        If Not ServerArrayList Is Nothing Then
            If ServerArrayList.Count > 0 Then
                ReDim arrTemp(ServerArrayList.Count - 1)
            End If
            For intLoop As Int32 = 0 To ServerArrayList.Count - 1

                Dim mCMServerName As String = String.Empty
                mCMServerName = ServerArrayList.Item(intLoop).ToString

                Dim mOriginalName As String = String.Empty
                mOriginalName = mCMServerName


                Dim mCredentials As New DomainUserNameandPasswordInfo

                If InStr(mCMServerName, "\") <> 0 Then
                    mCMServerName = Mid(mCMServerName, InStr(mCMServerName, "\") + 1)
                End If

                arrTemp(intLoop) = mCMServerName

                Dim mDomainName As String = String.Empty

                ' The domain is the text before the first backslash, so "CORP\FS01" gives server
                ' "FS01" and domain "CORP"; a bare name leaves the domain empty.
                If InStr(mOriginalName, "\") <> 0 Then
                    mDomainName = Mid(mOriginalName, 1, InStr(mOriginalName, "\") - 1)
                End If

                mCredentials = (ReportHelpers.GetComputerDomainNameUserNamePasswordList(mCMServerName, Me.Handle.ToInt32, mDomainName))

                Dim mFValue As Boolean = NTFSSecurityManagementSuiteCommon.Utilities.GetNetBiosDomainName(mCMServerName, mCredentials.UserName, mCredentials.Password, "", True, Nothing, "")

                If mFValue = False Then

                    Dim frmSession As frmSession
                    frmSession = My.Forms.frmSession
                    frmSession.ServerNameLabel.Text = mCMServerName
                    ' Cancelling the session dialog for any server exits the whole method. No
                    ' server in the list is then enumerated, including those already queued.
                    mResult = frmSession.ShowDialog
                    If mResult = Windows.Forms.DialogResult.Cancel Then
                        Exit Sub
                    End If
                    Dim mNewCredentials As DomainUserNameandPasswordInfo
                    mNewCredentials = New NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo
                    ' Credentials are looked up again after the dialog closes, and that result is
                    ' queued in place of the first one.
                    mNewCredentials = (ReportHelpers.GetComputerDomainNameUserNamePasswordList(mCMServerName, Me.Handle.ToInt32, mDomainName))

                    mScanArrayList.Add(mNewCredentials)
                    frmSession = Nothing
                Else
                    mScanArrayList.Add(mCredentials)
                End If

            Next

            ' The enumerator tables are prepared for whichever backend is active before
            ' collection. For a backend that is neither, no preparation runs, but collection still
            ' does.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            mEnumerator.CollectFolderWithDictionary(mScanArrayList, blnIsRefresh)

        End If
        mEnumerator = Nothing
        arrTemp = Nothing

    End Sub


    ''' <summary>
    ''' To load Shares to treeview
    ''' </summary>
    Private Function LoadSharesToTreeView(ByVal ServerArrayList As List(Of String), ByVal ReferenceNode As TreeNode, mNTFSaDITORdb As String, mTablePrefix As String, mIsVisible As Boolean, ISProfile As Boolean) As Boolean
        ' Builds one IN list of quoted UNC server names and reads every matching tblShares row.
        ' Each row's DomainName, ServerName and Share Path go to AddShareToRespectiveDomain along
        ' with ReferenceNode, mIsVisible and ISProfile.
        Dim mReturn As Boolean = False
        Dim mIsCluster As Boolean = False
        Dim mReturnValue As Object
        Dim mReturnValueDomain As Object
        Dim mIsDfs As Boolean = False
        Dim blnFound As Boolean = False
        Dim mReturnValueShared As Object = Nothing
        Dim mReturnValueServer As Object = Nothing
        Dim mQry As String
        Dim mImageKey As String

        Dim mShareRowValues As String = String.Empty
        Dim mShareName As String = String.Empty

        Dim mServerRowValues As String = String.Empty
        Try

            If ServerArrayList IsNot Nothing AndAlso ServerArrayList.Count > 0 Then
                For Each item As String In ServerArrayList

                    mShareName = item
                    If InStr(mShareName, "\") <> 0 Then
                        mShareName = Mid(mShareName, InStr(mShareName, "\") + 1)
                    End If
                    ' For example, ["CORP\FS01", "FS02"] yields "\\FS01" and "\\FS02", each quoted
                    ' and followed by a comma.
                    mServerRowValues = mServerRowValues + NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & mShareName) & ","

                Next


            End If

            ' With no servers the string stays empty and no query runs.
            If Len(mServerRowValues) <> 0 Then
                If mServerRowValues.EndsWith(",") Then
                    ' Drops the final comma so the list is valid inside IN (...).
                    mServerRowValues = mServerRowValues.Remove(Len(mServerRowValues) - 1, 1)
                End If
                ' colSharedFoldersInfo is replaced with a new empty collection before rows are
                ' read.
                colSharedFoldersInfo = New Collection

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The Access path uses late-bound ADODB objects and no table prefix, and opens
                    ' the recordset forward-only and read-only.
                    mReturnValue = CreateObject("ADODB.Connection")
                    If ReportHelpers.OpenConnection(mReturnValue, mNTFSaDITORdb) = True Then
                        mReturnValueShared = CreateObject("ADODB.Recordset")
                        If ReportHelpers.OpenRecordSet(mReturnValueShared, "Select * from [tblShares] where [ServerName] in (" & mServerRowValues & ")", mReturnValue, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) = True Then
                            Do While Not mReturnValueShared.EOF
                                AddShareToRespectiveDomain(mReturnValueShared("DomainName").Value, mReturnValueShared("ServerName").Value, mReturnValueShared("Share Path").Value, ReferenceNode, mIsVisible, ISProfile)
                                mReturnValueShared.MoveNext()
                            Loop
                            ReportHelpers.CloseRecordset(mReturnValueShared, True)
                        End If
                        ReportHelpers.CloseConnection(mReturnValue)
                    End If
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                    ' The SQL Server path uses the helper connection and prefixes the table with
                    ' GetSQLTablesName and mTablePrefix.
                    If ReportHelpers.OpenDBConnectionEx(mReturnValue, mNTFSaDITORdb) = True Then
                        If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(mReturnValue, mReturnValueShared, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName & mTablePrefix & "tblShares] where [ServerName] in (" & mServerRowValues & ")") Then
                            Do While Not mReturnValueShared.EOF

                                AddShareToRespectiveDomain(mReturnValueShared("DomainName").Value, mReturnValueShared("ServerName").Value, mReturnValueShared("Share Path").Value, ReferenceNode, mIsVisible, ISProfile)
                                mReturnValueShared.MoveNext()
                            Loop
                            ReportHelpers.CloseRecordsetEx(mReturnValueShared)

                        End If

                        ReportHelpers.CloseDBConnectionEx(mReturnValue)
                    End If

                End If

            End If

        Catch ex As Exception
            ' Errors are logged under "LoadSharesToTreeView" and are not passed on to the caller.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSharesToTreeView")
        End Try


        Return mReturn
    End Function


End Class
End Namespace
