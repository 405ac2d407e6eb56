' Stand-in for DAO, the COM library of the Jet engine (DAO.DBEngine and its objects), which is not
' on this machine. Only the members that Telsano.Data.AwDao calls are here. It works on the same
' SQLite data files as the OleDb stand-in: it creates and compacts them and reads their schema.
Option Strict On
Option Explicit On

Imports System.IO
Imports Mono.Data.Sqlite

Namespace DAO

    Public Enum DatabaseTypeEnum
        dbVersion40 = 64
        dbEncrypt = 2
    End Enum

    Public Enum DataTypeEnum
        dbBoolean = 1
        dbByte = 2
        dbInteger = 3
        dbLong = 4
        dbCurrency = 5
        dbSingle = 6
        dbDouble = 7
        dbDate = 8
        dbText = 10
        dbMemo = 12
        dbGUID = 15
    End Enum

    Public Enum SynchronizeTypeEnum
        dbRepImpExpChanges = 4
    End Enum

    Public Enum TableDefAttributeEnum
        dbAttachedODBC = 536870912
        dbAttachedTable = 1073741824
        dbSystemObject = -2147483646
    End Enum

    Public Enum RecordsetTypeEnum
        dbOpenDynaset = 2
    End Enum

    Public Enum RecordsetOptionEnum
        dbConsistent = 32
        dbFailOnError = 128
    End Enum

    Public Enum LockTypeEnum
        dbOptimistic = 3
    End Enum

    Public Interface DBEngine
        ReadOnly Property Workspaces(ByVal index As Integer) As Workspace
        Sub CompactDatabase(ByVal srcName As String, ByVal dstName As String)
    End Interface

    Public Class DBEngineClass
        Implements DBEngine

        Friend Shared Function LocalPath(ByVal fileName As String) As String
            Return fileName.Replace("\", "/")
        End Function

        Friend Shared Function Connect(ByVal fileName As String) As SqliteConnection
            Dim conn As New SqliteConnection("Data Source=" & LocalPath(fileName) & ";Version=3;FailIfMissing=True")
            conn.Open()
            Return conn
        End Function

        Public ReadOnly Property Workspaces(ByVal index As Integer) As Workspace Implements DBEngine.Workspaces
            Get
                ' Any index yields a new Workspace here; DAO returns the workspace at that
                ' position and raises an error for one out of range.
                Return New Workspace()
            End Get
        End Property

        ''' <summary>Writes a compacted copy of srcName to dstName, which must not exist.</summary>
        Public Sub CompactDatabase(ByVal srcName As String, ByVal dstName As String) Implements DBEngine.CompactDatabase
            If File.Exists(LocalPath(dstName)) Then Throw New IOException("Database already exists: " & dstName)
            Using conn As SqliteConnection = Connect(srcName)
                Using cmd As New SqliteCommand("VACUUM INTO @dst", conn)
                    cmd.Parameters.AddWithValue("@dst", LocalPath(dstName))
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

    End Class

    Public Class Workspace

        ''' <summary>Makes a new, empty data file; fails when the file exists.</summary>
        Public Function CreateDatabase(ByVal name As String, ByVal locale As String, Optional ByVal options As Object = Nothing) As Database
            If File.Exists(DBEngineClass.LocalPath(name)) Then Throw New IOException("Database already exists: " & name)
            ' locale and options are ignored here, so no collating order or encryption is applied,
            ' unlike DAO, which uses both when it creates the file.
            SqliteConnection.CreateFile(DBEngineClass.LocalPath(name))
            Return New Database(name)
        End Function

        ''' <summary>
        ''' options and readOnly are ignored here; DAO opens the file exclusively or read-only when
        ''' asked.
        ''' </summary>
        Public Function OpenDatabase(ByVal name As String, Optional ByVal options As Object = Nothing, _
                Optional ByVal [readOnly] As Object = Nothing, Optional ByVal connect As Object = Nothing) As Database
            If connect IsNot Nothing AndAlso CStr(connect) <> "" Then Throw New NotSupportedException("No ISAM driver for " & CStr(connect))
            If Not File.Exists(DBEngineClass.LocalPath(name)) Then Throw New FileNotFoundException("Database not found", name)
            Return New Database(name)
        End Function

        Public Sub Close()
        End Sub

    End Class

    Public Class Database

        Private ReadOnly _fileName As String
        ''' <summary>
        ''' Starts empty here, unlike DAO, whose Properties already holds the built-in properties of
        ''' the database.
        ''' </summary>
        Public ReadOnly Properties As New Properties()

        Friend Sub New(ByVal fileName As String)
            _fileName = fileName
        End Sub

        ''' <summary>The tables of the data file, read from its schema.</summary>
        Public Function TableDefs() As TableDefs
            Dim defs As New TableDefs()
            Using conn As SqliteConnection = DBEngineClass.Connect(_fileName)
                Dim names As New List(Of String)
                Using cmd As New SqliteCommand("SELECT name FROM sqlite_master WHERE type = 'table' ORDER BY rowid", conn)
                    Using r As SqliteDataReader = cmd.ExecuteReader()
                        While r.Read()
                            names.Add(r.GetString(0))
                        End While
                    End Using
                End Using
                For Each n As String In names
                    defs.Add(New TableDef(n, Recordset.ReadFields(conn, n)))
                Next
            End Using
            Return defs
        End Function

        Public Function CreateProperty(ByVal name As String, ByVal type As DataTypeEnum, ByVal value As Object, ByVal ddl As Boolean) As [Property]
            ' type and ddl are ignored here; DAO stores the value with that type.
            Return New [Property](name, value)
        End Function

        ''' <summary>A copy of a design master; the source must have ReplicableBool set.</summary>
        Public Sub MakeReplica(ByVal pathName As String, ByVal description As String)
            If Not Properties.Contains("ReplicableBool") OrElse Not CBool(Properties("ReplicableBool").Value) Then
                Throw New InvalidOperationException("The database is not a design master.")
            End If
            Call New DBEngineClass().CompactDatabase(_fileName, pathName)
        End Sub

        Public Sub Synchronize(ByVal pathName As String, ByVal exchange As SynchronizeTypeEnum)
            ' Always throws here, where DAO exchanges changes between replicas.
            Throw New NotSupportedException("Replica synchronization is not available in this engine.")
        End Sub

        ''' <summary>Every statement runs as with dbFailOnError: a failing one raises and changes nothing.</summary>
        Public Sub Execute(ByVal query As String, ByVal options As RecordsetOptionEnum)
            Using conn As SqliteConnection = DBEngineClass.Connect(_fileName)
                Using cmd As New SqliteCommand(query, conn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        Public Function OpenRecordset(ByVal name As String, ByVal type As RecordsetTypeEnum, ByVal options As RecordsetOptionEnum, ByVal lockEdit As LockTypeEnum) As Recordset
            Using conn As SqliteConnection = DBEngineClass.Connect(_fileName)
                ' Only the field list is read here; the recordset has no rows, and type, options
                ' and lockEdit are ignored.
                Return New Recordset(Recordset.ReadFields(conn, name))
            End Using
        End Function

        Public Sub Close()
        End Sub

    End Class

    Public Class TableDefs
        Inherits List(Of TableDef)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As TableDef
            Get
                Dim t As TableDef = Find(Function(d) String.Equals(d.Name, name, StringComparison.OrdinalIgnoreCase))
                If t Is Nothing Then Throw New KeyNotFoundException("Table not found: " & name)
                Return t
            End Get
        End Property
    End Class

    Public Class TableDef
        Public ReadOnly Name As String
        Public ReadOnly Fields As Fields
        ''' <summary>The file holds user tables only, none of them linked: no attribute is set.</summary>
        Public ReadOnly Attributes As Integer

        Friend Sub New(ByVal name As String, ByVal fields As Fields)
            Me.Name = name
            Me.Fields = fields
        End Sub
    End Class

    Public Class Fields
        Inherits List(Of Field)
    End Class

    Public Class Field
        Public Name As String
        Public Type As DataTypeEnum
        Public Size As Integer
        Public Attributes As Integer
        Public AllowZeroLength As Boolean
    End Class

    Public Class Properties
        Inherits List(Of [Property])

        Public Overloads Sub Append(ByVal p As [Property])
            If Contains(p.Name) Then Throw New ArgumentException("Property already exists: " & p.Name)
            Add(p)
        End Sub

        Public Overloads Function Contains(ByVal name As String) As Boolean
            ' Names compare case-sensitively here, unlike DAO collections, which find members
            ' regardless of case.
            Return Exists(Function(p) p.Name = name)
        End Function

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As [Property]
            Get
                Dim found As [Property] = Find(Function(p) p.Name = name)
                If found Is Nothing Then Throw New KeyNotFoundException("Property not found: " & name)
                Return found
            End Get
        End Property
    End Class

    Public Class [Property]
        Public ReadOnly Name As String
        Public Value As Object

        Friend Sub New(ByVal name As String, ByVal value As Object)
            Me.Name = name
            Me.Value = value
        End Sub
    End Class

    Public Class Recordset
        Public ReadOnly Fields As Fields

        Friend Sub New(ByVal fields As Fields)
            Me.Fields = fields
        End Sub

        ''' <summary>The fields of a table, their Jet types taken from the declared column types.</summary>
        Friend Shared Function ReadFields(ByVal conn As SqliteConnection, ByVal table As String) As Fields
            Dim result As New Fields()
            Using cmd As New SqliteCommand("PRAGMA table_info(""" & table.Replace("""", """""") & """)", conn)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        Dim f As New Field()
                        f.Name = CStr(r("name"))
                        Dim declared As String = CStr(r("type")).ToUpperInvariant()
                        Select Case True
                            Case declared.StartsWith("LONGTEXT"), declared.StartsWith("MEMO")
                                f.Type = DataTypeEnum.dbMemo
                            Case declared.StartsWith("TEXT"), declared.StartsWith("VARCHAR"), declared.StartsWith("CHAR")
                                f.Type = DataTypeEnum.dbText
                                ' Every text column reports Size 255 here whatever length it
                                ' declares, and Case Else maps any other type, such as INTEGER, to
                                ' dbMemo; DAO reports the declared size and type.
                                f.Size = 255
                            Case declared = "GUID"
                                f.Type = DataTypeEnum.dbGUID
                                f.Size = 16
                            Case declared = "BIT"
                                f.Type = DataTypeEnum.dbBoolean
                                f.Size = 1
                            Case declared = "DATETIME"
                                f.Type = DataTypeEnum.dbDate
                                f.Size = 8
                            Case declared = "LONG"
                                f.Type = DataTypeEnum.dbLong
                                f.Size = 4
                            Case Else
                                f.Type = DataTypeEnum.dbMemo
                        End Select
                        result.Add(f)
                    End While
                End Using
            End Using
            Return result
        End Function

        Public Sub Close()
        End Sub
    End Class

End Namespace
