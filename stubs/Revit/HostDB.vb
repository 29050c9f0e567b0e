' Stand-in of the host's database API (Autodesk.Revit.DB and friends), not the host itself: it keeps
' documents, elements, parameters, keynote tables and extensible-storage entities in memory, with the
' host's names and signatures for the members the add-in calls. Members marked "host side" are what
' the host does (open documents, raise events); the tests and the example call them.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Autodesk.Revit.Exceptions
    Public Class OperationCanceledException
        Inherits ApplicationException
        Public Sub New(msg As String)
            MyBase.New(msg)
        End Sub
    End Class
    Public Class ModificationOutsideTransactionException
        Inherits InvalidOperationException
        Public Sub New()
            MyBase.New("Attempt to modify the model outside of transaction.")
        End Sub
    End Class
End Namespace

Namespace Autodesk.Revit.Attributes
    Public Enum RegenerationOption
        Manual
    End Enum
    Public Enum TransactionMode
        Manual
        [ReadOnly]
    End Enum
    Public Enum JournalingMode
        UsingCommandData
        NoCommandData
    End Enum
    Public Class RegenerationAttribute
        Inherits Attribute
        Public Sub New(o As RegenerationOption)
        End Sub
    End Class
    Public Class TransactionAttribute
        Inherits Attribute
        Public Sub New(m As TransactionMode)
        End Sub
    End Class
    Public Class JournalingAttribute
        Inherits Attribute
        Public Sub New(m As JournalingMode)
        End Sub
    End Class
End Namespace

