' Wraps Jet database maintenance through the DAO COM engine: creating an encrypted file, letting
' text fields accept empty strings, replication, in-place compaction, listing a table's fields,
' and CSV import with a generated schema.ini. Each public method builds its own DBEngine and
' releases its objects by the end of the call, so no state carries between calls. Errors are
' caught and turned into False, or Nothing for field lists, except for steps placed before a Try.
' Replication runs in order: ConvertToDesignMaster on the master, MakeReplica from it, then
' Synchronize. CreateSchemaIni should write into the CSV's folder before ImportFromCsv reads it.
Imports System.Data.OleDb


Namespace Telsano.Data

    '==============================================================================
    '   DAOを使って、データベース操作を行うクラス
    '==============================================================================
    Public Class AwDao

        '-----------------------------------------------------------------------
        '   空のデータベースを作成する
        '
        '   fileName = ファイル名
        '   [戻り値]　True / False
        '-----------------------------------------------------------------------
        Public Function CreateDatabase( _
                    ByVal fileName As String _
                    ) As Boolean
            ' ret stays True unless the Catch runs, so the caller learns only success or failure,
            ' never the DAO error itself.
            Dim ret As Boolean = True
            Dim dbEngine As New DAO.DBEngine
            ' Item 0 is the engine's default workspace, and the With block lets the Finally close
            ' it whether or not creation succeeded.
            With dbEngine.Workspaces.Item(0)
                Try
                    Dim locale As String = ""
                    locale = ";LANGID=0x0409;CP=1252;COUNTRY=0"
                    ' The fixed locale string sets the new file's collation, and dbEncrypt creates
                    ' the file encrypted. DAO raises an error if fileName already exists, which
                    ' the Catch turns into False.
                    .CreateDatabase(fileName, locale, DAO.DatabaseTypeEnum.dbEncrypt)
                Catch
                    ret = False
                Finally
                    .Close()
                    dbEngine = Nothing
                End Try
            End With
            Return ret
        End Function

        '-----------------------------------------------------------------------
        '   データベース中の、すべての CHAR or TEXT 型 フィールドのプロパティ
        '   「空の文字列を許可する」を On にする
        '
        '   targetFileName = 変換したいデータベースのファイル名 (Access)
        '   [戻り値]　True / False
        '-----------------------------------------------------------------------
        Public Function ConvertToAllowZeroLength( _
                    ByVal targetFileName As String _
                    ) As Boolean

            Dim ret As Boolean = True
            Dim dbEngine As New DAO.DBEngine
            Dim ws As DAO.Workspace = dbEngine.Workspaces.Item(0)
            Dim db As DAO.Database = Nothing
            Dim i As Integer
            Dim f As Integer
            Dim field As DAO.Field

            Try
                ' The second argument True opens the file exclusively, so the call fails and
                ' returns False while any other process holds the database open.
                db = ws.OpenDatabase(targetFileName, True)

                ' This walks every table but system and linked ones. Nothing is rolled back, so an
                ' exception part way through leaves the earlier fields converted and still returns
                ' False.
                For i = 0 To db.TableDefs.Count - 1
                    If (db.TableDefs(i).Attributes And (DAO.TableDefAttributeEnum.dbSystemObject Or DAO.TableDefAttributeEnum.dbAttachedTable Or DAO.TableDefAttributeEnum.dbAttachedODBC)) <> 0 Then Continue For
                    For f = 0 To db.TableDefs(i).Fields.Count - 1
                        field = db.TableDefs(i).Fields(f)
                        ' Only Text and Memo fields are touched, and numeric, date, boolean and
                        ' other types keep their settings. A field that already allows empty
                        ' strings is simply set again.
                        If field.Type = DAO.DataTypeEnum.dbText _
                                OrElse field.Type = DAO.DataTypeEnum.dbMemo _
                                Then
                            field.AllowZeroLength = True
                        End If
                    Next
                Next
            Catch
                ret = False
            Finally
                ' db stays Nothing when OpenDatabase itself threw, so only an opened database is
                ' closed, while the workspace is closed in every case.
                If db IsNot Nothing Then
                    db.Close()
                End If
                ws.Close()
                dbEngine = Nothing
            End Try

            Return ret
        End Function

        '-----------------------------------------------------------------------
        '   データベースのプロパティに「レプリカを作成するマスター」を設定する
        '
        '   targetFileName = 変換したいデータベースのファイル名 (Access)
        '   [戻り値]　True / False
        '-----------------------------------------------------------------------
        Public Function ConvertToDesignMaster( _
                    ByVal targetFileName As String _
                    ) As Boolean

            Dim ret As Boolean = True
            Dim dbEngine As New DAO.DBEngine
            Dim ws As DAO.Workspace = dbEngine.Workspaces.Item(0)
            Dim db As DAO.Database = Nothing

            Try
                ' Opened exclusively, like ConvertToAllowZeroLength, so another open copy makes
                ' this return False.
                db = ws.OpenDatabase(targetFileName, True)
                ' The property is created as Boolean and appended before it is set. If the
                ' database already carries ReplicableBool, Append raises and the method returns
                ' False without reaching the assignment.
                Dim prop As DAO.Property = _
                        db.CreateProperty("ReplicableBool", _
                        DAO.DataTypeEnum.dbBoolean, True, False)
                db.Properties.Append(prop)
                db.Properties.Item("ReplicableBool").Value = True
            Catch
                ret = False
            Finally
                If db IsNot Nothing Then
                    db.Close()
                End If
                ws.Close()
                dbEngine = Nothing
            End Try

            Return ret
        End Function

        '-----------------------------------------------------------------------
        '   データベースのレプリカを作成する
        '
        '   srcFileName = マスターとなるデータベースのファイル名 (Access)
        '                 レプリカを作成するマスターに設定されている必要あり
        '   dstFileName = レプリカファイル名
        '   [戻り値]　True / False
        '-----------------------------------------------------------------------
        Public Function MakeReplica( _
                    ByVal srcFileName As String, _
                    ByVal dstFileName As String _
                    ) As Boolean

            Dim ret As Boolean = True
            Dim dbEngine As New DAO.DBEngine
            Dim ws As DAO.Workspace = dbEngine.Workspaces.Item(0)
            Dim db As DAO.Database = Nothing

            Try
                db = ws.OpenDatabase(srcFileName, True)
                ' A source that is not yet a design master makes this call raise, which returns
                ' False. The empty second argument leaves the replica without a description.
                db.MakeReplica(dstFileName, "")
            Catch
                ret = False
            Finally
                If db IsNot Nothing Then
                    db.Close()
                End If
                ws.Close()
                dbEngine = Nothing
            End Try

            Return ret
        End Function

        '-----------------------------------------------------------------------
        '   レプリカ同期
        '
        '   targetFileName1 = 同期する一方のデータベースのファイル名 (Access)
        '   targetFileName2 = 同期するもう一方のデータベースのファイル名 (Access)
        '   [戻り値]　True / False
        '-----------------------------------------------------------------------
        Public Function Synchronize( _
                    ByVal targetFileName1 As String, _
                    ByVal targetFileName2 As String _
                    ) As Boolean

            Dim ret As Boolean = True
            Dim dbEngine As New DAO.DBEngine
            Dim ws As DAO.Workspace = dbEngine.Workspaces.Item(0)
            Dim db As DAO.Database = Nothing

            Try
                ' Opened without the exclusive flag, unlike the conversion methods.
                ' dbRepImpExpChanges makes changes flow in both directions between the two files.
                db = ws.OpenDatabase(targetFileName1)
                db.Synchronize(targetFileName2, DAO.SynchronizeTypeEnum.dbRepImpExpChanges)
            Catch
                ret = False
            Finally
                If db IsNot Nothing Then
                    db.Close()
                End If
                ws.Close()
                dbEngine = Nothing
            End Try

            Return ret
        End Function

        '-----------------------------------------------------------------------
        '   データベースの圧縮
        '
        '   targetFileName = 圧縮するデータベースのファイル名 (Access)
        '   [戻り値]　True / False
        '-----------------------------------------------------------------------
        Public Function CompactDatabase( _
                    ByVal targetFileName As String _
                    ) As Boolean
            Dim ret As Boolean = True
            Dim dao As New DAO.DBEngine

            Dim base As String
            Dim srcFp As String
            Dim dstFp As String

            ' Both temporary files get fresh GUID names in the target's own folder, so they will
            ' not clash with existing files there, and renames between them stay on one volume.
            base = System.IO.Path.GetDirectoryName(targetFileName)
            srcFp = base & "\" & Guid.NewGuid.ToString & ".mdb"
            dstFp = base & "\" & Guid.NewGuid.ToString & ".mdb"

            ' The copy runs before the Try, so a missing or locked target raises to the caller
            ' instead of returning False. From here on all work happens on the copy, leaving the
            ' original untouched until the end.
            System.IO.File.Copy(targetFileName, srcFp, True)
            ' Forcing a collection and waiting for finalizers lets released COM and file objects
            ' drop their handles, and the 100 ms pause separates this from the next file step. The
            ' same trio follows each file operation below.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            System.Threading.Thread.Sleep(100)

            Try
                Dim i As Integer
                ' The file is compacted three times in a row, each pass reading the previous
                ' pass's output. In pass 0, srcFp is compacted into dstFp and dstFp is renamed
                ' back to srcFp, and passes 1 and 2 repeat this, so srcFp holds the latest result
                ' at the top of every pass.
                For i = 0 To 2
                    '-----------------------------------------------------------------------
                    '   圧縮先のファイルが存在する場合は、圧縮前に削除
                    '-----------------------------------------------------------------------
                    If System.IO.File.Exists(dstFp) Then
                        ' DAO's CompactDatabase refuses an existing destination. dstFp exists here
                        ' only if an earlier step left it behind, since each pass's Move consumes
                        ' it.
                        System.IO.File.Delete(dstFp)
                        GC.Collect()
                        GC.WaitForPendingFinalizers()
                    End If

                    '-----------------------------------------------------------------------
                    '   圧縮
                    '-----------------------------------------------------------------------
                    dao.CompactDatabase(srcFp, dstFp)

                    '-----------------------------------------------------------------------
                    '   圧縮した後に 圧縮元のファイルの削除を試みる
                    '   (削除に失敗して IOException なら、本 Catch 句にESCAPEする)
                    '-----------------------------------------------------------------------
                    System.IO.File.Delete(srcFp)
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                    System.Threading.Thread.Sleep(100)

                    ' Renaming the output back to srcFp lets the next pass and the final copy read
                    ' one fixed name, and dstFp no longer exists afterwards.
                    System.IO.File.Move(dstFp, srcFp)
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                    System.Threading.Thread.Sleep(100)
                Next

                ' The original is overwritten only here, after all three passes succeeded. An
                ' exception in any pass skips this copy, so the target keeps its pre-call
                ' contents.
                System.IO.File.Copy(srcFp, targetFileName, True)
                GC.Collect()
                GC.WaitForPendingFinalizers()
                System.Threading.Thread.Sleep(100)

            Catch
                ret = False
            Finally
                dao = Nothing
                ' Both temporary files are removed whether or not compaction finished. File.Delete
                ' does not throw for a file that is already gone, so a dstFp consumed by the last
                ' Move causes no error.
                System.IO.File.Delete(srcFp)
                System.IO.File.Delete(dstFp)
            End Try

            Return ret
        End Function

        '-----------------------------------------------------------------------
        '   指定のデータベース・テーブルのうち, システム予約フィールドを返す
        '
        '   targetFileName = データベースのファイル名 (Access)
        '   targetTableName = テーブル名 (Access)
        '   [戻り値]　フィールド名の配列
        '-----------------------------------------------------------------------
        Public Function GetSystemFields( _
                    ByVal targetFileName As String, _
                    ByVal targetTableName As String _
                    ) As String()
            ' In system-field mode getFields never looks at the autonumber flag, so the True
            ' passed here has no effect on the result.
            Return getFields(targetFileName, targetTableName, True, True)
        End Function

        '-----------------------------------------------------------------------
        '   指定のデータベース・テーブルのうち, システム予約フィールドを除く
        '   フィールドを返す
        '
        '   targetFileName = データベースのファイル名 (Access)
        '   targetTableName = テーブル名 (Access)
        '   getAutoNumberField = オートナンバーフィールドも返すかどうか
        '   [戻り値]　フィールド名の配列
        '-----------------------------------------------------------------------
        Public Function GetUnSystemFields( _
                    ByVal targetFileName As String, _
                    ByVal targetTableName As String, _
                    ByVal getAutoNumberField As Boolean _
                    ) As String()
            ' Example: for a table with fields ID (autonumber), Title and one system field,
            ' passing False returns {Title} and passing True returns {ID, Title}.
            Return getFields(targetFileName, targetTableName, False, getAutoNumberField)
        End Function

        '-----------------------------------------------------------------------
        '   CSVファイルをデータベースにインポートする
        '
        '   csvFileName = CSVファイル名
        '   dbFileName = データベースファイル名
        '   targetTableName = テーブル名
        '   [戻り値]　True / False
        '-----------------------------------------------------------------------
        Public Function ImportFromCsv( _
                    ByVal csvFileName As String, _
                    ByVal dbFileName As String, _
                    ByVal targetTableName As String _
                    ) As Boolean

            Dim ret As Boolean = True
            Dim dbEngine As New DAO.DBEngine
            Dim wsCsv As DAO.Workspace = Nothing
            Dim dbCsv As DAO.Database = Nothing
            Dim wsDb As DAO.Workspace = Nothing
            Dim dbDb As DAO.Database = Nothing
            Dim sql As String

            Try
                wsCsv = dbEngine.Workspaces.Item(0)
                ' The CSV's folder, not the file, is opened as a database through the Text
                ' driver's connect string, and the INSERT below names the file again itself.
                dbCsv = wsCsv.OpenDatabase( _
                        System.IO.Path.GetDirectoryName(csvFileName), , , "Text;")
                ' Both workspace variables take item 0 of the same engine, so they point at the
                ' default workspace.
                wsDb = dbEngine.Workspaces.Item(0)
                dbDb = wsDb.OpenDatabase(dbFileName)

                Dim fromClause As String
                ' Builds Jet's inline external-source syntax: for D:\work\mail.csv it yields
                ' [Text;database=D:\work].mail.csv. A schema.ini in D:\work, as written by
                ' CreateSchemaIni, then decides how the columns are read.
                fromClause = "[Text;database=" & _
                        System.IO.Path.GetDirectoryName(csvFileName) & _
                        "]." & _
                        System.IO.Path.GetFileName(csvFileName)

                ' An INSERT without a column list fills columns by position, so the CSV's columns
                ' must match the table's in count, order and compatible types.
                sql = "INSERT INTO " & targetTableName & " SELECT * FROM " & fromClause
                ' dbFailOnError makes any failing row raise and roll back the statement, so either
                ' all rows go in or none do and False is returned.
                dbDb.Execute(sql, DAO.RecordsetOptionEnum.dbFailOnError)

                ' Close the Csv-related objects. If this fails, that's not a
                ' big deal, because they'll be closed when we try to close
                '  wsDb in our Finally block, below. With both methods, we
                ' just Resume Next when an error occurs.
                Try
                    ' Close failures are swallowed and leave ret True, since the insert has
                    ' already completed.
                    dbCsv.Close()
                    wsCsv.Close()
                    dbDb.Close()
                    wsDb.Close()
                Catch
                End Try

            Catch
                ret = False
            Finally

                ' Always release our objects, even if an error occurred.
                dbCsv = Nothing
                wsCsv = Nothing
                dbDb = Nothing
                wsDb = Nothing
                dbEngine = Nothing
                ' Forcing a collection and waiting for finalizers releases the dropped COM
                ' objects, so the CSV and database files are not held after the method returns.
                GC.Collect()
                GC.WaitForPendingFinalizers()

            End Try

            Return ret
        End Function

        '-----------------------------------------------------------------------
        '   schema.ini ファイルを作成する
        '
        '   dbFileName = データベースのファイル名 (Access)
        '   dbTableName = テーブル名
        '   csvFileName = CSVファイル名
        '   outputDirectlyPath = 出力先ディレクトリ
        '   [戻り値]　True / False
        '-----------------------------------------------------------------------
        Public Function CreateSchemaIni( _
                    ByVal dbFileName As String, _
                    ByVal dbTableName As String, _
                    ByVal csvFileName As String, _
                    ByVal outputDirectlyPath As String _
                    ) As Boolean

            Dim ret As Boolean = True
            Dim dbEngine As New DAO.DBEngine
            Dim wsDb As DAO.Workspace = Nothing
            Dim dbDb As DAO.Database = Nothing
            Dim rsDb As DAO.Recordset = Nothing
            ' The writer opens outputDirectlyPath\schema.ini in overwrite mode before the Try, so
            ' an unwritable folder raises to the caller rather than returning False.
            Dim sw As New System.IO.StreamWriter( _
                    outputDirectlyPath & "\schema.ini", False)

            Try
                Dim i As Integer
                Dim colNum As Integer
                Dim s As String

                wsDb = dbEngine.Workspaces.Item(0)
                dbDb = wsDb.OpenDatabase(dbFileName)
                ' The recordset is opened only to read its Fields collection, and its rows are
                ' never used.
                rsDb = dbDb.OpenRecordset(dbTableName, _
                        DAO.RecordsetTypeEnum.dbOpenDynaset, _
                        DAO.RecordsetOptionEnum.dbConsistent, _
                        DAO.LockTypeEnum.dbOptimistic)

                ' Create the schema.ini file.
                sw.WriteLine("[" & csvFileName & "]")
                ' These header lines tell the Jet Text driver that the CSV's first line holds
                ' column names, that it uses the OEM character set and that it is comma delimited.
                sw.WriteLine("ColNameHeader = True")
                sw.WriteLine("CharacterSet = OEM")
                sw.WriteLine("Format = CSVDelimited")
                For i = 0 To rsDb.Fields.Count - 1
                    colNum = i + 1
                    ' Columns are numbered from 1 in the table's field order. For example, a Text
                    ' field named Subject of size 50 in position 0 gives Col1=Subject Char Width
                    ' 50.
                    s = "Col" & colNum.ToString & "=" & _
                            rsDb.Fields.Item(i).Name & " "

                    ' These are the text driver's type names, not DAO's: dbLong maps to Long
                    ' and dbInteger to Short. A field of any type not listed gets a line with no
                    ' type.
                    Select Case rsDb.Fields.Item(i).Type
                        Case DAO.DataTypeEnum.dbBoolean
                            s = s & "Bit"
                        Case DAO.DataTypeEnum.dbByte
                            s = s & "Byte"
                        Case DAO.DataTypeEnum.dbInteger
                            s = s & "Short"
                        Case DAO.DataTypeEnum.dbLong
                            s = s & "Long"
                        Case DAO.DataTypeEnum.dbSingle
                            s = s & "Single"
                        Case DAO.DataTypeEnum.dbDouble
                            s = s & "Float"
                        Case DAO.DataTypeEnum.dbCurrency
                            s = s & "Currency"
                        Case DAO.DataTypeEnum.dbDate
                            s = s & "Date"
                        Case DAO.DataTypeEnum.dbMemo
                            s = s & "LongChar"
                            s = s & " Attribute 32"
                        Case DAO.DataTypeEnum.dbText
                            s = s & "Char"
                            ' A Text field's Size is its maximum length in characters, written as
                            ' the Width the driver uses for that column.
                            s = s & " Width " & rsDb.Fields.Item(i).Size.ToString
                    End Select

                    sw.WriteLine(s)
                Next

                ' Close the objects. If this fails, that's not a big deal,
                ' because they'll be closed when we try to close wsDb in
                ' our Finally block, below. With both methods, we just
                ' Resume Next when an error occurs.
                Try
                    ' sw is closed here on success so schema.ini is complete, and any close error
                    ' is swallowed and keeps ret True.
                    sw.Close()
                    rsDb.Close()
                    dbDb.Close()
                    wsDb.Close()
                Catch
                End Try

            Catch
                ret = False
            Finally

                ' Always release our objects, even if an error occurred.
                sw.Close()
                ' sw was just closed again, which has no effect after an earlier close. A failed
                ' run then removes the partly written schema.ini, so ImportFromCsv never finds a
                ' half-finished one.
                If Not ret Then
                    System.IO.File.Delete(outputDirectlyPath & "\schema.ini")
                End If
                sw = Nothing
                rsDb = Nothing
                dbDb = Nothing
                wsDb = Nothing
                dbEngine = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()

            End Try

            Return ret
        End Function


        '===============================================================================
        '   public 関数群 ここまで
        '   private 関数群 ここから
        '===============================================================================

        '-----------------------------------------------------------------------
        '   指定のデータベース・テーブルのフィールドを返す
        '-----------------------------------------------------------------------
        Private Function getFields( _
                    ByVal targetFileName As String, _
                    ByVal targetTableName As String, _
                    ByVal isSystemFieldMode As Boolean, _
                    ByVal getAutoNumberField As Boolean _
                    ) As String()
            Dim dbEngine As New DAO.DBEngine
            Dim ws As DAO.Workspace = dbEngine.Workspaces.Item(0)
            Dim db As DAO.Database = Nothing
            Dim res As String()
            Dim i As Integer

            Try
                '===================================================================
                '   全フィールドのうち, システム予約フィールドを規定の配列に格納
                '===================================================================
                db = ws.OpenDatabase(targetFileName)

                ' Item raises when the table does not exist, which sends control to the Catch and
                ' makes the method return Nothing.
                Dim td As DAO.TableDef = db.TableDefs.Item(targetTableName)

                ' The scratch array is sized for the worst case where every field qualifies, and
                ' counter tracks how many slots were really filled.
                Dim tmp As String() = _
                        New String(CInt(td.Fields.Count) - 1) {}
                Dim counter As Integer = 0
                Dim fd As DAO.Field
                For i = 0 To td.Fields.Count - 1
                    fd = td.Fields(i)

                    '-----------------------------------------------------------------------
                    '   フィールドプロパティの Attributes を取得
                    '   DAO.FieldAttributeEnum の
                    '       dbSystemField の値 (0x2000) と Attributes をAND演算し, 
                    '       結果が dbSystemField と合致すればシステム予約フィールドである
                    '       dbAutoIncrField の値 (0x0010) と Attributes をAND演算し, 
                    '       結果が dbAutoIncrField と合致すればオートナンバーフィールドである
                    '-----------------------------------------------------------------------
                    Dim Attributes As Integer = fd.Attributes
                    Dim opSysField As Integer = DAO.FieldAttributeEnum.dbSystemField
                    Dim opAutoIncrField As Integer = _
                            DAO.FieldAttributeEnum.dbAutoIncrField
                    ' The two modes are complementary. System mode keeps fields with the
                    ' dbSystemField bit, while the other mode keeps fields without it and may
                    ' further drop autonumber ones.
                    If isSystemFieldMode Then
                        '   システム予約フィールドモード
                        If (Attributes And opSysField) = opSysField Then
                            tmp(counter) = fd.Name
                            counter += 1
                        End If
                    Else
                        '   非システム予約フィールドモード
                        If (Attributes And opSysField) <> opSysField Then
                            ' With getAutoNumberField True every non-system field is kept, and
                            ' with False a field whose dbAutoIncrField bit is set is skipped.
                            If getAutoNumberField Then
                                tmp(counter) = fd.Name
                                counter += 1
                            ElseIf (Attributes And opAutoIncrField) <> opAutoIncrField Then
                                tmp(counter) = fd.Name
                                counter += 1
                            End If

                        End If

                    End If

                Next

                '===================================================================
                '   戻り値用の1次元配列に戻す
                '===================================================================
                res = New String(counter - 1) {}
                ' Copies the filled prefix. When no field matched, counter is 0 and the array
                ' above has upper bound -1, meaning zero elements, so callers get an empty array
                ' rather than Nothing.
                For i = 0 To counter - 1
                    res(i) = tmp(i)
                Next

            Catch
                ' Errors yield Nothing, distinct from the empty array of a table with no matching
                ' fields, so callers must check for both.
                res = Nothing
            Finally
                If db IsNot Nothing Then
                    db.Close()
                End If
                ws.Close()
                dbEngine = Nothing
            End Try

            Return res
        End Function

    End Class
End Namespace
