Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon
Imports Xunit

' 008, the main program's shell: its start (first-run settings, the local database check), the
' ribbon's dispatcher and the reports pane. The data folder is a temporary one, named by the
' configuration file the program reads. The shell's classes are the program's own (Friend), so they
' are reached by name.
Public Class ShellTests
    Implements IDisposable

    Private Shared ReadOnly mShell As Reflection.Assembly = Reflection.Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NTFS Security Management Suite.exe"))

    Private Shared Function Startup(ByVal strMethod As String, ByVal ParamArray objArgs() As Object) As Object
        Return mShell.GetType("NtfsSecurityReports.StartupModule").GetMethod(strMethod).Invoke(Nothing, objArgs)
    End Function

    Private ReadOnly mDataFolder As String = NewSuiteDataFolder("ShellTests")

    <Fact>
    Public Sub FirstRunSettingsAreWrittenAndReadBackAndTheLocalDatabaseIsChecked()
        Dim strSettings As String = Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")
        Dim objArgs() As Object = {strSettings, False, Nothing, Nothing, False}

        ' As the start writes them on first run.
        mGlob.CheckandCreateDatabaseSettings(strSettings, "MDB", True, "", "", ADConnectionManager.EnumerationMode, False, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, "ShowAll", ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, False)

        Assert.True(File.Exists(Path.Combine(mDataFolder, "Settings", "SQLServerDetails.xml")))
        Assert.Equal("MDB", Startup("FindDatabase", objArgs))
        Assert.True(CBool(objArgs(1)))
        Assert.Equal("ShowAll", Startup("FindShowModules", strSettings))

        Startup("CheckMDAC")
        Assert.True(File.Exists(Path.Combine(mDataFolder, "NTFSSAMain.lst")))
        Assert.True(File.Exists(Path.Combine(mDataFolder, "NTFSSAInfo.src")))
    End Sub

    ''' <summary>
    ''' Hides every shown form but the main window (a hidden dialog ends its ShowDialog without the
    ''' questions its closing may ask); True when there was one.
    ''' </summary>
    Private Shared Function HideOpenedForms(ByVal frmMain As Form) As Boolean
        Dim lstForms As New List(Of Form)
        For Each frmOpen As Form In Application.OpenForms
            If frmOpen IsNot frmMain AndAlso frmOpen.Visible Then lstForms.Add(frmOpen)
        Next
        For Each frmOpen As Form In lstForms
            frmOpen.Visible = False
        Next
        Return lstForms.Count > 0
    End Function

    <Fact>
    Public Sub EveryRibbonTaskNameOpensItsJob()
        Dim strRibbon As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "023_NTFSSuiteRibbon", "src", "UserControl1.xaml.vb"))
        Dim lstWithoutJob As New List(Of String)
        Dim frmMain As Form = Nothing
        Dim strTask As String = Nothing
        ' Another program's application framework that an earlier test made (009's) stays hooked to the
        ' thread's errors and would end the run: it is set aside while this test runs.
        Dim fldThreadException As Reflection.FieldInfo = GetType(Application).GetField("ThreadException", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
        Dim objOtherHandlers As Object = fldThreadException.GetValue(Nothing)
        fldThreadException.SetValue(Nothing, Nothing)
        ' As the program's UnhandledException handler: an error a job leaves unhandled is kept and the
        ' program runs on. A Windows API call Mono lacks (user32) counts as the job reached.
        Dim hndError As New Threading.ThreadExceptionEventHandler(Sub(o, ev) If Not TypeOf ev.Exception Is EntryPointNotFoundException Then lstWithoutJob.Add(strTask & ": " & ev.Exception.Message))
        AddHandler Application.ThreadException, hndError
        ' Exit lets go of the start's data handler, as the program does when it ends; it is put back after.
        Dim fldDataHandler As Reflection.FieldInfo = mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler")
        Dim objDataHandler As Object = fldDataHandler.GetValue(Nothing)
        ' The program's start makes My.Forms first (My.Forms.MainForm), before any form type that
        ' Mono cannot load is touched.
        mShell.GetType("My.MyProject").GetProperty("Forms", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)

        For Each objTask As Match In Regex.Matches(strRibbon, "MyControlEventArgs\(\w+, \w+, \w+, ""([^""]+)""\)")
            strTask = objTask.Groups(1).Value
            ' These two only fold and unfold the ribbon.
            If strTask = "Collapsed" OrElse strTask = "Expanded" Then Continue For
            If frmMain Is Nothing OrElse frmMain.IsDisposed Then
                frmMain = CType(Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.MainForm")), Form)
                frmMain.Show()
            End If
            Dim blnOpened As Boolean = False
            ' A dialog the job shows is closed from inside its own message loop.
            Dim tmrClose As New Timer With {.Interval = 500}
            AddHandler tmrClose.Tick, Sub() blnOpened = HideOpenedForms(frmMain) Or blnOpened
            tmrClose.Start()
            Try
                CObj(frmMain).RunRibbonTask(strTask)
            Catch ex As TypeLoadException
                ' The job was reached, and needs a type Mono lacks (System.Activities for the DAC forms).
                blnOpened = True
            End Try
            blnOpened = HideOpenedForms(frmMain) Or blnOpened Or frmMain.IsDisposed
            For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot frmMain).ToList()
                frmOpen.Dispose()
            Next
            tmrClose.Stop()
            ' Only Exit closes the main window.
            If Not blnOpened OrElse frmMain.IsDisposed <> (strTask = "Exit") Then lstWithoutJob.Add(strTask)
            ' Mono leaves the owner disabled when a modal dialog is hidden instead of closed.
            frmMain.Enabled = True
        Next
        RemoveHandler Application.ThreadException, hndError
        fldThreadException.SetValue(Nothing, objOtherHandlers)
        fldDataHandler.SetValue(Nothing, objDataHandler)

        Assert.Empty(lstWithoutJob)
    End Sub

    <Fact>
    Public Sub AnActionPaneReportOpensItsWizardOnThatReport()
        mShell.GetType("My.MyProject").GetProperty("Forms", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)
        Dim frmMain As Form = CType(Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.MainForm")), Form)
        frmMain.Show()
        Dim tvwActions As TreeView = CType(frmMain.Controls.Find("TvwActionStandard", True)(0), TreeView)
        ' The effective-access vulnerability report, whose wizard asks for the accounts first.
        tvwActions.SelectedNode = tvwActions.Nodes.Find("Report238", True)(0)
        Dim blnFromPane As Boolean = False
        Dim blnAccountsStep As Boolean = False
        Dim tmrClose As New Timer With {.Interval = 500}
        AddHandler tmrClose.Tick, Sub()
                                      For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "frmSVWizard" AndAlso f.Visible).ToList()
                                          blnFromPane = CObj(frmOpen).IsInputFromActionPane
                                          blnAccountsStep = frmOpen.Controls.Find("frSelectAccounts", True)(0).Visible
                                          frmOpen.Visible = False
                                      Next
                                  End Sub
        tmrClose.Start()
        CType(frmMain.GetType().GetProperty("cmnuActionOpen", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(frmMain), ToolStripItem).PerformClick()
        tmrClose.Stop()
        frmMain.Dispose()

        Assert.True(blnFromPane)
        Assert.True(blnAccountsStep)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeOpenForms(mShell)
    End Sub

End Class
