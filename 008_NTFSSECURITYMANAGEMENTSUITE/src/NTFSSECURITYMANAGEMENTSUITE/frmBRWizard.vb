Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports Pelvera.Windows.Application
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizard
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' When disposing is False the call comes from the finalizer, where the container may
            ' already be finalized and must not be touched.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' This runs in Finally so the base form still frees its window handle and child
            ' controls even when disposing the component container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents fields back the Handles clauses of event procedures, so renaming or removing one
    ''' breaks every handler bound to it.
    ''' </summary>
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblBanner As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Sep1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Sep2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents editprofile As System.Windows.Forms.Button
    Friend WithEvents newprofile As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdInfo As System.Windows.Forms.Button
    Friend WithEvents info As System.Windows.Forms.ToolTip
    Friend WithEvents pnlFileServers As System.Windows.Forms.Panel
    Friend WithEvents tsAdDomain As System.Windows.Forms.Button
    Friend WithEvents cboProfilelist As System.Windows.Forms.ComboBox
    Friend WithEvents pnlConfigureServers As System.Windows.Forms.Panel
    Friend WithEvents grdServers As System.Windows.Forms.DataGridView

#Region "Private Constants & Variables..."
    Private Const HelpKey As String = "NTFSSecurityManagementSuite-Main-frmBRWizard"
    Private Const SharesTag As String = "shares"
    Private Const DomainControllerTag As String = "dc"
    Private Const DefaultMode As Short = CShort(1)
    Private Const ServerSelectionHint As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."
    Private _selectedReport As String
    Private _selectedServer As String
    Private _selectedDomain As String
    Private Const DomainScopeHint As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"
    Private _maxStep As Short
    Private _currentStep As Short
    Private _isLoading As Boolean
    Private _isDirty As Boolean
    ''' <summary>
    ''' These counters are Short, so with Visual Basic's default overflow checking an increment past
    ''' 32767 throws OverflowException instead of wrapping.
    ''' </summary>
    Private _criteriaCount As Short
    Private _criteria1CheckedCount As Short
    Private _criteria2CheckedCount As Short
    Private _checkedGroupCount As Short
    Private _lastStep As Short
    Private _checkedChildCount As Short
    Private _savedChildCount As Short
    Private _isDomainReport As Boolean
    Private _isCancelled As Boolean
    Private _isFinishing As Boolean
    ''' <summary>
    ''' This starts as Nothing until assigned, and a Visual Basic Collection indexes its items from
    ''' 1, not 0.
    ''' </summary>
    Private _selectedItems As Collection
    Private _previousReportKey As String
    Private _reportProcessor As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
    Private _isProcessing As Boolean
    Private _reportTitle As String
    Private _accountFilter As String
    Private _domainFilter As String
    Private _serverFilter As String
    Private _isAllDomains As Boolean
    Private _reportSelection As BuiltinReportSelectionInfo
#End Region

End Class
End Namespace
