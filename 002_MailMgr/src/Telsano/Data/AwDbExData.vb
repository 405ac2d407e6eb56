' Wraps one table of a Jet database file in an in-memory DataSet, loading it with a caller's query
' and writing edits back through OleDb commands generated from the source table's schema. Fill
' must run first: it loads the rows, learns the primary key and editable columns from the source
' table, and builds the UPDATE, INSERT and DELETE commands that the batch Update methods use.
' Row-level methods find a local row by key values, or by a DataView position turned into keys.
' Before deleting or updating a row they compare it with the row now in the database, so a change
' made at the source since loading is reported as a conflict. All methods share one connection,
' opening and closing it around each database call.
Imports System.Data.OleDb

Namespace Telsano.Data
    ''' <summary>
    ''' An instance serves one source table; the column arrays below stay empty until Fill succeeds,
    ''' so every row method depends on an earlier successful Fill.
    ''' </summary>
    Public Class AwDbExData

        ''' <summary>
        ''' Fixed name of the loaded table inside _ds; Table, View and every row method look the
        ''' table up by it.
        ''' </summary>
        Private Const TABLE_NAME As String = "DataTable"
        ''' <summary>
        ''' The constructor appends the database file path directly to this prefix, so the Jet
        ''' provider opens that file.
        ''' </summary>
        Private Const JET_CONN_STR As String = _
            "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
        Dim _dataAdapter As New OleDbDataAdapter
        ''' <summary>
        ''' Shared by every command. Each method opens it and closes it again, so one database call
        ''' must finish before the next one opens it, or Open fails on a connection that is already
        ''' open.
        ''' </summary>
        Dim _connection As New OleDbConnection
        Dim _selectCommand As New OleDbCommand
        Dim _updateCommand As New OleDbCommand
        Dim _insertCommand As New OleDbCommand
        Dim _deleteCommand As New OleDbCommand
        ''' <summary>
        ''' The helper adapter and command serve the schema read and the single-row lookups; each
        ''' user rewrites the command text and clears its parameters first.
        ''' </summary>
        Dim _tempDataAdapter As New OleDbDataAdapter
        Dim _tempCommand As New OleDbCommand
        Dim _ds As New DataSet
        ''' <summary>
        ''' Replaced by the loaded table's default view in Fill; every rowIndex taken by the row
        ''' methods is a position in this view, so it follows the view's sort and filter.
        ''' </summary>
        Dim _dv As New DataView
        Dim _srcFileName As String
        Dim _srcTableName As String
        ''' <summary>
        ''' Key columns come from the source table's schema, not from the Fill query, so they are
        ''' known even when the query result does not mark a key.
        ''' </summary>
        Dim _pkColsCount As Integer
        Dim _pkColsName() As String
        Dim _pkColsType() As Type
        ''' <summary>
        ''' Stays True until EditColsName is set; in auto mode every non-ReadOnly column of the
        ''' loaded table is a candidate for editing.
        ''' </summary>
        Dim _isEditColsAuto As Boolean = True
        ''' <summary>
        ''' The edit columns are computed by setupColsSchema and split into those in the primary key
        ''' and the rest, each with a parallel type array and a count.
        ''' </summary>
        Dim _editColsName() As String
        Dim _editPkColsName() As String
        Dim _editUnPkColsName() As String
        Dim _editPkColsType() As Type
        Dim _editUnPkColsType() As Type
        Dim _editPkColsCount As Integer
        Dim _editUnPkColsCount As Integer

        ''' <summary>
        ''' Only wires the four adapter commands and the helper command to the shared connection;
        ''' nothing touches the file until Fill.
        ''' </summary>
        Public Sub New(ByVal srcFileName As String, _
                        ByVal srcTableName As String)
            _srcFileName = srcFileName
            _srcTableName = srcTableName
            _connection.ConnectionString = JET_CONN_STR & _srcFileName
            _selectCommand.Connection = _connection
            _updateCommand.Connection = _connection
            _insertCommand.Connection = _connection
            _deleteCommand.Connection = _connection
            _dataAdapter.SelectCommand = _selectCommand
            _dataAdapter.UpdateCommand = _updateCommand
            _dataAdapter.InsertCommand = _insertCommand
            _dataAdapter.DeleteCommand = _deleteCommand
            _tempCommand.Connection = _connection
        End Sub

        Public ReadOnly Property SrcFileName() As String
            Get
                Return _srcFileName
            End Get
        End Property

        Public ReadOnly Property SrcTableName() As String
            Get
                Return _srcTableName
            End Get
        End Property

        ''' <summary>
        ''' Setting this before Fill limits which columns the generated commands write. It is read
        ''' only during Fill, so a later change has no effect until Fill runs again. After Fill the
        ''' getter returns the computed list, key columns first.
        ''' </summary>
        Public Property EditColsName() As String()
            Get
                Return _editColsName
            End Get
            Set(ByVal Value As String())
                _editColsName = Value
                _isEditColsAuto = False
            End Set
        End Property

        Public ReadOnly Property PrimaryKeyColsName() As String()
            Get
                Return _pkColsName
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing before Fill, since no table of that name exists yet.
        ''' </summary>
        Public ReadOnly Property Table() As DataTable
            Get
                Return _ds.Tables(TABLE_NAME)
            End Get
        End Property

        Public ReadOnly Property View() As DataView
            Get
                Return _ds.Tables(TABLE_NAME).DefaultView
            End Get
        End Property

        ''' <summary>
        ''' The steps run in a fixed order. FillSchema puts the primary key and the column flags on
        ''' the table, which Rows.Find and auto edit-column detection need. setupColsSchema then
        ''' fills the column arrays that the three command builders read. Any failure returns False.
        ''' </summary>
        Public Function Fill(ByVal sql As String) As Boolean
            _selectCommand.CommandText = sql
            Try
                _connection.Open()
                ' SchemaType.Mapped applies the adapter's table mappings; the key it sets makes
                ' later Fill calls merge rows by key instead of appending copies.
                _dataAdapter.FillSchema(_ds, SchemaType.Mapped, TABLE_NAME)
                _dataAdapter.Fill(_ds, TABLE_NAME)
                _connection.Close()
            Catch
                _connection.Close()
                Return False
            End Try
            ' A schema failure returns False before the commands are rebuilt, so they keep
            ' whatever text an earlier Fill gave them.
            Try
                setupColsSchema()
            Catch
                Return False
            End Try
            setupUpdateCommand()
            setupInsertCommand()
            setupDeleteCommand()
            _dv = _ds.Tables(TABLE_NAME).DefaultView
            Return True
        End Function

        ''' <summary>
        ''' Reruns the last Fill query into the same table. With the primary key in place, incoming
        ''' rows overwrite local rows with the same key, and rows no longer at the source stay in
        ''' the table.
        ''' </summary>
        Public Function Refill() As Boolean
            Try
                _connection.Open()
                _dataAdapter.Fill(_ds, TABLE_NAME)
                _connection.Close()
                Return True
            Catch
                _connection.Close()
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Removes all local rows without touching the database; returns False when the table does
        ''' not exist yet, as before Fill.
        ''' </summary>
        Public Function Clear() As Boolean
            Try
                _ds.Tables(TABLE_NAME).Clear()
                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Sends every pending change through the generated commands with no source comparison. The
        ''' adapter accepts each row it sends, so after a failure part of the batch may already be
        ''' written and accepted.
        ''' </summary>
        Public Function Update() As Boolean
            Try
                _connection.Open()
                _dataAdapter.Update(_ds.Tables(TABLE_NAME))
                _connection.Close()
                Return True
            Catch
                _connection.Close()
                Return False
            End Try
        End Function

        ''' <summary>
        ''' This method and the next two pass only rows in one state, so deletions, edits and
        ''' additions can be sent separately and in a chosen order.
        ''' </summary>
        Public Function UpdateDeleted() As Boolean
            Try
                _connection.Open()
                _dataAdapter.Update(_ds.Tables(TABLE_NAME _
                    ).Select(Nothing, Nothing, DataViewRowState.Deleted))
                _connection.Close()
                Return True
            Catch
                _connection.Close()
                Return False
            End Try
        End Function

        Public Function UpdateModifiedCurrent() As Boolean
            Try
                _connection.Open()
                _dataAdapter.Update(_ds.Tables(TABLE_NAME _
                    ).Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
                _connection.Close()
                Return True
            Catch
                _connection.Close()
                Return False
            End Try
        End Function

        Public Function UpdateAdded() As Boolean
            Try
                _connection.Open()
                _dataAdapter.Update(_ds.Tables(TABLE_NAME _
                    ).Select(Nothing, Nothing, DataViewRowState.Added))
                _connection.Close()
                Return True
            Catch
                _connection.Close()
                Return False
            End Try
        End Function

        ''' <summary>
        ''' rowIndex is a position in _dv and is turned into key values first.
        ''' </summary>
        Public Function GetDataRow(ByVal rowIndex As Integer) As DataRow
            Return GetDataRow(GetPrimaryKeyColsValue(rowIndex))
        End Function

        ''' <summary>
        ''' Find relies on the primary key that FillSchema set and returns Nothing when no row has
        ''' these values.
        ''' </summary>
        Public Function GetDataRow(ByVal primaryKeyColsValue As Object()) As DataRow
            Return _ds.Tables(TABLE_NAME _
                ).Rows.Find(primaryKeyColsValue)
        End Function

        Public Function GetRowState(ByVal rowIndex As Integer) As AwRowState
            Return GetRowState(GetPrimaryKeyColsValue(rowIndex))
        End Function

        ''' <summary>
        ''' The key array must hold one value per primary key column, in the order of
        ''' PrimaryKeyColsName; otherwise a plain Exception is thrown. Each DataRowState maps to the
        ''' AwRowState of the same name, and a key with no local row gives Failed.
        ''' </summary>
        Public Function GetRowState(ByVal primaryKeyColsValue As Object()) _
            As AwRowState
            If primaryKeyColsValue.Length <> _pkColsName.Length Then
                Dim errMsg As String = "Error : Array length is not right.    "
                Throw New Exception(errMsg)
            End If
            Dim oRow As DataRow
            oRow = _ds.Tables(TABLE_NAME _
                ).Rows.Find(primaryKeyColsValue)
            If oRow Is Nothing Then
                Return AwRowState.Failed
            End If
            Select Case oRow.RowState
                Case DataRowState.Added
                    Return AwRowState.Added
                Case DataRowState.Deleted
                    Return AwRowState.Deleted
                Case DataRowState.Detached
                    Return AwRowState.Detached
                Case DataRowState.Modified
                    Return AwRowState.Modified
                Case DataRowState.Unchanged
                    Return AwRowState.Unchanged
                Case Else
                    Return AwRowState.Failed
            End Select
        End Function

        Public Function GetSrcRowState(ByVal rowIndex As Integer _
            ) As AwSrcRowState
            Return GetSrcRowState(GetPrimaryKeyColsValue(rowIndex))
        End Function

        ''' <summary>
        ''' Compares the values the row had when loaded with the row now in the database, to tell
        ''' whether the source changed since then. Example: Name was loaded as "A" and edited
        ''' locally to "B". If the database still holds "A" the result is Unchanged; if it holds "C"
        ''' it is Modified; if no row has the loaded key it is Deleted.
        ''' </summary>
        Public Function GetSrcRowState(ByVal primaryKeyColsValue As Object() _
            ) As AwSrcRowState
            If primaryKeyColsValue.Length <> _pkColsName.Length Then
                Dim errMsg As String = "Error : Array length is not right.    "
                Throw New Exception(errMsg)
            End If
            Dim oRow As DataRow
            oRow = _ds.Tables(TABLE_NAME _
                ).Rows.Find(primaryKeyColsValue)
            If oRow Is Nothing Then
                Return AwSrcRowState.Failed
            End If
            If oRow.RowState = DataRowState.Added Then  ' Newly added row, not yet in the source
                Return AwSrcRowState.NotAdded
            End If
            Dim i As Integer
            Dim rowOriginal As DataRow
            Dim rowCurrent As DataRow
            ' Scratch rows from NewRow are never added to the table; they only hold values by
            ' column name with the table's column types.
            rowCurrent = _dv.Table.NewRow
            rowOriginal = _dv.Table.NewRow
            ' rowOriginal takes the current values of the non-key edit columns.
            For i = 0 To _editUnPkColsName.Length - 1
                rowOriginal(_editUnPkColsName(i)) = _
                    oRow(_editUnPkColsName(i))
            Next
            ' The values last loaded are oRow's original version, to be compared with the
            ' database; the pending edits, key columns included, stay in oRow.
            For i = 0 To _editUnPkColsName.Length - 1
                ' Reading the Original version throws for a row that has none; the Added check
                ' above keeps such rows from reaching this point.
                rowCurrent(_editUnPkColsName(i)) = _
                    oRow(_editUnPkColsName(i), DataRowVersion.Original)
                If _dv.Table.Columns(_editUnPkColsName(i)).ReadOnly = False Then
                    ' Only differing values are written back.
                    If Not ( _
                        oRow(_editUnPkColsName(i)).Equals( _
                        rowOriginal(_editUnPkColsName(i)) _
                        ) _
                        ) Then
                        oRow(_editUnPkColsName(i)) = _
                            rowOriginal(_editUnPkColsName(i))
                    End If
                End If
            Next
            oRow.EndEdit()
            ' Result codes: 0 when all compared values are equal, 1 when some value differs, 2
            ' when there is no source row, 3 when a read failed. They are mapped to AwSrcRowState
            ' at the end.
            Dim rowState As Integer = 0
            Dim oRowSrc As DataRow
            oRowSrc = _dv.Table.NewRow
            Dim sql As String
            Dim sqlWhere As String
            sql = ""
            sqlWhere = ""
            _tempCommand.Parameters.Clear()
            ' The WHERE clause names every primary key column, bound to the Original key values,
            ' so a key edited locally still finds the row as it was loaded. OleDb fills ? markers
            ' by position, so parameters are added in marker order, as in "[ID] = ? AND [Seq] =
            ' ?".
            For i = 0 To _pkColsName.Length - 1
                If sqlWhere = "" Then
                    sqlWhere += _
                        "[" & _pkColsName(i) & "]" & _
                        " = ?"
                Else
                    sqlWhere += _
                        " AND " & _
                        "[" & _pkColsName(i) & "]" & _
                        " = ?"
                End If
                _tempCommand.Parameters.AddWithValue( _
                    "@" & _pkColsName(i), _
                    oRow(_pkColsName(i), DataRowVersion.Original) _
                    )
            Next
            sql += "SELECT * FROM " & _srcTableName & " "
            sql += "WHERE " & sqlWhere
            _tempCommand.CommandText = sql
            Dim reader As OleDbDataReader
            Try
                _connection.Open()
                reader = _tempCommand.ExecuteReader
            Catch
                _connection.Close()
                Return AwSrcRowState.Failed
            End Try

            ' Each non-key edit column is compared with Equals on the boxed values, so two DBNull
            ' values count as equal; one differing column is enough for Modified.
            If reader.Read Then
                Try
                    For i = 0 To _editUnPkColsName.Length - 1
                        oRowSrc(_editUnPkColsName(i)) = _
                            reader(_editUnPkColsName(i))
                        If Not rowCurrent(_editUnPkColsName(i)).Equals( _
                            reader(_editUnPkColsName(i)) _
                            ) Then
                            rowState = 1
                        End If
                    Next
                Catch
                    ' A missing column or a failed read ends the comparison with code 3, which
                    ' becomes Failed.
                    rowState = 3
                End Try
            Else
                rowState = 2
            End If
            ' The reader and connection close on every path past the query, so DeleteRow and
            ' UpdateRow can open the connection again right after calling this.
            reader.Close()
            _connection.Close()

            Select Case rowState
                Case 0
                    Return AwSrcRowState.Unchanged
                Case 1
                    Return AwSrcRowState.Modified
                Case 2
                    Return AwSrcRowState.Deleted
                Case Else
                    Return AwSrcRowState.Failed
            End Select
        End Function

        ''' <summary>
        ''' Builds a row from parallel name and value arrays; columns that are not named keep their
        ''' defaults. A duplicate or missing key, an unknown column name or a value of the wrong
        ''' type makes the assignment or Rows.Add throw, which returns False with nothing added.
        ''' </summary>
        Public Function AddNewRow(ByVal colsName() As String, _
            ByVal colsValue() As Object, _
            ByVal update As Boolean _
        ) As Boolean
            If colsName.Length <> colsValue.Length Then
                Dim errMsg As String = "Error : Array length is not right.    "
                Throw New Exception(errMsg)
            End If
            Try
                Dim oRow As DataRow
                oRow = _dv.Table.NewRow
                Dim i As Integer
                For i = 0 To colsName.Length - 1
                    oRow(colsName(i)) = colsValue(i)
                Next
                oRow.EndEdit()
                _dv.Table.Rows.Add(oRow)
                ' UpdateAdded sends every row in Added state, not only this one.
                If update Then
                    Return UpdateAdded()
                End If
                Return True
            Catch
                Return False
            End Try
        End Function

        Public Function DeleteRow(ByVal rowIndex As Integer, _
            ByVal update As Boolean) As AwDeleteRowResult
            Return DeleteRow(GetPrimaryKeyColsValue(rowIndex), update)
        End Function

        ''' <summary>
        ''' Checks the source before deleting, so a row changed at the source is not removed.
        ''' Unchanged deletes locally and, when update is True, sends only this row. NotAdded
        ''' discards a row never written. Deleted drops only the local copy. Modified returns
        ''' ConflictSrcModified and leaves the row as it is.
        ''' </summary>
        Public Function DeleteRow(ByVal primaryKeyColsValue As Object(), _
            ByVal update As Boolean) As AwDeleteRowResult

            If primaryKeyColsValue.Length <> _pkColsName.Length Then
                Dim errMsg As String = "Error : Array length is not right.    "
                Throw New Exception(errMsg)
            End If

            Dim oRow As DataRow
            oRow = _ds.Tables(TABLE_NAME _
                    ).Rows.Find(primaryKeyColsValue)
            If oRow Is Nothing Then
                Return AwDeleteRowResult.Failed
            End If
            Select Case GetSrcRowState(primaryKeyColsValue)
                Case AwSrcRowState.Unchanged
                    oRow.Delete()
                    If update Then
                        ' Only this row is sent. If it fails, the row stays marked Deleted locally.
                        Try
                            _connection.Open()
                            _dataAdapter.Update(New DataRow() {oRow})
                            _connection.Close()
                            Return AwDeleteRowResult.Succeeded
                        Catch
                            _connection.Close()
                            Return AwDeleteRowResult.Failed
                        End Try
                    Else
                        Return AwDeleteRowResult.Succeeded
                    End If
                Case AwSrcRowState.NotAdded
                    ' RejectChanges on an Added row removes it from the table, so nothing is sent.
                    oRow.RejectChanges()
                    Return AwDeleteRowResult.Succeeded
                Case AwSrcRowState.Deleted
                    oRow.Delete()
                    ' AcceptChanges after Delete removes the row locally without queuing a DELETE,
                    ' since the source row is already gone.
                    oRow.AcceptChanges()
                    Return AwDeleteRowResult.Succeeded
                Case AwSrcRowState.Modified
                    Return AwDeleteRowResult.ConflictSrcModified
                Case AwSrcRowState.Failed
                    Return AwDeleteRowResult.Failed
                Case Else
                    Return AwDeleteRowResult.Failed
            End Select
        End Function

        Public Function UpdateRow(ByVal rowIndex As Integer) As AwUpdateRowResult
            Return UpdateRow(GetPrimaryKeyColsValue(rowIndex))
        End Function

        ''' <summary>
        ''' Sends one edited row only when the source row still holds the values loaded. A local row
        ''' that is Unchanged returns at once with no query. An Added row gets NotAdded from
        ''' GetSrcRowState and so returns Failed here; new rows go through AddNewRow or UpdateAdded.
        ''' </summary>
        Public Function UpdateRow(ByVal primaryKeyColsValue As Object()) _
            As AwUpdateRowResult
            If primaryKeyColsValue.Length <> _pkColsName.Length Then
                Dim errMsg As String = "Error : Array length is not right.    "
                Throw New Exception(errMsg)
            End If
            Dim oRow As DataRow
            oRow = _ds.Tables(TABLE_NAME _
                ).Rows.Find(primaryKeyColsValue)
            If oRow Is Nothing Then
                Return AwUpdateRowResult.Failed
            End If
            If oRow.RowState = DataRowState.Unchanged Then
                Return AwUpdateRowResult.Unchanged
            End If
            Dim rst As AwSrcRowState = GetSrcRowState(primaryKeyColsValue)
            Select Case rst
                Case AwSrcRowState.Unchanged
                    Try
                        _connection.Open()
                        ' The generated UPDATE writes the edit columns and matches on the Original
                        ' key; the adapter accepts the row on success.
                        _dataAdapter.Update(New DataRow() {oRow})
                        _connection.Close()
                        Return AwUpdateRowResult.Succeeded
                    Catch
                        _connection.Close()
                        Return AwUpdateRowResult.Failed
                    End Try
                Case AwSrcRowState.Modified
                    Return AwUpdateRowResult.ConflictSrcModified
                Case AwSrcRowState.Deleted
                    Return AwUpdateRowResult.ConflictSrcDeleted
                Case Else
                    Return AwUpdateRowResult.Failed
            End Select
        End Function

        Public Function RefreshRow(ByVal rowIndex As Integer) As AwRefreshRowResult
            Return RefreshRow(GetPrimaryKeyColsValue(rowIndex))
        End Function

        ''' <summary>
        ''' Replaces the local row's editable non-key values with those now in the database and
        ''' accepts them. Local edits to those columns are discarded and the row becomes Unchanged,
        ''' while key columns are not copied. A missing source row returns SrcDeleted and leaves the
        ''' local row untouched.
        ''' </summary>
        Public Function RefreshRow(ByVal primaryKeyColsValue As Object()) _
            As AwRefreshRowResult
            If primaryKeyColsValue.Length <> _pkColsName.Length Then
                Dim errMsg As String = "Error : Array length is not right.    "
                Throw New Exception(errMsg)
            End If
            Dim oRow As DataRow
            oRow = _ds.Tables(TABLE_NAME _
                ).Rows.Find(primaryKeyColsValue)
            If oRow Is Nothing Then
                Return AwRefreshRowResult.Failed
            End If

            Dim i As Integer
            Dim sql As String
            Dim sqlWhere As String
            sql = ""
            sqlWhere = ""
            _tempCommand.Parameters.Clear()
            ' Unlike GetSrcRowState, the key parameters use the row's current values, so a key
            ' edited locally is looked up under its new value.
            For i = 0 To _pkColsName.Length - 1
                If sqlWhere = "" Then
                    sqlWhere += _
                        "[" & _pkColsName(i) & "]" & _
                        " = ?"
                Else
                    sqlWhere += _
                        " AND " & _
                        "[" & _pkColsName(i) & "]" & _
                        " = ?"
                End If
                _tempCommand.Parameters.AddWithValue( _
                    "@" & _pkColsName(i), _
                    oRow(_pkColsName(i)) _
                    )
            Next
            sql += "SELECT * FROM " & _srcTableName & " "
            sql += "WHERE " & sqlWhere
            _tempCommand.CommandText = sql
            Dim reader As OleDbDataReader
            Try
                _connection.Open()
                reader = _tempCommand.ExecuteReader
            Catch
                _connection.Close()
                Return AwRefreshRowResult.Failed
            End Try

            If reader.Read Then
                Try
                    For i = 0 To _editUnPkColsName.Length - 1
                        ' ReadOnly columns are skipped, since assigning to them would throw.
                        If _dv.Table.Columns(_editUnPkColsName(i)).ReadOnly = False Then
                            oRow(_editUnPkColsName(i)) = _
                                reader(_editUnPkColsName(i))
                        End If
                    Next
                    oRow.EndEdit()
                    ' AcceptChanges makes the fetched values the row's Original version, so a
                    ' later GetSrcRowState compares against them.
                    oRow.AcceptChanges()
                    reader.Close()
                    _connection.Close()
                    Return AwRefreshRowResult.Succeeded
                Catch
                    reader.Close()
                    _connection.Close()
                    Return AwRefreshRowResult.Failed
                End Try
            Else
                reader.Close()
                _connection.Close()
                Return AwRefreshRowResult.SrcDeleted
            End If
        End Function

        ''' <summary>
        ''' Reads the key values of the row at a DataView position in the order of
        ''' PrimaryKeyColsName, giving the array form the key-based overloads expect. Example: with
        ''' keys ID and Seq, a view row holding 7 and 2 gives {7, 2}.
        ''' </summary>
        Public Function GetPrimaryKeyColsValue(ByVal rowIndex As Integer _
            ) As Object()
            Dim keyNum As Integer = _pkColsName.Length
            Dim values(keyNum - 1) As Object
            If Not _dv(rowIndex) Is Nothing Then
                Dim l As Integer
                For l = 0 To keyNum - 1
                    values(l) = _
                        _dv(rowIndex)(_pkColsName(l))
                Next
                Return values
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Linear search of the view. For each row it counts the key columns whose value Equals the
        ''' given one, and it returns the first position where all match, or -1. Equals on boxed
        ''' values is type-strict, so an Integer 5 does not match a stored Long 5.
        ''' </summary>
        Public Function GetRowIndex(ByVal primaryKeyColsValue As Object()) As Integer
            If primaryKeyColsValue.Length <> _pkColsName.Length Then
                Dim errMsg As String = "Error : Array length is not right.    "
                Throw New Exception(errMsg)
            End If
            Dim k As Integer
            Dim l As Integer
            Dim n As Integer
            n = -1
            For k = 0 To _dv.Count - 1
                l = 0
                For m As Integer = 0 To _pkColsName.Length - 1
                    If _dv(k)(_pkColsName(m)).Equals( _
                        primaryKeyColsValue(m) _
                        ) Then
                        l += 1
                    End If
                Next
                If l = _pkColsName.Length Then
                    n = k
                    Exit For
                End If
            Next
            Return n
        End Function

        ''' <summary>
        ''' Builds UPDATE text whose SET list holds the key edit columns, then the non-key edit
        ''' columns, and whose WHERE clause names every source key column. Example: with key ID and
        ''' edit columns ID and Name on table T, the text is "UPDATE T SET [ID] = ? , [Name] = ?
        ''' WHERE ([ID] = ?) ". Parameters are added in the same three groups because OleDb fills ?
        ''' markers by position.
        ''' </summary>
        Private Sub setupUpdateCommand()
            Dim sqlPk As String
            Dim sqlUnPk As String
            Dim sqlUpdate As String
            Dim k As Integer
            sqlPk = ""
            sqlUnPk = ""
            sqlUpdate = ""
            Dim oParam As OleDbParameter
            For k = 0 To _editPkColsCount - 1
                If sqlPk <> "" Then
                    sqlPk += ", "
                End If
                sqlPk += "[" & _editPkColsName(k) & "] = ? "
            Next
            For k = 0 To _editUnPkColsCount - 1
                If sqlPk <> "" Then
                    sqlPk += ", "
                End If
                sqlPk += "[" & _editUnPkColsName(k) & "] = ? "
            Next
            For k = 0 To _pkColsCount - 1
                If sqlUnPk <> "" Then
                    sqlUnPk += "AND "
                End If
                sqlUnPk += "([" & _pkColsName(k) & "] = ?) "
            Next
            sqlUpdate = "UPDATE " & _srcTableName & " SET " & _
                sqlPk & _
                "WHERE " & _
                sqlUnPk
            _updateCommand.CommandText = sqlUpdate
            _updateCommand.Parameters.Clear()
            For k = 0 To _editPkColsCount - 1
                ' The value given here is only the column's Type; at update time the adapter
                ' overwrites each parameter's value from its SourceColumn.
                oParam = _dataAdapter.UpdateCommand.Parameters.AddWithValue( _
                    "@" & _editPkColsName(k), _
                    _editPkColsType(k) _
                    )
                oParam.SourceColumn = _editPkColsName(k)
            Next
            For k = 0 To _editUnPkColsCount - 1
                oParam = _dataAdapter.UpdateCommand.Parameters.AddWithValue( _
                    "@" & _editUnPkColsName(k), _
                    _editUnPkColsType(k) _
                    )
                oParam.SourceColumn = _editUnPkColsName(k)
            Next
            For k = 0 To _pkColsCount - 1
                oParam = _dataAdapter.UpdateCommand.Parameters.AddWithValue( _
                    "@" & _pkColsName(k), _
                    _pkColsType(k) _
                    )
                oParam.SourceColumn = _pkColsName(k)
                ' The WHERE keys use the Original version, so a row whose key was edited is
                ' matched under the key it was loaded with.
                oParam.SourceVersion = DataRowVersion.Original
            Next
        End Sub

        ''' <summary>
        ''' The INSERT lists every source key column, whether or not it is an edit column, then the
        ''' non-key edit columns, each with one ? marker, and parameters follow the same order.
        ''' Example: "INSERT INTO T ([ID] , [Name] ) VALUES (? , ? )".
        ''' </summary>
        Private Sub setupInsertCommand()
            Dim sqlCol As String
            Dim sqlVal As String
            Dim sqlInsert As String
            Dim k As Integer
            sqlCol = ""
            sqlVal = ""
            sqlInsert = ""
            Dim oParam As OleDbParameter
            For k = 0 To _pkColsCount - 1
                If sqlCol <> "" Then
                    sqlCol += ", "
                End If
                sqlCol += "[" & _pkColsName(k) & "] "
                If sqlVal <> "" Then
                    sqlVal += ", "
                End If
                sqlVal += "? "
            Next
            For k = 0 To _editUnPkColsCount - 1
                If sqlCol <> "" Then
                    sqlCol += ", "
                End If
                sqlCol += "[" & _editUnPkColsName(k) & "] "
                If sqlVal <> "" Then
                    sqlVal += ", "
                End If
                sqlVal += "? "
            Next
            sqlInsert = "INSERT INTO " & _srcTableName & _
                " (" & sqlCol & ") "
            sqlInsert += "VALUES (" & sqlVal & ")"
            _insertCommand.CommandText = sqlInsert
            _insertCommand.Parameters.Clear()
            For k = 0 To _pkColsCount - 1
                oParam = _dataAdapter.InsertCommand.Parameters.AddWithValue( _
                    "@_" & _pkColsName(k), _
                    _pkColsType(k) _
                    )
                oParam.SourceColumn = _pkColsName(k)
            Next
            For k = 0 To _editUnPkColsCount - 1
                oParam = _dataAdapter.InsertCommand.Parameters.AddWithValue( _
                    "@_" & _editUnPkColsName(k), _
                    _editUnPkColsType(k) _
                    )
                oParam.SourceColumn = _editUnPkColsName(k)
            Next

        End Sub

        ''' <summary>
        ''' The DELETE matches on every source key column bound to the Original version, the only
        ''' version a deleted row still has.
        ''' </summary>
        Private Sub setupDeleteCommand()
            Dim sqlPk As String
            Dim sqlDelete As String
            Dim k As Integer
            sqlPk = ""
            sqlDelete = ""
            Dim oParam As OleDbParameter
            For k = 0 To _pkColsCount - 1
                If sqlPk <> "" Then
                    sqlPk += "AND "
                End If
                sqlPk += "([" & _pkColsName(k) & "] = ?) "
            Next
            sqlDelete = "DELETE FROM " & _srcTableName & _
                " WHERE " & sqlPk
            _deleteCommand.CommandText = sqlDelete
            _deleteCommand.Parameters.Clear()
            For k = 0 To _pkColsCount - 1
                oParam = _dataAdapter.DeleteCommand.Parameters.AddWithValue( _
                    "@_" & _pkColsName(k), _
                    _pkColsType(k) _
                    )
                oParam.SourceColumn = _pkColsName(k)
                oParam.SourceVersion = DataRowVersion.Original
            Next

        End Sub

        ''' <summary>
        ''' Reads the schema of the whole source table, not of the Fill query, to learn its primary
        ''' key. It then picks edit columns from the loaded table: non-ReadOnly columns in auto
        ''' mode, or the names in EditColsName otherwise. Only columns the source table also has are
        ''' kept, split into key and non-key lists. Errors are rethrown after closing the
        ''' connection, and Fill reports them as False.
        ''' </summary>
        Private Sub setupColsSchema()
            Dim dtDest As DataTable
            dtDest = _ds.Tables(TABLE_NAME)

            Dim sql As String
            sql = "SELECT * FROM " & _srcTableName
            _tempCommand.CommandText = sql
            _tempCommand.Parameters.Clear()
            _tempDataAdapter.SelectCommand = _tempCommand
            Dim dtSrc As New DataTable
            Try
                _connection.Open()
                ' FillSchema fetches no rows, only the columns and the key.
                _tempDataAdapter.FillSchema(dtSrc, SchemaType.Mapped)
                _connection.Close()
            Catch
                _connection.Close()
                Throw
            End Try

            Dim i, j As Integer

            Dim srcColsName(dtSrc.Columns.Count - 1) As String
            For i = 0 To dtSrc.Columns.Count - 1
                srcColsName(i) = dtSrc.Columns(i).ColumnName
            Next
            Dim dcSrcPk() As DataColumn
            dcSrcPk = dtSrc.PrimaryKey
            Dim srcColsPkName(dcSrcPk.Length - 1) As String
            Dim srcColsPkType(dcSrcPk.Length - 1) As Type
            For i = 0 To dcSrcPk.Length - 1
                srcColsPkName(i) = dcSrcPk(i).ColumnName
                srcColsPkType(i) = dcSrcPk(i).DataType
            Next
            _pkColsName = srcColsPkName
            _pkColsType = srcColsPkType
            _pkColsCount = _pkColsName.Length


            Dim oCol As DataColumn
            ' The work arrays are sized for every loaded column and trimmed to the real counts
            ' afterwards.
            Dim editPkColsName(dtDest.Columns.Count - 1) As String
            Dim editPkColsType(dtDest.Columns.Count - 1) As Type
            Dim editUnPkColsName(dtDest.Columns.Count - 1) As String
            Dim editUnPkColsType(dtDest.Columns.Count - 1) As Type
            oCol = New DataColumn
            Dim editPkColsCount As Integer = 0
            Dim editUnPkColsCount As Integer = 0
            For i = 0 To dtDest.Columns.Count - 1
                Dim processCol As Boolean = False
                Dim pkCol As Boolean = False
                Dim m As Integer
                oCol = dtDest.Columns(i)
                If _isEditColsAuto Then
                    If Not oCol.ReadOnly Then
                        processCol = True
                    End If
                Else
                    For m = 0 To _editColsName.Length - 1
                        If _editColsName(m) = oCol.ColumnName Then
                            processCol = True
                            Exit For
                        End If
                    Next
                End If
                ' Columns of the query result that are not in the source table, such as computed
                ' or joined ones, are dropped, since the generated commands could not write them.
                If processCol Then
                    processCol = False
                    For m = 0 To srcColsName.Length - 1
                        If srcColsName(m) = oCol.ColumnName Then
                            processCol = True
                            Exit For
                        End If
                    Next
                End If

                If processCol Then
                    For m = 0 To srcColsPkName.Length - 1
                        If srcColsPkName(m) = oCol.ColumnName Then
                            pkCol = True
                            Exit For
                        End If
                    Next
                    If pkCol Then
                        editPkColsName(editPkColsCount) = oCol.ColumnName
                        editPkColsType(editPkColsCount) = oCol.DataType
                        editPkColsCount += 1
                    Else
                        editUnPkColsName(editUnPkColsCount) = oCol.ColumnName
                        editUnPkColsType(editUnPkColsCount) = oCol.DataType
                        editUnPkColsCount += 1
                    End If
                End If
            Next
            _editPkColsCount = editPkColsCount
            _editUnPkColsCount = editUnPkColsCount
            ' With a count of zero, ReDim to -1 leaves an empty array, so the command builders'
            ' loops run zero times.
            ReDim _editPkColsName(editPkColsCount - 1)
            ReDim _editPkColsType(editPkColsCount - 1)
            For j = 0 To editPkColsCount - 1
                _editPkColsName(j) = editPkColsName(j)
                _editPkColsType(j) = editPkColsType(j)
            Next
            ReDim _editUnPkColsName(editUnPkColsCount - 1)
            ReDim _editUnPkColsType(editUnPkColsCount - 1)
            For j = 0 To editUnPkColsCount - 1
                _editUnPkColsName(j) = editUnPkColsName(j)
                _editUnPkColsType(j) = editUnPkColsType(j)
            Next
            ' _editColsName is written directly rather than through the property, so auto mode
            ' stays on and the next Fill recomputes the list from the column flags.
            ReDim _editColsName(editPkColsCount + editUnPkColsCount - 1)
            For i = 0 To editPkColsCount - 1
                _editColsName(i) = editPkColsName(i)
            Next
            For i = 0 To editUnPkColsCount - 1
                _editColsName(editPkColsCount + i) = editUnPkColsName(i)
            Next
        End Sub

    End Class
End Namespace
