using System;
using System.Data;
using System.Data.OleDb;

namespace Telsano.Data
{
    /// <summary>
    /// Data access object for a single table of a Jet database.
    /// </summary>
    public class AwDbExData
    {
        #region Class Memebers
        /// <summary>
        /// Data table name is "DataTable" always.
        /// </summary>
        private const string TABLE_NAME = "DataTable";
        /// <summary>
        /// Connection string for Microsoft Jet engine 4.0.
        /// </summary>
        private const string JET_CONN_STR = "Provider=Microsoft.Jet.OLEDB.4.0;" +
            "Data Source=";
        /// <summary>
        /// Data source file name.
        /// </summary>
        private string _srcFileName;
        /// <summary>
        /// Data source table name.
        /// </summary>
        private string _srcTableName;
        /// <summary>
        /// The number of count of primary key columns.
        /// </summary>
        private int _pkColsCount;
        /// <summary>
        /// This is array of primary key columns name.
        /// </summary>
        private string[] _pkColsName;
        /// <summary>
        /// This is array of primary key columns type.
        /// </summary>
        private Type[] _pkColsType;
        /// <summary>
        /// This is array of all user-editable columns name.
        /// </summary>
        private string[] _editColsName;
        /// <summary>
        /// This is array of user-editable primary key columns name.
        /// 这是主键列中能够被程序员更改的、列名的数组。
        /// </summary>
        private string[] _editPkColsName;
        /// <summary>
        /// This is array of user-editable not-primary key columns name.
        /// 这是非主键列中能够被程序员更改的、列名的数组。
        /// </summary>
        private string[] _editUnPkColsName;
        /// <summary>
        /// This is array of user-editable primary key columns type.
        /// </summary>
        private Type[] _editPkColsType;
        /// <summary>
        /// This is array of user-editable not-primary key columns type.
        /// </summary>
        private Type[] _editUnPkColsType;
        /// <summary>
        /// The number of count of user-editable primary key columns.
        /// </summary>
        private int _editPkColsCount;
        /// <summary>
        /// The number of count of user-editable not-primary key columns.
        /// </summary>
        private int _editUnPkColsCount;
        /// <summary>
        /// The instance of OleDbDataAdapter.
        /// </summary>
        private OleDbDataAdapter _dataAdapter =
            new OleDbDataAdapter();
        /// <summary>
        /// The instance of OleDbConnection.
        /// </summary>
        private OleDbConnection _connection =
            new OleDbConnection();
        /// <summary>
        /// The instance of OleDbCommand to table query.
        /// </summary>
        private OleDbCommand _selectCommand =
            new OleDbCommand();
        /// <summary>
        /// The instance of OleDbCommand to table update.
        /// </summary>
        private OleDbCommand _updateCommand =
            new OleDbCommand();
        /// <summary>
        /// The instance of OleDbCommand to table insert.
        /// </summary>
        private OleDbCommand _insertCommand =
            new OleDbCommand();
        /// <summary>
        /// The instance of OleDbCommand to table delete.
        /// </summary>
        private OleDbCommand _deleteCommand =
            new OleDbCommand();
        /// <summary>
        /// The instance of OleDbDataAdapter for getting source table row.
        /// </summary>
        private OleDbDataAdapter _tempDataAdapter =
            new OleDbDataAdapter();
        /// <summary>
        /// The instance of OleDbCommand for getting source table row.
        /// </summary>
        private OleDbCommand _tempCommand =
            new OleDbCommand();
        /// <summary>
        /// The instance of DataSet.
        /// </summary>
        private DataSet _ds =
            new DataSet();
        /// <summary>
        /// The instance of DataView.
        /// </summary>
        private DataView _dv =
            new DataView();
        /// <summary>
        /// Check if set value to edit columns automatically.
        /// </summary>
        private bool _isEditColsAuto = true;
        #endregion

