' Holds the manager's shared session state and exposes it through properties: domain, host,
' current tab, export settings, and the comparison and processing flags. Some of these properties
' forward to mGlob rather than to fields of this instance. Two private routines migrate scan
' settings in a Jet database over ADO. Each one opens a connection to the working path, reads a
' source table in one or more read-only passes, and inserts "Domains-Summary" rows into the
' destination table. Rows tied to a named task are copied only while tblScheduleMain still holds
' that task.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

<System.Runtime.InteropServices.ProgId("DataHandler_NET.DataHandler")> _
Partial Public Class DataHandler
    '***********************************************************************
    'STARTING POINT DECLARATIONS FOR NTFSMANAGER/MANAGERCON/MANAGERDOM
    '/**********************************************************************

    '/* General Declarations */
    Public GStrDomain As String
    Public GStrHost As String
    ''' <summary>
    ''' DisplayTab reads this value, which may take the form "Category-Subtab".
    ''' </summary>
    Public GStr_Tab As String
    Public GStr_FileName As String
    Public GFrm As Object
    '/* Variables for Export */
    Public Gstr_ExportFormat As String
    Public Gstr_ExportPath As String
    Public GStr_Interactive As String
    Public GGrid As Object
    '/* Comparison flag Declarations */
    Public IsComparison As Boolean
    'to handle process 
    Public Processing As Boolean
    'Variable for holding the Custom Domain Name   
    Public GstrCustomDomainName As String
    'VARIABLES TO HOLD INITIAL DETAILS
    Public Gstr_TableTaskName As String
    Public Gstr_TableTimeStamp As String
    Private mBlnStatus As Boolean
    Private mStrStatus As String

    Private Const MAX_COUNT As Short = 10
    Public Const MODULE_NAME As String = "NTFSMANAGER-Manager-DataHandler"
    ''' <summary>
    ''' This is the backing store for EnumMode, and any Int32 is accepted without checking.
    ''' </summary>
    Private mIntEnumMode As Integer
    Public Property EnumMode() As Int32
        Get
            EnumMode = mIntEnumMode
        End Get
        Set(ByVal Value As Int32)
            mIntEnumMode = Value
        End Set
    End Property

    ''' <summary>
    ''' This property wraps the public field GStrHost, so a write through either name is seen
    ''' through the other.
    ''' </summary>
    Public Property GStr_Host() As String
        Get
            GStr_Host = GStrHost
        End Get
        Set(ByVal Value As String)
            GStrHost = Value
        End Set
    End Property

    Public Property GStr_Domain() As String
        Get
            GStr_Domain = GStrDomain
        End Get
        Set(ByVal Value As String)
            GStrDomain = Value
        End Set
    End Property

    Public ReadOnly Property CompCategories() As String()
        Get
            ' Each read builds a new array, so changes a caller makes to the result do not carry
            ' over to later reads.
            CompCategories = VB6.CopyArray(New String() {"Users", "Policies", "Services", "SystemInfos", "Resources"})
        End Get
    End Property

    Public ReadOnly Property RegRootKeys() As String()
        Get
            RegRootKeys = VB6.CopyArray(New String() {"HKEY_LOCAL_MACHINE", "HKEY_USERS", "HKEY_CLASSES_ROOT", "HKEY_CURRENT_USER"})
        End Get
    End Property

    ''' <summary>
    ''' The value lives in mGlob and not in this instance, so it is shared with every other reader
    ''' of mGlob.GStr_AppPath.
    ''' </summary>
    Public Property GStr_Path() As String
        Get
            GStr_Path = mGlob.GStr_AppPath
        End Get
        Set(ByVal Value As String)
            mGlob.GStr_AppPath = Value
        End Set
    End Property

    Public Property GStr_Resource() As String
        Get
            GStr_Resource = mGlob.GStr_ResourceName
        End Get
        Set(ByVal Value As String)
            mGlob.GStr_ResourceName = Value
        End Set
    End Property


    Public ReadOnly Property DisplayTab() As Object
        Get
            On Error GoTo DisplayTab_Error
            'Added for getting systeminfo tabs like systeminfo,systeminfo(printers),systeminfo(services)
            '*Reason    :   For Multiple Settings of Same Node in Registry option in System Info
            If InStr(GStr_Tab, "-") > 0 Then
                Dim strTempTab1, strTempTab2 As String
                strTempTab1 = Mid(GStr_Tab, 1, (InStr(GStr_Tab, "-") - 1))
                strTempTab2 = Mid(GStr_Tab, (InStr(GStr_Tab, "-") + 1))
                If strTempTab1 = "SystemInfos" Then
                    DisplayTab = "System Info" & "-" & strTempTab2
                Else
                    DisplayTab = GStr_Tab
                End If
            Else
                DisplayTab = GStr_Tab
            End If
            'End of Modification
            Exit Property

