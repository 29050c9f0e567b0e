' Stand-in of the host's UI API (Autodesk.Revit.UI), see HostDB.vb. Posted commands are recorded on
' the application; external events run, and Idling is raised, when the host side calls DoIdle.
Imports Autodesk.Revit.DB

Namespace Autodesk.Revit.UI.Events
    Public Class IdlingEventArgs
        Inherits EventArgs
    End Class
    Public Class BeforeExecutedEventArgs
        Inherits EventArgs
        Public ReadOnly Property CommandId As RevitCommandId
        Public Sub New(id As RevitCommandId)
            CommandId = id
        End Sub
    End Class
    Public Class ViewActivatedEventArgs
        Inherits EventArgs
        Public ReadOnly Property CurrentActiveView As View
        Public ReadOnly Property PreviousActiveView As View
        Public Sub New(current As View, previous As View)
            CurrentActiveView = current
            PreviousActiveView = previous
        End Sub
    End Class
End Namespace

Namespace Autodesk.Revit.UI.Selection
    Public Enum ObjectType
        [Nothing] = 0
        Element = 1
    End Enum
    Public Interface ISelectionFilter
        Function AllowElement(elem As Element) As Boolean
        Function AllowReference(reference As Reference, position As XYZ) As Boolean
    End Interface
    Public Class Selection
        Private ids As New List(Of ElementId)
        Private ReadOnly doc As Document
        ''' <summary>Host side: what the user will pick next; Nothing means the user presses ESC.</summary>
        Public Property PresetPick As Element
        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub
        Public Function GetElementIds() As ICollection(Of ElementId)
            Return ids.ToList()
        End Function
        Public Sub SetElementIds(elementIds As ICollection(Of ElementId))
            ids = elementIds.ToList()
        End Sub
        ''' <summary>
        ''' Returns the preset element without any prompt and ignores objectType and statusPrompt.
        ''' An element that the filter refuses ends the pick with OperationCanceledException,
        ''' whereas in Revit a refused element simply cannot be picked and the user goes on picking.
        ''' </summary>
        Public Function PickObject(objectType As ObjectType, selectionFilter As ISelectionFilter, statusPrompt As String) As Reference
            Dim e = PresetPick
            PresetPick = Nothing
            If e Is Nothing OrElse Not selectionFilter.AllowElement(e) Then Throw New Exceptions.OperationCanceledException("The user aborted the pick operation.")
            Return New Reference(e)
        End Function
    End Class
End Namespace

