Option Strict Off
Option Explicit On
Imports NTFSSecurityManagementSuiteCommon

''' <summary>
''' The state of an earlier collection as the collectors record it: tblError holds the errors,
''' tblStatus one row per source (Src) and report with "C" (canceled) or "D" (done) and the date.
''' </summary>
Public Module ReportStatus

    ''' <summary>Status from the module's Access file ("Error", "NotCollected", "Canceled", "Done").</summary>
    Public Function GetReportStatus(ByVal AStr_Key As String, ByVal StatusOf As String, ByVal Astr_DbName As String, ByVal ABShowMessage As Boolean, ByVal strTableResName As String, ByRef ReportGeneratedDate As String) As String
        Return ReadStatus(AStr_Key, StatusOf, Astr_DbName, False, ABShowMessage, "tblError", "tblStatus", ReportGeneratedDate)
    End Function

    ''' <summary>Status from the named error and status tables of the SQL Server database.</summary>
    Public Function GetReportStatusWithTableName(ByVal AStr_Key As String, ByVal StatusOf As String, ByVal Astr_DbName As String, ByVal ABShowMessage As Boolean, ByVal strErrorTableName As String, ByVal strStatusTableName As String, ByRef ReportGeneratedDate As String) As String
        Return ReadStatus(AStr_Key, StatusOf, Astr_DbName, True, ABShowMessage, strErrorTableName, strStatusTableName, ReportGeneratedDate)
    End Function

    Private Function ReadStatus(ByVal AStr_Key As String, ByVal StatusOf As String, ByVal Astr_DbName As String, ByVal blnSQLServer As Boolean, ByVal ABShowMessage As Boolean, ByVal strErrorTableName As String, ByVal strStatusTableName As String, ByRef ReportGeneratedDate As String) As String
        Dim objConnection As Object = Nothing
        Dim objRecords As Object = Nothing
        Dim objCommand As Object
        ReadStatus = String.Empty
        Try
            If Not If(blnSQLServer, mGlob.OpenDBConnectionEx(objConnection, Astr_DbName), mGlob.OpenConnection(objConnection, Astr_DbName)) Then Return ReadStatus
            objCommand = CreateObject("ADODB.Command")
            objCommand.ActiveConnection = objConnection
            objCommand.CommandText = "Select count(*) from [" & strErrorTableName & "]"
            objRecords = objCommand.Execute()
            If Not objRecords.EOF AndAlso CInt(objRecords.Fields(0).Value) > 0 Then
                If ABShowMessage Then MsgBox("Errors were recorded while collecting the report data.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                Return "Error"
            End If
            objRecords.Close()
            objCommand = CreateObject("ADODB.Command")
            objCommand.ActiveConnection = objConnection
            objCommand.CommandText = "Select ReportStatus, ReportDate from [" & strStatusTableName & "] Where Src = ?" & IIf(StatusOf = "", "", " And ReportName = ?")
            objCommand.Parameters.Append(objCommand.CreateParameter("Src", 200, 1, 255, AStr_Key & ""))
            If StatusOf <> "" Then objCommand.Parameters.Append(objCommand.CreateParameter("ReportName", 200, 1, 255, StatusOf))
            objRecords = objCommand.Execute()
            If objRecords.EOF Then
                ReadStatus = "NotCollected"
                ReportGeneratedDate = "Not Collected"
            ElseIf objRecords.Fields("ReportStatus").Value & "" = "C" Then
                ReadStatus = "Canceled"
                ReportGeneratedDate = objRecords.Fields("ReportDate").Value & ""
            ElseIf objRecords.Fields("ReportStatus").Value & "" = "D" Then
                ReadStatus = "Done"
                ReportGeneratedDate = objRecords.Fields("ReportDate").Value & ""
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "ReportStatus", "ReadStatus")
            ReadStatus = "Error"
        Finally
            mGlob.CloseRecordset(objRecords, True)
            mGlob.CloseConnection(objConnection)
        End Try
    End Function

End Module
