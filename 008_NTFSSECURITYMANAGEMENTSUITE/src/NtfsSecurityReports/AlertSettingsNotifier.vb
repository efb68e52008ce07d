' Decides whether the running audit service must be resynchronised after the listener alert
' settings are edited. The constructor takes a snapshot of the stored alert settings. The public
' checks compare that snapshot either with the edited list of listener settings or with a list of
' domain names whose entries must be dropped. The restart path, SynchronizeRunningService, runs
' only when a check finds a change. The caller learns of it through the IsStarted argument, which
' is passed by reference.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.Channel
Imports NTFSSecurityManagementSuiteCommon.Channel.BaseClasses


Imports System.Security
Imports System.Security.Permissions


Namespace NtfsSecurityReports
Friend Class AlertSettingsNotifier
    Implements AppConstants.IListenerChangeWatcher
    Implements AppConstants.IDeletedDomainChecker, AppConstants.IServiceRestarter

#Region "Class constants"

    Private Const LogCaller As String = "NTFSSecurityManagementSuite-StoredSettingsChangeNotifier"

#End Region

#Region "Private member variables "


    ''' <summary>
    ''' The section this notifier was built for. SynchronizeRunningService tests it against a bit
    ''' mask.
    ''' </summary>
    Dim _StoredSettingsType As AppConstants.SettingsSection

    ''' <summary>
    ''' The snapshot read once at construction. Each comparison uses this object rather than
    ''' re-reading the stored settings.
    ''' </summary>
    Dim StoredStoredSettings As Object

#End Region

#Region "Constructors and Initialization routines"

    ''' <summary>
    ''' Build this object before the settings are changed, because the snapshot taken here is the
    ''' baseline for every later comparison.
    ''' </summary>
    Friend Sub New(ByVal pSettingsType As AppConstants.SettingsSection)

        _StoredSettingsType = pSettingsType
        InitializeLocalVariables()

    End Sub

    Private Sub InitializeLocalVariables()

        Select Case _StoredSettingsType

            Case AppConstants.SettingsSection.AlertSettings

                StoredStoredSettings = ReportHelpers.GetAlertSettingsFromXML

            Case AppConstants.SettingsSection.DomainSettings

                ' The domain section loads the same alert settings list, because the domain check
                ' filters that list by domain name.
                StoredStoredSettings = ReportHelpers.GetAlertSettingsFromXML

        End Select

    End Sub

#End Region

#Region "Public Methods "

    ''' <summary>
    ''' IsStarted is set to True only when a restart happened. Otherwise it keeps whatever value the
    ''' caller passed in.
    ''' </summary>
    Public Sub CheckForChanges(ByVal FinalListenerMissionDetails As List(Of ListenerMissionSettings), ByRef IsStarted As Boolean) Implements AppConstants.IListenerChangeWatcher.CheckForChanges
        If IsFinalAlertSettingsInducesServiceRestart(FinalListenerMissionDetails) = True Then
            SynchronizeRunningService()
            IsStarted = True
        End If
    End Sub

    ''' <summary>
    ''' Behaves like CheckForChanges, but it removes the entries for the listed domains instead of
    ''' comparing two lists.
    ''' </summary>
    Public Sub CheckForChanges1(ByVal FinalDomainDetails As List(Of String), ByRef IsStarted As Boolean) Implements AppConstants.IDeletedDomainChecker.CheckForChanges
        If IsFinalDomainSettingsInducesServiceRestart(FinalDomainDetails) = True Then
            SynchronizeRunningService()
            IsStarted = True
        End If
    End Sub

    Public Sub RestartService() Implements AppConstants.IServiceRestarter.RestartService
        SynchronizeRunningService()
    End Sub

#End Region

