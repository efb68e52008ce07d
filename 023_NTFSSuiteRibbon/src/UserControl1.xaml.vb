' A ribbon control turns button clicks, tab selections and collapse or expand changes into a
' single OnButtonClick event, and the host decides what to do from the event's TaskName string and
' three category flags. It does no task work itself. On load it hides the ribbon's top grid row,
' keeps the ribbon from staying minimized, swallows double-clicks, and shows hover text for the
' application menu items. The host can call DisableRibbonTab and HideRibbonTab to switch tabs on
' or off by header text. Both methods add or remove a " (License Expired)" suffix on the header
' and find tabs by the plain header or the suffixed header, so the suffix text must stay the same
' everywhere.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Controls.Ribbon

Partial Public Class UserControl1

    ''' <summary>
    ''' Every raise in this class passes Me as sender and a new MyControlEventArgs. The host tells
    ''' the actions apart only by the exact TaskName text, so changing any task string here changes
    ''' what the host receives.
    ''' </summary>
    Event OnButtonClick As MyControlEventHandler

    ''' <summary>
    ''' The properties are read-write, and one instance goes to every subscriber of a single raise.
    ''' A handler that changes a flag or the name therefore changes what later handlers see.
    ''' </summary>
    Public Class MyControlEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Across the raisers in this class, at most one of the three flags is True. All are False
        ''' for shared actions such as tab changes, About, Exit, Help and the configuration and
        ''' scan-profile buttons.
        ''' </summary>
        Dim _blnNTFSManager As Boolean
        Dim _blnNTFSAuditor As Boolean
        Dim _blnNTFSChangeAuditor As Boolean
        Dim _name As String

        ''' <summary>
        ''' The three Booleans are positional in the order manager, auditor, change auditor.
        ''' Swapping two arguments compiles cleanly but silently reports the wrong category.
        ''' </summary>
        Public Sub New(ByVal blnNTFSManager As Boolean, ByVal blnNTFSAuditor As Boolean, ByVal blnNTFSChangeAuditor As Boolean, ByVal name As String)
            _name = name
            _blnNTFSManager = blnNTFSManager
            _blnNTFSAuditor = blnNTFSAuditor
            _blnNTFSChangeAuditor = blnNTFSChangeAuditor
        End Sub

        Public Property IsNTFSManager As Boolean
            Get
                Return _blnNTFSManager
            End Get
            Set(ByVal value As Boolean)
                _blnNTFSManager = value
            End Set
        End Property

        Public Property IsNTFSAuditor As Boolean
            Get
                Return _blnNTFSAuditor
            End Get
            Set(ByVal value As Boolean)
                _blnNTFSAuditor = value
            End Set
        End Property

        Public Property TaskName As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Property IsNTFSChangeAuditor As Boolean
            Get
                Return _blnNTFSChangeAuditor
            End Get
            Set(ByVal value As Boolean)
                _blnNTFSChangeAuditor = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The event above is declared with this delegate type. VB accepts the delegate being declared
    ''' later in the class.
    ''' </summary>
    Public Delegate Sub MyControlEventHandler(ByVal sender As Object, ByVal args As MyControlEventArgs)

    #Region "NTFS Manager"
    ''' <summary>
    ''' Every handler in the Manager region sends IsNTFSManager True and the other flags False. The
    ''' Handles clause decides which button fires a handler, not the method name: this one answers
    ''' btnSharePermission.
    ''' </summary>
    Private Sub btnMgrManageShares_Click(sender As Object, e As RoutedEventArgs) Handles btnSharePermission.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(True, False, False, "ManageSharePermissions"))
    End Sub

    Private Sub btnGrantPermissions_Click(sender As Object, e As RoutedEventArgs) Handles btnGrantPermissions.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(True, False, False, "GrantPermissions"))
    End Sub

    Private Sub btnRevokePermissions_Click(sender As Object, e As RoutedEventArgs) Handles btnRevokePermissions.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(True, False, False, "RevokePermissions"))
    End Sub

    Private Sub btnCopyPermissions_Click(sender As Object, e As RoutedEventArgs) Handles btnCopyPermissions.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(True, False, False, "CopyPermissions"))
    End Sub

    Private Sub btnModifyPermissions_Click(sender As Object, e As RoutedEventArgs) Handles btnModifyPermissions.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(True, False, False, "ModifyPermissions"))
    End Sub

    Private Sub btnCopyAccountPermissions_Click(sender As Object, e As RoutedEventArgs) Handles btnCopyAccountPermissions.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(True, False, False, "CopyAccountPermissions"))
    End Sub

    ''' <summary>
    ''' This handler answers the btnApplyCAP button despite its mnu prefix, and the next one answers
    ''' btnRevokeCAP.
    ''' </summary>
    Private Sub mnuApplyCAP_Click(sender As Object, e As RoutedEventArgs) Handles btnApplyCAP.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(True, False, False, "ApplyCAP"))
    End Sub

    Private Sub mnuRevokeCAP_Click(sender As Object, e As RoutedEventArgs) Handles btnRevokeCAP.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(True, False, False, "RevokeCAP"))
    End Sub

    Private Sub btnPermissionsHistory_Click(sender As Object, e As RoutedEventArgs) Handles btnPermissionsHistory.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(True, False, False, "PermissionsHistory"))
    End Sub

    Private Sub btnCAPHistory_Click(sender As Object, e As RoutedEventArgs) Handles btnCAPHistory.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(True, False, False, "CAPHistory"))
    End Sub

    Private Sub btnSavedTemplates_Click(sender As Object, e As RoutedEventArgs) Handles btnSavedTemplates.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(True, False, False, "SavedTemplates"))
    End Sub

    Private Sub btnMgrDACReports_Click(sender As Object, e As RoutedEventArgs) Handles btnDACReports.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(True, False, False, "DACReports"))
    End Sub
    Private Sub btnManagerDACLPowerSearch_Click(sender As Object, e As RoutedEventArgs) Handles btnManagerDACLPowerSearch.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(True, False, False, "ManagerDACLPowerSearch"))
    End Sub
    Private Sub btnManagerSavedPowerSearch_Click(sender As Object, e As RoutedEventArgs) Handles btnManagerSavedPowerSearch.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(True, False, False, "ManagerSavedPowerSearch"))
    End Sub

    Private Sub btnScheduledTasksManager_Click(sender As Object, e As RoutedEventArgs) Handles btnScheduledTasksManager.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(True, False, False, "ScheduledTasksManager"))
    End Sub

    #End Region

    #Region "NTFS Auditor"
    ''' <summary>
    ''' The first four handlers in the Auditor region send all flags False. Only the report, search,
    ''' task, compare and vulnerability handlers after them set IsNTFSAuditor.
    ''' </summary>
    Private Sub btnConfigurationSettings_Click(sender As Object, e As RoutedEventArgs) Handles btnConfigurationSettings.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, False, "ConfigurationSettings"))
    End Sub

    Private Sub btnScanProfileComputers_Click(sender As Object, e As RoutedEventArgs) Handles btnScanProfileComputers.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, False, "ScanProfileComputers"))
    End Sub

    Private Sub btnScanProfileUsers_Click(sender As Object, e As RoutedEventArgs) Handles btnScanProfileUsers.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, False, "ScanProfileUsers"))
    End Sub

    Private Sub btnScanProfileShares_Click(sender As Object, e As RoutedEventArgs) Handles btnScanProfileShares.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, False, "ScanProfileShares"))
    End Sub

    Private Sub btnPermissions_Click(sender As Object, e As RoutedEventArgs) Handles btnPermissions.Click
        ' The host must compare against this task string exactly as written, because nothing else
        ' identifies the action.
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, True, False, "BuitinPermissionsReport"))
    End Sub

    Private Sub btnBuiltinSharesandResources_Click(sender As Object, e As RoutedEventArgs) Handles btnBuiltinSharesandResources.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, True, False, "BuiltinResourcesReport"))
    End Sub

    Private Sub btnSecurityViewer_Click(sender As Object, e As RoutedEventArgs) Handles btnSecurityViewer.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, True, False, "SecurityViewer"))
    End Sub

    Private Sub btnDACLPowerSearch_Click(sender As Object, e As RoutedEventArgs) Handles btnDACLPowerSearch.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, True, False, "DACLPowerSearch"))
    End Sub

    Private Sub mnuSACLPowerSearch_Click(sender As Object, e As RoutedEventArgs) Handles btnSACLPowerSearch.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, True, False, "SACLPowerSearch"))
    End Sub

    Private Sub mnuPermPowerSearch_Click(sender As Object, e As RoutedEventArgs) Handles btnPermPowerSearch.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, True, False, "PermissionPowerSearch"))
    End Sub

    Private Sub btnSavedPowerSearch_Click(sender As Object, e As RoutedEventArgs) Handles btnSavedPowerSearch.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, True, False, "SavedPowerSearch"))
    End Sub

    Private Sub btnPowerExportPermissionsReport_Click(sender As Object, e As RoutedEventArgs) Handles btnPowerExportPermissionsReport.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, True, False, "PowerExportPermissionsReport"))
    End Sub

    Private Sub btnPowerExportResouceReport_Click(sender As Object, e As RoutedEventArgs) Handles btnPowerExportResouceReport.Click
        ' As with the other task strings, the host has to match "PowerExportResouceReport"
        ' character for character.
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, True, False, "PowerExportResouceReport"))
    End Sub


    Private Sub btnScheduledTasks_Click(sender As Object, e As RoutedEventArgs) Handles btnScheduledTasks.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, True, False, "ScheduledTasks"))
    End Sub

    Private Sub btnCompareReport_Click(sender As Object, e As RoutedEventArgs) Handles btnCompareReport.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, True, False, "Compare"))
    End Sub

    Private Sub btnSecurityVulnerabilities_Click(sender As Object, e As RoutedEventArgs) Handles btnSecurityVulnerabilities.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, True, False, "SecurityVulnerabilities"))
    End Sub

    Private Sub btnPowerExportSecurityVulnerabilities_Click(sender As Object, e As RoutedEventArgs) Handles btnPowerExportSecurityVulnerabilities.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, True, False, "PowerExportSecurityVulnerabilities"))
    End Sub


    ''' <summary>
    ''' About and Exit sit in the Auditor region but send no category flag, so the host treats them
    ''' as suite-wide actions.
    ''' </summary>
    Private Sub AboutNTFSSuite_Click(sender As Object, e As RoutedEventArgs) Handles About.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, False, "AboutNTFSSecurityManagementSuite"))
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles [Exit].Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, False, "Exit"))
    End Sub
    #End Region

    ''' <summary>
    ''' The event reports the header of the last tab in AddedItems, so the host receives a tab
    ''' change as an OnButtonClick whose TaskName is the header text. If nothing was added, TaskName
    ''' stays String.Empty. A header changed by DisableRibbonTab or HideRibbonTab arrives with its "
    ''' (License Expired)" suffix. An added item that is not a RibbonTab makes the For Each cast
    ''' throw.
    ''' </summary>
    Private Sub Tabs_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ribNTFSSuite.SelectionChanged
        Dim tab As RibbonTab
        Dim tabName As String = String.Empty
        For Each tab In e.AddedItems
            tabName = tab.Header.ToString
        Next
        ' Tab headers share the TaskName namespace with button task names, "Collapsed" and
        ' "Expanded". A tab whose header equals a task string would look the same to the host.
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, False, tabName))
    End Sub

    ''' <summary>
    ''' Collapse and expand are reported as plain task names with no flags, so the host can adjust
    ''' its own layout.
    ''' </summary>
    Private Sub RibbonCollapsed(sender As Object, e As RoutedEventArgs) Handles ribNTFSSuite.Collapsed
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, False, "Collapsed"))
    End Sub

    Private Sub RibbonExpanded(sender As Object, e As RoutedEventArgs) Handles ribNTFSSuite.Expanded
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, False, "Expanded"))
    End Sub

    Private Sub RibbonLoaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles ribNTFSSuite.Loaded
        ' The ribbon's first visual child is cast to Grid, and that grid's first row is set to
        ' zero height, which hides whatever the template puts there. If the template root is not a
        ' Grid, CType throws. This runs on every Loaded event, including when the ribbon is
        ' reloaded.
        Dim rowDef As RowDefinition = CType(VisualTreeHelper.GetChild(sender, 0), Grid).RowDefinitions(0)
        rowDef.Height = New GridLength(0.0)
    End Sub

    ''' <summary>
    ''' The loop finds tabs by Object.Equals on Header, so only a header equal to TabName, or to
    ''' TabName plus " (License Expired)", matches. The Or evaluates both comparisons. Disabling
    ''' leaves the tab visible but unclickable and suffixed, and enabling reverses both. Repeated
    ''' calls are stable: two disable calls for "Reports" give "Reports (License Expired)" once, and
    ''' an enable call then gives "Reports" back.
    ''' </summary>
    Public Sub DisableRibbonTab(TabName As String, blnDisable As Boolean)
        Dim tab As RibbonTab
        Dim strTabName As String
        For Each tab In ribNTFSSuite.Items
            If Object.Equals(tab.Header, TabName) Or Object.Equals(tab.Header, TabName & " (License Expired)") Then
                If blnDisable Then
                    tab.IsEnabled = False
                    ' Checking before appending keeps repeated disable calls from stacking the
                    ' suffix.
                    If Not tab.Header.ToString.Contains("(License Expired)") Then
                        tab.Header = tab.Header.ToString & " (License Expired)"
                    End If
                    ' Visibility is set to Visible explicitly, so a tab hidden earlier by
                    ' HideRibbonTab reappears here, greyed out.
                    tab.Visibility = System.Windows.Visibility.Visible
                Else
                    tab.Visibility = System.Windows.Visibility.Visible
                    tab.IsEnabled = True
                    strTabName = tab.Header.ToString
                    ' The match requires the leading space while the Replace below drops only the
                    ' bracketed text. The Trim afterward removes the space left behind.
                    If strTabName.Contains(" (License Expired)") Then
                        ' Replace leaves the space that came before the suffix, and Trim removes
                        ' it. For example, "NTFS Security Manager v3.1.0 (License Expired)" becomes "NTFS Security Manager v3.1.0 "
                        ' and then "NTFS Security Manager v3.1.0".
                        strTabName = strTabName.Replace("(License Expired)", "")
                        tab.Header = strTabName.Trim
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Matching works as in DisableRibbonTab. Hiding also disables the tab and adds the suffix, so
    ''' a later call with the plain name still finds it through the suffixed comparison.
    ''' Visibility.Hidden keeps the tab's layout space in WPF, unlike Collapsed. Unhiding makes the
    ''' tab visible, enables it and strips the suffix.
    ''' </summary>
    Public Sub HideRibbonTab(TabName As String, blnHide As Boolean)
        Dim tab As RibbonTab
        Dim strTabName As String
        For Each tab In ribNTFSSuite.Items
            If Object.Equals(tab.Header, TabName) Or Object.Equals(tab.Header, TabName & " (License Expired)") Then
                If blnHide Then
                    tab.IsEnabled = False
                    If Not tab.Header.ToString.Contains("(License Expired)") Then
                        tab.Header = tab.Header.ToString & " (License Expired)"
                    End If
                    tab.Visibility = System.Windows.Visibility.Hidden
                Else
                    tab.Visibility = System.Windows.Visibility.Visible
                    tab.IsEnabled = True
                    strTabName = tab.Header.ToString
                    If strTabName.Contains(" (License Expired)") Then
                        ' Strips the suffix the same way DisableRibbonTab does, trimming the space
                        ' left before it.
                        strTabName = strTabName.Replace("(License Expired)", "")
                        tab.Header = strTabName.Trim
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Marking the tunneling preview event handled stops the ribbon and every control inside it
    ''' from responding to a double-click.
    ''' </summary>
    Private Sub preventTabReorder(sender As Object, e As MouseButtonEventArgs) Handles ribNTFSSuite.PreviewMouseDoubleClick
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Help is raised from btnHelpContents. The btnHelp element is wired only to the hover-text
    ''' handlers below.
    ''' </summary>
    Private Sub btnHelp_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnHelpContents.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, False, "Help"))
    End Sub

    ''' <summary>
    ''' The sender's Name is read late-bound, because sender is typed Object. Any element whose name
    ''' is not listed gets the default welcome text, the same text MouseLeave restores.
    ''' </summary>
    Private Sub ribMenu_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles ConfigSettings.MouseMove, About.MouseMove, btnHelp.MouseMove, [Exit].MouseMove
        Dim strName As String = sender.Name.ToString()
        If strName = "ConfigSettings" Then
            AuxText.Text = "Pelvera NTFS Security Management Suite Configuration Settings"
        ElseIf strName = "About" Then
            AuxText.Text = "About Pelvera NTFS Security Management Suite"
        ElseIf strName = "btnHelp" Then
            AuxText.Text = "Get Help"
        ElseIf strName = "Exit" Then
            AuxText.Text = "Close Pelvera NTFS Security Management Suite"
        Else
            AuxText.Text = "Welcome to Pelvera NTFS Security Management Suite"
        End If
    End Sub
    ''' <summary>
    ''' Restores the default text once the pointer leaves any of the four menu items, so no item's
    ''' hint is left showing.
    ''' </summary>
    Private Sub ribMenu_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles ConfigSettings.MouseLeave, About.MouseLeave, btnHelp.MouseLeave, [Exit].MouseLeave
        AuxText.Text = "Welcome to Pelvera NTFS Security Management Suite"
    End Sub

    ''' <summary>
    ''' Every size change clears IsMinimized, so the ribbon cannot stay minimized, for example after
    ''' the window shrinks. The TryCast guard skips senders that are not a Ribbon, and marking the
    ''' event handled stops it bubbling further.
    ''' </summary>
    Private Sub Ribbon_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles ribNTFSSuite.SizeChanged
        Dim ribbon As Ribbon = TryCast(sender, Ribbon)
        If ribbon IsNot Nothing Then
            ribbon.IsMinimized = False
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The Change Auditor handlers send IsNTFSChangeAuditor True. Their task names contain spaces,
    ''' such as "Access Share", unlike the camel-cased names in the other groups, so the host must
    ''' match them exactly. These first five have no Handles clause.
    ''' </summary>
    Private Sub btnAccessShare_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, True, "Access Share"))
    End Sub

    Private Sub btnAddShare_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, True, "Added Share"))
    End Sub

    Private Sub btnModifyShare_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, True, "Modified Share"))
    End Sub

    Private Sub btnDeleteShare_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, True, "Deleted Share"))
    End Sub

    Private Sub btnShareAllAction_Click(sender As Object, e As RoutedEventArgs)
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, True, "Share AllAction"))
    End Sub

    ''' <summary>
    ''' This handler answers the btnPermission button and reports "Permission Change" under the
    ''' change-auditor flag.
    ''' </summary>
    Private Sub btnPermissionChange_Click(sender As Object, e As RoutedEventArgs) Handles btnPermission.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, True, "Permission Change"))
    End Sub

    Private Sub btnFile_Click(sender As Object, e As RoutedEventArgs) Handles btnFile.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, True, "File System Change"))
    End Sub

    Private Sub btnSearchEvents_Click(sender As Object, e As RoutedEventArgs) Handles btnSearchEvents.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, True, "Search Events"))
    End Sub

    ''' <summary>
    ''' "Clear History" is a change-auditor task. It is not the same action as the manager's history
    ''' buttons, which use different strings and the manager flag.
    ''' </summary>
    Private Sub btnClear_Click(sender As Object, e As RoutedEventArgs) Handles btnClear.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, True, "Clear History"))
    End Sub

    Private Sub btnServiceCtrl_Click(sender As Object, e As RoutedEventArgs) Handles btnServiceCtrl.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, True, "Service Controller"))
    End Sub

    Private Sub btnEventVwr_Click(sender As Object, e As RoutedEventArgs) Handles btnEventVwr.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, True, "RealTime EventViewer"))
    End Sub

    Private Sub btnOwnerRpt_Click(sender As Object, e As RoutedEventArgs) Handles btnOwnerRpt.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, True, "Owner Reports"))
    End Sub

    Private Sub btnUsersRpt_Click(sender As Object, e As RoutedEventArgs) Handles btnUsersRpt.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, True, "Users Access Reports"))
    End Sub

    ''' <summary>
    ''' "Event Settings" is reported under the change-auditor flag, separate from the flagless
    ''' "ConfigurationSettings" task in the Auditor region.
    ''' </summary>
    Private Sub btnSettings_Click(sender As Object, e As RoutedEventArgs) Handles btnSettings.Click
        RaiseEvent OnButtonClick(Me, New MyControlEventArgs(False, False, True, "Event Settings"))
    End Sub

End Class
