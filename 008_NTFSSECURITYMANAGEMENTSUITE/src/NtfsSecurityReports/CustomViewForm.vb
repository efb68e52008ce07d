' Lets the user choose which columns a report tab shows, and stores that choice in tblCustomView
' for each resource, tab, domain and host. On load the form copies the current selection from
' GObj_DataHandler and runs the resource's default query to list its columns, all checked. It then
' unchecks every column that is missing from the saved SFields string. On OK it replaces the
' matching rows with one row holding the checked columns, then refreshes the active MDI child. The
' shared ADO objects are reused by each step, and the backend setting picks which open and close
' helpers each step calls.
Option Strict Off
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon
Namespace NtfsSecurityReports
Friend Class CustomViewForm
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Default query of the selected resource; LoadList runs it only to read the column names.
    ''' </summary>
    Dim PQuery As String
    Dim PResource As String
    Dim PDomain As String
    Dim PHostName As String
    Dim PTab As String
    ''' <summary>
    ''' Late-bound connection and recordset shared by LoadList, LoadCutomizedFields and CmdOk_Click;
    ''' each of them opens and closes these in turn.
    ''' </summary>
    Dim adConnection2 As Object = Nothing
    Dim adrsCustomView As Object = Nothing
    ''' <summary>
    ''' Name of column 0 for non-Policies resources; it is never listed but is always saved first.
    ''' </summary>
    Dim PfieldPrefix As String

	Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		Me.Close()
	End Sub

	Private Sub CmdClearAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdClearAll.Click
		SetSelected(LstFields, False)
	End Sub

    '--------------------------------------------------
    'Procedure Name : CmdOk_Click
    'Parameters     : eventSender, eventArgs
    'Return Type    : 
    'Description    : To click Ok Button
    'Created On     : 08-10-06
    '--------------------------------------------------
    Private Sub CmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOk.Click
        On Error GoTo local_Err
        Dim i As Short
        Dim cntFields As String = ""
        Dim ChkString As String
        Dim ChkRs As Boolean
        Dim strDBName As String = String.Empty

        Dim Flage As Boolean = False
        ChkRs = False

        ' An empty selection is refused only for Policies; other resources would still save their
        ' PfieldPrefix column.
        If LstFields.CheckedIndices.Count = 0 And GObj_DataHandler.GStr_Resource = "Policies" Then
            MsgBox("Select at least one field", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Sub
        End If

        ' If every item is checked, cntFields stays empty, so the matching rows are deleted and
        ' none is added, and a later load keeps all columns checked.
        If LstFields.CheckedIndices.Count <> LstFields.Items.Count Then
            For i = 0 To LstFields.Items.Count - 1
                If LstFields.GetItemChecked(i) = True Then
                    ' For example, checking Owner and Rights gives "[Owner], [Rights], ".
                    cntFields = cntFields & "[" & LstFields.GetItemText(LstFields.Items.Item(i)) & "], "
                End If
            Next i
            If GObj_DataHandler.GStr_Resource <> "Policies" Then
                ' Puts back column 0, which LoadList left out of the list.
                cntFields = "[" & PfieldPrefix & "], " & cntFields
            End If
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Flage = OpenConnection(adConnection2, GObj_DataHandler.DbName("CustomView"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            Flage = OpenDBConnectionEx(adConnection2, GObj_DataHandler.SingleSQLDbName("CustomView"))
            strDBName = GObj_DataHandler.GetTableResName("CustomView")
        End If
        If Flage Then
            ' Rows are matched by resource and tab; the domain and host filters are added only
            ' when those values are non-empty.
            ChkString = "Select * from [" & _
                        ADConnectionManager.GetSQLTablesName() & _
                                           strDBName & "tblCustomView] Where RLevel=" & Quotes(PResource) & _
                                          " And STab=" & Quotes(PTab)

            ChkString = ChkString & CStr(IIf(Len(PDomain) = 0, "", " And [Domain Name]=" & Quotes(PDomain)))
            ChkString = ChkString & CStr(IIf(Len(PHostName) = 0, "", " And [Host Name]=" & Quotes(PHostName)))

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ChkRs = OpenRecordSet(adrsCustomView, ChkString, adConnection2, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockPessimistic)
            Else
                ChkRs = mGlob.OpenRecordsetEx(adConnection2, adrsCustomView, ChkString)
            End If

            If ChkRs = True Then
                ' Deletes every matching row, requerying after each delete so EOF reflects the
                ' rows that remain.
                While Not adrsCustomView.EOF
                    adrsCustomView.Delete()
                    adrsCustomView.requery()
                End While
                If Len(cntFields) > 0 Then
                    ' Drops the trailing ", ", so "[Path], [Owner], " becomes "[Path], [Owner]".
                    cntFields = Strings.Left(cntFields, Len(cntFields) - 2)
                    adrsCustomView.AddNew()
                    adrsCustomView("RLevel") = PResource
                    adrsCustomView("Domain Name") = PDomain
                    adrsCustomView("Host Name") = PHostName
                    adrsCustomView("STab") = PTab
                    adrsCustomView("SFields") = cntFields

                    adrsCustomView.Update()
                    If Err.Number <> 0 Then
                        mGlob.WriteToLog(Err.Number, Err.Description, "Update RecordSetFail-CustomizeFields", "Opeartion(OK)")
                        adrsCustomView.CancelUpdate()
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(adrsCustomView, False)
                Else
                    CloseRecordsetEx(adrsCustomView)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(adConnection2)
            Else
                CloseDBConnectionEx(adConnection2)
            End If
        End If
        ' The form is closed first; SetDomain_Host then reapplies the tree's domain or host, and
        ' NodeClicked reloads the child view with the new columns.
        Me.Close()
        If Not My.Forms.MainForm.ActiveMdiChild Is Nothing Then
            SetDomain_Host(CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise, GObj_DataHandler.GStr_Resource)
            My.Forms.MainForm.ActiveMdiChild.Refresh()
            NodeClicked(My.Forms.MainForm.ActiveMdiChild, False, "", "", False)
        End If

' Reached after normal completion and, through Resume, after an error; whichever objects are still
' set are closed and released here.
LocalExit:
        If Not adrsCustomView Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(adrsCustomView, False)
            Else
                CloseRecordsetEx(adrsCustomView)
            End If
            adrsCustomView = Nothing
        End If
        If Not adConnection2 Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(adConnection2)
            Else
                CloseDBConnectionEx(adConnection2)
            End If
            adConnection2 = Nothing
        End If
        Exit Sub
' Logs the error and resumes at LocalExit so the connection and recordset are still released.
local_Err:
        mGlob.WriteToLog(Err.Number, Err.Description, "CustomizeFields", "Operation(Ok)")
        Resume LocalExit
    End Sub

    Private Sub CmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdSelectAll.Click
        SetSelected(LstFields, True)
    End Sub

    '--------------------------------------------------
    'Procedure Name : frmCustomView_Load
    'Parameters     : eventSender, eventArgs
    'Return Type    : 
    'Description    : On load of this form
    'Created On     : 08-10-06
    '--------------------------------------------------
    Private Sub frmCustomView_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        Dim RsObjectsAtt As Object = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Only the Access path creates the ADO objects here; on SQL Server the Ex helpers
            ' receive these variables while they are still Nothing.
            adConnection2 = CreateObject("ADODB.Connection")
            adrsCustomView = CreateObject("ADODB.Recordset")
        End If
        Dim strTitle As String
        With GObj_DataHandler
            strTitle = GetDisplayTabNameFromInternalTabName(.GStr_Tab)
            Text = "Add/Remove columns - " & strTitle & ""
            ' Drops the last character of the resource name, so "Registrys" becomes "Registry"; an
            ' empty resource name would make Substring throw.
            RsObjectsAtt = CreateObjectForARKManager(.GStr_Resource.Substring(0, Len(.GStr_Resource) - 1))
            If Not My.Forms.MainForm.ActiveMdiChild Is Nothing Then
                SetDomain_Host(CObj(My.Forms.MainForm.ActiveMdiChild).tvwEnterprise, .GStr_Resource)
            End If
            RsObjectsAtt.GObj_DataHandler = GObj_DataHandler
            PResource = .GStr_Resource
            PDomain = .GStr_Domain
            PHostName = .GStr_Host

            PTab = .GStr_Tab
            ' Shows the domain when one is set, otherwise the host.
            TxtServerName.Text = CStr(IIf(Len(.GStr_Domain) = 0, .GStr_Host, .GStr_Domain))

            ' Resource properties are set only for registry resources and for the folder and file
            ' tabs, before DefaultQuery is read.
            If .GStr_Resource = "Registrys" Or .GStr_Tab = "Resources-Folders" Or .GStr_Tab = "Resources-Files" Then
                SetResourceProperties(RsObjectsAtt, .GStr_Resource)
            End If
            PQuery = RsObjectsAtt.DefaultQuery
            RsObjectsAtt = Nothing
        End With
        ' LoadList must run first, because LoadCutomizedFields only unchecks items that are
        ' already in the list.
        LoadList()
        LoadCutomizedFields()
    End Sub


    '--------------------------------------------------
    'Procedure Name : frmCustomView_FormClosed
    'Parameters     : eventSender, eventArgs
    'Return Type    : 
    'Description    : While closing this form
    'Created On     : 08-10-06
    '--------------------------------------------------
    Private Sub frmCustomView_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        adConnection2 = Nothing
        adrsCustomView = Nothing
    End Sub
    '--------------------------------------------------
    'Procedure Name : LoadList
    'Parameters     : None
    'Return Type    : None
    'Description    : To load all the fields for this list associated with the selected resource
    '                   in listbox.
    'Created On     : 08-10-06
    '--------------------------------------------------
    Private Sub LoadList()
        ' The default query runs against the "." database, only to read its field names.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            OpenConnection(adConnection2, GObj_DataHandler.DbName("."))
            OpenRecordSet(adrsCustomView, PQuery, adConnection2, ReportHelpers.CursorTypes.adOpenDynamic, ReportHelpers.LockTypes.adLockPessimistic)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If OpenDBConnectionEx(adConnection2, GObj_DataHandler.SingleSQLDbName(".")) Then
                mGlob.OpenRecordsetEx(adConnection2, adrsCustomView, PQuery)
            End If
        End If
        LstFields.Items.Clear()

        ' Policies lists every column from index 0; other resources start at 1. For example,
        ' fields Path, Owner and Rights give the list Owner and Rights, with Path kept in
        ' PfieldPrefix.
        Dim i As Short = CShort(IIf(GObj_DataHandler.GStr_Resource = "Policies", 0, 1))

        PfieldPrefix = CStr(IIf(i = 1, adrsCustomView.Fields(0).Name, ""))
        While i < adrsCustomView.Fields.Count
            LstFields.Items.Add(adrsCustomView.Fields(i).Name)
            LstFields.SetItemChecked(LstFields.Items.Count - 1, True)
            i = i + 1
        End While
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(adrsCustomView, False)
        Else
            CloseRecordsetEx(adrsCustomView)
        End If
        ' Closes the connection directly, while the recordset goes through the backend's helper.
        adConnection2.Close()

    End Sub

    '--------------------------------------------------
    'Procedure Name : LoadCutomizedFields
    'Parameters     : None
    'Return Type    : None
    'Description    : To load the checkboxes with the fields those were selected by the user with
    'respect to the resource.
    'Created On     : 08-10-06
    '--------------------------------------------------
    Private Sub LoadCutomizedFields()
        Dim i As Short
        Dim ChkString As String
        Dim strDBName As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strDBName = GObj_DataHandler.GetTableResName("CustomView")
        End If

        ' Uses the same WHERE clause as CmdOk_Click, so it reads exactly the rows that OK
        ' replaces.
        ChkString = "Select SFields from [" & ADConnectionManager.GetSQLTablesName() & _
                    strDBName & "tblCustomView] Where RLevel=" & _
                    Quotes(PResource) & _
                    " And STab=" & Quotes(PTab)

        ChkString = ChkString & CStr(IIf(Len(PDomain) = 0, "", " And [Domain Name]=" & Quotes(PDomain)))
        ChkString = ChkString & CStr(IIf(Len(PHostName) = 0, "", " And [Host Name]=" & Quotes(PHostName)))

        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            OpenConnection(adConnection2, GObj_DataHandler.DbName("CustomView"))
            OpenRecordSet(adrsCustomView, ChkString, adConnection2, ReportHelpers.CursorTypes.adOpenDynamic, ReportHelpers.LockTypes.adLockPessimistic)
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            If OpenDBConnectionEx(adConnection2, GObj_DataHandler.SingleSQLDbName("CustomView")) Then
                mGlob.OpenRecordsetEx(adConnection2, adrsCustomView, ChkString)
            End If
        End If

        ' For each stored row, any item whose bracketed name does not appear in SFields is
        ' unchecked; with no row, all items stay checked. For example, SFields "[Path], [Owner]"
        ' leaves Owner checked and unchecks Rights.
        While Not adrsCustomView.EOF
            For i = 0 To LstFields.Items.Count - 1
                If InStr(adrsCustomView("SFields").value, "[" & LstFields.GetItemText(LstFields.Items.Item(i)) & "]") = 0 Then
                    LstFields.SetItemChecked(i, False)
                End If
            Next i
            adrsCustomView.MoveNext()
        End While
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(adrsCustomView, False)
        Else
            CloseRecordsetEx(adrsCustomView)
        End If
        adConnection2.Close()

    End Sub
End Class
End Namespace
