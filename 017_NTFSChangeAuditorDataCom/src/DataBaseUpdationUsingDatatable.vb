Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon

''' <summary>
''' Fills a DataTable from a query, on the ChangeAuditor.dat file (Access) or on an open SQL Server
''' connection, and writes the rows edited in it back to the same table.
''' </summary>
Public Class DataBaseUpdationUsingDatatable
    Implements IDataBaseUpdationUsingDatatable

    Private Const c_class As String = "NTFSChangeAuditorDataCom.DataBaseUpdationUsingDatatable"
    Private mAdapter As System.Data.Common.DbDataAdapter
    Private mTable As DataTable

    Public Sub New(ByVal MDBPath As String, ByVal SelectQuery As String)
        Dim objAdapter As New OleDbDataAdapter(SelectQuery, New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MDBPath))
        Dim objBuilder As New OleDbCommandBuilder(objAdapter)
        objBuilder.QuotePrefix = "["
        objBuilder.QuoteSuffix = "]"
        mAdapter = objAdapter
    End Sub

    Public Sub New(ByVal SqlCon As SqlConnection, ByVal SelectQuery As String)
        Dim objAdapter As New SqlDataAdapter(SelectQuery, SqlCon)
        Dim objBuilder As New SqlCommandBuilder(objAdapter)
        mAdapter = objAdapter
    End Sub

    Public Function GetDataTable(Optional ByVal CallingFunction As String = "") As DataTable Implements IDataBaseUpdationUsingDatatable.GetDataTable
        Try
            mTable = New DataTable()
            mAdapter.Fill(mTable)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, c_class, CallingFunction & " - GetDataTable")
        End Try
        Return mTable
    End Function

    Public Function SendChangesToDatabase(Optional ByVal CallingFunction As String = "") As Boolean Implements IDataBaseUpdationUsingDatatable.SendChangesToSQL
        Try
            mAdapter.Update(mTable)
            Return True
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, c_class, CallingFunction & " - SendChangesToDatabase")
        End Try
        Return False
    End Function
End Class
