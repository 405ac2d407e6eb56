/*
 * Carries out DAO operations on MDB files: creation, zero-length and replication settings,
 * replicas and synchronisation, compaction, CSV import, schema.ini generation and field-name
 * listing. Every method creates its own DBEngine, opens what it needs inside a try and lets go of
 * it afterwards, so no state is kept between calls. Most methods close the database and
 * Workspaces[0] in finally; the two CSV methods close inside the try and only drop references in
 * finally. Failures are caught and reported as false, or as null for the field-name lookups,
 * instead of exceptions.
 */
using System;
using System.Data.OleDb;

namespace Telsano.Data
{
    /// <summary>
    /// 「AwDao」 Dao専用ユーティリティクラスです。
    /// 
    /// 作成日：2006/06/05
    /// </summary>
    public class AwDao
    {
        /// <summary>
        /// 「AwDao」コンストラクタ
        /// 
        /// 作成日：2006/06/05
        /// </summary>
        public AwDao()
        {
        }

        #region [操作系メソッド]...

        /// <summary>
        /// MDB形式ファイルを作成する。
        /// 
        /// 作成日：2006/06/05
        /// </summary>
        /// <param name="fileName">作成するファイルのパス</param>
        /// <returns>作成成功:true、作成失敗:false</returns>
        public bool CreateDatabase(string fileName)
        {	
            bool boolResult=true;		
            DAO.DBEngine engTmp;
            DAO.Workspace wspTmp;

            engTmp = new DAO.DBEngine();
            wspTmp = engTmp.Workspaces[0];

            try
            {
                string lcid="";
                // Fixed locale string passed as the new database's locale argument; it is not
                // taken from the machine's settings.
                lcid = ";LANGID=0x0409;CP=1252;COUNTRY=0";
                // dbEncrypt creates the file encrypted; any exception from this call is turned
                // into a false result.
                wspTmp.CreateDatabase(fileName,lcid,DAO.DatabaseTypeEnum.dbEncrypt);
            }
            catch
            {
                boolResult=false;
            }
            finally
            {
                // The workspace is closed whether or not creation succeeded; the engine reference
                // is only dropped.
                wspTmp.Close();
                engTmp = null;
            }

            return(boolResult);
        }

        /// <summary>
        /// データベースのテキスト項目を長さ0の文字列を許可するように変換する。
        /// 
        /// 作成日：2006/06/05
        /// </summary>
        /// <param name="targetFileName">変換対象のファイルのパス</param>
        /// <returns>変換成功:true、変換失敗:false</returns>
        public bool ConvertToAllowZeroLength(string targetFileName)
        {
            bool boolResult = true;		
            DAO.DBEngine engTarget;
            DAO.Workspace wspTarget;
            DAO.Database dbTarget = null;

            engTarget = new DAO.DBEngine();
            wspTarget = engTarget.Workspaces[0];

            try
            {
                // The second argument true opens the file for exclusive use while its table
                // designs are changed.
                dbTarget = wspTarget.OpenDatabase(targetFileName, true, null, null);
                
                for(int i=0; i<dbTarget.TableDefs.Count; i++)
                {
                    int tableAttr = dbTarget.TableDefs[i].Attributes;
                    // System tables and linked tables, Jet or ODBC, are skipped; only local tables
                    // have their fields changed.
                    if((tableAttr & ((int)DAO.TableDefAttributeEnum.dbSystemObject
                        | (int)DAO.TableDefAttributeEnum.dbAttachedTable
                        | (int)DAO.TableDefAttributeEnum.dbAttachedODBC)) != 0)
                    {
                        continue;
                    }
                    for(int j=0; j<dbTarget.TableDefs[i].Fields.Count; j++)
                    {
                        DAO.Field targetField;

                        targetField = (DAO.Field)dbTarget.TableDefs[i].Fields[j];

                        // Only Text and Memo fields are touched; fields of other types keep their
                        // settings.
                        if(targetField.Type == (int)DAO.DataTypeEnum.dbText
                            || targetField.Type == (int)DAO.DataTypeEnum.dbMemo)
                        {
                            targetField.AllowZeroLength = true;
                        }
                    }
                }
            }
            catch
            {
                // A failure stops the walk part way; tables already changed keep their new
                // setting.
                boolResult=false;
            }
            finally
            {
                if(dbTarget != null)
                {
                    dbTarget.Close();
                }
                wspTarget.Close();
                engTarget = null;
            }

            return(boolResult);
        }

