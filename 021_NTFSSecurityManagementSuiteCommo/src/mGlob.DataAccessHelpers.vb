' Shared data-access and lookup helpers for the application. Callers reach a Jet database through
' OpenConnection, then OpenRecordSet, then CloseRecordset and CloseConnection; HasData switches to
' the Ex routines when the backend is not MS Access. The close routines accept Nothing and clear
' the caller's reference, so cleanup code can call them a second time. The rest covers SQL literal
' quoting, a shell folder picker, grid and list searches, and an evaluation-domain list whose size
' UpdateAppEvalDomainList passes to SetAppEvalDomainCount, which writes the shared
' giAppEvaluationDomainCount. Most routines send errors to WriteToLog instead of raising them, so
' callers see False, -1 or an empty result.
Partial Public Module mGlob

    Public Function Quotes(ByVal Data) As String
        ' Doubles each embedded single quote and wraps the value in quotes, so it can be spliced
        ' into SQL text as a literal; for example O'Neil becomes 'O''Neil'.
        Quotes = "'" & Replace(Data, "'", "''") & "'"
    End Function

    Public Function ToAscii(ByRef strIn As String) As String
        ' ToAscii and ToUnicode only choose the direction passed to Conversion; strIn is ByRef but
        ' is not assigned here.
        ToAscii = Conversion(strIn, ConversionEnum.FromUniCode)
    End Function

    Public Function ToUnicode(ByRef strIn As String) As String
        ToUnicode = Conversion(strIn, ConversionEnum.ToUnicode)
    End Function

    ''' <summary>
    ''' Shows the shell folder browser, owned by hWindow, and returns the chosen folder's path, or
    ''' an empty string when the user cancels.
    ''' </summary>
    Public Function ActivateDlg(ByRef hWindow As Integer)
        Dim pidList As Integer
        Dim lpBuffer As String = "", nPos As Short
        Dim tBrowseInfo As BrowseInfo
        tBrowseInfo.hWndOwner = hWindow
        tBrowseInfo.ulFlags = 1
        pidList = SHBrowseForFolder(tBrowseInfo)

        ' A zero item-list pointer means the dialog was cancelled, so lpBuffer keeps its empty
        ' initial value.
        If pidList Then
            ' SHGetPathFromIDList writes into a caller-supplied buffer, so a MAX_PATH block of
            ' null characters is allocated first.
            lpBuffer = New String(ChrW(0), MAX_PATH)
            SHGetPathFromIDList(pidList, lpBuffer)
            ' The shell allocates the item list, so it is released with CoTaskMemFree once the
            ' path has been copied out.
            CoTaskMemFree(pidList)
            ' Cuts the buffer at the first null; for "C:\Data" followed by nulls, nPos is 8 and
            ' Left keeps 7 characters.
            nPos = InStr(lpBuffer, vbNullChar)
            If nPos Then
                lpBuffer = Left(lpBuffer, nPos - 1)
            End If
        End If
        ActivateDlg = (lpBuffer)

    End Function

    ''' <summary>
    ''' Returns True when the query yields at least one row. It returns False when the result is
    ''' empty or when any open step fails or raises.
    ''' </summary>
    Public Function HasData(ByRef AStr_Query As String, ByRef AStr_DbFullName As String) As Boolean

        On Error GoTo ErrorHandler

        Dim lobj_Connection As Object = Nothing
        Dim lobj_Records As Object = Nothing

        ' The backend setting picks the API: Jet ADO objects for MS Access, and the Ex routines
        ' for any other backend.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            lobj_Connection = CreateObject("ADODB.Connection")
            lobj_Records = CreateObject("ADODB.Recordset")


            If OpenConnection(lobj_Connection, AStr_DbFullName) Then

                If OpenRecordSet(lobj_Records, AStr_Query, lobj_Connection, CursorTypeEnum.adOpenForwardOnly,
                      LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient) Then
                    ' On a freshly opened recordset, EOF is True only when there are no rows.
                    HasData = Not (lobj_Records.EOF)
                    ' Passing True makes CloseRecordset set lobj_Records to Nothing, so the
                    ' Cleanup block skips a second close on the success path.
                    CloseRecordset(lobj_Records, True)
                End If
                ' CloseConnection also clears the reference, which keeps Cleanup from closing this
                ' connection again.
                CloseConnection(lobj_Connection)
            End If
        Else

            If OpenDBConnectionEx(lobj_Connection, AStr_DbFullName) Then
                If OpenRecordsetEx(lobj_Connection, lobj_Records, AStr_Query) Then
                    HasData = Not (lobj_Records.EOF)
                    CloseRecordsetEx(lobj_Records)
                End If
                CloseDBConnectionEx(lobj_Connection)
            End If
        End If

        ' The success path also runs Cleanup, so both paths share one release routine.
        GoTo Cleanup

ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "HasData")
        Resume Cleanup

