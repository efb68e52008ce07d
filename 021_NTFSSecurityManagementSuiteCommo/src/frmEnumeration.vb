Imports System.Net
Imports System.IO
Imports Pelvera.Windows.Application.UI

''' <summary>
''' Dialog that collects a domain or server and optional alternate credentials. It validates the
''' input, binds through ADConnectionManager under the status updater, and saves the connection
''' details.
''' </summary>
Public Class frmEnumeration

    ''' <summary>
    ''' Compared against ConnectInfo.OperationMode to choose between create and edit behavior.
    ''' </summary>
    Public Enum Mode
        Create = 0
        Edit = 1
    End Enum

    ''' <summary>
    ''' Holds the domain name to be processed.
    ''' </summary>
    Private mDomainToProcess As String = String.Empty

    ''' <summary>
    ''' Represents the user's Active Directory connection profile
    ''' </summary>
    Private mConnectInfo As ConnectionSelInfo

    ''' <summary>
    ''' Represents the timer for status dialog.
    ''' </summary>
    Private WithEvents Updater As New ProcessStatusUpdater(False)
    ''' <summary>
    ''' Represents the mode in which the form has to work.
    ''' </summary>
    Private mintOptionMode As Integer 'Mode
    Private mGrid As DataGridView

    ''' <summary>
    ''' Represents module name to be used in writing to log
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSSecurityManagementSuite-Main-frmEnumeration"
    Public Const DESCRIPTION As String = "Specify a Domain or Server name to retrieve shares and folders. " + _
"Clear the ''Log on using current user'' checkbox to specify alternate credentials for " + _
"connecting to the domain or server."
    Public Const HEADER As String = " The Directory Server name will be used to retrieve servers present in " + _
                                                              "domain. Select or enter domain name, user account to connect to the directory server."