        #region Constructors
        /// <summary>
        /// This is class constructor.
        /// </summary>
        /// <param name="srcFileName" type="string">
        /// <para>
        /// This is data source file name.
        /// </para>
        /// </param>
        /// <param name="srcTableName" type="string">
        /// <para>
        /// This is data source table name.
        /// </para>
        /// </param>
        public AwDbExData(string srcFileName, string srcTableName)
        {
            this._srcFileName = srcFileName;
            this._srcTableName = srcTableName;
            this._connection.ConnectionString = JET_CONN_STR + _srcFileName;
            this._selectCommand.Connection = _connection;
            this._updateCommand.Connection = _connection;
            this._insertCommand.Connection = _connection;
            this._deleteCommand.Connection = _connection;
            this._dataAdapter.SelectCommand = _selectCommand;
            this._dataAdapter.UpdateCommand = _updateCommand;
            this._dataAdapter.InsertCommand = _insertCommand;
            this._dataAdapter.DeleteCommand = _deleteCommand;
            this._tempCommand.Connection = _connection;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Data source file name is read-only.
        /// </summary>
        public string SrcFileName
        {
            get
            {
                return _srcFileName;
            }
        }

        /// <summary>
        /// Data source table name is read-only.
        /// </summary>
        public string SrcTableName
        {
            get
            {
                return _srcTableName;
            }
        }

        /// <summary>
        /// This is array of user-editable columns name.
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
        /// This is array of primary key columns name.
        /// </summary>
        public string[] PrimaryKeyColsName
        {
            get
            {
                return _pkColsName;
            }
        }

        /// <summary>
        /// A DataTable of the data object.
        /// </summary>
        public DataTable Table
        {
            get
            {
                return _ds.Tables[TABLE_NAME];
            }
        }

        /// <summary>
        /// A DataView of the data object.
        /// </summary>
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
        /// This method is used to execute this query.
        /// </summary>
        /// <param name="sql" type="string">
        /// <para>
        /// A textual of database query to be used.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// If Succeeded or Failed.
        /// </para>
        /// </returns>
        public bool Fill(string sql)
        {
            this._selectCommand.CommandText = sql;
            try
            {
                _connection.Open();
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
                setupColsSchema();
            }
            catch
            {
                return false;
            }

            setupUpdateCommand();
            setupInsertCommand();
            setupDeleteCommand();

            this._dv = _ds.Tables[TABLE_NAME].DefaultView;
            return true;
        }

        /// <summary>
        /// This method is used to fill this data object again.
        /// An original SqlCommand of query will be used.
        /// </summary>
        /// <returns>
        /// <para>
        /// If Succeeded or Failed.
        /// </para>
        /// </returns>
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
        /// This method just deletes all rows from local table.
        /// </summary>
        /// <returns>
        /// <para>
        /// If Succeeded or Failed.
        /// </para>
        /// </returns>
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
        /// This method is used to update modification all into the source data table.
        /// </summary>
        /// <returns>
        /// <para>
        /// If Succeeded or Failed.
        /// </para>
        /// </returns>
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
        /// This method is used to update only deleted rows into the source data table.
        /// </summary>
        /// <returns>
        /// <para>
        /// If Succeeded or Failed.
        /// </para>
        /// </returns>
        public bool UpdateDeleted()
        {
            try
            {
                _connection.Open();
                _dataAdapter.Update(_ds.Tables[TABLE_NAME].Select(null, null, DataViewRowState.Deleted));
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
        /// This method is used to update only modified rows into the source data table.
        /// </summary>
        /// <returns>
        /// <para>
        /// If Succeeded or Failed.
        /// </para>
        /// </returns>
        public bool UpdateModifiedCurrent()
        {
            try
            {
                _connection.Open();
                _dataAdapter.Update(_ds.Tables[TABLE_NAME].Select(null, null, DataViewRowState.ModifiedCurrent));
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
        /// This method is used to update only added rows into the source data table.
        /// </summary>
        /// <returns>
        /// <para>
        /// If Succeeded or Failed.
        /// </para>
        /// </returns>
        public bool UpdateAdded()
        {
            try
            {
                _connection.Open();
                _dataAdapter.Update(_ds.Tables[TABLE_NAME].Select(null, null, DataViewRowState.Added));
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
        /// This method is used to get DataRow.
        /// </summary>
        /// <param name="rowIndex" type="int">
        /// <para>
        /// The index number of the row in this view.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// If Succeeded then the found DataRow, otherwise null.
        /// </para>
        /// </returns>
        public DataRow GetDataRow(int rowIndex)
        {
            return GetDataRow(GetPrimaryKeyColsValue(rowIndex));
        }

        /// <summary>
        /// This method is used to get DataRow.
        /// </summary>
        /// <param name="primaryKeyColsValue" type="object[]">
        /// <para>
        /// An array of primary key columns value.
        /// The array length must be the same value as the PrimaryKeyColsName property.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// If Succeeded then the found DataRow, otherwise null.
        /// </para>
        /// </returns>
        public DataRow GetDataRow(object[] primaryKeyColsValue)
        {
            return _ds.Tables[TABLE_NAME].Rows.Find(primaryKeyColsValue);
        }

        /// <summary>
        /// This method is used to get local row state.
        /// </summary>
        /// <param name="rowIndex" type="int">
        /// <para>
        /// The index number of the row in this view.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// If Succeeded then AwRowState as local row state, otherwise no result to Failed.
        /// </para>
        /// </returns>
        public AwRowState GetRowState(int rowIndex)
        {
            return GetRowState(GetPrimaryKeyColsValue(rowIndex));
        }

        /// <summary>
        /// This method is used to get local row state.
        /// </summary>
        /// <param name="primaryKeyColsValue" type="object[]">
        /// <para>
        /// An array of primary key columns value.
        /// The array length must be the same value as the PrimaryKeyColsName property.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// If Succeeded then AwRowState as local row state, otherwise no result to Failed.
        /// </para>
        /// </returns>
        public AwRowState GetRowState(object[] primaryKeyColsValue)
        {
            if (primaryKeyColsValue.Length != _pkColsName.Length)
            {
                string msg = "Error : Array length is not right.    ";
                throw new Exception(msg);
            }

            DataRow tempRow = _ds.Tables[TABLE_NAME].Rows.Find(primaryKeyColsValue);
            if (tempRow == null)
            {
                return AwRowState.Failed;
            }
            DataRowState ds = tempRow.RowState;
            switch (ds)
            {
                case DataRowState.Added:
                    return AwRowState.Added;

                case DataRowState.Deleted:
                    return AwRowState.Deleted;

                case DataRowState.Detached:
                    return AwRowState.Detached;

                case DataRowState.Modified:
                    return AwRowState.Modified;

                case DataRowState.Unchanged:
                    return AwRowState.Unchanged;

                default:
                    return AwRowState.Failed;
            }
        }

        /// <summary>
        /// This method is used to get source row state.
        /// </summary>
        /// <param name="rowIndex" type="int">
        /// <para>
        /// The index number of the row in this view.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// If Succeeded then AwSrcRowState as source row state, otherwise no result to Failed.
        /// </para>
        /// </returns>
        public AwSrcRowState GetSrcRowState(int rowIndex)
        {
            return GetSrcRowState(GetPrimaryKeyColsValue(rowIndex));
        }

        /// <summary>
        /// This method is used to get source row state.
        /// </summary>
        /// <param name="primaryKeyColsValue" type="object[]">
        /// <para>
        /// An array of primary key columns value.
        /// The array length must be the same value as the PrimaryKeyColsName property.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// If Succeeded then AwSrcRowState as source row state, otherwise no result to Failed.
        /// </para>
        /// </returns>
        public AwSrcRowState GetSrcRowState(object[] primaryKeyColsValue)
        {
            if (primaryKeyColsValue.Length != _pkColsName.Length)
            {
                string msg = "Error : Array length is not right.    ";
                throw new Exception(msg);
            }

            DataRow tempRow = _ds.Tables[TABLE_NAME].Rows.Find(primaryKeyColsValue);
            if (tempRow == null)
            {
                return AwSrcRowState.Failed;
            }
            if (tempRow.RowState == DataRowState.Added)
            {
                return AwSrcRowState.NotAdded;
            }

            DataRow row1 = _dv.Table.NewRow();
            DataRow row2 = _dv.Table.NewRow();

            int i;
            for (i = 0; i < _editUnPkColsName.Length; i++)
            {
                row2[_editUnPkColsName[i]] = tempRow[_editUnPkColsName[i]];
            }
            for (i = 0; i < _editPkColsName.Length; i++)
            {
                row2[_editPkColsName[i]] = tempRow[_editPkColsName[i]];
            }

            tempRow.RejectChanges();
            for (i = 0; i < _editUnPkColsName.Length; i++)
            {
                row1[_editUnPkColsName[i]] = tempRow[_editUnPkColsName[i]];
                if (_dv.Table.Columns[_editUnPkColsName[i]].ReadOnly == false &&
                    tempRow[_editUnPkColsName[i]].Equals(row2[_editUnPkColsName[i]]) == false)
                {
                    tempRow[_editUnPkColsName[i]] = row2[_editUnPkColsName[i]];
                }
            }
            for (i = 0; i < _editPkColsName.Length; i++)
            {
                if (_dv.Table.Columns[_editPkColsName[i]].ReadOnly == false &&
                    tempRow[_editPkColsName[i]].Equals(row2[_editPkColsName[i]]) == false)
                {
                    tempRow[_editPkColsName[i]] = row2[_editPkColsName[i]];
                }
            }
            tempRow.EndEdit();

            int i1 = 0;
            DataRow tempRow2 = _dv.Table.NewRow();
            string tempStr, tempStr2;
            int i2;
            tempStr = "";
            tempStr2 = "";
            this._tempCommand.Parameters.Clear();
            for (i2 = 0; i2 < _pkColsName.Length; i2++)
            {
                if (tempStr2 == "")
                {
                    tempStr2 = "[" + _pkColsName[i2] + "] = ?";
                }
                else
                {
                    tempStr2 = tempStr2 + " AND [" + _pkColsName[i2] + "] = ?";
                }
                this._tempCommand.Parameters.AddWithValue("@" + _pkColsName[i2], tempRow[_pkColsName[i2], DataRowVersion.Original]);
            }
            tempStr = tempStr + "SELECT * FROM " + _srcTableName + " ";
            tempStr = tempStr + "WHERE " + tempStr2;
            this._tempCommand.CommandText = tempStr;
            OleDbDataReader reader;
            try
            {
                _connection.Open();
                reader = this._tempCommand.ExecuteReader();
            }
            catch
            {
                _connection.Close();
                return AwSrcRowState.Failed;
            }

            if (reader.Read())
            {
                try
                {
                    for (i2 = 0; i2 < _editUnPkColsName.Length; i2++)
                    {
                        tempRow2[_editUnPkColsName[i2]] = reader[_editUnPkColsName[i2]];
                        if (row1[_editUnPkColsName[i2]].Equals(
                            reader[_editUnPkColsName[i2]]) == false)
                        {
                            i1 = 1;
                        }
                    }
                }
                catch
                {
                    i1 = 3;
                }
            }
            else
            {
                i1 = 2;
            }
            reader.Close();
            _connection.Close();
            switch (i1)
            {
                case 0:
                    return AwSrcRowState.Unchanged;

                case 1:
                    return AwSrcRowState.Modified;

                case 2:
                    return AwSrcRowState.Deleted;

                default:
                    return AwSrcRowState.Failed;
            }
        }

        /// <summary>
        /// This method is used to add a new row locally.
        /// </summary>
        /// <param name="colsName" type="string[]">
        /// <para>
        /// An array of columns name in this new row.
        /// </para>
        /// </param>
        /// <param name="colsValue" type="object[]">
        /// <para>
        /// An array of columns value in this new row.
        /// </para>
        /// </param>
        /// <param name="update" type="bool">
        /// <para>
        /// Supporting update into the source table directly.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// If Succeeded or Failed.
        /// </para>
        /// </returns>
        public bool AddNewRow(string[] colsName, object[] colsValue, bool update)
        {
            if (colsName.Length != colsValue.Length)
            {
                string msg = "Error : Array length is not right.    ";
                throw new Exception(msg);
            }

            try
            {
                DataRow tempRow = _dv.Table.NewRow();
                for (int i = 0; i < colsName.Length; i++)
                {
                    tempRow[colsName[i]] = colsValue[i];
                }
                tempRow.EndEdit();
                _dv.Table.Rows.Add(tempRow);

                if (update)
                {
                    return UpdateAdded();
                }
                else
                {
                    return true;
                }
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// This method is used to delete a row locally.
        /// </summary>
        /// <param name="rowIndex" type="int">
        /// <para>
        /// The index number of the row in this view.
        /// </para>
        /// </param>
        /// <param name="update" type="bool">
        /// <para>
        /// Supporting update into the source table directly.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// AwDeleteRowResult as the result code in trying to delete the row.
        /// </para>
        /// </returns>
        public AwDeleteRowResult DeleteRow(int rowIndex, bool update)
        {
            return DeleteRow(GetPrimaryKeyColsValue(rowIndex), update);
        }

        /// <summary>
        /// This method is used to delete a row locally.
        /// </summary>
        /// <param name="primaryKeyColsValue" type="object[]">
        /// <para>
        /// An array of primary key columns value.
        /// The array length must be the same value as the PrimaryKeyColsName property.
        /// </para>
        /// </param>
        /// <param name="update" type="bool">
        /// <para>
        /// Supporting update into the source table directly.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// AwDeleteRowResult as the result code in trying to delete the row.
        /// </para>
        /// </returns>
        public AwDeleteRowResult DeleteRow(object[] primaryKeyColsValue, bool update)
        {
            if (primaryKeyColsValue.Length != _pkColsName.Length)
            {
                string msg = "Error : Array length is not right.    ";
                throw new Exception(msg);
            }

            DataRow tempRow = _ds.Tables[TABLE_NAME].Rows.Find(primaryKeyColsValue);
            if (tempRow == null)
            {
                return AwDeleteRowResult.Failed;
            }

            AwSrcRowState ssc = GetSrcRowState(primaryKeyColsValue);
            bool result;
            switch (ssc)
            {
                case AwSrcRowState.Unchanged:
                    tempRow.Delete();
                    if (update)
                    {
                        try
                        {
                            _connection.Open();
                            _dataAdapter.Update(new DataRow[] { tempRow });
                            _connection.Close();
                            result = true;
                        }
                        catch
                        {
                            _connection.Close();
                            result = false;
                        }
                        if (result == true)
                        {
                            return AwDeleteRowResult.Succeeded;
                        }
                        else
                        {
                            return AwDeleteRowResult.Failed;
                        }
                    }
                    else
                    {
                        return AwDeleteRowResult.Succeeded;
                    }
                case AwSrcRowState.NotAdded:
                    tempRow.RejectChanges();
                    return AwDeleteRowResult.Succeeded;

                case AwSrcRowState.Deleted:
                    tempRow.Delete();
                    tempRow.AcceptChanges();
                    return AwDeleteRowResult.Succeeded;

                case AwSrcRowState.Modified:
                    return AwDeleteRowResult.ConflictSrcModified;

                case AwSrcRowState.Failed:
                    return AwDeleteRowResult.Failed;

                default:
                    return AwDeleteRowResult.Failed;
            }
        }

        /// <summary>
        /// This method is used to update a self-editted row to be modified in the table.
        /// </summary>
        /// <param name="rowIndex" type="int">
        /// <para>
        /// The index number of the row in this view.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// AwUpdateRowResult as the result code in trying to update the row.
        /// </para>
        /// </returns>
        public AwUpdateRowResult UpdateRow(int rowIndex)
        {
            return UpdateRow(GetPrimaryKeyColsValue(rowIndex));
        }

        /// <summary>
        /// This method is used to update a self-editted row to be modified in the table.
        /// </summary>
        /// <param name="primaryKeyColsValue" type="object[]">
        /// <para>
        /// An array of primary key columns value.
        /// The array length must be the same value as the PrimaryKeyColsName property.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// AwUpdateRowResult as the result code in trying to update the row.
        /// </para>
        /// </returns>
        public AwUpdateRowResult UpdateRow(object[] primaryKeyColsValue)
        {
            if (primaryKeyColsValue.Length != _pkColsName.Length)
            {
                string msg = "Error : Array length is not right.    ";
                throw new Exception(msg);
            }

            DataRow tempRow = _ds.Tables[TABLE_NAME].Rows.Find(primaryKeyColsValue);
            if (tempRow == null)
            {
                return AwUpdateRowResult.Failed;
            }
            if (tempRow.RowState == DataRowState.Unchanged)
            {
                return AwUpdateRowResult.Unchanged;
            }

            AwSrcRowState ssc = GetSrcRowState(primaryKeyColsValue);
            bool result;
            switch (ssc)
            {
                case AwSrcRowState.Unchanged:
                    try
                    {
                        _connection.Open();
                        _dataAdapter.Update(new DataRow[] { tempRow });
                        _connection.Close();
                        result = true;
                    }
                    catch
                    {
                        _connection.Close();
                        result = false;
                    }
                    if (result == true)
                    {
                        return AwUpdateRowResult.Succeeded;
                    }
                    else
                    {
                        return AwUpdateRowResult.Failed;
                    }

                case AwSrcRowState.Modified:
                    return AwUpdateRowResult.ConflictSrcModified;

                case AwSrcRowState.Deleted:
                    return AwUpdateRowResult.ConflictSrcDeleted;

                default:
                    return AwUpdateRowResult.Failed;
            }
        }

        /// <summary>
        /// This method is used to refresh a row to be editted in source data.
        /// </summary>
        /// <param name="rowIndex" type="int">
        /// <para>
        /// The index number of the row in this view.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// AwRefreshRowResult as the result code in trying to refresh the row.
        /// </para>
        /// </returns>
        public AwRefreshRowResult RefreshRow(int rowIndex)
        {
            return RefreshRow(GetPrimaryKeyColsValue(rowIndex));
        }

        /// <summary>
        /// This method is used to refresh a row to be editted in source data.
        /// </summary>
        /// <param name="primaryKeyColsValue" type="object[]">
        /// <para>
        /// An array of primary key columns value.
        /// The array length must be the same value as the PrimaryKeyColsName property.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// AwRefreshRowResult as the result code in trying to refresh the row.
        /// </para>
        /// </returns>
        public AwRefreshRowResult RefreshRow(object[] primaryKeyColsValue)
        {
            if (primaryKeyColsValue.Length != _pkColsName.Length)
            {
                string msg = "Error : Array length is not right.    ";
                throw new Exception(msg);
            }

            DataRow tempRow = _ds.Tables[TABLE_NAME].Rows.Find(primaryKeyColsValue);
            if (tempRow == null)
            {
                return AwRefreshRowResult.Failed;
            }

            string tempStr, tempStr2;
            int i2;
            tempStr = "";
            tempStr2 = "";
            this._tempCommand.Parameters.Clear();
            for (i2 = 0; i2 < _pkColsName.Length; i2++)
            {
                if (tempStr2 == "")
                {
                    tempStr2 = "[" + _pkColsName[i2] + "] = ?";
                }
                else
                {
                    tempStr2 = tempStr2 + " AND [" + _pkColsName[i2] + "] = ?";
                }
                this._tempCommand.Parameters.AddWithValue("@" + _pkColsName[i2], tempRow[_pkColsName[i2]]);
            }
            tempStr = tempStr + "SELECT * FROM " + _srcTableName + " ";
            tempStr = tempStr + "WHERE " + tempStr2;
            this._tempCommand.CommandText = tempStr;
            OleDbDataReader reader;
            try
            {
                _connection.Open();
                reader = this._tempCommand.ExecuteReader();
            }
            catch
            {
                _connection.Close();
                return AwRefreshRowResult.Failed;
            }

            if (reader.Read())
            {
                try
                {
                    for (i2 = 0; i2 < _editUnPkColsName.Length; i2++)
                    {
                        if (_dv.Table.Columns[_editUnPkColsName[i2]].ReadOnly == false)
                        {
                            tempRow[_editUnPkColsName[i2]] = reader[_editUnPkColsName[i2]];
                        }
                    }
                    tempRow.EndEdit();
                    tempRow.AcceptChanges();
                    reader.Close();
                    _connection.Close();
                    return AwRefreshRowResult.Succeeded;
                }
                catch
                {
                    reader.Close();
                    _connection.Close();
                    return AwRefreshRowResult.Failed;
                }
            }
            else
            {
                reader.Close();
                _connection.Close();
                return AwRefreshRowResult.SrcDeleted;
            }
        }

        /// <summary>
        /// This method is used to get array of all primary key columns value of the row.
        /// </summary>
        /// <param name="rowIndex" type="int">
        /// <para>
        /// The index number of the row in this view.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// Any array of all primary key columns value of the row.
        /// </para>
        /// </returns>
        public object[] GetPrimaryKeyColsValue(int rowIndex)
        {
            int pkCount = _pkColsName.Length;
            object[] pkValue = new object[pkCount];

            if (_dv[rowIndex] != null)
            {
                for (int i = 0; i < pkCount; i++)
                {
                    pkValue[i] = _dv[rowIndex][_pkColsName[i]];
                }
                return pkValue;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// This method is used to get the row index of the row.
        /// </summary>
        /// <param name="primaryKeyColsValue" type="object[]">
        /// <para>
        /// An array of primary key columns value.
        /// The array length must be the same value as the PrimaryKeyColsName property.
        /// </para>
        /// </param>
        /// <returns>
        /// <para>
        /// A value of the row index of the row.
        /// If the row was found, a nonnegative number will be returned,
        /// otherwise if the row was not found, a negative number, -1, will be returned.
        /// The row index of the first row of this view is 0.
        /// </para>
        /// </returns>
        public int GetRowIndex(object[] primaryKeyColsValue)
        {
            if (primaryKeyColsValue.Length != _pkColsName.Length)
            {
                string msg = "Error : Array length is not right.    ";
                throw new Exception(msg);
            }

            int ri = -1;
            for (int i = 0; i < _dv.Count; i++)
            {
                int n = 0;
                for (int j = 0; j < _pkColsName.Length; j++)
                {
                    if (_dv[i][_pkColsName[j]].Equals(primaryKeyColsValue[j]))
                    {
                        n++;
                    }
                }
                if (n == _pkColsName.Length)
                {
                    ri = i;
                    break;
                }
            }
            return ri;
        }
        #endregion

        #region Inner Methods
        /// <summary>
        /// This is an inner method to setup the UpdateCommand of DataAdapter.
        /// </summary>
        private void setupUpdateCommand()
        {
            OleDbParameter oleParam;
            string tempStr1 = "";
            string tempStr2 = "";
            string tempStr3 = "";
            int changeCount, whereCount;

            for (changeCount = 0; changeCount < _editPkColsCount; changeCount++)
            {
                if (tempStr1 != "")
                {
                    tempStr1 = tempStr1 + ", ";
                }
                tempStr1 = tempStr1 + "[" + _editPkColsName[changeCount] + "]" + " = ? ";
            }
            for (changeCount = 0; changeCount < _editUnPkColsCount; changeCount++)
            {
                if (tempStr1 != "")
                {
                    tempStr1 = tempStr1 + ", ";
                }
                tempStr1 = tempStr1 + "[" + _editUnPkColsName[changeCount] + "]" + " = ? ";
            }

            for (whereCount = 0; whereCount < _pkColsCount; whereCount++)
            {
                if (tempStr2 != "")
                {
                    tempStr2 = tempStr2 + "AND ";
                }
                tempStr2 = tempStr2 + "(" + "[" + _pkColsName[whereCount] + "]" + " = ?) ";
            }

            tempStr3 = "UPDATE " + _srcTableName + " SET " + tempStr1 + "WHERE " + tempStr2;
            this._updateCommand.CommandText = tempStr3;
            this._updateCommand.Parameters.Clear();

            // For change
            for (changeCount = 0; changeCount < _editPkColsCount; changeCount++)
            {
                oleParam = this._dataAdapter.UpdateCommand.Parameters.AddWithValue(
                    "@" + _editPkColsName[changeCount], _editPkColsType[changeCount]);
                oleParam.SourceColumn = _editPkColsName[changeCount];
            }
            for (changeCount = 0; changeCount < _editUnPkColsCount; changeCount++)
            {
                oleParam = this._dataAdapter.UpdateCommand.Parameters.AddWithValue(
                    "@" + _editUnPkColsName[changeCount], _editUnPkColsType[changeCount]);
                oleParam.SourceColumn = _editUnPkColsName[changeCount];
            }

            // For where
            for (whereCount = 0; whereCount < _pkColsCount; whereCount++)
            {
                oleParam = this._dataAdapter.UpdateCommand.Parameters.AddWithValue(
                    "@" + _pkColsName[whereCount], _pkColsType[whereCount]);
                oleParam.SourceColumn = _pkColsName[whereCount];
                oleParam.SourceVersion = DataRowVersion.Original;
            }
        }

        /// <summary>
        /// This is an inner method to setup the InsertCommand of DataAdapter.
        /// </summary>
        private void setupInsertCommand()
        {
            OleDbParameter oleParam;
            string tempStr1 = "";
            string tempStr2 = "";
            string tempStr3 = "";
            int whereCount;

            for (whereCount = 0; whereCount < _pkColsCount; whereCount++)
            {
                if (tempStr1 != "")
                {
                    tempStr1 = tempStr1 + ", ";
                }
                tempStr1 = tempStr1 + "[" + _pkColsName[whereCount] + "] ";
                if (tempStr2 != "")
                {
                    tempStr2 = tempStr2 + ", ";
                }
                tempStr2 = tempStr2 + "? ";
            }
            for (whereCount = 0; whereCount < _editUnPkColsCount; whereCount++)
            {
                if (tempStr1 != "")
                {
                    tempStr1 = tempStr1 + ", ";
                }
                tempStr1 = tempStr1 + "[" + _editUnPkColsName[whereCount] + "] ";
                if (tempStr2 != "")
                {
                    tempStr2 = tempStr2 + ", ";
                }
                tempStr2 = tempStr2 + "? ";
            }

            tempStr3 = "INSERT INTO " + _srcTableName + " (" + tempStr1 + ") ";
            tempStr3 = tempStr3 + "VALUES (" + tempStr2 + ")";
            this._insertCommand.CommandText = tempStr3;
            this._insertCommand.Parameters.Clear();

            // For value
            for (whereCount = 0; whereCount < _pkColsCount; whereCount++)
            {
                oleParam = this._dataAdapter.InsertCommand.Parameters.AddWithValue(
                    "@_" + _pkColsName[whereCount], _pkColsType[whereCount]);
                oleParam.SourceColumn = _pkColsName[whereCount];
            }
            for (whereCount = 0; whereCount < _editUnPkColsCount; whereCount++)
            {
                oleParam = this._dataAdapter.InsertCommand.Parameters.AddWithValue(
                    "@_" + _editUnPkColsName[whereCount], _editUnPkColsType[whereCount]);
                oleParam.SourceColumn = _editUnPkColsName[whereCount];
            }
        }

        /// <summary>
        /// This is an inner method to setup the DeleteCommand of DataAdapter.
        /// </summary>
        private void setupDeleteCommand()
        {
            OleDbParameter oleParam;
            string tempStr1 = "";
            string tempStr2 = "";
            int whereCount;

            for (whereCount = 0; whereCount < _pkColsCount; whereCount++)
            {
                if (tempStr1 != "")
                {
                    tempStr1 = tempStr1 + "AND ";
                }
                tempStr1 = tempStr1 + "(" + "[" + _pkColsName[whereCount] + "]" + " = ?) ";
            }

            tempStr2 = "DELETE FROM " + _srcTableName + " " + "WHERE " + tempStr1;
            this._deleteCommand.CommandText = tempStr2;
            this._deleteCommand.Parameters.Clear();

            // For where
            for (whereCount = 0; whereCount < _pkColsCount; whereCount++)
            {
                oleParam = this._dataAdapter.DeleteCommand.Parameters.AddWithValue(
                    "@_" + _pkColsName[whereCount], _pkColsType[whereCount]);
                oleParam.SourceColumn = _pkColsName[whereCount];
                oleParam.SourceVersion = DataRowVersion.Original;
            }
        }

        /// <summary>
        /// This is an inner method to setup the columns schema of this DataTable.
        /// </summary>
        private void setupColsSchema()
        {
            // Original DataTable
            DataTable dt = this._ds.Tables[TABLE_NAME];

            // Temp. DataTable
            string tempStr1 = "SELECT * FROM " + _srcTableName;
            _tempCommand.CommandText = tempStr1;
            _tempCommand.Parameters.Clear();
            this._tempDataAdapter.SelectCommand = this._tempCommand;
            DataTable tempDataTable = new DataTable();
            try
            {
                _connection.Open();
                _tempDataAdapter.FillSchema(tempDataTable, SchemaType.Mapped);
                _connection.Close();
            }
            catch
            {
                _connection.Close();
                throw;
            }

            // All columns name of Temp. DataTable returned
            string[] tDtAllColsName = new String[tempDataTable.Columns.Count];
            for (int i = 0; i < tempDataTable.Columns.Count; i++)
            {
                tDtAllColsName[i] = tempDataTable.Columns[i].ColumnName;
            }

            // Get Temp. DataTable array of primary key
            DataColumn[] tempDataColumnArray = tempDataTable.PrimaryKey;
            string[] tempColsName = new String[tempDataColumnArray.Length];
            Type[] tempType = new Type[tempDataColumnArray.Length];
            int i2;
            for (i2 = 0; i2 < tempDataColumnArray.Length; i2++)
            {
                tempColsName[i2] = tempDataColumnArray[i2].ColumnName;
                tempType[i2] = tempDataColumnArray[i2].DataType;
            }
            this._pkColsName = tempColsName;
            this._pkColsType = tempType;
            this._pkColsCount = this._pkColsName.Length;

            // Get All user-editiable columns name
            string[] tempColsName21 = new String[dt.Columns.Count];
            Type[] tempType21 = new Type[dt.Columns.Count];
            string[] tempColsName22 = new String[dt.Columns.Count];
            Type[] tempType22 = new Type[dt.Columns.Count];
            DataColumn tempDataColumn;
            int i21, i22;
            i21 = 0;
            i22 = 0;
            for (i2 = 0; i2 < dt.Columns.Count; i2++)
            {
                bool existInColsName = false;
                bool existInPK = false;

                tempDataColumn = dt.Columns[i2];

                if (this._isEditColsAuto)
                {
                    if (tempDataColumn.ReadOnly == false)
                    {
                        existInColsName = true;
                    }
                }
                else
                {
                    for (int i3 = 0; i3 < this._editColsName.Length; i3++) 
                    {
                        if (this._editColsName[i3] == tempDataColumn.ColumnName)
                        {
                            existInColsName = true;
                            break;
                        }
                    }
                }

                // Check columns name that exsit in source data only
                if (existInColsName)
                {
                    existInColsName = false;
                    for (int i3 = 0; i3 < tDtAllColsName.Length; i3++)
                    {
                        if (tDtAllColsName[i3] == tempDataColumn.ColumnName)
                        {
                            existInColsName = true;
                            break;
                        }
                    }
                }

                if (existInColsName)
                {
                    for (int i3 = 0; i3 < tempColsName.Length; i3++)
                    {
                        if (tempColsName[i3] == tempDataColumn.ColumnName)
                        {
                            existInPK = true;
                            break;
                        }
                    }
                    if (existInPK)
                    {
                        tempColsName21[i21] = tempDataColumn.ColumnName;
                        tempType21[i21] = tempDataColumn.DataType;
                        i21++;
                    }
                    else
                    {
                        tempColsName22[i22] = tempDataColumn.ColumnName;
                        tempType22[i22] = tempDataColumn.DataType;
                        i22++;
                    }
                }
            }
            
            this._editPkColsCount = i21;
            this._editUnPkColsCount = i22;

            this._editPkColsName = new string[this._editPkColsCount];
            this._editPkColsType = new Type[this._editPkColsCount];
            for (int i = 0; i < this._editPkColsCount; i++)
            {
                this._editPkColsName[i] = tempColsName21[i];
                this._editPkColsType[i] = tempType21[i];
            }
            this._editUnPkColsName = new string[this._editUnPkColsCount];
            this._editUnPkColsType = new Type[this._editUnPkColsCount];
            for (int i = 0; i < this._editUnPkColsCount; i++)
            {
                this._editUnPkColsName[i] = tempColsName22[i];
                this._editUnPkColsType[i] = tempType22[i];
            }

            this._editColsName = new string[this._editPkColsCount + this._editUnPkColsCount];
            for (int i = 0; i < this._editPkColsCount; i++)
            {
                this._editColsName[i] = tempColsName21[i];
            }
            for (int i = 0; i < this._editUnPkColsCount; i++)
            {
                this._editColsName[this._editPkColsCount + i] = tempColsName22[i];
            }
        }
        #endregion
    }
}
