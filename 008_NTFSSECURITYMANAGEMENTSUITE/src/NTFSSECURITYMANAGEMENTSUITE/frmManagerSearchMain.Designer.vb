Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmManagerSearchMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmManagerSearchMain))
        Me.RootContainer = New System.Windows.Forms.SplitContainer()
        Me.SubContainer = New System.Windows.Forms.SplitContainer()
        Me.lstSavedReports = New System.Windows.Forms.ListView()
        Me.ReportNameColumn = New System.Windows.Forms.ColumnHeader()
        Me.DescriptionColumn = New System.Windows.Forms.ColumnHeader()
        Me.ReportImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.BannerPanel = New System.Windows.Forms.Panel()
        Me.BannerPictureBox = New System.Windows.Forms.PictureBox()
        Me.BannerLabel = New System.Windows.Forms.Label()
        Me.OptionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.GenerateButton = New System.Windows.Forms.Button()
        Me.DeleteButton = New System.Windows.Forms.Button()
        Me.DetailsButton = New System.Windows.Forms.Button()
        Me.EditButton = New System.Windows.Forms.Button()
        Me.RootContainer.Panel1.SuspendLayout()
        Me.RootContainer.SuspendLayout()
        Me.SubContainer.Panel1.SuspendLayout()
        Me.SubContainer.Panel2.SuspendLayout()
        Me.SubContainer.SuspendLayout()
        Me.BannerPanel.SuspendLayout()
        CType(Me.BannerPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RootContainer
        '
        Me.RootContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RootContainer.Location = New System.Drawing.Point(0, 0)
        Me.RootContainer.Name = "RootContainer"
        Me.RootContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'RootContainer.Panel1
        '
        Me.RootContainer.Panel1.Controls.Add(Me.SubContainer)
        Me.RootContainer.Panel2Collapsed = True
        Me.RootContainer.Size = New System.Drawing.Size(511, 348)
        Me.RootContainer.SplitterDistance = 319
        Me.RootContainer.TabIndex = 0
        '
        'SubContainer
        '
        Me.SubContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SubContainer.IsSplitterFixed = True
        Me.SubContainer.Location = New System.Drawing.Point(0, 0)
        Me.SubContainer.Name = "SubContainer"
        Me.SubContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SubContainer.Panel1
        '
        Me.SubContainer.Panel1.Controls.Add(Me.lstSavedReports)
        Me.SubContainer.Panel1.Controls.Add(Me.BannerPanel)
        '
        'SubContainer.Panel2
        '
        Me.SubContainer.Panel2.Controls.Add(Me.OptionsGroupBox)
        Me.SubContainer.Panel2.Controls.Add(Me.CloseButton)
        Me.SubContainer.Panel2.Controls.Add(Me.GenerateButton)
        Me.SubContainer.Panel2.Controls.Add(Me.DeleteButton)
        Me.SubContainer.Panel2.Controls.Add(Me.DetailsButton)
        Me.SubContainer.Panel2.Controls.Add(Me.EditButton)
        Me.SubContainer.Size = New System.Drawing.Size(511, 348)
        Me.SubContainer.SplitterDistance = 311
        Me.SubContainer.TabIndex = 0
        '
        'lstSavedReports
        '
        Me.lstSavedReports.BackColor = System.Drawing.SystemColors.Menu
        Me.lstSavedReports.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ReportNameColumn, Me.DescriptionColumn})
        Me.lstSavedReports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstSavedReports.FullRowSelect = True
        Me.lstSavedReports.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstSavedReports.HideSelection = False
        Me.lstSavedReports.LabelWrap = False
        Me.lstSavedReports.Location = New System.Drawing.Point(0, 60)
        Me.lstSavedReports.MultiSelect = False
        Me.lstSavedReports.Name = "lstSavedReports"
        Me.lstSavedReports.Size = New System.Drawing.Size(511, 251)
        Me.lstSavedReports.SmallImageList = Me.ReportImageList
        Me.lstSavedReports.TabIndex = 1
        Me.lstSavedReports.UseCompatibleStateImageBehavior = False
        Me.lstSavedReports.View = System.Windows.Forms.View.Details
        '
        'ReportNameColumn
        '
        Me.ReportNameColumn.Text = "Search Name"
        Me.ReportNameColumn.Width = 218
        '
        'DescriptionColumn
        '
        Me.DescriptionColumn.Text = "Search Description"
        Me.DescriptionColumn.Width = 324
        '
        'ReportImageList
        '
        Me.ReportImageList.ImageStream = CType(resources.GetObject("imgreport.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ReportImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ReportImageList.Images.SetKeyName(0, "report")
        Me.ReportImageList.Images.SetKeyName(1, "report2")
        Me.ReportImageList.Images.SetKeyName(2, "report1")
        '
        'BannerPanel
        '
        Me.BannerPanel.BackColor = System.Drawing.SystemColors.Window
        Me.BannerPanel.Controls.Add(Me.BannerPictureBox)
        Me.BannerPanel.Controls.Add(Me.BannerLabel)
        Me.BannerPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.BannerPanel.Location = New System.Drawing.Point(0, 0)
        Me.BannerPanel.Name = "pnlBanner"
        Me.BannerPanel.Size = New System.Drawing.Size(511, 60)
        Me.BannerPanel.TabIndex = 0
        '
        'BannerPictureBox
        '
        Me.BannerPictureBox.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.BannerPictureBox.Location = New System.Drawing.Point(461, 3)
        Me.BannerPictureBox.Name = "PictureBox1"
        Me.BannerPictureBox.Size = New System.Drawing.Size(44, 45)
        Me.BannerPictureBox.TabIndex = 1
        Me.BannerPictureBox.TabStop = False
        '
        'BannerLabel
        '
        Me.BannerLabel.Location = New System.Drawing.Point(3, 3)
        Me.BannerLabel.Name = "lblBanner"
        Me.BannerLabel.Size = New System.Drawing.Size(452, 57)
        Me.BannerLabel.TabIndex = 0
        Me.BannerLabel.Text = resources.GetString("lblBanner.Text")
        '
        'OptionsGroupBox
        '
        Me.OptionsGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.OptionsGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.OptionsGroupBox.Name = "GroupBox1"
        Me.OptionsGroupBox.Size = New System.Drawing.Size(511, 3)
        Me.OptionsGroupBox.TabIndex = 4
        Me.OptionsGroupBox.TabStop = False
        Me.OptionsGroupBox.Text = "GroupBox1"
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(430, 8)
        Me.CloseButton.Name = "cmdClose"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 0
        Me.CloseButton.Text = "&Close"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'GenerateButton
        '
        Me.GenerateButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GenerateButton.Location = New System.Drawing.Point(187, 7)
        Me.GenerateButton.Name = "cmdGenerate"
        Me.GenerateButton.Size = New System.Drawing.Size(75, 23)
        Me.GenerateButton.TabIndex = 1
        Me.GenerateButton.Text = "&Run"
        Me.GenerateButton.UseVisualStyleBackColor = True
        '
        'DeleteButton
        '
        Me.DeleteButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DeleteButton.Location = New System.Drawing.Point(268, 7)
        Me.DeleteButton.Name = "CmdDelete"
        Me.DeleteButton.Size = New System.Drawing.Size(75, 23)
        Me.DeleteButton.TabIndex = 3
        Me.DeleteButton.Text = "&Delete"
        Me.DeleteButton.UseVisualStyleBackColor = True
        '
        'DetailsButton
        '
        Me.DetailsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DetailsButton.Location = New System.Drawing.Point(349, 7)
        Me.DetailsButton.Name = "CmdDetails"
        Me.DetailsButton.Size = New System.Drawing.Size(75, 23)
        Me.DetailsButton.TabIndex = 1
        Me.DetailsButton.Text = "&View Details"
        Me.DetailsButton.UseVisualStyleBackColor = True
        '
        'EditButton
        '
        Me.EditButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EditButton.Location = New System.Drawing.Point(106, 7)
        Me.EditButton.Name = "cmdEdit"
        Me.EditButton.Size = New System.Drawing.Size(75, 23)
        Me.EditButton.TabIndex = 0
        Me.EditButton.Text = "&Edit"
        Me.EditButton.UseVisualStyleBackColor = True
        '
        'frmSearchMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(511, 348)
        Me.Controls.Add(Me.RootContainer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSearchMain"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Power Search Reports"
        Me.RootContainer.Panel1.ResumeLayout(False)
        Me.RootContainer.ResumeLayout(False)
        Me.SubContainer.Panel1.ResumeLayout(False)
        Me.SubContainer.Panel2.ResumeLayout(False)
        Me.SubContainer.ResumeLayout(False)
        Me.BannerPanel.ResumeLayout(False)
        CType(Me.BannerPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RootContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents SubContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents DeleteButton As System.Windows.Forms.Button
    Friend WithEvents DetailsButton As System.Windows.Forms.Button
    Friend WithEvents EditButton As System.Windows.Forms.Button
    Friend WithEvents GenerateButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents BannerPanel As System.Windows.Forms.Panel
    Friend WithEvents ReportNameColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents DescriptionColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents BannerLabel As System.Windows.Forms.Label
    Friend WithEvents BannerPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents ReportImageList As System.Windows.Forms.ImageList
    Friend WithEvents OptionsGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents lstSavedReports As System.Windows.Forms.ListView

End Class
End Namespace
