Imports NTFSSecurityManagementSuiteCommon

Namespace ComputerBrowser
''' <summary>
''' Helpers of the domain scanner that the common library does not hold. Quotes, ISEmpty,
''' LockWindowUpdate, the SQL connection helpers and the tree key filter are mGlob's.
''' </summary>
Public Module AppHelpers

    ''' <summary>
    ''' Appends one line "MM-DD-YYYY HH:MM:SS   module-procedure&lt;tab&gt;number&lt;tab&gt;message" to
    ''' the given log file, the layout mGlob.WriteToLog uses. Nothing is written without a file name.
    ''' </summary>
    Public Sub WriteToLogFile(ByVal strLogFileName As String, ByVal lngErrorNumber As Integer, ByVal strErrorMessage As String, ByVal strModuleName As String, ByVal strProcedureName As String, Optional ByVal varAdditionalInfo As Object = Nothing)
        If String.IsNullOrEmpty(strLogFileName) Then Exit Sub
        Try
            Dim strLine As String = Format(Now, "MM-dd-yyyy HH:mm:ss") & Space(3) & strModuleName & "-" & strProcedureName & vbTab & lngErrorNumber & vbTab & strErrorMessage
            If Not IsNothing(varAdditionalInfo) AndAlso Not String.IsNullOrEmpty(CStr(varAdditionalInfo)) Then strLine &= vbTab & CStr(varAdditionalInfo)
            System.IO.File.AppendAllText(strLogFileName, strLine & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Finds the node keyed strKey (tree node Name) anywhere under objContainer, a TreeView or a
    ''' TreeNode; objNode is Nothing when there is none.
    ''' </summary>
    Public Sub GetTreeNode(ByVal strKey As String, ByVal objContainer As Object, ByRef objNode As TreeNode)
        objNode = Nothing
        If objContainer Is Nothing Then Exit Sub
        Dim found() As TreeNode = CType(objContainer.Nodes, TreeNodeCollection).Find(strKey, True)
        If found.Length > 0 Then objNode = found(0)
    End Sub

    ''' <summary>
    ''' Returns False on any failure. On True the caller owns the open connection and passes it to
    ''' CloseOLEDBConnection.
    ''' </summary>
    Public Function OpenOLEDBConnection(ByRef dbConnection As System.Data.OleDb.OleDbConnection, ByVal DataSource As String) As Boolean
        OpenOLEDBConnection = False
        Try
            dbConnection = New System.Data.OleDb.OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & DataSource)
            dbConnection.Open()
            OpenOLEDBConnection = True
        Catch Ex As Exception
            OpenOLEDBConnection = False
        End Try
    End Function

    Public Sub CloseOLEDBConnection(ByRef dbConnection As System.Data.OleDb.OleDbConnection)
        Try
            If dbConnection IsNot Nothing Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows a balloon with a title and icon over the control, as the profile dialogs use for
    ''' input they refuse.
    ''' </summary>
    Public Sub ShowBaloonTooltip(ByVal objToolTip As ToolTip, ByVal strText As String, ByVal objControl As Control, ByVal strTitle As String, ByVal objIcon As ToolTipIcon)
        objToolTip.IsBalloon = True
        objToolTip.ToolTipTitle = strTitle
        objToolTip.ToolTipIcon = objIcon
        objToolTip.Show(strText, objControl, objControl.Width \ 2, objControl.Height \ 2, 3000)
    End Sub

    ''' <summary>
    ''' Visits each row of a scan-profile table of the back end in use (Access file strDatabase, or
    ''' the SQL Server table under the SCPR prefix); False when the table cannot be read. With
    ''' blnForDelete the Access rows are opened for onRow to delete.
    ''' </summary>
    Friend Function ReadProfileTable(ByVal strDatabase As String, ByVal strTable As String, ByVal strSqlPrefix As String, ByVal onRow As Action(Of Object), ByVal strErrorLogFileName As String, Optional ByVal blnForDelete As Boolean = False) As Boolean
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnOpen As Boolean
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                blnOpen = mGlob.OpenConnection(objConnection, strDatabase)
                If blnOpen Then blnOpen = mGlob.OpenRecordSet(objRecordset, "SELECT * FROM [" & strTable & "]", objConnection, If(blnForDelete, mGlob.CursorTypeEnum.adOpenDynamic, mGlob.CursorTypeEnum.adOpenForwardOnly), If(blnForDelete, mGlob.LockTypeEnum.adLockOptimistic, mGlob.LockTypeEnum.adLockReadOnly), mGlob.CursorLocationEnum.adUseClient)
            Else
                blnOpen = mGlob.OpenDBConnectionEx(objConnection, strDatabase)
                If blnOpen Then blnOpen = mGlob.OpenRecordsetEx(objConnection, objRecordset, "SELECT * FROM [" & ADConnectionManager.GetSQLTablesName() & strSqlPrefix & strTable & "]")
            End If
            If blnOpen Then
                Do While Not objRecordset.EOF
                    onRow(objRecordset)
                    objRecordset.MoveNext()
                Loop
            End If
        Catch ex As Exception
            blnOpen = False
            WriteToLogFile(strErrorLogFileName, Err.Number, ex.Message, "AppHelpers", "ReadProfileTable")
        Finally
            CloseProfileTable(objRecordset, objConnection)
        End Try
        Return blnOpen
    End Function

    ''' <summary>Closes a recordset and connection opened on the back end in use.</summary>
    Friend Sub CloseProfileTable(ByRef objRecordset As Object, ByRef objConnection As Object)
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            mGlob.CloseRecordset(objRecordset)
            mGlob.CloseConnection(objConnection)
        Else
            mGlob.CloseRecordsetEx(objRecordset)
            mGlob.CloseDBConnectionEx(objConnection)
        End If
    End Sub

    ''' <summary>The names of the saved user/group scan profiles, each once.</summary>
    Public Function GetUserSavedProfileListFromDB(ByVal strDatabase As String, ByRef lstProfiles As List(Of String), ByVal strErrorLogFileName As String) As Boolean
        If lstProfiles Is Nothing Then lstProfiles = New List(Of String)
        Dim lstNames As List(Of String) = lstProfiles
        Return ReadProfileTable(strDatabase, "tblUserSavedProfiles", NTFSSecurityManagementSuiteCommon.mGlob.SCANPROF_USER,
                                Sub(rs)
                                    Dim strName As String = mGlob.Nvl(rs("Profile Name").Value, "")
                                    If Not lstNames.Contains(strName) Then lstNames.Add(strName)
                                End Sub, strErrorLogFileName)
    End Function

    ''' <summary>The profile's accounts: account name to (account type, host name).</summary>
    Public Function GetUserProfileSavedAccounts(ByVal strProfileName As String, ByVal strDatabase As String, ByRef dctAccounts As Dictionary(Of String, List(Of String)), ByVal strErrorLogFileName As String) As Boolean
        If dctAccounts Is Nothing Then dctAccounts = New Dictionary(Of String, List(Of String))
        Dim dctFound As Dictionary(Of String, List(Of String)) = dctAccounts
        Return ReadProfileTable(strDatabase, "tblUserSavedProfileDetails", NTFSSecurityManagementSuiteCommon.mGlob.SCANPROF_USER,
                                Sub(rs)
                                    Dim strAccount As String = mGlob.Nvl(rs("Account Name").Value, "")
                                    If String.Equals(mGlob.Nvl(rs("Profile Name").Value, ""), strProfileName, StringComparison.OrdinalIgnoreCase) AndAlso Not dctFound.ContainsKey(strAccount) Then
                                        dctFound.Add(strAccount, New List(Of String) From {mGlob.Nvl(rs("Account Type").Value, ""), mGlob.Nvl(rs("Host Name").Value, "")})
                                    End If
                                End Sub, strErrorLogFileName)
    End Function

    ''' <summary>The profile's options (account kinds, scan profile) into objInfo.</summary>
    Public Function GetSavedUserProfilesDetails(ByVal strProfileName As String, ByVal strDatabase As String, ByVal objInfo As NTFSSuiteDomainScanner.UserProfileInfo, ByVal strErrorLogFileName As String) As Boolean
        Return ReadProfileTable(strDatabase, "tblUserSavedProfiles", NTFSSecurityManagementSuiteCommon.mGlob.SCANPROF_USER,
                                Sub(rs)
                                    If String.Equals(mGlob.Nvl(rs("Profile Name").Value, ""), strProfileName, StringComparison.OrdinalIgnoreCase) Then
                                        objInfo.ScanProfileMode = CInt(mGlob.Nvl(rs("Profile Type").Value, "0"))
                                        objInfo.SelectedScanProfileName = mGlob.Nvl(rs("Scan Profile Name").Value, "")
                                        objInfo.IsUserAccount = CBool(mGlob.Nvl(rs("Is UserAccount").Value, "True"))
                                        objInfo.IsLocalGroup = CBool(mGlob.Nvl(rs("Is LocalGroup").Value, "True"))
                                        objInfo.IsGlobalGroup = CBool(mGlob.Nvl(rs("Is GlobalGroup").Value, "True"))
                                    End If
                                End Sub, strErrorLogFileName)
    End Function

    ''' <summary>The computer scan-profile names (ScanProfile.GetSavedProfiles) under strAppPath.</summary>
    Public Function GetSavedProfiles(ByRef varProfiles As Object, ByVal strErrorLogFileName As String, ByVal strAppPath As String) As Boolean
        Dim objProfile As New NTFSSuiteDomainScanner.ScanProfile
        Return objProfile.Initialize(strAppPath, strErrorLogFileName, mGlob.VersionNumber) AndAlso objProfile.GetSavedProfiles(varProfiles)
    End Function

    Public Function GetDomainListForScanProfile(ByVal strProfileName As String, ByRef varDomainList As Object, ByRef varEntriesRead As Object, ByVal strAppPath As String, ByVal strErrorLogFileName As String) As Boolean
        Dim objProfile As New NTFSSuiteDomainScanner.ScanProfile
        Return objProfile.Initialize(strAppPath, strErrorLogFileName, mGlob.VersionNumber) AndAlso objProfile.GetProfileDomainList(strProfileName, varDomainList, varEntriesRead)
    End Function

    Public Function GetComputerListForScanProfile(ByVal strProfileName As String, ByVal strDomainName As String, ByRef varComputerList As Object, ByRef varEntriesRead As Object, ByVal strAppPath As String, ByVal strErrorLogFileName As String) As Boolean
        Dim objProfile As New NTFSSuiteDomainScanner.ScanProfile
        Return objProfile.Initialize(strAppPath, strErrorLogFileName, mGlob.VersionNumber) AndAlso objProfile.GetProfileComputerList(strProfileName, strDomainName, varComputerList, varEntriesRead)
    End Function

    ''' <summary>
    ''' Lists the domain node's computers (browser service, through NTFSSecSuiteSupport.ARKInfo into
    ''' tblServers of strDatabase) and shows them under the node in place of its placeholder.
    ''' </summary>
    Public Sub LoadComputersToTree(ByVal strDatabase As String, ByRef objDomainNode As TreeNode, ByVal objDBObject As NTFSSuiteDomainScanner.ScanDatabase, ByVal objTree As TreeView, ByVal strErrorLogFileName As String, ByVal strSqlPrefix As String)
        Dim objARKInfo As Object = Nothing
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnMDB As Boolean = (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess)
        Dim strTable As String = If(blnMDB, "tblServers", ADConnectionManager.GetSQLTablesName() & strSqlPrefix & "tblServers")
        Dim strDomain As String = objDomainNode.Text
        Try
            objARKInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            objARKInfo.ErrorLogFileName = strErrorLogFileName
            objARKInfo.IsMDB = blnMDB
            If Not blnMDB Then
                If Not mGlob.GetSQLRecordSet(objConnection, objRecordset, strDatabase, "Select * from [" & strTable & "] where 1=2") Then Exit Sub
                objARKInfo.rsSQLConnct = objRecordset
            End If
            objARKInfo.GetComputersInDomain(strDomain, strDatabase, 0)
            Dim lstHosts As New List(Of String)
            ReadProfileTable(strDatabase, "tblServers", strSqlPrefix,
                             Sub(rs)
                                 If String.Equals(mGlob.Nvl(rs("Domain Name").Value, ""), strDomain, StringComparison.OrdinalIgnoreCase) Then lstHosts.Add(mGlob.Nvl(rs("Host Name").Value, ""))
                             End Sub, strErrorLogFileName)
            AddComputerNodes(objDomainNode, lstHosts)
        Catch ex As Exception
            WriteToLogFile(strErrorLogFileName, Err.Number, ex.Message, "AppHelpers", "LoadComputersToTree")
        Finally
            If Not blnMDB Then
                mGlob.CloseRecordsetEx(objRecordset)
                mGlob.CloseDBConnectionEx(objConnection)
            End If
            objARKInfo = Nothing
        End Try
    End Sub

    ''' <summary>The domain node's computers from the directory (ADConnectionManager), under the node.</summary>
    Public Sub LoadComputersToTreeForAD(ByRef objDomainNode As TreeNode, ByVal objTree As TreeView, ByVal strErrorLogFileName As String, ByVal strSqlPrefix As String)
        Try
            Dim dctComputers As New Dictionary(Of String, String)
            ADConnectionManager.EnumerateADComputersForDomain(objDomainNode.Text, dctComputers)
            AddComputerNodes(objDomainNode, New List(Of String)(dctComputers.Keys))
        Catch ex As Exception
            WriteToLogFile(strErrorLogFileName, Err.Number, ex.Message, "AppHelpers", "LoadComputersToTreeForAD")
        End Try
    End Sub

    ''' <summary>Replaces the domain node's children (its placeholder) with the computers, keyed in lower case.</summary>
    Private Sub AddComputerNodes(ByVal objDomainNode As TreeNode, ByVal lstHosts As List(Of String))
        objDomainNode.Nodes.Clear()
        For Each strHost As String In lstHosts
            If strHost <> "" AndAlso Not objDomainNode.Nodes.ContainsKey(LCase(strHost)) Then
                objDomainNode.Nodes.Add(LCase(strHost), UCase(strHost), "aunchecked", "aunchecked").Checked = objDomainNode.Checked
            End If
        Next
    End Sub

End Module
End Namespace
