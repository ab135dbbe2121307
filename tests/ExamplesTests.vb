Public Class ExamplesTests
    <Theory>
    <InlineData("RadioButton1", "Static 2D Frame Module", "B68", False)>
    <InlineData("RadioButton2", "Modal 2D Frame Module", "F68", False)>
    <InlineData("RadioButton3", "Harmonic Excitation 2D Frame Module", "F78", True)>
    <InlineData("RadioButton4", "Time History Excitation 2D Frame Module", "F78", True)>
    Public Sub ExampleLaidOutShownAndSolved(choice As String, title As String, result As String, asksModes As Boolean)
        Dim host As New Host
        Dim answers As New List(Of Answer) From {
            Answer.Dialog("Examples", Sub(f)
                                          Answer.Ctl(Of RadioButton)(f, choice).Checked = True
                                          Answer.Click(f, "OK")
                                      End Sub), Answer.Reply("Yes")}
        If asksModes Then answers.Add(Answer.Dialog("pModes", Sub(f)
                                                               Answer.Tick(f, "CheckBox3")
                                                               Answer.Click(f, "OK")
                                                           End Sub))
        answers.Add(Answer.Reply("OK"))
        host.Press("2D Frame", answers.ToArray())
        Assert.Equal(title, host("B3"))
        Assert.EndsWith("Solution Complete", host.Messages.Last())
        Assert.NotNull(host(result))
    End Sub

    <Fact>
    Public Sub ExamplesOnTimeHistorySheetAskBeforeClearing()
        Dim host As New Host
        host.Press("Transient Response", Answer.Reply("Yes"))
        host.Press("2D Frame", Answer.Reply("No"))
        Assert.StartsWith("2D Frame module already loaded.", host.Messages.Last())
        Assert.Equal("Time History Excitation 2D Frame Module", host("B3"))
    End Sub
End Class
