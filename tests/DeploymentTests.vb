Imports MicroFour.StrataFrame.DBEngine.Deployment

''' <summary>
''' Runs the install path that Form1 starts with. Modal queues a Yes for the install question, then
''' copies MDDeployMain's Status and closes that dialog, and both windows are answered while the
''' Form1 constructor is still running. Tests drop the database first, so deployment starts from
''' nothing.
''' </summary>
Public Class DeploymentTests

    Private Function StartAnsweringYes() As String
        Dim status As String = Nothing
        Modal.Answer(Sub(box) Modal.Click(box, "Yes"),
                     Sub(dialog)
                         status = CType(dialog, MDDeployMain).Status
                         Modal.Click(dialog, "Close")
                     End Sub)
        Using form As New Form1()
        End Using
        Return status
    End Function

    <Fact>
    Public Sub YesInstallsTheDatabaseAndKeepsItsRowsWhenRunAgain()
        Db.Drop()
        Assert.Contains("was deployed", StartAnsweringYes())
        ' Three procedures named MySprocTable_ must exist; the backslash makes the underscore
        ' literal in LIKE.
        Assert.Equal(3L, Db.Execute("SELECT count(*) FROM pg_proc WHERE proname LIKE 'MySprocTable\_%'"))
        Db.Execute("INSERT INTO dbo.""MySprocTable"" (""mt_FirstName"", ""mt_LastName"") VALUES ('Ada', 'Lovelace')")

        Assert.Contains("was deployed", StartAnsweringYes())
        Assert.Equal({"Ada Lovelace 1"}, Db.Rows())
    End Sub

    <Fact>
    Public Sub NoLeavesTheServerAlone()
        Db.Drop()
        Using form As Form1 = Modal.OpenForm1()
            Assert.True(form.Visible)
        End Using
        ' ExecuteScalar returns Nothing when there is no row, so this shows that no test database
        ' exists; the query runs in the postgres database because the test one is absent.
        Assert.Null(Db.Execute("SELECT 1 FROM pg_database WHERE datname = 'CylenorTest'", "postgres"))
    End Sub

    <Fact>
    Public Sub TheDialogShowsTheServersError()
        Dim broken As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(broken, "-- Database: CylenorTest" & vbLf & "SELECT * FROM no_such_table;")
        Modal.Answer(Sub(dialog) Modal.Click(dialog, "Close"))
        Using dialog As New MDDeployMain(broken, "")
            dialog.ShowDialog()
            Assert.Contains("""no_such_table"" does not exist", dialog.Status)
        End Using
    End Sub

End Class
