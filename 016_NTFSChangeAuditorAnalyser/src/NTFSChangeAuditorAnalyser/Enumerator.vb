Imports NTFSSecurityManagementSuiteCommon
Namespace NTFSChangeAuditorAnalyser
''' <summary>
''' Exposes the class under this ProgID, so COM clients can create it late-bound with CreateObject.
''' </summary>
<System.Runtime.InteropServices.ProgId("Enumerator_NET.Enumerator")> _
Public Class Enumerator
    ''' <summary>
    ''' THIS_CLASS is the log source for CollectFolderWithDictionary. MODULE_NAME is the key passed
    ''' to DbName and SingleSQLDbName to pick a database, and the log source for
    ''' CollectUsersAndGroups.
    ''' </summary>
    Const THIS_CLASS As String = "NTFSChangeAuditorAnalyser.Enumerator"
    Const MODULE_NAME As String = "Enumerator"

    ''' <summary>
    ''' Compared in VarTables with the data handler's GStr_Tab once any "Reports-" prefix has been
    ''' removed.
    ''' </summary>
    Private Const ENUMERATION_SHARES As String = "Enumeration-Shares"

    Private connectionManagerObject As Object
    ''' <summary>
    ''' Backing field for PermissionsReportFolderNameWindowHandle.
    ''' </summary>
    Private windowHandle As Integer
    ' Callers hand the auditor's DataHandler (015) or the manager's (019), so it is taken late-bound;
    ' both name the SQL database SingleSQLDbName.
    Private objDataHandler As Object
    ''' <summary>
    ''' Makes up to three passes over varServers. When ABForced is set, each server's rows and its
    ''' status row for the current CollectionKey are deleted. Every server that then has no status
    ''' row is queued. Each queued server is enumerated through ARKInfo and its share rows are
    ''' stamped with its domain. Returns False if a recordset fails to open or an exception is
    ''' caught, otherwise True.
    ''' </summary>
    Public Function CollectFolderWithDictionary(ByRef varServers As List(Of DomainUserNameandPasswordInfo), ByVal ABForced As Boolean) As Boolean
        Dim index As Short
        Dim objARK_a As Object, rsSQLConnct_a As Object, objConnection_a As Object, rsStatus_a As Object, rsErrorInfo_a As Object

        Try
            With objDataHandler
                ' Set first so that the early exit, when no server needs collecting, reports
                ' success.
                CollectFolderWithDictionary = True
                rsSQLConnct_a = Nothing : rsStatus_a = Nothing : rsErrorInfo_a = Nothing : objConnection_a = Nothing
                Dim Str_Server As String, Str_Dsn As String, Str_StatusRecCheck As String
                Str_Server = String.Empty : Str_Dsn = String.Empty : Str_StatusRecCheck = String.Empty
                Dim ArrServerNames_a() As String = Nothing
                ' -1 means nothing is queued yet. Each queued server raises it before the ReDim
                ' Preserve, so after two servers it is 1 and the array holds two names.
                Dim IntArrNdx As Short = -1
                Dim objDUNPInfo_1 As DomainUserNameandPasswordInfo
                Dim Str_ServerNm_1 As String
                Dim objDUNPInfo_2 As DomainUserNameandPasswordInfo
                Dim Str_ServerNm_2 As String
                Dim objDUNPInfo_3 As DomainUserNameandPasswordInfo
                Dim Str_ServerNm_3 As String
                If ABForced Then
                    For Each objDUNPInfo_1 In varServers
                        Str_ServerNm_1 = String.Empty
                        Str_ServerNm_1 = objDUNPInfo_1.ServerName
                        ' Stored rows key servers with a leading "\\", so for server FS01 the
                        ' value handed to Quotes is "\\FS01".
                        For i As Short = 0 To UBound(VarTables)
                            ZapSQLTable(VarTables(i), .SingleSQLDbName(MODULE_NAME), "[ServerName]=" & Quotes("\\" & Str_ServerNm_1)) ' Zap all the records, when user forces it
                        Next
                        ' Status rows are keyed by Src and ReportName. Only this collection's
                        ' status for the server is removed, and without it the next pass queues
                        ' the server again.
                        ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblStatus]", .SingleSQLDbName(MODULE_NAME), "Src=" & Quotes("\\" & Str_ServerNm_1) & " And ReportName=" & Quotes(.CollectionKey)) ' Zap status table also for current server
                    Next
                End If

                For Each objDUNPInfo_2 In varServers
                    Str_ServerNm_2 = String.Empty
                    Str_ServerNm_2 = objDUNPInfo_2.ServerName
                    ' A server counts as already collected when a status row exists for its
                    ' "\\"-prefixed name under the current CollectionKey. After a forced zap, no
                    ' server has one.
                    Str_StatusRecCheck = "Select [ReportStatus] from [" & ADConnectionManager.GetSQLTablesName & "Enumerationtblstatus] where [Src] = " & Quotes("\\" & Str_ServerNm_2) & " And [ReportName] = " & Quotes(.CollectionKey)
                    Str_Dsn = .SingleSQLDbName(MODULE_NAME)
                    If Not HasData(Str_StatusRecCheck, Str_Dsn) Then
                        IntArrNdx = IntArrNdx + 1
                        ReDim Preserve ArrServerNames_a(IntArrNdx)
                        ArrServerNames_a(IntArrNdx) = Str_ServerNm_2
                    End If
                Next

                ' Every server already has a status row, so nothing runs and the result stays
                ' True.
                If IntArrNdx = -1 Then Exit Function
                ' The ARKInfo COM component does the enumeration. It takes the interactive flag
                ' and an error log path under GStr_Path.
                objARK_a = CreateObject("NTFSSecSuiteSupport.ARKInfo")
                objARK_a.bstrInteractive = .GStr_Interactive
                objARK_a.ErrorLogFileName = .GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"

                ' "where 1=2" returns no rows, which opens empty recordsets that carry each
                ' table's columns. The shares recordset lands in objConnection_a. Any failure
                ' returns False before enumeration starts.
                If Not GetSQLRecordSet(rsSQLConnct_a, objConnection_a, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & "EnumerationtblShares] where 1=2") Then CollectFolderWithDictionary = False : Exit Function
                If Not GetSQLRecordSet(rsSQLConnct_a, rsStatus_a, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & "EnumerationtblStatus] where 1=2") Then CollectFolderWithDictionary = False : Exit Function
                If Not GetSQLRecordSet(rsSQLConnct_a, rsErrorInfo_a, ADConnectionManager.GetSQLDBName, "Select * from  [" & ADConnectionManager.GetSQLTablesName & "EnumerationtblError] where 1=2") Then CollectFolderWithDictionary = False : Exit Function

                objARK_a.IsMDB = False

                ' The empty shares recordset is what the component receives as rsSQLConnct,
                ' alongside the status and error recordsets.
                objARK_a.rsSQLConnct = objConnection_a
                objARK_a.rsStatus = rsStatus_a
                objARK_a.rsErrorInfo = rsErrorInfo_a

                For Each objDUNPInfo_3 In varServers
                    Str_ServerNm_3 = objDUNPInfo_3.ServerName
                    ' Only servers queued in the second pass are enumerated, in varServers order,
                    ' each with its own credentials.
                    If Array.IndexOf(ArrServerNames_a, Str_ServerNm_3) < 0 Then Continue For

                    objARK_a.EnumerateObjectsEx(Str_ServerNm_3, .CollectionKey, .DbName(MODULE_NAME), objDUNPInfo_3.UserName, objDUNPInfo_3.Password)

                    ' Access back ends take the domain update through DbName. Otherwise it goes
                    ' through SingleSQLDbName, the same store the status checks used.
                    UpdateSharesWithDomainInfo(Str_ServerNm_3, .CollectionKey, _
                                                           IIf(ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, .DbName(MODULE_NAME), .SingleSQLDbName(MODULE_NAME)), _
                                                           objDUNPInfo_3.DomainName, "Enumeration")
                Next

                objARK_a = Nothing

                ' The report status is read for the first queued server only. The interactive
                ' argument is True when GStr_Interactive is "Y", and Str_Server is still the empty
                ' string set at the start.
                GetReportStatusWithTableName("\\" & ArrServerNames_a(0), .CollectionKey, Str_Dsn, objDataHandler.GStr_Interactive = "Y", ADConnectionManager.GetSQLTablesName & "EnumerationtblError", ADConnectionManager.GetSQLTablesName & "EnumerationtblStatus", Str_Server)
                ArrServerNames_a = Nothing
            End With
        Catch ex As Exception
            ' Logs the number and description from the Err object, and the caller sees False.
            WriteToLog(Err.Number, Err.Description, THIS_CLASS, "CollectFolderWithDictionary")
            CollectFolderWithDictionary = False
        End Try
    End Function
    ''' <summary>
    ''' Maps the current tab to the one table zapped per server. For example,
    ''' "Reports-Enumeration-Shares" becomes "Enumeration-Shares", which picks the shares table. SQL
    ''' Server gets the prefixed bracketed name and other back ends the bare name. Any other tab
    ''' leaves the result Nothing.
    ''' </summary>
    Private ReadOnly Property VarTables() As String()
        Get
            Dim Arr_TableNames() As String = Nothing
            With objDataHandler
                Select Case Replace(.GStr_Tab, "Reports-", String.Empty)
                    Case "Enumeration-UserGroups"
                        ReDim Arr_TableNames(0)
                        If ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.SQLServer Then
                            Arr_TableNames(0) = "[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblAllAccounts]"

                        Else
                            Arr_TableNames(0) = "[tblAllAccounts]"

                        End If
                    Case ENUMERATION_SHARES
                        ReDim Arr_TableNames(0)
                        If ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.SQLServer Then
                            Arr_TableNames(0) = "[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblShares]"

                        Else
                            Arr_TableNames(0) = "[tblShares]"

                        End If
                End Select
            End With
            VarTables = Arr_TableNames
        End Get
    End Property

    Public WriteOnly Property ConnectionMGRObject() As Object
        Set(ByVal Value As Object)
            ' Stores the connection manager object as given.
            connectionManagerObject = Value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before any collection, because every method reads DbName, SingleSQLDbName and
    ''' the other settings through objDataHandler.
    ''' </summary>
    Public WriteOnly Property GObj_DataHandler() As Object
        Set(ByVal Value As Object)
            objDataHandler = Value
        End Set
    End Property
    Public Property PermissionsReportFolderNameWindowHandle() As Integer
        Set(ByVal Value As Integer)
            windowHandle = Value
        End Set
        Get
            PermissionsReportFolderNameWindowHandle = windowHandle
        End Get
    End Property

    ''' <summary>
    ''' Lists the users and groups of each named server (the account pickers' Collect): the three
    ''' arrays run side by side, server, logon user and password; empty server entries are skipped.
    ''' </summary>
    Public Sub Collect(ByVal strServerNames() As String, ByVal strUserNames() As String, ByVal strPasswords() As String, ByVal blnAppend As Boolean)
        ' Indexes the three arrays with the same i, so the user and password arrays need at least
        ' as many elements as the server array. Each server name also serves as the domain name
        ' stored in its rows.
        For i As Integer = 0 To UBound(strServerNames)
            If Not String.IsNullOrEmpty(strServerNames(i)) Then CollectUsersAndGroups(strServerNames(i), strServerNames(i), strUserNames(i), strPasswords(i), blnAppend)
        Next
    End Sub

    ''' <summary>
    ''' Writes the users and groups of the server into tblDCAllAccounts of the Enumerator store, one
    ''' row each, keyed by "\\" and the server name as the pickers read them back. Without
    ''' blnAppend the server's earlier rows are removed first.
    ''' </summary>
    Public Sub CollectUsersAndGroups(ByVal strServerName As String, ByVal strDomainName As String, ByVal strUserName As String, ByVal strPassword As String, ByVal blnAppend As Boolean)
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Try
            Dim strServer As String = strServerName.TrimStart("\"c)
            Dim strDb As String = objDataHandler.DbName("Enumerator")
            Dim objServer As System.DirectoryServices.DirectoryEntry
            ' With no user name, the DirectoryEntry binds with the running process's credentials.
            If String.IsNullOrEmpty(strUserName) Then
                objServer = New System.DirectoryServices.DirectoryEntry("WinNT://" & strServer & ",computer")
            Else
                objServer = New System.DirectoryServices.DirectoryEntry("WinNT://" & strServer & ",computer", strUserName, strPassword)
            End If
            ' The connection opens before the delete. On failure the sub simply returns, and
            ' Finally still closes whatever was opened.
            If Not OpenConnection(objConnection, strDb) Then Exit Sub
            If Not blnAppend Then
                Dim objCommand As Object = CreateObject("ADODB.Command")
                objCommand.ActiveConnection = objConnection
                objCommand.CommandText = "DELETE FROM [tblDCAllAccounts] WHERE [ServerName]=?"
                ' ADO type 202 (adVarWChar) with direction 1 (input). The size is the name length
                ' plus 2 for the "\\" prefix, so "FS01" gives 6 for "\\FS01".
                objCommand.Parameters.Append(objCommand.CreateParameter("ServerName", 202, 1, Len(strServer) + 2, "\\" & strServer))
                objCommand.Execute()
            End If
            ' An empty client-side recordset with optimistic locking, used only to append rows.
            If Not OpenRecordSet(objRecordset, "SELECT * FROM [tblDCAllAccounts] WHERE 1=2", objConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient) Then Exit Sub
            ' Using disposes the server entry on exit. Its Children yields every object under the
            ' computer, and only the User and Group schema classes are written.
            Using objServer
                For Each objChild As System.DirectoryServices.DirectoryEntry In objServer.Children
                    If objChild.SchemaClassName = "User" OrElse objChild.SchemaClassName = "Group" Then
                        objRecordset.AddNew()
                        objRecordset("DomainName").Value = strDomainName
                        objRecordset("ServerName").Value = "\\" & strServer
                        ' Account names take the form server\name, for example "FS01\alice".
                        objRecordset("Account Name").Value = strServer & "\" & objChild.Name
                        objRecordset("Account Type").Value = objChild.SchemaClassName
                        objRecordset.Update()
                    End If
                Next
            End Using
        Catch ex As Exception
            ' The error is logged and not rethrown, and rows already written by Update stay in the
            ' table.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectUsersAndGroups")
        Finally
            ' Finally runs on every exit, including the early Exit Sub paths, so both objects are
            ' released.
            CloseRecordset(objRecordset)
            CloseConnection(objConnection)
        End Try
    End Sub

End Class
End Namespace
