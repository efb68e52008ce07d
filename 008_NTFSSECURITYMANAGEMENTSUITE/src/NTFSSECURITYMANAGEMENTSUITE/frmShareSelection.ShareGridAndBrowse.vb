' Lets the user pick the shares or folders to work on, either by typing UNC paths into a grid or
' by browsing a server's shares in a tree, and passes chosen paths to the folder enumerator. Typed
' paths are trimmed, validated, resolved to a domain and added as grid rows whose Tag holds that
' domain; ConfirmButton follows whether the grid has rows. Browsing pings the server, resolves its
' domain, records the connection, then makes the server the root node in _currentNode for
' ProcessSpecificShareForServer. Share lists stored in the back-end database can also be loaded
' under a tree node, and ShowSharesOption switches which option panel is shown.
Imports System.IO
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmShareSelection
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds an SQL IN list from the server names, reads matching rows of the shares table from
    ''' whichever back end is configured, and adds one tree node per row through AddShareToDomain.
    ''' Exceptions are logged and not rethrown, so the caller sees no failure.
    ''' </summary>
    Private Function LoadSharesToTreeView2(ByVal colServerNames As List(Of String), ByVal mTreeNode As TreeNode, ByVal strDomainName As String, ByVal UNCTable As String, ByVal blnConnectAsManual As Boolean, ByVal blnSavePassword As Boolean) As Boolean
        Dim rs As Object = Nothing
        Dim cn As Object = Nothing
        Dim strServerName As String = String.Empty
        Dim strServers As String = String.Empty

        Try
            If colServerNames IsNot Nothing AndAlso colServerNames.Count > 0 Then
                For Each strserver As String In colServerNames
                    strServerName = strserver
                    ' Only the text after the first backslash is kept, so "CORP\FS01" becomes
                    ' "FS01" and then "\\FS01", passed through Quotes and followed by a comma.
                    If InStr(strServerName, "\") <> 0 Then
                        strServerName = Mid(strServerName, InStr(strServerName, "\") + 1)
                    End If

                    strServers = strServers & Quotes("\\" & strServerName) & ","
                Next

            End If

            ' A null or empty server list leaves strServers empty, so no query runs and
            ' colSharedFoldersInfo keeps its previous value.
            If Len(strServers) <> 0 Then
                If (strServers.EndsWith(",")) Then
                    ' Drops the comma left after the last server, so two servers give a list like
                    ' "\\FS01","\\FS02" inside the IN clause.
                    strServers = strServers.Remove(Len(strServers) - 1, 1)
                End If

                colSharedFoldersInfo = New Collection

                ' Only MS Access and SQL Server are handled; any other back-end setting loads
                ' nothing.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    cn = CreateObject("ADODB.Connection")
                    If OpenConnection(cn, strDomainName) Then

                        rs = CreateObject("ADODB.Recordset")
                        ' A forward-only, read-only recordset is enough because the rows are read
                        ' once, in order, and not changed.
                        If OpenRecordSet(rs, "Select * from [tblShares] where [ServerName] in (" & strServers & ")", cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then

                            While Not rs.EOF
                                AddShareToDomain(rs("DomainName").Value, rs("ServerName").Value, rs("Share Path").Value, mTreeNode, blnConnectAsManual, blnSavePassword)
                                rs.MoveNext()
                            End While

                            ' The recordset is closed only when it was opened, and the connection
                            ' only when OpenConnection succeeded.
                            Call CloseRecordset(rs, True)
                        End If

                        Call CloseConnection(cn)
                    End If

                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                    If (OpenDBConnectionEx(cn, strDomainName)) Then

                        ' On SQL Server the table name is the prefix from GetSQLTablesName, then
                        ' UNCTable, then "tblShares", all in one bracketed name.
                        If (NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(cn, rs, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & UNCTable & "tblShares] where [ServerName] in (" & strServers & ")")) Then

                            While Not rs.EOF
                                AddShareToDomain(rs("DomainName").Value, rs("ServerName").Value, rs("Share Path").Value, mTreeNode, blnConnectAsManual, blnSavePassword)
                                rs.MoveNext()
                            End While

                            Call CloseRecordsetEx(rs)
                        End If

                        Call CloseDBConnectionEx(cn)
                    End If

                End If

            End If

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSharesToTreeView")
        End Try

    End Function

    ''' <summary>
    ''' Adds one child under mTreeNode for each distinct share path, keyed by a fixed prefix plus
    ''' the path, so a path that comes back in several rows is added only once. Domain and server
    ''' values are accepted but do not change the node that is added.
    ''' </summary>
    Private Sub AddShareToDomain(ByVal strDomainName As String, ByVal strServName As String, ByVal strSharePath As String, ByRef mTreeNode As TreeNode, ByVal blnConnectAsManual As Boolean, ByVal blnSavePassword As Boolean)
        Dim mobjChild As TreeNode
        Dim strPathName As String = String.Empty
        Dim strServerNames As String = String.Empty

        Try

            If strServName.StartsWith("\\") Then
                strServerNames = strServName.Remove(0, 2)
            End If

            ' The prefixed key is what ContainsKey and Nodes.Item look up, so the later Tag
            ' assignment has to use the same prefix plus path.
            If Not mTreeNode.Nodes.ContainsKey("*$^&@" & strSharePath) Then
                mobjChild = mTreeNode.Nodes.Add("*$^&@" & strSharePath, strSharePath, 1, 1)
                ' A child keyed and tagged "#FOLDER#" makes the TreeView show an expand glyph on
                ' the share node before any real subfolders are added.
                If Not mobjChild.Nodes.ContainsKey("#FOLDER#") Then
                    mobjChild.Nodes.Add("#FOLDER#", "").Tag = "#FOLDER#"
                    mobjChild.Nodes.Item("#FOLDER#").ImageKey = "#FOLDER#"
                End If
                mTreeNode.Nodes.Item("*$^&@" & strSharePath).Tag = "*$^&@" & strPathName

            End If

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddSharestoRespectiveDomain")
        End Try

    End Sub

    ''' <summary>
    ''' Turns each entry of UncPath into a folder path and a server name, fetches credentials for
    ''' each pair, and hands the whole list to the enumerator in one call. A null list skips the
    ''' enumeration; an empty list still runs CheckDb and CollectFolderWithDictionary with no
    ''' entries.
    ''' </summary>
    Private Sub EnumerateSharesForReport(ByVal UncPath As List(Of String), ByVal IsRefresh As Boolean)

        Dim objconnectOU As NTFSChangeAuditorAnalyser.Enumerator

        Dim objDomainUserNameandPasswordInfo As List(Of NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo) = New List(Of NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo)

        Dim sharesUncPath() As String = Nothing

        ' The shared data handler is given its resource and tab before the enumerator takes a
        ' reference to it, so enumeration runs in the "Reports-Enumeration-Shares" context.
        StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        objconnectOU = New NTFSChangeAuditorAnalyser.Enumerator()
        objconnectOU.GObj_DataHandler = StartupModule.GObj_DataHandler
        If UncPath IsNot Nothing Then

            If UncPath.Count > 0 Then
                sharesUncPath = New String(UncPath.Count - 1) {}
            End If
            For i As Integer = 0 To UncPath.Count - 1

                Dim FolderPath As String = String.Empty
                FolderPath = UncPath(i).ToString()

                Dim UncPathCopy As String = String.Empty
                UncPathCopy = FolderPath

                Dim obj As New NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo

                ' For "FS01\Data" the folder path becomes "Data" (the text after the first
                ' backslash) and the server name becomes "FS01" (the text before it); with no
                ' backslash the folder path stays whole and the server name stays empty.
                If InStr(FolderPath, "\") <> 0 Then
                    FolderPath = Mid(FolderPath, InStr(FolderPath, "\") + 1)
                End If

                sharesUncPath(i) = FolderPath

                Dim strServerName As String = String.Empty
                If InStr(UncPathCopy, "\") <> 0 Then
                    strServerName = Mid(UncPathCopy, 1, InStr(UncPathCopy, "\") - 1)
                End If
                ' Credentials are looked up per entry and passed the form's window handle as an
                ' Int32, so each path in the list carries its own domain user information.
                obj = GetComputerDomainNameUserNamePassword(FolderPath, Me.Handle.ToInt32(), strServerName)

                objDomainUserNameandPasswordInfo.Add(obj)

            Next

            StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            objconnectOU.CollectFolderWithDictionary(objDomainUserNameandPasswordInfo, IsRefresh)

        End If
        objconnectOU = Nothing
        sharesUncPath = Nothing
    End Sub

    ''' <summary>
    ''' Runs GetFolders only while a processing dialog exists, showing cancel and progress controls
    ''' first and closing the dialog afterwards; with no dialog nothing is enumerated.
    ''' </summary>
    Public Sub EnumerateFolders()
        If Not mobjProcessingDialog Is Nothing Then
            mobjProcessingDialog.ShowCancelButton(True)
            mobjProcessingDialog.ShowProgressBar(True)
            mobjProcessingDialog.SetReportDescription("Enumerating """ & GetPathNameFromUNCPath(_currentPath) & """subfolders and files. Please wait...")
            GetFolders()
            mobjProcessingDialog.CloseDialog()
        End If
    End Sub

    ''' <summary>
    ''' Returns the last backslash-separated segment of a path that starts with "\\":
    ''' "\\FS01\Data\Sub" gives "Sub" and "\\FS01" gives "FS01". Any other input returns an empty
    ''' string.
    ''' </summary>
    Public Function GetPathNameFromUNCPath(ByVal ShareFolderUNCPath As String) As String
        Dim FolderPath As String = String.Empty
        Try

            If ShareFolderUNCPath.StartsWith("\\") Then

                FolderPath = ShareFolderUNCPath.Remove(0, 2)
                Dim strTempFolderName() As String = Split(FolderPath, "\")

                FolderPath = strTempFolderName(strTempFolderName.Count() - 1)

            End If

        Catch ex As Exception
            ' A failure marks the form as not error-free and records the message once in
            ' ErrorDescription, so repeated errors with the same text are not listed twice.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) = False Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetServerNameFromUNCPath")
        End Try

        Return FolderPath
    End Function

    ''' <summary>
    ''' Handles the add button: validates the typed UNC path, resolves its domain when required,
    ''' checks that the path exists, then adds it as a grid row. Every failure shows a message and
    ''' leaves the text box as typed.
    ''' </summary>
    Private Sub HandleAddFolderClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpButton.Click

        On Error GoTo LErrorHandler

        Dim dlg_result As DialogResult

        Dim l_msg As String = ""
        Dim strError As String = ""
        Dim l_domain_name As String = ""
        Dim l_user_name As String = ""

        Dim objdrive As Object = Nothing

        Dim blnusername As String = String.Empty
        Dim blnpassword As String = String.Empty

        Dim path As String = Trim(SearchTextBox.Text)
        ' One trailing backslash is dropped, so "\\FS01\Data\" is validated and stored as
        ' "\\FS01\Data".
        If Strings.Right(path, 1) = "\" Then
            path = Mid(path, 1, Len(path) - 1)
        End If

        If (IsValidUNCPath(path.Trim()) = False) Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            Exit Sub
        End If

        If IsSharePath Then
            Dim pathArray As String() = path.Split("\"c)

            ' In share mode "\\FS01\Data" splits into four pieces (two empty, server, share) and
            ' is accepted, while "\\FS01\Data\Sub" gives five and is rejected, so only
            ' server-plus-share paths pass.
            If pathArray.Length >= 5 Then
                MsgBox("The share UNC path is incorrect.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                Exit Sub
            End If
        End If

        ' The duplicate check uses the trimmed text as typed, before the trailing backslash is
        ' removed; AddShareRow repeats the check with the stored form.
        If ListItemPresentBR(ShareGrid, Trim(SearchTextBox.Text)) = True Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            Exit Sub
        End If

        dlg_result = New DialogResult()

        ' When GB_FullVersion is True, domain resolution is skipped entirely and the row is added
        ' with an empty domain.
        If NTFSSecurityManagementSuiteCommon.mGlob.GB_FullVersion = False Then

            If GetComputerNameFromUncPath(path, l_msg) Then

                NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(l_msg, blnusername, blnpassword)

                If String.IsNullOrEmpty(blnusername) = True Or String.IsNullOrEmpty(blnpassword) = True Then

                    ' The session dialog is shown only when no stored user name or password exists
                    ' for the computer and the file server needs a session; cancelling it abandons
                    ' the add.
                    If NTFSSecurityManagementSuiteCommon.Utilities.IsSessionRequriredForFileServer(l_msg, strUserName, strPassword, l_domain_name, l_user_name, strError) = True Then

                        Dim SessionCaptureUI As frmSession

                        SessionCaptureUI = My.Forms.frmSession
                        SessionCaptureUI.ServerNameLabel.Text = l_msg
                        dlg_result = SessionCaptureUI.ShowDialog()
                        If dlg_result = System.Windows.Forms.DialogResult.Cancel Then
                            Exit Sub
                        End If

                        SessionCaptureUI = Nothing

                    End If

                End If

                ' Credentials are read again after the optional dialog, so GetNetBiosDomainName
                ' uses whatever is stored for the computer at this point.
                NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(l_msg, blnusername, blnpassword)

                If (NTFSSecurityManagementSuiteCommon.Utilities.GetNetBiosDomainName(l_msg, blnusername, blnpassword, l_domain_name, True, objdrive, l_user_name)) Then

                    ' An empty domain name counts as failure even when the lookup call returned
                    ' True.
                    If ISEmpty(l_domain_name) = False Then

                        GoTo LBorwserHandler
                    Else
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                        Exit Sub
                    End If

                Else
                    strError = "An unknown error occurred."
                    ' On failure, element 1 of objdrive carries the error text shown to the user;
                    ' without it a generic message is used.
                    If Not IsNothing(objdrive) Then
                        strError = objdrive(1)
                        objdrive = Nothing
                    End If

                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(l_msg) & ":" & vbCrLf & strError, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                    Exit Sub
                End If

            End If
        End If

LBorwserHandler:
        If ISEmpty(l_domain_name) = False And ISEmpty(l_user_name) = False Then

            ' The path must exist as a directory or a file on this machine's view of the network,
            ' otherwise nothing is added and the text box keeps its value.
            If Not Directory.Exists(path) And Not File.Exists(path) Then
                MsgBox("Unable to access """ & path & """", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                GoTo Releaseobject
            End If

            AddShareRow(ShareGrid, path, l_domain_name)
        Else
            If Not Directory.Exists(path) And Not File.Exists(path) Then
                MsgBox("Unable to access """ & path & """", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                GoTo Releaseobject
            End If

            AddShareRow(ShareGrid, path, l_domain_name)
        End If

        ' ConfirmButton is enabled exactly when the grid has rows; OnShareCellContentClick keeps
        ' the same rule when rows are removed.
        If ShareGrid.Rows.Count > 0 Then
            ConfirmButton.Enabled = True
        Else
            ConfirmButton.Enabled = False
        End If

        ' Clearing the text box fires UpdateAddButtonState, which disables the add button until
        ' new text is typed.
        SearchTextBox.Text = vbNullString

Releaseobject:

        If Not IsNothing(objdrive) Then
            objdrive = Nothing
        End If

        Exit Sub

LErrorHandler:
        ' Any runtime error in this handler jumps here through On Error and is logged without a
        ' message to the user.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdAddFolder_Click")
    End Sub

    ''' <summary>"Select shares from server" (the auditor's panel on Load): index 0, the server name.</summary>
    Private Sub OnSharesLoaded(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ApplyButton.Click
        ShowSharesOption(0, ShareListPanel, ApplyButton)
    End Sub

    ''' <summary>
    ''' An option button of either row (ActionPanel, ProgressPanel) shows its panel and is
    ''' highlighted; OK checks the option by the auditor row's caption, and the callers read the
    ''' index: 0 server shares, 1 typed paths, 2 network tree, 3 scan profiles; the manager row
    ''' (FileServerNotRequire) has no server option, so its callers read them one lower.
    ''' </summary>
    Private Sub ShowSharesOption(ByVal intIndex As Integer, ByVal pnlOption As Panel, ByVal ParamArray btnOptions() As Button)
        SelectedValue = btnOptions(0).Text
        ' For example, index 1 is stored as 1 for the auditor but as 0 when _isCurrentUser is
        ' True.
        SelectedButtonIndex = If(_isCurrentUser, intIndex - 1, intIndex)
        ' Every option button is repainted on each call: buttons passed in btnOptions get
        ' highlight colours and all others get the inactive ones.
        For Each btnEach As Button In New Button() {ApplyButton, NextButton, BackButton, StartButton, StopButton, PauseButton, RetryButton}
            btnEach.BackColor = If(btnOptions.Contains(btnEach), SystemColors.Highlight, SystemColors.GradientInactiveCaption)
            btnEach.ForeColor = If(btnOptions.Contains(btnEach), SystemColors.HighlightText, SystemColors.ControlText)
        Next
        ' Only pnlOption stays visible; a panel that is not in this list would leave all four
        ' hidden.
        For Each pnlEach As Panel In New Panel() {ShareListPanel, ButtonPanel, FooterPanel, SearchPanel}
            pnlEach.Visible = pnlEach Is pnlOption
        Next
    End Sub

    ''' <summary>
    ''' Adds a row only when the path is not already in the grid: column 0 holds the path, column 1
    ''' a blue underlined "Remove" caption that OnShareCellContentClick acts on, and the row Tag
    ''' keeps the domain name. On Error Resume Next makes any failure here silent.
    ''' </summary>
    Private Sub AddShareRow(ByRef grdShares As System.Windows.Forms.DataGridView, ByRef mstrFolder As String, ByVal strDomainName As String)
        On Error Resume Next

        If grdShares Is Nothing Then
            Exit Sub
        End If

        Err.Clear()

        If ListItemPresentBR(grdShares, mstrFolder) = False Then

            Dim index As Integer = grdShares.Rows.Add()

            grdShares.Rows(index).Cells(0).Value = mstrFolder
            grdShares.Rows(index).Cells(1).Value = "Remove"
            grdShares.Rows(index).Cells(1).Style.ForeColor = Color.Blue
            grdShares.Rows(index).Cells(1).Style.Font = New Font("Tahoma", 8, FontStyle.Underline)
            grdShares.Rows(index).Tag = strDomainName

            grdShares.ClearSelection()

        End If
    End Sub

    ''' <summary>"Manually enter Share/ folder path" (the manager's panel on Load): index 1, the share grid.</summary>
    Private Sub OnSharesGridLoad(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles NextButton.Click, StopButton.Click
        ShowSharesOption(1, ButtonPanel, NextButton, StopButton)
    End Sub

    Private Sub UpdateAddButtonState(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchTextBox.TextChanged

        ' The add button is enabled only when the search text is not blank after trimming.
        HelpButton.Enabled = Not (Len(Trim(SearchTextBox.Text)) = 0)
    End Sub

    Private Sub OnShareCellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ShareGrid.CellContentClick

        Try
            ' Header clicks (row -1) and clicks outside column 1 are ignored, so only the "Remove"
            ' cell deletes its row.
            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 1 Then
                    If ShareGrid.Rows.Count > 0 Then
                        ShareGrid.Rows.RemoveAt(e.RowIndex)

                        If ShareGrid.Rows.Count = 0 Then
                            ConfirmButton.Enabled = False
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "grdShares_CellContentClick")
        End Try
    End Sub

    Private Sub ResetGridCursor(sender As Object, e As DataGridViewCellEventArgs) Handles ShareGrid.CellMouseLeave

        ShareGrid.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' When AllSharesRadio becomes checked, validates and pings the server, resolves its domain,
    ''' records the connection and loads its shares under a new root node; when it becomes
    ''' unchecked, hides the tree and re-enables ConfirmButton. Each failure path shows a message
    ''' and sets SpecificSharesRadio, which unchecks AllSharesRadio when both are in one radio group
    ''' and so re-enters this handler through its else branch.
    ''' </summary>
    Private Sub BrowseAndSelectClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AllSharesRadio.CheckedChanged
        Dim objChild As TreeNode
        Dim strError As String
        Dim ColumnList As String
        Dim strErrorMessage As String
        Dim ErrNo As Object = Nothing
        Dim l_computer_name As String
        Dim l_domain_name As String
        Dim l_user_name As String

        If AllSharesRadio.Checked = True Then
            ' The combo box's prompt text counts as no server entered.
            If DomainComboBox.Text = "Enter the name of a server" Then
                MessageBox.Show("Enter a valid server name.", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                SpecificSharesRadio.Checked = True
                Exit Sub
            End If
            FooterLabel.Visible = False
            Dim TempName As String

            Try
                l_computer_name = String.Empty
                l_domain_name = String.Empty
                l_user_name = String.Empty

                strError = ""
                ColumnList = ""
                strErrorMessage = ""

                Try
                    ResultTree.Nodes.Clear()

                    ' blnLocal mirrors IncludeHiddenCheck and is passed on to both
                    ' connection-settings calls below.
                    If IncludeHiddenCheck.Checked = True Then
                        blnLocal = True
                    Else
                        blnLocal = False
                    End If

                    If ValidateServerName() = True Then
                        ResultTree.Nodes.Clear()
                        l_computer_name = DomainComboBox.Text

                        ' The domain is read from ServerComboBox and the user name from
                        ' PathTextBox; both may be updated by GetNetBiosDomainName.
                        l_domain_name = ServerComboBox.Text
                        l_user_name = PathTextBox.Text

                        If My.Computer.Network.Ping(l_computer_name) = True Then

                            If (NTFSSecurityManagementSuiteCommon.Utilities.GetNetBiosDomainName(l_computer_name, l_domain_name, l_user_name, strError, True, ErrNo, ColumnList)) Then

                                ResultTree.Visible = True

                                ' Success also requires strError, as filled by the lookup, to be
                                ' non-empty; otherwise the domain is treated as unknown.
                                If ISEmpty(strError) = False Then

                                    ' With no user name a profile is always added for the domain;
                                    ' with a user name it is added only when a profile for that
                                    ' domain already exists. In both cases the computer's
                                    ' temporary-table entry is removed.
                                    If String.IsNullOrEmpty(l_user_name) = True Then
                                        NTFSSecurityManagementSuiteCommon.ProfileManagment.AddProfile(l_domain_name, l_user_name)
                                        NTFSSecurityManagementSuiteCommon.ADConnectionManager.RemoveEntryFromTempTable(l_computer_name)
                                    ElseIf Not String.IsNullOrEmpty(l_user_name) AndAlso NTFSSecurityManagementSuiteCommon.ProfileManagment.IsProfileExists(l_domain_name) = True Then
                                        NTFSSecurityManagementSuiteCommon.ProfileManagment.AddProfile(l_domain_name, l_user_name)
                                        NTFSSecurityManagementSuiteCommon.ADConnectionManager.RemoveEntryFromTempTable(l_computer_name)
                                    End If

                                    ' The connection is saved to ConnectionDetails.xml under the
                                    ' Settings folder and to the connection table; the
                                    ' existing-connection list is rewritten only when both steps
                                    ' succeed.
                                    If CheckAndCreateConnectionSettings(System.IO.Path.Combine(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("Settings", True), "ConnectionDetails.xml"), l_computer_name, 0, blnLocal, l_domain_name, True, "Connected") Then
                                        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.SaveInConnectionTable(Me.Updater.UpdaterUI, l_computer_name, strError, 0, blnLocal, l_domain_name, True, "Connected", l_user_name, True, True) = True Then
                                            StartupModule.WriteExistingConnection(System.IO.Path.Combine(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("Settings", True), "ConnectionDetails.xml"))
                                        End If
                                    End If
                                Else
                                    ResultTree.Visible = False
                                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                    SpecificSharesRadio.Checked = True
                                    Exit Sub
                                End If
                            Else
                                ResultTree.Visible = False
                                strErrorMessage = "An unknown error occurred."

                                ' Element 1 of ErrNo carries the error text from the lookup;
                                ' without it a generic message is shown.
                                If Not IsNothing(ErrNo) Then
                                    strErrorMessage = ErrNo(1)
                                    ErrNo = Nothing
                                End If

                                MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(l_computer_name) & ":" & vbCrLf & strErrorMessage, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                                IncludeHiddenCheck.Checked = True
                                SpecificSharesRadio.Checked = True
                                Exit Sub
                            End If
                        Else
                            ResultTree.Visible = False
                            MessageBox.Show("""" & DomainComboBox.Text & """ is skipped because it is no longer available in network.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If

                        ' These two fields are reset and then given the computer name and the
                        ' strError value from the lookup, which other code on the form reads
                        ' afterwards.
                        DomainPassword = ""
                        DomainUserName = ""

                        objChild = ResultTree.Nodes.Add(l_computer_name, l_computer_name, 0, 0)

                        DomainPassword = l_computer_name

                        DomainUserName = strError

                        ' The browsing state is reset and then pointed at the new server root node
                        ' before shares are loaded beneath it.
                        _currentNode = Nothing

                        _currentPath = String.Empty

                        _currentFolderName = String.Empty

                        _currentNode = objChild

                        TempName = Trim(_currentNode.Text)

                        If Strings.Right(TempName, 1) = "\" Then
                            TempName = Mid(TempName, 1, Len(TempName) - 1)
                        End If
                        My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & _currentNode.Text & "' ..."

                        ' ProcessSpecificShareForServer fills the root node with the server's
                        ' shares; DoEvents lets the status text repaint before it is cleared and
                        ' the node expanded.
                        ProcessSpecificShareForServer(_currentNode.Text, True, _currentNode, False)
                        Application.DoEvents()
                        My.Forms.MainForm.msg.Text = ""
                        objChild.Expand()

                    Else
                        Exit Sub
                    End If
                    ' Reached only after a successful browse, so ConfirmButton stays disabled
                    ' until a choice in the tree enables it.
                    ConfirmButton.Enabled = False

                    Exit Sub
                Catch ex As Exception
                    ' Any exception during validation, ping or loading is reported as the server
                    ' being unavailable, after which the radio is switched back and the error
                    ' logged.
                    MessageBox.Show("""" & DomainComboBox.Text & """ is skipped because it is no longer available in network.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    SpecificSharesRadio.Checked = True

                    NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnBrowseAndSelect_Click")

                End Try

            Catch excp As Exception
            End Try

        Else

            ConfirmButton.Enabled = True
            ResultTree.Visible = False
            FooterLabel.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Switches the updater to a marquee progress bar and dispatches by process name; only
    ''' "MakeConnection" triggers work, through ConnectToServerWithUpdater.
    ''' </summary>
    Private Sub OnProcessStarted(sender As System.Object, m As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles Updater.ProcessStart
        Updater.MarqueeStyle = True
        Updater.ShowProgressBar = True

        Dim strProcessName As String

        strProcessName = m.ProcessName
        Select Case strProcessName
            Case "MakeConnection"
                ConnectToServerWithUpdater()

        End Select
    End Sub

End Class
End Namespace
