Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports NTFSSecurityManagementSuiteCommon

Namespace Global.NTFSSecSuiteSupport
''' <summary>
''' The suite's network enumerator, created by its ProgID "NTFSSecSuiteSupport.ARKInfo". It lists the
''' domains of the network, the computers of a domain and the accounts and groups of a computer
''' through the Windows (WinNT) directory provider, and writes what it finds into the tables the
''' callers read: tblDomains and tblServers of the given Access file (IsMDB) or the recordset handed
''' in as rsSQLConnct, and tblAllAccounts / tblDCAllAccounts of the enumeration file.
''' </summary>
<ProgId("NTFSSecSuiteSupport.ARKInfo"), ComVisible(True)>
Public Class ARKInfo

    Public Property ErrorLogFileName As String = String.Empty
    Public Property IsMDB As Boolean = True
    ''' <summary>An open recordset on the SQL Server table that receives the rows when IsMDB is False.</summary>
    Public Property rsSQLConnct As Object
    Public Property rsStatus As Object
    Public Property rsErrorInfo As Object
    Public Property bstrInteractive As String = String.Empty
    Public Property WindowHWND As Integer

    Private mConnectionString As String = String.Empty

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Private Structure WKSTA_INFO_100
        Public wki100_platform_id As Integer
        Public wki100_computername As String
        Public wki100_langroup As String
        Public wki100_ver_major As Integer
        Public wki100_ver_minor As Integer
    End Structure

    <DllImport("Netapi32.dll", CharSet:=CharSet.Unicode)>
    Private Shared Function NetWkstaGetInfo(ByVal servername As String, ByVal level As Integer, ByRef bufptr As IntPtr) As Integer
    End Function

    <DllImport("Netapi32.dll")>
    Private Shared Function NetApiBufferFree(ByVal Buffer As IntPtr) As Integer
    End Function

    ''' <summary>The SQL Server connection string used where the caller hands no recordset.</summary>
    Public Sub Conn(ByVal strConnection As String)
        mConnectionString = strConnection
    End Sub

    ''' <summary>
    ''' Writes every domain of the network into tblDomains. Returns 0, or the error number.
    ''' </summary>
    Public Function GetDomainList(ByVal strDatabasePath As String) As Integer
        Try
            Dim lstDomains As New List(Of String)
            Using objNetwork As New DirectoryEntry("WinNT:")
                For Each objChild As DirectoryEntry In objNetwork.Children
                    If String.Equals(objChild.SchemaClassName, "Domain", StringComparison.OrdinalIgnoreCase) Then lstDomains.Add(objChild.Name)
                Next
            End Using
            For Each strDomain As String In lstDomains
                AddRow(strDatabasePath, "tblDomains", New String() {"Domain Name"}, New Object() {strDomain})
            Next
            Return 0
        Catch ex As Exception
            Return LogError(ex, "GetDomainList")
        End Try
    End Function

    ''' <summary>
    ''' Writes the computers of the domain into tblServers with their type (DC, Server or
    ''' Workstation). Returns 0, or the error number.
    ''' </summary>
    Public Function GetComputersInDomain(ByVal strDomainName As String, ByVal strDatabasePath As String, Optional ByVal lngFlags As Integer = 0) As Integer
        Try
            Dim lstComputers As New List(Of String())
            Using objDomain As New DirectoryEntry("WinNT://" & strDomainName)
                objDomain.Children.SchemaFilter.Add("Computer")
                For Each objChild As DirectoryEntry In objDomain.Children
                    lstComputers.Add(New String() {objChild.Name, ServerType(objChild)})
                Next
            End Using
            For Each arrComputer As String() In lstComputers
                AddRow(strDatabasePath, "tblServers", New String() {"Domain Name", "Host Name", "Server Type"}, New Object() {strDomainName, arrComputer(0), arrComputer(1)})
            Next
            Return 0
        Catch ex As Exception
            Return LogError(ex, "GetComputersInDomain")
        End Try
    End Function

    ''' <summary>
    ''' Writes the user accounts and groups of the server into tblAllAccounts of the enumeration
    ''' file (tblDCAllAccounts for a domain controller's domain accounts). Returns 0, or the error
    ''' number.
    ''' </summary>
    Public Function EnumerateObjectsEx(ByVal strServerName As String, ByVal strCollectionKey As String, ByVal strDatabasePath As String, ByVal strUserName As String, ByVal strPassword As String) As Integer
        Try
            Dim lstAccounts As New List(Of Object())
            Dim objServer As DirectoryEntry
            If String.IsNullOrEmpty(strUserName) Then
                objServer = New DirectoryEntry("WinNT://" & strServerName & ",computer")
            Else
                objServer = New DirectoryEntry("WinNT://" & strServerName & ",computer", strUserName, strPassword)
            End If
            Using objServer
                For Each objChild As DirectoryEntry In objServer.Children
                    If String.Equals(objChild.SchemaClassName, "User", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(objChild.SchemaClassName, "Group", StringComparison.OrdinalIgnoreCase) Then
                        Dim bytSid As Byte() = TryCast(objChild.Properties("objectSid").Value, Byte())
                        Dim strSid As String = If(bytSid Is Nothing, String.Empty, New System.Security.Principal.SecurityIdentifier(bytSid, 0).Value)
                        lstAccounts.Add(New Object() {strServerName, strServerName, objChild.Name, objChild.SchemaClassName, strSid})
                    End If
                Next
            End Using
            For Each arrAccount As Object() In lstAccounts
                AddRow(strDatabasePath, "tblAllAccounts", New String() {"DomainName", "ServerName", "Account Name", "Account Type", "Account SID"}, arrAccount)
            Next
            Return 0
        Catch ex As Exception
            Return LogError(ex, "EnumerateObjectsEx")
        End Try
    End Function

    ''' <summary>
    ''' Writes the shared folders of the server into tblShares ([Host Name] "\\server", the share's
    ''' name and its UNC path), where 015's share enumeration reads them back. Returns 0, or the
    ''' error number.
    ''' </summary>
    Public Function GetSharesInComputer(ByVal strServerName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal strDatabasePath As String) As Integer
        Try
            Dim lstShares As New List(Of String)
            Using objServer As New DirectoryEntry("WinNT://" & strServerName & "/LanmanServer", If(String.IsNullOrEmpty(strUserName), Nothing, strUserName), If(String.IsNullOrEmpty(strUserName), Nothing, strPassword))
                For Each objChild As DirectoryEntry In objServer.Children
                    If String.Equals(objChild.SchemaClassName, "FileShare", StringComparison.OrdinalIgnoreCase) Then lstShares.Add(objChild.Name)
                Next
            End Using
            For Each strShare As String In lstShares
                AddRow(strDatabasePath, "tblShares", New String() {"Host Name", "Shares Name", "Shares Path"}, New Object() {"\\" & strServerName, strShare, "\\" & strServerName & "\" & strShare})
            Next
            Return 0
        Catch ex As Exception
            Return LogError(ex, "GetSharesInComputer")
        End Try
    End Function

    ''' <summary>
    ''' The NetBIOS computer and domain (workgroup) names of a computer. This computer answers from
    ''' its own names; another one is asked over the network. Returns 0, or the error number with
    ''' strErrorDescription set.
    ''' </summary>
    Public Function GetNETBIOSName(ByVal strComputerName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal blnShowConnectAsDialog As Boolean,
                                   ByRef strNetbiosComputerName As String, ByRef strNetbiosDomainName As String, ByRef strErrorDescription As String) As Integer
        Try
            If IsThisComputer(strComputerName) Then
                strNetbiosComputerName = Environment.MachineName.ToUpperInvariant()
                strNetbiosDomainName = Environment.UserDomainName.ToUpperInvariant()
                Return 0
            End If
            Dim ptrInfo As IntPtr = IntPtr.Zero
            Dim lngResult As Integer = NetWkstaGetInfo("\\" & strComputerName, 100, ptrInfo)
            If lngResult <> 0 Then
                strErrorDescription = New System.ComponentModel.Win32Exception(lngResult).Message
                Return lngResult
            End If
            Try
                Dim objInfo As WKSTA_INFO_100 = CType(Marshal.PtrToStructure(ptrInfo, GetType(WKSTA_INFO_100)), WKSTA_INFO_100)
                strNetbiosComputerName = objInfo.wki100_computername
                strNetbiosDomainName = objInfo.wki100_langroup
            Finally
                NetApiBufferFree(ptrInfo)
            End Try
            Return 0
        Catch ex As Exception
            strErrorDescription = ex.Message
            Return LogError(ex, "GetNETBIOSName")
        End Try
    End Function

    Private Shared Function IsThisComputer(ByVal strComputerName As String) As Boolean
        Dim strName As String = Trim(strComputerName)
        If String.Equals(strName, Environment.MachineName, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(strName, "localhost", StringComparison.OrdinalIgnoreCase) OrElse strName = "." Then Return True
        Try
            For Each objAddress As System.Net.IPAddress In System.Net.Dns.GetHostAddresses(strName)
                If System.Net.IPAddress.IsLoopback(objAddress) Then Return True
            Next
        Catch ex As Exception
        End Try
        Return False
    End Function

    Private Shared Function ServerType(ByVal objComputer As DirectoryEntry) As String
        Dim strRole As String = CStr(If(objComputer.Properties("Division").Value, String.Empty))
        Dim strOS As String = CStr(If(objComputer.Properties("OperatingSystem").Value, String.Empty))
        If strRole.IndexOf("Domain Controller", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "DC"
        If strOS.IndexOf("Server", StringComparison.OrdinalIgnoreCase) >= 0 Then Return "Server"
        Return "Workstation"
    End Function

    ''' <summary>
    ''' One row into the Access table (IsMDB) or into the SQL Server recordset handed in.
    ''' </summary>
    Private Sub AddRow(ByVal strDatabasePath As String, ByVal strTable As String, ByVal arrColumns As String(), ByVal arrValues As Object())
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = rsSQLConnct
        Dim blnOwn As Boolean = IsMDB OrElse objRecordset Is Nothing
        Try
            If blnOwn Then
                If IsMDB Then
                    If Not mGlob.OpenConnection(objConnection, strDatabasePath) Then Exit Sub
                Else
                    If Not mGlob.OpenDBConnectionEx(objConnection, strDatabasePath) Then Exit Sub
                    strTable = ADConnectionManager.GetSQLTablesName() & "MainDB" & strTable
                End If
                objRecordset = Nothing
                If IsMDB Then
                    If Not mGlob.OpenRecordSet(objRecordset, "SELECT * FROM [" & strTable & "] WHERE 1=2", objConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient) Then Exit Sub
                Else
                    If Not mGlob.OpenRecordsetEx(objConnection, objRecordset, "SELECT * FROM [" & strTable & "] WHERE 1=2") Then Exit Sub
                End If
            End If
            objRecordset.AddNew()
            For i As Integer = 0 To arrColumns.Length - 1
                objRecordset(arrColumns(i)).Value = arrValues(i)
            Next
            objRecordset.Update()
        Finally
            If blnOwn AndAlso IsMDB Then
                mGlob.CloseRecordset(objRecordset)
                mGlob.CloseConnection(objConnection)
            ElseIf blnOwn Then
                mGlob.CloseRecordsetEx(objRecordset)
                mGlob.CloseDBConnectionEx(objConnection)
            End If
        End Try
    End Sub

    Private Function LogError(ByVal ex As Exception, ByVal strProcedure As String) As Integer
        Dim lngNumber As Integer = If(Err.Number <> 0, Err.Number, -1)
        Try
            If Not String.IsNullOrEmpty(ErrorLogFileName) Then
                System.IO.File.AppendAllText(ErrorLogFileName, Format(Now, "MM-dd-yyyy HH:mm:ss") & Space(3) & "NTFSSecSuiteSupport.ARKInfo-" & strProcedure & vbTab & lngNumber & vbTab & ex.Message & vbCrLf)
            End If
        Catch
        End Try
        Return lngNumber
    End Function

End Class
End Namespace
