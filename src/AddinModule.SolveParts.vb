Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ' Pieces shared by SolveStatic2DFrame, SolveModal2DFrame and SolveHarmonicExcitation2DFrame.
    ' A Function that checks input shows the message itself and returns False on the first failed
    ' check; the solve then jumps to its label 100. The chart routines are called while the solves
    ' have On Error Resume Next in force and set it themselves, so a failing chart call is still
    ' skipped alone.

    ''' <summary>
    ''' Checks that the active sheet holds the template of the module named Title (cell B3): the
    ''' first Row6Cells cells of row 6 from column B and B37:D37 numeric, and the fixed labels in
    ''' place.
    ''' </summary>
    Private Function SolveTemplateReady(ByVal lrng As Excel.Range, ByVal Title As String, ByVal Row6Cells As Integer) As Boolean
        Dim ii As Integer
        Dim TemplateOk As Boolean

        If lrng.Cells(3, 2).Value <> Title Then
            MsgBox(Title & " template needs to be loaded.", MsgBoxStyle.OkOnly, "2D Frame")
            Return False
        End If

        TemplateOk = True
        For ii = 0 To Row6Cells - 1
            If IsNumeric(lrng.Cells(6, 2 + ii).Value) = False Then TemplateOk = False
        Next
        For ii = 0 To 2
            If IsNumeric(lrng.Cells(37, 2 + ii).Value) = False Then TemplateOk = False
        Next
        ' The labels are compared only when the numbers are in place.
        If TemplateOk Then
            If lrng.Cells(5, 3).Value <> "node i" Or lrng.Cells(3, 16).Value <> "About" Or lrng.Cells(5, 7).Value <> "E" Or lrng.Cells(5, 8).Value <> "I" Or _
               lrng.Cells(36, 2).Value <> "Node #" Or lrng.Cells(36, 3).Value <> "x" Or lrng.Cells(36, 4).Value <> "y" Then
                TemplateOk = False
            End If
        End If
        If Not TemplateOk Then
            MsgBox("2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data", MsgBoxStyle.OkOnly, "2D Frame")
        End If
        Return TemplateOk
    End Function

    ''' <summary>
    ''' Clears the non-numeric entries of the element block (rows 6-35, B-P) and of the node block
    ''' (rows 37-66, NodeCols columns from B), so that later reads see only numbers or blanks.
    ''' </summary>
    Private Sub ClearNonNumericInput(ByVal lrng As Excel.Range, ByVal NodeCols As Integer)
        Dim ii As Integer
        Dim nn As Integer

        For ii = 0 To 29
            For nn = 0 To 14
                If IsNumeric(lrng.Cells(6 + ii, 2 + nn).Value) = False Then
                    lrng.Cells(6 + ii, 2 + nn).ClearContents()
                End If
            Next
            For nn = 0 To NodeCols - 1
                If IsNumeric(lrng.Cells(37 + ii, 2 + nn).Value) = False Then
                    lrng.Cells(37 + ii, 2 + nn).ClearContents()
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Number of rows filled in column C from FirstRow down to the first blank, at most 30: the
    ''' element rows from row 6 or the node rows from row 37.
    ''' </summary>
    Private Function CountInputRows(ByVal lrng As Excel.Range, ByVal FirstRow As Integer) As Integer
        Dim RowCtr As Integer

        RowCtr = 0
        Do While RowCtr < 30 AndAlso Not IsNothing(lrng.Cells(FirstRow + RowCtr, 3).Value)
            RowCtr = RowCtr + 1
        Loop
        Return RowCtr
    End Function

    ''' <summary>
    ''' Number of filled cells from (RowNum, ColNum) on, across the row (Across) or down the
    ''' column, up to the first blank: the size of an earlier run's results before they are cleared.
    ''' </summary>
    Private Function CountFilled(ByVal lrng As Excel.Range, ByVal RowNum As Integer, ByVal ColNum As Integer, ByVal Across As Boolean) As Integer
        Dim Count As Integer

        Count = 0
        If Across Then
            Do While Not IsNothing(lrng.Cells(RowNum, ColNum + Count).Value)
                Count = Count + 1
            Loop
        Else
            Do While Not IsNothing(lrng.Cells(RowNum + Count, ColNum).Value)
                Count = Count + 1
            Loop
        End If
        Return Count
    End Function

    ''' <summary>
    ''' A non-numeric gravity cell (I3) is cleared so that it reads as 0 and fails the check.
    ''' </summary>
    Private Function ReadGravity(ByVal lrng As Excel.Range, ByRef Grav As Double) As Boolean
        If IsNumeric(lrng.Cells(3, 9).Value) = False Then
            lrng.Cells(3, 9).ClearContents()
        End If
        Grav = lrng.Cells(3, 9).Value
        If Grav <= 0 Then
            MsgBox("Positive gravitational constant required.", MsgBoxStyle.OkOnly, "2D Frame")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads the end nodes of element ii (row 5 + ii, columns C and E), checks them against the
    ''' NumNodes sheet nodes and gives the element's length, cos = (xj - xi)/L and sin = (yj - yi)/L
    ''' (as the eight cases of the time-history solve give).
    ''' </summary>
    Private Function ReadElementEnds(ByVal lrng As Excel.Range, ByVal ii As Integer, ByVal NumNodes As Integer, ByVal NodeX() As Double, ByVal NodeY() As Double, _
                                     ByVal ElNodeI() As Integer, ByVal ElNodeJ() As Integer, ByVal ElLen() As Double, ByVal ElCos() As Double, ByVal ElSin() As Double) As Boolean
        ElNodeI(ii) = lrng.Cells(5 + ii, 3).Value
        If ElNodeI(ii) <= 0 Then
            MsgBox("node number i must be > 0")
            Return False
        End If
        If ElNodeI(ii) > NumNodes Then
            MsgBox("node number not defined")
            Return False
        End If
        ElNodeJ(ii) = lrng.Cells(5 + ii, 5).Value
        If ElNodeJ(ii) <= 0 Then
            MsgBox("node number j must be > 0")
            Return False
        End If
        If ElNodeJ(ii) > NumNodes Then
            MsgBox("node number not defined")
            Return False
        End If
        If ElNodeI(ii) = ElNodeJ(ii) Then
            MsgBox("node number i must be different then node number j for an element")
            Return False
        End If

        ElLen(ii) = ((NodeX(ElNodeJ(ii)) - NodeX(ElNodeI(ii))) ^ 2 + (NodeY(ElNodeJ(ii)) - NodeY(ElNodeI(ii))) ^ 2) ^ 0.5
        If ElLen(ii) <= 0 Then
            MsgBox("element length must be > 0")
            Return False
        End If
        ElCos(ii) = (NodeX(ElNodeJ(ii)) - NodeX(ElNodeI(ii))) / ElLen(ii)
        ElSin(ii) = (NodeY(ElNodeJ(ii)) - NodeY(ElNodeI(ii))) / ElLen(ii)
        Return True
    End Function

    ''' <summary>
    ''' Reads the joint types (D, F), modulus (G), inertia (H) and area (I) of element ii. A blank or
    ''' 0 joint type means 2 (moment carrying); 1 releases the moment.
    ''' </summary>
    Private Function ReadElementSection(ByVal lrng As Excel.Range, ByVal ii As Integer, ByVal NodeTypeI() As Integer, ByVal NodeTypeJ() As Integer, _
                                        ByVal Modulus() As Double, ByVal Inertia() As Double, ByVal Area() As Double) As Boolean
        NodeTypeI(ii) = lrng.Cells(5 + ii, 4).Value
        If NodeTypeI(ii) = 0 Then NodeTypeI(ii) = 2
        If NodeTypeI(ii) <> 1 And NodeTypeI(ii) <> 2 Then
            MsgBox("element i node type must be 1 or 2")
            Return False
        End If
        NodeTypeJ(ii) = lrng.Cells(5 + ii, 6).Value
        If NodeTypeJ(ii) = 0 Then NodeTypeJ(ii) = 2
        If NodeTypeJ(ii) <> 1 And NodeTypeJ(ii) <> 2 Then
            MsgBox("element j node type must be 1 or 2")
            Return False
        End If

        If Not ReadRepeatedValue(lrng, ii, 7, Modulus, "Modulus input required", "Modulus must be > 0") Then Return False
        If Not ReadRepeatedValue(lrng, ii, 8, Inertia, "Moment of inertia input required", "Inertia must be > 0") Then Return False
        If Not ReadRepeatedValue(lrng, ii, 9, Area, "Area input required", "Area must be > 0") Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Reads column ColNum of element ii into Values(ii): a blank or 0 on the first row is an error
    ''' (RequiredText), on a later row it repeats the row above; the value must then be > 0
    ''' (PositiveText).
    ''' </summary>
    Private Function ReadRepeatedValue(ByVal lrng As Excel.Range, ByVal ii As Integer, ByVal ColNum As Integer, ByVal Values() As Double, _
                                       ByVal RequiredText As String, ByVal PositiveText As String) As Boolean
        Values(ii) = lrng.Cells(5 + ii, ColNum).Value
        If Values(ii) = 0 And ii = 1 Then
            MsgBox(RequiredText)
            Return False
        End If
        If Values(ii) = 0 Then Values(ii) = Values(ii - 1)
        If Values(ii) <= 0 Then
            MsgBox(PositiveText)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads the springs (K, L, M; blank 0) and the concentrated weight (N; blank 0) of sheet node
    ''' ii, refuses negative ones and adds the springs to the diagonal stiffness of the node's own
    ''' translations and rotation.
    ''' </summary>
    Private Function ReadNodeSprings(ByVal lrng As Excel.Range, ByVal ii As Integer, ByVal SpringX() As Double, ByVal SpringY() As Double, ByVal SpringR() As Double, _
                                     ByVal NodeWeight() As Double, ByVal KAll(,) As Double) As Boolean
        SpringX(ii) = lrng.Cells(36 + ii, 11).Value
        SpringY(ii) = lrng.Cells(36 + ii, 12).Value
        SpringR(ii) = lrng.Cells(36 + ii, 13).Value
        If SpringX(ii) < 0 Or SpringY(ii) < 0 Or SpringR(ii) < 0 Then
            MsgBox("Spring value must be >= 0")
            Return False
        End If
        NodeWeight(ii) = lrng.Cells(36 + ii, 14).Value
        If NodeWeight(ii) < 0 Then
            MsgBox("Concentrated weight value must be >= 0")
            Return False
        End If
        KAll(3 * ii - 2, 3 * ii - 2) = KAll(3 * ii - 2, 3 * ii - 2) + SpringX(ii)
        KAll(3 * ii - 1, 3 * ii - 1) = KAll(3 * ii - 1, 3 * ii - 1) + SpringY(ii)
        KAll(3 * ii, 3 * ii) = KAll(3 * ii, 3 * ii) + SpringR(ii)
        Return True
    End Function

    ''' <summary>
    ''' End nodes and type of segment jj (1 to 10) of an element from sheet node NodeI to NodeJ: the
    ''' element's end nodes keep their sheet numbers and the nine interior nodes take the next
    ''' numbers after NodeCtr. Only the first and last segments carry an end release: type 3 for a
    ''' pinned (1) i end, type 2 for a pinned j end; all others are type 1.
    ''' </summary>
    Private Sub NumberSegment(ByVal jj As Integer, ByVal NodeI As Integer, ByVal NodeJ As Integer, ByVal TypeI As Integer, ByVal TypeJ As Integer, _
                              ByRef NodeCtr As Integer, ByRef NodeA As Integer, ByRef NodeB As Integer, ByRef SegType As Integer)
        If jj = 1 Then
            NodeA = NodeI
        Else
            NodeA = NodeCtr
        End If
        If jj = 10 Then
            NodeB = NodeJ
        Else
            NodeCtr = NodeCtr + 1
            NodeB = NodeCtr
        End If
        SegType = 1
        If jj = 1 And TypeI = 1 Then SegType = 3
        If jj = 10 And TypeJ = 1 Then SegType = 2
    End Sub

    ''' <summary>
    ''' Adds the global 6x6 stiffness of one segment (FrameStiffness) into KAll at the x, y and
    ''' rotation entries of its end nodes NodeA and NodeB (node-major: node n uses 3n-2, 3n-1, 3n).
    ''' </summary>
    Private Sub AddSegmentStiffness(ByVal KAll(,) As Double, ByVal SegEI As Double, ByVal SegEA As Double, ByVal SegL As Double, ByVal SegCos As Double, _
                                    ByVal SegSin As Double, ByVal SegType As Integer, ByVal NodeA As Integer, ByVal NodeB As Integer)
        Dim kk As Integer
        Dim nn As Integer
        Dim DofIdx(6) As Integer
        Dim ElemK(6, 6) As Double

        Call FrameStiffness(SegEI, SegEA, SegL, SegCos, SegSin, SegType, ElemK)
        For kk = 1 To 3
            DofIdx(kk) = 3 * NodeA - 3 + kk
            DofIdx(kk + 3) = 3 * NodeB - 3 + kk
        Next
        For kk = 1 To 6
            For nn = 1 To 6
                KAll(DofIdx(kk), DofIdx(nn)) = KAll(DofIdx(kk), DofIdx(nn)) + ElemK(kk, nn)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The entries of DofVal(1 To NumDof) that hold the free mark -0.123456789, in order; the
    ''' returned array's upper bound is their number.
    ''' </summary>
    Private Function FreeDofs(ByVal DofVal() As Double, ByVal NumDof As Integer) As Integer()
        Dim ii As Integer
        Dim NumFree As Integer
        Dim FreeDof() As Integer

        NumFree = 0
        For ii = 1 To NumDof
            If DofVal(ii) = -0.123456789 Then
                NumFree = NumFree + 1
            End If
        Next
        ReDim FreeDof(NumFree)
        NumFree = 0
        For ii = 1 To NumDof
            If DofVal(ii) = -0.123456789 Then
                NumFree = NumFree + 1
                FreeDof(NumFree) = ii
            End If
        Next
        Return FreeDof
    End Function

    ''' <summary>
    ''' The n x n block of K at the rows and columns Idx(1 To n).
    ''' </summary>
    Private Function SubMatrix(ByVal K(,) As Double, ByVal Idx() As Integer, ByVal n As Integer) As Double(,)
        Dim ii As Integer
        Dim nn As Integer
        Dim Block(n, n) As Double

        For ii = 1 To n
            For nn = 1 To n
                Block(ii, nn) = K(Idx(ii), Idx(nn))
            Next
        Next
        Return Block
    End Function

    ''' <summary>
    ''' Static condensation of K onto the MassDof entries MassIdx, the SlaveDim entries SlaveIdx
    ''' being condensed out: KmsKssInv = Kms Kss^-1 and KCondObj = Kmm - Kms Kss^-1 Ksm.
    ''' </summary>
    Private Sub CondenseStiffness(ByVal K(,) As Double, ByVal MassIdx() As Integer, ByVal MassDof As Integer, ByVal SlaveIdx() As Integer, ByVal SlaveDim As Integer, _
                                  ByRef KmsKssInv(,) As Double, ByRef KCondObj(,) As Object)
        Dim ii As Integer
        Dim nn As Integer
        Dim xx As Integer
        Dim SumVal As Double
        Dim Kss(,) As Object
        Dim KssInv(,) As Object

        ReDim Kss(SlaveDim, SlaveDim)
        For ii = 1 To SlaveDim
            For nn = 1 To SlaveDim
                Kss(ii, nn) = K(SlaveIdx(ii), SlaveIdx(nn))
            Next
        Next
        ReDim KssInv(SlaveDim, SlaveDim)
        Call InverseMatrix1(SlaveDim, Kss, KssInv)

        ReDim KmsKssInv(MassDof, SlaveDim)
        For ii = 1 To MassDof
            For nn = 1 To SlaveDim
                For xx = 1 To SlaveDim
                    KmsKssInv(ii, nn) = KmsKssInv(ii, nn) + K(MassIdx(ii), SlaveIdx(xx)) * KssInv(xx, nn)
                Next
            Next
        Next

        ReDim KCondObj(MassDof, MassDof)
        For ii = 1 To MassDof
            For nn = 1 To MassDof
                SumVal = K(MassIdx(ii), MassIdx(nn))
                For xx = 1 To SlaveDim
                    SumVal = SumVal - KmsKssInv(ii, xx) * K(SlaveIdx(xx), MassIdx(nn))
                Next
                KCondObj(ii, nn) = SumVal
            Next
        Next
    End Sub

    ''' <summary>
    ''' Curvature CurvA + CurvB·x and axial force of one segment from the global displacements of
    ''' its ends (x, y and rotation at i and at j). Segment types: 1 continuous, 2 released at j,
    ''' 3 released at i, 4 released at both; elongation gives a negative axial force.
    ''' </summary>
    Private Sub SegmentForces(ByVal SegType As Integer, ByVal SegL As Double, ByVal SegCos As Double, ByVal SegSin As Double, ByVal SegEA As Double, _
                              ByVal XI As Double, ByVal YI As Double, ByVal RotI As Double, ByVal XJ As Double, ByVal YJ As Double, ByVal RotJ As Double, _
                              ByRef CurvA As Double, ByRef CurvB As Double, ByRef AxialF As Double)
        Dim AxI As Double
        Dim AxJ As Double
        Dim TrI As Double
        Dim TrJ As Double

        ' Global to local: Ax along the segment, Tr across it.
        AxI = SegCos * XI + SegSin * YI
        AxJ = SegCos * XJ + SegSin * YJ
        TrI = -SegSin * XI + SegCos * YI
        TrJ = -SegSin * XJ + SegCos * YJ

        If SegType = 1 Then
            CurvB = 12 / SegL ^ 3 * (TrI - TrJ + 0.5 * RotI * SegL + 0.5 * RotJ * SegL)
            CurvA = (RotJ - RotI) / SegL - 0.5 * CurvB * SegL
        End If
        If SegType = 2 Then
            CurvB = 3 * (TrI - TrJ + RotI * SegL) / SegL ^ 3
            CurvA = -CurvB * SegL
        End If
        If SegType = 3 Then
            CurvB = 3 * (TrI - TrJ + RotJ * SegL) / SegL ^ 3
            CurvA = 0
        End If
        If SegType = 4 Then
            CurvB = 0
            CurvA = 0
        End If

        AxialF = -1 * (AxJ - AxI) * SegEA / SegL
    End Sub

    ''' <summary>
    ''' Writes one segment result row from column FirstCol: segment number, x, y, del x, del y,
    ''' moment, shear, axial force, stress (+) and stress (-), the seven results each in its colour.
    ''' </summary>
    Private Sub WriteSegmentRow(ByVal lrng As Excel.Range, ByVal RowNum As Integer, ByVal FirstCol As Integer, ByVal Values() As Double)
        Dim nn As Integer
        Dim Colours() As Integer = {43, 43, 4, 44, 26, 8, 42}

        For nn = 0 To 9
            lrng.Cells(RowNum, FirstCol + nn).Value = Values(nn)
        Next
        For nn = 0 To 6
            lrng.Cells(RowNum, FirstCol + 3 + nn).Interior.ColorIndex = Colours(nn)
        Next
    End Sub

    ''' <summary>
    ''' Writes a result heading, bold, centred and shrunk to fit, with Note (when given) as a hidden
    ''' comment of 100 x 100 points in 8-point type.
    ''' </summary>
    Private Sub WriteHeading(ByVal Cell As Excel.Range, ByVal Text As String, Optional ByVal Note As String = "")
        Cell.Value = Text
        Cell.Font.Bold = True
        Cell.HorizontalAlignment = Excel.Constants.xlCenter
        Cell.ShrinkToFit = True
        If Note <> "" Then
            With Cell.AddComment
                .Visible = False
                .Shape.TextFrame.Characters.Font.Bold = False
                .Shape.TextFrame.Characters.Font.Size = 8
                .Shape.Height = 100
                .Shape.Width = 100
                .Text(Note)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Row 68 as the time history solve writes it: "Freq., Hz" in D and "Mode n" in E, G, I, K
    ''' and M, each mode's frequency going in the column to its right.
    ''' </summary>
    Private Sub WriteFrequencyHeadings(ByVal lrng As Excel.Range)
        Dim mq As Integer

        Call WriteHeading(lrng.Cells(68, 4), "Freq., Hz", "Modal Frequency, Hz.")
        For mq = 1 To 5
            Call WriteHeading(lrng.Cells(68, 3 + 2 * mq), "Mode " & mq, Choose(mq, "1st", "2nd", "3rd", "4th", "5th") & " Mode, Hz.")
        Next
    End Sub

    ''' <summary>
    ''' Opens the FrameCharts5 progress form, its bar from 0 to 100 in steps of StepSize; its
    ''' CheckBox1 is the cancel flag.
    ''' </summary>
    Private Function ShowProgress(ByVal StepSize As Integer) As FrameCharts5
        Dim ProgressForm As New FrameCharts5

        ProgressForm.Show()
        System.Windows.Forms.Application.DoEvents()
        ProgressForm.CheckBox1.Checked = False
        ProgressForm.ProgressBar1.Minimum = 0
        ProgressForm.ProgressBar1.Maximum = 100
        ProgressForm.ProgressBar1.Step = StepSize
        Return ProgressForm
    End Function

    ''' <summary>
    ''' A progress checkpoint: advances the bar Steps steps, lets the form respond and tells whether
    ''' the user has ticked cancel.
    ''' </summary>
    Private Function ProgressCancelled(ByVal ProgressForm As FrameCharts5, ByVal Steps As Integer) As Boolean
        Dim ii As Integer

        For ii = 1 To Steps
            ProgressForm.ProgressBar1.PerformStep()
        Next
        System.Windows.Forms.Application.DoEvents()
        Return ProgressForm.CheckBox1.Checked = True
    End Function

    ''' <summary>
    ''' Left edge of column R: the solves' charts stand right of column Q.
    ''' </summary>
    Private Function ChartsLeft(ByVal lrng As Excel.Range) As Double
        Dim ii As Integer
        Dim ChartLeft As Double

        ChartLeft = 0
        For ii = 1 To 17
            ChartLeft = ChartLeft + lrng.Cells(1, ii).Width
        Next
        Return ChartLeft
    End Function

    ''' <summary>
    ''' Adds series nn to the chart: the points (SerX, SerY) joined by a line of 1.5 points in
    ''' Color, as an XY scatter without markers.
    ''' </summary>
    Private Sub AddChartLine(ByVal Ch As Excel.Chart, ByVal nn As Integer, ByVal SerX() As Double, ByVal SerY() As Double, ByVal Color As Integer)
        ' Chart calls that fail are skipped, as in the solves' chart code.
        On Error Resume Next
        Ch.SeriesCollection.NewSeries()
        Ch.SeriesCollection(nn).XValues = SerX
        Ch.SeriesCollection(nn).Values = SerY
        Ch.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
        Ch.SeriesCollection(nn).Format.Line.Weight = 1.5F
        Ch.SeriesCollection(nn).Border.Color = Color
    End Sub

    ''' <summary>
    ''' Both axes without gridlines and with a border line, no legend, and Title in a text box above
    ''' the plot area.
    ''' </summary>
    Private Sub FormatFrameChart(ByVal Ch As Excel.Chart, ByVal Title As String)
        Dim ChAxis As Excel.Axis

        On Error Resume Next
        For Each AxisType As Excel.XlAxisType In {Excel.XlAxisType.xlCategory, Excel.XlAxisType.xlValue}
            ChAxis = Ch.Axes(AxisType, Excel.XlAxisGroup.xlPrimary)
            ChAxis.HasMajorGridlines = False
            ChAxis.HasMinorGridlines = False
            ChAxis.MajorTickMark = CType(-1, Excel.XlTickMark)
            ChAxis.MinorTickMark = CType(0, Excel.XlTickMark)
            ChAxis.Border.LineStyle = True
        Next
        Ch.HasLegend = False
        Ch.Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters.Text = Title
        Ch.PlotArea.Top = 30
    End Sub

End Class
