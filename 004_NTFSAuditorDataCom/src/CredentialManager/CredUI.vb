' Wraps the Windows Credential UI and network-connection APIs so a caller can prompt for, parse
' and confirm credentials and open an authenticated connection to a remote server. The shared
' methods copy results out of fixed 100-character StringBuilder buffers into ByRef strings and
' return the native code unchanged. ShowConnectionDialog first probes the remote registry with
' IsRegistryAccessAllowed. Only when that probe fails does it ask the system to connect to the
' server root with an interactive prompt, relying on checkError to turn a nonzero result into an
' exception that leads to a forced disconnect.
Imports System
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.ComponentModel
Imports System.DirectoryServices
Imports Microsoft.Win32
Imports Microsoft.VisualBasic

Namespace CredentialManager
Public Class CredUI

    Private Const MAX_USERNAME_LENGTH As Integer = 100
    Private Const MAX_PASSWORD_LENGTH As Integer = 100
    Private Const MAX_DOMAIN_LENGTH As Integer = 100
    Private Const RESOURCETYPE_DISK As Integer = &H1
    Private Const CONNECT_INTERACTIVE As Integer = &H8
    Private Const CONNECT_PROMPT As Integer = &H10
    Private Const NO_ERROR As Integer = 0

    Private Declare Unicode Function CredUIPromptForCredentials Lib "credui" Alias "CredUIPromptForCredentialsW" (ByRef creditUI As CREDUI_INFO, ByVal targetName As String, ByVal reserved1 As IntPtr, ByVal iError As Integer, ByVal userName As StringBuilder, ByVal maxUserName As Integer, ByVal password As StringBuilder, ByVal maxPassword As Integer, ByRef pfSave As Integer, ByVal flags As CREDUI_FLAGS) As CredUIReturnCodes

    Private Declare Unicode Function CredUIParseUserName Lib "credui" Alias "CredUIParseUserNameW" (ByVal userName As String, ByVal user As StringBuilder, ByVal userMaxChars As Integer, ByVal domain As StringBuilder, ByVal domainMaxChars As Integer) As CredUIReturnCodes

    Private Declare Unicode Function CredUIConfirmCredentials Lib "credui" Alias "CredUIConfirmCredentialsW" (ByVal targetName As String, ByVal confirm As Boolean) As CredUIReturnCodes

    Public Declare Auto Function DeleteObject Lib "Gdi32" (ByVal hObject As IntPtr) As Boolean

    ''' <summary>
    ''' userName and password are assigned whatever the return code, so callers must check the
    ''' returned code before using them; the buffers and the limits passed to the native call are
    ''' both 100 characters.
    ''' </summary>
    Public Shared Function PromptForCredentials(ByRef creditUI As CREDUI_INFO, targetName As String, netError As Integer, ByRef userName As String, ByRef password As String, ByRef save As Boolean, flags As CREDUI_FLAGS) As CredUIReturnCodes
        Dim user As New StringBuilder(MAX_USERNAME_LENGTH)
        Dim pass As New StringBuilder(MAX_PASSWORD_LENGTH)
        Dim iSave As Integer = Convert.ToInt32(save)
        ' The native call rejects the structure unless cbSize holds its marshaled size, so it is
        ' set here on the caller's copy, which is passed ByRef.
        creditUI.cbSize = Marshal.SizeOf(creditUI)
        Dim result As CredUIReturnCodes = CredUIPromptForCredentials(creditUI, targetName, IntPtr.Zero, netError, user, MAX_USERNAME_LENGTH, pass, MAX_PASSWORD_LENGTH, iSave, flags)
        ' The save checkbox state round-trips as an integer: False and True go in as 0 and 1, and
        ' any nonzero value comes back as True.
        save = Convert.ToBoolean(iSave)
        userName = user.ToString()
        password = pass.ToString()
        Return result
    End Function


    ''' <summary>
    ''' Splits a combined name into user and domain parts, each held in a 100-character buffer; both
    ''' outputs are assigned even when the call fails.
    ''' </summary>
    Public Shared Function ParseUserName(userName As String, ByRef userPart As String, ByRef domainPart As String) As CredUIReturnCodes
        Dim user As New StringBuilder(MAX_USERNAME_LENGTH)
        Dim domain As New StringBuilder(MAX_DOMAIN_LENGTH)
        Dim result As CredUIReturnCodes = CredUIParseUserName(userName, user, MAX_USERNAME_LENGTH, domain, MAX_DOMAIN_LENGTH)
        userPart = user.ToString()
        domainPart = domain.ToString()
        Return result
    End Function

    ''' <summary>
    ''' Tells the credential store whether the credentials prompted for under this target worked, so
    ''' that it keeps or discards them.
    ''' </summary>
    Public Shared Function ConfirmCredentials(target As String, confirm As Boolean) As CredUIReturnCodes
        Return CredUIConfirmCredentials(target, confirm)
    End Function

#Region " Credential UI "

    Private Declare Auto Function WNetCancelConnection2 Lib "mpr.dll" (ByVal lpName As String, ByVal dwFlags As Integer, ByVal fForce As Boolean) As Integer

    ''' <summary>
    ''' Sequential layout with LPTStr strings matches the Auto declare below, so this NETRESOURCE
    ''' marshals its strings in the platform's native character set, unlike the Ansi-only version in
    ''' Connectivity.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure NETRESOURCE
        Public dwScope As Integer
        Public dwType As Integer
        Public dwDisplayType As Integer
        Public dwUsage As Integer
        <MarshalAs(UnmanagedType.LPTStr)> Public lpLocalName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpRemoteName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpComment As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpProvider As String
    End Structure

    Private Declare Auto Function WNetAddConnection3 Lib "mpr.dll" (ByVal hwndOwner As IntPtr, <MarshalAs(UnmanagedType.Struct)> ByRef lpNetResource As NETRESOURCE, ByVal lpPassword As String, ByVal lpUserName As String, ByVal dwFlags As Integer) As Integer

    ''' <summary>
    ''' Returns True when the remote registry is already reachable or the interactive connection
    ''' succeeds, and False after any exception; handle is widened to the IntPtr owner window for
    ''' the dialog.
    ''' </summary>
    Public Function ShowConnectionDialog(handle As Integer, Servername As String) As Boolean
        Dim objNetResource As New NETRESOURCE()
        Dim bResult As Boolean = False
        Dim sConnectionName As String = String.Empty
        Try
            ' The connection targets the server root, so Servername "fs01" gives remote name
            ' "\\fs01", and lpLocalName stays Nothing, so no drive letter is mapped.
            sConnectionName = "\\" & Servername
            objNetResource.dwType = RESOURCETYPE_DISK
            objNetResource.lpRemoteName = sConnectionName
            Dim strPath As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
            ' Registry access serves as the test for existing rights: if the remote Uninstall key
            ' path can be opened, no connection is attempted.
            If IsRegistryAccessAllowed(Servername, strPath) = False Then
                ' Passing Nothing for password and user with CONNECT_INTERACTIVE Or CONNECT_PROMPT
                ' makes the system ask the user for credentials.
                Dim iRetVal As Integer = WNetAddConnection3(handle, objNetResource, vbNullString, vbNullString, CONNECT_INTERACTIVE Or CONNECT_PROMPT)
                checkError(iRetVal)
                bResult = True
            Else
                bResult = True
            End If
        Catch ex As Exception
            ' A forced cancel of the same remote name drops any connection that was made; its
            ' result is ignored and False is returned.
            Dim iRetVal As Integer = WNetCancelConnection2(sConnectionName, 0, True)
            bResult = False
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Any nonzero code converts to True and is raised as a Win32Exception carrying the system
    ''' message; zero passes silently.
    ''' </summary>
    Private Sub checkError(errorNum As Integer)
        If errorNum Then
            Throw New Win32Exception(errorNum)
        End If
    End Sub

    ''' <summary>
    ''' Returns True once the remote HKLM base key has opened and the OpenSubKey call for the given
    ''' path completes without throwing.
    ''' </summary>
    Public Function IsRegistryAccessAllowed(strHostName As String, Registrypath As String) As Boolean
        Dim blnAccess As Boolean = False
        Try
            Using baseKey = Microsoft.Win32.RegistryKey.OpenRemoteBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, strHostName)
                Using currentUser = baseKey.OpenSubKey(Registrypath, False)
                    blnAccess = True
                    Return blnAccess
                End Using
            End Using
        Catch ex As Exception
            Dim intErrNo As Long = Err.Number
            Dim strErrMsg As String = Err.Description
            If Err.Number = 5 Then
                strErrMsg = "Access is Denied for" + Space(1) + strHostName
            Else
                strErrMsg = strErrMsg & strHostName
            End If
            ' Execution leaves the function without a Return on this path, so the caller receives
            ' False.
            blnAccess = False
        End Try
    End Function
#End Region

End Class
End Namespace
