' Provides a lazily built resource manager, a shared settings instance and helpers that update and
' query report databases through the common suite helpers. The resource manager is created on
' first use and then cached, while the settings instance is created once and returned by every
' read. Both database routines open a connection and a recordset, work on the rows, and close
' whatever is still open when an exception occurs. The status routine first checks and empties an
' error table, then reads the report status row for a key.
Imports System.Data.OleDb
Imports System.Globalization

Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        ''' <summary>
        ''' Stays Nothing until ResourceManager is first read, then holds the one instance returned
        ''' on every later read.
        ''' </summary>
        Private resourceMan As Global.System.Resources.ResourceManager

        ''' <summary>
        ''' Remains Nothing unless Culture is assigned.
        ''' </summary>
        Private resourceCulture As Global.System.Globalization.CultureInfo

        '/// <summary>
        '/// Returns the cached ResourceManager instance used by this class.
        '/// </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    ' The base name must match the embedded resource name in the assembly that
                    ' contains this module, or lookups fail at run time.
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("NTFSChangeAuditorAnalyser.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '/// <summary>
        '/// Overrides the current thread's CurrentUICulture property for all
        '/// resource lookups using this strongly typed resource class.
        '/// </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
    End Module
End Namespace

Namespace My
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Built once when the class is first used, and wrapped by Synchronized so that access to
        ''' its properties is serialized across threads.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                ' Every call returns the same shared instance held by MySettings.
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

Namespace NTFSChangeAuditorAnalyser
    Module mGlob
#Region "Variables Decelaration "
        Public GStr_ResourceName As String
        Public GStr_AppPath As String
#End Region

        ''' <summary>
        ''' Wraps the text in double quotes, so a value with spaces reaches a command line as one
        ''' argument.
        ''' </summary>
        Public Function DoubleQuotes(ByVal strText As String) As String
            ' For example, C:\My Dir becomes "C:\My Dir" with the quote characters included.
            Return Chr(34) & strText & Chr(34)
        End Function

