' Maps a resource name to the database file that holds it, and refills the stored domain list when
' it is empty. DbName turns each name into a file path under GStr_Path. DeleteDomain uses DbName
' for the Access back end, while the SQL Server back end addresses tables with a "MainDB" prefix.
' DeleteDomain can first wipe the domain and server tables, then checks whether the domain table
' holds any rows. Only when it holds none does it create the ARKInfo component, point it at the
' right back end and have it fetch the domain list.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob

Partial Public Class DataHandler
    Inherits Object

#Region "Diffrent DBtable Mapping"

    '*******************************************************************************
    'Routine Name   : DbName
    'Purpose        : Provides the values corresponding to the given data
    'Parameters     : string AStr_Resource 
    ' 1. "Filter"
    ' 2. "Favorites"
    ' 3. "DomainList"
    ' 4. "Domains"
    ' 5. "Resources"
    ' 6. "Applications"
    ' 7. "Reports"
    ' 8. "TempScheduleInfo"
    ' 9. "Enumerator"
    '10. "EvalSettings"
    '11. "CustomView"
    '12. "CustomReport"
    '13. "ServerList"
    ' Returns        : String
    '*******************************************************************************
    Public Function DbName(ByVal AStr_Resource As String) As String

        ' A "." stands for the current global resource, so with GStr_Resource set to "Domains" the
        ' call resolves to GStr_Path & "NTFSManagerDom.ark".
        If AStr_Resource = "." Then
            AStr_Resource = GStr_Resource
        End If

        Select Case AStr_Resource
            ' Several resources share one file, so they differ only by the tables inside it, not
            ' by path.
            Case "Filter", "CustomView", "CustomReport", "Favorites", "Schedule"

                Return GStr_Path & "NTFSManagerInfo.src"

            ' DeleteDomain relies on both the domain and server tables living in this one list
            ' file.
            Case "DomainList", "ServerList"

                Return GStr_Path & "NTFSManagerMain.lst"

            Case "Domains"

                Return GStr_Path & "NTFSManagerDom.ark"

            Case "Resources", "Shares and Resources"

                Return GStr_Path & "NTFSManagerResource.ark"

            Case "Applications"

                Return GStr_Path & "NTFSManagerApplication.ark"

            Case "Reports"

                Return GStr_Path & "NTFSManagerBR.ark"

            Case "TempScheduleInfo"

                Return GStr_Path & "tmpSchduleInfo.ark"

            Case "Enumerator"

                Return GStr_Path & "Enumeration.ark"

            ' Unlike the other cases, this path is built by CurrentPathNew rather than prefixed
            ' with GStr_Path.
            Case "EvalSettings"
                Dim arkpath As String
                arkpath = "ARKevn.dat"
                Return CurrentPathNew(arkpath, True)

            Case "Archive"

                Return GStr_Path & "Archive.src"

            Case "Power Search"

                Return GStr_Path & "PowerSearch.dat"                                       'Power Search Database

            Case "Manager Power Search"

                Return GStr_Path & "ManagerPowerSearch.dat"                                'Internal Database use for knowing manager is called by Power Search module (or) 'Not(NTFS manager,scheduler)

            Case "Permission Manager"

                Return GStr_Path & "PermissionManager.dat"

            Case "ViewReport"

                Return GStr_Path & "ViewReport.dat"
            Case Else

                ' Any unlisted name, including a misspelling, yields an empty string rather than
                ' an error, so callers get no path to open.
                Return ""
        End Select

    End Function

#End Region

#Region " Sub for deleting unwanted domain "

    '*******************************************************************************
    'Routine Name   : DeleteDomain
    'Purpose        : Updates Domain Entries
    'Parameters     : bClearDomains - clears the stored domains and servers first
    'Returns        : None
    '*******************************************************************************
    Private Sub DeleteDomain(Optional ByRef bClearDomains As Boolean = False)
        ' Every runtime error jumps here and resumes at the following statement, so a failing step
        ' is skipped and the routine keeps going.
        On Error GoTo ERR_Renamed
        Dim Adhoc_Err As Boolean
        Dim varARKInfo As Object
        Dim lConObj, lrsObj As Object
        Dim bIsCalledFrommgr As Boolean

        Dim lStr_SQL As String = String.Empty

        lConObj = Nothing
        lrsObj = Nothing
        Adhoc_Err = False
        bIsCalledFrommgr = False

        ' Empty for Access, "MainDB" otherwise; it is joined to the table names in the queries
        ' below.
        Dim strMainDB As String = If(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, String.Empty, "MainDB")
        If bClearDomains Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                ' Both tables are emptied before the emptiness check below, which forces the list
                ' to be fetched again.
                mGlob.Zap("tblDomains", DbName("DomainList"), "")
                mGlob.Zap("tblServers", DbName("DomainList"), "")
            Else
                ' The prefix becomes part of the table name, giving [MainDBtblDomains]; for
                ' Access it stays empty, giving [tblDomains].
                strMainDB = "MainDB"
                mGlob.ZapSQLTable("[" & strMainDB & "tblDomains]", SingleSQLDbName("DomainList"), "")
                mGlob.ZapSQLTable("[" & strMainDB & "tblServers]", SingleSQLDbName("DomainList"), "")
            End If
        End If

        ' The refresh runs only when the domain table has no rows; a populated table leaves the
        ' routine with nothing changed.
        If Not mGlob.HasData("Select * from [" & strMainDB & "tblDomains]", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, DbName("DomainList"), SQLDbName("DomainList"))) Then
            varARKInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            varARKInfo.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                varARKInfo.IsMDB = True
            Else
                varARKInfo.IsMDB = False

                ' The "1=2" condition matches no rows, so the recordset carries only the table's
                ' structure before it is handed to the component. A failure to open it ends the
                ' routine before any fetch.
                If GetSQLRecordSet(lConObj, lrsObj, NTFS_AUDITOR & "-" & My.Computer.Name, "Select * from [MainDBtblDomains] where 1=2") = False Then
                    Exit Sub
                End If
                varARKInfo.rsSQLConnct = lrsObj
            End If

            ' The Access list path is passed in both back-end modes.
            varARKInfo.GetDomainList(DbName("DomainList"))

            ' Only the SQL Server branch opened a connection and recordset, so only it closes
            ' them.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                CloseRecordsetEx(lrsObj)
                CloseDBConnectionEx(lConObj)
            End If
            varARKInfo = Nothing
            Exit Sub
        End If

        Exit Sub
ERR_Renamed:
        Resume Next
    End Sub

#End Region

End Class
