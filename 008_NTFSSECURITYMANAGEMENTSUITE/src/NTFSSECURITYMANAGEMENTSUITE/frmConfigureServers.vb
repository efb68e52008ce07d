' Lets the user choose servers for a report or scan by one of three routes, each with its own tab
' button: typing a server name and connecting to it (listed in GrdServers), ticking computers in a
' domain tree (TvwShares), or ticking scan-profile computers (TvwScanProfiles).
' SelectedButtonIndex holds the active route as 0, 1 or 2, and btnOK_Click reads it to decide what
' to return. A tree tick is kept by swapping image keys between "unchecked1" and "checked1", and
' the ticked host is mirrored into _SelList or _SelScanProfilesList. When IsPowerExport is set, OK
' also rewrites the tblSchedules rows of every report tab in DReportName.
Imports Pelvera.Windows.Application.UI
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NtfsSecurityReports


Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmConfigureServers

    Inherits System.Windows.Forms.Form

#Region "Constant Variable Declaration"
    ''' <summary>
    ''' Source name passed to WriteToLog by the handlers here, alongside the name of the failing
    ''' routine.
    ''' </summary>
    Public Const MODULE_NAME As String = "FrmConfigured-Servers"
#End Region

#Region "Non-Constant Variable Declaration"

    ''' <summary>
    ''' Holds the result of IgnoreKeyboardInputForNodeSelection. Both tree KeyDown handlers share
    ''' it, and True means the key is ignored and no node is toggled.
    ''' </summary>
    Private enumerationComputer As Boolean
    Private enumerationDomain As Boolean
    Private isLoaded As Boolean

    Private _IsPowerExport As Boolean
    Private _ReportName As String
    Private _DReportName As Dictionary(Of String, String)
    Private _SelectedButtonIndex As Integer
    ''' <summary>
    ''' Hosts ticked in TvwShares, with at most one entry per HostName. tvwShares_NodeMouseClick
    ''' adds and removes entries, and btnOK_Click appends them to ServerInfo when route 1 is active.
    ''' </summary>
    Private _SelList As New List(Of HostShareInfo)
    ''' <summary>
    ''' Hosts ticked in TvwScanProfiles, with at most one entry per HostName.
    ''' tvwScanProfiles_NodeMouseClick maintains the list, and btnOK_Click appends it to ServerInfo
    ''' when route 2 is active.
    ''' </summary>
    Private _SelScanProfilesList As New List(Of HostShareInfo)
    ''' <summary>
    ''' Result list for the caller. btnOK_Click creates it if it is still Nothing and then appends
    ''' to it, so any entries the caller set beforehand stay at the front.
    ''' </summary>
    Private _ServerInfo As List(Of HostShareInfo)

    ''' <summary>
    ''' isdomainEnum and isScanProfileEnumerated act as lazy-fill flags. They keep the domain tree
    ''' and the scan-profile tree from being rebuilt each time their tab is shown, and the Load
    ''' handler resets both to False.
    ''' </summary>
    Private isdomainEnum As Boolean
    Private isComputerEnum As Boolean
    Private isScanProfileEnumerated As Boolean

    ''' <summary>
    ''' StartProcess on this object raises ProcessStart, which this form handles to run the
    ''' connection work while progress text is shown.
    ''' </summary>
    Private WithEvents Updater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
#End Region

#Region "Public Variable Declaration"
    ''' <summary>
    ''' When True, btnOK_Click also writes the selected servers into the schedule table for every
    ''' report tab in DReportName.
    ''' </summary>
    Public Property IsPowerExport() As Boolean
        Get
            Return _IsPowerExport
        End Get
        Set(ByVal Value As Boolean)
            _IsPowerExport = Value
        End Set
    End Property
    ''' <summary>
    ''' Active selection route: 0 is the manual server grid, 1 the domain tree and 2 the scan
    ''' profiles. The three tab buttons set it, and btnOK_Click reads it.
    ''' </summary>
    Public Property SelectedButtonIndex() As Integer
        Get
            Return _SelectedButtonIndex
        End Get
        Set(ByVal Value As Integer)
            _SelectedButtonIndex = Value
        End Set
    End Property
    Public Property ServerInfo() As List(Of HostShareInfo)
        Get
            Return _ServerInfo
        End Get
        Set(ByVal Value As List(Of HostShareInfo))
            _ServerInfo = Value
        End Set
    End Property
    Public Property ReportName() As String
        Get
            Return _ReportName
        End Get
        Set(ByVal Value As String)
            _ReportName = Value
        End Set
    End Property
    ''' <summary>
    ''' Only the values are read here. Each value is a report tab identifier and is stored in the
    ''' STab column of tblSchedules.
    ''' </summary>
    Public Property DReportName() As Dictionary(Of String, String)
        Get
            Return _DReportName
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            _DReportName = Value
        End Set
    End Property

#End Region

