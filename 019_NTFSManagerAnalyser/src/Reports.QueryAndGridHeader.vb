' Maps the current report to the pieces the Reports class needs to query and show it. The report
' id is read from m_objDataHandler.GStr_Tab with its "Reports-" prefix removed. Query joins
' Fields, SelectClause, GroupBy and OrderBy into one SQL text, and Tables names the source tables,
' switching to stamped names when the back end is SQL Server. GetGridHeader gives a tab-separated
' header for the result grid. The Is... functions let callers decide from a report id which
' selection lists and criteria a report needs. Each property works out the report id again on
' every read, so it follows whatever tab the data handler currently holds.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class Reports

   ''' <summary>
   ''' Query and QueryWithoutOrder both pass this to SelectClause, so its value at the moment either
   ''' is read shapes their filter.
   ''' </summary>
   Private queryFilter As String


   ''' <summary>
   ''' Returns the ORDER BY clause for the current report, or Nothing when the report is not listed
   ''' and is not a search report. Report223 sorts by user before serial number, while Report212
   ''' starts with the serial number.
   ''' </summary>
   Public ReadOnly Property OrderBy() As String
      Get
         OrderBy = Nothing

         Dim sTable As String
         With m_objDataHandler
             ' Replace removes every "Reports-" occurrence, so a tab value of "Reports-Report212"
             ' becomes "Report212"; a value without the prefix is compared as it stands. GroupBy,
             ' Tables and GetGridHeader derive the id the same way.
             sTable = Replace(.GStr_Tab, "Reports-", "")
         End With
         Select Case sTable
            Case "Report212"
                ' Each clause starts with a space because Query appends it directly after
                ' SelectClause(sTable) and GroupBy.
                OrderBy = " ORDER BY [SNo], [Folder/File Type] DESC"
            Case "Report223"
                OrderBy = " ORDER BY  [User Name], [SNo], [Folder/File Type] DESC"
            Case "Report214"
                OrderBy = " ORDER BY [Sub-Folders], [User/Group Name]"
            Case "Report224"
                OrderBy = " ORDER BY [Sub-Folders], [User/Group Name]"
            Case "Report215"
                OrderBy = " ORDER BY [Folder/File Name],[Folder/File Type],[User/Group Name]"
            Case "Report225"
                OrderBy = " ORDER BY [Folder/File Name],[Folder/File Type],[User/Group Name]"
            Case Else
                ' Reports with no case of their own fall through here; only search reports get a
                ' default order, by name and then account.
                If IsSearchReport Then
                    OrderBy = " ORDER BY [Folder/File Name], [User/Group Name]"
                Else
                    ' Query concatenates with &, which treats Nothing as an empty string, so the
                    ' statement simply ends without an ORDER BY.
                    OrderBy = Nothing
                End If
         End Select

      End Get
   End Property


   ''' <summary>
   ''' No branch produces grouping text. Report222 and Report223 assign nothing, so the result stays
   ''' Nothing, and every other id gets String.Empty. Either way Query adds nothing between the
   ''' filter and ORDER BY.
   ''' </summary>
   Public ReadOnly Property GroupBy() As String
      Get
         Dim sTable As String
         With m_objDataHandler
             sTable = Replace(.GStr_Tab, "Reports-", "")
         End With
         Select Case sTable
            Case "Report222"
            Case "Report223"
            Case Else
                GroupBy = String.Empty
         End Select
      End Get
   End Property


   ''' <summary>
   ''' The parts are joined in SQL clause order: fields, the SelectClause output for queryFilter,
   ''' GroupBy, then OrderBy. No separators are inserted between parts, so each part after Fields
   ''' must bring its own leading space, as OrderBy does.
   ''' </summary>
   Public ReadOnly Property Query() As String
      Get

         Query = "Select  " & Fields & SelectClause(queryFilter) & GroupBy & OrderBy
      End Get
   End Property


   ''' <summary>
   ''' Matches Query up to and including the filter but leaves out GroupBy and OrderBy, giving the
   ''' same rows with no grouping or sort clause.
   ''' </summary>
   Public ReadOnly Property QueryWithoutOrder() As String
      Get

         QueryWithoutOrder = "Select  " & Fields & SelectClause(queryFilter)
      End Get
   End Property


   ''' <summary>
   ''' Returns the bracketed table names a report reads from. Report16 and Report17 use one table
   ''' and the other listed reports use two. Names depend on both the report id and the back end.
   ''' </summary>
   Public ReadOnly Property Tables() As String()
      Get
         Dim strTables() As String = Nothing
         Dim sTable As String
         With m_objDataHandler
             sTable = Replace(.GStr_Tab, "Reports-", "")
         End With
         Select Case sTable
            Case "Report16"
                ReDim strTables(0)
                ' On SQL Server, Gstr_TableTimeStamp is placed inside the brackets before the base
                ' name, so a stamp of "S1_" turns Report16 into "[S1_tblShare]". Other back ends
                ' get the bare name.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strTables(0) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShare]"
                Else
                    strTables(0) = "[tblShare]"
                End If
            Case "Report17"
                ReDim strTables(0)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strTables(0) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblShareSecurity]"
                Else
                    strTables(0) = "[tblShareSecurity]"
                End If
            Case "Report222"
                ' In every two-table case, index 0 holds the main table and index 1 the table
                ' whose name ends in "Security". New reports should keep this position order.
                ReDim strTables(1)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strTables(0) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-Folders]"
                    strTables(1) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-FolderSecurity]"
                Else
                    strTables(0) = "[tblUserGroups-Folders]"
                    strTables(1) = "[tblUserGroups-FolderSecurity]"
                End If
            Case "Report211"
                ReDim strTables(1)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strTables(0) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups]"
                    strTables(1) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups-FolderSecurity]"
                Else
                    strTables(0) = "[tblFolders-UserGroups]"
                    strTables(1) = "[tblFolders-UserGroups-FolderSecurity]"
                End If
            Case "Report223"
                ReDim strTables(1)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strTables(0) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-Files]"
                    strTables(1) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-FileSecurity]"
                Else
                    strTables(0) = "[tblUserGroups-Files]"
                    strTables(1) = "[tblUserGroups-FileSecurity]"
                End If
            Case "Report212"
                ReDim strTables(1)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strTables(0) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups]"
                    strTables(1) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity]"
                Else
                    strTables(0) = "[tblFiles-UserGroups]"
                    strTables(1) = "[tblFiles-UserGroups-FileSecurity]"
                End If
            Case "Report213"
                ReDim strTables(1)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strTables(0) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-FolderPermissions]"
                    strTables(1) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-FolderPermissionsSecurity]"
                Else
                    strTables(0) = "[tblFolders-Users-FolderPermissions]"
                    strTables(1) = "[tblFolders-User-FolderPermissionsSecurity]"
                End If
            Case "Report214"
                ReDim strTables(1)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strTables(0) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-EffectivePermissions]"
                    strTables(1) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-EffectivePermissionsSecurity]"
                Else
                    strTables(0) = "[tblFolders-Users-EffectivePermissions]"
                    strTables(1) = "[tblFolders-User-EffectivePermissionsSecurity]"
                End If
            Case "Report224"
                ReDim strTables(1)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strTables(0) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissions]"
                    strTables(1) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissionsSecurity]"
                Else
                    strTables(0) = "[tblFolders-Specific-EffectivePermissions]"
                    strTables(1) = "[tblFolders-Specific-EffectivePermissionsSecurity]"
                End If
            Case "Report215"
                ReDim strTables(1)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strTables(0) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-Users-EffectivePermissions]"
                    strTables(1) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-User-EffectivePermissionsSecurity]"
                Else
                    strTables(0) = "[tblFiles-Users-EffectivePermissions]"
                    strTables(1) = "[tblFiles-User-EffectivePermissionsSecurity]"
                End If
            Case "Report225"
                ReDim strTables(1)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strTables(0) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissions]"
                    strTables(1) = "[" & m_objDataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissionsSecurity]"
                Else
                    strTables(0) = "[tblFiles-Specific-EffectivePermissions]"
                    strTables(1) = "[tblFiles-Specific-EffectivePermissionsSecurity]"
                End If
            ' Report255 and Report256 use the fixed prefix "ManagerPowerSearch" on SQL Server
            ' instead of Gstr_TableTimeStamp.
            Case "Report255"
                ReDim strTables(1)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strTables(0) = "[ManagerPowerSearchtblFolders-PowerSearch-Property]"
                    strTables(1) = "[ManagerPowerSearchtblFolders-PowerSearch-Security]"
                Else
                    strTables(0) = "[tblFolders-PowerSearch-Property]"
                    strTables(1) = "[tblFolders-PowerSearch-Security]"
                End If
            Case "Report256"
                ReDim strTables(1)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strTables(0) = "[ManagerPowerSearchtblFolders-AuditPowerSearch-Property]"
                    strTables(1) = "[ManagerPowerSearchtblFolders-AuditPowerSearch-Security]"
                Else
                    strTables(0) = "[tblFolders-AuditPowerSearch-Property]"
                    strTables(1) = "[tblFolders-AuditPowerSearch-Security]"
                End If
         End Select
         ' Any report id without a case here leaves strTables as Nothing when it reaches
         ' VB6.CopyArray.
         Tables = VB6.CopyArray(strTables)
      End Get
   End Property


   ''' <summary>
   ''' Each header starts with Chr(9), so splitting on tabs yields an empty first field before the
   ''' titles. For example, Report3 splits into "", "Domain", "Server Name" and "OS Type".
   ''' </summary>
   Public ReadOnly Property GetGridHeader() As String
      Get
         Dim sTable, strTab As String
         Dim strOpHeader() As String
         With m_objDataHandler
             sTable = Replace(.GStr_Tab, "Reports-", "")
         End With

         Select Case sTable
            Case "Report1"
                strTab = Chr(9) & "Domain Name" & Chr(9) & "Domain Name(T)"
                ' Report1, Report2, Report5 and Report6 pass the base header, plus extra titles or
                ' Nothing, to AppendCriteriaTabbed and return its result. Their final columns
                ' therefore come from that method; the other reports return fixed text.
                GetGridHeader = Me.AppendCriteriaTabbed(strTab, Nothing)
            Case "Report2"
                ReDim strOpHeader(3)
                strOpHeader(0) = "OS Type"
                strOpHeader(1) = "Server Type"
                strOpHeader(2) = "Service Pack"
                strOpHeader(3) = "Build Number"
                strTab = Chr(9) & "Domain" & Chr(9) & "Server Name"
                GetGridHeader = Me.AppendCriteriaTabbed(strTab, strOpHeader)
                ' Drops the local array once AppendCriteriaTabbed has built the header from it.
                strOpHeader = Nothing
            Case "Report3"
                strTab = Chr(9) & "Domain" & Chr(9) & "Server Name" & Chr(9) & "OS Type"
                GetGridHeader = strTab
            Case "Report4"
                strTab = Chr(9) & "Domain" & Chr(9) & "DC Name" & Chr(9) & "DC Type" & Chr(9) & "OS Type"
                GetGridHeader = strTab
            Case "Report5"
                ReDim strOpHeader(3)
                strOpHeader(0) = "IIS Server"
                strOpHeader(1) = "Exchange Server"
                strOpHeader(2) = "SQL Server"
                strTab = Chr(9) & "Domain" & Chr(9) & "Server Name" & Chr(9) & "OS Type"
                GetGridHeader = Me.AppendCriteriaTabbed(strTab, strOpHeader)
                strOpHeader = Nothing
            Case "Report6"
                ReDim strOpHeader(2)
                strOpHeader(0) = "TCP/IP Service"
                strOpHeader(1) = "TELNET Service"
                strOpHeader(2) = "FTP Service"
                strTab = Chr(9) & "Domain" & Chr(9) & "Server Name" & Chr(9) & "OS Type"
                GetGridHeader = Me.AppendCriteriaTabbed(strTab, strOpHeader)
                strOpHeader = Nothing
            Case "Report7"
                strTab = Chr(9) & "Domain" & Chr(9) & "Server Name" & Chr(9) & "OS Type" & Chr(9) & "Audit Enabled"
                GetGridHeader = strTab
            Case "Report9"
                strTab = Chr(9) & "Domain/Server" & Chr(9) & "User Name" & Chr(9) & "Description"
                GetGridHeader = strTab
            ' Comma-separated Case values let several reports share one header.
            Case "Report11", "Report12", "Report13"
                strTab = Chr(9) & "Domain/Server" & Chr(9) & "User Name" & Chr(9) & "Description" & Chr(9) & "Status"
                GetGridHeader = strTab
            Case "Report10", "Report8"
                strTab = Chr(9) & "Domain/Server" & Chr(9) & "Account Name" & Chr(9) & "Description"
                GetGridHeader = strTab
            Case "Report114"
                strTab = Chr(9) & "Domain/Server" & Chr(9) & "Group Name" & Chr(9) & "Member Name" & Chr(9) & "Member Type"
                GetGridHeader = strTab
            Case "Report15"
                strTab = Chr(9) & "Domain/Server" & Chr(9) & "Account Name" & Chr(9) & "Type" & Chr(9) & "Privilege"
                GetGridHeader = strTab
            Case "Report16"
                strTab = Chr(9) & "Domain/Server" & Chr(9) & "Share Name" & Chr(9) & "Path" & Chr(9) & "maximum uses" & Chr(9) & "Comment"
                GetGridHeader = strTab
            Case "Report17"
                strTab = Chr(9) & "Domain/Server" & Chr(9) & "Share Name" & Chr(9) & "Path" & Chr(9) & "User Name" & Chr(9) & "Security" & Chr(9) & "maximum uses" & Chr(9) & "Comment"
                GetGridHeader = strTab
            Case "Report301"
                GetGridHeader = Chr(9) & "Domain/Server" & Chr(9) & "User Name"
            Case "Report302"
                GetGridHeader = Chr(9) & "Domain/Server" & Chr(9) & "Printer Name" & Chr(9) & "Share Name" & Chr(9) & "Port Name" & Chr(9) & "Driver Name" & Chr(9) & "Comment"

            Case "Report303"
                GetGridHeader = Chr(9) & "Domain/Server" & Chr(9) & "Drive" & Chr(9) & "Capacity (MB)" & Chr(9) & "Space Used (MB)" & Chr(9) & "Space Free (MB)"

            Case "Report304"
                GetGridHeader = Chr(9) & "Domain/Server" & Chr(9) & "Task Name" & Chr(9) & "Application" & Chr(9) & "Run As" & Chr(9) & "Schedule Description" & Chr(9) & "Status"

            Case "Report305"
                GetGridHeader = Chr(9) & "Domain/Server" & Chr(9) & "Application Name" & Chr(9) & "Version" & Chr(9) & "Path" & Chr(9) & "Installed Date"
            Case "Report318"
                ' Report318 puts Privilege ahead of Domain/Server, unlike the other headers, which
                ' start with the domain column.
                GetGridHeader = Chr(9) & "Privilege" & Chr(9) & "Domain/Server" & Chr(9) & "Account Name"
            Case Else
                ' An unknown report id gives an empty header, not Nothing.
                GetGridHeader = ""
         End Select

      End Get
   End Property

   ''' <summary>
   ''' True for Report222, Report223, Report224 and Report225 only. Or evaluates every comparison,
   ''' but they have no side effects, so the result matches a short-circuit test.
   ''' </summary>
   Public Function IsUsersListSelectionRequired(ByVal strReportID As String) As Boolean
      IsUsersListSelectionRequired = strReportID = "Report222" Or strReportID = "Report223" Or strReportID = "Report224" Or strReportID = "Report225"
   End Function

   ''' <summary>
   ''' True for nine ids: the four that need a user list, plus Report211 through Report215.
   ''' Report211, Report212, Report213, Report214 and Report215 need a share list but no user list.
   ''' </summary>
   Public Function IsSharesListSelectionRequired(ByVal strReportID As String) As Boolean
      IsSharesListSelectionRequired = strReportID = "Report222" Or strReportID = "Report223" Or strReportID = "Report211" Or strReportID = "Report212" Or strReportID = "Report213" Or strReportID = "Report214" Or strReportID = "Report215" Or strReportID = "Report224" Or strReportID = "Report225"
   End Function

   ''' <summary>
   ''' The test is an exclusion list inverted with Not, so any id not named returns True, including
   ''' unknown ids. For example, "Report213", "Report4" and "Report255" return True, while
   ''' "Report214" returns False.
   ''' </summary>
   Public Function IsCriteria2Required(ByVal strReportID As String) As Boolean
      IsCriteria2Required = Not (strReportID = "Report1" Or strReportID = "Report2" Or strReportID = "Report3" Or strReportID = "Report8" Or strReportID = "Report9" Or strReportID = "Report10" Or strReportID = "Report16" Or strReportID = "Report17" Or strReportID = "Report301" Or strReportID = "Report302" Or strReportID = "Report303" Or strReportID = "Report304" Or strReportID = "Report305" Or strReportID = "Report318" Or strReportID = "Report222" Or strReportID = "Report211" Or strReportID = "Report223" Or strReportID = "Report212" Or strReportID = "Report214" Or strReportID = "Report215" Or strReportID = "Report224" Or strReportID = "Report225")
   End Function

   ''' <summary>
   ''' True for Report1 through Report7. strReportID is passed ByRef but is only read.
   ''' </summary>
   Public Function IsOnlyDomainReport(ByRef strReportID As String) As Boolean
      IsOnlyDomainReport = strReportID = "Report1" Or strReportID = "Report2" Or strReportID = "Report3" Or strReportID = "Report4" Or strReportID = "Report5" Or strReportID = "Report6" Or strReportID = "Report7"
   End Function

   ''' <summary>
   ''' For Report8 through Report13, Report114 and Report15, returns " And ReportID = " followed by
   ''' the result of mGlob.Quotes on the id; all other ids give "". Because of the leading " And ",
   ''' the text can only be appended after an existing condition, never used as the first one.
   ''' </summary>
   Private Function ReportIDFilter(ByRef strReportID As String) As String
      Dim strP As String
      strP = ""

      Select Case strReportID
         Case "Report8", "Report9", "Report10", "Report11", "Report12", "Report13", "Report114", "Report15"
            strP = " And ReportID = " & mGlob.Quotes(strReportID)
      End Select
      ReportIDFilter = strP
   End Function

End Class
