' Two private functions export the rows of grid grd1 on GFrm to a file whose path is built from
' Gstr_ExportPath, GStr_FileName and Gstr_ExportFormat. One inserts the rows into an existing
' table of a database opened through ADO. The other appends an HTML table to a file. Both read the
' shared globals GStr_Resource, GStr_Tab, GStr_Domain and GStr_Host to choose labels, treat grid
' row 0 as headers, skip column 0, and export only the first ten data rows unless their Boolean
' argument is True. Errors are checked inline under On Error Resume Next, and the return value is
' True only when the function runs to its end.
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class DataHandler

#Region "Export As Access file"

   ''' <summary>
   ''' Opens the database, picks the target table from the current resource and tab, then adds one
   ''' record per grid row; a row with any failing cell is discarded and logged instead of stopping
   ''' the export.
   ''' </summary>
   Private Function ExportAsADO(ByVal chbStartupEntry As Boolean) As Boolean


      '******************************************************************************************************************************
      'Purpose                    :Insert 'Resources' into a third party application file.
      '
      'Parameters                 :-
      '
      'Output                     :-
      '******************************************************************************************************************************
        On Error Resume Next

      Dim rs As Object, cnn As Object
      Dim i As Integer
      Dim str_cnt1 As Integer
      Dim str_cnt As Short
      Dim bCancelUpdate As Boolean

      Dim str_fldvalue As String
      Dim str_fileName As String
      Dim str_FinalFileName As String
      Dim str_ExportType As String
        Dim str_ColumnName As String

      str_fldvalue = ""
      str_fileName = ""
        str_ColumnName = ""

      ExportAsADO = False

      ' For example, export path C:\Out, file name Audit and format mdb give C:\Out\Audit.mdb.
      str_FinalFileName = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat   'gstr_ExportFormat is Mdb

      cnn = CreateObject("ADODB.Connection")
      rs = CreateObject("ADODB.Recordset")

      ' Cleared so the check after Open reflects only the connection attempt.
      Err.Clear()

      cnn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & str_FinalFileName)
      If Err.Number Then
            MsgBox(Err.Description)
         Exit Function
      End If
      ' The table name is "tbl" plus the export type; for SystemInfos with tab "Host-PC1", the
      ' text after the first "-" gives table "tblSystem Info-PC1".
      str_fileName = "tbl"

      If GStr_Resource = "Registrys" Then
         str_ExportType = "Registry" & "-"

         ' Len acts as a Boolean here: a non-empty domain is used in preference to the host.
         If Len(GStr_Domain) Then
            str_ExportType = str_ExportType & GStr_Domain
         Else
            str_ExportType = str_ExportType & GStr_Host
         End If

      ElseIf GStr_Resource = "SystemInfos" Then
         str_ExportType = "System Info" & "-" & Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)

      ElseIf GStr_Resource = "NetworkConfigurations" Then
         str_ExportType = "Network Configuration" & "-" & Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)

      Else
         str_ExportType = GStr_Tab
      End If

      ' For Reports, the tab text before " (" is used; "Shares (12)" has "(" at position 8, so Mid
      ' takes 6 characters, "Shares", and the -2 drops the space.
      If GStr_Resource = "Reports" Then
         If InStr(GStr_Tab, "(") Then
            str_ExportType = Mid(GStr_Tab, 1, InStr(GStr_Tab, "(") - 2)
         End If
      End If

      rs.Open("Select * from [" & str_fileName & str_ExportType & "]", cnn, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockOptimistic)
      If Err.Number Then
            MsgBox(Err.Description)
         cnn.Close
         Exit Function
      End If

      ' Tables for resources other than Reports and Registrys carry an extra "Domain Name" or
      ' "Host Name" column, filled with the same value on every record.
      If (GStr_Resource <> "Reports") And (GStr_Resource <> "Registrys") Then
            str_ColumnName = IIf(Len(GStr_Domain), "Domain Name", "Host Name")
            str_fldvalue = IIf(Len(GStr_Domain), GStr_Domain, GStr_Host)
      End If

            ' Row 0 is the header, so the count is Rows - 1; with the flag False, a 25-row grid
            ' exports 10 rows and a 6-row grid exports 5.
            str_cnt1 = IIf(chbStartupEntry, GFrm.grd1.Rows - 1, IIf(GFrm.grd1.Rows - 1 < 10, GFrm.grd1.Rows - 1, 10))

      For i = 1 To str_cnt1
         bCancelUpdate = False
         rs.AddNew()
         For str_cnt = 1 To GFrm.grd1.Cols - 1


            If (GStr_Resource <> "Reports") And (GStr_Resource <> "Registrys") Then
                        rs(str_ColumnName) = str_fldvalue
            End If

            ' The field is looked up by the header text in row 0, so each header must match a
            ' column name in the target table exactly.
            rs(GFrm.grd1.Get_TextMatrix(0, str_cnt)) = GFrm.grd1.Get_TextMatrix(i, str_cnt)

            ' Any error on a cell, such as an unknown field, marks the whole row for cancellation;
            ' the remaining cells are still tried.
            If Err.Number Then

                    mGlob.WriteToLog(Err.Number, Err.Description, "DataHandler", GStr_Tab & "- ExportAsMDB")
               bCancelUpdate = True
               Err.Clear()
            End If
         Next

         ' A failed Update is logged and the pending record is cancelled, so the next AddNew
         ' starts clean.
         If Not bCancelUpdate Then
            rs.Update
            If Err.Number Then
                    mGlob.WriteToLog(Err.Number, Err.Description, "DataHandler", GStr_Tab & "- ExportAsMDB")
               rs.CancelUpdate
               Err.Clear()
            End If
         Else
            rs.CancelUpdate
         End If
      Next

      rs.Close
      cnn.Close
      rs = Nothing
      cnn = Nothing
      ' True is returned even if some rows were skipped; those appear only in the log.
      ExportAsADO = True

   End Function

    ''' <summary>
    ''' Appends a bold domain or host line (not for Reports), then either a red no-data notice or a
    ''' table with a header row and escaped cells. Append mode lets repeated calls add sections to
    ''' the same file.
    ''' </summary>
    Private Function ExportAsHTML(ByVal chbstartentry As Boolean) As Boolean
        '******************************************************************************************************************************
        'Purpose                    :Insert 'Resources' into a third party application file.
        '
        'Parameters                 :-
        '
        'Output                     : based on input for chbstartentry perform function
        '******************************************************************************************************************************
        On Error Resume Next

        Dim j As Integer, str_cnt As Short
        Dim str_cnt1 As Integer
        Dim bExport As Boolean
        Dim intFileNum As Short
        Dim strPrintValue As String
        Dim str_FinalFileName As String

        Dim Arr_Header(GFrm.grd1.Cols - 1) As Short

        bExport = False
        ' FreeFile supplies an unused file number; the file is released by FileClose at the end.
        intFileNum = FreeFile()

        'gstr_ExportFormat is HTML
        str_FinalFileName = Gstr_ExportPath & "\" & GStr_FileName & "." & Gstr_ExportFormat


        Err.Clear()
        FileOpen(intFileNum, str_FinalFileName, OpenMode.Append)
        If Err.Number Then
            Exit Function
        End If

        If GStr_Resource <> "Reports" Then
            PrintLine(intFileNum, "       <b>" & IIf(Len(GStr_Domain), GStr_Domain, GStr_Host) & "</b><br>")
        End If

        ' A single row means only the header exists, so there is no data to print.
        If GFrm.grd1.Rows = 1 Then

            PrintLine(intFileNum, "     <Font Color='Red'>Report collection was either canceled/no data is available</Font><br><br>")
        Else
            'print the table
            PrintLine(intFileNum, "       <Table border=1 cellspacing=1 Style='Margin-Top:5;Border-Collapse:Collapse'>")
            PrintLine(intFileNum, "       <Tr>")
            'print header
            For str_cnt = 1 To GFrm.grd1.Cols - 1
                PrintLine(intFileNum, "       <Td align=center style='background-color:#d4d0c8;border-style:outset;'>" & GFrm.grd1.Get_TextMatrix(0, str_cnt) & "</Td>")
            Next
            PrintLine(intFileNum, "       </Tr>")

            'print cell data
            str_cnt1 = IIf(chbstartentry, GFrm.grd1.Rows - 1, IIf(GFrm.grd1.Rows - 1 < 10, GFrm.grd1.Rows - 1, 10))

            For j = 1 To str_cnt1
                PrintLine(intFileNum, "       <Tr>")

                For str_cnt = 1 To GFrm.grd1.Cols - 1
                    ' Angle brackets are escaped so cell text is not read as tags. Empty cells get
                    ' &nbsp; so the cell still shows.
                    strPrintValue = Replace(Replace(GFrm.grd1.Get_TextMatrix(j, str_cnt), "<", "&lt;"), ">", "&gt;")
                    If strPrintValue = "" Then strPrintValue = "&nbsp;"
                    PrintLine(intFileNum, "       <Td style='background-color:White;'>" & strPrintValue & "</Td>")
                Next
                PrintLine(intFileNum, "       </Tr>")
            Next
            PrintLine(intFileNum, "       </Table>")
            PrintLine(intFileNum, "<br>")
        End If

        FileClose(intFileNum)
        bExport = True
        ExportAsHTML = bExport

    End Function


#End Region
End Class
