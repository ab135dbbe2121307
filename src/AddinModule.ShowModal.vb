' Reads a plane-frame model from the template on the active worksheet (an element table from row 6
' and a node table from row 37), checks and tidies that input, and draws the model as an XY
' scatter chart named Modal 2D Frame Model to the right of column Q. ShowModal2DFrame does all the
' work in one pass. It validates the template's marker cells, counts nodes and elements, and
' builds stiffness, length and direction data for each element. It then adds chart series in a
' fixed order: elements, springs, loads, corner points, weights, hinges and distributed-weight
' markers. Series are addressed by index, so each group's index is the sum of the counts of every
' group drawn before it. Normal completion and every validation failure end at label 100, which
' restores screen updating and events and then selects a row-1 cell to the right of the chart.
Imports AddinExpress.MSO
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Math
Imports System.Array
Imports System.Runtime.InteropServices.Marshal

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region " Code written by the developer "

    ''' <summary>
    ''' Takes no arguments and returns nothing. All input comes from the active sheet through
    ''' ExcelApp, and all output goes back to that sheet as rewritten or cleared cells and as the
    ''' chart. The node and element arrays are used from index 1, and the reading loops never fill
    ''' index 0.
    ''' </summary>
    Private Sub ShowModal2DFrame()
        Dim ChartHeight As Integer
        Dim ChartWidth As Integer
        Dim shift As Double
        Dim A_L As Double()
        Dim EI_average As Double
        Dim k_average As Double
        Dim Xaxis1 As Excel.Axis
        Dim Yaxis1 As Excel.Axis
        Dim k As Integer
        Dim LeftWidth As Double
        Dim ChartRight As Double
        Dim ColPos As Double
        Dim node As Double()
        Dim U As Double()
        Dim conc_weight As Double()
        Dim pos_x_a As Double()
        Dim n_q As Integer
        Dim count As Integer
        Dim n_kr As Integer
        Dim n_kx As Integer
        Dim n_ky As Integer
        Dim n_hi As Integer
        Dim n_hj As Integer
        Dim n_m As Integer
        Dim n_w As Integer
        Dim n_fx As Integer
        Dim n_fy As Integer
        Dim pos_x_node As Double
        Dim ofs_x As Double
        Dim ofs_y As Double
        Dim A_cy As Double()
        Dim A_s As Double()
        Dim moment As Double()
        Dim force_x As Double()
        Dim force_y As Double()
        Dim EI As Double()
        Dim l_i As Integer()
        Dim l_j As Integer()
        Dim ccw As Double()
        Dim c1_j As Double()
        Dim I As Integer
        Dim J As Integer
        Dim ChartLeft As Double
        Dim Length As Double()
        Dim delta_x As Double()
        Dim delta_y As Double()
        Dim w_max As Double
        Dim EI_max As Double
        Dim k_max As Double
        Dim span_max As Double
        Dim pos_x_max As Double
        Dim pos_y_max As Double
        Dim EI_min As Double
        Dim k_min As Double
        Dim pos_x_min As Double
        Dim pos_y_min As Double
        Dim disp As Double()
        Dim strMessage As String
        Dim ChartObjs As Excel.ChartObjects
        Dim ChartObject As Excel.ChartObject
        Dim I_ As Integer
        Dim K_ As Integer
        Dim L_ As Integer
        Dim ChartVal As Excel.Chart
        Dim node_x As Double()
        Dim node_y As Double()
        Dim spring_r As Double()
        Dim pos_y_a As Double()
        Dim density As Double()
        Dim c1_i As Double()
        Dim title As String
        Dim spring_x As Double()
        Dim spring_y As Double()
        Dim elastic_modulus As Double()
        Dim moment_inertia As Double()
        Dim pos_x As Double()
        Dim pos_y As Double()

        ' Until On Error Resume Next is set before the chart work, any runtime error jumps to
        ' ErrHandler and shows Input Error. Examples are converting a text cell to a number, or
        ' reading past the end of an array.
        On Error GoTo ErrHandler
        Dim WS As Excel.Worksheet = CType(ExcelApp.ActiveSheet, Excel.Worksheet)
        ' r is anchored at A1, so r.Cells(row, col) addresses the sheet's absolute row and column.
        ' For example, r.Cells(3, 2) is B3 and r.Cells(37, 3) is C37.
        Dim r As Excel.Range = WS.Range("A1")
        ' A matching title cell does nothing and carries on. Any other value shows the message and
        ' jumps to label 100 before any cell or chart is touched.
        If r.Cells(3, 2).Value = "Modal 2D Frame Module" Then

        Else
            strMessage = "Modal 2D Frame Module template needs to be loaded."
            title = "Modal 2D Frame"
            MsgBox(strMessage, MsgBoxStyle.OkOnly, title)
            GoTo 100
        End If

        ' B6 through J6, the first element row, must all be numeric. A blank or text cell there
        ' stops the run before anything on the sheet changes.
        For I = 0 To 8
            If IsNumeric(r.Cells(6, 2 + I).Value) Then
            Else
                strMessage = "Beam template needs to be loaded; or it has" & Chr(13) & Chr(10) & "been changed and needs to be reloaded; or" & Chr(13) & Chr(10) & "there is insufficient beam data"
                title = "Static 2D Frame"
                MsgBox(strMessage, MsgBoxStyle.OkOnly, title)
                GoTo 100
            End If
        Next

        ' B37 through D37, the first node row, must be numeric in the same way.
        For I = 0 To 2
            If IsNumeric(r.Cells(37, 2 + I).Value) Then
            Else
                strMessage = "Beam template needs to be loaded; or it has" & Chr(13) & Chr(10) & "been changed and needs to be reloaded; or" & Chr(13) & Chr(10) & "there is insufficient beam data"
                title = "Static 2D Frame"
                MsgBox(strMessage, MsgBoxStyle.OkOnly, title)
                GoTo 100
            End If
        Next

        ' The label checks run in order and stop at the first mismatch. Because this chain ends
        ' with End If, a failed check falls straight through to label 100 without needing a GoTo.
        If r.Cells(5, 3).Value <> "node i" Then

            strMessage = "Beam template needs to be loaded; or it has" & Chr(13) & Chr(10) & "been changed and needs to be reloaded; or" & Chr(13) & Chr(10) & "there is insufficient beam data"
            title = "Static 2D Frame"
            MsgBox(strMessage, MsgBoxStyle.OkOnly, title)

        ElseIf r.Cells(3, 16).Value <> "About" Then

            strMessage = "Beam template needs to be loaded; or it has" & Chr(13) & Chr(10) & "been changed and needs to be reloaded; or" & Chr(13) & Chr(10) & "there is insufficient beam data"
            title = "Static 2D Frame"
            MsgBox(strMessage, MsgBoxStyle.OkOnly, title)

        ElseIf r.Cells(5, 7).Value <> "E" Then

            strMessage = "Beam template needs to be loaded; or it has" & Chr(13) & Chr(10) & "been changed and needs to be reloaded; or" & Chr(13) & Chr(10) & "there is insufficient beam data"
            title = "Static 2D Frame"
            MsgBox(strMessage, MsgBoxStyle.OkOnly, title)

        ElseIf r.Cells(5, 8).Value <> "I" Then

            strMessage = "Beam template needs to be loaded; or it has" & Chr(13) & Chr(10) & "been changed and needs to be reloaded; or" & Chr(13) & Chr(10) & "there is insufficient beam data"
            title = "Static 2D Frame"
            MsgBox(strMessage, MsgBoxStyle.OkOnly, title)

        ElseIf r.Cells(36, 2).Value <> "Node #" Then
            strMessage = "Beam template needs to be loaded; or it has" & Chr(13) & Chr(10) & "been changed and needs to be reloaded; or" & Chr(13) & Chr(10) & "there is insufficient beam data"
            title = "Static 2D Frame"
            MsgBox(strMessage, MsgBoxStyle.OkOnly, title)

        ElseIf r.Cells(36, 3).Value <> "x" Then

            strMessage = "Beam template needs to be loaded; or it has" & Chr(13) & Chr(10) & "been changed and needs to be reloaded; or" & Chr(13) & Chr(10) & "there is insufficient beam data"
            title = "Static 2D Frame"
            MsgBox(strMessage, MsgBoxStyle.OkOnly, title)

        ElseIf r.Cells(36, 4).Value <> "y" Then

            strMessage = "Beam template needs to be loaded; or it has" & Chr(13) & Chr(10) & "been changed and needs to be reloaded; or" & Chr(13) & Chr(10) & "there is insufficient beam data"
            title = "Static 2D Frame"
            MsgBox(strMessage, MsgBoxStyle.OkOnly, title)

        Else
            ' Clears every non-numeric cell in the element block (rows 6 to 35, columns B to P).
            ' After this, the conversions below see either a number or an empty cell, and an empty
            ' cell converts to 0.
            For I = 0 To 29
                For J = 0 To 14
                    If IsNumeric(r.Cells(6 + I, 2 + J).Value) Then
                    Else
                        r.Cells(6 + I, 2 + J).ClearContents()
                    End If
                Next
            Next

            ' Does the same for the node block (rows 37 to 66, columns B to N).
            For I = 0 To 29
                For J = 0 To 12
                    If IsNumeric(r.Cells(37 + I, 2 + J).Value) Then
                    Else
                        r.Cells(37 + I, 2 + J).ClearContents()
                    End If
                Next
            Next

            ' Screen updating stays off while cells are read and the chart is built. Label 100 and
            ' ErrHandler both turn it back on.
            ExcelApp.ScreenUpdating = False

            Dim WorksheetName As String
            WorksheetName = WS.Name

            'find out how many nodes there are
            '*********************************
            I_ = 0
            ' Counts filled cells in column C from row 37 down to the first blank, so a gap ends
            ' the node table early. The count is capped at 30, which is the size of the node
            ' block.
            While IsNothing(r.Cells(37 + I_, 3).Value) = False
                I_ += 1
                If I_ > 30 Then
                    I_ = 30
                    Exit While
                End If
            End While
            K_ = I_
            ' The arrays are sized K_ + 1 so that nodes can be indexed 1 to K_ directly by their
            ' row position.
            ReDim node_x(K_), node_y(K_), node(K_), U(K_), spring_x(K_), spring_y(K_), spring_r(K_), disp(K_), force_x(K_), force_y(K_), moment(K_), conc_weight(K_)

            'find out how many elements there are
            '*************************************
            I_ = 0
            ' Elements are counted the same way from column C of row 6, also up to 30.
            While IsNothing(r.Cells(6 + I_, 3).Value) = False
                I_ += 1
                If I_ > 30 Then
                    I_ = 30
                    Exit While
                End If
            End While
            L_ = I_
            ReDim l_i(L_), l_j(L_), Length(L_), delta_x(L_), delta_y(L_), density(L_), ccw(L_), c1_i(L_), c1_j(L_), EI(L_), A_L(L_), A_s(L_), A_cy(L_), pos_x_a(L_), pos_y_a(L_), elastic_modulus(L_), moment_inertia(L_)
            count = 0

            'find out node x & y coordinates
            '********************************
            For I = 1 To K_
                ' Node n is the nth row of the node table. Elements refer to nodes by this row
                ' position, not by the label in column B. A blank y cell converts to 0.
                node_x(I) = CType(r.Cells(36 + I, 3).Value, System.Double) 'Node#, x, y
                node_y(I) = CType(r.Cells(36 + I, 4).Value, System.Double)
            Next

            'find out what nodes each element is adjacent to
            '************************************************
            For I = 1 To L_

                ' Column C holds the element's i node and column E its j node. This loop checks
                ' only the upper bound; the second loop below checks that both numbers are
                ' positive and different.
                l_i(I) = CType(r.Cells(5 + I, 3).Value, Integer)  ' element connectivity table - left node #
                If l_i(I) > K_ Then
                    ' An element that points past the last counted node stops the run at label
                    ' 100. No chart has been created at this point.
                    MsgBox("element node number not defined")
                    GoTo 100
                End If
                l_j(I) = CType(r.Cells(5 + I, 5).Value, Integer) ' element connectivity table - right node #
                ' Here count tallies the elements read. It is reset to 0 before the spring
                ' statistics reuse it.
                count = count + 1

                If l_j(I) > K_ Then
                    MsgBox("element node number not defined")
                    GoTo 100
                End If

                elastic_modulus(I) = CType(r.Cells(5 + I, 7).Value, System.Double) ' elastic modulus

                ' Any modulus other than 3 * 10 ^ 7, including a blank, is overwritten with
                ' 30000000 in both the sheet and the array. So every element ends with the same
                ' modulus, and EI varies only with the moment of inertia.
                If elastic_modulus(I) <> 3 * 10 ^ 7 Then
                    r.Cells(5 + I, 7).Value = 30000000
                    elastic_modulus(I) = 3 * 10 ^ 7
                End If

                If I > 1 Then If elastic_modulus(I) = 0 Then elastic_modulus(I) = elastic_modulus(I - 1)
                moment_inertia(I) = CType(r.Cells(5 + I, 8).Value, System.Double)

                ' The moment of inertia is clamped to the range 1 to 10, and the clamped value is
                ' written back to column H; a blank reads as 0 and becomes 1. With the fixed
                ' modulus, EI therefore lies between 3 * 10 ^ 7 and 3 * 10 ^ 8.
                If moment_inertia(I) < 1 Then
                    r.Cells(5 + I, 8).Value = 1
                    moment_inertia(I) = 1
                End If

                If moment_inertia(I) > 10 Then
                    r.Cells(5 + I, 8).Value = 10
                    moment_inertia(I) = 10
                End If

                If I > 1 Then If moment_inertia(I) = 0 Then moment_inertia(I) = moment_inertia(I - 1)
                EI(I) = elastic_modulus(I) * moment_inertia(I)

                A_L(I) = CType(r.Cells(5 + I, 9).Value, System.Double)
                If I > 1 Then If A_L(I) = 0 Then A_L(I) = A_L(I - 1)

                ' Column J must be positive on every element, so A_cy is nonzero whenever A_L is.
                ' The marker loop near the end draws quarter-point markers only for elements with
                ' nonzero A_cy.
                A_s(I) = CType(r.Cells(5 + I, 10).Value, System.Double)

                If A_s(I) <= 0 Then
                    MsgBox("Segment weight density values required for each segment.")
                    GoTo 100
                End If

                A_cy(I) = A_L(I) * A_s(I)

            Next

            ' EI_max holds the largest EI, EI_min the smallest, and EI_average their mean.
            EI_max = EI(1) 'max stiffness
            EI_min = EI(1) 'min stiffness
            EI_average = 0
            For I = 1 To L_
                If EI_max < EI(I) Then EI_max = EI(I)
                If EI_min > EI(I) Then EI_min = EI(I)
                EI_average = EI_average + EI(I)
            Next
            ' With no elements, L_ is 0 and the reads of EI(1) above index past a one-slot array.
            ' The run then goes to ErrHandler before reaching this division.
            EI_average = EI_average / L_

            span_max = 0
            ' Re-reads both node numbers so that every element is checked for positive and
            ' distinct ends. The first loop checked only the upper bound.
            For I = 1 To L_ ' establish right/left & up/down connectivity
                l_i(I) = CType(r.Cells(5 + I, 3).Value, Integer)
                If l_i(I) <= 0 Then
                    MsgBox("node number i must be > 0")
                    GoTo 100
                End If
                l_j(I) = CType(r.Cells(5 + I, 5).Value, Integer)
                If l_j(I) <= 0 Then
                    MsgBox("node number j must be > 0")
                    GoTo 100
                End If
                If l_i(I) = l_j(I) Then
                    MsgBox("node number i must be different than node number j for the same element")
                    GoTo 100
                End If
                ' Length is the straight-line distance between the two nodes. Two different node
                ' numbers that share coordinates give 0, which stops the run at label 100.
                delta_x(I) = Abs(node_x(l_j(I)) - node_x(l_i(I)))
                delta_y(I) = Abs(node_y(l_j(I)) - node_y(l_i(I)))
                Length(I) = (delta_x(I) ^ 2 + delta_y(I) ^ 2) ^ 0.5

                If Length(I) <= 0 Then
                    MsgBox("element length must be > 0")
                    GoTo 100
                End If
                ' Together, the eight direction cases set pos_x_a and pos_y_a to the signed unit
                ' vector from node i to node j: (x_j - x_i) / Length and (y_j - y_i) / Length.
                ' Example: i at (0, 0) and j at (3, 4) give Length 5 and the vector (0.6, 0.8).
                ' Since Length is positive, exactly one case matches. The hinge markers below step
                ' along the element with this vector.
                If node_x(l_j(I)) > node_x(l_i(I)) Then
                    If node_y(l_j(I)) = node_y(l_i(I)) Then
                        pos_x_a(I) = 1
                        pos_y_a(I) = 0
                    End If
                End If
                If node_x(l_j(I)) > node_x(l_i(I)) Then
                    If node_y(l_j(I)) > node_y(l_i(I)) Then
                        pos_x_a(I) = delta_x(I) / Length(I)
                        pos_y_a(I) = delta_y(I) / Length(I)
                    End If
                End If
                If node_x(l_j(I)) = node_x(l_i(I)) Then
                    If node_y(l_j(I)) > node_y(l_i(I)) Then
                        pos_x_a(I) = 0
                        pos_y_a(I) = 1
                    End If
                End If
                If node_x(l_j(I)) < node_x(l_i(I)) Then
                    If node_y(l_j(I)) > node_y(l_i(I)) Then
                        pos_x_a(I) = -1 * delta_x(I) / Length(I) 'left/right ccw
                        pos_y_a(I) = delta_y(I) / Length(I) 'up/down ccw
                    End If
                End If
                If node_x(l_j(I)) < node_x(l_i(I)) Then
                    If node_y(l_j(I)) = node_y(l_i(I)) Then
                        pos_x_a(I) = -1 'left/right ccw
                        pos_y_a(I) = 0 'up/down ccw
                    End If
                End If
                If node_x(l_j(I)) < node_x(l_i(I)) Then
                    If node_y(l_j(I)) < node_y(l_i(I)) Then
                        pos_x_a(I) = -1 * delta_x(I) / Length(I) 'left/right ccw
                        pos_y_a(I) = -1 * delta_y(I) / Length(I) 'up/down ccw
                    End If
                End If
                If node_x(l_j(I)) = node_x(l_i(I)) Then
                    If node_y(l_j(I)) < node_y(l_i(I)) Then
                        pos_x_a(I) = 0 'left/right ccw
                        pos_y_a(I) = -1 'up/down ccw
                    End If
                End If
                If node_x(l_j(I)) > node_x(l_i(I)) Then
                    If node_y(l_j(I)) < node_y(l_i(I)) Then
                        pos_x_a(I) = delta_x(I) / Length(I) 'left/right ccw
                        pos_y_a(I) = -1 * delta_y(I) / Length(I) 'up/down ccw
                    End If
                End If
            Next

            ' Takes the bounding box over all counted nodes. The spring placement, chart size,
            ' corner points and axis limits are all built from it.
            pos_x_min = node_x(1)
            pos_x_max = node_x(1)
            pos_y_min = node_y(1)
            pos_y_max = node_y(1)
            For I = 1 To K_
                If pos_x_min > node_x(I) Then pos_x_min = node_x(I)
                If pos_x_max < node_x(I) Then pos_x_max = node_x(I)
                If pos_y_min > node_y(I) Then pos_y_min = node_y(I)
                If pos_y_max < node_y(I) Then pos_y_max = node_y(I)
            Next
            ' Keeps the box from collapsing to a line. A span under 10% of the other span is
            ' widened to 10% by raising its maximum. Example: nodes from x 0 to 20, all at y 0,
            ' give a y span of 0 < 2, so pos_y_max becomes 2 and span_max is 20.
            If Abs(pos_x_max - pos_x_min) < 0.1 * Abs(pos_y_max - pos_y_min) Then
                pos_x_max = pos_x_min + 0.1 * Abs(pos_y_max - pos_y_min)
            End If
            If Abs(pos_y_max - pos_y_min) < 0.1 * Abs(pos_x_max - pos_x_min) Then
                pos_y_max = pos_y_min + 0.1 * Abs(pos_x_max - pos_x_min)
            End If
            'Find largest drawing dimension
            If span_max < Abs(pos_x_max - pos_x_min) Then
                ' span_max is the larger span and the base unit for every symbol size and for the
                ' axis margins.
                span_max = Abs(pos_x_max - pos_x_min)
            End If
            If span_max < Abs(pos_y_max - pos_y_min) Then
                span_max = Abs(pos_y_max - pos_y_min)
            End If

            'set up model of frame
            On Error Resume Next

            'Delete chart if already there
            WS.ChartObjects("Modal 2D Frame Model").Delete()

            'Draw model of frame; set up chart
            ChartObjs = WS.ChartObjects()
            ' From here to label 100, On Error Resume Next skips any failing statement instead of
            ' going to ErrHandler. This includes deleting a chart that does not exist yet. Equal
            ' spans take this branch and give a 400 by 400 chart.
            If Abs(pos_y_max - pos_y_min) >= Abs(pos_x_max - pos_x_min) Then
                ChartHeight = 400
                ' ChartWidth holds the horizontal size and ChartHeight the vertical one, matching
                ' the width-then-height order of ChartObjs.Add. The longer span gets 400 points and
                ' the other gets the same ratio, with a floor of 150. Example: x span 20, y span 5
                ' gives ChartWidth 400 and ChartHeight 100, which is raised to 150.
                ChartWidth = CType(400 * (pos_x_max - pos_x_min) / (pos_y_max - pos_y_min), Integer)
                If ChartWidth < 150 Then ChartWidth = 150
            End If

            ' The strict comparison keeps the two sizing branches exclusive, so a square box keeps
            ' the size set by the branch above.
            If Abs(pos_x_max - pos_x_min) > Abs(pos_y_max - pos_y_min) Then
                ChartWidth = 400
                ChartHeight = CType(400 * (pos_y_max - pos_y_min) / (pos_x_max - pos_x_min), Integer)
                If ChartHeight < 150 Then ChartHeight = 150
            End If

            ' ChartLeft is the total width of columns A through Q. The chart's left edge therefore
            ' sits on the boundary between columns Q and R, 25 points below the top of the sheet.
            ChartLeft = 0
            For I = 1 To 17
                ChartLeft = ChartLeft + r(1, I).Width
            Next

            ChartObject = ChartObjs.Add(ChartLeft, 25, ChartWidth, ChartHeight) 'position chart based on columns
            ChartVal = ChartObject.Chart ' set up chart
            With ChartVal
                ' The fixed name lets the next run find and delete this chart before drawing a new
                ' one.
                .Parent.Name = "Modal 2D Frame Model" 'name the chart
            End With

            ReDim pos_x(2), pos_y(2)
            ' Series 1 to L_ are the elements in element order, so SeriesCollection(I) is element
            ' I. Each element is a three-point series: node i, the midpoint, then node j. The
            ' midpoint carries the element's label.
            For I = 1 To L_ ' set up loop for element coordinates to draw each element on chart

                'Find element points for each element
                pos_y(0) = node_y(l_i(I))
                pos_y(1) = (node_y(l_i(I)) + node_y(l_j(I))) / 2
                pos_y(2) = node_y(l_j(I))

                pos_x(0) = node_x(l_i(I))
                pos_x(1) = (node_x(l_i(I)) + node_x(l_j(I))) / 2
                pos_x(2) = node_x(l_j(I))

                'Draw elements
                ChartVal.SeriesCollection.NewSeries()
                ChartVal.SeriesCollection(I).XValues = pos_x
                ChartVal.SeriesCollection(I).Values = pos_y
                ChartVal.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers 'connect element point with straight lines
                ' Line weight falls into three EI bands, with the cut points halfway between the
                ' mean and each extreme. Example: EI values of 3 * 10 ^ 7, 6 * 10 ^ 7 and 3 * 10 ^
                ' 8 give a mean of 1.3 * 10 ^ 8 and cut points of 8 * 10 ^ 7 and 2.15 * 10 ^ 8, so
                ' the weights are 1, 1 and 5.
                If EI(I) < (EI_average + EI_min) / 2 Then ChartVal.SeriesCollection(I).Format.Line.Weight = 1.0F
                If EI(I) >= (EI_average + EI_min) / 2 And EI(I) <= (EI_average + EI_max) / 2 Then ChartVal.SeriesCollection(I).Format.Line.Weight = 3.0F
                If EI(I) > (EI_average + EI_max) / 2 Then ChartVal.SeriesCollection(I).Format.Line.Weight = 5.0F
                ChartVal.SeriesCollection(I).Border.Color = RGB(0, 0, 0)
                ChartVal.SeriesCollection(I).ApplyDataLabels(AutoText:=True, LegendKey:=False, _
                    ShowSeriesName:=False, ShowCategoryName:=True, ShowValue:=False, _
                    ShowPercentage:=False, ShowBubbleSize:=False)
                ' The labels copy the displayed text of the element row: the midpoint shows column
                ' B, node i shows column C and node j shows column E.
                ChartVal.SeriesCollection(I).Points(2).DataLabel.Text = r.Cells(5 + I, 2).Text
                ChartVal.SeriesCollection(I).Points(1).DataLabel.Text = r.Cells(5 + I, 3).Text
                ChartVal.SeriesCollection(I).Points(3).DataLabel.Text = r.Cells(5 + I, 5).Text
                With ChartVal.SeriesCollection(I).Characters(Start:=1, Length:=2).Font
                    .Name = "Arial"
                    .FontStyle = "Regular"
                    .Size = 8
                    .Strikethrough = False
                    .Superscript = False
                    .Subscript = False
                    .OutlineFont = False
                    .Shadow = False
                End With
                With ChartVal.SeriesCollection(I).DataLabels.Format.Fill
                    .Visible = True
                    .Solid()
                    .ForeColor.RGB = RGB(255, 255, 255) 'white
                    .Transparency = 0
                End With
                ' xlLabelPositionCenter centres the labels on their points. The node labels are filled yellow and
                ' the element label white.
                ChartVal.SeriesCollection(I).DataLabels.Position = Excel.XlDataLabelPosition.xlLabelPositionCenter
                ChartVal.SeriesCollection(I).DataLabels(1).Format.Fill.Forecolor.RGB = RGB(255, 255, 0) 'yellow
                ChartVal.SeriesCollection(I).DataLabels(3).Format.Fill.Forecolor.RGB = RGB(255, 255, 0) 'yellow
            Next

            'draw lines denoting spring constants for each node
            k_max = 0
            k_min = Double.MaxValue
            k_average = 0
            count = 0
            For I = 1 To K_
                If IsNothing(r.Cells(36 + I, 11).Value) Then
                    spring_x(I) = 0
                Else
                    ' A blank cell means no spring. A negative value ends the run at label 100 and
                    ' leaves the chart as drawn so far.
                    spring_x(I) = CType(r.Cells(36 + I, 11).Value, System.Double)
                    If spring_x(I) < 0 Then
                        MsgBox("spring rate values must be >=0")
                        GoTo 100
                    End If
                    count = count + 1
                    If k_max < spring_x(I) Then k_max = spring_x(I)
                    If k_min > spring_x(I) Then k_min = spring_x(I)
                    ' This is a running mean: new mean = (old mean * (count - 1) + value) / count.
                    ' Example: 100 then 300 gives 100 after the first value, then (100 * 1 + 300)
                    ' / 2 = 200.
                    k_average = (k_average * (count - 1) + spring_x(I)) / count
                End If
            Next

            For I = 1 To K_
                If IsNothing(r.Cells(36 + I, 12).Value) Then
                    spring_y(I) = 0
                Else
                    spring_y(I) = CType(r.Cells(36 + I, 12).Value, System.Double)
                    If spring_y(I) < 0 Then
                        MsgBox("spring rate values must be >=0")
                        GoTo 100
                    End If
                    count = count + 1
                    If k_max < spring_y(I) Then k_max = spring_y(I)
                    If k_min > spring_y(I) Then k_min = spring_y(I)
                    k_average = (k_average * (count - 1) + spring_y(I)) / count
                End If
            Next

            ' Each x spring is a nine-point zigzag laid horizontally from the node, pointing away
            ' from the middle of the model. It goes rightward when the node is at or right of the
            ' box's mid x and leftward otherwise. It zigzags 1.5 units above and below the node
            ' and ends in a vertical bar 6 units out.
            ReDim pos_x(8), pos_y(8)
            n_kx = 0
            For I = 1 To K_
                If spring_x(I) <> 0 Then
                    n_kx = n_kx + 1
                    ' Spring unit = 0.1 * span_max / 6, so a spring reaches 6 units, exactly 10%
                    ' of span_max. This matches the 10% axis margin. Example: span_max 12 gives
                    ' a unit of 0.2 and a spring 1.2 long.
                    pos_x_node = 0.1 * span_max / 6
                    If node_x(I) >= (pos_x_max + pos_x_min) / 2 Then
                        pos_y(0) = node_y(I)
                        pos_y(1) = node_y(I)
                        pos_y(2) = node_y(I) + 1.5 * pos_x_node
                        pos_y(3) = node_y(I) - 1.5 * pos_x_node
                        pos_y(4) = node_y(I) + 1.5 * pos_x_node
                        pos_y(5) = node_y(I)
                        pos_y(6) = node_y(I)
                        pos_y(7) = node_y(I) + 1.5 * pos_x_node
                        pos_y(8) = node_y(I) - 1.5 * pos_x_node

                        pos_x(0) = node_x(I)
                        pos_x(1) = node_x(I) + pos_x_node
                        pos_x(2) = node_x(I) + 1.5 * pos_x_node
                        pos_x(3) = node_x(I) + 2.5 * pos_x_node
                        pos_x(4) = node_x(I) + 3.5 * pos_x_node
                        pos_x(5) = node_x(I) + 4 * pos_x_node
                        pos_x(6) = node_x(I) + 6 * pos_x_node
                        pos_x(7) = node_x(I) + 6 * pos_x_node
                        pos_x(8) = node_x(I) + 6 * pos_x_node
                    End If
                    If node_x(I) < (pos_x_max + pos_x_min) / 2 Then
                        pos_y(0) = node_y(I)
                        pos_y(1) = node_y(I)
                        pos_y(2) = node_y(I) + 1.5 * pos_x_node
                        pos_y(3) = node_y(I) - 1.5 * pos_x_node
                        pos_y(4) = node_y(I) + 1.5 * pos_x_node
                        pos_y(5) = node_y(I)
                        pos_y(6) = node_y(I)
                        pos_y(7) = node_y(I) + 1.5 * pos_x_node
                        pos_y(8) = node_y(I) - 1.5 * pos_x_node

                        pos_x(0) = node_x(I)
                        pos_x(1) = node_x(I) - pos_x_node
                        pos_x(2) = node_x(I) - 1.5 * pos_x_node
                        pos_x(3) = node_x(I) - 2.5 * pos_x_node
                        pos_x(4) = node_x(I) - 3.5 * pos_x_node
                        pos_x(5) = node_x(I) - 4 * pos_x_node
                        pos_x(6) = node_x(I) - 6 * pos_x_node
                        pos_x(7) = node_x(I) - 6 * pos_x_node
                        pos_x(8) = node_x(I) - 6 * pos_x_node
                    End If

                    ChartVal.SeriesCollection.NewSeries()
                    ' The new series is number L_ + n_kx because the L_ element series come first.
                    ' Each later group adds its own counter to this sum, so the sum always equals
                    ' the number of series created so far. A group inserted in the middle must add
                    ' its counter to every index after it.
                    ChartVal.SeriesCollection(n_kx + L_).XValues = pos_x
                    ChartVal.SeriesCollection(n_kx + L_).Values = pos_y
                    ChartVal.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

                    ' Weights 1, 2 and 3 use the same halfway cut points as the elements, applied
                    ' to the shared spring mean, minimum and maximum.
                    If spring_x(I) < (k_average + k_min) / 2 Then ChartVal.SeriesCollection(n_kx + L_).Format.Line.Weight = 1.0F
                    If spring_x(I) >= (k_average + k_min) / 2 And spring_x(I) <= (k_average + k_max) / 2 Then ChartVal.SeriesCollection(n_kx + L_).Format.Line.Weight = 2.0F
                    If spring_x(I) > (k_average + k_max) / 2 Then ChartVal.SeriesCollection(n_kx + L_).Format.Line.Weight = 3.0
                    ChartVal.SeriesCollection(n_kx + L_).Border.Color = RGB(0, 255, 127) 'blu-green
                End If
            Next

            ' The y springs mirror the x springs vertically. They run upward from nodes at or
            ' above the box's mid y and downward from the rest, zigzagging 1.5 units left and
            ' right.
            ReDim pos_x(8), pos_y(8)
            n_ky = 0
            For I = 1 To K_
                If spring_y(I) <> 0 Then
                    n_ky = n_ky + 1
                    pos_x_node = 0.1 * span_max / 6
                    If node_y(I) >= (pos_y_max + pos_y_min) / 2 Then
                        pos_y(0) = node_y(I)
                        pos_y(1) = node_y(I) + pos_x_node
                        pos_y(2) = node_y(I) + 1.5 * pos_x_node
                        pos_y(3) = node_y(I) + 2.5 * pos_x_node
                        pos_y(4) = node_y(I) + 3.5 * pos_x_node
                        pos_y(5) = node_y(I) + 4 * pos_x_node
                        pos_y(6) = node_y(I) + 6 * pos_x_node
                        pos_y(7) = node_y(I) + 6 * pos_x_node
                        pos_y(8) = node_y(I) + 6 * pos_x_node

                        pos_x(0) = node_x(I)
                        pos_x(1) = node_x(I)
                        pos_x(2) = node_x(I) + 1.5 * pos_x_node
                        pos_x(3) = node_x(I) - 1.5 * pos_x_node
                        pos_x(4) = node_x(I) + 1.5 * pos_x_node
                        pos_x(5) = node_x(I)
                        pos_x(6) = node_x(I)
                        pos_x(7) = node_x(I) + 1.5 * pos_x_node
                        pos_x(8) = node_x(I) - 1.5 * pos_x_node
                    End If
                    If node_y(I) < (pos_y_max + pos_y_min) / 2 Then
                        pos_y(0) = node_y(I)
                        pos_y(1) = node_y(I) - pos_x_node
                        pos_y(2) = node_y(I) - 1.5 * pos_x_node
                        pos_y(3) = node_y(I) - 2.5 * pos_x_node
                        pos_y(4) = node_y(I) - 3.5 * pos_x_node
                        pos_y(5) = node_y(I) - 4 * pos_x_node
                        pos_y(6) = node_y(I) - 6 * pos_x_node
                        pos_y(7) = node_y(I) - 6 * pos_x_node
                        pos_y(8) = node_y(I) - 6 * pos_x_node

                        pos_x(0) = node_x(I)
                        pos_x(1) = node_x(I)
                        pos_x(2) = node_x(I) + 1.5 * pos_x_node
                        pos_x(3) = node_x(I) - 1.5 * pos_x_node
                        pos_x(4) = node_x(I) + 1.5 * pos_x_node
                        pos_x(5) = node_x(I)
                        pos_x(6) = node_x(I)
                        pos_x(7) = node_x(I) + 1.5 * pos_x_node
                        pos_x(8) = node_x(I) - 1.5 * pos_x_node
                    End If

                    ChartVal.SeriesCollection.NewSeries()
                    ChartVal.SeriesCollection(n_ky + n_kx + L_).XValues = pos_x
                    ChartVal.SeriesCollection(n_ky + n_kx + L_).Values = pos_y
                    ChartVal.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

                    If spring_y(I) < (k_average + k_min) / 2 Then ChartVal.SeriesCollection(n_ky + n_kx + L_).Format.Line.Weight = 1.0F
                    If spring_y(I) >= (k_average + k_min) / 2 And spring_y(I) <= (k_average + k_max) / 2 Then ChartVal.SeriesCollection(n_ky + n_kx + L_).Format.Line.Weight = 2.0F
                    If spring_y(I) > (k_average + k_max) / 2 Then ChartVal.SeriesCollection(n_ky + n_kx + L_).Format.Line.Weight = 3.0F
                    ChartVal.SeriesCollection(n_ky + n_kx + L_).Border.Color = RGB(0, 255, 127) 'blu-green
                End If
            Next

            ' The rotational springs get their own statistics, so their weight bands do not depend
            ' on the translational spring values.
            k_max = 0
            k_average = 0
            k_min = Double.MaxValue
            count = 0
            For I = 1 To K_
                If IsNothing(r.Cells(36 + I, 13).Value) Then
                    spring_r(I) = 0
                Else
                    spring_r(I) = CType(r.Cells(36 + I, 13).Value, System.Double)
                    If spring_r(I) < 0 Then
                        MsgBox("spring rate values must be >=0")
                        GoTo 100
                    End If
                    count = count + 1
                    If k_max < spring_r(I) Then k_max = spring_r(I)
                    If k_min > spring_r(I) Then k_min = spring_r(I)
                    k_average = (k_average * (count - 1) + spring_r(I)) / count
                End If
            Next

            ' The coil is 17 points running left to right through the node. It rises to 1.5 units
            ' above the node on the left and drops to 1.5 units below it on the right. It is drawn
            ' in black, unlike the blue-green translational springs.
            ReDim pos_x(16), pos_y(16)
            n_kr = 0
            For I = 1 To K_
                If spring_r(I) <> 0 Then
                    n_kr = n_kr + 1
                    ' The rotational spring symbol has 17 points around the node and reaches 1.6
                    ' units, about 6.7% of span_max, so it stays inside the axis margin.
                    pos_x_node = 0.25 * span_max / 6
                    pos_y(0) = node_y(I) + 1.5 * pos_x_node
                    pos_y(1) = node_y(I) + 0.5 * pos_x_node
                    pos_y(2) = node_y(I) + pos_x_node
                    pos_y(3) = node_y(I) + pos_x_node
                    pos_y(4) = node_y(I) + 1.5 * pos_x_node
                    pos_y(5) = node_y(I) + 0.5 * pos_x_node
                    pos_y(6) = node_y(I) + pos_x_node
                    pos_y(7) = node_y(I) + pos_x_node
                    pos_y(8) = node_y(I)
                    pos_y(9) = node_y(I) - pos_x_node
                    pos_y(10) = node_y(I) - pos_x_node
                    pos_y(11) = node_y(I) - 0.5 * pos_x_node
                    pos_y(12) = node_y(I) - 1.5 * pos_x_node
                    pos_y(13) = node_y(I) - pos_x_node
                    pos_y(14) = node_y(I) - pos_x_node
                    pos_y(15) = node_y(I) - 0.5 * pos_x_node
                    pos_y(16) = node_y(I) - 1.5 * pos_x_node

                    pos_x(0) = node_x(I) - 1.6 * pos_x_node
                    pos_x(1) = node_x(I) - 1.6 * pos_x_node
                    pos_x(2) = node_x(I) - 1.6 * pos_x_node
                    pos_x(3) = node_x(I) - 1.1 * pos_x_node
                    pos_x(4) = node_x(I) - 0.95 * pos_x_node
                    pos_x(5) = node_x(I) - 0.65 * pos_x_node
                    pos_x(6) = node_x(I) - 0.5 * pos_x_node
                    pos_x(7) = node_x(I)
                    pos_x(8) = node_x(I)
                    pos_x(9) = node_x(I)
                    pos_x(10) = node_x(I) + 0.5 * pos_x_node
                    pos_x(11) = node_x(I) + 0.65 * pos_x_node
                    pos_x(12) = node_x(I) + 0.95 * pos_x_node
                    pos_x(13) = node_x(I) + 1.1 * pos_x_node
                    pos_x(14) = node_x(I) + 1.6 * pos_x_node
                    pos_x(15) = node_x(I) + 1.6 * pos_x_node
                    pos_x(16) = node_x(I) + 1.6 * pos_x_node

                    ChartVal.SeriesCollection.NewSeries()
                    ChartVal.SeriesCollection(n_kr + n_ky + n_kx + L_).XValues = pos_x
                    ChartVal.SeriesCollection(n_kr + n_ky + n_kx + L_).Values = pos_y
                    ChartVal.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

                    If spring_r(I) < (k_average + k_min) / 2 Then ChartVal.SeriesCollection(n_kr + n_ky + n_kx + L_).Format.Line.Weight = 1.0F
                    If spring_r(I) >= (k_average + k_min) / 2 And spring_r(I) <= (k_average + k_max) / 2 Then ChartVal.SeriesCollection(n_kr + n_ky + n_kx + L_).Format.Line.Weight = 2.0F
                    If spring_r(I) > (k_average + k_max) / 2 Then ChartVal.SeriesCollection(n_kr + n_ky + n_kx + L_).Format.Line.Weight = 3.0F
                    ChartVal.SeriesCollection(n_kr + n_ky + n_kx + L_).Border.Color = RGB(0, 0, 0) 'black
                End If
            Next

            ' Only whether column E of the node row is filled matters; its value is not read. A
            ' blank stores the marker value -0.0123456789, meaning no symbol, and a filled cell
            ' stores 0. The later test compares against the same literal, so exact equality holds.
            For I = 1 To K_
                If IsNothing(r.Cells(36 + I, 5).Value) Then
                    force_x(I) = -0.0123456789
                Else
                    force_x(I) = 0
                End If
            Next

            ' The x-force symbol is a vertical bar two units tall through the node, followed by a
            ' triangle whose tip is at the node and whose base lies one unit to the left. shift
            ' moves the whole symbol half a unit sideways for a negative or positive value, and
            ' not at all for 0.
            ReDim pos_x(5), pos_y(5)
            n_fx = 0
            For I = 1 To K_
                If force_x(I) <> -0.0123456789 Then
                    n_fx = n_fx + 1
                    pos_x_node = 0.25 * span_max / 6
                    If force_x(I) = 0 Then shift = 0
                    If force_x(I) < 0 Then shift = -0.5 * pos_x_node
                    If force_x(I) > 0 Then shift = 0.5 * pos_x_node
                    pos_y(0) = node_y(I) + pos_x_node
                    pos_y(1) = node_y(I) - pos_x_node
                    pos_y(2) = node_y(I)

                    pos_y(3) = node_y(I) + pos_x_node
                    pos_y(4) = node_y(I) - pos_x_node
                    pos_y(5) = node_y(I)

                    pos_x(0) = node_x(I) + shift
                    pos_x(1) = node_x(I) + shift
                    pos_x(2) = node_x(I) + shift
                    pos_x(3) = node_x(I) - pos_x_node + shift
                    pos_x(4) = node_x(I) - pos_x_node + shift
                    pos_x(5) = node_x(I) + shift

                    ChartVal.SeriesCollection.NewSeries()
                    ChartVal.SeriesCollection(n_fx + n_kr + n_ky + n_kx + L_).XValues = pos_x
                    ChartVal.SeriesCollection(n_fx + n_kr + n_ky + n_kx + L_).Values = pos_y
                    ChartVal.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                    ChartVal.SeriesCollection(n_fx + n_kr + n_ky + n_kx + L_).Format.Line.Weight = 1.5F
                    ChartVal.SeriesCollection(n_fx + n_kr + n_ky + n_kx + L_).Border.Color = RGB(0, 0, 0) 'black
                End If
            Next

            ' Column F is handled the same way for the y force.
            For I = 1 To K_
                If IsNothing(r.Cells(36 + I, 6).Value) Then
                    force_y(I) = -0.0123456789
                Else
                    force_y(I) = 0
                End If
            Next

            ' The y-force symbol is a horizontal bar two units wide through the node, with a
            ' triangle below it whose tip is at the node and whose base is one unit down. shift
            ' moves the symbol vertically.
            ReDim pos_x(5), pos_y(5)
            n_fy = 0
            For I = 1 To K_
                If force_y(I) <> -0.0123456789 Then
                    n_fy = n_fy + 1
                    pos_x_node = 0.25 * span_max / 6
                    If force_y(I) = 0 Then shift = 0
                    If force_y(I) < 0 Then shift = -0.5 * pos_x_node
                    If force_y(I) > 0 Then shift = 0.5 * pos_x_node

                    pos_y(0) = node_y(I) + shift
                    pos_y(1) = node_y(I) + shift
                    pos_y(2) = node_y(I) + shift
                    pos_y(3) = node_y(I) + shift - pos_x_node
                    pos_y(4) = node_y(I) + shift - pos_x_node
                    pos_y(5) = node_y(I) + shift

                    pos_x(0) = node_x(I) - pos_x_node
                    pos_x(1) = node_x(I) + pos_x_node
                    pos_x(2) = node_x(I)
                    pos_x(3) = node_x(I) - pos_x_node
                    pos_x(4) = node_x(I) + pos_x_node
                    pos_x(5) = node_x(I)

                    ChartVal.SeriesCollection.NewSeries()
                    ChartVal.SeriesCollection(n_fy + n_fx + n_kr + n_ky + n_kx + L_).XValues = pos_x
                    ChartVal.SeriesCollection(n_fy + n_fx + n_kr + n_ky + n_kx + L_).Values = pos_y
                    ChartVal.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                    ChartVal.SeriesCollection(n_fy + n_fx + n_kr + n_ky + n_kx + L_).Format.Line.Weight = 1.5F
                    ChartVal.SeriesCollection(n_fy + n_fx + n_kr + n_ky + n_kx + L_).Border.Color = RGB(0, 0, 0) 'black
                End If
            Next

            ' The presence of a value in column G selects the moment symbol in the same way.
            For I = 1 To K_
                If IsNothing(r.Cells(36 + I, 7).Value) Then
                    moment(I) = -0.0123456789
                Else
                    moment(I) = 0
                End If
            Next

            'Draw moments concentrated AT/on Joints
            ReDim pos_x(2), pos_y(2)
            ' The moment symbol is a red three-point line through the node, two units wide. shift
            ' tilts it; at 0 it is horizontal.
            n_m = 0
            For I = 1 To K_
                If moment(I) <> -0.0123456789 Then
                    n_m = n_m + 1
                    pos_x_node = 0.25 * span_max / 6
                    If moment(I) = 0 Then shift = 0
                    If moment(I) < 0 Then shift = -0.5 * pos_x_node
                    If moment(I) > 0 Then shift = 0.5 * pos_x_node

                    pos_y(0) = node_y(I) - shift
                    pos_y(1) = node_y(I)
                    pos_y(2) = node_y(I) + shift

                    pos_x(0) = node_x(I) - pos_x_node
                    pos_x(1) = node_x(I)
                    pos_x(2) = node_x(I) + pos_x_node

                    ChartVal.SeriesCollection.NewSeries()
                    ChartVal.SeriesCollection(n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).XValues = pos_x
                    ChartVal.SeriesCollection(n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).Values = pos_y
                    ChartVal.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                    ChartVal.SeriesCollection(n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).Format.Line.Weight = 1.5F
                    ChartVal.SeriesCollection(n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).Border.Color = RGB(255, 0, 0) 'red
                End If
            Next

            ' Two single-point purple series sit 5% of each span beyond the lower-left and
            ' upper-right corners of the box. They take the two series numbers after the moments,
            ' which is why every later index includes 2.
            ReDim pos_x(0), pos_y(0)
            pos_x(0) = pos_x_min - 0.05 * (pos_x_max - pos_x_min)
            pos_y(0) = pos_y_min - 0.05 * (pos_y_max - pos_y_min)
            ChartVal.SeriesCollection.NewSeries()
            ChartVal.SeriesCollection(1 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).XValues = pos_x
            ChartVal.SeriesCollection(1 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).Values = pos_y
            ChartVal.SeriesCollection(1 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).Format.Line.Weight = 2.0F
            ChartVal.SeriesCollection(1 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).Border.Color = RGB(128, 0, 128)
            pos_x(0) = pos_x_max + 0.05 * (pos_x_max - pos_x_min)
            pos_y(0) = pos_y_max + 0.05 * (pos_y_max - pos_y_min)
            ChartVal.SeriesCollection.NewSeries()
            ChartVal.SeriesCollection(2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).XValues = pos_x
            ChartVal.SeriesCollection(2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).Values = pos_y
            ChartVal.SeriesCollection(2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).Format.Line.Weight = 2.0F
            ChartVal.SeriesCollection(2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).Border.Color = RGB(128, 0, 128)

            ' Column N: a blank means no weight, a negative value stops the run, and any positive
            ' value draws one square.
            w_max = 0
            For I = 1 To K_
                If IsNothing(r.Cells(36 + I, 14).Value) Then
                    conc_weight(I) = 0
                Else
                    conc_weight(I) = CType(r.Cells(36 + I, 14).Value, System.Double)
                    If conc_weight(I) < 0 Then
                        MsgBox("Concentrated weight values must be >=0")
                        GoTo 100
                    End If
                    If w_max < conc_weight(I) Then w_max = conc_weight(I)
                End If
            Next

            ReDim pos_x(4), pos_y(4)
            n_w = 0
            For I = 1 To K_
                If conc_weight(I) <> 0 Then
                    n_w = n_w + 1
                    ' The weight symbol is a closed five-point square 2 units wide, with unit =
                    ' 0.2 * span_max / 6.
                    pos_x_node = 0.2 * span_max / 6
                    pos_y(0) = node_y(I) + pos_x_node
                    pos_y(1) = node_y(I) - pos_x_node
                    pos_y(2) = node_y(I) - pos_x_node
                    pos_y(3) = node_y(I) + pos_x_node
                    pos_y(4) = node_y(I) + pos_x_node

                    pos_x(0) = node_x(I) - pos_x_node
                    pos_x(1) = node_x(I) - pos_x_node
                    pos_x(2) = node_x(I) + pos_x_node
                    pos_x(3) = node_x(I) + pos_x_node
                    pos_x(4) = node_x(I) - pos_x_node

                    ChartVal.SeriesCollection.NewSeries()
                    ChartVal.SeriesCollection(n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).XValues = pos_x
                    ChartVal.SeriesCollection(n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).Values = pos_y
                    ' A line weight of 6 is above every element and spring weight, so the weight
                    ' square stands out from the members.
                    ChartVal.SeriesCollection(n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).Format.Line.Weight = 6.0F
                    ChartVal.SeriesCollection(n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).Border.Color = RGB(0, 0, 0) 'black
                    ChartVal.SeriesCollection(n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleSquare
                End If
            Next

            ' Each hinge is a one-point series shown only as a size-9 white marker with a black
            ' outline.
            n_hi = 0
            ReDim pos_x(0), pos_y(0)
            For I = 1 To L_
                ' A 1 in column D marks a hinge at end i. The marker sits 4% of span_max from
                ' node i along the element toward node j. Example: span_max 20 puts it 0.8 along
                ' the element.
                If r.Cells(5 + I, 4).Value = 1 Then
                    n_hi = n_hi + 1
                    ofs_x = 0.04 * span_max * pos_x_a(I)
                    ofs_y = 0.04 * span_max * pos_y_a(I)

                    ' If the element is shorter than the offset, the marker goes on the node
                    ' itself. The offset length is 0.04 * span_max; for example, span_max 50 gives
                    ' 2, so an element 1.5 long gets offset 0.
                    If Length(I) < (ofs_x ^ 2 + ofs_y ^ 2) ^ 0.5 Then
                        ofs_x = 0
                        ofs_y = 0
                    End If
                    ' Node i is re-read from column C rather than taken from l_i; both hold the
                    ' same number.
                    pos_y(0) = node_y(CType(r.Cells(5 + I, 3).Value, Integer)) + ofs_y
                    pos_x(0) = node_x(CType(r.Cells(5 + I, 3).Value, Integer)) + ofs_x
                    ChartVal.SeriesCollection.NewSeries()

                    ChartVal.SeriesCollection(n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).XValues = pos_x
                    ChartVal.SeriesCollection(n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).Values = pos_y

                    ChartVal.SeriesCollection(n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).MarkerStyle = 8
                    ChartVal.SeriesCollection(n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).MarkerBackgroundColor = RGB(255, 255, 255) 'white
                    ChartVal.SeriesCollection(n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).MarkerForegroundColor = RGB(0, 0, 0) 'black
                    ChartVal.SeriesCollection(n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).MarkerSize = 9
                End If
            Next

            ' A 1 in column F marks a hinge at end j. The marker sits 4% of span_max back from
            ' node j toward node i, which is why the offset is subtracted below.
            n_hj = 0
            ReDim pos_x(0), pos_y(0)
            For I = 1 To L_
                If r.Cells(5 + I, 6).Value = 1 Then
                    n_hj = n_hj + 1
                    ofs_x = 0.04 * span_max * pos_x_a(I)
                    ofs_y = 0.04 * span_max * pos_y_a(I)

                    If Length(I) < (ofs_x ^ 2 + ofs_y ^ 2) ^ 0.5 Then
                        ofs_x = 0
                        ofs_y = 0
                    End If
                    pos_y(0) = node_y(CType(r.Cells(5 + I, 5).Value, Integer)) - ofs_y
                    pos_x(0) = node_x(CType(r.Cells(5 + I, 5).Value, Integer)) - ofs_x

                    ChartVal.SeriesCollection.NewSeries()
                    ChartVal.SeriesCollection(n_hj + n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).XValues = pos_x
                    ChartVal.SeriesCollection(n_hj + n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).Values = pos_y

                    ChartVal.SeriesCollection(n_hj + n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).MarkerStyle = 8
                    ChartVal.SeriesCollection(n_hj + n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).MarkerBackgroundColor = RGB(255, 255, 255) 'white
                    ChartVal.SeriesCollection(n_hj + n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).MarkerForegroundColor = RGB(0, 0, 0) 'black
                    ChartVal.SeriesCollection(n_hj + n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).MarkerSize = 9
                End If
            Next

            ' For every element with nonzero A_cy, three one-point series mark the quarter points
            ' from node i to node j. Example: i at (0, 0) and j at (8, 4) give steps of (2, 1) and
            ' markers at (2, 1), (4, 2) and (6, 3). n_q grows by three for each such element.
            n_q = 0
            ReDim pos_x(0), pos_y(0)
            For I = 1 To L_
                If A_cy(I) <> 0 Then
                    ofs_x = (node_x(l_j(I)) - node_x(l_i(I))) / 4
                    ofs_y = (node_y(l_j(I)) - node_y(l_i(I))) / 4

                    For J = 1 To 3
                        n_q = n_q + 1
                        pos_y(0) = node_y(l_i(I)) + J * ofs_y
                        pos_x(0) = node_x(l_i(I)) + J * ofs_x
                        ChartVal.SeriesCollection.NewSeries()
                        ChartVal.SeriesCollection(n_q + n_hj + n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).XValues = pos_x
                        ChartVal.SeriesCollection(n_q + n_hj + n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).Values = pos_y

                        ChartVal.SeriesCollection(n_q + n_hj + n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).MarkerStyle = 2
                        ChartVal.SeriesCollection(n_q + n_hj + n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).MarkerBackgroundColor = RGB(255, 0, 0) 'red
                        ChartVal.SeriesCollection(n_q + n_hj + n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).MarkerForegroundColor = RGB(0, 0, 0) 'black
                        ChartVal.SeriesCollection(n_q + n_hj + n_hi + n_w + 2 + n_m + n_fy + n_fx + n_kr + n_ky + n_kx + L_).MarkerSize = 5
                    Next
                End If
            Next

            ' Fixed axis limits replace automatic scaling. Both axes get the same margin of 0.1 *
            ' span_max, which, together with a chart size chosen from the spans, keeps the drawing
            ' roughly in proportion.
            Xaxis1 = CType(ChartVal.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis)
            With Xaxis1
                .HasMajorGridlines = False
                .HasMinorGridlines = False
                .MajorTickMark = -1
                .MinorTickMark = 0
                .Border.LineStyle = True
                CType(Xaxis1, Object).ExcelAxisGroup.xlPrimary.Format = False
                ' The axes extend 10% of span_max past the nodes, so the longest symbols, the x
                ' and y springs, fit exactly.
                .MaximumScale = pos_x_max + 0.1 * span_max
                .MinimumScale = pos_x_min - 0.1 * span_max
            End With

            Yaxis1 = CType(ChartVal.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary), Excel.Axis)
            With Yaxis1
                .HasMajorGridlines = False
                .HasMinorGridlines = False
                .MajorTickMark = -1
                .MinorTickMark = 0
                .Border.LineStyle = True
                CType(Yaxis1, Object).ExcelAxisGroup.xlPrimary.Format = False
                .MaximumScale = pos_y_max + 0.1 * span_max
                .MinimumScale = pos_y_min - 0.1 * span_max
            End With
            ' Every symbol is its own series, so the legend is turned off.
            ChartVal.HasLegend = False
        End If
