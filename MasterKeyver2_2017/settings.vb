Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

''' <summary>
''' With Manual transaction mode, Revit opens no transaction for this command. The dialog changes
''' only application settings.
''' </summary>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)> _
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)> _
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)> _
Public Class settings
    Implements Autodesk.Revit.UI.IExternalCommand
    ''' <summary>
    ''' Shows frm_settings modally and returns Succeeded once it closes, whichever button was used.
    ''' An exception while creating or showing the form returns Failed with its message.
    ''' </summary>
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Try
            Dim frm As New frm_settings
            frm.ShowDialog()
            Return Result.Succeeded
        Catch ex As Exception
            message = ex.Message
            Return Result.Failed
        End Try

    End Function
End Class
