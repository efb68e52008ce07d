Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Net.Mail
Imports System.Windows.Forms

''' <summary>A report header line (name and value) written at the top of an exported report.</summary>
Public Class MailHeader
    Public Header_Name As String
    Public Header_Value As String

    Public Sub New(ByVal strName As String, ByVal strValue As String)
        Header_Name = strName
        Header_Value = strValue
    End Sub
End Class

''' <summary>
''' Mails a report: exports the query into a time-stamped folder under the export folder (through
''' Common.ShowReportViewerInNonInteractiveMode*), zips it if asked, and sends it through the SMTP
''' server and sender the caller read from the program's e-mail settings. A server given as
''' "host:port" is reached on that port, otherwise on port 25.
''' </summary>
Public Class Mailer

    Private Const C_MODULE As String = "Pelvera.DirectoryServices.Mailer"
    Private mstrModuleLongName As String
    Private mstrModuleShortName As String
    Private mstrModuleVersion As String
    Private mstrReportName As String
    Private mstrExportFolder As String
    Private mstrErrorLogFileName As String
    Private mblnEval As Boolean
    Private mintEvalCount As Integer
    Private mlstHeaders As New List(Of MailHeader)

    Public Property SMTPServerName As String
    Public Property FromAddress As String

    Public Sub New(ByVal strModuleLongName As String, ByVal strModuleShortName As String, ByVal strModuleVersion As String, ByVal strReportName As String,
                   ByVal strExportFolder As String, ByVal strErrorLogFileName As String, ByVal IsEval As Boolean, ByVal EvalCount As Integer,
                   ByVal strSMTPServerName As String, ByVal strFromAddress As String)
        mstrModuleLongName = strModuleLongName
        mstrModuleShortName = strModuleShortName
        mstrModuleVersion = strModuleVersion
        mstrReportName = strReportName
        mstrExportFolder = strExportFolder
        mstrErrorLogFileName = strErrorLogFileName
        mblnEval = IsEval
        mintEvalCount = EvalCount
        SMTPServerName = strSMTPServerName
        FromAddress = strFromAddress
    End Sub

    Public Sub AddReportHeader(ByVal strName As String, ByVal strValue As String)
        mlstHeaders.Add(New MailHeader(strName, strValue))
    End Sub

    ''' <summary>Joins several queries into one batch, one statement per line.</summary>
    Public Function MakeQueryForMultiple(ByVal lstQuery As List(Of String)) As String
        If lstQuery Is Nothing Then Return ""
        Return String.Join(";" & vbCrLf, lstQuery)
    End Function

    ''' <summary>Exports the SQL Server query (when one is given) and mails it. True when sent.</summary>
    Public Function SendMailInScheduleMode(ByVal strToAddress As String, ByVal strSubject As String, ByVal strBody As String, ByVal strExportFormat As String,
                                           ByVal IsZip As Boolean, ByVal strExportQuery As String, ByVal AuthenticationMode As mGlob.AuthenticationMode,
                                           ByVal strDataBaseName As String, ByVal sqlServerName As String, ByVal sqluserName As String, ByVal sqluserPassword As String,
                                           ByVal strExportPath As String, ByVal IsHighlightNeeded As Boolean, ByVal ItemstoHighlightwithColor As Dictionary(Of String, String),
                                           ByVal Columnkey As String, ByVal ItemstoHiglight As List(Of String), ByVal PermissionstoHighlight As List(Of String),
                                           ByVal AccounttoHighlight As List(Of String), ByVal IsCompareACLs As Boolean, ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String),
                                           ByVal ColumnName As String, ByVal Legends As String, ByVal strLicenseType As String, ByVal IncludeGrouping As Boolean) As Boolean
        Dim strFolder As String = ""
        If Not String.IsNullOrEmpty(strExportQuery) Then
            strFolder = NewReportFolder()
            ShowReportViewerInNonInteractiveMode(strFolder, strExportFormat, mstrModuleLongName, mstrModuleVersion, mstrModuleShortName, mstrErrorLogFileName, strExportPath,
                                                 mstrReportName, mblnEval, mintEvalCount, mlstHeaders, strExportQuery, AuthenticationMode, strDataBaseName, sqlServerName,
                                                 sqluserName, sqluserPassword, IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight,
                                                 AccounttoHighlight, IsCompareACLs, ItemstoHighlightwithBackColor, ColumnName, Legends, strLicenseType, IncludeGrouping)
        End If
        Return SendMail(strToAddress, strSubject, strBody, strFolder, IsZip)
    End Function

    ''' <summary>Exports the query (or each of lstQuery) on the local database file and mails it. True when sent.</summary>
    Public Function SendMailInScheduleModeUsingMDB(ByVal strToAddress As String, ByVal strSubject As String, ByVal strBody As String, ByVal strExportFormat As String,
                                                   ByVal IsZip As Boolean, ByVal strExportQuery As String, ByVal strMDBFileName As String, ByVal strExportPath As String,
                                                   ByVal IsHighlightNeeded As Boolean, ByVal ItemstoHighlightwithColor As Dictionary(Of String, String), ByVal Columnkey As String,
                                                   ByVal ItemstoHiglight As List(Of String), ByVal PermissionstoHighlight As List(Of String), ByVal AccounttoHighlight As List(Of String),
                                                   ByVal IsCompareACLs As Boolean, ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String), ByVal ColumnName As String,
                                                   ByVal Legends As String, ByVal lstQuery As List(Of String), ByVal strLicenseType As String, ByVal IsGridGrouping As Boolean) As Boolean
        Dim strFolder As String = ""
        If Not String.IsNullOrEmpty(strExportQuery) Then
            strFolder = NewReportFolder()
            ShowReportViewerInNonInteractiveModeUsingMDB(strFolder, strExportFormat, mstrModuleLongName, mstrModuleVersion, mstrModuleShortName, mstrErrorLogFileName, strExportPath,
                                                         mstrReportName, mblnEval, mintEvalCount, mlstHeaders, strExportQuery, strMDBFileName, IsHighlightNeeded,
                                                         ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, IsCompareACLs,
                                                         ItemstoHighlightwithBackColor, ColumnName, Legends, lstQuery, strLicenseType, IsGridGrouping)
        End If
        Return SendMail(strToAddress, strSubject, strBody, strFolder, IsZip)
    End Function

    ''' <summary>
    ''' Lets the user compose the mail of a SQL Server report and sends it. Returns 0 when sent,
    ''' vbCancel when the dialog was cancelled and 1 when sending failed.
    ''' </summary>
    Public Function ShowEmailDialog(ByVal strExportQuery As String, ByVal AuthenticationMode As mGlob.AuthenticationMode, ByVal strDataBaseName As String,
                                    ByVal sqlServerName As String, ByVal sqluserName As String, ByVal sqluserPassword As String, Optional ByVal IsHighlightNeeded As Boolean = False,
                                    Optional ByVal ItemstoHighlightwithColor As Dictionary(Of String, String) = Nothing, Optional ByVal Columnkey As String = "", Optional ByVal ItemstoHiglight As List(Of String) = Nothing,
                                    Optional ByVal PermissionstoHighlight As List(Of String) = Nothing, Optional ByVal AccounttoHighlight As List(Of String) = Nothing, Optional ByVal IsCompareACLs As Boolean = False,
                                    Optional ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String) = Nothing, Optional ByVal ColumnName As String = "", Optional ByVal Legends As String = "",
                                    Optional ByVal licensingmode As String = "") As Integer
        Dim dlg As MailComposeForm = ComposeMail()
        If dlg Is Nothing Then Return vbCancel
        Return IIf(SendMailInScheduleMode(dlg.ToAddress, dlg.Subject, dlg.Body, dlg.ExportFormat, dlg.IsZip, strExportQuery, AuthenticationMode, strDataBaseName,
                                          sqlServerName, sqluserName, sqluserPassword, "", IsHighlightNeeded, ItemstoHighlightwithColor, Columnkey, ItemstoHiglight,
                                          PermissionstoHighlight, AccounttoHighlight, IsCompareACLs, ItemstoHighlightwithBackColor, ColumnName, Legends, licensingmode, True), 0, 1)
    End Function

    ''' <summary>As ShowEmailDialog, for a report on the local database file.</summary>
    Public Function ShowEmailDialogForMDB(ByVal strExportQuery As String, ByVal strMDBFileName As String, ByVal IsHighlightNeeded As Boolean,
                                          ByVal ItemstoHighlightwithColor As Dictionary(Of String, String), ByVal Columnkey As String, ByVal ItemstoHiglight As List(Of String),
                                          ByVal PermissionstoHighlight As List(Of String), ByVal AccounttoHighlight As List(Of String), ByVal IsCompareACLs As Boolean,
                                          ByVal ItemstoHighlightwithBackColor As Dictionary(Of String, String), ByVal ColumnName As String, ByVal Legends As String,
                                          ByVal lstQuery As List(Of String), ByVal strLicenseType As String) As Integer
        Dim dlg As MailComposeForm = ComposeMail()
        If dlg Is Nothing Then Return vbCancel
        Return IIf(SendMailInScheduleModeUsingMDB(dlg.ToAddress, dlg.Subject, dlg.Body, dlg.ExportFormat, dlg.IsZip, strExportQuery, strMDBFileName, "", IsHighlightNeeded,
                                                  ItemstoHighlightwithColor, Columnkey, ItemstoHiglight, PermissionstoHighlight, AccounttoHighlight, IsCompareACLs,
                                                  ItemstoHighlightwithBackColor, ColumnName, Legends, lstQuery, strLicenseType, True), 0, 1)
    End Function

    ''' <summary>Shows the compose dialog; keeps the server and sender typed in it. Nothing when cancelled.</summary>
    Private Function ComposeMail() As MailComposeForm
        Dim dlg As New MailComposeForm(SMTPServerName, FromAddress, mstrReportName)
        Dim result As DialogResult = dlg.ShowDialog()
        SMTPServerName = dlg.SMTPServer
        FromAddress = dlg.FromAddress
        If result = DialogResult.OK Then Return dlg
        Return Nothing
    End Function

    Private Function NewReportFolder() As String
        Return Path.Combine(mstrExportFolder, Now.ToString("yyyyMMddHHmmss"))
    End Function

    ''' <summary>Sends the mail with the files of strFolder (zipped when asked) attached. Errors are logged.</summary>
    Private Function SendMail(ByVal strToAddress As String, ByVal strSubject As String, ByVal strBody As String, ByVal strFolder As String, ByVal IsZip As Boolean) As Boolean
        Dim strHost As String = SMTPServerName
        Dim nPort As Integer = 25
        Try
            Dim nColon As Integer = strHost.LastIndexOf(":"c)
            If nColon > 0 Then
                nPort = CInt(strHost.Substring(nColon + 1))
                strHost = strHost.Substring(0, nColon)
            End If
            Using objMessage As New MailMessage()
                objMessage.From = New MailAddress(FromAddress)
                objMessage.To.Add(strToAddress.Replace(";", ","))
                objMessage.Subject = strSubject
                objMessage.Body = strBody
                If strFolder <> "" AndAlso Directory.Exists(strFolder) Then
                    If IsZip Then
                        ZipFilesAndFolders(strFolder, strFolder & ".zip", mstrErrorLogFileName)
                        objMessage.Attachments.Add(New Attachment(strFolder & ".zip"))
                    Else
                        For Each strFile As String In Directory.GetFiles(strFolder)
                            objMessage.Attachments.Add(New Attachment(strFile))
                        Next
                    End If
                End If
                Using objClient As New SmtpClient(strHost, nPort)
                    objClient.Send(objMessage)
                End Using
            End Using
            Return True
        Catch ex As Exception
            WriteToLogFile(C_MODULE, "SendMail", ex.Message, mstrErrorLogFileName)
            Return False
        End Try
    End Function

End Class

''' <summary>Compose dialog: SMTP server, sender, recipients, subject, body, attachment format and zip option.</summary>
Friend Class MailComposeForm
    Inherits Form

    Private txtServer As New TextBox
    Private txtFrom As New TextBox
    Private txtTo As New TextBox
    Private txtSubject As New TextBox
    Private txtBody As New TextBox
    Private cboFormat As New ComboBox
    Private chkZip As New CheckBox
    Private cmdSend As New Button
    Private cmdCancel As New Button

    Public Sub New(ByVal strServer As String, ByVal strFrom As String, ByVal strSubject As String)
        Me.Text = "E-mail Report"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ClientSize = New Drawing.Size(440, 330)
        Dim nTop As Integer = 10
        For Each item In New Object() {New Object() {"SMTP Server:", txtServer}, New Object() {"From:", txtFrom}, New Object() {"To:", txtTo}, New Object() {"Subject:", txtSubject}}
            Dim lbl As New Label With {.Text = item(0), .Left = 10, .Top = nTop + 3, .Width = 90}
            item(1).SetBounds(105, nTop, 325, 20)
            Me.Controls.Add(lbl)
            Me.Controls.Add(item(1))
            nTop += 28
        Next
        txtBody.Multiline = True
        txtBody.SetBounds(10, nTop, 420, 120)
        cboFormat.DropDownStyle = ComboBoxStyle.DropDownList
        cboFormat.Items.AddRange(New Object() {"CSV", "HTML", "XLSX"})
        cboFormat.SelectedIndex = 0
        cboFormat.SetBounds(10, nTop + 130, 100, 20)
        chkZip.Text = "Attach as zip file"
        chkZip.SetBounds(125, nTop + 130, 150, 20)
        cmdSend.Text = "&Send"
        cmdSend.DialogResult = DialogResult.OK
        cmdSend.SetBounds(270, nTop + 160, 75, 25)
        cmdCancel.Text = "Cancel"
        cmdCancel.DialogResult = DialogResult.Cancel
        cmdCancel.SetBounds(355, nTop + 160, 75, 25)
        Me.Controls.AddRange(New Control() {txtBody, cboFormat, chkZip, cmdSend, cmdCancel})
        Me.AcceptButton = cmdSend
        Me.CancelButton = cmdCancel
        txtServer.Text = strServer
        txtFrom.Text = strFrom
        txtSubject.Text = strSubject
    End Sub

    Public ReadOnly Property SMTPServer As String
        Get
            Return txtServer.Text
        End Get
    End Property
    Public ReadOnly Property FromAddress As String
        Get
            Return txtFrom.Text
        End Get
    End Property
    Public ReadOnly Property ToAddress As String
        Get
            Return txtTo.Text
        End Get
    End Property
    Public ReadOnly Property Subject As String
        Get
            Return txtSubject.Text
        End Get
    End Property
    Public ReadOnly Property Body As String
        Get
            Return txtBody.Text
        End Get
    End Property
    Public ReadOnly Property ExportFormat As String
        Get
            Return cboFormat.Text
        End Get
    End Property
    Public ReadOnly Property IsZip As Boolean
        Get
            Return chkZip.Checked
        End Get
    End Property
End Class
