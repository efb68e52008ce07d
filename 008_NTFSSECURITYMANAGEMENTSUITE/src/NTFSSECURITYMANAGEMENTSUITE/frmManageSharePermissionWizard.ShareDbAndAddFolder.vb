' Stages share-permission data into database tables and maintains the list of shared folders the
' user adds to the wizard. cmdAddFolder_Click validates a typed UNC path and resolves the domain
' of the path's computer. It then passes the path to AddSharedFolderRow, which adds a keyed
' listview row and a SharedFolderInfo entry to a collection, and finally calls Handling_Button to
' refresh the navigation buttons. RemoveAccountWithSamePermissionDB and SaveAllShareIntoDB each
' empty one table and then walk _shareFoldersGrid, writing records built from matching
' _aceInformationList entries. Along the way they add names to the shared lists
' lstSelectedAccounts, lstPermission and lstSelectedShares, so _aceInformationList must be filled
' before either is called.
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports System.Linq
Imports System.Collections.Generic
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManageSharePermissionWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds tblDeleteAccountsList with one row per ACE, across all grid shares, whose
    ''' permission and allow/deny kind match the arguments. For example, with mpermisison "Change"
    ''' and actionToPerform "Allow", an ACE with Permission "Read and Change" and AllowORDeny True
    ''' is written, while the same ACE with AllowORDeny False is not.
    ''' </summary>
    Private Sub RemoveAccountWithSamePermissionDB(ByVal actionToPerform As String, ByVal mpermisison As String)
        Dim pDB As Object = Nothing
        Dim myRs As Object = Nothing
        Try
            Dim strdbName = StartupModule.GObj_DataHandler.DbName("SharePermissionManager")
            ' The table is emptied first, so after the call it holds only the rows written by this
            ' run.
            ReportHelpers.DeleteTableRows("tblDeleteAccountsList", strdbName, "")
            pDB = CreateObject("ADODB.Connection")
            If ReportHelpers.OpenConnection(pDB, strdbName) Then
                myRs = CreateObject("ADODB.Recordset")

                ' The condition 1=2 returns no rows; the recordset is opened only to get the
                ' table's columns for AddNew.
                If ReportHelpers.OpenRecordSet(myRs, "Select * from [tblDeleteAccountsList] where 1=2", pDB, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) Then
                    For Each row As DataGridViewRow In _shareFoldersGrid.Rows
                        ' Grid rows whose first cell equals Share_folder are skipped; every other
                        ' row is treated as a share path.
                        If Not row.Cells(0).Value = Share_folder Then
                            ' Paths are compared ignoring case, so an ACE stored under
                            ' "\\SRV\Data" matches a grid cell holding "\\srv\data".
                            Dim lstAccounts = _aceInformationList.Where(Function(itm) String.Equals(itm.SharePath, row.Cells(0).Value, StringComparison.InvariantCultureIgnoreCase)).ToList()
                            For Each itm In lstAccounts
                                Dim names As String = ""
                                ' actionToPerform must be "Allow" or "Deny" (in any case) for any
                                ' ACE to match, because these are the only two values produced
                                ' here.
                                Dim accessType As String = IIf(itm.AllowORDeny = True, "Allow", "Deny")
                                ' The parameter itself is reassigned, so every later ACE and the
                                ' stored Permissions column use "Read and Change" rather than
                                ' "Change".
                                If String.Equals(mpermisison, "Change", System.StringComparison.InvariantCultureIgnoreCase) Then
                                    mpermisison = "Read and Change"
                                End If

                                If String.Equals(itm.Permission, mpermisison, StringComparison.InvariantCultureIgnoreCase) And String.Equals(accessType, actionToPerform, StringComparison.InvariantCultureIgnoreCase) Then
                                    myRs.AddNew()
                                    ' These lists are not cleared here, so names from earlier
                                    ' calls remain; the Contains checks only keep each name from
                                    ' appearing twice.
                                    If Not lstSelectedAccounts.Contains(itm.UserName) Then
                                        lstSelectedAccounts.Add(itm.UserName)
                                    End If
                                    If Not lstPermission.Contains(mpermisison) Then
                                        lstPermission.Add(mpermisison)
                                    End If

                                    ' Server Name is filled only when a computer name can be taken
                                    ' from the UNC path; otherwise that column is left unset.
                                    If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(row.Cells(0).Value, names) Then myRs("Server Name").Value = names
                                    myRs("Domain Name").Value = itm.DomainName
                                    myRs("Share Path").Value = row.Cells(0).Value
                                    ' GetFileName returns the last path segment, so "\\srv\data"
                                    ' is stored with Share Name "data".
                                    myRs("Share Name").Value = System.IO.Path.GetFileName(row.Cells(0).Value)
                                    myRs("Account Name").Value = itm.UserName
                                    myRs("Permissions").Value = mpermisison
                                    myRs("Access Type").Value = actionToPerform
                                    myRs("Share Local Path").Value = itm.ShareLocalPath
                                    myRs.Update()
                                End If
                            Next
                        End If
                    Next
                    ReportHelpers.CloseRecordset(myRs, True)
                End If
                ReportHelpers.CloseConnection(pDB)
            End If
        Catch ex As Exception
            ' Errors are logged and rethrown, so the caller does not finish as if the rows were
            ' saved.
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "SaveAllAccountsIntoDB")
            Throw
        Finally
            ' The Finally block runs on both the success path and the rethrow path, releasing the
            ' recordset and connection either way.
            ReportHelpers.CloseRecordset(myRs, True)
            ReportHelpers.CloseConnection(pDB)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds tblSelectedShare with one row per grid share, recording the action, the
    ''' maximum-user count, the domain and a user name. Unlike RemoveAccountWithSamePermissionDB, it
    ''' logs errors without rethrowing, so the caller carries on even if some rows were never
    ''' written.
    ''' </summary>
    Private Sub SaveAllShareIntoDB(ByVal Actionperfirmed As String)
        Dim myMaxUser As Int32
        Dim lstUsers As List(Of ACE_Information) = New List(Of ACE_Information)
        Dim pDB As Object = Nothing
        Dim myRs As Object = Nothing
        Try
            Dim strdbName = StartupModule.GObj_DataHandler.DbName("SharePermissionManager")
            ReportHelpers.DeleteTableRows("tblSelectedShare", strdbName, "")
            pDB = CreateObject("ADODB.Connection")
            If ReportHelpers.OpenConnection(pDB, strdbName) Then
                myRs = CreateObject("ADODB.Recordset")

                If ReportHelpers.OpenRecordSet(myRs, "Select * from [tblSelectedShare] where 1=2", pDB, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) Then
                    For Each row As DataGridViewRow In _shareFoldersGrid.Rows
                        If Not row.Cells(0).Value = Share_folder Then
                            lstUsers.Clear()

                            lstUsers = _aceInformationList.Where(Function(itm) String.Equals(itm.SharePath, row.Cells(0).Value, StringComparison.InvariantCultureIgnoreCase)).ToList()
                            ' The maximum-user count comes from the first ACE found for the share;
                            ' a share with no ACE entries is stored with 0.
                            If lstUsers.Count > 0 Then
                                myMaxUser = lstUsers(0).Maximumusers
                            Else
                                myMaxUser = 0
                            End If

                            Dim names As String = ""
                            myRs.AddNew()

                            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(row.Cells(0).Value, names) Then _
                               myRs("Server Name").Value = names
                            ' lstSelectedShares keeps each share path only once, even when this
                            ' method runs several times.
                            If Not lstSelectedShares.Contains(row.Cells(0).Value) Then
                                lstSelectedShares.Add(row.Cells(0).Value)
                            End If
                            myRs("Share Path").Value = row.Cells(0).Value
                            myRs("Share Name").Value = System.IO.Path.GetFileName(row.Cells(0).Value)
                            myRs("Action Performed").Value = Actionperfirmed
                            myRs("Maximum Users").Value = myMaxUser
                            ' The row's Tag holds the domain. A row with no Tag throws at this
                            ' point, and the exception ends the loop, so no later shares are
                            ' written.
                            myRs("Domain Name").Value = row.Tag.ToString()
                            Dim suser As String = ""
                            Dim spwd As String = ""
                            ' Credentials are looked up by the Tag's domain first and then by the
                            ' server name if no user was found. Only the user name is saved; spwd
                            ' is never written.
                            NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(row.Tag, suser, spwd)
                            If String.IsNullOrEmpty(suser) Then
                                NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(names, suser, spwd)
                            End If
                            myRs("User Name").Value = suser
                            myRs.Update()
                        End If
                    Next
                    ReportHelpers.CloseRecordset(myRs, True)
                End If
                ReportHelpers.CloseConnection(pDB)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "SaveAllAccountsIntoDB")
        Finally
            ReportHelpers.CloseRecordset(myRs, True)
            ReportHelpers.CloseConnection(pDB)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the typed path, rejects duplicates and paths that cannot be reached, then adds the
    ''' share. The evaluation-message flag is reset on every click, so the five-folder notice can
    ''' appear once per attempt.
    ''' </summary>
    Private Sub cmdAddFolder_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFolder.Click
        Dim bLimitExceeded As Boolean
        Dim ComputerName As String = ""
        Dim DomainName As String = ""
        Dim pErr As String = ""
        Dim RetObj As Object = Nothing
        Dim pWindowsDomain As String = ""
        Try
            Dim strFolderPath As String = Trim(txtFolderPath.Text)

            '''''''''''''''''''''''''''''''''''''''''
            'Commin to Evaluation
            _evaluationLimitShown = False
            '''''''''''''''''''''''''''''''''''''''''

            If Microsoft.VisualBasic.Right(strFolderPath, 1) = "\" Then
                ' One trailing backslash is removed, so "\\srv\share\" becomes "\\srv\share"
                ' before validation and duplicate checks.
                strFolderPath = Mid(strFolderPath, 1, Len(strFolderPath) - 1)

            End If
            If ReportHelpers.IsValidUNCPath(strFolderPath) = False Then
                MsgBox("The share UNC path is incorrect.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                Exit Sub

            Else
                ' Splitting "\\srv\share" gives "", "", "srv", "share" (4 parts), which is
                ' accepted, while "\\srv\share\sub" gives 5 parts and is rejected, so only
                ' top-level shares are allowed.
                Dim lstStr As String() = strFolderPath.Split(New Char() {"\"c})
                If lstStr.Length >= 5 Then
                    MsgBox("The share UNC path is incorrect.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            End If

            ' The duplicate check uses the listview, so a path already added in this session is
            ' refused before any network lookup.
            If ReportHelpers.ListItemPresent(lvwFolders, strFolderPath) Then
                MsgBox("The specified shared UNC path already exists in the list.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                Exit Sub
            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''
            If mGlob.GB_FullVersion = False Then
                ' When mGlob.GB_FullVersion is False, the computer's domain must resolve, or the
                ' folder is refused with a message.
                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strFolderPath, ComputerName) = True Then
                    If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(ComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, pWindowsDomain, DomainName, RetObj) = True Then
                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(pWindowsDomain) = True Then
                            MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                            Exit Sub
                        End If
                    Else
                        pErr = "An unknown error occurred."
                        If Not IsNothing(RetObj) Then
                            ' On failure, the second element of RetObj carries the error text
                            ' shown to the user; without it, a generic message is used.
                            pErr = CStr(RetObj(1))
                            RetObj = Nothing
                        End If
                        MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(ComputerName) & ":" & vbCrLf & pErr, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                        Exit Sub
                    End If
                End If
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''''

            NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strFolderPath, ComputerName)

            ' The lookup is repeated for every version and its return value is ignored; only
            ' whether both domain strings came back non-empty decides the branch below.
            NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(ComputerName, Nothing, Nothing, True, Me.Handle.ToInt32, pWindowsDomain, DomainName, RetObj)


            If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(pWindowsDomain) = False And NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(DomainName) = False Then
                Dim pstrTempUserName As String
                pstrTempUserName = String.Empty
                ' With pWindowsDomain "X" and DomainName "Y", this builds "DX\Y", which is passed
                ' to AddSharedFolderRow as CompleteName.
                pstrTempUserName = "D" + pWindowsDomain + "\" + DomainName
                ' Both branches refuse a path that exists neither as a directory nor as a file, so
                ' the share must be reachable from this machine.
                If Directory.Exists(strFolderPath) = False And File.Exists(strFolderPath) = False Then
                    MsgBox("Unable to access """ & strFolderPath & """", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                    Exit Sub
                Else
                    AddSharedFolderRow(lvwFolders, strFolderPath, _collectedFolders, pstrTempUserName, bLimitExceeded)
                End If
            Else
                If Directory.Exists(strFolderPath) = False And File.Exists(strFolderPath) = False Then
                    MsgBox("Unable to access """ & strFolderPath & """", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                    Exit Sub
                Else
                    AddSharedFolderRow(lvwFolders, strFolderPath, _collectedFolders, "", bLimitExceeded)
                End If
            End If
            ' The button refresh and clearing of the text box happen only on paths that reach this
            ' point; every early exit leaves the typed text in place for correction.
            Handling_Button()
            txtFolderPath.Text = Nothing
            If Not IsNothing(RetObj) Then
                RetObj = Nothing
            End If
        Catch ex As Exception
            ' Errors are only logged here; the user sees no message and the text box is not
            ' cleared.
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "cmdAddFolder_Click")
        End Try
    End Sub
    Private Sub Handling_Button()
        ' Next is enabled whenever the list has any item, so the selection check only matters when
        ' the list is empty.
        cmdNext.Enabled = lvwFolders.Items.Count > 0 Or ReportHelpers.IsAnySharedFolderSelectedInListview(lvwFolders)
        _browseButton2.Enabled = lvwFolders.Items.Count > 0
    End Sub

    ''' <summary>
    ''' Adds a folder row keyed by the lowercase path, plus a matching SharedFolderInfo keyed the
    ''' same way in ObjColl. On Error Resume Next means a failing step is skipped rather than ending
    ''' the method, so a row can be added even when a later step fails. The third argument of
    ''' ListView.Items.Add(key, text, imageKey) is the image key, so CompleteName is used as that
    ''' key.
    ''' </summary>
    Private Sub AddSharedFolderRow(ByRef lstView As ListView, ByRef strFolderPath As String, ByRef ObjColl As Collection, ByVal CompleteName As String, ByRef BlnLimitExceeded As Boolean)
        On Error Resume Next

        If NTFSSecurityManagementSuiteCommon.mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
            _isEvaluationLimited = True
        Else
            _isEvaluationLimited = False
        End If
        If lstView Is Nothing Then
            Exit Sub
        Else
            Dim litem As ListViewItem
            Err.Clear()
            ' Items.Item(key) returns Nothing when no item has that key, which is how a
            ' not-yet-listed path is recognised; because keys are lowercase, the check ignores
            ' case.
            litem = lstView.Items.Item(LCase(strFolderPath))
            If litem Is Nothing Then
                If _isEvaluationLimited = False Then
                    litem = lstView.Items.Add(LCase(strFolderPath), strFolderPath, CompleteName)
                    Dim objinfo As SharedFolderInfo
                    Dim bIncludeSubFolder As Boolean
                    Dim lAllFolderLevel As Int16
                    Err.Clear()

                    objinfo = New SharedFolderInfo
                    objinfo.SharedFolderName = strFolderPath

                    ' The include-subfolders flag and the level are read from a freshly
                    ' constructed SharedFolderInfo, so each new row shows that type's defaults.
                    bIncludeSubFolder = objinfo.IncludeSubFolders
                    lAllFolderLevel = objinfo.SubFolderLevel
                    ObjColl.Add(objinfo, LCase$(strFolderPath))
                    objinfo = Nothing

                    ' A newly added item has only its own text as subitem 0, so Count is 1 and the
                    ' insert path runs, putting the flag at index 1 and the level at index 2.
                    If litem.SubItems.Count > 1 Then
                        litem.SubItems.Item(0).Text = bIncludeSubFolder
                    Else
                        litem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, bIncludeSubFolder))
                    End If
                    ' A level of 0 is shown as "All"; any other level, such as 2, is shown as that
                    ' number.
                    If lAllFolderLevel = 0 Then
                        If litem.SubItems.Count > 2 Then
                            litem.SubItems.Item(1).Text = "All"
                        Else
                            litem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If litem.SubItems.Count > 2 Then
                            litem.SubItems.Item(1).Text = lAllFolderLevel
                        Else
                            litem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, lAllFolderLevel))
                        End If
                    End If
                Else
                    ' The evaluation branch repeats the same steps, but only while fewer than 5
                    ' items are listed: with 4 items a fifth is added, and a sixth is refused.
                    If lstView.Items.Count < 5 Then
                        litem = lstView.Items.Add(LCase(strFolderPath), strFolderPath, CompleteName)
                        Dim objinfo As SharedFolderInfo
                        Dim bIncludeSubFolder As Boolean
                        Dim lAllFolderLevel As Int16
                        Err.Clear()

                        objinfo = New SharedFolderInfo
                        objinfo.SharedFolderName = strFolderPath

                        bIncludeSubFolder = objinfo.IncludeSubFolders
                        lAllFolderLevel = objinfo.SubFolderLevel
                        ObjColl.Add(objinfo, LCase$(strFolderPath))
                        objinfo = Nothing

                        If litem.SubItems.Count > 1 Then
                            litem.SubItems.Item(0).Text = bIncludeSubFolder
                        Else
                            litem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, bIncludeSubFolder))
                        End If
                        If lAllFolderLevel = 0 Then
                            If litem.SubItems.Count > 2 Then
                                litem.SubItems.Item(1).Text = "All"
                            Else
                                litem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                            End If
                        Else
                            If litem.SubItems.Count > 2 Then
                                litem.SubItems.Item(1).Text = lAllFolderLevel
                            Else
                                litem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, lAllFolderLevel))
                            End If
                        End If
                    ElseIf _evaluationLimitShown = False Then
                        ' Setting the flag stops the notice from repeating until
                        ' cmdAddFolder_Click resets it, and BlnLimitExceeded reports the refusal
                        ' back through the ByRef argument.
                        _evaluationLimitShown = True
                        BlnLimitExceeded = True
                        MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                    End If
                End If
            End If
        End If
    End Sub
End Class
End Namespace
