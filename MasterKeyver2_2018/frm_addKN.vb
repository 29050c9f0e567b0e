' Dialog that asks for a key number, a descriptive text and a combo box choice, and returns them
' as one string. The caller passes existing entries to addKN, which shows the form modally. As the
' key number changes, it is checked against those entries, and OK is disabled while it is a
' duplicate. The text box is a WPF control hosted in the form. While CheckBox1 is unchecked, its
' text is rewritten by SharedCode.txtFormater as the user types.
Imports System.Windows.Forms
Imports System.Xml.XPath
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.UI.Events
Imports Autodesk.Revit.DB.Events
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.ApplicationServices
Imports System.Collections.Generic
Imports MasterKeyver2_2018.SharedCode
Imports System.Windows.Forms.ComboBox

#Region "Form"
Public Class frm_addKN
    ''' <summary>
    ''' Stays Nothing unless OK succeeds, so addKN returns Nothing when the dialog is cancelled or
    ''' closed.
    ''' </summary>
    Dim str As String = Nothing
    Public Function addKN(ByVal ValList As List(Of String)) As String
        kValue = ValList
        ComboBox1.SelectedIndex = 0
        AddHandler TextBox_Value.TextChanged, AddressOf TextBox_Value_TextChanged
        ' Blocks until the form closes; str is read only after that.
        Me.ShowDialog()
        Return str
    End Function

    Private Sub Button_Cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Cancel.Click
        Me.Close()
    End Sub

    Private Sub Button_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_OK.Click
        If TextBox_Value.Text = "" Then
            MsgBox("You must enter a value into the Key Number field.")
        Else
            ' Example: key "A1", text "Front door" and index 2 give "A1*Front door*2".
            str = TextBox_Value.Text & "*" & Txtbox_Text.Text & "*" & ComboBox1.SelectedIndex.ToString
            Me.Close()
        End If

    End Sub
    ''' <summary>
    ''' Each entry is tab-separated, and only the part before the first tab is compared with the
    ''' typed key.
    ''' </summary>
    Dim kValue As New List(Of String)
    Dim uniqueNo As Boolean = True
    Dim orgonalKey As String = ""
    Private Sub TextBox_Value_TextChanged(sender As Object, e As EventArgs)
        ' A key equal to orgonalKey counts as unique, so an entry is not flagged against its own
        ' key.
        If TextBox_Value.Text = orgonalKey Then  ' THis allows it to work when Duplecateing
            TextBox_Value.BackColor = System.Drawing.Color.White
            Label_error.Visible = False


            CheckBox1.Visible = True

            uniqueNo = True
            Button_OK.Enabled = True
        Else
            For Each Kv As String In kValue

                Dim test() As String = Split(Kv, vbTab)

                ' The comparison is exact and case-sensitive. The first match marks a duplicate
                ' and exits, and OK stays disabled until the text changes again.
                If TextBox_Value.Text = test(0) Then
                    TextBox_Value.BackColor = System.Drawing.Color.Red

                    CheckBox1.Visible = False

                    Label_error.Visible = True
                    uniqueNo = False

                    Button_OK.Enabled = False
                    Exit Sub
                End If
            Next
            TextBox_Value.BackColor = System.Drawing.Color.White
            Label_error.Visible = False

            CheckBox1.Visible = True

            uniqueNo = True
            Button_OK.Enabled = True
        End If

    End Sub
    Private Sub frm_addKN_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' A WPF TextBox is used because it offers spell checking, which a WinForms TextBox does not.
    ''' </summary>
    Dim Txtbox_Text As New System.Windows.Controls.TextBox
    Public Sub New()
        InitializeComponent()
        Txtbox_Text.TextWrapping = System.Windows.TextWrapping.Wrap
        Txtbox_Text.AcceptsReturn = False
        Txtbox_Text.VerticalScrollBarVisibility = System.Windows.Controls.ScrollBarVisibility.Auto


        AddHandler Txtbox_Text.TextChanged, AddressOf TextBox_text_TextChanged

        Txtbox_Text.SpellCheck.IsEnabled = True
        Txtbox_Text.Height = 20
        Txtbox_Text.VerticalAlignment = System.Windows.VerticalAlignment.Center

        ElementHost_KetTxt.Child = Txtbox_Text
    End Sub
    Private Sub TextBox_text_TextChanged(sender As Object, e As EventArgs)
        If Not CheckBox1.Checked Then
            ' Detached so that assigning Text does not raise TextChanged again and recurse.
            RemoveHandler Txtbox_Text.TextChanged, AddressOf TextBox_text_TextChanged
            ' Setting Text resets the caret, so the selection is saved and restored by position.
            ' It can land elsewhere if formatting changes the text's length.
            Dim Start As Integer = Txtbox_Text.SelectionStart
            Dim length As Integer = Txtbox_Text.SelectionLength
            Txtbox_Text.Text = SharedCode.txtFormater(Txtbox_Text.Text)
            Txtbox_Text.SelectionStart = Start
            Txtbox_Text.SelectionLength = length
            Txtbox_Text.ToolTip = Txtbox_Text.Text
            AddHandler Txtbox_Text.TextChanged, AddressOf TextBox_text_TextChanged
        End If
    End Sub

End Class

#End Region
