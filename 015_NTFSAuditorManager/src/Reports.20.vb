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
    ''' In AD enumeration mode (EnumMode 1) the domain reports 2, 3, 5, 6 and 7 select by server
    ''' (detail1 holds server names) instead of by domain. Other reports keep their FROM clause.
    ''' </summary>
    Public Sub GetADFromQuery(ByRef From As String)
        If String.Equals(Replace(objDataHandler.GStr_Tab, "Reports-", ""), "Report2") Then
            From = ""
            From = " From tblOSDetails,tblDomainMaster Where tblOSDetails.DomainName = tblDomainMaster.DomainName " & _
                    " And tblOSDetails.ServerName = tblDomainMaster.ServerName " & _
                    " And tblOSDetails.ServerName in " & _
                    " (Select detail1 from tblReportConfig Where detail1 <> null)"
        ElseIf String.Equals(Replace(objDataHandler.GStr_Tab, "Reports-", ""), "Report3") Then
            From = ""
            ' The OSType like 'Error%' terms keep servers whose collection failed in the result.
            From = " From tblDomainMaster Where ServerName in " & _
                    "(Select detail1 from tblReportConfig where detail1 is not null)" & _
                    " And ( OSType in (select name from tblReportConfig where name is not null) or OSType like 'Error%')"
        ElseIf String.Equals(Replace(objDataHandler.GStr_Tab, "Reports-", ""), "Report5") Then
            From = ""
            From = " From tblAppServers,tblDomainMaster Where tblAppServers.DomainName = tblDomainMaster.DomainName " & _
                    " And tblAppServers.ServerName = tblDomainMaster.ServerName " & _
                    " And ( OSType in (Select Name from tblReportConfig Where Name <> null) or OSType like 'Error%') And tblAppServers.ServerName in " & _
                    " (Select detail1 from tblReportConfig Where detail1 <> null)"

        ElseIf String.Equals(Replace(objDataHandler.GStr_Tab, "Reports-", ""), "Report6") Then
            From = ""
            From = " From tblService,tblDomainMaster Where tblService.DomainName = tblDomainMaster.DomainName " & _
                    " And tblService.ServerName = tblDomainMaster.ServerName" & _
                    " And ( OSType in (Select Name from tblReportConfig Where Name <> null) or OSType like 'Error%') And tblService.ServerName in" & _
                    " (Select detail1 from tblReportConfig Where detail1 <> null)"
        ElseIf String.Equals(Replace(objDataHandler.GStr_Tab, "Reports-", ""), "Report7") Then
            From = ""
            From = " From tblAudit,tblDomainMaster Where tblAudit.DomainName = tblDomainMaster.DomainName And" & _
                    " tblAudit.ServerName = tblDomainMaster.ServerName" & _
                    " And tblAudit.ServerName in (Select detail1 from tblReportConfig Where detail1 <> null) And" & _
                    " (Auditstatus in (Select detail from tblreportconfig where detail <> null) Or AuditStatus like 'Error%' or ostype like 'Error%') And" & _
                    " (OSType in (Select name from tblreportconfig where name <> null) or ostype like 'Error%')"
        End If
    End Sub

End Class

''' <summary>
''' The saved filter and column choice of the current view: tblFilter and tblCustomView of the
''' Filter database, for the DataHandler's domain, host and tab.
''' </summary>
Friend Module ARK_Support

    ''' <summary>The saved filter conditions, joined with " And "; empty when none is saved.</summary>
    Friend Function GetFilter(ByVal objDataHandler As DataHandler) As String
        Dim lstConditions As New List(Of String)
        For Each strValue As String In ReadViewSetting(objDataHandler, "Select [Conditions] from [tblFilter] where [STab] = ? and [Domain Name] = ? and [Host Name] = ? order by [Sno]")
            If Trim(strValue) <> "" Then lstConditions.Add("(" & strValue & ")")
        Next
        GetFilter = Join(lstConditions.ToArray(), " And ")
    End Function

    ''' <summary>The saved column list of the view; empty when none is saved.</summary>
    Friend Function GetCustom(ByVal objDataHandler As DataHandler) As String
        GetCustom = ""
        For Each strValue As String In ReadViewSetting(objDataHandler, "Select [SFields] from [tblCustomView] where [STab] = ? and [Domain Name] = ? and [Host Name] = ?")
            If Trim(strValue) <> "" Then Return strValue
        Next
    End Function

    Private Function ReadViewSetting(ByVal objDataHandler As DataHandler, ByVal strQuery As String) As List(Of String)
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
