Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmAccountSelection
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccountSelection))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.AddButton = New System.Windows.Forms.Button()
        Me.AccountsDomainLabel = New System.Windows.Forms.Label()
        Me.AccountNameLabel = New System.Windows.Forms.Label()
        Me.SpecifyAccountNameLabel = New System.Windows.Forms.Label()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.SavedProfilesComboBox = New System.Windows.Forms.ComboBox()
        Me.RemoveAccountsButton = New System.Windows.Forms.Button()
        Me.AccountNameTextBox = New System.Windows.Forms.TextBox()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.AccountToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.BottomSeparator = New System.Windows.Forms.GroupBox()
        Me.DescriptionPanel = New System.Windows.Forms.Panel()
        Me.DescriptionSeparator = New System.Windows.Forms.GroupBox()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.InfoToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.AdUserAccountsButton = New System.Windows.Forms.Button()
        Me.UserAccountInfoButton = New System.Windows.Forms.Button()
        Me.ProfileInfoButton = New System.Windows.Forms.Button()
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
        Me.CancelButton.Location = New System.Drawing.Point(502, 327)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(65, 23)
        Me.CancelButton.TabIndex = 173
        Me.CancelButton.Text = "&Cancel"
        '
        'AddButton
        '
        Me.AddButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.AddButton.Location = New System.Drawing.Point(410, 327)
        Me.AddButton.Name = "cmdOK"
        Me.AddButton.Size = New System.Drawing.Size(64, 23)
        Me.AddButton.TabIndex = 172
        Me.AddButton.Text = "&Add"
        '
        'AccountsDomainLabel
        '
        Me.AccountsDomainLabel.AutoSize = True
        Me.AccountsDomainLabel.Location = New System.Drawing.Point(15, 108)
        Me.AccountsDomainLabel.Name = "Label5"
        Me.AccountsDomainLabel.Size = New System.Drawing.Size(149, 13)
        Me.AccountsDomainLabel.TabIndex = 170
        Me.AccountsDomainLabel.Text = "Accounts from domain/server:"
        Me.AccountsDomainLabel.Visible = False
        '
        'AccountNameLabel
        '
        Me.AccountNameLabel.AutoSize = True
        Me.AccountNameLabel.Location = New System.Drawing.Point(5, 56)
        Me.AccountNameLabel.Name = "Label7"
        Me.AccountNameLabel.Size = New System.Drawing.Size(79, 13)
        Me.AccountNameLabel.TabIndex = 169
        Me.AccountNameLabel.Text = "Account name:"
        '
        'SpecifyAccountNameLabel
        '
        Me.SpecifyAccountNameLabel.AutoSize = True
        Me.SpecifyAccountNameLabel.Location = New System.Drawing.Point(14, 121)
        Me.SpecifyAccountNameLabel.Name = "lblSpecifyAccountName"
        Me.SpecifyAccountNameLabel.Size = New System.Drawing.Size(218, 13)
        Me.SpecifyAccountNameLabel.TabIndex = 168
        Me.SpecifyAccountNameLabel.Text = "Accounts from Scan Profiles (Users/Groups):"
        Me.SpecifyAccountNameLabel.Visible = False
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(464, 228)
        Me.ResetButton.Name = "cmdReset"
        Me.ResetButton.Size = New System.Drawing.Size(92, 23)
        Me.ResetButton.TabIndex = 167
        Me.ResetButton.Text = "Re&set"
        Me.ResetButton.UseVisualStyleBackColor = True
        Me.ResetButton.Visible = False
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(440, 53)
        Me.BrowseButton.Name = "cmdBrowse"
        Me.BrowseButton.Size = New System.Drawing.Size(131, 22)
        Me.BrowseButton.TabIndex = 165
        Me.BrowseButton.Text = "B&rowse and Select..."
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'SavedProfilesComboBox
        '
        Me.SavedProfilesComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SavedProfilesComboBox.FormattingEnabled = True
        Me.SavedProfilesComboBox.Location = New System.Drawing.Point(238, 118)
        Me.SavedProfilesComboBox.Name = "cboSavedUserProfiiles"
        Me.SavedProfilesComboBox.Size = New System.Drawing.Size(214, 21)
        Me.SavedProfilesComboBox.TabIndex = 158
        Me.SavedProfilesComboBox.Visible = False
        '
        'RemoveAccountsButton
        '
        Me.RemoveAccountsButton.Location = New System.Drawing.Point(464, 169)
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
        Me.AccountNameTextBox.Location = New System.Drawing.Point(85, 53)
        Me.AccountNameTextBox.Name = "txtSpecifyAccountName"
        Me.AccountNameTextBox.Size = New System.Drawing.Size(286, 20)
        Me.AccountNameTextBox.TabIndex = 150
        '
        'lvwSelectedAccounts
        '
        Me.lvwSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.LabelEdit = True
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(6, 169)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(446, 144)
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
        Me.Label4.Location = New System.Drawing.Point(4, 139)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(207, 15)
        Me.Label4.TabIndex = 135
        Me.Label4.Text = "Selected Accounts"
        Me.Label4.Visible = False
        '
        'BottomSeparator
        '
        Me.BottomSeparator.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BottomSeparator.Location = New System.Drawing.Point(1, 319)
        Me.BottomSeparator.Name = "GroupBox1"
        Me.BottomSeparator.Size = New System.Drawing.Size(586, 3)
        Me.BottomSeparator.TabIndex = 174
        Me.BottomSeparator.TabStop = False
        Me.BottomSeparator.Text = "GroupBox1"
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionPanel.Controls.Add(Me.DescriptionSeparator)
        Me.DescriptionPanel.Controls.Add(Me.lblBanner)
        Me.DescriptionPanel.Controls.Add(Me.DescriptionLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "pnldescription"
        Me.DescriptionPanel.Size = New System.Drawing.Size(587, 44)
        Me.DescriptionPanel.TabIndex = 175
        '
        'DescriptionSeparator
        '
        Me.DescriptionSeparator.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DescriptionSeparator.Location = New System.Drawing.Point(1, 41)
        Me.DescriptionSeparator.Name = "GroupBox2"
        Me.DescriptionSeparator.Size = New System.Drawing.Size(586, 3)
        Me.DescriptionSeparator.TabIndex = 176
        Me.DescriptionSeparator.TabStop = False
        Me.DescriptionSeparator.Text = "GroupBox2"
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
        'DescriptionLabel
        '
        Me.DescriptionLabel.Location = New System.Drawing.Point(15, 23)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(583, 15)
        Me.DescriptionLabel.TabIndex = 1
        Me.DescriptionLabel.Text = "Select the user and/or group accounts for which you would like to Grant the permi" & _
    "ssions on Shares/folders." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'AdUserAccountsButton
        '
        Me.AdUserAccountsButton.Image = CType(resources.GetObject("cmdAdUserAccounts.Image"), System.Drawing.Image)
        Me.AdUserAccountsButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AdUserAccountsButton.Location = New System.Drawing.Point(379, 52)
        Me.AdUserAccountsButton.Name = "cmdAdUserAccounts"
        Me.AdUserAccountsButton.Size = New System.Drawing.Size(55, 23)
        Me.AdUserAccountsButton.TabIndex = 151
        Me.AdUserAccountsButton.Text = "A&dd"
        Me.AdUserAccountsButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AdUserAccountsButton.UseVisualStyleBackColor = True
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
        Me.UserAccountInfoButton.Location = New System.Drawing.Point(485, 119)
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
        Me.ProfileInfoButton.Location = New System.Drawing.Point(457, 119)
        Me.ProfileInfoButton.Name = "Button1"
        Me.ProfileInfoButton.Size = New System.Drawing.Size(22, 22)
        Me.ProfileInfoButton.TabIndex = 171
        Me.ProfileInfoButton.UseVisualStyleBackColor = False
        Me.ProfileInfoButton.Visible = False
        '
        'SelectedAccountsGrid
        '
        Me.SelectedAccountsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.SelectedAccountsGrid.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.SelectedAccountsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.SelectedAccountsGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.SelectedAccountsGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.SelectedAccountsGrid.Location = New System.Drawing.Point(8, 81)
        Me.SelectedAccountsGrid.Name = "grdSelectedAccounts"
        Me.SelectedAccountsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.SelectedAccountsGrid.Size = New System.Drawing.Size(563, 232)
        Me.SelectedAccountsGrid.TabIndex = 176
        '
        'ExampleAccountsLabel
        '
        Me.ExampleAccountsLabel.AutoSize = True
        Me.ExampleAccountsLabel.Location = New System.Drawing.Point(79, 81)
        Me.ExampleAccountsLabel.Name = "lblExampleAccounts"
        Me.ExampleAccountsLabel.Size = New System.Drawing.Size(301, 52)
        Me.ExampleAccountsLabel.TabIndex = 177
        Me.ExampleAccountsLabel.Text = resources.GetString("lblExampleAccounts.Text")
        Me.ExampleAccountsLabel.Visible = False
        '
        'frmAccountSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(587, 355)
        Me.Controls.Add(Me.ExampleAccountsLabel)
        Me.Controls.Add(Me.SelectedAccountsGrid)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lvwSelectedAccounts)
        Me.Controls.Add(Me.AdUserAccountsButton)
        Me.Controls.Add(Me.UserAccountInfoButton)
        Me.Controls.Add(Me.RemoveAccountsButton)
        Me.Controls.Add(Me.SavedProfilesComboBox)
        Me.Controls.Add(Me.BrowseButton)
        Me.Controls.Add(Me.ResetButton)
        Me.Controls.Add(Me.SpecifyAccountNameLabel)
        Me.Controls.Add(Me.AccountNameLabel)
        Me.Controls.Add(Me.AccountsDomainLabel)
        Me.Controls.Add(Me.ProfileInfoButton)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.AccountNameTextBox)
        Me.Controls.Add(Me.BottomSeparator)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccountSelection"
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
    Friend WithEvents AccountsDomainLabel As System.Windows.Forms.Label
    Friend WithEvents AccountNameLabel As System.Windows.Forms.Label
    Friend WithEvents SpecifyAccountNameLabel As System.Windows.Forms.Label
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents SavedProfilesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents RemoveAccountsButton As System.Windows.Forms.Button
    Friend WithEvents UserAccountInfoButton As System.Windows.Forms.Button
    Friend WithEvents AdUserAccountsButton As System.Windows.Forms.Button
    Friend WithEvents AccountNameTextBox As System.Windows.Forms.TextBox
    Public WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Public WithEvents Label4 As System.Windows.Forms.Label
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents AccountToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents BottomSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Friend WithEvents DescriptionSeparator As System.Windows.Forms.GroupBox
    Friend WithEvents InfoToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents SelectedAccountsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ExampleAccountsLabel As System.Windows.Forms.Label
End Class
End Namespace
