' Builds the report-selection tree for the result window, and reads or writes the SMTP server name
' and sender address used for emailing reports. The two tree loaders turn a flat list of report
' names into a three-level tree: one root, one node per category obtained for each name, and one
' leaf per name. Keyed lookups stop duplicate categories and leaves. GetCategoryForReports maps a
' report title to a category label by exact match. Email settings come either from an
' EmailSettings XML file or, in the _before routines, from a one-row config table in Access or SQL
' Server, chosen by ADConnectionManager.BackEndDatabase.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Threading
Imports System.Data.OleDb
Imports System.ServiceProcess
Imports System.DirectoryServices
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Data.Common
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Namespace NtfsSecurityReports
Partial Module ReportHelpers

#Region "Public Sub LoadTreeviewItemsResultWindow"
    ''' <summary>
    ''' Rebuilds trvview from scratch on every call, so the tree only ever shows the current
    ''' Itemstoload. Any exception is swallowed without logging, and the tree keeps whatever partial
    ''' state it had reached.
    ''' </summary>
    Public Sub LoadTreeviewItemsResultWindowCompareresults(ByVal Itemstoload As List(Of String), ByVal displaytext As String, ByVal trvview As TreeView)
        Try
            ' Clearing happens before the Nothing check, so passing Nothing leaves an empty tree
            ' rather than the previous one.
            trvview.Nodes.Clear()
            Dim strData As String
            Dim strCategory As String
            If Not Itemstoload Is Nothing Then
                ' Later lookups find the root by this key, not by its display text, so displaytext
                ' can hold anything.
                trvview.Nodes.Add("ArchiveNamesRootNode", displaytext)
                trvview.Nodes("ArchiveNamesRootNode").ForeColor = System.Drawing.Color.Blue
                trvview.Nodes("ArchiveNamesRootNode").ImageKey = "root"
                trvview.Nodes("ArchiveNamesRootNode").SelectedImageKey = "root"
                For Each strData In Itemstoload
                    strCategory = String.Empty
                    ' strCategory is passed for GetRootCategoryForStandardReports to fill. It is
                    ' reset first so that a value from the previous item cannot carry over if the
                    ' call leaves it unchanged.
                    GetRootCategoryForStandardReports(strData, strCategory)
                    ' Category nodes are keyed by a fixed prefix plus the category text; for
                    ' example, category "Domain reports" gives the key "ArchiveNamesSubNodesDomain
                    ' reports". TreeNodeCollection key lookups ignore case, so categories that
                    ' differ only in case share one node.
                    If Not trvview.Nodes("ArchiveNamesRootNode").Nodes.ContainsKey("ArchiveNamesSubNodes" + strCategory) Then
                        trvview.Nodes("ArchiveNamesRootNode").Nodes.Add("ArchiveNamesSubNodes" + strCategory, strCategory)
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).ImageKey = "root1"
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).SelectedImageKey = "root1"
                        ' Leaf keys use their own prefix plus the report name. A freshly created
                        ' category node is empty, so this check always passes here.
                        If Not trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).Nodes.ContainsKey("ArchiveNamesSubNodes1" + strData) Then
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).Nodes.Add("ArchiveNamesSubNodes1" + strData, strData)
                        End If
                    Else
                        ' The category already exists in this branch, so the leaf may exist too
                        ' when Itemstoload holds the same name twice; the check skips the second
                        ' add.
                        If Not trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).Nodes.ContainsKey("ArchiveNamesSubNodes1" + strData) Then
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).Nodes.Add("ArchiveNamesSubNodes1" + strData, strData)
                        End If
                        ' The leaf is looked up again by key after the conditional add, so this
                        ' works whether the leaf was just added or already present.
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).Nodes("ArchiveNamesSubNodes1" + strData).ImageKey = "root2"
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).Nodes("ArchiveNamesSubNodes1" + strData).SelectedImageKey = "root2"
                    End If
                Next
            End If
            ' ExpandAll also runs when Itemstoload is Nothing; on the emptied tree it has nothing
            ' to expand.
            trvview.ExpandAll()

        Catch ex As System.Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Builds the same tree as LoadTreeviewItemsResultWindowCompareresults, with the same root,
    ''' category and leaf keys and image keys, so code that finds nodes by those keys works against
    ''' either. The difference is the failure path: an exception here is written to the log instead
    ''' of being swallowed.
    ''' </summary>
    Public Sub LoadTreeviewItemsResultWindow(ByVal Itemstoload As List(Of String), ByVal displaytext As String, ByVal trvview As TreeView, ByVal IsCompareall As Boolean)
        Dim strData As String
        Dim strCategory As String
        Try
            trvview.Nodes.Clear()

            If Not Itemstoload Is Nothing Then
                trvview.Nodes.Add("ArchiveNamesRootNode", displaytext)
                trvview.Nodes("ArchiveNamesRootNode").ForeColor = System.Drawing.Color.Blue
                trvview.Nodes("ArchiveNamesRootNode").ImageKey = "root"
                trvview.Nodes("ArchiveNamesRootNode").SelectedImageKey = "root"
                For Each strData In Itemstoload
                    strCategory = String.Empty
                    GetRootCategoryForStandardReports(strData, strCategory)
                    If Not trvview.Nodes("ArchiveNamesRootNode").Nodes.ContainsKey("ArchiveNamesSubNodes" + strCategory) Then
                        trvview.Nodes("ArchiveNamesRootNode").Nodes.Add("ArchiveNamesSubNodes" + strCategory, strCategory)
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).ImageKey = "root1"
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).SelectedImageKey = "root1"
                        If Not trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).Nodes.ContainsKey("ArchiveNamesSubNodes1" + strData) Then
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).Nodes.Add("ArchiveNamesSubNodes1" + strData, strData)
                        End If
                    Else
                        If Not trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).Nodes.ContainsKey("ArchiveNamesSubNodes1" + strData) Then
                            trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).Nodes.Add("ArchiveNamesSubNodes1" + strData, strData)
                        End If
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).Nodes("ArchiveNamesSubNodes1" + strData).ImageKey = "root2"
                        trvview.Nodes("ArchiveNamesRootNode").Nodes("ArchiveNamesSubNodes" + strCategory).Nodes("ArchiveNamesSubNodes1" + strData).SelectedImageKey = "root2"
                    End If
                Next
            End If
            trvview.ExpandAll()

        Catch ex As System.Exception
            ' The Visual Basic runtime fills Err.Number and Err.Description from the caught
            ' exception, so the log records this failure's details.
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadTreeViewItemsResultWindow")
        End Try
    End Sub

    ''' <summary>
    ''' Category is ByRef and is only written on a match, or when it is still empty afterwards. For
    ''' example, "Events-Security" gives "Server reports" and "List of printers" gives
    ''' "Builtin-reports". An unlisted name with Category passed as "" yields "Unknown", but a
    ''' caller who passes a non-empty Category keeps that value for an unlisted name.
    ''' </summary>
    Public Sub GetCategoryForReports(ByVal ReportName As String, ByRef Category As String)
        Try
            ' ReportName must equal one of these literals, including punctuation and spacing, such
            ' as "List of all permissions for folders (Inherited & Explicit)".
            Select Case ReportName
                Case "List of permissions for specific users and groups on folders", "List of permissions for folders", "List of permissions for specific users and groups on files", "List of all permissions for folders (Inherited & Explicit)", "List of effective permissions for users and groups on folders", "List of effective permissions for users and groups on files"
                    Category = "Builtin-reports"
                Case "List of trusted and trusting domains", "List of machines with their OS and service pack", "List of Windows Servers", "List of Domain Controllers", "List of Application Servers (IIS, Exchange Server, SQL Server etc.)", "List of machines that run TCPIP services (FTP, telnet etc.)", "List of machines that have auditing enabled (or disabled)"
                    Category = "Builtin-reports"
                Case "List of Shares", "List of Shares with permissions", "List of printers", "List of machines with their logical drives and their size", "List of scheduled tasks", "List of applications installed in a machine"
                    Category = "Builtin-reports"
                Case "List of Users and Groups", "List of User accounts", "List of Local and Global groups", "List of disabled user accounts", "List of locked-out user accounts", "Password settings of all user accounts (Password never expires etc.)", "Members of Local Administrators group", "Log on rights assigned for all accounts (Log on locally etc.)", "List of currently logged on users", "Privileges assigned for all accounts"
                    Category = "Builtin-reports"
                Case "Domains-Trust", "Current Status-Summary", "Display Configuration-Monitor Info", "Display Configuration-Video Adapter Info", "Domains-Applications", "Domains-Shares", "Domains-Summary", "Environment Info-Summary", "Hardware Info-BIOS Info", "Hardware Info-Disk Drives", "Hardware Info-Physical Memory", "Hardware Info-Processors", "Hardware Info-Summary", "Internet Explorer Configuration-Summary", "Network Configuration-IP Configuration", "Network Configuration-Login Profiles", "Network Configuration-Network Adapters", "Network Configuration-Network Protocols", "Operating System & Hot Fixes-Hot Fixes", "Operating System & Hot Fixes-Operating System Configuration", "Printer Info-Printers"
                    Category = "Domain reports"
                Case "Events-Application", "Events-Security", "Events-System", "Policies-Account Lockout", "Policies-Audit", "Policies-IP Security", "Policies-Password", "Policies-Security Options", "Policies-User Rights Assignment", "Services-Control", "Services-Dependency", "Services-General", "Shares and Resources-Current Sessions", "Shares and Resources-Data Sources", "Shares and Resources-Disks", "Shares and Resources-Open Files", "Shares and Resources-Others", "Shares and Resources-Printers", "Shares and Resources-Replication", "Shares and Resources-Scheduled Tasks", "Shares and Resources-Shares", "Users and Groups-General", "Users and Groups-Group-Members", "Users and Groups-Logon", "Users and Groups-Privileges", "Users and Groups-Status", "Users and Groups-User-Groups"
                    Category = "Server reports"
                Case Else
            End Select
            ' In Visual Basic, comparing a Nothing string with "" gives True, so a Category passed
            ' as Nothing also ends up as "Unknown".
            If Category = "" Then
                Category = "Unknown"
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "GetPreviousSettings_before"

    ''' <summary>
    ''' Reads the first row of the config table into the two ByRef arguments. If the table is empty,
    ''' the open fails or an exception occurs, the arguments keep the values the caller passed in.
    ''' </summary>
    Public Sub GetPreviousSettings_before(ByRef SmtpServerName As String, ByRef emailaddress As String)
        Dim adoConnection As Object = Nothing
        Dim rsConfig As Object = Nothing
        Dim strQuery As String = String.Empty
        Try
            ' The backend flag chooses both the helper set and the table: tblConfigSettings in the
            ' Access file, or a prefixed InfotblConfigSettings table in SQL Server.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' The ADODB objects are created by ProgID and held as Object, so column access
                ' such as rsConfig("Server Name").value is resolved late-bound at run time.
                adoConnection = CreateObject("ADODB.Connection")
                rsConfig = CreateObject("ADODB.Recordset")
                If OpenConnection(adoConnection, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAInfo.src", True)) Then
                    strQuery = "Select * from [tblConfigSettings]"
                    If (OpenRecordSet(rsConfig, strQuery, adoConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)) Then
                        ' Only the first row is read; Eof right after opening means the table has
                        ' no rows.
                        If Not rsConfig.Eof Then
                            SmtpServerName = rsConfig("Server Name").value
                            emailaddress = rsConfig("Email Address").value
                        End If
                    End If
                    ' The recordset is closed before the connection. These close calls sit outside
                    ' the inner If, so they also run when the recordset failed to open.
                    Call CloseRecordset(rsConfig, True)
                End If
                Call CloseConnection(adoConnection)
            Else
                If OpenDBConnectionEx(adoConnection, ADConnectionManager.GetSQLDBName()) = True Then
                    ' The table name is the configured prefix followed by "InfotblConfigSettings";
                    ' for example, prefix "Site1" gives "[Site1InfotblConfigSettings]".
                    strQuery = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "InfotblConfigSettings]"
                    If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(adoConnection, rsConfig, strQuery) Then
                        If Not rsConfig.Eof Then
                            SmtpServerName = rsConfig("Server Name").value
                            emailaddress = rsConfig("Email Address").value
                        End If
                    End If
                    CloseRecordsetEx(rsConfig)
                End If
                CloseDBConnectionEx(adoConnection)
            End If
        Catch Ex As Exception
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetPreviousSettings")
            ' Cleanup is repeated per backend because the Access and SQL helpers differ. If the
            ' failure came early, the objects may still be Nothing or unopened when these calls
            ' run.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call CloseRecordset(rsConfig, True)
                Call CloseConnection(adoConnection)
            Else
                Call CloseRecordsetEx(rsConfig)
                Call CloseDBConnectionEx(adoConnection)
            End If
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Reads the SMTP server and sender address from EmailSettings.xml under the "Settings" path,
    ''' running the store routine first when the file is missing. The ByRef arguments are only
    ''' assigned after deserialization succeeds, so on any failure they keep their incoming values
    ''' and the error is logged.
    ''' </summary>
    Public Sub GetPreviousSettings(ByRef SmtpServerName As String, ByRef emailaddress As String)
        Dim mySettings As New NTFSSecurityManagementSuiteCommon.EmailSettings
        Dim SelectSettings As XmlSerializer
        Dim filename As String
        Dim MyReader As StreamReader = Nothing

        filename = Path.Combine(NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("Settings", True), "EmailSettings.xml")

        Try
            ' If file doesn't exists, create it and store default settings.
            If Not File.Exists(filename) Then
                StoreConfigSettings(String.Empty, String.Empty)
            End If

            ' XmlSerializer maps the file's XML onto EmailSettings. A file whose root element does
            ' not match that type makes Deserialize throw, and the catch logs it.
            SelectSettings = New XmlSerializer(GetType(NTFSSecurityManagementSuiteCommon.EmailSettings))
            ' If the file is still absent after the create step, this constructor throws
            ' FileNotFoundException, which the catch logs.
            MyReader = New StreamReader(filename)
            mySettings = CType(SelectSettings.Deserialize(MyReader), NTFSSecurityManagementSuiteCommon.EmailSettings)

            'Common settings
            SmtpServerName = mySettings.SMTPServer
            emailaddress = mySettings.FromAddress
        Catch ex As Exception
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetPreviousSettings")
        Finally
            mySettings = Nothing
            ' The reader is closed in Finally so the file handle is released whether
            ' deserialization succeeded or threw. A handle left open could make a later write to
            ' the same file fail.
            If MyReader IsNot Nothing Then
                MyReader.Close()
            End If
        End Try
    End Sub

#Region "StoreConfigSettings_before"

    ''' <summary>
    ''' Replaces the contents of the config table with one row holding the server name and address,
    ''' which is the row GetPreviousSettings_before reads back. Old rows are removed before the new
    ''' one is inserted, so a failure between the two steps leaves the table without a row.
    ''' </summary>
    Public Sub StoreConfigSettings_before(ByVal SmtpServerName As String, ByVal emailaddress As String)
        Dim adoConnection As Object = Nothing
        Dim rsConfig As Object = Nothing
        Dim strQuery As String = String.Empty
        Dim strcommand As String = String.Empty
        Dim status As String = String.Empty
        Dim promptstatus As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                adoConnection = CreateObject("ADODB.Connection")
                rsConfig = CreateObject("ADODB.Recordset")
                If OpenConnection(adoConnection, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAinfo.src", True)) = True Then
                    ' The clearing call receives the database path rather than the open
                    ' connection. It runs before the insert so the reader, which takes only the
                    ' first row, finds the new one.
                    Call DeleteTableRows("tblConfigSettings", NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAinfo.src", True), "")
                    ' "where 1=2" is never true, so the recordset opens with the table's columns
                    ' but no rows, giving AddNew a target without loading existing data.
                    strQuery = "select * from [tblConfigSettings] where 1=2"
                    If OpenRecordSet(rsConfig, strQuery, adoConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then
                        rsConfig.AddNew()
                        ' A Nothing or empty server name is stored as "", so this column never
                        ' receives a null from this routine.
                        If String.IsNullOrEmpty(SmtpServerName) Then
                            rsConfig("Server Name") = ""
                        Else
                            rsConfig("Server Name") = SmtpServerName.ToString
                        End If
                        ' emailaddress has no such guard. Nothing makes ToString throw; the catch
                        ' logs it, and the table stays without the rows cleared above.
                        rsConfig("Email Address") = emailaddress.ToString
                        rsConfig.update()
                    End If
                    Call CloseRecordset(rsConfig, True)
                End If
                Call CloseConnection(adoConnection)
            Else
                If OpenDBConnectionEx(adoConnection, ADConnectionManager.GetSQLDBName()) = True Then
                    ' The bracketed name uses the same prefix as GetPreviousSettings_before, so
                    ' both routines address the same SQL table.
                    Call ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "InfotblConfigSettings]", ADConnectionManager.GetSQLDBName(), "")
                    ' As in the Access branch, the always-false filter opens an empty recordset
                    ' that serves only as the target for AddNew.
                    strQuery = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "InfotblConfigSettings] where 1=2"
                    If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(adoConnection, rsConfig, strQuery) Then
                        rsConfig.AddNew()
                        If String.IsNullOrEmpty(SmtpServerName) Then
                            rsConfig("Server Name") = ""
                        Else
                            rsConfig("Server Name") = SmtpServerName.ToString
                        End If
                        rsConfig("Email Address") = emailaddress.ToString
                        rsConfig.update()
                    End If
                    Call CloseRecordsetEx(rsConfig)
                End If
                Call CloseDBConnectionEx(adoConnection)
            End If
        Catch Ex As Exception
            ' Failures are logged under the name "StoreConfigSettings", not under this routine's
            ' own name.
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "StoreConfigSettings")
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call CloseRecordset(rsConfig, True)
                Call CloseConnection(adoConnection)
            Else
                Call CloseRecordsetEx(rsConfig)
                Call CloseDBConnectionEx(adoConnection)
            End If
        End Try
    End Sub
#End Region

End Module
End Namespace
