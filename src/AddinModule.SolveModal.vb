Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Reads the Modal 2D Frame sheet, splits every element into ten segments, lumps mass on the
    ''' translations and condenses out the free degrees of freedom without mass. Eigen gives up to
    ''' five modes: frequencies go to row 68, and from row 70 each element writes 11 rows (the i
    ''' end of its ten segments, then its j end) with x, y and each mode's x and y displacement,
    ''' every mode scaled so that its largest displacement is 1. One deflected shape chart per mode.
    ''' </summary>
    Private Sub SolveModal2DFrame()
        On Error GoTo Errhandler

        Dim Msg As String
        Dim Title As String
        Dim Style As MsgBoxStyle
        Dim Response As MsgBoxResult

        Dim ii As Integer
        Dim jj As Integer
        Dim kk As Integer
        Dim nn As Integer
        Dim mq As Integer
        Dim sg As Integer
        Dim RowCtr As Integer
        Dim NumElem As Integer
        Dim NumNodes As Integer
        Dim NumAllNodes As Integer
        Dim NodeCtr As Integer
        Dim SegCtr As Integer
        Dim SegType As Integer
        Dim NodeA As Integer
        Dim MassDof As Integer
        Dim SlaveDim As Integer
        Dim NumModes As Integer
        Dim PlotW As Integer
        Dim PlotH As Integer

        Dim Grav As Double
        Dim ElDx As Double
        Dim ElDy As Double
        Dim MassInc As Double
        Dim SumVal As Double
        Dim MaxDisp As Double
        Dim MinX As Double
        Dim MaxX As Double
        Dim MinY As Double
        Dim MaxY As Double
        Dim Span As Double
        Dim ChartLeft As Double

        Dim NodeX() As Double
        Dim NodeY() As Double
        Dim AllX() As Double
        Dim AllY() As Double
        Dim FixX() As Double
        Dim FixY() As Double
        Dim FixR() As Double
        Dim SpringX() As Double
        Dim SpringY() As Double
        Dim SpringR() As Double
        Dim NodeWeight() As Double
        Dim ElCos() As Double
        Dim ElSin() As Double
        Dim ElLen() As Double
        Dim Modulus() As Double
        Dim Inertia() As Double
        Dim Area() As Double
        Dim Density() As Double
        Dim RestrAll() As Double
        Dim MassAll() As Double
        Dim PlotX() As Double
        Dim PlotY() As Double

        Dim ElNodeI() As Integer
        Dim ElNodeJ() As Integer
        Dim NodeTypeI() As Integer
        Dim NodeTypeJ() As Integer
        Dim SegNodeI() As Integer
        Dim SegNodeJ() As Integer
        Dim MassIdx() As Integer
        Dim SlaveIdx() As Integer

        Dim KAll(,) As Double
        Dim KmsKssInv(,) As Double
        Dim MassCond(,) As Double
        Dim ModeAll(,) As Double

        Dim Freq() As Object
        Dim KCondObj(,) As Object
        Dim ModeShapes(,) As Object

        Dim ProgressForm As FrameCharts5
        Dim Chart As Excel.ChartObjects
        Dim ChartObject As Excel.ChartObject
        Dim ChartVal As Excel.Chart
        Dim Xaxis1 As Excel.Axis
        Dim Yaxis1 As Excel.Axis

        Dim Ws As Excel.Worksheet = CType(ExcelApp.ActiveSheet, Excel.Worksheet)
        Dim lrng As Excel.Range = Ws.Range("A1")

        If Not SolveTemplateReady(lrng, "Modal 2D Frame Module", 9) Then GoTo 100

        ' Non-numeric entries in the element block (B6:P35) and the node block (B37:N66) are
        ' cleared so that later reads see only numbers or blanks.
        Call ClearNonNumericInput(lrng, 13)

        If Not ReadGravity(lrng, Grav) Then GoTo 100

        ' A chart that is not present raises an error on Delete, which Resume Next skips.
        On Error Resume Next
        For mq = 1 To 5
            Ws.ChartObjects("2D Frame Mode " & mq & " Deflected Shape Chart").Delete()
        Next
        On Error GoTo Errhandler

        ClearPriorResults()
        For ii = 67 To 69
            For nn = 2 To 17
                lrng.Cells(ii, nn).Interior.ColorIndex = 15
            Next nn
        Next ii

        ' Row 68: the frequency headings; row 69 heads the columns of the rows below.
        Call WriteFrequencyHeadings(lrng)
        Call WriteHeading(lrng.Cells(69, 2), "Segment #")
        Call WriteHeading(lrng.Cells(69, 3), "x")
        Call WriteHeading(lrng.Cells(69, 4), "y")
        For mq = 1 To 5
            Call WriteHeading(lrng.Cells(69, 3 + 2 * mq), "del x")
            Call WriteHeading(lrng.Cells(69, 4 + 2 * mq), "del y")
        Next

        '*****************************************
        '   elements, split into ten segments each
        '*****************************************
        NumElem = CountInputRows(lrng, 6)
        NumNodes = CountInputRows(lrng, 37)
        ' Each element adds 9 interior nodes, numbered after the sheet nodes.
        NumAllNodes = NumNodes + 9 * NumElem

        ReDim NodeX(NumNodes)
        ReDim NodeY(NumNodes)
        ReDim AllX(NumAllNodes)
        ReDim AllY(NumAllNodes)
        ReDim FixX(NumAllNodes)
        ReDim FixY(NumAllNodes)
        ReDim FixR(NumAllNodes)
        ReDim SpringX(NumAllNodes)
        ReDim SpringY(NumAllNodes)
        ReDim SpringR(NumAllNodes)
        ReDim NodeWeight(NumAllNodes)
        ReDim ElCos(NumElem)
        ReDim ElSin(NumElem)
        ReDim ElLen(NumElem)
        ReDim Modulus(NumElem)
        ReDim Inertia(NumElem)
        ReDim Area(NumElem)
        ReDim Density(NumElem)
        ReDim ElNodeI(NumElem)
        ReDim ElNodeJ(NumElem)
        ReDim NodeTypeI(NumElem)
        ReDim NodeTypeJ(NumElem)
        ReDim SegNodeI(10 * NumElem)
        ReDim SegNodeJ(10 * NumElem)
        ReDim KAll(3 * NumAllNodes, 3 * NumAllNodes)

        For ii = 1 To NumNodes
            NodeX(ii) = lrng.Cells(36 + ii, 3).Value
            NodeY(ii) = lrng.Cells(36 + ii, 4).Value
            AllX(ii) = NodeX(ii)
            AllY(ii) = NodeY(ii)
        Next

        NodeCtr = NumNodes
        SegCtr = 0
        For ii = 1 To NumElem
            RowCtr = 5 + ii
            If Not ReadElementEnds(lrng, ii, NumNodes, NodeX, NodeY, ElNodeI, ElNodeJ, ElLen, ElCos, ElSin) Then GoTo 100
            ElDx = NodeX(ElNodeJ(ii)) - NodeX(ElNodeI(ii))
            ElDy = NodeY(ElNodeJ(ii)) - NodeY(ElNodeI(ii))

            ' Modulus, inertia and area: blank on the first row is an error, blank on a later row
            ' repeats the previous row. A blank density is 0.
            If Not ReadElementSection(lrng, ii, NodeTypeI, NodeTypeJ, Modulus, Inertia, Area) Then GoTo 100
            Density(ii) = lrng.Cells(RowCtr, 10).Value
            If Density(ii) < 0 Then
                MsgBox("Density must be >= 0")
                GoTo 100
            End If

            ' Segment nodes as in the time history solve: the element's end nodes keep their sheet
            ' numbers and the nine interior nodes take the next new numbers. Only the first and
            ' last segment carry an end release (types 3 and 2); the others are type 1.
            For jj = 1 To 10
                SegCtr = SegCtr + 1
                Call NumberSegment(jj, ElNodeI(ii), ElNodeJ(ii), NodeTypeI(ii), NodeTypeJ(ii), NodeCtr, SegNodeI(SegCtr), SegNodeJ(SegCtr), SegType)
                If jj < 10 Then
                    AllX(NodeCtr) = NodeX(ElNodeI(ii)) + jj * ElDx / 10
                    AllY(NodeCtr) = NodeY(ElNodeI(ii)) + jj * ElDy / 10
                    FixX(NodeCtr) = -0.123456789
                    FixY(NodeCtr) = -0.123456789
                    FixR(NodeCtr) = -0.123456789
                End If
                Call AddSegmentStiffness(KAll, Modulus(ii) * Inertia(ii), Modulus(ii) * Area(ii), ElLen(ii) / 10, ElCos(ii), ElSin(ii), SegType, SegNodeI(SegCtr), SegNodeJ(SegCtr))
            Next jj
        Next ii

        '*****************************************
        '   node restraints, springs and weights
        '*****************************************
        ' Any non-blank restraint cell restrains that direction; its value is not read.
        For ii = 1 To NumNodes
            RowCtr = 36 + ii
            If IsNothing(lrng.Cells(RowCtr, 5).Value) Then FixX(ii) = -0.123456789 Else FixX(ii) = 0
            If IsNothing(lrng.Cells(RowCtr, 6).Value) Then FixY(ii) = -0.123456789 Else FixY(ii) = 0
            If IsNothing(lrng.Cells(RowCtr, 7).Value) Then FixR(ii) = -0.123456789 Else FixR(ii) = 0
            If Not ReadNodeSprings(lrng, ii, SpringX, SpringY, SpringR, NodeWeight, KAll) Then GoTo 100
        Next

        ProgressForm = ShowProgress(1)
        ExcelApp.ScreenUpdating = False

        ' Half of each segment's weight (density x area x length) and the node weights, over
        ' gravity, as mass on the translations.
        ReDim MassAll(3 * NumAllNodes)
        ReDim RestrAll(3 * NumAllNodes)
        For ii = 1 To NumAllNodes
            MassAll(3 * ii - 2) = NodeWeight(ii) / Grav
            MassAll(3 * ii - 1) = NodeWeight(ii) / Grav
            RestrAll(3 * ii - 2) = FixX(ii)
            RestrAll(3 * ii - 1) = FixY(ii)
            RestrAll(3 * ii) = FixR(ii)
        Next
        For sg = 1 To 10 * NumElem
            ii = (sg - 1) \ 10 + 1
            MassInc = Density(ii) * Area(ii) * ElLen(ii) / 10 / (2 * Grav)
            For kk = 0 To 1
                MassAll(3 * SegNodeI(sg) - kk - 1) = MassAll(3 * SegNodeI(sg) - kk - 1) + MassInc
                MassAll(3 * SegNodeJ(sg) - kk - 1) = MassAll(3 * SegNodeJ(sg) - kk - 1) + MassInc
            Next
        Next

        If ProgressCancelled(ProgressForm, 25) Then GoTo 100

        '*****************************************
        '   condensation of the free DOFs without mass
        '*****************************************
        ' Unlike the time history solve, the free degrees of freedom with mass are picked by their
        ' mass rather than taken as the first free translations, so elements without density
        ' (whose interior translations carry no mass) condense correctly.
        ReDim MassIdx(3 * NumAllNodes)
        ReDim SlaveIdx(3 * NumAllNodes)
        MassDof = 0
        SlaveDim = 0
        For ii = 1 To 3 * NumAllNodes
            If RestrAll(ii) = -0.123456789 Then
                If MassAll(ii) <> 0 Then
                    MassDof = MassDof + 1
                    MassIdx(MassDof) = ii
                Else
                    SlaveDim = SlaveDim + 1
                    SlaveIdx(SlaveDim) = ii
                End If
            End If
        Next

        ' KCondObj = Kmm - Kms Kss^-1 Ksm; MassCond is the diagonal lumped mass.
        Call CondenseStiffness(KAll, MassIdx, MassDof, SlaveIdx, SlaveDim, KmsKssInv, KCondObj)
        ReDim MassCond(MassDof, MassDof)
        For ii = 1 To MassDof
            MassCond(ii, ii) = MassAll(MassIdx(ii))
        Next

        If ProgressCancelled(ProgressForm, 25) Then GoTo 100

        '*****************************************
        '   natural frequencies and mode shapes
        '*****************************************
        ' A frame with fewer massed degrees of freedom than five has only that many modes.
        NumModes = 5
        If MassDof < NumModes Then NumModes = MassDof
        ReDim Freq(NumModes)
        ReDim ModeShapes(MassDof, NumModes)
        Call Eigen(NumModes, MassDof, KCondObj, MassCond, Freq, ModeShapes)

        ' Each mode over all degrees of freedom: restrained 0, massed from Eigen, massless from
        ' us = -Kss^-1 Ksm um, then scaled by its largest translation so that this one is 1.
        ReDim ModeAll(3 * NumAllNodes, NumModes)
        For mq = 1 To NumModes
            lrng.Cells(68, 4 + 2 * mq).Value = Freq(mq)
            For ii = 1 To MassDof
                ModeAll(MassIdx(ii), mq) = ModeShapes(ii, mq)
            Next
            For nn = 1 To SlaveDim
                SumVal = 0
                For ii = 1 To MassDof
                    SumVal = SumVal - KmsKssInv(ii, nn) * ModeShapes(ii, mq)
                Next
                ModeAll(SlaveIdx(nn), mq) = SumVal
            Next
            MaxDisp = 0
            For ii = 1 To 3 * NumAllNodes
                If ii Mod 3 <> 0 And Math.Abs(ModeAll(ii, mq)) > Math.Abs(MaxDisp) Then MaxDisp = ModeAll(ii, mq)
            Next
            For ii = 1 To 3 * NumAllNodes
                ModeAll(ii, mq) = ModeAll(ii, mq) / MaxDisp
            Next
        Next

        If ProgressCancelled(ProgressForm, 25) Then GoTo 100

        '*****************************************
        '   11 rows per element from row 70
        '*****************************************
        RowCtr = 69
        For sg = 1 To 10 * NumElem
            For kk = 0 To 1
                ' The i end of every segment, and the j end after the tenth.
                If kk = 0 Then NodeA = SegNodeI(sg) Else NodeA = SegNodeJ(sg)
                If kk = 0 Or sg Mod 10 = 0 Then
                    RowCtr = RowCtr + 1
                    lrng.Cells(RowCtr, 2).Value = (sg - 1) \ 10 + 1
                    lrng.Cells(RowCtr, 3).Value = AllX(NodeA)
                    lrng.Cells(RowCtr, 4).Value = AllY(NodeA)
                    For nn = 2 To 4
                        lrng.Cells(RowCtr, nn).Interior.ColorIndex = 15
                    Next
                    For mq = 1 To NumModes
                        lrng.Cells(RowCtr, 3 + 2 * mq).Value = ModeAll(3 * NodeA - 2, mq)
                        lrng.Cells(RowCtr, 4 + 2 * mq).Value = ModeAll(3 * NodeA - 1, mq)
                        lrng.Cells(RowCtr, 3 + 2 * mq).Interior.ColorIndex = 43
                        lrng.Cells(RowCtr, 4 + 2 * mq).Interior.ColorIndex = 43
                    Next
                End If
            Next
        Next

        '*****************************************
        '   deflected shape chart per mode
        '*****************************************
        ' Sized like the frame model chart (400 points along the longer extent, at least 150
        ' along the other) and stacked below it, right of column Q.
        MinX = NodeX(1)
        MaxX = NodeX(1)
        MinY = NodeY(1)
        MaxY = NodeY(1)
        For ii = 1 To NumNodes
            If MinX > NodeX(ii) Then MinX = NodeX(ii)
            If MaxX < NodeX(ii) Then MaxX = NodeX(ii)
            If MinY > NodeY(ii) Then MinY = NodeY(ii)
            If MaxY < NodeY(ii) Then MaxY = NodeY(ii)
        Next
        Span = Math.Max(MaxX - MinX, MaxY - MinY)
        If MaxX - MinX < 0.1 * Span Then MaxX = MinX + 0.1 * Span
        If MaxY - MinY < 0.1 * Span Then MaxY = MinY + 0.1 * Span
        If MaxX - MinX >= MaxY - MinY Then
            PlotW = 400
            PlotH = CInt(400 * (MaxY - MinY) / (MaxX - MinX))
            If PlotH < 150 Then PlotH = 150
        Else
            PlotH = 400
            PlotW = CInt(400 * (MaxX - MinX) / (MaxY - MinY))
            If PlotW < 150 Then PlotW = 150
        End If
        ChartLeft = ChartsLeft(lrng)

        ' Chart calls that fail are skipped, as in the other charts.
        On Error Resume Next
        Chart = Ws.ChartObjects()
        For mq = 1 To NumModes
            ChartObject = Chart.Add(ChartLeft, 25 + mq * (PlotH + 15), PlotW, PlotH)
            ChartVal = ChartObject.Chart
            ChartVal.Parent.Name = "2D Frame Mode " & mq & " Deflected Shape Chart"
            ' One series per element: its 11 points moved by the mode shape, whose largest
            ' displacement is drawn as a tenth of the frame's larger extent.
            For jj = 1 To NumElem
                ReDim PlotX(10)
                ReDim PlotY(10)
                For kk = 0 To 10
                    If kk < 10 Then NodeA = SegNodeI(10 * (jj - 1) + kk + 1) Else NodeA = SegNodeJ(10 * jj)
                    PlotX(kk) = AllX(NodeA) + 0.1 * Span * ModeAll(3 * NodeA - 2, mq)
                    PlotY(kk) = AllY(NodeA) + 0.1 * Span * ModeAll(3 * NodeA - 1, mq)
                Next
                Call AddChartLine(ChartVal, jj, PlotX, PlotY, RGB(255, 0, 0))
            Next
            Call FormatFrameChart(ChartVal, "Mode " & mq & ", " & Format(Freq(mq), "0.###") & " Hz")
            ' Both axes span the frame with a margin of a tenth of its larger extent.
            Xaxis1 = ChartVal.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            Xaxis1.MaximumScale = MaxX + 0.1 * Span
            Xaxis1.MinimumScale = MinX - 0.1 * Span
            Yaxis1 = ChartVal.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
            Yaxis1.MaximumScale = MaxY + 0.1 * Span
            Yaxis1.MinimumScale = MinY - 0.1 * Span
        Next
        On Error GoTo Errhandler

        For ii = 1 To 25
            ProgressForm.ProgressBar1.PerformStep()
        Next ii
        ExcelApp.ScreenUpdating = True
        ProgressForm.Close()
        ProgressForm = Nothing
        Msg = "2D Frame Modal Solution Complete"
        Style = MsgBoxStyle.OkOnly
        Title = "Modal 2D Frame"
        Response = MsgBox(Msg, Style, Title)

100:
        ' Common exit for completion, cancel and validation failures.
        If Not ProgressForm Is Nothing Then ProgressForm.Close()
        ExcelApp.ScreenUpdating = True
        Exit Sub

Errhandler:
        Msg = "Input Error"
        Style = MsgBoxStyle.Critical
        Title = "2D Frame"
        Response = MsgBox(Msg, Style, Title)
        If Not ProgressForm Is Nothing Then ProgressForm.Close()
        ExcelApp.ScreenUpdating = True
    End Sub

End Class
