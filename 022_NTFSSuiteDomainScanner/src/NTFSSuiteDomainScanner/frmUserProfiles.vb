' Lists saved user/group scan profiles and lets the user create, edit, preview and delete them,
' all through one UserProfileInfo object that the form holds and hands to each child dialog.
' ReLoadProfiles fills the list box: it reads profile names through AppHelpers, passes them to
' LoadExistingProfiles and then runs EnableButtons. A fixed placeholder line stands in for an
' empty list and keeps the Delete, Preview and Edit buttons disabled. Before a create or edit
' dialog opens, ResetPreviousItems clears the shared object so that fields from the last profile
' do not carry over. Two pairs of copy methods move profile rows from the Access tables into
' prefixed SQL Server tables: each reads the rows into a DataTable and then bulk-copies it.
Imports NTFSSecurityManagementSuiteCommon
Imports System.Data.SqlClient
Imports ComputerBrowser

Namespace NTFSSuiteDomainScanner
Public Class frmUserProfiles

#Region "Decalarations"

    ''' <summary>
    ''' Passed as the module name to every AppHelpers.WriteToLogFile call in this form.
    ''' </summary>
    Public Const MODULE_NAME As String = "frmUserProfiles"""
    ''' <summary>
    ''' Settings object shared with frmAccountProfile and filled from the database.
    ''' ResetPreviousItems and the edit paths write into it, and every error handler reads the log
    ''' file name from it, so it must be set before any handler runs.
    ''' </summary>
    Private mobjUserProfileInfo As UserProfileInfo
    ''' <summary>
    ''' Caption for the message boxes; the edit paths build the same text literally into their
    ''' dialog titles.
    ''' </summary>
    Public Const CAPTION As String = "Scan Profile (Users/Groups)"

#End Region

