Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Application.Logging
Imports Pelvera.Windows.Application.UI
Imports PelveraTaskScheduler
Imports DatabaseHelpers

Namespace NTFSSecurityManagementSuiteTaskCleaner.Wizards

    ''' <summary>
    ''' The uninstall wizard window. It shows the cleanup options page; Finish removes what the page
    ''' selected from the application's data folder, scheduled tasks and database, then closes and so
    ''' leaves the product uninstall to the application's Shutdown.
    ''' </summary>
    Friend Class CleanupUninstallWizard
        Inherits Form

        Private Const MODULE_NAME As String = "CleanupUninstallWizard"

        ''' <summary>Jet database files of the suite (NTFSSAInfo.src, NTFSSAMain.lst, *.ark, *.dat, *.mdb).</summary>
        Private Shared ReadOnly DatabaseFileTypes As String() = {".src", ".lst", ".ark", ".dat", ".mdb"}

        Private ReadOnly _settings As New CleanupSettings
        Private ReadOnly _navigator As CleanupWizardNavigator
        Private TitleLabel As Label
        Private DescriptionLabel As Label
        Private ViewPanel As Panel
        Friend WithEvents FinishButton As Button
        Friend WithEvents CancelWizardButton As Button

        Public Sub New()
            Me.Text = "Pelvera NTFS Security Management Suite Uninstall Wizard"
            Me.ClientSize = New Size(600, 340)
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.StartPosition = FormStartPosition.CenterScreen
            TitleLabel = New Label With {.Location = New Point(12, 9), .AutoSize = True, .Font = New Font(Me.Font, FontStyle.Bold)}
            DescriptionLabel = New Label With {.Location = New Point(24, 30), .AutoSize = True}
            ViewPanel = New Panel With {.Location = New Point(9, 52), .Size = New Size(582, 247)}
            FinishButton = New Button With {.Text = "&Finish", .Location = New Point(426, 308)}
            CancelWizardButton = New Button With {.Text = "Cancel", .Location = New Point(510, 308)}
            Me.Controls.AddRange(New Control() {TitleLabel, DescriptionLabel, ViewPanel, FinishButton, CancelWizardButton})
            Me.CancelButton = CancelWizardButton

            _navigator = New CleanupWizardNavigator(ViewPanel, _settings)
            _navigator.Start()
            TitleLabel.Text = _navigator.CurrentView.Title
            DescriptionLabel.Text = _navigator.CurrentView.Description
            Dim objTransition As IWizardViewTransition = CType(_navigator.CurrentView, IWizardViewTransition)
            FinishButton.Enabled = objTransition.SupportsFinish
            CancelWizardButton.Enabled = objTransition.SupportsCancel
        End Sub

        Private Sub FinishButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FinishButton.Click
            If Not _navigator.CurrentView.Validate() Then Exit Sub
            _navigator.CurrentView.Save()
            CleanupApplication()
            My.Application._uninstallRequested = _settings.UninstallProduct
            Me.Close()
        End Sub

        Private Sub CancelWizardButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelWizardButton.Click
            Me.Close()
        End Sub

        ''' <summary>
        ''' Scheduled tasks and SQL databases go first, as their names are read from the settings
        ''' files. Then the data folder: database files only with CleanUpEntireDatabase, the stored
        ''' profiles (Settings\ProfileDetails.xml) only with CleanupStoredProfiles, every other file
        ''' with CleanupWorkerFiles; folders left empty are removed.
        ''' </summary>
        Private Sub CleanupApplication()
            Dim strDataFolder As String = mGlob.RetrieveDataFromConfiguration()
            If _settings.CleanupScheduleTasks Then DeleteScheduledTasks(strDataFolder)
            If _settings.CleanUpEntireDatabase Then DropSQLDatabases(strDataFolder)
            If Not Directory.Exists(strDataFolder) Then Exit Sub

            Dim strProfileFile As String = Path.Combine(strDataFolder, "Settings", mGlob.PROFILE_SETTINGS)
            For Each strFile As String In Directory.GetFiles(strDataFolder, "*", SearchOption.AllDirectories)
                Dim blnDelete As Boolean
                If Array.IndexOf(DatabaseFileTypes, Path.GetExtension(strFile).ToLower()) >= 0 Then
                    blnDelete = _settings.CleanUpEntireDatabase
                ElseIf String.Equals(strFile, strProfileFile, StringComparison.OrdinalIgnoreCase) Then
                    blnDelete = _settings.CleanupStoredProfiles
                Else
                    blnDelete = _settings.CleanupWorkerFiles
                End If
                Try
                    If blnDelete Then File.Delete(strFile)
                Catch ex As Exception
                    ErrorLog.ActiveErrorLogWriter.WriteToLog(MODULE_NAME, "CleanupApplication", strFile & ": " & ex.Message)
                End Try
            Next
            For Each strFolder As String In Directory.GetDirectories(strDataFolder, "*", SearchOption.AllDirectories).OrderByDescending(Function(s) s.Length)
                If Directory.GetFileSystemEntries(strFolder).Length = 0 Then Directory.Delete(strFolder)
            Next
        End Sub

        ''' <summary>Removes the Windows tasks named in Schedules.XML and Settings\NTFSCAScheduleInfo.xml.</summary>
        Private Sub DeleteScheduledTasks(ByVal strDataFolder As String)
            Dim lstTaskNames As New List(Of String)
            For Each strTaskFile As String In {Path.Combine(strDataFolder, mGlob.SCHEDULE_DETAILS), Path.Combine(strDataFolder, "Settings", "NTFSCAScheduleInfo.xml")}
                If File.Exists(strTaskFile) Then
                    Dim dsTasks As New DataSet
                    dsTasks.ReadXml(strTaskFile)
                    For Each dtTasks As DataTable In dsTasks.Tables
                        If dtTasks.Columns.Contains("TaskName") Then
                            For Each drTask As DataRow In dtTasks.Rows
                                lstTaskNames.Add(drTask("TaskName").ToString())
                            Next
                        End If
                    Next
                End If
            Next
            Dim objScheduler As New ScheduleTaskSettings
            For Each strTaskName As String In lstTaskNames
                Try
                    If objScheduler.IsTaskExists(strTaskName) Then objScheduler.DeleteTask(strTaskName)
                Catch ex As Exception
                    ErrorLog.ActiveErrorLogWriter.WriteToLog(MODULE_NAME, "DeleteScheduledTasks", strTaskName & ": " & ex.Message)
                End Try
            Next
        End Sub

        ''' <summary>On a SQL Server back end, drops the suite's databases (named PelveraNTFSSecurityManagementSuite…).</summary>
        Private Sub DropSQLDatabases(ByVal strDataFolder As String)
            Dim objCn As Object = Nothing
            Dim objRs As Object = Nothing
            Try
                If Not File.Exists(Path.Combine(strDataFolder, "Settings", DatabaseUtilities.SQL_SERVER_SETTINGS)) Then Exit Sub
                If Not Utilities.IsDataBaseSettingsAvailable() OrElse ADConnectionManager.BackEndDatabase <> mGlob.backendDatabase.SQLServer Then Exit Sub
                If Not DatabaseUtilities.OpenDBConnectionEx(objCn, "master") Then
                    ErrorLog.ActiveErrorLogWriter.WriteToLog(MODULE_NAME, "DropSQLDatabases", "Unable to connect to " & ADConnectionManager.SQLServerName)
                    Exit Sub
                End If
                Dim lstDatabases As New List(Of String)
                If DatabaseUtilities.OpenRecordsetEx(objCn, objRs, "SELECT name FROM sys.databases WHERE name LIKE '" & DatabaseUtilities.SQLDB_NAME_SETTINGS_DATABASE & "%'") Then
                    Do While Not objRs.EOF
                        lstDatabases.Add(objRs.Fields("name").Value.ToString())
                        objRs.MoveNext()
                    Loop
                End If
                DatabaseUtilities.CloseRecordsetEx(objRs)
                For Each strDatabase As String In lstDatabases
                    objCn.Execute("DROP DATABASE [" & strDatabase & "]")
                Next
            Catch ex As Exception
                ErrorLog.ActiveErrorLogWriter.WriteToLog(MODULE_NAME, "DropSQLDatabases", ex.Message)
            Finally
                DatabaseUtilities.CloseDBConnectionEx(objCn)
            End Try
        End Sub
    End Class

    ''' <summary>The wizard's one page: the cleanup options.</summary>
    Friend Class CleanupWizardNavigator
        Inherits NavigatorBase

        Private ReadOnly _settings As CleanupSettings

        Public Sub New(ByVal containerPanel As Panel, ByVal settings As CleanupSettings)
            MyBase.New(containerPanel)
            _settings = settings
        End Sub

        Protected Overrides Function CreateFormView(ByVal viewName As String) As FormView
            Return New Global.Uninstall.Views.CleanupOptionsView(viewName, _settings)
        End Function

        Protected Overrides Sub Initialize()
            ViewNames.AddLast("CleanupOptions")
        End Sub
    End Class

End Namespace
