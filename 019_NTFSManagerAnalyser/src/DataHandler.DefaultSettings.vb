' Seeds default settings by inserting 'Y' rows into the tip-setting table and the custom-property
' table when either table is empty, so later reads find values. Both tables are read through one
' late-bound ADO recordset that is opened according to the backend type and closed between uses.
Option Strict Off
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Collection
Imports NTFSSecurityManagementSuiteCommon


Partial Public Class DataHandler

#Region "END"

    ''' <summary>
    ''' Needs an open connection. Rows are inserted only into empty tables, so calling this again
    ''' once the tables are seeded adds nothing.
    ''' </summary>
    Private Sub EnsureDefaultSettings(ByRef oConn As Object)
        Dim oRS As Object = Nothing

        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Only the Access branch creates the recordset. The later Access open reuses this same
            ' object after it is closed.
            oRS = CreateObject("ADODB.Recordset")
            oRS.Open("Select * from [tblTipSetting]", oConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic)
        Else
            NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(oConn, oRS, "Select * from [tblTipSetting]")
        End If

        ' EOF and BOF are both true only when the query returned no rows.
        If oRS.EOF And oRS.bof Then
            oConn.execute("insert into [tblTipSetting] values ('Y')", , adExecuteNoRecords)
        End If
        oRS.Close()

        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            oRS.Open("Select * from [tblCustomPropertySettings]", oConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic)
        Else
            NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(oConn, oRS, "Select * from tblCustomPropertySettings")
        End If
        ' The recordset is not requeried after each insert, so all five checks see the same empty
        ' result. Either all five defaults are inserted or none are.
        If oRS.EOF And oRS.bof Then
            oConn.execute("insert into tblCustomPropertySettings values ('ShowActionPane','Y')", , adExecuteNoRecords)
        End If

        If oRS.EOF And oRS.bof Then
            oConn.execute("insert into tblCustomPropertySettings values ('AutoHideMode','Y')", , adExecuteNoRecords)
        End If

        If oRS.EOF And oRS.bof Then
            oConn.execute("insert into tblCustomPropertySettings values ('ActionPaneAlertMSG','Y')", , adExecuteNoRecords)
        End If


        If oRS.EOF And oRS.bof Then
            oConn.execute("insert into tblCustomPropertySettings values ('ShowConfigPane','Y')", , adExecuteNoRecords)
        End If


        If oRS.EOF And oRS.bof Then
            oConn.execute("insert into tblCustomPropertySettings values ('Startup','Y')", , adExecuteNoRecords)
        End If

        oRS.Close()
        oRS = Nothing

    End Sub

#End Region
End Class
