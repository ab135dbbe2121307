' Reads the beam table (rows 6 to 35) and the node table (rows 37 to 66) of the time history frame
' template on the active worksheet, and draws the frame as an XY scatter chart named "2D Frame
' Model", deleting any chart of that name first. The single method runs in stages: it checks the
' template labels, clears non-numeric cells, counts rows, reads coordinates and properties, and
' derives lengths and direction cosines. It then adds chart series group by group in a fixed
' order: beams, forces, end loads, springs, moments, fixities, two corner points, weights, hinges
' and quarter-point markers. Each series index adds its own group's counter to the counters of
' every group added before it, so the groups must keep this order. Errors raised before the chart
' stage jump to L1 and later ones are passed over; validation exits and normal completion both end
' at Err1, which restores screen updating and selects a cell past the chart.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel
Imports AddinExpress.MSO

Partial Public Class AddinModule
	Inherits AddinExpress.MSO.ADXAddinModule

	''' <summary>
	''' Works on the sheet returned by ExcelApp.ActiveSheet and addresses every cell relative to A1,
	''' so Cells(r, c) below means row r, column c of the sheet (Cells(5 + i, 3) is column C of beam
	''' row i). Nothing is returned. The results are the chart, the cells this method rewrites
	''' (modulus, inertia and cleared text) and the final selection. Option Strict Off lets the
	''' chart objects be used late bound and lets cell values convert implicitly to Double and
	''' Integer.
	''' </summary>
	Private Sub ShowTimeHistoryExcitation2DFrame()
		Dim ChartHeight As Integer
		Dim ChartWidth As Integer
		Dim LatA As Double
		Dim LonA As Double
		Dim LatB As Double
		' From here until On Error Resume Next further down, any runtime error jumps to L1, for
		' example reading EI(1) when no beam rows exist. L1 reports "Input Error" and restores
		' screen updating, but it does not pass through Err1.
		On Error GoTo L1
		Dim LonB As Double
		Dim OffsetX As Double
		Dim OffsetY As Double
		Dim i As Integer
		Dim j As Integer
		Dim Count As Integer
		Dim NumNodes As Integer
		Dim NumBeams As Integer
		Dim TopColumn As Integer

		' Beam arrays are indexed by beam number and node arrays by node number, both starting at
		' 1. They are sized only after the tables have been counted.
		Dim Nodeix0() As Double
		Dim Nodeiy0() As Double
		Dim NodeI() As Integer
		Dim NodeJ() As Integer
		Dim ElementLength() As Double
		Dim DeltaX() As Double
		Dim DeltaY() As Double
		Dim CosX() As Double
		Dim CosY() As Double
		Dim Modulus() As Double
		Dim Inertia() As Double
		Dim EI() As Double
		Dim Area() As Double
		Dim Density() As Double
		Dim DistributedLoad() As Double
		Dim LoadAI() As Double
		Dim LoadAJ() As Double
		Dim LoadBI() As Double
		Dim LoadBJ() As Double
		Dim Px() As Double
		Dim Py() As Double
		Dim SpringX() As Double
		Dim SpringY() As Double
		Dim SpringR() As Double
		Dim NodeMoment() As Double
		Dim FixX() As Double
		Dim FixY() As Double
		Dim FixR() As Double
		Dim NodeWeight() As Double

		Dim AvgEI As Double
		Dim MaxEI As Double
		Dim MinEI As Double
		Dim AvgSpring As Double
		Dim MaxSpring As Double
		Dim MinSpring As Double
		Dim AvgMoment As Double
		Dim MaxMoment As Double
		Dim MinMoment As Double
		Dim MaxForce As Double
		Dim MaxPx As Double
		Dim MaxPy As Double
		Dim MaxWeight As Double
		Dim ModelWidth As Double
		Dim MaxLoad As Double
		Dim MaxLoadA As Double
		Dim MaxLoadB As Double
		Dim MaxX As Double
		Dim MaxY As Double
		Dim MinX As Double
		Dim MinY As Double
		Dim SheetWidth As Double
		Dim TotalSheetWidth As Double
		Dim ChartRight As Double
		Dim ColumnWidth As Double

		' There is one counter per symbol group. Each counter holds how many series its group
		' added, and it is summed into the series index of every group added after it.
		Dim CntPx As Integer
		Dim CntPy As Integer
		Dim CntLA As Integer
		Dim CntLB As Integer
		Dim CntKx As Integer
		Dim CntKy As Integer
		Dim CntKr As Integer
		Dim CntM As Integer
		Dim CntFx As Integer
		Dim CntFy As Integer
		Dim CntFr As Integer
		Dim CntW As Integer
		Dim CntHi As Integer
		Dim CntHj As Integer
		Dim CntU As Integer

		Dim Msg As String
		Dim Style As MsgBoxStyle
		Dim Title As String
		Dim Response As MsgBoxResult
		Dim SheetName As String

		Dim TheChartObjects As Excel.ChartObjects
		Dim TheChartObject As Excel.ChartObject
		Dim TheChart As Excel.Chart
		Dim TheXAxis As Excel.Axis
		Dim TheYAxis As Excel.Axis
		' These are reused point buffers for one series at a time; each group ReDims them to its
		' own point count before filling them.
		Dim TheXArray() As Double
		Dim TheYArray() As Double

		Dim TheWorksheet As Excel.Worksheet = ExcelApp.ActiveSheet

		'set some range objects
		Dim ActiveRange As Excel.Range
		ActiveRange = TheWorksheet.Range("A1")

		' Cells(3, 2) is B3, which must hold the template title exactly. Any other text, or an
		' empty cell, stops the run before anything on the sheet changes.
		If Not ActiveRange.Cells(3, 2).Value = "Time History Excitation 2D Frame Module" Then
			Msg = "Time History Excitation 2D Frame Module template needs to be loaded."
			Style = MsgBoxStyle.OkOnly
			Title = "2D Frame"
			Response = MsgBox(Msg, Style, Title)
			GoTo Err1
		End If

		'check loading
		For i = 0 To 7
			If Not IsNumeric(ActiveRange.Cells(6, 2 + i).Value) Then
				Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
				Style = MsgBoxStyle.OkOnly
				Title = "2D Frame"
				Response = MsgBox(Msg, Style, Title)
				GoTo Err1
			End If
		Next
		For i = 0 To 2
			' Columns B to D of the first node row (node number, x and y) must be numeric as well.
			If Not IsNumeric(ActiveRange.Cells(37, 2 + i).Value) Then
				Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
				Style = MsgBoxStyle.OkOnly
				Title = "2D Frame"
				Response = MsgBox(Msg, Style, Title)
				GoTo Err1
			End If
		Next

		'check labels
		If ActiveRange.Cells(5, 3).Value <> "node i" Then
			Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
			Style = MsgBoxStyle.OkOnly
			Title = "2D Frame"
			Response = MsgBox(Msg, Style, Title)
			GoTo Err1
		End If
		' The header checks at C5, P3, G5, H5, B36, C36, D36 and H36 confirm that the columns sit
		' where the reads below expect them. Each failure shows the same message and leaves
		' through Err1.
		If ActiveRange.Cells(3, 16).Value <> "About" Then
			Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
			Style = MsgBoxStyle.OkOnly
			Title = "2D Frame"
			Response = MsgBox(Msg, Style, Title)
			GoTo Err1
		End If
		If ActiveRange.Cells(5, 7).Value <> "E" Then
			Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
			Style = MsgBoxStyle.OkOnly
			Title = "2D Frame"
			Response = MsgBox(Msg, Style, Title)
			GoTo Err1
		End If
		If ActiveRange.Cells(5, 8).Value <> "I" Then
			Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
			Style = MsgBoxStyle.OkOnly
			Title = "2D Frame"
			Response = MsgBox(Msg, Style, Title)
			GoTo Err1
		End If
		If ActiveRange.Cells(36, 2).Value <> "Node #" Then
			Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
			Style = MsgBoxStyle.OkOnly
			Title = "2D Frame"
			Response = MsgBox(Msg, Style, Title)
			GoTo Err1
		End If
		If ActiveRange.Cells(36, 3).Value <> "x" Then
			Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
			Style = MsgBoxStyle.OkOnly
			Title = "2D Frame"
			Response = MsgBox(Msg, Style, Title)
			GoTo Err1
		End If
		If ActiveRange.Cells(36, 4).Value <> "y" Then
			Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
			Style = MsgBoxStyle.OkOnly
			Title = "2D Frame"
			Response = MsgBox(Msg, Style, Title)
			GoTo Err1
		End If
		If ActiveRange.Cells(36, 8).Value <> "Px" Then
			Msg = "2D Frame template needs to be loaded; or it has" & vbCrLf & "been changed and needs to be reloaded; or" & vbCrLf & "there is insufficient beam data"
			Style = MsgBoxStyle.OkOnly
			Title = "2D Frame"
			Response = MsgBox(Msg, Style, Title)
			GoTo Err1
		End If

		'clear non numeric entries
		For i = 0 To 29
			' Rows 6 to 35, columns B to P of the beam table are scanned, and any cell whose value
			' is not numeric is emptied. This matters because the row counts below stop at the
			' first empty cell in column C, so a text entry in column C ends the beam table at
			' that row.
			For j = 0 To 14
				If Not IsNumeric(ActiveRange.Cells(6 + i, 2 + j).Value) Then
					'clear contents in any cell not numeric
					ActiveRange.Cells(6 + i, 2 + j).ClearContents()
				End If
			Next
		Next
		' Rows 37 to 66, columns B to Q of the node table get the same treatment. This also blanks
		' stray text in the fixity, force, moment, spring and weight columns, so those entries
		' read as absent.
		For i = 0 To 29
			For j = 0 To 15
				If Not IsNumeric(ActiveRange.Cells(37 + i, 2 + j).Value) Then
					'clear contents in any cell not numeric
					ActiveRange.Cells(37 + i, 2 + j).ClearContents()
				End If
			Next
		Next

		'switch some settings off to increase speed
		ExcelApp.ScreenUpdating = False
		SheetName = TheWorksheet.Name

		' get number of nodes
		Count = 0
		' Counts consecutive non-empty cells in column C from row 37 down. Reaching a 31st row
		' stops the scan and holds the count at 30. Node numbers are therefore row positions: node
		' n is read from row 36 + n, whatever column B says.
		Do Until IsNothing(ActiveRange.Cells(37 + Count, 3).Value)
			Count = Count + 1
			If Count > 30 Then
				Count = 30
				Exit Do
			End If
		Loop
		NumNodes = Count
		' Sizing by NumNodes makes indexes 1 to NumNodes usable; index 0 stays unused, matching
		' node numbers that start at 1.
		ReDim Nodeix0(NumNodes)
		ReDim Nodeiy0(NumNodes)
		ReDim Px(NumNodes)
		ReDim Py(NumNodes)
		ReDim SpringX(NumNodes)
		ReDim SpringY(NumNodes)
		ReDim SpringR(NumNodes)
		ReDim NodeMoment(NumNodes)
		ReDim FixX(NumNodes)
		ReDim FixY(NumNodes)
		ReDim FixR(NumNodes)
		ReDim NodeWeight(NumNodes)

		' get number of beams
		Count = 0
		' Beams are counted the same way, from column C starting at row 6, and the count is again
		' held at 30.
		Do Until IsNothing(ActiveRange.Cells(6 + Count, 3).Value)
			Count = Count + 1
			If Count > 30 Then
				Count = 30
				Exit Do
			End If
		Loop
		NumBeams = Count
		ReDim NodeI(NumBeams)
		ReDim NodeJ(NumBeams)
		ReDim ElementLength(NumBeams)
		ReDim DeltaX(NumBeams)
		ReDim DeltaY(NumBeams)
		ReDim LoadAI(NumBeams)
		ReDim LoadAJ(NumBeams)
		ReDim LoadBI(NumBeams)
		ReDim LoadBJ(NumBeams)
		ReDim EI(NumBeams)
		ReDim Area(NumBeams)
		ReDim Density(NumBeams)
		ReDim DistributedLoad(NumBeams)
		ReDim CosX(NumBeams)
		ReDim CosY(NumBeams)
		ReDim Modulus(NumBeams)
		ReDim Inertia(NumBeams)
		Count = 0

		' get node locations
		For i = 1 To NumNodes
			' Row 36 + i holds node i, so the first node comes from row 37; x is in column C and y
			' in column D.
			Nodeix0(i) = ActiveRange.Cells(36 + i, 3).Value
			Nodeiy0(i) = ActiveRange.Cells(36 + i, 4).Value
		Next

		' get element connectivity
		For i = 1 To NumBeams
			' NodeI and NodeJ are Integer, so a decimal node number is rounded on conversion.
			' Numbers above NumNodes stop the run here. Numbers of zero or below are caught in the
			' second beam loop before any coordinate lookup, so those lookups only see 1 to
			' NumNodes.
			NodeI(i) = ActiveRange.Cells(5 + i, 3).Value
			If NodeI(i) > NumNodes Then
				MsgBox("element node number not defined")
				GoTo Err1
			End If
			NodeJ(i) = ActiveRange.Cells(5 + i, 5).Value
			Count = Count + 1
			If NodeJ(i) > NumNodes Then
				MsgBox("element node number not defined")
				GoTo Err1
			End If

			' get modulus
			Modulus(i) = ActiveRange.Cells(5 + i, 7).Value
			' Every beam's modulus is forced to 30000000, both in Modulus and in column G of the
			' sheet. EI then differs between beams only through I.
			If Modulus(i) <> 30000000.0# Then
				ActiveRange.Cells(5 + i, 7).Value = 30000000
				Modulus(i) = 30000000.0#
			End If
			If i > 1 Then
				If Modulus(i) = 0.0# Then Modulus(i) = Modulus(i - 1)
			End If

			' get moment of inertia
			Inertia(i) = ActiveRange.Cells(5 + i, 8).Value
			' Inertia is clamped into the range 1 to 10, and the clamped value is written back to
			' column H so the sheet shows the value actually used. Example: 0.5 becomes 1 and 12
			' becomes 10.
			If Inertia(i) < 1.0# Then
				ActiveRange.Cells(5 + i, 8).Value = 1
				Inertia(i) = 1.0#
			End If
			If Inertia(i) > 10.0# Then
				ActiveRange.Cells(5 + i, 8).Value = 10
				Inertia(i) = 10.0#
			End If
			If i > 1 Then
				If Inertia(i) = 0.0# Then Inertia(i) = Inertia(i - 1)
			End If

			' In this method EI only selects the beam line weight further down.
			EI(i) = Modulus(i) * Inertia(i)
			' A zero area takes the previous beam's area; the first beam has no earlier value to
			' copy.
			Area(i) = ActiveRange.Cells(5 + i, 9).Value
			If i > 1 Then
				If Area(i) = 0.0# Then Area(i) = Area(i - 1)
			End If

			Density(i) = ActiveRange.Cells(5 + i, 10).Value
			' A nonzero DistributedLoad is what triggers the quarter-point markers drawn near the end.
			DistributedLoad(i) = Area(i) * Density(i)
		Next

		' These feed the line-weight bands for beams. Example: EIs of 30, 60 and 90 million give a
		' mean of 60 million, a lower cut of (60 + 30) / 2 = 45 million and an upper cut of (60 +
		' 90) / 2 = 75 million, so the beams draw at 1, 3 and 5 points. With no beams, EI(1) is
		' out of range and the error goes to L1.
		MaxEI = EI(1)
		MinEI = EI(1)
		AvgEI = 0.0#
		For i = 1 To NumBeams
			If MaxEI < EI(i) Then MaxEI = EI(i)
			If MinEI > EI(i) Then MinEI = EI(i)
			AvgEI = AvgEI + EI(i)
		Next
		AvgEI = AvgEI / NumBeams

		' ModelWidth becomes the larger of the two coordinate spans below. It scales every symbol
		' size and the axis margins.
		ModelWidth = 0.0#
		For i = 1 To NumBeams
			'check for proper entry in beam column
			NodeI(i) = ActiveRange.Cells(5 + i, 3).Value
			' Zero and negative node numbers are rejected here, before they are used as array
			' indexes into the coordinate arrays.
			If NodeI(i) <= 0 Then
				MsgBox("node number i must be > 0")
				GoTo Err1
			End If
			NodeJ(i) = ActiveRange.Cells(5 + i, 5).Value
			If NodeJ(i) <= 0 Then
				MsgBox("node number j must be > 0")
				GoTo Err1
			End If
			If NodeI(i) = NodeJ(i) Then
				MsgBox("node number i must be different than node number j for the same element")
				GoTo Err1
			End If

			'Determine node to node vectors
			DeltaX(i) = Math.Abs(Nodeix0(NodeJ(i)) - Nodeix0(NodeI(i)))
			DeltaY(i) = Math.Abs(Nodeiy0(NodeJ(i)) - Nodeiy0(NodeI(i)))
			' Example: i at (0, 0) and j at (3, 4) give DeltaX = 3, DeltaY = 4 and a length of 5.
			ElementLength(i) = (DeltaX(i) ^ 2 + DeltaY(i) ^ 2) ^ 0.5
			' Two nodes at the same point give a length of 0 and stop the run. A positive length
			' also means one of the eight direction cases below always applies, so CosX and CosY
			' are always set for a beam that passes.
			If ElementLength(i) <= 0.0# Then
				MsgBox("element length must be > 0")
				GoTo Err1
			End If

			'direction cosines for each quadrant
			If Nodeix0(NodeJ(i)) > Nodeix0(NodeI(i)) Then
				If Nodeiy0(NodeJ(i)) = Nodeiy0(NodeI(i)) Then
					CosX(i) = 1.0#
					CosY(i) = 0.0#
				End If
			End If
			' Across the eight cases, CosX is the signed x offset from i to j over the length and CosY
			' is the signed y offset. For the example above CosX = 0.6 and CosY = 0.8, and swapping i
			' and j gives -0.6 and -0.8. The hinge markers use them to step along the element.
			If Nodeix0(NodeJ(i)) > Nodeix0(NodeI(i)) Then
				If Nodeiy0(NodeJ(i)) > Nodeiy0(NodeI(i)) Then
					CosX(i) = DeltaX(i) / ElementLength(i)
					CosY(i) = DeltaY(i) / ElementLength(i)
				End If
			End If
			If Nodeix0(NodeJ(i)) = Nodeix0(NodeI(i)) Then
				If Nodeiy0(NodeJ(i)) > Nodeiy0(NodeI(i)) Then
					CosX(i) = 0.0#
					CosY(i) = 1.0#
				End If
			End If
			If Nodeix0(NodeJ(i)) < Nodeix0(NodeI(i)) Then
				If Nodeiy0(NodeJ(i)) > Nodeiy0(NodeI(i)) Then
					CosX(i) = -1.0# * DeltaX(i) / ElementLength(i)
					CosY(i) = DeltaY(i) / ElementLength(i)
				End If
			End If
			If Nodeix0(NodeJ(i)) < Nodeix0(NodeI(i)) Then
				If Nodeiy0(NodeJ(i)) = Nodeiy0(NodeI(i)) Then
					CosX(i) = -1.0#
					CosY(i) = 0.0#
				End If
			End If
			If Nodeix0(NodeJ(i)) < Nodeix0(NodeI(i)) Then
				If Nodeiy0(NodeJ(i)) < Nodeiy0(NodeI(i)) Then
					CosX(i) = -1.0# * DeltaX(i) / ElementLength(i)
					CosY(i) = -1.0# * DeltaY(i) / ElementLength(i)
				End If
			End If
			If Nodeix0(NodeJ(i)) = Nodeix0(NodeI(i)) Then
				If Nodeiy0(NodeJ(i)) < Nodeiy0(NodeI(i)) Then
					CosX(i) = 0.0#
					CosY(i) = -1.0#
				End If
			End If
			If Nodeix0(NodeJ(i)) > Nodeix0(NodeI(i)) Then
				If Nodeiy0(NodeJ(i)) < Nodeiy0(NodeI(i)) Then
					CosX(i) = DeltaX(i) / ElementLength(i)
					CosY(i) = -1.0# * DeltaY(i) / ElementLength(i)
				End If
			End If
		Next

		'find smallest and largest node coordinates
		MinX = Nodeix0(1)
		MaxX = Nodeix0(1)
		MinY = Nodeiy0(1)
		MaxY = Nodeiy0(1)
		' The bounds come from every node, including nodes that no beam uses.
		For i = 1 To NumNodes
			If MinX > Nodeix0(i) Then MinX = Nodeix0(i)
			If MaxX < Nodeix0(i) Then MaxX = Nodeix0(i)
			If MinY > Nodeiy0(i) Then MinY = Nodeiy0(i)
			If MaxY < Nodeiy0(i) Then MaxY = Nodeiy0(i)
		Next
		'adjust boundaries to allow room for boundary conditions
		If Math.Abs(MaxX - MinX) < 0.1 * Math.Abs(MaxY - MinY) Then
			' A span smaller than a tenth of the other span is widened to that tenth. Example: a
			' vertical column with x from 0 to 0 and y from 0 to 10 gets MaxX = 1, so the chart
			' size ratio and the axis ranges stay finite.
			MaxX = MinX + 0.1 * Math.Abs(MaxY - MinY)
		End If
		If Math.Abs(MaxY - MinY) < 0.1 * Math.Abs(MaxX - MinX) Then
			MaxY = MinY + 0.1 * Math.Abs(MaxX - MinX)
		End If

		'get total model width
		If ModelWidth < Math.Abs(MaxX - MinX) Then
			' ModelWidth is the larger span after that widening. With spans of 1 and 10 it is 10,
			' so a force arrow at full scale is 0.1 * 10 = 1 unit long.
			ModelWidth = Math.Abs(MaxX - MinX)
		End If
		If ModelWidth < Math.Abs(MaxY - MinY) Then
			ModelWidth = Math.Abs(MaxY - MinY)
		End If

		' From here on, every failing statement is skipped and the next one runs, so a chart or
		' series call that fails leaves the chart partly styled instead of reaching L1. Deleting
		' by name removes the chart drawn by an earlier run; when no such chart exists, the failed
		' lookup is passed over.
		On Error Resume Next
		'remove old chart if exists
		TheWorksheet.ChartObjects("2D Frame Model").Delete()

		TheChartObjects = TheWorksheet.ChartObjects()

		' The larger span gets 400 points, and the other side is scaled to keep the model's
		' proportions, with a floor of 150. Example: an x span of 10 and a y span of 20 give
		' height 400 and width CInt(400 * 10 / 20) = 200. Equal spans take this first branch and
		' give 400 by 400.
		If Math.Abs(MaxY - MinY) >= Math.Abs(MaxX - MinX) Then
			ChartHeight = 400
			ChartWidth = CInt(400.0# * (MaxX - MinX) / (MaxY - MinY))
			If ChartWidth < 150 Then ChartWidth = 150
		End If
		If Math.Abs(MaxX - MinX) > Math.Abs(MaxY - MinY) Then
			ChartWidth = 400
			ChartHeight = CInt(400.0# * (MaxY - MinY) / (MaxX - MinX))
			If ChartHeight < 150 Then ChartHeight = 150
		End If
		'colwidths
		SheetWidth = 0.0#
		For i = 1 To 17
			SheetWidth = SheetWidth + ActiveRange(1, i).Width
		Next

		' The chart is placed 800 points from the sheet's left edge and 25 points from the top, at
		' the size chosen above.
		TheChartObject = TheChartObjects.Add(800.0#, 25.0#, ChartWidth, ChartHeight)

		TheChart = TheChartObject.Chart
		' Naming the chart object lets the next run find and delete it.
		TheChart.Parent.Name = "2D Frame Model"

		' Each beam is drawn as a three-point series: node i, the midpoint and node j. The middle
		' point exists to carry the beam's label.
		ReDim TheXArray(2)
		ReDim TheYArray(2)
		For i = 1 To NumBeams
			TheYArray(0) = Nodeiy0(NodeI(i))
			TheYArray(1) = (Nodeiy0(NodeI(i)) + Nodeiy0(NodeJ(i))) / 2.0#
			TheYArray(2) = Nodeiy0(NodeJ(i))

			TheXArray(0) = Nodeix0(NodeI(i))
			TheXArray(1) = (Nodeix0(NodeI(i)) + Nodeix0(NodeJ(i))) / 2.0#
			TheXArray(2) = Nodeix0(NodeJ(i))

			' Beam series are added first, so beam i is series i, and every later group offsets
			' its index by NumBeams.
			TheChart.SeriesCollection().NewSeries()
			TheChart.SeriesCollection(i).XValues = TheXArray
			TheChart.SeriesCollection(i).Values = TheYArray

			' The chart type is set on the whole chart after every new series, so all series drawn
			' so far, this one included, stay as lines without markers. The single-point series
			' added later turn markers on through MarkerStyle.
			TheChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers

			'adjust lineweight based on relative EI
			If EI(i) < (AvgEI + MinEI) / 2.0# Then
				'less than average - lowest
				TheChart.SeriesCollection(i).Format.Line.Weight = 1.0F
			End If
			If EI(i) >= (AvgEI + MinEI) / 2.0# And EI(i) <= (AvgEI + MaxEI) / 2.0# Then
				'between the average and maximum - medium
				TheChart.SeriesCollection(i).Format.Line.Weight = 3.0F
			End If
			If EI(i) > (AvgEI + MaxEI) / 2.0# Then
				'greater than average - large
				TheChart.SeriesCollection(i).Format.Line.Weight = 5.0F
			End If

			'set beam color to black
			TheChart.SeriesCollection(i).Border.Color = RGB(0, 0, 0)

			' Data labels are switched on for all three points and then overwritten: point 2 shows
			' the text of column B, point 1 the node i number from column C, and point 3 the node
			' j number from column E.
			TheChart.SeriesCollection(i).ApplyDataLabels(AutoText:=True, LegendKey:=False, ShowSeriesName:=False, ShowCategoryName:=True, ShowValue:=False, ShowPercentage:=False, ShowBubbleSize:=False)

			TheChart.SeriesCollection(i).Points(2).DataLabel.Text = ActiveRange.Cells(5 + i, 2).Text
			TheChart.SeriesCollection(i).Points(1).DataLabel.Text = ActiveRange.Cells(5 + i, 3).Text
			TheChart.SeriesCollection(i).Points(3).DataLabel.Text = ActiveRange.Cells(5 + i, 5).Text

			With TheChart.SeriesCollection(i).Characters(Start:=1, Length:=2).Font
				.Name = "Arial"
				.FontStyle = "Regular"
				.Size = 8
				.Strikethrough = False
				.Superscript = False
				.Subscript = False
				.OutlineFont = False
				.Shadow = False
			End With

			' Labels get an opaque white fill and sit centred on their points. The two end labels
			' are then refilled yellow, so node numbers stand apart from the beam's own label.
			With TheChart.SeriesCollection(i).DataLabels.Format.Fill
				.Visible = True
				.Solid()
				.ForeColor.RGB = RGB(255, 255, 255)
				.Transparency = 0
			End With
			TheChart.SeriesCollection(i).DataLabels.Position = Excel.XlDataLabelPosition.xlLabelPositionCenter
			TheChart.SeriesCollection(i).DataLabels(1).Format.Fill.Forecolor.RGB = RGB(255, 255, 0)
			TheChart.SeriesCollection(i).DataLabels(3).Format.Fill.Forecolor.RGB = RGB(255, 255, 0)
		Next 'do the next series

		' nodal forces in x
		MaxPx = 0.0#
		' An empty Px cell counts as zero. MaxPx ends as the largest magnitude entered.
		For i = 1 To NumNodes
			If IsNothing(ActiveRange.Cells(36 + i, 8).Value) Then
				Px(i) = 0.0#
			Else
				Px(i) = ActiveRange.Cells(36 + i, 8).Value
			End If
			If Math.Abs(Px(i)) > MaxPx Then MaxPx = Math.Abs(Px(i))
		Next
		' nodal forces in y
		MaxPy = 0.0#
		For i = 1 To NumNodes
			If IsNothing(ActiveRange.Cells(36 + i, 9).Value) Then
				Py(i) = 0.0#
			Else
				Py(i) = ActiveRange.Cells(36 + i, 9).Value
			End If
			If Math.Abs(Py(i)) > MaxPy Then MaxPy = Math.Abs(Py(i))
		Next
		' MaxForce is the larger of the two maxima, so x and y arrows share one scale. It is zero
		' only when every force is zero, and then no arrow is drawn, so the divisions below never
		' use a zero MaxForce.
		If MaxPx < MaxPy Then
			MaxForce = MaxPy
		Else
			MaxForce = MaxPx
		End If

		Count = 0
		ReDim TheXArray(4)
		ReDim TheYArray(4)
		CntPx = 0
		For i = 1 To NumNodes
			' Each nonzero Px becomes a five-point arrow whose head sits on the node and whose
			' tail lies LatA away along x; points 2 to 4 draw the two barbs LatB behind the head.
			' Example: ModelWidth 20, Px = 5 and MaxForce 10 give LatA = 0.1 * 20 * 0.5 = 1 and
			' LatB = 0.25, so the tail is at x - 1 and the barbs at (x - 0.25, y ± 0.25). A
			' negative Px flips both signs, so the arrow comes from the right.
			If Px(i) <> 0.0# Then
				CntPx = CntPx + 1
				If Px(i) > 0.0# Then
					LatA = 0.1 * ModelWidth * Math.Abs(Px(i) / MaxForce)
					LatB = 0.25 * LatA
				Else
					LatA = -0.1 * ModelWidth * Math.Abs(Px(i) / MaxForce)
					LatB = 0.25 * LatA
				End If
				'set the y values
				TheYArray(0) = Nodeiy0(i)
				TheYArray(1) = Nodeiy0(i)
				TheYArray(2) = Nodeiy0(i) + LatB
				TheYArray(3) = Nodeiy0(i)
				TheYArray(4) = Nodeiy0(i) - LatB
				'set the x values
				TheXArray(0) = Nodeix0(i) - LatA
				TheXArray(1) = Nodeix0(i)
				TheXArray(2) = Nodeix0(i) - LatB
				TheXArray(3) = Nodeix0(i)
				TheXArray(4) = Nodeix0(i) - LatB

				TheChart.SeriesCollection().NewSeries()
				' Px arrows follow the beams, so the k-th drawn Px arrow is series NumBeams + k.
				TheChart.SeriesCollection(CntPx + NumBeams).XValues = TheXArray
				TheChart.SeriesCollection(CntPx + NumBeams).Values = TheYArray
				TheChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				TheChart.SeriesCollection(CntPx + NumBeams).Format.Line.Weight = 1.5F
				TheChart.SeriesCollection(CntPx + NumBeams).Border.Color = RGB(0, 191, 255)
			End If
		Next

		ReDim TheXArray(4)
		ReDim TheYArray(4)
		CntPy = 0
		For i = 1 To NumNodes
			' Py arrows use the same five-point shape turned vertical, with the sign rule
			' reversed. A negative Py gives a positive LatA, which puts the tail above the node so
			' the arrow points down onto it; a positive Py draws the arrow from below.
			If Py(i) <> 0.0# Then
				CntPy = CntPy + 1
				If Py(i) < 0.0# Then
					LatA = 0.1 * ModelWidth * Math.Abs(Py(i) / MaxForce)
					LatB = 0.25 * LatA
				Else
					LatA = -0.1 * ModelWidth * Math.Abs(Py(i) / MaxForce)
					LatB = 0.25 * LatA
				End If
				TheYArray(0) = Nodeiy0(i) + LatA
				TheYArray(1) = Nodeiy0(i)
				TheYArray(2) = Nodeiy0(i) + LatB
				TheYArray(3) = Nodeiy0(i)
				TheYArray(4) = Nodeiy0(i) + LatB

				TheXArray(0) = Nodeix0(i)
				TheXArray(1) = Nodeix0(i)
				TheXArray(2) = Nodeix0(i) + LatB
				TheXArray(3) = Nodeix0(i)
				TheXArray(4) = Nodeix0(i) - LatB

				TheChart.SeriesCollection().NewSeries()
				TheChart.SeriesCollection(CntPy + CntPx + NumBeams).XValues = TheXArray
				TheChart.SeriesCollection(CntPy + CntPx + NumBeams).Values = TheYArray
				TheChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				TheChart.SeriesCollection(CntPy + CntPx + NumBeams).Format.Line.Weight = 1.5F
				TheChart.SeriesCollection(CntPy + CntPx + NumBeams).Border.Color = RGB(0, 191, 255)
			End If
		Next

		'element end loads
		MaxLoadA = 0.0#
		For i = 1 To NumBeams
			If IsNothing(ActiveRange.Cells(5 + i, 13).Value) Then
				LoadAI(i) = 0.0#
			Else
				LoadAI(i) = 0.0#
			End If
			If IsNothing(ActiveRange.Cells(5 + i, 14).Value) Then
				LoadAJ(i) = 0.0#
			Else
				LoadAJ(i) = 0.0#
			End If
			If Math.Abs(LoadAI(i)) > MaxLoadA Then MaxLoadA = Math.Abs(LoadAI(i))
			If Math.Abs(LoadAJ(i)) > MaxLoadA Then MaxLoadA = Math.Abs(LoadAJ(i))
		Next
		MaxLoadB = 0.0#
		For i = 1 To NumBeams
			If IsNothing(ActiveRange.Cells(5 + i, 15).Value) Then
				LoadBI(i) = 0.0#
			Else
				LoadBI(i) = 0.0#
			End If
			If IsNothing(ActiveRange.Cells(5 + i, 16).Value) Then
				LoadBJ(i) = 0.0#
			Else
				LoadBJ(i) = 0.0#
			End If
			If Math.Abs(LoadBI(i)) > MaxLoadB Then MaxLoadB = Math.Abs(LoadBI(i))
			If Math.Abs(LoadBJ(i)) > MaxLoadB Then MaxLoadB = Math.Abs(LoadBJ(i))
		Next
		' MaxLoad is the larger of the two group maxima and is the divisor for every end-load
		' size. It is positive whenever an end-load symbol is drawn, because drawing one needs a
		' nonzero load.
		If MaxLoadA > MaxLoadB Then
			MaxLoad = MaxLoadA
		Else
			MaxLoad = MaxLoadB
		End If

		ReDim TheXArray(23)
		ReDim TheYArray(23)
		CntLA = 0
		For i = 1 To NumBeams
			' An end-load symbol is one 24-point polyline: an arrow at the i end (points 0 to 4),
			' arrows at the one-third and two-thirds points (points 5 to 18) and an arrow at the j
			' end (points 19 to 23). Each inner arrow's size is interpolated linearly between the
			' two end sizes. Example: LonA = 0.3 and LonB = 0.6 give (2 * 0.3 + 0.6) / 3 = 0.4 at
			' one third and (0.3 + 2 * 0.6) / 3 = 0.5 at two thirds.
			If (LoadAI(i) <> 0.0#) Or (LoadAJ(i) <> 0.0#) Then
				CntLA = CntLA + 1
				' LatA and LatB are the arrow lengths at the i and j ends: a tenth of ModelWidth
				' at MaxLoad, signed by the load. LonA and LonB are a quarter of those lengths and
				' size the barbs.
				If LoadAI(i) > 0.0# Then LatA = 0.1 * ModelWidth * Math.Abs(LoadAI(i) / MaxLoad)
				If LoadAI(i) <= 0.0# Then LatA = -0.1 * ModelWidth * Math.Abs(LoadAI(i) / MaxLoad)
				LonA = 0.25 * LatA
				If LoadAJ(i) > 0.0# Then LatB = 0.1 * ModelWidth * Math.Abs(LoadAJ(i) / MaxLoad)
				If LoadAJ(i) <= 0.0# Then LatB = -0.1 * ModelWidth * Math.Abs(LoadAJ(i) / MaxLoad)
				LonB = 0.25 * LatB

				'set the y values
				TheYArray(1) = Nodeiy0(NodeI(i))
				TheYArray(0) = TheYArray(1) - LonA
				TheYArray(2) = TheYArray(1) + LonA
				TheYArray(3) = TheYArray(1)
				TheYArray(4) = TheYArray(1)
				TheYArray(19) = Nodeiy0(NodeJ(i))
				TheYArray(20) = Nodeiy0(NodeJ(i))
				TheYArray(21) = TheYArray(20) - LonB
				TheYArray(22) = TheYArray(20)
				TheYArray(23) = TheYArray(20) + LonB
				TheYArray(5) = (2.0# * TheYArray(4) + TheYArray(19)) / 3.0#
				TheYArray(6) = (2.0# * TheYArray(1) + TheYArray(22)) / 3.0#
				TheYArray(7) = TheYArray(6) - (2.0# * LonA + LonB) / 3.0#
				TheYArray(8) = TheYArray(6)
				TheYArray(9) = TheYArray(6) + (2.0# * LonA + LonB) / 3.0#
				TheYArray(10) = TheYArray(6)
				TheYArray(11) = TheYArray(5)
				TheYArray(12) = (TheYArray(4) + 2.0# * TheYArray(19)) / 3.0#
				TheYArray(13) = (TheYArray(1) + 2.0# * TheYArray(22)) / 3.0#
				TheYArray(14) = TheYArray(13) + (LonA + 2.0# * LonB) / 3.0#
				TheYArray(15) = TheYArray(13)
				TheYArray(16) = TheYArray(13) - (LonA + 2.0# * LonB) / 3.0#
				TheYArray(17) = TheYArray(13)
				TheYArray(18) = TheYArray(12)

				'set the x values
				TheXArray(1) = Nodeix0(NodeI(i))
				TheXArray(0) = TheXArray(1) - LonA
				TheXArray(2) = TheXArray(1) - LonA
				TheXArray(3) = TheXArray(1)
				TheXArray(4) = TheXArray(1) - LatA
				TheXArray(19) = Nodeix0(NodeJ(i)) - LatB
				TheXArray(20) = Nodeix0(NodeJ(i))
				TheXArray(21) = TheXArray(20) - LonB
				TheXArray(22) = TheXArray(20)
				TheXArray(23) = TheXArray(20) - LonB
				TheXArray(5) = (2.0# * TheXArray(4) + TheXArray(19)) / 3.0#
				TheXArray(6) = (2.0# * TheXArray(1) + TheXArray(20)) / 3.0#
				TheXArray(7) = TheXArray(6) - (2.0# * LonA + LonB) / 3.0#
				TheXArray(8) = TheXArray(6)
				TheXArray(9) = TheXArray(6) - (2.0# * LonA + LonB) / 3.0#
				TheXArray(10) = TheXArray(6)
				TheXArray(11) = TheXArray(5)
				TheXArray(12) = (TheXArray(4) + 2.0# * TheXArray(19)) / 3.0#
				TheXArray(13) = (TheXArray(1) + 2.0# * TheXArray(20)) / 3.0#
				TheXArray(14) = TheXArray(13) - (LonA + 2.0# * LonB) / 3.0#
				TheXArray(15) = TheXArray(13)
				TheXArray(16) = TheXArray(13) - (LonA + 2.0# * LonB) / 3.0#
				TheXArray(17) = TheXArray(13)
				TheXArray(18) = TheXArray(12)
				' The A-load series index adds its own counter after the beams and both force
				' groups.
				TheChart.SeriesCollection().NewSeries()
				TheChart.SeriesCollection(CntLA + CntPy + CntPx + NumBeams).XValues = TheXArray
				TheChart.SeriesCollection(CntLA + CntPy + CntPx + NumBeams).Values = TheYArray
				TheChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				TheChart.SeriesCollection(CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 1.5F
				TheChart.SeriesCollection(CntLA + CntPy + CntPx + NumBeams).Border.Color = RGB(0, 255, 255)
			End If
		Next

		ReDim TheXArray(23)
		ReDim TheYArray(23)
		CntLB = 0
		For i = 1 To NumBeams
			' The B-load symbol uses the same 24-point layout turned to act along y, with the
			' opposite sign rule: a negative load gives a positive LatA.
			If (LoadBI(i) <> 0.0#) Or (LoadBJ(i) <> 0.0#) Then
				CntLB = CntLB + 1
				If LoadBI(i) < 0.0# Then LatA = 0.1 * ModelWidth * Math.Abs(LoadBI(i) / MaxLoad)
				If LoadBI(i) >= 0.0# Then LatA = -0.1 * ModelWidth * Math.Abs(LoadBI(i) / MaxLoad)
				LonA = 0.25 * LatA
				If LoadBJ(i) < 0.0# Then LatB = 0.1 * ModelWidth * Math.Abs(LoadBJ(i) / MaxLoad)
				If LoadBJ(i) >= 0.0# Then LatB = -0.1 * ModelWidth * Math.Abs(LoadBJ(i) / MaxLoad)
				LonB = 0.25 * LatB

				'set the y values
				TheYArray(1) = Nodeiy0(NodeI(i))
				TheYArray(0) = TheYArray(1) + LonA
				TheYArray(2) = TheYArray(1) + LonA
				TheYArray(3) = TheYArray(1)
				TheYArray(4) = TheYArray(1) + LatA
				TheYArray(19) = Nodeiy0(NodeJ(i)) + LatB
				TheYArray(20) = Nodeiy0(NodeJ(i))
				TheYArray(21) = TheYArray(20) + LonB
				TheYArray(22) = TheYArray(20)
				TheYArray(23) = TheYArray(20) + LonB
				TheYArray(5) = (2.0# * TheYArray(4) + TheYArray(19)) / 3.0#
				TheYArray(6) = (2.0# * TheYArray(1) + TheYArray(22)) / 3.0#
				TheYArray(7) = TheYArray(6) + (2.0# * LonA + LonB) / 3.0#
				TheYArray(8) = TheYArray(6)
				TheYArray(9) = TheYArray(6) + (2.0# * LonA + LonB) / 3.0#
				TheYArray(10) = TheYArray(6)
				TheYArray(11) = TheYArray(5)
				TheYArray(12) = (TheYArray(4) + 2.0# * TheYArray(19)) / 3.0#
				TheYArray(13) = (TheYArray(1) + 2.0# * TheYArray(22)) / 3.0#
				TheYArray(14) = TheYArray(13) + (LonA + 2.0# * LonB) / 3.0#
				TheYArray(15) = TheYArray(13)
				TheYArray(16) = TheYArray(13) + (LonA + 2.0# * LonB) / 3.0#
				TheYArray(17) = TheYArray(13)
				TheYArray(18) = TheYArray(12)

				'set the x values
				TheXArray(1) = Nodeix0(NodeI(i))
				TheXArray(0) = TheXArray(1) + LonA
				TheXArray(2) = TheXArray(1) - LonA
				TheXArray(3) = TheXArray(1)
				TheXArray(4) = TheXArray(1)
				TheXArray(19) = Nodeix0(NodeJ(i))
				TheXArray(20) = TheXArray(19)
				TheXArray(21) = TheXArray(19) - LonB
				TheXArray(22) = TheXArray(19)
				TheXArray(23) = TheXArray(19) + LonB
				TheXArray(5) = (2.0# * TheXArray(4) + TheXArray(19)) / 3.0#
				TheXArray(6) = TheXArray(5)
				TheXArray(7) = TheXArray(5) - (2.0# * LonA + LonB) / 3.0#
				TheXArray(8) = TheXArray(5)
				TheXArray(9) = TheXArray(5) + (2.0# * LonA + LonB) / 3.0#
				TheXArray(10) = TheXArray(5)
				TheXArray(11) = TheXArray(5)
				TheXArray(12) = (TheXArray(4) + 2.0# * TheXArray(19)) / 3.0#
				TheXArray(13) = TheXArray(12)
				TheXArray(14) = TheXArray(12) - (LonA + 2.0# * LonB) / 3.0#
				TheXArray(15) = TheXArray(12)
				TheXArray(16) = TheXArray(12) + (LonA + 2.0# * LonB) / 3.0#
				TheXArray(17) = TheXArray(12)
				TheXArray(18) = TheXArray(12)
				TheChart.SeriesCollection().NewSeries()
				TheChart.SeriesCollection(CntLB + CntLA + CntPy + CntPx + NumBeams).XValues = TheXArray
				TheChart.SeriesCollection(CntLB + CntLA + CntPy + CntPx + NumBeams).Values = TheYArray
				TheChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				TheChart.SeriesCollection(CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 1.5F
				TheChart.SeriesCollection(CntLB + CntLA + CntPy + CntPx + NumBeams).Border.Color = RGB(0, 255, 255)
			End If
		Next

		' spring rates in x
		MaxSpring = 0.0#
		' MaxSpring, MinSpring and AvgSpring are shared by the x and y spring loops. Count is not
		' reset before the y loop, so the running average covers every translational spring entry.
		' Starting MinSpring at Double.MaxValue lets the first entry become the minimum. Example:
		' x rates 10 and 30 followed by a y rate of 20 give running averages of 10, 20 and 20.
		MinSpring = Double.MaxValue
		AvgSpring = 0.0#
		Count = 0
		For i = 1 To NumNodes
			If IsNothing(ActiveRange.Cells(36 + i, 11).Value) Then
				SpringX(i) = 0.0#
			Else
				SpringX(i) = ActiveRange.Cells(36 + i, 11).Value
				'check for negative entries
				If SpringX(i) < 0.0# Then
					MsgBox("spring rate values must be >=0")
					GoTo Err1
				End If
				Count = Count + 1
				If MaxSpring < SpringX(i) Then MaxSpring = SpringX(i)
				If MinSpring > SpringX(i) Then MinSpring = SpringX(i)
				' This is a running mean: the old mean times the earlier count, plus the new
				' value, divided by the new count, so no separate sum is kept. An entered 0 counts
				' toward the mean but draws no spring.
				AvgSpring = (AvgSpring * (Count - 1) + SpringX(i)) / Count
			End If
		Next
		' spring rates in y
		For i = 1 To NumNodes
			If IsNothing(ActiveRange.Cells(36 + i, 12).Value) Then
				SpringY(i) = 0.0#
			Else
				SpringY(i) = ActiveRange.Cells(36 + i, 12).Value
				'check for negative entries
				If SpringY(i) < 0.0# Then
					MsgBox("spring rate values must be >=0")
					GoTo Err1
				End If
				Count = Count + 1
				If MaxSpring < SpringY(i) Then MaxSpring = SpringY(i)
				If MinSpring > SpringY(i) Then MinSpring = SpringY(i)
				AvgSpring = (AvgSpring * (Count - 1) + SpringY(i)) / Count
			End If
		Next

		ReDim TheXArray(8)
		ReDim TheYArray(8)
		CntKx = 0
		For i = 1 To NumNodes
			' Each nonzero x spring is a nine-point zigzag running 6 * LatA along x from the node,
			' drawn on the side away from the model centre: to the right for nodes at or right of
			' the x midpoint, to the left otherwise. Example: ModelWidth 60 gives LatA = 1, so a
			' spring at x = 50 in a model spanning 0 to 60 runs from 50 to 56, with the zigzag
			' reaching y ± 1.5.
			If SpringX(i) <> 0.0# Then
				CntKx = CntKx + 1
				'define arrow length
				LatA = 0.1 * ModelWidth / 6.0#
				If Nodeix0(i) >= (MaxX + MinX) / 2.0# Then
					TheYArray(0) = Nodeiy0(i)
					TheYArray(1) = Nodeiy0(i)
					TheYArray(2) = Nodeiy0(i) + 1.5 * LatA
					TheYArray(3) = Nodeiy0(i) - 1.5 * LatA
					TheYArray(4) = Nodeiy0(i) + 1.5 * LatA
					TheYArray(5) = Nodeiy0(i)
					TheYArray(6) = Nodeiy0(i)
					TheYArray(7) = Nodeiy0(i) + 1.5 * LatA
					TheYArray(8) = Nodeiy0(i) - 1.5 * LatA
					TheXArray(0) = Nodeix0(i)
					TheXArray(1) = Nodeix0(i) + LatA
					TheXArray(2) = Nodeix0(i) + 1.5 * LatA
					TheXArray(3) = Nodeix0(i) + 2.5 * LatA
					TheXArray(4) = Nodeix0(i) + 3.5 * LatA
					TheXArray(5) = Nodeix0(i) + 4.0# * LatA
					TheXArray(6) = Nodeix0(i) + 6.0# * LatA
					TheXArray(7) = Nodeix0(i) + 6.0# * LatA
					TheXArray(8) = Nodeix0(i) + 6.0# * LatA
				End If
				If Nodeix0(i) < (MaxX + MinX) / 2.0# Then
					TheYArray(0) = Nodeiy0(i)
					TheYArray(1) = Nodeiy0(i)
					TheYArray(2) = Nodeiy0(i) + 1.5 * LatA
					TheYArray(3) = Nodeiy0(i) - 1.5 * LatA
					TheYArray(4) = Nodeiy0(i) + 1.5 * LatA
					TheYArray(5) = Nodeiy0(i)
					TheYArray(6) = Nodeiy0(i)
					TheYArray(7) = Nodeiy0(i) + 1.5 * LatA
					TheYArray(8) = Nodeiy0(i) - 1.5 * LatA
					TheXArray(0) = Nodeix0(i)
					TheXArray(1) = Nodeix0(i) - LatA
					TheXArray(2) = Nodeix0(i) - 1.5 * LatA
					TheXArray(3) = Nodeix0(i) - 2.5 * LatA
					TheXArray(4) = Nodeix0(i) - 3.5 * LatA
					TheXArray(5) = Nodeix0(i) - 4.0# * LatA
					TheXArray(6) = Nodeix0(i) - 6.0# * LatA
					TheXArray(7) = Nodeix0(i) - 6.0# * LatA
					TheXArray(8) = Nodeix0(i) - 6.0# * LatA
				End If
				TheChart.SeriesCollection().NewSeries()
				TheChart.SeriesCollection(CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).XValues = TheXArray
				TheChart.SeriesCollection(CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Values = TheYArray
				TheChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				' Line weights fall into three bands: a rate below the mean of the average and the
				' minimum draws at 1 point, one up to the mean of the average and the maximum at 2
				' points, and anything above that at 3 points. Example: rates 10, 20 and 30
				' (average 20) give cuts at 15 and 25, so the weights are 1, 2 and 3.
				If SpringX(i) < (AvgSpring + MinSpring) / 2.0# Then
					TheChart.SeriesCollection(CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 1.0F
				End If
				If SpringX(i) >= (AvgSpring + MinSpring) / 2.0# And SpringX(i) <= (AvgSpring + MaxSpring) / 2.0# Then
					TheChart.SeriesCollection(CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 2.0F
				End If
				If SpringX(i) > (AvgSpring + MaxSpring) / 2.0# Then
					TheChart.SeriesCollection(CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 3.0#
				End If
				TheChart.SeriesCollection(CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Border.Color = RGB(0, 255, 127)
			End If
		Next

		ReDim TheXArray(8)
		ReDim TheYArray(8)
		CntKy = 0
		For i = 1 To NumNodes
			If SpringY(i) <> 0.0# Then
				CntKy = CntKy + 1
				'define arrow length
				LatA = 0.1 * ModelWidth / 6.0#
				' Y springs use the same zigzag turned vertical, going up for nodes at or above
				' the y midpoint and down otherwise.
				If Nodeiy0(i) >= (MaxY + MinY) / 2.0# Then
					TheYArray(0) = Nodeiy0(i)
					TheYArray(1) = Nodeiy0(i) + LatA
					TheYArray(2) = Nodeiy0(i) + 1.5 * LatA
					TheYArray(3) = Nodeiy0(i) + 2.5 * LatA
					TheYArray(4) = Nodeiy0(i) + 3.5 * LatA
					TheYArray(5) = Nodeiy0(i) + 4.0# * LatA
					TheYArray(6) = Nodeiy0(i) + 6.0# * LatA
					TheYArray(7) = Nodeiy0(i) + 6.0# * LatA
					TheYArray(8) = Nodeiy0(i) + 6.0# * LatA
					TheXArray(0) = Nodeix0(i)
					TheXArray(1) = Nodeix0(i)
					TheXArray(2) = Nodeix0(i) + 1.5 * LatA
					TheXArray(3) = Nodeix0(i) - 1.5 * LatA
					TheXArray(4) = Nodeix0(i) + 1.5 * LatA
					TheXArray(5) = Nodeix0(i)
					TheXArray(6) = Nodeix0(i)
					TheXArray(7) = Nodeix0(i) + 1.5 * LatA
					TheXArray(8) = Nodeix0(i) - 1.5 * LatA
				End If
				If Nodeiy0(i) < (MaxY + MinY) / 2.0# Then
					TheYArray(0) = Nodeiy0(i)
					TheYArray(1) = Nodeiy0(i) - LatA
					TheYArray(2) = Nodeiy0(i) - 1.5 * LatA
					TheYArray(3) = Nodeiy0(i) - 2.5 * LatA
					TheYArray(4) = Nodeiy0(i) - 3.5 * LatA
					TheYArray(5) = Nodeiy0(i) - 4.0# * LatA
					TheYArray(6) = Nodeiy0(i) - 6.0# * LatA
					TheYArray(7) = Nodeiy0(i) - 6.0# * LatA
					TheYArray(8) = Nodeiy0(i) - 6.0# * LatA
					TheXArray(0) = Nodeix0(i)
					TheXArray(1) = Nodeix0(i)
					TheXArray(2) = Nodeix0(i) + 1.5 * LatA
					TheXArray(3) = Nodeix0(i) - 1.5 * LatA
					TheXArray(4) = Nodeix0(i) + 1.5 * LatA
					TheXArray(5) = Nodeix0(i)
					TheXArray(6) = Nodeix0(i)
					TheXArray(7) = Nodeix0(i) + 1.5 * LatA
					TheXArray(8) = Nodeix0(i) - 1.5 * LatA
				End If
				TheChart.SeriesCollection().NewSeries()
				TheChart.SeriesCollection(CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).XValues = TheXArray
				TheChart.SeriesCollection(CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Values = TheYArray
				TheChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				If SpringY(i) < (AvgSpring + MinSpring) / 2.0# Then
					TheChart.SeriesCollection(CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 1.0F
				End If
				If SpringY(i) >= (AvgSpring + MinSpring) / 2.0# And SpringY(i) <= (AvgSpring + MaxSpring) / 2.0# Then
					TheChart.SeriesCollection(CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 2.0F
				End If
				If SpringY(i) > (AvgSpring + MaxSpring) / 2.0# Then
					TheChart.SeriesCollection(CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 3.0F
				End If
				TheChart.SeriesCollection(CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Border.Color = RGB(0, 255, 127)
			End If
		Next

		' rotational spring rates
		MaxSpring = 0.0#
		' The statistics are reset here, so rotational springs get their own weight bands and are
		' not mixed with the translational rates.
		AvgSpring = 0.0#
		MinSpring = Double.MaxValue
		Count = 0
		For i = 1 To NumNodes
			If IsNothing(ActiveRange.Cells(36 + i, 13).Value) Then
				SpringR(i) = 0.0#
			Else
				SpringR(i) = ActiveRange.Cells(36 + i, 13).Value
				'check for negative entries
				If SpringR(i) < 0.0# Then
					MsgBox("spring rate values must be >=0")
					GoTo Err1
				End If
				Count = Count + 1
				If MaxSpring < SpringR(i) Then MaxSpring = SpringR(i)
				If MinSpring > SpringR(i) Then MinSpring = SpringR(i)
				AvgSpring = (AvgSpring * (Count - 1) + SpringR(i)) / Count
			End If
		Next

		ReDim TheXArray(16)
		ReDim TheYArray(16)
		CntKr = 0
		For i = 1 To NumNodes
			' A rotational spring is a 17-point coil symbol centred on the node, spanning 1.6 *
			' LatA to each side in x and 1.5 * LatA in y, with LatA = 0.25 * ModelWidth / 6.
			' Example: ModelWidth 24 gives LatA = 1.
			If SpringR(i) <> 0.0# Then
				CntKr = CntKr + 1
				LatA = 0.25 * ModelWidth / 6.0#
				TheYArray(0) = Nodeiy0(i) + 1.5 * LatA
				TheYArray(1) = Nodeiy0(i) + 0.5 * LatA
				TheYArray(2) = Nodeiy0(i) + LatA
				TheYArray(3) = Nodeiy0(i) + LatA
				TheYArray(4) = Nodeiy0(i) + 1.5 * LatA
				TheYArray(5) = Nodeiy0(i) + 0.5 * LatA
				TheYArray(6) = Nodeiy0(i) + LatA
				TheYArray(7) = Nodeiy0(i) + LatA
				TheYArray(8) = Nodeiy0(i)
				TheYArray(9) = Nodeiy0(i) - LatA
				TheYArray(10) = Nodeiy0(i) - LatA
				TheYArray(11) = Nodeiy0(i) - 0.5 * LatA
				TheYArray(12) = Nodeiy0(i) - 1.5 * LatA
				TheYArray(13) = Nodeiy0(i) - LatA
				TheYArray(14) = Nodeiy0(i) - LatA
				TheYArray(15) = Nodeiy0(i) - 0.5 * LatA
				TheYArray(16) = Nodeiy0(i) - 1.5 * LatA

				TheXArray(0) = Nodeix0(i) - 1.6 * LatA
				TheXArray(1) = Nodeix0(i) - 1.6 * LatA
				TheXArray(2) = Nodeix0(i) - 1.6 * LatA
				TheXArray(3) = Nodeix0(i) - 1.1 * LatA
				TheXArray(4) = Nodeix0(i) - 0.95 * LatA
				TheXArray(5) = Nodeix0(i) - 0.65 * LatA
				TheXArray(6) = Nodeix0(i) - 0.5 * LatA
				TheXArray(7) = Nodeix0(i)
				TheXArray(8) = Nodeix0(i)
				TheXArray(9) = Nodeix0(i)
				TheXArray(10) = Nodeix0(i) + 0.5 * LatA
				TheXArray(11) = Nodeix0(i) + 0.65 * LatA
				TheXArray(12) = Nodeix0(i) + 0.95 * LatA
				TheXArray(13) = Nodeix0(i) + 1.1 * LatA
				TheXArray(14) = Nodeix0(i) + 1.6 * LatA
				TheXArray(15) = Nodeix0(i) + 1.6 * LatA
				TheXArray(16) = Nodeix0(i) + 1.6 * LatA
				TheChart.SeriesCollection().NewSeries()
				TheChart.SeriesCollection(CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).XValues = TheXArray
				TheChart.SeriesCollection(CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Values = TheYArray
				TheChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				If SpringR(i) < (AvgSpring + MinSpring) / 2.0# Then
					TheChart.SeriesCollection(CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 1.0F
				End If
				If SpringR(i) >= (AvgSpring + MinSpring) / 2.0# And SpringR(i) <= (AvgSpring + MaxSpring) / 2.0# Then
					TheChart.SeriesCollection(CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 2.0F
				End If
				If SpringR(i) > (AvgSpring + MaxSpring) / 2.0# Then
					TheChart.SeriesCollection(CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 3.0F
				End If
				TheChart.SeriesCollection(CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Border.Color = RGB(0, 0, 0)
			End If
		Next

		' nodal moments
		MaxMoment = 0.0#
		' Only magnitudes are compared against MinMoment.
		MinMoment = Double.MaxValue
		AvgMoment = 0.0#
		Count = 0
		For i = 1 To NumNodes
			If IsNothing(ActiveRange.Cells(36 + i, 10).Value) Then
				NodeMoment(i) = 0.0#
			Else
				NodeMoment(i) = ActiveRange.Cells(36 + i, 10).Value
				' An entered 0 still counts toward the average but draws nothing, because the
				' drawing loop below needs a nonzero moment.
				Count = Count + 1
				If MaxMoment < Math.Abs(NodeMoment(i)) Then MaxMoment = Math.Abs(NodeMoment(i))
				If MinMoment > Math.Abs(NodeMoment(i)) Then MinMoment = Math.Abs(NodeMoment(i))
				AvgMoment = (AvgMoment * (Count - 1) + Math.Abs(NodeMoment(i))) / Count
			End If
		Next

		ReDim TheXArray(10)
		ReDim TheYArray(10)
		CntM = 0
		For i = 1 To NumNodes
			' A moment is an 11-point hooked arrow: a stroke at the top on one side, a vertical
			' stroke through the node, and a stroke at the bottom on the other side, each outer
			' end carrying a barb. LatA = 0.25 * ModelWidth / 6 sets the symbol's size and LatB, a
			' quarter of that, sizes the barbs. A negative moment mirrors the x values, so the
			' strokes and barbs swap sides.
			If NodeMoment(i) <> 0.0# Then
				CntM = CntM + 1
				LatA = 0.25 * ModelWidth / 6.0#
				LatB = 0.25 * LatA
				If NodeMoment(i) > 0.0# Then
					TheYArray(0) = Nodeiy0(i) + LatA + LatB
					TheYArray(1) = Nodeiy0(i) + LatA
					TheYArray(2) = Nodeiy0(i) + LatA - LatB
					TheYArray(3) = Nodeiy0(i) + LatA
					TheYArray(4) = Nodeiy0(i) + LatA
					TheYArray(5) = Nodeiy0(i)
					TheYArray(6) = Nodeiy0(i) - LatA
					TheYArray(7) = Nodeiy0(i) - LatA
					TheYArray(8) = Nodeiy0(i) - LatA + LatB
					TheYArray(9) = Nodeiy0(i) - LatA
					TheYArray(10) = Nodeiy0(i) - LatA - LatB
					TheXArray(0) = Nodeix0(i) - LatA + LatB
					TheXArray(1) = Nodeix0(i) - LatA
					TheXArray(2) = Nodeix0(i) - LatA + LatB
					TheXArray(3) = Nodeix0(i) - LatA
					TheXArray(4) = Nodeix0(i)
					TheXArray(5) = Nodeix0(i)
					TheXArray(6) = Nodeix0(i)
					TheXArray(7) = Nodeix0(i) + LatA
					TheXArray(8) = Nodeix0(i) + LatA - LatB
					TheXArray(9) = Nodeix0(i) + LatA
					TheXArray(10) = Nodeix0(i) + LatA - LatB
				End If
				If NodeMoment(i) < 0.0# Then
					TheYArray(0) = Nodeiy0(i) + LatA + LatB
					TheYArray(1) = Nodeiy0(i) + LatA
					TheYArray(2) = Nodeiy0(i) + LatA - LatB
					TheYArray(3) = Nodeiy0(i) + LatA
					TheYArray(4) = Nodeiy0(i) + LatA
					TheYArray(5) = Nodeiy0(i)
					TheYArray(6) = Nodeiy0(i) - LatA
					TheYArray(7) = Nodeiy0(i) - LatA
					TheYArray(8) = Nodeiy0(i) - LatA + LatB
					TheYArray(9) = Nodeiy0(i) - LatA
					TheYArray(10) = Nodeiy0(i) - LatA - LatB
					TheXArray(0) = Nodeix0(i) + LatA - LatB
					TheXArray(1) = Nodeix0(i) + LatA
					TheXArray(2) = Nodeix0(i) + LatA - LatB
					TheXArray(3) = Nodeix0(i) + LatA
					TheXArray(4) = Nodeix0(i)
					TheXArray(5) = Nodeix0(i)
					TheXArray(6) = Nodeix0(i)
					TheXArray(7) = Nodeix0(i) - LatA
					TheXArray(8) = Nodeix0(i) - LatA + LatB
					TheXArray(9) = Nodeix0(i) - LatA
					TheXArray(10) = Nodeix0(i) - LatA + LatB
				End If
				TheChart.SeriesCollection().NewSeries()
				TheChart.SeriesCollection(CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).XValues = TheXArray
				TheChart.SeriesCollection(CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Values = TheYArray
				TheChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				' The weights of 1.5, 2.5 and 3.5 points come from cuts placed halfway between the
				' average magnitude and the smallest and largest magnitudes.
				If Math.Abs(NodeMoment(i)) < (AvgMoment + MinMoment) / 2.0# Then
					TheChart.SeriesCollection(CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 1.5F
				End If
				If Math.Abs(NodeMoment(i)) >= (AvgMoment + MinMoment) / 2.0# And NodeMoment(i) <= (AvgMoment + MaxMoment) / 2.0# Then
					TheChart.SeriesCollection(CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 2.5F
				End If
				If Math.Abs(NodeMoment(i)) > (AvgMoment + MaxMoment) / 2.0# Then
					TheChart.SeriesCollection(CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 3.5F
				End If
				TheChart.SeriesCollection(CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Border.Color = RGB(0, 0, 0)
			End If
		Next

		' fixity in x
		For i = 1 To NumNodes
			' An empty fixity cell is stored as -0.0123456789, and the drawing loop below skips
			' exactly that value. Any entered number, 0 included, therefore draws a support
			' symbol.
			If IsNothing(ActiveRange.Cells(36 + i, 5).Value) Then
				FixX(i) = -0.0123456789
			Else
				FixX(i) = ActiveRange.Cells(36 + i, 5).Value
			End If
		Next

		ReDim TheXArray(5)
		ReDim TheYArray(5)
		CntFx = 0
		For i = 1 To NumNodes
			If FixX(i) <> -0.0123456789 Then
				CntFx = CntFx + 1
				LatA = 0.25 * ModelWidth / 6.0#
				' Only the sign of the entered value matters here: 0 places the symbol on the
				' node, a negative value shifts it half a LatA to the left, and a positive value
				' half a LatA to the right. Example: ModelWidth 24 gives LatA = 1 and a shift of
				' 0.5.
				If FixX(i) = 0.0# Then
					LonA = 0.0#
				End If
				If FixX(i) < 0.0# Then
					LonA = -0.5 * LatA
				End If
				If FixX(i) > 0.0# Then
					LonA = 0.5 * LatA
				End If
				' The six points draw a vertical bar at the shifted x spanning y ± LatA, then a
				' triangle whose point touches the bar's centre and whose base lies LatA to the
				' left.
				TheYArray(0) = Nodeiy0(i) + LatA
				TheYArray(1) = Nodeiy0(i) - LatA
				TheYArray(2) = Nodeiy0(i)
				TheYArray(3) = Nodeiy0(i) + LatA
				TheYArray(4) = Nodeiy0(i) - LatA
				TheYArray(5) = Nodeiy0(i)
				TheXArray(0) = Nodeix0(i) + LonA
				TheXArray(1) = Nodeix0(i) + LonA
				TheXArray(2) = Nodeix0(i) + LonA
				TheXArray(3) = Nodeix0(i) - LatA + LonA
				TheXArray(4) = Nodeix0(i) - LatA + LonA
				TheXArray(5) = Nodeix0(i) + LonA
				TheChart.SeriesCollection().NewSeries()
				TheChart.SeriesCollection(CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).XValues = TheXArray
				TheChart.SeriesCollection(CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Values = TheYArray
				TheChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				TheChart.SeriesCollection(CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 1.5F
				TheChart.SeriesCollection(CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Border.Color = RGB(0, 0, 0)
			End If
		Next

		' fixity in y
		For i = 1 To NumNodes
			If IsNothing(ActiveRange.Cells(36 + i, 6).Value) Then
				FixY(i) = -0.0123456789
			Else
				FixY(i) = ActiveRange.Cells(36 + i, 6).Value
			End If
		Next

		ReDim TheXArray(5)
		ReDim TheYArray(5)
		CntFy = 0
		For i = 1 To NumNodes
			If FixY(i) <> -0.0123456789 Then
				CntFy = CntFy + 1
				LatA = 0.25 * ModelWidth / 6.0#
				' The same sign rule shifts the y fixity symbol down or up. Its bar is horizontal
				' and its triangle hangs below the bar.
				If FixY(i) = 0.0# Then
					LonA = 0.0#
				End If
				If FixY(i) < 0.0# Then
					LonA = -0.5 * LatA
				End If
				If FixY(i) > 0.0# Then
					LonA = 0.5 * LatA
				End If
				TheYArray(0) = Nodeiy0(i) + LonA
				TheYArray(1) = Nodeiy0(i) + LonA
				TheYArray(2) = Nodeiy0(i) + LonA
				TheYArray(3) = Nodeiy0(i) + LonA - LatA
				TheYArray(4) = Nodeiy0(i) + LonA - LatA
				TheYArray(5) = Nodeiy0(i) + LonA
				TheXArray(0) = Nodeix0(i) - LatA
				TheXArray(1) = Nodeix0(i) + LatA
				TheXArray(2) = Nodeix0(i)
				TheXArray(3) = Nodeix0(i) - LatA
				TheXArray(4) = Nodeix0(i) + LatA
				TheXArray(5) = Nodeix0(i)
				TheChart.SeriesCollection().NewSeries()
				TheChart.SeriesCollection(CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).XValues = TheXArray
				TheChart.SeriesCollection(CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Values = TheYArray
				TheChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				TheChart.SeriesCollection(CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 1.5F
				TheChart.SeriesCollection(CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Border.Color = RGB(0, 0, 0)
			End If
		Next

		' rotational fixity
		For i = 1 To NumNodes
			If IsNothing(ActiveRange.Cells(36 + i, 7).Value) Then
				FixR(i) = -0.0123456789
			Else
				FixR(i) = ActiveRange.Cells(36 + i, 7).Value
			End If
		Next

		ReDim TheXArray(2)
		ReDim TheYArray(2)
		CntFr = 0
		For i = 1 To NumNodes
			If FixR(i) <> -0.0123456789 Then
				CntFr = CntFr + 1
				LatA = 0.25 * ModelWidth / 6.0#
				' A rotational fixity is a single line through the node from x - LatA to x + LatA.
				' A positive value tilts it to rise by LonA on the right, a negative value tilts
				' it to fall, and 0 leaves it level.
				If FixR(i) = 0.0# Then
					LonA = 0.0#
				End If
				If FixR(i) < 0.0# Then
					LonA = -0.5 * LatA
				End If
				If FixR(i) > 0.0# Then
					LonA = 0.5 * LatA
				End If
				TheYArray(0) = Nodeiy0(i) - LonA
				TheYArray(1) = Nodeiy0(i)
				TheYArray(2) = Nodeiy0(i) + LonA
				TheXArray(0) = Nodeix0(i) - LatA
				TheXArray(1) = Nodeix0(i)
				TheXArray(2) = Nodeix0(i) + LatA
				TheChart.SeriesCollection().NewSeries()
				TheChart.SeriesCollection(CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).XValues = TheXArray
				TheChart.SeriesCollection(CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Values = TheYArray
				TheChart.ChartType = Excel.XlChartType.xlXYScatterLinesNoMarkers
				TheChart.SeriesCollection(CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 1.5F
				TheChart.SeriesCollection(CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Border.Color = RGB(255, 0, 0)
			End If
		Next

		' corner points to frame the model
		ReDim TheXArray(0)
		ReDim TheYArray(0)
		' Two single-point series sit just outside the node bounds, 5 percent of each span past
		' the lower-left and upper-right corners. They take fixed offsets 1 and 2 after the fixity
		' series, which is why every group added after them includes + 2 in its index.
		TheXArray(0) = MinX - 0.05 * (MaxX - MinX)
		TheYArray(0) = MinY - 0.05 * (MaxY - MinY)
		TheChart.SeriesCollection().NewSeries()
		TheChart.SeriesCollection(1 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).XValues = TheXArray
		TheChart.SeriesCollection(1 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Values = TheYArray
		TheChart.SeriesCollection(1 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 2.0F
		TheChart.SeriesCollection(1 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Border.Color = RGB(128, 0, 128)

		TheXArray(0) = MaxX + 0.05 * (MaxX - MinX)
		TheYArray(0) = MaxY + 0.05 * (MaxY - MinY)
		TheChart.SeriesCollection().NewSeries()
		TheChart.SeriesCollection(2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).XValues = TheXArray
		TheChart.SeriesCollection(2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Values = TheYArray
		TheChart.SeriesCollection(2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 2.0F
		TheChart.SeriesCollection(2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Border.Color = RGB(128, 0, 128)

		' concentrated weights
		MaxWeight = 0.0#
		For i = 1 To NumNodes
			If IsNothing(ActiveRange.Cells(36 + i, 14).Value) Then
				NodeWeight(i) = 0.0#
			Else
				NodeWeight(i) = ActiveRange.Cells(36 + i, 14).Value
				' A negative weight leaves through Err1 after the chart and the earlier series
				' have already been drawn, so that partly drawn chart stays on the sheet; a
				' negative spring rate above behaves the same way.
				If NodeWeight(i) < 0.0# Then
					MsgBox("Concentrated weight values must be >=0")
					GoTo Err1
				End If
				If MaxWeight < NodeWeight(i) Then MaxWeight = NodeWeight(i)
			End If
		Next

		ReDim TheXArray(4)
		ReDim TheYArray(4)
		CntW = 0
		For i = 1 To NumNodes
			' Every nonzero weight draws the same closed square, with half side 0.2 * ModelWidth /
			' 6, a 6-point border and square markers, whatever the weight's value.
			If NodeWeight(i) <> 0.0# Then
				CntW = CntW + 1
				LatA = 0.2 * ModelWidth / 6.0#
				'define rectangle side values
				TheYArray(0) = Nodeiy0(i) + LatA
				TheYArray(1) = Nodeiy0(i) - LatA
				TheYArray(2) = Nodeiy0(i) - LatA
				TheYArray(3) = Nodeiy0(i) + LatA
				TheYArray(4) = Nodeiy0(i) + LatA
				TheXArray(0) = Nodeix0(i) - LatA
				TheXArray(1) = Nodeix0(i) - LatA
				TheXArray(2) = Nodeix0(i) + LatA
				TheXArray(3) = Nodeix0(i) + LatA
				TheXArray(4) = Nodeix0(i) - LatA
				TheChart.SeriesCollection().NewSeries()
				TheChart.SeriesCollection(CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).XValues = TheXArray
				TheChart.SeriesCollection(CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Values = TheYArray
				TheChart.SeriesCollection(CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Format.Line.Weight = 6.0F
				TheChart.SeriesCollection(CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Border.Color = RGB(0, 0, 0)
				TheChart.SeriesCollection(CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleSquare
			End If
		Next

		' hinges at node i
		CntHi = 0
		ReDim TheXArray(0)
		ReDim TheYArray(0)
		For i = 1 To NumBeams
			' A 1 in column D marks a hinge at node i; any other value, or an empty cell, draws no
			' hinge.
			If ActiveRange.Cells(5 + i, 4).Value = 1 Then
				CntHi = CntHi + 1
				'offset of the hinge marker from the node along the element
				OffsetX = 0.04 * ModelWidth * CosX(i)
				OffsetY = 0.04 * ModelWidth * CosY(i)
				' The marker steps 4 percent of ModelWidth from the node toward node j, using the
				' direction cosines. Example: ModelWidth 25 and cosines 0.6 and 0.8 give an offset
				' of (0.6, 0.8), which has length 1. If the element is shorter than that offset,
				' the marker sits on the node instead.
				If ElementLength(i) < (OffsetX ^ 2 + OffsetY ^ 2) ^ 0.5 Then
					OffsetX = 0.0#
					OffsetY = 0.0#
				End If
				TheYArray(0) = Nodeiy0(ActiveRange.Cells(5 + i, 3).Value) + OffsetY
				TheXArray(0) = Nodeix0(ActiveRange.Cells(5 + i, 3).Value) + OffsetX
				TheChart.SeriesCollection().NewSeries()
				TheChart.SeriesCollection(CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).XValues = TheXArray
				TheChart.SeriesCollection(CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Values = TheYArray
				' Each hinge is a single-point series shown only as a size 9 marker with a white
				' fill and a black outline.
				TheChart.SeriesCollection(CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).MarkerStyle = 8
				TheChart.SeriesCollection(CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).MarkerBackgroundColor = RGB(255, 255, 255)
				TheChart.SeriesCollection(CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).MarkerForegroundColor = RGB(0, 0, 0)
				TheChart.SeriesCollection(CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).MarkerSize = 9
			End If
		Next

		' hinges at node j
		CntHj = 0
		ReDim TheXArray(0)
		ReDim TheYArray(0)
		For i = 1 To NumBeams
			' Column F flags a hinge at node j. Here the offset is subtracted, so the marker steps
			' back from node j toward node i along the same element.
			If ActiveRange.Cells(5 + i, 6).Value = 1 Then
				CntHj = CntHj + 1
				OffsetX = 0.04 * ModelWidth * CosX(i)
				OffsetY = 0.04 * ModelWidth * CosY(i)
				If ElementLength(i) < (OffsetX ^ 2 + OffsetY ^ 2) ^ 0.5 Then
					OffsetX = 0.0#
					OffsetY = 0.0#
				End If
				TheYArray(0) = Nodeiy0(ActiveRange.Cells(5 + i, 5).Value) - OffsetY
				TheXArray(0) = Nodeix0(ActiveRange.Cells(5 + i, 5).Value) - OffsetX
				TheChart.SeriesCollection().NewSeries()
				TheChart.SeriesCollection(CntHj + CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).XValues = TheXArray
				TheChart.SeriesCollection(CntHj + CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Values = TheYArray
				TheChart.SeriesCollection(CntHj + CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).MarkerStyle = 8
				TheChart.SeriesCollection(CntHj + CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).MarkerBackgroundColor = RGB(255, 255, 255)
				TheChart.SeriesCollection(CntHj + CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).MarkerForegroundColor = RGB(0, 0, 0)
				TheChart.SeriesCollection(CntHj + CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).MarkerSize = 9
			End If
		Next

		' markers along elements with distributed load
		CntU = 0
		ReDim TheXArray(0)
		ReDim TheYArray(0)
		For i = 1 To NumBeams
			' Beams with a nonzero area times density get three markers, at the quarter, half and
			' three-quarter points from node i to node j. Example: i at (0, 0) and j at (8, 0)
			' give markers at x = 2, 4 and 6. Each marker is its own series, so CntU grows by
			' three for each such beam.
			If DistributedLoad(i) <> 0.0# Then
				OffsetX = (Nodeix0(NodeJ(i)) - Nodeix0(NodeI(i))) / 4.0#
				OffsetY = (Nodeiy0(NodeJ(i)) - Nodeiy0(NodeI(i))) / 4.0#
				For j = 1 To 3
					CntU = CntU + 1
					TheYArray(0) = Nodeiy0(NodeI(i)) + j * OffsetY
					TheXArray(0) = Nodeix0(NodeI(i)) + j * OffsetX
					TheChart.SeriesCollection().NewSeries()
					TheChart.SeriesCollection(CntU + CntHj + CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).XValues = TheXArray
					TheChart.SeriesCollection(CntU + CntHj + CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).Values = TheYArray
					' xlMarkerStyleDiamond
					TheChart.SeriesCollection(CntU + CntHj + CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).MarkerStyle = 2
					TheChart.SeriesCollection(CntU + CntHj + CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).MarkerBackgroundColor = RGB(255, 0, 0)
					TheChart.SeriesCollection(CntU + CntHj + CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).MarkerForegroundColor = RGB(0, 0, 0)
					TheChart.SeriesCollection(CntU + CntHj + CntHi + CntW + 2 + CntFr + CntFy + CntFx + CntM + CntKr + CntKy + CntKx + CntLB + CntLA + CntPy + CntPx + NumBeams).MarkerSize = 5
				Next
			End If
		Next

		TheXAxis = TheChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
		' Gridlines are removed, so only the frame and its symbols appear on the chart.
		TheXAxis.HasMajorGridlines = False
		TheXAxis.HasMinorGridlines = False
		TheXAxis.MajorTickMark = CType(-1, Excel.XlTickMark)
		TheXAxis.MinorTickMark = CType(0, Excel.XlTickMark)
		TheXAxis.Border.LineStyle = True
		CObj(TheXAxis).ExcelAxisGroup.xlPrimary.Format = False
		' Both axes are fixed to the node bounds plus a tenth of ModelWidth on each side, which
		' leaves room for symbols drawn beyond the nodes. Example: x from 0 to 10 with ModelWidth
		' 10 gives an x axis running from -1 to 11.
		TheXAxis.MaximumScale = MaxX + 0.1 * ModelWidth
		TheXAxis.MinimumScale = MinX - 0.1 * ModelWidth

		TheYAxis = TheChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
		TheYAxis.HasMajorGridlines = False
		TheYAxis.HasMinorGridlines = False
		TheYAxis.MajorTickMark = CType(-1, Excel.XlTickMark)
		TheYAxis.MinorTickMark = CType(0, Excel.XlTickMark)
		TheYAxis.Border.LineStyle = True
		CObj(TheYAxis).ExcelAxisGroup.xlPrimary.Format = False
		TheYAxis.MaximumScale = MaxY + 0.1 * ModelWidth
		TheYAxis.MinimumScale = MinY - 0.1 * ModelWidth

		TheChart.HasLegend = False

Err1:
100:
		' Validation exits and normal completion both arrive here. On Error GoTo 0 ends the
		' resume-next mode, so an error in the column scan below is no longer passed over.
		ExcelApp.EnableEvents = True
		On Error GoTo 0
		' Screen updating comes back on whether or not the chart was drawn.
		ExcelApp.ScreenUpdating = True
		TotalSheetWidth = 0.0#
		' The widths of columns A to Q (row 1, columns 1 to 17) give the template's table width.
		' ChartRight adds the chart width plus 25 points to that. Example: columns totalling 700
		' points and a 400-point chart give ChartRight = 1125.
		For i = 1 To 17
			TotalSheetWidth = TotalSheetWidth + ActiveRange(1, i).Width
		Next
		ChartRight = TotalSheetWidth + ChartWidth + 25.0#

		'get number of columns that span the chart
		ColumnWidth = TotalSheetWidth
		' Adds the widths of column R onward until the running total passes ChartRight, so i ends
		' as the first column reaching past it. If column AN is passed without going beyond
		' ChartRight, the For loop leaves i at 41.
		For i = 18 To 40
			ColumnWidth = ColumnWidth + ActiveRange(1, i).Width
			If ColumnWidth > ChartRight Then
				Exit For
			End If
		Next
		TopColumn = i
		' Goto selects the first-row cell of that column, which brings it into view. TopColumn 18
		' is column R, each step is one column to the right, and anything past 40 is clamped to
		' AN1.
		If TopColumn = 18 Then ExcelApp.Goto(TheWorksheet.Range("R1"))
		If TopColumn = 19 Then ExcelApp.Goto(TheWorksheet.Range("S1"))
		If TopColumn = 20 Then ExcelApp.Goto(TheWorksheet.Range("T1"))
		If TopColumn = 21 Then ExcelApp.Goto(TheWorksheet.Range("U1"))
		If TopColumn = 22 Then ExcelApp.Goto(TheWorksheet.Range("V1"))
		If TopColumn = 23 Then ExcelApp.Goto(TheWorksheet.Range("W1"))
		If TopColumn = 24 Then ExcelApp.Goto(TheWorksheet.Range("X1"))
		If TopColumn = 25 Then ExcelApp.Goto(TheWorksheet.Range("Y1"))
		If TopColumn = 26 Then ExcelApp.Goto(TheWorksheet.Range("Z1"))
		If TopColumn = 27 Then ExcelApp.Goto(TheWorksheet.Range("AA1"))
		If TopColumn = 28 Then ExcelApp.Goto(TheWorksheet.Range("AB1"))
		If TopColumn = 29 Then ExcelApp.Goto(TheWorksheet.Range("AC1"))
		If TopColumn = 30 Then ExcelApp.Goto(TheWorksheet.Range("AD1"))
		If TopColumn = 31 Then ExcelApp.Goto(TheWorksheet.Range("AE1"))
		If TopColumn = 32 Then ExcelApp.Goto(TheWorksheet.Range("AF1"))
		If TopColumn = 33 Then ExcelApp.Goto(TheWorksheet.Range("AG1"))
		If TopColumn = 34 Then ExcelApp.Goto(TheWorksheet.Range("AH1"))
		If TopColumn = 35 Then ExcelApp.Goto(TheWorksheet.Range("AI1"))
		If TopColumn = 36 Then ExcelApp.Goto(TheWorksheet.Range("AJ1"))
		If TopColumn = 37 Then ExcelApp.Goto(TheWorksheet.Range("AK1"))
		If TopColumn = 38 Then ExcelApp.Goto(TheWorksheet.Range("AL1"))
		If TopColumn = 39 Then ExcelApp.Goto(TheWorksheet.Range("AM1"))
		If TopColumn = 40 Then ExcelApp.Goto(TheWorksheet.Range("AN1"))
		If TopColumn > 40 Then ExcelApp.Goto(TheWorksheet.Range("AN1"))

		' Exit Sub keeps the normal path from falling through into the L1 handler.
		Exit Sub
L1:
		' This is reached only from errors raised before On Error Resume Next. It restores screen
		' updating, but it does not run the column scan and selection at Err1.
		Msg = "Input Error"
		Style = MsgBoxStyle.Critical
		Title = "Static 2D Frame"
		Response = MsgBox(Msg, Style, Title)
		ExcelApp.ScreenUpdating = True
	End Sub

End Class
