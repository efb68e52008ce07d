' Gathers the servers and domains of the scan profile selected in ReportComboBox into parallel
' by-reference arrays of names, user names and passwords. It also writes checked tree-view entries
' or profile entries as report configuration rows, checks each server's report status, and builds
' the user/group list for enumeration. Every database step branches on
' ADConnectionManager.BackEndDatabase to pick Access or SQL Server table names and open/close
' calls. The two gathering methods grow their arrays with a caller-held running counter and then
' call ADTableZap, which clears configuration rows whose TaskName is null. Failures in those
' methods are logged rather than raised.
Imports System.Data.OleDb
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.NTFSManager.Analyser
Imports System.ComponentModel
Imports Pelvera.Windows


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form

    ' This Method is designed to fetch the servers
    ' under the given domain
    Public Sub GetProfCompForNotDomReports(ByRef varServer As Object, ByRef varDomain As Object, ByRef iServerCounter As Int16, ByRef iDomainCounter As Int16, ByRef varServerUserName As Object, ByRef varServerPassword As Object)
        Dim dmList As New List(Of String)
        Try
            Dim varAdDomList As Object
            varAdDomList = New Object
            Dim varAdCompList As Object
            varAdCompList = New Object
            Dim varDom As Object
            Dim varComp As Object



            ' Proceeds only when the lookup succeeds; it fills varAdDomList with the domains of
            ' the profile named by the combo box's selected item.
            If NtfsSecurityReports.ReportHelpers.GetDomainListForScanProfile(ReportComboBox.SelectedItem.ToString, varAdDomList, varAdCompList) Then
                If Not varAdDomList Is Nothing Then
                    For Each varDom In varAdDomList
                        Dim varAdcList As Object = New Object
                        Dim varAdUserList As Object = New Object
                        NtfsSecurityReports.ReportHelpers.GetComputerListForScanProfile(ReportComboBox.SelectedItem.ToString, varDom, varAdcList, varAdUserList)
                        For Each varComp In varAdcList
                            ' The counter is raised before ReDim Preserve, so the upper bound
                            ' equals the counter and the new item goes at counter minus one.
                            ' Starting from 0, the counter becomes 1, the arrays get bounds 0 to
                            ' 1, index 0 is filled, and one spare last slot remains. The three
                            ' arrays stay matched by index.
                            iServerCounter = iServerCounter + 1
                            ReDim Preserve varServer(iServerCounter)
                            ReDim Preserve varServerUserName(iServerCounter)
                            ReDim Preserve varServerPassword(iServerCounter)
                            Dim strTName As String = String.Empty
                            Dim strTPass As String = String.Empty
                            ' Servers are stored in UNC form, so SRV1 becomes \\SRV1. Credentials
                            ' are looked up for the owning domain, so every computer of one domain
                            ' gets that domain's user name and password.
                            varServer(iServerCounter - 1) = "\\" & varComp
                            NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(CStr(varDom), strTName, strTPass)
                            varServerUserName(iServerCounter - 1) = strTName
                            varServerPassword(iServerCounter - 1) = strTPass
                        Next varComp


                    Next varDom
                End If
            End If

            ' Runs once, after all domains are walked, and clears report configuration rows that
            ' have no task name.
            ADTableZap(varServer)

        Catch ex As Exception
            ' The Err object reflects the caught exception. Nothing is rethrown, so callers keep
            ' whatever entries were filled before the failure.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "GetProfCompForNotDomReports")

        End Try
    End Sub

    'This procedure deletes the entries made based on the 
    ' form UniqueID 
    Public Sub ADTableZap(ByRef varContentHolder As Object)

        Try


            ' Access deletes from tblReportConfig in the Reports database. SQL Server builds the
            ' table name from the SQL table prefix, the Reports resource name and tblReportConfig,
            ' then applies the same null-TaskName filter. For any other back end neither branch
            ' runs.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.ReportHelpers.DeleteTableRows("tblReportConfig", NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                NtfsSecurityReports.ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName & NtfsSecurityReports.StartupModule.GObj_DataHandler.GetTableResName("Reports") & "tblReportConfig]", NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Reports"), "[TaskName] is null")
            End If


            ' Strips "Report" from the key and converts the remainder, so "Report4" gives 4. A
            ' remainder that isn't numeric throws, and the Catch logs it.
            Dim ReportID As Int16 = Replace(_reportSelection.ReportKey, "Report", "")

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "ADTableZap")

        End Try
    End Sub

    ' This procedure is used to place the required values 
    ' in varServer true array for the 
    ' subsequent copying purpose in the scanning process.
    Private Sub SaveReportDetails(ByRef Arry As String, ByRef Match As Boolean, Optional ByRef varScanProfile As Object = Nothing)
        Dim iCounter As Int16
        Dim rst As Object = Nothing
        Dim con As Object = Nothing
        Dim ConObj As Boolean = False
        ' Opens a connection for the active back end. If it fails to open, or the back end is
        ' neither Access nor SQL Server, ConObj stays False and nothing is written.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            con = CreateObject("ADODB.Connection")
            ConObj = NtfsSecurityReports.ReportHelpers.OpenConnection(con, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Reports"))


        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            If NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(con, ADConnectionManager.GetSQLDBName) Then
                ConObj = True
            End If
        End If


        If ConObj Then
            Try
            ' Access reads tblReportConfig through a dynamic, pessimistically locked cursor, so
            ' AddNew/Update can append rows. SQL Server reads the BR-prefixed table through
            ' OpenRecordsetEx.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rst = CreateObject("ADODB.Recordset")
                NtfsSecurityReports.ReportHelpers.OpenRecordSet(rst, "select * from tblReportConfig", con, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenDynamic, NtfsSecurityReports.ReportHelpers.LockTypes.adLockPessimistic)
            Else
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    OpenRecordsetEx(con, rst, "select * from [" & ADConnectionManager.GetSQLTablesName & "BRtblReportConfig]")
                End If
            End If


            Dim ObjTv As TreeView
            Dim iReportLevel As Int16
            If Match AndAlso ObjTv IsNot Nothing Then
                For iCounter = 0 To ObjTv.Nodes.Count - 1
                    If ObjTv.Nodes(iCounter).Checked Then
                        rst.AddNew()
                        ' Below report level 100, Detail gets the whole node text. From 100 up, a
                        ' node with a non-empty Tag keeps only the text after the first backslash,
                        ' so DOM\alice becomes alice.
                        If iReportLevel < 100 Then
                            rst("Detail") = ObjTv.Nodes(iCounter).Text
                        Else
                            If ObjTv.Nodes(iCounter).Tag = "" Then
                                rst("Detail") = ObjTv.Nodes(iCounter).Text
                            Else
                                rst("Detail") = Mid(ObjTv.Nodes(iCounter).Text, InStr(ObjTv.Nodes(iCounter).Text, "\") + 1)
                            End If
                        End If
                        rst("ReportID") = Arry
                        rst.Update()
                    End If
                Next iCounter
            End If
            ' This portion of the code gets control after the
            ' scanned servers are matched with the Domain names
            ' in the tree view. Here the servers and domains are given the
            ' Boolean value 'true'
            If IsNothing(varScanProfile) Then
                ' Walks the tree: a checked domain writes one row, and its computers are not
                ' visited. Otherwise each checked computer writes its own row, and every row
                ' carries ReportID = Arry.
                Dim DomNode As TreeNode
                Dim CompNode As TreeNode
                DomNode = Me.tvwDomServers.Nodes(0)
                Do Until DomNode Is Nothing
                    CompNode = DomNode.FirstNode()
                    If DomNode.Checked Then
                        rst.AddNew()
                        rst("Detail1") = DomNode.Text
                        rst("ReportID") = Arry
                        rst.Update()
                    Else
                        Do Until CompNode Is Nothing
                            If CompNode.Checked Then
                                rst.AddNew()
                                rst("Detail1") = CompNode.Text
                                rst("ReportID") = Arry
                                rst.Update()
                            End If
                            ' Code to check for Servers and Users under the
                            ' Servers in the tree view
                            If CompNode.Nodes.Count > 0 Then
                                ' Nodes under a computer are examined whether or not that computer
                                ' was checked, so a computer and its children can both produce
                                ' rows.
                                Dim SerNode As TreeNode
                                For Each SerNode In CompNode.Nodes
                                    If SerNode.Checked Then
                                        rst.AddNew()
                                        rst("Detail1") = SerNode.Text
                                        rst("ReportID") = Arry
                                        rst.Update()
                                    End If
                                Next
                            End If
                            CompNode = CompNode.NextNode
                        Loop
                    End If
                    ' The outer loop ends when the last domain's NextNode returns Nothing; the
                    ' inner computer loop ends the same way.
                    DomNode = DomNode.NextNode
                Loop
            Else
                ' Profile path: empty entries are skipped and every backslash is removed, so
                ' \\SRV1 is stored as SRV1 in Detail1.
                For iCounter = 0 To UBound(varScanProfile)
                    If varScanProfile(iCounter) <> "" Then
                        rst.AddNew()
                        rst("Detail1") = Replace(CStr(varScanProfile(iCounter)), "\", "")
                        rst("ReportID") = Arry
                        rst.Update()
                    End If
                Next iCounter
            End If
            Finally
            ' Closing follows the same back-end choice as opening. Finally runs even when a write
            ' fails, but with no Catch the exception still reaches the caller.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.ReportHelpers.CloseRecordset(rst, True)
                NtfsSecurityReports.ReportHelpers.CloseConnection(con)

            Else
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(rst)
                    NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(con)
                End If
            End If
            End Try
        End If
    End Sub

    ' This method is designed to fetch the Servers under the.
    ' given domain
    Public Sub GetDomServerForEnumeration(ByRef varServer As Object, ByRef varDomain As Object, ByRef varAdServerList As Object, ByRef iServerCounter As Int16, ByRef iDomainCounter As Int16, ByRef varDomUserName As Object, ByRef varDomPass As Object, ByRef varServerUserName As Object, ByRef VarServerPassword As Object)


        Try
            ' Mode 0 fills only the domain arrays, with credentials, and returns. Mode 1 branches
            ' on the report key. Any other mode leaves every array as passed.
            If ADConnectionManager.EnumerationMode = 0 Then


                Dim i As Integer
                Dim varAdDomList As Object
                varAdDomList = New Object
                Dim varAdCompList As Object
                varAdCompList = New Object
                Dim strDName As String
                Dim strDPass As String

                NtfsSecurityReports.ReportHelpers.GetDomainListForScanProfile(ReportComboBox.SelectedItem.ToString, varAdDomList, varAdCompList)


                ' varAdCompList is used here as the number of domains returned, indexing
                ' varAdDomList from 0.
                For i = 0 To varAdCompList - 1

                    ' Uses the same growth rule as the server arrays: the counter is raised first
                    ' and the domain is written at counter minus one. This leaves varDomain,
                    ' varDomUserName and varDomPass each with one empty last slot.
                    iDomainCounter = iDomainCounter + 1
                    ReDim Preserve varDomain(iDomainCounter)
                    ReDim Preserve varDomUserName(iDomainCounter)
                    ReDim Preserve varDomPass(iDomainCounter)

                    strDName = String.Empty
                    strDPass = String.Empty
                    varDomain(iDomainCounter - 1) = varAdDomList(i)
                    NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(varAdDomList(i), strDName, strDPass)
                    varDomUserName(iDomainCounter - 1) = strDName
                    varDomPass(iDomainCounter - 1) = strDPass
                Next i

                ADTableZap(varDomain)

                ' Returning inside Try skips the mode-1 branch.
                Return


            ElseIf ADConnectionManager.EnumerationMode = 1 Then

                ' For Report1 and Report4 only domain names are collected, with no credentials.
                If _reportSelection.ReportKey = "Report1" Or _reportSelection.ReportKey = "Report4" Then

                    Dim varAdDomList As Object
                    varAdDomList = New Object
                    Dim varAdCompList As Object
                    varAdCompList = New Object
                    NtfsSecurityReports.ReportHelpers.GetDomainListForScanProfile(ReportComboBox.SelectedItem.ToString, varAdDomList, varAdCompList)


                    For i As Integer = 0 To varAdCompList - 1
                        iDomainCounter = iDomainCounter + 1
                        ReDim Preserve varDomain(iDomainCounter)
                        varDomain(iDomainCounter - 1) = varAdDomList(i)
                    Next
                    ADTableZap(varDomain)
                Else
                    Dim varAdcList As Object
                    varAdcList = New Object
                    Dim varAdUserList As Object
                    varAdUserList = New Object
                    Dim arr As List(Of String) = New List(Of String)
                    ' arr receives the profile's computer names. varAdServerList is rebuilt to
                    ' exactly arr.Count entries in UNC form, so three names give bounds 0 to 2,
                    ' and an empty list gives bound -1, a zero-length array.
                    NtfsSecurityReports.ReportHelpers.GetComputerListView(ReportComboBox.SelectedItem.ToString, arr)
                    ' Retrieve total server name count for the selected profile
                    Dim intCount As Long
                    intCount = arr.Count
                    ReDim varAdServerList(intCount - 1)
                    ReDim Preserve varDomain(iDomainCounter)
                    Dim i As Integer
                    For i = 0 To arr.Count - 1
                        varAdServerList(i) = "\\" & arr(i).ToString
                    Next i


                    ' Without Preserve, this ReDim replaces varDomain with a fresh array of the
                    ' same upper bound, dropping the values just preserved.
                    ReDim varDomain(iDomainCounter)

                    Dim varDoms As Object
                    varDoms = New Object
                    Dim varCompList As Object
                    varCompList = New Object
                    Dim x As Int32
                    NtfsSecurityReports.ReportHelpers.GetDomainListForScanProfile(ReportComboBox.SelectedItem.ToString, varDoms, varCompList)
                    ' varCompList and varUserList serve as counts here. For each domain index x, y
                    ' runs over the first varUserList entries of varCList.
                    For x = 0 To varCompList - 1
                        Dim varCList As Object
                        varCList = New Object
                        Dim varUserList As Object
                        varUserList = New Object
                        NtfsSecurityReports.ReportHelpers.GetComputerListForScanProfile(ReportComboBox.SelectedItem.ToString, varDoms(x), varCList, varUserList)
                        Dim y As Integer
                        For y = 0 To varUserList - 1
                            iServerCounter = iServerCounter + 1
                            ReDim Preserve varServer(iServerCounter)
                            ReDim Preserve varServerUserName(iServerCounter)
                            ReDim Preserve VarServerPassword(iServerCounter)
                            ' Names are taken as returned, without the "\\" prefix the other
                            ' gather paths add, and paired with the domain's credentials.
                            varServer(iServerCounter - 1) = varCList(y).ToString
                            Dim strTempDomain As String = String.Empty
                            Dim strTempDompass As String = String.Empty
                            NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(varDoms(x), strTempDomain, strTempDompass)
                            varServerUserName(iServerCounter - 1) = strTempDomain
                            VarServerPassword(iServerCounter - 1) = strTempDompass
                        Next y
                    Next x

                    ' The server list is passed here; the domain arrays filled above are left with
                    ' their collected entries.
                    ADTableZap(varAdServerList)
                End If
            End If


        Catch ex As Exception
            ' Any failure in either mode is logged under this method's name; partially filled
            ' arrays are kept.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "GetDomServerForEnumeration")

        End Try
    End Sub

    ' This function is called to find if a selected report entry
    ' was updated or not.
    Private Function AnyNodeMissingStatus(ByRef NodeObj As TreeNode, ByRef ReportName As String, ByRef strTaskName As String) As Boolean

        ' Becomes True at the first child of NodeObj that has no matching status row. It stays
        ' False when every child has one or NodeObj has no children.
        Dim bFound As Boolean
        Dim SelectString As String = String.Empty
        bFound = False
        Dim textString As TreeNode
        Dim strReportName As String
        Dim strReportUser As String

        ' The report name is the text after the first hyphen, so "Task-Perm" gives "Perm". With no
        ' hyphen, InStr returns 0 and the whole name is kept.
        strReportName = Mid(ReportName, InStr(ReportName, "-") + 1)
        If NodeObj.GetNodeCount(False) > 0 Then
            textString = NodeObj.FirstNode
            Do Until textString Is Nothing
                ' The server part is the text after the first backslash, so DOM\SRV1 gives SRV1.
                ' Without a backslash, the first character is dropped.
                If InStr(textString.Text, "\") <> 0 Then
                    strReportUser = Mid(textString.Text, (InStr(textString.Text, "\") + 1))
                Else
                    strReportUser = Mid(textString.Text, 2)
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Both queries match [Src] against the server in UNC form, such as \\SRV1,
                    ' plus the report name, with values wrapped by mGlob.Quotes. SQL Server uses
                    ' the BR-prefixed status table.
                    SelectString = "Select * from tblStatus where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strReportUser) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    SelectString = "Select * from [" & ADConnectionManager.GetSQLTablesName & "BRtblStatus] where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strReportUser) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName)

                End If

                ' strTaskName is handed to HasData by reference along with the query; the first
                ' query without data stops the walk.
                If Not NtfsSecurityReports.ReportHelpers.HasData(SelectString, strTaskName) Then
                    bFound = True
                    Exit Do
                End If
                textString = textString.NextNode
            Loop
        End If
        AnyNodeMissingStatus = bFound
    End Function

    Private Sub InitializeEnumeration()
        ' Sets the shared data handler's resource and tab before the enumerator is given that same
        ' handler object.
        NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
        NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        Dim ob As New NTFSChangeAuditorAnalyser.Enumerator
        ob.GObj_DataHandler = NtfsSecurityReports.StartupModule.GObj_DataHandler
        Dim AllUsersGroupsNode As TreeNode
        Dim UserNodeText As String
        Dim varEnumArray As String()
        varEnumArray = Nothing

        ' The user/group list lives under the node keyed "dc". If that node is absent, only the
        ' handler settings take effect.
        AllUsersGroupsNode = Me.tvwSelected.Nodes.Item("dc")

        If Not AllUsersGroupsNode Is Nothing Then

            If AllUsersGroupsNode.GetNodeCount(False) > 0 Then
                ' The array is sized to the direct child count, so each child has a slot. With no
                ' children it stays Nothing.
                ReDim varEnumArray(AllUsersGroupsNode.GetNodeCount(False) - 1)
            End If

            Dim iCount As Int16 = 0
            Dim UserNode As TreeNode
            UserNode = AllUsersGroupsNode.FirstNode
            Do Until UserNode Is Nothing
                UserNodeText = UserNode.Text
                ' Account names lose any domain prefix, so DOM\alice becomes alice.
                If InStr(UserNodeText, "\") <> 0 Then
                    UserNodeText = Mid(UserNodeText, (InStr(UserNodeText, "\") + 1))
                End If
                varEnumArray(iCount) = UserNodeText
                UserNode = UserNode.NextNode
                iCount = iCount + 1
            Loop

            ' Makes sure the Enumerator database (Access) or its tables (SQL Server) are in place
            ' for the active back end.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If


        End If

        ' Drops the local references to the enumerator and the array once the checks are done.
        ob = Nothing
        varEnumArray = Nothing

    End Sub

End Class
End Namespace
