Public Module setupUpdater
    ''' <summary>
    ''' Creates the handler and the external event that the dialogs raise.
    ''' </summary>
    Public Sub setUpUpdater()
        SharedVars.handler = New ExtEvent
        SharedVars.ExEvent = ExternalEvent.Create(SharedVars.handler)
    End Sub
End Module
