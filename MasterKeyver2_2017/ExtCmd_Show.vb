''' <summary>
''' An external command that the host runs with manual transactions and without journaled command
''' data. Execute looks up the pane under the shared id in SharedVars and flips its visibility. It
''' needs no transaction because it changes no document.
''' </summary>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)> _
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)> _
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)> _
Public Class ExtCmd_Show
    Implements Autodesk.Revit.UI.IExternalCommand
    ''' <summary>
    ''' Shows the MasterKey pane when it is hidden and hides it when it is shown.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Try
            Dim dockpanel As DockablePane = commandData.Application.GetDockablePane(SharedVars.docPaneID)
            If dockpanel.IsShown Then
                dockpanel.Hide()
            Else
                dockpanel.Show()
            End If
            Return Result.Succeeded
        Catch ex As Exception
            ' Any exception ends the command as Cancelled instead of Failed, and message is never
            ' set.
            Return Result.Cancelled
        End Try
    End Function
End Class
