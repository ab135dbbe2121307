Public Class ShowTests
    ''' <summary>Two members, 1-2 up from the origin and 2-3 across; inertia 50 and 0.5 are out of the evaluation limits.</summary>
    Private Shared Function TwoMemberFrame(caption As String) As Host
        Dim host As New Host
        host.Press(caption, Answer.Reply("Yes"))
        host("I3") = 386.4
        host.Fill("C6", 1, 2, 2, 2, 1000, 50, 2, 0.1)
        host.Fill("C7", 2, 2, 3, 2, 1000, 0.5, 2, 0.1)
        host.Fill("C37", 0, 0, 0, 0, 0)
        host.Fill("C38", 0, 100)
        host.Fill("C39", 100, 100)
        Return host
    End Function

    <Theory>
    <InlineData("Static", "Static 2D Frame Model")>
    <InlineData("Modal", "Modal 2D Frame Model")>
    <InlineData("Harmonic Response", "2D Frame Model")>
    <InlineData("Transient Response", "2D Frame Model")>
    Public Sub ShowDrawsMembersFirstAndAppliesEvaluationLimits(caption As String, chart As String)
        Dim host = TwoMemberFrame(caption)
        host.Press("Show")
        Dim member1 = host.Chart(chart).SeriesCollection(1), member2 = host.Chart(chart).SeriesCollection(2)
        Assert.Equal({0.0, 0.0, 0.0}, member1.XValues)
        Assert.Equal({0.0, 50.0, 100.0}, member1.Values)
        Assert.Equal({0.0, 50.0, 100.0}, member2.XValues)
        Assert.Equal({100.0, 100.0, 100.0}, member2.Values)
        Assert.Equal({30000000.0, 30000000.0}, {host("G6"), host("G7")})
        Assert.Equal({10.0, 1.0}, {host("H6"), host("H7")})
    End Sub

    <Theory>
    <InlineData("Beam Module")>
    <InlineData(5.0)>
    Public Sub ShowSolveAndChartsOnUnknownTitleSaySo(title As Object)
        Dim host As New Host
        host("B3") = title
        host.Press("Solve", Answer.Reply("OK"), Answer.Reply("OK"))
        host.Press("Chart Result vs Position", Answer.Reply("OK"))
        host.Press("Chart Result vs Time", Answer.Reply("OK"))
        Assert.Equal({"2D Frame module title not recognized.  Please check.", "2D Frame module title not recognized.  Please check.",
                      "This charting option is only available for the harmonic and time history excitation solutions.",
                      "This charting is only available for the harmonic and time history excitation solutions."}, host.Messages)
    End Sub

    <Theory>
    <InlineData("Static")>
    <InlineData("Modal")>
    <InlineData("Harmonic Response")>
    <InlineData("Transient Response")>
    Public Sub ShowReportsZeroLengthElementAndTurnsScreenUpdatingBackOn(caption As String)
        Dim host = TwoMemberFrame(caption)
        host.Fill("C39", 0, 100)
        host.Press("Show", Answer.Reply("OK"))
        Assert.Equal("element length must be > 0", host.Messages.Last())
        Assert.True(host.App.ScreenUpdating)
    End Sub

    <Fact>
    Public Sub ShowReportsElementNodeNotInNodeTable()
        Dim host = TwoMemberFrame("Static")
        host("E7") = 9
        host.Press("Show", Answer.Reply("OK"))
        Assert.Equal("element node number not defined", host.Messages.Last())
    End Sub
End Class
