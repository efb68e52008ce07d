Imports NTFSSecurityManagementSuiteCommon.Channel.BaseClasses

Namespace Channel
    ''' <summary>
    ''' Plain public-field holder for one monitored event ID and its e-mail alert settings. The
    ''' parameterless constructor leaves every field Nothing, and AlertThreshold 0, for serializers
    ''' and subclasses.
    ''' </summary>
    Public Class EventInfoForAlerts
        Public EventID As String
        Public EmailAlertConfigured As String
        Public SMTPServerName As String
        Public Sender As String
        Public Recipients As String
        Public AlertThreshold As Integer
        Public EventIDDescription As String
        Public ShareName As String

        'Additional Parameters for Alert
        Public StartdateandTime As String
        Public RepeatTask As String
        Public EventQuery As String

        ''' <summary>
        ''' The last three parameters default to an empty string, so callers that omit them get ""
        ''' rather than Nothing in StartdateandTime, RepeatTask and EventQuery.
        ''' </summary>
        Public Sub New(ByVal EventIDToListen As String, ByVal ShareFolderName As String, ByVal EmailConfigured As String, ByVal SMTPName As String, ByVal SenderID As String, ByVal RecipientsID As String, ByVal AlertThresholdValue As Integer, ByVal EventIDDesc As String, Optional ByVal strStartDateTime As String = "", Optional ByVal strRepeatTask As String = "", Optional ByVal strEventQuery As String = "")
            EventID = EventIDToListen
            ShareName = ShareFolderName
            EmailAlertConfigured = EmailConfigured
            SMTPServerName = SMTPName
            Sender = SenderID
            Recipients = RecipientsID
            ' Stored as given with no range check, so zero or negative values pass through.
            AlertThreshold = AlertThresholdValue
            EventIDDescription = EventIDDesc
            StartdateandTime = strStartDateTime
            RepeatTask = strRepeatTask
            EventQuery = strEventQuery
        End Sub
        Public Sub New()
        End Sub
    End Class
    ''' <summary>
    ''' The two flags below are XmlIgnore, so XML serialization drops them and a deserialized
    ''' instance has both False whatever was saved.
    ''' </summary>
    <Serializable()> _
    Public Class EventInfoSpecification
        Inherits EventInfoForAlerts
        <Xml.Serialization.XmlIgnore()>
        Public IsEnhanceADChange As Boolean
        <Xml.Serialization.XmlIgnore()>
        Public IsAlertChanges As Boolean

        Public Sub New(ByVal EventIDToListen As String, ByVal ShareFolderName As String, ByVal EnhanceADChange As String, ByVal AlertChanges As String, ByVal SMTPName As String, ByVal SenderID As String, ByVal RecipientsID As String, ByVal AlertThresholdValue As Integer, ByVal EventIDDescription As String)
            ' The raw AlertChanges text becomes EmailAlertConfigured, and the three optional alert
            ' fields are set to "" explicitly.
            MyBase.New(EventIDToListen, ShareFolderName, AlertChanges, SMTPName, SenderID, RecipientsID, AlertThresholdValue, EventIDDescription, "", "", "")
            ' Exact, case-sensitive match. Only "No" turns alerts off; "no", "" or any other text
            ' sets IsAlertChanges to True. EmailAlertConfigured keeps the original string either
            ' way.
            If AlertChanges = "No" Then
                ' CBool on a string accepts "True" or "False" in any case, or a number, where
                ' nonzero is True. Other text such as "Yes" throws InvalidCastException.
                IsEnhanceADChange = CBool(EnhanceADChange)
                IsAlertChanges = False
            Else
                IsEnhanceADChange = CBool(EnhanceADChange)
                IsAlertChanges = True
            End If
        End Sub
        ''' <summary>
        ''' Used by deserialization; both flags stay False.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' This class maintains the information
    ''' about mission settings of the event listener
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ListenerMissionSettings
        Inherits UIADCConnection

        ''' <summary>
        ''' Holds the caller's list by reference, not a copy, so later changes to that list show
        ''' through here.
        ''' </summary>
        Public EventIDInfo As List(Of EventInfoSpecification)
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Interface variable which
        ''' stands for Input options to get the Domain Controller (DC) name. In it possible cases enter the DC manually within the application or autogenerate the same
        ''' from some other classes.
        ''' <para>
        ''' Applicable for various windows services. Generally used to inform the services about the way to handle the
        ''' DC entry. 
        ''' </para>
        ''' </summary>
        ''' <remarks></remarks>
        Public Overloads Property DCInputOption As DomainControllerNameInputOptionEnum
            Get
                ' Overloads hides the base property by signature but reads and writes the same
                ' base field, so a UIADCConnection reference sees the same value.
                Return MyBase.DCInputOption
            End Get
            Set(value As DomainControllerNameInputOptionEnum)
                MyBase.DCInputOption = value
            End Set
        End Property
        Public Sub New(ByVal HostName As String, ByVal DomainName As String, ByVal UserName As String, ByVal EventIDDetails As List(Of EventInfoSpecification), Optional ByVal DCInputMode As DomainControllerNameInputOptionEnum = DomainControllerNameInputOptionEnum.DCNameInputOptionUnknown)
            ' The password goes in as Nothing, so Password must be set afterwards if credentials
            ' are needed; EventQuery takes its default of "".
            MyBase.New(HostName, DomainName, UserName, Nothing, DCInputMode)
            EventIDInfo = EventIDDetails
            ' Writes the same value the base constructor already stored.
            DCInputOption = DCInputMode
        End Sub
    End Class
    ''' <summary>
    ''' Contains the properties for subscription like
    ''' <para>EventQuery</para>
    ''' <para>EventIDs</para>
    ''' <para>BookmarkLocation... etc</para>
    ''' </summary>
    ''' <remarks></remarks>
    Public Class EventLogSettings
        ''' <summary>
        ''' Unset fields start as Nothing, False or 0; only TolerateQueryErrors and
        ''' ReadExistingEvents start as True.
        ''' </summary>
        Private _eventid As List(Of EventInfoSpecification)
        Private _eventquery As String
        Private _logpathname As String
        ''' <summary>
        ''' Starts at the enum's zero value, which is neither LogName nor FilePath; set it to match
        ''' what LogPathName holds.
        ''' </summary>
        Private _pathtype As System.Diagnostics.Eventing.Reader.PathType
        Private _tolerateQueryErrors As Boolean = True
        Private _readexistingevents As Boolean = True
        Private _bookMarkLocation As String
        Private _IsWaitForHostIfNotReachable As Boolean
        ''' <summary>
        ''' No unit is fixed here, and the default is 0.
        ''' </summary>
        Private _RefreshInterval As Integer
        Private _HostInfoPrefix As String
        ''' <summary>
        ''' Get Set Value of the Bookmark Location
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property BookmarkLocation() As String
            Get
                Return _bookMarkLocation
            End Get
            Set(ByVal value As String)
                _bookMarkLocation = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the value of EventIDs to Monitor
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property EventIDs() As List(Of EventInfoSpecification)
            Get
                Return _eventid
            End Get
            Set(ByVal value As List(Of EventInfoSpecification))
                _eventid = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the Value of Query to Filter Events
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property EventQuery() As String
            Get
                Return _eventquery
            End Get
            Set(ByVal value As String)
                _eventquery = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the value of eventlogpath directory or filename
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LogPathName() As String
            Get
                Return _logpathname
            End Get
            Set(ByVal value As String)
                _logpathname = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets the Value of PathType of the Eventlog
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property PathType() As System.Diagnostics.Eventing.Reader.PathType
            Get
                Return _pathtype
            End Get
            Set(ByVal value As System.Diagnostics.Eventing.Reader.PathType)
                _pathtype = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets Value of the TolerateQueryErrors Property
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TolerateQueryErrors() As Boolean
            Get
                Return _tolerateQueryErrors
            End Get
            Set(ByVal value As Boolean)
                _tolerateQueryErrors = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets a value which
        ''' dertermines Keep Existing Events or not
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ReadExistingEvents() As Boolean
            Get
                Return _readexistingevents
            End Get
            Set(ByVal value As Boolean)
                _readexistingevents = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets Value to determine whether to wait for the host
        ''' or poll the host when the host is not reachable
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsWaitForHostIfNotReachable() As Boolean
            Get
                Return _IsWaitForHostIfNotReachable
            End Get
            Set(ByVal value As Boolean)
                _IsWaitForHostIfNotReachable = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or Sets Refresh Interval of the Host Info Database TreeData Entry
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property RefreshInterval() As Integer
            Get
                Return _RefreshInterval
            End Get
            Set(ByVal value As Integer)
                _RefreshInterval = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Contains the ColumnNames of the Result PropertyBag
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PrimaryColumnNames
        ''' <summary>
        ''' Derived column-name classes inherit these constants, so HOST_NAME and DOMAIN_NAME are
        ''' reachable through any of them.
        ''' </summary>
        Public Const HOST_NAME As String = "Host Name"
        Public Const DOMAIN_NAME As String = "Domain Name"
    End Class
    Public Class EventLogColumnNames
        Inherits PrimaryColumnNames
        Public Const EVENT_ID As String = "Event ID"
        Public Const LOG_PATH_NAME As String = "Log Path Name"
        Public Const REPORT_GENERATED_DATE As String = "ReportGenerated Date"
    End Class
    Public Class EventLogHostInfoColumnNames
        Inherits PrimaryColumnNames
        ''' <summary>
        ''' Separate constant from EventLogColumnNames.LOG_PATH_NAME with the same text; the classes
        ''' are siblings, so keep the two values in step by hand.
        ''' </summary>
        Public Const LOG_PATH_NAME As String = "Log Path Name"
        Public Const STATUS As String = "Status"
    End Class
    ''' <summary>
    ''' Also exposes EVENT_ID, LOG_PATH_NAME, REPORT_GENERATED_DATE, HOST_NAME and DOMAIN_NAME
    ''' through its base classes.
    ''' </summary>
    Public Class EventLogAlertsColumnNames
        Inherits EventLogColumnNames
        Public Const EVENT_MESSAGE As String = "Event Message"
        Public Const MAIL_ALERT_STATUS As String = "Mail Alert Status"
        Public Const RECORD_NUMBER As String = "Record Number"
        Public Const EVENT_RECORD_STATUS As String = "Record Status"
    End Class
    Public Class EventIDSpecColumnNames
        ''' <summary>
        ''' Its own copy of the "Event ID" title; this class does not inherit PrimaryColumnNames, so
        ''' it has no host or domain column.
        ''' </summary>
        Public Const EVENT_ID As String = "Event ID"
        Public Const SHARE_FOLDER_FILE_NAME As String = "Share/Folder/File Name"
        Public Const MAIL_ALERT_CONFIGURED As String = "E-mail Alert Configured"
        Public Const IS_ENHANCE_TRACKING As String = "Is Enhance Tracking"
        Public Const IS_ALERT_CHANGES As String = "Is Alert Changes"
        Public Const SMTP_SERVER_NAME As String = "SMTP Server Name"
        Public Const SENDER As String = "Sender"
        Public Const RECIPIENTS As String = "Recipients"
        Public Const DESCRIPTION As String = "Description"
        Public Const ALERT_THRESHOLD As String = "Send Alerts for every __ events"
    End Class
    ''' <summary>
    ''' Event arguments for EWSMon Schedule Mission Notifications
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CustomEventLogWrittenArgs
        Inherits EventArgs
        ''' <summary>
        ''' All values are fixed in the constructor and exposed read-only.
        ''' </summary>
        Private _hostName As String
        ''' <summary>
        ''' EventRecord is IDisposable; this class only holds the reference and never disposes it.
        ''' </summary>
        Private _eventRecord As System.Diagnostics.Eventing.Reader.EventRecord
        ''' <summary>
        ''' Long holds counts beyond Integer.MaxValue (2,147,483,647).
        ''' </summary>
        Private _totalEvents As Long

        Public Sub New(ByVal HostName As String, ByVal EventRecord As System.Diagnostics.Eventing.Reader.EventRecord, ByVal TotalEvents As Long)
            _hostName = HostName
            _eventRecord = EventRecord
            _totalEvents = TotalEvents
        End Sub

        Public ReadOnly Property HostName() As String
            Get
                Return _hostName
            End Get
        End Property
        Public ReadOnly Property EventRecord() As System.Diagnostics.Eventing.Reader.EventRecord
            Get
                Return _eventRecord
            End Get
        End Property
        Public ReadOnly Property TotalEvents() As Long
            Get
                Return _totalEvents
            End Get
        End Property
    End Class
    Public Class CustomSubscriptionStatusArgs
        Inherits EventArgs
        ''' <summary>
        ''' Both set only in the constructor and read-only afterwards.
        ''' </summary>
        Dim _message As String
        Dim _hostName As String
        Public Sub New(ByVal HostName As String, ByVal SubscriptionMessage As String)
            _hostName = HostName
            _message = SubscriptionMessage
        End Sub
        Public ReadOnly Property Message() As String
            Get
                Return _message
            End Get
        End Property
        Public ReadOnly Property HostName() As String
            Get
                Return _hostName
            End Get
        End Property
    End Class
    Public Class CustomActionDenoterArgs
        Inherits EventArgs
        ''' <summary>
        ''' Set only in the constructor and read-only afterwards.
        ''' </summary>
        Dim _message As String
        Public ReadOnly Property Message() As String
            Get
                Return _message
            End Get
        End Property
        Public Sub New(ByVal Message As String)
            _message = Message
        End Sub
    End Class
    ''' <summary>
    ''' Abstract Class which
    ''' interprets the object to msg
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class ObjectToMessageInterpreter
        Implements IConsoleMessageInterpreter


        ''' <summary>
        ''' Each derived class supplies the message text; this base adds no state.
        ''' </summary>
        Public MustOverride Function Interpret() As String Implements IConsoleMessageInterpreter.Interpret
    End Class
End Namespace
