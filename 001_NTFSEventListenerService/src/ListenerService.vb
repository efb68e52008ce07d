Imports System.ServiceProcess
Imports NTFSChangeAuditorAnalyser
Imports NTFSSecurityManagementSuiteCommon
''' <summary>
''' Windows service that hosts the listener controller and the console's WCF endpoint.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class ListenerService
    Inherits System.ServiceProcess.ServiceBase

    'UserService overrides dispose to clean up the component list.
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

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase
        ' A single service instance runs in this process.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New ListenerService}
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ServiceName = "ADC Listener Service"
    End Sub

    Private Const cClassName As String = "EventListenerService.ListenerService"
    Private m_oController As ListenerController
    Private myThread As Threading.Thread
    Private objWCFService As WCFService

    ''' <summary>
    ''' Hosts the console's WCF endpoint on the port last recorded in WCFHostSettings.xml (8732 when
    ''' none is recorded), then starts listening on its own thread so the service controller is not
    ''' kept waiting while the database and alert settings are checked.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            objWCFService = New WCFService()
            objWCFService.PortNumber = Channel.Operations.ListenerStatusInfo.GetTCPPortSettings()
            objWCFService.HostService()
            myThread = New Threading.Thread(AddressOf m_oController.StartListening)
            myThread.IsBackground = True
            myThread.Start()
            WriteToLog(Err.Number, "Started service", cClassName, "OnStart")
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cClassName, "OnStart")
        End Try
    End Sub
    ''' <summary>
    ''' The WCF host closes before listening stops, so no console client is left attached to a
    ''' stopped listener.
    ''' </summary>
    Protected Overloads Overrides Sub OnStop()
        Try
            If Not m_oController Is Nothing Then
                If Not objWCFService Is Nothing Then
                    objWCFService.StopService()
                End If
                m_oController.StopListening()
                WriteToLog(Err.Number, "Stopped service", cClassName, "OnStop")
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cClassName, "OnStop")
        End Try
    End Sub
    ''' <summary>
    ''' This only logs and calls the base method. OnStop is not called from here.
    ''' </summary>
    Protected Overrides Sub OnShutdown()
        WriteToLog(Err.Number, "Shutting down", cClassName, "OnShutdown")
        MyBase.OnShutdown()
    End Sub
    Protected Overrides Sub OnCustomCommand(ByVal command As Integer)
        WriteToLog(Err.Number, "OnCustomCommand", cClassName, "OnCustomCommad")
        MyBase.OnCustomCommand(command)
    End Sub
    ''' <summary>
    ''' ServiceName is replaced after InitializeComponent. It must stay equal to the name
    ''' ProjectInstaller registers, "NTFS Listener Service".
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.ServiceName = "NTFS Listener Service"
        m_oController = New ListenerController()
    End Sub

End Class