#Region "Event Handlers"

    ''' <summary>
    ''' handles the form load event. It will be used for further initialization
    ''' </summary>
    ''' <param name="sender">estimates the control which raised this event</param>
    ''' <param name="e">Eventargs that holds the target control</param>
    Private Sub frmDomainEnumeration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Replaces the designer text with the DESCRIPTION constant.
        lblDescription.Text = DESCRIPTION

        ' Must run before MakeEditSelection, because LoadEditPassword looks up a password only
        ' when the combo has items.
        LoadExistingProfiles(Me.cboUserName)

        ' Called directly so the enabled state of the credential controls matches the checkbox on
        ' first display, without waiting for a change event.
        chkConnectas_CheckedChanged(sender, New System.EventArgs())
        ' Defaults to storing credentials. Setting it to True raises no warning because
        ' chkStoreApplet_CheckedChanged warns only on unchecking. In edit mode MakeEditSelection
        ' may replace this with the saved setting.
        chkStoreApplet.Checked = True

        ' Without ConnectInfo the form behaves as in create mode.
        If Not mConnectInfo Is Nothing Then
            If (mConnectInfo.OperationMode = frmEnumeration.Mode.Edit) Then
                MakeEditSelection()
            End If
        End If
    End Sub

    ''' <summary>
    ''' handles the load domains process
    ''' </summary>
    ''' <param name="objCombo">combobox control instance where domains need to be displayed</param>
    Public Sub LoadDomains(ByRef objCombo As System.Windows.Forms.ComboBox)

        Dim rootEntry As System.DirectoryServices.DirectoryEntry

        Try
            ' Reset the combo Content and add the default value
            objCombo.Items.Clear()
            ' Placeholder at index 0; callers must treat index 0 as no selection.
            objCombo.Items.Add("------SELECT A DOMAIN------")
            ADConnectionManager.GetDomainsComboAD(objCombo, True, False, "", False)

            ' Always true after the placeholder add, so the placeholder is selected.
            If objCombo.Items.Count > 0 Then objCombo.SelectedIndex = 0

        Catch ex As Exception
            ' Errors are logged and swallowed, so the combo may hold only the placeholder or a
            ' partial list.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDomains")
        Finally
            rootEntry = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Loads domain controllers of a domain into a combo
    ''' </summary>
    Public Sub LoadDomainControllers(ByRef objCombo As System.Windows.Forms.ComboBox, ByVal Dclist As List(Of String))

        Try

            ' Reset the combo Content and add the default value
            objCombo.Items.Clear()
            objCombo.Items.Add("------SELECT A DOMAIN CONTROLLER------")

            For Each strDC As String In Dclist
                ' Null or empty controller names are skipped. A Nothing list throws, is logged,
                ' and leaves only the placeholder.
                If Not String.IsNullOrEmpty(strDC) Then
                    objCombo.Items.Add(strDC)
                End If
            Next

            If objCombo.Items.Count > 0 Then objCombo.SelectedIndex = 0

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadDomainControllers")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' handles the refresh domains list view process
    ''' </summary>
    ''' <param name="sender">estimates the control which raised this event</param>
    ''' <param name="e">Eventargs that holds the target control</param>
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdRefresh_Click")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' handles the change of domain name source with the list.
    ''' </summary>
    ''' <param name="sender">estimates the control which raised this event</param>
    ''' <param name="e">Eventargs that holds the target control</param>
    Private Sub optDomainName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OptDomainName_CheckedChanged")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' handles the change of log on state.
    ''' </summary>
    ''' <param name="sender">estimates the control which raised this event</param>
    ''' <param name="e">Eventargs that holds the target control</param>
    Private Sub chkConnectas_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkConnectas.CheckedChanged
        Try
            ' The user name, password and store option are editable only when the current logon is
            ' not used, since storing applies only to typed credentials.
            cboUserName.Enabled = IIf(chkConnectas.Checked, False, True)
            txtPassword.Enabled = IIf(chkConnectas.Checked, False, True)
            chkStoreApplet.Enabled = IIf(chkConnectas.Checked, False, True)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkConnectas_CheckedChanged")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' handles ok click process
    ''' </summary>
    ''' <param name="sender">estimates the control which raised this event</param>
    ''' <param name="e">Eventargs that holds the target control</param>
    Private Sub cmkOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim bolresult As Boolean = False
        Try
            bolresult = ValidateConnectionDetails()

            If (bolresult) Then
                ' The OK button has no DialogResult, so clicking it never closes the form by
                ' itself. The dialog closes with OK only when ConnectToServerWithUpdater connects
                ' and saves. The "MakeConnection" name must match the Case in
                ' Updater_ProcessStart, or nothing runs.
                Updater.StartProcess(Nothing, "MakeConnection", Nothing)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmkOK_Click")
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' handles the user clicking on the cancel button
    ''' </summary>
    ''' <param name="sender">estimates the control which raised this event</param>
    ''' <param name="e">Eventargs that holds the target control</param>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Also reached by Esc, since this button is the form's CancelButton.
        Me.Close()
    End Sub

    ''' <summary>
    ''' handles the change of user name source with the list. It will enable the appropriate control and also populates the password of the corresponding user
    ''' </summary>
    ''' <param name="sender">estimates the control which raised this event</param>
    ''' <param name="e">Eventargs that holds the target control</param>
    Private Sub cboUserName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboUserName.SelectedIndexChanged
        Dim drResult As DataRow
        Try
            If cboUserName.Items.Count > 0 Then
                ' Cleared first so a previous user's password never remains when the new name has
                ' no stored or temporary entry.
                txtPassword.Clear()
                If String.IsNullOrEmpty(cboUserName.Text.ToString) = False Then
                    ' Lookup order is stored profile first, then the temporary table keyed by
                    ' domain.
                    If ProfileManagment.IsProfileExists(cboUserName.Text.ToString) Then
                        txtPassword.Text = ProfileManagment.GetPasswordForProfile(cboUserName.Text.ToString)
                    ElseIf ADConnectionManager.TempProfileTable.Rows.Count > 0 Then
                        drResult = Nothing

                        If Not mConnectInfo Is Nothing Then
                            If (mConnectInfo.OperationMode = frmEnumeration.Mode.Edit) Then
                                ' In edit mode the saved profile's domain is the key, not the text
                                ' box.
                                drResult = ADConnectionManager.TempProfileTable.Rows.Find(mConnectInfo.DomainName)
                            Else
                                drResult = ADConnectionManager.TempProfileTable.Rows.Find(txtDomainName.Text.Trim())
                            End If
                        Else
                            drResult = ADConnectionManager.TempProfileTable.Rows.Find(txtDomainName.Text.Trim())
                        End If

                        ' Rows.Find needs a primary key on TempProfileTable and returns Nothing
                        ' when no row matches, which leaves the password empty.
                        If Not drResult Is Nothing Then
                            txtPassword.Text = drResult.Item(2).ToString
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboUserName_SelectedIndexChanged")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Validates the connection details entered by the user
    ''' </summary>
    Private Function ValidateConnectionDetails() As Boolean
        Dim bolResult As Boolean = False
        Try

            ' Whitespace-only input counts as empty. The domain is checked before credentials so
            ' only one tip shows at a time.
            If (Not String.IsNullOrEmpty(txtDomainName.Text.Trim.ToString) = True) Then
                bolResult = True
            Else
                ShowTip(Me.StatusTip, "Enter a domain name.", txtDomainName, GStr_MsgCap, ToolTipIcon.Info)
                bolResult = False
                Return bolResult
            End If

            If ValidateContextDetails() Then
                bolResult = True
                Return bolResult
            Else
                Return False
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateConnectionDetails")
        End Try

        Return bolResult
    End Function

    ''' <summary>
    ''' Validates the source context specified by the user.
    ''' </summary>
    Public Function ValidateContextDetails() As Boolean
        Dim bolResult As Boolean = False
        Try
            ' With current-user logon, no user name or password checks apply.
            If chkConnectas.Checked = False Then
                If (Not String.IsNullOrEmpty(cboUserName.Text.Trim.ToString) = True) Then
                    If Not IsValidAccountName(cboUserName.Text.Trim.ToString()) Then
                        bolResult = False
                        ShowTip(Me.StatusTip, "Enter a valid user name in domain\username format.", cboUserName, GStr_MsgCap, ToolTipIcon.Info)
                        ' Exit Try skips the Return inside the Try and falls through to the final
                        ' Return with False.
                        Exit Try
                    Else
                        bolResult = True
                        If (Not String.IsNullOrEmpty(txtPassword.Text.Trim.ToString) = True) Then
                            bolResult = True
                        Else
                            ShowTip(Me.StatusTip, "Password field cannot be empty.", txtPassword, GStr_MsgCap, ToolTipIcon.Info)
                            bolResult = False
                            Exit Try
                        End If
                    End If
                Else
                    ShowTip(Me.StatusTip, "Enter a valid user name in domain\username format.", cboUserName, GStr_MsgCap, ToolTipIcon.Info)
                    bolResult = False
                    Exit Try
                End If
            Else
                bolResult = True
            End If

            Return bolResult

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateContextDetails")
        End Try

        Return bolResult
    End Function

    ''' <summary>
    ''' Creates a settings file to store the connection details entered by the user
    ''' </summary>
    Private Function CheckandCreateConnectionSettings(ByVal strFilename As String, ByVal domainName As String, ByVal authContext As Integer, ByVal useGivenCredentials As Boolean, ByVal userName As String, ByVal storeApplet As Boolean, ByVal connectionStatus As String) As Boolean
        Dim dsProfileDetails As DataSet = New DataSet("CONNECTIONPROFILE")

        CheckandCreateConnectionSettings = False

        Try
            ' An existing settings file is left untouched. A missing one is created from an empty
            ' DataSet, which writes only its CONNECTIONPROFILE root element. Returns False only if
            ' the write throws.
            If Not File.Exists(strFilename) Then
                dsProfileDetails.WriteXml(strFilename)
                CheckandCreateConnectionSettings = True
            Else
                CheckandCreateConnectionSettings = True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateConnectionSettings")

        Finally
            dsProfileDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Applies the existing connection details to the controls in edit mode
    ''' </summary>
    Public Sub MakeEditSelection()
        Dim bolEnableSelection As Boolean = False
        Try
            If mConnectInfo.OperationMode = frmEnumeration.Mode.Edit Then
                cmdDetectandSelect.Enabled = False

                ' When the domain is not selectable, it is fixed to the saved one and made
                ' read-only so the edited profile keeps its domain key.
                If Not mConnectInfo.SelectDomain Then
                    txtDomainName.Text = mConnectInfo.DomainName
                    txtDomainName.ReadOnly = True
                End If

                If bolEnableSelection Then
                    InvalidateEditSelection(True)
                Else
                    InvalidateEditSelection(False)
                End If

                ' Clearing the checkbox first enables the credential controls through its
                ' CheckedChanged handler, before the saved user name, store setting and password
                ' are filled in.
                If Not mConnectInfo.Connect Then
                    chkConnectas.Checked = False
                    cboUserName.Text = mConnectInfo.UserName
                    chkStoreApplet.Checked = mConnectInfo.StoreApplet
                    LoadEditPassword()
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeEditSelection")
        End Try
    End Sub

    ''' <summary>
    ''' Invokes the process for making a connection in the background
    ''' </summary>
    Public Sub ConnectToServerWithUpdater()

        Dim strDomain As String = String.Empty
        Dim intAuthenticationContext As Integer = 0
        Dim bolLogonAsCurrentUser As Boolean = False
        Dim strUserName As String = String.Empty
        Dim bolStoreApplet As Boolean = False
        Dim strConnectionStatus As String = String.Empty
        Dim strConnectionStatusText As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim bolResult As Boolean = False
        Dim strHostName As String = String.Empty
        Dim strDc As String = String.Empty
        Dim blnDefaultConnection As Boolean = False

        Try

            Updater.OnProcessStatusUpdate("Initializing connection...")
            Updater.OnProcessStatusUpdate("Validating...")

            ':::::::Common parameter for connection:::::

            strDomain = txtDomainName.Text.Trim

            If Me.chkConnectas.Checked Then
                bolLogonAsCurrentUser = True
                strUserName = My.User.Name
            Else
                bolLogonAsCurrentUser = False
                strUserName = Me.cboUserName.Text.Trim.ToString
            End If

            If Me.chkStoreApplet.Checked Then
                bolStoreApplet = True
            Else
                bolStoreApplet = False
            End If

            strConnectionStatusText = "Not Connected"

            If bolLogonAsCurrentUser Then
                ' DefaultNetworkCredentials exposes an empty password string, so for current-user
                ' logon both profile-saving branches below are skipped.
                strPassword = CredentialCache.DefaultNetworkCredentials.Password
            Else
                ' The typed password is used exactly as entered. ValidateContextDetails has
                ' already rejected a whitespace-only password.
                strPassword = txtPassword.Text
            End If


            ':::::::Common parameter for connection:::::

            Updater.OnProcessStatusUpdate("Contacting domain:" & Space(1) & strDomain)

            ' If binding fails, nothing is saved and the status text stays "Not Connected".
            If ADConnectionManager.MakeBinding(strDomain, strUserName, strPassword, bolLogonAsCurrentUser, Updater.UpdaterUI, strHostName, blnDefaultConnection) Then
                strConnectionStatusText = "Connected"

                ' A typed password is stored as a profile when the store box is checked. The
                ' domain's temporary entry is then dropped so the stored profile is the one looked
                ' up later.
                If bolStoreApplet And Not String.IsNullOrEmpty(strPassword) Then
                    ProfileManagment.AddProfile(strUserName, strPassword)
                    ADConnectionManager.RemoveEntryFromTempTable(strDomain)
                Else

                    ' Even with storing off, an existing profile for this user name is overwritten
                    ' with the newly used password.
                    If (Not String.IsNullOrEmpty(strPassword)) Then
                        If ProfileManagment.IsProfileExists(strUserName) Then
                            ProfileManagment.AddProfile(strUserName, strPassword)
                            ADConnectionManager.RemoveEntryFromTempTable(strDomain)
                        End If

                    End If
                End If

                ':::::::Common parameter for saving connection:::::
                Updater.OnProcessStatusUpdate("Saving connection details....")
                ' The settings file in the Settings folder must exist before SaveInConnectionTable
                ' runs.
                If CheckandCreateConnectionSettings(IO.Path.Combine(CurrentPath("Settings", True), "ConnectionDetails.xml"), strDomain, intAuthenticationContext, bolLogonAsCurrentUser, strUserName, bolStoreApplet, strConnectionStatusText) Then
                    Dim isConnectionEditMode As Boolean
                    isConnectionEditMode = False
                    If Not mConnectInfo Is Nothing Then
                        If (mConnectInfo.OperationMode = frmEnumeration.Mode.Edit) Then
                            isConnectionEditMode = True
                        End If
                    End If

                    ' Only here does the dialog close with OK. If the bind, file creation or save
                    ' fails, the dialog stays open with the input kept for correction.
                    If ADConnectionManager.SaveInConnectionTable(Updater.UpdaterUI, strDomain, strHostName, intAuthenticationContext, bolLogonAsCurrentUser, strUserName, bolStoreApplet, strConnectionStatusText, strPassword, isConnectionEditMode, blnDefaultConnection) Then
                        Me.DialogResult = System.Windows.Forms.DialogResult.OK
                        Me.Close()
                    End If
                End If
                ':::::::Common parameter for saving connection:::::
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServerWithUpdater")

        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Invokes the connection updater, if the process needs to be run in the background with a status dialog
    ''' </summary>
    ''' <param name="sender">estimates the control which raised this event</param>
    ''' <param name="e">Eventargs that holds the target control</param>
    Private Sub Updater_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles Updater.ProcessStart
        ' Marquee style is used because the connection steps report text, not a percentage.
        Updater.MarqueeStyle = True
        Updater.ShowProgressBar = True
        Dim strProcName As String = e.ProcessName

        ' Process names other than "MakeConnection" are ignored.
        Select Case strProcName
            Case "MakeConnection"
                ConnectToServerWithUpdater()
        End Select

    End Sub

    ''' <summary>
    ''' Loads the password corresponding to the selected user name in edit mode
    ''' </summary>
    Public Sub LoadEditPassword()

        Dim drResult As DataRow

        Try
            If cboUserName.Items.Count > 0 Then
                txtPassword.Clear()
                If String.IsNullOrEmpty(cboUserName.Text.ToString) = False Then
                    If ProfileManagment.IsProfileExists(cboUserName.Text.ToString) Then
                        txtPassword.Text = ProfileManagment.GetPasswordForProfile(cboUserName.SelectedItem.ToString)
                    ElseIf ADConnectionManager.TempProfileTable.Rows.Count > 0 Then
                        drResult = Nothing

                        ' mConnectInfo must be set before calling; if it is Nothing, this throws
                        ' and the error is only logged.
                        If mConnectInfo.OperationMode = frmEnumeration.Mode.Edit Then
                            drResult = ADConnectionManager.TempProfileTable.Rows.Find(mConnectInfo.DomainName)
                        Else
                            drResult = ADConnectionManager.TempProfileTable.Rows.Find(txtDomainName.Text.Trim())
                        End If

                        If Not drResult Is Nothing Then
                            txtPassword.Text = drResult.Item(2).ToString
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadEditPassword")

        End Try

    End Sub

    ''' <summary>
    ''' Enables or disables the controls in edit selection mode
    ''' </summary>
    Public Sub InvalidateEditSelection(ByVal isEnabled As Boolean)
        Try
            lblDomainName.Enabled = isEnabled
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "InvalidateEditSelection")
        End Try
    End Sub

    ''' <summary>
    ''' Handles on line help for this form
    ''' </summary>
    Private Sub lblOnlineHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        ' The compiled help file is looked up in the application's startup folder, so it must ship
        ' there.
        System.Diagnostics.Process.Start("hh.exe", System.Windows.Forms.Application.StartupPath + "\Pelvera NTFS Security Management Suite.chm::/how-do-i-use-ntfs-security-auditor/profile-manager/profile-manager-settings.htm")
    End Sub

    ''' <summary>
    ''' Event handler for the check state change of store applet check box control
    ''' </summary>
    Private Sub chkStoreApplet_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStoreApplet.CheckedChanged
        Try
            If Not mConnectInfo Is Nothing Then
                ' Warns only for new connections and only on unchecking. Edit mode restores the
                ' saved setting in code, which would otherwise raise the message.
                If mConnectInfo.OperationMode <> frmEnumeration.Mode.Edit Then
                    If chkStoreApplet.Checked = False Then
                        MessageBox.Show("Connection will be valid only for the current session.")
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkStoreApplet_CheckedChanged")
        End Try
    End Sub

    Private Sub cmdDetectandSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDetectandSelect.Click
        Dim result As DialogResult = New DialogResult
        Try
            If result = DialogResult.OK Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdDetectandSelect_Click")
        End Try


    End Sub
    Private Sub chkDefaultDC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "chkDefaultDC_CheckedChanged")
        End Try
    End Sub

