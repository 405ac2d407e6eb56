/*
 * Wraps the DAO engine to create, adjust, replicate, compact and query Jet database files, and to
 * move CSV data into them through the text driver. Each public method builds its own
 * DBEngineClass, takes Workspaces[0], opens only what it needs and closes it in a finally block,
 * so no engine state carries over between calls. Failures inside each try block are reported by
 * return value rather than exception: the bool methods return false and the field-name queries
 * return null. CompactDatabase works on copies beside the target, and several methods force a
 * garbage collection before returning.
 */
using System;
using System.IO;

namespace Telsano.Data
{
    public class AwDao
    {
        public AwDao()
        {
        }

        /// <summary>
        /// Creates a new encrypted database file with DAO's CreateDatabase, passing the fixed
        /// locale string below as its locale argument; returns false if creation throws.
        /// </summary>
        public bool CreateDatabase(string fileName)
        {
            bool retVal = true;

            DAO.DBEngine     engine    = new DAO.DBEngineClass();
            DAO.Workspace    workspace = engine.Workspaces[0];

            try
            {
                string locale = "";
                locale = ";LANGID=0x0409;CP=1252;COUNTRY=0";

                // Accesのマスタを生成
                workspace.CreateDatabase(fileName, locale, DAO.DatabaseTypeEnum.dbEncrypt);
            }
            catch
            {
                retVal = false;
            }
            finally
            {
                // The workspace is closed even when creation failed; setting the engine to null
                // only drops this reference and leaves its release to the garbage collector.
                workspace.Close();
                engine = null;
            }

            return retVal;
        }

        /// <summary>
        /// Opens the file exclusively and sets AllowZeroLength on the string fields of each local
        /// table, so empty strings can be stored there. A failure part way through leaves the
        /// fields already changed as they are and returns false.
        /// </summary>
        public bool ConvertToAllowZeroLength(string targetFileName)
        {
            bool retVal = true;

            DAO.DBEngine  engine    = new DAO.DBEngineClass();
            DAO.Workspace workspace = engine.Workspaces[0];
            DAO.Database  db        = null;

            try
            {
                // The second argument true requests exclusive access; if the file is held open
                // elsewhere the open throws and the method returns false.
                db = workspace.OpenDatabase(
                    targetFileName,
                    true,
                    null,
                    null);

                for (int i=0; i<db.TableDefs.Count; i++)
                {
                    // Any one of the three bits is enough to skip the table, so system tables and
                    // both kinds of linked table are left alone; a local user table has none of
                    // them set.
                    if ((db.TableDefs[i].Attributes & ((int)DAO.TableDefAttributeEnum.dbSystemObject
                        | (int)DAO.TableDefAttributeEnum.dbAttachedTable
                        | (int)DAO.TableDefAttributeEnum.dbAttachedODBC)) != 0)
                    {
                        continue;
                    }
                    for (int j=0; j<db.TableDefs[i].Fields.Count; j++)
                    {
                        DAO.Field field = db.TableDefs[i].Fields[j];

                        // 可変長文字列型の場合
                        if (field.Type == 10 || field.Type == 12)
                        {
                            // Only type codes 10 and 12 are touched; fields of any other type keep
                            // their current AllowZeroLength setting.
                            field.AllowZeroLength = true;
                        }
                    }
                }
            }
            catch
            {
                retVal = false;
            }
            finally
            {
                if (db != null)
                    db.Close();
                workspace.Close();
                
                engine = null;
            }

            return retVal;
        }

