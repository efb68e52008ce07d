' Copies saved computer profile data from a file-based store into SQL Server tables, and keeps the
' Active Directory category checkboxes on the configuration form consistent. Each copy routine
' runs only when the backend is SQL Server. It first empties the matching SQL table. It then reads
' one source table through late-bound ADODB from the file located by mGlob.CurrentPath, loads the
' rows into an in-memory DataTable, and passes that table to CopyToSqlDb for a bulk insert. The
' checkbox click handlers ask for confirmation before workstation enumeration and switch Servers
' on when no category would otherwise be left checked.
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Application.UI
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmConfigurationSettings
    Inherits System.Windows.Forms.Form

#Region "Declaration"

    ''' <summary>
    ''' Every Catch block in this class passes this tag to WriteToLog. It is built by prefixing the
    ''' application's message caption.
    ''' </summary>
    Public MODULE_NAME As String = mVariables.GStr_MsgCap + "NTFSSecurityManagementSuite-Main-frmConfigurationSettings"
    Private _nodeKeys As List(Of String) = New List(Of String)
    Private _scratchText As String = String.Empty
    Private _pendingSelection As String = String.Empty
    Private WithEvents statusupdater As ProcessStatusUpdater = New ProcessStatusUpdater(False)
    Private _isInitialized As Boolean = False
#End Region
#Region "Methods"

