Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAlertConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAlertConfig))
        Me.OkButton = New System.Windows.Forms.Button()
        Me.lblSeparator = New System.Windows.Forms.Label()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.CommandsPanel = New System.Windows.Forms.Panel()
        Me.MainPanel = New System.Windows.Forms.Panel()
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.AddButton = New System.Windows.Forms.Button()
        Me.AlertsListView = New System.Windows.Forms.ListView()
        Me.DataPanel = New System.Windows.Forms.Panel()
        Me.EventInfoPanel = New System.Windows.Forms.Panel()
        Me.AlertsDataGrid = New System.Windows.Forms.DataGridView()
        Me.pnlNoSettingsDefined = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.StatusGroup = New System.Windows.Forms.GroupBox()
        Me.UserNameCaption = New System.Windows.Forms.Label()
        Me.UserNameValue = New System.Windows.Forms.Label()
        Me.HostNameCaption = New System.Windows.Forms.Label()
        Me.HostNameValue = New System.Windows.Forms.Label()
        Me.InfoPanel = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SummaryDataGrid = New System.Windows.Forms.DataGridView()
        Me.tlstrpOperations = New System.Windows.Forms.ToolStrip()
        Me.AddNewEventIDButton = New System.Windows.Forms.ToolStripButton()
        Me.Separator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.EditEventIDButton = New System.Windows.Forms.ToolStripButton()
        Me.Separator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteEventIDButton = New System.Windows.Forms.ToolStripButton()
        Me.Separator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.PropertiesButton = New System.Windows.Forms.ToolStripButton()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        Me.TopSeparator = New System.Windows.Forms.GroupBox()
        Me.IconPictureBox = New System.Windows.Forms.PictureBox()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.ContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RefreshMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CommandsPanel.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.DataPanel.SuspendLayout()
        Me.EventInfoPanel.SuspendLayout()
        CType(Me.AlertsDataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlNoSettingsDefined.SuspendLayout()
        Me.StatusGroup.SuspendLayout()
        Me.InfoPanel.SuspendLayout()
        CType(Me.SummaryDataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlstrpOperations.SuspendLayout()
        Me.DescriptionPanel.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(681, 1)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'lblSeparator
        '
        Me.lblSeparator.BackColor = System.Drawing.SystemColors.Control
        Me.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeparator.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSeparator.Location = New System.Drawing.Point(0, 427)
        Me.lblSeparator.Name = "lblSeparator"
        Me.lblSeparator.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSeparator.Size = New System.Drawing.Size(843, 2)
        Me.lblSeparator.TabIndex = 26
        Me.lblSeparator.Text = "Separator"
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(760, 0)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 1
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'CommandsPanel
        '
        Me.CommandsPanel.Controls.Add(Me.CancelButton)
        Me.CommandsPanel.Controls.Add(Me.OkButton)
        Me.CommandsPanel.Location = New System.Drawing.Point(2, 433)
        Me.CommandsPanel.Name = "pnlCommands"
        Me.CommandsPanel.Size = New System.Drawing.Size(839, 27)
        Me.CommandsPanel.TabIndex = 24
        '
        'MainPanel
        '
        Me.MainPanel.Controls.Add(Me.RemoveButton)
        Me.MainPanel.Controls.Add(Me.AddButton)
        Me.MainPanel.Controls.Add(Me.AlertsListView)
        Me.MainPanel.Controls.Add(Me.DataPanel)
        Me.MainPanel.Location = New System.Drawing.Point(0, 57)
        Me.MainPanel.Name = "pnlMain"
        Me.MainPanel.Size = New System.Drawing.Size(844, 370)
        Me.MainPanel.TabIndex = 23
        '
        'RemoveButton
        '
        Me.RemoveButton.Location = New System.Drawing.Point(106, 335)
        Me.RemoveButton.Name = "btnRemove"
        Me.RemoveButton.Size = New System.Drawing.Size(75, 23)
        Me.RemoveButton.TabIndex = 6
        Me.RemoveButton.Text = "&Remove"
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'AddButton
        '
        Me.AddButton.Location = New System.Drawing.Point(25, 335)
        Me.AddButton.Name = "btnAdd"
        Me.AddButton.Size = New System.Drawing.Size(75, 23)
        Me.AddButton.TabIndex = 5
        Me.AddButton.Text = "&Add"
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'AlertsListView
        '
        Me.AlertsListView.Location = New System.Drawing.Point(3, 3)
        Me.AlertsListView.Name = "ListView1"
        Me.AlertsListView.Size = New System.Drawing.Size(178, 326)
        Me.AlertsListView.TabIndex = 4
        Me.AlertsListView.UseCompatibleStateImageBehavior = False
        '
        'DataPanel
        '
        Me.DataPanel.Controls.Add(Me.EventInfoPanel)
        Me.DataPanel.Controls.Add(Me.StatusGroup)
        Me.DataPanel.Controls.Add(Me.InfoPanel)
        Me.DataPanel.Controls.Add(Me.SummaryDataGrid)
        Me.DataPanel.Controls.Add(Me.tlstrpOperations)
        Me.DataPanel.Location = New System.Drawing.Point(187, 3)
        Me.DataPanel.Name = "pnlData"
        Me.DataPanel.Size = New System.Drawing.Size(654, 367)
        Me.DataPanel.TabIndex = 3
        '
        'EventInfoPanel
        '
        Me.EventInfoPanel.Controls.Add(Me.AlertsDataGrid)
        Me.EventInfoPanel.Controls.Add(Me.pnlNoSettingsDefined)
        Me.EventInfoPanel.Location = New System.Drawing.Point(1, 82)
        Me.EventInfoPanel.Name = "pnlEventInfo"
        Me.EventInfoPanel.Size = New System.Drawing.Size(651, 282)
        Me.EventInfoPanel.TabIndex = 3
        '
        'AlertsDataGrid
        '
        Me.AlertsDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.AlertsDataGrid.Location = New System.Drawing.Point(71, 127)
        Me.AlertsDataGrid.Name = "grdAlertsConfigured"
        Me.AlertsDataGrid.Size = New System.Drawing.Size(42, 32)
        Me.AlertsDataGrid.TabIndex = 0
        '
        'pnlNoSettingsDefined
        '
        Me.pnlNoSettingsDefined.BackColor = System.Drawing.SystemColors.Control
        Me.pnlNoSettingsDefined.Controls.Add(Me.lblDescription)
        Me.pnlNoSettingsDefined.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlNoSettingsDefined.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlNoSettingsDefined.Location = New System.Drawing.Point(83, 47)
        Me.pnlNoSettingsDefined.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.pnlNoSettingsDefined.Name = "pnlNoSettingsDefined"
        Me.pnlNoSettingsDefined.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlNoSettingsDefined.Size = New System.Drawing.Size(367, 38)
        Me.pnlNoSettingsDefined.TabIndex = 1
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(6, 13)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(359, 18)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.Text = "[No alerts settings defined]"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'StatusGroup
        '
        Me.StatusGroup.Controls.Add(Me.UserNameCaption)
        Me.StatusGroup.Controls.Add(Me.UserNameValue)
        Me.StatusGroup.Controls.Add(Me.HostNameCaption)
        Me.StatusGroup.Controls.Add(Me.HostNameValue)
        Me.StatusGroup.Location = New System.Drawing.Point(2, -1)
        Me.StatusGroup.Name = "gpboxStatus"
        Me.StatusGroup.Size = New System.Drawing.Size(648, 50)
        Me.StatusGroup.TabIndex = 0
        Me.StatusGroup.TabStop = False
        '
        'UserNameCaption
        '
        Me.UserNameCaption.AutoSize = True
        Me.UserNameCaption.Location = New System.Drawing.Point(6, 32)
        Me.UserNameCaption.Name = "Label3"
        Me.UserNameCaption.Size = New System.Drawing.Size(63, 13)
        Me.UserNameCaption.TabIndex = 0
        Me.UserNameCaption.Text = "User Name:"
        '
        'UserNameValue
        '
        Me.UserNameValue.AutoSize = True
        Me.UserNameValue.Location = New System.Drawing.Point(71, 31)
        Me.UserNameValue.Name = "lblUserName"
        Me.UserNameValue.Size = New System.Drawing.Size(39, 13)
        Me.UserNameValue.TabIndex = 0
        Me.UserNameValue.Text = "Label4"
        '
        'HostNameCaption
        '
        Me.HostNameCaption.AutoSize = True
        Me.HostNameCaption.Location = New System.Drawing.Point(6, 12)
        Me.HostNameCaption.Name = "Label1"
        Me.HostNameCaption.Size = New System.Drawing.Size(63, 13)
        Me.HostNameCaption.TabIndex = 0
        Me.HostNameCaption.Text = "Host Name:"
        '
        'HostNameValue
        '
        Me.HostNameValue.AutoSize = True
        Me.HostNameValue.Location = New System.Drawing.Point(70, 12)
        Me.HostNameValue.Name = "lblHostName"
        Me.HostNameValue.Size = New System.Drawing.Size(39, 13)
        Me.HostNameValue.TabIndex = 0
        Me.HostNameValue.Text = "Label4"
        '
        'InfoPanel
        '
        Me.InfoPanel.BackColor = System.Drawing.Color.LightGray
        Me.InfoPanel.Controls.Add(Me.Label2)
        Me.InfoPanel.Location = New System.Drawing.Point(1, 0)
        Me.InfoPanel.Name = "pnlDesc"
        Me.InfoPanel.Size = New System.Drawing.Size(650, 361)
        Me.InfoPanel.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(650, 361)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "There are no items to show in this view. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Select" & _
    " any domain and select any of its child object under 'Domain Controllers' or 'Serv" & _
    "er/WorkStations' to view the alert settings configured."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SummaryDataGrid
        '
        Me.SummaryDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.SummaryDataGrid.Location = New System.Drawing.Point(12, 60)
        Me.SummaryDataGrid.Name = "grdAlertSummary"
        Me.SummaryDataGrid.Size = New System.Drawing.Size(27, 12)
        Me.SummaryDataGrid.TabIndex = 4
        '
        'tlstrpOperations
        '
        Me.tlstrpOperations.Dock = System.Windows.Forms.DockStyle.None
        Me.tlstrpOperations.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tlstrpOperations.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddNewEventIDButton, Me.Separator1, Me.EditEventIDButton, Me.Separator2, Me.DeleteEventIDButton, Me.Separator3, Me.PropertiesButton})
        Me.tlstrpOperations.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.tlstrpOperations.Location = New System.Drawing.Point(335, 54)
        Me.tlstrpOperations.Name = "tlstrpOperations"
        Me.tlstrpOperations.Size = New System.Drawing.Size(257, 25)
        Me.tlstrpOperations.TabIndex = 2
        '
        'AddNewEventIDButton
        '
        Me.AddNewEventIDButton.Image = CType(resources.GetObject("AddNewEventIDButton.Image"), System.Drawing.Image)
        Me.AddNewEventIDButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AddNewEventIDButton.Name = "AddNewEventIDButton"
        Me.AddNewEventIDButton.Size = New System.Drawing.Size(49, 22)
        Me.AddNewEventIDButton.Text = "&Add"
        Me.AddNewEventIDButton.ToolTipText = "New Event ID (ALT + A)"
        '
        'Separator1
        '
        Me.Separator1.Name = "ToolStripSeparator1"
        Me.Separator1.Size = New System.Drawing.Size(6, 25)
        '
        'EditEventIDButton
        '
        Me.EditEventIDButton.Image = CType(resources.GetObject("EditEventIDButton.Image"), System.Drawing.Image)
        Me.EditEventIDButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.EditEventIDButton.Name = "EditEventIDButton"
        Me.EditEventIDButton.Size = New System.Drawing.Size(47, 22)
        Me.EditEventIDButton.Text = "&Edit"
        Me.EditEventIDButton.ToolTipText = "Edit Event ID (ALT + E)"
        '
        'Separator2
        '
        Me.Separator2.Name = "ToolStripSeparator2"
        Me.Separator2.Size = New System.Drawing.Size(6, 25)
        '
        'DeleteEventIDButton
        '
        Me.DeleteEventIDButton.Image = CType(resources.GetObject("DeleteEventIDButton.Image"), System.Drawing.Image)
        Me.DeleteEventIDButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.DeleteEventIDButton.Name = "DeleteEventIDButton"
        Me.DeleteEventIDButton.Size = New System.Drawing.Size(60, 22)
        Me.DeleteEventIDButton.Text = "&Delete"
        Me.DeleteEventIDButton.ToolTipText = "Delete Event ID (ALT + D)"
        '
        'Separator3
        '
        Me.Separator3.Name = "ToolStripSeparator3"
        Me.Separator3.Size = New System.Drawing.Size(6, 25)
        '
        'PropertiesButton
        '
        Me.PropertiesButton.Image = CType(resources.GetObject("PropertiesButton.Image"), System.Drawing.Image)
        Me.PropertiesButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PropertiesButton.Name = "PropertiesButton"
        Me.PropertiesButton.Size = New System.Drawing.Size(80, 22)
        Me.PropertiesButton.Tag = "Properties"
        Me.PropertiesButton.Text = "&Properties"
        Me.PropertiesButton.ToolTipText = "Properties (ALT + P)"
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.BackgroundImage = CType(resources.GetObject("DescriptionPanel.BackgroundImage"), System.Drawing.Image)
        Me.DescriptionPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DescriptionPanel.Controls.Add(Me.TopSeparator)
        Me.DescriptionPanel.Controls.Add(Me.IconPictureBox)
        Me.DescriptionPanel.Controls.Add(Me.DescriptionLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "DescriptionPanel"
        Me.DescriptionPanel.Size = New System.Drawing.Size(845, 54)
        Me.DescriptionPanel.TabIndex = 25
        '
        'TopSeparator
        '
        Me.TopSeparator.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TopSeparator.Location = New System.Drawing.Point(0, 51)
        Me.TopSeparator.Name = "SepTop"
        Me.TopSeparator.Size = New System.Drawing.Size(845, 3)
        Me.TopSeparator.TabIndex = 0
        Me.TopSeparator.TabStop = False
        '
        'IconPictureBox
        '
        Me.IconPictureBox.BackColor = System.Drawing.Color.WhiteSmoke
        Me.IconPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.IconPictureBox.Location = New System.Drawing.Point(12, 7)
        Me.IconPictureBox.Name = "PictureBox1"
        Me.IconPictureBox.Size = New System.Drawing.Size(32, 32)
        Me.IconPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.IconPictureBox.TabIndex = 1
        Me.IconPictureBox.TabStop = False
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DescriptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.DescriptionLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel.Location = New System.Drawing.Point(53, 6)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Size = New System.Drawing.Size(786, 39)
        Me.DescriptionLabel.TabIndex = 1
        Me.DescriptionLabel.Text = "Configure email alerts for selected computers. Select any 'Domain Name' to view t" & _
    "he overall alert settings configured for that domain."
        '
        'ContextMenu
        '
        Me.ContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshMenuItem})
        Me.ContextMenu.Name = "ctxmnu"
        Me.ContextMenu.Size = New System.Drawing.Size(114, 26)
        '
        'RefreshMenuItem
        '
        Me.RefreshMenuItem.Image = CType(resources.GetObject("RefreshToolStripMenuItem.Image"), System.Drawing.Image)
        Me.RefreshMenuItem.Name = "RefreshToolStripMenuItem"
        Me.RefreshMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.RefreshMenuItem.Text = "Refresh"
        '
        'frmAlertConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(845, 462)
        Me.Controls.Add(Me.lblSeparator)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.Controls.Add(Me.CommandsPanel)
        Me.Controls.Add(Me.MainPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAlertConfig"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmAlertConfig"
        Me.CommandsPanel.ResumeLayout(False)
        Me.MainPanel.ResumeLayout(False)
        Me.DataPanel.ResumeLayout(False)
        Me.DataPanel.PerformLayout()
        Me.EventInfoPanel.ResumeLayout(False)
        CType(Me.AlertsDataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlNoSettingsDefined.ResumeLayout(False)
        Me.StatusGroup.ResumeLayout(False)
        Me.StatusGroup.PerformLayout()
        Me.InfoPanel.ResumeLayout(False)
        CType(Me.SummaryDataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlstrpOperations.ResumeLayout(False)
        Me.tlstrpOperations.PerformLayout()
        Me.DescriptionPanel.ResumeLayout(False)
        Me.DescriptionPanel.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Public WithEvents lblSeparator As System.Windows.Forms.Label
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents TopSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents IconPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents CommandsPanel As System.Windows.Forms.Panel
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend Shadows WithEvents ContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RefreshMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents AlertsListView As System.Windows.Forms.ListView
    Friend WithEvents DataPanel As System.Windows.Forms.Panel
    Friend WithEvents EventInfoPanel As System.Windows.Forms.Panel
    Friend WithEvents AlertsDataGrid As System.Windows.Forms.DataGridView
    Public WithEvents pnlNoSettingsDefined As System.Windows.Forms.Panel
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents StatusGroup As System.Windows.Forms.GroupBox
    Friend WithEvents UserNameCaption As System.Windows.Forms.Label
    Friend WithEvents UserNameValue As System.Windows.Forms.Label
    Friend WithEvents HostNameCaption As System.Windows.Forms.Label
    Friend WithEvents HostNameValue As System.Windows.Forms.Label
    Friend WithEvents InfoPanel As System.Windows.Forms.Panel
    Public WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents SummaryDataGrid As System.Windows.Forms.DataGridView
    Public WithEvents tlstrpOperations As System.Windows.Forms.ToolStrip
    Public WithEvents AddNewEventIDButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents EditEventIDButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents DeleteEventIDButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents PropertiesButton As System.Windows.Forms.ToolStripButton
End Class
End Namespace
