Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEveConfigSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEveConfigSettings))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        Me.SeparatorTopGroup = New System.Windows.Forms.GroupBox()
        Me.IconPictureBox = New System.Windows.Forms.PictureBox()
        Me.DescriptionLabelControl = New System.Windows.Forms.Label()
        Me.lblSeparator = New System.Windows.Forms.Label()
        Me.lblSeparator2 = New System.Windows.Forms.Label()
        Me.CommandsPanel = New System.Windows.Forms.Panel()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.HostsTreeView = New System.Windows.Forms.TreeView()
        Me.DescriptionMessagePanel = New System.Windows.Forms.Panel()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.GridPanel = New System.Windows.Forms.Panel()
        Me.AlertsGrid = New System.Windows.Forms.DataGridView()
        Me.pnlNoSettingsDefined = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.AddButton = New System.Windows.Forms.Button()
        Me.tlstrpOperations = New System.Windows.Forms.ToolStrip()
        Me.AddNewEventIDButton = New System.Windows.Forms.ToolStripButton()
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.EditEventIDButton = New System.Windows.Forms.ToolStripButton()
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteEventIDButton = New System.Windows.Forms.ToolStripButton()
        Me.ThirdSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.DescriptionPanel.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CommandsPanel.SuspendLayout()
        CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        Me.DescriptionMessagePanel.SuspendLayout()
        Me.GridPanel.SuspendLayout()
        CType(Me.AlertsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlNoSettingsDefined.SuspendLayout()
        Me.tlstrpOperations.SuspendLayout()
        Me.SuspendLayout()
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.BackgroundImage = CType(resources.GetObject("DescriptionPanel.BackgroundImage"), System.Drawing.Image)
        Me.DescriptionPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DescriptionPanel.Controls.Add(Me.SeparatorTopGroup)
        Me.DescriptionPanel.Controls.Add(Me.IconPictureBox)
        Me.DescriptionPanel.Controls.Add(Me.DescriptionLabelControl)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "DescriptionPanel"
        Me.DescriptionPanel.Size = New System.Drawing.Size(796, 54)
        Me.DescriptionPanel.TabIndex = 26
        '
        'SeparatorTopGroup
        '
        Me.SeparatorTopGroup.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SeparatorTopGroup.Location = New System.Drawing.Point(0, 51)
        Me.SeparatorTopGroup.Name = "SepTop"
        Me.SeparatorTopGroup.Size = New System.Drawing.Size(796, 3)
        Me.SeparatorTopGroup.TabIndex = 0
        Me.SeparatorTopGroup.TabStop = False
        '
        'IconPictureBox
        '
        Me.IconPictureBox.BackColor = System.Drawing.Color.WhiteSmoke
        Me.IconPictureBox.Image = CType(resources.GetObject("picBox.Image"), System.Drawing.Image)
        Me.IconPictureBox.Location = New System.Drawing.Point(12, 7)
        Me.IconPictureBox.Name = "picBox"
        Me.IconPictureBox.Size = New System.Drawing.Size(32, 32)
        Me.IconPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.IconPictureBox.TabIndex = 1
        Me.IconPictureBox.TabStop = False
        '
        'DescriptionLabelControl
        '
        Me.DescriptionLabelControl.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DescriptionLabelControl.BackColor = System.Drawing.Color.Transparent
        Me.DescriptionLabelControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabelControl.Location = New System.Drawing.Point(53, 6)
        Me.DescriptionLabelControl.Name = "DescriptionLabel"
        Me.DescriptionLabelControl.Size = New System.Drawing.Size(737, 39)
        Me.DescriptionLabelControl.TabIndex = 0
        Me.DescriptionLabelControl.Text = "Configure hosts for data collection. Select any host name to view the data collec" & _
            "tion settings configured for that host." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'lblSeparator
        '
        Me.lblSeparator.BackColor = System.Drawing.SystemColors.Control
        Me.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeparator.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSeparator.Location = New System.Drawing.Point(2, 57)
        Me.lblSeparator.Name = "lblSeparator"
        Me.lblSeparator.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSeparator.Size = New System.Drawing.Size(797, 2)
        Me.lblSeparator.TabIndex = 27
        Me.lblSeparator.Text = "Separator"
        '
        'lblSeparator2
        '
        Me.lblSeparator2.BackColor = System.Drawing.SystemColors.Control
        Me.lblSeparator2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeparator2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSeparator2.Location = New System.Drawing.Point(0, 398)
        Me.lblSeparator2.Name = "lblSeparator2"
        Me.lblSeparator2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSeparator2.Size = New System.Drawing.Size(797, 2)
        Me.lblSeparator2.TabIndex = 28
        Me.lblSeparator2.Text = "Separator"
        '
        'CommandsPanel
        '
        Me.CommandsPanel.Controls.Add(Me.CancelButton)
        Me.CommandsPanel.Controls.Add(Me.OkButton)
        Me.CommandsPanel.Location = New System.Drawing.Point(2, 406)
        Me.CommandsPanel.Name = "pnlCommands"
        Me.CommandsPanel.Size = New System.Drawing.Size(792, 28)
        Me.CommandsPanel.TabIndex = 29
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(714, 2)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 10
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(635, 3)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 9
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.MainSplitContainer.IsSplitterFixed = True
        Me.MainSplitContainer.Location = New System.Drawing.Point(2, 60)
        Me.MainSplitContainer.Name = "pnlMain"
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.HostsTreeView)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.DescriptionMessagePanel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.GridPanel)
        Me.MainSplitContainer.Size = New System.Drawing.Size(789, 303)
        Me.MainSplitContainer.SplitterDistance = 214
        Me.MainSplitContainer.SplitterWidth = 2
        Me.MainSplitContainer.TabIndex = 30
        '
        'HostsTreeView
        '
        Me.HostsTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HostsTreeView.HideSelection = False
        Me.HostsTreeView.Location = New System.Drawing.Point(0, 0)
        Me.HostsTreeView.Name = "tvwHosts"
        Me.HostsTreeView.Size = New System.Drawing.Size(214, 303)
        Me.HostsTreeView.TabIndex = 1
        '
        'DescriptionMessagePanel
        '
        Me.DescriptionMessagePanel.BackColor = System.Drawing.Color.LightGray
        Me.DescriptionMessagePanel.Controls.Add(Me.lblMsg)
        Me.DescriptionMessagePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptionMessagePanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionMessagePanel.Name = "pnlDesc"
        Me.DescriptionMessagePanel.Size = New System.Drawing.Size(573, 303)
        Me.DescriptionMessagePanel.TabIndex = 7
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.SystemColors.Control
        Me.lblMsg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMsg.Location = New System.Drawing.Point(0, 0)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(573, 303)
        Me.lblMsg.TabIndex = 2
        Me.lblMsg.Text = "There are no items to show in this view. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Select any host t" & _
            "o view the data collection settings configured."
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GridPanel
        '
        Me.GridPanel.Controls.Add(Me.AlertsGrid)
        Me.GridPanel.Controls.Add(Me.pnlNoSettingsDefined)
        Me.GridPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridPanel.Location = New System.Drawing.Point(0, 0)
        Me.GridPanel.Name = "pnlGrd"
        Me.GridPanel.Size = New System.Drawing.Size(573, 303)
        Me.GridPanel.TabIndex = 4
        '
        'AlertsGrid
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.AlertsGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.AlertsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.AlertsGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.AlertsGrid.Location = New System.Drawing.Point(96, 156)
        Me.AlertsGrid.Name = "grdAlertsConfigured"
        Me.AlertsGrid.Size = New System.Drawing.Size(42, 32)
        Me.AlertsGrid.TabIndex = 5
        '
        'pnlNoSettingsDefined
        '
        Me.pnlNoSettingsDefined.BackColor = System.Drawing.SystemColors.Control
        Me.pnlNoSettingsDefined.Controls.Add(Me.lblDescription)
        Me.pnlNoSettingsDefined.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlNoSettingsDefined.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlNoSettingsDefined.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlNoSettingsDefined.Location = New System.Drawing.Point(0, 0)
        Me.pnlNoSettingsDefined.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.pnlNoSettingsDefined.Name = "pnlNoSettingsDefined"
        Me.pnlNoSettingsDefined.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlNoSettingsDefined.Size = New System.Drawing.Size(573, 303)
        Me.pnlNoSettingsDefined.TabIndex = 6
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.Location = New System.Drawing.Point(93, 135)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDescription.Size = New System.Drawing.Size(359, 18)
        Me.lblDescription.TabIndex = 5
        Me.lblDescription.Text = "[No data collection settings defined]"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'RemoveButton
        '
        Me.RemoveButton.Image = My.Resources.Resources.Replace_Delete
        Me.RemoveButton.Location = New System.Drawing.Point(131, 368)
        Me.RemoveButton.Name = "btnRemove"
        Me.RemoveButton.Size = New System.Drawing.Size(75, 23)
        Me.RemoveButton.TabIndex = 3
        Me.RemoveButton.Text = "&Remove"
        Me.RemoveButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'AddButton
        '
        Me.AddButton.Image = My.Resources.Resources.Replace_Add
        Me.AddButton.Location = New System.Drawing.Point(50, 368)
        Me.AddButton.Name = "btnAddEve"
        Me.AddButton.Size = New System.Drawing.Size(75, 23)
        Me.AddButton.TabIndex = 2
        Me.AddButton.Text = "&Add"
        Me.AddButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'tlstrpOperations
        '
        Me.tlstrpOperations.Dock = System.Windows.Forms.DockStyle.None
        Me.tlstrpOperations.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tlstrpOperations.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddNewEventIDButton, Me.FirstSeparator, Me.EditEventIDButton, Me.SecondSeparator, Me.DeleteEventIDButton, Me.ThirdSeparator})
        Me.tlstrpOperations.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.tlstrpOperations.Location = New System.Drawing.Point(619, 368)
        Me.tlstrpOperations.Name = "tlstrpOperations"
        Me.tlstrpOperations.Size = New System.Drawing.Size(177, 25)
        Me.tlstrpOperations.TabIndex = 8
        '
        'AddNewEventIDButton
        '
        Me.AddNewEventIDButton.Image = My.Resources.Resources.Replace_Add
        Me.AddNewEventIDButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AddNewEventIDButton.Name = "AddNewEventIDButton"
        Me.AddNewEventIDButton.Size = New System.Drawing.Size(49, 22)
        Me.AddNewEventIDButton.Text = "A&dd"
        '
        'FirstSeparator
        '
        Me.FirstSeparator.Name = "ToolStripSeparator1"
        Me.FirstSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'EditEventIDButton
        '
        Me.EditEventIDButton.Image = CType(resources.GetObject("EditEventIDButton.Image"), System.Drawing.Image)
        Me.EditEventIDButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.EditEventIDButton.Name = "EditEventIDButton"
        Me.EditEventIDButton.Size = New System.Drawing.Size(47, 22)
        Me.EditEventIDButton.Text = "&Edit"
        '
        'SecondSeparator
        '
        Me.SecondSeparator.Name = "ToolStripSeparator2"
        Me.SecondSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'DeleteEventIDButton
        '
        Me.DeleteEventIDButton.Image = CType(resources.GetObject("DeleteEventIDButton.Image"), System.Drawing.Image)
        Me.DeleteEventIDButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.DeleteEventIDButton.Name = "DeleteEventIDButton"
        Me.DeleteEventIDButton.Size = New System.Drawing.Size(60, 22)
        Me.DeleteEventIDButton.Text = "De&lete"
        '
        'ThirdSeparator
        '
        Me.ThirdSeparator.Name = "ToolStripSeparator3"
        Me.ThirdSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'frmEveConfigSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(796, 437)
        Me.Controls.Add(Me.tlstrpOperations)
        Me.Controls.Add(Me.RemoveButton)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.MainSplitContainer)
        Me.Controls.Add(Me.CommandsPanel)
        Me.Controls.Add(Me.lblSeparator2)
        Me.Controls.Add(Me.lblSeparator)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEveConfigSettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Data Collector Settings"
        Me.DescriptionPanel.ResumeLayout(False)
        Me.DescriptionPanel.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CommandsPanel.ResumeLayout(False)
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.MainSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplitContainer.ResumeLayout(False)
        Me.DescriptionMessagePanel.ResumeLayout(False)
        Me.GridPanel.ResumeLayout(False)
        CType(Me.AlertsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlNoSettingsDefined.ResumeLayout(False)
        Me.tlstrpOperations.ResumeLayout(False)
        Me.tlstrpOperations.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents SeparatorTopGroup As System.Windows.Forms.GroupBox
    Friend WithEvents IconPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents DescriptionLabelControl As System.Windows.Forms.Label
    Public WithEvents lblSeparator As System.Windows.Forms.Label
    Public WithEvents lblSeparator2 As System.Windows.Forms.Label
    Friend WithEvents CommandsPanel As System.Windows.Forms.Panel
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents HostsTreeView As System.Windows.Forms.TreeView
    Friend WithEvents AlertsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents GridPanel As System.Windows.Forms.Panel
    Public WithEvents pnlNoSettingsDefined As System.Windows.Forms.Panel
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Public WithEvents tlstrpOperations As System.Windows.Forms.ToolStrip
    Public WithEvents AddNewEventIDButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FirstSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents EditEventIDButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SecondSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents DeleteEventIDButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ThirdSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DescriptionMessagePanel As System.Windows.Forms.Panel
    Public WithEvents lblMsg As System.Windows.Forms.Label

End Class
End Namespace