100:
        ' Reached after normal completion and after every validation message. It restores events,
        ' ends error trapping so any later error goes to the caller, and turns screen updating
        ' back on.
        ExcelApp.EnableEvents = True
        On Error GoTo 0
        ExcelApp.ScreenUpdating = True

        ' LeftWidth recomputes the total width of columns A through Q, which is the chart's left
        ' edge.
        LeftWidth = 0
        For I = 1 To 17
            LeftWidth = LeftWidth + r(1, I).Width
        Next
        ' ChartWidth is the chart's horizontal extent here, so ChartRight is the chart's right
        ' edge plus a 25 point margin. If a check failed before sizing, ChartWidth is still 0, so
        ' the view goes to the first column past column Q whose right edge is more than 25 points
        ' beyond column Q.
        ChartRight = LeftWidth + ChartWidth + 25

        ColPos = LeftWidth

        ' Adds the widths of columns R onward until the running edge passes ChartRight. k is the
        ' first such column number, or 41 if none from R to AN does. Example: columns A to Q
        ' summing 850 points, a chart 400 wide and 48-point columns give ChartRight 1275 and exit
        ' at column 26, so Z1 is chosen.
        For J = 18 To 40
            ColPos = ColPos + r(1, J).Width
            If ColPos > ChartRight Then Exit For
        Next
        k = J

        ' Each column number from 18 to 40 maps to its letter, R through AN, and anything past 40
        ' also goes to AN1. Goto selects that row-1 cell.
        If k = 18 Then
            ExcelApp.Goto(WS.Range("R1"))
        End If

        If k = 19 Then
            ExcelApp.Goto(WS.Range("S1"))
        End If

        If k = 20 Then
            ExcelApp.Goto(WS.Range("T1"))
        End If

        If k = 21 Then
            ExcelApp.Goto(WS.Range("U1"))
        End If

        If k = 22 Then
            ExcelApp.Goto(WS.Range("V1"))
        End If

        If k = 23 Then
            ExcelApp.Goto(WS.Range("W1"))
        End If

        If k = 24 Then
            ExcelApp.Goto(WS.Range("X1"))
        End If

        If k = 25 Then
            ExcelApp.Goto(WS.Range("Y1"))
        End If

        If k = 26 Then
            ExcelApp.Goto(WS.Range("Z1"))
        End If

        If k = 27 Then
            ExcelApp.Goto(WS.Range("AA1"))
        End If

        If k = 28 Then
            ExcelApp.Goto(WS.Range("AB1"))
        End If

        If k = 29 Then
            ExcelApp.Goto(WS.Range("AC1"))
        End If

        If k = 30 Then
            ExcelApp.Goto(WS.Range("AD1"))
        End If

        If k = 31 Then
            ExcelApp.Goto(WS.Range("AE1"))
        End If

        If k = 32 Then
            ExcelApp.Goto(WS.Range("AF1"))
        End If

        If k = 33 Then
            ExcelApp.Goto(WS.Range("AG1"))
        End If

        If k = 34 Then
            ExcelApp.Goto(WS.Range("AH1"))
        End If

        If k = 35 Then
            ExcelApp.Goto(WS.Range("AI1"))
        End If

        If k = 36 Then
            ExcelApp.Goto(WS.Range("AJ1"))
        End If

        If k = 37 Then
            ExcelApp.Goto(WS.Range("AK1"))
        End If

        If k = 38 Then
            ExcelApp.Goto(WS.Range("AL1"))
        End If

        If k = 39 Then
            ExcelApp.Goto(WS.Range("AM1"))
        End If

        If k = 40 Then
            ExcelApp.Goto(WS.Range("AN1"))
        End If

        If k > 40 Then
            ExcelApp.Goto(WS.Range("AN1"))
        End If

        ' Exit Sub keeps a normal run from falling into the error handler.
        Exit Sub
' Reached only from errors raised before On Error Resume Next is set, during the template checks
' and while reading element and node data. It shows one generic message, restores screen updating
' and skips the column selection.
ErrHandler:

        strMessage = "Input Error"
        title = "Static 2D Frame"
        MsgBox(strMessage, MsgBoxStyle.Critical, title)
        ExcelApp.ScreenUpdating = True

    End Sub

#End Region

End Class
