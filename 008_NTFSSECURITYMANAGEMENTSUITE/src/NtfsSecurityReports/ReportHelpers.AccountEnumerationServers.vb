' These routines read and write domain-server and account-enumeration data through late-bound ADO
' objects. Every step branches on ADConnectionManager.BackEndDatabase: the Access path uses
' OpenConnection/OpenRecordSet with CloseRecordset/CloseConnection. The SQL Server path uses
' OpenDBConnectionEx/OpenRecordsetEx with CloseRecordsetEx/CloseDBConnectionEx, and its table
' names carry the GetSQLTablesName prefix. Each open must be paired with the close from the same
' branch, and each routine opens and closes its own connection. In Catch blocks, CloseAdoObject
' releases whatever was opened.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Fills the combo box with the host names of servers whose Server Type is member in one
    ''' domain. Names already listed are skipped, so calling it repeatedly or for several domains
    ''' never duplicates an entry. Errors are swallowed without logging, so the caller only sees
    ''' fewer or no items.
    ''' </summary>
    Public Sub AddNodesComboOnlyWorkStations(ByRef cboReference As ComboBox, ByRef ANodeDomain As String, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim cn As Object = New Object
        Dim rs As Object = Nothing
        Dim iImgIndex As Short
        Dim str_DomainName As String = String.Empty
        Dim bFlag As Boolean = False
        Dim bState As Boolean = False
        Try
            ' The domain comes from ANodeDomain only when ABWithRoot is True and ANodeDomain is
            ' set. For example, ABWithRoot=False with ANodeDomain="X" uses AStr_DomainName
            ' instead, and that defaults to an empty string.
            If ABWithRoot And Not ANodeDomain Is Nothing Then
                str_DomainName = ANodeDomain
            Else
                str_DomainName = AStr_DomainName
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cn = CreateObject("ADODB.Connection")
                rs = CreateObject("ADODB.Recordset")
                bFlag = OpenConnection(cn, CurrentPath("NTFSSAMain.lst", True))
            Else
                bFlag = OpenDBConnectionEx(cn, ADConnectionManager.GetSQLDBName())
            End If

            If bFlag Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Single quotes are doubled so the name stays inside the SQL literal; ab'c
                    ' becomes ab''c.
                    bState = OpenRecordSet(rs, "Select * from tblADServers where [Domain Name]='" & Replace(str_DomainName, "'", "''") & "' and [Server Type]='Member'", cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                Else
                    bState = mGlob.OpenRecordsetEx(cn, rs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblADServers] where [Domain Name]='" & Replace(str_DomainName, "'", "''") & "' and [Server Type]='member'")
                End If

                If bState Then
                    iImgIndex = 0

                    If ABWithRoot And Not ANodeDomain Is Nothing Then

                        If Not rs.EOF Then
                            Do While Not rs.EOF
                                ' The Contains check keeps the list free of duplicates. A
                                ' forward-only recordset has to be walked with MoveNext until EOF.
                                If Not cboReference.Items.Contains(rs("Host Name").value) Then cboReference.Items.Add(rs("Host Name").value)
                                rs.MoveNext()

                            Loop
                        End If
                    Else

                        If Not rs.EOF Then
                            Do While Not rs.EOF
                                If Not (cboReference.Items.Contains(rs("Host Name").value)) Then cboReference.Items.Add(rs("Host Name").value)
                                rs.MoveNext()
                            Loop
                        End If
                    End If
                End If

                ' The recordset is closed only inside the bFlag block, because that is the only
                ' path where a query was attempted.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rs, True)
                Else
                    CloseRecordsetEx(rs)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(cn)
            Else
                CloseDBConnectionEx(cn)
            End If
        Catch ex As Exception
            CloseAdoObject(rs)
            CloseAdoObject(cn)
            ' CloseAdoObject receives its argument ByVal, so the local variables have to be
            ' cleared here rather than inside it.
            If Not cn Is Nothing Then cn = Nothing
            If Not rs Is Nothing Then rs = Nothing

        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Replaces the saved DC and workstation selection for a task. Rows with the same TaskName are
    ''' deleted first, before the connection opens, and then exactly one new row is inserted.
    ''' strResName selects the SQL Server table and strDBName the database. If the backend is
    ''' neither Access nor SQL Server, bFlag stays False and nothing is written.
    ''' </summary>
    Public Sub SaveSelectedServerForAccountEnumeration(ByRef strTaskName As String, ByRef strDBName As String, ByVal strResName As String, ByVal strDCServerName As String, ByVal strDCDomainName As String, ByVal DCOptionSlected As Integer, ByVal strWkServerName As String, ByVal strWkDomainName As String)
        Dim bFlag As Boolean = False
        Dim Cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim bState As Boolean = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Cn = CreateObject("ADODB.Connection")
                DeleteTableRows("tblAccountEnumerationInfo", strDBName, "[TaskName] = " & Quotes(strTaskName))
                bFlag = OpenConnection(Cn, strDBName)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & strResName & "tblAccountEnumerationInfo]", strDBName, "[TaskName] = " & Quotes(strTaskName))
                bFlag = OpenDBConnectionEx(Cn, strDBName)
            End If
            If bFlag = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rs = CreateObject("ADODB.Recordset")
                    ' The condition 1=2 returns no rows but still yields a recordset with the
                    ' table's columns. The optimistic lock makes it updatable, which AddNew needs.
                    bState = OpenRecordSet(rs, "Select * from [tblAccountEnumerationInfo] where 1=2", Cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    bState = mGlob.OpenRecordsetEx(Cn, rs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResName & "tblAccountEnumerationInfo] where 1=2")
                End If
                If bState Then
                    ' AddNew followed by Update writes the single row with all six fields.
                    ' DCOption is stored as the integer passed in.
                    rs.AddNew()
                    rs("TaskName").Value = strTaskName
                    rs("DCServerName").Value = strDCServerName
                    rs("DCDomainName").Value = strDCDomainName
                    rs("DCOption").Value = DCOptionSlected
                    rs("WkServerName").Value = strWkServerName
                    rs("WkDomainName").Value = strWkDomainName
                    rs.Update()
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rs, True)
                    Else
                        CloseRecordsetEx(rs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    CloseConnection(Cn)
                Else
                    CloseDBConnectionEx(Cn)

                End If
            End If
        Catch ex As Exception
            ' The Err object reflects the caught exception, so its number and description are what
            ' get logged.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "SaveSelectedServerForAccountEnumeration")
            CloseAdoObject(rs)
            CloseAdoObject(Cn)
        End Try
    End Sub

    ''' <summary>
    ''' Reads every saved row for the task and adds entries to the caller's dictionaries without
    ''' clearing them first, so both dictionaries must already exist. Empty server names are
    ''' skipped, and the first domain seen for a server wins. iDCoptionSelected ends up holding the
    ''' last row's DCOption. For example, rows (DC1,domA,1,,) and (DC1,domB,2,WK1,domA) give DC
    ''' {DC1:domA}, option 2 and WK {WK1:domA}.
    ''' </summary>
    Public Sub GetSavedSearchAccountEnumerationDetails(ByVal strTaskName As String, ByVal strTabName As String, ByRef dctSelectedDC As Dictionary(Of String, String), ByRef iDCoptionSelected As Integer, ByRef dctSelectedWK As Dictionary(Of String, String))
        Dim Cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim bFlag As Boolean = False
        Dim bState As Boolean = False
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Cn = CreateObject("ADODB.Connection")
                ' The database comes from GObj_DataHandler for POWER_SEARCH. On SQL Server the
                ' table prefix also uses its GetTableResName.
                bFlag = OpenConnection(Cn, GObj_DataHandler.DbName(POWER_SEARCH))
            Else
                bFlag = OpenDBConnectionEx(Cn, GObj_DataHandler.SingleSQLDbName(POWER_SEARCH))
            End If

            If bFlag = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rs = CreateObject("ADODB.Recordset")
                    bState = OpenRecordSet(rs, "Select * from [tblAccountEnumerationInfo] where [TaskName]=" & Quotes(strTaskName), Cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    bState = mGlob.OpenRecordsetEx(Cn, rs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & GObj_DataHandler.GetTableResName(POWER_SEARCH) & "tblAccountEnumerationInfo] where [TaskName]=" & Quotes(strTaskName))
                End If
                If bState Then
                    If Err.Number = 0 Then
                        Do While Not rs.Eof
                            ' A NULL column reaches .NET as DBNull, and DBNull converts to an
                            ' empty string, so NULL names count as empty. Because And is not
                            ' short-circuit, both tests are evaluated.
                            If Not String.IsNullOrEmpty(rs("DCServerName").Value.ToString()) And Not dctSelectedDC.ContainsKey(rs("DCServerName").Value.ToString()) Then
                                dctSelectedDC.Add(rs("DCServerName").Value.ToString(), rs("DCDomainName").Value.ToString())
                            End If
                            ' CInt of an empty or non-numeric DCOption throws. The Catch block
                            ' then logs the error and returns, leaving whatever was added so far.
                            iDCoptionSelected = CInt(rs("DCOption").Value.ToString())
                            If Not String.IsNullOrEmpty(rs("WkServerName").Value.ToString()) And Not dctSelectedWK.ContainsKey(rs("WkServerName").Value.ToString()) Then
                                dctSelectedWK.Add(rs("WkServerName").Value.ToString(), rs("WkDomainName").Value.ToString())
                            End If
                            rs.Movenext()
                        Loop
                    End If
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(rs, True)
                    Else
                        CloseRecordsetEx(rs)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(Cn)
                Else
                    CloseDBConnectionEx(Cn)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetSavedSearchSearchAccountDetails")
            CloseAdoObject(rs)
            CloseAdoObject(Cn)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the caller's query and interprets only its first row. No rows gives NotCollected with
    ''' the date text Not Collected. Code C gives Canceled and code D gives Done, each with
    ''' ReportDate. Any other code leaves both ByRef values exactly as passed in. An exception sets
    ''' Error and leaves the date unchanged. The result is also returned.
    ''' </summary>
    Public Function GetReportStatusWithTableName(ByRef strQuery As String, ByVal Astr_DbName As String, ByRef ReportGeneratedDate As String, ByRef ReportStatus As String) As String
        Dim m_Cn As Object = Nothing
        Dim m_rs As Object = Nothing
        Dim DSQuery As String = String.Empty
        Dim iSts As Short = 0
        Dim strErrSource As String = String.Empty
        Dim lErrNumber As Integer
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                m_Cn = CreateObject("ADODB.Connection")
                m_rs = CreateObject("ADODB.Recordset")
                ' For Access, the Jet 4.0 provider is opened directly on the given file instead of
                ' through OpenConnection.
                m_Cn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Astr_DbName)
            Else
                Call OpenDBConnectionEx(m_Cn, Astr_DbName)
            End If
            ' A late-bound State is nonzero when the object is open, so this acts as an is-open
            ' test. The return value of OpenRecordsetEx is ignored for the same reason.
            If m_Cn.State Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    m_rs.Open(strQuery, m_Cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    mGlob.OpenRecordsetEx(m_Cn, m_rs, strQuery)
                End If
                If m_rs.State Then
                    If m_rs.EOF Then
                        ReportStatus = "NotCollected"
                        ReportGeneratedDate = "Not Collected"
                    Else
                        ' The comparison is late-bound against the field value. A NULL status will
                        ' not match either code.
                        If m_rs("ReportStatus").Value = "C" Then
                            ReportStatus = "Canceled"
                            ReportGeneratedDate = m_rs("ReportDate").Value
                        ElseIf m_rs("ReportStatus").Value = "D" Then
                            ReportStatus = "Done"
                            ReportGeneratedDate = m_rs("ReportDate").Value
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            lErrNumber = Err.Number
            strErrSource = Err.Description
            ' Errors with this specific number are not logged, but they still produce the Error
            ' status.
            If Not lErrNumber = -2147467259 Then
                Call WriteToLog(lErrNumber, strErrSource, "modGlob", "GetReportStatusWithTableName")
            End If
            ReportStatus = "Error"
        Finally

            ' Sets the wait cursor, then closes the recordset before its connection, and only when
            ' each is open. This runs on both success and failure.
            Cursor.Current = Cursors.WaitCursor
            If Not (m_rs Is Nothing) Then
                If m_rs.State Then m_rs.Close()
            End If
            If Not (m_Cn Is Nothing) Then
                If m_Cn.State Then m_Cn.Close()
            End If
            m_Cn = Nothing
            m_rs = Nothing
        End Try
        Return ReportStatus
    End Function

    ''' <summary>
    ''' Closes any ADO object whose State is nonzero and ignores Nothing. All errors are swallowed
    ''' so that cleanup inside a Catch block cannot raise a second exception.
    ''' </summary>
    Private Sub CloseAdoObject(ByVal obj As Object)
        Try
            If Not obj Is Nothing Then
                If obj.State Then obj.Close()
            End If
        Catch
        End Try
    End Sub
End Module
End Namespace
