' Builds SQL text for a report grid by joining a select list, the FROM part that GetSQL returns
' for strUNCFolderPathName, FilterString, the user filter from ARK_Support.GetFilter, GroupBy and
' an ORDER BY clause. OrderBy picks the sort columns from the report id held in
' objDataHandler.GStr_Tab. IncludeMember adds member columns to many of those lists, and search
' reports get a list chosen from the permission selections. The Query properties differ only in
' which of these pieces they join. Each one whose select list uses CustomFields first writes the
' formatted list back into CustomFields, so reading it changes shared state.
Imports NTFSAuditorManager.[Object]
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports System.Text.RegularExpressions
Imports Pelvera.Common.FileInformation

Partial Public Class Reports

    ''' <summary>
    ''' Name read by every query property. The FROM clause comes from GetSQL, which, like ordering
    ''' and grouping, follows objDataHandler.GStr_Tab, and selects the rows of the folder last set
    ''' by PutUNCFolderPathName (every folder's rows while none is set).
    ''' </summary>
    Private bStr_Tab As String

    ''' <summary>
    ''' Returns an ORDER BY clause for the current report, or Nothing. The report id is GStr_Tab
    ''' with every "Reports-" removed, so "Reports-Report212" selects the Report212 case. A
    ''' non-blank CustomFields replaces whatever clause the Select Case chose.
    ''' </summary>
    Public ReadOnly Property OrderBy() As String
        Get
            Dim strFields As String = Nothing
            ' VB Replace removes every occurrence of the prefix, not only a leading one. A tab
            ' name that matches no listed id falls through to Case Else.
            Select Case Replace(objDataHandler.GStr_Tab, "Reports-", "")
                ' default Ordering  for the Report210
                Case "Report210"
                    strFields = "ORDER BY [Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner]"
                    ' default Ordering  for the Report211
                Case "Report211"


                    ' When IncludeMember is true, [Members], [Member Type] and [Sub-Group Members]
                    ' go right after [Account Type]. Group rows that share a folder and account
                    ' are then sorted by member before access details. The same pattern holds for
                    ' the other reports that test IncludeMember.
                    If (IncludeMember) Then
                        strFields = "ORDER BY [Folder Path], [Sub-Folders], [Owner], [User Name], [Account Type], [Members], [Member Type], [Sub-Group Members] ,[Access Type], [Inherited], [Security], [Apply To]"
                    Else
                        strFields = "ORDER BY [Folder Path], [Sub-Folders], [Owner], [User Name], [Account Type],[Access Type], [Inherited], [Security], [Apply To]"
                    End If
                    ' default Ordering  for the Report212
                Case "Report212"

                    If (IncludeMember) Then
                        strFields = " ORDER BY [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User Name], [Account Type], [Access Type], [Members], [Member Type], [Sub-Group Members], [Inherited], [Security], [Apply To]"
                    Else
                        strFields = " ORDER BY [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User Name], [Account Type], [Access Type], [Inherited], [Security], [Apply To]"
                    End If
                    ' default Ordering  for the Report223
                Case "Report223"

                    ' Report223 uses the Report212 columns with [User Name] moved to the front, so
                    ' rows sort by account first and then by path. Report222, Report224 and
                    ' Report225 are user-first versions of Report211, Report214 and Report215 in
                    ' the same way.
                    If (IncludeMember) Then
                        strFields = " ORDER BY [User Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [Account Type], [Access Type], [Members], [Member Type], [Sub-Group Members], [Inherited], [Security], [Apply To]"
                    Else
                        strFields = " ORDER BY [User Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [Account Type], [Access Type], [Inherited], [Security], [Apply To]"
                    End If

                Case "Report214"

                    If (IncludeMember) Then
                        strFields = " ORDER BY [Folder Path], [Sub-Folders], [Owner], [User/Group Name], [Account Type], [Members], [Member Type], [Sub-Group Members], [Type (Inherited & Explicit)], [Effective Permissions]"
                    Else
                        strFields = " ORDER BY [Folder Path], [Sub-Folders], [Owner], [User/Group Name], [Account Type], [Type (Inherited & Explicit)], [Effective Permissions]"
                    End If

                Case "Report224"
                    If (IncludeMember) Then
                        strFields = " ORDER BY [User/Group Name], [Folder Path], [Sub-Folders], [Owner], [Account Type], [Members], [Member Type], [Sub-Group Members], [Type (Inherited & Explicit)], [Effective Permissions]"

                    Else
                        strFields = " ORDER BY [User/Group Name], [Folder Path], [Sub-Folders], [Owner], [Account Type], [Type (Inherited & Explicit)], [Effective Permissions]"

                    End If

                    ' default Ordering  for the Report215
                Case "Report215"

                    If (IncludeMember) Then
                        strFields = " ORDER BY [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User/Group Name], [Account Type], [Members], [Member Type], [Sub-Group Members], [Type (Inherited & Explicit)], [Effective Permissions]"
                    Else
                        strFields = " ORDER BY [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User/Group Name], [Account Type], [Type (Inherited & Explicit)], [Effective Permissions]"
                    End If

                Case "Report225"
                    If (IncludeMember) Then
                        strFields = " ORDER BY [User/Group Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [Account Type], [Members], [Member Type], [Sub-Group Members], [Type (Inherited & Explicit)], [Effective Permissions] "
                    Else
                        strFields = " ORDER BY [User/Group Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [Account Type], [Type (Inherited & Explicit)], [Effective Permissions] "
                    End If
                ' default Ordering  for the Report257
                Case "Report257"
                    ' Report257 and Report258 use the same list and sort by [S No] before any path
                    ' column.
                    strFields = "ORDER BY [S No],[Sub-Folders] ,[Folder Path]"
                    ' default Ordering  for the Report258
                Case "Report258"
                    strFields = "ORDER BY [S No], [Sub-Folders] ,[Folder Path]"
                    ' default Ordering  for the Report222
                Case "Report222"

                    If (IncludeMember) Then
                        strFields = " ORDER BY [User Name], [Folder Path], [Sub-Folders], [Owner], [Account Type], [Members], [Member Type], [Sub-Group Members], [Access Type], [Inherited], [Security], [Apply To]"
                    Else
                        strFields = " ORDER BY [User Name], [Folder Path], [Sub-Folders], [Owner], [Account Type], [Access Type], [Inherited], [Security], [Apply To]"
                    End If
                Case "Report213"
                    strFields = "ORDER BY [Folder Path], [Sub-Folders], [Owner], [User Name], [Account Type], [Access Type], [Security], [Inherited], [Apply To],[Type(Inherited & Explicit)]"
                Case "Report226"
                    strFields = " ORDER BY [Folder Path], [Sub-Folders], [Owner], [Applied Policy], [User Name], [Access Limited by]"

                Case "Report216"
                    strFields = " ORDER BY [Folder Path], [Sub-Folders], [Owner], [Applied Policy], [User Name], [Access Limited by]"

                    ' default Ordering  for the Report218
                Case "Report218"
                    strFields = " ORDER BY [Folder Path], [Sub-Folders], [Owner], [Applied Policy]"
                    ' default Ordering  for the Report217
                Case "Report217"
                    ' Report217 sorts only by policy and rule names and has no folder or owner
                    ' columns.
                    strFields = " ORDER BY [Policy Name], [Rule Name]"
                    ' default Ordering  for the Report219
                Case "Report219"

                    If (IncludeMember) Then
                        strFields = "ORDER BY [Folder Path], [Sub-Folders], [Owner], [User Name], [Account Type], [Members], [Member Type], [Sub-Group Members] ,[Access Type], [Inherited], [Security], [Apply To]"
                    Else
                        strFields = "ORDER BY [Folder Path], [Sub-Folders], [Owner], [User Name], [Account Type],[Access Type], [Inherited], [Security], [Apply To]"
                    End If



                Case "Report231"
                    If (IncludeMember) Then
                        strFields = " ORDER BY [Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Members], [Member Type], [Sub-Group Members],[Access Type],[Security],[Apply To]"

                    Else
                        strFields = " ORDER BY [Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Access Type],[Security], [Apply To]"

                    End If
                Case "Report232"
                    If (IncludeMember) Then
                        strFields = " ORDER BY [Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Members],[Member Type],[Sub-Group Members],[Access Type],[Security], [Apply To]"
                    Else
                        strFields = " ORDER BY [Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Access Type],[Security], [Apply To]"
                    End If
                Case "Report233"
                    strFields = " ORDER BY [Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name], [Access Type],[Inherited], [Security], [Apply To]"
                Case "Report234"
                    strFields = " ORDER BY [Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
                Case "Report235"
                    If (IncludeMember) Then
                        strFields = " ORDER BY [Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Members],[Member Type],[Sub-Group Members],[Inherited], [Security], [Apply To]"
                    Else
                        strFields = " ORDER BY [Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Inherited], [Security], [Apply To]"
                    End If
                Case "Report236"
                    If (IncludeMember) Then
                        strFields = " ORDER BY [Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Members],[Member Type],[Sub-Group Members],[Access Type],[Inherited], [Security], [Apply To]"
                    Else
                        strFields = " ORDER BY [Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
                    End If
                Case "Report237"
                    strFields = " ORDER BY [Folder Path], [Sub-Folders], [Object Type], [Owner], [User Name], [Account Type], [Access Type], [Security], [Inherited], [Apply To],[Inherited From]"
                Case "Report238"
                    If (IncludeMember) Then
                        strFields = " ORDER BY [Folder Path], [Sub-Folders], [Object Type] , [Owner], [User/Group Name], [Account Type],[Members],[Member Type],[Sub-Group Members],[Type (Inherited & Explicit)],[Effective Permissions]"
                    Else
                        strFields = " ORDER BY [Folder Path], [Sub-Folders], [Object Type] , [Owner], [User/Group Name], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
                    End If
                Case "Report239"
                    strFields = " ORDER BY [Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
                Case "Report240"
                    strFields = " ORDER BY [Full Path], [Folder Path],  [Sub-Folders], [Object Type], [Owner], [User Name],[Account Type],[Access Type],[Inherited],[Security], [Apply To]"
                ' Any id not listed above ends up here, including an empty GStr_Tab. Only search
                ' reports get a clause from this branch.
                Case Else

                    ' These branches pick a bare column list, and the ORDER BY keyword is added
                    ' after them. AdvancedPermissions is tested first, then
                    ' BasicPermissions, then CommonPermissions, then the IsBasic and IsAuditReport
                    ' fallback.
                    If IsSearchReport Then
                        ' With ExactPermissions false, the AdvancedPermissions, BasicPermissions
                        ' and audit lists can add an extra permission column ([Additional
                        ' Permissions], [Extra Permissions] or [Special Extra Permissions]). The
                        ' exact branch from the ElseIf below never adds one.
                        If (ExactPermissions = False) Then
                            If AdvancedPermissions.Count > 0 Then
                                ' With no AuditReportInfoSelection, advanced permissions sort by
                                ' [Special Permissions] and [Special Extra Permissions] instead of
                                ' [Permissions].
                                If AuditReportInfoSelection IsNot Nothing Then

                                    If (AuditReportInfoSelection.Permissions.Count > 0) Then
                                        strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Additional Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                    Else
                                        strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                    End If
                                Else
                                    strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Special Permissions],[Special Extra Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                End If
                            ElseIf (BasicPermissions.Count > 0) Then
                                strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Extra Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                            ElseIf (CommonPermissions.Count > 0) Then
                                strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                            Else

                                ' With no permission list selected, a non-audit search uses
                                ' IsBasic to choose between [Permissions] and [Special
                                ' Permissions].
                                If (Not IsAuditReport) Then
                                    If (IsBasic = True) Then
                                        strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                    Else
                                        strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Special Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                    End If
                                End If
                                ' An audit search with AuditReportInfoSelection set to Nothing
                                ' matches neither this test nor the one above. strFields then
                                ' stays Nothing, and the check further down keeps it Nothing, so
                                ' no ORDER BY is produced.
                                If IsAuditReport AndAlso (AuditReportInfoSelection IsNot Nothing) Then
                                    If (AuditReportInfoSelection.Permissions.Count > 0) Then
                                        strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Additional Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                    Else
                                        strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                    End If
                                End If
                            End If

                        ElseIf AdvancedPermissions.Count > 0 Then
                            If AuditReportInfoSelection IsNot Nothing Then

                                If (AuditReportInfoSelection.Permissions.Count > 0) Then
                                    strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                Else
                                    strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                End If
                            Else
                                strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Special Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                            End If
                        ElseIf BasicPermissions.Count > 0 Then
                            strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                        ElseIf (CommonPermissions.Count > 0) Then
                            strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                        Else

                            ' Same fallback as in the non-exact branch, using IsBasic for
                            ' non-audit searches and AuditReportInfoSelection for audit searches.
                            If (Not IsAuditReport) Then
                                If (IsBasic = True) Then
                                    strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                Else
                                    strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Special Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                End If
                            End If

                            If IsAuditReport AndAlso (AuditReportInfoSelection IsNot Nothing) Then
                                If (AuditReportInfoSelection.Permissions.Count > 0) Then
                                    strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                Else
                                    strFields = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                End If
                            End If
                        End If


                        ' Adds the keyword only when a column list was chosen, so an unmatched
                        ' case returns Nothing rather than a bare " ORDER BY ".
                        If strFields IsNot Nothing Then
                            strFields = " ORDER BY " & strFields
                        End If
                    Else
                        ' For a tab name that is not a listed report, the result is Nothing. The &
                        ' operator in the query builders treats Nothing as empty text, so the
                        ' statement ends without ORDER BY unless CustomFields is set.
                        strFields = Nothing
                    End If
            End Select

            ' CustomFields wins over every report-specific ordering. It is used as currently
            ' stored, which is the formatted form once any Query property has run.
            If Not String.IsNullOrWhiteSpace(CustomFields) Then


                strFields = " ORDER BY " & CustomFields

            End If
            Return strFields
        End Get
    End Property

    Public ReadOnly Property GroupBy As String
        Get
            ' Only Case Else assigns this local. For Report222 and Report223 it stays Nothing, and
            ' & in the builders turns that into empty text, so GroupBy adds no text in any case.
            Dim strGroupBy As String
            Select Case Replace(objDataHandler.GStr_Tab, "Reports-", "")
                Case "Report222"

                Case "Report223"

                Case Else
                    strGroupBy = String.Empty
            End Select
            Return strGroupBy
        End Get
    End Property


    Private ReadOnly Property mStr_Filter() As String
        Get
            ' Calls GetFilter again on every read without caching, so each query property sees the
            ' filter as it is at that moment.
            mStr_Filter = ARK_Support.GetFilter(objDataHandler)
        End Get
    End Property

    Public ReadOnly Property IsFiltered() As Boolean
        Get
            ' VB Len returns 0 for Nothing as well as for "", so a missing filter and an empty
            ' filter both count as unfiltered.
            IsFiltered = (Len(ARK_Support.GetFilter(objDataHandler)) <> 0)
        End Get
    End Property
    Public ReadOnly Property Query() As String

        Get
            Dim Str_DispName As String
            Dim Str_Query As String
            Str_DispName = bStr_Tab
            ' Gets the user filter from ARK_Support. It is joined after GetSQL and FilterString.
            Str_Query = mStr_Filter
            If (Len(Str_Query) <> 0) Then
                ' The " And " prefix joins the filter to the conditions that come before it in the
                ' statement. An empty filter adds nothing, so the text before it is left
                ' unchanged.
                Str_Query = " And " & Str_Query
            End If
            If Not String.IsNullOrWhiteSpace(CustomFields) Then
                ' Writes the formatted list back into CustomFields, so that field holds the
                ' formatted form after this read. Any later read of a query property formats the
                ' stored value again.
                CustomFields = mf_FormatCustomFields(CustomFields)
                ' Order of pieces: select list, FROM text for the current folder, FilterString,
                ' user filter, GroupBy, then the sort. The same formatted CustomFields text serves
                ' as both the select list and the ORDER BY list, and OrderBy is not read.
                Query = "Select  " & CustomFields & GetSQL(strUNCFolderPathName) & FilterString & Str_Query & GroupBy &
                    " ORDER BY " & CustomFields
            Else
                ' Without custom fields, the report's Fields list is selected and OrderBy supplies
                ' the sort. OrderBy may return Nothing, which leaves the statement unordered.
                Query = "Select  " & Fields & GetSQL(strUNCFolderPathName) & FilterString & Str_Query & GroupBy & OrderBy
            End If
        End Get
    End Property
    Public ReadOnly Property QueryWithOutFilterAndCustomFields() As String

        Get
            Dim Str_DispName As String
            Dim Str_Query As String
            Str_DispName = bStr_Tab
            Str_Query = mStr_Filter
            If (Len(Str_Query) <> 0) Then
                Str_Query = " And " & Str_Query
            End If


            ' Leaves out FilterString, the user filter and custom select columns, and keeps
            ' grouping and ordering. Only the select list ignores CustomFields, because OrderBy is
            ' read unchanged and returns an ORDER BY over CustomFields whenever it is set.
            QueryWithOutFilterAndCustomFields = "Select  " & Fields & GetSQL(strUNCFolderPathName) & GroupBy & OrderBy
        End Get
    End Property

    Public ReadOnly Property DefaultQuery() As String

        Get
            ' Returns exactly what Query returns, including the rewrite of CustomFields.
            DefaultQuery = Query
        End Get
    End Property
    Public ReadOnly Property QueryWithoutOrder() As String

        Get
            Dim Str_DispName As String
            Dim Str_Query As String
            Str_DispName = bStr_Tab
            Str_Query = mStr_Filter
            If (Len(Str_Query) <> 0) Then
                Str_Query = " And " & Str_Query
            End If
            ' Builds the same select, FROM and filter text as Query but stops before GroupBy and
            ' any ORDER BY. This suits callers that add their own sort or wrap the statement.
            If Not String.IsNullOrWhiteSpace(CustomFields) Then
                CustomFields = mf_FormatCustomFields(CustomFields)
                ' CustomFields is formatted and stored back here as well, so reading this property
                ' alone is enough to change the value that Query later uses.
                QueryWithoutOrder = "Select  " & CustomFields & GetSQL(strUNCFolderPathName) & FilterString & Str_Query
            Else
                QueryWithoutOrder = "Select  " & Fields & GetSQL(strUNCFolderPathName) & FilterString & Str_Query
            End If

        End Get
    End Property

    Public ReadOnly Property QueryWithoutReportFilter() As String
        Get
            Dim Str_DispName As String
            Str_DispName = bStr_Tab

            ' Keeps FilterString but never reads mStr_Filter, so the ARK_Support filter is left
            ' out. Grouping and ordering are left out too.
            If Not String.IsNullOrWhiteSpace(CustomFields) Then
                CustomFields = mf_FormatCustomFields(CustomFields)
                QueryWithoutReportFilter = "Select  " & CustomFields & GetSQL(strUNCFolderPathName) & FilterString

            Else
                QueryWithoutReportFilter = "Select  " & Fields & GetSQL(strUNCFolderPathName) & FilterString

            End If
        End Get
    End Property
    ' This property will return the sql query string  without filter string
    Public ReadOnly Property QueryWithoutFilter() As String

        Get
            Dim Str_DispName As String
            Str_DispName = bStr_Tab
            ' Besides FilterString, the ARK_Support filter is also left out, since mStr_Filter is
            ' never read. Grouping and ordering are kept, with CustomFields again serving as both
            ' the select list and the sort list.
            If Not String.IsNullOrWhiteSpace(CustomFields) Then
                CustomFields = mf_FormatCustomFields(CustomFields)
                QueryWithoutFilter = "Select  " & CustomFields & GetSQL(strUNCFolderPathName) & GroupBy & " ORDER BY " & CustomFields
            Else
                ' Without custom fields, the grouping and sorting match Query, so the two differ
                ' only in their filter conditions.
                QueryWithoutFilter = "Select  " & Fields & GetSQL(strUNCFolderPathName) & GroupBy & OrderBy
            End If
        End Get
    End Property

End Class
