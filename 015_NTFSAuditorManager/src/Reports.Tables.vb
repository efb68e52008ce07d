' Works out which bracketed table names hold the data for the report currently selected in the
' shared data handler, and returns them as a string array. The key is the handler's GStr_Tab with
' the text "Reports-" removed. Each recognized key sizes the array to one or two slots and fills
' them. On a SQL Server back end each name is built from the connection manager's table-name
' prefix, then handler values (the timestamp, and for many reports the task name first), then a
' fixed suffix; on any other back end only the plain suffix is used. GStr_Tab, Gstr_TableTaskName,
' Gstr_TableTimeStamp and the back-end setting should therefore be set before the property is
' read.
Imports System
Imports Microsoft.Win32
Imports NTFSSecurityManagementSuiteCommon
Imports System.Security.Permissions
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.OleDb


Partial Public Class Reports
    ''' <summary>
    ''' Read-only and recomputed on every Get, with nothing cached, so each read reflects the
    ''' handler fields and back-end setting at that moment. Report16, Report17 and Report218 yield
    ''' one element; every other recognized key yields two, with index 0 the object table and index
    ''' 1 its companion table.
    ''' </summary>
    Public ReadOnly Property Tables() As String()
        Get
            ' Starts as Nothing and stays Nothing when the key matches no Case, because the Select
            ' has no Case Else; that value then reaches the CopyArray call at the end unchanged.
            Dim varTab() As String = Nothing
            ' The With block serves only the GStr_Tab read in the Select; the branches refer to
            ' objDataHandler by name, which is the same object, so either form can be used when
            ' editing.
            With objDataHandler
            ' Example: a GStr_Tab of "Reports-Report222" becomes "Report222" and selects the
            ' two-table folder branch below. A value that is already "Report222" also matches,
            ' since Replace leaves it unchanged. Replace strips every occurrence of "Reports-",
            ' not only a leading one, and any other leftover text, such as a trailing space,
            ' matches no Case.
            Select Case Replace(.GStr_Tab, "Reports-", "")
                    'Under nodes - share & permissions
                Case "Report16"
                    ' One slot, because this report reads from a single table.
                    ReDim varTab(0)
                    ' Only the SQLServer value selects the composed names; every other
                    ' BackEndDatabase value falls to the Else branch and its fixed names. The same
                    ' test is repeated in each Case below.
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        ' Timestamp-only form: with prefix P from GetSQLTablesName and timestamp
                        ' T, the result is "[" & P & T & "tblShare]", that is "[PTtblShare]"; the
                        ' task name is not part of it. The brackets let the whole string act as
                        ' one quoted identifier in SQL text, which the hyphenated names in later
                        ' branches need.
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShare]"
                    Else
                        ' On the non-SQL back end the name is fixed, with no prefix, timestamp or
                        ' task name, so every run reads the same table.
                        varTab(0) = "[tblShare]"
                    End If
                    'Under nodes - share & permissions
                Case "Report17"
                    ' Again a single slot. It uses the same timestamp-only naming as Report16 but
                    ' with the share-security suffix.
                    ReDim varTab(0)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblShareSecurity]"
                    Else
                        varTab(0) = "[tblShareSecurity]"
                    End If
                    'Under folders - share & permissions
                Case "Report222"
                    ' Two slots. Index 0 gets the user-group/folder table and index 1 its
                    ' FolderSecurity companion, and callers that read both elements depend on this
                    ' order.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        ' Task-name form: prefix, then Gstr_TableTaskName, then timestamp, then
                        ' suffix. With prefix P, task K and timestamp T this entry is
                        ' "[PKTtblUserGroups-Folders]". The Security entry on the next line uses
                        ' the same three leading parts, so the pair always shares one task and
                        ' timestamp.
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-Folders]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-FolderSecurity]"
                    Else
                        varTab(0) = "[tblUserGroups-Folders]"
                        varTab(1) = "[tblUserGroups-FolderSecurity]"
                    End If
                    'Under folders - share & permissions
                Case "Report211"
                    ' Same two-slot layout and task-name form as Report222, with the folder-first
                    ' table names.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-UserGroups-FolderSecurity]"
                    Else
                        varTab(0) = "[tblFolders-UserGroups]"
                        varTab(1) = "[tblFolders-UserGroups-FolderSecurity]"
                    End If
                    'Under files - share & permissions
                Case "Report210"
                    ' The names built here match Report212's in both branches character for
                    ' character, so Report210 and Report212 read the same pair of tables.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity]"
                    Else
                        varTab(0) = "[tblFiles-UserGroups]"
                        varTab(1) = "[tblFiles-UserGroups-FileSecurity]"
                    End If
                    'user group summary report - folders - share level & nfts level permissions
                Case "Report219"
                    ' Two-slot task-name form for the SOXUserGroups folder tables. Index 1 adds
                    ' "-FolderSecurity" to the index 0 suffix.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-SOXUserGroups]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-SOXUserGroups-FolderSecurity]"
                    Else
                        varTab(0) = "[tblFolders-SOXUserGroups]"
                        varTab(1) = "[tblFolders-SOXUserGroups-FolderSecurity]"
                    End If
                    'user group summary report - files - share level & nfts level permissions
                Case "Report223"
                    ' Two-slot task-name form for the user-group/file tables, with a FileSecurity
                    ' companion at index 1.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-Files]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblUserGroups-FileSecurity]"
                    Else
                        varTab(0) = "[tblUserGroups-Files]"
                        varTab(1) = "[tblUserGroups-FileSecurity]"
                    End If
                    'Under files - share & permissions
                Case "Report212"
                    ' Identical to the Report210 branch, so edits to one pair of names must be
                    ' mirrored in the other if the two reports are to keep reading the same
                    ' tables.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-UserGroups-FileSecurity]"
                    Else
                        varTab(0) = "[tblFiles-UserGroups]"
                        varTab(1) = "[tblFiles-UserGroups-FileSecurity]"
                    End If
                    'Under folders - share & permissions
                Case "Report213"
                    ' The two suffixes differ: index 0 uses "Users" and index 1 uses "User". Each
                    ' is matched literally against the table name, so neither can be normalized
                    ' without changing which table is read.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-FolderPermissions]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-FolderPermissionsSecurity]"
                    Else
                        varTab(0) = "[tblFolders-Users-FolderPermissions]"
                        varTab(1) = "[tblFolders-User-FolderPermissionsSecurity]"
                    End If
                    'Under folders - share & permissions
                Case "Report214"
                    ' Same "Users"/"User" split between the two suffixes as Report213, applied to
                    ' the EffectivePermissions tables.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-EffectivePermissions]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-EffectivePermissionsSecurity]"
                    Else
                        varTab(0) = "[tblFolders-Users-EffectivePermissions]"
                        varTab(1) = "[tblFolders-User-EffectivePermissionsSecurity]"
                    End If
                    ' effective permissions
                Case "Report224"
                    ' Two-slot task-name form for the folder "Specific" effective-permission
                    ' tables, with "Security" added at index 1.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissions]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Specific-EffectivePermissionsSecurity]"
                    Else
                        varTab(0) = "[tblFolders-Specific-EffectivePermissions]"
                        varTab(1) = "[tblFolders-Specific-EffectivePermissionsSecurity]"
                    End If
                    'Under files - share & permissions
                Case "Report215"
                    ' File counterpart of Report214, keeping the same "Users"/"User" difference
                    ' between the two suffixes.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-Users-EffectivePermissions]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-User-EffectivePermissionsSecurity]"
                    Else
                        varTab(0) = "[tblFiles-Users-EffectivePermissions]"
                        varTab(1) = "[tblFiles-User-EffectivePermissionsSecurity]"
                    End If
                    ' effective permissions
                Case "Report225"
                    ' File counterpart of Report224: task name and timestamp, then the
                    ' Specific-EffectivePermissions suffixes.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissions]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblFiles-Specific-EffectivePermissionsSecurity]"
                    Else
                        varTab(0) = "[tblFiles-Specific-EffectivePermissions]"
                        varTab(1) = "[tblFiles-Specific-EffectivePermissionsSecurity]"
                    End If
                    'Under folders - permissions
                Case "Report255"
                    ' On SQL Server these names use the fixed literal "PowerSearch" after the
                    ' prefix instead of the task name and timestamp, so they stay the same from
                    ' run to run. With prefix P the first entry is
                    ' "[PPowerSearchtblFolders-PowerSearch-Property]". The non-SQL names omit that
                    ' leading "PowerSearch".
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "PowerSearchtblFolders-PowerSearch-Property]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "PowerSearchtblFolders-PowerSearch-Security]"
                    Else
                        varTab(0) = "[tblFolders-PowerSearch-Property]"
                        varTab(1) = "[tblFolders-PowerSearch-Security]"
                    End If
                    'Under files - permissions
                Case "Report256"
                    ' Same fixed "PowerSearch" scheme as Report255; both names begin with
                    ' tblFolders-AuditPowerSearch and end in -Property and -Security.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "PowerSearchtblFolders-AuditPowerSearch-Property]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "PowerSearchtblFolders-AuditPowerSearch-Security]"
                    Else
                        varTab(0) = "[tblFolders-AuditPowerSearch-Property]"
                        varTab(1) = "[tblFolders-AuditPowerSearch-Security]"
                    End If
                    'Compare Report 
                Case "Report257"
                    ' Timestamp-only form without the task name. With prefix P and timestamp T the
                    ' entries are "[PTtblCompare-Folder]" and "[PTtblCompare-FolderSecurity]".
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCompare-Folder]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCompare-FolderSecurity]"
                    Else
                        varTab(0) = "[tblCompare-Folder]"
                        varTab(1) = "[tblCompare-FolderSecurity]"
                    End If
                    'Compare Report - Export
                Case "Report258"
                    ' Timestamp-only form for the CompareExportFile tables; the pair shares the
                    ' same prefix and timestamp as Report257's names.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCompareExportFile-Folder]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCompareExportFile-FolderSecurity]"
                    Else
                        varTab(0) = "[tblCompareExportFile-Folder]"
                        varTab(1) = "[tblCompareExportFile-FolderSecurity]"
                    End If
                    ' effective permissions
                Case "Report226"
                    ' Timestamp-only form, without the task name, for the DAC folder-permission
                    ' tables. The index 1 suffix again uses "User" where index 0 uses "Users".
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-DACFolderPermissions]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-DACFolderPermissionsSecurity]"
                    Else
                        varTab(0) = "[tblFolders-Users-DACFolderPermissions]"
                        varTab(1) = "[tblFolders-User-DACFolderPermissionsSecurity]"
                    End If
                Case "Report216"
                    ' Builds exactly the same two names as the Report226 branch in both back ends,
                    ' so the two keys read the same tables.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-Users-DACFolderPermissions]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-User-DACFolderPermissionsSecurity]"
                    Else
                        varTab(0) = "[tblFolders-Users-DACFolderPermissions]"
                        varTab(1) = "[tblFolders-User-DACFolderPermissionsSecurity]"
                    End If
                Case "Report217"
                    ' Two slots with the timestamp-only form. Neither name carries a Security
                    ' suffix: index 0 is tblCAPDetails and index 1 is tblCARDetails, and callers
                    ' depend on that order.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCAPDetails]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblCARDetails]"
                    Else
                        varTab(0) = "[tblCAPDetails]"
                        varTab(1) = "[tblCARDetails]"
                    End If

                Case "Report218"
                    ' Single slot with the timestamp-only form. This is the only one-table report
                    ' after Report17.
                    ReDim varTab(0)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTimeStamp & "tblFolders-AppliedPolicy]"
                    Else
                        varTab(0) = "[tblFolders-AppliedPolicy]"
                    End If
                    'Under folders 
                Case "Report231"
                    ' From here through Report239 the branches follow one pattern: task name plus
                    ' timestamp on SQL Server, with index 0 ending "-Folder" and index 1 ending
                    ' "-FolderSecurity". Example: with P, K and T this gives
                    ' "[PKTtblExplicit-Folder]".
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblExplicit-Folder]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblExplicit-FolderSecurity]"
                    Else
                        varTab(0) = "[tblExplicit-Folder]"
                        varTab(1) = "[tblExplicit-FolderSecurity]"
                    End If
                Case "Report232"
                    ' Same -Folder/-FolderSecurity pattern, for the BrokenInheritance tables.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblBrokenInheritance-Folder]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblBrokenInheritance-FolderSecurity]"
                    Else
                        varTab(0) = "[tblBrokenInheritance-Folder]"
                        varTab(1) = "[tblBrokenInheritance-FolderSecurity]"
                    End If
                Case "Report233"
                    ' Same pattern, for the Orphaned tables.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblOrphaned-Folder]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblOrphaned-FolderSecurity]"
                    Else
                        varTab(0) = "[tblOrphaned-Folder]"
                        varTab(1) = "[tblOrphaned-FolderSecurity]"
                    End If
                Case "Report234"
                    ' Same pattern, for the DisabledAccount tables.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDisabledAccount-Folder]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDisabledAccount-FolderSecurity]"
                    Else
                        varTab(0) = "[tblDisabledAccount-Folder]"
                        varTab(1) = "[tblDisabledAccount-FolderSecurity]"
                    End If
                Case "Report235"
                    ' Same pattern, for the DestructiveAccess tables.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDestructiveAccess-Folder]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDestructiveAccess-FolderSecurity]"
                    Else
                        varTab(0) = "[tblDestructiveAccess-Folder]"
                        varTab(1) = "[tblDestructiveAccess-FolderSecurity]"
                    End If
                Case "Report236"
                    ' Same pattern, for the DenyAccess tables.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDenyAccess-Folder]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblDenyAccess-FolderSecurity]"
                    Else
                        varTab(0) = "[tblDenyAccess-Folder]"
                        varTab(1) = "[tblDenyAccess-FolderSecurity]"
                    End If
                Case "Report237"
                    ' Same pattern, for the IndirectInherited tables.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblIndirectInherited-Folder]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblIndirectInherited-FolderSecurity]"
                    Else
                        varTab(0) = "[tblIndirectInherited-Folder]"
                        varTab(1) = "[tblIndirectInherited-FolderSecurity]"
                    End If
                Case "Report238"
                    ' Same pattern, for the EffectivePermissions tables. These names are distinct
                    ' from the Report214 names, which begin with tblFolders-Users.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblEffectivePermissions-Folder]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblEffectivePermissions-FolderSecurity]"
                    Else
                        varTab(0) = "[tblEffectivePermissions-Folder]"
                        varTab(1) = "[tblEffectivePermissions-FolderSecurity]"
                    End If
                Case "Report239"
                    ' Same pattern, for the HiddenGroup tables.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblHiddenGroup-Folder]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblHiddenGroup-FolderSecurity]"
                    Else
                        varTab(0) = "[tblHiddenGroup-Folder]"
                        varTab(1) = "[tblHiddenGroup-FolderSecurity]"
                    End If
                Case "Report240"
                    ' Keeps the task-name-and-timestamp form but drops the -Folder pattern. Index
                    ' 0 ends "ParentFolder-FoldersFiles" and index 1 adds "Security" to that.
                    ReDim varTab(1)
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then
                        varTab(0) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblParentFolder-FoldersFiles]"
                        varTab(1) = "[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & objDataHandler.Gstr_TableTaskName & objDataHandler.Gstr_TableTimeStamp & "tblParentFolder-FoldersFilesSecurity]"
                    Else
                        varTab(0) = "[tblParentFolder-FoldersFiles]"
                        varTab(1) = "[tblParentFolder-FoldersFilesSecurity]"
                    End If

            End Select
            End With

            ' Assigning to the property name sets the Get's return value. CopyArray returns an
            ' Array, so CType turns it back into String() to match the property type. For an
            ' unrecognized key, varTab is still Nothing when it reaches this call.
            Tables = CType(VB6.CopyArray(varTab), String())
        End Get
    End Property
End Class
