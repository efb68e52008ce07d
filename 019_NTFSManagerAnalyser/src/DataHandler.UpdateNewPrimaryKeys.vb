' Rebuilds the tblPrimaryKeyList table in the Archive.src database with a fixed set of rows that
' list, for each report or report section, the column names treated as its key.
' UpdateNewPrimaryKeys first calls mGlob.Zap on that table. It then opens a late-bound ADODB
' connection and a recordset over the table, and inserts the rows only when the recordset shows
' the table holds no rows. Each row holds twelve text values: the report name, a group label of
' 'Standard', 'Server' or 'Built-in', and ten key-column slots padded with empty strings. The
' connection and recordset are closed through mGlob helpers on the normal path and again in the
' error handler, and the Finally block only drops the references.
Imports System.Data.OleDb
Imports NTFSSecurityManagementSuiteCommon


Partial Public Class DataHandler

    ''' <summary>
    ''' Takes no arguments and returns nothing. Any exception is logged through mGlob.WriteToLog
    ''' rather than raised, so a caller cannot tell from the call alone whether the rows were
    ''' written.
    ''' </summary>
    Public Sub UpdateNewPrimaryKeys()
        ' Declared without a type, so both are Object and every ADO member call below is late
        ' bound. They sit outside the Try so that the Catch and Finally blocks can reach them.
        Dim objConn, objRst
        ' Passed as the Options argument of each Execute so ADO runs the statement without
        ' building a result set; the RecordsAffected argument in between is left out.
        Const adExecuteNoRecords As Short = 128
        Try
            ' Runs before any connection is opened here, against the same table and database file
            ' that the inserts target. The inserts below depend on the table being empty
            ' afterwards: if rows remain, the emptiness check skips every insert.
            Call mGlob.Zap("tblPrimaryKeyList", mGlob.CurrentPath("Archive.src", True), "")

            ' CreateObject needs the ADODB COM classes registered on the machine; if creation
            ' fails, the exception goes straight to the Catch block.
            objConn = CreateObject("ADODB.Connection")
            objRst = CreateObject("ADODB.Recordset")
            ' When the connection cannot be opened, control goes to the Else branch, which only
            ' closes the connection because no recordset was opened.
            If mGlob.OpenConnection(objConn, mGlob.CurrentPath("Archive.src", True)) Then
                ' A recordset that is at both EOF and BOF right after opening has no rows, so the
                ' inserts run only on an empty table. AndAlso keeps EOF and BOF from being read
                ' when OpenRecordSet returns False. The recordset serves only this check; rows are
                ' added through the connection.
                If mGlob.OpenRecordSet(objRst, "Select * from tblPrimaryKeyList", objConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseServer) AndAlso ((objRst.EOF) And (objRst.bof)) Then
                    ' Each insert gives its values with no column list, so they fill the table's
                    ' columns in their defined order, and every statement must supply exactly as
                    ' many values as the table has columns or it fails and control jumps to the
                    ' Catch. No transaction wraps the inserts, so rows written before a failing
                    ' statement stay in the table.
                    objConn.execute("insert into tblPrimaryKeyList values ('Domains-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Domains-Trust','Standard','Domain Names','','','','','','','','','')", , adExecuteNoRecords)
                    ' Example: this row gives the name 'Domains-Shares', the group 'Standard',
                    ' five key columns from 'Host Name' to 'Security', then five empty strings,
                    ' making 1 + 1 + 5 + 5 = 12 values.
                    objConn.execute("insert into tblPrimaryKeyList values ('Domains-Shares','Standard','Host Name','Share Name','Path','User Name','Security','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Domains-Applications','Standard','Host Name','Application Name','Version','Path','Installed Date','','','','','')", , adExecuteNoRecords)


                    ' Network rows keep 'Host Name' as the first key and add the adapter, account
                    ' or protocol column that tells apart rows for the same host.
                    objConn.execute("insert into tblPrimaryKeyList values ('Network Configuration-IP Configuration','Standard','Host Name','Network Adapter Name','IP Address','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Network Configuration-Login Profiles','Standard','Host Name','Account Name','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Network Configuration-Network Adapters','Standard','Host Name','Adapter Name','Adapter ID','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Network Configuration-Network Protocols','Standard','Host Name','Protocol Name','','','','','','','','')", , adExecuteNoRecords)

                    ' Hot fix and operating system rows pair 'Host Name' with one further key
                    ' column.
                    objConn.execute("insert into tblPrimaryKeyList values ('Operating System & Hot Fixes-Hot Fixes','Standard','Host Name','Hot Fix','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Operating System & Hot Fixes-Operating System Configuration','Standard','Host Name','Operating System','','','','','','','','')", , adExecuteNoRecords)

                    ' From here through the environment row, each entry lists 'Host Name' as its
                    ' only key, leaving nine empty slots.
                    objConn.execute("insert into tblPrimaryKeyList values ('Printer Info-Printers','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)

                    objConn.execute("insert into tblPrimaryKeyList values ('Hardware Info-BIOS Info','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Disk Drives','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Physical Memory','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Processors','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)

                    objConn.execute("insert into tblPrimaryKeyList values ('Display Configuration-Monitor Info','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Display Configuration-Video Adapter Info','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)

                    objConn.execute("insert into tblPrimaryKeyList values ('Internet Explorer Configuration-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)

                    objConn.execute("insert into tblPrimaryKeyList values ('Current Status-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)

                    objConn.execute("insert into tblPrimaryKeyList values ('Environment Info-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)

                    ' The 'Server' group starts here. None of its rows key on 'Host Name'; they
                    ' begin instead with the user, group, share, drive, client or other item
                    ' column.
                    objConn.execute("insert into tblPrimaryKeyList values ('Users and Groups-General','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Users and Groups-Group-Members','Server','Group Name','','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Users and Groups-Privileges','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Users and Groups-Status','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Users and Groups-User-Groups','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)

                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Shares','Server','Share Name','Path','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Current Sessions','Server','Client','User','','','','','','','','')", , adExecuteNoRecords)
                    ' The single-letter values are stored as literal key text, in the same way as
                    ' the other names.
                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Disks','Server','Drive','Capacity(MB)','c','d','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Open Files','Server','Share Name','Folder/File Path','Folder/File Name','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Others','Server','Resource Name','','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Printers','Server','Printer Name','Share Name','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Replication','Server','Path','Extent','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Scheduled Tasks','Server','Task Name','','','','','','','','','')", , adExecuteNoRecords)

                    ' All six policy rows share the same four single-letter key values.
                    objConn.execute("insert into tblPrimaryKeyList values ('Policies-Account Lockout','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Policies-Audit','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Policies-IP Security','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Policies-Password','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Policies-Security Options','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Policies-User Rights Assignment','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)

                    ' The three service rows key on 'Display Name' alone.
                    objConn.execute("insert into tblPrimaryKeyList values ('Services-Control','Server','Display Name','','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Services-Dependency','Server','Display Name','','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Services-General','Server','Display Name','','','','','','','','','')", , adExecuteNoRecords)

                    ' The third key is stored with a leading space, as ' Computer Name'. Values
                    ' are inserted verbatim, so removing the space changes what is stored; the
                    ' same holds for the other two event rows.
                    objConn.execute("insert into tblPrimaryKeyList values ('Events-Application','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Events-Security','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Events-System','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , adExecuteNoRecords)

                    'Primary Keys for Built-in Reports

                    objConn.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User Name','Security','Inherited','Apply To','','','')", , adExecuteNoRecords)
                    ' The plain folder list keys on five columns, while the row above for specific
                    ' users and groups adds 'Inherited' and 'Apply To' to make seven.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of permissions for folders','Built-in','Folder Path','Sub-Folders','Owner','User Name','Security','','','','','')", , adExecuteNoRecords)

                    ' This row uses eight of the ten key slots, so only two empty strings pad it
                    ' to twelve values.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of all permissions for folders (Inherited & Explicit)','Built-in','Folder Path','Sub-Folders','Owner','User Name','Security','Inherited','Apply To','Type(Inherited & Explicit)','','')", , adExecuteNoRecords)

                    ' Both file rows here key on the same eight columns, starting with three
                    ' 'Folder/File' columns in place of 'Folder Path' and 'Sub-Folders'.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User Name','Security','Inherited','Apply To','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of permissions for files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User Name','Security','Inherited','Apply To','','')", , adExecuteNoRecords)

                    ' The folder row uses six keys and the file row seven, because the three
                    ' 'Folder/File' columns stand in for two folder columns.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','')", , adExecuteNoRecords)

                    ' These two rows repeat the key lists of the two rows above under names that
                    ' add 'specific'; only the report name differs.
                    objConn.execute("Insert into tblPrimaryKeyList values ('List of effective permissions for specific users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , adExecuteNoRecords)
                    objConn.execute("Insert into tblPrimaryKeyList values ('List of effective permissions for specific users and groups on files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','')", , adExecuteNoRecords)

                    ' From here on most built-in reports use one or two keys, padded with empty
                    ' strings to the full twelve values.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of trusted and trusting domains','Built-in','Domain Name','','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of machines with their OS and service pack','Built-in','Server Name','Domain Name','','','','','','','','')", , adExecuteNoRecords)
                    ' The first key is stored with a trailing space, as 'Domain ', unlike the
                    ' 'Domain' used in later rows.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of Domain Controllers','Built-in','Domain ','DC Name','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of Windows Servers','Built-in','Server Name','Domain Name','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of Application Servers (IIS, Exchange Server, SQL Server etc.)','Built-in','Domain','Server Name','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of machines that run TCPIP services (FTP, telnet etc.)','Built-in','Domain','Server Name','c','d','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of machines that have auditing enabled (or disabled)','Built-in','Domain','Server Name','c','d','','','','','','')", , adExecuteNoRecords)
                    ' Account and user reports from here start with 'Domain/Server', followed by
                    ' the account, user, member, share, printer, drive, task or application
                    ' column.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of Users and Groups','Built-in','Domain/Server','Account Name','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of User accounts','Built-in','Domain/Server','User Name','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of Local and Global groups','Built-in','Domain/Server','Account Name','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of disabled user accounts','Built-in','Domain/Server','User Name','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of locked-out user accounts','Built-in','Domain/Server','User Name','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Password settings of all user accounts (Password never expires etc.','Built-in','Domain/Server','User Name','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Members of Local Administrators group','Built-in','Domain/Server','Member Name','Group Name','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Log on rights assigned for all accounts (Log on locally etc.)','Built-in','Domain/Server','Account Name','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('Privileges assigned for all accounts','Built-in','Domain/Server','Account Name','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of currently logged on users','Built-in','Domain/Server','User Name','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of Shares','Built-in','Domain/Server','Share Name','','','','','','','','')", , adExecuteNoRecords)
                    ' Same five-key pattern as 'Domains-Shares', with 'Domain/Server' in place of
                    ' 'Host Name'.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of Shares with permissions','Built-in','Domain/Server','Share Name','Path','User Name','Security','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of printers','Built-in','Domain/Server','Printer Name','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of machines with their logical drives and their size','Built-in','Domain/Server','Drive','','','','','','','','')", , adExecuteNoRecords)
                    objConn.execute("insert into tblPrimaryKeyList values ('List of scheduled tasks','Built-in','Domain/Server','Task Name','','','','','','','','')", , adExecuteNoRecords)
                    ' Mirrors 'Domains-Applications' with 'Domain/Server' as the first key. It is
                    ' the last insert, after which both objects are closed.
                    objConn.execute("insert into tblPrimaryKeyList values ('List of applications installed in a machine','Built-in','Domain/Server','Application Name','Version','Path','Installed Date','','','','','')", , adExecuteNoRecords)

                End If
                ' Reached whenever the connection opened, whether or not the recordset opened or
                ' the inserts ran. The recordset is closed before the connection it was opened on.
                Call mGlob.CloseRecordset(objRst, True)
                Call mGlob.CloseConnection(objConn)
            Else
                ' Only the connection needs closing on this path; the recordset was created but
                ' never opened.
                Call mGlob.CloseConnection(objConn)
            End If
        Catch ex As Exception
            ' In VB the Err object is filled from the caught exception, so its number and
            ' description are logged together with the class and method names.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "DataHandler", "UpdateNewPrimaryKeys")
            ' Both objects go to the close helpers here because the exception may arise before,
            ' between or after the opens, so either one may or may not be open.
            Call mGlob.CloseRecordset(objRst, True)
            Call mGlob.CloseConnection(objConn)
        Finally
            ' Only the references are dropped here. Closing is done in the Try block, or in the
            ' Catch after an exception.
            If Not objConn Is Nothing Then
                ' Assigning Nothing ends this method's hold on the late-bound ADO object; the same
                ' is done for the recordset below.
                objConn = Nothing
            End If
            If Not objRst Is Nothing Then
                objRst = Nothing
            End If
        End Try
    End Sub
End Class
