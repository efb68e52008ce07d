Namespace NTFSSECURITYMANAGEMENTSUITE
    Partial Class frmDACWizardForPermission
        Inherits System.Windows.Forms.Form

#Region "Script Part"
        Friend WithEvents MainLayoutPanel As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents HeaderPictureBox As System.Windows.Forms.PictureBox
        Friend WithEvents HeaderLabel As System.Windows.Forms.Label
        Public WithEvents cmdClose As System.Windows.Forms.Button
        Public WithEvents cmdOK As System.Windows.Forms.Button
        Public WithEvents cmdCancel As System.Windows.Forms.Button
        Friend WithEvents ButtonLayoutPanel As System.Windows.Forms.TableLayoutPanel
        Public WithEvents frUserListServerSelection As System.Windows.Forms.Panel
        Public WithEvents tvwUserListServers As System.Windows.Forms.TreeView
        Public WithEvents tvwSelected As System.Windows.Forms.TreeView
        Public WithEvents lblUserSelection As System.Windows.Forms.Label
        Public WithEvents frShareListServerSelection As System.Windows.Forms.Panel
        Public WithEvents tvwSharedFolderListServers As System.Windows.Forms.TreeView
        Public WithEvents lblShareSelection As System.Windows.Forms.Label
        Public WithEvents frSelectAccounts As System.Windows.Forms.Panel
        Public WithEvents cmdRemoveAccntFromList As System.Windows.Forms.Button
        Public WithEvents cmdAddAccntToList As System.Windows.Forms.Button
        Public WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
        Public WithEvents Frame12 As System.Windows.Forms.GroupBox
        Public WithEvents cmdShowAccounts As System.Windows.Forms.Button
        Public WithEvents chkUser As System.Windows.Forms.CheckBox
        Public WithEvents chkLocalGroup As System.Windows.Forms.CheckBox
        Public WithEvents chkGlobalGroup As System.Windows.Forms.CheckBox
        Public WithEvents Label9 As System.Windows.Forms.Label
        Public WithEvents Label3 As System.Windows.Forms.Label
        Public WithEvents Label6 As System.Windows.Forms.Label
        Public WithEvents frFolders As System.Windows.Forms.Panel
        Public WithEvents cmdImportFolderUNCPathFromFile As System.Windows.Forms.Button
        Public WithEvents chkHideIdenticalPermissions As System.Windows.Forms.CheckBox
        Public WithEvents chkSelectAllFolders As System.Windows.Forms.CheckBox
        Public WithEvents cmdEditFolderSettings As System.Windows.Forms.Button
        Public WithEvents txtFolderPath As System.Windows.Forms.TextBox
        Public WithEvents cmdAddFolder As System.Windows.Forms.Button
        Public WithEvents lvwFolders As System.Windows.Forms.ListView
        Public WithEvents Label1 As System.Windows.Forms.Label
        Public WithEvents lblBanner As System.Windows.Forms.Label
        Public WithEvents lblInfo As System.Windows.Forms.Label
        Public WithEvents fraReportSelection As System.Windows.Forms.Panel
        Public WithEvents tvwBuiltinReport As System.Windows.Forms.TreeView
        Friend WithEvents cmdShowReport As System.Windows.Forms.Button
        Public WithEvents lvwAccountsList As System.Windows.Forms.ListView
        Friend WithEvents RadioOptionOne As System.Windows.Forms.RadioButton
        Friend WithEvents RadioOptionTwo As System.Windows.Forms.RadioButton
        Friend WithEvents _cmdBack As System.Windows.Forms.Button
        Friend WithEvents _cmdNext As System.Windows.Forms.Button
        Friend WithEvents CmbSharePermission As System.Windows.Forms.ComboBox
        Friend WithEvents _cmdApplyPermissions As System.Windows.Forms.Button
        Friend WithEvents _cmdShowHelp As System.Windows.Forms.Button
        Friend WithEvents _txtServerName As System.Windows.Forms.TextBox
        Friend WithEvents LabelStatus As System.Windows.Forms.Label
        Friend WithEvents _chkAllowInheritance As System.Windows.Forms.CheckBox
        Friend WithEvents ToolTipHints As System.Windows.Forms.ToolTip
        Friend WithEvents _cmdRetry As System.Windows.Forms.Button
        Friend WithEvents _cmdSkip As System.Windows.Forms.Button
        Friend WithEvents CmbAccountType As System.Windows.Forms.ComboBox
        Friend WithEvents RadioOptionThree As System.Windows.Forms.RadioButton
        Friend WithEvents LabelDescription As System.Windows.Forms.Label
        Friend WithEvents ToolTipHelp As System.Windows.Forms.ToolTip
        Friend WithEvents _cmdReset As System.Windows.Forms.Button
        Friend WithEvents ToolBarMain As System.Windows.Forms.ToolStrip
        Friend WithEvents ToolBarSave As System.Windows.Forms.ToolStripButton
        Public WithEvents chkIncludeSID As System.Windows.Forms.CheckBox
        Public WithEvents chkIncludeMembership As System.Windows.Forms.CheckBox
        Friend WithEvents _cmdRefresh As System.Windows.Forms.Button
        Public WithEvents img16by16 As System.Windows.Forms.ImageList
        Friend WithEvents LabelHint As System.Windows.Forms.Label
        Friend WithEvents CmbDomain As System.Windows.Forms.ComboBox
        Friend WithEvents GroupPermissions As System.Windows.Forms.GroupBox
        Friend WithEvents _txtAccountFilter As System.Windows.Forms.TextBox
        Friend WithEvents _cmdEditSecurity As System.Windows.Forms.Button
        Friend WithEvents LabelCount As System.Windows.Forms.Label
        Friend WithEvents CmbTargetType As System.Windows.Forms.ComboBox
        Friend WithEvents LabelSummary As System.Windows.Forms.Label
        Friend WithEvents _cmdMoveUp As System.Windows.Forms.Button
        Friend WithEvents _cmdMoveDown As System.Windows.Forms.Button
        Friend WithEvents ToolTipFolder As System.Windows.Forms.ToolTip
        Friend WithEvents CmbInheritance As System.Windows.Forms.ComboBox
        Public WithEvents Label10 As System.Windows.Forms.Label
        Friend WithEvents _cmdCancelScan As System.Windows.Forms.Button
#End Region
    End Class
End Namespace
