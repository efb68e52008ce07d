' Holds the wizard form's control fields and the state properties its callers set, and moves the
' user through a five-step tab control. Each tab's Text holds its step number as a string.
' Navigation reads that text to decide whether a move is allowed and which zero-based tab index to
' select. The Finish button doubles as Next, and its caption decides whether a click advances a
' page or runs the save or report step. Cancel and Finish both use the object assigned through
' ManagerSelectionInfoObject, so the caller must set it before the form is used.
Imports NTFSSecurityManagementSuiteCommon.mGlob

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmRevokeCAP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shadows hides the inherited Boolean Form.HelpButton property, so inside this class the name
    ''' refers to this Button.
    ''' </summary>
    Friend Shadows WithEvents HelpButton As System.Windows.Forms.Button
    Friend WithEvents BackButton As System.Windows.Forms.Button
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' Shadows hides the inherited Form.CancelButton property, so this name means the Button whose
    ''' Click runs OnCancelClicked, not the form's Escape-key setting.
    ''' </summary>
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents ViewButton As System.Windows.Forms.Button
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents SearchTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DomainComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents FinishButton As System.Windows.Forms.Button
    Friend WithEvents WizardTabs As System.Windows.Forms.TabControl
    Friend WithEvents IntroTabPage As System.Windows.Forms.TabPage
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents ResultListView As System.Windows.Forms.ListView
    Friend WithEvents ResultColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents ReportTabPage As System.Windows.Forms.TabPage
    Friend WithEvents ScopeTabPage As System.Windows.Forms.TabPage
    Friend WithEvents ScopeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ReportNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ReportNameLabel As System.Windows.Forms.Label
    Friend WithEvents ScopeLabel As System.Windows.Forms.Label
    Friend WithEvents ConfirmTabPage As System.Windows.Forms.TabPage
    Friend WithEvents ModeRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ManualRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents StepTabs As System.Windows.Forms.TabControl
    Friend WithEvents SummaryTabPage As System.Windows.Forms.TabPage
    Private WithEvents lblDescrip As System.Windows.Forms.Label
    Private WithEvents lblStep As System.Windows.Forms.Label
    Friend WithEvents HelpLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents ReportComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents FolderTreeView As System.Windows.Forms.TreeView
    Friend WithEvents SelectionLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents FooterLabel As System.Windows.Forms.Label
    Friend WithEvents PreviewListView As System.Windows.Forms.ListView
    Friend WithEvents NameColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents TypeColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents AccessColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents ResultsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents DescriptionTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents CountLabel As System.Windows.Forms.Label
    Friend WithEvents PathColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents ConfirmCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DividerShapeContainer As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents HeaderRectangle As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents SubtitleLabel As System.Windows.Forms.Label
    Friend WithEvents DividerLine As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents PrintButton As System.Windows.Forms.Button
    Friend WithEvents BackToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents NextToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents FinishToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents CommentTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents IncludeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SelectAllButton As System.Windows.Forms.Button
    Friend WithEvents EditButton As System.Windows.Forms.Button
    Friend WithEvents CopyButton As System.Windows.Forms.Button
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents PermissionGrid As System.Windows.Forms.DataGridView
    Friend WithEvents EmptyLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' Typed as a workflow InArgument rather than a plain String, so its value is read through that
    ''' argument object.
    ''' </summary>
    Public Property CentralAccessPolicy As System.Activities.InArgument(Of String)
    ''' <summary>
    ''' Declared WithEvents so handlers in the class can attach to the progress dialog's events with
    ''' Handles clauses.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As NtfsSecurityReports.ProgressDialogController

    Public Property AssignedDomainController() As String
        Get
            ' Passes the _DomainController field through unchecked, so an empty or null value is
            ' accepted.
            Return _DomainController
        End Get
        Set(ByVal value As String)
            _DomainController = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the Managers Selection Info
    ''' </summary>
    ''' <value>NTFSSecurityManagementSuiteCommon.PermissionManagerinfo</value>
    Public WriteOnly Property ManagerSelectionInfoObject() As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
        Set(ByVal objInfo As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo)
            ' Stores the caller's object in PermissionInfo, which OnCancelClicked and
            ' OnFinishClicked dereference, so it must be set before either button is clicked.
            PermissionInfo = objInfo
        End Set
    End Property

    Public Property IsInputFromActionPane() As Boolean
        ''Sets whether the input is from ACtion pane or taskview
        Get
            ' Backed by _isInitialized, so this property shares state with any other code in the
            ' class that uses that field.
            Return _isInitialized
        End Get
        Set(ByVal value As Boolean)
            _isInitialized = value
        End Set
    End Property

    Public Property TempReportName() As String
        ''Gets or sets the temp Report name
        Get
            Return _currentFolder
        End Get
        Set(ByVal value As String)
            _currentFolder = value
        End Set
    End Property

    Public Property IsSearchLoaded() As Boolean
        Get
            ' Backed by _isExporting; OnFinishClicked reads this property to choose the branch
            ' that saves an already loaded search.
            Return _isExporting
        End Get
        Set(ByVal value As Boolean)
            _isExporting = value
        End Set
    End Property

    Public Property SearchReportName() As String
        Get
            Return _selectedCap
        End Get
        Set(ByVal value As String)
            _selectedCap = value
        End Set
    End Property

    ''' <summary>
    ''' Declared without As, so the property is of type Object and stores any value unconverted in
    ''' _hasChanges.
    ''' </summary>
    Public Property IsInputFromProgram()
        ''Sets whether the input is from Program
        Get
            Return _hasChanges
        End Get
        Set(ByVal value)
            _hasChanges = value
        End Set
    End Property

    ''' <summary>
    ''' Checks whether moving back is allowed
    ''' </summary>
    ''' <returns>True if yes.. False if no..</returns>
    ''' <remarks></remarks>
    Function cangoback() As Boolean
        ''If its first page, cannot go back
        If (Me.WizardTabs.SelectedTab.Text = "1") Then
            Return False
        Else
            Return True
        End If
    End Function

    Function cangofront() As Boolean
        ''If it is last page.. then cant
        If (Me.WizardTabs.SelectedTab.Text = "5") Then
            Return False
        Else
            Return True
        End If
    End Function

    Function gofront() As Boolean
        ''Moves to the next tab page
        If (cangofront() = True) Then 'go to next tab
            ' CInt throws if the current tab's Text is not numeric, and the exception reaches the
            ' caller, such as OnFinishClicked's Catch.
            Dim currentStep As Integer = CInt(Me.WizardTabs.SelectedTab.Text)
            ' In manual mode step 3 is skipped: from step 2, index 2+2-1 = 3 selects the tab
            ' captioned "4" instead of "3".
            If (currentStep = "2" And ManualRadioButton.Checked = True) Then
                Me.WizardTabs.SelectTab(currentStep + 2 - 1)
            Else
                ' SelectTab is zero-based while steps are one-based, so step n+1 is at index n;
                ' from step 3 this selects index 3, captioned "4".
                Me.WizardTabs.SelectTab(currentStep + 1 - 1)
            End If
        End If

    End Function

    Function goback() As Boolean
        ''Moves to the previous tab page
        If (cangoback() = True) Then
            Dim currentStep As Integer = CInt(Me.WizardTabs.SelectedTab.Text)
            ' Mirrors the skip in gofront: in manual mode, going back from step 4 selects index
            ' 4-2-1 = 1, the tab captioned "2", so step 3 is passed over in both directions.
            If (currentStep = "4" And ManualRadioButton.Checked = True) Then
                Me.WizardTabs.SelectTab(currentStep - 2 - 1)
            Else
                ' From step n the previous step sits at index n-2; for example, from step 3 this
                ' selects index 1.
                Me.WizardTabs.SelectTab(currentStep - 1 - 1)
            End If
        End If

    End Function


    Private Sub OnBackClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackButton.Click
        goback()
        ' Any backward move leaves the last page, so the dual-purpose button goes back to its Next
        ' caption, with the ampersand marking N as the access key.
        Me.FinishButton.Text = "&Next"
    End Sub

    Private Sub OnCancelClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        ' Flags the shared selection object so the code that opened this wizard can tell it was
        ' dismissed rather than completed.
        PermissionInfo.IsDialogCancelled = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Based on finish button, this method performes save/create new and searching function processes.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnFinishClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FinishButton.Click

        Dim mstrsearchname As String
        Try
            ' Trimmed so a name made only of spaces counts as empty and takes the unsaved-search
            ' path below.
            mstrsearchname = ReportNameTextBox.Text.Trim()

            ' An exact match on the caption "&Finish" separates finishing from advancing; any
            ' other caption falls through to gofront.
            If (Me.FinishButton.Text = "&Finish" And Me.IsSearchLoaded) Then
                Cursor.Current = Cursors.WaitCursor
                ' Disabled before the long-running work so a second click cannot start it twice;
                ' only the Catch block re-enables it, so after success it stays disabled.
                FinishButton.Enabled = False
                Call SaveSearch(False, mstrsearchname)
                ' Set only after SaveSearch returns, so if SaveSearch throws, the flag is left
                ' unchanged and the Catch block takes over.
                _searchInfo.IsSearchReport = True
                Exit Sub
            Else
                If Me.FinishButton.Text = "&Finish" Then
                    If String.IsNullOrEmpty(mstrsearchname) Then
                        Cursor.Current = Cursors.WaitCursor
                        ' With no name given, the report runs under this placeholder label instead
                        ' of being saved as a named search.
                        mstrsearchname = "<New search(unsaved)>"
                        FinishButton.Enabled = False

                        ' Builds the report from the grid and report combo box contents, using the
                        ' shared report identifier constant.
                        PrepareFolderPermissionsReport(NtfsSecurityReports.ReportHelpers.REPORT_ID, PermissionGrid, ReportComboBox, mstrsearchname)
                    Else
                        Cursor.Current = Cursors.WaitCursor
                        FinishButton.Enabled = False
                        Call SaveSearch(False, mstrsearchname)
                    End If

                    If PermissionInfo.ReportKey <> "" Then
                        ' Removes every "Report" substring from the key, so a key of "Report7"
                        ' leaves "7" for _stepIndex.
                        _stepIndex = Replace(PermissionInfo.ReportKey, "Report", "")
                    End If

                    ' The wait cursor stays in place after a successful finish; only the error
                    ' path restores the default cursor.
                    Cursor.Current = Cursors.WaitCursor
                Else
                    gofront()
                End If
            End If
        Catch ex As Exception
            ' Inside a Catch block Err is filled from the caught exception, so the log records the
            ' same failure the message box shows.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokeCAPWizard", "save search")
            Cursor.Current = Cursors.Default
            ' Restores the button so the user can retry after the error is shown.
            FinishButton.Enabled = True
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
End Namespace
