' Declares the controls of a form with panels for picking a report, folders and accounts, and
' exposes properties that a caller sets before showing the form. Each property reads or writes one
' private field and nothing more, so the stored values matter only where the rest of the class
' reads those fields. Two form events share the IsInputAlreadyGiven flag on
' NtfsSecurityReports.ReportHelpers. Activation may set it to True when the form is on step 2 with
' an empty folder grid, and closing the form always sets it back to False, so the flag holds only
' for one opening of the form.
Imports Pelvera.Windows.Forms.Printing
Imports Pelvera.Windows.Application.UI
Imports Pelvera.Win32.NTFS
Imports PelveraWS = Pelvera.NTFSSuite.DomainScanner
Imports System.Drawing
Imports System.Windows.Forms
Imports Pelvera.Win32.Suite.Common
Imports System.DirectoryServices
Imports Pelvera.Win32.Suite
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmSVWizard
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "

    ''' <summary>
    ''' Declaring these with WithEvents lets any method of the class handle their events through a
    ''' Handles clause.
    ''' </summary>
    Friend WithEvents MainToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents SecondaryToolTip As System.Windows.Forms.ToolTip

    Public WithEvents img16by16 As System.Windows.Forms.ImageList
    Friend WithEvents ReportToolTip As System.Windows.Forms.ToolTip

    Public WithEvents fraReportSelection As System.Windows.Forms.Panel
    Friend WithEvents SelectionGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ReportNameTextBox As System.Windows.Forms.TextBox
    Public WithEvents tvwSecurityReport As System.Windows.Forms.TreeView
    Public WithEvents frFolders As System.Windows.Forms.Panel
    Friend WithEvents ShowAccessCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents chkIncludeMember As System.Windows.Forms.CheckBox
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Public WithEvents chkSelectAllFolders As System.Windows.Forms.CheckBox
    Friend WithEvents IncludeInheritedCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents IncludeDenyCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Public WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents ReportTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SelectAllButton As System.Windows.Forms.Button
    Public WithEvents chkIncludeSID As System.Windows.Forms.CheckBox
    Public WithEvents chkIncludeMembership As System.Windows.Forms.CheckBox
    Friend WithEvents AddServerButton As System.Windows.Forms.Button
    Public WithEvents cmdImportFolderUNCPathFromFile As System.Windows.Forms.Button
    Public WithEvents chkHideIdenticalPermissions As System.Windows.Forms.CheckBox
    Public WithEvents cmdEditFolderSettings As System.Windows.Forms.Button
    Public WithEvents txtFolderPath As System.Windows.Forms.TextBox
    Public WithEvents cmdAddFolder As System.Windows.Forms.Button
    Public WithEvents lvwFolders As System.Windows.Forms.ListView
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents frSelectAccounts As System.Windows.Forms.Panel
    Friend WithEvents AddAccountButton As System.Windows.Forms.Button
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents FolderLabel As System.Windows.Forms.Label
    Friend WithEvents DomainComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ClearSelectionButton As System.Windows.Forms.Button
    Friend WithEvents SelectButton As System.Windows.Forms.Button
    ''' <summary>
    ''' Shadows is needed because Form already has a Boolean HelpButton property. Through a
    ''' frmSVWizard reference, HelpButton means this button, while code holding a plain Form
    ''' reference still reaches the inherited property.
    ''' </summary>
    Friend Shadows WithEvents HelpButton As System.Windows.Forms.Button
    Friend WithEvents SearchTextBox As System.Windows.Forms.TextBox
    Friend WithEvents AccountsLabel As System.Windows.Forms.Label
    Public WithEvents cmdRemoveAccntFromList As System.Windows.Forms.Button
    Public WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Public WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents WarningPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents IconPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ButtonTableLayout As System.Windows.Forms.TableLayoutPanel
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents ScopeComboBox As System.Windows.Forms.ComboBox
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Friend WithEvents MainTableLayout As System.Windows.Forms.TableLayoutPanel
    Public WithEvents lvwAccountsList As System.Windows.Forms.ListView
    Friend WithEvents OutputFormatComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RunButton As System.Windows.Forms.Button
    Friend WithEvents CountLabel As System.Windows.Forms.Label
    Friend WithEvents FolderGridView As System.Windows.Forms.DataGridView
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Friend WithEvents AccountGridView As System.Windows.Forms.DataGridView
#End Region

    ''' <summary>
    ''' Stores the dictionary reference in _profileMap exactly as given, and the getter returns that
    ''' same instance, so later changes the caller makes to the dictionary are visible to the form.
    ''' </summary>
    Property SelectedDC As Dictionary(Of String, String)
        Set(ByVal value As Dictionary(Of String, String))
            _profileMap = value
        End Set
        Get
            Return _profileMap
        End Get
    End Property
    ''' <summary>
    ''' Same pattern as SelectedDC, backed by _shareMap.
    ''' </summary>
    Property SelectedWk As Dictionary(Of String, String)
        Set(ByVal value As Dictionary(Of String, String))
            _shareMap = value
        End Set
        Get
            Return _shareMap
        End Get
    End Property

    ''' <summary>
    ''' Write-only, so once the selection object is stored in _selectedReport it can be read back
    ''' only inside the class.
    ''' </summary>
    Public WriteOnly Property SVSelectionInfoObject As BuiltinReportSelectionInfo
        Set(value As BuiltinReportSelectionInfo)
            _selectedReport = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _isFiltering; CheckPendingInput does nothing unless this is True.
    ''' </summary>
    Property IsInputFromActionPane As Boolean
        Get
            Return _isFiltering
        End Get
        Set(value As Boolean)
            _isFiltering = value
        End Set
    End Property
    ''' <summary>
    ''' Any integer is stored unchanged in _folderLevel, with no range check here, so zero or
    ''' negative values pass through.
    ''' </summary>
    Property Subfolderlevel As Integer
        Get
            Return _folderLevel
        End Get
        Set(value As Integer)
            _folderLevel = value
        End Set
    End Property
    ''' <summary>
    ''' The string, Nothing included, is kept as given in _currentDescription.
    ''' </summary>
    Property IncludeSuffix As String
        Get
            Return _currentDescription
        End Get
        Set(value As String)
            _currentDescription = value
        End Set
    End Property
    ''' <summary>
    ''' This property and the next three each map to their own field (_isSorted, _isDirty,
    ''' _isCustomized, _isLoaded). Nothing here ties them together, so any combination of them can
    ''' be True at once.
    ''' </summary>
    Property IncludeonNlevel As Boolean
        Get
            Return _isSorted
        End Get
        Set(value As Boolean)
            _isSorted = value
        End Set
    End Property
    Property IncludeUptoNlevel As Boolean
        Get
            Return _isDirty
        End Get
        Set(value As Boolean)
            _isDirty = value
        End Set
    End Property
    Property IncludeafterNlevel As Boolean
        Get
            Return _isCustomized
        End Get
        Set(value As Boolean)
            _isCustomized = value
        End Set
    End Property
    Property IncludeLeafNodes As Boolean
        Get
            Return _isLoaded
        End Get
        Set(value As Boolean)
            _isLoaded = value
        End Set
    End Property

    ''' <summary>
    ''' Runs every time the form becomes the active window, which can happen many times per opening.
    ''' The nested checks set the flag only on step 2, only when the caller set
    ''' IsInputFromActionPane, and only while the folder grid is empty.
    ''' </summary>
    Private Sub CheckPendingInput(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = False Then
            If IsInputFromActionPane = True Then
                If Me.Visible = True Then
                    ' From here to the end of the handler, a runtime error moves execution to the
                    ' next statement instead of leaving the handler.
                    On Error Resume Next
                    If _currentStep = 2 Then
                        Dim oShare As Object
                        oShare = New Object
                        ' Rows.Count includes the new-row placeholder when the grid allows adding
                        ' rows, so zero means the grid shows no row at all.
                        If FolderGridView.Rows.Count = 0 Then
                            ' Once True, the first check of this handler skips every later
                            ' activation until the form closes.
                            NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the flag on close so that the next time the form is shown, the activation check can
    ''' set it again.
    ''' </summary>
    Private Sub ResetInputFlagOnClose(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = False
    End Sub
End Class
End Namespace
