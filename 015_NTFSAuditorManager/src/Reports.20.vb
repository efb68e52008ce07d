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
            objConnection.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , CShort(128))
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
    Private Function dr(ByVal strReportID As String) As String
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
    Private Sub AJr59Z(ByVal strSrc As String, ByVal strReportName As String, ByVal strDbName As String, Optional ByVal strStatusTableName As String = Nothing, Optional ByVal strStatus As String = Nothing)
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
            WriteToLog(Err.Number, ex.Message, "Reports", "AJr59Z")
        Finally
            If blnSQLServer Then mGlob.CloseDBConnectionEx(objConnection) Else mGlob.CloseConnection(objConnection)
        End Try
    End Sub

End Class

''' <summary>
''' The saved filter and column choice of the current view: tblFilter and tblCustomView of the
''' Filter database, for the DataHandler's domain, host and tab.
''' </summary>
Public Module ARK_Support

    ''' <summary>The saved filter conditions, joined with " And "; empty when none is saved.</summary>
    Public Function GetFilter(ByVal objDataHandler As Object) As String
        Dim lstConditions As New List(Of String)
        For Each strValue As String In ReadViewSetting(objDataHandler, "Select [Conditions] from [tblFilter] where [STab] = ? and [Domain Name] = ? and [Host Name] = ? order by [Sno]")
            If Trim(strValue) <> "" Then lstConditions.Add("(" & strValue & ")")
        Next
        GetFilter = Join(lstConditions.ToArray(), " And ")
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
