' Draws time-history charts of results for one chosen point on a 2D frame template sheet, then
' selects a cell to the right of the charts. The routine checks the title in B3 and counts frames
' down column C from row 6. It fills the dialog's lists from columns G and H starting at row 78,
' and reads the time step, run time and plot step from K3, L3 and M3. After the modal dialog
' closes, the row whose G and H values match the two chosen combo values sets the starting row.
' Each ticked result box then adds one cascaded 400 by 200 scatter chart, which reads one value
' every 11 x FrameCount rows from that row. Normal and early exits meet at label 100, which
' restores screen updating, disposes the dialog and selects row 10 of a column past the charts;
' the error handler only reports an input error.
Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Takes no arguments: its only input is the active sheet and the dialog, and its only outputs
    ''' are charts, message boxes and the selected cell. The eight chart blocks differ only in their
    ''' check box, chart name, title text and the sheet column they read. A change to the plotting
    ''' steps therefore has to be made in all eight.
    ''' </summary>
    Public Sub ShowFrameCharts22DialogBox()
        Dim FrameCount, ChartTop, StepValue As Integer
        Dim ChartWidth, ChartHeight, TopOffset, LeftPos As Integer
        Dim RightPoint, RightPointNew As Double
        Dim FinalColumn, m As Integer
        Dim TimeValueStep As Double
        Dim SimulationTime, TargetWidth As Double
        Dim StopIndex As Integer
        Dim DisplayText As String
        Dim StartIndex As Integer
        Dim Column As Integer
        Dim ButtonClicked As MsgBoxResult
        Dim FrameVar As Excel.Range
        Dim Title As String
        Dim Style As MsgBoxStyle
        ' The dialog is created before the first check, so the Dispose calls at label 100 and
        ' ErrHand always have an object, even on paths where it is never shown.
        Dim MyDialogBox = New FrameCharts22()
        ' Set before the sheet is touched, so a failed read of B3, K3, L3, M3 or the list rows
        ' ends in the single Input Error box.
        On Error GoTo ErrHand
        Dim ExcelSheet As Excel.Worksheet
        ' Every read and every chart below works on whichever sheet is active when the command
        ' runs.
        ExcelSheet = ExcelApp.ActiveSheet

        ' FrameVar is anchored at A1, so FrameVar.Cells(r, c) is simply row r, column c of the
        ' sheet: Cells(3, 2) is B3 and Cells(3, 11) is K3.
        FrameVar = ExcelSheet.Range("A1")
        ' B3 must equal one of the two template titles exactly. Otherwise control jumps to label
        ' 100 before screen updating is turned off or the dialog is shown.
        If FrameVar.Cells(3, 2).Value <> "Harmonic Excitation 2D Frame Module" Then
            If FrameVar.Cells(3, 2).Value <> "Time History Excitation 2D Frame Module" Then
                DisplayText = "Harmonic or Time History Excitation 2D Frame Module template needs to be loaded."
                Style = vbOKOnly
                Title = "2D Frame"
                ButtonClicked = MsgBox(DisplayText, Style, Title)
                GoTo 100
            End If
        End If


        ' Stays off while the lists and charts are built; label 100 and ErrHand both turn it back
        ' on.
        ExcelApp.ScreenUpdating = False
        Dim CurrentPage As String = ExcelSheet.Name

        'Find Number of Frames
        Dim y As Integer
        y = 0
        ' Counting stops at the first cell in column C, from row 6 down, whose Value is Nothing,
        ' that is an empty cell; any value, even text, counts as a frame. An empty C6 gives
        ' FrameCount 0, empty lists and no matching row later.
        Do Until IsNothing(FrameVar.Cells(6 + y, 3).Value)
            y = y + 1
        Loop
        FrameCount = y
        For m = 1 To FrameCount
            MyDialogBox.ComboBox1.Items.Add(m)
        Next m

        ' Each frame owns 11 rows, so the lists show G and H of rows 78 to 77 + 11 x FrameCount;
        ' for 3 frames that is rows 78 to 110. The chart loops read later time steps from the same
        ' layout repeated every 11 x FrameCount rows.
        For Column = 1 To 11 * FrameCount
            MyDialogBox.ListBox1.Items.Add(FrameVar.Cells(77 + Column, 7).Value)
            MyDialogBox.ListBox2.Items.Add(FrameVar.Cells(77 + Column, 8).Value)
        Next Column


        'Find actual timestep and plot points
        TimeValueStep = FrameVar.Cells(3, 11).Value
        ' TimeValueStep is the time per step from K3. It sets StopIndex and also scales every X
        ' value plotted.
        SimulationTime = FrameVar.Cells(3, 12).Value
        ' StopIndex is the run length in time steps, rounded by CInt to the nearest whole number
        ' with halves to even: K3 = 0.01 and L3 = 2 give 200. An empty or zero K3 makes the
        ' quotient infinite or not a number, CInt overflows and control goes to ErrHand.
        StopIndex = CInt(SimulationTime / (TimeValueStep))

        ' ShowDialog blocks until the dialog closes. The result it returns is not kept; everything
        ' after reads only the state left in the dialog's check boxes and combo boxes.
        MyDialogBox.ShowDialog()

        'Only plot a max number of time steps due to Excel charting limits
        If MyDialogBox.CheckBox9.Checked = True Then
            ' CheckBox9 gates all charting. The 5000 cap counts time steps, not plotted points, so
            ' with a plot step of 2 at most about 2500 points are read.
            If StopIndex > 5000 Then
                MsgBox("Caution:  due to Excel 2003 Charting limits only the first 5000 time steps will be charted.")
                StopIndex = 5000
            End If
        Else
            ' With CheckBox9 unticked nothing is charted, but the exit path at label 100 still
            ' runs and selects a cell.
            GoTo 100
        End If

        ' The first row whose X and Y both equal the chosen values wins when coordinates repeat.
        ' If none match, StartIndex keeps its default of 0 and no chart is drawn.
        For Column = 1 To 11 * FrameCount
            If MyDialogBox.ComboBox2.SelectedItem = FrameVar.Cells(77 + Column, 7).Value Then
                If MyDialogBox.ComboBox3.SelectedItem = FrameVar.Cells(77 + Column, 8).Value Then
                    ' StartIndex is the absolute sheet row of the chosen point, 78 or more. Each
                    ' chart reads this row and the rows 11 x FrameCount, 2 x 11 x FrameCount and
                    ' so on below it.
                    StartIndex = 77 + Column
                    Exit For
                End If
            End If
        Next Column
        If StartIndex = 0 Then GoTo 100

        ' Every chart is 400 by 200 points. ChartWidth is also used at label 100 to choose the
        ' column to select.
        ChartWidth = 400
        ChartHeight = 200

        ChartTop = 50

        ' LeftPos and TopOffset grow by 50 before each ticked chart and are not reset between
        ' charts. The first chart sits at RightPoint + 50, top 100, and each later one is 50
        ' points further right and down.
        LeftPos = 0
        TopOffset = 0
        RightPoint = 0

        ' RightPoint is the right edge of column N, the sum of the widths of columns A to N, so
        ' the charts start to its right. With every column 48 points wide it is 672.
        For Column = 1 To 14
            RightPoint = RightPoint + ExcelSheet.Cells(1, Column).Width
        Next Column

        ' M3 gives the plot step, the number of time steps between plotted points. Assigning it to
        ' an Integer rounds it, so 0.4 becomes 0, and anything zero or less, an empty M3 included,
        ' falls back to 1, one point per step.
        StepValue = FrameVar.Cells(3, 13).Value
        If StepValue <= 0 Then
            StepValue = 1
        End If

        'X-Deflection Chart************************************************************************************
        If MyDialogBox.CheckBox1.Checked = True Then
            ' Each ticked box moves the cascade before its chart is placed, so a chart's slot
            ' depends on which boxes above it were ticked. With only CheckBox1 and CheckBox3
            ' ticked, the total deflection chart takes the second slot.
            LeftPos = LeftPos + 50
            TopOffset = TopOffset + 50
            ' From here on, errors are skipped instead of jumping to ErrHand, but for the reading
            ' of the points. The Delete fails when no chart of that name exists yet, as on the
            ' first run on a sheet.
            On Error Resume Next
            ExcelSheet.ChartObjects("X-Deflection 2D Frame").Delete()

            Dim ExcelChart1 As Excel.ChartObjects
            Dim ChartObject1 As Excel.ChartObject
            Dim Chart1 As Excel.Chart
            Dim Axis1 As Excel.Axis
            Dim Axis2 As Excel.Axis
            ExcelChart1 = ExcelSheet.ChartObjects
            ChartObject1 = ExcelChart1.Add(RightPoint + LeftPos, ChartTop + TopOffset, ChartWidth, ChartHeight)
            Chart1 = ChartObject1.Chart
            ' This is the name the Delete above looks up, so running the command again replaces
            ' this chart instead of stacking a copy.
            Chart1.Parent.Name() = "X-Deflection 2D Frame"

            ' Eleven entries each, indices 0 to 10: RightAxis holds times and LeftAxis values.
            ' Slots 1 to 10 take a group of ten points, and slot 0 repeats the point before the
            ' group so each series joins the one before.
            Dim RightAxis(10) As Single
            Dim LeftAxis(10) As Single
            Dim PointCount As Integer
            Dim ArrayCount As Integer
            Dim Iteration As Integer
            Dim IndexCount As Integer

            ' PointCount counts points in the current group and ArrayCount numbers all points from
            ' 0, raised before use. Iteration counts the series added so far.
            PointCount = 0
            ArrayCount = -1
            Iteration = 0

            On Error GoTo ErrHand
            ' IndexCount takes the step numbers 0, StepValue, 2 x StepValue and so on up to
            ' StopIndex; times TimeValueStep it becomes the X value.
            For IndexCount = 0 To StopIndex Step StepValue
                ArrayCount = ArrayCount + 1
                ' Exits once ArrayCount passes StopIndex / StepValue - 1. With StopIndex = 10 and
                ' StepValue = 3, IndexCount takes 0, 3, 6, 9 and ArrayCount 0 to 3; the limit is
                ' 2.33, so the fourth pass exits after three points. With StepValue = 1 the pass
                ' at IndexCount = StopIndex always exits, so that last step is not plotted.
                If ArrayCount > ((1 / StepValue) * StopIndex) - 1 Then
                    Exit For
                End If

                PointCount = PointCount + 1
                RightAxis(PointCount) = IndexCount * TimeValueStep
                LeftAxis(PointCount) = CSng(FrameVar.Cells(StartIndex + (ArrayCount * (11 * FrameCount)), 9).Value)

                ' On the very first point, slot 0 copies slot 1, so the first series does not
                ' begin at the new array's default of 0, 0.
                If PointCount = 1 And ArrayCount = 0 Then
                    RightAxis(0) = RightAxis(1)
                    LeftAxis(0) = LeftAxis(1)
                End If
                ' At the start of each later group, slot 10 still holds the previous group's last
                ' point, because only slot 1 has been written so far. Copying it to slot 0 starts
                ' the new series where the last one ended.
                If ((PointCount = 1) And (ArrayCount <> 0)) Then
                    RightAxis(0) = RightAxis(10)
                    LeftAxis(0) = LeftAxis(10)
                End If
                ' A series is added only when a group reaches ten points, and each series carries
                ' eleven points including the joining one in slot 0. Points in an unfinished group
                ' when the loop ends are not added: with 25 points read, two series cover the
                ' first 20. Fewer than ten points leave the chart without any series.
                If PointCount = 10 Then
                    Iteration = Iteration + 1
                    ' Iteration rises by one per NewSeries call and is used as the index of the
                    ' series just added.
                    Chart1.SeriesCollection().NewSeries()
                    Chart1.SeriesCollection(Iteration).XValues = RightAxis
                    Chart1.SeriesCollection(Iteration).Values = LeftAxis

                    ' Set again on every pass. Each series is drawn as a black 1.5-point line
                    ' without markers, so the joined groups read as one curve.
                    Chart1.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                    Chart1.SeriesCollection(Iteration).Format.Line.Weight = 1.5
                    Chart1.SeriesCollection(Iteration).Border.Color = RGB(0, 0, 0)

                    PointCount = 0
                End If
            Next IndexCount
            ' Resume Next stays in force after this block ends. The start of the next ticked chart
            ' and the exit path at label 100 therefore run with errors skipped.
            On Error Resume Next


            ' Gridlines are removed from both axes. Each setting runs under Resume Next, so any
            ' that Excel rejects is skipped and formatting continues.
            Axis1 = Chart1.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            Axis1.HasMajorGridlines = False
            Axis1.HasMinorGridlines = False
            Axis1.MajorTickMark = CType(-1, Excel.XlTickMark)

            Axis1.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis1.Border.LineStyle = True
            CObj(Axis1).ExcelAxisGroup.xlPrimary.Format = False
            Axis2 = Chart1.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            Axis2.HasMajorGridlines = False
            Axis2.HasMinorGridlines = False
            Axis2.MajorTickMark = CType(-1, Excel.XlTickMark)
            Axis2.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis2.Border.LineStyle = True
            CObj(Axis2).ExcelAxisGroup.xlPrimary.Format = False

            Chart1.HasLegend = False
            ' The title shows the chosen X and Y as the combo boxes hold them. It goes into a 200
            ' by 50 text box at 50, 1 inside the chart area.
            DisplayText = "X-Deflection at X,Y = " & MyDialogBox.ComboBox2.SelectedItem & " , " & MyDialogBox.ComboBox3.SelectedItem

            With Chart1
                .Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters().Text = DisplayText
            End With
            ' The plot area is moved to 30 points from the chart's top while updating is briefly
            ' on, then updating goes off again for the rest of the routine.
            ExcelApp.ScreenUpdating = True
            Chart1.PlotArea.Top = 30
            ExcelApp.ScreenUpdating = False
        End If



        'Y-Deflection Chart************************************************************************************
        If MyDialogBox.CheckBox2.Checked = True Then
            ' Same steps as the X-Deflection chart, in the next cascade slot, with column J read
            ' for each point.
            LeftPos = LeftPos + 50
            TopOffset = TopOffset + 50
            On Error Resume Next
            ExcelSheet.ChartObjects("Y-Deflection 2D Frame").Delete()

            Dim ExcelChart2 As Excel.ChartObjects
            Dim ChartObject2 As Excel.ChartObject
            Dim Chart2 As Excel.Chart
            Dim Axis3 As Excel.Axis
            Dim Axis4 As Excel.Axis
            ExcelChart2 = ExcelSheet.ChartObjects
            ChartObject2 = ExcelChart2.Add(RightPoint + LeftPos, ChartTop + TopOffset, ChartWidth, ChartHeight)
            Chart2 = ChartObject2.Chart
            Chart2.Parent.Name() = "Y-Deflection 2D Frame"

            Dim RightAxis(10) As Single
            Dim LeftAxis(10) As Single
            Dim PointCount As Integer
            Dim ArrayCount As Integer
            Dim Iteration As Integer
            Dim IndexCount As Integer

            PointCount = 0
            ArrayCount = -1
            Iteration = 0

            On Error GoTo ErrHand
            For IndexCount = 0 To StopIndex Step StepValue
                ArrayCount = ArrayCount + 1
                If ArrayCount > ((1 / StepValue) * StopIndex) - 1 Then
                    Exit For
                End If

                PointCount = PointCount + 1
                RightAxis(PointCount) = IndexCount * TimeValueStep
                LeftAxis(PointCount) = CSng(FrameVar.Cells(StartIndex + (ArrayCount * (11 * FrameCount)), 10).Value)

                If PointCount = 1 And ArrayCount = 0 Then
                    RightAxis(0) = RightAxis(1)
                    LeftAxis(0) = LeftAxis(1)
                End If
                If ((PointCount = 1) And (ArrayCount <> 0)) Then
                    RightAxis(0) = RightAxis(10)
                    LeftAxis(0) = LeftAxis(10)
                End If
                If PointCount = 10 Then
                    Iteration = Iteration + 1
                    Chart2.SeriesCollection().NewSeries()
                    Chart2.SeriesCollection(Iteration).XValues = RightAxis
                    Chart2.SeriesCollection(Iteration).Values = LeftAxis

                    Chart2.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                    Chart2.SeriesCollection(Iteration).Format.Line.Weight = 1.5
                    Chart2.SeriesCollection(Iteration).Border.Color = RGB(0, 0, 0)

                    PointCount = 0
                End If
            Next IndexCount
            On Error Resume Next


            Axis3 = Chart2.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            Axis3.HasMajorGridlines = False
            Axis3.HasMinorGridlines = False
            Axis3.MajorTickMark = CType(-1, Excel.XlTickMark)

            Axis3.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis3.Border.LineStyle = True
            CObj(Axis3).ExcelAxisGroup.xlPrimary.Format = False
            Axis4 = Chart2.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            Axis4.HasMajorGridlines = False
            Axis4.HasMinorGridlines = False
            Axis4.MajorTickMark = CType(-1, Excel.XlTickMark)
            Axis4.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis4.Border.LineStyle = True
            CObj(Axis4).ExcelAxisGroup.xlPrimary.Format = False

            Chart2.HasLegend = False
            DisplayText = "Y-Deflection at X,Y = " & MyDialogBox.ComboBox2.SelectedItem & " , " & MyDialogBox.ComboBox3.SelectedItem

            With Chart2
                .Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters().Text = DisplayText
            End With
            ExcelApp.ScreenUpdating = True
            Chart2.PlotArea.Top = 30
            ExcelApp.ScreenUpdating = False

        End If

        'Total Deflection Chart************************************************************************************
        If MyDialogBox.CheckBox3.Checked = True Then
            ' Next cascade slot. Unlike the other charts, its values are built from two columns
            ' instead of read from one.
            LeftPos = LeftPos + 50
            TopOffset = TopOffset + 50
            On Error Resume Next
            ExcelSheet.ChartObjects("Total Deflection 2D Frame").Delete()

            Dim ExcelChart3 As Excel.ChartObjects
            Dim ChartObject3 As Excel.ChartObject
            Dim Chart3 As Excel.Chart
            Dim Axis5 As Excel.Axis
            Dim Axis6 As Excel.Axis
            ExcelChart3 = ExcelSheet.ChartObjects
            ChartObject3 = ExcelChart3.Add(RightPoint + LeftPos, ChartTop + TopOffset, ChartWidth, ChartHeight)
            Chart3 = ChartObject3.Chart
            Chart3.Parent.Name() = "Total Deflection 2D Frame"

            Dim RightAxis(10) As Single
            Dim LeftAxis(10) As Single
            Dim PointCount As Integer
            Dim ArrayCount As Integer
            Dim Iteration As Integer
            Dim IndexCount As Integer

            PointCount = 0
            ArrayCount = -1
            Iteration = 0

            On Error GoTo ErrHand
            For IndexCount = 0 To StopIndex Step StepValue
                ArrayCount = ArrayCount + 1
                If ArrayCount > ((1 / StepValue) * StopIndex) - 1 Then
                    Exit For
                End If

                PointCount = PointCount + 1
                RightAxis(PointCount) = IndexCount * TimeValueStep
                LeftAxis(PointCount) = (((FrameVar.Cells(StartIndex + (ArrayCount * (11 * FrameCount)), 9).Value) ^ 2 + (FrameVar.Cells(StartIndex + (ArrayCount * (11 * FrameCount)), 10).Value) ^ 2) ^ 0.5)

                If PointCount = 1 And ArrayCount = 0 Then
                    RightAxis(0) = RightAxis(1)
                    LeftAxis(0) = LeftAxis(1)
                End If
                If ((PointCount = 1) And (ArrayCount <> 0)) Then
                    RightAxis(0) = RightAxis(10)
                    LeftAxis(0) = LeftAxis(10)
                End If
                If PointCount = 10 Then
                    Iteration = Iteration + 1
                    Chart3.SeriesCollection().NewSeries()
                    Chart3.SeriesCollection(Iteration).XValues = RightAxis
                    Chart3.SeriesCollection(Iteration).Values = LeftAxis

                    Chart3.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                    Chart3.SeriesCollection(Iteration).Format.Line.Weight = 1.5
                    Chart3.SeriesCollection(Iteration).Border.Color = RGB(0, 0, 0)

                    PointCount = 0
                End If
            Next IndexCount
            On Error Resume Next


            Axis5 = Chart3.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            Axis5.HasMajorGridlines = False
            Axis5.HasMinorGridlines = False
            Axis5.MajorTickMark = CType(-1, Excel.XlTickMark)

            Axis5.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis5.Border.LineStyle = True
            CObj(Axis5).ExcelAxisGroup.xlPrimary.Format = False
            Axis6 = Chart3.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            Axis6.HasMajorGridlines = False
            Axis6.HasMinorGridlines = False
            Axis6.MajorTickMark = CType(-1, Excel.XlTickMark)
            Axis6.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis6.Border.LineStyle = True
            CObj(Axis6).ExcelAxisGroup.xlPrimary.Format = False

            Chart3.HasLegend = False
            DisplayText = "Total Deflection at X,Y = " & MyDialogBox.ComboBox2.SelectedItem & " , " & MyDialogBox.ComboBox3.SelectedItem

            With Chart3
                .Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters().Text = DisplayText
            End With
            ExcelApp.ScreenUpdating = True
            Chart3.PlotArea.Top = 30
            ExcelApp.ScreenUpdating = False
        End If

        'Moment Chart************************************************************************************
        If MyDialogBox.CheckBox4.Checked = True Then
            ' Same steps again, reading column K.
            LeftPos = LeftPos + 50
            TopOffset = TopOffset + 50
            On Error Resume Next
            ExcelSheet.ChartObjects("Moment 2D Frame").Delete()

            Dim ExcelChart4 As Excel.ChartObjects
            Dim ChartObject4 As Excel.ChartObject
            Dim Chart4 As Excel.Chart
            Dim Axis7 As Excel.Axis
            Dim Axis8 As Excel.Axis
            ExcelChart4 = ExcelSheet.ChartObjects
            ChartObject4 = ExcelChart4.Add(RightPoint + LeftPos, ChartTop + TopOffset, ChartWidth, ChartHeight)
            Chart4 = ChartObject4.Chart
            Chart4.Parent.Name() = "Moment 2D Frame"

            Dim RightAxis(10) As Single
            Dim LeftAxis(10) As Single
            Dim PointCount As Integer
            Dim ArrayCount As Integer
            Dim Iteration As Integer
            Dim IndexCount As Integer

            PointCount = 0
            ArrayCount = -1
            Iteration = 0

            On Error GoTo ErrHand
            For IndexCount = 0 To StopIndex Step StepValue
                ArrayCount = ArrayCount + 1
                If ArrayCount > ((1 / StepValue) * StopIndex) - 1 Then
                    Exit For
                End If

                PointCount = PointCount + 1
                RightAxis(PointCount) = IndexCount * TimeValueStep
                ' Column K is read from StartIndex down, which is always below row 77, so the time
                ' step in K3 is never read as a value.
                LeftAxis(PointCount) = CSng(FrameVar.Cells(StartIndex + (ArrayCount * (11 * FrameCount)), 11).Value)

                If PointCount = 1 And ArrayCount = 0 Then
                    RightAxis(0) = RightAxis(1)
                    LeftAxis(0) = LeftAxis(1)
                End If
                If ((PointCount = 1) And (ArrayCount <> 0)) Then
                    RightAxis(0) = RightAxis(10)
                    LeftAxis(0) = LeftAxis(10)
                End If
                If PointCount = 10 Then
                    Iteration = Iteration + 1
                    Chart4.SeriesCollection().NewSeries()
                    Chart4.SeriesCollection(Iteration).XValues = RightAxis
                    Chart4.SeriesCollection(Iteration).Values = LeftAxis

                    Chart4.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                    Chart4.SeriesCollection(Iteration).Format.Line.Weight = 1.5
                    Chart4.SeriesCollection(Iteration).Border.Color = RGB(0, 0, 0)

                    PointCount = 0
                End If
            Next IndexCount
            On Error Resume Next


            Axis7 = Chart4.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            Axis7.HasMajorGridlines = False
            Axis7.HasMinorGridlines = False
            Axis7.MajorTickMark = CType(-1, Excel.XlTickMark)

            Axis7.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis7.Border.LineStyle = True
            CObj(Axis7).ExcelAxisGroup.xlPrimary.Format = False
            Axis8 = Chart4.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            Axis8.HasMajorGridlines = False
            Axis8.HasMinorGridlines = False
            Axis8.MajorTickMark = CType(-1, Excel.XlTickMark)
            Axis8.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis8.Border.LineStyle = True
            CObj(Axis8).ExcelAxisGroup.xlPrimary.Format = False

            Chart4.HasLegend = False
            DisplayText = "Moment at X,Y = " & MyDialogBox.ComboBox2.SelectedItem & " , " & MyDialogBox.ComboBox3.SelectedItem

            With Chart4
                .Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters().Text = DisplayText
            End With
            ExcelApp.ScreenUpdating = True
            Chart4.PlotArea.Top = 30
            ExcelApp.ScreenUpdating = False

        End If

        'Shear Chart************************************************************************************
        If MyDialogBox.CheckBox5.Checked = True Then
            ' Same steps again, reading column L.
            LeftPos = LeftPos + 50
            TopOffset = TopOffset + 50
            On Error Resume Next
            ExcelSheet.ChartObjects("Shear 2D Frame").Delete()

            Dim ExcelChart5 As Excel.ChartObjects
            Dim ChartObject5 As Excel.ChartObject
            Dim Chart5 As Excel.Chart
            Dim Axis9 As Excel.Axis
            Dim Axis10 As Excel.Axis
            ExcelChart5 = ExcelSheet.ChartObjects
            ChartObject5 = ExcelChart5.Add(RightPoint + LeftPos, ChartTop + TopOffset, ChartWidth, ChartHeight)
            Chart5 = ChartObject5.Chart
            Chart5.Parent.Name() = "Shear 2D Frame"

            Dim RightAxis(10) As Single
            Dim LeftAxis(10) As Single
            Dim PointCount As Integer
            Dim ArrayCount As Integer
            Dim Iteration As Integer
            Dim IndexCount As Integer

            PointCount = 0
            ArrayCount = -1
            Iteration = 0

            On Error GoTo ErrHand
            For IndexCount = 0 To StopIndex Step StepValue
                ArrayCount = ArrayCount + 1
                If ArrayCount > ((1 / StepValue) * StopIndex) - 1 Then
                    Exit For
                End If

                PointCount = PointCount + 1
                RightAxis(PointCount) = IndexCount * TimeValueStep
                ' As with column K, L3 (the run time) lies above every row read here.
                LeftAxis(PointCount) = CSng(FrameVar.Cells(StartIndex + (ArrayCount * (11 * FrameCount)), 12).Value)

                If PointCount = 1 And ArrayCount = 0 Then
                    RightAxis(0) = RightAxis(1)
                    LeftAxis(0) = LeftAxis(1)
                End If
                If ((PointCount = 1) And (ArrayCount <> 0)) Then
                    RightAxis(0) = RightAxis(10)
                    LeftAxis(0) = LeftAxis(10)
                End If
                If PointCount = 10 Then
                    Iteration = Iteration + 1
                    Chart5.SeriesCollection().NewSeries()
                    Chart5.SeriesCollection(Iteration).XValues = RightAxis
                    Chart5.SeriesCollection(Iteration).Values = LeftAxis

                    Chart5.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                    Chart5.SeriesCollection(Iteration).Format.Line.Weight = 1.5
                    Chart5.SeriesCollection(Iteration).Border.Color = RGB(0, 0, 0)

                    PointCount = 0
                End If
            Next IndexCount
            On Error Resume Next


            Axis9 = Chart5.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            Axis9.HasMajorGridlines = False
            Axis9.HasMinorGridlines = False
            Axis9.MajorTickMark = CType(-1, Excel.XlTickMark)

            Axis9.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis9.Border.LineStyle = True
            CObj(Axis9).ExcelAxisGroup.xlPrimary.Format = False
            Axis10 = Chart5.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            Axis10.HasMajorGridlines = False
            Axis10.HasMinorGridlines = False
            Axis10.MajorTickMark = CType(-1, Excel.XlTickMark)
            Axis10.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis10.Border.LineStyle = True
            CObj(Axis10).ExcelAxisGroup.xlPrimary.Format = False

            Chart5.HasLegend = False
            DisplayText = "Shear at X,Y = " & MyDialogBox.ComboBox2.SelectedItem & " , " & MyDialogBox.ComboBox3.SelectedItem

            With Chart5
                .Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters().Text = DisplayText
            End With
            ExcelApp.ScreenUpdating = True
            Chart5.PlotArea.Top = 30
            ExcelApp.ScreenUpdating = False
        End If

        'Axial Force Chart************************************************************************************
        If MyDialogBox.CheckBox6.Checked = True Then
            ' Same steps again, reading column M.
            LeftPos = LeftPos + 50
            TopOffset = TopOffset + 50
            On Error Resume Next
            ExcelSheet.ChartObjects("Axial Force 2D Frame").Delete()

            Dim ExcelChart6 As Excel.ChartObjects
            Dim ChartObject6 As Excel.ChartObject
            Dim Chart6 As Excel.Chart
            Dim Axis11 As Excel.Axis
            Dim Axis12 As Excel.Axis
            ExcelChart6 = ExcelSheet.ChartObjects
            ChartObject6 = ExcelChart6.Add(RightPoint + LeftPos, ChartTop + TopOffset, ChartWidth, ChartHeight)
            Chart6 = ChartObject6.Chart
            Chart6.Parent.Name() = "Axial Force 2D Frame"

            Dim RightAxis(10) As Single
            Dim LeftAxis(10) As Single
            Dim PointCount As Integer
            Dim ArrayCount As Integer
            Dim Iteration As Integer
            Dim IndexCount As Integer

            PointCount = 0
            ArrayCount = -1
            Iteration = 0

            On Error GoTo ErrHand
            For IndexCount = 0 To StopIndex Step StepValue
                ArrayCount = ArrayCount + 1
                If ArrayCount > ((1 / StepValue) * StopIndex) - 1 Then
                    Exit For
                End If

                PointCount = PointCount + 1
                RightAxis(PointCount) = IndexCount * TimeValueStep
                ' M3 (the plot step) lies above every row read here.
                LeftAxis(PointCount) = CSng(FrameVar.Cells(StartIndex + (ArrayCount * (11 * FrameCount)), 13).Value)

                If PointCount = 1 And ArrayCount = 0 Then
                    RightAxis(0) = RightAxis(1)
                    LeftAxis(0) = LeftAxis(1)
                End If
                If ((PointCount = 1) And (ArrayCount <> 0)) Then
                    RightAxis(0) = RightAxis(10)
                    LeftAxis(0) = LeftAxis(10)
                End If
                If PointCount = 10 Then
                    Iteration = Iteration + 1
                    Chart6.SeriesCollection().NewSeries()
                    Chart6.SeriesCollection(Iteration).XValues = RightAxis
                    Chart6.SeriesCollection(Iteration).Values = LeftAxis

                    Chart6.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                    Chart6.SeriesCollection(Iteration).Format.Line.Weight = 1.5
                    Chart6.SeriesCollection(Iteration).Border.Color = RGB(0, 0, 0)

                    PointCount = 0
                End If
            Next IndexCount
            On Error Resume Next


            Axis11 = Chart6.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            Axis11.HasMajorGridlines = False
            Axis11.HasMinorGridlines = False
            Axis11.MajorTickMark = CType(-1, Excel.XlTickMark)

            Axis11.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis11.Border.LineStyle = True
            CObj(Axis11).ExcelAxisGroup.xlPrimary.Format = False
            Axis12 = Chart6.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            Axis12.HasMajorGridlines = False
            Axis12.HasMinorGridlines = False
            Axis12.MajorTickMark = CType(-1, Excel.XlTickMark)
            Axis12.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis12.Border.LineStyle = True
            CObj(Axis12).ExcelAxisGroup.xlPrimary.Format = False

            Chart6.HasLegend = False
            DisplayText = "Axial Force at X,Y = " & MyDialogBox.ComboBox2.SelectedItem & " , " & MyDialogBox.ComboBox3.SelectedItem

            With Chart6
                .Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters().Text = DisplayText
            End With
            ExcelApp.ScreenUpdating = True
            Chart6.PlotArea.Top = 30
            ExcelApp.ScreenUpdating = False

        End If


        '+Side Stress Chart************************************************************************************
        If MyDialogBox.CheckBox7.Checked = True Then
            ' Same steps again, reading column N.
            LeftPos = LeftPos + 50
            TopOffset = TopOffset + 50
            On Error Resume Next
            ExcelSheet.ChartObjects("(+) Side Stress 2D Frame").Delete()

            Dim ExcelChart7 As Excel.ChartObjects
            Dim ChartObject7 As Excel.ChartObject
            Dim Chart7 As Excel.Chart
            Dim Axis13 As Excel.Axis
            Dim Axis14 As Excel.Axis
            ExcelChart7 = ExcelSheet.ChartObjects
            ChartObject7 = ExcelChart7.Add(RightPoint + LeftPos, ChartTop + TopOffset, ChartWidth, ChartHeight)
            Chart7 = ChartObject7.Chart
            Chart7.Parent.Name() = "(+) Side Stress 2D Frame"

            Dim RightAxis(10) As Single
            Dim LeftAxis(10) As Single
            Dim PointCount As Integer
            Dim ArrayCount As Integer
            Dim Iteration As Integer
            Dim IndexCount As Integer

            PointCount = 0
            ArrayCount = -1
            Iteration = 0

            On Error GoTo ErrHand
            For IndexCount = 0 To StopIndex Step StepValue
                ArrayCount = ArrayCount + 1
                If ArrayCount > ((1 / StepValue) * StopIndex) - 1 Then
                    Exit For
                End If

                PointCount = PointCount + 1
                RightAxis(PointCount) = IndexCount * TimeValueStep
                LeftAxis(PointCount) = CSng(FrameVar.Cells(StartIndex + (ArrayCount * (11 * FrameCount)), 14).Value)

                If PointCount = 1 And ArrayCount = 0 Then
                    RightAxis(0) = RightAxis(1)
                    LeftAxis(0) = LeftAxis(1)
                End If
                If ((PointCount = 1) And (ArrayCount <> 0)) Then
                    RightAxis(0) = RightAxis(10)
                    LeftAxis(0) = LeftAxis(10)
                End If
                If PointCount = 10 Then
                    Iteration = Iteration + 1
                    Chart7.SeriesCollection().NewSeries()
                    Chart7.SeriesCollection(Iteration).XValues = RightAxis
                    Chart7.SeriesCollection(Iteration).Values = LeftAxis

                    Chart7.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                    Chart7.SeriesCollection(Iteration).Format.Line.Weight = 1.5
                    Chart7.SeriesCollection(Iteration).Border.Color = RGB(0, 0, 0)

                    PointCount = 0
                End If
            Next IndexCount
            On Error Resume Next


            Axis13 = Chart7.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            Axis13.HasMajorGridlines = False
            Axis13.HasMinorGridlines = False
            Axis13.MajorTickMark = CType(-1, Excel.XlTickMark)

            Axis13.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis13.Border.LineStyle = True
            CObj(Axis13).ExcelAxisGroup.xlPrimary.Format = False
            Axis14 = Chart7.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            Axis14.HasMajorGridlines = False
            Axis14.HasMinorGridlines = False
            Axis14.MajorTickMark = CType(-1, Excel.XlTickMark)
            Axis14.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis14.Border.LineStyle = True
            CObj(Axis14).ExcelAxisGroup.xlPrimary.Format = False

            Chart7.HasLegend = False
            DisplayText = "(+) Side Stress at X,Y = " & MyDialogBox.ComboBox2.SelectedItem & " , " & MyDialogBox.ComboBox3.SelectedItem

            With Chart7
                .Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters().Text = DisplayText
            End With
            ExcelApp.ScreenUpdating = True
            Chart7.PlotArea.Top = 30
            ExcelApp.ScreenUpdating = False

        End If

        '-Side Stress Chart************************************************************************************
        If MyDialogBox.CheckBox8.Checked = True Then
            ' The last chart block, reading column O. When all eight boxes are ticked it sits 400
            ' points right of and below the first chart.
            LeftPos = LeftPos + 50
            TopOffset = TopOffset + 50
            On Error Resume Next
            ExcelSheet.ChartObjects("(-) Side Stress 2D Frame").Delete()

            Dim ExcelChart8 As Excel.ChartObjects
            Dim ChartObject8 As Excel.ChartObject
            Dim Chart8 As Excel.Chart
            Dim Axis15 As Excel.Axis
            Dim Axis16 As Excel.Axis
            ExcelChart8 = ExcelSheet.ChartObjects
            ChartObject8 = ExcelChart8.Add(RightPoint + LeftPos, ChartTop + TopOffset, ChartWidth, ChartHeight)
            Chart8 = ChartObject8.Chart
            Chart8.Parent.Name() = "(-) Side Stress 2D Frame"

            Dim RightAxis(10) As Single
            Dim LeftAxis(10) As Single
            Dim PointCount As Integer
            Dim ArrayCount As Integer
            Dim Iteration As Integer
            Dim IndexCount As Integer

            PointCount = 0
            ArrayCount = -1
            Iteration = 0

            On Error GoTo ErrHand
            For IndexCount = 0 To StopIndex Step StepValue
                ArrayCount = ArrayCount + 1
                If ArrayCount > ((1 / StepValue) * StopIndex) - 1 Then
                    Exit For
                End If

                PointCount = PointCount + 1
                RightAxis(PointCount) = IndexCount * TimeValueStep
                LeftAxis(PointCount) = CSng(FrameVar.Cells(StartIndex + (ArrayCount * (11 * FrameCount)), 15).Value)

                If PointCount = 1 And ArrayCount = 0 Then
                    RightAxis(0) = RightAxis(1)
                    LeftAxis(0) = LeftAxis(1)
                End If
                If ((PointCount = 1) And (ArrayCount <> 0)) Then
                    RightAxis(0) = RightAxis(10)
                    LeftAxis(0) = LeftAxis(10)
                End If
                If PointCount = 10 Then
                    Iteration = Iteration + 1
                    Chart8.SeriesCollection().NewSeries()
                    Chart8.SeriesCollection(Iteration).XValues = RightAxis
                    Chart8.SeriesCollection(Iteration).Values = LeftAxis

                    Chart8.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                    Chart8.SeriesCollection(Iteration).Format.Line.Weight = 1.5
                    Chart8.SeriesCollection(Iteration).Border.Color = RGB(0, 0, 0)

                    PointCount = 0
                End If
            Next IndexCount
            On Error Resume Next


            Axis15 = Chart8.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            Axis15.HasMajorGridlines = False
            Axis15.HasMinorGridlines = False
            Axis15.MajorTickMark = CType(-1, Excel.XlTickMark)

            Axis15.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis15.Border.LineStyle = True
            CObj(Axis15).ExcelAxisGroup.xlPrimary.Format = False
            Axis16 = Chart8.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            Axis16.HasMajorGridlines = False
            Axis16.HasMinorGridlines = False
            Axis16.MajorTickMark = CType(-1, Excel.XlTickMark)
            Axis16.MinorTickMark = CType(0, Excel.XlTickMark)
            Axis16.Border.LineStyle = True
            CObj(Axis16).ExcelAxisGroup.xlPrimary.Format = False

            Chart8.HasLegend = False
            DisplayText = "(-) Side Stress at X,Y = " & MyDialogBox.ComboBox2.SelectedItem & " , " & MyDialogBox.ComboBox3.SelectedItem

            With Chart8
                .Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters().Text = DisplayText
            End With
            ExcelApp.ScreenUpdating = True
            Chart8.PlotArea.Top = 30
            ExcelApp.ScreenUpdating = False

        End If

