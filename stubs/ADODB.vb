' Stand-in for Microsoft ActiveX Data Objects (ADODB/ADOR) with the Jet 4.0 OLE DB provider, which
' Mono does not have. A Jet connection ("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=X") keeps its
' data in a SQLite file at X through Mono.Data.Sqlite; the Jet SQL the program sends is rewritten
' to SQLite in JetSql below. A SQL Server provider fails on Open, as ADO does with no server.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace ADODB
    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum
    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum
    Public Enum CursorLocationEnum
        adUseNone = 1
        adUseServer = 2
        adUseClient = 3
    End Enum

    ''' <summary>ADO errors: the HRESULTs and texts the provider raises.</summary>
    Friend Module AdoErrors
        Friend Const E_FAIL As Integer = &H80004005
        Friend Const ERRORS_IN_COMMAND As Integer = &H80040E14
        Friend Const NOT_FOUND_IN_COLLECTION As Integer = &H800A0CC1
        Friend Const NO_CURRENT_RECORD As Integer = &H800A0BCD
        Friend Const OBJECT_CLOSED As Integer = &H800A0E78
        Friend Const NOT_UPDATABLE As Integer = &H800A0CB3
        Friend Const MULTIPLE_STEP As Integer = &H80040E21

        Friend Function Fail(ByVal hr As Integer, ByVal message As String) As COMException
            Return New COMException(message, hr)
        End Function

        ''' <summary>SQLite's own text, without its "SQLite error" heading line.</summary>
        Friend Function SqlFailed(ByVal ex As Exception) As COMException
            Dim text As String = ex.Message
            Dim nl As Integer = text.IndexOf(vbLf, StringComparison.Ordinal)
            If nl >= 0 Then text = text.Substring(nl + 1)
            Return Fail(ERRORS_IN_COMMAND, text.Trim())
        End Function

        Friend Function NoCurrentRecord() As COMException
            Return Fail(NO_CURRENT_RECORD, "Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
        End Function
    End Module

    Public Class Connection
        Public Property ConnectionString As String = ""
        Public Property Provider As String = "MSDASQL"
        Public Property CursorLocation As Integer = CursorLocationEnum.adUseServer
        Friend Db As SqliteConnection

        Public ReadOnly Property State As Integer
            Get
                Return If(Db Is Nothing, 0, 1)
            End Get
        End Property

        Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
            If Db IsNot Nothing Then Throw Fail(&H800A0E79, "Operation is not allowed when the object is open.")
            If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
            Dim path As String = JetSql.DataSourcePath(Me.ConnectionString, Provider)
            If Not IO.File.Exists(path) Then Throw Fail(E_FAIL, "Could not find file '" & path & "'.")
            Db = New SqliteConnection("Data Source=" & path & ";FailIfMissing=True")
            Db.Open()
        End Sub

        Public Sub Close()
            If Db Is Nothing Then Throw Fail(OBJECT_CLOSED, "Operation is not allowed when the object is closed.")
            Db.Dispose()
            Db = Nothing
        End Sub

        ''' <summary>Runs one statement. A SELECT returns an open forward-only, read-only Recordset.</summary>
        Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            Return Run(CommandText, Nothing, RecordsAffected)
        End Function

        ''' <summary>ADO's transaction on the connection: the SQLite file's own. Returns the level, 1.</summary>
        Public Function BeginTrans() As Integer
            Transaction("BEGIN")
            Return 1
        End Function

        Public Sub CommitTrans()
            Transaction("COMMIT")
        End Sub

        Public Sub RollbackTrans()
            Transaction("ROLLBACK")
        End Sub

        Private Sub Transaction(ByVal sql As String)
            If Db Is Nothing Then Throw Fail(OBJECT_CLOSED, "Operation is not allowed when the object is closed.")
            Using cmd As SqliteCommand = NewCommand(sql, Nothing)
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw SqlFailed(ex)
                End Try
            End Using
        End Sub

        Friend Function Run(ByVal sql As String, ByVal values As List(Of Object), ByRef affected As Object) As Recordset
            If Db Is Nothing Then Throw Fail(OBJECT_CLOSED, "Operation is not allowed when the object is closed.")
            If JetSql.IsSelect(sql) Then
                Dim rs As New Recordset()
                rs.Load(Me, sql, values)
                Return rs
            End If
            Dim text As String = JetSql.Statement(sql)
            Using cmd As SqliteCommand = NewCommand(text, values)
                Try
                    affected = cmd.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw SqlFailed(ex)
                End Try
            End Using
            Return Nothing
        End Function

        Friend Function NewCommand(ByVal text As String, ByVal values As List(Of Object)) As SqliteCommand
            Dim cmd As SqliteCommand = Db.CreateCommand()
            cmd.CommandText = text
            If values IsNot Nothing Then
                For Each v As Object In values
                    cmd.Parameters.Add(New SqliteParameter() With {.Value = v})
                Next
            End If
            Return cmd
        End Function
    End Class

    Public Class Field
        Implements ADOR.Field
        ' ADO's default member is Value: a field used as a plain value (Quotes(rs("Name")),
        ' CStr(rs("Name"))) converts as its value does.
        Implements IConvertible

        Private ReadOnly _rs As Recordset
        Private ReadOnly _index As Integer

        Friend Sub New(ByVal rs As Recordset, ByVal index As Integer)
            _rs = rs
            _index = index
        End Sub

        Public ReadOnly Property Name As String Implements ADOR.Field.Name
            Get
                Return _rs.Names(_index)
            End Get
        End Property

        ''' <summary>The ADO DataTypeEnum value of the column (202 Text, 203 Memo, 3 Long …).</summary>
        Public ReadOnly Property Type As Integer
            Get
                Return _rs.Types(_index)
            End Get
        End Property

        Public Property Value As Object Implements ADOR.Field.Value
            Get
                Return _rs.GetValue(_index)
            End Get
            Set(ByVal v As Object)
                _rs.SetValue(_index, v)
            End Set
        End Property

        Public Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
            Return Convert.GetTypeCode(Value)
        End Function
        Public Function ToBoolean(ByVal provider As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            Return Convert.ToBoolean(Value, provider)
        End Function
        Public Function ToChar(ByVal provider As IFormatProvider) As Char Implements IConvertible.ToChar
            Return Convert.ToChar(Value, provider)
        End Function
        Public Function ToSByte(ByVal provider As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return Convert.ToSByte(Value, provider)
        End Function
        Public Function ToByte(ByVal provider As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return Convert.ToByte(Value, provider)
        End Function
        Public Function ToInt16(ByVal provider As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return Convert.ToInt16(Value, provider)
        End Function
        Public Function ToUInt16(ByVal provider As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return Convert.ToUInt16(Value, provider)
        End Function
        Public Function ToInt32(ByVal provider As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return Convert.ToInt32(Value, provider)
        End Function
        Public Function ToUInt32(ByVal provider As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return Convert.ToUInt32(Value, provider)
        End Function
        Public Function ToInt64(ByVal provider As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return Convert.ToInt64(Value, provider)
        End Function
        Public Function ToUInt64(ByVal provider As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return Convert.ToUInt64(Value, provider)
        End Function
        Public Function ToSingle(ByVal provider As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return Convert.ToSingle(Value, provider)
        End Function
        Public Function ToDouble(ByVal provider As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return Convert.ToDouble(Value, provider)
        End Function
        Public Function ToDecimal(ByVal provider As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return Convert.ToDecimal(Value, provider)
        End Function
        Public Function ToDateTime(ByVal provider As IFormatProvider) As Date Implements IConvertible.ToDateTime
            Return Convert.ToDateTime(Value, provider)
        End Function
        Public Overloads Function ToString(ByVal provider As IFormatProvider) As String Implements IConvertible.ToString
            Return Convert.ToString(Value, provider)
        End Function
        Public Function ToType(ByVal conversionType As Type, ByVal provider As IFormatProvider) As Object Implements IConvertible.ToType
            Return Convert.ChangeType(Value, conversionType, provider)
        End Function
    End Class

    Public Class Fields
        Implements ADOR.Fields

        Private ReadOnly _rs As Recordset

        Friend Sub New(ByVal rs As Recordset)
            _rs = rs
        End Sub

        Public ReadOnly Property Count As Integer Implements ADOR.Fields.Count
            Get
                Return _rs.Names.Count
            End Get
        End Property

        Default Public Property Item(ByVal Index As Object) As Object
            Get
                Return New Field(_rs, _rs.IndexOf(Index))
            End Get
            Set(ByVal v As Object)
                _rs.SetValue(_rs.IndexOf(Index), v)
            End Set
        End Property

        Private ReadOnly Property FieldItem(ByVal Index As Object) As ADOR.Field Implements ADOR.Fields.Item
            Get
                Return New Field(_rs, _rs.IndexOf(Index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim list As New List(Of Field)
            For i As Integer = 0 To Count - 1
                list.Add(New Field(_rs, i))
            Next
            Return list.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' A client-side Recordset: Open reads every row of the query. A single-table SELECT is
    ''' updatable: AddNew/Update/Delete write back to that table by rowid.
    ''' </summary>
    Public Class Recordset
        Implements ADOR.Recordset

        Public Property CursorType As Integer = CursorTypeEnum.adOpenForwardOnly
        Public Property LockType As Integer = LockTypeEnum.adLockReadOnly
        Public Property CursorLocation As Integer = CursorLocationEnum.adUseServer
        Public Property ActiveConnection As Object
        Public Property Source As String = ""

        Friend Names As New List(Of String)
        Friend Types As New List(Of Integer)
        Private _rows As New List(Of Object())
        Private _rowIds As New List(Of Long)
        Private _pos As Integer
        Private _open As Boolean
        Private _conn As Connection
        Private _sql As String
        Private _values As List(Of Object)
        Private _table As String          ' set when the SELECT names one table
        Private _selectList As String
        Private _edit As Object()         ' pending values of AddNew or an edit
        Private _adding As Boolean
        Private _deleted As Boolean

        Public ReadOnly Property State As Integer
            Get
                Return If(_open, 1, 0)
            End Get
        End Property

        Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal CursorType As Integer = -1, Optional ByVal LockType As Integer = -1, Optional ByVal Options As Integer = -1)
            If Source IsNot Nothing Then Me.Source = CStr(Source)
            If ActiveConnection IsNot Nothing Then Me.ActiveConnection = ActiveConnection
            If CursorType <> -1 Then Me.CursorType = CursorType
            If LockType <> -1 Then Me.LockType = LockType
            If _open Then Throw Fail(&H800A0E79, "Operation is not allowed when the object is open.")
            Dim conn As Object = Me.ActiveConnection
            If conn Is Nothing Then Throw Fail(&H800A0E7D, "The connection cannot be used to perform this operation. It is either closed or invalid in this context.")
            If TypeOf conn Is String Then
                Dim c As New Connection()
                c.Open(CStr(conn))
                conn = c
            End If
            Load(DirectCast(conn, Connection), Me.Source, Nothing)
        End Sub

        Friend Sub Load(ByVal conn As Connection, ByVal sql As String, ByVal values As List(Of Object))
            If conn.Db Is Nothing Then Throw Fail(OBJECT_CLOSED, "Operation is not allowed when the object is closed.")
            _conn = conn
            _sql = sql
            _values = values
            If Me.ActiveConnection Is Nothing Then Me.ActiveConnection = conn
            Dim text As String = JetSql.Translate(sql)
            Dim m As Match = Regex.Match(text, "^\s*SELECT\s+(?!DISTINCT\b)(?<list>.+?)\s+FROM\s+(?<table>\[[^\]]+\]|[\w.]+)\s*(?<rest>(WHERE|ORDER\s+BY)\b.*)?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            _table = Nothing
            If m.Success AndAlso Not Regex.IsMatch(m.Groups("list").Value & m.Groups("rest").Value, "\b(GROUP\s+BY|UNION|COUNT|SUM|MAX|MIN|AVG)\b", RegexOptions.IgnoreCase) Then
                _table = m.Groups("table").Value
                _selectList = m.Groups("list").Value
                text = "SELECT _rowid_ AS [__rowid__], " & text.Substring(m.Groups("list").Index)
            End If
            Names.Clear()
            Types.Clear()
            _rows.Clear()
            _rowIds.Clear()
            Using cmd As SqliteCommand = conn.NewCommand(text, values)
                Try
                    Using r As SqliteDataReader = cmd.ExecuteReader()
                        ReadRows(r, True)
                    End Using
                Catch ex As SqliteException
                    Throw SqlFailed(ex)
                End Try
            End Using
            _pos = 0
            _edit = Nothing
            _adding = False
            _deleted = False
            _open = True
        End Sub

        Private Sub ReadRows(ByVal r As SqliteDataReader, ByVal setColumns As Boolean)
            Dim first As Integer = If(_table Is Nothing, 0, 1)
            If setColumns Then
                For i As Integer = first To r.FieldCount - 1
                    Names.Add(r.GetName(i))
                    Types.Add(JetSql.AdoType(r.GetDataTypeName(i)))
                Next
            End If
            While r.Read()
                Dim row(r.FieldCount - first - 1) As Object
                For i As Integer = first To r.FieldCount - 1
                    Dim v As Object
                    Try
                        v = r.GetValue(i)
                    Catch ex As FormatException
                        v = r.GetString(i)
                    End Try
                    row(i - first) = JetSql.ToJet(v, Types(i - first), True)
                Next
                _rows.Add(row)
                _rowIds.Add(If(first = 1, r.GetInt64(0), -1))
            End While
            ' Expression columns take their type from the first value.
            If setColumns AndAlso _rows.Count > 0 Then
                For i As Integer = 0 To Types.Count - 1
                    If Types(i) = 0 Then Types(i) = JetSql.AdoTypeOf(_rows(0)(i))
                Next
            End If
        End Sub

        Public ReadOnly Property EOF As Boolean Implements ADOR.Recordset.EOF
            Get
                CheckOpen()
                Return _pos >= _rows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                CheckOpen()
                Return _pos < 0 OrElse _rows.Count = 0
            End Get
        End Property

        ''' <summary>-1 for a server-side forward-only or dynamic cursor, as ADO gives.</summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                CheckOpen()
                If CursorLocation <> CursorLocationEnum.adUseClient AndAlso CursorType <> CursorTypeEnum.adOpenKeyset AndAlso CursorType <> CursorTypeEnum.adOpenStatic Then Return -1
                Return _rows.Count
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        Private ReadOnly Property RecordsetFields As ADOR.Fields Implements ADOR.Recordset.Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        ''' <summary>rs("col") gives the Field; rs("col") = value sets its value.</summary>
        Default Public Property Item(ByVal Index As Object) As Object
            Get
                Return New Field(Me, IndexOf(Index))
            End Get
            Set(ByVal v As Object)
                SetValue(IndexOf(Index), v)
            End Set
        End Property

        Public Sub MoveNext() Implements ADOR.Recordset.MoveNext
            CheckOpen()
            If _edit IsNot Nothing Then Update()
            If _deleted Then
                _deleted = False
                Return
            End If
            If _pos >= _rows.Count Then Throw NoCurrentRecord()
            _pos += 1
        End Sub

        Public Sub AddNew()
            CheckUpdatable()
            If _edit IsNot Nothing Then Update()
            Dim blank(Names.Count - 1) As Object
            For i As Integer = 0 To blank.Length - 1
                blank(i) = DBNull.Value
            Next
            _edit = blank
            _adding = True
            _deleted = False
        End Sub

        Public Sub Update()
            CheckOpen()
            If _edit Is Nothing Then Return
            Dim cols As New List(Of String)
            Dim vals As New List(Of Object)
            Dim current As Object() = If(_adding, Nothing, _rows(_pos))
            For i As Integer = 0 To Names.Count - 1
                If _adding Then
                    If Not TypeOf _edit(i) Is DBNull Then cols.Add("[" & Names(i) & "]") : vals.Add(_edit(i))
                ElseIf Not Object.Equals(_edit(i), current(i)) Then
                    cols.Add("[" & Names(i) & "]") : vals.Add(_edit(i))
                End If
            Next
            Dim id As Long
            If _adding Then
                Dim sql As String = If(cols.Count = 0, "INSERT INTO " & _table & " DEFAULT VALUES",
                    "INSERT INTO " & _table & " (" & String.Join(", ", cols) & ") VALUES (" & String.Join(", ", cols.ConvertAll(Function(c) "?")) & ")")
                Exec(sql, vals)
                Using cmd As SqliteCommand = _conn.NewCommand("SELECT last_insert_rowid()", Nothing)
                    id = CLng(cmd.ExecuteScalar())
                End Using
            Else
                id = _rowIds(_pos)
                If cols.Count > 0 Then
                    vals.Add(id)
                    Exec("UPDATE " & _table & " SET " & String.Join(", ", cols.ConvertAll(Function(c) c & " = ?")) & " WHERE _rowid_ = ?", vals)
                End If
            End If
            ' The stored row is read back, so defaults and counters show as the table holds them.
            Dim saved As New Recordset()
            saved._table = _table
            saved.Types = Types
            Using cmd As SqliteCommand = _conn.NewCommand("SELECT _rowid_, " & _selectList & " FROM " & _table & " WHERE _rowid_ = ?", New List(Of Object) From {id})
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    saved.ReadRows(r, False)
                End Using
            End Using
            If _adding Then
                _rows.Add(saved._rows(0))
                _rowIds.Add(id)
                _pos = _rows.Count - 1
            Else
                _rows(_pos) = saved._rows(0)
            End If
            _edit = Nothing
            _adding = False
        End Sub

        Public Sub CancelUpdate()
            _edit = Nothing
            _adding = False
        End Sub

        ''' <summary>adEditNone (0), adEditInProgress (1) while a field is changed, or adEditAdd (2) after AddNew.</summary>
        Public ReadOnly Property EditMode As Integer
            Get
                Return If(_edit Is Nothing, 0, If(_adding, 2, 1))
            End Get
        End Property

        Public Sub Delete()
            CheckUpdatable()
            If _pos >= _rows.Count OrElse _deleted Then Throw NoCurrentRecord()
            Exec("DELETE FROM " & _table & " WHERE _rowid_ = ?", New List(Of Object) From {_rowIds(_pos)})
            _rows.RemoveAt(_pos)
            _rowIds.RemoveAt(_pos)
            _deleted = True
        End Sub

        Public Sub Requery()
            CheckOpen()
            Load(_conn, _sql, _values)
        End Sub

        Public Sub Close()
            CheckOpen()
            If _edit IsNot Nothing Then Throw Fail(MULTIPLE_STEP, "Operation is not allowed in this context.")
            _open = False
            _rows.Clear()
            _rowIds.Clear()
        End Sub

        Friend Function IndexOf(ByVal index As Object) As Integer
            CheckOpen()
            If TypeOf index Is String Then
                Dim i As Integer = Names.FindIndex(Function(n) String.Equals(n, CStr(index), StringComparison.OrdinalIgnoreCase))
                If i >= 0 Then Return i
            ElseIf index IsNot Nothing AndAlso IsNumeric(index) Then
                Dim i As Integer = CInt(index)
                If i >= 0 AndAlso i < Names.Count Then Return i
            End If
            Throw Fail(NOT_FOUND_IN_COLLECTION, "Item cannot be found in the collection corresponding to the requested name or ordinal.")
        End Function

        Friend Function GetValue(ByVal i As Integer) As Object
            If _edit IsNot Nothing Then Return _edit(i)
            If _deleted OrElse _pos < 0 OrElse _pos >= _rows.Count Then Throw NoCurrentRecord()
            Return _rows(_pos)(i)
        End Function

        Friend Sub SetValue(ByVal i As Integer, ByVal v As Object)
            CheckUpdatable()
            If TypeOf v Is Field Then v = DirectCast(v, Field).Value
            If _edit Is Nothing Then
                If _deleted OrElse _pos >= _rows.Count Then Throw NoCurrentRecord()
                _edit = DirectCast(_rows(_pos).Clone(), Object())
            End If
            Try
                _edit(i) = JetSql.ToJet(v, Types(i), False)
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException OrElse TypeOf ex Is FormatException
                Throw Fail(MULTIPLE_STEP, "Multiple-step operation generated errors. Check each status value.")
            End Try
        End Sub

        Private Sub Exec(ByVal sql As String, ByVal vals As List(Of Object))
            Using cmd As SqliteCommand = _conn.NewCommand(sql, vals)
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw SqlFailed(ex)
                End Try
            End Using
        End Sub

        Private Sub CheckOpen()
            If Not _open Then Throw Fail(OBJECT_CLOSED, "Operation is not allowed when the object is closed.")
        End Sub

        Private Sub CheckUpdatable()
            CheckOpen()
            If LockType = LockTypeEnum.adLockReadOnly OrElse _table Is Nothing Then
                Throw Fail(NOT_UPDATABLE, "Current Recordset does not support updating. This may be a limitation of the provider, or of the selected locktype.")
            End If
        End Sub
    End Class

    Public Class Parameter
        Public Property Name As String
        Public Property Type As Integer
        Public Property Direction As Integer
        Public Property Size As Integer
        Public Property Value As Object
    End Class

    Public Class Parameters
        Friend ReadOnly List As New List(Of Parameter)

        Public Sub Append(ByVal Item As Object)
            List.Add(DirectCast(Item, Parameter))
        End Sub
    End Class

    ''' <summary>A command whose ? placeholders take the appended parameters in order.</summary>
    Public Class Command
        Public Property ActiveConnection As Object
        Public Property CommandText As String = ""
        Public Property CommandType As Integer = -1
        Public ReadOnly Property Parameters As New Parameters()

        Public Function CreateParameter(Optional ByVal Name As String = "", Optional ByVal Type As Integer = 0, Optional ByVal Direction As Integer = 1, Optional ByVal Size As Integer = 0, Optional ByVal Value As Object = Nothing) As Parameter
            Return New Parameter() With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
        End Function

        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Parameters As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
            Dim values As List(Of Object) = Me.Parameters.List.ConvertAll(Function(p) If(p.Value Is Nothing, DBNull.Value, p.Value))
            Return DirectCast(ActiveConnection, Connection).Run(CommandText, values, RecordsAffected)
        End Function
    End Class

    ''' <summary>Connection strings, and Jet SQL rewritten for SQLite.</summary>
    Friend Module JetSql
        Friend Function ConnectionPart(ByVal connectionString As String, ByVal key As String) As String
            For Each part As String In connectionString.Split(";"c)
                Dim eq As Integer = part.IndexOf("="c)
                If eq > 0 AndAlso String.Equals(part.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                    Return part.Substring(eq + 1).Trim().Trim("'"c, """"c)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>The file a Jet connection string names; other providers fail as with no server.</summary>
        Friend Function DataSourcePath(ByVal connectionString As String, ByVal provider As String) As String
            Dim named As String = ConnectionPart(connectionString, "Provider")
            If named IsNot Nothing Then provider = named
            Dim source As String = ConnectionPart(connectionString, "Data Source")
            If source Is Nothing AndAlso connectionString.IndexOf("="c) < 0 Then source = connectionString.Trim()
            If provider.StartsWith("Microsoft.Jet.OLEDB", StringComparison.OrdinalIgnoreCase) Then
                If String.IsNullOrEmpty(source) Then Throw Fail(E_FAIL, "Could not find file ''.")
                Return OnDisk(source.Replace("\"c, "/"c))
            End If
            If provider.StartsWith("SQLOLEDB", StringComparison.OrdinalIgnoreCase) OrElse provider.StartsWith("SQLNCLI", StringComparison.OrdinalIgnoreCase) Then
                Throw Fail(E_FAIL, "[DBNETLIB][ConnectionOpen (Connect()).]SQL Server does not exist or access denied.")
            End If
            Throw Fail(E_FAIL, "[Microsoft][ODBC Driver Manager] Data source name not found and no default driver specified")
        End Function

        ''' <summary>The file as named on disk: Windows file names ignore case.</summary>
        Private Function OnDisk(ByVal path As String) As String
            Dim dir As String = IO.Path.GetDirectoryName(path)
            If String.IsNullOrEmpty(dir) OrElse Not IO.Directory.Exists(dir) Then Return path
            Dim name As String = IO.Path.GetFileName(path)
            Dim files As String() = IO.Directory.GetFiles(dir)
            If Array.Exists(files, Function(f) IO.Path.GetFileName(f) = name) Then Return path
            Dim found As String = Array.Find(files, Function(f) String.Equals(IO.Path.GetFileName(f), name, StringComparison.OrdinalIgnoreCase))
            Return If(found, path)
        End Function

        ''' <summary>A statement other than a SELECT, translated; Jet's ALTER TABLE forms become SQLite's.</summary>
        Friend Function Statement(ByVal sql As String) As String
            Dim text As String = Translate(sql)
            Dim alter As Match = Regex.Match(text, "^\s*ALTER\s+TABLE\s+(\[[^\]]+\]|\S+)\s+ALTER\s+COLUMN\s+(\[[^\]]+\]|\S+)", RegexOptions.IgnoreCase)
            If alter.Success Then
                ' SQLite keeps any value in any column, so a changed size or type leaves the data
                ' as it is; the column must exist, as Jet requires.
                text = "SELECT " & alter.Groups(2).Value & " FROM " & alter.Groups(1).Value & " LIMIT 0"
            End If
            Dim add As Match = Regex.Match(text, "^\s*ALTER\s+TABLE\s+(\[[^\]]+\]|\S+)\s+ADD\s+(COLUMN\s+)?", RegexOptions.IgnoreCase)
            If add.Success Then
                ' Jet adds several columns in one statement, SQLite one at a time.
                Dim columns As String() = Regex.Split(text.Substring(add.Length), ",(?![^(]*\))")
                If columns.Length > 1 Then
                    text = String.Join(";", Array.ConvertAll(columns, Function(c) "ALTER TABLE " & add.Groups(1).Value & " ADD COLUMN " & c))
                End If
            End If
            Return text
        End Function

        Friend Function IsSelect(ByVal sql As String) As Boolean
            Return Regex.IsMatch(sql, "^[\s(]*SELECT\b", RegexOptions.IgnoreCase)
        End Function

        ''' <summary>
        ''' Rewrites the parts outside '…', "…" and […]: #dates#, &amp; concatenation, LCase/UCase/Now,
        ''' and in CREATE/ALTER TABLE the Jet column types (Memo, Text, Counter).
        ''' </summary>
        Friend Function Translate(ByVal sql As String) As String
            Dim ddl As Boolean = Regex.IsMatch(sql, "^\s*(CREATE|ALTER)\s+TABLE\b", RegexOptions.IgnoreCase)
            Dim sb As New StringBuilder()
            Dim code As New StringBuilder()
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                If c = "'"c OrElse c = """"c OrElse c = "["c Then
                    Dim close As Char = If(c = "["c, "]"c, c)
                    Dim j As Integer = i + 1
                    While j < sql.Length
                        If sql(j) = close Then
                            If close <> "]"c AndAlso j + 1 < sql.Length AndAlso sql(j + 1) = close Then
                                j += 2
                                Continue While
                            End If
                            Exit While
                        End If
                        j += 1
                    End While
                    sb.Append(TranslateCode(code.ToString(), ddl))
                    code.Clear()
                    sb.Append(sql, i, Math.Min(j + 1, sql.Length) - i)
                    i = j + 1
                Else
                    code.Append(c)
                    i += 1
                End If
            End While
            sb.Append(TranslateCode(code.ToString(), ddl))
            Return sb.ToString()
        End Function

        Private Function TranslateCode(ByVal code As String, ByVal ddl As Boolean) As String
            If code.Length = 0 Then Return code
            Const opt As RegexOptions = RegexOptions.IgnoreCase
            code = Regex.Replace(code, "#([^#]+)#", AddressOf DateLiteral)
            code = code.Replace("&", "||")
            code = Regex.Replace(code, "\bLCase\s*\(", "lower(", opt)
            code = Regex.Replace(code, "\bUCase\s*\(", "upper(", opt)
            code = Regex.Replace(code, "\bNow\s*\(\s*\)", "datetime('now','localtime')", opt)
            If ddl Then
                code = Regex.Replace(code, "\b(COUNTER|AUTOINCREMENT)(\s*\(\s*\d+\s*,\s*\d+\s*\))?(\s+PRIMARY\s+KEY)?", "INTEGER PRIMARY KEY AUTOINCREMENT", opt)
                code = Regex.Replace(code, "\bMEMO\b", "LONGTEXT", opt)
                code = Regex.Replace(code, "\bTEXT\b(?!\s*\()", "LONGTEXT", opt)
                code = Regex.Replace(code, "\b(TEXT|VARCHAR|CHAR|STRING)\s*\(\s*(\d+)\s*\)", "TEXT($2)", opt)
                ' Jet compares text without regard to case.
                code = Regex.Replace(code, "\b(LONGTEXT|TEXT\(\d+\))", "$1 COLLATE NOCASE", opt)
            End If
            Return code
        End Function

        Private Function DateLiteral(ByVal m As Match) As String
            Dim d As Date
            If Not Date.TryParse(m.Groups(1).Value, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
                Throw Fail(ERRORS_IN_COMMAND, "Syntax error in date in query expression '" & m.Value & "'.")
            End If
            Return "'" & d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>The ADO DataTypeEnum value for a declared Jet column type; 0 for an expression.</summary>
        Friend Function AdoType(ByVal declared As String) As Integer
            Dim t As String = Regex.Match(If(declared, ""), "^\s*(\w*)").Groups(1).Value.ToUpperInvariant()
            Select Case t
                Case "TEXT", "VARCHAR", "CHAR", "NVARCHAR", "STRING" : Return If(declared.Contains("("), 202, 203)
                Case "LONGTEXT", "MEMO", "NOTE", "NTEXT" : Return 203
                Case "INTEGER", "INT", "LONG", "COUNTER", "AUTOINCREMENT" : Return 3
                Case "SMALLINT", "SHORT", "INTEGER2" : Return 2
                Case "BYTE", "TINYINT" : Return 17
                Case "BIGINT" : Return 20
                Case "YESNO", "BIT", "LOGICAL", "BOOLEAN" : Return 11
                Case "DATETIME", "DATE", "TIME", "TIMESTAMP" : Return 7
                Case "NUMBER", "DOUBLE", "FLOAT", "FLOAT8" : Return 5
                Case "SINGLE", "REAL", "FLOAT4" : Return 4
                Case "CURRENCY", "MONEY" : Return 6
                Case Else : Return 0
            End Select
        End Function

        Friend Function AdoTypeOf(ByVal v As Object) As Integer
            If TypeOf v Is String Then Return 202
            If TypeOf v Is Integer Then Return 3
            If TypeOf v Is Long Then Return 20
            If TypeOf v Is Double Then Return 5
            If TypeOf v Is Date Then Return 7
            If TypeOf v Is Boolean Then Return 11
            Return 0
        End Function

        ''' <summary>Converts a value to the .NET type ADO gives for the column type.</summary>
        Friend Function ToJet(ByVal v As Object, ByVal adoType As Integer, ByVal reading As Boolean) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            If reading Then
                ' A stored value that does not fit the declared type is given as stored.
                Try
                    Return ToJet(v, adoType, False)
                Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException OrElse TypeOf ex Is FormatException
                    Return v
                End Try
            End If
            Select Case adoType
                Case 202, 203 : Return CStr(v)
                Case 3 : Return CInt(v)
                Case 2 : Return CShort(v)
                Case 17 : Return CByte(v)
                Case 20 : Return CLng(v)
                Case 11 : Return CBool(v)
                Case 7 : Return CDate(v)
                Case 5 : Return CDbl(v)
                Case 4 : Return CSng(v)
                Case 6 : Return CDec(v)
            End Select
            ' An expression's count or sum comes back as a Long (Int32) from Jet.
            If TypeOf v Is Long AndAlso CLng(v) <= Integer.MaxValue AndAlso CLng(v) >= Integer.MinValue Then Return CInt(v)
            Return v
        End Function
    End Module
End Namespace