        /// <summary>
        /// データベースをデザインマスタにする。
        /// 
        /// 作成日：2006/06/05
        /// </summary>
        /// <param name="targetFileName">変換対象のファイルのパス</param>
        /// <returns>変換成功:true、変換失敗:false</returns>
        public bool ConvertToDesignMaster(string targetFileName)
        {
            bool boolResult = true;		
            DAO.DBEngine engTarget;
            DAO.Workspace wspTarget;
            DAO.Database dbTarget = null;

            engTarget = new DAO.DBEngine();
            wspTarget = engTarget.Workspaces[0];

            try
            {
                dbTarget = wspTarget.OpenDatabase(targetFileName, true, null, null);
                // Creates the ReplicableBool property, appends it to the database and then sets it
                // to true; any DAO error along the way returns false.
                DAO.Property destProperty = (DAO.Property)dbTarget.CreateProperty("ReplicableBool", DAO.DataTypeEnum.dbBoolean, true, false);
                dbTarget.Properties.Append(destProperty);
                dbTarget.Properties["ReplicableBool"].Value = true;
            }
            catch
            {
                boolResult=false;
            }
            finally
            {
                if(dbTarget != null)
                {
                    dbTarget.Close();
                }
                wspTarget.Close();
                engTarget = null;
            }

            return(boolResult);
        }

        /// <summary>
        /// レプリカを作る。
        /// 
        /// 作成日：2006/06/05
        /// </summary>
        /// <param name="srcFileName">レプリカ元のファイルのパス</param>
        /// <param name="dstFileName">作成するレプリカのファイルのパス</param>
        /// <returns>変換成功:true、変換失敗:false</returns>
        public bool MakeReplica(string srcFileName,string dstFileName)
        {
            bool boolResult = true;		
            DAO.DBEngine engTarget;
            DAO.Workspace wspTarget;
            DAO.Database dbTarget = null;

            engTarget = new DAO.DBEngine();
            wspTarget = engTarget.Workspaces[0];

            try
            {
                // The source is opened exclusively, then MakeReplica copies it to dstFileName with
                // an empty description.
                dbTarget = wspTarget.OpenDatabase(srcFileName,true,null,null);
                dbTarget.MakeReplica(dstFileName,"",null);
            }
            catch
            {
                boolResult=false;
            }
            finally
            {
                if(dbTarget != null)
                {
                    dbTarget.Close();
                }
                wspTarget.Close();
                engTarget = null;
            }

            return(boolResult);
        }

        /// <summary>
        /// データベースを同期する。
        /// 
        /// 作成日：2006/06/05
        /// </summary>
        /// <param name="targetFileName1">同期対象のファイルのパス</param>
        /// <param name="targetFileName2">同期相手のファイルのパス</param>
        /// <returns>同期成功:true、同期失敗:false</returns>
        public bool Synchronize(string targetFileName1,string targetFileName2)
        {
            bool boolResult = true;		
            DAO.DBEngine engTarget;
            DAO.Workspace wspTarget;
            DAO.Database dbTarget1 = null;

            engTarget = new DAO.DBEngine();
            wspTarget = engTarget.Workspaces[0];

            try
            {
                // Opened with default options, unlike the other maintenance methods, which open
                // exclusively.
                dbTarget1 = wspTarget.OpenDatabase(targetFileName1,null,null,null);
                // dbRepImpExpChanges exchanges changes in both directions between the two
                // replicas.
                dbTarget1.Synchronize(targetFileName2,DAO.SynchronizeTypeEnum.dbRepImpExpChanges);
            }
            catch
            {
                boolResult=false;
            }
            finally
            {
                if(dbTarget1 != null)
                {
                    dbTarget1.Close();
                }
                wspTarget.Close();
                engTarget = null;
            }

            return(boolResult);
        }

