Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccountFilter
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccountFilter))
        Me.ButtonsLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.MainSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.ListSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.SelectionLabel = New System.Windows.Forms.Label()
        Me.HeaderPicture = New System.Windows.Forms.PictureBox()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.FindLabel = New System.Windows.Forms.ToolStripLabel()
        Me.SearchKeyTextBox = New System.Windows.Forms.ToolStripTextBox()
        Me.FindButton = New System.Windows.Forms.ToolStripButton()
        Me.Separator = New System.Windows.Forms.ToolStripSeparator()
        Me.ClearButton = New System.Windows.Forms.ToolStripButton()
        Me.NoItemLabel = New System.Windows.Forms.Label()
        Me.AccountsGrid = New System.Windows.Forms.DataGridView()
        Me.FilterGroup = New System.Windows.Forms.GroupBox()
        Me.ButtonsLayoutPanel.SuspendLayout()
        Me.MainSplitContainer.Panel1.SuspendLayout()
        Me.MainSplitContainer.Panel2.SuspendLayout()
        Me.MainSplitContainer.SuspendLayout()
        Me.ListSplitContainer.Panel1.SuspendLayout()
        Me.ListSplitContainer.Panel2.SuspendLayout()
        Me.ListSplitContainer.SuspendLayout()
        CType(Me.HeaderPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainToolStrip.SuspendLayout()
        CType(Me.AccountsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonsLayoutPanel
        '
        Me.ButtonsLayoutPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonsLayoutPanel.ColumnCount = 2
        Me.ButtonsLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonsLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonsLayoutPanel.Controls.Add(Me.OkButton, 0, 0)
        Me.ButtonsLayoutPanel.Controls.Add(Me.CancelButton, 1, 0)
        Me.ButtonsLayoutPanel.Location = New System.Drawing.Point(277, 287)
        Me.ButtonsLayoutPanel.Name = "TableLayoutPanel1"
        Me.ButtonsLayoutPanel.RowCount = 1
        Me.ButtonsLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonsLayoutPanel.Size = New System.Drawing.Size(146, 29)
        Me.ButtonsLayoutPanel.TabIndex = 0
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Location = New System.Drawing.Point(3, 3)
        Me.OkButton.Name = "OK_Button"
        Me.OkButton.Size = New System.Drawing.Size(67, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "OK"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(76, 3)
        Me.CancelButton.Name = "Cancel_Button"
        Me.CancelButton.Size = New System.Drawing.Size(67, 23)
        Me.CancelButton.TabIndex = 1
        Me.CancelButton.Text = "Cancel"
        '
        'MainSplitContainer
        '
        Me.MainSplitContainer.IsSplitterFixed = True
        Me.MainSplitContainer.Location = New System.Drawing.Point(3, 2)
        Me.MainSplitContainer.Name = "SplitContainer1"
        Me.MainSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'MainSplitContainer.Panel1
        '
        Me.MainSplitContainer.Panel1.Controls.Add(Me.ListSplitContainer)
        '
        'MainSplitContainer.Panel2
        '
        Me.MainSplitContainer.Panel2.Controls.Add(Me.NoItemLabel)
        Me.MainSplitContainer.Panel2.Controls.Add(Me.AccountsGrid)
        Me.MainSplitContainer.Size = New System.Drawing.Size(420, 269)
        Me.MainSplitContainer.SplitterDistance = 63
        Me.MainSplitContainer.TabIndex = 1
        '
        'ListSplitContainer
        '
        Me.ListSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListSplitContainer.IsSplitterFixed = True
        Me.ListSplitContainer.Location = New System.Drawing.Point(0, 0)
        Me.ListSplitContainer.Name = "SplitContainer2"
        Me.ListSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'ListSplitContainer.Panel1
        '
        Me.ListSplitContainer.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.ListSplitContainer.Panel1.Controls.Add(Me.SelectionLabel)
        Me.ListSplitContainer.Panel1.Controls.Add(Me.HeaderPicture)
        '
        'ListSplitContainer.Panel2
        '
        Me.ListSplitContainer.Panel2.Controls.Add(Me.MainToolStrip)
        Me.ListSplitContainer.Size = New System.Drawing.Size(420, 63)
        Me.ListSplitContainer.SplitterDistance = 34
        Me.ListSplitContainer.TabIndex = 0
        '
        'SelectionLabel
        '
        Me.SelectionLabel.BackColor = System.Drawing.SystemColors.Window
        Me.SelectionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SelectionLabel.Location = New System.Drawing.Point(35, 0)
        Me.SelectionLabel.Name = "Label1"
        Me.SelectionLabel.Size = New System.Drawing.Size(385, 34)
        Me.SelectionLabel.TabIndex = 2
        Me.SelectionLabel.Text = "Select the desired user/group accounts for which the report has to be generated."
        '
        'HeaderPicture
        '
        Me.HeaderPicture.Dock = System.Windows.Forms.DockStyle.Left
        Me.HeaderPicture.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.HeaderPicture.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPicture.Name = "PictureBox1"
        Me.HeaderPicture.Size = New System.Drawing.Size(35, 34)
        Me.HeaderPicture.TabIndex = 1
        Me.HeaderPicture.TabStop = False
        '
        'MainToolStrip
        '
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FindLabel, Me.SearchKeyTextBox, Me.FindButton, Me.Separator, Me.ClearButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "tbrMainTollsstrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(420, 25)
        Me.MainToolStrip.TabIndex = 0
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'FindLabel
        '
        Me.FindLabel.Name = "ToolStripLabel1"
        Me.FindLabel.Size = New System.Drawing.Size(31, 22)
        Me.FindLabel.Text = "Find:"
        '
        'SearchKeyTextBox
        '
        Me.SearchKeyTextBox.Name = "tstxtSearchkey"
        Me.SearchKeyTextBox.Size = New System.Drawing.Size(100, 25)
        '
        'FindButton
        '
        Me.FindButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FindButton.Image = CType(resources.GetObject("tsbFind.Image"), System.Drawing.Image)
        Me.FindButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FindButton.Name = "tsbFind"
        Me.FindButton.Size = New System.Drawing.Size(23, 22)
        Me.FindButton.Text = "Find"
        '
        'Separator
        '
        Me.Separator.Name = "ToolStripSeparator1"
        Me.Separator.Size = New System.Drawing.Size(6, 25)
        '
        'ClearButton
        '
        Me.ClearButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ClearButton.Image = CType(resources.GetObject("tsbClear.Image"), System.Drawing.Image)
        Me.ClearButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ClearButton.Name = "tsbClear"
        Me.ClearButton.Size = New System.Drawing.Size(36, 22)
        Me.ClearButton.Text = "Clear"
        '
        'NoItemLabel
        '
        Me.NoItemLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NoItemLabel.AutoSize = True
        Me.NoItemLabel.BackColor = System.Drawing.SystemColors.Menu
        Me.NoItemLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NoItemLabel.Location = New System.Drawing.Point(114, 27)
        Me.NoItemLabel.Name = "lblnoitem"
        Me.NoItemLabel.Size = New System.Drawing.Size(193, 13)
        Me.NoItemLabel.TabIndex = 1
        Me.NoItemLabel.Text = "There are no accounts to select."
        '
        'AccountsGrid
        '
        Me.AccountsGrid.AllowUserToAddRows = False
        Me.AccountsGrid.AllowUserToDeleteRows = False
        Me.AccountsGrid.AllowUserToResizeRows = False
        Me.AccountsGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.AccountsGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.AccountsGrid.BackgroundColor = System.Drawing.SystemColors.Menu
        Me.AccountsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountsGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.AccountsGrid.Location = New System.Drawing.Point(0, 0)
        Me.AccountsGrid.Name = "dgAccounts"
        Me.AccountsGrid.ReadOnly = True
        Me.AccountsGrid.RowHeadersVisible = False
        Me.AccountsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.AccountsGrid.Size = New System.Drawing.Size(420, 202)
        Me.AccountsGrid.TabIndex = 0
        '
        'FilterGroup
        '
        Me.FilterGroup.Location = New System.Drawing.Point(0, 277)
        Me.FilterGroup.Name = "GroupBox1"
        Me.FilterGroup.Size = New System.Drawing.Size(424, 4)
        Me.FilterGroup.TabIndex = 2
        Me.FilterGroup.TabStop = False
        '
        'frmAccountFilter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(424, 315)
        Me.Controls.Add(Me.FilterGroup)
        Me.Controls.Add(Me.MainSplitContainer)
        Me.Controls.Add(Me.ButtonsLayoutPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccountFilter"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Accounts Selection"
        Me.ButtonsLayoutPanel.ResumeLayout(False)
        Me.MainSplitContainer.Panel1.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.ResumeLayout(False)
        Me.MainSplitContainer.Panel2.PerformLayout()
        Me.MainSplitContainer.ResumeLayout(False)
        Me.ListSplitContainer.Panel1.ResumeLayout(False)
        Me.ListSplitContainer.Panel2.ResumeLayout(False)
        Me.ListSplitContainer.Panel2.PerformLayout()
        Me.ListSplitContainer.ResumeLayout(False)
        CType(Me.HeaderPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        CType(Me.AccountsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonsLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ListSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents FindLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents SearchKeyTextBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents FindButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ClearButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AccountsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents SelectionLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderPicture As System.Windows.Forms.PictureBox
    Friend WithEvents NoItemLabel As System.Windows.Forms.Label
    Friend WithEvents FilterGroup As System.Windows.Forms.GroupBox
End Class
End Namespace
