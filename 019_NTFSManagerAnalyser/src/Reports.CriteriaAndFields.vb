' Turns the active reports tab into on-screen criteria captions, fixed lists of criteria options,
' and the column list that a report query selects. Each property strips "Reports-" from
' m_objDataHandler.GStr_Tab and branches on the remaining report key, so all four properties
' follow whichever tab is current when they are read. GetCriteria1Caption labels the options
' returned by GetCriteria1, and GetCriteria2Caption labels those from GetCriteria2. Fields also
' depends on the backend database setting and on the class's permission collections and flags, so
' those must be set before Fields is read.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class Reports
	Private objDataHandler As NTFSManagerAnalyser.DataHandler

    ''' <summary>
    ''' Gives the label for the second criteria list. Only the report keys listed below have one, so
    ''' other tabs get an empty caption. For example, a tab of "Reports-Report4" becomes "Report4"
    ''' and yields "Domain Controller type:".
    ''' </summary>
    Public ReadOnly Property GetCriteria2Caption() As String
        Get
            Dim Criteria2 As String = ""
            ' Replace removes every occurrence of "Reports-", so only a tab whose remainder
            ' exactly matches one of the keys gets a caption. The same stripping is repeated in
            ' each property here, so a report key must be spelled the same way in all of them.
            Select Case VB.Replace(m_objDataHandler.GStr_Tab, "Reports-", "")
                Case "Report4"
                    Criteria2 = "Domain Controller type:"
                Case "Report5"
                    Criteria2 = "Application Server Type:"
                Case "Report6"
                    Criteria2 = "Running Service:"
                Case "Report7"
                    Criteria2 = "Audit Setting:"
                Case "Report11"
                    Criteria2 = "Account Status:"
                Case "Report12"
                    Criteria2 = "Account Status:"
                Case "Report13"
                    Criteria2 = "Password Settings:"
                ' The key "Report114" is matched literally here and again in GetCriteria1Caption,
                ' GetCriteria1 and GetCriteria2, so renaming it means changing all four places.
                Case "Report114"
                    Criteria2 = "Groups:"
                Case "Report15"
                    Criteria2 = "Rights:"
            End Select
            ' Criteria2 starts as "", so this returns an empty caption, never Nothing, when no
            ' case matched.
            Return Criteria2
        End Get
    End Property

    ''' <summary>
    ''' Gives the label for the first criteria list. Report4 to Report7 share "OS Type:" and
    ''' Report11 to Report13 share "User Type:", matching the option lists that GetCriteria1 returns
    ''' for them.
    ''' </summary>
    Public ReadOnly Property GetCriteria1Caption() As String
        Get
            Dim retVal As String
            Select Case VB.Replace(m_objDataHandler.GStr_Tab, "Reports-", "")
                Case "Report1"
                    retVal = "Trusted/Trusting Domains:"
                Case "Report2"
                    retVal = "Properties:"
                Case "Report3"
                    retVal = "OS Type:"
                Case "Report4"
                    retVal = "OS Type:"
                Case "Report5"
                    retVal = "OS Type:"
                Case "Report6"
                    retVal = "OS Type:"
                Case "Report7"
                    retVal = "OS Type:"
                Case "Report8"
                    retVal = "Account Type:"
                Case "Report9"
                    retVal = "User Type:"
                Case "Report10"
                    retVal = "Group Type:"
                Case "Report11"
                    retVal = "User Type:"
                Case "Report12"
                    retVal = "User Type:"
                Case "Report13"
                    retVal = "User Type:"
                Case "Report114"
                    retVal = "Account Type:"
                Case "Report15"
                    retVal = "Account Type:"
                ' Report16 and Report17 share one label because GetCriteria1 gives them the same
                ' share-type options.
                Case "Report16", "Report17"
                    retVal = "Share Type:"
                ' Any unlisted key, including the search and permission report keys handled in
                ' Fields, gets an empty label.
                Case Else
                    retVal = ""
            End Select
            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' Builds the first criteria option list for the current tab. Each case sizes the array with
    ''' ReDim and fills every slot, so the option order is fixed by the index written. A caller that
    ''' maps a selected index back to a meaning depends on this order.
    ''' </summary>
    Public ReadOnly Property GetCriteria1() As String()
        Get
            ' Stays Nothing when the tab matches no case, so for unlisted reports callers receive
            ' no array rather than an empty one.
            Dim retVal() As String = Nothing
            Select Case VB.Replace(m_objDataHandler.GStr_Tab, "Reports-", "")
                Case "Report1"
                    ' ReDim takes the upper bound, not the count: ReDim retVal(1) makes two slots,
                    ' indexes 0 and 1, which hold "Trusted" and "Trusting".
                    ReDim retVal(1)
                    retVal(0) = "Trusted"
                    retVal(1) = "Trusting"
                Case "Report2"
                    ReDim retVal(3)
                    retVal(0) = "OS type (e.g. Windows 2000 Server)"
                    retVal(1) = "Server type (e.g. Domain Controller, Member Server)"
                    retVal(2) = "Service Pack"
                    retVal(3) = "Build Number"
                Case "Report3"
                    ' An upper bound of 8 gives nine entries, indexes 0 to 8. This same nine-item
                    ' OS list is repeated for Report6 and Report7, while Report4 and Report5 keep
                    ' only the first four server entries.
                    ReDim retVal(8)
                    retVal(0) = "Windows 2008 Server"
                    retVal(1) = "Windows 2003 Server"
                    retVal(2) = "Windows 2000 Server"
                    retVal(3) = "Windows NT Server"
                    retVal(4) = "Windows Vista"
                    retVal(5) = "Windows 7 Enterprise"
                    retVal(6) = "Windows 2000 Professional"
                    retVal(7) = "Windows XP Professional"
                    retVal(8) = "Windows NT Workstation"
                Case "Report4"
                    ReDim retVal(3)
                    retVal(0) = "Windows 2008 Server"
                    retVal(1) = "Windows 2003 Server"
                    retVal(2) = "Windows 2000 Server"
                    retVal(3) = "Windows NT Server"
                Case "Report5"
                    ReDim retVal(3)
                    retVal(0) = "Windows 2008 Server"
                    retVal(1) = "Windows 2003 Server"
                    retVal(2) = "Windows 2000 Server"
                    retVal(3) = "Windows NT Server"
                Case "Report6"
                    ReDim retVal(8)
                    retVal(0) = "Windows 2008 Server"
                    retVal(1) = "Windows 2003 Server"
                    retVal(2) = "Windows 2000 Server"
                    retVal(3) = "Windows NT Server"
                    retVal(4) = "Windows Vista"
                    retVal(5) = "Windows 7 Enterprise"
                    retVal(6) = "Windows 2000 Professional"
                    retVal(7) = "Windows XP Professional"
                    retVal(8) = "Windows NT Workstation"
                Case "Report7"
                    ReDim retVal(8)
                    retVal(0) = "Windows 2008 Server"
                    retVal(1) = "Windows 2003 Server"
                    retVal(2) = "Windows 2000 Server"
                    retVal(3) = "Windows NT Server"
                    retVal(4) = "Windows Vista"
                    retVal(5) = "Windows 7 Enterprise"
                    retVal(6) = "Windows 2000 Professional"
                    retVal(7) = "Windows XP Professional"
                    retVal(8) = "Windows NT Workstation"
                Case "Report8"
                    ReDim retVal(3)
                    retVal(0) = "Built-in User"
                    retVal(1) = "Custom User"
                    retVal(2) = "Local Group"
                    retVal(3) = "Global Group"
                Case "Report9"
                    ReDim retVal(1)
                    retVal(0) = "Built-in User"
                    retVal(1) = "Custom User"
                Case "Report10"
                    ReDim retVal(1)
                    retVal(0) = "Local Group"
                    retVal(1) = "Global Group"
                Case "Report11"
                    ReDim retVal(1)
                    retVal(0) = "Built-in User"
                    retVal(1) = "Custom User"
                Case "Report12"
                    ReDim retVal(1)
                    retVal(0) = "Built-in User"
                    retVal(1) = "Custom User"
                Case "Report13"
                    ReDim retVal(1)
                    retVal(0) = "Built-in User"
                    retVal(1) = "Custom User"
                Case "Report15"
                    ReDim retVal(1)
                    retVal(0) = "User"
                    retVal(1) = "Group"
                ' Both share reports get the same two options, in the same order as the shared
                ' caption in GetCriteria1Caption.
                Case "Report16", "Report17"
                    ReDim retVal(1)
                    retVal(0) = "Folder Share"
                    retVal(1) = "Admin Share"
                Case "Report114"
                    ReDim retVal(1)
                    retVal(0) = "User"
                    retVal(1) = "Group"
            End Select
            ' VB6.CopyArray returns a copy of the array built above, and CType casts it back to
            ' String(), which the Object-typed copy needs under the declared return type.
            Return CType(VB6.CopyArray(retVal), String())
        End Get
    End Property

    ''' <summary>
    ''' Builds the second criteria option list. Only the keys that have a GetCriteria2Caption entry
    ''' are filled, so the caption and list exist for the same reports. For Report13, ReDim
    ''' retVal(2) gives three password options at indexes 0 to 2.
    ''' </summary>
    Public ReadOnly Property GetCriteria2() As String()
        Get
            Dim retVal() As String = Nothing
            Select Case VB.Replace(m_objDataHandler.GStr_Tab, "Reports-", "")
                Case "Report4"
                    ReDim retVal(1)
                    retVal(0) = "Primary Domain Controller"
                    retVal(1) = "Backup Domain Controller"
                Case "Report5"
                    ReDim retVal(2)
                    retVal(0) = "IIS Server"
                    retVal(1) = "Exchange Server"
                    retVal(2) = "SQL Server"
                Case "Report6"
                    ReDim retVal(2)
                    retVal(0) = "TCP/IP Services"
                    retVal(1) = "Telnet Services"
                    retVal(2) = "FTP Servcies"
                Case "Report7"
                    ReDim retVal(1)
                    retVal(0) = "Enabled"
                    retVal(1) = "Disabled"
                Case "Report11"
                    ReDim retVal(1)
                    retVal(0) = "Disabled"
                    retVal(1) = "Active"
                Case "Report12"
                    ReDim retVal(1)
                    retVal(0) = "Locked Out"
                    retVal(1) = "Not Locked Out"
                Case "Report13"
                    ReDim retVal(2)
                    retVal(0) = "Password never expires"
                    retVal(1) = "User must change password at next logon"
                    retVal(2) = "User cannot change password"
                Case "Report114"
                    ' An upper bound of 16 gives seventeen group names, indexes 0 to 16.
                    ReDim retVal(16)
                    retVal(0) = "Administrators"
                    retVal(1) = "Account Operators"
                    retVal(2) = "Backup Operators"
                    retVal(3) = "Domain Admins"
                    retVal(4) = "Domain Computers"
                    retVal(5) = "Domain Controllers"
                    retVal(6) = "Domain Guests"
                    retVal(7) = "Domain Users"
                    retVal(8) = "Enterprise Admins"
                    retVal(9) = "Guests"
                    retVal(10) = "Power Users"
                    retVal(11) = "Pre-Windows 2000 Compatible Access"
                    retVal(12) = "Print Operators"
                    retVal(13) = "Replicator"
                    retVal(14) = "Schema Admins"
                    retVal(15) = "Server Operators"
                    retVal(16) = "Users"
                Case "Report15"
                    ReDim retVal(2)
                    retVal(0) = "Log on locally"
                    retVal(1) = "Log on as a service"
                    retVal(2) = "Log on as a batch job"
            End Select
            ' As in GetCriteria1, the result is a copied array cast back to String(), and it is
            ' unfilled for keys with no case.
            Return CType(VB6.CopyArray(retVal), String())
        End Get
    End Property

    ''' <summary>
    ''' Returns the comma-separated column list for the current report's query. Fixed reports pick
    ''' one of several literal lists, sometimes chosen by flags such as IncludeMembership and
    ''' IncludeSID. Every other key goes through the search-report logic in Case Else, where the
    ''' permission collections, ExactPermissions, IsAuditReport and IsBasic decide which permission
    ''' columns appear.
    ''' </summary>
    Public ReadOnly Property Fields() As String
        Get
            Dim Str As String
            With m_objDataHandler
                Select Case VB.Replace(.GStr_Tab, "Reports-", "")
                    Case "Report16"
                        ' The first column combines domain and server, and its syntax depends on
                        ' the backend. Access uses iif with & for concatenation, and SQL Server
                        ' uses a CASE expression with +. When the domain test matches, only the
                        ' server name is shown. Otherwise, a domain of "CORP" and server "FS1"
                        ' give "CORP\FS1". Only the SQL Server form names this column
                        ' [Domain/Server].
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            Str = "iif([DomainName] =' ', [ServerName] , [DomainName] & '\' & [ServerName]), [ShareName],[Path], [MaximumUses], [Comment]"
                        Else
                            Str = "(Select Case when ([DomainName]='') THEN [ServerName] else [DomainName] + '\'+ [ServerName] END )as [Domain/Server], [ShareName],[Path], [MaximumUses], [Comment]"
                        End If

                    Case "Report17"
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            Str = "iif(tblShare.[DomainName] =' ', tblShare.[ServerName] , tblShare.[DomainName] & '\' & tblShare.[ServerName]), [ShareName],[Path], [UserName], [Security], [MaximumUses], [Comment]"
                        Else
                            ' Here the DomainName and ServerName references are qualified. Under
                            ' Access they are prefixed with tblShare. Under SQL Server they carry
                            ' a database name built as NTFS_AUDITOR & "-" & the machine name, the
                            ' dbo schema, and a table name of Gstr_TableTimeStamp followed by
                            ' "tblShare". The other columns stay unqualified, so only the combined
                            ' column is pinned to that table.
                            Str = " (Select Case when ([" + NTFS_AUDITOR + "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare].[DomainName]='') THEN [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare].[ServerName] else [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare].[DomainName] + '\'+ [" & NTFS_AUDITOR & "-" & My.Computer.Name & "].dbo.[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare].[ServerName] END )as [Domain/Server], [ShareName],[Path], [UserName], [Security], [MaximumUses], [Comment]"
                        End If

                    Case "Report222"
                        ' The two flags give four column layouts. Both set adds [SID] after
                        ' [Owner] and [Member of] after [Account Type]. Only one flag set adds
                        ' just its own column, and neither keeps the base list. The rest of the
                        ' column order stays the same.
                        If IncludeMembership And IncludeSID Then
                            Str = "[User Name], [Folder Path], [Sub-Folders], [Owner],[SID],[Account Type],[Member of],[Access Type], [Inherited], [Security], [Apply To]"
                        ElseIf IncludeMembership Then
                            Str = "[User Name], [Folder Path], [Sub-Folders], [Owner],[Account Type],[Member of],[Access Type], [Inherited], [Security], [Apply To]"
                        ElseIf IncludeSID Then
                            Str = "[User Name], [Folder Path], [Sub-Folders], [Owner],[SID],[Account Type],[Access Type], [Inherited], [Security], [Apply To]"
                        Else
                            Str = "[User Name], [Folder Path], [Sub-Folders], [Owner],[Account Type],[Access Type], [Inherited], [Security], [Apply To]"
                        End If
                    Case "Report211"
                        ' Report211 uses the same four flag combinations as Report222, but it
                        ' starts with the folder columns and places [User Name] after [Owner].
                        If (IncludeMembership And IncludeSID) Then
                            Str = "[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Member of],[Access Type],[Inherited], [Security], [Apply To]"
                        ElseIf IncludeMembership Then
                            Str = "[Folder Path], [Sub-Folders], [Owner], [User Name],[Account Type],[Member of],[Access Type],[Inherited], [Security], [Apply To]"
                        ElseIf IncludeSID Then
                            Str = "[Folder Path], [Sub-Folders], [Owner], [User Name],[SID],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
                        Else
                            Str = "[Folder Path], [Sub-Folders], [Owner], [User Name],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
                        End If
                    Case "Report223"
                        If IncludeMembership And IncludeSID Then
                            ' In the folder/file layouts, Report223 and Report212, [Member of]
                            ' comes after [Access Type] rather than after [Account Type]. Code
                            ' that reads columns by position has to follow each report's own
                            ' order.
                            Str = "[User Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [SID],[Account Type],[Access Type],[Member of], [Inherited],[Security], [Apply To]"
                        ElseIf IncludeMembership Then
                            Str = "[User Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[Account Type],[Access Type],[Member of], [Inherited],[Security], [Apply To]"
                        ElseIf IncludeSID Then
                            Str = "[User Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [SID],[Account Type],[Access Type], [Inherited],[Security], [Apply To]"
                        Else
                            Str = "[User Name], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[Account Type],[Access Type], [Inherited],[Security], [Apply To]"
                        End If
                    Case "Report212"
                        If (IncludeMembership And IncludeSID) Then
                            Str = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[SID],[Account Type] ,[Access Type],[Member of],[Inherited], [Security], [Apply To]"
                        ElseIf IncludeMembership Then
                            Str = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[Account Type] ,[Access Type],[Member of],[Inherited], [Security], [Apply To]"
                        ElseIf IncludeSID Then
                            Str = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[SID],[Account Type] ,[Access Type],[Inherited], [Security], [Apply To]"
                        Else
                            Str = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[Account Type] ,[Access Type],[Inherited], [Security], [Apply To]"
                        End If
                    ' Report213 and the effective-permission reports that follow ignore
                    ' IncludeMembership and IncludeSID, so each always selects the same fixed
                    ' list.
                    Case "Report213"
                        Str = "[Folder Path], [Sub-Folders], [Owner], [User Name], [Security], [Inherited], [Apply To],[Type(Inherited & Explicit)]"
                    Case "Report214"
                        Str = "[Folder Path], [Sub-Folders], [Owner], [User/Group Name],[Type (Inherited & Explicit)],[Effective Permissions]"
                    Case "Report224"
                        Str = "[Folder Path], [Sub-Folders], [Owner],[User/Group Name], [Type (Inherited & Explicit)],[Effective Permissions]"
                    Case "Report215"
                        Str = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User/Group Name], [Type (Inherited & Explicit)],[Effective Permissions]"
                    Case "Report225"
                        Str = "[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User/Group Name], [Type (Inherited & Explicit)],[Effective Permissions]"
                    Case Else
                        ' Any key not listed above is treated as a search report when
                        ' IsSearchReport is True. The outer ExactPermissions test picks between
                        ' two copies of the same decision tree. When ExactPermissions is False,
                        ' the lists add an extra-permissions column. When it is True, that column
                        ' is left out and the remaining layout is kept.
                        If (IsSearchReport = True) Then
                            If ExactPermissions = False Then
                                ' The collections are tested in a fixed priority:
                                ' AdvancedPermissions, then BasicPermissions, then
                                ' CommonPermissions. The first non-empty one decides the columns,
                                ' so a search with both advanced and basic entries uses the
                                ' advanced layout.
                                If AdvancedPermissions.Count > 0 Then
                                    If AuditReportInfoSelection IsNot Nothing Then
                                        If AuditReportInfoSelection.Permissions.Count > 0 Then
                                            Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Additional Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                        Else
                                            Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                        End If
                                    Else
                                        ' With advanced permissions and no
                                        ' AuditReportInfoSelection object, the permission columns
                                        ' are named [Special Permissions] and [Special Extra
                                        ' Permissions] instead of [Permissions] and [Additional
                                        ' Permissions].
                                        Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Special Permissions],[Special Extra Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                    End If
                                ElseIf (BasicPermissions.Count > 0) Then
                                    ' Basic permissions add an [Extra Permissions] column, while
                                    ' common permissions select plain [Permissions] only.
                                    Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Extra Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                ElseIf (CommonPermissions.Count > 0) Then
                                    Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                Else
                                    ' When all three collections are empty, a non-audit search
                                    ' picks its column by IsBasic: [Permissions] if True, [Special
                                    ' Permissions] if False.
                                    If Not IsAuditReport Then
                                        If IsBasic Then
                                            Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                        Else
                                            Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Special Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                        End If
                                    End If
                                    ' An audit search with empty collections takes its layout from
                                    ' AuditReportInfoSelection. If that object is Nothing, no
                                    ' branch assigns Str, and the property returns Nothing.
                                    If (IsAuditReport = True) Then
                                        If AuditReportInfoSelection IsNot Nothing Then
                                            If AuditReportInfoSelection.Permissions.Count > 0 Then
                                                Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Additional Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                            Else
                                                Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                            End If
                                        End If

                                    End If
                                End If
                            Else
                                ' With ExactPermissions True, both outcomes of the
                                ' AuditReportInfoSelection.Permissions count test produce the same
                                ' list. Advanced permissions without a selection object still
                                ' switch the column name to [Special Permissions].
                                If AdvancedPermissions.Count > 0 Then
                                    If AuditReportInfoSelection IsNot Nothing Then
                                        If AuditReportInfoSelection.Permissions.Count > 0 Then
                                            Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                        Else
                                            Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                        End If
                                    Else
                                        Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Special Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                    End If
                                ElseIf (BasicPermissions.Count > 0) Then
                                    Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                ElseIf (CommonPermissions.Count > 0) Then
                                    Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                Else
                                    If Not IsAuditReport Then
                                        If IsBasic Then
                                            Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                        Else
                                            Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Special Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                        End If
                                    End If
                                    ' As in the non-exact branch, an audit search with no
                                    ' AuditReportInfoSelection leaves Str unassigned, so Nothing
                                    ' is returned.
                                    If (IsAuditReport = True) Then
                                        If AuditReportInfoSelection IsNot Nothing Then
                                            If AuditReportInfoSelection.Permissions.Count > 0 Then
                                                Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                            Else
                                                Str = "[Full Path],[Folder/File Path],[Object Type],[Folder/File Name],[Permissions],[Access Control Type],[Inherited], [Owner], [User/Group Name],[SID]"
                                            End If
                                        End If

                                    End If
                                End If
                            End If
                        Else
                            ' A key that is neither listed nor a search report gets an empty
                            ' string as its column list.
                            Str = String.Empty
                        End If
                End Select
            End With
            ' Str is a local with no initial value, so the caller receives either one of the lists
            ' above, String.Empty, or Nothing in the unassigned audit cases noted earlier.
            Return Str

        End Get

    End Property

End Class
