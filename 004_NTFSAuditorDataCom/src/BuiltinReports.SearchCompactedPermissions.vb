' Searches a trustee's advanced NTFS permission strings against the configured advanced permission
' set and stores the matches as report rows. The search routines look up the base permission
' string for a SID in a dictionary keyed by the SID plus an allow or deny suffix. Inherited
' entries are looked up first, then not-inherited ones under "$AllowNI" or "$DenyNI". Each routine
' hands the present and extra lists that SearchForEqualityPermissions fills to a store routine.
' StoreSearchCompactedPermissions joins up to six permission lists into text blocks and writes one
' row, either through an ADO recordset on PowerSearch.dat or, for SQL Server, through
' StoreSigleRowDataToAccessDB_NTFSV2. ExactPermissions, AdvancedPermissions, ReportName and
' SearchResultTableName are read from shared state rather than passed in.
Imports System.Net.NetworkInformation
Imports NTFSSecurityManagementSuiteCommon
Imports DocumentFormat.OpenXml.Drawing
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports System.Text.RegularExpressions
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.Collections.Concurrent


Partial Public Class BuiltinReports

    'Constants used to form filters for advanced Access control Permissions selection
    'Constant lookup Values
    ''' <summary>
    ''' Name of the table both backends write result rows into and under which the bad ACE list is
    ''' saved. It is joined directly into the query text, so it must hold a plain table name.
    ''' </summary>
    Private SearchResultTableName As String
    ''' <summary>
    ''' Writes one result row for a trustee on one item, carrying every matched permission list as
    ''' newline-separated text. Each list must be non-null: a Nothing list throws in its loop or in
    ''' the Count guard, lands in the Catch, is logged, and nothing is stored. ExactSearchMatch
    ''' chooses which joined blocks go into which columns. ExactPermissions decides whether the
    ''' extra inherited block is built at all.
    ''' </summary>
    Private Sub StoreSearchCompactedPermissions(ByVal Username As String, ByRef Sharename As String, ByRef SecurableItemname As String, ByRef FolderPath As String, ByVal ServerName As String, ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentExtraInheritedPermissions As List(Of String), ByVal PresentBaseItemPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), ByVal strCurrentSID As String, ByVal strAccessControlType As String, ByVal InheritanceEnabled As String, ByVal ItemObejectType As String, ByVal ItemInheritanceType As String, ByVal PresentExtraItemPermissions As List(Of String), ByVal PresentExtraNotInheritedPermissions As List(Of String), ByVal ExactSearchMatch As Boolean)
        Dim bInheritance As Boolean = False
        Dim ExtraPresentBaseInheritedPermissions As String
        Dim objDBConn As Object = Nothing
        Dim objDBRecordSet As Object = Nothing
        Dim strDBQuery As String = String.Empty
        Dim DbOpenSuccess As Boolean = False
        Dim TaskFolderPath As String = String.Empty
        Dim bRecordSetOpened As Boolean = False
        ' One builder per input list, so each list becomes its own text block and can be routed to
        ' a different column below.
        Dim ExtraPresentBaseInheritedPermissionsStr As New System.Text.StringBuilder
        Dim PresentBaseInheritedPermissionsStr As New System.Text.StringBuilder
        Dim PresentBaseItemPermissionsStr As New System.Text.StringBuilder
        Dim PresentBaseNotInheritedPermissionsStr As New System.Text.StringBuilder
        Dim ExtraPresentBaseItemPermissionsStr As New System.Text.StringBuilder
        Dim ExtraPresentBaseNotInheritedPermissionsStr As New System.Text.StringBuilder

        Try
            ' With ExactPermissions set, the extra inherited block stays empty, so "Additional
            ' Permissions" and "Special Extra Permissions" are written as empty text. The loop is
            ' skipped in that case, but PresentExtraInheritedPermissions is still counted in the
            ' guard further down, so it must not be Nothing.
            If ExactPermissions = False Then
                ' Both branches append the same way, so every entry gets a trailing space and a
                ' line break. For example, {"Read", "Write"} becomes "Read " & vbNewLine & "Write
                ' " & vbNewLine. An empty list leaves the builder empty.
                For Each ExtraPresentBaseInheritedPermissions In PresentExtraInheritedPermissions
                    If String.IsNullOrEmpty(ExtraPresentBaseInheritedPermissionsStr.ToString) = False Then
                        ExtraPresentBaseInheritedPermissionsStr.Append(ExtraPresentBaseInheritedPermissions).Append(" ").Append(vbNewLine)
                    Else
                        ExtraPresentBaseInheritedPermissionsStr.Append(ExtraPresentBaseInheritedPermissions).Append(" ").Append(vbNewLine)
                    End If
                Next
            End If

            ' The base inherited block feeds "Permissions" on an exact match and "Special
            ' Permissions" otherwise, for every inheritance type.
            For Each presentBaseinherited In PresentBaseInheritedPermissions
                If String.IsNullOrEmpty(PresentBaseInheritedPermissionsStr.ToString) = False Then
                    PresentBaseInheritedPermissionsStr.Append(presentBaseinherited).Append(" ").Append(vbNewLine)
                Else
                    PresentBaseInheritedPermissionsStr.Append(presentBaseinherited).Append(" ").Append(vbNewLine)
                End If
            Next

            ' The base item block is used only for items whose inheritance type is not
            ' NOTINHERITED, and only when the match is not exact.
            For Each presentBaseItem In PresentBaseItemPermissions
                If String.IsNullOrEmpty(PresentBaseItemPermissionsStr.ToString) = False Then
                    PresentBaseItemPermissionsStr.Append(presentBaseItem).Append(" ").Append(vbNewLine)
                Else
                    PresentBaseItemPermissionsStr.Append(presentBaseItem).Append(" ").Append(vbNewLine)
                End If
            Next

            ' The extra item block pairs with the base item block and goes to "Extra Permissions"
            ' in the same case.
            For Each ExtraPresentBaseItem In PresentExtraItemPermissions
                If String.IsNullOrEmpty(ExtraPresentBaseItemPermissionsStr.ToString) = False Then
                    ExtraPresentBaseItemPermissionsStr.Append(ExtraPresentBaseItem).Append(" ").Append(vbNewLine)
                Else
                    ExtraPresentBaseItemPermissionsStr.Append(ExtraPresentBaseItem).Append(" ").Append(vbNewLine)
                End If
            Next

            ' The base not-inherited block goes to "Permissions" when the item is NOTINHERITED and
            ' the match is not exact. The SQL Server path also uses it for that inheritance type.
            For Each presentBaseNotinherited In PresentBaseNotInheritedPermissions
                If String.IsNullOrEmpty(PresentBaseNotInheritedPermissionsStr.ToString) = False Then
                    PresentBaseNotInheritedPermissionsStr.Append(presentBaseNotinherited).Append(" ").Append(vbNewLine)
                Else
                    PresentBaseNotInheritedPermissionsStr.Append(presentBaseNotinherited).Append(" ").Append(vbNewLine)
                End If
            Next

            ' The extra not-inherited block pairs with the block above and lands in "Extra
            ' Permissions".
            For Each ExtraNotPresentBaseNotInheritedPermissions In PresentExtraNotInheritedPermissions
                If String.IsNullOrEmpty(ExtraPresentBaseNotInheritedPermissionsStr.ToString) = False Then
                    ExtraPresentBaseNotInheritedPermissionsStr.Append(ExtraNotPresentBaseNotInheritedPermissions).Append(" ").Append(vbNewLine)
                Else
                    ExtraPresentBaseNotInheritedPermissionsStr.Append(ExtraNotPresentBaseNotInheritedPermissions).Append(" ").Append(vbNewLine)
                End If
            Next

            ' No row is written unless at least one of the six lists has an entry. Six empty lists
            ' therefore leave both databases untouched and open no connection.
            If PresentBaseInheritedPermissions.Count > 0 OrElse PresentExtraInheritedPermissions.Count > 0 OrElse PresentBaseItemPermissions.Count > 0 OrElse PresentBaseNotInheritedPermissions.Count > 0 Or PresentExtraNotInheritedPermissions.Count > 0 OrElse PresentExtraItemPermissions.Count > 0 Then
                ' Only the MSAccess and SQLServer backend values are handled. Any other backend
                ' value falls through and stores nothing.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The Access-style store is the PowerSearch.dat file resolved by CurrentPath.
                    ' OpenConnection reports success through its return value, and that value
                    ' gates all recordset work.
                    DbOpenSuccess = OpenConnection(objDBConn, CurrentPath("PowerSearch.dat"))
                    ' The value written into "SecFolder/FilePath" is TaskFolderPath after this
                    ' call, while the untouched FolderPath goes into "FullFolderPath". The call
                    ' runs even when the connection failed to open.
                    GetLocationPath(FolderPath, TaskFolderPath, False)
                    If DbOpenSuccess Then
                        'Create a Recordset and Insert a row for Every record Found
                        strDBQuery = "SELECT * FROM  " & SearchResultTableName & " Where 1=2"
                        ' "Where 1=2" is never true, so the recordset opens with the table's
                        ' columns but no rows. It then serves only as a target for AddNew, and no
                        ' existing results are fetched.
                        bRecordSetOpened = OpenRecordSet(objDBRecordSet, strDBQuery, objDBConn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
                        If bRecordSetOpened Then
                            ' AddNew starts a pending row. Nothing reaches the table until Update
                            ' is called below.
                            objDBRecordSet.AddNew()
                            ' ReportName comes from shared state and tags the row with the report
                            ' task that produced it.
                            objDBRecordSet("TaskName") = ReportName
                            objDBRecordSet("Host Name") = ServerName
                            objDBRecordSet("SecShareName") = Sharename
                            objDBRecordSet("SecFolder/FileName") = SecurableItemname
                            objDBRecordSet("SecFolder/FilePath") = TaskFolderPath
                            objDBRecordSet("User/Group Name") = Username

                            ' Column choice, traced case by case. NOTINHERITED with no exact match
                            ' writes the not-inherited blocks to "Permissions"/"Extra
                            ' Permissions". Any other type with no exact match writes the item
                            ' blocks there. On an exact match both types write the inherited
                            ' blocks to "Permissions"/"Additional Permissions".
                            If String.Equals(ItemInheritanceType, NOTINHERITED, StringComparison.InvariantCultureIgnoreCase) Then
                                If ExactSearchMatch = False Then
                                    objDBRecordSet("Permissions") = PresentBaseNotInheritedPermissionsStr.ToString
                                    objDBRecordSet("Extra Permissions") = ExtraPresentBaseNotInheritedPermissionsStr.ToString
                                Else
                                    ' An exact match uses "Additional Permissions" for the extra
                                    ' block instead of "Extra Permissions", so the two modes fill
                                    ' different columns.
                                    objDBRecordSet("Permissions") = PresentBaseInheritedPermissionsStr.ToString
                                    objDBRecordSet("Additional Permissions") = ExtraPresentBaseInheritedPermissionsStr.ToString
                                End If

                            Else
                                ' Same split as the not-inherited branch, but the non-exact case
                                ' reads the item blocks instead.
                                If ExactSearchMatch = False Then
                                    objDBRecordSet("Permissions") = PresentBaseItemPermissionsStr.ToString
                                    objDBRecordSet("Extra Permissions") = ExtraPresentBaseItemPermissionsStr.ToString
                                Else
                                    objDBRecordSet("Permissions") = PresentBaseInheritedPermissionsStr.ToString
                                    objDBRecordSet("Additional Permissions") = ExtraPresentBaseInheritedPermissionsStr.ToString
                                End If
                            End If

                            ' Only a non-exact search also records the inherited blocks as special
                            ' permissions. An exact search leaves both special columns unset on
                            ' the new row.
                            If ExactSearchMatch = False Then
                                objDBRecordSet("Special Permissions") = PresentBaseInheritedPermissionsStr.ToString
                                objDBRecordSet("Special Extra Permissions") = ExtraPresentBaseInheritedPermissionsStr.ToString
                            End If

                            objDBRecordSet("SID") = strCurrentSID
                            objDBRecordSet("Access Control Type") = strAccessControlType
                            objDBRecordSet("Inherited") = InheritanceEnabled
                            objDBRecordSet("Object Type") = ItemObejectType

                            ' FullFolderPath keeps the path exactly as passed in, next to the
                            ' folder path derived by GetLocationPath above.
                            objDBRecordSet("FullFolderPath") = FolderPath
                            ' If the VB Err object reports an error at this point, the pending row
                            ' is cancelled and the error is logged under the "Storedata" tag. The
                            ' Update on the following line still runs afterwards.
                            If Err.Number <> 0 Then
                                bInheritance = False
                                objDBRecordSet.CancelUpdate()
                                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchCompactedPermissions-Storedata")
                            End If

                            ' Update commits the pending row to SearchResultTableName through the
                            ' recordset opened above.
                            objDBRecordSet.Update()
                            bInheritance = True
                        End If
                        ' Closing here and clearing the flag stops the Catch block from closing
                        ' the same recordset a second time if a later step throws.
                        Call CloseRecordset(objDBRecordSet, True)
                        bRecordSetOpened = False
                    End If
                    ' The connection is closed even when the recordset failed to open, because
                    ' this sits outside the bRecordSetOpened check. The flag is cleared for the
                    ' same reason as above.
                    CloseConnection(objDBConn)
                    DbOpenSuccess = False
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    'Use collections to pass multiple rows of data 
                    Dim StoredBadAcelList As New List(Of String)
                    ' The SQL Server path writes a single "present" and "extra" pair chosen by
                    ' inheritance type. Unlike the Access path, this choice does not depend on
                    ' ExactSearchMatch, which is passed through to the store call instead.
                    Dim PresentPermissionStr As String = String.Empty
                    Dim ExtraPresentPermissionStr As String = String.Empty

                    ' NOTINHERITED items carry the not-inherited blocks, and every other type
                    ' carries the item blocks. The inherited blocks are always passed separately
                    ' in the call below.
                    If String.Equals(ItemInheritanceType, NOTINHERITED, StringComparison.InvariantCultureIgnoreCase) Then
                        PresentPermissionStr = PresentBaseNotInheritedPermissionsStr.ToString
                        ExtraPresentPermissionStr = ExtraPresentBaseNotInheritedPermissionsStr.ToString
                    Else
                        PresentPermissionStr = PresentBaseItemPermissionsStr.ToString
                        ExtraPresentPermissionStr = ExtraPresentBaseItemPermissionsStr.ToString
                    End If

                    ' The table name, identity columns, both inherited blocks, the chosen pair,
                    ' the inheritance type and the exact-match flag all go to
                    ' StoreSigleRowDataToAccessDB_NTFSV2 in one call. StoredBadAcelList is handed
                    ' in as an empty list and read back afterwards.
                    StoreSigleRowDataToAccessDB_NTFSV2(SearchResultTableName, ServerName, Sharename, SecurableItemname, FolderPath, Username, PresentBaseInheritedPermissionsStr.ToString, ExtraPresentBaseInheritedPermissionsStr.ToString, strCurrentSID, strAccessControlType, InheritanceEnabled, ItemObejectType, StoredBadAcelList, PresentPermissionStr, ItemInheritanceType, ExtraPresentPermissionStr, ExactSearchMatch)

                    Dim BadListString As String = String.Empty
                    ' If the store call left entries in the list, they are joined with semicolons
                    ' and saved under the same table name. For example, {"A","B"} is saved as
                    ' "A;B". An empty list saves nothing.
                    If StoredBadAcelList.Count > 0 Then
                        BadListString = String.Join(";", StoredBadAcelList.ToArray)
                        SaveBadAceList(SearchResultTableName, BadListString)
                    End If
                End If
            End If
        Catch ex As Exception
            ' In a Catch block VB fills Err from the caught exception, so the log receives that
            ' exception's number and text.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchCompactedPermissions")
            ' The flags are still True only if the failure happened before the normal close, so
            ' each resource is closed at most once.
            If bRecordSetOpened Then Call CloseRecordset(objDBRecordSet, True)
            If DbOpenSuccess Then CloseConnection(objDBConn)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the trustee's base advanced permission for the given allow or deny type, first
    ''' under the inherited key and then under the not-inherited key. Each matched permission is
    ''' stored as its own row through StoreSearchCompactedPermissions. Rows from the first lookup
    ''' are flagged YES and rows from the second NO. An InheritanceType other than ALLOW_ONLY or
    ''' DENY_ONLY matches neither Select, so nothing is stored.
    ''' </summary>
    Public Function SearchForAdvancedPermissions_BACK(ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObejectType As String) As Boolean
        Dim PresentBaseInheritedPermissions As New List(Of String)
        Dim ExtraPresentBaseInheiritedPermissions As New List(Of String)
        Dim BaseAdvancePermission As String = String.Empty
        Try
            ' The first Select handles only the inherited key: the SID followed by the ALLOW or
            ' DENY constant.
            Select Case InheritanceType
                Case ALLOW_ONLY
                    ' ContainsKey gates the lookup, and an empty stored value is skipped too, so a
                    ' SID with no entry or an empty entry produces no rows.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, BaseAdvancePermission)
                        If String.IsNullOrEmpty(BaseAdvancePermission) = False Then
                            ' SearchForEqualityPermissions compares the base permission against
                            ' AdvancedPermissions for this SID and fills the two lists passed in:
                            ' exact matches into the first, extra matches into the second.
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, BaseAdvancePermission, PresentBaseInheritedPermissions, ExtraPresentBaseInheiritedPermissions)
                            If PresentBaseInheritedPermissions.Count > 0 Then
                                ' One row is stored per matched permission, so three matches
                                ' produce three separate rows for the same item and trustee.
                                For Each OutputPermissionVar In PresentBaseInheritedPermissions
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, OutputPermissionVar, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType)
                                Next
                            End If
                            ' Extra matches are stored only when ExactPermissions is off. `And`
                            ' evaluates both operands, but both are plain reads, so this has no
                            ' side effect.
                            If ExtraPresentBaseInheiritedPermissions.Count > 0 And ExactPermissions = False Then
                                For Each OutputPermissionVarExtra In ExtraPresentBaseInheiritedPermissions
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, OutputPermissionVarExtra, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType)
                                Next
                            End If
                        End If
                    End If
                Case DENY_ONLY
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, BaseAdvancePermission)
                        If String.IsNullOrEmpty(BaseAdvancePermission) = False Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, BaseAdvancePermission, PresentBaseInheritedPermissions, ExtraPresentBaseInheiritedPermissions)
                            If PresentBaseInheritedPermissions.Count > 0 Then
                                For Each OutputPermissionVar In PresentBaseInheritedPermissions
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, OutputPermissionVar, strCurrentSID, DENY_ONLY, YES, ItemObejectType)
                                Next
                            End If
                            If ExtraPresentBaseInheiritedPermissions.Count > 0 And ExactPermissions = False Then
                                For Each OutputPermissionVarExtra In ExtraPresentBaseInheiritedPermissions
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, OutputPermissionVarExtra, strCurrentSID, DENY_ONLY, YES, ItemObejectType)
                                Next
                            End If
                        End If
                    End If
            End Select
            ' The lists and the looked-up value are reset between the two passes. Without the
            ' reset, rows already stored as inherited would be stored again, flagged NO, in the
            ' not-inherited pass.
            PresentBaseInheritedPermissions.Clear()
            ExtraPresentBaseInheiritedPermissions.Clear()
            BaseAdvancePermission = String.Empty
            ' The second Select repeats the search under the not-inherited key. For example, SID
            ' "S-1-5-32-544" gives the key "S-1-5-32-544$AllowNI" for ALLOW_ONLY.
            Select Case InheritanceType
                Case ALLOW_ONLY
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$AllowNI") Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$AllowNI", BaseAdvancePermission)
                        If String.IsNullOrEmpty(BaseAdvancePermission) = False Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, BaseAdvancePermission, PresentBaseInheritedPermissions, ExtraPresentBaseInheiritedPermissions)
                            If PresentBaseInheritedPermissions.Count > 0 Then
                                For Each OutputPermissionVar In PresentBaseInheritedPermissions
                                    ' NO in this position marks the row as not inherited, in
                                    ' contrast to YES in the first pass.
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, OutputPermissionVar, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType)
                                Next
                            End If
                            If ExtraPresentBaseInheiritedPermissions.Count > 0 And ExactPermissions = False Then
                                For Each OutputPermissionVarExtra In ExtraPresentBaseInheiritedPermissions
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, OutputPermissionVarExtra, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType)
                                Next
                            End If

                        End If
                    End If
                Case DENY_ONLY
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$DenyNI") Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$DenyNI", BaseAdvancePermission)
                        If String.IsNullOrEmpty(BaseAdvancePermission) = False Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, BaseAdvancePermission, PresentBaseInheritedPermissions, ExtraPresentBaseInheiritedPermissions)
                            If PresentBaseInheritedPermissions.Count > 0 Then
                                For Each OutputPermissionVar In PresentBaseInheritedPermissions
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, OutputPermissionVar, strCurrentSID, DENY_ONLY, NO, ItemObejectType)
                                Next
                            End If
                            If ExtraPresentBaseInheiritedPermissions.Count > 0 And ExactPermissions = False Then
                                For Each OutputPermissionVarExtra In ExtraPresentBaseInheiritedPermissions
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, OutputPermissionVarExtra, strCurrentSID, DENY_ONLY, NO, ItemObejectType)
                                Next
                            End If

                        End If
                    End If
            End Select
        Catch ex As Exception
            ' Errors from either pass are logged under "SearchForAdvancedPermissions", and rows
            ' stored before the failure stay stored.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForAdvancedPermissions")
        End Try
    End Function
    ''' <summary>
    ''' Performs the same two-pass search as the routine above, but runs both the inherited and
    ''' not-inherited lookups inside a single Case for the chosen allow or deny type. Every matched
    ''' permission is stored as a separate row, with YES for inherited and NO for not inherited.
    ''' </summary>
    Public Function SearchForAdvancedPermissions_backup(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObejectType As String) As Boolean
        Dim PresentPermissions As New List(Of String)
        Dim ExtraPresentBaseInheiritedPermissions As New List(Of String)
        Dim BaseAdvancePermission As String = String.Empty
        Try
            ' Only ALLOW_ONLY and DENY_ONLY are handled. Any other value leaves the method without
            ' storing anything.
            Select Case InheritanceType

                Case ALLOW_ONLY
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, BaseAdvancePermission)
                        If String.IsNullOrEmpty(BaseAdvancePermission) = False Then
                            ' PresentPermissions receives the equality matches for the inherited
                            ' allow entry. The extra list is filled in the same call.
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, BaseAdvancePermission, PresentPermissions, ExtraPresentBaseInheiritedPermissions)
                            If PresentPermissions.Count > 0 Then
                                For Each OutputPermissionVar In PresentPermissions
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, OutputPermissionVar, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType)
                                Next
                            End If
                            If ExtraPresentBaseInheiritedPermissions.Count > 0 And ExactPermissions = False Then
                                For Each OutputPermissionVarExtra In ExtraPresentBaseInheiritedPermissions
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, OutputPermissionVarExtra, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType)
                                Next
                            End If
                        End If
                    End If


                    ' Clearing the lists before the not-inherited lookup keeps inherited matches
                    ' out of the rows flagged NO.
                    PresentPermissions.Clear()
                    ExtraPresentBaseInheiritedPermissions.Clear()

                    BaseAdvancePermission = String.Empty

                    ' The not-inherited allow entry lives under the literal "$AllowNI" suffix, not
                    ' under the ALLOW constant.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$AllowNI") Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$AllowNI", BaseAdvancePermission)
                        If String.IsNullOrEmpty(BaseAdvancePermission) = False Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, BaseAdvancePermission, PresentPermissions, ExtraPresentBaseInheiritedPermissions)

                            If PresentPermissions.Count > 0 Then

                                For Each OutputPermissionVarNotInherited In PresentPermissions
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, OutputPermissionVarNotInherited, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType)
                                Next

                            End If
                            If ExtraPresentBaseInheiritedPermissions.Count > 0 And ExactPermissions = False Then
                                For Each ExtraPresentPerm In ExtraPresentBaseInheiritedPermissions
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExtraPresentPerm, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType)
                                Next
                            End If
                        End If
                    End If
                ' The deny branch mirrors the allow branch: the DENY-suffixed key first with YES,
                ' then "$DenyNI" with NO.
                Case DENY_ONLY
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, BaseAdvancePermission)
                        If String.IsNullOrEmpty(BaseAdvancePermission) = False Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, BaseAdvancePermission, PresentPermissions, ExtraPresentBaseInheiritedPermissions)
                            If PresentPermissions.Count > 0 Then
                                For Each OutputPermissionVar In PresentPermissions
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, OutputPermissionVar, strCurrentSID, DENY_ONLY, YES, ItemObejectType)
                                Next
                            End If
                            If ExtraPresentBaseInheiritedPermissions.Count > 0 And ExactPermissions = False Then
                                For Each OutputPermissionVarExtra In ExtraPresentBaseInheiritedPermissions
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, OutputPermissionVarExtra, strCurrentSID, DENY_ONLY, YES, ItemObejectType)
                                Next
                            End If
                        End If
                    End If

                    ' The same reset as in the allow branch, so the not-inherited deny rows hold
                    ' only their own matches.
                    PresentPermissions.Clear()
                    ExtraPresentBaseInheiritedPermissions.Clear()

                    BaseAdvancePermission = String.Empty
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$DenyNI") Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$DenyNI", BaseAdvancePermission)
                        If String.IsNullOrEmpty(BaseAdvancePermission) = False Then

                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, BaseAdvancePermission, PresentPermissions, ExtraPresentBaseInheiritedPermissions)

                            If PresentPermissions.Count > 0 Then
                                For Each OutputPermissionVarNotInherited In PresentPermissions
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, OutputPermissionVarNotInherited, strCurrentSID, DENY_ONLY, NO, ItemObejectType)
                                Next
                            End If

                            If ExtraPresentBaseInheiritedPermissions.Count > 0 And ExactPermissions = False Then
                                For Each ExtraPresentPerm In ExtraPresentBaseInheiritedPermissions
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ExtraPresentPerm, strCurrentSID, DENY_ONLY, NO, ItemObejectType)
                                Next
                            End If

                        End If
                    End If
            End Select
        Catch ex As Exception
            ' Errors are logged under the same tag as the routine above, so log entries do not
            ' show which of the two routines failed.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForAdvancedPermissions")
        End Try
    End Function
    ''' <summary>
    ''' Runs the two-pass allow or deny search like the routines above. Instead of one store call
    ''' per permission, each pass passes both whole match lists to
    ''' StoreAllItemsSearchCompactedPermissions, with YES for the inherited pass and NO for the
    ''' not-inherited pass.
    ''' </summary>
    Public Function SearchAllItemsForAdvancedPermissions_BACK(ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ObjectType As String) As Boolean
        Dim PresentBaseInheritedPermissions As New List(Of String)
        Dim ExtraPresentBaseInheiritedPermissions As New List(Of String)
        Dim BaseAdvancePermission As String = String.Empty
        Try
            Select Case InheritanceType
                Case ALLOW_ONLY
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, BaseAdvancePermission)
                        If String.IsNullOrEmpty(BaseAdvancePermission) = False Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, BaseAdvancePermission, PresentBaseInheritedPermissions, ExtraPresentBaseInheiritedPermissions)
                            ' The store call is made whenever the base value is non-empty, even if
                            ' SearchForEqualityPermissions found no matches and both lists are
                            ' empty.
                            StoreAllItemsSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentBaseInheritedPermissions, ExtraPresentBaseInheiritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ObjectType)
                        End If
                    End If
                    ' The reset between passes keeps the inherited matches out of the list handed
                    ' over for the not-inherited entry.
                    PresentBaseInheritedPermissions.Clear()
                    ExtraPresentBaseInheiritedPermissions.Clear()
                    BaseAdvancePermission = String.Empty
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$AllowNI") Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$AllowNI", BaseAdvancePermission)
                        If String.IsNullOrEmpty(BaseAdvancePermission) = False Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, BaseAdvancePermission, PresentBaseInheritedPermissions, ExtraPresentBaseInheiritedPermissions)
                            ' The same lists are reused and passed by reference to the store call.
                            ' Because they are cleared right after use, they must not be kept for
                            ' later reading.
                            StoreAllItemsSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentBaseInheritedPermissions, ExtraPresentBaseInheiritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ObjectType)
                        End If
                    End If
                Case DENY_ONLY
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, BaseAdvancePermission)
                        If String.IsNullOrEmpty(BaseAdvancePermission) = False Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, BaseAdvancePermission, PresentBaseInheritedPermissions, ExtraPresentBaseInheiritedPermissions)
                            StoreAllItemsSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentBaseInheritedPermissions, ExtraPresentBaseInheiritedPermissions, strCurrentSID, DENY_ONLY, YES, ObjectType)
                        End If
                    End If
                    PresentBaseInheritedPermissions.Clear()
                    ExtraPresentBaseInheiritedPermissions.Clear()
                    BaseAdvancePermission = String.Empty
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$DenyNI") Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & "$DenyNI", BaseAdvancePermission)
                        If String.IsNullOrEmpty(BaseAdvancePermission) = False Then
                            SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, BaseAdvancePermission, PresentBaseInheritedPermissions, ExtraPresentBaseInheiritedPermissions)
                            StoreAllItemsSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, PresentBaseInheritedPermissions, ExtraPresentBaseInheiritedPermissions, strCurrentSID, DENY_ONLY, NO, ObjectType)
                        End If
                    End If
            End Select
        Catch ex As Exception
            ' Errors are logged under the "SearchAlItemsForAdvancedPermissions" tag, which is
            ' spelled differently from the method name, so search the log for it exactly as
            ' written.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAlItemsForAdvancedPermissions")
        End Try
    End Function
End Class
