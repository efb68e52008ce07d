' Reads the folder-level inclusion settings for one folder path and one report or task from the
' tblFolderLevelsBR table, and returns them through ByRef arguments. The backend setting on
' ADConnectionManager chooses the path. MS Access uses the mGlob helpers, while SQL Server uses
' the Ex helpers and builds the table name from a prefix plus the data handler's task name and
' timestamp. Both paths build the same query, read at most the first matching row and close what
' they opened. The ehTrap block then runs cleanup again, whether the code finished normally or
' raised an error.
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class Reports

    Private Sub GetFolderLevelSettings(databasePath As String, reportId As String, ByRef includeUpto As Boolean, ByRef includeOnlyOn As Boolean, ByRef includeAfter As Boolean, ByRef includeLeafNodes As Boolean, ByRef subFolderLevels As Short, ByRef suffixValue As String, ByRef folderPath As Object)
        ' Any runtime error jumps straight to ehTrap, so the outputs keep whatever values were set
        ' before the failure, which are the defaults below if it fails early.
        On Error GoTo ehTrap

        Dim Gobj_Connection As Object = Nothing
        Dim Gobj_Recordset As Object = Nothing
        Dim Gstr_Filter As String = String.Empty

        ' Outputs are reset first, so a missing row or a failed connection leaves False, zero and
        ' an empty suffix. folderPath is only read here and is left untouched.
        includeUpto = False
        includeAfter = False
        includeOnlyOn = False
        includeLeafNodes = False
        subFolderLevels = 0
        suffixValue = String.Empty

        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If mGlob.OpenConnection(Gobj_Connection, databasePath) Then

                ' Search reports are matched on the TaskName column and other reports on ReportID,
                ' and reportId fills whichever column is chosen.
                If IsSearchReport Then
                    Gstr_Filter = "SELECT * FROM " & "[tblFolderLevelsBR]" & " WHERE [Folder Path] = " & _
                                    mGlob.Quotes(folderPath) & " AND [TaskName] = " & mGlob.Quotes(reportId)
                Else
                    Gstr_Filter = "SELECT * FROM " & "[tblFolderLevelsBR]" & " WHERE [Folder Path] = " & _
                                    mGlob.Quotes(folderPath) & " AND [ReportID] = " & mGlob.Quotes(reportId)
                End If

                If mGlob.OpenRecordSet(Gobj_Recordset, Gstr_Filter, Gobj_Connection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseServer) Then
                    ' Only the first matching row is read, and any further rows for the same
                    ' folder and key are ignored. Field values are converted implicitly into the
                    ' ByRef types, for example a Short for subFolderLevels.
                    If Not Gobj_Recordset.EOF Then
                        includeUpto = Gobj_Recordset("Include Upto").Value
                        includeOnlyOn = Gobj_Recordset("Include OnlyOn").Value
                        includeAfter = Gobj_Recordset("Include After").Value
                        includeLeafNodes = Gobj_Recordset("Include LeafNodes").Value
                        subFolderLevels = Gobj_Recordset("Sub-Folder Levels").Value
                        suffixValue = Gobj_Recordset("Suffix Value").Value
                    End If
                    mGlob.CloseRecordset(Gobj_Recordset, True)
                End If
                mGlob.CloseConnection(Gobj_Connection)
            End If
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If OpenDBConnectionEx(Gobj_Connection, databasePath) Then
                If IsSearchReport Then
                    ' With prefix P, task name T and timestamp S, the name becomes
                    ' [PTStblFolderLevelsBR], so each task and run has its own table.
                    Gstr_Filter = "SELECT * FROM " & "[" & ADConnectionManager.GetSQLTablesName() & m_objDataHandler.Gstr_TableTaskName & m_objDataHandler.Gstr_TableTimeStamp & "tblFolderLevelsBR]" & "  WHERE [Folder Path] = " & _
                        mGlob.Quotes(folderPath) & " AND [TaskName] = " & mGlob.Quotes(reportId)
                Else
                    Gstr_Filter = "SELECT * FROM " & "[" & ADConnectionManager.GetSQLTablesName() & m_objDataHandler.Gstr_TableTaskName & m_objDataHandler.Gstr_TableTimeStamp & "tblFolderLevelsBR]" & "  WHERE [Folder Path] = " & _
                        mGlob.Quotes(folderPath) & " AND [ReportID] = " & mGlob.Quotes(reportId)
                End If

                If OpenRecordsetEx(Gobj_Connection, Gobj_Recordset, Gstr_Filter) Then
                    If Not Gobj_Recordset.EOF Then
                        includeUpto = Gobj_Recordset("Include Upto").Value
                        includeOnlyOn = Gobj_Recordset("Include OnlyOn").Value
                        includeAfter = Gobj_Recordset("Include After").Value
                        includeLeafNodes = Gobj_Recordset("Include LeafNodes").Value
                        subFolderLevels = Gobj_Recordset("Sub-Folder Levels").Value
                        suffixValue = Gobj_Recordset("Suffix Value").Value
                    End If
                    CloseRecordsetEx(Gobj_Recordset)
                End If
                CloseDBConnectionEx(Gobj_Connection)
            End If
        End If

' Reached both by falling through after a normal run and by the error jump, so each close here is
' guarded or left to the Ex helper.
ehTrap:
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If Not Gobj_Recordset Is Nothing Then
                ' State is tested as a truth value, so only a non-zero, that is open, ADO object
                ' is closed again.
                If Gobj_Recordset.State Then Gobj_Recordset.Close()
            End If
            If Not Gobj_Connection Is Nothing Then
                If Gobj_Connection.State Then Gobj_Connection.Close()
            End If

            Gobj_Connection = Nothing
            Gobj_Recordset = Nothing
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            CloseRecordsetEx(Gobj_Recordset)
            CloseDBConnectionEx(Gobj_Connection)
        End If
    End Sub

    ''' <summary>
    ''' Zero stands for an unknown category, and the two report families take 1 and 2.
    ''' </summary>
    Private Enum ReportCategory As Integer
        ReportCategory_Unknown = 0
        ReportCategory_DOMAIN_USER_RESOURCE_REPORTS = 1
        ReportCategory_PERMISSIONS_REPORTS = 2
    End Enum

    ''' <summary>
    ''' Zero selects all objects, while 1 and 2 narrow the set to folders or files.
    ''' </summary>
    Public Enum ObjectTypeEnum As Integer
        ObjectTypeAll = 0
        ObjectTypeFolders = 1
        ObjectTypeFiles = 2
    End Enum
End Class
