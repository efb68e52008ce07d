Imports NTFSSecurityManagementSuiteCommon

Partial Public Class DataHandler

    ''' <summary>
    ''' Only checks that the columns can be selected from the table; nothing is written, and the
    ''' recordset is closed straight away.
    ''' </summary>
    Private Function InsertDSTable(ByVal CommonEventLogFile As String, _
                                    ByRef ADTableName As String, _
                                    ByRef FieldDefinitions As String) As Boolean


        'VARIABLES:INPUT:    CommonEventLogFile - to indicate the event log file name of active directory.
        '                    ADTableName - to indicate the active directory table name.
        '                    FieldDefinitions - to  indicate the fields to be selected.

        On Error GoTo Errorhandler

        Dim ConAD As Object = Nothing
        Dim recADTableName As Object = Nothing

        ' Set first so the early exits, and any error other than the two listed below, still
        ' return True.
        InsertDSTable = True


        '   if Sql server database is used for reporting offline then exit the function and return true as no need to Insert the value
        '  because data already exist in the database
        If ADConnectionManager.BackEndDatabase = backendDatabase.SQLServer Then Exit Function

        'If the event log file name is empty then exit the function and return true
        If Len(CommonEventLogFile) = 0 Then Exit Function

        ConAD = CreateObject("ADODB.Connection")
        recADTableName = CreateObject("ADODB.Recordset")

        'Open connection for access database
        ConAD.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & CommonEventLogFile)


        'Open the given fields of the given table (static cursor, pessimistic lock)
        recADTableName.Open("Select " & FieldDefinitions & " from " & ADTableName, ConAD, 3, 2)

        mGlob.CloseRecordset(recADTableName, True)
        mGlob.CloseConnection(ConAD)

        ConAD = Nothing
        recADTableName = Nothing

        Exit Function

Errorhandler:

        ' Only these two error numbers make the check fail; every other error falls through with
        ' the result left True.
        If Err.Number = -2147217904 Or _
            Err.Number = -2147217900 Then
            InsertDSTable = False
        End If

        ' State 0 is closed, so only an object that actually opened is closed here.
        If Not recADTableName Is Nothing Then
            If recADTableName.State <> 0 Then
                recADTableName.Close()
            End If
            recADTableName = Nothing
        End If

        If Not ConAD Is Nothing Then
            If ConAD.State <> 0 Then
                ConAD.Close()
            End If
            ConAD = Nothing
        End If

    End Function

End Class
