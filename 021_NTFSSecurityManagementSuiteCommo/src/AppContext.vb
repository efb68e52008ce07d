' Reads Active Directory entries through System.DirectoryServices and hands the results back
' through ByRef parameters, with a Boolean for success. GetPropertyResultsForDirectoryEntry reads
' named properties from an already opened entry and returns either one bare value or a
' name-to-value dictionary. GetLatestDateFromDCsForLargeIntegerType opens the same object on each
' listed domain controller: it escapes the DN with GetValidDNSegment and binds through
' OpenDirectoryEntryObject. It then converts a large-integer property to a Date and keeps the
' latest one. A second class only stores server, domain, credential and locality values.
Imports System.DirectoryServices

Public Class DirectoryServiceUtilities

    Const MODULE_NAME As String = "RendaVo.DirectoryServiceUtilities"
    Public Const UNKNOWN_ACCOUNT As String = "Unknown Account"

    ''' <summary>
    ''' Properties that will be calculated when queried
    ''' </summary>
    Public Shared ACTIVE_DIRECTORY_CONSTRUCTED_ATTRIBUTES() As String = {"canonicalName", "tokenGroups"}

    ''' <summary>
    ''' Get the property values for the DirectoryEntry object
    ''' </summary>
    ''' <param name="objDentry">Directory entry object</param>
    ''' <param name="arrPropertyNames">Name of the properties</param>
    ''' <param name="objPropertyReturnedResult">Property value returned from directoryentry object</param>
    ''' <param name="IsOnlyIndexReturn">Determines the return value for single property</param>
    ''' <returns>True if the execution is success otherwise returns false</returns>
    ''' <remarks>For single property if <paramref name="IsOnlyIndexReturn"/> flag is set to true it returns only value otherwise Dictionary object is returned from <paramref name="objPropertyReturnedResult"/> parameter</remarks>
    Public Shared Function GetPropertyResultsForDirectoryEntry(ByVal objDentry As DirectoryEntry, ByVal arrPropertyNames As String(), ByRef objPropertyReturnedResult As Object, Optional ByVal IsOnlyIndexReturn As Boolean = False) As Boolean
        ' Stays Nothing when a single requested property is absent, so the caller receives Nothing
        ' rather than an error.
        Dim objresult As Object = Nothing
        Try
            ' If either argument is Nothing, control falls through to End Function, which returns
            ' False and leaves objPropertyReturnedResult unchanged. An empty array reaches Item(0)
            ' below, which throws, and the Catch then returns False.
            If arrPropertyNames IsNot Nothing AndAlso objDentry IsNot Nothing Then
                Dim lstProperties As List(Of String) = New List(Of String)(arrPropertyNames)
                Dim dicReturnedProperty As New Dictionary(Of String, Object)

                ' With two or more names a dictionary is always returned, whatever
                ' IsOnlyIndexReturn says.
                If lstProperties.Count > 1 Then
                    For index As Integer = 0 To lstProperties.Count - 1

                        ' Contains uses the default case-sensitive string comparison, so only
                        ' exact spellings such as "tokenGroups" trigger the refresh. The server
                        ' computes these attributes, and they are only loaded when asked for by
                        ' name.
                        If Linq.Enumerable.Contains(ACTIVE_DIRECTORY_CONSTRUCTED_ATTRIBUTES, lstProperties.Item(index)) Then
                            objDentry.RefreshCache(New String() {arrPropertyNames(index)})
                        End If

                        If objDentry.Properties.Contains(lstProperties.Item(index)) Then
                            ' PropertyValueCollection.Value gives a single object for one value
                            ' and an object array for a multi-valued property.
                            Dim objValue As Object = objDentry.Properties(lstProperties.Item(index)).Value
                            ' Dictionary.Add throws on a repeated name, so duplicate entries in
                            ' the array make the whole call log and return False.
                            dicReturnedProperty.Add(lstProperties.Item(index), objValue)
                        Else
                            ' Missing properties are still keyed, so the dictionary has one entry
                            ' per requested name.
                            dicReturnedProperty.Add(lstProperties.Item(index), Nothing)
                        End If
                    Next
                    objPropertyReturnedResult = dicReturnedProperty
                    Return True
                Else

                    If Linq.Enumerable.Contains(ACTIVE_DIRECTORY_CONSTRUCTED_ATTRIBUTES, lstProperties.Item(0)) Then
                        objDentry.RefreshCache(New String() {arrPropertyNames(0)})
                    End If

                    If objDentry.Properties.Contains(lstProperties.Item(0)) Then
                        objresult = objDentry.Properties(lstProperties.Item(0)).Value
                    End If
                    ' For example, {"mail"} with the flag False yields the raw value, and with the
                    ' flag True yields a one-entry dictionary keyed "mail".
                    If Not IsOnlyIndexReturn Then
                        objPropertyReturnedResult = objresult
                    Else
                        dicReturnedProperty.Add(lstProperties.Item(0), objresult)
                        objPropertyReturnedResult = dicReturnedProperty
                    End If
                    Return True
                End If


            End If


        Catch ex As Exception
            ' No Return follows, so the function yields False after logging.
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "GetPropertyResultsForDirectoryEntry")
        End Try
    End Function

    ''' <summary>
    ''' Returns True with the newest date when at least one controller produced a Date. Directory or
    ''' other errors give False with DateValue cleared. A controller lacking the value raises
    ''' UnauthorizedAccessException to the caller. If no dates are collected and no error occurs, it
    ''' returns False and leaves DateValue untouched.
    ''' </summary>
    Public Shared Function GetLatestDateFromDCsForLargeIntegerType(ByVal arrDCList As String(), ByVal DatePropertyName As String, ByVal DistinguishedName As String, ByVal UserName As String, ByVal PassWord As String, ByRef DateValue As Object) As Boolean
        Dim DCList As New List(Of String)
        ' These checks sit outside the Try, so the exceptions reach the caller instead of being
        ' logged.
        If arrDCList Is Nothing Then Throw New System.ArgumentNullException("DC list")
        If String.IsNullOrEmpty(DistinguishedName) Then Throw New System.ArgumentNullException("DistinguishedName")

        Try
            Dim dateList As New List(Of Date)
            DCList = New List(Of String)(arrDCList)
            Dim strADSPath As String
            Dim objDirectoryEntry As DirectoryEntry
            For Each strDC As String In DCList
                strADSPath = "LDAP://" & strDC & "/" & GetValidDNSegment(DistinguishedName)
                objDirectoryEntry = Nothing
                Try
                If OpenDirectoryEntryObject(strADSPath, UserName, PassWord, AuthenticationTypes.Secure, objDirectoryEntry) Then
                    Dim objresult As Object
                    ' The DirectoryEntry binds lazily here. A bind failure raises
                    ' DirectoryServicesCOMException, which ends the loop for all remaining
                    ' controllers.
                    objresult = objDirectoryEntry.Properties(DatePropertyName).Value
                    If objresult IsNot Nothing Then
                        ' Values that the parser does not turn into a Date are skipped silently
                        ' rather than treated as errors.
                        objresult = ActiveDirectoryObjectParser.Parse(objresult, DirectoryServices.ActiveDirectory.ActiveDirectorySyntax.Int64, True)
                        If objresult IsNot Nothing Then
                            If objresult.GetType Is GetType(Date) Then
                                Dim dtValue As Date = CDate(objresult)
                                dateList.Add(dtValue)
                            End If
                        End If
                    Else
                        ' Names the supplied account, or the current Windows user when none is
                        ' given.
                        Dim Message As String = DatePropertyName & "- Access denied for the account " & Quotes(IIf(String.IsNullOrEmpty(UserName), My.User.Name, UserName)) & " on " & DistinguishedName & " or directory property cannot be found in the cache"
                        WriteToLog(0, Message, MODULE_NAME, "GetLatestDateFromDCsForLargeIntegerType")
                        Throw New System.UnauthorizedAccessException(Message)
                    End If

                End If
                Finally
                    ' Releases each controller's entry before the next path is opened.
                    objDirectoryEntry.Dispose()
                End Try
            Next

            If dateList.Count > 0 Then
                ' Max picks the most recent value, so if two controllers report T1 and a later T2,
                ' T2 is returned.
                DateValue = Linq.Enumerable.Max(dateList, Function(dtValue) dtValue)
                Return True
            End If
        Catch uaex As UnauthorizedAccessException
            ' A bare Throw keeps the original stack trace and stops the general handler below from
            ' turning the error into False.
            Throw
        Catch ex As DirectoryServices.DirectoryServicesCOMException
            DateValue = Nothing
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "DirectoryServicesCOMException-GetLatestDateFromDCsForLargeIntegerType")
            Return False
        Catch ex As Exception
            DateValue = Nothing
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "GetLatestDateFromDCsForLargeIntegerType")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A '/' in an ADsPath separates the server from the DN, so slashes inside the DN are escaped
    ''' as "\/". Nothing or empty input is returned unchanged.
    ''' </summary>
    Public Shared Function GetValidDNSegment(ByVal strDN As String) As String
        Dim ValidDNSegment As String = String.Empty

        If Not String.IsNullOrEmpty(strDN) Then
            If strDN.Contains("/") Then
                ValidDNSegment = strDN.Replace("/", "\/")
            Else
                ValidDNSegment = strDN
            End If
            Return ValidDNSegment
        Else
            Return strDN
        End If
    End Function
    ''' <summary>
    ''' Open ActiveDirectory object
    ''' </summary>
    ''' <param name="ADsPath">Active Directory Path</param>
    ''' <param name="strUserName">User Account name to open ADsPath</param>
    ''' <param name="strPassword">User Account password</param>
    ''' <param name="AuthenticationMode">Authenitication type</param>
    ''' <param name="objDirectoryEntry">DirectoryEntry to open the adspath</param>
    ''' <returns>Returns true if the execution is success and returns false if the denied access or exception occurs. Also object returns by objDirectoryEntry parameter</returns>
    Public Shared Function OpenDirectoryEntryObject(ByVal ADsPath As String, ByVal strUserName As String, ByVal strPassword As String, ByVal AuthenticationMode As System.DirectoryServices.AuthenticationTypes, ByRef objDirectoryEntry As System.DirectoryServices.DirectoryEntry) As Boolean

        Try
            ' An empty path skips the Try body and returns False without assigning
            ' objDirectoryEntry.
            If Not String.IsNullOrEmpty(ADsPath) Then
                ' VB string equality treats Nothing as "", so a missing user name also binds with
                ' the process's own credentials, and AuthenticationMode is then ignored.
                If (strUserName = "") Then
                    objDirectoryEntry = New System.DirectoryServices.DirectoryEntry(ADsPath)
                Else
                    objDirectoryEntry = New System.DirectoryServices.DirectoryEntry(ADsPath, strUserName, strPassword, AuthenticationMode)
                End If
                Return True
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "OpendirectoryEntryobject")
            Return False
        End Try

    End Function


End Class
''' <summary>
''' All string properties start as String.Empty rather than Nothing, and IsLocal starts False. The
''' password is held as a plain String.
''' </summary>
Public Class DomainUserNameandPasswordInfo
    Private m_ServerName As String = String.Empty
    Private m_DomainName As String = String.Empty
    Private m_UserName As String = String.Empty
    Private m_Password As String = String.Empty
    Private m_IsLocal As Boolean = False
    Public Property IsLocal As Boolean
        Get
            Return m_IsLocal
        End Get
        Set(value As Boolean)
            m_IsLocal = value
        End Set
    End Property
    Public Property ServerName As String
        Get
            Return m_ServerName
        End Get
        Set(value As String)
            m_ServerName = value
        End Set
    End Property

    Public Property DomainName As String
        Get
            Return m_DomainName
        End Get
        Set(value As String)
            m_DomainName = value
        End Set
    End Property

    Public Property UserName As String
        Get
            Return m_UserName
        End Get
        Set(value As String)
            m_UserName = value
        End Set
    End Property

    Public Property Password As String
        Get
            Return m_Password
        End Get
        Set(value As String)
            m_Password = value
        End Set
    End Property

End Class
