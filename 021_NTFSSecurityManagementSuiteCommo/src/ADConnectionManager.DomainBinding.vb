' Keeps two shared in-memory DataTables keyed by domain name, and checks that a domain, member
' server or file server can be reached before a connection is used. ConnectionTable holds each
' domain's connection settings and status, and TempProfileTable holds credentials that were not
' saved in a profile. SaveInConnectionTable writes a connection row and, when credentials are not
' saved, copies them into TempProfileTable through SaveInTempTable. MakeBinding, MakeServerBinding
' and MakeBindingForFileServer check the target by LDAP and forest lookup or by ping and NetBIOS
' lookup, show failures in message boxes, and return a forest or domain name through a ByRef
' argument. GetBindingOptions reads both tables and saved profiles to reconnect without the dialog
' where it can, and opens the connection manager otherwise. Rows.Contains and Rows.Find on either
' table need the "Domain Name" primary key, which the save methods set.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Windows.Forms
Imports System.DirectoryServices
Imports System.Runtime.InteropServices

#Region "Namespace imports"
Imports System.DirectoryServices.ActiveDirectory
#End Region
Partial Public Class ADConnectionManager

#Region "Variable"
    ''' <summary>
    ''' Shared credentials that MakeServerBinding passes to the NetBIOS domain lookup in place of
    ''' its own Username and Password arguments; nothing in this part of the class assigns them.
    ''' </summary>
    Private Shared StrSessionUserName As String
    Private Shared StrSessionPassword As String
#End Region

