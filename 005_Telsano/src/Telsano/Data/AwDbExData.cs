/*
 * Loads rows from a table in a file opened through the Jet OLE DB provider into an in-memory
 * DataTable, and writes edits back through UPDATE, INSERT and DELETE commands built from the
 * source table's schema. Fill must run first: it loads schema and rows, works out the key and
 * editable column arrays, and builds the adapter's three write commands, and the other members
 * read those arrays. Single-row members find a row by its key values, either given directly or
 * read from a position in the view, and most of them re-read the source row with a parameterized
 * SELECT to see whether it was changed or deleted before writing. All members share one
 * connection, opened and closed around each database call, and one scratch command whose
 * parameters are reset before each use. Most failures come back as false or a Failed result, while
 * arrays of the wrong length throw.
 */
using System;
using System.Data;
using System.Data.OleDb;

namespace Telsano.Data
{
    public class AwDbExData
    {
        #region Constant The Filed

        /// <summary>
        /// Name under which the loaded table is stored in _ds; every accessor and method looks the
        /// table up by this name.
        /// </summary>
        private const string TABLE_NAME = "DataTable";
        /// <summary>
        /// The file path given to the constructor is appended to this prefix as it stands, as the
        /// data source.
        /// </summary>
        private const string JET_CONN_STR
            = "Provider=Microsoft.Jet.OLEDB.4.0;"
            + "Data Source=";

        #endregion

        #region Parameter The Filed

        private string _srcFileName = null;
        private string _srcTableName = null;

        /// <summary>
        /// Key columns of the whole source table, taken by setupColsSchema from the schema of
        /// "SELECT * FROM" the source, not from the query passed to Fill.
        /// </summary>
        private int _pkColsCount = 0;
        private string[] _pkColsName = null;
        private Type[] _pkColsType = null;
        /// <summary>
        /// Either the list set through EditColsName or, after Fill, the filtered list
        /// setupColsSchema builds: editable key columns first, then editable non-key columns.
        /// </summary>
        private string[] _editColsName = null;
        /// <summary>
        /// Editable columns split into source-key and non-key sets, in the order they appear in the
        /// loaded table; the matching type arrays run in parallel and the counts hold their
        /// lengths.
        /// </summary>
        private string[] _editPkColsName = null;
        private string[] _editUnPkColsName = null;
        private Type[] _editPkColsType = null;
        private Type[] _editUnPkColsType = null;
        private int _editPkColsCount = 0;
        private int _editUnPkColsCount = 0;

        #endregion

        #region Data Members

        /// <summary>
        /// One adapter whose four commands share _connection; the text of the three write commands
        /// is rebuilt on each Fill.
        /// </summary>
        private OleDbDataAdapter _dataAdapter = new OleDbDataAdapter();
        private OleDbConnection _connection = new OleDbConnection();
        private OleDbCommand _selectCommand = new OleDbCommand();
        private OleDbCommand _updateCommand = new OleDbCommand();
        private OleDbCommand _insertCommand = new OleDbCommand();
        private OleDbCommand _deleteCommand = new OleDbCommand();
        /// <summary>
        /// Scratch adapter and command used for the schema read and for the per-row source lookups;
        /// Parameters are cleared before each use because the command is reused.
        /// </summary>
        private OleDbDataAdapter _tempDataAdapter = new OleDbDataAdapter();
        private OleDbCommand _tempCommand = new OleDbCommand();
        private DataSet _ds = new DataSet();
        /// <summary>
        /// Replaced in Fill by the table's DefaultView, so row indexes given to the public methods
        /// are positions in that view and shift when its sort or filter changes.
        /// </summary>
        private DataView _dv = new DataView();

        /// <summary>
        /// True until EditColsName is set; from then on setupColsSchema uses the given list instead
        /// of every column that is not read-only.
        /// </summary>
        private bool _isEditColsAuto = true;

        #endregion

        #region Constructors

        /// <summary>
        /// Only wires the shared connection into the commands; nothing touches the database until
        /// Fill.
        /// </summary>
        public AwDbExData(string srcFileName, string srcTableName)
        {
            _srcFileName = srcFileName;
            _srcTableName = srcTableName;

            _connection.ConnectionString = JET_CONN_STR + _srcFileName;

            _selectCommand.Connection = _connection;
            _updateCommand.Connection = _connection;
            _insertCommand.Connection = _connection;
            _deleteCommand.Connection = _connection;

            _dataAdapter.SelectCommand = _selectCommand;
            _dataAdapter.UpdateCommand = _updateCommand;
            _dataAdapter.InsertCommand = _insertCommand;
            _dataAdapter.DeleteCommand = _deleteCommand;

            _tempCommand.Connection = _connection;
        }

