Imports DevComponents.AdvTree

Public Class DropTests
    ''' <summary>
    ''' Runs the drop handler once on the active document with the given node, mode and preset pick,
    ''' and fails if any message was captured. With a pick, the document is the picked element's own
    ''' and OpenDoc is not called. A Nothing pick stands for ESC at the next PickObject.
    ''' </summary>
    Private Shared Function Drop(node As Node, Optional editMode As Boolean = False, Optional pick As Element = Nothing) As Document
        Dim doc = If(pick IsNot Nothing, pick.Document, OpenDoc())
        Dim uiDoc = SharedVars.formapp.ActiveUIDocument
        uiDoc.Selection.PresetPick = pick
        Dim handler As New IDropEvent With {.selNode = node, .editMode = editMode}
        Dim shown = Dismiss()
        handler.Execute(uiDoc, Nothing)
        Assert.Null(shown())
        Return doc
    End Function

    <Fact>
    Public Sub EachKeynoteModePostsItsCommand_AnUnknownModePostsNone()
        Dim modes = {("Element", PostableCommand.ElementKeynote), ("Material", PostableCommand.MaterialKeynote), ("User", PostableCommand.UserKeynote)}
        For Each m In modes
            MasterKeyver2_2018.My.MySettings.Default.sIsElementMode = m.Item1
            ' Set to True so the assertion below shows that each drop resets it.
            SharedVars.ProcessedUpdaterOnce = True
            Dim doc = Drop(New Node("Brick wall") With {.Name = "A10"})
            ' Exactly one command must be posted. It is matched by name because each lookup builds
            ' a new id object.
            Assert.Equal(RevitCommandId.LookupPostableCommandId(m.Item2).Name, doc.Application.PostedCommands.Single().Name)
            Assert.False(SharedVars.ProcessedUpdaterOnce)
        Next
        MasterKeyver2_2018.My.MySettings.Default.sIsElementMode = "Other"
        Assert.Empty(Drop(New Node("Brick wall")).Application.PostedCommands)
        ' Restores Element mode so that later tests do not start in the unknown mode.
        MasterKeyver2_2018.My.MySettings.Default.sIsElementMode = "Element"
    End Sub

    <Fact>
    Public Sub TagFamilyNode_LoadsTheFamilyFromTheAssemblyFolder()
        Dim doc = OpenDoc()
        Dim shown = Dismiss()
        ' A node naming the tag family file takes the loading path. A message is expected, one
        ' Family named Dortedex_KN_Tag must appear in the document, and no command may be posted.
        Call New IDropEvent With {.selNode = New Node("dortedex_kn_tag.rfa")}.Execute(SharedVars.formapp.ActiveUIDocument, Nothing)
        Assert.NotNull(shown())
        Assert.Equal("Dortedex_KN_Tag", New FilteredElementCollector(doc).OfType(Of Family)().Single().Name)
        Assert.Empty(doc.Application.PostedCommands)
    End Sub

    <Fact>
    Public Sub EditMode_SetsThePickedTagsKeys_EscLeavesQuietly()
        Dim doc = OpenDoc()
        ' The keynote-tag category lets the pick pass. Both keys start at B20 so that the change
        ' to A10 can be seen.
        Dim tag As New Element(doc) With {.Category = New Category(BuiltInCategory.OST_KeynoteTags)}
        tag.AddParameter(BuiltInParameter.KEY_VALUE, "B20")
        tag.AddParameter(BuiltInParameter.KEYNOTE_SYMBOL, "B20")
        Drop(New Node("Brick wall") With {.Name = "A10"}, True, tag)
        Assert.Equal("A10", tag.Parameter(BuiltInParameter.KEY_VALUE).AsString())
        Assert.Equal("A10", tag.Parameter(BuiltInParameter.KEYNOTE_SYMBOL).AsString())
        Assert.Empty(doc.Application.PostedCommands)
        ' A wall is not a keynote tag: the pick is refused like ESC, and nothing changes.
        Dim wall As New Element(doc)
        wall.AddParameter(BuiltInParameter.KEY_VALUE, "B20")
        Drop(New Node("Brick wall") With {.Name = "C30"}, True, wall)
        ' With no pick, the stub throws the cancel exception as ESC would, and Drop still requires
        ' that no message was shown.
        Drop(New Node("Brick wall") With {.Name = "C30"}, True)
        Assert.Equal("B20", wall.Parameter(BuiltInParameter.KEY_VALUE).AsString())
        Assert.Equal("A10", tag.Parameter(BuiltInParameter.KEY_VALUE).AsString())
    End Sub
End Class
