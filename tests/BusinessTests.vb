Imports System.Runtime.Serialization.Formatters.Binary
Imports MicroFour.StrataFrame.Business

''' <summary>
''' Checks a StrataFrame business object over the MySprocTable table against a live database,
''' judging each outcome by the SaveUndoResult and by Db.Rows, which reads the stored rows as "first
''' last version" in key order. The constructor calls Db.Fresh, and since xUnit makes a new instance
''' for each test, every test starts with an empty table. Person leaves one unsaved row in the
''' Adding state, while ReadAll loads what is stored into a separate object, which is how tests act
''' as two users or reload saved data.
''' </summary>
Public Class BusinessTests

    Public Sub New()
        Db.Fresh()
    End Sub

    Private Shared Function Person(ByVal First As String, ByVal Last As String) As MySprocTableBO
        Dim bo As New MySprocTableBO()
        bo.NewRow()
        bo.mt_FirstName = First
        bo.mt_LastName = Last
        Return bo
    End Function

    Private Shared Function ReadAll() As MySprocTableBO
        Dim bo As New MySprocTableBO()
        ' Tests rely on this returning every stored row, for instance two after two saves.
        bo.FillDataTable("")
        Return bo
    End Function

    <Fact>
    Public Sub NewRowsSaveThroughTheInsertProcedure()
        Dim bo As MySprocTableBO = Person("Ada", "Lovelace")
        Assert.Equal(BusinessEditingState.Adding, bo.EditingState)
        bo.NewRow()
        bo.mt_FirstName = "Grace"
        bo.mt_LastName = "Hopper"

        ' One Save writes both pending rows, and each is stored with version 1.
        Assert.Equal(SaveUndoResult.Success, bo.Save())
        Assert.Equal({"Ada Lovelace 1", "Grace Hopper 1"}, Db.Rows())
        bo.MoveFirst()
        ' The stored minimum key is used rather than a literal, because key values aren't known
        ' after the table is emptied.
        Assert.Equal(CInt(Db.Execute("SELECT min(""mt_pk"") FROM dbo.""MySprocTable""")), bo.mt_pk)
        Assert.Equal(1, bo.mt_Version)
        Assert.Equal(BusinessEditingState.Idle, bo.EditingState)
    End Sub

    <Fact>
    Public Sub AnEditSavedBumpsTheVersion()
        Person("Ada", "Lovelace").Save()
        Dim bo As MySprocTableBO = ReadAll()
        bo.Edit()
        bo.mt_FirstName = "Augusta"
        Assert.Equal(SaveUndoResult.Success, bo.Save())
        Assert.Equal(2, bo.mt_Version)
        Assert.Equal({"Augusta Lovelace 2"}, Db.Rows())
    End Sub

    <Fact>
    Public Sub AnEditOverAChangedRowFailsWithAConflict()
        Person("Ada", "Lovelace").Save()
        Dim first As MySprocTableBO = ReadAll()
        Dim second As MySprocTableBO = ReadAll()
        first.Edit()
        first.mt_FirstName = "Augusta"
        first.Save()

        second.Edit()
        second.mt_FirstName = "Countess"
        ' The first save moved the stored version to 2 while this object still holds 1, so the
        ' update is refused and the object stays in Editing with its changes kept.
        Assert.Equal(SaveUndoResult.FailedConcurrency, second.Save())
        Assert.Equal({"Augusta Lovelace 2"}, Db.Rows())
        Assert.Equal(BusinessEditingState.Editing, second.EditingState)
        Assert.Equal(DataRowState.Modified, second.CurrentRow.RowState)
    End Sub

    <Fact>
    Public Sub ADeleteRemovesTheRow()
        Dim bo As MySprocTableBO = Person("Ada", "Lovelace")
        bo.NewRow()
        bo.mt_FirstName = "Grace"
        bo.mt_LastName = "Hopper"
        bo.Save()
        bo.MoveFirst()
        ' Deleting writes straight to the database with no Save call and leaves the other row
        ' current.
        bo.DeleteCurrentRow()
        Assert.Equal({"Grace Hopper 1"}, Db.Rows())
        Assert.Equal(1, bo.Count)
        Assert.Equal("Grace", bo.mt_FirstName)
    End Sub

    <Fact>
    Public Sub UndoRestoresTheFieldsAndDropsAnUnsavedNewRow()
        Person("Ada", "Lovelace").Save()
        Dim bo As MySprocTableBO = ReadAll()
        bo.Edit()
        bo.mt_FirstName = "Augusta"
        bo.Undo()
        Assert.Equal("Ada", bo.mt_FirstName)

        bo.NewRow()
        ' Undo on an unsaved new row removes it, bringing the count back to 1.
        bo.Undo()
        Assert.Equal(1, bo.Count)
        Assert.Equal(BusinessEditingState.Idle, bo.EditingState)
    End Sub

    <Fact>
    Public Sub AnEmptyRequiredFieldStopsTheSaveAndNamesTheField()
        Dim bo As MySprocTableBO = Person("Ada", "")
        bo.RequiredFields.Add("mt_LastName")
        ' A blank required field fails before anything reaches the database.
        Assert.Equal(SaveUndoResult.FailedValidation, bo.Save())
        Assert.Equal("mt_LastName", bo.BrokenRules.Single().FieldName)
        Assert.Empty(Db.Rows())
    End Sub

    ''' <summary>A rule of the kind that a handler of CheckRulesOnCurrentRow adds.</summary>
    Private Class NoSmiths
        Inherits MySprocTableBO
        Public Sub New()
            AddHandler CheckRulesOnCurrentRow, Sub(e)
                                                   ' AddBrokenRuleByKey stores a message key and
                                                   ' AddBrokenRule a literal message; the test below
                                                   ' reads whichever one is set.
                                                   If mt_LastName = "Smith" Then AddBrokenRuleByKey(MySprocTableBOFieldNames.mt_LastName, "NoSmiths")
                                                   If mt_FirstName = "" Then AddBrokenRule("mt_FirstName", "A first name is needed.")
                                               End Sub
        End Sub
    End Class

    <Fact>
    Public Sub RulesFromAHandlerCarryTheirFieldAndKeyAndLandOnTheBrokenRow()
        Dim bo As New NoSmiths()
        bo.NewRow()
        bo.mt_FirstName = "Ada"
        bo.mt_LastName = "Lovelace"
        ' This second row breaks both rules: its last name is Smith and it is never given a first
        ' name.
        bo.NewRow()
        bo.mt_LastName = "Smith"
        bo.MoveFirst()

        ' One broken row fails the whole Save, so even the valid first row is not stored, and the
        ' object moves to the broken row at index 1.
        Assert.Equal(SaveUndoResult.FailedValidation, bo.Save())
        Assert.Equal({"mt_LastName NoSmiths", "mt_FirstName A first name is needed."}, bo.BrokenRules.Select(Function(r) r.FieldName & " " & If(r.MessageKey, r.Message)))
        Assert.Equal(1, bo.CurrentRowIndex)
        Assert.Empty(Db.Rows())

        bo.mt_FirstName = "John"
        bo.mt_LastName = "Smyth"
        ' Once the broken row is corrected the Save succeeds and the position stays on that row.
        Assert.Equal(SaveUndoResult.Success, bo.Save())
        Assert.Equal(1, bo.CurrentRowIndex)
    End Sub

    <Fact>
    Public Sub ASerializedObjectKeepsItsRowsPositionAndSaveSettings()
        Person("Ada", "Lovelace").Save()
        Person("Grace", "Hopper").Save()
        Dim bo As MySprocTableBO = ReadAll()
        bo.MoveLast()
        Dim copy As MySprocTableBO
        Using stream As New IO.MemoryStream()
            Dim formatter As New BinaryFormatter()
            ' The round trip must keep the rows, the current position and the save settings.
            formatter.Serialize(stream, bo)
            stream.Position = 0
            copy = CType(formatter.Deserialize(stream), MySprocTableBO)
        End Using
        Assert.Equal(2, copy.Count)
        Assert.Equal("Grace", copy.mt_FirstName)
        Assert.True(copy.UpdateUsingStoredProcedure)
        Assert.Equal("mt_Version", copy.RowVersionOrTimestampColumn)

        copy.Edit()
        copy.mt_FirstName = "Amazing Grace"
        ' The copy still saves to the database, bumping only the edited row to version 2.
        Assert.Equal(SaveUndoResult.Success, copy.Save())
        Assert.Equal({"Ada Lovelace 1", "Amazing Grace Hopper 2"}, Db.Rows())
    End Sub

End Class
