' Reads share and account records from the local SharePermissionManager.dat database into lists of
' ACE_Information. Each routine resolves the file path, opens a late-bound ADODB connection and a
' forward-only recordset, and turns each row into a new entry. It appends that entry to the list
' the caller passed in. Errors are written to the log and not rethrown, so a caller gets whatever
' rows were added before the failure. Recordset and connection are closed both inside the Try and
' again in Finally, so the close helpers must accept objects that are already closed or still
' Nothing.
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon
Imports System.Security
Imports System


Namespace NtfsShareEvaluator
Module SharePermissionDatabase

    ''' <summary>
    ''' Passed to WriteToLog as the source label in every Catch block below.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFS Share Evaluator"

    Public GObj_DataHandler As New NTFSAuditorManager.DataHandler
    Public ActionPerformed As String

#Region "Reading Entries From DB"
''' <summary>
''' Loads rows from tblAccountsList for one server and share path. Rows are appended, so any entries
''' already in lstAceEntires are kept. If the list is Nothing, the first Add throws, and the error
''' is only logged.
''' </summary>
Public Sub ReadAllAccountsFromDB(ByVal serverName As String, ByVal Sharepath As String, ByRef lstAceEntires As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information))
    ' Declared as Object and created with CreateObject, so every ADODB member call below is
    ' late-bound and is resolved only at run time.
    Dim cnCN As Object = Nothing
        Dim rsRes As Object = Nothing
        Dim sPath As String
        Dim sSqly As String = vbNullString


        Try

            ' The path is resolved again on every call, and the connection is opened per call
            ' rather than kept at module level.
            sPath = CurrentPath("SharePermissionManager.dat", True)

            cnCN = CreateObject("ADODB.Connection")

            If OpenConnection(cnCN, sPath) Then
                rsRes = CreateObject("ADODB.Recordset")
                ' The filter values are placed directly into the SQL text through Quotes, with no
                ' parameters.
                sSqly = "SELECT * FROM  [tblAccountsList] Where [Server Name] = " & Quotes(serverName) & "AND [Share Path] = " & Quotes(Sharepath)

                ' A forward-only, client-side cursor is enough here, because each row is read once
                ' in order and never revisited.
                If OpenRecordSet(rsRes, sSqly, cnCN, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient) Then
                    Do While Not rsRes.Eof

                        Dim AcessList As New ACE_Information
                        ' ServerName comes from the argument rather than a column, so every entry
                        ' carries exactly the string the caller passed.
                        AcessList.ServerName = serverName
                        AcessList.DomainName = rsRes("Domain Name").Value
                        AcessList.SharePath = rsRes("Share Path").Value
                        AcessList.ShareName = rsRes("Share Name").Value
                        AcessList.UserName = rsRes("Account Name").Value
                        AcessList.Permission = rsRes("Permissions").Value
                        ' Only the exact text "Allow" gives True. "Deny", an empty value or any
                        ' other text gives False.
                        AcessList.AllowORDeny = IIf(rsRes("Access Type").Value = "Allow", True, False)
                        AcessList.ShareLocalPath = rsRes("Share Local Path").Value
                        AcessList.SID = rsRes("SID").Value
                        lstAceEntires.Add(AcessList)

                        ' Without this step Eof never becomes true, and the loop would add the
                        ' same row forever.
                        rsRes.movenext()

                    Loop


                    'Release Recordset
                    CloseRecordset(rsRes, True)
                End If

                'Close Datebase Connection
                CloseConnection(cnCN)
            End If
            ' Leaving here still runs Finally, so the close helpers are called a second time on
            ' the normal path.
            Exit Sub
        Catch Ex As Exception
            'Update the log file with the error
            WriteToLog(Err.Number, Ex.Message, MODULE_NAME, "ReadAllAccountsFromDB")

        Finally
            CloseRecordset(rsRes, True)
            CloseConnection(cnCN)
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as ReadAllAccountsFromDB, but it reads tblAddedAccountsList, so the entries
    ''' returned here are the accounts stored as added for that share.
    ''' </summary>
    Public Sub GetSelectedAccountsFromDB(ByVal serverName As String, ByVal sharePath As String, ByRef lstaddedAcc As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information))

            Dim cnCN As Object = Nothing
            Dim rsRes As Object = Nothing
            Dim sPath As String
            Dim sSql As String = vbNullString


            Try

                sPath = CurrentPath("SharePermissionManager.dat", True)

                cnCN = CreateObject("ADODB.Connection")

                If OpenConnection(cnCN, sPath) Then
                    rsRes = CreateObject("ADODB.Recordset")
                    sSql = "SELECT * FROM  [tblAddedAccountsList] Where [Server Name] = " & Quotes(serverName) & "AND [Share Path] = " & Quotes(sharePath)

                    If OpenRecordSet(rsRes, sSql, cnCN, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient) Then
                        Do While Not rsRes.Eof

                            Dim AcessList As New ACE_Information
                            AcessList.ServerName = serverName
                            AcessList.DomainName = rsRes("Domain Name").Value
                            AcessList.SharePath = rsRes("Share Path").Value
                            AcessList.ShareName = rsRes("Share Name").Value
                            AcessList.UserName = rsRes("Account Name").Value
                            AcessList.Permission = rsRes("Permissions").Value
                            AcessList.AllowORDeny = IIf(rsRes("Access Type").Value = "Allow", True, False)
                            AcessList.ShareLocalPath = rsRes("Share Local Path").Value
                            ' A NULL SID becomes an empty string, so entries from this table may
                            ' carry SID = "" instead of failing the assignment.
                            If Not IsDBNull(rsRes("SID").Value) Then
                                AcessList.SID = rsRes("SID").Value
                            Else
                                AcessList.SID = ""
                            End If

                            lstaddedAcc.Add(AcessList)

                            rsRes.movenext()

                        Loop

                    'Release Recordset
                    CloseRecordset(rsRes, True)
                    End If

                'Close Datebase Connection
                CloseConnection(cnCN)
            End If
                Exit Sub
            Catch Ex As Exception
                'Update the log file with the error
                WriteToLog(Err.Number, Ex.Message, MODULE_NAME, "GetSelectedAccountsFromDB")

            Finally
                CloseRecordset(rsRes, True)
                CloseConnection(cnCN)
            End Try
        End Sub

    ''' <summary>
    ''' Reads every row of tblSelectedShare with no filter. These entries fill share-level fields
    ''' (maximum users, connect-as user name) rather than account and permission fields.
    ''' </summary>
    Public Sub ReadSpecifiedSharesFromDB(ByRef lstSpecfiedShares As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information), ByRef Action_Performed As String)


        Dim cnCN As Object = Nothing
        Dim rsRes As Object = Nothing
        Dim sPath As String
        Dim sSql As String = vbNullString


        Try

            sPath = CurrentPath("SharePermissionManager.dat", True)

            cnCN = CreateObject("ADODB.Connection")

            If OpenConnection(cnCN, sPath) Then
                rsRes = CreateObject("ADODB.Recordset")
                sSql = "SELECT * FROM  [tblSelectedShare]"

                If OpenRecordSet(rsRes, sSql, cnCN, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient) Then
                    Do While Not rsRes.Eof

                        Dim AcessList As New ACE_Information

                        AcessList.ServerName = rsRes("Server Name").Value
                        AcessList.SharePath = rsRes("Share Path").Value
                        AcessList.ShareName = rsRes("Share Name").Value
                        ' This value is overwritten on each row, so the caller ends up with the
                        ' last row's value. For example, with rows "Add" then "Remove" it returns
                        ' "Remove". If the table is empty, the caller's string is left unchanged.
                        Action_Performed = rsRes("Action Performed").Value
                        AcessList.Maximumusers = rsRes("Maximum Users").Value
                        AcessList.DomainName = rsRes("Domain Name").Value
                        AcessList.ConnectAsUserName = rsRes("User Name").Value

                        ' Permission, AllowORDeny, UserName and SID are not set for these entries.
                        ' They keep whatever values a new ACE_Information starts with.
                        lstSpecfiedShares.Add(AcessList)

                        rsRes.movenext()

                    Loop


                    'Release Recordset
                    CloseRecordset(rsRes, True)
                End If

                'Close Datebase Connection
                CloseConnection(cnCN)
            End If
            Exit Sub
        Catch Ex As Exception
            'Update the log file with the error
            WriteToLog(Err.Number, Ex.Message, MODULE_NAME, "ReadSpecifedSharesFromDB")

        Finally
            ' Runs on success, on error and after the early Exit Sub alike, so nothing opened here
            ' is left open.
            CloseRecordset(rsRes, True)
            CloseConnection(cnCN)
        End Try

    End Sub

    ''' <summary>
    ''' Reads tblDeleteAccountsList for one server and share, which are the accounts recorded for
    ''' removal. Unlike the other account readers, it never sets SID, so that field keeps its
    ''' initial value.
    ''' </summary>
    Public Sub GetRemoveAccountsFromDB(ByVal serverName As String, ByVal sharePath As String, ByRef lstaddedAcc As List(Of NTFSSecurityManagementSuiteCommon.ACE_Information))

        Dim cnCN As Object = Nothing
        Dim rsRes As Object = Nothing
        Dim sPath As String
        Dim sSql As String = vbNullString


        Try

            sPath = CurrentPath("SharePermissionManager.dat", True)

            cnCN = CreateObject("ADODB.Connection")

            If OpenConnection(cnCN, sPath) Then
                rsRes = CreateObject("ADODB.Recordset")
                sSql = "SELECT * FROM  [tblDeleteAccountsList] Where [Server Name] = " & Quotes(serverName) & "AND [Share Path] = " & Quotes(sharePath)

                If OpenRecordSet(rsRes, sSql, cnCN, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient) Then
                    Do While Not rsRes.Eof

                        Dim AcessList As New ACE_Information
                        AcessList.ServerName = serverName
                        AcessList.DomainName = rsRes("Domain Name").Value
                        AcessList.SharePath = rsRes("Share Path").Value
                        AcessList.ShareName = rsRes("Share Name").Value
                        AcessList.UserName = rsRes("Account Name").Value
                        AcessList.Permission = rsRes("Permissions").Value
                        ' Same rule as in the other readers: only the exact text "Allow" sets
                        ' AllowORDeny to True.
                        AcessList.AllowORDeny = IIf(rsRes("Access Type").Value = "Allow", True, False)
                        AcessList.ShareLocalPath = rsRes("Share Local Path").Value

                        lstaddedAcc.Add(AcessList)

                        rsRes.movenext()

                    Loop

                    'Release Recordset
                    CloseRecordset(rsRes, True)
                End If

                'Close Datebase Connection
                CloseConnection(cnCN)
            End If
            ' Exiting here still runs the Finally block below, which repeats the close calls made
            ' just above.
            Exit Sub
        Catch Ex As Exception
            'Update the log file with the error
            WriteToLog(Err.Number, Ex.Message, MODULE_NAME, "SaveAllAccountsIntoDB")

        Finally
            ' Also runs when the Catch block logs an exception, so a recordset left half-read by
            ' an error is still closed before the method returns.
            CloseRecordset(rsRes, True)
            CloseConnection(cnCN)
        End Try
    End Sub

#End Region

End Module
End Namespace
