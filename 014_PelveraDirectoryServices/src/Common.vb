' Shared helpers for a directory-reporting program. They open DirectoryEntry and DirectorySearcher
' objects, find a domain's default naming context and build LDAP filters for directory and
' mail-recipient object types. They also validate e-mail addresses, drive
' ReportServices.ScheduleExporter to export SQL Server or Jet database query results, and pack
' files and folders into an Open Packaging Conventions zip. Nearly every routine catches its own
' exceptions, logs them through WriteToLogFile and returns False, 0, Nothing, an empty string or a
' fallback value rather than throwing. The log file named by gErrorLogFileName must be set before
' the LDAP and filter helpers are used, because they log to it rather than to a file passed in by
' the caller.
Option Strict Off
Option Explicit On

Imports System.DirectoryServices
Imports System.IO
Imports System.IO.Packaging
Imports System.Windows.Forms
Imports Pelvera.ReportServices
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports System.Data.OleDb

Module Common

#Region "Global Common Variables"
    ''' <summary>
    ''' Long product name; not read by any routine in this module.
    ''' </summary>
    Public gProductLongName As String
    ''' <summary>
    ''' Used as the caption of the message box that WriteToLogFile shows when the log itself cannot
    ''' be written.
    ''' </summary>
    Public gProductShortName As String
    ''' <summary>
    ''' Log file used by the routines here that take no log path parameter (the LDAP, filter,
    ''' validation and text helpers).
    ''' </summary>
    Public gErrorLogFileName As String
    ''' <summary>
    ''' Prefix written before the function name in every log line from this module.
    ''' </summary>
    Private Const C_MODULE As String = "Pelvera.DirectoryServices.Common"
    ''' <summary>
    ''' Set by ZipFilesAndFolders to the folder of the item it is currently adding: the item itself
    ''' for a directory, or the file's parent directory for a file.
    ''' </summary>
    Private strZipBaseFolder As String
#End Region

#Region "Constants"
    Public Const NT_FORMAT As Int16 = 0
    Public Const AD_FORMAT As Int16 = 1
#End Region

#Region "DirectoryEntry Procedures"

    ''' <summary>
    ''' Creates a searcher over objDirectoryEntry, returning it through the ByRef argument. The
    ''' result is True when all settings were applied. If PropertiesToLoad is Nothing, AddRange
    ''' throws and the function logs and returns False, but objDirectorySearcher has already been
    ''' assigned.
    ''' </summary>
    Public Function OpenDirectorySearcher(ByVal objDirectoryEntry As System.DirectoryServices.DirectoryEntry, ByVal SearchScopeMode As System.DirectoryServices.SearchScope, ByVal PropertiesToLoad() As String, ByVal FilterString As String, ByRef objDirectorySearcher As System.DirectoryServices.DirectorySearcher) As Boolean
        Try
            objDirectorySearcher = New DirectorySearcher(objDirectoryEntry)
            With objDirectorySearcher
                .SearchScope = SearchScopeMode
                .PropertiesToLoad.AddRange(PropertiesToLoad)
                ' A non-zero PageSize makes the searcher use paged results, so a search can return
                ' more entries than the server's per-request limit, fetched 1000 at a time.
                .PageSize = 1000
                .Filter = FilterString
            End With
            Return True
        Catch ex As Exception
            ' Write error log message in text file
            WriteToLogFile(C_MODULE, "OpenDirectorySearcher", ex.Message, gErrorLogFileName)
            Return False
        End Try
    End Function
    ' Description   : Open the DirectoryEntry object
    ' Parameter     : string ADsPath, ByVal strUserName As String, ByVal strPassword As String, DirectoryEntry objDirectoryEntry
    ' Return Values : boolean
    Public Function OpenDirectoryEntryObject(ByVal ADsPath As String, ByVal strUserName As String, ByVal strPassword As String, ByVal AuthenticationMode As System.DirectoryServices.AuthenticationTypes, ByRef objDirectoryEntry As System.DirectoryServices.DirectoryEntry) As Boolean
        ' Only builds the DirectoryEntry object; nothing here contacts the directory, so a bad
        ' path or password only fails later, when a property is read.
        Try
            ' An empty or Nothing ADsPath skips both branches, and the function ends with
            ' Boolean's default value, False, without logging anything.
            If Not String.IsNullOrEmpty(ADsPath) Then
                ' Nothing also compares equal to "" in VB, so a missing user name binds with the
                ' current process credentials and ignores strPassword and AuthenticationMode.
                If strUserName = "" Then
                    objDirectoryEntry = New System.DirectoryServices.DirectoryEntry(ADsPath)
                Else
                    objDirectoryEntry = New System.DirectoryServices.DirectoryEntry(ADsPath, strUserName, strPassword, AuthenticationMode)
                End If
                Return True
            End If
        Catch ex As Exception
            ' Write error log message in text file
            WriteToLogFile(C_MODULE, "OpenDirectoryEntryObject  Binding to the object path '" & ADsPath & "' using credential '" & strUserName & "'", Err.Description, gErrorLogFileName)
            Return False
        End Try
    End Function
#End Region