' Releases any object left open when an error cut the main path short, checking the backend again
' to pick the matching close routine.
Cleanup:
        If Not lobj_Records Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(lobj_Records, True)
            Else
                CloseRecordsetEx(lobj_Records)
            End If
        End If
        If Not lobj_Connection Is Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(lobj_Connection)
            Else
                CloseDBConnectionEx(lobj_Connection)
            End If
        End If

    End Function

    ''' <summary>
    ''' Deletes every row of the table, or only the rows matching astrCondition. The condition is
    ''' inserted verbatim after Where, so Zap("tblX", db, "Id=5") runs "Delete from tblX Where
    ''' Id=5", and the caller must quote any text values itself, for example with Quotes.
    ''' </summary>
    Public Function Zap(ByVal Astr_TableName As String, ByVal Astr_DbName As String, Optional ByVal astrCondition As String = "") As Boolean
        On Error GoTo ErrorHandler

        Dim lobj_Connection As Object
        lobj_Connection = CreateObject("ADODB.Connection")


        ' The Boolean from OpenConnection is not checked here. If the open fails, Execute raises,
        ' and the handler returns False.
        OpenConnection(lobj_Connection, Astr_DbName)
        lobj_Connection.Execute("Delete from " & Astr_TableName &
                       IIf(Len(astrCondition) > 0, " Where " & astrCondition, ""), , 128S)

        CloseConnection(lobj_Connection)

        Zap = True
        Exit Function

ErrorHandler:
        ' CloseConnection tolerates a connection that never opened, so the handler can call it
        ' unconditionally.
        If Not (lobj_Connection Is Nothing) Then CloseConnection(lobj_Connection)
        Zap = False
        Exit Function
    End Function
    ''' <summary>
    ''' Pads the value with the fill text and then truncates it to exactly aiResultWidth characters.
    ''' </summary>
    Public Function Pad(ByVal aInfo As Object, ByVal aiResultWidth As Short,
   Optional ByVal astrAddCharacter As String = " ") As String
        Dim lstr_Info As String
        Dim liCntr, liInputLength As Short
        lstr_Info = aInfo

        liInputLength = Len(lstr_Info)

        ' For "ab" and width 5, the loop runs from 2 to 5, appends four spaces and gives "ab    ",
        ' which Left trims to "ab   ". For "abcdef" and width 3, the loop does not run and Left
        ' gives "abc".
        For liCntr = liInputLength To aiResultWidth
            lstr_Info = lstr_Info & astrAddCharacter
        Next

        Pad = Left(lstr_Info, aiResultWidth)
    End Function

    ''' <summary>
    ''' Creates the connection object if the caller passed Nothing, then opens strDatabaseName
    ''' through the Jet OLE DB provider. It returns True only when Open did not raise.
    ''' </summary>
    Public Function OpenConnection(ByRef objConnection As Object, ByVal strDatabaseName As String) As Boolean
        On Error GoTo ErrorHandler

        OpenConnection = False

        If objConnection Is Nothing Then
            objConnection = CreateObject("ADODB.Connection")
        End If

        If objConnection Is Nothing = False Then
            With objConnection
                ' The provider must be set before Open, because Open uses it to interpret
                ' strDatabaseName as a database file.
                .Provider = "Microsoft.Jet.OLEDB.4.0"
                .Open(strDatabaseName)
            End With
            OpenConnection = True
        End If
