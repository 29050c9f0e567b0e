''' <summary>
''' An element of the document that holds MasterKey keynote data.
''' </summary>
Public Class MKRevitElement
    Public ElementID As ElementId
    Public KeynoteClauseGUID As String
    Public KeynoteNo As String
    Public OwnerName As String
End Class
