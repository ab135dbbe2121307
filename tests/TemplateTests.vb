Public Class TemplateTests
    <Theory>
    <InlineData("Static", "Static 2D Frame Module")>
    <InlineData("Modal", "Modal 2D Frame Module")>
    <InlineData("Harmonic Response", "Harmonic Excitation 2D Frame Module")>
    <InlineData("Transient Response", "Time History Excitation 2D Frame Module")>
    Public Sub TemplateLaidOutOnFreshSheet(caption As String, title As String)
        Dim host As New Host
        host.Press(caption, Answer.Reply("Yes"))
        Assert.Equal(title, host("B3"))
        Assert.NotNull(host("C5"))
        Assert.NotNull(host("C36"))
        Assert.NotNull(host.Sheet.Range("P3").Comment)
    End Sub

    <Fact>
    Public Sub ReusePromptCancelKeepsSheetNoClearsInput()
        Dim host As New Host
        host.Press("Static", Answer.Reply("Yes"))
        host("C6") = 1
        host.Press("Modal", Answer.Reply("Cancel"))
        Assert.Equal("Static 2D Frame Module", host("B3"))
        Assert.Equal(1.0, host("C6"))
        host.Press("Modal", Answer.Reply("No"))
        Assert.Equal("Modal 2D Frame Module", host("B3"))
        Assert.Null(host("C6"))
    End Sub
End Class
