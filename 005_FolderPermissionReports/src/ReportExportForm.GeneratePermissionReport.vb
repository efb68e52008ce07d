Imports NTFSSecurityManagementSuiteCommon
Partial Friend Class ReportExportForm
	Inherits System.Windows.Forms.Form

    Private _dataHandler As New NTFSAuditorManager.DataHandler

    Private _evaluationComputers As New Dictionary(Of String, String)

    Private _dbConnection As OleDb.OleDbConnection

    Public Sub New()
        InitializeComponent()
    End Sub

    '----------------------------------------------------------------------------------------------
    ' Synthèse : Charger la liste des dossiers partagés enregistrés pour le rapport et la tâche.
    '----------------------------------------------------------------------------------------------
    ' Variables et Parametres
    '   strReportID      : ID du rapport
    '   strTaskName      : Nom de la tâche programmée
    '   strDBPath        : Chemin de la base de données
    '   strPath          : Tableau retourné des chemins des dossiers partagés
    '   strTablePrefix   : Préfixe du nom de table (SQL Server)
    ' Retourner   : True si au moins un dossier a été trouvé, False autrement.
    '----------------------------------------------------------------------------------------------
    Private Function PrepareSharedFoldersList(ByVal strReportID As String, ByVal strTaskName As String, ByVal strDBPath As String, ByRef strPath As Object, ByVal strTablePrefix As String) As Boolean
        Dim blnReturnValue As Boolean
        Dim intIndex As Short
        Dim objCon As Object = Nothing
        Dim objRS As Object = Nothing
        Try
            ' BackEndDatabase 0 means the Jet OLE DB file at strDBPath. Any other value goes
            ' through the Ex helpers.
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objCon = CreateObject("ADODB.Connection")
                objCon.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + strDBPath)
            Else
                OpenDBConnectionEx(objCon, strDBPath)
            End If
            blnReturnValue = False
            ' A nonzero State means the connection opened. If it did not, the function returns
            ' False and strPath is left unchanged.
            If objCon.State Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRS = CreateObject("ADODB.Recordset")
                    ' 3 is adUseClient. A client cursor fetches every row, so RecordCount is known
                    ' before the loop.
                    objRS.CursorLocation = 3
                    ' 0 and 1 are adOpenForwardOnly and adLockReadOnly. The rows are only read
                    ' once, in order.
                    objRS.Open("Select [Folder Path] from [tblSharedFoldersList] where [ReportID] = " + Quotes(strReportID) + " And [TaskName] = " + Quotes(strTaskName), objCon, 0, 1)
                Else
                    ' The table name is the SQL tables name, then strTablePrefix, then
                    ' tblSharedFoldersList.
                    OpenRecordsetEx_WithLocation(objCon, objRS, "Select [Folder Path] from [" & ADConnectionManager.GetSQLTablesName() & strTablePrefix & "tblSharedFoldersList] where [ReportID] = " & Quotes(strReportID) & " And [TaskName] = " & Quotes(strTaskName), mGlob.CursorLocationEnum.adUseClient)
                End If
                If objRS.State Then
                    If Not objRS.EOF Then
                        ' RecordCount is only reliable because the cursor is client-side. With one
                        ' row the array is sized 0 to 0; an empty result leaves strPath as passed
                        ' and the function returns False.
                        strPath = New Object(objRS.recordcount - 1) {}
                        blnReturnValue = True
                    End If
                    intIndex = -1
                    Do While Not objRS.EOF
                        intIndex = intIndex + 1
                        ' intIndex is Short, so more than 32767 folder paths overflow.
                        strPath(intIndex) = objRS("Folder Path").Value
                        objRS.MoveNext()
                    Loop
                    objRS.Close()
                End If
                objCon.Close()
            End If
            Return blnReturnValue
        Catch ex As Exception
            ' The Catch has no Return, so the function returns False after logging.
            WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareSharedFoldersList", Nothing)
        Finally
            If objRS IsNot Nothing AndAlso objRS.State <> 0 Then objRS.Close()
            If objCon IsNot Nothing AndAlso objCon.State <> 0 Then objCon.Close()
            objRS = Nothing
            objCon = Nothing
        End Try
    End Function

