Imports System.IO
Imports System.Text
Imports System.Xml.Linq
Imports Autodesk.Revit.DB.ExtensibleStorage

''' <summary>
''' Code shared by the start, the commands, the event handlers and the dialogs of both parts.
''' </summary>
Public Module SharedCode
    ' Extensible-storage schema of an element's keynote data, and of the project data.
    Private ReadOnly dataSchemaGUID As New Guid("4c6e8a0b-2d3f-4b5c-9e7a-1f3b5d7f9a44")
    Private ReadOnly pDataSchemaGUID As New Guid("5d7f9b1c-3e4a-4c6d-8f8b-2a4c6e8a0b55")

    ''' <summary>
    ''' The active document.
    ''' </summary>
    Public ReadOnly Property cDoc As Document
        Get
            Return SharedVars.formapp.ActiveUIDocument.Document
        End Get
    End Property

    Private ReadOnly Property mkeyFolder As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "mKEY")
        End Get
    End Property

    ''' <summary>
    ''' Appends a time-stamped line to the MasterKey log; a failure to write is swallowed.
    ''' </summary>
    Public Sub Logger(ByVal msg As String)
        Try
            Directory.CreateDirectory(mkeyFolder)
            File.AppendAllText(Path.Combine(mkeyFolder, "MKLog.txt"), Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & msg & vbCrLf)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes the host's and the add-in's versions into the instance temp folder.
    ''' </summary>
    Public Sub createVerInfo(ByVal app As Autodesk.Revit.ApplicationServices.ControlledApplication)
        Dim verFile As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "masterKey", SharedVars.RevitInstanceGUID, "verInfo.txt")
        File.WriteAllLines(verFile, {app.VersionName, app.VersionNumber, app.VersionBuild, Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString})
    End Sub

    Private Sub createSchema(ByVal g As Guid, ByVal name As String, ByVal fields As String())
        If Schema.Lookup(g) IsNot Nothing Then Exit Sub
        Dim sb As New SchemaBuilder(g)
        sb.SetSchemaName(name)
        For Each f In fields
            sb.AddSimpleField(f, GetType(String))
        Next
        sb.Finish()
    End Sub

    Public Sub createDataSchema()
        createSchema(dataSchemaGUID, "MKKeynoteData", {"Parent", "KeynoteGUID", "KeynoteNo", "KeynoteText"})
    End Sub

    Public Sub createPDataSchema()
        createSchema(pDataSchemaGUID, "MKProjectData", {"SpecGUID", "ProjectName"})
    End Sub

    ''' <summary>
    ''' Sets the element's keynote data; the caller holds the transaction open.
    ''' </summary>
    Public Sub writeElementGUIDData(ByVal parent As String, ByVal guid As String, ByVal element As Element, ByVal keynoteNo As String, Optional ByVal text As String = "")
        Dim ent As New Entity(Schema.Lookup(dataSchemaGUID))
        ent.Set(Of String)("Parent", If(parent, ""))
        ent.Set(Of String)("KeynoteGUID", If(guid, ""))
        ent.Set(Of String)("KeynoteNo", If(keynoteNo, ""))
        ent.Set(Of String)("KeynoteText", If(text, ""))
        element.SetEntity(ent)
    End Sub

    ''' <summary>
    ''' Every element of the active document that holds keynote data.
    ''' </summary>
    Public Function getExistingMKRevitElements() As List(Of MKRevitElement)
        Dim lst As New List(Of MKRevitElement)
        Dim sch As Schema = Schema.Lookup(dataSchemaGUID)
        If sch Is Nothing Then Return lst
        Dim doc As Document = cDoc
        For Each el As Element In New FilteredElementCollector(doc).WherePasses(New ExtensibleStorageFilter(dataSchemaGUID))
            Dim ent As Entity = el.GetEntity(sch)
            Dim mk As New MKRevitElement
            mk.ElementID = el.Id
            mk.KeynoteClauseGUID = ent.Get(Of String)("KeynoteGUID")
            mk.KeynoteNo = ent.Get(Of String)("KeynoteNo")
            If doc.IsWorkshared Then
                mk.OwnerName = WorksharingUtils.GetWorksharingTooltipInfo(doc, el.Id).Owner
            Else
                mk.OwnerName = doc.Application.Username
            End If
            lst.Add(mk)
        Next
        Return lst
    End Function

    ''' <summary>
    ''' The entries of the active document's keynote table.
    ''' </summary>
    Public Function get_KN_CurrentDoc() As List(Of MKKeynote)
        Dim lst As New List(Of MKKeynote)
        For Each entry As KeynoteEntry In KeynoteTable.GetKeynoteTable(cDoc).GetKeyBasedTreeEntries()
            lst.Add(New MKKeynote With {.KeynoteNo = entry.Key, .KeynoteText = entry.KeynoteText, .KeynoteParant = entry.ParentKey})
        Next
        Return lst
    End Function

    ''' <summary>
    ''' Stores the spec GUID and project name on the project information, in its own transaction.
    ''' </summary>
    Public Sub setSpecGUIDtoProject(ByVal specGUID As String, ByVal projectName As String)
        Dim doc As Document = cDoc
        Dim t As New Transaction(doc, "Write Project Data")
        t.Start()
        Dim ent As New Entity(Schema.Lookup(pDataSchemaGUID))
        ent.Set(Of String)("SpecGUID", specGUID)
        ent.Set(Of String)("ProjectName", projectName)
        doc.ProjectInformation.SetEntity(ent)
        t.Commit()
    End Sub

    ''' <summary>
    ''' The stored spec GUID and project name; projectName is set, "" when none is stored.
    ''' </summary>
    Public Function readPGUIDData(ByRef projectName As String) As List(Of String)
        Dim lst As New List(Of String)
        projectName = ""
        Dim sch As Schema = Schema.Lookup(pDataSchemaGUID)
        If sch Is Nothing Then Return lst
        Dim ent As Entity = cDoc.ProjectInformation.GetEntity(sch)
        If Not ent.IsValid Then Return lst
        projectName = ent.Get(Of String)("ProjectName")
        lst.Add(ent.Get(Of String)("SpecGUID"))
        lst.Add(projectName)
        Return lst
    End Function

    ''' <summary>
    ''' The keynote file of the open document at docPath; "" when it has none or uses a server.
    ''' </summary>
    Public Function getKNFilePath(ByVal docPath As String) As String
        For Each doc As Document In SharedVars.formapp.Application.Documents
            If doc.PathName = docPath Then
                Dim table As KeynoteTable = KeynoteTable.GetKeynoteTable(doc)
                If table.IsExternalFileReference() Then
                    Return ModelPathUtils.ConvertModelPathToUserVisiblePath(table.GetExternalFileReference().GetAbsolutePath())
                End If
                Return ""
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The dialogs' text formatting: the first letter upper-cased, the length kept.
    ''' </summary>
    Public Function txtFormater(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return text
        Return Char.ToUpper(text(0)) & text.Substring(1)
    End Function

    Public Sub setUpdaterTriggers()
        UpdaterRegistry.AddTrigger(SharedVars.updaterId, New ElementIsElementTypeFilter(True), Element.GetChangeTypeParameter(New ElementId(BuiltInParameter.KEYNOTE_PARAM)))
    End Sub

    '############################################################
    ' Dialog suppression (Windows only)
    '############################################################
    Private suppressTimer As System.Windows.Forms.Timer
    Private suppressList As List(Of String)
    Private suppressKeepOn As Boolean
    Private suppressButton As String

    ''' <summary>
    ''' Watches for windows whose title matches the list's pairs (title words split by "|", then the
    ''' caption of the button to click, or "frmClose"), until killSuppressProcess.
    ''' </summary>
    Public Sub autoCloseDialog(ByVal list As List(Of String), ByVal keepOn As Boolean)
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Exit Sub
        killSuppressProcess()
        suppressList = list
        suppressKeepOn = keepOn
        suppressTimer = New System.Windows.Forms.Timer
        suppressTimer.Interval = 100
        AddHandler suppressTimer.Tick, Sub() User32.EnumWindows(AddressOf suppressWindowProc, 0)
        suppressTimer.Start()
    End Sub

    Public Sub killSuppressProcess()
        If suppressTimer Is Nothing Then Exit Sub
        suppressTimer.Stop()
        suppressTimer.Dispose()
        suppressTimer = Nothing
    End Sub

    Private Function windowTitle(ByVal hwnd As Integer) As String
        Dim sb As New StringBuilder(256)
        User32.GetWindowText(hwnd, sb, sb.Capacity)
        Return sb.ToString()
    End Function

    Private Function suppressWindowProc(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean
        Dim title As String = windowTitle(hwnd)
        If title.Length = 0 Then Return True
        For i = 0 To suppressList.Count - 2 Step 2
            If suppressList(i).Split("|"c).Any(Function(w) title.Contains(w)) Then
                If suppressList(i + 1) = "frmClose" Then
                    User32.SendMessage(hwnd, User32.WM_CLOSE, 0, 0)
                Else
                    suppressButton = suppressList(i + 1)
                    User32.EnumChildWindows(hwnd, AddressOf suppressButtonProc, 0)
                End If
                If Not suppressKeepOn Then killSuppressProcess()
                Return False
            End If
        Next
        Return True
    End Function

    Private Function suppressButtonProc(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean
        If windowTitle(hwnd).Replace("&", "") = suppressButton Then
            User32.SendMessage(hwnd, User32.BM_CLICK, 0, 0)
            Return False
        End If
        Return True
    End Function

    '############################################################
    ' NextGen2 server
    '############################################################
    Private Function getFromNextGen(ByVal relPath As String) As String
        Using client As New Net.WebClient
            client.Encoding = Encoding.UTF8
            Return client.DownloadString(My.Settings.sServerURL & relPath)
        End Using
    End Function

    ''' <summary>
    ''' True when the NextGen2 server answers.
    ''' </summary>
    Public Function IsConnectionAvailable() As Boolean
        Try
            getFromNextGen("")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the server's project list into SharedVars.MKProjects.
    ''' </summary>
    Public Sub getProjectListFromNextGen(ByVal showErrors As Boolean)
        SharedVars.MKProjects.Clear()
        Try
            For Each p In XDocument.Parse(getFromNextGen("projects.xml")).Root.Elements("Project")
                SharedVars.MKProjects(p.Element("Name").Value) = p.Element("DBKey").Value
            Next
        Catch ex As Exception
            Logger("getProjectListFromNextGen: " & ex.Message)
            If showErrors Then MsgBox("The project list could not be read from the NextGen2 server." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "MasterKey Error")
        End Try
    End Sub

    ''' <summary>
    ''' The keynotes of the server's project DBKey.
    ''' </summary>
    Public Function getKeynotesFromNextGen(ByVal DBKey As String) As List(Of MKKeynote)
        Dim lst As New List(Of MKKeynote)
        For Each k In XDocument.Parse(getFromNextGen("keynotes/" & Uri.EscapeDataString(DBKey) & ".xml")).Root.Elements("Keynote")
            lst.Add(New MKKeynote With {.KeynoteNo = k.Element("KeynoteNo").Value, .KeynoteText = k.Element("KeynoteText").Value,
                    .KeynoteParant = k.Element("KeynoteParant").Value, .KeynoteGUID = k.Element("KeynoteGUID").Value,
                    .KeynoteStatus = k.Element("KeynoteStatus").Value, .KeynoteDeleted = (k.Element("KeynoteDeleted").Value = "true")})
        Next
        Return lst
    End Function

    ''' <summary>
    ''' Asks the server to confirm the licence of the saved user; tells the user when it is refused.
    ''' </summary>
    Public Sub checkLic()
        SharedVars.Registered = False
        Try
            Using client As New Net.WebClient
                Dim form As New Specialized.NameValueCollection
                form.Add("user", My.Settings.sUserName)
                form.Add("password", My.Settings.sPassword)
                SharedVars.Registered = (Encoding.UTF8.GetString(client.UploadValues(My.Settings.sServerURL & "license", form)).Trim = "OK")
            End Using
        Catch ex As Exception
            Logger("checkLic: " & ex.Message)
        End Try
        If Not SharedVars.Registered Then
            MsgBox("Your MasterKey licence could not be confirmed by the NextGen2 server." & vbCrLf & "Check your user name and password in the MasterKey settings.", MsgBoxStyle.Exclamation, "MasterKey")
        End If
    End Sub
End Module
