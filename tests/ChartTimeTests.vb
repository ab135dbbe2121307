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
    ''' The cantilever of TimeHistoryTests solved, mode 1: 200 steps of 0.001, every 10th written,
    ''' 21 blocks; under its step load, or on a harmonic sheet under Py = -100 at 5 Hz.
    ''' </summary>
    Friend Shared Function Solved(Optional harmonic As Boolean = False) As Host
        Dim host = TimeHistoryTests.Cantilever(1, 0.001, 0.2, 10)
        If harmonic Then
            host.Press("Harmonic Response", Answer.Reply("Yes"))
            host("O38") = 5.0
        End If
        TimeHistoryTests.Solve(host, "CheckBox3")
        Assert.EndsWith("Solution Complete", host.Messages.Last())
        Return host
    End Function

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub ChartsHoldThePickedPointsRowsOverTime(harmonic As Boolean)
        Dim host = Solved(harmonic)
        host.Press("Chart Result vs Time", Pick("FrameCharts2", "CheckBox2", "CheckBox4"))
        ' One point per block at its time, but for the last two of the 21 blocks.
        For Each c In {New With {.Name = "Y-Deflection 2D Frame", .Col = "J"}, New With {.Name = "Moment 2D Frame", .Col = "K"}}
            Dim s = host.Chart(c.Name).SeriesCollection(1)
            Dim x = CType(s.XValues, Double()), v = CType(s.Values, Double())
            Assert.Equal(19, v.Length)
            For j = 0 To 18
                Assert.Equal(CDbl(host("E" & (78 + 11 * j))), x(j), 9)
                Assert.Equal(host(c.Col & (88 + 11 * j)), v(j))
            Next
            Assert.NotEqual(0.0, v(5))
        Next
        ' Only the ticked charts, beside the frame model that Show drew.
        Assert.Equal(3, CInt(host.Sheet.ChartObjects().Count))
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
