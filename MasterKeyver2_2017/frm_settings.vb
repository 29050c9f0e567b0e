''' <summary>
''' Edits the user name and password kept in the user settings. Load copies the saved values into
''' the text boxes, OK writes them back and saves before closing, and Cancel closes without saving.
''' </summary>
Public Class frm_settings
    Private Sub frm_settings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TextBox_UserName.Text = My.Settings.sUserName
        TextBox_Password.Text = My.Settings.sPassword
    End Sub

    Private Sub Button_OK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        My.Settings.sUserName = TextBox_UserName.Text
        My.Settings.sPassword = TextBox_Password.Text
        My.Settings.Save()
        Me.Close()
    End Sub

    Private Sub Button_Cancel_Click(sender As Object, e As EventArgs) Handles Button_Cancel.Click
        Me.Close()
    End Sub
End Class
