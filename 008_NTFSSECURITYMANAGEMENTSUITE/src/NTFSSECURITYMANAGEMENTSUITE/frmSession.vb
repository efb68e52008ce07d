' A dialog that collects a user name and password for the file server named in its label, checks
' them, and connects through an updater object that reports progress. The OK click checks the
' input and starts the "MakeConnection" process, and the updater's ProcessStart handler then runs
' ConnectToServerWithUpdater. That routine binds to the server, updates stored profiles and makes
' sure ConnectionDetails.xml exists. It then records the connection in the shared
' ADConnectionManager connection table, writes that table to the file and closes with OK.
' Exceptions are logged instead of being shown to the user.
Imports Pelvera.Windows.Application.UI
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmSession
    ''' <summary>
    ''' Module label written into log entries from this form.
    ''' </summary>
    Public Const MODULE_NAME As String = "Frm-Sessions"

    ''' <summary>
    ''' Declared WithEvents so that Updater_ProcessStart can handle its ProcessStart event.
    ''' </summary>
    Private WithEvents Updater As New ProcessStatusUpdater(False)
   
    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        ' Cancel tells the caller that no connection was saved.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

#Region "Check the input is Valid"
    ''' <summary>
    ''' validate the string after "\" operator eg: domain\user
    ''' </summary>
    ''' <returns>Returns True if it valid string otherwise false</returns>
    ''' <remarks>Added 1.7.2.1</remarks>
    Function IsValidInput(ByVal strInputToCheck As String) As Boolean
        '********************************************************************************
        'Functionality      : validate the string after "\" operator eg: domain\user
        'Parameters         : Pass the string to Verify
        'Return             : Returns True if it valid string otherwise false
        'Date               : 12/5/2006
        '********************************************************************************
        Dim intPos As Short
        Dim bIsValidinput As Boolean = False
        strInputToCheck = Trim(strInputToCheck)

        If Len(strInputToCheck) = 0 Then
            'empty so return False
            Exit Function
        End If

        intPos = InStr(strInputToCheck, "\")

        If intPos = 0 Or intPos = 1 Or intPos = Len(strInputToCheck) Then
            Exit Function
        End If

        ' A second backslash, as in "a\b\c", makes the input invalid.
        If InStr(intPos + 1, strInputToCheck, "\") > 0 Then
            Exit Function
        Else
            bIsValidinput = True
        End If

        Return bIsValidinput
    End Function
#End Region

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Dim strServerName As String
        Dim strUsername As String
        Dim strpassword As String

        strUsername = Me.UserNameTextBox.Text
        strpassword = Me.PasswordTextBox.Text
        strServerName = Me.ServerNameLabel.Text

        ' IsValidInput trims the text itself, so the raw text box value is passed.
        If Not IsValidInput(Me.UserNameTextBox.Text) Then
            MsgBox("Enter a valid user name.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Sub
        End If

        If String.IsNullOrEmpty(strpassword) Then
            MsgBox("Enter a valid password.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Sub
        End If

        ' The process name must match a Case in Updater_ProcessStart, or nothing runs.
        Updater.StartProcess(Nothing, "MakeConnection", Nothing)
    End Sub

    Public Sub ConnectToServerWithUpdater()
        Dim strServerName As String = String.Empty
        Dim bUseSSL As Boolean = False
        Dim nPortNumber As Integer = 0
        Dim bIsDefaultCredential As Boolean = False
        Dim strUserName As String = String.Empty
        Dim bIsDefaultLogin As Boolean = False
        Dim bConnect As Boolean = False
        Dim sConStatus As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim directoryusername As String = String.Empty
        Dim strFinalConMsg As String = String.Empty

        Try
            Updater.OnProcessStatusUpdate("Initializing connection...")

            Updater.OnProcessStatusUpdate("Validating...")

            strServerName = Me.ServerNameLabel.Text.Trim()
            strUserName = Me.UserNameTextBox.Text.Trim().ToString()
            bConnect = False
            sConStatus = "Not Connected"

            ' Because bIsDefaultCredential is set to False above, the password is taken from the
            ' text box and trimmed.
            If bIsDefaultCredential Then
                strPassword = Net.CredentialCache.DefaultNetworkCredentials.Password
            Else
                strPassword = Me.PasswordTextBox.Text.Trim()
            End If

            ' strFinalConMsg is handed to the binding call and later passed on to
            ' SaveInConnectionTable.
            Updater.OnProcessStatusUpdate("Contacting server:" + Space(1) + strServerName)

            ''Call Connect function by passing server name and credentials
            If ADConnectionManager.MakeBindingForFileServer(strServerName, strUserName, strPassword, bIsDefaultCredential, Updater.UpdaterUI, strFinalConMsg) Then
                sConStatus = "Connected"
                ' With an empty password, the profile is always added. With a non-empty password,
                ' only an existing profile is rewritten. In both cases the server is removed from
                ' the temporary table.
                If String.IsNullOrEmpty(strPassword) Then
                    ProfileManagment.AddProfile(strUserName, strPassword)
                    ADConnectionManager.RemoveEntryFromTempTable(strServerName)
                ElseIf Not String.IsNullOrEmpty(strPassword) Then
                    Dim bChk As Boolean
                    bChk = ProfileManagment.IsProfileExists(strUserName)
                    If bChk = True Then
                        ProfileManagment.AddProfile(strUserName, strPassword)
                        ADConnectionManager.RemoveEntryFromTempTable(strServerName)
                    End If
                End If

                Updater.OnProcessStatusUpdate("Saving connection details....")

                Dim bAddNewRecord As Boolean
                ' The port is 0 and SSL and default login are False; these values are stored with
                ' the connection.
                bAddNewRecord = CheckandCreateConnectionSettings(IO.Path.Combine(CurrentPath("Settings", True), "ConnectionDetails.xml"), strServerName, nPortNumber, bUseSSL, strUserName, bIsDefaultLogin, sConStatus)
                If bAddNewRecord = True Then
                    Dim bSaveInTable As Boolean
                    bSaveInTable = ADConnectionManager.SaveInConnectionTable(Updater.UpdaterUI, strServerName, strFinalConMsg, nPortNumber, bUseSSL, strUserName, bIsDefaultLogin, sConStatus, strPassword, True, True)
                    ' The dialog closes with OK only after the table save succeeds; otherwise it
                    ' stays open.
                    If bSaveInTable = True Then
                        WriteExistingConnection(IO.Path.Combine(CurrentPath("Settings", True), "ConnectionDetails.xml"))

                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()
                    End If
                End If
            End If
        Catch ex As Exception
            ' Err holds the number and description of the exception just caught.
            NTFSSecurityManagementSuiteCommon.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServerWithUpdater")
        End Try
    End Sub

#Region "write existing Node"
    Public Sub WriteExistingConnection(ByVal strFilePath As String)
        Try
            ' The file is only written when it already exists, which
            ' CheckandCreateConnectionSettings ensures beforehand. WriteXml writes the whole
            ' shared table into that file.
            If Not IO.File.Exists(strFilePath) Then Exit Sub
            ADConnectionManager.ConnectionTable.WriteXml(strFilePath)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFS AUDTIOR-Main", "WriteExistingConnection")
        End Try
    End Sub
#End Region

#Region "This function is used to write the new connection if not exists"
    Private Function CheckandCreateConnectionSettings(ByVal strFilePath As String, ByVal strServer As String, ByVal intPort As Integer, ByVal bUseSSL As Boolean, ByVal strUserName As String, ByVal bIsWindowsUser As Boolean, ByVal strConnectionStatus As String) As Boolean
        ' Returns True whether the file existed or was just created. It returns False only when an
        ' exception is logged.
        Dim dsConnection As New DataSet("CONNECTIONPROFILE")
        Dim bResult As Boolean
        bResult = False
        Try
            If Not IO.File.Exists(strFilePath) Then
                ' Writes an empty CONNECTIONPROFILE data set so that the file exists for
                ' WriteExistingConnection.
                dsConnection.WriteXml(strFilePath)
                'Set return value as True to add new connection node
                bResult = True
                Return bResult
            Else
                'Set return value as True to add new connection node
                bResult = True
                Return bResult
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateConnectionSettings")
        Finally
            dsConnection = Nothing
        End Try
        Return bResult
    End Function
#End Region

    Private Sub Updater_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles Updater.ProcessStart
        ' The progress display is switched on before the named process runs. A process name that
        ' no Case matches leaves only the progress bar showing.
        Updater.MarqueeStyle = True
        Updater.ShowProgressBar = True
        Dim strProcessName As String
        strProcessName = e.ProcessName
        Select Case strProcessName
            Case "MakeConnection"
                ConnectToServerWithUpdater()
        End Select
    End Sub
End Class
End Namespace
