' Main MDI window of the reports program. It arranges child windows, shows a progress grid and
' labels on the status strip, prints or previews the active child's grid through late-bound COM
' printer objects, and runs one-time startup work that checks module licences and disables or
' hides ribbon tabs. The data handler in GObj_DataHandler is state shared with the whole program;
' some dialogs receive it, and it is snapshotted and restored around them. The action pane slides
' open and shut on a timer, driven by the _autoHideEnabled2 and _isLoading flags, which the hover
' handler sets and the tick handler reads.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon.mGlob

Namespace NtfsSecurityReports
Partial Class MainForm
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Drives the slide animation of fraActionPane; each tick moves the width by 40 pixels, and
	''' OnActionPaneTick stops the timer once the pane is fully shut or open.
	''' </summary>
	Public WithEvents tmrAction As System.Windows.Forms.Timer
	Public WithEvents MnuPopupRefresh As System.Windows.Forms.ToolStripMenuItem
	''' <summary>
	''' Hidden when the action pane has slid fully shut and shown again when it has slid fully open.
	''' </summary>
	Private WithEvents Splitter1 As System.Windows.Forms.Splitter
	Public WithEvents fraActionPane As System.Windows.Forms.Panel
	Public WithEvents TvwActionStandard As System.Windows.Forms.TreeView

#Region "MDI Forms Code"
    ''' <summary>
    ''' Shows the filter dialog modally with this form as owner; the popup Filter menu reuses this
    ''' handler.
    ''' </summary>
    Public Sub MnuToolFilter_Click(eventSender As System.Object, eventArgs As System.EventArgs)
        Dim frmFilterCriteriaType As New FilterForm
        frmFilterCriteriaType.ShowDialog(Me)
        frmFilterCriteriaType = Nothing
    End Sub
    Public Sub MnuToolScanProfiles_Click(eventSender As System.Object, eventArgs As System.EventArgs)

    End Sub
    ''' <summary>
    ''' Takes a snapshot of the shared data handler with Copy before the schedule dialog runs and
    ''' hands the dialog the live handler. After the dialog closes, the snapshot is copied back, so
    ''' whatever the dialog changed in the shared handler is undone. The restore must come after
    ''' ShowDialog returns.
    ''' </summary>
    Private Sub ShowScheduleAndCopy()


        Dim D_Ahandler As Object = New NTFSAuditorManager.DataHandler
        D_Ahandler.Copy(GObj_DataHandler)

        frmScheduleTask.gScheduleDataHandler = GObj_DataHandler
        frmScheduleTask.ShowDialog()
        frmScheduleTask = Nothing

        GObj_DataHandler.Copy(D_Ahandler)
        D_Ahandler = Nothing

    End Sub

    ''' <summary>
    ''' Same snapshot-and-restore around the schedule dialog as ShowScheduleAndCopy, but with a
    ''' different DataHandler type and without setting the dialog's gScheduleDataHandler.
    ''' </summary>
    Private Sub ShowScheduleTaskAndCopy()


        Dim D_Ahandler As Object = New NTFSManagerAnalyser.DataHandler
        D_Ahandler.Copy(GObj_DataHandler)

        frmScheduleTask.ShowDialog()
        frmScheduleTask = Nothing

        GObj_DataHandler.Copy(D_Ahandler)
        D_Ahandler = Nothing

    End Sub

    Public Sub mnuviewtoolbar_Click(eventSender As System.Object, eventArgs As System.EventArgs)

    End Sub
    ''' <summary>
    ''' With no active child, the active-window count is reset to 0. Otherwise SetTreeVisible is
    ''' called with False and then True, so the active child's tree always ends up visible.
    ''' </summary>
    Public Sub mnuViewTree_Click(eventSender As System.Object, eventArgs As System.EventArgs)

        If ActiveMdiChild Is Nothing Then
            GI_ActiveWindows = 0
            Exit Sub
        End If

        SetTreeVisible(ActiveMdiChild, False)
        SetTreeVisible(ActiveMdiChild, True)
    End Sub

    ''' <summary>
    ''' The four Window menu handlers below pass the matching MdiLayout value to LayoutMdi for the
    ''' child windows.
    ''' </summary>
    Public Sub mnuWindowArrange_Click(eventSender As System.Object, eventArgs As System.EventArgs)
        LayoutMdi(MdiLayout.ArrangeIcons)
    End Sub
    Public Sub MnuWindowCascade_Click(eventSender As System.Object, eventArgs As System.EventArgs)
        LayoutMdi(MdiLayout.Cascade)

    End Sub
    Public Sub MnuWindowTileHoriz_Click(eventSender As System.Object, eventArgs As System.EventArgs)
        LayoutMdi(MdiLayout.TileHorizontal)
    End Sub
    Public Sub MnuWindowTileVert_Click(eventSender As System.Object, eventArgs As System.EventArgs)
        LayoutMdi(MdiLayout.TileVertical)
    End Sub

    ''' <summary>
    ''' Shared by the filterStatus and custom labels. The sender is converted implicitly to a
    ''' ToolStripStatusLabel, and the text is trimmed so padded label text still matches the case
    ''' strings.
    ''' </summary>
    Private Sub OnFilterStatusLabelClick(sender As System.Object, e As System.EventArgs) Handles filterStatus.Click, custom.Click

        Dim TmpSBR As System.Windows.Forms.ToolStripStatusLabel
        Dim TestStr As String

        TmpSBR = sender
        TestStr = Trim(TmpSBR.Text)
        Select Case TestStr
            Case "Filtered"

            Case "Customized"

        End Select
    End Sub



    ''' <summary>
    ''' The Tag object is compared with strings, so an item with no Tag matches no case.
    ''' </summary>
    Private Sub OnToolItemTagClick(sender As System.Object, e As System.EventArgs)

        Dim mnuTmp As System.Windows.Forms.ToolStripItem

        mnuTmp = sender

        Select Case mnuTmp.Tag
            Case "domains"

            Case "resources"

            Case "print"

            Case "help"

            Case "builtin"

        End Select
    End Sub


#End Region

#Region "Status Bar Code"

    ''' <summary>
    ''' fennodexProgBar is a DataGridView used as the progress display. It is placed 284 pixels in
    ''' from the right edge of the status strip; with a strip 1000 pixels wide, Left becomes 716. It
    ''' is brought to the front so it draws over the strip, and the strip is repainted at once.
    ''' </summary>
    Public Sub ShowPbar()

        Dim fennodexProgBarR As System.Windows.Forms.DataGridView

        fennodexProgBarR = fennodexProgBar

        ProgressLabel.Visible = True

        fennodexProgBarR.Left = SbrMain.Width - 284

        fennodexProgBarR.Visible = True
        msg.Visible = True

        fennodexProgBarR.BringToFront()
        SbrMain.Refresh()

        fennodexProgBarR = Nothing

    End Sub
    ''' <summary>
    ''' Clears the grid's columns and the message text, so the next ShowPbar does not show stale
    ''' progress or text.
    ''' </summary>
    Public Sub HidePbar()

        fennodexProgBar.ColumnCount = 0
        fennodexProgBar.Visible = False

        ProgressLabel.Visible = False

        msg.Text = ""
        msg.Visible = False

        SbrMain.Refresh()

    End Sub
    ''' <summary>
    ''' The warning label's visibility simply follows the flag; the argument is only read.
    ''' </summary>
    Public Sub SetCancelled(ByRef ABCancelledFlag As Boolean)
        WarningLabel.Visible = ABCancelledFlag
    End Sub

#End Region


#Region "Printing Code"

    Public Sub PreviewReport()
        ' A failure before the preview moves on to the next statement; a preview that fails shows
        ' the error message.
        On Error Resume Next

        Dim objPrinter As Object

        If ActiveMdiChild Is Nothing Then Exit Sub 'No Active Child, exit the Sub

        'Check if Machine has a printer attached
        If ISPrinterAvailable = 0 Then
            MsgBox("Unable to show preview as no printer is attached to this system.", vbExclamation, GStr_MsgCap)
            Exit Sub
        End If

        Windows.Forms.Cursor.Current = Cursors.Default

        ' The child's ResourceCategoryName is read late-bound. The "Resources" category gets the
        ' second printer class, and every other category gets the first.
        If CObj(ActiveMdiChild).ResourceCategoryName <> "Resources" Then
            objPrinter = CreateObject("ARKPreview.IARKPrinter")
        Else
            objPrinter = CreateObject("ARKPreview_MSH.IARKPrinter_MSH")
        End If

        objPrinter.ProductName = GStr_MsgCap
        objPrinter.EvalMsg = gStr_EvalMesg & " Please purchase the product to activate all features. Thank you for evaluating PelveraNTFSSecurityManagementSuite."
        objPrinter.Evalversion = False

        objPrinter.FixedColShade = True
        objPrinter.FixedRowShade = True

        objPrinter.Title1("Pelvera NTFS Security Management Suite", , , 14)

        ' And does not short-circuit, but ActiveMdiChild is already known to be set here. The
        ' domain or host is refreshed from the child's tree unless the resource is "Reports".
        If Not ActiveMdiChild Is Nothing And GObj_DataHandler.GStr_Resource <> "Reports" Then
            SetDomain_Host(CObj(ActiveMdiChild).tvwEnterprise, GObj_DataHandler.GStr_Resource)
        End If
        Dim strDomainOrServer As String
        ' A non-empty domain wins over the host. With domain "CORP" the header starts "Domain :
        ' CORP"; with an empty domain it uses "Server : " and the host name.
        If GObj_DataHandler.GStr_Domain <> "" Then
            strDomainOrServer = "Domain : " & GObj_DataHandler.GStr_Domain
        Else
            strDomainOrServer = "Server : " & GObj_DataHandler.GStr_Host
        End If

        strDomainOrServer = strDomainOrServer & "     Resource : " & GObj_DataHandler.DisplayTab
        objPrinter.Title2(strDomainOrServer, , , 10)
        objPrinter.Title3("Date: " & Today, 1, , 10)
        objPrinter.TitleSeprator = True

        ' The printer renders this grid of the active child.
        objPrinter.SourceGrid = CObj(ActiveMdiChild).Grd1
        Windows.Forms.Cursor.Current = Cursors.Default

        ' From here on, an error jumps to PreviewErr instead of being skipped, so only a failing
        ' ShowPreview reaches the message box.
        On Error GoTo PreviewErr
        objPrinter.ShowPreview()

        objPrinter = Nothing
        Exit Sub

PreviewErr:
        Windows.Forms.Cursor.Current = Cursors.Default
        MsgBox(Err.Description, vbExclamation, GStr_MsgCap)
    End Sub

    ''' <summary>
    ''' Follows the same steps as PreviewReport, but ends in PrintReport on the printer object and
    ''' does not reset the cursor.
    ''' </summary>
    Public Sub PrintReport()
        On Error Resume Next

        Dim objPrinter As Object
        Dim strDomainOrServer As String

        If ActiveMdiChild Is Nothing Then Exit Sub 'No Active Child, exit the Sub

        'Check if Machine has a printer attached
        If ISPrinterAvailable = 0 Then
            MsgBox("Unable to print as no printer is attached to this system.", vbExclamation, GStr_MsgCap)
            Exit Sub
        End If

        ' Under Resume Next, an error raised during the printer check would be skipped; this line
        ' stops the print in that case.
        If Err().Number Then Exit Sub

        If CObj(ActiveMdiChild).ResourceCategoryName <> "Resources" Then
            objPrinter = CreateObject("ARKPreview.IARKPrinter")
        Else
            objPrinter = CreateObject("ARKPreview_MSH.IARKPrinter_MSH")
        End If

        objPrinter.ProductName = GStr_MsgCap
        objPrinter.EvalMsg = gStr_EvalMesg & " Please purchase the product to activate all features. Thank you for evaluating PelveraNTFSSecurityManagementSuite."
        objPrinter.Evalversion = False

        objPrinter.FixedColShade = True
        objPrinter.FixedRowShade = True

        ' The title is padded with one space on each side.
        objPrinter.Title1(Space(1) & "PelveraNTFSSecurityManagementSuite" & Space(1), , , 14)

        If Not ActiveMdiChild Is Nothing And GObj_DataHandler.GStr_Resource <> "Reports" Then
            SetDomain_Host(CObj(ActiveMdiChild).tvwEnterprise, GObj_DataHandler.GStr_Resource)
        End If

        If GObj_DataHandler.GStr_Domain <> "" Then
            strDomainOrServer = "Domain : " & GObj_DataHandler.GStr_Domain
        Else
            strDomainOrServer = "Server : " & GObj_DataHandler.GStr_Host
        End If

        strDomainOrServer = strDomainOrServer & "     Resource : " & GObj_DataHandler.DisplayTab
        objPrinter.Title2(strDomainOrServer, , , 10)

        objPrinter.Title3("Date: " & Today, 1, , 10)
        objPrinter.TitleSeprator = True
        objPrinter.SourceGrid = CObj(ActiveMdiChild).Grd1

        ' Only a failure of the print call itself shows the error description.
        On Error GoTo PrintErr
        objPrinter.PrintReport()

        objPrinter = Nothing
        Exit Sub

PrintErr:
        MsgBox(Err.Description, vbExclamation, GStr_MsgCap)
    End Sub

#End Region


    Public Sub ActivateMDIForm()
        'this routine is created to simulate the Activate Event for MDI forms as it is not being fired when MDI App is started.

        Dim blnShowAbtBox As Boolean
        ' EvaluateModuleLicenses sets these three variables, and the code below reads them as its
        ' outcome.
        Dim blnSetFocus As Boolean
        Dim ButtonPressed As NTFSSecurityManagementSuiteCommon.mVariables.DialogButtonStyleEnum


        ' The status update runs on every call that has an active child, before the one-time guard
        ' below.
        If Not ActiveMdiChild Is Nothing Then
            ReportHelpers.SetStatus()
        End If

        If _actionPaneVisible = True Then
            Exit Sub
        End If
        ' The flag makes everything below run only on the first call, while SetStatus above
        ' still runs on every call.
        _actionPaneVisible = True

        EvaluateModuleLicenses(ButtonPressed, blnShowAbtBox, blnSetFocus)

        If blnShowAbtBox = True Then
            ' The button style must be set before the About dialog is shown so the dialog uses it.
            AboutForm.DialogButtonStyle = ButtonPressed
            ShowAboutDialog(Me, My.Resources.ntfs_audit_021, True)

            ' Reinitialises once after a path change and clears the flag so this does not repeat.
            If blnIsPathChanged = True Then
                InitializeForAppChanges()
                blnIsPathChanged = False
            End If

            ' Each row of the Modules list gives a module name in Text and a version in
            ' SubItems(1). Together they form the ribbon tab key; name "Auditor" with version
            ' "2.0" gives "Auditor v2.0". When DisplayModules is 0 the tab is disabled, otherwise
            ' it is hidden, and an expired evaluation passes True.
            For Each AMod As ListViewItem In Modules.Items
                CheckEval(False, AMod.Text, AMod.SubItems(1).Text)
                If ADConnectionManager.DisplayModules = 0 Then
                    If gblnEvalExpired Or IsNothing(Trim(gstrLicenseType)) Then
                        wpfAddressCtrl.DisableRibbonTab(AMod.Text + " v" + AMod.SubItems(1).Text, True)
                    Else
                        wpfAddressCtrl.DisableRibbonTab(AMod.Text + " v" + AMod.SubItems(1).Text, False)
                    End If
                Else
                    If gblnEvalExpired Or IsNothing(Trim(gstrLicenseType)) Then
                        wpfAddressCtrl.HideRibbonTab(AMod.Text + " v" + AMod.SubItems(1).Text, True)
                    Else
                        wpfAddressCtrl.HideRibbonTab(AMod.Text + " v" + AMod.SubItems(1).Text, False)
                    End If
                End If


            Next
        End If


        ' The licences are evaluated a second time whether or not the About dialog appeared, and a
        ' True blnSetFocus closes the main form.
        EvaluateModuleLicenses(ButtonPressed, blnShowAbtBox, blnSetFocus)
        If blnSetFocus = True Then Me.Close()

        wpfAddressCtrl.Focus()


    End Sub
    ''' <summary>
    ''' Forwards the popup Refresh to the report refresh handler, passing the popup item as sender.
    ''' </summary>
    Private Sub ForwardToReportRefresh(sender As System.Object, e As System.EventArgs) Handles MnuPopupRefresh.Click
        MnuReportRefresh_Click(MnuPopupRefresh, New System.EventArgs())
    End Sub


    Public Sub MnuPopupCustomize_Click(eventSender As Object, eventArgs As EventArgs) Handles MnuPopupCustomize.Click

    End Sub

    Public Sub MnuPopupExport_Click(eventSender As Object, eventArgs As EventArgs) Handles MnuPopupExport.Click
        Export()
    End Sub

    Public Sub MnuPopupFilter_Click(eventSender As Object, eventArgs As EventArgs) Handles MnuPopupFilter.Click
        MnuToolFilter_Click(eventSender, eventArgs)
    End Sub

    ''' <summary>
    ''' The popup Power Export opens the schedule dialog through the snapshot-and-restore path.
    ''' </summary>
    Public Sub MnuPopupPowerExport_Click(eventSender As Object, eventArgs As EventArgs) Handles MnuPopupPowerExport.Click
        ShowScheduleAndCopy()
    End Sub

    Public Sub MnuPopupPreview_Click(eventSender As Object, eventArgs As EventArgs)

    End Sub

    ''' <summary>
    ''' Works only while auto-hide is on. When _isLoading is False the pane shrinks by 40 per tick
    ''' until its width is no longer positive, then the splitter hides. When it is True the pane
    ''' grows by 40 while its width is under 243; starting from 0 it steps 40, 80 … 240, 280 before
    ''' the timer stops and the splitter shows.
    ''' </summary>
    Private Sub OnActionPaneTick(sender As System.Object, e As System.EventArgs) Handles tmrAction.Tick

        If _autoHideEnabled2 = True Then

            If _isLoading = False Then
                If fraActionPane.Width > 0 Then
                    fraActionPane.Width = fraActionPane.Width - 40
                Else
                    tmrAction.Stop()
                    Splitter1.Visible = False

                End If

            Else
                If fraActionPane.Width < 243 Then
                    fraActionPane.Width = fraActionPane.Width + 40
                Else
                    tmrAction.Stop()
                    Splitter1.Visible = True
                End If

            End If

        End If

    End Sub

    Private Sub OnActionPaneEnter(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub OnActionPaneExit(sender As System.Object, e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' The reports (action) pane opens from the status bar's Show Reports Pane button and the Reports
    ''' button of its tool strip, and closes from its close button and context menu.
    ''' </summary>
    Private Sub ShowActionPane(sender As System.Object, e As System.EventArgs) Handles btnShowReportsPane.Click, tlpShowActionFrame.Click
        fraActionPane.Visible = True
    End Sub

    Private Sub HideActionPane(sender As System.Object, e As System.EventArgs) Handles pbClose.Click, cmnuActionClose.Click
        fraActionPane.Visible = False
    End Sub

    ''' <summary>
    ''' Toggles auto-hide, swaps the button image using pbHideON or pbHideOFF, and shows tbAction
    ''' only while auto-hide is on. The new mode is then saved through SetAutoHideModeSetting.
    ''' </summary>
    Private Sub picExplorerBarTB_Click(sender As System.Object, e As System.EventArgs) Handles pbAutoHide.Click, cmnuActionAutoHide.Click

        If _autoHideEnabled2 = True Then
            _autoHideEnabled2 = False
            pbAutoHide.Image = pbHideON.Image
            tbAction.Visible = False
        Else
            _autoHideEnabled2 = True
            tbAction.Visible = True
            pbAutoHide.Image = pbHideOFF.Image
        End If


        SetAutoHideModeSetting(_autoHideEnabled2)

    End Sub

    ''' <summary>
    ''' MouseEnter and MouseLeave share this handler, so each event flips _isLoading and restarts
    ''' the timer. The slide direction therefore depends on enter and leave events strictly
    ''' alternating.
    ''' </summary>
    Private Sub OnPaneHoverChanged(sender As System.Object, e As System.EventArgs) Handles fraActionPane.MouseEnter, fraActionPane.MouseLeave
        If _autoHideEnabled2 = True Then
            If _isLoading = True Then
                _isLoading = False
                tmrAction.Start()
            Else
                _isLoading = True
                tmrAction.Start()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A double-click runs the execute handler with cmnuActionOpen as sender, but only when a node
    ''' is selected.
    ''' </summary>
    Private Sub OnTreeNodeActivated(sender As System.Object, e As System.EventArgs) Handles TvwActionStandard.DoubleClick

        If Not TvwActionStandard.SelectedNode Is Nothing Then
            mnuActionExecute_Click(cmnuActionOpen, New System.EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' KeyData must equal Enter exactly, so Enter with a modifier key is ignored. A single left
    ''' click on the selected node at (0, 0) is built so that Enter takes the same path as a mouse
    ''' click.
    ''' </summary>
    Private Sub OnTreeKeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles TvwActionStandard.KeyDown


        If e.KeyData = Windows.Forms.Keys.Enter Then
            OnTreeNodeClicked(sender, New TreeNodeMouseClickEventArgs(TvwActionStandard.SelectedNode, Windows.Forms.MouseButtons.Left, 1, 0, 0))
        End If
    End Sub

    Private Sub OnTreeNodeClicked(sender As System.Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TvwActionStandard.NodeMouseClick

    End Sub

End Class
End Namespace
