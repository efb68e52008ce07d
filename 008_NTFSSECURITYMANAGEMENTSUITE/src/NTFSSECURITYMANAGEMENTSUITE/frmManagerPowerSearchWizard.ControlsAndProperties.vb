' Declares the controls of a multi-step search wizard form, the properties a caller fills before
' showing it, and two handlers that tie the form's lifetime to the shared flag
' NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven. Callers must assign BRSelectionInfoObject
' before the form is first activated, because the Activated handler reads ReportKey from the
' stored selection. On activation, the flag is set to True only for the matching report, before a
' search is loaded, while the form is visible on step 1 with an empty results grid. Closing the
' form always sets the flag back to False.
Imports Pelvera.Windows.Management.Security
Imports Pelvera.Windows.Application.UI
Imports NTFSMANAGERANALYSER
Imports NTFSMANAGERCOLLECTOR
Imports Pelvera.Common.Logger
Imports Pelvera.DirectoryServices
Imports VYAPINREPORTAPP

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents on each control field lets handlers in this class attach through Handles clauses,
    ''' and Friend or Public access lets code outside the form reach the controls directly.
    ''' </summary>
    Friend WithEvents PictureBoxWarning As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBoxInfo As System.Windows.Forms.PictureBox
    Friend WithEvents WarningLabel As System.Windows.Forms.Label
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Public WithEvents pnlFolders As System.Windows.Forms.Panel
    Public WithEvents cmdImportFolderUNCPathFromFile As System.Windows.Forms.Button
    Public WithEvents chkHideIdenticalPermissions As System.Windows.Forms.CheckBox
    Public WithEvents chkSelectAllFolders As System.Windows.Forms.CheckBox
    Public WithEvents cmdEditFolderSettings As System.Windows.Forms.Button
    Public WithEvents txtFolderPath As System.Windows.Forms.TextBox
    Public WithEvents cmdAddFolder As System.Windows.Forms.Button
    Public WithEvents lvwFolders As System.Windows.Forms.ListView
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Friend WithEvents AddServerButton As System.Windows.Forms.Button
    Friend WithEvents ToolTipHelp As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTipPrimary As System.Windows.Forms.ToolTip
    Friend WithEvents ShowAdvancedCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AdvancedPanel As System.Windows.Forms.Panel
    Friend WithEvents PermissionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents IncludeInheritedCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents IncludeSystemCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ReadOnlyCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DenyPermissionsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ListAllCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SearchOptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents SearchStartTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SearchEndTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SearchStartLabel As System.Windows.Forms.Label
    Friend WithEvents SearchEndLabel As System.Windows.Forms.Label
    Friend WithEvents SearchLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PermissionsTreeView As System.Windows.Forms.TreeView

    Public WithEvents pnlAccountsSelection As System.Windows.Forms.Panel
    Friend WithEvents DomainComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RemoveAccountButton As System.Windows.Forms.Button
    Friend WithEvents AddAccountButton As System.Windows.Forms.Button
    Friend WithEvents RemoveSelectedButton As System.Windows.Forms.Button
    Friend WithEvents AccountSearchTextBox As System.Windows.Forms.TextBox
    Public WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Public WithEvents ListView3 As System.Windows.Forms.ListView
    Public WithEvents Label4 As System.Windows.Forms.Label

    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents SearchButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents FolderTreeView As System.Windows.Forms.TreeView
    Friend WithEvents ScopeAllRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ScopeFolderRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ScopeNoneRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ScopeCustomRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ScopeDefaultRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents ScopeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents PreviousButton As System.Windows.Forms.Button
    Friend WithEvents HelpButton As System.Windows.Forms.Button
    Friend WithEvents ValidateButton As System.Windows.Forms.Button
    Friend WithEvents InstructionLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
    Friend WithEvents ToolTipNotes As System.Windows.Forms.ToolTip
    Friend WithEvents ExportButton As System.Windows.Forms.Button
    Public WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ReportTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ImportButton As System.Windows.Forms.Button
    Friend WithEvents ResultsLabel As System.Windows.Forms.Label
    Friend WithEvents ResultsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ResultCountLabel As System.Windows.Forms.Label
    Friend WithEvents SummaryGrid As System.Windows.Forms.DataGridView

    Public Property DCOption As Integer
    ''' <summary>
    ''' Auto-properties declared with New start as empty collections, so callers can add entries
    ''' without a null check; SelectedServerUserEnumMode has no initializer and stays Nothing until
    ''' it is assigned.
    ''' </summary>
    Public Property SelectedDC As New Dictionary(Of String, String)
    Public Property SelectedWk As New Dictionary(Of String, String)

    Public Property SelectedServerUserEnumMode As Dictionary(Of Integer, String)
    Public Property SelectedUserEnumMode As New Dictionary(Of Integer, String)

    Public Property IsUser As Boolean
    Public Property IsLocalGroup As Boolean
    Public Property IsGlobalGroup As Boolean
    Public Property BasicPermissions As New List(Of String)
    Public Property CommonPermissions As New List(Of String)
    Public Property AdvancedPermissions As New List(Of String)

    Public Property SearchReportName As String


    Public Property IsSearchLoaded As Boolean

    Public Property TempReportName As String


    ''' <summary>
    ''' Write-only: the value goes into _reportSelection, which UpdateInputAlreadyGiven reads on
    ''' every activation, so it must be set before the form is shown.
    ''' </summary>
    Public WriteOnly Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
        Set(value As BuiltinReportSelectionInfo)
            _reportSelection = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes _isAllDomains; in the getter, assigning to the property name sets the value
    ''' that is returned.
    ''' </summary>
    Public Property IsInputFromActionPane As Boolean
        Get
            IsInputFromActionPane = _isAllDomains
        End Get
        Set(value As Boolean)
            _isAllDomains = value
        End Set
    End Property
    ''' <summary>
    ''' Typed Object but stored through CBool, so for example 1 or "True" becomes True and 0 becomes
    ''' False, while a value CBool cannot convert throws InvalidCastException; the getter returns
    ''' the stored Boolean boxed as Object.
    ''' </summary>
    Public Property IsInputFromProgram As Object
        Get
            Return _isSearchRunning
        End Get
        Set(value As Object)
            _isSearchRunning = CBool(value)
        End Set
    End Property


    ''' <summary>
    ''' Both lists start empty, so callers can append search start and end strings straight away.
    ''' </summary>
    Public Property SearchStartStringlist As New List(Of String)
    Public Property SearchEndStringlist As New List(Of String)


    ''' <summary>
    ''' Activated fires each time the form regains focus, not only on first display, so these checks
    ''' run again after every switch back to the window.
    ''' </summary>
    Private Sub UpdateInputAlreadyGiven(sender As Object, e As System.EventArgs) Handles Me.Activated
        ' VB's And does not short-circuit, so ReportKey is read even when IsSearchLoaded is True,
        ' and this line runs before On Error Resume Next takes effect.
        If _reportSelection.ReportKey = REPORT_ID And IsSearchLoaded = False Then

            ' Once an earlier activation has set the shared flag, later activations skip the rest
            ' of the checks until FormClosed clears it.
            If NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = False Then


                If Me.Visible = True Then

                    ' From here to the end of the method, a runtime error does not propagate;
                    ' execution resumes at the next statement.
                    On Error Resume Next
                    If _currentStep = 1 Then


                        ' Example: on the first display, at step 1 with zero rows in ResultsGrid,
                        ' the flag becomes True; after a search fills the grid, the count is no
                        ' longer zero and the flag is left unchanged.
                        If ResultsGrid.Rows.Count = 0 Then
                            NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = True
                        End If

                    End If


                End If


            End If
        End If

    End Sub

    ''' <summary>
    ''' The flag lives on ReportHelpers rather than on this form, so clearing it on close lets the
    ''' next opening of the wizard run the activation check again from the start.
    ''' </summary>
    Private Sub ResetInputAlreadyGiven(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = False
    End Sub

End Class
End Namespace
