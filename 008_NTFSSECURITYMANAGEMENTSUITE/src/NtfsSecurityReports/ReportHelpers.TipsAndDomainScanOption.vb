' Holds shared helpers for the manager and report forms: building a window caption from the
' current resource and tab, reading the taskbar height, reading and writing a show-tips flag,
' storing and reading a per-domain scan option, and counting checked child tree nodes. Each
' database routine branches on ADConnectionManager.BackEndDatabase; MS Access uses late-bound
' ADODB objects with OpenConnection and OpenRecordSet, while the other back end uses the Ex
' helpers and a bracketed table name built from GetSQLTablesName plus a resource prefix. In every
' database routine, On Error jumps to a handler that resumes at a cleanup label, so recordset and
' connection are closed on both the success and the failure path. SetDomainScanOption and
' GetDomainScanOption filter the same table on the same keys (domain, optional report, optional
' task), so a value stored with some arguments is read back by passing the same ones.
Imports System.Drawing.Drawing2D
Imports System.ServiceProcess
Imports Microsoft.Win32

Imports System.Security.AccessControl
Imports System.Runtime.InteropServices
Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.Drawing.Printing
Imports VB = Microsoft.VisualBasic
Imports System.Net.NetworkInformation
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Late-bound: AFrm must expose tabMode, tvwEnterprise, Text, Name and ReportHeaderName. The
    ''' caption is "&lt;resource label&gt; - &lt;selected tab text&gt;", optionally followed by "
    ''' (&lt;domain or host&gt;)".
    ''' </summary>
    Public Sub SetCaptionForManager(ByRef AFrm As Object, Optional ByRef ABForced As Boolean = False)
        With AFrm

            ' Selects the first tab when none is selected, because every caption branch below
            ' reads Selectedtab.Text and would fail on Nothing.
            If .tabMode.Selectedtab Is Nothing Then
                .tabMode.SelectedTab = .tabMode.tabpages(0)
            End If

            ' Three resources get a singular label by dropping the last character; "Users" and
            ' "Resources" get fixed labels, and any other resource name is used as it stands.
            If Gobj_Manager_DataHandler.GStr_Resource <> "SystemInfos" And Gobj_Manager_DataHandler.GStr_Resource <> "Registrys" And Gobj_Manager_DataHandler.GStr_Resource <> "EnvironmentInfos" Then

                If Gobj_Manager_DataHandler.GStr_Resource = "Users" Then
                    .Text = "Users and Groups - " & Trim(.tabMode.Selectedtab.Text)
                ElseIf Gobj_Manager_DataHandler.GStr_Resource = "Resources" Then
                    .Text = "Shares, Folders and Files - " & Trim(.tabMode.Selectedtab.Text)
                Else
                    .Text = Gobj_Manager_DataHandler.GStr_Resource & " - " & Trim(.tabMode.Selectedtab.Text)
                End If
            Else
                If Gobj_Manager_DataHandler.GStr_Resource = "SystemInfos" Then
                    ' Left with Len − 1 strips the trailing "s", e.g. "SystemInfos" becomes
                    ' "SystemInfo - " plus the tab text.
                    .Text = Left(Gobj_Manager_DataHandler.GStr_Resource, Len(Gobj_Manager_DataHandler.GStr_Resource) - 1) & " - " & Trim(.tabMode.Selectedtab.Text)
                Else
                    ' Only for "Registrys" and "EnvironmentInfos": when forced, the tab text is
                    ' blanked first, so the caption ends with "Registry - " or "EnvironmentInfo -
                    ' " and nothing after it.
                    If ABForced Then
                        .tabMode.Selectedtab.Text = ""
                    End If

                    .Text = Left(Gobj_Manager_DataHandler.GStr_Resource, Len(Gobj_Manager_DataHandler.GStr_Resource) - 1) & " - " & Trim(.tabMode.Selectedtab.Text)
                End If
            End If
            ' Taken before the domain or host suffix is appended, so the report header never
            ' carries the parenthesised part.
            .ReportHeaderName = .text

            If Not .tvwEnterprise.SelectedNode Is Nothing Then
                ' Runs before the suffix is built because the suffix reads GStr_Domain and
                ' GStr_Host from Gobj_Manager_DataHandler.
                SetDomain_Host(.tvwEnterprise, Gobj_Manager_DataHandler.GStr_Resource)

                If AFrm.Name <> "frmRegistry" Then
                    ' Len gives a number that IIf treats as a Boolean: any non-zero length picks
                    ' the domain, otherwise the host is used. The registry form below uses the
                    ' reverse preference, host first.
                    .Text = .Text & " (" & IIf(Len(Gobj_Manager_DataHandler.GStr_Domain), Gobj_Manager_DataHandler.GStr_Domain, Gobj_Manager_DataHandler.GStr_Host) & ")"
                Else
                    .Text = .Text & " (" & IIf(Len(Gobj_Manager_DataHandler.GStr_Host), Gobj_Manager_DataHandler.GStr_Host, Gobj_Manager_DataHandler.GStr_Domain) & ")"

                End If
            End If
        End With
    End Sub


    ''' <summary>
    ''' Returns False both when the shell call does not report 1 and when an error is raised; in
    ''' either case TaskBarHeight keeps the value the caller passed in.
    ''' </summary>
    Public Function GetTaskBarHeight(ByRef TaskBarHeight As Integer) As Boolean

        ' functions returns true if succeeded, false if faliend,
        ' return the taskbar height throgh the passed variable
        ' taskbarHeigth

        Dim abd As AppBarData

        On Error GoTo EH

        ' The structure size must be filled in before the call, since SHAppBarMessage reads cbSize
        ' from the structure it is given.
        abd.cbSize = Len(abd)

        If SHAppBarMessage(5, abd) = 1 Then
            GetTaskBarHeight = True
            ' Height comes from the returned bounds, e.g. Top 1040 and Bottom 1080 give 40.
            TaskBarHeight = abd.Bounds.Bottom - abd.Bounds.Top
        End If
        Exit Function
EH:
        GetTaskBarHeight = False

    End Function

    ''' <summary>
    ''' True only when the ShowTips column of the first row of tblTipSetting in the Filter database
    ''' holds "Y". It returns False when the connection or recordset fails to open, when the value
    ''' is anything else, and on any error. Errors are not logged here, unlike the routines below.
    ''' </summary>
    Public Function GetTipSetting() As Boolean

        Dim rsImport, conFilter As Object

        On Error GoTo EH1

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            conFilter = CreateObject("ADODB.Connection")

            rsImport = CreateObject("ADODB.Recordset")

            If OpenConnection(conFilter, GObj_DataHandler.DbName("Filter")) Then

                ' The dynamic, pessimistic cursor is only read from here; only the current row's
                ' ShowTips is examined.
                If (OpenRecordSet(rsImport, "Select * from [tblTipSetting]", conFilter, CursorTypes.adOpenDynamic, LockTypes.adLockPessimistic)) Then
                    GetTipSetting = rsImport("ShowTips").Value = "Y"
                    CloseRecordset(rsImport)
                End If

                CloseConnection(conFilter)
            End If

        Else
            conFilter = Nothing
            rsImport = Nothing
            If OpenDBConnectionEx(conFilter, GObj_DataHandler.SingleSQLDbName("Filter")) Then

                If mGlob.OpenRecordsetEx(conFilter, rsImport, ("Select * from [" & ADConnectionManager.GetSQLTablesName & GObj_DataHandler.GetTableResName("Filter") & "tblTipSetting]")) Then
                    GetTipSetting = rsImport("ShowTips").Value = "Y"
                    CloseRecordsetEx(rsImport)
                End If
                CloseDBConnectionEx(conFilter)
            End If


        End If