        /// <summary>
        /// データベースを最適化する。
        /// 
        /// 作成日：2006/06/05
        /// </summary>
        /// <param name="targetFileName">変換対象のファイルのパス</param>
        /// <returns>変換成功:true、変換失敗:false</returns>
        public bool CompactDatabase(string targetFileName)
        {
            bool boolResult = true;		
            DAO.DBEngine engTarget;


            engTarget = new DAO.DBEngine();

            // Work files get GUID names in the target's own directory, so each call uses fresh
            // names and the compaction never writes to the original directly.
            string dirPath = System.IO.Path.GetDirectoryName(targetFileName);
            string tmpFile1 = dirPath + "\\" + Guid.NewGuid().ToString() + ".mdb";
            string tmpFile2 = dirPath + "\\" + Guid.NewGuid().ToString() + ".mdb";
            // This copy is outside the try, so a failing copy reaches the caller as an exception
            // rather than as false.
            System.IO.File.Copy(targetFileName,tmpFile1,true);
            // Forcing a collection, waiting for finalizers and pausing gives released objects a
            // chance to let go of file handles before the next file step.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            System.Threading.Thread.Sleep(100);

            int count;

            try
            {
                // Three passes: each compacts tmpFile1 into tmpFile2, deletes tmpFile1 and renames
                // tmpFile2 back to tmpFile1, so after the loop tmpFile1 holds the copy compacted
                // three times.
                for(count=0; count < 3; count++)
                {
                    // DAO CompactDatabase needs a destination that does not exist, so a leftover
                    // tmpFile2 is removed first.
                    if( System.IO.File.Exists( tmpFile2 ) )
                    {
                        System.IO.File.Delete( tmpFile2 );
                        GC.Collect();
                        GC.WaitForPendingFinalizers();
                    }

                    engTarget.CompactDatabase(tmpFile1,tmpFile2,null,null,null);
                    System.IO.File.Delete( tmpFile1 );
                    
                    GC.Collect();
                    GC.WaitForPendingFinalizers();
                    System.Threading.Thread.Sleep(100);
                    
                    System.IO.File.Move( tmpFile2, tmpFile1 );

                    GC.Collect();
                    GC.WaitForPendingFinalizers();
                    System.Threading.Thread.Sleep(100);
                }

                // The original is overwritten only after all three passes succeed; an earlier
                // failure leaves it unchanged.
                System.IO.File.Copy(tmpFile1,targetFileName,true);

                GC.Collect();
                GC.WaitForPendingFinalizers();
                System.Threading.Thread.Sleep(100);
            }
            catch
            {
                boolResult=false;
            }
            finally
            {
                engTarget = null;
                // File.Delete does not throw for a missing file, so both work files can be removed
                // whichever step failed.
                System.IO.File.Delete( tmpFile1 );
                System.IO.File.Delete( tmpFile2 );
            }


            return(boolResult);
        }
        #endregion

        #region [情報取得系メソッド]...

        /// <summary>
        /// システム項目名の配列を取得する。
        /// 
        /// 作成日：2006/06/05
        /// </summary>
        /// <param name="targetFileName">取得対象のファイルのパス</param>
        /// <param name="targetTableName">取得対象のテーブル名</param>
        /// <returns>システム項目名の配列、システム項目名が無い場合は、要素数０のstring配列、エラーの場合はnull</returns>
        public string[] GetSystemFields(string targetFileName, string targetTableName)
        {
            // System-field mode; the autonumber argument is not consulted in that mode.
            return(getFields(targetFileName, targetTableName, true, true));
        }

        /// <summary>
        /// システム以外の項目名の配列を取得する。
        /// 
        /// 作成日：2006/06/05
        /// </summary>
        /// <param name="targetFileName">取得対象のファイルのパス</param>
        /// <param name="targetTableName">取得対象のテーブル名</param>
        /// <param name="getAutoNumberField">オートナンバー項目を取得するか</param>
        /// <returns>システム項目名以外の配列、システム項目名以外が無い場合は、要素数０のstring配列、エラーの場合はnull</returns>
        public string[] GetUnSystemFields(string targetFileName, string targetTableName, bool getAutoNumberField)
        {
            // Non-system mode; getAutoNumberField decides whether fields with the autonumber mask
            // bit are included.
            return(getFields(targetFileName, targetTableName, false, getAutoNumberField));
        }
        #endregion

