Imports Autodesk.Revit.ApplicationServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Does the host's part for the tests, and answers modal dialogs from inside a test.
''' </summary>
Public Module Helpers
    Public ReadOnly AddInGuid As New Guid("0f1e2d3c-4b5a-4978-8695-a4b3c2d1e0f9")
    Friend ReadOnly Property Settings As MasterKeyver2_2017.My.MySettings
        Get
            Return MasterKeyver2_2017.My.MySettings.Default
        End Get
    End Property

    ''' <summary>A new host session with one open document, made the add-in's active one.</summary>
    Public Function OpenDoc(Optional keynoteFile As String = Nothing, Optional docPath As String = "/projects/Tower.rvt") As Document
        Dim app As New Application("2017", "tester")
        Dim doc As New Document(app, docPath)
        If keynoteFile IsNot Nothing Then
            Using t As New Transaction(doc, "Load keynotes")
                t.Start()
                KeynoteTable.GetKeynoteTable(doc).LoadFrom(ExternalResourceReference.CreateLocalResource(doc, ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable, ModelPathUtils.ConvertUserVisiblePathToModelPath(keynoteFile), PathType.Absolute), Nothing)
                t.Commit()
            End Using
        End If
        SharedVars.formapp = New UIApplication(app)
        SharedVars.formdoc = doc
        Return doc
    End Function

    ''' <summary>A keynote file (key, text, parent) in a fresh temp folder.</summary>
    Public Function KeynoteFile(ParamArray lines As String()) As String
        Dim p = Path.Combine(Path.GetTempPath(), "mk-tests", Guid.NewGuid.ToString, "keynotes.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(p))
        File.WriteAllLines(p, lines)
        Return p
    End Function

    ''' <summary>Registers the MasterKey pane once per session, as OnStartup does.</summary>
    Public Function Pane(uiApp As UIApplication) As DockablePane
        SharedVars.docPaneID = New DockablePaneId(New Guid(SharedVars.SharedGUID))
        Try
            Dim uiCtl As New UIControlledApplication(uiApp.Application, AddInGuid)
            uiCtl.RegisterDockablePane(SharedVars.docPaneID, "MasterKey", New NoPane)
        Catch ex As InvalidOperationException
        End Try
        Return uiApp.GetDockablePane(SharedVars.docPaneID)
    End Function

    Private Class NoPane
        Implements IDockablePaneProvider
        Public Sub SetupDockablePane(data As DockablePaneProviderData) Implements IDockablePaneProvider.SetupDockablePane
        End Sub
    End Class

    ''' <summary>
    ''' Runs act on the next form that shows (a dialog, or a message box), from a timer of this thread.
    ''' </summary>
    Public Function Answer(act As Action(Of Form)) As Timer
        Dim t As New Timer With {.Interval = 50}
        Dim ticks = 0
        AddHandler t.Tick, Sub()
                               ticks += 1
                               Dim f = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Visible)
                               If f IsNot Nothing OrElse ticks > 200 Then
                                   t.Stop()
                                   If f IsNot Nothing Then act(f)
                               End If
                           End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>Closes the next form that shows; the function stops watching and gives its caption.</summary>
    Public Function Dismiss() As Func(Of String)
        Dim caption As String = Nothing
        Dim t = Answer(Sub(f)
                           caption = f.Text
                           f.Close()
                       End Sub)
        Return Function()
                   t.Stop()
                   Return caption
               End Function
    End Function
End Module
