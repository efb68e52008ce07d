' Keeps a shared, per-host list of alert listening settings, where each host entry holds one spec
' per configured event ID, and lets the UI read, add, edit and remove those specs. An instance
' must be constructed first because its constructor supplies the shared list; until then, every
' shared method does nothing and returns Nothing, which is False for the Boolean functions. Add
' requests split comma-separated event IDs into one spec each, through GetEventIDSpecificDetails,
' which derives a share name per ID. Changes stay in memory until NotifySettingsChanged saves the
' list and then raises SettingsUpdated.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.Channel
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
    Public Class AlertOperations
#Region "Variables"

        Private Const ClassName As String = "AlertOperations"
        Private Const ComputerLimitError As String = "This Evaluation version only allows to configure 3 computers"
        ''' <summary>
        ''' Shared across all instances and read by every shared method; when it is Nothing, the
        ''' methods skip their work and return Nothing.
        ''' </summary>
        Private Shared m_MissionSettings As List(Of ListenerMissionSettings)
        ''' <summary>
        ''' Compared against only in the branch where p_ClearButtonClicked is True; the other Add
        ''' paths add hosts without checking it.
        ''' </summary>
        Private Shared m_ComputerLimit As Integer = 3

#End Region

#Region "Events"

        Friend Delegate Sub AlertsUpdatedHandler(ByVal UpdatedAlertDetails As List(Of ListenerMissionSettings))

        ''' <summary>
        ''' Raised only by NotifySettingsChanged, after a successful save, and it passes the whole
        ''' shared list.
        ''' </summary>
        Friend Shared Event SettingsUpdated As AlertsUpdatedHandler

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Stores the caller's list reference in the shared field, so later edits change that same
        ''' list, and whichever instance was constructed last supplies the list.
        ''' </summary>
        Friend Sub New(ByRef p_MissionSettings As List(Of ListenerMissionSettings))
            m_MissionSettings = p_MissionSettings
        End Sub

#End Region

