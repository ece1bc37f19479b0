Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Runs SQL on the PostgreSQL database named by the connection string "CAS". Each value goes in
    ''' as a parameter of its own name; Nothing goes in as NULL.
    ''' </summary>
    Friend Module Database

        Private Function Command(connection As NpgsqlConnection, sql As String, parameters As IDictionary(Of String, Object)) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, connection)
            If parameters IsNot Nothing Then
                For Each parameter In parameters
                    cmd.Parameters.AddWithValue(parameter.Key, If(parameter.Value, DBNull.Value))
                Next
            End If
            Return cmd
        End Function

        Private Function Open() As NpgsqlConnection
            Dim connection As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            connection.Open()
            Return connection
        End Function

        Public Function Query(sql As String, Optional parameters As IDictionary(Of String, Object) = Nothing) As DataTable
            Dim table As New DataTable()
            Using connection = Open(), reader = Command(connection, sql, parameters).ExecuteReader()
                table.Load(reader)
            End Using
            Return table
        End Function

        ''' <summary>Runs the statement and returns the first column of its first row, if any.</summary>
        Public Function Execute(sql As String, parameters As IDictionary(Of String, Object)) As Object
            Using connection = Open()
                Return Command(connection, sql, parameters).ExecuteScalar()
            End Using
        End Function
    End Module
End Namespace
