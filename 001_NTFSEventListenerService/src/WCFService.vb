Imports System.ServiceModel
Imports System.Net.Sockets
Imports NTFSSecurityManagementSuiteCommon
Imports Common = NTFSSecurityManagementSuiteCommon
Public Class WCFService
    Private Const cClassName As String = "HostWCFService"
    Private m_ServiceHost As ServiceHost
    Private m_BaseAddress As Uri
    Private _PortNumber As Integer

    Public Sub New()
        _PortNumber = 0
    End Sub

    Public Property PortNumber() As Integer
        Get
            Return _PortNumber
        End Get
        Set(ByVal value As Integer)
            _PortNumber = value
        End Set
    End Property


    Friend Sub HostService()
        Dim strError As String = String.Empty
        Try
            ' Any existing host is released first so HostService can be called again. Close throws
            ' on a faulted host, so a faulted one is aborted instead.
            If m_ServiceHost IsNot Nothing Then
                If (m_ServiceHost.State <> CommunicationState.Faulted) Then
                    m_ServiceHost.Close()
                Else
                    m_ServiceHost.Abort()
                End If
                m_ServiceHost = Nothing
            End If
            ' Zero means no port was supplied; the default stays in the field, so a later call
            ' reuses 8732.
            If _PortNumber = 0 Then
                _PortNumber = 8732
            End If

            ' A busy port skips hosting entirely: only a log entry is written, and m_ServiceHost
            ' stays Nothing.
            If test(PortNumber) Then
                m_BaseAddress = New Uri(String.Format("net.tcp://localhost:{0}/MonitorService", PortNumber))

                m_ServiceHost = New ServiceHost(GetType(MonitorService), m_BaseAddress)
                ' No security, as the console's client binding (frmEventViewer.GetMonitorsBinding) uses.
                m_ServiceHost.AddServiceEndpoint(GetType(IMonitorService), New NetTcpBinding(SecurityMode.None), "")

                m_ServiceHost.Open()


                If m_ServiceHost.State = CommunicationState.Opened Then
                    WriteToLog(Err.Number, "WCF Service is hosted for Listening.", cClassName, "HostWCFService")
                    ' The port is saved only after a successful open, so a failed attempt writes
                    ' nothing.
                    Common.Channel.Operations.ListenerStatusInfo.WritePortSettingintoXML(PortNumber)
                End If
            Else
                strError = "Unable to Host the WCF Service, Port " & PortNumber & " is already used by another application."

                WriteToLog(Err.Number, strError, cClassName, "HostWCFService")


            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cClassName, "HostWCFService")
        End Try
    End Sub

    Friend Sub StopService()
        Try
            If m_ServiceHost IsNot Nothing Then
                If (m_ServiceHost.State <> CommunicationState.Faulted) Then
                    m_ServiceHost.Close()
                Else
                    m_ServiceHost.Abort()
                End If
                ' Clearing the field lets StopService run again, or HostService follow it, without
                ' touching a closed host.
                m_ServiceHost = Nothing
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cClassName, "StopWCFService")
        End Try

    End Sub

    ''' <summary>
    ''' Tries to bind a TcpClient to all local addresses on the port. If another socket holds the
    ''' port, say 8732, the constructor throws and the result is False. Otherwise the socket is
    ''' closed at once and the result is True.
    ''' </summary>
    Private Function test(ByVal PortNumber As Integer) As Boolean

        Dim clientSocket As TcpClient = Nothing
        Try
            clientSocket = New TcpClient(New System.Net.IPEndPoint(System.Net.IPAddress.Any, PortNumber))
            clientSocket.Close()
            Return True
        Catch ex As Exception
            Return False
        Finally
            If clientSocket IsNot Nothing Then
                clientSocket = Nothing
            End If
        End Try
    End Function
End Class
