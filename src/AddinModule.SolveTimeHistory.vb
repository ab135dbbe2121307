' Runs a time-history excitation analysis of a two-dimensional frame laid out on the active Excel
' worksheet, and writes modal frequencies, peak values and per-segment results back onto that
' sheet. A single routine first checks the template's labels, clears old output, notes and charts,
' and asks for mode choices in a dialog. It then reads elements and nodes, splits each element
' into ten segments, and assembles global stiffness and lumped mass. Next it removes restrained
' degrees of freedom, condenses stiffness onto the degrees that carry mass, takes five modes from
' Eigen and projects onto the selected ones. It builds the force history by linear interpolation,
' integrates with RungeKutta, and recovers displacements, forces and stresses for each output
' step. Between stages a progress form's check box is polled as a cancel request, and every normal
' or early exit passes through label 100.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Core
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports System.Math


Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' All state is local to this routine, so nothing carries between runs except what it writes to
    ''' the sheet. Arrays are used from index 1, leaving index 0 idle. Degrees of freedom follow two
    ''' layouts, with N the count of all nodes. In KAll and MassAll, node n owns 3n-2, 3n-1 and 3n
    ''' (x, y, rotation). In the reordered arrays, every x,y pair comes first at 2n-1 and 2n, and
    ''' every rotation comes after them at 2N+n.
    ''' </summary>
    Private Sub SolveTimeHistoryExcitationFrame()
        '-----------------------------------------------------
        'Frame Subroutine
        '-----------------------------------------------------
        On Error GoTo Errhandler

        Dim Msg As String
        Dim Title As String
        Dim SheetName As String
        Dim Style As MsgBoxStyle
        Dim Response As MsgBoxResult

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
        Dim ExtraSegs As Integer
        Dim NumSeg As Integer
        Dim NumElem As Integer
        Dim NumNodes As Integer
        Dim NodeCtr As Integer
        Dim NumAllNodes As Integer
        Dim SegCtr As Integer
        Dim HasMass As Integer
        Dim NodeA As Integer
        Dim NodeB As Integer
        Dim NodeC As Integer
        Dim NumFree As Integer
        Dim SlaveDim As Integer
        Dim NumModes As Integer
        Dim NumSel As Integer
        Dim NumForce As Integer
        Dim NumSteps As Integer
        Dim OutInc As Integer
        Dim NumLines As Integer
        Dim NumRows As Integer
        Dim ProgStage As Integer
        Dim MaxDofIndex As Integer
        Dim MaxNode As Integer
        Dim MinDofIndex As Integer
        Dim MinNode As Integer
        Dim MaxDispStep As Integer
        Dim MinDispStep As Integer
        Dim CommentHeight As Integer
        Dim ll As Integer

        Dim PinNodeNameX As Long
        Dim PinNodeNameXX As Long

        Dim CurvA As Double
        Dim CurvB As Double
        Dim Slope0 As Double
        Dim Defl0 As Double
        Dim MaxDispTime As Double
        Dim MaxStress As Double
        Dim MaxStressX As Double
        Dim MaxStressY As Double
        Dim MaxStressTime As Double
        Dim MinDispTime As Double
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
        Dim GradX As Double
        Dim GradY As Double
        Dim AxialF As Double
        Dim Grav As Double
        Dim MaxDisp As Double
        Dim MaxDispBase As Double
        Dim MinDisp As Double
        Dim MinDispBase As Double
        Dim MinTimeInc As Double
        Dim PosX As Double
        Dim PosY As Double
        Dim AxialOut As Double
        Dim DelX As Double
        Dim DelY As Double
        Dim MomentOut As Double
        Dim SegL As Double
        Dim SegDxL As Double
        Dim SegDyL As Double
        Dim ShearOut As Double
        Dim MassInc As Double
        Dim SmBot As Double
        Dim SmTop As Double
        Dim PosL As Double
        Dim StressMinus As Double
        Dim StressPlus As Double
        Dim RotI As Double
        Dim RotJ As Double
        Dim TimeNow As Double
        Dim TotalTime As Double

        Dim MassDof As Object
        Dim DofCtr As Object

        Dim Area() As Double
        Dim SegArea() As Double
        Dim BotFiber() As Double
        Dim SegSpare1() As Double
        Dim LoadX() As Double
        Dim LoadY() As Double
        Dim NodeWeight() As Double
        Dim ElCos() As Double
        Dim SegCos() As Double
        Dim TopFiber() As Double
        Dim SegSpare2() As Double
        Dim Density() As Double
        Dim SegDensity() As Double
        Dim RestrAll() As Double
        Dim DofVal() As Double
        Dim RestrCopy() As Double
        Dim FixX() As Double
        Dim FixY() As Double
        Dim FixR() As Double
        Dim DistXi() As Double
        Dim DistXj() As Double
        Dim DistYi() As Double
        Dim DistYj() As Double
        Dim ForceHist() As Double
        Dim LoadAll() As Double
        Dim LoadTrim() As Double
        Dim LoadRed() As Double
        Dim LoadOrd() As Double
        Dim ForceVal() As Double
        Dim TimeVal() As Double
        Dim LoadModal() As Double
        Dim Inertia() As Double
        Dim ZeroVec() As Double
        Dim ElLen() As Double
        Dim SegLen() As Double
        Dim ElDx() As Double
        Dim SegDx() As Double
        Dim ElDy() As Double
        Dim SegDy() As Double
        Dim Modulus() As Double
        Dim LoadM() As Double
        Dim ElSpare() As Double
        Dim NodeX() As Double
        Dim NodeY() As Double
        Dim AllX() As Double
        Dim AllY() As Double
        Dim ModalF() As Double
        Dim SpringX() As Double
        Dim SpringY() As Double
        Dim SpringR() As Double
        Dim SecModTop() As Double
        Dim SecModBot() As Double
        Dim SegSecModTop() As Double
        Dim SegSecModBot() As Double
        Dim EA() As Double
        Dim SegEA() As Double
        Dim EI() As Double
        Dim SegEI() As Double
        Dim ElSin() As Double
        Dim SegSin() As Double
        Dim TimeArr() As Double

        Dim ElNodeI() As Integer
        Dim ElNodeJ() As Integer
        Dim SegNodeI() As Integer
        Dim SegNodeJ() As Integer
        Dim NodeTypeI() As Integer
        Dim NodeTypeJ() As Integer
        Dim ElType() As Integer
        Dim SegType() As Integer
        Dim DofNode() As Integer
        Dim ModeFlag() As Integer

        Dim DampMat(,) As Double
        Dim ElemK(,) As Double
        Dim KInv(,) As Double
        Dim KmsKssInv(,) As Double
        Dim KCond(,) As Double
        Dim ModalK(,) As Double
        Dim KPhi(,) As Double
        Dim MassAll(,) As Double
        Dim MassCond(,) As Double
        Dim MassRed(,) As Double
        Dim MassCol(,) As Double
        Dim MassOrd(,) As Double
        Dim IdentMat(,) As Double
        Dim ModalM(,) As Double
        Dim MassPhi(,) As Double
        Dim ModeSel(,) As Double
        Dim KAll(,) As Double
        Dim Kmm(,) As Double
        Dim Kms(,) As Double
        Dim Ksm(,) As Double
        Dim KRed(,) As Double
        Dim KCol(,) As Double
        Dim KOrd(,) As Double
        Dim OmegaSq(,) As Double
        Dim ModalDisp(,) As Double
        Dim DispHist(,) As Double
        Dim ModalCoord(,) As Double

        Dim Freq() As Object
        Dim KssInv(,) As Object
        Dim KCondObj(,) As Object
        Dim KCopy(,) As Object
        Dim ModeShapes(,) As Object
        Dim ModeShapesT(,) As Object
        Dim MassCopy(,) As Object
        Dim Kss(,) As Object

        Dim ModeForm As pModes
        Dim ProgressForm As FrameCharts5

        ' The routine works on whichever sheet is active when the command runs. The label checks
        ' below are the only guard against a sheet with a different layout.
        Dim Ws As Excel.Worksheet = CType(ExcelApp.ActiveSheet, Excel.Worksheet)
        Dim lrng As Excel.Range
        Dim ResultRange As Excel.Range

        ' lrng is anchored at A1, so every lrng.Cells(row, column) below addresses the sheet's
        ' absolute row and column. The element table starts at row 6 and the node table at row 37.
        lrng = CType(Ws, Excel._Worksheet).Range("A1")
        '************************************************************
        If lrng.Cells(3, 2).Value <> "Time History Excitation 2D Frame Module" Then
            Msg = "Time History Excitation 2D Frame Module template needs to be loaded."
            Style = MsgBoxStyle.OkOnly
            Title = "2D Frame"
            Response = MsgBox(Msg, Style, Title)
            GoTo 100
        End If

        ' The first element row, B6 through J6, must pass IsNumeric in every cell. Otherwise the
        ' layout is treated as wrong or the beam data as too thin.
        For ii = 0 To 8
            If IsNumeric(lrng.Cells(6, 2 + ii).Value) = False Then
                Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
                Style = MsgBoxStyle.OkOnly
                Title = "2D Frame"
                Response = MsgBox(Msg, Style, Title)
                GoTo 100
            End If
        Next

        ' The first node row, B37 through D37 (node number, x, y), must likewise be numeric.
        For ii = 0 To 2
            If IsNumeric(lrng.Cells(37, 2 + ii).Value) = False Then
                Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
                Style = MsgBoxStyle.OkOnly
                Title = "2D Frame"
                Response = MsgBox(Msg, Style, Title)
                GoTo 100
            End If
        Next

        ' These header labels act as a fingerprint of the template. Every mismatch gives the same
        ' reload message, which keeps the fixed cell positions used later meaningful.
        If lrng.Cells(5, 3).Value <> "node i" Then
            Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
            Style = MsgBoxStyle.OkOnly
            Title = "2D Frame"
            Response = MsgBox(Msg, Style, Title)
            GoTo 100
        End If
        If lrng.Cells(3, 16).Value <> "About" Then
            Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
            Style = MsgBoxStyle.OkOnly
            Title = "2D Frame"
            Response = MsgBox(Msg, Style, Title)
            GoTo 100
        End If
        If lrng.Cells(5, 7).Value <> "E" Then
            Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
            Style = MsgBoxStyle.OkOnly
            Title = "2D Frame"
            Response = MsgBox(Msg, Style, Title)
            GoTo 100
        End If
        If lrng.Cells(5, 8).Value <> "I" Then
            Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
            Style = MsgBoxStyle.OkOnly
            Title = "2D Frame"
            Response = MsgBox(Msg, Style, Title)
            GoTo 100
        End If
        If lrng.Cells(36, 2).Value <> "Node #" Then
            Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
            Style = MsgBoxStyle.OkOnly
            Title = "2D Frame"
            Response = MsgBox(Msg, Style, Title)
            GoTo 100
        End If
        If lrng.Cells(36, 3).Value <> "x" Then
            Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
            Style = MsgBoxStyle.OkOnly
            Title = "2D Frame"
            Response = MsgBox(Msg, Style, Title)
            GoTo 100
        End If
        If lrng.Cells(36, 4).Value <> "y" Then
            Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
            Style = MsgBoxStyle.OkOnly
            Title = "2D Frame"
            Response = MsgBox(Msg, Style, Title)
            GoTo 100
        End If

        '************************************************************
        '*                 CLEAR OLD DATA                           *
        '************************************************************
        For ii = 0 To 29
            ' Any non-numeric leftover in the element table (rows 6 to 35, columns B to P) is
            ' erased. The readers below then see it as blank, which they treat as absent, as a
            ' default or as a carry-over from the row above.
            For nn = 0 To 14
                If IsNumeric(lrng.Cells(6 + ii, 2 + nn).Value) = False Then
                    lrng.Cells(6 + ii, 2 + nn).ClearContents()
                End If
            Next
        Next

        For ii = 0 To 29
            For nn = 0 To 12
                ' The node table, rows 37 to 66 and columns B to N, gets the same treatment. As a
                ' result, a text entry in a restraint column counts as blank and leaves that
                ' direction free.
                If IsNumeric(lrng.Cells(37 + ii, 2 + nn).Value) = False Then
                    lrng.Cells(37 + ii, 2 + nn).ClearContents()
                End If
            Next
        Next

        SheetName = Ws.Name

        ' Deleting a chart that is not present raises an error, which Resume Next skips. After
        ' the last one, later runtime errors go to Errhandler again.
        On Error Resume Next
        Ws.ChartObjects("X-Deflection 2D Frame").Delete()
        On Error Resume Next
        Ws.ChartObjects("Y-Deflection 2D Frame").Delete()
        On Error Resume Next
        Ws.ChartObjects("Total Deflection 2D Frame").Delete()
        On Error Resume Next
        Ws.ChartObjects("Moment 2D Frame").Delete()
        On Error Resume Next
        Ws.ChartObjects("Shear 2D Frame").Delete()
        On Error Resume Next
        Ws.ChartObjects("Axial Force 2D Frame").Delete()
        On Error Resume Next
        Ws.ChartObjects("(+) Side Stress 2D Frame").Delete()
        On Error Resume Next
        Ws.ChartObjects("(-) Side Stress 2D Frame").Delete()
        On Error Resume Next
        Ws.ChartObjects("Animated 2D Frame Deflections").Delete()
        On Error Resume Next
        Ws.ChartObjects("2D Frame X Deflections").Delete()
        On Error Resume Next
        Ws.ChartObjects("2D Frame Y Deflections").Delete()
        On Error Resume Next
        Ws.ChartObjects("2D Frame Total Deflections").Delete()
        On Error Resume Next
        Ws.ChartObjects("2D Frame Moment").Delete()
        On Error Resume Next
        Ws.ChartObjects("2D Frame Shear").Delete()
        On Error Resume Next
        Ws.ChartObjects("2D Frame Axial").Delete()
        On Error Resume Next
        Ws.ChartObjects("2D Frame Top Stress").Delete()
        On Error Resume Next
        Ws.ChartObjects("2D Frame Bottom Stress").Delete()
        On Error GoTo Errhandler

        '********************************
        PinNodeNameX = 0
        ' Measures the width of a previous block by walking right along row 80 from column F until
        ' it meets an empty cell.
        Do
            If IsNothing(lrng.Cells(80, 6 + PinNodeNameX).Value) = False Then
                PinNodeNameX = PinNodeNameX + 1
            Else
                Exit Do
            End If
        Loop

        PinNodeNameXX = 0
        ' Measures its depth by walking down column F from row 80 until it meets an empty cell.
        Do
            If IsNothing(lrng.Cells(80 + PinNodeNameXX, 6).Value) = False Then
                PinNodeNameXX = PinNodeNameXX + 1
            Else
                Exit Do
            End If
        Loop

        With Ws
            ' Clears from row 67 to row 84 plus the depth, and from column D to column J plus the
            ' width. With nothing found, this is D67:J84. Clear also removes formats and cell
            ' notes, which matters for the AddComment calls below.
            .Range(.Cells(67, 4), .Cells(69 + PinNodeNameXX + 15, 10 + PinNodeNameX)).Clear()
        End With

        '****************************************************
        ResultRange = Ws.Application.Range("D67:Q80")
        ResultRange.Cells.Clear()
        '******************************
        For ii = 0 To 10
            ' Shades the heading band, rows 67 to 77 across columns B to Q, with one fill colour.
            For nn = 2 To 17
                lrng.Cells(67 + ii, nn).Interior.ColorIndex = 15
            Next nn
        Next ii

        ' Height and width, in points, shared by every hidden note added below.
        CommentHeight = 100
        ll = 100

        '*************************************************
        lrng.Cells(68, 4).Value = "Freq., Hz"
        lrng.Cells(68, 5).Value = "Mode 1"
        lrng.Cells(68, 7).Value = "Mode 2"
        lrng.Cells(68, 9).Value = "Mode 3"
        lrng.Cells(68, 11).Value = "Mode 4"
        lrng.Cells(68, 13).Value = "Mode 5"

        lrng.Cells(68, 4).Font.Bold = True
        lrng.Cells(68, 4).HorizontalAlignment = Excel.Constants.xlCenter
        lrng.Cells(68, 4).ShrinkToFit = True
        lrng.Cells(68, 5).Font.Bold = True
        lrng.Cells(68, 5).HorizontalAlignment = Excel.Constants.xlCenter
        lrng.Cells(68, 5).ShrinkToFit = True
        lrng.Cells(68, 7).Font.Bold = True
        lrng.Cells(68, 7).HorizontalAlignment = Excel.Constants.xlCenter
        lrng.Cells(68, 7).ShrinkToFit = True
        lrng.Cells(68, 9).Font.Bold = True
        lrng.Cells(68, 9).HorizontalAlignment = Excel.Constants.xlCenter
        lrng.Cells(68, 9).ShrinkToFit = True
        lrng.Cells(68, 11).Font.Bold = True
        lrng.Cells(68, 11).HorizontalAlignment = Excel.Constants.xlCenter
        lrng.Cells(68, 11).ShrinkToFit = True
        lrng.Cells(68, 13).Font.Bold = True
        lrng.Cells(68, 13).HorizontalAlignment = Excel.Constants.xlCenter
        lrng.Cells(68, 13).ShrinkToFit = True

        '****************************
        With lrng.Cells(68, 4).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("Modal Frequency, Hz.")
        End With

        '****************************************************
        With lrng.Cells(68, 5).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("1st Mode, Hz.")
        End With

        With lrng.Cells(68, 7).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("2nd Mode, Hz.")
        End With

        With lrng.Cells(68, 9).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("3rd Mode, Hz.")
        End With

        With lrng.Cells(68, 11).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("4th Mode, Hz.")
        End With

        With lrng.Cells(68, 13).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("5th Mode, Hz.")
        End With

        '************************************************
        lrng.Cells(70, 5).Value = "Value"
        lrng.Cells(70, 6).Value = "x"
        lrng.Cells(70, 7).Value = "y"
        lrng.Cells(70, 8).Value = "Time"

        For ii = 0 To 3
            lrng.Cells(70, 5 + ii).Font.Bold = True
            lrng.Cells(70, 5 + ii).HorizontalAlignment = Excel.Constants.xlCenter
            lrng.Cells(70, 5 + ii).ShrinkToFit = True
        Next

        lrng.Cells(71, 4).Value = "Max Stress"
        lrng.Cells(72, 4).Value = "Min Stress"
        lrng.Cells(73, 4).Value = "Max Displ."
        lrng.Cells(74, 4).Value = "Min Displ."
        For ii = 0 To 3
            lrng.Cells(71 + ii, 4).Font.Bold = True
            lrng.Cells(71 + ii, 4).HorizontalAlignment = Excel.Constants.xlCenter
            lrng.Cells(71 + ii, 4).ShrinkToFit = True
        Next

        ' Row 77 heads the result table; results start in row 78 beneath it. Column F actually
        ' receives the element index jj, with every element covering eleven rows.
        lrng.Cells(77, 5).Value = "Time"
        lrng.Cells(77, 6).Value = "Segment #"
        lrng.Cells(77, 7).Value = "x"
        lrng.Cells(77, 8).Value = "y"
        lrng.Cells(77, 9).Value = "del x"
        lrng.Cells(77, 10).Value = "del y"
        lrng.Cells(77, 11).Value = "Moment"
        lrng.Cells(77, 12).Value = "Shear"
        lrng.Cells(77, 13).Value = "Axial"
        lrng.Cells(77, 14).Value = "Stress(+)"
        lrng.Cells(77, 15).Value = "Stress(-)"

        For ii = 0 To 10
            lrng.Cells(77, 5 + ii).Font.Bold = True
            lrng.Cells(77, 5 + ii).HorizontalAlignment = Excel.Constants.xlCenter
            lrng.Cells(77, 5 + ii).ShrinkToFit = True
        Next

        '===========================
        With lrng.Cells(77, 5).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("Time.")
        End With

        '-----------------------------
        With lrng.Cells(77, 6).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("Segment Number.  Each segment is divided into 10 subsegments.")
        End With

        '=====================================================
        With lrng.Cells(77, 7).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("x coordinate.")
        End With
        '===================================================
        With lrng.Cells(77, 8).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("y coordinate.")
        End With

        With lrng.Cells(77, 9).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("Deflection in the global x-direction.")
        End With

        With lrng.Cells(77, 10).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("Deflection in the global y-direction.")
        End With

        With lrng.Cells(77, 11).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("Moment force at this location.")
        End With

        With lrng.Cells(77, 12).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("Shear force at this location.")
        End With

        With lrng.Cells(77, 13).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("Axial force at this location.")
        End With

        With lrng.Cells(77, 14).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("Stress (+) side of the segment.")
        End With

        With lrng.Cells(77, 15).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = CommentHeight
            .Shape.Width = ll
            .Text("Stress (-) side of the segment.")
        End With

        '*************************************************
        ModeForm = New pModes
        ModeForm.ShowDialog()
        If ModeForm.CheckBox1.Checked = False Then
            GoTo 100
        End If

        ' The progress form is shown modeless so it stays on screen while the code runs. DoEvents
        ' lets it paint and accept clicks. Its CheckBox1 is cleared here and then polled after
        ' each stage as the user's request to stop.
        ProgressForm = New FrameCharts5
        ProgressForm.Show()
        System.Windows.Forms.Application.DoEvents()
        ProgressForm.CheckBox1.Checked = False

        '==============================================================
        ProgressForm.ProgressBar1.Minimum = 0
        ProgressForm.ProgressBar1.Maximum = 100
        ProgressForm.ProgressBar1.Step = 1
        ProgressForm.ProgressBar1.PerformStep()

        ' Cell writes are not redrawn while updating is off, which keeps the long output loop from
        ' repainting the sheet for every value.
        ExcelApp.ScreenUpdating = False
        System.Windows.Forms.Application.DoEvents()
        If ProgressForm.CheckBox1.Checked = True Then
            GoTo 100
        End If
        ExcelApp.ScreenUpdating = False
        '***************************************
        ReDim ElemK(6, 6)

        RowCtr = 0
        ' Counts element rows while column C (node i) is filled, and sums NumSeg along the way. A
        ' row counts ten segments when any of columns M to P, or the density column J, holds a
        ' nonzero value, and one segment otherwise. Example: two rows that both have a density
        ' give NumSeg = 20.
        Do While Not IsNothing(lrng.Cells(6 + RowCtr, 3).Value)
            For ii = 13 To 16
                If IsNothing(lrng.Cells(6 + RowCtr, ii).Value) Or lrng.Cells(6 + RowCtr, ii).Value = 0 Then
                    ExtraSegs = 0
                Else
                    ExtraSegs = 9
                    ' A nonzero value in columns M to P settles the row at ten segments, and the
                    ' jump skips the density test.
                    GoTo 11
                End If
            Next ii

            For ii = 10 To 10
                If IsNothing(lrng.Cells(6 + RowCtr, ii).Value) Or lrng.Cells(6 + RowCtr, ii).Value = 0 Then
                    ExtraSegs = 0
                Else
                    ExtraSegs = 9
                    Exit For
                End If
            Next ii

11:
            RowCtr = RowCtr + 1
            NumSeg = NumSeg + 1 + ExtraSegs
            ' At most 30 element rows are read, matching the 30-row table that was cleared above.
            If RowCtr = 30 Then
                Exit Do
            End If
        Loop

        NumElem = RowCtr
        If NumElem > 30 Then
            NumElem = 30
        End If

        ' Every per-element and per-segment array is sized here, once the counts are known, so
        ' that indices 1 through the count fit.
        ReDim ElCos(NumElem)
        ReDim ElSin(NumElem)
        ReDim EI(NumElem)
        ReDim EA(NumElem)
        ReDim ElNodeI(NumElem)
        ReDim ElNodeJ(NumElem)
        ReDim ElType(NumElem)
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
        ReDim SegCos(NumSeg)
        ReDim SegSin(NumSeg)
        ReDim SegArea(NumSeg)
        ReDim SegDensity(NumSeg)
        ReDim SegEI(NumSeg)
        ReDim SegEA(NumSeg)
        ReDim SegType(NumSeg)
        ReDim SegNodeI(NumSeg)
        ReDim SegNodeJ(NumSeg)
        ReDim SegLen(NumSeg)
        ReDim SegDx(NumSeg)
        ReDim SegDy(NumSeg)
        ReDim SegSpare2(NumSeg)
        ReDim SegSpare1(NumSeg)
        ReDim SegSecModTop(NumSeg)
        ReDim SegSecModBot(NumSeg)
        ReDim NodeTypeI(NumElem)
        ReDim NodeTypeJ(NumElem)

        RowCtr = 0
        ii = 0
        ' Counts node rows from row 37 while column C (x) is filled, stopping at 30 rows.
        Do Until IsNothing(lrng.Cells(37 + RowCtr, 3).Value) Or ii = 30
            RowCtr = RowCtr + 1
            ii = ii + 1
            If RowCtr > 30 Then
                RowCtr = 30
                Exit Do
            End If
        Loop

        If RowCtr > 30 Then
            RowCtr = 30
        End If

        ' Each element split into ten segments adds nine generated nodes, so NumAllNodes = input
        ' nodes + NumSeg - NumElem. Example: 3 input nodes and 2 split elements give 3 + 20 - 2 =
        ' 21.
        NumNodes = RowCtr
        NodeCtr = NumNodes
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
        ReDim LoadY(NumAllNodes)
        ReDim LoadM(NumAllNodes)
        ReDim SpringX(NumAllNodes)
        ReDim SpringY(NumAllNodes)
        ReDim SpringR(NumAllNodes)
        ReDim NodeWeight(NumAllNodes)
        ' The global stiffness has three degrees of freedom per node across all nodes, including
        ' the generated ones.
        ReDim KAll(3 * NumAllNodes, 3 * NumAllNodes)

        RowCtr = 0
        ' Input node n takes the coordinates from row 36 + n. NodeX and NodeY hold only input
        ' nodes; AllX and AllY are filled per segment below.
        For ii = 1 To NumNodes
            NodeX(ii) = lrng.Cells(37 + RowCtr, 3).Value
            NodeY(ii) = lrng.Cells(37 + RowCtr, 4).Value
            RowCtr = RowCtr + 1
        Next

        RowCtr = 0
        ' Each element's node numbers must lie in 1..NumNodes and differ, or the run stops with a
        ' message. These bounds also keep the NodeX and NodeY lookups below in range.
        For ii = 1 To NumElem
            ElNodeI(ii) = lrng.Cells(6 + RowCtr, 3).Value
            If ElNodeI(ii) <= 0 Then
                MsgBox("node number i must be > 0")
                GoTo 100
            End If
            If ElNodeI(ii) > NumNodes Then
                MsgBox("node number not defined")
                GoTo 100
            End If
            ElNodeJ(ii) = lrng.Cells(6 + RowCtr, 5).Value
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

            ' ElDx and ElDy are unsigned projections; the signs are restored by the direction
            ' cases that follow.
            ElDx(ii) = Math.Abs(NodeX(ElNodeJ(ii)) - NodeX(ElNodeI(ii)))
            ElDy(ii) = Math.Abs(NodeY(ElNodeJ(ii)) - NodeY(ElNodeI(ii)))
            ElLen(ii) = (ElDx(ii) ^ 2 + ElDy(ii) ^ 2) ^ 0.5
            ' Two distinct node numbers that share coordinates give length 0 and are rejected
            ' here.
            If ElLen(ii) <= 0 Then
                MsgBox("element length must be > 0")
                GoTo 100
            End If

            ' The eight cases give the signed direction cosines of the line from node i to node j,
            ' the same values as (xj - xi)/L and (yj - yi)/L. Since zero length is excluded above,
            ' exactly one case applies. Example: i at (0,0) and j at (-3,4) give L = 5, cos = -0.6
            ' and sin = 0.8.
            If NodeX(ElNodeJ(ii)) > NodeX(ElNodeI(ii)) Then
                If NodeY(ElNodeJ(ii)) = NodeY(ElNodeI(ii)) Then
                    ElCos(ii) = 1
                    ElSin(ii) = 0
                End If
            End If
            If NodeX(ElNodeJ(ii)) > NodeX(ElNodeI(ii)) Then
                If NodeY(ElNodeJ(ii)) > NodeY(ElNodeI(ii)) Then
                    ElCos(ii) = ElDx(ii) / ElLen(ii)
                    ElSin(ii) = ElDy(ii) / ElLen(ii)
                End If
            End If
            If NodeX(ElNodeJ(ii)) = NodeX(ElNodeI(ii)) Then
                If NodeY(ElNodeJ(ii)) > NodeY(ElNodeI(ii)) Then
                    ElCos(ii) = 0
                    ElSin(ii) = 1
                End If
            End If
            If NodeX(ElNodeJ(ii)) < NodeX(ElNodeI(ii)) Then
                If NodeY(ElNodeJ(ii)) > NodeY(ElNodeI(ii)) Then
                    ElCos(ii) = -1 * ElDx(ii) / ElLen(ii)
                    ElSin(ii) = ElDy(ii) / ElLen(ii)
                End If
            End If
            If NodeX(ElNodeJ(ii)) < NodeX(ElNodeI(ii)) Then
                If NodeY(ElNodeJ(ii)) = NodeY(ElNodeI(ii)) Then
                    ElCos(ii) = -1
                    ElSin(ii) = 0
                End If
            End If
            If NodeX(ElNodeJ(ii)) < NodeX(ElNodeI(ii)) Then
                If NodeY(ElNodeJ(ii)) < NodeY(ElNodeI(ii)) Then
                    ElCos(ii) = -1 * ElDx(ii) / ElLen(ii)
                    ElSin(ii) = -1 * ElDy(ii) / ElLen(ii)
                End If
            End If
            If NodeX(ElNodeJ(ii)) = NodeX(ElNodeI(ii)) Then
                If NodeY(ElNodeJ(ii)) < NodeY(ElNodeI(ii)) Then
                    ElCos(ii) = 0
                    ElSin(ii) = -1
                End If
            End If
            If NodeX(ElNodeJ(ii)) > NodeX(ElNodeI(ii)) Then
                If NodeY(ElNodeJ(ii)) < NodeY(ElNodeI(ii)) Then
                    ElCos(ii) = ElDx(ii) / ElLen(ii)
                    ElSin(ii) = -1 * ElDy(ii) / ElLen(ii)
                End If
            End If
            RowCtr = RowCtr + 1
        Next

        '********************************************************************************
        '   retrieve and read in frame material modulus, area values and fiber distances
        '********************************************************************************
        RowCtr = 0
        SegCtr = 0
        For ii = 1 To NumElem
            ' A blank or zero end type defaults to 2. Only 1 and 2 are accepted for either end.
            If IsNothing(lrng.Cells(6 + RowCtr, 4).Value) Then
                NodeTypeI(ii) = 0
            Else
                NodeTypeI(ii) = lrng.Cells(6 + RowCtr, 4).Value
            End If
            If NodeTypeI(ii) = 0 Then
                NodeTypeI(ii) = 2
            End If
            If NodeTypeI(ii) <> 1 Then
                If NodeTypeI(ii) <> 2 Then
                    MsgBox("element i node type must be 1 or 2")
                    GoTo 100
                End If
            End If

            If IsNothing(lrng.Cells(6 + RowCtr, 6).Value) Then
                NodeTypeJ(ii) = 0
            Else
                NodeTypeJ(ii) = lrng.Cells(6 + RowCtr, 6).Value
            End If
            If NodeTypeJ(ii) = 0 Then
                NodeTypeJ(ii) = 2
            End If
            If NodeTypeJ(ii) = 0 And RowCtr > 0 Then
                NodeTypeJ(ii) = NodeTypeJ(ii - 1)
            End If
            If NodeTypeJ(ii) <> 1 Then
                If NodeTypeJ(ii) <> 2 Then
                    MsgBox("element j node type must be 1 or 2")
                    GoTo 100
                End If
            End If

            ' ElType encodes the pair of end types: 2-2 gives 1, 2-1 gives 2, 1-2 gives 3 and 1-1
            ' gives 4. In the stress stage an end of type 1 has zero moment and its rotation does
            ' not enter the curvature formulas.
            If NodeTypeI(ii) = 2 And NodeTypeJ(ii) = 2 Then
                ElType(ii) = 1
            End If
            If NodeTypeI(ii) = 2 And NodeTypeJ(ii) = 1 Then
                ElType(ii) = 2
            End If
            If NodeTypeI(ii) = 1 And NodeTypeJ(ii) = 2 Then
                ElType(ii) = 3
            End If
            If NodeTypeI(ii) = 1 And NodeTypeJ(ii) = 1 Then
                ElType(ii) = 4
            End If

            ' A blank or zero modulus on the first row stops the run. On later rows it repeats the
            ' previous element's value. Inertia, area and both fiber distances follow the same
            ' rule, so they can be entered once and left blank below.
            If IsNothing(lrng.Cells(6 + RowCtr, 7).Value) Then
                Modulus(ii) = 0
            Else
                Modulus(ii) = lrng.Cells(6 + RowCtr, 7).Value
            End If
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

            If IsNothing(lrng.Cells(6 + RowCtr, 8).Value) Then
                Inertia(ii) = 0
            Else
                Inertia(ii) = lrng.Cells(6 + RowCtr, 8).Value
            End If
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

            If IsNothing(lrng.Cells(6 + RowCtr, 9).Value) Then
                Area(ii) = 0
            Else
                Area(ii) = lrng.Cells(6 + RowCtr, 9).Value
            End If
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

            If IsNothing(lrng.Cells(6 + RowCtr, 11).Value) Then
                TopFiber(ii) = 0
            Else
                TopFiber(ii) = lrng.Cells(6 + RowCtr, 11).Value
            End If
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
            ' Section modulus for the (+) face; stresses later divide the moment by it. Example: I
            ' = 100 with a fiber distance of 5 gives 20.
            SecModTop(ii) = Inertia(ii) / TopFiber(ii)

            If IsNothing(lrng.Cells(6 + RowCtr, 12).Value) Then
                BotFiber(ii) = 0
            Else
                BotFiber(ii) = lrng.Cells(6 + RowCtr, 12).Value
            End If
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

            HasMass = 0
            ' Density has no carry-over, so every row needs its own positive value. With area also
            ' positive, Density*Area is always positive once past these checks, and HasMass
            ' becomes 1.
            If IsNothing(lrng.Cells(6 + RowCtr, 10).Value) Then
                Density(ii) = 0
            Else
                Density(ii) = lrng.Cells(6 + RowCtr, 10).Value
            End If
            If Density(ii) <= 0 Then
                MsgBox("Density must be > 0")
                GoTo 100
            End If
            If Density(ii) * Area(ii) > 0 Then
                HasMass = 1
            End If

            ' Self-weight enters as a downward line load of Density*Area at both ends of the
            ' element. DistXi and DistXj keep the zero they got from ReDim.
            DistYi(ii) = DistYi(ii) - Density(ii) * Area(ii)
            DistYj(ii) = DistYj(ii) - Density(ii) * Area(ii)
            ' Axial and bending rigidities are formed once per element and copied to each of its
            ' segments.
            EI(ii) = Modulus(ii) * Inertia(ii)
            EA(ii) = Area(ii) * Modulus(ii)

            ' Gradients of the line load per unit of projected length; equal end values make them
            ' zero. They let the nodal shares below follow a linear change from end i to end j.
            If HasMass = 1 Then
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

                ' Splits the element into ten equal segments, with nine generated nodes numbered
                ' upward from NodeCtr. Example: with 3 input nodes, the first element gets nodes 4
                ' to 12, and its segments run i-4, 4-5, …, 11-12, 12-j. The next element then
                ' starts at 13.
                For jj = 1 To 10
                    SegCtr = SegCtr + 1
                    ' SegDx and SegDy are signed tenths of the element's run, so the generated
                    ' coordinates step from node i toward node j.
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
                    SegDensity(SegCtr) = Density(ii)

                    ' The first segment starts at the element's real i node and creates the first
                    ' generated node as its j end.
                    If jj = 1 Then
                        SegNodeI(SegCtr) = ElNodeI(ii)
                        SegNodeJ(SegCtr) = NodeCtr + 1
                        NodeCtr = NodeCtr + 1
                        AllX(SegNodeI(SegCtr)) = NodeX(ElNodeI(ii))
                        AllY(SegNodeI(SegCtr)) = NodeY(ElNodeI(ii))
                        AllX(SegNodeJ(SegCtr)) = AllX(SegNodeI(SegCtr)) + SegDx(SegCtr)
                        AllY(SegNodeJ(SegCtr)) = AllY(SegNodeI(SegCtr)) + SegDy(SegCtr)
                        ' The value -0.123456789 is the marker that later counts are based on as a
                        ' free degree of freedom. Every segment node is marked free here. The node
                        ' loop further down replaces the marks of input nodes with the user's
                        ' restraints, so that loop has to run after this one.
                        FixX(SegNodeI(SegCtr)) = -0.123456789
                        FixY(SegNodeI(SegCtr)) = -0.123456789
                        FixR(SegNodeI(SegCtr)) = -0.123456789
                        ' Each end node takes half a segment's share of the line load (0.05 of the
                        ' projected length), and each interior node takes a full share (0.1).
                        ' Example: a horizontal length of 10 with Density*Area = 2 gives -1 at
                        ' each end and -2 at each of the nine interior nodes, -20 in total. The y
                        ' shares scale with ElDx, so a vertical element adds no y load here.
                        LoadX(SegNodeI(SegCtr)) = LoadX(SegNodeI(SegCtr)) + (DistXi(ii) - GradX * 0.025 * ElDy(ii)) * 0.05 * ElDy(ii)
                        LoadY(SegNodeI(SegCtr)) = LoadY(SegNodeI(SegCtr)) + (DistYi(ii) - GradY * 0.025 * ElDx(ii)) * 0.05 * ElDx(ii)
                        LoadM(SegNodeI(SegCtr)) = LoadM(SegNodeI(SegCtr)) + 0.08333333333333333 * DistXi(ii) * SegDy(SegCtr) ^ 2
                        LoadM(SegNodeJ(SegCtr)) = LoadM(SegNodeJ(SegCtr)) - 0.08333333333333333 * DistXi(ii) * SegDy(SegCtr) ^ 2
                        SpringX(SegNodeI(SegCtr)) = 0
                        SpringY(SegNodeI(SegCtr)) = 0
                        SpringR(SegNodeI(SegCtr)) = 0
                        ' The first segment inherits the element's i-end type: a type 1 end gives
                        ' segment type 3, and otherwise type 1.
                        If NodeTypeI(ii) = 2 Then
                            SegType(SegCtr) = 1
                        End If
                        If NodeTypeI(ii) = 1 Then
                            SegType(SegCtr) = 3
                        End If
                    End If

                    ' Interior segments join generated nodes only, so they are always type 1.
                    If jj > 1 And jj < 10 Then
                        SegNodeI(SegCtr) = NodeCtr
                        SegNodeJ(SegCtr) = NodeCtr + 1
                        NodeCtr = NodeCtr + 1
                        AllX(SegNodeI(SegCtr)) = AllX(SegNodeJ(SegCtr - 1))
                        AllY(SegNodeI(SegCtr)) = AllY(SegNodeJ(SegCtr - 1))
                        AllX(SegNodeJ(SegCtr)) = AllX(SegNodeI(SegCtr)) + SegDx(SegCtr)
                        AllY(SegNodeJ(SegCtr)) = AllY(SegNodeI(SegCtr)) + SegDy(SegCtr)
                        FixX(SegNodeI(SegCtr)) = -0.123456789
                        FixY(SegNodeI(SegCtr)) = -0.123456789
                        FixR(SegNodeI(SegCtr)) = -0.123456789
                        LoadX(SegNodeI(SegCtr)) = LoadX(SegNodeI(SegCtr)) + (DistXi(ii) - GradX * (jj / 10) * ElDy(ii)) * 0.1 * ElDy(ii)
                        LoadY(SegNodeI(SegCtr)) = LoadY(SegNodeI(SegCtr)) + (DistYi(ii) - GradY * (jj / 10) * ElDx(ii)) * 0.1 * ElDx(ii)
                        LoadM(SegNodeI(SegCtr)) = LoadM(SegNodeI(SegCtr)) + 0.08333333333333333 * DistXi(ii) * SegDy(SegCtr) ^ 2
                        LoadM(SegNodeJ(SegCtr)) = LoadM(SegNodeJ(SegCtr)) - 0.08333333333333333 * DistXi(ii) * SegDy(SegCtr) ^ 2
                        SpringX(SegNodeI(SegCtr)) = 0
                        SpringY(SegNodeI(SegCtr)) = 0
                        SpringR(SegNodeI(SegCtr)) = 0
                        SegType(SegCtr) = 1
                    End If

                    ' The last segment runs from the ninth generated node to the element's real j
                    ' node. It adds both the interior share of that generated node and the end
                    ' share of node j.
                    If jj = 10 Then
                        SegNodeI(SegCtr) = NodeCtr
                        SegNodeJ(SegCtr) = ElNodeJ(ii)
                        AllX(SegNodeI(SegCtr)) = AllX(SegNodeJ(SegCtr - 1))
                        AllY(SegNodeI(SegCtr)) = AllY(SegNodeJ(SegCtr - 1))
                        AllX(SegNodeJ(SegCtr)) = NodeX(ElNodeJ(ii))
                        AllY(SegNodeJ(SegCtr)) = NodeY(ElNodeJ(ii))
                        FixX(SegNodeI(SegCtr)) = -0.123456789
                        FixY(SegNodeI(SegCtr)) = -0.123456789
                        FixR(SegNodeI(SegCtr)) = -0.123456789
                        LoadX(SegNodeI(SegCtr)) = LoadX(SegNodeI(SegCtr)) + (DistXi(ii) - GradX * (jj / 10) * ElDy(ii)) * 0.1 * ElDy(ii)
                        LoadY(SegNodeI(SegCtr)) = LoadY(SegNodeI(SegCtr)) + (DistYi(ii) - GradY * (jj / 10) * ElDx(ii)) * 0.1 * ElDx(ii)
                        LoadM(SegNodeI(SegCtr)) = LoadM(SegNodeI(SegCtr)) + 0.08333333333333333 * DistXi(ii) * SegDy(SegCtr) ^ 2
                        LoadM(SegNodeJ(SegCtr)) = LoadM(SegNodeJ(SegCtr)) - 0.08333333333333333 * DistXi(ii) * SegDy(SegCtr) ^ 2
                        SpringX(SegNodeI(SegCtr)) = 0
                        SpringY(SegNodeI(SegCtr)) = 0
                        SpringR(SegNodeI(SegCtr)) = 0
                        FixX(SegNodeJ(SegCtr)) = -0.123456789
                        FixY(SegNodeJ(SegCtr)) = -0.123456789
                        FixR(SegNodeJ(SegCtr)) = -0.123456789
                        LoadX(SegNodeJ(SegCtr)) = LoadX(SegNodeJ(SegCtr)) + (DistXj(ii) + GradX * 0.025 * ElDy(ii)) * 0.05 * ElDy(ii)
                        LoadY(SegNodeJ(SegCtr)) = LoadY(SegNodeJ(SegCtr)) + (DistYj(ii) + GradY * 0.025 * ElDx(ii)) * 0.05 * ElDx(ii)
                        LoadM(SegNodeJ(SegCtr)) = 0
                        SpringX(SegNodeJ(SegCtr)) = 0
                        SpringY(SegNodeJ(SegCtr)) = 0
                        SpringR(SegNodeJ(SegCtr)) = 0
                        ' The last segment inherits the element's j-end type: a type 1 end gives
                        ' segment type 2, and otherwise type 1.
                        If NodeTypeJ(ii) = 2 Then
                            SegType(SegCtr) = 1
                        End If
                        If NodeTypeJ(ii) = 1 Then
                            SegType(SegCtr) = 2
                        End If
                    End If

                    ' FrameStiffness fills ElemK from this segment's EI, EA, length, direction
                    ' cosines and end type. The 36 lines after it add the 6 by 6 block into KAll
                    ' at rows and columns 3A-2..3A and 3B-2..3B. Example: NodeA = 2 and NodeB = 5
                    ' touch indices 4 to 6 and 13 to 15.
                    Call FrameStiffness(SegEI(SegCtr), SegEA(SegCtr), SegLen(SegCtr), SegCos(SegCtr), SegSin(SegCtr), SegType(SegCtr), ElemK)
                    NodeA = SegNodeI(SegCtr)
                    NodeB = SegNodeJ(SegCtr)
                    KAll(3 * NodeA - 2, 3 * NodeA - 2) = KAll(3 * NodeA - 2, 3 * NodeA - 2) + ElemK(1, 1)
                    KAll(3 * NodeA - 2, 3 * NodeA - 1) = KAll(3 * NodeA - 2, 3 * NodeA - 1) + ElemK(1, 2)
                    KAll(3 * NodeA - 2, 3 * NodeA) = KAll(3 * NodeA - 2, 3 * NodeA) + ElemK(1, 3)
                    KAll(3 * NodeA - 2, 3 * NodeB - 2) = KAll(3 * NodeA - 2, 3 * NodeB - 2) + ElemK(1, 4)
                    KAll(3 * NodeA - 2, 3 * NodeB - 1) = KAll(3 * NodeA - 2, 3 * NodeB - 1) + ElemK(1, 5)
                    KAll(3 * NodeA - 2, 3 * NodeB) = KAll(3 * NodeA - 2, 3 * NodeB) + ElemK(1, 6)
                    KAll(3 * NodeA - 1, 3 * NodeA - 2) = KAll(3 * NodeA - 1, 3 * NodeA - 2) + ElemK(2, 1)
                    KAll(3 * NodeA - 1, 3 * NodeA - 1) = KAll(3 * NodeA - 1, 3 * NodeA - 1) + ElemK(2, 2)
                    KAll(3 * NodeA - 1, 3 * NodeA) = KAll(3 * NodeA - 1, 3 * NodeA) + ElemK(2, 3)
                    KAll(3 * NodeA - 1, 3 * NodeB - 2) = KAll(3 * NodeA - 1, 3 * NodeB - 2) + ElemK(2, 4)
                    KAll(3 * NodeA - 1, 3 * NodeB - 1) = KAll(3 * NodeA - 1, 3 * NodeB - 1) + ElemK(2, 5)
                    KAll(3 * NodeA - 1, 3 * NodeB) = KAll(3 * NodeA - 1, 3 * NodeB) + ElemK(2, 6)
                    KAll(3 * NodeA, 3 * NodeA - 2) = KAll(3 * NodeA, 3 * NodeA - 2) + ElemK(3, 1)
                    KAll(3 * NodeA, 3 * NodeA - 1) = KAll(3 * NodeA, 3 * NodeA - 1) + ElemK(3, 2)
                    KAll(3 * NodeA, 3 * NodeA) = KAll(3 * NodeA, 3 * NodeA) + ElemK(3, 3)
                    KAll(3 * NodeA, 3 * NodeB - 2) = KAll(3 * NodeA, 3 * NodeB - 2) + ElemK(3, 4)
                    KAll(3 * NodeA, 3 * NodeB - 1) = KAll(3 * NodeA, 3 * NodeB - 1) + ElemK(3, 5)
                    KAll(3 * NodeA, 3 * NodeB) = KAll(3 * NodeA, 3 * NodeB) + ElemK(3, 6)
                    KAll(3 * NodeB - 2, 3 * NodeA - 2) = KAll(3 * NodeB - 2, 3 * NodeA - 2) + ElemK(4, 1)
                    KAll(3 * NodeB - 2, 3 * NodeA - 1) = KAll(3 * NodeB - 2, 3 * NodeA - 1) + ElemK(4, 2)
                    KAll(3 * NodeB - 2, 3 * NodeA) = KAll(3 * NodeB - 2, 3 * NodeA) + ElemK(4, 3)
                    KAll(3 * NodeB - 2, 3 * NodeB - 2) = KAll(3 * NodeB - 2, 3 * NodeB - 2) + ElemK(4, 4)
                    KAll(3 * NodeB - 2, 3 * NodeB - 1) = KAll(3 * NodeB - 2, 3 * NodeB - 1) + ElemK(4, 5)
                    KAll(3 * NodeB - 2, 3 * NodeB) = KAll(3 * NodeB - 2, 3 * NodeB) + ElemK(4, 6)
                    KAll(3 * NodeB - 1, 3 * NodeA - 2) = KAll(3 * NodeB - 1, 3 * NodeA - 2) + ElemK(5, 1)
                    KAll(3 * NodeB - 1, 3 * NodeA - 1) = KAll(3 * NodeB - 1, 3 * NodeA - 1) + ElemK(5, 2)
                    KAll(3 * NodeB - 1, 3 * NodeA) = KAll(3 * NodeB - 1, 3 * NodeA) + ElemK(5, 3)
                    KAll(3 * NodeB - 1, 3 * NodeB - 2) = KAll(3 * NodeB - 1, 3 * NodeB - 2) + ElemK(5, 4)
                    KAll(3 * NodeB - 1, 3 * NodeB - 1) = KAll(3 * NodeB - 1, 3 * NodeB - 1) + ElemK(5, 5)
                    KAll(3 * NodeB - 1, 3 * NodeB) = KAll(3 * NodeB - 1, 3 * NodeB) + ElemK(5, 6)
                    KAll(3 * NodeB, 3 * NodeA - 2) = KAll(3 * NodeB, 3 * NodeA - 2) + ElemK(6, 1)
                    KAll(3 * NodeB, 3 * NodeA - 1) = KAll(3 * NodeB, 3 * NodeA - 1) + ElemK(6, 2)
                    KAll(3 * NodeB, 3 * NodeA) = KAll(3 * NodeB, 3 * NodeA) + ElemK(6, 3)
                    KAll(3 * NodeB, 3 * NodeB - 2) = KAll(3 * NodeB, 3 * NodeB - 2) + ElemK(6, 4)
                    KAll(3 * NodeB, 3 * NodeB - 1) = KAll(3 * NodeB, 3 * NodeB - 1) + ElemK(6, 5)
                    KAll(3 * NodeB, 3 * NodeB) = KAll(3 * NodeB, 3 * NodeB) + ElemK(6, 6)
                Next jj
            End If

            ' An element without mass stays a single segment between its own nodes. It keeps the
            ' element's end-type code and is assembled into KAll the same way.
            If HasMass = 0 Then
                SegCtr = SegCtr + 1
                SegLen(SegCtr) = ElLen(ii)
                SegDx(SegCtr) = ElDx(ii)
                SegDy(SegCtr) = ElDy(ii)
                SegArea(SegCtr) = Area(ii)
                SegEI(SegCtr) = EI(ii)
                SegEA(SegCtr) = EA(ii)
                SegCos(SegCtr) = ElCos(ii)
                SegSin(SegCtr) = ElSin(ii)
                SegSecModTop(SegCtr) = SecModTop(ii)
                SegSecModBot(SegCtr) = SecModBot(ii)
                SegNodeI(SegCtr) = ElNodeI(ii)
                SegNodeJ(SegCtr) = ElNodeJ(ii)
                SegType(SegCtr) = ElType(ii)
                AllX(SegNodeI(SegCtr)) = NodeX(ElNodeI(ii))
                AllY(SegNodeI(SegCtr)) = NodeY(ElNodeI(ii))
                AllX(SegNodeJ(SegCtr)) = NodeX(ElNodeJ(ii))
                AllY(SegNodeJ(SegCtr)) = NodeY(ElNodeJ(ii))

                Call FrameStiffness(SegEI(SegCtr), SegEA(SegCtr), SegLen(SegCtr), SegCos(SegCtr), SegSin(SegCtr), SegType(SegCtr), ElemK)
                NodeA = SegNodeI(SegCtr)
                NodeB = SegNodeJ(SegCtr)
                KAll(3 * NodeA - 2, 3 * NodeA - 2) = KAll(3 * NodeA - 2, 3 * NodeA - 2) + ElemK(1, 1)
                KAll(3 * NodeA - 2, 3 * NodeA - 1) = KAll(3 * NodeA - 2, 3 * NodeA - 1) + ElemK(1, 2)
                KAll(3 * NodeA - 2, 3 * NodeA) = KAll(3 * NodeA - 2, 3 * NodeA) + ElemK(1, 3)
                KAll(3 * NodeA - 2, 3 * NodeB - 2) = KAll(3 * NodeA - 2, 3 * NodeB - 2) + ElemK(1, 4)
                KAll(3 * NodeA - 2, 3 * NodeB - 1) = KAll(3 * NodeA - 2, 3 * NodeB - 1) + ElemK(1, 5)
                KAll(3 * NodeA - 2, 3 * NodeB) = KAll(3 * NodeA - 2, 3 * NodeB) + ElemK(1, 6)
                KAll(3 * NodeA - 1, 3 * NodeA - 2) = KAll(3 * NodeA - 1, 3 * NodeA - 2) + ElemK(2, 1)
                KAll(3 * NodeA - 1, 3 * NodeA - 1) = KAll(3 * NodeA - 1, 3 * NodeA - 1) + ElemK(2, 2)
                KAll(3 * NodeA - 1, 3 * NodeA) = KAll(3 * NodeA - 1, 3 * NodeA) + ElemK(2, 3)
                KAll(3 * NodeA - 1, 3 * NodeB - 2) = KAll(3 * NodeA - 1, 3 * NodeB - 2) + ElemK(2, 4)
                KAll(3 * NodeA - 1, 3 * NodeB - 1) = KAll(3 * NodeA - 1, 3 * NodeB - 1) + ElemK(2, 5)
                KAll(3 * NodeA - 1, 3 * NodeB) = KAll(3 * NodeA - 1, 3 * NodeB) + ElemK(2, 6)
                KAll(3 * NodeA, 3 * NodeA - 2) = KAll(3 * NodeA, 3 * NodeA - 2) + ElemK(3, 1)
                KAll(3 * NodeA, 3 * NodeA - 1) = KAll(3 * NodeA, 3 * NodeA - 1) + ElemK(3, 2)
                KAll(3 * NodeA, 3 * NodeA) = KAll(3 * NodeA, 3 * NodeA) + ElemK(3, 3)
                KAll(3 * NodeA, 3 * NodeB - 2) = KAll(3 * NodeA, 3 * NodeB - 2) + ElemK(3, 4)
                KAll(3 * NodeA, 3 * NodeB - 1) = KAll(3 * NodeA, 3 * NodeB - 1) + ElemK(3, 5)
                KAll(3 * NodeA, 3 * NodeB) = KAll(3 * NodeA, 3 * NodeB) + ElemK(3, 6)
                KAll(3 * NodeB - 2, 3 * NodeA - 2) = KAll(3 * NodeB - 2, 3 * NodeA - 2) + ElemK(4, 1)
                KAll(3 * NodeB - 2, 3 * NodeA - 1) = KAll(3 * NodeB - 2, 3 * NodeA - 1) + ElemK(4, 2)
                KAll(3 * NodeB - 2, 3 * NodeA) = KAll(3 * NodeB - 2, 3 * NodeA) + ElemK(4, 3)
                KAll(3 * NodeB - 2, 3 * NodeB - 2) = KAll(3 * NodeB - 2, 3 * NodeB - 2) + ElemK(4, 4)
                KAll(3 * NodeB - 2, 3 * NodeB - 1) = KAll(3 * NodeB - 2, 3 * NodeB - 1) + ElemK(4, 5)
                KAll(3 * NodeB - 2, 3 * NodeB) = KAll(3 * NodeB - 2, 3 * NodeB) + ElemK(4, 6)
                KAll(3 * NodeB - 1, 3 * NodeA - 2) = KAll(3 * NodeB - 1, 3 * NodeA - 2) + ElemK(5, 1)
                KAll(3 * NodeB - 1, 3 * NodeA - 1) = KAll(3 * NodeB - 1, 3 * NodeA - 1) + ElemK(5, 2)
                KAll(3 * NodeB - 1, 3 * NodeA) = KAll(3 * NodeB - 1, 3 * NodeA) + ElemK(5, 3)
                KAll(3 * NodeB - 1, 3 * NodeB - 2) = KAll(3 * NodeB - 1, 3 * NodeB - 2) + ElemK(5, 4)
                KAll(3 * NodeB - 1, 3 * NodeB - 1) = KAll(3 * NodeB - 1, 3 * NodeB - 1) + ElemK(5, 5)
                KAll(3 * NodeB - 1, 3 * NodeB) = KAll(3 * NodeB - 1, 3 * NodeB) + ElemK(5, 6)
                KAll(3 * NodeB, 3 * NodeA - 2) = KAll(3 * NodeB, 3 * NodeA - 2) + ElemK(6, 1)
                KAll(3 * NodeB, 3 * NodeA - 1) = KAll(3 * NodeB, 3 * NodeA - 1) + ElemK(6, 2)
                KAll(3 * NodeB, 3 * NodeA) = KAll(3 * NodeB, 3 * NodeA) + ElemK(6, 3)
                KAll(3 * NodeB, 3 * NodeB - 2) = KAll(3 * NodeB, 3 * NodeB - 2) + ElemK(6, 4)
                KAll(3 * NodeB, 3 * NodeB - 1) = KAll(3 * NodeB, 3 * NodeB - 1) + ElemK(6, 5)
                KAll(3 * NodeB, 3 * NodeB) = KAll(3 * NodeB, 3 * NodeB) + ElemK(6, 6)
            End If
            RowCtr = RowCtr + 1
        Next

        For ii = 1 To 9
            ProgressForm.ProgressBar1.PerformStep()
        Next ii
        System.Windows.Forms.Application.DoEvents()
        If ProgressForm.CheckBox1.Checked = True Then
            GoTo 100
        End If

        '********************************************************************************
        '   retrieve node restraints, loads, springs and concentrated weights
        '********************************************************************************
        ii = 0
        ' Reads input node n's restraints, loads, springs and weight from row 36 + n. This has to
        ' follow segment generation, because it overwrites the free marks set there.
        RowCtr = 0
        For ii = 1 To NumNodes
            ' Any content in a restraint column fixes that direction (value 0); a blank leaves the
            ' free marker. Because text was erased at the start, only a number in the cell fixes
            ' it.
            If IsNothing(lrng.Cells(37 + RowCtr, 5).Value) Then
                FixX(ii) = -0.123456789
            Else
                FixX(ii) = 0
            End If

            If IsNothing(lrng.Cells(37 + RowCtr, 6).Value) Then
                FixY(ii) = -0.123456789
            Else
                FixY(ii) = 0
            End If

            If IsNothing(lrng.Cells(37 + RowCtr, 7).Value) Then
                FixR(ii) = -0.123456789
            Else
                FixR(ii) = 0
            End If

            ' User loads are added on top of the self-weight shares already collected at this
            ' node.
            If IsNothing(lrng.Cells(37 + RowCtr, 8).Value) Then
                LoadX(ii) = LoadX(ii) + 0
            Else
                LoadX(ii) = LoadX(ii) + lrng.Cells(37 + RowCtr, 8).Value
            End If

            If IsNothing(lrng.Cells(37 + RowCtr, 9).Value) Then
                LoadY(ii) = LoadY(ii) + 0
            Else
                LoadY(ii) = LoadY(ii) + lrng.Cells(37 + RowCtr, 9).Value
            End If

            If IsNothing(lrng.Cells(37 + RowCtr, 10).Value) Then
                LoadM(ii) = 0
            Else
                LoadM(ii) = 0
            End If

            ' Springs must be zero or positive. They are added to the node's diagonal stiffness
            ' after this loop.
            If IsNothing(lrng.Cells(37 + RowCtr, 11).Value) Then
                SpringX(ii) = 0
            Else
                SpringX(ii) = lrng.Cells(37 + RowCtr, 11).Value
            End If
            If SpringX(ii) < 0 Then
                MsgBox("Spring value must be >= 0")
                GoTo 100
            End If

            If IsNothing(lrng.Cells(37 + RowCtr, 12).Value) Then
                SpringY(ii) = 0
            Else
                SpringY(ii) = lrng.Cells(37 + RowCtr, 12).Value
            End If
            If SpringY(ii) < 0 Then
                MsgBox("Spring value must be >= 0")
                GoTo 100
            End If

            If IsNothing(lrng.Cells(37 + RowCtr, 13).Value) Then
                SpringR(ii) = 0
            Else
                SpringR(ii) = lrng.Cells(37 + RowCtr, 13).Value
            End If
            If SpringR(ii) < 0 Then
                MsgBox("Spring value must be >= 0")
                GoTo 100
            End If

            ' The concentrated weight must not be negative; it is turned into translational mass
            ' below.
            If IsNothing(lrng.Cells(37 + RowCtr, 14).Value) Then
                NodeWeight(ii) = 0
            Else
                NodeWeight(ii) = lrng.Cells(37 + RowCtr, 14).Value
            End If
            If lrng.Cells(37 + RowCtr, 14).Value < 0 Then
                MsgBox("Concentrated weight value must be >= 0")
                GoTo 100
            End If
            RowCtr = RowCtr + 1
        Next

        ' Springs act as grounded stiffness on a node's own x, y and rotation diagonal terms.
        ' Generated nodes carry zero springs.
        For ii = 1 To NumAllNodes
            KAll(3 * ii - 2, 3 * ii - 2) = KAll(3 * ii - 2, 3 * ii - 2) + SpringX(ii)
            KAll(3 * ii - 1, 3 * ii - 1) = KAll(3 * ii - 1, 3 * ii - 1) + SpringY(ii)
            KAll(3 * ii, 3 * ii) = KAll(3 * ii, 3 * ii) + SpringR(ii)
        Next

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ReDim MassAll(3 * NumAllNodes, 3 * NumAllNodes)
        For ii = 1 To 2 * NumAllNodes
            For nn = 1 To 2 * NumAllNodes
                MassAll(ii, nn) = 0
            Next nn
        Next ii

        ' Text in I3 is erased so that the cell reads as empty. An empty cell converts to 0, and
        ' the positive check then stops the run.
        If IsNumeric(lrng.Cells(3, 9).Value) = False Then
            lrng.Cells(3, 9).ClearContents()
        End If

        Grav = lrng.Cells(3, 9).Value

        If Grav <= 0 Then
            Msg = "Positive gravitational constant required."
            Style = MsgBoxStyle.OkOnly
            Title = "2D Frame"
            Response = MsgBox(Msg, Style, Title)
            GoTo 100
        End If

        ' Lumped mass: each segment's weight, Density*Area*Length divided by g, is split equally
        ' between its two end nodes, on x and y only, so rotations carry no mass. Example: density
        ' 10, area 2, length 0.5 and g = 10 put 0.5 on each end.
        For sg = 1 To NumSeg
            NodeA = SegNodeI(sg)
            NodeB = SegNodeJ(sg)
            MassInc = SegDensity(sg) * SegArea(sg) * SegLen(sg) / (2 * Grav)
            MassAll(3 * NodeA - 2, 3 * NodeA - 2) = MassAll(3 * NodeA - 2, 3 * NodeA - 2) + MassInc
            MassAll(3 * NodeA - 1, 3 * NodeA - 1) = MassAll(3 * NodeA - 1, 3 * NodeA - 1) + MassInc
            MassAll(3 * NodeB - 2, 3 * NodeB - 2) = MassAll(3 * NodeB - 2, 3 * NodeB - 2) + MassInc
            MassAll(3 * NodeB - 1, 3 * NodeB - 1) = MassAll(3 * NodeB - 1, 3 * NodeB - 1) + MassInc
        Next

        ' A concentrated weight divided by g adds to the node's x and y mass.
        For ii = 1 To NumAllNodes
            MassAll(3 * ii - 2, 3 * ii - 2) = MassAll(3 * ii - 2, 3 * ii - 2) + NodeWeight(ii) / Grav
            MassAll(3 * ii - 1, 3 * ii - 1) = MassAll(3 * ii - 1, 3 * ii - 1) + NodeWeight(ii) / Grav
        Next

        ' KCol permutes the columns, then KOrd permutes the rows, so translations come first
        ' (2n-1, 2n) and rotations last (2N+n); the mass matrix follows the same path. Example
        ' with N = 21: node 5's x, y and rotation move from 13, 14, 15 to 9, 10 and 47.
        ReDim KCol(3 * NumAllNodes, 3 * NumAllNodes)
        ReDim MassCol(3 * NumAllNodes, 3 * NumAllNodes)
        ReDim KOrd(3 * NumAllNodes, 3 * NumAllNodes)
        ReDim MassOrd(3 * NumAllNodes, 3 * NumAllNodes)

        For ii = 1 To NumAllNodes
            For nn = 1 To 3 * NumAllNodes
                KCol(nn, 2 * ii - 1) = KAll(nn, 3 * ii - 2)
                KCol(nn, 2 * ii) = KAll(nn, 3 * ii - 1)
                MassCol(nn, 2 * ii - 1) = MassAll(nn, 3 * ii - 2)
                MassCol(nn, 2 * ii) = MassAll(nn, 3 * ii - 1)
            Next nn
        Next ii

        For ii = 1 To NumAllNodes
            For nn = 1 To 3 * NumAllNodes
                KCol(nn, 2 * NumAllNodes + ii) = KAll(nn, 3 * ii)
                MassCol(nn, 2 * NumAllNodes + ii) = MassAll(nn, 3 * ii)
            Next nn
        Next ii

        For ii = 1 To NumAllNodes
            For nn = 1 To 3 * NumAllNodes
                KOrd(2 * ii - 1, nn) = KCol(3 * ii - 2, nn)
                KOrd(2 * ii, nn) = KCol(3 * ii - 1, nn)
                MassOrd(2 * ii - 1, nn) = MassCol(3 * ii - 2, nn)
                MassOrd(2 * ii, nn) = MassCol(3 * ii - 1, nn)
            Next nn
        Next ii

        For ii = 1 To NumAllNodes
            For nn = 1 To 3 * NumAllNodes
                KOrd(2 * NumAllNodes + ii, nn) = KCol(3 * ii, nn)
                MassOrd(2 * NumAllNodes + ii, nn) = MassCol(3 * ii, nn)
            Next nn
        Next ii

        '============================================================================
        ReDim RestrAll(3 * NumAllNodes)
        ReDim DofVal(3 * NumAllNodes)
        ReDim LoadAll(3 * NumAllNodes)
        ReDim LoadOrd(3 * NumAllNodes)

        ' Every node copies its loads here; the restraints copied for the generated nodes are
        ' set free just below.
        For ii = 1 To NumAllNodes
            RestrAll(3 * ii - 2) = FixX(ii)
            RestrAll(3 * ii - 1) = FixY(ii)
            RestrAll(3 * ii) = FixR(ii)
            LoadAll(3 * ii - 2) = LoadX(ii)
            LoadAll(3 * ii - 1) = LoadY(ii)
        Next

        For ii = 3 * NumNodes + 1 To 3 * NumAllNodes
            RestrAll(ii) = -0.123456789
        Next

        ' DofVal carries the restraint markers in the reordered layout. Rotational load entries
        ' are set to zero, so only x and y loads reach the modal load vector.
        For ii = 1 To NumAllNodes
            DofVal(2 * ii - 1) = RestrAll(3 * ii - 2)
            DofVal(2 * ii) = RestrAll(3 * ii - 1)
            DofVal(2 * NumAllNodes + ii) = RestrAll(3 * ii)
            LoadOrd(2 * ii - 1) = LoadAll(3 * ii - 2)
            LoadOrd(2 * ii) = LoadAll(3 * ii - 1)
            LoadOrd(2 * NumAllNodes + ii) = 0
        Next

        ' NumFree counts the degrees of freedom still holding the free marker, which sets the size
        ' of the reduced system.
        NumFree = 0
        For ii = 1 To 3 * NumAllNodes
            If DofVal(ii) = -0.123456789 Then
                NumFree = NumFree + 1
            End If
        Next

        ReDim KRed(NumFree, NumFree)
        ReDim MassRed(NumFree, NumFree)
        ReDim LoadRed(NumFree)

        ' Copies the rows and columns of free degrees of freedom in their reordered sequence. The
        ' reduced system therefore keeps every free translation ahead of every free rotation.
        jj = 0
        For ii = 1 To 3 * NumAllNodes
            If DofVal(ii) = -0.123456789 Then
                jj = jj + 1
                LoadRed(jj) = LoadOrd(ii)
                pp = 0
                For nn = 1 To 3 * NumAllNodes
                    If DofVal(nn) = -0.123456789 Then
                        pp = pp + 1
                        KRed(jj, pp) = KOrd(ii, nn)
                        MassRed(jj, pp) = MassOrd(ii, nn)
                    End If
                Next nn
            End If
        Next ii

        '=============================================================================
        MassDof = 0
        For ii = 1 To NumFree
            If MassRed(ii, ii) <> 0 Then
                MassDof = MassDof + 1
            End If
        Next

        ReDim LoadTrim(MassDof)
        For ii = 1 To MassDof
            LoadTrim(ii) = LoadRed(ii)
        Next

        ' Splits the reduced stiffness into a mass block (m) and a massless block (s) for static
        ' condensation.
        ReDim MassCond(MassDof, MassDof)
        ReDim Kmm(MassDof, MassDof)
        ReDim Kms(MassDof, NumFree - MassDof)
        ReDim Ksm(NumFree - MassDof, MassDof)
        ReDim Kss(NumFree - MassDof, NumFree - MassDof)

        For ii = 1 To MassDof
            MassCond(ii, ii) = MassRed(ii, ii)
        Next

        For ii = 1 To MassDof
            For nn = 1 To MassDof
                Kmm(ii, nn) = KRed(ii, nn)
            Next
        Next

        For ii = 1 To MassDof
            For nn = 1 + MassDof To NumFree
                Kms(ii, nn - MassDof) = KRed(ii, nn)
            Next
        Next

        For ii = 1 + MassDof To NumFree
            For nn = 1 To MassDof
                Ksm(ii - MassDof, nn) = KRed(ii, nn)
            Next
        Next

        For ii = 1 + MassDof To NumFree
            For nn = 1 + MassDof To NumFree
                Kss(ii - MassDof, nn - MassDof) = KRed(ii, nn)
            Next
        Next

        SlaveDim = NumFree - MassDof

        ReDim KssInv(NumFree - MassDof, NumFree - MassDof)

        ' KssInv receives the inverse of the massless block, of size SlaveDim.
        Call InverseMatrix1(SlaveDim, Kss, KssInv)

        ReDim KmsKssInv(MassDof, NumFree - MassDof)

        ' KmsKssInv starts at zero from ReDim, so the triple loop accumulates the product Kms
        ' times KssInv directly.
        For ii = 1 To MassDof
            For nn = 1 To NumFree - MassDof
                For xx = 1 To NumFree - MassDof
                    KmsKssInv(ii, nn) = KmsKssInv(ii, nn) + Kms(ii, xx) * KssInv(xx, nn)
                Next
            Next
        Next

        ReDim KCond(MassDof, MassDof)

        For ii = 1 To MassDof
            For nn = 1 To MassDof
                For xx = 1 To NumFree - MassDof
                    KCond(ii, nn) = KCond(ii, nn) + KmsKssInv(ii, xx) * Ksm(xx, nn)
                Next
            Next
        Next

        ReDim KCondObj(MassDof, MassDof)

        ' The condensed stiffness is Kmm - Kms·Kss⁻¹·Ksm. It folds the static equilibrium of the
        ' massless degrees of freedom into the mass set, so the eigenproblem involves only degrees
        ' that carry inertia.
        For ii = 1 To MassDof
            For nn = 1 To MassDof
                KCondObj(ii, nn) = Kmm(ii, nn) - KCond(ii, nn)
            Next
        Next

        For ii = 1 To 10
            ProgressForm.ProgressBar1.PerformStep()
        Next ii
        System.Windows.Forms.Application.DoEvents()
        If ProgressForm.CheckBox1.Checked = True Then
            GoTo 100
        End If

        '*****************************************
        '   natural frequencies and mode shapes
        '*****************************************
        ReDim Freq(5)
        ReDim ModeShapes(MassDof, 5)
        NumModes = 5
        ReDim KCopy(MassDof, MassDof)
        ReDim MassCopy(MassDof, MassDof)

        ' The copies are taken before the Eigen call. The modal products below read KCopy and
        ' MassCopy, not the arrays handed to Eigen.
        For ii = 0 To MassDof
            For nn = 0 To MassDof
                KCopy(ii, nn) = KCondObj(ii, nn)
            Next
        Next

        For ii = 0 To MassDof
            For nn = 0 To MassDof
                MassCopy(ii, nn) = MassCond(ii, nn)
            Next
        Next

        Call Eigen(NumModes, MassDof, KCondObj, MassCond, Freq, ModeShapes)

        ' Frequency ii goes to row 68, column 4 + 2·ii, which is columns F, H, J, L and N.
        For ii = 1 To 5
            lrng.Cells(68, 4 + 2 * ii).Value = Freq(ii)
        Next

        ' Check boxes 3 to 7 of the dialog pick modes 1 to 5. With none ticked, NumSel becomes 5
        ' and all five modes are kept.
        ReDim ModeFlag(5)
        NumSel = 0
        If ModeForm.CheckBox3.Checked = True Then
            ModeFlag(1) = 1
            NumSel = NumSel + 1
        Else
            ModeFlag(1) = 0
        End If
        If ModeForm.CheckBox4.Checked = True Then
            ModeFlag(2) = 1
            NumSel = NumSel + 1
        Else
            ModeFlag(2) = 0
        End If
        If ModeForm.CheckBox5.Checked = True Then
            ModeFlag(3) = 1
            NumSel = NumSel + 1
        Else
            ModeFlag(3) = 0
        End If
        If ModeForm.CheckBox6.Checked = True Then
            ModeFlag(4) = 1
            NumSel = NumSel + 1
        Else
            ModeFlag(4) = 0
        End If
        If ModeForm.CheckBox7.Checked = True Then
            ModeFlag(5) = 1
            NumSel = NumSel + 1
        Else
            ModeFlag(5) = 0
        End If
        If NumSel < 1 Then
            NumSel = 5
        End If

        ReDim ModeSel(MassDof, NumSel)
        jj = 0
        ' Packs the chosen modes to the front, keeping their order. Example: ticking modes 2 and 4
        ' gives NumSel = 2, Freq(1) equal to the old Freq(2) and Freq(2) equal to the old Freq(4),
        ' and their shapes move with them.
        For ii = 1 To 5
            If ModeFlag(ii) = 1 Or NumSel = 5 Then
                jj = jj + 1
                Freq(jj) = Freq(ii)
                For nn = 1 To MassDof
                    ModeSel(nn, jj) = ModeShapes(nn, ii)
                Next
            End If
        Next

        ReDim ModeShapes(MassDof, NumSel)
        For ii = 1 To NumSel
            For nn = 1 To MassDof
                ModeShapes(nn, ii) = ModeSel(nn, ii)
            Next
        Next

        ReDim ModeShapesT(NumSel, MassDof)
        ReDim ModalK(NumSel, NumSel)
        ReDim KPhi(MassDof, NumSel)
        ReDim ModalM(NumSel, NumSel)
        ReDim MassPhi(MassDof, NumSel)

        ' NumFree is borrowed as the inner index of these products, so its free-degree count is
        ' lost from here on. It is recounted before the stress stage. KPhi is the condensed
        ' stiffness times the selected shapes.
        For ii = 1 To MassDof
            For nn = 1 To NumSel
                For NumFree = 1 To MassDof
                    KPhi(ii, nn) = KPhi(ii, nn) + KCopy(ii, NumFree) * ModeShapes(NumFree, nn)
                Next
            Next
        Next

        For ii = 1 To MassDof
            For nn = 1 To NumSel
                ModeShapesT(nn, ii) = ModeShapes(ii, nn)
            Next
        Next

        ' ModalK is Φᵀ·K·Φ for the selected shapes.
        For ii = 1 To NumSel
            For nn = 1 To NumSel
                For NumFree = 1 To MassDof
                    ModalK(ii, nn) = ModalK(ii, nn) + ModeShapesT(ii, NumFree) * KPhi(NumFree, nn)
                Next
            Next
        Next

        For ii = 1 To MassDof
            For nn = 1 To NumSel
                For NumFree = 1 To MassDof
                    MassPhi(ii, nn) = MassPhi(ii, nn) + MassCopy(ii, NumFree) * ModeShapes(NumFree, nn)
                Next
            Next
        Next

        ' ModalM is Φᵀ·M·Φ. Its diagonal is the modal mass that ModalF is divided by below.
        For ii = 1 To NumSel
            For nn = 1 To NumSel
                For NumFree = 1 To MassDof
                    ModalM(ii, nn) = ModalM(ii, nn) + ModeShapesT(ii, NumFree) * MassPhi(NumFree, nn)
                Next
            Next
        Next

        ' The spatial load pattern on the mass degrees of freedom is the leading MassDof entries
        ' of LoadRed, matching the partition used for condensation.
        ReDim LoadModal(MassDof)
        For ii = 1 To MassDof
            LoadModal(ii) = LoadRed(ii)
        Next

        '*****************************************
        '   force time history
        '*****************************************
        NumForce = 0
        ' The force table sits in rows from 78 down, with time in column B and force in column C.
        ' It is counted until the first blank time cell.
        Do While Not IsNothing(lrng.Cells(78 + NumForce, 2).Value)
            NumForce = NumForce + 1
        Loop

        If NumForce < 2 Then
            MsgBox("At least 2 transient time load steps must be input.")
            GoTo 100
        End If

        ReDim ForceVal(NumForce)
        ReDim TimeVal(NumForce)
        ' Times may repeat but may not decrease. A repeated time describes a jump in the force.
        For ii = 1 To NumForce
            TimeVal(ii) = lrng.Cells(77 + ii, 2).Value
            If ii >= 2 Then
                If TimeVal(ii) < TimeVal(ii - 1) Then
                    Msg = "Monotonically increasing time steps required."
                    Style = MsgBoxStyle.OkOnly
                    Title = "Time History Loaded Frame"
                    Response = MsgBox(Msg, Style, Title)
                    GoTo 100
                End If
            End If
            ForceVal(ii) = lrng.Cells(77 + ii, 3).Value
        Next

        MinTimeInc = TimeVal(NumForce) - TimeVal(1)
        ' The smallest gap between consecutive input times, leaving out the zero gap of two
        ' equal times (a jump in the force). It feeds only the default step.
        For ii = 1 To NumForce - 1
            If TimeVal(ii + 1) > TimeVal(ii) And MinTimeInc > TimeVal(ii + 1) - TimeVal(ii) Then
                MinTimeInc = TimeVal(ii + 1) - TimeVal(ii)
            End If
        Next

        ' Projects the load pattern onto each selected mode and divides by that mode's modal mass.
        ' RungeKutta receives this together with the time function ForceHist.
        ReDim ModalF(MassDof)
        For ii = 1 To NumSel
            For NumFree = 1 To MassDof
                ModalF(ii) = ModalF(ii) + ModeShapesT(ii, NumFree) * LoadModal(NumFree)
            Next
        Next

        For ii = 1 To NumSel
            ModalF(ii) = ModalF(ii) / ModalM(ii, ii)
        Next

        ' The damping ratio comes from O3; a blank cell means no damping.
        If IsNothing(lrng.Cells(3, 15).Value) Then
            DampRatio = 0
        Else
            DampRatio = lrng.Cells(3, 15).Value
        End If

        If DampRatio < 0 Then
            Msg = "The modal damping ratio must be >= 0.0."
            Style = MsgBoxStyle.OkOnly
            Title = "Time History Loaded Frame"
            Response = MsgBox(Msg, Style, Title)
            GoTo 100
        End If

        ' Each entry in row ii among the selected modes is set to 2·ζ·ωi, with ωi = 6.28318·fi
        ' (about 2π·fi). Example: ζ = 0.05 at 2 Hz gives about 1.257. The fixed 5 by 5 size fits
        ' because NumSel never exceeds 5.
        ReDim DampMat(5, 5)
        For ii = 1 To NumSel
            For nn = 1 To NumSel
                DampMat(ii, nn) = 2 * DampRatio * Freq(ii) * 6.28318
            Next
        Next

        ' Screen updating is on while K3 and L3 are read and written back, and off again for the
        ' bulk output.
        ExcelApp.ScreenUpdating = True

        ' A blank or zero K3 selects a tenth of the smallest input time gap, capped at a tenth of
        ' the period of the last selected mode. Example: gaps of 0.1 and 0.4 give 0.01, and a last
        ' selected mode of 20 Hz caps that at 0.005. Since zero takes this branch, the check
        ' further down rejects only negative entries.
        If IsNothing(lrng.Cells(3, 11).Value) Or lrng.Cells(3, 11).Value = 0 Then
            DelT = MinTimeInc / 10
            If DelT > 0.1 / Freq(NumSel) Then
                DelT = 0.1 / Freq(NumSel)
            End If
            lrng.Cells(3, 11).Value = DelT
        Else
            DelT = lrng.Cells(3, 11).Value
            lrng.Cells(3, 11).Value = DelT
            If DelT < 0 Then
                Msg = "The time step must be >= 0.0."
                Style = MsgBoxStyle.OkOnly
                Title = "Time History Loaded Frame"
                Response = MsgBox(Msg, Style, Title)
                GoTo 100
            End If
        End If

        If IsNothing(lrng.Cells(3, 12).Value) Or lrng.Cells(3, 12).Value = 0 Then
            ' The default length is five periods of the first mode in use, but at least twice the
            ' last force time. Example: 2 Hz gives 2.5 s; a last force time of 0.5 needs only
            ' 1.0, so 2.5 stands.
            TotalTime = 5 * (1 / Freq(1))
            If TotalTime < 2 * TimeVal(NumForce) Then
                TotalTime = 2 * TimeVal(NumForce)
            End If
            lrng.Cells(3, 12).Value = TotalTime
        Else
            TotalTime = lrng.Cells(3, 12).Value
            lrng.Cells(3, 12).Value = TotalTime
            ' A user-entered total time must be strictly greater than the step.
            If TotalTime <= DelT Then
                Msg = "The total time must be >= the incremental time step."
                Style = MsgBoxStyle.OkOnly
                Title = "Time History Loaded Frame"
                Response = MsgBox(Msg, Style, Title)
                GoTo 100
            End If
        End If

        ExcelApp.ScreenUpdating = False

        For ii = 1 To 10
            ProgressForm.ProgressBar1.PerformStep()
        Next ii
        System.Windows.Forms.Application.DoEvents()
        If ProgressForm.CheckBox1.Checked = True Then
            GoTo 100
        End If

        ' CInt rounds to the nearest integer, so the last sample time may differ slightly from the
        ' total time. Example: 2.5 s with a step of 0.005 gives 500 steps and 501 samples from
        ' time 0.
        NumSteps = CInt(TotalTime / DelT)
        ReDim ForceHist(NumSteps)
        ' Starting at -DelT makes the first sample land at time 0.
        TimeNow = -DelT
        For ii = 0 To NumSteps
            TimeNow = TimeNow + DelT
            ' After the last input time, the force is zero.
            If TimeNow > TimeVal(NumForce) Then
                ForceHist(ii) = 0
            End If
            If TimeNow <= TimeVal(NumForce) Then
                ' Finds the first input time at or after TimeNow and interpolates from the
                ' previous point. Example: times 0, 0.1, 0.5 with forces 0, 1, 0 give 0.5 at t =
                ' 0.3. With two equal input times, the search stops at the first of them, so the
                ' division never meets their zero gap.
                nn = 1
                Do Until TimeNow <= TimeVal(nn)
                    nn = nn + 1
                    If nn > NumForce Then
                        MsgBox("j > number of force time steps")
                    End If
                Loop
                If nn = 1 Then
                    ForceHist(ii) = ForceVal(1)
                End If
                If nn > 1 Then
                    ForceHist(ii) = ForceVal(nn - 1) + (TimeNow - TimeVal(nn - 1)) * (ForceVal(nn) - ForceVal(nn - 1)) / (TimeVal(nn) - TimeVal(nn - 1))
                End If
            End If
        Next

        ' Unit modal mass is used because ModalF has already been divided by the modal mass.
        ' OmegaSq holds (2π·f)² on its diagonal.
        ReDim IdentMat(NumSel, NumSel)
        ReDim OmegaSq(NumSel, NumSel)
        For ii = 1 To NumSel
            IdentMat(ii, ii) = 1
            OmegaSq(ii, ii) = (Freq(ii) * 6.28318) ^ 2
        Next

        ReDim ModalCoord(NumSel, NumSteps)
        ' RungeKutta receives the modal matrices, the step, ModalF and the force history. Its
        ' output in ModalCoord(mode, step) is read below as modal coordinates for steps 0 to
        ' NumSteps.
        Call RungeKutta(NumSel, DelT, IdentMat, DampMat, OmegaSq, ModalF, NumSteps, ForceHist, ModalCoord)

        NumSteps = CInt(TotalTime / DelT)
        ' The output stride in steps is read from M3. Zero, blank or negative values mean every
        ' step.
        OutInc = lrng.Cells(3, 13).Value
        If OutInc <= 0 Then
            OutInc = 1
        End If

        ' Estimates the rows the result table will need. Example: 500 steps, stride 1 and 10
        ' elements give 55000 with no prompt, while 12 elements give 66000 and ask whether to go
        ' on.
        NumLines = CInt(1 / OutInc * NumSteps * 11 * NumElem)
        If NumLines > 65000 Then
            Msg = "The total number of output lines = " & NumLines & vbCrLf & vbCrLf & "The number of output lines = number of frame segments x 11 x 1/output steps x Total Time / del T" & vbCrLf & vbCrLf & "The limit for Excel 2003 is 65000 and for Excel 2007 1,000,000." & vbCrLf & vbCrLf & "The number can be reduced by reducing the solution time or increasing the output step value." & vbCrLf & vbCrLf & "Do you want to continue?"
            Style = MsgBoxStyle.YesNo
            Title = "2D Frame"
            Response = MsgBox(Msg, Style, Title)
            If Response = MsgBoxResult.Yes Then
                ExcelApp.ScreenUpdating = True
                ExcelApp.ScreenUpdating = False
            End If
            If Response = MsgBoxResult.No Then
                GoTo 100
            End If
        End If

        ' The displacement of each mass degree of freedom at each step is the sum over the
        ' selected modes of shape times modal coordinate. The peaks start at 0, so MaxDisp is
        ' never below 0 and MinDisp never above it. The time, step and reduced index of each peak
        ' are kept.
        ReDim ModalDisp(MassDof, NumSteps)
        ReDim DispHist(2 * NumAllNodes, NumSteps)
        ReDim TimeArr(NumSteps)
        ReDim ZeroVec(MassDof)
        TimeNow = -DelT
        MaxDisp = 0
        MinDisp = 0
        For ii = 0 To NumSteps
            TimeNow = TimeNow + DelT
            TimeArr(ii) = TimeNow
            For DofCtr = 1 To MassDof
                For mq = 1 To NumSel
                    ModalDisp(DofCtr, ii) = ModalDisp(DofCtr, ii) + ModeShapes(DofCtr, mq) * ModalCoord(mq, ii)
                Next
                If MaxDisp < ModalDisp(DofCtr, ii) Then
                    MaxDisp = ModalDisp(DofCtr, ii)
                    MaxDispTime = TimeNow
                    MaxDispStep = ii
                    MaxDispBase = ZeroVec(DofCtr)
                    MaxDofIndex = DofCtr
                End If
                If MinDisp > ModalDisp(DofCtr, ii) Then
                    MinDisp = ModalDisp(DofCtr, ii)
                    MinDispTime = TimeNow
                    MinDispStep = ii
                    MinDispBase = ZeroVec(DofCtr)
                    MinDofIndex = DofCtr
                End If
            Next
        Next

        ' Spreads the mass-degree displacements back onto the 2N translational slots in order: the
        ' p-th free translation takes ModalDisp(p), and restrained slots get 0. DofVal still holds
        ' the restraint markers at this point.
        For ii = 0 To NumSteps
            pp = 0
            For nn = 1 To 2 * NumAllNodes
                If DofVal(nn) <> -0.123456789 Then
                    DispHist(nn, ii) = 0
                Else
                    pp = pp + 1
                    DispHist(nn, ii) = ModalDisp(pp, ii)
                End If
            Next
        Next

        ' DofNode maps each translational slot back to its node number, for locating the
        ' displacement peaks.
        ReDim DofNode(2 * NumAllNodes)
        For ii = 1 To NumAllNodes
            DofNode(2 * ii - 1) = ii
            DofNode(2 * ii) = ii
        Next

        ' Walks the free translational slots in order until it reaches the peak's reduced index.
        ' Example: with node 1 fully fixed, slot 3 (node 2, x) is reduced index 1, so a peak at
        ' index 1 reports node 2.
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

        ' Writes the peak displacement values with the coordinates of the node they occur at, and
        ' their times. If no displacement was positive, MaxNode stays 0 and the coordinates come
        ' from the idle index 0, which holds 0.
        lrng.Cells(73, 5).Value = MaxDisp
        lrng.Cells(73, 6).Value = AllX(MaxNode)
        lrng.Cells(73, 7).Value = AllY(MaxNode)
        lrng.Cells(73, 8).Value = MaxDispTime
        lrng.Cells(74, 5).Value = MinDisp
        lrng.Cells(74, 6).Value = AllX(MinNode)
        lrng.Cells(74, 7).Value = AllY(MinNode)
        lrng.Cells(74, 8).Value = MinDispTime

        For ii = 1 To 10
            ProgressForm.ProgressBar1.PerformStep()
        Next ii
        System.Windows.Forms.Application.DoEvents()
        If ProgressForm.CheckBox1.Checked = True Then
            GoTo 100
        End If

        ' Measures the previous result table by walking right along row 78 from column E and down
        ' column F. It then clears from E78 to one row and one column past what was found.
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

        NumRows = NumElem * 11
        ReDim ElSpare(NumElem)

        ' Loading one step's translations into DofVal overwrites their restraint markers. The
        ' count below therefore sees only rotation slots that still hold the free marker, and
        ' NumFree becomes the number of free rotations.
        For NodeA = 1 To 2 * NumAllNodes
            DofVal(NodeA) = DispHist(NodeA, 1)
        Next

        NumFree = 0
        For nn = 1 To 3 * NumAllNodes
            If DofVal(nn) = -0.123456789 Then
                NumFree = NumFree + 1
            End If
        Next

        ' RestrCopy keeps this layout; its rotation entries are copied back before every output
        ' step.
        ReDim RestrCopy(3 * NumAllNodes)
        For ii = 1 To 3 * NumAllNodes
            RestrCopy(ii) = DofVal(ii)
        Next

        ' KRed becomes the free-rotation block of the reordered stiffness, and KInv its inverse.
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
            ProgressForm.ProgressBar1.PerformStep()
        Next ii
        System.Windows.Forms.Application.DoEvents()
        If ProgressForm.CheckBox1.Checked = True Then
            GoTo 100
        End If

        '*****************************************
        '   segment results for each output time
        '*****************************************
        RowCtr = 0
        OutStep = -1
        For ii = 0 To NumSteps Step OutInc
            OutStep = OutStep + 1

            ' The bar gets 10 steps as the output passes each fifth of the run, with a cancel
            ' check at each one. A stage fires only if ii actually crosses its threshold.
            If ii > NumSteps / 5 And ProgStage = 0 Then
                ProgStage = 1
                For pgi = 1 To 10
                    ProgressForm.ProgressBar1.PerformStep()
                Next
                System.Windows.Forms.Application.DoEvents()
                If ProgressForm.CheckBox1.Checked = True Then
                    GoTo 100
                End If
            End If
            If ii > 2 * NumSteps / 5 And ProgStage = 1 Then
                ProgStage = 2
                For pgi = 1 To 10
                    ProgressForm.ProgressBar1.PerformStep()
                Next
                System.Windows.Forms.Application.DoEvents()
                If ProgressForm.CheckBox1.Checked = True Then
                    GoTo 100
                End If
            End If
            If ii > 3 * NumSteps / 5 And ProgStage = 2 Then
                ProgStage = 3
                For pgi = 1 To 10
                    ProgressForm.ProgressBar1.PerformStep()
                Next
                System.Windows.Forms.Application.DoEvents()
                If ProgressForm.CheckBox1.Checked = True Then
                    GoTo 100
                End If
            End If
            If ii > 4 * NumSteps / 5 And ProgStage = 3 Then
                ProgStage = 4
                For pgi = 1 To 10
                    ProgressForm.ProgressBar1.PerformStep()
                Next
                System.Windows.Forms.Application.DoEvents()
                If ProgressForm.CheckBox1.Checked = True Then
                    GoTo 100
                End If
            End If

            ' Each output step occupies 11·NumElem rows. Its time goes in column E of the first of
            ' them. Example: 2 elements and the second output step put the time in row 78 + 22 =
            ' 100.
            lrng.Cells(78 + 11 * NumElem * OutStep, 5).Value = ii * DelT

            ' Translations come from this step's displacements, while rotation slots are reset to
            ' their restraint markers. This makes every step start from the same rotation layout.
            For NodeA = 1 To 2 * NumAllNodes
                DofVal(NodeA) = DispHist(NodeA, ii)
            Next
            For NodeA = 2 * NumAllNodes + 1 To 3 * NumAllNodes
                DofVal(NodeA) = RestrCopy(NodeA)
            Next

            ' ModalFrameStress receives the full reordered stiffness, the inverse of its
            ' free-rotation block and DofVal. The code after it reads DofVal(2N + node) as that
            ' node's rotation.
            Call ModalFrameStress(NumAllNodes, NumFree, KOrd, KInv, DofVal)

            For pp = 1 To 3 * NumAllNodes
                LoadOrd(pp) = 0
                For nn = 1 To 3 * NumAllNodes
                    LoadOrd(pp) = LoadOrd(pp) + KOrd(pp, nn) * DofVal(nn)
                Next
            Next

            ' Walks each element's ten segments in the order they were created, so SegCtr lines up
            ' with the subdivision. Each segment writes one row for its i end, and the tenth also
            ' writes a row for the element's j end, giving eleven rows per element.
            SegCtr = 0
            For jj = 1 To NumElem
                For kk = 1 To 10
                    RowCtr = RowCtr + 1
                    SegCtr = SegCtr + 1
                    NodeC = SegNodeI(SegCtr)
                    PosX = AllX(NodeC)
                    PosY = AllY(NodeC)
                    SegL = SegLen(SegCtr)
                    SegDxL = SegDx(SegCtr)
                    SegDyL = SegDy(SegCtr)
                    SmTop = SegSecModTop(SegCtr)
                    SmBot = SegSecModBot(SegCtr)

                    ' Rotates the global x,y displacements of both ends into the segment's axial
                    ' and transverse directions.
                    AxI = SegCos(SegCtr) * DofVal(2 * SegNodeI(SegCtr) - 1) + SegSin(SegCtr) * DofVal(2 * SegNodeI(SegCtr))
                    AxJ = SegCos(SegCtr) * DofVal(2 * SegNodeJ(SegCtr) - 1) + SegSin(SegCtr) * DofVal(2 * SegNodeJ(SegCtr))
                    TrI = -SegSin(SegCtr) * DofVal(2 * SegNodeI(SegCtr) - 1) + SegCos(SegCtr) * DofVal(2 * SegNodeI(SegCtr))
                    TrJ = -SegSin(SegCtr) * DofVal(2 * SegNodeJ(SegCtr) - 1) + SegCos(SegCtr) * DofVal(2 * SegNodeJ(SegCtr))
                    RotI = DofVal(2 * NumAllNodes + SegNodeI(SegCtr))
                    RotJ = DofVal(2 * NumAllNodes + SegNodeJ(SegCtr))

                    ' The transverse deflection is taken as a cubic from the i end. CurvA is its
                    ' curvature at x = 0 and CurvB the constant rate of change of curvature, both
                    ' found from end translations and rotations. Example: L = 2, no translations,
                    ' rotations 0.01 and -0.01 give CurvB = 0 and CurvA = -0.01, a uniform moment
                    ' with no shear.
                    If SegType(SegCtr) = 1 Then
                        CurvB = 12 / SegL ^ 3 * (TrI - TrJ + 0.5 * RotI * SegL + 0.5 * RotJ * SegL)
                        CurvA = (RotJ - RotI) / SegL - 0.5 * CurvB * SegL
                        Slope0 = RotI
                        Defl0 = TrI
                    End If
                    ' With a type 1 j end, the moment at x = L is zero (CurvA = -CurvB·L), and
                    ' only the i-end rotation is used.
                    If SegType(SegCtr) = 2 Then
                        CurvB = 3 * (TrI - TrJ + RotI * SegL) / SegL ^ 3
                        CurvA = -CurvB * SegL
                        Slope0 = RotI
                        Defl0 = TrI
                    End If
                    ' With a type 1 i end, the curvature at x = 0 is zero and only the j-end
                    ' rotation is used.
                    If SegType(SegCtr) = 3 Then
                        CurvB = 3 * (TrI - TrJ + RotJ * SegL) / SegL ^ 3
                        CurvA = 0
                        Slope0 = RotJ - 0.5 * CurvB * SegL ^ 2
                        Defl0 = TrI
                    End If
                    ' With both ends type 1, curvature and its gradient are zero, so the segment
                    ' carries only axial force.
                    If SegType(SegCtr) = 4 Then
                        CurvB = 0
                        CurvA = 0
                        Slope0 = (TrJ - TrI) / SegL
                        Defl0 = TrI
                    End If

                    ' Elongation gives a negative axial force after the sign flip. Example: end
                    ' displacements 0 and 0.001 with EA = 1000 and L = 1 give -1.
                    AxialF = (AxJ - AxI) * SegEA(SegCtr) / SegL
                    AxialF = -1 * AxialF
                    PosL = 0
                    ' Moment and shear at the i end, from the curvature terms times EI. The shear
                    ' is constant along the segment.
                    MomentOut = (CurvA + CurvB * PosL) * SegEI(SegCtr)
                    ShearOut = CurvB * SegEI(SegCtr)
                    AxialOut = AxialF
                    ' Example: axial force -1, area 2, moment 10, top modulus 20 and bottom
                    ' modulus 25 give 0 on the (+) face and -0.9 on the (-) face.
                    StressPlus = AxialF / SegArea(SegCtr) + MomentOut / SmTop
                    StressMinus = AxialF / SegArea(SegCtr) - 1 * MomentOut / SmBot
                    ' The displacement columns show the node's global translations, not the
                    ' rotated local ones.
                    DelX = DofVal(2 * SegNodeI(SegCtr) - 1)
                    DelY = DofVal(2 * SegNodeI(SegCtr))

                    lrng.Cells(77 + RowCtr, 6).Value = jj
                    lrng.Cells(77 + RowCtr, 7).Value = PosX
                    lrng.Cells(77 + RowCtr, 8).Value = PosY
                    lrng.Cells(77 + RowCtr, 9).Value = DelX
                    lrng.Cells(77 + RowCtr, 10).Value = DelY
                    lrng.Cells(77 + RowCtr, 11).Value = MomentOut
                    lrng.Cells(77 + RowCtr, 12).Value = ShearOut
                    lrng.Cells(77 + RowCtr, 13).Value = AxialOut
                    lrng.Cells(77 + RowCtr, 14).Value = StressPlus
                    lrng.Cells(77 + RowCtr, 15).Value = StressMinus

                    ' Each result column gets its own fill colour so the quantities are easy to
                    ' tell apart.
                    lrng.Cells(77 + RowCtr, 9).Interior.ColorIndex = 43
                    lrng.Cells(77 + RowCtr, 10).Interior.ColorIndex = 43
                    lrng.Cells(77 + RowCtr, 11).Interior.ColorIndex = 4
                    lrng.Cells(77 + RowCtr, 12).Interior.ColorIndex = 44
                    lrng.Cells(77 + RowCtr, 13).Interior.ColorIndex = 26
                    lrng.Cells(77 + RowCtr, 14).Interior.ColorIndex = 8
                    lrng.Cells(77 + RowCtr, 15).Interior.ColorIndex = 42

                    ' At step 0, both extremes are overwritten by every segment's (+) stress. They
                    ' leave step 0 holding the last segment-start row's value, and comparisons
                    ' begin with step 1.
                    If ii = 0 Then
                        MaxStress = StressPlus
                        MinStress = StressPlus
                    End If

                    ' Any face stress beyond the current extreme replaces it, along with the
                    ' step's time and the position of the segment's i end.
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

                    ' The tenth segment also reports the element's j end. It evaluates the same
                    ' cubic at PosL = L and writes that row below the segment row.
                    If kk = 10 Then
                        RowCtr = RowCtr + 1
                        NodeC = SegNodeJ(SegCtr)
                        PosX = AllX(NodeC)
                        PosY = AllY(NodeC)
                        PosL = SegL
                        MomentOut = (CurvA + CurvB * PosL) * SegEI(SegCtr)
                        ShearOut = CurvB * SegEI(SegCtr)
                        AxialOut = AxialF
                        StressPlus = AxialF / SegArea(SegCtr) + MomentOut / SmTop
                        StressMinus = AxialF / SegArea(SegCtr) - 1 * MomentOut / SmBot
                        DelX = DofVal(2 * SegNodeJ(SegCtr) - 1)
                        DelY = DofVal(2 * SegNodeJ(SegCtr))

                        lrng.Cells(77 + RowCtr, 6).Value = jj
                        lrng.Cells(77 + RowCtr, 7).Value = PosX
                        lrng.Cells(77 + RowCtr, 8).Value = PosY
                        lrng.Cells(77 + RowCtr, 9).Value = DelX
                        lrng.Cells(77 + RowCtr, 10).Value = DelY
                        lrng.Cells(77 + RowCtr, 11).Value = MomentOut
                        lrng.Cells(77 + RowCtr, 12).Value = ShearOut
                        lrng.Cells(77 + RowCtr, 13).Value = AxialOut
                        lrng.Cells(77 + RowCtr, 14).Value = StressPlus
                        lrng.Cells(77 + RowCtr, 15).Value = StressMinus

                        lrng.Cells(77 + RowCtr, 9).Interior.ColorIndex = 43
                        lrng.Cells(77 + RowCtr, 10).Interior.ColorIndex = 43
                        lrng.Cells(77 + RowCtr, 11).Interior.ColorIndex = 4
                        lrng.Cells(77 + RowCtr, 12).Interior.ColorIndex = 44
                        lrng.Cells(77 + RowCtr, 13).Interior.ColorIndex = 26
                        lrng.Cells(77 + RowCtr, 14).Interior.ColorIndex = 8
                        lrng.Cells(77 + RowCtr, 15).Interior.ColorIndex = 42

                        ' j-end rows join the extreme search only from step 1 on, like the segment
                        ' rows.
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
                    End If
                Next kk
            Next jj
        Next ii

        For ii = 1 To 10
            ProgressForm.ProgressBar1.PerformStep()
        Next ii

        ' Writes the stress extremes with their times and positions into rows 71 and 72.
        lrng.Cells(71, 5).Value = MaxStress
        lrng.Cells(72, 5).Value = MinStress
        lrng.Cells(71, 8).Value = MaxStressTime
        lrng.Cells(72, 8).Value = MinStressTime
        lrng.Cells(71, 6).Value = MaxStressX
        lrng.Cells(71, 7).Value = MaxStressY
        lrng.Cells(72, 6).Value = MinStressX
        lrng.Cells(72, 7).Value = MinStressY

        ' Re-shades columns E to H for every result row written. That ends at row 77 +
        ' 11·NumElem·(OutStep + 1).
        For ii = 1 To 4
            For nn = 1 To 11 * NumElem * (OutStep + 1)
                lrng.Cells(77 + nn, 4 + ii).Interior.ColorIndex = 15
            Next
        Next

        ExcelApp.ScreenUpdating = True

        ProgressForm.Close()
        Msg = "2D Frame Time History Excitation Solution Complete"
        Style = MsgBoxStyle.OkOnly
        Title = "Modal 2D Frame"
        Response = MsgBox(Msg, Style, Title)

100:
        ' Common exit for completion, cancel and validation failures; screen updating is
        ' restored and the progress form closed on every path that reaches it.
        ExcelApp.ScreenUpdating = True
        ' A form that was never created is skipped, so early validation exits pass through here
        ' without error.
        If Not ProgressForm Is Nothing Then ProgressForm.Close()
        If Not ModeForm Is Nothing Then ModeForm.Dispose()
        Exit Sub

' Reached for runtime errors raised outside the chart deletions.
Errhandler:
        ' Closes both forms before the message box so that they do not stay open behind it.
        If Not ProgressForm Is Nothing Then ProgressForm.Close()
        If Not ModeForm Is Nothing Then ModeForm.Dispose()
        Msg = "Input Error"
        Style = MsgBoxStyle.Critical
        Title = "2D Frame"
        Response = MsgBox(Msg, Style, Title)
        ExcelApp.ScreenUpdating = True
    End Sub

End Class
