' Modal dialog for adding or editing a key number and its text. A caller invokes editKN, which
' strips HTML font tags from the incoming values, fills the fields and then blocks in ShowDialog.
' While the dialog is open, key edits are checked case-insensitively against the supplied list of
' existing keys, and the WPF text box is reformatted as the user types. OK stores "key*text" in
' str, which editKN then returns.
Imports System.Windows
Imports System.Windows.Forms

Public Class frm_editKN

    ''' <summary>
    ''' Result returned by editKN; on a fresh form it stays Nothing unless OK succeeds.
    ''' </summary>
    Dim str As String = Nothing
    Dim kValue As New List(Of String)
    Dim uniqueNo As Boolean = True
    ''' <summary>
    ''' Key the dialog opened with; typing it back is accepted even if the existing-key list
    ''' contains it.
    ''' </summary>
    Dim orgonalKey As String = ""

    ''' <summary>
    ''' WPF text box, hosted in ElementHost_KetTxt by the constructor to get spell checking and
    ''' wrapping.
    ''' </summary>
    Dim Txtbox_Text As New System.Windows.Controls.TextBox

    Public Function editKN(ByVal knNumber As String, ByVal knText As String, ByVal ValList As List(Of String), ByVal frmTitleStr As String, cbiClause As Boolean, addKN As Boolean) As String
        Try
            ' For example, "<font color='blue'>K12</font>" becomes "K12". A Nothing argument makes
            ' Replace throw, and the empty catch lets the form open anyway.
            knNumber = knNumber.Replace("<font color='blue'>", "")
            knNumber = knNumber.Replace("<FONT COLOR='BLUE'>", "")

            knNumber = knNumber.Replace("<font color=" & Chr(34) & "#FC973D" & Chr(34) & ">", "")
            knNumber = knNumber.Replace("<FONT COLOR=" & Chr(34) & "#FC973D" & Chr(34) & ">", "")

            knNumber = knNumber.Replace("</font>", "")
            knNumber = knNumber.Replace("</FONT>", "")

            ' Text tags include the " - " separator, so "<font color='blue'> - Door</font>"
            ' becomes "Door".
            knText = knText.Replace("<font color='blue'> - ", "")
            knText = knText.Replace("<FONT COLOR='BLUE'> - ", "")

            knText = knText.Replace("<font color=" & Chr(34) & "#FC973D" & Chr(34) & "> - ", "")
            knText = knText.Replace("<FONT COLOR=" & Chr(34) & "#FC973D" & Chr(34) & "> - ", "")

            knText = knText.Replace("</font>", "")
            knText = knText.Replace("</FONT>", "")
        Catch ex As Exception

        End Try


        Me.Text = frmTitleStr
        kValue = ValList

        If addKN = True Then
            TextBox_Value.Text = ""
            Txtbox_Text.Text = ""

        Else
            TextBox_Value.Text = knNumber
            Txtbox_Text.Text = knText
        End If

        If cbiClause = True Then
            TextBox_Value.Enabled = False
        Else
            TextBox_Value.Enabled = True
        End If
        ' Set even in add mode, so the tag-stripped number passed in still skips the duplicate
        ' check.
        orgonalKey = knNumber

        AddHandler TextBox_Value.TextChanged, AddressOf TextBox_Value_TextChanged
        Me.ShowDialog()
        Return str
    End Function

    Private Sub Button_Cancel_Click(sender As Object, e As EventArgs) Handles Button_Cancel.Click
        Me.Close()
    End Sub

    Private Sub Button_OK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click

        ' An empty key keeps the dialog open, because str is set only on the success path.
        If TextBox_Value.Text = "" Then
            MsgBox("You must enter a value into the Key Number field.")

        Else

            str = TextBox_Value.Text & "*" & Txtbox_Text.Text

            Me.Close()
        End If

    End Sub

    Private Sub TextBox_Value_TextChanged(sender As Object, e As EventArgs)
        ' This match is case-sensitive while the scan below ignores case, so "k12" is rejected
        ' against an existing "K12" unless the opening key was exactly "k12".
        If TextBox_Value.Text = orgonalKey Then
            TextBox_Value.BackColor = System.Drawing.Color.White
            Label_error.Visible = False
            CheckBox1.Visible = False
            uniqueNo = True
            Button_OK.Enabled = True
            Exit Sub
        End If

        For Each Val As String In kValue
            If TextBox_Value.Text.ToLower = Val.ToLower Then
                TextBox_Value.BackColor = System.Drawing.Color.Red
                Label_error.Visible = True
                CheckBox1.Visible = False
                uniqueNo = False
                Button_OK.Enabled = False
                Exit Sub
            End If

        Next

        TextBox_Value.BackColor = System.Drawing.Color.White
        Label_error.Visible = False
        CheckBox1.Visible = False
        uniqueNo = True
        Button_OK.Enabled = True


    End Sub

    Private Sub frm_editKN_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub TextBox_text_TextChanged(sender As Object, e As EventArgs)
        If CheckBox1.Checked = False Then
            ' The handler is detached because assigning Text raises TextChanged again and would
            ' re-enter it. Caret and selection are saved first because replacing Text resets them.
            RemoveHandler Txtbox_Text.TextChanged, AddressOf TextBox_text_TextChanged
            Dim selInt As Integer = Txtbox_Text.SelectionStart
            Dim SellenINT As Integer = Txtbox_Text.SelectionLength

            Txtbox_Text.Text = txtFormater(Txtbox_Text.Text)
            Txtbox_Text.SelectionStart = selInt
            Txtbox_Text.SelectionLength = SellenINT

            Txtbox_Text.ToolTip = Txtbox_Text.Text
            AddHandler Txtbox_Text.TextChanged, AddressOf TextBox_text_TextChanged
        End If
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        AddHandler Txtbox_Text.TextChanged, AddressOf TextBox_text_TextChanged
        Txtbox_Text.SpellCheck.IsEnabled = True '<-- Somehow this is turning on the spell check.
        Txtbox_Text.AcceptsReturn = True
        Txtbox_Text.TextWrapping = TextWrapping.Wrap
        Txtbox_Text.VerticalScrollBarVisibility = System.Windows.Controls.ScrollBarVisibility.Auto
        Txtbox_Text.VerticalAlignment = VerticalAlignment.Top


        ElementHost_KetTxt.Child = Txtbox_Text

        Txtbox_Text.ToolTip = Txtbox_Text.Text

    End Sub

End Class
