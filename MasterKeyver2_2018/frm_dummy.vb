''' <summary>
''' Stores the form's location in SharedVars.Pos on load; getPos closes the form and returns its
''' Location.
''' </summary>
Public Class frm_dummy
    Private Sub frm_dummy_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SharedVars.Pos = Me.Location
    End Sub
    Public Function getPos() As Point
        Me.Close()
        Return Me.Location
    End Function
End Class
