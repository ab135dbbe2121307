Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Draws the results of one output time against the distance along the frame, one scatter
    ''' chart per quantity ticked in the FrameCharts dialog and one series per element. Checks,
    ''' chart size, placement, formatting and the final move of the view follow
    ''' ShowFrameCharts2DialogBox.
    ''' </summary>
    Sub ShowFrameChartsDialogBox()
        Dim ii, kk, jj, nn, ll, q As Integer
        Dim FirstRow As Integer
        Dim SumWidth, SumWidth2, SumWidth3 As Double
        Dim FrameChartsForm As FrameCharts
        Dim Msg As String
        Dim Style As MsgBoxStyle
        Dim Title As String
        Dim Response As MsgBoxResult
        Dim ChannelWidth As Integer
        Dim ChannelHeight As Integer
        Dim ChartTop As Integer
        Dim ChartLeft As Integer
        Dim TopOffset As Integer
        Dim Distance() As Double
        Dim Rng1 As Excel.Range
        Dim myAxis As Excel.Axis
        ' Chart names, title words and result columns (I to O) of the eight quantities, in the
        ' order of CheckBox1-8. Total deflection (column 0) is worked out from del x and del y.
        Dim ChartNames() As String = {"2D Frame X Deflections", "2D Frame Y Deflections", "2D Frame Total Deflections", "2D Frame Moment", "2D Frame Shear", "2D Frame Axial", "2D Frame Top Stress", "2D Frame Bottom Stress"}
        Dim Labels() As String = {"X-Deflection", "Y-Deflection", "Total Deflection", "Moment", "Shear", "Axial Force", "Top Stress", "Bottom Stress"}
        Dim Columns() As Integer = {9, 10, 0, 11, 12, 13, 14, 15}
        FrameChartsForm = New FrameCharts
        Dim Boxes() As CheckBox = {FrameChartsForm.CheckBox1, FrameChartsForm.CheckBox2, FrameChartsForm.CheckBox3, FrameChartsForm.CheckBox4, FrameChartsForm.CheckBox5, FrameChartsForm.CheckBox6, FrameChartsForm.CheckBox7, FrameChartsForm.CheckBox8}

        On Error GoTo VariableError
        Dim ws As Excel.Worksheet = ExcelApp.ActiveSheet
        Rng1 = ws.Range("A1")

        If Rng1.Cells(3, 2).Value = "Harmonic Excitation 2D Frame Module" Then
        Else

            If Rng1.Cells(3, 2).Value = "Time History Excitation 2D Frame Module" Then
            Else
                Msg = "Harmonic or Time History Excitation 2D Frame Module template needs to be loaded."
                Style = vbOKOnly
                Title = "2D Frame"
                Response = MsgBox(Msg, Style, Title)
                GoTo 100
            End If
        End If

        ExcelApp.ScreenUpdating = False

        ii = 0
        Do Until IsNothing(Rng1.Cells(6 + ii, 3).Value) = True
            ii = ii + 1
        Loop
        q = ii

        ' Output step kk is the block of 11 * q rows from row 78 + kk * 11 * q, its time in
        ' column E of the block's first row. The list ends at the first blank time.
        kk = 0
        Do Until q = 0 OrElse IsNothing(Rng1.Cells(78 + kk * 11 * q, 5).Value)
            FrameChartsForm.ComboBox1.Items.Add(Rng1.Cells(78 + kk * 11 * q, 5).Value)
            kk = kk + 1
        Loop
        ' With no results there is no time to select, and this raises the Input Error.
        FrameChartsForm.ComboBox1.SelectedIndex = 0

        FrameChartsForm.ShowDialog()

        If FrameChartsForm.CheckBox9.Checked = True Then
        Else : GoTo 100
        End If

        ' Row FirstRow + ll is row ll (1 to 11 * q) of the chosen block.
        FirstRow = 77 + FrameChartsForm.ComboBox1.SelectedIndex * 11 * q

        ' Distance along the frame at each row: the elements follow one another in table order,
        ' each one's 11 rows adding the lengths between their x, y points.
        ReDim Distance(11 * q)
        For ll = 2 To 11 * q
            Distance(ll) = Distance(ll - 1)
            If (ll - 1) Mod 11 <> 0 Then
                Distance(ll) = Distance(ll) + Math.Sqrt((Rng1.Cells(FirstRow + ll, 7).Value - Rng1.Cells(FirstRow + ll - 1, 7).Value) ^ 2 + (Rng1.Cells(FirstRow + ll, 8).Value - Rng1.Cells(FirstRow + ll - 1, 8).Value) ^ 2)
            End If
        Next

        ChannelWidth = 400
        ChannelHeight = 200
        ChartTop = 50
        ChartLeft = 0
        TopOffset = 0
        SumWidth = 0
        For kk = 1 To 14
            SumWidth = SumWidth + Rng1(1, kk).Width
        Next

        For nn = 0 To 7
            If Boxes(nn).Checked = True Then

                ChartLeft = ChartLeft + 50
                TopOffset = TopOffset + 50

                On Error Resume Next
                ws.ChartObjects(ChartNames(nn)).Delete()

                Dim objChreports As Excel.ChartObject = ws.ChartObjects.Add(SumWidth + ChartLeft, ChartTop + TopOffset, ChannelWidth, ChannelHeight)
                Dim objChdeter As Excel.Chart = objChreports.Chart
                objChdeter.Parent.Name = ChartNames(nn)

                On Error GoTo VariableError
                For jj = 1 To q
                    Dim DeterPointA(10) As Double
                    Dim DeterPointB(10) As Double
                    For kk = 0 To 10
                        ll = 11 * (jj - 1) + kk + 1
                        DeterPointA(kk) = Distance(ll)
                        If Columns(nn) = 0 Then
                            DeterPointB(kk) = Math.Sqrt(Rng1.Cells(FirstRow + ll, 9).Value ^ 2 + Rng1.Cells(FirstRow + ll, 10).Value ^ 2)
                        Else
                            DeterPointB(kk) = Rng1.Cells(FirstRow + ll, Columns(nn)).Value
                        End If
                    Next
                    objChdeter.SeriesCollection.NewSeries()
                    objChdeter.SeriesCollection(jj).XValues = DeterPointA
                    objChdeter.SeriesCollection(jj).Values = DeterPointB
                Next
                On Error Resume Next
                objChdeter.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

                For jj = 1 To q
                    objChdeter.SeriesCollection(jj).Format.Line.Weight = 1.5F
                    objChdeter.SeriesCollection(jj).Border.Color = RGB(0, 0, 0)
                Next

                For Each AxisType As Excel.XlAxisType In {Excel.XlAxisType.xlCategory, Excel.XlAxisType.xlValue}
                    myAxis = objChdeter.Axes(AxisType, Excel.XlAxisGroup.xlPrimary)
                    myAxis.HasMajorGridlines = False
                    myAxis.HasMinorGridlines = False
                    myAxis.MajorTickMark = CType(-1, Excel.XlTickMark)
                    myAxis.MinorTickMark = CType(0, Excel.XlTickMark)
                    myAxis.Border.LineStyle = True
                Next

                objChdeter.HasLegend = False

                objChdeter.Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters.Text = Labels(nn) & " at Time = " & FrameChartsForm.ComboBox1.SelectedItem

                ExcelApp.ScreenUpdating = True

                objChdeter.PlotArea.Top = 30

                ExcelApp.ScreenUpdating = False

            End If
        Next
100:

        ExcelApp.ScreenUpdating = True
        FrameChartsForm.Dispose()

        ' The view moves to row 10 of the first column past columns A to N plus one chart width
        ' plus 25, no further than column AN.
        SumWidth2 = 0
        For ll = 1 To 14
            SumWidth2 = SumWidth2 + Rng1(1, ll).Width
        Next

        SumWidth3 = SumWidth2
        SumWidth2 = SumWidth2 + ChannelWidth + 25

        For ll = 15 To 40
            SumWidth3 = SumWidth3 + Rng1(1, ll).Width
            If SumWidth3 > SumWidth2 Then
                Exit For
            End If
        Next

        ExcelApp.Goto(ws.Cells(10, Math.Min(ll, 40)))

        Exit Sub

VariableError:
        Msg = "Input Error"
        Style = vbCritical
        Title = "2D Frame"
        Response = MsgBox(Msg, Style, Title)
        ExcelApp.ScreenUpdating = True
        FrameChartsForm.Dispose()

    End Sub

End Class
