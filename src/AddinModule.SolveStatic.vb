Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Reads the Static 2D Frame sheet, splits every element into ten segments, lumps the loads
    ''' on the segment nodes and solves the free degrees of freedom, honouring the prescribed
    ''' displacements. Segment results go to row 67 on (11 rows per element) and to the six static
    ''' charts. Reading, splitting, assembling and recovery follow SolveTimeHistoryExcitationFrame;
    ''' every validation failure shows a message and jumps to label 100.
    ''' </summary>
    Private Sub SolveStatic2DFrame()
        On Error GoTo Errhandler

        Dim Msg As String
        Dim Title As String
        Dim Style As MsgBoxStyle
        Dim Response As MsgBoxResult

        Dim ii As Integer
        Dim jj As Integer
        Dim kk As Integer
        Dim nn As Integer
        Dim pp As Integer
        Dim sg As Integer
        Dim RowCtr As Integer
        Dim NumSeg As Integer
        Dim NumElem As Integer
        Dim NumNodes As Integer
        Dim NodeCtr As Integer
        Dim NumAllNodes As Integer
        Dim SegCtr As Integer
        Dim NodeA As Integer
        Dim NodeB As Integer
        Dim NodeC As Integer
        Dim NumFree As Integer
        Dim OldRows As Integer

        Dim CurvA As Double
        Dim CurvB As Double
        Dim GradX As Double
        Dim GradY As Double
        Dim AxialF As Double
        Dim PosL As Double
        Dim SegL As Double
        Dim MomentOut As Double
        Dim ShearOut As Double
        Dim StressPlus As Double
        Dim StressMinus As Double
        Dim FrameDist As Double
        Dim ChartLeft As Double

        Dim ElCos() As Double
        Dim ElSin() As Double
        Dim ElDx() As Double
        Dim ElDy() As Double
        Dim ElLen() As Double
        Dim Modulus() As Double
        Dim Inertia() As Double
        Dim Area() As Double
        Dim Density() As Double
        Dim TopFiber() As Double
        Dim BotFiber() As Double
        Dim SecModTop() As Double
        Dim SecModBot() As Double
        Dim EI() As Double
        Dim EA() As Double
        Dim DistXi() As Double
        Dim DistXj() As Double
        Dim DistYi() As Double
        Dim DistYj() As Double
        Dim SegLen() As Double
        Dim SegDx() As Double
        Dim SegDy() As Double
        Dim SegCos() As Double
        Dim SegSin() As Double
        Dim SegArea() As Double
        Dim SegEI() As Double
        Dim SegEA() As Double
        Dim SegSecModTop() As Double
        Dim SegSecModBot() As Double
        Dim NodeX() As Double
        Dim NodeY() As Double
        Dim AllX() As Double
        Dim AllY() As Double
        Dim FixX() As Double
        Dim FixY() As Double
        Dim FixR() As Double
        Dim LoadX() As Double
        Dim LoadY() As Double
        Dim LoadM() As Double
        Dim SpringX() As Double
        Dim SpringY() As Double
        Dim SpringR() As Double
        Dim NodeWeight() As Double
        Dim DofVal() As Double
        Dim LoadAll() As Double
        Dim SerX() As Double
        Dim SerY() As Double

        Dim ElNodeI() As Integer
        Dim ElNodeJ() As Integer
        Dim NodeTypeI() As Integer
        Dim NodeTypeJ() As Integer
        Dim SegNodeI() As Integer
        Dim SegNodeJ() As Integer
        Dim SegType() As Integer
        Dim FreeDof() As Integer

        Dim KAll(,) As Double
        Dim KRed(,) As Double
        Dim KInv(,) As Double
        Dim ChartData(,) As Double

        Dim ProgressForm As FrameCharts5
        Dim ChObj As Excel.ChartObject
        Dim Ch As Excel.Chart

        ' Headings and notes of the result columns B to K, the time-history solve's columns F to O.
        Dim Heads() As String = {"Segment #", "x", "y", "del x", "del y", "Moment", "Shear", "Axial", "Stress(+)", "Stress(-)"}
        Dim Notes() As String = {"Segment Number.  Each segment is divided into 10 subsegments.", "x coordinate.", "y coordinate.", "Deflection in the global x-direction.", "Deflection in the global y-direction.", "Moment force at this location.", "Shear force at this location.", "Axial force at this location.", "Stress (+) side of the segment.", "Stress (-) side of the segment."}
        ' The six charts, their title text and the ChartData rows they plot (first to last).
        Dim ChartNames() As String = {"Static 2D Frame Deflected Shape Chart - X Values", "Static 2D Frame Deflected Shape Chart - Y Values", "Static 2D Frame Moment Chart", "Static 2D Frame Shear Chart", "Static 2D Frame Stress Chart", "Static 2D Frame Axial Force Chart"}
        Dim ChartTitles() As String = {"X-Deflection", "Y-Deflection", "Moment", "Shear", "Stress: (+) Side Black, (-) Side Red", "Axial Force"}
        Dim ChartFirst() As Integer = {1, 2, 3, 4, 6, 5}
        Dim ChartLast() As Integer = {1, 2, 3, 4, 7, 5}

        Dim Ws As Excel.Worksheet = CType(ExcelApp.ActiveSheet, Excel.Worksheet)
        Dim lrng As Excel.Range

        lrng = CType(Ws, Excel._Worksheet).Range("A1")
        ' Row 6 needs B to I filled; the weight density in J is optional here.
        If Not SolveTemplateReady(lrng, "Static 2D Frame Module", 8) Then GoTo 100

        '************************************************************
        '*                 CLEAR OLD DATA                           *
        '************************************************************
        Call ClearNonNumericInput(lrng, 13)

        On Error Resume Next
        For ii = 0 To 5
            Ws.ChartObjects(ChartNames(ii)).Delete()
        Next
        Ws.ChartObjects("Animated 2D Frame Deflections").Delete()
        On Error GoTo Errhandler

        ' The previous results run down column B from row 68; they are cleared with the headings.
        OldRows = CountFilled(lrng, 68, 2, False)
        With Ws
            .Range(.Cells(67, 2), .Cells(68 + OldRows, 11)).Clear()
        End With

        For ii = 0 To 9
            Call WriteHeading(lrng.Cells(67, 2 + ii), Heads(ii), Notes(ii))
            lrng.Cells(67, 2 + ii).Interior.ColorIndex = 15
        Next

        ProgressForm = ShowProgress(10)
        ExcelApp.ScreenUpdating = False

        '***************************************
        ' Element rows are read until column C is blank, at most 30 rows. Every element is split
        ' into ten segments.
        NumElem = CountInputRows(lrng, 6)
        NumSeg = 10 * NumElem

        ReDim ElCos(NumElem)
        ReDim ElSin(NumElem)
        ReDim EI(NumElem)
        ReDim EA(NumElem)
        ReDim ElNodeI(NumElem)
        ReDim ElNodeJ(NumElem)
        ReDim ElDx(NumElem)
        ReDim ElDy(NumElem)
        ReDim ElLen(NumElem)
        ReDim Modulus(NumElem)
        ReDim Inertia(NumElem)
        ReDim Area(NumElem)
        ReDim Density(NumElem)
        ReDim TopFiber(NumElem)
        ReDim BotFiber(NumElem)
        ReDim SecModTop(NumElem)
        ReDim SecModBot(NumElem)
        ReDim DistXi(NumElem)
        ReDim DistXj(NumElem)
        ReDim DistYi(NumElem)
        ReDim DistYj(NumElem)
        ReDim NodeTypeI(NumElem)
        ReDim NodeTypeJ(NumElem)
        ReDim SegCos(NumSeg)
        ReDim SegSin(NumSeg)
        ReDim SegArea(NumSeg)
        ReDim SegEI(NumSeg)
        ReDim SegEA(NumSeg)
        ReDim SegType(NumSeg)
        ReDim SegNodeI(NumSeg)
        ReDim SegNodeJ(NumSeg)
        ReDim SegLen(NumSeg)
        ReDim SegDx(NumSeg)
        ReDim SegDy(NumSeg)
        ReDim SegSecModTop(NumSeg)
        ReDim SegSecModBot(NumSeg)

        NumNodes = CountInputRows(lrng, 37)
        NodeCtr = NumNodes
        ' Each element adds 9 interior nodes.
        NumAllNodes = NumNodes + (NumSeg - NumElem)

        ReDim NodeX(NumNodes)
        ReDim NodeY(NumNodes)
        ReDim AllX(NumAllNodes)
        ReDim AllY(NumAllNodes)
        ReDim FixX(NumAllNodes)
        ReDim FixY(NumAllNodes)
        ReDim FixR(NumAllNodes)
        ReDim LoadX(NumAllNodes)
        ReDim LoadY(NumAllNodes)
        ReDim LoadM(NumAllNodes)
        ReDim SpringX(NumAllNodes)
        ReDim SpringY(NumAllNodes)
        ReDim SpringR(NumAllNodes)
        ReDim NodeWeight(NumAllNodes)
        ReDim KAll(3 * NumAllNodes, 3 * NumAllNodes)

        For ii = 1 To NumNodes
            NodeX(ii) = lrng.Cells(36 + ii, 3).Value
            NodeY(ii) = lrng.Cells(36 + ii, 4).Value
        Next

        For ii = 1 To NumElem
            If Not ReadElementEnds(lrng, ii, NumNodes, NodeX, NodeY, ElNodeI, ElNodeJ, ElLen, ElCos, ElSin) Then GoTo 100
            ' The projections on x and y carry the distributed loads below.
            ElDx(ii) = Math.Abs(NodeX(ElNodeJ(ii)) - NodeX(ElNodeI(ii)))
            ElDy(ii) = Math.Abs(NodeY(ElNodeJ(ii)) - NodeY(ElNodeI(ii)))
        Next

        '********************************************************************************
        '   element properties and loads, ten segments per element
        '********************************************************************************
        SegCtr = 0
        For ii = 1 To NumElem
            RowCtr = ii - 1
            If Not ReadElementSection(lrng, ii, NodeTypeI, NodeTypeJ, Modulus, Inertia, Area) Then GoTo 100
            ' The fibre distances, like modulus, inertia and area: a blank on the first row is an
            ' error, a blank on a later row repeats the previous row's value.
            If Not ReadRepeatedValue(lrng, ii, 11, TopFiber, "top fiber distance input required", "Fiber distance must be > 0") Then GoTo 100
            If Not ReadRepeatedValue(lrng, ii, 12, BotFiber, "bottom fiber distance input required", "Fiber distance must be > 0") Then GoTo 100
            SecModTop(ii) = Inertia(ii) / TopFiber(ii)
            SecModBot(ii) = Inertia(ii) / BotFiber(ii)

            ' Weight density (blank = 0) times area is a downward distributed load; columns M to P
            ' add the global x and y distributed loads at the i and j ends.
            Density(ii) = If(IsNothing(lrng.Cells(6 + RowCtr, 10).Value), 0, lrng.Cells(6 + RowCtr, 10).Value)
            DistXi(ii) = If(IsNothing(lrng.Cells(6 + RowCtr, 13).Value), 0, lrng.Cells(6 + RowCtr, 13).Value)
            DistXj(ii) = If(IsNothing(lrng.Cells(6 + RowCtr, 14).Value), 0, lrng.Cells(6 + RowCtr, 14).Value)
            DistYi(ii) = If(IsNothing(lrng.Cells(6 + RowCtr, 15).Value), 0, lrng.Cells(6 + RowCtr, 15).Value) - Density(ii) * Area(ii)
            DistYj(ii) = If(IsNothing(lrng.Cells(6 + RowCtr, 16).Value), 0, lrng.Cells(6 + RowCtr, 16).Value) - Density(ii) * Area(ii)
            EI(ii) = Modulus(ii) * Inertia(ii)
            EA(ii) = Area(ii) * Modulus(ii)

            ' As in the time-history solve, x loads act over the element's y projection and y loads
            ' over its x projection, varying linearly from node i to node j.
            If ElDy(ii) <> 0 Then
                GradX = (DistXi(ii) - DistXj(ii)) / ElDy(ii)
            Else
                GradX = 0
            End If
            If ElDx(ii) <> 0 Then
                GradY = (DistYi(ii) - DistYj(ii)) / ElDx(ii)
            Else
                GradY = 0
            End If

            ' Element end nodes keep their sheet numbers; the nine interior nodes are numbered on
            ' from NumNodes.
            For jj = 1 To 10
                SegCtr = SegCtr + 1
                Call NumberSegment(jj, ElNodeI(ii), ElNodeJ(ii), NodeTypeI(ii), NodeTypeJ(ii), NodeCtr, SegNodeI(SegCtr), SegNodeJ(SegCtr), SegType(SegCtr))
                SegLen(SegCtr) = ElLen(ii) / 10
                SegDx(SegCtr) = (NodeX(ElNodeJ(ii)) - NodeX(ElNodeI(ii))) / 10
                SegDy(SegCtr) = (NodeY(ElNodeJ(ii)) - NodeY(ElNodeI(ii))) / 10
                SegArea(SegCtr) = Area(ii)
                SegEI(SegCtr) = EI(ii)
                SegEA(SegCtr) = EA(ii)
                SegCos(SegCtr) = ElCos(ii)
                SegSin(SegCtr) = ElSin(ii)
                SegSecModTop(SegCtr) = SecModTop(ii)
                SegSecModBot(SegCtr) = SecModBot(ii)

                If jj = 1 Then
                    AllX(SegNodeI(SegCtr)) = NodeX(ElNodeI(ii))
                    AllY(SegNodeI(SegCtr)) = NodeY(ElNodeI(ii))
                    ' End nodes take half a tenth of the element, with the intensity at 0.025.
                    LoadX(SegNodeI(SegCtr)) = LoadX(SegNodeI(SegCtr)) + (DistXi(ii) - GradX * 0.025 * ElDy(ii)) * 0.05 * ElDy(ii)
                    LoadY(SegNodeI(SegCtr)) = LoadY(SegNodeI(SegCtr)) + (DistYi(ii) - GradY * 0.025 * ElDx(ii)) * 0.05 * ElDx(ii)
                Else
                    ' Interior nodes take a full tenth, with the intensity at their own position
                    ' (jj - 1)/10 along the element.
                    LoadX(SegNodeI(SegCtr)) = LoadX(SegNodeI(SegCtr)) + (DistXi(ii) - GradX * ((jj - 1) / 10) * ElDy(ii)) * 0.1 * ElDy(ii)
                    LoadY(SegNodeI(SegCtr)) = LoadY(SegNodeI(SegCtr)) + (DistYi(ii) - GradY * ((jj - 1) / 10) * ElDx(ii)) * 0.1 * ElDx(ii)
                End If
                FixX(SegNodeI(SegCtr)) = -0.123456789
                FixY(SegNodeI(SegCtr)) = -0.123456789
                FixR(SegNodeI(SegCtr)) = -0.123456789

                If jj < 10 Then
                    AllX(SegNodeJ(SegCtr)) = AllX(SegNodeI(SegCtr)) + SegDx(SegCtr)
                    AllY(SegNodeJ(SegCtr)) = AllY(SegNodeI(SegCtr)) + SegDy(SegCtr)
                Else
                    AllX(SegNodeJ(SegCtr)) = NodeX(ElNodeJ(ii))
                    AllY(SegNodeJ(SegCtr)) = NodeY(ElNodeJ(ii))
                    FixX(SegNodeJ(SegCtr)) = -0.123456789
                    FixY(SegNodeJ(SegCtr)) = -0.123456789
                    FixR(SegNodeJ(SegCtr)) = -0.123456789
                    LoadX(SegNodeJ(SegCtr)) = LoadX(SegNodeJ(SegCtr)) + (DistXj(ii) + GradX * 0.025 * ElDy(ii)) * 0.05 * ElDy(ii)
                    LoadY(SegNodeJ(SegCtr)) = LoadY(SegNodeJ(SegCtr)) + (DistYj(ii) + GradY * 0.025 * ElDx(ii)) * 0.05 * ElDx(ii)
                End If

                Call AddSegmentStiffness(KAll, SegEI(SegCtr), SegEA(SegCtr), SegLen(SegCtr), SegCos(SegCtr), SegSin(SegCtr), SegType(SegCtr), SegNodeI(SegCtr), SegNodeJ(SegCtr))
            Next jj
        Next ii

        If ProgressCancelled(ProgressForm, 1) Then GoTo 100

        '********************************************************************************
        '   node displacements, loads, springs and concentrated weights
        '********************************************************************************
        ' Read after the segments so that the sheet replaces their free marks. A cell holding a
        ' value (0 included) prescribes that displacement or slope; a blank leaves it free.
        For ii = 1 To NumNodes
            RowCtr = ii - 1
            FixX(ii) = If(IsNothing(lrng.Cells(37 + RowCtr, 5).Value), -0.123456789, lrng.Cells(37 + RowCtr, 5).Value)
            FixY(ii) = If(IsNothing(lrng.Cells(37 + RowCtr, 6).Value), -0.123456789, lrng.Cells(37 + RowCtr, 6).Value)
            FixR(ii) = If(IsNothing(lrng.Cells(37 + RowCtr, 7).Value), -0.123456789, lrng.Cells(37 + RowCtr, 7).Value)

            If Not IsNothing(lrng.Cells(37 + RowCtr, 8).Value) Then
                LoadX(ii) = LoadX(ii) + lrng.Cells(37 + RowCtr, 8).Value
            End If
            If Not IsNothing(lrng.Cells(37 + RowCtr, 9).Value) Then
                LoadY(ii) = LoadY(ii) + lrng.Cells(37 + RowCtr, 9).Value
            End If
            If Not IsNothing(lrng.Cells(37 + RowCtr, 10).Value) Then
                LoadM(ii) = LoadM(ii) + lrng.Cells(37 + RowCtr, 10).Value
            End If

            If Not ReadNodeSprings(lrng, ii, SpringX, SpringY, SpringR, NodeWeight, KAll) Then GoTo 100
            ' A concentrated weight is a downward load.
            LoadY(ii) = LoadY(ii) - NodeWeight(ii)
        Next

        ReDim DofVal(3 * NumAllNodes)
        ReDim LoadAll(3 * NumAllNodes)
        For ii = 1 To NumAllNodes
            DofVal(3 * ii - 2) = FixX(ii)
            DofVal(3 * ii - 1) = FixY(ii)
            DofVal(3 * ii) = FixR(ii)
            LoadAll(3 * ii - 2) = LoadX(ii)
            LoadAll(3 * ii - 1) = LoadY(ii)
            LoadAll(3 * ii) = LoadM(ii)
        Next

        '********************************************************************************
        '   solution of the free degrees of freedom
        '********************************************************************************
        ' -0.123456789 marks a free degree of freedom, as ModalFrameStress expects.
        FreeDof = FreeDofs(DofVal, 3 * NumAllNodes)
        NumFree = UBound(FreeDof)
        KRed = SubMatrix(KAll, FreeDof, NumFree)
        Call InverseMatrix(NumFree, KRed, KInv)

        If ProgressCancelled(ProgressForm, 5) Then GoTo 100

        ' ModalFrameStress gives the free displacements due to the prescribed ones (its load term
        ' is zero); the response to the loads, KInv times the free loads, is added to them.
        Call ModalFrameStress(NumAllNodes, NumFree, KAll, KInv, DofVal)
        For ii = 1 To NumFree
            For nn = 1 To NumFree
                DofVal(FreeDof(ii)) = DofVal(FreeDof(ii)) + KInv(ii, nn) * LoadAll(FreeDof(nn))
            Next
        Next

        '*****************************************
        '   segment results
        '*****************************************
        ' ChartData rows: 0 distance along the frame, 1 del x, 2 del y, 3 moment, 4 shear,
        ' 5 axial, 6 stress(+), 7 stress(-); one column per output row.
        ReDim ChartData(7, 11 * NumElem)
        RowCtr = 0
        SegCtr = 0
        FrameDist = 0
        For jj = 1 To NumElem
            ' Each segment writes the row at its i end, and the tenth also writes the element's j
            ' end, giving 11 rows per element.
            For kk = 1 To 10
                SegCtr = SegCtr + 1
                SegL = SegLen(SegCtr)
                NodeA = SegNodeI(SegCtr)
                NodeB = SegNodeJ(SegCtr)

                Call SegmentForces(SegType(SegCtr), SegL, SegCos(SegCtr), SegSin(SegCtr), SegEA(SegCtr), _
                                   DofVal(3 * NodeA - 2), DofVal(3 * NodeA - 1), DofVal(3 * NodeA), _
                                   DofVal(3 * NodeB - 2), DofVal(3 * NodeB - 1), DofVal(3 * NodeB), CurvA, CurvB, AxialF)
                ShearOut = CurvB * SegEI(SegCtr)

                ' Row at the segment's i end (PosL 0) and, for the tenth segment, at its j end.
                For pp = 0 To If(kk = 10, 1, 0)
                    RowCtr = RowCtr + 1
                    NodeC = If(pp = 0, NodeA, NodeB)
                    PosL = pp * SegL
                    MomentOut = (CurvA + CurvB * PosL) * SegEI(SegCtr)
                    StressPlus = AxialF / SegArea(SegCtr) + MomentOut / SegSecModTop(SegCtr)
                    StressMinus = AxialF / SegArea(SegCtr) - 1 * MomentOut / SegSecModBot(SegCtr)

                    ChartData(0, RowCtr) = FrameDist + (kk - 1 + pp) * SegL
                    ChartData(1, RowCtr) = DofVal(3 * NodeC - 2)
                    ChartData(2, RowCtr) = DofVal(3 * NodeC - 1)
                    ChartData(3, RowCtr) = MomentOut
                    ChartData(4, RowCtr) = ShearOut
                    ChartData(5, RowCtr) = AxialF
                    ChartData(6, RowCtr) = StressPlus
                    ChartData(7, RowCtr) = StressMinus

                    Call WriteSegmentRow(lrng, 67 + RowCtr, 2, {jj, AllX(NodeC), AllY(NodeC), ChartData(1, RowCtr), ChartData(2, RowCtr), _
                                                                MomentOut, ShearOut, AxialF, StressPlus, StressMinus})
                    For nn = 2 To 4
                        lrng.Cells(67 + RowCtr, nn).Interior.ColorIndex = 15
                    Next
                Next
            Next kk
            FrameDist = FrameDist + ElLen(jj)
        Next jj

        If ProgressCancelled(ProgressForm, 3) Then GoTo 100

        '*****************************************
        '   charts against the distance along the frame
        '*****************************************
        ' Six charts of 400 x 200 in two rows of three, from the right of column Q below the frame
        ' model chart; one series per element (two for the stress chart, (+) and (-) sides).
        On Error Resume Next
        ChartLeft = ChartsLeft(lrng)
        For ii = 0 To 5
            ChObj = Ws.ChartObjects.Add(ChartLeft + 425 * (ii Mod 3), 450 + 225 * (ii \ 3), 400, 200)
            Ch = ChObj.Chart
            Ch.Parent.Name = ChartNames(ii)
            nn = 0
            For sg = ChartFirst(ii) To ChartLast(ii)
                For jj = 1 To NumElem
                    ReDim SerX(10)
                    ReDim SerY(10)
                    For kk = 0 To 10
                        SerX(kk) = ChartData(0, 11 * (jj - 1) + kk + 1)
                        SerY(kk) = ChartData(sg, 11 * (jj - 1) + kk + 1)
                    Next
                    nn = nn + 1
                    Call AddChartLine(Ch, nn, SerX, SerY, If(sg = 7, RGB(255, 0, 0), RGB(0, 0, 0)))
                Next
            Next
            Call FormatFrameChart(Ch, ChartTitles(ii))
        Next
        On Error GoTo Errhandler

        ProgressForm.ProgressBar1.PerformStep()
        ExcelApp.ScreenUpdating = True

        ProgressForm.Close()
        ProgressForm = Nothing
        Msg = "2D Frame Static Solution Complete"
        Style = MsgBoxStyle.OkOnly
        Title = "Static 2D Frame"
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
