' Exports the rows of the grid on the form held in GFrm to the file
' Gstr_ExportPath\GStr_FileName.Gstr_ExportFormat. It can add records to a table in an Access
' database through ADO, or append an HTML table to a text file. Both routines treat grid row 0 as
' headers and skip column 0. They take either every data row or at most the first ten. Both run
' under On Error Resume Next and return False only when the file or table cannot be opened. The
' public fields must be set before either export is called.
#Region "Imports"

Imports System.Security.Principal
Imports System.Runtime.Remoting
Imports Microsoft.Win32.SafeHandles
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.NTFSAuditor.Analyser
Imports System.Security.AccessControl
#End Region

Partial Public Class DataHandler

#Region "Declare Global Variables"
    ''' <summary>
    ''' Tab text chooses the target table name and labels log entries.
    ''' </summary>
    Public GStr_Tab As String
    Public GStr_FileName As String
    ''' <summary>
    ''' Late-bound, so it must expose grd1 with Rows, Cols and Get_TextMatrix.
    ''' </summary>
    Public GFrm As Object
    Public Gstr_ExportFormat As String
    Public Gstr_ExportPath As String
#End Region


    Private Function ExportAsMDB(ByVal Bln_ExpAllPages As Boolean) As Boolean

        On Error Resume Next
        Dim RS As Object
        Dim ObjCon As Object
        Dim IP_CompName As String = ""
        Dim Ln As Integer
        Dim i As Short
        Dim b_error As Boolean
        Dim TableName As String = ""
        Dim NameField As String = ""

        ExportAsMDB = False

        Dim sMDBFilePath As String
        sMDBFilePath = Gstr_ExportPath + "\" + GStr_FileName + "." + Gstr_ExportFormat

        ObjCon = CreateObject("ADODB.Connection")
        RS = CreateObject("ADODB.Recordset")

        Err.Clear()
        ' The Jet provider opens an existing database, so the file must already hold the target
        ' table.
        ObjCon.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sMDBFilePath)

        If Err.Number <> 0 Then
            MsgBox(Err.Description)
            Return ExportAsMDB
        End If

        ' Registry tables take the domain, or the host if no domain is set; System Info and
        ' Network Configuration take the tab text after its first hyphen, so "Sys-SRV01" gives
        ' "System Info-SRV01".
        If GStr_Resource = "Registrys" Then
            TableName = "Registry"

            If Len(GStr_Domain) <> 0 Then
                TableName = TableName + "-" + GStr_Domain
            Else
                TableName = TableName + "-" + GStr_Host
            End If

        ElseIf GStr_Resource = "SystemInfos" Then
            TableName = "System Info" + "-" + Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
        ElseIf GStr_Resource = "NetworkConfigurations" Then
            TableName = "Network Configuration" + "-" + Mid(GStr_Tab, InStr(GStr_Tab, "-") + 1)
        Else
            TableName = GStr_Tab
        End If

        If GStr_Resource = "Reports" Then
            If InStr(GStr_Tab, "(") Then
                ' Cuts the tab text two characters before "(", dropping the space too, so "Shares
                ' (12)" becomes "Shares".
                TableName = Mid(GStr_Tab, 1, InStr(GStr_Tab, "(") - 2)
            End If

        End If



        ' Brackets let table names contain spaces and hyphens.
        RS.Open("Select * from [tbl" + TableName + "]", ObjCon, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockOptimistic)
        If Err.Number <> 0 Then
            MsgBox(Err.Description)
            ObjCon.Close()
            ObjCon = Nothing
            RS = Nothing
            Return ExportAsMDB
        End If

        ' Except for report and registry tables, each record also gets a Domain Name or Host Name
        ' field, holding the domain if set, otherwise the host.
        If GStr_Resource <> "Reports" And GStr_Resource <> "Registrys" Then
            NameField = IIf(Len(GStr_Domain) <> 0, "Domain Name", "Host Name")
            IP_CompName = IIf(Len(GStr_Domain) <> 0, GStr_Domain, GStr_Host)
        End If
        ' Rows counts the header row, so 25 rows give 10 records when not exporting all pages, and
        ' 4 rows give 3.
        Ln = IIf(Bln_ExpAllPages = True, GFrm.grd1.Rows - 1, IIf((GFrm.grd1.Rows - 1) < 10, (GFrm.grd1.Rows - 1), 10))

        Dim j As Integer

        For j = 1 To Ln
            b_error = False
            RS.AddNew()
            For i = 1 To GFrm.grd1.Cols - 1
                If GStr_Resource <> "Reports" And GStr_Resource <> "Registrys" Then
                    RS(NameField) = IP_CompName
                End If
                ' Fields are matched by grid header text, so a header with no matching column
                ' raises an error and the whole row is dropped.
                RS(GFrm.grd1.[Get_TextMatrix](0, i)) = GFrm.grd1.[Get_TextMatrix](j, i)
                If Err.Number <> 0 Then
                    WriteToLog(Err.Number, Err.Description, "DataHandler", GStr_Tab + "- ExportAsMDB")
                    b_error = True
                    Err.Clear()
                End If
            Next
            ' A row is saved only if every field was set; a failed Update is logged and cancelled,
            ' and the loop goes on.
            If b_error = False Then
                RS.Update()
                If Err.Number <> 0 Then
                    WriteToLog(Err.Number, Err.Description, "DataHandler", GStr_Tab + "- ExportAsMDB")
                    RS.CancelUpdate()
                    Err.Clear()
                End If
            Else
                RS.CancelUpdate()
            End If
        Next
        RS.Close()
        ObjCon.Close()
        ObjCon = Nothing
        RS = Nothing

        ' True is returned even when rows were skipped.
        ExportAsMDB = True

    End Function
    Private Function WriteToHTML(ByVal Bln_ExpAllPages As Boolean) As Boolean

        On Error Resume Next

        Dim Ln As Integer
        Dim lnCnt As Short
        Dim lnState As Short
        Dim i As Integer
        Dim oneField() As Short
        Dim temp As String
        Dim sMdbFilePath As String

        ReDim oneField(Me.GFrm.grd1.Cols - 1)

        WriteToHTML = False
        lnState = FreeFile()
        sMdbFilePath = Gstr_ExportPath + "\" + GStr_FileName + "." + Gstr_ExportFormat
        Err.Clear()
        ' Append mode creates the file or adds to its end, so each call adds one more section.
        FileOpen(lnState, sMdbFilePath, OpenMode.Append)

        If Err.Number <> 0 Then Return WriteToHTML
        If GStr_Resource <> "Reports" Then
            PrintLine(lnState, "       <b>" & IIf(Len(GStr_Domain) <> 0, GStr_Domain, GStr_Host) & "</b><br>")
        End If
        ' A grid with only its header row gets a red notice instead of a table.
        If Me.GFrm.grd1.Rows = 1 Then
            PrintLine(lnState, "     <Font Color='Red'>Report collection was either canceled/no data is available</Font><br><br>")
        Else
            PrintLine(lnState, "       <Table border=1 cellspacing=1 Style='Margin-Top:5;Border-Collapse:Collapse'>")
            PrintLine(lnState, "       <Tr>")
            For lnCnt = 1 To Me.GFrm.grd1.Cols - 1
                PrintLine(lnState, "       <Td align=center style='background-color:#d4d0c8;border-style:outset;'>" & Me.GFrm.grd1.[Get_TextMatrix](0, lnCnt) & "</Td>")
            Next

            PrintLine(lnState, "       </Tr>")
            ' The same ten-row limit as the database export.
            Ln = IIf(Bln_ExpAllPages = True, Me.GFrm.grd1.Rows - 1, IIf((Me.GFrm.grd1.Rows - 1) < 10, Me.GFrm.grd1.Rows - 1, 10))

            For i = 1 To Ln
                PrintLine(lnState, "       <Tr>")
                For lnCnt = 1 To Me.GFrm.grd1.Cols - 1

                    ' Angle brackets are escaped so cell text is not read as markup. An empty cell
                    ' gets &nbsp; so it still shows its border.
                    temp = Replace(Replace(Me.GFrm.grd1.[Get_TextMatrix](i, lnCnt), "<", "&lt;"), ">", "&gt;")

                    If temp = "" Then temp = "&nbsp;"
                    PrintLine(lnState, "       <Td style='background-color:White;'>" + temp & "</Td>")
                Next
                PrintLine(lnState, "       </Tr>")
            Next

            PrintLine(lnState, "       </Table>")
            PrintLine(lnState, "<br>")
        End If
        FileClose(lnState)

        WriteToHTML = True

    End Function

End Class
