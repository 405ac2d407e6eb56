/*
 * Wraps one Jet OLE DB connection to a database file and runs SQL against it through a single
 * shared command and data adapter. The constructor binds the connection string to the file path.
 * Every query method then rewrites the shared command text, so calls run one after another on the
 * same objects. Each query method takes a connectionControl flag: true opens the connection if it
 * is closed and closes it afterwards, while false leaves the connection as the caller set it with
 * Open and Close. Failures never throw out of these methods; they come back as a false return or a
 * null scalar.
 */
using System.Data;
using System.Data.OleDb;
using System.Windows.Forms;

namespace Telsano.Data
{
  #region AwDbData

  public class AwDbData
  {
    #region Private Filed

    /// <summary>
    /// The file path is appended directly with no quoting, so a source of sample.mdb yields a
    /// string ending in Data Source=sample.mdb.
    /// </summary>
    private const string JET_CONN_STR = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=";

    /// <summary>
    /// The adapter, connection and command are created once and reused by every call.
    /// </summary>
    private OleDbDataAdapter _dataAdapter = new OleDbDataAdapter();
    private OleDbConnection _connection = new OleDbConnection();
    private OleDbCommand _command = new OleDbCommand();

    private string _srcFileName = "";
    #endregion

    //-------------------------------------------------------------------------
    //  Public
    //-------------------------------------------------------------------------
    #region Constructor

    //-------------------------------------------------------------------------
    //  Constructor
    //-------------------------------------------------------------------------
    public AwDbData( string srcFileName )
    {
      _srcFileName = srcFileName;

      _connection.ConnectionString = JET_CONN_STR + _srcFileName;
      // Linking the command here lets Open, Close and the query methods all reach the connection
      // through _command.Connection.
      _command.Connection = _connection;

    }
    #endregion

    #region Open

    public bool Open()
    {
      try
      {
        // Only a Closed connection is opened; any other state counts as success without reopening.
        if( ConnectionState.Closed == _command.Connection.State )
        {
          _command.Connection.Open();
        }
        return true;
      }
      catch
      {
        // Any open failure, such as a missing file or an unavailable provider, is reported as
        // false instead of an exception.
        return false;
      }
    }

    #endregion

    #region Close

    public bool Close()
    {
      try
      {
        _command.Connection.Close();
        return true;
      }
      catch
      {
        return false;
      }
    }

    #endregion

    #region Excute

    public bool Fill( DataSet dataSet, string tableName, string sql, bool connectionControl )
    {
      _command.CommandText = sql;
      // The adapter is pointed at the shared command on every call, so it selects with the SQL
      // just set.
      _dataAdapter.SelectCommand = _command;

      try
      {
        if( connectionControl )
        {
          if( ConnectionState.Closed == _command.Connection.State )
          {
            _command.Connection.Open();
          }
          // Loading the mapped schema first gives the table its columns and primary key. Fill then
          // updates rows whose key already exists instead of appending duplicates.
          _dataAdapter.FillSchema( dataSet, SchemaType.Mapped, tableName );
          _dataAdapter.Fill( dataSet, tableName );
          _connection.Close();
        }
        else
        {
          // Without connection control, the adapter uses the connection as it stands;
          // DbDataAdapter opens and closes a closed connection itself for the fill.
          _dataAdapter.FillSchema( dataSet, SchemaType.Mapped, tableName );
          _dataAdapter.Fill( dataSet, tableName );
        }
        return true;
      }
      catch
      {
        return false;
      }
      finally
      {
        // The finally block also closes the connection when the fill throws; after a successful
        // fill this second close has no effect on an already closed connection.
        if( connectionControl )
        {
          _connection.Close();
        }
      }
    }

    public bool Fill( DataTable dataTable, string sql, bool connectionControl )
    {
      _command.CommandText = sql;
      _dataAdapter.SelectCommand = _command;

      try
      {
        if( connectionControl )
        {
          if( ConnectionState.Closed == _command.Connection.State )
          {
            _command.Connection.Open();
          }
          _dataAdapter.FillSchema( dataTable, SchemaType.Mapped );
          _dataAdapter.Fill( dataTable );
          _connection.Close();
        }
        else
        {
          _dataAdapter.FillSchema( dataTable, SchemaType.Mapped );
          _dataAdapter.Fill( dataTable );
        }
        return true;
      }
      catch
      {
        return false;
      }
      finally
      {
        if( connectionControl )
        {
          _connection.Close();
        }
      }
    }

    /// <summary>
    /// Loads only the column and key structure of the query's result into the table, with no rows.
    /// </summary>
    public bool FillSchema( DataTable dataTable, string sql, bool connectionControl )
    {
      _command.CommandText = sql;
      _dataAdapter.SelectCommand = _command;

      try
      {
        if( connectionControl )
        {
          if( ConnectionState.Closed == _command.Connection.State )
          {
            _command.Connection.Open();
          }
          _dataAdapter.FillSchema( dataTable, SchemaType.Mapped );
          _connection.Close();
        }
        else
        {
          _dataAdapter.FillSchema( dataTable, SchemaType.Mapped );
        }
        return true;
      }
      catch
      {
        return false;
      }
      finally
      {
        if( connectionControl )
        {
          _connection.Close();
        }
      }
    }

    #endregion

    #region Execute

    public bool Execute( string sql, bool connectionControl )
    {
      _command.CommandText = sql;

      try
      {
        if( connectionControl )
        {
          if( ConnectionState.Closed == _command.Connection.State )
          {
            _command.Connection.Open();
          }
          // ExecuteNonQuery needs an open connection, so with connectionControl false the caller
          // must have called Open first, or this returns false.
          _command.ExecuteNonQuery();
          _connection.Close();
        }
        else
        {
          _command.ExecuteNonQuery();
        }
        return true;
      }
      catch
      {
        return false;
      }
      finally
      {
        if( connectionControl )
        {
          _connection.Close();
        }
      }
    }

    #endregion

    #region ExecuteScalar

    /// <summary>
    /// Returns the first column of the first row, so a database NULL comes back as DBNull. It
    /// returns null when the result set is empty or the call fails, so null alone cannot tell a
    /// failure from no rows.
    /// </summary>
    public object ExecuteScalar( string sql, bool connectionControl )
    {
      _command.CommandText = sql;

      object scalar;

      try
      {
        if( connectionControl )
        {
          if( ConnectionState.Closed == _command.Connection.State )
          {
            _command.Connection.Open();
          }
          scalar = _command.ExecuteScalar();
          _connection.Close();
        }
        else
        {
          scalar = _command.ExecuteScalar();
        }
      }
      catch
      {
        scalar = null;
      }
      finally
      {
        if( connectionControl )
        {
          _connection.Close();
        }
      }

      return scalar;
    }

    #endregion

  }
  #endregion
}