#Region "UpdateSharesWithDomainInfo"
        ''' <summary>
        ''' Writes domainname into the DomainName column of every share row for the server and
        ''' returns True. If any step throws, it logs the error, closes any open objects and returns
        ''' the Boolean default False.
        ''' </summary>
        Public Function UpdateSharesWithDomainInfo(ByVal servername As String, ByVal CollectionKey As String, ByVal dbname As String, ByVal domainname As String, ByVal strResName As String) As Boolean
            Dim connection As Object = Nothing
            Dim Recordset As Object = Nothing
            Try
                NTFSSecurityManagementSuiteCommon.mGlob.OpenDBConnectionEx(connection, dbname)
                ' The table name joins the prefix from GetSQLTablesName, strResName and
                ' "tblShares". Server names are stored with a leading double backslash, so
                ' servername FS01 is matched as \\FS01.
                Dim str As String = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & strResName & "tblShares] where [ServerName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & servername)
                NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(connection, Recordset, str)
                ' Each row is saved with its own Update call before the cursor moves on, so rows
                ' already changed stay changed if a later row fails.
                Do While Not Recordset.eof
                    Recordset("DomainName") = domainname
                    Recordset.Update()
                    Recordset.MoveNext()
                Loop
                NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordsetEx(Recordset)
                NTFSSecurityManagementSuiteCommon.mGlob.CloseDBConnectionEx(connection)
                ' This line is reached only after both close calls succeed.
                UpdateSharesWithDomainInfo = True
            Catch ex As Exception
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "Mglob", "UpdateSharesWithDomainInfo")
                If Not Recordset Is Nothing Then
                    ' A nonzero State means the object is still open, so only open objects are
                    ' closed.
                    If Recordset.State Then Recordset.Close()
                End If
                If Not connection Is Nothing Then
                    If connection.State Then connection.Close()
                End If
            End Try
        End Function
#End Region

#Region "Scheduler Functions"
        ''' <summary>
        ''' Returns "Done", "Canceled", "NotCollected", "Error" or an empty string, and sets
        ''' ReportGeneratedDate for the first three. A later status lookup overwrites the "Error"
        ''' set by the error-table check, unless the status row holds a value other than C or D.
        ''' </summary>
        Public Function GetReportStatusWithTableName(ByRef AStr_Key As String, ByVal StatusOf As String, ByVal Astr_DbName As String, ByVal ABShowMessage As Boolean, ByVal strErrorTableName As String, ByVal strStatusTableName As String, ByRef ReportGeneratedDate As String) As String
            Dim Cnt As Integer
            Dim temp As Short
            Dim DbConnection As Object = Nothing
            Dim Rs1 As Object = Nothing
            Dim msql As String = String.Empty
            temp = 0
            Dim frmme As frmErrormsg
            Dim strErrDescription As String = String.Empty
            GetReportStatusWithTableName = String.Empty
            Try
                Call NTFSSecurityManagementSuiteCommon.mGlob.OpenDBConnectionEx(DbConnection, Astr_DbName)
                If DbConnection.State Then
                    Dim tmpSql = ""
                    ' The query is built only for a SQL Server back end. For any other back end,
                    ' HasData receives an empty string.
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.SQLServer Then
                        tmpSql = "Select * from [" & strErrorTableName & "] order by src"
                    End If
                    If NTFSSecurityManagementSuiteCommon.mGlob.HasData(tmpSql, Astr_DbName) = True Then
                        If ABShowMessage Then
                            frmme = New frmErrormsg

                            With frmme
                                .mstr_DbName = Astr_DbName
                                .mstr_ErrorTableName = strErrorTableName
                                .ShowDialog()

                                ' The error table is emptied only after the dialog closes, so the
                                ' same errors are not shown again on the next call.
                                NTFSSecurityManagementSuiteCommon.mGlob.ZapSQLTable("[" & strErrorTableName & "]", Astr_DbName, "")
                                ' The loop spins until the connection reports State 1 before the
                                ' status query runs.
                                Do
                                Loop While DbConnection.State <> 1
                            End With
                        Else
                            ' When no message is wanted, the errors are discarded without being
                            ' shown.
                            NTFSSecurityManagementSuiteCommon.mGlob.ZapSQLTable("[" & strErrorTableName & "]", Astr_DbName, "")
                        End If
                        GetReportStatusWithTableName = "Error"
                    End If
                    ' With key K1 and an empty StatusOf, only Src is filtered. With StatusOf set
                    ' to Audit, " And ReportName=" followed by the quoted Audit is appended. Both
                    ' values are wrapped by Quotes.
                    Dim strStatusSql As String = "Select ReportStatus,ReportDate from [" & strStatusTableName & "]" & " Where Src=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(AStr_Key) & IIf(StatusOf = "", "", (" And ReportName=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(StatusOf)))
                    Call NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(DbConnection, Rs1, strStatusSql)
                    If Rs1.State Then
                        ' No matching row means nothing was collected for this key. Only the first
                        ' matching row is read.
                        If Rs1.EOF Then
                            GetReportStatusWithTableName = "NotCollected"
                            ReportGeneratedDate = "Not Collected"
                        Else
                            ' A status other than C or D leaves the result and the date as they
                            ' were before.
                            If Rs1("ReportStatus").Value = "C" Then
                                GetReportStatusWithTableName = "Canceled"
                                ReportGeneratedDate = Rs1("ReportDate").Value
                            ElseIf Rs1("ReportStatus").Value = "D" Then
                                GetReportStatusWithTableName = "Done"
                                ReportGeneratedDate = Rs1("ReportDate").Value
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetReportStatusWithTableName")
                ' A failure anywhere in the lookup reports "Error" in place of any partial result.
                GetReportStatusWithTableName = "Error"
            Finally
                ' The cursor is reset on every path, including after an exception.
                Cursor.Current = Cursors.Default
                If Not Rs1 Is Nothing Then
                    If Rs1.State Then Rs1.Close()
                End If
                If Not DbConnection Is Nothing Then
                    If DbConnection.State Then DbConnection.Close()
                End If
                DbConnection = Nothing
                Rs1 = Nothing
                frmme = Nothing
            End Try
            Return GetReportStatusWithTableName
        End Function
#End Region

    End Module
End Namespace
