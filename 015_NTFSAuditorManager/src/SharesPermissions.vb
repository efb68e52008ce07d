Option Strict Off
Option Explicit On
Imports System.Management
Imports NTFSSecurityManagementSuiteCommon

''' <summary>
''' Reads one share of a computer through WMI: its properties (Win32_Share) and the entries of its
''' share permission list (Win32_LogicalShareSecuritySetting), as ACE_ShareInformation rows for the
''' share reports (Report16, Report17).
''' </summary>
Public Class SharesPermissions

    Private Const SHARE_FULL As Integer = &H1F01FF
    Private Const SHARE_CHANGE As Integer = &H1301BF
    Private Const SHARE_READ As Integer = &H1200A9

    ''' <summary>Adds the share's row (type, comment, local path, user limit; -1 for no limit).</summary>
    Public Sub GetShareInfo(ByVal strComputerName As String, ByVal strShareName As String, ByVal strSharePath As String, ByRef lstShares As List(Of ACE_ShareInformation))
        Try
            Dim objScope As New ManagementScope("\\" & strComputerName & "\root\cimv2")
            Dim objQuery As New SelectQuery("Win32_Share", "Name = '" & strShareName.Replace("\", "\\").Replace("'", "\'") & "'")
            Using objSearcher As New ManagementObjectSearcher(objScope, objQuery)
                For Each objShare As ManagementObject In objSearcher.Get()
                    lstShares.Add(New ACE_ShareInformation With {
                        .ServerName = strComputerName, .ShareName = strShareName, .SharePath = strSharePath,
                        .ShareLocalPath = objShare("Path") & "", .Comments = objShare("Description") & "",
                        .ShareType = ShareTypeText(CLng(objShare("Type"))),
                        .Maximumusers = If(CBool(objShare("AllowMaximum")), -1, CInt(objShare("MaximumAllowed")))})
                Next
            End Using
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "SharesPermissions", "GetShareInfo")
        End Try
    End Sub

    ''' <summary>Adds one row per entry of the share's permission list: account, Full Control/Change/Read, allow or deny.</summary>
    Public Sub GetShareSecurityInfo(ByVal strComputerName As String, ByVal strShareName As String, ByVal strSharePath As String, ByRef lstPermissions As List(Of ACE_ShareInformation))
        Try
            Dim objSetting As New ManagementObject("\\" & strComputerName & "\root\cimv2:Win32_LogicalShareSecuritySetting.Name='" & strShareName.Replace("\", "\\").Replace("'", "\'") & "'")
            Dim objResult As ManagementBaseObject = objSetting.InvokeMethod("GetSecurityDescriptor", Nothing, Nothing)
            If CInt(objResult("ReturnValue")) <> 0 Then Exit Sub
            Dim objDescriptor As ManagementBaseObject = objResult("Descriptor")
            Dim objAces() As ManagementBaseObject = objDescriptor("DACL")
            If objAces Is Nothing Then Exit Sub
            For Each objAce As ManagementBaseObject In objAces
                Dim objTrustee As ManagementBaseObject = objAce("Trustee")
                Dim strDomain As String = objTrustee("Domain") & ""
                lstPermissions.Add(New ACE_ShareInformation With {
                    .ServerName = strComputerName, .ShareName = strShareName, .SharePath = strSharePath,
                    .UserName = If(strDomain = "", "", strDomain & "\") & objTrustee("Name"), .SID = objTrustee("SIDString") & "",
                    .Permission = SharePermissionText(CInt(objAce("AccessMask"))), .AllowORDeny = (CInt(objAce("AceType")) = 0)})
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "SharesPermissions", "GetShareSecurityInfo")
        End Try
    End Sub

    Private Shared Function SharePermissionText(ByVal intMask As Integer) As String
        If (intMask And SHARE_FULL) = SHARE_FULL Then Return "Full Control"
        If (intMask And SHARE_CHANGE) = SHARE_CHANGE Then Return "Change"
        If (intMask And SHARE_READ) = SHARE_READ Then Return "Read"
        Return "Special"
    End Function

    Private Shared Function ShareTypeText(ByVal lngType As Long) As String
        Select Case lngType And &HFFFFFFFL
            Case 0 : ShareTypeText = "Disk Drive"
            Case 1 : ShareTypeText = "Print Queue"
            Case 2 : ShareTypeText = "Device"
            Case Else : ShareTypeText = "IPC"
        End Select
        If (lngType And &H80000000L) <> 0 Then ShareTypeText = ShareTypeText & " Admin"
    End Function

End Class
