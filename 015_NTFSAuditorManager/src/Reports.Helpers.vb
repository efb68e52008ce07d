Option Strict Off
Option Explicit On
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class Reports

    ''' <summary>
    ''' Deletes the rows of a SQL Server table that match the condition (all rows when it is empty)
    ''' through a connection the caller keeps open. False when the delete fails.
    ''' </summary>
    Private Function ZapSQLTableWithConnection(ByVal objConnection As Object, ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean
        Try
            objConnection.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
            ZapSQLTableWithConnection = True
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Reports", "ZapSQLTableWithConnection")
        End Try
    End Function

    ''' <summary>
    ''' The custom column list as a select list: each comma-separated name in brackets, so
    ''' "Owner, [Folder Path]" gives "[Owner],[Folder Path]". A list already in that form comes
    ''' back unchanged.
    ''' </summary>
    Private Function mf_FormatCustomFields(ByVal strFields As String) As String
        Dim lstFields As New List(Of String)
        For Each strField As String In Split(strFields, ",")
            strField = Trim(strField)
            If strField <> "" Then lstFields.Add("[" & strField.Trim("["c, "]"c) & "]")
        Next
        mf_FormatCustomFields = Join(lstFields.ToArray(), ",")
    End Function

    ''' <summary>
    ''' The condition that keeps one report's rows apart where reports share a table: the user and
    ''' group reports write tbluser and are told apart by ReportID (as GetSQL reads them). Other
    ''' reports own their tables and get no condition.
    ''' </summary>
    Private Function ReportIdCondition(ByVal strReportID As String) As String
        Select Case strReportID
            Case "Report8", "Report9", "Report10", "Report11", "Report12", "Report13", "Report114", "Report15"
                Return " And ReportID = " & mGlob.Quotes(strReportID)
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Records that a source's collection for a report is done: the tblStatus row (Src,
    ''' ReportName) gets status "D" and the time, replacing an earlier row. strDbName is the Access
    ''' file or, with the SQL Server back end, the database; a status table or status of Nothing
    ''' means tblStatus and "D".
    ''' </summary>
    Private Sub SetCollectionStatus(ByVal strSrc As String, ByVal strReportName As String, ByVal strDbName As String, Optional ByVal strStatusTableName As String = Nothing, Optional ByVal strStatus As String = Nothing)
        Dim objConnection As Object = Nothing
        Dim objCommand As Object
        Dim blnSQLServer As Boolean = (ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer)
        If strStatusTableName Is Nothing Then strStatusTableName = "tblStatus"
        If strStatus Is Nothing Then strStatus = "D"
        Try
            If Not If(blnSQLServer, mGlob.OpenDBConnectionEx(objConnection, strDbName), mGlob.OpenConnection(objConnection, strDbName)) Then Exit Sub
            objCommand = CreateObject("ADODB.Command")
            objCommand.ActiveConnection = objConnection
            objCommand.CommandText = "Delete from [" & strStatusTableName & "] where Src = ? and ReportName = ?"
            objCommand.Parameters.Append(objCommand.CreateParameter("Src", 200, 1, 255, strSrc))
            objCommand.Parameters.Append(objCommand.CreateParameter("ReportName", 200, 1, 255, strReportName))
            objCommand.Execute()
            objCommand = CreateObject("ADODB.Command")
            objCommand.ActiveConnection = objConnection
            objCommand.CommandText = "Insert into [" & strStatusTableName & "] (Src, ReportName, ReportStatus, ReportDate) values (?, ?, ?, ?)"
            objCommand.Parameters.Append(objCommand.CreateParameter("Src", 200, 1, 255, strSrc))
            objCommand.Parameters.Append(objCommand.CreateParameter("ReportName", 200, 1, 255, strReportName))
            objCommand.Parameters.Append(objCommand.CreateParameter("ReportStatus", 200, 1, 2, strStatus))
            objCommand.Parameters.Append(objCommand.CreateParameter("ReportDate", 200, 1, 100, CStr(Now)))
            objCommand.Execute()
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Reports", "SetCollectionStatus")
        Finally
            If blnSQLServer Then mGlob.CloseDBConnectionEx(objConnection) Else mGlob.CloseConnection(objConnection)
        End Try
    End Sub


    ''' <summary>
    ''' The first row of an options table whose ReportID is strReportID and, when strFolderPath is
    ''' given, whose [Folder Path] is strFolderPath: in the Access file strDbName, or on SQL Server
    ''' in the table carrying the tables prefix and the run's timestamp. Nothing when there is no
    ''' such row or it can't be read. The caller closes objConnection (CloseOptionsRow).
    ''' </summary>
    Private Function OpenOptionsRow(ByVal strDbName As String, ByVal strTable As String, ByVal strReportID As String, ByVal strFolderPath As String, ByRef objConnection As Object) As Object
        Dim objCommand As Object
        Dim objRecordset As Object
        objConnection = Nothing
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If Not mGlob.OpenConnection(objConnection, strDbName) Then Return Nothing
            Else
                If Not mGlob.OpenDBConnectionEx(objConnection, strDbName) Then Return Nothing
                strTable = ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & strTable
            End If
            objCommand = CreateObject("ADODB.Command")
            objCommand.ActiveConnection = objConnection
            objCommand.CommandText = "SELECT * FROM [" & strTable & "] WHERE [ReportID] = ?" & If(strFolderPath Is Nothing, "", " AND [Folder Path] = ?")
            objCommand.Parameters.Append(objCommand.CreateParameter("ReportID", 200, 1, 50, strReportID))
            If strFolderPath IsNot Nothing Then objCommand.Parameters.Append(objCommand.CreateParameter("FolderPath", 201, 1, 65535, strFolderPath))
            objRecordset = objCommand.Execute()
            If objRecordset.EOF Then Return Nothing
            Return objRecordset
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Auditor-modglob", "OpenOptionsRow")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A "Y"/"N", Yes/No or "True"/"False" column of an options row; empty, or a column this
    ''' module's table lacks, counts as False.
    ''' </summary>
    Private Function OptionFlag(ByVal objRecordset As Object, ByVal strField As String) As Boolean
        Dim varValue As Object
        Try
            varValue = objRecordset(strField).Value
        Catch ex As Exception
            Return False
        End Try
        If IsDBNull(varValue) OrElse IsNothing(varValue) OrElse CStr(varValue) = "" OrElse CStr(varValue) = "N" Then Return False
        If CStr(varValue) = "Y" Then Return True
        Return CBool(varValue)
    End Function

    Private Sub CloseOptionsRow(ByRef objConnection As Object)
        If objConnection Is Nothing Then Exit Sub
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            mGlob.CloseConnection(objConnection)
        Else
            mGlob.CloseDBConnectionEx(objConnection)
        End If
    End Sub

    ''' <summary>
    ''' The vulnerability report's file and member options ([Include Files], [Include Member] of
    ''' tblFolderPermReportLevelOptions, "Y" or "N") for strReportID. Unchanged when not set.
    ''' </summary>
    Private Sub Enumerate_ParseFolder(ByVal strDbName As String, ByVal strReportID As String, ByRef blnIncludeFiles As Boolean, ByRef blnIncludeMember As Boolean)
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = OpenOptionsRow(strDbName, "tblFolderPermReportLevelOptions", strReportID, Nothing, objConnection)
        If objRecordset IsNot Nothing Then
            blnIncludeFiles = OptionFlag(objRecordset, "Include Files")
            blnIncludeMember = OptionFlag(objRecordset, "Include Member")
        End If
        CloseOptionsRow(objConnection)
    End Sub

    ''' <summary>
    ''' The chosen server or shared folder's row of tblSharedFoldersList: whether its sub-folders
    ''' are included, its folder level, its domain and whether all the server's shares are
    ''' enumerated (a server name rather than a UNC path). The domain stays as given when the row
    ''' names none.
    ''' </summary>
    Public Sub Shared_ParseDrivesInformation(ByVal varFolder As Object, ByVal strDbName As String, ByVal strReportID As String, ByRef blnIncludeSubFolders As Boolean, ByRef intFolderLevel As Short, ByRef strDomainName As String, ByRef blnIsShare As Boolean)
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = OpenOptionsRow(strDbName, "tblSharedFoldersList", strReportID, CStr(varFolder), objConnection)
        blnIncludeSubFolders = False
        intFolderLevel = 0
        blnIsShare = False
        If objRecordset IsNot Nothing Then
            blnIncludeSubFolders = OptionFlag(objRecordset, "Include subFolders")
            intFolderLevel = CShort(Val(objRecordset("Folder Level").Value & ""))
            If objRecordset("DomainName").Value & "" <> "" Then strDomainName = objRecordset("DomainName").Value & ""
            blnIsShare = OptionFlag(objRecordset, "IsEnumerateShare")
        End If
        CloseOptionsRow(objConnection)
    End Sub

    ''' <summary>
    ''' The chosen folder's sub-folder level options: up to, only on, after the level and leaf
    ''' nodes ("True"/"False"), the level and its suffix. The security-vulnerability reports
    ''' (231-240) keep them in tblVulnerabilitiesFolderLevels, the permission and search reports
    ''' in tblFolderLevelsBR.
    ''' </summary>
    Public Sub EnumerateFileDirectoryInfoGet(ByVal strDbName As String, ByVal strReportID As String, ByRef blnIncludeUpto As Boolean, ByRef blnIncludeOnlyOn As Boolean, ByRef blnIncludeAfter As Boolean, ByRef blnIncludeLeafNodes As Boolean, ByRef intSubFolderLevel As Short, ByRef strSuffixValue As String, ByVal varFolder As Object)
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = OpenOptionsRow(strDbName, If(Val(Replace(strReportID, "Report", "")) >= 231 And Val(Replace(strReportID, "Report", "")) <= 240, "tblVulnerabilitiesFolderLevels", "tblFolderLevelsBR"), strReportID, CStr(varFolder), objConnection)
        If objRecordset IsNot Nothing Then
            blnIncludeUpto = OptionFlag(objRecordset, "Include Upto")
            blnIncludeOnlyOn = OptionFlag(objRecordset, "Include OnlyOn")
            blnIncludeAfter = OptionFlag(objRecordset, "Include After")
            blnIncludeLeafNodes = OptionFlag(objRecordset, "Include LeafNodes")
            intSubFolderLevel = CShort(Val(objRecordset("Sub-Folder Levels").Value & ""))
            strSuffixValue = objRecordset("Suffix Value").Value & ""
        End If
        CloseOptionsRow(objConnection)
    End Sub

    ''' <summary>
    ''' The status ("D" done, "C" canceled) and date of the last run of strReportID for the folder
    ''' key strFolderPath, from tblStatus (on SQL Server [prefix + strResName + tblStatus]). Both
    ''' are empty when there is none.
    ''' </summary>
    Public Sub GetBuiltinReportStatus(ByVal strFolderPath As String, ByVal strReportID As String, ByVal strReportDBName As String, ByRef strStatus As String, ByVal strResName As String, Optional ByRef ReportDate As String = "")
        Dim objConnection As Object = Nothing
        Dim objCommand As Object
        Dim objRecordset As Object
        Dim strTable As String = "tblStatus"
        strStatus = String.Empty
        ReportDate = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If Not mGlob.OpenConnection(objConnection, strReportDBName) Then Exit Sub
            Else
                If Not mGlob.OpenDBConnectionEx(objConnection, strReportDBName) Then Exit Sub
                strTable = ADConnectionManager.GetSQLTablesName() & strResName & "tblStatus"
            End If
            objCommand = CreateObject("ADODB.Command")
            objCommand.ActiveConnection = objConnection
            objCommand.CommandText = "Select [ReportStatus],[ReportDate] from [" & strTable & "] where [ReportName]=? and [Folder Path]=?"
            objCommand.Parameters.Append(objCommand.CreateParameter("ReportName", 200, 1, 255, strReportID))
            objCommand.Parameters.Append(objCommand.CreateParameter("FolderPath", 201, 1, 65535, strFolderPath))
            objRecordset = objCommand.Execute()
            If Not objRecordset.EOF Then
                strStatus = objRecordset("ReportStatus").Value & ""
                ReportDate = objRecordset("ReportDate").Value & ""
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "modglob", "GetBuiltinReportStatus")
        Finally
            CloseOptionsRow(objConnection)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the start of a run: a done status row dated now for each chosen folder (the
    ''' trailing empty slot skipped), as SetReportStatus writes them.
    ''' </summary>
    Public Sub InsertTimeStampTable(ByVal strReportID As String, ByVal varFolders() As Object, ByVal strDbName As String)
        Dim strNow As String = Now.ToString()
        For Each varFolder As Object In varFolders
            If Not IsNothing(varFolder) AndAlso Trim(CStr(varFolder)) <> "" Then
                SetReportStatus(varFolder, strReportID, strDbName, , strNow)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The report's stored options for strReportID (tblFolderPermReportLevelOptions, "Y"/"N"):
    ''' hide identical permissions, include files, membership, SIDs and members. A column the
    ''' module's table lacks leaves the option False; the further flags callers pass have no
    ''' column in this version's table and are not read.
    ''' </summary>
    Public Sub GetReportSelectionOptions(ByVal strDbName As String, ByVal strReportID As String, ByRef blnHideIdenticalPermissions As Boolean, ByRef blnIncludeFiles As Boolean, ByRef blnIncludeMembership As Boolean, ByRef blnIncludeSID As Boolean, ByRef blnIncludeMember As Boolean, ByVal ParamArray varOtherOptions() As Object)
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = OpenOptionsRow(strDbName, "tblFolderPermReportLevelOptions", strReportID, Nothing, objConnection)
        blnHideIdenticalPermissions = False
        If objRecordset IsNot Nothing Then
            blnHideIdenticalPermissions = OptionFlag(objRecordset, "Hide Identical Permissions")
            blnIncludeFiles = OptionFlag(objRecordset, "Include Files")
            blnIncludeMembership = OptionFlag(objRecordset, "Include Membership")
            blnIncludeSID = OptionFlag(objRecordset, "Include SID")
            blnIncludeMember = OptionFlag(objRecordset, "Include Member")
        End If
        CloseOptionsRow(objConnection)
    End Sub

    ''' <summary>
    ''' Writes the status row of one scanned folder key: status ("D" done, or the text the caller
    ''' shows), the report window's handle and the date (on SQL Server in the run's tblstatus).
    ''' </summary>
    Public Sub UpdateStatus(ByVal strFolderPath As String, ByVal strReportName As String, ByVal strDbName As String, ByVal strReportStatus As String, ByVal strWindowHandle As String, ByVal strReportDate As String)
        Dim objConnection As Object = Nothing
        Dim objCommand As Object
        Dim strTable As String = "tblstatus"
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If Not mGlob.OpenConnection(objConnection, strDbName) Then Exit Sub
            Else
                If Not mGlob.OpenDBConnectionEx(objConnection, strDbName) Then Exit Sub
                strTable = ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblstatus"
            End If
            objCommand = CreateObject("ADODB.Command")
            objCommand.ActiveConnection = objConnection
            objCommand.CommandText = "insert into [" & strTable & "] ([Folder Path], [ReportName], [ReportStatus],[CurrentWindowHandle],[ReportDate]) values (?, ?, ?, ?, ?)"
            objCommand.Parameters.Append(objCommand.CreateParameter("FolderPath", 201, 1, 65535, strFolderPath))
            objCommand.Parameters.Append(objCommand.CreateParameter("ReportName", 200, 1, 255, strReportName))
            objCommand.Parameters.Append(objCommand.CreateParameter("ReportStatus", 200, 1, 2, strReportStatus))
            objCommand.Parameters.Append(objCommand.CreateParameter("CurrentWindowHandle", 200, 1, 255, strWindowHandle))
            objCommand.Parameters.Append(objCommand.CreateParameter("ReportDate", 200, 1, 100, strReportDate))
            objCommand.Execute()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "Reports", "UpdateStatus")
        Finally
            CloseOptionsRow(objConnection)
        End Try
    End Sub

    ''' <summary>
    ''' The grid header with a column for each of the report's criteria chosen in tblReportConfig
    ''' (Report1/2: the names of GetCriteria1, Report5/6: the details of GetCriteria2), each led by
    ''' a tab; strCaptions, when given, holds the caption shown for each criterion in the same order.
    ''' </summary>
    Private Function ApplyTranslationByChecking(ByVal strHeader As String, Optional ByVal strCaptions() As String = Nothing) As String
        Dim strText As String = strHeader
        Dim strCriteria() As String = Nothing
        Dim strColumnName As String = String.Empty
        Select Case Replace(objDataHandler.GStr_Tab, "Reports-", "")
            Case "Report1", "Report2"
                strCriteria = GetCriteria1
                strColumnName = "Name"
            Case "Report5", "Report6"
                strCriteria = GetCriteria2
                strColumnName = "Detail"
        End Select
        If strCriteria Is Nothing Then Return strText
        For intIndex As Integer = 0 To UBound(strCriteria)
            If mGlob.HasData("Select " & strColumnName & " from tblReportConfig where " & strColumnName & " = " & mGlob.Quotes(strCriteria(intIndex)), objDataHandler.DbName(".")) Then
                If strCaptions Is Nothing Then
                    strText = strText & vbTab & strCriteria(intIndex)
                Else
                    strText = strText & vbTab & strCaptions(intIndex)
                End If
            End If
        Next
        Return strText
    End Function
