' Stand-in for the framework's data layer: PostgreSQL, through Npgsql, in place of the SQL server.
Imports System.Configuration
Imports Npgsql

Namespace Data

    Public Enum ConcurrencyTypeOptions
        None
        OptimisticRowVersion
    End Enum

    ''' <summary>
    ''' Connections to the server named by the "Server" connection string of the program's configuration.
    ''' </summary>
    Public NotInheritable Class DataLayer

        Private Sub New()
        End Sub

        Public Shared Function OpenConnection(ByVal Database As String) As NpgsqlConnection
            Dim builder As New NpgsqlConnectionStringBuilder(ConfigurationManager.ConnectionStrings("Server").ConnectionString)
            If Database IsNot Nothing Then builder.Database = Database
            Dim conn As New NpgsqlConnection(builder.ConnectionString)
            conn.Open()
            Return conn
        End Function

        ''' <summary>
        ''' Turns a bracketed name such as [mt_pk] into PostgreSQL's quoted form.
        ''' </summary>
        Public Shared Function QuoteName(ByVal Name As String) As String
            Return """" & Name.Trim().TrimStart("["c).TrimEnd("]"c).Replace("""", """""") & """"
        End Function

    End Class

End Namespace
