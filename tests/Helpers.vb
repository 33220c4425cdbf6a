Imports Npgsql
Imports MicroFour.StrataFrame.Data
Imports MicroFour.StrataFrame.DBEngine.Deployment

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the modal windows that the program opens, in turn, from a WinForms timer on the
''' test's thread, the way a user would.
''' </summary>
Friend Module Modal

    Public Sub Answer(ByVal ParamArray Steps() As Action(Of Form))
        Dim pending As New Queue(Of Action(Of Form))(Steps)
        Dim seen As New List(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim shown As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso Not seen.Contains(f))
                                   If shown Is Nothing Then Return
                                   seen.Add(shown)
                                   If pending.Count = 1 Then timer.Dispose()
                                   pending.Dequeue()(shown)
                               End Sub
        timer.Start()
    End Sub

    Public Function Find(Of T As Control)(ByVal Parent As Control, ByVal Name As String) As T
        For Each c As Control In Parent.Controls
            If TypeOf c Is T AndAlso (c.Name = Name OrElse c.Text.Replace("&", "") = Name) Then Return CType(c, T)
            Dim inner As T = Find(Of T)(c, Name)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Public Sub Click(ByVal Window As Form, ByVal Name As String)
        Find(Of Button)(Window, Name).PerformClick()
    End Sub

    ''' <summary>A Form1 as the program starts it, the install question answered No.</summary>
    Public Function OpenForm1() As Form1
        Answer(Sub(box) Click(box, "No"))
        Dim form As New Form1()
        form.Show()
        Return form
    End Function

End Module

''' <summary>
''' The sample database, deployed from the package that ships with the program.
''' </summary>
Friend Module Db

    Public ReadOnly Package As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Form1).Assembly.Location), "SprocTest.pkg")

    ''' <summary>Deploys the package and empties the table.</summary>
    Public Sub Fresh()
        MDDeployMain.Deploy(Package)
        Execute("DELETE FROM dbo.""MySprocTable""")
    End Sub

    Public Sub Drop()
        Execute("DROP DATABASE IF EXISTS ""CylenorTest"" WITH (FORCE)", "postgres")
        NpgsqlConnection.ClearAllPools()
    End Sub

    Public Function Execute(ByVal Sql As String, Optional ByVal Database As String = "CylenorTest") As Object
        Using conn As NpgsqlConnection = DataLayer.OpenConnection(Database)
            Return New NpgsqlCommand(Sql, conn).ExecuteScalar()
        End Using
    End Function

    ''' <summary>The table's rows as "first last version", ordered by key.</summary>
    Public Function Rows() As List(Of String)
        Dim result As New List(Of String)
        Using conn As NpgsqlConnection = DataLayer.OpenConnection("CylenorTest")
            Using reader As NpgsqlDataReader = New NpgsqlCommand("SELECT ""mt_FirstName"", ""mt_LastName"", ""mt_Version"" FROM dbo.""MySprocTable"" ORDER BY ""mt_pk""", conn).ExecuteReader()
                While reader.Read()
                    result.Add(reader.GetString(0) & " " & reader.GetString(1) & " " & reader.GetInt32(2))
                End While
            End Using
        End Using
        Return result
    End Function

End Module
