Imports System.Runtime.InteropServices

Namespace Global.NTFSSecAuditorRPT

    ''' <summary>
    ''' The auditor's report component (ProgID NTFSSecAuditorRPT.ARKStandardReports). GetDCName
    ''' asks Windows (DsGetDcName) for a domain controller of the domain; where that is missing
    ''' the error is written to the log and the name stays empty, which the callers report.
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

    End Class

End Namespace
