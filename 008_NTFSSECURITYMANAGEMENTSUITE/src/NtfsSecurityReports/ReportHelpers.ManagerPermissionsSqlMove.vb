' Copies the settings of a permissions-for-manager task from one database to another. The source
' is opened from strtemp and the destination from strtemp2. The same seven settings tables exist
' on both sides, each named with the prefix from ADConnectionManager.GetSQLTablesName(). The
' routine first clears the destination rows it is about to replace, then copies each table in
' turn. It reuses one reader recordset for all the tables and a second recordset for the two
' tables filled through AddNew/Update. Any runtime error is logged and control jumps to a cleanup
' block that closes whatever connections and recordsets are still set.
Imports System.IO
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.Win32
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports System.ServiceProcess

Namespace NtfsSecurityReports
Partial Module ReportHelpers
#Region "Analyze"
    ''' <summary>
    ''' Function to move the settings info of permissions for manager task to SQL tables
    ''' </summary>
    Private Sub MoveSettingsInfoOfPermissionsForManagerTaskSQL(ByRef strParam As String, ByRef strtemp As String, ByRef strtemp2 As String, Optional ByVal TaskName As String = "", Optional ByVal IsSchedule As Boolean = False, Optional ByVal ScheduleID As Boolean = False)
        ' Any failure from here on is logged and goes to CleanUp. No transaction is opened, so
        ' deletes and inserts already run against the destination before the error stay in place.
        On Error GoTo Err_Renamed
        ' cn reads from the source, cn_Temp writes to the destination, rs reads each source table
        ' and rs1 appends rows to the destination. They start as Nothing so that CleanUp can tell
        ' which ones were actually opened.
        Dim cn As Object = Nothing, rs As Object = Nothing, rs1 As Object = Nothing, cn_Temp As Object = Nothing
        ' Copying happens only when both connections open. If either fails, the method touches
        ' nothing and falls through to CleanUp.
        If OpenDBConnectionEx(cn, strtemp) Then
            If OpenDBConnectionEx(cn_Temp, strtemp2) Then
                ' Every table name is the shared prefix plus a fixed suffix, wrapped in brackets.
                ' For example, a prefix of "X_" gives [X_InfotblManagerAccountsList]. The same
                ' bracketed name is used for reading from the source and writing to the
                ' destination.
                Dim strSQLTable As String = "[" + ADConnectionManager.GetSQLTablesName() & "InfotblManagerAccountsList]"
                Dim strSQLTableOne As String = "[" + ADConnectionManager.GetSQLTablesName() & "InfotblManagerSharedFoldersList]"
                Dim strSQLTableTwo As String = "[" + ADConnectionManager.GetSQLTablesName() & "InfotblManagerPermissions]"
                Dim strSQLTableThree As String = "[" + ADConnectionManager.GetSQLTablesName() & "InfotblManagerAceTypes]"
                Dim strSQLTableFive As String = "[" + ADConnectionManager.GetSQLTablesName() & "InfotblManagerApplyontoOption]"
                Dim strSQLTableFour As String = "[" + ADConnectionManager.GetSQLTablesName() & "InfotblManagerSelectedApplyRules]"

                Dim strSQLTableSix As String = "[" + ADConnectionManager.GetSQLTablesName() & "InfotblHostsListForObjectEnum]"
                ' These are the seven source queries, one per table. Their WHERE clause depends on
                ' strParam below.
                Dim strexist As String, strexist2 As String, strexist3 As String, strexist4 As String, strexist5 As String, strexist6 As String, strexist7 As String

                ' In "Temp" mode only the source rows of this TaskName are read, and the
                ' destination tables are emptied completely. For example, with TaskName "Weekly",
                ' all seven destination tables are wiped and then refilled with only the "Weekly"
                ' rows from the source.
                If strParam = "Temp" Then
                    strexist = "Select * from " & strSQLTable & " Where [TaskName] = " & Quotes(TaskName)
                    strexist2 = "Select * from " & strSQLTableOne & " Where [TaskName] = " & Quotes(TaskName)
                    strexist3 = "Select * from " & strSQLTableTwo & " Where [TaskName] = " & Quotes(TaskName)
                    strexist4 = "Select * from " & strSQLTableThree & " Where [TaskName] = " & Quotes(TaskName)
                    strexist5 = "Select * from " & strSQLTableFive & " Where [TaskName] = " & Quotes(TaskName)
                    strexist6 = "Select * from " & strSQLTableFour & " Where [TaskName] = " & Quotes(TaskName)
                    strexist7 = "Select * from " & strSQLTableSix & " Where [TaskName] = " & Quotes(TaskName)

                    ' The deletes must run before any insert in this method. Otherwise a repeated
                    ' call would add a second copy of the same settings next to the old ones.
                    cn_Temp.Execute("Delete from " & strSQLTable, , adExecuteNoRecords)
                    cn_Temp.Execute("Delete from " & strSQLTableOne, , adExecuteNoRecords)
                    cn_Temp.Execute("Delete from " & strSQLTableTwo, , adExecuteNoRecords)
                    cn_Temp.Execute("Delete from " & strSQLTableThree, , adExecuteNoRecords)
                    cn_Temp.Execute("Delete from " & strSQLTableFive, , adExecuteNoRecords)
                    cn_Temp.Execute("Delete from " & strSQLTableFour, , adExecuteNoRecords)
                    cn_Temp.Execute("Delete from " & strSQLTableSix, , adExecuteNoRecords)
                Else
                    ' In every other mode the whole source table is read without a filter.
                    strexist = "Select * from " & strSQLTable
                    strexist2 = "Select * from " & strSQLTableOne
                    strexist3 = "Select * from " & strSQLTableTwo
                    strexist4 = "Select * from " & strSQLTableThree
                    strexist5 = "Select * from " & strSQLTableFive
                    strexist6 = "Select * from " & strSQLTableFour
                    strexist7 = "Select * from " & strSQLTableSix

                    ' Here only the destination rows of this TaskName are removed, so settings
                    ' saved under other task names survive. The incoming rows then replace the old
                    ' copy of this task.
                    cn_Temp.Execute("Delete from " & strSQLTable & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                    cn_Temp.Execute("Delete from " & strSQLTableOne & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                    cn_Temp.Execute("Delete from " & strSQLTableTwo & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                    cn_Temp.Execute("Delete from " & strSQLTableThree & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                    cn_Temp.Execute("Delete from " & strSQLTableFive & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                    cn_Temp.Execute("Delete from " & strSQLTableFour & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                    cn_Temp.Execute("Delete from " & strSQLTableSix & " Where [TaskName] =" & Quotes(TaskName), , adExecuteNoRecords)
                End If

                ' This copies the manager accounts list with one INSERT statement per source row.
                ' The values are built through Quotes rather than passed as parameters.
                If mGlob.OpenRecordsetEx(cn, rs, strexist) Then
                    While Not rs.EOF
                        Dim strServerName As String = String.Empty
                        ' A NULL ServerName is turned into Nothing before it goes to Quotes, so
                        ' DBNull itself is never passed into the string being built.
                        If Not IsDBNull(rs("ServerName").value) Then
                            strServerName = rs("ServerName").value
                        Else
                            strServerName = Nothing
                        End If

                        ' When TaskName is empty the TaskName column is left out of the insert, so
                        ' the destination row gets whatever the column default is. Every table
                        ' below follows this same split.
                        If Not ISEmpty(TaskName) Then
                            cn_Temp.Execute("Insert into " & strSQLTable & "([TaskName],[ReportID],[ServerName],[Account Name]) values(" & Quotes(TaskName) & "," & Quotes(rs("ReportID").value) & "," & Quotes(strServerName) & "," & Quotes(rs("Account Name").value) & ")")
                        Else
                            cn_Temp.Execute("Insert into " & strSQLTable & "([ReportID],[ServerName],[Account Name]) values(" & Quotes(rs("ReportID").value) & "," & Quotes(strServerName) & "," & Quotes(rs("Account Name").value) & ")")
                        End If
                        rs.MoveNext()
                    End While
                    rs.Close()
                End If

                ' This copies the permission entries. The source is read forward-only and
                ' read-only, because rows are only walked once from start to end.
                If OpenRecordSet(rs, strexist3, cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    While Not rs.EOF
                        ' Only the Permissions column is taken from each source row. The TaskName
                        ' value comes from the argument, not from the source row.
                        Dim straccessname As String = String.Empty
                        If Not ISEmpty(TaskName) Then
                            cn_Temp.Execute("Insert into " & strSQLTableTwo & "([TaskName],[Permissions]) values(" & Quotes(TaskName) & "," & Quotes(rs("Permissions").value) & ")")
                        Else
                            cn_Temp.Execute("Insert into " & strSQLTableTwo & "([Permissions]) values(" & Quotes(rs("Permissions").value) & ")")
                        End If
                        rs.MoveNext()
                    End While
                    rs.Close()
                End If

                ' This copies the ACE type names, one INSERT per row, on the same pattern as the
                ' permissions table.
                If OpenRecordSet(rs, strexist4, cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    While Not rs.EOF
                        Dim strAccessType As String = String.Empty

                        If Not ISEmpty(TaskName) Then
                            cn_Temp.Execute("Insert into " & strSQLTableThree & "([TaskName],[Name]) values(" & Quotes(TaskName) & "," & Quotes(rs("Name").value) & ")")
                        Else
                            cn_Temp.Execute("Insert into " & strSQLTableThree & "([Name]) values(" & Quotes(rs("Name").value) & ")")
                        End If
                        rs.MoveNext()
                    End While
                    rs.Close()
                End If

                ' This copies the apply-onto options. For each row, both Name and Mode are carried
                ' over.
                If OpenRecordSet(rs, strexist5, cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    While Not rs.EOF
                        Dim straccessname As String = String.Empty

                        If Not ISEmpty(TaskName) Then
                            cn_Temp.Execute("Insert into " & strSQLTableFive & "([TaskName],[Name],[Mode]) values(" & Quotes(TaskName) & "," & Quotes(rs("Name").value) & "," & Quotes(rs("Mode").value) & ")")
                        Else
                            cn_Temp.Execute("Insert into " & strSQLTableFive & "([Name],[Mode]) values(" & Quotes(rs("Name").value) & "," & Quotes(rs("Mode").value) & ")")
                        End If
                        rs.MoveNext()
                    End While
                    rs.Close()
                End If

                ' rs1 is created explicitly before it is passed to OpenRecordSet. It is the
                ' writable recordset on the destination side.
                rs1 = CreateObject("ADODB.Recordset")
                If OpenRecordSet(rs, strexist6, cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                    ' WHERE 1=2 matches no rows, so the recordset opens empty but still carries
                    ' the table's column layout. AddNew/Update can then append rows without
                    ' reading any existing data. The optimistic lock makes it updatable.
                    If OpenRecordSet(rs1, "SELECT * FROM " & strSQLTableFour & " WHERE 1=2", cn_Temp, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then
                        While Not rs.EOF
                            ' Each source row of the selected apply rules becomes one new
                            ' destination row. Its eight mode and inheritance columns are copied
                            ' field by field. Values are assigned directly, so a NULL in the
                            ' source stays NULL instead of passing through Quotes.
                            rs1.AddNew()
                            If Not ISEmpty(TaskName) Then
                                rs1("TaskName").Value = TaskName
                                rs1("ResetAllAccountMode").Value = rs("ResetAllAccountMode").Value
                                rs1("ResetExistAccountMode").Value = rs("ResetExistAccountMode").Value
                                rs1("ModifyExistAccountMode").Value = rs("ModifyExistAccountMode").Value
                                rs1("RemoveExplicitAccount").Value = rs("RemoveExplicitAccount").Value
                                rs1("IncludeDescendants").Value = rs("IncludeDescendants").Value
                                rs1("AllowInheritance").Value = rs("AllowInheritance").Value
                                rs1("CopyInheritance").Value = rs("CopyInheritance").Value
                                rs1("RemoveInheritance").Value = rs("RemoveInheritance").Value
                                ' Update is called on every pass so each appended row is written
                                ' before the reader moves on.
                                rs1.Update()
                            Else
                                rs1("ResetAllAccountMode").Value = rs("ResetAllAccountMode").Value
                                rs1("ResetExistAccountMode").Value = rs("ResetExistAccountMode").Value
                                rs1("ModifyExistAccountMode").Value = rs("ModifyExistAccountMode").Value
                                rs1("RemoveExplicitAccount").Value = rs("RemoveExplicitAccount").Value
                                rs1("IncludeDescendants").Value = rs("IncludeDescendants").Value
                                rs1("AllowInheritance").Value = rs("AllowInheritance").Value
                                rs1("CopyInheritance").Value = rs("CopyInheritance").Value
                                rs1("RemoveInheritance").Value = rs("RemoveInheritance").Value
                                rs1.Update()
                            End If

                            rs.MoveNext()
                        End While
                        ' The writer is closed only if it opened. The reader rs is closed right
                        ' after, so it can be reused for the next table.
                        CloseRecordset(rs1, True)
                    End If
                    rs.Close()
                End If

                ' This copies the shared folders list through the same empty-recordset technique.
                ' Folder Path, Folder Level, Include subFolders and DomainName keep their source
                ' values, and ReportID is copied as is.
                If mGlob.OpenRecordsetEx(cn, rs, strexist2) Then
                    ' This writer is opened with mGlob.OpenRecordsetEx on the rs1 variable that
                    ' was used for the apply rules. If that open fails, the source recordset is
                    ' still closed below.
                    If mGlob.OpenRecordsetEx(cn_Temp, rs1, "SELECT * FROM " & strSQLTableOne & " WHERE 1=2") Then
                        While Not rs.EOF
                            rs1.AddNew()
                            If Not ISEmpty(TaskName) Then
                                rs1("TaskName").Value = TaskName
                                rs1("ReportID").Value = rs("ReportID").Value
                                rs1("ServerName").Value = rs("ServerName").Value
                                rs1("Folder Path").Value = rs("Folder Path").Value
                                rs1("Folder Level").Value = rs("Folder Level").Value
                                rs1("Include subFolders").Value = rs("Include subFolders").Value
                                rs1("DomainName").Value = rs("DomainName").Value
                                rs1.Update()
                            Else
                                rs1("ReportID").Value = rs("ReportID").Value
                                rs1("ServerName").Value = rs("ServerName").Value
                                rs1("Folder Path").Value = rs("Folder Path").Value
                                rs1("Folder Level").Value = rs("Folder Level").Value
                                rs1("Include subFolders").Value = rs("Include subFolders").Value
                                rs1("DomainName").Value = rs("DomainName").Value
                                rs1.Update()
                            End If

                            rs.MoveNext()
                        End While
                        CloseRecordset(rs1, True)
                    End If
                    rs.Close()
                End If

                ' This copies the host list for object enumeration. The shape of each INSERT
                ' depends on which optional columns are set in the source row.
                If mGlob.OpenRecordsetEx(cn, rs, strexist7) Then
                    While Not rs.EOF
                        If Not ISEmpty(TaskName) Then
                            ' When ProfileName is NULL only host, report and object type are
                            ' written. HostOption is not examined in that case, so a HostOption
                            ' value without a ProfileName is not copied.
                            If IsDBNull(rs("ProfileName").value) Then
                                cn_Temp.Execute("Insert into " & strSQLTableSix & "([TaskName],[Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(TaskName) & "," & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & ")")
                            Else
                                ' With a ProfileName present, HostOption is added only when it is
                                ' not NULL. So one source row produces one of three column lists:
                                ' base only, base plus ProfileName, or base plus HostOption and
                                ' ProfileName.
                                If Not IsDBNull(rs("HostOption").value) Then
                                    ' ToString is applied to every value in this branch before
                                    ' quoting. This turns non-string column values into text for
                                    ' the statement.
                                    cn_Temp.Execute("Insert into " & strSQLTableSix & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(TaskName) & "," & Quotes(rs("Host Name").value.ToString()) & "," & Quotes(rs("Report Name").value.ToString()) & "," & Quotes(rs("Enum Object Type").value.ToString()) & "," & Quotes(rs("HostOption").value.ToString()) & "," & Quotes(rs("ProfileName").value.ToString()) & ")")
                                Else
                                    cn_Temp.Execute("Insert into " & strSQLTableSix & "([TaskName],[Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(TaskName) & "," & Quotes(rs("Host Name").value.ToString()) & "," & Quotes(rs("Report Name").value.ToString()) & "," & Quotes(rs("Enum Object Type").value.ToString()) & "," & Quotes(rs("ProfileName").value.ToString()) & ")")
                                End If
                            End If
                        Else
                            ' These are the same three cases without the TaskName column, used
                            ' when no TaskName was supplied.
                            If IsDBNull(rs("ProfileName").value) Then
                                cn_Temp.Execute("Insert into " & strSQLTableSix & "([Host Name],[Report Name],[Enum Object Type]) values(" & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & ")")
                            Else
                                If Not IsDBNull(rs("HostOption").value) Then
                                    cn_Temp.Execute("Insert into " & strSQLTableSix & "([Host Name],[Report Name],[Enum Object Type],[HostOption],[ProfileName]) values(" & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & "," & Quotes(rs("HostOption").value.ToString()) & "," & Quotes(rs("ProfileName").value) & ")")
                                Else
                                    cn_Temp.Execute("Insert into " & strSQLTableSix & "([Host Name],[Report Name],[Enum Object Type],[ProfileName]) values(" & Quotes(rs("Host Name").value) & "," & Quotes(rs("Report Name").value) & "," & Quotes(rs("Enum Object Type").value) & "," & Quotes(rs("ProfileName").value) & ")")
                                End If
                            End If
                        End If
                        rs.MoveNext()
                    End While
                    ' This reader is closed through CloseRecordsetEx instead of rs.Close, the same
                    ' helper that CleanUp uses.
                    CloseRecordsetEx(rs)
                End If

                ' The destination connection is closed only inside the block where it was opened.
                ' The source connection is closed one level out, after it.
                CloseDBConnectionEx(cn_Temp)
            End If
            CloseDBConnectionEx(cn)
        End If
' Both the normal path and the error path end here. Each object that is not Nothing is passed to
' its close helper, so a recordset left open by a mid-copy error is still released.
CleanUp:
        If Not rs Is Nothing Then CloseRecordsetEx(rs)
        If Not rs1 Is Nothing Then CloseRecordsetEx(rs1)
        If Not cn Is Nothing Then CloseDBConnectionEx(cn)
        If Not cn_Temp Is Nothing Then CloseDBConnectionEx(cn_Temp)
        Exit Sub
' The error number and description are logged under this method's name. Resume CleanUp then clears
' the error and runs the cleanup, so no error reaches the caller.
Err_Renamed:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "MoveSettingsInfoOfPermissionsForManagerTaskSQL")
        Resume CleanUp
    End Sub
#End Region
End Module
End Namespace