        /// <summary>
        /// CSVファイルからDBにインポートする
        /// 
        /// 作成日：2006/06/05
        /// </summary>
        /// <param name="csvFileName">取得対象のCSVファイルのパス</param>
        /// <param name="dbFileName">インポート先のデータベースのパス</param>
        /// <param name="targetTableName">インポート先のテーブル名</param>
        /// <returns>インポート成功:true、インポート失敗:false</returns>
        public bool ImportFromCsv(string csvFileName,string dbFileName,string targetTableName)
        {
            bool boolResult=true;
        
            DAO.DBEngine engTmp;
            DAO.Workspace wspSource = null;
            DAO.Database dbSource = null;
            DAO.Workspace wspTarget = null;
            DAO.Database dbTarget = null;

            engTmp = new DAO.DBEngine();

            try
            {
                wspTarget = engTmp.Workspaces[0];
                // Opens the CSV's directory through the Text driver; the query below reaches the
                // file through its own bracketed connect prefix.
                dbTarget = wspTarget.OpenDatabase(System.IO.Path.GetDirectoryName(csvFileName),null,null,"Text;");

                wspSource = engTmp.Workspaces[0];
                // The MDB that receives the rows; both databases are opened in the same
                // Workspaces[0].
                dbSource = wspSource.OpenDatabase(dbFileName,null,null,null);

                // Example: csvFileName D:\in\a.csv and table T give INSERT INTO T SELECT * FROM
                // [Text;database=D:\in].a.csv.
                string selectStr="[Text;database=" + System.IO.Path.GetDirectoryName(csvFileName) + "]." + System.IO.Path.GetFileName(csvFileName);
                string sqlStr="INSERT INTO " + targetTableName + " SELECT * FROM " + selectStr;

                // dbFailOnError makes a failing row raise an exception and rolls back the
                // statement's changes; the catch below reports it as false.
                dbSource.Execute(sqlStr,DAO.RecordsetOptionEnum.dbFailOnError);

				// Errors while closing are swallowed here, so an import that ran still returns
				// true.
				try
				{
                    dbTarget.Close();
                    wspTarget.Close();

                    dbSource.Close();
                    wspSource.Close();
				}
				catch
				{
				}
            }
            catch
            {
                boolResult=false;
            }
            finally
            {
                dbTarget=null;
                wspTarget=null;
                dbSource=null;
                wspSource=null;
                engTmp = null;

                // After every reference is dropped, the collection lets the COM objects be
                // finalized so the MDB and the CSV directory are released.
                GC.Collect();
                GC.WaitForPendingFinalizers();
            }
            return(boolResult);
        }


        /// <summary>
        /// CSVファイルのメタファイルを作成する。
        /// 
        /// 作成日：2006/06/05
        /// </summary>
        /// <param name="dbFileName">定義を作成するDBファイルのパス</param>
        /// <param name="dbTableName">定義を作成するテーブル名</param>
        /// <param name="csvFileName">定義の作成対象のCSVファイル名</param>
        /// <param name="outputDirectlyPath">schema.iniを作成する場所</param>
        /// <returns>作成成功:true、作成失敗:false</returns>
        public bool CreateSchemaIni(string dbFileName,string dbTableName,string csvFileName,string outputDirectlyPath)
        {
            bool boolResult=true;
        
            DAO.DBEngine engTmp;
            DAO.Workspace wspTarget = null;
            DAO.Database dbTarget = null;
            DAO.Recordset rs = null;
            // Created before the try with append false, so an existing schema.ini in the output
            // directory is overwritten, and an error opening it goes to the caller as an
            // exception.
            System.IO.StreamWriter sw = new System.IO.StreamWriter(outputDirectlyPath + "\\schema.ini",false);

            engTmp = new DAO.DBEngine();

            try
            {
                wspTarget = engTmp.Workspaces[0];
                // The table is opened read-only with writes denied only to read its field list; no
                // rows are read.
                dbTarget = wspTarget.OpenDatabase(dbFileName,null,null,null);

                //レコードセットを開く
                rs = dbTarget.OpenRecordset(dbTableName,DAO.RecordsetTypeEnum.dbOpenDynaset,DAO.RecordsetOptionEnum.dbDenyWrite|DAO.RecordsetOptionEnum.dbReadOnly,DAO.LockTypeEnum.dbOptimistic);
                
                // The section name is the CSV file name, so the Text driver applies these settings
                // to that file only; the header line marks the first CSV row as column names.
                sw.WriteLine("[" + csvFileName + "]" );
                sw.WriteLine("ColNameHeader = True");
                sw.WriteLine("CharacterSet = OEM");
                sw.WriteLine("Format = CSVDelimited");
                
                for(int i=0; i<rs.Fields.Count; i++)
                {
                    string tmpStr;
                    // One ColN line per table field, numbered from 1, e.g. a Text field Name of
                    // size 50 in first position gives Col1=Name Char Width 50.
                    tmpStr = "Col" + (i+1).ToString() + "=" + rs.Fields[i].Name + " ";
                    
                    //データの型
                    switch (rs.Fields[i].Type)
                    {
                        // DAO types are mapped to Text-driver type names; a type not listed leaves
                        // the line with the name and a trailing space only.
                        case (int)DAO.DataTypeEnum.dbBoolean:
                            tmpStr = tmpStr + "Bit";
                            break;
                        case (int)DAO.DataTypeEnum.dbByte:
                            tmpStr = tmpStr + "Byte";
                            break;
                        case (int)DAO.DataTypeEnum.dbInteger:
                            tmpStr = tmpStr + "Short" ;
                            break;
                        case (int)DAO.DataTypeEnum.dbLong:
                            tmpStr = tmpStr + "Long" ;
                            break;
                        case (int)DAO.DataTypeEnum.dbSingle:
                            tmpStr = tmpStr + "Single";
                            break;
                        case (int)DAO.DataTypeEnum.dbDouble:
                            tmpStr = tmpStr + "Float";
                            break;
                        case (int)DAO.DataTypeEnum.dbCurrency:
                            tmpStr = tmpStr + "Currency";
                            break;
                        case (int)DAO.DataTypeEnum.dbDate:
                            tmpStr = tmpStr + "Date";
                            break;
                        case (int)DAO.DataTypeEnum.dbMemo:
                            tmpStr = tmpStr + "LongChar";
                            // Memo fields become LongChar followed by the literal suffix Attribute
                            // 32.
                            tmpStr = tmpStr + " Attribute 32";
                            break;
                        case (int)DAO.DataTypeEnum.dbText:
                            tmpStr = tmpStr + "Char";
                            tmpStr = tmpStr + " Width " + rs.Fields[i].Size;
                            break;
                    }
                    sw.WriteLine(tmpStr);
                }

				try
				{
                    // Writer and DAO objects are closed here with errors ignored, so a schema that
                    // was written still returns true.
                    sw.Close();
                    rs.Close();
                    dbTarget.Close();
                    wspTarget.Close();
				}
				catch
				{
				}
            }
            catch
            {
                boolResult=false;
            }
            finally
            {
                // Closing a StreamWriter a second time does nothing more; on failure the partly
                // written schema.ini is deleted.
                sw.Close();
                if(!boolResult)
                {
                    System.IO.File.Delete(outputDirectlyPath + "\\schema.ini");
                }
                sw=null;
                rs=null;
                dbTarget=null;
                wspTarget=null;
                engTmp = null;

                GC.Collect();
                GC.WaitForPendingFinalizers();
            }
            return(boolResult);
        }
    
