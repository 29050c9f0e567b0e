''' <summary>
''' Drives four forms, some through callbacks passed to Answer, and checks what each leaves behind.
''' In the email test OK is clicked twice with one field empty. Each click must capture a message
''' through Dismiss and leave the form visible. Then both fields are filled, and getEmailcredentials
''' must join name and email with an asterisk. The out-of-date test starts from an expired
''' NotificationTime and picks the third combo entry. The upgrade warning maps its two buttons to
''' True and False, and the dummy form hides itself and reports SharedVars.Pos.
''' </summary>
Public Class DialogTests
    <Fact>
    Public Sub Email_RefusesEmptyFieldsThenReturnsNameAndEmail()
        Dim messages As New List(Of String)
        Answer(Sub(f)
                   Dim frm = CType(f, frm_email)
                   For Each entry In {({"", "a@b.c"}), ({"Anna", ""})}
                       frm.TextBox1.Text = entry(0)
                       frm.TextBox2.Text = entry(1)
                       ' Dismiss is set up before the click, and shown() is read after it, so each
                       ' message is tied to one of the two empty-field entries.
                       Dim shown = Dismiss()
                       frm.Button1.PerformClick()
                       messages.Add(shown())
                       Assert.True(frm.Visible)
                   Next
                   frm.TextBox2.Text = "a@b.c"
                   frm.Button1.PerformClick()
               End Sub)
        Assert.Equal("Anna*a@b.c", New frm_email().getEmailcredentials())
        Assert.Equal(2, messages.Count)
        Assert.All(messages, Sub(m) Assert.NotNull(m))
    End Sub

    <Fact>
    Public Sub OutOfDate2_SetsTheDismissalPeriod_AndStaysHiddenUntilItEnds()
        SharedVars.NotificationTime = Now.AddMinutes(-1)
        Dim selected = -1
        Answer(Sub(f)
                   Dim frm = CType(f, frm_knFileOutOfDate2)
                   selected = frm.ComboBox1.SelectedIndex
                   frm.ComboBox1.SelectedIndex = 2
                   frm.Close()
               End Sub)
        Call New frm_knFileOutOfDate2().ShowDialog()
        ' Index 0 is the entry selected when the form opens.
        Assert.Equal(0, selected)
        ' Index 2 must give a period of about thirty minutes, checked as Now plus 29 to 31
        ' minutes.
        Assert.InRange(SharedVars.NotificationTime, Now.AddMinutes(29), Now.AddMinutes(31))
        ' Within the period it closes as it loads, and the period stays.
        Dim until = SharedVars.NotificationTime
        Dim frm2 As New frm_knFileOutOfDate2
        frm2.Show()
        Assert.False(frm2.Visible)
        Assert.Equal(until, SharedVars.NotificationTime)
    End Sub

    <Fact>
    Public Sub UpgradeWarning_ConnectGivesTrue_CancelGivesFalse()
        Answer(Sub(f) CType(f, frm_UpgradeFromVer1Warning).Btn_Connect2MK2.PerformClick())
        Assert.True(New frm_UpgradeFromVer1Warning().run())
        Answer(Sub(f) CType(f, frm_UpgradeFromVer1Warning).Button1.PerformClick())
        Assert.False(New frm_UpgradeFromVer1Warning().run())
    End Sub

    <Fact>
    Public Sub Dummy_GivesItsPosition()
        Dim frm As New frm_dummy
        frm.Show()
        Dim loaded = SharedVars.Pos
        Assert.Equal(loaded, frm.getPos())
        Assert.False(frm.Visible)
    End Sub
End Class