Namespace Autodesk.Revit
    ''' <summary>Host side: raises an event of a stand-in object from outside it.</summary>
    Public Module HostEvents
        <Extension>
        Public Sub RaiseHostEvent(source As Object, name As String, sender As Object, args As EventArgs)
            Dim d = CType(source.GetType().GetField(name & "Event", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(source), [Delegate])
            If d IsNot Nothing Then d.DynamicInvoke(sender, args)
        End Sub
    End Module
End Namespace

Namespace Autodesk.Revit.ApplicationServices
    Public Class Application
        Public ReadOnly Property VersionName As String
        Public ReadOnly Property VersionNumber As String
        Public ReadOnly Property VersionBuild As String
        Public Property Username As String
        Public ReadOnly Property Documents As New DB.DocumentSet
        ' host side
        Public Property ActiveDocument As DB.Document
        Public ReadOnly PostedCommands As New List(Of UI.RevitCommandId)
        Friend ReadOnly IdlingHandlers As New List(Of EventHandler(Of UI.Events.IdlingEventArgs))
        Public Sub New(versionNumber As String, userName As String)
            Me.VersionNumber = versionNumber
            VersionName = "Autodesk Revit " & versionNumber
            VersionBuild = versionNumber & "0101_0000(x64)"
            Me.Username = userName
        End Sub
    End Class

    Public Class ControlledApplication
        Private ReadOnly app As Application
        Public Sub New(app As Application) ' host side
            Me.app = app
        End Sub
        Public ReadOnly Property VersionName As String
            Get
                Return app.VersionName
            End Get
        End Property
        Public ReadOnly Property VersionNumber As String
            Get
                Return app.VersionNumber
            End Get
        End Property
        Public ReadOnly Property VersionBuild As String
            Get
                Return app.VersionBuild
            End Get
        End Property
        Public Event ApplicationInitialized As EventHandler(Of DB.Events.ApplicationInitializedEventArgs)
        Public Event DocumentOpening As EventHandler(Of DB.Events.DocumentOpeningEventArgs)
        Public Event DocumentOpened As EventHandler(Of DB.Events.DocumentOpenedEventArgs)
        Public Event DocumentCreated As EventHandler(Of DB.Events.DocumentCreatedEventArgs)
        Public Event DocumentSaved As EventHandler(Of DB.Events.DocumentSavedEventArgs)
        Public Event DocumentPrinted As EventHandler(Of DB.Events.DocumentPrintedEventArgs)
        Public Event DocumentSynchronizedWithCentral As EventHandler(Of DB.Events.DocumentSynchronizedWithCentralEventArgs)
    End Class
End Namespace

Namespace Autodesk.Revit.DB.Events
    Public Class RevitAPIEventArgs
        Inherits EventArgs
        Public ReadOnly Property Document As Document
        Public Sub New(Optional doc As Document = Nothing)
            Document = doc
        End Sub
    End Class
    Public Class ApplicationInitializedEventArgs
        Inherits RevitAPIEventArgs
    End Class
    Public Class DocumentOpeningEventArgs
        Inherits RevitAPIEventArgs
        Public ReadOnly Property PathName As String
        Public Sub New(pathName As String)
            Me.PathName = pathName
        End Sub
    End Class
    Public Class DocumentOpenedEventArgs
        Inherits RevitAPIEventArgs
        Public Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class
    Public Class DocumentCreatedEventArgs
        Inherits RevitAPIEventArgs
        Public Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class
    Public Class DocumentSavedEventArgs
        Inherits RevitAPIEventArgs
        Public Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class
    Public Class DocumentPrintedEventArgs
        Inherits RevitAPIEventArgs
        Public Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class
    Public Class DocumentSynchronizedWithCentralEventArgs
        Inherits RevitAPIEventArgs
        Public Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class
End Namespace

Namespace Autodesk.Revit.DB
    Public Enum ExternalDBApplicationResult
        Succeeded
        Failed
        Cancelled
    End Enum

    Public Enum BuiltInParameter
        KEYNOTE_PARAM = -1010106
        KEY_VALUE = -1010105
        TAG_KEY_VALUE = -1010104
        KEYNOTE_SYMBOL = -1010103
    End Enum

    Public Enum BuiltInCategory
        OST_KeynoteTags = -2000150
        OST_Walls = -2000011
    End Enum

    Public Class ElementId
        Public ReadOnly Property IntegerValue As Integer
        Public Sub New(id As Integer)
            IntegerValue = id
        End Sub
        Public Sub New(p As BuiltInParameter)
            IntegerValue = p
        End Sub
        Public Sub New(c As BuiltInCategory)
            IntegerValue = c
        End Sub
        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is ElementId AndAlso CType(obj, ElementId).IntegerValue = IntegerValue
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return IntegerValue
        End Function
    End Class

    Public Class Reference
        Public ReadOnly Property ElementId As ElementId
        Public Sub New(e As Element)
            ElementId = e.Id
        End Sub
    End Class

    Public Class XYZ
    End Class

    Public Class Category
        Public ReadOnly Property Id As ElementId
        Public Sub New(c As BuiltInCategory) ' host side
            Id = New ElementId(c)
        End Sub
    End Class

    Public Class ElementSet
    End Class

    Public Class DocumentSet
        Inherits List(Of Document)
    End Class

    Public Class Parameter
        Private ReadOnly owner As Element
        Friend ReadOnly Key As Object
        Private value As String
        Friend Sub New(owner As Element, key As Object, value As String)
            Me.owner = owner
            Me.Key = key
            Me.value = value
        End Sub
        Public Function AsString() As String
            Return value
        End Function
        ''' <summary>
        ''' Always returns True and stores any string. The host's Set throws for a read-only
        ''' parameter and returns False when the parameter does not hold text. Only a change to a
        ''' parameter keyed by a BuiltInParameter is recorded for updaters, so a parameter keyed by
        ''' a Guid never triggers one here.
        ''' </summary>
        Public Function [Set](v As String) As Boolean
            Dim t = owner.Document.CheckTransaction()
            Dim old = value
            t.Undo.Add(Sub() value = old)
            If TypeOf Key Is BuiltInParameter Then t.Changed.Add(Tuple.Create(owner, CInt(Key)))
            value = v
            Return True
        End Function
    End Class

    Public Class Element
        Public ReadOnly Property Id As ElementId
        Public ReadOnly Property Document As Document
        Public Property Name As String = ""
        Public Property Category As Category ' host side settable
        Public Property WorksharingOwner As String = "" ' host side
        Private ReadOnly params As New Dictionary(Of Object, Parameter)
        Private ReadOnly entities As New Dictionary(Of Guid, ExtensibleStorage.Entity)

        Public Sub New(doc As Document) ' host side: adds the element to the document
            Document = doc
            Id = New ElementId(doc.Elements.Count + 1)
            doc.Elements.Add(Id.IntegerValue, Me)
        End Sub

        ''' <summary>Host side: gives the element a parameter.</summary>
        Public Function AddParameter(key As Object, Optional value As String = "") As Parameter
            params(key) = New Parameter(Me, key, value)
            Return params(key)
        End Function

        Public ReadOnly Property Parameter(p As BuiltInParameter) As Parameter
            Get
                Return If(params.ContainsKey(p), params(p), Nothing)
            End Get
        End Property
        Public ReadOnly Property Parameter(g As Guid) As Parameter
            Get
                Return If(params.ContainsKey(g), params(g), Nothing)
            End Get
        End Property

        Public Function GetEntity(schema As ExtensibleStorage.Schema) As ExtensibleStorage.Entity
            Return If(entities.ContainsKey(schema.GUID), entities(schema.GUID), New ExtensibleStorage.Entity())
        End Function
        Public Sub SetEntity(entity As ExtensibleStorage.Entity)
            Dim t = Document.CheckTransaction()
            Dim g = entity.Schema.GUID
            Dim had = entities.ContainsKey(g)
            Dim old = If(had, entities(g), Nothing)
            t.Undo.Add(Sub()
                           If had Then entities(g) = old Else entities.Remove(g)
                       End Sub)
            entities(g) = entity
        End Sub
        Friend Function HasEntity(g As Guid) As Boolean
            Return entities.ContainsKey(g)
        End Function

        Public Overridable Function IsExternalFileReference() As Boolean
            Return False
        End Function
        Public Overridable Function GetExternalFileReference() As ExternalFileReference
            Throw New InvalidOperationException("This Element does not represent an external file.")
        End Function

        Public Shared Function GetChangeTypeParameter(parameterId As ElementId) As ChangeType
            Return New ChangeType(parameterId.IntegerValue)
        End Function
    End Class

    ''' <summary>Lets VB callers write element.get_Parameter(guid), as the host's assembly allows.</summary>
    Public Module ElementParameterAccess
        <Extension>
        Public Function get_Parameter(e As Element, g As Guid) As Parameter
            Return e.Parameter(g)
        End Function
    End Module

    Public Class ProjectInfo
        Inherits Element
        Public Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class

    Public Class Family
        Inherits Element
        Public Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class

    Public Class View
        Inherits Element
        Public Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class

    Public Class Document
        Friend ReadOnly Elements As New Dictionary(Of Integer, Element)
        Friend OpenTransaction As Transaction
        Friend UIDoc As Object
        Public ReadOnly Property Application As ApplicationServices.Application
        Public ReadOnly Property PathName As String
        Public Property IsWorkshared As Boolean ' host side settable
        Public ReadOnly Property ProjectInformation As ProjectInfo
        Friend ReadOnly Property KeynoteTable As KeynoteTable

        ''' <summary>Host side: opens (or creates) a document in the application and makes it active.</summary>
        Public Sub New(app As ApplicationServices.Application, pathName As String)
            Application = app
            Me.PathName = pathName
            ProjectInformation = New ProjectInfo(Me)
            KeynoteTable = New KeynoteTable(Me)
            app.Documents.Add(Me)
            app.ActiveDocument = Me
        End Sub

        Public Function GetElement(id As ElementId) As Element
            Return If(id IsNot Nothing AndAlso Elements.ContainsKey(id.IntegerValue), Elements(id.IntegerValue), Nothing)
        End Function
        Public Function GetElement(ref As Reference) As Element
            Return GetElement(ref.ElementId)
        End Function

        ''' <summary>
        ''' Only checks that the file exists, then adds an empty Family named after the file. It
        ''' does this even when a family of that name is already present. The host reads the family
        ''' file and returns False for a family already in the document.
        ''' </summary>
        Public Function LoadFamily(filename As String) As Boolean
            CheckTransaction()
            If Not File.Exists(filename) Then Return False
            Dim f As New Family(Me)
            f.Name = Path.GetFileNameWithoutExtension(filename)
            Return True
        End Function

        Friend Function CheckTransaction() As Transaction
            If OpenTransaction Is Nothing Then Throw New Exceptions.ModificationOutsideTransactionException()
            Return OpenTransaction
        End Function
    End Class

    Public Enum TransactionStatus
        Uninitialized
        Started
        RolledBack
        Committed
    End Enum

    Public Class Transaction
        Implements IDisposable
        Private ReadOnly doc As Document
        Friend ReadOnly Undo As New List(Of Action)
        Friend ReadOnly Changed As New List(Of Tuple(Of Element, Integer))
        Private status As TransactionStatus = TransactionStatus.Uninitialized
        Public Sub New(doc As Document, name As String)
            Me.doc = doc
        End Sub
        Public Function Start() As TransactionStatus
            If doc.OpenTransaction IsNot Nothing Then Throw New InvalidOperationException("A transaction is already open in the document.")
            Undo.Clear()
            Changed.Clear()
            doc.OpenTransaction = Me
            status = TransactionStatus.Started
            Return status
        End Function
        Public Function Commit() As TransactionStatus
            If status <> TransactionStatus.Started Then Throw New InvalidOperationException("The transaction has not been started.")
            ' Updaters run inside the still-open transaction, in the dictionary's order with
            ' ChangePriority ignored. They see only the parameter changes that Parameter.Set
            ' recorded. The host orders updaters by priority and also triggers them on other kinds
            ' of change, such as added or deleted elements.
            UpdaterRegistry.RunUpdaters(doc, Changed)
            doc.OpenTransaction = Nothing
            status = TransactionStatus.Committed
            Return status
        End Function
        Public Function RollBack() As TransactionStatus
            If status <> TransactionStatus.Started Then Throw New InvalidOperationException("The transaction has not been started.")
            For i = Undo.Count - 1 To 0 Step -1
                Undo(i)()
            Next
            doc.OpenTransaction = Nothing
            status = TransactionStatus.RolledBack
            Return status
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
            If status = TransactionStatus.Started Then RollBack()
        End Sub
    End Class

    Public MustInherit Class ElementFilter
        Friend MustOverride Function Passes(e As Element) As Boolean
    End Class

    Public Class ElementIsElementTypeFilter
        Inherits ElementFilter
        Private ReadOnly inverted As Boolean
        Public Sub New(inverted As Boolean)
            Me.inverted = inverted
        End Sub
        Friend Overrides Function Passes(e As Element) As Boolean
            Return inverted ' the stand-in holds no element types
        End Function
    End Class

    Public Class FilteredElementCollector
        Implements IEnumerable(Of Element)
        Private items As IEnumerable(Of Element)
        Public Sub New(doc As Document)
            items = doc.Elements.Values.ToList()
        End Sub
        Public Function WherePasses(filter As ElementFilter) As FilteredElementCollector
            items = items.Where(Function(e) filter.Passes(e)).ToList()
            Return Me
        End Function
        ''' <summary>
        ''' Enumerates every element of the document even when no filter has been applied. The
        ''' host's collector throws InvalidOperationException in that case.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of Element) Implements IEnumerable(Of Element).GetEnumerator
            Return items.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class WorksharingTooltipInfo
        Public ReadOnly Property Owner As String
        Friend Sub New(owner As String)
            Me.Owner = owner
        End Sub
    End Class

    Public Class WorksharingUtils
        ''' <summary>
        ''' Fills in only Owner, taken from the element's host-set WorksharingOwner. The host's info
        ''' also carries Creator and LastChangedBy. An id with no element here throws
        ''' NullReferenceException.
        ''' </summary>
        Public Shared Function GetWorksharingTooltipInfo(doc As Document, id As ElementId) As WorksharingTooltipInfo
            Return New WorksharingTooltipInfo(doc.GetElement(id).WorksharingOwner)
        End Function
    End Class

    ' ---- updaters ----
    Public Class AddInId
        Public Sub New(g As Guid)
        End Sub
    End Class

    Public Class UpdaterId
        Public ReadOnly Property UpdaterGuid As Guid
        Public Sub New(addInId As AddInId, updaterGuid As Guid)
            Me.UpdaterGuid = updaterGuid
        End Sub
    End Class

    Public Enum ChangePriority
        Annotations
        FreeStandingComponents
    End Enum

    Public Class ChangeType
        Friend ReadOnly ParameterId As Integer
        Friend Sub New(parameterId As Integer)
            Me.ParameterId = parameterId
        End Sub
    End Class

    Public Class UpdaterData
        Private ReadOnly doc As Document
        Private ReadOnly modified As ICollection(Of ElementId)
        Friend Sub New(doc As Document, modified As ICollection(Of ElementId))
            Me.doc = doc
            Me.modified = modified
        End Sub
        Public Function GetDocument() As Document
            Return doc
        End Function
        Public Function GetModifiedElementIds() As ICollection(Of ElementId)
            Return modified
        End Function
    End Class

    Public Interface IUpdater
        Sub Execute(data As UpdaterData)
        Function GetAdditionalInformation() As String
        Function GetChangePriority() As ChangePriority
        Function GetUpdaterId() As UpdaterId
        Function GetUpdaterName() As String
    End Interface

    Public Class UpdaterRegistry
        Private Shared ReadOnly updaters As New Dictionary(Of Guid, IUpdater)
        Private Shared ReadOnly triggers As New List(Of Tuple(Of Guid, ElementFilter, ChangeType))
        Public Shared Function IsUpdaterRegistered(id As UpdaterId) As Boolean
            Return updaters.ContainsKey(id.UpdaterGuid)
        End Function
        Public Shared Sub RegisterUpdater(updater As IUpdater, isOptional As Boolean)
            Dim g = updater.GetUpdaterId().UpdaterGuid
            If updaters.ContainsKey(g) Then Throw New ArgumentException("The updater is already registered.")
            updaters.Add(g, updater)
        End Sub
        Public Shared Sub SetIsUpdaterOptional(id As UpdaterId, isOptional As Boolean)
            If Not IsUpdaterRegistered(id) Then Throw New ArgumentException("The updater is not registered.")
        End Sub
        ''' <summary>
        ''' Stores the trigger without checking that the updater is registered. The host throws
        ''' ArgumentException for an updater that is not registered.
        ''' </summary>
        Public Shared Sub AddTrigger(id As UpdaterId, filter As ElementFilter, change As ChangeType)
            triggers.Add(Tuple.Create(id.UpdaterGuid, filter, change))
        End Sub
        ''' <summary>Host side: forgets every updater (a new session).</summary>
        Public Shared Sub Reset()
            updaters.Clear()
            triggers.Clear()
        End Sub
        Friend Shared Sub RunUpdaters(doc As Document, changed As List(Of Tuple(Of Element, Integer)))
            For Each u In updaters
                Dim ids = changed.Where(Function(c) triggers.Any(Function(t) t.Item1 = u.Key AndAlso t.Item3.ParameterId = c.Item2 AndAlso t.Item2.Passes(c.Item1))).
                    Select(Function(c) c.Item1.Id).Distinct().ToList()
                If ids.Count > 0 Then u.Value.Execute(New UpdaterData(doc, ids))
            Next
        End Sub
    End Class