ExitProcedure:
        Exit Function

ErrorHandler:
        OpenConnection = False
        WriteToLog(Err.Number, Err.Description, "mGlob", "ArkMain-OpenConnection")
        Resume ExitProcedure
    End Function

    ''' <summary>
    ''' Opens AStr_Query on aObjCn with the given cursor and lock settings. When these are not
    ''' passed, it uses a dynamic, pessimistically locked, client-side cursor. The result starts as
    ''' True and becomes False only in the error handler.
    ''' </summary>
    Public Function OpenRecordSet(ByRef aObjRs As Object, ByVal AStr_Query As String, ByVal aObjCn As Object, Optional ByVal AE_CursorType As CursorTypeEnum = CursorTypeEnum.adOpenDynamic, Optional ByVal AE_LockType As LockTypeEnum = LockTypeEnum.adLockPessimistic, Optional ByVal AE_CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseClient) As Boolean
        On Error GoTo ErrorHandler

        OpenRecordSet = True

        If aObjRs Is Nothing Then aObjRs = CreateObject("ADODB.Recordset")
        If aObjRs Is Nothing = False Then

            With aObjRs
                ' Lock type, cursor type and location take effect only if they are set before
                ' Open.
                .LockType = AE_LockType
                .CursorType = AE_CursorType
                .CursorLocation = AE_CursorLocation

                .ActiveConnection = aObjCn

                .Open(AStr_Query)

            End With
        End If

        Exit Function
' The handler has no Resume, so after logging, the function ends and returns False.
ErrorHandler:
        OpenRecordSet = False
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "OpenRecordset")
    End Function

    ''' <summary>
    ''' Closes the connection only when State is 1, then sets the caller's variable to Nothing.
    ''' </summary>
    Public Sub CloseConnection(ByRef aObjCn As Object)
        On Error GoTo ErrorHandler

        If aObjCn Is Nothing Then Exit Sub

        If aObjCn.state = 1 Then
            aObjCn.Close()
        End If

        aObjCn = Nothing

        Exit Sub

ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "CloseConnection")
        ' Resume Next continues after a failing step, so the caller's reference is still cleared
        ' even when Close raises.
        Resume Next
    End Sub

    ''' <summary>
    ''' Closes the recordset when State is 1 and, by default, clears the caller's reference.
    ''' </summary>
    Public Sub CloseRecordset(ByRef aObjRs As Object, Optional ByRef abSetNothing As Boolean = True)
        On Error GoTo ErrorHandler

        If aObjRs Is Nothing Then Exit Sub

        If aObjRs.state = 1 Then
            ' The first Close runs under Resume Next. If it raises, the error is logged,
            ' CancelUpdate discards any pending edit, and Close is tried again under the normal
            ' handler.
            On Error Resume Next
            aObjRs.Close()
            If Err.Number Then
                WriteToLog(Err.Number, Err.Description, "mGlob", "CloseRecordset")
                On Error GoTo ErrorHandler
                aObjRs.CancelUpdate()
                aObjRs.Close()
            End If
            On Error GoTo ErrorHandler
        End If
        ' Passing False keeps the closed object in the caller's variable.
        If abSetNothing Then
            aObjRs = Nothing
        End If

        Exit Sub
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "mGlob", "CloseRecordset")
        Resume Next
    End Sub


#Region "New Routine(s) required for Application-specific functionality - Application Kit Session 0002 (2/2/2004 11:40AM - 12:01PM)"
    ' #################### Function IsFieldPresentInGrid ######################
    Public Function IsFieldPresentInGrid(ByRef objGrid As Object,
      ByVal strFieldName As String) As Short

        ' Returns the zero-based index of the first grid column whose header matches, or -1 when
        ' none matches.
        Dim i, iColIndex As Short
        ' (1) Initialize the column index with -1.
        iColIndex = -1
        ' (2) Loop through the grid. Find out the field which has the
        '     name strFieldName. Then set the column index to the index
        '     of the found field.
        '---------------------------------------------------------------
        For i = 0 To objGrid.ColumnCount - 1

            ' The header text is wrapped in brackets before the comparison, so strFieldName must
            ' include them; "[Domain Name]" matches a column headed Domain Name.
            If "[" & objGrid.Columns(i).HeaderText & "]" = strFieldName Then
                iColIndex = i
                Exit For
            End If

        Next i

        ' (3) Return the column index.
        '-----------------------------
        IsFieldPresentInGrid = iColIndex

    End Function
    ' #################### END Function IsFieldPresentInGrid ###################

    ' ####################### Function IsItemPresentInList ####################
    Public Function IsItemPresentInList(ByRef SourceControl As Object,
      ByVal strItem As String,
      Optional ByRef varIndex As Object = Nothing) As Boolean
        ' Enhancement DataMisuds 9.0

        Dim intCount As Short

        ' 1. Initialize the return value to True i.e. item is present
        '    in list.
        IsItemPresentInList = True

        ' 2. Loop through the control and look for strItem. If strItem
        '    is present in the list then simply exit the function by
        '    returning True.
        For intCount = 0 To (SourceControl.Items.Count() - 1)
            ' UCase on both sides makes the match case-insensitive.
            If UCase(SourceControl.Items(intCount).ToString) =
              UCase(strItem) Then
                ' -------------------------------------------------------
                ' If the index has been passed then Set it to the index
                '    of the found item.
                ' -------------------------------------------------------
                If IsNothing(varIndex) Then
                Else
                    ' The index is written back only when the caller passed a non-Nothing
                    ' varIndex. When the argument is omitted it stays Nothing and only the Boolean
                    ' is returned.
                    varIndex = intCount
                End If
                ' -------------------------------------------------------

                Exit Function
            End If
        Next intCount

        ' 3. If we have exited the loop without simply returning from
        '    the function then it means that strItem is not present in 
        '    the list. So let us now set the return value to False.
        IsItemPresentInList = False

    End Function
    ' ############################################################################
#End Region

    ''' <summary>
    ''' Returns True only for the three listed resource names. A blank or whitespace name skips
    ''' every assignment and returns False.
    ''' </summary>
    Public Function IsDomainResourceName(strResourceName As String) As Boolean
        If ISEmpty(Trim(strResourceName)) = False Then
            If strResourceName = "Domains" Or
              strResourceName = "Registrys" Or
              strResourceName = "EnvironmentInfos" Then
                IsDomainResourceName = True
            Else
                IsDomainResourceName = False
            End If
        End If
    End Function

#Region "NOte : These routine(s) are not called from any where in CSS application"
    ' ######################## Function GetComputerDomainName #####################
    Public Function GetComputerDomainName(ByVal strComputerName As String,
      Optional ByVal strUserName As String = "", Optional ByVal strPassword As String = "",
      Optional ByVal blnShowConnectAsDlg As Boolean = False,
      Optional ByVal lngHandletoWindow As Integer = 0,
      Optional ByRef strNetbiosDomainName As String = "", Optional ByRef strNetbiosComputerName As String = "",
      Optional ByRef varErrorInfo As Object = Nothing) As Boolean

        ' Enhancement DataMiSudS 14
        On Error GoTo ErrorHandler

        ' Resolves the NetBIOS computer and domain names through a COM helper and hands them back
        ' through the ByRef arguments. Failures are reported in varErrorInfo and the log.
        Dim lngReturnValue As Integer
        Dim objARKInfo As Object
        Dim strManualDescription As String = ""

        objARKInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
        ' The helper writes its own errors to the suite's log file in the current path.
        objARKInfo.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)

        objARKInfo.WindowHWND = lngHandletoWindow

        lngReturnValue = objARKInfo.GetNETBIOSName(strComputerName,
          strUserName, strPassword, blnShowConnectAsDlg,
          strNetbiosComputerName, strNetbiosDomainName,
          strManualDescription)

        ' Any nonzero return from GetNETBIOSName is treated as a failure, and -1 gets its own
        ' description.
        If lngReturnValue Then

            If lngReturnValue = -1 Then
                strManualDescription = "An exception occurred."
            End If
            ' varErrorInfo becomes a two-element array holding the code at index 0 and the
            ' description at index 1; the error handler builds the same shape.
            ReDim varErrorInfo(1)
            varErrorInfo(0) = lngReturnValue

            ' Falls back to a generic description when the helper returned no text.
            If ISEmpty(strManualDescription) = True Then
                strManualDescription = "An unknown error occurred."
            End If

            varErrorInfo(1) = strManualDescription

            GetComputerDomainName = False
            WriteToLog(lngReturnValue,
              strManualDescription, "NTFSSecurityManagementSuite-Common-mGlob",
              "GetComputerDomainName")
        Else
            GetComputerDomainName = True
        End If

ExitProcedure:
        ' The helper object is released on the success path and on the error path alike.
        objARKInfo = Nothing
        Exit Function

ErrorHandler:
        ' Raised errors are reported in the same code-and-description form as helper failures.
        lngReturnValue = Err.Number
        strManualDescription = Err.Description

        ReDim varErrorInfo(1)
        varErrorInfo(0) = lngReturnValue

        varErrorInfo(1) = strManualDescription

        GetComputerDomainName = False
        WriteToLog(lngReturnValue, strManualDescription,
          "NTFSSecurityManagementSuite-Common-mGlob", "GetComputerDomainName")
        Resume ExitProcedure
    End Function
    ' ####################### END Function GetComputerDomainName ##################
#End Region


    ''' <summary>
    ''' Compares strDomainName against each list entry without regard to case. It returns True when
    ''' any entry matches and False for a blank name or a Nothing list.
    ''' </summary>
    Public Function LookupEvaluationDomainList(strDomainName As String, ByRef varEvalDomainList As Object) As Boolean
        ' Enhancement DataMuSe 9.0
        On Error GoTo ErrorHandler

        Dim i As Short

        LookupEvaluationDomainList = False

        If ISEmpty(Trim(strDomainName)) = False Then
            ' .............................................
            ' Make sure the list has been initialized to
            ' some values.
            ' .............................................
            If IsNothing(varEvalDomainList) = False Then
                ' Enhancement DataMuSe 7
                For i = 0 To UBound(varEvalDomainList)
                    ' .................................
                    ' Convert both the strings to lower
                    ' case and then compare.
                    ' .................................
                    If LCase(strDomainName) = LCase(varEvalDomainList(i)) Then
                        ' Set the flag to True from False. This
                        ' indicates that a match was found
                        ' successfully.
                        LookupEvaluationDomainList = True
                    End If
                Next i
            End If
        End If

        Exit Function

ErrorHandler:
        WriteToLog(Err.Number, Err.Description,
          "NTFSSecurityManagementSuite-Common-mGlob", "LookupEvaluationDomainList")
        ' An error, such as UBound on a value that is not an array, is logged, and the function
        ' returns whatever result it had reached so far.
        Resume ExitProcedure
ExitProcedure:
    End Function

    ''' <summary>
    ''' Appends strDomainName to the list, creating the list when it is Nothing, and then publishes
    ''' the new size through SetAppEvalDomainCount. Duplicate names are appended again.
    ''' </summary>
    Public Function UpdateAppEvalDomainList(
      ByRef varAppEvaluationDomainList As Object,
      strDomainName As String) As Boolean
        Dim iIndex As Short

        If ISEmpty(Trim(strDomainName)) = False Then


            If IsNothing(varAppEvaluationDomainList) = True Then
                ' ..........................................
                ' Since the array is not initialized,
                ' initialize it to one dummy entry
                ' in this case. OK?
                ' ..........................................
                iIndex = 0
                ReDim varAppEvaluationDomainList(iIndex)
                varAppEvaluationDomainList(iIndex) =
                  strDomainName
            Else
                ' For a three-item list, UBound is 2; ReDim Preserve grows it to index 3, the new
                ' name goes there, and the count passed on becomes 4.
                iIndex = UBound(varAppEvaluationDomainList)
                ReDim Preserve varAppEvaluationDomainList(iIndex + 1)
                varAppEvaluationDomainList(iIndex + 1) =
                  strDomainName
            End If
            ' .................................................
            ' Update the application evaluation domain count to
            ' the size of the list.
            ' .................................................
            If IsNothing(varAppEvaluationDomainList) = False Then
                ' The count is the upper bound plus one, because the array is zero-based.
                SetAppEvalDomainCount((UBound(varAppEvaluationDomainList) + 1))
            End If
        End If

    End Function

    ''' <summary>
    ''' Only a positive count updates the shared global. Zero or a negative value leaves it
    ''' unchanged and returns False.
    ''' </summary>
    Public Function SetAppEvalDomainCount(iDomainCount As Short) As Boolean
        If iDomainCount > 0 Then
            ' ............................................
            ' Update the global var with the new value.
            ' ............................................
            giAppEvaluationDomainCount = iDomainCount
            SetAppEvalDomainCount = True
        Else
            ' Enhancement DataMuSe 7: Handle invalid inputs here
            SetAppEvalDomainCount = False
        End If
    End Function
    Public Function SaveEvaluationDomainName(strFlatDomainName As String) As Boolean
        '******************************************************************************
        'Function Name         : SaveEvaluationDomainName
        'Arguments             : strFlatDomainName - (ByVal String)
        'Return-Type           : Boolean
        'Purpose               : Saves the given domain in the database as the
        '                        current evaluation domain.
        '******************************************************************************

        On Error GoTo ErrorHandler
        Dim lobj_Connection As Object = Nothing
        Dim lobj_Records As Object = Nothing
        ' #######################################################################

        Dim lbln_NoError As Boolean = False
        Dim lblnRecordSetOpen As Boolean = False
        ' 1. Initialize the return type to False.
        '----------------------------------------
        SaveEvaluationDomainName = False
        ' A blank or whitespace-only name returns False without touching the database.
        If ISEmpty(Trim(strFlatDomainName)) = False Then
            lobj_Connection = CreateObject("ADODB.Connection")

            ' 2. Open a connection to the Access database.
            '---------------------------------------------
            lbln_NoError = OpenConnection(lobj_Connection, CurrentPath("NTFSSAevn.dat", True))
            If lbln_NoError = True Then
                lobj_Records = CreateObject("ADODB.Recordset")

                ' 3. Open the tblEvalInfo table and add a record that
                '    contains the given domain name.
                '--------------------------------------------------------
                lblnRecordSetOpen = OpenRecordSet(lobj_Records, "SELECT * FROM [tblEvalInfo] WHERE 1=2", lobj_Connection,
                     CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
                If lblnRecordSetOpen = True Then
                    ' #####################################################################
                    ' The record set, lobj_Records, should be open therefore
                    ' go ahead with the persistence.
                    ' #####################################################################
                    lobj_Records.AddNew()
                    lobj_Records("Domain Name") = strFlatDomainName
                    ' Update writes the new row to the table. An error here goes to the handler,
                    ' and the function returns False.
                    lobj_Records.Update()

                    ' 4. Set the return value to a value indicating success.
                    '-------------------------------------------------------
                    SaveEvaluationDomainName = True

                End If
            End If
        End If


' Reached after success and, through Resume ExitProcedure, after errors. The objects are released
' only when the backend is MS Access; CloseRecordset and CloseConnection both accept Nothing, so
' an early exit is handled.
ExitProcedure:
        ' ###############################################################
        ' Cleanup code. Always close the database connection and recor-
        ' dsets and set all the object vars to nothing.
        ' ###############################################################
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(lobj_Records)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseConnection(lobj_Connection)
        End If

        Exit Function

ErrorHandler:
        ' The handler logs the error and then falls through to the cleanup block.
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Common-mGlob", "SaveEvaluationDomainName")


        ' --------------------------------------------------------
        ' Assign a return vaue indicating that error occured.
        ' --------------------------------------------------------
        SaveEvaluationDomainName = False

        Resume ExitProcedure
    End Function

End Module
