' Builds time-history charts on the active worksheet for one chosen point of a 2D frame result
' table. The routine first checks that the sheet holds one of the two frame templates. It counts
' the rows listed from C6 down and fills a FrameCharts2 dialog with that count and with the
' coordinate pairs from columns G and H. After the dialog closes, the time step, end value and
' stride in K3, L3 and M3 decide how many result blocks are read. Each ticked chart box then
' rebuilds one named scatter chart from one result column, and the window is scrolled so the
' charts are in view. Errors trapped by the handler end at an "Input Error" message box.
Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal
Imports AddinExpress.MSO


Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Runs in one pass from the template check, through the dialog and the charts, to the scroll.
    ''' Branches that give up jump to label 100, which still restores screen updating, disposes the
    ''' dialog and scrolls. The eight chart sections repeat one pattern with their own local names,
    ''' so a change to one section normally needs the same change in the other seven.
    ''' </summary>
    Sub ShowFrameCharts2DialogBox()
        Dim x, y As Double
        Dim PointRow As Integer
        Dim ii, kk, ss, j, tt, ll As Integer
        ' q is the row count found in column C, qq the number of time steps from L3 / K3, and gg
        ' the stride between plotted blocks.
        Dim q, qq, gg As Integer
        Dim SumWidth, SumWidth2, SumWidth3 As Double
        Dim SheetName As String
        Dim FrameCharts2Form As FrameCharts2
        Dim Msg As String
        Dim Style As MsgBoxStyle
        Dim Title As String
        Dim Response As MsgBoxResult
        ' The chart geometry below is also read after label 100. If the routine jumps there before
        ' ChannelWidth is set to 400, it is still 0, so the scroll target is only the A..N width
        ' plus 25.
        Dim ChannelWidth As Integer
        Dim ChannelHeight As Integer
        Dim ChartTop As Integer
        Dim ChartLeft As Integer
        Dim TopOffset As Integer
        Dim Rng1 As Excel.Range
        ' The form is created before the error handler is armed, and both exit paths, label 100
        ' and VariableError, dispose it.
        FrameCharts2Form = New FrameCharts2

        ' From here on, a runtime error jumps to VariableError until a chart section switches to
        ' Resume Next.
        On Error GoTo VariableError
        Dim ws As Excel.Worksheet = ExcelApp.ActiveSheet
        ' Rng1 is anchored at A1, so Rng1.Cells(r, c) addresses sheet row r, column c directly,
        ' and Rng1(1, k) is the cell in row 1, column k.
        Rng1 = ws.Range("A1")

        ' Cell B3 holds the template title. Either accepted title falls through the empty Then
        ' branches, and both layouts are read the same way below.
        If Rng1.Cells(3, 2).Value = "Harmonic Excitation 2D Frame Module" Then
        Else

            If Rng1.Cells(3, 2).Value = "Time History Excitation 2D Frame Module" Then
            Else
                Msg = "Harmonic or Time History Excitation 2D Frame Module template needs to be loaded."
                Style = vbOKOnly
                Title = "2D Frame"
                Response = MsgBox(Msg, Style, Title)
                ' Screen updating has not been turned off yet on this path, and jumping to 100
                ' still runs the cleanup and scroll code.
                GoTo 100
            End If
        End If

        ' Charts are built with screen updating off; it is turned back on at label 100 or in
        ' VariableError.
        ExcelApp.ScreenUpdating = False
        SheetName = ws.Name


        '  put code to locate values on page
        ii = 0
        ' Counts filled cells in column C from row 6 down to the first empty one. For example,
        ' values in C6..C9 with C10 empty give ii = 4, so q = 4.
        Do Until IsNothing(Rng1.Cells(6 + ii, 3).Value) = True
            ii = ii + 1
        Loop
        q = ii


        ' ComboBox1 offers the numbers 1..q.
        For kk = 1 To q
            FrameCharts2Form.ComboBox1.Items.Add(kk)
        Next kk

        ' Each of the q rows owns 11 table rows, starting at row 78. With q = 4, rows 78 to 121 of
        ' columns G and H are loaded into the two list boxes.
        For kk = 1 To 11 * q
            FrameCharts2Form.ListBox1.Items.Add(Rng1.Cells(77 + kk, 7).Value)
            FrameCharts2Form.ListBox2.Items.Add(Rng1.Cells(77 + kk, 8).Value)
        Next

        ' ShowDialog blocks until the form closes, so every control read below holds the user's
        ' final choice.
        FrameCharts2Form.ShowDialog()

        ' CheckBox9 is the go-ahead. If it is unticked, the routine skips to 100 and no chart is
        ' touched.
        If FrameCharts2Form.CheckBox9.Checked = True Then
        Else : GoTo 100
        End If

        ' M3 gives the stride. A value of 0 or less becomes 1, so the Step gg loops always
        ' advance.
        gg = Rng1.Cells(3, 13).Value
        If gg <= 0 Then
            gg = 1
        End If
        ' K3 is the time step and L3 the end value. For example, L3 = 10 and K3 = 0.01 give qq =
        ' 1000 steps.
        y = Rng1.Cells(3, 11).Value
        x = Rng1.Cells(3, 12).Value
        qq = CInt(x / y)

        ' The cap keeps every series at no more than about 30,000 points before striding.
        If qq > 30000 Then
            MsgBox("Caution: the Chart is limited to 30,000 plotted points.")
            qq = 30000
        End If


        ' This searches only the first block of 11 * q rows, where columns G and H hold the X and
        ' Y coordinates offered in the dialog. The first row whose pair equals the selected
        ' ComboBox2 and ComboBox3 items sets PointRow. If no row matches, PointRow stays
        ' 0 and no chart is drawn.
        For kk = 1 To 11 * q
            If FrameCharts2Form.ComboBox2.SelectedItem = Rng1.Cells(77 + kk, 7).Value Then
                If FrameCharts2Form.ComboBox3.SelectedItem = Rng1.Cells(77 + kk, 8).Value Then
                    PointRow = 77 + kk
                    Exit For
                End If

            End If

        Next
        ' No matching coordinate pair means nothing to plot, so all chart sections are skipped.
        If PointRow = 0 Then GoTo 100


        ' Each chart is 400 by 200 points. ChartTop is the base top position, and ChartLeft and
        ' TopOffset grow by 50 for each chart that is drawn.
        ChannelWidth = 400
        ChannelHeight = 200
        ChartTop = 50
        ChartLeft = 0
        TopOffset = 0
        SumWidth = 0
        ' The total width of columns A..N places every chart to the right of column N.
        For kk = 1 To 14
            SumWidth = SumWidth + Rng1(1, kk).Width
        Next

        ' Charts cascade only over the sections that are ticked. The first drawn chart sits at
        ' left SumWidth + 50 and top 100, the second at SumWidth + 100 and top 150, and so on, so
        ' a lone Total Deflection chart takes the first slot.
        If FrameCharts2Form.CheckBox1.Checked = True Then


            ChartLeft = ChartLeft + 50
            TopOffset = TopOffset + 50

            'X-Deflection

            On Error Resume Next
            ' Removing any chart already carrying this name makes a rerun replace the chart
            ' instead of stacking a copy. Resume Next ignores the error raised when no such chart
            ' exists.
            ws.ChartObjects("X-Deflection 2D Frame").Delete()


            Dim xlChts As Excel.ChartObjects = ws.ChartObjects
            Dim objChreports As Excel.ChartObject = xlChts.Add(SumWidth + ChartLeft, ChartTop + TopOffset, ChannelWidth, ChannelHeight)
            Dim objChdeter As Excel.Chart = objChreports.Chart
            With objChdeter
                ' Naming the ChartObject is what lets the Delete call above find this chart on the
                ' next run.
                .Parent.Name = "X-Deflection 2D Frame"

            End With

            ' The arrays hold CInt(qq / gg) - 1 points, with indexes 0 to CInt(qq / gg) - 2. With
            ' qq = 1000 and gg = 1, that is indexes 0..998, or 999 points.
            Dim DeterPointA(CInt(1 / gg * qq) - 2) As Double
            Dim DeterPointB(CInt(1 / gg * qq) - 2) As Double

            ' j starts at -1 so that the first increment gives index 0.
            j = -1

            ' Point reads go back to VariableError, so a bad cell value aborts the whole routine
            ' with "Input Error".
            On Error GoTo VariableError
            For ss = 0 To qq Step gg
                j = j + 1
                ' The loop over 0..qq can run more times than the array holds. With qq = 1000 and
                ' gg = 3, ss takes 334 values but the upper bound is CInt(333.33) - 2 = 331, so
                ' the loop stops after index 331.
                If j > CInt(1 / gg * qq) - 2 Then
                    Exit For
                End If

                DeterPointA(j) = ss * y
                ' Block j of the result table starts at row PointRow + j * 11 * q. For
                ' example, q = 4, PointRow = 80 and j = 2 read row 168. That block is plotted
                ' at time j * gg * y, so consecutive blocks sit gg steps apart on the time axis.
                DeterPointB(j) = Rng1.Cells(PointRow + j * 11 * q, 9).Value
            Next
            ' Chart formatting from here to the next section runs under Resume Next, so a failing
            ' formatting call is skipped rather than reported.
            On Error Resume Next

            objChdeter.SeriesCollection.NewSeries()
            ' Index 1 addresses the series just added to the newly created chart.
            objChdeter.SeriesCollection(1).XValues = DeterPointA
            objChdeter.SeriesCollection(1).Values = DeterPointB
            ' The scatter type places points by their numeric time values rather than treating
            ' them as evenly spaced categories.
            objChdeter.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers


            objChdeter.SeriesCollection(1).Format.Line.Weight = 1.5F
            objChdeter.SeriesCollection(1).Border.Color = RGB(0, 0, 0)

            Dim myAxis7 As Excel.Axis
            ' Both primary axes get the same treatment: no gridlines, and identical tick and
            ' border settings.
            myAxis7 = objChdeter.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            myAxis7.HasMajorGridlines = False
            myAxis7.HasMinorGridlines = False
            myAxis7.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis7.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis7.Border.LineStyle = True
            CObj(myAxis7).ExcelAxisGroup.xlPrimary.Format = False

            Dim myAxis8 As Excel.Axis
            myAxis8 = objChdeter.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            myAxis8.HasMajorGridlines = False
            myAxis8.HasMinorGridlines = False
            myAxis8.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis8.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis8.Border.LineStyle = True
            CObj(myAxis8).ExcelAxisGroup.xlPrimary.Format = False


            ' There is one series and the title comes from a text box, so the legend is turned
            ' off.
            objChdeter.HasLegend = False

            Dim PhrasString1, PhrasString2, PhrasString3, LineStrin3, LineString4 As String

            ' The title joins the two selected coordinates. For example, selections 3 and 4 give
            ' "X-Deflection at X,Y = 3 , 4".
            LineStrin3 = "X-Deflection at X,Y = "
            LineString4 = FrameCharts2Form.ComboBox2.SelectedItem
            PhrasString1 = " , "
            PhrasString2 = FrameCharts2Form.ComboBox3.SelectedItem
            PhrasString3 = LineStrin3 & LineString4 & PhrasString1 & PhrasString2

            ' The title text box sits 50 points from the chart's left edge and 1 point from its
            ' top, and is 200 by 50 points.
            objChdeter.Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters.Text = PhrasString3

            ' Screen updating is turned on while the plot area is moved 30 points from the chart
            ' top, then turned off again for the next section.
            ExcelApp.ScreenUpdating = True

            objChdeter.PlotArea.Top = 30

            ExcelApp.ScreenUpdating = False


        End If

        ' Vertical deflection follows the same pattern as the X chart, but reads column J of each
        ' block.
        If FrameCharts2Form.CheckBox2.Checked = True Then


            ChartLeft = ChartLeft + 50
            TopOffset = TopOffset + 50

            'Vertical Deflection

            On Error Resume Next
            ws.ChartObjects("Y-Deflection 2D Frame").Delete()

            Dim xlChtx As Excel.ChartObjects = ws.ChartObjects
            Dim objChrepox As Excel.ChartObject = xlChtx.Add(SumWidth + ChartLeft, ChartTop + TopOffset, ChannelWidth, ChannelHeight)
            Dim objChdex As Excel.Chart = objChrepox.Chart
            With objChdex
                .Parent.Name = "Y-Deflection 2D Frame"

            End With

            Dim DeterPointAx(CInt(1 / gg * qq) - 2) As Double
            Dim DeterPointBx(CInt(1 / gg * qq) - 2) As Double

            j = -1

            On Error GoTo VariableError
            For ss = 0 To qq Step gg
                j = j + 1
                If j > CInt(1 / gg * qq) - 2 Then
                    Exit For
                End If

                DeterPointAx(j) = ss * y
                ' Column J (10) of block j holds the plotted value.
                DeterPointBx(j) = Rng1.Cells(PointRow + j * 11 * q, 10).Value
            Next
            On Error Resume Next

            objChdex.SeriesCollection.NewSeries()
            objChdex.SeriesCollection(1).XValues = DeterPointAx
            objChdex.SeriesCollection(1).Values = DeterPointBx
            objChdex.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

            objChdex.SeriesCollection(1).Format.Line.Weight = 1.5F
            objChdex.SeriesCollection(1).Border.Color = RGB(0, 0, 0)

            Dim myAxis91 As Excel.Axis
            myAxis91 = objChdex.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            myAxis91.HasMajorGridlines = False
            myAxis91.HasMinorGridlines = False
            myAxis91.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis91.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis91.Border.LineStyle = True
            CObj(myAxis91).ExcelAxisGroup.xlPrimary.Format = False

            Dim myAxis92 As Excel.Axis
            myAxis92 = objChdex.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            myAxis92.HasMajorGridlines = False
            myAxis92.HasMinorGridlines = False
            myAxis92.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis92.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis92.Border.LineStyle = True
            CObj(myAxis92).ExcelAxisGroup.xlPrimary.Format = False

            objChdex.HasLegend = False

            Dim PhrasString11, PhrasString22, PhrasString33, LineStrin33, LineString44 As String

            LineStrin33 = "Y-Deflection at X,Y = "
            LineString44 = FrameCharts2Form.ComboBox2.SelectedItem
            PhrasString11 = " , "
            PhrasString22 = FrameCharts2Form.ComboBox3.SelectedItem
            PhrasString33 = LineStrin33 & LineString44 & PhrasString11 & PhrasString22

            objChdex.Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters.Text = PhrasString33

            ExcelApp.ScreenUpdating = True

            objChdex.PlotArea.Top = 30

            ExcelApp.ScreenUpdating = False


        End If

        If FrameCharts2Form.CheckBox3.Checked = True Then


            ChartLeft = ChartLeft + 50
            TopOffset = TopOffset + 50


            'Total Deflection

            On Error Resume Next
            ws.ChartObjects("Total Deflection 2D Frame").Delete()

            Dim xlChty As Excel.ChartObjects = ws.ChartObjects
            Dim objChrepoy As Excel.ChartObject = xlChty.Add(SumWidth + ChartLeft, ChartTop + TopOffset, ChannelWidth, ChannelHeight)
            Dim objChdey As Excel.Chart = objChrepoy.Chart
            With objChdey
                .Parent.Name = "Total Deflection 2D Frame"

            End With

            Dim DeterPointAy(CInt(1 / gg * qq) - 2) As Double
            Dim DeterPointBy(CInt(1 / gg * qq) - 2) As Double

            j = -1

            On Error GoTo VariableError
            For ss = 0 To qq Step gg
                j = j + 1
                If j > CInt(1 / gg * qq) - 2 Then
                    Exit For
                End If

                DeterPointAy(j) = ss * y
                ' Magnitude of the two deflection components. For example, I = 3 and J = 4 give (9
                ' + 16) ^ 0.5 = 5.
                DeterPointBy(j) = (Rng1.Cells(PointRow + j * 11 * q, 9).Value ^ 2 + Rng1.Cells(PointRow + j * 11 * q, 10).Value ^ 2) ^ 0.5
            Next
            On Error Resume Next

            objChdey.SeriesCollection.NewSeries()
            objChdey.SeriesCollection(1).XValues = DeterPointAy
            objChdey.SeriesCollection(1).Values = DeterPointBy
            objChdey.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

            objChdey.SeriesCollection(1).Format.Line.Weight = 1.5F
            objChdey.SeriesCollection(1).Border.Color = RGB(0, 0, 0)

            Dim myAxis71 As Excel.Axis
            myAxis71 = objChdey.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            myAxis71.HasMajorGridlines = False
            myAxis71.HasMinorGridlines = False
            myAxis71.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis71.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis71.Border.LineStyle = True
            CObj(myAxis71).ExcelAxisGroup.xlPrimary.Format = False

            Dim myAxis82 As Excel.Axis
            myAxis82 = objChdey.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            myAxis82.HasMajorGridlines = False
            myAxis82.HasMinorGridlines = False
            myAxis82.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis82.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis82.Border.LineStyle = True
            CObj(myAxis82).ExcelAxisGroup.xlPrimary.Format = False

            objChdey.HasLegend = False

            Dim PhrasString12, PhrasString22x, PhrasString33x, LineStrin33x, LineString44x As String

            LineStrin33x = "Total Deflection at X,Y = "
            LineString44x = FrameCharts2Form.ComboBox2.SelectedItem
            PhrasString12 = " , "
            PhrasString22x = FrameCharts2Form.ComboBox3.SelectedItem
            PhrasString33x = LineStrin33x & LineString44x & PhrasString12 & PhrasString22x

            objChdey.Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters.Text = PhrasString33x

            ExcelApp.ScreenUpdating = True

            objChdey.PlotArea.Top = 30

            ExcelApp.ScreenUpdating = False


        End If

        ' Moment chart, read from column K of each block.
        If FrameCharts2Form.CheckBox4.Checked = True Then


            ChartLeft = ChartLeft + 50
            TopOffset = TopOffset + 50

            'Moment

            On Error Resume Next
            ws.ChartObjects("Moment 2D Frame").Delete()


            Dim xlChta As Excel.ChartObjects = ws.ChartObjects
            Dim objChrepoa As Excel.ChartObject = xlChta.Add(SumWidth + ChartLeft, ChartTop + TopOffset, ChannelWidth, ChannelHeight)
            Dim objChdea As Excel.Chart = objChrepoa.Chart
            With objChdea
                .Parent.Name = "Moment 2D Frame"

            End With

            Dim DeterPointAa(CInt(1 / gg * qq) - 2) As Double
            Dim DeterPointBa(CInt(1 / gg * qq) - 2) As Double

            j = -1

            On Error GoTo VariableError
            For ss = 0 To qq Step gg
                j = j + 1
                If j > CInt(1 / gg * qq) - 2 Then
                    Exit For
                End If

                DeterPointAa(j) = ss * y
                ' Column K (11) of block j holds the plotted value.
                DeterPointBa(j) = Rng1.Cells(PointRow + j * 11 * q, 11).Value
            Next
            On Error Resume Next

            objChdea.SeriesCollection.NewSeries()
            objChdea.SeriesCollection(1).XValues = DeterPointAa
            objChdea.SeriesCollection(1).Values = DeterPointBa
            objChdea.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

            objChdea.SeriesCollection(1).Format.Line.Weight = 1.5F
            objChdea.SeriesCollection(1).Border.Color = RGB(0, 0, 0)

            Dim myAxis71a As Excel.Axis
            myAxis71a = objChdea.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            myAxis71a.HasMajorGridlines = False
            myAxis71a.HasMinorGridlines = False
            myAxis71a.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis71a.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis71a.Border.LineStyle = True
            CObj(myAxis71a).ExcelAxisGroup.xlPrimary.Format = False

            Dim myAxis82a As Excel.Axis
            myAxis82a = objChdea.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            myAxis82a.HasMajorGridlines = False
            myAxis82a.HasMinorGridlines = False
            myAxis82a.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis82a.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis82a.Border.LineStyle = True
            CObj(myAxis82a).ExcelAxisGroup.xlPrimary.Format = False

            objChdea.HasLegend = False

            Dim PhrasString12a, PhrasString22a, PhrasString33a, LineStrin33a, LineString44a As String

            LineStrin33a = "Moment at X,Y = "
            LineString44a = FrameCharts2Form.ComboBox2.SelectedItem
            PhrasString12a = " , "
            PhrasString22a = FrameCharts2Form.ComboBox3.SelectedItem
            PhrasString33a = LineStrin33a & LineString44a & PhrasString12a & PhrasString22a

            objChdea.Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters.Text = PhrasString33a

            ExcelApp.ScreenUpdating = True

            objChdea.PlotArea.Top = 30

            ExcelApp.ScreenUpdating = False


        End If


        ' Shear chart, read from column L of each block.
        If FrameCharts2Form.CheckBox5.Checked = True Then


            ChartLeft = ChartLeft + 50
            TopOffset = TopOffset + 50

            'Shear

            On Error Resume Next
            ws.ChartObjects("Shear 2D Frame").Delete()


            Dim xlChta1 As Excel.ChartObjects = ws.ChartObjects
            Dim objChrepoa1 As Excel.ChartObject = xlChta1.Add(SumWidth + ChartLeft, ChartTop + TopOffset, ChannelWidth, ChannelHeight)
            Dim objChdea1 As Excel.Chart = objChrepoa1.Chart
            With objChdea1
                .Parent.Name = "Shear 2D Frame"

            End With

            Dim DeterPointAs(CInt(1 / gg * qq) - 2) As Double
            Dim DeterPointBs(CInt(1 / gg * qq) - 2) As Double

            j = -1

            On Error GoTo VariableError
            For ss = 0 To qq Step gg
                j = j + 1
                If j > CInt(1 / gg * qq) - 2 Then
                    Exit For
                End If

                DeterPointAs(j) = ss * y
                ' Column L (12) of block j holds the plotted value.
                DeterPointBs(j) = Rng1.Cells(PointRow + j * 11 * q, 12).Value
            Next
            On Error Resume Next

            objChdea1.SeriesCollection.NewSeries()
            objChdea1.SeriesCollection(1).XValues = DeterPointAs
            objChdea1.SeriesCollection(1).Values = DeterPointBs
            objChdea1.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

            objChdea1.SeriesCollection(1).Format.Line.Weight = 1.5F
            objChdea1.SeriesCollection(1).Border.Color = RGB(0, 0, 0)

            Dim myAxis71a1 As Excel.Axis
            myAxis71a1 = objChdea1.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            myAxis71a1.HasMajorGridlines = False
            myAxis71a1.HasMinorGridlines = False
            myAxis71a1.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis71a1.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis71a1.Border.LineStyle = True
            CObj(myAxis71a1).ExcelAxisGroup.xlPrimary.Format = False

            Dim myAxis82a1 As Excel.Axis
            myAxis82a1 = objChdea1.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            myAxis82a1.HasMajorGridlines = False
            myAxis82a1.HasMinorGridlines = False
            myAxis82a1.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis82a1.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis82a1.Border.LineStyle = True
            CObj(myAxis82a1).ExcelAxisGroup.xlPrimary.Format = False

            objChdea1.HasLegend = False

            Dim PhrasString12b, PhrasString22b, PhrasString33b, LineStrin33b, LineString44b As String

            LineStrin33b = "Shear at X,Y = "
            LineString44b = FrameCharts2Form.ComboBox2.SelectedItem
            PhrasString12b = " , "
            PhrasString22b = FrameCharts2Form.ComboBox3.SelectedItem
            PhrasString33b = LineStrin33b & LineString44b & PhrasString12b & PhrasString22b

            objChdea1.Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters.Text = PhrasString33b

            ExcelApp.ScreenUpdating = True

            objChdea1.PlotArea.Top = 30

            ExcelApp.ScreenUpdating = False


        End If


        ' Axial force chart, read from column M of each block.
        If FrameCharts2Form.CheckBox6.Checked = True Then


            ChartLeft = ChartLeft + 50
            TopOffset = TopOffset + 50

            'Axial Force

            On Error Resume Next
            ws.ChartObjects("Axial Force 2D Frame").Delete()


            Dim xlChtax2 As Excel.ChartObjects = ws.ChartObjects
            Dim objChreaxix2 As Excel.ChartObject = xlChtax2.Add(SumWidth + ChartLeft, ChartTop + TopOffset, ChannelWidth, ChannelHeight)
            Dim objCheraxix2 As Excel.Chart = objChreaxix2.Chart
            With objCheraxix2
                .Parent.Name = "Axial Force 2D Frame"

            End With

            Dim DeterPointAax2(CInt(1 / gg * qq) - 2) As Double
            Dim DeterPointBax2(CInt(1 / gg * qq) - 2) As Double

            j = -1

            On Error GoTo VariableError
            For ss = 0 To qq Step gg
                j = j + 1
                If j > CInt(1 / gg * qq) - 2 Then
                    Exit For
                End If

                DeterPointAax2(j) = ss * y
                ' Column M (13) of block j holds the plotted value.
                DeterPointBax2(j) = Rng1.Cells(PointRow + j * 11 * q, 13).Value
            Next
            On Error Resume Next

            objCheraxix2.SeriesCollection.NewSeries()
            objCheraxix2.SeriesCollection(1).XValues = DeterPointAax2
            objCheraxix2.SeriesCollection(1).Values = DeterPointBax2
            objCheraxix2.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

            objCheraxix2.SeriesCollection(1).Format.Line.Weight = 1.5F
            objCheraxix2.SeriesCollection(1).Border.Color = RGB(0, 0, 0)

            Dim myAxis71ax2 As Excel.Axis
            myAxis71ax2 = objCheraxix2.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            myAxis71ax2.HasMajorGridlines = False
            myAxis71ax2.HasMinorGridlines = False
            myAxis71ax2.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis71ax2.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis71ax2.Border.LineStyle = True
            CObj(myAxis71ax2).ExcelAxisGroup.xlPrimary.Format = False

            Dim myAxis82ax2 As Excel.Axis
            myAxis82ax2 = objCheraxix2.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            myAxis82ax2.HasMajorGridlines = False
            myAxis82ax2.HasMinorGridlines = False
            myAxis82ax2.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis82ax2.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis82ax2.Border.LineStyle = True
            CObj(myAxis82ax2).ExcelAxisGroup.xlPrimary.Format = False

            objCheraxix2.HasLegend = False

            Dim PhrasString12bx2, PhrasString22bx2, PhrasString33bx2, LineStrin33bx2, LineString44bx2 As String

            LineStrin33bx2 = "Axial Force at X,Y = "
            LineString44bx2 = FrameCharts2Form.ComboBox2.SelectedItem
            PhrasString12bx2 = " , "
            PhrasString22bx2 = FrameCharts2Form.ComboBox3.SelectedItem
            PhrasString33bx2 = LineStrin33bx2 & LineString44bx2 & PhrasString12bx2 & PhrasString22bx2

            objCheraxix2.Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters.Text = PhrasString33bx2

            ExcelApp.ScreenUpdating = True

            objCheraxix2.PlotArea.Top = 30

            ExcelApp.ScreenUpdating = False


        End If

        ' (+) side stress chart, read from column N of each block.
        If FrameCharts2Form.CheckBox7.Checked = True Then


            ChartLeft = ChartLeft + 50
            TopOffset = TopOffset + 50

            '(+) Side Stress
            On Error Resume Next
            ws.ChartObjects("(+) Side Stress 2D Frame").Delete()


            Dim xlChta1x As Excel.ChartObjects = ws.ChartObjects
            Dim objChrepoa1x As Excel.ChartObject = xlChta1x.Add(SumWidth + ChartLeft, ChartTop + TopOffset, ChannelWidth, ChannelHeight)
            Dim objChdea1x As Excel.Chart = objChrepoa1x.Chart
            With objChdea1x
                .Parent.Name = "(+) Side Stress 2D Frame"

            End With

            Dim DeterPointAsx(CInt(1 / gg * qq) - 2) As Double
            Dim DeterPointBsx(CInt(1 / gg * qq) - 2) As Double

            j = -1

            On Error GoTo VariableError
            For ss = 0 To qq Step gg
                j = j + 1
                If j > CInt(1 / gg * qq) - 2 Then
                    Exit For
                End If

                DeterPointAsx(j) = ss * y
                ' Column N (14) of block j holds the plotted value.
                DeterPointBsx(j) = Rng1.Cells(PointRow + j * 11 * q, 14).Value
            Next
            On Error Resume Next

            objChdea1x.SeriesCollection.NewSeries()
            objChdea1x.SeriesCollection(1).XValues = DeterPointAsx
            objChdea1x.SeriesCollection(1).Values = DeterPointBsx
            objChdea1x.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

            objChdea1x.SeriesCollection(1).Format.Line.Weight = 1.5F
            objChdea1x.SeriesCollection(1).Border.Color = RGB(0, 0, 0)

            Dim myAxis71a1x As Excel.Axis
            myAxis71a1x = objChdea1x.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            myAxis71a1x.HasMajorGridlines = False
            myAxis71a1x.HasMinorGridlines = False
            myAxis71a1x.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis71a1x.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis71a1x.Border.LineStyle = True
            CObj(myAxis71a1x).ExcelAxisGroup.xlPrimary.Format = False

            Dim myAxis82a1x As Excel.Axis
            myAxis82a1x = objChdea1x.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            myAxis82a1x.HasMajorGridlines = False
            myAxis82a1x.HasMinorGridlines = False
            myAxis82a1x.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis82a1x.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis82a1x.Border.LineStyle = True
            CObj(myAxis82a1x).ExcelAxisGroup.xlPrimary.Format = False

            objChdea1x.HasLegend = False

            Dim PhrasString12bx, PhrasString22bx, PhrasString33bx, LineStrin33bx, LineString44bx As String

            LineStrin33bx = "(+) Side Stress at X,Y = "
            LineString44bx = FrameCharts2Form.ComboBox2.SelectedItem
            PhrasString12bx = " , "
            PhrasString22bx = FrameCharts2Form.ComboBox3.SelectedItem
            PhrasString33bx = LineStrin33bx & LineString44bx & PhrasString12bx & PhrasString22bx

            objChdea1x.Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters.Text = PhrasString33bx

            ExcelApp.ScreenUpdating = True

            objChdea1x.PlotArea.Top = 30

            ExcelApp.ScreenUpdating = False


        End If

        ' (-) side stress chart, read from column O of each block.
        If FrameCharts2Form.CheckBox8.Checked = True Then


            ChartLeft = ChartLeft + 50
            TopOffset = TopOffset + 50

            '(-) Side Stress
            On Error Resume Next
            ws.ChartObjects("(-) Side Stress 2D Frame").Delete()


            Dim xlChta1y As Excel.ChartObjects = ws.ChartObjects
            Dim objChrepoa1y As Excel.ChartObject = xlChta1y.Add(SumWidth + ChartLeft, ChartTop + TopOffset, ChannelWidth, ChannelHeight)
            Dim objChdea1y As Excel.Chart = objChrepoa1y.Chart
            With objChdea1y
                .Parent.Name = "(-) Side Stress 2D Frame"

            End With

            Dim DeterPointAsy(CInt(1 / gg * qq) - 2) As Double
            Dim DeterPointBsy(CInt(1 / gg * qq) - 2) As Double

            j = -1

            On Error GoTo VariableError
            For ss = 0 To qq Step gg
                j = j + 1
                If j > CInt(1 / gg * qq) - 2 Then
                    Exit For
                End If

                DeterPointAsy(j) = ss * y
                ' Column O (15) of block j holds the plotted value.
                DeterPointBsy(j) = Rng1.Cells(PointRow + j * 11 * q, 15).Value
            Next
            On Error Resume Next

            objChdea1y.SeriesCollection.NewSeries()
            objChdea1y.SeriesCollection(1).XValues = DeterPointAsy
            objChdea1y.SeriesCollection(1).Values = DeterPointBsy
            objChdea1y.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

            objChdea1y.SeriesCollection(1).Format.Line.Weight = 1.5F
            objChdea1y.SeriesCollection(1).Border.Color = RGB(0, 0, 0)

            Dim myAxis71a1y As Excel.Axis
            myAxis71a1y = objChdea1y.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            myAxis71a1y.HasMajorGridlines = False
            myAxis71a1y.HasMinorGridlines = False
            myAxis71a1y.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis71a1y.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis71a1y.Border.LineStyle = True
            CObj(myAxis71a1y).ExcelAxisGroup.xlPrimary.Format = False

            Dim myAxis82a1y As Excel.Axis
            myAxis82a1y = objChdea1y.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            myAxis82a1y.HasMajorGridlines = False
            myAxis82a1y.HasMinorGridlines = False
            myAxis82a1y.MajorTickMark = CType(-1, Excel.XlTickMark)
            myAxis82a1y.MinorTickMark = CType(0, Excel.XlTickMark)
            myAxis82a1y.Border.LineStyle = True
            CObj(myAxis82a1y).ExcelAxisGroup.xlPrimary.Format = False

            objChdea1y.HasLegend = False

            Dim PhrasString12bx1y, PhrasString22bx1y, PhrasString33bx1y, LineStrin33bx1y, LineString44bx1y As String

            LineStrin33bx1y = "(-) Side Stress at X,Y = "
            LineString44bx1y = FrameCharts2Form.ComboBox2.SelectedItem
            PhrasString12bx1y = " , "
            PhrasString22bx1y = FrameCharts2Form.ComboBox3.SelectedItem
            PhrasString33bx1y = LineStrin33bx1y & LineString44bx1y & PhrasString12bx1y & PhrasString22bx1y

            objChdea1y.Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters.Text = PhrasString33bx1y

            ExcelApp.ScreenUpdating = True

            objChdea1y.PlotArea.Top = 30

            ExcelApp.ScreenUpdating = False


        End If
