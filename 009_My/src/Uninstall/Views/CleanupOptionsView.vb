' Wizard page that gathers uninstall cleanup choices into a CleanupSettings object supplied by the
' caller. The wizard reads the Supports properties to decide which navigation buttons to show.
' Validate blocks moving on when neither main option is checked. Save copies the checkbox states
' into the shared settings and then defers to the base class.
Imports Pelvera.Windows.Application.Logging
Imports NTFSSecurityManagementSuiteTaskCleaner

Namespace Uninstall.Views
Friend Class CleanupOptionsView
    Implements Pelvera.Windows.Application.UI.IWizardViewTransition

    ''' <summary>
    ''' Owned by the caller; Save writes into this same instance, so the caller sees the choices
    ''' after the page is saved.
    ''' </summary>
    Private _settings As CleanupSettings

    Friend Sub New(ByVal viewName As String, ByVal settings As CleanupSettings)
        MyBase.New(viewName)

        _settings = settings

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public ReadOnly Property SupportsCancel As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsCancel
        Get
            SupportsCancel = True
        End Get
    End Property
    Public ReadOnly Property SupportsFinish As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsFinish
        Get
            ' Finish is offered only on the last page, when the navigator has no next view name.
            SupportsFinish = (Navigator.NextViewName = String.Empty)
        End Get
    End Property
    Public ReadOnly Property SupportsBack As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsBack
        Get
            SupportsBack = (Not (Navigator.PreviousViewName = String.Empty))
        End Get
    End Property
    Public ReadOnly Property SupportsNext As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.SupportsNext
        Get
            SupportsNext = (Not (Navigator.NextViewName = String.Empty))
        End Get
    End Property
    Public ReadOnly Property ValidateOnBack() As Boolean Implements Pelvera.Windows.Application.UI.IWizardViewTransition.ValidateOnBack
        Get
            Return False
        End Get
    End Property
    Public Overrides Function Validate() As Boolean

        ' Either option being checked is enough to proceed; otherwise the user is told and the
        ' page stays.
        If Me.CleanupFilesOption.Checked Or Me.UninstallOption.Checked Then Return True

        MessageBox.Show("Select atleast one cleanup option to proceed", "Contoso NTFS Security Management Suite Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Return False

    End Function
    Public Overrides Sub Save()

        Try
            _settings.CleanupScheduleTasks = Me.CleanupFilesOption.Checked
            ' Stored profiles are never cleaned from this page, and uninstall is always requested
            ' whatever UninstallOption shows.
            _settings.CleanupStoredProfiles = False
            _settings.CleanupWorkerFiles = Me.CleanupFilesOption.Checked
            _settings.UninstallProduct = True
            ' The database is wiped only when both boxes are checked; DeleteDatabaseOption checked
            ' with CleanupFilesOption unchecked gives False.
            _settings.CleanUpEntireDatabase = Me.CleanupFilesOption.Checked AndAlso Me.DeleteDatabaseOption.Checked
        Catch ex As Exception
            ' Failures are logged and not rethrown; Finally still runs the base Save even if an
            ' assignment above throws.
            ErrorLog.ActiveErrorLogWriter.WriteToLog("CleanupOptionsView", "Save", ex.Message)
        Finally
            MyBase.Save()
        End Try

    End Sub

    Private Sub UninstallOption_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UninstallOption.CheckedChanged
        ' The delete-database checkbox is usable only while file cleanup is checked, and the page
        ' is flagged as changed.
        Me.DeleteDatabaseOption.Enabled = Me.CleanupFilesOption.Checked
        IsDirty = True
    End Sub
End Class
End Namespace
