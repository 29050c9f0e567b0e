' Shows the same out-of-date notice with a snooze choice. On load, the form closes at once unless
' the shared notification time has passed. On close, the combo box choice sets the next time the
' notice may show. The button does the same KN refresh, "PostCommand" raise and close as
' frm_knFileOutOfDate.
Imports System.IO


Public Class frm_knFileOutOfDate2

    Private Sub frm_knFileOutOfDate2_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Any other index, such as -1 when nothing is selected, leaves NotificationTime unchanged.
        If ComboBox1.SelectedIndex = 0 Then
            SharedVars.NotificationTime = Now
        ElseIf ComboBox1.SelectedIndex = 1 Then
            SharedVars.NotificationTime = Now.AddMinutes(15)
        ElseIf ComboBox1.SelectedIndex = 2 Then
            SharedVars.NotificationTime = Now.AddMinutes(30)
        ElseIf ComboBox1.SelectedIndex = 3 Then
            SharedVars.NotificationTime = Now.AddHours(1)
        ElseIf ComboBox1.SelectedIndex = 4 Then
            SharedVars.NotificationTime = Now.AddHours(2)
        ElseIf ComboBox1.SelectedIndex = 5 Then
            SharedVars.NotificationTime = Now.AddHours(5)
        ElseIf ComboBox1.SelectedIndex = 6 Then
            SharedVars.NotificationTime = Now.AddDays(5)
        End If

    End Sub


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        SharedVars.notificationDiaShowing = False
        ' No Try here, so a failing lookup or time read skips the raise and close.
        SharedVars.docKNPathLoc = getKNFilePath(SharedVars.formdoc.PathName)
        If SharedVars.docKNPathLoc <> "" Then
            SharedVars.docKNTime = File.GetLastWriteTime(SharedVars.docKNPathLoc).ToLongTimeString
            SharedVars.KNFileOutOfDate = False
        End If
        SharedVars.handler.bttonClick = "PostCommand"
        SharedVars.ExEvent.Raise()
        Me.Close()
    End Sub

    Private Sub frm_knFileOutOfDate2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Example: a 30-minute snooze chosen at 10:00 sets 10:30, so a load at 10:20 closes at
        ' once and a load at 10:31 shows with index 0.
        If Now > SharedVars.NotificationTime Then
            ComboBox1.SelectedIndex = 0
        Else
            ' Closing here still runs FormClosing, which reads whatever index is selected at that
            ' point.
            Me.Close()
        End If
    End Sub

    Private Sub frm_knFileOutOfDate2_CloseButtonClick(sender As Object, e As EventArgs) Handles Me.CloseButtonClick
        Me.Close()
    End Sub
End Class
