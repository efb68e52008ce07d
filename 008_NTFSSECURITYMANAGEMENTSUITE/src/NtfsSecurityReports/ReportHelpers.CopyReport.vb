Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Writes the summary row of one copy-permissions run into tblViewReport, as AddCopyAccountReport
    ''' does for account copies: Share Path holds "sources -> targets", Account Name the accounts
    ''' listed in the copy list. The rows are kept (TaskName "&lt;Copy Permissions&gt;"), since the
    ''' main window counts them against the evaluation's limit of ten copy operations.
    ''' </summary>
    Public Sub AddCopyPermisssionReport(ByVal Managertask As String, ByVal sourcepathlst As List(Of String), ByVal targetpathlst As List(Of String), ByVal selectedAccountlist As ListView, ByVal Reportname As String, ByVal selectedoptions As List(Of String), ByVal IsErrorFreeStatus As Boolean, ByVal ErrorDescription As List(Of String))
        Dim con As Object = Nothing
        Dim rst As Object = Nothing
        Dim lstAccounts As New List(Of String)
        Dim strstatus As String
        Try
            If selectedAccountlist IsNot Nothing Then
                For Each objItem As ListViewItem In selectedAccountlist.Items
                    lstAccounts.Add(objItem.Text)
                Next
            End If
            If IsErrorFreeStatus Then
                strstatus = "Task Completed Successfully. " & String.Join("", ErrorDescription)
            Else
                strstatus = "Task completed with the following errors." & vbCrLf & "Errors: " & String.Join("", ErrorDescription)
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                con = CreateObject("ADODB.Connection")
                If Not OpenConnection(con, GObj_DataHandler.DbName("ViewReport")) Then Exit Sub
                rst = CreateObject("ADODB.Recordset")
                If Not OpenRecordSet(rst, "Select * from [tblViewReport] where 1=2", con, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then Exit Sub
            Else
                If Not OpenDBConnectionEx(con, GObj_DataHandler.SingleSQLDbName("ViewReport")) Then Exit Sub
                If Not mGlob.OpenRecordsetEx(con, rst, "Select * from [" & GObj_DataHandler.GetTableResName("ViewReport") & "tblViewReport] where 1=2") Then Exit Sub
            End If
            rst.AddNew()
            rst("TaskName") = Managertask
            rst("Share Path") = String.Join(", ", sourcepathlst) & " -> " & String.Join(", ", targetpathlst)
            rst("Account Name") = String.Join(", ", lstAccounts)
            rst("Action Performed") = String.Join(" ", selectedoptions)
            rst("Date") = String.Format(CType(Date.Now, String))
            rst("Task Status") = strstatus
            rst.Update()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "AddCopyPermisssionReport")
        Finally
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(rst, True) : CloseConnection(con)
            Else
                CloseRecordsetEx(rst) : CloseDBConnectionEx(con)
            End If
        End Try
    End Sub

End Module
End Namespace
