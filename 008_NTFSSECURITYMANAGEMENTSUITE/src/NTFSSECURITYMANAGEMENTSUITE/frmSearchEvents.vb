Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' The criteria of a new event search: a saved template (Settings\SearchEventsTemplatesSettings.xml)
''' or the hosts ("|"), event IDs (","), and date range or whole database given here. OK hands them
''' on through SearchEveSettingsObject.
''' </summary>
Public Class frmSearchEvents
    Inherits System.Windows.Forms.Form

    Private WithEvents TemplateCombo As New ComboBox With {.Left = 130, .Top = 12, .Width = 250, .DropDownStyle = ComboBoxStyle.DropDown}
    Private HostNamesText As New TextBox With {.Left = 130, .Top = 42, .Width = 250}
    Private EventIDsText As New TextBox With {.Left = 130, .Top = 72, .Width = 250}
    Private WithEvents EntireDBCheck As New CheckBox With {.Left = 130, .Top = 100, .Width = 250, .Text = "Search the entire database", .Checked = True}
    Private FromDatePicker As New DateTimePicker With {.Left = 130, .Top = 128, .Width = 120, .Format = DateTimePickerFormat.Short, .Enabled = False}
    Private ToDatePicker As New DateTimePicker With {.Left = 260, .Top = 128, .Width = 120, .Format = DateTimePickerFormat.Short, .Enabled = False}
    Private WithEvents OKActionButton As New Button With {.Left = 224, .Top = 165, .Text = "OK"}
    Private CancelActionButton As New Button With {.Left = 305, .Top = 165, .Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Property SearchEveSettingsObject As SearchEventsSettings

    Public Sub New()
        Me.Text = "Search Events"
        Me.ClientSize = New System.Drawing.Size(395, 200)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Controls.Add(New Label With {.Left = 10, .Top = 15, .Width = 115, .Text = "Report Name:"})
        Me.Controls.Add(New Label With {.Left = 10, .Top = 45, .Width = 115, .Text = "Host;Domain (|):"})
        Me.Controls.Add(New Label With {.Left = 10, .Top = 75, .Width = 115, .Text = "Event IDs (,):"})
        Me.Controls.Add(New Label With {.Left = 10, .Top = 131, .Width = 115, .Text = "From / To Date:"})
        Me.Controls.AddRange(New Control() {TemplateCombo, HostNamesText, EventIDsText, EntireDBCheck, FromDatePicker, ToDatePicker, OKActionButton, CancelActionButton})
        Me.AcceptButton = OKActionButton
        Me.CancelButton = CancelActionButton
        Dim tblTemplates As DataTable = NtfsSecurityReports.ReportHelpers.GetSearchEventsTemplatesFromXML()
        If tblTemplates IsNot Nothing AndAlso tblTemplates.Columns.Contains("Report Name") Then
            For Each objRow As DataRow In tblTemplates.Rows
                TemplateCombo.Items.Add(CStr(objRow("Report Name")))
            Next
        End If
        FromDatePicker.Value = Today.AddDays(-15)
        ToDatePicker.Value = Today
    End Sub

    Private Sub TemplateCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TemplateCombo.SelectedIndexChanged
        Dim objSettings As SearchEventsSettings = Nothing
        NtfsSecurityReports.ReportHelpers.GetSearchEventsTemplateDetails(TemplateCombo.Text, objSettings)
        If objSettings Is Nothing Then Exit Sub
        HostNamesText.Text = objSettings.HostNames
        EventIDsText.Text = objSettings.EventIDs
        EntireDBCheck.Checked = objSettings.SelectEntireDB
        FromDatePicker.Value = objSettings.StartDate
        ToDatePicker.Value = objSettings.ToDate
    End Sub

    Private Sub EntireDBCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EntireDBCheck.CheckedChanged
        FromDatePicker.Enabled = Not EntireDBCheck.Checked
        ToDatePicker.Enabled = Not EntireDBCheck.Checked
    End Sub

    Private Sub OKActionButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKActionButton.Click
        If String.IsNullOrEmpty(TemplateCombo.Text.Trim()) Then
            MessageBox.Show("Enter a report name to proceed.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        If Not EntireDBCheck.Checked AndAlso FromDatePicker.Value.Date > ToDatePicker.Value.Date Then
            MessageBox.Show("From Date cannot be greater than To Date.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        SearchEveSettingsObject = New SearchEventsSettings With {.ReportName = TemplateCombo.Text.Trim(), .HostNames = HostNamesText.Text.Trim(), .EventIDs = EventIDsText.Text.Trim(), .SelectEntireDB = EntireDBCheck.Checked, .StartDate = FromDatePicker.Value.Date, .ToDate = ToDatePicker.Value.Date}
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
End Namespace