#End Region

#Region "Property Definition"

    Public Property DomainToProcess() As String
        Get
            Return mDomainToProcess
        End Get
        Set(ByVal Value As String)
            mDomainToProcess = Value
        End Set
    End Property

    ''' <summary>
    ''' gets or sets the active directory connections
    ''' </summary>
    Public Property ConnectInfo() As ConnectionSelInfo
        Get
            Return mConnectInfo
        End Get
        Set(ByVal Value As ConnectionSelInfo)
            mConnectInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' represents the mode in which the form has to work.
    ''' </summary>
    Public Property OperationMode() As Integer
        Get
            Return mintOptionMode
        End Get
        Set(ByVal Value As Integer)
            mintOptionMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before AddNewRowToGrid is called.
    ''' </summary>
    Public Property HideGrid() As DataGridView
        Get
            Return mGrid
        End Get
        Set(ByVal Value As DataGridView)
            mGrid = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Add a new row to settings grid with the specified details
    ''' </summary>
    Public Sub AddNewRowToGrid(ByVal DomainName As String, ByVal UserName As String, ByVal Password As String)
        Dim intRowCount As Integer = 0

        Try
            ' Rows.Add returns the new row's index. The grid must be unbound and have at least
            ' three columns, filled as domain, user name and password.
            intRowCount = HideGrid.Rows.Add()

            HideGrid.Rows.Item(intRowCount).Cells(0).Value = DomainName
            HideGrid.Rows.Item(intRowCount).Cells(1).Value = UserName
            HideGrid.Rows.Item(intRowCount).Cells(2).Value = Password
            HideGrid.Update()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddNewRowToGrid")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Handles the change of connected server
    ''' </summary>
    Private Sub cboDomainList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboDomainList_SelectedIndexChanged")
        End Try
    End Sub


End Class
