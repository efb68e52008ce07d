' Records an event-log entry as a queued alert row, in either an Access database through OLE DB or
' a SQL Server database. It then counts the queued rows that share this host, domain and
' configured event ID, and compares that count with the alert threshold. Once the count reaches
' the threshold, the queued rows are loaded oldest first into a DataTable and grouped into batches
' of threshold size. Each batch is mailed as one message, and the status of every row in the batch
' is set before the table is written back. Callers must set EventInfoSpecification (cast
' everywhere to EventInfoForAlerts), EventRecordDetail and LogPathName before calling
' StoreAndTriggerAlertDetails.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.Channel
Imports NTFSChangeAuditorUtility

Public Class EmailAlerts
    Implements IEmailAlertsForListener


    Private Const c_class As String = "NTFSChangeAuditorDataCom.EmailAlerts"
    Private Const c_sent As String = "Sent"
    Private Const c_failure As String = "Failure"
    ''' <summary>
    ''' Only rows with this status are counted and batched, so rows later marked Sent or Failure
    ''' drop out of every later threshold check.
    ''' </summary>
    Private Const c_queued As String = "Queued"

    Private Const c_RecordNumber As String = "Record Number"
    Private Const c_AlertSubject As String = "Alerts from eventlog listener"
    'Constructor Members--------------
    Private mHostName As String
    Private mDomainName As String
    Private mSQLCon As System.Data.SqlClient.SqlConnection
    Private mOleDbConnectionOBJ As System.Data.OleDb.OleDbConnection
    '-----------------END-----------

    Private mEventInfoSpecification As EventInfoSpecification
    Private mEventRecord As System.Diagnostics.Eventing.Reader.EventRecord
    Private mLogPathName As String

    Private msSQLDBName As String


    ''' <summary>
    ''' Filled by the constructor from ADConnectionManager; on the SQL Server path it decides
    ''' whether the alert table name gets a machine-name prefix.
    ''' </summary>
    Private Property SQLDBName() As String Implements IEmailAlertsForListener.SQLDBName
        Get
            Return msSQLDBName
        End Get
        Set(ByVal Value As String)
            msSQLDBName = Value
        End Set
    End Property

    ''' <summary>
    ''' ObjCn must be an OleDbConnection or Nothing, otherwise the CType cast throws here, outside
    ''' any error handling.
    ''' </summary>
    Public Sub New(ByVal HostName As String, ByVal DomainName As String, ByVal SqlCon As System.Data.SqlClient.SqlConnection, ByVal ObjCn As Object)
        mHostName = HostName
        mDomainName = DomainName
        mSQLCon = SqlCon
        mOleDbConnectionOBJ = CType(ObjCn, System.Data.OleDb.OleDbConnection)
        SQLDBName = ADConnectionManager.GetSQLDBName()
    End Sub

    ''' <summary>
    ''' Every use casts this value to EventInfoForAlerts, so any other subtype raises
    ''' InvalidCastException, which the calling methods log and swallow.
    ''' </summary>
    Public Property EventInfoSpecification() As EventInfoSpecification Implements IEmailAlertsForListener.EventInfoSpecification
        Get
            Return mEventInfoSpecification
        End Get
        Set(ByVal value As EventInfoSpecification)
            mEventInfoSpecification = value
        End Set
    End Property
    Public Property LogPathName() As String Implements IEmailAlertsForListener.LogPathName
        Get
            Return mLogPathName
        End Get
        Set(ByVal value As String)
            mLogPathName = value
        End Set
    End Property


    Public Property EventRecordDetail() As System.Diagnostics.Eventing.Reader.EventRecord Implements IEmailAlertsForListener.EventRecordDetail
        Get
            Return mEventRecord
        End Get
        Set(ByVal value As System.Diagnostics.Eventing.Reader.EventRecord)
            mEventRecord = value
        End Set
    End Property

    ''' <summary>
    ''' Inserts one Queued row, then runs the threshold check. If the event record is Nothing,
    ''' reading its Id throws, the exception is logged, and nothing is stored or sent.
    ''' </summary>
    Public Sub StoreAndTriggerAlertDetails() Implements IEmailAlertsForListener.StoreAndTriggerAlertDetails
        Try
            Dim messageString As String = ConvertEventRecordToFriendlyMessage(mEventRecord)
            Dim selectQuery As String
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Access names its columns explicitly, while the SQL Server insert below relies on
                ' the table's column order matching these seven values.
                Dim insertQuery As String = "INSERT INTO {0} ([Host Name], [Domain Name], [Event ID], [Log Path Name], [Event Message], [Mail Alert Status], [ReportGenerated Date]) " & _
                "VALUES ({1},{2},{3},{4},{5},{6},{7})"
                ' The timestamp is written as invariant-culture text, so the stored value does not
                ' vary with the machine's regional settings; the batch query later sorts on this
                ' column.
                selectQuery = String.Format(insertQuery, _
                                                 "NTFS_Listener_Alerts", _
                                                 mGlob.Quotes(mHostName), _
                                                 mGlob.Quotes(mDomainName), _
                                                 mGlob.Quotes(mEventRecord.Id), _
                                                  mGlob.Quotes(mLogPathName), _
                                                 mGlob.Quotes(messageString), _
                                                 mGlob.Quotes(c_queued), _
                                                 mGlob.Quotes(Now.ToString(System.Globalization.CultureInfo.InvariantCulture)))
                mGlob.ExecuteOLEDBQuery(selectQuery, mOleDbConnectionOBJ, "StoreAndTriggerAlertDetails")
                CheckForThresholdLimitAndDispatchEmailMessage()

            Else
                Dim sTableName As String = ""
                ' When the configured database name matches mGlob.NTFS_AUDITOR, the table name
                ' gets the machine name as a prefix, so machine SRV1 uses
                ' SRV1NTFS_Listener_Alerts. The same rule is repeated in the threshold check, and
                ' the two must stay in step.
                If String.Equals(SQLDBName, mGlob.NTFS_AUDITOR, System.StringComparison.InvariantCultureIgnoreCase) Then
                    sTableName = System.Environment.MachineName & "NTFS_Listener_Alerts"
                Else
                    sTableName = "NTFS_Listener_Alerts"
                End If
                Dim insertQuery As String = "INSERT INTO {0} VALUES ({1},{2},{3},{4},{5},{6},{7})"
                selectQuery = String.Format(insertQuery, _
                                                 sTableName, _
                                                 mGlob.Quotes(mHostName), _
                                                 mGlob.Quotes(mDomainName), _
                                                 mGlob.Quotes(mEventRecord.Id), _
                                                  mGlob.Quotes(mLogPathName), _
                                                 mGlob.Quotes(messageString), _
                                                 mGlob.Quotes(c_queued), _
                                                 mGlob.Quotes(Now.ToString(System.Globalization.CultureInfo.InvariantCulture)))


                mGlob.ExecuteQuery(selectQuery, mSQLCon, "StoreAndTriggerAlertDetails")
                CheckForThresholdLimitAndDispatchEmailMessage()
            End If
        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, exp.Message, c_class, "StoreAndTriggerAlertDetails")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a multi-line text block of the record's main fields. It returns an empty string for
    ''' Nothing or on any exception, so the insert still runs with an empty message.
    ''' </summary>
    Private Function ConvertEventRecordToFriendlyMessage(ByVal eventRecord As System.Diagnostics.Eventing.Reader.EventRecord) As String
        Dim sb As System.Text.StringBuilder = Nothing
        Try
            If eventRecord IsNot Nothing Then
                sb = New System.Text.StringBuilder()
                With eventRecord
                    sb.AppendFormat("Log Name:      {0}{1}", .LogName, System.Environment.NewLine)
                    sb.AppendFormat("Source:        {0}{1}", .ProviderName, System.Environment.NewLine)
                    sb.AppendFormat("Logged:          {0}{1}", .TimeCreated, System.Environment.NewLine)
                    sb.AppendFormat("Event ID:      {0}{1}", .Id, System.Environment.NewLine)
                    sb.AppendFormat("Task Category: {0}{1}", .TaskDisplayName, System.Environment.NewLine)
                    sb.AppendFormat("Level:         {0}{1}", .LevelDisplayName, System.Environment.NewLine)
                    ' ElementAtOrDefault(0) yields only the first keyword, or Nothing when the
                    ' record has none, which formats as empty text.
                    sb.AppendFormat("Keywords:      {0}{1}", .KeywordsDisplayNames.ElementAtOrDefault(0), System.Environment.NewLine)
                    sb.AppendFormat("User:          {0}{1}", If(.UserId IsNot Nothing, .UserId.ToString(), "N/A"), System.Environment.NewLine)
                    sb.AppendFormat("Opcode:        {0}{1}", .OpcodeDisplayName, System.Environment.NewLine)
                    sb.AppendFormat("Computer:      {0}{1}", .MachineName, System.Environment.NewLine)
                    sb.AppendFormat("Description:      {0}{1}{2}", System.Environment.NewLine, .FormatDescription(), System.Environment.NewLine)
                End With

                Return sb.ToString()
            End If
        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, exp.Message, c_class, "ConvertEventRecordToFriendlyMessage")
        End Try
        Return String.Empty
    End Function

    Private Sub CheckForThresholdLimitAndDispatchEmailMessage()
        Try
            Dim AppDir As String = "ChangeAuditor.dat"
            Dim DBPath As String = mGlob.CurrentPath(AppDir, True)

            ' Single quotes in host and domain are doubled for the SQL literal. The event ID comes
            ' from the specification rather than the record, so the count covers the configured
            ' ID.
            Dim whereCondition As String = String.Format("WHERE [{0}] ='{1}' AND [{2}] = '{3}' AND [{4}] = '{5}' AND [{6}] = '{7}'", _
                       "Host Name", Replace(mHostName, "'", "''"), "Domain Name", Replace(mDomainName, "'", "''"), "Event ID", CType(mEventInfoSpecification, EventInfoForAlerts).EventID, "Mail Alert Status", c_queued)

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                Dim totalAlerts As Integer
                Dim selectQuery As String = String.Format("SELECT COUNT(*) FROM [{0}] ", "NTFS_Listener_Alerts") & whereCondition
                totalAlerts = CInt(Utilities.GetTotalCountFromTable(selectQuery, DBPath))

                ' The totalAlerts > 0 check keeps a threshold of zero or less from triggering with
                ' no rows. For example, with threshold 5, the fifth queued insert reads all five
                ' rows and mails them.
                If totalAlerts > 0 AndAlso totalAlerts >= CType(mEventInfoSpecification, EventInfoForAlerts).AlertThreshold Then
                    Dim orderByClause As String = " ORDER BY [ReportGenerated Date] ASC"
                    selectQuery = String.Format("SELECT * FROM [{0}] ", "NTFS_Listener_Alerts") & whereCondition & orderByClause
                    Dim dbUpdation As New DataBaseUpdationUsingDatatable(DBPath, selectQuery)
                    ' Statuses are changed only in this in-memory table, so SendChangesToDatabase
                    ' must follow. Without it, the rows stay Queued and are mailed again on the
                    ' next insert.
                    Dim dtDataTable As DataTable = dbUpdation.GetDataTable("")
                    SendEventRecordMessagesThroughEmail(dtDataTable, DBPath)
                    dbUpdation.SendChangesToDatabase("")
                End If

            Else
                Dim sTableName As String
                If String.Equals(SQLDBName, mGlob.NTFS_AUDITOR, System.StringComparison.InvariantCultureIgnoreCase) Then
                    sTableName = System.Environment.MachineName & "NTFS_Listener_Alerts"
                Else
                    sTableName = "NTFS_Listener_Alerts"
                End If

                Dim totalAlerts As Integer
                Dim selectQuery As String = String.Format("SELECT COUNT(*) FROM [{0}] ", sTableName) & whereCondition
                ' On SQL Server the count goes through the shared connection, while the Access
                ' path opens the file at DBPath.
                totalAlerts = CInt(Utilities.GetSingleValueFromTable(selectQuery, mSQLCon, "CheckForThresholdLimitAndDispatchEmailMessage"))


                If totalAlerts > 0 AndAlso totalAlerts >= CType(mEventInfoSpecification, EventInfoForAlerts).AlertThreshold Then
                    Dim orderByClause As String = " ORDER BY [ReportGenerated Date] ASC"

                    selectQuery = String.Format("SELECT * FROM [{0}] ", sTableName) & whereCondition & orderByClause
                    Dim dbUpdation As New DataBaseUpdationUsingDatatable(mSQLCon, selectQuery)
                    Dim dtDataTable As DataTable = dbUpdation.GetDataTable("")
                    SendEventRecordMessagesThroughEmail(dtDataTable)
                    dbUpdation.SendChangesToDatabase("")
                End If
            End If

        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, exp.Message, c_class, "CheckForThresholdLimitAndDispatchEmailMessage")
        End Try
    End Sub

    ''' <summary>
    ''' Walks the rows in date order and appends each row's message to a buffer. A mail is sent each
    ''' time a batch reaches the threshold size.
    ''' </summary>
    Private Sub SendEventRecordMessagesThroughEmail(ByRef dt As DataTable, Optional ByVal dbPath As String = "")
        Try
            Dim sb As New System.Text.StringBuilder()
            For I As Integer = 0 To dt.Rows.Count - 1
                ' Numbers the rows 1 to threshold within each batch, with a remainder of 0 mapped
                ' back to the threshold. With threshold 3 and seven rows, the numbers are
                ' 1,2,3,1,2,3,1, so mails go out after rows 2 and 5. Row 6 is never sent and
                ' remains Queued.
                Dim recordNumber As Integer = (I + 1) Mod (CType(mEventInfoSpecification, EventInfoForAlerts).AlertThreshold)

                If recordNumber = 0 Then
                    recordNumber = CType(mEventInfoSpecification, EventInfoForAlerts).AlertThreshold
                End If

                sb.AppendFormat("{0} #{1}{2}", HTMLStyles.Bold(c_RecordNumber), _
                                HTMLStyles.Bold(CStr(recordNumber)), System.Environment.NewLine)
                sb.Append(System.Environment.NewLine)
                sb.Append(HTMLStyles.HorizontalHTMLLine)

                ' The stored text from ConvertEventRecordToFriendlyMessage is placed between two
                ' horizontal rules.
                sb.Append(dt.Rows(I)("Event Message"))

                sb.Append(HTMLStyles.HorizontalHTMLLine)
                sb.Append(System.Environment.NewLine)

                'Send e-mail message to specified recipients.
                With CType(mEventInfoSpecification, EventInfoForAlerts)
                    If recordNumber = .AlertThreshold Then
                        Dim errorMessage As String = String.Empty
                        Dim MailAlertStatus As String
                        ' The send helper reports success as True and fills errorMessage on
                        ' failure. The status then reads Failure, or Failure - followed by the
                        ' error text when text was given.
                        If SendEmailInNonInteractiveMode(.Sender, .Recipients.Trim(), GetEmailSubject(), sb.ToString(), .SMTPServerName, errorMessage) = True Then
                            MailAlertStatus = c_sent
                        Else
                            MailAlertStatus = CStr(IIf(String.IsNullOrEmpty(errorMessage), c_failure, c_failure & " - " & errorMessage))
                        End If
                        SetMailAlertStatus(MailAlertStatus, dt, I)
                        ' Empties the buffer so the next batch's mail contains only its own rows.
                        sb.Clear()
                    End If
                End With
            Next

        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, exp.Message, c_class, "SendEventRecordMessagesThroughEmail")
        End Try
    End Sub

    ''' <summary>
    ''' Stamps the status on the threshold-sized run of rows ending at MessageLine. With threshold 3
    ''' and MessageLine 5, initialRecord is 6 - 3 = 3, so rows 3 to 5 are marked. It is called only
    ''' when MessageLine + 1 is a multiple of the threshold, which keeps initialRecord at zero or
    ''' above.
    ''' </summary>
    Private Sub SetMailAlertStatus(ByVal status As String, ByRef dt As DataTable, ByVal MessageLine As Integer)
        Try
            Dim initialRecord As Integer = (MessageLine + 1) - (CType(mEventInfoSpecification, EventInfoForAlerts).AlertThreshold)
            For rowLine As Integer = initialRecord To MessageLine
                Dim dr As DataRow = dt.Rows(rowLine)
                dr.BeginEdit()
                dr("Mail Alert Status") = status
                dr.EndEdit()
            Next


        Catch exp As Exception
            mGlob.WriteToLog(Err.Number, exp.Message, c_class, "SetMailAlertStatus")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the subject from the service label, the upper-cased host and the event ID, with the
    ''' description in parentheses when present. For host srv1, ID 100 and description Disk, the
    ''' subject is NTFS Listener Service-SRV1-100(Disk).
    ''' </summary>
    Private Function GetEmailSubject() As String
        With CType(mEventInfoSpecification, EventInfoForAlerts)
            If String.IsNullOrEmpty(.EventIDDescription) = True Then
                Return String.Format("{0}-{1}-{2}", _
                             "NTFS Listener Service", mHostName.ToUpper(), .EventID)
            Else
                Return String.Format("{0}-{1}-{2}({3})", _
                             "NTFS Listener Service", mHostName.ToUpper(), .EventID, .EventIDDescription)
            End If
        End With
    End Function

End Class
