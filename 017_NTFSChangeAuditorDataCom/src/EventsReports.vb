Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon

''' <summary>
''' Events report of the main program: moves the selected hosts' listener events into the dump
''' table of the event's family (4670 change, 4663 file, any other share) through
''' ReportStatusupdater, and leaves the report's query in SQLQuery.
''' </summary>
Public Class EventsReports
    Public Property EventID As String
    Public Property IsEntireDBSelected As Boolean
    Public Property FromDate As Date
    Public Property ToDate As Date
    Public Property AllHostShareSettings As List(Of HostShareSettings)
    Public Property SQLDBName As String
    Public Property ReportName As String
    Public Property MDBFileName As String
    Public Property SQLQuery As String

    Public Sub CollectData(ByVal parent As Form)
        Dim strPrefix As String = ""
        Dim strFamily As String
        Dim objSqlConnection As SqlConnection = Nothing
        Dim objTable As DataTable = Nothing
        Dim strQuery As String = ""
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If String.Equals(SQLDBName, mGlob.NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase) Then strPrefix = System.Environment.MachineName
                mGlob.OpenSQLConnection(objSqlConnection, SQLDBName)
            End If
            Select Case EventID
                Case "4670"
                    strFamily = "Change"
                Case "4663"
                    strFamily = "File"
                Case Else
                    strFamily = "Share"
            End Select
            Dim objUpdater As New ReportStatusupdater()
            With objUpdater
                .EventID = EventID
                .IsEntireDB = IsEntireDBSelected
                .FromDate = FromDate
                .ToDate = ToDate
                .ShareSettingsCollection = AllHostShareSettings
                .ReportName = ReportName
                .MDBName = MDBFileName
                .SourceTable = strPrefix & "NTFS_Listener_" & strFamily & "_Events"
                .TargetTable = strPrefix & "NTFS_" & strFamily & "_Events_Dumps"
                .CollectDataTable(parent, objSqlConnection, objTable, strQuery)
            End With
            SQLQuery = strQuery
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorDataCom.EventsReports", "CollectData")
        Finally
            If objSqlConnection IsNot Nothing Then objSqlConnection.Close()
        End Try
    End Sub
End Class
