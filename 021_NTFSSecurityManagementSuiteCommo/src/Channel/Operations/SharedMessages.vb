' Keeps a per-host listener status table (host, domain, log path, status) in either an Access data
' file or a SQL Server database, and stores two small settings in XML files under the Settings
' folder. ADConnectionManager.BackEndDatabase chooses the backend. On the SQL path the shared
' SQLDBName also picks the table name. The parameterless constructor loads SQL settings and sets
' that name, and GetListenerStatusInfo refreshes it. Both SetListenerStatusInfo overloads only
' read it, so they depend on one of those running first. Exceptions are caught and logged, and
' callers see Nothing, an empty string, 0 or False instead.
Namespace Channel.Operations
''' <summary>
''' Equality uses only HostName, DomainName, Status and LogPathName, each compared ignoring case;
''' the event fields and SQL settings play no part.
''' </summary>
Public Class ListenerStatusInfo
    Implements IEquatable(Of ListenerStatusInfo)

#Region " Public Properties "


    ''' <summary>
    ''' These four fields are the columns read from and written to the listener table.
    ''' </summary>
    Public HostName As String
    Public DomainName As String
    Public LogPathName As String
    Public Status As String

    ''' <summary>
    ''' Only the five-argument constructor sets these; none of the database methods here read or
    ''' write them.
    ''' </summary>
    Public EventID As String
    Public ReportDate As Date
    Public RecordID As Integer

    ''' <summary>
    ''' Shared by every instance, so constructing any instance or calling GetListenerStatusInfo
    ''' changes the database name used by all later calls.
    ''' </summary>
    Public Shared Property SQLDBName As String
    ''' <summary>
    ''' Instance properties filled only by the parameterless constructor, through their backing
    ''' fields.
    ''' </summary>
    Public Property SQLServerName As String
    Public Property SQLUserName As String
    Public Property SQLPassword As String
    Public Property SQLAuthType As mGlob.AuthenticationMode

    ''' <summary>
    ''' Filled by the settings reader; True selects the per-machine database name and
    ''' multiple-database mode.
    ''' </summary>
    Private IsReporting As Boolean

#End Region

#Region " Private Constants "

    Const Module_Name As String = "Channel.ListenerStatusInfo"

#End Region

#Region " Public Methods "

    Public Sub New()

        ' The backing fields are passed ByRef, so the reader writes the settings straight into
        ' this instance.
        Utilities.GetSQLServerSettingsFromXML(_SQLServerName, _SQLAuthType, _SQLUserName, _SQLPassword, IsReporting)
        If IsReporting = True Then
            ' For a computer named SRV1 this gives the NTFS_AUDITOR value followed by "-SRV1".
            _SQLDBName = mGlob.NTFS_AUDITOR & "-" & My.Computer.Name
            ' Also sets ADConnectionManager's database-creation mode, a global side effect of
            ' creating an instance.
            ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.MultipleDB
        Else
            _SQLDBName = mGlob.NTFS_AUDITOR
            ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.SingleDB
        End If

    End Sub

    ''' <summary>
    ''' Used for each row read back from the listener table.
    ''' </summary>
    Public Sub New(ByVal strHostname As String, ByVal strDomainName As String, ByVal strLogpathname As String, ByVal strStatus As String)

        HostName = strHostname
        DomainName = strDomainName
        LogPathName = strLogpathname
        Status = strStatus

    End Sub

    ''' <summary>
    ''' Leaves DomainName and LogPathName as Nothing.
    ''' </summary>
    Public Sub New(ByVal RecID As Integer, ByVal strHostname As String, ByVal strEventID As String, ByVal strStatus As String, _
                   ByVal ReportedDate As Date)
        RecordID = RecID
        HostName = strHostname
        EventID = strEventID
        Status = strStatus
        ReportDate = ReportedDate
    End Sub

    ''' <summary>
    ''' Builds a placeholder entry with the fixed log path "Security" and status "Please wait ...";
    ''' nothing is read from any database.
    ''' </summary>
    Public Shared Function [GetMyActiveDirectoryDefaults](ByVal HostName As String, _
              ByVal DomainName As String) As ListenerStatusInfo

        Dim ListenerStatusInfo As New ListenerStatusInfo(HostName, DomainName, "Security", _
                               "Please wait ...")

        Return ListenerStatusInfo

    End Function

    ''' <summary>
    ''' Returns Nothing, never an empty list, when the table has no rows, the connection fails or
    ''' any exception occurs.
    ''' </summary>
    Public Shared Function GetListenerStatusInfo() As List(Of ListenerStatusInfo)

        Dim objListenerStatusInfo As List(Of ListenerStatusInfo) = Nothing
        Dim SqlConnection As SqlClient.SqlConnection = Nothing
        Dim query As String
        Dim sourceTable As String = ""
        Dim CurrentPath As String = ""
        Dim CNN As OleDb.OleDbConnection = Nothing
        Dim adapter As OleDb.OleDbDataAdapter = Nothing
        Dim table As DataTable = Nothing


        Try

            ' Must run before the SQL branch, because the table name is chosen by comparing this
            ' value.
            SQLDBName = ADConnectionManager.GetSQLDBName

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' OleDb Connection
                CurrentPath = mGlob.CurrentPath("ChangeAuditor.dat", True)

                ' Opens the Access data file located by CurrentPath through the Jet 4.0 OLE DB
                ' provider.
                CNN = New OleDb.OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & CurrentPath)
                CNN.Open()

                ' Exit Try runs the Finally cleanup and then falls through to Return Nothing.
                If CNN.State <> ConnectionState.Open Then Exit Try

                query = String.Format("SELECT * FROM [{0}]", "NTFS_Listener_Info")

                table = New DataTable
                adapter = New OleDb.OleDbDataAdapter(query, CNN)
                adapter.Fill(table)

                If (table IsNot Nothing) AndAlso (table.Rows.Count > 0) Then
                    objListenerStatusInfo = New List(Of ListenerStatusInfo)
                    For Each row As DataRow In table.Rows
                        ' CStr on a DBNull column throws, so a single null field sends the whole
                        ' call to the Catch and the result is Nothing.
                        objListenerStatusInfo.Add( _
                            New ListenerStatusInfo(CStr(row("Host Name")), _
                                        CStr(row("Domain Name")), _
                                        CStr(row("Log Path Name")), _
                                        CStr(row("Status"))))
                    Next
                    ' Returning inside Try still runs Finally, so the connection is closed after
                    ' the list is built.
                    Return objListenerStatusInfo
                End If

            ElseIf OpenSQLConnection(SqlConnection, SQLDBName) = True Then

                ' SQL Connection

                If String.Equals(SQLDBName, mGlob.NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase) = True Then
                    ' With the single shared database each machine has its own table, e.g. machine
                    ' SRV1 reads SRV1NTFS_Listener_Info.
                    sourceTable = System.Environment.MachineName & "NTFS_Listener_Info"
                Else
                    sourceTable = "NTFS_Listener_Info"
                End If

                query = String.Format("SELECT * FROM [{0}]", sourceTable)

                table = mGlob.OpenDataTableWithQuery(query, SqlConnection, "GetListenerStatusInfo")

                If (table IsNot Nothing) AndAlso (table.Rows.Count > 0) Then
                    objListenerStatusInfo = New List(Of ListenerStatusInfo)
                    For Each row As DataRow In table.Rows
                        objListenerStatusInfo.Add( _
                            New ListenerStatusInfo(CStr(row("Host Name")), _
                                        CStr(row("Domain Name")), _
                                        CStr(row("Log Path Name")), _
                                        CStr(row("Status"))))
                    Next
                    Return objListenerStatusInfo
                End If

            End If

        Catch ex As Exception
            ' Err.Number is filled from the caught exception, so the log receives its number and
            ' message.
            mGlob.WriteToLog(Err.Number, ex.Message, Module_Name, "GetListenerStatusInfo")
        Finally
            If SqlConnection IsNot Nothing Then SqlConnection.Close()
            If CNN IsNot Nothing Then CNN.Dispose()
            If adapter IsNot Nothing Then adapter = Nothing
            If table IsNot Nothing Then table = Nothing
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Reads the whole table and returns the status of the first host matching case-insensitively;
    ''' returns an empty string when the read fails or no host matches.
    ''' </summary>
    Public Shared Function GetListenerHostStatus(ByVal HostName As String) As String

        Dim ListenerStatusList As List(Of ListenerStatusInfo) = GetListenerStatusInfo()

        If ListenerStatusList IsNot Nothing Then
            Dim Result As ListenerStatusInfo = ListenerStatusList.FirstOrDefault( _
                Function(data As ListenerStatusInfo) String.Compare(data.HostName, HostName, True) = 0)

            If Result IsNot Nothing Then
                Return Result.Status
            End If
        End If

        Return String.Empty

    End Function

    ''' <summary>
    ''' Replaces the table's contents with the list. With no As clause it returns Object: True after
    ''' a successful write, otherwise Nothing.
    ''' </summary>
    Public Shared Function SetListenerStatusInfo(ByVal ListenerStatusInfo As List(Of ListenerStatusInfo))

        Dim SqlConnection As SqlClient.SqlConnection = Nothing
        Dim Table As DataTable = Nothing
        Dim table_row As DataRow
        Dim sourceTable As String
        Dim CurrentPath As String = ""
        Dim query As String = ""
        Dim CNN As Object

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                sourceTable = "NTFS_Listener_Info"

                CurrentPath = mGlob.CurrentPath("ChangeAuditor.dat", True)

                ' Late-bound ADODB connection, so Execute and its arguments are resolved only at
                ' run time.
                CNN = CreateObject("ADODB.Connection")
                If OpenConnection(CNN, CurrentPath) = False Then Exit Try

                Dim CMD As String
                If (ListenerStatusInfo IsNot Nothing) AndAlso (ListenerStatusInfo.Count > 0) Then

                    ' Deleting first makes the table mirror the list exactly, without merging or
                    ' duplicating rows.
                    CNN.Execute("DELETE FROM [" & sourceTable & "]", , adExecuteNoRecords)

                    For Each ListenerStatusInfoRow In ListenerStatusInfo


                        CMD = ""
                        With ListenerStatusInfoRow
                            ' Single quotes are doubled to keep the literals intact. The INSERT
                            ' has no column list, so values land by position in the order host,
                            ' domain, status, log path.
                            CMD = String.Format("INSERT INTO [{0}] VALUES ('{1}', '{2}', '{3}', '{4}')", sourceTable, _
                                                Replace(.HostName, "'", "''"), Replace(.DomainName, "'", "''"), _
                                                Replace(.Status, "'", "''"), Replace(.LogPathName, "'", "''"))
                        End With

                        CNN.Execute(CMD, , adExecuteNoRecords)

                    Next

                    Return True

                End If

                ' Reached only for a Nothing or empty list: the table is emptied and the method
                ' returns Nothing.
                CNN.Execute("DELETE FROM [" & sourceTable & "]", , adExecuteNoRecords)

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                ' Uses SQLDBName as already set; this method does not refresh it.
                If OpenSQLConnection(SqlConnection, SQLDBName) = True Then

                    If String.Equals(SQLDBName, mGlob.NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase) Then
                        sourceTable = System.Environment.MachineName & "NTFS_Listener_Info"
                    Else
                        sourceTable = "NTFS_Listener_Info"
                    End If

                    If (ListenerStatusInfo IsNot Nothing) AndAlso (ListenerStatusInfo.Count > 0) Then

                        mGlob.ExecuteQuery("DELETE FROM [" & sourceTable & "]", SqlConnection, "SetListenerStatusInfo")
                        ' WHERE 1=2 returns no rows but brings the table's columns, so NewRow
                        ' creates rows with the right schema.
                        Table = mGlob.OpenDataTableWithQuery("SELECT * FROM [" & sourceTable & "] WHERE 1=2", SqlConnection, "SetListenerStatusInfo")
                        Table.Rows.Clear()

                        For Each ListenerStatusInfoRow In ListenerStatusInfo

                            table_row = Table.NewRow

                            With ListenerStatusInfoRow
                                table_row("Host Name") = .HostName
                                table_row("Domain Name") = .DomainName
                                table_row("Log Path Name") = .LogPathName
                                table_row("Status") = .Status
                            End With

                            Table.Rows.Add(table_row)
                            table_row = Nothing

                        Next


                        ' Perform the bulk insert
                        Using bulkCopy As New SqlClient.SqlBulkCopy(SqlConnection)

                            ' Set the tablename
                            bulkCopy.BatchSize = 50
                            ' Rows go to the dbo schema in batches of 50, e.g. 120 rows are sent
                            ' as 50, 50 and 20.
                            bulkCopy.DestinationTableName = "[dbo].[" & sourceTable & "]"
                            bulkCopy.WriteToServer(Table)

                        End Using

                        Return True
                    End If

                    ' A Nothing or empty list only clears the SQL table.
                    mGlob.ExecuteQuery("DELETE FROM [" & sourceTable & "]", SqlConnection, "SetListenerStatusInfo")
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, Module_Name, "SetListenerStatusInfo")
        Finally
            ' Runs on every path, including early exits and exceptions, and releases both
            ' connection types.
            If SqlConnection IsNot Nothing Then mGlob.CloseSQLConnection(SqlConnection, False)
            If Table IsNot Nothing Then Table.Dispose()
            If CNN IsNot Nothing Then mGlob.CloseConnection(CNN)
        End Try

    End Function

    ''' <summary>
    ''' Updates the Status of rows whose Host Name matches; a host with no row is left absent,
    ''' because nothing is inserted. Returns False whether or not the update ran.
    ''' </summary>
    Public Shared Function SetListenerStatusInfo(ByVal ListenerDatum As ListenerStatusInfo)

        Dim SqlConnection As SqlClient.SqlConnection = Nothing
        Dim sourceTable As String = ""
        Dim CurrentPath As String = ""
        Dim CNN As Object = Nothing
        Dim query As String

        Try

            If Not ListenerDatum Is Nothing Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    CurrentPath = mGlob.CurrentPath("ChangeAuditor.dat", True)

                    CNN = CreateObject("ADODB.Connection")
                    If OpenConnection(CNN, CurrentPath) = False Then Exit Try

                    sourceTable = "NTFS_Listener_Info"

                    ' Quotes formats each value as a SQL literal before it is placed into the
                    ' UPDATE text.
                    query = String.Format("UPDATE [{0}] SET [Status] = {1} WHERE [Host Name] = {2} ", sourceTable, _
                            Quotes(ListenerDatum.Status), Quotes(ListenerDatum.HostName))

                    CNN.Execute(query, , adExecuteNoRecords)


                ElseIf OpenSQLConnection(SqlConnection, SQLDBName) = True Then
                    If String.Equals(SQLDBName, mGlob.NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase) = True Then
                        sourceTable = System.Environment.MachineName & "NTFS_Listener_Info"
                    Else
                        sourceTable = "NTFS_Listener_Info"
                    End If

                    Dim sql As String = "UPDATE [{0}] SET [{1}] = {2} WHERE [{3}] = {4}"
                    query = String.Format(sql, sourceTable, "Status", Quotes(ListenerDatum.Status), "Host Name", Quotes(ListenerDatum.HostName))

                    mGlob.ExecuteQuery(query, SqlConnection, "SetListenerStatusInfo")

                End If

            End If

            ' Exit Try goes through Finally to Return False, so success and failure return the
            ' same value.
            Exit Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, Module_Name, "SetListenerStatusInfo-OverLoad")
        Finally
            If SqlConnection IsNot Nothing Then mGlob.CloseSQLConnection(SqlConnection, False)
            If CNN IsNot Nothing Then mGlob.CloseConnection(CNN)
        End Try

        Return False

    End Function

    Public Shared Property WCFClient() As IMonitorServiceCallback

    ''' <summary>
    ''' Serializes the message into StartUpServiceErrorDetails.xml, replacing earlier content;
    ''' returns True once written and False after a logged failure.
    ''' </summary>
    Public Shared Function SetStartUpErrorDetails(ByVal ErrorDetail As String) As Boolean
        Try

            Dim filePath = IO.Path.Combine(mGlob.CurrentPath("Settings", True), "StartUpServiceErrorDetails.xml")

            ' Truncate needs an existing file and CreateNew needs a missing one; if the file
            ' appears or vanishes between the check and the open, an exception is logged and False
            ' is returned.
            Using file As New IO.FileStream(filePath, If(IO.File.Exists(filePath), IO.FileMode.Truncate, IO.FileMode.CreateNew))

                Dim xmlSerial As New Xml.Serialization.XmlSerializer(GetType(StartUpErrorDetail))

                xmlSerial.Serialize(file, New StartUpErrorDetail(ErrorDetail))

                file.Close()

                Return True

            End Using

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, Module_Name, "SetStartUpErrorDetails")
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Returns an empty string when the file is missing, cannot be deserialized or holds no object.
    ''' </summary>
    Public Shared Function GetStartUpErrorDetails() As String

        Try

            Dim filePath = IO.Path.Combine(mGlob.CurrentPath("Settings", True), "StartUpServiceErrorDetails.xml")

            If IO.File.Exists(filePath) Then

                Using file As New IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read)

                    Dim xmlSerial As Xml.Serialization.XmlSerializer = Nothing

                    xmlSerial = New Xml.Serialization.XmlSerializer(GetType(StartUpErrorDetail))

                    Dim StartUpErrorDetails As StartUpErrorDetail _
                        = CType(xmlSerial.Deserialize(file), StartUpErrorDetail)

                    If Not StartUpErrorDetails Is Nothing Then
                        Return StartUpErrorDetails.ErrorDetail
                    End If

                End Using

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, Module_Name, "GetStartUpErrorDetails")
        End Try

        Return String.Empty

    End Function


    ''' <summary>
    ''' Stores the port in WCFHostSettings.xml with the same truncate-or-create rule as the error
    ''' file.
    ''' </summary>
    Public Shared Function WritePortSettingintoXML(ByVal TCPPort As Integer) As Boolean

        Try

            Dim filePath = IO.Path.Combine(mGlob.CurrentPath("Settings", True), "WCFHostSettings.xml")

            Using file As New IO.FileStream(filePath, If(IO.File.Exists(filePath), IO.FileMode.Truncate, IO.FileMode.CreateNew))

                Dim xmlSerial As New Xml.Serialization.XmlSerializer(GetType(WCFPortDetails))

                xmlSerial.Serialize(file, New WCFPortDetails(TCPPort))

                file.Close()

                Return True

            End Using

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, Module_Name, "WritePortSettingintoXML")
        End Try

        Return False

    End Function


    ''' <summary>
    ''' Returns 0 when the settings file is missing or unreadable, so callers see 0 for "no port
    ''' stored".
    ''' </summary>
    Public Shared Function GetTCPPortSettings() As Integer

        Try

            Dim filePath = IO.Path.Combine(mGlob.CurrentPath("Settings", True), "WCFHostSettings.xml")

            If IO.File.Exists(filePath) Then

                Using file As New IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read)

                    Dim xmlSerial As Xml.Serialization.XmlSerializer = Nothing

                    xmlSerial = New Xml.Serialization.XmlSerializer(GetType(WCFPortDetails))

                    Dim PortSettings As WCFPortDetails _
                        = CType(xmlSerial.Deserialize(file), WCFPortDetails)

                    If Not PortSettings Is Nothing Then
                        Return PortSettings.TCPPortNumber
                    End If


                End Using


            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, Module_Name, "GetTCPPortSettings")
        End Try

        Return 0

    End Function