#Region "Profile Saving details"

    ''' <summary>
    ''' Procedure to save profile saved details
    ''' </summary>
    Private Sub CopyComputerSavedProfileDetails()

        ' Both objects are typed Object, so calls such as EOF, Fields and MoveNext are resolved at
        ' run time against the ADODB COM objects.
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim BoolFlg_ConOpen As Boolean = False
        Dim BoolFlg_RecOpen As Boolean = False
        Dim SQL_String As String
        Dim SQLDBName As String = String.Empty
        Dim str_Path As String = String.Empty

        Dim dtProfileDetails As DataTable = New DataTable()
        Dim drProfileDetails As DataRow = Nothing

        Dim dcProfileName As DataColumn = New DataColumn("Profile Name", Type.GetType("System.String"))
        Dim dcProfileType As DataColumn = New DataColumn("Profile Type", Type.GetType("System.Int32"))
        Dim dcOSTypeMask As DataColumn = New DataColumn("OS Type Mask", Type.GetType("System.Int32"))
        Dim dcDomainName As DataColumn = New DataColumn("Domain Name", Type.GetType("System.String"))
        Dim dcHostName As DataColumn = New DataColumn("Host Name", Type.GetType("System.String"))
        Dim dcIPAddress As DataColumn = New DataColumn("IP Address", Type.GetType("System.String"))
        Dim dcDataSource As DataColumn = New DataColumn("Data Source", Type.GetType("System.String"))

        Try

            dtProfileDetails.Columns.Add(dcProfileName)
            dtProfileDetails.Columns.Add(dcProfileType)
            dtProfileDetails.Columns.Add(dcOSTypeMask)
            dtProfileDetails.Columns.Add(dcDomainName)
            dtProfileDetails.Columns.Add(dcHostName)
            dtProfileDetails.Columns.Add(dcIPAddress)
            dtProfileDetails.Columns.Add(dcDataSource)

            ' With any other backend the method does nothing and returns without logging.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                SQLDBName = ADConnectionManager.GetSQLDBName()
                ' Resolves the saved-profile file, which later serves as the ADODB connection
                ' source.
                str_Path = mGlob.CurrentPath("SavedProfiles.dat", True)

                'Delete the Datas in table 
                ReportHelpers.ZapSQLTable("[" + ADConnectionManager.GetSQLTablesName() + "SCPRCOMPtblSavedProfileDetails]", SQLDBName, "")

                ' The SQL table has already been emptied at this point, so if the file cannot be
                ' opened below, the destination stays empty and does not keep its older rows.
                SQL_String = "SELECT * FROM [tblSavedProfileDetails]"
                objConn = CreateObject("ADODB.Connection", "")

                BoolFlg_ConOpen = ReportHelpers.OpenConnection(objConn, str_Path)

                If BoolFlg_ConOpen = True Then
                    objRs = CreateObject("ADODB.Recordset", "")
                    ' A forward-only, read-only cursor is enough because each record is read once,
                    ' in order.
                    BoolFlg_RecOpen = ReportHelpers.OpenRecordSet(objRs, SQL_String, objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                    If BoolFlg_RecOpen = True Then
                        ' Every record becomes one DataRow, with each field copied by name. For
                        ' example, a source of three records yields three rows, and the loop ends
                        ' when EOF turns true after the third MoveNext.
                        While Not objRs.EOF
                            drProfileDetails = dtProfileDetails.NewRow()
                            For i As Integer = 0 To objRs.Fields.Count - 1
                                drProfileDetails.Item(objRs.Fields.Item(i).Name) = objRs.Fields(i).Value
                            Next
                            dtProfileDetails.Rows.Add(drProfileDetails)
                            objRs.MoveNext()
                        End While
                        ' This call runs even when no records were read; CopyToSqlDb then skips
                        ' the insert. The pieces "SCPRCOMP" and "tblSavedProfileDetails" combine
                        ' into the same table name that was emptied above.
                        CopyToSqlDb(dtProfileDetails, "tblSavedProfileDetails", "SCPRCOMP")
                        ReportHelpers.CloseRecordset(objRs, True)
                    End If

                    ' This is reached whether or not the recordset opened, so the file connection
                    ' is released in both cases.
                    ReportHelpers.CloseConnection(objConn)
                End If
            End If

        Catch ex As Exception
            ' Err is filled from the caught exception, so its number and description describe the
            ' failure. The close helpers here may receive objects that were never created if the
            ' exception came early.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CopyComputerSavedProfileDetails")
            ReportHelpers.CloseRecordset(objRs, True)
            ReportHelpers.CloseConnection(objConn)
        Finally
            ' Only references are released here; the actual closing happens in the Try and Catch
            ' paths.
            objConn = Nothing
            objRs = Nothing
            BoolFlg_ConOpen = False
            BoolFlg_RecOpen = False
            dtProfileDetails = Nothing
            SQLDBName = Nothing
            str_Path = Nothing
            drProfileDetails = Nothing
            dcProfileName = Nothing
            dcProfileType = Nothing
            dcOSTypeMask = Nothing
            dcDomainName = Nothing
            dcHostName = Nothing
            dcIPAddress = Nothing
            dcDataSource = Nothing
        End Try

    End Sub

#End Region

#Region "Profile saved details"

    ''' <summary>
    ''' Procedure to save profile details
    ''' </summary>
    Private Sub CopyComputerSavedProfiles()

        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim BoolFlg_ConOpen As Boolean = False
        Dim BoolFlg_RecOpen As Boolean = False
        Dim SQL_String As String
        Dim SQLDBName As String = String.Empty
        Dim str_Path As String = String.Empty

        Dim dtProfile As DataTable = New DataTable()
        Dim drProfile As DataRow = Nothing

        Dim dcProfileName As DataColumn = New DataColumn("Profile Name", Type.GetType("System.String"))
        Dim dcProfileType As DataColumn = New DataColumn("Profile Type", Type.GetType("System.Int32"))
        Dim dcVersion As DataColumn = New DataColumn("Version", Type.GetType("System.String"))
        Dim dcObsolete As DataColumn = New DataColumn("Obsolete", Type.GetType("System.Boolean"))

        Try
            dtProfile.Columns.Add(dcProfileName)
            dtProfile.Columns.Add(dcProfileType)
            dtProfile.Columns.Add(dcVersion)
            dtProfile.Columns.Add(dcObsolete)

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                SQLDBName = ADConnectionManager.GetSQLDBName()
                ' This reads the same SavedProfiles.dat source as CopyComputerSavedProfileDetails,
                ' but a different table within it.
                str_Path = mGlob.CurrentPath("SavedProfiles.dat", True)

                'Delete the Datas in table 
                ReportHelpers.ZapSQLTable("[" + ADConnectionManager.GetSQLTablesName() + "SCPRCOMPtblSavedProfiles]", SQLDBName, "")

                SQL_String = "SELECT * FROM [tblSavedProfiles]"

                objConn = CreateObject("ADODB.Connection", "")
                BoolFlg_ConOpen = ReportHelpers.OpenConnection(objConn, str_Path)

                If BoolFlg_ConOpen = True Then
                    objRs = CreateObject("ADODB.Recordset", "")
                    BoolFlg_RecOpen = ReportHelpers.OpenRecordSet(objRs, SQL_String, objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                    If BoolFlg_RecOpen = True Then
                        While Not objRs.EOF
                            drProfile = dtProfile.NewRow()
                            For i As Integer = 0 To objRs.Fields.Count - 1
                                drProfile.Item(objRs.Fields.Item(i).Name) = objRs.Fields(i).Value
                            Next
                            dtProfile.Rows.Add(drProfile)
                            objRs.MoveNext()
                        End While
                        ' The rows go to the table built from the tables prefix, "SCPRCOMP" and
                        ' "tblSavedProfiles", the one emptied above.
                        CopyToSqlDb(dtProfile, "tblSavedProfiles", "SCPRCOMP")
                        ReportHelpers.CloseRecordset(objRs, True)
                    End If
                    ReportHelpers.CloseConnection(objConn)
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CopyComputerSavedProfiles")
            ReportHelpers.CloseRecordset(objRs, True)
            ReportHelpers.CloseConnection(objConn)
        Finally
            objConn = Nothing
            objRs = Nothing
            BoolFlg_ConOpen = False
            BoolFlg_RecOpen = False
            dtProfile = Nothing
            SQLDBName = Nothing
            str_Path = Nothing
            drProfile = Nothing
            dcProfileName = Nothing
            dcProfileType = Nothing
            dcVersion = Nothing
            dcObsolete = Nothing
        End Try

    End Sub
#End Region

#Region "Saving into SQL DB"

    ''' <summary>
    ''' Procedure to copy data table to SQL Server database tables
    ''' </summary>
    Private Sub CopyToSqlDb(ByVal dtData As DataTable, ByVal TabName As String, ByVal ProfileName As String)

        Dim boolFlg_Isconnected As Boolean = False
        Dim sqlConn As SqlClient.SqlConnection = Nothing

        Try
            ' The connection targets the same database name that the callers used when emptying
            ' the destination table.
            boolFlg_Isconnected = ReportHelpers.OpenSQLConnection(sqlConn, ADConnectionManager.GetSQLDBName())

            ' When the table is Nothing or has no rows, only the connection is opened and closed.
            If Not IsNothing(dtData) Then
                If dtData.Rows.Count > 0 Then
                    'Bulk Insert 
                    Using BulkCp As New SqlClient.SqlBulkCopy(sqlConn)
                        ' The table name is the tables prefix followed by ProfileName and TabName.
                        ' For example, a prefix of "X" with "SCPRCOMP" and "tblSavedProfiles"
                        ' gives [dbo].[XSCPRCOMPtblSavedProfiles].
                        BulkCp.DestinationTableName = "[dbo].[" + ADConnectionManager.GetSQLTablesName() + ProfileName + TabName + "]"
                        ' Rows are sent to the server in groups of 50; a 120-row table goes as
                        ' batches of 50, 50 and 20.
                        BulkCp.BatchSize = 50
                        BulkCp.WriteToServer(dtData)
                    End Using
                End If
            End If

            ReportHelpers.CloseSQLConnection(sqlConn, False)

        Catch ex As Exception
            ' The failure is only logged. The caller is not informed and goes on to close its
            ' recordset as usual.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CopyToSQlDB")
            ReportHelpers.CloseSQLConnection(sqlConn, False)
        Finally
            sqlConn = Nothing
            boolFlg_Isconnected = False
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' A click on the button shows an informational tooltip anchored to it.
    ''' </summary>
    Private Sub ShowSqlOptionTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProfileActionButton.Click

        With ToolTipHelper
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = System.Drawing.Color.AliceBlue
            .Show("SQL Server option is not applicable to NTFS Security Manager module", Me.ProfileActionButton)
        End With

    End Sub

    ''' <summary>
    ''' Resting the pointer on the button deactivates the tooltip, so the tip shown by a click
    ''' disappears. The next click sets Active back to True.
    ''' </summary>
    Private Sub HideToolTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProfileActionButton.MouseHover
        ToolTipHelper.Active = False
    End Sub

    ''' <summary>
    ''' Handlers raised by Click run after the CheckBox has already toggled, so Checked here is the
    ''' new state. The prompt appears only when the box has just been checked, and a No answer
    ''' clears it again.
    ''' </summary>
    Private Sub ConfirmWorkstationEnumeration()

        Dim msgResult As DialogResult

        If WorkstationsCheckBox.Checked = True Then
            msgResult = MessageBox.Show("Are you sure you want to enumerate workstations?" + vbCrLf + "Because it takes longtime to enumerate based on the environment.", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If msgResult = Windows.Forms.DialogResult.Yes Then
                WorkstationsCheckBox.Checked = True
            Else
                WorkstationsCheckBox.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The message appears only when all three categories are clear; acknowledging it with OK
    ''' checks Servers.
    ''' </summary>
    Private Sub ApplyDefaultServersOption()
        If DomainControllersCheckBox.Checked = False AndAlso (ServersCheckBox.Checked = False And WorkstationsCheckBox.Checked = False) Then
            Dim msgResult As Microsoft.VisualBasic.MsgBoxResult
            msgResult = MsgBox("By default the 'Servers' option will be enabled in Active Directory Services option.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            If msgResult = vbOK Then
                ServersCheckBox.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Servers is not tested here. A click that checks Servers while the other two boxes are clear
    ''' therefore still shows the message, and clearing Servers in that state makes it checked
    ''' again.
    ''' </summary>
    Private Sub ApplyDefaultServersOptionIfNeeded()
        If DomainControllersCheckBox.Checked = False And WorkstationsCheckBox.Checked = False Then
            Dim msgResult As Microsoft.VisualBasic.MsgBoxResult
            msgResult = MsgBox("By default the 'Servers' option will be enabled in Active Directory Services option.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            If msgResult = vbOK Then
                ServersCheckBox.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The condition is the same as in ApplyDefaultServersOption: all three boxes must be clear
    ''' before Servers is turned on.
    ''' </summary>
    Private Sub ApplyDefaultServersOptionOnLoad()
        If WorkstationsCheckBox.Checked = False AndAlso (DomainControllersCheckBox.Checked = False And ServersCheckBox.Checked = False) Then
            Dim msgResult As Microsoft.VisualBasic.MsgBoxResult
            msgResult = MsgBox("By default the 'Servers' option will be enabled in Active Directory Services option.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            If msgResult = vbOK Then
                ServersCheckBox.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The confirmation runs first, so if a No answer clears Workstations, the Servers test that
    ''' follows sees that final state.
    ''' </summary>
    Private Sub OnWorkstationsCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WorkstationsCheckBox.Click
        ConfirmWorkstationEnumeration()
        If ServersCheckBox.Checked = False Then
            ApplyDefaultServersOptionIfNeeded()
        End If
    End Sub

    ''' <summary>
    ''' Clicking Domain Controllers, whether to check or clear it, re-applies the Servers default
    ''' when all three boxes end up clear.
    ''' </summary>
    Private Sub OnDefaultServersRequested(ByVal sender As Object, ByVal e As System.EventArgs) Handles DomainControllersCheckBox.Click
        ApplyDefaultServersOption()
    End Sub

    ''' <summary>
    ''' A click on Servers itself re-evaluates the default through the variant that ignores the
    ''' Servers state.
    ''' </summary>
    Private Sub OnAdServicesChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ServersCheckBox.Click
        ApplyDefaultServersOptionIfNeeded()
    End Sub

#End Region

#Region " Construtor "
    ''' <summary>
    ''' InitializeComponent must run before any of the handlers above can fire, because it creates
    ''' the checkboxes, button and tooltip they use.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
#End Region
End Class
End Namespace