' Reached both by falling through after success and by Resume from EH1, so on the success path the
' close helpers run a second time on objects that were already closed above.
EH:

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(rsImport)
        Else
            CloseRecordsetEx(rsImport)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(conFilter)
        Else
            CloseDBConnectionEx(conFilter)
        End If
        Exit Function
EH1:
        GetTipSetting = False
        Resume EH
    End Function

    ''' <summary>
    ''' Writes "Y" or "N" into ShowTips. The UPDATE has no WHERE clause, so every row of
    ''' tblTipSetting gets the same value.
    ''' </summary>
    Public Sub SetTipSetting(ByRef blnTipSetting As Boolean)

        On Error GoTo EH1

        Dim conFilter As Object

        Dim rsImport As Object


        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            conFilter = CreateObject("ADODB.Connection")

            rsImport = CreateObject("ADODB.Recordset")

            If OpenConnection(conFilter, GObj_DataHandler.DbName("Filter")) Then

                ' adExecuteNoRecords tells ADO that no rows come back, so no recordset is built
                ' for the update.
                conFilter.Execute("Update [tblTipSetting] set ShowTips = '" & IIf(blnTipSetting, "Y", "N") & "'", , adExecuteNoRecords)
                CloseConnection(conFilter)
            End If

        Else
            conFilter = Nothing
            rsImport = Nothing

            If OpenDBConnectionEx(conFilter, GObj_DataHandler.SingleSQLDbName("Filter")) Then

                conFilter.Execute("Update [" & ADConnectionManager.GetSQLTablesName & GObj_DataHandler.GetTableResName("Filter") & "tblTipSetting] set ShowTips = '" & IIf(blnTipSetting, "Y", "N") & "'", , adExecuteNoRecords)
                CloseDBConnectionEx(conFilter)
            End If
        End If