100:

        ' Label 100 is reached after the last chart section or by an early jump. If any chart
        ' section ran, Resume Next is still in force here, so errors in the scrolling code below
        ' are ignored.
        ExcelApp.ScreenUpdating = True
        FrameCharts2Form.Dispose()

        ' The A..N width is measured again here because SumWidth is still 0 when an early jump
        ' skipped its loop.
        SumWidth2 = 0
        For ll = 1 To 14
            SumWidth2 = SumWidth2 + Rng1(1, ll).Width
        Next

        SumWidth3 = SumWidth2
        ' The scroll target is the A..N width plus one chart width plus 25 points.
        SumWidth2 = SumWidth2 + ChannelWidth + 25

        ' Adds columns from O rightward until the running width passes the target. If every column
        ' is 48 points wide, the target is 672 + 400 + 25 = 1097, and adding columns O..W gives
        ' 672 + 9 * 48 = 1104, so the loop exits at ll = 23.
        For ll = 15 To 40
            SumWidth3 = SumWidth3 + Rng1(1, ll).Width
            If SumWidth3 > SumWidth2 Then
                Exit For
            End If
        Next

        ' If no column passes the target, the For loop finishes with ll = 41.
        tt = ll

        ' Each tt selects row 10 of column tt. Goto selects that cell and scrolls the window to
        ' it, bringing the chart area into view.
        If tt = 14 Then
            ExcelApp.Goto(ws.Range("N10"))
        End If

        If tt = 15 Then
            ExcelApp.Goto(ws.Range("O10"))
        End If

        If tt = 16 Then
            ExcelApp.Goto(ws.Range("P10"))
        End If


        If tt = 17 Then
            ExcelApp.Goto(ws.Range("Q10"))
        End If

        If tt = 18 Then
            ExcelApp.Goto(ws.Range("R10"))
        End If

        If tt = 19 Then
            ExcelApp.Goto(ws.Range("S10"))
        End If

        If tt = 20 Then
            ExcelApp.Goto(ws.Range("T10"))
        End If

        If tt = 21 Then
            ExcelApp.Goto(ws.Range("U10"))
        End If

        If tt = 22 Then
            ExcelApp.Goto(ws.Range("V10"))
        End If

        If tt = 23 Then
            ExcelApp.Goto(ws.Range("W10"))
        End If

        If tt = 24 Then
            ExcelApp.Goto(ws.Range("X10"))
        End If

        If tt = 25 Then
            ExcelApp.Goto(ws.Range("Y10"))
        End If

        If tt = 26 Then
            ExcelApp.Goto(ws.Range("Z10"))
        End If

        If tt = 27 Then
            ExcelApp.Goto(ws.Range("AA10"))
        End If

        If tt = 28 Then
            ExcelApp.Goto(ws.Range("AB10"))
        End If

        If tt = 29 Then
            ExcelApp.Goto(ws.Range("AC10"))
        End If

        If tt = 30 Then
            ExcelApp.Goto(ws.Range("AD10"))
        End If

        If tt = 31 Then
            ExcelApp.Goto(ws.Range("AE10"))
        End If

        If tt = 32 Then
            ExcelApp.Goto(ws.Range("AF10"))
        End If

        If tt = 33 Then
            ExcelApp.Goto(ws.Range("AG10"))
        End If

        If tt = 34 Then
            ExcelApp.Goto(ws.Range("AH10"))
        End If

        If tt = 35 Then
            ExcelApp.Goto(ws.Range("AI10"))
        End If

        If tt = 36 Then
            ExcelApp.Goto(ws.Range("AJ10"))
        End If

        If tt = 37 Then
            ExcelApp.Goto(ws.Range("AK10"))
        End If

        If tt = 38 Then
            ExcelApp.Goto(ws.Range("AL10"))
        End If

        If tt = 39 Then
            ExcelApp.Goto(ws.Range("AM10"))
        End If

        If tt = 40 Then
            ExcelApp.Goto(ws.Range("AN10"))
        End If

        ' Covers the ll = 41 case left by a loop that never exits early; the view stops at AN10.
        If tt > 40 Then
            ExcelApp.Goto(ws.Range("AN10"))
        End If

        ' Exit Sub keeps the normal path from falling into the error handler below.
        Exit Sub


' Errors raised before the first chart section, or while a chart's points are read, land here.
' These include an unreadable cell value and the CInt overflow from a zero or blank time step.
' This path exits without passing label 100, so it turns screen updating back on itself.
VariableError:
        ExcelApp.ScreenUpdating = True
        FrameCharts2Form.Dispose()
        ' A critical "Input Error" box is the only report. Charts completed before the error stay
        ' on the sheet.
        Msg = "Input Error"
        Style = vbCritical
        Title = "2D Frame"
        Response = MsgBox(Msg, Style, Title)


    End Sub

End Class
