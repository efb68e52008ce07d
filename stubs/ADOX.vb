' Stand-in for Microsoft ADO Extensions for DDL (ADOX), which Mono does not have. Catalog.Create
' makes the database file a Jet connection string names (a SQLite file, see ADODB.vb); Tables
' lists the tables the file holds.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Mono.Data.Sqlite

Namespace ADOX
    Public Class Catalog
        ''' <summary>An open ADODB.Connection, or a connection string that is opened here.</summary>
        Public Property ActiveConnection As Object

        ''' <summary>Creates the database file; an existing file is an error, as with Jet.</summary>
        Public Function Create(ByVal ConnectString As String) As Object
            Dim conn As New ADODB.Connection() With {.ConnectionString = ConnectString}
            Dim path As String = ADODB.JetSql.DataSourcePath(ConnectString, conn.Provider)
            If IO.File.Exists(path) Then Throw New COMException("Database already exists.", &H80040E17)
            Using db As New SqliteConnection("Data Source=" & path)
                db.Open()
            End Using
            conn.Open()
            ActiveConnection = conn
            Return conn
        End Function

        Public ReadOnly Property Tables As Tables
            Get
                Dim conn As Object = ActiveConnection
                If TypeOf conn Is String Then
                    Dim c As New ADODB.Connection()
                    c.Open(CStr(conn))
                    conn = c
                End If
                Dim list As New Tables()
                Using cmd As SqliteCommand = DirectCast(conn, ADODB.Connection).NewCommand("SELECT name, type FROM sqlite_master WHERE type IN ('table', 'view') ORDER BY name", Nothing)
                    Using r As SqliteDataReader = cmd.ExecuteReader()
                        While r.Read()
                            Dim name As String = r.GetString(0)
                            Dim kind As String = If(r.GetString(1) = "view", "VIEW", If(name.StartsWith("sqlite_", StringComparison.Ordinal), "SYSTEM TABLE", "TABLE"))
                            list.Add(New Table() With {.Name = name, .Type = kind})
                        End While
                    End Using
                End Using
                Return list
            End Get
        End Property
    End Class

    Public Class Tables
        Inherits List(Of Table)
    End Class

    Public Class Table
        Public Property Name As String
        ''' <summary>"TABLE", "VIEW" or "SYSTEM TABLE".</summary>
        Public Property Type As String
    End Class
End Namespace