        /// <summary>
        /// Opens the database exclusively, adds a Boolean ReplicableBool property and sets it to
        /// true, which is how DAO makes a database replicable; MakeReplica needs a source prepared
        /// this way.
        /// </summary>
        public bool ConvertToDesignMaster(string targetFileName)
        {
            bool retVal = true;

            DAO.DBEngine  engine    = new DAO.DBEngineClass();
            DAO.Workspace workspace = engine.Workspaces[0];
            DAO.Database  db        = null;

            try
            {
                db = workspace.OpenDatabase(
                    targetFileName,
                    true,
                    null,
                    null);

                // ReplicableBoolプロパティを設定
                DAO.Property prop = db.CreateProperty("ReplicableBool", DAO.DataTypeEnum.dbBoolean, true, false);
                // CreateProperty only builds the property object; it becomes part of the database
                // once appended, and its value is then set through the Properties collection.
                db.Properties.Append(prop);
                db.Properties["ReplicableBool"].Value = true;
            }
            catch
            {
                retVal = false;
            }
            finally
            {
                if (db != null)
                    db.Close();
                workspace.Close();
                engine = null;
            }

            return retVal;
        }

        /// <summary>
        /// Opens the source exclusively and has DAO write a new replica of it at dstFileName with
        /// an empty description; if the source is not replicable, see ConvertToDesignMaster, the
        /// call throws and false is returned.
        /// </summary>
        public bool MakeReplica( string srcFileName, string dstFileName )
        {
            bool   retVal          = true;

            DAO.DBEngine  engine    = new DAO.DBEngineClass();
            DAO.Workspace workspace = engine.Workspaces[0];
            DAO.Database  db        = null;

            try
            {
                db = workspace.OpenDatabase(
                                            srcFileName,
                                            true,
                                            null,
                                            null);

                db.MakeReplica(dstFileName, "", null);
            }
            catch
            {
                retVal = false;
            }
            finally
            {
                if (db != null)
                    db.Close();
                workspace.Close();
                engine = null;
            }

            return retVal;
        }

        /// <summary>
        /// Opens the first file with null options, which is shared mode, and exchanges changes in
        /// both directions with the second file, as dbRepImpExpChanges requests.
        /// </summary>
        public bool Synchronize( string targetFileName1, string targetFileName2)
        {
            bool   retVal = true;

            DAO.DBEngine  engine    = new DAO.DBEngineClass();
            DAO.Workspace workspace = engine.Workspaces[0];
            DAO.Database  db        = null;

            try
            {
                db = workspace.OpenDatabase(
                    targetFileName1,
                    null,
                    null,
                    null);

                db.Synchronize(targetFileName2, DAO.SynchronizeTypeEnum.dbRepImpExpChanges);
            }
            catch
            {
                retVal = false;
            }
            finally
            {
                if (db != null)
                    db.Close();
                workspace.Close();
                engine = null;
            }

            return retVal;
        }

