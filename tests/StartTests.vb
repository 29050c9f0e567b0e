Imports System.Reflection
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.ExternalService
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' Calls ExtApp's shutdown, initialization and document and view handlers directly, using host
''' objects from Helpers. Each test checks the SharedVars flags, the external resource server
''' registration or the dock pane that the handler changes.
''' </summary>
Public Class StartTests
    ''' <summary>
    ''' Returns the process-wide external resource service, where ExtKNServer is registered and
    ''' removed.
    ''' </summary>
    Private Function Service() As ExternalService
        Return ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
    End Function

    <Fact>
    Public Sub Shutdown_DeletesTheInstanceFolderAndLogsTheClose()
        ' OnShutdown deletes the folder under Temp\masterKey that is named by RevitInstanceGUID,
        ' and appends to MKNdebug.txt in the mKEY folder, so both folders are created first.
        SharedVars.RevitInstanceGUID = Guid.NewGuid.ToString
        Dim tempDir = Path.Combine(SpecialDirectories.Temp, "masterKey", SharedVars.RevitInstanceGUID)
        Directory.CreateDirectory(tempDir)
        Dim mkey = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "mKEY")
        Directory.CreateDirectory(mkey)
        Dim app As New MasterKeyver2_2017.ExtApp
        ' Nothing is passed for the controlled application, and shutdown still succeeds.
        Assert.Equal(Result.Succeeded, app.OnShutdown(Nothing))
        Assert.False(Directory.Exists(tempDir))
        Dim log = File.ReadAllText(Path.Combine(mkey, "MKNdebug.txt"))
        ' The log ends with the close line followed by a separator line.
        Assert.EndsWith("Revit Session Closed" & Environment.NewLine & "==============================================" & Environment.NewLine, log)
    End Sub

    <Fact>
    Public Sub ApplicationInitialized_SetsFormappAndCreatesBothSchemas()
        Dim doc = OpenDoc()
        ' formapp is cleared so the assertion shows that the handler sets it itself.
        SharedVars.formapp = Nothing
        ' The handler is private, so reflection invokes it with the application as sender.
        Dim handler = GetType(MasterKeyver2_2017.ExtApp).GetMethod("ControlledApplication_ApplicationInitialized", BindingFlags.NonPublic Or BindingFlags.Instance)
        handler.Invoke(New MasterKeyver2_2017.ExtApp, {doc.Application, New ApplicationInitializedEventArgs})
        Assert.Same(doc.Application, SharedVars.formapp.Application)
        ' Both schemas now exist: the element and the project data can be written.
        SharedCode.setSpecGUIDtoProject("spec-1", "Tower")
        Using t As New Transaction(doc, "t")
            t.Start()
            SharedCode.writeElementGUIDData("A", "g-1", New Element(doc), "A10")
            t.Commit()
        End Using
        Assert.Single(SharedCode.getExistingMKRevitElements())
    End Sub

    <Fact>
    Public Sub DocumentOpening_RemovesTheServerAndMarksTheOpening()
        Dim doc = OpenDoc()
        SharedVars.mkServer = New MasterKeyver2_2017.ExtKNServer
        ' The server is registered before the opening handler runs; an ArgumentException from
        ' AddServer is ignored.
        Try
            Service().AddServer(SharedVars.mkServer)
        Catch ex As ArgumentException
        End Try
        SharedVars.isDocOpening = False
        ' Opening a document removes the server from the service and raises isDocOpening.
        Call New MasterKeyver2_2017.ExtApp().Application_DocumentOpening(doc.Application, New DocumentOpeningEventArgs(doc.PathName))
        Assert.Null(Service().GetServer(SharedVars.mkServer.GetServerId()))
        Assert.True(SharedVars.isDocOpening)
    End Sub

    <Fact>
    Public Sub DocumentOpened_AddsTheServerAndHidesThePaneWhenNotRegistered()
        Dim doc = OpenDoc()
        Dim dockPane = Pane(SharedVars.formapp)
        dockPane.Show()
        SharedVars.mkServer = New MasterKeyver2_2017.ExtKNServer
        Try
            ' Removing the server first means DocumentOpened has to add it back; an
            ' ArgumentException from RemoveServer is ignored.
            Service().RemoveServer(SharedVars.mkServer.GetServerId())
        Catch ex As ArgumentException
        End Try
        ' A user name with an empty password is treated as not registered, so the handler hides
        ' the pane.
        Settings.sUserName = "anna"
        Settings.sPassword = ""
        Dim app As New MasterKeyver2_2017.ExtApp
        Assert.Equal(Result.Succeeded, app.Application_DocumentOpened(doc.Application, New DocumentOpenedEventArgs(doc)))
        Assert.Same(SharedVars.mkServer, Service().GetServer(SharedVars.mkServer.GetServerId()))
        Assert.False(dockPane.IsShown)
        ' With both user name and password the pane stays as it is; a new document does the same.
        dockPane.Show()
        Settings.sPassword = "secret"
        app.Application_DocumentOpened(doc.Application, New DocumentOpenedEventArgs(doc))
        app.Application_DocumentCreated(doc.Application, New DocumentCreatedEventArgs(doc))
        Assert.True(dockPane.IsShown)
        Settings.sPassword = ""
        Assert.Equal(Result.Succeeded, app.Application_DocumentCreated(doc.Application, New DocumentCreatedEventArgs(doc)))
        Assert.False(dockPane.IsShown)
    End Sub

    <Fact>
    Public Sub DocumentEvents_SetTheirFlags_AndViewActivatedStartsThePopulateTimer()
        Dim doc = OpenDoc()
        Dim other As New Document(doc.Application, "/projects/Other.rvt")
        Dim app As New MasterKeyver2_2017.ExtApp
        ' The flags start opposite to what the handlers set: saving clears docNeedsSaved, and
        ' synchronizing raises syncedWithCentral.
        SharedVars.docNeedsSaved = True
        SharedVars.syncedWithCentral = False
        app.Application_DocumentSaved(doc.Application, New DocumentSavedEventArgs(doc))
        app.Application_DocumentSyncedWithCentral(doc.Application, New DocumentSynchronizedWithCentralEventArgs(doc))
        app.Application_DocumentPrinting(doc.Application, New DocumentPrintedEventArgs(doc))
        Assert.False(SharedVars.docNeedsSaved)
        Assert.True(SharedVars.syncedWithCentral)

        ' The long interval keeps the timer from firing during the test, so only its Enabled state
        ' is checked.
        SharedVars.SharedTimer = New Timers.Timer(100000)
        SharedVars.sharedRefresh = False
        ' Another view of the same document: no refresh.
        app.ViewActivated(Nothing, New Events.ViewActivatedEventArgs(New Autodesk.Revit.DB.View(doc), New Autodesk.Revit.DB.View(doc)))
        Assert.False(SharedVars.SharedTimer.Enabled)
        Assert.Same(doc, SharedVars.formdoc)
        ' Activating a view of another document makes that document formdoc, starts the timer and
        ' raises sharedRefresh.
        app.ViewActivated(Nothing, New Events.ViewActivatedEventArgs(New Autodesk.Revit.DB.View(other), New Autodesk.Revit.DB.View(doc)))
        Assert.True(SharedVars.SharedTimer.Enabled)
        Assert.True(SharedVars.sharedRefresh)
        Assert.Same(other, SharedVars.formdoc)
        ' The timer is stopped so that it cannot fire after the test ends.
        SharedVars.SharedTimer.Stop()
    End Sub
End Class
