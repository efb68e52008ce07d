Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.Channel
Imports NTFSChangeAuditorUtility

''' <summary>
''' Listener engine of the service: one EventLogListening per mission of EventLogAlertSettings.xml,
''' each on its own thread. Every event read is stored in the NTFS_Listener_* tables, and queued for
''' an e-mail alert when its event ID asks for alerts.
''' </summary>
Public Class EventLogs
    Implements IEventLogListener

    Private Const c_class As String = "NTFSChangeAuditorDataCom.EventLogs"
    Private mThreads As New List(Of System.Threading.Thread)

    Public Sub StartListeningForEvents() Implements IEventLogListener.StartListeningForEvents
        Try
            Dim lstMissions As List(Of ListenerMissionSettings) = Utilities.GetEmailAlertSettingsFromXML()
            If lstMissions Is Nothing Then Exit Sub
            For Each objMission As ListenerMissionSettings In lstMissions
                Dim objListening As New EventLogListening(objMission.HostName, objMission.DomainName, objMission.UserName, objMission.Password, objMission.EventQuery)
                Dim LogSettings As New EventLogSettings
                With LogSettings
                    .BookmarkLocation = System.IO.Path.Combine(mGlob.CurrentPath("Bookmarks", True), String.Concat(objMission.HostName, "-", "bookmark.stream"))
                    .EventIDs = objMission.EventIDInfo
                    .LogPathName = "Security"
                    .PathType = System.Diagnostics.Eventing.Reader.PathType.LogName
                    .ReadExistingEvents = False
                    .TolerateQueryErrors = True
                    .IsWaitForHostIfNotReachable = True
                    .RefreshInterval = 1
                    .EventQuery = objMission.EventQuery
                End With
                objListening.LogSettings = LogSettings
                objListening.SQLDBName = ADConnectionManager.GetSQLDBName()
                objListening.IsMultiInstanceDB = Not String.Equals(objListening.SQLDBName, mGlob.NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase)
                Dim objThread As New System.Threading.Thread(AddressOf objListening.StartListening)
                objThread.IsBackground = True
                mThreads.Add(objThread)
                objThread.Start()
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, c_class, "StartListeningForEvents")
        End Try
    End Sub

    Public Function StopListeningEvents() As Boolean Implements IEventLogListener.StopListeningEvents
        Try
            EventLogListener.StopListening()
            For Each objThread As System.Threading.Thread In mThreads
                objThread.Join(5000)
            Next
            mThreads.Clear()
            Return True
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, c_class, "StopListeningEvents")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Listens to the event log of one host through EventLogListener and stores what it reads.
    ''' </summary>
    Public Class EventLogListening
        Public Shared StatusText As String
        Public SQLDBName As String
        Public IsMultiInstanceDB As Boolean
        Public LogSettings As EventLogSettings

        Private mHostName As String
        Private mDomainName As String
        Private mUserName As String
        Private mPassword As String
        Private mEventQuery As String

        Public Sub New(ByVal HostName As String, ByVal DomainName As String, ByVal UserName As String, ByVal Password As String, ByVal EventQuery As String)
            mHostName = HostName
            mDomainName = DomainName
            mUserName = UserName
            mPassword = Password
            mEventQuery = EventQuery
        End Sub

        Public Sub StartListening()
            Dim objListener As EventLogListener
            Try
                If String.IsNullOrEmpty(mUserName) Then
                    objListener = New EventLogListener(mHostName)
                Else
                    objListener = New EventLogListener(mHostName, mDomainName, mUserName, mPassword)
                End If
                If Not String.IsNullOrEmpty(mEventQuery) Then LogSettings.EventQuery = mEventQuery
                objListener.EventLogSettings = LogSettings
                AddHandler objListener.On_Event_Log_Record_Written, AddressOf EventLogRecordWritten
                AddHandler objListener.On_Subscription_Status, AddressOf SubscriptionStatus
                objListener.StartListening()
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, ex.Message, c_class, "StartListening")
            End Try
        End Sub

        Private Function TableName(ByVal strTable As String) As String
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer AndAlso Not IsMultiInstanceDB Then
                Return System.Environment.MachineName & strTable
            End If
            Return strTable
        End Function

        ''' <summary>
        ''' Keeps the host's row of NTFS_Listener_Info at the latest subscription status.
        ''' </summary>
        Private Sub SubscriptionStatus(ByVal sender As Object, ByVal e As EventArgs)
            Dim args As CustomSubscriptionStatusArgs = CType(e, CustomSubscriptionStatusArgs)
            StatusText = args.HostName & " - " & args.Message
            Dim strTable As String = TableName("NTFS_Listener_Info")
            ExecuteWithParameters("DELETE FROM [" & strTable & "] WHERE [Host Name] = {0}", args.HostName)
            ExecuteWithParameters("INSERT INTO [" & strTable & "] ([Host Name], [Domain Name], [Status], [Log Path Name]) VALUES ({0}, {1}, {2}, {3})", args.HostName, mDomainName, args.Message, LogSettings.LogPathName)
        End Sub

        ''' <summary>
        ''' Stores one event: 4670 in the change table, 4663 in the file table, any other ID in
        ''' the share table. An event ID set to alert is then handed to EmailAlerts.
        ''' </summary>
        Private Sub EventLogRecordWritten(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Dim args As CustomEventLogWrittenArgs = CType(e, CustomEventLogWrittenArgs)
                Dim rec As System.Diagnostics.Eventing.Reader.EventRecord = args.EventRecord
                Dim p As List(Of String) = rec.Properties.Select(Function(x) Convert.ToString(x.Value)).ToList()
                Dim prop As Func(Of Integer, String) = Function(i) If(i < p.Count, p(i), "")
                Dim strUser As String = prop(2) & "\" & prop(1)
                Dim strDescription As String = rec.FormatDescription()
                Select Case rec.Id
                    Case 4670
                        ExecuteWithParameters("INSERT INTO [" & TableName("NTFS_Listener_Change_Events") & "] ([Host Name], [Domain Name], [ReportGenerated Date], [Change made by], [Change made on], [Object Name], [Local Path], [Object Type], [Property Name], [Old Value], [New Value], [Change Type], [Source], [Category], [Event ID], [Computer], [Description]) VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, {10}, {11}, {12}, {13}, {14}, {15}, {16})",
                            args.HostName, mDomainName, Now, strUser, rec.TimeCreated, prop(6), prop(6), prop(5), "Permissions", prop(8), prop(9), "Permissions Changed", rec.ProviderName, rec.TaskDisplayName, CStr(rec.Id), rec.MachineName, strDescription)
                    Case 4663
                        ExecuteWithParameters("INSERT INTO [" & TableName("NTFS_Listener_File_Events") & "] ([Host Name], [Domain Name], [ReportGenerated Date], [Change made by], [Change made on], [Object Name], [Local Path], [Object Type], [Process Name], [Accesses], [Accesses Description], [Change Type], [Source], [Category], [Event ID], [Computer], [Description]) VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, {10}, {11}, {12}, {13}, {14}, {15}, {16})",
                            args.HostName, mDomainName, Now, strUser, rec.TimeCreated, prop(6), prop(6), prop(5), prop(11), prop(9), prop(8), "Object Accessed", rec.ProviderName, rec.TaskDisplayName, CStr(rec.Id), rec.MachineName, strDescription)
                    Case Else
                        Dim strClient As String = If(rec.Id = 5140, prop(5), "")
                        Dim strShare As String = If(rec.Id = 5140, prop(7), prop(5))
                        Dim strPath As String = If(rec.Id = 5140, prop(8), prop(6))
                        ExecuteWithParameters("INSERT INTO [" & TableName("NTFS_Listener_Share_Events") & "] ([Host Name], [Domain Name], [ReportGenerated Date], [Change made by], [Change made on], [Share Name], [Local Path], [Object Type], [Change Type], [Client Address], [Property Name], [Old Value], [New Value], [Source], [Category], [Event ID], [Computer], [Description]) VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, {10}, {11}, {12}, {13}, {14}, {15}, {16}, {17})",
                            args.HostName, mDomainName, Now, strUser, rec.TimeCreated, strShare, strPath, prop(4), rec.TaskDisplayName, strClient, "", "", "", rec.ProviderName, rec.TaskDisplayName, CStr(rec.Id), rec.MachineName, strDescription)
                End Select

                For Each objSpec As EventInfoSpecification In LogSettings.EventIDs
                    If objSpec.IsAlertChanges AndAlso CType(objSpec, EventInfoForAlerts).EventID = CStr(rec.Id) Then
                        Dim sqlCn As SqlConnection = Nothing
                        Dim oleCn As OleDbConnection = Nothing
                        OpenConnections(sqlCn, oleCn)
                        Dim objAlerts As New EmailAlerts(args.HostName, mDomainName, sqlCn, oleCn)
                        objAlerts.EventInfoSpecification = objSpec
                        objAlerts.EventRecordDetail = rec
                        objAlerts.LogPathName = LogSettings.LogPathName
                        objAlerts.StoreAndTriggerAlertDetails()
                        If sqlCn IsNot Nothing Then sqlCn.Close()
                        If oleCn IsNot Nothing Then oleCn.Close()
                    End If
                Next
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, ex.Message, c_class, "EventLogRecordWritten")
            End Try
        End Sub

        Private Sub OpenConnections(ByRef sqlCn As SqlConnection, ByRef oleCn As OleDbConnection)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                mGlob.OpenSQLConnection(sqlCn, SQLDBName)
            Else
                oleCn = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("ChangeAuditor.dat", True))
                oleCn.Open()
            End If
        End Sub

        ''' <summary>
        ''' Runs the statement with {n} standing for the n-th value, passed as a parameter.
        ''' </summary>
        Private Sub ExecuteWithParameters(ByVal strQuery As String, ByVal ParamArray Values() As Object)
            Dim sqlCn As SqlConnection = Nothing
            Dim oleCn As OleDbConnection = Nothing
            Try
                OpenConnections(sqlCn, oleCn)
                Dim cmd As System.Data.Common.DbCommand
                If sqlCn IsNot Nothing Then
                    cmd = sqlCn.CreateCommand()
                    cmd.CommandText = String.Format(strQuery, Enumerable.Range(0, Values.Length).Select(Function(i) CObj("@p" & i)).ToArray())
                Else
                    cmd = oleCn.CreateCommand()
                    cmd.CommandText = String.Format(strQuery, Enumerable.Repeat(CObj("?"), Values.Length).ToArray())
                End If
                For i As Integer = 0 To Values.Length - 1
                    Dim prm As System.Data.Common.DbParameter = cmd.CreateParameter()
                    prm.ParameterName = "@p" & i
                    prm.Value = If(Values(i), DBNull.Value)
                    cmd.Parameters.Add(prm)
                Next
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                mGlob.WriteToLog(Err.Number, ex.Message, c_class, "ExecuteWithParameters")
            Finally
                If sqlCn IsNot Nothing Then sqlCn.Close()
                If oleCn IsNot Nothing Then oleCn.Close()
            End Try
        End Sub
    End Class
End Class
