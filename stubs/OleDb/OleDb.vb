' Stand-in for Jet's OLE DB provider (System.Data.OleDb): there is no Jet or Access here, and
' Mono's OleDb is not implemented. It hands the work to SQLite through Mono.Data.Sqlite: the
' connection string's Data Source is opened as a SQLite file, taken relative to the working
' directory with its drive letter dropped (C:\MieiDatabase\x.mdb is MieiDatabase/x.mdb).
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Public Property ConnectionString As String

        Friend Sqlite As SqliteConnection

        Public Sub Open()
            Dim source As String = Regex.Match(ConnectionString, "Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim()
            Dim path As String = Regex.Replace(source, "^[A-Za-z]:", "").TrimStart("\"c, "/"c).Replace("\"c, "/"c)
            Sqlite = New SqliteConnection("Data Source=" & path & ";FailIfMissing=True")
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Private ReadOnly sql As String

        Public Property Connection As OleDbConnection

        Public Sub New(sql As String)
            Me.sql = sql
        End Sub

        ' Jet's "DELETE * FROM" is SQLite's "DELETE FROM".
        Public Function ExecuteNonQuery() As Integer
            Using command As New SqliteCommand(Regex.Replace(sql, "^\s*DELETE\s+\*\s+FROM", "DELETE FROM", RegexOptions.IgnoreCase), Connection.Sqlite)
                Return command.ExecuteNonQuery()
            End Using
        End Function
    End Class

End Namespace
