Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB.Events
Imports System.Collections.Generic
Imports System.Windows.Media.Imaging
Imports System.Reflection
Imports System.IO

''' <summary>
''' The attributes set manual regeneration and manual transaction mode, so any model change made
''' through this class has to run inside a transaction that the code opens itself.
''' </summary>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)> _
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)> _
Public Class ExtApp
    Implements Autodesk.Revit.UI.IExternalApplication
    ''' <summary>
    ''' Set from the Revit version name once the application has finished initializing. No other
    ''' code in this class reads it.
    ''' </summary>
    Private revitversionName As String
    ''' <summary>
    ''' Created together with the class instance. checkRego declares its own local frm, which
    ''' shadows this field there.
    ''' </summary>
    Private frm As New frm_Main

    ''' <summary>
    ''' Called once from OnStartup inside a Try with an empty Catch, so startup carries on even if
    ''' loading the project list fails.
    ''' </summary>
    Private Sub getMKProjectsXML()
        SharedCode.getProjectListFromNextGen(False)

    End Sub

    ''' <summary>
    ''' Runs after OnStartup returns, once Revit is fully initialized. The sender is the
    ''' database-level Application, so it is wrapped in a UIApplication. Later handlers, such as
    ''' DocumentOpened, use that UIApplication to reach the dockable pane.
    ''' </summary>
    Private Sub ControlledApplication_ApplicationInitialized(ByVal sender As Object, ByVal e As Autodesk.Revit.DB.Events.ApplicationInitializedEventArgs)
        Dim rvtApplication = TryCast(sender, Autodesk.Revit.ApplicationServices.Application)
        SharedVars.formapp = New UIApplication(rvtApplication)
        ' A failure while creating either schema shows two message boxes, first the message and
        ' then the stack trace, instead of passing the exception back into Revit.
        Try   'Wrap in Try to avoid redundant exception

            revitversionName = rvtApplication.VersionName

            SharedCode.createPDataSchema()
            SharedCode.createDataSchema()
            'help us, this API makes no sense!!!
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
            MsgBox(ex.StackTrace.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Binds an add-in handler to the built-in Print command. BeforeExecuted fires before Revit's
    ''' own print runs, so printReplacement gets its turn first. Creating the binding throws if the
    ''' command is already bound; the empty Catch then leaves printing without this hook.
    ''' </summary>
    Private Sub overRidePrint(ByVal uiApp As UIControlledApplication)
        Dim postCmdId As Autodesk.Revit.UI.RevitCommandId = Autodesk.Revit.UI.RevitCommandId.LookupPostableCommandId(PostableCommand.Print)

        Try
            Dim acb As Autodesk.Revit.UI.AddInCommandBinding = uiApp.CreateAddInCommandBinding(postCmdId)
            AddHandler acb.BeforeExecuted, AddressOf printReplacement
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Calls SharedCode.autoCloseDialog with two match strings and True. The handler never sets
    ''' arg.Cancel, so Revit's normal print still runs after it returns.
    ''' </summary>
    Private Sub printReplacement(ByVal sender As Object, ByVal arg As Autodesk.Revit.UI.Events.BeforeExecutedEventArgs)
        Dim reflist As New List(Of String)
        reflist.Add("Update|Resource")
        reflist.Add("Continue")
        SharedCode.autoCloseDialog(reflist, True)

    End Sub

    ''' <summary>
    ''' With no saved user name, the settings dialog opens modally and blocks startup until it is
    ''' closed. Otherwise the licence is checked through SharedCode.checkLic.
    ''' </summary>
    Private Sub checkRego()
        If My.Settings.sUserName = "" Then
            Dim frm As New frm_settings
            frm.ShowDialog()
        Else

            SharedCode.checkLic()
        End If

    End Sub

    ''' <summary>
    ''' The order matters. The connection check comes first and can end startup early. Logging
    ''' folders are prepared before checkRego. The updater and the dockable pane are registered here
    ''' because the pane has to be registered during startup. The event handlers and the timer are
    ''' attached last, and only if the external resource service exists.
    ''' </summary>
    Public Function OnStartup(ByVal uiApp As Autodesk.Revit.UI.UIControlledApplication) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalApplication.OnStartup
        ' A new GUID for each Revit session names the temp folder created below and removed in
        ' OnShutdown. This keeps two Revit sessions running at the same time from sharing a
        ' folder.
        SharedVars.RevitInstanceGUID = Guid.NewGuid.ToString
        SharedVars.revitVer = uiApp.ControlledApplication.VersionNumber
        SharedCode.Logger("Start loading MasterKey")
        'make sure we are connected to the internet!!!
        SharedCode.Logger("Start IsCOnnection Avaiable")
        ' Returning Succeeded rather than Failed lets Revit keep loading normally. It still skips
        ' every handler, the ribbon, the pane and the updater, so the add-in stays inert for that
        ' session.
        If SharedCode.IsConnectionAvailable() = False Then
            MessageBox.Show("You currently do not have an internet connection or the NextGen2 server is down." + vbCrLf + vbCrLf + "MasterKey will not be available until this is resolved and Revit restarted.", "MasterKey Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Result.Succeeded
        End If

        SharedCode.Logger("IsCOnnection Avaiable = True")

        ' Schema creation waits for ApplicationInitialized, which runs after this method has
        ' finished.
        AddHandler uiApp.ControlledApplication.ApplicationInitialized, AddressOf ControlledApplication_ApplicationInitialized

        overRidePrint(uiApp)

        ' The folder is Temp\masterKey\<session GUID>; for example, each session gets its own
        ' subfolder under masterKey.
        Dim mkTempDir As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\masterKey\" & SharedVars.RevitInstanceGUID
        If Not System.IO.Directory.Exists(mkTempDir) Then
            System.IO.Directory.CreateDirectory(mkTempDir)
        End If
        SharedCode.createVerInfo(uiApp.ControlledApplication)

        Try
            ' Deletes the previous session's debug log so that each session starts a fresh file.
            ' On a first run the mKEY folder does not exist yet, and the empty Catch absorbs the
            ' resulting exception.
            System.IO.File.Delete(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\mKEY\MKNdebug.txt")
        Catch ex As Exception

        End Try
        '############################################################
        'check for Registration
        '############################################################

        If System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\mKEY") = False Then
            ' The folder must exist before the StreamWriter below opens the log inside it.
            System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\mKEY")
        End If
        checkRego()
        ' Opens the log in append mode. Because the file was just deleted, it starts empty, and
        ' OnShutdown appends its closing banner to the same file.
        SharedVars.debugSW = New StreamWriter(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\mKEY\MKNdebug.txt", True)
        SharedVars.debugSW.WriteLine(My.Computer.Clock.LocalTime.TimeOfDay.ToString)
        SharedVars.debugSW.WriteLine("==============================================")
        SharedVars.debugSW.WriteLine()
        SharedVars.debugSW.WriteLine(System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString & " - MK2016")
        SharedVars.debugSW.WriteLine()
        SharedVars.debugSW.WriteLine(System.Reflection.Assembly.GetExecutingAssembly.Location.ToString)
        SharedVars.debugSW.WriteLine("==============================================")
        SharedVars.debugSW.WriteLine()

        ' The writer is closed straight away so the file is not held open for the whole session.
        ' OnShutdown reopens it.
        SharedVars.debugSW.Close()

        '#### Read Master Specificaiton to get the Master Project List

        Try
            SharedCode.Logger("Start GetXML Projects")
            getMKProjectsXML()
            SharedCode.Logger("Finished GetXML Projects")
        Catch ex As Exception

        End Try

        SharedCode.Logger("Setting Up Ribbon")
        setupRibbon(uiApp)
        SharedCode.Logger("Finished Setting Up Ribbon")

        '*******************************************
        'set up the updater
        '*******************************************
        SharedVars.sharedUIApp = uiApp
        SharedCode.Logger("Setting up Updaters")
        ' Runs before the KN updater is registered below, while sharedUIApp has already been set
        ' for it.
        setupUpdater.setUpUpdater()


        ' The IsUpdaterRegistered check prevents a second registration with the same id, which
        ' would throw. Triggers are added only on that first registration. Passing True to
        ' RegisterUpdater marks the updater as optional, and SetIsUpdaterOptional repeats that
        ' setting.
        Dim cParm As New KNParmUpdater
        SharedVars.updaterId = cParm.GetUpdaterId
        If Not UpdaterRegistry.IsUpdaterRegistered(SharedVars.updaterId) Then

            UpdaterRegistry.RegisterUpdater(cParm, True)

            UpdaterRegistry.SetIsUpdaterOptional(SharedVars.updaterId, True)

            SharedCode.setUpdaterTriggers()

        End If
        ' This WPF page is handed to RegisterDockablePane as the provider for the pane's content.
        Dim wInt As New frm_NewUIWPF

        ' SharedGUID must parse as a GUID. If it does not, the constructor throws and OnStartup
        ' stops with an exception.
        Dim g As Guid = New Guid(SharedVars.SharedGUID) ' This is the Guid we noted previously when we created the Dockable Pane
        SharedVars.docPaneID = New DockablePaneId(g)

        uiApp.RegisterDockablePane(SharedVars.docPaneID, "MasterKey", wInt)


        ' If this lookup returns nothing, startup leaves here: mkServer is never created, and none
        ' of the document handlers or the timer are attached.
        Dim extServiceMgr As ExternalService.ExternalService = ExternalService.ExternalServiceRegistry.GetService(ExternalService.ExternalServices.BuiltInExternalServices.ExternalResourceService)
        If extServiceMgr Is Nothing Then

            Return Autodesk.Revit.DB.ExternalDBApplicationResult.Failed    ' leave with failure.
        End If


        ' Created once per session. DocumentOpening removes it from the resource service and
        ' DocumentOpened adds it back, so it is present only between document loads.
        SharedVars.mkServer = New ExtKNServer()


        SharedCode.Logger("Finshed setting up Updaters")

        SharedCode.Logger("Setting up Handlers")
        AddHandler uiApp.ControlledApplication.DocumentOpening, AddressOf Application_DocumentOpening
        AddHandler uiApp.ControlledApplication.DocumentOpened, AddressOf Application_DocumentOpened
        AddHandler uiApp.ControlledApplication.DocumentCreated, AddressOf Application_DocumentCreated
        AddHandler uiApp.ControlledApplication.DocumentSaved, AddressOf Application_DocumentSaved
        AddHandler uiApp.ControlledApplication.DocumentPrinted, AddressOf Application_DocumentPrinting
        AddHandler uiApp.ViewActivated, AddressOf ViewActivated
        AddHandler uiApp.ControlledApplication.DocumentSynchronizedWithCentral, AddressOf Application_DocumentSyncedWithCentral
        SharedCode.Logger("Finshed Setting up Handlers")


        ' A System.Timers timer raises Elapsed on a thread-pool thread, where the Revit API cannot
        ' be called. That is why its handler only raises an ExternalEvent. The timer is not
        ' started here; ViewActivated starts it.
        Dim strt As New Timers.Timer

        'Add a timer to delay the popULate task
        strt.Interval = 100
        ' The 100 ms interval gives ViewActivated time to set sharedRefresh before the first
        ' Elapsed reads it.
        AddHandler strt.Elapsed, AddressOf SharedTimer_Elapsed
        SharedVars.SharedTimer = strt

        SharedCode.Logger("Finshed loading Masterkey")
        Return Result.Succeeded

    End Function

    ''' <summary>
    ''' Stopping first turns the timer into a one-shot for each Start. Clearing sharedRefresh before
    ''' raising means that repeated view switches within one interval trigger only one refresh. The
    ''' handler's bttonClick value selects the work, and Raise queues it for Revit's main thread.
    ''' </summary>
    Private Sub SharedTimer_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs)
        SharedVars.SharedTimer.Stop()
        If SharedVars.sharedRefresh Then
            SharedVars.sharedRefresh = False
            SharedVars.handler.bttonClick = "getcurrentDocKN"
            SharedVars.ExEvent.Raise()
        End If
    End Sub

    ''' <summary>
    ''' Sets the flag after every sync. This handler never clears it.
    ''' </summary>
    Public Function Application_DocumentSyncedWithCentral(ByVal sender As Object, ByVal args As DocumentSynchronizedWithCentralEventArgs)
        SharedVars.syncedWithCentral = True
    End Function
    ''' <summary>
    ''' After any document is printed, the suppress process is killed. The process is armed in
    ''' printReplacement.
    ''' </summary>
    Public Function Application_DocumentPrinting(ByVal sender As Object, ByVal args As Events.DocumentPrintedEventArgs)
        SharedCode.killSuppressProcess()

    End Function
    ''' <summary>
    ''' formdoc always follows the active view. A refresh is requested only when the document path
    ''' changes. For example, switching between two views of the same file does nothing, while
    ''' switching to a view in another file starts the timer. If any property here throws, the empty
    ''' Catch skips the refresh.
    ''' </summary>
    Public Function ViewActivated(ByVal sender As Object, ByVal args As Autodesk.Revit.UI.Events.ViewActivatedEventArgs)
        Try
            SharedVars.formdoc = args.CurrentActiveView.Document
            If args.CurrentActiveView.Document.PathName <> args.PreviousActiveView.Document.PathName Then
                SharedVars.SharedTimer.Start()
                SharedVars.sharedRefresh = True
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Kills the suppress process, removes this session's temp folder including its contents, and
    ''' appends a closing banner to the debug log. Any exception along the way returns Failed.
    ''' </summary>
    Public Function OnShutdown(ByVal uiApp As Autodesk.Revit.UI.UIControlledApplication) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalApplication.OnShutdown
        Try
            SharedCode.killSuppressProcess()
            ' Builds the same per-session path that OnStartup created, from the session GUID.
            Dim mkTempDir As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\masterKey\" & SharedVars.RevitInstanceGUID.Replace(" ", "*")
            ' Delete a directory.
            Directory.Delete(mkTempDir, True)

            SharedVars.debugSW = New StreamWriter(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\mKEY\MKNdebug.txt", True)
            SharedVars.debugSW.WriteLine(My.Computer.Clock.LocalTime.TimeOfDay.ToString)
            SharedVars.debugSW.WriteLine("==============================================")
            SharedVars.debugSW.WriteLine()
            SharedVars.debugSW.WriteLine("Revit Session Closed")
            SharedVars.debugSW.WriteLine("==============================================")

            SharedVars.debugSW.Close()
            Return Result.Succeeded
        Catch ex As Exception
            Return Result.Failed
        End Try

    End Function

    ''' <summary>
    ''' Before a document loads, the custom resource server is taken out of the service and dialogs
    ''' matching the two strings are set to close automatically. isDocOpening is also set. Errors
    ''' from the server removal are swallowed, so the dialog setup still runs.
    ''' </summary>
    Public Function Application_DocumentOpening(ByVal sender As Object, ByVal args As Events.DocumentOpeningEventArgs)
        Try
            Dim extServiceMgr As ExternalService.ExternalService = ExternalService.ExternalServiceRegistry.GetService(ExternalService.ExternalServices.BuiltInExternalServices.ExternalResourceService)
            If extServiceMgr Is Nothing Then
                Return Autodesk.Revit.DB.ExternalDBApplicationResult.Failed    ' leave with failure.
            End If
            extServiceMgr.RemoveServer(SharedVars.mkServer.GetServerId())
        Catch ex As Exception

        End Try
        Dim RefList As New List(Of String)
        RefList.Add("Missing")
        RefList.Add("frmClose")

        SharedCode.autoCloseDialog(RefList, True)
        SharedVars.isDocOpening = True


    End Function

    ''' <summary>
    ''' Puts the resource server back after loading, reversing DocumentOpening. The pane is hidden
    ''' when either credential is empty. Both paths return Succeeded, so a failure while hiding the
    ''' pane is not reported.
    ''' </summary>
    Public Function Application_DocumentOpened(ByVal sender As Object, ByVal args As Events.DocumentOpenedEventArgs)
        Try
            Try
                Dim extServiceMgr As ExternalService.ExternalService = ExternalService.ExternalServiceRegistry.GetService(ExternalService.ExternalServices.BuiltInExternalServices.ExternalResourceService)
                If extServiceMgr Is Nothing Then
                    Return Autodesk.Revit.DB.ExternalDBApplicationResult.Failed    ' leave with failure.
                End If
                extServiceMgr.AddServer(SharedVars.mkServer)
            Catch ex As Exception

            End Try
            If My.Settings.sUserName = "" Or My.Settings.sPassword = "" Then
                'Hide the Panel.

                Dim dockpanel As DockablePane
                dockpanel = SharedVars.formapp.GetDockablePane(SharedVars.docPaneID)
                dockpanel.Hide()

            End If

            Return Result.Succeeded
        Catch ex As Exception
            Return Result.Succeeded
        End Try

    End Function
    ''' <summary>
    ''' Clears the needs-save flag after any document save.
    ''' </summary>
    Public Function Application_DocumentSaved(ByVal sender As Object, ByVal args As Events.DocumentSavedEventArgs)
        SharedVars.docNeedsSaved = False
    End Function
    ''' <summary>
    ''' Refreshes formapp from the sender, then hides the dockable pane when either credential is
    ''' empty. Any exception returns Failed.
    ''' </summary>
    Public Function Application_DocumentCreated(ByVal sender As Object, ByVal args As Events.DocumentCreatedEventArgs)
        Try

            Dim rvtApplication = TryCast(sender, Autodesk.Revit.ApplicationServices.Application)
            SharedVars.formapp = New UIApplication(rvtApplication)
            If My.Settings.sUserName = "" Or My.Settings.sPassword = "" Then

                Dim dockpanel As DockablePane
                dockpanel = SharedVars.formapp.GetDockablePane(SharedVars.docPaneID)
                dockpanel.Hide()
            End If


            Return Result.Succeeded
        Catch ex As Exception
            Return Result.Failed
        End Try

    End Function
    ''' <summary>
    ''' Both buttons load their command classes from the fixed DLL path. The path and class names
    ''' must match the installed assembly, or the commands fail when clicked. Images come from
    ''' embedded resources.
    ''' </summary>
    Private Sub setupRibbon(ByVal uiApp As UIControlledApplication)
        Dim dllInfolder As String = "C:\Program Files\Dortedex\Masterkey\MasterKeyver2_2017.dll"


        'test for reg
        If My.Settings.sUserName = "" Or My.Settings.sPassword = "" Then
            SharedVars.Registered = True
        Else

            SharedCode.checkLic()


        End If

        Dim ribbonPanel As RibbonPanel = uiApp.CreateRibbonPanel("MasterKey")
        ' Show Command
        Dim showData As PushButtonData = New PushButtonData("MasterKey", _
         "MasterKey", dllInfolder, _
         "MasterKeyver2_2017.ExtCmd_Show")
        Dim ShowButton As PushButton = ribbonPanel.AddItem(showData)
        ShowButton.LargeImage = BmpImageSource("MasterKeyver2_2017.MasterKey-IconL.png")
        ShowButton.Image = BmpImageSource("MasterKeyver2_2017.MasterKey-IconS.png")
        ShowButton.ToolTip = "Show/Hide MasterKey"

        Dim setButtonData As PushButtonData = New PushButtonData("Settings", _
            "Settings", dllInfolder, _
            "MasterKeyver2_2017.settings")

        Dim setButton As PushButton = ribbonPanel.AddItem(setButtonData)
        setButton.LargeImage = BmpImageSource("MasterKeyver2_2017.settings.png")
        setButton.ToolTip = "Settings Dialoge"
    End Sub

    ''' <summary>
    ''' Resource names take the form assembly namespace plus file name. A wrong name gives a null
    ''' stream, and the decoder then throws. Only the first frame of the PNG is used.
    ''' </summary>
    Private Function BmpImageSource(ByVal embeddedPath As String) As System.Windows.Media.ImageSource
        Dim stream As Stream = Me.GetType().Assembly.GetManifestResourceStream(embeddedPath)
        Dim decoder As New PngBitmapDecoder(stream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.Default)
        Return decoder.Frames(0)
    End Function
End Class
