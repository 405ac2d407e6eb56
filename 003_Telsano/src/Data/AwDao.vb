' Wraps the DAO (Jet) engine for work on Access .mdb files: creating an encrypted database,
' preparing a file for replication, making and synchronizing replicas, compacting, listing a
' table's field names, and importing a CSV file through a generated schema.ini. Each public method
' builds its own DBEngineClass, takes workspace 0, does its work inside Try, and closes what it
' opened in Finally, so no state is shared between calls. Errors are turned into a False or
' Nothing return and their details are discarded. CreateSchemaIni writes the schema.ini that the
' Text driver reads when ImportFromCsv opens the CSV's directory.
Imports System.IO
Imports DAO
Imports System.Threading

Namespace Data
''' <summary>
''' Has no fields, so one instance can be reused for any number of files and calls.
''' </summary>
Public Class AwDao

    Public Sub New()
        MyBase.New()
    End Sub

#Region " Method Create Database "

    ''' <summary>
    ''' Returns False if DAO throws, for example when fileName already exists; the workspace is
    ''' closed in Finally either way.
    ''' </summary>
    Public Function CreateDatabase(ByVal fileName As String) As Boolean
        Dim engine As New DBEngineClass
        Dim wsp As Workspace
        Dim bResult As Boolean = True

        wsp = engine.Workspaces(0)
        Try
            Dim locale As String = ""
            locale = ";LANGID=0x0409;CP=1252;COUNTRY=0"

            ' The locale string is passed as the collating locale, and dbEncrypt as the options
            ' argument, so the new file is encrypted.
            wsp.CreateDatabase(fileName, locale, DAO.DatabaseTypeEnum.dbEncrypt)
        Catch
            bResult = False
        Finally
            wsp.Close()
            engine = Nothing
        End Try

        Return bResult
    End Function

#End Region

#Region " Setting Database for Replica "

    ''' <summary>
    ''' Opens the file exclusively (second argument True) and sets AllowZeroLength on every Text and
    ''' Memo field of user tables, so those fields can hold an empty string and not only Null.
    ''' </summary>
    Public Function ConvertToAllowZeroLength(ByVal targetFileName As String) As Boolean
        Dim engine As New DBEngineClass
        Dim wsp As Workspace
        Dim db As Database = Nothing
        Dim bResult As Boolean = True

        wsp = engine.Workspaces(0)
        Try

            db = wsp.OpenDatabase(targetFileName, True)

            For i As Integer = 0 To db.TableDefs.Count - 1
                ' The mask is nonzero if any of the system, attached or attached-ODBC bits is set,
                ' so system tables and linked tables are skipped.
                If (db.TableDefs(i).Attributes And (TableDefAttributeEnum.dbSystemObject Or TableDefAttributeEnum.dbAttachedTable Or TableDefAttributeEnum.dbAttachedODBC)) <> 0 Then Continue For
                For j As Integer = 0 To db.TableDefs(i).Fields.Count - 1
                    Dim fd As Field = db.TableDefs(i).Fields(j)

                    ' Only Text and Memo fields take AllowZeroLength; other types are left as they
                    ' are. An exception on any table ends both loops and the method returns False.
                    If fd.Type = DataTypeEnum.dbText Or _
                        fd.Type = DataTypeEnum.dbMemo Then
                        fd.AllowZeroLength = True
                    End If

                Next
            Next

        Catch
            bResult = False
        Finally
            If db IsNot Nothing Then db.Close()
            wsp.Close()
            engine = Nothing
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Marks the database as replicable by appending a Boolean property named ReplicableBool set to
    ''' True, which MakeReplica needs on its source file. Append throws if the name is already in
    ''' the collection, and the method then returns False.
    ''' </summary>
    Public Function ConvertToDesignMaster(ByVal targetFileName As String) As Boolean
        Dim engine As New DBEngineClass
        Dim wsp As Workspace
        Dim db As Database = Nothing
        Dim bResult As Boolean = True

        wsp = engine.Workspaces(0)
        Try

            db = wsp.OpenDatabase(targetFileName, True)

            Dim prop As DAO.Property = db.CreateProperty( _
                                    "ReplicableBool", _
                                     DataTypeEnum.dbBoolean, True, False)

            ' The property has to be appended before the next line can read it back by name from
            ' db.Properties.
            db.Properties.Append(prop)

            db.Properties("ReplicableBool").Value = True

        Catch
            bResult = False
        Finally
            If db IsNot Nothing Then db.Close()
            wsp.Close()
            engine = Nothing
        End Try

        Return bResult
    End Function

