Imports System.Data.SqlClient

Namespace BD

    Public Class ABD

        ''' <summary>
        ''' Opens a new connection to the database that the environment variable BD_CONEXION names.
        ''' </summary>
        Public Function Abrir() As SqlConnection
            Dim cnn As New SqlConnection(Environment.GetEnvironmentVariable("BD_CONEXION"))
            cnn.Open()
            Return cnn
        End Function

    End Class

End Namespace
