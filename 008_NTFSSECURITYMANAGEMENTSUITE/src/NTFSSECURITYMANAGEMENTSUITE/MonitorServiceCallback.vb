Imports System.ServiceModel
Imports NTFSSecurityManagementSuiteCommon.Channel

Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' The real-time viewer's side of the MonitorService duplex channel: each message the service
''' pushes is appended to the viewer's text box on the form's own thread.
''' </summary>
<CallbackBehavior(ConcurrencyMode:=ConcurrencyMode.Multiple, UseSynchronizationContext:=False)>
Public Class MonitorServiceCallback
    Implements IMonitorServiceCallback

    Private ReadOnly m_Viewer As frmEventViewer

    Public Sub New(ByVal Viewer As frmEventViewer)
        m_Viewer = Viewer
    End Sub

    Public Sub NotifyClient(ByVal message As String) Implements IMonitorServiceCallback.NotifyClient
        If m_Viewer.IsDisposed Then Exit Sub
        m_Viewer.BeginInvoke(New Action(Of String)(AddressOf m_Viewer.UpdateEventViewerText), message)
    End Sub
End Class
End Namespace