        #endregion

        #region Accessors

        public string SrcFileName
        {
            get
            {
                return _srcFileName;
            }
        }

        public string SrcTableName
        {
            get
            {
                return _srcTableName;
            }
        }

        /// <summary>
        /// Setting the list takes effect at the next Fill. After Fill the getter returns the
        /// filtered list, so names missing from either the loaded table or the source table are
        /// dropped.
        /// </summary>
        public string[] EditColsName
        {
            get
            {
                return _editColsName;
            }
            set
            {
                _editColsName = value;
                _isEditColsAuto = false;
            }
        }

        /// <summary>
        /// Null until a Fill has reached setupColsSchema.
        /// </summary>
        public string[] PrimaryKeyColsName
        {
            get
            {
                return _pkColsName;
            }
        }

        /// <summary>
        /// The DataSet's indexer returns null for a name it does not hold, so this is null until
        /// Fill has created the table.
        /// </summary>
        public DataTable Table
        {
            get
            {
                return _ds.Tables[TABLE_NAME];
            }
        }

        public DataView View
        {
            get
            {
                return _ds.Tables[TABLE_NAME].DefaultView;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Loads the query result, then prepares the write commands. Any open, schema or read
        /// error, or a failure while reading the source schema, closes the connection and returns
        /// false.
        /// </summary>
        public bool Fill(string sql)
        {
            _selectCommand.CommandText = sql;

            try
            {
                _connection.Open();
                // FillSchema runs before Fill so the table gets the query's primary key, which
                // Rows.Find in the single-row methods depends on.
                _dataAdapter.FillSchema(_ds, SchemaType.Mapped, TABLE_NAME);
                _dataAdapter.Fill(_ds, TABLE_NAME);
                _connection.Close();
            }
            catch
            {
                _connection.Close();
                return false;
            }

            try
            {
                // Must come before the three setup calls, because they read the key and editable
                // column arrays it fills.
                setupColsSchema();
            }
            catch
            {
                return false;
            }
            setupUpdateCommand();
            setupInsertCommand();
            setupDeleteCommand();

            // Keeps _dv pointing at the current table's view, because the row-index methods read
            // through it.
            _dv = _ds.Tables[TABLE_NAME].DefaultView;

            return true;
        }

        /// <summary>
        /// Reruns the last Fill query without rebuilding schema or commands. With a primary key
        /// present, Fill overwrites rows whose keys match, adds new ones, and leaves rows gone from
        /// the source in place.
        /// </summary>
        public bool Refill()
        {
            try
            {
                _connection.Open();
                _dataAdapter.Fill(_ds, TABLE_NAME);
                _connection.Close();
                return true;
            }
            catch
            {
                _connection.Close();
                return false;
            }
        }

        /// <summary>
        /// DataTable.Clear removes rows without marking them Deleted, so a later Update sends
        /// nothing for them. Before Fill the table lookup is null and the call returns false.
        /// </summary>
        public bool Clear()
        {
            try
            {
                _ds.Tables[TABLE_NAME].Clear();
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// The adapter picks a command for each added, modified or deleted row and accepts the
        /// changes it sends. No source comparison is made here.
        /// </summary>
        public bool Update()
        {
            try
            {
                _connection.Open();
                _dataAdapter.Update(_ds.Tables[TABLE_NAME]);
                _connection.Close();
                return true;
            }
            catch
            {
                _connection.Close();
                return false;
            }
        }

        /// <summary>
        /// Select with a row-state filter passes only the deleted rows to the adapter. Used with
        /// the next two members, it lets a caller choose the order in which each kind of change
        /// reaches the source.
        /// </summary>
        public bool UpdateDeleted()
        {
            try
            {
                _connection.Open();
                _dataAdapter.Update(_ds.Tables[TABLE_NAME].Select(
                                        null, null, DataViewRowState.Deleted));
                _connection.Close();
                return true;
            }
            catch
            {
                _connection.Close();
                return false;
            }
        }

        /// <summary>
        /// Sends only rows whose current values were modified.
        /// </summary>
        public bool UpdateModifiedCurrent()
        {
            try
            {
                _connection.Open();
                _dataAdapter.Update(_ds.Tables[TABLE_NAME].Select(
                                        null, null, DataViewRowState.ModifiedCurrent));
                _connection.Close();
                return true;
            }
            catch
            {
                _connection.Close();
                return false;
            }
        }

        /// <summary>
        /// Sends every row in the Added state, not just the most recent one.
        /// </summary>
        public bool UpdateAdded()
        {
            try
            {
                _connection.Open();
                _dataAdapter.Update(_ds.Tables[TABLE_NAME].Select(
                                        null, null, DataViewRowState.Added));
                _connection.Close();
                return true;
            }
            catch
            {
                _connection.Close();
                return false;
            }
        }

        /// <summary>
        /// Turns a view position into key values and finds the row through the table's primary key.
        /// </summary>
        public DataRow GetDataRow(int rowIndex)
        {
            return GetDataRow(GetPrimaryKeyColsValue(rowIndex));
        }

        public DataRow GetDataRow(object[] primaryKeyColsValue)
        {
            return _ds.Tables[TABLE_NAME].Rows.Find(primaryKeyColsValue);
        }

        public AwRowState GetRowState(int rowIndex)
        {
            return GetRowState(GetPrimaryKeyColsValue(rowIndex));
        }

        /// <summary>
        /// Maps DataRowState one-to-one onto the returned enum. A key with no matching row gives
        /// Failed, and a key array whose length differs from the source key count throws.
        /// </summary>
        public AwRowState GetRowState(object[] primaryKeyColsValue)
        {
            if (primaryKeyColsValue.Length != _pkColsName.Length)
            {
                string message = "Error : Array length is not right.    ";
                throw new Exception(message);
            }

            DataRow curRow = _ds.Tables[TABLE_NAME].Rows.Find(primaryKeyColsValue);

            if (curRow == null)
            {
                return AwRowState.Failed;
            }

            switch (curRow.RowState)
            {
                case DataRowState.Added :
                    return AwRowState.Added;
                case DataRowState.Deleted :
                    return AwRowState.Deleted;
                case DataRowState.Detached :
                    return AwRowState.Detached;
                case DataRowState.Modified :
                    return AwRowState.Modified;
                case DataRowState.Unchanged :
                    return AwRowState.Unchanged;
                default :
                    return AwRowState.Failed;
            }
        }

        public AwSrcRowState GetSrcRowState(int rowIndex)
        {
            return GetSrcRowState(GetPrimaryKeyColsValue(rowIndex));
        }

        /// <summary>
        /// Conflict check between the loaded row and the source. Rows added locally report NotAdded
        /// without any query. Otherwise the row's original values for the editable non-key columns
        /// are compared with the source row found by the original key: any difference gives
        /// Modified, no source row gives Deleted, and an error while reading gives Failed.
        /// </summary>
        public AwSrcRowState GetSrcRowState(object[] primaryKeyColsValue)
        {
            if (primaryKeyColsValue.Length != _pkColsName.Length)
            {
                string message = "Error : Array length is not right.    ";
                throw new Exception(message);
            }

            DataRow curRow = _ds.Tables[TABLE_NAME].Rows.Find(primaryKeyColsValue);

            if (curRow == null)
            {
                return AwSrcRowState.Failed;
            }

            if (curRow.RowState == DataRowState.Added)
            {
                return AwSrcRowState.NotAdded;
            }

            DataRow tempRow = _dv.Table.NewRow();
            DataRow tempRow2 = _dv.Table.NewRow();

            for (int i = 0; i < _editUnPkColsName.Length; i++)
            {
                tempRow2[_editUnPkColsName[i]] = curRow[_editUnPkColsName[i]];
            }

            // tempRow collects the Original version, the values the row held when it was loaded or
            // last accepted, which is what the source is compared against.
            for (int i = 0; i < _editUnPkColsName.Length; i++)
            {
                tempRow[_editUnPkColsName[i]] = curRow[_editUnPkColsName[i], DataRowVersion.Original];

                if (!_dv.Table.Columns[_editUnPkColsName[i]].ReadOnly
                    && !curRow[_editUnPkColsName[i]].Equals(tempRow2[_editUnPkColsName[i]]))
                    curRow[_editUnPkColsName[i]] = tempRow2[_editUnPkColsName[i]];
            }

            curRow.EndEdit();

            // 0 means unchanged, 1 source modified, 2 source row missing, 3 read error; the switch
            // at the end maps these to the result.
            int srcRowState = 0;
            DataRow srcRow = _dv.Table.NewRow();

            string strSql = "";
            string whereSql = "";

            _tempCommand.Parameters.Clear();

            // OLE DB binds ? placeholders by position, so the "@pk" names are only labels. For key
            // columns A and B this builds "[A] = ? AND [B] = ?" with @pk0 and @pk1 taken from the
            // Original version, so the lookup still finds the source row after a local key edit.
            for (int i = 0; i < _pkColsName.Length; i++)
            {
                if (whereSql != "") whereSql += " AND ";
                whereSql = whereSql + "[" + _pkColsName[i] + "] = ?";
                _tempCommand.Parameters.AddWithValue("@pk" + i, curRow[_pkColsName[i], DataRowVersion.Original]);
            }

            // The source table name is inserted without brackets, unlike the column names.
            strSql = strSql + "SELECT * FROM " + _srcTableName + " ";
            strSql = strSql + "WHERE " + whereSql;

            _tempCommand.CommandText = strSql;

            OleDbDataReader dr;

            // On success the reader stays open until the close calls after the comparison.
            try
            {
                _connection.Open();
                dr = _tempCommand.ExecuteReader();
            }
            catch
            {
                _connection.Close();
                return AwSrcRowState.Failed;
            }

            if (dr.Read())
            {
                try
                {
                    for (int i = 0; i < _editUnPkColsName.Length; i++)
                    {
                        srcRow[_editUnPkColsName[i]] = dr[_editUnPkColsName[i]];

                        // object.Equals requires the same boxed type as well as the same value: an
                        // Int32 5 does not equal an Int64 5, while two DBNull values are equal.
                        if (!tempRow[_editUnPkColsName[i]].Equals(dr[_editUnPkColsName[i]]))
                        {
                            srcRowState = 1;
                        }
                    }
                }
                catch
                {
                    // An error on any column overrides an earlier Modified result and yields
                    // Failed.
                    srcRowState = 3;
                }
            }
            else
            {
                srcRowState = 2;
            }

            dr.Close();
            _connection.Close();

            switch (srcRowState)
            {
                case 0 :
                    return AwSrcRowState.Unchanged;
                case 1 :
                    return AwSrcRowState.Modified;
                case 2 :
                    return AwSrcRowState.Deleted;
                default :
                    return AwSrcRowState.Failed;
            }
        }

        /// <summary>
        /// Columns not named keep the defaults the table got from FillSchema. A duplicate key or a
        /// bad column name is caught and returns false, and unequal array lengths throw before
        /// anything is added.
        /// </summary>
        public bool AddNewRow(string[] colsName, object[] colsValue, bool update)
        {
            if (colsName.Length != colsValue.Length)
            {
                string strErr = "Error : Array length is not right.    ";
                throw new Exception(strErr);
            }

            try
            {
                DataRow newRow = _dv.Table.NewRow();

                for (int i = 0; i < colsName.Length; i++)
                {
                    newRow[colsName[i]] = colsValue[i];
                }

                newRow.EndEdit();
                _dv.Table.Rows.Add(newRow);

                // UpdateAdded writes every Added row in the table, including ones added earlier
                // without update.
                if (update)
                {
                    return UpdateAdded();
                }

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Looks up the key values at the view position and deletes by those keys.
        /// </summary>
        public AwDeleteRowResult DeleteRow(int rowIndex, bool update)
        {
            return DeleteRow(GetPrimaryKeyColsValue(rowIndex), update);
        }

        /// <summary>
        /// Acts on the source state found by GetSrcRowState, which opens its own connection. If the
        /// source is unchanged the row is marked deleted and optionally written at once. A
        /// source-modified row is reported as a conflict and left as it is locally.
        /// </summary>
        public AwDeleteRowResult DeleteRow(object[] primaryKeyColsValue, bool update)
        {
            if (primaryKeyColsValue.Length != _pkColsName.Length)
            {
                string message = "Error : Array length is not right.    ";
                throw new Exception(message);
            }

            DataRow curRow = _ds.Tables[TABLE_NAME].Rows.Find(primaryKeyColsValue);

            if (curRow == null)
            {
                return AwDeleteRowResult.Failed;
            }

            switch (GetSrcRowState(primaryKeyColsValue))
            {
                case AwSrcRowState.Unchanged :
                    curRow.Delete();
                    if (update)
                    {
                        // updateRow sends only this row, through the DELETE command.
                        if (updateRow(curRow))
                            return AwDeleteRowResult.Succeeded;
                        else
                            return AwDeleteRowResult.Failed;
                    }
                    else
                    {
                        return AwDeleteRowResult.Succeeded;
                    }
                case AwSrcRowState.NotAdded :
                    // RejectChanges on an Added row detaches it, so it leaves the table without
                    // any database call.
                    curRow.RejectChanges();
                    return AwDeleteRowResult.Succeeded;
                case AwSrcRowState.Deleted :
                    curRow.Delete();
                    // AcceptChanges on a Deleted row removes it from the table, so no DELETE is
                    // sent for a row the source has already lost.
                    curRow.AcceptChanges();
                    return AwDeleteRowResult.Succeeded;
                case AwSrcRowState.Modified :
                    return AwDeleteRowResult.ConflictSrcModified;
                case AwSrcRowState.Failed :
                    return AwDeleteRowResult.Failed;
                default :
                    return AwDeleteRowResult.Failed;
            }
        }

        public AwUpdateRowResult UpdateRow(int rowIndex)
        {
            return UpdateRow(GetPrimaryKeyColsValue(rowIndex));
        }

        /// <summary>
        /// A row in the Unchanged state returns at once without a query. An Added row gets NotAdded
        /// from GetSrcRowState, which falls to the default and yields Failed, so new rows are
        /// written through UpdateAdded or Update.
        /// </summary>
        public AwUpdateRowResult UpdateRow(object[] primaryKeyColsValue)
        {
            if (primaryKeyColsValue.Length != _pkColsName.Length)
            {
                string message = "Error : Array length is not right.    ";
                throw new Exception(message);
            }

            DataRow curRow = _ds.Tables[TABLE_NAME].Rows.Find(primaryKeyColsValue);

            if (curRow == null)
            {
                return AwUpdateRowResult.Failed;
            }

            if (curRow.RowState == DataRowState.Unchanged)
            {
                return AwUpdateRowResult.Unchanged;
            }

            switch (GetSrcRowState(primaryKeyColsValue))
            {
                case AwSrcRowState.Unchanged :
                    // The UPDATE is sent only after the source was seen to still match this row's
                    // original values.
                    if (updateRow(curRow))
                        return AwUpdateRowResult.Succeeded;
                    else
                        return AwUpdateRowResult.Failed;
                case AwSrcRowState.Modified :
                    return AwUpdateRowResult.ConflictSrcModified;
                case AwSrcRowState.Deleted :
                    return AwUpdateRowResult.ConflictSrcDeleted;
                default :
                    return AwUpdateRowResult.Failed;
            }
        }

        public AwRefreshRowResult RefreshRow(int rowIndex)
        {
            return RefreshRow(GetPrimaryKeyColsValue(rowIndex));
        }

        /// <summary>
        /// Copies the source values of editable non-key columns that are not read-only into the
        /// row, then accepts, so the row becomes Unchanged and its Original version matches the
        /// source, and the next GetSrcRowState reports Unchanged. A missing source row gives
        /// SrcDeleted and leaves the local row as it is.
        /// </summary>
        public AwRefreshRowResult RefreshRow(object[] primaryKeyColsValue)
        {
            if (primaryKeyColsValue.Length != _pkColsName.Length)
            {
                string message = "Error : Array length is not right.    ";
                throw new Exception(message);
            }

            DataRow curRow = _ds.Tables[TABLE_NAME].Rows.Find(primaryKeyColsValue);

            if (curRow == null)
            {
                return AwRefreshRowResult.Failed;
            }

            string strSql = "";
            string whereSql = "";

            _tempCommand.Parameters.Clear();

            for (int i = 0; i < _pkColsName.Length; i++)
            {
                if (whereSql != "") whereSql += " AND ";
                whereSql = whereSql + "[" + _pkColsName[i] + "] = ?";
                // Unlike GetSrcRowState, the lookup here uses the current key values.
                _tempCommand.Parameters.AddWithValue("@pk" + i, curRow[_pkColsName[i]]);
            }

            strSql = strSql + "SELECT * FROM " + _srcTableName + " ";
            strSql = strSql + "WHERE " + whereSql;

            _tempCommand.CommandText = strSql;

            OleDbDataReader dr;

            try
            {
                _connection.Open();
                dr = _tempCommand.ExecuteReader();
            }
            catch
            {
                _connection.Close();
                return AwRefreshRowResult.Failed;
            }

            if (dr.Read())
            {
                try
                {
                    for (int i = 0; i < _editUnPkColsName.Length; i++)
                    {
                        if (!_dv.Table.Columns[_editUnPkColsName[i]].ReadOnly)
                            curRow[_editUnPkColsName[i]] = dr[_editUnPkColsName[i]];
                    }

                    // AcceptChanges also discards any other pending local edits to the row.
                    curRow.EndEdit();
                    curRow.AcceptChanges();

                    dr.Close();
                    _connection.Close();

                    return AwRefreshRowResult.Succeeded;
                }
                catch
                {
                    dr.Close();
                    _connection.Close();

                    return AwRefreshRowResult.Failed;
                }
            }
            else
            {
                dr.Close();
                _connection.Close();

                return AwRefreshRowResult.SrcDeleted;
            }
        }

        /// <summary>
        /// Reads the key values from the view row at that position, in source-key column order,
        /// ready for the lookup overloads.
        /// </summary>
        public object[] GetPrimaryKeyColsValue(int rowIndex)
        {
            int length = _pkColsName.Length;
            object[] temp = new object[length];

            if (_dv[rowIndex] != null)
            {
                for (int i = 0; i < length; i++)
                {
                    temp[i] = _dv[rowIndex][_pkColsName[i]];
                }

                return temp;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Linear scan of the view that returns the first position where every key value is Equal,
        /// or -1. For keys {1, "A"} at view position 3 it returns 3, but passing a long 1 for an
        /// Int32 column matches nothing, because Equals compares boxed types.
        /// </summary>
        public int GetRowIndex(object[] primaryKeyColsValue)
        {
            if (primaryKeyColsValue.Length != _pkColsName.Length)
            {
                string message = "Error : Array length is not right.    ";
                throw new Exception(message);
            }

            int resultValue = -1;

            for (int i = 0; i < _dv.Count; i++)
            {
                int pkColsEqualFlag = 0;

                for (int j = 0; j < _pkColsName.Length; j++)
                {
                    if (_dv[i][_pkColsName[j]].Equals(primaryKeyColsValue[j]))
                    {
                        pkColsEqualFlag++;
                    }
                }

                if (pkColsEqualFlag == _pkColsName.Length)
                {
                    resultValue = i;
                    break;
                }
            }

            return resultValue;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Sends a single row; the adapter chooses UPDATE, INSERT or DELETE from the row's state,
        /// and a thrown error returns false after closing the connection.
        /// </summary>
        private bool updateRow(DataRow row)
        {
            try
            {
                _connection.Open();
                _dataAdapter.Update(new DataRow[] { row });
                _connection.Close();
                return true;
            }
            catch
            {
                _connection.Close();
                return false;
            }
        }

        /// <summary>
        /// With edit key [ID], edit non-keys [Name], [Qty] and source key [ID], this builds "UPDATE
        /// T SET [ID] = ? , [Name] = ? , [Qty] = ? WHERE ([ID] = ?) ". The WHERE clause compares
        /// key columns only, so the source comparison happens in UpdateRow and DeleteRow and not in
        /// the batch Update members.
        /// </summary>
        private void setupUpdateCommand()
        {
            OleDbParameter param;
            string strSql = "";
            string setSql = "";
            string whereSql = "";

            for (int i = 0; i < _editPkColsCount; i++)
            {
                if (setSql != "") setSql += ", ";
                setSql = setSql + "[" + _editPkColsName[i] + "] = ? ";
            }

            for (int i = 0; i < _editUnPkColsCount; i++)
            {
                if (setSql != "") setSql += ", ";
                setSql = setSql + "[" + _editUnPkColsName[i] + "] = ? ";
            }

            for (int i = 0; i < _pkColsCount; i++)
            {
                if (whereSql != "") whereSql += "AND ";
                whereSql = whereSql + "([" + _pkColsName[i] + "] = ?) ";
            }

            strSql = "UPDATE " 
                     + _srcTableName 
                     + " SET " 
                     + setSql 
                     + "WHERE " 
                     + whereSql;

            _updateCommand.CommandText = strSql;
            _updateCommand.Parameters.Clear();

            // Parameters are added in the same order as the placeholders, because OLE DB binds by
            // position. SET values take the Current version by default.
            for (int i = 0; i < _editPkColsCount; i++)
            {
                param 
                    = _dataAdapter.UpdateCommand.Parameters.Add(
                      "@" + _editPkColsName[i], _editPkColsType[i]);
                param.SourceColumn = _editPkColsName[i];
            }

            for (int i = 0; i < _editUnPkColsCount; i++)
            {
                param 
                    = _dataAdapter.UpdateCommand.Parameters.Add(
                      "@" + _editUnPkColsName[i], _editUnPkColsType[i]);
                param.SourceColumn = _editUnPkColsName[i];
            }

            for (int i = 0; i < _pkColsCount; i++)
            {
                param 
                    = _dataAdapter.UpdateCommand.Parameters.Add(
                      "@" + _pkColsName[i], _pkColsType[i]);
                param.SourceColumn = _pkColsName[i];
                // WHERE values use the Original version, so a row whose key was edited still
                // updates its old source row.
                param.SourceVersion = DataRowVersion.Original;
            }
        }

        /// <summary>
        /// Inserts every source key column, whether editable or not, plus the editable non-key
        /// columns. For key [ID] and non-key [Name] it builds "INSERT INTO T ([ID] , [Name] )
        /// VALUES (? , ? )", with parameters in the same order.
        /// </summary>
        private void setupInsertCommand()
        {
            OleDbParameter param;

            string strSql = "";
            string insertColsSql = "";
            string insertValueSql = "";

            for (int i = 0; i < _pkColsCount; i++)
            {
                if (insertColsSql != "") insertColsSql += ", ";
                insertColsSql = insertColsSql + "[" + _pkColsName[i] + "] ";

                if (insertValueSql != "") insertValueSql += ", ";
                insertValueSql += "? ";
            }

            for (int i = 0; i < _editUnPkColsCount; i++)
            {
                if (insertColsSql != "") insertColsSql += ", ";
                insertColsSql = insertColsSql + "[" + _editUnPkColsName[i] + "] ";

                if (insertValueSql != "") insertValueSql += ", ";
                insertValueSql += "? ";
            }

            strSql = "INSERT INTO "
                   + _srcTableName
                   + " ("
                   + insertColsSql
                   + ") ";

            strSql = strSql + "VALUES (" + insertValueSql + ")";

            _insertCommand.CommandText = strSql;
            _insertCommand.Parameters.Clear();

            for (int i = 0; i < _pkColsCount; i++)
            {
                param
                    = _dataAdapter.InsertCommand.Parameters.Add(
                      "@_" + _pkColsName[i], _pkColsType[i]);
                param.SourceColumn = _pkColsName[i];
            }

            for (int i = 0; i < _editUnPkColsCount; i++)
            {
                param
                    = _dataAdapter.InsertCommand.Parameters.Add(
                      "@_" + _editUnPkColsName[i], _editUnPkColsType[i]);
                param.SourceColumn = _editUnPkColsName[i];
            }
        }

        /// <summary>
        /// For keys [ID] and [Code] it builds "DELETE FROM T WHERE ([ID] = ?) AND ([Code] = ?) ".
        /// </summary>
        private void setupDeleteCommand()
        {
            OleDbParameter param;

            string strSql = "";
            string whereSql = "";

            for (int i = 0; i < _pkColsCount; i++)
            {
                if (whereSql != "") whereSql += "AND ";
                whereSql = whereSql + "([" + _pkColsName[i] + "] = ?) ";
            }

            strSql = "DELETE FROM " + _srcTableName + " WHERE " + whereSql;

            _deleteCommand.CommandText = strSql;
            _deleteCommand.Parameters.Clear();

            for (int i = 0; i < _pkColsCount; i++)
            {
                param
                    = _dataAdapter.DeleteCommand.Parameters.Add(
                      "@_" + _pkColsName[i], _pkColsType[i]);
                param.SourceColumn = _pkColsName[i];
                // Original is the version a Deleted row still holds, so the key values are taken
                // from it.
                param.SourceVersion = DataRowVersion.Original;
            }
        }

        /// <summary>
        /// Reads the whole source table's schema into a scratch table to get its column names and
        /// primary key, whatever the Fill query returned. A column of the loaded table is editable
        /// when it is not read-only, or is in the given edit list, and also exists in the source.
        /// It is then sorted by whether it is a source key. For loaded columns ID, Name, Note where
        /// ID is the key and Note is not in the source, auto mode gives edit keys [ID] and non-keys
        /// [Name].
        /// </summary>
        private void setupColsSchema()
        {
            DataTable dt = _ds.Tables[TABLE_NAME];

            string strSql = "SELECT * FROM " + _srcTableName;
            _tempCommand.Parameters.Clear();
            _tempCommand.CommandText = strSql;
            _tempDataAdapter.SelectCommand = _tempCommand;
            DataTable dtTemp = new DataTable();
            try
            {
                _connection.Open();
                _tempDataAdapter.FillSchema(dtTemp, SchemaType.Mapped);
                _connection.Close();
            }
            catch
            {
                _connection.Close();
                // Rethrows after closing so that Fill's catch returns false.
                throw;
            }

            string[] strColsName 
                        = new string[dtTemp.Columns.Count];
            for (int i = 0; i < dtTemp.Columns.Count; i++)
            {
                strColsName[i] = dtTemp.Columns[i].ColumnName;
            }

            DataColumn[] dtPrimaryKey = dtTemp.PrimaryKey;
            string[] strPkColsName 
                        = new string[dtPrimaryKey.Length];
            Type[] strPkColsType 
                        = new Type[dtPrimaryKey.Length];
            for (int i = 0; i < dtPrimaryKey.Length; i++)
            {
                strPkColsName[i] = dtPrimaryKey[i].ColumnName;
                strPkColsType[i] = dtPrimaryKey[i].DataType;
            }
            _pkColsName = strPkColsName;
            _pkColsType = strPkColsType;
            _pkColsCount = _pkColsName.Length;

            // Sized to the loaded column count as an upper bound, then copied into exact-length
            // arrays once the counts are known.
            string[] pkColsNameTemp 
                        = new string[dt.Columns.Count];
            Type[] pkColsTypeTemp 
                        = new Type[dt.Columns.Count];
            string[] unPkColsNameTemp 
                        = new string[dt.Columns.Count];
            Type[] unPkColsTypeTemp 
                        = new Type[dt.Columns.Count];
            DataColumn curColumn = new DataColumn();
            int pkColsCount = 0;
            int unPkColsCount = 0;
            for (int i = 0; i < dt.Columns.Count; i++)
            {
                bool canModify = false;
                bool isPkCols = false;

                curColumn = dt.Columns[i];

                if (_isEditColsAuto)
                {
                    if (!curColumn.ReadOnly)
                    {
                        canModify = true;
                    }
                }
                else
                {
                    for (int j = 0; j < _editColsName.Length; j++)
                    {
                        if (_editColsName[j] == curColumn.ColumnName)
                        {
                            canModify = true;
                            break;
                        }
                    }
                }

                // The second test drops columns that exist only in the query result, such as
                // computed or aliased columns, which the write commands could not name.
                if (canModify)
                {
                    canModify = false;
                    for (int j = 0; j < strColsName.Length; j++)
                    {
                        if (strColsName[j] == curColumn.ColumnName)
                        {
                            canModify = true;
                            break;
                        }
                    }
                }

                if (canModify)
                {
                    for (int j = 0; j < strPkColsName.Length; j++)
                    {
                        if (strPkColsName[j] == curColumn.ColumnName)
                        {
                            isPkCols = true;
                            break;
                        }
                    }
                    if (isPkCols)
                    {
                        pkColsNameTemp[pkColsCount] = curColumn.ColumnName;
                        pkColsTypeTemp[pkColsCount] = curColumn.DataType;
                        pkColsCount++;
                    }
                    else
                    {
                        unPkColsNameTemp[unPkColsCount] = curColumn.ColumnName;
                        unPkColsTypeTemp[unPkColsCount] = curColumn.DataType;
                        unPkColsCount++;
                    }
                }
            }

            _editPkColsCount = pkColsCount;
            _editUnPkColsCount = unPkColsCount;

            _editPkColsName = new string[_editPkColsCount];
            _editPkColsType = new Type[_editPkColsCount];
            for (int i = 0; i < _editPkColsCount; i++)
            {
                _editPkColsName[i] = pkColsNameTemp[i];
                _editPkColsType[i] = pkColsTypeTemp[i];
            }
            _editUnPkColsName = new string[_editUnPkColsCount];
            _editUnPkColsType = new Type[_editUnPkColsCount];
            for (int i = 0; i < _editUnPkColsCount; i++)
            {
                _editUnPkColsName[i] = unPkColsNameTemp[i];
                _editUnPkColsType[i] = unPkColsTypeTemp[i];
            }

            // When EditColsName was set, the flag stays false, so the next Fill filters this
            // already-filtered list again.
            _editColsName 
                = new string[_editPkColsCount + _editUnPkColsCount];
            for (int i = 0; i < _editPkColsCount; i++)
            {
                _editColsName[i] = pkColsNameTemp[i];
            }
            for (int i = 0; i < _editUnPkColsCount; i++)
            {
                _editColsName[_editPkColsCount + i] = unPkColsNameTemp[i];
            }
        }

        #endregion
    }
}
