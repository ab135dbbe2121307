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

        Dim TF3 As String
        Dim Bbb As String
        Dim Style As MsgBoxStyle
        Dim Within As MsgBoxResult

        Dim ii As Integer
        Dim jj As Integer
        Dim kk As Integer
        Dim nn As Integer
        Dim pp As Integer
        Dim mq As Integer
        Dim xx As Integer
        Dim sg As Integer
        Dim pgi As Integer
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
        Dim lmax1 As Integer
        Dim ll As Integer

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
        Dim AxI As Double
        Dim AxJ As Double
        Dim TrI As Double
        Dim TrJ As Double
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
        Dim RotI As Double
        Dim RotJ As Double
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
        Dim ElDof(6) As Integer

        Dim ElemK(6, 6) As Double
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
        Dim Kss(,) As Object
        Dim KssInv(,) As Object
        Dim KCondObj(,) As Object
        Dim ModeShapes(,) As Object

        Dim UF31 As pModes
        Dim UF32 As FrameCharts5

        Dim Ws As Excel.Worksheet = CType(ExcelApp.ActiveSheet, Excel.Worksheet)
        Dim lrng As Excel.Range

        lrng = Ws.Range("A1")
        '************************************************************
        If lrng.Cells(3, 2).Value <> "Harmonic Excitation 2D Frame Module" Then
            TF3 = "Harmonic Excitation 2D Frame Module template needs to be loaded."
            Style = MsgBoxStyle.OkOnly
            Bbb = "2D Frame"
            Within = MsgBox(TF3, Style, Bbb)
            GoTo 100
        End If

        ' The same template checks as the time-history solve: row 6 B-J and row 37 B-D numeric,
        ' and the fixed labels in place.
        TF3 = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
        Style = MsgBoxStyle.OkOnly
        Bbb = "2D Frame"
        For ii = 0 To 8
            If IsNumeric(lrng.Cells(6, 2 + ii).Value) = False Then
                Within = MsgBox(TF3, Style, Bbb)
                GoTo 100
            End If
        Next
        For ii = 0 To 2
            If IsNumeric(lrng.Cells(37, 2 + ii).Value) = False Then
                Within = MsgBox(TF3, Style, Bbb)
                GoTo 100
            End If
        Next
        If lrng.Cells(5, 3).Value <> "node i" Or lrng.Cells(3, 16).Value <> "About" Or lrng.Cells(5, 7).Value <> "E" Or lrng.Cells(5, 8).Value <> "I" Or _
           lrng.Cells(36, 2).Value <> "Node #" Or lrng.Cells(36, 3).Value <> "x" Or lrng.Cells(36, 4).Value <> "y" Then
            Within = MsgBox(TF3, Style, Bbb)
            GoTo 100
        End If

        '************************************************************
        '*                 CLEAR OLD DATA                           *
        '************************************************************
        ' Non-numeric entries are cleared in the element block (rows 6-35, B-P) and the node
        ' block (rows 37-66, B-P, which here includes the frequency and phase columns O and P).
        For ii = 0 To 29
            For nn = 0 To 14
                If IsNumeric(lrng.Cells(6 + ii, 2 + nn).Value) = False Then
                    lrng.Cells(6 + ii, 2 + nn).ClearContents()
                End If
                If IsNumeric(lrng.Cells(37 + ii, 2 + nn).Value) = False Then
                    lrng.Cells(37 + ii, 2 + nn).ClearContents()
                End If
            Next
        Next

        ' As in the time-history solve, Resume Next skips charts that are not present and stays
        ' in force for the rest of the routine.
        On Error Resume Next
        For Each Bbb In New String() {"X-Deflection 2D Frame", "Y-Deflection 2D Frame", "Total Deflection 2D Frame", "Moment 2D Frame", "Shear 2D Frame", _
                                      "Axial Force 2D Frame", "(+) Side Stress 2D Frame", "(-) Side Stress 2D Frame", "Animated 2D Frame Deflections", _
                                      "2D Frame X Deflections", "2D Frame Y Deflections", "2D Frame Total Deflections", "2D Frame Moment", "2D Frame Shear", _
                                      "2D Frame Axial", "2D Frame Top Stress", "2D Frame Bottom Stress"}
            Ws.ChartObjects(Bbb).Delete()
        Next
        Bbb = "2D Frame"

        '********************************
        ' Sizes and clears the previous run's results, as the time-history solve does.
        PinNodeNameX = 0
        Do While Not IsNothing(lrng.Cells(80, 6 + PinNodeNameX).Value)
            PinNodeNameX = PinNodeNameX + 1
        Loop
        PinNodeNameXX = 0
        Do While Not IsNothing(lrng.Cells(80 + PinNodeNameXX, 6).Value)
            PinNodeNameXX = PinNodeNameXX + 1
        Loop
        With Ws
            .Range(.Cells(67, 4), .Cells(69 + PinNodeNameXX + 15, 10 + PinNodeNameX)).Clear()
        End With

        Ws.Application.Range("D67:Q80").Cells.Clear()
        For ii = 0 To 10
            For nn = 2 To 17
                lrng.Cells(67 + ii, nn).Interior.ColorIndex = 15
            Next nn
        Next ii

        lmax1 = 100
        ll = 100

        '*************************************************
        ' Row 68: frequency labels in D, F, H, J, L; row 70: extreme headings; rows 71-74:
        ' extreme labels; row 77: output headings. Same texts and notes as the time-history solve.
        Dim Labels68() As String = {"Freq., Hz", "Mode 1", "Mode 2", "Mode 3", "Mode 4", "Mode 5"}
        Dim Notes68() As String = {"Modal Frequency, Hz.", "1st Mode, Hz.", "2nd Mode, Hz.", "3rd Mode, Hz.", "4th Mode, Hz.", "5th Mode, Hz."}
        For ii = 0 To 5
            If ii = 0 Then nn = 4 Else nn = 3 + 2 * ii
            lrng.Cells(68, nn).Value = Labels68(ii)
            lrng.Cells(68, nn).Font.Bold = True
            lrng.Cells(68, nn).HorizontalAlignment = -4108
            lrng.Cells(68, nn).ShrinkToFit = True
            With lrng.Cells(68, nn).AddComment
                .Visible = False
                .Shape.TextFrame.Characters.Font.Bold = False
                .Shape.TextFrame.Characters.Font.Size = 8
                .Shape.Height = lmax1
                .Shape.Width = ll
                .Text(Notes68(ii))
            End With
        Next

        Dim Labels70() As String = {"Value", "x", "y", "Time"}
        For ii = 0 To 3
            lrng.Cells(70, 5 + ii).Value = Labels70(ii)
            lrng.Cells(70, 5 + ii).Font.Bold = True
            lrng.Cells(70, 5 + ii).HorizontalAlignment = -4108
            lrng.Cells(70, 5 + ii).ShrinkToFit = True
        Next

        Dim Labels71() As String = {"Max Stress", "Min Stress", "Max Displ.", "Min Displ."}
        For ii = 0 To 3
            lrng.Cells(71 + ii, 4).Value = Labels71(ii)
            lrng.Cells(71 + ii, 4).Font.Bold = True
            lrng.Cells(71 + ii, 4).HorizontalAlignment = -4108
            lrng.Cells(71 + ii, 4).ShrinkToFit = True
        Next

        Dim Labels77() As String = {"Time", "Segment #", "x", "y", "del x", "del y", "Moment", "Shear", "Axial", "Stress(+)", "Stress(-)"}
        Dim Notes77() As String = {"Time.", "Segment Number.  Each segment is divided into 10 subsegments.", "x coordinate.", "y coordinate.", _
                                   "Deflection in the global x-direction.", "Deflection in the global y-direction.", "Moment force at this location.", _
                                   "Shear force at this location.", "Axial force at this location.", "Stress (+) side of the segment.", "Stress (-) side of the segment."}
        For ii = 0 To 10
            lrng.Cells(77, 5 + ii).Value = Labels77(ii)
            lrng.Cells(77, 5 + ii).Font.Bold = True
            lrng.Cells(77, 5 + ii).HorizontalAlignment = -4108
            lrng.Cells(77, 5 + ii).ShrinkToFit = True
            With lrng.Cells(77, 5 + ii).AddComment
                .Visible = False
                .Shape.TextFrame.Characters.Font.Bold = False
                .Shape.TextFrame.Characters.Font.Size = 8
                .Shape.Height = lmax1
                .Shape.Width = ll
                .Text(Notes77(ii))
            End With
        Next

        '*************************************************
        ' pModes: CheckBox1 is the go-ahead, CheckBox3-7 choose modes 1-5.
        UF31 = New pModes
        UF31.ShowDialog()
        If UF31.CheckBox1.Checked = False Then
            GoTo 100
        End If

        ' FrameCharts5 shows progress; its CheckBox1 is the cancel flag tested at each checkpoint.
        UF32 = New FrameCharts5
        UF32.Show()
        System.Windows.Forms.Application.DoEvents()
        UF32.CheckBox1.Checked = False

        UF32.ProgressBar1.Minimum = 0
        UF32.ProgressBar1.Maximum = 100
        UF32.ProgressBar1.Step = 1
        UF32.ProgressBar1.PerformStep()

        ExcelApp.ScreenUpdating = False
        System.Windows.Forms.Application.DoEvents()
        If UF32.CheckBox1.Checked = True Then
            GoTo 100
        End If

        '***************************************
        ' Element rows are read until column C is blank, at most 30. Density must be > 0 (checked
        ' below), so every element is split into ten segments and writes 11 output rows.
        RowCtr = 0
        Do While Not IsNothing(lrng.Cells(6 + RowCtr, 3).Value)
            RowCtr = RowCtr + 1
            If RowCtr = 30 Then
                Exit Do
            End If
        Loop
        NumElem = RowCtr
        NumSeg = 10 * NumElem

        RowCtr = 0
        Do Until IsNothing(lrng.Cells(37 + RowCtr, 3).Value) Or RowCtr = 30
            RowCtr = RowCtr + 1
        Loop
        NumNodes = RowCtr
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
            ElNodeI(ii) = lrng.Cells(RowCtr, 3).Value
            If ElNodeI(ii) <= 0 Then
                MsgBox("node number i must be > 0")
                GoTo 100
            End If
            If ElNodeI(ii) > NumNodes Then
                MsgBox("node number not defined")
                GoTo 100
            End If
            ElNodeJ(ii) = lrng.Cells(RowCtr, 5).Value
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
            ElLen(ii) = ((NodeX(ElNodeJ(ii)) - NodeX(ElNodeI(ii))) ^ 2 + (NodeY(ElNodeJ(ii)) - NodeY(ElNodeI(ii))) ^ 2) ^ 0.5
            If ElLen(ii) <= 0 Then
                MsgBox("element length must be > 0")
                GoTo 100
            End If
            ' cos = (xj - xi)/L and sin = (yj - yi)/L, as the eight cases of the time-history
            ' solve give.
            ElCos(ii) = (NodeX(ElNodeJ(ii)) - NodeX(ElNodeI(ii))) / ElLen(ii)
            ElSin(ii) = (NodeY(ElNodeJ(ii)) - NodeY(ElNodeI(ii))) / ElLen(ii)

            ' A blank or 0 joint type means 2 (moment carrying); 1 releases the moment.
            If IsNothing(lrng.Cells(RowCtr, 4).Value) Then NodeTypeI(ii) = 0 Else NodeTypeI(ii) = lrng.Cells(RowCtr, 4).Value
            If NodeTypeI(ii) = 0 Then NodeTypeI(ii) = 2
            If NodeTypeI(ii) <> 1 And NodeTypeI(ii) <> 2 Then
                MsgBox("element i node type must be 1 or 2")
                GoTo 100
            End If
            If IsNothing(lrng.Cells(RowCtr, 6).Value) Then NodeTypeJ(ii) = 0 Else NodeTypeJ(ii) = lrng.Cells(RowCtr, 6).Value
            If NodeTypeJ(ii) = 0 Then NodeTypeJ(ii) = 2
            If NodeTypeJ(ii) <> 1 And NodeTypeJ(ii) <> 2 Then
                MsgBox("element j node type must be 1 or 2")
                GoTo 100
            End If

            ' Modulus, inertia, area and fibre distances: a blank on the first row is an error, a
            ' blank on a later row repeats the previous row's value.
            If IsNothing(lrng.Cells(RowCtr, 7).Value) Then Modulus(ii) = 0 Else Modulus(ii) = lrng.Cells(RowCtr, 7).Value
            If Modulus(ii) = 0 And ii = 1 Then
                MsgBox("Modulus input required")
                GoTo 100
            End If
            If Modulus(ii) = 0 Then Modulus(ii) = Modulus(ii - 1)
            If Modulus(ii) <= 0 Then
                MsgBox("Modulus must be > 0")
                GoTo 100
            End If

            If IsNothing(lrng.Cells(RowCtr, 8).Value) Then Inertia(ii) = 0 Else Inertia(ii) = lrng.Cells(RowCtr, 8).Value
            If Inertia(ii) = 0 And ii = 1 Then
                MsgBox("Moment of inertia input required")
                GoTo 100
            End If
            If Inertia(ii) = 0 Then Inertia(ii) = Inertia(ii - 1)
            If Inertia(ii) <= 0 Then
                MsgBox("Inertia must be > 0")
                GoTo 100
            End If

            If IsNothing(lrng.Cells(RowCtr, 9).Value) Then Area(ii) = 0 Else Area(ii) = lrng.Cells(RowCtr, 9).Value
            If Area(ii) = 0 And ii = 1 Then
                MsgBox("Area input required")
                GoTo 100
            End If
            If Area(ii) = 0 Then Area(ii) = Area(ii - 1)
            If Area(ii) <= 0 Then
                MsgBox("Area must be > 0")
                GoTo 100
            End If

            If IsNothing(lrng.Cells(RowCtr, 11).Value) Then TopFiber(ii) = 0 Else TopFiber(ii) = lrng.Cells(RowCtr, 11).Value
            If TopFiber(ii) = 0 And ii = 1 Then
                MsgBox("top fiber distance input required")
                GoTo 100
            End If
            If TopFiber(ii) = 0 Then TopFiber(ii) = TopFiber(ii - 1)
            If TopFiber(ii) <= 0 Then
                MsgBox("Fiber distance must be > 0")
                GoTo 100
            End If

            If IsNothing(lrng.Cells(RowCtr, 12).Value) Then BotFiber(ii) = 0 Else BotFiber(ii) = lrng.Cells(RowCtr, 12).Value
            If BotFiber(ii) = 0 And ii = 1 Then
                MsgBox("bottom fiber distance input required")
                GoTo 100
            End If
            If BotFiber(ii) = 0 Then BotFiber(ii) = BotFiber(ii - 1)
            If BotFiber(ii) <= 0 Then
                MsgBox("Fiber distance must be > 0")
                GoTo 100
            End If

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
                SegType(SegCtr) = 1

                If jj = 1 Then
                    SegNodeI(SegCtr) = ElNodeI(ii)
                    AllX(SegNodeI(SegCtr)) = NodeX(ElNodeI(ii))
                    AllY(SegNodeI(SegCtr)) = NodeY(ElNodeI(ii))
                    If NodeTypeI(ii) = 1 Then SegType(SegCtr) = 3
                Else
                    SegNodeI(SegCtr) = NodeCtr
                End If
                If jj = 10 Then
                    SegNodeJ(SegCtr) = ElNodeJ(ii)
                    If NodeTypeJ(ii) = 1 Then SegType(SegCtr) = 2
                Else
                    NodeCtr = NodeCtr + 1
                    SegNodeJ(SegCtr) = NodeCtr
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

                ' Scatters the 6x6 segment matrix into the 3-DOF blocks of both end nodes.
                Call FrameStiffness(SegEI(SegCtr), SegEA(SegCtr), SegLen(SegCtr), SegCos(SegCtr), SegSin(SegCtr), SegType(SegCtr), ElemK)
                NodeA = SegNodeI(SegCtr)
                NodeB = SegNodeJ(SegCtr)
                ElDof(1) = 3 * NodeA - 2
                ElDof(2) = 3 * NodeA - 1
                ElDof(3) = 3 * NodeA
                ElDof(4) = 3 * NodeB - 2
                ElDof(5) = 3 * NodeB - 1
                ElDof(6) = 3 * NodeB
                For pp = 1 To 6
                    For nn = 1 To 6
                        KAll(ElDof(pp), ElDof(nn)) = KAll(ElDof(pp), ElDof(nn)) + ElemK(pp, nn)
                    Next
                Next
            Next jj
        Next ii

        For ii = 1 To 9
            UF32.ProgressBar1.PerformStep()
        Next ii
        System.Windows.Forms.Application.DoEvents()
        If UF32.CheckBox1.Checked = True Then
            GoTo 100
        End If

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
            If Not IsNothing(lrng.Cells(RowCtr, 11).Value) Then SpringX(ii) = lrng.Cells(RowCtr, 11).Value
            If Not IsNothing(lrng.Cells(RowCtr, 12).Value) Then SpringY(ii) = lrng.Cells(RowCtr, 12).Value
            If Not IsNothing(lrng.Cells(RowCtr, 13).Value) Then SpringR(ii) = lrng.Cells(RowCtr, 13).Value
            If SpringX(ii) < 0 Or SpringY(ii) < 0 Or SpringR(ii) < 0 Then
                MsgBox("Spring value must be >= 0")
                GoTo 100
            End If
            If Not IsNothing(lrng.Cells(RowCtr, 14).Value) Then NodeWeight(ii) = lrng.Cells(RowCtr, 14).Value
            If NodeWeight(ii) < 0 Then
                MsgBox("Concentrated weight value must be >= 0")
                GoTo 100
            End If
            KAll(3 * ii - 2, 3 * ii - 2) = KAll(3 * ii - 2, 3 * ii - 2) + SpringX(ii)
            KAll(3 * ii - 1, 3 * ii - 1) = KAll(3 * ii - 1, 3 * ii - 1) + SpringY(ii)
            KAll(3 * ii, 3 * ii) = KAll(3 * ii, 3 * ii) + SpringR(ii)
        Next

        ' A non-numeric gravity cell is cleared so that it reads as 0 and fails the check.
        If IsNumeric(lrng.Cells(3, 9).Value) = False Then
            lrng.Cells(3, 9).ClearContents()
        End If
        Grav = lrng.Cells(3, 9).Value
        If Grav <= 0 Then
            TF3 = "Positive gravitational constant required."
            Style = MsgBoxStyle.OkOnly
            Bbb = "2D Frame"
            Within = MsgBox(TF3, Style, Bbb)
            GoTo 100
        End If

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
        NumFree = 0
        MassDof = 0
        For ii = 1 To 3 * NumAllNodes
            If DofVal(ii) = -0.123456789 Then
                NumFree = NumFree + 1
                If MassOrd(ii) <> 0 Then
                    MassDof = MassDof + 1
                End If
            End If
        Next

        ReDim KRed(NumFree, NumFree)
        ReDim MassCond(MassDof, MassDof)
        jj = 0
        For ii = 1 To 3 * NumAllNodes
            If DofVal(ii) = -0.123456789 Then
                jj = jj + 1
                If jj <= MassDof Then
                    MassCond(jj, jj) = MassOrd(ii)
                End If
                pp = 0
                For nn = 1 To 3 * NumAllNodes
                    If DofVal(nn) = -0.123456789 Then
                        pp = pp + 1
                        KRed(jj, pp) = KOrd(ii, nn)
                    End If
                Next nn
            End If
        Next ii

        SlaveDim = NumFree - MassDof
        ReDim Kss(SlaveDim, SlaveDim)
        For ii = 1 To SlaveDim
            For nn = 1 To SlaveDim
                Kss(ii, nn) = KRed(MassDof + ii, MassDof + nn)
            Next
        Next
        Call InverseMatrix1(SlaveDim, Kss, KssInv)

        ' Static condensation: KCondObj = Kmm - Kms·Kss^-1·Ksm.
        ReDim KmsKssInv(MassDof, SlaveDim)
        For ii = 1 To MassDof
            For nn = 1 To SlaveDim
                For xx = 1 To SlaveDim
                    KmsKssInv(ii, nn) = KmsKssInv(ii, nn) + KRed(ii, MassDof + xx) * KssInv(xx, nn)
                Next
            Next
        Next
        ReDim KCondObj(MassDof, MassDof)
        For ii = 1 To MassDof
            For nn = 1 To MassDof
                KCondObj(ii, nn) = KRed(ii, nn)
                For xx = 1 To SlaveDim
                    KCondObj(ii, nn) = KCondObj(ii, nn) - KmsKssInv(ii, xx) * KRed(MassDof + xx, nn)
                Next
            Next
        Next

        For ii = 1 To 10
            UF32.ProgressBar1.PerformStep()
        Next ii
        System.Windows.Forms.Application.DoEvents()
        If UF32.CheckBox1.Checked = True Then
            GoTo 100
        End If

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

        Dim ModeBoxes() As CheckBox = {Nothing, UF31.CheckBox3, UF31.CheckBox4, UF31.CheckBox5, UF31.CheckBox6, UF31.CheckBox7}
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
            TF3 = "The modal damping ratio must be >= 0.0."
            Style = MsgBoxStyle.OkOnly
            Bbb = "Harmonic Loaded Frame"
            Within = MsgBox(TF3, Style, Bbb)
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
                TF3 = "The time step must be >= 0.0."
                Style = MsgBoxStyle.OkOnly
                Bbb = "Harmonic Loaded Frame"
                Within = MsgBox(TF3, Style, Bbb)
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
                TF3 = "The total time must be >= the incremental time step."
                Style = MsgBoxStyle.OkOnly
                Bbb = "Harmonic Loaded Frame"
                Within = MsgBox(TF3, Style, Bbb)
                GoTo 100
            End If
        End If

        ExcelApp.ScreenUpdating = False

        For ii = 1 To 10
            UF32.ProgressBar1.PerformStep()
        Next ii
        System.Windows.Forms.Application.DoEvents()
        If UF32.CheckBox1.Checked = True Then
            GoTo 100
        End If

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
            TF3 = "The total number of output lines = " & NumLines & vbCrLf & vbCrLf & "The number of output lines = number of frame segments x 11 x 1/output steps x Total Time / del T" & vbCrLf & vbCrLf & "The limit for Excel 2003 is 65000 and for Excel 2007 1,000,000." & vbCrLf & vbCrLf & "The number can be reduced by reducing the solution time or increasing the output step value." & vbCrLf & vbCrLf & "Do you want to continue?"
            Style = MsgBoxStyle.YesNo
            Bbb = "2D Frame"
            Within = MsgBox(TF3, Style, Bbb)
            If Within = MsgBoxResult.No Then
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

        For ii = 1 To 10
            UF32.ProgressBar1.PerformStep()
        Next ii
        System.Windows.Forms.Application.DoEvents()
        If UF32.CheckBox1.Checked = True Then
            GoTo 100
        End If

        ' Clears the old output block from E78 before new rows are written.
        PinNodeNameX = 0
        Do While Not IsNothing(lrng.Cells(78, 5 + PinNodeNameX).Value)
            PinNodeNameX = PinNodeNameX + 1
        Loop
        PinNodeNameXX = 0
        Do While Not IsNothing(lrng.Cells(78 + PinNodeNameXX, 6).Value)
            PinNodeNameXX = PinNodeNameXX + 1
        Loop
        With Ws
            .Range(.Cells(78, 5), .Cells(78 + PinNodeNameXX + 1, 5 + PinNodeNameX + 1)).Clear()
        End With

        ' With the translations overwritten, only the free rotations keep the free mark: KInv is
        ' the inverse of their stiffness block and serves every output step, where
        ' ModalFrameStress recovers the rotations from the translations.
        For nn = 1 To 2 * NumAllNodes
            DofVal(nn) = DispHist(nn, 0)
        Next
        NumFree = 0
        For nn = 1 To 3 * NumAllNodes
            If DofVal(nn) = -0.123456789 Then
                NumFree = NumFree + 1
            End If
        Next
        ReDim RestrCopy(3 * NumAllNodes)
        For ii = 1 To 3 * NumAllNodes
            RestrCopy(ii) = DofVal(ii)
        Next
        ReDim KRed(NumFree, NumFree)
        jj = 0
        For ii = 1 To 3 * NumAllNodes
            If DofVal(ii) = -0.123456789 Then
                jj = jj + 1
                pp = 0
                For nn = 1 To 3 * NumAllNodes
                    If DofVal(nn) = -0.123456789 Then
                        pp = pp + 1
                        KRed(jj, pp) = KOrd(ii, nn)
                    End If
                Next
            End If
        Next
        ReDim KInv(NumFree, NumFree)
        Call InverseMatrix(NumFree, KRed, KInv)

        For ii = 1 To 10
            UF32.ProgressBar1.PerformStep()
        Next ii
        System.Windows.Forms.Application.DoEvents()
        If UF32.CheckBox1.Checked = True Then
            GoTo 100
        End If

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
                For pgi = 1 To 10
                    UF32.ProgressBar1.PerformStep()
                Next
                System.Windows.Forms.Application.DoEvents()
                If UF32.CheckBox1.Checked = True Then
                    GoTo 100
                End If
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

                        ' Global to local: Ax along the segment, Tr across it.
                        AxI = SegCos(SegCtr) * DofVal(2 * NodeA - 1) + SegSin(SegCtr) * DofVal(2 * NodeA)
                        AxJ = SegCos(SegCtr) * DofVal(2 * NodeB - 1) + SegSin(SegCtr) * DofVal(2 * NodeB)
                        TrI = -SegSin(SegCtr) * DofVal(2 * NodeA - 1) + SegCos(SegCtr) * DofVal(2 * NodeA)
                        TrJ = -SegSin(SegCtr) * DofVal(2 * NodeB - 1) + SegCos(SegCtr) * DofVal(2 * NodeB)
                        RotI = DofVal(2 * NumAllNodes + NodeA)
                        RotJ = DofVal(2 * NumAllNodes + NodeB)

                        ' Curvature CurvA + CurvB·x of the segment's cubic, by segment type:
                        ' 1 continuous, 2 released at j, 3 released at i, 4 released at both.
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
                        If SegType(SegCtr) = 4 Then
                            CurvB = 0
                            CurvA = 0
                        End If

                        ' Elongation gives a negative axial value.
                        AxialF = -1 * (AxJ - AxI) * SegEA(SegCtr) / SegL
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

                    lrng.Cells(77 + RowCtr, 6).Value = jj
                    lrng.Cells(77 + RowCtr, 7).Value = PosX
                    lrng.Cells(77 + RowCtr, 8).Value = PosY
                    lrng.Cells(77 + RowCtr, 9).Value = DelX
                    lrng.Cells(77 + RowCtr, 10).Value = DelY
                    lrng.Cells(77 + RowCtr, 11).Value = MomentOut
                    lrng.Cells(77 + RowCtr, 12).Value = ShearOut
                    lrng.Cells(77 + RowCtr, 13).Value = AxialF
                    lrng.Cells(77 + RowCtr, 14).Value = StressPlus
                    lrng.Cells(77 + RowCtr, 15).Value = StressMinus

                    lrng.Cells(77 + RowCtr, 9).Interior.ColorIndex = 43
                    lrng.Cells(77 + RowCtr, 10).Interior.ColorIndex = 43
                    lrng.Cells(77 + RowCtr, 11).Interior.ColorIndex = 4
                    lrng.Cells(77 + RowCtr, 12).Interior.ColorIndex = 44
                    lrng.Cells(77 + RowCtr, 13).Interior.ColorIndex = 26
                    lrng.Cells(77 + RowCtr, 14).Interior.ColorIndex = 8
                    lrng.Cells(77 + RowCtr, 15).Interior.ColorIndex = 42

                    ' As in the time-history solve: seeded from StressPlus at step 0, extremes
                    ' with time and position from step 1 on.
                    If ii = 0 And kk <= 10 Then
                        MaxStress = StressPlus
                        MinStress = StressPlus
                    End If
                    If ii > 0 Then
                        If MaxStress < StressPlus Then
                            MaxStress = StressPlus
                            MaxStressTime = ii * DelT
                            MaxStressX = PosX
                            MaxStressY = PosY
                        End If
                        If MaxStress < StressMinus Then
                            MaxStress = StressMinus
                            MaxStressTime = ii * DelT
                            MaxStressX = PosX
                            MaxStressY = PosY
                        End If
                        If MinStress > StressPlus Then
                            MinStress = StressPlus
                            MinStressTime = ii * DelT
                            MinStressX = PosX
                            MinStressY = PosY
                        End If
                        If MinStress > StressMinus Then
                            MinStress = StressMinus
                            MinStressTime = ii * DelT
                            MinStressX = PosX
                            MinStressY = PosY
                        End If
                    End If
                Next kk
            Next jj
        Next ii

        For ii = 1 To 10
            UF32.ProgressBar1.PerformStep()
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

        UF32.Close()
        TF3 = "2D Frame Harmonic Excitation Solution Complete"
        Style = MsgBoxStyle.OkOnly
        Bbb = "2D Frame"
        Within = MsgBox(TF3, Style, Bbb)

100:
        ExcelApp.ScreenUpdating = True
        Exit Sub

Errhandler:
        TF3 = "Input Error"
        Style = MsgBoxStyle.Critical
        Bbb = "2D Frame"
        Within = MsgBox(TF3, Style, Bbb)
        ExcelApp.ScreenUpdating = True
    End Sub

End Class
