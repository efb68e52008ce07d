''' <summary>
''' The domain connections of ADConnectionManager's connection table, handed to the report
''' components (mVariables.gobjConnectionMGR) as ConnectAsInfo objects.
''' </summary>
Public Class ConnectionManager

    Private Function FindConnection(ByVal strDomainName As String) As DataRow
        If String.IsNullOrEmpty(strDomainName) OrElse ADConnectionManager.ConnectionTable.Columns.Count = 0 Then Return Nothing
        Dim drRows() As DataRow = ADConnectionManager.ConnectionTable.Select("[Domain Name]=" & Quotes(strDomainName))
        If drRows.Length = 0 Then Return Nothing
        Return drRows(0)
    End Function

    ''' <summary>The saved connection status of the domain; NotConnected when it has none.</summary>
    Public Function GetConnectionStatus(ByVal strDomainName As String) As ConMGRConnectionStatusEnum
        Dim drConnection As DataRow = FindConnection(strDomainName)
        If drConnection IsNot Nothing AndAlso drConnection("Connection Status").ToString() = "Connected" Then Return ConMGRConnectionStatusEnum.ConMGRConnectionStatusConnected
        Return ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
    End Function

    ''' <summary>
    ''' Fills a ConnectAsInfo with the domain's saved logon (user name and stored password; none
    ''' for a logon-context connection). False when the domain has no saved connection.
    ''' </summary>
    Public Function GetConnectionObject(ByVal strDomainName As String, ByRef objConnectAsInfo As Object) As Boolean
        Dim drConnection As DataRow = FindConnection(strDomainName)
        If drConnection Is Nothing Then Return False
        Dim strUserName As String = String.Empty
        Dim strPassword As String = String.Empty
        If Not CBool(drConnection("Is LogonContext")) Then ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strUserName, strPassword)
        Dim objInfo As New ConnectAsInfo
        objInfo.SetInfo(ConMGRPropertyEnum.ConMGRPropertyDomainName, strDomainName)
        objInfo.SetInfo(ConMGRPropertyEnum.ConMGRPropertyUserName, strUserName)
        objInfo.SetInfo(ConMGRPropertyEnum.ConMGRPropertyPassword, strPassword)
        objInfo.SetInfo(ConMGRPropertyEnum.ConMGRPropertyConnectionStatus, GetConnectionStatus(strDomainName))
        objConnectAsInfo = objInfo
        Return True
    End Function

End Class
