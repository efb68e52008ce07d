' Runs the uninstall wizard as a single-instance Windows Forms application and, after its main
' form closes, starts the Windows Installer removal if one was requested. Startup sets up the
' error log, refuses to continue while the main or scheduler process is running, and warns when a
' listener service still exists. Cancelling startup ends the application before the wizard form is
' shown. Thread and unhandled exceptions are shown to the user and logged when an active log
' writer exists. The Shutdown handler reads _uninstallRequested, so whatever sets it must do so
' before the wizard form closes.
Imports System.Threading
Imports Pelvera.Windows.Application.Logging
Imports NTFSSecurityManagementSuiteCommon
Imports DatabaseHelpers

Namespace My

    Partial Friend Class MyApplication
        Inherits Global.Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        Private m_objErrorLogWriter As IErrorLogWriter
        ''' <summary>
        ''' Friend so other code in the assembly can request the uninstall; it is read only in
        ''' Application_Shutdown.
        ''' </summary>
        Friend _uninstallRequested As Boolean = False

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = True
            Me.EnableVisualStyles = True
            ' Keeps MySettings.AutoSaveSettings from saving settings when the application shuts
            ' down.
            Me.SaveMySettingsOnExit = False
            ' Shutdown fires once the wizard form closes, which is when the uninstall request is
            ' acted on.
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.NTFSSecurityManagementSuiteTaskCleaner.Wizards.CleanupUninstallWizard
        End Sub

        Private Sub Application_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown

            If (_uninstallRequested = True) Then
                Try
                    ' Process.Start returns without waiting, so the installer keeps running after
                    ' this application exits; /qb- shows basic progress with no closing modal
                    ' dialog.
                    System.Diagnostics.Process.Start("MsiExec.exe", "/uninstall {4FE97EF6-86D9-41BD-BFAE-AADD5874C3B0} /qb-")

                    ' Shortcut deletion comes after the installer launch, so it is skipped
                    ' whenever starting MsiExec throws.
                    If System.IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Desktop) + "\" + DatabaseUtilities.PRODUCT_VERSION_SHORTCUT) Then
                        System.IO.File.Delete(Environment.GetFolderPath(Environment.SpecialFolder.Desktop) + "\" + DatabaseUtilities.PRODUCT_VERSION_SHORTCUT)
                    End If

                Catch ex2 As Exception
                    MessageBox.Show("Pelvera NTFS Security Management Suite Uninstall Wizard is unable to invoke Windows Installer program to remove Pelvera NTFS Security Management Suite application" & vbCrLf & vbCrLf & ex2.Message & "Please uninstall Pelvera NTFS Security Management Suite application manually using 'Add/Remove programs' applet available in the Control Panel", "Pelvera NTFS Security Management Suite Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Try
                        ' Opens Add/Remove Programs as the fallback; any failure here is ignored
                        ' because the user has already been told to uninstall manually.
                        System.Diagnostics.Process.Start("control.exe", "appwiz.cpl")
                    Catch
                    End Try
                End Try
            End If


        End Sub

        Private Sub Application_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup

            ' Makes relative paths used later resolve against the user's desktop.
            Environment.CurrentDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

            AddHandler System.Windows.Forms.Application.ThreadException, New ThreadExceptionEventHandler(AddressOf Application_ThreadException)
            Control.CheckForIllegalCrossThreadCalls = False
            System.Windows.Forms.Application.EnableVisualStyles()
            LoadApplicationVersionInfo()

            ' Runs before the process check so the log path is configured when that check logs
            ' errors; a failure cancels startup without any message.
            If (InitializeErrorLog() = False) Then
                e.Cancel = True
                Exit Sub
            End If

            ' True means another instance is running or the check itself failed, and either way
            ' the wizard stops.
            Dim blnResult As Boolean = EnsureApplicationInstanceRunning()
            If blnResult = True Then
                MessageBox.Show("Uninstall Wizard is unable to proceed as Pelvera NTFS Security Management Suite application is running currently. Close all Pelvera NTFS Security Management Suite application instances and try again.", "Pelvera NTFS Security Management Suite Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Cancel = True
                Exit Sub
            End If
            ' Only informs the user; startup continues even when the service exists.
            CheckListenerServiceExists()
        End Sub


        Private Sub LoadApplicationVersionInfo()
            Dim ApplicationVersionInfo As FileVersionInfo = Nothing

            Try
                ApplicationVersionInfo = FileVersionInfo.GetVersionInfo(System.Windows.Forms.Application.ExecutablePath)
            Catch ex As Exception
                ApplicationVersionInfo = Nothing
            End Try

        End Sub

        Private Function InitializeErrorLog() As Boolean
            Dim blnCreated As Boolean = False

            Try
                m_objErrorLogWriter = ErrorLog.CreateErrorLogWriter(LogFileType.CentralizedLog)

                m_objErrorLogWriter.ProductName = "PelveraNTFSSecurityManagementSuite"
                m_objErrorLogWriter.ProductLongName = "Pelvera NTFS Security Management Suite"
                m_objErrorLogWriter.ProductVersion = DatabaseUtilities.PRODUCT_VERSION_NUMBER
                ' The log path comes from the configuration reader; any exception in this block
                ' makes the method return False.
                m_objErrorLogWriter.ErrorLogPath = mGlob.RetrieveDataFromConfiguration()

                blnCreated = True

            Catch SysException As Exception
                blnCreated = False

            End Try

            Return blnCreated

        End Function
        Public Function EnsureApplicationInstanceRunning() As Boolean
            Dim Result As Boolean = False
            Dim objProcesses() As System.Diagnostics.Process = Nothing
            Try
                objProcesses = System.Diagnostics.Process.GetProcessesByName("NTFSSecurityManagementSuite")

                ' Example: if one main process is found, Exit Try skips the scheduler lookup and
                ' the result stays True.
                If Not objProcesses Is Nothing AndAlso objProcesses.Length > 0 Then
                    Result = True
                    Exit Try
                End If

                objProcesses = Nothing
                objProcesses = System.Diagnostics.Process.GetProcessesByName("NTFSSecurityManagementSuiteSchedule")

                If Not objProcesses Is Nothing AndAlso objProcesses.Length > 0 Then
                    Result = True
                End If

            Catch eX2 As InvalidOperationException
                ' A failed lookup counts as running, so the wizard refuses to proceed rather than
                ' uninstall under a live process.
                Result = True
                ErrorLog.ActiveErrorLogWriter.WriteToLog("Startup", "EnsureApplicationInstanceRunning", eX2.Message)
            Catch ex2 As Exception
                Result = True
                ErrorLog.ActiveErrorLogWriter.WriteToLog("Startup", "EnsureApplicationInstanceRunning", ex2.Message)
            End Try

            Return Result
        End Function
        Private Sub Application_ThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
            ' Any exception while reporting is swallowed so the handler cannot raise a new error
            ' of its own.
            Try
                Dim ex As Exception = e.Exception
                MessageBox.Show("The following error occurred: " & vbCrLf & vbCrLf & ex.Message, "Pelvera NTFS Security Management Suite Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                If ErrorLog.ActiveErrorLogWriter IsNot Nothing Then
                    ErrorLog.ActiveErrorLogWriter.WriteToLog("Startup", "OnThreadException", ex)
                End If


            Catch ex2 As Exception

            End Try
        End Sub

        Private Sub Application_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException

            Try
                Dim ex As Exception = e.Exception
                MessageBox.Show("An unhandled exception occurred: " & vbCrLf & vbCrLf & ex.Message, "Pelvera NTFS Security Management Suite Uninstall Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                If ErrorLog.ActiveErrorLogWriter IsNot Nothing Then
                    ErrorLog.ActiveErrorLogWriter.WriteToLog("Startup", "OnUnhandledException", ex)
                End If
            Catch ex2 As Exception

            End Try
        End Sub

        Private Sub CheckListenerServiceExists()
            Try
                If NTFSChangeAuditorUtility.WindowsService.IsExists("NTFS Listener Service") Then
                    Dim strMessage As String = String.Format("Please uninstall the service '{0}' either by using 'Control panel' or 'Start Menu'.", "NTFS Listener Service")
                    MessageBox.Show(strMessage, "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Catch ex As Exception
                ' Errors while checking for the service are only logged; the wizard still starts.
                ErrorLog.ActiveErrorLogWriter.WriteToLog("Startup", "IsServiceExists", ex.Message)
            End Try
        End Sub


    End Class
End Namespace
