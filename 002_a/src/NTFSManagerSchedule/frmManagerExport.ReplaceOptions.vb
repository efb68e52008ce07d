' Loads the saved settings of a scheduled "replace permissions" task from the database at ToConn
' into ByRef outputs supplied by the caller. Both loaders follow the same sequence. They open an
' ADODB connection (Jet for an Access backend, OpenDBConnectionEx otherwise), select the rows
' whose TaskName matches, copy each row into the outputs and close. Any error is written to the
' suite's log file and not rethrown. The Finally blocks close whatever is still open and release
' the COM objects.
Imports NTFSSecurityManagementSuiteCommon
Namespace NTFSManagerSchedule
Partial Friend Class frmManagerExport
    Inherits System.Windows.Forms.Form

#Region " Methods "

#Region " Replace Permissions "
    ''' <summary>
    ''' Reads Name and Mode from the task's apply-onto option table into ItemName and BackUpPath. If
    ''' no row matches or the connection does not open, both keep the values the caller passed in.
    ''' </summary>
    Private Sub PrepareApplyontoforReplace(ByVal FromConn As String, ByVal TaskName As String, ByVal ToConn As String, ByRef ItemName As String, ByRef BackUpPath As String, ByVal ApplyTable As String)
        Dim OPConn As Object = Nothing
        Dim OPRecordSet As Object = Nothing
        Try
            ' For Access, ToConn is used as the Jet data source file. For other backends, it is
            ' passed on to OpenDBConnectionEx.
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                OPConn = CreateObject("ADODB.Connection")
                OPConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + ToConn)
            Else
                OpenDBConnectionEx(OPConn, ToConn)
            End If
            Dim IsInitialize As Boolean = False
            ' ADO State is nonzero when the object is open, so it is tested here as a Boolean.
            If OPConn.State Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    OPRecordSet = CreateObject("ADODB.Recordset")
                    ' In ADO, 3 is a client-side cursor, and the Open arguments 0 and 1 request a
                    ' forward-only, read-only recordset.
                    OPRecordSet.CursorLocation = 3
                    OPRecordSet.Open("Select [Name],[Mode] from [tblReplaceApplyontoOption] where [TaskName] = " & Quotes(TaskName), OPConn, 0, 1)
                Else
                    ' The table name is the configured SQL table prefix, then ApplyTable, then the
                    ' base table name, all joined into one name.
                    OpenRecordsetEx_WithLocation(OPConn, OPRecordSet, "Select [Name],[Mode] from [" & ADConnectionManager.GetSQLTablesName() & ApplyTable & "tblReplaceApplyontoOption] where [TaskName] = " & Quotes(TaskName), CursorLocationEnum.adUseClient)
                End If
                If OPRecordSet.State Then
                    Dim IterationCnt As Int16 = -1
                    While Not OPRecordSet.EOF
                        IterationCnt = IterationCnt + 1
                        ' Each row overwrites both outputs, so with several matching rows only the
                        ' last row's values remain.
                        ItemName = OPRecordSet("Name").Value.ToString
                        BackUpPath = OPRecordSet("Mode").Value.ToString
                        OPRecordSet.MoveNext()
                    End While
                    OPRecordSet.Close()
                End If
                OPConn.Close()
            End If
        Catch ex As Exception
            ' Outputs assigned before the failure keep those values.
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareApplyontoforReplace", Nothing)
        Finally
            ' After the explicit Close calls State drops to zero, so these checks only close
            ' objects left open by an exception.
            If OPRecordSet IsNot Nothing AndAlso OPRecordSet.State Then OPRecordSet.Close()
            If OPConn IsNot Nothing AndAlso OPConn.State Then OPConn.Close()
            OPRecordSet = Nothing
            OPConn = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Fills SelectedEntires with one pair per matching row. The key is a one-item list holding the
    ''' share path, and the value is a list of the user name and the old permissions, in that order.
    ''' </summary>
    Private Sub PrepareSelectedEntriesforReplace(ByVal FromConn As String, ByVal TaskName As String, ByVal ToConn As String, ByRef SelectedEntires As Dictionary(Of List(Of String), List(Of String)), ByVal SelectedEntriesTable As String)
        Dim RPConn As Object = Nothing
        Dim RPRecordSet As Object = Nothing
        Try
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                RPConn = CreateObject("ADODB.Connection")
                RPConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + ToConn)
            Else
                OpenDBConnectionEx(RPConn, ToConn)
            End If
            Dim IsInitialize As Boolean = False
            If RPConn.State Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    RPRecordSet = CreateObject("ADODB.Recordset")
                    RPRecordSet.CursorLocation = 3
                    ' Only User Name, Share Path and Old Permissions are read below, which matches
                    ' the columns of the non-Access query.
                    RPRecordSet.Open("Select [TaskName],[User Name],[Share Path],[Old Permissions] from [tblReplaceSelectedEntries] where [TaskName] = " & Quotes(TaskName), RPConn, 0, 1)
                Else
                    OpenRecordsetEx_WithLocation(RPConn, RPRecordSet, "Select [User Name],[Share Path],[Old Permissions] from [" & ADConnectionManager.GetSQLTablesName() & SelectedEntriesTable & "tblReplaceSelectedEntries] where [TaskName] = " & Quotes(TaskName), CursorLocationEnum.adUseClient)
                End If
                If RPRecordSet.State Then
                    Dim IterationCnt As Int16 = -1
                    While Not RPRecordSet.EOF
                        IterationCnt = IterationCnt + 1
                        ' Each row gets new List instances. List keys compare by reference, so
                        ' rows with the same share path never collide in the dictionary, but a
                        ' lookup by an equal-content list finds nothing.
                        Dim ItemsValues As List(Of String) = New List(Of String)
                        Dim SubItemValues As List(Of String) = New List(Of String)
                        ItemsValues.Add(RPRecordSet("Share Path").value)
                        SubItemValues.Add(RPRecordSet("User Name").value)
                        SubItemValues.Add(RPRecordSet("Old Permissions").value)
                        ' A null SelectedEntires throws at this point, and the exception is logged
                        ' in the Catch block.
                        SelectedEntires.Add(ItemsValues, SubItemValues)
                        RPRecordSet.MoveNext()
                    End While
                    RPRecordSet.Close()
                End If
                RPConn.Close()
            End If
        Catch ex As Exception
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareSelectedEntriesforReplace", Nothing)
        Finally
            If RPRecordSet IsNot Nothing AndAlso RPRecordSet.State Then RPRecordSet.Close()
            If RPConn IsNot Nothing AndAlso RPConn.State Then RPConn.Close()
            RPRecordSet = Nothing
            RPConn = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Grant and revoke are coded as 1 and 2, and 0 marks an unset or unrecognised type.
    ''' </summary>
    Public Enum ReplaceType
        PERMISSIONS_UNKNOWN = 0
        PERMISSIONS_GRANT_PERMISSIONS = 1
        PERMISSIONS_REVOKE_PERMISSIONS = 2
    End Enum
#End Region


#End Region
End Class
End Namespace
