' Stand-in for System.Data.OleDb and the Access (ACE 12.0) provider, which Mono and Linux lack.
' Only the members the pages call. It is compiled from source into 001_part's project, so VB binds
' these types ahead of System.Data's; the SQL is handed on to SQLite through Mono.Data.Sqlite.
' The database file holds SQLite and keeps its password in the one-row table stand_in_password.
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Sqlite As SqliteConnection
        Private ReadOnly password As String = ""

        Public Sub New(connectionString As String)
            Dim source As String = ""
            For Each part As String In connectionString.Split(";"c)
                Dim pair() As String = part.Split(New Char() {"="c}, 2)
                If pair.Length < 2 Then Continue For
                Select Case pair(0).Trim().ToLowerInvariant()
                    Case "data source"
                        source = pair(1).Trim()
                    Case "jet oledb:database password"
                        password = pair(1)
                End Select
            Next
            Sqlite = New SqliteConnection("Data Source=" & source & ";FailIfMissing=True")
        End Sub

        Friend ReadOnly Property State As ConnectionState
            Get
                Return Sqlite.State
            End Get
        End Property

        ' Refuses a file whose password differs from the connection string's, as the provider does.
        Public Sub Open()
            Sqlite.Open()
            Using check As New SqliteCommand("SELECT pw FROM stand_in_password", Sqlite)
                If Convert.ToString(check.ExecuteScalar()) <> password Then
                    Sqlite.Close()
                    Throw New InvalidOperationException("Not a valid password.")
                End If
            End Using
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        ' OLE DB binds the ? marks by position: the name is not used.
        Public Sub AddWithValue(parameterName As String, value As Object)
            Values.Add(value)
        End Sub
    End Class

    Public Class OleDbCommand
        Public ReadOnly Property Parameters As New OleDbParameterCollection
        Friend ReadOnly Connection As OleDbConnection
        Private ReadOnly commandText As String

        Public Sub New(cmdText As String, connection As OleDbConnection)
            commandText = cmdText
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Return ToSqlite().ExecuteNonQuery()
        End Function

        ' SQLite takes the pages' Access SQL as it is, but for SELECT TOP n, which becomes LIMIT n.
        Friend Function ToSqlite() As SqliteCommand
            Dim sql As String = commandText
            Dim top As Match = Regex.Match(sql, "^\s*SELECT\s+TOP\s+(\d+)\s", RegexOptions.IgnoreCase)
            If top.Success Then sql = "SELECT " & sql.Substring(top.Length).Trim().TrimEnd(";"c) & " LIMIT " & top.Groups(1).Value
            Dim command As New SqliteCommand(sql, Connection.Sqlite)
            For Each value As Object In Parameters.Values
                command.Parameters.Add(New SqliteParameter() With {.Value = value})
            Next
            Return command
        End Function
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Public Property SelectCommand As OleDbCommand

        Public Sub New(selectCommandText As String, selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Function Fill(dataSet As DataSet, srcTable As String) As Integer
            Return FillWith(Function(adapter) adapter.Fill(dataSet, srcTable))
        End Function

        Public Function Fill(dataTable As DataTable) As Integer
            Return FillWith(Function(adapter) adapter.Fill(dataTable))
        End Function

        ' Opens and closes a closed connection itself.
        Private Function FillWith(fill As Func(Of SqliteDataAdapter, Integer)) As Integer
            Dim wasClosed As Boolean = SelectCommand.Connection.State = ConnectionState.Closed
            If wasClosed Then SelectCommand.Connection.Open()
            Try
                Using adapter As New SqliteDataAdapter(SelectCommand.ToSqlite())
                    Return fill(adapter)
                End Using
            Finally
                If wasClosed Then SelectCommand.Connection.Close()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
