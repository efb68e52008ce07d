Namespace NtfsSecurityReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedFilterForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdvancedFilterForm))
        Me.txtFilterName = New System.Windows.Forms.TextBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdOR = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.ConditionsList = New System.Windows.Forms.ListBox()
        Me.cboOperator = New System.Windows.Forms.ComboBox()
        Me.cboField = New System.Windows.Forms.ComboBox()
        Me.Line8 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolbarLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.tbrFilter = New System.Windows.Forms.ToolStrip()
        Me.imgToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.open = New System.Windows.Forms.ToolStripButton()
        Me.FirstToolbarSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.closeFilter = New System.Windows.Forms.ToolStripButton()
        Me.SecondToolbarSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.delopen = New System.Windows.Forms.ToolStripButton()
        Me.ThirdToolbarSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.delclose = New System.Windows.Forms.ToolStripButton()
        Me.FourthToolbarSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.delete = New System.Windows.Forms.ToolStripButton()
        Me.FifthToolbarSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.clear = New System.Windows.Forms.ToolStripButton()
        Me.fraBanner = New System.Windows.Forms.Panel()
        Me.lblBanner = New System.Windows.Forms.Label()
        Me.Line7 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblValues = New System.Windows.Forms.Label()
        Me.Line1 = New System.Windows.Forms.Label()
        Me.Line2 = New System.Windows.Forms.Label()
        Me.Line3 = New System.Windows.Forms.Label()
        Me.Line4 = New System.Windows.Forms.Label()
        Me.Line5 = New System.Windows.Forms.Label()
        Me.Line6 = New System.Windows.Forms.Label()
        Me.ValueTextBox = New System.Windows.Forms.TextBox()
        Me.ToolbarLayout.SuspendLayout()
        Me.tbrFilter.SuspendLayout()
        Me.fraBanner.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtFilterName
        '
        Me.txtFilterName.AcceptsReturn = True
        Me.txtFilterName.BackColor = System.Drawing.SystemColors.Window
        Me.txtFilterName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFilterName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFilterName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFilterName.Location = New System.Drawing.Point(77, 63)
        Me.txtFilterName.MaxLength = 47
        Me.txtFilterName.Name = "txtFilterName"
        Me.txtFilterName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFilterName.Size = New System.Drawing.Size(406, 20)
        Me.txtFilterName.TabIndex = 55
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(409, 310)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 21)
        Me.cmdCancel.TabIndex = 66
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(332, 310)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 22)
        Me.cmdOK.TabIndex = 65
        Me.cmdOK.Text = "&Save"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdOR
        '
        Me.cmdOR.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOR.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOR.Enabled = False
        Me.cmdOR.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOR.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOR.Location = New System.Drawing.Point(286, 141)
        Me.cmdOR.Name = "cmdOR"
        Me.cmdOR.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOR.Size = New System.Drawing.Size(196, 22)
        Me.cmdOR.TabIndex = 63
        Me.cmdOR.Text = "'O&R' to Filter"
        Me.cmdOR.UseVisualStyleBackColor = False
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAdd.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAdd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAdd.Location = New System.Drawing.Point(6, 141)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAdd.Size = New System.Drawing.Size(186, 22)
        Me.cmdAdd.TabIndex = 62
        Me.cmdAdd.Tag = ""
        Me.cmdAdd.Text = "&Add to Filter"
        Me.cmdAdd.UseVisualStyleBackColor = False
        '
        'ConditionsList
        '
        Me.ConditionsList.BackColor = System.Drawing.SystemColors.Window
        Me.ConditionsList.Cursor = System.Windows.Forms.Cursors.Default
        Me.ConditionsList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ConditionsList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ConditionsList.Location = New System.Drawing.Point(6, 200)
        Me.ConditionsList.Name = "lstConditions"
        Me.ConditionsList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ConditionsList.Size = New System.Drawing.Size(476, 95)
        Me.ConditionsList.TabIndex = 64
        '
        'cboOperator
        '
        Me.cboOperator.BackColor = System.Drawing.SystemColors.Window
        Me.cboOperator.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOperator.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboOperator.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboOperator.Location = New System.Drawing.Point(174, 115)
        Me.cboOperator.Name = "cboOperator"
        Me.cboOperator.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboOperator.Size = New System.Drawing.Size(109, 21)
        Me.cboOperator.TabIndex = 59
        '
        'cboField
        '
        Me.cboField.BackColor = System.Drawing.SystemColors.Window
        Me.cboField.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboField.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboField.Location = New System.Drawing.Point(6, 115)
        Me.cboField.Name = "cboField"
        Me.cboField.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboField.Size = New System.Drawing.Size(165, 21)
        Me.cboField.TabIndex = 57
        '
        'Line8
        '
        Me.Line8.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line8.Location = New System.Drawing.Point(-2, 88)
        Me.Line8.Name = "Line8"
        Me.Line8.Size = New System.Drawing.Size(490, 1)
        Me.Line8.TabIndex = 69
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(6, 64)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(73, 18)
        Me.Label4.TabIndex = 54
        Me.Label4.Text = "Filter Name:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(177, 97)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(48, 13)
        Me.Label3.TabIndex = 58
        Me.Label3.Text = "Operator"
        '
        'ToolbarLayout
        '
        Me.ToolbarLayout.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.ToolbarLayout.ColumnCount = 1
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ToolbarLayout.Controls.Add(Me.tbrFilter, 0, 0)
        Me.ToolbarLayout.Location = New System.Drawing.Point(302, 170)
        Me.ToolbarLayout.Name = "TableLayoutPanel1"
        Me.ToolbarLayout.RowCount = 1
        Me.ToolbarLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ToolbarLayout.Size = New System.Drawing.Size(179, 28)
        Me.ToolbarLayout.TabIndex = 77
        '
        'tbrFilter
        '
        Me.tbrFilter.Dock = System.Windows.Forms.DockStyle.None
        Me.tbrFilter.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrFilter.ImageList = Me.imgToolbar
        Me.tbrFilter.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.open, Me.FirstToolbarSeparator, Me.closeFilter, Me.SecondToolbarSeparator, Me.delopen, Me.ThirdToolbarSeparator, Me.delclose, Me.FourthToolbarSeparator, Me.delete, Me.FifthToolbarSeparator, Me.clear})
        Me.tbrFilter.Location = New System.Drawing.Point(2, 2)
        Me.tbrFilter.Name = "tbrFilter"
        Me.tbrFilter.Size = New System.Drawing.Size(175, 24)
        Me.tbrFilter.TabIndex = 12
        '
        'imgToolbar
        '
        Me.imgToolbar.ImageStream = CType(resources.GetObject("imgToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgToolbar.TransparentColor = System.Drawing.Color.Transparent
        Me.imgToolbar.Images.SetKeyName(0, "open")
        Me.imgToolbar.Images.SetKeyName(1, "clear")
        Me.imgToolbar.Images.SetKeyName(2, "close")
        Me.imgToolbar.Images.SetKeyName(3, "delopen")
        Me.imgToolbar.Images.SetKeyName(4, "delclose")
        Me.imgToolbar.Images.SetKeyName(5, "delcondition")
        '
        'open
        '
        Me.open.AutoSize = False
        Me.open.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.open.Enabled = False
        Me.open.ImageKey = "open"
        Me.open.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.open.Name = "open"
        Me.open.Size = New System.Drawing.Size(24, 22)
        Me.open.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'FirstToolbarSeparator
        '
        Me.FirstToolbarSeparator.Name = "Separator1"
        Me.FirstToolbarSeparator.Size = New System.Drawing.Size(6, 24)
        '
        'closeFilter
        '
        Me.closeFilter.AutoSize = False
        Me.closeFilter.Enabled = False
        Me.closeFilter.ImageKey = "close"
        Me.closeFilter.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.closeFilter.Name = "closeFilter"
        Me.closeFilter.Size = New System.Drawing.Size(24, 22)
        Me.closeFilter.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'SecondToolbarSeparator
        '
        Me.SecondToolbarSeparator.Name = "Separator2"
        Me.SecondToolbarSeparator.Size = New System.Drawing.Size(6, 24)
        '
        'delopen
        '
        Me.delopen.AutoSize = False
        Me.delopen.Enabled = False
        Me.delopen.ImageKey = "delopen"
        Me.delopen.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.delopen.Name = "delopen"
        Me.delopen.Size = New System.Drawing.Size(24, 22)
        Me.delopen.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ThirdToolbarSeparator
        '
        Me.ThirdToolbarSeparator.Name = "Separator3"
        Me.ThirdToolbarSeparator.Size = New System.Drawing.Size(6, 24)
        '
        'delclose
        '
        Me.delclose.AutoSize = False
        Me.delclose.Enabled = False
        Me.delclose.ImageKey = "delclose"
        Me.delclose.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.delclose.Name = "delclose"
        Me.delclose.Size = New System.Drawing.Size(24, 22)
        Me.delclose.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'FourthToolbarSeparator
        '
        Me.FourthToolbarSeparator.Name = "Separator4"
        Me.FourthToolbarSeparator.Size = New System.Drawing.Size(6, 24)
        '
        'delete
        '
        Me.delete.AutoSize = False
        Me.delete.Enabled = False
        Me.delete.ImageKey = "delcondition"
        Me.delete.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.delete.Name = "delete"
        Me.delete.Size = New System.Drawing.Size(24, 22)
        Me.delete.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'FifthToolbarSeparator
        '
        Me.FifthToolbarSeparator.Name = "Separator5"
        Me.FifthToolbarSeparator.Size = New System.Drawing.Size(6, 24)
        '
        'clear
        '
        Me.clear.AutoSize = False
        Me.clear.Enabled = False
        Me.clear.ImageKey = "clear"
        Me.clear.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.clear.Name = "clear"
        Me.clear.Size = New System.Drawing.Size(24, 22)
        Me.clear.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'fraBanner
        '
        Me.fraBanner.BackColor = System.Drawing.Color.Transparent
        Me.fraBanner.BackgroundImage = CType(resources.GetObject("fraBanner.BackgroundImage"), System.Drawing.Image)
        Me.fraBanner.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.fraBanner.Controls.Add(Me.lblBanner)
        Me.fraBanner.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraBanner.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraBanner.Location = New System.Drawing.Point(2, 4)
        Me.fraBanner.Name = "fraBanner"
        Me.fraBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraBanner.Size = New System.Drawing.Size(483, 50)
        Me.fraBanner.TabIndex = 67
        Me.fraBanner.Text = "Frame1"
        '
        'lblBanner
        '
        Me.lblBanner.BackColor = System.Drawing.Color.Transparent
        Me.lblBanner.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBanner.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBanner.Location = New System.Drawing.Point(3, 0)
        Me.lblBanner.Name = "lblBanner"
        Me.lblBanner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBanner.Size = New System.Drawing.Size(476, 50)
        Me.lblBanner.TabIndex = 16
        Me.lblBanner.Text = resources.GetString("lblBanner.Text")
        '
        'Line7
        '
        Me.Line7.BackColor = System.Drawing.SystemColors.Window
        Me.Line7.Location = New System.Drawing.Point(-2, 88)
        Me.Line7.Name = "Line7"
        Me.Line7.Size = New System.Drawing.Size(490, 1)
        Me.Line7.TabIndex = 70
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(7, 97)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(30, 14)
        Me.Label2.TabIndex = 56
        Me.Label2.Text = "Field"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(5, 205)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(30, 14)
        Me.Label1.TabIndex = 68
        Me.Label1.Text = "Fil&ter"
        '
        'LblValues
        '
        Me.LblValues.AutoSize = True
        Me.LblValues.BackColor = System.Drawing.SystemColors.Control
        Me.LblValues.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblValues.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblValues.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblValues.Location = New System.Drawing.Point(286, 97)
        Me.LblValues.Name = "LblValues"
        Me.LblValues.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblValues.Size = New System.Drawing.Size(39, 13)
        Me.LblValues.TabIndex = 60
        Me.LblValues.Text = "Values"
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line1.Location = New System.Drawing.Point(4, 166)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(478, 1)
        Me.Line1.TabIndex = 71
        '
        'Line2
        '
        Me.Line2.BackColor = System.Drawing.SystemColors.Window
        Me.Line2.Location = New System.Drawing.Point(4, 166)
        Me.Line2.Name = "Line2"
        Me.Line2.Size = New System.Drawing.Size(438, 1)
        Me.Line2.TabIndex = 72
        '
        'Line3
        '
        Me.Line3.BackColor = System.Drawing.SystemColors.Window
        Me.Line3.Location = New System.Drawing.Point(-2, 59)
        Me.Line3.Name = "Line3"
        Me.Line3.Size = New System.Drawing.Size(485, 1)
        Me.Line3.TabIndex = 73
        '
        'Line4
        '
        Me.Line4.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line4.Location = New System.Drawing.Point(-2, 56)
        Me.Line4.Name = "Line4"
        Me.Line4.Size = New System.Drawing.Size(490, 1)
        Me.Line4.TabIndex = 74
        '
        'Line5
        '
        Me.Line5.BackColor = System.Drawing.SystemColors.Window
        Me.Line5.Location = New System.Drawing.Point(-2, 298)
        Me.Line5.Name = "Line5"
        Me.Line5.Size = New System.Drawing.Size(490, 1)
        Me.Line5.TabIndex = 75
        '
        'Line6
        '
        Me.Line6.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line6.Location = New System.Drawing.Point(-2, 305)
        Me.Line6.Name = "Line6"
        Me.Line6.Size = New System.Drawing.Size(490, 1)
        Me.Line6.TabIndex = 76
        '
        'ValueTextBox
        '
        Me.ValueTextBox.Location = New System.Drawing.Point(289, 116)
        Me.ValueTextBox.Name = "txtBox"
        Me.ValueTextBox.Size = New System.Drawing.Size(191, 20)
        Me.ValueTextBox.TabIndex = 60
        '
        'AdvancedFilterForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(485, 336)
        Me.Controls.Add(Me.ValueTextBox)
        Me.Controls.Add(Me.txtFilterName)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdOR)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.ConditionsList)
        Me.Controls.Add(Me.cboOperator)
        Me.Controls.Add(Me.cboField)
        Me.Controls.Add(Me.Line8)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ToolbarLayout)
        Me.Controls.Add(Me.fraBanner)
        Me.Controls.Add(Me.Line7)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LblValues)
        Me.Controls.Add(Me.Line1)
        Me.Controls.Add(Me.Line2)
        Me.Controls.Add(Me.Line3)
        Me.Controls.Add(Me.Line4)
        Me.Controls.Add(Me.Line5)
        Me.Controls.Add(Me.Line6)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAdvancedFilter"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Advanced Filter"
        Me.ToolbarLayout.ResumeLayout(False)
        Me.ToolbarLayout.PerformLayout()
        Me.tbrFilter.ResumeLayout(False)
        Me.tbrFilter.PerformLayout()
        Me.fraBanner.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents txtFilterName As System.Windows.Forms.TextBox
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdOR As System.Windows.Forms.Button
    Public WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents ConditionsList As System.Windows.Forms.ListBox
    Public WithEvents cboOperator As System.Windows.Forms.ComboBox
    Public WithEvents cboField As System.Windows.Forms.ComboBox
    Public WithEvents Line8 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolbarLayout As System.Windows.Forms.TableLayoutPanel
    Public WithEvents tbrFilter As System.Windows.Forms.ToolStrip
    Public WithEvents imgToolbar As System.Windows.Forms.ImageList
    Public WithEvents open As System.Windows.Forms.ToolStripButton
    Friend WithEvents FirstToolbarSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents closeFilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents SecondToolbarSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents delopen As System.Windows.Forms.ToolStripButton
    Friend WithEvents ThirdToolbarSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents delclose As System.Windows.Forms.ToolStripButton
    Friend WithEvents FourthToolbarSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents delete As System.Windows.Forms.ToolStripButton
    Friend WithEvents FifthToolbarSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents clear As System.Windows.Forms.ToolStripButton
    Public WithEvents fraBanner As System.Windows.Forms.Panel
    Public WithEvents lblBanner As System.Windows.Forms.Label
    Public WithEvents Line7 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents LblValues As System.Windows.Forms.Label
    Public WithEvents Line1 As System.Windows.Forms.Label
    Public WithEvents Line2 As System.Windows.Forms.Label
    Public WithEvents Line3 As System.Windows.Forms.Label
    Public WithEvents Line4 As System.Windows.Forms.Label
    Public WithEvents Line5 As System.Windows.Forms.Label
    Public WithEvents Line6 As System.Windows.Forms.Label
    Friend WithEvents ValueTextBox As System.Windows.Forms.TextBox
End Class
End Namespace
