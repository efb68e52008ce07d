Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReportCriteria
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReportCriteria))
        Me.FromDateRadio = New System.Windows.Forms.RadioButton()
        Me.CancelActionButton = New System.Windows.Forms.Button()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.ButtonLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.GenerateButton = New System.Windows.Forms.Button()
        Me.AllDatesRadio = New System.Windows.Forms.RadioButton()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.ToDatePicker = New System.Windows.Forms.DateTimePicker()
        Me.FromDatePicker = New System.Windows.Forms.DateTimePicker()
        Me.lblSpecifyDate = New System.Windows.Forms.Label()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.DateGroupBox = New System.Windows.Forms.GroupBox()
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.HostSharesTree = New System.Windows.Forms.TreeView()
        Me.HostSharesLabel = New System.Windows.Forms.Label()
        Me.ButtonLayoutPanel.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'FromDateRadio
        '
        Me.FromDateRadio.AutoSize = True
        Me.FromDateRadio.Location = New System.Drawing.Point(100, 74)
        Me.FromDateRadio.Name = "optDateRange"
        Me.FromDateRadio.Size = New System.Drawing.Size(51, 17)
        Me.FromDateRadio.TabIndex = 3
        Me.FromDateRadio.Text = "From:"
        Me.FromDateRadio.UseVisualStyleBackColor = True
        '
        'CancelActionButton
        '
        Me.CancelActionButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelActionButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelActionButton.Location = New System.Drawing.Point(167, 3)
        Me.CancelActionButton.Name = "btnCancel"
        Me.CancelActionButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelActionButton.TabIndex = 11
        Me.CancelActionButton.Text = "&Cancel"
        '
        'ResetButton
        '
        Me.ResetButton.Location = New System.Drawing.Point(3, 3)
        Me.ResetButton.Name = "btnReset"
        Me.ResetButton.Size = New System.Drawing.Size(75, 23)
        Me.ResetButton.TabIndex = 10
        Me.ResetButton.Text = "&Reset"
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'ButtonLayoutPanel
        '
        Me.ButtonLayoutPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonLayoutPanel.ColumnCount = 3
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ButtonLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.ButtonLayoutPanel.Controls.Add(Me.CancelActionButton, 2, 0)
        Me.ButtonLayoutPanel.Controls.Add(Me.ResetButton, 0, 0)
        Me.ButtonLayoutPanel.Controls.Add(Me.GenerateButton, 1, 0)
        Me.ButtonLayoutPanel.Location = New System.Drawing.Point(127, 326)
        Me.ButtonLayoutPanel.Name = "TableLayoutPanel1"
        Me.ButtonLayoutPanel.RowCount = 1
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ButtonLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.ButtonLayoutPanel.Size = New System.Drawing.Size(246, 29)
        Me.ButtonLayoutPanel.TabIndex = 98
        '
        'GenerateButton
        '
        Me.GenerateButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.GenerateButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.GenerateButton.Location = New System.Drawing.Point(85, 3)
        Me.GenerateButton.Name = "btnGenerate"
        Me.GenerateButton.Size = New System.Drawing.Size(75, 23)
        Me.GenerateButton.TabIndex = 9
        Me.GenerateButton.Text = "&Generate"
        '
        'AllDatesRadio
        '
        Me.AllDatesRadio.AutoSize = True
        Me.AllDatesRadio.Checked = True
        Me.AllDatesRadio.Location = New System.Drawing.Point(100, 50)
        Me.AllDatesRadio.Name = "optAllDates"
        Me.AllDatesRadio.Size = New System.Drawing.Size(195, 17)
        Me.AllDatesRadio.TabIndex = 2
        Me.AllDatesRadio.TabStop = True
        Me.AllDatesRadio.Text = "All dates in the application database"
        Me.AllDatesRadio.UseVisualStyleBackColor = True
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Location = New System.Drawing.Point(3, 6)
        Me.DescriptionLabel.Name = "lblDesc"
        Me.DescriptionLabel.Size = New System.Drawing.Size(365, 32)
        Me.DescriptionLabel.TabIndex = 2
        Me.DescriptionLabel.Text = "Generate report by specifying a suitable criteria using date range, host name and " & _
    "its share name."
        '
        'ToDatePicker
        '
        Me.ToDatePicker.CustomFormat = "MM/dd/yyyy"
        Me.ToDatePicker.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.ToDatePicker.Location = New System.Drawing.Point(273, 72)
        Me.ToDatePicker.Name = "dtpToDate"
        Me.ToDatePicker.Size = New System.Drawing.Size(80, 21)
        Me.ToDatePicker.TabIndex = 7
        '
        'FromDatePicker
        '
        Me.FromDatePicker.CustomFormat = "MM/dd/yyyy"
        Me.FromDatePicker.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.FromDatePicker.Location = New System.Drawing.Point(158, 72)
        Me.FromDatePicker.Name = "dtpFromDate"
        Me.FromDatePicker.Size = New System.Drawing.Size(80, 21)
        Me.FromDatePicker.TabIndex = 4
        '
        'lblSpecifyDate
        '
        Me.lblSpecifyDate.AutoSize = True
        Me.lblSpecifyDate.BackColor = System.Drawing.SystemColors.Control
        Me.lblSpecifyDate.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSpecifyDate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSpecifyDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSpecifyDate.Location = New System.Drawing.Point(5, 51)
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
        Me.lblTo.Location = New System.Drawing.Point(244, 76)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTo.Size = New System.Drawing.Size(23, 13)
        Me.lblTo.TabIndex = 5
        Me.lblTo.Text = "To:"
        '
        'DateGroupBox
        '
        Me.DateGroupBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.DateGroupBox.Location = New System.Drawing.Point(0, 42)
        Me.DateGroupBox.Name = "GroupBox1"
        Me.DateGroupBox.Size = New System.Drawing.Size(374, 3)
        Me.DateGroupBox.TabIndex = 96
        Me.DateGroupBox.TabStop = False
        Me.DateGroupBox.Text = "GroupBox1"
        '
        'HeaderPanel
        '
        Me.HeaderPanel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderPanel.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.HeaderPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.HeaderPanel.Controls.Add(Me.DescriptionLabel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "Panel1"
        Me.HeaderPanel.Size = New System.Drawing.Size(374, 42)
        Me.HeaderPanel.TabIndex = 95
        '
        'HostSharesTree
        '
        Me.HostSharesTree.Location = New System.Drawing.Point(98, 104)
        Me.HostSharesTree.Name = "tvwHostShares"
        Me.HostSharesTree.Size = New System.Drawing.Size(270, 220)
        Me.HostSharesTree.TabIndex = 8
        '
        'HostSharesLabel
        '
        Me.HostSharesLabel.Location = New System.Drawing.Point(1, 105)
        Me.HostSharesLabel.Name = "lblSelect"
        Me.HostSharesLabel.Size = New System.Drawing.Size(91, 27)
        Me.HostSharesLabel.TabIndex = 1
        Me.HostSharesLabel.Text = "Host Name and  Share Name:"
        '
        'frmReportCriteria
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(374, 357)
        Me.Controls.Add(Me.HostSharesLabel)
        Me.Controls.Add(Me.HostSharesTree)
        Me.Controls.Add(Me.FromDateRadio)
        Me.Controls.Add(Me.ButtonLayoutPanel)
        Me.Controls.Add(Me.AllDatesRadio)
        Me.Controls.Add(Me.ToDatePicker)
        Me.Controls.Add(Me.FromDatePicker)
        Me.Controls.Add(Me.lblSpecifyDate)
        Me.Controls.Add(Me.lblTo)
        Me.Controls.Add(Me.DateGroupBox)
        Me.Controls.Add(Me.HeaderPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReportCriteria"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Report Criteria"
        Me.ButtonLayoutPanel.ResumeLayout(False)
        Me.HeaderPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FromDateRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CancelActionButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents ButtonLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AllDatesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ToDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents FromDatePicker As System.Windows.Forms.DateTimePicker
    Public WithEvents lblSpecifyDate As System.Windows.Forms.Label
    Public WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents DateGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents GenerateButton As System.Windows.Forms.Button
    Friend WithEvents HostSharesTree As System.Windows.Forms.TreeView
    Friend WithEvents HostSharesLabel As System.Windows.Forms.Label
End Class
End Namespace
