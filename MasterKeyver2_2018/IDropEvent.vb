Imports System.Text
Imports System.Runtime.InteropServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI.Events
Imports System.IO
Imports System.Windows
Imports Autodesk.Revit.UI
Imports System.Reflection

''' <summary>
''' Drop handler for a keynote tree node. It posts the matching Revit keynote command, or lets the
''' user edit an existing tag, then arms a delayed kill of the suppression process.
''' </summary>
Public Class IDropEvent
    Implements IDropHandler
    Public doc As Autodesk.Revit.UI.UIDocument = Nothing
    Public selNode As DevComponents.AdvTree.Node
    Public pNode As DevComponents.AdvTree.Node
    Public user As Boolean = False
    Public editMode As Boolean = False
    Dim t As New System.Windows.Forms.Timer
    Dim processIdol As Boolean = False
    Public timer2 As System.Windows.Forms.Timer 'Timer used to kill the annoying dialog that a "double click" window in revit brings up.
    Public timer_interval As Integer = 100

    ''' <summary>
    ''' Runs on every Revit idle cycle but does nothing until T_Tick sets processIdol, which happens
    ''' 2 seconds after Execute.
    ''' </summary>
    Private Sub revitidol(sender As Object, e As Autodesk.Revit.UI.Events.IdlingEventArgs)

        'This is used to simmulate a process that is genered by revit (a callback from revit) 
        If processIdol Then
            Try
                ' Unhooked before the kill, so a throwing kill still stops this from running on
                ' every idle cycle.
                RemoveHandler doc.Application.Idling, AddressOf revitidol
                SharedCode.killSuppressProcess()
                'unswitch from the ID boolean
                SharedVars.suppressKill = False
            Catch ec As Exception

            End Try
        End If
    End Sub

    Public Sub Execute(document As UIDocument, data As Object) Implements IDropHandler.Execute
        Try
            SharedVars.ProcessedUpdaterOnce = False
            'We have to tell the application that we draged an element
            doc = document
            'we process the update AFTER revit updating call back
            document.RefreshActiveView()

            ' Dropping the tag family node loads that family from the assembly's folder instead of
            ' tagging. The name match ignores case.
            If selNode.Text.ToLower = "Dortedex_KN_Tag.RFA".ToLower Then
                'we are loading the family rather than placing a keynote
                ' Reload the User's new custom Tag
                Dim exePath As String = System.Reflection.Assembly.GetExecutingAssembly().Location
                Dim tmpsPath As String = Path.GetDirectoryName(exePath)
                ' Loading a family needs an open transaction. This uses SharedVars.formdoc, not
                ' the dropped document.
                Using trans As New Transaction(SharedVars.formdoc, "Load Tag")
                    trans.Start()
                    SharedVars.formdoc.LoadFamily(tmpsPath & "\Dortedex_KN_Tag.RFA")
                    trans.Commit()
                End Using
                MsgBox("Family Loaded into Project")
                Exit Sub
            End If

            'for some reason the active revit doc is not this document
            SharedVars.SharedBol = False
            'We will cancel our original selection since we processed that already
            document.Selection.GetElementIds.Clear()
            ' An empty list clears the selection, so the posted command starts with nothing
            ' selected.
            document.Selection.SetElementIds(New List(Of Autodesk.Revit.DB.ElementId))
            If editMode Then 'if we havee chosen to edit the tag
                'We enable the user to select a keynote's element
                adduserKeynotes(document)
            Else
                'we see to add the keynote tag
                If My.Settings.sIsElementMode = "Element" Then
                    'localize the element to tag
                    document.Application.PostCommand(RevitCommandId.LookupPostableCommandId(PostableCommand.ElementKeynote))
                Else
                    ' Any other mode value posts no command, but the idle handler and timer are
                    ' still armed.
                    If My.Settings.sIsElementMode = "Material" Then
                        document.Application.PostCommand(RevitCommandId.LookupPostableCommandId(PostableCommand.MaterialKeynote))
                    Else
                        If My.Settings.sIsElementMode = "User" Then
                            document.Application.PostCommand(RevitCommandId.LookupPostableCommandId(PostableCommand.UserKeynote))
                        End If
                    End If
                End If
            End If
            'To notify Revit that we want to process the drag action
            'we give it one idle cycle for the element to be tagged
            AddHandler document.Application.Idling, AddressOf revitidol
            'we give it 2 seconds to process the saved click before stopping the process of the forms
            'to kill any elements that might have been selected mistakenly.
            t.Interval = 2000
            AddHandler t.Tick, AddressOf T_Tick
            ' After 2000 ms T_Tick stops this timer. The next idle callback then runs the kill.
            t.Start()

        Catch ec As Exception
            shared_Error.errorReport(ec)
        End Try
    End Sub

    Private Sub T_Tick(sender As Object, e As EventArgs)
        t.Stop()
        processIdol = True
    End Sub
    ''' <summary>
    ''' Returning False stops the enumeration at the first top-level window whose title starts with
    ''' this prefix.
    ''' </summary>
    Public Function EnumWindowsProc(hwnd As Integer, lParam As Integer) As Boolean
        ' Titles longer than 256 characters are cut off, but only the start of the title is
        ' tested.
        Dim sb As New System.Text.StringBuilder(256)
        User32.GetWindowText(hwnd, sb, sb.Capacity)
        Dim windowTitle As String = sb.ToString()
        If windowTitle.Length = 0 Then
            Return True
        ElseIf windowTitle.StartsWith("Keynotes - [MasterKey ver 2://") Then
            User32.EnumChildWindows(hwnd, AddressOf EnumChildProc, 0) 'Then there is an object that we need to close.(probably a component that got activated when not wanted to)
            Return False
        End If
        Return True
    End Function
    Public Function EnumChildProc(hwnd As Integer, lParam As Integer) As Boolean
        Dim sb As New System.Text.StringBuilder(256)
        User32.GetWindowText(hwnd, sb, sb.Capacity)
        Dim windowTitle As String = sb.ToString()
        If windowTitle.Length = 0 Then
            Return True
        ElseIf windowTitle = "Cancel" Then 'jump to the cancel button and then close it.
            ' Button down then up makes the Cancel button act as if clicked.
            User32.SendMessage(hwnd, User32.BM_SETSTATE, 1, 0)
            User32.SendMessage(hwnd, User32.WM_LBUTTONDOWN, 0, 0)
            User32.SendMessage(hwnd, User32.WM_LBUTTONUP, 0, 0)
            User32.SendMessage(hwnd, User32.BM_SETSTATE, 1, 0)
            timer2.Stop()
            ' Cleared so the next closeKNDialog creates a fresh timer.
            timer2 = Nothing
            Return False
        End If
        Return True
    End Function

    Public Sub closeKNDialog()

        ' Reset so each call gets the full 500 ticks. At 100 ms per tick that is about 50 seconds
        ' of searching.
        SharedVars.timer_attempts = 0
        'We also have to add a timer that will search for the text dialog
        'that revit will open upon a quick continuous double click to open the properties. 
        'We will close the properties.
        If timer2 Is Nothing Then
            timer2 = New System.Windows.Forms.Timer
            AddHandler timer2.Tick, AddressOf Timer2_Tick
        End If
        timer2.Interval = timer_interval 'so it will gradually find the form to close and close it
        timer2.Start()
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs)
        If SharedVars.timer_attempts < 500 Then
            User32.EnumWindows(AddressOf EnumWindowsProc, 0)
        Else
            timer2.Stop()
        End If
        SharedVars.timer_attempts = SharedVars.timer_attempts + 1
    End Sub

    Private Sub adduserKeynotes(document As UIDocument)
        Dim selectedIDs As ICollection(Of ElementId) = document.Selection.GetElementIds
        'we remove it from the collection
        document.Selection.GetElementIds.Clear()
        document.Selection.SetElementIds(New List(Of Autodesk.Revit.DB.ElementId))
        selectedIDs.Clear()
        Dim pickedRef As Reference = Nothing
        Dim el As Element = Nothing
        Using t As New Transaction(document.Document, "Set Keynote") 'Revit.DB.Transaction
            Try
                ' Pressing ESC throws here, and the outer Catch leaves quietly. The transaction
                ' has not started yet, so nothing needs rolling back.
                pickedRef = document.Selection.PickObject(Autodesk.Revit.UI.Selection.ObjectType.Element, New TagFilter, "Select a Keynote Tag to edit, or press ESC to end the command.") 'returns reference class 
                el = document.Document.GetElement(pickedRef)
                t.Start()
                Try
                    ' Each parameter is set in its own Try, so a tag without one of these
                    ' parameters still gets the others.
                    el.Parameter(BuiltInParameter.KEY_VALUE).Set(selNode.Name)
                Catch ex As Exception
                End Try
                Try
                    el.Parameter(BuiltInParameter.TAG_KEY_VALUE).Set(selNode.Name)
                Catch ex As Exception
                End Try
                Try
                    el.Parameter(BuiltInParameter.KEYNOTE_SYMBOL).Set(selNode.Name)
                Catch ex As Exception
                End Try
                t.Commit()

            Catch ex As Exception
                Exit Sub
            End Try
        End Using
    End Sub

    Private Sub showResultBollon(result As Boolean)
        Dim boll As DevComponents.DotNetBar.Balloon = New frm_NotificationBollon
        Dim p As New System.Drawing.Point
        ' Places the balloon 16 pixels up and left of the cursor. It shows a tick for success and
        ' a cross for failure.
        p.X = System.Windows.Forms.Cursor.Position.X - 16
        p.Y = System.Windows.Forms.Cursor.Position.Y - 16
        boll.Location = p
        boll.AutoClose = True
        boll.AutoCloseTimeOut = 1
        boll.AlertAnimation = DevComponents.DotNetBar.eAlertAnimation.BottomToTop
        boll.AlertAnimationDuration = 100
        If result Then
            boll.BackgroundImage = My.Resources.tick
        Else
            boll.BackgroundImage = My.Resources.cross
        End If
        boll.Show(False)
    End Sub
End Class
