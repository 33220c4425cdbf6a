Imports MicroFour.StrataFrame.Business
Imports MicroFour.StrataFrame.Business.Sql
Imports MicroFour.StrataFrame.Configuration
Imports MicroFour.StrataFrame.DBEngine
Imports MicroFour.StrataFrame.DBEngine.Deployment

Public Class Form1

    ''' <summary>
    ''' The install prompt runs before the form is shown.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If MsgBox("Would you like to install the database that goes with this sample?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Install Database?") = MsgBoxResult.Yes Then
            'This line will call upon the database deployment package, which will deploy this sample database.
            Dim deploy As New MDDeployMain(MicroFour.StrataFrame.Strings.StringBasics.AddBS(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)) & "SprocTest.pkg", "")
            ' Modal, so the form only opens after deployment finishes; the package is looked up
            ' next to the running executable.
            deploy.ShowDialog()
            deploy.Dispose()
        End If
    End Sub

End Class
