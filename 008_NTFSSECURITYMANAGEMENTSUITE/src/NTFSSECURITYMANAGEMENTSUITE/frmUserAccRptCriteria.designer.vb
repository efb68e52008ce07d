Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUserAccRptCriteria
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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUserAccRptCriteria))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Line1Label = New System.Windows.Forms.Label()
        Me.AddButton = New System.Windows.Forms.Button()
        Me.AccountNameTextBox = New System.Windows.Forms.TextBox()
        Me.AccountLabel = New System.Windows.Forms.Label()
        Me.DateRangeRadio = New System.Windows.Forms.RadioButton()
        Me.AllDatesRadio = New System.Windows.Forms.RadioButton()
        Me.ToDatePicker = New System.Windows.Forms.DateTimePicker()
        Me.FromDatePicker = New System.Windows.Forms.DateTimePicker()
        Me.lblSpecifyDate = New System.Windows.Forms.Label()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.lblSelected = New System.Windows.Forms.Label()
        Me.lvwSelectedAccounts = New System.Windows.Forms.ListView()
        Me.Line2Label = New System.Windows.Forms.Label()
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelCommandButton = New System.Windows.Forms.Button()
        Me.UserAcctInfoButton = New System.Windows.Forms.Button()
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.ToolTipHelper = New System.Windows.Forms.ToolTip(Me.components)
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.ExampleAccountsLabel = New System.Windows.Forms.Label()
        Me.SelectedAccountsGrid = New System.Windows.Forms.DataGridView()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.SelectedAccountsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Line1Label
        '
        Me.Line1Label.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Line1Label.Location = New System.Drawing.Point(2, 57)
        Me.Line1Label.Name = "line1"
        Me.Line1Label.Size = New System.Drawing.Size(541, 2)
        Me.Line1Label.TabIndex = 1
        Me.Line1Label.Text = "Label1"
        '
        'AddButton
        '
        Me.AddButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddButton.Location = New System.Drawing.Point(357, 65)
        Me.AddButton.Name = "btnAdd"
        Me.AddButton.Size = New System.Drawing.Size(53, 23)
        Me.AddButton.TabIndex = 2
        Me.AddButton.Text = "A&dd"
        Me.AddButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.AddButton.UseVisualStyleBackColor = True
        Me.AddButton.Visible = False
        '
        'AccountNameTextBox
        '
        Me.AccountNameTextBox.Location = New System.Drawing.Point(114, 67)
        Me.AccountNameTextBox.Name = "txtAccountName"
        Me.AccountNameTextBox.Size = New System.Drawing.Size(239, 20)
        Me.AccountNameTextBox.TabIndex = 1
        Me.AccountNameTextBox.Visible = False
        '
        'AccountLabel
        '
        Me.AccountLabel.AutoSize = True
        Me.AccountLabel.Location = New System.Drawing.Point(5, 70)
        Me.AccountLabel.Name = "lblAccount"
        Me.AccountLabel.Size = New System.Drawing.Size(108, 13)
        Me.AccountLabel.TabIndex = 179
        Me.AccountLabel.Text = "Enter account Name:"
        Me.AccountLabel.Visible = False
        '
        'DateRangeRadio
        '
        Me.DateRangeRadio.AutoSize = True
        Me.DateRangeRadio.Location = New System.Drawing.Point(119, 295)
        Me.DateRangeRadio.Name = "optDateRange"
        Me.DateRangeRadio.Size = New System.Drawing.Size(51, 17)
        Me.DateRangeRadio.TabIndex = 8
        Me.DateRangeRadio.Text = "&From:"
        Me.DateRangeRadio.UseVisualStyleBackColor = True
        '
        'AllDatesRadio
        '
        Me.AllDatesRadio.AutoSize = True
        Me.AllDatesRadio.Checked = True
        Me.AllDatesRadio.Location = New System.Drawing.Point(119, 268)
        Me.AllDatesRadio.Name = "optAllDates"
        Me.AllDatesRadio.Size = New System.Drawing.Size(195, 17)
        Me.AllDatesRadio.TabIndex = 7
        Me.AllDatesRadio.TabStop = True
        Me.AllDatesRadio.Text = "&All dates in the application database"
        Me.AllDatesRadio.UseVisualStyleBackColor = True
        '
        'ToDatePicker
        '
        Me.ToDatePicker.CustomFormat = "MM/dd/yyyy"
        Me.ToDatePicker.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.ToDatePicker.Location = New System.Drawing.Point(294, 292)
        Me.ToDatePicker.Name = "dtpToDate"
        Me.ToDatePicker.Size = New System.Drawing.Size(80, 21)
        Me.ToDatePicker.TabIndex = 10
        '
        'FromDatePicker
        '
        Me.FromDatePicker.CustomFormat = "MM/dd/yyyy"
        Me.FromDatePicker.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.FromDatePicker.Location = New System.Drawing.Point(173, 293)
        Me.FromDatePicker.Name = "dtpFromDate"
        Me.FromDatePicker.Size = New System.Drawing.Size(80, 21)
        Me.FromDatePicker.TabIndex = 9
        '
        'lblSpecifyDate
        '
        Me.lblSpecifyDate.AutoSize = True
        Me.lblSpecifyDate.BackColor = System.Drawing.SystemColors.Control
        Me.lblSpecifyDate.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSpecifyDate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSpecifyDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSpecifyDate.Location = New System.Drawing.Point(42, 268)
        Me.lblSpecifyDate.Name = "lblSpecifyDate"
        Me.lblSpecifyDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSpecifyDate.Size = New System.Drawing.Size(65, 13)
        Me.lblSpecifyDate.TabIndex = 0
        Me.lblSpecifyDate.Text = "Date range:"
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.lblTo.BackColor = System.Drawing.SystemColors.Control
        Me.lblTo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTo.Location = New System.Drawing.Point(266, 297)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTo.Size = New System.Drawing.Size(23, 13)
        Me.lblTo.TabIndex = 4
        Me.lblTo.Text = "To:"
        '
        'lblSelected
        '
        Me.lblSelected.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelected.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelected.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelected.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelected.Location = New System.Drawing.Point(8, 142)
        Me.lblSelected.Name = "lblSelected"
        Me.lblSelected.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelected.Size = New System.Drawing.Size(207, 15)
        Me.lblSelected.TabIndex = 185
        Me.lblSelected.Text = "Selected Accounts:"
        Me.lblSelected.Visible = False
        '
        'lvwSelectedAccounts
        '
        Me.lvwSelectedAccounts.BackColor = System.Drawing.SystemColors.Window
        Me.lvwSelectedAccounts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSelectedAccounts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwSelectedAccounts.HideSelection = False
        Me.lvwSelectedAccounts.LabelEdit = True
        Me.lvwSelectedAccounts.Location = New System.Drawing.Point(8, 159)
        Me.lvwSelectedAccounts.Name = "lvwSelectedAccounts"
        Me.lvwSelectedAccounts.Size = New System.Drawing.Size(445, 99)
        Me.lvwSelectedAccounts.TabIndex = 5
        Me.lvwSelectedAccounts.UseCompatibleStateImageBehavior = False
        Me.lvwSelectedAccounts.View = System.Windows.Forms.View.Details
        Me.lvwSelectedAccounts.Visible = False
        '
        'Line2Label
        '
        Me.Line2Label.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Line2Label.Location = New System.Drawing.Point(2, 321)
        Me.Line2Label.Name = "line2"
        Me.Line2Label.Size = New System.Drawing.Size(551, 2)
        Me.Line2Label.TabIndex = 186
        Me.Line2Label.Text = "Label1"
        '
        'RemoveButton
        '
        Me.RemoveButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RemoveButton.Location = New System.Drawing.Point(459, 159)
        Me.RemoveButton.Name = "btnRemove"
        Me.RemoveButton.Size = New System.Drawing.Size(73, 23)
        Me.RemoveButton.TabIndex = 6
        Me.RemoveButton.Text = "Re&move"
        Me.RemoveButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(295, 331)
        Me.ResetButton.Name = "btnReset"
        Me.ResetButton.Size = New System.Drawing.Size(75, 23)
        Me.ResetButton.TabIndex = 12
        Me.ResetButton.Text = "&Reset"
        Me.ResetButton.UseVisualStyleBackColor = True
        Me.ResetButton.Visible = False
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(377, 331)
        Me.OkButton.Name = "btnOk"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 11
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelCommandButton
        '
        Me.CancelCommandButton.Location = New System.Drawing.Point(459, 331)
        Me.CancelCommandButton.Name = "btnCancel"
        Me.CancelCommandButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelCommandButton.TabIndex = 13
        Me.CancelCommandButton.Text = "&Cancel"
        Me.CancelCommandButton.UseVisualStyleBackColor = True
        '
        'UserAcctInfoButton
        '
        Me.UserAcctInfoButton.AutoSize = True
        Me.UserAcctInfoButton.BackColor = System.Drawing.SystemColors.Control
        Me.UserAcctInfoButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.UserAcctInfoButton.FlatAppearance.BorderSize = 0
        Me.UserAcctInfoButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.UserAcctInfoButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.UserAcctInfoButton.Image = CType(resources.GetObject("cmdUserAcctInfo.Image"), System.Drawing.Image)
        Me.UserAcctInfoButton.Location = New System.Drawing.Point(115, 131)
        Me.UserAcctInfoButton.Name = "cmdUserAcctInfo"
        Me.UserAcctInfoButton.Size = New System.Drawing.Size(24, 24)
        Me.UserAcctInfoButton.TabIndex = 4
        Me.UserAcctInfoButton.UseVisualStyleBackColor = False
        Me.UserAcctInfoButton.Visible = False
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderPanel.BackgroundImage = CType(resources.GetObject("Panel2.BackgroundImage"), System.Drawing.Image)
        Me.HeaderPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HeaderPanel.Controls.Add(Me.DescriptionLabel)
        Me.HeaderPanel.Location = New System.Drawing.Point(1, 0)
        Me.HeaderPanel.Name = "Panel2"
        Me.HeaderPanel.Size = New System.Drawing.Size(560, 52)
        Me.HeaderPanel.TabIndex = 192
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DescriptionLabel.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel.Location = New System.Drawing.Point(6, 3)
        Me.DescriptionLabel.Name = "lblDesc"
        Me.DescriptionLabel.Size = New System.Drawing.Size(542, 36)
        Me.DescriptionLabel.TabIndex = 180
        Me.DescriptionLabel.Text = "Generate report by specifying a date range and specific user account(s)."
        '
        'BrowseButton
        '
        Me.BrowseButton.Location = New System.Drawing.Point(414, 65)
        Me.BrowseButton.Name = "btnAddFrm"
        Me.BrowseButton.Size = New System.Drawing.Size(128, 23)
        Me.BrowseButton.TabIndex = 3
        Me.BrowseButton.Text = "B&rowse and Select..."
        Me.BrowseButton.UseVisualStyleBackColor = True
        Me.BrowseButton.Visible = False
        '
        'ExampleAccountsLabel
        '
        Me.ExampleAccountsLabel.AutoSize = True
        Me.ExampleAccountsLabel.Location = New System.Drawing.Point(116, 93)
        Me.ExampleAccountsLabel.Name = "lblExampleAccounts"
        Me.ExampleAccountsLabel.Size = New System.Drawing.Size(301, 52)
        Me.ExampleAccountsLabel.TabIndex = 193
        Me.ExampleAccountsLabel.Text = resources.GetString("lblExampleAccounts.Text")
        Me.ExampleAccountsLabel.Visible = False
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
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.ControlLightLight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.Desktop
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.SelectedAccountsGrid.DefaultCellStyle = DataGridViewCellStyle1
        Me.SelectedAccountsGrid.GridColor = System.Drawing.SystemColors.ControlLightLight
        Me.SelectedAccountsGrid.Location = New System.Drawing.Point(8, 62)
        Me.SelectedAccountsGrid.Name = "grdSelectedAccounts"
        Me.SelectedAccountsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.SelectedAccountsGrid.Size = New System.Drawing.Size(534, 202)
        Me.SelectedAccountsGrid.TabIndex = 194
        '
        'frmUserAccRptCriteria
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(553, 362)
        Me.Controls.Add(Me.SelectedAccountsGrid)
        Me.Controls.Add(Me.ExampleAccountsLabel)
        Me.Controls.Add(Me.BrowseButton)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Controls.Add(Me.UserAcctInfoButton)
        Me.Controls.Add(Me.CancelCommandButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.ResetButton)
        Me.Controls.Add(Me.RemoveButton)
        Me.Controls.Add(Me.Line2Label)
        Me.Controls.Add(Me.lblSelected)
        Me.Controls.Add(Me.lvwSelectedAccounts)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.AccountNameTextBox)
        Me.Controls.Add(Me.AccountLabel)
        Me.Controls.Add(Me.DateRangeRadio)
        Me.Controls.Add(Me.AllDatesRadio)
        Me.Controls.Add(Me.ToDatePicker)
        Me.Controls.Add(Me.FromDatePicker)
        Me.Controls.Add(Me.lblSpecifyDate)
        Me.Controls.Add(Me.lblTo)
        Me.Controls.Add(Me.Line1Label)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUserAccRptCriteria"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Report Criteria"
        Me.HeaderPanel.ResumeLayout(False)
        CType(Me.SelectedAccountsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Line1Label As System.Windows.Forms.Label
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents AccountNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents AccountLabel As System.Windows.Forms.Label
    Friend WithEvents DateRangeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AllDatesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ToDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents FromDatePicker As System.Windows.Forms.DateTimePicker
    Public WithEvents lblSpecifyDate As System.Windows.Forms.Label
    Public WithEvents lblTo As System.Windows.Forms.Label
    Public WithEvents lblSelected As System.Windows.Forms.Label
    Public WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Friend WithEvents Line2Label As System.Windows.Forms.Label
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelCommandButton As System.Windows.Forms.Button
    Friend WithEvents UserAcctInfoButton As System.Windows.Forms.Button
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ToolTipHelper As System.Windows.Forms.ToolTip
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents ExampleAccountsLabel As System.Windows.Forms.Label
    Friend WithEvents SelectedAccountsGrid As System.Windows.Forms.DataGridView

End Class
End Namespace