#Region "Shared Functions"
    ''' <summary>
    ''' SaveInTempTable() is a shared sub to save sensitive credentials in a datatable in order to prevent password attacks. This type of attack use Windows
    ''' APIs to get the encrypted password from the memory and decrypt it.
    ''' </summary>
    ''' <param name="DomainName">Holds Domain Name/Computer Name/File Server Name.</param>
    ''' <param name="Username">Holds UserName of corresponding DomainName.</param>
    ''' <param name="strpassword">Holds Associated Password with DomainName.</param>
    ''' <param name="IsLocal">Is True If Current User Login Credentials Else False.</param>
    ''' <remarks></remarks>
    Public Shared Sub SaveInTempTable(DomainName As String, Username As String, strpassword As String, IsLocal As Boolean, Optional IsServerORDomain As Boolean = False)

        Dim Addrow As DataRow
        Dim blnadd As Boolean
        Dim EditRow As DataRow
        Dim RowArray() As DataRow
        Dim DelRow As DataRow

        Try
            ' An empty table may also have no columns yet, so the schema is built once here.
            ' Column order fixes the indexes that FindCredentailsOfConnectionManager reads: 0
            ' Domain Name, 1 User Name, 2 Password, 3 IsLocal, 4 IsServer.
            If TempProfileTable.Rows.Count <= 0 Then
                If TempProfileTable.Columns.Count <= 0 Then
                    TempProfileTable.Columns.Add("Domain Name", Type.GetType("System.String"))
                    ' "Domain Name" becomes the primary key so that Rows.Contains and Rows.Find
                    ' can look rows up by domain. It also makes a second row for the same domain
                    ' fail, which is why duplicates are removed before adding.
                    TempProfileTable.PrimaryKey = {TempProfileTable.Columns("Domain Name")}
                    TempProfileTable.Columns.Add("User Name", Type.GetType("System.String"))
                    TempProfileTable.Columns.Add("Password", Type.GetType("System.String"))
                    ' The column is typed String, so the Boolean IsLocal argument is stored as its
                    ' text, "True" or "False".
                    TempProfileTable.Columns.Add("IsLocal", Type.GetType("System.String"))
                    TempProfileTable.Columns.Add("IsServer", Type.GetType("System.Boolean"))
                End If
                ' A table built earlier without the IsServer column gets it here before any row
                ' writes to it; the else branch repeats the same check.
                If Not TempProfileTable.Columns.Contains("IsServer") Then
                    TempProfileTable.Columns.Add("IsServer", Type.GetType("System.Boolean"))
                End If
                Addrow = TempProfileTable.NewRow
                Addrow.Item("Domain Name") = DomainName
                Addrow.Item("User Name") = Username
                Addrow.Item("Password") = strpassword
                Addrow.Item("IsLocal") = IsLocal
                Addrow.Item("IsServer") = IsServerORDomain
                TempProfileTable.Rows.Add(Addrow)
                Addrow = Nothing
            Else
                blnadd = True
                ''To Avoid Duplicates 
                TempProfileTable.PrimaryKey = {TempProfileTable.Columns("Domain Name")}
                ' An existing row for the domain is removed and a new one added, so the latest
                ' credentials win. For example, saving CORP with password A and then with password
                ' B leaves one CORP row holding B. Matching follows the table's CaseSensitive
                ' setting, which is off by default, so "corp" replaces "CORP".
                If TempProfileTable.Rows.Contains(DomainName) = True Then
                    RowArray = Nothing
                    RowArray = TempProfileTable.Select("[Domain Name]=" & Quotes(DomainName))
                    For Each DelRow In RowArray
                        Call TempProfileTable.Rows.Remove(DelRow)
                    Next
                End If
                If blnadd = True Then
                    If Not TempProfileTable.Columns.Contains("IsServer") Then
                        TempProfileTable.Columns.Add("IsServer", Type.GetType("System.Boolean"))
                    End If
                    EditRow = TempProfileTable.NewRow
                    EditRow.Item("Domain Name") = DomainName
                    EditRow.Item("User Name") = Username
                    EditRow.Item("Password") = strpassword
                    EditRow.Item("IsLocal") = IsLocal
                    EditRow.Item("IsServer") = IsServerORDomain
                    TempProfileTable.Rows.Add(EditRow)
                    EditRow = Nothing
                End If
            End If
            ' Marks every remaining row Unchanged so the table carries no pending row states
            ' between calls.
            TempProfileTable.AcceptChanges()
        Catch ex As Exception
            ' Failures are only logged; the caller gets no signal, and the domain may be left with
            ' no row in the table.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveInTempTable")
        End Try
    End Sub

    ''' <summary>
    ''' SaveInConnectionTable() is a shared function to save asssitant variables which required
    ''' to connect  local/remote domain. This function gets called in Connection Manager.
    ''' </summary>
    ''' <param name="parent">Holds IWin32Window for messagebox</param>
    ''' <param name="DomainName">Holds Domain Name</param>
    ''' <param name="ForestName">Holds Forest Name</param>
    ''' <param name="OptionSelected">holds an integer value for choice(1-4) selected by user.</param>
    ''' <param name="IsLogonContext">Is True If Current User Login Credentials Else False.</param>
    ''' <param name="Username">It holds the UserName of DomainName.</param>
    ''' <param name="IsSaveAplet">Is True If Sensitive Credentials Were Not Saved.</param>
    ''' <param name="Status">It holds Connection Status May be Connected or Failed To Connect.</param>
    ''' <param name="password">Holds Associated (Weak or Strong) Password with DomainName.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SaveInConnectionTable(ByVal parent As IWin32Window, ByVal DomainName As String, ByVal ForestName As String, ByVal OptionSelected As Integer, ByVal IsLogonContext As Boolean, ByVal Username As String, ByVal IsSaveAplet As Boolean, ByVal Status As String, ByVal password As String, Optional IsEditMode As Boolean = False, Optional IsServerORDomain As Boolean = False) As Boolean


        Dim Addrow As DataRow
        Dim EditRow As DataRow
        Dim blnadd As Boolean = True
        Dim RowArray() As DataRow
        Dim DelRow As DataRow
        ' Sets the return value to False up front. The Catch block does not return a value, so any
        ' exception makes the function return False.
        SaveInConnectionTable = Nothing

        Try
            ' First use: builds the schema with "Domain Name" as primary key. The column order
            ' gives the indexes that GetBindingOptions reads: 2 Is LogonContext, 3 User Name, 5
            ' Connection Status.
            If ConnectionTable.Rows.Count <= 0 Then
                If ConnectionTable.Columns.Count = 0 Then
                    ConnectionTable.Columns.Add("Domain Name", Type.GetType("System.String"))
                    ConnectionTable.PrimaryKey = {ConnectionTable.Columns("Domain Name")}
                    ConnectionTable.Columns.Add("Option Selected", Type.GetType("System.Int32"))
                    ConnectionTable.Columns.Add("Is LogonContext", Type.GetType("System.Boolean"))
                    ConnectionTable.Columns.Add("User Name", Type.GetType("System.String"))
                    ConnectionTable.Columns.Add("Is Credential Saved", Type.GetType("System.Boolean"))
                    ConnectionTable.Columns.Add("Connection Status", Type.GetType("System.String"))
                    ConnectionTable.Columns.Add("Forest Name", Type.GetType("System.String"))
                    ConnectionTable.Columns.Add("IsServer", Type.GetType("System.Boolean"))
                End If
                If Not ConnectionTable.Columns.Contains("IsServer") Then
                    ConnectionTable.Columns.Add("IsServer", Type.GetType("System.Boolean"))
                End If
                Addrow = ConnectionTable.NewRow
                Addrow.Item("Domain Name") = DomainName
                Addrow.Item("Option Selected") = OptionSelected
                Addrow.Item("Is LogonContext") = IsLogonContext
                Addrow.Item("User Name") = Username
                Addrow.Item("Is Credential Saved") = IsSaveAplet
                Addrow.Item("Connection Status") = Status
                Addrow.Item("Forest Name") = ForestName
                Addrow.Item("IsServer") = IsServerORDomain
                ConnectionTable.Rows.Add(Addrow)
                Addrow = Nothing
                ' The password itself is never stored in ConnectionTable. It goes into
                ' TempProfileTable only when IsSaveAplet is False, that is, when the credentials
                ' were not saved elsewhere.
                If IsSaveAplet = False Then
                    SaveInTempTable(DomainName, Username, password, IsLogonContext, IsServerORDomain)
                End If
            Else
                ' The primary key is set again so that the Rows.Contains check below can search by
                ' domain.
                ConnectionTable.PrimaryKey = {ConnectionTable.Columns("Domain Name")}

                If ConnectionTable.Rows.Contains(DomainName) = True Then
                    ' In edit mode the old row is replaced without asking. Otherwise the user
                    ' confirms the overwrite.
                    If IsEditMode = True Then
                        RowArray = Nothing
                        RowArray = ConnectionTable.Select("[Domain Name]=" & Quotes(DomainName))
                        For Each DelRow In RowArray
                            Call ConnectionTable.Rows.Remove(DelRow)
                        Next
                    Else
                        ' Answering No keeps the existing row untouched, and the function then
                        ' returns False.
                        If MessageBox.Show(parent, "The profile already exist. Do you want to update it?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.No Then
                            blnadd = False
                        Else
                            RowArray = Nothing
                            RowArray = ConnectionTable.Select("[Domain Name]=" & Quotes(DomainName))
                            For Each DelRow In RowArray
                                Call ConnectionTable.Rows.Remove(DelRow)
                            Next
                        End If
                    End If

                End If
                ' Example: CORP already exists, IsEditMode is False and the user answers Yes. The
                ' old CORP row is removed, a new one is added, and with IsSaveAplet False the CORP
                ' credentials row in TempProfileTable is replaced as well. The function then
                ' returns True.
                If blnadd = True Then
                    If Not ConnectionTable.Columns.Contains("IsServer") Then
                        ConnectionTable.Columns.Add("IsServer", Type.GetType("System.Boolean"))
                    End If
                    EditRow = ConnectionTable.NewRow
                    EditRow.Item("Domain Name") = DomainName
                    EditRow.Item("Option Selected") = OptionSelected
                    EditRow.Item("Is LogonContext") = IsLogonContext
                    EditRow.Item("User Name") = Username
                    EditRow.Item("Is Credential Saved") = IsSaveAplet
                    EditRow.Item("Connection Status") = Status
                    EditRow.Item("Forest Name") = ForestName
                    EditRow.Item("IsServer") = IsServerORDomain
                    ConnectionTable.Rows.Add(EditRow)
                    EditRow = Nothing
                    If IsSaveAplet = False Then
                        SaveInTempTable(DomainName, Username, password, IsLogonContext, IsServerORDomain)
                    End If
                End If
            End If
            ConnectionTable.AcceptChanges()
            ' Returns True when a row was written, and False when the user declined to overwrite
            ' an existing profile.
            Return blnadd
        Catch ex As Exception
            ' Exceptions are logged, and the function falls through to return False.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveInConnectionTable")
        End Try
    End Function

    ''' <summary>
    ''' This function is used to validate the active directory (AD) domain or a workgroup
    ''' corresponding to the domain name.
    ''' </summary>
    ''' <param name="strDomainName">Represents AD domain.</param>
    ''' <param name="Username">Represents valid username, for login to AD domain.</param>
    ''' <param name="Password">Represents valid password, for login to AD domain.</param>
    ''' <param name="IsLocal">Represents whether the supplied domain is working group. The default value is false.</param>
    ''' <param name="ParentWindow">Win 32 UI window, to make the modal dialog.</param>
    ''' <returns>Returns True if the supplied domain is valid.</returns>
    ''' <remarks></remarks>
    Public Shared Function MakeBinding(ByRef strDomainName As String, ByVal Username As String, ByVal Password As String, Optional ByVal IsLocal As Boolean = False, Optional ByVal ParentWindow As IWin32Window = Nothing, Optional ByRef strCuurentForestName As String = Nothing, Optional ByRef IsServer As Boolean = False) As Boolean
        ' DirEntry starts as an unbound default entry and is only ever replaced by another new
        ' entry, so the Finally block always has an object to dispose.
        Dim DirEntry As New DirectoryEntry
        Dim blnIsValid As Boolean = False
        Dim domLDAPServer As String = String.Empty
        Dim lngDClookupFlags As Long
        Dim blnIsPasswordChanged As Boolean = False
        Dim strComputerName As String
        Dim vResults As Object = Nothing
        Dim strError As String = ""

        Try
            If (String.IsNullOrEmpty(domLDAPServer) = True) Then
                ''To find the domain controller.
                domLDAPServer = GetPDCName(strDomainName, blnIsPasswordChanged)
                ' The guard keeps Nothing as Nothing, which the check below relies on to tell "not
                ' a domain" apart from an empty result.
                If String.IsNullOrEmpty(domLDAPServer) = False Then
                    domLDAPServer = domLDAPServer.Replace("\\", "").Trim()
                End If
            End If

            ' A Nothing result is treated as a possible member server rather than a domain. The
            ' name is pinged and queried for its NetBIOS domain. If a non-empty name comes back,
            ' IsServer is set and the function returns True without any LDAP bind.
            If IsNothing(domLDAPServer) Then
                If My.Computer.Network.Ping(strDomainName) = True Then
                    If Utilities.GetNetBiosDomainName(strDomainName, Username, Password, strCuurentForestName, True, vResults, "") = True Then
                        If ISEmpty(strCuurentForestName) = False Then
                            IsServer = True
                            blnIsValid = True
                            Return blnIsValid
                        Else
                            blnIsValid = False
                            Call MsgBox("The specified server does not exist. Specify a valid server name.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                            Return blnIsValid
                        End If
                    Else
                        blnIsValid = False
                        strError = "An unknown error occurred."
                        ' When the lookup fills vResults, element 1 carries its error text, which
                        ' replaces the generic message in the log entry.
                        If IsNothing(vResults) = False Then
                            strError = vResults(1)
                            vResults = Nothing
                        End If
                        WriteToLog(Err.Number, "Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strDomainName) & ":" & vbCrLf & strError, MODULE_NAME, "MakeBinding")
                        Call MsgBox("The specified server does not exist. Specify a valid server name.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        Return blnIsValid
                    End If
                Else
                    Call MsgBox("The specified server does not exist. Specify a valid server name.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Return blnIsValid
                End If
            End If

            ' An empty string, as opposed to Nothing, means no domain controller was found, so the
            ' domain is reported as not existing.
            If String.IsNullOrEmpty(domLDAPServer) = True Then
                If IsNothing(ParentWindow) = False Then
                    MessageBox.Show(ParentWindow, "The specified domain does not exist. Specify a valid domain name.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Return blnIsValid
            End If

            ' With IsLocal False the bind uses the supplied credentials. Otherwise DirectoryEntry
            ' binds with the current process's security context.
            If IsLocal = False Then
                If (String.IsNullOrEmpty(domLDAPServer) = False) Then
                    DirEntry = New DirectoryEntry("LDAP://" & domLDAPServer, Username, Password)
                End If
            ElseIf (String.IsNullOrEmpty(domLDAPServer) = False) Then
                DirEntry = New DirectoryEntry("LDAP://" & domLDAPServer)
            End If

            If DirEntry IsNot Nothing Then
                ' DirectoryEntry binds lazily, and reading Guid forces the bind. A wrong server or
                ' bad credentials therefore throw here and go to the Catch block.
                If Not IsNothing(DirEntry.Guid.ToString()) Then
                    If String.IsNullOrEmpty(DirEntry.Guid.ToString()) = False Then
                        Dim DC As DirectoryContext
                        If IsLocal = False Then
                            ' A DirectoryServer context targets that specific domain controller,
                            ' and the same credential choice as the LDAP bind applies.
                            DC = New DirectoryContext(DirectoryContextType.DirectoryServer, domLDAPServer, Username, Password)
                        Else
                            DC = New DirectoryContext(DirectoryContextType.DirectoryServer, domLDAPServer)
                        End If
                        ' Forest.GetForest returns the forest the controller belongs to. Its name
                        ' is written to the ByRef strCuurentForestName, and the Forest object is
                        ' disposed right away.
                        Dim objFrst As [Forest] = Forest.GetForest(DC)
                        Dim strPlainDomainName As String = String.Empty
                        strCuurentForestName = objFrst.Name
                        objFrst.Dispose()
                        blnIsValid = True
                    End If
                End If
            End If

        Catch ex As Exception
            ' Err.Number reflects the caught exception. The two values checked here select the
            ' domain-not-found and logon-failure messages, and any other error shows the
            ' exception's own message.
            If Err.Number = -2147467259 Then
                If IsNothing(ParentWindow) = False Then
                    MessageBox.Show(ParentWindow, "The specified domain does not exist. Specify a valid domain name.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("The specified domain does not exist. Specify a valid domain name.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            ElseIf Err.Number = -2147023677 Then
                If IsNothing(ParentWindow) = False Then
                    MessageBox.Show(ParentWindow, "Logon failure : unknown username or bad password", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Logon failure : unknown username or bad password", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                ' After a logon failure, every connection to \\server is cancelled, forced even
                ' with open files, so a later attempt does not start on a session tied to earlier
                ' credentials.
                If String.IsNullOrEmpty(domLDAPServer) = False Then
                    strComputerName = String.Empty
                    strComputerName = domLDAPServer
                    If String.IsNullOrEmpty(strComputerName) = False Then
                        Dim servername As String = "\\" + strComputerName
                        Dim RetCode As Integer

                        ''Deleting all the Current Connection To the File Server.
                        RetCode = WNetCancelConnection2(servername, 0, True)
                        ''Checking the Success of Deletion
                        blnIsValid = If(RetCode = 0, False, True)
                    End If
                End If
            Else
                If IsNothing(ParentWindow) = False Then
                    MessageBox.Show(ParentWindow, ex.Message, GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(ex.Message, GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeBinding for domain=" & strDomainName)
            ' Every path through the Catch block logs the failure and returns False to the caller.
            Return False
        Finally
            ' Disposes whichever DirectoryEntry is current, whether the bind succeeded or failed.
            If DirEntry IsNot Nothing Then DirEntry.Dispose()
        End Try
        Return blnIsValid

    End Function

    ''' <summary>
    ''' This function is used to validate the active directory (AD) domain or a workgroup
    ''' corresponding to the domain name.
    ''' </summary>
    ''' <param name="strServerName">Represents AD  non Domain Controller windows system name in the Network.</param>
    ''' <param name="Username">Represents valid username, for login to AD domain.</param>
    ''' <param name="Password">Represents valid password, for login to AD domain.</param>
    ''' <param name="IsLocal">Represents whether the supplied domain is working group. The default value is false.</param>
    ''' <param name="ParentWindow">Win 32 UI window, to make the modal dialog.</param>
    ''' <returns>Returns True if the supplied domain is valid.</returns>
    ''' <remarks></remarks>
    Public Shared Function MakeServerBinding(ByRef strServerName As String, ByVal Username As String, ByVal Password As String, Optional ByVal IsLocal As Boolean = False, Optional ByVal ParentWindow As IWin32Window = Nothing, Optional ByRef strCuurentForestName As String = Nothing) As Boolean
        Dim blnIsValid As Boolean = False
        Dim strFileServer As String = ""

        Dim strNetBIOSDomainName As String = ""
        Dim vResults As Object = Nothing
        Dim strError As String = ""

        Try
            Try
                ' If the ping returns False, the function returns False without showing any
                ' message. Any exception from the ping or from the lookups goes to the inner Catch
                ' block.
                If My.Computer.Network.Ping(strServerName) = True Then
                    ' The NetBIOS lookup runs with the shared session credentials
                    ' StrSessionUserName and StrSessionPassword. The later GetComputerDomainName
                    ' call uses the Username and Password passed in.
                    If Utilities.GetNetBiosDomainName(strServerName, StrSessionUserName, StrSessionPassword, strNetBIOSDomainName, True, vResults, strFileServer) = True Then
                        ' A lookup that succeeds but returns no domain name is treated as a
                        ' failure and reported.
                        If ISEmpty(strNetBIOSDomainName) = True Then
                            Call MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                            Return blnIsValid
                        End If
                    Else
                        strError = "An unknown error occurred."
                        ' Element 1 of vResults holds the lookup's error text when one was
                        ' returned, and it replaces the generic message shown to the user.
                        If IsNothing(vResults) = False Then
                            strError = vResults(1)
                            vResults = Nothing
                        End If
                        Call MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strServerName) & ":" & vbCrLf & strError, MsgBoxStyle.Exclamation, GStr_MsgCap)
                        Return blnIsValid
                    End If
                    ' Whatever strNetBIOSDomainName holds after this call is returned through
                    ' strCuurentForestName, and success is flagged.
                    Call GetComputerDomainName(strServerName, Username, Password, True, 0, strNetBIOSDomainName, strFileServer, vResults)
                    strCuurentForestName = strNetBIOSDomainName
                    blnIsValid = True
                End If
            Catch ex As Exception
                ' Exceptions from the ping or the lookups end up here and are reported as an
                ' unreachable server; the function returns False.
                If IsNothing(ParentWindow) = False Then
                    MessageBox.Show(ParentWindow, "The specified server does not exist. Specify a valid domain name.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("The specified server does not exist. Specify a valid server name.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                WriteToLog(00, """" & strServerName & """ is skipped because it is no longer available in network.", MODULE_NAME, "EnumerateServerComputersTreeNode for domain=" & strServerName)
                Return False
            End Try
        Catch outerEx As Exception
            ' The outer handler catches anything that escapes the inner Catch block, such as a
            ' failure while showing its message or writing its log entry.
            If IsNothing(ParentWindow) = False Then
                MessageBox.Show(ParentWindow, outerEx.Message, GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(outerEx.Message, GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeBinding for domain=" & strServerName)
            blnIsValid = False
        End Try
        Return blnIsValid
    End Function

    ''' <summary>
    ''' This function is used to validate the file server.
    ''' </summary>
    ''' <param name="strFileServer">Represents file server name.</param>
    ''' <param name="Username">Represents valid username, for login to AD domain.</param>
    ''' <param name="Password">Represents valid password, for login to AD domain.</param>
    ''' <param name="IsLocal">Represents whether the supplied domain is working group. The default value is false.</param>
    ''' <param name="ParentWindow">Win 32 UI window, to make the modal dialog.</param>
    ''' <returns>Returns True if the supplied domain is valid.</returns>
    ''' <remarks></remarks>
    Public Shared Function MakeBindingForFileServer(ByRef strFileServer As String, ByVal Username As String, ByVal Password As String, Optional ByVal IsLocal As Boolean = False, Optional ByVal ParentWindow As IWin32Window = Nothing, Optional ByRef strCuurentForestName As String = Nothing) As Boolean
        Dim DirEntry As New DirectoryEntry
        Dim blnIsValid As Boolean = False
        Dim strDomainName As String = String.Empty
        Dim blnIsPasswordChanged As Boolean = False

        Dim strError As String = ""

        Dim strNetBiosDomainName As String = ""
        Dim vResults As Object = Nothing

        Try
            ' An unreachable file server is reported, and the function returns False.
            If My.Computer.Network.Ping(strFileServer) = True Then
                ' strError is passed as the lookup's last argument. On failure, element 1 of
                ' vResults, when present, supplies the error text shown to the user.
                If Utilities.GetNetBiosDomainName(strFileServer, Username, Password, strNetBiosDomainName, True, vResults, strError) = True Then
                    If ISEmpty(strNetBiosDomainName) = False Then
                        ' The caller receives the file server's NetBIOS domain name through
                        ' strCuurentForestName, not a forest name from Active Directory.
                        strCuurentForestName = strNetBiosDomainName
                        blnIsValid = True
                    Else
                        blnIsValid = False
                        Call MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        Return blnIsValid
                    End If
                Else
                    blnIsValid = False
                    strError = "An unknown error occurred."
                    If IsNothing(vResults) = False Then
                        strError = vResults(1)
                        vResults = Nothing
                    End If
                    Call MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(strFileServer) & ":" & vbCrLf & strError, MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Return blnIsValid
                End If
            Else
                blnIsValid = False
                Call MsgBox("The specified file server does not exist. Specify a valid file server name.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            End If
        Catch ex As Exception
            ' Any exception is reported as a missing file server and logged, and the function
            ' returns False.
            If IsNothing(ParentWindow) = False Then
                MessageBox.Show(ParentWindow, "The specified file server does not exist. Specify a valid file server name.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("The specified file server does not exist. Specify a valid file server name", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            WriteToLog(00, "The specified file server does not exist. Specify a valid file server name: " & strFileServer, MODULE_NAME, "EnumerateServerComputersTreeNode")
            Return False
        End Try
        Return blnIsValid

    End Function

    ''' <summary>
    ''' This function is used to bind the active directory (AD) domain controller
    ''' for the specified domain name, if available.
    ''' </summary>
    ''' <param name="DomainName">Represents AD domain.</param>
    ''' <param name="UserName">Represents valid username, for login to AD domain.</param>
    ''' <param name="Password">Represents valid password, for login to AD domain.</param>
    ''' <param name="objEntry">Return the domain controller object.</param>
    ''' <returns>Returns True if the binding is successful.</returns>
    ''' <remarks></remarks>
    Public Shared Function OpenLDAPBinding(ByVal DomainName As String, ByVal UserName As String, ByVal Password As String, ByRef objEntry As DirectoryEntry) As Boolean
        Dim DirContxt As DirectoryContext

        Dim objDomain As Domain
        Dim objDomainObject As DirectoryEntry
        Dim blnResult As Boolean = False

        Try
            ' The shared IsLocalBinding flag decides whether the domain context carries the given
            ' credentials or uses the current security context.
            If IsLocalBinding = False Then
                DirContxt = New DirectoryContext(DirectoryContextType.Domain, DomainName, UserName, Password)
            Else
                DirContxt = New DirectoryContext(DirectoryContextType.Domain, DomainName)
            End If
            ' Domain.GetDomain locates the domain through the context and throws if it cannot. The
            ' Catch block turns that into a logged False result.
            objDomain = Domain.GetDomain(DirContxt)
            objDomainObject = objDomain.GetDirectoryEntry
            ' Success requires a domain root entry with a non-empty Path. objEntry is assigned
            ' only then; otherwise it keeps whatever the caller passed in.
            If objDomainObject IsNot Nothing AndAlso String.IsNullOrEmpty(objDomainObject.Path) = False Then
                blnResult = True
                objEntry = objDomainObject
            End If
        Catch ex As Exception
            blnResult = False
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpenLDAPBinding")
        Finally
            ' Only the local references are cleared. The entry handed back through objEntry is not
            ' disposed here, so the caller owns it.
            DirContxt = Nothing
            objDomain = Nothing
            objDomainObject = Nothing
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' This function is used to open the Connection Manager dialog.
    ''' </summary>
    ''' <param name="strDomainName">Represents AD domain.</param>
    ''' <param name="blnIsLocal">Represents whether the supplied domain is working group. The default value is false.</param>
    ''' <param name="parent">Win 32 UI window, if designed focibly then to make the modal dialog.</param>
    ''' <returns>Returns True if the connection is successful.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetBindingOptions(ByVal strDomainName As String, Optional ByRef blnIsLocal As Boolean = False, Optional ByVal parent As IWin32Window = Nothing, Optional ByVal blnShowDelete As Boolean = True) As Boolean
        ' blnResult True means the domain still needs connecting. It starts True, so a domain not
        ' found in ConnectionTable goes on to the reconnect and dialog steps.
        Dim blnResult As Boolean = True
        Dim blnResultDialog As Boolean = False
        Dim strConnectionStatus As String = String.Empty
        Dim strPassword As String
        Dim blnIsLogonContext As Boolean = False
        ' The form is created before it is known whether it will be shown, and the Finally block
        ' disposes it in every case.
        Dim ConMgr As New frmConnectionManager
        Dim DispResult As DialogResult
        Dim RowArray As DataRow
        Try
            If ConnectionTable.Rows.Count > 0 Then
                ' Rows.Contains with a key needs the "Domain Name" primary key that
                ' SaveInConnectionTable sets on the table.
                If ConnectionTable.Rows.Contains(strDomainName) Then
                    RowArray = ConnectionTable.Rows.Find(strDomainName)
                    If RowArray IsNot Nothing Then
                        ' The indexes follow the ConnectionTable schema: 3 is User Name, 5 is
                        ' Connection Status and 2 is Is LogonContext, converted to Boolean through
                        ' its text.
                        ServerEnumUserName = RowArray(3).ToString()
                        strConnectionStatus = RowArray(5).ToString()
                        blnIsLogonContext = CType(RowArray(2).ToString(), Boolean)
                        ' The password is cleared before the lookup so that a value left over from
                        ' an earlier domain cannot be reused for this one.
                        ServerEnumPassword = String.Empty

                        ' Example: CORP is marked "Connected" without the logon context. If
                        ' FindCredentailsOfConnectionManager finds a password, no dialog is
                        ' needed. If it finds none, blnResult stays True and the reconnect steps
                        ' run. A status other than "Connected" always goes on to reconnect.
                        If String.Equals(strConnectionStatus, "Connected") Then
                            If blnIsLogonContext = False Then
                                Call FindCredentailsOfConnectionManager(strDomainName, ServerEnumUserName, ServerEnumPassword)
                                If String.IsNullOrEmpty(ServerEnumUserName) = False AndAlso String.IsNullOrEmpty(ServerEnumPassword) = False Then
                                    blnResult = False
                                End If
                            Else
                                blnResult = False
                            End If
                        Else
                            blnResult = True
                        End If
                    End If
                Else
                    blnResult = True
                End If
            Else
                blnResult = True
            End If

            If blnResult = True Then
                ''Before showing the dialog, filling the pass information
                ''from temp profile table.
                Call FindLogonContextFromConnectionTable(strDomainName, blnIsLogonContext)

                If blnIsLogonContext = True Then
                    ' With the logon context, a binding attempt without the dialog that succeeds
                    ' skips the dialog; a failure leaves blnResult True so the dialog opens.
                    If MakeBindingInvisibleMode(strDomainName, ServerEnumUserName, ServerEnumPassword, True, processupdater.UpdaterUI) = True Then
                        blnResult = False
                    Else
                    End If
                Else
                    Dim connProfileName As String = String.Empty
                    ' Without the logon context, a saved profile for the user supplies the
                    ' password. A successful binding attempt without the dialog marks the domain
                    ' "Connected" and skips the dialog.
                    If ProfileManagment.IsProfileExists(ServerEnumUserName) = True Then
                        ServerEnumPassword = ProfileManagment.GetPasswordForProfile(ServerEnumUserName)
                        If MakeBindingInvisibleMode(strDomainName, ServerEnumUserName, ServerEnumPassword, False, processupdater.UpdaterUI) = True Then
                            UpdateConnectionTable(strDomainName, "Connected")
                            blnResult = False
                        Else
                        End If
                    Else
                    End If
                End If
            Else
            End If

            If blnResult = True Then
                ConMgr.DomainToProcess = strDomainName
                ConMgr.ShowDelete = blnShowDelete
                ''If the Connection manager is opening the first time
                ''then we need to show the delete button enabled for the user.
                ''Otherwise we will be showing the delete button disabled......
                If IsNothing(parent) = False Then
                    DispResult = ConMgr.ShowDialog(parent)
                    ' Both OK and Retry from the connection manager count as success.
                    If DispResult = Windows.Forms.DialogResult.OK Then
                        blnResultDialog = True
                    ElseIf DispResult = Windows.Forms.DialogResult.Retry Then
                        blnResultDialog = True
                    End If
                Else
                    Dim ReturnValue As DialogResult = ConMgr.ShowDialog(parent)
                    If (ReturnValue = DialogResult.OK) Then
                        blnResultDialog = True
                    ElseIf (ReturnValue = DialogResult.Retry) Then
                        blnResultDialog = True
                    End If
                End If
                ' The logon-context flag is read again because the dialog may have changed the
                ' domain's row.
                Call FindLogonContextFromConnectionTable(strDomainName, blnIsLogonContext)
            Else
                ' When no dialog was shown, the result is True under the logon context, or when
                ' both a user name and a password are available.
                If blnIsLogonContext = False Then
                    If (String.IsNullOrEmpty(ServerEnumUserName) = False AndAlso String.IsNullOrEmpty(ServerEnumPassword) = False) Then
                        blnResultDialog = True
                    Else
                        blnResultDialog = False
                    End If
                Else
                    blnResultDialog = True
                End If
            End If
            ' Passes the final logon-context flag back to the caller through the ByRef blnIsLocal.
            blnIsLocal = blnIsLogonContext
        Catch ex As Exception
            ' Exceptions are logged with the domain name, and the function returns whatever
            ' blnResultDialog held at that point, which is False unless it was already set.
            WriteToLog(Err.Number, "Domain=" & strDomainName & Space(1) & Err.Description, MODULE_NAME, "GetBindingOptions")
        Finally
            ConMgr.Dispose()
        End Try
        Return blnResultDialog
    End Function

    ''' <summary>
    ''' Fills strPassword for a domain. A saved profile for the user name is checked first, then the
    ''' domain's TempProfileTable row, whose index 2 is the Password column. If neither source has
    ''' an entry, strPassword keeps the value the caller passed in. GetBindingOptions clears it
    ''' beforehand, so an empty result there means nothing was found.
    ''' </summary>
    Public Shared Sub FindCredentailsOfConnectionManager(strDomainName As String, strUserName As String, ByRef strPassword As String)
        Dim RowArray1 As DataRow
        Try
            If ProfileManagment.IsProfileExists(strUserName) = True Then
                strPassword = ProfileManagment.GetPasswordForProfile(strUserName)
            Else
                ' Rows.Contains relies on the "Domain Name" primary key that SaveInTempTable sets
                ' on the table.
                If TempProfileTable.Rows.Count > 0 AndAlso TempProfileTable.Rows.Contains(strDomainName) Then
                    RowArray1 = TempProfileTable.Rows.Find(strDomainName)
                    If RowArray1 IsNot Nothing Then
                        strPassword = RowArray1(2).ToString()
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindCredentailsOfConnectionManager")
        End Try
    End Sub
#End Region

End Class