#End Region

#Region " Replicator "

    ''' <summary>
    ''' Opens the source exclusively and writes a new replica to dstFileName. If the source has not
    ''' been made replicable, MakeReplica throws and the result is False.
    ''' </summary>
    Public Function MakeReplica(ByVal srcFileName As String, ByVal dstFileName As String) As Boolean
        Dim engine As New DBEngineClass
        Dim wsp As Workspace
        Dim db As Database = Nothing
        Dim bResult As Boolean = True

        wsp = engine.Workspaces(0)
        Try
            db = wsp.OpenDatabase(srcFileName, True)
            db.MakeReplica(dstFileName, "", Nothing)

        Catch
            bResult = False
        Finally
            If db IsNot Nothing Then db.Close()
            wsp.Close()
            engine = Nothing
        End Try

        Return bResult
    End Function

    Public Function Synchronize(ByVal targetFileName1 As String, ByVal targetFileName2 As String) As Boolean
        Dim engine As New DBEngineClass
        Dim wsp As Workspace
        Dim db As Database = Nothing
        Dim bResult As Boolean = True

        wsp = engine.Workspaces(0)
        Try
            ' Opened without the exclusive flag; dbRepImpExpChanges sends changes both ways, so
            ' each file ends up holding the other's edits.
            db = wsp.OpenDatabase(targetFileName1)
            db.Synchronize(targetFileName2, SynchronizeTypeEnum.dbRepImpExpChanges)

        Catch
            bResult = False
        Finally
            If db IsNot Nothing Then db.Close()
            wsp.Close()
            engine = Nothing
        End Try

        Return bResult
    End Function

#End Region

#Region " Compact and Repair Database "

    ' compact and repair database file
    Public Function CompactDatabase(ByVal targetFileName As String) As Boolean
        ' Compacts the file three times through two GUID-named temporary .mdb files in the same
        ' directory, then copies the result over the original. The original itself is never
        ' compacted in place.
        Dim engine As New DBEngineClass
        Dim bResult As Boolean = True

        Dim srcFileName As String = ""
        Dim dstFileName As String = ""
        Dim directoryName As String = Path.GetDirectoryName(targetFileName)

        ' copy database file for compact and repair processing
        srcFileName = directoryName & "\" & Guid.NewGuid.ToString & ".mdb"
        dstFileName = directoryName & "\" & Guid.NewGuid.ToString & ".mdb"
        ' Runs before the Try, so a failure to copy the original reaches the caller as an
        ' exception, not as False; overwrite is True.
        File.Copy(targetFileName, srcFileName, True)
        ' Forces a collection, runs pending finalizers and waits 100 ms before the engine touches
        ' the copied file; the same pattern follows each later file step.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Thread.Sleep(100)


        Try
            ' Three passes (i = 0, 1, 2). Each pass compacts src into dst, deletes src and renames
            ' dst to src, so after every pass srcFileName holds the latest compacted copy and
            ' dstFileName no longer exists.
            For i As Integer = 0 To 2

                ' CompactDatabase needs a destination that does not exist, so any leftover dst
                ' file is removed first.
                If File.Exists(dstFileName) Then
                    File.Delete(dstFileName)
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                End If
                ' compact and repair database
                engine.CompactDatabase(srcFileName, dstFileName)
                File.Delete(srcFileName)
                GC.Collect()
                GC.WaitForPendingFinalizers()
                Thread.Sleep(100)
                File.Move(dstFileName, srcFileName)
                GC.Collect()
                GC.WaitForPendingFinalizers()
                Thread.Sleep(100)
            Next

            ' copy database file for original directory
            File.Copy(srcFileName, targetFileName, True)
            GC.Collect()
            GC.WaitForPendingFinalizers()
            Thread.Sleep(100)

        Catch
            bResult = False
        Finally
            engine = Nothing
            ' Both temporary files are deleted on every path. File.Delete does nothing for a
            ' missing file, which is the usual case for dstFileName after the loop.
            File.Delete(srcFileName)
            File.Delete(dstFileName)
        End Try

        Return bResult
    End Function

#End Region

#Region " Get Database Fields "

    ''' <summary>
    ''' Returns only fields carrying the dbSystemField attribute; in system mode the autonumber flag
    ''' is not consulted.
    ''' </summary>
    Public Function GetSystemFields(ByVal targetFileName As String, ByVal targetTableName As String) As String()
        Return getFields(targetFileName, targetTableName, True, True)
    End Function

    ''' <summary>
    ''' Returns non-system fields, and includes AutoNumber fields only when getAutoNumberField is
    ''' True.
    ''' </summary>
    Public Function GetUnSystemFields( _
                        ByVal targetFileName As String, _
                        ByVal targetTableName As String, _
                        ByVal getAutoNumberField As Boolean) As String()
        Return getFields(targetFileName, targetTableName, False, getAutoNumberField)

    End Function


