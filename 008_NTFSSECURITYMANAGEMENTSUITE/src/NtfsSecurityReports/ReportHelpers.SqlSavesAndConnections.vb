' Writes report settings for a built-in folder-permission report into SQL Server tables through
' late-bound ADO objects, and supplies the connection and recordset helpers those writes use. Both
' save routines follow the same path: ZapSQLTable with a ReportID condition, OpenDBConnectionEx,
' an empty keyset recordset opened with a WHERE 1=2 query, AddNew/Update for each row, then
' CloseRecordsetEx and CloseDBConnectionEx. The helpers act only when the backend is SQL Server;
' on any other backend opening returns False and closing does nothing. Errors are logged through
' mGlob.WriteToLog rather than rethrown, so callers see False or a save that stops partway.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Writes one BRtblAccountsList row per account listed in the grid, keyed by strReportID, and
    ''' adds a "Same as parent" row when identical permissions are not hidden.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSQLBR(ByRef objListView As DataGridView, _
                                    ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, _
                                    Optional ByVal blnHideIdenticalPermissions As Boolean = True)

        ' Any failing statement stops the save; the error is logged and the recordset and
        ' connection are closed.
        On Error GoTo L1
        Dim i As Int16
        Dim objcn As Object = Nothing
        Dim objrs As Object = Nothing

        ' Receives the row's Tag, so it can be Nothing when a row was added without a server.
        Dim strMappedComputerName As String

        'Clear the tables
        Call ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "BRtblAccountsList]", strDBName, "[ReportID] = " & Quotes(strReportID))

        ' ZapSQLTable has already been given this report's ReportID condition, so it runs before
        ' any connection is opened here.
        If (OpenDBConnectionEx(objcn, strDBName) = True) Then

            ' WHERE 1=2 returns no rows and only gives the recordset the table's columns, so that
            ' AddNew can append rows.
            If (mGlob.OpenRecordsetEx(objcn, objrs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "BRtblAccountsList] where 1=2")) Then

                For i = 0 To objListView.Rows.Count - 1

                    ' Rows whose first cell still holds the prompt text are not accounts and are
                    ' not saved.
                    If (objListView.Rows(i).Cells(0).Value = "Click here to add user or group accounts") Then
                        Continue For
                    End If

                    objrs.AddNew()

                    ' When the task name is blank or only spaces, TaskName is not assigned and
                    ' keeps the column's default.
                    If (Not (ISEmpty(Trim(strTaskName)))) Then
                        'Adding task name
                        objrs("TaskName").Value = strTaskName
                    End If

                    ' The row Tag carries the server name, which may be given in UNC form.
                    strMappedComputerName = String.Empty

                    'Fetching the server name
                    strMappedComputerName = objListView.Rows(i).Tag

                    'modified to remove \\ from a computer name 
                    If Not String.IsNullOrEmpty(strMappedComputerName) Then
                        ' A Tag of "\\FS01" is stored as "FS01"; a name without the leading
                        ' backslashes is stored unchanged.
                        If strMappedComputerName.StartsWith("\\") Then
                            strMappedComputerName = strMappedComputerName.Remove(0, 2)
                        End If
                    End If
                    ' A missing Tag is written as an empty string, so ServerName is never assigned
                    ' Nothing.
                    If IsNothing(strMappedComputerName) Then
                        strMappedComputerName = ""
                    End If
                    objrs("ServerName").Value = strMappedComputerName

                    'Fetching the account name
                    objrs("Account Name").Value = objListView.Rows(i).Cells(0).Value

                    objrs("ReportID").Value = strReportID

                    ' Each row is committed on its own, so an error partway through leaves the
                    ' rows already updated in the table.
                    objrs.Update()
                Next i

                ' The extra row stands for the inherited permissions entry and gets no ServerName.
                If (blnHideIdenticalPermissions = False) Then

                    'TO master permissions tree also 
                    objrs.AddNew()

                    If (Not (ISEmpty(Trim(strTaskName)))) Then
                        'Adding task name
                        objrs("TaskName").Value = strTaskName
                    End If
                    objrs("Account Name").Value = "Same as parent"
                    objrs("ReportID").Value = strReportID

                    objrs.Update()

                End If

                Call CloseRecordsetEx(objrs)

            End If

            ' CloseRecordsetEx and CloseDBConnectionEx take their argument ByRef and set it to
            ' Nothing on the SQL Server backend, which lets the guards under L1 skip objects
            ' already closed.
            Call CloseDBConnectionEx(objcn)

        End If
        objrs = Nothing
        Exit Sub

' Reached from any failing statement; whatever is still open is closed before the Sub ends, and
' nothing is retried.
L1:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SaveAccountsListForScanProfileSQLBR")
        If (Not (objrs Is Nothing)) Then
            Call CloseRecordsetEx(objrs)
        End If
        If (Not (objcn Is Nothing)) Then
            Call CloseDBConnectionEx(objcn)
        End If
        objrs = Nothing
    End Sub

    ''' <summary>
    ''' Replaces the single BRtblFolderPermReportLevelOptions row for strReportID with the given
    ''' options; blnHideIdenticalPermissions is only read here.
    ''' </summary>
    Public Sub SaveFolderPermBuiltinReportLevelOptionsSQL(ByVal strDBFullPath As String, _
                                            ByVal strReportID As String, _
                                           ByRef blnHideIdenticalPermissions As Boolean, _
                                           ByVal strResName As String, _
                                           ByVal blnIncludeMemberShip As Boolean, _
                                           ByVal blnIncludeSID As Boolean, _
                                           ByVal strValidate As String, _
                                           ByVal strSkipCollection As String, _
                                           ByVal ValdSMTpServer As String, _
                                           ByVal ValdMailSubject As String, _
                                           ByVal ValdMailBody As String, _
                                           ByVal ValdFromAddress As String, _
                                           ByVal ValdToaddress As String, _
                                           ByVal blnExcludeInheritance As String, _
                                            ByVal strFilterConditions As String, _
                                            ByVal CustomFields As String, _
                                            ByVal blnIncludeMember As Boolean, _
                                            ByVal blnUnknown As Boolean, _
                                           ByVal blnDisabled As Boolean, _
                                            ByVal blnExpired As Boolean, _
                                             ByVal blnIncludefiles As Boolean)

        On Error GoTo L1

        Dim objcn As Object = Nothing
        Dim objrs As Object = Nothing

        Dim strInher As String

        Dim strHideIdenticalPermissions As String
        Dim strIncludeMembership As String = String.Empty
        Dim strIncludeSID As String = String.Empty
        Dim strIncludeMember As String
        Dim stinchidnnPerms As String


        strInher = String.Empty
        stinchidnnPerms = String.Empty
        strIncludeMember = String.Empty

        ' Nothing is written, and no connection is opened, unless ISEmpty reports that both the
        ' database name and the report ID are filled in.
        If (Not (ISEmpty(strDBFullPath)) And Not (ISEmpty(strReportID))) Then

            Call ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "BRtblFolderPermReportLevelOptions]", strDBFullPath, "[ReportID] = " & Quotes(strReportID))

            If (OpenDBConnectionEx(objcn, strDBFullPath) = True) Then

                If (mGlob.OpenRecordsetEx(objcn, objrs, "SELECT * FROM " & "[" & ADConnectionManager.GetSQLTablesName() & "BRtblFolderPermReportLevelOptions] WHERE 1=2")) Then

                    ' Boolean options are stored as "Y" or "N" text, while Unknown, Disabled and
                    ' Expired below are written as the Boolean values themselves.
                    strHideIdenticalPermissions = IIf(blnHideIdenticalPermissions = True, "Y", "N")
                    strIncludeMembership = IIf(blnIncludeMemberShip = True, "Y", "N")
                    strIncludeSID = IIf(blnIncludeSID = True, "Y", "N")
                    strInher = IIf(blnExcludeInheritance = True, "Y", "N")
                    ' blnIncludeMember feeds the "Include Member" column and blnIncludefiles feeds
                    ' "Include Files", despite the variable names used in between.
                    stinchidnnPerms = IIf(blnIncludeMember = True, "Y", "N")
                    strIncludeMember = IIf(blnIncludefiles = True, "Y", "N")

                    objrs.AddNew()

                    objrs("ReportID").Value = strReportID
                    objrs("Hide Identical Permissions").Value = strHideIdenticalPermissions
                    objrs("Include Membership").Value = strIncludeMembership
                    objrs("Include SID").Value = strIncludeSID
                    objrs("CanValidate").Value = strValidate
                    objrs("SkipCollection").Value = strSkipCollection
                    objrs("ExcludeInheritance") = strInher
                    objrs("FilterConditions") = strFilterConditions
                    objrs("CustomFields") = CustomFields
                    objrs("Include Member") = stinchidnnPerms
                    objrs("Unknown") = blnUnknown
                    objrs("Disabled") = blnDisabled
                    objrs("Expired") = blnExpired

                    objrs("Include Files") = strIncludeMember
                    ' The mail columns are filled only when an SMTP server is given; otherwise
                    ' they keep their defaults.
                    If ValdSMTpServer <> "" Then
                        objrs("ValdSMTPServer") = ValdSMTpServer
                        objrs("ValdMailBody") = ValdMailBody
                        objrs("ValdMailSubject") = ValdMailSubject
                        objrs("ValdFromAddress") = ValdFromAddress
                        objrs("ValdToAddress") = ValdToaddress
                    End If
                    objrs.Update()

                    Call CloseRecordsetEx(objrs)
                End If
                Call CloseDBConnectionEx(objcn)
            End If
        End If

' Shared cleanup for both paths: after a normal save the closers have already set both variables
' to Nothing, so only an error leaves something here to close.
L0:
        If (Not (objrs Is Nothing)) Then
            Call CloseRecordsetEx(objrs)
        End If
        If (Not (objcn Is Nothing)) Then
            Call CloseDBConnectionEx(objcn)
        End If
        Exit Sub

L1:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SaveFolderPermBuiltinReportLevelOptionsSQL")
        ' Control returns to L0 so the connection is still closed after a logged error.
        Resume L0

    End Sub

    ''' <summary>
    ''' Returns True only when a SQL Server connection opened; on every other path objCnSrc is left
    ''' Nothing or holding an unopened connection, and the result is False.
    ''' </summary>
    Public Function OpenDBConnectionEx(ByRef objCnSrc As Object, ByVal strDestDBId As String) As Boolean

        Dim strMethodName As String = String.Empty
        Dim strDBId As String = String.Empty
        Dim strErrDesp As String
        Dim strProvider As String = String.Empty
        Dim intErrNumber As Integer
        OpenDBConnectionEx = False

        ' Reset first so that a caller never reuses a connection from an earlier call when this
        ' one fails or the backend is not SQL Server.
        objCnSrc = Nothing

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                objCnSrc = CreateObject("ADODB.Connection")

                '//Open a new connection using the sql server sql database.
                If ADConnectionManager.CurrentAuthMode = 1 Then

                    ' Auth mode 1 signs in with the stored SQL user name and password, and mode 0
                    ' uses Windows integrated security; any other value sets no connection string
                    ' before Open.
                    objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & ADConnectionManager.SQLServerName & _
                            ";Initial Catalog=" & strDestDBId & ";User ID=" & ADConnectionManager.SQLServerUserName & _
                            ";Password=" & ADConnectionManager.SQLServerUserPassword

                ElseIf ADConnectionManager.CurrentAuthMode = 0 Then

                    objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & ADConnectionManager.SQLServerName & _
                           ";Initial Catalog=" & strDestDBId & ";Integrated Security=SSPI"

                End If
                objCnSrc.open()

                OpenDBConnectionEx = True
            End If

        Catch ex0 As Exception
            ' Failures are logged and reported as False rather than thrown, so callers must check
            ' the return value.
            intErrNumber = Err.Number
            strErrDesp = Err.Description
            OpenDBConnectionEx = False
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "OpenDBConnectionEx")
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Closes the connection if it is open and sets the caller's variable to Nothing, on the SQL
    ''' Server backend only.
    ''' </summary>
    Public Sub CloseDBConnectionEx(ByRef objCnSrc As Object)

        On Error GoTo L0

        ' On other backends the variable is left as it is, so callers that test for Nothing will
        ' still see an object.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            'Clear Errors
            Err.Clear()
            If Not objCnSrc Is Nothing Then

                'Clear Errors
                Err.Clear()

                'Close connection if one is open
                If objCnSrc.state = 1 Then
                    ' State 1 is ADO's open state; closing a connection that is already closed
                    ' would raise an error.
                    objCnSrc.Close()
                End If

                'Clear Errors
                Err.Clear()

                'Clear variable
                objCnSrc = Nothing

            End If
        End If
        Exit Sub
L0:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "CloseDBConnectionEx")
        ' Execution continues after the failing statement, so the variable is still set to Nothing
        ' after a logged error.
        Resume Next

    End Sub

    ''' <summary>
    ''' Mirrors CloseDBConnectionEx for a recordset: it closes the recordset only if it is open,
    ''' clears the caller's variable, and logs errors without stopping.
    ''' </summary>
    Public Sub CloseRecordsetEx(ByRef objRsSrc As Object)

        On Error GoTo L0

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            'Clear Errors
            Err.Clear()
            If Not objRsSrc Is Nothing Then

                'Clear Errors
                Err.Clear()

                'Close recordset if one is open
                If objRsSrc.state = 1 Then
                    objRsSrc.Close()
                End If

                'Clear Errors
                Err.Clear()

                'Clear variable
                objRsSrc = Nothing

            End If
        End If
        Exit Sub
L0:
        Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "CloseRecordsetEx")
        Resume Next

    End Sub

#Region "OpenRecordsetEx_WithLocation"

    '/*********************************************************************
    ''* Procedure:  OpenRecordsetExwithLocation()
    ''* Description: This Function opens a recordset using an input query
    ''*                 using open connection
    ''*
    ''*********************************************************************/

    Public Function OpenRecordsetEx_WithLocation(ByRef objCnSrc As Object, _
                                        ByRef objRsSrc As Object, _
                                        ByVal strQuery As String, _
                                        ByVal Location As CursorLocationEnum) As Boolean
        ' Opens strQuery on an existing connection with a keyset cursor and optimistic locking, so
        ' the rows can be edited and added to, and returns whether it opened.
        Dim ex As Exception

        OpenRecordsetEx_WithLocation = False

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                ' The cursor location is applied only to a newly created recordset; one passed in
                ' keeps its current location.
                If objRsSrc Is Nothing Then
                    objRsSrc = CreateObject("ADODB.Recordset")
                    objRsSrc.CursorLocation = Location
                End If

                ' A recordset that is already open is closed first so the same object can be
                ' reopened with the new query.
                If objRsSrc.state = 1 Then
                    objRsSrc.Close()
                End If
                'Clear Errors
                Err.Clear()

                objRsSrc.open(strQuery, objCnSrc, CursorTypes.adOpenKeyset, LockTypes.adLockOptimistic)
                OpenRecordsetEx_WithLocation = True

            End If

        Catch ex
            ' Failures are logged and give False; objRsSrc may then be an unopened recordset the
            ' caller still has to release.
            OpenRecordsetEx_WithLocation = False
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "OpenRecordsetExWithLocation")
            Exit Function
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Opens a connection to the named database and then a recordset for strQuery, returning both
    ''' through the ByRef arguments for the caller to close.
    ''' </summary>
    Public Function GetSQLRecordSet(ByRef objCnSRC As Object, ByRef objSQLRS As Object, ByVal strSQLDatabaseName As String, ByVal strQuery As String) As Boolean


        GetSQLRecordSet = False

        Try
            Dim blnResult As Boolean
            blnResult = OpenDBConnectionEx(objCnSRC, strSQLDatabaseName)
            If blnResult Then
                ' The result of OpenRecordsetEx is not checked, so True means only that the
                ' connection opened.
                Call mGlob.OpenRecordsetEx(objCnSRC, objSQLRS, strQuery)
                GetSQLRecordSet = True
            End If

        Catch ex0 As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSQLRecordSet")
            Exit Function
        End Try

    End Function

End Module
End Namespace