        /// <summary>
        /// Compacts the file three times through two work files, then copies the result over the
        /// original. Each pass compacts tempFile1 into tempFile2, deletes tempFile1 and renames
        /// tempFile2 to tempFile1, so after the loop tempFile1 holds the latest output and
        /// tempFile2 is gone.
        /// </summary>
        public bool CompactDatabase(string targetFileName)
        {
            bool retVal = true;

            DAO.DBEngine engine = new DAO.DBEngineClass();

            string targetDir = System.IO.Path.GetDirectoryName(targetFileName);

            // GUID names in the target's own directory keep the work files from colliding with
            // existing files and keep File.Move within one folder.
            string tempFile1 = targetDir + "\\" + Guid.NewGuid().ToString() + ".mdb";
            string tempFile2 = targetDir + "\\" + Guid.NewGuid().ToString() + ".mdb";

            // 圧縮対象ファイルを作業ファイル1へコピー
            System.IO.File.Copy(targetFileName, tempFile1, true);

            // Forces a collection, waits for pending finalizers and pauses 100 ms before the
            // engine touches the copy; the same pattern follows each file step below.
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
            System.Threading.Thread.Sleep(100);

            // Only the steps from here on are covered; an exception from the copy above reaches
            // the caller instead of turning into a false return.
            try
            {
                // 指定回数圧縮処理実施
                for (int i=0; i<3; i++)
                {
                    // 作業ファイル2を削除
                    if (System.IO.File.Exists(tempFile2) == true)
                    {
                        // Normally absent, because each pass renames tempFile2 away; the check
                        // clears any leftover, since the compact step needs a destination name
                        // that does not exist yet.
                        System.IO.File.Delete(tempFile2);

                        System.GC.Collect();
                        System.GC.WaitForPendingFinalizers();
                    }

                    // 指定ファイルを圧縮
                    engine.CompactDatabase(tempFile1, tempFile2, null, null, null);

                    // 作業ファイル1を削除
                    System.IO.File.Delete(tempFile1);

                    System.GC.Collect();
                    System.GC.WaitForPendingFinalizers();
                    System.Threading.Thread.Sleep(100);

                    // 作業ファイル2を作業ファイル1へ移動
                    System.IO.File.Move(tempFile2, tempFile1);

                    System.GC.Collect();
                    System.GC.WaitForPendingFinalizers();
                    System.Threading.Thread.Sleep(100);
                }

                // The original is overwritten only here, after all three passes succeeded; a
                // failure in any pass leaves it untouched.
                System.IO.File.Copy(tempFile1, targetFileName, true);

                System.GC.Collect();
                System.GC.WaitForPendingFinalizers();
                System.Threading.Thread.Sleep(100);
            }
            catch
            {
                retVal = false;
            }
            finally
            {
                engine = null;

                // File.Delete does not throw for a missing file, so deleting both names works
                // whichever of them still exists at this point.
                System.IO.File.Delete(tempFile1);
                System.IO.File.Delete(tempFile2);
            }

            return retVal;
        }

        /// <summary>
        /// Returns the names of fields whose attributes carry the systemFieldAttr bit; in this mode
        /// the auto-number flag is not consulted.
        /// </summary>
        public string[] GetSystemFields(string targetFileName, string targetTableName)
        {
            return getFields( targetFileName, targetTableName, true, true );
        }

        /// <summary>
        /// Returns the names of fields without the systemFieldAttr bit, leaving out fields with the
        /// autoField bit unless getAutoNumberField is true.
        /// </summary>
        public string[] GetUnSystemFields(string targetFileName, string targetTableName, bool getAutoNumberField)
        {
            return getFields( targetFileName, targetTableName, false, getAutoNumberField);
        }

        /// <summary>
        /// Opens the file shared, walks the named table's fields in order and returns the names
        /// that pass the mode's attribute test. Any failure returns null, including an unknown
        /// table name, because the TableDefs lookup then throws.
        /// </summary>
        private string[] getFields( string targetFileName, string targetTableName, bool isSystemFieldMode, bool getAutoNumberField )
        {
            DAO.DBEngine  engine    = new DAO.DBEngineClass();
            DAO.Workspace workspace = engine.Workspaces[0];
            DAO.Database  db        = null;

            try
            {
                db = workspace.OpenDatabase(
                    targetFileName,
                    null,
                    null,
                    null);

                DAO.TableDef tableDef = db.TableDefs[targetTableName];

                // Sized for the case where every field matches; readyIndex counts the filled
                // slots, and the copy at the end trims the result to exactly that many names.
                string[] retvals = new string[tableDef.Fields.Count];

                int readyIndex = 0;
                for (int i=0; i<tableDef.Fields.Count; i++)
                {
                    DAO.Field field = tableDef.Fields[i];

                    int  fldAttr         = field.Attributes;
                    int  systemFieldAttr = 8192;
                    int  autoField       = 16;

                    // システムフィールドのみを対象にする場合
                    if (isSystemFieldMode == true && (fldAttr & systemFieldAttr) == systemFieldAttr)
                    {
                        retvals[readyIndex] = field.Name;
                        readyIndex++;
                    }
                    // システムフィールドを除く
                    else if (isSystemFieldMode == false && (fldAttr & systemFieldAttr) != systemFieldAttr)
                    {
                        // Example with fields ID carrying the autoField bit, Name, and one field
                        // carrying systemFieldAttr: system mode returns that one field, and
                        // non-system mode returns ID and Name when getAutoNumberField is true but
                        // only Name when it is false.
                        if (getAutoNumberField == true)
                        {
                            retvals[readyIndex] = field.Name;
                            readyIndex++;
                        }
                        else
                        {
                            if ((fldAttr & autoField) != autoField)
                            {
                                retvals[readyIndex] = field.Name;
                                readyIndex++;
                            }
                        }
                    }
                }

                string[] fieldNames = new string[readyIndex];
                for (int i=0; i<readyIndex; i++)
                {
                    fieldNames[i] = retvals[i];
                }

                return fieldNames;
            }
            catch
            {
                return null;
            }
            finally
            {
                if (db != null)
                    db.Close();
                workspace.Close();
                engine = null;
            }
        }

