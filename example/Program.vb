Imports Autodesk.Revit
Imports Autodesk.Revit.DB.Events
Imports WinForms = System.Windows.Forms

''' <summary>
''' Does the host's part with the stand-in API: reads the add-in's manifest, loads and starts it,
''' opens a sample document, runs the ribbon commands and shuts the add-in down.
''' </summary>
Module Program
    Sub Main()
        Dim here = AppDomain.CurrentDomain.BaseDirectory
        Dim server = NextGen.Program.Start(8087)
        Call New Threading.Thread(Sub() NextGen.Program.Serve(server)) With {.IsBackground = True}.Start()
        ' Every dialog the add-in opens is closed, and told.
        Dim closer As New WinForms.Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    ' The forms are copied to a list first, because closing a form
                                    ' changes OpenForms during the loop.
                                    For Each f As WinForms.Form In WinForms.Application.OpenForms.Cast(Of WinForms.Form).ToList()
                                        Console.WriteLine("  dialog closed: " & f.Text)
                                        f.Close()
                                    Next
                                End Sub
        closer.Start()

        Dim addIn = XDocument.Load(Path.Combine(here, "MasterKeyver2_2017.addin")).Root.Element("AddIn")
        ' Only the file name of the manifest's assembly path is kept, with backslashes turned into
        ' slashes first. The assembly is then loaded from this program's own folder.
        Dim asm = Assembly.LoadFrom(Path.Combine(here, Path.GetFileName(addIn.Element("Assembly").Value.Replace("\", "/"))))
        ' The add-in's settings object is reached by reflection, so its server URL can be set
        ' before OnStartup reads it.
        Dim settings = CType(asm.GetType("MasterKeyver2_2017.My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        settings("sServerURL") = "http://localhost:8087/"
        Dim ext = CType(Activator.CreateInstance(asm.GetType(addIn.Element("FullClassName").Value)), IExternalApplication)
        Console.WriteLine("Loaded " & ext.GetType.FullName & " from " & asm.Location)

        Dim app As New ApplicationServices.Application("2017", Environment.UserName)
        Dim uiCtl As New UIControlledApplication(app, New Guid(addIn.Element("AddInId").Value))
        Console.WriteLine("OnStartup ...")
        ' If OnStartup throws, the innermost message is printed and the server is stopped before
        ' returning.
        Try
            Console.WriteLine("OnStartup: " & ext.OnStartup(uiCtl).ToString)
        Catch ex As Exception
            Console.WriteLine("Stopped at OnStartup: " & ex.GetBaseException.Message)
            server.Stop()
            Return
        End Try
        ' Only PushButtons are collected from the ribbon panels. Other item types are skipped.
        Dim buttons = uiCtl.GetRibbonPanels().SelectMany(Function(p) p.GetItems()).OfType(Of PushButton)().ToList()
        For Each b In buttons
            Console.WriteLine("  ribbon item: " & b.Name & " -> " & b.ClassName)
        Next
        Dim uiApp As New UIApplication(app)
        ' The pane is looked up by the add-in's own SharedGUID, so this finds the pane the add-in
        ' registered.
        Dim paneId As New DockablePaneId(New Guid(CStr(asm.GetType("MasterKeyver2_2017.SharedVars").GetField("SharedGUID").GetValue(Nothing))))
        Console.WriteLine("  pane registered, shown: " & uiApp.GetDockablePane(paneId).IsShown())

        ' Events are raised in host order: ApplicationInitialized, DocumentOpening,
        ' DocumentOpened, then ViewActivated.
        uiCtl.ControlledApplication.RaiseHostEvent("ApplicationInitialized", app, New ApplicationInitializedEventArgs)
        Console.WriteLine("ApplicationInitialized")
        Dim samplePath = Path.Combine(here, "Sample.rvt")
        uiCtl.ControlledApplication.RaiseHostEvent("DocumentOpening", app, New DocumentOpeningEventArgs(samplePath))
        ' This view, in a document with an empty path, serves as the view being left when
        ' ViewActivated fires.
        Dim startView As New View(New Document(app, ""))
        Dim doc As New Document(app, samplePath)
        Using t As New Transaction(doc, "Keynotes")
            t.Start()
            ' Loading the keynote table from Sample.txt needs the open transaction.
            KeynoteTable.GetKeynoteTable(doc).LoadFrom(ExternalResourceReference.CreateLocalResource(doc, ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable, ModelPathUtils.ConvertUserVisiblePathToModelPath(Path.Combine(here, "Sample.txt")), PathType.Absolute), Nothing)
            t.Commit()
        End Using
        uiCtl.ControlledApplication.RaiseHostEvent("DocumentOpened", app, New DocumentOpenedEventArgs(doc))
        Console.WriteLine("DocumentOpened: pane shown: " & uiApp.GetDockablePane(paneId).IsShown())
        uiCtl.RaiseHostEvent("ViewActivated", uiApp, New UI.Events.ViewActivatedEventArgs(New View(doc), startView))
        ' The pause and one idle pass let the add-in's idle work fill kn_CurrentDoc before it is
        ' counted.
        Threading.Thread.Sleep(500)
        uiApp.DoIdle()
        Console.WriteLine("ViewActivated: populated " & CType(asm.GetType("MasterKeyver2_2017.SharedVars").GetField("kn_CurrentDoc").GetValue(Nothing), ICollection).Count & " keynotes")

        For Each b In buttons
            ' Each button's class is created and run with an empty message and element set. Its
            ' result and the pane's visibility are printed.
            Dim cmd = CType(Activator.CreateInstance(asm.GetType(b.ClassName)), IExternalCommand)
            Console.WriteLine("Command " & b.ClassName & ": " & cmd.Execute(New ExternalCommandData(uiApp), "", New ElementSet).ToString &
                              ", pane shown: " & uiApp.GetDockablePane(paneId).IsShown())
        Next
        For Each c In app.PostedCommands
            Console.WriteLine("  command posted: " & c.Name)
        Next
        ' The server is stopped after shutdown here, just as on the early return at OnStartup.
        Console.WriteLine("OnShutdown: " & ext.OnShutdown(uiCtl).ToString)
        server.Stop()
    End Sub
End Module
