Imports Autodesk.Revit.ApplicationServices

''' <summary>
''' Tests the add-in's keynote handling inside a host session opened by OpenDoc. They cover
''' refreshing the document keynote list from its keynote table, and the updater that links a
''' keynoted element to an entry in kn_NextGenDoc. They also cover the element and project
''' extensible-storage records, the keynote file lookup and the text formatter. The code under test
''' reads SharedVars fields rather than taking arguments, so each test sets those fields before
''' calling in, and the assembly attribute in Helpers makes tests run one at a time. Wall gives each
''' element the keynote parameter plus the three shared parameters that the updater and
''' writeElementGUIDData use.
''' </summary>
Public Class KeynoteTests
    ''' <summary>
    ''' Builds an element that carries the built-in keynote parameter, set to the given keynote, and
    ''' the shared keynote-GUID, CB and workset parameters, added with no value given.
    ''' </summary>
    Private Shared Function Wall(doc As Document, Optional keynote As String = "") As Element
        Dim w As New Element(doc)
        w.AddParameter(BuiltInParameter.KEYNOTE_PARAM, keynote)
        For Each g In {SharedVars.shared_ParamID_KeynoteGUID, SharedVars.shared_ParamID_CBGUID, SharedVars.shared_ParamID_WorksetGUID}
            w.AddParameter(g)
        Next
        Return w
    End Function

    <Fact>
    Public Sub GetCurrentDocKN_RefreshesTheDocumentKeynotes()
        OpenDoc(KeynoteFile("A" & vbTab & "Walls", "A10" & vbTab & "Brick wall" & vbTab & "A"))
        ' A stale entry and a raised SharedBol are planted, so the asserts show that the handler
        ' replaces the list rather than appending to it, and lowers the flag when it is done.
        SharedVars.kn_CurrentDoc = New List(Of MKKeynote) From {New MKKeynote With {.KeynoteNo = "old"}}
        SharedVars.SharedBol = True
        Dim handler As New MasterKeyver2_2017.ExtEvent_getCurrentDocKN
        handler.Execute(SharedVars.formapp)
        ' Entries follow the file's line order; each line is split on tabs into number, text and
        ' optional parent.
        Assert.Equal({"A", "A10"}, SharedVars.kn_CurrentDoc.Select(Function(k) k.KeynoteNo))
        Assert.Equal("Brick wall", SharedVars.kn_CurrentDoc(1).KeynoteText)
        Assert.Equal("A", SharedVars.kn_CurrentDoc(1).KeynoteParant)
        ' The line "A<tab>Walls" has no third column, so its parent comes back as an empty string,
        ' not Nothing.
        Assert.Equal("", SharedVars.kn_CurrentDoc(0).KeynoteParant)
        Assert.False(SharedVars.SharedBol)
    End Sub

    <Fact>
    Public Sub Updater_WritesKeynoteDataOnceAfterADrop()
        Dim doc = OpenDoc()
        ' The test starts from an empty updater registry, so the updater registered below is the
        ' only one that reacts to the keynote change.
        UpdaterRegistry.Reset()
        SharedVars.sharedUIApp = New UIControlledApplication(doc.Application, AddInGuid)
        ' As OnStartup registers it.
        Dim cParm As New MasterKeyver2_2017.KNParmUpdater
        SharedVars.updaterId = cParm.GetUpdaterId
        UpdaterRegistry.RegisterUpdater(cParm, True)
        SharedCode.setUpdaterTriggers()
        SharedCode.createDataSchema()
        SharedVars.kn_NextGenDoc = New List(Of MKKeynote) From {
            New MKKeynote With {.KeynoteNo = "A10", .KeynoteText = "Brick wall", .KeynoteParant = "A", .KeynoteGUID = "g-a10"}}
        Dim w = Wall(doc), other = Wall(doc)
        ' The flag is cleared, so the first commit below is the one that gets processed.
        SharedVars.ProcessedUpdaterOnce = False
        Using t As New Transaction(doc, "Keynote")
            t.Start()
            w.Parameter(BuiltInParameter.KEYNOTE_PARAM).Set("A10")
            t.Commit()
        End Using
        Assert.True(SharedVars.ProcessedUpdaterOnce)
        ' The drop copies the keynote number into the CB parameter and writes one storage record
        ' that pairs the element id with the GUID of the matching kn_NextGenDoc entry.
        Assert.Equal("A10", w.get_Parameter(SharedVars.shared_ParamID_CBGUID).AsString())
        Dim found = SharedCode.getExistingMKRevitElements().Single()
        Assert.Equal(w.Id, found.ElementID)
        Assert.Equal("g-a10", found.KeynoteClauseGUID)
        ' Once processed, later keynote changes are left alone.
        Using t As New Transaction(doc, "Keynote")
            t.Start()
            other.Parameter(BuiltInParameter.KEYNOTE_PARAM).Set("A10")
            t.Commit()
        End Using
        Assert.Single(SharedCode.getExistingMKRevitElements())
    End Sub

    <Fact>
    Public Sub Updater_SkipsKeynotesTheServerDoesNotHold()
        Dim doc = OpenDoc()
        SharedVars.sharedUIApp = New UIControlledApplication(doc.Application, AddInGuid)
        SharedCode.createDataSchema()
        SharedVars.kn_NextGenDoc = New List(Of MKKeynote) From {New MKKeynote With {.KeynoteNo = "A10"}}
        Dim w = Wall(doc, "B20")
        SharedVars.ProcessedUpdaterOnce = False
        Using t As New Transaction(doc, "Keynote")
            t.Start()
            ' UpdaterData is built through its first non-public instance constructor, with the
            ' document and the wall's id, so Execute can run directly without registering any
            ' triggers.
            Dim data = GetType(UpdaterData).GetConstructors(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)(0).Invoke({doc, New List(Of ElementId) From {w.Id}})
            Call New MasterKeyver2_2017.KNParmUpdater().Execute(data)
            t.Commit()
        End Using
        ' "B20" has no entry in kn_NextGenDoc, so no record and no GUID are written, yet the
        ' updater still marks itself as processed.
        Assert.Empty(SharedCode.getExistingMKRevitElements())
        Assert.Equal("", w.get_Parameter(SharedVars.shared_ParamID_KeynoteGUID).AsString())
        Assert.True(SharedVars.ProcessedUpdaterOnce)
    End Sub

    <Fact>
    Public Sub ExistingElements_OwnerIsTheWorksharingOwnerOrTheUser()
        Dim doc = OpenDoc()
        SharedCode.createDataSchema()
        Dim w = Wall(doc)
        w.WorksharingOwner = "bob"
        ' Writing element data with no open transaction throws, so callers must wrap
        ' writeElementGUIDData in a transaction.
        Assert.Throws(Of Autodesk.Revit.Exceptions.ModificationOutsideTransactionException)(Sub() SharedCode.writeElementGUIDData("A", "g", w, "A10"))
        Using t As New Transaction(doc, "t")
            t.Start()
            ' A Nothing clause GUID is stored and read back as "".
            SharedCode.writeElementGUIDData("A", Nothing, w, "Removed")
            t.Commit()
        End Using
        Dim el = SharedCode.getExistingMKRevitElements().Single()
        ' When the document is not workshared, the owner is the user name that OpenDoc passed to
        ' Application. Once IsWorkshared is set, the element's WorksharingOwner is reported
        ' instead.
        Assert.Equal("tester", el.OwnerName)
        Assert.Equal("Removed", el.KeynoteNo)
        Assert.Equal("", el.KeynoteClauseGUID)
        doc.IsWorkshared = True
        Assert.Equal("bob", SharedCode.getExistingMKRevitElements().Single().OwnerName)
    End Sub

    <Fact>
    Public Sub ProjectData_ReadsEmptyUntilWritten()
        OpenDoc()
        SharedCode.createPDataSchema()
        Dim name As String = "x"
        ' Before any write, readPGUIDData returns an empty result and sets its by-reference name
        ' argument to "".
        Assert.Empty(SharedCode.readPGUIDData(name))
        Assert.Equal("", name)
        ' Here setSpecGUIDtoProject is called with no transaction open, unlike
        ' writeElementGUIDData.
        SharedCode.setSpecGUIDtoProject("spec-7", "Tower")
        ' The result holds the spec id and then the project name, and the name argument receives
        ' the project name.
        Assert.Equal({"spec-7", "Tower"}, SharedCode.readPGUIDData(name))
        Assert.Equal("Tower", name)
    End Sub

    <Fact>
    Public Sub KeynoteFilePath_OnlyForAFileTableOfAnOpenDocument()
        Dim file = KeynoteFile("A" & vbTab & "Walls")
        Dim doc = OpenDoc(file)
        Dim plain As New Document(doc.Application, "/projects/Plain.rvt")
        ' Only an open document whose keynote table was loaded from a file gives a path. An open
        ' document with no loaded table, and a path with no open document, both give "".
        Assert.Equal(file, SharedCode.getKNFilePath("/projects/Tower.rvt"))
        Assert.Equal("", SharedCode.getKNFilePath("/projects/Plain.rvt"))
        Assert.Equal("", SharedCode.getKNFilePath("/projects/Closed.rvt"))
    End Sub

    <Fact>
    Public Sub TextFormatter_UpperCasesTheFirstLetterOnly()
        ' Only the first character is changed; "brick wall" keeps the rest of its text as it was.
        Assert.Equal("Brick wall", SharedCode.txtFormater("brick wall"))
        Assert.Equal("", SharedCode.txtFormater(""))
        ' A leading digit has no upper case, so "1a" comes back unchanged; an empty input returns
        ' "" without failing.
        Assert.Equal("1a", SharedCode.txtFormater("1a"))
    End Sub
End Class
