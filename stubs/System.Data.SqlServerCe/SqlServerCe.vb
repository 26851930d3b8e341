' STAND-IN: a small working replacement for SQL Server Compact (System.Data.SqlServerCe), a
' Windows-only engine that this machine cannot have. It holds only the members that COMMON and
' its example call and hands the work on to SQLite through Mono.Data.Sqlite; the .sdf files are
' SQLite databases.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Public Class SqlCeConnection
        Friend ReadOnly Inner As SqliteConnection

        ''' <summary>Takes "Data Source=&lt;path&gt;; ..."; other keys, such as the size, are ignored.</summary>
        Public Sub New(connectionString As String)
            Dim source As Match = Regex.Match(connectionString, "Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase)
            ' FailIfMissing: as with the real engine, opening a missing file fails instead of
            ' creating an empty database.
            Inner = New SqliteConnection("Data Source=" & source.Groups(1).Value.Trim() & ";Version=3;FailIfMissing=True")
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Function CreateCommand() As SqlCeCommand
            Return New SqlCeCommand(Me)
        End Function
    End Class

    Public Class SqlCeCommand
        Private ReadOnly connection As SqlCeConnection
        Public CommandText As String
        Public ReadOnly Parameters As New SqlCeParameterCollection

        Friend Sub New(conn As SqlCeConnection)
            connection = conn
        End Sub

        ''' <summary>
        ''' The real engine compares a text column with a bare number literal as numbers, where
        ''' SQLite would compare them as text; the column is cast so the comparison stays numeric.
        ''' "?" placeholders are bound by position, in the order the values were added.
        ''' </summary>
        Private Function Prepare() As SqliteCommand
            Dim cmd As SqliteCommand = connection.Inner.CreateCommand()
            cmd.CommandText = Regex.Replace(CommandText, "([A-Za-z_][\w.]*)\s*(=|<>)\s*(\d+)(?![\w.'])", "CAST($1 AS REAL) $2 $3")
            For Each value As Object In Parameters.Values
                cmd.Parameters.Add(New SqliteParameter With {.Value = value})
            Next
            Return cmd
        End Function

        ''' <summary>Nothing when no row comes back.</summary>
        Public Function ExecuteScalar() As Object
            Return Prepare().ExecuteScalar()
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Prepare().ExecuteNonQuery()
        End Function

        Public Function ExecuteReader(Optional behavior As CommandBehavior = CommandBehavior.Default) As SqlCeDataReader
            Return New SqlCeDataReader(Prepare().ExecuteReader(behavior))
        End Function
    End Class

    Public Class SqlCeParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        ''' <summary>The name is kept by the real engine too, but does not choose the slot.</summary>
        Public Sub AddWithValue(parameterName As String, value As Object)
            Values.Add(value)
        End Sub
    End Class

    Public Class SqlCeDataReader
        Private ReadOnly reader As SqliteDataReader

        Friend Sub New(inner As SqliteDataReader)
            reader = inner
        End Sub

        Public Function Read() As Boolean
            Return reader.Read()
        End Function

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return reader(name)
            End Get
        End Property

        Public Sub Close()
            reader.Close()
        End Sub
    End Class

End Namespace
