' Stand-in for System.Data.OracleClient and the Oracle server: the members that NorneTix calls,
' handed on to an SQLite file through Mono.Data.Sqlite. Data Source in the connection string
' names the file; a relative name is taken from the program's folder. It plays Oracle's part only
' where the project's SQL needs it: the views USER_TABLES and USER_TAB_COLUMNS, "WHERE ROWNUM <= n"
' and GetFieldType by the column's declared type.
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OracleClient

    Public Class OracleConnection
        Implements IDisposable

        Private Const VIEWS As String = _
            "CREATE TEMP VIEW IF NOT EXISTS USER_TABLES AS SELECT name AS TABLE_NAME" _
            & " FROM main.sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%';" _
            & " CREATE TEMP VIEW IF NOT EXISTS USER_TAB_COLUMNS AS SELECT m.name AS TABLE_NAME," _
            & " p.name AS COLUMN_NAME, p.cid + 1 AS COLUMN_ID" _
            & " FROM main.sqlite_master m, pragma_table_info(m.name) p WHERE m.type = 'table'"

        Friend ReadOnly Inner As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Dim csb As New DbConnectionStringBuilder With {.ConnectionString = connectionString}
            Dim file As String = IO.Path.Combine( _
                    AppDomain.CurrentDomain.BaseDirectory, CStr(csb("Data Source")))
            Inner = New SqliteConnection("Data Source=" & file)
        End Sub

        ''' <summary>
        ''' Unlike Oracle's Open, each Open here also creates the temporary USER_TABLES and
        ''' USER_TAB_COLUMNS views on this connection; SQLite drops them when it closes.
        ''' </summary>
        Public Sub Open()
            Inner.Open()
            Using cmd As New SqliteCommand(VIEWS, Inner)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Function BeginTransaction() As OracleTransaction
            Return New OracleTransaction(Inner.BeginTransaction())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class OracleTransaction
        Friend ReadOnly Inner As SqliteTransaction

        Friend Sub New(ByVal tran As SqliteTransaction)
            Inner = tran
        End Sub

        Public Sub Commit()
            Inner.Commit()
        End Sub

        Public Sub Rollback()
            Inner.Rollback()
        End Sub
    End Class

    Public Class OracleCommand
        Implements IDisposable

        Friend ReadOnly Inner As SqliteCommand
        Public ReadOnly Parameters As OracleParameterCollection

        Public Sub New(ByVal sql As String, ByVal cn As OracleConnection)
            ' Only the "WHERE ROWNUM <= n" form is rewritten. Any other use of ROWNUM reaches
            ' SQLite unchanged, where Oracle would accept it.
            sql = Regex.Replace(sql, "\bWHERE\s+ROWNUM\s*<=\s*(\d+)", "LIMIT $1", RegexOptions.IgnoreCase)
            Inner = New SqliteCommand(sql, cn.Inner)
            Parameters = New OracleParameterCollection(Inner)
        End Sub

        Public WriteOnly Property Transaction() As OracleTransaction
            Set(ByVal value As OracleTransaction)
                Inner.Transaction = value.Inner
            End Set
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return Inner.ExecuteNonQuery()
        End Function

        Public Function ExecuteReader() As OracleDataReader
            Return New OracleDataReader(Inner.ExecuteReader())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class OracleParameterCollection
        Private ReadOnly _cmd As SqliteCommand

        Friend Sub New(ByVal cmd As SqliteCommand)
            _cmd = cmd
        End Sub

        ''' <summary>
        ''' Returns nothing, whereas Oracle's client AddWithValue returns the OracleParameter it
        ''' adds.
        ''' </summary>
        Public Sub AddWithValue(ByVal name As String, ByVal value As Object)
            _cmd.Parameters.AddWithValue(name, value)
        End Sub
    End Class

    Public Class OracleDataReader
        Implements IDisposable

        Protected ReadOnly Inner As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            Inner = reader
        End Sub

        Public ReadOnly Property FieldCount() As Integer
            Get
                Return Inner.FieldCount
            End Get
        End Property

        Public ReadOnly Property HasRows() As Boolean
            Get
                Return Inner.HasRows
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                Return Inner.GetValue(i)
            End Get
        End Property

        Public Function GetName(ByVal i As Integer) As String
            Return Inner.GetName(i)
        End Function

        ''' <summary>
        ''' The type Oracle's client gives for the column's declared type.
        ''' </summary>
        Public Function GetFieldType(ByVal i As Integer) As Type
            Dim decl As String = Inner.GetDataTypeName(i).ToUpper
            If decl.Contains("(") Then decl = decl.Substring(0, decl.IndexOf("("c))
            Select Case decl.Trim
                Case "NUMBER", "INTEGER" : Return GetType(Decimal)
                Case "DATE", "TIMESTAMP" : Return GetType(DateTime)
                Case "BLOB", "RAW", "BFILE" : Return GetType(Byte())
                Case Else : Return GetType(String)
            End Select
        End Function

        Public Function Read() As Boolean
            Return Inner.Read()
        End Function

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

End Namespace
