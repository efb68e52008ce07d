' Creates per-report SQL Server tables and bulk-copies report rows into them from SQL queries,
' DataTables or DataGridViews. InitializeSQlConnection builds a connection string from the
' ADConnectionManager settings, opens the connection and then calls CreateSQLExportTables, so any
' export method that opens its own connection also makes sure its destination table exists before
' writing. Query-based exports pass each SELECT through UpdateSelectQueryWithCustomDetails, which
' puts Source Name and Task Run Time columns first. Grid exports write the same two values into
' the first two columns of a DataTable. Several paths cap rows against lngTotalUnits, and the
' destination table name is always the ReportID string itself.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Windows.Forms
''' <summary>
''' Holds the row-limit state shared by the export calls on one instance. Each export method either
''' opens its own connections through InitializeSQlConnection or receives them from the caller.
''' </summary>
Public Class SQLExportInfo

#Region "Private data"
    ''' <summary>
    ''' Passed to WriteToLog as the module label in every Catch block of this class, next to the
    ''' name of the method that failed.
    ''' </summary>
    Public Const MODULE_NAME As String = "SQLExportInfo"
    ''' <summary>
    ''' Takes the negation of GB_FullVersion when the instance is constructed. It is exposed only
    ''' through the IsEval property, and no export method in this class reads it.
    ''' </summary>
    Private _IsEval As Boolean = Not GB_FullVersion
    ''' <summary>
    ''' Starts as an empty DataTable and is only exposed through the ScheduleExportTable property.
    ''' </summary>
    Private _ScheduleExportTable As DataTable = New DataTable()
    Public strUnitDisplayName As String
    Public strTotalUnits As String
    ''' <summary>
    ''' Row cap for the capped export paths. A value of -1 skips the check entirely. Because a Long
    ''' field defaults to 0, the condition EvalCounter &gt;= 0 holds at once, so the capped query
    ''' paths import nothing until a caller sets this. Example: with a cap of 100 and EvalCounter at
    ''' 95, a 20-row result imports 5 rows.
    ''' </summary>
    Public lngTotalUnits As Long

    ''' <summary>
    ''' Running count of rows imported by the query-based paths, compared against lngTotalUnits.
    ''' Nothing in this class resets it, so the cap is spread across every export made through one
    ''' instance rather than applied per call.
    ''' </summary>
    Public EvalCounter As Integer = 0
#End Region

