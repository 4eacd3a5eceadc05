' Stand-in for System.Data.OleDb and the Access (Jet) engine, which Mono does not implement: the
' members that NorneTix calls. The "Access file" is an SQLite file (Data Source in the connection
' string), opened the same way as by the Oracle stand-in in OracleClient.vb, whose classes these
' extend. Access's [bracketed] names work in SQLite as they are.
Imports System.Data.OracleClient
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Inherits OracleConnection

        Public Sub New(ByVal connectionString As String)
            MyBase.New(connectionString)
        End Sub
    End Class

    Public Class OleDbCommand
        Inherits OracleCommand

        Public Sub New(ByVal sql As String, ByVal cn As OleDbConnection)
            MyBase.New(sql, cn)
        End Sub

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Inner.ExecuteReader())
        End Function
    End Class

    Public Class OleDbDataReader
        Inherits OracleDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            MyBase.New(reader)
        End Sub

        Public Function IsDBNull(ByVal i As Integer) As Boolean
            Return Inner.IsDBNull(i)
        End Function
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly _cmd As OleDbCommand

        Public Sub New(ByVal sql As String, ByVal cn As OleDbConnection)
            _cmd = New OleDbCommand(sql, cn)
        End Sub

        Public Function Fill(ByVal dt As DataTable) As Integer
            Using ad As New SqliteDataAdapter(_cmd.Inner)
                Return ad.Fill(dt)
            End Using
        End Function
    End Class

End Namespace
