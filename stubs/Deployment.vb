' Stand-in for the framework's database deployment dialog. A package is a plain SQL script for
' PostgreSQL whose first line names its database: "-- Database: Name".
Imports System.Text.RegularExpressions
Imports Npgsql
Imports MicroFour.StrataFrame.Data

Namespace DBEngine.Deployment

    Public Class MDDeployMain
        Inherits Form

        Private ReadOnly _PackagePath As String
        Private ReadOnly _Status As New TextBox With {.Name = "Status", .Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical}

        ''' <param name="PackagePath">The package to deploy.</param>
        ''' <param name="Options">Accepted as the callers pass it.</param>
        Public Sub New(ByVal PackagePath As String, ByVal Options As String)
            _PackagePath = PackagePath
            Text = "Deploy Database"
            ClientSize = New Size(420, 160)
            StartPosition = FormStartPosition.CenterScreen
            Dim close As New Button With {.Name = "Close", .Text = "Close", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            Controls.Add(_Status)
            Controls.Add(close)
            AcceptButton = close
        End Sub

        Public ReadOnly Property Status As String
            Get
                Return _Status.Text
            End Get
        End Property

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            Try
                Dim database As String = Deploy(_PackagePath)
                _Status.Text = "The database """ & database & """ was deployed."
            Catch ex As Exception
                _Status.Text = "The deployment failed: " & ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Creates the package's database when it is missing and runs the package in it.
        ''' Returns the database's name.
        ''' </summary>
        Public Shared Function Deploy(ByVal PackagePath As String) As String
            Dim script As String = IO.File.ReadAllText(PackagePath)
            Dim m As Match = Regex.Match(script, "^--\s*Database:\s*(\S+)", RegexOptions.Multiline)
            If Not m.Success Then Throw New IO.InvalidDataException("The package does not name its database.")
            Dim database As String = m.Groups(1).Value
            Using conn As NpgsqlConnection = DataLayer.OpenConnection(Nothing)
                Dim exists As New NpgsqlCommand("SELECT 1 FROM pg_database WHERE datname = @name", conn)
                exists.Parameters.AddWithValue("name", database)
                If exists.ExecuteScalar() Is Nothing Then
                    Call New NpgsqlCommand("CREATE DATABASE " & DataLayer.QuoteName(database), conn).ExecuteNonQuery()
                End If
            End Using
            Using conn As NpgsqlConnection = DataLayer.OpenConnection(database)
                Call New NpgsqlCommand(script, conn).ExecuteNonQuery()
            End Using
            Return database
        End Function

    End Class

End Namespace
