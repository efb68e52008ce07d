' Fills WinForms combo boxes with domain names and computer host names, read from a cache database
' that is either an Access file or SQL Server tables, depending on the backend setting. When the
' cache query returns no rows, the Get functions first have a COM support component enumerate
' domains or computers into that database, then read the rows back. The Fill entry points show the
' wait cursor, set Processing and pick enumeration mode 0 (the Get functions here) or mode 1 (the
' connection manager's path). They then clear Processing, release any window update lock and
' restore the cursor. Two grid helpers are included: one moves the selection down a row, and one
' copies a grid row into a list view.
Namespace NtfsSecurityReports
Partial Module ReportHelpers

  ''' <summary>
  ''' Clears every selected row and selects the row after the anchor row. With one selected row, the
  ''' anchor is that row. With several, the anchor is the first entry of SelectedRows, whose order
  ''' is set by the grid, not by row position. Any exception is logged and swallowed.
  ''' </summary>
  Public Function MoveToNextElement(ByRef grd As System.Windows.Forms.DataGridView) As Boolean
    Try
      If grd.SelectedRows.Count > 0 Then
        Dim i As Integer
        If grd.SelectedRows.Count = 1 Then
          Dim p As Long
          For p = 0 To grd.SelectedRows.Count - 1
            i = grd.SelectedRows(p).Index
            grd.Rows(i).Selected = False
          Next
          ' Bounds check at the end of the grid. With 5 rows and row 4 selected, 4 + 1 < 5 fails,
          ' so the row is deselected and nothing is selected afterwards.
          If i + 1 < grd.Rows.Count Then
            grd.Rows(i + 1).Selected = True
          End If
        Else

          ' The indices are copied first because clearing Selected while looping over SelectedRows
          ' would shrink that collection during the loop.
          Dim arrSelRow As New ArrayList
          'Prepare Index placeholder
          Dim q As Long
          If grd.SelectedRows.Count > 1 Then
            ' Example: if SelectedRows(0) is row 3, every selected row is cleared below and then
            ' row 4 is selected, whatever the other selected rows were.
            i = grd.SelectedRows(0).Index
          End If
          For q = 0 To grd.SelectedRows.Count - 1
            Dim selIndx As Integer = grd.SelectedRows(q).Index
            arrSelRow.Add(selIndx)
          Next
          For Each indx As Integer In arrSelRow
            grd.Rows(indx).Selected = False
          Next
          If i + 1 < grd.Rows.Count Then
            grd.Rows(i + 1).Selected = True
          End If
          grd.Refresh()
        End If


      End If
    Catch ex As Exception
      NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "MoveToNextElement")
    End Try

  End Function
  ''' <summary>
  ''' Adds an item whose key and text are cell 0, with an empty image key, and puts cell 1 as text
  ''' and cell 2 as tag on a subitem. Cells 0 to 2 must hold values, because ToString is called on
  ''' each and there is no error handler. A fresh item has one subitem, itself, so the Else branch
  ''' normally runs and inserts at index 1.
  ''' </summary>
  Public Sub AddSelectedRowsToListView(ByRef objlistview As System.Windows.Forms.ListView, ByRef row As System.Windows.Forms.DataGridViewRow)
    Dim i As ListViewItem = objlistview.Items.Add(row.Cells(0).Value.ToString(), row.Cells(0).Value.ToString(), "")
    If i.SubItems.Count > 1 Then
      i.SubItems(0).Text = row.Cells(1).Value.ToString
      i.SubItems(0).Tag = row.Cells(2).Value.ToString
    Else
      Dim lstvSub As New ListViewItem.ListViewSubItem
      lstvSub.Text = row.Cells(1).Value.ToString
      lstvSub.Tag = row.Cells(2).Value.ToString
      i.SubItems.Insert(1, lstvSub)
    End If

  End Sub

  ''' <summary>
  ''' The arguments pass straight through to the domain loader for the current enumeration mode. Any
  ''' other mode value adds nothing but still resets Processing, the window lock and the cursor.
  ''' LockWindowUpdate(0) releases a window update lock the caller may have set.
  ''' </summary>
  Public Sub FillComboWithDomains(ByRef cboReference As System.Windows.Forms.ComboBox, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
    Processing = True
    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = 0 Then
      Call GetDomainsCombo(cboReference, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
    ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = 1 Then
      NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetDomainsComboAD(cboReference, ABOnlyDomains, ABWithRoot, AStr_SelPict, AB_Forced)
    End If
    Processing = False
    Call LockWindowUpdate(0)
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
  End Sub
  ''' <summary>
  ''' Fills the combo from the cached domain table. The cache is filled first only when it is empty,
  ''' or when ABForced empties it. Errors jump to L1, are logged, and resume at L0 so that
  ''' connections are closed in every case.
  ''' </summary>
  Public Function GetDomainsCombo(ByRef cboRefernce As System.Windows.Forms.ComboBox, ByRef ABOnlyDomains As Boolean, ByRef ABWithRoot As Boolean, ByRef AStr_SelPict As String, ByRef ABForced As Boolean) As Boolean

    On Error GoTo L1
    Dim ARKInfoObj As Object
    Dim ConAD As Object = Nothing
    Dim RsAD As Object = Nothing
    Dim SQLFilter As String = String.Empty
    Dim DBConnection As Object = Nothing
    Dim RsADRecordSet As Object = Nothing
    Dim ReturnData As Boolean = False
    Dim bExecuteQuery As Boolean = False
    ' The result is set before any work and is not changed later, so the early Exit Function and
    ' the error path also return True.
    GetDomainsCombo = True

    ' A forced refresh empties both the domain and server tables. The HasData check below then
    ' finds no rows and enumeration runs again. GetComputersInDomainForCombo likewise
    ' re-enumerates a domain's computers when its rows are gone.
    If ABForced Then
      If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
        Call DeleteTableRows("tblDomains", NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True), "")
        Call DeleteTableRows("tblServers", NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True), "")
        SQLFilter = NTFS_MDB_DOMAIN_QUERY
      ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
        ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName, "")
        ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName, "")
        SQLFilter = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains]"
      End If
    Else
      If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
        SQLFilter = NTFS_MDB_DOMAIN_QUERY
      ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
        SQLFilter = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains]"
      End If
    End If

    ' The second argument is the SQL database name for SQL Server, otherwise the Access file path.
    ' Enumeration runs only when the query returns no rows.
    If Not HasData(SQLFilter, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True))) Then

      If AStr_SelPict = "greencomputer" Then
        ' The refresh time is stamped only for the "greencomputer" picture key. The default key
        ' here is "computers", so default calls do not stamp it.
        TreeLastRefreshed = Now()
      End If
      ARKInfoObj = CreateObject("NTFSSecSuiteSupport.ARKInfo")
      ARKInfoObj.ErrorLogFileName = NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
      If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
        ARKInfoObj.IsMDB = True
      Else
        ARKInfoObj.IsMDB = False
        ' The "where 1=2" query returns no rows but gives an open record set with the table's
        ' columns, which is handed to the component as rsSQLConnct. If it cannot be opened, the
        ' function exits early and the enumeration is skipped.
        If Not GetSQLRecordSet(DBConnection, RsADRecordSet, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains] where 1=2") Then
          Exit Function
        End If

        ARKInfoObj.rsSQLConnct = RsADRecordSet
      End If
      ' The Access file path is passed in both backend modes. For SQL Server, the record set
      ' assigned above is the extra target.
      ARKInfoObj.GetDomainList(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True))

      If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
        ' The enumeration connection is closed as soon as the component finishes, before the read
        ' connection below is opened.
        CloseRecordsetEx(RsADRecordSet)
        CloseDBConnectionEx(DBConnection)
        RsADRecordSet = Nothing
        DBConnection = Nothing
      End If


      ARKInfoObj = Nothing
    End If

    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
      ConAD = CreateObject("ADODB.Connection")
      RsAD = CreateObject("ADODB.Recordset")
      ' The Access read goes to whatever database the data handler maps to "DomainList", not
      ' directly to the file used for the cache check.
      ReturnData = OpenConnection(ConAD, StartupModule.GObj_DataHandler.DbName("DomainList"))
      If ReturnData = True Then
        bExecuteQuery = OpenRecordSet(RsAD, NTFS_MDB_DOMAIN_QUERY, ConAD, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
      End If
    ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
      ReturnData = OpenDBConnectionEx(ConAD, StartupModule.GObj_DataHandler.SingleSQLDbName("DomainList"))
      If ReturnData = True Then
        bExecuteQuery = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(ConAD, RsAD, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains]")
      End If
    End If
    If ReturnData = True Then
      If bExecuteQuery = True Then
        ' Items already in the combo are kept. Duplicate domain names are skipped with
        ' Items.Contains, so calling this again only appends names that are new.
        While Not RsAD.EOF
          If Not cboRefernce.Items.Contains(RsAD("Domain Name").Value) Then
            cboRefernce.Items.Add(RsAD("Domain Name").Value)
          End If
          RsAD.MoveNext()
        End While
      End If
    End If

' Cleanup, reached both by normal flow and by Resume L0 from the handler. It closes the objects
' that belong to the current backend.
L0:
    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
      CloseRecordset(RsAD, True)
      CloseConnection(ConAD)
    Else
      CloseRecordsetEx(RsAD)
      CloseDBConnectionEx(ConAD)
      CloseRecordsetEx(RsADRecordSet)
      CloseDBConnectionEx(DBConnection)
    End If
    Exit Function
L1:
    Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainsCombo")

    Resume L0
  End Function

  ''' <summary>
  ''' In mode 1 the domain is resolved and its binding options are looked up. On success,
  ''' credentials for that domain are stored on the connection manager, status enumeration runs, and
  ''' AddComboItems fills the combo. On failure, that domain's cached rows in tblADServers are
  ''' deleted before AddComboItems runs. Modes other than 0 and 1 go straight to AddComboItems.
  ''' </summary>
  Public Sub FillComboWithComputers(ByRef cboReference As System.Windows.Forms.ComboBox, ByRef ANodeDomain As String, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
    Processing = True
    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = 0 Then
      Call GetComputersInDomainForCombo(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
    ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = 1 Then
      Dim strDomainMailingList As String = String.Empty
      Dim strMailingList As String = String.Empty
      ' ANodeDomain is used only when ABWithRoot is True and it is not Nothing. Example:
      ' ABWithRoot False with ANodeDomain "X" and AStr_DomainName "Y" resolves to "Y". An empty
      ' but non-Nothing ANodeDomain is still chosen.
      If ABWithRoot And Not ANodeDomain Is Nothing Then
        strDomainMailingList = ANodeDomain
      Else
        strDomainMailingList = AStr_DomainName
      End If

      Dim strTablePrefix As String = String.Empty
      ' SQL Server table names carry "MainDB" between the shared table prefix and the table name,
      ' as the queries in GetDomainsCombo do. Access names have no such part.
      If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
        strTablePrefix = "MainDB"
      End If

      If NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetBindingOptions(strDomainMailingList, strMailingList, Nothing, True) = True Then
        ' These are shared connection manager properties. They are emptied, then filled for this
        ' domain and passed on to ShowStatusEnumerationCombo, so they hold the last domain's
        ' credentials after the call.
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.ServerEnumUserName = String.Empty
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.ServerEnumPassword = String.Empty
        Dim bLocal As Boolean = False
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetBindingCredentials(strDomainMailingList, NTFSSecurityManagementSuiteCommon.ADConnectionManager.ServerEnumUserName, NTFSSecurityManagementSuiteCommon.ADConnectionManager.ServerEnumPassword, bLocal)
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsLocalBinding = bLocal
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.ShowStatusEnumerationCombo(strMailingList, "enumerateCombo", NTFSSecurityManagementSuiteCommon.ADConnectionManager.ServerEnumUserName, NTFSSecurityManagementSuiteCommon.ADConnectionManager.ServerEnumPassword, NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsLocalBinding, cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        Call AddComboItems(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
      Else
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
          ' The filter limits the deletion to rows for the resolved domain. Other domains' cached
          ' servers stay in place.
          Call DeleteTableRows("tblADServers", NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True), "[Domain Name]=" & Quotes(strDomainMailingList))
        Else
          ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strTablePrefix & "tblADServers]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName, "[Domain Name]=" & Quotes(strDomainMailingList))
        End If
        Call AddComboItems(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
      End If
    Else
      Call AddComboItems(cboReference, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
    End If
    Processing = False
    Call LockWindowUpdate(0)
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
  End Sub

  ''' <summary>
  ''' Works like GetDomainsCombo, but for the computers of one domain and reading "Host Name". There
  ''' is no forced option, so the cache is refilled only when it holds no rows for that domain.
  ''' </summary>
  Public Function GetComputersInDomainForCombo(ByRef cboReferenceCommbo As System.Windows.Forms.ComboBox, ByRef ANodeDomain As String, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean

    On Error GoTo L1
    Dim ARKInfoObj As Object
    Dim ConAD As Object = Nothing
    Dim RsAD As Object = Nothing
    Dim DBConnection As Object = Nothing
    Dim RsADRecordSet As Object = Nothing
    Dim ReturnData As Boolean = False
    Dim ADDomain As String = String.Empty
    Dim SQLFilter As String = String.Empty
    Dim bExecuteQuery As Boolean = False

    If ABWithRoot And Not ANodeDomain Is Nothing Then
      ADDomain = ANodeDomain
    Else
      ADDomain = AStr_DomainName
    End If
    GetComputersInDomainForCombo = True
    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
      SQLFilter = NTFS_MDB_COMPUTER_QUERY
    ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
      SQLFilter = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]"
    End If

    ' Single quotes are doubled for the SQL literal, so a'b becomes 'a''b'. For Access, the clause
    ' is appended to NTFS_MDB_COMPUTER_QUERY, so that query must accept a trailing where clause.
    SQLFilter = SQLFilter & " where [Domain Name]='" & Replace(ADDomain, "'", "''") & "'"

    ' The IIf condition is the reverse of the one in GetDomainsCombo but gives the same mapping:
    ' the Access file path for Access, the SQL database name otherwise.
    If Not HasData(SQLFilter, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName())) Then

      ARKInfoObj = CreateObject("NTFSSecSuiteSupport.ARKInfo")
      ARKInfoObj.ErrorLogFileName = NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
      If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
        ARKInfoObj.IsMDB = True
      ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
        ARKInfoObj.IsMDB = False
        If Not GetSQLRecordSet(DBConnection, RsADRecordSet, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where 1=2") Then
          Exit Function
        End If
        ARKInfoObj.rsSQLConnct = RsADRecordSet
      End If
      ARKInfoObj.GetComputersInDomain(ADDomain, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True), 0)

      If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
        CloseRecordsetEx(RsADRecordSet)
        CloseDBConnectionEx(DBConnection)
        RsADRecordSet = Nothing
        DBConnection = Nothing
      End If
      ARKInfoObj = Nothing
    End If
    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
      ConAD = CreateObject("ADODB.Connection")
      RsAD = CreateObject("ADODB.Recordset")
      ' The Access read uses the same file as the cache check. Open results are ignored here. If
      ' an open fails, reading RsAD.EOF below raises an error, which goes through L1 to logging
      ' and cleanup.
      OpenConnection(ConAD, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True))
      OpenRecordSet(RsAD, "Select * from tblServers where [Domain Name]='" & Replace(ADDomain, "'", "''") & "'", ConAD, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
    ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
      If OpenDBConnectionEx(ConAD, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName) Then
        ' If OpenDBConnectionEx fails, RsAD stays Nothing. The EOF test below then raises an
        ' error, which is logged and sent to cleanup.
        NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(ConAD, RsAD, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where [Domain Name]='" & Replace(ADDomain, "'", "''") & "'")
      End If
    End If

    Dim iAdd As Short = 0
    ' Both branches add the same Host Name values, skipping duplicates. The domain choice already
    ' shaped the queries above.
    If ABWithRoot And Not ANodeDomain Is Nothing Then
      If Not RsAD.EOF Then
        While Not RsAD.EOF
          If Not cboReferenceCommbo.Items.Contains(RsAD("Host Name").value) Then
            cboReferenceCommbo.Items.Add(RsAD("Host Name").value)
          End If
          RsAD.MoveNext()
        End While
      End If
    Else
      If Not RsAD.EOF Then
        While Not RsAD.EOF
          If Not cboReferenceCommbo.Items.Contains(RsAD("Host Name").value) Then
            cboReferenceCommbo.Items.Add(RsAD("Host Name").value)
          End If
          RsAD.MoveNext()
        End While
      End If
    End If

' Cleanup on both the normal path and after Resume L0. It closes the read objects and, for SQL
' Server, the enumeration objects too.
L0:
    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
      CloseRecordset(RsAD, True)
      CloseConnection(ConAD)
    Else
      CloseRecordsetEx(RsAD)
      CloseDBConnectionEx(ConAD)
      CloseRecordsetEx(RsADRecordSet)
      CloseDBConnectionEx(DBConnection)
    End If
    Exit Function
L1:
    ' The log entry uses the module label "mGlob", not this module's name.
    Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainForCombo")
    Resume L0
  End Function


End Module
End Namespace
