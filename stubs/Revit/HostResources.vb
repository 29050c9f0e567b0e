' Stand-in of the host's keynote tables, external resources and external services (see HostDB.vb).
' A keynote table loads from a local keynote file (tab-separated: key, text, parent key) or, for a
' reference of a registered IExternalResourceServer, from the entries that server's LoadResource builds.
Imports System.IO

Namespace Autodesk.Revit.DB
    Public Class FailureMessage
        Private ReadOnly text As String
        Public Sub New(text As String)
            Me.text = text
        End Sub
        Public Function GetDescriptionText() As String
            Return text
        End Function
    End Class

    Public Enum ExternalResourceLoadStatus
        Uninitialized
        Failure
        Success
        ResourceAlreadyCurrent
    End Enum

    Public Enum PathType
        Relative
        Absolute
    End Enum

    Public Enum ResourceVersionStatus
        Current
        OutOfDate
        Unknown
    End Enum

    Public Class ModelPath
        Friend ReadOnly UserPath As String
        Friend Sub New(p As String)
            UserPath = p
        End Sub
    End Class

    Public Class ModelPathUtils
        Public Shared Function ConvertModelPathToUserVisiblePath(path As ModelPath) As String
            Return path.UserPath
        End Function
        Public Shared Function ConvertUserVisiblePathToModelPath(path As String) As ModelPath
            Return New ModelPath(path)
        End Function
    End Class

    Public Class ExternalFileReference
        Private ReadOnly path As ModelPath
        Friend Sub New(path As ModelPath)
            Me.path = path
        End Sub
        Public Function GetAbsolutePath() As ModelPath
            Return path
        End Function
    End Class

    Public Class ExternalResourceType
        Public ReadOnly Property TypeId As Guid
        Friend Sub New(g As Guid)
            TypeId = g
        End Sub
    End Class

    Public Class ExternalResourceTypes
        Public Class BuiltInExternalResourceTypes
            Public Shared ReadOnly Property KeynoteTable As New ExternalResourceType(New Guid("7f0c8a2e-5d3b-4b36-9a51-0c1f1b2c3d01"))
        End Class
    End Class

    Public Class KeynotesDatabase
        Public Shared ReadOnly Property CurrentVersion As String = "1"
    End Class

    Public Class ExternalResourceMatchOptions
        Public ReadOnly Property TypeOfExternalResource As ExternalResourceType
        Public Sub New(resourceType As ExternalResourceType)
            TypeOfExternalResource = resourceType
        End Sub
    End Class

    Public Class ExternalResourceReference
        Friend Shared ReadOnly LocalServerId As New Guid("5a8d2b34-0c1e-4f77-8d2a-6b9e3f1c0a02")
        Public ReadOnly Property ServerId As Guid
        Public ReadOnly Property Version As String
        Public ReadOnly Property InSessionPath As String
        Private ReadOnly info As IDictionary(Of String, String)
        Public Sub New(serverId As Guid, referenceInformation As IDictionary(Of String, String), version As String, inSessionPath As String)
            Me.ServerId = serverId
            info = New Dictionary(Of String, String)(If(referenceInformation, New Dictionary(Of String, String)))
            Me.Version = version
            Me.InSessionPath = inSessionPath
        End Sub
        Public Shared Function CreateLocalResource(doc As Document, resourceType As ExternalResourceType, path As ModelPath, pathType As PathType) As ExternalResourceReference
            Dim p = ModelPathUtils.ConvertModelPathToUserVisiblePath(path)
            Return New ExternalResourceReference(LocalServerId, New Dictionary(Of String, String) From {{"Path", p}}, "", p)
        End Function
        Public Function GetReferenceInformation() As IDictionary(Of String, String)
            Return New Dictionary(Of String, String)(info)
        End Function
        Public Function GetResourceShortDisplayName() As String
            Return Path.GetFileName(InSessionPath.Replace("\", "/"))
        End Function
    End Class

    Public Class ExternalResourceBrowserData
        Private ReadOnly serverId As Guid
        Private ReadOnly folderPath As String
        Private ReadOnly resources As New List(Of ExternalResourceReference)
        Public Sub New(doc As Document, serverId As Guid, folderPath As String, matchOptions As ExternalResourceMatchOptions)
            Me.serverId = serverId
            Me.folderPath = folderPath
        End Sub
        Public Function AddResource(resourceName As String, resourceVersion As String, referenceMap As IDictionary(Of String, String)) As Boolean
            resources.Add(New ExternalResourceReference(serverId, referenceMap, resourceVersion, folderPath.TrimEnd("/"c) & "/" & resourceName))
            Return True
        End Function
        Public Function GetResources() As IList(Of ExternalResourceReference)
            Return resources.ToList()
        End Function
    End Class

    Public Class ExternalResourceLoadContext
    End Class

    Public Class ExternalResourceServerExtensions
    End Class

    Public Class ExternalResourceLoadContent
        Public Property LoadStatus As ExternalResourceLoadStatus = ExternalResourceLoadStatus.Uninitialized
        Public Property Version As String = ""
    End Class

    Public Class KeyBasedTreeEntry
        Public ReadOnly Property Key As String
        Public ReadOnly Property ParentKey As String
        Friend Sub New(key As String, parentKey As String)
            Me.Key = key
            Me.ParentKey = If(parentKey, "")
        End Sub
    End Class

    Public Class KeynoteEntry
        Inherits KeyBasedTreeEntry
        Public ReadOnly Property KeynoteText As String
        Public Sub New(key As String, parentKey As String, keynoteText As String)
            MyBase.New(key, parentKey)
            Me.KeynoteText = keynoteText
        End Sub
    End Class

    Public Class KeyBasedTreeEntries
        Implements IEnumerable(Of KeyBasedTreeEntry)
        Friend ReadOnly Entries As New List(Of KeyBasedTreeEntry)
        Public Function GetEnumerator() As IEnumerator(Of KeyBasedTreeEntry) Implements IEnumerable(Of KeyBasedTreeEntry).GetEnumerator
            Return Entries.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class KeynoteEntries
        Inherits KeyBasedTreeEntries
    End Class

    Public Class KeyBasedTreeEntriesLoadContent
        Inherits ExternalResourceLoadContent
        Private ReadOnly added As New List(Of KeyBasedTreeEntry)
        Private built As KeynoteEntries
        Public Function AddEntry(entry As KeyBasedTreeEntry) As Boolean
            If added.Any(Function(e) e.Key = entry.Key) Then Return False
            added.Add(entry)
            Return True
        End Function
        Public Sub BuildEntries()
            built = New KeynoteEntries()
            built.Entries.AddRange(added)
        End Sub
        Public Function GetEntries() As KeyBasedTreeEntries
            Return built
        End Function
    End Class

    Public Class KeyBasedTreeEntriesLoadResults
        Friend ReadOnly Failures As New List(Of FailureMessage)
        Public Function GetFailureMessages() As IList(Of FailureMessage)
            Return Failures.ToList()
        End Function
    End Class

    Public Interface IExternalResourceServer
        Inherits ExternalService.IExternalServer
        Function GetShortName() As String
        Function GetIconPath() As String
        Function SupportsExternalResourceType(resourceType As ExternalResourceType) As Boolean
        Sub SetupBrowserData(browseData As ExternalResourceBrowserData)
        Function IsResourceWellFormed(extRef As ExternalResourceReference) As Boolean
        Function AreSameResources(reference1 As IDictionary(Of String, String), reference2 As IDictionary(Of String, String)) As Boolean
        Function GetInSessionPath(reference As ExternalResourceReference, originalDisplayPath As String) As String
        Sub LoadResource(loadRequestId As Guid, resourceType As ExternalResourceType, desiredResource As ExternalResourceReference, loadContext As ExternalResourceLoadContext, loadContent As ExternalResourceLoadContent)
        Sub GetTypeSpecificServerOperations(extensions As ExternalResourceServerExtensions)
        Function GetResourceVersionStatus(extRef As ExternalResourceReference) As ResourceVersionStatus
    End Interface

    Public Class KeyBasedTreeEntryTable
        Inherits Element
        Private source As ExternalResourceReference
        Friend Entries As New KeynoteEntries
        Friend Sub New(doc As Document)
            MyBase.New(doc)
        End Sub

        Public Function GetKeyBasedTreeEntries() As KeyBasedTreeEntries
            Return Entries
        End Function

        Public Function LoadFrom(desiredResourceReference As ExternalResourceReference, loadResults As KeyBasedTreeEntriesLoadResults) As ExternalResourceLoadStatus
            Document.CheckTransaction()
            Dim loaded As New KeynoteEntries
            If desiredResourceReference.ServerId = ExternalResourceReference.LocalServerId Then
                Dim p = desiredResourceReference.GetReferenceInformation()("Path")
                If Not File.Exists(p) Then
                    loadResults?.Failures.Add(New FailureMessage("The keynote file " & p & " could not be found."))
                    Return ExternalResourceLoadStatus.Failure
                End If
                ' Each line whose key is not blank becomes an entry as it stands; a line with only
                ' a key gets empty text and no parent. Nothing is checked for duplicate keys,
                ' missing parents or malformed lines, which the host reports through its load
                ' results.
                For Each line In File.ReadAllLines(p)
                    Dim f = line.Split(ControlChars.Tab)
                    If f(0).Trim() <> "" Then loaded.Entries.Add(New KeynoteEntry(f(0), If(f.Length > 2, f(2), ""), If(f.Length > 1, f(1), "")))
                Next
            Else
                Dim server = TryCast(ExternalService.ExternalServiceRegistry.GetService(ExternalService.ExternalServices.BuiltInExternalServices.ExternalResourceService).GetServer(desiredResourceReference.ServerId), IExternalResourceServer)
                If server Is Nothing Then Throw New ArgumentException("The server referenced by the ExternalResourceReference does not exist.")
                Dim content As New KeyBasedTreeEntriesLoadContent
                server.LoadResource(Guid.NewGuid(), ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable, desiredResourceReference, New ExternalResourceLoadContext, content)
                ' Any status other than Success counts as a failure here, ResourceAlreadyCurrent
                ' included. The host treats that status as the resource already being current, not
                ' as a failed load.
                If content.LoadStatus <> ExternalResourceLoadStatus.Success OrElse content.GetEntries() Is Nothing Then
                    loadResults?.Failures.Add(New FailureMessage("The server could not load " & desiredResourceReference.GetResourceShortDisplayName() & "."))
                    Return ExternalResourceLoadStatus.Failure
                End If
                loaded.Entries.AddRange(content.GetEntries())
            End If
            Dim oldEntries = Entries, oldSource = source
            Document.CheckTransaction().Undo.Add(Sub()
                                                     Entries = oldEntries
                                                     source = oldSource
                                                 End Sub)
            Entries = loaded
            source = desiredResourceReference
            Return ExternalResourceLoadStatus.Success
        End Function

        Public Function Reload(loadResults As KeyBasedTreeEntriesLoadResults) As ExternalResourceLoadStatus
            Return LoadFrom(source, loadResults)
        End Function

        Public Overrides Function IsExternalFileReference() As Boolean
            Return source IsNot Nothing AndAlso source.ServerId = ExternalResourceReference.LocalServerId
        End Function
        Public Overrides Function GetExternalFileReference() As ExternalFileReference
            If Not IsExternalFileReference() Then Return MyBase.GetExternalFileReference()
            Return New ExternalFileReference(New ModelPath(source.InSessionPath))
        End Function
    End Class

    Public Class KeynoteTable
        Inherits KeyBasedTreeEntryTable
        Friend Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
        Public Shared Function GetKeynoteTable(doc As Document) As KeynoteTable
            Return doc.KeynoteTable
        End Function
    End Class
End Namespace

Namespace Autodesk.Revit.DB.ExternalService
    Public Class ExternalServiceId
        Public ReadOnly Property Guid As Guid
        Friend Sub New(g As Guid)
            Guid = g
        End Sub
    End Class

    Public Class ExternalServices
        Public Class BuiltInExternalServices
            Public Shared ReadOnly Property ExternalResourceService As New ExternalServiceId(New Guid("3f1b6e2a-8c4d-4e0f-9b7a-2d5c8e1f0a03"))
        End Class
    End Class

    Public Interface IExternalServer
        Function GetServerId() As Guid
        Function GetServiceId() As ExternalServiceId
        Function GetName() As String
        Function GetVendorId() As String
        Function GetDescription() As String
    End Interface

    Public Class ExternalService
        Private ReadOnly servers As New Dictionary(Of Guid, IExternalServer)
        Public Sub AddServer(server As IExternalServer)
            If servers.ContainsKey(server.GetServerId()) Then Throw New ArgumentException("The server is already registered.")
            servers.Add(server.GetServerId(), server)
        End Sub
        Public Sub RemoveServer(serverId As Guid)
            If Not servers.Remove(serverId) Then Throw New ArgumentException("The server is not registered.")
        End Sub
        Public Function GetServer(serverId As Guid) As IExternalServer
            Return If(servers.ContainsKey(serverId), servers(serverId), Nothing)
        End Function
    End Class

    Public Class ExternalServiceRegistry
        Private Shared ReadOnly services As New Dictionary(Of Guid, ExternalService)
        Public Shared Function GetService(serviceId As ExternalServiceId) As ExternalService
            If Not services.ContainsKey(serviceId.Guid) Then services(serviceId.Guid) = New ExternalService()
            Return services(serviceId.Guid)
        End Function
    End Class
End Namespace
