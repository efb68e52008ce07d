Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSAuditorManager
Imports Pelvera.Windows.Application.UI
Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace NtfsSecurityReports
''' <summary>
''' Lets the user build a list of filter conditions for the active report or resource view, stores
''' them in tblFilter under the current level, tab, domain and host, and then refreshes the active
''' MDI child with them.
''' </summary>
Friend Class FilterForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Passed to WriteToLog as the module tag, so logged errors can be traced back to this form.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSSecurityManagementSuite-Main-frmFilter"


    Dim mstrCondition As String
    ''' <summary>
    ''' SELECT statements whose columns become the field list and whose FROM clauses are reused to
    ''' fetch distinct values; built in Form_Load before Form_Activated reads it.
    ''' </summary>
    Dim mcolQuery As List(Of String)

    ''' <summary>
    ''' Level, domain, host and tab together form the key under which conditions are loaded from and
    ''' saved to tblFilter.
    ''' </summary>
    Dim mStrLevel As String
    Dim mStrDNSDom As String
    Dim mStrHost As String
    Dim mStrTab As String

    ''' <summary>
    ''' Form-level ADO objects shared by LoadValues and SAVECriteria; created only for the Access
    ''' back end and released when the form closes.
    ''' </summary>
    Dim mCon As Object = Nothing
    Dim mRs As Object = Nothing

    ''' <summary>
    ''' Guards Form_Activated so its loading runs on the first activation only, since Activated
    ''' fires every time the form regains focus.
    ''' </summary>
    Dim mbLoaded As Boolean
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(True)

    Private Sub cbOperator_Enter(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cbOperator.Enter
        SetDefault(cbnAdd0, True)
    End Sub


    Private Sub cbValues_Enter(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cbValues.Enter
        SetDefault(cbnAdd0, True)
    End Sub


    Private Sub cbValues_Leave(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cbValues.Leave
        SetDefault(OkButton, True)
    End Sub


    ''' <summary>
    ''' Both add buttons share this handler; a sender with TabIndex 6 joins with "AND ", any other
    ''' sender with "OR  ". Both conjunctions are exactly four characters, which the bracket
    ''' buttons, SetButtons and IsValid rely on when they look at position 5.
    ''' </summary>
    Private Sub cbnAdd0_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cbnAdd0.Click, cbnAdd1.Click
        Dim nTabIndex As Short
        Dim sCondition As String
        Dim sConjunction As String

        nTabIndex = eventSender.TabIndex

        If nTabIndex = 6 Then
            cbnAdd0.Text = "AND to Filter"
        End If

        cbnAdd1.Enabled = True
        sCondition = ""

        ' With an empty list the conjunction stays Nothing, which concatenates as an empty string,
        ' so the first condition never carries a prefix.
        If lbConditions.Items.Count <> 0 Then
            sConjunction = IIf(nTabIndex = 6, "AND ", "OR  ")
        End If

        sCondition = sConjunction & cbField.Text & " " & cbOperator.Text & " "


        ' Operators containing "Null" take no value. Picking Is Null on [Path] yields "[Path] Is
        ' Null " with a trailing space.
        If InStr(cbOperator.Text, "Null") = 0 Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' The item data holds the column type code stored by LoadFields_New. Code 7 wraps
                ' the value in # delimiters; every other code, including the ones named here, goes
                ' through Quotes. For example, a second condition on [Owner] with = and x becomes
                ' "AND [Owner] = " followed by the quoted x.
                Select Case GetItemData(cbField, cbField.SelectedIndex)

                    Case 202
                        sCondition = sCondition & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(cbValues.Text)
                    Case 7
                        sCondition = sCondition & "#" & cbValues.Text & "#"
                    Case Else
                        sCondition = sCondition & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(cbValues.Text)
                End Select

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Select Case GetItemData(cbField, cbField.SelectedIndex)
                    Case 200
                        sCondition = sCondition & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(cbValues.Text)
                    Case 7
                        sCondition = sCondition & "#" & cbValues.Text & "#"
                    Case Else
                        sCondition = sCondition & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(cbValues.Text)
                End Select
            End If

        End If


        lbConditions.Items.Add(sCondition)
        ' Selecting the new item fires lbConditions_SelectedIndexChanged, so the toolbar state
        ' follows the latest condition.
        lbConditions.SelectedIndex = lbConditions.Items.Count - 1

        If lbConditions.Items.Count = 0 Then
            OkButton.Enabled = False
            ClearFilterButton.Enabled = False
        Else
            OkButton.Enabled = True
            ClearFilterButton.Enabled = True
        End If

    End Sub


    Private Sub cbnCancel_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cbnCancel.Click
        Me.Close()
    End Sub

    Private Sub cbnOk_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles OkButton.Click

        ' IsValid only checks that the bracket counts match; nothing is saved or applied when they
        ' differ.
        If IsValid() = True Then
            Dim sCondition As String = String.Empty

            ' Conditions are written to the database before closing, so a reopened filter form or
            ' another reader of tblFilter sees the same list.
            Call SAVECriteria()

            System.Windows.Forms.Application.DoEvents()
            Me.Close()

            ' The manager report takes the conditions directly. They are joined with single spaces
            ' because each item after the first already starts with its conjunction, so "[A] =
            ' 'x'" and "AND [B] Is Null " join into "[A] = 'x' AND [B] Is Null ". Other views are
            ' refreshed through NodeClicked.
            If MainForm.ActiveMdiChild.Name = "frmManagerReport" Then
                Dim BoolFlags As Boolean = True
                For Each tmpcondtion As String In lbConditions.Items
                    If Not String.IsNullOrWhiteSpace(sCondition) Then
                        sCondition = sCondition & " "
                    End If
                    sCondition = sCondition & tmpcondtion
                Next
                CObj(MainForm.ActiveMdiChild).RefreshGridWithoutCollection(BoolFlags, sCondition)
            Else
                NodeClicked(MainForm.ActiveMdiChild, False, "", "", False)
            End If
        End If

    End Sub


    Private Sub cbOperator_Leave(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cbOperator.Leave
        SetDefault(OkButton, True)
    End Sub

    Private Sub cbOperator_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbOperator.SelectedIndexChanged
        ' Hides the value box and its label for the two Null operators, matching cbnAdd0_Click,
        ' which appends no value for them.
        cbValues.Visible = InStr(cbOperator.Text, "Null") = 0
        LblValues.Visible = cbValues.Visible
    End Sub

    ''' <summary>
    ''' Fires whenever a field is chosen, including when Form_Activated sets index 0. The values are
    ''' requested first because LoadOperators offers = and &lt;&gt; only when cbValues has items.
    ''' </summary>
    Private Sub cbField_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbField.SelectedIndexChanged

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Refresh()

        cbValues.Items.Clear()
        ' The status updater raises ProcessStart, whose handler calls LoadValues with the current
        ' field text.
        objStatusUpdater.StartProcess(Nothing, "LoadValues", Nothing)
        LoadOperators()

        cbOperator.SelectedIndex = 0

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub cbField_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbField.Enter
        SetDefault(cbnAdd0, True)
    End Sub

    Private Sub cbField_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbField.Leave
        SetDefault(OkButton, True)
    End Sub


    ''' <summary>
    ''' Runs once, not in Form_Load, because it depends on mcolQuery, which Form_Load builds. The
    ''' order matters: fields are loaded before conditions, and setting the field index triggers the
    ''' value and operator loading.
    ''' </summary>
    Private Sub Form_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        If mbLoaded = True Then Exit Sub
        mbLoaded = True

        cbField.Items.Clear()
        cbValues.Items.Clear()
        cbOperator.Items.Clear()
        Refresh()

        ' LockWindowUpdate suspends painting of the form while the lists are rebuilt. It is
        ' released briefly so that Refresh can repaint the loaded fields, then locked again.
        LockWindowUpdate(Me.Handle.ToInt32)

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Only the Access path needs these objects created up front; LoadValues and
            ' SAVECriteria reuse them.
            mCon = CreateObject("ADODB.Connection")
            mRs = CreateObject("ADODB.Recordset")
        End If

        LoadFields_New()
        If cbField.Items.Count > 0 Then cbField.SelectedIndex = 0

        LockWindowUpdate(0)
        Refresh()
        LockWindowUpdate(Me.Handle.ToInt32)

        ' LoadConditions replaces the list with the rows saved for this level, tab, domain and
        ' host.
        LoadConditions()
        If cbField.Items.Count > 0 Then cbField.SelectedIndex = 0

        SetButtons()

        If lbConditions.Items.Count = 0 Then
            OkButton.Enabled = False
            ClearFilterButton.Enabled = False
        Else
            OkButton.Enabled = True
            ClearFilterButton.Enabled = True
        End If

        LockWindowUpdate(0)
    End Sub


    ''' <summary>
    ''' Resolves which query supplies the fields and the key used for saved conditions. It must run
    ''' before Form_Activated, which consumes mcolQuery and the m fields.
    ''' </summary>
    Private Sub Form_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim strTitle As String = ""
        Dim RepName As String
        Dim ReportTab As String

        Dim formHandle As System.IntPtr

        formHandle = Me.Handle

        LockWindowUpdate(formHandle.ToInt32)

        mbLoaded = False

        Dim objDHandler As DataHandler = GObj_DataHandler
        ' Drops the last character of the resource name before creating the helper object, so
        ' "Registrys" becomes "Registry".
        Dim objAheader As Object = ReportHelpers.CreateObjectForARKManager(objDHandler.GStr_Resource.Substring(0, Len(objDHandler.GStr_Resource) - 1))
        objAheader.GObj_DataHandler = GObj_DataHandler
        With objDHandler
            If .GStr_Resource = "Registrys" Or .GStr_Tab = "Resources-Folders" Or .GStr_Tab = "Resources-Files" Then
                Call ReportHelpers.SetResourceProperties(objAheader, .GStr_Resource)
            End If

            ' Non-report views filter a single default query. For reports, the active child fills
            ' the list through CollectFilterQuery, and there may be several queries.
            If .GStr_Resource <> "Reports" Then
                mstrCondition = objAheader.DefaultQuery
                mcolQuery = New List(Of String)
                mcolQuery.Add(mstrCondition)
            Else

                mstrCondition = ""
                mcolQuery = New List(Of String)
                CObj(MainForm.ActiveMdiChild).CollectFilterQuery(mcolQuery, False)
            End If

            If .GStr_Resource <> "Reports" Then
                ReportHelpers.SetDomain_Host(CObj(MainForm.ActiveMdiChild).tvwEnterprise, .GStr_Resource)
            Else
                ' A tab such as "Reports-Report17" splits into "Reports" and "Report17"; the
                ' second part names the report shown in the caption.
                Dim repTabs() As String = .GStr_Tab.Split("-")
                ReportTab = objAheader.GetReportName(repTabs(1).ToString)
            End If

            objAheader = Nothing

            mStrLevel = .GStr_Resource
            mStrDNSDom = .GStr_Domain
            mStrHost = .GStr_Host
            mStrTab = .GStr_Tab
            Dim strTabCaption As String
            strTabCaption = GetDisplayTabNameFromInternalTabName(mStrTab)
            If .GStr_Resource <> "Reports" Then
                Me.Text = "Filter" & " - " & strTabCaption
            Else
                Me.Text = "Filter" & " - " & ReportTab
            End If

        End With
        ' The list is still empty at load time, so OK and Clear Filter start disabled;
        ' Form_Activated re-evaluates this after the saved conditions are loaded.
        If lbConditions.Items.Count = 0 Then
            OkButton.Enabled = False
            ClearFilterButton.Enabled = False
        Else
            OkButton.Enabled = True
            ClearFilterButton.Enabled = True
        End If

        LockWindowUpdate(0)

    End Sub

    ''' <summary>
    ''' Drops the form's references to the shared ADO objects once the form has closed.
    ''' </summary>
    Private Sub Form_QueryUnload(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        mCon = Nothing
        mRs = Nothing
    End Sub

    Private Sub lbConditions_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles lbConditions.SelectedIndexChanged
        SetButtons()
    End Sub

    Private Sub lbConditions_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lbConditions.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Integer division by &H10000 moves the modifier bits down, giving 1 for Shift, 2 for
        ' Control and 4 for Alt. A value of 2 therefore means Control alone, so Ctrl+Del clears
        ' the whole list.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        On Error GoTo ErrorHandler

        If KeyCode = System.Windows.Forms.Keys.Delete Then
            If Shift = 2 Then
                ' Keyboard shortcuts reuse the toolbar handler by passing the toolbar item whose
                ' Name selects the action.
                Toolbar1_ButtonClick(Toolbar1.Items("clear"), New System.EventArgs())
            Else
                Toolbar1_ButtonClick(Toolbar1.Items("delete"), New System.EventArgs())
            End If
        End If
        Exit Sub
ErrorHandler:

    End Sub


    ''' <summary>
    ''' '9' adds an opening bracket, '0' adds a closing bracket, '(' removes an opening one and ')'
    ''' removes a closing one, all acting on the selected condition.
    ''' </summary>
    Private Sub lbConditions_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles lbConditions.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        On Error GoTo ErrorHandler


        Select Case Chr(KeyAscii)
            Case "9"c
                Toolbar1_ButtonClick(Toolbar1.Items("open"), New System.EventArgs())

            Case "0"c
                Toolbar1_ButtonClick(Toolbar1.Items("closeex"), New System.EventArgs())

            Case "("c
                Toolbar1_ButtonClick(Toolbar1.Items("delopen"), New System.EventArgs())

            Case ")"c
                Toolbar1_ButtonClick(Toolbar1.Items("delclose"), New System.EventArgs())

        End Select
' The label is also reached after a normal Select, so the character is written back unchanged. The
' key is marked handled only when its code is 0.
ErrorHandler:
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Works on the selected condition, or on the first one when nothing is selected. Non-first
    ''' items carry a four-character conjunction, so their brackets go at position 5: "OR  [B] =
    ''' 'y'" becomes "OR  ([B] = 'y'".
    ''' </summary>
    Private Sub Toolbar1_ButtonClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles OpenButton.Click, closeex.Click, delopen.Click, delclose.Click, delete.Click, clear.Click
        Dim Button As System.Windows.Forms.ToolStripItem = eventSender

        Dim nSelTab As Short
        Dim sCondition As String

        nSelTab = lbConditions.SelectedIndex
        If nSelTab = -1 Then nSelTab = 0


        sCondition = GetItemString(lbConditions, nSelTab)

        Select Case Button.Name
            Case "open"
                If nSelTab = 0 Then
                    sCondition = "(" & sCondition
                Else
                    sCondition = Strings.Left(sCondition, 4) & "(" & Mid(sCondition, 5)
                End If
                SetItemString(lbConditions, nSelTab, sCondition)
            Case "closeex"
                SetItemString(lbConditions, nSelTab, sCondition & ")")
            Case "delopen"
                If nSelTab = 0 Then
                    If Strings.Left(sCondition, 1) = "(" Then sCondition = Mid(sCondition, 2)
                Else
                    If Mid(sCondition, 5, 1) = "(" Then sCondition = Strings.Left(sCondition, 4) & Mid(sCondition, 6)
                End If
                SetItemString(lbConditions, nSelTab, sCondition)
            Case "delclose"
                If Strings.Right(sCondition, 1) = ")" Then
                    SetItemString(lbConditions, nSelTab, Strings.Left(sCondition, Len(sCondition) - 1))
                End If
            Case "delete"
                ' Delete always removes the last condition rather than the selected one; the
                ' toolbar tooltip shows that item.
                lbConditions.Items.RemoveAt(lbConditions.Items.Count - 1)
                lbConditions.Refresh()
            Case "clear"
                lbConditions.Items.Clear()
                lbConditions.Refresh()
        End Select

        SetButtons()
        If lbConditions.Items.Count = 0 Then
            OkButton.Enabled = False
            ClearFilterButton.Enabled = False
        Else
            OkButton.Enabled = True
            ClearFilterButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Totals leading '(' and trailing ')' across all conditions and compares only the totals, so
    ''' brackets may open and close in different items. For example, "([A] = 1" and "AND [B] = 2)"
    ''' count 1 and 1 and pass.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim I As Short
        Dim sCondition As String
        Dim NoOfOpen As Short
        Dim NoOfClose As Short

        For I = 0 To lbConditions.Items.Count - 1
            sCondition = GetItemString(lbConditions, I)

            If I <> 0 Then
                ' Skips the four-character conjunction so that a bracket after "AND " or "OR  " is
                ' counted.
                sCondition = Mid(sCondition, 5)
            End If

            Do While Strings.Left(sCondition, 1) = "("
                NoOfOpen = NoOfOpen + 1
                sCondition = Mid(sCondition, 2)
            Loop

            Do While Strings.Right(sCondition, 1) = ")"
                NoOfClose = NoOfClose + 1
                sCondition = Strings.Left(sCondition, Len(sCondition) - 1)
            Loop
        Next

        If NoOfOpen <> NoOfClose Then
            MsgBox("Missing brackets'()' in the expression", MsgBoxStyle.Exclamation, "PelveraNTFSSecurityManagementSuite - Error")
            IsValid = False
        Else
            IsValid = True
        End If
    End Function

    ''' <summary>
    ''' Reads the saved conditions for the current key in Sno order, so the list comes back in the
    ''' order SAVECriteria wrote it. Any exception is logged and leaves the list as it was.
    ''' </summary>
    Private Sub LoadConditions()
        Dim bRetVal As Boolean
        Dim sQuery As String
        Dim mCon2 As Object = Nothing
        Dim mRs2 As Object = Nothing
        bRetVal = False
        Dim bPid As Boolean = False
        Dim tabresname As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then


                mCon2 = CreateObject("ADODB.Connection")
                mRs2 = CreateObject("ADODB.RecordSet")
                bRetVal = ReportHelpers.OpenConnection(mCon2, GObj_DataHandler.DbName("Filter"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' On SQL Server the table name is prefixed with the tables name and the resource
                ' part. On Access tabresname stays empty, so the query targets [tblFilter].
                tabresname = GObj_DataHandler.GetTableResName("Filter")
                bRetVal = ReportHelpers.OpenDBConnectionEx(mCon2, GObj_DataHandler.SingleSQLDbName("Filter"))
            End If

            If bRetVal Then

                sQuery = "Select * from [" & ADConnectionManager.GetSQLTablesName() & tabresname & "tblFilter] Where RLevel=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(mStrLevel) & " And STab=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(mStrTab)
                ' Domain and host are matched only when they are non-empty, so views without a
                ' host still find their rows.
                sQuery = sQuery & IIf(Len(mStrDNSDom) = 0, "", " And [Domain Name]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(mStrDNSDom))
                sQuery = sQuery & IIf(Len(mStrHost) = 0, "", " And [Host Name]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(mStrHost)) & " Order By Sno"

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    bPid = ReportHelpers.OpenRecordSet(mRs2, sQuery, mCon2, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    bPid = OpenRecordsetEx(mCon2, mRs2, sQuery)
                End If
                ' The list is replaced only when the recordset opened; otherwise the current
                ' conditions stay in place.
                If bPid Then
                    lbConditions.Items.Clear()
                    Do While Not mRs2.EOF


                        lbConditions.Items.Add(mRs2.Fields("Conditions").Value)
                        mRs2.MoveNext()
                    Loop
                End If


                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseRecordset(mRs2, True)
                Else
                    Call ReportHelpers.CloseRecordsetEx(mRs2)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call ReportHelpers.CloseConnection(mCon2)
            Else
                Call ReportHelpers.CloseDBConnectionEx(mCon2)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Number, MODULE_NAME, "LoadConditions")
        Finally

            If Not mCon2 = Nothing Then mCon2 = Nothing
            If Not mRs2 = Nothing Then mRs2 = Nothing


        End Try
    End Sub

    ''' <summary>
    ''' Runs each query in mcolQuery and lists its columns as bracketed field names, storing each
    ''' column's type code as item data for cbnAdd0_Click. The list is cleared on every successful
    ''' query, so the last query that opens determines the fields.
    ''' </summary>
    Private Sub LoadFields_New()
        Dim bRetVal As Boolean
        Dim i As Short
        Dim sCollection As String
        Dim mCon2 As Object = Nothing
        Dim mRs2 As Object = Nothing
        bRetVal = False
        Dim bPid As Boolean = False
        Try


            For Each sCollection In mcolQuery


                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    mCon2 = CreateObject("ADODB.Connection")
                    mRs2 = CreateObject("ADODB.RecordSet")
                    bRetVal = ReportHelpers.OpenConnection(mCon2, GObj_DataHandler.DbName("."))
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    bRetVal = ReportHelpers.OpenDBConnectionEx(mCon2, GObj_DataHandler.SingleSQLDbName("."))

                End If

                If bRetVal Then


                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        bPid = ReportHelpers.OpenRecordSet(mRs2, sCollection, mCon2, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)

                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        bPid = OpenRecordsetEx(mCon2, mRs2, sCollection)

                    End If

                    If bPid Then
                        cbField.Items.Clear()
                        For i = 0 To mRs2.Fields.Count - 1
                            ' For reports the first column is not offered as a filter field.
                            If GObj_DataHandler.GStr_Resource = "Reports" And i = 0 Then
                                Continue For
                            End If


                            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                If (mRs2.Fields(i).Type <> 201) Or (mRs2.Fields(i).Type <> 203) Then
                                    ' Columns named "Expr1000" are not offered on Access.
                                    If Not mRs2.Fields(i).Name = "Expr1000" Then
                                        cbField.Items.Add("[" & mRs2.Fields(i).Name & "]")
                                        SetItemData(cbField, cbField.Items.Count - 1, mRs2.Fields(i).Type)
                                    End If
                                End If

                            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                If mRs2.Fields(i).Type <> 201 Then
                                    cbField.Items.Add("[" & mRs2.Fields(i).Name & "]")
                                    SetItemData(cbField, cbField.Items.Count - 1, mRs2.Fields(i).Type)
                                End If
                            End If
                        Next i
                    End If

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseRecordset(mRs2, True)
                    Else
                        Call ReportHelpers.CloseRecordsetEx(mRs2)
                    End If
                End If


                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseConnection(mCon2)
                Else
                    Call ReportHelpers.CloseDBConnectionEx(mCon2)
                End If


            Next


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadFields")

        End Try


    End Sub

    ''' <summary>
    ''' = and &lt;&gt; are offered only when the field has known values; Is Null and Is Not Null are
    ''' always available, so the list is never empty and index 0 is valid.
    ''' </summary>
    Private Sub LoadOperators()
        With cbOperator

            .Items.Clear()

            If cbValues.Items.Count <> 0 Then
                .Items.Add("=")
                .Items.Add("<>")
            End If

            .Items.Add("Is Null")
            .Items.Add("Is Not Null")

            .SelectedIndex = 0
            cbnAdd0.Enabled = True

        End With


    End Sub

    ''' <summary>
    ''' Derives a SELECT DISTINCT of the chosen field from each query's FROM clause and fills
    ''' cbValues with the non-empty, non-null, non-duplicate values of its first column.
    ''' </summary>
    Private Sub LoadValues(ByVal sName As String)
        Dim sQuery As String
        Dim I As Short, K As Short, N As Short

        Try


            For Each sCollection In mcolQuery
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.OpenConnection(mCon, GObj_DataHandler.DbName("."))
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ReportHelpers.OpenDBConnectionEx(mCon, GObj_DataHandler.SingleSQLDbName("."))
                End If

                I = InStr(sCollection, Replace(Replace(sName, "[", ""), "]", ""))
                K = InStrRev(Replace(sCollection, "[", " "), ".", I)

                If mStrTab <> "Reports-Report17" Then
                    If K <> 0 Then
                        N = InStrRev(sCollection, ",", K)
                        ' With no comma before the dot, the name is qualified by the text before
                        ' the dot with "Select" removed. Continuing the example, the name becomes
                        ' " t.[Path]".
                        If N <> 0 Then
                            sName = Mid(sCollection, N, K - 1) & "." & sName
                        Else
                            sName = Replace(Strings.Left(sCollection, K - 1), "Select", "") & "." & sName
                        End If
                    End If
                End If

                ' This column is selected through an alias, so the distinct query has to select
                ' the underlying Capacity column under the same alias.
                If sName = "[Capacity (MB)]" Then
                    sName = "Capacity As [Capacity (MB)]"
                End If

                Dim sLine As String
                Dim arrActualQuery() As String
                ' For unioned queries each part is reduced to its FROM clause with any ORDER BY
                ' cut off, then prefixed with the same SELECT DISTINCT and rejoined with UNION
                ' ALL. The sorting is dropped because DISTINCT queries are built without it.
                If sCollection.Contains("UNION ALL") Then

                    arrActualQuery = sCollection.Split(New String() {"UNION ALL"}, StringSplitOptions.None)

                    For I = arrActualQuery.GetLowerBound(0) To arrActualQuery.GetUpperBound(0)

                        sLine = arrActualQuery(I)
                        If InStr(sLine, "Order By") > 0 Then
                            sLine = Strings.Left(sLine, InStr(sLine, "Order By") - 1)
                        End If

                        If InStr(sLine, "ORDER BY") > 0 Then
                            sLine = Strings.Left(sLine, InStr(sLine, "ORDER BY") - 1)
                        End If
                        ' sQuery starts as Nothing, which IsNullOrWhiteSpace treats as empty, so
                        ' the first part gets no leading UNION ALL.
                        If Not String.IsNullOrWhiteSpace(sQuery) Then
                            sQuery = sQuery & " UNION ALL "
                        End If
                        sQuery = sQuery & "Select Distinct " & sName & Mid(sLine, InStr(LCase(sLine), " from")).Trim
                    Next I

                Else
                    ' Mid from the first " from" (found case-insensitively) keeps the FROM, WHERE
                    ' and any later clauses; the ORDER BY is then cut in either of the two
                    ' spellings checked.
                    sQuery = "Select Distinct " & sName & Mid(sCollection, InStr(LCase(sCollection), " from"))

                    If InStr(sQuery, "Order By") > 0 Then
                        sQuery = Strings.Left(sQuery, InStr(sQuery, "Order By") - 1)
                    End If

                    If InStr(sQuery, "ORDER BY") > 0 Then
                        sQuery = Strings.Left(sQuery, InStr(sQuery, "ORDER BY") - 1)
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.OpenRecordSet(mRs, sQuery, mCon, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    OpenRecordsetEx(mCon, mRs, sQuery)
                End If


                Do While Not mRs.EOF
                    If Not IsDBNull(mRs.Fields(0).Value) Then
                        Dim strData1 As String = mRs.Fields(0).Value
                        If Not String.IsNullOrWhiteSpace(strData1) And Not cbValues.Items.Contains(strData1) Then cbValues.Items.Add(strData1)

                        strData1 = String.Empty
                    End If

                    mRs.MoveNext()

                Loop

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(mRs, False)
                Else
                    ReportHelpers.CloseRecordsetEx(mRs)
                End If

                mCon.Close()
                ' Preselects the first value so that the add buttons have a value ready.
                If cbValues.Items.Count <> 0 Then
                    cbValues.SelectedIndex = 0
                End If

            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "FILTER OPERATION", "Filter Load values Returned Error")

        End Try

    End Sub

    ''' <summary>
    ''' Syncs the button captions and toolbar state with the list. The &amp; marks the access key,
    ''' and the bracket-removal buttons are enabled only when the selected (or first) condition has
    ''' a bracket to remove.
    ''' </summary>
    Private Sub SetButtons()
        If lbConditions.Items.Count > 0 Then
            cbnAdd0.Text = "&AND to Filter"
            cbnAdd1.Enabled = True
        Else
            cbnAdd1.Enabled = False
            cbnAdd0.Text = "&Add to Filter"
        End If

        Toolbar1.Items("clear").Enabled = lbConditions.Items.Count > 0
        Toolbar1.Items("delete").Enabled = lbConditions.Items.Count > 0
        Toolbar1.Items("open").Enabled = lbConditions.Items.Count > 0
        Toolbar1.Items("closeex").Enabled = lbConditions.Items.Count > 0

        If lbConditions.Items.Count = 0 Then
            Toolbar1.Items("delclose").Enabled = False
            Toolbar1.Items("delopen").Enabled = False

        Else
            Dim sCondition As String
            sCondition = If(lbConditions.SelectedIndex = -1, GetItemString(lbConditions, 0), GetItemString(lbConditions, lbConditions.SelectedIndex))

            ' The first item has no conjunction, so its opening bracket is at position 1; later
            ' items have it at position 5.
            If lbConditions.SelectedIndex <= 0 Then
                Toolbar1.Items("delopen").Enabled = (Strings.Left(sCondition, 1) = "(")
            Else
                Toolbar1.Items("delopen").Enabled = (Mid(sCondition, 5, 1) = "(")
            End If

            Toolbar1.Items("delclose").Enabled = (Strings.Right(sCondition, 1) = ")")

        End If
    End Sub

    ''' <summary>
    ''' Replaces the stored conditions for the current key: matching rows are deleted one by one,
    ''' then each list item is appended with a 1-based Sno. An empty list therefore just removes the
    ''' saved filter, which Clear Filter relies on.
    ''' </summary>
    Private Sub SAVECriteria()
        Dim I As Short
        Dim tableresname As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            '----Delete Old Condition from the database
            Call ReportHelpers.OpenConnection(mCon, GObj_DataHandler.DbName("Filter"))
            Call ReportHelpers.OpenRecordSet(mRs, "Select * from tblFilter Where RLevel=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(mStrLevel) & " And STab=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(mStrTab) & " And [Domain Name]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(mStrDNSDom) & IIf(Len(mStrHost) = 0, "", " And [Host Name]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(mStrHost)) & " Order By Sno", mCon, ReportHelpers.CursorTypes.adOpenDynamic, ReportHelpers.LockTypes.adLockPessimistic)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenDBConnectionEx(mCon, GObj_DataHandler.SingleSQLDbName("Filter")) Then
                tableresname = GObj_DataHandler.GetTableResName("Filter")
                OpenRecordsetEx(mCon, mRs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & tableresname & "tblFilter] Where RLevel=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(mStrLevel) & " And STab=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(mStrTab) & " And [Domain Name]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(mStrDNSDom) & IIf(Len(mStrHost) = 0, "", " And [Host Name]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(mStrHost)) & " Order By Sno")
            End If
        End If

        Do While Not mRs.EOF
            mRs.Delete()
            ' Requery after each delete reloads the matching rows, and the loop ends once none
            ' remain.
            mRs.requery()
        Loop

        For I = 0 To lbConditions.Items.Count - 1
            mRs.AddNew()
            mRs("RLevel") = mStrLevel
            mRs("Domain Name") = mStrDNSDom
            mRs("Host Name") = mStrHost
            mRs("STab") = mStrTab
            ' Sno follows the list order, so for items 0, 1 and 2 it stores 1, 2 and 3, which is
            ' the order LoadConditions' Order By Sno restores.
            mRs("Sno") = I + 1
            mRs("Conditions") = GetItemString(lbConditions, I)
            mRs.Update()

        Next
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            Call ReportHelpers.CloseRecordset(mRs, False)
        Else
            Call ReportHelpers.CloseRecordsetEx(mRs)
        End If
        mCon.Close()

    End Sub

    ''' <summary>
    ''' Keeps the delete tooltip naming the last condition, since that is the item the delete button
    ''' removes.
    ''' </summary>
    Private Sub Toolbar1_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Toolbar1.MouseMove

        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim x As Single = Compatibility.VB6.PixelsToTwipsX(eventArgs.X)
        Dim y As Single = Compatibility.VB6.PixelsToTwipsY(eventArgs.Y)
        If Toolbar1.Items("delete").Enabled Then
            Toolbar1.Items("delete").ToolTipText = "Delete : " & GetItemString(lbConditions, lbConditions.Items.Count - 1)
        Else
            Toolbar1.Items("delete").ToolTipText = "Delete Condition       [Keyboard : Del]"
        End If
    End Sub

    ''' <summary>
    ''' Builds the field list through the shared mCon/mRs on the Access helpers, skipping columns of
    ''' type 203 and storing each type code as item data.
    ''' </summary>
    Private Sub LoadFields_orgianl()
        Dim i As Short
        Dim sCollection As String
        Try


            For Each sCollection In mcolQuery
                Call ReportHelpers.OpenConnection(mCon, GObj_DataHandler.DbName("."))
                Call ReportHelpers.OpenRecordSet(mRs, sCollection, mCon, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)

                cbField.Items.Clear()
                For i = 0 To mRs.Fields.Count - 1
                    If mRs.Fields(i).Type <> 203 Then
                        cbField.Items.Add("[" & mRs.Fields(i).Name & "]")
                        SetItemData(cbField, cbField.Items.Count - 1, mRs.Fields(i).Type)
                    End If
                Next i

                Call ReportHelpers.CloseRecordset(mRs, False)
                mCon.Close()

            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Number, MODULE_NAME, "LoadFields_orgianl")
        End Try
    End Sub

    ''' <summary>
    ''' Saves an empty list, which deletes the stored conditions for this key, then refreshes the
    ''' active child without any filter.
    ''' </summary>
    Private Sub btnClearFilter_Click(sender As Object, e As EventArgs) Handles ClearFilterButton.Click
        lbConditions.Items.Clear()
        SAVECriteria()
        Application.DoEvents()
        ClearFilterButton.Enabled = False
        Me.Close()


        If MainForm.ActiveMdiChild.Name = "frmManagerReport" Then
            CObj(MainForm.ActiveMdiChild).RefreshGridWithoutCollection(False, Nothing)
        Else

            NodeClicked(MainForm.ActiveMdiChild, False, "", "", False)
        End If
    End Sub

    ''' <summary>
    ''' Dispatches the named loading step while the status updater shows a non-cancellable marquee;
    ''' any exception is logged rather than shown to the user.
    ''' </summary>
    Private Sub objStatusUpdater_ProcessStart(sender As Object, e As ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Try
            Dim strProcess As String = e.ProcessName
            Select Case strProcess
                Case "LoadFields"

                    LoadFields_New()


                Case "LoadCondition"

                    LoadConditions()


                Case "LoadValues"
                    LoadValues(cbField.Text)
            End Select

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "objStatusUpdater_ProcessStart")
        End Try
    End Sub

End Class
End Namespace
