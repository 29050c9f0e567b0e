Public Class Smoke
    <Fact>
    Public Sub Formats()
        Assert.Equal("Abc", SharedCode.txtFormater("abc"))
        Assert.Equal(0, SharedVars.kn_CurrentDoc.Count)
    End Sub
End Class
