' Configures the Visual Basic application framework for a single-instance, Windows-authenticated
' program and prepares its environment in the Startup handler before the main form is created.
' Startup makes sure the Export and Settings folders exist and writes a default
' SQLServerDetails.xml when it is missing. It then reads that file through StartupModule helpers
' into shared ADConnectionManager properties: back end, module display, enumeration mode and
' last-logon filter. mGlob evaluation state can override the back end. Any exception during
' startup is logged and ends the process, while later unhandled exceptions are logged and the
' program keeps running.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace My
    Partial Friend Class MyApplication

        ''' <summary>
        ''' With ShutdownMode.AfterMainFormCloses the process ends as soon as MainForm closes, even
        ''' if other forms are still open, and My.Settings are saved at that point.
        ''' </summary>
        Public Sub New()
            MyBase.New(Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = True
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        ''' <summary>
        ''' The framework raises Startup before calling this, so every ADConnectionManager value set
        ''' below is already in place when MainForm is built.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = My.Forms.MainForm
        End Sub

        Private Sub Application_Shutdown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shutdown

        End Sub

        Private Sub Application_Startup(ByVal sender As Object, ByVal E As ApplicationServices.StartupEventArgs) Handles Me.Startup

            Dim lobjStart As New NTFSSecurityManagementSuite.clsStartup
            ' Both flags are set to False before FindDatabase and then read as its results, so
            ' they stay False unless that call changes them.
            Dim lblnConnected As Boolean, lblnADsecUpdate As Boolean, lstrConn As String, lstrDatabasePath As String

            Try
                mVariables.GStr_MsgCap = mGlob.PRODUCT_NAME

                'check for required dlls.
                If StartupModule.CheckRequiredDlls() = False Then End

                'Hande Error
                Err.Clear()
                If Err.Number > 0 Or lobjStart Is Nothing Then
                    MsgBox("Unable to create evaluation component.", MsgBoxStyle.Critical, mVariables.GStr_MsgCap)
                    End
                End If

                frmSplash.Show()
                ' Settings must exist before the next step writes SQLServerDetails.xml into it.
                If (Directory.Exists(mGlob.CurrentPath("Export", True))) = False Then
                    MkDir(mGlob.CurrentPath("Export", True))
                End If
                If (Directory.Exists(mGlob.CurrentPath("Settings", True))) = False Then
                    MkDir(mGlob.CurrentPath("Settings", True))
                End If

                ' On first run a default file is written with the literals "MDB" and "ShowAll",
                ' which match the cases tested below, together with the current
                ' ADConnectionManager values, and the session is flagged as a first-time load.
                If (System.IO.File.Exists(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"))) = False Then
                    mGlob.CheckandCreateDatabaseSettings(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), "MDB", True, "", "", ADConnectionManager.EnumerationMode, False, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, "ShowAll", ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)
                    ReportHelpers.IsFirstTimeLoad = True
                End If


                lblnConnected = False
                lblnADsecUpdate = False

                '// Check the database server connection
                lstrConn = StartupModule.FindDatabase(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), lblnConnected, ADConnectionManager.SQLServerName, ADConnectionManager.SQLServerUserName, lblnADsecUpdate)

                ' Only the exact string "MDB" selects MS Access, and any other returned value,
                ' including an empty string, selects SQL Server.
                Select Case lstrConn
                    Case "MDB"
                        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
                    Case Else
                        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
                End Select

                lstrDatabasePath = StartupModule.FindShowModules(System.IO.Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"))

                ' Only the exact string "ShowAll" shows every module, and anything else means only
                ' specified modules.
                Select Case lstrDatabasePath
                    Case "ShowAll"
                        ADConnectionManager.DisplayModules = mGlob.ModulesToDisplay.ShowAll
                    Case Else
                        ADConnectionManager.DisplayModules = mGlob.ModulesToDisplay.ShowSpecified
                End Select

                mGlob.CheckEval(False, "NTFS Security Auditor", "4.1.0")

                ' An expired evaluation forces MS Access, overriding the choice made above, so
                ' this step must come after that Select Case.
                If mGlob.gblnEvalExpired = True Or IsNothing(Trim(mGlob.gstrLicenseType)) Then
                    ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
                End If

                ' The second flag filled by FindDatabase decides whether the SQL database still
                ' has to be created.
                If lblnADsecUpdate = True Then
                    ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.REQUIRED_CREATION
                Else
                    ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.ALREADY_EXISTS
                End If

                ' When FindDatabase reports no connection, SQL authentication is assumed and the
                ' password is loaded from the saved profile of the stored user name.
                If lblnConnected = False Then
                    ADConnectionManager.CurrentAuthMode = ReportHelpers.AuthenticationMode2.SQLAuthentication
                    ADConnectionManager.SQLServerUserPassword = ProfileManagment.GetPasswordForProfile(ADConnectionManager.SQLServerUserName)
                Else
                    ADConnectionManager.CurrentAuthMode = ReportHelpers.AuthenticationMode2.WindowsAuthentication
                End If

                ' For example, with SQL Server chosen, server and user set but the profile
                ' returning an empty password, IsFirstTimeLoad becomes True, the same flag a
                ' freshly written settings file sets.
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) AndAlso lblnConnected = False Then
                    If (String.IsNullOrEmpty(ADConnectionManager.SQLServerName)) Or (String.IsNullOrEmpty(ADConnectionManager.SQLServerUserName)) Or (String.IsNullOrEmpty(ADConnectionManager.SQLServerUserPassword)) Then
                        ReportHelpers.IsFirstTimeLoad = True
                    End If
                End If

                ' The domain controller, server and workstation flags are only read from the file
                ' in AD enumeration mode, and otherwise they keep their current values.
                StartupModule.FindEnumMode(Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), ADConnectionManager.EnumerationMode)
                If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                    StartupModule.FindEnumSettingsforAD(Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations)
                End If

                StartupModule.FindLastlogonFilterDate(Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml"), ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate)

                ' Each call adds a module name as an item with its version as a sub-item.
                mGlob.Modules.Items.Add("NTFS Security Auditor").SubItems.Add("4.1.0")
                mGlob.Modules.Items.Add("NTFS Security Manager").SubItems.Add("3.1.0")
                mGlob.Modules.Items.Add("NTFS Change Auditor").SubItems.Add("2.0.0")

                frmSplash.Close()
                frmSplash.Show()

                StartupModule.CheckMDAC()

                'app start
                mGlob.WriteToLog(0, "", "", "")

                'Initialize stuff here
                StartupModule.Initialize()

                StartupModule.ReadExistingConnection(Path.Combine(mGlob.CurrentPath("Settings", True), "ConnectionDetails.xml"))

                ' Set to one day before now, so a start at 10:00 records 10:00 of the previous
                ' day.
                ReportHelpers.TreeLastRefreshed = DateAdd(DateInterval.Day, -1, Now)
                frmSplash.Close()
                ' Setting a My.Forms default instance to Nothing disposes it, so any later use of
                ' frmSplash gets a new form.
                frmSplash = Nothing

            Catch ex As Exception
                ' Err is filled from the caught exception. End then stops the process at once, so
                ' MainForm is never shown and Shutdown is not raised.
                mGlob.WriteToLog(Err.Number, Err.Description, "Main Startup", "Application startup Event")
                End
            End Try
        End Sub

        ''' <summary>
        ''' With IsSingleInstance a second launch is routed here in the running instance, and its
        ''' command line is ignored.
        ''' </summary>
        Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
        End Sub

        ''' <summary>
        ''' To log unhandled exception.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            Try
                Dim excep As Exception = e.Exception
                mGlob.WriteToLog(Err.Number, excep.Message & "-" & excep.StackTrace, "UnhandledException", "MyApplication_UnhandledException")
                ' Keeping ExitApplication False lets the program continue after logging, and if
                ' logging itself throws, the inner handler logs only the message.
                e.ExitApplication = False
            Catch Excep As Exception
                mGlob.WriteToLog(Err.Number, Excep.Message, "UnhandledException", "MyApplication_UnhandledException")
            End Try
        End Sub

    End Class
End Namespace
