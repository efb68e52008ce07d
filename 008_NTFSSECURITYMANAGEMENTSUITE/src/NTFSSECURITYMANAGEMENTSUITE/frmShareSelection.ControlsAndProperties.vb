' Declares the share selection form's control fields and its public properties as one part of the
' partial frmShareSelection class. Every control is held in a WithEvents field, so any handler in
' the class that names it with a Handles clause follows whichever instance the field holds. The
' properties let code outside the form set and read connection, profile, share and status data.
' Several of them simply pass through to private fields rather than storing values of their own,
' so the field and the property always show the same value.
Imports System.Data.OleDb
Imports System.Threading.Thread
Imports System.Threading
Imports Pelvera.NTFSSuite.DomainScanner
Imports NTFSSECURITYMANAGEMENTSUITE.clsXmlLoader
Imports System.Drawing.Drawing2D
Imports System.ServiceModel.Description


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmShareSelection
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents binds handlers declared with Handles to the object now in the field; assigning a
    ''' new control rebinds them, and assigning Nothing drops them.
    ''' </summary>
    Friend WithEvents UpdateTimer As System.Windows.Forms.Timer
    Friend WithEvents InfoToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents PollTimer As System.Windows.Forms.Timer
    Friend WithEvents IconList As System.Windows.Forms.ImageList
    Friend WithEvents SharesGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents OptionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ConfirmButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents ShareListPanel As System.Windows.Forms.Panel
    Friend WithEvents OptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents AllSharesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SharedFolderTree As System.Windows.Forms.TreeView
    Friend WithEvents SpecificSharesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DomainPanel As System.Windows.Forms.Panel
    Friend WithEvents DomainComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DomainLabel As System.Windows.Forms.Label
    Friend WithEvents ServerComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents IncludeHiddenCheck As System.Windows.Forms.CheckBox
    Friend WithEvents PathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PathLabel As System.Windows.Forms.Label
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents ResultTree As System.Windows.Forms.TreeView
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ButtonPanel As System.Windows.Forms.Panel
    Friend WithEvents ShareGrid As System.Windows.Forms.DataGridView
    Friend WithEvents GridLabel As System.Windows.Forms.Label
    Friend WithEvents HelpButton As System.Windows.Forms.Button
    Friend WithEvents SearchLabel As System.Windows.Forms.Label
    Friend WithEvents SearchTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SearchPanel As System.Windows.Forms.Panel
    Friend WithEvents FavoritesTree As System.Windows.Forms.TreeView
    Friend WithEvents FooterLabel As System.Windows.Forms.Label
    Friend WithEvents FooterPanel As System.Windows.Forms.Panel
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents DetailsButton As System.Windows.Forms.Button
    Friend WithEvents ExportButton As System.Windows.Forms.Button
    Friend WithEvents LocalOnlyRadio As System.Windows.Forms.RadioButton
    Friend WithEvents RemoteOnlyRadio As System.Windows.Forms.RadioButton
    Friend WithEvents RecursiveCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ShowSystemCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ReadOnlyCheck As System.Windows.Forms.CheckBox
    Friend WithEvents PermissionTree As System.Windows.Forms.TreeView
    Friend WithEvents ActionPanel As System.Windows.Forms.Panel
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents BackButton As System.Windows.Forms.Button
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents ProgressPanel As System.Windows.Forms.Panel
    Friend WithEvents StopButton As System.Windows.Forms.Button
    Friend WithEvents PauseButton As System.Windows.Forms.Button
    Friend WithEvents RetryButton As System.Windows.Forms.Button
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ErrorLabel As System.Windows.Forms.Label
    Friend WithEvents FilterGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ScopeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents CountLabel As System.Windows.Forms.Label
    Friend WithEvents ActionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents TotalLabel As System.Windows.Forms.Label
    Friend WithEvents AdvancedGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SummaryGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ScanButton As System.Windows.Forms.Button
    ''' <summary>
    ''' Unlike the other controls, the toolbar is Public, so code outside this assembly can reach it
    ''' and its items directly.
    ''' </summary>
    Public WithEvents tbrTools As System.Windows.Forms.ToolStrip
    Friend WithEvents ReportToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolIconList As System.Windows.Forms.ImageList

    ''' <summary>
    ''' Private WithEvents, so handlers in this class for the controller's events attach to
    ''' whichever controller is assigned here and detach when it is replaced.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As NtfsSecurityReports.ProgressDialogController

    ''' <summary>
    ''' Auto-implemented, so it reads False until something sets it.
    ''' </summary>
    Public Property IsSharePath As Boolean

    ''' <summary>
    ''' Get and Set read and write objconnect directly with no validation, so Nothing is accepted
    ''' and returned as is.
    ''' </summary>
    Public Property ConnectInfo As ConnectionSelInfo
        Get
            Return objconnect
        End Get
        Set(value As ConnectionSelInfo)
            objconnect = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored List reference itself, so a caller that adds or removes items changes the
    ''' form's own list. Assigning replaces the reference rather than merging items into it.
    ''' </summary>
    Public Property SelectedShares As List(Of HostShareInfo)
        Get
            Return lstSelectedShares
        End Get
        Set(value As List(Of HostShareInfo))
            lstSelectedShares = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _isAdding, so any write to that field changes what this property reports, and
    ''' setting the property overwrites that field.
    ''' </summary>
    Public Property IsErrorFreeStatus As Boolean
        Get
            Return _isAdding
        End Get
        Set(value As Boolean)
            _isAdding = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _selectedPaths. Like SelectedShares, it hands out the List reference, so in-place
    ''' changes made by a caller are seen by the form and the other way round.
    ''' </summary>
    Public Property ErrorDescription As List(Of String)
        Get
            Return _selectedPaths
        End Get
        Set(value As List(Of String))
            _selectedPaths = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _isCurrentUser with no extra logic, so the property and that field always
    ''' hold the same value.
    ''' </summary>
    Public Property FileServerNotRequire As Boolean
        Get
            Return _isCurrentUser
        End Get
        Set(value As Boolean)
            _isCurrentUser = value
        End Set
    End Property

    ''' <summary>
    ''' Plain pass-through to _selectedShareProfile with no checks or conversion.
    ''' </summary>
    Public Property ShareProfObject As NTFSSuiteDomainScanner.ShareProfileInfo
        Get
            Return _selectedShareProfile
        End Get
        Set(value As NTFSSuiteDomainScanner.ShareProfileInfo)
            _selectedShareProfile = value
        End Set
    End Property

    ''' <summary>
    ''' Plain pass-through to _selectedScanProfile with no checks or conversion, the same as
    ''' ShareProfObject.
    ''' </summary>
    Public Property ProfileObject As NTFSSuiteDomainScanner.ScanProfile
        Get
            Return _selectedScanProfile
        End Get
        Set(value As NTFSSuiteDomainScanner.ScanProfile)
            _selectedScanProfile = value
        End Set
    End Property

    ''' <summary>
    ''' Auto-implemented String; it is Nothing until assigned, not an empty string.
    ''' </summary>
    Public Property SelectedValue As String

    ''' <summary>
    ''' Auto-implemented Integer that starts at 0, so an index of 0 cannot be told apart from one
    ''' that was never set.
    ''' </summary>
    Public Property SelectedButtonIndex As Integer

    ''' <summary>
    ''' Auto-implemented; it stays Nothing until assigned, so code that reads it must handle a
    ''' domain that was never set.
    ''' </summary>
    Public Property DomainName As String


End Class
End Namespace