End Namespace

Namespace Autodesk.Revit.DB.ExtensibleStorage
    Public Class Schema
        Private Shared ReadOnly schemas As New Dictionary(Of Guid, Schema)
        Public ReadOnly Property GUID As Guid
        Public ReadOnly Property SchemaName As String
        Friend ReadOnly Fields As List(Of String)
        Friend Sub New(g As Guid, name As String, fields As List(Of String))
            GUID = g
            SchemaName = name
            Me.Fields = fields
            schemas(g) = Me
        End Sub
        Public Shared Function Lookup(g As Guid) As Schema
            Return If(schemas.ContainsKey(g), schemas(g), Nothing)
        End Function
    End Class

    Public Class FieldBuilder
    End Class

    Public Class SchemaBuilder
        Private ReadOnly g As Guid
        Private name As String = ""
        Private ReadOnly fields As New List(Of String)
        Public Sub New(g As Guid)
            Me.g = g
        End Sub
        Public Function SetSchemaName(name As String) As SchemaBuilder
            Me.name = name
            Return Me
        End Function
        Public Function AddSimpleField(fieldName As String, fieldType As Type) As FieldBuilder
            fields.Add(fieldName)
            Return New FieldBuilder()
        End Function
        Public Function Finish() As Schema
            If Schema.Lookup(g) IsNot Nothing Then Throw New InvalidOperationException("A schema with this GUID already exists.")
            Return New Schema(g, name, fields)
        End Function
    End Class

    Public Class Entity
        Public ReadOnly Property Schema As Schema
        Private ReadOnly values As New Dictionary(Of String, Object)
        Public Sub New()
        End Sub
        Public Sub New(schema As Schema)
            Me.Schema = schema
        End Sub
        Public Function IsValid() As Boolean
            Return Schema IsNot Nothing
        End Function
        ''' <summary>
        ''' Checks only that the field name exists, not the value's type, because AddSimpleField
        ''' discards the declared type. The host's Set throws when T does not match the type the
        ''' field was declared with.
        ''' </summary>
        Public Sub [Set](Of T)(fieldName As String, value As T)
            If Not Schema.Fields.Contains(fieldName) Then Throw New ArgumentException("No field named " & fieldName)
            values(fieldName) = value
        End Sub
        Public Function [Get](Of T)(fieldName As String) As T
            If Not Schema.Fields.Contains(fieldName) Then Throw New ArgumentException("No field named " & fieldName)
            Return If(values.ContainsKey(fieldName), CType(values(fieldName), T), Nothing)
        End Function
    End Class

    Public Class ExtensibleStorageFilter
        Inherits ElementFilter
        Private ReadOnly g As Guid
        Public Sub New(schemaGuid As Guid)
            g = schemaGuid
        End Sub
        Friend Overrides Function Passes(e As Element) As Boolean
            Return e.HasEntity(g)
        End Function
    End Class
End Namespace
