' Runs single SQL statements against an Access database through OLE DB or against SQL Server,
' stores folder-security rows found through nested group membership, and decides whether an
' account belongs to a group either directly or through nested local and domain groups.
' CheckNestedGroupMemberShip is the entry for the membership walk. It turns the user and group
' paths into names and sends them either to GetMembershipForLocalGroups, which tests direct
' membership and then recurses through CheckNestedGroupsInlocalGroups, or to
' GetUserMembershipFromDCgroups for domain groups. IsLocalGroup and IslocalMachineuser classify
' names by comparing the holder part that GetGroupHolder extracts with the domain, the server or
' BUILTIN. strtraversedpath is passed ByRef down the whole chain and collects the group names
' joined by "->", and each level checks mblnStopRequested so that a stop request ends the walk
' early.
Option Strict Off
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports Microsoft.VisualBasic.CallType
Imports Microsoft.Win32

Imports System.Data.SqlClient

Imports System.IO
Imports System.Text.RegularExpressions
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Packaging
Imports System.Data.DataTableExtensions
Imports System.Runtime.Serialization.Formatters.Soap
Imports Pelvera.NTFSAuditor.Collector
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports System.Data.OleDb
Imports System.Threading.Tasks.Dataflow

Imports Excel = DocumentFormat.OpenXml.Office2010.Excel


Partial Public Class BuiltinReports

#Region "Open connection"


    'Nested Groups Membership

#Region "Executing MDB Query"
    ''' <summary>
    ''' To execute the mdb command 
    ''' </summary>
    ''' <param name="strConnection">Holds the Mdb connection Details</param>
    ''' <param name="strCommand">Holds the Query</param>
    ''' <param name="dbName">Holds the DB Name</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExecMDBQuery(ByVal strConnection As String, ByVal strCommand As String, ByVal dbName As String) As Boolean

        ' The result starts True, so when OpenOLEDBConnection returns False no statement runs and
        ' the function still reports success. Only an exception turns the result False.
        Dim blnResult As Boolean
        blnResult = True
        Dim cnn As OleDbConnection = Nothing
        Try
            ' Each call opens and closes its own connection, so a caller that runs many statements
            ' pays the cost of opening a connection for every one.
            If mFunctions.OpenOLEDBConnection(cnn, strConnection) Then
                Using objCommand = New OleDbCommand()
                    objCommand.CommandText = strCommand
                    objCommand.Connection = cnn
                    ' A CommandTimeout of zero disables the timeout, so a long-running statement
                    ' is never cancelled by the client.
                    objCommand.CommandTimeout = 0
                    objCommand.ExecuteNonQuery()
                    blnResult = True
                End Using

            End If
            mFunctions.CloseOLEDBConnection(cnn)
        Catch ex As Exception
            ' The dbName goes into the log context, so a failed statement can be traced to the
            ' database it targeted. Inside a Catch block Err.Number reflects the caught exception.
            WriteToLog(Err.Number(), ex.Message, "Built-in Reports", "ExecMDBQuery- " & dbName)
            blnResult = False
        End Try


        ' The Boolean only separates "threw" from "did not throw". Affected row counts are
        ' discarded.
        Return blnResult
    End Function

#End Region

#Region "Executing SQL Query"
    ''' <summary>
    ''' To execute th Sql command 
    ''' </summary>
    ''' <param name="strConnection">Holds the connection details </param>
    ''' <param name="strCommand">Holds the Query</param>
    ''' <param name="dbName">Holds the DB Name</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExecSQLQuery(ByVal strConnection As String, ByVal strCommand As String, ByVal dbName As String) As Boolean

        ' This mirrors the OLE DB version. A connection that fails to open still leaves the result
        ' at True, and only an exception sets it to False.
        Dim blnResult As Boolean
        blnResult = True
        Dim cnn As SqlConnection = Nothing
        Try
            ' OpenSQLConnection is given the connection variable and the connection string, and
            ' the command below runs only when it reports success.
            If OpenSQLConnection(cnn, strConnection) Then
                Using obj = New SqlCommand()
                    obj.CommandText = strCommand
                    obj.Connection = cnn
                    ' Zero means no client-side timeout, the same as in the OLE DB version.
                    obj.CommandTimeout = 0
                    obj.ExecuteNonQuery()
                    blnResult = True
                End Using
            End If
            CloseSQLConnection(cnn, False)
        Catch ex As Exception

            WriteToLog(Err.Number(), ex.Message, "Built-in Reports", "ExecMDBQuery- " & dbName)
            blnResult = False
        End Try

        Return blnResult
    End Function

#End Region

