Imports MicroFour.StrataFrame.Business
Imports MicroFour.StrataFrame.UI.Windows.Forms

''' <summary>
''' Drives Form1 the way a user would, by clicking the maintenance tool strip and typing into its
''' two text boxes, then checks the table with Db.Rows. Each test gets a fresh database and a newly
''' opened form whose install question was answered No, and Dispose closes that form afterwards. The
''' windows that the buttons open, such as confirmations, messages and the browse dialog, are
''' answered by steps queued with Modal.Answer before the press that opens them.
''' </summary>
Public Class FormTests
    Implements IDisposable

    Private ReadOnly _Form As Form1

    Public Sub New()
        Db.Fresh()
        _Form = Modal.OpenForm1()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Form.Dispose()
    End Sub

    Private Function Box(ByVal Name As String) As Textbox
        Return Modal.Find(Of Textbox)(_Form, Name)
    End Function

    Private Sub Press(ByVal Button As String)
        ' Tool strip items are looked up by their key, for instance New, Save or Browse.
        Modal.Find(Of MaintenanceFormToolStrip)(_Form, "MaintenanceFormToolStrip1").Items(Button).PerformClick()
    End Sub

    Private Sub Add(ByVal First As String, ByVal Last As String)
        Press("New")
        Box("Textbox1").Text = First
        Box("Textbox2").Text = Last
        Press("Save")
    End Sub

    <Fact>
    Public Sub NewAndSaveFromTheToolStripPutTheRowInTheTable()
        ' The name box stays locked while the form is idle, both before and after saving.
        Assert.True(Box("Textbox1").ReadOnly)
        Assert.Equal(25, Box("Textbox1").MaxLength)
        Assert.Equal(35, Box("Textbox2").MaxLength)
        Add("Ada", "Lovelace")
        Add("Grace", "Hopper")
        Assert.Equal({"Ada Lovelace 1", "Grace Hopper 1"}, Db.Rows())
        Assert.True(Box("Textbox1").ReadOnly)
    End Sub

    <Fact>
    Public Sub BrowseSearchesByNameAndLoadsThePick()
        Add("Ada", "Lovelace")
        Add("Grace", "Hopper")
        Dim lists As New List(Of String)
        ' Types a last name into the browse window, searches, and records the result list joined
        ' by semicolons.
        Dim search As Action(Of Form, String) = Sub(window, last)
                                                    Modal.Find(Of System.Windows.Forms.TextBox)(window, "mt_LastName").Text = last
                                                    Modal.Click(window, "Search")
                                                    lists.Add(String.Join("; ", Modal.Find(Of ListView)(window, "Results").Items.Cast(Of ListViewItem)().Select(Function(i) i.Text)))
                                                End Sub
        Modal.Answer(Sub(window)
                         search(window, "lo")
                         search(window, "")
                         ' Picking the second entry of the full list chooses the Lovelace row.
                         Modal.Find(Of ListView)(window, "Results").Items(1).Selected = True
                         Modal.Click(window, "OK")
                     End Sub)
        Press("Browse")
        Assert.Equal({"Lovelace, Ada", "Hopper, Grace; Lovelace, Ada"}, lists)
        Assert.Equal("Ada", Box("Textbox1").Text)
        Assert.Equal("Lovelace", Box("Textbox2").Text)
        ' The form now holds the search results in list order with the pick current, so Previous
        ' reaches the other row.
        Press("Previous")
        Assert.Equal("Grace", Box("Textbox1").Text)
        Press("Next")
        Assert.Equal("Ada", Box("Textbox1").Text)

        Modal.Answer(Sub(window)
                         search(window, "zz")
                         Modal.Click(window, "Cancel")
                     End Sub)
        Press("Browse")
        ' A search with no hits followed by Cancel leaves the loaded row untouched.
        Assert.Equal("", lists.Last())
        Assert.Equal("Ada", Box("Textbox1").Text)
    End Sub

    <Fact>
    Public Sub EditAndSaveUpdateTheRowAndUndoDiscardsAnEdit()
        Add("Ada", "Lovelace")
        Press("Edit")
        Box("Textbox1").Text = "Augusta"
        Press("Save")
        Assert.Equal({"Augusta Lovelace 2"}, Db.Rows())

        Press("Edit")
        Box("Textbox1").Text = "Countess"
        ' Undo restores the saved name without writing anything.
        Press("Undo")
        Assert.Equal("Augusta", Box("Textbox1").Text)
        Assert.Equal({"Augusta Lovelace 2"}, Db.Rows())
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheRowOnlyWhenConfirmed()
        Add("Ada", "Lovelace")
        ' Delete asks for confirmation, and answering No keeps the row.
        Modal.Answer(Sub(box) Modal.Click(box, "No"))
        Press("Delete")
        Assert.Equal(1, Db.Rows().Count)
        Modal.Answer(Sub(box) Modal.Click(box, "Yes"))
        Press("Delete")
        Assert.Empty(Db.Rows())
        Assert.Equal("", Box("Textbox1").Text)
    End Sub

    <Fact>
    Public Sub ASaveThatBreaksARuleOrMeetsAConflictIsToldAndTheFormStaysInEdit()
        ' The rule goes on the form's primary business object, so the tool strip's Save enforces
        ' it.
        Dim bo As BusinessLayer = _Form.PrimaryBusinessObject
        bo.RequiredFields.Add("mt_LastName")
        Dim told As Integer = 0
        Dim answerOk As Action(Of Form) = Sub(box)
                                              told += 1
                                              Modal.Click(box, "OK")
                                          End Sub
        Press("New")
        Box("Textbox1").Text = "Ada"
        Modal.Answer(answerOk)
        ' Without a last name the Save fails, a message is shown and answered, and the form stays
        ' in Adding.
        Press("Save")
        Assert.Equal(BusinessEditingState.Adding, bo.EditingState)
        Box("Textbox2").Text = "Lovelace"
        Press("Save")

        Press("Edit")
        Box("Textbox1").Text = "Augusta"
        ' Raising the stored version past the form's 1 makes its update stale, so this Save meets
        ' a concurrency failure and shows the second message.
        Db.Execute("UPDATE dbo.""MySprocTable"" SET ""mt_Version"" = 5")
        Modal.Answer(answerOk)
        Press("Save")
        Assert.Equal(2, told)
        Assert.Equal(BusinessEditingState.Editing, bo.EditingState)
        Assert.False(Box("Textbox1").ReadOnly)
        Assert.Equal({"Ada Lovelace 5"}, Db.Rows())
    End Sub

End Class
