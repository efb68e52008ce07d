Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers


    Public Function GetSelectedAccountsForGrant(ByRef strReportName As String) As List(Of String)
        '--------------------------------------------------------------------------
        ' PURPOSE: Returns the account names saved for the given grant task.
        '--------------------------------------------------------------------------

        Dim bOpenSuccess As Boolean
        Dim lstNameList As List(Of String)
        Dim conThis As Object = Nothing
        Dim rstTasks As Object = Nothing
        bOpenSuccess = False
        Dim bRecordFound As Boolean = False
        lstNameList = New List(Of String)
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conThis = CreateObject("ADODB.Connection")
                bOpenSuccess = OpenConnection(conThis, GObj_DataHandler.DbName([PERMISSION_MANAGER]))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                bOpenSuccess = OpenDBConnectionEx(conThis, mGlob.NTFS_AUDITOR + "-" + My.Computer.Name)
            End If

            If bOpenSuccess = True Then

                ' Open a record set with the account list for the task
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    rstTasks = CreateObject("ADODB.Recordset")
                    bRecordFound = OpenRecordSet(rstTasks, "Select * from [tblGrantAccountsList] where [TaskName] = " + Quotes(strReportName), conThis, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                    bRecordFound = mGlob.OpenRecordsetEx(conThis, rstTasks, "Select * from [PermissionManagertblGrantAccountsList] where [TaskName] = " + Quotes(strReportName))
                End If
                If bRecordFound = True Then
                    Do While Not rstTasks.EOF
                        lstNameList.Add(CStr(rstTasks("Account Name").Value))
                        rstTasks.MoveNext()
                    Loop

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rstTasks, True)
                    Else
                        CloseRecordsetEx(rstTasks)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(conThis)
                Else
                    CloseDBConnectionEx(conThis)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedAccountsForGrant")
        End Try
        Return lstNameList
    End Function

    Public Sub GetSelectedAceListforGrant(ByVal strTaskName As String, ByRef lstItem As String)
        ' Purpose:  This function reads the saved ACE type for the task

        ' Inputs:   strTaskName name of selected task
        ' Outputs:  lstItem receives the saved name
        '--------------------------------------------------------------------------
        ' Revisions:
        '   08/31/2011      Original
        ' --------------------------------------------------------------------------

        Dim bOpenSuccess As Boolean
        Dim conThis As Object = Nothing
        Dim rstTasks As Object = Nothing
        bOpenSuccess = False
        Dim bRecordFound As Boolean = False
        Dim strName As String
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conThis = CreateObject("ADODB.Connection")
                bOpenSuccess = OpenConnection(conThis, GObj_DataHandler.DbName([PERMISSION_MANAGER]))
            Else
                bOpenSuccess = OpenDBConnectionEx(conThis, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If bOpenSuccess = True Then

                ' Open a record set with the task list for the user
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    rstTasks = CreateObject("ADODB.Recordset")
                    bRecordFound = OpenRecordSet(rstTasks, "Select * from [tblGrantSelectedAceTypes] where [TaskName]=" + Quotes(strTaskName), conThis, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else

                    bRecordFound = mGlob.OpenRecordsetEx(conThis, rstTasks, "Select * from [PermissionManagertblGrantSelectedAceTypes] where [TaskName]=" + Quotes(strTaskName))
                End If
                If bRecordFound = True Then
                    If Err.Number = 0 Then
                        Do While Not rstTasks.Eof
                            strName = rstTasks!Name.value.ToString()
                            If Not IsDBNull(strName) Then
                                lstItem = strName
                            End If
                            rstTasks.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rstTasks, True)
                    Else
                        CloseRecordsetEx(rstTasks)
                    End If

                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(conThis)
                Else
                    CloseDBConnectionEx(conThis)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedAceListforGrant")
        End Try
    End Sub

    Public Sub GetSelectedPermissionsforGrant(ByVal strTaskName As String, ByRef lstSelectedAllowPerm As List(Of String))
        ' Purpose:  This function reads the saved permissions
        ' for the task

        ' Inputs:   strTaskName name of selected task
        ' Outputs:  lstSelectedAllowPerm receives the saved permissions
        '--------------------------------------------------------------------------
        ' Revisions:
        '   08/31/2011      Original
        ' --------------------------------------------------------------------------

        Dim bOpenSuccess As Boolean
        Dim conThis As Object = Nothing
        Dim rstTasks As Object = Nothing
        bOpenSuccess = False
        Dim bRecordFound As Boolean = False
        Dim strName As String
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conThis = CreateObject("ADODB.Connection")
                bOpenSuccess = OpenConnection(conThis, GObj_DataHandler.DbName([PERMISSION_MANAGER]))

            Else

                bOpenSuccess = OpenDBConnectionEx(conThis, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If

            If bOpenSuccess = True Then

                ' Open a record set with the task list for the user
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    rstTasks = CreateObject("ADODB.Recordset")
                    bRecordFound = OpenRecordSet(rstTasks, "Select * from [tblGrantSelectedPermissions] where [TaskName]=" + Quotes(strTaskName), conThis, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else

                    bRecordFound = mGlob.OpenRecordsetEx(conThis, rstTasks, "Select * from [PermissionManagertblGrantSelectedPermissions] where  [TaskName]=" + Quotes(strTaskName))
                End If
                If bRecordFound = True Then
                    Do While Not rstTasks.Eof
                        If Not IsDBNull(rstTasks!Name.value.ToString()) Then
                            strName = rstTasks!Name.value.ToString()
                            If Not lstSelectedAllowPerm.Contains(rstTasks!Name.value.ToString()) Then
                                lstSelectedAllowPerm.Add(rstTasks!Name.value.ToString())
                            End If
                        End If
                        rstTasks.Movenext()
                    Loop

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rstTasks, True)
                    Else
                        CloseRecordsetEx(rstTasks)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(conThis)
                Else
                    CloseDBConnectionEx(conThis)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedPermissionsforGrant")
        End Try
    End Sub

    Public Sub GetSelectedApplyontooptionforGrant(ByVal strTaskName As String, ByRef lstItems As String, ByRef mode As Boolean)
        ' Purpose:  This function reads the saved apply onto option
        ' for the task

        ' Inputs:   strTaskName name of selected task
        ' Outputs:  lstItems receives the saved option, mode its mode
        '--------------------------------------------------------------------------
        ' Revisions:
        '   08/31/2011      Original
        ' --------------------------------------------------------------------------

        Dim bOpenSuccess As Boolean
        Dim conThis As Object = Nothing
        Dim rstTasks As Object = Nothing
        bOpenSuccess = False
        Dim bRecordFound As Boolean = False
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conThis = CreateObject("ADODB.Connection")
                bOpenSuccess = OpenConnection(conThis, GObj_DataHandler.DbName([PERMISSION_MANAGER]))
            Else
                bOpenSuccess = OpenDBConnectionEx(conThis, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If bOpenSuccess = True Then

                ' Open a record set with the task list for the user
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    rstTasks = CreateObject("ADODB.Recordset")
                    bRecordFound = OpenRecordSet(rstTasks, "Select * from [tblGrantSelectedApplyontoOption] where [TaskName]=" + Quotes(strTaskName), conThis, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    bRecordFound = mGlob.OpenRecordsetEx(conThis, rstTasks, "Select * from [PermissionManagertblGrantSelectedApplyontoOption] where [TaskName]=" + Quotes(strTaskName))
                End If
                If bRecordFound = True Then
                    If Err.Number = 0 Then
                        Do While Not rstTasks.Eof
                            mode = IIf(rstTasks!Mode.Value = "Y", True, False)
                            lstItems = rstTasks!Name.value.ToString()
                            rstTasks.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rstTasks, True)
                    Else
                        CloseRecordsetEx(rstTasks)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(conThis)
                Else
                    CloseDBConnectionEx(conThis)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedApplyontoOptionforGrant")
        End Try
    End Sub

    Public Sub GetSelectedApplyRules(ByVal strTaskName As String, ByRef ResetAllExplicitAccount As Boolean, ByRef RemoveExplicit As Boolean, ByRef ResetExistAccount As Boolean, ByRef ModifyExistAccount As Boolean, ByRef AllowInheritance As Boolean, ByRef Copyinheritance As Boolean, ByRef RemoveInheritance As Boolean, ByRef IncludeDescendants As Boolean)
        ' Purpose:  This function is used to get the Applyrules for the configured task.
        ' Inputs:   strTaskName is the task name which the user is intended to configure.
        ' Outputs:  boolean value for Applyrules.
        '--------------------------------------------------------------------------
        ' Revisions:
        '   08/31/2011      Original
        ' --------------------------------------------------------------------------

        Dim bOpenSuccess As Boolean
        Dim conThis As Object = Nothing
        Dim rstTasks As Object = Nothing
        bOpenSuccess = False
        Dim bRecordFound As Boolean = False
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conThis = CreateObject("ADODB.Connection")
                bOpenSuccess = OpenConnection(conThis, GObj_DataHandler.DbName([PERMISSION_MANAGER]))
            Else
                bOpenSuccess = OpenDBConnectionEx(conThis, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If bOpenSuccess = True Then

                ' Open a record set with the task list for the user
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    rstTasks = CreateObject("ADODB.Recordset")
                    bRecordFound = OpenRecordSet(rstTasks, "Select * from [tblGrantSelectedApplyRules] where [TaskName]=" + Quotes(strTaskName), conThis, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    bRecordFound = mGlob.OpenRecordsetEx(conThis, rstTasks, "Select * from [PermissionManagertblGrantSelectedApplyRules] where [TaskName]=" + Quotes(strTaskName))
                End If
                If bRecordFound = True Then
                    If Err.Number = 0 Then
                        Do While Not rstTasks.Eof
                            ResetAllExplicitAccount = IIf(rstTasks!ResetAllAccountMode.Value = "Y", True, False)
                            RemoveExplicit = IIf(rstTasks!RemoveExplicitAccount.Value = "Y", True, False)
                            ResetExistAccount = IIf(rstTasks!ResetExistAccountMode.Value = "Y", True, False)
                            ModifyExistAccount = IIf(rstTasks!ModifyExistAccountMode.Value = "Y", True, False)
                            AllowInheritance = IIf(rstTasks!AllowInheritance.Value = "Y", True, False)
                            Copyinheritance = IIf(rstTasks!CopyInheritance.Value = "Y", True, False)
                            RemoveInheritance = IIf(rstTasks!RemoveInheritance.Value = "Y", True, False)
                            IncludeDescendants = IIf(rstTasks!IncludeDescendants.Value = "Y", True, False)
                            rstTasks.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rstTasks, True)
                    Else
                        CloseRecordsetEx(rstTasks)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(conThis)
                Else
                    CloseDBConnectionEx(conThis)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSelectedApplyRules")
        End Try
    End Sub

    Public Sub GetSavedShareFolderListforGrant(ByVal strTaskName As String, ByRef lstItems As List(Of String))
        ' Purpose:  This function reads the saved shared folders for the task

        ' Inputs:   strTaskName name of selected task
        ' Outputs:  lstItems receives the saved folder paths
        '--------------------------------------------------------------------------
        ' Revisions:
        '   08/31/2011      Original
        ' --------------------------------------------------------------------------

        Dim bOpenSuccess As Boolean
        Dim conThis As Object = Nothing
        Dim rstTasks As Object = Nothing
        bOpenSuccess = False
        Dim bRecordFound As Boolean = False
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                conThis = CreateObject("ADODB.Connection")
                bOpenSuccess = OpenConnection(conThis, GObj_DataHandler.DbName([PERMISSION_MANAGER]))
            Else
                bOpenSuccess = OpenDBConnectionEx(conThis, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER))
            End If
            If bOpenSuccess = True Then

                ' Open a record set with the task list for the user
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    rstTasks = CreateObject("ADODB.Recordset")
                    bRecordFound = OpenRecordSet(rstTasks, "Select * from [tblGrantSharedFoldersList] where [TaskName]=" + Quotes(strTaskName), conThis, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    bRecordFound = mGlob.OpenRecordsetEx(conThis, rstTasks, "Select * from [PermissionManagertblGrantSharedFoldersList] where [TaskName]=" + Quotes(strTaskName))
                End If
                If bRecordFound = True Then
                    If Err.Number = 0 Then
                        Do While Not rstTasks.Eof
                            If Not IsDBNull(rstTasks("Folder Path").value) Then
                                lstItems.Add(rstTasks("Folder Path").value.ToString())
                            End If
                            rstTasks.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rstTasks, True)
                    Else
                        CloseRecordsetEx(rstTasks)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(conThis)
                Else
                    CloseDBConnectionEx(conThis)
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedSearchShareFolderList")
        End Try
    End Sub

End Module
End Namespace
