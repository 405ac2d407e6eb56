' Runs SQL against a Jet database file through OLE DB: it fills DataSets or DataTables with rows
' and primary-key schema, runs statements that return no rows, and fetches single values. One
' connection, one command and one adapter are created with the object and reused by every call,
' each call replacing the command text, so an instance handles one statement at a time. Each query
' method takes connectionControl: True opens the connection if needed and closes it afterwards,
' and False leaves that to the caller's Open and Close. Failures are reported as False, or Nothing
' for ExecuteScalar.
Imports System
Imports System.Data
Imports System.Data.OleDb

Namespace Telsano.Data

    '==============================================================================
    '   データベースデータクラス
    '==============================================================================
    Public Class AwDbData
        ''' <summary>
        ''' Jet 4.0 provider prefix; the constructor appends the file path to it to form the full
        ''' connection string.
        ''' </summary>
        Private Const JET_CONN_STR As String = _
                "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
        Private _dataAdapter As New OleDbDataAdapter
        Private _connection As New OleDbConnection
        Private _command As New OleDbCommand
        Private _srcFileName As String = ""

        '-----------------------------------------------------------------------
        '   コンストラクタ
        '
        '   srcFileName = データベースのファイル名 (Access)
        '-----------------------------------------------------------------------
        Public Sub New(ByVal srcFileName As String)
            '-----------------------------------------------------------------------
            '   コンストラクタでコンストラクタ変数を初期化
            '-----------------------------------------------------------------------
            _srcFileName = srcFileName
            ' The command is bound to the connection once here, so _command.Connection and
            ' _connection are the same object in every method below.
            _connection.ConnectionString = JET_CONN_STR & _srcFileName
            _command.Connection = _connection

        End Sub

        '-----------------------------------------------------------------------
        '   データベースオープン
        '
        '   [戻り値]　True / False
        '-----------------------------------------------------------------------
        Public Function Open() As Boolean
            Try
                ' Opens only from the Closed state, so calling Open twice is harmless and still
                ' returns True.
                If _command.Connection.State = ConnectionState.Closed Then
                    _command.Connection.Open()
                End If
                Return True
            Catch
                Return False
            End Try
        End Function

        '-----------------------------------------------------------------------
        '   データベースクローズ
        '
        '   [戻り値]　True / False
        '-----------------------------------------------------------------------
        Public Function Close() As Boolean
            Try
                ' Closing an already closed OleDbConnection does nothing, so Close returns True in
                ' that case too.
                _command.Connection.Close()
                Return True
            Catch
                Return False
            End Try
        End Function

        '-----------------------------------------------------------------------
        '   SELECT文を実行し, 結果セットをデータセットに設定する
        '   ただし, テーブル中のプライマリキーフィールドはデータアダプターが
        '   自動的に設定をする.
        '
        '   dataSet = データセット
        '   tableName = データセットにマップするテーブル（クエリ）名
        '   sql = SQL文
        '   connectionControl = コネクション制御（コネクション自動Open/Close）
        '   [戻り値]　True / False
        '-----------------------------------------------------------------------
        Public Function Fill( _
                    ByVal dataSet As DataSet, _
                    ByVal tableName As String, _
                    ByVal sql As String, _
                    ByVal connectionControl As Boolean _
                    ) As Boolean
            _command.CommandText = sql
            ' The adapter's SelectCommand is the shared command, so the SQL just set is what
            ' FillSchema and Fill run.
            _dataAdapter.SelectCommand = _command
            Try
                ' With connectionControl True the connection is closed afterwards even if the
                ' caller had opened it with Open, so a caller keeping a connection open must pass
                ' False.
                If connectionControl Then
                    If _command.Connection.State = ConnectionState.Closed Then
                        _command.Connection.Open()
                    End If
                    ' FillSchema runs first so the table gets its columns and primary key before
                    ' rows arrive. With a key in place, refilling the same table updates matching
                    ' rows instead of adding duplicates.
                    _dataAdapter.FillSchema(dataSet, SchemaType.Mapped, tableName)
                    _dataAdapter.Fill(dataSet, tableName)
                    ' This close and the one in Finally both run on success, and the second one
                    ' does nothing.
                    _connection.Close()
                Else
                    ' If the connection is closed here, the adapter opens it for the call and
                    ' closes it again itself, so this path still works without Open.
                    _dataAdapter.FillSchema(dataSet, SchemaType.Mapped, tableName)
                    _dataAdapter.Fill(dataSet, tableName)
                End If
                Return True
            Catch
                Return False
            Finally
                If connectionControl Then
                    _connection.Close()
                End If
            End Try
        End Function

        '-----------------------------------------------------------------------
        '   SELECT文を実行し, 結果セットをデータテーブルに設定する
        '   プライマリキーフィールドはデータアダプターが自動的に設定をする.
        '
        '   dataTable = データテーブル
        '   sql = SQL文
        '   connectionControl = コネクション制御（コネクション自動Open/Close）
        '   [戻り値]　True / False
        '-----------------------------------------------------------------------
        Public Function Fill( _
                    ByVal dataTable As DataTable, _
                    ByVal sql As String, _
                    ByVal connectionControl As Boolean _
                    ) As Boolean
            _command.CommandText = sql
            _dataAdapter.SelectCommand = _command
            Try
                If connectionControl Then
                    If _command.Connection.State = ConnectionState.Closed Then
                        _command.Connection.Open()
                    End If
                    ' Same sequence as the DataSet overload, but the schema and rows go straight
                    ' into the given table.
                    _dataAdapter.FillSchema(dataTable, SchemaType.Mapped)
                    _dataAdapter.Fill(dataTable)
                    _connection.Close()
                Else
                    _dataAdapter.FillSchema(dataTable, SchemaType.Mapped)
                    _dataAdapter.Fill(dataTable)
                End If
                Return True
            Catch
                Return False
            Finally
                If connectionControl Then
                    _connection.Close()
                End If
            End Try
        End Function

        '-----------------------------------------------------------------------
        '   SELECT文を実行し, 結果セットをデータテーブルに設定する
        '   プライマリキーフィールドはデータアダプターによって自動的に
        '   設定がされ, データテーブル中のレコードは空である.
        '
        '   dataTable = データテーブル
        '   sql = SQL文
        '   connectionControl = コネクション制御（コネクション自動Open/Close）
        '   [戻り値]　True / False
        '-----------------------------------------------------------------------
        Public Function FillSchema( _
                    ByVal dataTable As DataTable, _
                    ByVal sql As String, _
                    ByVal connectionControl As Boolean _
                    ) As Boolean
            _command.CommandText = sql
            _dataAdapter.SelectCommand = _command
            Try
                If connectionControl Then
                    If _command.Connection.State = ConnectionState.Closed Then
                        _command.Connection.Open()
                    End If
                    ' Only the schema step runs, so the table receives columns and a primary key
                    ' but no rows.
                    _dataAdapter.FillSchema(dataTable, SchemaType.Mapped)
                    _connection.Close()
                Else
                    _dataAdapter.FillSchema(dataTable, SchemaType.Mapped)
                End If
                Return True
            Catch
                Return False
            Finally
                If connectionControl Then
                    _connection.Close()
                End If
            End Try
        End Function

        '-----------------------------------------------------------------------
        '   INSERT UPDATE DELETE 文を実行する
        '
        '   sql = SQL文
        '   connectionControl = コネクション制御（コネクション自動Open/Close）
        '   [戻り値]　True / False
        '-----------------------------------------------------------------------
        Public Function Execute( _
                    ByVal sql As String, _
                    ByVal connectionControl As Boolean _
                    ) As Boolean
            ' Only CommandText changes; the adapter's SelectCommand plays no part here.
            _command.CommandText = sql
            Try
                If connectionControl Then
                    If _command.Connection.State = ConnectionState.Closed Then
                        _command.Connection.Open()
                    End If
                    _command.ExecuteNonQuery()
                    _connection.Close()
                Else
                    ' Unlike the adapter, ExecuteNonQuery does not open a closed connection, so
                    ' calling with False before Open returns False.
                    _command.ExecuteNonQuery()
                End If
                Return True
            Catch
                Return False
            Finally
                If connectionControl Then
                    _connection.Close()
                End If
            End Try
        End Function

        '-----------------------------------------------------------------------
        '   スカラーの返る id などを取得する文を実行する
        '
        '   sql = SQL文
        '   connectionControl = コネクション制御（コネクション自動Open/Close）
        '   [戻り値]　任意
        '-----------------------------------------------------------------------
        Public Function ExecuteScalar( _
                    ByVal sql As String, _
                    ByVal connectionControl As Boolean _
                    ) As Object
            _command.CommandText = sql
            Try
                If connectionControl Then
                    If _command.Connection.State = ConnectionState.Closed Then
                        _command.Connection.Open()
                    End If
                    ' The value is captured before closing. ExecuteScalar gives Nothing when the
                    ' query returns no rows, the same as the failure case, so callers cannot tell
                    ' the two apart.
                    Dim ov As Object = _command.ExecuteScalar()
                    _connection.Close()
                    Return ov
                Else
                    ' Returning from inside the Try still runs the Finally, which closes nothing
                    ' here because connectionControl is False.
                    Return _command.ExecuteScalar()
                End If
            Catch
                Return Nothing
            Finally
                If connectionControl Then
                    _connection.Close()
                End If
            End Try
        End Function

    End Class

End Namespace