#Region "Functions for MDB"
    ''' <summary>
    ''' If the connection is open, the first block closes it and sets it to Nothing. The second
    ''' block handles a connection that exists but is not open. A Nothing argument throws at the
    ''' State check, and that error is swallowed.
    ''' </summary>
    Public Sub CloseOLEDBConnection(ByRef dbConnection As OleDb.OleDbConnection)
        Try
            If dbConnection.State = ConnectionState.Open Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
            If ((Not dbConnection Is Nothing)) Then
                dbConnection.Close()
                dbConnection.Dispose()
                dbConnection = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub
    Public Function OpenOLEDBConnection(ByRef dbConnection As OleDb.OleDbConnection, ByVal DataSource As String) As Boolean
        Dim blnReturnStatus As Boolean = False
        Try
            ' The passed connection is replaced without being closed. Call CloseOLEDBConnection
            ' first if one is open.
            dbConnection = New OleDb.OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " + DataSource)
            dbConnection.Open()
            blnReturnStatus = True
        Catch ex As Exception
            ' The exception is discarded; callers only see False.
            blnReturnStatus = False
        End Try
        OpenOLEDBConnection = blnReturnStatus
    End Function
    '--------------------------------------------------------------------------------------------------
    ' Synthèse : Sauvegarder les données dans la table tblPermissions dans la base de données temporaire pour charger ultérieurement du CTRL
    '--------------------------------------------------------------------------------------------------
    ' Variables el Parametres
    '   objGrid     : format = dataGridView = la courante  DataGridView contenant les données source
    '   strReportID : Type de chaine = string sauvegarder l'ID du rapport pour définir les données à sauvegarder
    '   strDBPath   : Type de chaine = string pour l'emplacement du chemin où la base de données temporaire va être créée.
    ' Retourner la  : blnReturnValue -> True si success false autrement.
    '--------------------------------------------------------------------------------------------------
    Public Function SavePermissionDataInMDBForReportViwer(ByVal objGrid As DataGridView, ByVal strReportID As String, ByVal strDBPath As String) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim intReportNumber As Integer
        Dim blnReturnValue As Boolean
        Dim strSQLString As String
        Dim objCon As Object = Nothing
        Dim objRS As Object = Nothing
        Dim oldStr As String
        Dim totCol As Object

        ' The file name is fixed, so each call replaces the previous output in that folder.
        strDBPath = strDBPath & "\TempPermissionForPrint.ark"

        blnReturnValue = False

        Try
            'Supprimer la base de données temporaire si elle est déjà existant .....
            If Len(Dir(strDBPath)) Then Kill(strDBPath)

            'En récupérant le nom de colonnne de DataGridView .....
            oldStr = BuildColumnHeaderList(objGrid, True)

            'Pendant que le formatage extérieur de la création de table ....
            totCol = oldStr.Split(","c)

            If strReportID <> "" Then  'Il vérifie si ReportID soit parvenu ou pas ....
                ' "Report222" becomes "222" and is converted to Integer. An empty ID leaves intReportNumber at
                ' 0 and falls to the Else branch. A non-numeric remainder throws and is caught
                ' below, so both cases return False.
                intReportNumber = Replace(strReportID, "Report", "")
            End If

            ' Each report has its own column order and names, matching what the grid shows for
            ' that report. Report 213 adds a memo column, and 214, 215, 224 and 225 replace
            ' Security, Inherited and Apply To with memo columns.
            If intReportNumber = 222 Then  'Pour confier le Stocker les données dans la table tblPermission .....
                'Créer une table temp acompte appeler tblPermission .....
                strSQLString = "Create table [tblPermissions] ([User Name] Text(255), [Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf intReportNumber = 211 Then    'Pour confier le Stocker les données dans la table tblPermission .....
                'Créer une table temp acompte pour le rapport 211 .....
                strSQLString = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf intReportNumber = 223 Then    'Pour confier le Stocker les données dans la table tblPermission .....
                'Créer une table temp acompte pour le rapport 223 .....
                strSQLString = "Create table [tblPermissions] ([User name] Text(255), [Folder/File Name] Text(255), [Folder/File Type]  Text(35), [Folder/File Path] Text(255), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf intReportNumber = 212 Then     'Pour confier le Stocker les données dans la table tblPermission .....
                'Créer une table temp acompte pour le rapport 212 .....
                strSQLString = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User Name] Text(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf intReportNumber = 213 Then   'Pour confier le Stocker les données dans la table tblPermission .....
                'Créer une table temp acompte pour le rapport 213 .....
                strSQLString = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo)"
            ElseIf intReportNumber = 224 Then    'Pour confier le Stocker les données dans la table tblPermission .....
                'Créer une table temp acompte pour le rapport 224 .....
                strSQLString = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf intReportNumber = 214 Then    'Pour confier le Stocker les données dans la table tblPermission .....
                'Créer une table temp acompte pour le rapport 214 .....
                strSQLString = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf intReportNumber = 215 Then    'Pour confier le Stocker les données dans la table tblPermission .....
                'Créer une table temp acompte pour le rapport 215 .....
                strSQLString = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf intReportNumber = 225 Then    'Pour confier le Stocker les données dans la table tblPermission .....
                'Créer une table temp acompte pour le rapport 225 .....
                strSQLString = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            Else     'Ignorer les autres ID de rapport ....
                Exit Function
            End If

            If (CreateMDB(strDBPath)) = True Then  ' Si il creer une base avec ce path
                objCon = CreateObject("ADODB.Connection")
                objRS = CreateObject("ADODB.RecordSet")

                'Ouverture une connexion à la base de données.
                If OpenConnection(objCon, strDBPath) = True Then
                    ' 128 is adExecuteNoRecords, because CREATE TABLE returns no rows.
                    objCon.execute(strSQLString, , adExecuteNoRecords)

                    'Open recordset for  table.
                    If OpenRecordSet(objRS, "SELECT * FROM [tblPermissions] WHERE 1=2", objCon, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseServer) = True Then
                        'Boucler le contenu DataGridView .....
                        For j = 0 To objGrid.RowCount - 1
                            ' Err is cleared for each row so that the check after Update only sees
                            ' this row's error.
                            Err.Clear()
                            objRS.AddNew()
                            For i = 0 To objGrid.ColumnCount - 1
                                'Ici, j'utilise le nom de colonne pour fixer l'Objet Recordset .....
                                objRS(Trim(totCol(i))) = objGrid.Rows(j).Cells(i).Value
                            Next

                            objRS.Update()
                            If Err.Number Then
                                blnReturnValue = False
                                WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "frmBuiltinReport", "SaveInsightDataInMDBForReportViwer", "")
                                Exit For
                            End If
                        Next
                        blnReturnValue = True
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "frmBuiltinReport", "SavePermissionDataInMDBForReportViwer", "")
            blnReturnValue = False
        Finally
            CloseConnection(objCon)
            CloseRecordset(objRS, True)
            ' The result is assigned in Finally, so every path returns the current flag. This
            ' includes the early Exit Function for an unknown report ID.
            SavePermissionDataInMDBForReportViwer = blnReturnValue
        End Try
    End Function
#End Region

    '--------------------------------------------------------------------------------------------------
    ' Synthèse : Sauvegarde de données dans un Tableau DataTable  à charger ultérieurement par le contrôle de visualisation du rapport
    '--------------------------------------------------------------------------------------------------
    ' Variables et Parametres
    '   objGrid     : format = dataGridView  = l'affichage  courant DataGridView  contenant des données d'affichage
    '   ResultTable : format = Tableau DataTable à sauvegarder non seulement dérivée de l'objet DataGridView , mais oussi en tant que données du rapport.
    ' Retourner la : blnReturnValue -> True si la réussite false autrement
    '--------------------------------------------------------------------------------------------------
    Public Function SavePermissionDataInTableForReportViwer(ByVal objGrid As DataGridView, ByRef ResultTable As DataTable) As Boolean

        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim blnReturnValue As Boolean
        Dim headerCol As String
        Dim oldStr As String = String.Empty
        Dim totCol As Object
        Dim strCol As String
        Dim nRow As DataRow


        blnReturnValue = False

        Try
            'En récupérant les noms des colonnes de la vue grille....
            headerCol = BuildColumnHeaderList(objGrid, True)

            ' A grid with no columns yields Nothing. No columns or rows are added, and the
            ' function returns False.
            If headerCol IsNot Nothing Then
                'Pendant que le formatage extérieur de la création de table ....
                totCol = headerCol.Split(","c)

                'Créer un emplacement pour chaque nom de
                'colonne de DataGridView ....
                For Each strCol In totCol

                    ' Columns are added by name with the default String type. A name already in
                    ' the table throws DuplicateNameException, and the function returns False.
                    ResultTable.Columns.Add(strCol)
                Next

                'i.e, Boucler le contenu DataGridView ......
                For j = 0 To objGrid.RowCount - 1
                    Err.Clear()
                    nRow = ResultTable.NewRow 'Créer un nouveau DataRow
                    For i = 0 To objGrid.ColumnCount - 1
                        ' Cells are copied by index, so ResultTable must start with no columns.
                        ' Any column already present shifts every index.
                        nRow(i) = objGrid.Rows(j).Cells(i).Value
                    Next
                    ResultTable.Rows.Add(nRow) 'Ajouter ce DataRow pour & ou DataTable
                    If Err.Number Then
                        blnReturnValue = False
                        WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "frmBuiltinReport", "SaveInsightDataInTableForReportViwer", "")
                        Exit For
                    End If
                Next
                blnReturnValue = True
            End If

        Catch ex As Exception
            WriteToLogFile(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Err.Number, Err.Description, "frmExporter", "SavePermissionDataInTableForReportViewer", "")
            blnReturnValue = False
        Finally
            SavePermissionDataInTableForReportViwer = blnReturnValue
        End Try
    End Function

    ' Synthesis   : Prepares the Header for the Reports to be exported (in-process of getting exported through the Schedule Tasks)
    ' Remarks     : The passed DataGridView headers will be exported to the corresponding Report header creation process

    ' Parameters passed  :      
    '           Arguments
    '           o                  ->  Holds DataGridView for export 
    '           blnWithoutBrackets ->  If false every column name is enclosed in '[' and ']', otherwise the plain names are used
    ' Returns            :         ResultString -> Returns the Header (ie; the Column names of the DataGridView o separated by ',')
    '=====================================================================================
    Private Function BuildColumnHeaderList(ByRef o As DataGridView, Optional ByVal blnWithoutBrackets As Boolean = False) As String
        ' i is Short, so a grid with more than 32767 columns overflows.
        Dim i As Short
        Dim ResultString As String = Nothing
        ' With zero columns the result is Nothing, not an empty string.
        If o.ColumnCount > 0 Then
            ' With blnWithoutBrackets False, headers come out as "[A],[B]". With True they come
            ' out as "A,B".
            If Not blnWithoutBrackets Then
                'First appends the "[" to the header of the DataGridView (o) first column
                ResultString &= "[" & o.Columns(0).HeaderText & "]"
                'Then goes to continuing column name and current column header string.
                For i = 1 To (o.ColumnCount - 1) 'Pour Proncher  datagridView  On y rentre jusqu'au  dernier Column 
                    ResultString &= ",[" & o.Columns(i).HeaderText & "]"
                Next
            Else
                'Prepare the Header with the plain column names
                ResultString &= o.Columns(0).HeaderText
                For i = 1 To (o.ColumnCount - 1)
                    ResultString &= "," & o.Columns(i).HeaderText
                Next
            End If
        End If
        Return ResultString
    End Function


    '----------------------------------------------------------------------------------------------
    ' Synthèse : Générer un rapport de permissions des dossiers partagés lorsque le rapport est programmée.
    '----------------------------------------------------------------------------------------------
    ' Variables et Parametres
    '   strReportID  : Type de chaîne = string, ID de la référence du rapport effectué, variable pour Rapport attribué ID.
    '           Exemple -222-,-211-,-212-
    '
    '   strTaskName  : Type de chaîne = string, Taskname du programme d'exportation (qui est effectuée)
    '
    '   strDBPath    : Type de chaîne = string, Variable pour un chemin de la base des données
    '   
    '   strOutputPath    : Type de chaîne = string, Variable pour le chemin du retour de Rapport 
    ' 
    ' Retourner   : Pas de valeur de return pour cette méthode.
    '----------------------------------------------------------------------------------------------

    Private Sub GeneratePermissionReport(ByVal strReportID As String, ByVal strTaskName As String, ByVal strDBPath As String, ByVal strOutputPath As String)

        ' Every error is logged and resumes at the exit label, so this sub never raises to its
        ' caller.
        On Error GoTo CreateFolderPermissionReportError

        Dim blnCheck As Boolean = False
        Dim blnIncludeMembership As Boolean = False
        Dim blnIncludeSID As Boolean = False
        Dim strValidateShareFolders As String = System.String.Empty
        Dim strNTFSFullControl As String = System.String.Empty
        Dim strShareFolderPermission As String = System.String.Empty
        Dim strNTFSFullFolderPermission As String = System.String.Empty
        Dim strOwnerMapping As String = System.String.Empty
        Dim strOwnerMappingUser As String = System.String.Empty
        Dim strOwnerMappingGroup As String = System.String.Empty
        Dim strIncludeErrorDetails As String = System.String.Empty
        Dim blnValidationFailed As Boolean = False
        Dim blnExcludeInheritance As Boolean = False
        Dim strFilterString As String = System.String.Empty
        Dim strCustomFields As String = System.String.Empty
        Dim blnIncludeMember As Boolean = False
        Dim strUnknownAccounts As Boolean = False
        Dim strDisabledAccounts As Boolean = False
        Dim strExpiredAccounts As Boolean = False
        Dim blnIncludefilesOwner As Boolean = False
        'Pour stocker le rapport
        Dim objReports As Object
        Dim blnClearGrid As Boolean
        Dim intPathIndex As Integer
        Dim DBTable As String
        Dim strSQL As String

        Dim strPath() As Object

        GetFolderPermBuiltinReportLevelOptions(strDBPath, strReportID, blnCheck, _
                                               _dataHandler.Gstr_TableTimeStamp, blnIncludeMembership, _
                                               blnIncludeSID, strValidateShareFolders, strNTFSFullControl, strShareFolderPermission, _
                                               strNTFSFullFolderPermission, strOwnerMapping, strOwnerMappingUser, _
                                               strOwnerMappingGroup, False, "", "", "", _
                                               strIncludeErrorDetails, blnExcludeInheritance, strFilterString, strCustomFields, _
                                               blnIncludeMember, strUnknownAccounts, strDisabledAccounts, strExpiredAccounts, _
                                               blnIncludefilesOwner, strTaskName, True)
        ' Only the exact value "Y" turns validation on.
        If strValidateShareFolders = "Y" Then

            'Validator: Report task log
            ValidatorInfo.OpenValidatorStream = New IO.StreamWriter(ReportExportFolderPath("Validation Info.txt"), True)
            NTFSSecurityManagementSuiteCommon.mGlob.InitTaskLog(ReportExportFolderPath("Validation Info.txt"), ValidatorInfo.OpenValidatorStream)
            ValidatorInfo.OpenValidatorStream.WriteLine("Task Name: " & Me._taskName)
            ValidatorInfo.OpenValidatorStream.WriteLine("Validation started at: " & DateTime.Now.ToLocalTime().ToString())
            ValidatorInfo.OpenValidatorStream.WriteLine()

            Me.txtStatus.Text = "Validating share folder(s)..."

            Me.RunPermissionsReport(strReportID, strTaskName, strDBPath, strOutputPath, blnValidationFailed)

            ' The validation log is closed before the failure check, so it is complete even when
            ' generation stops.
            ValidatorInfo.OpenValidatorStream.WriteLine("Validation ended at: " & DateTime.Now.ToLocalTime().ToString())
            ValidatorInfo.OpenValidatorStream.Flush()
            ValidatorInfo.OpenValidatorStream.Close()

            If blnValidationFailed = True Then
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, "Report generation has been stopped, since validation of the input share folders resulted in error", "Schedule", "PrepareFolderPermissionreport")
                Exit Sub
            End If

            Me.txtStatus.Text = "Finishing share folder(s) validation..."

        End If


        'Obtient la liste des dossiers partagés du rapport à être exporté
        If Me.PrepareSharedFoldersList(strReportID, strTaskName, strDBPath, strPath, strOutputPath) = True Then

            ' Backend 0 uses the Jet file checked by CheckDb. Other backends use the schedule SQL
            ' check with the table timestamp loaded above.
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'Vérifie la base de données spécifiée ....
                _dataHandler.CheckDb("Reports")
            Else
                _dataHandler.CheckScheduleSQLDB("Reports", _dataHandler.Gstr_TableTimeStamp, "")
            End If

            'le rapport objet => Instancier
            objReports = New NTFSAuditorManager.Reports
            'L'objet du Gestionnaire de données => Passing à NTFSAuditorManager.Reports
            objReports.GObj_DataHandler = _dataHandler
            ' GStr_Tab must be set before Collect runs.
            _dataHandler.GStr_Tab = "Reports-" & strReportID

            'Initialiser le statut & FolderNome Windows handle pour l'exportation programmée

            objReports.PermissionsReportStatusWindowHandle = txtStatus.Handle.ToInt32
            objReports.PermissionsReportFolderNameWindowHandle = txtFolderName.Handle.ToInt32

            ' These settings are copied before the backend test below, which reads
            ' ADConnectionManager.BackEndDatabase rather than the form's value.
            ADConnectionManager.BackEndDatabase = BackEndDatabase
            ADConnectionManager.SQLServerName = SQLServerName
            ADConnectionManager.SQLServerUserName = SQLServerUserName
            ADConnectionManager.SQLServerUserPassword = SQLServerUserPassword
            ADConnectionManager.CurrentAuthMode = CurrentAuthMode

            ' Only these report IDs get the progress textboxes and the membership, SID, member and
            ' file-owner options. Other IDs such as 213 skip them.
            If strReportID = "Report214" Or strReportID = "Report215" Or strReportID = "Report224" Or strReportID = "Report225" Or _
               strReportID = "Report211" Or strReportID = "Report212" Or strReportID = "Report222" Or _
               strReportID = "Report223" Or strReportID = "Report210" Or strReportID = "Report219" Then
                objReports.ConnectionMGRObject = Nothing

                objReports.PermissionReportFolderTexbox_PowerExport = txtStatus
                objReports.PermissionReportFolderProcessingTexbox_PowerExport = txtFolderName
                objReports.IncludeMembership = blnIncludeMembership
                objReports.IncludeSID = blnIncludeSID
                objReports.IncludeMember = blnIncludeMember
                objReports.IncludefilesOwner = blnIncludefilesOwner

            End If

            'IncludeErrorDetails Property for NTFSAuditorManager.Reports Class
            Dim blnIncludeErrorDetails As Boolean = False

            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                ' The Jet option store holds the boolean as "True" and the other backends hold
                ' "-1". Any other text counts as False.
                blnIncludeErrorDetails = IIf(strIncludeErrorDetails = "True", True, False)
            Else '-- SQL OR Others
                blnIncludeErrorDetails = IIf(strIncludeErrorDetails = "-1", True, False)
            End If

            objReports.IncludeErrorDetails = blnIncludeErrorDetails
            objReports.ExcludeInheritance = blnExcludeInheritance
            objReports.FilterString = strFilterString
            objReports.CustomFields = strCustomFields
            objReports.UnknownAccounts = strUnknownAccounts
            objReports.DisabledAccounts = strDisabledAccounts
            objReports.ExpiredAccounts = strExpiredAccounts

            ' Collect receives the whole path array. Each path is then set on its own below before
            ' its query is read.
            objReports.Collect(strReportID, 0, False, Nothing, Nothing, Nothing, strPath, Nothing, Nothing, False, Nothing)

            'Récupérer le nom de table DB en fonction dépendant du choix de Backend(dbName ou SingleDBName)
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DBTable = _dataHandler.DbName("Reports")
            Else
                DBTable = _dataHandler.SingleSQLDbName("Reports")
            End If

            ' This point is only reached when PrepareSharedFoldersList returned True, so strPath
            ' holds at least one element.
            For intPathIndex = 0 To UBound(strPath)
                ' blnClearGrid is True only for index 0, so only the first entry passes True to FillDGrid.
                ' If that entry is blank, no filled path ever gets True.
                blnClearGrid = intPathIndex = 0
                ' Blank or whitespace entries are skipped, so they add nothing to the grid.
                If Not ISEmpty(Trim(strPath(intPathIndex))) Then
                    objReports.PutUNCFolderPathName(strPath(intPathIndex))
                    strSQL = objReports.Query
                    FillDGrid(_dataHandler.GGrid, objReports.Query, DBTable, objReports.GetGridHeader, False, blnClearGrid)
                    ' Only the last non-blank path's table name and query are kept.
                    _lastDbName = DBTable
                    _lastQuery = strSQL
                End If
            Next intPathIndex

            objReports = Nothing

        End If

CreateFolderPermissionReportExit:

        If IsNothing(strPath) = False Then
            strPath = Nothing
        End If

        objReports = Nothing
        Exit Sub

CreateFolderPermissionReportError:

        WriteToLogFile(ReportExportFolderPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), Err.Number, Err.Description, "Schedule", "PrepareFolderPermissionsReport", Nothing)
        If strValidateShareFolders = "Y" AndAlso ValidatorInfo.OpenValidatorStream IsNot Nothing Then ValidatorInfo.OpenValidatorStream.Close()
        ' Resuming at the exit label runs the cleanup after an error as well.
        Resume CreateFolderPermissionReportExit

    End Sub

#Region "Report texbox individual"

    Private Sub RefreshFolderNameText(ByVal sender As Object, ByVal e As EventArgs) Handles txtFolderName.TextChanged
        ' Refresh and DoEvents only run in automatic mode, so the textbox repaints during the long
        ' synchronous collection. DoEvents also processes queued input, so other handlers can run
        ' here.
        If _autoStart = True Then
            txtFolderName.Refresh()
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
    Private Sub RefreshStatusText(ByVal sender As Object, ByVal e As EventArgs) Handles txtStatus.TextChanged
        If _autoStart = True Then
            txtStatus.Refresh()
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

#End Region

End Class
