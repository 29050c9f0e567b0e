Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Public Class ExtEvent_getCurrentDocKN
    Implements IExternalEventHandler
    '    ' This method will get run when the external event is raised
    Public Sub Execute(ByVal app As UIApplication) Implements IExternalEventHandler.Execute
        SharedVars.kn_CurrentDoc.Clear()
        SharedVars.kn_CurrentDoc = SharedCode.get_KN_CurrentDoc()
        SharedVars.SharedBol = False
    End Sub

    Public Function GetName() As String Implements IExternalEventHandler.GetName
        GetName = GetName

    End Function
End Class
