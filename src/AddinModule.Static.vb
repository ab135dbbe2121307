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

        Dim TF3 As String
        Dim Bbb As String
        Dim Style As MsgBoxStyle
        Dim Within As MsgBoxResult

        Dim ii As Integer
        Dim jj As Integer
        Dim kk As Integer
        Dim nn As Integer
        Dim pp As Integer
        Dim xx As Integer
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
        Dim AxI As Double
        Dim AxJ As Double
        Dim TrI As Double
        Dim TrJ As Double
        Dim RotI As Double
        Dim RotJ As Double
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

        Dim ElemK(,) As Double
        Dim KAll(,) As Double
        Dim KRed(,) As Double
        Dim KInv(,) As Double
        Dim ChartData(,) As Double

        Dim UF32 As FrameCharts5
        Dim ChObj As Excel.ChartObject
        Dim Ch As Excel.Chart
        Dim ChAxis As Excel.Axis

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
        '************************************************************
        If lrng.Cells(3, 2).Value <> "Static 2D Frame Module" Then
            TF3 = "Static 2D Frame Module template needs to be loaded."
            Style = MsgBoxStyle.OkOnly
            Bbb = "2D Frame"
            Within = MsgBox(TF3, Style, Bbb)
            GoTo 100
        End If

        ' Row 6 needs B to I filled; the weight density in J is optional here.
        For ii = 0 To 7
            If IsNumeric(lrng.Cells(6, 2 + ii).Value) = False Then
                GoTo 10
            End If
        Next
        For ii = 0 To 2
            If IsNumeric(lrng.Cells(37, 2 + ii).Value) = False Then
                GoTo 10
            End If
        Next
        If lrng.Cells(5, 3).Value <> "node i" Or lrng.Cells(3, 16).Value <> "About" Or lrng.Cells(5, 7).Value <> "E" Or lrng.Cells(5, 8).Value <> "I" Or lrng.Cells(36, 2).Value <> "Node #" Or lrng.Cells(36, 3).Value <> "x" Or lrng.Cells(36, 4).Value <> "y" Then
            GoTo 10
        End If
        GoTo 20
10:
        TF3 = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
        Style = MsgBoxStyle.OkOnly
        Bbb = "2D Frame"
        Within = MsgBox(TF3, Style, Bbb)
        GoTo 100