        #region [内部処理メソッド]...

        /// <summary>
        /// フィールド名を取得する
        /// 
        /// 作成日：2006/06/05
        /// </summary>
        /// <param name="targetFileName">対象ファイル名</param>
        /// <param name="targetTableName">対象テーブル名</param>
        /// <param name="isSystemFieldMode">システムフィールドか</param>
        /// <param name="getAutoNumberField">オートナンバーフィールド</param>
        /// <returns>取得結果 取得失敗時はnull</returns>
        private string[] getFields(string targetFileName, string targetTableName, bool isSystemFieldMode, bool getAutoNumberField)
        {		
            string[] retFields;
            DAO.DBEngine engTarget;
            DAO.Workspace wspTarget;
            DAO.Database dbTarget = null;

            engTarget = new DAO.DBEngine();
            wspTarget = engTarget.Workspaces[0];
            try
            {
                dbTarget = wspTarget.OpenDatabase(targetFileName,null, null, null);

                // A table name that does not exist makes this lookup throw, which returns null
                // rather than an empty array.
                DAO.TableDef table = dbTarget.TableDefs[targetTableName];
                                
                // Sized for every field; count tracks how many names were kept so the result can
                // be trimmed afterwards.
                string[] fields = new string[table.Fields.Count];
                int count = 0;

                for(int i=0; i<table.Fields.Count; i++)
                {
                    DAO.Field field = table.Fields[i];
                    int attr = field.Attributes;
                    // Bit masks tested against the field's Attributes: 8192 selects what this
                    // method calls system fields, 16 what it calls autonumber fields.
                    int chechSystemField = 8192;
                    int checkAutoNumberField = 16;

                    if(isSystemFieldMode == true)
                    {
                        if((attr & chechSystemField) == chechSystemField)
                        {
                            fields[count]=field.Name;
                            count++;
                        }
                    }
                    else
                    {
                        // Example: Attributes with 16 set but not 8192 is kept when
                        // getAutoNumberField is true and skipped when false; a field with 8192 set
                        // is kept only in system-field mode.
                        if((attr & chechSystemField) != chechSystemField)
                        {
                            if(getAutoNumberField == true)
                            {
                                fields[count]=field.Name;
                                count++;
                            }
                            else if((attr & checkAutoNumberField) != checkAutoNumberField)
                            {
                                fields[count]=field.Name;
                                count++;
                            }
                        }
                    }
                }

                // Copies the first count names into an exactly sized array, so no matches yield a
                // zero-length array.
                retFields=new string[count];

                for(int j=0; j<count; j++)
                {
                    retFields[j]=fields[j];
                }	
            }
            catch
            {
                retFields=null;
            }
            finally
            {
                if(dbTarget != null)
                {
                    dbTarget.Close();
                }
                wspTarget.Close();
                engTarget = null;
            }

            return(retFields);
        }
        #endregion
        }
}
