' Lets the user pick the criteria for an audit report: an optional date range and the host/share
' or host/folder nodes to include. The constructor maps the chosen report type to an event ID
' string and loads listener settings, which GetListenerInfoSpecification turns into host nodes
' with checkable child nodes. AfterCheck keeps a list of the checked nodes, and DrawNode hides the
' checkboxes on the root nodes. The Generate button then writes the dates, the event ID and one
' HostShareSettings entry per host with checked children into the selection object the caller
' supplied. FormClosing marks the dialog cancelled when that object holds no host entries.
Imports NTFSChangeAuditorDataCom
Imports NTFSSecurityManagementSuiteCommon.Channel
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmReportCriteria
    Private Const NTFS_CHANGE_AUDITOR_LOGO_DESC As String = "Generate report by specifying a suitable criteria using date range, host name and its share name."

    Private Const NTFS_CHANGE_AUDITOR_COMMON_DESC As String = "Generate report by specifying a suitable criteria using date range, host name and its folder/file name."

    ''' <summary>
    ''' Mirrors the Win32 TVITEM layout so it can be passed by reference to SendMessage, so the
    ''' field order and types must stay as they are for marshaling.
    ''' </summary>
    Public Structure TreeViewItem
        Public mask As Integer
        Public hItem As System.IntPtr
        Public state As Integer
        Public stateMask As Integer
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> _
        Public lpszText As String
        Public cchTextMax As Integer
        Public iImage As Integer
        Public iSelectedImage As Integer
        Public cChildren As Integer
        Public lParam As System.IntPtr
    End Structure

    ''' <summary>
    ''' Win32 tree-view message and flag values used by CheckTreeViewItem to clear a node's state
    ''' image, which is the checkbox.
    ''' </summary>
    Private Const TV_FIRST As Integer = &H1100
    Private Const TVM_SETITEM As Integer = (TV_FIRST + 63)
    Private Const TVIF_STATE As Integer = &H8
    Private Const TVIS_STATEIMAGEMASK As Integer = &HF000
    Private vListenerSettingsCol As List(Of ListenerMissionSettings)
    ''' <summary>
    ''' Set once in the constructor; it picks the description text, the event ID filter and how the
    ''' tree is built.
    ''' </summary>
    Private m_eSelectedEvent As ReportHelpers.AuditReportType
    ''' <summary>
    ''' Either a single ID or, for ShareAllChanges, a comma-and-space separated list;
    ''' GetListenerInfoSpecification compares it against each listener's event entries.
    ''' </summary>
    Private m_sCurrentEventsID As String
    'Get date range 
    Private m_bOtherState As Boolean
    'Holds EventsReportSelectionInfo object instance
    Private m_oReportInfoSelection As EventsReportSelectionInfo
    Private m_oHostShareItemList As HostShareSettings
    Private m_sShareListName As String
    Private m_sSelectedCriteria As String
    Private m_sTempShareList As String
    ''' <summary>
    ''' Tracks the currently checked nodes through AfterCheck; Generate uses it only to test whether
    ''' anything is checked and reads the checked state from the tree itself.
    ''' </summary>
    Private m_oListOfCheckedItems As New List(Of System.Windows.Forms.TreeNode)()

    <System.Runtime.InteropServices.DllImport("User32.dll", EntryPoint:="SendMessage", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Private Shared Function SendMessage(hWnd As System.IntPtr, Msg As Integer, wParam As System.IntPtr, ByRef Item As TreeViewItem) As Integer
    End Function


    ''' <summary>
    ''' The caller must set this before showing the dialog; when it is Nothing, Generate neither
    ''' fills anything in nor closes the form.
    ''' </summary>
    Public WriteOnly Property ReportSelectionInfoObject() As EventsReportSelectionInfo
        Set(value As EventsReportSelectionInfo)
            Me.m_oReportInfoSelection = value
        End Set
    End Property

    Sub New()
        InitializeComponent()
    End Sub

    Friend Sub New(ByVal fetchEvent As ReportHelpers.AuditReportType)
        ' This call is required by the designer.
        InitializeComponent()
        m_eSelectedEvent = fetchEvent
        ' GetEventID returns Nothing for report types it has no case for.
        m_sCurrentEventsID = GetEventID(m_eSelectedEvent)
        'Change the description label based on the user selected event 
        If m_eSelectedEvent = ReportHelpers.AuditReportType.FileSystemActivity Or m_eSelectedEvent = ReportHelpers.AuditReportType.PermissionChange Or _
            m_eSelectedEvent = ReportHelpers.AuditReportType.OwnerChange Then
            DescriptionLabel.Text = NTFS_CHANGE_AUDITOR_COMMON_DESC
            HostSharesLabel.Text = "Host Name and Folder/File Name:"
        Else
            DescriptionLabel.Text = NTFS_CHANGE_AUDITOR_LOGO_DESC
        End If
        ' Loaded once per dialog instance; the Load handler builds the tree from this list.
        vListenerSettingsCol = ReportHelpers.GetAlertSettingsFromXML()
    End Sub

    Private Sub frmReportCriteria_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Makes the Escape key trigger the cancel button, whose click is also handled by the
        ' FormClosing handler.
        Me.CancelButton = Me.CancelActionButton
        Me.FromDatePicker.Value = Today.AddDays(-15)
        Me.ToDatePicker.Value = Today
        With Me.HostSharesTree
            .CheckBoxes = True
            ' The main form's image list supplies the "greencomputersel" and "Shares" image keys
            ' used when nodes are added.
            .ImageList = My.Forms.MainForm.img16by16
            ' Owner drawing is required so the DrawNode handler runs; it still leaves the actual
            ' painting to the default drawing.
            .DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        End With
        GetListenerInfoSpecification()
    End Sub

    ''' <summary>
    ''' Collect user input details 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnGenerate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        GenerateButton.Click

        'Check any item in the treeview is selected
        If m_oListOfCheckedItems.Count = 0 Then
            If m_eSelectedEvent = ReportHelpers.AuditReportType.FileSystemActivity Or m_eSelectedEvent = ReportHelpers.AuditReportType.PermissionChange Or _
               m_eSelectedEvent = ReportHelpers.AuditReportType.OwnerChange Then
                MessageBox.Show("Select atleast one folder/file name to proceed.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("Select atleast one share name to proceed.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Exit Sub
        End If

        ' Without a selection object there is nowhere to store the criteria, so the click does
        ' nothing further.
        If m_oReportInfoSelection IsNot Nothing Then
            With m_oReportInfoSelection
                ' The date range is applied only when the From date radio button is selected;
                ' otherwise the whole database is searched.
                .SearchEntireDB = Not m_bOtherState
                .FromDate = Me.FromDatePicker.Value.ToShortDateString()
                .ToDate = Me.ToDatePicker.Value.ToShortDateString()
                'Validation added for date range
                If m_bOtherState = True Then
                    If Me.FromDatePicker.Value > Me.ToDatePicker.Value Then
                        MessageBox.Show(String.Format("From Date cannot be greater than To Date."), _
                                        "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                End If
                'Added user intersted event id for filtering  
                .EventID = m_sCurrentEventsID
                ' Each root node is one host. The texts of its checked children are joined with
                ' commas, so checked children "Data" and "Logs" give ShareList "Data,Logs".
                For Each oParentNode As TreeNode In HostSharesTree.Nodes
                    'Get the child nodes which is checked
                    For Each oChildeNode As TreeNode In oParentNode.Nodes
                        If oChildeNode.Checked = True Then
                            If String.IsNullOrEmpty(m_sShareListName) = True Then
                                m_sShareListName = oChildeNode.Text
                            Else
                                'Concatenate all the share-name having common host name.
                                m_sShareListName = m_sShareListName & "," & oChildeNode.Text
                            End If
                        End If
                    Next
                    'Added the selected input into the info object
                    m_oHostShareItemList = New HostShareSettings()
                    With m_oHostShareItemList
                        .HostName = oParentNode.Text
                        ' The node key was set to the listener's DomainName when the host node was
                        ' added.
                        .DomainName = oParentNode.Name
                        .ShareList = m_sShareListName
                    End With
                    ' Hosts with no checked children are left out of the selection.
                    If String.IsNullOrEmpty(m_oHostShareItemList.ShareList) = False Then
                        .HostShareSettings.Add(m_oHostShareItemList)
                    End If
                    ' Cleared so the next host starts its own share list.
                    m_sShareListName = ""
                Next
            End With
            m_oReportInfoSelection.IsDialogCancelled = False
            Me.Close()
        End If
    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        ' The handler is detached because unchecking a node would otherwise raise AfterCheck,
        ' which removes it from m_oListOfCheckedItems while the loop below is still enumerating
        ' that list, and List(Of T) throws when it changes during enumeration.
        RemoveHandler Me.HostSharesTree.AfterCheck, AddressOf Me.tvwHostShares_AfterCheck
        Dim oParentList As New List(Of System.Windows.Forms.TreeNode)()
        'Set the date range objects is set
        If m_bOtherState = True Then
            'Reset the date control into the current date
            Me.FromDatePicker.Value = Now.AddDays(-15)
            Me.ToDatePicker.Value = Now
        End If
        'Identify for all the checked notes 
        For Each oNode As TreeNode In m_oListOfCheckedItems
            'Unset the selection for current node
            If oNode.Checked = True Then
                oNode.Checked = False
                'Temporary storage for checked items
                oParentList.Add(oNode)
            End If
        Next
        'Remove the tree item from the list
        For Each oParentItem As TreeNode In oParentList
            ' Removal runs in a second pass, after enumeration has finished, for the same reason.
            If m_oListOfCheckedItems.Contains(oParentItem) = True Then
                m_oListOfCheckedItems.Remove(oParentItem)
            End If
        Next
        ' Reattached so that user checks are tracked again.
        AddHandler Me.HostSharesTree.AfterCheck, AddressOf Me.tvwHostShares_AfterCheck
    End Sub

    ''' <summary>
    ''' Handles both radio buttons. m_bOtherState becomes True only when the date-range option is
    ''' chosen, and it drives SearchEntireDB and the date validation in Generate.
    ''' </summary>
    Private Sub RadioButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AllDatesRadio.CheckedChanged, _
            FromDateRadio.CheckedChanged

        If AllDatesRadio.Checked Then
            Me.FromDatePicker.Enabled = False
            Me.ToDatePicker.Enabled = False
            m_bOtherState = False
        Else
            Me.FromDatePicker.Enabled = True
            Me.ToDatePicker.Enabled = True
            m_bOtherState = True
        End If
    End Sub


    Private Sub tvwHostShares_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles HostSharesTree.AfterCheck
        Dim eSelectedNode As System.Windows.Forms.TreeNode = e.Node
        If eSelectedNode.Checked = True Then
            'Check for a duplicate item
            If m_oListOfCheckedItems.Contains(eSelectedNode) = False Then
                m_oListOfCheckedItems.Add(eSelectedNode)
            End If
        Else 'Remove the item 
            If m_oListOfCheckedItems.Contains(eSelectedNode) = True Then
                m_oListOfCheckedItems.Remove(eSelectedNode)
            End If
        End If
    End Sub

    Private Sub tvwHostShares_DrawNode(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs) Handles HostSharesTree.DrawNode

        ' On every draw, the state image of each root (host) node is cleared again, so only child
        ' nodes show checkboxes.
        For Each ndParent As Windows.Forms.TreeNode In Me.HostSharesTree.Nodes
            If ndParent.Parent Is Nothing Then
                CheckTreeViewItem(ndParent)
            End If
        Next

        ' After the checkbox adjustment, the system still paints the node as usual.
        e.DrawDefault = True


    End Sub


    ''' <summary>
    ''' Runs on every close, including after Generate. The dialog counts as cancelled only when no
    ''' host/share entries were recorded, so a Generate that added entries keeps IsDialogCancelled
    ''' False.
    ''' </summary>
    Private Sub frmReportCriteria_FormClosing(sender As Object, e As System.EventArgs) Handles Me.FormClosing, CancelActionButton.Click
        If Not Me.m_oReportInfoSelection Is Nothing Then
            'Cancel the dialog if non of items is selected
            If m_oReportInfoSelection.HostShareSettings.Count = 0 Then
                m_oReportInfoSelection.IsDialogCancelled = True
            End If
        End If
    End Sub

    Private Sub frmReportCriteria_FormClosed(sender As Object, e As System.Windows.Forms.FormClosingEventArgs)
        If Not Me.m_oReportInfoSelection Is Nothing Then
            If m_oReportInfoSelection.IsDialogCancelled = True Then
                m_oReportInfoSelection.IsDialogCancelled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Retrieve host/share name information from the config.xml
    ''' </summary>
    Private Sub GetListenerInfoSpecification()
        Dim oHostNode As Windows.Forms.TreeNode = Nothing
        Dim vShareName As String = ""

        ' LockWindowUpdate suspends repainting while nodes are added, and it is released with 0 at
        ' the end of this method.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32)

        Me.HostSharesTree.Nodes.Clear()
        If vListenerSettingsCol IsNot Nothing AndAlso vListenerSettingsCol.Count > 0 Then

            'Specified for share name access and attempts which is more generic way further
            If m_eSelectedEvent = ReportHelpers.AuditReportType.ShareAllChanges Then
                For Each oHostItem As ListenerMissionSettings In vListenerSettingsCol
                    ' Normalises "5140, 5142" style lists to "5140,5142" before splitting, so each
                    ' ID matches exactly.
                    Dim HostAlertEventID As String = m_sCurrentEventsID.Replace(", ", ",")
                    Dim lsEventIDs() As String = HostAlertEventID.Split(",").ToArray()

                    For Each oEventItem As EventInfoSpecification In oHostItem.EventIDInfo
                        If lsEventIDs.Contains(oEventItem.EventID) Then
                            ' A new host node is added only when the host name differs from the
                            ' most recently added host node, so consecutive listener entries for
                            ' the same host share one node.
                            If oHostNode Is Nothing Then
                                oHostNode = Me.HostSharesTree.Nodes.Add(oHostItem.DomainName, oHostItem.HostName, "greencomputersel", "greencomputersel")
                            Else
                                If Not String.Equals(oHostNode.Text, oHostItem.HostName) Then
                                    oHostNode = Me.HostSharesTree.Nodes.Add(oHostItem.DomainName, oHostItem.HostName, "greencomputersel", "greencomputersel")
                                End If
                            End If
                            Dim vHostName As String = String.Format("\\{0}", oHostItem.HostName)
                            Dim oChildNode As System.Windows.Forms.TreeNode
                            ' Each host gets a single child node showing the host as a UNC root
                            ' ("\\" plus the host name), not its individual shares.
                            oChildNode = oHostNode.Nodes.Add("#SHARE#", vHostName, "Shares", "Shares")
                            ' Stops at the first matching event, so one listener entry adds at
                            ' most one child node.
                            Exit For
                        End If
                    Next
                Next
            Else
                For Each oHostItem As ListenerMissionSettings In vListenerSettingsCol
                    For Each oEventItem As EventInfoSpecification In oHostItem.EventIDInfo
                        ' Requires an exact match on the single event ID, and every matching event
                        ' entry adds its own host node.
                        If oEventItem.EventID = m_sCurrentEventsID Then
                            oHostNode = Me.HostSharesTree.Nodes.Add(oHostItem.DomainName, oHostItem.HostName, "greencomputersel", "greencomputersel")
                            vShareName = oEventItem.ShareName
                            Dim lsArryOfShareHostNames As String() = Nothing

                            ' A share list such as "Data, Logs" becomes "Data,Logs" and then two
                            ' child nodes. A value with no comma becomes one child with its
                            ' trailing whitespace trimmed.
                            If vShareName.Contains(",") Then
                                vShareName = vShareName.Replace(", ", ",")
                                lsArryOfShareHostNames = vShareName.Split(",").ToArray()
                            Else
                                lsArryOfShareHostNames = {vShareName.TrimEnd()}
                            End If

                            For Each vGridItemName In lsArryOfShareHostNames
                                Dim oChildNode As System.Windows.Forms.TreeNode
                                oChildNode = oHostNode.Nodes.Add("#SHARE#", vGridItemName, "Shares", "Shares")
                            Next
                        End If
                    Next
                Next
            End If
        End If
        If HostSharesTree.Nodes.Count > 0 Then
            ' Selects the first host node when the tree is not empty.
            HostSharesTree.SelectedNode = HostSharesTree.Nodes.Item(0)
        End If

        ReportHelpers.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Sends TVM_SETITEM with only the state-image bits in the mask and a state of 0, which removes
    ''' the node's checkbox image without changing its other state.
    ''' </summary>
    Private Sub CheckTreeViewItem(ByVal vTreeView As TreeNode)
        Dim tvi As New TreeViewItem()
        tvi.hItem = vTreeView.Handle
        tvi.mask = TVIF_STATE
        tvi.stateMask = TVIS_STATEIMAGEMASK
        tvi.state = 0

        SendMessage(HostSharesTree.Handle, TVM_SETITEM, IntPtr.Zero, tvi)
    End Sub

    ''' <summary>
    ''' Maps each report type to the event ID string used to filter listener settings. Types with no
    ''' case return Nothing, and PermissionChange and OwnerChange share one ID.
    ''' </summary>
    Private Function GetEventID(ByVal vFetchEvent As ReportHelpers.AuditReportType) As String

        Select Case vFetchEvent
            Case ReportHelpers.AuditReportType.SharesAccess
                Return "5140"
            Case ReportHelpers.AuditReportType.SharesAdded
                Return "5142"
            Case ReportHelpers.AuditReportType.SharesDeleted
                Return "5144"
            Case ReportHelpers.AuditReportType.SharesModified
                Return "5143"
            Case ReportHelpers.AuditReportType.PermissionChange, ReportHelpers.AuditReportType.OwnerChange
                Return "4670"
            Case ReportHelpers.AuditReportType.FileSystemActivity
                Return "4663"
            Case ReportHelpers.AuditReportType.ShareAllChanges
                ' Kept in "ID, ID" form; GetListenerInfoSpecification removes the spaces before
                ' splitting.
                Return "5140, 5142, 5143, 5144"
        End Select
    End Function
End Class

End Namespace
