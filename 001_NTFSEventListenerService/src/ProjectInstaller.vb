Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.ServiceProcess
''' <summary>
''' RunInstaller(True) lets the installer tool find and run this class.
''' </summary>
<RunInstaller(True)> Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    'Installer overrides dispose to clean up the component list.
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

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.NtfsServiceInstaller = New System.ServiceProcess.ServiceInstaller
        Me.ProcessInstaller = New System.ServiceProcess.ServiceProcessInstaller
        '
        'NtfsServiceInstaller
        '
        Me.NtfsServiceInstaller.ServiceName = "NTFS Listener Service"
        Me.NtfsServiceInstaller.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        '
        'ProcessInstaller
        '
        Me.ProcessInstaller.Password = Nothing
        Me.ProcessInstaller.Username = Nothing
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.NtfsServiceInstaller, Me.ProcessInstaller})

    End Sub
    Friend WithEvents NtfsServiceInstaller As System.ServiceProcess.ServiceInstaller
    Friend WithEvents ProcessInstaller As System.ServiceProcess.ServiceProcessInstaller

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
        ' Must match ListenerService.ServiceName, or the registered service won't match the
        ' running one.
        Me.NtfsServiceInstaller.ServiceName = "NTFS Listener Service"
        Me.NtfsServiceInstaller.Description = "Listens to the security event logs of subscribed hosts defined in NTFS Change Auditor."
        ProcessInstaller.Account = ServiceAccount.User
        ProcessInstaller.Username = Environment.UserDomainName & "\" & Environment.GetEnvironmentVariable("UserName")
        'Add initialization code after the call to InitializeComponent

    End Sub

End Class
