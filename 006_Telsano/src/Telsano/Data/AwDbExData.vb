Imports System.Data.OleDb

Namespace Telsano.Data
Public Class AwDbExData

#Region "Shared Methods & Members"

    ''' <summary>
    ''' This is the name of the table inside the local DataSet, not the name of the source table.
    ''' </summary>
    Private Const TABLE_NAME As String = "DataTable"
    ''' <summary>
    ''' The Jet 4.0 OLE DB provider exists only for 32-bit processes, so the application must run as
    ''' 32-bit.
    ''' </summary>
    Private Const JET_CONN_STR As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="

#End Region

#Region "Private Methods & Members"

    Private _dataAdapter As New OleDbDataAdapter
    Private _connection As New OleDbConnection
    Private _selectCommand As New OleDbCommand
    Private _updateCommand As New OleDbCommand
    Private _insertCommand As New OleDbCommand
    Private _deleteCommand As New OleDbCommand

    ''' <summary>
    ''' This adapter and command are shared by the schema read, the source-state check and the
    ''' refresh. Each use replaces the command text and clears the parameters first.
    ''' </summary>
    Private _tempDataAdapter As New OleDbDataAdapter
    Private _tempCommand As New OleDbCommand

    Private _ds As New DataSet
    Private _dv As New DataView

    Private _srcFileName As String
    Private _srcTableName As String

    Private _pkColsCount As Integer
    Private _pkColsName() As String
    Private _pkColsType() As Type

    Private _isEditColsAuto As Boolean = True
    Private _editColsName() As String
    Private _editPkColsName() As String
    Private _editUnPkColsName() As String
    Private _editPkColsType() As Type
    Private _editUnPkColsType() As Type
    Private _editPkColsCount As Integer
    Private _editUnPkColsCount As Integer

    ' PrivateMethod : setupUpdateCommand ()
    ' Action        : Setup update command, required for update data.
    ' Parameter     : ( None )
    ' Return Value  : ( None )
    Private Sub setupUpdateCommand()
        Dim colsParms As String = ""
        Dim valuesParms As String = ""
        Dim updateCmd As String = ""
        Dim i As Integer

        For i = 0 To _editPkColsCount - 1
            If colsParms <> "" Then colsParms &= ", "
            colsParms &= "[" & _editPkColsName(i) & "] = ? "
        Next

        For i = 0 To _editUnPkColsCount - 1
            If colsParms <> "" Then colsParms &= ", "
            colsParms &= "[" & _editUnPkColsName(i) & "] = ? "
        Next

        For i = 0 To _pkColsCount - 1
            If valuesParms <> "" Then valuesParms &= "AND "
            valuesParms &= "([" & _pkColsName(i) & "] = ?) "
        Next

        ' Parameters are positional "?" markers, so the Add loops below must run in exactly this
        ' order: key SET values, then non-key SET values, then WHERE keys. For example, with key
        ' Id and editable Name and Price this builds "UPDATE T SET [Id] = ? , [Name] = ? , [Price]
        ' = ? WHERE ([Id] = ?) ", which takes four parameters.
        updateCmd = "UPDATE " & _srcTableName & " SET " & colsParms & "WHERE " & valuesParms
        _updateCommand.CommandText = updateCmd
        _updateCommand.Parameters.Clear()

        Dim tempParm As OleDbParameter

        For i = 0 To _editPkColsCount - 1
            tempParm = _dataAdapter.UpdateCommand.Parameters.Add( _
                "@" & _editPkColsName(i), _editPkColsType(i))
            tempParm.SourceColumn = _editPkColsName(i)
        Next

        For i = 0 To _editUnPkColsCount - 1
            tempParm = _dataAdapter.UpdateCommand.Parameters.Add( _
                "@" & _editUnPkColsName(i), _editUnPkColsType(i))
            tempParm.SourceColumn = _editUnPkColsName(i)
        Next

        For i = 0 To _pkColsCount - 1
            tempParm = _dataAdapter.UpdateCommand.Parameters.Add( _
                "@" & _pkColsName(i), _pkColsType(i))
            tempParm.SourceColumn = _pkColsName(i)
            ' The WHERE values come from the Original version, so a row whose key was edited still
            ' matches the stored record under its old key.
            tempParm.SourceVersion = DataRowVersion.Original
        Next

    End Sub

    ' PrivateMethod : setupInsertCommand ()
    ' Action        : Setup insert command, required for insert new data.
    ' Parameter     : ( None )
    ' Return Value  : ( None )
    Private Sub setupInsertCommand()
        Dim colsNameString As String = ""
        Dim valuesParmsString As String = ""
        Dim insertCmd As String = ""
        Dim i As Integer

        For i = 0 To _pkColsCount - 1
            If colsNameString <> "" Then colsNameString &= ", "
            colsNameString &= "[" & _pkColsName(i) & "] "

            If valuesParmsString <> "" Then valuesParmsString &= ", "
            valuesParmsString &= "? "
        Next

        For i = 0 To _editUnPkColsCount - 1
            If colsNameString <> "" Then colsNameString &= ", "
            colsNameString &= "[" & _editUnPkColsName(i) & "] "

            If valuesParmsString <> "" Then valuesParmsString &= ", "
            valuesParmsString &= "? "
        Next

        insertCmd = "INSERT INTO " & _srcTableName & " (" & colsNameString & ") "
        insertCmd &= "VALUES (" & valuesParmsString & ")"
        _insertCommand.CommandText = insertCmd
        _insertCommand.Parameters.Clear()

        Dim tempParm As OleDbParameter

        ' The order of these parameters matches the column list built above: all source key
        ' columns first, then the editable non-key columns.
        For i = 0 To _pkColsCount - 1
            tempParm = _dataAdapter.InsertCommand.Parameters.Add( _
                "@_" & _pkColsName(i), _pkColsType(i))
            tempParm.SourceColumn = _pkColsName(i)
        Next

        For i = 0 To _editUnPkColsCount - 1
            tempParm = _dataAdapter.InsertCommand.Parameters.Add( _
                "@_" & _editUnPkColsName(i), _editUnPkColsType(i))
            tempParm.SourceColumn = _editUnPkColsName(i)
        Next
    End Sub

    ' PrivateMethod : setupDeleteCommand ()
    ' Action        : Setup delete command, required for delete data.
    ' Parameter     : ( None )
    ' Return Value  : ( None )
    Private Sub setupDeleteCommand()
        Dim valuesParmString As String = ""
        Dim deleteCmd As String = ""
        Dim i As Integer

        For i = 0 To _pkColsCount - 1
            If valuesParmString <> "" Then valuesParmString &= "AND "
            valuesParmString &= "([" & _pkColsName(i) & "] = ?) "
        Next

        deleteCmd = "DELETE FROM " & _srcTableName & " WHERE " & valuesParmString
        _deleteCommand.CommandText = deleteCmd
        _deleteCommand.Parameters.Clear()

        Dim tempParm As OleDbParameter

        For i = 0 To _pkColsCount - 1
            tempParm = _dataAdapter.DeleteCommand.Parameters.Add( _
                "@_" & _pkColsName(i), _pkColsType(i))
            tempParm.SourceColumn = _pkColsName(i)
            ' Deleted rows expose only their Original values, so the key must be read from that
            ' version.
            tempParm.SourceVersion = DataRowVersion.Original
        Next
    End Sub

    ' PrivateMethod : setupColsSchema ()
    ' Action        : Setup schema of Cols (Cols Name, Cols Type).
    ' Parameter     : ( None )
    ' Return Value  : ( None )
    Private Sub setupColsSchema()
        Dim ds As DataTable = _ds.Tables(TABLE_NAME)
        Dim srcDs As DataTable
        Dim editPkColsName, editUnPkColsName As String()

        Dim editPkColsType, editUnPkColsType As Type()
        Dim destColsCmd As String
        Dim editPkColsIndex, editUnPkColsIndex As Integer

        destColsCmd = "SELECT * FROM " & _srcTableName
        _tempCommand.CommandText = destColsCmd
        _tempCommand.Parameters.Clear()
        _tempDataAdapter.SelectCommand = _tempCommand
        srcDs = New DataTable

        Try
            ' To connect the source data base.
            _connection.Open()
            ' The schema comes from SELECT * on the whole source table, because the SQL passed to
            ' Fill may rename, join or omit columns. A failed read goes on to Fill, which then
            ' returns False.
            _tempDataAdapter.FillSchema(srcDs, SchemaType.Mapped)
            _connection.Close()
        Catch
            _connection.Close()
            Throw
        End Try

        Dim srcColsName(srcDs.Columns.Count - 1) As String
        Dim i As Integer
        For i = 0 To srcDs.Columns.Count - 1
            srcColsName(i) = srcDs.Columns(i).ColumnName
        Next

        Dim srcPkCols As DataColumn() = srcDs.PrimaryKey
        Dim srcPkColsName(srcPkCols.Length - 1) As String
        Dim srcPkColsType(srcPkCols.Length - 1) As Type

        For i = 0 To srcPkCols.Length - 1
            srcPkColsName(i) = srcPkCols(i).ColumnName
            srcPkColsType(i) = srcPkCols(i).DataType
        Next

        _pkColsName = srcPkColsName
        _pkColsType = srcPkColsType
        _pkColsCount = _pkColsName.Length

        ' These working arrays are sized to the worst case, where every loaded column is editable.
        ' They are trimmed below to the counts actually found.
        ReDim editPkColsName(ds.Columns.Count - 1), editPkColsType(ds.Columns.Count - 1), _
            editUnPkColsName(ds.Columns.Count - 1), editUnPkColsType(ds.Columns.Count - 1)

        Dim srcPkColFlag, destColFlag As Boolean
        Dim tempCol As New DataColumn

        editPkColsIndex = 0
        editUnPkColsIndex = 0

        Dim j As Integer
        For i = 0 To ds.Columns.Count - 1
            srcPkColFlag = False
            destColFlag = False
            tempCol = ds.Columns(i)

            ' A column is editable only if it is chosen (not ReadOnly in auto mode, or listed in
            ' EditColsName) and also exists in the source table. Here srcPkColFlag carries that
            ' combined answer, not key membership.
            If _isEditColsAuto = True Then
                If tempCol.ReadOnly = False Then
                    srcPkColFlag = True
                End If
            Else
                For j = 0 To _editColsName.Length - 1
                    If _editColsName(j) = tempCol.ColumnName Then
                        srcPkColFlag = True
                        Exit For
                    End If
                Next
            End If

            If srcPkColFlag = True Then
                srcPkColFlag = False

                For j = 0 To srcColsName.Length - 1
                    If srcColsName(j) = tempCol.ColumnName Then
                        srcPkColFlag = True
                        Exit For
                    End If
                Next
            End If

            If srcPkColFlag = True Then

                For j = 0 To srcPkColsName.Length - 1
                    If srcPkColsName(j) = tempCol.ColumnName Then
                        destColFlag = True
                        Exit For
                    End If
                Next

                If destColFlag = True Then
                    editPkColsName(editPkColsIndex) = tempCol.ColumnName
                    editPkColsType(editPkColsIndex) = tempCol.DataType
                    editPkColsIndex += 1
                Else
                    editUnPkColsName(editUnPkColsIndex) = tempCol.ColumnName
                    editUnPkColsType(editUnPkColsIndex) = tempCol.DataType
                    editUnPkColsIndex += 1
                End If

            End If
        Next

        _editPkColsCount = editPkColsIndex
        _editUnPkColsCount = editUnPkColsIndex

        ' With a count of zero, ReDim to -1 gives an empty array. The loops over it then simply do
        ' not run.
        ReDim _editPkColsName(_editPkColsCount - 1), _editPkColsType(_editPkColsCount - 1)

        For i = 0 To _editPkColsCount - 1
            _editPkColsName(i) = editPkColsName(i)
            _editPkColsType(i) = editPkColsType(i)
        Next

        ReDim _editUnPkColsName(_editUnPkColsCount - 1), _editUnPkColsType(_editUnPkColsCount - 1)

        For i = 0 To _editUnPkColsCount - 1
            _editUnPkColsName(i) = editUnPkColsName(i)
            _editUnPkColsType(i) = editUnPkColsType(i)
        Next

        ' The resolved list puts key columns first and non-key columns second. A list set by the
        ' caller comes back filtered and reordered.
        ReDim _editColsName(_editPkColsCount + _editUnPkColsCount - 1)

        For i = 0 To _editPkColsCount - 1
            _editColsName(i) = editPkColsName(i)
        Next

        For i = 0 To _editUnPkColsCount - 1
            _editColsName(_editPkColsCount + i) = editUnPkColsName(i)
        Next
    End Sub

#End Region

#Region "Constructor"

    ' PublicMethod : Constructor
    ' Action       : Create a AwDbExData object with src type is Microsoft Access, 
    '                and init some related objects.
    ' Parameter    : srcFileName - path of the source database file.
    '                srcTableName - name of the source table.
    ' Return Value : ( None )
    Public Sub New(ByVal srcFileName As String, ByVal srcTableName As String)
        _srcFileName = srcFileName
        _srcTableName = srcTableName

        _connection.ConnectionString = JET_CONN_STR & _srcFileName

        ' Init all commands.
        _selectCommand.Connection = _connection
        _updateCommand.Connection = _connection
        _insertCommand.Connection = _connection
        _deleteCommand.Connection = _connection

        With _dataAdapter
            .SelectCommand = _selectCommand
            .UpdateCommand = _updateCommand
            .InsertCommand = _insertCommand
            .DeleteCommand = _deleteCommand
        End With

        ' All commands share one connection. Each public method opens it and closes it again
        ' before returning.
        _tempCommand.Connection = _connection

    End Sub

#End Region

#Region "Public Functions & Sub"

    ' PublicMethod : Get Source File Path
    ' Action       : To get source file path.
    ' Parameter    : ( None )
    ' Return Value : srcFileName
    Public ReadOnly Property SrcFileName() As String
        Get
            Return _srcFileName
        End Get
    End Property

    ' PublicMethod : Get Source Table Name
    ' Action       : To get source table name.
    ' Parameter    : ( None )
    ' Return Value : srcTableName
    Public ReadOnly Property SrcTableName() As String
        Get
            Return _srcTableName
        End Get
    End Property

    ' PublicMethod : Get Edit Cols Name
    ' Action       : To get or set the Edit Cols Name.
    ' Parameter    : ( None )
    ' Return Value : EditColsName
    Public Property EditColsName() As String()
        Get
            Return _editColsName
        End Get

        Set(ByVal Value As String())
            ' The new list takes effect only at the next Fill, when setupColsSchema resolves it.
            ' Once set, automatic selection of read-only-free columns stays off.
            _editColsName = Value
            _isEditColsAuto = False
        End Set
    End Property

    ' PublicMethod : Get Primary Key Cols Name
    ' Action       : To get the Primary Key Cols Name.
    ' Parameter    : ( None )
    ' Return Value : PrimaryKeyColsName
    Public ReadOnly Property PrimaryKeyColsName() As String()
        Get
            Return _pkColsName
        End Get
    End Property

    ' PublicMethod : Get Table
    ' Action       : To get the Table in the DataSet.
    ' Parameter    : ( None )
    ' Return Value : Table
    Public ReadOnly Property Table() As DataTable
        Get
            Return _ds.Tables(TABLE_NAME)
        End Get
    End Property

    ' PublicMethod : Get View
    ' Action       : To get the View in the DataSet.
    ' Parameter    : ( None )
    ' Return Value : View
    Public ReadOnly Property View() As DataView
        Get
            Return _ds.Tables(TABLE_NAME).DefaultView
        End Get
    End Property

    ' PublicMethod : Fill ()
    ' Action       : Read data from Jet table to _ds. This function only can use 
    '                before read data, or will read some unwanted records.
    ' Parameter    : sql - select sql statement.
    ' Return Value : True - Fill success. False - Fill failed.
    Public Function Fill(ByVal sql As String) As Boolean

        _selectCommand.CommandText = sql

        Try
            _connection.Open()
            ' FillSchema runs before Fill so the table gets the source primary key. Rows.Find,
            ' which every key-based method here uses, throws without it. Because the SQL is run as
            ' given, it must return all key columns.
            _dataAdapter.FillSchema(_ds, SchemaType.Mapped, TABLE_NAME)
            _dataAdapter.Fill(_ds, TABLE_NAME)
            _connection.Close()
        Catch
            _connection.Close()
            Return False
        End Try

        Try
            Call setupColsSchema()
        Catch
            Return False
        End Try
        Call setupUpdateCommand()
        Call setupInsertCommand()
        Call setupDeleteCommand()
        ' _dv is the same object that the View property returns. Any sort or filter set through
        ' View changes what every rowIndex parameter refers to.
        _dv = _ds.Tables(TABLE_NAME).DefaultView

        Return True

    End Function

    ' PublicMethod : Refill ()
    ' Action       : Read again the data into _ds.
    ' Parameter    : ( None )
    ' Return Value : True - Refill success. False - Refill failed.
    Public Function Refill() As Boolean

        Try
            _connection.Open()
            ' With a primary key present, existing rows are refreshed by key and new source rows
            ' are appended. Rows removed in the source stay in the table.
            _dataAdapter.Fill(_ds, TABLE_NAME)
            _connection.Close()
            Return True
        Catch
            _connection.Close()
            Return False
        End Try

    End Function

    ' PublicMethod : Clear ()
    ' Action       : Clear the data in DataSet.
    ' Parameter    : ( None )
    ' Return Value : True - Clear success. False - Clear failed.
    Public Function Clear() As Boolean

        Try
            _ds.Tables(TABLE_NAME).Clear()
            Return True
        Catch
            Return False
        End Try

    End Function

    ' PublicMethod : Update ()
    ' Action       : Update the data to the source table from _ds.
    ' Parameter    : ( None )
    ' Return Value : True - Update success. False - Update failed.
    Public Function Update() As Boolean

        Try
            _connection.Open()
            ' Any exception becomes False. Rows already sent before the failing one have been
            ' written and accepted.
            _dataAdapter.Update(_ds.Tables(TABLE_NAME))
            _connection.Close()
            Return True
        Catch
            _connection.Close()
            Return False
        End Try

    End Function

    ' PublicMethod : UpdateDeleted ()
    ' Action       : Update deleted row to the source table from _ds.
    ' Parameter    : ( None )
    ' Return Value : True - Update success. False - Update failed.
    Public Function UpdateDeleted() As Boolean

        Try
            _connection.Open()
            ' Every row in Deleted state is sent, not only the one the caller just deleted.
            _dataAdapter.Update(_ds.Tables(TABLE_NAME).Select(Nothing, Nothing, DataViewRowState.Deleted))
            _connection.Close()
            Return True
        Catch
            _connection.Close()
            Return False
        End Try

    End Function

    ' PublicMethod : UpdateModifiedCurrent ()
    ' Action       : Update modified row to source table from _ds.
    ' Parameter    : ( None )
    ' Return Value : True - Update success. False - Update failed.
    Public Function UpdateModifiedCurrent() As Boolean

        Try
            _connection.Open()
            ' Every row in ModifiedCurrent state is sent.
            _dataAdapter.Update(_ds.Tables(TABLE_NAME).Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
            _connection.Close()
            Return True
        Catch
            _connection.Close()
            Return False
        End Try

    End Function

    ' PublicMethod : UpdateAdded ()
    ' Action       : Update added row to source table from _ds.
    ' Parameter    : ( None )
    ' Return Value : True - Update success. False - Update failed.
    Public Function UpdateAdded() As Boolean

        Try
            _connection.Open()
            ' Every Added row is sent, including any earlier rows added with update set to False.
            _dataAdapter.Update(_ds.Tables(TABLE_NAME).Select(Nothing, Nothing, DataViewRowState.Added))
            _connection.Close()
            Return True
        Catch
            _connection.Close()
            Return False
        End Try

    End Function

    ' PublicMethod : GetDataRow ()
    ' Action       : To get the data row
    ' Parameter    : rowIndex - Row index in the DataView.
    ' Return Value : DataRow
    Public Function GetDataRow(ByVal rowIndex As Integer) As DataRow
        Return GetDataRow(GetPrimaryKeyColsValue(rowIndex))
    End Function

    ' PublicMethod : GetDataRow ()
    ' Action       : To get the data row
    ' Parameter    : primaryKeyColsValue - value of primary key columns .
    ' Return Value : DataRow
    Public Function GetDataRow(ByVal primaryKeyColsValue() As Object) As DataRow
        ' The array must hold one value per key column, in PrimaryKeyColsName order. Nothing is
        ' returned when no row matches.
        Return _ds.Tables(TABLE_NAME).Rows.Find(primaryKeyColsValue)
    End Function

    ' PublicMethod : GetRowState ()
    ' Action       : To get the row state
    ' Parameter    : rowIndex - Row index in the DataView.
    ' Return Value : AwRowState Enumeration
    Public Function GetRowState(ByVal rowIndex As Integer) As AwRowState
        Return GetRowState(GetPrimaryKeyColsValue(rowIndex))
    End Function

    ' PublicMethod : GetRowState ()
    ' Action       : To get the row state
    ' Parameter    : primaryKeyColsValue - value of primary key columns .
    ' Return Value : AwRowState Enumeration
    Public Function GetRowState(ByVal primaryKeyColsValue() As Object) As AwRowState
        Dim dRow As DataRow
        Dim errMsg As String

        ' Callers must pass one value per source key column, in PrimaryKeyColsName order.
        If primaryKeyColsValue.Length <> _pkColsName.Length Then
            errMsg = "Error : Array length is not right.    "
            Throw New Exception(errMsg)
        End If

        dRow = _ds.Tables(TABLE_NAME).Rows.Find(primaryKeyColsValue)

        If IsNothing(dRow) Then

            Return AwRowState.Failed

        End If

        ' Deleted rows found by key map to Deleted here. GetSrcRowState still treats them like
        ' other existing rows.
        Select Case dRow.RowState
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

    ' PublicMethod : GetSrcRowState ()
    ' Action       : To get the row state of source table.
    ' Parameter    :  rowIndex - To convert this row's state.
    ' Return Value : Unchanged - Src Row's old data is the same as _ds
    '                Modified - Src Row's data is changed.
    '                Deleted - Src Row is deleted.
    '                NotAdded - Src Row is not added. (dRow is added row)
    '                Failed - Error
    Public Function GetSrcRowState(ByVal rowIndex As Integer) As AwSrcRowState
        Return GetSrcRowState(GetPrimaryKeyColsValue(rowIndex))
    End Function

    ' PublicMethod : GetSrcRowState ()
    ' Action       : To the row state of source table.
    ' Parameter    :  primaryKeyColsValue() - value of primary key columns .
    ' Return Value : Unchanged - Src Row's old data is the same as _ds
    '                Modified - Src Row's data is changed.
    '                Deleted - Src Row is deleted.
    '                NotAdded - Src Row is not added. (dRow is added row)
    '                Failed - Error
    ' Note         : This Function won't affect the data in _ds.
    Public Function GetSrcRowState(ByVal primaryKeyColsValue() As Object) As AwSrcRowState
        Dim dRow, srcOldDRow, srcNewDRow, destNewDRow As DataRow
        Dim i As Integer

        Dim tempReader As OleDbDataReader
        Dim srcCmds, setValuesParmString As String
        Dim curState As Integer

        Dim errMsg As String

        If primaryKeyColsValue.Length <> _pkColsName.Length Then
            errMsg = "Error : Array length is not right.    "
            Throw New Exception(errMsg)
        End If

        dRow = _ds.Tables(TABLE_NAME).Rows.Find(primaryKeyColsValue)

        If IsNothing(dRow) Then
            Return AwSrcRowState.Failed
        End If

        If dRow.RowState = DataRowState.Added Then
            Return AwSrcRowState.NotAdded
        End If

        ' Both helper rows come from NewRow and are never added, so they do not appear in the
        ' table.
        srcOldDRow = _dv.Table.NewRow
        srcNewDRow = _dv.Table.NewRow

        For i = 0 To _editUnPkColsName.Length - 1
            srcNewDRow(_editUnPkColsName(i)) = dRow(_editUnPkColsName(i))
        Next

        ' The values last read from the source are the row's original version, copied into
        ' srcOldDRow; the local edits, keys included, stay in dRow.
        For i = 0 To _editUnPkColsName.Length - 1
            srcOldDRow(_editUnPkColsName(i)) = dRow(_editUnPkColsName(i), DataRowVersion.Original)

            ' Read-only columns are skipped because assigning to them on an existing row throws.
            If _dv.Table.Columns(_editUnPkColsName(i)).ReadOnly = False Then
                If dRow(_editUnPkColsName(i)).Equals(srcNewDRow(_editUnPkColsName(i))) = False Then
                    dRow(_editUnPkColsName(i)) = srcNewDRow(_editUnPkColsName(i))
                End If
            End If

        Next

        dRow.EndEdit()

        curState = 0
        destNewDRow = _dv.Table.NewRow
        srcCmds = ""
        setValuesParmString = ""

        For i = 0 To _pkColsName.Length - 1

            If setValuesParmString = "" Then
                setValuesParmString = "[" & _pkColsName(i) & "] = ?"
            Else
                setValuesParmString &= " AND [" & _pkColsName(i) & "] = ?"
            End If

        Next

        srcCmds &= "SELECT * FROM " & _srcTableName & " "
        srcCmds &= "WHERE " & setValuesParmString

        _tempCommand.CommandText = srcCmds
        _tempCommand.Parameters.Clear()

        For i = 0 To _pkColsName.Length - 1
            ' The key values sent here are the row's original ones, as last read from the source.
            _tempCommand.Parameters.AddWithValue("@" & _pkColsName(i), dRow(_pkColsName(i), DataRowVersion.Original))
        Next

        Try
            _connection.Open()
            tempReader = _tempCommand.ExecuteReader()

        Catch
            _connection.Close()
            Return AwSrcRowState.Failed

        End Try


        ' Only the editable non-key columns are compared. Changes made by other users to any other
        ' column are not detected.
        If tempReader.Read Then

            Try
                For i = 0 To _editUnPkColsName.Length - 1

                    destNewDRow(_editUnPkColsName(i)) = tempReader(_editUnPkColsName(i))

                    If Not srcOldDRow(_editUnPkColsName(i)).Equals(tempReader(_editUnPkColsName(i))) Then
                        curState = 1
                    End If

                Next

            Catch
                ' A column missing from the reader, or any other failure while reading, gives
                ' state 3, which is returned as Failed. 0 is Unchanged, 1 is Modified and 2 is
                ' Deleted (no source row has this key).
                curState = 3

            End Try

        Else
            curState = 2

        End If

        tempReader.Close()
        _connection.Close()

        Select Case curState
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

    ' PublicMethod : AddNewRow ()
    ' Action       : Add New Data.
    ' Parameter    : colsName() - array of Edit columns' name. 
    '                colsValue() - array of Edit columns' value.
    '                update - True - Add new data and update to the source table immediately. 
    '                False - Add new data only.
    ' Return Value : True - Update success. False - Update failed.
    Public Function AddNewRow(ByVal colsName() As String, ByVal colsValue() As Object, _
        ByVal update As Boolean) As Boolean

        Dim newDRow As DataRow
        Dim errMsg As String

        If colsName.Length <> colsValue.Length Then
            errMsg = "Error : Array length is not right.    "
            Throw New Exception(errMsg)
        End If

        Try
            ' Add new row
            newDRow = _dv.Table.NewRow

            Dim i As Integer
            For i = 0 To colsName.Length - 1
                newDRow(colsName(i)) = colsValue(i)
            Next

            newDRow.EndEdit()
            ' A duplicate key or a bad column name throws here and returns False. If the later
            ' UpdateAdded fails, the row stays in the table as Added.
            _dv.Table.Rows.Add(newDRow)

            ' If update equal true, then update the data from _ds to src table.
            If update Then
                ' When update is True, the result is that of the save. The row has already been
                ' added locally either way.
                Return UpdateAdded()
            End If
            Return True

        Catch
            Return False
        End Try

    End Function

    ' PublicMethod : DeleteRow ()
    ' Action       : Delete Data.
    ' Parameter    : rowIndex -  Index of Dataview.
    '                update - True - Update the data immediately.
    '                False - Delete the data only.
    ' Return Value : Succeeded - Delete / Update success.
    '                Failed - Delete / Update failed.
    '                ConflictSrcModified - Update failed, because the source data was modified by 
    '                other user.
    Public Function DeleteRow(ByVal rowIndex As Integer, _
        ByVal update As Boolean) As AwDeleteRowResult
        Return DeleteRow(GetPrimaryKeyColsValue(rowIndex), update)
    End Function

    ' PublicMethod : DeleteRow ()
    ' Action       : Delete Data.
    ' Parameter    : primaryKeyColsValue() - value of primary key columns .
    '                update - True - Update the data immediately.
    '                False - Delete the data only.
    ' Return Value : Succeeded - Delete / Update success.
    '                Failed - Delete / Update failed.
    '                ConflictSrcModified - Update failed, because the source data was modified by 
    '                other user.
    Public Function DeleteRow(ByVal primaryKeyColsValue() As Object, _
        ByVal update As Boolean) As AwDeleteRowResult

        Dim dRow As DataRow
        Dim errMsg As String

        If primaryKeyColsValue.Length <> _pkColsName.Length Then
            errMsg = "Error : Array length is not right.    "
            Throw New Exception(errMsg)
        End If

        dRow = _ds.Tables(TABLE_NAME).Rows.Find(primaryKeyColsValue)

        ' If the row is not found, return failed.
        If IsNothing(dRow) Then
            Return AwDeleteRowResult.Failed
        End If

        ' The source is checked first, so a delete never overwrites another user's change. On
        ' ConflictSrcModified, dRow is left untouched.
        Select Case GetSrcRowState(primaryKeyColsValue)

            Case AwSrcRowState.Unchanged
                dRow.Delete()

                If update Then
                    Try
                        _connection.Open()
                        _dataAdapter.Update(New DataRow() {dRow})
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
                ' RejectChanges on a row that was added and never saved removes it from the table.
                dRow.RejectChanges()
                Return AwDeleteRowResult.Succeeded

            Case AwSrcRowState.Deleted
                dRow.Delete()
                ' The row is already gone from the source. AcceptChanges removes it locally, so no
                ' DELETE is sent.
                dRow.AcceptChanges()
                Return AwDeleteRowResult.Succeeded

            Case AwSrcRowState.Modified
                Return AwDeleteRowResult.ConflictSrcModified

            Case Else
                Return AwDeleteRowResult.Failed

        End Select

    End Function

    ' PublicMethod : UpdateRow ()
    ' Action       : Update Data.
    ' Parameter    : rowIndex : Index of Dataview.
    ' Return Value : Succeeded - Update success.
    '                Failed - Update failed.
    '                ConflictSrcModified - Update failed, because the source data was 
    '                modified by other user.
    '                ConflictSrcDeleted - Update failed, because the source data was
    '                deleted by other user.
    '                Unchanged - Row's data not be modified, so this record not need
    '                to update into source table.
    Public Function UpdateRow(ByVal rowIndex As Integer) As AwUpdateRowResult
        Return UpdateRow(GetPrimaryKeyColsValue(rowIndex))
    End Function

    ' PublicMethod : UpdateRow ()
    ' Action       : Update Data.
    ' Parameter    : primaryKeyColsValue() - value of primary key columns .
    ' Return Value : Succeeded - Update success.
    '                Failed - Update failed.
    '                ConflictSrcModified - Update failed, because the source data was 
    '                modified by other user.
    '                ConflictSrcDeleted - Update failed, because the source data was
    '                deleted by other user.
    '                Unchanged - Row's data not be modified, so this record not need
    '                to update into source table.
    Public Function UpdateRow(ByVal primaryKeyColsValue() As Object) As AwUpdateRowResult
        Dim dRow As DataRow
        Dim srcRState As AwSrcRowState
        Dim errMsg As String

        If primaryKeyColsValue.Length <> _pkColsName.Length Then
            errMsg = "Error : Array length is not right.    "
            Throw New Exception(errMsg)
        End If

        dRow = _ds.Tables(TABLE_NAME).Rows.Find(primaryKeyColsValue)

        If IsNothing(dRow) Then
            Return AwUpdateRowResult.Failed
        End If

        ' A row with no local edits returns early without querying the source.
        If dRow.RowState = DataRowState.Unchanged Then
            Return AwUpdateRowResult.Unchanged
        End If

        srcRState = GetSrcRowState(primaryKeyColsValue)

        Select Case srcRState

            Case AwSrcRowState.Unchanged
                Try
                    _connection.Open()
                    _dataAdapter.Update(New DataRow() {dRow})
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

            ' A row that was added and never saved reports NotAdded and ends up here as Failed.
            ' UpdateAdded must be used for such rows.
            Case Else
                Return AwUpdateRowResult.Failed

        End Select

    End Function

    ' PublicMethod : RefreshRow ()
    ' Action       : Refesh data of single record. If src data was modified,
    '                that data will be replaced by src data.
    ' Parameter    : rowIndex - index of data view.
    ' Return Value : Succeeded - Refresh success.
    '                Failed - Refresh failed.
    Public Function RefreshRow(ByVal rowIndex As Integer) As AwRefreshRowResult
        Return RefreshRow(GetPrimaryKeyColsValue(rowIndex))
    End Function

    ' PublicMethod : RefreshRow ()
    ' Action       : Refesh data of single record. If src data was modified,
    '                that data will be replaced by src data.
    ' Parameter    :  primaryKeyColsValue() - value of primary key columns .
    ' Return Value : Succeeded - Refresh success.
    '                Failed - Refresh failed.
    '                SrcDeleted - Src Row is deleted.
    Public Function RefreshRow(ByVal primaryKeyColsValue() As Object) As AwRefreshRowResult
        Dim dRow As DataRow
        Dim i As Integer

        Dim tempReader As OleDbDataReader
        Dim srcCmds, whereParmString As String
        Dim errMsg As String

        If primaryKeyColsValue.Length <> _pkColsName.Length Then
            errMsg = "Error : Array length is not right.    "
            Throw New Exception(errMsg)
        End If

        dRow = _ds.Tables(TABLE_NAME).Rows.Find(primaryKeyColsValue)

        ' If the row is not found, return failed.
        If IsNothing(dRow) Then
            Return AwRefreshRowResult.Failed
        End If

        srcCmds = ""
        whereParmString = ""

        For i = 0 To _pkColsName.Length - 1
            If whereParmString = "" Then
                whereParmString = "[" & _pkColsName(i) & "] = ?"
            Else
                whereParmString &= " AND [" & _pkColsName(i) & "] = ?"
            End If
        Next

        srcCmds &= "SELECT * FROM " & _srcTableName & " "
        srcCmds &= "WHERE " & whereParmString

        _tempCommand.CommandText = srcCmds
        _tempCommand.Parameters.Clear()

        For i = 0 To _pkColsName.Length - 1
            _tempCommand.Parameters.AddWithValue("@" & _pkColsName(i), dRow(_pkColsName(i)))
        Next

        Try
            _connection.Open()
            tempReader = _tempCommand.ExecuteReader()

        Catch
            _connection.Close()
            Return AwRefreshRowResult.Failed

        End Try

        If tempReader.Read Then
            Try

                For i = 0 To _editUnPkColsName.Length - 1
                    ' Only editable non-key columns are refreshed. Other columns keep their local
                    ' values.
                    If _dv.Table.Columns(_editUnPkColsName(i)).ReadOnly = False Then
                        dRow(_editUnPkColsName(i)) = tempReader(_editUnPkColsName(i))
                    End If
                Next

                dRow.EndEdit()
                ' AcceptChanges makes the source values the new originals, so the row reads as
                ' Unchanged afterwards.
                dRow.AcceptChanges()
                tempReader.Close()
                _connection.Close()
                Return AwRefreshRowResult.Succeeded

            Catch
                tempReader.Close()
                _connection.Close()
                Return AwRefreshRowResult.Failed

            End Try

        Else
            tempReader.Close()
            _connection.Close()
            Return AwRefreshRowResult.SrcDeleted

        End If

    End Function

    ' PublicMethod : GetPrimaryKeyColsValue()
    ' Action       : To get primary key (Column) value 
    ' Parameter    : rowIndex - index of dataview
    ' Return Value : object - primary key (column) value array 
    Public Function GetPrimaryKeyColsValue(ByVal rowIndex As Integer) As Object()
        Dim keyValuesCount As Integer = _pkColsName.Length
        Dim keyValue(keyValuesCount - 1) As Object

        ' rowIndex counts positions in the view's current sort and filter, not positions in the
        ' table.
        If Not (_dv(rowIndex) Is Nothing) Then

            Dim i As Integer
            For i = 0 To keyValuesCount - 1
                keyValue(i) = _dv(rowIndex)(_pkColsName(i))
            Next

            Return keyValue

        End If

        Return Nothing

    End Function

    Public Function GetRowIndex(ByVal primaryKeyColsValue() As Object) As Integer

        Dim i, j, findCount, findIndex As Integer
        Dim errMsg As String

        If primaryKeyColsValue.Length <> _pkColsName.Length Then
            errMsg = "Error : Array length is not right.    "
            Throw New Exception(errMsg)
        End If

        findIndex = -1
        For i = 0 To _dv.Count - 1

            findCount = 0

            For j = 0 To _pkColsName.Length - 1
                ' Equals on boxed values needs matching types: an Integer 5 does not equal a Long
                ' 5. Rows hidden by the view's filter are not searched, and -1 means not found.
                If _dv(i)(_pkColsName(j)).Equals(primaryKeyColsValue(j)) Then
                    findCount += 1
                End If
            Next

            If findCount = _pkColsName.Length Then
                findIndex = i
                Exit For
            End If
        Next

        Return findIndex

    End Function

#End Region

End Class
End Namespace
