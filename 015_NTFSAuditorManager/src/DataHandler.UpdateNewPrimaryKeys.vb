' Rebuilds the archive database's primary-key list, one row per report naming which columns
' identify a record in that report. UpdateNewPrimaryKeys first calls mGlob.Zap on
' tblPrimaryKeyList in the archive file. It then opens its own ADO connection to the same file and
' inserts a fixed seed list, but only when a probe query finds the table empty. The connection and
' recordset are shared across the Try, Catch and Finally blocks so that every exit path can
' release them.
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class DataHandler
    ''' <summary>
    ''' Reseeds tblPrimaryKeyList from the literals below. Order matters: the Zap call runs before
    ''' the connection is opened, and the emptiness probe runs before any insert. If the table still
    ''' holds any row after the Zap call, the method inserts nothing, so running it twice does not
    ''' duplicate rows. It returns nothing and reports failure only through the log.
    ''' </summary>
    Public Sub UpdateNewPrimaryKeys()
        ' Both objects are declared As Object and created with CreateObject, so every call on them
        ' is late-bound and typos in member names only fail at run time. They start as Nothing so
        ' the Catch and Finally blocks can tell whether creation got that far.
        Dim MyConnection As Object = Nothing
        Dim Rs As Object = Nothing

        Try
            ' This runs before the connection below is opened and uses the same path,
            ' mGlob.CurrentPath("Archive.src", True). The inserts that follow depend on the table
            ' reading as empty afterwards.
            mGlob.Zap("tblPrimaryKeyList", mGlob.CurrentPath("Archive.src", True), "")

            ' The ADO objects are created by ProgID. If ADO is not registered on the machine,
            ' CreateObject throws and control goes straight to the Catch block with both
            ' references possibly still Nothing.
            MyConnection = CreateObject("ADODB.Connection")
            Rs = CreateObject("ADODB.Recordset")

            ' If the archive cannot be opened, nothing is inserted and no recordset is opened.
            ' Execution still reaches CloseConnection below.
            If mGlob.OpenConnection(MyConnection, mGlob.CurrentPath("Archive.src", True)) Then

                ' The recordset only serves as an emptiness test. A freshly opened recordset has
                ' both EOF and BOF true only when it returned no rows, so one existing row skips
                ' the whole seed. AndAlso keeps Rs.EOF from being read when OpenRecordSet returned
                ' False. The forward-only, server-side cursor is enough because no row is ever
                ' read.
                If mGlob.OpenRecordSet(Rs, "Select * from tblPrimaryKeyList", MyConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseServer) AndAlso (Rs.EOF And Rs.bof) Then
                    ' Each insert supplies twelve positional values with no column list, so it
                    ' depends on the table's column order. Values are the report name, a category,
                    ' then ten key-column name slots padded with empty strings. For example,
                    ' 'Domains-Summary' with 'Standard' uses one slot ('Host Name') and leaves
                    ' nine empty. adExecuteNoRecords tells ADO the command returns no rows, and
                    ' the skipped middle argument means the affected-row count is not collected.
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Domains-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Domains-Trust','Standard','Domain Names','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Domains-Shares','Standard','Host Name','Share Name','Path','User Name','Security','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Domains-Applications','Standard','Host Name','Application Name','Version','Path','Installed Date','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Network Configuration-IP Configuration','Standard','Host Name','Network Adapter Name','IP Address','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Network Configuration-Login Profiles','Standard','Host Name','Account Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Network Configuration-Network Adapters','Standard','Host Name','Adapter Name','Adapter ID','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Network Configuration-Network Protocols','Standard','Host Name','Protocol Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Operating System & Hot Fixes-Hot Fixes','Standard','Host Name','Hot Fix','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Operating System & Hot Fixes-Operating System Configuration','Standard','Host Name','Operating System','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Printer Info-Printers','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Hardware Info-BIOS Info','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Hardware Info-Disk Drives','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Hardware Info-Physical Memory','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Hardware Info-Processors','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Hardware Info-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Display Configuration-Monitor Info','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Display Configuration-Video Adapter Info','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Internet Explorer Configuration-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Current Status-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Environment Info-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
                    ' From here the category value switches from 'Standard' to 'Server'. The 21
                    ' rows above are 'Standard' and the 25 rows from here through the Events rows
                    ' are 'Server'. Here the first key slot is the item's own name rather than
                    ' 'Host Name'.
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Users and Groups-General','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Users and Groups-Group-Members','Server','Group Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Users and Groups-Privileges','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Users and Groups-Status','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Users and Groups-User-Groups','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Shares','Server','Share Name','Path','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Current Sessions','Server','Client','User','','','','','','','','')", , adExecuteNoRecords)
                    ' The last two filled slots in this row are the literal letters c and d,
                    ' stored as they stand like any other key-column name.
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Disks','Server','Drive','Capacity(MB)','c','d','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Open Files','Server','Share Name','Folder/File Path','Folder/File Name','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Others','Server','Resource Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Printers','Server','Printer Name','Share Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Replication','Server','Path','Extent','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Scheduled Tasks','Server','Task Name','','','','','','','','','')", , adExecuteNoRecords)
                    ' All six Policies rows store the literal letters a, b, c and d as their four
                    ' key-column names, exactly as written.
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Policies-Account Lockout','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Policies-Audit','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Policies-IP Security','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Policies-Password','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Policies-Security Options','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Policies-User Rights Assignment','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Services-Control','Server','Display Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Services-Dependency','Server','Display Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Services-General','Server','Display Name','','','','','','','','','')", , adExecuteNoRecords)
                    ' The third key name in the three Events rows begins with a space (' Computer
                    ' Name'). It is stored with that space, so any exact text comparison against
                    ' it must include it.
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Events-Application','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Events-Security','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Events-System','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , adExecuteNoRecords)
                    ' The last 32 rows use the category 'Built-in' and are keyed by full report
                    ' titles rather than Section-Page names. No transaction is opened around these
                    ' inserts, so a failure on any one of them leaves the rows already inserted in
                    ' place.
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User Name','Security','Inherited','Apply To','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of permissions for folders','Built-in','Folder Path','Sub-Folders','Owner','User Name','Security','','','','','')", , adExecuteNoRecords)
                    ' This row and the two file-permission rows after it fill eight key slots, the
                    ' most used by any row here. Every row leaves at least the last two of the ten
                    ' slots empty.
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of all permissions for folders (Inherited & Explicit)','Built-in','Folder Path','Sub-Folders','Owner','User Name','Security','Inherited','Apply To','Type(Inherited & Explicit)','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User Name','Security','Inherited','Apply To','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of permissions for files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User Name','Security','Inherited','Apply To','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','')", , adExecuteNoRecords)
                    MyConnection.execute("Insert into tblPrimaryKeyList values ('List of effective permissions for specific users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("Insert into tblPrimaryKeyList values ('List of effective permissions for specific users and groups on files','Built-in','Folder/File Path','Folder/File Name','Folder/File Type','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of trusted and trusting domains','Built-in','Domain Name','','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of machines with their OS and service pack','Built-in','Server Name','Domain Name','','','','','','','','')", , adExecuteNoRecords)
                    ' 'Domain ' is stored with a trailing space, unlike the 'Domain' used in the
                    ' next rows.
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of Domain Controllers','Built-in','Domain ','DC Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of Windows Servers','Built-in','Server Name','Domain Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of Application Servers (IIS, Exchange Server, SQL Server etc.)','Built-in','Domain','Server Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of machines that run TCPIP services (FTP, telnet etc.)','Built-in','Domain','Server Name','c','d','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of machines that have auditing enabled (or disabled)','Built-in','Domain','Server Name','c','d','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of Users and Groups','Built-in','Domain/Server','Account Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of User accounts','Built-in','Domain/Server','User Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of Local and Global groups','Built-in','Domain/Server','Account Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of disabled user accounts','Built-in','Domain/Server','User Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of locked-out user accounts','Built-in','Domain/Server','User Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Password settings of all user accounts (Password never expires etc.','Built-in','Domain/Server','User Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Members of Local Administrators group','Built-in','Domain/Server','Member Name','Group Name','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Log on rights assigned for all accounts (Log on locally etc.)','Built-in','Domain/Server','Account Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('Privileges assigned for all accounts','Built-in','Domain/Server','Account Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of currently logged on users','Built-in','Domain/Server','User Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of Shares','Built-in','Domain/Server','Share Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of Shares with permissions','Built-in','Domain/Server','Share Name','Path','User Name','Security','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of printers','Built-in','Domain/Server','Printer Name','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of machines with their logical drives and their size','Built-in','Domain/Server','Drive','','','','','','','','')", , adExecuteNoRecords)
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of scheduled tasks','Built-in','Domain/Server','Task Name','','','','','','','','')", , adExecuteNoRecords)
                    ' This is the final seed row. If a row is added, it must still supply exactly
                    ' twelve values, or the positional insert fails and the remaining work is
                    ' abandoned in the Catch block.
                    MyConnection.execute("insert into tblPrimaryKeyList values ('List of applications installed in a machine','Built-in','Domain/Server','Application Name','Version','Path','Installed Date','','','','','')", , adExecuteNoRecords)
                End If

                ' This runs whether or not the seed was inserted, but only inside the
                ' opened-connection branch. When OpenConnection failed, the recordset object was
                ' never opened and is only released in Finally.
                mGlob.CloseRecordset(Rs, True)
            End If

            ' This is reached on both branches of the OpenConnection test, so the helper is called
            ' even for a connection that never opened.
            mGlob.CloseConnection(MyConnection)
        Catch ex As Exception
            ' Errors are logged, not rethrown, so callers cannot tell a failed reseed from a
            ' successful one. The Err object carries the number and description of the exception
            ' that reached this handler.
            mGlob.WriteToLog(Err.Number, Err.Description, "DataHandler", "UpdateNewPrimaryKeys")
            ' Close whatever is still open, so the archive connection is not left behind.
            Try
                ' A State of zero is ADO's closed state, so only an open recordset is closed. Each
                ' close sits in its own empty Catch so that a failure here cannot stop the
                ' connection close that follows, nor raise a second exception out of the handler.
                If Rs IsNot Nothing AndAlso Rs.State <> 0 Then Rs.Close()
            Catch
            End Try
            Try
                ' The connection is closed after the recordset, matching the normal path. The null
                ' check covers a failure at CreateObject, before any connection object existed.
                If MyConnection IsNot Nothing AndAlso MyConnection.State <> 0 Then MyConnection.Close()
            Catch
            End Try
        Finally
            ' Finally runs on both the normal and the error path. It only drops the late-bound
            ' references; closing has already been handled by the helpers above or by the Catch
            ' block.
            If MyConnection IsNot Nothing Then
                MyConnection = Nothing
            End If

            If Rs IsNot Nothing Then
                Rs = Nothing
            End If
        End Try
    End Sub
End Class
