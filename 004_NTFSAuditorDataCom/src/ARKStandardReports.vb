Imports System.Runtime.InteropServices

Namespace Global.NTFSSecAuditorRPT

    ''' <summary>
    ''' The auditor's report component (ProgID NTFSSecAuditorRPT.ARKStandardReports). GetDCName
    ''' asks Windows (DsGetDcName) for a domain controller of the domain; where that is missing
    ''' the error is written to the log and the name stays empty, which the callers report.
    ''' The domain and server reports (015 Reports.CollectBuiltinReports) write the computers
    ''' of each domain (NetServerEnum) or each server (NetServerGetInfo), with their OS (and
    ''' through WMI their service pack or audit policy), into DBFileName's tblDomainMaster,
    ''' tblOSDetails and tblAudit; a domain or server that cannot be read gets a row whose
    ''' OSType (a domain controller's: ServerName) is "Error: ...", which the reports show, and
    ''' the error is logged.
    ''' </summary>
    Public Class ARKStandardReports

        Public Property WndHandle As Integer
        Public Property ErrorLogFileName As String
        ''' <summary>The report database the component works on.</summary>
        Public Property DBFileName As String
        Public Property IsMDB As Boolean
        Public Property ReportID As String

        Private Const DS_DIRECTORY_SERVICE_PREFERRED As Integer = &H20

        <DllImport("Netapi32.dll", CharSet:=CharSet.Unicode)>
        Private Shared Function DsGetDcName(ByVal ComputerName As String, ByVal DomainName As String, ByVal DomainGuid As IntPtr, ByVal SiteName As String, ByVal Flags As Integer, ByRef DomainControllerInfo As IntPtr) As Integer
        End Function

        Private Const SV_TYPE_DOMAIN_CTRL As Integer = &H8
        Private Const SV_TYPE_DOMAIN_BAKCTRL As Integer = &H10
        Private Const SV_TYPE_SERVER_NT As Integer = &H8000
        Private Const SV_TYPE_ALL As Integer = &HFFFFFFFF

        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Private Structure SERVER_INFO_101
            Public sv101_platform_id As Integer
            Public sv101_name As String
            Public sv101_version_major As Integer
            Public sv101_version_minor As Integer
            Public sv101_type As Integer
            Public sv101_comment As String
        End Structure

        <DllImport("Netapi32.dll", CharSet:=CharSet.Unicode)>
        Private Shared Function NetServerEnum(ByVal servername As String, ByVal level As Integer, ByRef bufptr As IntPtr, ByVal prefmaxlen As Integer, ByRef entriesread As Integer, ByRef totalentries As Integer, ByVal servertype As Integer, ByVal domain As String, ByVal resume_handle As IntPtr) As Integer
        End Function

        <DllImport("Netapi32.dll", CharSet:=CharSet.Unicode)>
        Private Shared Function NetServerGetInfo(ByVal servername As String, ByVal level As Integer, ByRef bufptr As IntPtr) As Integer
        End Function

        <DllImport("Netapi32.dll")>
        Private Shared Function NetApiBufferFree(ByVal Buffer As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' Sets DomainController to the name ("\\DC01") of a domain controller of DomainName, asked
        ''' through ComputerName (empty: this computer).
        ''' </summary>
        Public Sub GetDCName(ByVal DomainName As String, ByVal ComputerName As Object, ByRef DomainController As String)
            Dim info As IntPtr = IntPtr.Zero
            Try
                Dim server As String = Nothing
                If TypeOf ComputerName Is String AndAlso CStr(ComputerName) <> "" Then server = CStr(ComputerName)
                If DsGetDcName(server, DomainName, IntPtr.Zero, Nothing, DS_DIRECTORY_SERVICE_PREFERRED, info) = 0 Then
                    ' DOMAIN_CONTROLLER_INFO starts with the DomainControllerName string pointer.
                    DomainController = Marshal.PtrToStringUni(Marshal.ReadIntPtr(info))
                End If
            Catch ex As Exception
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, "ARKStandardReports", "GetDCName")
            Finally
                If info <> IntPtr.Zero Then NetApiBufferFree(info)
            End Try
        End Sub

        ''' <summary>Report3: the computers of each domain with their type and OS.</summary>
        Public Sub GetOSType(ByVal varDomains As Object)
            ForEachDomainComputer(varDomains, SV_TYPE_ALL, "GetOSType", Nothing)
        End Sub

        ''' <summary>Report3 in AD enumeration: each server ("\\SRV", its domain beside it) with its OS.</summary>
        Public Sub GetADOSType(ByVal varServers As Object, ByVal varDomains As Object, ByVal blnDomain As Boolean)
            ForEachServer(varServers, varDomains, "GetADOSType", Nothing)
        End Sub

        ''' <summary>Report2: the computers of each domain with their OS, service pack and build.</summary>
        Public Sub GetHostsInfo(ByVal varDomains As Object)
            ForEachDomainComputer(varDomains, SV_TYPE_ALL, "GetHostsInfo", AddressOf AddOSDetails)
        End Sub

        Public Sub GetADHostInfo(ByVal varServers As Object, ByVal varDomains As Object, ByVal blnDomain As Boolean)
            ForEachServer(varServers, varDomains, "GetADHostInfo", AddressOf AddOSDetails)
        End Sub

        ''' <summary>Report4: the domain controllers of each domain.</summary>
        Public Sub GetDomainInfo(ByVal varDomains As Object)
            ForEachDomainComputer(varDomains, SV_TYPE_DOMAIN_CTRL Or SV_TYPE_DOMAIN_BAKCTRL, "GetDomainInfo", Nothing)
        End Sub

        ''' <summary>Report7: the computers of each domain and whether their audit policy audits anything.</summary>
        Public Sub GetAuditStatus(ByVal varDomains As Object)
            ForEachDomainComputer(varDomains, SV_TYPE_ALL, "GetAuditStatus", AddressOf AddAuditStatus)
        End Sub

        Public Sub GetADAuditStatus(ByVal varServers As Object, ByVal varDomains As Object, ByVal blnDomain As Boolean)
            ForEachServer(varServers, varDomains, "GetADAuditStatus", AddressOf AddAuditStatus)
        End Sub

        Private Sub ForEachDomainComputer(ByVal varDomains As Object, ByVal lngType As Integer, ByVal strProcedure As String, ByVal objDetails As Action(Of String, String))
            For Each varDomain As Object In varDomains
                If Trim(varDomain) = "" Then Continue For
                Dim info As IntPtr = IntPtr.Zero
                Try
                    Dim lngRead, lngTotal As Integer
                    Dim lngResult As Integer = NetServerEnum(Nothing, 101, info, -1, lngRead, lngTotal, lngType, varDomain, IntPtr.Zero)
                    If lngResult <> 0 Then Throw New System.ComponentModel.Win32Exception(lngResult)
                    For i As Integer = 0 To lngRead - 1
                        Dim objServer As SERVER_INFO_101 = CType(Marshal.PtrToStructure(info + i * Marshal.SizeOf(GetType(SERVER_INFO_101)), GetType(SERVER_INFO_101)), SERVER_INFO_101)
                        AddServer(varDomain, objServer, strProcedure, objDetails)
                    Next
                Catch ex As Exception
                    AddError(varDomain, " ", ex, strProcedure)
                Finally
                    If info <> IntPtr.Zero Then NetApiBufferFree(info)
                End Try
            Next
        End Sub

        Private Sub ForEachServer(ByVal varServers As Object, ByVal varDomains As Object, ByVal strProcedure As String, ByVal objDetails As Action(Of String, String))
            For i As Integer = 0 To UBound(varServers)
                Dim strServer As String = Replace(varServers(i), "\", "")
                If Trim(strServer) = "" Then Continue For
                Dim info As IntPtr = IntPtr.Zero
                Try
                    Dim lngResult As Integer = NetServerGetInfo("\\" & strServer, 101, info)
                    If lngResult <> 0 Then Throw New System.ComponentModel.Win32Exception(lngResult)
                    AddServer(varDomains(i), CType(Marshal.PtrToStructure(info, GetType(SERVER_INFO_101)), SERVER_INFO_101), strProcedure, objDetails)
                Catch ex As Exception
                    AddError(varDomains(i), strServer, ex, strProcedure)
                Finally
                    If info <> IntPtr.Zero Then NetApiBufferFree(info)
                End Try
            Next
        End Sub

        Private Sub AddServer(ByVal strDomain As String, ByVal objServer As SERVER_INFO_101, ByVal strProcedure As String, ByVal objDetails As Action(Of String, String))
            Dim strServerType As String = "Workstation"
            If (objServer.sv101_type And SV_TYPE_DOMAIN_CTRL) <> 0 Then
                strServerType = "Primary Domain Controller"
            ElseIf (objServer.sv101_type And SV_TYPE_DOMAIN_BAKCTRL) <> 0 Then
                strServerType = "Backup Domain Controller"
            ElseIf (objServer.sv101_type And SV_TYPE_SERVER_NT) <> 0 Then
                strServerType = "Member Server"
            End If
            AddRow("tblDomainMaster", New String() {"DomainName", "ServerName", "ServerType", "OSType", "ErrorNumber"}, New Object() {strDomain, objServer.sv101_name, strServerType, OSName(objServer.sv101_version_major, objServer.sv101_version_minor, strServerType <> "Workstation"), 0}, strProcedure)
            If objDetails IsNot Nothing Then
                Try
                    objDetails(strDomain, objServer.sv101_name)
                Catch ex As Exception
                    AddError(strDomain, objServer.sv101_name, ex, strProcedure, False)
                End Try
            End If
        End Sub

        ''' <summary>The names the reports' OS criteria list (015 Reports.GetCriteria1).</summary>
        Private Shared Function OSName(ByVal lngMajor As Integer, ByVal lngMinor As Integer, ByVal blnServer As Boolean) As String
            Select Case lngMajor & "." & lngMinor
                Case "4.0" : Return IIf(blnServer, "Windows NT Server", "Windows NT Workstation")
                Case "5.0" : Return IIf(blnServer, "Windows 2000 Server", "Windows 2000 Professional")
                Case "5.1" : Return "Windows XP Professional"
                Case "5.2" : Return "Windows 2003 Server"
                Case "6.0" : Return IIf(blnServer, "Windows 2008 Server", "Windows Vista")
                Case "6.1" : Return IIf(blnServer, "Windows 2008 Server", "Windows 7 Enterprise")
            End Select
            Return "Windows " & lngMajor & "." & lngMinor
        End Function

        Private Sub AddOSDetails(ByVal strDomain As String, ByVal strServer As String)
            For Each objOS As System.Management.ManagementObject In New System.Management.ManagementObjectSearcher(New System.Management.ManagementScope("\\" & strServer & "\root\cimv2"), New System.Management.ObjectQuery("Select CSDVersion, BuildNumber From Win32_OperatingSystem")).Get()
                AddRow("tblOSDetails", New String() {"DomainName", "ServerName", "SPack", "BNumber"}, New Object() {strDomain, strServer, objOS("CSDVersion"), objOS("BuildNumber")}, "GetHostsInfo")
            Next
        End Sub

        Private Sub AddAuditStatus(ByVal strDomain As String, ByVal strServer As String)
            Dim strStatus As String = "Disabled"
            For Each objPolicy As System.Management.ManagementObject In New System.Management.ManagementObjectSearcher(New System.Management.ManagementScope("\\" & strServer & "\root\rsop\computer"), New System.Management.ObjectQuery("Select Success, Failure From RSOP_AuditPolicy Where Precedence = 1")).Get()
                If objPolicy("Success") Or objPolicy("Failure") Then strStatus = "Enabled"
            Next
            AddRow("tblAudit", New String() {"DomainName", "ServerName", "AuditStatus"}, New Object() {strDomain, strServer, strStatus}, "GetAuditStatus")
        End Sub

        ''' <summary>
        ''' The row the reports show for a domain or server that could not be read (with blnMaster, in
        ''' tblDomainMaster; the audit report also joins a tblAudit row), and the log line.
        ''' </summary>
        Private Sub AddError(ByVal strDomain As String, ByVal strServer As String, ByVal ex As Exception, ByVal strProcedure As String, Optional ByVal blnMaster As Boolean = True)
            Dim strError As String = "Error: " & ex.Message
            If blnMaster Then AddRow("tblDomainMaster", New String() {"DomainName", "ServerName", "OSType", "ErrorNumber"}, New Object() {strDomain, IIf(strProcedure = "GetDomainInfo", strError, strServer), strError, If(Err.Number <> 0, Err.Number, -1)}, strProcedure)
            If strProcedure.EndsWith("AuditStatus") Then AddRow("tblAudit", New String() {"DomainName", "ServerName", "AuditStatus"}, New Object() {strDomain, strServer, strError}, strProcedure)
            LogError(ErrorLogFileName, "NTFSSecAuditorRPT.ARKStandardReports-" & strProcedure, strDomain & " " & strServer & ": " & ex.Message)
        End Sub

        ''' <summary>One row into the table of the report database (DBFileName).</summary>
        Private Sub AddRow(ByVal strTable As String, ByVal arrColumns As String(), ByVal arrValues As Object(), ByVal strProcedure As String)
            AddRow(DBFileName, ErrorLogFileName, "NTFSSecAuditorRPT.ARKStandardReports-" & strProcedure, strTable, arrColumns, arrValues)
        End Sub

        Friend Shared Sub AddRow(ByVal DBFileName As String, ByVal ErrorLogFileName As String, ByVal strSource As String, ByVal strTable As String, ByVal arrColumns As String(), ByVal arrValues As Object())
            Dim objConnection As Object = Nothing
            Try
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objConnection = CreateObject("ADODB.Connection")
                    objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBFileName)
                Else
                    NTFSSecurityManagementSuiteCommon.mGlob.OpenDBConnectionEx(objConnection, DBFileName)
                End If
                Dim objCommand As Object = CreateObject("ADODB.Command")
                objCommand.ActiveConnection = objConnection
                objCommand.CommandText = "Insert into [" & strTable & "] ([" & String.Join("], [", arrColumns) & "]) values (" & String.Join(", ", Enumerable.Repeat("?", arrColumns.Length)) & ")"
                For Each varValue As Object In arrValues
                    objCommand.Parameters.Append(objCommand.CreateParameter("", IIf(TypeOf varValue Is Integer, 3, 202), 1, 255, varValue))
                Next
                objCommand.Execute()
            Catch ex As Exception
                LogError(ErrorLogFileName, strSource, strTable & ": " & ex.Message)
            Finally
                If objConnection IsNot Nothing AndAlso objConnection.State Then objConnection.Close()
            End Try
        End Sub

        ''' <summary>A line of the caller's error log (ErrorLogFileName), as ARKInfo writes it.</summary>
        Friend Shared Sub LogError(ByVal ErrorLogFileName As String, ByVal strSource As String, ByVal strMessage As String)
            Try
                System.IO.File.AppendAllText(ErrorLogFileName, Format(Now, "MM-dd-yyyy HH:mm:ss") & Space(3) & strSource & vbTab & strMessage & vbCrLf)
            Catch
            End Try
        End Sub

    End Class

End Namespace
