' Fills a Windows Forms combo box with the host names of computers in one domain. The names are
' read from a server table in either an Access file or a SQL Server database, as chosen by
' ADConnectionManager.BackEndDatabase. FillWithComputersOnlyDCForCombo is the entry point and
' picks a path by ADConnectionManager.EnumerationMode: GetCompInDomainOnlyDCForCombo for domain
' enumeration, or AddNodesOnlyDCForCombo after refreshing or clearing stored tblADServers rows in
' AD mode. Each reader opens its own connection and recordset and closes them before returning.
' AddComboItems and GetCompInDomainOnlyDCForCombo never clear the combo, so items build up across
' calls, and Option Strict Off lets the late-bound ADODB objects be used through Object variables.
Option Strict Off
Option Explicit On
Imports NTFSSecurityManagementSuiteCommon
Namespace NtfsSecurityReports
Partial Module ReportHelpers


    ''' <summary>
    ''' Reads every stored row of tblADServers for the chosen domain, without a server-type filter.
    ''' On an exception the error is logged and the recordset and connection are closed and dropped.
    ''' </summary>
    Public Sub AddComboItems(ByRef cboReference As System.Windows.Forms.ComboBox, ByRef ANodeDomain As String, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        ' Despite its rs prefix, this holds the connection, and rsMDBCompInAR below holds the
        ' recordset opened on it; both stay Nothing until a backend branch creates them, which the
        ' Catch block relies on.
        Dim rsMDBCompInAR_All As Object = Nothing
        Dim rsMDBCompInAR As Object = Nothing

        Dim nodImage As New Object
        Dim lop As Short
        Dim mBOpenCon As Boolean
        Dim mBOpenRecSet As Boolean
        Dim MStrDomainName As String = String.Empty
        mBOpenCon = False
        mBOpenRecSet = False
        Try
            ' ANodeDomain is used only when ABWithRoot is True and it is not Nothing; for example,
            ' ABWithRoot=False with ANodeDomain="corp" uses AStr_DomainName, which defaults to ""
            ' and then matches only rows with an empty Domain Name.
            If ABWithRoot And ANodeDomain IsNot Nothing Then
                MStrDomainName = ANodeDomain
            Else
                MStrDomainName = AStr_DomainName
            End If

            ' For Access, the connection and recordset are created as ADODB COM objects and the
            ' connection opens NTFSSAMain.lst under CurrentPath; for SQL Server,
            ' OpenDBConnectionEx supplies the connection.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rsMDBCompInAR_All = CreateObject("ADODB.Connection")
                rsMDBCompInAR = CreateObject("ADODB.Recordset")
                mBOpenCon = OpenConnection(rsMDBCompInAR_All, CurrentPath("NTFSSAMain.lst", True))
            Else
                mBOpenCon = OpenDBConnectionEx(rsMDBCompInAR_All, ADConnectionManager.GetSQLDBName())
            End If
            If mBOpenCon Then                'Open audit computers datatable
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Single quotes in the domain are doubled so the SQL literal stays closed,
                    ' e.g. O'Neil becomes O''Neil; on SQL Server the table name is the
                    ' GetSQLTablesName prefix followed by MainDBtblADServers.
                    mBOpenRecSet = OpenRecordSet(rsMDBCompInAR, "Select * from tblADServers where [Domain Name]='" & Replace(MStrDomainName, "'", "''") & "'", rsMDBCompInAR_All, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                Else
                    mBOpenRecSet = mGlob.OpenRecordsetEx(rsMDBCompInAR_All, rsMDBCompInAR, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblADServers] where [Domain Name]='" & Replace(MStrDomainName, "'", "''") & "'")
                End If
                If mBOpenRecSet Then
                    lop = 0  'is root of the tree
                    ' Both branches add each row's Host Name once; Items.Contains skips names
                    ' already present, so repeated calls append new hosts without duplicates.
                    If ABWithRoot And ANodeDomain IsNot Nothing Then
                        If Not rsMDBCompInAR.EOF Then
                            Do While Not rsMDBCompInAR.EOF
                                If Not (cboReference.Items.Contains(rsMDBCompInAR("Host Name").value)) Then
                                    cboReference.Items.Add(rsMDBCompInAR("Host Name").value)
                                End If
                                rsMDBCompInAR.MoveNext()
                            Loop
                        End If
                    Else 'is not root of the tree
                        If Not rsMDBCompInAR.EOF Then
                            Do While Not rsMDBCompInAR.EOF
                                'add computers from the domain
                                If Not (cboReference.Items.Contains(rsMDBCompInAR("Host Name").value)) Then
                                    cboReference.Items.Add(rsMDBCompInAR("Host Name").value)
                                End If
                                rsMDBCompInAR.MoveNext()
                            Loop
                        End If
                    End If
                End If
                ' The recordset is closed whenever the connection opened, even if opening the
                ' recordset reported failure.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rsMDBCompInAR, True)
                Else
                    CloseRecordsetEx(rsMDBCompInAR)
                End If
            End If
            ' This close runs whether or not the connection opened, so the close helpers may
            ' receive a connection that never opened.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(rsMDBCompInAR_All)
            Else
                CloseDBConnectionEx(rsMDBCompInAR_All)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "mGlob", "AddComboItems")
            ' The Nothing checks keep cleanup from touching objects that were never created, e.g.
            ' when the exception came before the backend branch.
            If Not rsMDBCompInAR Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(rsMDBCompInAR, True)
                Else
                    CloseRecordsetEx(rsMDBCompInAR)
                End If
                rsMDBCompInAR = Nothing
            End If
            If Not rsMDBCompInAR_All Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(rsMDBCompInAR_All)
                Else
                    CloseDBConnectionEx(rsMDBCompInAR_All)
                End If
                rsMDBCompInAR_All = Nothing
            End If
        End Try
    End Sub
    Public Function GetCompInDomainOnlyDCForCombo(ByRef cboReference As System.Windows.Forms.ComboBox, ByRef ANodeDomain As String, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
        ' Any error jumps to L1, which logs it and resumes at L0, so the recordset and connections
        ' are also closed on the error path.
        On Error GoTo L1
        Dim rsMDBCompInAR_All As Object = Nothing
        Dim rsMDBCompInAR As Object = Nothing
        Dim rsMDBCompInAR_base As Object
        Dim rsComputer As Object
        Dim mStrSelCompQuery As String = String.Empty
        Dim lop As Short
        Dim mBOpenCon As Boolean
        Dim mBOpenRecSet As Boolean
        Dim MStrDomainName As String
        rsMDBCompInAR_base = Nothing
        rsComputer = Nothing
        mBOpenCon = False
        mBOpenRecSet = False
        If ABWithRoot And ANodeDomain IsNot Nothing Then
            MStrDomainName = ANodeDomain
        Else
            MStrDomainName = AStr_DomainName
        End If
        ' The result is set True before any database work and is not set False afterwards, so a
        ' caller gets True even when a query failed and was only logged.
        GetCompInDomainOnlyDCForCombo = True
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            mStrSelCompQuery = NTFS_MDB_COMPUTER_QUERY
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            mStrSelCompQuery = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]"
        End If
        ' The base query differs by backend, but both are filtered by the same escaped domain, and
        ' HasData is pointed at the Access file or the SQL database to match.
        Dim mQueryVar As String = mStrSelCompQuery & " where [Domain Name]='" & Replace(MStrDomainName, "'", "''") & "'"
        If Not HasData(mQueryVar, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), ADConnectionManager.GetSQLDBName())) Then
            Dim rsmafERRORX As Object
            ' Only when the table holds no rows for the domain is a COM helper created and asked
            ' for the domain's computers; its error log goes to a file under CurrentPath.
            rsmafERRORX = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            rsmafERRORX.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rsmafERRORX.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                rsmafERRORX.IsMDB = False
                ' "where 1=2" matches no row, so this opens an empty recordset on the servers
                ' table that is handed to the helper as rsSQLConnct; if it cannot open, the
                ' function leaves here, skipping L0 and still returning True.
                If Not GetSQLRecordSet(rsMDBCompInAR_base, rsComputer, ADConnectionManager.GetSQLDBName(), "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where 1=2") Then
                    Exit Function
                End If
                rsmafERRORX.rsSQLConnct = rsComputer
            End If
            rsmafERRORX.GetComputersInDomain(MStrDomainName, CurrentPath("NTFSSAMain.lst", True), 0)
            ' The SQL-only objects are released right after the helper call and set to Nothing, so
            ' the later checks at L0 close them only if an error struck in between.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                CloseRecordsetEx(rsComputer)
                CloseDBConnectionEx(rsMDBCompInAR_base)
                rsComputer = Nothing
                rsMDBCompInAR_base = Nothing
            End If
            rsmafERRORX = Nothing
        End If
        ' The table is reopened with [Server Type]='DC' added, so only rows of that type reach the
        ' combo, unlike AddComboItems, which takes all rows.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            rsMDBCompInAR_All = CreateObject("ADODB.Connection")
            rsMDBCompInAR = CreateObject("ADODB.Recordset")
            OpenConnection(rsMDBCompInAR_All, CurrentPath("NTFSSAMain.lst", True))
            OpenRecordSet(rsMDBCompInAR, "Select * from tblServers where [Domain Name]='" & Replace(MStrDomainName, "'", "''") & "' and [Server Type]='DC'", rsMDBCompInAR_All, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If OpenDBConnectionEx(rsMDBCompInAR_All, ADConnectionManager.GetSQLDBName()) Then
                'Open audit computers datatable
                mGlob.OpenRecordsetEx(rsMDBCompInAR_All, rsMDBCompInAR, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where [Domain Name]='" & Replace(MStrDomainName, "'", "''") & "' and [Server Type]='DC'")
            End If
        End If
        ' If no recordset was opened (e.g. the backend is neither Access nor SQL Server, or
        ' OpenDBConnectionEx failed), reading EOF raises an error that L1 logs before cleanup.
        lop = 0  'is root of the tree
        If ABWithRoot And ANodeDomain IsNot Nothing Then
            If Not rsMDBCompInAR.EOF Then
                Do While Not rsMDBCompInAR.EOF
                    If Not (cboReference.Items.Contains(rsMDBCompInAR("Host Name").value)) Then
                        cboReference.Items.Add(rsMDBCompInAR("Host Name").value)
                    End If
                    rsMDBCompInAR.MoveNext()
                Loop
            End If
        Else 'is not root of the tree
            If Not rsMDBCompInAR.EOF Then
                Do While Not rsMDBCompInAR.EOF
                    'add computers from the domain
                    If Not (cboReference.Items.Contains(rsMDBCompInAR("Host Name").value)) Then
                        cboReference.Items.Add(rsMDBCompInAR("Host Name").value)
                    End If
                    rsMDBCompInAR.MoveNext()
                Loop
            End If
        End If

' Shared cleanup for normal and error exits; Access closes one recordset and one connection, and
' SQL Server also closes any helper objects still set.
L0:
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(rsMDBCompInAR, True)
            CloseConnection(rsMDBCompInAR_All)
        Else
            CloseRecordsetEx(rsMDBCompInAR)
            CloseDBConnectionEx(rsMDBCompInAR_All)
            If rsComputer IsNot Nothing Then
                CloseRecordsetEx(rsComputer)
                rsComputer = Nothing
            End If
            If rsMDBCompInAR_base IsNot Nothing Then
                CloseDBConnectionEx(rsMDBCompInAR_base)
                rsMDBCompInAR_base = Nothing
            End If
        End If
        Exit Function
L1:
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetCompInDomainOnlyDCForCombo")
        ' Resume L0 clears the error and continues at the cleanup label, after which Exit Function
        ' returns the result already set.
        Resume L0
    End Function

    Public Sub FillWithComputersOnlyDCForCombo(ByRef cboReference As System.Windows.Forms.ComboBox, ByRef ANodeDomain As String,
                                       Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)

        ' The wait cursor stays on during the database and directory work and is restored at the
        ' end of the sub.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        'get computer list

        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
        'Only Dc
            GetCompInDomainOnlyDCForCombo(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
            ' AD mode picks the domain with the same ABWithRoot rule the readers use.
            Dim ldomain As String = String.Empty
            Dim mStrProp As String = String.Empty
            If ABWithRoot And ANodeDomain IsNot Nothing Then
                ldomain = ANodeDomain
            Else
                ldomain = AStr_DomainName
            End If
            Dim mStrTable As String = String.Empty
            ' mStrTable is "MainDB" only for SQL Server, giving the prefix plus
            ' MainDBtblADServers, the same table AddComboItems reads; Access keeps the plain
            ' tblADServers.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                mStrTable = "MainDB"
            End If
            Dim mBIsLocalBinding As Boolean
            If ADConnectionManager.GetBindingOptions(ldomain, mStrProp, Nothing, True) Then
                ' The shared credentials are emptied before GetBindingCredentials receives them
                ' ByRef for this domain, so values from an earlier domain are not passed on
                ' unchanged.
                ADConnectionManager.ServerEnumUserName = String.Empty
                ADConnectionManager.ServerEnumPassword = String.Empty
                mBIsLocalBinding = False
                ADConnectionManager.GetBindingCredentials(ldomain, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, mBIsLocalBinding)
                ADConnectionManager.IsLocalBinding = mBIsLocalBinding
                ' The enumeration status is shown with the combo and domain arguments, then
                ' AddNodesOnlyDCForCombo fills the combo.
                ADConnectionManager.ShowStatusEnumerationCombo(mStrProp, "enumerateCombo", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                AddNodesOnlyDCForCombo(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            Else
                'remove nodes
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' When no binding options are found for the domain, its stored tblADServers
                    ' rows are deleted before filling, so old hosts are not reloaded.
                    DeleteTableRows("tblADServers", CurrentPath("NTFSSAMain.lst", True), "[Domain Name]=" & Quotes(ldomain))
                Else
                    ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & mStrTable & "tblADServers]", ADConnectionManager.GetSQLDBName(), "[Domain Name]=" & Quotes(ldomain))
                End If
                AddNodesOnlyDCForCombo(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

            End If
        Else
            ' Any other enumeration mode goes straight to AddNodesOnlyDCForCombo without touching
            ' stored rows.
            AddNodesOnlyDCForCombo(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        End If
        ' Resets the shared Processing flag, and LockWindowUpdate(0) releases any window locked
        ' from redrawing before the cursor returns to default.
        Processing = False
        LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

End Module
End Namespace