End Class

''' <summary>
''' The saved filter and column choice of the current view: tblFilter and tblCustomView of the
''' Filter database, for the DataHandler's domain, host and tab.
''' </summary>
Public Module ARK_Support

    ''' <summary>
    ''' The saved filter conditions in their order, as FilterForm stores them (the second and later
    ''' begin with their own "AND " or "OR  "), joined by spaces inside one pair of parentheses, so
    ''' an OR stays within the filter that the readers add with " And "; empty when none is saved.
    ''' </summary>
    Public Function GetFilter(ByVal objDataHandler As Object) As String
        Dim lstConditions As New List(Of String)
        For Each strValue As String In ReadViewSetting(objDataHandler, "Select [Conditions] from [tblFilter] where [STab] = ? and [Domain Name] = ? and [Host Name] = ? order by [Sno]")
            If Trim(strValue) <> "" Then lstConditions.Add(strValue)
        Next
        GetFilter = IIf(lstConditions.Count = 0, "", "(" & Join(lstConditions.ToArray(), " ") & ")")
    End Function

    ''' <summary>The saved column list of the view; empty when none is saved.</summary>
    Public Function GetCustom(ByVal objDataHandler As Object) As String
        GetCustom = ""
        For Each strValue As String In ReadViewSetting(objDataHandler, "Select [SFields] from [tblCustomView] where [STab] = ? and [Domain Name] = ? and [Host Name] = ?")
            If Trim(strValue) <> "" Then Return strValue
        Next
    End Function

    Private Function ReadViewSetting(ByVal objDataHandler As Object, ByVal strQuery As String) As List(Of String)
        Dim lstValues As New List(Of String)
        Dim objConnection As Object = Nothing
        Dim objCommand As Object
        Dim objRecords As Object = Nothing
        If objDataHandler Is Nothing Then Return lstValues
        Try
            If Not mGlob.OpenConnection(objConnection, objDataHandler.DbName("Filter")) Then Return lstValues
            objCommand = CreateObject("ADODB.Command")
            objCommand.ActiveConnection = objConnection
            objCommand.CommandText = strQuery
            objCommand.Parameters.Append(objCommand.CreateParameter("STab", 200, 1, 255, objDataHandler.GStr_Tab & ""))
            objCommand.Parameters.Append(objCommand.CreateParameter("Domain", 200, 1, 255, objDataHandler.GStr_Domain & ""))
            objCommand.Parameters.Append(objCommand.CreateParameter("Host", 200, 1, 255, objDataHandler.GStr_Host & ""))
            objRecords = objCommand.Execute()
            Do While Not objRecords.EOF
                lstValues.Add(objRecords.Fields(0).Value & "")
                objRecords.MoveNext()
            Loop
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "ARK_Support", "ReadViewSetting")
        Finally
            mGlob.CloseRecordset(objRecords, True)
            mGlob.CloseConnection(objConnection)
        End Try
        Return lstValues
    End Function

End Module
