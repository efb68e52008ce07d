' Turns a task-generation command line into database settings and writes them out, and defines the
' XML shapes of report task inputs. SQLSettings is built with the raw command line, and
' SetInputsInConfigFile drives the flow. GetInputParamtersFromCLI fills the properties from
' switches and strips quotes. ValidationRules then decides between an MDB setup and a complete SQL
' Server setup, and only after both pass are the database settings written and, for SQL with
' credentials, a profile added. IsMDBExport is shared state set by both parsing and validation,
' and it picks the branch the positional parser takes. Exceptions are caught and logged inside
' each method rather than thrown to the caller.
Imports NTFSSecurityManagementSuiteCommon

''' <summary>
''' Root object that holds one ReportInputs per report task. When deserialized, elements missing
''' from the XML keep the initializer defaults in ReportInputs.
''' </summary>
Public Class TaskInputs
    Public Property TaskItemInput As List(Of ReportInputs)
End Class
Public Class ReportInputs

    Public Property TaskName As String = "NTFSSADefaultTask"
    Public Property ReportID As String = "Report211"
    <System.Xml.Serialization.XmlElement(ElementName:="FolderPath")>
    Public Property SharedFolders As List(Of String)
    Public Property ReportName As String = "List of permissions for folders"
    Public Property SeparateTasksForEachPath As String = "False"
    Public Property ExportFormat As String = "CSV"
