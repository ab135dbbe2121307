' Animates the deflected shape of a 2D frame as an Excel scatter chart built from the model and
' results already on the active worksheet. The single routine first gets a mode number from a
' dialog when the sheet is modal. It then reads and checks member and node data, finds the
' coordinate extents and the largest deflection for scaling, and creates and places the chart.
' Finally it redraws members, reference marks, spring icons and weight squares frame by frame
' until the run ends or the control form's checkbox is cleared. Everything depends on fixed cell
' positions: B3 names the module, members start at row 6, nodes at row 37, and results at row 68,
' 70 or 78.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports AddinExpress.MSO
Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Math

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Rereads every value from the sheet on each call, so nothing is cached between runs.
    ''' Validation failures, the stop checkbox and normal completion all leave through label 100,
    ''' which closes the control form and disposes the mode dialog.
    ''' </summary>
    Private Sub AnimateFrame()
        '***********************************************************************
        'This subroutine animates the 2D frame deflection shape.
        '***********************************************************************
        Dim mode As Integer
        Dim chartHeight As Integer
        Dim chartWidth As Integer
        ' rSupportCount, xSupportCount and zSupportCount are never assigned in this routine, so
        ' they add zero wherever they appear in a series index.
        Dim rSupportCount As Integer
        ' baseSeries is never assigned here either, so it stays zero and member k is drawn as
        ' chart series k.
        Dim baseSeries As Integer
        Dim xSupportCount As Integer
        Dim zSupportCount As Integer
        Dim defX As Double
        Dim defZ As Double
        Dim maxDef As Double
        Dim span As Double
        Dim minDef As Double
        Dim steps As Integer
        Dim cycles As Integer
        Dim startRow As Integer
        Dim stepSize As Integer
        Dim supportCount As Integer
        Dim px As Double
        Dim pz As Double
        Dim avgEI As Double
        Dim springAvg As Double
        Dim targetCol As Integer
        Dim chartRight As Double
        Dim colRight As Double
        Dim cnt As Integer
        Dim xSpringCount As Integer
        Dim zSpringCount As Integer
        Dim rSpringCount As Integer
        Dim elemSeries As Integer
        Dim weightCount As Integer
        Dim iconSize As Double
        Dim ux As Double
        Dim uz As Double
        Dim idx As Integer
        Dim cycle As Integer
        Dim stepIdx As Integer
        Dim chartLeft As Double
        ' ratio, cycles, stepSize and steps are Integers, so assigning a Double quotient rounds to
        ' the nearest whole number (ties to even) rather than truncating. The worked numbers
        ' further down depend on this rounding.
        Dim ratio As Integer
        Dim maxWeight As Double
        Dim absDef As Double
        Dim maxEI As Double
        Dim springMax As Double
        Dim maxX As Double
        Dim maxZ As Double
        Dim minEI As Double
        Dim springMin As Double
        Dim minX As Double
        Dim minZ As Double
        Dim errText As String
        Dim chartObjs As Excel.ChartObjects
        Dim chartObj As Excel.ChartObject
        Dim freqRatio As Integer
        Dim frameChart As Excel.Chart
        Dim errResult As MsgBoxResult
        Dim r As Excel.Range
        Dim pointCount As Integer
        Dim sheetName As String
        Dim errStyle As MsgBoxStyle
        Dim flag As Integer
        ' modeForm is shown modally to pick a mode. controlForm is shown modeless during the
        ' animation, and its CheckBox1 is polled once per frame.
        Dim modeForm As FrameCharts3
        Dim controlForm As FrameCharts4
        Dim errTitle As String
        Dim nodeCount As Integer
        Dim totalDof As Integer
        Dim numNodes As Integer
        Dim numElements As Integer
        Dim xVals() As Double
        Dim yVals() As Double
        Dim axisX As Excel.Axis
        Dim axisY As Excel.Axis
        Dim pt As Integer

        Dim Sheet1 As Excel.Worksheet
        ' r is anchored at A1, so r.Cells.Item(row, col) addresses absolute sheet cells and r(1,
        ' idx) is the row-1 cell of column idx.
        Sheet1 = ExcelApp.ActiveSheet
        r = Sheet1.Range("A1")
        modeForm = New FrameCharts3
        controlForm = New FrameCharts4
        ' Modal results need a mode number from the dialog. CheckBox6 acts as the go-ahead,
        ' and leaving it unchecked exits without drawing. Later boxes override earlier ones,
        ' so with several checked the highest mode wins; with none checked, nothing is drawn.
        If CStr(r.Cells.Item(3, 2).Value) = "Modal 2D Frame Module" Then
            ' ShowDialog blocks until the dialog closes, so the checkboxes below read the user's
            ' final choices.
            modeForm.ShowDialog()
            If modeForm.CheckBox6.Checked <> True Then
                GoTo 100
            End If
            If modeForm.CheckBox1.Checked = True Then mode = 1
            If modeForm.CheckBox2.Checked = True Then mode = 2
            If modeForm.CheckBox3.Checked = True Then mode = 3
            If modeForm.CheckBox4.Checked = True Then mode = 4
            If modeForm.CheckBox5.Checked = True Then mode = 5
            If mode = 0 Then GoTo 100
        End If
        ' Until the On Error Resume Next further down, any runtime error, such as text in a
        ' numeric cell, jumps to label 200 and shows the Input Error box. After that switch,
        ' errors are skipped silently and execution carries on with the next statement.
        On Error GoTo 200 'takes care of any bad input or output specification data inputs
        sheetName = Sheet1.Name
        '======================================================================================================
        'find number of members
        '======================================================================================================
        cnt = 0
        ' Counts consecutive member rows from row 6 that have a value in column C, stopping after
        ' 30. A row's flag becomes 9 when any of columns M to P is nonzero, otherwise when column
        ' J is nonzero. supportCount adds 1 + flag per row, so three plain rows and one flagged
        ' row give 3 + 10 = 13.
        Do While IsNothing(r.Cells.Item(6 + cnt, 3).Value) = False
            For idx = 13 To 16
                If IsNothing(r.Cells.Item(6 + cnt, idx).Value) = True Or r.Cells.Item(6 + cnt, idx).Value = 0 Then
                    flag = 0
                Else
                    flag = 9
                    ' Leaves the M–P scan at the first nonzero cell and skips the column J check,
                    ' because flag is already 9.
                    GoTo 11
                End If
            Next idx
            For idx = 10 To 10
                If IsNothing(r.Cells.Item(6 + cnt, idx).Value) = True Or r.Cells.Item(6 + cnt, idx).Value = 0 Then
                    flag = 0
                Else
                    flag = 9
                    Exit For
                End If
            Next idx
11:             cnt = cnt + 1
            supportCount = supportCount + 1 + flag
            ' Stopping at 30 keeps cnt at most 30, so the caps just below never change it; all
            ' element arrays are sized from this count.
            If cnt = 30 Then
                Exit Do
            End If
        Loop
        If cnt > 30 Then
            cnt = 30
        End If
        numElements = cnt
        If numElements > 30 Then
            numElements = 30
        End If
        '======================================================================================================
        'find number of nodes
        '======================================================================================================
        'there is a safety counter to prevent an endless loop
        cnt = 0
        idx = 0
        ' Node rows start at row 37, column C. Counting stops at the first blank cell or after 30
        ' rows, and idx rises in step with cnt as a second limit.
        Do Until IsNothing(r.Cells.Item(37 + cnt, 3).Value) = True Or idx = 30
            cnt = cnt + 1
            idx = idx + 1
            If cnt > 30 Then
                cnt = 30
                Exit Do
            End If
        Loop
        numNodes = cnt
        nodeCount = numNodes
        ' Each flagged member row added 9 beyond its 1, so supportCount - numElements is nine
        ' times the number of flagged rows. For example, 5 nodes and one flagged row give totalDof
        ' = 14.
        totalDof = numNodes + (supportCount - numElements)
        ' The arrays are dimensioned from 0 but filled from index 1, so node and member numbers
        ' read from the sheet index them directly; slot 0 stays zero.
        Dim nodeX(0 To numNodes) As Double 'node x coordinate
        Dim nodeZ(0 To numNodes) As Double 'node z coordinate
        Dim nodeI(0 To numElements) As Integer 'node i number
        Dim nodeJ(0 To numElements) As Integer 'node j number
        Dim area(0 To numElements) As Double 'element area
        Dim inertia(0 To numElements) As Double 'element moment of inertia
        Dim lcos(0 To numElements) As Double 'element local cosine
        Dim mcos(0 To numElements) As Double 'element local cosine
        Dim elemLength(0 To numElements) As Double 'element length
        Dim dx(0 To numElements) As Double 'element local x2-x1
        Dim dz(0 To numElements) As Double 'element local z2-z1
        Dim modulus(0 To numElements) As Double 'element modulus
        Dim stiffEI(0 To numElements) As Double
        Dim stiffEA(0 To numElements) As Double
        'data acquisition
        cnt = 0
        ' Node k takes its x from column C and its z from column D of row 36 + k.
        For idx = 1 To numNodes
            nodeX(idx) = r.Cells.Item(37 + cnt, 3).Value
            nodeZ(idx) = r.Cells.Item(37 + cnt, 4).Value
            cnt = cnt + 1
        Next
        'array stores the element nodal data
        cnt = 0
        For idx = 1 To numElements
            ' Column C of a member row is node i and column E is node j. Each must lie in
            ' 1..numNodes and the two must differ; otherwise a message is shown and the routine
            ' exits through label 100 without drawing.
            nodeI(idx) = r.Cells.Item(6 + cnt, 3).Value
            If nodeI(idx) <= 0 Then
                MsgBox("node number i must be > 0")
                GoTo 100
            End If
            If nodeI(idx) > numNodes Then
                MsgBox("node number not defined")
                GoTo 100
            End If
            nodeJ(idx) = r.Cells.Item(6 + cnt, 5).Value
            If nodeJ(idx) <= 0 Then
                MsgBox("node number j must be > 0")
                GoTo 100
            End If
            If nodeJ(idx) > numNodes Then
                MsgBox("node number not defined")
                GoTo 100
            End If
            If nodeI(idx) = nodeJ(idx) Then
                MsgBox("node number i must be different then node number j for an element")
                GoTo 100
            End If
            ' dx and dz are absolute differences, so the length is never negative, and zero only
            ' when both end nodes share coordinates. Example: nodes at (0,0) and (3,4) give length
            ' 5.
            dx(idx) = Abs(nodeX(nodeJ(idx)) - nodeX(nodeI(idx)))
            dz(idx) = Abs(nodeZ(nodeJ(idx)) - nodeZ(nodeI(idx)))
            elemLength(idx) = (dx(idx) ^ 2 + dz(idx) ^ 2) ^ 0.5
            If elemLength(idx) <= 0 Then
                MsgBox("element length must be > 0")
                GoTo 100
            End If
            'which technique should be used for computing the direction cosines
            If nodeX(nodeJ(idx)) > nodeX(nodeI(idx)) Then
                If nodeZ(nodeJ(idx)) = nodeZ(nodeI(idx)) Then
                    lcos(idx) = 1
                    mcos(idx) = 0
                End If
            End If
            If nodeX(nodeJ(idx)) > nodeX(nodeI(idx)) Then
                If nodeZ(nodeJ(idx)) > nodeZ(nodeI(idx)) Then
                    lcos(idx) = dx(idx) / elemLength(idx)
                    mcos(idx) = dz(idx) / elemLength(idx)
                End If
            End If
            If nodeX(nodeJ(idx)) = nodeX(nodeI(idx)) Then
                If nodeZ(nodeJ(idx)) > nodeZ(nodeI(idx)) Then
                    lcos(idx) = 0
                    mcos(idx) = 1
                End If
            End If
            If nodeX(nodeJ(idx)) < nodeX(nodeI(idx)) Then
                If nodeZ(nodeJ(idx)) > nodeZ(nodeI(idx)) Then
                    lcos(idx) = -1 * dx(idx) / elemLength(idx)
                    mcos(idx) = dz(idx) / elemLength(idx)
                End If
            End If
            If nodeX(nodeJ(idx)) < nodeX(nodeI(idx)) Then
                If nodeZ(nodeJ(idx)) = nodeZ(nodeI(idx)) Then
                    lcos(idx) = -1
                    mcos(idx) = 0
                End If
            End If
            If nodeX(nodeJ(idx)) < nodeX(nodeI(idx)) Then
                If nodeZ(nodeJ(idx)) < nodeZ(nodeI(idx)) Then
                    lcos(idx) = -1 * dx(idx) / elemLength(idx)
                    mcos(idx) = -1 * dz(idx) / elemLength(idx)
                End If
            End If
            If nodeX(nodeJ(idx)) = nodeX(nodeI(idx)) Then
                If nodeZ(nodeJ(idx)) < nodeZ(nodeI(idx)) Then
                    lcos(idx) = 0
                    mcos(idx) = -1
                End If
            End If
            If nodeX(nodeJ(idx)) > nodeX(nodeI(idx)) Then
                If nodeZ(nodeJ(idx)) < nodeZ(nodeI(idx)) Then
                    lcos(idx) = dx(idx) / elemLength(idx)
                    mcos(idx) = -1 * dz(idx) / elemLength(idx)
                End If
            End If
            cnt = cnt + 1
        Next
        cnt = 0
        pointCount = 0
        For idx = 1 To numElements
            'modulus input and error trap
            If IsNothing(r.Cells.Item(6 + cnt, 7).Value) = True Then
                modulus(idx) = 0 'if blank then zero is stored in the array
            Else
                modulus(idx) = r.Cells.Item(6 + cnt, 7).Value
            End If
            If modulus(idx) = 0 And cnt = 0 Then
                MsgBox("Modulus input required")
                GoTo 100
            End If
            If modulus(idx) = 0 And cnt > 0 Then
                modulus(idx) = modulus(idx - 1)
            End If
            ' Zero has already been replaced by the inherited value, so this test only catches a
            ' negative entry.
            If modulus(idx) <= 0 Then
                MsgBox("Modulus must be > 0")
                GoTo 100
            End If
            'inertia input and error trap
            If IsNothing(r.Cells.Item(6 + cnt, 8).Value) = True Then
                inertia(idx) = 0
            Else
                inertia(idx) = r.Cells.Item(6 + cnt, 8).Value
            End If
            If inertia(idx) = 0 And cnt = 0 Then
                MsgBox("Moment of inertia input required")
                GoTo 100
            End If
            If inertia(idx) = 0 And cnt > 0 Then
                inertia(idx) = inertia(idx - 1)
            End If
            If inertia(idx) <= 0 Then
                MsgBox("Inertia must be > 0")
                GoTo 100
            End If
            'area input and error trap
            If IsNothing(r.Cells.Item(6 + cnt, 9).Value) = True Then
                area(idx) = 0
            Else
                area(idx) = r.Cells.Item(6 + cnt, 9).Value
            End If
            If area(idx) = 0 And cnt = 0 Then
                MsgBox("Area input required")
                GoTo 100
            End If
            If area(idx) = 0 And cnt > 0 Then
                area(idx) = area(idx - 1)
            End If
            If area(idx) <= 0 Then
                MsgBox("Area must be > 0")
                GoTo 100
            End If
            ' EI and EA are formed per member, and the loop below collects the maximum, minimum
            ' and mean of EI.
            stiffEI(idx) = modulus(idx) * inertia(idx)
            stiffEA(idx) = area(idx) * modulus(idx)
            cnt = cnt + 1
        Next
        maxEI = stiffEI(1)
        minEI = stiffEI(1)
        avgEI = 0
        For idx = 1 To numElements
            If maxEI < stiffEI(idx) Then
                maxEI = stiffEI(idx)
            End If
            If minEI > stiffEI(idx) Then
                minEI = stiffEI(idx)
            End If
            avgEI = avgEI + stiffEI(idx)
        Next
        avgEI = avgEI / numElements
        'finds min and max x and z node value for use in scale dimensioning
        minX = nodeX(1)
        maxX = nodeX(1)
        minZ = nodeZ(1)
        maxZ = nodeZ(1)
        For idx = 1 To numNodes
            If minX > nodeX(idx) Then
                minX = nodeX(idx)
            End If
            If maxX < nodeX(idx) Then
                maxX = nodeX(idx)
            End If
            If minZ > nodeZ(idx) Then
                minZ = nodeZ(idx)
            End If
            If maxZ < nodeZ(idx) Then
                maxZ = nodeZ(idx)
            End If
        Next
        ' Keeps the drawing from collapsing into a line by widening either extent to at least 10%
        ' of the other. Example: nodes along x = 0 with z from 0 to 10 give maxX = 1.
        If Abs(maxX - minX) < 0.1 * Abs(maxZ - minZ) Then
            maxX = minX + 0.1 * Abs(maxZ - minZ)
        End If
        If Abs(maxZ - minZ) < 0.1 * Abs(maxX - minX) Then
            maxZ = minZ + 0.1 * Abs(maxX - minX)
        End If
        ' span starts at zero, so it ends as the larger of the two extents. Example: an x extent
        ' of 12 and a z extent of 4 give span 12.
        If span < Abs(maxX - minX) Then
            span = Abs(maxX - minX)
        End If
        If span < Abs(maxZ - minZ) Then
            span = Abs(maxZ - minZ)
        End If
        'finds the maximum deflection for scaling
        If r.Cells.Item(3, 2).Value = "Static 2D Frame Module" Then
            maxDef = r.Cells.Item(68, 5).Value
            minDef = r.Cells.Item(68, 5).Value
            For idx = 1 To 11 * numElements
                If maxDef < r.Cells.Item(68 + idx, 5).Value Then
                    maxDef = r.Cells.Item(68 + idx, 5).Value
                End If
                If minDef > r.Cells.Item(68 + idx, 5).Value Then
                    minDef = r.Cells.Item(68 + idx, 5).Value
                End If
            Next
            For idx = 1 To 11 * numElements
                If maxDef < r.Cells.Item(68 + idx, 6).Value Then
                    maxDef = r.Cells.Item(68 + idx, 6).Value
                End If
                If minDef > r.Cells.Item(68 + idx, 6).Value Then
                    minDef = r.Cells.Item(68 + idx, 6).Value
                End If
            Next
        End If
        ' For modal results, fixed limits of ±1 make absDef 1, so the stored modal values are
        ' scaled only by 0.05·span.
        If r.Cells.Item(3, 2).Value = "Modal 2D Frame Module" Then
            maxDef = 1
            minDef = -1
        End If
        ' Harmonic and time-history sheets supply the range directly in E73 and E74 instead of
        ' being scanned.
        If r.Cells.Item(3, 2).Value = "Harmonic Excitation 2D Frame Module" Then
            maxDef = r.Cells.Item(73, 5).Value
            minDef = r.Cells.Item(74, 5).Value
        End If
        If r.Cells.Item(3, 2).Value = "Time History Excitation 2D Frame Module" Then
            maxDef = r.Cells.Item(73, 5).Value
            minDef = r.Cells.Item(74, 5).Value
        End If
        ' absDef is the larger magnitude. Every deflection is multiplied by 0.05·span/absDef, so
        ' the biggest one is drawn as 5% of span. Example: span 20 and absDef 0.5 give a factor of
        ' 2, so a deflection of 0.5 is drawn 1 unit long.
        If Abs(maxDef) < Abs(minDef) Then
            absDef = Abs(minDef)
        Else
            absDef = Abs(maxDef)
        End If
        ' nodeDx and nodeDz are refilled during each frame's member pass, then used to move that
        ' node's spring and weight icons with it.
        Dim nodeDx(0 To numNodes) As Double 'scaled node x deflection
        Dim nodeDz(0 To numNodes) As Double 'scaled node z deflection
        Dim springX(0 To numNodes) As Double 'x-translational spring rate
        Dim springZ(0 To numNodes) As Double 'z-translational spring rate
        Dim springR(0 To numNodes) As Double 'rotational spring rate
        Dim weight(0 To numNodes) As Double 'concentrated weights
        ' Static and modal frames run stepIdx 0 through 7, which is eight frames of one swing.
        If r.Cells.Item(3, 2).Value = "Static 2D Frame Module" Then
            steps = 7
        End If
        If r.Cells.Item(3, 2).Value = "Modal 2D Frame Module" Then
            steps = 7
        End If
        If r.Cells.Item(3, 2).Value = "Harmonic Excitation 2D Frame Module" Then
            ' The frame count is L3 divided by K3, rounded to an Integer. For example, L3 = 2 and
            ' K3 = 0.01 give 200.
            steps = r.Cells.Item(3, 12).Value / r.Cells.Item(3, 11).Value
        End If
        If r.Cells.Item(3, 2).Value = "Time History Excitation 2D Frame Module" Then
            steps = r.Cells.Item(3, 12).Value / r.Cells.Item(3, 11).Value
        End If
        On Error Resume Next
        ' Errors are now ignored, so deleting a chart left from an earlier run does no harm when
        ' no such chart exists.
        Sheet1.ChartObjects("Animated 2D Frame Deflections").Delete()
        chartObjs = Sheet1.ChartObjects
        'sets the auto layout scale associated with z/x
        If Abs(maxZ - minZ) >= Abs(maxX - minX) Then
            chartHeight = 400
            chartWidth = 400 * (maxX - minX) / (maxZ - minZ)
            If chartWidth < 150 Then
                chartWidth = 150
            End If
        End If
        If Abs(maxX - minX) > Abs(maxZ - minZ) Then
            chartWidth = 400
            chartHeight = 400 * (maxZ - minZ) / (maxX - minX)
            If chartHeight < 150 Then
                chartHeight = 150
            End If
        End If
        'finds chart left position
        chartLeft = 0
        idx = 1
        Do
            chartLeft = chartLeft + r(1, idx).Width
            idx = idx + 1
        Loop Until idx > 17
        chartObj = chartObjs.Add(chartLeft + chartWidth + 15, 25, chartWidth, chartHeight)
        'Defines the chart properties
        frameChart = chartObj.Chart
        With frameChart
            ' Giving the chart this name is what lets the Delete above find and remove it on the
            ' next run.
            .Parent.Name = "Animated 2D Frame Deflections"
        End With
201:        'laying out series information
        ' ratio is how many times a full set of frames fits in a budget of 600 member redraws.
        ' With 7 steps and 10 members, 600/70 = 8.57 rounds to 9, so cycles is 9 and stepSize is
        ' 1. With 1 to 30 members, ratio is at least 3 here, so static and modal take the ratio >
        ' 1 branch.
        If r.Cells.Item(3, 2).Value = "Static 2D Frame Module" Then
            ratio = 600 / (steps * numElements)
            If ratio <= 1 Then
                cycles = 1
                stepSize = steps * numElements / 600
            End If
            If ratio > 1 Then
                cycles = 600 / (steps * numElements)
                stepSize = 1
            End If
        End If
        If r.Cells.Item(3, 2).Value = "Modal 2D Frame Module" Then
            ratio = 600 / (steps * numElements)
            If ratio <= 1 Then
                cycles = 1
                stepSize = steps * numElements / 600
            End If
            If ratio > 1 Then
                cycles = 600 / (steps * numElements)
                stepSize = 1
            End If
        End If
        If r.Cells.Item(3, 2).Value = "Harmonic Excitation 2D Frame Module" Then
            ' freqRatio is read from M3, and zero or negative values are treated as 1. It thins
            ' the steps: 200 steps with freqRatio 2 become 200/2 - 1 = 99.
            freqRatio = r.Cells.Item(3, 13).Value
            If freqRatio <= 0 Then
                freqRatio = 1
            End If
            steps = 1 / freqRatio * steps - 1
            ' Example: 199 steps and 5 members give 600/995 = 0.60, which rounds to 1, so cycles
            ' is 1 and stepSize = 995/600 = 1.66 rounds to 2; every second step is then drawn.
            ratio = 600 / (steps * numElements)
            If ratio <= 1 Then
                cycles = 1
                stepSize = steps * numElements / 600
            End If
            If ratio > 1 Then
                cycles = 600 / (steps * numElements)
                stepSize = 1
            End If
        End If
        If r.Cells.Item(3, 2).Value = "Time History Excitation 2D Frame Module" Then
            freqRatio = r.Cells.Item(3, 13).Value
            If freqRatio <= 0 Then
                freqRatio = 1
            End If
            steps = 1 / freqRatio * steps - 1
            ratio = 600 / (steps * numElements)
            If ratio <= 1 Then
                cycles = 1
                stepSize = steps * numElements / 600
            End If
            If ratio > 1 Then
                cycles = 600 / (steps * numElements)
                stepSize = 1
            End If
        End If
        ' Ticking CheckBox1 before Show arms the stop control. The user clears it to end the
        ' animation, and the frame loop checks it before each frame.
        controlForm.CheckBox1.Checked = True
        controlForm.Show()
        'scrolls the sheet so that the chart is in view
        chartRight = 0
        idx = 1
        Do
            chartRight = chartRight + r(1, idx).Width
            idx = idx + 1
        Loop Until idx > 17
        chartRight = chartRight + 2 * chartWidth + 25
        colRight = chartRight
        idx = 18
        Do
            colRight = colRight + r(1, idx).Width
            If colRight > chartRight + 2 * chartWidth + 25 Then
                Exit Do
            End If
            idx = idx + 1
        Loop Until idx > 40
        ' If the loop ends on its limit, idx is 41, which the last test below maps to AN1.
        targetCol = idx
        ' Goto moves the selection to row 1 of the chosen column, R through AN, which brings that
        ' part of the sheet into view beside the chart.
        If targetCol = 18 Then ExcelApp.Goto(Sheet1.Range("R1"))
        If targetCol = 19 Then ExcelApp.Goto(Sheet1.Range("S1"))
        If targetCol = 20 Then ExcelApp.Goto(Sheet1.Range("T1"))
        If targetCol = 21 Then ExcelApp.Goto(Sheet1.Range("U1"))
        If targetCol = 22 Then ExcelApp.Goto(Sheet1.Range("V1"))
        If targetCol = 23 Then ExcelApp.Goto(Sheet1.Range("W1"))
        If targetCol = 24 Then ExcelApp.Goto(Sheet1.Range("X1"))
        If targetCol = 25 Then ExcelApp.Goto(Sheet1.Range("Y1"))
        If targetCol = 26 Then ExcelApp.Goto(Sheet1.Range("Z1"))
        If targetCol = 27 Then ExcelApp.Goto(Sheet1.Range("AA1"))
        If targetCol = 28 Then ExcelApp.Goto(Sheet1.Range("AB1"))
        If targetCol = 29 Then ExcelApp.Goto(Sheet1.Range("AC1"))
        If targetCol = 30 Then ExcelApp.Goto(Sheet1.Range("AD1"))
        If targetCol = 31 Then ExcelApp.Goto(Sheet1.Range("AE1"))
        If targetCol = 32 Then ExcelApp.Goto(Sheet1.Range("AF1"))
        If targetCol = 33 Then ExcelApp.Goto(Sheet1.Range("AG1"))
        If targetCol = 34 Then ExcelApp.Goto(Sheet1.Range("AH1"))
        If targetCol = 35 Then ExcelApp.Goto(Sheet1.Range("AI1"))
        If targetCol = 36 Then ExcelApp.Goto(Sheet1.Range("AJ1"))
        If targetCol = 37 Then ExcelApp.Goto(Sheet1.Range("AK1"))
        If targetCol = 38 Then ExcelApp.Goto(Sheet1.Range("AL1"))
        If targetCol = 39 Then ExcelApp.Goto(Sheet1.Range("AM1"))
        If targetCol = 40 Then ExcelApp.Goto(Sheet1.Range("AN1"))
        If targetCol > 40 Then ExcelApp.Goto(Sheet1.Range("AN1"))
        'chart animation loop
        For cycle = 1 To 10 * cycles
            For stepIdx = 0 To steps Step stepSize
                If controlForm.CheckBox1.Checked = False Then
                    GoTo 100
                End If
                'look up the start row according to the module
                If r.Cells.Item(3, 2).Value = "Static 2D Frame Module" Then
                    startRow = 68
                End If
                If r.Cells.Item(3, 2).Value = "Modal 2D Frame Module" Then
                    startRow = 70
                End If
                If r.Cells.Item(3, 2).Value = "Harmonic Excitation 2D Frame Module" Then
                    startRow = 78 + stepIdx * (11 * numElements)
                End If
                If r.Cells.Item(3, 2).Value = "Time History Excitation 2D Frame Module" Then
                    startRow = 78 + stepIdx * (11 * numElements)
                End If
                ' Each member is drawn as an 11-point polyline, indexes 0 through 10.
                ReDim xVals(10)
                ReDim yVals(10)
                pointCount = 0
                elemSeries = 0
                ' Starting at -1, cnt reads rows 0–9 for points 1–10, plus one more row at point
                ' 10 for index 10. Each member therefore uses 11 rows: member 1 uses startRow to
                ' startRow + 10, and member 2 begins at startRow + 11.
                cnt = -1
                For idx = 1 To numElements
                    elemSeries = elemSeries + 1
                    pt = 1
                    Do
                        cnt = cnt + 1
                        pointCount = pointCount + 1
                        ' Static frames follow an approximate sine over eight steps: 0, 0.707, 1,
                        ' 0.707, 0, -0.707, -1 and -0.707 times the stored deflection, where 0.707
                        ' is about sin 45°. Positions come from columns C and D, and deflections
                        ' from E and F.
                        If r.Cells.Item(3, 2).Value = "Static 2D Frame Module" Then
                            px = r.Cells.Item(startRow + cnt, 3).Value
                            pz = r.Cells.Item(startRow + cnt, 4).Value
                            If stepIdx = 0 Then
                                defX = 0
                                defZ = 0
                            End If
                            If stepIdx = 1 Then 'pos deflection
                                defX = 0.707 * r.Cells.Item(startRow + cnt, 5).Value
                                defZ = 0.707 * r.Cells.Item(startRow + cnt, 6).Value
                            End If
                            If stepIdx = 2 Then
                                defX = r.Cells.Item(startRow + cnt, 5).Value
                                defZ = r.Cells.Item(startRow + cnt, 6).Value
                            End If
                            If stepIdx = 3 Then
                                defX = 0.707 * r.Cells.Item(startRow + cnt, 5).Value
                                defZ = 0.707 * r.Cells.Item(startRow + cnt, 6).Value
                            End If
                            If stepIdx = 4 Then
                                defX = 0
                                defZ = 0
                            End If
                            If stepIdx = 5 Then 'neg deflection
                                defX = -0.707 * r.Cells.Item(startRow + cnt, 5).Value
                                defZ = -0.707 * r.Cells.Item(startRow + cnt, 6).Value
                            End If
                            If stepIdx = 6 Then
                                defX = -1 * r.Cells.Item(startRow + cnt, 5).Value
                                defZ = -1 * r.Cells.Item(startRow + cnt, 6).Value
                            End If
                            If stepIdx = 7 Then
                                defX = -0.707 * r.Cells.Item(startRow + cnt, 5).Value
                                defZ = -0.707 * r.Cells.Item(startRow + cnt, 6).Value
                            End If
                        End If
                        If r.Cells.Item(3, 2).Value = "Modal 2D Frame Module" Then
                            px = r.Cells.Item(startRow + cnt, 3).Value
                            pz = r.Cells.Item(startRow + cnt, 4).Value
                            If stepIdx = 0 Then
                                defX = 0
                                defZ = 0
                            End If
                            If stepIdx = 1 Then
                                defX = 0.707 * r.Cells.Item(startRow + cnt, 4 + 2 * mode - 1).Value
                                defZ = 0.707 * r.Cells.Item(startRow + cnt, 5 + 2 * mode - 1).Value
                            End If
                            If stepIdx = 2 Then
                                defX = r.Cells.Item(startRow + cnt, 4 + 2 * mode - 1).Value
                                defZ = r.Cells.Item(startRow + cnt, 5 + 2 * mode - 1).Value
                            End If
                            If stepIdx = 3 Then
                                defX = 0.707 * r.Cells.Item(startRow + cnt, 4 + 2 * mode - 1).Value
                                defZ = 0.707 * r.Cells.Item(startRow + cnt, 5 + 2 * mode - 1).Value
                            End If
                            If stepIdx = 4 Then
                                defX = 0
                                defZ = 0
                            End If
                            If stepIdx = 5 Then
                                defX = -0.707 * r.Cells.Item(startRow + cnt, 4 + 2 * mode - 1).Value
                                defZ = -0.707 * r.Cells.Item(startRow + cnt, 5 + 2 * mode - 1).Value
                            End If
                            If stepIdx = 6 Then
                                defX = -1 * r.Cells.Item(startRow + cnt, 4 + 2 * mode - 1).Value
                                defZ = -1 * r.Cells.Item(startRow + cnt, 5 + 2 * mode - 1).Value
                            End If
                            If stepIdx = 7 Then
                                defX = -0.707 * r.Cells.Item(startRow + cnt, 4 + 2 * mode - 1).Value
                                defZ = -0.707 * r.Cells.Item(startRow + cnt, 5 + 2 * mode - 1).Value
                            End If
                        End If
                        If r.Cells.Item(3, 2).Value = "Harmonic Excitation 2D Frame Module" Then
                            px = r.Cells.Item(startRow + cnt, 7).Value
                            pz = r.Cells.Item(startRow + cnt, 8).Value
                            defX = r.Cells.Item(startRow + cnt, 9).Value
                            defZ = r.Cells.Item(startRow + cnt, 10).Value
                        End If
                        If r.Cells.Item(3, 2).Value = "Time History Excitation 2D Frame Module" Then
                            px = r.Cells.Item(startRow + cnt, 7).Value
                            pz = r.Cells.Item(startRow + cnt, 8).Value
                            defX = r.Cells.Item(startRow + cnt, 9).Value
                            defZ = r.Cells.Item(startRow + cnt, 10).Value
                        End If
                        'define the deflected node
                        ux = defX
                        uz = defZ
                        ' Each plotted point is the position plus 0.05·span/absDef times the
                        ' deflection.
                        xVals(pt - 1) = px + 0.05 * span / absDef * ux
                        yVals(pt - 1) = pz + 0.05 * span / absDef * uz
                        ' The first point of a member is its node i, and its scaled offset is kept
                        ' for the icons drawn later. A node shared by several members keeps the
                        ' value from the last member that wrote it in this frame.
                        If pt = 1 Then
                            nodeDx(nodeI(idx)) = 0.05 * span / absDef * ux
                            nodeDz(nodeI(idx)) = 0.05 * span / absDef * uz
                        End If
                        ' At point 10 one extra row is read for the node j end. It fills index 10
                        ' and records node j's offset.
                        If pt = 10 Then
                            cnt = cnt + 1
                            If r.Cells.Item(3, 2).Value = "Static 2D Frame Module" Then
                                px = r.Cells.Item(startRow + cnt, 3).Value
                                pz = r.Cells.Item(startRow + cnt, 4).Value
                                If stepIdx = 0 Then
                                    defX = 0
                                    defZ = 0
                                End If
                                If stepIdx = 1 Then
                                    defX = 0.707 * r.Cells.Item(startRow + cnt, 5).Value
                                    defZ = 0.707 * r.Cells.Item(startRow + cnt, 6).Value
                                End If
                                If stepIdx = 2 Then
                                    defX = r.Cells.Item(startRow + cnt, 5).Value
                                    defZ = r.Cells.Item(startRow + cnt, 6).Value
                                End If
                                If stepIdx = 3 Then
                                    defX = 0.707 * r.Cells.Item(startRow + cnt, 5).Value
                                    defZ = 0.707 * r.Cells.Item(startRow + cnt, 6).Value
                                End If
                                If stepIdx = 4 Then
                                    defX = 0
                                    defZ = 0
                                End If
                                If stepIdx = 5 Then
                                    defX = -0.707 * r.Cells.Item(startRow + cnt, 5).Value
                                    defZ = -0.707 * r.Cells.Item(startRow + cnt, 6).Value
                                End If
                                If stepIdx = 6 Then
                                    defX = -1 * r.Cells.Item(startRow + cnt, 5).Value
                                    defZ = -1 * r.Cells.Item(startRow + cnt, 6).Value
                                End If
                                If stepIdx = 7 Then
                                    defX = -0.707 * r.Cells.Item(startRow + cnt, 5).Value
                                    defZ = -0.707 * r.Cells.Item(startRow + cnt, 6).Value
                                End If
                            End If
                            If r.Cells.Item(3, 2).Value = "Modal 2D Frame Module" Then
                                px = r.Cells.Item(startRow + cnt, 3).Value
                                pz = r.Cells.Item(startRow + cnt, 4).Value
                                If stepIdx = 0 Then
                                    defX = 0
                                    defZ = 0
                                End If
                                If stepIdx = 1 Then
                                    defX = 0.707 * r.Cells.Item(startRow + cnt, 4 + 2 * mode - 1).Value
                                    defZ = 0.707 * r.Cells.Item(startRow + cnt, 5 + 2 * mode - 1).Value
                                End If
                                If stepIdx = 2 Then
                                    defX = r.Cells.Item(startRow + cnt, 4 + 2 * mode - 1).Value
                                    defZ = r.Cells.Item(startRow + cnt, 5 + 2 * mode - 1).Value
                                End If
                                If stepIdx = 3 Then
                                    defX = 0.707 * r.Cells.Item(startRow + cnt, 4 + 2 * mode - 1).Value
                                    defZ = 0.707 * r.Cells.Item(startRow + cnt, 5 + 2 * mode - 1).Value
                                End If
                                If stepIdx = 4 Then
                                    defX = 0
                                    defZ = 0
                                End If
                                If stepIdx = 5 Then
                                    defX = -0.707 * r.Cells.Item(startRow + cnt, 4 + 2 * mode - 1).Value
                                    defZ = -0.707 * r.Cells.Item(startRow + cnt, 5 + 2 * mode - 1).Value
                                End If
                                If stepIdx = 6 Then
                                    defX = -1 * r.Cells.Item(startRow + cnt, 4 + 2 * mode - 1).Value
                                    defZ = -1 * r.Cells.Item(startRow + cnt, 5 + 2 * mode - 1).Value
                                End If
                                If stepIdx = 7 Then
                                    defX = -0.707 * r.Cells.Item(startRow + cnt, 4 + 2 * mode - 1).Value
                                    defZ = -0.707 * r.Cells.Item(startRow + cnt, 5 + 2 * mode - 1).Value
                                End If
                            End If
                            If r.Cells.Item(3, 2).Value = "Harmonic Excitation 2D Frame Module" Then
                                px = r.Cells.Item(startRow + cnt, 7).Value
                                pz = r.Cells.Item(startRow + cnt, 8).Value
                                defX = r.Cells.Item(startRow + cnt, 9).Value
                                defZ = r.Cells.Item(startRow + cnt, 10).Value
                            End If
                            If r.Cells.Item(3, 2).Value = "Time History Excitation 2D Frame Module" Then
                                px = r.Cells.Item(startRow + cnt, 7).Value
                                pz = r.Cells.Item(startRow + cnt, 8).Value
                                defX = r.Cells.Item(startRow + cnt, 9).Value
                                defZ = r.Cells.Item(startRow + cnt, 10).Value
                            End If
                            ux = defX
                            uz = defZ
                            xVals(pt) = px + 0.05 * span / absDef * ux
                            yVals(pt) = pz + 0.05 * span / absDef * uz
                            nodeDx(nodeJ(idx)) = 0.05 * span / absDef * ux
                            nodeDz(nodeJ(idx)) = 0.05 * span / absDef * uz
                        End If
                        pt = pt + 1
                    Loop Until pt > 10
                    If stepIdx = 0 And cycle = 1 Then frameChart.SeriesCollection.NewSeries()
                    frameChart.SeriesCollection(elemSeries + baseSeries).XValues = xVals
                    frameChart.SeriesCollection(elemSeries + baseSeries).Values = yVals
                    frameChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                    frameChart.SeriesCollection(elemSeries + baseSeries).Format.Line.Weight = 1.5F
                    frameChart.SeriesCollection(elemSeries + baseSeries).Border.Color = RGB(255, 0, 0)
                Next
                'reference mark definition
                ReDim xVals(0)
                ReDim yVals(0)
                xVals(0) = minX - 0.05 * (maxX - minX)
                yVals(0) = minZ - 0.05 * (maxZ - minZ)
                If stepIdx = 0 And cycle = 1 Then frameChart.SeriesCollection.NewSeries()
                frameChart.SeriesCollection(1 + elemSeries + baseSeries).XValues = xVals
                frameChart.SeriesCollection(1 + elemSeries + baseSeries).Values = yVals
                frameChart.SeriesCollection(1 + elemSeries + baseSeries).Format.Line.Weight = 2.0F
                frameChart.SeriesCollection(1 + elemSeries + baseSeries).Border.Color = RGB(128, 0, 128)
                xVals(0) = maxX + 0.05 * (maxX - minX)
                yVals(0) = maxZ + 0.05 * (maxZ - minZ)
                If stepIdx = 0 And cycle = 1 Then frameChart.SeriesCollection.NewSeries()
                frameChart.SeriesCollection(2 + elemSeries + baseSeries).XValues = xVals
                frameChart.SeriesCollection(2 + elemSeries + baseSeries).Values = yVals
                frameChart.SeriesCollection(2 + elemSeries + baseSeries).Format.Line.Weight = 2.0F
                frameChart.SeriesCollection(2 + elemSeries + baseSeries).Border.Color = RGB(128, 0, 128)
                'translational spring rates
                springMax = 0
                springMin = Double.MaxValue
                springAvg = 0
                cnt = 0
                For idx = 1 To numNodes
                    If IsNothing(r.Cells.Item(36 + idx, 11).Value) = True Then
                        springX(idx) = 0
                    Else
                        springX(idx) = r.Cells.Item(36 + idx, 11).Value
                        If springX(idx) < 0 Then
                            MsgBox("spring rate values must be >=0")
                            GoTo 100
                        End If
                        cnt = cnt + 1
                        If springMax < springX(idx) Then
                            springMax = springX(idx)
                        End If
                        If springMin > springX(idx) Then
                            springMin = springX(idx)
                        End If
                        springAvg = (springAvg * (cnt - 1) + springX(idx)) / cnt
                    End If
                Next
                For idx = 1 To numNodes
                    If IsNothing(r.Cells.Item(36 + idx, 12).Value) = True Then
                        springZ(idx) = 0
                    Else
                        springZ(idx) = r.Cells.Item(36 + idx, 12).Value
                        If springZ(idx) < 0 Then
                            MsgBox("spring rate values must be >=0")
                            GoTo 100
                        End If
                        cnt = cnt + 1
                        If springMax < springZ(idx) Then
                            springMax = springZ(idx)
                        End If
                        If springMin > springZ(idx) Then
                            springMin = springZ(idx)
                        End If
                        springAvg = (springAvg * (cnt - 1) + springZ(idx)) / cnt
                    End If
                Next
                'plots x spring icons
                ReDim xVals(8)
                ReDim yVals(8)
                xSpringCount = 0
                For idx = 1 To numNodes
                    If springX(idx) <> 0 Then
                        xSpringCount = xSpringCount + 1
                        iconSize = 0.1 * span / 6
                        'auto layout the springs according to their x values relative to each other
                        If nodeX(idx) >= (maxX + minX) / 2 Then
                            yVals(0) = nodeZ(idx) + nodeDz(idx)
                            yVals(1) = nodeZ(idx) + nodeDz(idx)
                            yVals(2) = nodeZ(idx) + 1.5 * iconSize + nodeDz(idx)
                            yVals(3) = nodeZ(idx) - 1.5 * iconSize + nodeDz(idx)
                            yVals(4) = nodeZ(idx) + 1.5 * iconSize + nodeDz(idx)
                            yVals(5) = nodeZ(idx) + nodeDz(idx)
                            yVals(6) = nodeZ(idx) + nodeDz(idx)
                            yVals(7) = nodeZ(idx) + 1.5 * iconSize + nodeDz(idx)
                            yVals(8) = nodeZ(idx) - 1.5 * iconSize + nodeDz(idx)
                            xVals(0) = nodeX(idx) + nodeDx(idx)
                            xVals(1) = nodeX(idx) + iconSize + (10 / 12) * nodeDx(idx)
                            xVals(2) = nodeX(idx) + 1.5 * iconSize + (9 / 12) * nodeDx(idx)
                            xVals(3) = nodeX(idx) + 2.5 * iconSize + (7 / 12) * nodeDx(idx)
                            xVals(4) = nodeX(idx) + 3.5 * iconSize + (5 / 12) * nodeDx(idx)
                            xVals(5) = nodeX(idx) + 4 * iconSize + (4 / 12) * nodeDx(idx)
                            xVals(6) = nodeX(idx) + 6 * iconSize
                            xVals(7) = nodeX(idx) + 6 * iconSize
                            xVals(8) = nodeX(idx) + 6 * iconSize
                        End If
                        If nodeX(idx) < (maxX + minX) / 2 Then
                            yVals(0) = nodeZ(idx) + nodeDz(idx)
                            yVals(1) = nodeZ(idx) + nodeDz(idx)
                            yVals(2) = nodeZ(idx) + 1.5 * iconSize + nodeDz(idx)
                            yVals(3) = nodeZ(idx) - 1.5 * iconSize + nodeDz(idx)
                            yVals(4) = nodeZ(idx) + 1.5 * iconSize + nodeDz(idx)
                            yVals(5) = nodeZ(idx) + nodeDz(idx)
                            yVals(6) = nodeZ(idx) + nodeDz(idx)
                            yVals(7) = nodeZ(idx) + 1.5 * iconSize + nodeDz(idx)
                            yVals(8) = nodeZ(idx) - 1.5 * iconSize + nodeDz(idx)
                            xVals(0) = nodeX(idx) + nodeDx(idx)
                            xVals(1) = nodeX(idx) - iconSize + (10 / 12) * nodeDx(idx)
                            xVals(2) = nodeX(idx) - 1.5 * iconSize + (9 / 12) * nodeDx(idx)
                            xVals(3) = nodeX(idx) - 2.5 * iconSize + (7 / 12) * nodeDx(idx)
                            xVals(4) = nodeX(idx) - 3.5 * iconSize + (5 / 12) * nodeDx(idx)
                            xVals(5) = nodeX(idx) - 4 * iconSize + (4 / 12) * nodeDx(idx)
                            xVals(6) = nodeX(idx) - 6 * iconSize
                            xVals(7) = nodeX(idx) - 6 * iconSize
                            xVals(8) = nodeX(idx) - 6 * iconSize
                        End If
                        If stepIdx = 0 And cycle = 1 Then
                            frameChart.SeriesCollection.NewSeries()
                        End If
                        ' x spring n is series numElements + 2 + n, after the members and the two
                        ' marks.
                        frameChart.SeriesCollection(xSpringCount + 2 + elemSeries + baseSeries).XValues = xVals
                        frameChart.SeriesCollection(xSpringCount + 2 + elemSeries + baseSeries).Values = yVals
                        frameChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                        ' Line weight has three tiers: below (avg + min)/2 it is 1, up to (avg +
                        ' max)/2 it is 2, and above that it is 3. With rates 10, 20 and 60 the
                        ' thresholds are 20 and 45, giving weights 1, 2 and 3.
                        If springX(idx) < (springAvg + springMin) / 2 Then
                            frameChart.SeriesCollection(xSpringCount + 2 + elemSeries + baseSeries).Format.Line.Weight = 1.0F
                        End If
                        If springX(idx) >= (springAvg + springMin) / 2 And springX(idx) <= (springAvg + springMax) / 2 Then
                            frameChart.SeriesCollection(xSpringCount + 2 + elemSeries + baseSeries).Format.Line.Weight = 2.0F
                        End If
                        If springX(idx) > (springAvg + springMax) / 2 Then
                            frameChart.SeriesCollection(xSpringCount + 2 + elemSeries + baseSeries).Format.Line.Weight = 3.0
                        End If
                        frameChart.SeriesCollection(xSpringCount + 2 + elemSeries + baseSeries).Border.Color = RGB(0, 255, 127)
                    End If
                Next
                'plots z spring icons
                ReDim xVals(8)
                ReDim yVals(8)
                zSpringCount = 0
                For idx = 1 To numNodes
                    If springZ(idx) <> 0 Then
                        zSpringCount = zSpringCount + 1
                        iconSize = 0.1 * span / 6
                        If nodeZ(idx) >= (maxZ + minZ) / 2 Then
                            yVals(0) = nodeZ(idx) + nodeDz(idx)
                            yVals(1) = nodeZ(idx) + iconSize + (10 / 12) * nodeDz(idx)
                            yVals(2) = nodeZ(idx) + 1.5 * iconSize + (9 / 12) * nodeDz(idx)
                            yVals(3) = nodeZ(idx) + 2.5 * iconSize + (7 / 12) * nodeDz(idx)
                            yVals(4) = nodeZ(idx) + 3.5 * iconSize + (5 / 12) * nodeDz(idx)
                            yVals(5) = nodeZ(idx) + 4 * iconSize + (4 / 12) * nodeDz(idx)
                            yVals(6) = nodeZ(idx) + 6 * iconSize
                            yVals(7) = nodeZ(idx) + 6 * iconSize
                            yVals(8) = nodeZ(idx) + 6 * iconSize
                            xVals(0) = nodeX(idx) + nodeDx(idx)
                            xVals(1) = nodeX(idx) + nodeDx(idx)
                            xVals(2) = nodeX(idx) + 1.5 * iconSize + nodeDx(idx)
                            xVals(3) = nodeX(idx) - 1.5 * iconSize + nodeDx(idx)
                            xVals(4) = nodeX(idx) + 1.5 * iconSize + nodeDx(idx)
                            xVals(5) = nodeX(idx) + nodeDx(idx)
                            xVals(6) = nodeX(idx) + nodeDx(idx)
                            xVals(7) = nodeX(idx) + 1.5 * iconSize + nodeDx(idx)
                            xVals(8) = nodeX(idx) - 1.5 * iconSize + nodeDx(idx)
                        End If
                        If nodeZ(idx) < (maxZ + minZ) / 2 Then
                            yVals(0) = nodeZ(idx) + nodeDz(idx)
                            yVals(1) = nodeZ(idx) - iconSize + (10 / 12) * nodeDz(idx)
                            yVals(2) = nodeZ(idx) - 1.5 * iconSize + (9 / 12) * nodeDz(idx)
                            yVals(3) = nodeZ(idx) - 2.5 * iconSize + (7 / 12) * nodeDz(idx)
                            yVals(4) = nodeZ(idx) - 3.5 * iconSize + (5 / 12) * nodeDz(idx)
                            yVals(5) = nodeZ(idx) - 4 * iconSize + (4 / 12) * nodeDz(idx)
                            yVals(6) = nodeZ(idx) - 6 * iconSize
                            yVals(7) = nodeZ(idx) - 6 * iconSize
                            yVals(8) = nodeZ(idx) - 6 * iconSize
                            xVals(0) = nodeX(idx) + nodeDx(idx)
                            xVals(1) = nodeX(idx) + nodeDx(idx)
                            xVals(2) = nodeX(idx) + 1.5 * iconSize + nodeDx(idx)
                            xVals(3) = nodeX(idx) - 1.5 * iconSize + nodeDx(idx)
                            xVals(4) = nodeX(idx) + 1.5 * iconSize + nodeDx(idx)
                            xVals(5) = nodeX(idx) + nodeDx(idx)
                            xVals(6) = nodeX(idx) + nodeDx(idx)
                            xVals(7) = nodeX(idx) + 1.5 * iconSize + nodeDx(idx)
                            xVals(8) = nodeX(idx) - 1.5 * iconSize + nodeDx(idx)
                        End If
                        If stepIdx = 0 And cycle = 1 Then
                            frameChart.SeriesCollection.NewSeries()
                        End If
                        frameChart.SeriesCollection(zSpringCount + xSpringCount + 2 + elemSeries + baseSeries).XValues = xVals
                        frameChart.SeriesCollection(zSpringCount + xSpringCount + 2 + elemSeries + baseSeries).Values = yVals
                        frameChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                        If springZ(idx) < (springAvg + springMin) / 2 Then
                            frameChart.SeriesCollection(zSpringCount + xSpringCount + 2 + elemSeries + baseSeries).Format.Line.Weight = 1.0F
                        End If
                        If springZ(idx) >= (springAvg + springMin) / 2 And springZ(idx) <= (springAvg + springMax) / 2 Then
                            frameChart.SeriesCollection(zSpringCount + 2 + elemSeries + xSpringCount + baseSeries).Format.Line.Weight = 2.0F
                        End If
                        If springZ(idx) > (springAvg + springMax) / 2 Then
                            frameChart.SeriesCollection(zSpringCount + xSpringCount + 2 + elemSeries + baseSeries).Format.Line.Weight = 3.0F
                        End If
                        frameChart.SeriesCollection(zSpringCount + xSpringCount + 2 + elemSeries + baseSeries).Border.Color = RGB(0, 255, 127)
                    End If
                Next
                'rotational spring rates
                springMax = 0
                springAvg = 0
                springMin = Double.MaxValue
                cnt = 0
                For idx = 1 To numNodes
                    If IsNothing(r.Cells.Item(36 + idx, 13).Value) = True Then
                        springR(idx) = 0
                    Else
                        springR(idx) = r.Cells.Item(36 + idx, 13).Value
                        If springR(idx) < 0 Then
                            MsgBox("spring rate values must be >=0")
                            GoTo 100
                        End If
                        cnt = cnt + 1
                        If springMax < springR(idx) Then
                            springMax = springR(idx)
                        End If
                        If springMin > springR(idx) Then
                            springMin = springR(idx)
                        End If
                        springAvg = (springAvg * (cnt - 1) + springR(idx)) / cnt
                    End If
                Next
                ' The rotational symbol has 17 points with iconSize = span/24. Every point is
                ' shifted by the node's full offset, so the symbol moves rigidly with the node.
                ReDim xVals(16)
                ReDim yVals(16)
                rSpringCount = 0
                For idx = 1 To numNodes
                    If springR(idx) <> 0 Then
                        rSpringCount = rSpringCount + 1
                        iconSize = 0.25 * span / 6
                        yVals(0) = nodeZ(idx) + 1.5 * iconSize + nodeDz(idx)
                        yVals(1) = nodeZ(idx) + 0.5 * iconSize + nodeDz(idx)
                        yVals(2) = nodeZ(idx) + iconSize + nodeDz(idx)
                        yVals(3) = nodeZ(idx) + iconSize + nodeDz(idx)
                        yVals(4) = nodeZ(idx) + 1.5 * iconSize + nodeDz(idx)
                        yVals(5) = nodeZ(idx) + 0.5 * iconSize + nodeDz(idx)
                        yVals(6) = nodeZ(idx) + iconSize + nodeDz(idx)
                        yVals(7) = nodeZ(idx) + iconSize + nodeDz(idx)
                        yVals(8) = nodeZ(idx) + nodeDz(idx)
                        yVals(9) = nodeZ(idx) - iconSize + nodeDz(idx)
                        yVals(10) = nodeZ(idx) - iconSize + nodeDz(idx)
                        yVals(11) = nodeZ(idx) - 0.5 * iconSize + nodeDz(idx)
                        yVals(12) = nodeZ(idx) - 1.5 * iconSize + nodeDz(idx)
                        yVals(13) = nodeZ(idx) - iconSize + nodeDz(idx)
                        yVals(14) = nodeZ(idx) - iconSize + nodeDz(idx)
                        yVals(15) = nodeZ(idx) - 0.5 * iconSize + nodeDz(idx)
                        yVals(16) = nodeZ(idx) - 1.5 * iconSize + nodeDz(idx)
                        xVals(0) = nodeX(idx) - 1.6 * iconSize + nodeDx(idx)
                        xVals(1) = nodeX(idx) - 1.6 * iconSize + nodeDx(idx)
                        xVals(2) = nodeX(idx) - 1.6 * iconSize + nodeDx(idx)
                        xVals(3) = nodeX(idx) - 1.1 * iconSize + nodeDx(idx)
                        xVals(4) = nodeX(idx) - 0.95 * iconSize + nodeDx(idx)
                        xVals(5) = nodeX(idx) - 0.65 * iconSize + nodeDx(idx)
                        xVals(6) = nodeX(idx) - 0.5 * iconSize + nodeDx(idx)
                        xVals(7) = nodeX(idx) + nodeDx(idx)
                        xVals(8) = nodeX(idx) + nodeDx(idx)
                        xVals(9) = nodeX(idx) + nodeDx(idx)
                        xVals(10) = nodeX(idx) + 0.5 * iconSize + nodeDx(idx)
                        xVals(11) = nodeX(idx) + 0.65 * iconSize + nodeDx(idx)
                        xVals(12) = nodeX(idx) + 0.95 * iconSize + nodeDx(idx)
                        xVals(13) = nodeX(idx) + 1.1 * iconSize + nodeDx(idx)
                        xVals(14) = nodeX(idx) + 1.6 * iconSize + nodeDx(idx)
                        xVals(15) = nodeX(idx) + 1.6 * iconSize + nodeDx(idx)
                        xVals(16) = nodeX(idx) + 1.6 * iconSize + nodeDx(idx)
                        If stepIdx = 0 And cycle = 1 Then
                            frameChart.SeriesCollection.NewSeries()
                        End If
                        ' Rotational spring n is numbered after all x and z spring series.
                        frameChart.SeriesCollection(rSpringCount + zSpringCount + xSpringCount + 2 + elemSeries + baseSeries).XValues = xVals
                        frameChart.SeriesCollection(rSpringCount + zSpringCount + xSpringCount + 2 + elemSeries + baseSeries).Values = yVals
                        frameChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
                        If springR(idx) < (springAvg + springMin) / 2 Then
                            frameChart.SeriesCollection(rSpringCount + zSpringCount + xSpringCount + 2 + elemSeries + baseSeries).Format.Line.Weight = 1.0F
                        End If
                        If springR(idx) >= (springAvg + springMin) / 2 And springR(idx) <= (springAvg + springMax) / 2 Then
                            frameChart.SeriesCollection(rSpringCount + zSpringCount + xSpringCount + 2 + elemSeries + baseSeries).Format.Line.Weight = 2.0F
                        End If
                        If springR(idx) > (springAvg + springMax) / 2 Then
                            frameChart.SeriesCollection(rSpringCount + zSpringCount + xSpringCount + 2 + elemSeries + baseSeries).Format.Line.Weight = 3.0F
                        End If
                        frameChart.SeriesCollection(rSpringCount + zSpringCount + xSpringCount + 2 + elemSeries + baseSeries).Border.Color = RGB(0, 0, 0)
                    End If
                Next
202:                'concentrated weights find max value for scaling
                ' Weights are read from column N of row 36 + node, and a negative value aborts.
                ' maxWeight is the largest weight and sets the size of every square.
                maxWeight = 0
                For idx = 1 To numNodes
                    If IsNothing(r.Cells.Item(36 + idx, 14).Value) = True Then
                        weight(idx) = 0
                    Else
                        weight(idx) = r.Cells.Item(36 + idx, 14).Value
                        If weight(idx) < 0 Then
                            MsgBox("Concentrated weight values must be >=0")
                            GoTo 100
                        End If
                        If maxWeight < weight(idx) Then
                            maxWeight = weight(idx)
                        End If
                    End If
                Next
                'concentrated weights
                ReDim xVals(4)
                ReDim yVals(4)
                weightCount = 0
                For idx = 1 To numNodes
                    If weight(idx) <> 0 Then
                        weightCount = weightCount + 1
                        iconSize = weight(idx) / maxWeight * 0.2 * span / 6
                        yVals(0) = nodeZ(idx) + iconSize + nodeDz(idx)
                        yVals(1) = nodeZ(idx) - iconSize + nodeDz(idx)
                        yVals(2) = nodeZ(idx) - iconSize + nodeDz(idx)
                        yVals(3) = nodeZ(idx) + iconSize + nodeDz(idx)
                        yVals(4) = nodeZ(idx) + iconSize + nodeDz(idx)
                        xVals(0) = nodeX(idx) - iconSize + nodeDx(idx)
                        xVals(1) = nodeX(idx) - iconSize + nodeDx(idx)
                        xVals(2) = nodeX(idx) + iconSize + nodeDx(idx)
                        xVals(3) = nodeX(idx) + iconSize + nodeDx(idx)
                        xVals(4) = nodeX(idx) - iconSize + nodeDx(idx)
                        If stepIdx = 0 And cycle = 1 Then
                            frameChart.SeriesCollection.NewSeries()
                        End If
                        ' The support counts add nothing here, so the weight series follow
                        ' directly after the rotational springs.
                        frameChart.SeriesCollection(weightCount + rSupportCount + zSupportCount + xSupportCount + rSpringCount + zSpringCount + xSpringCount + 2 + elemSeries + baseSeries).XValues = xVals
                        frameChart.SeriesCollection(weightCount + rSupportCount + zSupportCount + xSupportCount + rSpringCount + zSpringCount + xSpringCount + 2 + elemSeries + baseSeries).Values = yVals
                        frameChart.SeriesCollection(weightCount + rSupportCount + zSupportCount + xSupportCount + rSpringCount + zSpringCount + xSpringCount + 2 + elemSeries + baseSeries).Format.Line.Weight = 6.0F
                        frameChart.SeriesCollection(weightCount + rSupportCount + zSupportCount + xSupportCount + rSpringCount + zSpringCount + xSpringCount + 2 + elemSeries + baseSeries).Border.Color = RGB(0, 0, 0)
                    End If
                Next
203:                'defines the primary x axis
                ' Axis limits are fixed to the node bounds plus or minus 0.1·span in every frame,
                ' so the view does not rescale as the shape moves.
                axisX = frameChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
                axisX.HasMajorGridlines = False
                axisX.HasMinorGridlines = False
                axisX.MajorTickMark = CType(-1, Excel.XlTickMark)
                axisX.MinorTickMark = CType(0, Excel.XlTickMark)
                axisX.Border.LineStyle = True
                CObj(axisX).ExcelAxisGroup.xlPrimary.Format = False
                axisX.MaximumScale = maxX + 0.1 * span
                axisX.MinimumScale = minX - 0.1 * span
                'defines the primary y axis
                axisY = frameChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                axisY.HasMajorGridlines = False
                axisY.HasMinorGridlines = False
                axisY.MajorTickMark = CType(-1, Excel.XlTickMark)
                axisY.MinorTickMark = CType(0, Excel.XlTickMark)
                axisY.Border.LineStyle = True
                CObj(axisY).ExcelAxisGroup.xlPrimary.Format = False
                axisY.MaximumScale = maxZ + 0.1 * span
                axisY.MinimumScale = minZ - 0.1 * span
                frameChart.HasLegend = False
                ' DoEvents lets Excel repaint the chart and lets the control form handle a click
                ' on its checkbox between frames.
                System.Windows.Forms.Application.DoEvents()
            Next
        Next
100:
        ' This is the shared exit for normal completion, the stop checkbox and every validation
        ' message.
        controlForm.Close()
        modeForm.Dispose()
        Exit Sub
200:        'error message for input error
        ' Reached only through the On Error GoTo 200 set before the checks, and only for errors
        ' raised before error handling switches to Resume Next.
        errText = "Input Error"
        errStyle = MsgBoxStyle.Critical
        errTitle = "2D Frame"
        errResult = MsgBox(errText, errStyle, errTitle)
    End Sub
End Class
