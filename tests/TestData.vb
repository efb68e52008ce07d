Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon

<Assembly: Xunit.TestFramework("Security.Tests.ShellFirstTestFramework", "Security.Tests")>

' xunit's own framework, which first makes the main program's My.Forms, as the program's start
' does. A CreateObject that finds no class (WMI, in the collector tests) makes Mono's VB runtime
' load the types of every assembly in the folder; in the main program that fails on the CAP forms
' (System.Activities is not in Mono), and a My.Forms loaded after that fails for good, so a later
' class's start (CheckMDAC's splash screen) stops at a message box.
Public Class ShellFirstTestFramework
    Inherits Xunit.Sdk.XunitTestFramework

    Public Sub New(ByVal objMessageSink As Xunit.Abstractions.IMessageSink)
        MyBase.New(objMessageSink)
        Dim objShell As Assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NTFS Security Management Suite.exe"))
        objShell.GetType("My.MyProject").GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
    End Sub

End Class

' What several test classes set up or read back.
Friend Module TestData

    ' The temporary data folder a test class works on, named by the configuration file the program
    ' reads (ProductConfiguration under CommonAppDataPath), with its Settings folder.
    Friend Function NewSuiteDataFolder(ByVal strPrefix As String) As String
        Dim strRoot As String = Path.Combine(Path.GetTempPath(), strPrefix & "-" & Guid.NewGuid().ToString("N"))
        Dim strDataFolder As String = Path.Combine(strRoot, "Pelvera NTFS Security Management Suite")
        Directory.CreateDirectory(Path.Combine(strDataFolder, "Settings"))
        mGlob.CommonAppDataPath = strRoot
        mGlob.CommonApplicationPath = Nothing
        ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = strDataFolder
        ProductConfiguration.ConfigurationManager.Serialize()
        Return strDataFolder
    End Function

    ' What a test class that opens the main program's (008) windows leaves for the next one: none
    ' of them. Every open form is disposed (a main window left shown and disabled kept the next
    ' class's dialogs from closing), and so are the default instances that the jobs name
    ' (My.Forms.MainForm, and My.Forms.frmScheduleTask, which the main window keeps hidden, out of
    ' OpenForms, once shown), which the next class then gets new.
    Friend Sub DisposeOpenForms(ByVal objShell As Assembly)
        For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToList()
            frmOpen.Dispose()
        Next
        Dim objForms As Object = objShell.GetType("My.MyProject").GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        For Each strForm As String In {"MainForm", "frmScheduleTask"}
            objForms.GetType().GetProperty(strForm).SetValue(objForms, Nothing)
        Next
    End Sub

    ' Whether a form's Load has ended. Mono makes a form Visible before its Load runs, and a Load
    ' that shows a status dialog lets the tests' timers tick inside it: a form driven or hidden
    ' there stays open after its Load. Mono's own is_loaded field tells.
    Friend Function IsLoaded(ByVal frmOpen As Form) As Boolean
        Return CBool(GetType(Form).GetField("is_loaded", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frmOpen))
    End Function

    ' The table names of an Access file, through ADOX.
    Friend Function TableNames(ByVal strDbFile As String) As List(Of String)
        Dim lstNames As New List(Of String)
        Dim objCatalog As Object = CreateObject("ADOX.Catalog")
        objCatalog.ActiveConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDbFile
        For Each objTable As Object In objCatalog.Tables
            lstNames.Add(objTable.Name)
        Next
        Return lstNames
    End Function

End Module