EH:

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(rsImport)
        Else
            CloseRecordsetEx(rsImport)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(conFilter)
        Else
            CloseDBConnectionEx(conFilter)
        End If
        Exit Sub
EH1:
        ' The error is logged under the "mGlob" source name, then cleanup runs through EH.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetTipSetting")
        Resume EH

    End Sub

    ''' <summary>
    ''' Replace semantics: rows matching the key are deleted and one new row is inserted, so for an
    ''' exact key there is a single stored value.
    ''' </summary>
    Public Sub SetDomainScanOption(ByRef strDomainName As String, ByRef iScanOption As Short, Optional ByVal strReport As String = "", Optional ByVal strTaskName As String = "", Optional ByVal blnFromSchedule As Boolean = False)

        On Error GoTo EH1

        Dim blnOpenConn As Boolean

        Dim records As Object = Nothing, conLoad As Object = Nothing

        Dim blnOpenRecord As Boolean = False

        Dim strSQL As String

        strSQL = ""


        blnOpenConn = False

        blnOpenRecord = False

        Dim strTableName As String

        Dim strDBName As String

        Dim strresTableName As String = String.Empty

        ' blnFromSchedule switches to the TempScheduleInfo database, otherwise MANAGER_INFO_DB is
        ' used. On the non-Access back end the table name becomes "[" + tables prefix + resource
        ' prefix + "tblDomainScanOption]".
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If blnFromSchedule Then
                strTableName = "tblDomainScanOption"
                strDBName = GObj_DataHandler.DbName("TempScheduleInfo")
            Else
                strTableName = "tblDomainScanOption"
                strDBName = GObj_DataHandler.DbName(MANAGER_INFO_DB)
            End If

        Else

            If blnFromSchedule Then
                strresTableName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
                strTableName = "[" & ADConnectionManager.GetSQLTablesName & strresTableName & "tblDomainScanOption]"
                strDBName = GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
            Else
                strresTableName = GObj_DataHandler.GetTableResName(MANAGER_INFO_DB)
                strTableName = "[" & ADConnectionManager.GetSQLTablesName & strresTableName & "tblDomainScanOption]"
                strDBName = GObj_DataHandler.SingleSQLDbName(MANAGER_INFO_DB)
            End If

        End If


        ' Report and task filters are added only when non-empty. With both empty, the delete
        ' removes every row for the domain, including rows stored for specific reports or tasks.
        strSQL = "Delete from " & strTableName & " where [Domain Name] = " & Quotes(strDomainName)

        If Not ISEmpty(strReport) Then
            strSQL = strSQL & " And [Report Name] = " & Quotes(strReport)
        End If

        If Not ISEmpty(strTaskName) Then
            strSQL = strSQL & " And [TaskName] = " & Quotes(strTaskName)
        End If


        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            conLoad = CreateObject("ADODB.Connection")
            blnOpenConn = OpenConnection(conLoad, strDBName)

            If blnOpenConn Then
                records = CreateObject("ADODB.Recordset")
                ' "where 1=2" matches no rows, giving an empty recordset that carries the table's
                ' columns for AddNew without loading existing data.
                blnOpenRecord = OpenRecordSet(records, "Select * from " & strTableName & " where 1=2", conLoad, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
            End If

        Else

            blnOpenConn = OpenDBConnectionEx(conLoad, strDBName)

            If blnOpenConn Then
                blnOpenRecord = mGlob.OpenRecordsetEx(conLoad, records, ("Select * from " & strTableName & " where 1=2"))

            End If

        End If


        If blnOpenConn Then
            ' The delete runs before the insert, so the new row cannot sit next to an older row
            ' with the same key.
            conLoad.Execute(strSQL, , adExecuteNoRecords)

            If blnOpenRecord Then
                records.AddNew()
                records("Domain Name") = strDomainName
                records("Scan Option") = iScanOption
                ' Empty report or task names leave those columns unset on the new row rather than
                ' writing empty strings.
                If Not ISEmpty(strReport) Then
                    records("Report Name") = strReport
                End If
                If Not ISEmpty(strTaskName) Then
                    records("TaskName") = strTaskName
                End If
                records.Update()

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(records)
                Else
                    CloseRecordsetEx(records)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(conLoad)
            Else
                CloseDBConnectionEx(conLoad)
            End If
        End If
EH:

        CloseRecordset(records)
        CloseConnection(conLoad)
        Exit Sub
EH1:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "SetDomainScanOption")
        Resume EH
    End Sub


    ''' <summary>
    ''' Returns the Scan Option of the first row matching the domain and any non-empty task and
    ''' report filters. It returns 0 when nothing matches, when the connection or recordset fails to
    ''' open, or when an error occurs before the value is read.
    ''' </summary>
    Public Function GetDomainScanOption(ByRef strDomainName As String, Optional ByRef strReport As String = "", Optional ByVal strTaskName As String = "", Optional ByVal blnFromSchedule As Boolean = False) As Short

        On Error GoTo EH1

        Dim iScanOption As Short

        Dim conLoad As Object = Nothing, records As Object = Nothing

        Dim strSQL, strWhere As String

        Dim blnOpenConn, blnOpenRecord As Boolean

        Dim strTableName As String

        Dim strDBName As String

        Dim strresTableName As String = String.Empty

        blnOpenConn = False

        blnOpenRecord = False

        strWhere = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If blnFromSchedule Then
                strTableName = "tblDomainScanOption"
                strDBName = GObj_DataHandler.DbName("TempScheduleInfo")
            Else
                strTableName = "tblDomainScanOption"
                strDBName = GObj_DataHandler.DbName(MANAGER_INFO_DB)
            End If

        Else
            If blnFromSchedule Then
                strresTableName = GObj_DataHandler.GetTableResName("TempScheduleInfo")
                strTableName = "[" & ADConnectionManager.GetSQLTablesName & strresTableName & "tblDomainScanOption]"
                strDBName = GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")
            Else
                strresTableName = GObj_DataHandler.GetTableResName(MANAGER_INFO_DB)
                strTableName = "[" & ADConnectionManager.GetSQLTablesName & strresTableName & "tblDomainScanOption]"
                strDBName = GObj_DataHandler.SingleSQLDbName(MANAGER_INFO_DB)
            End If
        End If


        ' With an empty report or task, that column is not filtered, so when several rows exist
        ' for the domain the first one returned may belong to any report or task.
        strWhere = " where [Domain Name] = " & Quotes(strDomainName)

        If Not ISEmpty(strTaskName) Then
            strWhere = strWhere & " And [TaskName] = " & Quotes(strTaskName)
        End If

        If Not ISEmpty(strReport) Then
            strWhere = strWhere & " And [Report Name] = " & Quotes(strReport)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            conLoad = CreateObject("ADODB.Connection")

            blnOpenConn = OpenConnection(conLoad, strDBName)

            If blnOpenConn Then
                records = CreateObject("ADODB.Recordset")
                blnOpenRecord = OpenRecordSet(records, "Select * from " & strTableName & strWhere, conLoad, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            End If
        Else

            blnOpenConn = OpenDBConnectionEx(conLoad, strDBName)

            If blnOpenConn Then
                blnOpenRecord = mGlob.OpenRecordsetEx(conLoad, records, ("Select * from " & strTableName & strWhere))
            End If

        End If

        ' Default result for the no-row and open-failure cases.
        iScanOption = 0

        If blnOpenConn Then

            If blnOpenRecord Then
                If Not (records.EOF) Then
                    iScanOption = records("Scan Option").Value
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(records)
                Else
                    CloseRecordsetEx(records)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(conLoad)
            Else
                CloseDBConnectionEx(conLoad)
            End If

        End If
EH:

        ' Assigned at the cleanup label so that the error path, resumed here from EH1, still
        ' returns whatever iScanOption held.
        GetDomainScanOption = iScanOption
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(records)
        Else
            CloseRecordsetEx(records)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(conLoad)
        Else
            CloseDBConnectionEx(conLoad)
        End If
        Exit Function
EH1:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainScanOption")
        Resume EH

    End Function

    ''' <summary>
    ''' Counts only the direct children of ANode whose Checked is True; grandchildren are not
    ''' visited. For example, three children with two checked give 2. The result is a Short, and
    ''' iSelCount starts at 0 by default.
    ''' </summary>
    Public Function GetChildSelCount(ByRef ANode As System.Windows.Forms.TreeNode) As Short

        Dim Anode1 As System.Windows.Forms.TreeNode

        Dim iSelCount As Short

        Anode1 = ANode.FirstNode
        ' Walks siblings through NextNode until Nothing; a node without children leaves the loop
        ' at once and returns 0.
        Do Until Anode1 Is Nothing
            If Anode1.Checked Then iSelCount = iSelCount + 1
            Anode1 = Anode1.NextNode
        Loop
        GetChildSelCount = iSelCount

    End Function


End Module
End Namespace