#Region "Private Events"

    ''' <summary>
    ''' Selects the first entry if the list was filled before the form loaded, otherwise inserts the
    ''' placeholder line, then sets button states from whatever ends up selected.
    ''' </summary>
    Private Sub frmListScanProfile_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If lstProfiles.Items.Count > 0 Then
            lstProfiles.SelectedIndex = 0
        End If
        If lstProfiles.Items.Count = 0 Then
            lstProfiles.Items.Add("No profiles available. Please Click New to create a profile...")
            lstProfiles.SelectedIndex = 0
        End If
        EnableButtons()
    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Set and Get UserProfileInfo object
    ''' </summary>
    ''' <value>As UserProfileInfo object</value>
    ''' <remarks></remarks>
    Public Property UserProfileInfoObject() As UserProfileInfo
        Get
            Return mobjUserProfileInfo
        End Get
        Set(ByVal value As UserProfileInfo)
            mobjUserProfileInfo = value
        End Set
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Sets the enable and disable property of Delete, Preview and Edit buttons
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub EnableButtons()
        ' Buttons stay disabled unless the selected item is a real profile name. The placeholder
        ' is recognised by exact text comparison, so this literal must match the one added in the
        ' load methods.
        Dim blnEnableButtons As Boolean = False
        Try

            ' Guarantees at least one item, so the SelectedItem check below has something to read.
            If lstProfiles.Items.Count = 0 Then
                lstProfiles.Items.Add("No profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
            End If
            If (lstProfiles.Items.Count > 0) Then
                If (lstProfiles.SelectedItem.ToString() = "No profiles available. Please Click New to create a profile...") Then
                    blnEnableButtons = False
                Else
                    blnEnableButtons = True
                End If
            End If

            cmdDelete.Enabled = blnEnableButtons
            cmdPreview.Enabled = blnEnableButtons
            cmdEdit.Enabled = blnEnableButtons
        Catch ex As Exception
            ' Errors are only logged; the buttons keep whatever state they had before the failure.
            AppHelpers.WriteToLogFile(Me.UserProfileInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "EnableButtons", String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Loa Dafor Existing Profiles
    ''' </summary>
    ''' <param name="VarProfile"></param>
    ''' <remarks></remarks>
    Public Sub LoadExistingProfiles(ByVal VarProfile As List(Of String))
        Try
            Dim objProfiles As String = Nothing
            ' Replaces the previous contents; names are added in the order given, with duplicates
            ' kept as separate entries.
            lstProfiles.Items.Clear()
            For Each objProfiles In VarProfile
                lstProfiles.Items.Add(objProfiles)
            Next
            ' An empty source list yields the single placeholder entry, which EnableButtons then
            ' treats as no selection.
            If lstProfiles.Items.Count = 0 Then
                lstProfiles.Items.Add("No profiles available. Please Click New to create a profile...")
                lstProfiles.SelectedIndex = 0
            End If

            ' Selecting index 0 again covers the non-empty case, so the first entry ends up
            ' selected after a successful load.
            If (lstProfiles.Items.Count) > 0 Then
                lstProfiles.SelectedIndex = 0
            End If
        Catch ex As Exception
            AppHelpers.WriteToLogFile(Me.UserProfileInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "LoaDExistingProfiles", String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' New Button Click Event used to create a new profile.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdNew.Click
        Try
            ' Clearing the shared object first opens the dialog with OperationMode "0" and with no
            ' profile name, servers or accounts left from an earlier edit.
            ResetPreviousItems(Me.UserProfileInfoObject)

            ' The dialog is built from UserProfileInfoObject, the same instance that later methods
            ' read.
            Dim objfrmAccountProfile As New frmAccountProfile(Me.UserProfileInfoObject)

            objfrmAccountProfile.ShowDialog()

            ' A confirmation appears only for OK; any other result closes without a message.
            If objfrmAccountProfile.DialogResult = Windows.Forms.DialogResult.OK Then
                MessageBox.Show("Profile created successfully.", CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            objfrmAccountProfile = Nothing
            ' The list is reloaded whatever the dialog result, so a cancelled dialog simply
            ' redisplays the current names.
            Call ReLoadProfiles()
        Catch ex As Exception
            AppHelpers.WriteToLogFile(mobjUserProfileInfo.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CmdNew_Click", String.Empty)
        End Try
    End Sub
    ''' <summary>
    ''' Creates New account profile to scanning independently groups/users only(outside LoadGroupMembers schedule)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CreateNewAccountProfile(ByRef strNewProfileName As String)
        ' strNewProfileName is written only when the dialog returns OK; on cancel or error the
        ' caller's value is left untouched. Because ProfileName was reset to empty just before, an
        ' OK result hands back whatever name the dialog left in the shared object.
        Try
            ResetPreviousItems(Me.UserProfileInfoObject)
            Dim objfrmAccountProfile As New frmAccountProfile(Me.UserProfileInfoObject)

            If objfrmAccountProfile.ShowDialog() = Windows.Forms.DialogResult.OK Then
                strNewProfileName = Me.UserProfileInfoObject.ProfileName
            End If
            objfrmAccountProfile = Nothing
            Call ReLoadProfiles()
        Catch ex As Exception
            AppHelpers.WriteToLogFile(mobjUserProfileInfo.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CreateNewAccountProfile", String.Empty)
        End Try
    End Sub


    ''' <summary>
    ''' Edit Profile
    ''' </summary>
    ''' <param name="profileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function EditProfile(ByVal profileName As String) As Boolean
        Dim objUserAccountDetails As New Dictionary(Of String, List(Of String))
        ' The result is True only when a non-empty name is given and the dialog closes with OK. An
        ' empty name, a cancel or any exception returns False.
        Dim blnEditProfile As Boolean = False
        Try
            If Not String.IsNullOrEmpty(profileName) Then
                ' Reset has to come first so that the loaded accounts and details are the only
                ' data in the shared object; reversing the order would wipe them.
                ResetPreviousItems(Me.UserProfileInfoObject)

                'Getting existing profile details from DB
                AppHelpers.GetUserProfileSavedAccounts(profileName, Me.UserProfileInfoObject.DatabasePath, objUserAccountDetails, Me.UserProfileInfoObject.ErrorLogFileName)

                'Loading data into UserProfileInfo object
                Me.UserProfileInfoObject.SelectedUserAccounts = objUserAccountDetails
                ' Mode "1" is what the edit paths set, while ResetPreviousItems sets "0" for the
                ' create paths.
                Me.UserProfileInfoObject.OperationMode = CStr(1)
                ' The name is set before the details load, and GetSavedUserProfilesDetails
                ' receives the object itself, so any fields it fills overwrite the values set
                ' here.
                Me.UserProfileInfoObject.ProfileName = profileName

                'Loading Profiles Details
                AppHelpers.GetSavedUserProfilesDetails(profileName, Me.UserProfileInfoObject.DatabasePath, Me.UserProfileInfoObject, Me.UserProfileInfoObject.ErrorLogFileName)

                'Creating account profile form
                Dim objfrmAccountProfile As New frmAccountProfile(Me.UserProfileInfoObject)
                ' Title example: for a profile named Sales this gives "Scan Profile
                ' (Users/Groups)- Sales", with the single space only after the dash.
                objfrmAccountProfile.Text = "Scan Profile (Users/Groups)" & "-" & Space(1) & profileName
                Dim varResult As DialogResult = objfrmAccountProfile.ShowDialog()
                If varResult = DialogResult.OK Then
                    blnEditProfile = True
                End If
                'Releasing form object
                objfrmAccountProfile = Nothing
            End If
        Catch ex As Exception
            AppHelpers.WriteToLogFile(mobjUserProfileInfo.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "EditProfile", String.Empty)
        End Try
        Return blnEditProfile
    End Function
    ''' <summary>
    ''' Resets Previous Items in object 
    ''' </summary>
    ''' <param name="objUserProfileInfoObject"></param>
    ''' <remarks></remarks>
    Public Sub ResetPreviousItems(ByVal objUserProfileInfoObject As UserProfileInfo)
        ' Restores the defaults used for a new profile: all three account kinds included,
        ' user-type scan mode, empty names, and server and account collections cleared in place
        ' rather than replaced. Exceptions are swallowed with no log entry, so a failure part-way
        ' leaves earlier fields reset and later ones untouched.
        Try
            objUserProfileInfoObject.IsGlobalGroup = True
            objUserProfileInfoObject.IsLocalGroup = True
            objUserProfileInfoObject.IsUserAccount = True
            objUserProfileInfoObject.OperationMode = CStr(0)
            objUserProfileInfoObject.ProfileName = String.Empty
            objUserProfileInfoObject.ScanProfileMode = UserProfileInfo.ProfileType.UserType
            objUserProfileInfoObject.SelectedScanProfileName = String.Empty
            objUserProfileInfoObject.SelectedServers.Clear()
            objUserProfileInfoObject.SelectedUserAccounts.Clear()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the list from the database and refreshes the buttons. It has no error handler of
    ''' its own, so a failure propagates to the calling event handler, which logs it.
    ''' </summary>
    Public Sub ReLoadProfiles()
        Dim objProfiles As New List(Of String)
        ''Loading Existing profile.
        AppHelpers.GetUserSavedProfileListFromDB(Me.UserProfileInfoObject.DatabasePath, objProfiles, Me.UserProfileInfoObject.ErrorLogFileName)
        Call LoadExistingProfiles(objProfiles)
        Call EnableButtons()
    End Sub

    ''' <summary>
    ''' Copies every row of the Access details table into the prefixed SQL Server details table, and
    ''' does nothing unless the back end is SQL Server. The target table is passed to
    ''' mGlob.ZapSQLTable before the source is read; the rows are then buffered in a DataTable and
    ''' handed to CopyToUserSavedProfileDetails.
    ''' </summary>
    Private Sub CopyUserSavedProfileDetails()

        Dim recSource As Object = Nothing
        Dim conDB As Object = Nothing
        Dim strSelect As String = Nothing
        Dim blnRetVal As Boolean = False
        Dim blnSyncUserProfile As Boolean = False
        Dim dtUserGroupSchedules As New DataTable
        Dim drSource As DataRow = Nothing
        ' The column names equal the Access field names, so each field can be stored by name
        ' below. Their order matters because SqlBulkCopy with no column mappings matches source
        ' and destination columns by position.
        Dim ProfileName As New DataColumn("Profile Name", System.Type.GetType("System.String"))
        Dim ProfileType As New DataColumn("Profile Type", System.Type.GetType("System.Int32"))
        Dim ScanProfileName As New DataColumn("Scan Profile Name", System.Type.GetType("System.String"))
        Dim AccountName As New DataColumn("Account Name", System.Type.GetType("System.String"))
        Dim AccountType As New DataColumn("Account Type", System.Type.GetType("System.String"))
        Dim HostName As New DataColumn("Host Name", System.Type.GetType("System.String"))

        Try

            dtUserGroupSchedules.Columns.Add(ProfileName)
            dtUserGroupSchedules.Columns.Add(ProfileType)
            dtUserGroupSchedules.Columns.Add(ScanProfileName)
            dtUserGroupSchedules.Columns.Add(AccountName)
            dtUserGroupSchedules.Columns.Add(AccountType)
            dtUserGroupSchedules.Columns.Add(HostName)

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                mGlob.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "SCPRUSERtblUserSavedProfileDetails]", Me.UserProfileInfoObject.DatabasePath)
                strSelect = "SELECT * FROM [tblUserSavedProfileDetails]"
                ' recSource holds the ADODB connection here and conDB the recordset; both are
                ' late-bound Object variables, so member calls on them resolve at run time.
                recSource = CreateObject("ADODB.Connection")
                ' The rows are read from the Access file at MDBDatabasePath and written to the
                ' database at DatabasePath.
                blnRetVal = mGlob.OpenConnection(recSource, Me.UserProfileInfoObject.MDBDatabasePath)
                If blnRetVal = True Then
                    conDB = CreateObject("ADODB.Recordset")
                    blnSyncUserProfile = mGlob.OpenRecordSet(conDB, strSelect, recSource)
                    If blnSyncUserProfile Then
                        Do While Not (conDB.EOF)
                            drSource = dtUserGroupSchedules.NewRow()
                            ' Each field is stored under its own name, so a source field whose
                            ' name has no matching column raises an exception, which ends the copy
                            ' and is only logged.
                            For i As Integer = 0 To conDB.Fields.Count - 1
                                drSource(conDB.Fields.Item(i).Name) = conDB.Fields(i).Value
                            Next
                            dtUserGroupSchedules.Rows.Add(drSource)
                            conDB.MoveNext()
                        Loop
                        ' The buffered rows are written only after the whole recordset has been
                        ' read.
                        CopyToUserSavedProfileDetails(dtUserGroupSchedules)
                        mGlob.CloseRecordset(conDB, True)
                    End If
                    mGlob.CloseConnection(recSource)
                End If
                'Mode sql end here
            End If
        Catch ex As Exception
            AppHelpers.WriteToLogFile(Me.UserProfileInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CopyUserSavedProfileDetails")
        Finally
            recSource = Nothing
            conDB = Nothing
            blnRetVal = False
            blnSyncUserProfile = False 'Set default value (false)
            drSource = Nothing
            dtUserGroupSchedules = Nothing
            ProfileName = Nothing
            ProfileType = Nothing
            ScanProfileName = Nothing
            AccountName = Nothing
            AccountType = Nothing
            HostName = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Bulk-loads the buffered rows into the prefixed SQL details table over a connection opened
    ''' from DatabasePath. A Nothing or empty table writes nothing, although the connection is still
    ''' opened.
    ''' </summary>
    Private Sub CopyToUserSavedProfileDetails(ByVal dtLoadUserGroupSchedules As DataTable)
        Dim conSQL As SqlConnection = Nothing
        Dim blnRetVal As Boolean = False
        Try
            blnRetVal = mGlob.OpenSQLConnection(conSQL, Me.UserProfileInfoObject.DatabasePath)

            If Not IsNothing(dtLoadUserGroupSchedules) Then
                If dtLoadUserGroupSchedules.Rows.Count > 0 Then
                    'creating SqlBulkCopy object
                    Using sbc As SqlBulkCopy = New SqlBulkCopy(conSQL)
                        sbc.DestinationTableName = "[dbo].[" & ADConnectionManager.GetSQLTablesName() & "SCPRUSERtblUserSavedProfileDetails]"
                        ' Rows go to the server 50 at a time; for example, 120 rows are sent as
                        ' batches of 50, 50 and 20.
                        sbc.BatchSize = 50
                        sbc.WriteToServer(dtLoadUserGroupSchedules)
                    End Using
                End If
            End If

            mGlob.CloseSQLConnection(conSQL)
        Catch ex As Exception
            AppHelpers.WriteToLogFile(Me.UserProfileInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CopyToUserSavedProfileDetails")
        Finally
            conSQL = Nothing
            blnRetVal = False
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same pattern as CopyUserSavedProfileDetails for the profile header table. The
    ''' SQL copy is passed to ZapSQLTable, every Access row is buffered into a nine-column
    ''' DataTable, and CopyToUserSavedProfiles bulk-copies it.
    ''' </summary>
    Private Sub CopyUserSavedProfiles()
        Dim recSource As Object = Nothing
        Dim conDB As Object = Nothing
        Dim strSelect As String = Nothing
        Dim blnRetVal As Boolean = False
        Dim blnSyncUserProfile As Boolean = False
        Dim dtUserGroupSchedules As New DataTable
        Dim drSource As DataRow = Nothing
        Dim ProfileName As New DataColumn("Profile Name", System.Type.GetType("System.String"))
        Dim ProfileType As New DataColumn("Profile Type", System.Type.GetType("System.Int32"))
        Dim ScanProfileName As New DataColumn("Scan Profile Name", System.Type.GetType("System.String"))
        Dim Version As New DataColumn("Version", System.Type.GetType("System.String"))
        ' These Boolean columns receive the Access flag fields. Their names must match the Access
        ' field names for the by-name fill, and their positions must match the SQL column order
        ' for the positional bulk copy.
        Dim IsUserAccount As New DataColumn("Is UserAccount", System.Type.GetType("System.Boolean"))
        Dim IsLocalGroup As New DataColumn("Is LocalGroup", System.Type.GetType("System.Boolean"))
        Dim IsGlobalGroup As New DataColumn("Is GlobalGroup", System.Type.GetType("System.Boolean"))
        Dim HostName As New DataColumn("Host Name", System.Type.GetType("System.String"))
        Dim DomainName As New DataColumn("Domain Name", System.Type.GetType("System.String"))


        Try

            dtUserGroupSchedules.Columns.Add(ProfileName)
            dtUserGroupSchedules.Columns.Add(ProfileType)
            dtUserGroupSchedules.Columns.Add(ScanProfileName)
            dtUserGroupSchedules.Columns.Add(Version)
            dtUserGroupSchedules.Columns.Add(IsUserAccount)
            dtUserGroupSchedules.Columns.Add(IsLocalGroup)
            dtUserGroupSchedules.Columns.Add(IsGlobalGroup)
            dtUserGroupSchedules.Columns.Add(HostName)
            dtUserGroupSchedules.Columns.Add(DomainName)

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                mGlob.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "SCPRUSERtblUserSavedProfiles]", Me.UserProfileInfoObject.DatabasePath)
                strSelect = "SELECT * FROM [tblUserSavedProfiles]"
                recSource = CreateObject("ADODB.Connection")
                blnRetVal = mGlob.OpenConnection(recSource, Me.UserProfileInfoObject.MDBDatabasePath)
                If blnRetVal = True Then
                    conDB = CreateObject("ADODB.Recordset")
                    blnSyncUserProfile = mGlob.OpenRecordSet(conDB, strSelect, recSource)
                    If blnSyncUserProfile Then
                        Do While Not (conDB.EOF)
                            drSource = dtUserGroupSchedules.NewRow()
                            For i As Integer = 0 To conDB.Fields.Count - 1
                                drSource(conDB.Fields.Item(i).Name) = conDB.Fields(i).Value
                            Next
                            dtUserGroupSchedules.Rows.Add(drSource)
                            conDB.MoveNext()
                        Loop
                        CopyToUserSavedProfiles(dtUserGroupSchedules)
                        mGlob.CloseRecordset(conDB, True)
                    End If
                    mGlob.CloseConnection(recSource)
                End If
                'Mdoe sql end here
            End If
        Catch ex As Exception
            AppHelpers.WriteToLogFile(Me.UserProfileInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CopyUserSavedProfiles")
        Finally
            recSource = Nothing
            conDB = Nothing
            blnRetVal = False
            blnSyncUserProfile = False 'Set default value (false)
            drSource = Nothing
            dtUserGroupSchedules = Nothing
            ProfileName = Nothing
            ProfileType = Nothing
            ScanProfileName = Nothing
            Version = Nothing
            IsUserAccount = Nothing
            IsLocalGroup = Nothing
            IsGlobalGroup = Nothing
            HostName = Nothing
            DomainName = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Matches CopyToUserSavedProfileDetails except for the destination, which is the prefixed
    ''' profiles table; the batch size of 50 splits large tables the same way.
    ''' </summary>
    Private Sub CopyToUserSavedProfiles(ByVal dtLoadUserGroupSchedules As DataTable)
        Dim conSQL As SqlConnection = Nothing
        Dim blnRetVal As Boolean = False
        Try
            blnRetVal = mGlob.OpenSQLConnection(conSQL, Me.UserProfileInfoObject.DatabasePath)

            If Not IsNothing(dtLoadUserGroupSchedules) Then
                If dtLoadUserGroupSchedules.Rows.Count > 0 Then
                    'creating SqlBulkCopy object
                    Using sbc As SqlBulkCopy = New SqlBulkCopy(conSQL)
                        sbc.DestinationTableName = "[dbo].[" & ADConnectionManager.GetSQLTablesName() & "SCPRUSERtblUserSavedProfiles]"
                        sbc.BatchSize = 50
                        sbc.WriteToServer(dtLoadUserGroupSchedules)
                    End Using
                End If
            End If

            mGlob.CloseSQLConnection(conSQL)
        Catch ex As Exception
            AppHelpers.WriteToLogFile(Me.UserProfileInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CopyToUserSavedProfiles")
        Finally
            conSQL = Nothing
            blnRetVal = False
        End Try
    End Sub
    ''' <summary>
    ''' Closes When Clicked
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

#End Region

#Region "Public Methods"


    ''' <summary>
    ''' Leaves the shared object Nothing. The handlers and their error logging read
    ''' UserProfileInfoObject, so callers using this constructor must set the property before
    ''' showing the form.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    '''<summary>
    ''' Creates the form for the given user profile details
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal objuserprof As UserProfileInfo)

        ' The object is stored before InitializeComponent, so it is already available when the
        ' Load handler later runs.
        Me.UserProfileInfoObject = objuserprof
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Delete Profile from Profile Manager 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try
            ' These checks do not exclude the placeholder line; EnableButtons keeps the button
            ' disabled while the placeholder is selected.
            If lstProfiles.Items.Count > 0 AndAlso Not lstProfiles.SelectedItem Is Nothing AndAlso Not String.IsNullOrEmpty(lstProfiles.SelectedItem.ToString()) Then

                ' Only a Yes answer deletes. On No the list is left as it is, but the button
                ' states are still refreshed below.
                If MessageBox.Show("Do you want to delete profile" & Space(1) & "'" & lstProfiles.SelectedItem.ToString() & "'?", CAPTION, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                    'Delete from Database
                    DeleteProfileFromDB(Me.UserProfileInfoObject.DatabasePath, lstProfiles.SelectedItem.ToString(), Me.UserProfileInfoObject.ErrorLogFileName)

                    ' With SQL Server as back end, the Access file at MDBDatabasePath is cleaned
                    ' as well. The global back-end flag is switched to MSAccess for that call so
                    ' DeleteProfileFromDB takes its Access branch with unprefixed table names,
                    ' then switched back; any code reading the flag meanwhile sees MSAccess.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        'delete MDB Database tables too
                        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
                        DeleteProfileFromDB(Me.UserProfileInfoObject.MDBDatabasePath, lstProfiles.SelectedItem.ToString(), Me.UserProfileInfoObject.ErrorLogFileName)
                        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
                    End If
                    ' Reloading reads the names again, so the deleted profile drops out and the
                    ' first remaining entry, or the placeholder, is selected.
                    Call ReLoadProfiles()
                End If
            End If
            Call EnableButtons()
        Catch ex As Exception
            AppHelpers.WriteToLogFile(Me.UserProfileInfoObject.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "SaveProfileInDB")
        End Try
    End Sub

    ''' <summary>
    ''' Deleting selected profile from db (here we have to deal with the original profile type too)
    ''' </summary>
    ''' <param name="strDBName">Holds the DB name</param>
    ''' <param name="strProfileName">Holds the profile name</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function DeleteProfileFromDB(ByVal strDBName As String, ByVal strProfileName As String, ByVal strErrorLogFile As String) As Boolean
        ' Uses On Error rather than Try: any error jumps to ErrorHandler, which logs it and
        ' resumes at ExitandClose so the cleanup still runs.
        On Error GoTo ErrorHandler
        Dim conDB As Object = Nothing
        Dim conProfiles As Object = Nothing
        Dim blnRetVal As Boolean = False
        Dim blnIsDBOpen As Boolean = False
        Dim blnRecSetOpen As Boolean = False
        Dim strTableName As String = String.Empty
        Dim strTableName1 As String = String.Empty

        ' The global back-end flag picks both the connection helper and the table names: plain
        ' Access names, or for SQL Server names with the GetSQLTablesName prefix plus SCPRUSER.
        ' For example, with prefix X the details table becomes
        ' [XSCPRUSERtblUserSavedProfileDetails].
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            'Deleting from mdb
            blnIsDBOpen = mGlob.OpenConnection(conDB, strDBName)
            strTableName = "[tblUserSavedProfileDetails]"
            strTableName1 = "[tblUserSavedProfiles]"
        Else
            'Deleting from mdf
            blnIsDBOpen = mGlob.OpenDBConnectionEx(conDB, strDBName)
            strTableName = "[" & ADConnectionManager.GetSQLTablesName() & "SCPRUSERtblUserSavedProfileDetails]"
            strTableName1 = "[" & ADConnectionManager.GetSQLTablesName() & "SCPRUSERtblUserSavedProfiles]"
        End If

        ' Nothing is deleted when the connection fails to open.
        If blnIsDBOpen Then

            ' Detail rows are removed before the profile row, both matched on [Profile Name], with
            ' the name embedded in the statement text through mGlob.Quotes.
            conDB.Execute("DELETE FROM " & strTableName & " WHERE [Profile Name] = " & mGlob.Quotes(strProfileName), , mGlob.adExecuteNoRecords)
            conDB.Execute("DELETE FROM " & strTableName1 & " WHERE [Profile Name] = " & mGlob.Quotes(strProfileName), , mGlob.adExecuteNoRecords)

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(conDB)
            Else
                mGlob.CloseDBConnectionEx(conDB)
            End If
        End If
ExitandClose:
        DeleteProfileFromDB = blnRetVal
        ' Cleanup checks each handle against Nothing and closes it with the helper that matches
        ' the current back end.
        If Not conProfiles Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseRecordset(conProfiles, True)
            Else
                mGlob.CloseRecordsetEx(conProfiles)
            End If
        End If
        If Not conDB Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mGlob.CloseConnection(conDB)
            Else
                mGlob.CloseDBConnectionEx(conDB)
            End If
        End If
        Exit Function
ErrorHandler:
        ' The log file name is optional here; when mGlob.ISEmpty reports it empty, the error is
        ' dropped without a log entry.
        If Not mGlob.ISEmpty(strErrorLogFile) Then
            AppHelpers.WriteToLogFile(strErrorLogFile, Err.Number, Err.Description, MODULE_NAME, "SaveProfileInDB")
        End If
        blnRetVal = False
        Resume ExitandClose
    End Function
    ''' <summary>
    ''' Preview selected profile details
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CmdPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        Dim objUserAccountDetails As New Dictionary(Of String, List(Of String))
        Dim objAccountPreview As PreviewProfileForm = Nothing

        Try
            ' Reads the saved accounts into a local dictionary and never touches
            ' UserProfileInfoObject, so previewing does not disturb the shared object that the
            ' create and edit dialogs use.
            If lstProfiles.Items.Count > 0 AndAlso Not lstProfiles.SelectedItem Is Nothing AndAlso Not String.IsNullOrEmpty(lstProfiles.SelectedItem.ToString()) Then
                'Getting existing profile details from DB
                AppHelpers.GetUserProfileSavedAccounts(lstProfiles.SelectedItem.ToString(), Me.UserProfileInfoObject.DatabasePath, objUserAccountDetails, Me.UserProfileInfoObject.ErrorLogFileName)

                objAccountPreview = New PreviewProfileForm
                ' Title example: a profile named Sales gives "Preview - Sales".
                objAccountPreview.Text = "Preview -" & Space(1) & lstProfiles.SelectedItem.ToString()
                objAccountPreview.LoadSelectedUserAccounts(objUserAccountDetails, lstProfiles.SelectedItem.ToString())
                objAccountPreview.ShowDialog()
                objAccountPreview = Nothing
            End If
        Catch ex As Exception
            AppHelpers.WriteToLogFile(mobjUserProfileInfo.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CmdNew_Click", String.Empty)
        Finally
            ' The Finally block also clears the reference when an exception skipped the assignment
            ' above.
            objAccountPreview = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Edit selected profile details
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Dim objUserAccountDetails As New Dictionary(Of String, List(Of String))

        Try
            ' Runs the same sequence as EditProfile, taking the name from the selected list entry:
            ' reset, load accounts, set edit mode and name, load details, then open the dialog.
            If lstProfiles.Items.Count > 0 AndAlso Not lstProfiles.SelectedItem Is Nothing AndAlso Not String.IsNullOrEmpty(lstProfiles.SelectedItem.ToString()) Then
                ResetPreviousItems(Me.UserProfileInfoObject)

                'Getting existing profile details from DB
                AppHelpers.GetUserProfileSavedAccounts(lstProfiles.SelectedItem.ToString(), Me.UserProfileInfoObject.DatabasePath, objUserAccountDetails, Me.UserProfileInfoObject.ErrorLogFileName)

                'Loading data into UserProfileInfo object
                Me.UserProfileInfoObject.SelectedUserAccounts = objUserAccountDetails
                Me.UserProfileInfoObject.OperationMode = CStr(1)
                Me.UserProfileInfoObject.ProfileName = lstProfiles.SelectedItem.ToString()

                'Loading Profiles Details
                AppHelpers.GetSavedUserProfilesDetails(lstProfiles.SelectedItem.ToString(), Me.UserProfileInfoObject.DatabasePath, Me.UserProfileInfoObject, Me.UserProfileInfoObject.ErrorLogFileName)

                'Creating account profile form
                Dim objfrmAccountProfile As New frmAccountProfile(Me.UserProfileInfoObject)
                objfrmAccountProfile.Text = "Scan Profile (Users/Groups)" & "-" & Space(1) & lstProfiles.SelectedItem.ToString()
                Dim varResult As DialogResult = objfrmAccountProfile.ShowDialog()
                If varResult = DialogResult.OK Then
                    ' The list is not reloaded after editing, so the entry keeps the name it
                    ' already displayed.
                    MessageBox.Show("'" & lstProfiles.SelectedItem.ToString() & "'" & Space(1) & "has been updated.", CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                'Releasing form object
                objfrmAccountProfile = Nothing
            End If
        Catch ex As Exception
            AppHelpers.WriteToLogFile(mobjUserProfileInfo.ErrorLogFileName, Err.Number, Err.Description, MODULE_NAME, "CmdNew_Click", String.Empty)
        End Try
    End Sub


#End Region

End Class
End Namespace