#Region "Storing Nested Group Folder Security"
    ''' <summary>
    ''' To store the folder security entry found through nested group membership
    ''' </summary>
    ''' <param name="cnnMDB">Holds the Mdb connection</param>
    ''' <param name="cnnSQL">Holds the Sql connection</param>
    ''' <param name="strTableName">Holds the table name</param>
    ''' <param name="strHostName">Holds the host name</param>
    ''' <param name="strShareName">Holds the share name</param>
    ''' <param name="strFolderName">Holds the folder name</param>
    ''' <param name="strFullFolderPath">Holds the full folder path</param>
    ''' <param name="strUserName">Holds the user name</param>
    ''' <param name="strSecurity">Holds the security</param>
    ''' <param name="strInherited">Holds the inherited value</param>
    ''' <param name="strApplyTo">Holds the apply to value</param>
    ''' <param name="strAccountType">Holds the account type</param>
    ''' <param name="strAccessType">Holds the access type</param>
    ''' <param name="strNestedGroupName">Holds the nested group name</param>
    ''' <param name="strType">Holds the type (inherited and explicit)</param>
    ''' <param name="blnTrimPath">Holds whether long folder paths are trimmed</param>
    ''' <returns>True or false based on the insert.</returns>
    ''' <remarks></remarks>
    Private Function StoreBasicFolderSecurityNestedGroups(ByVal cnnMDB As OleDbConnection, ByVal cnnSQL As SqlConnection, ByVal strTableName As String, _
                                                          ByVal strHostName As String, ByVal strShareName As String, ByVal strFolderName As String, _
                                                          ByVal strFullFolderPath As String, ByVal strUserName As String, ByVal strSecurity As String, _
                                                          ByVal strInherited As String, ByVal strApplyTo As String, ByVal strAccountType As String, _
                                                          ByVal strAccessType As String, ByVal strNestedGroupName As String, ByVal strType As String, _
                                                          Optional ByVal blnTrimPath As Boolean = False) As Boolean
        ' The caller owns both connections. This function never opens or closes them, and when the
        ' matching connection is not open it returns False without logging anything.
        Dim blnResult As Boolean = False
        Dim strQuery As String
        Dim strFolderPath As String = String.Empty
        strQuery = String.Empty
        Try
            ' GetLocationPath derives strFolderPath from strFullFolderPath. The trim flag is
            ' forwarded to it as well.
            GetLocationPath(strFullFolderPath, strFolderPath, blnTrimPath)
            ' The backend setting picks the branch. Only the connection of the chosen backend is
            ' read, so the other argument may be Nothing.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Shortening happens only on the Access path, and only when trimming was requested
                ' and the path is longer than 240 characters. A 300-character path goes through
                ' CreateTrimmedPath, while a path of exactly 240 characters is kept as it is.
                If blnTrimPath AndAlso strFolderPath.Length > 240 AndAlso strFolderPath.Length > 240 Then
                    strFolderPath = CreateTrimmedPath(strFolderPath)
                End If
                ' Each value goes through Quotes before it is joined into the statement. The
                ' column list puts Access Type before Type, and the value list follows the same
                ' order, so both lists must be edited together.
                strQuery = "INSERT INTO " & strTableName & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User Name],[Security],[Inherited],[Apply To],[Access Type],[Type(Inherited & Explicit)],[Account Type],[FullFolderPath]) VALUES (" & _
                           Quotes(strHostName) & "," & Quotes(strShareName) & "," & Quotes(strFolderName) & "," & Quotes(strFolderPath) & "," & _
                           Quotes(strUserName) & "," & Quotes(strSecurity) & "," & Quotes(strInherited) & "," & Quotes(strApplyTo) & "," & _
                           Quotes(strAccessType) & "," & Quotes(strType) & "," & Quotes(strAccountType) & "," & Quotes(strFullFolderPath) & ")"
                ' The insert runs only on an already open connection. A closed one skips the
                ' insert and leaves the result False.
                If cnnMDB.State = ConnectionState.Open Then
                    Try
                        Using objCommand As New OleDbCommand()
                            objCommand.CommandText = strQuery
                            objCommand.Connection = cnnMDB
                            objCommand.CommandTimeout = 0
                            objCommand.ExecuteNonQuery()
                            objCommand.Dispose()
                            blnResult = True
                        End Using
                    Catch ex As Exception
                        blnResult = False
                        ' A failed insert is logged here and does not reach the outer handler, so
                        ' the caller sees only False.
                        WriteToLog(Err.Number(), ex.Message, "Built-in Reports", "StoreBasicFolderSecurityNestedGroups-ExecQuery")
                    End Try
                End If
            ElseIf cnnSQL.State = ConnectionState.Open Then
                ' The table is qualified with the database name from GetSQLDBName and the dbo
                ' schema. This column list puts Type before Access Type, unlike the Access
                ' statement, and the value list matches it. No 240-character trimming is applied
                ' on this path.
                strQuery = "Insert into [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strTableName & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User Name],[Security] ,[Inherited],[Apply To],[Type(Inherited & Explicit)],[Access Type],[Account Type],[FullFolderPath]) values (" & _
                           Quotes(strHostName) & "," & Quotes(strShareName) & "," & Quotes(strFolderName) & "," & Quotes(strFolderPath) & "," & _
                           Quotes(strUserName) & "," & Quotes(strSecurity) & "," & Quotes(strInherited) & "," & Quotes(strApplyTo) & "," & _
                           Quotes(strType) & "," & Quotes(strAccessType) & "," & Quotes(strAccountType) & "," & Quotes(strFullFolderPath) & ")"
                Try
                    Using objSQLCommand As New SqlCommand()
                        objSQLCommand.CommandText = strQuery
                        objSQLCommand.Connection = cnnSQL
                        objSQLCommand.CommandTimeout = 0
                        objSQLCommand.ExecuteNonQuery()
                        objSQLCommand.Dispose()
                        blnResult = True
                    End Using
                Catch ex As Exception
                    WriteToLog(Err.Number(), ex.Message, "Built-in Reports", "StoreBasicFolderSecurityNestedGroupsSQL-ExecQuery")
                    blnResult = False
                End Try
            End If
        Catch ex As Exception
            ' The outer handler catches failures from GetLocationPath or the state checks, and the
            ' result stays False.
            WriteToLog(Err.Number(), Err.Description, "Built-in Reports", "StoreBasicFolderSecurity")
        Finally
            strFolderPath = Nothing
        End Try
        Return blnResult
    End Function

#End Region

    'Check whether the Group or user having membership for any of the nested groups and get the path.

    ''' <summary>
    ''' To get the Group path in domain controller
    ''' </summary>
    ''' <param name="strLocalGroupName">Holds the Group path</param>
    ''' <param name="GroupPath">Holds the Group path</param>
    ''' <param name="strDomainName">Holds the domain name</param>
    ''' <param name="strServerName">Holds the server name</param>
    ''' <param name="dUserName">Holds the UserName </param>
    ''' <param name="dPassword">Holds the password </param>
    ''' <param name="blnImpersonationType">Holds whether connecting to remote machine or not </param>
    ''' <remarks></remarks>
    Private Sub GetGroupPathInDomainController(ByVal strLocalGroupName As String, ByRef GroupPath As String, ByVal strDomainName As String, _
                                               ByVal strServerName As String, ByVal dUserName As String, ByVal dPassword As String, ByVal blnImpersonationType As Boolean)
        Dim objLocalGroup As System.DirectoryServices.DirectoryEntry
        Dim objGroupsearcher As System.DirectoryServices.DirectorySearcher

        Dim tmpGroupPath As String
        tmpGroupPath = "LDAP://"
        objLocalGroup = Nothing
        objGroupsearcher = Nothing

        Dim strFullName As String = String.Empty

        Dim objgroupname As String = String.Empty
        Try
            objgroupname = strLocalGroupName
            ' "BUILTIN" is removed wherever it appears, so "BUILTIN\Administrators" becomes
            ' "\Administrators". The leftover separator is removed further down.
            If objgroupname.Contains("BUILTIN") Then

                objgroupname = Trim(objgroupname.Replace("BUILTIN", ""))

            End If
            ' When the flag is True the entry binds with the current thread's credentials. When it
            ' is False it binds with the supplied user name and password.
            If blnImpersonationType = True Then
                objLocalGroup = New System.DirectoryServices.DirectoryEntry(tmpGroupPath & strServerName)
            Else

                objLocalGroup = New System.DirectoryServices.DirectoryEntry(tmpGroupPath & strServerName, dUserName, dPassword)
            End If

            Try
                ' Only these two attributes are loaded. If the entry holds several
                ' msds-principalname values, the last one becomes strFullName. A failure is logged
                ' and the code falls through to the domain-name fallback.
                objLocalGroup.RefreshCache(New String() {"msds-principalname", "primarygrouptoken"})
                For Each strProperty As Object In objLocalGroup.Properties("msds-principalname")
                    strFullName = strProperty.ToString()


                Next
            Catch ex As Exception
                WriteToLog(Err.Number(), ex.Message & " For " & AssignedDomainController & " GP: " & strLocalGroupName, "Built-in Reports", "GetGroupPathInDomainController-RefreshCache")
            End Try

            ' Without a principal name, the domain name stands in as the holder to strip.
            ' IsLocalGroup is called with an empty domain, so it returns True only when the holder
            ' is BUILTIN or equals that name, and only then is the first occurrence removed from
            ' the group name.
            If strFullName = "" Then
                strFullName = strDomainName
                If IsLocalGroup(String.Empty, strFullName, objgroupname) Then
                    objgroupname = RemoveFirstOccurence(objgroupname, strFullName, "")
                End If
            Else
                ' With a principal name, IslocalMachineuser compares the group's holder against
                ' it. On a match the holder text is cut from the group name.
                If IslocalMachineuser(strFullName, String.Empty, objgroupname) Then
                    objgroupname = RemoveFirstOccurence(objgroupname, strFullName, "")
                End If
            End If

            ' All backslashes and forward slashes are removed, leaving only the bare account name
            ' for the sAMAccountName filter. For example "\Sales" becomes "Sales".
            objgroupname = Trim(objgroupname.Replace("\", ""))
            objgroupname = Trim(objgroupname.Replace("/", ""))
            objGroupsearcher = New System.DirectoryServices.DirectorySearcher(objLocalGroup, "( & (objectclass=group)(samaccountname=" & objgroupname & "))")
            ' When several groups match, GroupPath ends up with the path of the last result. When
            ' none match, GroupPath keeps whatever the caller passed in.
            For Each srcResult As System.DirectoryServices.SearchResult In objGroupsearcher.FindAll()

                GroupPath = srcResult.Path

            Next

            ' Returning inside Try still runs the Finally block that disposes the entry and the
            ' searcher.
            Return

        Catch ex As Exception
            ' These two COM error codes are logged under the fixed code 5 with a credentials
            ' message. All other errors keep their own number.
            If (Err.Number() = -2147016672 Or Err.Number() = -2147023570) Then

                WriteToLog(5, "Unable to access the domain controller " & AssignedDomainController & " with current credentials  " & ex.Message & " GP: " & strLocalGroupName, "Built-in Reports", "GetGroupPathInDomainController")
            Else
                WriteToLog(Err.Number(), ex.Message & " GP: " & strLocalGroupName, "Built-in Reports", "GetGroupPathInDomainController")
            End If

        Finally

            objLocalGroup.Dispose()
            objGroupsearcher.Dispose()

            objLocalGroup = Nothing
            objGroupsearcher = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' To get the Group path in domain controller
    ''' </summary>
    ''' <param name="strLocalGroupName">Holds the local group name </param>
    ''' <param name="strUserPath">Holds the User path </param>
    ''' <param name="strDomainName">Holds the domain name </param>
    ''' <param name="strServerName">Holds the server name</param>
    ''' <param name="dUserName">Holds the username </param>
    ''' <param name="dPassword">Holds the password</param>
    ''' <param name="blnImpersonationType">Holds whether connecting to remote machine or not </param>
    ''' <remarks></remarks>
    Private Sub GetUserPathInDomainController(ByVal strLocalGroupName As String, ByRef strUserPath As String, ByVal strDomainName As String, _
                                              ByVal strServerName As String, ByVal dUserName As String, ByVal dPassword As String, _
                                              ByVal blnImpersonationType As Boolean)
        ' This follows the same steps as the group lookup but searches user objects. Only
        ' msds-principalname is refreshed here.
        Dim objLocalGroup As System.DirectoryServices.DirectoryEntry = Nothing
        Dim objGroupsearcher As System.DirectoryServices.DirectorySearcher = Nothing

        Dim tmpGroupPath As String = "LDAP://"
        Dim strFullName As String = String.Empty
        Dim objusername As String = String.Empty

        Dim tmpDeleps As String = String.Empty
        Try

            objusername = strLocalGroupName

            ' True binds as the current thread identity. False binds with the explicit
            ' credentials.
            If blnImpersonationType = True Then
                objLocalGroup = New System.DirectoryServices.DirectoryEntry(tmpGroupPath & strServerName)
            Else
                objLocalGroup = New System.DirectoryServices.DirectoryEntry(tmpGroupPath & strServerName, dUserName, dPassword)
            End If
            If objLocalGroup IsNot Nothing Then

                Try
                    objLocalGroup.RefreshCache(New String() {"msds-principalname"})
                    ' The last value read becomes strFullName. A failed refresh is logged and the
                    ' domain-name fallback is used.
                    For Each strProperty As Object In objLocalGroup.Properties("msds-principalname")
                        strFullName = strProperty.ToString()

                    Next
                Catch ex As Exception
                    WriteToLog(Err.Number(), ex.Message & " For " & strServerName & " GP: " & strLocalGroupName, "Built-in Reports", "GetUserPathInDomainController-RefreshCache")

                End Try

                ' In this method separators are removed only in the fallback branch. When a
                ' principal name was found, the name keeps any separator left after
                ' RemoveFirstOccurence.
                If strFullName = "" Then

                    strFullName = strDomainName
                    If IsLocalGroup(String.Empty, strFullName, objusername) Then

                        objusername = RemoveFirstOccurence(objusername, strFullName, "")
                    End If
                    objusername = Trim(objusername.Replace("\", ""))
                    objusername = Trim(objusername.Replace("/", ""))
                Else
                    If IslocalMachineuser(strFullName, String.Empty, objusername) Then
                        objusername = RemoveFirstOccurence(objusername, strFullName, "")
                    End If

                End If

                ' The filter matches user objects whose sAMAccountName equals the cleaned name.
                objGroupsearcher = New System.DirectoryServices.DirectorySearcher(objLocalGroup, "(& (objectclass=user)(samaccountname=" & objusername & "))")

                ' The last matching result's path is written to strUserPath. When nothing matches,
                ' the caller's value is left unchanged.
                For Each srcResult As System.DirectoryServices.SearchResult In objGroupsearcher.FindAll()


                    strUserPath = srcResult.Path

                Next

            End If

            Return
        Catch ex As Exception
            ' Errors are classified by their message text, not by number, so a message reworded by
            ' the platform would be logged under the generic branch.
            tmpDeleps = Err.Description

            If tmpDeleps.Contains("An operations error occurred") Or tmpDeleps.Contains("unknown user name or bad password") Then

                WriteToLog(5, "Unable to access the domain controller " & strServerName & " with current credentials  " & tmpDeleps & "GP: " & strLocalGroupName, "Built-in Reports", "GetUserPathInDomainController")

            Else
                WriteToLog(Err.Number(), tmpDeleps & " GP: " & strLocalGroupName, "Built-in Reports", "GetUserPathInDomainController")

            End If


        Finally

            objLocalGroup.Dispose()
            objGroupsearcher.Dispose()

            objLocalGroup = Nothing
            objGroupsearcher = Nothing

            strFullName = Nothing
            objusername = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' To check the nested memeber ship 
    ''' </summary>
    ''' <param name="strUserPath">Holds the User path </param>
    ''' <param name="GroupPath">Holds the Group Path</param>
    ''' <param name="objDCDetails">Holds the DC information </param>
    ''' <param name="strtraversedpath">Holds the traverse path </param>
    ''' <returns> True or false based on the nested membership availability.</returns>
    ''' <remarks></remarks>
    Private Function CheckNestedGroupMemberShip(ByVal strUserPath As String, ByVal GroupPath As String, _
                                                ByVal objDCDetails As DomainDCInfo, ByRef strtraversedpath As String) As Boolean
        ' This is the entry point of the membership walk. It returns True only when a route from
        ' the group to the user is found, and it leaves strtraversedpath extended with the group
        ' name either way.
        Dim blnresult As Boolean = False
        Dim strServerName As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim strDCName As String = String.Empty
        Dim strGroupName4IF As String = String.Empty 'To check whether entry exists or not
        Dim strUserName4IF As String = String.Empty
        Try
            strServerName = objDCDetails.ServerName
            strDomainName = objDCDetails.DomainName
            strDCName = objDCDetails.DCName

            ' CheckForresultPath fills strUserName4IF and strGroupName4IF from the two paths using
            ' the server name. These names drive every classification below.
            CheckForresultPath(strUserPath, strServerName, strUserName4IF)
            CheckForresultPath(GroupPath, strServerName, strGroupName4IF)

            ' The group name is appended before any check, so a caller that shares one traversed
            ' path across several calls sees it grow even when no membership is found.
            strtraversedpath = strtraversedpath & strGroupName4IF

            ' A pending stop request skips the whole check, and False is returned.
            If mblnStopRequested = False Then

                If Not IsGuestAccount(strUserPath) Then

                    ' On a member server three cases apply. Local or BUILTIN groups are resolved
                    ' through WinNT, a local machine user in a non-local group is skipped and
                    ' gives False, and every other case is checked against domain groups. When the
                    ' server is the DC itself, only the domain check is used.
                    If strServerName <> strDCName Then

                        If IsLocalGroup(strDomainName, strServerName, strGroupName4IF) Then 'Check to check whether account belons to local or othe3r domain
                            ' WinNT paths use forward slashes, so both names are converted before
                            ' they go to the local-group check.
                            strGroupName4IF = strGroupName4IF.Replace("\", "/")
                            strUserName4IF = strUserName4IF.Replace("\", "/")
                            'Local group membership
                            blnresult = GetMembershipForLocalGroups(strServerName, strDomainName, strGroupName4IF, strUserName4IF, objDCDetails, strtraversedpath)

                        ElseIf IslocalMachineuser(strServerName, strDomainName, strUserName4IF) Then
                            'Local member account - skip nested membership

                        Else
                            blnresult = GetUserMembershipFromDCgroups(objDCDetails, strGroupName4IF, strUserName4IF, strtraversedpath)
                        End If

                    Else
                        blnresult = GetUserMembershipFromDCgroups(objDCDetails, strGroupName4IF, strUserName4IF, strtraversedpath)
                    End If
                Else

                    ' Guest accounts are checked only on a member server, and only for local
                    ' machine users through local groups. In every other case they give False.
                    If strServerName <> strDCName Then

                        If IslocalMachineuser(strServerName, strDomainName, strUserName4IF) = True Then
                            strGroupName4IF = strGroupName4IF.Replace("\", "/")
                            strUserName4IF = strUserName4IF.Replace("\", "/")
                            'Local group membership
                            blnresult = GetMembershipForLocalGroups(strServerName, strDomainName, strGroupName4IF, strUserName4IF, objDCDetails, strtraversedpath)

                        End If
                    End If
                End If

            End If
            ' Exceptions are logged and leave the result False. The Finally block is empty.
            Return blnresult
        Catch ex As Exception
            WriteToLog(Err.Number(), Err.Description, "Built-in Reports", "CheckNestedGroupMemberShip")
        Finally

        End Try
        Return blnresult
    End Function

    ''' <summary>
    ''' To Check whether the current user having group membership or not 
    ''' </summary>
    ''' <param name="strServerName">Holds the Server Name</param>
    ''' <param name="domainName">Holds the Domain Name </param>
    ''' <param name="GroupPath">Holds the Group Path </param>
    ''' <param name="userpath">Holds the User to Check</param>
    ''' <param name="objDCDetails">Holds the object with the DC Information</param>
    ''' <param name="strtraversedpath">Holds the nested group path</param>
    ''' <returns>True or false based on nested membership availability.</returns>
    ''' <remarks></remarks>

    Public Function GetMembershipForLocalGroups(ByVal strServerName As String, ByVal domainName As String, ByRef GroupPath As String, _
                                                 ByVal userpath As String, ByVal objDCDetails As DomainDCInfo, ByRef strtraversedpath As String) As Boolean
        Dim deLocalGroup As System.DirectoryServices.DirectoryEntry
        Dim blnMemberOfGroup As Object
        Dim tmppath As String = "WinNT://"
        Dim tmpStrPath As String
        Dim tmpuserpath As String
        Dim tmpLGpath As String
        ' The function's result is set through its name, so each Exit Function returns whatever
        ' value was assigned last, False unless a membership was found.
        GetMembershipForLocalGroups = False
        Dim TempGrouppath As String = String.Empty
        Try
            If mblnStopRequested = False Then

                TempGrouppath = GroupPath

                ' GroupPath is ByRef, so the caller's variable also loses its "BUILTIN/" prefix.
                GroupPath = GroupPath.Replace("BUILTIN/", "")

                If IsLocalGroup(domainName, strServerName, GroupPath) = False Then

                    deLocalGroup = New System.DirectoryServices.DirectoryEntry(tmppath & strServerName & "/" & GroupPath)
                    GetMembershipForLocalGroups = False
                    tmpLGpath = strServerName & "/" & GroupPath

                Else
                    deLocalGroup = New System.DirectoryServices.DirectoryEntry(tmppath & GroupPath)
                    GetMembershipForLocalGroups = False
                    tmpLGpath = GroupPath
                End If
                '''Check the built-in group
                If deLocalGroup.SchemaClassName = "Group" Then


                    tmpuserpath = tmppath & userpath
                    ' A local machine account is reduced to its bare name and checked with
                    ' CheckLocalMemberShip. For example "FS01/user1" on server FS01 becomes
                    ' "/user1" and then "user1". Other accounts go through the ADSI IsMember call
                    ' with a WinNT path.
                    If IslocalMachineuser(strServerName, domainName, userpath) Then
                        tmpStrPath = userpath
                        tmpStrPath = RemoveFirstOccurence(tmpStrPath, strServerName, "")
                        tmpStrPath = tmpStrPath.Replace("/", "")
                        tmpStrPath = tmpStrPath.Replace("\", "")
                        blnMemberOfGroup = CheckLocalMemberShip(strServerName, tmpStrPath, GroupPath)

                    Else
                        blnMemberOfGroup = deLocalGroup.Invoke("ismember", New Object() {tmpuserpath})
                    End If

                    ' With Option Strict Off, the Object returned by Invoke or
                    ' CheckLocalMemberShip is compared to True through late binding.
                    If blnMemberOfGroup = True Then
                        GetMembershipForLocalGroups = True

                        Exit Function

                    Else

                        ' When the account is not a direct member, the group's own member groups
                        ' are searched. CheckNestedGroupsInlocalGroups extends strtraversedpath
                        ' when it finds a route.
                        If CheckNestedGroupsInlocalGroups(strServerName, domainName, tmpLGpath, userpath, objDCDetails, strtraversedpath) = True Then
                            GetMembershipForLocalGroups = True
                        Else
                            GetMembershipForLocalGroups = False
                        End If
                    End If

                End If
            End If
            Exit Function
        Catch ex As Exception
            WriteToLog(Err.Number(), Err.Description, "Built-in Reports", "GetMembershipForLocalGroups")
        End Try
    End Function
    ''' <summary>
    ''' To Check whether the is a local machine user or not.
    ''' </summary>
    ''' <param name="strServerName">Holds the server name</param>
    ''' <param name="strDomainName">Holds the domain name</param>
    ''' <param name="strUserName">Holds the username to check </param>
    ''' <returns>Returns true or false based on the check </returns>
    ''' <remarks></remarks>
    Public Function IslocalMachineuser(ByVal strServerName As String, ByVal strDomainName As String, ByRef strUserName As String) As Boolean
        ' A name counts as a local machine account only when its holder equals the server name. A
        ' holder equal to the domain name, or one that matches neither, gives False.
        Dim UserNameDomainInfo As String

        IslocalMachineuser = False
        Dim UStrName As String = String.Empty
        Dim DStrName As String = String.Empty
        Dim CStrName As String = String.Empty
        UserNameDomainInfo = String.Empty

        Try

            ' All three inputs are uppercased before comparison, so differences in letter case do
            ' not affect the result. strUserName is ByRef but only a copy of it is read.
            UStrName = strUserName
            UStrName = UStrName.ToUpper()

            DStrName = strDomainName
            DStrName = DStrName.ToUpper()

            CStrName = strServerName
            CStrName = CStrName.ToUpper()


            GetGroupHolder(UStrName, UserNameDomainInfo)
            ' The domain is tested first, so when the server and domain names are equal the name
            ' is treated as a domain account.
            If UserNameDomainInfo = DStrName Then
                IslocalMachineuser = False
            ElseIf UserNameDomainInfo = CStrName Then
                IslocalMachineuser = True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number(), Err.Description, "Built-in Reports", "IsLocalMachineUser")
        Finally
            UStrName = Nothing
            DStrName = Nothing
            CStrName = Nothing

        End Try

    End Function
    ''' <summary>
    ''' To check whether the user is nested member of local groups or not 
    ''' </summary>
    ''' <param name="strServerName">Holds the Server Name</param>
    ''' <param name="strDomainName">Holds the Domain Name</param>
    ''' <param name="strGroupLocalGroups">Holds the Local group name</param>
    ''' <param name="strUserName">Holds the Username to Check</param>
    ''' <param name="objDCDetails">Holds the Object with the Domain Details </param>
    ''' <param name="strtraversedpath">Holds the transfer the nested group path</param>
    ''' <returns> True or false defending on the result.</returns>
    ''' <remarks></remarks>
    Private Function CheckNestedGroupsInlocalGroups(ByVal strServerName As String, ByVal strDomainName As String, ByVal strGroupLocalGroups As String, ByVal strUserName As String, _
                                                    ByVal objDCDetails As DomainDCInfo, ByRef strtraversedpath As String) As Boolean
        ' This searches one local group's member groups depth-first. It stops at the first route
        ' found and adds the group names it passes through to strtraversedpath.
        Dim deLocalGroup As System.DirectoryServices.DirectoryEntry
        Dim blnCheckGroupMember, blnIsMember As Object
        Dim blnCheckNestedGroup As Boolean
        Dim strPath As String
        blnCheckNestedGroup = False
        Dim tmppath As String = "WinNT://"
        CheckNestedGroupsInlocalGroups = False
        ' With On Error Resume Next, a failed bind or Invoke skips only its own statement. For
        ' example, an unreachable group leaves blnCheckGroupMember at Nothing, the loop is skipped
        ' and False is returned, and nothing is ever logged or raised here.
        On Error Resume Next
        If mblnStopRequested = False Then

            If IsLocalGroup(strDomainName, strServerName, strGroupLocalGroups) = False Then
                deLocalGroup = New System.DirectoryServices.DirectoryEntry(tmppath & strServerName & "/" & strGroupLocalGroups)
            Else
                deLocalGroup = New System.DirectoryServices.DirectoryEntry(tmppath & strGroupLocalGroups)
            End If

            ' The ADSI "members" call returns a collection of the group's member objects. Each one
            ' is wrapped in a DirectoryEntry below.
            blnCheckGroupMember = deLocalGroup.Invoke("members")

            If blnCheckGroupMember IsNot Nothing Then

                For Each mem As Object In blnCheckGroupMember
                    Dim deMember As System.DirectoryServices.DirectoryEntry = New System.DirectoryServices.DirectoryEntry(mem)
                    ' Only member groups are examined. Direct user membership of the outer group
                    ' was already tested by the caller, and each nested group is tested with
                    ' ismember before the search goes deeper.
                    If deMember.SchemaClassName = "Group" Then

                        Dim tmpgroupname As String = String.Empty
                        tmpgroupname = deMember.Path
                        tmpgroupname = Trim(tmpgroupname.Replace(tmppath, ""))

                        If IsLocalGroup(strDomainName, strServerName, tmpgroupname) Then
                            ' strUserName is reassigned inside the loop, so later iterations and
                            ' recursive calls receive the form without the prefix and with the
                            ' converted slashes.
                            strUserName = Trim(strUserName.Replace(tmppath, ""))

                            strPath = tmppath & strUserName
                            strPath = strPath.Replace("\", "/")
                            ' The user name alone decides between the two tests. Domain accounts
                            ' are tested with IsMember on a WinNT path, and local accounts with
                            ' CheckLocalMemberShip against the nested group name.
                            If IslocalMachineuser(strUserName) = False Then

                                blnIsMember = deMember.Invoke("ismember", New Object() {strPath})

                            Else

                                blnIsMember = CheckLocalMemberShip(strServerName, strUserName, tmpgroupname)
                            End If

                            If blnIsMember = True Then
                                blnCheckNestedGroup = True
                                ' On a direct hit the nested group's name is appended after "->",
                                ' and the search stops at the first route found.
                                strtraversedpath = strtraversedpath & "->" & deMember.Name
                                Exit For
                            Else

                                Dim tmpnewpath As String = String.Empty

                                tmpnewpath = deMember.Path
                                tmpnewpath = Trim(tmpnewpath.Replace(tmppath, ""))

                                If IsLocalGroup(strDomainName, strServerName, tmpgroupname) Then

                                    ' The nested local group is searched again with the same user
                                    ' and the same traversed path. The depth of the walk follows
                                    ' the depth of the group nesting.
                                    If CheckNestedGroupsInlocalGroups(strServerName, strDomainName, tmpnewpath, strUserName, objDCDetails, strtraversedpath) Then
                                        blnCheckNestedGroup = True
                                        Exit For
                                    End If

                                Else
                                    tmpnewpath = tmpnewpath.Replace("/", "\")
                                    strUserName = strUserName.Replace("/", "\")
                                    blnCheckNestedGroup = GetUserMembershipFromDCgroups(objDCDetails, tmpnewpath, strUserName, strtraversedpath)
                                    If blnCheckNestedGroup = True Then
                                        Exit For
                                    End If
                                End If
                            End If

                        Else

                            ' A domain group found inside a local group is converted to backslash
                            ' form for the domain check. The traversed path is saved before the
                            ' group name is appended, so a failed branch leaves no trace. For
                            ' example "->CONTOSO\Sales" is appended and then removed when the user
                            ' is not a member.
                            tmpgroupname = tmpgroupname.Replace("/", "\")
                            strUserName = strUserName.Replace("/", "\")
                            Dim strPrevTraversedPath As String = strtraversedpath
                            strtraversedpath = strtraversedpath & "->" & tmpgroupname
                            blnCheckNestedGroup = GetUserMembershipFromDCgroups(objDCDetails, tmpgroupname, strUserName, strtraversedpath)
                            If blnCheckNestedGroup = True Then
                                Exit For
                            Else
                                strtraversedpath = strPrevTraversedPath
                            End If

                        End If

                    End If

                Next
            End If
        End If
        ' The value is the last one assigned, which is True only when the loop ended on a route
        ' that was found.
        CheckNestedGroupsInlocalGroups = blnCheckNestedGroup
    End Function
    ''' <summary>
    ''' To check the group holder is local or not 
    ''' </summary>
    ''' <param name="strDomainName">Holds the Domain Name</param>
    ''' <param name="strServerName">Holds the server name</param>
    ''' <param name="strGroupName">Holds the Group path information </param>
    ''' <returns>True or false based </returns>
    ''' <remarks></remarks>
    Public Function IsLocalGroup(ByVal strDomainName As String, ByVal strServerName As String, ByRef strGroupName As String) As Boolean
        ' A holder of BUILTIN or of the server name makes a group local, and a holder equal to the
        ' domain name makes it non-local. The domain test comes first, so when the server and
        ' domain share a name the group is treated as a domain group.
        Dim GroupholderinformationnName As String
        Dim tmpDomainName As String = String.Empty
        Dim tmpServerName As String = String.Empty
        Dim tmpGroupName As String = String.Empty
        IsLocalGroup = False
        GroupholderinformationnName = String.Empty

        Try
            ' All names are uppercased before comparison. strGroupName is ByRef but only a copy of
            ' it is read and passed to GetGroupHolder.
            tmpGroupName = strGroupName
            tmpGroupName = tmpGroupName.ToUpper()

            tmpDomainName = strDomainName
            tmpDomainName = tmpDomainName.ToUpper()

            tmpServerName = strServerName
            tmpServerName = tmpServerName.ToUpper()


            ' GetGroupHolder extracts the holder part from the uppercased group name. A holder
            ' that matches none of the three names leaves the result False.
            GetGroupHolder(tmpGroupName, GroupholderinformationnName)
            If GroupholderinformationnName = tmpDomainName Then
                IsLocalGroup = False
            ElseIf GroupholderinformationnName = "BUILTIN" Then
                IsLocalGroup = True
            ElseIf GroupholderinformationnName = tmpServerName Then
                IsLocalGroup = True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number(), Err.Description, "Built-in Reports", "IsLocalGroup")
        Finally
            tmpGroupName = Nothing
            tmpServerName = Nothing
            tmpDomainName = Nothing

        End Try
    End Function

#End Region


End Class