#Region "Form Related Functions"
    ''' <summary>
    ''' Form Load
    ''' </summary>
    Private Sub FrmConfigureShares_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Clears both selection lists and the lazy-fill flags, so each showing of the form starts
        ' with nothing selected. It then prepares the manual tab's controls and finally opens the
        ' manual route. Any exception is swallowed, so a failure part way through silently skips
        ' the remaining steps.
        Try
            _SelScanProfilesList.Clear()
            _SelList.Clear()
            isdomainEnum = False
            isComputerEnum = False
            isScanProfileEnumerated = False
            ' The placeholder is padded with two spaces on each side. cmdAdd_Click compares it
            ' exactly, while ValidateConnectionDetails compares the trimmed text.
            CboServerName.Text = "  Enter the name of a server  "
            ConfigureServerDataGrid()
            LoadExistingServer(CboServerName)
            OptAD.Checked = False
            BtnOK.Enabled = True
            LoadExistingProfiles(CboUserName)
            ' Calling the manual tab handler directly sets SelectedButtonIndex to 0 and shows its
            ' panel, the same as a click on that button.
            cmdManualServer_Click(sender, e)
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Server Enumeration Using Manual method."

    ''' <summary>
    ''' Validate the Server Details
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ValidateConnectionDetails() As Boolean
        ' Returns True only when a server name is present and ValidateContextDetails accepts the
        ' credentials. The trimmed text is compared with the placeholder, so the padded
        ' placeholder from Load counts as empty and the function returns False at once. Once a
        ' name is present, the status from the name check is overwritten, so the credential check
        ' alone decides the result.
        Dim status As Boolean
        status = False
        Try
            If String.IsNullOrEmpty(CboServerName.Text.Trim.ToString) = True Or _
               CboServerName.Text.Trim.ToString = "Enter the name of a server" Then
                MessageBox.Show("Enter a valid server name.", mVariables.GStr_MsgCap, _
                             MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            Else
                status = True
            End If
            If ValidateContextDetails() = True Then
                status = True
            Else
                status = False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateConnectionDetails")
        End Try
        Return status
    End Function


    ''' <summary>
    ''' Close this dialog
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Accepts at once when the current-user box is ticked. Otherwise the user name must be
    ''' non-blank and pass IsValidAccountName, and the password must be non-blank after trimming.
    ''' The first rule that fails shows its message and leaves. Exit Function skips Return status
    ''' and yields the Boolean default False, which matches status at each exit. An exception is
    ''' logged and the last status is returned.
    ''' </summary>
    Public Function ValidateContextDetails() As Boolean
        Dim status As Boolean
        status = False
        Try
            If ChkCurrentUser.Checked = False Then
                If String.IsNullOrEmpty(CboUserName.Text.Trim.ToString) = True Then
                    MessageBox.Show("Enter a valid user name in domain\username format.", _
                    mVariables.GStr_MsgCap, _
                       MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    status = False
                    Exit Function
                End If
                If IsValidAccountName(CboUserName.Text.Trim.ToString) = True Then
                    status = True
                    If String.IsNullOrEmpty(TxtPassword.Text.Trim.ToString) = True Then
                        MessageBox.Show("Password field cannot be empty.", _
                        mVariables.GStr_MsgCap, _
                           MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        status = False
                        TxtPassword.Focus()
                        Exit Function
                    Else
                        status = True
                    End If
                Else
                    status = False
                    MessageBox.Show("Enter a valid user name in domain\username format.", _
                    mVariables.GStr_MsgCap, _
                       MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Function
                End If
            Else
                status = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateContextDetails")
        End Try

        Return status
    End Function
#End Region

    ''' <summary>
    ''' Updater raises this event for each StartProcess call, and only the name "MakeConnection"
    ''' does any work. A marquee bar is used, which shows activity without a percentage, while
    ''' ConnectToServerWithUpdater runs.
    ''' </summary>
    Private Sub Updater_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles Updater.ProcessStart
        Updater.MarqueeStyle = True
        Updater.ShowProgressBar = True
        Select Case e.ProcessName
            Case "MakeConnection"
                ConnectToServerWithUpdater()
        End Select
    End Sub
    ''' <summary>
    ''' Binds to the server typed in CboServerName using either the logged-on identity or the typed
    ''' credentials. It then records the result: it updates the stored credential profile, makes
    ''' sure ConnectionDetails.xml exists, saves the connection row, writes the connection file and
    ''' adds the server to the grid. Each step runs only if the one before it succeeded, so a failed
    ''' bind leaves the grid unchanged. MaxConnections is passed as 0 and connectionStatus as False,
    ''' and lastConnectStatus becomes "Connected" only after a successful bind.
    ''' </summary>
    Public Sub ConnectToServerWithUpdater()
        Dim bAddConnection As Boolean
        Dim MaxConnections As Integer
        Dim userChecked As Boolean
        Dim connectionStatus As Boolean
        Dim errMessage As String
        Dim server As String = String.Empty
        MaxConnections = 0
        userChecked = False
        Dim domainController, passWord, lastConnectStatus As String
        Dim userName As String = String.Empty
        connectionStatus = False
        lastConnectStatus = String.Empty
        bAddConnection = False
        passWord = String.Empty
        errMessage = String.Empty
        domainController = String.Empty
        Try
            Updater.OnProcessStatusUpdate("Initializing connection...")

            Updater.OnProcessStatusUpdate("Validating...")
            server = CboServerName.Text.Trim

            ' With the current-user box ticked, the user name comes from My.User.Name and the
            ' password from the default network credentials. The form's user and password fields
            ' are not read on that path.
            If ChkCurrentUser.Checked = True Then
                userChecked = True
                userName = My.User.Name
                bAddConnection = True
            Else
                userChecked = False
                userName = Me.CboUserName.Text.Trim.ToString
                bAddConnection = False
            End If

            lastConnectStatus = "Not Connected"
            If userChecked Then
                passWord = System.Net.CredentialCache.DefaultNetworkCredentials.Password
            Else
                passWord = Me.TxtPassword.Text.Trim
            End If

            Updater.OnProcessStatusUpdate("Contacting server:" + Space(1) + server)
            ' domainController starts empty. Whatever it holds after this call is saved with the
            ' connection and becomes the Tag of the new grid row.
            If ADConnectionManager.MakeBindingForFileServer(server, userName, passWord, userChecked, Updater.UpdaterUI, domainController) Then
                lastConnectStatus = "Connected"
                ' Profile rule: an empty password always writes a profile for the user, while a
                ' non-empty password only replaces a profile that already exists. In both of those
                ' cases the server's temporary entry is removed. A new user with a password
                ' therefore gets no profile here and keeps the temporary entry.
                If String.IsNullOrEmpty(passWord) = True Then
                    ProfileManagment.AddProfile(userName, passWord)
                    ADConnectionManager.RemoveEntryFromTempTable(server)

                ElseIf String.IsNullOrEmpty(passWord) = False Then
                    If ProfileManagment.IsProfileExists(userName) = True Then

                        ProfileManagment.AddProfile(userName, passWord)
                        ADConnectionManager.RemoveEntryFromTempTable(server)
                    End If
                End If

                Updater.OnProcessStatusUpdate("Saving connection details....")

                ' CheckandCreateConnectionSettings returns True unless it throws. This gate
                ' therefore mainly ensures the settings file exists before the connection table is
                ' saved and the file is written again.
                If Me.CheckandCreateConnectionSettings(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "ConnectionDetails.xml"), server, MaxConnections, userChecked, userName, connectionStatus, lastConnectStatus) = True Then
                    Dim BackEndDatabase As Boolean
                    BackEndDatabase = False
                    If ADConnectionManager.SaveInConnectionTable(Updater.UpdaterUI, server, domainController, MaxConnections, userChecked, userName, connectionStatus, lastConnectStatus, passWord, True, True) Then
                        StartupModule.WriteExistingConnection((System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "ConnectionDetails.xml")))
                        AddServerIntoListbox(server, domainController)
                    End If
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServerWithUpdater")
        End Try


    End Sub

    ''' <summary>
    ''' Add server into sever listbox
    ''' </summary>
    ''' <param name="server"></param>
    ''' <remarks></remarks>
    Private Sub AddServerIntoListbox(ByVal server As String, ByVal domain As String)
        ' Appends a row holding the server name and a blue underlined "Remove" cell, which
        ' grdServers_CellContentClick acts on. The duplicate test uses the combo box text, not the
        ' server argument; the two agree when called from ConnectToServerWithUpdater, which took
        ' server from that same text. The row Tag keeps the domain so btnOK_Click can build the
        ' "D" & domain & "\" & server schedule key.
        Dim i As Integer
        Try
            If ReportHelpers.ListItemPresentBR(GrdServers, CboServerName.Text.Trim) = False Then
                i = GrdServers.Rows.Add
                GrdServers.Rows(i).Cells(0).Value = server
                GrdServers.Rows(i).Cells(1).Value = "Remove"
                GrdServers.Rows(i).Cells(1).Style.ForeColor = Color.Blue
                GrdServers.Rows(i).Cells(1).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                GrdServers.Rows(i).Tag = domain
                GrdServers.ClearSelection()
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "AddServerIntoListbox")
        End Try
    End Sub

    ''' <summary>
    ''' Verify Connection Details in XML file
    ''' </summary>
    ''' <param name="XMLFileName"></param>
    ''' <param name="Server"></param>
    ''' <param name="MaxConnections"></param>
    ''' <param name="Currentcontext"></param>
    ''' <param name="UserName"></param>
    ''' <param name="ConnectionStatus"></param>
    ''' <param name="LastConnectStatus"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckandCreateConnectionSettings(ByVal XMLFileName As String, _
                                                      ByVal Server As String, _
                                                      ByVal MaxConnections As Integer, _
                                                      ByVal Currentcontext As Boolean, _
                                                      ByVal UserName As String, _
                                                      ByVal ConnectionStatus As Boolean, _
                                                      ByVal LastConnectStatus As String) As Boolean
        ' Only the file name is used. A missing file is created by writing an empty DataSet named
        ' CONNECTIONPROFILE, and an existing file is left untouched. Either way the result is
        ' True; False comes back only when the write throws, for example when the folder cannot be
        ' written.
        Dim ds As New DataSet("CONNECTIONPROFILE")
        Dim retStatus As Boolean
        retStatus = False
        Try


            If System.IO.File.Exists(XMLFileName) = False Then
                ds.WriteXml(XMLFileName)
                retStatus = True
            Else
                retStatus = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateConnectionSettings")
        Finally
            ds = Nothing
        End Try
        Return retStatus
    End Function

    ''' <summary>
    ''' Click events for optnetBroswer 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub optAD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptAD.CheckedChanged, OptNetBrowser.CheckedChanged
        ' Handles both radio buttons, so one switch can run it once for each button whose state
        ' changes, and each run clears and refills the tree. Network browsing disables the
        ' directory filters. Directory mode enables them and restores their state from the shared
        ' IsAD flags. The tree is refilled with the "computers" image key and its first node is
        ' expanded; an empty tree makes Nodes(0) throw, and that exception is logged.
        Try
            TvwShares.Nodes.Clear()
            If OptNetBrowser.Checked = True Then
                EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
                ChkADDomainControllers.Enabled = False
                ChkADServers.Enabled = False
                ChkADWorkstations.Enabled = False
                BtnAddDomains.Enabled = False
            ElseIf OptAD.Checked = True Then
                ChkADDomainControllers.Enabled = True
                ChkADServers.Enabled = True
                ChkADWorkstations.Enabled = True
                BtnAddDomains.Enabled = True
                ' Setting these boxes fires their CheckedChanged handlers, which write the same
                ' values back into the flags.
                ChkADWorkstations.Checked = IsADWorkstations
                ChkADServers.Checked = IsADServers
                ChkADDomainControllers.Checked = IsADDomainControllers
                EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration
            End If
            ReportHelpers.FillTreeWithDomainsEXWithSeperator(TvwShares, False, False, "computers", False)
            TvwShares.Nodes(0).Expand()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optAD_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the box into the shared IsADDomainControllers flag, which the mode switch and the
    ''' settings save on OK read back.
    ''' </summary>
    Private Sub chkADDomainControllers_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkADDomainControllers.CheckedChanged
        If ChkADDomainControllers.Checked = True Then
            IsADDomainControllers = True
        Else
            IsADDomainControllers = False
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the box into the shared IsADServers flag.
    ''' </summary>
    Private Sub chkADServers_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkADServers.CheckedChanged
        If ChkADServers.Checked = True Then
            IsADServers = True
        Else
            IsADServers = False
        End If

    End Sub

    ''' <summary>
    ''' Mirrors the box into the shared IsADWorkstations flag.
    ''' </summary>
    Private Sub chkADWorkstations_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkADWorkstations.CheckedChanged
        If ChkADWorkstations.Checked = True Then
            IsADWorkstations = True
        Else
            IsADWorkstations = False
        End If

    End Sub

    ''' <summary>
    ''' Fills the containers(OU,Domain containes
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tvwShares_AfterExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TvwShares.AfterExpand
        ' Fills domain nodes on their first expand. A first child with the "torch" image marks a
        ' node not yet filled, and FillTreeWithComputers adds that domain's computers with the
        ' "unchecked1" key so they can be ticked. Nodes with the "net" image are skipped. The main
        ' form's status text is set during the search and cleared afterwards, and DoEvents lets it
        ' repaint. A node without children leaves FirstNode as Nothing, and the resulting
        ' exception is logged.
        Dim nodex As TreeNode = e.Node
        Try
            If nodex.ImageKey = "net" Then
                Exit Sub
            End If

            If nodex.FirstNode.ImageKey = "torch" Then
                My.Forms.MainForm.msg.Text = "Searching servers in '" & nodex.Text & "' domain..."
                ReportHelpers.FillTreeWithComputers(TvwShares, nodex, False, "unchecked1", "", True)
                Me.Refresh()
                System.Windows.Forms.Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwShares_AfterExpand")
        End Try
    End Sub

    ''' <summary>
    ''' Triggered when we press key up and down
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tvwShares_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TvwShares.KeyDown
        ' Lets the keyboard tick the selected node. Unless IgnoreKeyboardInputForNodeSelection
        ' reports that the key is ignored, the click handler is called for the selected node. The
        ' node's Checked flag is flipped before that call and flipped back after it, so it ends
        ' unchanged; the tick itself is the image-key swap inside tvwShares_NodeMouseClick. With
        ' no node selected, the access throws and is logged.
        Dim KEY_UP, KEY_DOWN As Short

        Try
            KEY_UP = e.KeyCode
            KEY_DOWN = e.KeyData \ &H10000

            enumerationComputer = ReportHelpers.IgnoreKeyboardInputForNodeSelection(KEY_UP)
            If enumerationComputer = True Then
                Exit Sub
            End If
            KEY_UP = 0
            TvwShares.SelectedNode.Checked = IIf(TvwShares.SelectedNode.Checked, False, True)
            tvwShares_NodeMouseClick(TvwShares, New System.Windows.Forms.TreeNodeMouseClickEventArgs(TvwShares.SelectedNode, MouseButtons.None, 0, 0, 0))
            TvwShares.SelectedNode.Checked = IIf(TvwShares.SelectedNode.Checked, False, True)
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwShares_KeyDown")
        End Try
    End Sub
    ''' <summary>
    ''' Called when we click on the image box
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tvwShares_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TvwShares.NodeMouseClick
        ' Each click flips the node's image key between "unchecked1" and "checked1"; a node with
        ' any other key is not toggled and matches neither branch. A newly ticked server is added
        ' to _SelList only after credentials for its domain are found or a session dialog is
        ' accepted. The domain is taken as the grandparent node's text. An un-tick removes the
        ' matching HostName entry, and BtnOK is then enabled only if some node in the tree is
        ' still ticked.
        Dim ServerName As String
        Dim dname As String
        Dim Domain_Name As String
        Dim Password As String
        Dim cred As Boolean
        Dim nodeS As TreeNode = e.Node
        Dim HostShareInfo As HostShareInfo
        Try
            If nodeS.ImageKey = "unchecked1" Then
                nodeS.ImageKey = "checked1"
                nodeS.SelectedImageKey = "checked1"
            ElseIf nodeS.ImageKey = "checked1" Then
                nodeS.ImageKey = "unchecked1"
                nodeS.SelectedImageKey = "unchecked1"
            End If

            If nodeS.SelectedImageKey = "checked1" And nodeS.ImageKey = "checked1" Then
                dname = nodeS.Parent.Parent.Text
                ServerName = nodeS.Text
                Me.Cursor = Cursors.WaitCursor
                ' cred True means the domain binds with the current context, so no further check
                ' is made. Otherwise, missing parts are looked up by server name and
                ' GetNetBiosDomainName is tried with them. If that fails, frmSession asks for a
                ' session.
                GetBindingCredentials(dname, Domain_Name, Password, cred)
                If cred = False Then
                    If String.IsNullOrEmpty(Domain_Name) = True Or String.IsNullOrEmpty(Password) = True Then
                        GetUserNamePasswordForDomain(ServerName, Domain_Name, Password)
                    End If
                    If Utilities.GetNetBiosDomainName(ServerName, Domain_Name, Password, "", True, Nothing, "") = False Then
                        Dim ret As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.None
                        Me.Cursor = Cursors.Default
                        With My.Forms.frmSession
                            .ServerNameLabel.Text = ServerName
                            ret = .ShowDialog()
                            ' Exit Sub inside the Try still runs Finally, so the cursor is
                            ' restored on cancel. The node goes back to unticked, and BtnOK keeps
                            ' the state it had before this click.
                            If ret = System.Windows.Forms.DialogResult.Cancel Then
                                nodeS.ImageKey = "unchecked1"
                                nodeS.SelectedImageKey = "unchecked1"
                                Exit Sub
                            End If
                            HostShareInfo = New HostShareInfo("", dname, ServerName)
                            ' Duplicates are detected by HostName only. Ticking the same server
                            ' under a second domain node therefore adds no second entry.
                            Dim selectedCount As Integer = _SelList.Where(Function(item) item.HostName = HostShareInfo.HostName).Count
                            If selectedCount = 0 Then
                                _SelList.Add(HostShareInfo)
                            End If
                        End With
                    Else
                        HostShareInfo = New HostShareInfo("", dname, ServerName)
                        Dim selectedCount As Integer = _SelList.Where(Function(item) item.HostName = HostShareInfo.HostName).Count
                        If selectedCount = 0 Then
                            _SelList.Add(HostShareInfo)
                        End If
                    End If
                Else
                    HostShareInfo = New HostShareInfo("", dname, ServerName)
                    Dim selectedCount As Integer = _SelList.Where(Function(item) item.HostName = HostShareInfo.HostName).Count
                    If selectedCount = 0 Then
                        _SelList.Add(HostShareInfo)
                    End If
                End If
            ElseIf nodeS.SelectedImageKey = "unchecked1" And nodeS.ImageKey = "unchecked1" Then
                dname = nodeS.Parent.Parent.Text
                ServerName = nodeS.Text
                HostShareInfo = New HostShareInfo("", dname, ServerName)
                Dim selectedCount As Integer = _SelList.Where(Function(item) item.HostName = HostShareInfo.HostName).Count
                Dim delIndex As Integer = 0
                ' Removal happens only when exactly one entry has this HostName, which the add
                ' side ensures. The loop finds that entry's index and RemoveAt drops it. Example:
                ' with FS01 and FS02 listed, un-ticking FS02 finds index 1 and leaves FS01.
                If selectedCount = 1 Then
                    For iRow As Integer = 0 To _SelList.Count - 1
                        If _SelList(iRow).HostName = HostShareInfo.HostName Then
                            delIndex = iRow
                            Exit For
                        End If
                    Next
                    _SelList.RemoveAt(delIndex)
                End If
            End If
            BtnOK.Enabled = CheckSelectedComputers(TvwShares)

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwShares_NodeMouseClick")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Collects the ticked nodes of the whole tree into SubnodeCollection, mapping each server's
    ''' text to its grandparent's text. Each root is tested here and again inside GetServerinDomain,
    ''' and ContainsKey keeps the first entry for a name. An exception ends the walk silently,
    ''' keeping what was collected up to that point.
    ''' </summary>
    Private Sub ServerinCurrentDomain(ByVal MainNode As TreeView, ByRef SubnodeCollection As Dictionary(Of String, String))
        Dim subnode As Object
        Dim domain As String
        Dim selected As Boolean
        Try
            For Each subnode In MainNode.Nodes
                domain = subnode.Tag
                If subnode.ImageKey = "checked1" Then
                    If Not SubnodeCollection.ContainsKey(subnode.Text) Then
                        SubnodeCollection.Add(subnode.Text, subnode.Parent.Parent.Text)
                    End If
                    selected = True
                End If
                GetServerinDomain(subnode, selected, SubnodeCollection)
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Depth-first: adds this node if it is ticked, then recurses into every child. Example: in
    ''' CORP &gt; Computers &gt; FS01 with FS01 ticked, the entry FS01 → CORP is added, because the
    ''' grandparent of a server node is taken as its domain.
    ''' </summary>
    Private Sub GetServerinDomain(ByVal MainNode As TreeNode, ByRef selected As Boolean, ByRef SubnodeCollection As Dictionary(Of String, String))
        Dim subnode As TreeNode
        Dim domain As String
        domain = MainNode.Tag
        If MainNode.ImageKey = "checked1" Then
            If Not SubnodeCollection.ContainsKey(MainNode.Text) Then
                SubnodeCollection.Add(MainNode.Text, MainNode.Parent.Parent.Text)
            End If
            selected = True
        End If
        For Each subnode In MainNode.Nodes
            GetServerinDomain(subnode, selected, SubnodeCollection)
        Next
    End Sub

    ''' <summary>
    ''' The typed credentials are editable only when the current-user option is off. This matches
    ''' ValidateContextDetails, which ignores them when the option is on.
    ''' </summary>
    Private Sub chkCurrentUser_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkCurrentUser.CheckedChanged
        If ChkCurrentUser.Checked = False Then
            CboUserName.Enabled = True
            TxtPassword.Enabled = True
        Else
            CboUserName.Enabled = False
            TxtPassword.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Replaces the schedule rows of every report tab in DReportName with one row per node of
    ''' selectedTree. For each tab it deletes the tab's existing rows, saves the host input option,
    ''' opens an empty recordset and adds rows. Each added row holds the node key as Src Name,
    ''' "Reports" as RLevel, the tab as STab and "Selected" as Option. If the back end is neither
    ''' Access nor SQL Server, nothing is opened or written.
    ''' </summary>
    Private Sub SaveReportSchedules(ByRef reportSource As Object, ByRef selectedTree As Object, ByRef selected As Boolean, ByRef hostInputOption As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum, Optional ByVal domainName As String = "", Optional ByVal computerType As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum = NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
        Dim connected As Boolean
        Dim index As Short
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        connected = False
        Dim recordsetOpened As Boolean = False
        Dim hostKey, reportTab As String
        Dim tablePrefix As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            connection = CreateObject("ADODB.Connection")
            connected = ReportHelpers.OpenConnection(connection, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            connected = ReportHelpers.OpenDBConnectionEx(connection, StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
            ' SQL Server table names carry the GetSQLTablesName prefix plus the per-database
            ' resource name. The Access database is addressed by the plain table name.
            tablePrefix = StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
        If connected Then
            For Each reportEntry As KeyValuePair(Of String, String) In DReportName
                reportTab = reportEntry.Value
                ' Deleting before inserting makes a save replace a tab's schedule rather than
                ' append duplicates. Callers first load every tab's servers into one tree, so each
                ' tab ends with the union. Example: tab A holds FS01, tab B holds FS02, and FS03
                ' is picked; afterwards both A and B hold FS01, FS02 and FS03.
                connection.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & tablePrefix & "tblSchedules] where [STab] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(reportTab), , adExecuteNoRecords)
                ReportHelpers.SaveReportHostInputOption(reportTab, Nothing, True, hostInputOption, domainName, computerType)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    recordset = CreateObject("ADODB.Recordset")
                    ' The where 1=2 condition returns no rows, only the column layout that AddNew
                    ' needs. The Access recordset is opened forward-only with optimistic locking
                    ' so that rows can be added.
                    recordsetOpened = ReportHelpers.OpenRecordSet(recordset, "Select * from tblSchedules where 1=2", connection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    recordsetOpened = mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & tablePrefix & "tblSchedules] where 1=2")
                End If
                If recordsetOpened Then
                    For index = 0 To selectedTree.Nodes.Count - 1
                        Dim hostName As String = Nothing
                        hostKey = selectedTree.Nodes(index).Name
                        hostName = Mid(hostKey, InStr(hostKey, "\") + 1)
                        ' A node is skipped when its key is empty or equals the placeholder text
                        ' "No Servers/Workstations found", compared case-insensitively.
                        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(hostKey) And Not (hostKey.ToLower() = "No Servers/Workstations found".ToLower()) Then
                            recordset.AddNew()
                            recordset("Src Name") = hostKey
                            recordset("RLevel") = "Reports"
                            recordset("STab") = reportTab
                            recordset("Option") = "Selected"
                            recordset.Update()
                        End If
                    Next
                    ' Each tab's recordset is closed before the next tab's recordset is opened.
                    ' The connection is closed once, after all tabs are done.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(recordset, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(recordset)
                    End If
                End If
            Next
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(connection)
            Else
                ReportHelpers.CloseDBConnectionEx(connection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a working tree holding every server already scheduled on any report tab, adds the
    ''' ticked servers from selectedTree, and passes the result to SaveReportSchedules. Both sources
    ''' use the "D" &amp; domain &amp; "\" &amp; server key form, so a server that is already
    ''' scheduled is not added twice. Exceptions are swallowed, and nothing further is saved after
    ''' one occurs.
    ''' </summary>
    Private Sub SaveSelectedServersForReports(ByVal selectedTree As TreeView)
        Dim reportTab As String
        Dim reportServers As New TreeView
        reportTab = ""
        Try
            For Each reportEntry As KeyValuePair(Of String, String) In DReportName
                reportTab = reportEntry.Value
                Me.LoadScheduledServers(reportServers, reportTab, False)
            Next
            CollectSelectedServers(selectedTree, reportServers)
            Me.SaveReportSchedules(Nothing, reportServers, False, NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, "", NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds each scheduled row for reportTab to reportServers. The node is keyed by Src Name, shows
    ''' the text after the last backslash, and is skipped if its key is already present. Calling
    ''' this once per tab with the same tree gathers the union of all tabs. The wait cursor is set
    ''' at the start and restored at the end.
    ''' </summary>
    Private Sub LoadScheduledServers(ByRef reportServers As TreeView, ByRef reportTab As String, ByRef selected As Boolean)
        Dim atEnd, connected As Boolean
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        connected = False
        Dim recordsetOpened As Boolean = False
        Dim sql, hostKey, hostName As String
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                connection = CreateObject("ADODB.Connection")
                sql = "Select * from tblSchedules where [STab] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(reportTab)
                connected = ReportHelpers.OpenConnection(connection, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"))
                If connected Then
                    recordset = CreateObject("ADODB.Recordset")
                    recordsetOpened = ReportHelpers.OpenRecordSet(recordset, sql, connection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                connected = ReportHelpers.OpenDBConnectionEx(connection, StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                sql = "Select * from [" & ADConnectionManager.GetSQLTablesName() & StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo") & "tblSchedules] where [STab] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(reportTab)
                If connected Then
                    recordsetOpened = mGlob.OpenRecordsetEx(connection, recordset, sql)
                End If
            End If
            If connected Then
                If recordsetOpened Then
                    atEnd = recordset.EOF
                    Do While Not recordset.EOF
                        hostKey = recordset("Src Name").Value
                        ' Example: "DCORP\FS01" becomes "\FS01" through LastIndexOf, and Replace
                        ' strips the backslash to leave "FS01".
                        hostName = hostKey.Substring(hostKey.LastIndexOf("\"))
                        hostName = hostName.Replace("\", "")
                        If Not reportServers.Nodes.ContainsKey(hostKey) Then
                            reportServers.Nodes.Add(hostKey, hostName)
                        End If
                        recordset.MoveNext()
                    Loop
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(recordset, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(recordset)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(connection)
                Else
                    ReportHelpers.CloseDBConnectionEx(connection)
                End If
            End If
            ReportHelpers.LockWindowUpdate(0)
            System.Windows.Forms.Cursor.Current = Cursors.Default
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies ticked servers from trvShareFolder into tvwApplyReports, keyed as "D" &amp; domain
    ''' &amp; "\" &amp; server and labelled with the server name. The domain is the grandparent's
    ''' text for "server" nodes and the parent's text for "scanserver" nodes. Each root is then
    ''' passed to SearchServerSubNodes, which examines the rest of the tree.
    ''' </summary>
    Public Sub CollectSelectedServers(ByRef trvShareFolder As TreeView, ByRef tvwApplyReports As TreeView)
        Dim selected As Boolean
        Dim count As Integer
        Dim nodeType As String
        Dim shareName As String = String.Empty
        nodeType = String.Empty
        selected = False
        count = 0
        Dim node As TreeNode
        Try
            For Each node In trvShareFolder.Nodes
                ' A ticked root with any other Tag adds nothing here, but its children are still
                ' searched below.
                If Not node Is Nothing And node.ImageKey = "checked1" Then
                    nodeType = node.Tag
                    If nodeType = "server" Then
                        If Not tvwApplyReports.Nodes.ContainsKey("D" & node.Parent.Parent.Text & "\" & node.Text) Then
                            tvwApplyReports.Nodes.Add("D" & node.Parent.Parent.Text & "\" & node.Text, node.Text)
                        End If
                    ElseIf nodeType = "scanserver" Then
                        If Not tvwApplyReports.Nodes.ContainsKey("D" & node.Parent.Text & "\" & node.Text) Then
                            tvwApplyReports.Nodes.Add("D" & node.Parent.Text & "\" & node.Text, node.Text)
                        End If
                    End If
                End If
                SearchServerSubNodes(node, tvwApplyReports)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Walks a subtree. While looping over a node's children, it adds each ticked child tagged
    ''' "server", "DC" or "scanserver" under the same key form as CollectSelectedServers, then
    ''' recurses into that child. Example: a ticked "DC" node DC01 in CORP &gt; Domain Controllers
    ''' &gt; DC01 gets the key "DCORP\DC01", because its grandparent is CORP.
    ''' </summary>
    Public Sub SearchServerSubNodes(ByRef PresentNode As TreeNode, ByRef tvwApplyReports As TreeView)
        Dim selected As Boolean
        Dim shareList As List(Of ShareDomainWrapper)
        Dim count As Integer
        Dim nodeType As String
        Dim parentType As String = String.Empty
        nodeType = String.Empty
        selected = False
        count = 0
        shareList = New List(Of ShareDomainWrapper)
        Dim subNode As TreeNode
        Try
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" Then
                If nodeType = "server" Then
                    If Not tvwApplyReports.Nodes.ContainsKey("D" & PresentNode.Parent.Parent.Text & "\" & PresentNode.Text) Then
                        tvwApplyReports.Nodes.Add("D" & PresentNode.Parent.Parent.Text & "\" & PresentNode.Text, PresentNode.Text)
                    End If
                ElseIf nodeType = "DC" Then
                    If Not tvwApplyReports.Nodes.ContainsKey("D" & PresentNode.Parent.Parent.Text & "\" & PresentNode.Text) Then
                        tvwApplyReports.Nodes.Add("D" & PresentNode.Parent.Parent.Text & "\" & PresentNode.Text, PresentNode.Text)
                    End If
                ElseIf nodeType = "scanserver" Then
                    If Not tvwApplyReports.Nodes.ContainsKey("D" & PresentNode.Parent.Text & "\" & PresentNode.Text) Then
                        tvwApplyReports.Nodes.Add("D" & PresentNode.Parent.Text & "\" & PresentNode.Text, PresentNode.Text)
                    End If
                End If
            End If
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                parentType = PresentNode.Tag
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each subNode In PresentNode.Nodes
                    If subNode IsNot Nothing Then
                        nodeType = String.Empty
                        nodeType = subNode.Tag
                        If subNode.ImageKey = "checked1" Then
                            parentType = subNode.Tag
                            If nodeType = "server" Then
                                If Not tvwApplyReports.Nodes.ContainsKey("D" & subNode.Parent.Parent.Text & "\" & subNode.Text) Then
                                    tvwApplyReports.Nodes.Add("D" & subNode.Parent.Parent.Text & "\" & subNode.Text, subNode.Text)
                                End If
                            ElseIf nodeType = "DC" Then
                                If Not tvwApplyReports.Nodes.ContainsKey("D" & subNode.Parent.Parent.Text & "\" & subNode.Text) Then
                                    tvwApplyReports.Nodes.Add("D" & subNode.Parent.Parent.Text & "\" & subNode.Text, subNode.Text)
                                End If
                            ElseIf nodeType = "scanserver" Then
                                If Not tvwApplyReports.Nodes.ContainsKey("D" & subNode.Parent.Text & "\" & subNode.Text) Then
                                    tvwApplyReports.Nodes.Add("D" & subNode.Parent.Text & "\" & subNode.Text, subNode.Text)
                                End If
                            End If
                        End If
                    End If
                    SearchServerSubNodes(subNode, tvwApplyReports)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Finishes the dialog according to SelectedButtonIndex. Route 0 needs at least one grid row
    ''' and, for power export, merges the grid's servers into every tab's schedule; grid rows are
    ''' not copied into ServerInfo. Routes 1 and 2 need a non-empty selection list, append it to
    ''' ServerInfo and, for power export, save the ticked tree nodes. A failed check shows a message
    ''' and leaves the dialog open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Dim reportServers As TreeView
        Dim reportTab As String
        Try
            If IsNothing(ServerInfo) Then
                ServerInfo = New List(Of HostShareInfo)
            End If
            If SelectedButtonIndex = 0 Then
                If GrdServers.Rows.Count > 0 Then
                    If IsPowerExport Then
                        reportServers = New TreeView
                        For Each reportEntry As KeyValuePair(Of String, String) In DReportName
                            reportTab = reportEntry.Value
                            Me.LoadScheduledServers(reportServers, reportTab, False)
                        Next
                        For Each row As DataGridViewRow In GrdServers.Rows
                            ' Grid rows build the same "D" & domain & "\" & server key as tree
                            ' selections, taking the domain from the row Tag set in
                            ' AddServerIntoListbox. An already scheduled server is therefore not
                            ' added twice.
                            If Not reportServers.Nodes.ContainsKey("D" & row.Tag & "\" & row.Cells(0).Value) Then
                                reportServers.Nodes.Add("D" & row.Tag & "\" & row.Cells(0).Value, row.Cells(0).Value)
                            End If
                        Next
                        Me.SaveReportSchedules(Nothing, reportServers, False, NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, "", NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum.spTypeUnknown)
                    End If
                Else
                    MsgBox("Add atleast one server", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            ElseIf SelectedButtonIndex = 1 Then
                If _SelList.Count = 0 Then
                    MsgBox("Select Servers", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
                For Each hostInfo As HostShareInfo In _SelList
                    ServerInfo.Add(hostInfo)
                Next
                ' Route 1 also stores the chosen enumeration mode and the three directory filter
                ' flags in SQLServerDetails.xml.
                If OptNetBrowser.Checked Then
                    EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
                ElseIf OptAD.Checked Then
                    EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration
                End If
                mGlob.CheckandCreateDatabaseSettings(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), "MDB", False, "", "", EnumerationMode, False, LastlogonFilterDate, IncludeLastlogonFilterDate, "ShowAll", IsADDomainControllers, IsADServers, IsADWorkstations, True)
                If IsPowerExport Then
                    SaveSelectedServersForReports(TvwShares)
                End If
            ElseIf SelectedButtonIndex = 2 Then
                If _SelScanProfilesList.Count = 0 Then
                    MsgBox("Select Servers", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
                For Each hostInfo As HostShareInfo In _SelScanProfilesList
                    ServerInfo.Add(hostInfo)
                Next
                If IsPowerExport Then
                    SaveSelectedServersForReports(TvwScanProfiles)
                End If
            End If
            ' DialogResult is set to OK only on this path, so the caller sees OK only after
            ' ServerInfo has been filled for the active route.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rejects the untouched placeholder by exact match, then validates the name and the
    ''' credentials. On success the connection runs through Updater: StartProcess raises
    ''' ProcessStart with "MakeConnection", and Updater_ProcessStart routes it to
    ''' ConnectToServerWithUpdater.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdAdd.Click
        Try
            If CboServerName.Text = "  Enter the name of a server  " Then
                MessageBox.Show("Enter a valid server name.", mVariables.GStr_MsgCap, _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            If ValidateConnectionDetails() = True Then
                Updater.StartProcess(Nothing, "MakeConnection", Nothing)
            Else
                Exit Sub
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Opens the domain dialog in create mode, with its labels set for adding a domain. On OK, the
    ''' connection grid on the configuration settings form is reloaded. In every case the domain
    ''' tree is rebuilt with the "unchecked" image key, so it no longer shows earlier ticks;
    ''' _SelList is not changed here.
    ''' </summary>
    Private Sub btnAddDomains_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAddDomains.Click
        Dim dlg As NTFSSecurityManagementSuiteCommon.frmEnumeration
        Try
            dlg = New NTFSSecurityManagementSuiteCommon.frmEnumeration()
            With dlg
                .Text = "Add domain"
                .lblDescription.Text = "The Domain name will be used to retrieve computers present in a domain. " & _
                                       "Enter domain name and user account to connect to the domain."
                .lblDomainName.Text = "    Domain Name: "
                .lblDomainName.Location = New System.Drawing.Point(25, 64)
                .OperationMode = NTFSSecurityManagementSuiteCommon.frmEnumeration.Mode.Create
            End With
            If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                With My.Forms.frmConfigurationSettings
                    LoadExistingConnection(.PermissionsGrid)
                End With

            End If
            ReportHelpers.FillTreeWithDomainsEXWithSeperator(TvwShares, False, False, "unchecked", False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows the explanation of network browsing beside BtnBrowse on click. ToolTip1 is restyled on
    ''' every call because the directory tooltip handlers use the same control.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnBrowse.Click
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Uses Windows Network API to enumerate computers in a domain." & _
                 "This displays all" & vbCrLf & "the computers that are currently active in your Network. " & _
                 "This option may be used if" & vbCrLf & _
                 "you have a small network for faster enumeration of computers.", BtnBrowse)

        End With
    End Sub

    ''' <summary>
    ''' Shows the explanation of directory enumeration on click; btnAD_MouseHover shows the same
    ''' text on hover.
    ''' </summary>
    Private Sub btnAD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAD.Click
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Queries your Directory Server to enumerate its computers." & " This option requires" & vbCrLf & _
                 " Domain Administrator privilege to connect to your domain controller.", BtnAD)
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the grid as a read-only two-column list. Column 0 holds the server name, and column
    ''' 1 holds the "Remove" link that the click and mouse-move handlers find by index. Converting
    ''' pixels to twips and back cancels out, leaving column 0 at about 60% of the grid width: a
    ''' 300-pixel grid gives 180 pixels. The Remove column is fixed at 52 pixels.
    ''' </summary>
    Private Sub ConfigureServerDataGrid()
        GrdServers.AllowUserToAddRows = False
        GrdServers.AllowUserToResizeRows = False
        GrdServers.ReadOnly = True
        GrdServers.RowHeadersVisible = False
        GrdServers.Rows.Clear()
        GrdServers.Columns.Clear()
        GrdServers.Columns.Add("Server/Domain Name", "Server Name")
        GrdServers.Columns.Add("Remove", "Remove")
        GrdServers.Columns(0).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(GrdServers.Width) * 0.6))
        GrdServers.Columns(1).Width = 52
        GrdServers.ClearSelection()
    End Sub

    ''' <summary>
    ''' Fills in the password for the chosen user name, clearing the password box first. A stored
    ''' profile's password is used if one exists. Otherwise, when ConnectionTable has rows,
    ''' TempProfileTable is searched with Rows.Find by the server name, which needs a primary key on
    ''' that table, and its third column is used. Nothing happens while the list is empty.
    ''' </summary>
    Private Sub cboUserName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboUserName.SelectedIndexChanged
        Dim drow As System.Data.DataRow
        Try
            If CboUserName.Items.Count > 0 Then
                TxtPassword.Clear()
                If String.IsNullOrEmpty(CboUserName.Text.ToString) = True Then
                    Exit Sub
                Else
                    If ProfileManagment.IsProfileExists(CboUserName.Text.ToString) Then
                        TxtPassword.Text = ProfileManagment.GetPasswordForProfile(CboUserName.Text.ToString)
                        Exit Sub
                    End If
                End If
                If ConnectionTable.Rows.Count > 0 Then
                    drow = Nothing
                    drow = TempProfileTable.Rows.Find(CboServerName.Text.Trim)
                    If drow IsNot Nothing Then
                        TxtPassword.Text = drow(2).ToString

                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboUserName_SelectedIndexChanged")
        End Try
    End Sub

    ''' <summary>
    ''' When a scan-server node's first child is the placeholder text "Searching for users.....",
    ''' expanding the node clears all its children.
    ''' </summary>
    Private Sub tvwScanProfiles_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TvwScanProfiles.AfterExpand
        Dim nodeC As TreeNode = e.Node
        Try
            If nodeC.Tag = "scanserver" And nodeC.FirstNode.Text = "Searching for users....." Then
                nodeC.Nodes.Clear()
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwScanProfiles_AfterExpand")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the scan profile manager with report type 2 and "IsMissing" for both name arguments.
    ''' It then rebuilds the children of the "SCANROOTSlash" node, so profiles added in the manager
    ''' appear in the tree; the rebuild runs whatever the manager returns.
    ''' </summary>
    Private Sub ScanProfilesComputer()
        Dim retStatus As Boolean
        Dim ReportList As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum
        Try
            Dim ReportType As Integer = 2
            Dim cboDomainList As ComboBox = Nothing
            Dim ReportName As String = "IsMissing"
            Dim DomainName As String = "IsMissing"
            retStatus = ReportHelpers.InvokeScanProfileMgr(ReportType, ReportList, cboDomainList, ReportName, DomainName)
            TvwScanProfiles.Nodes("SCANROOTSlash").Nodes.Clear()
            ReportHelpers.FillTreeWithScanProfileComputersWithDomains(TvwScanProfiles, False, False, "computers", True, True, False, False, False, True, True)
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "ScanProfilesComputer")
        End Try


    End Sub

    ''' <summary>
    ''' Keyboard counterpart of tvwScanProfiles_NodeMouseClick. It works the same way as
    ''' tvwShares_KeyDown and shares the enumerationComputer field with it.
    ''' </summary>
    Private Sub tvwScanProfiles_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TvwScanProfiles.KeyDown
        Dim KEY_UP, KEY_DOWN As Short

        Try
            KEY_UP = e.KeyCode
            KEY_DOWN = e.KeyData \ &H10000

            enumerationComputer = ReportHelpers.IgnoreKeyboardInputForNodeSelection(KEY_UP)
            If enumerationComputer = True Then
                Exit Sub
            End If
            KEY_UP = 0
            TvwScanProfiles.SelectedNode.Checked = IIf(TvwScanProfiles.SelectedNode.Checked, False, True)
            tvwScanProfiles_NodeMouseClick(TvwScanProfiles, New System.Windows.Forms.TreeNodeMouseClickEventArgs(TvwScanProfiles.SelectedNode, MouseButtons.None, 0, 0, 0))
            TvwScanProfiles.SelectedNode.Checked = IIf(TvwScanProfiles.SelectedNode.Checked, False, True)
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwScanProfiles_KeyDown")
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same tick rules as tvwShares_NodeMouseClick, but to _SelScanProfilesList. There
    ''' are two differences: the "Add new profile" node tagged "File Server Profile" opens the
    ''' profile manager instead of toggling, and a ticked server's domain is its parent node's text,
    ''' one level up.
    ''' </summary>
    Private Sub tvwScanProfiles_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TvwScanProfiles.NodeMouseClick
        Dim ServerName As String
        Dim dname As String
        Dim Domain_Name As String
        Dim Password As String
        Dim cred As Boolean
        Dim nodeS As TreeNode = e.Node
        Dim HostShareInfo As HostShareInfo
        Try
            If nodeS.Text = "Add new profile" And nodeS.Tag = "File Server Profile" Then
                ScanProfilesComputer()
                Exit Sub
            End If
            If nodeS.ImageKey = "unchecked1" Then
                nodeS.ImageKey = "checked1"
                nodeS.SelectedImageKey = "checked1"
            ElseIf nodeS.ImageKey = "checked1" Then
                nodeS.ImageKey = "unchecked1"
                nodeS.SelectedImageKey = "unchecked1"
            End If

            If nodeS.SelectedImageKey = "checked1" And nodeS.ImageKey = "checked1" Then
                dname = nodeS.Parent.Text
                ServerName = nodeS.Text
                Me.Cursor = Cursors.WaitCursor
                GetBindingCredentials(dname, Domain_Name, Password, cred)
                If cred = False Then
                    If String.IsNullOrEmpty(Domain_Name) = True Or String.IsNullOrEmpty(Password) = True Then
                        GetUserNamePasswordForDomain(ServerName, Domain_Name, Password)
                    End If
                    If Utilities.GetNetBiosDomainName(ServerName, Domain_Name, Password, "", True, Nothing, "") = False Then
                        Dim ret As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.None
                        Me.Cursor = Cursors.Default
                        With My.Forms.frmSession
                            .ServerNameLabel.Text = ServerName
                            ret = .ShowDialog()
                            If ret = System.Windows.Forms.DialogResult.Cancel Then
                                nodeS.ImageKey = "unchecked1"
                                nodeS.SelectedImageKey = "unchecked1"
                                Exit Sub
                            End If
                            HostShareInfo = New HostShareInfo("", dname, ServerName)
                            Dim selectedCount As Integer = _SelScanProfilesList.Where(Function(item) item.HostName = HostShareInfo.HostName).Count
                            If selectedCount = 0 Then
                                _SelScanProfilesList.Add(HostShareInfo)
                            End If
                        End With
                    Else
                        HostShareInfo = New HostShareInfo("", dname, ServerName)
                        Dim selectedCount As Integer = _SelScanProfilesList.Where(Function(item) item.HostName = HostShareInfo.HostName).Count
                        If selectedCount = 0 Then
                            _SelScanProfilesList.Add(HostShareInfo)
                        End If
                    End If
                Else
                    HostShareInfo = New HostShareInfo("", dname, ServerName)
                    Dim selectedCount As Integer = _SelScanProfilesList.Where(Function(item) item.HostName = HostShareInfo.HostName).Count
                    If selectedCount = 0 Then
                        _SelScanProfilesList.Add(HostShareInfo)
                    End If
                End If
            ElseIf nodeS.SelectedImageKey = "unchecked1" And nodeS.ImageKey = "unchecked1" Then
                ' Removal matches on HostName only, so the domain text taken here does not affect
                ' which entry is removed.
                dname = nodeS.Parent.Parent.Text
                ServerName = nodeS.Text
                HostShareInfo = New HostShareInfo("", dname, ServerName)
                Dim selectedCount As Integer = _SelScanProfilesList.Where(Function(item) item.HostName = HostShareInfo.HostName).Count
                Dim delIndex As Integer = 0
                If selectedCount = 1 Then
                    For iRow As Integer = 0 To _SelScanProfilesList.Count - 1
                        If _SelScanProfilesList(iRow).HostName = HostShareInfo.HostName Then
                            delIndex = iRow
                            Exit For
                        End If
                    Next
                    _SelScanProfilesList.RemoveAt(delIndex)
                End If
            End If
            BtnOK.Enabled = CheckSelectedComputers(TvwScanProfiles)

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwScanProfiles_NodeMouseClick")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Returns True at the first node, at any depth, that carries "checked1", and stops searching
    ''' there. An empty tree, or one with nothing ticked, gives False. BtnOK is enabled from this
    ''' result after each tick change and each switch to a tree tab.
    ''' </summary>
    Private Function CheckSelectedComputers(ByVal MainNode As TreeView) As Boolean
        Dim subnode As TreeNode
        Dim selectedCount As Boolean
        For Each subnode In MainNode.Nodes
            Dim Typestr As String = subnode.Tag
            If subnode.ImageKey = "checked1" Then
                selectedCount = True
                Return selectedCount
            End If
            SearchComputerrNodesforSelection(subnode, selectedCount)
            If selectedCount = True Then Exit For
        Next
        Return selectedCount
    End Function
    ''' <summary>
    ''' Depth-first helper that sets selected and stops descending once it finds a ticked node.
    ''' </summary>
    Private Sub SearchComputerrNodesforSelection(ByVal PresentNode As TreeNode, ByRef selected As Boolean)
        Dim subnode As TreeNode
        Dim nodetype As String = PresentNode.Tag
        If PresentNode.ImageKey = "checked1" Then
            selected = True
            Exit Sub
        End If
        For Each subnode In PresentNode.Nodes
            SearchComputerrNodesforSelection(subnode, selected)
            If selected = True Then Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' A click on the Remove cell drops that row. On Error Resume Next turns any failure, such as
    ''' an out-of-range row index, into a no-op.
    ''' </summary>
    Private Sub grdServers_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GrdServers.CellContentClick
        On Error Resume Next
        If e.ColumnIndex = 1 Then
            If GrdServers.Rows.Count > 0 Then
                GrdServers.Rows.RemoveAt(e.RowIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the hand cursor over the "Add new profile" node, which acts as a link in
    ''' tvwScanProfiles_NodeMouseClick.
    ''' </summary>
    Private Sub tvwScanProfiles_NodeMouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseHoverEventArgs) Handles TvwScanProfiles.NodeMouseHover
        If e.Node.Text = "Add new profile" Then
            TvwScanProfiles.Cursor = Cursors.Hand
            Exit Sub
        Else
            TvwScanProfiles.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Switches to route 2: highlights its button, fills the scan profile tree on the first visit
    ''' after Load only, and shows its panel. OK is enabled only if something in that tree is
    ''' ticked. This first fill passes False as the last argument, whereas ScanProfilesComputer
    ''' passes True.
    ''' </summary>
    Private Sub cmdScanProfiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdScanProfiles.Click
        Try
            SelectedButtonIndex = 2
            CmdScanProfiles.BackColor = SystemColors.Highlight
            CmdScanProfiles.ForeColor = SystemColors.HighlightText
            CmdNetworkServer.BackColor = SystemColors.GradientInactiveCaption
            CmdNetworkServer.ForeColor = SystemColors.ControlText
            CmdManualServer.BackColor = SystemColors.GradientInactiveCaption
            CmdManualServer.ForeColor = SystemColors.ControlText
            If isScanProfileEnumerated = False Then
                ReportHelpers.FillTreeWithScanProfileComputersWithDomains(TvwScanProfiles, False, False, "computers", True, True, False, False, False, True, False)
                isScanProfileEnumerated = True
            End If
            PnlScanProfiles.Visible = True
            PnlServerShares.Visible = False
            PnlSharesFromDomain.Visible = False
            BtnOK.Enabled = CheckSelectedComputers(TvwScanProfiles)
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "cmdScanProfiles_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Switches to route 1 and enables OK only if a node is ticked. On the first visit after Load
    ''' it reads the saved enumeration settings and sets the radio buttons and filters. Setting a
    ''' radio button runs optAD_CheckedChanged, which fills the tree with the "computers" key. The
    ''' tree is then cleared and refilled with "unchecked", so the second fill is the one shown.
    ''' </summary>
    Private Sub cmdNetworkServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdNetworkServer.Click
        Try
            SelectedButtonIndex = 1
            CmdNetworkServer.BackColor = SystemColors.Highlight
            CmdNetworkServer.ForeColor = SystemColors.HighlightText

            CmdScanProfiles.BackColor = SystemColors.GradientInactiveCaption
            CmdScanProfiles.ForeColor = SystemColors.ControlText

            CmdManualServer.BackColor = SystemColors.GradientInactiveCaption
            CmdManualServer.ForeColor = SystemColors.ControlText

            ReportHelpers.SetToolBarButtonsImage(tbrTools, ImgChecklist)

            If isdomainEnum = False Then
                GetEnumSettings()
                If EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                    OptNetBrowser.Checked = True
                Else
                    ChkADDomainControllers.Checked = IsADDomainControllers
                    ChkADServers.Checked = IsADServers
                    ChkADWorkstations.Checked = IsADWorkstations
                    OptAD.Checked = True
                    ' In directory mode with no filter set, Servers is ticked as the default, and
                    ' its CheckedChanged handler records that in IsADServers.
                    If IsADDomainControllers = False And IsADServers = False And IsADWorkstations = False Then
                        ChkADServers.Checked = True
                    End If


                End If

                TvwShares.Nodes.Clear()
                ReportHelpers.FillTreeWithDomainsEXWithSeperator(TvwShares, False, False, "unchecked", False)
                isdomainEnum = True
            End If
            PnlScanProfiles.Visible = False
            PnlServerShares.Visible = False
            PnlSharesFromDomain.Visible = True
            BtnOK.Enabled = CheckSelectedComputers(TvwShares)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdNetworkServer_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Switches to route 0. OK is always enabled on this route; btnOK_Click itself refuses an empty
    ''' grid.
    ''' </summary>
    Private Sub cmdManualServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdManualServer.Click
        Try
            SelectedButtonIndex = 0
            CmdManualServer.BackColor = SystemColors.Highlight
            CmdManualServer.ForeColor = SystemColors.HighlightText
            CmdScanProfiles.BackColor = SystemColors.GradientInactiveCaption
            CmdScanProfiles.ForeColor = SystemColors.ControlText
            CmdNetworkServer.BackColor = SystemColors.GradientInactiveCaption
            CmdNetworkServer.ForeColor = SystemColors.ControlText
            PnlScanProfiles.Visible = False
            PnlServerShares.Visible = True
            PnlSharesFromDomain.Visible = False
            BtnOK.Enabled = True
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "cmdManualServer_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation whenever Workstations is ticked. Answering No clears the box again.
    ''' </summary>
    Private Sub ValidateComputersEnumeration()
        If ChkADWorkstations.Checked Then
            Dim response As DialogResult
            response = MessageBox.Show("Please note that it might take long time to enumerate workstations from the" & _
                                       " Active Directory depending on your network." & vbCrLf & _
                                       "Are you sure you want to select this enumerate workstations option?", _
                                       mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If response = System.Windows.Forms.DialogResult.Yes Then
                ChkADWorkstations.Checked = True
            Else
                ChkADWorkstations.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rule for a click on domain controllers: when all three filters are clear, it warns and ticks
    ''' Servers. An Exclamation message box has only an OK button, so Servers is ticked after the
    ''' warning.
    ''' </summary>
    Private Sub ValidateComputersEnumSelForDomainEnum()
        If ChkADDomainControllers.Checked = False Then
            If ChkADServers.Checked = False And ChkADWorkstations.Checked = False Then
                Dim msgResult As MsgBoxResult = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                If msgResult = MsgBoxResult.Ok Then
                    ChkADServers.Checked = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rule for a click on Servers: it warns and re-ticks Servers whenever domain controllers and
    ''' workstations are both clear, whatever state Servers itself is in. Example: with only Servers
    ''' ticked, unticking it triggers the warning and Servers is ticked again.
    ''' </summary>
    Private Sub ValidateComputersEnumSelForServerEnum()
        If ChkADDomainControllers.Checked = False And ChkADWorkstations.Checked = False Then
            Dim msgResult As MsgBoxResult = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            If msgResult = MsgBoxResult.Ok Then
                ChkADServers.Checked = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same check as the domain-controller rule, applied when the Workstations box is clear.
    ''' </summary>
    Private Sub ValidateComputersEnumSelForWorkstationEnum()
        If ChkADWorkstations.Checked = False Then
            If ChkADDomainControllers.Checked = False And ChkADServers.Checked = False Then
                Dim msgResult As MsgBoxResult = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                If msgResult = MsgBoxResult.Ok Then
                    ChkADServers.Checked = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the workstation confirmation, then applies the server rule when Servers is clear.
    ''' Example: Servers and domain controllers are clear, the user ticks Workstations and answers
    ''' No. Workstations is cleared again, and the server rule then ticks Servers.
    ''' </summary>
    Private Sub chkADWorkstations_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkADWorkstations.Click
        ValidateComputersEnumeration()
        If ChkADServers.Checked = False Then
            ValidateComputersEnumSelForServerEnum()
        End If
    End Sub


    Private Sub chkADDomainControllers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkADDomainControllers.Click
        ValidateComputersEnumSelForDomainEnum()
    End Sub

    Private Sub chkADServers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkADServers.Click
        ValidateComputersEnumSelForServerEnum()
    End Sub

    Private Sub btnAD_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAD.MouseHover
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Queries your Directory Server to enumerate its computers." & " This option requires" & vbCrLf & _
                 " Domain Administrator privilege to connect to your domain controller.", BtnAD)
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the domain tree from scratch and expands its first node, so ticks shown before are
    ''' gone from the tree.
    ''' </summary>
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdRefresh.Click
        Try
            TvwShares.Nodes.Clear()
            ReportHelpers.FillTreeWithDomainsEXWithSeperator(TvwShares, False, False, "unchecked", False)
            TvwShares.Nodes(0).Expand()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdRefresh_Click")
        End Try
    End Sub

#Region "Show Filters"

    ''' <summary>
    ''' Runs designer setup only; the Load handler resets selections and flags.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

    ''' <summary>
    ''' Loads the stored credentials for the chosen server into the credential controls. Setting the
    ''' current-user box runs its CheckedChanged handler, which enables or disables the typed
    ''' fields. The password is assigned last, so if setting the user name changes the user combo's
    ''' selection, the password that handler puts in is replaced by the stored one.
    ''' </summary>
    Private Sub cboServerName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboServerName.SelectedIndexChanged
        Dim passWord As String
        Dim currentcontext As Boolean
        Dim Servername As String
        Dim userName As String
        Try
            Servername = CboServerName.Items(CboServerName.SelectedIndex).ToString
            Me.Cursor = Cursors.WaitCursor
            GetBindingCredentials(Servername, userName, passWord, currentcontext)
            ChkCurrentUser.Checked = currentcontext
            CboUserName.Text = userName
            TxtPassword.Text = passWord
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "CboServerName_SelectedIndexChanged")
        End Try

    End Sub

    Private Sub grdServers_CellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GrdServers.CellMouseLeave
        GrdServers.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows the hand cursor only over column-1 cells that hold "Remove". Mouse moves over the
    ''' header row (index -1) leave the cursor unchanged, and grdServers_CellMouseLeave resets it.
    ''' </summary>
    Private Sub grdServers_CellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles GrdServers.CellMouseMove
        Try
            If e.RowIndex <> -1 Then

                If e.ColumnIndex = 1 And GrdServers.Rows(e.RowIndex).Cells(1).Value = "Remove" Then
                    GrdServers.Cursor = Cursors.Hand
                Else
                    GrdServers.Cursor = Cursors.Default
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdServers_CellMouseMove")
        End Try
    End Sub

End Class
End Namespace
