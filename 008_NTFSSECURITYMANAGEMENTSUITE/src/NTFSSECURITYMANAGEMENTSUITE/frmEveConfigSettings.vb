' A dialog for viewing and editing per-host data collection (alert) settings, held in memory as a
' list of ListenerMissionSettings. The constructor loads that list from XML through ReportHelpers,
' wraps it in an AlertOperations instance and subscribes to the shared
' AlertOperations.SettingsUpdated event. Load builds the host tree and checks the backend
' database. Selecting a host fills the alert grid from AlertOperations.GetEventIDDetails. The
' toolstrip buttons go through PerformCRUDoperationOnEventInfo, which either opens frmAddEventInfo
' or deletes through AlertOperations.AddOrUpdateOrDeleteAlertSettings. Each change feeds
' _IsSettingsModified, and only OK turns that flag into AlertOperations.NotifySettingsChanged; the
' event handler is detached when the form closes.
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.Channel
Imports NtfsSecurityReports
Imports App.GridViews

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmEveConfigSettings

    ''' <summary>
    ''' Module label that every Catch block in this form passes to mGlob.WriteToLog.
    ''' </summary>
    Private Const MODULE_NAME As String = "frmAlertConfig"
    Private _IsCommandFired As Boolean
    ''' <summary>
    ''' Holds the most recently opened frmAddEventInfo, so its _IsSettingsModified flag can be read
    ''' after ShowDialog returns OK.
    ''' </summary>
    Private _CurrentlyFiredButtonName As frmAddEventInfo
    ''' <summary>
    ''' The one list object shared with mgAlertOperations and with every frmAddEventInfo opened
    ''' here, so changes those objects make to it show up when FillTreeviewSettings runs again.
    ''' </summary>
    Private m_ListSettings As List(Of ListenerMissionSettings)
    Private mgAlertOperations As AlertOperations
    Private m_AlertSettings As AppConstants.IListenerChangeWatcher
    Public colSharedFoldersInfo As Collection
    ''' <summary>
    ''' Set by this dialog's own add, edit and remove paths; btnOK_Click reads it to decide whether
    ''' to raise the settings-changed notification.
    ''' </summary>
    Private _IsSettingsModified As Boolean
    ''' <summary>
    ''' Recomputed from the evaluation type before every toolstrip operation, then passed to
    ''' AddOrUpdateOrDeleteAlertSettings.
    ''' </summary>
    Private gblnHitEvalLimit As Boolean
    ''' <summary>
    ''' Filled ByRef by the change watcher in UpdateConfigSetting; it is separate from
    ''' _IsSettingsModified.
    ''' </summary>
    Private m_IsSettingsModified As Boolean

    ''' <summary>
    ''' Shared, so other code can read these values without an instance of this form.
    ''' </summary>
    Public Shared EvalMsg As String = "This Evaluation version only allows to configure 3 computers"

    Public Shared intEvalCount As Int32 = 3

    ''' <summary>
    ''' InitializeComponent must run before InitVar, because InitVar uses designer controls
    ''' (CancelButton, tlstrpOperations).
    ''' </summary>
    Public Sub New()

        _CurrentlyFiredButtonName = Nothing
        mgAlertOperations = Nothing

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitVar()

    End Sub

    Private Sub InitVar()

        ' The designer control named CancelButton hides the Form property of the same name, so
        ' MyBase is needed to make the Escape key press that control.
        MyBase.CancelButton = CancelButton

        ' Moving the toolstrip to the back of the z-order makes it dock first, so it keeps its
        ' edge and the panels lay out around it.
        Me.tlstrpOperations.SendToBack()

        'Recall all the settings from the XML
        m_ListSettings = ReportHelpers.GetAlertSettingsFromXML()

        ' The XML load can return Nothing; an empty list keeps the later Count checks and
        ' AlertOperations valid, and Shown then offers to start configuration.
        If m_ListSettings Is Nothing Then
            m_ListSettings = New List(Of ListenerMissionSettings)
        End If

        ' AlertOperations gets the same list reference, so GetEventIDDetails works on the data
        ' this form edits.
        mgAlertOperations = New AlertOperations(m_ListSettings)

        m_AlertSettings = New AlertSettingsNotifier(AppConstants.SettingsSection.AlertSettings)

        'Event handler to get the Latest Alert Settings
        AddHandler AlertOperations.SettingsUpdated, AddressOf UpdateConfigSetting
    End Sub

    ''' <summary>
    ''' Hands the new list to the watcher, which reports through m_IsSettingsModified; once a change
    ''' is reported, the handler detaches itself and later updates are ignored.
    ''' </summary>
    Private Sub UpdateConfigSetting(ByVal ListSetting As List(Of ListenerMissionSettings))
        'Event handler to get the alert settings change event

        m_AlertSettings.CheckForChanges(ListSetting, m_IsSettingsModified)
        If m_IsSettingsModified Then
            RemoveHandler AlertOperations.SettingsUpdated, AddressOf UpdateConfigSetting
        End If

    End Sub

    'This is the load event of this dialogue
    Private Sub frmAlertConfig_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Both values are ByRef outputs of OpenSQLConnectionEx; when the call fails, the text it
        ' puts in strApplicationName is shown as the warning.
        Dim chnCon As SqlConnection = Nothing
        Dim strApplicationName As String = ""

        'Set caption.
        Me.Text = "Data Collector Settings"

        'Disables Remove button has default no nodes are selected.
        RemoveButton.Enabled = False

        'reset all controls
        With HostsTreeView
            .Nodes.Clear()
            .Refresh()
        End With

        ' The image keys used for the tree nodes ("Net", "computers", "warn") are looked up in the
        ' main form's 16x16 image list.
        HostsTreeView.ImageList = My.Forms.MainForm.img16by16

        'Get an enhanced datagrid to display the Event ID details.
        GridViewEnhancer.GetDataGridEnhanced(AlertsGrid, AppConstants.ListViewEnhanceMode.DefaultEnhanceWithScrollBars)


        If Not m_ListSettings Is Nothing Then
            'Fill the list form the treeview and datagrid from the Global variable
            FillTreeviewSettings(m_ListSettings)
        End If

        ' For SQL backends, the connection is opened only to confirm that the database can be
        ' reached, then it is closed right away.
        If ADConnectionManager.BackEndDatabase <> mGlob.backendDatabase.MSAccess Then

            Dim strDBName As String

            'Database
            strDBName = ADConnectionManager.GetSQLDBName

            'Opens a connection to the sql database of the selected domain

            If Not NTFSChangeAuditorAnalyser.Database.OpenSQLConnectionEx(strDBName, chnCon, "", strApplicationName) Then

                MessageBox.Show(strApplicationName, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Leaves Load early; the dialog stays open, but the database check has failed.
                Exit Sub
            End If

            If chnCon IsNot Nothing Then
                chnCon.Close()
                chnCon.Dispose()
            End If

        Else

            'Check the tables in the Access backend
            StartupModule.GObj_ChangeAudit_DataHandler.GStr_Resource = "DomainList"
            ' Access backend: sets the resource name before the table check, because
            ' CheckSQLDBTables runs against that handler state.
            StartupModule.GObj_ChangeAudit_DataHandler.CheckSQLDBTables(".")

        End If

    End Sub

    ''' <summary>
    ''' Shown fires once the dialog is visible, so the prompt appears over it; with an empty
    ''' settings list it can start the Add flow by calling the Add button's handler directly.
    ''' </summary>
    Private Sub frmAlertConfig_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        If Not m_ListSettings Is Nothing Then
            If m_ListSettings.Count = 0 Then
                Dim _res As DialogResult = MessageBox.Show("Data Collection Settings has not been configured. Do you want to configure now?", "NTFS Change Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                If _res = System.Windows.Forms.DialogResult.Yes Then
                    btnAddEve_Click(AddButton, New System.EventArgs)
                Else
                    'No need to do anything
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens frmAddEventInfo in Add mode with a blank EventInfoForAlerts and the shared list. On
    ''' OK, the flag is merged with OrElse so it never goes back to False (True OrElse False gives
    ''' True), and the tree is rebuilt from the list.
    ''' </summary>
    Private Sub btnAddEve_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddButton.Click

        Dim _CurrentEventInfo As New EventInfoForAlerts

        Try

            _CurrentlyFiredButtonName = New frmAddEventInfo(AppConstants.EntryAction.Add, _CurrentEventInfo, m_ListSettings)

            If _CurrentlyFiredButtonName.ShowDialog() = Windows.Forms.DialogResult.OK Then

                _IsSettingsModified = _IsSettingsModified OrElse _CurrentlyFiredButtonName._IsSettingsModified

                FillTreeviewSettings(m_ListSettings)

            End If

        Catch ex As Exception

            ' Err.Number is filled in by the VB runtime when the Catch runs; the entry is logged
            ' under the label "OpenAlertConfigDialog".
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "OpenAlertConfigDialog")

        End Try

    End Sub

    ''' <summary>
    ''' Deletes a host's whole entry from the settings list. Nothing happens when no node is
    ''' selected or when the root "Configured Hosts" node is selected.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveButton.Click

        If HostsTreeView.SelectedNode Is Nothing Then

            'No need to do anything

        Else

            Dim Hostname As String

            ' The root is the only node given the selected image key "Net".
            If HostsTreeView.SelectedNode.SelectedImageKey = "Net" Then
                'No need to do anything
            Else
                Hostname = HostsTreeView.SelectedNode.Text.ToString

                Dim _res As DialogResult = MessageBox.Show(String.Format("Are you sure you want to delete the data collection settings configured for the host '{0}'?", Hostname), "NTFS Change Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

                If _res = System.Windows.Forms.DialogResult.Yes Then

                    ' The host name match ignores case, so a node "SERVER01" matches HostName
                    ' "server01"; only the first match is removed.
                    Dim _ListnerMisSet As ListenerMissionSettings = m_ListSettings.FirstOrDefault(Function(Detail) String.Equals(Detail.HostName, Hostname, StringComparison.InvariantCultureIgnoreCase))

                    If _ListnerMisSet IsNot Nothing Then

                        ' The change is made only to the in-memory list; this form writes nothing
                        ' itself, and OK only raises NotifySettingsChanged.
                        m_ListSettings.Remove(_ListnerMisSet)

                        'reset all controls
                        With HostsTreeView
                            ' FillTreeviewSettings clears the tree again before it refills it.
                            .Nodes.Clear()
                            .Refresh()
                        End With

                        FillTreeviewSettings(m_ListSettings)

                        _IsSettingsModified = True

                    End If

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Only OK raises the notification, and only when something changed. Cancel closes without
    ''' notifying but does not undo edits already made to m_ListSettings.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If _IsSettingsModified Then
            AlertOperations.NotifySettingsChanged()
        End If
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub

    Private Sub frmAlertConfig_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Detaches the shared-event handler when the form closes; removing a handler that
        ' UpdateConfigSetting already removed does nothing.
        RemoveHandler AlertOperations.SettingsUpdated, AddressOf UpdateConfigSetting
    End Sub


    'This method performs both the treeview and datagrid populations
    Private Sub FillTreeviewSettings(ByVal MySettings As List(Of ListenerMissionSettings))

        ' Builds one bold "Configured Hosts" root whose children are keyed by HostName and tagged
        ' with DomainName, or a single "warn" placeholder child when the list is empty. A Nothing
        ' list throws, and the Catch logs it.
        Dim _TRParentNode As New TreeNode

        Try

            'Verify the collection has values
            If MySettings.Count > 0 Then

                'reset all controls
                With HostsTreeView
                    .Nodes.Clear()
                End With

                'Set node text and imageKey for the first node
                _TRParentNode.Text = "Configured Hosts     "
                _TRParentNode.ImageKey = "Net"
                _TRParentNode.SelectedImageKey = "Net"
                _TRParentNode.ForeColor = System.Drawing.SystemColors.Highlight
                _TRParentNode.NodeFont = New System.Drawing.Font(Control.DefaultFont, FontStyle.Bold)

                _TRParentNode.Text += String.Empty

                With HostsTreeView
                    .Nodes.Add(_TRParentNode)
                End With

                For Each Detail As ListenerMissionSettings In MySettings

                    'Add nodes to the tree view only if it does not exist 
                    If Not HostsTreeView.Nodes(0).Nodes.ContainsKey(Detail.HostName) Then

                        HostsTreeView.Nodes(0).Nodes.Add(Detail.HostName, Detail.HostName, "computers")
                        ' The domain name is kept in Tag; AfterSelect's "warn" test reads this
                        ' same property.
                        HostsTreeView.Nodes(0).Nodes(Detail.HostName).Tag = Detail.DomainName

                    End If

                Next Detail

                HostsTreeView.Refresh()

            Else

                'Set node text and imageKey for the first node
                _TRParentNode.Text = "Configured Hosts     "
                _TRParentNode.ImageKey = "Net"
                _TRParentNode.SelectedImageKey = "Net"
                _TRParentNode.ForeColor = System.Drawing.SystemColors.Highlight
                _TRParentNode.NodeFont = New System.Drawing.Font(Control.DefaultFont, FontStyle.Bold)

                _TRParentNode.Text += String.Empty
                HostsTreeView.Nodes.Clear()
                HostsTreeView.Nodes.Add(_TRParentNode)


                With HostsTreeView.Nodes(0)

                    .Nodes.Add("No hosts were configured", "No hosts were configured", "warn")
                    ' The Tag "warn" is what lets AfterSelect disable Remove for the placeholder
                    ' node.
                    .Nodes("No hosts were configured").Tag = "warn"
                    .Nodes("No hosts were configured").SelectedImageKey = "warn"

                End With

            End If

            ' Expanding the root raises AfterExpand for it, which puts the description panel in
            ' front.
            HostsTreeView.ExpandAll()

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "FillTreeviewSettings")

        End Try

    End Sub

    ''' <summary>
    ''' The root node shows the description panel and hides the toolstrip. Any other node loads the
    ''' grid for the host named by its text, and Remove is enabled except on the placeholder node.
    ''' </summary>
    Private Sub HostsTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles HostsTreeView.AfterSelect

        If e.Node.ImageKey = "Net" Then

            Me.GridPanel.SendToBack()
            Me.DescriptionMessagePanel.BringToFront()
            Me.tlstrpOperations.Visible = False

        Else

            If e.Node.Tag = "warn" Then

                RemoveButton.Enabled = False

            Else
                RemoveButton.Enabled = True
            End If

            'Display Data Collection Information
            DisplayEventIDDetails()

            Me.GridPanel.BringToFront()

            Me.tlstrpOperations.Visible = True

            Me.DescriptionMessagePanel.SendToBack()


        End If

    End Sub

    'Catch the treeview Expand event, If client is select no need to do anything
    Private Sub HostsTreeView_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles HostsTreeView.AfterExpand

        ' Same panel switching as AfterSelect, but keyed only on the "Net" image key; for other
        ' nodes the grid is reloaded for the selected node.
        If e.Node.ImageKey = "Net" Then

            Me.GridPanel.SendToBack()
            Me.DescriptionMessagePanel.BringToFront()
            Me.tlstrpOperations.Visible = False

        Else

            Me.GridPanel.BringToFront()
            Me.tlstrpOperations.Visible = True

            Me.DescriptionMessagePanel.SendToBack()

            'display EventID details
            DisplayEventIDDetails()

        End If

    End Sub

    ''' <summary>
    ''' One handler serves all three toolstrip buttons; MapWithActualbuttonControl turns the sender
    ''' into an EntryAction.
    ''' </summary>
    Private Sub CrudOperationOnTheAlert(ByVal sender As Object, ByVal e As EventArgs) Handles AddNewEventIDButton.Click, DeleteEventIDButton.Click, EditEventIDButton.Click
        PerformCRUDoperationOnEventInfo(sender)
    End Sub

    ''' <summary>
    ''' Turns a toolstrip click into an Add, Edit or Remove of one event entry for the selected
    ''' host. Unknown senders do nothing, and an exception at any point is logged by the outer
    ''' Catch.
    ''' </summary>
    Private Sub PerformCRUDoperationOnEventInfo(ByVal sender As Object)

        'This function navigates the user to miscellaneous button actions: Add, Edit, Delete

        Dim _CurrentConnection As Domain

        Dim _Return As Boolean

        Dim Cur_buttonEXToperationType As AppConstants.EntryAction = MapWithActualbuttonControl(sender)

        Dim _Domain As String = ""

        Try

            'Evaluation check
            If (mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.EVALUATION) Then
                ' Set again on every call, so the value follows the current evaluation type, not a
                ' value cached earlier.
                gblnHitEvalLimit = True
            Else
                gblnHitEvalLimit = False
            End If

            If Cur_buttonEXToperationType <> AppConstants.EntryAction.Unknown Then

                Dim _CurrentEventInfo As EventInfoForAlerts = Nothing

                ' Add starts from a blank record. Edit and Remove use the grid's selected row,
                ' which comes back as Nothing when the grid is empty or the lookup fails; Remove
                ' then throws on .EventID, and the outer Catch logs it.
                If Cur_buttonEXToperationType = AppConstants.EntryAction.Add Then

                    _CurrentEventInfo = New EventInfoForAlerts
                Else
                    'Get the current EventID Name for which the details is to be deleted
                    _CurrentEventInfo = GetCurrentlySelectedEventInfo()

                End If

                Select Case Cur_buttonEXToperationType

                    Case AppConstants.EntryAction.Remove

                        'Confirm user decision.
                        _Return = (DialogResult.Yes = MessageBox.Show(String.Format("Are you sure you want to delete '{0}' and it's associated event information?", _CurrentEventInfo.EventID), "NTFS Change Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Information))

                        If _Return Then

                            ' Finds the selected host's domain with a case-insensitive match; if
                            ' no entry matches, _Domain keeps its initial value.
                            Dim _ListnerMisSet As ListenerMissionSettings = m_ListSettings.FirstOrDefault(Function(Detail) String.Equals(Detail.HostName, HostsTreeView.SelectedNode.Text, StringComparison.InvariantCultureIgnoreCase))

                            If _ListnerMisSet IsNot Nothing Then
                                _Domain = _ListnerMisSet.DomainName
                            End If

                            ' Builds the Domain record, with stored credentials, that
                            ' AddOrUpdateOrDeleteAlertSettings needs for the delete.
                            _CurrentConnection = CreateDCCRecord(_Domain, HostsTreeView.SelectedNode.Text)

                            'Based on the users selection for DC only i.e while doing it for all the DC no need to update the XML
                            If AlertOperations.AddOrUpdateOrDeleteAlertSettings(_CurrentConnection, _CurrentEventInfo, Cur_buttonEXToperationType, HostsTreeView.SelectedNode.Text, gblnHitEvalLimit) Then

                                ' After a successful delete, only the grid is refreshed from
                                ' mgAlertOperations; the host node stays because the host is still
                                ' configured.
                                _IsSettingsModified = True

                                'Remove from the DataGridView
                                'Display Delete operation from the DvList
                                UpdateEventIDDisplayForDC(mgAlertOperations.GetEventIDDetails(HostsTreeView.SelectedNode.Text))
                            End If

                        Else
                            'No need to do anything
                        End If

                    Case AppConstants.EntryAction.Add, AppConstants.EntryAction.Edit
                        Try
                            ' Add uses the constructor without a host. Edit also passes the
                            ' selected host's domain and name, so the dialog edits that host's
                            ' entry.
                            If Cur_buttonEXToperationType = AppConstants.EntryAction.Add Then

                                'Setup the user interface for adding Event Information
                                _CurrentlyFiredButtonName = New frmAddEventInfo(Cur_buttonEXToperationType, _CurrentEventInfo, m_ListSettings)

                                If _CurrentlyFiredButtonName.ShowDialog() = Windows.Forms.DialogResult.OK Then

                                    _IsSettingsModified = _IsSettingsModified OrElse _CurrentlyFiredButtonName._IsSettingsModified


                                    FillTreeviewSettings(m_ListSettings)

                                End If
                            Else

                                Dim _ListnerMisSet As ListenerMissionSettings = m_ListSettings.FirstOrDefault(Function(Detail) String.Equals(Detail.HostName, HostsTreeView.SelectedNode.Text, StringComparison.InvariantCultureIgnoreCase))

                                If _ListnerMisSet IsNot Nothing Then
                                    _Domain = _ListnerMisSet.DomainName
                                End If

                                _CurrentlyFiredButtonName = New frmAddEventInfo(Cur_buttonEXToperationType, _Domain, HostsTreeView.SelectedNode.Text, _CurrentEventInfo, m_ListSettings)

                                If _CurrentlyFiredButtonName.ShowDialog() = Windows.Forms.DialogResult.OK Then

                                    _IsSettingsModified = _IsSettingsModified OrElse _CurrentlyFiredButtonName._IsSettingsModified

                                    FillTreeviewSettings(m_ListSettings)

                                End If
                            End If
                        Catch ex As Exception

                            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "OpenAlertConfigDialog")

                        End Try

                End Select

            Else
                'No need to anything
            End If

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "PerformCRUDoperationOnEventInfo")

        End Try

    End Sub

    'Return the opertions associated with each command button
    Private Function MapWithActualbuttonControl(ByVal sender As Object) As AppConstants.EntryAction

        ' Reads Name late-bound, so any sender with a Name works; a name that matches none of the
        ' three buttons gives Unknown.
        Dim _senderBtn As Object = sender.Name

        Select Case _senderBtn

            Case AddNewEventIDButton.Name

                Return AppConstants.EntryAction.Add

            Case EditEventIDButton.Name

                Return AppConstants.EntryAction.Edit

            Case DeleteEventIDButton.Name

                Return AppConstants.EntryAction.Remove

        End Select

        Return AppConstants.EntryAction.Unknown

    End Function

    ''' <summary>
    ''' Opens the event dialog with a new, empty list rather than m_ListSettings. It returns True on
    ''' OK and passes the dialog's modified flag back through the ByRef parameter.
    ''' </summary>
    Private Function OpenAlertConfigDialog(ByVal Cur_buttonEXToperationType As AppConstants.EntryAction, ByVal _CurrentEventInfo As EventInfoForAlerts, ByRef intIndexOfExcludeControl As Boolean) As Boolean

        Dim TmpList As New List(Of ListenerMissionSettings)

        Try

            Dim Dialog As New frmAddEventInfo(Cur_buttonEXToperationType, _CurrentEventInfo, TmpList)

            If Dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

                intIndexOfExcludeControl = Dialog._IsSettingsModified

                Return True
            End If

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "OpenAlertConfigDialog")

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Rebuilds an EventInfoForAlerts from the first selected grid row. The cell names must match
    ''' the headers that SetReportHeader("EmailAlertsSettings") creates in
    ''' UpdateEventIDDisplayForDC. It returns Nothing when the grid is empty or a lookup throws.
    ''' </summary>
    Private Function GetCurrentlySelectedEventInfo() As EventInfoForAlerts

        Dim _intRowIndex As Int32

        Dim _CurrentRow As DataGridViewRow

        Try
            'If the list grid container is empty no need to do anything
            If AlertsGrid.Rows.Count > 0 Then

                'Evaluate the first selected grid index
                _intRowIndex = AlertsGrid.SelectedRows(0).Index

                ' SelectedRows(0) throws when no row is selected; the Catch handles that case, so
                ' this test only guards the index.
                If _intRowIndex > -1 Then

                    'Get the datagrid current row
                    _CurrentRow = AlertsGrid.Rows(_intRowIndex)

                    With _CurrentRow

                        'On successul retrival returns the equivalent EventInfo format
                        Return New EventInfoForAlerts(.Cells("Event ID").Value, .Cells("Share/Folder/File Name").Value, _
                                                      .Cells("E-mail Alert Configured").Value, .Cells("SMTP Server Name").Value, _
                                                      .Cells("Sender").Value, .Cells("Recipients").Value, _
                                                      .Cells("Send Alerts for every __ events").Value, .Cells("Description").Value)

                    End With

                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "GetCurrentlySelectedEventInfo")
        End Try

        'Fails to return from catch block
        Return Nothing

    End Function

    ''' <summary>
    ''' Fills the optional ByRef credential arguments from ADConnectionManager for the domain, then
    ''' copies them with the domain and host into a new Domain. Callers that leave the optional
    ''' arguments out lose those outputs, but the returned record still carries them.
    ''' </summary>
    Private Function CreateDCCRecord(ByVal _strDomainName As String, ByVal _strDCHostName As String, Optional ByRef strUserName As String = "", Optional ByRef StrAuthInfo As String = "") As Domain

        ADConnectionManager.GetUserNamePasswordForDomain(_strDomainName, strUserName, StrAuthInfo)

        Dim _DomainControler As New Domain

        With _DomainControler

            .DomainName = _strDomainName
            .HostName = _strDCHostName
            .UserName = strUserName
            .AuthInfo = StrAuthInfo

        End With

        Return _DomainControler
    End Function

    ''' <summary>
    ''' The selected node's text is used as the host name; with no mgAlertOperations the grid is
    ''' left as it is.
    ''' </summary>
    Private Sub DisplayEventIDDetails()

        Dim EventInfoForAlertList As List(Of EventInfoForAlerts)

        If Not mgAlertOperations Is Nothing Then
            EventInfoForAlertList = mgAlertOperations.GetEventIDDetails(HostsTreeView.SelectedNode.Text)
            UpdateEventIDDisplayForDC(EventInfoForAlertList)
        End If

    End Sub

    ''' <summary>
    ''' Builds a DataTable with the report's columns, adds one row per event entry, binds it to the
    ''' grid and selects the first row. A Nothing list shows the "no settings" panel instead. An
    ''' empty list makes Rows(0) throw, which the Catch logs without calling ShowAlertDetails.
    ''' </summary>
    Private Sub UpdateEventIDDisplayForDC(ByVal EventInfoForAlertList As List(Of EventInfoForAlerts))

        'Clear existing datagrid information for domain controller list view
        Dim m_DTList As DataTable = Nothing
        Dim m_DataRow As DataRow

        Try

            If Not EventInfoForAlertList Is Nothing Then

                m_DTList = New DataTable

                ' The column headers set here are the exact names used for the cells below and in
                ' GetCurrentlySelectedEventInfo.
                ReportHelpers.SetReportHeader("EmailAlertsSettings", m_DTList)

                For Each item As EventInfoForAlerts In EventInfoForAlertList

                    m_DataRow = m_DTList.NewRow

                    With item

                        m_DataRow("Event ID") = .EventID
                        m_DataRow("Share/Folder/File Name") = .ShareName
                        m_DataRow("E-mail Alert Configured") = .EmailAlertConfigured
                        m_DataRow("Sender") = .Sender
                        m_DataRow("Recipients") = .Recipients
                        m_DataRow("SMTP Server Name") = .SMTPServerName
                        m_DataRow("Send Alerts for every __ events") = .AlertThreshold
                        m_DataRow("Description") = .EventIDDescription

                    End With

                    m_DTList.Rows.Add(m_DataRow)
                Next

                'Now map the datatable to the datagrid to display
                AlertsGrid.DataSource = m_DTList

                'Always set the datagrid to the first index row
                AlertsGrid.Rows(0).Selected = True

                ' Grid visible, Edit and Delete enabled, because at least one row has been shown.
                ShowAlertDetails(True, True)

            Else

                ShowAlertDetails(True, False)

            End If

        Catch ex As Exception

            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "UpdateEventIDDisplayForDC")

        Finally

            If Not m_DTList Is Nothing Then
                m_DTList.Dispose()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' The first argument chooses between showing and hiding the panel. The second chooses the grid
    ''' or the "no settings" panel and enables Edit and Delete. For example, (True, False) shows the
    ''' toolstrip and pnlNoSettingsDefined, hides the grid and leaves only Add usable.
    ''' </summary>
    Private Sub ShowAlertDetails(ByVal m_AlertsDisplay As Boolean, ByVal ExistingAlertDetails As Boolean)

        If m_AlertsDisplay Then

            'Enable all components
            tlstrpOperations.Visible = True

            pnlNoSettingsDefined.Visible = Not ExistingAlertDetails

            'Toggle visibiltiy
            AlertsGrid.Visible = ExistingAlertDetails

            EditEventIDButton.Enabled = ExistingAlertDetails
            DeleteEventIDButton.Enabled = ExistingAlertDetails

        Else
            DisableComponentsInPanel()
        End If

    End Sub

    ''' <summary>
    ''' Hides the toolstrip, grid and "no settings" panel together; ShowAlertDetails reaches this
    ''' when its first argument is False.
    ''' </summary>
    Private Sub DisableComponentsInPanel()

        tlstrpOperations.Visible = False
        AlertsGrid.Visible = False
        pnlNoSettingsDefined.Visible = False

    End Sub
End Class
End Namespace
