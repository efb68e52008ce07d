' Shows a live feed of events from the "NTFS Listener Service" and keeps the service's name,
' description and status up to date. The first activation starts a background task that polls
' about once a second. While the service runs, the task reads its details, marshals them onto the
' UI thread, and, if there is no startup error, opens a duplex net.tcp WCF session and logs in.
' When the service stops, the form shows "Stopped" and drops the proxy and factory so the next
' poll can reconnect. Closing the form sets a flag that ends the polling loop, logs out and aborts
' the factory.
Imports System.Data.Common
Imports System.ServiceModel
Imports System.Threading
Imports NTFSChangeAuditorAnalyser
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSChangeAuditorUtility
Imports NTFSSecurityManagementSuiteCommon.Channel
Imports NTFSSecurityManagementSuiteCommon.Channel.Operations

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmEventViewer
    Private cname As String = "frmEventViewer"
    Private m_servicename As String
    Private m_isWatcherLoadComplete As Boolean

    Private moduleForm As IWindowsServiceManager
    Private ServiceList As List(Of NTFSSecurityManagementSuiteCommon.Channel.Operations.ListenerStatusInfo)

    Private live_monitor As IMonitorService
    Private live_monitor_factory As DuplexChannelFactory(Of IMonitorService)
    ''' <summary>
    ''' Holds the TCP port read in Form_Load; it is used as the port of the monitor endpoint.
    ''' </summary>
    Private _IsMonitorPortChanged As Integer = 0
    ''' <summary>
    ''' Works as a connected flag despite its name: it is set after a successful Login and cleared
    ''' when the service is seen stopped, so each run of the service gets one connection.
    ''' </summary>
    Private m_IsServiceInDebugMode As Boolean
    ''' <summary>
    ''' Set only in FormClosing; the background loop checks it before each poll.
    ''' </summary>
    Private IsIntentionalDisconnect As Boolean = False

    ''' <summary>
    ''' The setter discards its value, so this always returns the port stored by Form_Load.
    ''' </summary>
    Private Property IsMonitorPortChanged() As Integer
        Get
            Return _IsMonitorPortChanged
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property


    Public Sub New(ByVal ServiceName As String)
        ' This call is required by the designer.
        InitializeComponent()
        SetServiceName(ServiceName)
    End Sub

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Me._IsMonitorPortChanged = ListenerStatusInfo.GetTCPPortSettings()
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    Private Sub Form_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Activated fires on every focus change; the flag makes sure only one watcher task is ever
        ' started.
        If (Not m_isWatcherLoadComplete) Then
            m_isWatcherLoadComplete = True
            StartBackGroundWatcherForServiceInfo()
        End If
    End Sub

    Private Sub SetServiceName(ByVal ServiceName As String)
        Me.m_servicename = ServiceName
        ' Audit supplies the service description and status that SetCurrentInfo reads.
        moduleForm = New Audit
        With Me.EventViewerText
            .ReadOnly = True
        End With
        ' Pressing Esc therefore runs the same logout-and-close path as the Close button.
        Me.CancelButton = Me.CloseButton
    End Sub

    ''' <summary>
    ''' Called on the background thread. The service queries run there, and only the control updates
    ''' are queued to the UI thread.
    ''' </summary>
    Private Sub SetCurrentInfo()
        Try
            Dim current_directory As String = moduleForm.Description
            Dim current_status As String = moduleForm.ServiceStatus()
            Dim error_details As String = GetErrorDetails()
            If Me.IsDisposed Then Return
            ' BeginInvoke needs a window handle, so one is created if the form has not been shown
            ' yet.
            If (Not Me.IsHandleCreated) Then
                Me.CreateHandle()
            End If
            Me.BeginInvoke(Sub()
                               Me.ServiceNameTextBox.Text = m_servicename
                               Me.DescriptionInput.Text = current_directory
                               Me.StatusTextBox.Text = (current_status + error_details)
                               ' The WCF connection is tried only when there is no startup error.
                               ' Because this runs inside the UI-thread lambda, the client is
                               ' created on the UI thread.
                               If (String.IsNullOrEmpty(error_details)) Then
                                   StartUpWCFClient()
                               End If
                           End Sub)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, cname, "SetCurrentInfo")
        End Try
    End Sub

    Private Function GetErrorDetails() As String
        Dim _strError As String = String.Empty
        Dim sbError As New Text.StringBuilder
        ' A non-empty message "X" comes back as " (X)" and is appended to the status text. An
        ' empty or null message yields an empty string.
        Dim error_message As String = ListenerStatusInfo.GetStartUpErrorDetails()

        If (Not String.IsNullOrEmpty(error_message)) Then
            sbError.AppendFormat(" ({0})", error_message)
            Return sbError.ToString()
        End If

        Return _strError
    End Function

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        If (live_monitor IsNot Nothing) Then
            Try
                If (WindowsService.IsRunning("NTFS Listener Service")) Then
                    live_monitor.Logout()
                End If
                live_monitor = Nothing
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, ex.Message, cname, "btnClose_Click")
            End Try
        End If
        ' Closing raises FormClosing, which finds live_monitor already cleared and only aborts the
        ' factory.
        Me.Close()
    End Sub

    Private Sub StartupWCFClient()
        Dim monitor_binding As NetTcpBinding = Nothing
        Dim monitor_endpoint As EndpointAddress = Nothing
        Dim call_back_context As InstanceContext = Nothing
        Dim live_monitor_channel As DuplexChannelFactory(Of IMonitorService) = Nothing
        Try
            If (WindowsService.IsRunning("NTFS Listener Service")) Then
                StatusTextBox.Text = "Running"
                ' This guard matters because the watcher calls this every second; without it each
                ' tick would open a new channel and log in again. If Login throws, the flag stays
                ' False and the next tick retries.
                If (Not m_IsServiceInDebugMode) Then
                    monitor_binding = GetMonitorsBinding()
                    monitor_endpoint = New EndpointAddress(String.Format("net.tcp://localhost:{0}/MonitorService", Me.IsMonitorPortChanged()))

                    call_back_context = New InstanceContext(New MonitorServiceCallback(Me))
                    live_monitor_channel = New DuplexChannelFactory(Of IMonitorService)(call_back_context, monitor_binding, monitor_endpoint)
                    live_monitor = live_monitor_channel.CreateChannel()

                    live_monitor.Login()
                    m_IsServiceInDebugMode = True
                    ' The factory is stored only after Login succeeds. On failure the local
                    ' factory is aborted in the Catch block instead.
                    live_monitor_factory = live_monitor_channel
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, cname, "StartupWCFClient")
            If (live_monitor_channel IsNot Nothing) Then
                live_monitor_channel.Abort()
            End If
        End Try
    End Sub

    Public Sub UpdateEventViewerText(ByVal strMessage As String)
        Try
            Dim MaxLength As Integer = EventViewerText.MaxLength
            ' Clears the box when the new text would go past its limit. For example, with
            ' MaxLength 100, 90 characters shown and a 20-character message, 110 > 100, so the box
            ' is cleared and then shows only the new line.
            If ((EventViewerText.TextLength + strMessage.Length) > MaxLength) Then
                EventViewerText.Text = String.Empty  '' Clear the text before adding new text.
                EventViewerText.AppendText(strMessage + vbNewLine)
                EventViewerText.ScrollToCaret()
            Else
                EventViewerText.AppendText(strMessage + vbNewLine)
                EventViewerText.ScrollToCaret()
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, cname, "UpdateEventViewerText")
        End Try
    End Sub

    Private Function GetMonitorsBinding() As System.ServiceModel.NetTcpBinding
        Dim mBinding As System.ServiceModel.NetTcpBinding = New System.ServiceModel.NetTcpBinding
        With mBinding
            .Security.Mode = System.ServiceModel.SecurityMode.None
            .MaxReceivedMessageSize = System.Int32.MaxValue
            .MaxBufferSize = System.Int32.MaxValue
            .MaxBufferPoolSize = System.Int32.MaxValue
            ' One-day timeouts keep the long-lived duplex session from being dropped during quiet
            ' periods with no events.
            .OpenTimeout = TimeSpan.FromDays(1)
            .SendTimeout = TimeSpan.FromDays(1)
            .ReceiveTimeout = TimeSpan.FromDays(1)
        End With
        Return mBinding
    End Function

    Private Sub frmEventViewer_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Set first so the background loop stops polling and cannot reconnect while the form
        ' closes.
        Me.IsIntentionalDisconnect = True
        If (live_monitor IsNot Nothing) Then
            Try
                If (WindowsService.IsRunning("NTFS Listener Service")) Then
                    live_monitor.Logout()
                End If
                live_monitor = Nothing
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, ex.Message, cname, "btnClose_Click")
            Finally
                If (live_monitor IsNot Nothing) Then
                    live_monitor = Nothing
                End If
            End Try
        End If
        AbortMonitorFactory()
    End Sub

    Private Sub AbortMonitorFactory()
        ' Swaps the field for Nothing in one step, so only one caller gets a factory to abort.
        ' Later calls from the stopped-service branch or from closing do nothing.
        Dim factory As DuplexChannelFactory(Of IMonitorService) = Interlocked.Exchange(live_monitor_factory, Nothing)
        If (factory IsNot Nothing) Then
            factory.Abort()
        End If
    End Sub
    Private Sub StartBackGroundWatcherForServiceInfo()
        Task.Factory.StartNew(AddressOf Me.BackgroundWatcher)
    End Sub

    <MTAThread()>
    Private Sub BackgroundWatcher()
        Try
            While Not Me.IsIntentionalDisconnect
                ' The sleep comes before each check, so the first poll runs about one second after
                ' activation.
                Threading.Thread.Sleep(1000)
                StartServiceForLiveMonitor()
            End While
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, cname, "StartBackGroundWatcherForServiceInfo")
        End Try
    End Sub

    Private Sub StartServiceForLiveMonitor()
        If (WindowsService.IsRunning("NTFS Listener Service")) Then
            SetCurrentInfo()
        Else
            ' Skips the UI update once the form is disposed, because BeginInvoke would then fail.
            If Me.IsDisposed Then Return
            Me.BeginInvoke(Sub()
                               StatusTextBox.Text = "Stopped"
                               If (live_monitor IsNot Nothing) Then
                                   live_monitor = Nothing
                                   ' The message is appended only when a proxy existed, so each
                                   ' stop is reported once rather than on every poll.
                                   Me.EventViewerText.AppendText("Stopped Processing..." & vbNewLine & vbNewLine)
                               End If
                               ' Clearing the flag and the factory lets StartupWCFClient build a
                               ' fresh connection once the service is running again.
                               m_IsServiceInDebugMode = False
                               AbortMonitorFactory()
                           End Sub)
        End If
    End Sub
End Class
End Namespace
