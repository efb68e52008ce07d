/*
 * Watches a Windows event log on one host, locally or with given domain credentials, and raises an
 * event for each matching record. StartListening waits for the host to answer if the settings ask
 * for it, opens an EventLogSession, and builds an XPath query from the configured event IDs unless
 * a custom query is given. It then loads a saved bookmark and starts an EventLogWatcher. Each
 * record's bookmark is written back to the open bookmark file, so a later run resumes after it.
 * The static stop flag is shared by every instance: it ends the wait loop, the listen loop and the
 * record callback, and cleanup releases the session, file and watcher.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.Eventing.Reader;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security;
using System.Threading;
using NTFSSecurityManagementSuiteCommon;
using NTFSSecurityManagementSuiteCommon.Channel;

namespace NTFSChangeAuditorUtility
{
    /// <summary>	Event log listener. </summary>
    public class EventLogListener
    {
        /// <summary>	The cls name. </summary>
        const string CLS_NAME = "NTFSChangeAuditor.Utility.EventLogListener";
        /// <summary>	Name of the host. </summary>
        string _hostName;

        /// <summary>	Name of the domain. </summary>
        string _domainName;

        /// <summary>	The name of the user. </summary>
        string _userName;

        /// <summary>	The pass word. </summary>
        string _passWord;

        /// <summary>	true to is wait for host. </summary>
        bool _isWaitForHost;

        /// <summary>	true to is host not reachable. </summary>
        bool _isHostNotReachable;

        /// <summary>	true if the listener is subscribed. </summary>
        bool _isSubscribed;

        /// <summary>	The event log settings. </summary>
        EventLogSettings _eventLogSettings;

        /// <summary>	true to stop listening. </summary>
        static bool _stopListening;

        /// <summary>	Gets or sets the event log settings. </summary>
        /// <value>	The event log settings. </value>
        public EventLogSettings EventLogSettings
        {
            get { return _eventLogSettings; }
            set { _eventLogSettings = value; }
        }

        /// <summary>	The book mark file. </summary>
        FileStream _bookMarkFile = null;

        /// <summary>	The book mark loaded. </summary>
        EventBookmark _bookMarkLoaded = null;

        /// <summary>	The reader. </summary>
        EventLogWatcher _reader = null;

        /// <summary>	Number of eventlogs. </summary>
        long _eventLogsCount;

        /// <summary>	Initializes a new instance of the EventLogListener class. </summary>
        /// <param name="HostName">	Name of the host. </param>
        public EventLogListener(string HostName)
        {
            // Both constructors reject a null or empty host name. This one leaves the user name
            // null, so StartListening opens a session with the current process credentials.
            if (string.IsNullOrEmpty(HostName))
                throw new ArgumentNullException("HostName");

            _hostName = HostName;
        }

        /// <summary>	Initializes a new instance of the EventLogListener class. </summary>
        /// <param name="HostName">  	Name of the host. </param>
        /// <param name="DomainName">	Name of the domain. </param>
        /// <param name="UserName">  	Name of the user. </param>
        /// <param name="PassWord">  	The pass word. </param>
        public EventLogListener(string HostName, string DomainName, string UserName, string PassWord)
        {
            // Domain and user must be non-empty, but the password may be empty. A non-empty user
            // name is what makes StartListening take the explicit-credential path.
            if (string.IsNullOrEmpty(HostName))
                throw new ArgumentNullException("HostName");

            if (string.IsNullOrEmpty(DomainName))
                throw new ArgumentNullException("DomainName");

            if (string.IsNullOrEmpty(UserName))
                throw new ArgumentNullException("UserName");

            _hostName = HostName;
            _domainName = DomainName;
            _userName = UserName;
            _passWord = PassWord;
        }

        /// <summary>	Raised event of eventLogRecordWritten. </summary>
        public event EventHandler On_Event_Log_Record_Written;

        /// <summary>	Raised event of subscriptionStatus. </summary>
        public event EventHandler On_Subscription_Status;

        /// <summary>	Starts the listening. </summary>
        public void StartListening()
        {
            // Declared outside the try so the finally block can dispose it on every exit path.
            EventLogSession openSession = null;
            // The count restarts at zero on each start and is passed with every record as a
            // running sequence number.
            _eventLogsCount = 0;
            try
            {
                // EventLogSettings must be assigned before this call. A null value throws here,
                // and the outer catch logs it and reports it as a status message.
                if (_eventLogSettings.IsWaitForHostIfNotReachable)
                    WaitUntilHostIsReachable(_eventLogSettings.RefreshInterval);

                // Because && short-circuits, no ping is made once stopping has begun. Otherwise
                // IsReachable pings again, even after a successful wait.
                if (!_stopListening && IsReachable)
                {
                    mGlob.WriteToLog(0, string.Format("Hostname {0} is reachable ", _hostName), CLS_NAME, "StartListening");

                    if (string.IsNullOrEmpty(_userName))
                    {
                        openSession = new EventLogSession(_hostName);
                    }
                    else
                    {
                        // On failure this sets openSession to null and has already raised a status
                        // message, so the else branch below only logs.
                        ConstructSessionForRemoteMachine(_hostName, _domainName, _userName, _passWord, ref  openSession);
                    }
                    if (openSession != null)
                    {
                        InitializeBookMark();

                        string _eventLogStr = string.Empty;

                        // A non-empty custom EventQuery takes precedence; the ID list is used only
                        // when no query is configured.
                        if (string.IsNullOrEmpty(_eventLogSettings.EventQuery))
                            _eventLogStr = GetEventlogQuery(_eventLogSettings.EventIDs.Select(i => ((EventInfoForAlerts)i).EventID).ToArray(), _eventLogSettings.LogPathName);
                        else
                            _eventLogStr = _eventLogSettings.EventQuery;

                        // PathType tells the query whether LogPathName is a log channel name or a
                        // log file path.
                        EventLogQuery log = new EventLogQuery(_eventLogSettings.LogPathName, _eventLogSettings.PathType, _eventLogStr);

                        log.Session = openSession;

                        try
                        {
                            // With a loaded bookmark the watcher starts after that record. With
                            // null, ReadExistingEvents decides whether records already in the log
                            // are delivered.
                            _reader = new EventLogWatcher(log, _bookMarkLoaded, _eventLogSettings.ReadExistingEvents);
                            // The handler is attached before Enabled is set, so no record is
                            // raised before anyone listens.
                            _reader.EventRecordWritten += new EventHandler<EventRecordWrittenEventArgs>(reader_EventRecordWritten);
                            _reader.Enabled = true;
                            // Reports "Subscribed" once. The record callback calls the same
                            // method, and the _isSubscribed guard stops a second report.
                            SubscribeListener();
                            // The calling thread blocks here, polling the static flag once a
                            // second, until StopListening is called from elsewhere.
                            while (!_stopListening)
                            {
                                Thread.Sleep(1000);
                            }

                            // Detaches the handler and disposes the watcher, so the finally block
                            // below finds _reader null in the normal stop path.
                            UnSubscribeListener();
                        }
                        catch (EventLogException e)
                        {
                            // Event log failures get a host-specific status text. Every other
                            // exception goes to the outer catch.
                            mGlob.WriteToLog(0, string.Format("HostName - {0} EventLogException - {1}.", _hostName, e.Message), CLS_NAME, "StartListening");
                            On_Subscription_Status(this, new CustomSubscriptionStatusArgs(_hostName, string.Format("Error occured while reading eventlog of the host {0}. Error - {1}.", _hostName, e.Message)));
                        }
                    }
                    else
                    {

                        mGlob.WriteToLog(0, string.Format("HostName - {0} session is null", _hostName), CLS_NAME, "StartListening");
                    }
                }
            }
            catch (Exception ex)
            {
                mGlob.WriteToLog(0, string.Format("HostName - {0}. Exception base - {1}. Exception - {2}.", _hostName, ex.GetBaseException().ToString(), ex.Message), CLS_NAME, "StartListening");
                // Errors that happen while stopping are only logged, not reported as status.
                if (!_stopListening)
                    On_Subscription_Status(this, new CustomSubscriptionStatusArgs(_hostName, ex.Message));
            }
            finally
            {
                // Runs on every exit: the session is disposed, the bookmark file is closed, and
                // any watcher still set after an exception is disabled and disposed.
                if (openSession != null)
                    openSession.Dispose();

                if (_bookMarkFile != null)
                    _bookMarkFile.Close();

                if (_reader != null)
                {
                    _reader.Enabled = false;
                    _reader.Dispose();
                    _reader = null;
                }

                mGlob.WriteToLog(0, string.Format("HostName - {0} all used resources are released.", _hostName), CLS_NAME, "StartListening");
            }
        }

        /// <summary>	Subscribes the listener. </summary>
        void SubscribeListener()
        {
            // _isSubscribed is never reset in this class, so "Subscribed" is reported at most once
            // per instance.
            if (!_isSubscribed)
            {
                mGlob.WriteToLog(0, string.Format("Host - {0} is subscribed.", _hostName), CLS_NAME, "StartListening");
                On_Subscription_Status(this, new CustomSubscriptionStatusArgs(_hostName, "Subscribed"));
                _isSubscribed = true;
            }
        }

        /// <summary>	Unsubscribe listener. </summary>
        void UnSubscribeListener()
        {
            try
            {
                if (_reader != null)
                {
                    // A new delegate over the same instance method compares equal to the one added
                    // in StartListening, so the removal succeeds.
                    _reader.EventRecordWritten -= new EventHandler<EventRecordWrittenEventArgs>(reader_EventRecordWritten);
                    _reader.Enabled = false;
                    _reader.Dispose();
                    _reader = null;
                    // "Stopped" is only reported when a watcher was actually present.
                    On_Subscription_Status(this, new CustomSubscriptionStatusArgs(_hostName, "Stopped"));
                }
            }
            catch (Exception ex)
            {
                mGlob.WriteToLog(0, ex.Message, CLS_NAME, "UnSubscribeListener");
            }
            finally
            {
                // Reached with _reader still set only when an exception interrupted the steps
                // above; it still disposes the watcher.
                if (_reader != null)
                {
                    _reader.Dispose();
                    _reader = null;
                }
            }
        }

        /// <summary>	Stops the listening. </summary>
        public static void StopListening()
        {
            // Static, so one call stops every listener in the process. Nothing in this class sets
            // it back to false, so a later StartListening skips straight to cleanup.
            _stopListening = true;
        }

        /// <summary>	waits until host is reachable. </summary>
        /// <param name="RefreshInterval">	The refresh interval. </param>
        void WaitUntilHostIsReachable(int RefreshInterval)
        {
            try
            {
                // A zero or negative interval skips waiting entirely, and StartListening then
                // makes its single reachability check.
                if (RefreshInterval > 0)
                {
                    Stopwatch _stopWatch = new Stopwatch();
                    // RefreshInterval is in minutes: the TimeSpan arguments are hours, minutes and
                    // seconds, so 5 gives a five-minute pause between pings.
                    TimeSpan _nextCheckTime = new TimeSpan(0, RefreshInterval, 0);
                    // Each test of IsReachable pings the host and raises a "Pinging ..." status.
                    while (!IsReachable & !_stopListening)
                    {
                        if (!_isWaitForHost)
                        {
                            mGlob.WriteToLog(0, string.Format("Hostname {0} is made to wait for {1}.", _hostName, RefreshInterval), CLS_NAME, "WaitUntilHostIsReachable");
                            _isWaitForHost = true;
                        }
                        _stopWatch.Start();
                        // Sleeps in one-second steps so a stop request is seen within about a
                        // second. Each step reports the remaining time, for example 5 minutes
                        // minus 1 second elapsed shows "4 Minutes and 59 Seconds".
                        while (_stopWatch.Elapsed < _nextCheckTime & !_stopListening)
                        {
                            Thread.Sleep(1000);
                            TimeSpan _diff = _nextCheckTime - _stopWatch.Elapsed;
                            On_Subscription_Status(this, new CustomSubscriptionStatusArgs(_hostName, string.Format("Host not reachable. Will attempt to reconnect the host in {0} Minutes and {1} Seconds.", _diff.Minutes.ToString(), _diff.Seconds.ToString())));
                        }
                        // Resets the elapsed time so the next round of waiting counts from zero
                        // again.
                        _stopWatch.Reset();
                    }
                    // The loop can end because the host answered or because stopping began; only
                    // the latter reports "Stopped".
                    if (_stopListening)
                        On_Subscription_Status(this, new CustomSubscriptionStatusArgs(_hostName, "Stopped"));
                }
            }
            catch (Exception ex)
            {
                mGlob.WriteToLog(0, string.Format("HostName {0}. {1}", _hostName, ex.Message), CLS_NAME, "WaitUntilHostIsReachable");
            }
        }

        /// <summary>
        /// Constructs session for remote machine.
        /// </summary>
        /// <param name="HostName">	   Name of the host.</param>
        /// <param name="DomainName">  Name of the domain.</param>
        /// <param name="User">   	   The user.</param>
        /// <param name="Password">	   The password.</param>
        /// <param name="openSession">[in,out] The open session.</param>
        void ConstructSessionForRemoteMachine(string HostName, string DomainName, string User, string Password, ref EventLogSession openSession)
        {
            SecureString securePassword = null;
            try
            {
                // The password is copied one character at a time into a SecureString, as the
                // credential constructor of EventLogSession requires. A null password throws here,
                // and the catch reports it and leaves openSession null.
                securePassword = new SecureString();
                char[] passwordChars = Password.ToCharArray();
                foreach (char c in passwordChars)
                {
                    securePassword.AppendChar(c);
                }
                string _userOnly = string.Empty;
                if (User.Contains("\\"))
                {
                    string[] _user = User.Split('\\');
                    _userOnly = _user[1];
                }
                else
                {
                    _userOnly = User;
                }
                // Negotiate lets Windows choose Kerberos or NTLM for the remote connection.
                openSession = new EventLogSession(HostName, DomainName, _userOnly, securePassword, SessionAuthentication.Negotiate);

                if (securePassword != null)
                    securePassword.Dispose();
            }
            catch (Exception ex)
            {
                mGlob.WriteToLog(0, string.Format("HostName - {0}. {1}.", _hostName, ex.Message), CLS_NAME, "ConstructSessionForRemoteMachine");
                On_Subscription_Status(this, new CustomSubscriptionStatusArgs(_hostName, ex.Message));
                openSession = null;
            }
        }

        /// <summary>	Gets a value indicating whether this object is reachable. </summary>
        /// <value>	true if this object is reachable, false if not. </value>
        bool IsReachable
        {
            get
            {
                return IsPingable();
            }
        }

        /// <summary>	Query if this is host pingable. </summary>
        /// <returns>	true if host pingable, false if not. </returns>
        bool IsPingable()
        {
            // Every reachability check raises this status first, so a waiting host produces one
            // "Pinging ..." message per round.
            On_Subscription_Status(this, new CustomSubscriptionStatusArgs(_hostName, "Pinging ..."));
            if (ADConnectionManager.IsComputerAvailable(_hostName))
                return true;
            else
            {
                // Only the first unreachable result is logged.
                if (!_isHostNotReachable)
                {
                    mGlob.WriteToLog(0, string.Format("Hostname {0} is not reachable at {1}.", _hostName, DateTime.Now.ToString()), CLS_NAME, "IsReachable");
                    _isHostNotReachable = true;
                }
                return false;
            }

        }

        /// <summary>	Initializes the book mark. </summary>
        void InitializeBookMark()
        {
            try
            {
                // The stream is kept open in _bookMarkFile after loading or creating, because
                // SaveBookMark writes each new bookmark into it and StartListening's finally
                // closes it.
                if (File.Exists(_eventLogSettings.BookmarkLocation))
                {
                    // FileMode.Open with no access argument opens for reading and writing, so the
                    // same stream serves later saves.
                    _bookMarkFile = new FileStream(_eventLogSettings.BookmarkLocation, FileMode.Open);
                    BinaryFormatter _deserializer = new BinaryFormatter();
                    // The binder allows only EventBookmark to be deserialized. Any other type
                    // throws, and the catch below leaves no bookmark loaded.
                    _deserializer.Binder = new BookmarkBinder();
                    _bookMarkLoaded = (EventBookmark)(_deserializer.Deserialize(_bookMarkFile));
                }
                else
                {
                    // A fresh empty file means no bookmark, so the watcher starts without a resume
                    // point.
                    _bookMarkFile = new FileStream(_eventLogSettings.BookmarkLocation, FileMode.Create);
                }
            }
            catch (Exception ex)
            {
                // On any load or create failure the listener still starts, just without a
                // bookmark. If the file could not be opened, later saves fail inside
                // SaveBookMark's try and are only logged.
                _bookMarkLoaded = null;
                mGlob.WriteToLog(0, string.Format("Could not load or create bookmark on disk directory: HostName - {0}. Error - {1}.", _hostName, ex.Message), CLS_NAME, "InitializeBookMark");
            }
        }

        /// <summary>
        /// Constructs XML query which will be used to filter eventlogs from the evenlog.
        /// </summary>
        /// <param name="EventIDs">	   The event identifiers.</param>
        /// <param name="logNameOrPath">Full pathname of the log name or file.</param>
        /// <returns>Returns constructed XML query.</returns>
        string GetEventlogQuery(string[] EventIDs, string logNameOrPath)
        {
            try
            {
                if (EventIDs != null)
                {
                    string _eventIDQuery = string.Empty;
                    if (EventIDs.Length == 1)
                        _eventIDQuery = "EventID=" + EventIDs[0];
                    else
                    {
                        // IDs are joined with " or ", for example {"4663","4670"} gives
                        // "EventID=4663 or EventID=4670". An empty array leaves the condition
                        // empty, giving "*[System[]]".
                        for (int i = 0; i <= EventIDs.Length - 1; i++)
                        {
                            if (i == EventIDs.Length - 1)
                                _eventIDQuery = _eventIDQuery + "EventID=" + EventIDs[i];
                            else
                                _eventIDQuery = _eventIDQuery + "EventID=" + EventIDs[i] + " or ";
                        }
                    }
                    // The same log name or path is used for both the Query and the Select element.
                    string _query = string.Format("<QueryList><Query Id=\"0\" Path=\"{0}\"><Select Path=\"{1}\">*[System[{2}]]</Select></Query></QueryList>", logNameOrPath, logNameOrPath, _eventIDQuery);
                    mGlob.WriteToLog(0, _query, CLS_NAME, "GetEventlogQuery");
                    return _query;
                }
                // A null ID list yields an empty query string.
                return string.Empty;
            }
            catch (Exception ex)
            {
                mGlob.WriteToLog(0, string.Format("HostName - {0}. {1}.", _hostName, ex.Message), CLS_NAME, "GetEventlogQuery");
                return string.Empty;
            }
        }

        /// <summary>	Gets event logQuery. </summary>
        /// <param name="EventIDs">	   The event identifiers. </param>
        /// <param name="logNameOrPath">	   Full pathname of the log name or file. </param>
        /// <returns>	The event log query. </returns>
        string GetEventlogQueryNEW(string[] EventIDs, string logNameOrPath)
        {
            string _query = string.Empty;
            List<string[]> _lst = null;
            try
            {
                if (EventIDs != null)
                {
                    string _eventIDQuery = string.Empty;
                    if (EventIDs.Length == 1)
                    {
                        _eventIDQuery = "EventID=" + EventIDs[0];
                        _query = "";
                        _query = string.Format("<Select Path=\"{0}\">*[System[{1}]]</Select>", logNameOrPath, _eventIDQuery);
                    }
                    else if (EventIDs.Length <= 21)
                    {
                        for (int i = 0; i <= EventIDs.Length - 1; i++)
                        {
                            if (i == EventIDs.Length - 1)
                                _eventIDQuery = _eventIDQuery + "EventID=" + EventIDs[i];
                            else
                                _eventIDQuery = _eventIDQuery + "EventID=" + EventIDs[i] + " or ";
                        }
                        _query = "";
                        _query = string.Format("<Select Path=\"{0}\">*[System[{1}]]</Select>", logNameOrPath, _eventIDQuery);
                    }
                    else if (EventIDs.Length > 21)
                    {
                        _lst = new List<string[]>();
                        // Each chunk from SplitArray has length 21; the last one is padded with
                        // nulls, which is why entries are checked for null below.
                        _lst = SplitArray(21, EventIDs);
                        if (_lst != null)
                        {
                            foreach (string[] _str in _lst)
                            {
                                if (_str != null)
                                {
                                    if (_str.Length == 1)
                                    {
                                        _eventIDQuery = "EventID=" + _str[0];
                                        _query = string.Format("<Select Path=\"{0}\">*[System[{1}]]</Select>", logNameOrPath, _eventIDQuery);
                                    }
                                    else
                                    {
                                        for (int i = 0; i <= _str.Length - 1; i++)
                                        {
                                            if (i == _str.Length - 1)
                                            {
                                                if (_str[i] != null)
                                                {
                                                    _eventIDQuery = _eventIDQuery + "EventID=" + _str[i];
                                                }
                                            }
                                            else
                                            {
                                                if (_str[i] != null)
                                                {
                                                    _eventIDQuery = _eventIDQuery + "EventID=" + _str[i] + " or ";
                                                }
                                            }
                                        }
                                        // When the last entries were null padding, the string ends
                                        // with a dangling "or". For example, "EventID=1 or
                                        // EventID=2 or " is trimmed and its final "or" removed.
                                        _eventIDQuery = _eventIDQuery.TrimEnd();
                                        if (_eventIDQuery.EndsWith("or"))
                                        {
                                            _eventIDQuery = _eventIDQuery.Remove(_eventIDQuery.Length - 2, 2);
                                        }
                                        if (_query == string.Empty)
                                        {
                                            _query = string.Format("<Select Path=\"{0}\">*[System[{1}]]</Select>", logNameOrPath, _eventIDQuery);
                                        }
                                        else
                                        {
                                            _query += string.Format("<Select Path=\"{0}\">*[System[{1}]]</Select>", logNameOrPath, _eventIDQuery);
                                        }
                                        // Cleared so the next chunk starts its own condition
                                        // rather than extending this one.
                                        _eventIDQuery = "";
                                    }
                                }
                            }
                        }
                    }

                    // All Select elements, one per chunk, are wrapped in a single Query with Id 0.
                    _query = string.Format("<QueryList><Query Id=\"0\" Path=\"{0}\">{1}</Query></QueryList>", logNameOrPath, _query);
                    mGlob.WriteToLog(0, _query, CLS_NAME, "GetEventlogQuery");
                    return _query;
                }
                return string.Empty;
            }
            catch (Exception ex)
            {
                mGlob.WriteToLog(0, string.Format("HostName - {0}. {1}.", _hostName, ex.Message), CLS_NAME, "GetEventlogQuery");
                return string.Empty;
            }
        }

        /// <summary>	Split array. </summary>
        /// <param name="N">   	Arbitrary integer value. </param>
        /// <param name="array">	The array. </param>
        /// <returns>	The split list. </returns>
        static List<string[]> SplitArray(int N, string[] array)
        {
            List<string[]> _list = new List<string[]>();
            int I = N, J = array.Length;
            for (int i = 0; i < J; i += I)
            {
                string[] _array = new string[I];
                if (J < i + I)
                {
                    I = J - i;
                }

                System.Array.Copy(array, i, _array, 0, I);

                _list.Add(_array);
            }
            return _list;
        }

        /// <summary>	Saves a book mark. </summary>
        /// <param name="_bookMark">	The book mark. </param>
        void SaveBookMark(EventBookmark _bookMark)
        {
            try
            {
                BinaryFormatter _serializer = new BinaryFormatter();
                // Writes from offset zero each time, so the stored bookmark is always the one for
                // the most recent record.
                _bookMarkFile.Seek(0, SeekOrigin.Begin);
                _serializer.Serialize(_bookMarkFile, _bookMark);
            }
            catch (Exception ex)
            {
                mGlob.WriteToLog(0, ex.Message, CLS_NAME, "SaveBookMark");
            }
        }

        /// <summary>	Reader event log record written. </summary>
        /// <param name="sender">	Source of the event. </param>
        /// <param name="e">			Event information to send to registered event handlers. </param>
        void reader_EventRecordWritten(object sender, EventRecordWrittenEventArgs e)
        {
            // Records may arrive before StartListening's own SubscribeListener call, so the first
            // record can report the subscription instead.
            if (!_isSubscribed)
                SubscribeListener();
            // A record arriving after a stop request detaches and disposes the watcher from inside
            // the callback instead of being delivered.
            if (_stopListening)
                UnSubscribeListener();
            else
            {
                if (e.EventRecord != null)
                {
                    // The bookmark is saved before subscribers are notified, so the resume point
                    // advances even if a handler later throws.
                    SaveBookMark(e.EventRecord.Bookmark);
                    _eventLogsCount++;
                    On_Event_Log_Record_Written(this, new CustomEventLogWrittenArgs(_hostName, e.EventRecord, _eventLogsCount));
                }
                else
                {

                    mGlob.WriteToLog(0, "The event instance was null. HostName - " + _hostName, CLS_NAME, "reader_EventRecordWritten");
                }
            }
        }

        /// <summary>	Allows only the event bookmark type to be read from the bookmark file. </summary>
        sealed class BookmarkBinder : SerializationBinder
        {
            public override Type BindToType(string assemblyName, string typeName)
            {
                // Only the type's full name is compared; the assembly name is ignored. Any other
                // type aborts deserialization with SerializationException.
                if (typeName == typeof(EventBookmark).FullName)
                    return typeof(EventBookmark);
                throw new SerializationException("Unexpected type in bookmark file: " + typeName);
            }
        }
    }
}