#Region "Public functions"
    Public Property IsEval() As Boolean
        Get
            Return _IsEval
        End Get
        Set(ByVal value As Boolean)
            _IsEval = value
        End Set
    End Property

    Public Property ScheduleExportTable() As DataTable
        Get
            Return _ScheduleExportTable
        End Get
        Set(ByVal value As DataTable)
            _ScheduleExportTable = value
        End Set
    End Property


    ''' <summary>
    ''' Accepts either a report code such as "Report222" or the full display name, and returns the
    ''' display name. That display name is the SQL table name CreateSQLExportTables uses, so both
    ''' spellings land in the same table. An unmatched ID returns String.Empty.
    ''' </summary>
    Public Function GetReportName(ByVal ReportID As String) As String
        Dim strReportName As String = String.Empty
        Try
            If ReportID = "Report222" OrElse ReportID = "List of permissions for specific users and groups on folders" Then
                strReportName = "List of permissions for specific users and groups on folders"
            ElseIf ReportID = "Report210" OrElse ReportID = "File and Folder Ownership" Then
                strReportName = "File and Folder Ownership"
            ElseIf ReportID = "Report211" OrElse ReportID = "List of permissions for folders" Then
                strReportName = "List of permissions for folders"
            ElseIf ReportID = "Report213" OrElse ReportID = "List of all permissions for folders (Inherited & Explicit)" Then
                strReportName = "List of all permissions for folders (Inherited & Explicit)"
            ElseIf ReportID = "Report223" OrElse ReportID = "List of permissions for specific users and groups on files" Then
                strReportName = "List of permissions for specific users and groups on files"
            ElseIf ReportID = "Report212" OrElse ReportID = "List of permissions for files" Then
                strReportName = "List of permissions for files"
            ElseIf ReportID = "Report214" OrElse ReportID = "List of effective permissions for users and groups on folders" Then
                strReportName = "List of effective permissions for users and groups on folders"
            ElseIf ReportID = "Report215" OrElse ReportID = "List of effective permissions for users and groups on files" Then
                strReportName = "List of effective permissions for users and groups on files"
            ElseIf ReportID = "Report224" OrElse ReportID = "List of effective permissions for specific users and groups on folders" Then
                strReportName = "List of effective permissions for specific users and groups on folders"
            ElseIf ReportID = "Report225" OrElse ReportID = "List of effective permissions for specific users and groups on files" Then
                strReportName = "List of effective permissions for specific users and groups on files"
            ElseIf ReportID = "Report226" OrElse ReportID = "Effective DAC permissions for specific users and groups on folders" Then
                strReportName = "Effective DAC permissions for specific users and groups on folders"
            ElseIf ReportID = "Report216" OrElse ReportID = "Effective DAC permissions for Accounts having permissions on specific folders" Then
                strReportName = "Effective DAC permissions for Accounts having permissions on specific folders"
            ElseIf ReportID = "Report217" OrElse ReportID = "List of Central Access Policies (CAP) and Central Access Rules on the Domain" Then
                strReportName = "List of Central Access Policies (CAP) and Central Access Rules on the Domain"
            ElseIf ReportID = "Report218" OrElse ReportID = "Folders affected/not affected by DAC Central Access Policies" OrElse
                        ReportID = "Folders affected_not affected by DAC Central Access Policies" Then
                strReportName = "Folders affected_not affected by DAC Central Access Policies"
            ElseIf ReportID = "Report231" OrElse ReportID = "List of all explicit permissions for folders" Then
                strReportName = "List of all explicit permissions for folders"
            ElseIf ReportID = "Report232" OrElse ReportID = "List of folders with broken inheritance and their permissions" Then
                strReportName = "List of folders with broken inheritance and their permissions"
            ElseIf ReportID = "Report233" OrElse ReportID = "List of permissions for orphaned accounts on folders" Then
                strReportName = "List of permissions for orphaned accounts on folders"
            ElseIf ReportID = "Report234" OrElse ReportID = "List of permissions for disabled user accounts on folders" Then
                strReportName = "List of permissions for disabled user accounts on folders"
            ElseIf ReportID = "Report235" OrElse ReportID = "List of permissions for accounts having destructive access on folders" Then
                strReportName = "List of permissions for accounts having destructive access on folders"
            ElseIf ReportID = "Report236" OrElse ReportID = "List of folders that have Deny permissions set (both Explicit and Inherited)" Then
                strReportName = "List of folders that have Deny permissions set (both Explicit and Inherited)"
            ElseIf ReportID = "Report237" OrElse ReportID = "List of user accounts that have indirect access to folders due to nested group membership" Then
                strReportName = "List of user accounts that have indirect access to folders due to nested group membership"
            ElseIf ReportID = "Report238" OrElse ReportID = "List of Effective access for specific users and groups on folders" Then
                strReportName = "List of Effective access for specific users and groups on folders"
            ElseIf ReportID = "Report239" OrElse ReportID = "List of folders that have permissions for 'Everyone' group" Then
                strReportName = "List of folders that have permissions for 'Everyone' group"

            ElseIf ReportID = "Report240" OrElse
                 ReportID = "List of folders that have different permissions from parent folder" Then
                strReportName = "List of folders that have different permissions from parent folder"
            End If
        Catch ex As Exception
            ' The comparisons cannot realistically throw. The Catch only logs, and the method
            ' still returns whatever name was set before the failure.
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "GetReportName")
        End Try
        Return strReportName
    End Function

    ''' <summary>
    ''' Counts sys.objects rows whose name equals the unbracketed table name, using a parameter. Any
    ''' object type and any schema with that name counts as existing. If the query fails, the error
    ''' is logged and False is returned, which makes callers go on to attempt CREATE TABLE.
    ''' </summary>
    Private Function TableExists(ByRef objConnection As SqlConnection, ByRef strObjectName As String) As Boolean
        Dim blnExists As Boolean = False
        Try
            Dim strsql As String
            Dim iRowcount As Integer
            strsql = "Select count(*) as FldCount from sys.objects where name = @name"
            Dim objCmd As New SqlClient.SqlCommand(strsql, objConnection)
            objCmd.Parameters.AddWithValue("@name", strObjectName)
            iRowcount = Convert.ToInt32(objCmd.ExecuteScalar())
            If iRowcount = 0 Then
                blnExists = False
                ' Leaves the Try with blnExists still False and goes straight to the Return. A
                ' negative count cannot occur, so the ElseIf covers every remaining result.
                Exit Try
            ElseIf iRowcount > 0 Then
                blnExists = True
            End If

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "TableExistsScheduleSQL")
        End Try
        Return blnExists
    End Function

    ''' <summary>
    ''' Probes for a column by selecting it through the helper connection and recordset functions. A
    ''' successful open means the column exists. Both names are spliced into the SQL exactly as
    ''' given, so callers pass them already bracketed, for example "[Full Path]".
    ''' </summary>
    Private Function FieldExists(ByVal dbConnStr As String, ByRef strTableName As String, ByRef strFieldName As String) As Boolean
        On Error GoTo errHandler
        Dim rs As Object = Nothing
        Dim cn As Object = Nothing
        Dim blnFieldExists As Boolean = True
        Dim strSQLStr As String
        If OpenDBConnectionEx(cn, dbConnStr) = True Then
            ' Example: table "[List of permissions for files]" and field "[Full Path]" give
            ' "Select [Full Path] from [List of permissions for files]".
            strSQLStr = "Select " & strFieldName & " from " & strTableName
            If OpenRecordsetEx(cn, rs, strSQLStr) = True Then
                blnFieldExists = True
            Else
                blnFieldExists = False
            End If
        Else
            blnFieldExists = False
        End If
        ' Normal-path cleanup. The Return below keeps execution from falling into errHandler.
        CloseRecordsetEx(rs)
        CloseDBConnectionEx(cn)
        cn = Nothing
        rs = Nothing
        Return blnFieldExists
' Reached only through On Error. blnFieldExists still holds True here, so only the one error
' number tested below turns the result to False. Any other error reports the column as present,
' and the caller then skips its ALTER TABLE.
errHandler:
        If Err().Number = &H80040E10 Then
            blnFieldExists = False
        End If

        ' rs and cn are typed Object, so State and Close are late-bound calls. A State of 0 is
        ' treated as already closed.
        If Not rs Is Nothing Then
            If rs.State <> 0 Then rs.Close()
            rs = Nothing
        End If
        If Not cn Is Nothing Then
            If cn.State <> 0 Then cn.Close()
            cn = Nothing
        End If
        Return blnFieldExists
    End Function
    ''' <summary>
    ''' Makes sure the destination table for one report exists, matching ReportID against a fixed
    ''' list of share reports and permission reports. Most permission reports create the table when
    ''' TableExists is False, and otherwise widen or add columns so an existing table fits current
    ''' rows. DBConnection must be an open SqlConnection, because it is cast for TableExists and
    ''' handed to every SqlCommand.
    ''' </summary>
    Public Sub CreateSQLExportTables(ByRef ReportID As String, ByRef DBConnection As Object, Optional ByRef GrdData As DataGridView = Nothing)
        Dim objcmd As SqlClient.SqlCommand = Nothing
        Try
            Dim strQuery As String = String.Empty
            Dim blnIsDataBaseExists As Boolean
            Dim SQLTableName As String = String.Empty
            ' SQLTableName starts from NTFS_AUDITOR and gets "-" plus the machine name unless the
            ' SingleDB database mode is selected. Its only use below is as the first argument of
            ' the FieldExists checks.
            SQLTableName = NTFS_AUDITOR
            Try
                If ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.SingleDB Then
                    blnIsDataBaseExists = True
                Else
                    blnIsDataBaseExists = False
                End If
                If blnIsDataBaseExists = True Then
                    SQLTableName = SQLTableName
                Else
                    SQLTableName = SQLTableName + "-" + My.Computer.Name
                End If
                ' The share reports use fixed table names rather than GetReportName. They are
                ' created once and never altered afterwards.
                If ReportID = "Domains - Shares" Then
                    If TableExists(CType(DBConnection, SqlConnection), "Domains - Shares") = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [Domains - Shares] ([Source Name] nvarchar(255), [Task Run Time] nvarchar(35), [Host Name] nvarchar(255), [Share Name] nvarchar(255), Path nvarchar(max), [User Name] nvarchar(255), [Security] nvarchar(255), [maximum uses] nvarchar(15), Comment nvarchar(max))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                End If

                If ReportID = "Shares and Resources-Shares" OrElse ReportID = "Shares and Resources-Shares" Then
                    If TableExists(CType(DBConnection, SqlConnection), "Shares and Resources-Shares") = False Then
                        If ReportID = "Shares and Resources-Shares" Then
                            ReportID = "Shares and Resources-Shares"
                        End If
                        objcmd = New SqlClient.SqlCommand("Create table [Shares and Resources-Shares] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Share Name] nvarchar(255),Path nvarchar(max),[User Name] nvarchar(255),[Security] nvarchar(255),[maximum uses] nvarchar(15),Comment nvarchar(max))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                End If
                If ReportID = "Shares and Resources - Folders" Then
                    If TableExists(CType(DBConnection, SqlConnection), "Shares and Resources - Folders") = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [Shares and Resources - Folders] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Share Name] nvarchar(255),[Folder Path] nvarchar(255),[Sub-Folders] nvarchar(255),[Owner] nvarchar(255),[User Name] nvarchar(255),[Security] nvarchar(255),[Inherited]nvarchar(15),[Apply To] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                End If
                If ReportID = "Shares and Resources - Files" Then
                    If TableExists(CType(DBConnection, SqlConnection), "Shares and Resources - Files") = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [Shares and Resources - Files] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Share Name] nvarchar(255),[Folder/File Path] nvarchar(255),[Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(255),[Owner] nvarchar(255),[User Name] nvarchar(255),[Security] nvarchar(255),[Inherited] nvarchar(15),[Apply To] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                End If
                If ReportID = "List of Shares" Then
                    If TableExists(CType(DBConnection, SqlConnection), "List of Shares") = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [List of Shares] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Domain/Server] nvarchar(255),[Share Name] nvarchar(255),Path nvarchar(max),[maximum uses] nvarchar(15),Comment nvarchar(max))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                End If
                If ReportID = "List of Shares with permissions" Then
                    If TableExists(CType(DBConnection, SqlConnection), "List of Shares with permissions") = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [List of Shares with permissions] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Domain/Server] nvarchar(255),[Share Name] nvarchar(255),[User Name] nvarchar(255),[Access Type] nvarchar(255),[Security] nvarchar(255),Path nvarchar(max),[maximum uses] nvarchar(15),[Comment] nvarchar(max))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                End If

                ' Comparison Report generate from Share permisions grid

                If ReportID = "Compare Report" Then
                    ' The Compare Report table takes its columns from GrdData. If GrdData is
                    ' Nothing, the For Each throws a NullReferenceException, which the Catch below
                    ' logs, and no table is created.
                    If TableExists(CType(DBConnection, SqlConnection), ReportID) = False Then
                        strQuery = "Create table [" & ReportID & " ] " & "([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),"
                        Dim c As DataGridViewColumn
                        ' Column names come from each grid column's Name, not its HeaderText.
                        ' Every grid column is typed nvarchar(max).
                        For Each c In GrdData.Columns
                            strQuery = strQuery & "[" & c.Name & "] nvarchar(max)" & ","
                        Next

                        ' Strips the comma left after the last column. Example: grid columns A and
                        ' B give "... [Task Run Time] nvarchar(35),[A] nvarchar(max),[B]
                        ' nvarchar(max))". With no grid columns, the comma after Task Run Time is
                        ' the one removed.
                        strQuery = strQuery.TrimEnd(","c) & ")"
                        objcmd = New SqlClient.SqlCommand(strQuery, DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                End If
                ' Both the code and the display name reach this block, and GetReportName turns
                ' either into the same table name. When the table already exists, Folder Path and
                ' Security are altered to nvarchar(max) on every call. Repeating that ALTER on a
                ' column that is already nvarchar(max) leaves it as it is.
                If ReportID = "Report222" OrElse ReportID = "List of permissions for specific users and groups on folders" Then
                    'check for the table ..if it exists the proceed

                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[User Name] nvarchar(255),[Full Path] nvarchar(max),[Folder Path] nvarchar(max),[Sub-Folders] nvarchar(255),[Owner] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[Access Type] nvarchar(255),[Inherited] nvarchar(255),[Security] nvarchar(max),[Apply To] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    Else
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Folder Path] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Security] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                End If
                ' Same create-or-widen pattern as Report222, with Full Path ahead of User Name in
                ' the column order. That order matters to bulk copies that map columns by ordinal.
                If ReportID = "Report211" OrElse ReportID = "List of permissions for folders" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Full Path] nvarchar(max),[Folder Path] nvarchar(max),[Sub-Folders] nvarchar(255),[Owner] nvarchar(255),[User Name] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[Access Type] nvarchar(255),[Inherited] nvarchar(255),[Security] nvarchar(max),[Apply To] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    Else
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Folder Path] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Security] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If

                End If
                ' This ownership table has no permission columns. Only Folder/File Path is widened
                ' when the table already exists.
                If ReportID = "Report210" OrElse ReportID = "File and Folder Ownership" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Full Path] nvarchar(max),[Folder/File Path] nvarchar(max),[Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(255),[Owner] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    Else
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Folder/File Path] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()

                    End If

                End If
                ' Report213 keeps Security at nvarchar(255) and Inherited at nvarchar(15), unlike
                ' the other folder permission tables.
                If ReportID = "Report213" OrElse ReportID = "List of all permissions for folders (Inherited & Explicit)" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Full Path] nvarchar(max),[Folder Path] nvarchar(max),[Sub-Folders] nvarchar(255),[Owner] nvarchar(255),[User Name] nvarchar(255),[Security] nvarchar(255),[Inherited] nvarchar(15),[Apply To] nvarchar(255),[Type(Inherited & Explicit)] nvarchar(max), [Account Type] nvarchar(255), [Access Type] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    Else
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Folder Path] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()

                        ' The existence check runs on the server through INFORMATION_SCHEMA.
                        ' Account Type and Access Type are added together, and only when Account
                        ' Type is missing, so a table that has Account Type but lacks Access Type
                        ' is left unchanged.
                        strQuery = "IF NOT EXISTS(SELECT column_name FROM INFORMATION_SCHEMA.columns" & " WHERE (table_name =" & Quotes(GetReportName(ReportID)) & " " & "and column_name = 'Account Type')) Alter table [" & GetReportName(ReportID) & "] " &
                                    " add [Account Type] nvarchar(255), [Access Type] nvarchar(255)"
                        objcmd = New SqlClient.SqlCommand(strQuery, DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If

                End If
                ' File-level counterpart of Report222. It uses the Folder/File Path, Name and Type
                ' columns and widens Folder/File Path and Security when the table exists.
                If ReportID = "Report223" OrElse ReportID = "List of permissions for specific users and groups on files" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[User Name] nvarchar(255),[Full Path] nvarchar(max),[Folder/File Path] nvarchar(max),[Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(255),[Owner] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[Access Type] nvarchar(255),[Inherited] nvarchar(255),[Security] nvarchar(max),[Apply To] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    Else
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Folder/File Path] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Security] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If

                End If
                ' Same column set as Report223 except that Full Path comes before User Name.
                If ReportID = "Report212" OrElse ReportID = "List of permissions for files" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this Report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Full Path] nvarchar(max),[Folder/File Path] nvarchar(max),[Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(255),[Owner] nvarchar(255),[User Name] nvarchar(255),[SID] nvarchar(255),[Account Type] nvarchar(255),[Member of] nvarchar(max),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[Access Type] nvarchar(255),[Inherited] nvarchar(255),[Security] nvarchar(max),[Apply To] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    Else
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Folder/File Path] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Security] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()

                    End If

                End If
                ' The effective-permission tables use User/Group Name and Effective Permissions in
                ' place of the Security and Access Type columns.
                If ReportID = "Report214" OrElse ReportID = "List of effective permissions for users and groups on folders" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Full Path] nvarchar(max),[Folder Path] nvarchar(max),[Sub-Folders] nvarchar(255),[Owner] nvarchar(255),[User/Group Name] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[Type (Inherited & Explicit)] nvarchar(max),[Effective Permissions] nvarchar(max), [Account Type] nvarchar(255) )", DBConnection)
                        objcmd.ExecuteNonQuery()
                    Else
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Folder Path] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()

                        ' Adds only Account Type, and only when INFORMATION_SCHEMA shows the
                        ' column missing, so a table created before the column was part of the
                        ' CREATE statement gains it.
                        strQuery = "IF NOT EXISTS(SELECT column_name FROM INFORMATION_SCHEMA.columns" & " WHERE (table_name =" & Quotes(GetReportName(ReportID)) & " " & "and column_name = 'Account Type')) Alter table [" & GetReportName(ReportID) & "] " &
                                    " add [Account Type] nvarchar(255)"
                        objcmd = New SqlClient.SqlCommand(strQuery, DBConnection)
                        objcmd.ExecuteNonQuery()

                    End If

                End If
                ' File-level variant of Report214. It widens Folder/File Path rather than Folder
                ' Path.
                If ReportID = "Report215" OrElse ReportID = "List of effective permissions for users and groups on files" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Full Path] nvarchar(max),[Folder/File Path] nvarchar(max),[Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(255),[Owner] nvarchar(255),[User/Group Name] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[Type (Inherited & Explicit)] nvarchar(max),[Effective Permissions] nvarchar(max), [Account Type] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    Else
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Folder/File Path] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()

                        strQuery = "IF NOT EXISTS(SELECT column_name FROM INFORMATION_SCHEMA.columns" & " WHERE (table_name =" & Quotes(GetReportName(ReportID)) & " " & "and column_name = 'Account Type')) Alter table [" & GetReportName(ReportID) & "] " &
                                    " add [Account Type] nvarchar(255)"
                        objcmd = New SqlClient.SqlCommand(strQuery, DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If

                End If
                ' Same layout as Report214, kept in its own table named by GetReportName.
                If ReportID = "Report224" OrElse ReportID = "List of effective permissions for specific users and groups on folders" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Full Path] nvarchar(max),[Folder Path] nvarchar(max),[Sub-Folders] nvarchar(255),[Owner] nvarchar(255),[User/Group Name]nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[Type (Inherited & Explicit)] nvarchar(max),[Effective Permissions] nvarchar(max), [Account Type] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    Else
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Folder Path] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()

                        strQuery = "IF NOT EXISTS(SELECT column_name FROM INFORMATION_SCHEMA.columns" & " WHERE (table_name =" & Quotes(GetReportName(ReportID)) & " " & "and column_name = 'Account Type')) Alter table [" & GetReportName(ReportID) & "] " &
                                   " add [Account Type] nvarchar(255)"
                        objcmd = New SqlClient.SqlCommand(strQuery, DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If

                End If
                ' Same layout as Report215, kept in its own table.
                If ReportID = "Report225" OrElse ReportID = "List of effective permissions for specific users and groups on files" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Full Path] nvarchar(max),[Folder/File Path] nvarchar(max),[Folder/File Name] nvarchar(255),[Folder/File Type] nvarchar(255),[Owner] nvarchar(255),[User/Group Name] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max),[Sub-Group Members] nvarchar(max),[Type (Inherited & Explicit)] nvarchar(max),[Effective Permissions] nvarchar(max), [Account Type] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    Else
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Folder/File Path] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()

                        strQuery = "IF NOT EXISTS(SELECT column_name FROM INFORMATION_SCHEMA.columns" & " WHERE (table_name =" & Quotes(GetReportName(ReportID)) & " " & "and column_name = 'Account Type')) Alter table [" & GetReportName(ReportID) & "] " &
                                    " add [Account Type] nvarchar(255)"
                        objcmd = New SqlClient.SqlCommand(strQuery, DBConnection)
                        objcmd.ExecuteNonQuery()

                    End If

                End If
                If ReportID = "Report226" OrElse ReportID = "Effective DAC permissions for specific users and groups on folders" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        ' The DAC tables are created with Folder Path as nvarchar(255). A newly
                        ' created table therefore keeps that width until a later call takes the
                        ' Else branch and widens the column to nvarchar(max).
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Folder Path] nvarchar(255),[Sub-Folders] nvarchar(255),[Owner] nvarchar(255),[Applied Policy] nvarchar(255),[User Name] nvarchar(255),[Account Type] nvarchar(255),[Access Limited by] nvarchar(255),[Security] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    Else
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Folder Path] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()

                        strQuery = "IF NOT EXISTS(SELECT column_name FROM INFORMATION_SCHEMA.columns" & " WHERE (table_name =" & Quotes(GetReportName(ReportID)) & " " & "and column_name = 'Account Type')) Alter table [" & GetReportName(ReportID) & "] " &
                                         " add [Account Type] nvarchar(255)"
                        objcmd = New SqlClient.SqlCommand(strQuery, DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If

                End If
                ' Same layout and the same widen-on-later-call behaviour as Report226, in a
                ' separate table.
                If ReportID = "Report216" OrElse ReportID = "Effective DAC permissions for Accounts having permissions on specific folders" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Folder Path] nvarchar(255),[Sub-Folders] nvarchar(255),[Owner] nvarchar(255),[Applied Policy] nvarchar(255),[User Name] nvarchar(255),[Account Type] nvarchar(255),[Access Limited by] nvarchar(255),[Security] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    Else
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Folder Path] nvarchar(max)", DBConnection)
                        objcmd.ExecuteNonQuery()

                        strQuery = "IF NOT EXISTS(SELECT column_name FROM INFORMATION_SCHEMA.columns" & " WHERE (table_name =" & Quotes(GetReportName(ReportID)) & " " & "and column_name = 'Account Type')) Alter table [" & GetReportName(ReportID) & "] " &
                                           " add [Account Type] nvarchar(255)"
                        objcmd = New SqlClient.SqlCommand(strQuery, DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If

                End If
                If ReportID = "Report217" OrElse ReportID = "List of Central Access Policies (CAP) and Central Access Rules on the Domain" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Domain Name] nvarchar(255),[Policy Name] nvarchar(255),[Rule Name] nvarchar(255),[Rule Condition] nvarchar(max),[User Name] nvarchar(255),[Access Type] nvarchar(255),[Security] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    Else
                        ' Sets Domain Name to nvarchar(255), the same width the CREATE uses, so an
                        ' existing table is brought back to that width on every call.
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Domain Name] nvarchar(255)", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If

                End If

                ' All three accepted spellings map to the underscore table name through
                ' GetReportName.
                If ReportID = "Report218" OrElse ReportID = "Folders affected/not affected by DAC Central Access Policies" OrElse ReportID = "Folders affected_not affected by DAC Central Access Policies" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255),[Task Run Time] nvarchar(35),[Folder Path] nvarchar(255), [Sub-Folders] nvarchar(255), [Owner] nvarchar(255), [Applied Policy] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    Else
                        ' Sets Folder Path to nvarchar(255). If stored values are longer, SQL
                        ' Server rejects the ALTER, and the error goes to the Catch below.
                        objcmd = New SqlClient.SqlCommand("Alter table [" & GetReportName(ReportID) & "] " & " ALTER COLUMN [Folder Path] nvarchar(255)", DBConnection)
                        objcmd.ExecuteNonQuery()

                    End If

                End If
                ' Report231 through Report239 share one pattern: create the table if it is
                ' missing, then probe [Full Path] with FieldExists and add it as nvarchar(255)
                ' when the probe reports it absent. The probe runs even right after the CREATE,
                ' which already includes that column.
                If ReportID = "List of all explicit permissions for folders" OrElse ReportID = "Report231" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255), [Task Run Time] nvarchar(35),[Full Path] nvarchar(255), [Folder Path] nvarchar(255), [Sub-Folders] nvarchar(255), [Object Type] nvarchar(255), [Owner] nvarchar(255) , [User Name] nvarchar(255), [Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max), [Access Type] nvarchar(255),[Inherited] nvarchar(255),[Security] nvarchar(max),[Apply To] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                    ' The bracketed table name passed here is the literal display name, the same
                    ' string GetReportName returns for Report231.
                    If FieldExists(SQLTableName, "[List of all explicit permissions for folders]", "[Full Path]") = False Then
                        objcmd = New SqlClient.SqlCommand("alter Table " & "[" & GetReportName(ReportID) & "]" & " add [Full Path] nvarchar(255) ", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                End If
                ' Same column set as Report231, stored under the broken-inheritance report name.
                If ReportID = "List of folders with broken inheritance and their permissions" OrElse ReportID = "Report232" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255), [Task Run Time] nvarchar(35),[Full Path] nvarchar(255), [Folder Path] nvarchar(255), [Sub-Folders] nvarchar(255), [Object Type] nvarchar(255), [Owner] nvarchar(255) , [User Name] nvarchar(255), [Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max), [Access Type] nvarchar(255),[Inherited] nvarchar(255),[Security] nvarchar(max),[Apply To] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                    If FieldExists(SQLTableName, "[List of folders with broken inheritance and their permissions]", "[Full Path]") = False Then
                        objcmd = New SqlClient.SqlCommand("alter Table " & "[" & GetReportName(ReportID) & "]" & " add [Full Path] nvarchar(255) ", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If

                End If
                ' The orphaned-account table has no Account Type or group-member columns.
                If ReportID = "List of permissions for orphaned accounts on folders" OrElse ReportID = "Report233" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255), [Task Run Time] nvarchar(35),[Full Path] nvarchar(255), [Folder Path] nvarchar(255), [Sub-Folders] nvarchar(255), [Object Type] nvarchar(255), [Owner] nvarchar(255) , [User Name] nvarchar(255), [Access Type] nvarchar(255),[Inherited] nvarchar(255),[Security] nvarchar(max),[Apply To] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                    If FieldExists(SQLTableName, "[List of permissions for orphaned accounts on folders]", "[Full Path]") = False Then
                        objcmd = New SqlClient.SqlCommand("alter Table " & "[" & GetReportName(ReportID) & "]" & " add [Full Path] nvarchar(255) ", DBConnection)
                        objcmd.ExecuteNonQuery()

                    End If

                End If
                ' Includes Account Type but no group-member columns.
                If ReportID = "List of permissions for disabled user accounts on folders" OrElse ReportID = "Report234" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255), [Task Run Time] nvarchar(35),[Full Path] nvarchar(255), [Folder Path] nvarchar(255), [Sub-Folders] nvarchar(255), [Object Type] nvarchar(255), [Owner] nvarchar(255) , [User Name] nvarchar(255), [Account Type] nvarchar(255),[Access Type] nvarchar(255),[Inherited] nvarchar(255),[Security] nvarchar(max),[Apply To] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                    If FieldExists(SQLTableName, "[List of permissions for disabled user accounts on folders]", "[Full Path]") = False Then
                        objcmd = New SqlClient.SqlCommand("alter Table " & "[" & GetReportName(ReportID) & "]" & " add [Full Path] nvarchar(255) ", DBConnection)
                        objcmd.ExecuteNonQuery()

                    End If

                End If
                ' Same column set as Report231, under the destructive-access report name.
                If ReportID = "List of permissions for accounts having destructive access on folders" OrElse ReportID = "Report235" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255), [Task Run Time] nvarchar(35),[Full Path] nvarchar(255), [Folder Path] nvarchar(255), [Sub-Folders] nvarchar(255), [Object Type] nvarchar(255), [Owner] nvarchar(255) , [User Name] nvarchar(255), [Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max), [Access Type] nvarchar(255),[Inherited] nvarchar(255),[Security] nvarchar(max),[Apply To] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                    If FieldExists(SQLTableName, "[List of permissions for accounts having destructive access on folders]", "[Full Path]") = False Then
                        objcmd = New SqlClient.SqlCommand("alter Table " & "[" & GetReportName(ReportID) & "]" & " add [Full Path] nvarchar(255) ", DBConnection)
                        objcmd.ExecuteNonQuery()

                    End If

                End If
                ' Same column set as Report231, under the Deny-permissions report name.
                If ReportID = "List of folders that have Deny permissions set (both Explicit and Inherited)" OrElse ReportID = "Report236" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255), [Task Run Time] nvarchar(35),[Full Path] nvarchar(255), [Folder Path] nvarchar(255), [Sub-Folders] nvarchar(255), [Object Type] nvarchar(255), [Owner] nvarchar(255) , [User Name] nvarchar(255), [Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max), [Access Type] nvarchar(255),[Inherited] nvarchar(255),[Security] nvarchar(max),[Apply To] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                    If FieldExists(SQLTableName, "[List of folders that have Deny permissions set (both Explicit and Inherited)]", "[Full Path]") = False Then
                        objcmd = New SqlClient.SqlCommand("alter Table " & "[" & GetReportName(ReportID) & "]" & " add [Full Path] nvarchar(255) ", DBConnection)
                        objcmd.ExecuteNonQuery()

                    End If

                End If
                ' Adds an Inherited From column at the end. Inherited comes after Security in this
                ' table, which changes the ordinal layout.
                If ReportID = "List of user accounts that have indirect access to folders due to nested group membership" OrElse ReportID = "Report237" Then

                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255), [Task Run Time] nvarchar(35),[Full Path] nvarchar(255), [Folder Path] nvarchar(255), [Sub-Folders] nvarchar(255), [Object Type] nvarchar(255), [Owner] nvarchar(255) , [User Name] nvarchar(255), [Account Type] nvarchar(255), [Access Type] nvarchar(255),[Security] nvarchar(max),[Inherited] nvarchar(255) , [Apply To] nvarchar(255), [Inherited From] nvarchar(max))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                    If FieldExists(SQLTableName, "[List of user accounts that have indirect access to folders due to nested group membership]", "[Full Path]") = False Then
                        objcmd = New SqlClient.SqlCommand("alter Table " & "[" & GetReportName(ReportID) & "]" & " add [Full Path] nvarchar(255) ", DBConnection)
                        objcmd.ExecuteNonQuery()

                    End If

                End If

                ' Uses User/Group Name, Type (Inherited & Explicit) and Effective Permissions, and
                ' has no Access Type, Inherited or Apply To columns.
                If ReportID = "List of Effective access for specific users and groups on folders" OrElse ReportID = "Report238" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255), [Task Run Time] nvarchar(35),[Full Path] nvarchar(255), [Folder Path] nvarchar(255), [Sub-Folders] nvarchar(255), [Object Type] nvarchar(255), [Owner] nvarchar(255) , [User/Group Name] nvarchar(255), [Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max), [Type (Inherited & Explicit)] nvarchar(max), [Effective Permissions] nvarchar(max))", DBConnection)
                        objcmd.ExecuteNonQuery()

                    End If
                    If FieldExists(SQLTableName, "[List of Effective access for specific users and groups on folders]", "[Full Path]") = False Then
                        objcmd = New SqlClient.SqlCommand("alter Table " & "[" & GetReportName(ReportID) & "]" & " add [Full Path] nvarchar(255) ", DBConnection)
                        objcmd.ExecuteNonQuery()

                    End If

                End If
                If ReportID = "List of folders that have permissions for 'Everyone' group" OrElse ReportID = "Report239" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report210 then get the report name from getreportname function
                    'and create separate table for this report.
                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255), [Task Run Time] nvarchar(35),[Full Path] nvarchar(255), [Folder Path] nvarchar(255), [Sub-Folders] nvarchar(255), [Object Type] nvarchar(255), [Owner] nvarchar(255) , [User Name] nvarchar(255), [Account Type] nvarchar(255), [Access Type] nvarchar(255),[Inherited] nvarchar(255),[Security] nvarchar(max),[Apply To] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()
                    End If
                    ' The literal includes the single quotes around Everyone inside the brackets,
                    ' matching the string GetReportName returns.
                    If FieldExists(SQLTableName, "[List of folders that have permissions for 'Everyone' group]", "[Full Path]") = False Then
                        objcmd = New SqlClient.SqlCommand("alter Table " & "[" & GetReportName(ReportID) & "]" & " add [Full Path] nvarchar(255) ", DBConnection)
                        objcmd.ExecuteNonQuery()

                    End If

                End If
                ' Report240 only creates the table. It has no FieldExists probe and no ALTER
                ' branch.
                If ReportID = "List of folders that have different permissions from parent folder" OrElse ReportID = "Report240" Then
                    'check for the table ..if it exists the proceed
                    ' If reportid is report240 then get the report name from getreportname function
                    'and create separate table for this report.

                    If TableExists(CType(DBConnection, SqlConnection), GetReportName(ReportID)) = False Then
                        objcmd = New SqlClient.SqlCommand("Create table [" & GetReportName(ReportID) & "] ([Source Name] nvarchar(255), [Task Run Time] nvarchar(35),[Full Path] nvarchar(255), [Folder Path] nvarchar(255), [Sub-Folders] nvarchar(255), [Object Type] nvarchar(255), [Owner] nvarchar(255) , [User Name] nvarchar(255), [Account Type] nvarchar(255),[Members] nvarchar(max),[Member Type] nvarchar(max), [Sub-Group Members] nvarchar(max), [Access Type] nvarchar(255),[Inherited] nvarchar(255),[Security] nvarchar(max),[Apply To] nvarchar(255))", DBConnection)
                        objcmd.ExecuteNonQuery()

                    End If

                End If

            Catch ex As Exception
                ' The first failing statement ends the whole sequence for this call, so later
                ' ALTERs are skipped. The error is logged under the label GetSQLExportTablesQuery.
                WriteToLog(Err().Number, Err().Description, MODULE_NAME, "GetSQLExportTablesQuery")
            End Try
        Finally
            ' Disposes the command held in objcmd when the method finishes.
            If objcmd IsNot Nothing Then
                objcmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens a connection to the configured SQL Server database and then calls
    ''' CreateSQLExportTables for ReportID, so obtaining a connection also prepares the report's
    ''' table. ResultGridView is passed through for the Compare Report columns. A non-null
    ''' connection is always returned, opened or not, so callers check State before using it.
    ''' </summary>
    Public Function InitializeSQlConnection(ByRef ReportID As String, Optional ByVal ResultGridView As DataGridView = Nothing) As SqlConnection
        Dim C As SqlConnectionStringBuilder
        Dim InitializeConnection As SqlConnection = Nothing
        Dim strConnection As String = String.Empty
        Try
            InitializeConnection = New SqlConnection()
            ' For any back end other than SQLServer, the new connection is returned unopened and
            ' no table work is done.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.SQLAuthentication Then
                    ' SQL authentication embeds the user name and password. The Windows branch
                    ' below uses Integrated Security=SSPI instead.
                    strConnection = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & ADConnectionManager.GetSQLDBName() &
                                  ";User ID=" & ADConnectionManager.SQLServerUserName & ";Password=" & ADConnectionManager.SQLServerUserPassword
                ElseIf ADConnectionManager.CurrentAuthMode = mGlob.AuthenticationMode.WindowsAuthentication Then
                    strConnection = "Data Source=" & ADConnectionManager.SQLServerName & ";Initial Catalog=" & ADConnectionManager.GetSQLDBName() & ";Integrated Security=SSPI"
                End If
                ' Round-trips through SqlConnectionStringBuilder, which throws on a malformed
                ' string. If neither authentication mode matched, strConnection stays empty and
                ' Open throws. Either way the Catch logs the error and the unopened connection is
                ' returned.
                C = New SqlConnectionStringBuilder(strConnection)
                InitializeConnection.ConnectionString = C.ConnectionString
                InitializeConnection.Open()

                If InitializeConnection.State = ConnectionState.Open Then
                    ' ReportID is ByRef all the way down, so any change CreateSQLExportTables
                    ' makes to it reaches this method's caller.
                    CreateSQLExportTables(ReportID, InitializeConnection, ResultGridView)
                    If ReportID = "Shares and Resources-Shares" Then
                        ReportID = "Shares and Resources-Shares"
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "InitializeSQlConnection")
        End Try
        Return InitializeConnection
    End Function

    ''' <summary>
    ''' Closes the connection if it is not Nothing. Closing an already closed SqlConnection does
    ''' nothing, so calling this twice is harmless.
    ''' </summary>
    Public Sub TerminateSQlConnection(ByRef SQlConnection As SqlConnection)
        Try
            If SQlConnection IsNot Nothing Then
                SQlConnection.Close()
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "TerminateSQlConnection")
        End Try
    End Sub

    ''' <summary>
    ''' Runs a SELECT on SQlConnection, copies the rows (up to the evaluation cap) into a
    ''' string-column table, and bulk-copies that table into dbo.[ReportID] over
    ''' SQlDestinationConnection. Both connections are supplied by the caller. MappingColums is not
    ''' applied in this path.
    ''' </summary>
    Public Sub ExportTOSQLUsingBulkCopy(ByVal ReportID As String, ByVal SelectQuery As String, ByVal TimeStamp As String, ByVal TaskName As String, ByRef SQlConnection As SqlConnection, ByRef SQlDestinationConnection As SqlConnection, ByRef MappingColums As String())
        Dim strTableName As String = String.Empty
        Dim SQlBLKCopy As SqlBulkCopy = Nothing
        Dim ResultTable As DataTable
        Dim sqlCmd As SqlDataAdapter
        Dim ResultTableWithTimeStampAndSourceName As DataTable = New DataTable()
        ResultTable = New DataTable()
        Dim _iRowCounter As Integer
        Try

            ' SelectQuery is ByVal, so only this method's copy gains the Source Name and Task Run
            ' Time prefix.
            UpdateSelectQueryWithCustomDetails(SelectQuery, TimeStamp, TaskName)

            Try
                sqlCmd = New SqlDataAdapter(SelectQuery, SQlConnection)
                ResultTable = New DataTable()
                ' DataAdapter.Fill opens a closed connection itself and closes it again
                ' afterwards, and leaves an already open one open.
                sqlCmd.Fill(ResultTable)
                ' The table was created empty above, so this always runs. Columns are added by
                ' name only, which makes each of them a String column.
                If ResultTableWithTimeStampAndSourceName.Columns.Count = 0 Then
                    For Each datacolumn As DataColumn In ResultTable.Columns
                        ResultTableWithTimeStampAndSourceName.Columns.Add(datacolumn.ColumnName)
                    Next
                End If
                If ResultTable.Rows.Count > 0 Then
                    For Each datarow As DataRow In ResultTable.Rows
                        ' Example: with lngTotalUnits at 50 and EvalCounter at 40, a 30-row result
                        ' imports 10 rows. Every later call on this instance then imports none.
                        If lngTotalUnits <> -1 Then
                            If EvalCounter >= lngTotalUnits Then
                                Exit For
                            End If
                        End If
                        EvalCounter += 1
                        ResultTableWithTimeStampAndSourceName.ImportRow(datarow)
                    Next
                End If

            Catch ex As Exception
                WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ExportTOSQLUsingBulkCopy")
            End Try

            strTableName = ReportID
            Try
                ' No bulk copy happens when no row was imported, including when Fill failed.
                If ResultTableWithTimeStampAndSourceName.Rows.Count <> 0 Then
                    If SQlDestinationConnection.State = ConnectionState.Open Then
                        SQlBLKCopy = New SqlBulkCopy(SQlDestinationConnection)
                        _iRowCounter = 1
                        ' No column mappings are set, so SqlBulkCopy matches by ordinal. The
                        ' rewritten query must return its columns in the table's order, starting
                        ' with Source Name and Task Run Time. Because the table name is ReportID
                        ' itself, callers pass the display name for reports whose table is named
                        ' by GetReportName.
                        SQlBLKCopy.DestinationTableName = "dbo.[" & strTableName & "]"
                        ' A timeout of 0 removes the time limit. Rows are sent in batches of 1000.
                        SQlBLKCopy.BulkCopyTimeout = 0
                        SQlBLKCopy.BatchSize = 1000
                        SQlBLKCopy.WriteToServer(ResultTableWithTimeStampAndSourceName)
                    End If
                End If
            Catch ex As Exception
                WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ExportTOSQLUsingBULKCopy1")
            Finally
                If SQlBLKCopy IsNot Nothing Then
                    SQlBLKCopy.Close()
                End If
            End Try

        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ExportTOSQLUsingBULKCopy")
        End Try
    End Sub
    ''' <summary>
    ''' Drops the first occurrence of sourcestring and prefixes Source Name and Task Run Time
    ''' literals. Example: "Select [A] From T" with machine PC, task Job and time t becomes "Select
    ''' [Source Name] = Quotes("PC-Job"),[Task Run Time] = Quotes("t"), [A] From T". An empty
    ''' TaskName leaves only the machine name.
    ''' </summary>
    Public Function RemoveFirstOccurence(ByVal inputstring As String, ByVal sourcestring As String, ByVal TimeStamp As String, ByVal TaskName As String) As String
        Dim finalstring As String = String.Empty
        Dim frmQuery As String = String.Empty
        Dim strSplitValue() As String
        Dim strNewQuery As String
        Dim _iCounter As Integer
        Try
            frmQuery = inputstring
            ' Contains and StartsWith here are case-sensitive. A query starting "SELECT" or
            ' "select" skips the rewrite and is returned unchanged by the fallback below.
            If frmQuery.Contains("Select") Then
                If frmQuery.StartsWith("Select") Then
                    ' A limit of 2 with CompareMethod.Text splits at the first case-insensitive
                    ' match only. Later SELECTs, such as those in subqueries, stay in the second
                    ' piece.
                    strSplitValue = Split(frmQuery, sourcestring, 2, CompareMethod.Text)
                    If strSplitValue IsNot Nothing Then
                        If strSplitValue.Length = 0 Then
                            finalstring = strSplitValue(0)
                        Else
                            strNewQuery = String.Empty
                            ' The empty piece before the leading "Select" is skipped, so the
                            ' result is the query text that followed it.
                            For _iCounter = 0 To strSplitValue.Length - 1
                                If Not String.IsNullOrEmpty(strSplitValue(_iCounter)) Then
                                    strNewQuery = strNewQuery & strSplitValue(_iCounter)
                                End If
                            Next
                            finalstring = strNewQuery
                        End If
                    End If
                    finalstring = "Select [Source Name] = " & Quotes(My.Computer.Name & IIf(TaskName = "", "", "-" & TaskName)) & ",[Task Run Time] = " & Quotes(TimeStamp) & "," & finalstring
                End If
            End If
            ' Returns the input unchanged when no rewrite happened or the rewrite failed before
            ' finalstring was set.
            If String.IsNullOrEmpty(finalstring) Then
                finalstring = inputstring
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "RemoveFirstOccurence")
        End Try
        Return finalstring
    End Function
    ''' <summary>
    ''' ByRef, so the caller's query string is replaced with the rewritten one.
    ''' </summary>
    Public Sub UpdateSelectQueryWithCustomDetails(ByRef InputQuery As String, ByVal TimeStamp As String, ByVal TaskName As String)
        Try
            InputQuery = RemoveFirstOccurence(InputQuery, "Select", TimeStamp, TaskName)
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "UpdateSelectQueryWithCustomDetails")
        End Try
    End Sub
    ''' <summary>
    ''' Splits a comma-separated column list without trimming the entries. The mapping loops trim
    ''' them later. A Nothing input throws inside the Try, the exception is swallowed, and Nothing
    ''' is returned.
    ''' </summary>
    Public Function GetFieldMapping(ByVal Input As String) As String()
        Dim FieldMappingResult As IEnumerable(Of String) = Nothing
        Try
            FieldMappingResult = Input.Split(","c).ToArray
        Catch ex As Exception

        End Try
        Return FieldMappingResult
    End Function

    ''' <summary>
    ''' Bulk-copies an already built DataTable into dbo.[ReportID] over a connection this method
    ''' opens and always closes. No row cap is applied here.
    ''' </summary>
    Public Sub ExportDataTableTOSQL(ByRef ResultTable As DataTable, ByVal ReportID As String, ByVal TimeStamp As String, ByVal TaskName As String, Optional ByRef MappingColums As String() = Nothing)
        Dim strTableName As String = String.Empty
        Dim SQlBLKCopy As SqlBulkCopy = Nothing
        Dim iRowcounter As Integer

        Dim SqlConnection As SqlConnection
        Try

            SqlConnection = New SqlConnection
            ' Replaces the SqlConnection created on the previous line. InitializeSQlConnection
            ' also creates or updates the report table.
            SqlConnection = InitializeSQlConnection(ReportID)

            strTableName = ReportID

            Dim column As String

            Try

                If SqlConnection.State = ConnectionState.Open Then
                    SQlBLKCopy = New SqlBulkCopy(SqlConnection)
                    iRowcounter = 1
                    SQlBLKCopy.DestinationTableName = "dbo.[" & strTableName & "]"

                    ' With mappings, each trimmed name must exist both in ResultTable and in the
                    ' destination table. Without them the copy is by ordinal, so ResultTable's
                    ' column order must match the table.
                    If MappingColums IsNot Nothing Then
                        For Each column In MappingColums
                            Dim ColumnMapping As SqlBulkCopyColumnMapping
                            ColumnMapping = New SqlBulkCopyColumnMapping
                            ColumnMapping.SourceColumn = column.Trim()
                            ColumnMapping.DestinationColumn = column.Trim()
                            SQlBLKCopy.ColumnMappings.Add(ColumnMapping)
                        Next
                    End If

                    SQlBLKCopy.BulkCopyTimeout = 0
                    SQlBLKCopy.BatchSize = 1000
                    SQlBLKCopy.WriteToServer(ResultTable)
                End If
            Catch ex As Exception
                WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ExportTOSQLUsingBULKCopy1")
            Finally
                If SQlBLKCopy IsNot Nothing Then
                    SQlBLKCopy.Close()
                End If
                ' Runs even when the copy fails, so the connection opened above is always closed.
                TerminateSQlConnection(SqlConnection)
            End Try
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ExportDataTableTOSQL")
        End Try
    End Sub
    ''' <summary>
    ''' Exports a grid's visible contents. It builds a DataTable with Source Name and Task Run Time
    ''' prepended and bulk-copies it by column name into dbo.[ReportID].
    ''' </summary>
    Public Sub ExportDataGridContentsToSQL(ByRef ResultGridView As DataGridView, ByRef ReportID As String, ByVal TimeStamp As String, ByVal TaskName As String, Optional ByRef MappingColums As String() = Nothing)
        Dim strTableName As String = String.Empty
        Dim SQlBLKCopy As SqlBulkCopy = Nothing
        Dim iRowcounter As Integer

        Dim SqlConnection As SqlConnection
        Try

            SqlConnection = New SqlConnection
            SqlConnection = InitializeSQlConnection(ReportID)


            strTableName = ReportID

            Dim column As String

            Try

                If SqlConnection.State = ConnectionState.Open Then

                    SQlBLKCopy = New SqlBulkCopy(SqlConnection)
                    iRowcounter = 1
                    SQlBLKCopy.DestinationTableName = "dbo.[" & strTableName & "]"
                    Dim strGridColumns As String
                    If MappingColums IsNot Nothing Then
                        For Each column In MappingColums
                            Dim ColumnMapping As SqlBulkCopyColumnMapping
                            ColumnMapping = New SqlBulkCopyColumnMapping
                            ColumnMapping.SourceColumn = column.Trim()
                            ColumnMapping.DestinationColumn = column.Trim()
                            SQlBLKCopy.ColumnMappings.Add(ColumnMapping)
                        Next
                    Else
                        ' Without caller mappings, the names come from the grid header texts.
                        ' Source Name and Task Run Time are prepended only when neither appears;
                        ' if just one is present, nothing is prepended. A header text containing a
                        ' comma would split into two mapping names.
                        strGridColumns = DGColumnsToCSV(ResultGridView, True)
                        If Not strGridColumns.Contains("Source Name") AndAlso Not strGridColumns.Contains("Task Run Time") Then
                            strGridColumns = "Source Name,Task Run Time," & strGridColumns
                        End If
                        ' MappingColums is ByRef, so the caller receives this derived list.
                        MappingColums = strGridColumns.Split(","c)
                        For Each column In MappingColums
                            Dim ColumnMapping As SqlBulkCopyColumnMapping
                            ColumnMapping = New SqlBulkCopyColumnMapping
                            ColumnMapping.SourceColumn = column.Trim()
                            ColumnMapping.DestinationColumn = column.Trim()
                            SQlBLKCopy.ColumnMappings.Add(ColumnMapping)
                        Next
                    End If

                    Dim ResultTable As DataTable = New DataTable

                    ' The source table's column names are the same two prefixes plus the header
                    ' texts, so the mappings above line up with it by name. The Source Name value
                    ' is the machine name, with "-" and TaskName appended when TaskName is not
                    ' empty.
                    SavePermissionDataInTableForReportViwer(ResultGridView, ResultTable, TimeStamp, My.Computer.Name & IIf(TaskName = String.Empty, "", "-" & TaskName.ToString))
                    SQlBLKCopy.WriteToServer(ResultTable)


                End If
            Catch ex As Exception
                WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ExportDataGridContentsToSQL")
            Finally
                If SQlBLKCopy IsNot Nothing Then
                    SQlBLKCopy.Close()
                End If
                TerminateSQlConnection(SqlConnection)
            End Try
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ExportDataTableTOSQL")
        End Try
    End Sub

    ''' <summary>
    ''' Joins the grid header texts with commas, bracketing each one when Escape is False. Example:
    ''' headers User and Path give "[User],[Path]", or "User,Path" with Escape True. A grid with no
    ''' columns returns Nothing. The Int16 counter limits this to 32767 columns.
    ''' </summary>
    Private Function DGColumnsToCSV(ByRef SourceGrid As DataGridView, Optional ByVal Escape As Boolean = False) As String
        Dim i As Int16
        Dim strColHdr As String = Nothing
        Dim strDataCSV As String = Nothing
        If SourceGrid.ColumnCount > 0 Then
            If Escape = False Then
                strDataCSV = strDataCSV & "[" & SourceGrid.Columns(0).HeaderText & "]"
                For i = 1 To SourceGrid.ColumnCount - 1
                    strDataCSV = strDataCSV & ",[" & SourceGrid.Columns(i).HeaderText & "]"
                Next i
            Else
                strDataCSV = strDataCSV & SourceGrid.Columns(0).HeaderText
                For i = 1 To SourceGrid.ColumnCount - 1
                    strDataCSV = strDataCSV & "," & SourceGrid.Columns(i).HeaderText
                Next i
            End If
        End If
        strColHdr = strDataCSV
        Return strColHdr
    End Function
    ''' <summary>
    ''' Copies grid rows into ResultTable after two leading columns that hold SourceName and
    ''' TimeStamp. It returns True when the loop finishes and False when an exception reaches the
    ''' Catch. The result is passed back through the function-name variable.
    ''' </summary>
    Public Function SavePermissionDataInTableForReportViwer(ByVal objGrid As DataGridView, ByRef ResultTable As DataTable, ByVal TimeStamp As String, ByVal SourceName As String) As Boolean
        Dim l, i, c As Integer
        l = 0
        Dim col As Object = Nothing
        i = 0
        Dim strcolumnheader As String = String.Empty
        Dim newcolline As String = String.Empty
        Try
            Dim Columns As String()
            ' First row in CSV should contain column headers
            strcolumnheader = DGColumnsToCSV(objGrid, True)
            ' After this concatenation the string is never Nothing, so the check below always
            ' passes.
            strcolumnheader = "Source Name,Task Run Time," & strcolumnheader
            If strcolumnheader IsNot Nothing Then
                Columns = strcolumnheader.Split(","c)
                ' Columns are added only to an empty table, as untyped String columns. A table
                ' that already has columns is assumed to be laid out the same way.
                If ResultTable.Columns.Count = 0 Then
                    For Each ColumnName As String In Columns
                        ResultTable.Columns.Add(ColumnName)
                    Next
                End If
                For l = 0 To objGrid.RowCount - 1
                    ' This cap counts rows with the local i per call and does not use EvalCounter.
                    ' Example: lngTotalUnits 3 and a 10-row grid give 3 rows.
                    If lngTotalUnits <> -1 Then
                        If i >= lngTotalUnits Then
                            Exit For
                        End If
                    End If
                    Dim newdataRow As DataRow
                    Err.Clear()
                    newdataRow = ResultTable.NewRow()
                    i += 1
                    ' Grid cell c goes to column c + 2. The first two items are reassigned on
                    ' every column pass with the same values.
                    For c = 0 To objGrid.ColumnCount - 1
                        newdataRow.Item(0) = SourceName.ToString
                        newdataRow.Item(1) = TimeStamp.ToString
                        newdataRow.Item(c + 2) = objGrid.Rows(l).Cells(c).Value
                    Next
                    ResultTable.Rows.Add(newdataRow)
                    If Err.Number <> 0 Then
                        SavePermissionDataInTableForReportViwer = False
                        WriteToLog(Err().Number, Err().Description, MODULE_NAME, "SaveDataInDataTable1")
                        Exit For
                    End If
                Next
                SavePermissionDataInTableForReportViwer = True
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "SaveDataInTableForSQLExport")
            SavePermissionDataInTableForReportViwer = False
        End Try
        Return SavePermissionDataInTableForReportViwer
    End Function

    ''' <summary>
    ''' Runs strQuery exactly as given, caps the rows against EvalCounter, and bulk-copies them into
    ''' dbo.[ReportID]. TimeStamp and TaskName are not applied, so the query itself must return
    ''' Source Name and Task Run Time first, in the table's column order.
    ''' </summary>
    Public Sub ExportTOSQLInScheduleMode(ByVal ReportID As String, ByVal strQuery As String, ByVal TimeStamp As String, ByVal TaskName As String, Optional ByRef MappingColums As String() = Nothing)
        Dim strTableName As String = String.Empty
        Dim SQlBLKCopy As SqlBulkCopy = Nothing
        Dim _iRowCounter As Integer
        Dim FieldArray() As String
        Dim ResultTable = New DataTable()
        Dim ResultSQLCommand As SqlCommand
        Dim ssqlCmd As SqlDataAdapter
        Dim SelectQuery As String = String.Empty
        Dim ResultTable1 = New DataTable()
        Try

            Dim ADSqlConnection As SqlConnection = New SqlConnection
            ' Both connections come from InitializeSQlConnection with the same settings, so they
            ' point at the same database and the table setup runs twice.
            ADSqlConnection = InitializeSQlConnection(ReportID)

            Dim SqlConnection As SqlConnection = New SqlConnection
            SqlConnection = InitializeSQlConnection(ReportID)

            Try
                ssqlCmd = New SqlDataAdapter(strQuery, ADSqlConnection)
                ResultTable1 = New DataTable()
                ssqlCmd.Fill(ResultTable1)

                ' The table was created empty above, so its String columns are always rebuilt from
                ' the query result.
                If ResultTable.Columns.Count = 0 Then
                    For Each datacolumn As DataColumn In ResultTable1.Columns
                        ResultTable.Columns.Add(datacolumn.ColumnName)
                    Next
                End If
                ' Same cumulative cap as the other query paths. Rows past lngTotalUnits are
                ' dropped.
                If ResultTable1.Rows.Count > 0 Then
                    For Each datarow As DataRow In ResultTable1.Rows
                        If lngTotalUnits <> -1 Then
                            If EvalCounter >= lngTotalUnits Then
                                Exit For
                            End If
                        End If
                        EvalCounter += 1
                        ResultTable.ImportRow(datarow)
                    Next
                End If

            Catch ex As Exception
                WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ExportTOSQLInScheduleMode1")
            End Try
            ' As elsewhere, the copy is by ordinal into a table named exactly ReportID.
            strTableName = ReportID
            Try
                If ResultTable.Rows.Count <> 0 Then
                    If SqlConnection.State = ConnectionState.Open Then
                        SQlBLKCopy = New SqlBulkCopy(SqlConnection)
                        _iRowCounter = 1
                        SQlBLKCopy.DestinationTableName = "dbo.[" & strTableName & "]"
                        SQlBLKCopy.BulkCopyTimeout = 0
                        SQlBLKCopy.BatchSize = 1000
                        SQlBLKCopy.WriteToServer(ResultTable)
                    End If
                End If

            Catch ex As Exception
                WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ExportTOSQLInScheduleMode1")
            Finally
                If SQlBLKCopy IsNot Nothing Then
                    SQlBLKCopy.Close()
                End If
            End Try
            ' Both connections are closed here after the inner Try blocks. Each of those blocks
            ' catches its own errors, so these lines are reached after a failed fill or copy too.
            TerminateSQlConnection(ADSqlConnection)
            TerminateSQlConnection(SqlConnection)
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ExportTOSQLInScheduleMode")
        End Try
    End Sub

    ''' <summary>
    ''' Streams each query's rows straight from a reader into dbo.[ReportID]. The grid is passed to
    ''' InitializeSQlConnection so the Compare Report table is built from its columns. Rows here are
    ''' not counted against lngTotalUnits.
    ''' </summary>
    Public Sub ExportTOSQLInInteractiveModeForCompareReport(ByRef ResultDataGridview As DataGridView, ByVal ReportID As String, ByVal SelectQueryList As List(Of String), ByVal TimeStamp As String, ByVal TaskName As String, Optional ByRef MappingColums As String() = Nothing)
        Dim strTableName As String = String.Empty
        Dim SQlBLKCopy As SqlBulkCopy = Nothing
        Dim ResultTable = New DataTable()
        Dim ResultSQLCommand As SqlCommand
        Dim ReportSQLReader As SqlDataReader

        Dim ADSqlConnection As SqlConnection = Nothing
        Dim SqlConnection As SqlConnection = Nothing
        Dim _IRowCount As Integer
        Try

            Dim strSQLAggQuery, strFinalQuery As String
            ADSqlConnection = New SqlConnection
            ' Passing the grid lets CreateSQLExportTables create the Compare Report table with one
            ' nvarchar(max) column per grid column.
            ADSqlConnection = InitializeSQlConnection(ReportID, ResultDataGridview)

            SqlConnection = New SqlConnection
            SqlConnection = InitializeSQlConnection(ReportID, ResultDataGridview)

            ' If the source connection did not open, nothing is exported, and the Finally still
            ' closes both connections.
            If ADSqlConnection.State = ConnectionState.Open Then

                For Each SelectQuery In SelectQueryList
                    ' Rewrites the loop variable SelectQuery, not the entry stored in
                    ' SelectQueryList.
                    UpdateSelectQueryWithCustomDetails(SelectQuery, TimeStamp, TaskName)
                    ResultSQLCommand = New SqlCommand(SelectQuery, ADSqlConnection)
                    ResultSQLCommand.CommandTimeout = 0
                    ' The reader stays open during the bulk copy. That is why the destination is a
                    ' second connection: a connection with an open reader cannot run another
                    ' command unless multiple active result sets are enabled.
                    ReportSQLReader = ResultSQLCommand.ExecuteReader
                    strTableName = ReportID

                    Try
                        If SqlConnection.State = ConnectionState.Open Then
                            SQlBLKCopy = New SqlBulkCopy(SqlConnection)
                            _IRowCount = 1
                            SQlBLKCopy.DestinationTableName = "dbo.[" & strTableName & "]"

                            ' Add Mapping Columns to bulk
                            If MappingColums IsNot Nothing Then
                                ' A new SqlBulkCopy is made for each query, so the mappings are
                                ' added again each time. Without mappings the copy is by ordinal.
                                For Each column In MappingColums
                                    Dim ColumnMapping As SqlBulkCopyColumnMapping
                                    ColumnMapping = New SqlBulkCopyColumnMapping
                                    ColumnMapping.SourceColumn = column.Trim()
                                    ColumnMapping.DestinationColumn = column.Trim()
                                    SQlBLKCopy.ColumnMappings.Add(ColumnMapping)
                                Next
                            End If

                            SQlBLKCopy.BulkCopyTimeout = 0
                            SQlBLKCopy.BatchSize = 1000
                            SQlBLKCopy.WriteToServer(ReportSQLReader)
                            ReportSQLReader.Close()
                        End If
                    Catch ex As Exception
                        WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ExportTOSQLinInteractiveMode1")
                    Finally
                        ' Closing the reader again after the Close in the Try does nothing.
                        ' Placing it here also releases the reader when WriteToServer throws.
                        ReportSQLReader.Close()
                        If SQlBLKCopy IsNot Nothing Then
                            SQlBLKCopy.Close()
                        End If
                    End Try
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ExportTOSQLinInteractiveMode")
        Finally
            ' Closes both connections even when ExecuteReader throws, an error that ends the loop
            ' and skips the remaining queries.
            TerminateSQlConnection(ADSqlConnection)
            TerminateSQlConnection(SqlConnection)
        End Try
    End Sub
    ''' <summary>
    ''' Exports each SELECT separately through DataBindTOSQLInInterativeMode, using a shared source
    ''' connection and a shared destination connection. A single query joined by UNION ALL is split
    ''' into its parts first.
    ''' </summary>
    Public Sub ExportTOSQLInInteractiveMode(ByVal ReportID As String, ByVal SelectQueryList As List(Of String), ByVal TimeStamp As String, ByVal TaskName As String, Optional ByRef MappingColums As String() = Nothing)
        Dim strTableName As String = String.Empty
        Dim ResultTable = New DataTable()
        Dim ADSqlConnection As SqlConnection
        Dim aarrayqueries() As String
        Dim strselectquery As String = ""
        Dim strUNIONSelectQuery As String = ""
        Dim SQLCustomSelectQuery As String
        Dim SqlConnection As SqlConnection

        Try

            ADSqlConnection = New SqlConnection
            ADSqlConnection = InitializeSQlConnection(ReportID)
            SqlConnection = New SqlConnection
            SqlConnection = InitializeSQlConnection(ReportID)

            If ADSqlConnection.State = ConnectionState.Open Then
                If SelectQueryList.Count = 1 Then
                    strUNIONSelectQuery = SelectQueryList(0).ToString
                    If strUNIONSelectQuery.Contains("UNION ALL") Then
                        ' The Contains test above is case-sensitive, but this Split is not.
                        ' Example: "Select a From X UNION ALL Select a From Y" gives "Select a
                        ' From X " and " Select a From Y".
                        aarrayqueries = Split(strUNIONSelectQuery, "UNION ALL", , CompareMethod.Text)
                        For Each strsql In aarrayqueries
                            ' Removes the leading spaces left by the split so each part starts
                            ' with "Select", which RemoveFirstOccurence requires before it adds
                            ' the two prefix columns.
                            strsql = strsql.TrimStart(" "c)
                            ' All parts write into the same table and share one EvalCounter
                            ' budget.
                            DataBindTOSQLInInterativeMode(ReportID, strsql, ADSqlConnection, SqlConnection, TimeStamp, TaskName, MappingColums)
                        Next

                    Else
                        For Each SelectQuery In SelectQueryList
                            DataBindTOSQLInInterativeMode(ReportID, SelectQuery, ADSqlConnection, SqlConnection, TimeStamp, TaskName, MappingColums)
                        Next

                    End If
                ElseIf SelectQueryList.Count > 1 Then
                    For Each SelectQuery In SelectQueryList
                        DataBindTOSQLInInterativeMode(ReportID, SelectQuery, ADSqlConnection, SqlConnection, TimeStamp, TaskName, MappingColums)
                    Next
                End If

            End If
            ' Closes both connections once every query has been handed off.
            ' DataBindTOSQLInInterativeMode catches its own errors, so one failing query does not
            ' skip the rest.
            TerminateSQlConnection(ADSqlConnection)
            TerminateSQlConnection(SqlConnection)
        Catch ex As Exception
            WriteToLog(Err().Number, Err().Description, MODULE_NAME, "ExportTOSQLinInteractiveMode")
        End Try
    End Sub

    ''' <summary>
    ''' Fills a table from one SELECT, imports rows up to the cumulative cap, and bulk-copies them
    ''' by ordinal into dbo.[ReportId]. The source and destination connections are owned and closed
    ''' by the caller.
    ''' </summary>
    Public Sub DataBindTOSQLInInterativeMode(ByVal ReportId As String, ByVal SelectQuery As String, ByVal SQLConnection As SqlConnection, ByVal SQLDestinationConnection As SqlConnection, ByVal TimeStamp As String, ByVal TaskName As String, mappingColumns() As String)
        Dim strTableName As String = String.Empty
        Dim SQlBLKCopy As SqlBulkCopy = Nothing
        Dim ActualResultTable = New DataTable()
        Dim ResultTable As DataTable
        Dim sSQlCmd As SqlDataAdapter
        Dim strselectquery As String = ""
        ResultTable = New DataTable
        Try
            ' IndexOf("From") is case-sensitive. A query with no "From" gives -1, Substring
            ' throws, and the outer Catch logs the error, so nothing is exported. Example: "Select
            ' [A],[B] From T" yields "[Source Name] , [Task Run Time],[A],[B] " after the next two
            ' lines.
            strselectquery = SelectQuery.Substring(0, SelectQuery.IndexOf("From"))
            strselectquery = strselectquery.Replace("Select", "").TrimStart()
            strselectquery = "[Source Name] , [Task Run Time]," & strselectquery
            mappingColumns = strselectquery.Split(","c)

            ' Adds the two prefix columns so the result's ordinals start with Source Name and Task
            ' Run Time, matching the table layout.
            UpdateSelectQueryWithCustomDetails(SelectQuery, TimeStamp, TaskName)

            Try
                sSQlCmd = New SqlDataAdapter(SelectQuery, SQLConnection)
                ResultTable = New DataTable()
                sSQlCmd.Fill(ResultTable)

                ' ActualResultTable is created fresh on each call, so this always runs and makes
                ' every column a String column.
                If ActualResultTable.Columns.Count = 0 Then
                    For Each datacolumn As DataColumn In ResultTable.Columns
                        ActualResultTable.Columns.Add(datacolumn.ColumnName)
                    Next
                End If
                If ResultTable.Rows.Count > 0 Then
                    For Each datarow As DataRow In ResultTable.Rows
                        ' The cap is shared with the other calls through EvalCounter. Example: a
                        ' cap of 100, with 80 rows from a first UNION ALL part and 50 from the
                        ' second, imports 80 and then 20.
                        If lngTotalUnits <> -1 Then
                            If EvalCounter >= lngTotalUnits Then
                                Exit For
                            End If
                        End If
                        EvalCounter += 1
                        ActualResultTable.ImportRow(datarow)
                    Next
                End If
            Catch ex As Exception
                WriteToLog(Err().Number, Err().Description, MODULE_NAME, "DataBindTOSQLInInterativeMode")
            End Try

            strTableName = ReportId

            Try
                If ActualResultTable.Rows.Count <> 0 Then
                    ' No copy happens when the destination connection is not open or no rows were
                    ' imported.
                    If SQLDestinationConnection.State = ConnectionState.Open Then
                        SQlBLKCopy = New SqlBulkCopy(SQLDestinationConnection)
                        Dim _iRowCounter As Integer = 1
                        SQlBLKCopy.DestinationTableName = "dbo.[" & strTableName & "]"
                        SQlBLKCopy.BulkCopyTimeout = 0
                        SQlBLKCopy.BatchSize = 1000
                        SQlBLKCopy.WriteToServer(ActualResultTable)
                    End If
                End If
            Catch ex As Exception
                WriteToLog(Err().Number, Err().Description, MODULE_NAME, "DataBindTOSQLInInterativeMode")
            Finally
                If SQlBLKCopy IsNot Nothing Then
                    SQlBLKCopy.Close()
                End If
            End Try

        Catch ex As Exception
            ' The outermost handler logs ex.Message, while the inner handlers log
            ' Err().Description.
            WriteToLog(Err().Number, ex.Message, MODULE_NAME, "DataBindTOSQLInInterativeMode")
        End Try
    End Sub
#End Region

#Region "Private functions"

#End Region
End Class