#End Region

#Region " Import Csv File to Database "

#Region " Import Csv File to Database "

    ''' <summary>
    ''' Appends every row of the CSV file to an existing table with one INSERT INTO ... SELECT * run
    ''' through Jet's Text driver.
    ''' </summary>
    Public Function ImportFromCsv( _
                        ByVal csvFileName As String, _
                        ByVal dbFileName As String, _
                        ByVal targetTableName As String) As Boolean

        Dim engine As New DBEngineClass
        Dim wsp As Workspace
        Dim csvwsp As Workspace = Nothing
        Dim db As Database = Nothing
        Dim csvdb As Database = Nothing
        Dim bResult As Boolean = True

        Try
            ' open csv file for database
            wsp = engine.Workspaces(0)
            ' The "Text;" connect string makes Jet treat the directory as a database and each text
            ' file in it as a table, reading column definitions from a schema.ini in that
            ' directory if one is present.
            csvdb = wsp.OpenDatabase(Path.GetDirectoryName(csvFileName), Nothing, Nothing, "Text;")

            ' open database file
            csvwsp = engine.Workspaces(0)
            db = csvwsp.OpenDatabase(dbFileName, Nothing, Nothing)

            ' import csv
            Dim insertSql As String, importTable As String
            ' For example, csvFileName C:\in\data.csv gives [Text;database=C:\in].data.csv, an
            ' inline source that a query run against the .mdb can read directly.
            importTable = "[Text;database=" & Path.GetDirectoryName(csvFileName) & "]." & Path.GetFileName(csvFileName)
            insertSql = "INSERT INTO " & targetTableName & " SELECT * FROM " & importTable
            ' dbFailOnError makes any failing row throw and undo the statement's changes, so the
            ' method returns False instead of importing only part of the file.
            db.Execute(insertSql, RecordsetOptionEnum.dbFailOnError)

            ' Errors while closing are swallowed here, so an insert that already succeeded still
            ' returns True.
            Try
                ' close database
                csvdb.Close()
                wsp.Close()
                db.Close()
                csvwsp.Close()
            Catch
            End Try

        Catch
            bResult = False
        Finally
            ' release resources
            csvdb = Nothing
            wsp = Nothing
            db = Nothing
            csvwsp = Nothing
            engine = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try

        Return bResult
    End Function

#End Region

