Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' Holds the export choices: a folder, a file name and whether to write into a timestamped
''' sub-folder.
''' </summary>
Public Class CustomView

    ''' <summary>
    ''' The timestamped sub-folder option starts checked for every new dialog.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        'Set the checkbox checked
        initialize()
    End Sub

    'To set the time stamped export folder option as checked
    Private Sub initialize()
        Try
            TimestampedExportCheckBox.CheckState = CheckState.Checked
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The path box is read-only, so this is how the path gets set; a cancelled pick keeps the
    ''' previous path.
    ''' </summary>
    Private Sub BrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        'Select the folder to export the data
        Dim objFBD As New FolderBrowserDialog
        Dim FolderBrowserDialogResult As DialogResult

        Try

            objFBD.Description = "Select the destination folder to export the data"
            FolderBrowserDialogResult = objFBD.ShowDialog()
            If FolderBrowserDialogResult = DialogResult.OK Then
                If Not objFBD.SelectedPath Is Nothing Then
                    ExportPathTextBox.Text = objFBD.SelectedPath
                End If
            End If

        Catch ex As Exception

        Finally
            ' Disposed in Finally so the folder dialog is released even if showing it throws.
            objFBD.Dispose()
        End Try
    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        DialogResult = DialogResult.OK
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' OK is allowed only with a non-empty file name; this runs only when the text changes.
    ''' </summary>
    Private Sub FileNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileNameTextBox.TextChanged
        'Enbale or disable the okbutton on the text length
        If FileNameTextBox.TextLength = 0 Then
            OkButton.Enabled = False
        Else
            OkButton.Enabled = True
        End If
    End Sub

    Private Sub ExportDescriptionLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportDescriptionLabel.Click

    End Sub

    Private Sub CustomView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OkButton.Enabled = FileNameTextBox.TextLength <> 0
    End Sub
End Class
End Namespace