#Region "Private Methods "

    ''' <summary>
    ''' Removes every stored entry whose DomainName appears in the given list and saves the rest. It
    ''' returns True only when the settings were saved. Example: entries for domains A, B and A with
    ''' the list {A} save only the B entry. The save still happens when nothing matched.
    ''' </summary>
    Private Function IsFinalDomainSettingsInducesServiceRestart(ByVal FinalDomainDetails As List(Of String)) As Boolean
        Try

            Dim InitialAlertSettings As List(Of ListenerMissionSettings) = Nothing

            Try
                ' CType on a reference yields the same object, or Nothing when the snapshot is
                ' empty. A snapshot of another type is logged and answered with False.
                InitialAlertSettings = CType(StoredStoredSettings, List(Of ListenerMissionSettings))
            Catch ex As InvalidCastException

                mGlob.WriteToLog(Err.Number, "Cast failed for Alert settings . Message - " & ex.Message, LogCaller, _
                                 "IsFinalAlertSettingsInducesServiceRestart")
                Return False

            End Try

            If Not InitialAlertSettings Is Nothing AndAlso InitialAlertSettings.Count > 0 Then

                Dim DomainAlertSettings As New List(Of ListenerMissionSettings)
                For Each Domain As ListenerMissionSettings In InitialAlertSettings
                    ' List(Of String).Contains uses default string equality, so domain names must
                    ' match exactly, including case.
                    If FinalDomainDetails.Contains(Domain.DomainName) Then
                        DomainAlertSettings.Add(Domain)
                    End If
                Next

                If Not DomainAlertSettings Is Nothing AndAlso DomainAlertSettings.Count > 0 Then
                    For Each Domain As ListenerMissionSettings In DomainAlertSettings
                        ' Matches are collected first and removed afterwards, because removing
                        ' items while enumerating the same list would throw. The removal also
                        ' changes the cached snapshot itself.
                        InitialAlertSettings.Remove(Domain)
                    Next
                End If

                If XmlSettingsWriter.SaveAlertSettings(InitialAlertSettings) = True Then
                    Return True
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, LogCaller, _
                             "IsFinalDomainSettingsInducesServiceRestart")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns True when the host count changed or when a host present in both lists changed its
    ''' details. When an exception is caught, the function ends without a Return and so yields the
    ''' default False.
    ''' </summary>
    Private Function IsFinalAlertSettingsInducesServiceRestart(ByVal FinalAlertSettings As List(Of ListenerMissionSettings)) As Boolean

        Dim InitialAlertSettings As List(Of ListenerMissionSettings) = Nothing

        Try

            Try
                InitialAlertSettings = CType(StoredStoredSettings, List(Of ListenerMissionSettings))
            Catch ex As InvalidCastException

                mGlob.WriteToLog(Err.Number, "Cast failed for Alert settings . Message - " & ex.Message, LogCaller, _
                                 "IsFinalAlertSettingsInducesServiceRestart")
                Return False

            End Try

            ' When both lists are Nothing there is nothing to compare, so no restart is requested.
            If FinalAlertSettings Is Nothing AndAlso InitialAlertSettings Is Nothing Then
                mGlob.WriteToLog(Err.Number, "No alert settings is configured yet.", LogCaller, _
                                 "IsFinalAlertSettingsInducesServiceRestart")
                Return False
            End If

            ' A Nothing list counts as 0. Example: 2 stored hosts against 3 edited hosts gives 3
            ' <> 2, so the function returns True without comparing details.
            If GetHostsCountAddedInAlertSettings(FinalAlertSettings) <> GetHostsCountAddedInAlertSettings(InitialAlertSettings) Then
                mGlob.WriteToLog(Err.Number, "Hosts added or removed", LogCaller, _
                                 "IsFinalAlertSettingsInducesServiceRestart")
                Return True
            End If

            Dim RetStatus As Boolean = IsAnyAlertSettingsModificationInSameDCsAlone(InitialAlertSettings, FinalAlertSettings)

            If RetStatus = True Then
                mGlob.WriteToLog(Err.Number, "Hosts are stable. EventInfo is changed.", LogCaller, _
                                 "IsFinalAlertSettingsInducesServiceRestart")
            End If

            Return RetStatus

        Catch exc As Exception
            mGlob.WriteToLog(Err.Number, exc.Message, LogCaller, _
                             "IsFinalAlertSettingsInducesServiceRestart")
        End Try

    End Function

    ''' <summary>
    ''' A function that ends without a Return yields the default Integer 0, which is what a Nothing
    ''' list gets here.
    ''' </summary>
    Private Function GetHostsCountAddedInAlertSettings(ByVal AlertSettings As List(Of ListenerMissionSettings)) As Integer

        If Not AlertSettings Is Nothing Then
            Return AlertSettings.Count
        End If

    End Function

    ''' <summary>
    ''' For each edited entry, searches the snapshot for an entry with the same host name (ignoring
    ''' case) whose details differ. Finding one returns True. Edited hosts with no stored match do
    ''' not count here, since the host count check covers additions. If nothing is found, or an
    ''' exception is caught, the result is the default False.
    ''' </summary>
    Private Function IsAnyAlertSettingsModificationInSameDCsAlone(ByVal InitialAlertSettings As List(Of ListenerMissionSettings), ByVal FinalAlertSettings As List(Of ListenerMissionSettings)) As Boolean

        Try
            For Each FinalSetting As ListenerMissionSettings In FinalAlertSettings

                ' The lambda returns False for entries with a different host name, because it runs
                ' to its end without a Return. A matching host with nothing changed reaches the
                ' final Except check, which is False when the event IDs are the same.
                If Not InitialAlertSettings.FirstOrDefault(Function(Initial)
                                                               With Initial
                                                                   If ReportHelpers.IsStringsEqualsIgnoringCase(.HostName, FinalSetting.HostName) Then
                                                                       ' User names are compared ignoring case, but
                                                                       ' passwords are compared exactly.
                                                                       If Not ReportHelpers.IsStringsEqualsIgnoringCase(.UserName, FinalSetting.UserName) OrElse _
                                                                           Not String.Equals(.Password, FinalSetting.Password) Then Return True
                                                                       ' A different number of event entries counts as a
                                                                       ' change at once. Only lists of equal length are
                                                                       ' compared entry by entry.
                                                                       If .EventIDInfo.Count = FinalSetting.EventIDInfo.Count Then
                                                                           ' match the same event IDS
                                                                           Dim ChangedEventIDs = From ini In .EventIDInfo
                                                                                                 Let initialeve = ini
                                                                                                 From fieve In FinalSetting.EventIDInfo
                                                                                                 Let finaleve = fieve
                                                                                                 Where initialeve.EventID = finaleve.EventID AndAlso _
                                                                                                     ((initialeve.AlertThreshold <> finaleve.AlertThreshold) OrElse _
                                                                                                     (Not ReportHelpers.IsStringsEqualsIgnoringCase(initialeve.ShareName, finaleve.ShareName)) OrElse _
                                                                                                     (Not ReportHelpers.IsStringsEqualsIgnoringCase(initialeve.SMTPServerName, finaleve.SMTPServerName)) OrElse _
                                                                                                     (Not ReportHelpers.IsStringsEqualsIgnoringCase(initialeve.Sender, finaleve.Sender)) OrElse _
                                                                                                     (Not ReportHelpers.IsStringsEqualsIgnoringCase(initialeve.EventIDDescription, finaleve.EventIDDescription)) OrElse _
                                                                                                     (Not ReportHelpers.IsStringsEqualsIgnoringCase(initialeve.EmailAlertConfigured, finaleve.EmailAlertConfigured)) OrElse _
                                                                                                     (Not ReportHelpers.IsStringsEqualsIgnoringCase(initialeve.Recipients, finaleve.Recipients)))
                                                                                                 Select initialeve

                                                                           ' Pairs with the same EventID that differ in any
                                                                           ' alert field mark a change. After that, with equal
                                                                           ' counts, an ID found in the stored entry but
                                                                           ' missing from the edited entry means one ID was
                                                                           ' swapped for another.
                                                                           If ChangedEventIDs.Count > 0 Then
                                                                               Return True
                                                                           End If

                                                                           ' new event ids added or removed from an existing DC
                                                                           Return _
                                                                               .EventIDInfo.Select(Function(iniUneve) iniUneve.EventID).Except(FinalSetting.EventIDInfo.Select(Function(finUneve) finUneve.EventID)).Count > 0
                                                                       Else
                                                                           Return True
                                                                       End If
                                                                   End If
                                                               End With
                                                           End Function) Is Nothing Then
                    ' A stored entry matched with changed details is enough, so the loop stops at
                    ' the first edited host that has a difference.
                    Return True
                End If

            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, LogCaller, _
                             "IsAnyAlertSettingsModificationInSameDCsAlone")
        End Try

    End Function

    Public Sub SynchronizeRunningService()

        ' The test passes only when every bit set in the section value is also set in the mask 11.
        ' Only then is the audit service told to synchronise.
        If (_StoredSettingsType And CType(11, AppConstants.SettingsSection)) = _StoredSettingsType Then
            Dim WinSvc As IWindowsServiceManager = New NTFSChangeAuditorAnalyser.Audit
            WinSvc.SynchronizeService()
        End If

    End Sub

#End Region

End Class

End Namespace