#Region " Create Directory Entry Information of Csv File (Schema.Ini) "

    ''' <summary>
    ''' Writes schema.ini into outputDirectlyPath with one section for csvFileName and one ColN line
    ''' per field of dbTableName, in field order, so the Text driver reads the CSV with the table's
    ''' names and types. If any step fails, the file is deleted again.
    ''' </summary>
    Public Function CreateSchemaIni(ByVal dbFileName As String, _
                                    ByVal dbTableName As String, _
                                    ByVal csvFileName As String, _
                                    ByVal outputDirectlyPath As String) As Boolean

        ' make schema.ini
        Dim engine As New DBEngineClass
        Dim db As Database = Nothing
        Dim rs As Recordset = Nothing

        Dim wsp As Workspace = Nothing
        Dim bResult As Boolean = True
        ' Created outside the Try with append False, so an existing schema.ini is replaced. A
        ' failure to create it reaches the caller as an exception.
        Dim swSchema As New StreamWriter(outputDirectlyPath & "\schema.ini", False)

        ' output schema.ini

        Try
            wsp = engine.Workspaces(0)
            db = wsp.OpenDatabase(dbFileName)

            ' Save fields infomation to schema.ini
            rs = db.OpenRecordset(dbTableName, _
                                            RecordsetTypeEnum.dbOpenDynaset, _
                                            RecordsetOptionEnum.dbConsistent, _
                                            LockTypeEnum.dbOptimistic)

            ' make directory entry information
            swSchema.WriteLine("[" & csvFileName & "]")
            ' The section declares a header row, the OEM character set and comma-delimited format.
            swSchema.WriteLine("ColNameHeader = True")
            swSchema.WriteLine("CharacterSet = OEM")
            swSchema.WriteLine("Format = CSVDelimited")

            Dim colIndex As Integer, colText As String
            For i As Integer = 0 To rs.Fields.Count - 1
                colIndex = i + 1
                ' Column numbers start at 1. For example, a third field that is a Text field named
                ' Name of size 50 gives Col3=Name Char Width 50.
                colText = "Col" & colIndex.ToString & "=" & rs.Fields(i).Name & " "

                ' Types not listed here, such as binary or GUID fields, get no type word, which
                ' leaves only the name and a trailing space.
                Select Case rs.Fields(i).Type
                    Case DataTypeEnum.dbBoolean
                        colText &= "Bit"
                    Case DataTypeEnum.dbByte
                        colText &= "Byte"
                    Case DataTypeEnum.dbInteger
                        colText &= "Short"
                    Case DataTypeEnum.dbLong
                        colText &= "Long"
                    Case DataTypeEnum.dbSingle
                        colText &= "Single"
                    Case DataTypeEnum.dbDouble
                        colText &= "Float"
                    Case DataTypeEnum.dbCurrency
                        colText &= "Currency"
                    Case DataTypeEnum.dbDate
                        colText &= "Date"
                    Case DataTypeEnum.dbMemo
                        colText &= "LongChar"

                        colText &= " Attribute 32"
                    Case DataTypeEnum.dbText
                        colText &= "Char"
                        colText &= " Width " & rs.Fields(i).Size.ToString
                End Select

                swSchema.WriteLine(colText)
            Next

            ' Closing here flushes the file on success. Calling Close again in Finally has no
            ' effect on a StreamWriter that is already closed.
            Try
                ' output schema.ini
                swSchema.Close()
                rs.Close()
                db.Close()
                wsp.Close()
            Catch
            End Try

        Catch
            bResult = False
        Finally
            ' release resources
            swSchema.Close()
            ' On failure the partly written schema.ini is removed, so a later import does not read
            ' an incomplete column list.
            If Not bResult Then
                File.Delete(outputDirectlyPath & "\schema.ini")
            End If
            swSchema = Nothing
            rs = Nothing
            db = Nothing
            wsp = Nothing
            engine = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try

        Return bResult
    End Function

#End Region


#End Region

#Region " Database Field "

    ''' <summary>
    ''' Collects the matching names into an array sized for all fields, then copies the first
    ''' fieldIndex of them into an array of exact size. For example, five fields with one system
    ''' field and one AutoNumber field give three names in non-system mode with getAutoNumberField
    ''' False. No match gives an empty array; a missing file or table gives Nothing.
    ''' </summary>
    Private Function getFields( _
                        ByVal targetFileName As String, _
                        ByVal targetTableName As String, _
                        ByVal isSystemFieldMode As Boolean, _
                        ByVal getAutoNumberField As Boolean) As String()

        Dim engine As New DBEngineClass
        Dim wsp As Workspace
        Dim db As Database = Nothing

        wsp = engine.Workspaces(0)
        Try
            db = wsp.OpenDatabase(targetFileName)

            Dim tdfs As TableDef = db.TableDefs(targetTableName)
            Dim fieldNames(tdfs.Fields.Count - 1) As String
            Dim fieldIndex As Integer = 0
            Dim fieldAttributes As Integer
            Dim fd As Field

            ' Field attributes are bit flags, so each test masks with one flag and compares the
            ' result to it.
            Dim systemFied As Integer = DAO.FieldAttributeEnum.dbSystemField
            Dim autoNumber As Integer = DAO.FieldAttributeEnum.dbAutoIncrField

            For i As Integer = 0 To tdfs.Fields.Count - 1
                fd = tdfs.Fields(i)
                fieldAttributes = fd.Attributes

                If isSystemFieldMode Then
                    If (fieldAttributes And systemFied) = systemFied Then
                        fieldNames(fieldIndex) = fd.Name
                        fieldIndex += 1
                    End If
                Else
                    If (fieldAttributes And systemFied) <> systemFied Then

                        If getAutoNumberField Then
                            fieldNames(fieldIndex) = fd.Name
                            fieldIndex += 1
                        Else
                            If (fieldAttributes And autoNumber) <> autoNumber Then
                                fieldNames(fieldIndex) = fd.Name
                                fieldIndex += 1
                            End If
                        End If
                    End If
                End If
            Next

            Dim result(fieldIndex - 1) As String
            For j As Integer = 0 To fieldIndex - 1
                result(j) = fieldNames(j)
            Next

            Return result

        Catch
            Return Nothing
        Finally
            If db IsNot Nothing Then db.Close()
            wsp.Close()
            engine = Nothing
        End Try

    End Function

#End Region

End Class
End Namespace
