' Modal dialog that collects a name and an email address; getEmailcredentials blocks until it
' closes and returns "name*email".
Imports System.Windows.Forms

Public Class frm_email


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If TextBox1.Text = "" Then
            MsgBox("Name feild must be entered.")
        ElseIf TextBox2.Text = "" Then
            MsgBox("Email feild must be entered.")
        Else
            Me.Close()
        End If

    End Sub

    Public Function getEmailcredentials() As String
        ShowDialog()
        Return TextBox1.Text & "*" & TextBox2.Text
    End Function

End Class
