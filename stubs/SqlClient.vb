' Stand-in for SQL Server: these SqlClient classes hand the given T-SQL to PostgreSQL through Npgsql.
Imports Npgsql
Imports NpgsqlTypes

Namespace Global.System.Data.SqlClient

    Public Class SqlConnection
        Friend ReadOnly Conexion As NpgsqlConnection

        ''' <summary>
        ''' Npgsql reads this string by its own keywords, unlike SqlClient, so it needs PostgreSQL
        ''' connection settings.
        ''' </summary>
        Public Sub New(connectionString As String)
            Conexion = New NpgsqlConnection(connectionString)
        End Sub

        Public Sub Open()
            Conexion.Open()
        End Sub
    End Class

    Public Class SqlCommand
        Private ReadOnly comando As NpgsqlCommand

        Public Sub New(sql As String, cnn As SqlConnection)
            comando = New NpgsqlCommand(sql, cnn.Conexion)
            Parameters = New SqlParameterCollection(comando.Parameters)
        End Sub

        Public ReadOnly Property Parameters As SqlParameterCollection

        Public Function ExecuteReader() As SqlDataReader
            Return New SqlDataReader(comando.ExecuteReader())
        End Function
    End Class

    Public Class SqlParameterCollection
        Private ReadOnly parametros As NpgsqlParameterCollection

        Friend Sub New(parametros As NpgsqlParameterCollection)
            Me.parametros = parametros
        End Sub

        ' A string goes untyped, so that PostgreSQL converts it where it meets a date, as SQL Server does.
        Public Sub AddWithValue(name As String, value As Object)
            ' Returns no parameter, unlike SqlClient's AddWithValue, which returns the added
            ' SqlParameter.
            If TypeOf value Is String Then
                parametros.AddWithValue(name, NpgsqlDbType.Unknown, value)
            Else
                parametros.AddWithValue(name, value)
            End If
        End Sub
    End Class

    Public Class SqlDataReader
        Private ReadOnly lector As NpgsqlDataReader

        Friend Sub New(lector As NpgsqlDataReader)
            Me.lector = lector
        End Sub

        Public Function Read() As Boolean
            Return lector.Read()
        End Function

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return lector(name)
            End Get
        End Property

        Public Sub Close()
            lector.Close()
        End Sub
    End Class

End Namespace
