Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class AddinModule
	Inherits AddinExpress.MSO.ADXAddinModule
	
	''' <summary>
	''' Takes no arguments and returns nothing; all input comes from the active sheet, and all
	''' output goes to that sheet and its chart. ExcelApp must already refer to the running Excel
	''' application, and the active sheet must be a worksheet, because otherwise the assignment to
	''' the Worksheet variable below fails and lands in ErrorHandler. Option Strict Off lets the
	''' Object-typed cell values convert implicitly to Double and Integer, and lets series members
	''' be set through late binding.
	''' </summary>
	Private Sub ShowHarmonicExcitation2DFrame()
		
		Dim cHeight, cWidth As Integer
		Dim SizeA, HeadA, SizeB As Double
		
		' Until the chart phase, errors go to ErrorHandler, which shows "Input Error". From the On
		' Error Resume Next further down, a failing chart statement is skipped instead.
		On Error GoTo ErrorHandler
		Dim Area() As Double
		Dim AverageEI, AverageSpring, AverageMoment As Double
		Dim CategoryAxis, ValueAxis As Excel.Axis
		Dim GotoColumn As Integer
		Dim LeftEdge, RightEdge, ColumnEdge As Double
		Dim Px(), Py(), ConcentratedWeight(), CosX() As Double
		Dim PxCount, PyCount, PressureCount, Counter, SpringRCount, SpringXCount, SpringYCount, MzCount, HingeICount, HingeJCount, DRCount, WeightCount, LoadXCount, LoadYCount, DXCount, DYCount As Integer
		Dim HeadB, OffsetX, OffsetY As Double
		Dim DistributedLoad(), Density(), NodeDR(), NodeDX(), NodeDY(), EI(), Inertia(), E() As Double
		Dim NodeI(), NodeJ() As Integer
		Dim LoadXJ(), LoadYJ() As Double
		Dim i, n As Integer
		Dim ChartLeft As Double
		Dim ElementLength(), DeltaX(), DeltaY() As Double
		Dim MaxNodeForce, MaxPx, MaxPy, MaxWeight, MaxEI, MaxSpring, PlotSize, MaxMoment, MaxElementLoad, MaxLoadX, MaxLoadY, xmax, ymax, MinEI, MinSpring, MinMoment, xmin, ymin As Double
		Dim Mz() As Double
		Dim chartobjects As Excel.ChartObjects
		Dim ChartObject As Excel.ChartObject
		Dim NumberOfNodes, NumberOfElements As Integer
		Dim Chart As Excel.Chart
		Dim NodeX(), NodeY() As Double
		Dim CellRange As Excel.Range
		Dim SpringR(), CosY() As Double
		Dim WorksheetName As String
		Dim LoadXI(), LoadYI() As Double
		Dim SpringX(), SpringY() As Double
		Dim ActiveSheet As Excel.Worksheet = ExcelApp.ActiveSheet
		
		CellRange = ActiveSheet.Range("A1")
		' Cells is relative to A1, so Cells(r, c) is sheet row r, column c; this reads the title
		' in B3. Every check below jumps to label 100, which still restores screen updating and
		' moves the selection.
		If Not CellRange.Cells(3, 2).Value = "Harmonic Excitation 2D Frame Module" Then
			MsgBox("Harmonic Excitation 2D Frame Module template needs to be loaded.", , "2D Frame")
			GoTo 100
		End If
		' The first element row (row 6, columns B to I) must be fully numeric. IsNumeric returns
		' False for an empty cell, so this also guarantees at least one element before EI(1) is
		' read later.
		For i = 0 To 7
			If Not IsNumeric(CellRange.Cells(6, 2 + i).Value) Then
				MsgBox("2D Frame template needs to be loaded; or it has" & VB.Chr(13) & VB.Chr(10) & "been changed and needs to be reloaded; or" & VB.Chr(13) & VB.Chr(10) & "there is insufficient beam data", , "2D Frame")
				GoTo 100
			End If
		Next 
		' Likewise, the first node row (row 37, columns B to D: node number, x and y) must be
		' numeric.
		For i = 0 To 2
			If Not IsNumeric(CellRange.Cells(37, 2 + i).Value) Then
				MsgBox("2D Frame template needs to be loaded; or it has" & VB.Chr(13) & VB.Chr(10) & "been changed and needs to be reloaded; or" & VB.Chr(13) & VB.Chr(10) & "there is insufficient beam data", , "2D Frame")
				GoTo 100
			End If
		Next 
		
		' These header checks pin the layout that every read below relies on: C5, G5, H5, P3 and
		' the row-36 headers for node number, x, y and Px. If a template column moves, these
		' checks and every Cells index below must change together.
		If Not CellRange.Cells(5, 3).Value = "node i" Then
			MsgBox("2D Frame template needs to be loaded; or it has" & VB.Chr(13) & VB.Chr(10) & "been changed and needs to be reloaded; or" & VB.Chr(13) & VB.Chr(10) & "there is insufficient beam data", , "2D Frame")
			GoTo 100
		End If
		If Not CellRange.Cells(3, 16).Value = "About" Then
			MsgBox("2D Frame template needs to be loaded; or it has" & VB.Chr(13) & VB.Chr(10) & "been changed and needs to be reloaded; or" & VB.Chr(13) & VB.Chr(10) & "there is insufficient beam data", , "2D Frame")
			GoTo 100
		End If
		
		If Not CellRange.Cells(5, 7).Value = "E" Then
			MsgBox("2D Frame template needs to be loaded; or it has" & VB.Chr(13) & VB.Chr(10) & "been changed and needs to be reloaded; or" & VB.Chr(13) & VB.Chr(10) & "there is insufficient beam data", , "2D Frame")
			GoTo 100
		End If
		
		If Not CellRange.Cells(5, 8).Value = "I" Then
			MsgBox("2D Frame template needs to be loaded; or it has" & VB.Chr(13) & VB.Chr(10) & "been changed and needs to be reloaded; or" & VB.Chr(13) & VB.Chr(10) & "there is insufficient beam data", , "2D Frame")
			GoTo 100
		End If
		
		If Not CellRange.Cells(36, 2).Value = "Node #" Then
			MsgBox("2D Frame template needs to be loaded; or it has" & VB.Chr(13) & VB.Chr(10) & "been changed and needs to be reloaded; or" & VB.Chr(13) & VB.Chr(10) & "there is insufficient beam data", , "2D Frame")
			GoTo 100
		End If
		
		If Not CellRange.Cells(36, 3).Value = "x" Then
			MsgBox("2D Frame template needs to be loaded; or it has" & VB.Chr(13) & VB.Chr(10) & "been changed and needs to be reloaded; or" & VB.Chr(13) & VB.Chr(10) & "there is insufficient beam data", , "2D Frame")
			GoTo 100
		End If
		
		If Not CellRange.Cells(36, 4).Value = "y" Then
			MsgBox("2D Frame template needs to be loaded; or it has" & VB.Chr(13) & VB.Chr(10) & "been changed and needs to be reloaded; or" & VB.Chr(13) & VB.Chr(10) & "there is insufficient beam data", , "2D Frame")
			GoTo 100
		End If
		
		If Not CellRange.Cells(36, 8).Value = "Px" Then
			MsgBox("2D Frame template needs to be loaded; or it has" & VB.Chr(13) & VB.Chr(10) & "been changed and needs to be reloaded; or" & VB.Chr(13) & VB.Chr(10) & "there is insufficient beam data", , "2D Frame")
			GoTo 100
		End If
		
		
		' Clears any non-numeric cell in the 30 element rows, columns B to P, so text entries read
		' as empty from here on. The counting loops stop at the first empty cell in column C, and
		' later reads treat an empty cell as zero or as not given. A text label in column B is
		' cleared as well.
		For i = 0 To 29
			For n = 0 To 14
				If Not IsNumeric(CellRange.Cells(6 + i, 2 + n).Value) Then
					CellRange.Cells(6 + i, 2 + n).ClearContents()
				End If
			Next 
		Next 
		
		' Applies the same cleanup to the 30 node rows, columns B to Q.
		For i = 0 To 29
			For n = 0 To 15
				If Not IsNumeric(CellRange.Cells(37 + i, 2 + n).Value) Then
					CellRange.Cells(37 + i, 2 + n).ClearContents()
				End If
			Next 
		Next 
		
		' Screen updating is turned back on both at label 100 and in ErrorHandler, so every exit
		' path restores it.
		ExcelApp.ScreenUpdating = False
		WorksheetName = ActiveSheet.Name
		
		
		'find number of the last node
		Counter = 0
		' Counts consecutive filled cells in column C from row 37 downward, so the first empty
		' cell ends the node list and hides any nodes after a gap. The count is capped at 30,
		' matching the 30 rows cleaned above.
		While Not IsNothing(CellRange.Cells(37 + Counter, 3).Value)
			Counter = Counter + 1
			If Counter > 30 Then
				Counter = 30
				Exit While
			End If
		End While
		NumberOfNodes = Counter
		
		' The node arrays are sized NumberOfNodes and used from index 1, so node number n maps
		' directly to index n and index 0 is never used.
		ReDim NodeX(NumberOfNodes)
		ReDim NodeY(NumberOfNodes)
		ReDim Px(NumberOfNodes)
		ReDim Py(NumberOfNodes)
		ReDim SpringX(NumberOfNodes)
		ReDim SpringY(NumberOfNodes)
		ReDim SpringR(NumberOfNodes)
		ReDim Mz(NumberOfNodes)
		ReDim NodeDX(NumberOfNodes)
		ReDim NodeDY(NumberOfNodes)
		ReDim NodeDR(NumberOfNodes)
		ReDim ConcentratedWeight(NumberOfNodes)
		
		'find number of the last element
		Counter = 0
		' Counts elements the same way, using column C (node i) from row 6, also capped at 30.
		While Not IsNothing(CellRange.Cells(6 + Counter, 3).Value)
			Counter = Counter + 1
			If Counter > 30 Then
				Counter = 30
				Exit While
			End If
		End While
		NumberOfElements = Counter
		ReDim NodeI(NumberOfElements)
		ReDim NodeJ(NumberOfElements)
		ReDim ElementLength(NumberOfElements)
		ReDim DeltaX(NumberOfElements)
		ReDim DeltaY(NumberOfElements)
		ReDim LoadXI(NumberOfElements)
		ReDim LoadXJ(NumberOfElements)
		ReDim LoadYI(NumberOfElements)
		ReDim LoadYJ(NumberOfElements)
		ReDim EI(NumberOfElements)
		ReDim Area(NumberOfElements)
		ReDim Density(NumberOfElements)
		ReDim DistributedLoad(NumberOfElements)
		ReDim CosX(NumberOfElements)
		ReDim CosY(NumberOfElements)
		ReDim E(NumberOfElements)
		ReDim Inertia(NumberOfElements)
		
		'extract node information from sheet
		Counter = 0
		
		' Node table, row 36+i: C x, D y, E prescribed x displacement, F prescribed y
		' displacement, G prescribed rotation, H Px, I Py, J Mz, K x spring, L y spring, M
		' rotational spring, N concentrated weight.
		For i = 1 To NumberOfNodes
			NodeX(i) = CellRange.Cells(36 + i, 3).Value
			NodeY(i) = CellRange.Cells(36 + i, 4).Value
		Next 
		
		
		For i = 1 To NumberOfElements
			
			' Element table, row 5+i: B label, C node i, D hinge-at-i flag, E node j, F hinge-at-j
			' flag, G E, H I, I Area, J Density.
			NodeI(i) = CellRange.Cells(5 + i, 3).Value
			' This pass checks only the upper bound. Zero and negative node numbers are rejected
			' in the second pass, before any coordinate is looked up by node number.
			If NodeI(i) > NumberOfNodes Then
				MsgBox("element node number not defined")
				GoTo 100
			End If
			
			NodeJ(i) = CellRange.Cells(5 + i, 5).Value
			Counter = Counter + 1
			
			If NodeJ(i) > NumberOfNodes Then
				MsgBox("element node number not defined")
				GoTo 100
			End If
			
			
			'extract element information from sheet
			E(i) = CellRange.Cells(5 + i, 7).Value
			' Every element's E is forced to 30000000, and the cell is rewritten so the sheet
			' shows the value actually used.
			If Not E(i) = 30000000.0 Then
				CellRange.Cells(5 + i, 7).Value = 30000000
				E(i) = 30000000.0
			End If
			
			If i > 1 Then
				If E(i) = 0 Then E(i) = E(i - 1)
			End If
			
			Inertia(i) = CellRange.Cells(5 + i, 8).Value
			If Inertia(i) < 1 Then
				CellRange.Cells(5 + i, 8).Value = 1
				Inertia(i) = 1
			End If
			If Inertia(i) > 10 Then
				CellRange.Cells(5 + i, 8).Value = 10
				Inertia(i) = 10
			End If
			If i > 1 Then
				If Inertia(i) = 0 Then Inertia(i) = Inertia(i - 1)
			End If
			EI(i) = E(i) * Inertia(i)
			
			Area(i) = CellRange.Cells(5 + i, 9).Value
			If i > 1 Then
				If Area(i) = 0 Then Area(i) = Area(i - 1)
			End If
			
			Density(i) = CellRange.Cells(5 + i, 10).Value
			' DistributedLoad only decides below whether pressure markers are drawn. It does not affect
			' their size.
			DistributedLoad(i) = Area(i) * Density(i)
			
		Next 
		
		' Seeding the minimum and maximum with element 1 is valid because the row-6 check above
		' guarantees at least one element.
		MaxEI = EI(1)
		MinEI = EI(1)
		AverageEI = 0.0
		'find min and max EI
		For i = 1 To NumberOfElements
			If MaxEI < EI(i) Then
				MaxEI = EI(i)
			End If
			If MinEI > EI(i) Then
				MinEI = EI(i)
			End If
			AverageEI = AverageEI + EI(i)
		Next 
		' MinEI, MaxEI and AverageEI set the thresholds that choose each element's line weight in
		' the chart.
		AverageEI = AverageEI / NumberOfElements 'average EI
		
		PlotSize = 0.0
		
		' In this second pass over the elements, node numbers are reread and validated before
		' NodeX and NodeY are indexed by them. Lengths and direction cosines are then derived.
		For i = 1 To NumberOfElements
			
			'node numbers must be >0
			NodeI(i) = CellRange.Cells(5 + i, 3).Value
			If NodeI(i) <= 0 Then
				MsgBox("node number i must be > 0")
				GoTo 100
			End If
			
			NodeJ(i) = CellRange.Cells(5 + i, 5).Value
			If NodeJ(i) <= 0 Then
				MsgBox("node number j must be > 0")
				GoTo 100
			End If
			
			If NodeI(i) = NodeJ(i) Then 'check that node i is not the same as node j
				MsgBox("node number i must be different than node number j for the same element")
				GoTo 100
			End If
			
			'calculate DeltaX and DeltaY values
			DeltaX(i) = System.Math.Abs(NodeX(NodeJ(i)) - NodeX(NodeI(i)))
			DeltaY(i) = System.Math.Abs(NodeY(NodeJ(i)) - NodeY(NodeI(i)))
			ElementLength(i) = (DeltaX(i) ^ 2 + DeltaY(i) ^ 2) ^ 0.5
			' Distinct node numbers with identical coordinates give zero length and stop here. As
			' a result, no element reaches the cosine cases with both differences zero.
			If ElementLength(i) <= 0 Then
				MsgBox("element length must be > 0")
				GoTo 100
			End If
			
			'calculate cosine and sine values of inclined elements
			
			If NodeX(NodeJ(i)) > NodeX(NodeI(i)) Then
				If NodeY(NodeJ(i)) = NodeY(NodeI(i)) Then
					CosX(i) = 1.0
					CosY(i) = 0.0
				End If
			End If
			
			If NodeX(NodeJ(i)) > NodeX(NodeI(i)) Then
				If NodeY(NodeJ(i)) > NodeY(NodeI(i)) Then
					CosX(i) = DeltaX(i) / ElementLength(i)
					CosY(i) = DeltaY(i) / ElementLength(i)
				End If
			End If
			
			If NodeX(NodeJ(i)) = NodeX(NodeI(i)) Then
				If NodeY(NodeJ(i)) > NodeY(NodeI(i)) Then
					CosX(i) = 0
					CosY(i) = 1
				End If
			End If
			
			If NodeX(NodeJ(i)) < NodeX(NodeI(i)) Then
				If NodeY(NodeJ(i)) > NodeY(NodeI(i)) Then
					CosX(i) = -1 * DeltaX(i) / ElementLength(i)
					CosY(i) = DeltaY(i) / ElementLength(i)
				End If
			End If
			
			If NodeX(NodeJ(i)) < NodeX(NodeI(i)) Then
				If NodeY(NodeJ(i)) = NodeY(NodeI(i)) Then
					CosX(i) = -1
					CosY(i) = 0
				End If
			End If
			
			If NodeX(NodeJ(i)) < NodeX(NodeI(i)) Then
				If NodeY(NodeJ(i)) < NodeY(NodeI(i)) Then
					CosX(i) = -1 * DeltaX(i) / ElementLength(i)
					CosY(i) = -1 * DeltaY(i) / ElementLength(i)
				End If
			End If
			
			If NodeX(NodeJ(i)) = NodeX(NodeI(i)) Then
				If NodeY(NodeJ(i)) < NodeY(NodeI(i)) Then
					CosX(i) = 0
					CosY(i) = -1
				End If
			End If
			
			If NodeX(NodeJ(i)) > NodeX(NodeI(i)) Then
				If NodeY(NodeJ(i)) < NodeY(NodeI(i)) Then
					CosX(i) = DeltaX(i) / ElementLength(i)
					CosY(i) = -1 * DeltaY(i) / ElementLength(i)
				End If
			End If
			
		Next 
		
		
		'define minimum and maximum x and y values serving NodeX() and NodeY() arrays
		xmin = NodeX(1)
		xmax = NodeX(1)
		ymin = NodeY(1)
		ymax = NodeY(1)
		
		' The bounding box covers every node in the table, including nodes that no element uses.
		For i = 1 To NumberOfNodes
			If xmin > NodeX(i) Then
				xmin = NodeX(i)
			End If
			If xmax < NodeX(i) Then
				xmax = NodeX(i)
			End If
			If ymin > NodeY(i) Then
				ymin = NodeY(i)
			End If
			If ymax < NodeY(i) Then
				ymax = NodeY(i)
			End If
		Next 
		
		' If one extent is under a tenth of the other, the smaller one is widened to exactly a
		' tenth, so a straight line of nodes still gets a usable aspect ratio. Example: x from 0
		' to 10 with every y equal to 0 gives ymax = 1.
		If Math.Abs(xmax - xmin) < 0.1 * Math.Abs(ymax - ymin) Then
			xmax = xmin + 0.1 * Math.Abs(ymax - ymin)
		End If
		If Math.Abs(ymax - ymin) < 0.1 * Math.Abs(xmax - xmin) Then
			ymax = ymin + 0.1 * Math.Abs(xmax - xmin)
		End If
		
		' PlotSize starts at zero and becomes the larger of the two extents. Arrows, springs and
		' supports below are sized from it, and the axes are padded by a tenth of it.
		If PlotSize < Math.Abs(xmax - xmin) Then
			PlotSize = Math.Abs(xmax - xmin)
		End If
		If PlotSize < Math.Abs(ymax - ymin) Then
			PlotSize = Math.Abs(ymax - ymin)
		End If
		
		' From here on, a failing statement is skipped and the next one runs, so an error while
		' drawing leaves a partial chart with no message.
		On Error Resume Next
		
		'delete old chart
		ActiveSheet.ChartObjects("2D Frame Model").Delete()
		
		chartobjects = ActiveSheet.ChartObjects
		' The longer side gets 400 points, and the other side scales with the extents but never
		' drops below 150. Example: an x span of 10 and a y span of 20 give height 400 and width
		' 200; an x span of 1 and a y span of 20 would give 20, which is raised to 150.
		If (System.Math.Abs(ymax - ymin) >= System.Math.Abs(xmax - xmin)) Then
			cHeight = 400
			cWidth = CInt(400 * (xmax - xmin) / (ymax - ymin))
			If (cWidth < 150) Then
				cWidth = 150
			End If
		End If
		' The strict comparison leaves equal extents to the branch above, which gives a 400 by 400
		' chart.
		If (System.Math.Abs(xmax - xmin) > System.Math.Abs(ymax - ymin)) Then
			cWidth = 400
			cHeight = CInt(400 * (ymax - ymin) / (xmax - xmin))
			If (cHeight < 150) Then
				cHeight = 150
			End If
		End If
		ChartLeft = 0
		
		' Add 17 columns of width
		For i = 1 To 17
			ChartLeft = ChartLeft + CellRange(1, i).Width
		Next 
		
		' ChartLeft is the right edge of column Q, so the chart starts at column R, 25 points from
		' the top. Label 100 repeats the same sum to find where the chart ends.
		ChartObject = chartobjects.Add(ChartLeft, 25, cWidth, cHeight)
		Chart = ChartObject.Chart
		With Chart
			' This is the name the Delete call above looks for on the next run.
			.Parent.Name = "2D Frame Model"
		End With
		
		' Each element is drawn as three points: node i, the midpoint and node j. The midpoint
		' exists to carry the element label.
		Dim ChartX(2), ChartY(2) As Double
		' Element i becomes series i. Each later group indexes its series as the running total of
		' the counts of all groups drawn before it, so adding, removing or reordering a group
		' means updating every index after it.
		For i = 1 To NumberOfElements
			ChartY(0) = NodeY(NodeI(i))
			ChartY(1) = (NodeY(NodeI(i)) + NodeY(NodeJ(i))) / 2
			ChartY(2) = NodeY(NodeJ(i))
			ChartX(0) = NodeX(NodeI(i))
			ChartX(1) = (NodeX(NodeI(i)) + NodeX(NodeJ(i))) / 2
			ChartX(2) = NodeX(NodeJ(i))
			Chart.SeriesCollection().NewSeries()
			Chart.SeriesCollection(i).XValues = ChartX
			Chart.SeriesCollection(i).Values = ChartY
			' The chart type is reassigned for the whole chart after each new series. Later groups
			' that show markers set MarkerStyle on their own series.
			Chart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
			' Line weight is chosen by EI band. Below the midpoint of the average and the minimum
			' gives 1, above the midpoint of the average and the maximum gives 5, and anything
			' else gives 3. Example: EI values of 30e6, 150e6 and 300e6 average 160e6, so the
			' bands split at 95e6 and 230e6 and the weights are 1, 3 and 5. With every EI equal,
			' each element gets 3.
			If EI(i) < (AverageEI + MinEI) / 2 Then
				Chart.SeriesCollection(i).Format.Line.Weight = 1.0F
			End If
			If EI(i) >= (AverageEI + MinEI) / 2 And EI(i) <= (AverageEI + MaxEI) / 2 Then
				Chart.SeriesCollection(i).Format.Line.Weight = 3.0F
			End If
			If EI(i) > (AverageEI + MaxEI) / 2 Then
				Chart.SeriesCollection(i).Format.Line.Weight = 5.0F
			End If
			Chart.SeriesCollection(i).Border.Color = RGB(0, 0, 0)
			' Data labels are created for all three points, then their texts are replaced. The
			' midpoint shows the element label from column B, and the ends show the node numbers
			' from columns C and E as displayed in the cells.
			Chart.SeriesCollection(i).ApplyDataLabels(AutoText:=True, LegendKey:=False, ShowSeriesName:=False, ShowCategoryName:=True, ShowValue:=False, ShowPercentage:=False, ShowBubbleSize:=False)
			Chart.SeriesCollection(i).Points(2).DataLabel.Text = CellRange.Cells(5 + i, 2).Text
			Chart.SeriesCollection(i).Points(1).DataLabel.Text = CellRange.Cells(5 + i, 3).Text
			Chart.SeriesCollection(i).Points(3).DataLabel.Text = CellRange.Cells(5 + i, 5).Text
			With Chart.SeriesCollection(i).Characters(Start:=1, Length:=2).Font
				.Name = "Arial"
				.FontStyle = "Regular"
				.Size = 8
				.Strikethrough = False
				.Superscript = False
				.Subscript = False
				.OutlineFont = False
				.Shadow = False
			End With
			' All labels get an opaque white fill first, then the two end labels are recolored
			' yellow so the node numbers stand apart from the element label.
			With Chart.SeriesCollection(i).DataLabels.Format.Fill
				.Visible = True
				.Solid()
				.ForeColor.RGB = RGB(255, 255, 255)
				.Transparency = 0
			End With
			Chart.SeriesCollection(i).DataLabels.Position = Excel.XlDataLabelPosition.xlLabelPositionCenter
			Chart.SeriesCollection(i).DataLabels(1).Format.Fill.Forecolor.RGB = RGB(255, 255, 0)
			Chart.SeriesCollection(i).DataLabels(3).Format.Fill.Forecolor.RGB = RGB(255, 255, 0)
		Next 
		
		' An empty Px cell counts as zero, and MaxPx keeps the largest magnitude.
		MaxPx = 0.0
		For i = 1 To NumberOfNodes
			If IsNothing(CellRange.Cells(36 + i, 8).Value) Then
				Px(i) = 0.0
			Else
				Px(i) = CellRange.Cells(36 + i, 8).Value
			End If
			If System.Math.Abs(Px(i)) > MaxPx Then MaxPx = System.Math.Abs(Px(i))
		Next 
		
		MaxPy = 0.0
		For i = 1 To NumberOfNodes
			If IsNothing(CellRange.Cells(36 + i, 9).Value) Then
				Py(i) = 0.0
			Else
				Py(i) = CellRange.Cells(36 + i, 9).Value
			End If
			If System.Math.Abs(Py(i)) > MaxPy Then MaxPy = System.Math.Abs(Py(i))
		Next 
		
		' Px and Py share one scale, the largest force magnitude in either direction, so arrow
		' lengths are comparable across directions. If every force is zero, no arrow is drawn, so
		' the division by MaxNodeForce never runs with a zero divisor.
		If (MaxPx < MaxPy) Then
			MaxNodeForce = MaxPy
		Else
			MaxNodeForce = MaxPx
		End If
		
		'concentrated node forces in x direction
		Counter = 0
		ReDim ChartX(4)
		ReDim ChartY(4)
		PxCount = 0
		For i = 1 To NumberOfNodes
			
			' Only non-zero forces get an arrow, and PxCount numbers them so their series follow
			' the element series. The signed SizeA puts the tail on the side opposite the force
			' direction, so the tip sits on the node and the arrow points along the force.
			' Example: PlotSize 10, Px 5 and a largest force of 10 give SizeA 0.5 and SizeB 0.125,
			' a tail 0.5 left of the node and barbs 0.125 back from the tip.
			If Px(i) <> 0 Then
				PxCount = PxCount + 1
				
				If Px(i) > 0 Then
					SizeA = 0.1 * PlotSize * System.Math.Abs(Px(i) / MaxNodeForce)
					SizeB = 0.25 * SizeA
				Else
					SizeA = -0.1 * PlotSize * System.Math.Abs(Px(i) / MaxNodeForce)
					SizeB = 0.25 * SizeA
				End If
				
				' The points run tail, tip, one barb, tip, other barb, so a single connected line
				' draws both the shaft and the head.
				ChartY(0) = NodeY(i)
				ChartY(1) = NodeY(i)
				ChartY(2) = NodeY(i) + SizeB
				ChartY(3) = NodeY(i)
				ChartY(4) = NodeY(i) - SizeB
				ChartX(0) = NodeX(i) - SizeA
				ChartX(1) = NodeX(i)
				ChartX(2) = NodeX(i) - SizeB
				ChartX(3) = NodeX(i)
				ChartX(4) = NodeX(i) - SizeB
				
				Chart.SeriesCollection().NewSeries()
				Chart.SeriesCollection(PxCount + NumberOfElements).XValues = ChartX
				Chart.SeriesCollection(PxCount + NumberOfElements).Values = ChartY
				Chart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				Chart.SeriesCollection(PxCount + NumberOfElements).Format.Line.Weight = 1.5F
				Chart.SeriesCollection(PxCount + NumberOfElements).Border.Color = RGB(0, 191, 255)
				
			End If
			
		Next 
		
		'concentrated node forces in y direction
		ReDim ChartX(4)
		ReDim ChartY(4)
		PyCount = 0
		For i = 1 To NumberOfNodes
			
			If Py(i) <> 0 Then
				PyCount = PyCount + 1
				
				' The sign test is reversed compared with Px. A negative Py gets a positive SizeA,
				' which puts the tail above the node so the arrow points down; a positive Py puts
				' the tail below so the arrow points up.
				If Py(i) < 0 Then
					SizeA = 0.1 * PlotSize * System.Math.Abs(Py(i) / MaxNodeForce)
					SizeB = 0.25 * SizeA
				Else
					SizeA = -0.1 * PlotSize * System.Math.Abs(Py(i) / MaxNodeForce)
					SizeB = 0.25 * SizeA
				End If
				
				' The points use the same tail, tip, barb, tip, barb order as the Px arrows,
				' turned vertical. The barbs sit SizeB to each side and SizeB back toward the
				' tail.
				ChartY(0) = NodeY(i) + SizeA
				ChartY(1) = NodeY(i)
				ChartY(2) = NodeY(i) + SizeB
				ChartY(3) = NodeY(i)
				ChartY(4) = NodeY(i) + SizeB
				ChartX(0) = NodeX(i)
				ChartX(1) = NodeX(i)
				ChartX(2) = NodeX(i) + SizeB
				ChartX(3) = NodeX(i)
				ChartX(4) = NodeX(i) - SizeB
				
				Chart.SeriesCollection().NewSeries()
				' Py arrows come after all Px arrows, hence the PxCount term in the index.
				Chart.SeriesCollection(PyCount + PxCount + NumberOfElements).XValues = ChartX
				Chart.SeriesCollection(PyCount + PxCount + NumberOfElements).Values = ChartY
				Chart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				Chart.SeriesCollection(PyCount + PxCount + NumberOfElements).Format.Line.Weight = 1.5F
				Chart.SeriesCollection(PyCount + PxCount + NumberOfElements).Border.Color = RGB(0, 191, 255)
				
			End If
			
		Next 
		
		'element loads
		MaxLoadX = 0.0
		For i = 1 To NumberOfElements
			If IsNothing(CellRange.Cells(5 + i, 13).Value) Then
				LoadXI(i) = 0.0
			Else
				LoadXI(i) = 0.0 'prescribed displacement
			End If
			If IsNothing(CellRange.Cells(5 + i, 14).Value) Then
				LoadXJ(i) = 0.0
			Else
				LoadXJ(i) = 0.0 'prescribed displacement
			End If
			
			If System.Math.Abs(LoadXI(i)) > MaxLoadX Then
				MaxLoadX = System.Math.Abs(LoadXI(i))
			End If
			If System.Math.Abs(LoadXJ(i)) > MaxLoadX Then
				MaxLoadX = System.Math.Abs(LoadXJ(i))
			End If
		Next 
		
		MaxLoadY = 0.0
		For i = 1 To NumberOfElements
			If IsNothing(CellRange.Cells(5 + i, 15).Value) Then
				LoadYI(i) = 0.0
			Else
				LoadYI(i) = 0.0 'prescribed displacement
			End If
			If IsNothing(CellRange.Cells(5 + i, 16).Value) Then
				LoadYJ(i) = 0.0
			Else
				LoadYJ(i) = 0.0 'prescribed displacement
			End If
			
			If System.Math.Abs(LoadYI(i)) > MaxLoadY Then
				MaxLoadY = System.Math.Abs(LoadYI(i))
			End If
			If System.Math.Abs(LoadYJ(i)) > MaxLoadY Then
				MaxLoadY = System.Math.Abs(LoadYJ(i))
			End If
		Next 
		
		If MaxLoadX > MaxLoadY Then
			MaxElementLoad = MaxLoadX
		Else
			MaxElementLoad = MaxLoadY
		End If
		
		ReDim ChartX(23)
		ReDim ChartY(23)
		LoadXCount = 0
		For i = 1 To NumberOfElements
			
			If Not LoadXI(i) = 0 Or Not LoadXJ(i) = 0 Then
				LoadXCount = LoadXCount + 1
				If LoadXI(i) > 0 Then
					SizeA = 0.1 * PlotSize * System.Math.Abs(LoadXI(i) / MaxElementLoad)
				End If
				If LoadXI(i) <= 0 Then
					SizeA = -0.1 * PlotSize * System.Math.Abs(LoadXI(i) / MaxElementLoad)
				End If
				HeadA = 0.25 * SizeA
				If LoadXJ(i) > 0 Then
					SizeB = 0.1 * PlotSize * System.Math.Abs(LoadXJ(i) / MaxElementLoad)
				End If
				If LoadXJ(i) <= 0 Then
					SizeB = -0.1 * PlotSize * System.Math.Abs(LoadXJ(i) / MaxElementLoad)
				End If
				HeadB = 0.25 * SizeB
				
				ChartY(1) = NodeY(NodeI(i))
				ChartY(0) = ChartY(1) - HeadA
				ChartY(2) = ChartY(1) + HeadA
				ChartY(3) = ChartY(1)
				ChartY(4) = ChartY(1)
				ChartY(19) = NodeY(NodeJ(i))
				ChartY(20) = NodeY(NodeJ(i))
				ChartY(21) = ChartY(20) - HeadB
				ChartY(22) = ChartY(20)
				ChartY(23) = ChartY(20) + HeadB
				ChartY(5) = (2 * ChartY(4) + ChartY(19)) / 3
				ChartY(6) = (2 * ChartY(1) + ChartY(22)) / 3
				ChartY(7) = ChartY(6) - (2 * HeadA + HeadB) / 3
				ChartY(8) = ChartY(6)
				ChartY(9) = ChartY(6) + (2 * HeadA + HeadB) / 3
				ChartY(10) = ChartY(6)
				ChartY(11) = ChartY(5)
				ChartY(12) = (ChartY(4) + 2 * ChartY(19)) / 3
				ChartY(13) = (ChartY(1) + 2 * ChartY(22)) / 3
				ChartY(14) = ChartY(13) + (HeadA + 2 * HeadB) / 3
				ChartY(15) = ChartY(13)
				ChartY(16) = ChartY(13) - (HeadA + 2 * HeadB) / 3
				ChartY(17) = ChartY(13)
				ChartY(18) = ChartY(12)
				ChartX(1) = NodeX(NodeI(i))
				ChartX(0) = ChartX(1) - HeadA
				ChartX(2) = ChartX(1) - HeadA
				ChartX(3) = ChartX(1)
				ChartX(4) = ChartX(1) - SizeA
				ChartX(19) = NodeX(NodeJ(i)) - SizeB
				ChartX(20) = NodeX(NodeJ(i))
				ChartX(21) = ChartX(20) - HeadB
				ChartX(22) = ChartX(20)
				ChartX(23) = ChartX(20) - HeadB
				ChartX(5) = (2 * ChartX(4) + ChartX(19)) / 3
				ChartX(6) = (2 * ChartX(1) + ChartX(20)) / 3
				ChartX(7) = ChartX(6) - (2 * HeadA + HeadB) / 3
				ChartX(8) = ChartX(6)
				ChartX(9) = ChartX(6) - (2 * HeadA + HeadB) / 3
				ChartX(10) = ChartX(6)
				ChartX(11) = ChartX(5)
				ChartX(12) = (ChartX(4) + 2 * ChartX(19)) / 3
				ChartX(13) = (ChartX(1) + 2 * ChartX(20)) / 3
				ChartX(14) = ChartX(13) - (HeadA + 2 * HeadB) / 3
				ChartX(15) = ChartX(13)
				ChartX(16) = ChartX(13) - (HeadA + 2 * HeadB) / 3
				ChartX(17) = ChartX(13)
				ChartX(18) = ChartX(12)
				
				Chart.SeriesCollection().NewSeries()
				Chart.SeriesCollection(LoadXCount + PyCount + PxCount + NumberOfElements).XValues = ChartX
				Chart.SeriesCollection(LoadXCount + PyCount + PxCount + NumberOfElements).Values = ChartY
				Chart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				Chart.SeriesCollection(LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 1.5F
				Chart.SeriesCollection(LoadXCount + PyCount + PxCount + NumberOfElements).Border.Color = RGB(0, 255, 255)
				
			End If
		Next 
		
		ReDim ChartX(23)
		ReDim ChartY(23)
		LoadYCount = 0
		For i = 1 To NumberOfElements
			
			If Not LoadYI(i) = 0 Or Not LoadYJ(i) = 0 Then
				LoadYCount = LoadYCount + 1
				If LoadYI(i) < 0 Then
					SizeA = 0.1 * PlotSize * System.Math.Abs(LoadYI(i) / MaxElementLoad)
				End If
				If LoadYI(i) >= 0 Then
					SizeA = -0.1 * PlotSize * System.Math.Abs(LoadYI(i) / MaxElementLoad)
				End If
				HeadA = 0.25 * SizeA
				If LoadYJ(i) < 0 Then
					SizeB = 0.1 * PlotSize * System.Math.Abs(LoadYJ(i) / MaxElementLoad)
				End If
				If LoadYJ(i) >= 0 Then
					SizeB = -0.1 * PlotSize * System.Math.Abs(LoadYJ(i) / MaxElementLoad)
				End If
				HeadB = 0.25 * SizeB
				
				ChartY(1) = NodeY(NodeI(i))
				ChartY(0) = ChartY(1) + HeadA
				ChartY(2) = ChartY(1) + HeadA
				ChartY(3) = ChartY(1)
				ChartY(4) = ChartY(1) + SizeA
				ChartY(19) = NodeY(NodeJ(i)) + SizeB
				ChartY(20) = NodeY(NodeJ(i))
				ChartY(21) = ChartY(20) + HeadB
				ChartY(22) = ChartY(20)
				ChartY(23) = ChartY(20) + HeadB
				ChartY(5) = (2 * ChartY(4) + ChartY(19)) / 3
				ChartY(6) = (2 * ChartY(1) + ChartY(22)) / 3
				ChartY(7) = ChartY(6) + (2 * HeadA + HeadB) / 3
				ChartY(8) = ChartY(6)
				ChartY(9) = ChartY(6) + (2 * HeadA + HeadB) / 3
				ChartY(10) = ChartY(6)
				ChartY(11) = ChartY(5)
				ChartY(12) = (ChartY(4) + 2 * ChartY(19)) / 3
				ChartY(13) = (ChartY(1) + 2 * ChartY(22)) / 3
				ChartY(14) = ChartY(13) + (HeadA + 2 * HeadB) / 3
				ChartY(15) = ChartY(13)
				ChartY(16) = ChartY(13) + (HeadA + 2 * HeadB) / 3
				ChartY(17) = ChartY(13)
				ChartY(18) = ChartY(12)
				ChartX(1) = NodeX(NodeI(i))
				ChartX(0) = ChartX(1) + HeadA
				ChartX(2) = ChartX(1) - HeadA
				ChartX(3) = ChartX(1)
				ChartX(4) = ChartX(1)
				ChartX(19) = NodeX(NodeJ(i))
				ChartX(20) = ChartX(19)
				ChartX(21) = ChartX(19) - HeadB
				ChartX(22) = ChartX(19)
				ChartX(23) = ChartX(19) + HeadB
				ChartX(5) = (2 * ChartX(4) + ChartX(19)) / 3
				ChartX(6) = ChartX(5)
				ChartX(7) = ChartX(5) - (2 * HeadA + HeadB) / 3
				ChartX(8) = ChartX(5)
				ChartX(9) = ChartX(5) + (2 * HeadA + HeadB) / 3
				ChartX(10) = ChartX(5)
				ChartX(11) = ChartX(5)
				ChartX(12) = (ChartX(4) + 2 * ChartX(19)) / 3
				ChartX(13) = ChartX(12)
				ChartX(14) = ChartX(12) - (HeadA + 2 * HeadB) / 3
				ChartX(15) = ChartX(12)
				ChartX(16) = ChartX(12) + (HeadA + 2 * HeadB) / 3
				ChartX(17) = ChartX(12)
				ChartX(18) = ChartX(12)
				
				Chart.SeriesCollection().NewSeries()
				Chart.SeriesCollection(LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).XValues = ChartX
				Chart.SeriesCollection(LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Values = ChartY
				Chart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				Chart.SeriesCollection(LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 1.5F
				Chart.SeriesCollection(LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Border.Color = RGB(0, 255, 255)
				
			End If
		Next 
		
		'springs in x and y direction
		MaxSpring = 0.0
		' Starting MinSpring at Double.MaxValue lets the first given spring become the minimum.
		MinSpring = Double.MaxValue
		AverageSpring = 0.0
		' Counter carries on through the SpringY loop without a reset. The minimum, maximum and
		' running average therefore pool both x and y springs, and both directions use the same
		' weight bands.
		Counter = 0
		For i = 1 To NumberOfNodes
			If IsNothing(CellRange.Cells(36 + i, 11).Value) Then
				SpringX(i) = 0.0
			Else
				SpringX(i) = CellRange.Cells(36 + i, 11).Value
				' A negative rate aborts through label 100 after the chart already holds the
				' elements and force arrows, so that partial chart stays on the sheet.
				If SpringX(i) < 0 Then
					MsgBox("spring rate values must be >=0")
					GoTo 100
				End If
				' A cell holding zero still counts toward the statistics and can become MinSpring,
				' but it is not drawn, because drawing requires a non-zero rate.
				Counter = Counter + 1
				If MaxSpring < SpringX(i) Then
					MaxSpring = SpringX(i)
				End If
				If MinSpring > SpringX(i) Then
					MinSpring = SpringX(i)
				End If
				' This is a running mean: the old average times the old count, plus the new value,
				' divided by the new count. Example: rates of 100 then 300 give 100, then (100 +
				' 300) / 2 = 200.
				AverageSpring = (AverageSpring * (Counter - 1) + SpringX(i)) / Counter
			End If
		Next 
		
		For i = 1 To NumberOfNodes
			If IsNothing(CellRange.Cells(36 + i, 12).Value) Then
				SpringY(i) = 0.0
			Else
				SpringY(i) = CellRange.Cells(36 + i, 12).Value
				If SpringY(i) < 0 Then
					MsgBox("spring rate values must be >=0")
					GoTo 100
				End If
				Counter = Counter + 1
				If MaxSpring < SpringY(i) Then
					MaxSpring = SpringY(i)
				End If
				If MinSpring > SpringY(i) Then
					MinSpring = SpringY(i)
				End If
				AverageSpring = (AverageSpring * (Counter - 1) + SpringY(i)) / Counter
			End If
		Next 
		
		ReDim ChartX(8)
		ReDim ChartY(8)
		SpringXCount = 0
		For i = 1 To NumberOfNodes
			' Each x spring is a nine-point zigzag that ends in a short ground bar, reaching 6
			' times SizeA from the node, where SizeA is PlotSize / 60. Example: PlotSize 10 gives
			' SizeA of about 0.167, a spring reaching 1.0 from the node and a bar 0.5 tall.
			If SpringX(i) <> 0 Then
				SpringXCount = SpringXCount + 1
				SizeA = 0.1 * PlotSize / 6
				' Nodes at or right of the x midpoint of the bounding box get the spring on their
				' right, and the others on their left, so the spring points toward the nearer side
				' of the box.
				If NodeX(i) >= (xmax + xmin) / 2 Then
					ChartY(0) = NodeY(i)
					ChartY(1) = NodeY(i)
					ChartY(2) = NodeY(i) + 1.5 * SizeA
					ChartY(3) = NodeY(i) - 1.5 * SizeA
					ChartY(4) = NodeY(i) + 1.5 * SizeA
					ChartY(5) = NodeY(i)
					ChartY(6) = NodeY(i)
					ChartY(7) = NodeY(i) + 1.5 * SizeA
					ChartY(8) = NodeY(i) - 1.5 * SizeA
					ChartX(0) = NodeX(i)
					ChartX(1) = NodeX(i) + SizeA
					ChartX(2) = NodeX(i) + 1.5 * SizeA
					ChartX(3) = NodeX(i) + 2.5 * SizeA
					ChartX(4) = NodeX(i) + 3.5 * SizeA
					ChartX(5) = NodeX(i) + 4 * SizeA
					ChartX(6) = NodeX(i) + 6 * SizeA
					ChartX(7) = NodeX(i) + 6 * SizeA
					ChartX(8) = NodeX(i) + 6 * SizeA
				End If
				If NodeX(i) < (xmax + xmin) / 2 Then
					ChartY(0) = NodeY(i)
					ChartY(1) = NodeY(i)
					ChartY(2) = NodeY(i) + 1.5 * SizeA
					ChartY(3) = NodeY(i) - 1.5 * SizeA
					ChartY(4) = NodeY(i) + 1.5 * SizeA
					ChartY(5) = NodeY(i)
					ChartY(6) = NodeY(i)
					ChartY(7) = NodeY(i) + 1.5 * SizeA
					ChartY(8) = NodeY(i) - 1.5 * SizeA
					ChartX(0) = NodeX(i)
					ChartX(1) = NodeX(i) - SizeA
					ChartX(2) = NodeX(i) - 1.5 * SizeA
					ChartX(3) = NodeX(i) - 2.5 * SizeA
					ChartX(4) = NodeX(i) - 3.5 * SizeA
					ChartX(5) = NodeX(i) - 4 * SizeA
					ChartX(6) = NodeX(i) - 6 * SizeA
					ChartX(7) = NodeX(i) - 6 * SizeA
					ChartX(8) = NodeX(i) - 6 * SizeA
				End If
				
				Chart.SeriesCollection().NewSeries()
				Chart.SeriesCollection(SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).XValues = ChartX
				Chart.SeriesCollection(SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Values = ChartY
				Chart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				' Weight bands work like the EI bands, with weights 1, 2 and 3, using the pooled
				' translational statistics.
				If SpringX(i) < (AverageSpring + MinSpring) / 2 Then
					Chart.SeriesCollection(SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 1.0F
				End If
				If SpringX(i) >= (AverageSpring + MinSpring) / 2 And SpringX(i) <= (AverageSpring + MaxSpring) / 2 Then
					Chart.SeriesCollection(SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 2.0F
				End If
				If SpringX(i) > (AverageSpring + MaxSpring) / 2 Then
					Chart.SeriesCollection(SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 3.0
				End If
				Chart.SeriesCollection(SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Border.Color = RGB(0, 255, 127)
			End If
		Next 
		
		ReDim ChartX(8)
		ReDim ChartY(8)
		SpringYCount = 0
		For i = 1 To NumberOfNodes
			If SpringY(i) <> 0 Then
				SpringYCount = SpringYCount + 1
				SizeA = 0.1 * PlotSize / 6
				' Y springs run vertically, above the node when it is at or above the y midpoint
				' and below it otherwise, with the ground bar horizontal at the far end.
				If NodeY(i) >= (ymax + ymin) / 2 Then
					ChartY(0) = NodeY(i)
					ChartY(1) = NodeY(i) + SizeA
					ChartY(2) = NodeY(i) + 1.5 * SizeA
					ChartY(3) = NodeY(i) + 2.5 * SizeA
					ChartY(4) = NodeY(i) + 3.5 * SizeA
					ChartY(5) = NodeY(i) + 4 * SizeA
					ChartY(6) = NodeY(i) + 6 * SizeA
					ChartY(7) = NodeY(i) + 6 * SizeA
					ChartY(8) = NodeY(i) + 6 * SizeA
					ChartX(0) = NodeX(i)
					ChartX(1) = NodeX(i)
					ChartX(2) = NodeX(i) + 1.5 * SizeA
					ChartX(3) = NodeX(i) - 1.5 * SizeA
					ChartX(4) = NodeX(i) + 1.5 * SizeA
					ChartX(5) = NodeX(i)
					ChartX(6) = NodeX(i)
					ChartX(7) = NodeX(i) + 1.5 * SizeA
					ChartX(8) = NodeX(i) - 1.5 * SizeA
				End If
				If NodeY(i) < (ymax + ymin) / 2 Then
					ChartY(0) = NodeY(i)
					ChartY(1) = NodeY(i) - SizeA
					ChartY(2) = NodeY(i) - 1.5 * SizeA
					ChartY(3) = NodeY(i) - 2.5 * SizeA
					ChartY(4) = NodeY(i) - 3.5 * SizeA
					ChartY(5) = NodeY(i) - 4 * SizeA
					ChartY(6) = NodeY(i) - 6 * SizeA
					ChartY(7) = NodeY(i) - 6 * SizeA
					ChartY(8) = NodeY(i) - 6 * SizeA
					ChartX(0) = NodeX(i)
					ChartX(1) = NodeX(i)
					ChartX(2) = NodeX(i) + 1.5 * SizeA
					ChartX(3) = NodeX(i) - 1.5 * SizeA
					ChartX(4) = NodeX(i) + 1.5 * SizeA
					ChartX(5) = NodeX(i)
					ChartX(6) = NodeX(i)
					ChartX(7) = NodeX(i) + 1.5 * SizeA
					ChartX(8) = NodeX(i) - 1.5 * SizeA
				End If
				
				Chart.SeriesCollection().NewSeries()
				Chart.SeriesCollection(SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).XValues = ChartX
				Chart.SeriesCollection(SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Values = ChartY
				Chart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				If SpringY(i) < (AverageSpring + MinSpring) / 2 Then
					Chart.SeriesCollection(SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 1.0F
				End If
				If SpringY(i) >= (AverageSpring + MinSpring) / 2 And SpringY(i) <= (AverageSpring + MaxSpring) / 2 Then
					Chart.SeriesCollection(SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 2.0F
				End If
				If SpringY(i) > (AverageSpring + MaxSpring) / 2 Then
					Chart.SeriesCollection(SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 3.0F
				End If
				Chart.SeriesCollection(SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Border.Color = RGB(0, 255, 127)
			End If
		Next 
		
		'rotational springs
		MaxSpring = 0.0
		AverageSpring = 0.0
		MinSpring = Double.MaxValue
		Counter = 0
		For i = 1 To NumberOfNodes
			If IsNothing(CellRange.Cells(36 + i, 13).Value) Then
				SpringR(i) = 0.0
			Else
				SpringR(i) = CellRange.Cells(36 + i, 13).Value
				If SpringR(i) < 0 Then
					MsgBox("spring rate values must be >=0")
					GoTo 100
				End If
				Counter = Counter + 1
				If MaxSpring < SpringR(i) Then
					MaxSpring = SpringR(i)
				End If
				If MinSpring > SpringR(i) Then
					MinSpring = SpringR(i)
				End If
				AverageSpring = (AverageSpring * (Counter - 1) + SpringR(i)) / Counter
			End If
		Next 
		
		ReDim ChartX(16)
		ReDim ChartY(16)
		SpringRCount = 0
		For i = 1 To NumberOfNodes
			If SpringR(i) <> 0 Then
				SpringRCount = SpringRCount + 1
				' The symbol has 17 symmetric points centered on the node, spanning 1.6 times
				' SizeA on each side, with SizeA = PlotSize / 24. Only its line weight depends on
				' the spring's value.
				SizeA = 0.25 * PlotSize / 6
				ChartY(0) = NodeY(i) + 1.5 * SizeA
				ChartY(1) = NodeY(i) + 0.5 * SizeA
				ChartY(2) = NodeY(i) + SizeA
				ChartY(3) = NodeY(i) + SizeA
				ChartY(4) = NodeY(i) + 1.5 * SizeA
				ChartY(5) = NodeY(i) + 0.5 * SizeA
				ChartY(6) = NodeY(i) + SizeA
				ChartY(7) = NodeY(i) + SizeA
				ChartY(8) = NodeY(i)
				ChartY(9) = NodeY(i) - SizeA
				ChartY(10) = NodeY(i) - SizeA
				ChartY(11) = NodeY(i) - 0.5 * SizeA
				ChartY(12) = NodeY(i) - 1.5 * SizeA
				ChartY(13) = NodeY(i) - SizeA
				ChartY(14) = NodeY(i) - SizeA
				ChartY(15) = NodeY(i) - 0.5 * SizeA
				ChartY(16) = NodeY(i) - 1.5 * SizeA
				ChartX(0) = NodeX(i) - 1.6 * SizeA
				ChartX(1) = NodeX(i) - 1.6 * SizeA
				ChartX(2) = NodeX(i) - 1.6 * SizeA
				ChartX(3) = NodeX(i) - 1.1 * SizeA
				ChartX(4) = NodeX(i) - 0.95 * SizeA
				ChartX(5) = NodeX(i) - 0.65 * SizeA
				ChartX(6) = NodeX(i) - 0.5 * SizeA
				ChartX(7) = NodeX(i)
				ChartX(8) = NodeX(i)
				ChartX(9) = NodeX(i)
				ChartX(10) = NodeX(i) + 0.5 * SizeA
				ChartX(11) = NodeX(i) + 0.65 * SizeA
				ChartX(12) = NodeX(i) + 0.95 * SizeA
				ChartX(13) = NodeX(i) + 1.1 * SizeA
				ChartX(14) = NodeX(i) + 1.6 * SizeA
				ChartX(15) = NodeX(i) + 1.6 * SizeA
				ChartX(16) = NodeX(i) + 1.6 * SizeA
				
				Chart.SeriesCollection().NewSeries()
				Chart.SeriesCollection(SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).XValues = ChartX
				Chart.SeriesCollection(SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Values = ChartY
				Chart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				If SpringR(i) < (AverageSpring + MinSpring) / 2 Then
					Chart.SeriesCollection(SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 1.0F
				End If
				If SpringR(i) >= (AverageSpring + MinSpring) / 2 And SpringR(i) <= (AverageSpring + MaxSpring) / 2 Then
					Chart.SeriesCollection(SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 2.0F
				End If
				If SpringR(i) > (AverageSpring + MaxSpring) / 2 Then
					Chart.SeriesCollection(SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 3.0F
				End If
				Chart.SeriesCollection(SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Border.Color = RGB(0, 0, 0)
			End If
		Next 
		
		'concentrated node moments
		MaxMoment = 0.0
		' Only absolute values are compared against MinMoment.
		MinMoment = Double.MaxValue
		' MaxMoment and the running AverageMoment also use magnitudes, and Counter is reset so
		' that only moment cells count.
		AverageMoment = 0.0
		Counter = 0
		For i = 1 To NumberOfNodes
			If IsNothing(CellRange.Cells(36 + i, 10).Value) Then
				Mz(i) = 0.0
			Else
				Mz(i) = CellRange.Cells(36 + i, 10).Value
				Counter = Counter + 1
				If MaxMoment < System.Math.Abs(Mz(i)) Then
					MaxMoment = System.Math.Abs(Mz(i))
				End If
				If MinMoment > System.Math.Abs(Mz(i)) Then
					MinMoment = System.Math.Abs(Mz(i))
				End If
				AverageMoment = (AverageMoment * (Counter - 1) + System.Math.Abs(Mz(i))) / Counter
			End If
		Next 
		
		ReDim ChartX(10)
		ReDim ChartY(10)
		MzCount = 0
		For i = 1 To NumberOfNodes
			If Mz(i) <> 0 Then
				MzCount = MzCount + 1
				' SizeA is PlotSize / 24, and SizeB, the arrowhead size, is a quarter of that.
				' Example: PlotSize 24 gives SizeA 1 and SizeB 0.25.
				SizeA = 0.25 * PlotSize / 6
				SizeB = 0.25 * SizeA
				' For a positive moment, the path runs from an arrowhead pointing left at the
				' top-left corner, along a top bar to above the node, down a vertical line through
				' the node, along a bottom bar, to an arrowhead pointing right at the bottom-right
				' corner.
				If Mz(i) > 0 Then
					ChartY(0) = NodeY(i) + SizeA + SizeB
					ChartY(1) = NodeY(i) + SizeA
					ChartY(2) = NodeY(i) + SizeA - SizeB
					ChartY(3) = NodeY(i) + SizeA
					ChartY(4) = NodeY(i) + SizeA
					ChartY(5) = NodeY(i)
					ChartY(6) = NodeY(i) - SizeA
					ChartY(7) = NodeY(i) - SizeA
					ChartY(8) = NodeY(i) - SizeA + SizeB
					ChartY(9) = NodeY(i) - SizeA
					ChartY(10) = NodeY(i) - SizeA - SizeB
					ChartX(0) = NodeX(i) - SizeA + SizeB
					ChartX(1) = NodeX(i) - SizeA
					ChartX(2) = NodeX(i) - SizeA + SizeB
					ChartX(3) = NodeX(i) - SizeA
					ChartX(4) = NodeX(i)
					ChartX(5) = NodeX(i)
					ChartX(6) = NodeX(i)
					ChartX(7) = NodeX(i) + SizeA
					ChartX(8) = NodeX(i) + SizeA - SizeB
					ChartX(9) = NodeX(i) + SizeA
					ChartX(10) = NodeX(i) + SizeA - SizeB
				End If
				' A negative moment keeps the same y values with x mirrored about the node, so
				' both arrowheads point the other way.
				If Mz(i) < 0 Then
					ChartY(0) = NodeY(i) + SizeA + SizeB
					ChartY(1) = NodeY(i) + SizeA
					ChartY(2) = NodeY(i) + SizeA - SizeB
					ChartY(3) = NodeY(i) + SizeA
					ChartY(4) = NodeY(i) + SizeA
					ChartY(5) = NodeY(i)
					ChartY(6) = NodeY(i) - SizeA
					ChartY(7) = NodeY(i) - SizeA
					ChartY(8) = NodeY(i) - SizeA + SizeB
					ChartY(9) = NodeY(i) - SizeA
					ChartY(10) = NodeY(i) - SizeA - SizeB
					ChartX(0) = NodeX(i) + SizeA - SizeB
					ChartX(1) = NodeX(i) + SizeA
					ChartX(2) = NodeX(i) + SizeA - SizeB
					ChartX(3) = NodeX(i) + SizeA
					ChartX(4) = NodeX(i)
					ChartX(5) = NodeX(i)
					ChartX(6) = NodeX(i)
					ChartX(7) = NodeX(i) - SizeA
					ChartX(8) = NodeX(i) - SizeA + SizeB
					ChartX(9) = NodeX(i) - SizeA
					ChartX(10) = NodeX(i) - SizeA + SizeB
				End If
				
				Chart.SeriesCollection().NewSeries()
				Chart.SeriesCollection(MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).XValues = ChartX
				Chart.SeriesCollection(MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Values = ChartY
				Chart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				' Line weight is chosen by band from the moment statistics, with weights of 1.5,
				' 2.5 and 3.5.
				If System.Math.Abs(Mz(i)) < (AverageMoment + MinMoment) / 2 Then
					Chart.SeriesCollection(MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 1.5F
				End If
				If System.Math.Abs(Mz(i)) >= (AverageMoment + MinMoment) / 2 And Mz(i) <= (AverageMoment + MaxMoment) / 2 Then
					Chart.SeriesCollection(MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 2.5F
				End If
				If System.Math.Abs(Mz(i)) > (AverageMoment + MaxMoment) / 2 Then
					Chart.SeriesCollection(MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 3.5F
				End If
				Chart.SeriesCollection(MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Border.Color = RGB(0, 0, 0)
			End If
		Next 
		
		'prescribed node displacements in x direction
		For i = 1 To NumberOfNodes
			' An empty cell is stored as the marker value -0.0123456789, so an entered 0 can be
			' told apart from no entry and still draws a symbol.
			If IsNothing(CellRange.Cells(36 + i, 5).Value) Then
				NodeDX(i) = -0.0123456789
			Else
				NodeDX(i) = CellRange.Cells(36 + i, 5).Value
			End If
		Next 
		
		ReDim ChartX(5)
		ReDim ChartY(5)
		DXCount = 0
		For i = 1 To NumberOfNodes
			' Every node whose cell held a value, including zero, gets a symbol.
			If NodeDX(i) <> -0.0123456789 Then
				DXCount = DXCount + 1
				SizeA = 0.25 * PlotSize / 6
				' HeadA shifts the symbol by half a SizeA along x, following the sign of the
				' prescribed value, with no shift for zero. Example: PlotSize 24 gives SizeA 1, so
				' a value of 0.01 moves the symbol 0.5 to the right and -0.01 moves it 0.5 to the
				' left.
				If NodeDX(i) = 0 Then
					HeadA = 0
				End If
				If NodeDX(i) < 0 Then
					HeadA = -0.5 * SizeA
				End If
				If NodeDX(i) > 0 Then
					HeadA = 0.5 * SizeA
				End If
				' The six points draw a vertical bar 2 SizeA tall through the shifted position,
				' then a wedge back to two points SizeA to its left, closing at the middle.
				ChartY(0) = NodeY(i) + SizeA
				ChartY(1) = NodeY(i) - SizeA
				ChartY(2) = NodeY(i)
				ChartY(3) = NodeY(i) + SizeA
				ChartY(4) = NodeY(i) - SizeA
				ChartY(5) = NodeY(i)
				ChartX(0) = NodeX(i) + HeadA
				ChartX(1) = NodeX(i) + HeadA
				ChartX(2) = NodeX(i) + HeadA
				ChartX(3) = NodeX(i) - SizeA + HeadA
				ChartX(4) = NodeX(i) - SizeA + HeadA
				ChartX(5) = NodeX(i) + HeadA
				
				Chart.SeriesCollection().NewSeries()
				Chart.SeriesCollection(DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).XValues = ChartX
				Chart.SeriesCollection(DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Values = ChartY
				Chart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				Chart.SeriesCollection(DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 1.5F
				Chart.SeriesCollection(DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Border.Color = RGB(0, 0, 0)
			End If
		Next 
		
		'prescribed node displacements in y direction
		For i = 1 To NumberOfNodes
			' Y displacements use the same empty-cell marker as the x displacements.
			If IsNothing(CellRange.Cells(36 + i, 6).Value) Then
				NodeDY(i) = -0.0123456789
			Else
				NodeDY(i) = CellRange.Cells(36 + i, 6).Value
			End If
		Next 
		
		ReDim ChartX(5)
		ReDim ChartY(5)
		DYCount = 0
		For i = 1 To NumberOfNodes
			If NodeDY(i) <> -0.0123456789 Then
				DYCount = DYCount + 1
				SizeA = 0.25 * PlotSize / 6
				If NodeDY(i) = 0 Then
					HeadA = 0
				End If
				If NodeDY(i) < 0 Then
					HeadA = -0.5 * SizeA
				End If
				If NodeDY(i) > 0 Then
					HeadA = 0.5 * SizeA
				End If
				' The y symbol is the x one turned: a horizontal bar 2 SizeA wide at the shifted
				' height, with the wedge below it. HeadA moves it up or down by the sign of the
				' value.
				ChartY(0) = NodeY(i) + HeadA
				ChartY(1) = NodeY(i) + HeadA
				ChartY(2) = NodeY(i) + HeadA
				ChartY(3) = NodeY(i) + HeadA - SizeA
				ChartY(4) = NodeY(i) + HeadA - SizeA
				ChartY(5) = NodeY(i) + HeadA
				ChartX(0) = NodeX(i) - SizeA
				ChartX(1) = NodeX(i) + SizeA
				ChartX(2) = NodeX(i)
				ChartX(3) = NodeX(i) - SizeA
				ChartX(4) = NodeX(i) + SizeA
				ChartX(5) = NodeX(i)
				
				Chart.SeriesCollection().NewSeries()
				Chart.SeriesCollection(DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).XValues = ChartX
				Chart.SeriesCollection(DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Values = ChartY
				Chart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				Chart.SeriesCollection(DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 1.5F
				Chart.SeriesCollection(DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Border.Color = RGB(0, 0, 0)
			End If
		Next 
		
		'prescribed node rotations
		For i = 1 To NumberOfNodes
			' Rotations use the same empty-cell marker.
			If IsNothing(CellRange.Cells(36 + i, 7).Value) Then
				NodeDR(i) = -0.0123456789
			Else
				NodeDR(i) = CellRange.Cells(36 + i, 7).Value
			End If
		Next 
		
		ReDim ChartX(2)
		ReDim ChartY(2)
		DRCount = 0
		For i = 1 To NumberOfNodes
			If NodeDR(i) <> -0.0123456789 Then
				DRCount = DRCount + 1
				SizeA = 0.25 * PlotSize / 6
				If NodeDR(i) = 0 Then
					HeadA = 0
				End If
				If NodeDR(i) < 0 Then
					HeadA = -0.5 * SizeA
				End If
				If NodeDR(i) > 0 Then
					HeadA = 0.5 * SizeA
				End If
				ChartY(0) = NodeY(i) - HeadA
				ChartY(1) = NodeY(i)
				ChartY(2) = NodeY(i) + HeadA
				ChartX(0) = NodeX(i) - SizeA
				ChartX(1) = NodeX(i)
				ChartX(2) = NodeX(i) + SizeA
				
				Chart.SeriesCollection().NewSeries()
				Chart.SeriesCollection(DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).XValues = ChartX
				Chart.SeriesCollection(DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Values = ChartY
				Chart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				Chart.SeriesCollection(DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 1.5F
				Chart.SeriesCollection(DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Border.Color = RGB(255, 0, 0)
			End If
		Next 
		
		'corner points that frame the plot area
		ReDim ChartX(0)
		ReDim ChartY(0)
		' Two single-point series mark the bounding-box corners, pushed out by 5 percent of each
		' extent. They do not depend on any count, so the groups after them add a fixed 2 to their
		' index offsets.
		ChartX(0) = xmin - 0.05 * (xmax - xmin)
		ChartY(0) = ymin - 0.05 * (ymax - ymin)
		Chart.SeriesCollection().NewSeries()
		Chart.SeriesCollection(1 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).XValues = ChartX
		Chart.SeriesCollection(1 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Values = ChartY
		Chart.SeriesCollection(1 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 2.0F
		Chart.SeriesCollection(1 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Border.Color = RGB(128, 0, 128)
		ChartX(0) = xmax + 0.05 * (xmax - xmin)
		ChartY(0) = ymax + 0.05 * (ymax - ymin)
		Chart.SeriesCollection().NewSeries()
		Chart.SeriesCollection(2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).XValues = ChartX
		Chart.SeriesCollection(2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Values = ChartY
		Chart.SeriesCollection(2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 2.0F
		Chart.SeriesCollection(2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Border.Color = RGB(128, 0, 128)
		
		'concentrated weights
		MaxWeight = 0.0
		For i = 1 To NumberOfNodes
			If IsNothing(CellRange.Cells(36 + i, 14).Value) Then
				ConcentratedWeight(i) = 0.0
			Else
				ConcentratedWeight(i) = CellRange.Cells(36 + i, 14).Value
				If ConcentratedWeight(i) < 0 Then
					MsgBox("Concentrated weight values must be >=0")
					GoTo 100
				End If
				If MaxWeight < ConcentratedWeight(i) Then
					MaxWeight = ConcentratedWeight(i)
				End If
			End If
		Next 
		
		ReDim ChartX(4)
		ReDim ChartY(4)
		WeightCount = 0
		For i = 1 To NumberOfNodes
			' Every non-zero weight gets the same square whatever its value, with SizeA = PlotSize
			' / 30. A negative weight aborts before drawing, leaving the chart built so far in
			' place.
			If ConcentratedWeight(i) <> 0 Then
				WeightCount = WeightCount + 1
				' The five points trace a closed square of side 2 SizeA around the node, drawn
				' with a 6-point line and square markers.
				SizeA = 0.2 * PlotSize / 6
				ChartY(0) = NodeY(i) + SizeA
				ChartY(1) = NodeY(i) - SizeA
				ChartY(2) = NodeY(i) - SizeA
				ChartY(3) = NodeY(i) + SizeA
				ChartY(4) = NodeY(i) + SizeA
				ChartX(0) = NodeX(i) - SizeA
				ChartX(1) = NodeX(i) - SizeA
				ChartX(2) = NodeX(i) + SizeA
				ChartX(3) = NodeX(i) + SizeA
				ChartX(4) = NodeX(i) - SizeA
				
				Chart.SeriesCollection().NewSeries()
				Chart.SeriesCollection(WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).XValues = ChartX
				Chart.SeriesCollection(WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Values = ChartY
				Chart.SeriesCollection(WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Format.Line.Weight = 6.0F
				Chart.SeriesCollection(WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Border.Color = RGB(0, 0, 0)
				Chart.SeriesCollection(WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleSquare
			End If
		Next 
		
		'hinges at node i
		HingeICount = 0
		ReDim ChartX(0)
		ReDim ChartY(0)
		For i = 1 To NumberOfElements
			' Only a flag of exactly 1 in column D marks a hinge at node i; any other value is
			' ignored.
			If CellRange.Cells(5 + i, 4).Value = 1 Then
				HingeICount = HingeICount + 1
				' The hinge circle moves along the element from node i toward node j by 4 percent
				' of PlotSize, so it sits on the element rather than on the shared node. Example:
				' PlotSize 10 and a horizontal element give an offset of 0.4 along x.
				OffsetX = 0.04 * PlotSize * CosX(i)
				OffsetY = 0.04 * PlotSize * CosY(i)
				' If the element is shorter than the offset, the circle stays on the node instead
				' of landing past the far end.
				If ElementLength(i) < (OffsetX ^ 2 + OffsetY ^ 2) ^ 0.5 Then
					OffsetX = 0
					OffsetY = 0
				End If
				' The node number is read from the cell again; it matches NodeI(i), which was
				' validated above.
				ChartY(0) = NodeY(CellRange.Cells(5 + i, 3).Value) + OffsetY
				ChartX(0) = NodeX(CellRange.Cells(5 + i, 3).Value) + OffsetX
				Chart.SeriesCollection().NewSeries()
				Chart.SeriesCollection(HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).XValues = ChartX
				Chart.SeriesCollection(HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Values = ChartY
				Chart.SeriesCollection(HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).MarkerStyle = 8 'Circle
				Chart.SeriesCollection(HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).MarkerBackgroundColor = RGB(255, 255, 255)
				Chart.SeriesCollection(HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).MarkerForegroundColor = RGB(0, 0, 0)
				Chart.SeriesCollection(HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).MarkerSize = 9 'Pt
			End If
		Next 
		
		'hinges at node j
		HingeJCount = 0
		ReDim ChartX(0)
		ReDim ChartY(0)
		For i = 1 To NumberOfElements
			' Column F flags a hinge at node j. Here the offset is subtracted, moving the circle
			' from node j back toward node i.
			If CellRange.Cells(5 + i, 6).Value = 1 Then
				HingeJCount = HingeJCount + 1
				OffsetX = 0.04 * PlotSize * CosX(i)
				OffsetY = 0.04 * PlotSize * CosY(i)
				If ElementLength(i) < (OffsetX ^ 2 + OffsetY ^ 2) ^ 0.5 Then
					OffsetX = 0
					OffsetY = 0
				End If
				ChartY(0) = NodeY(CellRange.Cells(5 + i, 5).Value) - OffsetY
				ChartX(0) = NodeX(CellRange.Cells(5 + i, 5).Value) - OffsetX
				Chart.SeriesCollection().NewSeries()
				Chart.SeriesCollection(HingeJCount + HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).XValues = ChartX
				Chart.SeriesCollection(HingeJCount + HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Values = ChartY
				Chart.SeriesCollection(HingeJCount + HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).MarkerStyle = 8 'Circle
				Chart.SeriesCollection(HingeJCount + HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).MarkerBackgroundColor = RGB(255, 255, 255)
				Chart.SeriesCollection(HingeJCount + HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).MarkerForegroundColor = RGB(0, 0, 0)
				Chart.SeriesCollection(HingeJCount + HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).MarkerSize = 9 'Pt
			End If
		Next 
		
		'Pressures
		PressureCount = 0
		ReDim ChartX(0)
		ReDim ChartY(0)
		For i = 1 To NumberOfElements
			' Elements whose Area times Density is non-zero get three markers at their quarter points,
			' each marker as its own series. Example: i at (0,0) and j at (8,4) give markers at
			' (2,1), (4,2) and (6,3).
			If DistributedLoad(i) <> 0 Then
				OffsetX = (NodeX(NodeJ(i)) - NodeX(NodeI(i))) / 4
				OffsetY = (NodeY(NodeJ(i)) - NodeY(NodeI(i))) / 4
				For n = 1 To 3
					PressureCount = PressureCount + 1
					ChartY(0) = NodeY(NodeI(i)) + n * OffsetY
					ChartX(0) = NodeX(NodeI(i)) + n * OffsetX
					Chart.SeriesCollection().NewSeries()
					Chart.SeriesCollection(PressureCount + HingeJCount + HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).XValues = ChartX
					Chart.SeriesCollection(PressureCount + HingeJCount + HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).Values = ChartY
					Chart.SeriesCollection(PressureCount + HingeJCount + HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).MarkerStyle = 2
					Chart.SeriesCollection(PressureCount + HingeJCount + HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).MarkerBackgroundColor = RGB(255, 0, 0)
					Chart.SeriesCollection(PressureCount + HingeJCount + HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).MarkerForegroundColor = RGB(0, 0, 0)
					Chart.SeriesCollection(PressureCount + HingeJCount + HingeICount + WeightCount + 2 + DRCount + DYCount + DXCount + MzCount + SpringRCount + SpringYCount + SpringXCount + LoadYCount + LoadXCount + PyCount + PxCount + NumberOfElements).MarkerSize = 5 'Pt
				Next 
			End If
		Next 
		
		' Axis limits are set explicitly rather than left automatic: the bounding box padded by a
		' tenth of PlotSize on each side, with the same padding on both axes. Example: x from 0 to
		' 10 with PlotSize 20 gives an x range of -2 to 12.
		CategoryAxis = Chart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
		With CategoryAxis
			.HasMajorGridlines = False
			.HasMinorGridlines = False
			.MajorTickMark = CType(-1, Excel.XlTickMark)
			.MinorTickMark = CType(0, Excel.XlTickMark)
			.Border.LineStyle = True
			CObj(CategoryAxis).ExcelAxisGroup.xlPrimary.Format = False
			.MaximumScale = xmax + 0.1 * PlotSize
			.MinimumScale = xmin - 0.1 * PlotSize
		End With
		
		ValueAxis = Chart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
		With ValueAxis
			.HasMajorGridlines = False
			.HasMinorGridlines = False
			.MajorTickMark = CType(-1, Excel.XlTickMark)
			.MinorTickMark = CType(0, Excel.XlTickMark)
			.Border.LineStyle = True
			CObj(ValueAxis).ExcelAxisGroup.xlPrimary.Format = False
			.MaximumScale = ymax + 0.1 * PlotSize
			.MinimumScale = ymin - 0.1 * PlotSize
		End With
		
		' Every symbol is a separate series, so a legend would list all of them.
		Chart.HasLegend = False
		
100: 
		' This label is reached after a full draw and from every validation abort, but not from
		' ErrorHandler.
		ExcelApp.EnableEvents = True
		' Error handling is switched off here, so a failure in the navigation below is raised to
		' the caller.
		On Error GoTo 0
		ExcelApp.ScreenUpdating = True
		
		' LeftEdge repeats the ChartLeft sum, which is the right edge of column Q, where the chart
		' begins.
		LeftEdge = 0
		
		' go to the first column right of the chart
		For i = 1 To 17
			LeftEdge = LeftEdge + CellRange(1, i).Width
		Next 
		
		' The target is 25 points past the chart's right side. On a validation abort before the
		' chart is sized, cWidth is still 0, so the target lies just past column Q.
		RightEdge = LeftEdge + cWidth + 25
		ColumnEdge = LeftEdge
		' The loop walks columns R to AN adding widths, and i stops at the first column whose
		' right edge passes RightEdge. Example: with every column 48 points wide and cWidth 400,
		' the target is 425 points past column Q and is first passed after 9 columns, so i = 26
		' and the selection goes to Z1.
		For i = 18 To 40
			ColumnEdge = ColumnEdge + CellRange(1, i).Width
			If ColumnEdge > RightEdge Then Exit For
		Next 
		
		' If no column passes the target, the For loop ends with i = 41, which the last test sends
		' to AN1.
		GotoColumn = i
		' Each test maps a column number to its A1 name in row 1, and Goto selects that cell.
		If GotoColumn = 18 Then ExcelApp.Goto(ActiveSheet.Range("R1"))
		If GotoColumn = 19 Then ExcelApp.Goto(ActiveSheet.Range("S1"))
		If GotoColumn = 20 Then ExcelApp.Goto(ActiveSheet.Range("T1"))
		If GotoColumn = 21 Then ExcelApp.Goto(ActiveSheet.Range("U1"))
		If GotoColumn = 22 Then ExcelApp.Goto(ActiveSheet.Range("V1"))
		If GotoColumn = 23 Then ExcelApp.Goto(ActiveSheet.Range("W1"))
		If GotoColumn = 24 Then ExcelApp.Goto(ActiveSheet.Range("X1"))
		If GotoColumn = 25 Then ExcelApp.Goto(ActiveSheet.Range("Y1"))
		If GotoColumn = 26 Then ExcelApp.Goto(ActiveSheet.Range("Z1"))
		If GotoColumn = 27 Then ExcelApp.Goto(ActiveSheet.Range("AA1"))
		If GotoColumn = 28 Then ExcelApp.Goto(ActiveSheet.Range("AB1"))
		If GotoColumn = 29 Then ExcelApp.Goto(ActiveSheet.Range("AC1"))
		If GotoColumn = 30 Then ExcelApp.Goto(ActiveSheet.Range("AD1"))
		If GotoColumn = 31 Then ExcelApp.Goto(ActiveSheet.Range("AE1"))
		If GotoColumn = 32 Then ExcelApp.Goto(ActiveSheet.Range("AF1"))
		If GotoColumn = 33 Then ExcelApp.Goto(ActiveSheet.Range("AG1"))
		If GotoColumn = 34 Then ExcelApp.Goto(ActiveSheet.Range("AH1"))
		If GotoColumn = 35 Then ExcelApp.Goto(ActiveSheet.Range("AI1"))
		If GotoColumn = 36 Then ExcelApp.Goto(ActiveSheet.Range("AJ1"))
		If GotoColumn = 37 Then ExcelApp.Goto(ActiveSheet.Range("AK1"))
		If GotoColumn = 38 Then ExcelApp.Goto(ActiveSheet.Range("AL1"))
		If GotoColumn = 39 Then ExcelApp.Goto(ActiveSheet.Range("AM1"))
		If GotoColumn = 40 Then ExcelApp.Goto(ActiveSheet.Range("AN1"))
		If GotoColumn > 40 Then ExcelApp.Goto(ActiveSheet.Range("AN1"))
		Exit Sub
		
' Reached only for errors raised before On Error Resume Next, for example the cast of an active
' sheet that is not a worksheet. It does not run the navigation at label 100.
ErrorHandler: 
		
		MsgBox("Input Error", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, _
			"Static 2D Frame")
		
		ExcelApp.ScreenUpdating = True
		
	End Sub
End Class
