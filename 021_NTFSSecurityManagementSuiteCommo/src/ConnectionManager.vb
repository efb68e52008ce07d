''' <summary>
''' The connect-as registry the auditor and manager parts hand to their report classes
''' (ConnectionMGRObject): one ConnectAsInfo per domain, looked up by domain name.
''' </summary>
Public Class ConnectionManager

    Private ReadOnly mConnections As New Dictionary(Of String, ConnectAsInfo)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>Hands back the domain's ConnectAsInfo; False when the domain has none.</summary>
    Public Function GetConnectionObject(ByVal strDomainName As String, ByRef objConnectAsInfo As Object) As Boolean
        Dim objInfo As ConnectAsInfo = Nothing
        If strDomainName IsNot Nothing AndAlso mConnections.TryGetValue(strDomainName, objInfo) Then
            objConnectAsInfo = objInfo
            Return True
        End If
        Return False
    End Function

    ''' <summary>The connection status stored for the domain; NotConnected when it has none.</summary>
    Public Function GetConnectionStatus(ByVal strDomainName As String) As Object
        Dim objInfo As Object = Nothing
        If GetConnectionObject(strDomainName, objInfo) Then
            Return objInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMgrPropertyConnectionStatus)
        End If
        Return mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
    End Function

End Class
