' Helpers here open, use and close ADO and SqlClient connections against whichever back end
' ADConnectionManager reports, either Access or SQL Server, and build a few routines on top of
' them. Evaluation domain names are read from a local data file into a caller array, and host
' picks from a tree node or combo box are checked against mVariables.gvarAppEvaluationDomainList.
' GetDomainList can empty the domain and server tables and then refills them, either through an
' ARKInfo COM object or through the AD enumeration status path, with table names chosen by back
' end and enumeration mode. Other routines test that a SQL Server or database can be reached,
' delete table rows, read a value from an installer state file and re-encode strings. Most helpers
' return a Boolean and log failures through WriteToLog instead of raising.
Option Explicit On
Imports System
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Collections
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ControlChars
Imports System.Windows.Forms
Imports System.Data.SqlClient

Partial Public Module mGlob

    ''' <summary>
    ''' retrieves the evaluation domain list from the eval database.
    ''' </summary>
    ''' <param name="varEvaluationDomainList">receives the evaluation domain list.</param>
    ''' <returns>a success or failure value.</returns>
    Public Function GetAppEvalDomainList(ByRef varEvaluationDomainList As Object) As Boolean

        ' Any runtime error jumps to Err_Handle, which logs it, forces the result to False and
        ' resumes at Err_Handler, so the close steps still run on the error path.
        On Error GoTo Err_Handle

        Dim objCnEvalDB As Object
        Dim objRscEvalSourceDB As Object

        Dim sinADField As Short
        Dim blnGetAppEvalDomainList As Boolean
        Dim blnDBOpenSuccess As Boolean
        Dim blnGetEvalDomainList As Boolean

        objCnEvalDB = Nothing
        objRscEvalSourceDB = Nothing

        blnDBOpenSuccess = False
        blnGetEvalDomainList = False
        blnGetAppEvalDomainList = False


        ' Clearing the caller's variable first means a failed open or an empty table hands back
        ' Nothing rather than a list left over from an earlier call.
        If Not (IsNothing(varEvaluationDomainList)) Then varEvaluationDomainList = Nothing

        objCnEvalDB = CreateObject("ADODB.Connection")
        ' The data file path comes from CurrentPath; when OpenConnection reports failure the whole
        ' read is skipped and the function returns False.
        blnDBOpenSuccess = OpenConnection(objCnEvalDB, CurrentPath("NTFSSAevn.dat", True))

        'open the evaluation database and get the settings.
        If blnDBOpenSuccess Then

            objRscEvalSourceDB = CreateObject("ADODB.Recordset")
            objRscEvalSourceDB.CursorLocation = CursorLocationEnum.adUseClient

            blnGetEvalDomainList = OpenRecordSet(objRscEvalSourceDB, "SELECT * FROM [tblEvalInfo]", objCnEvalDB, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)

            If blnGetEvalDomainList Then

                ' The array is only allocated when the recordset has at least one row, so an empty
                ' table leaves varEvaluationDomainList as Nothing while the function still returns
                ' True.
                If Not (objRscEvalSourceDB.EOF) And Not (objRscEvalSourceDB.Bof) Then
                    ReDim varEvaluationDomainList(0)
                End If

                sinADField = 0

                ' The sinADField < 1 test ends the loop after the first row, so at most one Domain
                ' Name value is copied, and MoveNext advances the forward-only cursor each pass.
                Do While Not (objRscEvalSourceDB.EOF) And (sinADField < 1)

                    varEvaluationDomainList(sinADField, 1) = Nvl(objRscEvalSourceDB("Domain Name").Value, Nothing)
                    sinADField = CShort(sinADField + 1)
                    objRscEvalSourceDB.MoveNext()

                Loop

                ' True is set once the query has opened, whatever number of rows was read.
                blnGetAppEvalDomainList = True

            End If

        End If
        '\\open the evaluation database and get the settings.

Err_Handler:

        ' Recordset and connection are closed here only when the back end is Access; the recordset
        ' is closed before the connection it depends on.
        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then CloseRecordset(objRscEvalSourceDB, True)

        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then CloseConnection(objCnEvalDB)

        GetAppEvalDomainList = blnGetAppEvalDomainList

        Exit Function

Err_Handle:

        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "GetAppEvalDomainList")
        blnGetAppEvalDomainList = False
        Resume Err_Handler

    End Function

    ''' <summary>
    ''' The computer name is taken from the node text when its ImageKey is "computers", or from the
    ''' parent's text when it is "greencomputer"; a Nothing node, any other key or a missing parent
    ''' leaves the name empty and the result False. A found name is then looked up in the global
    ''' evaluation domain list.
    ''' </summary>
    Public Function IsValidHostSelection(ByRef objTreeNode As TreeNode) As Boolean

        Dim blnComputerSelected As Boolean
        Dim strComputerName As String

        strComputerName = ""

        If Not (objTreeNode Is Nothing) Then
            If (objTreeNode.ImageKey = "computers") Then
                strComputerName = objTreeNode.Text
            ElseIf (objTreeNode.ImageKey = "greencomputer") Then
                If Not (objTreeNode.Parent Is Nothing) Then
                    strComputerName = objTreeNode.Parent.Text
                End If
            End If
        End If


        ' Blank or whitespace-only names skip the lookup, so blnComputerSelected keeps its default
        ' of False.
        If Not (ISEmpty(strComputerName)) Then
            blnComputerSelected = LookupEvaluationDomainList(strComputerName, mVariables.gvarAppEvaluationDomainList)
        End If

        IsValidHostSelection = blnComputerSelected

    End Function

    ''' <summary>
    ''' Same lookup as IsValidHostSelection but for a name typed or picked in a combo box; a blank
    ''' name returns False without a lookup.
    ''' </summary>
    Public Function IsValidComboHostSelection(ByRef strDomainName As String) As Boolean

        Dim blnComputerSelected As Boolean

        If Not (ISEmpty(strDomainName)) Then
            blnComputerSelected = LookupEvaluationDomainList(strDomainName, mVariables.gvarAppEvaluationDomainList)
        End If

        IsValidComboHostSelection = blnComputerSelected

    End Function

    ''' <summary>
    ''' With blnRefreshList set, both the domain and server tables for the current enumeration mode
    ''' are emptied first, so the HasData test that follows finds no rows and enumeration is forced.
    ''' The result is True only when the enumeration branch ran; an empty path, tables that already
    ''' hold data, or a failed SQL recordset open all give False.
    ''' </summary>
    Public Function GetDomainList(ByVal strDatabasePathName As String, ByVal blnRefreshList As Boolean) As Boolean

        On Error GoTo Err_Handle

        Dim strSQL As String
        Dim blnGetDomainList As Boolean
        Dim objARKInfo As Object
        Dim Rs As Object
        Dim objRS As Object

        strSQL = String.Empty
        blnGetDomainList = False

        Rs = Nothing
        objRS = Nothing

        If Not (ISEmpty(strDatabasePathName)) Then

            If (blnRefreshList) Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then

                    If (ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION) Then
                        Zap("tblDomains", strDatabasePathName, "")
                        Zap("tblServers", strDatabasePathName, "")
                    Else
                        Zap("tblADDomains", strDatabasePathName, "")
                        Zap("tblADServers", strDatabasePathName, "")
                    End If


                ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then


                    If (ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION) Then
                        ' SQL Server table names are the GetSQLTablesName prefix plus a fixed
                        ' suffix, wrapped in brackets; for a prefix "X" this gives
                        ' "[XMainDBtblDomains]". The empty condition makes ZapSQLTable issue a
                        ' DELETE with no WHERE clause, removing every row.
                        ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains]", strDatabasePathName, "")
                        ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]", strDatabasePathName, "")
                    Else
                        ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "MainDBtblADDomains]", strDatabasePathName, "")
                        ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "MainDBtblADServers]", strDatabasePathName, "")

                    End If

                End If
            End If

            ' The query chosen here only serves the HasData check below, and it targets the domain
            ' table that matches the back end and the enumeration mode.
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                If (ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION) Then
                    strSQL = NTFS_MDB_DOMAIN_QUERY
                Else
                    strSQL = "Select * from [tblADDomains]"
                End If
            ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                If (ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION) Then
                    strSQL = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains]"
                Else
                    strSQL = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblADDomains]"
                End If
            End If

            ' Enumeration runs only when the domain table has no rows; if data is already present
            ' nothing is enumerated and False is returned.
            If Not (HasData(strSQL, strDatabasePathName)) Then

                ' ARKInfo is created late-bound by its ProgID, so its properties and methods are
                ' resolved at run time.
                objARKInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")

                'set the required properties of the ark module.
                objARKInfo.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)

                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then

                    objARKInfo.IsMDB = True

                ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then

                    objARKInfo.IsMDB = False

                    If (ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION) Then

                        ' The "where 1=2" filter returns no rows, giving an empty recordset that
                        ' carries the table's columns, which is then passed to ARKInfo through
                        ' rsSQLConnct. On failure Exit Function returns False directly and skips
                        ' the Err_Handler release step.
                        If (GetSQLRecordSet(Rs, objRS, ADConnectionManager.GetSQLDBName(), "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblDomains] where 1=2") = False) Then
                            Exit Function
                        End If

                        objARKInfo.rsSQLConnct = objRS

                    End If

                End If

                ' In NTFS mode ARKInfo fills the tables itself from the database path; in the
                ' other mode enumeration is left to ADConnectionManager and ARKInfo is only
                ' configured.
                If (ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION) Then

                    objARKInfo.GetDomainList(strDatabasePathName)

                Else

                    ADConnectionManager.ShowStatusForDomainEnumeration()

                End If


                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then

                    If (ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION) Then

                        'close record-sets and connections.
                        CloseRecordsetEx(objRS)
                        ' The recordset is closed before Rs; both Ex close routines act only when
                        ' the back end is SQL Server.
                        CloseDBConnectionEx(Rs)

                    End If

                End If

                blnGetDomainList = True

            End If

        End If

Err_Handler:

        ' The COM reference is released on both the normal and the error path, since both reach
        ' Err_Handler.
        objARKInfo = Nothing
        GetDomainList = blnGetDomainList

        Exit Function

Err_Handle:

        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "GetDomainList")
        Resume Err_Handler

    End Function

    ''' <summary>
    ''' The name is read from character 3 up to the next backslash, skipping the leading "\\". For
    ''' "\\srv01\share" the backslash is found at position 8 and Mid(path, 3, 5) returns "srv01". A
    ''' path with no backslash after the server, such as "\\srv01", returns False and leaves
    ''' strComputerName unchanged.
    ''' </summary>
    Public Function GetComputerNameFromUncPath(ByVal strUncpath As String, ByRef strComputerName As String) As Boolean

        Dim intServerNamePos As Short
        Dim blnGetComputerNameFromUncPath As Boolean

        intServerNamePos = CShort(InStr(3, strUncpath, "\", CompareMethod.Binary))

        If intServerNamePos > 0 Then

            strComputerName = Mid(strUncpath, 3, intServerNamePos - 3)
            blnGetComputerNameFromUncPath = True

        End If
Err_Handler:
        GetComputerNameFromUncPath = blnGetComputerNameFromUncPath
        Exit Function
Err_Handle:
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "GetServerNameFromUncPath")
        blnGetComputerNameFromUncPath = False
        Resume Err_Handler

    End Function

    ''' <summary>
    ''' checks the length of the string.
    ''' </summary>
    ''' <param name="strName">specifies the string value to be verified.</param>
    ''' <returns>True if the trimmed string is empty.</returns>
    Public Function ISEmpty(ByVal strName As String) As Boolean
        ' Trim returns an empty string for Nothing, so a Nothing argument also counts as empty.
        If Trim(strName) = "" Then
            ISEmpty = True
        Else
            ISEmpty = False
        End If
    End Function

    ''' <summary>
    ''' Case mapping uses ToLower and ToUpper with the current culture, and an unmatched enum value
    ''' returns Nothing.
    ''' </summary>
    Private Function Conversion(ByVal strSource As String, ByVal intConvertType As mVariables.ConversionEnum) As String

        Dim byteRealVal() As Byte
        Dim byteConvertVal() As Byte

        If intConvertType = mVariables.ConversionEnum.TOLowerCase Then
            Conversion = strSource.ToLower()
        ElseIf intConvertType = mVariables.ConversionEnum.ToUpperCase Then
            Conversion = strSource.ToUpper()
        ElseIf intConvertType = mVariables.ConversionEnum.ToUnicode Then

            ' The string's UTF-16 bytes are handed to Encoding.Convert as if they were in the
            ' system default ANSI code page and then re-encoded as UTF-16, so each byte is
            ' converted separately.
            byteRealVal = System.Text.Encoding.Unicode.GetBytes(strSource)

            byteConvertVal = System.Text.Encoding.Convert(System.Text.Encoding.Default, System.Text.Encoding.Unicode, byteRealVal)

            Conversion = System.Text.Encoding.Unicode.GetString(byteConvertVal)

        ElseIf intConvertType = mVariables.ConversionEnum.FromUniCode Then

            ' Windows-1252 bytes are read back as UTF-16, so each pair of bytes becomes one
            ' character; "AB" gives bytes 41 42, which decode to the single character U+4241.
            byteConvertVal = System.Text.Encoding.GetEncoding(1252).GetBytes(strSource)

            Conversion = System.Text.Encoding.Unicode.GetString(byteConvertVal)

        Else
            Conversion = Nothing
        End If

    End Function

    ''' <summary>
    ''' The InstallState file in the application startup folder is deserialized with SoapFormatter,
    ''' and the value of propertyName is taken from the first nested saved state that contains it.
    ''' If the file is missing, unreadable or lacks the key, the fixed folder under
    ''' CommonApplicationData is returned instead, so the caller always gets a non-empty path
    ''' string.
    ''' </summary>
    Public Function RetrieveDataFromInstallState(ByVal propertyName As String) As String

        Dim returnStr As String = String.Empty
        Dim dataStr As String = String.Empty

        Try

            returnStr = String.Empty
            dataStr = IO.Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "Pelvera\Pelvera NTFS Security Management Suite")

            Dim strTmpFile As String = IO.Path.Combine(Application.StartupPath, "NTFSSecurityManagementSuiteInstaller.InstallState")

            If IO.File.Exists(strTmpFile) Then

                Dim logFileStream As IO.FileStream = Nothing
                Dim isKeyExists As Boolean = False
                Dim deserializer As System.Runtime.Serialization.Formatters.Soap.SoapFormatter = Nothing
                Dim state As Hashtable = Nothing

                Try
                    ' FileShare.None asks for exclusive access; if another process has the file
                    ' open, the open raises and the Catch supplies the default folder.
                    logFileStream = New IO.FileStream(strTmpFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)

                    deserializer = New System.Runtime.Serialization.Formatters.Soap.SoapFormatter()
                    state = CType(deserializer.Deserialize(logFileStream), Hashtable)

                    If (state IsNot Nothing) And state.ContainsKey("_reserved_nestedSavedStates") Then

                        ' The "_reserved_nestedSavedStates" entry holds an array of dictionaries,
                        ' and they are scanned in order so the first one with the key wins.
                        Dim dictionaries() As IDictionary = CType(state("_reserved_nestedSavedStates"), IDictionary())
                        If Not (dictionaries Is Nothing) Then

                            For Each dictionary As IDictionary In dictionaries

                                If (dictionary.Contains(propertyName)) Then
                                    ' The value is converted with ToString, so a non-string entry
                                    ' is returned as its text form.
                                    dataStr = dictionary(propertyName).ToString
                                    isKeyExists = True
                                    Exit For
                                End If

                            Next

                        End If

                    End If

                    If Not (isKeyExists) Then
                        returnStr = String.Format("The INSTALLSTATE file '{0}' does not contain '{1}' information.", strTmpFile, propertyName)
                    End If

                Catch ex As Exception
                    returnStr = ex.Message
                    dataStr = IO.Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "Pelvera\Pelvera NTFS Security Management Suite")
                Finally
                    If (logFileStream IsNot Nothing) Then
                        ' The stream is closed in Finally so the exclusive lock is released
                        ' whether or not deserialization succeeded.
                        logFileStream.Flush()
                        logFileStream.Close()
                        logFileStream = Nothing
                    End If
                    deserializer = Nothing
                    state = Nothing
                End Try

            Else
                returnStr = String.Format("The INSTALLSTATE file '{0}' is not found in the installation folder.", strTmpFile)
                dataStr = IO.Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "Pelvera\Pelvera NTFS Security Management Suite")
            End If

        Catch ex As Exception
            returnStr = ex.Message
            dataStr = IO.Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "Pelvera\Pelvera NTFS Security Management Suite")
        End Try

        Return dataStr

    End Function

    ''' <summary>
    ''' iAuthMode 1 connects with the given SQL login and 0 with integrated Windows security, always
    ''' against the Master catalog; any other value leaves the connection string empty, so the open
    ''' raises. True is returned only when the open succeeds, and a failure is both logged and shown
    ''' in a message box.
    ''' </summary>
    Public Function CheckSQLExistence(ByVal strServerName As String, _
                               ByVal DatabaseName As String, _
                               Optional ByVal iAuthMode As Integer = 0, _
                               Optional ByVal strUserName As String = Nothing, _
                               Optional ByVal strPassword As String = Nothing) As Boolean

        Dim strConnectionString As String = String.Empty
        Dim strtmp As String = String.Empty
        Dim iError As Integer
        Dim ErrorStr As String
        Dim blnIsExistenceCheckSuccess As Boolean = False

        Dim objADOConnect As Object = Nothing

        Try

            'create the connection object.
            objADOConnect = CreateObject("ADODB.Connection")

            'set the connection string based on the auth-mode.
            If (iAuthMode = 1) Then
                objADOConnect.ConnectionString = "Provider=sqloledb;Data Source=" & strServerName & ";Initial Catalog=Master;User ID=" & strUserName & ";Password=" & strPassword
            ElseIf (iAuthMode = 0) Then
                objADOConnect.ConnectionString = "Provider=sqloledb;Data Source=" & strServerName & ";Initial Catalog=Master;Integrated Security=SSPI"
            End If

            'open the connection.
            objADOConnect.open()

            blnIsExistenceCheckSuccess = True

        Catch ex As Exception

            ' Inside a Catch block Visual Basic fills the Err object from the caught exception, so
            ' Err.Number and Err.Description describe that exception here.
            iError = Err.Number
            ErrorStr = Err.Description
            blnIsExistenceCheckSuccess = False

            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "CheckSQLExistence")
            System.Windows.Forms.MessageBox.Show("Error occured while opening connection " + vbCrLf + CStr(iError) + vbCrLf + ErrorStr, gstrProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Try

        CheckSQLExistence = blnIsExistenceCheckSuccess

    End Function

    Public Function CheckSQLdbExistence(ByVal Dbname As String) As Boolean

        Dim CSQ As SqlConnection
        CSQ = New SqlConnection
        Dim blnSQL As Boolean = False
        Dim TSel As String = String.Empty
        Dim cmd As Object = Nothing
        Dim count As Integer = 0
        Dim strConnection As String = String.Empty
        CheckSQLdbExistence = False
        Dim strCatlog As String = String.Empty
        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                TSel = "Select count(*) from sys.databases where name= @name"
                If Not OpenSQLConnection(CSQ, "Master") Then
                    Exit Function
                End If

                cmd = New SqlCommand(TSel, CSQ)
                cmd.Parameters.AddWithValue("@name", If(Dbname, String.Empty))
                ' cmd is late-bound, so the scalar count is converted to Integer at run time.
                count = cmd.ExecuteScalar()

                If (count > 0) Then

                    CheckSQLdbExistence = True

                Else

                    CheckSQLdbExistence = False

                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "CheckSQLdbExistence")
            CloseSQLConnection(CSQ, False)
        Finally
            CSQ = Nothing
            cmd = Nothing
        End Try

    End Function

    ''' <summary>
    ''' The connection string is built from the server name and credentials held by
    ''' ADConnectionManager, with strDatabaseName as the catalog. An auth mode other than the two
    ''' handled leaves the string empty, so Open raises and False is returned; a non-SQL Server back
    ''' end returns False without creating anything.
    ''' </summary>
    Public Function OpenSQLConnection(ByRef objConnectionObject As System.Data.SqlClient.SqlConnection, _
                                      Optional ByVal strDatabaseName As String = "Master") As Boolean

        Dim blnOpenSQLConnection As Boolean
        Dim strTemp As String
        strTemp = String.Empty

        blnOpenSQLConnection = False

        Try

            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then

                If (ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication) Then
                    strTemp = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";User ID=" & ADConnectionManager.SQLServerUserName & ";Password=" & ADConnectionManager.SQLServerUserPassword
                ElseIf (ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication) Then
                    strTemp = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDatabaseName & ";Integrated Security=SSPI"
                End If

                ' The caller's ByRef variable is replaced by a new connection, so any connection
                ' it held before must be closed by the caller first.
                objConnectionObject = New System.Data.SqlClient.SqlConnection(strTemp)
                objConnectionObject.Open()

                blnOpenSQLConnection = True

            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "OpenSQLConnection")
            blnOpenSQLConnection = False

        Finally


        End Try

        OpenSQLConnection = blnOpenSQLConnection

    End Function

    ''' <summary>
    ''' True means an open connection was actually closed; a Nothing or already closed connection
    ''' gives False. With SetNothing the caller's variable is cleared in Finally, even when Close
    ''' raises.
    ''' </summary>
    Public Function CloseSQLConnection(ByRef objConnectionObject As System.Data.SqlClient.SqlConnection, _
                                       Optional ByVal SetNothing As Boolean = False) As Boolean

        Dim blnCloseSQLConnection As Boolean

        blnCloseSQLConnection = False


        Try

            If Not (objConnectionObject Is Nothing) Then
                If (objConnectionObject.State = ConnectionState.Open) Then

                    objConnectionObject.Close()
                    blnCloseSQLConnection = True

                End If

            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "CloseSQLConnection")
            blnCloseSQLConnection = False

        Finally
            If (SetNothing) Then
                objConnectionObject = Nothing
            End If
        End Try


        CloseSQLConnection = blnCloseSQLConnection


    End Function

    ''' <summary>
    ''' Astr_DbName is the SQL Server catalog name handed to OpenDBConnectionEx, and astrCondition
    ''' is appended after WHERE when it is not empty; ("[T]", "db", "ID=3") runs "Delete from [T]
    ''' Where ID=3". The result stays False when the connection cannot be opened, which includes
    ''' every non-SQL Server back end.
    ''' </summary>
    Public Function ZapSQLTable(ByVal Astr_TableName As String, _
                                ByVal Astr_DbName As String, _
                                Optional ByVal astrCondition As String = "") As Boolean

        Dim objCnSrc As Object
        Dim strCommand As String
        objCnSrc = Nothing
        strCommand = String.Empty

        Try

            If (OpenDBConnectionEx(objCnSrc, Astr_DbName)) Then
                ' adExecuteNoRecords tells ADO not to build a recordset for the DELETE.
                objCnSrc.Execute("Delete from " & Astr_TableName & IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , adExecuteNoRecords)
                ZapSQLTable = True

            End If

            'close the destination connection object.
            CloseDBConnectionEx(objCnSrc)

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "ZapSQLTable")
            If Not (objCnSrc Is Nothing) Then CloseDBConnectionEx(objCnSrc)

        End Try

    End Function

    ''' <summary>
    ''' objCnSrc is set to Nothing before anything else, so a failed open or a non-SQL Server back
    ''' end leaves the caller with Nothing and a False result. The sqloledb provider is used, with
    ''' the SQL login or integrated security chosen from ADConnectionManager.CurrentAuthMode.
    ''' </summary>
    Public Function OpenDBConnectionEx(ByRef objCnSrc As Object, _
                                     ByVal strDestDBId As String) As Boolean

        Dim iError As Integer
        Dim ErrorStr As String
        Dim ANTFSConnStr As String
        Dim AppCompanySubKey As String
        Dim SnsConnString As String
        Dim blnSuccess As Boolean


        'initialize the variables.
        ANTFSConnStr = String.Empty
        AppCompanySubKey = String.Empty
        SnsConnString = String.Empty
        blnSuccess = False

        objCnSrc = Nothing

        Try

            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then

                'create the connection object.
                objCnSrc = CreateObject("ADODB.Connection")

                'set the connection string.
                If (ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication) Then
                    objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDestDBId & ";User ID=" & ADConnectionManager.SQLServerUserName & ";Password=" & ADConnectionManager.SQLServerUserPassword
                ElseIf (ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication) Then
                    objCnSrc.ConnectionString = "Provider=sqloledb;Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDestDBId & ";Integrated Security=SSPI"
                End If

                'open the connection.
                objCnSrc.open()

                blnSuccess = True

            End If

        Catch ex As Exception

            iError = Err.Number
            ErrorStr = Err.Description
            blnSuccess = False
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "OpenDBConnectionEx")

        End Try

        OpenDBConnectionEx = blnSuccess

    End Function

    ''' <summary>
    ''' Only acts when the back end is SQL Server; a state of 1 is the ADO open state, so an already
    ''' closed connection is not closed again. Resume Next logs any error and continues, so the
    ''' variable is still set to Nothing afterwards.
    ''' </summary>
    Public Sub CloseDBConnectionEx(ByRef objCnSrc As Object)

        On Error GoTo Err_Handle

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            Err.Clear()

            If Not (objCnSrc Is Nothing) Then

                Err.Clear()

                If (objCnSrc.state = 1) Then objCnSrc.Close()

                Err.Clear()
                objCnSrc = Nothing

            End If

        End If

        Exit Sub

Err_Handle:
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "CloseDBConnectionEx")
        Resume Next

    End Sub

    ''' <summary>
    ''' Mirrors CloseDBConnectionEx for a recordset: only for SQL Server, closes it only when the
    ''' ADO state is open, logs errors and carries on, then clears the caller's variable.
    ''' </summary>
    Public Sub CloseRecordsetEx(ByRef objRsSrc As Object)

        On Error GoTo Err_Handle

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            Err.Clear()

            If Not (objRsSrc Is Nothing) Then

                Err.Clear()

                If (objRsSrc.state = 1) Then objRsSrc.Close()

                Err.Clear()
                objRsSrc = Nothing

            End If

        End If

        Exit Sub

Err_Handle:
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "CloseRecordsetEx")
        Resume Next

    End Sub

End Module
