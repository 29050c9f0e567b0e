Public Module shared_Error
    ''' <summary>
    ''' Logs the exception and shows its message.
    ''' </summary>
    Public Sub errorReport(ByVal ex As Exception)
        SharedCode.Logger(ex.ToString)
        MsgBox(ex.Message, MsgBoxStyle.Exclamation, "MasterKey Error")
    End Sub
End Module
