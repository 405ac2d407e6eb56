' Stand-in for the framework's System.Data.OleDb with the Jet 4.0 provider. Mono's OleDb is not
' implemented and there is no Jet engine here, so these types, compiled into the program, take
' the place of the framework's and hand on to SQLite through Mono.Data.Sqlite. Only the members
' that Telsano.Data calls are here. The data file stays the file the connection string names.
' Jet SQL that the program's statements rely on is turned into SQLite SQL on execution:
' {guid} literals, DELETE * FROM, and index names that Jet keeps per table.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Private _connectionString As String = ""
        Friend ReadOnly Inner As New SqliteConnection()

        Public Sub New()
        End Sub

        ''' <summary>"Provider=...;Data Source=file" as Jet takes it. The file must exist, as with Jet.</summary>
        Public Property ConnectionString() As String
            Get
                Return _connectionString
            End Get
            Set(ByVal value As String)
                _connectionString = value
                Dim m As Match = Regex.Match(value, "Data Source=([^;]*)", RegexOptions.IgnoreCase)
                ' Only Data Source is taken from the string here; the provider and any other key,
                ' such as a database password, are dropped, whereas the Jet provider applies them.
                Inner.ConnectionString = "Data Source=" & m.Groups(1).Value.Replace("\", "/") & _
                    ";Version=3;FailIfMissing=True;BinaryGUID=False"
            End Set
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub

    End Class

    Public Class OleDbParameter
        Public ParameterName As String
        Public Value As Object
        Public SourceColumn As String = ""
        Public SourceVersion As DataRowVersion = DataRowVersion.Current

        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        ''' <summary>Bound by position like Jet's "?" markers; its type comes from the value it holds when the command runs.</summary>
        Friend Function ToSqlite() As SqliteParameter
            Dim p As New SqliteParameter()
            p.SourceColumn = SourceColumn
            p.SourceVersion = SourceVersion
            If Not TypeOf Value Is Type Then p.Value = Value
            Return p
        End Function
    End Class

    Public Class OleDbParameterCollection
        Private ReadOnly _items As New List(Of OleDbParameter)

        Public Function Add(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Return AddWithValue(parameterName, value)
        End Function

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Dim p As New OleDbParameter(parameterName, value)
            _items.Add(p)
            Return p
        End Function

        Public Sub Clear()
            _items.Clear()
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As OleDbParameter
            Get
                Return _items(index)
            End Get
        End Property
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Connection As OleDbConnection
        Public CommandText As String = ""
        Public ReadOnly Parameters As New OleDbParameterCollection()

        ''' <summary>The Jet statement as SQLite takes it.</summary>
        Friend Shared Function ToSqliteSql(ByVal sql As String) As String
            ' Jet's {guid} literal becomes a lowercase quoted string, the text form in which a
            ' GUID is stored when BinaryGUID=False.
            sql = Regex.Replace(sql, "\{([0-9A-Fa-f]{8}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{12})\}", _
                Function(m As Match) "'" & m.Groups(1).Value.ToLowerInvariant() & "'")
            sql = Regex.Replace(sql, "^\s*DELETE\s+\*\s+FROM", "DELETE FROM", RegexOptions.IgnoreCase)
            ' Jet index names need be unique only within a table, SQLite's within the file, so the
            ' table name is prefixed: CREATE INDEX PrimaryKey ON Items becomes CREATE INDEX
            ' Items_PrimaryKey ON Items.
            sql = Regex.Replace(sql, "^\s*CREATE\s+(UNIQUE\s+)?INDEX\s+(\w+)\s+ON\s+(\w+)", "CREATE $1INDEX $3_$2 ON $3", RegexOptions.IgnoreCase)
            Return sql
        End Function

        Friend Function ToSqlite() As SqliteCommand
            Dim cmd As New SqliteCommand(ToSqliteSql(CommandText), Connection.Inner)
            For i As Integer = 0 To Parameters.Count - 1
                cmd.Parameters.Add(Parameters(i).ToSqlite())
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = ToSqlite()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd As SqliteCommand = ToSqlite()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(ToSqlite().ExecuteReader())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class OleDbDataReader
        Private ReadOnly _reader As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            _reader = reader
        End Sub

        Public Function Read() As Boolean
            Return _reader.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return _reader(name)
            End Get
        End Property

        Public Sub Close()
            _reader.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Public SelectCommand As OleDbCommand
        Public InsertCommand As OleDbCommand
        Public UpdateCommand As OleDbCommand
        Public DeleteCommand As OleDbCommand

        ''' <summary>A SQLite adapter over the commands as they stand now.</summary>
        Private Function adapter() As SqliteDataAdapter
            Dim a As New SqliteDataAdapter()
            If SelectCommand IsNot Nothing Then a.SelectCommand = SelectCommand.ToSqlite()
            If InsertCommand IsNot Nothing AndAlso InsertCommand.CommandText <> "" Then a.InsertCommand = InsertCommand.ToSqlite()
            If UpdateCommand IsNot Nothing AndAlso UpdateCommand.CommandText <> "" Then a.UpdateCommand = UpdateCommand.ToSqlite()
            If DeleteCommand IsNot Nothing AndAlso DeleteCommand.CommandText <> "" Then a.DeleteCommand = DeleteCommand.ToSqlite()
            Return a
        End Function

        Public Function FillSchema(ByVal dataSet As DataSet, ByVal schemaType As SchemaType, ByVal srcTable As String) As DataTable()
            Using a As SqliteDataAdapter = adapter()
                Return a.FillSchema(dataSet, schemaType, srcTable)
            End Using
        End Function

        Public Function FillSchema(ByVal dataTable As DataTable, ByVal schemaType As SchemaType) As DataTable
            Using a As SqliteDataAdapter = adapter()
                Return a.FillSchema(dataTable, schemaType)
            End Using
        End Function

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Using a As SqliteDataAdapter = adapter()
                Return a.Fill(dataSet, srcTable)
            End Using
        End Function

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Using a As SqliteDataAdapter = adapter()
                Return a.Fill(dataTable)
            End Using
        End Function

        Public Function Update(ByVal dataTable As DataTable) As Integer
            Using a As SqliteDataAdapter = adapter()
                Return a.Update(dataTable)
            End Using
        End Function

        Public Function Update(ByVal dataRows() As DataRow) As Integer
            Using a As SqliteDataAdapter = adapter()
                Return a.Update(dataRows)
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