        /// <summary>
        /// Appends every row of a CSV file to an existing table with one INSERT … SELECT that reads
        /// the file through the text driver. The CSV's directory is opened as a Text database, then
        /// the target database is opened shared, both from the same Workspaces[0]. dbFailOnError
        /// makes the statement raise on an error instead of skipping rows silently, which turns
        /// into a false return.
        /// </summary>
        public bool ImportFromCsv(string csvFileName, string dbFileName, string targetTableName)
        {
            bool     retVal    = true;

            DAO.DBEngine  engine    = new DAO.DBEngineClass();
            DAO.Workspace workspace = null;
            DAO.Database  db        = null;

            DAO.Workspace csvWorkspace = null;
            DAO.Database  csvDb        = null;

            try
            {
                csvWorkspace = engine.Workspaces[0];
                csvDb        = csvWorkspace.OpenDatabase(
                                                    System.IO.Path.GetDirectoryName(csvFileName),
                                                                      null,
                                                                      null,
                                                                      "Text;" );

                workspace = engine.Workspaces[0];
                db = workspace.OpenDatabase(
                                            dbFileName,
                                            null,
                                            null,
                                            null);

                // Example: for csvFileName dir\data.csv and table Orders this builds INSERT INTO
                // [Orders] SELECT * FROM [Text;database=dir].[data.csv]; the text driver reads
                // column definitions from a schema.ini in that directory, such as one written by
                // CreateSchemaIni.
                string from   = "[Text;database=" + System.IO.Path.GetDirectoryName(csvFileName) + "].[" + quoteName(System.IO.Path.GetFileName(csvFileName)) + "]";
                string insert = "INSERT INTO [" + quoteName(targetTableName) + "] SELECT * FROM " + from;
                db.Execute(insert,DAO.RecordsetOptionEnum.dbFailOnError);

                // Closing sits in its own try so that an error while closing cannot turn a
                // completed insert into a false return.
                try
                {
                    csvDb.Close();
                    csvWorkspace.Close();

                    db.Close();
                    workspace.Close();
                }
                catch
                {
                }
            }
            catch
            {
                retVal = false;
            }
            finally
            {
                csvDb        = null;
                csvWorkspace = null;

                db        = null;
                workspace = null;

                engine    = null;

                // With every reference dropped, forcing a collection and waiting for finalizers
                // lets the released DAO objects be finalized before the method returns.
                System.GC.Collect();
                System.GC.WaitForPendingFinalizers();
            }

            return retVal;
        }

        // 名前から角括弧を除去
        private static string quoteName(string name)
        {
            // Removes every square bracket so a name cannot end the bracketed identifier it is
            // placed in, e.g. Or]ders becomes Orders; null becomes an empty string.
            if (name == null)
                return "";

            return name.Replace("[", "").Replace("]", "");
        }