' On any error the property logs and falls through to End Get, so the caller receives Nothing.
DisplayTab_Error:
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataHandler", "DisplayTab")
        End Get
    End Property
    ''' <summary>
    ''' The flag picks a one-element list: "Domains" when True, and "Shares and Resources"
    ''' otherwise.
    ''' </summary>
    Public ReadOnly Property ExportPlusCategories(ByVal blnForDomain As Boolean) As String()
        Get
            If blnForDomain Then
                ExportPlusCategories = VB6.CopyArray(New String() {"Domains"})
            Else
                ExportPlusCategories = VB6.CopyArray(New String() {"Shares and Resources"})
            End If
        End Get
    End Property

    ''' <summary>
    ''' The copy runs in three passes over the source table. The summary task with option 0 is
    ''' copied with no task name. The summary task with option 1 is copied according to the host
    ''' list and the schedule table. All other tasks are copied with their own option number, but
    ''' only while they are still scheduled.
    ''' </summary>
    Private Sub MoveDomainScanSettingsToNewTable(ByRef m_sWorkingPath As String, ByRef Sourcedatabase As String, ByRef sDestination As String)
        On Error GoTo MoveDomainScanSettingsToNewTable_Error
        Dim TaskRecordSet As Object
        Dim sInsertQuery, sConnection As String
        Dim ConnectRs As Object
        Dim bDomainExist, bSummaryHostExist As Boolean
        ' The column list is left open so that each pass closes it with either ")" or ",
        ' [TaskName])".
        sInsertQuery = "Insert into " & sDestination & "([Domain Name], [Scan Option], [Report Name]"
        'Open connection
        ConnectRs = CreateObject("ADODB.Connection")
        ConnectRs.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_sWorkingPath)
        ' If Open fails, the handler logs the error and resumes here with State still 0, so every
        ' pass is skipped.
        If ConnectRs.State Then
            TaskRecordSet = CreateObject("ADODB.Recordset")
            'adUseClient
            TaskRecordSet.CursorLocation = 3
            ' 0 and 1 are mGlob.CursorTypeEnum.adOpenForwardOnly and adLockReadOnly, so each pass reads its rows once,
            ' in order.
            TaskRecordSet.Open("Select [TaskName], [Domain Name], [Option Number] from " & Sourcedatabase & " Where [TaskName] = " & Quotes("summary") & " And [Option Number] = " & 0, ConnectRs, 0, 1)
            ' The State check keeps the loop from touching a recordset whose Open failed and was
            ' skipped by Resume Next.
            While TaskRecordSet.State <> 0 AndAlso Not TaskRecordSet.EOF
                sConnection = sInsertQuery & ") Values(" & Quotes(TaskRecordSet("Domain Name").Value) & ", " & CStr(0) & ", " & Quotes("Domains-Summary") & ")"
                ' The value 128 is ADO's adExecuteNoRecords, because the insert returns no rows.
                ConnectRs.Execute(sConnection, , 128)
                TaskRecordSet.MoveNext()
            End While
            TaskRecordSet.Close()
            ' This is evaluated once, before the option-1 pass, and every row in that pass shares
            ' the result.
            bDomainExist = HasData("Select [TaskName] from tblScheduleMain where [TaskName] = " & Quotes("summary") & " And [TaskType] = " & Quotes("Standard"), m_sWorkingPath)
            TaskRecordSet.Open("Select [TaskName], [Domain Name], [Option Number] from " & Sourcedatabase & " Where [TaskName] = " & Quotes("summary") & " And [Option Number] = " & 1, ConnectRs, 0, 1)
            While TaskRecordSet.State <> 0 AndAlso Not TaskRecordSet.EOF
                'Check TaskName Of Summary
                'If data exists in tblDomSummaryHostsList 
                'Then alone insert Existing domains in TaskRecordSet Based on the TaskName of summary
                bSummaryHostExist = HasData("Select [TaskName] from tblDomSummaryHostsList  where [TaskName] = " & Quotes("summary") & " and [Domain Name] = " & Quotes(TaskRecordSet("Domain Name").Value), m_sWorkingPath)
                ' The reset means a row that matches no branch leaves an empty statement, since
                ' Len(Nothing) is 0. This keeps the statement built for the previous row from
                ' running again.
                sConnection = Nothing
                ' A domain that has summary hosts gets a named row only when a Standard summary
                ' task exists. A domain without summary hosts always gets an unnamed row.
                If bSummaryHostExist Then
                    If bDomainExist = True Then
                        sConnection = sInsertQuery & ", [TaskName]) Values(" & Quotes(TaskRecordSet("Domain Name").Value) & ", " & CStr(1) & ", " & Quotes("Domains-Summary") & ", " & Quotes(TaskRecordSet("TaskName").Value) & ")"
                    End If
                Else
                    sConnection = sInsertQuery & ") Values(" & Quotes(TaskRecordSet("Domain Name").Value) & ", " & CStr(1) & ", " & Quotes("Domains-Summary") & ")"
                End If
                '       checking whether sconnection is nothing or not and execute the query
                '       based upon that condition
                If Len(sConnection) > 0 Then
                    ConnectRs.Execute(sConnection, , 128)
                End If
                TaskRecordSet.MoveNext()
            End While
            'Close the recordset
            TaskRecordSet.Close()
            TaskRecordSet.Open("Select [TaskName], [Domain Name], [Option Number] from " & Sourcedatabase & " Where [TaskName] <> " & Quotes("summary"), ConnectRs, 0, 1)
            While TaskRecordSet.State <> 0 AndAlso Not TaskRecordSet.EOF
                ' A task that no longer appears in tblScheduleMain is dropped from the copy.
                If HasData("Select [TaskName] from tblScheduleMain where [TaskName] = " & Quotes(TaskRecordSet("TaskName").Value), m_sWorkingPath) Then
                    sConnection = sInsertQuery & ", [TaskName]) Values(" & Quotes(TaskRecordSet("Domain Name").Value) & ", " & Quotes(TaskRecordSet("Option Number").Value) & ", " & Quotes("Domains-Summary") & ", " & Quotes(TaskRecordSet("TaskName").Value) & ")"
                    ConnectRs.Execute(sConnection, , 128)
                End If
                TaskRecordSet.MoveNext()
            End While
            ConnectRs.Close()
        End If
        'Set objects to nothing
        TaskRecordSet = Nothing
        ConnectRs = Nothing


        Exit Sub

