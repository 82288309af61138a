' Stand-in for the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0), which Mono does not have.
' It keeps the System.Data.OleDb names and members that Form1 calls and hands the work on:
' the database (TCCY.mdb) is an SQLite file run by Mono.Data.Sqlite, with the Jet SQL forms
' that SQLite lacks rewritten here; "Extended Properties=dBASE IV" reads .dbf files through
' NetTopologySuite.IO.Esri.Shapefile; "INTO [EXCEL 8.0;DATABASE=…]" writes .xls sheets
' through NPOI.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite
Imports NetTopologySuite.IO.Esri.Dbf
Imports NPOI.HSSF.UserModel

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public Class OleDbConnection
        Public Property ConnectionString As String
        Friend Db As SqliteConnection
        Private IsOpen As Boolean

        Friend ReadOnly Property DataSource As String
            Get
                Return Regex.Match(ConnectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Replace("\"c, Path.DirectorySeparatorChar)
            End Get
        End Property

        Friend ReadOnly Property IsDbase As Boolean
            Get
                Return ConnectionString.IndexOf("dBASE", StringComparison.OrdinalIgnoreCase) >= 0
            End Get
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(IsOpen, ConnectionState.Open, ConnectionState.Closed)
            End Get
        End Property

        ''' <summary>
        ''' A second Open just makes a fresh SqliteConnection, where OleDb throws
        ''' InvalidOperationException. For a dBASE connection nothing is opened at all, yet State
        ''' still reports Open.
        ''' </summary>
        Public Sub Open()
            If Not IsDbase Then
                Db = New SqliteConnection("Data Source=" & DataSource & ";FailIfMissing=True")
                Db.Open()
            End If
            IsOpen = True
        End Sub

        Public Sub Close()
            If Db IsNot Nothing Then Db.Close()
            IsOpen = False
        End Sub

        ''' <summary>
        ''' Both arguments are ignored, unlike OleDb, which honours the schema Guid and the
        ''' restrictions and returns more columns. Any call gives every SQLite table with only the
        ''' TABLE_NAME and TABLE_TYPE columns.
        ''' </summary>
        Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
            Return Query("select name as TABLE_NAME, 'TABLE' as TABLE_TYPE from sqlite_master where type = 'table'")
        End Function

        Friend Function Query(sql As String) As DataTable
            Dim t As New DataTable
            Using da As New SqliteDataAdapter(sql, Db)
                da.Fill(t)
            End Using
            Return t
        End Function

        Friend Sub Run(sql As String)
            Using c As New SqliteCommand(sql, Db)
                c.ExecuteNonQuery()
            End Using
        End Sub

        ' SQLite adds no constraint to a table, and a table made by a query types its Double columns
        ' REAL, which Mono.Data.Sqlite reads as Single. So the table is made anew with DOUBLE, and
        ' the key as INTEGER PRIMARY KEY, which also numbers rows inserted without it.
        Friend Sub Rebuild(table As String, Optional key As String = "")
            Dim cols As New List(Of String)
            For Each r As DataRow In Query("pragma table_info([" & table & "])").Rows
                cols.Add("[" & r("name") & "] " & If(r("name").ToString.Equals(key, StringComparison.OrdinalIgnoreCase), "INTEGER PRIMARY KEY", r("type").ToString.Replace("REAL", "DOUBLE")))
            Next
            Run("create table [" & table & "_pk] (" & String.Join(",", cols) & ")")
            Run("insert into [" & table & "_pk] select * from [" & table & "]")
            Run("drop table [" & table & "]")
            Run("alter table [" & table & "_pk] rename to [" & table & "]")
        End Sub

        ' Jet's dBASE IV driver: the Data Source is the folder and the table is the file name.
        Friend Sub FillDbf(sql As String, table As DataTable)
            ' Only the form "select field list from file" is understood. Unlike Jet's dBASE
            ' driver, there is no WHERE clause, no * and no aliases.
            Dim m = Regex.Match(sql, "^\s*select\s+(.+?)\s+from\s+(.+?)\s*$", RegexOptions.IgnoreCase)
            Using reader As New DbfReader(Path.Combine(DataSource, m.Groups(2).Value), Nothing)
                Dim fields As New List(Of Fields.DbfField)
                For Each name In m.Groups(1).Value.Split(","c)
                    Dim field As Fields.DbfField = Nothing
                    For i = 0 To reader.Fields.Count - 1
                        If reader.Fields(i).Name.Equals(name.Trim, StringComparison.OrdinalIgnoreCase) Then field = reader.Fields(i)
                    Next
                    If field Is Nothing Then Throw New InvalidOperationException("No value given for one or more required parameters.")
                    fields.Add(field)
                    table.Columns.Add(field.Name)
                Next
                While reader.Read()
                    Dim values(fields.Count - 1) As Object
                    For i = 0 To fields.Count - 1
                        values(i) = If(fields(i).Value, DBNull.Value)
                        ' Column types come from the first record's values, not from the file's
                        ' field definitions as with Jet. An empty file leaves every column a
                        ' String.
                        If table.Rows.Count = 0 Then table.Columns(i).DataType = values(i).GetType
                    Next
                    table.Rows.Add(values)
                End While
            End Using
        End Sub

        ' Jet's Excel 8.0 driver: the table becomes a sheet of the workbook, after a header row.
        Friend Sub ToExcel(file As String, sheet As String, table As String)
            Dim t = Query("select * from [" & table & "]")
            Dim book As HSSFWorkbook
            If IO.File.Exists(file) Then
                Using s = IO.File.OpenRead(file)
                    book = New HSSFWorkbook(s)
                End Using
            Else
                book = New HSSFWorkbook()
            End If
            Dim ws = book.CreateSheet(sheet)
            Dim head = ws.CreateRow(0)
            For c = 0 To t.Columns.Count - 1
                head.CreateCell(c).SetCellValue(t.Columns(c).ColumnName)
            Next
            For r = 0 To t.Rows.Count - 1
                Dim row = ws.CreateRow(r + 1)
                For c = 0 To t.Columns.Count - 1
                    Dim v = t.Rows(r)(c)
                    If TypeOf v Is String Then
                        row.CreateCell(c).SetCellValue(CStr(v))
                    ElseIf Not IsDBNull(v) Then
                        row.CreateCell(c).SetCellValue(CDbl(v))
                    End If
                Next
            Next
            Using s = IO.File.Create(file)
                book.Write(s)
            End Using
        End Sub
    End Class

    Public Class OleDbCommand
        Friend ReadOnly Inner As New SqliteCommand()
        Public Property Connection As OleDbConnection
        Public Property CommandType As CommandType

        Public Sub New()
        End Sub

        Public Sub New(text As String, Optional connection As OleDbConnection = Nothing)
            CommandText = text
            Me.Connection = connection
        End Sub

        Public Property CommandText As String
            Get
                Return Inner.CommandText
            End Get
            Set(value As String)
                Inner.CommandText = value
            End Set
        End Property

        Public ReadOnly Property Parameters As SqliteParameterCollection
            Get
                Return Inner.Parameters
            End Get
        End Property

        Friend Function Ready() As SqliteCommand
            Inner.Connection = Connection.Db
            Return Inner
        End Function

        Public Function ExecuteNonQuery() As Integer
            Dim sql = CommandText.Trim
            Dim m = Regex.Match(sql, "^select\s+\*\s+into\s+\[excel 8\.0;database=(.+?)\]\.\[(.+?)\]\s+from\s+\[(.+?)\]$", RegexOptions.IgnoreCase)
            If m.Success Then
                Connection.ToExcel(m.Groups(1).Value, m.Groups(2).Value, m.Groups(3).Value)
                Return -1
            End If
            m = Regex.Match(sql, "^select\s+(.+?)\s+into\s+(\[.+?\])\s+from\s+(.+)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then
                Connection.Run("create table " & m.Groups(2).Value & " as select " & m.Groups(1).Value & " from " & m.Groups(3).Value)
                Connection.Rebuild(m.Groups(2).Value.Trim("["c, "]"c))
                ' Returns 0 whatever number of rows was copied, where Jet reports the count.
                Return 0
            End If
            m = Regex.Match(sql, "^alter\s+table\s+\[?([^\]\s]+)\]?\s+(add|drop\s+column)\s+(.+?)$", RegexOptions.IgnoreCase)
            If m.Success Then
                Dim table = m.Groups(1).Value
                Dim identity = Regex.Match(m.Groups(3).Value, "^(\w+)\s+long\s+identity\(1,1\)", RegexOptions.IgnoreCase)
                Dim key = Regex.Match(m.Groups(3).Value, "^constraint\s+\w+\s+primary\s+key\s*\((\w+)\)", RegexOptions.IgnoreCase)
                If identity.Success Then
                    Connection.Run("alter table [" & table & "] add column " & identity.Groups(1).Value & " integer")
                    Connection.Run("update [" & table & "] set " & identity.Groups(1).Value & " = rowid")
                ElseIf key.Success Then
                    Connection.Rebuild(table, key.Groups(1).Value)
                Else
                    For Each column In m.Groups(3).Value.Split(","c)
                        Connection.Run("alter table [" & table & "] " & If(m.Groups(2).Value.ToLower = "add", "add column ", "drop column ") & column)
                    Next
                End If
                Return 0
            End If
            Return Ready().ExecuteNonQuery()
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Dim t As New DataTable
            Using da As New SqliteDataAdapter(Ready())
                da.Fill(t)
            End Using
            Return New OleDbDataReader(t)
        End Function

        Public Function ExecuteScalar() As Object
            Return Ready().ExecuteScalar()
        End Function
    End Class

    ' Jet lets readers stay open while other commands run and the connection closes; this one
    ' holds its rows in memory, so nothing stays open in SQLite.
    Public Class OleDbDataReader
        Private ReadOnly Rows As DataTableReader

        Friend Sub New(t As DataTable)
            Rows = t.CreateDataReader()
        End Sub

        Public Function Read() As Boolean
            Return Rows.Read()
        End Function

        Public ReadOnly Property HasRows As Boolean
            Get
                Return Rows.HasRows
            End Get
        End Property

        Public Function GetValue(i As Integer) As Object
            Return Rows.GetValue(i)
        End Function

        Public Function GetOrdinal(name As String) As Integer
            Return Rows.GetOrdinal(name)
        End Function

        Public Sub Close()
            Rows.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly Command As OleDbCommand
        Private Adapter As SqliteDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(text As String, connection As OleDbConnection)
            Me.New(New OleDbCommand(text, connection))
        End Sub

        Public Sub New(command As OleDbCommand)
            Me.Command = command
        End Sub

        Friend ReadOnly Property Inner As SqliteDataAdapter
            Get
                If Adapter Is Nothing Then Adapter = New SqliteDataAdapter(Command.Ready())
                Return Adapter
            End Get
        End Property

        Public Function Fill(table As DataTable) As Integer
            If Command.Connection.IsDbase Then
                Command.Connection.FillDbf(Command.CommandText, table)
                Return table.Rows.Count
            End If
            Return Inner.Fill(table)
        End Function

        Public Function Update(table As DataTable) As Integer
            Return Inner.Update(table)
        End Function

        Public Function Update(data As DataSet, table As String) As Integer
            Return Inner.Update(data, table)
        End Function
    End Class

    Public Class OleDbCommandBuilder
        Private ReadOnly Builder As SqliteCommandBuilder

        Public Sub New(adapter As OleDbDataAdapter)
            Builder = New SqliteCommandBuilder(adapter.Inner)
        End Sub
    End Class

End Namespace
