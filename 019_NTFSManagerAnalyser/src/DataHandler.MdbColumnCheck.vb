' Tests whether a field can be selected from a table in an Access database file through late-bound
' ADO, and reports it missing only for two specific error numbers.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System
Imports NTFSSecurityManagementSuiteCommon

Imports Microsoft.Win32


Partial Public Class DataHandler

            Private Function IsMDBExists(ByVal sDBName As String, ByRef sTblName As String, ByRef sFldName As String) As Boolean
		On Error GoTo ErrHandler
		Dim conn As Object
		Dim rs As Object
		
		' The result defaults to True, so an empty name with an Access backend, and any error not
		' listed below, both report True.
		IsMDBExists = True
		If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess And Len(sDBName) = 0 Then Exit Function
		
		conn = CreateObject("ADODB.Connection")
		rs = CreateObject("ADODB.Recordset")
		
		conn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDBName)
		rs.Open("Select " & sFldName & " from " & sTblName, conn, 3, 2)
		
		rs.Close()
		conn.Close()
		conn = Nothing
		rs = Nothing
		
		
		Exit Function
ErrHandler: 
		
		' Only these two error numbers turn the result False.
		If Err.Number = -2147217904 Or Err.Number = -2147217900 Then
			IsMDBExists = False
		End If
		
		' Closes whatever opened before the failure; a State of zero means already closed.
		If Not rs Is Nothing Then
			If rs.State <> 0 Then
				rs.Close()
			End If
			rs = Nothing
		End If
		
		If Not conn Is Nothing Then
			If conn.State <> 0 Then
				conn.Close()
			End If
			conn = Nothing
		End If
	End Function

End Class
