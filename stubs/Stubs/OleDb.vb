' Stand-in for System.Data.OleDb, which Mono does not implement. The namespace is global, so Visual
' Basic binds the page's OleDb.OleDbConnection to it before System.Data.OleDb. The connection drops
' the Provider part of its connection string and opens SqlClient on the rest; a command binds its
' ? placeholders, in order, to the parameters added.
Namespace OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Connection As SqlConnection

        Public Sub New(ByVal connectionString As String)
            Dim builder As New Data.Common.DbConnectionStringBuilder()
            builder.ConnectionString = connectionString
            builder.Remove("Provider")
            Connection = New SqlConnection(builder.ConnectionString)
        End Sub

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Close()
            Connection.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Connection.Dispose()
        End Sub
    End Class

    Public Class OleDbCommand

        Private ReadOnly _command As SqlCommand

        Public Sub New(ByVal commandText As String, ByVal connection As OleDbConnection)
            _command = New SqlCommand(commandText, connection.Connection)
        End Sub

        Public ReadOnly Property Parameters As SqlParameterCollection
            Get
                Return _command.Parameters
            End Get
        End Property

        Public Function ExecuteNonQuery() As Integer
            Dim parts() As String = _command.CommandText.Split("?"c)
            Dim text As New Text.StringBuilder(parts(0))
            For i As Integer = 1 To parts.Length - 1
                _command.Parameters(i - 1).ParameterName = "@p" & i
                text.Append("@p" & i).Append(parts(i))
            Next
            _command.CommandText = text.ToString()
            Return _command.ExecuteNonQuery()
        End Function
    End Class

End Namespace
