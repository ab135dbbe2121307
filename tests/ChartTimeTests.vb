Public Class ChartTimeTests
    ''' <summary>Picks segment 1 and its last point (the tip) in the dialog, ticks these charts, OK.</summary>
    Private Shared Function Pick(form As String, ParamArray charts() As String) As Answer
        Return Answer.Dialog(form, Sub(f)
                                       Answer.Ctl(Of ComboBox)(f, "ComboBox1").SelectedIndex = 0
                                       Answer.Ctl(Of ComboBox)(f, "ComboBox2").SelectedIndex = 10
                                       Answer.Tick(f, charts)
                                       Answer.Click(f, "OK")
                                   End Sub)
    End Function

    ''' <summary>
    ''' The cantilever of TimeHistoryTests solved, mode 1: 200 steps of 0.001, every 10th (or
    ''' stride-th) written, 21 blocks; under its step load, or on a harmonic sheet under Py = -100 at 5 Hz.
    ''' </summary>
    Friend Shared Function Solved(Optional harmonic As Boolean = False, Optional stride As Integer = 10) As Host
        Dim host = TimeHistoryTests.Cantilever(1, 0.001, 0.2, stride)
        If harmonic Then
            host.Press("Harmonic Response", Answer.Reply("Yes"))
            host("O38") = 5.0
        End If
        TimeHistoryTests.Solve(host, "CheckBox3")
        Assert.EndsWith("Solution Complete", host.Messages.Last())
        Return host
    End Function

    ''' <summary>Stride 7 writes 29 blocks; 200 / 7 rounds up to 29, and all but the last two are charted.</summary>
    <Theory>
    <InlineData(False, 10, 19)>
    <InlineData(True, 10, 19)>
    <InlineData(False, 7, 28)>
    Public Sub ChartsHoldThePickedPointsRowsOverTime(harmonic As Boolean, stride As Integer, points As Integer)
        Dim host = Solved(harmonic, stride)
        host.Press("Chart Result vs Time", Pick("FrameCharts2", "CheckBox2", "CheckBox4"))
        ' One point per block at its time, but for the last two blocks.
        For Each c In {New With {.Name = "Y-Deflection 2D Frame", .Col = "J"}, New With {.Name = "Moment 2D Frame", .Col = "K"}}
            Dim s = host.Chart(c.Name).SeriesCollection(1)
            Dim x = CType(s.XValues, Double()), v = CType(s.Values, Double())
            Assert.Equal(points, v.Length)
            For j = 0 To points - 1
                Assert.Equal(CDbl(host("E" & (78 + 11 * j))), x(j), 9)
                Assert.Equal(host(c.Col & (88 + 11 * j)), v(j))
            Next
            Assert.NotEqual(0.0, v(5))
        Next
        ' Only the ticked charts, beside the frame model that Show drew.
        Assert.Equal(3, CInt(host.Sheet.ChartObjects().Count))
    End Sub

    ''' <summary>Chart Result vs Time's dialog, or the one of the charts drawn in series of ten.</summary>
    Private Shared Sub Open(host As Host, inTens As Boolean, ParamArray answers() As Answer)
        If inTens Then host.Invoke("ShowFrameCharts22DialogBox", {}, answers) Else host.Press("Chart Result vs Time", answers)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub NoPointPickedDrawsNoChart(inTens As Boolean)
        ' The cantilever moved off the origin, so the point not picked (read as 0, 0) matches no row.
        Dim host = TimeHistoryTests.Cantilever(1, 0.001, 0.2, 10)
        host("C37") = 10.0 : host("C38") = 110.0
        TimeHistoryTests.Solve(host, "CheckBox3")
        Open(host, inTens, Answer.Dialog(If(inTens, "FrameCharts22", "FrameCharts2"), Sub(f)
                                                                                         Answer.Tick(f, "CheckBox2")
                                                                                         Answer.Click(f, "OK")
                                                                                     End Sub))
        Assert.Equal(1, CInt(host.Sheet.ChartObjects().Count))
        Assert.True(host.App.ScreenUpdating)
    End Sub

    ''' <summary>A zero time step in K3 leaves no step count: Input Error, and the screen updates again.</summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub ZeroTimeStepIsAnInputError(inTens As Boolean)
        Dim host = Solved()
        host("K3") = 0.0
        ' Series of ten count the steps before the dialog opens, the other after it closes.
        If inTens Then Open(host, True, Answer.Reply("OK")) Else Open(host, False, Pick("FrameCharts2", "CheckBox2"), Answer.Reply("OK"))
        Assert.Equal("Input Error", host.Messages.Last())
        Assert.True(host.App.ScreenUpdating)
    End Sub

    <Fact>
    Public Sub SeriesOfTenPointsJoinEndToEnd()
        Dim host = Solved()
        host.Invoke("ShowFrameCharts22DialogBox", {}, Pick("FrameCharts22", "CheckBox2"))
        ' 20 blocks in two series; point 0 of each repeats the point before (the first its own).
        Dim chart = host.Chart("Y-Deflection 2D Frame")
        Assert.Equal(2, CInt(chart.SeriesCollection.Count))
        For i = 1 To 2
            Dim x = CType(chart.SeriesCollection(i).XValues, Single()), v = CType(chart.SeriesCollection(i).Values, Single())
            For p = 0 To 10
                Dim j = Math.Max(10 * (i - 1) + p - 1, 0)
                Assert.Equal(CSng(host("E" & (78 + 11 * j))), x(p), 5)
                Assert.Equal(CSng(host("J" & (88 + 11 * j))), v(p))
            Next
        Next
    End Sub
End Class
