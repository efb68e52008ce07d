Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccountSelectionforReplace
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccountSelectionforReplace))
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ReplaceButton = New System.Windows.Forms.Button()
        Me.DomainAccountsLabel = New System.Windows.Forms.Label()
        Me.AccountNameLabel = New System.Windows.Forms.Label()
        Me.ProfileAccountsLabel = New System.Windows.Forms.Label()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.SavedProfilesComboBox = New System.Windows.Forms.ComboBox()
        Me.RemoveAccountsButton = New System.Windows.Forms.Button()
        Me.AccountNameTextBox = New System.Windows.Forms.TextBox()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.MainToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TopDividerBox = New System.Windows.Forms.GroupBox()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        Me.BottomDividerBox = New System.Windows.Forms.GroupBox()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.InstructionLabel = New System.Windows.Forms.Label()
        Me.InfoToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.IncludeFilesCheckBox = New System.Windows.Forms.CheckBox()
        Me.SearchPatternButton = New System.Windows.Forms.Button()
        Me.AddAccountButton = New System.Windows.Forms.Button()
        Me.UserAccountInfoButton = New System.Windows.Forms.Button()
        Me.ProfileInfoButton = New System.Windows.Forms.Button()
        Me.cmdEditFolderLevels = New System.Windows.Forms.Button()
        Me.ReplaceDescendantsCheckBox = New System.Windows.Forms.CheckBox()
        Me.SelectedAccountsGrid = New System.Windows.Forms.DataGridView()
        Me.ExampleAccountsLabel = New System.Windows.Forms.Label()
        Me.DescriptionPanel.SuspendLayout()
        CType(Me.SelectedAccountsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(488, 356)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(65, 23)
        Me.CancelButton.TabIndex = 173
        Me.CancelButton.Text = "&Cancel"
        '
        'ReplaceButton
        '
        Me.ReplaceButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ReplaceButton.Location = New System.Drawing.Point(410, 356)
        Me.ReplaceButton.Name = "cmdOK"
        Me.ReplaceButton.Size = New System.Drawing.Size(64, 23)
        Me.ReplaceButton.TabIndex = 172
        Me.ReplaceButton.Text = "R&eplace"
        '
        'DomainAccountsLabel
        '
        Me.DomainAccountsLabel.AutoSize = True
        Me.DomainAccountsLabel.Location = New System.Drawing.Point(15, 96)
        Me.DomainAccountsLabel.Name = "Label5"
        Me.DomainAccountsLabel.Size = New System.Drawing.Size(149, 13)
        Me.DomainAccountsLabel.TabIndex = 170
        Me.DomainAccountsLabel.Text = "Accounts from domain/server:"
        Me.DomainAccountsLabel.Visible = False
        '
        'AccountNameLabel
        '
        Me.AccountNameLabel.AutoSize = True
        Me.AccountNameLabel.Location = New System.Drawing.Point(3, 53)
        Me.AccountNameLabel.Name = "Label7"
        Me.AccountNameLabel.Size = New System.Drawing.Size(79, 13)
        Me.AccountNameLabel.TabIndex = 169
        Me.AccountNameLabel.Text = "Account name:"
        '
        'ProfileAccountsLabel
        '
        Me.ProfileAccountsLabel.AutoSize = True
        Me.ProfileAccountsLabel.Location = New System.Drawing.Point(14, 109)
        Me.ProfileAccountsLabel.Name = "lblSpecifyAccountName"
        Me.ProfileAccountsLabel.Size = New System.Drawing.Size(218, 13)
        Me.ProfileAccountsLabel.TabIndex = 168
        Me.ProfileAccountsLabel.Text = "Accounts from Scan Profiles (Users/Groups):"
        Me.ProfileAccountsLabel.Visible = False
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(464, 209)
        Me.ResetButton.Name = "cmdReset"
        Me.ResetButton.Size = New System.Drawing.Size(92, 23)
        Me.ResetButton.TabIndex = 167
        Me.ResetButton.Text = "Re&set"
        Me.ResetButton.UseVisualStyleBackColor = True
        Me.ResetButton.Visible = False
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(442, 49)
        Me.BrowseButton.Name = "cmdBrowse"
        Me.BrowseButton.Size = New System.Drawing.Size(124, 23)
        Me.BrowseButton.TabIndex = 165
        Me.BrowseButton.Text = "B&rowse and Select..."
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'SavedProfilesComboBox
        '
        Me.SavedProfilesComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SavedProfilesComboBox.FormattingEnabled = True
        Me.SavedProfilesComboBox.Location = New System.Drawing.Point(238, 106)
        Me.SavedProfilesComboBox.Name = "cboSavedUserProfiiles"
        Me.SavedProfilesComboBox.Size = New System.Drawing.Size(214, 21)
        Me.SavedProfilesComboBox.TabIndex = 158
        Me.SavedProfilesComboBox.Visible = False
        '
        'RemoveAccountsButton
        '
        Me.RemoveAccountsButton.Location = New System.Drawing.Point(464, 150)
        Me.RemoveAccountsButton.Name = "cmdRemoveAccounts"
        Me.RemoveAccountsButton.Size = New System.Drawing.Size(92, 23)
        Me.RemoveAccountsButton.TabIndex = 164
        Me.RemoveAccountsButton.Text = " Rem&ove"
        Me.RemoveAccountsButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.RemoveAccountsButton.UseVisualStyleBackColor = True
        Me.RemoveAccountsButton.Visible = False
        '
        'AccountNameTextBox
        '
        Me.AccountNameTextBox.Location = New System.Drawing.Point(83, 50)
        Me.AccountNameTextBox.Name = "txtSpecifyAccountName"
        Me.AccountNameTextBox.Size = New System.Drawing.Size(293, 20)
        Me.AccountNameTextBox.TabIndex = 150
        '
        'lvwSelectedAccounts
        '
        Me.lvwSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.LabelEdit = True
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(6, 150)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(446, 146)
        Me.lvwSelectedAccounts.TabIndex = 60
        Me.lvwSelectedAccounts.UseCompatibleStateImageBehavior = False
        Me.lvwSelectedAccounts.View = System.Windows.Forms.View.Details
        Me.lvwSelectedAccounts.Visible = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(4, 130)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(207, 15)
        Me.Label4.TabIndex = 135
        Me.Label4.Text = "Selected Accounts"
        '
        'TopDividerBox
        '
        Me.TopDividerBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TopDividerBox.Location = New System.Drawing.Point(1, 349)
        Me.TopDividerBox.Name = "GroupBox1"
        Me.TopDividerBox.Size = New System.Drawing.Size(586, 3)
        Me.TopDividerBox.TabIndex = 174
        Me.TopDividerBox.TabStop = False
        Me.TopDividerBox.Text = "GroupBox1"
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionPanel.Controls.Add(Me.BottomDividerBox)
        Me.DescriptionPanel.Controls.Add(Me.lblBanner)
        Me.DescriptionPanel.Controls.Add(Me.InstructionLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "pnldescription"
        Me.DescriptionPanel.Size = New System.Drawing.Size(587, 44)
        Me.DescriptionPanel.TabIndex = 175
        '
        'BottomDividerBox
        '
        Me.BottomDividerBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BottomDividerBox.Location = New System.Drawing.Point(1, 41)
        Me.BottomDividerBox.Name = "GroupBox2"
        Me.BottomDividerBox.Size = New System.Drawing.Size(586, 3)
        Me.BottomDividerBox.TabIndex = 176
        Me.BottomDividerBox.TabStop = False
        Me.BottomDividerBox.Text = "GroupBox2"
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.Color.White
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.Location = New System.Drawing.Point(4, 2)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.Size = New System.Drawing.Size(530, 18)
        Me.lblBanner.TabIndex = 171
        Me.lblBanner.Text = "Select User/Group Account(s)"
        Me.lblBanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'InstructionLabel
        '
        Me.InstructionLabel.Location = New System.Drawing.Point(15, 23)
        Me.InstructionLabel.Name = "Label2"
        Me.InstructionLabel.Size = New System.Drawing.Size(583, 15)
        Me.InstructionLabel.TabIndex = 1
        Me.InstructionLabel.Text = "Select the user and/or group accounts for which you would like to Replace the per" & _
    "missions on Shares/folders." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'IncludeFilesCheckBox
        '
        Me.IncludeFilesCheckBox.AutoSize = True
        Me.IncludeFilesCheckBox.Location = New System.Drawing.Point(6, 324)
        Me.IncludeFilesCheckBox.Name = "chkIncludeFiles"
        Me.IncludeFilesCheckBox.Size = New System.Drawing.Size(184, 17)
        Me.IncludeFilesCheckBox.TabIndex = 178
        Me.IncludeFilesCheckBox.Text = "Include files present inside folders"
        Me.IncludeFilesCheckBox.UseVisualStyleBackColor = True
        '
        'SearchPatternButton
        '
        Me.SearchPatternButton.Enabled = False
        Me.SearchPatternButton.Location = New System.Drawing.Point(208, 308)
        Me.SearchPatternButton.Name = "btnSearchPattern"
        Me.SearchPatternButton.Size = New System.Drawing.Size(123, 26)
        Me.SearchPatternButton.TabIndex = 179
        Me.SearchPatternButton.Text = "Set Search Pattern"
        Me.SearchPatternButton.UseVisualStyleBackColor = True
        '
        'AddAccountButton
        '
        Me.AddAccountButton.Image = CType(resources.GetObject("cmdAdUserAccounts.Image"), System.Drawing.Image)
        Me.AddAccountButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddAccountButton.Location = New System.Drawing.Point(381, 49)
        Me.AddAccountButton.Name = "cmdAdUserAccounts"
        Me.AddAccountButton.Size = New System.Drawing.Size(58, 23)
        Me.AddAccountButton.TabIndex = 151
        Me.AddAccountButton.Text = "A&dd"
        Me.AddAccountButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddAccountButton.UseVisualStyleBackColor = True
        '
        'UserAccountInfoButton
        '
        Me.UserAccountInfoButton.AutoSize = True
        Me.UserAccountInfoButton.BackColor = System.Drawing.SystemColors.Control
        Me.UserAccountInfoButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UserAccountInfoButton.FlatAppearance.BorderSize = 0
        Me.UserAccountInfoButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.UserAccountInfoButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.UserAccountInfoButton.Image = CType(resources.GetObject("cmdUserAcctInfo.Image"), System.Drawing.Image)
        Me.UserAccountInfoButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.UserAccountInfoButton.Location = New System.Drawing.Point(485, 107)
        Me.UserAccountInfoButton.Name = "cmdUserAcctInfo"
        Me.UserAccountInfoButton.Size = New System.Drawing.Size(22, 22)
        Me.UserAccountInfoButton.TabIndex = 152
        Me.UserAccountInfoButton.UseVisualStyleBackColor = False
        Me.UserAccountInfoButton.Visible = False
        '
        'ProfileInfoButton
        '
        Me.ProfileInfoButton.AutoSize = True
        Me.ProfileInfoButton.BackColor = System.Drawing.SystemColors.Control
        Me.ProfileInfoButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ProfileInfoButton.FlatAppearance.BorderSize = 0
        Me.ProfileInfoButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ProfileInfoButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ProfileInfoButton.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.ProfileInfoButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ProfileInfoButton.Location = New System.Drawing.Point(457, 107)
        Me.ProfileInfoButton.Name = "Button1"
        Me.ProfileInfoButton.Size = New System.Drawing.Size(22, 22)
        Me.ProfileInfoButton.TabIndex = 171
        Me.ProfileInfoButton.UseVisualStyleBackColor = False
        Me.ProfileInfoButton.Visible = False
        '
        'cmdEditFolderLevels
        '
        Me.cmdEditFolderLevels.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditFolderLevels.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditFolderLevels.Enabled = False
        Me.cmdEditFolderLevels.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditFolderLevels.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditFolderLevels.Location = New System.Drawing.Point(337, 308)
        Me.cmdEditFolderLevels.Name = "cmdEditFolderLevels"
        Me.cmdEditFolderLevels.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditFolderLevels.Size = New System.Drawing.Size(115, 26)
        Me.cmdEditFolderLevels.TabIndex = 180
        Me.cmdEditFolderLevels.Text = "Set Folder Levels"
        Me.cmdEditFolderLevels.UseVisualStyleBackColor = True
        '
        'ReplaceDescendantsCheckBox
        '
        Me.ReplaceDescendantsCheckBox.AutoSize = True
        Me.ReplaceDescendantsCheckBox.Location = New System.Drawing.Point(6, 302)
        Me.ReplaceDescendantsCheckBox.Name = "chkReplaceDescendants"
        Me.ReplaceDescendantsCheckBox.Size = New System.Drawing.Size(185, 17)
        Me.ReplaceDescendantsCheckBox.TabIndex = 181
        Me.ReplaceDescendantsCheckBox.Text = "Replace accounts on sub-folders "
        Me.ReplaceDescendantsCheckBox.UseVisualStyleBackColor = True
        '
        'SelectedAccountsGrid
        '
        Me.SelectedAccountsGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.SelectedAccountsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.SelectedAccountsGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.SelectedAccountsGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.SelectedAccountsGrid.Location = New System.Drawing.Point(6, 49)
        Me.SelectedAccountsGrid.Name = "grdSelectedAccounts"
        Me.SelectedAccountsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.SelectedAccountsGrid.Size = New System.Drawing.Size(569, 249)
        Me.SelectedAccountsGrid.TabIndex = 182
        '
        'ExampleAccountsLabel
        '
        Me.ExampleAccountsLabel.AutoSize = True
        Me.ExampleAccountsLabel.Location = New System.Drawing.Point(80, 74)
        Me.ExampleAccountsLabel.Name = "lblExampleAccounts"
        Me.ExampleAccountsLabel.Size = New System.Drawing.Size(301, 52)
        Me.ExampleAccountsLabel.TabIndex = 183
        Me.ExampleAccountsLabel.Text = resources.GetString("lblExampleAccounts.Text")
        Me.ExampleAccountsLabel.Visible = False
        '
        'frmAccountSelectionforReplace
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(587, 383)
        Me.Controls.Add(Me.ExampleAccountsLabel)
        Me.Controls.Add(Me.SelectedAccountsGrid)
        Me.Controls.Add(Me.ReplaceDescendantsCheckBox)
        Me.Controls.Add(Me.cmdEditFolderLevels)
        Me.Controls.Add(Me.SearchPatternButton)
        Me.Controls.Add(Me.IncludeFilesCheckBox)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lvwSelectedAccounts)
        Me.Controls.Add(Me.AddAccountButton)
        Me.Controls.Add(Me.UserAccountInfoButton)
        Me.Controls.Add(Me.RemoveAccountsButton)
        Me.Controls.Add(Me.SavedProfilesComboBox)
        Me.Controls.Add(Me.BrowseButton)
        Me.Controls.Add(Me.ResetButton)
        Me.Controls.Add(Me.ProfileAccountsLabel)
        Me.Controls.Add(Me.AccountNameLabel)
        Me.Controls.Add(Me.DomainAccountsLabel)
        Me.Controls.Add(Me.ProfileInfoButton)
        Me.Controls.Add(Me.ReplaceButton)
        Me.Controls.Add(Me.CancelButton)
        MyBase.CancelButton = Me.CancelButton
        Me.Controls.Add(Me.AccountNameTextBox)
        Me.Controls.Add(Me.TopDividerBox)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccountSelectionforReplace"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Accounts Selection"
        Me.DescriptionPanel.ResumeLayout(False)
        CType(Me.SelectedAccountsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ProfileInfoButton As System.Windows.Forms.Button
    Friend WithEvents DomainAccountsLabel As System.Windows.Forms.Label
    Friend WithEvents AccountNameLabel As System.Windows.Forms.Label
    Friend WithEvents ProfileAccountsLabel As System.Windows.Forms.Label
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents SavedProfilesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RemoveAccountsButton As System.Windows.Forms.Button
    Friend WithEvents UserAccountInfoButton As System.Windows.Forms.Button
    Friend WithEvents AddAccountButton As System.Windows.Forms.Button
    Friend WithEvents AccountNameTextBox As System.Windows.Forms.TextBox
    Public WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Public WithEvents Label4 As System.Windows.Forms.Label
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents ReplaceButton As System.Windows.Forms.Button
    Friend WithEvents MainToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents TopDividerBox As System.Windows.Forms.GroupBox
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents InstructionLabel As System.Windows.Forms.Label
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Friend WithEvents BottomDividerBox As System.Windows.Forms.GroupBox
    Friend WithEvents InfoToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents IncludeFilesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SearchPatternButton As System.Windows.Forms.Button
    Public WithEvents cmdEditFolderLevels As System.Windows.Forms.Button
    Friend WithEvents ReplaceDescendantsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SelectedAccountsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ExampleAccountsLabel As System.Windows.Forms.Label
End Class
End Namespace
