' Seeds the table tblPrimaryKeyList with a fixed catalogue of rows. Each row names a report or
' section, gives it a category, and lists the column names that identify a record within it. The
' single method opens a forward-only recordset on the table only to learn whether it holds any
' rows, and it runs the inserts only when the table is empty, so repeated calls against a
' populated database change nothing. Every statement goes through the connection the caller passes
' in, which must already be open; the method neither opens nor closes it.
Imports C1.C1Excel
Imports System.ServiceProcess
Imports System.IO
Imports System.DirectoryServices
Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Activator
Imports System.Object
Imports Microsoft.Office.Interop

Partial Public Class DataHandler


    ''' <summary>
    ''' The connection is taken late-bound as Object, so Open, Execute and the recordset members are
    ''' resolved at run time, and a passed object lacking them fails only when the call is reached.
    ''' The caller keeps ownership of the connection and of its open state.
    ''' </summary>
    Private Sub RegisterPrimaryKeys(ByRef cn As Object)

        Dim rs As Object ' recordset

        ' The recordset is created by ProgID through CreateObject rather than New, matching the
        ' late-bound connection, so the ADO library must be registered on the machine for this
        ' line to succeed.
        rs = CreateObject("ADODB.Recordset")

        ' A forward-only cursor is enough because the recordset is read only for its EOF and BOF
        ' flags; no row is fetched or edited through it.
        rs.Open("Select * from tblPrimaryKeyList", cn, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockOptimistic)

        ' Both flags are true together only when the table has no rows at all, and a single
        ' existing row skips the whole block, so entries missing from a partly filled table are
        ' never added here. No transaction is opened, so if one insert throws, the rows already
        ' written stay and the next call sees a non-empty table and skips seeding.
        If rs.EOF And rs.bof Then
            ' Every insert lists twelve values and names no columns, so it relies on the table
            ' having exactly twelve columns in this order: entry name, category, then ten
            ' key-column slots. Unused slots get empty strings; this row is 1 name + 1 category +
            ' 1 key + 9 blanks = 12. Values are single-quoted SQL literals, so any added name
            ' containing an apostrophe must be written with it doubled.
            cn.execute("insert into tblPrimaryKeyList values ('Domains-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Domains-Trust','Standard','Domain Names','','','','','','','','','')", , adExecuteNoRecords)
            ' Count for a wider row: name, category, five key columns from Host Name through
            ' Security, and five blanks make twelve values.
            cn.execute("insert into tblPrimaryKeyList values ('Domains-Shares','Standard','Host Name','Share Name','Path','User Name','Security','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Domains-Applications','Standard','Host Name','Application Name','Version','Path','Installed Date','','','','','')", , adExecuteNoRecords)

            ' The 'Standard' entries use a two-part name joined by a hyphen, and all of them key
            ' first on Host Name except Domains-Trust above, which keys on Domain Names.
            cn.execute("insert into tblPrimaryKeyList values ('Network Configuration-IP Configuration','Standard','Host Name','Network Adapter Name','IP Address','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Network Configuration-Login Profiles','Standard','Host Name','Account Name','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Network Configuration-Network Adapters','Standard','Host Name','Adapter Name','Adapter ID','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Network Configuration-Network Protocols','Standard','Host Name','Protocol Name','','','','','','','','')", , adExecuteNoRecords)

            cn.execute("insert into tblPrimaryKeyList values ('Operating System & Hot Fixes-Hot Fixes','Standard','Host Name','Hot Fix','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Operating System & Hot Fixes-Operating System Configuration','Standard','Host Name','Operating System','','','','','','','','')", , adExecuteNoRecords)

            ' From here to the end of the Standard group, each entry keys on Host Name alone,
            ' leaving nine key slots blank.
            cn.execute("insert into tblPrimaryKeyList values ('Printer Info-Printers','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Hardware Info-BIOS Info','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Disk Drives','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Physical Memory','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Processors','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Hardware Info-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)

            cn.execute("insert into tblPrimaryKeyList values ('Display Configuration-Monitor Info','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Display Configuration-Video Adapter Info','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)

            cn.execute("insert into tblPrimaryKeyList values ('Internet Explorer Configuration-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Current Status-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Environment Info-Summary','Standard','Host Name','','','','','','','','','')", , adExecuteNoRecords)


            ' The 'Server' entries keep the hyphenated naming, but none of them uses Host Name as
            ' a key; each starts from a column of the item listed, such as User Name, Share Name
            ' or Display Name.
            cn.execute("insert into tblPrimaryKeyList values ('Users and Groups-General','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Users and Groups-Group-Members','Server','Group Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Users and Groups-Privileges','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Users and Groups-Status','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Users and Groups-User-Groups','Server','User Name','','','','','','','','','')", , adExecuteNoRecords)

            cn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Shares','Server','Share Name','Path','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Current Sessions','Server','Client','User','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Disks','Server','Drive','Capacity(MB)','c','d','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Open Files','Server','Share Name','Folder/File Path','Folder/File Name','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Others','Server','Resource Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Printers','Server','Printer Name','Share Name','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Replication','Server','Path','Extent','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Shares and Resources-Scheduled Tasks','Server','Task Name','','','','','','','','','')", , adExecuteNoRecords)


            cn.execute("insert into tblPrimaryKeyList values ('Policies-Account Lockout','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Policies-Audit','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Policies-IP Security','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Policies-Password','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Policies-Security Options','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Policies-User Rights Assignment','Server','a','b','c','d','','','','','','')", , adExecuteNoRecords)

            cn.execute("insert into tblPrimaryKeyList values ('Services-Control','Server','Display Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Services-Dependency','Server','Display Name','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Services-General','Server','Display Name','','','','','','','','','')", , adExecuteNoRecords)

            ' The three Events entries share the same three key columns; date, time and computer
            ' name plus seven blanks give the twelve values.
            cn.execute("insert into tblPrimaryKeyList values ('Events-Application','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Events-Security','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Events-System','Server','Event Date','Event Time',' Computer Name','','','','','','','')", , adExecuteNoRecords)

            'Folder permissions (Built-in)


            cn.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on folders','Built-in','Folderpath','b','c','d','','','','','','')", , adExecuteNoRecords)
            ' The 'Built-in' entries use a full descriptive title as the entry name instead of a
            ' hyphenated pair, and key on a path, domain or server column.
            cn.execute("insert into tblPrimaryKeyList values ('List of permissions for folders','Built-in','Folderpath','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('List of all permissions for folders (Inherited & Explicit)','Built-in','Folderpath','b','c','d','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('List of permissions for specific users and groups on files','Built-in','Folder/File Path','b','c','d','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('List of permissions for files','Built-in','Folder/File Path','','','','','','','','','')", , adExecuteNoRecords)


            ' This is the widest key in the list: six key columns, Folder Path through Effective
            ' Permissions, leave four blank slots. The ampersand, slash and parentheses sit inside
            ' the quotes and are stored as part of the value.
            cn.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on folders','Built-in','Folder Path','Sub-Folders','Owner','User/Group Name','Type (Inherited & Explicit)','Effective Permissions','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('List of effective permissions for users and groups on files','Built-in','Folder/File Path','','','','','','','','','')", , adExecuteNoRecords)


            'Domain & Machines Info Finder (Built-in)
            cn.execute("insert into tblPrimaryKeyList values ('List of trusted and trusting domains','Built-in','Domain Name','','','','','','','','','')", , adExecuteNoRecords)
            ' This entry and List of Windows Servers share the key pair Server Name then Domain
            ' Name.
            cn.execute("insert into tblPrimaryKeyList values ('List of machines with their OS and service pack','Built-in','Server Name','Domain Name','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('List of Domain Controllers','Built-in','Domain ','DC Name','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('List of Windows Servers','Built-in','Server Name','Domain Name','','','','','','','','')", , adExecuteNoRecords)

            ' The commas and parentheses in this title lie inside the quoted literal, so they
            ' belong to the value and do not split it into extra columns.
            cn.execute("insert into tblPrimaryKeyList values ('List of Application Servers (IIS, Exchange Server, SQL Server etc.)','Built-in','Domain','Server Name','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('List of machines that run TCPIP services (FTP, telnet etc.)','Built-in','Domain','Server Name','c','d','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('List of machines that have auditing enabled (or disabled)','Built-in','Domain','Server Name','c','d','','','','','','')", , adExecuteNoRecords)

            'User, Group & Policy Info (Built-in)

            cn.execute("insert into tblPrimaryKeyList values ('List of Users and Groups','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            ' Every entry from here to the end keys first on the combined Domain/Server column;
            ' only the share, printer, drive, task and application lists add further key columns
            ' after it.
            cn.execute("insert into tblPrimaryKeyList values ('List of User accounts','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('List of Local and Global groups','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)


            cn.execute("insert into tblPrimaryKeyList values ('List of disabled user accounts','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('List of locked-out user accounts','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Password settings of all user accounts (Password never expires etc.','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)

            cn.execute("insert into tblPrimaryKeyList values ('Members of Local Administrators group','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Log on rights assigned for all accounts (Log on locally etc.)','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('Privileges assigned for all accounts','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)

            'Machine Info Summary (Built-in)
            cn.execute("insert into tblPrimaryKeyList values ('List of currently logged on users','Built-in','Domain/Server','','','','','','','','','')", , adExecuteNoRecords)
            ' The two share entries have identical key columns and differ only in their names.
            cn.execute("insert into tblPrimaryKeyList values ('List of Shares','Built-in','Domain/Server','Share Name','','','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('List of Shares with permissions','Built-in','Domain/Server','Share Name','','','','','','','','')", , adExecuteNoRecords)

            cn.execute("insert into tblPrimaryKeyList values ('List of printers','Built-in','Domain/Server','Printer Name','c','d','','','','','','')", , adExecuteNoRecords)
            cn.execute("insert into tblPrimaryKeyList values ('List of machines with their logical drives and their size','Built-in','Domain/Server','Drive','','','','','','','','')", , adExecuteNoRecords)

            'Scheduler Jobs Summary (Built-in)

            cn.execute("insert into tblPrimaryKeyList values ('List of scheduled tasks','Built-in','Domain/Server','Task Name','','','','','','','','')", , adExecuteNoRecords)


            'Application Info (Built-in)
            cn.execute("insert into tblPrimaryKeyList values ('List of applications installed in a machine','Built-in','Domain/Server','Application Name','','','','','','','','')", , adExecuteNoRecords)
        End If


        ' Closing runs whether or not the seed block ran, but an exception from any insert leaves
        ' the method before this line, so the recordset stays open in that case.
        rs.Close()

        ' Dropping the reference lets the COM recordset be released by the runtime; the connection
        ' passed in stays open for the caller.
        rs = Nothing

    End Sub


End Class