' Resume Next logs each failing statement and carries on, so one bad insert does not stop the
' remaining rows.
MoveDomainScanSettingsToNewTable_Error:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Datahandler", "MoveDomainScanSettingsToNewTable")
        Resume Next
    End Sub
    ''' <summary>
    ''' The copy runs in two passes. Rows with a null task name are copied unconditionally. Rows
    ''' with a task name are read ordered by task and copied only when tblScheduleMain still lists
    ''' that task.
    ''' </summary>
    Private Sub MoveHostScanSettingsToNewTable(ByRef m_sWorkingPath As String, ByRef Sourcedatabase As String, ByRef sDestination As String)
        Dim TaskRecordSet As Object
        Dim sConnection, sInsertQuery As String
        Dim ConnectRs As Object

        'Open connection
        ConnectRs = CreateObject("ADODB.Connection")
        ' Open sits outside the Try block, so if it fails the exception leaves the method before
        ' the Finally block can run.
        ConnectRs.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_sWorkingPath)
        Try
        If ConnectRs.State Then
            TaskRecordSet = CreateObject("ADODB.Recordset")
            sInsertQuery = "Insert into " & sDestination & "([Domain Name], [Host Name], [Report Name]"
            TaskRecordSet.Open("Select [TaskName], [Domain Name], [Host Name] from " & Sourcedatabase & " where [TaskName] is null", ConnectRs, 0, 1)
            ' A recordset that did not open is skipped, and the second Open still runs on the same
            ' object.
            If TaskRecordSet.State Then
                While Not TaskRecordSet.EOF
                    sConnection = sInsertQuery & ") Values(" & Quotes(TaskRecordSet("Domain Name").Value) & ", " & Quotes(TaskRecordSet("Host Name").Value) & ", " & Quotes("Domains-Summary") & ")"
                    ConnectRs.Execute(sConnection, , 128)
                    TaskRecordSet.MoveNext()
                End While
                'Close the recordset
                TaskRecordSet.Close()
            End If
            TaskRecordSet.Open("Select [TaskName], [Domain Name], [Host Name] from " & Sourcedatabase & " where [TaskName] is not null order by [TaskName]", ConnectRs, 0, 1)
            If TaskRecordSet.State Then
                ' The column is appended once, before the loop, so every insert in this pass
                ' supplies a task name.
                sInsertQuery = sInsertQuery & ", [TaskName]"
                While Not TaskRecordSet.EOF
                    If HasData("Select [TaskName] from tblScheduleMain where [TaskName] = " & Quotes(TaskRecordSet("TaskName").Value), m_sWorkingPath) Then
                        sConnection = sInsertQuery & ") Values(" & Quotes(TaskRecordSet("Domain Name").Value) & ", " & Quotes(TaskRecordSet("Host Name").Value) & ", " & Quotes("Domains-Summary") & ", " & Quotes(TaskRecordSet("TaskName").Value) & ")"
                        ConnectRs.Execute(sConnection, , 128)
                    End If
                    TaskRecordSet.MoveNext()
                End While
                TaskRecordSet.Close()
            End If
            ConnectRs.Close()
        End If
        Finally
            ' This cleanup matters only when an exception escapes. On the normal path both objects
            ' are already closed, and their State of 0 skips the Close calls. The Nothing check
            ' covers the case where the connection never opened and no recordset was created.
            If TaskRecordSet IsNot Nothing AndAlso TaskRecordSet.State <> 0 Then TaskRecordSet.Close()
            If ConnectRs.State <> 0 Then ConnectRs.Close()
        End Try
        TaskRecordSet = Nothing
        ConnectRs = Nothing
    End Sub
End Class