        /// <summary>
        /// Writes schema.ini into outputDirectlyPath, describing csvFileName with one ColN entry
        /// per field of dbTableName in the table's field order. The file is created or overwritten
        /// before the try block, so a bad output path throws to the caller; any later failure
        /// deletes the partial file and returns false.
        /// </summary>
        public bool CreateSchemaIni(string dbFileName, string dbTableName, string csvFileName, string outputDirectlyPath)
        {
            bool retVal = true;

            DAO.DBEngine engine = new DAO.DBEngineClass();
            DAO.Workspace workspace = null;
            DAO.Database db = null;
            DAO.Recordset recordSet = null;

            System.IO.StreamWriter sw = new System.IO.StreamWriter(outputDirectlyPath + "\\schema.ini", false);

            try
            {
                workspace = engine.Workspaces[0];
                db = workspace.OpenDatabase(
                    dbFileName,
                    null,
                    null,
                    null);

                // テーブルから項目情報を取得
                recordSet = db.OpenRecordset(dbTableName,
                    DAO.RecordsetTypeEnum.dbOpenDynaset,
                    DAO.RecordsetOptionEnum.dbConsistent,
                    DAO.LockTypeEnum.dbOptimistic);

                // The section name is the CSV file name exactly as given; the settings declare a
                // header row, the OEM character set and comma-delimited format.
                sw.WriteLine("[" + csvFileName + "]");
                sw.WriteLine("ColNameHeader = True");
                sw.WriteLine("CharacterSet = OEM");
                sw.WriteLine("Format = CSVDelimited");

                for (int i=0; i<recordSet.Fields.Count; i++)
                {
                    // Columns are numbered from 1, so index 0 becomes Col1. Example: a text field
                    // Code of size 20 at index 1 gives Col2=Code Char Width 20, and a memo field
                    // Note gives Note LongChar Attribute 32.
                    int dspCount = i+1;
                    string line = "Col" + dspCount.ToString() + "=" + recordSet.Fields[i].Name + " ";
                    switch ((DAO.DataTypeEnum)recordSet.Fields[i].Type)
                    {
                        case DAO.DataTypeEnum.dbBoolean:
                            line += "Bit";
                            break;
                        case DAO.DataTypeEnum.dbByte:
                            line += "Byte";
                            break;
                        case DAO.DataTypeEnum.dbInteger:
                            line += "Short";
                            break;
                        case DAO.DataTypeEnum.dbLong:
                            line += "Long";
                            break;
                        case DAO.DataTypeEnum.dbSingle:
                            line += "Single";
                            break;
                        case DAO.DataTypeEnum.dbDouble:
                            line += "Float";
                            break;
                        case DAO.DataTypeEnum.dbCurrency:
                            line += "Currency";
                            break;
                        case DAO.DataTypeEnum.dbDate:
                            line += "Date";
                            break;
                        case DAO.DataTypeEnum.dbMemo:
                            line += "LongChar";
                            line += " Attribute 32";
                            break;
                        case DAO.DataTypeEnum.dbText:
                            line += "Char";
                            line += " Width " + (recordSet.Fields[i].Size).ToString();
                            break;
                        // Field types without a case produce only ColN=name with a trailing space
                        // and no type.
                        default:
                            break;
                    }

                    sw.WriteLine(line);
                }

                try
                {
                    // Closing the writer here flushes schema.ini before the database objects are
                    // closed; errors from any of these closes are ignored.
                    sw.Close();

                    recordSet.Close();

                    db.Close();
                    workspace.Close();
                }
                catch
                {
                }
            }
            catch
            {
                retVal = false;
            }
            finally
            {
                // Closing the writer a second time is harmless; on failure the partly written
                // schema.ini is deleted so no incomplete file is left.
                sw.Close();
                if (!retVal)
                {
                    System.IO.File.Delete(outputDirectlyPath + "\\schema.ini");
                }
                sw = null;

                recordSet = null;

                db        = null;
                workspace = null;

                engine    = null;

                System.GC.Collect();
                System.GC.WaitForPendingFinalizers();
            }

            return retVal;
        }
    }
}
