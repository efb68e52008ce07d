Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class EnterpriseSelectionForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Created with _components as its container, so it is disposed along with it; it holds the
    ''' "Edit Profile" and "New Profile" tips.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Both profile buttons start with Visible set to False, so other code must show them before
    ''' the user can reach them.
    ''' </summary>
    Public WithEvents cmdEditProfile As System.Windows.Forms.Button
    ''' <summary>
    ''' Both scan option buttons sit directly on the form, so they form one radio group: choosing
    ''' one clears the other.
    ''' </summary>
    Public WithEvents optScanOption1 As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' The DropDownList style lets the user pick only a listed profile and not type a new name.
    ''' </summary>
    Public WithEvents cboScanProfiles As System.Windows.Forms.ComboBox
    Public WithEvents cmdNewProfile As System.Windows.Forms.Button
    ''' <summary>
    ''' This is the only tree that is visible at startup; the two hidden trees sit at 0,122 and
    ''' overlap its area.
    ''' </summary>
    Public WithEvents tvwEnterprise As System.Windows.Forms.TreeView
    Public WithEvents optScanOption0 As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Frame2 and FraSeparator are group boxes only 2 pixels high that act as horizontal rules,
    ''' with TabStop set to False.
    ''' </summary>
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents cmdApplyTo As System.Windows.Forms.Button
    ''' <summary>
    ''' It has DialogResult set to Cancel and is the form's CancelButton, so clicking it or pressing
    ''' Esc closes a modal showing with Cancel without any handler.
    ''' </summary>
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    ''' <summary>
    ''' The form's AcceptButton, but it has no DialogResult, so pressing it or Enter does not close
    ''' the dialog by itself.
    ''' </summary>
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents FraSeparator As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' This tree and the reports tree start hidden at the same spot.
    ''' </summary>
    Public WithEvents tvwSelected As System.Windows.Forms.TreeView
    ''' <summary>
    ''' Unlike tvwSelected, it uses Arial 8 and leaves ItemHeight at its default.
    ''' </summary>
    Public WithEvents tvwApplyToReports As System.Windows.Forms.TreeView
    ''' <summary>
    ''' Its text is loaded from the "lblDescription.Text" resource, not set in code.
    ''' </summary>
    Public WithEvents lblDescription As System.Windows.Forms.Label
    ''' <summary>
    ''' The strip is fixed-size, undocked, cannot overflow, and holds only AddDomainsButton.
    ''' </summary>
    Public WithEvents addstrip As System.Windows.Forms.ToolStrip
    ''' <summary>
    ''' The designer Name is "ToolStripButton1" and its image loads under that resource key, so
    ''' renaming this field changes neither.
    ''' </summary>
    Friend WithEvents AddDomainsButton As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' The designer Name and image resource key are "cmdInfo", not the field name.
    ''' </summary>
    Friend WithEvents InfoButton As System.Windows.Forms.Button
    ''' <summary>
    ''' It is also owned by _components, but InitializeComponent sets no tip text on it.
    ''' </summary>
    Friend WithEvents InfoToolTip As System.Windows.Forms.ToolTip

    Private Const FormIdentifier As String = "NTFSSecurityManagementSuite-Main-frmEnterprise"
    Private Const ApplyToReportsHint As String = "Select one or more domains. Click on the Apply to Reports button in order to apply the same list of domains for all the selected Reports."
    Private Const GenerateReportHint As String = "To generate the report for all servers in a domain, select the domain, or select a set of servers to restrict the domain scan. Or you may select a Scan Profile."
    Private Const SelectServerHint As String = "Select a server to view available users and groups."
    Private Const ServerSelectionHint As String = "Select one or more servers to view available shared folders."

    Private _isActivated As Boolean
    Private _isLoading As Boolean
    Private _checkedCount As Short
    Private _applyToPending As Boolean
    Private _hasCheckedNodes As Boolean
    Public gobjReportInfo As SearchInfo
    Private _allowDomainSelection As Boolean
    Private _isSelectionLocked As Boolean
    Private _hostInputOption As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum
    Private _currentProfileName As String
    Private _hostInputSubtype As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' _components owns both tooltips, so they are freed only on an explicit Dispose, not on
        ' finalization.
        If Disposing Then
            ' _components is assigned only inside InitializeComponent, so the Nothing check avoids
            ' a null call.
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        ' The base call runs whether or not Disposing is set, so the form's own resources are
        ' released in both cases.
        MyBase.Dispose(Disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EnterpriseSelectionForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.cmdEditProfile = New System.Windows.Forms.Button()
        Me.cmdNewProfile = New System.Windows.Forms.Button()
        Me.optScanOption1 = New System.Windows.Forms.RadioButton()
        Me.cboScanProfiles = New System.Windows.Forms.ComboBox()
        Me.tvwEnterprise = New System.Windows.Forms.TreeView()
        Me.optScanOption0 = New System.Windows.Forms.RadioButton()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.cmdApplyTo = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.FraSeparator = New System.Windows.Forms.GroupBox()
        Me.tvwSelected = New System.Windows.Forms.TreeView()
        Me.tvwApplyToReports = New System.Windows.Forms.TreeView()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.addstrip = New System.Windows.Forms.ToolStrip()
        Me.AddDomainsButton = New System.Windows.Forms.ToolStripButton()
        Me.InfoButton = New System.Windows.Forms.Button()
        Me.InfoToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.addstrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdEditProfile
        '
        Me.cmdEditProfile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditProfile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditProfile.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditProfile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditProfile.Image = CType(resources.GetObject("cmdEditProfile.Image"), System.Drawing.Image)
        Me.cmdEditProfile.Location = New System.Drawing.Point(152, 355)
        Me.cmdEditProfile.Name = "cmdEditProfile"
        Me.cmdEditProfile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditProfile.Size = New System.Drawing.Size(27, 23)
        Me.cmdEditProfile.TabIndex = 5
        Me.cmdEditProfile.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdEditProfile, "Edit Profile")
        Me.cmdEditProfile.UseVisualStyleBackColor = False
        Me.cmdEditProfile.Visible = False
        '
        'cmdNewProfile
        '
        Me.cmdNewProfile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNewProfile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNewProfile.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNewProfile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNewProfile.Image = CType(resources.GetObject("cmdNewProfile.Image"), System.Drawing.Image)
        Me.cmdNewProfile.Location = New System.Drawing.Point(122, 355)
        Me.cmdNewProfile.Name = "cmdNewProfile"
        Me.cmdNewProfile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNewProfile.Size = New System.Drawing.Size(27, 23)
        Me.cmdNewProfile.TabIndex = 4
        Me.cmdNewProfile.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdNewProfile, "New Profile")
        Me.cmdNewProfile.UseVisualStyleBackColor = False
        Me.cmdNewProfile.Visible = False
        '
        'optScanOption1
        '
        Me.optScanOption1.AutoSize = True
        Me.optScanOption1.BackColor = System.Drawing.SystemColors.Control
        Me.optScanOption1.Cursor = System.Windows.Forms.Cursors.Default
        Me.optScanOption1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optScanOption1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optScanOption1.Location = New System.Drawing.Point(4, 320)
        Me.optScanOption1.Name = "optScanOption1"
        Me.optScanOption1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optScanOption1.Size = New System.Drawing.Size(117, 17)
        Me.optScanOption1.TabIndex = 2
        Me.optScanOption1.TabStop = True
        Me.optScanOption1.Text = "Select Scan &Profile:"
        Me.optScanOption1.UseVisualStyleBackColor = False
        '
        'cboScanProfiles
        '
        Me.cboScanProfiles.BackColor = System.Drawing.SystemColors.Window
        Me.cboScanProfiles.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboScanProfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScanProfiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboScanProfiles.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboScanProfiles.Location = New System.Drawing.Point(122, 318)
        Me.cboScanProfiles.Name = "cboScanProfiles"
        Me.cboScanProfiles.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboScanProfiles.Size = New System.Drawing.Size(193, 21)
        Me.cboScanProfiles.TabIndex = 3
        '
        'tvwEnterprise
        '
        Me.tvwEnterprise.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwEnterprise.Indent = 20
        Me.tvwEnterprise.ItemHeight = 20
        Me.tvwEnterprise.Location = New System.Drawing.Point(24, 108)
        Me.tvwEnterprise.Name = "tvwEnterprise"
        Me.tvwEnterprise.Size = New System.Drawing.Size(323, 200)
        Me.tvwEnterprise.TabIndex = 1
        '
        'optScanOption0
        '
        Me.optScanOption0.AutoSize = True
        Me.optScanOption0.BackColor = System.Drawing.SystemColors.Control
        Me.optScanOption0.Cursor = System.Windows.Forms.Cursors.Default
        Me.optScanOption0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optScanOption0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optScanOption0.Location = New System.Drawing.Point(4, 71)
        Me.optScanOption0.Name = "optScanOption0"
        Me.optScanOption0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optScanOption0.Size = New System.Drawing.Size(94, 17)
        Me.optScanOption0.TabIndex = 0
        Me.optScanOption0.TabStop = True
        Me.optScanOption0.Text = "&Select Servers"
        Me.optScanOption0.UseVisualStyleBackColor = False
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(0, 68)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(427, 2)
        Me.Frame2.TabIndex = 13
        Me.Frame2.TabStop = False
        '
        'cmdApplyTo
        '
        Me.cmdApplyTo.BackColor = System.Drawing.SystemColors.Control
        Me.cmdApplyTo.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdApplyTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApplyTo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdApplyTo.Location = New System.Drawing.Point(4, 355)
        Me.cmdApplyTo.Name = "cmdApplyTo"
        Me.cmdApplyTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdApplyTo.Size = New System.Drawing.Size(109, 23)
        Me.cmdApplyTo.TabIndex = 6
        Me.cmdApplyTo.Text = "&Apply to Reports..."
        Me.cmdApplyTo.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(277, 355)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(71, 23)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(202, 355)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(71, 23)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'FraSeparator
        '
        Me.FraSeparator.BackColor = System.Drawing.SystemColors.Control
        Me.FraSeparator.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraSeparator.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraSeparator.Location = New System.Drawing.Point(-2, 347)
        Me.FraSeparator.Name = "FraSeparator"
        Me.FraSeparator.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraSeparator.Size = New System.Drawing.Size(425, 2)
        Me.FraSeparator.TabIndex = 9
        Me.FraSeparator.TabStop = False
        '
        'tvwSelected
        '
        Me.tvwSelected.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwSelected.Indent = 20
        Me.tvwSelected.ItemHeight = 20
        Me.tvwSelected.Location = New System.Drawing.Point(0, 122)
        Me.tvwSelected.Name = "tvwSelected"
        Me.tvwSelected.Size = New System.Drawing.Size(333, 171)
        Me.tvwSelected.TabIndex = 10
        Me.tvwSelected.Visible = False
        '
        'tvwApplyToReports
        '
        Me.tvwApplyToReports.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwApplyToReports.Indent = 20
        Me.tvwApplyToReports.Location = New System.Drawing.Point(0, 122)
        Me.tvwApplyToReports.Name = "tvwApplyToReports"
        Me.tvwApplyToReports.Size = New System.Drawing.Size(329, 177)
        Me.tvwApplyToReports.TabIndex = 11
        Me.tvwApplyToReports.Visible = False
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Window
        Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(1, 0)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(356, 66)
        Me.lblDescription.TabIndex = 12
        Me.lblDescription.Text = resources.GetString("lblDescription.Text")
        '
        'addstrip
        '
        Me.addstrip.AutoSize = False
        Me.addstrip.CanOverflow = False
        Me.addstrip.Dock = System.Windows.Forms.DockStyle.None
        Me.addstrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddDomainsButton})
        Me.addstrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.addstrip.Location = New System.Drawing.Point(254, 84)
        Me.addstrip.Name = "addstrip"
        Me.addstrip.Size = New System.Drawing.Size(92, 22)
        Me.addstrip.TabIndex = 15
        Me.addstrip.Text = "ToolStrip1"
        '
        'AddDomainsButton
        '
        Me.AddDomainsButton.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.AddDomainsButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddDomainsButton.Name = "ToolStripButton1"
        Me.AddDomainsButton.Size = New System.Drawing.Size(99, 20)
        Me.AddDomainsButton.Text = "Add Domains"
        '
        'InfoButton
        '
        Me.InfoButton.BackColor = System.Drawing.Color.Transparent
        Me.InfoButton.Image = CType(resources.GetObject("cmdInfo.Image"), System.Drawing.Image)
        Me.InfoButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.InfoButton.Location = New System.Drawing.Point(319, 317)
        Me.InfoButton.Name = "cmdInfo"
        Me.InfoButton.Size = New System.Drawing.Size(27, 23)
        Me.InfoButton.TabIndex = 107
        Me.InfoButton.UseVisualStyleBackColor = False
        '
        'EnterpriseSelectionForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(355, 382)
        Me.Controls.Add(Me.InfoButton)
        Me.Controls.Add(Me.cmdEditProfile)
        Me.Controls.Add(Me.optScanOption1)
        Me.Controls.Add(Me.cboScanProfiles)
        Me.Controls.Add(Me.cmdNewProfile)
        Me.Controls.Add(Me.tvwEnterprise)
        Me.Controls.Add(Me.optScanOption0)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.cmdApplyTo)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.FraSeparator)
        Me.Controls.Add(Me.tvwSelected)
        Me.Controls.Add(Me.tvwApplyToReports)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.addstrip)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEnterprise"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "enterprise"
        Me.Text = "Select Domain(s)/Server(s)"
        Me.addstrip.ResumeLayout(False)
        Me.addstrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
