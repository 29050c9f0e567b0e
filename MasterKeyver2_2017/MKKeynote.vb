''' <summary>
''' One keynote, of the document's keynote table or of the NextGen2 server.
''' </summary>
Public Class MKKeynote
    Public KeynoteNo As String = ""
    Public KeynoteText As String = ""
    Public KeynoteParant As String = ""
    Public KeynoteGUID As String = ""
    Public KeynoteStatus As String = ""
    Public KeynoteDeleted As Boolean = False
End Class
