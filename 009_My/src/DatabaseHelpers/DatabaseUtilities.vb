Imports System.Data.OleDb
Imports NTFSSecurityManagementSuiteCommon
Namespace DatabaseHelpers
    Module DatabaseUtilities

        ''' <summary>
        ''' Written to the error log as the product version.
        ''' </summary>
        Public Const PRODUCT_VERSION_NUMBER As String = "2.1"
        ''' <summary>
        ''' File name of the desktop shortcut that is deleted after removal starts.
        ''' </summary>
        Public Const PRODUCT_VERSION_SHORTCUT As String = "Pelvera NTFS Security Management Suite.lnk"

        Public Const DB_NAME_SETTINGS_DATABASE As String = "NTFSSAInfo.src"
        Public Const SQLDB_NAME_SETTINGS_DATABASE As String = "PelveraNTFSSecurityManagementSuite"
        Public Const DATABASE_PROFILE As String = "DATABASEPROFILE"
        Public Const DATABASE_PROFILE_FILE As String = "DATABASEPROFILE.XML"
        Public Const DATABASE_DETAILS As String = "Database Details"
        Public Const DB_NAME_ENUMERATION_DATABASE As String = "NTFSSAMain.lst"
        Public Const SQL_SERVER_SETTINGS As String = "SQLServerDetails.xml"

        Private strSourceDBConnectionString As String = String.Empty

        Enum DatabaseKind
            MDB = 0
            SQL = 1
        End Enum

        Enum AuthenticationMode
            WindowsAuthentication = 0
            SQLAuthentication = 1
        End Enum

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Constant       :   adLockReadOnly, adLockPessimistic, 
        '                   adLockOptimistic and adLockBatchOptimistic
        ' Description    :   lock types which determines the kind of 
        '                   locking that the provider should use when 
        '                   opening the recordset.
        '                   Unless the provider supports the transactions,
        '                   it cannot implement the locks that affect other
        '                   users, and will instead use the closest level
        '                   of lock that it supports.
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Enum LockType
            ''' <summary>
            ''' These values go straight to ADO Open calls and must keep the ADO numbering.
            ''' </summary>
            adLockReadOnly = 1
            adLockPessimistic = 2
            adLockOptimistic = 3
            adLockBatchOptimistic = 4
        End Enum


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Constant       :   adOpenForwardOnly, adOpenKeyset,
        '                   adOpenDynamic and adOpenStatic
        ' Description    :   cursor types which determines the type of 
        '                   cursor that the provider should use when 
        '                   opening the recordset.
        '                   Specifying a particular cursor type may not 
        '                   always control the behavior of recordset,
        '                   because if the provider doesn't support the 
        '                   requested type of cursor, it may return 
        '                   different type of cursor.
        '                   You can check check to see what type of cursor
        '                   it returned by checking the CursorType property,
        '                   if the provider supports multiple cursor types.
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Enum CursorType
            ''' <summary>
            ''' These values go straight to ADO Open calls and must keep the ADO numbering.
            ''' </summary>
            adOpenForwardOnly = 0
            adOpenKeyset = 1
            adOpenDynamic = 2
            adOpenStatic = 3
        End Enum


        ''' <summary>
        ''' Connects to the SQL Server named by ADConnectionManager, using database strDestDBId.
        ''' Returns True only when Open succeeds. Any failure returns False and raises nothing.
        ''' </summary>
        Public Function OpenDBConnectionEx(ByRef objCnSrc As Object, ByVal strDestDBId As String) As Boolean

            Dim strServerName As String = String.Empty 'server/instance
            Dim strUserName As String = String.Empty
            Dim strUserPassword As String = String.Empty
            Dim lngErrNumber As Integer
            Dim strErrDescription As String
            Dim objErrWarning As Exception
            Dim blnRetVal As Boolean = False

            ' Clears the caller's reference first. If CreateObject succeeds but Open fails, the
            ' caller gets back a connection object that is not open.
            objCnSrc = Nothing

            Try

                objCnSrc = CreateObject("ADODB.Connection")

                ' If the mode is neither of the two checked here, the connection string stays
                ' empty, Open throws, and the function returns False.
                If (ADConnectionManager.CurrentAuthMode = AuthenticationMode.SQLAuthentication) Then
                    objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDestDBId & ";User ID=" & ADConnectionManager.SQLServerUserName & ";Password=" & ADConnectionManager.SQLServerUserPassword
                ElseIf (ADConnectionManager.CurrentAuthMode = AuthenticationMode.WindowsAuthentication) Then
                    objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDestDBId & ";" & "Integrated Security=SSPI"
                End If

                objCnSrc.open()
                blnRetVal = True
            Catch SysException As Exception
                lngErrNumber = Err.Number
                strErrDescription = Err.Description
                objErrWarning = SysException
                blnRetVal = False

            End Try

            Return blnRetVal
        End Function

        ''' <summary>
        ''' Error handling resumes at the next statement, so a failed Close still reaches the line
        ''' that clears the caller's variable through ByRef.
        ''' </summary>
        Public Sub CloseDBConnectionEx(ByRef objCnSrc As Object)

            On Error GoTo Errcln
            Err.Clear()
            If Not (objCnSrc Is Nothing) Then
                Err.Clear()
                ' The constant has the value 1, which as an ADO State means open, so only an open
                ' connection is closed.
                If objCnSrc.state = DatabaseUtilities.LockType.adLockReadOnly Then objCnSrc.Close()
                Err.Clear()
                objCnSrc = Nothing
            End If
            Exit Sub
Errcln:
            Resume Next
        End Sub

        ''' <summary>
        ''' Works like CloseDBConnectionEx: errors are skipped and the caller's reference is always
        ''' cleared.
        ''' </summary>
        Public Sub CloseRecordsetEx(ByRef objRsSrc As Object)

            On Error GoTo Errcln
            Err.Clear()
            If Not (objRsSrc Is Nothing) Then
                Err.Clear()
                If objRsSrc.state = DatabaseUtilities.LockType.adLockReadOnly Then objRsSrc.Close()
                Err.Clear()
                objRsSrc = Nothing
            End If
            Exit Sub
Errcln:
            Resume Next
        End Sub

        ''' <summary>
        ''' Reuses the recordset passed in, or creates one if it is Nothing. Returns False on any
        ''' failure, and a newly created recordset is still handed back through ByRef.
        ''' </summary>
        Public Function OpenRecordsetEx(ByRef objCnSrc As Object, ByRef objRsSrc As Object, ByVal strQuery As String) As Boolean

            Dim blnRetVal As Boolean = False

            Try

                If objRsSrc Is Nothing Then
                    objRsSrc = CreateObject("ADODB.Recordset")
                End If

                ' ADO will not open a recordset that is already open, so an open one (State 1) is
                ' closed before it is reused.
                If objRsSrc.state = DatabaseUtilities.LockType.adLockReadOnly Then objRsSrc.Close()
                Err.Clear()

                ' Opened with a keyset cursor and optimistic locking, so rows can be updated
                ' through the recordset if the provider supports it.
                objRsSrc.open(strQuery, objCnSrc, DatabaseUtilities.CursorType.adOpenKeyset, DatabaseUtilities.LockType.adLockOptimistic)

                blnRetVal = True

            Catch SysException As Exception
                blnRetVal = False

            End Try

            Return blnRetVal

        End Function
    End Module
End Namespace
