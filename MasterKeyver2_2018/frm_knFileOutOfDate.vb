' Dismisses the KN-file out-of-date notice. The button re-reads the KN file's path and last write
' time for the shared document, clears the out-of-date flag, sets the shared handler to
' "PostCommand", raises the shared event and closes the form.
Imports System.IO


Public Class frm_knFileOutOfDate

    Private Sub frm_knFileOutOfDate_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed


    End Sub


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        SharedVars.notificationDiaShowing = False
        ' Any exception from the path lookup or time read is swallowed, so the command is still
        ' raised and the form still closes.
        Try
            SharedVars.docKNPathLoc = getKNFilePath(SharedVars.formdoc.PathName)
            If SharedVars.docKNPathLoc <> "" Then
                SharedVars.docKNTime = File.GetLastWriteTime(SharedVars.docKNPathLoc).ToLongTimeString
                SharedVars.KNFileOutOfDate = False
            End If


        Catch ex As Exception


        End Try

        SharedVars.handler.bttonClick = "PostCommand"
        SharedVars.ExEvent.Raise()
        Me.Close()
    End Sub

    Private Sub frm_knFileOutOfDate_CloseButtonClick(sender As Object, e As EventArgs) Handles Me.CloseButtonClick
        Me.Close()
    End Sub
End Class