Namespace Autodesk.Revit.UI
    Public Enum Result
        Failed = -1
        Succeeded = 0
        Cancelled = 1
    End Enum

    Public Enum PostableCommand
        Print
        ElementKeynote
        MaterialKeynote
        UserKeynote
        KeynotingSettings
    End Enum

    Public Class RevitCommandId
        Public ReadOnly Property Name As String
        Private Sub New(name As String)
            Me.Name = name
        End Sub
        Public Shared Function LookupPostableCommandId(cmd As PostableCommand) As RevitCommandId
            Return New RevitCommandId("ID_" & cmd.ToString().ToUpperInvariant())
        End Function
    End Class

    Public Interface IExternalApplication
        Function OnStartup(application As UIControlledApplication) As Result
        Function OnShutdown(application As UIControlledApplication) As Result
    End Interface

    Public Interface IExternalCommand
        Function Execute(commandData As ExternalCommandData, ByRef message As String, elements As ElementSet) As Result
    End Interface

    Public Class ExternalCommandData
        Public ReadOnly Property Application As UIApplication
        Public Sub New(app As UIApplication) ' host side
            Application = app
        End Sub
    End Class

    Public Interface IExternalEventHandler
        Sub Execute(app As UIApplication)
        Function GetName() As String
    End Interface

    Public Enum ExternalEventRequest
        Accepted
        Pending
    End Enum

    Public Class ExternalEvent
        Friend Shared ReadOnly Pending As New List(Of ExternalEvent)
        Friend ReadOnly Handler As IExternalEventHandler
        Private Sub New(handler As IExternalEventHandler)
            Me.Handler = handler
        End Sub
        Public Shared Function Create(handler As IExternalEventHandler) As ExternalEvent
            Return New ExternalEvent(handler)
        End Function
        Public Function Raise() As ExternalEventRequest
            If Pending.Contains(Me) Then Return ExternalEventRequest.Pending
            Pending.Add(Me)
            Return ExternalEventRequest.Accepted
        End Function
    End Class

    Public Class DockablePaneId
        Public ReadOnly Property Guid As Guid
        Public Sub New(g As Guid)
            Guid = g
        End Sub
    End Class

    Public Class DockablePaneProviderData
        Private element As Object
        Public Property FrameworkElement As System.Windows.FrameworkElement
            Get
                Return element
            End Get
            Set(value As System.Windows.FrameworkElement)
                element = value
            End Set
        End Property
    End Class

    Public Interface IDockablePaneProvider
        Sub SetupDockablePane(data As DockablePaneProviderData)
    End Interface

    Public Class DockablePane
        Friend Shared ReadOnly Registered As New Dictionary(Of Guid, DockablePane)
        Private shown As Boolean = True
        Public ReadOnly Property Id As DockablePaneId
        Friend Sub New(id As DockablePaneId)
            Me.Id = id
        End Sub
        Public Function IsShown() As Boolean
            Return shown
        End Function
        Public Sub Show()
            shown = True
        End Sub
        Public Sub Hide()
            shown = False
        End Sub
    End Class

    Public Interface IDropHandler
        Sub Execute(document As UIDocument, data As Object)
    End Interface

    Public Class UIDocument
        Public ReadOnly Property Document As Document
        Public ReadOnly Property Application As UIApplication
        Public ReadOnly Property Selection As Selection.Selection
        Friend Sub New(app As UIApplication, doc As Document)
            Application = app
            Document = doc
            Selection = New Selection.Selection(doc)
        End Sub
        ''' <summary>
        ''' Does nothing in this stub, whereas Revit redraws the active view.
        ''' </summary>
        Public Sub RefreshActiveView()
        End Sub
    End Class

    Public Class UIApplication
        Public ReadOnly Property Application As ApplicationServices.Application
        Public Sub New(app As ApplicationServices.Application)
            Application = app
        End Sub
        Public ReadOnly Property ActiveUIDocument As UIDocument
            Get
                Dim d = Application.ActiveDocument
                If d Is Nothing Then Return Nothing
                If d.UIDoc Is Nothing Then d.UIDoc = New UIDocument(Me, d)
                Return d.UIDoc
            End Get
        End Property
        Public Function GetDockablePane(id As DockablePaneId) As DockablePane
            If id Is Nothing OrElse Not DockablePane.Registered.ContainsKey(id.Guid) Then Throw New InvalidOperationException("The requested dockable pane has not been registered.")
            Return DockablePane.Registered(id.Guid)
        End Function
        ''' <summary>
        ''' Only records the id on the application and never runs the command, whereas Revit runs a
        ''' posted command once control returns from the API call.
        ''' </summary>
        Public Sub PostCommand(commandId As RevitCommandId)
            Application.PostedCommands.Add(commandId)
        End Sub
        Public Custom Event Idling As EventHandler(Of Events.IdlingEventArgs)
            AddHandler(value As EventHandler(Of Events.IdlingEventArgs))
                Application.IdlingHandlers.Add(value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of Events.IdlingEventArgs))
                Application.IdlingHandlers.Remove(value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As Events.IdlingEventArgs)
                For Each h In Application.IdlingHandlers.ToList()
                    h(sender, e)
                Next
            End RaiseEvent
        End Event
        ''' <summary>Host side: one idle moment: run the raised external events, then raise Idling.</summary>
        Public Sub DoIdle()
            Dim raised = ExternalEvent.Pending.ToList()
            ExternalEvent.Pending.Clear()
            For Each ev In raised
                ev.Handler.Execute(Me)
            Next
            RaiseEvent Idling(Me, New Events.IdlingEventArgs)
        End Sub
    End Class

    Public Class AddInCommandBinding
        Public ReadOnly Property RevitCommandId As RevitCommandId
        Friend Sub New(id As RevitCommandId)
            RevitCommandId = id
        End Sub
        ''' <summary>
        ''' Nothing in this stub raises BeforeExecuted, whereas Revit raises it before the bound
        ''' command runs.
        ''' </summary>
        Public Event BeforeExecuted As EventHandler(Of Events.BeforeExecutedEventArgs)
    End Class

    Public Class RibbonItemData
        Public ReadOnly Property Name As String
        Public Property Text As String
        Public Property ToolTip As String
        Friend Sub New(name As String, text As String)
            Me.Name = name
            Me.Text = text
        End Sub
    End Class

    Public Class PushButtonData
        Inherits RibbonItemData
        Public Property AssemblyName As String
        Public Property ClassName As String
        Public Sub New(name As String, text As String, assemblyName As String, className As String)
            MyBase.New(name, text)
            Me.AssemblyName = assemblyName
            Me.ClassName = className
        End Sub
    End Class

    Public Class RibbonItem
        Public ReadOnly Property Name As String
        Public Property ItemText As String
        Public Property ToolTip As String
        Friend Sub New(data As RibbonItemData)
            Name = data.Name
            ItemText = data.Text
            ToolTip = data.ToolTip
        End Sub
    End Class

    Public Class PushButton
        Inherits RibbonItem
        Public ReadOnly Property AssemblyName As String
        Public Property ClassName As String
        Private large, small As Object
        Friend Sub New(data As PushButtonData)
            MyBase.New(data)
            AssemblyName = data.AssemblyName
            ClassName = data.ClassName
        End Sub
        Public Property LargeImage As System.Windows.Media.ImageSource
            Get
                Return large
            End Get
            Set(value As System.Windows.Media.ImageSource)
                large = value
            End Set
        End Property
        Public Property Image As System.Windows.Media.ImageSource
            Get
                Return small
            End Get
            Set(value As System.Windows.Media.ImageSource)
                small = value
            End Set
        End Property
    End Class

    Public Class RibbonPanel
        Public ReadOnly Property Name As String
        Private ReadOnly items As New List(Of RibbonItem)
        Friend Sub New(name As String)
            Me.Name = name
        End Sub
        Public Function AddItem(itemData As RibbonItemData) As RibbonItem
            Dim item As RibbonItem = If(TypeOf itemData Is PushButtonData, New PushButton(itemData), New RibbonItem(itemData))
            items.Add(item)
            Return item
        End Function
        Public Function GetItems() As IList(Of RibbonItem)
            Return items.ToList()
        End Function
    End Class

    Public Class UIControlledApplication
        Public ReadOnly Property ControlledApplication As ApplicationServices.ControlledApplication
        Public ReadOnly Property ActiveAddInId As AddInId
        Private ReadOnly panels As New List(Of RibbonPanel)
        ''' <summary>Host side: the command bindings the add-in made, by command name.</summary>
        Public ReadOnly Bindings As New Dictionary(Of String, AddInCommandBinding)
        Public Sub New(app As ApplicationServices.Application, addInId As Guid) ' host side
            ControlledApplication = New ApplicationServices.ControlledApplication(app)
            ActiveAddInId = New AddInId(addInId)
        End Sub
        ''' <summary>
        ''' Nothing in this stub raises ViewActivated, whereas Revit raises it when a view becomes
        ''' active.
        ''' </summary>
        Public Event ViewActivated As EventHandler(Of Events.ViewActivatedEventArgs)
        Public Function CreateRibbonPanel(panelName As String) As RibbonPanel
            Dim p As New RibbonPanel(panelName)
            panels.Add(p)
            Return p
        End Function
        Public Function GetRibbonPanels() As List(Of RibbonPanel)
            Return panels.ToList()
        End Function
        Public Function CreateAddInCommandBinding(revitCommandId As RevitCommandId) As AddInCommandBinding
            If Bindings.ContainsKey(revitCommandId.Name) Then Throw New InvalidOperationException("The command is already bound.")
            Bindings(revitCommandId.Name) = New AddInCommandBinding(revitCommandId)
            Return Bindings(revitCommandId.Name)
        End Function
        Public Sub RegisterDockablePane(id As DockablePaneId, title As String, provider As IDockablePaneProvider)
            If DockablePane.Registered.ContainsKey(id.Guid) Then Throw New InvalidOperationException("A dockable pane with this id is already registered.")
            ' The provider fills fresh data that is then dropped, so what it sets, such as the
            ' FrameworkElement, is not kept on the registered pane as it is in Revit.
            provider.SetupDockablePane(New DockablePaneProviderData)
            DockablePane.Registered(id.Guid) = New DockablePane(id)
        End Sub
    End Class
End Namespace