#Region "Log file procedures"
    ''' <summary>
    ''' Appends one line per call to ErrLogFileName, creating the file if it is missing. The line
    ''' holds the current local time, three spaces, "module-function", a tab, then the message. When
    ''' ErrorNumber is non-zero, that number and another tab come before the message. The default of
    ''' 0 selects the shorter form.
    ''' </summary>
    Public Sub WriteToLogFile(ByVal strModuleName As String, ByVal strFunctionName As String, ByVal strErrorMessage As String, ByVal ErrLogFileName As String, Optional ByVal ErrorNumber As Long = 0)
        Dim Errlogwriter As System.IO.StreamWriter
        Try

            ' If the path is empty, invalid or locked, this throws, and the failure is reported in
            ' a message box instead of being logged.
            Errlogwriter = File.AppendText(ErrLogFileName)

            If ErrorNumber = 0 Then
                'Write the error in the log file
                Errlogwriter.WriteLine(Now.ToString() & Space(3) & _
                                       strModuleName & "-" & strFunctionName & vbTab & _
                                       strErrorMessage)
            Else
                'Write the error in the log file
                Errlogwriter.WriteLine(Now.ToString() & Space(3) & _
                                       strModuleName & "-" & strFunctionName & vbTab & ErrorNumber & vbTab & _
                                       strErrorMessage)
            End If
            ' Flushing and closing on each call means every line is on disk before the call
            ' returns, and the file is not held open between calls.
            Errlogwriter.Flush()
            'Close the log file
            Errlogwriter.Close()

        Catch ex As System.Exception
            MessageBox.Show("Error occurred while writing to log file: " & vbCrLf & ex.Message, gProductShortName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
        End Try
    End Sub

#End Region

#Region "GetDefalutNamingContext"
    ''' <summary>
    ''' Both public overloads delegate to GetDefalutNamingContextEX. This one passes empty
    ''' credentials, which binds as the current user (see OpenDirectoryEntryObject).
    ''' </summary>
    Public Function GetDefalutNamingContext(ByVal ServerName As String) As String
        On Error Resume Next
        Return GetDefalutNamingContextEX(ServerName, String.Empty, String.Empty)
    End Function
    Public Function GetDefalutNamingContext(ByVal ServerName As String, ByVal UserName As String, ByVal Password As String) As String
        On Error Resume Next
        Return GetDefalutNamingContextEX(ServerName, UserName, Password)
    End Function
    Private Function GetDefalutNamingContextEX(ByVal ServerName As String, ByVal UserName As String, ByVal Password As String) As String
        Dim DefaultContext As String = System.String.Empty
        Dim rootDSE As String = System.String.Empty
        Dim objRootDSE As System.DirectoryServices.DirectoryEntry = Nothing
        Try
            ' Without a server name, serverless binding to rootDSE lets the directory client pick
            ' a domain controller for the machine's domain.
            If String.IsNullOrEmpty(ServerName) Then
                rootDSE = "LDAP://rootDSE"
            Else
                rootDSE = "LDAP://" + ServerName + "/rootDSE"
            End If
            If OpenDirectoryEntryObject(rootDSE, UserName, Password, AuthenticationTypes.Secure, objRootDSE) Then
                ' Reading this property is what actually binds to the server. A bind or credential
                ' failure throws here, is logged, and leaves rootDSE still holding the
                ' ".../rootDSE" path.
                DefaultContext = objRootDSE.Properties("defaultNamingContext")(0).ToString()
                If Not String.IsNullOrEmpty(DefaultContext) Then
                    If String.IsNullOrEmpty(ServerName) Then
                        rootDSE = "LDAP://" & DefaultContext
                    Else
                        rootDSE = "LDAP://" & ServerName & "/" & DefaultContext
                    End If
                    ' The rootDSE entry is only closed on the success path. If the property came
                    ' back empty, the object is left to be collected.
                    objRootDSE.Close()
                    objRootDSE = Nothing
                End If
            End If
        Catch ex As Exception
            WriteToLogFile(C_MODULE, "GetDefalutNamingContextEX", ex.Message, gErrorLogFileName)
        Finally
            ' Assigning the result in Finally means the caller always gets a string: either the
            ' naming-context path or the unchanged rootDSE path.
            GetDefalutNamingContextEX = rootDSE
        End Try
    End Function
    ''' <summary>
    ''' Maps an object-type name to an LDAP filter. Specification "AD" selects directory object
    ''' types, and any other value selects mail-recipient types. Unknown names fall back to a filter
    ''' that matches every type of its family. Any exception, such as a Nothing name reaching
    ''' Contains, is logged and gives String.Empty.
    ''' </summary>
    Public Function GetLDAPFilterString(ByVal RecipientObjectClassName As String, ByVal Specification As String) As String

        Dim strFilterString As String = String.Empty
        Dim IsValidString As Boolean
        Dim constructedString As String
        Try
            ' Comparisons in the "AD" family are case-sensitive, so "User" does not match "user"
            ' and goes on to the catch-all filter below.
            If Specification = "AD" Then
                If String.Compare(RecipientObjectClassName, "user") = 0 Then
                    strFilterString = "(&(objectCategory=person)(objectClass=user))"
                ElseIf String.Compare(RecipientObjectClassName, "computer") = 0 Then
                    strFilterString = "(objectCategory=computer)"
                ElseIf String.Compare(RecipientObjectClassName, "group") = 0 Then
                    strFilterString = "(objectCategory=group)"
                ElseIf String.Compare(RecipientObjectClassName, "contact") = 0 Then
                    strFilterString = "(&(objectCategory=person)(objectClass=contact))"
                ElseIf String.Compare(RecipientObjectClassName, "organizationalUnit") = 0 Then
                    strFilterString = "(objectClass=organizationalUnit)"
                ElseIf String.Compare(RecipientObjectClassName, "built-in security group") = 0 Then
                    ' Kept identical to BuiltFilter in ConstructCombinedFilter so that single and
                    ' combined selections of this type produce the same clause.
                    strFilterString = "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=2147483649))"
                ElseIf RecipientObjectClassName.Contains("|") Then
                    IsValidString = ValidateCombinedFilter(RecipientObjectClassName)
                    constructedString = ConstructCombinedFilter(RecipientObjectClassName)
                    If IsValidString AndAlso Not String.IsNullOrEmpty(constructedString) Then
                        strFilterString = constructedString
                    Else
                        strFilterString = "(|(&(objectCategory=person)(objectClass=user))(objectCategory=computer)(objectCategory=group)(&(objectCategory=person)(objectClass=contact))(objectClass=organizationalUnit))"
                    End If
                Else
                    strFilterString = "(|(&(objectCategory=person)(objectClass=user))(objectCategory=computer)(objectCategory=group)(&(objectCategory=person)(objectClass=contact))(objectClass=organizationalUnit))"
                End If
            Else
                ' Comparisons in the recipient family ignore case (the third argument True),
                ' except the "Public Folder" test below, which uses the two-argument form and is
                ' case-sensitive.
                If String.Compare(RecipientObjectClassName, "Mailbox-Enabled User", True) = 0 Then
                    ' Mailbox-enabled users are told apart from mail-enabled users by whether
                    ' homeMDB or msExchHomeServerName is present. The next filter requires both to
                    ' be absent.
                    strFilterString = "(&(objectCategory=person)(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))"

                ElseIf String.Compare(RecipientObjectClassName, "Mail-Enabled User", True) = 0 Then
                    strFilterString = "(&(mailnickname=*)(|(&(objectCategory=person)(objectClass=user)(!(homeMDB=*))(!(msExchHomeServerName=*)))))"

                ElseIf String.Compare(RecipientObjectClassName, "Mail-Enabled Group", True) = 0 Then
                    strFilterString = "(&(mailnickname=*)(|(&(objectCategory=group)(!(homeMDB=*))(!(msExchHomeServerName=*)))))"

                ElseIf String.Compare(RecipientObjectClassName, "Contact", True) = 0 Then
                    strFilterString = "(&(objectCategory=person)(objectClass=contact))"

                ElseIf String.Compare(RecipientObjectClassName, "Public Folder") = 0 Then
                    strFilterString = "(&(objectCategory=publicFolder)(objectClass=publicFolder)(|(homeMDB=*)(msExchHomeServerName=*)))"

                Else
                    ' The fallback ORs together all five recipient kinds above, and requires
                    ' mailnickname on every one of them.
                    strFilterString = "(&(&(& (mailnickname=*) (|(&(objectCategory=person)(objectClass=user)(!(homeMDB=*))(!(msExchHomeServerName=*)))(&(objectCategory=person)(objectClass=user)(|(homeMDB=*)(msExchHomeServerName=*)))(&(objectCategory=person)(objectClass=contact))(objectCategory=group)(objectCategory=publicFolder)))))"
                End If
            End If
            Return strFilterString
        Catch ex As Exception
            WriteToLogFile(C_MODULE, "GetLDAPFilterString", ex.Message, gErrorLogFileName)
            Return String.Empty
        End Try
    End Function
#End Region

#Region "Email address validation using expression"
    ''' <summary>
    ''' Returns True only when the whole string matches the pattern. A Nothing address makes
    ''' Regex.IsMatch throw, which is logged and gives False.
    ''' </summary>
    Friend Function IsValidMailAddress(ByVal email As String) As Boolean
        Dim IsValidString As Boolean = False
        Dim checkValidCharacters() As String = {}
        Dim pattern As String
        'Based on RFC 2822
        Try
            pattern = "^(?(" & Chr(34) & ")(" & Chr(34) & ".+?" & Chr(34) & "@)|(([0-9a-zA-Z]((\.(?!\.))|[-!#\$%&'\*\+/=\?\^`\{\}\|~\w])*)(?<=[0-9a-zA-Z])@))(?(\[)(\[(\d{1,3}\.){3}\d{1,3}\])|(([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,6}))$"
            IsValidString = Regex.IsMatch(email, pattern)
        Catch exp As Exception
            WriteToLogFile(C_MODULE, "IsValidMailAddress", exp.Message, gErrorLogFileName)
            IsValidString = False
        Finally
            IsValidMailAddress = IsValidString
        End Try
    End Function
#End Region

#Region "Invoke report viewer in non-interactive mode"
    ''' <summary>
    ''' Exports the result of strExportQuery from SQL Server through a ScheduleExporter. It copies
    ''' the mail headers into a dictionary, creates the output folder, reads the query's column
    ''' count to size the exporter, exports, then ends the export with Legends. Each stage has its
    ''' own Try, so a failure is logged and the later stages still run. The result is set to False
    ''' both on the normal path and in the outer handler.
    ''' </summary>
    Public Function ShowReportViewerInNonInteractiveMode(ByVal strTimeStampFolderPath As String, ByVal strExportFormat As String, ByVal strProductLongName As String, ByVal strProductShortVersion As String, ByVal strProductShortName As String, ByVal strErrorLogFileName As String, ByVal strExportPath As String, ByVal strReportName As String, ByVal IsEval As Boolean, ByVal EvalCount As Integer, ByVal ReportHeaders As List(Of MailHeader), ByVal strExportQuery As String, ByVal AuthenticationMode As mGlob.AuthenticationMode, ByVal strDataBaseName As String, ByVal sqlServerName As String, ByVal sqluserName As String, ByVal sqluserPassword As String, Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing, Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing, Optional ByVal IsCompareACLs As Boolean = False, Optional ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing, Optional ByVal ColumnName As String = "", Optional ByVal Legends As String = "", Optional ByVal strLicenseType As String = "", Optional ByVal IncludeGrouping As Boolean = True) As Boolean

        Dim objExcel As Object = Nothing
        Dim objReportExporter As ReportServices.ScheduleExporter = Nothing
        Dim ColumnCount As Integer
        Dim HeaderDictionary As Dictionary(Of String, String)
        Dim ds As DataSet = New DataSet()
        Try
            Dim UniqueReportFileName As String = ""
            HeaderDictionary = New Dictionary(Of String, String)

            ' A header name that appears twice makes Dictionary.Add throw. That skips every stage
            ' below, is logged by the outer handler, and returns False.
            If Not ReportHeaders Is Nothing Then
                For Each objHeader As MailHeader In ReportHeaders
                    HeaderDictionary.Add(objHeader.Header_Name, objHeader.Header_Value)
                Next
            End If
            Try
                If (Not Directory.Exists(strTimeStampFolderPath)) Then
                    Directory.CreateDirectory(strTimeStampFolderPath)
                End If

                ' ExecuteSQLQuery returns Nothing when it fails, and CInt(Nothing) is 0, so a
                ' failing query still constructs the exporter, with a column count of 0.
                ColumnCount = CInt(ExecuteSQLQuery(strExportQuery, strDataBaseName, sqlServerName, AuthenticationMode, sqluserName, sqluserPassword))

                ' If anything in this block threw, objReportExporter is still Nothing. The export
                ' call then ends in the next handler, and EndCustomExportprocess ends in the outer
                ' one.
                objReportExporter = New ReportServices.ScheduleExporter(strProductLongName, strProductShortName, strProductShortVersion, strTimeStampFolderPath, strErrorLogFileName, IsEval, strReportName, DateTime.Now.ToString(), strExportFormat, objExcel, HeaderDictionary, EvalCount, ColumnCount, strLicenseType)

            Catch ex As Exception
                WriteToLogFile(C_MODULE, "ShowReportViewerInNonInteractiveMode-objReportExporter", ex.Message, strErrorLogFileName)
            End Try
            Try
                objReportExporter.ScheduleReportExportSQL(objExcel, strExportQuery, strDataBaseName, sqlServerName, AuthenticationMode, sqluserName, sqluserPassword, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, IsCompareACLs, ItemstoHighlightwithBackColor, ColumnName, IncludeGrouping)
            Catch ex As Exception
                WriteToLogFile(C_MODULE, "ShowReportViewerInNonInteractiveMode", ex.Message, strErrorLogFileName)
            End Try
            ' Runs after the export whether or not that export succeeded, so any partial output is
            ' still closed off with the legend text.
            objReportExporter.EndCustomExportprocess(objExcel, Legends)
            ShowReportViewerInNonInteractiveMode = False
            ' The wait cursor is set here and is not reset in this function.
            Cursor.Current = Cursors.WaitCursor
        Catch ex As Exception
            WriteToLogFile(C_MODULE, "ShowReportViewerInNonInteractiveMode", ex.Message, strErrorLogFileName)
            ShowReportViewerInNonInteractiveMode = False
        End Try

    End Function

#End Region

#Region "Invoke report viewer in non-interactive mode using MDB database"
    ''' <summary>
    ''' Same flow as the SQL Server version, but it reads a Jet database file. When lstQuery has
    ''' entries, each query is exported from strMDBFileName in list order and strExportQuery is
    ''' ignored. Otherwise strExportQuery is exported once.
    ''' </summary>
    Public Function ShowReportViewerInNonInteractiveModeUsingMDB(ByVal strTimeStampFolderPath As String, ByVal strExportFormat As String, ByVal strProductLongName As String, ByVal strProductShortVersion As String, ByVal strProductShortName As String, ByVal strErrorLogFileName As String, ByVal strExportPath As String, ByVal strReportName As String, ByVal IsEval As Boolean, ByVal EvalCount As Integer, ByVal ReportHeaders As List(Of MailHeader), ByVal strExportQuery As String, ByVal strMDBFileName As String, Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing, Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing, Optional ByVal IsCompareACLs As Boolean = False, Optional ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing, Optional ByVal ColumnName As String = "", Optional ByVal Legends As String = "", Optional ByVal lstQuery As List(Of String) = Nothing, Optional ByVal strLicenseType As String = "", Optional ByVal IsGridGrouping As Boolean = True) As Boolean
        Dim objExcel As Object = Nothing
        Dim objReportExporter As ReportServices.ScheduleExporter = Nothing
        Dim ColumnCount As Integer
        Dim HeaderDictionary As Dictionary(Of String, String)
        Dim ds As DataSet = New DataSet()
        Try
            HeaderDictionary = New Dictionary(Of String, String)
            If Not ReportHeaders Is Nothing Then
                For Each objHeader As MailHeader In ReportHeaders
                    HeaderDictionary.Add(objHeader.Header_Name, objHeader.Header_Value)
                Next
            End If
            Try
                If (Not Directory.Exists(strTimeStampFolderPath)) Then
                    Directory.CreateDirectory(strTimeStampFolderPath)
                End If

                ' When lstQuery is Nothing, no column count is read and ColumnCount stays 0. An
                ' empty list uses strExportQuery to size the exporter, and a non-empty list uses
                ' only its first query.
                If Not lstQuery Is Nothing Then
                    If lstQuery.Count <> 0 Then
                        ColumnCount = ExecuteMDBSQLQuery(strMDBFileName, lstQuery.Item(0))
                    Else
                        ColumnCount = ExecuteMDBSQLQuery(strMDBFileName, strExportQuery)
                    End If
                End If

                objReportExporter = New ReportServices.ScheduleExporter(strProductLongName, strProductShortName, strProductShortVersion, strTimeStampFolderPath, strErrorLogFileName, IsEval, strReportName, DateTime.Now.ToString(), strExportFormat, objExcel, HeaderDictionary, EvalCount, ColumnCount, strLicenseType)

            Catch ex As Exception

                WriteToLogFile(C_MODULE, "ShowReportViewerInNonInteractiveMode-objReportExporter", ex.Message, strErrorLogFileName)

            End Try
            Try
                If Not lstQuery Is Nothing Then
                    If lstQuery.Count <> 0 Then

                        ' All queries go to the same exporter and the same objExcel, so they
                        ' accumulate into one output before it is ended below.
                        For Each Query As String In lstQuery
                            objReportExporter.ScheduleReportExportMDB(objExcel, strMDBFileName, Query, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, IsCompareACLs, ItemstoHighlightwithBackColor, ColumnName, IsGridGrouping)
                        Next
                    Else
                        objReportExporter.ScheduleReportExportMDB(objExcel, strMDBFileName, strExportQuery, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, IsCompareACLs, ItemstoHighlightwithBackColor, ColumnName, IsGridGrouping)
                    End If
                Else
                    objReportExporter.ScheduleReportExportMDB(objExcel, strMDBFileName, strExportQuery, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, IsCompareACLs, ItemstoHighlightwithBackColor, ColumnName, IsGridGrouping)
                End If
            Catch ex As Exception
                WriteToLogFile(C_MODULE, "ShowReportViewerInNonInteractiveMode", ex.Message, strErrorLogFileName)
            End Try
            objReportExporter.EndCustomExportprocess(objExcel, Legends)
            ShowReportViewerInNonInteractiveModeUsingMDB = False
            Cursor.Current = Cursors.WaitCursor
        Catch ex As Exception
            WriteToLogFile(C_MODULE, "ShowReportViewerInNonInteractiveMode", ex.Message, strErrorLogFileName)
            ShowReportViewerInNonInteractiveModeUsingMDB = False
        End Try
    End Function

    ''' <summary>
    ''' Overload for several database files. The column count comes from the first file only, and
    ''' then every file is exported in turn. An empty lstMDBFiles makes Item(0) throw; that is
    ''' logged, and the exporter is never constructed.
    ''' </summary>
    Public Function ShowReportViewerInNonInteractiveModeUsingMDB(ByVal strTimeStampFolderPath As String, ByVal strExportFormat As String, ByVal strProductLongName As String, ByVal strProductShortVersion As String, ByVal strProductShortName As String, ByVal strErrorLogFileName As String, ByVal strExportPath As String, ByVal strReportName As String, ByVal IsEval As Boolean, ByVal EvalCount As Integer, ByVal ReportHeaders As List(Of MailHeader), ByVal strExportQuery As String, ByVal lstMDBFiles As List(Of String), Optional ByVal IsHighlightNeeded As Boolean = False, Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing, Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing, Optional ByVal IsCompareACLs As Boolean = False, Optional ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing, Optional ByVal ColumnName As String = "", Optional ByVal Legends As String = "", Optional ByVal lstQuery As List(Of String) = Nothing, Optional ByVal strLicenseType As String = "", Optional ByVal IsGridGrouping As Boolean = True) As Boolean
        Dim objExcel As Object = Nothing
        Dim objReportExporter As ReportServices.ScheduleExporter = Nothing
        Dim ColumnCount As Integer
        Dim HeaderDictionary As Dictionary(Of String, String)
        Dim ds As DataSet = New DataSet()
        Try
            HeaderDictionary = New Dictionary(Of String, String)
            If Not ReportHeaders Is Nothing Then
                For Each objHeader As MailHeader In ReportHeaders
                    HeaderDictionary.Add(objHeader.Header_Name, objHeader.Header_Value)
                Next
            End If
            Try
                If (Not Directory.Exists(strTimeStampFolderPath)) Then
                    Directory.CreateDirectory(strTimeStampFolderPath)
                End If

                ' Sizing uses the first query if there is one, otherwise strExportQuery. In either
                ' case it is run against lstMDBFiles(0).
                If Not lstQuery Is Nothing AndAlso lstQuery.Count <> 0 Then
                    ColumnCount = ExecuteMDBSQLQuery(lstMDBFiles.Item(0), lstQuery.Item(0))
                Else
                    ColumnCount = ExecuteMDBSQLQuery(lstMDBFiles.Item(0), strExportQuery)
                End If

                objReportExporter = New ReportServices.ScheduleExporter(strProductLongName, strProductShortName, strProductShortVersion, strTimeStampFolderPath, strErrorLogFileName, IsEval, strReportName, DateTime.Now.ToString(), strExportFormat, objExcel, HeaderDictionary, EvalCount, ColumnCount, strLicenseType)

            Catch ex As Exception

                WriteToLogFile(C_MODULE, "ShowReportViewerInNonInteractiveMode-objReportExporter", ex.Message, strErrorLogFileName)

            End Try
            Try
                ' Files form the outer loop and queries the inner. For example, two files and
                ' three queries give six exports: file 1 with queries 1, 2 and 3, then file 2 with
                ' the same three.
                For Each MDBFileName As String In lstMDBFiles
                    If Not lstQuery Is Nothing Then
                        If lstQuery.Count <> 0 Then

                            For Each Query As String In lstQuery
                                objReportExporter.ScheduleReportExportMDB(objExcel, MDBFileName, Query, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, IsCompareACLs, ItemstoHighlightwithBackColor, ColumnName, IsGridGrouping)
                            Next
                        Else
                            objReportExporter.ScheduleReportExportMDB(objExcel, MDBFileName, strExportQuery, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, IsCompareACLs, ItemstoHighlightwithBackColor, ColumnName, IsGridGrouping)
                        End If
                    Else
                        objReportExporter.ScheduleReportExportMDB(objExcel, MDBFileName, strExportQuery, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, IsCompareACLs, ItemstoHighlightwithBackColor, ColumnName, IsGridGrouping)
                    End If
                Next
            Catch ex As Exception
                WriteToLogFile(C_MODULE, "ShowReportViewerInNonInteractiveMode", ex.Message, strErrorLogFileName)
            End Try
            objReportExporter.EndCustomExportprocess(objExcel, Legends)
            ShowReportViewerInNonInteractiveModeUsingMDB = False
            Cursor.Current = Cursors.WaitCursor
        Catch ex As Exception
            WriteToLogFile(C_MODULE, "ShowReportViewerInNonInteractiveMode", ex.Message, strErrorLogFileName)
            ShowReportViewerInNonInteractiveModeUsingMDB = False
        End Try
    End Function

    ''' <summary>
    ''' Opens the Jet database file, runs strSQL only to learn how many columns its result has, and
    ''' returns that count as Int16. Rows are never read. Any failure is swallowed by the empty
    ''' Catch, and the function then returns Int16's default, 0.
    ''' </summary>
    Private Function ExecuteMDBSQLQuery(ByVal PDBFileName As String, ByVal strSQL As String) As Int16
        Dim myOleDbConnection As OleDbConnection = New OleDbConnection()
        Try
            Dim mOleDbCommand As OleDbCommand = New OleDbCommand()
            Dim mOleDbDataReader As OleDbDataReader
            Dim ColList As New List(Of String)
            Dim strConnectionString As String = String.Empty
            Dim SQLFields As Integer = 0

            ' The Jet 4.0 OLE DB provider reads .mdb files. The path is placed in the connection
            ' string unquoted.
            strConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & PDBFileName & ";"


            myOleDbConnection.ConnectionString = strConnectionString
            myOleDbConnection.Open()
            mOleDbCommand.Connection = myOleDbConnection
            mOleDbCommand.CommandText = strSQL
            mOleDbCommand.CommandType = CommandType.Text
            mOleDbDataReader = mOleDbCommand.ExecuteReader()
            SQLFields = mOleDbDataReader.FieldCount
            ' The connection is closed here and again in Finally. A second Close on an
            ' already-closed connection is allowed and does nothing.
            myOleDbConnection.Close()
            Return CShort(SQLFields)
        Catch ex As Exception
        Finally
            If Not IsNothing(myOleDbConnection) Then
                myOleDbConnection.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs sqlQuery on SQL Server and returns its column count boxed as Object, or Nothing if any
    ''' step throws. The connection is built from ADConnectionManager's server name, credentials and
    ''' auth mode, and strDataBaseName. The strSQLInstanceName, authMode and user-name/password
    ''' parameters are not read.
    ''' </summary>
    Private Function ExecuteSQLQuery(ByVal sqlQuery As String, ByVal strDataBaseName As String, ByVal strSQLInstanceName As String, ByVal authMode As mGlob.AuthenticationMode, ByVal sqlServerUserName As String, ByVal sqlServerUserPassword As String) As Object

        Try
            Dim rsDataReader As SqlDataReader = Nothing
            Dim strconnectionString As String = String.Empty
            Dim mySqlCommand As SqlCommand = New SqlCommand()
            Dim mySqlConnection As SqlConnection = New SqlConnection()
            Dim Collist As New List(Of String)

            Dim SQLFields As Integer = 0
            ' CurrentAuthMode 1 selects a SQL Server login from ADConnectionManager. Any other value uses
            ' Windows integrated security.
            If ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication Then
                ' The password is placed in the connection string as plain text.
                strconnectionString = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDataBaseName & ";User ID=" & ADConnectionManager.SQLServerUserName & ";Password=" & ADConnectionManager.SQLServerUserPassword
            Else
                strconnectionString = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & strDataBaseName & ";Integrated Security=SSPI"

            End If
            mySqlConnection = New SqlConnection(strconnectionString)
            mySqlConnection.Open()
            mySqlCommand = New SqlCommand
            mySqlCommand.Connection = mySqlConnection
            mySqlCommand.CommandText = sqlQuery
            ' The reader is opened only to read FieldCount, so the rows are never fetched.
            rsDataReader = mySqlCommand.ExecuteReader()
            SQLFields = rsDataReader.FieldCount
            Return SQLFields
        Catch ex As Exception
        End Try
    End Function

#End Region

#Region "Zip files & folders"


    ''' <summary>
    ''' Adds every file under dirName to the package, recursing into subfolders, or adds dirName
    ''' itself when it is a single file. Each part is named after the file name alone, so the
    ''' package is flat. For example, "a\report.txt" and "a\sub\report.txt" both become
    ''' "/report.txt". Because the files of a folder are added before its subfolders, the copy from
    ''' "sub" replaces the first.
    ''' </summary>
    Private Sub AddFilesAndFolder(ByVal dirName As String, ByVal package As Package, ByVal strErrorLogFileName As String)

        Dim strFileName As String = ""

        Try
            If Directory.Exists(dirName) Then
                ' Directory.GetFiles is called once for the length test and again for the loop, so
                ' the two listings can differ if files change in between.
                If Directory.GetFiles(dirName).Length > 0 Then
                    For Each filename As String In Directory.GetFiles(dirName)
                        strFileName = Path.GetFileName(filename)
                        AddFileToZip(strFileName, filename, package, strErrorLogFileName)
                    Next
                End If
                'Recursive Call
                If Directory.GetDirectories(dirName).Length > 0 Then
                    For Each subFolder As String In Directory.GetDirectories(dirName)
                        AddFilesAndFolder(subFolder, package, strErrorLogFileName)
                    Next
                End If
            Else
                ' Lets ZipFilesAndFolders pass a file path through the same routine. A path that
                ' is neither a folder nor a file adds nothing.
                If File.Exists(dirName) Then
                    strFileName = Path.GetFileName(dirName)
                    AddFileToZip(strFileName, dirName, package, strErrorLogFileName)
                End If
            End If
        Catch ex As Exception
            WriteToLogFile(C_MODULE, "AddFilesAndFolder", ex.Message, strErrorLogFileName)
        End Try
    End Sub


    ''' <summary>
    ''' Writes one file into the package as a part named from zipFileName. Any failure is logged,
    ''' and only this file is skipped.
    ''' </summary>
    Private Sub AddFileToZip(ByVal zipFileName As String, ByVal fileToAdd As String, ByVal zipPackage As Package, ByVal strErrorLogFileName As String)
        Dim ZipFileNameWithoutSpace As String = ""
        Dim mimeType As String = ""

        Try
            ' Spaces are replaced because part names are URIs. For example, "My Report.pdf"
            ' becomes the part "/My_Report.pdf". Two names that differ only by space or underscore
            ' therefore map to the same part.
            If zipFileName.Contains(" ") Then
                ZipFileNameWithoutSpace = zipFileName.Replace(" ", "_")
            Else
                ZipFileNameWithoutSpace = zipFileName
            End If

            ' CreatePartUri requires a relative URI and returns it rooted at "/", which is the
            ' form PartExists, DeletePart and CreatePart expect.
            Dim uriFileName As Uri = PackUriHelper.CreatePartUri(New Uri(ZipFileNameWithoutSpace, UriKind.Relative))
            ' An existing part with this name is deleted first, because CreatePart throws on a
            ' duplicate name. The last file written under a name wins.
            If zipPackage.PartExists(uriFileName) Then
                zipPackage.DeletePart(uriFileName)
            End If

            'create media type for the part you are going to create...
            mimeType = System.Net.Mime.MediaTypeNames.Application.Zip
            'Use common types for the file added to zip, but add here...

            Select Case [Path].GetExtension(fileToAdd).ToLower()
                ' VB Select Case does not fall through, so each Exit Select below only leaves a
                ' case that would end anyway. The extension match is lower-cased, so ".PDF" is
                ' treated like ".pdf".
                Case ".xml"
                    mimeType = System.Net.Mime.MediaTypeNames.Text.Xml
                    Exit Select
                Case ".txt"
                    mimeType = System.Net.Mime.MediaTypeNames.Text.Plain
                    Exit Select
                Case ".rtf"
                    mimeType = System.Net.Mime.MediaTypeNames.Application.Rtf
                    Exit Select
                Case ".gif"
                    mimeType = System.Net.Mime.MediaTypeNames.Image.Gif
                    Exit Select
                Case ".jpeg"
                    mimeType = System.Net.Mime.MediaTypeNames.Image.Jpeg
                    Exit Select
                Case ".tiff"
                    mimeType = System.Net.Mime.MediaTypeNames.Image.Tiff

                    Exit Select
                Case ".pdf"
                    mimeType = System.Net.Mime.MediaTypeNames.Application.Pdf
                    Exit Select
                ' ".doc", ".docx" and ".ppt" are empty cases, so those files keep the Zip media
                ' type set above. ".jpg" and ".tif" are not listed and go to Case Else.
                Case ".doc"
                Case ".docx"
                Case ".ppt"
                    Exit Select
                Case ".xlsx"
                    ' Files ending in ".xlsx" are stored with the RichText media type.
                    mimeType = System.Net.Mime.MediaTypeNames.Text.RichText
                    Exit Select
                Case Else
                    mimeType = System.Net.Mime.MediaTypeNames.Application.Octet
                    Exit Select
            End Select

            Dim zipPart As PackagePart = zipPackage.CreatePart(uriFileName, mimeType, CompressionOption.Normal)
            ' The whole file is read into memory before being written, so the size of a single
            ' file is limited by available memory.
            Dim fileContent() As Byte = File.ReadAllBytes(fileToAdd)
            zipPart.GetStream().Write(fileContent, 0, fileContent.Length)
        Catch ex As Exception
            WriteToLogFile(C_MODULE, "AddFileToZip", ex.Message, strErrorLogFileName)

        End Try
    End Sub

    ''' <summary>
    ''' Zips a ";"-separated list of files and folders into zipFilePath. It returns True once every
    ''' item has been processed and the package is flushed and closed, even if some individual files
    ''' were skipped and logged. It returns False if the package cannot be opened, flushed or
    ''' closed.
    ''' </summary>
    Public Function ZipFilesAndFolders(ByVal itemToZip As String, ByVal zipFilePath As String, ByVal strErrorLogFileName As String) As Boolean
        Dim strFolderSplit As Char = ";"
        Dim fetchExtension As FileInfo
        Dim mPackage As Package
        Dim RetValue As Boolean = False
        Dim FileOrFolderName As String
        Try
            If Not String.IsNullOrEmpty(zipFilePath) Then
                Try
                    ' The old zip is deleted so that OpenOrCreate starts an empty package. If the
                    ' delete fails, the old package is opened instead, and same-named parts are
                    ' replaced while the others remain.
                    If File.Exists(zipFilePath) Then
                        File.Delete(zipFilePath)
                    End If
                Catch ex As Exception
                    WriteToLogFile(C_MODULE, "ZipFilesAndFolders", ex.Message, strErrorLogFileName)
                End Try

            End If

            ' An empty or Nothing zipFilePath reaches Package.Open, which throws. That is logged,
            ' and the function returns False.
            mPackage = Package.Open(zipFilePath, FileMode.OpenOrCreate, FileAccess.ReadWrite)
            ' Entries are not trimmed, so "C:\a; C:\b" looks for " C:\b" with a leading space.
            ' Entries that match neither a folder nor a file are skipped without a log line.
            For Each FileOrFolderName In itemToZip.Split(strFolderSplit)
                If Directory.Exists(FileOrFolderName) Then
                    strZipBaseFolder = FileOrFolderName
                    AddFilesAndFolder(FileOrFolderName, mPackage, strErrorLogFileName)
                ElseIf File.Exists(FileOrFolderName) Then
                    fetchExtension = New IO.FileInfo(FileOrFolderName)
                    strZipBaseFolder = fetchExtension.Directory.FullName
                    AddFilesAndFolder(FileOrFolderName, mPackage, strErrorLogFileName)

                End If
            Next
            ' RetValue is set before Flush and Close, but the catch sets it back to False if
            ' either of them throws.
            RetValue = True
            mPackage.Flush()
            mPackage.Close()
        Catch ex As Exception
            RetValue = False
            WriteToLogFile(C_MODULE, "ZipFilesAndFolders", ex.Message, strErrorLogFileName)
        End Try
        Return RetValue
    End Function

#End Region

    ''' <summary>
    ''' Treats a combined filter as usable when it contains at least one letter. For example, "|"
    ''' gives False and "|x" gives True. Recognising the names is left to ConstructCombinedFilter. A
    ''' Nothing argument throws on Length, which is logged and gives False.
    ''' </summary>
    Public Function ValidateCombinedFilter(ByVal CombinedString As String) As Boolean
        Dim strLength As Integer
        Dim i As Integer
        Dim IsValidString As Boolean = False

        Try
            strLength = CombinedString.Length()
            For i = 0 To strLength - 1
                If Char.IsLetter(CombinedString, i) Then
                    IsValidString = True
                    Exit For
                End If

            Next i
        Catch ex As Exception
            WriteToLogFile(C_MODULE, "ValidateCombinedFilter", ex.Message, gErrorLogFileName)
        End Try
        Return IsValidString
    End Function

    ''' <summary>
    ''' Builds an LDAP OR filter from a "|"-separated list of object-type names. For example,
    ''' "user|computer" gives
    ''' "(|(&amp;(objectCategory=person)(objectClass=user))(objectCategory=computer))". Names must
    ''' match exactly, including case and with no surrounding spaces. Unknown names are dropped, and
    ''' a repeated name adds its clause twice. If nothing is recognised, it logs and returns
    ''' String.Empty.
    ''' </summary>
    Public Function ConstructCombinedFilter(ByVal CombinedFilter As String) As String
        Dim FilterArray() As String
        Dim templist1 As List(Of String)
        Dim tempstring As String
        Dim userFilter As String
        Dim contactFilter As String
        Dim computerFilter As String
        Dim groupFilter As String
        Dim organizationalFilter As String
        Dim BuiltFilter As String
        Dim ConstructedFilter As String
        Try
            CombinedFilter.Trim()
            'Split the string for the different filters to apply
            FilterArray = CombinedFilter.Split("|")
            templist1 = New List(Of String)()
            For Each keyname As String In FilterArray
                If Not String.IsNullOrEmpty(keyname) Then
                    templist1.Add(keyname)
                End If

            Next

            'Initialize filter string value
            userFilter = "(&(objectCategory=person)(objectClass=user))"
            computerFilter = "(objectCategory=computer)"
            groupFilter = "(objectCategory=group)"
            contactFilter = "(&(objectCategory=person)(objectClass=contact))"
            organizationalFilter = "(objectClass=organizationalUnit)"
            BuiltFilter = "(&(objectCategory=group)(groupType:1.2.840.113556.1.4.803:=2147483649))"
            ' The list of clauses is opened with "(|" here and closed with ")" only if at least
            ' one clause was appended.
            tempstring = "(|"

            For Each keyname As String In templist1
                If keyname = "user" Then
                    tempstring = tempstring & userFilter
                End If
                If keyname = "contact" Then
                    tempstring = tempstring & contactFilter
                End If
                If keyname = "computer" Then
                    tempstring = tempstring & computerFilter
                End If
                If keyname = "group" Then
                    tempstring = tempstring & groupFilter
                End If
                If keyname = "organizationalUnit" Then
                    tempstring = tempstring & organizationalFilter
                End If
                If keyname = "built-in security group" Then
                    tempstring = tempstring & BuiltFilter
                End If
            Next

            ' If tempstring is still exactly "(|", no name matched. Returning empty lets
            ' GetLDAPFilterString fall back to its all-types filter.
            If tempstring <> "(|" Then
                tempstring = tempstring & ")"
            Else
                WriteToLogFile(C_MODULE, "ConstructCombinedFilter", "wrong filter passed", gErrorLogFileName)
                tempstring = String.Empty
            End If
            ConstructedFilter = tempstring
        Catch ex As Exception
            WriteToLogFile(C_MODULE, "ConstructCombinedFilter", ex.Message, gErrorLogFileName)
            ConstructedFilter = String.Empty
        End Try
        Return ConstructedFilter
    End Function

    ''' <summary>
    ''' Trims, lower-cases and capitalises the first character, for example "  hELLO " gives
    ''' "Hello". The result is also written back into the ByRef argument. Nothing or "" is returned
    ''' unchanged. A whitespace-only string is left as it was, because its first character has no
    ''' upper-case form.
    ''' </summary>
    Public Function ConvertFirstLetterToCapital(ByRef strWord As String) As String
        Try
            Dim strTemp As String = strWord
            If Not String.IsNullOrEmpty(strTemp) Then
                ' Trim is skipped for a whitespace-only string, so strTemp still has a character
                ' at index 0 and the indexing below does not throw.
                If strTemp.Trim().Length > 0 Then strTemp = strTemp.Trim()
                strTemp = strTemp.ToLower()
                Dim ch As Char = strTemp(0)
                ch = Char.ToUpper(ch)
                strTemp = strTemp.Remove(0, 1)
                strWord = ch & strTemp
            End If

            Return strWord
        Catch ex As Exception
            WriteToLogFile(C_MODULE, "ConvertFirstLetterToCapital", ex.Message, gErrorLogFileName)
            Return String.Empty
        End Try
    End Function


End Module