100:
        ' Every early GoTo 100 and the normal end arrive here. From the template check, screen
        ' updating was never turned off and the dialog was never shown, yet both lines still run.
        ExcelApp.ScreenUpdating = True
        MyDialogBox.Dispose()
        ' TargetWidth, a width in points, starts as the right edge of
        ' column N.
        TargetWidth = 0
        For FinalColumn = 1 To 14
            TargetWidth = TargetWidth + ExcelSheet.Cells(1, FinalColumn).Width
        Next FinalColumn

        ' RightPointNew starts at the same right edge of column N and grows one column at a time
        ' from column O.
        RightPointNew = TargetWidth

        ' The goal is 25 points past one chart width beyond column N. ChartWidth is still 0 when
        ' control jumped here before the chart size was set (wrong template, CheckBox9 unticked or
        ' no matching row), so the goal is then only 25 points past column N.
        TargetWidth = TargetWidth + ChartWidth + 25
        ' Stops at the first column whose right edge passes the goal. With every column 48 points
        ' wide: A to N is 672, the goal is 672 + 400 + 25 = 1097, and the edge passes it at 672 +
        ' 9 x 48 = 1104, column 23 (W). When ChartWidth is 0 the goal is 697 and column O (edge
        ' 720) is chosen.
        For FinalColumn = 15 To 40
            RightPointNew = RightPointNew + ExcelSheet.Cells(1, FinalColumn).Width
            If RightPointNew > TargetWidth Then
                Exit For
            End If
        Next FinalColumn

        ' FinalColumn picks the cell in row 10 of that column, and Goto selects it.
        Select Case FinalColumn

            Case 14
                ExcelApp.Goto(ExcelSheet.Range("N10"))

            Case 15
                ExcelApp.Goto(ExcelSheet.Range("O10"))

            Case 16
                ExcelApp.Goto(ExcelSheet.Range("P10"))

            Case 17
                ExcelApp.Goto(ExcelSheet.Range("Q10"))

            Case 18
                ExcelApp.Goto(ExcelSheet.Range("R10"))

            Case 19
                ExcelApp.Goto(ExcelSheet.Range("S10"))

            Case 20
                ExcelApp.Goto(ExcelSheet.Range("T10"))

            Case 21
                ExcelApp.Goto(ExcelSheet.Range("U10"))

            Case 22
                ExcelApp.Goto(ExcelSheet.Range("V10"))

            Case 23
                ExcelApp.Goto(ExcelSheet.Range("W10"))

            Case 24
                ExcelApp.Goto(ExcelSheet.Range("X10"))

            Case 25
                ExcelApp.Goto(ExcelSheet.Range("Y10"))

            Case 26
                ExcelApp.Goto(ExcelSheet.Range("Z10"))

            Case 27
                ExcelApp.Goto(ExcelSheet.Range("AA10"))

            Case 28
                ExcelApp.Goto(ExcelSheet.Range("AB10"))

            Case 29
                ExcelApp.Goto(ExcelSheet.Range("AC10"))

            Case 30
                ExcelApp.Goto(ExcelSheet.Range("AD10"))

            Case 31
                ExcelApp.Goto(ExcelSheet.Range("AE10"))

            Case 32
                ExcelApp.Goto(ExcelSheet.Range("AF10"))

            Case 33
                ExcelApp.Goto(ExcelSheet.Range("AG10"))

            Case 34
                ExcelApp.Goto(ExcelSheet.Range("AH10"))

            Case 35
                ExcelApp.Goto(ExcelSheet.Range("AI10"))

            Case 36
                ExcelApp.Goto(ExcelSheet.Range("AJ10"))

            Case 37
                ExcelApp.Goto(ExcelSheet.Range("AK10"))

            Case 38
                ExcelApp.Goto(ExcelSheet.Range("AL10"))

            Case 39
                ExcelApp.Goto(ExcelSheet.Range("AM10"))

            Case 40
                ExcelApp.Goto(ExcelSheet.Range("AN10"))

        End Select

        ' A loop that ran through column AN without passing the goal leaves FinalColumn at 41, so
        ' AN10 is selected, the same cell as for column 40.
        If FinalColumn > 40 Then
            ExcelApp.Goto(ExcelSheet.Range("AN10"))
        End If

        ' Keeps the normal path from falling into the error handler below.
        Exit Sub

' Only errors raised while On Error GoTo is in force reach here: before the first ticked chart
' starts, or while a chart's points are read. An example is non-numeric text in K3 or L3.
ErrHand:
        ' Restores screen updating and disposes the dialog like label 100, but selects no cell.
        ' Charts finished before the error, and the one being filled, stay on the sheet.
        ExcelApp.ScreenUpdating = True
        MyDialogBox.Dispose()

        DisplayText = "Input Error"
        Style = vbCritical
        Title = "2D Frame"

        ' The message is the same for every error that lands here; the error's own description is
        ' not shown.
        ButtonClicked = MsgBox(DisplayText, Style, Title)

    End Sub

End Class
