/*
 * Runs SQL against one MDB file through the Jet OLE DB provider, keeping a single connection,
 * command and data adapter for the object's whole lifetime. Every query method overwrites the
 * shared command's text, so calls must not overlap. With connectionControl true a method opens the
 * connection if it is closed and closes it when done; with false the connection is left as the
 * caller set it with Open and Close. Errors are never thrown: methods report false, or null from
 * ExecuteScalar.
 */
using System.Data;
using System.Data.OleDb;

namespace Telsano.Data
{
	/// <summary>
	/// 「AwDbData」 汎用データベースクラスです。
	/// 
	/// 作成日：2006/06/06
	/// </summary>
	public class AwDbData
	{
		#region 各種定数定義

		/// <summary>JET OLE-DB用MDBファイル接続文字列</summary>
		private const string JET_CONN_STR =
			"Provider=Microsoft.Jet.OLEDB.4.0;Data Source="; 
		
		#endregion

		#region プライベートメンバ変数
		
		/// <summary>データアダプタインスタンス</summary>
		private System.Data.OleDb.OleDbDataAdapter _dataAdapter
			= new System.Data.OleDb.OleDbDataAdapter();

		/// <summary>DB接続を管理するインスタンス</summary>
		private System.Data.OleDb.OleDbConnection _connection
			= new System.Data.OleDb.OleDbConnection();

		/// <summary>コマンドインスタンス</summary>
		private System.Data.OleDb.OleDbCommand _command
			= new System.Data.OleDb.OleDbCommand();

		/// <summary>対象ファイル名</summary>
		private string _srcFileName = "";

		#endregion
	
		#region コンストラクタ/デストラクタ

		/// <summary>
		/// 「AwDbData」推奨コンストラクタ
		/// 
		/// 作成日：2006/06/06
		/// </summary>
		/// <param name="srcFileName">MDBファイルのパス</param>
		public AwDbData(string srcFileName)
		{
			//対象ファイルパス取得
			_srcFileName = srcFileName;
			//接続文字列を組み立て
			_connection.ConnectionString = JET_CONN_STR + _srcFileName;    
			//接続を登録
			_command.Connection = _connection;
		}
		#endregion

		#region Openメソッド
		/// <summary>
		/// 全体的なコネクションを開きます
		/// 
		/// 作成日：2006/06/06
		/// </summary>
		/// <returns>処理結果</returns>
		public bool Open()
		{
			// Only a Closed connection is opened; an open one is left as it is and still gives
			// true, so repeated Open calls do no harm.
			try
			{
				//データベースに接続中か？
				if (_command.Connection.State == ConnectionState.Closed)
				{
					//接続を開く
					_command.Connection.Open();
				}
				return(true);
			}
			catch
			{
				// A bad path or missing provider ends here as false, and the exception itself is
				// discarded.
				return(false);
			} 
		}
		#endregion

		#region Closeメソッド
		/// <summary>
		/// 全体的なコネクションを閉じます
		/// 
		/// 作成日：2006/06/06
		/// </summary>
		/// <returns>処理結果</returns>
		public bool Close()
		{
			// Closing an OleDbConnection that is already closed does nothing, so this also returns
			// true in that case.
			try
			{
				//接続を閉じる
				_command.Connection.Close();
				return(true);
			}
			catch
			{
				return(false);
			} 
		}

		#endregion

		#region DataSetのFillメソッド

		/// <summary>
		/// 引数で指定されたDataSetを取得します。
		/// 
		/// 作成日：2006/06/06
		/// </summary>
		/// <param name="dataSet">取得してきたデータを挿入するデータセット</param>
		/// <param name="tableName">データを挿入するテーブル名</param>
		/// <param name="sql">実行するSQL文(SELECT文)</param>
		/// <param name="connectionControl">コネクションの開閉をメソッドが行うかどうか</param>
		/// <returns>処理結果</returns>
		public bool Fill(System.Data.DataSet dataSet, string tableName, string sql, bool connectionControl)
		{
			//設定されているCommandを変更
			_command.CommandText = sql;
			//SQL文を登録
			_dataAdapter.SelectCommand = _command;

			try
			{
				// With connectionControl false the connection is not touched here, so the caller
				// decides whether it stays open across several calls.
				if(connectionControl == true)
				{
					//データベースに接続中か？
					if (_command.Connection.State == ConnectionState.Closed)
					{
						//接続を開く
						_command.Connection.Open();
					}
					//データを取得
					_dataAdapter.FillSchema(dataSet,SchemaType.Source,tableName);
					// FillSchema first copies the column definitions and primary key from the
					// source, then Fill loads the rows into the table named tableName.
					_dataAdapter.Fill(dataSet,tableName);
					//接続を閉じる
					_connection.Close();
				}
				else
				{
					//データを取得
					_dataAdapter.FillSchema(dataSet,SchemaType.Source,tableName);
					_dataAdapter.Fill(dataSet,tableName);
				}
				return true;
			}
			catch
			{
				return false;
			}
			finally
			{
				// The close in finally also covers a failed fill; on success the close above has
				// already run and this second close does nothing.
				if(connectionControl == true)
				{
					//接続を閉じる
					_connection.Close();
				}
			} 
		}
		#endregion

		#region DataTableのFillメソッド