End Class
Public Class SQLSettings
    Private Const DEFAULT_NODE = "SQLSettings"

    ''' <summary>
    ''' Default input file path, replaced by the /FP switch.
    ''' </summary>
    Public Property InputFilePath As String = CurrentPath("NTFSSATaskConfig.xml", True)
    Public Property Database As String = "MDB" 'MDB 
    Public Property IsWindows As Boolean = False
    Public Property SQLServerName As String = String.Empty
    Public Property UserName As String = String.Empty
    Public Property Password As String = String.Empty
    Public Property EnumMode As Integer = 1
    Public Property TaskName As String = "NTFSSADefaultTask"
    Public Property IsMDBExport As Boolean = False
    ''' <summary>
    ''' Raw command line kept from the constructor. ValidationRules reads it too, so a blank value
    ''' always ends in MDB mode.
    ''' </summary>
    Private Property CLIInput As String = String.Empty

    ''' <summary>
    ''' A blank command line or Database "MDB" passes at once and marks the run as MDB export.
    ''' Otherwise Database must be exactly "SQL" with a server name, and it also needs a user name
    ''' and password unless IsWindows is set. Example: SQL, server "h", IsWindows False, UserName
    ''' "sa", Password empty gives False; the same input with IsWindows True gives True.
    ''' </summary>
    Public Function ValidationRules() As Boolean
        Dim ReturnValue As Boolean = False
        Try
            'Check any of the parameter is NULL then throw exception
            If Not String.IsNullOrWhiteSpace(CLIInput) AndAlso Database <> "MDB" Then
                If Database <> "SQL" OrElse String.IsNullOrEmpty(SQLServerName) OrElse (Not IsWindows AndAlso (String.IsNullOrEmpty(UserName) OrElse String.IsNullOrEmpty(Password))) Then
                    ' Leaves ReturnValue False and skips both assignments below.
                    Exit Try
                End If
                ReturnValue = True
            Else
                ReturnValue = True
                Me.IsMDBExport = True
            End If
        Catch ex As Exception
            WriteToTaskConfigLog(Err.Number, Err.Description, DEFAULT_NODE, "ValidationRules")
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Only stores the string; nothing is parsed until SetInputsInConfigFile runs.
    ''' </summary>
    Public Sub New(ByVal InputParamters As String)
        MyBase.New()
        Me.CLIInput = InputParamters
    End Sub

    ''' <summary>
    ''' Used only by GetInputParamtersFromCLITenmp. Any of these switch names inside a value, such
    ''' as "/D" in a password, also splits the string there.
    ''' </summary>
    Dim CLISeparators() As String = {"/FP", "/D", "/SRV", "/U", "/P", "/SQLAM"}
    Dim CLISeparatorsMDB() As String = {"/FP", "/D"}

    ''' <summary>
    ''' Values are taken by position after splitting on the switch names, so switches must appear as
    ''' /FP /D /SRV /U /P /SQLAM. Outside MDB export, fewer than six pieces throw, and the exception
    ''' is logged and returns False.
    ''' </summary>
    Public Function GetInputParamtersFromCLITenmp(ByVal InputCommandInput As String) As Boolean
        Dim ReturnValue As Boolean = False
        Dim InputString As String()

        Dim MDBInputString As String()
        Try
            If Me.IsMDBExport = False Then
                ' Example: "/FP in.xml /D SQL /SRV h /U u /P p /SQLAM true" gives " in.xml ", "
                ' SQL ", " h ", " u ", " p ", " true", and each piece is trimmed.
                InputString = InputCommandInput.Split(CLISeparators, StringSplitOptions.RemoveEmptyEntries)
                If InputString.Length > 0 Then
                    Me.InputFilePath = InputString(0).Trim
                    Me.Database = InputString(1).Trim
                    Me.SQLServerName = InputString(2).Trim
                    Me.UserName = InputString(3).Trim
                    Me.Password = InputString(4).Trim
                    ' Text that does not parse leaves IsWindows False.
                    Boolean.TryParse(InputString(5).Trim, Me.IsWindows)
                    ReturnValue = True
                Else
                    ReturnValue = False
                    WriteToTaskConfigLog(Err.Number, "Provided command line parameters are incorrect,cannot proceed to task generation", DEFAULT_NODE, "GetInputParamtersFromCLI")
                End If
            Else
                ' Needs at least two pieces, and reads the SQL fields only when there are six or
                ' more. CBool, unlike TryParse, throws on text it cannot convert; the error is
                ' caught and logged below.
                MDBInputString = InputCommandInput.Split(Me.CLISeparatorsMDB, StringSplitOptions.RemoveEmptyEntries)
                If MDBInputString.Length > 0 Then
                    Me.InputFilePath = MDBInputString(0)
                    Me.Database = MDBInputString(1).Trim
                    If MDBInputString.Length > 5 Then
                        Me.SQLServerName = MDBInputString(2).Trim
                        Me.UserName = MDBInputString(3).Trim
                        Me.Password = MDBInputString(4).Trim
                        Me.IsWindows = CBool(MDBInputString(5).Trim)
                    End If
                    ReturnValue = True
                Else
                    ReturnValue = False
                    WriteToTaskConfigLog(Err.Number, "Provided command line parameters are incorrect,cannot proceed to task generation", DEFAULT_NODE, "GetInputParamtersFromCLI")
                End If
            End If
            ' The flag follows the parsed Database. Any other value leaves it as it was.
            If Database = "MDB" Then
                Me.IsMDBExport = True
            ElseIf Database = "SQL" Then
                Me.IsMDBExport = False
            End If
        Catch ex As Exception
            WriteToTaskConfigLog(Err.Number, Err.Description, DEFAULT_NODE, "GetInputParamtersFromCLI")
            WriteToTaskConfigLog(Err.Number, "Provided command line parameters are incorrect,cannot proceed to task generation", DEFAULT_NODE, "GetInputParamtersFromCLI")
        End Try
        Return ReturnValue
    End Function
    Public Function SetInputsInConfigFile() As Boolean
        Dim ReturnValue As Boolean = False
        Try
            Dim SQLPrivateSettingXmlFolderPath As String
            ' Parsing runs first so ValidationRules sees the parsed values. AndAlso skips
            ' validation when parsing returns False, and nothing is written unless both pass.
            If GetInputParamtersFromCLI(Me.CLIInput) AndAlso ValidationRules() Then

                SQLPrivateSettingXmlFolderPath = IO.Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml")
                ' Receives the parsed Database, IsWindows, server and user name. The password goes
                ' only to AddProfile below.
                NTFSSecurityManagementSuiteCommon.mGlob.CheckandCreateDatabaseSettings(SQLPrivateSettingXmlFolderPath, Me.Database, Me.IsWindows, Me.SQLServerName, Me.UserName, 0, True, 30, True, "ShowAll", False, True, False, False)
                If Not Me.IsMDBExport Then
                    ' Reached only in SQL mode with both user name and password given, even when
                    ' Windows authentication is on.
                    If Not String.IsNullOrEmpty(Me.UserName) AndAlso Not String.IsNullOrEmpty(Me.Password) Then
                        NTFSSecurityManagementSuiteCommon.ProfileManagment.AddProfile(Me.UserName, Me.Password)
                    End If
                End If
                ReturnValue = True
            End If
        Catch ex As Exception
            ReturnValue = False
            WriteToTaskConfigLog(Err.Number, Err.Description, DEFAULT_NODE, "SetInputsInConfigFile")
        End Try
        Return ReturnValue
    End Function


    Public Function GetInputParamtersFromCLI(ByVal InputCommandInput As String) As Boolean
        ' Starts True, and only the Catch sets it False, so unknown or empty switches are ignored
        ' rather than rejected.
        Dim ReturnValue As Boolean = True
        Dim InputString As String()
        Dim SplitInputString() As String = {" /"}

        Try
            If Not String.IsNullOrEmpty(InputCommandInput) Then
                ' A switch is a "/" at the start or after a space, so a value such as a password
                ' may hold a "/" of its own.
                InputString = (" " & InputCommandInput).Split(SplitInputString, StringSplitOptions.RemoveEmptyEntries)
                ' Example: "/FP C:\in.xml /D SQL /SRV host /U sa /P a/b /SQLAM true" yields "FP
                ' C:\in.xml", "D SQL", "SRV host", "U sa", "P a/b" and "SQLAM true". A value
                ' containing " /" is cut at that point. Each branch needs text after its prefix,
                ' so a bare "/U" falls through and is ignored.
                For Each item As String In InputString
                    ' Switch order matters: a value like "/SRVHOST" would also start with "S";
                    ' "SRV" and "SQLAM" are kept distinct only by their full prefixes. "D" and
                    ' "FP" drop their switch characters, so "/D MDB" and "/DMDB" both give "MDB".
                    If item.StartsWith("FP", StringComparison.InvariantCultureIgnoreCase) AndAlso item.Length > 2 Then
                        Me.InputFilePath = item.Remove(0, 2).Trim
                    ElseIf item.StartsWith("D", StringComparison.InvariantCultureIgnoreCase) AndAlso item.Length > 2 Then
                        Me.Database = item.Remove(0, 1).Trim
                    ElseIf item.StartsWith("SRV", StringComparison.InvariantCultureIgnoreCase) AndAlso item.Length > 3 Then
                        Me.SQLServerName = item.Remove(0, 3).Trim
                    ElseIf item.StartsWith("U", StringComparison.InvariantCultureIgnoreCase) AndAlso item.Length > 1 Then
                        Me.UserName = item.Remove(0, 1).Trim
                    ElseIf item.StartsWith("P", StringComparison.InvariantCultureIgnoreCase) AndAlso item.Length > 1 Then
                        Me.Password = item.Remove(0, 1).Trim
                    ElseIf item.StartsWith("SQLAM", StringComparison.InvariantCultureIgnoreCase) AndAlso item.Length > 5 Then
                        Boolean.TryParse(item.Remove(0, 5).Trim, Me.IsWindows)
                    Else
                        ReturnValue = True
                    End If
                Next
            Else
                ReturnValue = True
            End If

            ' Runs before quotes are stripped, so /D "MDB" does not set the flag here.
            ' ValidationRules sets it afterwards from the cleaned value.
            If Database = "MDB" Then
                Me.IsMDBExport = True
            ElseIf Database = "SQL" Then
                Me.IsMDBExport = False
            End If
            RemoveSpecialCharacters()
        Catch ex As Exception
            ReturnValue = False
            WriteToTaskConfigLog(Err.Number, Err.Description, DEFAULT_NODE, "GetInputParamtersFromCLI")
            WriteToTaskConfigLog(Err.Number, "Provided command line parameters are incorrect,cannot proceed to task generation", DEFAULT_NODE, "GetInputParamtersFromCLI")
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Removes every double-quote character from the five text fields and trims the result. For
    ''' example, the item P "my pass" becomes my pass, and inner spaces are kept. A failure is only
    ''' logged, leaving the fields as they stand.
    ''' </summary>
    Public Sub RemoveSpecialCharacters()
        Try
            If Me.Password.Contains(Chr(34)) Then
                Me.Password = Me.Password.Replace(Chr(34), "").Trim
            End If
            If Me.UserName.Contains(Chr(34)) Then
                Me.UserName = Me.UserName.Replace(Chr(34), "").Trim
            End If
            If Me.SQLServerName.Contains(Chr(34)) Then
                Me.SQLServerName = Me.SQLServerName.Replace(Chr(34), "").Trim
            End If
            If Me.Database.Contains(Chr(34)) Then
                Me.Database = Me.Database.Replace(Chr(34), "").Trim
            End If
            If Me.InputFilePath.Contains(Chr(34)) Then
                Me.InputFilePath = Me.InputFilePath.Replace(Chr(34), "").Trim
            End If
        Catch ex As Exception
            WriteToTaskConfigLog(Err.Number, Err.Description, DEFAULT_NODE, "RemoveSpecialCharacters")
        End Try
    End Sub
End Class
