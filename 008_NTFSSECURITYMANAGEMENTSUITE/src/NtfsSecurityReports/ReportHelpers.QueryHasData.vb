' Reports whether a query returns at least one row, picking one of two access paths by the
' configured back end. For MS Access it creates ADODB objects and uses the local open and close
' helpers; otherwise it uses the Ex helpers and the common module's recordset opener. A shared
' block at Err_Jmp closes the recordset and connection, and errors are logged before reaching it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace NtfsSecurityReports
Partial Module ReportHelpers
	
	Public Sub Databasetree(ByRef Afrmtree As Object)
		
	End Sub
	''' <summary>
	''' Returns False unless a recordset opens and is not at EOF, since a failed connection or open
	''' leaves the default.
	''' </summary>
	Public Function HasData(ByRef AStr_Query As String, ByRef AStr_DbFullName As String) As Boolean
        On Error GoTo Err_Renamed
		
		Dim Ado_Conn As Object
		Dim Ado_Rs As Object
		
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Ado_Conn = VB.CreateObject("ADODB.Connection")
            Ado_Rs = VB.CreateObject("ADODB.Recordset")

            If OpenConnection(Ado_Conn, AStr_DbFullName) Then

                If OpenRecordSet(Ado_Rs, AStr_Query, Ado_Conn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) Then
                    ' Only EOF is tested, so a forward-only, read-only cursor is enough.
                    HasData = Not Ado_Rs.EOF
                    CloseRecordset(Ado_Rs, True)
                End If

                CloseConnection(Ado_Conn)
            End If

        Else

            If OpenDBConnectionEx(Ado_Conn, AStr_DbFullName) Then

                If (NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(Ado_Conn, Ado_Rs, AStr_Query)) Then
                    HasData = Not Ado_Rs.EOF
                    CloseRecordsetEx(Ado_Rs)
                End If
                CloseDBConnectionEx(Ado_Conn)
            End If

        End If

		
		
' Reached by falling through on success and by Resume after an error, so the close helpers run
' here in both cases.
Err_Jmp: 
        If Ado_Rs IsNot Nothing Then

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(Ado_Rs, True)
            Else
                CloseRecordsetEx(Ado_Rs)
            End If
        End If

        If Ado_Conn IsNot Nothing Then

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(Ado_Conn)
            Else
                CloseDBConnectionEx(Ado_Conn)
            End If
        End If
		
		Exit Function
		
Err_Renamed: 
		' Resume clears the error, and HasData keeps whatever value it had when the error
		' occurred.
		NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "HasData")
		Resume Err_Jmp
	End Function
End Module
End Namespace
