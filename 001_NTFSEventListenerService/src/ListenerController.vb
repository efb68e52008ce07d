' Decides whether the audit listener may start, and starts or stops it. StartListening creates one
' Audit on its first call and runs the readiness check. Only when the check passes does it clear
' the stored startup error and begin listening; otherwise the reason found is stored through
' ListenerStatusInfo. The check tests database settings first and alert settings only after that,
' both writing one shared error string, then checks the back-end store itself. StopListening
' returns the Audit's own stop result.
Imports NTFSChangeAuditorAnalyser
Imports NTFSSecurityManagementSuiteCommon
Imports Common = NTFSSecurityManagementSuiteCommon
Public Class ListenerController
    Private Const cClassName As String = "EventListenerService.ListenerController"
    ''' <summary>
    ''' Created lazily by StartListening and reused afterwards; StopListening returns False while it
    ''' is still Nothing.
    ''' </summary>
    Dim m_Audit As Audit
    Friend Sub StartListening()
        If m_Audit Is Nothing Then
            m_Audit = New Audit
        End If
        If IsEssentialsAvailableForServiceStarting() = True Then
            ' An empty string replaces any error stored by an earlier failed start.
            Common.Channel.Operations.ListenerStatusInfo.SetStartUpErrorDetails(String.Empty)
            m_Audit.StartListeningForEvents()
        End If
    End Sub
    Friend Function StopListening()
        Try
            If m_Audit IsNot Nothing Then
                Dim bResult As Boolean = m_Audit.StopListeningEvents()
                WriteToLog(Err.Number, "Stopped - " & bResult, cClassName, "StopListening")
                Return bResult
            Else
                Return False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cClassName, "StopListening")
            Return False
        End Try

    End Function
    Private Function IsEssentialsAvailableForServiceStarting() As Boolean
        Try
            If m_Audit Is Nothing Then
                Return False
            End If
            Dim strErrorDetails As String = String.Empty
            ' AndAlso reads the alert settings only after the database settings pass, so the
            ' message kept names the first failure.
            If CheckForDBSettings(strErrorDetails) = True AndAlso CheckForEmailAlertSettings(strErrorDetails) = True Then
                If Common.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' For an Access back end, a failed file check returns False without setting a
                    ' message, so nothing new is stored.
                    If m_Audit.CheckForMDB("ChangeAuditor.dat") = True Then
                        Return True
                    End If
                ElseIf Common.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ' The SQL database name is recomputed from the creation setting before
                    ' Database.SQLDBName is checked.
                    mGlob.DBNameforSQL = mGlob.GetDBNameForSQL(Common.ADConnectionManager.SQLDatabaseCreation)
                    If m_Audit.CheckDB(Database.SQLDBName) = True Then
                        Return True
                    Else
                        strErrorDetails = "Failed to create application database."
                    End If
                End If
            End If

            If String.IsNullOrEmpty(strErrorDetails) = False Then
                Common.Channel.Operations.ListenerStatusInfo.SetStartUpErrorDetails(strErrorDetails)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cClassName, "IsEssentialsAvailableForServiceStarting")
        End Try
        ' Nothing converts to False, so every path that did not return True reports not ready,
        ' including a caught exception.
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns True for an Access back end once settings exist, or for SQL Server the result of
    ''' opening a test connection; other back-end values and exceptions fall through to False.
    ''' </summary>
    Private Function CheckForDBSettings(ByRef strErrorDetails As String) As Boolean
        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Try
            If Common.Utilities.IsDataBaseSettingsAvailable() = True Then
                If Common.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Return True
                ElseIf Common.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    If Common.Utilities.IsSQLServerSettingsAvailable = True Then
                        mGlob.DBNameforSQL = mGlob.GetDBNameForSQL(Common.ADConnectionManager.SQLDatabaseCreation)
                        ' Finally closes this connection after the result is taken, so the check
                        ' leaves no connection open.
                        Return Database.OpenSQLConnectionEx(Database.SQLDBName, sqlConnection, "IsSQLServerSettingsAvailable", "")
                    Else
                        strErrorDetails = "Error occured in fetching SQL server settings."
                    End If
                End If
            Else
                strErrorDetails = "Error occured in fetching database settings."
                Return False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cClassName, "IsSQLServerSettingsAvailable")
        Finally
            If sqlConnection IsNot Nothing Then
                Database.CloseSQLCOnnection(sqlConnection)
            End If
        End Try
    End Function
    Private Function CheckForEmailAlertSettings(ByRef strErrorDetails As String) As Boolean
        Try
            Dim objEmailAlertSettings As List(Of Common.Channel.ListenerMissionSettings) = Common.Utilities.GetEmailAlertSettingsFromXML()
            ' Only a missing list fails; an empty list still returns True.
            If objEmailAlertSettings Is Nothing Then

                strErrorDetails = "No alert settings were defined."
                WriteToLog(Err.Number, strErrorDetails, cClassName, "IsXMLSettingsEnvironmentSuited")
                Return False
            End If
            Return True
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, cClassName, "IsXMLSettingsEnvironmentSuited")
        End Try
        Return Nothing
    End Function
End Class
