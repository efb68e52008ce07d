Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Friend Module ReportHelpers

#Region " Public functions "

    Public Sub SaveAccountsListForScanProfileTaskSchedulerBR(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String, Optional blnHideIdenticalPermissions As Boolean = True)

        Dim intRowIndex As Int16
        Dim objDBConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim blnConnected As Boolean = False
        Dim blnRecordSet As Boolean = False
        Dim strPath As String
        Dim ex As Exception

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                Zap("tblManagerAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))

                objDBConnection = CreateObject("ADODB.Connection")
                blnConnected = OpenConnection(objDBConnection, strDBName)

            Else

                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & strResName & "tblManagerAccountsList]", strDBName, _
                            "[TaskName] = " & Quotes(strTaskName))

                blnConnected = OpenDBConnectionEx(objDBConnection, strDBName)

            End If

            If blnConnected Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    objRecordSet = CreateObject("ADODB.Recordset")

                    ' open a recordset with manager accounts list table
                    blnRecordSet = OpenRecordSet(objRecordSet, "Select * from [tblManagerAccountsList] where 1=2", _
                                        objDBConnection, _
                                        CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)

                Else

                    ' open a recordset with manager accounts list table
                    blnRecordSet = mGlob.OpenRecordsetEx(objDBConnection, objRecordSet, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblManagerAccountsList] where 1=2")

                End If

                If blnRecordSet Then

                    ' insert data into accounts list table

                    For intRowIndex = 0 To objListView.Rows.Count - 1

                        If objListView.Rows(intRowIndex).Cells(0).Value = "Click here to add user or group accounts" Then Continue For

                        objRecordSet.AddNew()

                        If Not ISEmpty(Trim(strTaskName)) Then objRecordSet("TaskName").Value = strTaskName

                        strPath = objListView.Rows(intRowIndex).Tag

                        'remove slash in servername
                        If Not String.IsNullOrEmpty(strPath) Then
                            If strPath.StartsWith("\\") Then

                                strPath = strPath.Remove(0, 2)

                            End If
                        End If

                        If Not String.IsNullOrEmpty(strPath) Then objRecordSet("ServerName").Value = strPath

                        objRecordSet("Account Name").Value = objListView.Rows(intRowIndex).Cells(0).Value

                        objRecordSet("ReportID").Value = strReportID

                        objRecordSet.Update()

                    Next

                    If Not blnHideIdenticalPermissions Then
                        objRecordSet.AddNew()

                        If Not ISEmpty(Trim(strTaskName)) Then objRecordSet("TaskName").Value = strTaskName
                        objRecordSet("Account Name").Value = "Same as parent"
                        objRecordSet("ReportID").Value = strReportID

                        objRecordSet.Update()
                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(objRecordSet)
                    Else
                        CloseRecordsetEx(objRecordSet)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objDBConnection)
                Else
                    CloseDBConnectionEx(objDBConnection)
                End If

            End If

        Catch ex

            ' log error
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "SaveAccountsListForScanProfileGrant")

        Finally

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(objRecordSet)
                CloseConnection(objDBConnection)
            Else
                CloseRecordsetEx(objRecordSet)
                CloseDBConnectionEx(objDBConnection)
            End If

        End Try

    End Sub

    Public Sub SaveManagerAccountsListintoDB(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, _
                        ByVal strHostName As String, ByVal strDBName As String, ByVal strResName As String)

        Dim intRowIndex As Int16
        Dim objDBConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim blnConnected As Boolean = False
        Dim blnRecordSet As Boolean = False

        Try
        ' clean manager accounts table
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            Zap("tblManagerAccountsList", strDBName, "[ReportID] = " & Quotes(strReportID))

            objDBConnection = CreateObject("ADODB.Connection")
            blnConnected = OpenConnection(objDBConnection, strDBName)

        Else

            ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & strResName & "tblManagerAccountsList]", strDBName, _
                        "[ReportID] = " & Quotes(strReportID))

            blnConnected = OpenDBConnectionEx(objDBConnection, strDBName)

        End If

        If blnConnected Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                objRecordSet = CreateObject("ADODB.Recordset")

                ' open a recordset with manager accounts list table
                blnRecordSet = OpenRecordSet(objRecordSet, "Select * from [tblManagerAccountsList] where 1=2", _
                                    objDBConnection, _
                                    CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)

            Else

                ' open a recordset with manager accounts list table
                blnRecordSet = mGlob.OpenRecordsetEx(objDBConnection, objRecordSet, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblManagerAccountsList] where 1=2")

            End If

            If blnRecordSet Then

                ' insert data into accounts list table

                For intRowIndex = 0 To objListView.Items.Count - 1

                    objRecordSet.AddNew()

                    If Not ISEmpty(Trim(strTaskName)) Then objRecordSet("TaskName").Value = strTaskName

                    objRecordSet("ServerName").Value = strHostName

                    objRecordSet("Account Name").Value = objListView.Items(intRowIndex).Text

                    objRecordSet("ReportID").Value = strReportID

                    objRecordSet.Update()

                Next

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objRecordSet)
                Else
                    CloseRecordsetEx(objRecordSet)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objDBConnection)
            Else
                CloseDBConnectionEx(objDBConnection)
            End If

        End If

        Finally
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objRecordSet)
        Else
            CloseRecordsetEx(objRecordSet)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(objDBConnection)
        Else
            CloseDBConnectionEx(objDBConnection)
        End If
        End Try

    End Sub

    Public Sub SaveRevokeManagerAccountsListintoDB(ByRef objListView As ListView, ByVal strTaskName As String, ByVal strReportID As String, _
                        ByVal strHostName As String, ByVal strDBName As String, ByVal strResName As String)

        Dim intRowIndex As Int16
        Dim objDBConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim blnConnected As Boolean = False
        Dim blnRecordSet As Boolean = False

        ' clean manager accounts table
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            Zap("tblRevokeManagerAccountsList", strDBName, "[ReportID] = " & Quotes(strReportID))

            objDBConnection = CreateObject("ADODB.Connection")
            blnConnected = OpenConnection(objDBConnection, strDBName)

        Else

            ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & strResName & "tblRevokeManagerAccountsList]", strDBName, _
                        "[ReportID] = " & Quotes(strReportID))

            blnConnected = OpenDBConnectionEx(objDBConnection, strDBName)

        End If

        If blnConnected Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                objRecordSet = CreateObject("ADODB.Recordset")

                ' open a recordset with manager accounts list table
                blnRecordSet = OpenRecordSet(objRecordSet, "Select * from [tblRevokeManagerAccountsList] where 1=2", _
                                    objDBConnection, _
                                    CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)

            Else

                ' open a recordset with manager accounts list table
                blnRecordSet = mGlob.OpenRecordsetEx(objDBConnection, objRecordSet, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblRevokeManagerAccountsList] where 1=2")

            End If

            If blnRecordSet Then

                ' insert data into accounts list table

                For intRowIndex = 0 To objListView.Items.Count - 1

                    objRecordSet.AddNew()

                    If Not ISEmpty(Trim(strTaskName)) Then objRecordSet("TaskName").Value = strTaskName

                    objRecordSet("ServerName").Value = strHostName

                    objRecordSet("Account Name").Value = objListView.Items(intRowIndex).Text

                    objRecordSet("ReportID").Value = strReportID

                    objRecordSet.Update()

                Next

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objRecordSet)
                Else
                    CloseRecordsetEx(objRecordSet)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objDBConnection)
            Else
                CloseDBConnectionEx(objDBConnection)
            End If

        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objRecordSet)
        Else
            CloseRecordsetEx(objRecordSet)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(objDBConnection)
        Else
            CloseDBConnectionEx(objDBConnection)
        End If

    End Sub

    Public Sub GetManagerScheduledReportUserAndShareListSelectionProperties(ByRef strTaskName As String, ByRef strDBName As String, ByVal strResName As String, _
                        Optional ByRef vScheduledReportCategory As Object = Nothing, Optional ByRef vReportRequiresUsersListSelection As Object = Nothing, _
                        Optional ByRef vReportRequiresSharesListSelection As Object = Nothing)

        Dim objDBConnection As Object = Nothing
        Dim objManagerAnalyzer As Object
        Dim objRecordSet As Object = Nothing
        Dim blnConnected As Boolean = False
        Dim blnRecordSet As Boolean = False
        Dim eScheduledReportCategory As PermissionCategory

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            objDBConnection = CreateObject("ADODB.Connection")
            blnConnected = OpenConnection(objDBConnection, strDBName)

        Else

            blnConnected = OpenDBConnectionEx(objDBConnection, strDBName)

        End If

        If blnConnected Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                objRecordSet = CreateObject("ADODB.Recordset")

                ' open a recordset with report table
                blnRecordSet = OpenRecordSet(objRecordSet, "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format],[File Name],[Report Title] from [tblManagerScheduledReports] where taskname=" & Quotes(strTaskName) & " order by [Report Name]", _
                                objDBConnection, _
                                CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            Else

                ' open a recordset with report table
                blnRecordSet = mGlob.OpenRecordsetEx(objDBConnection, objRecordSet, _
                    "Select [TaskName], [Report Name], [Export], [Export Path], [Export Format] from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblManagerScheduledReports] where taskname=" & Quotes(strTaskName) & " order by [Report Name]")
            End If

            If blnRecordSet Then

                If Not objRecordSet.EOF Then

                    objManagerAnalyzer = New NTFSManagerAnalyser.PermissionAnalyser


                    eScheduledReportCategory = PermissionCategory.PERMISSIONS_UNKNOWN

                    eScheduledReportCategory = (objManagerAnalyzer.GetReportCategoryIDForReport(objRecordSet("Report Name").Value))

                    If Not IsNothing(vScheduledReportCategory) Then
                        vScheduledReportCategory = eScheduledReportCategory
                    End If

                    If eScheduledReportCategory = PermissionCategory.PERMISSIONS_UNKNOWN Then

                        If Not IsNothing(vReportRequiresUsersListSelection) Then vReportRequiresUsersListSelection = False

                        If Not IsNothing(vReportRequiresSharesListSelection) Then vReportRequiresSharesListSelection = False

                    ElseIf eScheduledReportCategory = PermissionCategory.PERMISSIONS_GRANT_PERMISSIONS Or eScheduledReportCategory = PermissionCategory.PERMISSIONS_REVOKE_PERMISSIONS Then

                        If Not IsNothing(vReportRequiresUsersListSelection) Then vReportRequiresUsersListSelection = False

                        If Not IsNothing(vReportRequiresSharesListSelection) Then vReportRequiresSharesListSelection = False

                    End If
                    objManagerAnalyzer = Nothing

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objRecordSet)
                Else
                    CloseRecordsetEx(objRecordSet)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objDBConnection)
            Else
                CloseDBConnectionEx(objDBConnection)
            End If

        End If

        objManagerAnalyzer = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objRecordSet)
        Else
            CloseRecordsetEx(objRecordSet)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(objDBConnection)
        Else
            CloseDBConnectionEx(objDBConnection)
        End If

    End Sub

    Public Sub GetManagerGrantShareFolderListSchedule(ByVal Node As TreeNode, ByRef lstItems As List(Of String))

        ' =============================================================================
        ' Routine Name	: GetManagerGrantShareFolderListSchedule
        ' Description     : This procedure is called to get the shared folder list from database
        ' Inputs          : ByVal Node As TreeNode, ByRef lstItems As List
        ' Outputs         : None
        ' =============================================================================

        Dim objDBConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim blnConnected As Boolean = False
        Dim blnRecordSet As Boolean = False
        Dim ex As Exception

        Try

            ' connect to manager info database
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objDBConnection = CreateObject("ADODB.Connection")
                blnConnected = OpenConnection(objDBConnection, Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB))
            Else
                blnConnected = OpenDBConnectionEx(objDBConnection, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_INFO_DB))
            End If

            If blnConnected Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    ' open a recordset with shared folders list table
                    objRecordSet = CreateObject("ADODB.Recordset")

                    blnRecordSet = OpenRecordSet(objRecordSet, "Select * from [tblManagerSharedFoldersList] where [TaskName]=" & Quotes(Node.Name), objDBConnection, _
                                            CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    blnRecordSet = mGlob.OpenRecordsetEx(objDBConnection, objRecordSet, "Select * from [" & MANAGER_INFO_DB & "tblManagerSharedFoldersList] where [TaskName]=" & Quotes(Node.Name))
                End If

                If blnRecordSet Then

                    If Err.Number = 0 Then

                        ' read folder paths while recordset not at end
                        Do While Not objRecordSet.Eof
                            If IsDBNull(objRecordSet("Folder Path").value) = False Then
                                lstItems.Add(objRecordSet("Folder Path").value.ToString)
                            End If
                            objRecordSet.Movenext()
                        Loop

                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(objRecordSet)
                    Else
                        CloseRecordsetEx(objRecordSet)
                    End If

                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objDBConnection)
                Else
                    CloseDBConnectionEx(objDBConnection)
                End If

            End If

        Catch ex

            ' log error
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerGrantShareFolderListSchedule")

        End Try

    End Sub

#End Region

#Region " Declarations "

#End Region

End Module
End Namespace
