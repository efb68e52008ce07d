' Opens ADODB recordsets for the SQL Server back end, fills a tree with a domain's domain
' controllers from either an Access database file or SQL Server, copies grid rows into a list
' view, counts table records, and appends error entries to a log file in the application path.
' Which database path each routine takes comes from ADConnectionManager.BackEndDatabase. Most
' routines use On Error handlers that send failures to WriteToLog. WriteToLog calls InitLog first,
' so a new log file gets its header before the first entry. GetComputersInDomainOnlyDC builds on
' GetSQLRecordSet and OpenRecordsetEx. When the database has no servers for the domain, it first
' fills the server table through an external COM component.
Option Strict Off
Option Explicit On

Partial Public Module mGlob

    Public Const CopyRight As String = "Copyright © 2014-2019 Pelvera Software Systems Private Limited. All Rights Reserved."

    ''' <summary>
    ''' Opens the query on the given connection as a keyset, optimistic-lock recordset. It creates
    ''' the recordset if Nothing was passed and closes it first if it is already open (state 1).
    ''' ByRef lets the caller receive the new object. It acts only for the SQL Server back end; for
    ''' any other back end it returns False and leaves both arguments untouched.
    ''' </summary>
    Public Function OpenRecordsetEx(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String) As Boolean


        On Error GoTo Handler_Error

        OpenRecordsetEx = False


        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            If objRsSrc Is Nothing Then
                objRsSrc = CreateObject("ADODB.Recordset")
            End If

            If objRsSrc.state = 1 Then
                objRsSrc.Close()
            End If

            ' Clears any leftover error state so that Err reflects only the open call below.
            Call Err.Clear()

            objRsSrc.open(strQuery, objCnSrc, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            OpenRecordsetEx = True

        End If


        Exit Function

Handler_Error:

        OpenRecordsetEx = False

        ' Errors with this one number still make the function return False, but they are not
        ' written to the log.
        If Err.Number <> &H80040E14 Then
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "OpenRecordsetEx")
        End If

    End Function


    ''' <summary>
    ''' Works like OpenRecordsetEx and also takes a cursor location, but it logs every error without
    ''' exception.
    ''' </summary>
    Public Function OpenRecordsetExWithLocation(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String, ByVal Location As CursorLocationEnum) As Boolean

        On Error GoTo Handler_Error

        OpenRecordsetExWithLocation = False

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            If objRsSrc Is Nothing Then
                objRsSrc = CreateObject("ADODB.Recordset")
                ' The location is applied only to a recordset created here, before it is opened. A
                ' recordset passed in keeps its existing location.
                objRsSrc.CursorLocation = Location
            End If

            If objRsSrc.state = 1 Then
                objRsSrc.Close()
            End If

            Call Err.Clear()

            objRsSrc.open(strQuery, objCnSrc, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

            OpenRecordsetExWithLocation = True

        End If
        Exit Function

Handler_Error:

        OpenRecordsetExWithLocation = False
        Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "OpenRecordsetExWithLocation")

    End Function

    ''' <summary>
    ''' Opens a connection to the named database through OpenDBConnectionEx, then opens the query on
    ''' it. The result reflects only the connection step; the outcome of OpenRecordsetEx is not
    ''' checked.
    ''' </summary>
    Public Function GetSQLRecordSet(ByRef objCnSRC As Object, ByRef objSQLRS As Object, ByVal strSQLDatabaseName As String, ByVal strQuery As String) As Boolean

        Dim bOpenDB As Boolean

        On Error GoTo Handler_Error

        GetSQLRecordSet = False

        bOpenDB = OpenDBConnectionEx(objCnSRC, strSQLDatabaseName)
        If bOpenDB Then
            OpenRecordsetEx(objCnSRC, objSQLRS, strQuery)
            GetSQLRecordSet = True
        End If

Exit_Handler:

        Exit Function

Handler_Error:

        Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "GetSQLRecordSet")
        GoTo Exit_Handler

    End Function

    ''' <summary>
    ''' Takes the domain name from the node text when ABWithRoot is set and a node is given;
    ''' otherwise it uses AStr_DomainName. If no server rows exist for that domain, the enumerator
    ''' component fills the table first. Rows with Server Type 'DC' are then read and added as tree
    ''' nodes. The return value is set True once the domain name is resolved, and no later path sets
    ''' it back.
    ''' </summary>
    Public Function GetComputersInDomainOnlyDC(ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean


        On Error GoTo Handler_Error

        Dim objARK As Object = Nothing
        Dim objConntmp As Object = Nothing
        Dim objRstmp As Object = Nothing
        Dim ObjRoot As System.Windows.Forms.TreeNode
        Dim objSQLRS As Object = Nothing
        Dim objSQLCN As Object = Nothing
        Dim bUseName As Boolean
        Dim strQuery As String = String.Empty
        Dim i As Short

        Const C_USE_COMPUTER_NAME = 0

        GetComputersInDomainOnlyDC = False

        Dim strDomain As String


        bUseName = False

        If ABWithRoot And ANodeDomain IsNot Nothing Then
            strDomain = ANodeDomain.Text
        Else
            strDomain = AStr_DomainName
        End If

        GetComputersInDomainOnlyDC = True

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = NTFS_MDB_COMPUTER_QUERY
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strQuery = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]"
        End If

        ' Single quotes are doubled so the domain fits inside a SQL literal, so O'Neil becomes
        ' O''Neil. The clause is appended directly to whichever base query was chosen above.
        strQuery = strQuery & " where [Domain Name]='" & Replace(strDomain, "'", "''") & "'"

        'Deciding If we want To enumerate through computers inside The current domain, otherwise we assume that we want to get the information from The Database
        If Not HasData(strQuery, IIf((ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess), CurrentPath("NTFSSAMain.lst"), _
            ADConnectionManager.GetSQLDBName())) Then

            'code for populating the database

            'create arkinfo object
            objARK = CreateObject("NTFSSecSuiteSupport.ARKInfo")

            ' Points the component at the same log file that WriteToLog appends to.
            objARK.ErrorLogFileName = (CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"))

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'passing the flag if we are in a MDB version
                objARK.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                'passing the flag if we are in a MDB version
                objARK.IsMDB = False

                ' The condition 1=2 matches no rows. This yields an empty recordset carrying the
                ' table's columns, which is handed to the component below.
                If GetSQLRecordSet(objSQLCN, objSQLRS, ADConnectionManager.GetSQLDBName(), "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where 1=2") = False Then
                    Exit Function
                End If

                objARK.rsSQLConnct = objSQLRS

            End If

            objARK.GetComputersInDomain(strDomain, CurrentPath("NTFSSAMain.lst"), C_USE_COMPUTER_NAME)


            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' The SQL objects are needed only while the component runs, so they are closed
                ' right after GetComputersInDomain returns.
                CloseRecordsetEx(objSQLRS)
                CloseDBConnectionEx(objSQLCN)
            End If

            objARK = Nothing

        End If

        'Checking For The Numberof computers in the current Domain

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            objConntmp = CreateObject("ADODB.Connection")
            objRstmp = CreateObject("ADODB.Recordset")

            OpenConnection(objConntmp, CurrentPath("NTFSSAMain.lst"))
            ' The Access path reads tblServers directly with a forward-only, read-only,
            ' client-side cursor.
            OpenRecordSet(objRstmp, "Select * from tblServers where [Domain Name]='" & Replace(strDomain, "'", "''") & "' and [Server Type]='DC'", objConntmp, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            If OpenDBConnectionEx(objConntmp, ADConnectionManager.GetSQLDBName()) Then

                OpenRecordsetEx(objConntmp, objRstmp, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where [Domain Name]='" & Replace(strDomain, "'", "''") & "'" & " and [Server Type]='DC'")

            End If

        End If


        i = 0

        If ABWithRoot And ANodeDomain IsNot Nothing Then
            ' If there are no rows, the domain node's existing first child is relabelled as an
            ' error placeholder. Otherwise that child is removed and one node per host is added.
            ' Each key is "D", the domain, a backslash and the host, so domain CORP with host DC01
            ' gives DCORP\DC01.
            If objRstmp.EOF Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            Else
                ANodeDomain.Nodes(0).Remove()
                While Not objRstmp.EOF
                    ObjRoot = ANodeDomain.Nodes.Add("D" & ANodeDomain.Text & "\" & objRstmp("Host Name").value, objRstmp("Host Name").value, AStr_SelPict, AStr_SelPict)
                    If ABWithSelectedPicture Then
                        ObjRoot.SelectedImageKey = "greencomputersel"
                    End If
                    objRstmp.MoveNext()
                End While
            End If
        Else
            'clearing The nodes Of the tree
            ATree.Nodes.Clear()
            If objRstmp.EOF Then
                ATree.Nodes.Add(Key:="", Text:="No Servers/Workstations found", ImageKey:="domainerror")
            Else
                While Not objRstmp.EOF

                    ObjRoot = ATree.Nodes.Add("D" & strDomain & "\" & objRstmp("Host Name").Value, objRstmp("Host Name").Value, AStr_SelPict, AStr_SelPict)
                    If ABWithSelectedPicture Then
                        ObjRoot.SelectedImageKey = "greencomputersel"
                    End If
                    objRstmp.MoveNext()

                End While
            End If
        End If

Exit_Handler:


        ' Both the normal path and the error path (through Resume) reach this point. The close
        ' routines are chosen to match the back end that opened the objects.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objRstmp)
            CloseConnection(objConntmp)
        Else
            CloseRecordsetEx(objRstmp)
            CloseDBConnectionEx(objConntmp)
        End If

        Exit Function

Handler_Error:

        Call WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainOnlyDC")
        Resume Exit_Handler

    End Function

    ''' <summary>
    ''' Adds an item whose key and text come from cell 0. Cell 1 becomes the text of a subitem and
    ''' cell 2 its Tag. A newly added ListViewItem holds only itself as SubItems(0), so the Else
    ''' branch, which inserts at index 1, is the usual case. A cell with a Nothing value raises an
    ''' exception, because this routine has no error handler.
    ''' </summary>
    Public Sub AddSelectedRowsToListView(ByRef objlistview As System.Windows.Forms.ListView, ByRef row As System.Windows.Forms.DataGridViewRow)

        Dim lvItem As ListViewItem

        lvItem = objlistview.Items.Add(row.Cells(0).Value.ToString, row.Cells(0).Value.ToString, "")

        If lvItem.SubItems.Count > 1 Then
            lvItem.SubItems.Item(0).Text = row.Cells(1).Value.ToString
            lvItem.SubItems.Item(0).Tag = row.Cells(2).Value.ToString
        Else
            Dim subitem As New ListViewItem.ListViewSubItem

            subitem.Text = row.Cells(1).Value.ToString
            subitem.Tag = row.Cells(2).Value.ToString
            lvItem.SubItems.Insert(1, subitem)
        End If
    End Sub

    ''' <summary>
    ''' Print writes without a line break, so the date, the time and the entry all go on one line.
    ''' The format is "MM-DD-YYYY HH:MM:SS", three spaces, "object-function", a tab, the number, a
    ''' tab and the message.
    ''' </summary>
    Public Sub WriteToLog(ByVal aErrorNumber As Integer, ByVal aErrorMessage As String, ByVal aObjectName As String, ByVal aFunctionName As String)

        On Error GoTo Handler_Error

        Dim iFileNumber As Short
        Dim iSpace As Short

        iFileNumber = 0


        ' Runs before the file is opened so a new log file starts with its header.
        Call InitLog()

        iFileNumber = FreeFile()

        FileOpen(iFileNumber, CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), OpenMode.Append)
        '**** Top line indicates the date Of error
        iSpace = 90 - Len(aObjectName & "-" & aFunctionName)
        Print(iFileNumber, Format(Month(Now), "0#") & "-" & Format(DateAndTime.Day(Now), "0#") & "-" & Format(Year(Now), "####"))
        '*** Next Line indicates time And Module In Which Error occured
        Print(iFileNumber, " " & Format(Hour(Now), "0#") & ":" & Format(Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))

        '*** Next Line contains the function & error code seperated by tab
        PrintLine(iFileNumber, Space(3) & aObjectName & "-" & aFunctionName & vbTab & aErrorNumber & vbTab & aErrorMessage)

Exit_Handler:

        ' The file is closed only if a file number was obtained. The error handler resumes here,
        ' so a failure while logging is never raised to the caller.
        If iFileNumber <> 0 Then

            FileClose(iFileNumber)

        End If

        Exit Sub

Handler_Error:
        Resume Exit_Handler

End Sub

''' <summary>
''' Opening in Append mode creates the file when it is absent. The header is written only when Dir
''' returned an empty name before the open, so isFileExists is True when the file did not exist.
''' Resume Next lets any failure pass silently.
''' </summary>
Sub InitLog()

    On Error Resume Next

    Dim iFileNumber As Short
    Dim isFileExists As Boolean

    iFileNumber = FreeFile()

    isFileExists = (Len(Dir(CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"))) = 0) ' for checking if file exist

    FileOpen(iFileNumber, CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), OpenMode.Append)

    If isFileExists Then
        PrintLine(iFileNumber, Space(24) & "Pelvera NTFS Security Management Suite" & Space(1) & "v2.4")
        PrintLine(iFileNumber, "-----------------------------------------------------------------------------------------------------------")
        PrintLine(iFileNumber, CopyRight)
        PrintLine(iFileNumber, "-----------------------------------------------------------------------------------------------------------")
        PrintLine(iFileNumber, "Current Computer   : " & Environ("COMPUTERNAME"))
        PrintLine(iFileNumber, "Operating System : " & My.Computer.Info.OSFullName)
        PrintLine(iFileNumber, "-----------------------------------------------------------------------------------------------------------")

    End If

    FileClose(iFileNumber)

End Sub

''' <summary>
''' Counts the rows in strTableName, filtered by strCondition when that is not empty. For example,
''' "tblServers" with "[Server Type]='DC'" builds "Select distinct count(*) as Field1 from
''' tblServers Where [Server Type]='DC'". Both strings are inserted verbatim, so callers must pass
''' valid SQL with any values already quoted. It returns 0 when there is no connection or no row,
''' and -1 on error.
''' </summary>
Public Function GetRecordCount(ByVal strTableName As String, ByVal strDatabase As String, ByVal strCondition As String) As Integer


    On Error GoTo Handler_Error

    Dim objCN As Object = Nothing
    Dim objRS As Object = Nothing
    Dim lRecCount As Integer

    lRecCount = 0

    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
        objCN = CreateObject("ADODB.Connection")
        objRS = CreateObject("ADODB.RecordSet")

        If OpenConnection(objCN, strDatabase) = True Then

            ' Execute returns its own recordset, which replaces the one created just above.
            objRS = objCN.Execute("Select distinct count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))

            If Not objRS Is Nothing Then
                ' Any nonzero State, meaning the recordset is open, counts as True here.
                If (objRS.State) Then
                    If Not (objRS.EOF) Then
                        lRecCount = objRS("Field1").Value
                    End If
                    CloseRecordset(objRS)
                End If
            End If
            CloseConnection(objCN)
        End If


    ElseIf OpenDBConnectionEx(objCN, strDatabase) = True Then

        objRS = objCN.Execute("Select distinct count(*) as Field1 from " & strTableName & IIf(Len(strCondition) > 0, " Where " & strCondition, ""))

        If Not objRS Is Nothing Then
            If (objRS.State) Then
                If Not (objRS.EOF) Then
                    lRecCount = objRS("Field1").Value
                End If
                CloseRecordsetEx(objRS)
            End If
        End If

        CloseDBConnectionEx(objCN)

    End If

Exit_Handler:

    ' The result is assigned here so that both the normal path and the error path return the
    ' current lRecCount.
    GetRecordCount = lRecCount

    If Not objCN Is Nothing Then
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(objCN)
        Else
            CloseDBConnectionEx(objCN)
        End If
    End If


    If Not objCN Is Nothing Then
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objRS)
        Else
            CloseRecordsetEx(objRS)
        End If
    End If

    Exit Function

Handler_Error:

    Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "GetRecordCount")

    ' Using -1 keeps a failure distinct from a genuine count of 0.
    lRecCount = -1

    Resume Exit_Handler

End Function

End Module
