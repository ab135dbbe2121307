Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Harmonic counterpart of SolveTimeHistoryExcitationFrame: the same reading, splitting into
    ''' ten segments, condensation, modes, dialogs and output layout. Each sheet node's (Px, Py)
    ''' acts as sin(2·pi·f·t + phase), with f in Hz from column O and the phase in degrees from
    ''' column P. Every loaded node has its own frequency, so the selected modes are integrated
    ''' once per loaded node and the modal responses are added. Every validation failure shows a
    ''' message and jumps to label 100.
    ''' </summary>
    Private Sub SolveHarmonicExcitation2DFrame()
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
        Dim mq As Integer
        Dim sg As Integer
        Dim RowCtr As Integer
        Dim OutStep As Integer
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
        Dim MassDof As Integer
        Dim SlaveDim As Integer
        Dim NumModes As Integer
        Dim NumSel As Integer
        Dim NumSteps As Integer
        Dim OutInc As Integer
        Dim NumLines As Integer
        Dim ProgStage As Integer
        Dim MaxDofIndex As Integer
        Dim MaxNode As Integer
        Dim MinDofIndex As Integer
        Dim MinNode As Integer

        Dim PinNodeNameX As Long
        Dim PinNodeNameXX As Long

        Dim CurvA As Double
        Dim CurvB As Double
        Dim MaxDispTime As Double
        Dim MinDispTime As Double
        Dim MaxStress As Double
        Dim MaxStressX As Double
        Dim MaxStressY As Double
        Dim MaxStressTime As Double
        Dim MinStress As Double
        Dim MinStressX As Double
        Dim MinStressY As Double
        Dim MinStressTime As Double
        Dim DampRatio As Double
        Dim DelT As Double
        Dim AxialF As Double
        Dim Grav As Double
        Dim MaxDisp As Double
        Dim MinDisp As Double
        Dim PosX As Double
        Dim PosY As Double
        Dim DelX As Double
        Dim DelY As Double
        Dim MomentOut As Double
        Dim ShearOut As Double
        Dim SegL As Double
        Dim MassInc As Double
        Dim PosL As Double
        Dim StressMinus As Double
        Dim StressPlus As Double
        Dim TotalTime As Double

        Dim Area() As Double
        Dim Density() As Double
        Dim TopFiber() As Double
        Dim BotFiber() As Double
        Dim Modulus() As Double
        Dim Inertia() As Double
        Dim ElLen() As Double
        Dim ElCos() As Double
        Dim ElSin() As Double
        Dim NodeX() As Double
        Dim NodeY() As Double
        Dim AllX() As Double
        Dim AllY() As Double
        Dim FixX() As Double
        Dim FixY() As Double
        Dim FixR() As Double
        Dim LoadX() As Double
        Dim LoadY() As Double
        Dim LoadFreq() As Double
        Dim LoadPhase() As Double
        Dim SpringX() As Double
        Dim SpringY() As Double
        Dim SpringR() As Double
        Dim NodeWeight() As Double
        Dim SegLen() As Double
        Dim SegDx() As Double
        Dim SegDy() As Double
        Dim SegArea() As Double
        Dim SegDensity() As Double
        Dim SegEI() As Double
        Dim SegEA() As Double
        Dim SegCos() As Double
        Dim SegSin() As Double
        Dim SegSecModTop() As Double
        Dim SegSecModBot() As Double
        Dim RestrAll() As Double
        Dim DofVal() As Double
        Dim RestrCopy() As Double
        Dim LoadOrd() As Double
        Dim ForceHist() As Double
        Dim ModalF() As Double
        Dim ModalM() As Double
        Dim SelFreq() As Double

        Dim ElNodeI() As Integer
        Dim ElNodeJ() As Integer
        Dim NodeTypeI() As Integer
        Dim NodeTypeJ() As Integer
        Dim SegNodeI() As Integer
        Dim SegNodeJ() As Integer
        Dim SegType() As Integer
        Dim OrdIdx() As Integer
        Dim DofNode() As Integer
        Dim ModeFlag() As Integer
        Dim FreeDof() As Integer
        Dim MassIdx() As Integer
        Dim SlaveIdx() As Integer

        Dim KAll(,) As Double
        Dim KOrd(,) As Double
        Dim MassOrd() As Double
        Dim KRed(,) As Double
        Dim KInv(,) As Double
        Dim MassCond(,) As Double
        Dim KmsKssInv(,) As Double
        Dim IdentMat(,) As Double
        Dim DampMat(,) As Double
        Dim OmegaSq(,) As Double
        Dim ModalCoord(,) As Double
        Dim ModalSum(,) As Double
        Dim ModalDisp(,) As Double
        Dim DispHist(,) As Double
        Dim Phi(,) As Double

        Dim Freq() As Object
        Dim KCondObj(,) As Object
        Dim ModeShapes(,) As Object

        Dim ModeForm As pModes
        Dim ProgressForm As FrameCharts5

        Dim Ws As Excel.Worksheet = CType(ExcelApp.ActiveSheet, Excel.Worksheet)
        Dim lrng As Excel.Range

        lrng = Ws.Range("A1")
        ' The same template checks as the time-history solve: row 6 B-J and row 37 B-D numeric,
        ' and the fixed labels in place.
        If Not SolveTemplateReady(lrng, "Harmonic Excitation 2D Frame Module", 9) Then GoTo 100

        '************************************************************
        '*                 CLEAR OLD DATA                           *
        '************************************************************
        ' Non-numeric entries are cleared in the element block (rows 6-35, B-P) and the node
        ' block (rows 37-66, B-P, which here includes the frequency and phase columns O and P).
        Call ClearNonNumericInput(lrng, 15)

        ' As in the time-history solve, Resume Next skips charts that are not present.
        On Error Resume Next
        For Each ChartName As String In New String() {"X-Deflection 2D Frame", "Y-Deflection 2D Frame", "Total Deflection 2D Frame", "Moment 2D Frame", "Shear 2D Frame", _
                                                    "Axial Force 2D Frame", "(+) Side Stress 2D Frame", "(-) Side Stress 2D Frame", "Animated 2D Frame Deflections", _
                                                    "2D Frame X Deflections", "2D Frame Y Deflections", "2D Frame Total Deflections", "2D Frame Moment", "2D Frame Shear", _
                                                    "2D Frame Axial", "2D Frame Top Stress", "2D Frame Bottom Stress"}
            Ws.ChartObjects(ChartName).Delete()
        Next
        On Error GoTo Errhandler
        Title = "2D Frame"

        '********************************
        ' Sizes and clears the previous run's results, as the time-history solve does.
        PinNodeNameX = CountFilled(lrng, 80, 6, True)
        PinNodeNameXX = CountFilled(lrng, 80, 6, False)
        With Ws
            .Range(.Cells(67, 4), .Cells(69 + PinNodeNameXX + 15, 10 + PinNodeNameX)).Clear()
        End With

        Ws.Application.Range("D67:Q80").Cells.Clear()
        For ii = 0 To 10
            For nn = 2 To 17
                lrng.Cells(67 + ii, nn).Interior.ColorIndex = 15
            Next nn
        Next ii

        '*************************************************
        ' Row 68: frequency labels in D, F, H, J, L; row 70: extreme headings; rows 71-74:
        ' extreme labels; row 77: output headings. Same texts and notes as the time-history solve.
        Call WriteFrequencyHeadings(lrng)

        Dim Labels70() As String = {"Value", "x", "y", "Time"}
        For ii = 0 To 3
            Call WriteHeading(lrng.Cells(70, 5 + ii), Labels70(ii))
        Next

        Dim Labels71() As String = {"Max Stress", "Min Stress", "Max Displ.", "Min Displ."}
        For ii = 0 To 3
            Call WriteHeading(lrng.Cells(71 + ii, 4), Labels71(ii))
        Next

        Dim Labels77() As String = {"Time", "Segment #", "x", "y", "del x", "del y", "Moment", "Shear", "Axial", "Stress(+)", "Stress(-)"}
        Dim Notes77() As String = {"Time.", "Segment Number.  Each segment is divided into 10 subsegments.", "x coordinate.", "y coordinate.", _
                                   "Deflection in the global x-direction.", "Deflection in the global y-direction.", "Moment force at this location.", _
                                   "Shear force at this location.", "Axial force at this location.", "Stress (+) side of the segment.", "Stress (-) side of the segment."}
        For ii = 0 To 10
            Call WriteHeading(lrng.Cells(77, 5 + ii), Labels77(ii), Notes77(ii))
        Next

        '*************************************************
        ' pModes: CheckBox1 is the go-ahead, CheckBox3-7 choose modes 1-5.
        ModeForm = New pModes
        ModeForm.ShowDialog()
        If ModeForm.CheckBox1.Checked = False Then
            GoTo 100
        End If

        ' FrameCharts5 shows progress; its CheckBox1 is the cancel flag tested at each checkpoint.
        ProgressForm = ShowProgress(1)
        ExcelApp.ScreenUpdating = False
        If ProgressCancelled(ProgressForm, 1) Then GoTo 100

        '***************************************
        ' Element rows are read until column C is blank, at most 30. Density must be > 0 (checked
        ' below), so every element is split into ten segments and writes 11 output rows.
        NumElem = CountInputRows(lrng, 6)
        NumSeg = 10 * NumElem

        NumNodes = CountInputRows(lrng, 37)
        NodeCtr = NumNodes
        ' Each element adds 9 interior nodes.
        NumAllNodes = NumNodes + (NumSeg - NumElem)

        ReDim ElNodeI(NumElem)
        ReDim ElNodeJ(NumElem)
        ReDim NodeTypeI(NumElem)
        ReDim NodeTypeJ(NumElem)
        ReDim ElLen(NumElem)
        ReDim ElCos(NumElem)
        ReDim ElSin(NumElem)
        ReDim Modulus(NumElem)
        ReDim Inertia(NumElem)
        ReDim Area(NumElem)
        ReDim Density(NumElem)
        ReDim TopFiber(NumElem)
        ReDim BotFiber(NumElem)
        ReDim SegLen(NumSeg)
        ReDim SegDx(NumSeg)
        ReDim SegDy(NumSeg)
        ReDim SegArea(NumSeg)
        ReDim SegDensity(NumSeg)
        ReDim SegEI(NumSeg)
        ReDim SegEA(NumSeg)
        ReDim SegCos(NumSeg)
        ReDim SegSin(NumSeg)
        ReDim SegSecModTop(NumSeg)
        ReDim SegSecModBot(NumSeg)
        ReDim SegNodeI(NumSeg)
        ReDim SegNodeJ(NumSeg)
        ReDim SegType(NumSeg)
        ReDim NodeX(NumNodes)
        ReDim NodeY(NumNodes)
        ReDim AllX(NumAllNodes)
        ReDim AllY(NumAllNodes)
        ReDim FixX(NumAllNodes)
        ReDim FixY(NumAllNodes)
        ReDim FixR(NumAllNodes)
        ReDim LoadX(NumAllNodes)
        ReDim LoadY(NumAllNodes)
        ReDim LoadFreq(NumAllNodes)
        ReDim LoadPhase(NumAllNodes)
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
            RowCtr = 5 + ii
            If Not ReadElementEnds(lrng, ii, NumNodes, NodeX, NodeY, ElNodeI, ElNodeJ, ElLen, ElCos, ElSin) Then GoTo 100
            ' Joint types, modulus, inertia, area and fibre distances: a blank on the first row is
            ' an error, a blank on a later row repeats the previous row's value.
            If Not ReadElementSection(lrng, ii, NodeTypeI, NodeTypeJ, Modulus, Inertia, Area) Then GoTo 100
            If Not ReadRepeatedValue(lrng, ii, 11, TopFiber, "top fiber distance input required", "Fiber distance must be > 0") Then GoTo 100
            If Not ReadRepeatedValue(lrng, ii, 12, BotFiber, "bottom fiber distance input required", "Fiber distance must be > 0") Then GoTo 100

            If IsNothing(lrng.Cells(RowCtr, 10).Value) Then Density(ii) = 0 Else Density(ii) = lrng.Cells(RowCtr, 10).Value
            If Density(ii) <= 0 Then
                MsgBox("Density must be > 0")
                GoTo 100
            End If

            ' Ten segments per element. The end nodes keep their sheet numbers and the nine
            ' interior nodes take new numbers from NodeCtr. Every node a segment touches is first
            ' marked free; the node table read below overrides the marks for sheet nodes. Only
            ' the first and last segments carry an end release (types 3 and 2). The harmonic
            ' loads are nodal only, so no distributed load is spread onto the segment nodes.
            For jj = 1 To 10
                SegCtr = SegCtr + 1
                SegLen(SegCtr) = ElLen(ii) / 10
                SegDx(SegCtr) = (NodeX(ElNodeJ(ii)) - NodeX(ElNodeI(ii))) / 10
                SegDy(SegCtr) = (NodeY(ElNodeJ(ii)) - NodeY(ElNodeI(ii))) / 10
                SegArea(SegCtr) = Area(ii)
                SegDensity(SegCtr) = Density(ii)
                SegEI(SegCtr) = Modulus(ii) * Inertia(ii)
                SegEA(SegCtr) = Modulus(ii) * Area(ii)
                SegCos(SegCtr) = ElCos(ii)
                SegSin(SegCtr) = ElSin(ii)
                SegSecModTop(SegCtr) = Inertia(ii) / TopFiber(ii)
                SegSecModBot(SegCtr) = Inertia(ii) / BotFiber(ii)
                Call NumberSegment(jj, ElNodeI(ii), ElNodeJ(ii), NodeTypeI(ii), NodeTypeJ(ii), NodeCtr, SegNodeI(SegCtr), SegNodeJ(SegCtr), SegType(SegCtr))

                If jj = 1 Then
                    AllX(SegNodeI(SegCtr)) = NodeX(ElNodeI(ii))
                    AllY(SegNodeI(SegCtr)) = NodeY(ElNodeI(ii))
                End If
                AllX(SegNodeJ(SegCtr)) = AllX(SegNodeI(SegCtr)) + SegDx(SegCtr)
                AllY(SegNodeJ(SegCtr)) = AllY(SegNodeI(SegCtr)) + SegDy(SegCtr)
                If jj = 10 Then
                    AllX(SegNodeJ(SegCtr)) = NodeX(ElNodeJ(ii))
                    AllY(SegNodeJ(SegCtr)) = NodeY(ElNodeJ(ii))
                End If
                FixX(SegNodeI(SegCtr)) = -0.123456789
                FixY(SegNodeI(SegCtr)) = -0.123456789
                FixR(SegNodeI(SegCtr)) = -0.123456789
                FixX(SegNodeJ(SegCtr)) = -0.123456789
                FixY(SegNodeJ(SegCtr)) = -0.123456789
                FixR(SegNodeJ(SegCtr)) = -0.123456789

                Call AddSegmentStiffness(KAll, SegEI(SegCtr), SegEA(SegCtr), SegLen(SegCtr), SegCos(SegCtr), SegSin(SegCtr), SegType(SegCtr), SegNodeI(SegCtr), SegNodeJ(SegCtr))
            Next jj
        Next ii

        If ProgressCancelled(ProgressForm, 9) Then GoTo 100

        '********************************************************************************
        '   node restraints, loads with their frequency and phase, springs and weights
        '********************************************************************************
        ' Any non-blank restraint cell restrains that direction; its value is not read.
        For ii = 1 To NumNodes
            RowCtr = 36 + ii
            If IsNothing(lrng.Cells(RowCtr, 5).Value) Then FixX(ii) = -0.123456789 Else FixX(ii) = 0
            If IsNothing(lrng.Cells(RowCtr, 6).Value) Then FixY(ii) = -0.123456789 Else FixY(ii) = 0
            If IsNothing(lrng.Cells(RowCtr, 7).Value) Then FixR(ii) = -0.123456789 Else FixR(ii) = 0
            If Not IsNothing(lrng.Cells(RowCtr, 8).Value) Then LoadX(ii) = lrng.Cells(RowCtr, 8).Value
            If Not IsNothing(lrng.Cells(RowCtr, 9).Value) Then LoadY(ii) = lrng.Cells(RowCtr, 9).Value
            If Not IsNothing(lrng.Cells(RowCtr, 15).Value) Then LoadFreq(ii) = lrng.Cells(RowCtr, 15).Value
            If Not IsNothing(lrng.Cells(RowCtr, 16).Value) Then LoadPhase(ii) = lrng.Cells(RowCtr, 16).Value
            If Not ReadNodeSprings(lrng, ii, SpringX, SpringY, SpringR, NodeWeight, KAll) Then GoTo 100
        Next

        If Not ReadGravity(lrng, Grav) Then GoTo 100

        ' Reordered layout as in the time-history solve: all x, y translations first (node i at
        ' 2i-1 and 2i), then all rotations (node i at 2N+i). OrdIdx maps node-major to reordered.
        ReDim OrdIdx(3 * NumAllNodes)
        For ii = 1 To NumAllNodes
            OrdIdx(3 * ii - 2) = 2 * ii - 1
            OrdIdx(3 * ii - 1) = 2 * ii
            OrdIdx(3 * ii) = 2 * NumAllNodes + ii
        Next
        ReDim KOrd(3 * NumAllNodes, 3 * NumAllNodes)
        For ii = 1 To 3 * NumAllNodes
            For nn = 1 To 3 * NumAllNodes
                KOrd(OrdIdx(ii), OrdIdx(nn)) = KAll(ii, nn)
            Next
        Next

        ' Lumped mass on translations only: half of each segment's weight at each end, plus the
        ' concentrated weights, divided by gravity.
        ReDim MassOrd(3 * NumAllNodes)
        For sg = 1 To NumSeg
            MassInc = SegDensity(sg) * SegArea(sg) * SegLen(sg) / (2 * Grav)
            MassOrd(2 * SegNodeI(sg) - 1) = MassOrd(2 * SegNodeI(sg) - 1) + MassInc
            MassOrd(2 * SegNodeI(sg)) = MassOrd(2 * SegNodeI(sg)) + MassInc
            MassOrd(2 * SegNodeJ(sg) - 1) = MassOrd(2 * SegNodeJ(sg) - 1) + MassInc
            MassOrd(2 * SegNodeJ(sg)) = MassOrd(2 * SegNodeJ(sg)) + MassInc
        Next
        For ii = 1 To NumAllNodes
            MassOrd(2 * ii - 1) = MassOrd(2 * ii - 1) + NodeWeight(ii) / Grav
            MassOrd(2 * ii) = MassOrd(2 * ii) + NodeWeight(ii) / Grav
        Next

        ReDim RestrAll(3 * NumAllNodes)
        ReDim DofVal(3 * NumAllNodes)
        For ii = 1 To NumAllNodes
            RestrAll(3 * ii - 2) = FixX(ii)
            RestrAll(3 * ii - 1) = FixY(ii)
            RestrAll(3 * ii) = FixR(ii)
        Next
        For ii = 1 To 3 * NumAllNodes
            DofVal(OrdIdx(ii)) = RestrAll(ii)
        Next

        ' -0.123456789 marks a free degree of freedom. The free ones are kept in reordered order;
        ' the massed ones (the free translations) come first and are the MassDof master entries,
        ' the rest are condensed out.
        FreeDof = FreeDofs(DofVal, 3 * NumAllNodes)
        NumFree = UBound(FreeDof)
        MassDof = 0
        For ii = 1 To NumFree
            If MassOrd(FreeDof(ii)) <> 0 Then
                MassDof = MassDof + 1
            End If
        Next
        SlaveDim = NumFree - MassDof
        ReDim MassIdx(MassDof)
        ReDim SlaveIdx(SlaveDim)
        ReDim MassCond(MassDof, MassDof)
        For ii = 1 To NumFree
            If ii <= MassDof Then
                MassIdx(ii) = FreeDof(ii)
                MassCond(ii, ii) = MassOrd(FreeDof(ii))
            Else
                SlaveIdx(ii - MassDof) = FreeDof(ii)
            End If
        Next

        ' Static condensation: KCondObj = Kmm - Kms·Kss^-1·Ksm.
        Call CondenseStiffness(KOrd, MassIdx, MassDof, SlaveIdx, SlaveDim, KmsKssInv, KCondObj)

        If ProgressCancelled(ProgressForm, 10) Then GoTo 100

        '*****************************************
        '   natural frequencies and mode shapes
        '*****************************************
        ReDim Freq(5)
        ReDim ModeShapes(MassDof, 5)
        NumModes = 5
        Call Eigen(NumModes, MassDof, KCondObj, MassCond, Freq, ModeShapes)

        For ii = 1 To 5
            lrng.Cells(68, 4 + 2 * ii).Value = Freq(ii)
        Next

        Dim ModeBoxes() As CheckBox = {Nothing, ModeForm.CheckBox3, ModeForm.CheckBox4, ModeForm.CheckBox5, ModeForm.CheckBox6, ModeForm.CheckBox7}
        ReDim ModeFlag(5)
        NumSel = 0
        For ii = 1 To 5
            If ModeBoxes(ii).Checked = True Then
                ModeFlag(ii) = 1
                NumSel = NumSel + 1
            End If
        Next
        ' No mode ticked takes all five.
        If NumSel < 1 Then
            For ii = 1 To 5
                ModeFlag(ii) = 1
            Next
            NumSel = 5
        End If

        ' The selected mode columns are packed to the left in order, each with its own frequency,
        ' and each with its modal mass phi'·M·phi.
        ReDim Phi(MassDof, NumSel)
        ReDim SelFreq(NumSel)
        ReDim ModalM(NumSel)
        jj = 0
        For ii = 1 To 5
            If ModeFlag(ii) = 1 Then
                jj = jj + 1
                SelFreq(jj) = Freq(ii)
                For nn = 1 To MassDof
                    Phi(nn, jj) = ModeShapes(nn, ii)
                    ModalM(jj) = ModalM(jj) + Phi(nn, jj) * MassCond(nn, nn) * Phi(nn, jj)
                Next
            End If
        Next

        If IsNothing(lrng.Cells(3, 15).Value) Then
            DampRatio = 0
        Else
            DampRatio = lrng.Cells(3, 15).Value
        End If
        If DampRatio < 0 Then
            Msg = "The modal damping ratio must be >= 0.0."
            Style = MsgBoxStyle.OkOnly
            Title = "Harmonic Loaded Frame"
            Response = MsgBox(Msg, Style, Title)
            GoTo 100
        End If

        ReDim IdentMat(NumSel, NumSel)
        ReDim DampMat(NumSel, NumSel)
        ReDim OmegaSq(NumSel, NumSel)
        For ii = 1 To NumSel
            IdentMat(ii, ii) = 1
            DampMat(ii, ii) = 2 * DampRatio * SelFreq(ii) * 6.28318
            OmegaSq(ii, ii) = (SelFreq(ii) * 6.28318) ^ 2
        Next

        ExcelApp.ScreenUpdating = True

        ' Defaults as in the time-history solve, with the load periods in place of the gaps
        ' between force points: del T is a tenth of the shortest load period, capped at a tenth
        ' of the period of the highest selected mode; the total time is five periods of the
        ' first mode, but at least two of the longest load period. Both are written back.
        If IsNothing(lrng.Cells(3, 11).Value) Or lrng.Cells(3, 11).Value = 0 Then
            DelT = 0.1 / SelFreq(NumSel)
            For ii = 1 To NumNodes
                If (LoadX(ii) <> 0 Or LoadY(ii) <> 0) And LoadFreq(ii) > 0 Then
                    If DelT > 0.1 / LoadFreq(ii) Then
                        DelT = 0.1 / LoadFreq(ii)
                    End If
                End If
            Next
            lrng.Cells(3, 11).Value = DelT
        Else
            DelT = lrng.Cells(3, 11).Value
            lrng.Cells(3, 11).Value = DelT
            If DelT < 0 Then
                Msg = "The time step must be >= 0.0."
                Style = MsgBoxStyle.OkOnly
                Title = "Harmonic Loaded Frame"
                Response = MsgBox(Msg, Style, Title)
                GoTo 100
            End If
        End If

        If IsNothing(lrng.Cells(3, 12).Value) Or lrng.Cells(3, 12).Value = 0 Then
            TotalTime = 5 * (1 / Freq(1))
            For ii = 1 To NumNodes
                If (LoadX(ii) <> 0 Or LoadY(ii) <> 0) And LoadFreq(ii) > 0 Then
                    If TotalTime < 2 / LoadFreq(ii) Then
                        TotalTime = 2 / LoadFreq(ii)
                    End If
                End If
            Next
            lrng.Cells(3, 12).Value = TotalTime
        Else
            TotalTime = lrng.Cells(3, 12).Value
            lrng.Cells(3, 12).Value = TotalTime
            If TotalTime <= DelT Then
                Msg = "The total time must be >= the incremental time step."
                Style = MsgBoxStyle.OkOnly
                Title = "Harmonic Loaded Frame"
                Response = MsgBox(Msg, Style, Title)
                GoTo 100
            End If
        End If

        ExcelApp.ScreenUpdating = False

        If ProgressCancelled(ProgressForm, 10) Then GoTo 100

        '*****************************************
        '   modal response, one loaded node at a time
        '*****************************************
        ' For each loaded node the load pattern holds only its (Px, Py); projected on the selected
        ' modes per unit modal mass, it drives RungeKutta with sin(2·pi·f·t + phase). The system
        ' is linear, so the modal coordinates of all loaded nodes are added.
        NumSteps = CInt(TotalTime / DelT)
        ReDim ForceHist(NumSteps)
        ReDim ModalSum(NumSel, NumSteps)
        For kk = 1 To NumNodes
            If LoadX(kk) <> 0 Or LoadY(kk) <> 0 Then
                ReDim LoadOrd(3 * NumAllNodes)
                LoadOrd(2 * kk - 1) = LoadX(kk)
                LoadOrd(2 * kk) = LoadY(kk)
                ReDim ModalF(NumSel)
                pp = 0
                For ii = 1 To 3 * NumAllNodes
                    If DofVal(ii) = -0.123456789 Then
                        pp = pp + 1
                        If pp <= MassDof Then
                            For mq = 1 To NumSel
                                ModalF(mq) = ModalF(mq) + Phi(pp, mq) * LoadOrd(ii)
                            Next
                        End If
                    End If
                Next
                For mq = 1 To NumSel
                    ModalF(mq) = ModalF(mq) / ModalM(mq)
                Next
                For ii = 0 To NumSteps
                    ForceHist(ii) = Math.Sin(2 * Math.PI * LoadFreq(kk) * ii * DelT + LoadPhase(kk) * Math.PI / 180)
                Next
                ReDim ModalCoord(NumSel, NumSteps)
                Call RungeKutta(NumSel, DelT, IdentMat, DampMat, OmegaSq, ModalF, NumSteps, ForceHist, ModalCoord)
                For mq = 1 To NumSel
                    For ii = 0 To NumSteps
                        ModalSum(mq, ii) = ModalSum(mq, ii) + ModalCoord(mq, ii)
                    Next
                Next
            End If
        Next

        OutInc = lrng.Cells(3, 13).Value
        If OutInc <= 0 Then
            OutInc = 1
        End If

        ' Above 65000 output rows the user is asked whether to go on, and No ends the run.
        NumLines = CInt(1 / OutInc * NumSteps * 11 * NumElem)
        If NumLines > 65000 Then
            Msg = "The total number of output lines = " & NumLines & vbCrLf & vbCrLf & "The number of output lines = number of frame segments x 11 x 1/output steps x Total Time / del T" & vbCrLf & vbCrLf & "The limit for Excel 2003 is 65000 and for Excel 2007 1,000,000." & vbCrLf & vbCrLf & "The number can be reduced by reducing the solution time or increasing the output step value." & vbCrLf & vbCrLf & "Do you want to continue?"
            Style = MsgBoxStyle.YesNo
            Title = "2D Frame"
            Response = MsgBox(Msg, Style, Title)
            If Response = MsgBoxResult.No Then
                GoTo 100
            End If
        End If

        ' Displacements of the massed translations, Σ phi·q, with their extremes over every step;
        ' both extremes start at 0.
        ReDim ModalDisp(MassDof, NumSteps)
        ReDim DispHist(2 * NumAllNodes, NumSteps)
        MaxDisp = 0
        MinDisp = 0
        For ii = 0 To NumSteps
            For nn = 1 To MassDof
                For mq = 1 To NumSel
                    ModalDisp(nn, ii) = ModalDisp(nn, ii) + Phi(nn, mq) * ModalSum(mq, ii)
                Next
                If MaxDisp < ModalDisp(nn, ii) Then
                    MaxDisp = ModalDisp(nn, ii)
                    MaxDispTime = ii * DelT
                    MaxDofIndex = nn
                End If
                If MinDisp > ModalDisp(nn, ii) Then
                    MinDisp = ModalDisp(nn, ii)
                    MinDispTime = ii * DelT
                    MinDofIndex = nn
                End If
            Next
        Next

        ' Back to all 2·NumAllNodes translations: restrained 0, free ones in order.
        For ii = 0 To NumSteps
            pp = 0
            For nn = 1 To 2 * NumAllNodes
                If DofVal(nn) = -0.123456789 Then
                    pp = pp + 1
                    DispHist(nn, ii) = ModalDisp(pp, ii)
                End If
            Next
        Next

        ' Entries 2i-1 and 2i belong to node i; the extremes' reduced indices become nodes.
        ReDim DofNode(2 * NumAllNodes)
        For ii = 1 To NumAllNodes
            DofNode(2 * ii - 1) = ii
            DofNode(2 * ii) = ii
        Next
        pp = 0
        For nn = 1 To 2 * NumAllNodes
            If DofVal(nn) = -0.123456789 Then
                pp = pp + 1
                If MaxDofIndex = pp Then
                    MaxNode = DofNode(nn)
                End If
                If MinDofIndex = pp Then
                    MinNode = DofNode(nn)
                End If
            End If
        Next

        lrng.Cells(73, 5).Value = MaxDisp
        lrng.Cells(73, 6).Value = AllX(MaxNode)
        lrng.Cells(73, 7).Value = AllY(MaxNode)
        lrng.Cells(73, 8).Value = MaxDispTime
        lrng.Cells(74, 5).Value = MinDisp
        lrng.Cells(74, 6).Value = AllX(MinNode)
        lrng.Cells(74, 7).Value = AllY(MinNode)
        lrng.Cells(74, 8).Value = MinDispTime

        If ProgressCancelled(ProgressForm, 10) Then GoTo 100

        ' Clears the old output block from E78 before new rows are written.
        PinNodeNameX = CountFilled(lrng, 78, 5, True)
        PinNodeNameXX = CountFilled(lrng, 78, 6, False)
        With Ws
            .Range(.Cells(78, 5), .Cells(78 + PinNodeNameXX + 1, 5 + PinNodeNameX + 1)).Clear()
        End With

        ' With the translations overwritten, only the free rotations keep the free mark: KInv is
        ' the inverse of their stiffness block and serves every output step, where
        ' ModalFrameStress recovers the rotations from the translations.
        For nn = 1 To 2 * NumAllNodes
            DofVal(nn) = DispHist(nn, 0)
        Next
        ReDim RestrCopy(3 * NumAllNodes)
        For ii = 1 To 3 * NumAllNodes
            RestrCopy(ii) = DofVal(ii)
        Next
        FreeDof = FreeDofs(DofVal, 3 * NumAllNodes)
        NumFree = UBound(FreeDof)
        KRed = SubMatrix(KOrd, FreeDof, NumFree)
        Call InverseMatrix(NumFree, KRed, KInv)

        If ProgressCancelled(ProgressForm, 10) Then GoTo 100

        '*****************************************
        '   segment results for each output time
        '*****************************************
        RowCtr = 0
        OutStep = -1
        For ii = 0 To NumSteps Step OutInc
            OutStep = OutStep + 1

            ' Four progress checkpoints, one per fifth of the steps, in order and at most once.
            If ii > (ProgStage + 1) * NumSteps / 5 And ProgStage < 4 Then
                ProgStage = ProgStage + 1
                If ProgressCancelled(ProgressForm, 10) Then GoTo 100
            End If

            ' The time goes in column E on the first row of each block of 11·NumElem rows.
            lrng.Cells(78 + 11 * NumElem * OutStep, 5).Value = ii * DelT

            For nn = 1 To 2 * NumAllNodes
                DofVal(nn) = DispHist(nn, ii)
            Next
            For nn = 2 * NumAllNodes + 1 To 3 * NumAllNodes
                DofVal(nn) = RestrCopy(nn)
            Next
            Call ModalFrameStress(NumAllNodes, NumFree, KOrd, KInv, DofVal)

            ' Each segment writes the row at its i end, and the tenth also the element's j end
            ' (kk = 11, the same cubic at x = SegL): 11 rows per element.
            SegCtr = 0
            For jj = 1 To NumElem
                For kk = 1 To 11
                    RowCtr = RowCtr + 1
                    If kk <= 10 Then
                        SegCtr = SegCtr + 1
                        SegL = SegLen(SegCtr)
                        NodeA = SegNodeI(SegCtr)
                        NodeB = SegNodeJ(SegCtr)
                        NodeC = NodeA
                        PosL = 0

                        Call SegmentForces(SegType(SegCtr), SegL, SegCos(SegCtr), SegSin(SegCtr), SegEA(SegCtr), _
                                           DofVal(2 * NodeA - 1), DofVal(2 * NodeA), DofVal(2 * NumAllNodes + NodeA), _
                                           DofVal(2 * NodeB - 1), DofVal(2 * NodeB), DofVal(2 * NumAllNodes + NodeB), CurvA, CurvB, AxialF)
                    Else
                        NodeC = SegNodeJ(SegCtr)
                        PosL = SegL
                    End If

                    PosX = AllX(NodeC)
                    PosY = AllY(NodeC)
                    MomentOut = (CurvA + CurvB * PosL) * SegEI(SegCtr)
                    ShearOut = CurvB * SegEI(SegCtr)
                    StressPlus = AxialF / SegArea(SegCtr) + MomentOut / SegSecModTop(SegCtr)
                    StressMinus = AxialF / SegArea(SegCtr) - 1 * MomentOut / SegSecModBot(SegCtr)
                    DelX = DofVal(2 * NodeC - 1)
                    DelY = DofVal(2 * NodeC)

                    Call WriteSegmentRow(lrng, 77 + RowCtr, 6, {jj, PosX, PosY, DelX, DelY, MomentOut, ShearOut, AxialF, StressPlus, StressMinus})

                    ' As in the time-history solve: seeded from StressPlus at step 0, extremes
                    ' with time and position from step 1 on.
                    If ii = 0 And kk <= 10 Then
                        MaxStress = StressPlus
                        MinStress = StressPlus
                    End If
                    If ii > 0 Then
                        ' The (+) side first, then the (-) side, for each extreme.
                        For Each StressVal As Double In {StressPlus, StressMinus}
                            If MaxStress < StressVal Then
                                MaxStress = StressVal
                                MaxStressTime = ii * DelT
                                MaxStressX = PosX
                                MaxStressY = PosY
                            End If
                            If MinStress > StressVal Then
                                MinStress = StressVal
                                MinStressTime = ii * DelT
                                MinStressX = PosX
                                MinStressY = PosY
                            End If
                        Next
                    End If
                Next kk
            Next jj
        Next ii

        For ii = 1 To 10
            ProgressForm.ProgressBar1.PerformStep()
        Next ii

        lrng.Cells(71, 5).Value = MaxStress
        lrng.Cells(71, 6).Value = MaxStressX
        lrng.Cells(71, 7).Value = MaxStressY
        lrng.Cells(71, 8).Value = MaxStressTime
        lrng.Cells(72, 5).Value = MinStress
        lrng.Cells(72, 6).Value = MinStressX
        lrng.Cells(72, 7).Value = MinStressY
        lrng.Cells(72, 8).Value = MinStressTime

        ' Columns E-H of every output row are shaded.
        For ii = 1 To 4
            For nn = 1 To 11 * NumElem * (OutStep + 1)
                lrng.Cells(77 + nn, 4 + ii).Interior.ColorIndex = 15
            Next
        Next

        ExcelApp.ScreenUpdating = True

        ProgressForm.Close()
        Msg = "2D Frame Harmonic Excitation Solution Complete"
        Style = MsgBoxStyle.OkOnly
        Title = "2D Frame"
        Response = MsgBox(Msg, Style, Title)

100:
        If Not ProgressForm Is Nothing Then ProgressForm.Close()
        If Not ModeForm Is Nothing Then ModeForm.Dispose()
        ExcelApp.ScreenUpdating = True
        Exit Sub

Errhandler:
        Msg = "Input Error"
        Style = MsgBoxStyle.Critical
        Title = "2D Frame"
        Response = MsgBox(Msg, Style, Title)
        If Not ProgressForm Is Nothing Then ProgressForm.Close()
        If Not ModeForm Is Nothing Then ModeForm.Dispose()
        ExcelApp.ScreenUpdating = True
    End Sub

End Class
