Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompareWizard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCompareWizard))
        Me.info = New System.Windows.Forms.ToolTip(Me.components)
        Me.HintToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SecondaryToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.HeaderImage = New System.Windows.Forms.PictureBox()
        Me.TopSeparator = New System.Windows.Forms.TableLayoutPanel()
        Me.BottomSeparator = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.pnlCompareSelection = New System.Windows.Forms.Panel()
        Me.CompareExportButton = New System.Windows.Forms.Button()
        Me.CompareSharesButton = New System.Windows.Forms.Button()
        Me.CompareSharesRadio = New System.Windows.Forms.RadioButton()
        Me.CompareExportRadio = New System.Windows.Forms.RadioButton()
        Me.pnlCompareShares = New System.Windows.Forms.Panel()
        Me.EditLevelsButton = New System.Windows.Forms.Button()
        Me.chkExclude = New System.Windows.Forms.CheckBox()
        Me.chkSubFolders = New System.Windows.Forms.CheckBox()
        Me.BrowseCompareButton = New System.Windows.Forms.Button()
        Me.CompareTextBox = New System.Windows.Forms.TextBox()
        Me.CompareLabel = New System.Windows.Forms.Label()
        Me.BrowseBaseButton = New System.Windows.Forms.Button()
        Me.txtBase = New System.Windows.Forms.TextBox()
        Me.BaseLabel = New System.Windows.Forms.Label()
        Me.ExportPanel = New System.Windows.Forms.Panel()
        Me.exportButton = New System.Windows.Forms.Button()
        Me.cmdEditFolder = New System.Windows.Forms.Button()
        Me.ExcludeInheritanceExportCheck = New System.Windows.Forms.CheckBox()
        Me.IncludeSubExportCheck = New System.Windows.Forms.CheckBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.ExportFileTextBox = New System.Windows.Forms.TextBox()
        Me.ExportFileLabel = New System.Windows.Forms.Label()
        Me.btnAdd2 = New System.Windows.Forms.Button()
        Me.txtFolderPath = New System.Windows.Forms.TextBox()
        Me.BaseShareLabel = New System.Windows.Forms.Label()
        CType(Me.HeaderImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCompareSelection.SuspendLayout()
        Me.pnlCompareShares.SuspendLayout()
        Me.ExportPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderImage
        '
        Me.HeaderImage.BackColor = System.Drawing.Color.White
        Me.HeaderImage.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderImage.Location = New System.Drawing.Point(0, 0)
        Me.HeaderImage.Name = "PictureBox1"
        Me.HeaderImage.Size = New System.Drawing.Size(611, 70)
        Me.HeaderImage.TabIndex = 11
        Me.HeaderImage.TabStop = False
        '
        'TopSeparator
        '
        Me.TopSeparator.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.TopSeparator.ColumnCount = 1
        Me.TopSeparator.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TopSeparator.Location = New System.Drawing.Point(0, 238)
        Me.TopSeparator.Name = "Sep2"
        Me.TopSeparator.RowCount = 1
        Me.TopSeparator.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TopSeparator.Size = New System.Drawing.Size(645, 3)
        Me.TopSeparator.TabIndex = 12
        '
        'BottomSeparator
        '
        Me.BottomSeparator.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.OutsetPartial
        Me.BottomSeparator.ColumnCount = 1
        Me.BottomSeparator.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.BottomSeparator.Location = New System.Drawing.Point(0, 72)
        Me.BottomSeparator.Name = "TableLayoutPanel1"
        Me.BottomSeparator.RowCount = 1
        Me.BottomSeparator.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.BottomSeparator.Size = New System.Drawing.Size(645, 3)
        Me.BottomSeparator.TabIndex = 13
        '
        'cmdOk
        '
        Me.cmdOk.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.Location = New System.Drawing.Point(375, 247)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(73, 25)
        Me.cmdOk.TabIndex = 14
        Me.cmdOk.Text = "&OK"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(454, 247)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 25)
        Me.cmdCancel.TabIndex = 15
        Me.cmdCancel.Text = "&Next"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.Location = New System.Drawing.Point(533, 247)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(73, 25)
        Me.cmdClose.TabIndex = 16
        Me.cmdClose.Text = "&Cancel"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.Color.White
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.Location = New System.Drawing.Point(1, 0)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.Size = New System.Drawing.Size(605, 29)
        Me.lblBanner.TabIndex = 17
        Me.lblBanner.Text = "Label1"
        Me.lblBanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.BackColor = System.Drawing.Color.White
        Me.DescriptionLabel.Location = New System.Drawing.Point(10, 30)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(576, 40)
        Me.DescriptionLabel.TabIndex = 18
        Me.DescriptionLabel.Text = "Label2"
        '
        'pnlCompareSelection
        '
        Me.pnlCompareSelection.Controls.Add(Me.CompareExportButton)
        Me.pnlCompareSelection.Controls.Add(Me.CompareSharesButton)
        Me.pnlCompareSelection.Controls.Add(Me.CompareSharesRadio)
        Me.pnlCompareSelection.Controls.Add(Me.CompareExportRadio)
        Me.pnlCompareSelection.Location = New System.Drawing.Point(0, 80)
        Me.pnlCompareSelection.Name = "pnlCompareSelection"
        Me.pnlCompareSelection.Size = New System.Drawing.Size(604, 152)
        Me.pnlCompareSelection.TabIndex = 19
        '
        'CompareExportButton
        '
        Me.CompareExportButton.AutoSize = True
        Me.CompareExportButton.BackColor = System.Drawing.SystemColors.Control
        Me.CompareExportButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CompareExportButton.FlatAppearance.BorderSize = 0
        Me.CompareExportButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.CompareExportButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CompareExportButton.Image = CType(resources.GetObject("cmdCompareExport.Image"), System.Drawing.Image)
        Me.CompareExportButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CompareExportButton.Location = New System.Drawing.Point(426, 77)
        Me.CompareExportButton.Name = "cmdCompareExport"
        Me.CompareExportButton.Size = New System.Drawing.Size(22, 22)
        Me.CompareExportButton.TabIndex = 156
        Me.CompareExportButton.UseVisualStyleBackColor = False
        '
        'CompareSharesButton
        '
        Me.CompareSharesButton.AutoSize = True
        Me.CompareSharesButton.BackColor = System.Drawing.SystemColors.Control
        Me.CompareSharesButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CompareSharesButton.FlatAppearance.BorderSize = 0
        Me.CompareSharesButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.CompareSharesButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CompareSharesButton.Image = CType(resources.GetObject("cmdCompareShares.Image"), System.Drawing.Image)
        Me.CompareSharesButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CompareSharesButton.Location = New System.Drawing.Point(223, 34)
        Me.CompareSharesButton.Name = "cmdCompareShares"
        Me.CompareSharesButton.Size = New System.Drawing.Size(22, 22)
        Me.CompareSharesButton.TabIndex = 155
        Me.CompareSharesButton.UseVisualStyleBackColor = False
        '
        'CompareSharesRadio
        '
        Me.CompareSharesRadio.AutoSize = True
        Me.CompareSharesRadio.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompareSharesRadio.Location = New System.Drawing.Point(82, 34)
        Me.CompareSharesRadio.Name = "rdobtnCompareShares"
        Me.CompareSharesRadio.Size = New System.Drawing.Size(144, 17)
        Me.CompareSharesRadio.TabIndex = 3
        Me.CompareSharesRadio.TabStop = True
        Me.CompareSharesRadio.Text = "C&ompare ACLs of folders"
        Me.CompareSharesRadio.UseVisualStyleBackColor = True
        '
        'CompareExportRadio
        '
        Me.CompareExportRadio.AutoSize = True
        Me.CompareExportRadio.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompareExportRadio.Location = New System.Drawing.Point(82, 80)
        Me.CompareExportRadio.Name = "rdobtnCompareExport"
        Me.CompareExportRadio.Size = New System.Drawing.Size(350, 17)
        Me.CompareExportRadio.TabIndex = 2
        Me.CompareExportRadio.TabStop = True
        Me.CompareExportRadio.Text = "Co&mpare ACLs of a folder with exported ACL data of another folder"
        Me.CompareExportRadio.UseVisualStyleBackColor = True
        '
        'pnlCompareShares
        '
        Me.pnlCompareShares.Controls.Add(Me.EditLevelsButton)
        Me.pnlCompareShares.Controls.Add(Me.chkExclude)
        Me.pnlCompareShares.Controls.Add(Me.chkSubFolders)
        Me.pnlCompareShares.Controls.Add(Me.BrowseCompareButton)
        Me.pnlCompareShares.Controls.Add(Me.CompareTextBox)
        Me.pnlCompareShares.Controls.Add(Me.CompareLabel)
        Me.pnlCompareShares.Controls.Add(Me.BrowseBaseButton)
        Me.pnlCompareShares.Controls.Add(Me.txtBase)
        Me.pnlCompareShares.Controls.Add(Me.BaseLabel)
        Me.pnlCompareShares.Location = New System.Drawing.Point(0, 80)
        Me.pnlCompareShares.Name = "pnlCompareShares"
        Me.pnlCompareShares.Size = New System.Drawing.Size(604, 152)
        Me.pnlCompareShares.TabIndex = 20
        '
        'EditLevelsButton
        '
        Me.EditLevelsButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EditLevelsButton.Location = New System.Drawing.Point(464, 93)
        Me.EditLevelsButton.Name = "cmdEdit"
        Me.EditLevelsButton.Size = New System.Drawing.Size(122, 23)
        Me.EditLevelsButton.TabIndex = 23
        Me.EditLevelsButton.Text = "&Set sub-folder levels"
        Me.EditLevelsButton.UseVisualStyleBackColor = True
        '
        'chkExclude
        '
        Me.chkExclude.AutoSize = True
        Me.chkExclude.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkExclude.Location = New System.Drawing.Point(24, 114)
        Me.chkExclude.Name = "chkExclude"
        Me.chkExclude.Size = New System.Drawing.Size(166, 17)
        Me.chkExclude.TabIndex = 22
        Me.chkExclude.Text = "E&xclude inherited permissions" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.chkExclude.UseVisualStyleBackColor = True
        '
        'chkSubFolders
        '
        Me.chkSubFolders.AutoSize = True
        Me.chkSubFolders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSubFolders.Location = New System.Drawing.Point(24, 91)
        Me.chkSubFolders.Name = "chkSubFolders"
        Me.chkSubFolders.Size = New System.Drawing.Size(118, 17)
        Me.chkSubFolders.TabIndex = 21
        Me.chkSubFolders.Text = "&Include sub-folders"
        Me.chkSubFolders.UseVisualStyleBackColor = True
        '
        'BrowseCompareButton
        '
        Me.BrowseCompareButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BrowseCompareButton.Location = New System.Drawing.Point(533, 50)
        Me.BrowseCompareButton.Name = "btAdd1"
        Me.BrowseCompareButton.Size = New System.Drawing.Size(53, 23)
        Me.BrowseCompareButton.TabIndex = 6
        Me.BrowseCompareButton.Text = "Bro&wse"
        Me.BrowseCompareButton.UseVisualStyleBackColor = True
        '
        'CompareTextBox
        '
        Me.CompareTextBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.CompareTextBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.CompareTextBox.Location = New System.Drawing.Point(147, 50)
        Me.CompareTextBox.Name = "txtCompare"
        Me.CompareTextBox.Size = New System.Drawing.Size(380, 20)
        Me.CompareTextBox.TabIndex = 5
        '
        'CompareLabel
        '
        Me.CompareLabel.AutoSize = True
        Me.CompareLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompareLabel.Location = New System.Drawing.Point(47, 52)
        Me.CompareLabel.Name = "lblCompare"
        Me.CompareLabel.Size = New System.Drawing.Size(98, 13)
        Me.CompareLabel.TabIndex = 4
        Me.CompareLabel.Text = "Folder to compare:"
        '
        'BrowseBaseButton
        '
        Me.BrowseBaseButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BrowseBaseButton.Location = New System.Drawing.Point(533, 17)
        Me.BrowseBaseButton.Name = "btnAdd0"
        Me.BrowseBaseButton.Size = New System.Drawing.Size(53, 23)
        Me.BrowseBaseButton.TabIndex = 3
        Me.BrowseBaseButton.Text = "B&rowse"
        Me.BrowseBaseButton.UseVisualStyleBackColor = True
        '
        'txtBase
        '
        Me.txtBase.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtBase.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.txtBase.Location = New System.Drawing.Point(147, 17)
        Me.txtBase.Name = "txtBase"
        Me.txtBase.Size = New System.Drawing.Size(380, 20)
        Me.txtBase.TabIndex = 2
        '
        'BaseLabel
        '
        Me.BaseLabel.AutoSize = True
        Me.BaseLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BaseLabel.Location = New System.Drawing.Point(12, 21)
        Me.BaseLabel.Name = "lblBase"
        Me.BaseLabel.Size = New System.Drawing.Size(133, 13)
        Me.BaseLabel.TabIndex = 1
        Me.BaseLabel.Text = "Baseline reference Folder:"
        '
        'ExportPanel
        '
        Me.ExportPanel.Controls.Add(Me.exportButton)
        Me.ExportPanel.Controls.Add(Me.cmdEditFolder)
        Me.ExportPanel.Controls.Add(Me.ExcludeInheritanceExportCheck)
        Me.ExportPanel.Controls.Add(Me.IncludeSubExportCheck)
        Me.ExportPanel.Controls.Add(Me.btnBrowse)
        Me.ExportPanel.Controls.Add(Me.ExportFileTextBox)
        Me.ExportPanel.Controls.Add(Me.ExportFileLabel)
        Me.ExportPanel.Controls.Add(Me.btnAdd2)
        Me.ExportPanel.Controls.Add(Me.txtFolderPath)
        Me.ExportPanel.Controls.Add(Me.BaseShareLabel)
        Me.ExportPanel.Location = New System.Drawing.Point(0, 80)
        Me.ExportPanel.Name = "pnlCompareExport"
        Me.ExportPanel.Size = New System.Drawing.Size(604, 152)
        Me.ExportPanel.TabIndex = 21
        '
        'exportButton
        '
        Me.exportButton.AutoSize = True
        Me.exportButton.BackColor = System.Drawing.SystemColors.Control
        Me.exportButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.exportButton.FlatAppearance.BorderSize = 0
        Me.exportButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.exportButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.exportButton.Image = CType(resources.GetObject("exportButton.Image"), System.Drawing.Image)
        Me.exportButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.exportButton.Location = New System.Drawing.Point(577, 53)
        Me.exportButton.Name = "exportButton"
        Me.exportButton.Size = New System.Drawing.Size(22, 22)
        Me.exportButton.TabIndex = 192
        Me.exportButton.UseVisualStyleBackColor = False
        '
        'cmdEditFolder
        '
        Me.cmdEditFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditFolder.Location = New System.Drawing.Point(454, 97)
        Me.cmdEditFolder.Name = "cmdEditFolder"
        Me.cmdEditFolder.Size = New System.Drawing.Size(122, 23)
        Me.cmdEditFolder.TabIndex = 13
        Me.cmdEditFolder.Text = "Set sub-folder &levels" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.cmdEditFolder.UseVisualStyleBackColor = True
        '
        'ExcludeInheritanceExportCheck
        '
        Me.ExcludeInheritanceExportCheck.AutoSize = True
        Me.ExcludeInheritanceExportCheck.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExcludeInheritanceExportCheck.Location = New System.Drawing.Point(15, 120)
        Me.ExcludeInheritanceExportCheck.Name = "chkExcludeInheritance"
        Me.ExcludeInheritanceExportCheck.Size = New System.Drawing.Size(166, 17)
        Me.ExcludeInheritanceExportCheck.TabIndex = 12
        Me.ExcludeInheritanceExportCheck.Text = "E&xclude inherited permissions" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.ExcludeInheritanceExportCheck.UseVisualStyleBackColor = True
        '
        'IncludeSubExportCheck
        '
        Me.IncludeSubExportCheck.AutoSize = True
        Me.IncludeSubExportCheck.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IncludeSubExportCheck.Location = New System.Drawing.Point(15, 97)
        Me.IncludeSubExportCheck.Name = "chkIncludeSub"
        Me.IncludeSubExportCheck.Size = New System.Drawing.Size(118, 17)
        Me.IncludeSubExportCheck.TabIndex = 11
        Me.IncludeSubExportCheck.Text = "&Include sub-folders"
        Me.IncludeSubExportCheck.UseVisualStyleBackColor = True
        '
        'btnBrowse
        '
        Me.btnBrowse.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBrowse.Location = New System.Drawing.Point(523, 50)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(53, 22)
        Me.btnBrowse.TabIndex = 7
        Me.btnBrowse.Text = "Bro&wse"
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'ExportFileTextBox
        '
        Me.ExportFileTextBox.Location = New System.Drawing.Point(142, 52)
        Me.ExportFileTextBox.Name = "txtExportFile"
        Me.ExportFileTextBox.ReadOnly = True
        Me.ExportFileTextBox.Size = New System.Drawing.Size(376, 20)
        Me.ExportFileTextBox.TabIndex = 6
        '
        'ExportFileLabel
        '
        Me.ExportFileLabel.AutoSize = True
        Me.ExportFileLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExportFileLabel.Location = New System.Drawing.Point(10, 54)
        Me.ExportFileLabel.Name = "lblCmp"
        Me.ExportFileLabel.Size = New System.Drawing.Size(131, 13)
        Me.ExportFileLabel.TabIndex = 5
        Me.ExportFileLabel.Text = "Exported File to compare:"
        '
        'btnAdd2
        '
        Me.btnAdd2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAdd2.Location = New System.Drawing.Point(523, 15)
        Me.btnAdd2.Name = "btnAdd2"
        Me.btnAdd2.Size = New System.Drawing.Size(53, 22)
        Me.btnAdd2.TabIndex = 3
        Me.btnAdd2.Text = "B&rowse"
        Me.btnAdd2.UseVisualStyleBackColor = True
        '
        'txtFolderPath
        '
        Me.txtFolderPath.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtFolderPath.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.txtFolderPath.Location = New System.Drawing.Point(142, 15)
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.Size = New System.Drawing.Size(376, 20)
        Me.txtFolderPath.TabIndex = 2
        '
        'BaseShareLabel
        '
        Me.BaseShareLabel.AutoSize = True
        Me.BaseShareLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BaseShareLabel.Location = New System.Drawing.Point(8, 18)
        Me.BaseShareLabel.Name = "lblBaseShare"
        Me.BaseShareLabel.Size = New System.Drawing.Size(133, 13)
        Me.BaseShareLabel.TabIndex = 1
        Me.BaseShareLabel.Text = "Baseline reference Folder:"
        '
        'frmCompareWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(611, 278)
        Me.Controls.Add(Me.pnlCompareShares)
        Me.Controls.Add(Me.ExportPanel)
        Me.Controls.Add(Me.pnlCompareSelection)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.lblBanner)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.TopSeparator)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.BottomSeparator)
        Me.Controls.Add(Me.HeaderImage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCompareWizard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Compare ACL Wizard"
        CType(Me.HeaderImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCompareSelection.ResumeLayout(False)
        Me.pnlCompareSelection.PerformLayout()
        Me.pnlCompareShares.ResumeLayout(False)
        Me.pnlCompareShares.PerformLayout()
        Me.ExportPanel.ResumeLayout(False)
        Me.ExportPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents info As System.Windows.Forms.ToolTip
    Friend WithEvents HintToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents SecondaryToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents HeaderImage As System.Windows.Forms.PictureBox
    Friend WithEvents TopSeparator As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BottomSeparator As System.Windows.Forms.TableLayoutPanel
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Public WithEvents pnlCompareSelection As System.Windows.Forms.Panel
    Friend WithEvents CompareExportRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CompareSharesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents BaseLabel As System.Windows.Forms.Label
    Friend WithEvents BrowseBaseButton As System.Windows.Forms.Button
    Friend WithEvents CompareLabel As System.Windows.Forms.Label
    Friend WithEvents CompareTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BrowseCompareButton As System.Windows.Forms.Button
    Public WithEvents chkSubFolders As System.Windows.Forms.CheckBox
    Public WithEvents chkExclude As System.Windows.Forms.CheckBox
    Friend WithEvents EditLevelsButton As System.Windows.Forms.Button
    Public WithEvents pnlCompareShares As System.Windows.Forms.Panel
    Friend WithEvents ExportPanel As System.Windows.Forms.Panel
    Friend WithEvents BaseShareLabel As System.Windows.Forms.Label
    Public WithEvents btnAdd2 As System.Windows.Forms.Button
    Public WithEvents ExportFileLabel As System.Windows.Forms.Label
    Friend WithEvents ExportFileTextBox As System.Windows.Forms.TextBox
    Public WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents IncludeSubExportCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ExcludeInheritanceExportCheck As System.Windows.Forms.CheckBox
    Public WithEvents cmdEditFolder As System.Windows.Forms.Button
    Friend WithEvents CompareSharesButton As System.Windows.Forms.Button
    Friend WithEvents CompareExportButton As System.Windows.Forms.Button
    Friend WithEvents exportButton As System.Windows.Forms.Button
    Public WithEvents txtFolderPath As System.Windows.Forms.TextBox
    Public WithEvents txtBase As System.Windows.Forms.TextBox
End Class
End Namespace
