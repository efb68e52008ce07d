' Fills a WinForms ComboBox with the host names of servers stored for one domain. The data comes
' from either a local Access store or SQL Server, depending on
' ADConnectionManager.BackEndDatabase. AddNodesOnlyDCForCombo lists 'DC' hosts from the AD servers
' table. GetComputersInDomainComboOnlyWorkStations lists 'Member' hosts from the servers table,
' and first has an ARKInfo COM object fill that table when the domain has no rows.
' FillComboWithComputersOnlyWOrkstations picks a path by ADConnectionManager.EnumerationMode,
' loading AD binding credentials into ADConnectionManager or clearing the domain's AD server rows
' before listing. The shown loops add to the existing items and skip host names already present.
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports NTFSSecurityManagementSuiteCommon
Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Adds the host names of domain controllers recorded for the domain to cboReference. Errors
    ''' are logged rather than raised, and no result is returned. ABWithSelectedPicture and
    ''' AStr_SelPict are accepted but not read here.
    ''' </summary>
    Public Sub AddNodesOnlyDCForCombo(ByRef cboReference As System.Windows.Forms.ComboBox, ByRef ANodeDomain As String, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim LRecSet As Object
        Dim LMainConn As Object
        Dim LBlnExist As Boolean
        Dim LiCounter As Short
        Dim LBlnOpen As Boolean
        Dim LStrDomain As String
        Dim exc As System.Exception
        LRecSet = New Object
        LMainConn = Nothing
        LRecSet = Nothing
        LStrDomain = String.Empty
        LBlnExist = False
        LBlnOpen = False
        Try
            ' The target domain is ANodeDomain only when ABWithRoot is True and ANodeDomain is not
            ' Nothing; otherwise AStr_DomainName is used, which may be its empty default.
            If ABWithRoot = True And Not ANodeDomain Is Nothing Then
                LStrDomain = ANodeDomain
            Else
                LStrDomain = AStr_DomainName
            End If
            ' For Access the ADODB objects are created here and the store path comes from
            ' mGlob.CurrentPath. For SQL Server, OpenDBConnectionEx is given an unset LMainConn
            ' and the opened connection is read back through it.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                LMainConn = CreateObject("ADODB.Connection")
                LRecSet = CreateObject("ADODB.Recordset")
                LBlnExist = OpenConnection(LMainConn, mGlob.CurrentPath("NTFSSAMain.lst", True))
            Else
                LBlnExist = OpenDBConnectionEx(LMainConn, ADConnectionManager.GetSQLDBName)
            End If
            If LBlnExist = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Single quotes in the domain are doubled so that the name stays inside the
                    ' SQL literal, e.g. O'Hara becomes 'O''Hara'.
                    LBlnOpen = OpenRecordSet(LRecSet, "Select * from tblADServers where [Domain Name]='" & Replace(LStrDomain, "'", "''") & "' and [Server Type]='DC'", LMainConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                Else
                    ' The SQL Server table name is the configured table prefix followed by
                    ' MainDBtblADServers, all inside square brackets.
                    LBlnOpen = mGlob.OpenRecordsetEx(LMainConn, LRecSet, "Select * from [" & ADConnectionManager.GetSQLTablesName & "MainDBtblADServers] where [Domain Name]='" & Replace(LStrDomain, "'", "''") & "' and [Server Type]='DC'")
                End If
                If LBlnOpen = True Then
                    LiCounter = 0
                    ' Both branches run the same loop, so the domain choice made earlier is the
                    ' only effect of ABWithRoot and ANodeDomain here.
                    If ABWithRoot = True And Not ANodeDomain Is Nothing Then
                        If LRecSet.EOF = False Then
                            Do While Not LRecSet.EOF
                                ' The Contains check keeps a host from appearing twice when the
                                ' table repeats it or the combo already holds it from an earlier
                                ' fill.
                                If cboReference.Items.Contains(LRecSet("Host Name").value) = False Then
                                    cboReference.Items.Add(LRecSet("Host Name").value)
                                End If
                                LRecSet.MoveNext()
                            Loop
                        End If
                    Else
                        If LRecSet.EOF = False Then
                            Do While LRecSet.EOF = False
                                If cboReference.Items.Contains(LRecSet("Host Name").value) = False Then
                                    cboReference.Items.Add(LRecSet("Host Name").value)
                                End If
                                LRecSet.MoveNext()
                            Loop
                        End If
                    End If
                End If
                ' The recordset is closed only when the connection opened, because it is opened
                ' only inside that branch.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(LRecSet, True)
                Else
                    CloseRecordsetEx(LRecSet)
                End If
            End If
            ' The connection is closed even when opening it reported failure, with the close
            ' helper that matches the back end.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(LMainConn)
            Else
                CloseDBConnectionEx(LMainConn)
            End If
        Catch exc
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "AddNodesOnlyDCForCombo")
            If Not LRecSet Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then CloseRecordset(LRecSet, True) Else CloseRecordsetEx(LRecSet)
            End If
            If Not LMainConn Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then CloseConnection(LMainConn) Else CloseDBConnectionEx(LMainConn)
            End If
            If Not LMainConn Is Nothing Then LMainConn = Nothing
            If Not LRecSet Is Nothing Then LRecSet = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Adds the host names of 'Member' servers for the domain to cboReference and returns True once
    ''' the list is filled. If the domain has no server rows yet, it first fills the servers table
    ''' through the NTFSSecSuiteSupport.ARKInfo COM component.
    ''' </summary>
    Public Function GetComputersInDomainComboOnlyWorkStations(ByRef cboReference As System.Windows.Forms.ComboBox, ByRef ANodeDomain As String, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
        ' Any runtime error jumps to the handler at the end, which logs it and resumes at the
        ' cleanup label, leaving the result False.
        On Error GoTo Err_GetComputersInDomain_OnlyWorkStations
        Dim LBlnExist As Boolean
        Dim LBlnOpen As Boolean
        Dim LiCounter As Short
        Dim LRecSet As Object
        Dim LMainConn As Object
        Dim LObjARKInfo As Object
        Dim LStrDomain As String
        Dim LSqlString As String = String.Empty
        Dim LrsSQLConnct As Object
        Dim LconnSQLConnct As Object
        LconnSQLConnct = Nothing
        LrsSQLConnct = Nothing
        LBlnExist = False
        LBlnOpen = False
        If ABWithRoot = True And Not ANodeDomain Is Nothing Then
            LStrDomain = ANodeDomain
        Else
            LStrDomain = AStr_DomainName
        End If
        ' The result starts as False and is set to True only after the list is filled, so the
        ' early exit or a logged error returns False.
        GetComputersInDomainComboOnlyWorkStations = False
        ' LSqlString is the base query for the servers table. For Access it is the
        ' NTFS_MDB_COMPUTER_QUERY constant, to which the domain filter is appended below.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            LSqlString = NTFS_MDB_COMPUTER_QUERY
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            LSqlString = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]"
        End If
        ' HasData receives the Access store path or the SQL database name, matching the back end.
        ' Only when no rows match the domain is the table filled through ARKInfo.
        If HasData(LSqlString & " where [Domain Name]='" & Replace(LStrDomain, "'", "''") & "'", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath("NTFSSAMain.lst", True), ADConnectionManager.GetSQLDBName())) = False Then
            LObjARKInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")

            ' ARKInfo writes its errors to a log file beside the other suite files.
            LObjARKInfo.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                LObjARKInfo.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                LObjARKInfo.IsMDB = False
                ' The condition 1=2 yields an empty recordset with the server table's columns,
                ' which is handed to ARKInfo as rsSQLConnct. If it cannot be opened, the function
                ' exits at once with the result False.
                If GetSQLRecordSet(LconnSQLConnct, LrsSQLConnct, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where 1=2") = False Then
                    Exit Function
                End If
                LObjARKInfo.rsSQLConnct = LrsSQLConnct
            End If
            ' The Access store path is passed on both back ends; IsMDB and rsSQLConnct, set above,
            ' tell the component which store to use.
            LObjARKInfo.GetComputersInDomain(LStrDomain, mGlob.CurrentPath("NTFSSAMain.lst", True), 0)
            ' The SQL helper objects are closed here and set to Nothing, so the cleanup label does
            ' not close them again.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                CloseRecordsetEx(LrsSQLConnct)
                CloseDBConnectionEx(LconnSQLConnct)
                LrsSQLConnct = Nothing
                LconnSQLConnct = Nothing
            End If
            LObjARKInfo = Nothing
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            LMainConn = CreateObject("ADODB.Connection")
            LRecSet = CreateObject("ADODB.Recordset")
            OpenConnection(LMainConn, mGlob.CurrentPath("NTFSSAMain.lst", True))
            ' The return values of the open calls are not checked. If opening fails, the later EOF
            ' read raises an error, which goes to the handler and leaves the result False.
            OpenRecordSet(LRecSet, "Select * from tblServers where [Domain Name]='" & Replace(LStrDomain, "'", "''") & "' and [Server Type]='Member'", LMainConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If OpenDBConnectionEx(LMainConn, ADConnectionManager.GetSQLDBName()) = True Then
                mGlob.OpenRecordsetEx(LMainConn, LRecSet, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where [Domain Name]='" & Replace(LStrDomain, "'", "''") & "' and [Server Type]='Member'")
            End If
        End If
        LiCounter = 0
        ' As in AddNodesOnlyDCForCombo, both branches run the same duplicate-skipping loop over
        ' Host Name.
        If ABWithRoot = True And Not ANodeDomain Is Nothing Then
            If LRecSet.EOF = False Then
                Do While LRecSet.EOF = False
                    If cboReference.Items.Contains(LRecSet("Host Name").value) = False Then
                        cboReference.Items.Add(LRecSet("Host Name").value)
                    End If
                    LRecSet.MoveNext()
                Loop
            End If
        Else
            If LRecSet.EOF = False Then
                Do While LRecSet.EOF = False
                    If cboReference.Items.Contains(LRecSet("Host Name").value) = False Then
                        cboReference.Items.Add(LRecSet("Host Name").value)
                    End If
                    LRecSet.MoveNext()
                Loop
            End If
        End If
        GetComputersInDomainComboOnlyWorkStations = True
' Cleanup is reached both on success and through Resume after a logged error. Each object is
' closed with the helper for the current back end.
Exit_GetComputersInDomain_OnlyWorkStations:
        If Not LrsSQLConnct Is Nothing Then CloseRecordsetEx(LrsSQLConnct)
        If Not LconnSQLConnct Is Nothing Then CloseDBConnectionEx(LconnSQLConnct)
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(LRecSet, True)
            CloseConnection(LMainConn)
        Else
            CloseRecordsetEx(LRecSet)
            CloseDBConnectionEx(LMainConn)
        End If
        Exit Function
Err_GetComputersInDomain_OnlyWorkStations:
        ' The log records the routine as GetComputersInDomain_OnlyWorkStations under the mGlob
        ' source name.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomain_OnlyWorkStations")
        Resume Exit_GetComputersInDomain_OnlyWorkStations
    End Function

    ''' <summary>
    ''' Fills cboReference with workstation host names for the domain, choosing the route by
    ''' ADConnectionManager.EnumerationMode. A wait cursor and the Processing flag are shown while
    ''' it runs.
    ''' </summary>
    Public Sub FillComboWithComputersOnlyWOrkstations(ByRef cboReference As System.Windows.Forms.ComboBox, ByRef ANodeDomain As String, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Processing = True
        ' In domain enumeration mode the Boolean result of the workstation function is discarded.
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
            Call GetComputersInDomainComboOnlyWorkStations(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
            Dim LStrDomain As String
            Dim LStrStatus As String
            LStrDomain = String.Empty
            LStrStatus = String.Empty
            If ABWithRoot = True And Not ANodeDomain Is Nothing Then
                LStrDomain = ANodeDomain
            Else
                LStrDomain = AStr_DomainName
            End If
            Dim LStrSourceTable As String = String.Empty
            ' With SQL Server, the MainDB part makes the cleared table prefix plus
            ' MainDBtblADServers, the same table AddNodesOnlyDCForCombo reads. Access uses plain
            ' tblADServers.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then LStrSourceTable = "MainDB"
            Dim LBlnIsLocalBinding As Boolean
            Dim LStrServerEnumUserName As String
            Dim LStrServerEnumPassword As String
            ' When binding options exist for the domain, the shared user name and password are
            ' first reset to empty. They are then passed as ByRef locals to GetBindingCredentials,
            ' and the filled values are copied back into ADConnectionManager before the
            ' enumeration call reads them.
            If ADConnectionManager.GetBindingOptions(LStrDomain, LStrStatus, Nothing, True) Then
                ADConnectionManager.ServerEnumUserName = String.Empty
                ADConnectionManager.ServerEnumPassword = String.Empty
                LBlnIsLocalBinding = False
                LStrServerEnumUserName = ADConnectionManager.ServerEnumUserName
                LStrServerEnumPassword = ADConnectionManager.ServerEnumPassword
                ADConnectionManager.GetBindingCredentials(LStrDomain, LStrServerEnumUserName, LStrServerEnumPassword, LBlnIsLocalBinding)
                ADConnectionManager.ServerEnumPassword = LStrServerEnumPassword
                ADConnectionManager.ServerEnumUserName = LStrServerEnumUserName
                ADConnectionManager.IsLocalBinding = LBlnIsLocalBinding
                ' ShowStatusEnumerationCombo receives the status text from GetBindingOptions, the
                ' enumerateCombo action name, the credentials just stored and every fill argument.
                ADConnectionManager.ShowStatusEnumerationCombo(LStrStatus, "enumerateCombo", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                AddNodesComboOnlyWorkStations(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            Else
                ' When no binding options are found, the domain's rows are deleted from the AD
                ' servers table of the current back end before the combo is filled.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    DeleteTableRows("tblADServers", mGlob.CurrentPath("NTFSSAMain.lst", True), "[Domain Name]=" & Quotes(LStrDomain))
                Else
                    ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & LStrSourceTable & "tblADServers]", ADConnectionManager.GetSQLDBName, "[Domain Name]=" & Quotes(LStrDomain))
                End If
                AddNodesComboOnlyWorkStations(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            End If
        Else
            ' Any other enumeration mode goes straight to AddNodesComboOnlyWorkStations.
            AddNodesComboOnlyWorkStations(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        End If
        ' These resets run only when no exception has escaped. LockWindowUpdate(0) removes any
        ' window-update lock, and the default cursor is restored.
        Processing = False
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
    End Sub
End Module
End Namespace
