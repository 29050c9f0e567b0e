Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.DB
Imports System.Windows
Imports System.Windows.Forms
''' <summary>
''' Runs the keynote task named in bttonClick when the host calls Execute, where the document can be
''' changed. Set the public fields before raising the event.
''' </summary>
Public Class ExtEvent
    Implements IExternalEventHandler
    Public bttonClick As String
    Public tView As System.Windows.Controls.TreeView
    Public btn_topbutton As System.Windows.Controls.Button
    Public WSGUIDRemoved As String
    Public clauseNo As String = Nothing
    Public clauseTxt As String = Nothing
    Public clausestoBeUpdatedEXTEVENT As New List(Of String)
    Public docName As String = ""
    Public changeResource As Boolean = False
    Public ProjectName As String = ""
    Public exKNValues As New List(Of String)
    Public ShowResultDialog As Boolean = False
    Public AddModifyProjectSpecificSP As Boolean = False
    Public ProjectSPecificLocation As String = ""
    Private sharedApp As UIApplication
    Public PIArg1 As String = ""
    Public PIArg2 As String = ""
    Public timer2 As System.Windows.Forms.Timer = Nothing
    Public timer_interval As Integer = 100
    ''' <summary>
    ''' Idling handler that runs once after a task. It detaches itself, clears SharedBol, stops the
    ''' window-title timer and releases it.
    ''' </summary>
    Private Sub revitidol(ByVal sender As Object, ByVal e As Autodesk.Revit.UI.Events.IdlingEventArgs)
        Try
            ' A new delegate still removes the handler added in Execute, because delegates compare
            ' equal by target and method.
            RemoveHandler sharedApp.Idling, New EventHandler(Of Autodesk.Revit.UI.Events.IdlingEventArgs)(AddressOf revitidol)
            SharedVars.SharedBol = False

            Try
                If Not timer2 Is Nothing Then
                    timer2.Stop()
                    timer2.Dispose()
                    timer2.Enabled = False
                    timer2 = Nothing
                End If
            Catch ex As Exception

            End Try
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Each tick scans all top-level windows for the host's reload dialog.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs)
        User32.EnumWindows(New User32.EnumWindowsProc(AddressOf EnumWindowsProc), 0)
    End Sub
    ''' <summary>
    ''' bttonClick must match a branch name exactly, including case; any other value only refreshes
    ''' the active view.
    ''' </summary>
    Public Sub Execute(ByVal app As UIApplication) Implements IExternalEventHandler.Execute
        app.ActiveUIDocument.RefreshActiveView()
        sharedApp = app

        If bttonClick = "getMKElements" Then
            ' Every branch except reconcileElements queues the one-shot idling cleanup.
            AddHandler app.Idling, New EventHandler(Of Autodesk.Revit.UI.Events.IdlingEventArgs)(AddressOf revitidol)
            SharedVars.RevitMKElements.Clear()
            ' Clear empties the old list for anyone still holding it; the field then points to the
            ' new list.
            SharedVars.RevitMKElements = SharedCode.getExistingMKRevitElements()
        ElseIf bttonClick = "getcurrentDocKN" Then
            AddHandler app.Idling, New EventHandler(Of Autodesk.Revit.UI.Events.IdlingEventArgs)(AddressOf revitidol)
            SharedVars.kn_CurrentDoc.Clear()
            SharedVars.kn_CurrentDoc = SharedCode.get_KN_CurrentDoc()

        ElseIf bttonClick = "orphanExRevitElements" Then
            AddHandler app.Idling, New EventHandler(Of Autodesk.Revit.UI.Events.IdlingEventArgs)(AddressOf revitidol)
            orpahnClausesFromLst(app.ActiveUIDocument.Document)
        ElseIf bttonClick = "changeResource" Then
            AddHandler app.Idling, New EventHandler(Of Autodesk.Revit.UI.Events.IdlingEventArgs)(AddressOf revitidol)
            ' A new timer for each run; revitidol releases it.
            If timer2 Is Nothing Then timer2 = New System.Windows.Forms.Timer
            timer2.Interval = timer_interval
            AddHandler timer2.Tick, AddressOf Timer2_Tick
            ' The timer starts before the table change, so ticks can fire while the host's dialog
            ' is open.
            timer2.Start()
            changeResource2(app.ActiveUIDocument.Document)
        ElseIf bttonClick = "writePGUID" Then
            AddHandler app.Idling, New EventHandler(Of Autodesk.Revit.UI.Events.IdlingEventArgs)(AddressOf revitidol)
            Try
                SharedCode.setSpecGUIDtoProject(PIArg1, PIArg2)
            Catch ex As Exception
                errorReport(ex)
            End Try
        ElseIf bttonClick = "reloadResource" Then
            AddHandler app.Idling, New EventHandler(Of Autodesk.Revit.UI.Events.IdlingEventArgs)(AddressOf revitidol)
            If timer2 Is Nothing Then timer2 = New System.Windows.Forms.Timer
            timer2.Interval = timer_interval
            AddHandler timer2.Tick, AddressOf Timer2_Tick
            timer2.Start()
            Try
                reloadResource()
            Catch ex As Exception
                errorReport(ex)
            End Try

        ElseIf bttonClick = "PostCommand" Then
            ' Opens the host's Keynoting Settings, whose Reload button reloads the keynote file.
            AddHandler app.Idling, New EventHandler(Of Autodesk.Revit.UI.Events.IdlingEventArgs)(AddressOf revitidol)
            app.PostCommand(RevitCommandId.LookupPostableCommandId(PostableCommand.KeynotingSettings))
        ElseIf bttonClick = "reconcileElements" Then
            ' No idling handler here. SharedBol is cleared only if reconcileElements returns
            ' without throwing.
            Try
                reconcileElements()
                SharedVars.SharedBol = False
            Catch ex As Exception

            End Try

        End If
    End Sub


    ''' <summary>
    ''' Returning True continues the enumeration. On a title match, the function reaches its end and
    ''' returns the default False, which stops EnumWindows.
    ''' </summary>
    Public Function EnumWindowsProc(ByVal hwnd As Integer, _
        ByVal lParam As Integer) As Boolean

        ' The capacity includes the terminating null, so titles longer than 255 characters are cut
        ' short.
        Dim sb As New System.Text.StringBuilder(256)

        User32.GetWindowText(hwnd, sb, sb.Capacity)
        Dim titlebarText = sb.ToString()
        If titlebarText.Length = 0 Then
            Return True
        Else
            If titlebarText = formapp.Application.VersionName Then
                timer2.Stop()
                wasReloadSucessfull = False
            Else
                Return True
            End If

        End If

    End Function

    ''' <summary>
    ''' Only elements owned by the current user are checked against kn_NextGenDoc. Each parameter
    ''' write has its own start and commit on the shared Transaction, so a failed write rolls back
    ''' only itself.
    ''' </summary>
    Private Sub reconcileElements()
        Dim t As New Transaction(cDoc, "Set Keynote")
        Try
            SharedVars.RevitMKElements.Clear()
            SharedVars.RevitMKElements = SharedCode.getExistingMKRevitElements()
            For Each revitElement In SharedVars.RevitMKElements
                If revitElement.OwnerName = formapp.Application.Username Then
                    Dim kn_NextGenDocLst = From vp In SharedVars.kn_NextGenDoc Where vp.KeynoteGUID = revitElement.KeynoteClauseGUID Select vp
                    ' No matching GUID means the clause is gone from the master list, so the
                    ' element is marked Removed.
                    If kn_NextGenDocLst.Count = 0 Then
                        Dim element As Element = cDoc.GetElement(revitElement.ElementID)
                        ' Becomes True when any of the three parameters already reads Orphaned.
                        ' The GUID data is then left as it is rather than rewritten as Removed.
                        Dim removedData As Boolean = False
                        t.Start()
                        Try
                            Dim WSGUID = element.get_Parameter(shared_ParamID_WorksetGUID).AsString()
                            If WSGUID <> "Orphaned" Then
                                element.get_Parameter(shared_ParamID_WorksetGUID).Set("Removed")
                                t.Commit()
                            Else
                                t.RollBack()
                                removedData = True
                            End If

                        Catch ex As Exception
                            t.RollBack()
                        End Try
                        t.Start()
                        Try
                            Dim CBGUID = element.get_Parameter(shared_ParamID_CBGUID).AsString()
                            If CBGUID <> "Orphaned" Then
                                element.get_Parameter(shared_ParamID_CBGUID).Set("Removed")
                                t.Commit()
                            Else
                                t.RollBack()
                                removedData = True
                            End If

                        Catch ex As Exception
                            t.RollBack()
                        End Try
                        t.Start()
                        Try
                            Dim KNGUID = element.get_Parameter(shared_ParamID_KeynoteGUID).AsString()
                            If KNGUID <> "Orphaned" Then
                                element.get_Parameter(shared_ParamID_KeynoteGUID).Set("Removed")
                                t.Commit()
                            Else
                                t.RollBack()
                                removedData = True
                            End If

                        Catch ex As Exception
                            t.RollBack()
                        End Try

                        If removedData = False Then
                            t.Start()
                            ' Empty parent and Nothing GUID, since no master entry exists to copy
                            ' from.
                            Try
                                writeElementGUIDData("", Nothing, element, "Removed")
                                t.Commit()
                            Catch ex As Exception
                                t.RollBack()
                                errorReport(ex)
                            End Try
                            revitElement.KeynoteNo = "Removed"
                        End If
                    Else

                        ' Checks run in this order: a deleted keynote, then DuplicateWS status,
                        ' then a changed number. With several matches, each one writes in turn and
                        ' the last write stays.
                        For Each xx In kn_NextGenDocLst
                            If xx.KeynoteDeleted = True Then
                                Dim element As Element = cDoc.GetElement(revitElement.ElementID)
                                t.Start()
                                Try
                                    element.get_Parameter(shared_ParamID_WorksetGUID).Set("Removed")
                                    t.Commit()
                                Catch ex As Exception
                                    t.RollBack()
                                End Try
                                t.Start()
                                Try
                                    element.get_Parameter(shared_ParamID_CBGUID).Set("Removed")
                                    t.Commit()
                                Catch ex As Exception
                                    t.RollBack()
                                End Try
                                t.Start()
                                Try
                                    element.get_Parameter(shared_ParamID_KeynoteGUID).Set("Removed")
                                    t.Commit()
                                Catch ex As Exception
                                    t.RollBack()
                                End Try
                                t.Start()
                                Try
                                    writeElementGUIDData(xx.KeynoteParant, xx.KeynoteGUID, element, "Removed", xx.KeynoteText)
                                    t.Commit()
                                Catch ex As Exception
                                    t.RollBack()
                                    errorReport(ex)
                                End Try
                                revitElement.KeynoteNo = "Removed"
                            ElseIf xx.KeynoteStatus = "DuplicateWS" Then
                                Dim element As Element = cDoc.GetElement(revitElement.ElementID)
                                t.Start()
                                Try
                                    element.get_Parameter(shared_ParamID_WorksetGUID).Set("Duplicate WS")
                                    t.Commit()
                                Catch ex As Exception
                                    t.RollBack()
                                End Try
                                t.Start()
                                Try
                                    element.get_Parameter(shared_ParamID_CBGUID).Set("Duplicate WS")
                                    t.Commit()
                                Catch ex As Exception
                                    t.RollBack()
                                End Try
                                t.Start()
                                Try
                                    element.get_Parameter(shared_ParamID_KeynoteGUID).Set("Duplicate WS")
                                    t.Commit()
                                Catch ex As Exception
                                    t.RollBack()
                                End Try
                                t.Start()
                                Try
                                    writeElementGUIDData(xx.KeynoteParant, xx.KeynoteGUID, element, "Duplicate WS", xx.KeynoteText)
                                    t.Commit()
                                Catch ex As Exception
                                    t.RollBack()
                                    errorReport(ex)
                                End Try
                                revitElement.KeynoteNo = "Duplicate WS"
                            ElseIf revitElement.KeynoteNo <> xx.KeynoteNo Then
                                Dim element As Element = cDoc.GetElement(revitElement.ElementID)
                                t.Start()
                                Try
                                    element.get_Parameter(shared_ParamID_WorksetGUID).Set(xx.KeynoteNo)
                                    t.Commit()
                                Catch ex As Exception
                                    t.RollBack()
                                End Try
                                t.Start()
                                Try
                                    element.get_Parameter(shared_ParamID_CBGUID).Set(xx.KeynoteNo)
                                    t.Commit()
                                Catch ex As Exception
                                    t.RollBack()
                                End Try
                                t.Start()
                                Try
                                    element.get_Parameter(shared_ParamID_KeynoteGUID).Set(xx.KeynoteNo)
                                    t.Commit()
                                Catch ex As Exception
                                    t.RollBack()
                                End Try
                                t.Start()
                                Try
                                    writeElementGUIDData(xx.KeynoteParant, xx.KeynoteGUID, element, xx.KeynoteNo, xx.KeynoteText)
                                    t.Commit()
                                Catch ex As Exception
                                    t.RollBack()
                                    errorReport(ex)
                                End Try
                                revitElement.KeynoteNo = xx.KeynoteNo
                            End If

                        Next
                    End If
                End If

            Next
        Catch ex As Exception
            ' Rolls back the write that was open when an error escaped the inner handlers.
            t.RollBack()
            errorReport(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Reloads the keynote table of cDoc from its current source inside one transaction, which is
    ''' rolled back if the reload throws.
    ''' </summary>
    Private Sub reloadResource()
        Dim currentDoc = cDoc
        Dim myKeynoteTable As KeynoteTable = KeynoteTable.GetKeynoteTable(currentDoc)
        Dim results As KeyBasedTreeEntriesLoadResults = New KeyBasedTreeEntriesLoadResults()
        Dim t As New Transaction(currentDoc, "Reload")
        t.Start()
        Try
            myKeynoteTable.Reload(results)
            t.Commit()
        Catch ex As Exception
            t.RollBack()
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Adds a keynote resource to the browser data for the server GUID below. It then loads the
    ''' entry whose short name is ProjectName + ".txt" into the keynote table of SharedVars.formdoc.
    ''' The transaction is committed even if loading fails.
    ''' </summary>
    Private Sub changeResource2(ByVal doc As Document)
        Dim t As New Transaction(doc, "Reload")
        t.Start()
        ' Identifies the external resource server to browse; changing it points the lookup at
        ' another server.
        Dim SPExternalResourceGuid As New Guid("c0de18ec-d48b-4db5-9403-c3362db09fe9")
        Dim mANameCheck As String = ""
        Dim matchOptions As New ExternalResourceMatchOptions(ExternalResourceTypes.BuiltInExternalResourceTypes.KeynoteTable)
        Dim rData = New ExternalResourceBrowserData(doc, SPExternalResourceGuid, "/", matchOptions)

        Dim resultsBINARY As New Dictionary(Of String, String)
        Try
            SharedCode.readPGUIDData(mANameCheck)
            Dim DBKey As String = "1"
            resultsBINARY("DBKey") = DBKey
            rData.AddResource(mANameCheck + ".txt", KeynotesDatabase.CurrentVersion, resultsBINARY)
        Catch ex As Exception
            errorReport(ex)
        End Try
        Try
            Dim mKResources = rData.GetResources()
            For Each resRef In mKResources
                'GetResourceShortDisplayName gets the name of the file, not the file path
                If resRef.GetResourceShortDisplayName() = ProjectName + ".txt" Then
                    Dim currentMKTable As KeynoteTable = KeynoteTable.GetKeynoteTable(SharedVars.formdoc)
                    Dim loadResults As KeyBasedTreeEntriesLoadResults = New KeyBasedTreeEntriesLoadResults()
                    currentMKTable.LoadFrom(resRef, loadResults)
                    ' Each failure message gets its own message box. Only the first resource with
                    ' a matching name is loaded.
                    For Each fm In loadResults.GetFailureMessages()
                        MsgBox(fm.GetDescriptionText())
                    Next
                    Exit For
                End If
            Next
        Catch ex As Exception
            errorReport(ex)
        End Try


        t.Commit()
    End Sub

    ''' <summary>
    ''' Marks every element in RevitMKElements as Orphaned inside one transaction. The list is used
    ''' as it stands, so refresh it first. A failure on one element is reported and the loop moves
    ''' on.
    ''' </summary>
    Private Sub orpahnClausesFromLst(doc As Document)
        Dim t As New Transaction(doc, "Assign Keynote")
        Try
            t.Start()
            For Each revitElement In SharedVars.RevitMKElements
                Dim element As Element = doc.GetElement(revitElement.ElementID)
                Try
                    writeElementGUIDData("Orphaned", revitElement.KeynoteClauseGUID, element, "Orphaned")
                    ' Nested, so CBGUID is written only if KeynoteGUID was written. WorksetGUID is
                    ' not touched here.
                    Try
                        element.get_Parameter(shared_ParamID_KeynoteGUID).Set("Orphaned")
                        Try
                            element.get_Parameter(shared_ParamID_CBGUID).Set("Orphaned")
                        Catch ex As Exception

                        End Try
                    Catch ex As Exception

                    End Try

                Catch ex As Exception
                    errorReport(ex)
                End Try

            Next
            t.Commit()
        Catch ex As Exception
            t.RollBack()
        End Try

    End Sub


    Public Function GetName() As String Implements IExternalEventHandler.GetName
        Return "ExtEvent"
    End Function

    Private Sub ProcessCollectors(ByVal collector As FilteredElementCollector, ByVal guidLst As List(Of String), ByVal test As Boolean)
    End Sub
End Class