		/// <summary>
		/// 引数で指定されたDataTableを取得します。
		/// 
		/// 作成日：2006/06/06
		/// </summary>
		/// <param name="dataTable">取得してきたデータを挿入するデータテーブル</param>
		/// <param name="sql">実行するSQL文(SELECT文)</param>
		/// <param name="connectionControl">コネクションの開閉をメソッドが行うかどうか</param>
		/// <returns>処理結果</returns>
		public bool Fill(System.Data.DataTable dataTable, string sql, bool connectionControl)
		{
			//設定されているCommandを変更
			_command.CommandText = sql;
			//SQL文を登録
			_dataAdapter.SelectCommand = _command;

			try
			{
				if(connectionControl == true)
				{
					//データベースに接続中か？
					if (_command.Connection.State == ConnectionState.Closed)
					{
						//接続を開く
						_command.Connection.Open();
					}
					//データを取得
					_dataAdapter.FillSchema(dataTable,SchemaType.Source);
					// Same sequence as the DataSet overload, but the schema and the rows go
					// straight into the given DataTable.
					_dataAdapter.Fill(dataTable);
					//接続を閉じる
					_connection.Close();
				}
				else
				{
					//データを取得
					_dataAdapter.FillSchema(dataTable,SchemaType.Source);
					_dataAdapter.Fill(dataTable);
				}
				return true;
			}
			catch
			{
				return false;
			}
			finally
			{
				if(connectionControl == true)
				{
					//接続を閉じる
					_connection.Close();
				}
			} 
		}
		#endregion

		#region DataTableのFillSchemaメソッド

		/// <summary>
		/// 引数で指定されたDataTableのスキーマを取得します。
		/// 
		/// 作成日：2006/06/06
		/// </summary>
		/// <param name="dataTable">スキーマを設定するデータテーブル</param>
		/// <param name="sql">実行するSQL文(SELECT文)</param>
		/// <param name="connectionControl">コネクションの開閉をメソッドが行うかどうか</param>
		/// <returns>処理結果</returns>
		public bool FillSchema(System.Data.DataTable dataTable, string sql, bool connectionControl)
		{
			//設定されているCommandを変更
			_command.CommandText = sql;
			//SQL文を登録
			_dataAdapter.SelectCommand = _command;

			// Only column definitions are loaded here; dataTable receives no rows.
			try
			{
				if(connectionControl == true)
				{
					//データベースに接続中か？
					if (_command.Connection.State == ConnectionState.Closed)
					{
						//接続を開く
						_command.Connection.Open();
					}
					//スキーマを取得
					_dataAdapter.FillSchema(dataTable,SchemaType.Source);
					//接続を閉じる
					_connection.Close();
				}
				else
				{
					//スキーマを取得
					_dataAdapter.FillSchema(dataTable,SchemaType.Source);
				}
				return true;
			}
			catch
			{
				return false;
			}
			finally
			{
				if(connectionControl == true)
				{
					//接続を閉じる
					_connection.Close();
				}
			} 
		}
		#endregion

		#region Executeメソッド

		/// <summary>
		/// 引数で指定されたSQL文を直接発行します。
		/// 
		/// 作成日：2006/06/06
		/// </summary>
		/// <param name="sql">発行するSQL文(INSERT、UPDATE、DELETE文)</param>
		/// <param name="connectionControl">コネクションの開閉をメソッドが行うかどうか</param>
		/// <returns>処理結果</returns>
		public bool Execute(string sql, bool connectionControl)
		{
			//設定されているCommandを変更
			_command.CommandText = sql;
			try
			{
				if(connectionControl == true)
				{
					//データベースに接続中か？
					if (_command.Connection.State == ConnectionState.Closed)
					{
						//接続を開く
						_command.Connection.Open();
					}
					// The affected-row count is discarded, so an UPDATE or DELETE that matches
					// nothing still returns true.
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
				if(connectionControl == true)
				{
					//接続を閉じる
					_connection.Close();
				}
			}
		}
		#endregion

		#region ExecuteScalarメソッド

		/// <summary>
		/// 引数で指定されたSQL文を直接発行し、結果の先頭の値を返します。
		/// 
		/// 作成日：2006/06/06
		/// </summary>
		/// <param name="sql">発行するSQL文</param>
		/// <param name="connectionControl">コネクションの開閉をメソッドが行うかどうか</param>
		/// <returns>処理結果 失敗時はnull</returns>
		public object ExecuteScalar(string sql, bool connectionControl)
		{
			//設定されているCommandを変更
			_command.CommandText = sql;
			try
			{
				if(connectionControl == true)
				{
					//データベースに接続中か？
					if (_command.Connection.State == ConnectionState.Closed)
					{
						//接続を開く
						_command.Connection.Open();
					}
					// The value is held in a local so the connection can be closed before it is
					// returned.
					object retObj = _command.ExecuteScalar();
					_connection.Close();
					return retObj;
				}
				else
				{
					return _command.ExecuteScalar();
				}
			}
			catch
			{
				// null also comes back when the query returns no rows, so callers cannot tell an
				// empty result from a failure.
				return null;
			}
			finally
			{
				if(connectionControl == true)
				{
					//接続を閉じる
					_connection.Close();
				}
			}
		}
		#endregion
	}
}
