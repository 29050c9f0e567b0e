Imports Microsoft.Win32
Imports System.IO
Imports Autodesk.Revit.DB

Public Class frm_UpgradeFromVer1Warning
    ''' <summary>
    ''' Closing with the title-bar close button leaves this False, so that also counts as cancel.
    ''' </summary>
    Dim returnRes As Boolean = False 'return for cancellation initialized as cancel
    Private Sub frm_UpgradeFromVer1Warning_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' This function's can be used to show the form in a modal fashion. An easier implementation rather than shiuowing the form in its classic way.
    ''' </summary>
    ''' <returns></returns>
    Public Function run() As Boolean
        ' Blocks until the form closes; the result is whatever the last button click set.
        Me.ShowDialog()
        Return returnRes
    End Function
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        returnRes = False
        Me.Close()
    End Sub

    Private Sub Btn_Connect2MK2_Click(sender As Object, e As EventArgs) Handles Btn_Connect2MK2.Click
        returnRes = True
        Me.Close()
    End Sub

    Private Sub Btn_Backup_Click(sender As Object, e As EventArgs) Handles Btn_Backup.Click
        Dim exportFile As New SaveFileDialog 'we initialize the savefie dialog
        exportFile.Filter = "Txt Files (*.txt)|*.txt"
        exportFile.Title = "Select Path and name to Export Keynote File."
        Dim fRes As Boolean = exportFile.ShowDialog
        Dim flpath As String = Nothing 'path of the selected file 
        If fRes Then 'if the user decided to select a file from the window rather than canceling it
            flpath = exportFile.FileName 'we set the value to the selected path
            ' Lower-casing first means ".TXT" is also accepted and not given a second extension.
            If Not flpath.ToLower.EndsWith(".txt") Then 'in case that the user forgot to add the extension
                flpath = flpath & ".txt" ' we add the extension to it ourselves
            End If
        Else
            Exit Sub
        End If
        Dim txtfile As New System.IO.StreamWriter(flpath, False) 'we initialize our text file from the flpath location and we set the value not to append data but rather to overwrite data
        Dim keynoteTable As KeynoteTable = KeynoteTable.GetKeynoteTable(SharedCode.cDoc) 'we initialize the keynote table
        Dim keynoteEntries As KeynoteEntries = keynoteTable.GetKeyBasedTreeEntries() 'and then the keynote entries
        For Each element As KeynoteEntry In keynoteEntries 'for all the keynote entries
            ' One line per entry: key, text and parent key, separated by tabs.
            txtfile.WriteLine(element.Key & vbTab & element.KeynoteText & vbTab & element.ParentKey) 'we write to the file
        Next
        txtfile.Close() 'we close the text file
        ' Opens the exported file in the shell's default program for .txt files so the user can
        ' check it.
        System.Diagnostics.Process.Start(flpath) 'and we start the text file application
    End Sub
End Class
