' Builds an Excel scatter chart of a two-dimensional frame model from the active worksheet's
' template, then selects a cell just right of the chart. It first checks fixed header cells,
' blanks non-numeric entries in the member table (rows 6 to 35) and the node table (rows 37 to
' 66), and reads up to 30 nodes and 30 members. From these it derives member lengths, direction
' cosines and stiffness, and it replaces any earlier chart named "Static 2D Frame Model". Every
' member, load, spring, support, weight, hinge and marker becomes its own series, added in a fixed
' order, and each series index is the sum of the counts drawn before it. All symbol sizes scale
' with the larger model extent, and any failed check shows a message and jumps to the common exit.
Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region " Two Dimensional Frame"

    ''' <summary>
    ''' Node k lives on sheet row 36 + k and member k on row 5 + k, and the arrays are sized 0 to
    ''' count with index 0 unused, so the loops run from 1. Two error regimes apply: until the chart
    ''' is about to be replaced, any runtime error jumps to L1 and shows "Input Error"; after that,
    ''' errors are skipped statement by statement so one failing chart call does not stop the
    ''' drawing.
    ''' </summary>
    Private Sub ShowStatic2DFrame()
        ' This covers the whole read and check phase, so a cell that cannot be converted to a
        ' number, or a node index outside an array, ends at the L1 message rather than in the
        ' caller.
        On Error GoTo L1

        Dim ChartHeight, ChartWidth As Integer
        Dim xxx, xxxx, xxxZ, xxxxZ As Double
        Dim Area() As Double
        Dim WWave, Zave, Mave As Double
        Dim xAxis, yAxis As Excel.Axis
        Dim tt As Integer
        Dim cwdth, tlc, cWdth3 As Double
        Dim Px(), Py(), co(), CS1() As Double
        Dim t, nPx, nPy, nDl, nKr, nKx, nKy, nMo, nHi, nHj, nRr, nWt, nCi, nCj, nRx, nRy As Integer
        Dim Dx1, Dx2 As Double
        Dim qa(), ql(), ThetaXY(), DelX(), DelY(), w1(), w2(), E() As Double
        Dim ii(), jj() As Integer
        Dim Wex(), Wey() As Double
        Dim i, j As Integer
        Dim chartLeft As Double
        Dim A1(), A2(), A3() As Double
        Dim Pmax, Pxmax, Pymax, fact2, w1max, Zmax, WWi, Mmax, Wmax, Wxmax, Wymax As Double
        Dim Sxmx, Symx, w1min, Zmin, Mmin, Sxmn, Symn As Double
        Dim mj() As Double
        Dim MyMsg As String
        Dim chartObjs As Excel.ChartObjects
        Dim chartobj As Excel.ChartObject
        Dim zz, nMem As Integer
        Dim ch As Excel.Chart
        Dim xx(), yy() As Double
        Dim result As MsgBoxResult
        Dim rng As Excel.Range
        Dim ZR1(), CS2() As Double
        Dim ShtName As String
        Dim Wsx(), Wsy() As Double
        Dim MSGStyle As MsgBoxStyle
        Dim MyMsgTitle As String
        Dim Kx(), Ky() As Double
        Dim curvex(), curvey() As Double
        ' Everything is read from and drawn on whatever sheet is active when the routine runs, so
        ' the template sheet must be the active one.
        Dim ws As Excel.Worksheet = ExcelApp.ActiveSheet

        ' Anchoring at A1 makes rng.Cells(r, c) address sheet row r and column c directly, and
        ' every fixed position below depends on that.
        rng = ws.Range("A1")

        'check for module
        If rng.Cells(3, 2).Value = "Static 2D Frame Module" Then
        Else
            MyMsg = "Static 2D Frame Module template needs to be loaded."
            MSGStyle = MsgBoxStyle.OkOnly
            MyMsgTitle = "Static 2D Frame"
            result = MsgBox(MyMsg, MSGStyle, MyMsgTitle)
            GoTo 100
        End If

        'is there any beam data?
        For i = 0 To 7 Step 1
            If IsNumeric(rng.Cells(6, 2 + i).Value) = True Then
            Else
                MyMsg = "Beam template needs to be loaded; or it has" + vbCrLf + "been changed and needs to be reloaded; or" + vbCrLf + _
                 "there is insufficient beam data"
                MSGStyle = MsgBoxStyle.OkOnly
                MyMsgTitle = "Static 2D Frame"
                result = MsgBox(MyMsg, MSGStyle, MyMsgTitle)
                GoTo 100
            End If
        Next

        For i = 0 To 2 Step 1
            ' Likewise the first node row, columns B to D, must hold a node number and its x and y
            ' coordinates.
            If IsNumeric(rng.Cells(37, 2 + i).Value) = True Then
            Else
                MyMsg = "Beam template needs to be loaded; or it has" + vbCrLf + "been changed and needs to be reloaded; or" + vbCrLf + _
                 "there is insufficient beam data"
                MSGStyle = MsgBoxStyle.OkOnly
                MyMsgTitle = "Static 2D Frame"
                result = MsgBox(MyMsg, MSGStyle, MyMsgTitle)
                GoTo 100
            End If
        Next

        ' Each of these checks compares one header cell with its expected caption. All later reads
        ' use fixed row and column numbers, so a moved or renamed header means the data would be
        ' read from the wrong cells. On any mismatch the routine jumps to label 100, which skips
        ' the drawing.
        If rng.Cells(5, 3).Value <> "node i" Then
            MyMsg = "Beam template needs to be loaded; or it has" + vbCrLf + "been changed and needs to be reloaded; or" + vbCrLf + _
             "there is insufficient beam data"
            MSGStyle = MsgBoxStyle.OkOnly
            MyMsgTitle = "Static 2D Frame"
            result = MsgBox(MyMsg, MSGStyle, MyMsgTitle)
            GoTo 100
        End If

        If rng.Cells(3, 16).Value <> "About" Then
            MyMsg = "Beam template needs to be loaded; or it has" + vbCrLf + "been changed and needs to be reloaded; or" + vbCrLf + _
             "there is insufficient beam data"
            MSGStyle = MsgBoxStyle.OkOnly
            MyMsgTitle = "Static 2D Frame"
            result = MsgBox(MyMsg, MSGStyle, MyMsgTitle)
            GoTo 100
        End If

        If rng.Cells(5, 7).Value <> "E" Then
            MyMsg = "Beam template needs to be loaded; or it has" + vbCrLf + "been changed and needs to be reloaded; or" + vbCrLf + _
             "there is insufficient beam data"
            MSGStyle = MsgBoxStyle.OkOnly
            MyMsgTitle = "Static 2D Frame"
            result = MsgBox(MyMsg, MSGStyle, MyMsgTitle)
            GoTo 100
        End If

        If rng.Cells(5, 8).Value <> "I" Then
            MyMsg = "Beam template needs to be loaded; or it has" + vbCrLf + "been changed and needs to be reloaded; or" + vbCrLf + _
             "there is insufficient beam data"
            MSGStyle = MsgBoxStyle.OkOnly
            MyMsgTitle = "Static 2D Frame"
            result = MsgBox(MyMsg, MSGStyle, MyMsgTitle)
            GoTo 100
        End If

        If rng.Cells(36, 2).Value <> "Node #" Then
            MyMsg = "Beam template needs to be loaded; or it has" + vbCrLf + "been changed and needs to be reloaded; or" + vbCrLf + _
             "there is insufficient beam data"
            MSGStyle = MsgBoxStyle.OkOnly
            MyMsgTitle = "Static 2D Frame"
            result = MsgBox(MyMsg, MSGStyle, MyMsgTitle)
            GoTo 100
        End If

        If rng.Cells(36, 3).Value <> "x" Then
            MyMsg = "Beam template needs to be loaded; or it has" + vbCrLf + "been changed and needs to be reloaded; or" + vbCrLf + _
             "there is insufficient beam data"
            MSGStyle = MsgBoxStyle.OkOnly
            MyMsgTitle = "Static 2D Frame"
            result = MsgBox(MyMsg, MSGStyle, MyMsgTitle)
            GoTo 100
        End If

        If rng.Cells(36, 4).Value <> "y" Then
            MyMsg = "Beam template needs to be loaded; or it has" + vbCrLf + "been changed and needs to be reloaded; or" + vbCrLf + _
             "there is insufficient beam data"
            MSGStyle = MsgBoxStyle.OkOnly
            MyMsgTitle = "Static 2D Frame"
            result = MsgBox(MyMsg, MSGStyle, MyMsgTitle)
            GoTo 100
        End If

        If rng.Cells(36, 8).Value <> "Px" Then
            MyMsg = "Beam template needs to be loaded; or it has" + vbCrLf + "been changed and needs to be reloaded; or" + vbCrLf + _
             "there is insufficient beam data"
            MSGStyle = MsgBoxStyle.OkOnly
            MyMsgTitle = "Static 2D Frame"
            result = MsgBox(MyMsg, MSGStyle, MyMsgTitle)
            GoTo 100
        End If

        If rng.Cells(36, 10).Value <> "Moment" Then
            MyMsg = "Beam template needs to be loaded; or it has" + vbCrLf + "been changed and needs to be reloaded; or" + vbCrLf + _
             "there is insufficient beam data"
            MSGStyle = MsgBoxStyle.OkOnly
            MyMsgTitle = "Static 2D Frame"
            result = MsgBox(MyMsg, MSGStyle, MyMsgTitle)
            GoTo 100
        End If
        'end of check

        'Delete definition data
        For i = 0 To 29 Step 1
            For j = 0 To 14 Step 1
                ' Any cell in the member block, rows 6 to 35 and columns B to P, that does not
                ' read as numeric is cleared. Stray text therefore becomes an empty cell, which
                ' the later IsNothing tests treat as zero or as not given, instead of failing a
                ' numeric conversion. Header rows 5 and 36 lie outside both blocks and are never
                ' touched.
                If IsNumeric(rng.Cells(6 + i, 2 + j).Value) = True Then
                Else
                    rng.Cells(6 + i, 2 + j).ClearContents()
                End If
            Next
        Next

        'Delete definition data
        For i = 0 To 29 Step 1
            For j = 0 To 14 Step 1
                ' The same clearing is applied to the node block, rows 37 to 66 and columns B to
                ' P.
                If IsNumeric(rng.Cells(37 + i, 2 + j).Value) = True Then
                Else
                    rng.Cells(37 + i, 2 + j).ClearContents()
                End If
            Next
        Next

        ' Screen updating stays off while dozens of series are added and is turned back on at
        ' label 100 or in the L1 handler.
        ExcelApp.ScreenUpdating = False

        ShtName = ws.Name

        'find number of nodes
        t = 0
        ' The node count is the number of consecutive non-empty x cells in column C from row 37,
        ' stopping at the first blank and capped at 30. Example: x values in rows 37 to 40 and a
        ' blank in row 41 give t = 4. Nodes after a blank row are not counted.
        Do Until IsNothing(rng.Cells(37 + t, 3).Value) = True
            t = t + 1
            If t > 30 Then
                t = 30
                Exit Do
            End If
        Loop
        zz = t

        'dimension arrays
        ReDim xx(zz), yy(zz), Px(zz), Py(zz), Kx(zz), Ky(zz), ZR1(zz), mj(zz), DelX(zz), DelY(zz), ThetaXY(zz), co(zz)

        'find number of members
        t = 0
        ' The member count works the same way on the node-i column C from row 6, also capped at
        ' 30, so the member table must not have gaps either.
        Do Until IsNothing(rng.Cells(6 + t, 3).Value) = True
            t = t + 1
            If t > 30 Then
                t = 30
                Exit Do
            End If
        Loop
        nMem = t

        'dimension arrays
        ReDim ii(nMem), jj(nMem), A1(nMem), A2(nMem), A3(nMem), Wsx(nMem), Wex(nMem), Wsy(nMem), Wey(nMem), w1(nMem), _
        Area(nMem), ql(nMem), qa(nMem), CS1(nMem), CS2(nMem), E(nMem), w2(nMem)

        'Get node coordinates and member data from spreadsheet
        t = 0
        ' Node k's coordinates come from row 36 + k, so node numbers are assumed to run 1, 2, 3
        ' and so on down the table in order.
        For i = 1 To zz Step 1
            xx(i) = rng.Cells(36 + i, 3).Value
            yy(i) = rng.Cells(36 + i, 4).Value
        Next

        For i = 1 To nMem Step 1
            ' Node numbers are checked here only against the upper bound zz. The check for numbers
            ' of zero or less happens in the geometry loop, which runs before any array is indexed
            ' with these values.
            ii(i) = rng.Cells(5 + i, 3).Value
            If ii(i) > zz Then
                MsgBox("element node number not defined", MsgBoxStyle.OkOnly)
                GoTo 100
            End If

            jj(i) = rng.Cells(5 + i, 5).Value
            t = t + 1
            If jj(i) > zz Then
                MsgBox("element node number not defined", MsgBoxStyle.OkOnly)
                GoTo 100
            End If

            E(i) = rng.Cells(5 + i, 7).Value
            ' Any E value other than 30,000,000 is overwritten, both in the array and in the sheet
            ' cell, so every member ends up with that modulus.
            If E(i) <> 30000000.0# Then
                rng.Cells(5 + i, 7).Value = 30000000
                E(i) = 30000000.0#
            End If

            If i > 1 Then
                If E(i) = 0.0# Then E(i) = E(i - 1)
            End If

            w2(i) = rng.Cells(5 + i, 8).Value
            If w2(i) < 1.0# Then
                rng.Cells(5 + i, 8).Value = 1
                w2(i) = 1.0#
            End If
            If w2(i) > 10.0# Then
                rng.Cells(5 + i, 8).Value = 10
                w2(i) = 10.0#
            End If

            If i > 1 Then
                If w2(i) = 0.0# Then w2(i) = w2(i - 1)
            End If

            w1(i) = E(i) * w2(i)

            Area(i) = rng.Cells(5 + i, 9).Value
            If i > 1 Then
                If Area(i) = 0.0# Then Area(i) = Area(i - 1)
            End If

            ql(i) = rng.Cells(5 + i, 10).Value

            ' qa is area times the column J value. A nonzero qa later puts three load markers
            ' along the member.
            qa(i) = Area(i) * ql(i)
        Next

        'find member stiffness range
        w1max = w1(1)
        w1min = w1(1)
        WWave = 0.0#

        For i = 1 To nMem Step 1
            If w1max < w1(i) Then w1max = w1(i)
            If w1min > w1(i) Then w1min = w1(i)
            WWave = WWave + w1(i)
        Next
        WWave = WWave / nMem

        'member geometry
        WWi = 0.0#
        For i = 1 To nMem Step 1

            ' Node numbers are read again from columns C and E and checked for being positive and
            ' distinct before they are used as indexes into xx and yy.
            ii(i) = rng.Cells(5 + i, 3).Value
            If ii(i) <= 0 Then
                MsgBox("node number i must be > 0", MsgBoxStyle.OkOnly)
                GoTo 100
            End If

            jj(i) = rng.Cells(5 + i, 5).Value

            If jj(i) <= 0 Then
                MsgBox("node number j must be > 0", MsgBoxStyle.OkOnly)
                GoTo 100
            End If

            If ii(i) = jj(i) Then
                MsgBox("node number i must be different than node number j for the same element", MsgBoxStyle.OkOnly)
                GoTo 100
            End If

            ' A2 and A3 are the absolute x and y spans of the member, and A1 is its length. A zero
            ' length, meaning both nodes share coordinates, stops the routine.
            A2(i) = Math.Abs(xx(jj(i)) - xx(ii(i)))
            A3(i) = Math.Abs(yy(jj(i)) - yy(ii(i)))
            A1(i) = (A2(i) ^ 2 + A3(i) ^ 2) ^ 0.5

            If A1(i) <= 0.0# Then
                MsgBox("element length must be > 0", MsgBoxStyle.OkOnly)
                GoTo 100
            End If

            'Find angle for x-direction
            If xx((jj(i))) > xx(ii(i)) Then
                ' The eight branches below give CS1 and CS2 the signs of the direction from node i
                ' to node j, so that together they equal (xj − xi)/L and (yj − yi)/L. Example: i
                ' at (0, 0) and j at (−3, 4) give L = 5, CS1 = −0.6 and CS2 = 0.8. The hinge
                ' markers use these values to step along the member.
                If yy(jj(i)) = yy(ii(i)) Then
                    CS1(i) = 1.0#
                    CS2(i) = 0.0#
                End If
            End If

            If xx((jj(i))) > xx(ii(i)) Then
                If yy(jj(i)) > yy(ii(i)) Then
                    CS1(i) = A2(i) / A1(i)
                    CS2(i) = A3(i) / A1(i)
                End If
            End If

            If xx((jj(i))) = xx(ii(i)) Then
                If yy(jj(i)) > yy(ii(i)) Then
                    CS1(i) = 0.0#
                    CS2(i) = 1.0#
                End If
            End If

            If xx((jj(i))) < xx(ii(i)) Then
                If yy(jj(i)) > yy(ii(i)) Then
                    CS1(i) = -1 * A2(i) / A1(i)
                    CS2(i) = A3(i) / A1(i)
                End If
            End If

            If xx((jj(i))) < xx(ii(i)) Then
                If yy(jj(i)) = yy(ii(i)) Then
                    CS1(i) = -1.0#
                    CS2(i) = 0.0#
                End If
            End If

            If xx((jj(i))) < xx(ii(i)) Then
                If yy(jj(i)) < yy(ii(i)) Then
                    CS1(i) = -1 * A2(i) / A1(i)
                    CS2(i) = -1 * A3(i) / A1(i)
                End If
            End If

            If xx((jj(i))) = xx(ii(i)) Then
                If yy(jj(i)) < yy(ii(i)) Then
                    CS1(i) = 0.0#
                    CS2(i) = -1.0#
                End If
            End If

            If xx((jj(i))) > xx(ii(i)) Then
                If yy(jj(i)) < yy(ii(i)) Then
                    CS1(i) = A2(i) / A1(i)
                    CS2(i) = -1 * A3(i) / A1(i)
                End If
            End If
        Next

        'Set chart values for plotting
        Sxmn = xx(1)
        ' Extents are taken over every node read, including nodes that no member uses.
        Sxmx = xx(1)
        Symn = yy(1)
        Symx = yy(1)
        For i = 1 To zz
            If Sxmn > xx(i) Then Sxmn = xx(i)
            If Sxmx < xx(i) Then Sxmx = xx(i)
            If Symn > yy(i) Then Symn = yy(i)
            If Symx < yy(i) Then Symx = yy(i)
        Next
        ' If one extent is under a tenth of the other, it is widened to exactly a tenth. Example:
        ' a vertical column with x = 0 and y from 0 to 10 gets Sxmx = 1. This keeps the chart's
        ' aspect calculation and the axis ranges from collapsing to zero width.
        If Math.Abs(Sxmx - Sxmn) < 0.1 * Math.Abs(Symx - Symn) Then
            Sxmx = Sxmn + 0.1 * (Math.Abs(Symx - Symn))
        End If
        If Math.Abs(Symx - Symn) < 0.1 * Math.Abs(Sxmx - Sxmn) Then
            Symx = Symn + 0.1 * (Math.Abs(Sxmx - Sxmn))
        End If
        ' WWi is the larger of the two, possibly widened, extents. It is the single length scale
        ' for every symbol: force arrows reach at most 0.1·WWi, and springs are 0.1·WWi long.
        If WWi < Math.Abs(Sxmx - Sxmn) Then WWi = Math.Abs(Sxmx - Sxmn)
        If WWi < Math.Abs(Symx - Symn) Then WWi = Math.Abs(Symx - Symn)

        ' From here on every failing statement is skipped and execution continues with the next
        ' one, so the L1 handler no longer fires. Deleting a chart that does not exist is one of
        ' the errors this absorbs.
        On Error Resume Next
        ' Removing the earlier chart by name means each run replaces the model rather than
        ' stacking a new chart on top.
        ws.ChartObjects("Static 2D Frame Model").Delete()
        chartObjs = ws.ChartObjects

        ' The longer extent gets 400 points and the other side is scaled in proportion, with a
        ' floor of 150. Example: an x extent of 20 and a y extent of 10 give a width of 400 and a
        ' height of 200. A y extent of 5 would give 100, which is raised to 150. Equal extents
        ' take the first branch and give a 400 by 400 chart.
        If Math.Abs(Symx - Symn) >= Math.Abs(Sxmx - Sxmn) Then
            ChartHeight = 400
            ChartWidth = CInt(400 * (Sxmx - Sxmn) / (Symx - Symn))
            If ChartWidth < 150 Then ChartWidth = 150
        End If

        If Math.Abs(Sxmx - Sxmn) > Math.Abs(Symx - Symn) Then
            ChartWidth = 400
            ChartHeight = CInt(400 * (Symx - Symn) / (Sxmx - Sxmn))
            If ChartHeight < 150 Then ChartHeight = 150
        End If

        ' The chart's left edge is the summed width of columns A to Q, so it sits just right of
        ' the input tables, 25 points from the top.
        chartLeft = 0.0#
        For i = 1 To 17
            chartLeft = chartLeft + rng(1, i).Width
        Next

        chartobj = chartObjs.Add(chartLeft, 25, ChartWidth, ChartHeight)
        ch = chartobj.Chart
        With ch
            ' The name set here is what the delete step looks up on the next run.
            .Parent.Name = "Static 2D Frame Model"
        End With

        ReDim curvex(2), curvey(2)

        ' Each member is drawn as three points: node i, the midpoint and node j. The midpoint
        ' exists only to carry the member's label. The loop adds exactly nMem series, so member k
        ' is series k, and every later index is offset from nMem.
        For i = 1 To nMem Step 1
            curvey(0) = yy(ii(i))
            curvey(1) = (yy(ii(i)) + yy(jj(i))) / 2.0#
            curvey(2) = yy(jj(i))
            curvex(0) = xx(ii(i))
            curvex(1) = (xx(ii(i)) + xx(jj(i))) / 2.0#
            curvex(2) = xx(jj(i))

            ch.SeriesCollection.NewSeries()
            ch.SeriesCollection(i).XValues = curvex
            ch.SeriesCollection(i).Values = curvey

            ch.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
            If w1(i) < (WWave + w1min) / 2.0# Then ch.SeriesCollection(i).Format.Line.Weight = 1.0F
            If w1(i) >= (WWave + w1min) / 2.0# And w1(i) <= (WWave + w1max) / 2.0# Then ch.SeriesCollection(i).Format.Line.Weight = 3.0F
            If w1(i) > (WWave + w1max) / 2.0# Then ch.SeriesCollection(i).Format.Line.Weight = 5.0F
            ch.SeriesCollection(i).Border.Color = RGB(0, 0, 0)

            ch.SeriesCollection(i).ApplyDataLabels(AutoText:=True, LegendKey:=False, ShowSeriesName:=False, _
            ShowCategoryName:=True, ShowValue:=False, ShowPercentage:=False, ShowBubbleSize:=False)

            ' Labels are placed by point position: point 2, the midpoint, shows the member label
            ' from column B, point 1 shows the node i number from column C, and point 3 shows the
            ' node j number from column E.
            ch.SeriesCollection(i).Points(2).DataLabel.Text = rng.Cells(5 + i, 2).Text
            ch.SeriesCollection(i).Points(1).DataLabel.Text = rng.Cells(5 + i, 3).Text
            ch.SeriesCollection(i).Points(3).DataLabel.Text = rng.Cells(5 + i, 5).Text

            With ch.SeriesCollection(i).Characters(Start:=1, Length:=2).Font
                .Name = "Arial"
                .FontStyle = "Regular"
                .Size = 8
                .Strikethrough = False
                .Superscript = False
                .Subscript = False
                .OutlineFont = False
                .Shadow = False
            End With

            With ch.SeriesCollection(i).DataLabels.Format.Fill
                .Visible = True
                .Solid()
                .ForeColor.RGB = RGB(255, 255, 255)
                .Transparency = 0
            End With

            ' Centred, the labels sit on the points. Their white fill
            ' hides the line under them.
            ch.SeriesCollection(i).DataLabels.Position = Excel.XlDataLabelPosition.xlLabelPositionCenter

            ' The two end labels get a yellow fill instead of white, so node numbers can be told
            ' apart from the member label at the midpoint.
            ch.SeriesCollection(i).DataLabels(1).Format.Fill.Forecolor.RGB = RGB(255, 255, 0)
            ch.SeriesCollection(i).DataLabels(3).Format.Fill.Forecolor.RGB = RGB(255, 255, 0)

        Next

        ' Empty load cells count as zero. Pxmax and Pymax track magnitudes, so the arrow scale
        ' ignores sign.
        Pxmax = 0.0#
        For i = 1 To zz Step 1
            If IsNothing(rng.Cells(36 + i, 8).Value) = True Then
                Px(i) = 0.0#
            Else
                Px(i) = rng.Cells(36 + i, 8).Value
            End If

            If Math.Abs(Px(i)) > Pxmax Then Pxmax = Math.Abs(Px(i))
        Next
        Pymax = 0.0#
        For i = 1 To zz Step 1
            If IsNothing(rng.Cells(36 + i, 9).Value) = True Then
                Py(i) = 0.0#
            Else
                Py(i) = rng.Cells(36 + i, 9).Value
            End If

            If Math.Abs(Py(i)) > Pymax Then Pymax = Math.Abs(Py(i))
        Next

        ' Pmax is the largest absolute nodal load in either direction, so the biggest load arrow
        ' is 10% of WWi long. Pmax is 0 only when every load is 0, and then no arrow is drawn, so
        ' it is never used as a divisor.
        If Pxmax < Pymax Then
            Pmax = Pymax
        Else
            Pmax = Pxmax
        End If

        t = 0

        ReDim curvex(4), curvey(4)

        ' Series indexes are cumulative: the n-th horizontal force arrow is series nMem + n. Every
        ' later block adds its own counter to the sum, so a new block must be inserted in the same
        ' order and its counter added to every index after it.
        nPx = 0
        For i = 1 To zz Step 1
            If Not Px(i) = 0.0# Then
                nPx = nPx + 1
                ' Arrow length is 0.1 * WWi * |P| / Pmax and the head is a quarter of that.
                ' Example: WWi = 20, Px = 5 and Pmax = 10 give a 1-unit shaft ending at the node
                ' with a 0.25 head. A negative Px flips the shaft so it starts on the right of the
                ' node.
                If Px(i) > 0.0# Then
                    xxx = 0.1 * WWi * Math.Abs(Px(i) / Pmax)
                    xxxZ = 0.25 * xxx
                Else
                    xxx = -0.1 * WWi * Math.Abs(Px(i) / Pmax)
                    xxxZ = 0.25 * xxx
                End If
                ' The five points run tail, node, barb, node, barb, so one polyline draws the
                ' shaft and both half-heads and returns to the node between the barbs.
                curvey(0) = yy(i)
                curvey(1) = yy(i)
                curvey(2) = yy(i) + xxxZ
                curvey(3) = yy(i)
                curvey(4) = yy(i) - xxxZ
                curvex(0) = xx(i) - xxx
                curvex(1) = xx(i)
                curvex(2) = xx(i) - xxxZ
                curvex(3) = xx(i)
                curvex(4) = xx(i) - xxxZ
                ch.SeriesCollection.NewSeries()
                ch.SeriesCollection(nPx + nMem).XValues = curvex
                ch.SeriesCollection(nPx + nMem).Values = curvey
                ch.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                ch.SeriesCollection(nPx + nMem).Format.Line.Weight = 2.5F
                ch.SeriesCollection(nPx + nMem).Border.Color = RGB(0, 191, 255)
            End If
        Next

        ReDim curvex(4), curvey(4)

        nPy = 0
        For i = 1 To zz Step 1
            If Not Py(i) = 0.0# Then
                nPy = nPy + 1
                ' Vertical arrows use the opposite sign test: a negative Py gives a positive
                ' length, so the tail sits above the node and the arrow points down onto it, and a
                ' positive Py puts the tail below. Example: WWi = 20, Pmax = 10 and Py = −10 give
                ' a tail 2 units above the node and barbs at x ± 0.5, 0.5 above it.
                If Py(i) < 0.0# Then
                    xxx = 0.1 * WWi * Math.Abs(Py(i) / Pmax)
                    xxxZ = 0.25 * xxx
                Else
                    xxx = -0.1 * WWi * Math.Abs(Py(i) / Pmax)
                    xxxZ = 0.25 * xxx
                End If
                curvey(0) = yy(i) + xxx
                curvey(1) = yy(i)
                curvey(2) = yy(i) + xxxZ
                curvey(3) = yy(i)
                curvey(4) = yy(i) + xxxZ
                curvex(0) = xx(i)
                curvex(1) = xx(i)
                curvex(2) = xx(i) + xxxZ
                curvex(3) = xx(i)
                curvex(4) = xx(i) - xxxZ
                ch.SeriesCollection.NewSeries()
                ch.SeriesCollection(nPy + nPx + nMem).XValues = curvex
                ch.SeriesCollection(nPy + nPx + nMem).Values = curvey
                ch.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                ch.SeriesCollection(nPy + nPx + nMem).Format.Line.Weight = 2.5F
                ch.SeriesCollection(nPy + nPx + nMem).Border.Color = RGB(0, 191, 255)
            End If
        Next

        ' Columns M and N hold the x-direction load at the i and j ends of each member, and
        ' columns O and P hold the y-direction load. Empty cells count as zero.
        Wxmax = 0.0#
        For i = 1 To nMem Step 1
            If IsNothing(rng.Cells(5 + i, 13).Value) = True Then
                Wsx(i) = 0.0#
            Else
                Wsx(i) = rng.Cells(5 + i, 13).Value
            End If
            If IsNothing(rng.Cells(5 + i, 14).Value) = True Then
                Wex(i) = 0.0#
            Else
                Wex(i) = rng.Cells(5 + i, 14).Value
            End If
            If Math.Abs(Wsx(i)) > Wxmax Then Wxmax = Math.Abs(Wsx(i))
            If Math.Abs(Wex(i)) > Wxmax Then Wxmax = Math.Abs(Wex(i))
        Next

        Wymax = 0.0#
        For i = 1 To nMem Step 1
            If IsNothing(rng.Cells(5 + i, 15).Value) = True Then
                Wsy(i) = 0.0#
            Else
                Wsy(i) = rng.Cells(5 + i, 15).Value
            End If
            If IsNothing(rng.Cells(5 + i, 16).Value) = True Then
                Wey(i) = 0.0#
            Else
                Wey(i) = rng.Cells(5 + i, 16).Value
            End If

            If Math.Abs(Wsy(i)) > Wymax Then Wymax = Math.Abs(Wsy(i))
            If Math.Abs(Wey(i)) > Wymax Then Wymax = Math.Abs(Wey(i))
        Next

        ' Wmax is the largest absolute value among all four member-end load columns (M to P of
        ' the member table). All member-end arrows share this scale.
        If Wxmax > Wymax Then
            Wmax = Wxmax
        Else
            Wmax = Wymax
        End If

        ReDim curvex(23), curvey(23)

        nCi = 0
        For i = 1 To nMem Step 1
            ' A member is drawn when either end value is nonzero. That also means Wmax is above
            ' zero whenever the divisions below run. A zero end still computes its length as zero,
            ' so that end's arrow collapses onto the node.
            If Not Wsx(i) = 0.0# Or Not Wex(i) = 0.0# Then
                nCi = nCi + 1
                If Wsx(i) > 0.0# Then
                    xxx = 0.1 * WWi * Math.Abs(Wsx(i) / Wmax)
                End If
                If Wsx(i) <= 0.0# Then
                    xxx = -0.1 * WWi * Math.Abs(Wsx(i) / Wmax)
                End If
                xxxx = 0.25 * xxx

                If Wex(i) > 0.0# Then
                    xxxZ = 0.1 * WWi * Math.Abs(Wex(i) / Wmax)
                End If
                If Wex(i) <= 0.0# Then
                    xxxZ = -0.1 * WWi * Math.Abs(Wex(i) / Wmax)
                End If
                xxxxZ = 0.25 * xxxZ
                ' line #1
                curvey(1) = yy(ii(i))
                ' Points 0 to 4 form the arrow at node i: a barb, the node, the other barb, the
                ' node again, then the tail at x − xxx. A positive Wsx therefore points in +x,
                ' matching the nodal Px convention.
                curvey(0) = curvey(1) - xxxx
                curvey(2) = curvey(1) + xxxx
                curvey(3) = curvey(1)
                curvey(4) = curvey(1)
                'line #2
                curvey(19) = yy(jj(i))
                curvey(20) = yy(jj(i))
                curvey(21) = curvey(20) - xxxxZ
                curvey(22) = curvey(20)
                curvey(23) = curvey(20) + xxxxZ
                ' first intermed
                curvey(5) = (2.0# * curvey(4) + curvey(19)) / 3.0#
                ' Two intermediate arrows sit at one and two thirds of the member, with lengths
                ' and heads linearly interpolated between the two end arrows. Example: end lengths
                ' 1 and 2 give intermediate shafts of 4/3 and 5/3. The path goes back and forth
                ' between tail and member point, so the tails of all four arrows join into the
                ' outline of the varying load.
                curvey(6) = (2.0# * curvey(1) + curvey(22)) / 3.0#
                curvey(7) = curvey(6) - (2.0# * xxxx + xxxxZ) / 3.0#
                curvey(8) = curvey(6)
                curvey(9) = curvey(6) + (2.0# * xxxx + xxxxZ) / 3.0#
                curvey(10) = curvey(6)
                ' second intermed
                curvey(11) = curvey(5)
                curvey(12) = (curvey(4) + 2.0# * curvey(19)) / 3.0#
                curvey(13) = (curvey(1) + 2.0# * curvey(22)) / 3.0#
                curvey(14) = curvey(13) + (xxxx + 2.0# * xxxxZ) / 3.0#
                curvey(15) = curvey(13)
                curvey(16) = curvey(13) - (xxxx + 2.0# * xxxxZ) / 3.0#
                curvey(17) = curvey(13)
                ' closing node
                curvey(18) = curvey(12)

                ' line #1
                curvex(1) = xx(ii(i))
                curvex(0) = curvex(1) - xxxx
                curvex(2) = curvex(1) - xxxx
                curvex(3) = curvex(1)
                curvex(4) = curvex(1) - xxx
                'line #2
                curvex(19) = xx(jj(i)) - xxxZ
                curvex(20) = xx(jj(i))
                curvex(21) = curvex(20) - xxxxZ
                curvex(22) = curvex(20)
                curvex(23) = curvex(20) - xxxxZ

                ' first intermed
                curvex(5) = (2.0# * curvex(4) + curvex(19)) / 3.0#
                curvex(6) = (2.0# * curvex(1) + curvex(20)) / 3.0#
                curvex(7) = curvex(6) - (2.0# * xxxx + xxxxZ) / 3.0#
                curvex(8) = curvex(6)
                curvex(9) = curvex(6) - (2.0# * xxxx + xxxxZ) / 3.0#
                curvex(10) = curvex(6)
                ' second intermed
                curvex(11) = curvex(5)
                curvex(12) = (curvex(4) + 2.0# * curvex(19)) / 3.0#
                curvex(13) = (curvex(1) + 2.0# * curvex(20)) / 3.0#
                curvex(14) = curvex(13) - (xxxx + 2.0# * xxxxZ) / 3.0#
                curvex(15) = curvex(13)
                curvex(16) = curvex(13) - (xxxx + 2.0# * xxxxZ) / 3.0#
                curvex(17) = curvex(13)
                ' closing node
                curvex(18) = curvex(12)

                ' Every load in the set shares the same thin cyan style, whatever its size. Only
                ' the arrow lengths differ, scaled by Wmax.
                ch.SeriesCollection.NewSeries()
                ch.SeriesCollection(nCi + nPy + nPx + nMem).XValues = curvex
                ch.SeriesCollection(nCi + nPy + nPx + nMem).Values = curvey
                ch.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

                ch.SeriesCollection(nCi + nPy + nPx + nMem).Format.Line.Weight = 1.5F
                ch.SeriesCollection(nCi + nPy + nPx + nMem).Border.Color = RGB(0, 255, 255)

            End If

        Next

        ReDim curvex(23), curvey(23)

        nCj = 0
        For i = 1 To nMem Step 1
            If Not Wsy(i) = 0.0# Or Not Wey(i) = 0.0# Then
                nCj = nCj + 1
                ' As with Py, a negative end value gives a positive length, which places the tail
                ' above the member and makes the arrow point down.
                If Wsy(i) < 0.0# Then
                    xxx = 0.1 * WWi * Math.Abs(Wsy(i) / Wmax)
                End If
                If Wsy(i) >= 0.0# Then
                    xxx = -0.1 * WWi * Math.Abs(Wsy(i) / Wmax)
                End If
                xxxx = 0.25 * xxx

                If Wey(i) < 0.0# Then
                    xxxZ = 0.1 * WWi * Math.Abs(Wey(i) / Wmax)
                End If
                If Wey(i) >= 0.0# Then
                    xxxZ = -0.1 * WWi * Math.Abs(Wey(i) / Wmax)
                End If
                xxxxZ = 0.25 * xxxZ
                ' line #1
                curvey(1) = yy(ii(i))
                curvey(0) = curvey(1) + xxxx
                curvey(2) = curvey(1) + xxxx
                curvey(3) = curvey(1)
                curvey(4) = curvey(1) + xxx
                'line #2
                curvey(19) = yy(jj(i)) + xxxZ
                curvey(20) = yy(jj(i))
                curvey(21) = curvey(20) + xxxxZ
                curvey(22) = curvey(20)
                curvey(23) = curvey(20) + xxxxZ
                ' first intermed
                curvey(5) = (2.0# * curvey(4) + curvey(19)) / 3.0#
                curvey(6) = (2.0# * curvey(1) + curvey(22)) / 3.0#
                curvey(7) = curvey(6) + (2.0# * xxxx + xxxxZ) / 3.0#
                curvey(8) = curvey(6)
                curvey(9) = curvey(6) + (2.0# * xxxx + xxxxZ) / 3.0#
                curvey(10) = curvey(6)
                ' second intermed
                curvey(11) = curvey(5)
                curvey(12) = (curvey(4) + 2.0# * curvey(19)) / 3.0#
                curvey(13) = (curvey(1) + 2.0# * curvey(22)) / 3.0#
                curvey(14) = curvey(13) + (xxxx + 2.0# * xxxxZ) / 3.0#
                curvey(15) = curvey(13)
                curvey(16) = curvey(13) + (xxxx + 2.0# * xxxxZ) / 3.0#
                curvey(17) = curvey(13)
                ' closing node
                curvey(18) = curvey(12)

                ' line #1
                curvex(1) = xx(ii(i))
                curvex(0) = curvex(1) + xxxx
                curvex(2) = curvex(1) - xxxx
                curvex(3) = curvex(1)
                curvex(4) = curvex(1)
                'line #2
                curvex(19) = xx(jj(i))
                curvex(20) = curvex(19)
                curvex(21) = curvex(19) - xxxxZ
                curvex(22) = curvex(19)
                curvex(23) = curvex(19) + xxxxZ

                ' first intermed
                curvex(5) = (2.0# * curvex(4) + curvex(19)) / 3.0#
                ' For these vertical arrows the intermediate shaft takes the x position of the
                ' tail line. The tails share the nodes' x values, so that is also the member's x
                ' at one and two thirds.
                curvex(6) = curvex(5)
                curvex(7) = curvex(5) - (2.0# * xxxx + xxxxZ) / 3.0#
                curvex(8) = curvex(5)
                curvex(9) = curvex(5) + (2.0# * xxxx + xxxxZ) / 3.0#
                curvex(10) = curvex(5)
                ' second intermed
                curvex(11) = curvex(5)
                curvex(12) = (curvex(4) + 2.0# * curvex(19)) / 3.0#
                curvex(13) = curvex(12)
                curvex(14) = curvex(12) - (xxxx + 2.0# * xxxxZ) / 3.0#
                curvex(15) = curvex(12)
                curvex(16) = curvex(12) + (xxxx + 2.0# * xxxxZ) / 3.0#
                curvex(17) = curvex(12)
                ' closing node
                curvex(18) = curvex(12)

                ch.SeriesCollection.NewSeries()
                ch.SeriesCollection(nCj + nCi + nPy + nPx + nMem).XValues = curvex
                ch.SeriesCollection(nCj + nCi + nPy + nPx + nMem).Values = curvey

                ch.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

                ch.SeriesCollection(nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 1.5F
                ch.SeriesCollection(nCj + nCi + nPy + nPx + nMem).Border.Color = RGB(0, 255, 255)
            End If
        Next

        ' The statistics are shared by the Kx and Ky springs, with t counting across both loops. A
        ' cell holding 0 still counts and pulls Zmin down to 0, but draws no spring. Zave is a
        ' running mean: after rates 100 and 300 it holds 100 and then (100·1 + 300)/2 = 200.
        Zmax = 0.0#
        Zmin = Double.MaxValue
        Zave = 0.0#
        t = 0

        For i = 1 To zz Step 1
            If IsNothing(rng.Cells(36 + i, 11).Value) = True Then
                Kx(i) = 0.0#
            Else
                Kx(i) = rng.Cells(36 + i, 11).Value
                If Kx(i) < 0.0# Then
                    MsgBox("spring rate values must be >=0", MsgBoxStyle.OkOnly)
                    GoTo 100
                End If
                t = t + 1
                If Zmax < Kx(i) Then Zmax = Kx(i)
                If Zmin > Kx(i) Then Zmin = Kx(i)
                Zave = (Zave * (t - 1) + Kx(i)) / t
            End If
        Next

        For i = 1 To zz Step 1
            If IsNothing(rng.Cells(36 + i, 12).Value) = True Then
                Ky(i) = 0.0#
            Else
                Ky(i) = rng.Cells(36 + i, 12).Value
                If Ky(i) < 0.0# Then
                    MsgBox("spring rate values must be >=0", MsgBoxStyle.OkOnly)
                    GoTo 100
                End If
                t = t + 1
                If Zmax < Ky(i) Then Zmax = Ky(i)
                If Zmin > Ky(i) Then Zmin = Ky(i)
                Zave = (Zave * (t - 1) + Ky(i)) / t
            End If
        Next

        ReDim curvex(8), curvey(8)

        nKx = 0
        For i = 1 To zz Step 1
            If Not Kx(i) = 0.0# Then
                nKx = nKx + 1
                ' The spring is six xxx units long, so 0.1·WWi, and it points away from the model:
                ' to the right for nodes at or right of the horizontal centre, to the left
                ' otherwise. The last three points form a short bar across the far end. Example:
                ' WWi = 20 gives xxx = 1/3 and a spring 2 units long.
                xxx = 0.1 * WWi / 6.0#
                If xx(i) >= (Sxmx + Sxmn) / 2.0# Then
                    curvey(0) = yy(i)
                    curvey(1) = yy(i)
                    curvey(2) = yy(i) + 1.5 * xxx
                    curvey(3) = yy(i) - 1.5 * xxx
                    curvey(4) = yy(i) + 1.5 * xxx
                    curvey(5) = yy(i)
                    curvey(6) = yy(i)
                    curvey(7) = yy(i) + 1.5 * xxx
                    curvey(8) = yy(i) - 1.5 * xxx
                    curvex(0) = xx(i)
                    curvex(1) = xx(i) + xxx
                    curvex(2) = xx(i) + 1.5 * xxx
                    curvex(3) = xx(i) + 2.5 * xxx
                    curvex(4) = xx(i) + 3.5 * xxx
                    curvex(5) = xx(i) + 4.0# * xxx
                    curvex(6) = xx(i) + 6.0# * xxx
                    curvex(7) = xx(i) + 6.0# * xxx
                    curvex(8) = xx(i) + 6.0# * xxx
                End If
                If xx(i) < (Sxmx + Sxmn) / 2.0# Then
                    curvey(0) = yy(i)
                    curvey(1) = yy(i)
                    curvey(2) = yy(i) + 1.5 * xxx
                    curvey(3) = yy(i) - 1.5 * xxx
                    curvey(4) = yy(i) + 1.5 * xxx
                    curvey(5) = yy(i)
                    curvey(6) = yy(i)
                    curvey(7) = yy(i) + 1.5 * xxx
                    curvey(8) = yy(i) - 1.5 * xxx
                    curvex(0) = xx(i)
                    curvex(1) = xx(i) - xxx
                    curvex(2) = xx(i) - 1.5 * xxx
                    curvex(3) = xx(i) - 2.5 * xxx
                    curvex(4) = xx(i) - 3.5 * xxx
                    curvex(5) = xx(i) - 4.0# * xxx
                    curvex(6) = xx(i) - 6.0# * xxx
                    curvex(7) = xx(i) - 6.0# * xxx
                    curvex(8) = xx(i) - 6.0# * xxx
                End If
                ch.SeriesCollection.NewSeries()
                ch.SeriesCollection(nKx + nCj + nCi + nPy + nPx + nMem).XValues = curvex
                ch.SeriesCollection(nKx + nCj + nCi + nPy + nPx + nMem).Values = curvey
                ch.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                ' Example with rates 100 and 300: the mean is 200 and the splits are 150 and 250.
                ' The first spring is drawn thin and the second thick.
                If Kx(i) < (Zave + Zmin) / 2.0# Then ch.SeriesCollection(nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 1.0F
                If Kx(i) >= (Zave + Zmin) / 2.0# And Kx(i) <= (Zave + Zmax) / 2.0# Then ch.SeriesCollection(nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 2.0F
                If Kx(i) > (Zave + Zmax) / 2.0# Then ch.SeriesCollection(nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 3.0#
                ch.SeriesCollection(nKx + nCj + nCi + nPy + nPx + nMem).Border.Color = RGB(0, 255, 127)
            End If
        Next

        ReDim curvex(8), curvey(8)

        nKy = 0
        For i = 1 To zz Step 1
            If Not Ky(i) = 0.0# Then
                nKy = nKy + 1
                ' Vertical springs use the same shape turned upright. They point up for nodes at
                ' or above mid-height and down otherwise, so they too extend outward from the
                ' model.
                xxx = 0.1 * WWi / 6.0#
                If yy(i) >= (Symx + Symn) / 2.0# Then
                    curvey(0) = yy(i)
                    curvey(1) = yy(i) + xxx
                    curvey(2) = yy(i) + 1.5 * xxx
                    curvey(3) = yy(i) + 2.5 * xxx
                    curvey(4) = yy(i) + 3.5 * xxx
                    curvey(5) = yy(i) + 4.0# * xxx
                    curvey(6) = yy(i) + 6.0# * xxx
                    curvey(7) = yy(i) + 6.0# * xxx
                    curvey(8) = yy(i) + 6.0# * xxx
                    curvex(0) = xx(i)
                    curvex(1) = xx(i)
                    curvex(2) = xx(i) + 1.5 * xxx
                    curvex(3) = xx(i) - 1.5 * xxx
                    curvex(4) = xx(i) + 1.5 * xxx
                    curvex(5) = xx(i)
                    curvex(6) = xx(i)
                    curvex(7) = xx(i) + 1.5 * xxx
                    curvex(8) = xx(i) - 1.5 * xxx
                End If

                If yy(i) < (Symx + Symn) / 2.0# Then
                    curvey(0) = yy(i)
                    curvey(1) = yy(i) - xxx
                    curvey(2) = yy(i) - 1.5 * xxx
                    curvey(3) = yy(i) - 2.5 * xxx
                    curvey(4) = yy(i) - 3.5 * xxx
                    curvey(5) = yy(i) - 4.0# * xxx
                    curvey(6) = yy(i) - 6.0# * xxx
                    curvey(7) = yy(i) - 6.0# * xxx
                    curvey(8) = yy(i) - 6.0# * xxx
                    curvex(0) = xx(i)
                    curvex(1) = xx(i)
                    curvex(2) = xx(i) + 1.5 * xxx
                    curvex(3) = xx(i) - 1.5 * xxx
                    curvex(4) = xx(i) + 1.5 * xxx
                    curvex(5) = xx(i)
                    curvex(6) = xx(i)
                    curvex(7) = xx(i) + 1.5 * xxx
                    curvex(8) = xx(i) - 1.5 * xxx
                End If

                ch.SeriesCollection.NewSeries()

                ch.SeriesCollection(nKy + nKx + nCj + nCi + nPy + nPx + nMem).XValues = curvex
                ch.SeriesCollection(nKy + nKx + nCj + nCi + nPy + nPx + nMem).Values = curvey

                ch.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

                If Ky(i) < (Zave + Zmin) / 2.0# Then ch.SeriesCollection(nKy + nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 1.0F
                If Ky(i) >= (Zave + Zmin) / 2.0# And Ky(i) <= (Zave + Zmax) / 2.0# Then ch.SeriesCollection(nKy + nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 2.0F
                If Ky(i) > (Zave + Zmax) / 2.0# Then ch.SeriesCollection(nKy + nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 3.0F
                ch.SeriesCollection(nKy + nKx + nCj + nCi + nPy + nPx + nMem).Border.Color = RGB(0, 255, 127)
            End If
        Next

        ' Rotational springs keep their own statistics, so the values are reset here. Their
        ' weights compare only against other rotational rates.
        Zmax = 0.0#
        Zave = 0.0#
        Zmin = Double.MaxValue
        t = 0

        For i = 1 To zz Step 1
            If IsNothing(rng.Cells(36 + i, 13).Value) = True Then
                ZR1(i) = 0.0#
            Else
                ZR1(i) = rng.Cells(36 + i, 13).Value
                If ZR1(i) < 0.0# Then
                    MsgBox("spring rate values must be >=0", MsgBoxStyle.OkOnly)
                    GoTo 100
                End If
                t = t + 1
                If Zmax < ZR1(i) Then Zmax = ZR1(i)
                If Zmin > ZR1(i) Then Zmin = ZR1(i)
                Zave = (Zave * (t - 1) + ZR1(i)) / t
            End If
        Next

        ReDim curvex(16), curvey(16)

        nKr = 0
        For i = 1 To zz Step 1
            If Not ZR1(i) = 0.0# Then
                nKr = nKr + 1
                ' The symbol is centred on the node, 3.2·xxx wide and 3·xxx tall, with xxx =
                ' WWi/24. Example: WWi = 24 gives a symbol 3.2 wide and 3 tall.
                xxx = 0.25 * WWi / 6.0#
                curvey(0) = yy(i) + 1.5 * xxx
                curvey(1) = yy(i) + 0.5 * xxx
                curvey(2) = yy(i) + xxx
                curvey(3) = yy(i) + xxx
                curvey(4) = yy(i) + 1.5 * xxx
                curvey(5) = yy(i) + 0.5 * xxx
                curvey(6) = yy(i) + xxx
                curvey(7) = yy(i) + xxx
                curvey(8) = yy(i)
                curvey(9) = yy(i) - xxx
                curvey(10) = yy(i) - xxx
                curvey(11) = yy(i) - 0.5 * xxx
                curvey(12) = yy(i) - 1.5 * xxx
                curvey(13) = yy(i) - xxx
                curvey(14) = yy(i) - xxx
                curvey(15) = yy(i) - 0.5 * xxx
                curvey(16) = yy(i) - 1.5 * xxx
                curvex(0) = xx(i) - 1.6 * xxx
                curvex(1) = xx(i) - 1.6 * xxx
                curvex(2) = xx(i) - 1.6 * xxx
                curvex(3) = xx(i) - 1.1 * xxx
                curvex(4) = xx(i) - 0.95 * xxx
                curvex(5) = xx(i) - 0.65 * xxx
                curvex(6) = xx(i) - 0.5 * xxx
                curvex(7) = xx(i)
                curvex(8) = xx(i)
                curvex(9) = xx(i)
                curvex(10) = xx(i) + 0.5 * xxx
                curvex(11) = xx(i) + 0.65 * xxx
                curvex(12) = xx(i) + 0.95 * xxx
                curvex(13) = xx(i) + 1.1 * xxx
                curvex(14) = xx(i) + 1.6 * xxx
                curvex(15) = xx(i) + 1.6 * xxx
                curvex(16) = xx(i) + 1.6 * xxx
                ch.SeriesCollection.NewSeries()
                ch.SeriesCollection(nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).XValues = curvex
                ch.SeriesCollection(nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Values = curvey
                ch.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                If ZR1(i) < (Zave + Zmin) / 2.0# Then ch.SeriesCollection(nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 1.0F
                If ZR1(i) >= (Zave + Zmin) / 2.0# And ZR1(i) <= (Zave + Zmax) / 2.0# Then ch.SeriesCollection(nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 2.0F
                If ZR1(i) > (Zave + Zmax) / 2.0# Then ch.SeriesCollection(nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 3.0F
                ch.SeriesCollection(nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Border.Color = RGB(0, 0, 0)
            End If
        Next

        ' Statistics use magnitudes only, so a −50 and a +50 moment count the same toward the
        ' thresholds.
        Mmax = 0.0#
        Mmin = Double.MaxValue
        Mave = 0.0#
        t = 0

        For i = 1 To zz Step 1
            If IsNothing(rng.Cells(36 + i, 10).Value) = True Then
                mj(i) = 0.0#
            Else
                mj(i) = rng.Cells(36 + i, 10).Value
                t = t + 1
                ' Mmax and Mmin compare magnitudes.
                If Mmax < Math.Abs(mj(i)) Then Mmax = Math.Abs(mj(i))
                If Mmin > Math.Abs(mj(i)) Then Mmin = Math.Abs(mj(i))
                Mave = (Mave * (t - 1) + Math.Abs(mj(i))) / t
            End If
        Next

        ReDim curvex(10), curvey(10)

        nMo = 0
        For i = 1 To zz Step 1
            If Not mj(i) = 0.0# Then
                nMo = nMo + 1
                ' The symbol is a bracket through the node, with arms of length xxx = WWi/24 above
                ' and below and a half-head of a quarter of that at each arm's end. A negative
                ' moment mirrors the shape left to right, which reverses the direction it shows.
                xxx = 0.25 * WWi / 6.0#
                xxxZ = 0.25 * xxx
                If mj(i) > 0.0# Then
                    curvey(0) = yy(i) + xxx + xxxZ
                    curvey(1) = yy(i) + xxx
                    curvey(2) = yy(i) + xxx - xxxZ
                    curvey(3) = yy(i) + xxx
                    curvey(4) = yy(i) + xxx
                    curvey(5) = yy(i)
                    curvey(6) = yy(i) - xxx
                    curvey(7) = yy(i) - xxx
                    curvey(8) = yy(i) - xxx + xxxZ
                    curvey(9) = yy(i) - xxx
                    curvey(10) = yy(i) - xxx - xxxZ
                    curvex(0) = xx(i) - xxx + xxxZ
                    curvex(1) = xx(i) - xxx
                    curvex(2) = xx(i) - xxx + xxxZ
                    curvex(3) = xx(i) - xxx
                    curvex(4) = xx(i)
                    curvex(5) = xx(i)
                    curvex(6) = xx(i)
                    curvex(7) = xx(i) + xxx
                    curvex(8) = xx(i) + xxx - xxxZ
                    curvex(9) = xx(i) + xxx
                    curvex(10) = xx(i) + xxx - xxxZ
                End If

                If mj(i) < 0.0# Then
                    curvey(0) = yy(i) + xxx + xxxZ
                    curvey(1) = yy(i) + xxx
                    curvey(2) = yy(i) + xxx - xxxZ
                    curvey(3) = yy(i) + xxx
                    curvey(4) = yy(i) + xxx
                    curvey(5) = yy(i)
                    curvey(6) = yy(i) - xxx
                    curvey(7) = yy(i) - xxx
                    curvey(8) = yy(i) - xxx + xxxZ
                    curvey(9) = yy(i) - xxx
                    curvey(10) = yy(i) - xxx - xxxZ
                    curvex(0) = xx(i) + xxx - xxxZ
                    curvex(1) = xx(i) + xxx
                    curvex(2) = xx(i) + xxx - xxxZ
                    curvex(3) = xx(i) + xxx
                    curvex(4) = xx(i)
                    curvex(5) = xx(i)
                    curvex(6) = xx(i)
                    curvex(7) = xx(i) - xxx
                    curvex(8) = xx(i) - xxx + xxxZ
                    curvex(9) = xx(i) - xxx
                    curvex(10) = xx(i) - xxx + xxxZ
                End If

                ch.SeriesCollection.NewSeries()

                ch.SeriesCollection(nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).XValues = curvex
                ch.SeriesCollection(nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Values = curvey

                ch.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

                If Math.Abs(mj(i)) < (Mave + Mmin) / 2.0# Then ch.SeriesCollection(nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 1.5F
                If Math.Abs(mj(i)) >= (Mave + Mmin) / 2.0# And mj(i) <= (Mave + Mmax) / 2.0# Then ch.SeriesCollection(nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 2.5F
                If Math.Abs(mj(i)) > (Mave + Mmax) / 2.0# Then ch.SeriesCollection(nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 3.5F
                ch.SeriesCollection(nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Border.Color = RGB(0, 0, 0)
            End If
        Next

        For i = 1 To zz Step 1
            If IsNothing(rng.Cells(36 + i, 5).Value) = True Then
                ' An empty displacement cell gets this marker value so it stays distinct from an
                ' entered 0. Any entered value, zero included, draws a support symbol, and the
                ' marker value itself is the one case that does not.
                DelX(i) = -0.0123456789
            Else
                DelX(i) = rng.Cells(36 + i, 5).Value
            End If
        Next

        ReDim curvex(5), curvey(5)

        nRx = 0
        For i = 1 To zz Step 1
            If Not DelX(i) = -0.0123456789 Then
                nRx = nRx + 1
                ' The support is a bar across the node with a wedge opening to the left. A zero
                ' value centres it on the node, and a negative or positive value shifts it half of
                ' xxx left or right.
                xxx = 0.25 * WWi / 6.0#
                If DelX(i) = 0.0# Then xxxx = 0.0#
                If DelX(i) < 0.0# Then xxxx = -0.5 * xxx
                If DelX(i) > 0.0# Then xxxx = 0.5 * xxx
                curvey(0) = yy(i) + xxx
                curvey(1) = yy(i) - xxx
                curvey(2) = yy(i)
                curvey(3) = yy(i) + xxx
                curvey(4) = yy(i) - xxx
                curvey(5) = yy(i)
                curvex(0) = xx(i) + xxxx
                curvex(1) = xx(i) + xxxx
                curvex(2) = xx(i) + xxxx
                curvex(3) = xx(i) - xxx + xxxx
                curvex(4) = xx(i) - xxx + xxxx
                curvex(5) = xx(i) + xxxx
                ch.SeriesCollection.NewSeries()
                ch.SeriesCollection(nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).XValues = curvex
                ch.SeriesCollection(nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Values = curvey
                ch.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

                ch.SeriesCollection(nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 1.5F
                ch.SeriesCollection(nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Border.Color = RGB(0, 0, 0)
            End If
        Next

        For i = 1 To zz Step 1
            If IsNothing(rng.Cells(36 + i, 6).Value) = True Then
                DelY(i) = -0.0123456789
            Else
                DelY(i) = rng.Cells(36 + i, 6).Value
            End If
        Next

        ReDim curvex(5), curvey(5)

        nRy = 0
        For i = 1 To zz Step 1
            If Not DelY(i) = -0.0123456789 Then
                nRy = nRy + 1
                ' The vertical support turns the same shape: a horizontal bar with a wedge below,
                ' shifted up or down by the sign of the value.
                xxx = 0.25 * WWi / 6.0#
                If DelY(i) = 0.0# Then xxxx = 0.0#
                If DelY(i) < 0.0# Then xxxx = -0.5 * xxx
                If DelY(i) > 0.0# Then xxxx = 0.5 * xxx
                curvey(0) = yy(i) + xxxx
                curvey(1) = yy(i) + xxxx
                curvey(2) = yy(i) + xxxx
                curvey(3) = yy(i) + xxxx - xxx
                curvey(4) = yy(i) + xxxx - xxx
                curvey(5) = yy(i) + xxxx
                curvex(0) = xx(i) - xxx
                curvex(1) = xx(i) + xxx
                curvex(2) = xx(i)
                curvex(3) = xx(i) - xxx
                curvex(4) = xx(i) + xxx
                curvex(5) = xx(i)
                ch.SeriesCollection.NewSeries()
                ch.SeriesCollection(nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).XValues = curvex
                ch.SeriesCollection(nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Values = curvey
                ch.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

                ch.SeriesCollection(nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 1.5F
                ch.SeriesCollection(nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Border.Color = RGB(0, 0, 0)
            End If
        Next

        For i = 1 To zz Step 1
            If IsNothing(rng.Cells(36 + i, 7).Value) = True Then
                ThetaXY(i) = -0.0123456789
            Else
                ThetaXY(i) = rng.Cells(36 + i, 7).Value
            End If
        Next

        ReDim curvex(2), curvey(2)

        nRr = 0
        For i = 1 To zz Step 1
            If Not ThetaXY(i) = -0.0123456789 Then
                nRr = nRr + 1
                ' The rotation restraint is a short red segment through the node. Zero draws it
                ' level, positive tilts it up to the right and negative down. Example: WWi = 24
                ' gives a segment from x − 1 to x + 1 with ends at y ∓ 0.5 for a positive value.
                xxx = 0.25 * WWi / 6.0#
                If ThetaXY(i) = 0.0# Then xxxx = 0.0#
                If ThetaXY(i) < 0.0# Then xxxx = -0.5 * xxx
                If ThetaXY(i) > 0.0# Then xxxx = 0.5 * xxx
                curvey(0) = yy(i) - xxxx
                curvey(1) = yy(i)
                curvey(2) = yy(i) + xxxx
                curvex(0) = xx(i) - xxx
                curvex(1) = xx(i)
                curvex(2) = xx(i) + xxx
                ch.SeriesCollection.NewSeries()
                ch.SeriesCollection(nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).XValues = curvex
                ch.SeriesCollection(nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Values = curvey
                ch.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

                ch.SeriesCollection(nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 2.5F
                ch.SeriesCollection(nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Border.Color = RGB(255, 0, 0)
            End If
        Next

        ReDim curvex(0), curvey(0)

        ' Two one-point series sit 5% beyond the lower-left and upper-right corners of the node
        ' extents. They are the fixed "2" in every later series index, so weights, hinges and load
        ' markers must keep that offset.
        curvex(0) = Sxmn - 0.05 * (Sxmx - Sxmn)
        curvey(0) = Symn - 0.05 * (Symx - Symn)
        ch.SeriesCollection.NewSeries()
        ch.SeriesCollection(1 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).XValues = curvex
        ch.SeriesCollection(1 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Values = curvey

        ch.SeriesCollection(1 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 2.0F

        ch.SeriesCollection(1 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Border.Color = RGB(128, 0, 128)

        curvex(0) = Sxmx + 0.05 * (Sxmx - Sxmn)
        curvey(0) = Symx + 0.05 * (Symx - Symn)
        ch.SeriesCollection.NewSeries()
        ch.SeriesCollection(2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).XValues = curvex
        ch.SeriesCollection(2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Values = curvey
        ch.SeriesCollection(2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 2.0F

        ch.SeriesCollection(2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Border.Color = RGB(128, 0, 128)

        ' Negative concentrated weights stop the routine. This message box only interrupts without
        ' leaving the loop's state consistent, because error handling is in skip mode at this
        ' stage.
        fact2 = 0.0#
        For i = 1 To zz Step 1
            If IsNothing(rng.Cells(36 + i, 14).Value) = True Then
                co(i) = 0.0#
            Else
                co(i) = rng.Cells(36 + i, 14).Value
                If co(i) < 0.0# Then
                    MsgBox("Concentrated weight values must be >=0", MsgBoxStyle.OkOnly)
                    GoTo 100
                End If
                If fact2 < co(i) Then fact2 = co(i)
            End If
        Next

        ReDim curvex(4), curvey(4)

        nWt = 0
        For i = 1 To zz Step 1
            If Not co(i) = 0.0# Then
                nWt = nWt + 1
                ' Each weight is a closed square of side 2·xxx = WWi/15 around the node, drawn
                ' thick with square markers. Example: WWi = 30 gives a square 2 units on a side.
                xxx = 0.2 * WWi / 6.0#
                curvey(0) = yy(i) + xxx
                curvey(1) = yy(i) - xxx
                curvey(2) = yy(i) - xxx
                curvey(3) = yy(i) + xxx
                curvey(4) = yy(i) + xxx
                curvex(0) = xx(i) - xxx
                curvex(1) = xx(i) - xxx
                curvex(2) = xx(i) + xxx
                curvex(3) = xx(i) + xxx
                curvex(4) = xx(i) - xxx
                ch.SeriesCollection.NewSeries()
                ch.SeriesCollection(nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).XValues = curvex
                ch.SeriesCollection(nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Values = curvey
                ch.SeriesCollection(nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Format.Line.Weight = 6.0F
                ch.SeriesCollection(nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Border.Color = RGB(0, 0, 0)
                ch.SeriesCollection(nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleSquare
            End If
        Next

        nHi = 0
        ReDim curvex(0), curvey(0)
        For i = 1 To nMem Step 1
            ' A 1 in column D marks the i end of the member. The circle marker, style 8 in Excel's
            ' marker enumeration, is placed 4% of WWi along the member from node i toward node j,
            ' using the direction cosines.
            If rng.Cells(5 + i, 4).Value = 1 Then
                nHi = nHi + 1
                Dx1 = 0.04 * WWi * CS1(i)
                Dx2 = 0.04 * WWi * CS2(i)
                ' If the member is shorter than that step, the marker sits on the node instead, so
                ' it never lands past the far end. Example: WWi = 20 gives a step of 0.8, and a
                ' member 0.5 long places the marker at node i itself.
                If A1(i) < (Dx1 ^ 2 + Dx2 ^ 2) ^ 0.5 Then
                    Dx1 = 0.0#
                    Dx2 = 0.0#
                End If

                curvey(0) = yy(rng.Cells(5 + i, 3).Value) + Dx2
                curvex(0) = xx(rng.Cells(5 + i, 3).Value) + Dx1
                ch.SeriesCollection.NewSeries()
                ch.SeriesCollection(nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).XValues = curvex
                ch.SeriesCollection(nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Values = curvey
                ch.SeriesCollection(nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).MarkerStyle = 8
                ch.SeriesCollection(nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).MarkerBackgroundColor = RGB(255, 255, 255)
                ch.SeriesCollection(nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).MarkerForegroundColor = RGB(0, 0, 0)
                ch.SeriesCollection(nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).MarkerSize = 9
            End If
        Next

        nHj = 0
        ReDim curvex(0), curvey(0)
        For i = 1 To nMem Step 1
            If rng.Cells(5 + i, 6).Value = 1 Then
                nHj = nHj + 1
                Dx1 = 0.04 * WWi * CS1(i)
                Dx2 = 0.04 * WWi * CS2(i)
                If A1(i) < (Dx1 ^ 2 + Dx2 ^ 2) ^ 0.5 Then
                    Dx1 = 0.0#
                    Dx2 = 0.0#
                End If
                ' For a 1 in column F the offset is subtracted, which moves the marker back from
                ' node j toward node i, so both end markers stay on the member.
                curvey(0) = yy(rng.Cells(5 + i, 5).Value) - Dx2
                curvex(0) = xx(rng.Cells(5 + i, 5).Value) - Dx1
                ch.SeriesCollection.NewSeries()
                ch.SeriesCollection(nHj + nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).XValues = curvex
                ch.SeriesCollection(nHj + nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Values = curvey
                ch.SeriesCollection(nHj + nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).MarkerStyle = 8
                ch.SeriesCollection(nHj + nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).MarkerBackgroundColor = RGB(255, 255, 255)
                ch.SeriesCollection(nHj + nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).MarkerForegroundColor = RGB(0, 0, 0)
                ch.SeriesCollection(nHj + nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).MarkerSize = 9
            End If
        Next

        nDl = 0

        ReDim curvex(0), curvey(0)

        For i = 1 To nMem Step 1
            If Not qa(i) = 0.0# Then
                ' Three diamond markers go at the quarter points of each member with a nonzero qa.
                ' Example: a member from (0, 0) to (8, 0) gets markers at x = 2, 4 and 6. nDl
                ' counts markers, not members, so it grows by 3 per loaded member.
                Dx1 = (xx((jj(i))) - xx(ii(i))) / 4.0#
                Dx2 = (yy((jj(i))) - yy(ii(i))) / 4.0#
                For j = 1 To 3
                    nDl = nDl + 1
                    curvey(0) = yy(ii(i)) + j * Dx2
                    curvex(0) = xx(ii(i)) + j * Dx1

                    ch.SeriesCollection.NewSeries()
                    ch.SeriesCollection(nDl + nHj + nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).XValues = curvex
                    ch.SeriesCollection(nDl + nHj + nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).Values = curvey
                    ch.SeriesCollection(nDl + nHj + nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).MarkerStyle = 2
                    ch.SeriesCollection(nDl + nHj + nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).MarkerBackgroundColor = RGB(255, 0, 0)
                    ch.SeriesCollection(nDl + nHj + nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).MarkerForegroundColor = RGB(0, 0, 0)
                    ch.SeriesCollection(nDl + nHj + nHi + nWt + 2 + nRr + nRy + nRx + nMo + nKr + nKy + nKx + nCj + nCi + nPy + nPx + nMem).MarkerSize = 5
                Next
            End If
        Next

        ' Gridlines are turned off so only the drawn model shows.
        xAxis = ch.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
        xAxis.HasMajorGridlines = False
        xAxis.HasMinorGridlines = False
        xAxis.MajorTickMark = -1
        xAxis.MinorTickMark = 0
        xAxis.Border.LineStyle = True
        CObj(xAxis).ExcelAxisGroup.xlPrimary.Format = False
        ' Each axis is padded by 0.1·WWi beyond the node extents, which is exactly the longest
        ' arrow or spring, so symbols at outer nodes reach at most to the plot edge. Setting the
        ' scales explicitly also keeps the geometry from being rescaled by Excel.
        xAxis.MaximumScale = Sxmx + 0.1 * WWi
        xAxis.MinimumScale = Sxmn - 0.1 * WWi

        yAxis = ch.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
        yAxis.HasMajorGridlines = False
        yAxis.HasMinorGridlines = False
        yAxis.MajorTickMark = -1
        yAxis.MinorTickMark = 0
        yAxis.Border.LineStyle = True
        CObj(yAxis).ExcelAxisGroup.xlPrimary.Format = False
        yAxis.MaximumScale = Symx + 0.1 * WWi
        yAxis.MinimumScale = Symn - 0.1 * WWi

        ' A legend would list every symbol series, so it is hidden.
        ch.HasLegend = False

100:
        ' Every path reaches this point, whether after a failed check or after the drawing. From
        ' here on errors propagate to the caller, because handling is reset to the default.
        ExcelApp.EnableEvents = True
        On Error GoTo 0
        ExcelApp.ScreenUpdating = True

        ' cwdth is again the summed width of columns A to Q, the chart's left edge, and tlc is the
        ' chart's right edge plus 25 points. After a failed check ChartWidth is still 0, so tlc is
        ' just 25 points past column Q.
        cwdth = 0.0# ' column width
        For i = 1 To 17
            cwdth = cwdth + rng(1, i).Width
        Next

        tlc = cwdth + ChartWidth + 25.0#
        cWdth3 = cwdth
        ' Column widths are added from R onward until the total passes tlc. Example: with all
        ' columns 50 points wide and a 400-point chart, cwdth = 850 and tlc = 1275. Column 25
        ' reaches 1250 and column 26 reaches 1300, so tt = 26.
        For i = 18 To 40
            cWdth3 = cWdth3 + rng(1, i).Width
            If cWdth3 > tlc Then
                Exit For
            End If
        Next
        ' If no column up to 40 passes tlc, the loop ends with i at 41, which the last test below
        ' handles.
        tt = i

        ' The column number tt is mapped to the first cell of that column, so the selection lands
        ' just right of the chart. Example: tt = 26 selects Z1. Anything beyond column 40 selects
        ' AN1.
        If tt = 18 Then ExcelApp.Goto(ws.Range("R1"))
        If tt = 19 Then ExcelApp.Goto(ws.Range("S1"))
        If tt = 20 Then ExcelApp.Goto(ws.Range("T1"))
        If tt = 21 Then ExcelApp.Goto(ws.Range("U1"))
        If tt = 22 Then ExcelApp.Goto(ws.Range("V1"))
        If tt = 23 Then ExcelApp.Goto(ws.Range("W1"))
        If tt = 24 Then ExcelApp.Goto(ws.Range("X1"))
        If tt = 25 Then ExcelApp.Goto(ws.Range("Y1"))
        If tt = 26 Then ExcelApp.Goto(ws.Range("Z1"))
        If tt = 27 Then ExcelApp.Goto(ws.Range("AA1"))
        If tt = 28 Then ExcelApp.Goto(ws.Range("AB1"))
        If tt = 29 Then ExcelApp.Goto(ws.Range("AC1"))
        If tt = 30 Then ExcelApp.Goto(ws.Range("AD1"))
        If tt = 31 Then ExcelApp.Goto(ws.Range("AE1"))
        If tt = 32 Then ExcelApp.Goto(ws.Range("AF1"))
        If tt = 33 Then ExcelApp.Goto(ws.Range("AG1"))
        If tt = 34 Then ExcelApp.Goto(ws.Range("AH1"))
        If tt = 35 Then ExcelApp.Goto(ws.Range("AI1"))
        If tt = 36 Then ExcelApp.Goto(ws.Range("AJ1"))
        If tt = 37 Then ExcelApp.Goto(ws.Range("AK1"))
        If tt = 38 Then ExcelApp.Goto(ws.Range("AL1"))
        If tt = 39 Then ExcelApp.Goto(ws.Range("AM1"))
        If tt = 40 Then ExcelApp.Goto(ws.Range("AN1"))
        If tt > 40 Then ExcelApp.Goto(ws.Range("AN1"))

        Exit Sub
L1:
        ' Reached only from errors raised while error handling still points here, meaning the read
        ' and check phase. The handler restores screen updating and leaves without going through
        ' label 100, so no cell is selected.
        MyMsg = "Input Error"
        MSGStyle = MsgBoxStyle.Critical
        MyMsgTitle = "Static 2D Frame"
        result = MsgBox(MyMsg, MSGStyle, MyMsgTitle)
        ExcelApp.ScreenUpdating = True

    End Sub

#End Region

End Class