#Region "GetEventIDDetails"

        ''' <summary>
        ''' Finds the host case-insensitively and copies each of its specs into a new
        ''' EventInfoForAlerts, keeping their order. It returns Nothing when the host is absent, has
        ''' no specs, or an error occurs.
        ''' </summary>
        Friend Function GetEventIDDetails(ByVal p_HostName As String) As List(Of EventInfoForAlerts)
            If m_MissionSettings Is Nothing Then Return Nothing
            Try
                Dim l_ListenerMissionSettings As ListenerMissionSettings
                ' The match ignores case, so "SRV01" finds an entry stored as "srv01"; only the
                ' first match is used.
                l_ListenerMissionSettings = m_MissionSettings.FirstOrDefault(Function(Detail) String.Equals(Detail.HostName, p_HostName, StringComparison.InvariantCultureIgnoreCase))

                If Not l_ListenerMissionSettings Is Nothing Then
                    Dim l_EventIDDetails As List(Of EventInfoForAlerts)

                    If l_ListenerMissionSettings.EventIDInfo IsNot Nothing AndAlso l_ListenerMissionSettings.EventIDInfo.Count > 0 Then
                        l_EventIDDetails = New List(Of EventInfoForAlerts)
                        l_ListenerMissionSettings.EventIDInfo.ForEach(Sub(ByVal wholeDetail As EventInfoSpecification)
                                                                          l_EventIDDetails.Add(New EventInfoForAlerts(wholeDetail.EventID, wholeDetail.ShareName, wholeDetail.EmailAlertConfigured, wholeDetail.SMTPServerName, wholeDetail.Sender, wholeDetail.Recipients, wholeDetail.AlertThreshold, wholeDetail.EventIDDescription))
                                                                      End Sub)

                        Return l_EventIDDetails
                    End If
                End If
            Catch ex As Exception
                ' An exception is logged and the method falls through to return Nothing.
                WriteToLog(Err.Number, ex.Message, ClassName, "GetEventIDDetails")
            End Try

            Return Nothing
        End Function

#End Region

#Region "AddAlertSettings"

        ''' <summary>
        ''' Adds or Updates or Deletes the Alert configuration for the given computer
        ''' </summary>
        Friend Shared Function AddOrUpdateOrDeleteAlertSettings(ByVal p_HostInfo As Domain, ByVal p_EventInfoForAlerts As EventInfoForAlerts, ByVal p_Operation As AppConstants.EntryAction, ByVal p_CurrentShareName As String, ByVal p_ClearButtonClicked As Boolean) As Boolean
            Try
                ' Returning Nothing from a Boolean function yields False.
                If p_HostInfo Is Nothing OrElse p_EventInfoForAlerts Is Nothing Then Return Nothing

                ' The first host added to an empty list is created directly, with no duplicate
                ' check and no limit check.
                If p_Operation = AppConstants.EntryAction.Add AndAlso Not m_MissionSettings Is Nothing AndAlso m_MissionSettings.Count = 0 Then
                    'Initialising the HostName and EventID settings in m_MissionSettings
                    InitialiseAlertSettings(p_HostInfo, p_EventInfoForAlerts)
                    Return True
                End If

                Dim l_ListenerMissionSettings As ListenerMissionSettings

                If Not m_MissionSettings Is Nothing Then
                    ' Stays Nothing when the host has no entry yet, which selects the "new host"
                    ' paths below.
                    l_ListenerMissionSettings = m_MissionSettings.FirstOrDefault(Function(Detail) String.Equals(Detail.HostName, p_HostInfo.HostName, StringComparison.InvariantCultureIgnoreCase))

                    Select Case p_Operation
                        Case AppConstants.EntryAction.Add
                            ' Here each comma-separated ID in the EventID string is checked. If
                            ' any already exists, no case returns and the result is False. A new
                            ' host is added here without comparing against m_ComputerLimit.
                            If Not p_ClearButtonClicked Then
                                If Not l_ListenerMissionSettings Is Nothing Then
                                    With l_ListenerMissionSettings
                                        ' The request is all-or-nothing: for "10,20", if 20
                                        ' already exists for the host, neither ID is added. IDs
                                        ' are not trimmed, so " 20" would not match a stored "20".
                                        If Not p_EventInfoForAlerts.EventID.Split(",").Any(Function(l_ID) IsEventIDExists(l_ID, .EventIDInfo)) Then
                                            ' The host credentials and DC option are overwritten
                                            ' with the latest values on each successful add.
                                            .UserName = p_HostInfo.UserName
                                            .Password = p_HostInfo.AuthInfo
                                            .DCInputOption = p_HostInfo.DCNameInputOption

                                            'Add an entry to be listened for the new EventID for listener service
                                            .EventIDInfo.AddRange(GetEventIDSpecificDetails(p_EventInfoForAlerts, p_HostInfo.HostName))

                                            Return True
                                        End If
                                    End With
                                Else
                                    'Add entry to be listened for Event & EventID detail
                                    InitialiseAlertSettings(p_HostInfo, p_EventInfoForAlerts)

                                    Return True
                                End If
                            Else
                                If l_ListenerMissionSettings Is Nothing Then
                                    ' Applies only to a new host: with 3 hosts stored and a limit
                                    ' of 3, the user sees the limit message and the result is
                                    ' False.
                                    If Not m_MissionSettings.Count = m_ComputerLimit Then
                                        'Add entry to be listened for Event & EventID detail
                                        InitialiseAlertSettings(p_HostInfo, p_EventInfoForAlerts)

                                        Return True
                                    Else
                                        MessageBox.Show(ComputerLimitError, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        Return False
                                    End If
                                Else
                                    ' The host already exists here, so this path never increases
                                    ' the host count; it blocks only when the count is already
                                    ' above the limit.
                                    If m_MissionSettings.Count <= m_ComputerLimit Then
                                        With l_ListenerMissionSettings
                                            ' Unlike the path above, IDs are handled one by one:
                                            ' duplicates trigger a message and are skipped, the
                                            ' rest are added, and True is returned even if every
                                            ' ID was a duplicate.
                                            For Each l_EventID As String In p_EventInfoForAlerts.EventID.Split(",").ToArray
                                                If Not IsEventIDExists(l_EventID, .EventIDInfo) Then
                                                    .UserName = p_HostInfo.UserName
                                                    .Password = p_HostInfo.AuthInfo
                                                    .DCInputOption = p_HostInfo.DCNameInputOption

                                                    'Reset EventID value to individual value
                                                    p_EventInfoForAlerts.EventID = l_EventID

                                                    'Add an entry to be listened for the new EventID for listener service
                                                    .EventIDInfo.AddRange(GetEventIDSpecificDetails(p_EventInfoForAlerts, p_HostInfo.HostName))
                                                Else
                                                    MessageBox.Show(String.Format("Event ID '{0}' is already configured for the host '{1}'.", l_EventID, p_HostInfo.HostName), "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                                End If
                                            Next
                                        End With

                                        Return True
                                    Else
                                        MessageBox.Show(ComputerLimitError, "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        Return False
                                    End If
                                End If
                            End If
                        Case AppConstants.EntryAction.Remove, AppConstants.EntryAction.Edit
                            If Not l_ListenerMissionSettings Is Nothing Then
                                With l_ListenerMissionSettings
                                    If Not .EventIDInfo Is Nothing Then
                                        Dim l_EventIDExists As EventInfoSpecification
                                        ' Edit and Remove act only on the first spec whose EventID
                                        ' matches the request's EventID, ignoring case.
                                        l_EventIDExists = .EventIDInfo.FirstOrDefault(Function(Eve) String.Equals(Eve.EventID, p_EventInfoForAlerts.EventID, StringComparison.InvariantCultureIgnoreCase))

                                        If Not l_EventIDExists Is Nothing Then
                                            If p_Operation = AppConstants.EntryAction.Edit Then
                                                With l_EventIDExists
                                                    ' The value already matched ignoring case, so this
                                                    ' assignment can only change the letter casing of
                                                    ' the stored ID.
                                                    .EventID = p_EventInfoForAlerts.EventID

                                                    'Specifically to handle the case where Event Log is cleared for 
                                                    'the selected remote computer and the corresponding email alert settings is edited
                                                    'In such case, the corresponding row must be updated with the current
                                                    'share name as '\\COMPUTERNAME'
                                                    If .EventID = "5142" Then
                                                        ' p_CurrentShareName is prefixed with two
                                                        ' backslashes, so "SRV01" becomes "\\SRV01".
                                                        .ShareName = "\\" & p_CurrentShareName
                                                    Else
                                                        .ShareName = p_EventInfoForAlerts.ShareName
                                                    End If

                                                    .EmailAlertConfigured = p_EventInfoForAlerts.EmailAlertConfigured
                                                    .SMTPServerName = p_EventInfoForAlerts.SMTPServerName
                                                    .Sender = p_EventInfoForAlerts.Sender
                                                    .Recipients = p_EventInfoForAlerts.Recipients
                                                    .AlertThreshold = p_EventInfoForAlerts.AlertThreshold
                                                    .EventIDDescription = p_EventInfoForAlerts.EventIDDescription
                                                End With
                                            End If

                                            If p_Operation = AppConstants.EntryAction.Remove Then
                                                'Remove the required spec from EventIDInfo
                                                .EventIDInfo.Remove(l_EventIDExists)

                                                'To Remove the Listener Mission settings if no Event is configured for the host
                                                If .EventIDInfo.Count = 0 Then m_MissionSettings.Remove(l_ListenerMissionSettings)
                                            End If

                                            ' If no matching spec is found, control falls through
                                            ' and the result is False.
                                            Return True
                                        End If
                                    End If
                                End With
                            End If
                    End Select
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, ex.Message, ClassName, "AddOrUpdateOrDeleteAlertSettings")
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Builds one spec per comma-separated ID. The two loops differ only in the flag passed:
        ''' "Yes" when EmailAlertConfigured is exactly "Yes", which is case-sensitive, and "No" for
        ''' any other value. The third argument is always "True".
        ''' </summary>
        Private Shared Function GetEventIDSpecificDetails(ByVal p_EventInfoForAlerts As EventInfoForAlerts, ByVal p_HostName As String) As List(Of EventInfoSpecification)
            Dim SpecificEventDetail As New List(Of EventInfoSpecification)
            Dim l_ShareName As String = String.Empty

            If Not p_EventInfoForAlerts Is Nothing Then
                If p_EventInfoForAlerts.EmailAlertConfigured = "Yes" Then
                    For Each l_EventID As String In p_EventInfoForAlerts.EventID.Split(",").ToArray
                        l_ShareName = String.Empty

                        ' For these IDs, the share list is filtered by SetShareNameForMedia; if no
                        ' entry survives, no spec is created for that ID.
                        If l_EventID = "5140" Or l_EventID = "5143" Or l_EventID = "5144" Then
                            l_ShareName = SetShareNameForMedia(p_EventInfoForAlerts.ShareName)
                            If Not String.IsNullOrEmpty(l_ShareName) Then
                                SpecificEventDetail.Add(New EventInfoSpecification(l_EventID, l_ShareName, True.ToString, "Yes", p_EventInfoForAlerts.SMTPServerName, p_EventInfoForAlerts.Sender, p_EventInfoForAlerts.Recipients, p_EventInfoForAlerts.AlertThreshold, p_EventInfoForAlerts.EventIDDescription))
                            End If
                        ElseIf l_EventID = "5142" Then
                            ' This ID ignores the given share name and uses the host, so "SRV01"
                            ' becomes "\\SRV01".
                            l_ShareName = String.Format("\\{0}", p_HostName)
                            SpecificEventDetail.Add(New EventInfoSpecification(l_EventID, l_ShareName, True.ToString, "Yes", p_EventInfoForAlerts.SMTPServerName, p_EventInfoForAlerts.Sender, p_EventInfoForAlerts.Recipients, p_EventInfoForAlerts.AlertThreshold, p_EventInfoForAlerts.EventIDDescription))
                        Else
                            ' All other IDs keep the share name string exactly as given.
                            SpecificEventDetail.Add(New EventInfoSpecification(l_EventID, p_EventInfoForAlerts.ShareName, True.ToString, "Yes", p_EventInfoForAlerts.SMTPServerName, p_EventInfoForAlerts.Sender, p_EventInfoForAlerts.Recipients, p_EventInfoForAlerts.AlertThreshold, p_EventInfoForAlerts.EventIDDescription))
                        End If
                    Next
                Else
                    For Each l_EventID As String In p_EventInfoForAlerts.EventID.Split(",").ToArray
                        l_ShareName = String.Empty

                        If l_EventID = "5140" Or l_EventID = "5143" Or l_EventID = "5144" Then
                            l_ShareName = SetShareNameForMedia(p_EventInfoForAlerts.ShareName)
                            If Not String.IsNullOrEmpty(l_ShareName) Then
                                SpecificEventDetail.Add(New EventInfoSpecification(l_EventID, l_ShareName, True.ToString, "No", p_EventInfoForAlerts.SMTPServerName, p_EventInfoForAlerts.Sender, p_EventInfoForAlerts.Recipients, p_EventInfoForAlerts.AlertThreshold, p_EventInfoForAlerts.EventIDDescription))
                            End If
                        ElseIf l_EventID = "5142" Then
                            l_ShareName = String.Format("\\{0}", p_HostName)
                            SpecificEventDetail.Add(New EventInfoSpecification(l_EventID, l_ShareName, True.ToString, "No", p_EventInfoForAlerts.SMTPServerName, p_EventInfoForAlerts.Sender, p_EventInfoForAlerts.Recipients, p_EventInfoForAlerts.AlertThreshold, p_EventInfoForAlerts.EventIDDescription))
                        Else
                            SpecificEventDetail.Add(New EventInfoSpecification(l_EventID, p_EventInfoForAlerts.ShareName, True.ToString, "No", p_EventInfoForAlerts.SMTPServerName, p_EventInfoForAlerts.Sender, p_EventInfoForAlerts.Recipients, p_EventInfoForAlerts.AlertThreshold, p_EventInfoForAlerts.EventIDDescription))
                        End If
                    Next
                End If

                Return SpecificEventDetail
            End If

            ' Reached only when p_EventInfoForAlerts is Nothing; the callers in this class already
            ' reject that case.
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns False when the list is Nothing, because the function then falls through to its
        ''' default value. The comparison ignores case but does not trim spaces.
        ''' </summary>
        Private Shared Function IsEventIDExists(ByVal p_EventID As String, ByVal p_EventIDDetails As List(Of EventInfoSpecification)) As Boolean
            If Not p_EventIDDetails Is Nothing Then
                Return p_EventIDDetails.Exists(Function(wholeDetail) String.Equals(wholeDetail.EventID, p_EventID, StringComparison.InvariantCultureIgnoreCase))
            End If
        End Function

        ''' <summary>
        ''' Appends a new host entry without checking for an existing one; callers reach this only
        ''' after finding no entry for the host or an empty list.
        ''' </summary>
        Private Shared Sub InitialiseAlertSettings(ByVal p_HostInfo As Domain, ByVal p_EventInfoForAlerts As EventInfoForAlerts)
            If Not m_MissionSettings Is Nothing Then
                With p_HostInfo
                    Dim l_EventIDSpecDetails As List(Of EventInfoSpecification) = New List(Of EventInfoSpecification)
                    l_EventIDSpecDetails.AddRange(GetEventIDSpecificDetails(p_EventInfoForAlerts, .HostName))

                    Dim l_NewSettings As New ListenerMissionSettings(.HostName, .DomainName, .UserName, l_EventIDSpecDetails, .DCNameInputOption)
                    ' The password is set after construction because the constructor call here
                    ' does not take it.
                    l_NewSettings.Password = .AuthInfo
                    m_MissionSettings.Add(l_NewSettings)
                End With
            End If
        End Sub

        ''' <summary>
        ''' Saving comes first, so subscribers are notified only once the list has been written; on
        ''' a failed save or a Nothing list, the result is False.
        ''' </summary>
        Friend Shared Function NotifySettingsChanged() As Boolean
            If Not m_MissionSettings Is Nothing Then
                If XmlSettingsWriter.SaveAlertSettings(m_MissionSettings) Then
                    RaiseEvent SettingsUpdated(m_MissionSettings)
                    Return True
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Keeps only the comma-separated entries that have at most two path segments and returns
        ''' them comma-joined in their original form. Example: "\\SRV\Data,\\SRV\Data\Sub" gives
        ''' "\\SRV\Data". A Nothing input throws here, and the caller's Try block logs it.
        ''' </summary>
        Private Shared Function SetShareNameForMedia(ByVal p_ShareName As String) As String
            Dim l_ShareNames As String = String.Empty
            Dim l_ShareNameList As List(Of String) = p_ShareName.Split(",").ToList
            Dim l_ShareName As String
            Dim l_ShareNameCount As Integer

            For l_ShareNamePtr As Integer = 0 To l_ShareNameList.Count - 1
                l_ShareName = l_ShareNameList(l_ShareNamePtr)
                ' Removes every "\\" pair anywhere in the entry, not just the leading one, before
                ' the segments are counted.
                l_ShareName = l_ShareName.Replace("\\", "")
                ' "SRV\Data" splits into 2 segments and is kept; "SRV\Data\Sub" splits into 3 and
                ' is dropped.
                l_ShareNameCount = l_ShareName.Split("\").ToArray.Length

                If l_ShareNameCount <= 2 Then
                    'Set only '\\COMPUTERNAME' & '\\COMPUTERNAME\SHARE'; deeper paths such as
                    '\\COMPUTERNAME\SHARE\FILE' are skipped
                    If String.IsNullOrEmpty(l_ShareNames) Then
                        ' The untouched original entry, including its leading backslashes, is what
                        ' gets stored.
                        l_ShareNames = l_ShareNameList(l_ShareNamePtr)
                    Else
                        l_ShareNames = l_ShareNames & "," & l_ShareNameList(l_ShareNamePtr)
                    End If
                End If
            Next

            Return l_ShareNames
        End Function

#End Region

    End Class
End Namespace
