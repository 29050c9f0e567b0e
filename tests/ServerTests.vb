Imports System.Net
Imports Autodesk.Revit.DB.ExternalService

''' <summary>
''' Runs against the NextGen2 stand-in, started on a free local port for each test.
''' </summary>
Public Class ServerTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit creates a new instance for each test and disposes it afterwards, so each test gets its
    ''' own listener and port.
    ''' </summary>
    Private ReadOnly listener As HttpListener

    ''' <summary>
    ''' Binding to port 0 lets the operating system pick a free loopback port; the probe is stopped
    ''' to release that port before it is reused.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    Public Sub New()
        Dim port = FreePort()
        listener = NextGen.Program.Start(port)
        ' Serve loops handling requests, so it runs on a background thread, which does not keep
        ' the test process alive.
        Call New Threading.Thread(Sub() NextGen.Program.Serve(listener)) With {.IsBackground = True}.Start()
        Settings.sServerURL = "http://127.0.0.1:" & port & "/"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
    End Sub

    ''' <summary>
    ''' The settings are pointed at a newly freed port where nothing listens, so every request fails
    ''' as it would with the server down.
    ''' </summary>
    Private Shared Sub ServerDown()
        Settings.sServerURL = "http://127.0.0.1:" & FreePort() & "/"
    End Sub

    <Fact>
    Public Sub Connection_IsAvailableOnlyWhileTheServerAnswers()
        Assert.True(SharedCode.IsConnectionAvailable())
        ServerDown()
        Assert.False(SharedCode.IsConnectionAvailable())
    End Sub

    <Fact>
    Public Sub ProjectList_IsFilledFromTheServer_EmptyAndQuietWhenDown()
        ' With False, a failure is not reported to the user; the call with True further down shows
        ' a dialog.
        SharedCode.getProjectListFromNextGen(False)
        ' The server's project list maps project names to ids, and it has two entries.
        Assert.Equal("1", SharedVars.MKProjects("Sample Project"))
        Assert.Equal(2, SharedVars.MKProjects.Count)
        ServerDown()
        ' The watcher is armed before the call because a modal box would block the call until it
        ' closes. The returned function gives the caption, or Nothing when no form showed.
        Dim shown = Dismiss()
        SharedCode.getProjectListFromNextGen(False)
        Assert.Null(shown())
        ' A failed fetch leaves the project map empty rather than keeping the earlier entries.
        Assert.Empty(SharedVars.MKProjects)
        shown = Dismiss()
        SharedCode.getProjectListFromNextGen(True)
        Assert.NotNull(shown())
    End Sub

    <Fact>
    Public Sub Licence_IsRefusedAndTheUserTold()
        Settings.sUserName = "anna"
        Settings.sPassword = "secret"
        SharedVars.Registered = True
        Dim shown = Dismiss()
        ' The server refuses these credentials, and checkLic shows a message and clears
        ' Registered.
        SharedCode.checkLic()
        Assert.NotNull(shown())
        Assert.False(SharedVars.Registered)
    End Sub

    <Fact>
    Public Sub KeynoteServer_LoadsTheProjectsKeynotesButTheDeleted_AndReloads()
        Dim doc = OpenDoc()
        SharedVars.mkServer = New MasterKeyver2_2017.ExtKNServer
        Dim service = ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
        ' The resource service lives for the whole process, so the server is added only if an
        ' earlier test has not added it already.
        If service.GetServer(SharedVars.mkServer.GetServerId()) Is Nothing Then service.AddServer(SharedVars.mkServer)
        ' The reference as ExtEvent.changeResource2 builds it.
        Dim rData As New ExternalResourceBrowserData(doc, New Guid("c0de18ec-d48b-4db5-9403-c3362db09fe9"), "/", New ExternalResourceMatchOptions(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable))
        ' A single keynote resource is offered whose DBKey "1" is the project id from the server's
        ' project list.
        rData.AddResource("Sample Project.txt", KeynotesDatabase.CurrentVersion, New Dictionary(Of String, String) From {{"DBKey", "1"}})
        Dim table = KeynoteTable.GetKeynoteTable(doc)
        Dim results As New KeyBasedTreeEntriesLoadResults
        Using t As New Transaction(doc, "Reload")
            t.Start()
            Assert.Equal(ExternalResourceLoadStatus.Success, table.LoadFrom(rData.GetResources().Single(), results))
            t.Commit()
        End Using
        Assert.Empty(results.GetFailureMessages())
        ' The table receives A, A10 and A30 but not A20, which the server marks deleted, while
        ' kn_NextGenDoc keeps all four entries.
        Assert.Equal({"A", "A10", "A30"}, SharedCode.get_KN_CurrentDoc().Select(Function(k) k.KeynoteNo))
        Assert.Equal(4, SharedVars.kn_NextGenDoc.Count)
        Assert.True(SharedVars.kn_NextGenDoc.Single(Function(k) k.KeynoteNo = "A20").KeynoteDeleted)
        Assert.Equal("DuplicateWS", SharedVars.kn_NextGenDoc.Single(Function(k) k.KeynoteNo = "A30").KeynoteStatus)
        ' The list is cleared so the reload is shown to fetch again from the server.
        SharedVars.kn_NextGenDoc.Clear()
        Using t As New Transaction(doc, "Reload")
            t.Start()
            Assert.Equal(ExternalResourceLoadStatus.Success, table.Reload(results))
            t.Commit()
        End Using
        Assert.Equal(4, SharedVars.kn_NextGenDoc.Count)
        ' A table loaded through the external server has no local keynote file path.
        Assert.Equal("", SharedCode.getKNFilePath(doc.PathName))
        ' With the server down the load fails and the table keeps its keynotes.
        ServerDown()
        Using t As New Transaction(doc, "Reload")
            t.Start()
            ' Reload reports Failure when the server is unreachable.
            Assert.Equal(ExternalResourceLoadStatus.Failure, table.Reload(results))
            t.Commit()
        End Using
        Assert.Equal(3, SharedCode.get_KN_CurrentDoc().Count)
    End Sub
End Class
