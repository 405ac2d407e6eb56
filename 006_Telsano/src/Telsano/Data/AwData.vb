' Two helpers for Jet/Access .mdb files. AwDao drives the DAO engine directly for file-level jobs
' such as creating, compacting, replicating and synchronizing databases, changing field
' properties, listing field names, importing CSV data and writing a schema.ini for the text
' driver. Each DAO method builds its own DBEngine, works in Workspaces(0), turns any exception
' into a False or Nothing result and closes what it opened in Finally. AwDbData keeps one Jet OLE
' DB connection, command and data adapter for a single file and runs fills and SQL through them.
' Its connectionControl flag decides whether a call opens and closes the connection itself or
' relies on the caller's Open and Close.
Imports System.Data.OleDb
Imports System.IO

Namespace Telsano.Data

#Region "Dao DBエンジンに直接アクセスして各種処理を行うメソッドをまとめた親クラス"

	''' <summary>
	''' Dao DBエンジンに直接アクセスして各種処理を行うメソッドをまとめた親クラスです
	''' </summary>
	Public Class AwDao

		''' <summary>
		''' 指定されたファイル名の位置にMS Accessのmdbファイルを作成します
		''' </summary>
		''' <param name="fileName">mdbファイルを作成するパス</param>
		''' <returns>成功時はTrue、失敗時はFalseを返します</returns>
		Public Function CreateDatabase(ByVal fileName As String) As Boolean
			Dim rtn As Boolean = True
			' A fresh engine per call, so no DAO objects outlive the method.
			Dim engine As DAO.DBEngine = New DAO.DBEngineClass
			Dim ws As DAO.Workspace = engine.Workspaces(0)

			Try
				Dim options As String = ""
				' Passed as the locale argument of DAO CreateDatabase, next to the dbEncrypt
				' option.
				options = ";LANGID=0x0409;CP=1252;COUNTRY=0"

				' Any DAO error, for example when the path cannot be written, leaves rtn False;
				' the workspace is still closed in Finally.
				ws.CreateDatabase(fileName, options, DAO.DatabaseTypeEnum.dbEncrypt)
			Catch ex As Exception
				rtn = False
			Finally
				ws.Close()
				engine = Nothing
			End Try

			Return rtn
		End Function

		''' <summary>
		''' 指定されたmdbファイルなカラム中のZeroLengthStringをTrueにします
		''' </summary>
		''' <param name="targetFileName">mdbファイル名を指定します</param>
		Public Function ConvertToAllowZeroLength(ByVal targetFileName As String) As Boolean
			Dim rtn As Boolean = True

			Dim engine As DAO.DBEngine = New DAO.DBEngineClass
			Dim ws As DAO.Workspace = engine.Workspaces(0)
			Dim db As DAO.Database = Nothing

			Try

				' True opens the file exclusively, so the call fails with False while another
				' process has it open.
				db = ws.OpenDatabase(targetFileName, True)

				Dim indexTableDefs As Int32

				' The first error ends the walk and the function returns False. System and linked
				' tables are left as they are.
				For indexTableDefs = 0 To db.TableDefs.Count - 1
					If (db.TableDefs(indexTableDefs).Attributes And (DAO.TableDefAttributeEnum.dbSystemObject Or DAO.TableDefAttributeEnum.dbAttachedTable Or DAO.TableDefAttributeEnum.dbAttachedODBC)) <> 0 Then Continue For

					Dim indexFields As Int32
					Dim field As DAO.Field

					For indexFields = 0 To db.TableDefs(indexTableDefs).Fields.Count - 1

						field = db.TableDefs(indexTableDefs).Fields(indexFields)

						' Only Text and Memo fields have AllowZeroLength; other field types are
						' left alone.
						If (field.Type = DAO.DataTypeEnum.dbText) OrElse (field.Type = DAO.DataTypeEnum.dbMemo) Then
							field.AllowZeroLength = True
						End If

					Next indexFields

				Next indexTableDefs

			Catch ex As Exception
				rtn = False
			Finally
				If db IsNot Nothing Then
					db.Close()
				End If
				ws.Close()
				engine = Nothing
			End Try

			Return rtn
		End Function

		''' <summary>
		''' 指定されたmdbファイルをReplicableBoolをTrueにして、レプリカになるときにマスターとして動作出来るようにします
		''' </summary>
		''' <param name="targetFileName">mdbファイル名を指定します</param>
		Public Function ConvertToDesignMaster(ByVal targetFileName As String) As Boolean
			Dim rtn As Boolean = True

			Dim engine As DAO.DBEngine = New DAO.DBEngineClass
			Dim ws As DAO.Workspace = engine.Workspaces(0)
			Dim db As DAO.Database = Nothing

			Try
				db = ws.OpenDatabase(targetFileName, True)
				' The final False is the DDL argument of CreateProperty; the property is created
				' with the value True.
				Dim p As DAO.Property = db.CreateProperty("ReplicableBool", DAO.DataTypeEnum.dbBoolean, True, False)

				' If the database already has a ReplicableBool property, Append throws and the
				' method returns False without reaching the next line.
				db.Properties.Append(p)
				db.Properties("ReplicableBool").Value = True

			Catch ex As Exception
				rtn = False
			Finally
				If db IsNot Nothing Then
					db.Close()
				End If
				ws.Close()
				engine = Nothing
			End Try

			Return rtn
		End Function

		''' <summary>
		''' 指定されたソースファイルからのレプリカを、指定された移動先に作成します
		''' </summary>
		''' <param name="srcFileName">レプリカを作るファイルを指定します</param>
		''' <param name="dstFileName">レプリカファイル移動先を指定します</param>
		Public Function MakeReplica(ByVal srcFileName As String, ByVal dstFileName As String) As Boolean
			Dim rtn As Boolean = True

			Dim engine As DAO.DBEngine = New DAO.DBEngineClass
			Dim ws As DAO.Workspace = engine.Workspaces(0)
			Dim db As DAO.Database = Nothing

			Try
				' The source is opened exclusively, so MakeReplica fails with False while another
				' process has the file open.
				db = ws.OpenDatabase(srcFileName, True) ' ** optional exclusive as Boolean = False
				' The empty string gives the new replica no description.
				db.MakeReplica(dstFileName, "")

			Catch ex As Exception
				rtn = False
			Finally
				If db IsNot Nothing Then
					db.Close()
				End If
				ws.Close()
				engine = Nothing
			End Try

			Return rtn
		End Function

		''' <summary>
		''' 指定されたレプリカファイル２つを、Exchange方式で同期させます
		''' </summary>
		''' <param name="targetFileName1">同期させるレプリカファイル１を指定します</param>
		''' <param name="targetFileName2">同期させるレプリカファイル２を指定します</param>
		Public Function Synchronize(ByVal targetFileName1 As String, ByVal targetFileName2 As String) As Boolean
			Dim rtn As Boolean = True

			Dim engine As DAO.DBEngine = New DAO.DBEngineClass
			Dim ws As DAO.Workspace = engine.Workspaces(0)
			Dim db As DAO.Database = Nothing

			Try
				' Opened non-exclusively, so the changes are exchanged in both directions with
				' targetFileName2 while other users may keep the file open.
				db = ws.OpenDatabase(targetFileName1)
				db.Synchronize(targetFileName2, DAO.SynchronizeTypeEnum.dbRepImpExpChanges)

			Catch ex As Exception
				rtn = False
			Finally
				If db IsNot Nothing Then
					db.Close()
				End If
				ws.Close()
				engine = Nothing
			End Try

			Return rtn
		End Function

		''' <summary>
		''' 指定されたデータベースファイルをコンパクトします
		''' </summary>
		''' <param name="targetFileName">コンパクトさせるデータベースファイル名を指定します</param>
		Public Function CompactDatabase(ByVal targetFileName As String) As Boolean
			Dim rtn As Boolean = True

			Dim engine As DAO.DBEngine = New DAO.DBEngineClass

			' The work files sit in the target's folder under fresh GUID names, so they never
			' clash with existing files.
			Dim dir As String = Path.GetDirectoryName(targetFileName)
			Dim wk1 As String = dir & "\" & Guid.NewGuid.ToString & ".mdb"
			Dim wk2 As String = dir & "\" & Guid.NewGuid.ToString & ".mdb"
			' This copy comes before the Try, so a failure here throws to the caller instead of
			' returning False.
			File.Copy(targetFileName, wk1, True)
			' After each file operation the method forces a collection, waits for finalizers and
			' pauses briefly before touching the files again.
			System.GC.Collect()
			System.GC.WaitForPendingFinalizers()
			System.Threading.Thread.Sleep(100)

			Try
				' ** 3回連続でコンパクトします
				For i As Int32 = 0 To 2
					If File.Exists(wk2) = True Then
						File.Delete(wk2)
						System.GC.Collect()
						System.GC.WaitForPendingFinalizers()
					End If

					' Each pass compacts wk1 into wk2, deletes wk1 and renames wk2 to wk1, so
					' after each pass wk1 holds the latest compacted copy.
					engine.CompactDatabase(wk1, wk2)

					File.Delete(wk1)
					System.GC.Collect()
					System.GC.WaitForPendingFinalizers()
					System.Threading.Thread.Sleep(100)

					File.Move(wk2, wk1)
					System.GC.Collect()
					System.GC.WaitForPendingFinalizers()
					System.Threading.Thread.Sleep(100)
				Next i

				' The original is overwritten only after all three passes succeed; an earlier
				' failure leaves it untouched and returns False.
				File.Copy(wk1, targetFileName, True)
				System.GC.Collect()
				System.GC.WaitForPendingFinalizers()
				System.Threading.Thread.Sleep(100)

			Catch ex As Exception
				rtn = False
			Finally
				engine = Nothing
				' Both work files are removed on success and on failure; File.Delete does nothing
				' for a file that does not exist.
				File.Delete(wk1)
				File.Delete(wk2)
			End Try

			Return rtn
		End Function

		''' <summary>
		''' 指定されたデータベースのシステムフィールド情報を取得します。
		''' </summary>
		''' <param name="targetFileName">対象となるファイル名称を指定します</param>
		''' <param name="targetTableName">対象となるテーブル名称を指定します</param>
		''' <returns>string()</returns>
		Public Function GetSystemFields(ByVal targetFileName As String, ByVal targetTableName As String) As String()
			' In system mode getFields ignores the AutoNumber flag, so the True passed here has no
			' effect.
			Return getFields(targetFileName, targetTableName, True, True)
		End Function

		''' <summary>
		''' 指定されたデータベースのシステムフィールド以外を取得します
		''' </summary>
		''' <param name="targetFileName">対象となるデータベースファイルを指定します</param>
		''' <param name="targetTableName">対象となるテーブル名称を指定します</param>
		''' <param name="getAutoNumberField">AutoNumberフラグを連れてくるか否か？を指定します</param>
		Public Function GetUnSystemFields(ByVal targetFileName As String, ByVal targetTableName As String, ByVal getAutoNumberField As Boolean) As String()
			' Returns Nothing when the file or table cannot be opened.
			Return getFields(targetFileName, targetTableName, False, getAutoNumberField)
		End Function

		''' <summary>
		''' 指定されたCSVデータをDBデータに取り込みます
		''' </summary>
		''' <param name="csvFileName">取り込み元CSVファイルを指定します</param>
		''' <param name="dbFileName">取り込み先mdbファイルを指定します</param>
		''' <param name="targetTableName">取り込み先テーブル名称を指定します</param>
		Public Function ImportFromCsv(ByVal csvFileName As String, ByVal dbFileName As String, ByVal targetTableName As String) As Boolean
			Dim rtn As Boolean = True

			Dim engine As DAO.DBEngine = New DAO.DBEngineClass
			Dim wsFromTextFile As DAO.Workspace = Nothing
			Dim wsFromDb As DAO.Workspace = Nothing
			Dim dbFromTextFile As DAO.Database = Nothing
			Dim dbFromDb As DAO.Database = Nothing

			Try

				wsFromTextFile = engine.Workspaces(0)
				' Opens the CSV's folder as a Text database; the Text driver reads a schema.ini in
				' that folder, such as the one CreateSchemaIni writes, to learn the column layout.
				dbFromTextFile = wsFromTextFile.OpenDatabase(Path.GetDirectoryName(csvFileName), , , "Text;")

				' Workspaces(0) of the same engine, so both variables point at one workspace.
				wsFromDb = engine.Workspaces(0)
				dbFromDb = wsFromDb.OpenDatabase(dbFileName)

				Dim sqlStr As String
				Dim fromPath As String = "[Text;database=" & Path.GetDirectoryName(csvFileName) & "]." & Path.GetFileName(csvFileName)
				' The table and file names go into the SQL as given, so any name that needs
				' brackets must be passed with them.
				sqlStr = "INSERT INTO " & targetTableName & " SELECT * FROM " & fromPath

				' dbFailOnError makes Execute throw on the first failing row, which yields False.
				dbFromDb.Execute(sqlStr, DAO.RecordsetOptionEnum.dbFailOnError)

				Try
					' Errors while closing are swallowed so they cannot turn a finished import
					' into False.
					dbFromTextFile.Close()
					wsFromTextFile.Close()
					dbFromDb.Close()
					wsFromDb.Close()
				Catch ee As Exception
				End Try

			Catch ex As Exception
				rtn = False
			Finally
				dbFromTextFile = Nothing
				wsFromTextFile = Nothing
				dbFromDb = Nothing
				wsFromDb = Nothing
				engine = Nothing

				' The references are cleared and a collection forced so that the DAO objects are
				' released before the method returns.
				System.GC.Collect()
				System.GC.WaitForPendingFinalizers()
			End Try

			Return rtn
		End Function


		''' <summary>
		''' 指定されたデータベースからSchema.iniを出力します
		''' </summary>
		''' <param name="dbFileName">出力元DBファイルを指定します</param>
		''' <param name="dbTableName">出力元DBテーブル名称を指定します</param>
		''' <param name="csvFileName">出力先CSVファイルを指定します</param>
		''' <param name="outputDirectlyPath">換出先フォルダを指定します</param>
		Public Function CreateSchemaIni(ByVal dbFileName As String, _
																		ByVal dbTableName As String, _
																		ByVal csvFileName As String, _
																		ByVal outputDirectlyPath As String _
																		) As Boolean
			Dim rtn As Boolean = True

			Dim engine As DAO.DBEngine = New DAO.DBEngineClass
			Dim ws As DAO.Workspace = Nothing
			Dim db As DAO.Database = Nothing
			Dim rs As DAO.Recordset = Nothing
			' Created before the Try, so a missing folder or a locked schema.ini throws to the
			' caller; an existing schema.ini there is replaced.
			Dim sw As New StreamWriter(outputDirectlyPath & "\schema.ini", False)

			Try
				ws = engine.Workspaces(0)
				db = ws.OpenDatabase(dbFileName)
				' The recordset is opened only to read the table's field definitions; no rows are
				' used.
				rs = db.OpenRecordset(dbTableName, DAO.RecordsetTypeEnum.dbOpenDynaset, DAO.RecordsetOptionEnum.dbConsistent, DAO.LockTypeEnum.dbOptimistic)

				' The section name is the CSV file name, which the text driver matches when it
				' reads that file.
				sw.WriteLine("[" & csvFileName & "]")
				sw.WriteLine("ColNameHeader = True")
				sw.WriteLine("CharacterSet = OEM")
				sw.WriteLine("Format = CSVDelimited")

				For i As Int32 = 0 To rs.Fields.Count - 1 Step 1

					Dim colNo As Int32 = i + 1
					' Columns are numbered from 1 in the table's field order, e.g. a third field
					' "Name" of type Text with size 50 gives "Col3=Name Char Width 50".
					Dim colStr As String = "Col" & colNo.ToString & "=" & rs.Fields(i).Name & " "

					Select Case rs.Fields(i).Type
						Case DAO.DataTypeEnum.dbBoolean
							colStr &= "Bit"
						Case DAO.DataTypeEnum.dbByte
							colStr &= "Byte"
						Case DAO.DataTypeEnum.dbInteger
							colStr &= "Short"
						Case DAO.DataTypeEnum.dbLong
							colStr &= "Long"
						Case DAO.DataTypeEnum.dbSingle
							colStr &= "Single"
						Case DAO.DataTypeEnum.dbDouble
							colStr &= "Float"
						Case DAO.DataTypeEnum.dbCurrency
							colStr &= "Currency"
						Case DAO.DataTypeEnum.dbDate
							colStr &= "Date"
						Case DAO.DataTypeEnum.dbMemo
							colStr &= "LongChar"
							colStr &= " Attribute 32"
						Case DAO.DataTypeEnum.dbText
							colStr &= "Char"
							colStr &= " Width " & rs.Fields(i).Size.ToString
					End Select

					sw.WriteLine(colStr)

				Next i

				Try
					sw.Close()
					rs.Close()
					db.Close()
					ws.Close()
				Catch ex As Exception
				End Try

			Catch ex As Exception
				rtn = False
			Finally
				sw.Close()
				If Not rtn Then
					' On failure the partly written schema.ini is deleted so that the Text driver
					' never picks up a half-written layout.
					File.Delete(outputDirectlyPath & "\schema.ini")
				End If
				sw = Nothing
				rs = Nothing
				db = Nothing
				ws = Nothing
				engine = Nothing

				System.GC.Collect()
				System.GC.WaitForPendingFinalizers()
			End Try

			Return rtn
		End Function

		''' <summary>
		''' privateメソッド
		''' GetSystemFieldsとGetUnSystemFieldsから呼ばれるフィールド取得をするメソッド
		''' </summary>
		''' <param name="targetFileName">取得対象となるmdbファイルを指定します</param>
		''' <param name="targetTableName">取得対象となるテーブル名称を指定します</param>
		''' <param name="isSystemFieldMode">システムフィールドを取得するかを指定します</param>
		''' <param name="getAutoNumberField">システムフィールド以外の場合、オートナンバーフィールドを取得するかを指定します</param>
		Private Function getFields(ByVal targetFileName As String, _
															ByVal targetTableName As String, _
															ByVal isSystemFieldMode As Boolean, _
															ByVal getAutoNumberField As Boolean _
															) As String()

			Dim engine As DAO.DBEngine = New DAO.DBEngineClass
			Dim ws As DAO.Workspace = engine.Workspaces(0)
			Dim db As DAO.Database = Nothing

			Try
				db = ws.OpenDatabase(targetFileName)

				Dim indexTableDefs As Int32, i As Int32
				Dim tableDef As DAO.TableDef = db.TableDefs(targetTableName)
				' Sized for the worst case of every field matching; only the first i entries are
				' filled.
				Dim tmpArr(tableDef.Fields.Count - 1) As String
				i = 0

				For indexTableDefs = 0 To tableDef.Fields.Count - 1

					Dim field As DAO.Field = tableDef.Fields(indexTableDefs)

					Dim attr As Int32 = field.Attributes

					' ** Systemフィールドの場合[8192]AutoNumberの場合[16]
					Dim flgSystemField As Int32 = 8192
					' These bit values come from the field's Attributes, as the comment above
					' states.
					Dim flgAutoNumberField As Int32 = 16

					If isSystemFieldMode = True Then

						' System mode keeps only fields with the system bit; in that mode
						' getAutoNumberField has no effect.
						If (attr And flgSystemField) = flgSystemField Then
							tmpArr(i) = field.Name
							i += 1
						End If
					Else

						' Otherwise system fields are dropped, and AutoNumber fields are also
						' dropped unless getAutoNumberField is True.
						If (attr And flgSystemField) <> flgSystemField Then
							If getAutoNumberField = True Then
								tmpArr(i) = field.Name
								i += 1
							Else
								If (attr And flgAutoNumberField) <> flgAutoNumberField Then
									tmpArr(i) = field.Name
									i += 1
								End If
							End If
						End If
					End If

				Next indexTableDefs

				' Trims the result to the i matches, e.g. 5 fields with 3 matches give an array of
				' length 3; with no matches the bound is -1 and the array is empty, not Nothing.
				Dim rtnArr(i - 1) As String
				For j As Int32 = 0 To i - 1
					rtnArr(j) = tmpArr(j)
				Next j

				Return rtnArr

			Catch ex As Exception
				' Nothing means failure, such as a missing file or table, which callers can tell
				' apart from an empty array.
				Return Nothing
			Finally
				If db IsNot Nothing Then
					db.Close()
				End If
				ws.Close()
				engine = Nothing
			End Try

		End Function

	End Class

#End Region

#Region "OleDbを用いたData処理用のもとクラス"

	''' <summary>
	''' OleDbを用いたData処理用のもとクラスです
	''' </summary>
	Public Class AwDbData

		''' <summary>
		''' The file path is appended straight after Data Source= to form the whole connection
		''' string.
		''' </summary>
		Private Const JET_CONN_STR As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
		''' <summary>
		''' One adapter, command and connection are shared by every call on the instance, so each
		''' call overwrites CommandText and calls on one instance must not overlap.
		''' </summary>
		Private _dataAdapter As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter()
		Private _connection As OleDb.OleDbConnection = New OleDb.OleDbConnection()
		Private _command As OleDb.OleDbCommand = New OleDb.OleDbCommand()
		Private _srcFileName As String = ""

		''' <summary>
		''' コンストラクタ
		''' </summary>
		''' <param name="srcFileName">処理対象のファイル名を指定します</param>
		Public Sub New(ByVal srcFileName As String)
			_srcFileName = srcFileName

			' ** コネクションストリングの設定
			_connection.ConnectionString = JET_CONN_STR & _srcFileName

			' ** ADO.NETのOleDbCommandに必要なコネクション情報をセット
			_command.Connection = _connection
		End Sub

		''' <summary>
		''' 指定されたコネクションストリングのコネクションをOpenします
		''' </summary>
		Public Function Open() As Boolean
			Try

				' Does nothing if the connection is already open, so repeated Open calls are
				' harmless.
				If _command.Connection.State = ConnectionState.Closed Then
					_command.Connection.Open()
				End If

				Return True

			Catch ex As Exception
				Return False
			End Try

		End Function

		''' <summary>
		''' 指定されたコネクションがOpenしているとき、クローズします
		''' </summary>
		Public Function Close() As Boolean
			Try

				' Closing a connection that is already closed does not throw, so this returns True
				' in that case too.
				_command.Connection.Close()

				Return True

			Catch ex As Exception
				Return False
			End Try

		End Function

		''' <summary>
		''' ソートなし、DataSet用のFill処理を行います
		''' </summary>
		''' <param name="dataSet">Filに使用するDataSetを指定します</param>
		''' <param name="tableName">DataSet内に持つDataTableを指定します</param>
		''' <param name="sql">Fill用Sql文を指定します</param>
		''' <param name="connectionControl">コネクション制御を行うかを指定します</param>
		Public Function Fill(ByVal dataSet As DataSet, _
												 ByVal tableName As String, _
												 ByVal sql As String, _
												 ByVal connectionControl As Boolean
												 ) As Boolean
			' state is simply True; the comparisons below amount to testing connectionControl.
			Dim state As Boolean = True
			_command.CommandText = sql
			_dataAdapter.SelectCommand = _command

			Try
				' With connectionControl True the call opens the connection if needed and always
				' closes it afterwards; with False the connection is left as the caller set it.
				If connectionControl = state Then
					If _command.Connection.State = ConnectionState.Closed Then
						_command.Connection.Open()
					End If

					' FillSchema runs first so the table gets the source's columns, types and
					' primary key before any rows are loaded.
					_dataAdapter.FillSchema(dataSet, SchemaType.Source, tableName)
					_dataAdapter.Fill(dataSet, tableName)
					_connection.Close()
				Else
					_dataAdapter.FillSchema(dataSet, SchemaType.Source, tableName)
					_dataAdapter.Fill(dataSet, tableName)
				End If

				Return True

			Catch ex As Exception
				Return False
			Finally
				If connectionControl = state Then
					' Runs on failure as well, so a True call never leaves the connection open; a
					' second Close is harmless.
					_connection.Close()
				End If
			End Try

		End Function

		''' <summary>
		''' ソートなしのFill処理を行います
		''' </summary>
		''' <param name="connectionControl">コネクション制御を行うかを指定します</param>
		Public Function Fill(ByVal dataTable As DataTable, ByVal sql As String, ByVal connectionControl As Boolean) As Boolean
			Dim state As Boolean = True
			_command.CommandText = sql
			_dataAdapter.SelectCommand = _command

			Try
				If connectionControl = state Then
					If _command.Connection.State = ConnectionState.Closed Then
						_command.Connection.Open()
					End If

					' Same order as the DataSet overload: schema first, then rows, into the given
					' table.
					_dataAdapter.FillSchema(dataTable, SchemaType.Source)
					_dataAdapter.Fill(dataTable)
					_connection.Close()
				Else
					_dataAdapter.FillSchema(dataTable, SchemaType.Source)
					_dataAdapter.Fill(dataTable)
				End If

				Return True

			Catch ex As Exception
				Return False
			Finally
				If connectionControl = state Then
					_connection.Close()
				End If
			End Try

		End Function

		''' <summary>
		''' 指定されたDataTableにスキーマ情報を読み込みます
		''' </summary>
		''' <param name="dataTable">スキーマ情報読み込み元DataTableを指定します</param>
		''' <param name="sql">スキーマ情報作成用SQL文を指定します</param>
		''' <param name="connectionControl">コネクション制御を行うかを指定します</param>
		Public Function FillSchema(ByVal dataTable As DataTable, ByVal sql As String, ByVal connectionControl As Boolean) As Boolean
			Dim state As Boolean = True
			_command.CommandText = sql
			_dataAdapter.SelectCommand = _command

			Try
				If connectionControl = state Then

					If _command.Connection.State = ConnectionState.Closed Then
						_command.Connection.Open()
					End If

					' Loads only the column layout; no rows are read.
					_dataAdapter.FillSchema(dataTable, SchemaType.Source)
					_connection.Close()
				Else
					_dataAdapter.FillSchema(dataTable, SchemaType.Source)
				End If

				Return True

			Catch ex As Exception
				Return False
			Finally
				If connectionControl = state Then
					_connection.Close()
				End If
			End Try

		End Function

		''' <summary>
		''' 指定されたSQL文を実行します
		''' </summary>
		''' <param name="sql">実行するSQL文を指定します</param>
		''' <param name="connectionControl">コネクション制御を行うかを指定します</param>
		Public Function Execute(ByVal sql As String, ByVal connectionControl As Boolean) As Boolean
			Dim state As Boolean = True
			_command.CommandText = sql

			Try
				' With connectionControl False the caller must already have called Open, because
				' ExecuteNonQuery throws on a closed connection and the method then returns False.
				If connectionControl = state Then

					If _command.Connection.State = ConnectionState.Closed Then
						_command.Connection.Open()
					End If

					_command.ExecuteNonQuery()
					_connection.Close()
				Else
					_command.ExecuteNonQuery()
				End If

				Return True

			Catch ex As Exception
				Return False
			Finally
				If connectionControl = state Then
					_connection.Close()
				End If
			End Try

		End Function

		''' <summary>
		''' 指定されたSQLを1つだけ実行します
		''' </summary>
		''' <param name="sql">実行するSQL文を指定します</param>
		''' <param name="connectionControl">コネクション制御を行うかを指定します</param>
		Public Function ExecuteScalar(ByVal sql As String, ByVal connectionControl As Boolean) As Object
			Dim state As Boolean = True
			_command.CommandText = sql

			Try
				If connectionControl = state Then

					If _command.Connection.State = ConnectionState.Closed Then
						_command.Connection.Open()
					End If

					Dim rtn As Object
					' The value is kept in a variable so that the connection can be closed before
					' it is returned.
					rtn = _command.ExecuteScalar

					_connection.Close()

					Return rtn
				Else
					' Needs an open connection from the caller, as in Execute.
					Return _command.ExecuteScalar
				End If

			Catch ex As Exception
				' Nothing also comes back when the query returns no rows, so it does not by itself
				' mean failure; a null cell comes back as DBNull.
				Return Nothing
			Finally
				If connectionControl = state Then
					_connection.Close()
				End If
			End Try

		End Function

	End Class

#End Region

End Namespace