#End Region

    ''' <summary>
    ''' Checks for Nothing first, then same reference, then compares the four text fields.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As ListenerStatusInfo) As Boolean _
            Implements IEquatable(Of ListenerStatusInfo).Equals
        If other Is Nothing Then
            Return False
        End If

        If Me Is other Then
            Return True
        End If

        If Not [EqualsTextValue](HostName, other.HostName) OrElse _
                Not [EqualsTextValue](DomainName, other.DomainName) OrElse _
                Not [EqualsTextValue](Status, other.Status) OrElse _
                Not [EqualsTextValue](LogPathName, other.LogPathName) Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' String.Compare with ignoreCase True makes "Host1" equal "HOST1", and two Nothing values
    ''' compare equal.
    ''' </summary>
    Private Function [EqualsTextValue](ByVal value As String, ByVal otherValue As String) As Boolean

        Return String.Compare(value, otherValue, True) = 0


    End Function

End Class

''' <summary>
''' XmlSerializer needs the public parameterless constructor and the public field to read and write
''' this type.
''' </summary>
Public Class StartUpErrorDetail
    Public ErrorDetail As String
    Public Sub New()
    End Sub
    Public Sub New(ByVal ErrorMessage As String)
        ErrorDetail = ErrorMessage
    End Sub
End Class

''' <summary>
''' Serialized to WCFHostSettings.xml; TCPPortNumber is the value GetTCPPortSettings returns.
''' </summary>
Public Class WCFPortDetails
    Public TCPPortNumber As Integer
    Public Sub New()
    End Sub
    Public Sub New(ByVal PortNumber As Integer)
        TCPPortNumber = PortNumber
    End Sub
End Class
End Namespace
