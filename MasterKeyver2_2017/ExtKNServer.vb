Imports Autodesk.Revit.DB.ExternalService

''' <summary>
''' Keynote resource server: a document's keynote table loads the keynotes of a NextGen2 project.
''' </summary>
Public Class ExtKNServer
    Implements IExternalResourceServer

    ''' <summary>
    ''' This id must equal the server GUID that ExtEvent.changeResource2 passes to
    ''' ExternalResourceBrowserData. Changing one without the other makes that lookup browse a
    ''' different server.
    ''' </summary>
    Public Function GetServerId() As Guid Implements IExternalServer.GetServerId
        Return New Guid("c0de18ec-d48b-4db5-9403-c3362db09fe9")
    End Function

    ''' <summary>
    ''' Registers under the built-in external resource service, where the host looks up keynote
    ''' table sources.
    ''' </summary>
    Public Function GetServiceId() As ExternalServiceId Implements IExternalServer.GetServiceId
        Return ExternalServices.BuiltInExternalServices.ExternalResourceService
    End Function

    Public Function GetName() As String Implements IExternalServer.GetName
        Return "MasterKey ver 2"
    End Function

    Public Function GetVendorId() As String Implements IExternalServer.GetVendorId
        Return "MKEY"
    End Function

    Public Function GetDescription() As String Implements IExternalServer.GetDescription
        Return "Keynotes of the NextGen2 server's projects"
    End Function

    ''' <summary>
    ''' Reuses GetName, so both names always show the same text.
    ''' </summary>
    Public Function GetShortName() As String Implements IExternalResourceServer.GetShortName
        Return GetName()
    End Function

    ''' <summary>
    ''' An empty path gives the server no icon.
    ''' </summary>
    Public Function GetIconPath() As String Implements IExternalResourceServer.GetIconPath
        Return ""
    End Function

    ''' <summary>
    ''' Only keynote tables are served; every other resource type is refused.
    ''' </summary>
    Public Function SupportsExternalResourceType(ByVal resourceType As ExternalResourceType) As Boolean Implements IExternalResourceServer.SupportsExternalResourceType
        Return resourceType.Equals(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable)
    End Function

    ''' <summary>
    ''' Lists each project of the server as a keynote file.
    ''' </summary>
    Public Sub SetupBrowserData(ByVal browseData As ExternalResourceBrowserData) Implements IExternalResourceServer.SetupBrowserData
        ' Each entry of SharedVars.MKProjects, as filled by getProjectListFromNextGen, becomes one
        ' file named key + ".txt" carrying its value as DBKey. For example, project "Tower" with
        ' value "17" lists as Tower.txt with DBKey "17". An empty MKProjects lists nothing.
        For Each project In SharedVars.MKProjects
            browseData.AddResource(project.Key + ".txt", KeynotesDatabase.CurrentVersion, New Dictionary(Of String, String) From {{"DBKey", project.Value}})
        Next
    End Sub

    Public Function IsResourceWellFormed(ByVal extRef As ExternalResourceReference) As Boolean Implements IExternalResourceServer.IsResourceWellFormed
        ' A reference is well formed only if it carries the DBKey that LoadResource reads.
        Return extRef.GetReferenceInformation().ContainsKey("DBKey")
    End Function

    Public Function AreSameResources(ByVal reference1 As IDictionary(Of String, String), ByVal reference2 As IDictionary(Of String, String)) As Boolean Implements IExternalResourceServer.AreSameResources
        ' Two references match only when both carry a DBKey and the keys are equal. A missing key
        ' on either side gives False, and display names are never compared.
        Return reference1.ContainsKey("DBKey") AndAlso reference2.ContainsKey("DBKey") AndAlso reference1("DBKey") = reference2("DBKey")
    End Function

    Public Function GetInSessionPath(ByVal reference As ExternalResourceReference, ByVal originalDisplayPath As String) As String Implements IExternalResourceServer.GetInSessionPath
        ' The in-session path is the stored display path, unchanged.
        Return originalDisplayPath
    End Function

    ''' <summary>
    ''' Fetches the project's keynotes into kn_NextGenDoc and hands every one not deleted to the table.
    ''' </summary>
    Public Sub LoadResource(ByVal loadRequestId As Guid, ByVal resourceType As ExternalResourceType, ByVal desiredResource As ExternalResourceReference, ByVal loadContext As ExternalResourceLoadContext, ByVal loadContent As ExternalResourceLoadContent) Implements IExternalResourceServer.LoadResource
        Try
            ' Indexing throws when DBKey is missing, and the catch then marks the load as a
            ' Failure.
            Dim DBKey As String = desiredResource.GetReferenceInformation()("DBKey")
            ' Replaces the shared list that reconcileElements and KNParmUpdater read after this
            ' load.
            SharedVars.kn_NextGenDoc = SharedCode.getKeynotesFromNextGen(DBKey)
            Dim knContent As KeyBasedTreeEntriesLoadContent = loadContent
            For Each kn In SharedVars.kn_NextGenDoc
                ' Deleted keynotes stay in kn_NextGenDoc so that reconcileElements can mark their
                ' elements Removed, but they never reach the table.
                If Not kn.KeynoteDeleted Then knContent.AddEntry(New KeynoteEntry(kn.KeynoteNo, kn.KeynoteParant, kn.KeynoteText))
            Next
            ' Runs once, after every entry has been added.
            knContent.BuildEntries()
            loadContent.LoadStatus = ExternalResourceLoadStatus.Success
        Catch ex As Exception
            ' Server and XML errors are only logged, and the host sees the load as failed.
            SharedCode.Logger("LoadResource: " & ex.Message)
            loadContent.LoadStatus = ExternalResourceLoadStatus.Failure
        End Try
    End Sub

    Public Sub GetTypeSpecificServerOperations(ByVal extensions As ExternalResourceServerExtensions) Implements IExternalResourceServer.GetTypeSpecificServerOperations
        ' Keynote tables need no type-specific operations.
    End Sub

    Public Function GetResourceVersionStatus(ByVal extRef As ExternalResourceReference) As ResourceVersionStatus Implements IExternalResourceServer.GetResourceVersionStatus
        ' The server keeps no versions, so a reload always fetches again.
        Return ResourceVersionStatus.Unknown
    End Function
End Class