20:

        '************************************************************
        '*                 CLEAR OLD DATA                           *
        '************************************************************
        For ii = 0 To 29
            For nn = 0 To 14
                If IsNumeric(lrng.Cells(6 + ii, 2 + nn).Value) = False Then
                    lrng.Cells(6 + ii, 2 + nn).ClearContents()
                End If
            Next
        Next
        For ii = 0 To 29
            For nn = 0 To 12
                If IsNumeric(lrng.Cells(37 + ii, 2 + nn).Value) = False Then
                    lrng.Cells(37 + ii, 2 + nn).ClearContents()
                End If
            Next
        Next

        On Error Resume Next
        For ii = 0 To 5
            Ws.ChartObjects(ChartNames(ii)).Delete()
        Next
        Ws.ChartObjects("Animated 2D Frame Deflections").Delete()
        On Error GoTo Errhandler

        ' The previous results run down column B from row 68; they are cleared with the headings.
        OldRows = 0
        Do While Not IsNothing(lrng.Cells(68 + OldRows, 2).Value)
            OldRows = OldRows + 1
        Loop
        With Ws
            .Range(.Cells(67, 2), .Cells(68 + OldRows, 11)).Clear()
        End With

        For ii = 0 To 9
            lrng.Cells(67, 2 + ii).Value = Heads(ii)
            lrng.Cells(67, 2 + ii).Font.Bold = True
            lrng.Cells(67, 2 + ii).HorizontalAlignment = -4108
            lrng.Cells(67, 2 + ii).ShrinkToFit = True
            lrng.Cells(67, 2 + ii).Interior.ColorIndex = 15
            With lrng.Cells(67, 2 + ii).AddComment
                .Visible = False
                .Shape.TextFrame.Characters.Font.Bold = False
                .Shape.TextFrame.Characters.Font.Size = 8
                .Shape.Height = 100
                .Shape.Width = 100
                .Text(Notes(ii))
            End With
        Next

        UF32 = New FrameCharts5
        UF32.Show()
        System.Windows.Forms.Application.DoEvents()
        UF32.CheckBox1.Checked = False
        UF32.ProgressBar1.Minimum = 0
        UF32.ProgressBar1.Maximum = 100
        UF32.ProgressBar1.Step = 10
        ExcelApp.ScreenUpdating = False

        '***************************************
        ReDim ElemK(6, 6)

        RowCtr = 0
        ' Element rows are read until column C is blank, at most 30 rows. Every element is split
        ' into ten segments.
        Do While Not IsNothing(lrng.Cells(6 + RowCtr, 3).Value)
            RowCtr = RowCtr + 1
            If RowCtr = 30 Then
                Exit Do
            End If
        Loop
        NumElem = RowCtr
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

        RowCtr = 0
        Do Until IsNothing(lrng.Cells(37 + RowCtr, 3).Value) Or RowCtr = 30
            RowCtr = RowCtr + 1
        Loop
        NumNodes = RowCtr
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
            ElNodeI(ii) = lrng.Cells(5 + ii, 3).Value
            If ElNodeI(ii) <= 0 Then
                MsgBox("node number i must be > 0")
                GoTo 100
            End If
            If ElNodeI(ii) > NumNodes Then
                MsgBox("node number not defined")
                GoTo 100
            End If
            ElNodeJ(ii) = lrng.Cells(5 + ii, 5).Value
            If ElNodeJ(ii) <= 0 Then
                MsgBox("node number j must be > 0")
                GoTo 100
            End If
            If ElNodeJ(ii) > NumNodes Then
                MsgBox("node number not defined")
                GoTo 100
            End If
            If ElNodeI(ii) = ElNodeJ(ii) Then
                MsgBox("node number i must be different then node number j for an element")
                GoTo 100
            End If

            ElDx(ii) = Math.Abs(NodeX(ElNodeJ(ii)) - NodeX(ElNodeI(ii)))
            ElDy(ii) = Math.Abs(NodeY(ElNodeJ(ii)) - NodeY(ElNodeI(ii)))
            ElLen(ii) = (ElDx(ii) ^ 2 + ElDy(ii) ^ 2) ^ 0.5
            If ElLen(ii) <= 0 Then
                MsgBox("element length must be > 0")
                GoTo 100
            End If
            ElCos(ii) = (NodeX(ElNodeJ(ii)) - NodeX(ElNodeI(ii))) / ElLen(ii)
            ElSin(ii) = (NodeY(ElNodeJ(ii)) - NodeY(ElNodeI(ii))) / ElLen(ii)
        Next

        '********************************************************************************
        '   element properties and loads, ten segments per element
        '********************************************************************************
        SegCtr = 0
        For ii = 1 To NumElem
            RowCtr = ii - 1
            If IsNothing(lrng.Cells(6 + RowCtr, 4).Value) Then
                NodeTypeI(ii) = 0
            Else
                NodeTypeI(ii) = lrng.Cells(6 + RowCtr, 4).Value
            End If
            If NodeTypeI(ii) = 0 Then
                NodeTypeI(ii) = 2
            End If
            If NodeTypeI(ii) <> 1 And NodeTypeI(ii) <> 2 Then
                MsgBox("element i node type must be 1 or 2")
                GoTo 100
            End If

            If IsNothing(lrng.Cells(6 + RowCtr, 6).Value) Then
                NodeTypeJ(ii) = 0
            Else
                NodeTypeJ(ii) = lrng.Cells(6 + RowCtr, 6).Value
            End If
            If NodeTypeJ(ii) = 0 Then
                NodeTypeJ(ii) = 2
            End If
            If NodeTypeJ(ii) <> 1 And NodeTypeJ(ii) <> 2 Then
                MsgBox("element j node type must be 1 or 2")
                GoTo 100
            End If

            ' Modulus, inertia, area and fibre distances: a blank on the first row is an error, a
            ' blank on a later row repeats the previous row's value.
            Modulus(ii) = If(IsNothing(lrng.Cells(6 + RowCtr, 7).Value), 0, lrng.Cells(6 + RowCtr, 7).Value)
            If Modulus(ii) = 0 And RowCtr = 0 Then
                MsgBox("Modulus input required")
                GoTo 100
            End If
            If Modulus(ii) = 0 And RowCtr > 0 Then
                Modulus(ii) = Modulus(ii - 1)
            End If
            If Modulus(ii) <= 0 Then
                MsgBox("Modulus must be > 0")
                GoTo 100
            End If

            Inertia(ii) = If(IsNothing(lrng.Cells(6 + RowCtr, 8).Value), 0, lrng.Cells(6 + RowCtr, 8).Value)
            If Inertia(ii) = 0 And RowCtr = 0 Then
                MsgBox("Moment of inertia input required")
                GoTo 100
            End If
            If Inertia(ii) = 0 And RowCtr > 0 Then
                Inertia(ii) = Inertia(ii - 1)
            End If
            If Inertia(ii) <= 0 Then
                MsgBox("Inertia must be > 0")
                GoTo 100
            End If

            Area(ii) = If(IsNothing(lrng.Cells(6 + RowCtr, 9).Value), 0, lrng.Cells(6 + RowCtr, 9).Value)
            If Area(ii) = 0 And RowCtr = 0 Then
                MsgBox("Area input required")
                GoTo 100
            End If
            If Area(ii) = 0 And RowCtr > 0 Then
                Area(ii) = Area(ii - 1)
            End If
            If Area(ii) <= 0 Then
                MsgBox("Area must be > 0")
                GoTo 100
            End If

            TopFiber(ii) = If(IsNothing(lrng.Cells(6 + RowCtr, 11).Value), 0, lrng.Cells(6 + RowCtr, 11).Value)
            If TopFiber(ii) = 0 And RowCtr = 0 Then
                MsgBox("top fiber distance input required")
                GoTo 100
            End If
            If TopFiber(ii) = 0 And RowCtr > 0 Then
                TopFiber(ii) = TopFiber(ii - 1)
            End If
            If TopFiber(ii) <= 0 Then
                MsgBox("Fiber distance must be > 0")
                GoTo 100
            End If
            SecModTop(ii) = Inertia(ii) / TopFiber(ii)

            BotFiber(ii) = If(IsNothing(lrng.Cells(6 + RowCtr, 12).Value), 0, lrng.Cells(6 + RowCtr, 12).Value)
            If BotFiber(ii) = 0 And RowCtr = 0 Then
                MsgBox("bottom fiber distance input required")
                GoTo 100
            End If
            If BotFiber(ii) = 0 And RowCtr > 0 Then
                BotFiber(ii) = BotFiber(ii - 1)
            End If
            If BotFiber(ii) <= 0 Then
                MsgBox("Fiber distance must be > 0")
                GoTo 100
            End If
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

            For jj = 1 To 10
                SegCtr = SegCtr + 1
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
                SegType(SegCtr) = 1

                ' Element end nodes keep their sheet numbers; the nine interior nodes are numbered
                ' on from NumNodes. A release at i makes the first segment type 3, a release at j
                ' makes the last segment type 2.
                If jj = 1 Then
                    SegNodeI(SegCtr) = ElNodeI(ii)
                    AllX(SegNodeI(SegCtr)) = NodeX(ElNodeI(ii))
                    AllY(SegNodeI(SegCtr)) = NodeY(ElNodeI(ii))
                    ' End nodes take half a tenth of the element, with the intensity at 0.025.
                    LoadX(SegNodeI(SegCtr)) = LoadX(SegNodeI(SegCtr)) + (DistXi(ii) - GradX * 0.025 * ElDy(ii)) * 0.05 * ElDy(ii)
                    LoadY(SegNodeI(SegCtr)) = LoadY(SegNodeI(SegCtr)) + (DistYi(ii) - GradY * 0.025 * ElDx(ii)) * 0.05 * ElDx(ii)
                    If NodeTypeI(ii) = 1 Then
                        SegType(SegCtr) = 3
                    End If
                Else
                    SegNodeI(SegCtr) = NodeCtr
                    ' Interior nodes take a full tenth, with the intensity at their own position
                    ' (jj - 1)/10 along the element.
                    LoadX(SegNodeI(SegCtr)) = LoadX(SegNodeI(SegCtr)) + (DistXi(ii) - GradX * ((jj - 1) / 10) * ElDy(ii)) * 0.1 * ElDy(ii)
                    LoadY(SegNodeI(SegCtr)) = LoadY(SegNodeI(SegCtr)) + (DistYi(ii) - GradY * ((jj - 1) / 10) * ElDx(ii)) * 0.1 * ElDx(ii)
                End If
                FixX(SegNodeI(SegCtr)) = -0.123456789
                FixY(SegNodeI(SegCtr)) = -0.123456789
                FixR(SegNodeI(SegCtr)) = -0.123456789

                If jj < 10 Then
                    NodeCtr = NodeCtr + 1
                    SegNodeJ(SegCtr) = NodeCtr
                    AllX(SegNodeJ(SegCtr)) = AllX(SegNodeI(SegCtr)) + SegDx(SegCtr)
                    AllY(SegNodeJ(SegCtr)) = AllY(SegNodeI(SegCtr)) + SegDy(SegCtr)
                Else
                    SegNodeJ(SegCtr) = ElNodeJ(ii)
                    AllX(SegNodeJ(SegCtr)) = NodeX(ElNodeJ(ii))
                    AllY(SegNodeJ(SegCtr)) = NodeY(ElNodeJ(ii))
                    FixX(SegNodeJ(SegCtr)) = -0.123456789
                    FixY(SegNodeJ(SegCtr)) = -0.123456789
                    FixR(SegNodeJ(SegCtr)) = -0.123456789
                    LoadX(SegNodeJ(SegCtr)) = LoadX(SegNodeJ(SegCtr)) + (DistXj(ii) + GradX * 0.025 * ElDy(ii)) * 0.05 * ElDy(ii)
                    LoadY(SegNodeJ(SegCtr)) = LoadY(SegNodeJ(SegCtr)) + (DistYj(ii) + GradY * 0.025 * ElDx(ii)) * 0.05 * ElDx(ii)
                    If NodeTypeJ(ii) = 1 Then
                        SegType(SegCtr) = 2
                    End If
                End If

                ' Scatters the 6x6 segment matrix into the 3-DOF blocks of both end nodes, in
                ' node-major order (x, y, rotation of node n at 3n-2, 3n-1, 3n).
                Call FrameStiffness(SegEI(SegCtr), SegEA(SegCtr), SegLen(SegCtr), SegCos(SegCtr), SegSin(SegCtr), SegType(SegCtr), ElemK)
                NodeA = SegNodeI(SegCtr)
                NodeB = SegNodeJ(SegCtr)
                For pp = 1 To 6
                    kk = If(pp <= 3, 3 * NodeA - 3 + pp, 3 * NodeB - 6 + pp)
                    For nn = 1 To 6
                        xx = If(nn <= 3, 3 * NodeA - 3 + nn, 3 * NodeB - 6 + nn)
                        KAll(kk, xx) = KAll(kk, xx) + ElemK(pp, nn)
                    Next
                Next
            Next jj
        Next ii

        UF32.ProgressBar1.PerformStep()
        System.Windows.Forms.Application.DoEvents()
        If UF32.CheckBox1.Checked = True Then
            GoTo 100
        End If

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

            SpringX(ii) = If(IsNothing(lrng.Cells(37 + RowCtr, 11).Value), 0, lrng.Cells(37 + RowCtr, 11).Value)
            SpringY(ii) = If(IsNothing(lrng.Cells(37 + RowCtr, 12).Value), 0, lrng.Cells(37 + RowCtr, 12).Value)
            SpringR(ii) = If(IsNothing(lrng.Cells(37 + RowCtr, 13).Value), 0, lrng.Cells(37 + RowCtr, 13).Value)
            If SpringX(ii) < 0 Or SpringY(ii) < 0 Or SpringR(ii) < 0 Then
                MsgBox("Spring value must be >= 0")
                GoTo 100
            End If

            ' A concentrated weight is a downward load.
            NodeWeight(ii) = If(IsNothing(lrng.Cells(37 + RowCtr, 14).Value), 0, lrng.Cells(37 + RowCtr, 14).Value)
            If NodeWeight(ii) < 0 Then
                MsgBox("Concentrated weight value must be >= 0")
                GoTo 100
            End If
            LoadY(ii) = LoadY(ii) - NodeWeight(ii)
        Next

        ReDim DofVal(3 * NumAllNodes)
        ReDim LoadAll(3 * NumAllNodes)
        For ii = 1 To NumAllNodes
            ' Springs add to the diagonal stiffness of their own translation or rotation.
            KAll(3 * ii - 2, 3 * ii - 2) = KAll(3 * ii - 2, 3 * ii - 2) + SpringX(ii)
            KAll(3 * ii - 1, 3 * ii - 1) = KAll(3 * ii - 1, 3 * ii - 1) + SpringY(ii)
            KAll(3 * ii, 3 * ii) = KAll(3 * ii, 3 * ii) + SpringR(ii)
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
        NumFree = 0
        For ii = 1 To 3 * NumAllNodes
            If DofVal(ii) = -0.123456789 Then
                NumFree = NumFree + 1
            End If
        Next

        ReDim FreeDof(NumFree)
        ReDim KRed(NumFree, NumFree)
        jj = 0
        For ii = 1 To 3 * NumAllNodes
            If DofVal(ii) = -0.123456789 Then
                jj = jj + 1
                FreeDof(jj) = ii
            End If
        Next
        For ii = 1 To NumFree
            For nn = 1 To NumFree
                KRed(ii, nn) = KAll(FreeDof(ii), FreeDof(nn))
            Next
        Next

        Call InverseMatrix(NumFree, KRed, KInv)

        For ii = 1 To 5
            UF32.ProgressBar1.PerformStep()
        Next
        System.Windows.Forms.Application.DoEvents()
        If UF32.CheckBox1.Checked = True Then
            GoTo 100
        End If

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

                ' Global to local: Ax along the segment, Tr across it.
                AxI = SegCos(SegCtr) * DofVal(3 * NodeA - 2) + SegSin(SegCtr) * DofVal(3 * NodeA - 1)
                AxJ = SegCos(SegCtr) * DofVal(3 * NodeB - 2) + SegSin(SegCtr) * DofVal(3 * NodeB - 1)
                TrI = -SegSin(SegCtr) * DofVal(3 * NodeA - 2) + SegCos(SegCtr) * DofVal(3 * NodeA - 1)
                TrJ = -SegSin(SegCtr) * DofVal(3 * NodeB - 2) + SegCos(SegCtr) * DofVal(3 * NodeB - 1)
                RotI = DofVal(3 * NodeA)
                RotJ = DofVal(3 * NodeB)

                ' Curvature CurvA + CurvB x of each segment type, as in the time-history solve.
                If SegType(SegCtr) = 1 Then
                    CurvB = 12 / SegL ^ 3 * (TrI - TrJ + 0.5 * RotI * SegL + 0.5 * RotJ * SegL)
                    CurvA = (RotJ - RotI) / SegL - 0.5 * CurvB * SegL
                End If
                If SegType(SegCtr) = 2 Then
                    CurvB = 3 * (TrI - TrJ + RotI * SegL) / SegL ^ 3
                    CurvA = -CurvB * SegL
                End If
                If SegType(SegCtr) = 3 Then
                    CurvB = 3 * (TrI - TrJ + RotJ * SegL) / SegL ^ 3
                    CurvA = 0
                End If

                ' Elongation gives a negative axial value.
                AxialF = -1 * (AxJ - AxI) * SegEA(SegCtr) / SegL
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

                    lrng.Cells(67 + RowCtr, 2).Value = jj
                    lrng.Cells(67 + RowCtr, 3).Value = AllX(NodeC)
                    lrng.Cells(67 + RowCtr, 4).Value = AllY(NodeC)
                    For nn = 1 To 7
                        lrng.Cells(67 + RowCtr, 4 + nn).Value = ChartData(nn, RowCtr)
                    Next

                    lrng.Cells(67 + RowCtr, 2).Interior.ColorIndex = 15
                    lrng.Cells(67 + RowCtr, 3).Interior.ColorIndex = 15
                    lrng.Cells(67 + RowCtr, 4).Interior.ColorIndex = 15
                    lrng.Cells(67 + RowCtr, 5).Interior.ColorIndex = 43
                    lrng.Cells(67 + RowCtr, 6).Interior.ColorIndex = 43
                    lrng.Cells(67 + RowCtr, 7).Interior.ColorIndex = 4
                    lrng.Cells(67 + RowCtr, 8).Interior.ColorIndex = 44
                    lrng.Cells(67 + RowCtr, 9).Interior.ColorIndex = 26
                    lrng.Cells(67 + RowCtr, 10).Interior.ColorIndex = 8
                    lrng.Cells(67 + RowCtr, 11).Interior.ColorIndex = 42
                Next
            Next kk
            FrameDist = FrameDist + ElLen(jj)
        Next jj

        For ii = 1 To 3
            UF32.ProgressBar1.PerformStep()
        Next
        System.Windows.Forms.Application.DoEvents()
        If UF32.CheckBox1.Checked = True Then
            GoTo 100
        End If

        '*****************************************
        '   charts against the distance along the frame
        '*****************************************
        ' Six charts of 400 x 200 in two rows of three, from the right of column Q below the frame
        ' model chart; one series per element (two for the stress chart, (+) and (-) sides).
        On Error Resume Next
        ChartLeft = 0
        For ii = 1 To 17
            ChartLeft = ChartLeft + lrng.Cells(1, ii).Width
        Next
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
                    Ch.SeriesCollection.NewSeries()
                    Ch.SeriesCollection(nn).XValues = SerX
                    Ch.SeriesCollection(nn).Values = SerY
                    Ch.ChartType = 75
                    Ch.SeriesCollection(nn).Format.Line.Weight = 1.5F
                    Ch.SeriesCollection(nn).Border.Color = If(sg = 7, RGB(255, 0, 0), RGB(0, 0, 0))
                Next
            Next

            For Each AxisType As Excel.XlAxisType In {Excel.XlAxisType.xlCategory, Excel.XlAxisType.xlValue}
                ChAxis = Ch.Axes(AxisType, Excel.XlAxisGroup.xlPrimary)
                ChAxis.HasMajorGridlines = False
                ChAxis.HasMinorGridlines = False
                ChAxis.MajorTickMark = CType(-1, Excel.XlTickMark)
                ChAxis.MinorTickMark = CType(0, Excel.XlTickMark)
                ChAxis.Border.LineStyle = True
            Next
            Ch.HasLegend = False
            Ch.Shapes.AddTextbox(Office.MsoTextOrientation.msoTextOrientationHorizontal, 50, 1, 200, 50).TextFrame.Characters.Text = ChartTitles(ii)
            Ch.PlotArea.Top = 30
        Next
        On Error GoTo Errhandler

        UF32.ProgressBar1.PerformStep()
        ExcelApp.ScreenUpdating = True

        UF32.Close()
        UF32 = Nothing
        TF3 = "2D Frame Static Solution Complete"
        Style = MsgBoxStyle.OkOnly
        Bbb = "Static 2D Frame"
        Within = MsgBox(TF3, Style, Bbb)

100:
        ' Common exit for completion, cancel and validation failures.
        If Not UF32 Is Nothing Then UF32.Close()
        ExcelApp.ScreenUpdating = True
        Exit Sub

Errhandler:
        TF3 = "Input Error"
        Style = MsgBoxStyle.Critical
        Bbb = "2D Frame"
        Within = MsgBox(TF3, Style, Bbb)
        If Not UF32 Is Nothing Then UF32.Close()
        ExcelApp.ScreenUpdating = True
    End Sub

End Class
