''' <summary>
''' Tests two ribbon commands by calling their Execute methods directly. The settings test has its
''' Answer callback read the user name the form shows, type new values and press OK. It expects the
''' stored value to have been shown, the typed name and password to be saved, and a later Cancel to
''' leave the name unchanged. The pane test shows the pane first so that two runs hide it and then
''' show it again. It then points SharedVars.docPaneID at a fresh, unregistered id, which must give
''' Cancelled.
''' </summary>
Public Class CommandTests
    <Fact>
    Public Sub SettingsButton_SavesUserNameAndPassword_CancelKeepsThem()
        OpenDoc()
        Settings.sUserName = "old"
        Settings.sPassword = "old"
        Dim shownUser As String = Nothing
        Answer(Sub(f)
                   Dim frm = CType(f, MasterKeyver2_2017.frm_settings)
                   shownUser = frm.TextBox_UserName.Text
                   frm.TextBox_UserName.Text = "anna"
                   frm.TextBox_Password.Text = "secret"
                   frm.Button_OK.PerformClick()
               End Sub)
        Dim cmd As New MasterKeyver2_2017.settings
        Assert.Equal(Result.Succeeded, cmd.Execute(New ExternalCommandData(SharedVars.formapp), "", New ElementSet))
        ' The callback read this before overwriting the box, so it proves the form opened with the
        ' stored value.
        Assert.Equal("old", shownUser)
        Assert.Equal("anna", Settings.sUserName)
        Assert.Equal("secret", Settings.sPassword)

        Answer(Sub(f)
                   Dim frm = CType(f, MasterKeyver2_2017.frm_settings)
                   frm.TextBox_UserName.Text = "bob"
                   frm.Button_Cancel.PerformClick()
               End Sub)
        cmd.Execute(New ExternalCommandData(SharedVars.formapp), "", New ElementSet)
        Assert.Equal("anna", Settings.sUserName)
    End Sub

    <Fact>
    Public Sub MasterKeyButton_TogglesThePane()
        OpenDoc()
        Dim dockPane = Pane(SharedVars.formapp)
        dockPane.Show()
        Dim cmd As New MasterKeyver2_2017.ExtCmd_Show
        Dim data As New ExternalCommandData(SharedVars.formapp)
        Assert.Equal(Result.Succeeded, cmd.Execute(data, "", New ElementSet))
        Assert.False(dockPane.IsShown)
        cmd.Execute(data, "", New ElementSet)
        Assert.True(dockPane.IsShown)
        ' Without a registered pane the command is cancelled.
        SharedVars.docPaneID = New DockablePaneId(Guid.NewGuid)
        Assert.Equal(Result.Cancelled, cmd.Execute(data, "", New ElementSet))
    End Sub
End Class
