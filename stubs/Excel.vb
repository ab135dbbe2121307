' Stand-in for Excel's object model (Microsoft.Office.Interop.Excel), which cannot be had on this
' machine. It is plain: it keeps what the add-in writes (cell values and formats, notes, charts
' with their series and formatting) and gives it back, and does none of Excel's own work (no
' formulas, no drawing). Only the members the add-in calls are here, under Excel's names; enum
' values are Excel's.
Imports System.Globalization

Namespace Microsoft.Office.Interop.Excel

    Public Enum Constants
        xlCenter = -4108
        xlLeft = -4131
        xlNone = -4142
    End Enum

    Public Enum XlChartType
        xlXYScatterLinesNoMarkers = 75
    End Enum

    Public Enum XlAxisType
        xlCategory = 1
        xlValue = 2
    End Enum

    Public Enum XlAxisGroup
        xlPrimary = 1
    End Enum

    Public Enum XlTickMark
        xlTickMarkNone = -4142
        xlTickMarkInside = 2
        xlTickMarkOutside = 3
        xlTickMarkCross = 4
    End Enum

    Public Enum XlMarkerStyle
        xlMarkerStyleSquare = 1
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

    Public Enum XlDataLabelPosition
        xlLabelPositionCenter = -4108
    End Enum

    Public Class _Application
        Private ReadOnly _sheet As Worksheet
        Private _goneTo As Object

        Public Sub New()
            ' The stub has one fixed worksheet that is always the active sheet; Excel keeps
            ' workbooks of sheets and the active one can change.
            _sheet = New Worksheet(Me, "Sheet1")
        End Sub

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return _sheet
            End Get
        End Property

        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Return _sheet.Range(Cell1, Cell2)
            End Get
        End Property

        ''' <summary>
        ''' Plain stored flags here that change nothing, unlike Excel, where they stop redrawing and
        ''' event handlers.
        ''' </summary>
        Public Property ScreenUpdating As Boolean = True
        Public Property EnableEvents As Boolean = True

        Public Sub [Goto](Optional Reference As Object = Nothing, Optional Scroll As Object = Nothing)
            ' Only records the reference; Excel selects it and scrolls to it.
            _goneTo = Reference
        End Sub
    End Class

    ''' <summary>The application the host program makes: one worksheet, which is the active sheet.</summary>
    Public Class Application
        Inherits _Application
    End Class

    Public Class _Worksheet
        Private ReadOnly _app As _Application
        Friend ReadOnly Store As New Dictionary(Of Long, Cell)
        Private ReadOnly _charts As ChartObjects

        Friend Sub New(app As _Application, sheetName As String)
            _app = app
            Name = sheetName
            _charts = New ChartObjects(Me)
        End Sub

        Public Property Name As String

        Public ReadOnly Property Application As Application
            Get
                Return CType(_app, Application)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, 1048576, 16384)
            End Get
        End Property

        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim first As Range = ToRange(Cell1)
                If Cell2 Is Nothing OrElse TypeOf Cell2 Is System.Reflection.Missing Then Return first
                Dim last As Range = ToRange(Cell2)
                Return New Range(Me, Math.Min(first.Row1, last.Row1), Math.Min(first.Col1, last.Col1),
                                 Math.Max(first.Row2, last.Row2), Math.Max(first.Col2, last.Col2))
            End Get
        End Property

        ''' <summary>With no index, the sheet's charts; with a name or a 1-based number, that chart.</summary>
        Public Function ChartObjects(Optional Index As Object = Nothing) As Object
            If Index Is Nothing Then Return _charts
            Return _charts.Item(Index)
        End Function

        Private Function ToRange(cell As Object) As Range
            If TypeOf cell Is Range Then Return CType(cell, Range)
            Dim parts() As String = CStr(cell).Replace("$", "").ToUpperInvariant().Split(":"c)
            ' Only A1-style addresses are understood; a defined name or other text throws
            ' ArgumentException here, where Excel resolves names.
            Dim a = ParseCell(parts(0)), b = ParseCell(parts(parts.Length - 1))
            Return New Range(Me, a.Item1, a.Item2, b.Item1, b.Item2)
        End Function

        Private Shared Function ParseCell(address As String) As Tuple(Of Integer, Integer)
            Dim col As Integer = 0, i As Integer = 0
            While i < address.Length AndAlso Char.IsLetter(address(i))
                col = col * 26 + (AscW(address(i)) - AscW("A"c) + 1)
                i += 1
            End While
            If i = 0 OrElse i = address.Length Then Throw New ArgumentException("Bad cell address: " & address)
            Return Tuple.Create(Integer.Parse(address.Substring(i), CultureInfo.InvariantCulture), col)
        End Function
    End Class

    Public Class Worksheet
        Inherits _Worksheet
        Friend Sub New(app As _Application, sheetName As String)
            MyBase.New(app, sheetName)
        End Sub
    End Class

    ''' <summary>What one cell holds: its value and the formats and note written to it.</summary>
    Friend Class Cell
        Public Value As Object
        Public ReadOnly Font As New Font
        Public ReadOnly Interior As New Interior
        Public HorizontalAlignment As Object
        Public ShrinkToFit As Object
        Public Comment As Comment
        Public ReadOnly CharacterFonts As New Dictionary(Of String, Font)
    End Class

    Public Class Range
        Private ReadOnly _sheet As _Worksheet
        Friend ReadOnly Row1, Col1, Row2, Col2 As Integer
        ''' <summary>Every column is this wide, in points.</summary>
        Private Const ColumnWidth As Double = 48

        Friend Sub New(sheet As _Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            _sheet = sheet : Row1 = r1 : Col1 = c1 : Row2 = r2 : Col2 = c2
        End Sub

        ''' <summary>Cells(row, column) counted from this range's top-left cell; Cells(n) the n-th cell, row by row.</summary>
        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                Dim r As Integer, c As Integer
                If ColumnIndex Is Nothing Then
                    Dim n As Integer = CInt(RowIndex) - 1, width As Integer = Col2 - Col1 + 1
                    r = Row1 + n \ width : c = Col1 + n Mod width
                Else
                    r = Row1 + CInt(RowIndex) - 1 : c = Col1 + CInt(ColumnIndex) - 1
                End If
                Return New Range(_sheet, r, c, r, c)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        Private Function TopLeft(Optional create As Boolean = True) As Cell
            Return CellAt(Row1, Col1, create)
        End Function

        Private Function CellAt(r As Integer, c As Integer, create As Boolean) As Cell
            Dim key As Long = CLng(r) * 100000L + c
            Dim found As Cell = Nothing
            If Not _sheet.Store.TryGetValue(key, found) AndAlso create Then
                found = New Cell
                _sheet.Store(key) = found
            End If
            Return found
        End Function

        Private Iterator Function StoredCells() As IEnumerable(Of Long)
            For Each key In _sheet.Store.Keys.ToList()
                Dim r As Long = key \ 100000L, c As Long = key Mod 100000L
                If r >= Row1 AndAlso r <= Row2 AndAlso c >= Col1 AndAlso c <= Col2 Then Yield key
            Next
        End Function

        ''' <summary>Nothing for an empty cell; numbers come back as Double, as Excel keeps them. A range of
        ''' several cells reads as a 1-based two-dimensional array and takes a single value into every cell.</summary>
        Public Property Value(Optional RangeValueDataType As Object = Nothing) As Object
            Get
                If Row1 = Row2 AndAlso Col1 = Col2 Then
                    Dim found As Cell = TopLeft(False)
                    Return If(found Is Nothing, Nothing, found.Value)
                End If
                Dim values(,) As Object = CType(Array.CreateInstance(GetType(Object), New Integer() {Row2 - Row1 + 1, Col2 - Col1 + 1}, New Integer() {1, 1}), Object(,))
                For r As Integer = Row1 To Row2
                    For c As Integer = Col1 To Col2
                        Dim found As Cell = CellAt(r, c, False)
                        If found IsNot Nothing Then values(r - Row1 + 1, c - Col1 + 1) = found.Value
                    Next
                Next
                Return values
            End Get
            Set(value As Object)
                If TypeOf value Is Array AndAlso CType(value, Array).Rank = 2 Then
                    Dim values As Array = CType(value, Array)
                    For r As Integer = 0 To values.GetLength(0) - 1
                        For c As Integer = 0 To values.GetLength(1) - 1
                            CellAt(Row1 + r, Col1 + c, True).Value = Stored(values.GetValue(r + values.GetLowerBound(0), c + values.GetLowerBound(1)))
                        Next
                    Next
                    Return
                End If
                For r As Integer = Row1 To Row2
                    For c As Integer = Col1 To Col2
                        CellAt(r, c, True).Value = Stored(value)
                    Next
                Next
            End Set
        End Property

        Private Shared Function Stored(value As Object) As Object
            If value Is Nothing OrElse TypeOf value Is String AndAlso CStr(value) = "" Then Return Nothing
            If TypeOf value Is String OrElse TypeOf value Is Boolean OrElse TypeOf value Is Date Then Return value
            If TypeOf value Is IConvertible Then Return Convert.ToDouble(value, CultureInfo.InvariantCulture)
            Return value
        End Function

        ''' <summary>The value as the cell shows it.</summary>
        Public ReadOnly Property Text As Object
            Get
                Dim v As Object = Value
                If v Is Nothing Then Return ""
                ' Converts the stored value with the current culture and ignores number formats
                ' and column width, whereas Excel shows the formatted text.
                Return Convert.ToString(v, CultureInfo.CurrentCulture)
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                ' Reads and writes only the top-left cell of the range, as do Interior,
                ' HorizontalAlignment and ShrinkToFit; Excel applies such settings to every cell
                ' of the range.
                Return TopLeft().Font
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return TopLeft().Interior
            End Get
        End Property

        Public Property HorizontalAlignment As Object
            Get
                Return TopLeft().HorizontalAlignment
            End Get
            Set(value As Object)
                TopLeft().HorizontalAlignment = value
            End Set
        End Property

        Public Property ShrinkToFit As Object
            Get
                Return TopLeft().ShrinkToFit
            End Get
            Set(value As Object)
                TopLeft().ShrinkToFit = value
            End Set
        End Property

        Public Function Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
            ' Each Start/Length pair gets its own Font kept under that pair, so overlapping spans
            ' don't share formatting; in Excel the formatting lands on the characters themselves.
            Dim key As String = CStr(Start) & "," & CStr(Length)
            Dim font As Font = Nothing
            If Not TopLeft().CharacterFonts.TryGetValue(key, font) Then
                font = New Font
                TopLeft().CharacterFonts(key) = font
            End If
            Return New Characters(font)
        End Function

        ''' <summary>Like Excel, a cell takes one note: adding a second one fails.</summary>
        Public Function AddComment(Optional Text As Object = Nothing) As Comment
            If TopLeft().Comment IsNot Nothing Then Throw New InvalidOperationException("The cell already has a comment.")
            TopLeft().Comment = New Comment
            If Text IsNot Nothing Then TopLeft().Comment.Text(Text)
            Return TopLeft().Comment
        End Function

        Public ReadOnly Property Comment As Comment
            Get
                Dim found As Cell = TopLeft(False)
                Return If(found Is Nothing, Nothing, found.Comment)
            End Get
        End Property

        Public ReadOnly Property Hyperlinks As Hyperlinks
            Get
                Return New Hyperlinks(Me)
            End Get
        End Property

        ''' <summary>Values, formats and notes.</summary>
        Public Function Clear() As Object
            For Each key In StoredCells()
                _sheet.Store.Remove(key)
            Next
            Return True
        End Function

        Public Function ClearContents() As Object
            For Each key In StoredCells()
                _sheet.Store(key).Value = Nothing
            Next
            Return True
        End Function

        Public ReadOnly Property Width As Object
            Get
                ' Excel sums the columns' real widths instead.
                Return ColumnWidth * (Col2 - Col1 + 1)
            End Get
        End Property
    End Class

    Public Class Font
        Public Property Bold As Object
        Public Property Size As Object
        Public Property Subscript As Object
    End Class

    Public Class Interior
        Public Property ColorIndex As Object
    End Class

    Public Class Characters
        Private ReadOnly _font As Font

        Friend Sub New(font As Font)
            _font = font
        End Sub

        Public ReadOnly Property Font As Font
            Get
                Return _font
            End Get
        End Property

        Public Property Text As String
    End Class

    Public Class Comment
        Public Property Visible As Boolean = True
        Public ReadOnly Property Shape As New Shape

        ''' <summary>Sets the note's text; it reads back through Shape.TextFrame.Characters.Text.</summary>
        Public Sub Text(Optional Text As Object = Nothing, Optional Start As Object = Nothing, Optional Overwrite As Object = Nothing)
            ' Start and Overwrite are ignored and the whole note text is replaced; Excel can
            ' insert at Start.
            If Text IsNot Nothing Then Shape.TextFrame.Characters().Text = CStr(Text)
        End Sub
    End Class

    Public Class Shape
        Public ReadOnly Property TextFrame As New TextFrame
        Public Property Height As Single
        Public Property Width As Single
    End Class

    Public Class TextFrame
        Private ReadOnly _characters As New Characters(New Font)

        Public Function Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As Characters
            ' Start and Length are ignored: one object stands for the whole text, where Excel
            ' returns the given span.
            Return _characters
        End Function
    End Class

    Public Class Hyperlinks
        Private ReadOnly _range As Range

        Friend Sub New(range As Range)
            _range = range
        End Sub

        ''' <summary>The anchor cell shows the link's text.</summary>
        Public Function Add(Anchor As Object, Address As String, Optional SubAddress As Object = Nothing, Optional ScreenTip As Object = Nothing, Optional TextToDisplay As Object = Nothing) As Object
            ' Only writes the display text into the anchor's value and returns the address string;
            ' Excel keeps a real link and returns a Hyperlink object.
            CType(Anchor, Range).Value = If(TextToDisplay, Address)
            Return Address
        End Function
    End Class

    Public Class ChartObjects
        Private ReadOnly _sheet As _Worksheet
        Private ReadOnly _items As New List(Of ChartObject)

        Friend Sub New(sheet As _Worksheet)
            _sheet = sheet
        End Sub

        Public Function Add(Left As Double, Top As Double, Width As Double, Height As Double) As ChartObject
            Dim made As New ChartObject(Me) With {.Left = Left, .Top = Top, .Width = Width, .Height = Height}
            ' Named from the current count, so after a delete a new chart can take a name another
            ' chart still has (add two, delete the first, add: two charts named Chart 2), and
            ' lookup by name returns the first; Excel does not reuse names this way.
            made.Name = "Chart " & (_items.Count + 1)
            _items.Add(made)
            Return made
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>By name or 1-based number; a chart that isn't there is an error, as in Excel.</summary>
        Default Public ReadOnly Property Item(Index As Object) As ChartObject
            Get
                If TypeOf Index Is String Then
                    Dim named As ChartObject = _items.Find(Function(c) c.Name = CStr(Index))
                    If named Is Nothing Then Throw New ArgumentException("No chart named " & CStr(Index))
                    Return named
                End If
                Return _items(CInt(Index) - 1)
            End Get
        End Property

        Friend Sub Remove(chart As ChartObject)
            _items.Remove(chart)
        End Sub
    End Class

    Public Class ChartObject
        Private ReadOnly _owner As ChartObjects

        Friend Sub New(owner As ChartObjects)
            _owner = owner
            Chart = New Chart(Me)
        End Sub

        Public Property Name As String
        Public ReadOnly Property Chart As Chart
        Public Property Left As Double
        Public Property Top As Double
        Public Property Width As Double
        Public Property Height As Double

        Public Function Delete() As Object
            _owner.Remove(Me)
            Return True
        End Function
    End Class

    Public Class Chart
        Private ReadOnly _parent As ChartObject
        Private ReadOnly _series As New SeriesCollection
        Private ReadOnly _axes As New Dictionary(Of Integer, Axis)

        Friend Sub New(parent As ChartObject)
            _parent = parent
        End Sub

        Public ReadOnly Property Parent As Object
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>With no index, the collection; with a 1-based number, that series.</summary>
        Public Function SeriesCollection(Optional Index As Object = Nothing) As Object
            If Index Is Nothing Then Return _series
            Return _series.Item(Index)
        End Function

        Public Property ChartType As XlChartType
        Public Property HasLegend As Boolean = True
        Public ReadOnly Property PlotArea As New PlotArea
        Public ReadOnly Property Shapes As New Shapes

        Public Function Axes(Optional Type As Object = Nothing, Optional AxisGroup As Object = XlAxisGroup.xlPrimary) As Object
            ' With no Type, CInt(Nothing) is 0 and a lone Axis is returned, where Excel returns
            ' the Axes collection.
            Dim key As Integer = CInt(Type) * 10 + CInt(AxisGroup)
            If Not _axes.ContainsKey(key) Then _axes(key) = New Axis
            Return _axes(key)
        End Function
    End Class

    Public Class SeriesCollection
        Private ReadOnly _items As New List(Of Series)

        Public Function NewSeries() As Series
            Dim made As New Series
            _items.Add(made)
            Return made
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Series
            Get
                Return _items(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Public Class Series
        Private ReadOnly _points As New Dictionary(Of Integer, Point)
        Private ReadOnly _labels As New DataLabels
        Private _xValues, _values As Object

        ''' <summary>Like Excel, a series keeps a copy of the values it is given.</summary>
        Public Property XValues As Object
            Get
                Return _xValues
            End Get
            Set(value As Object)
                _xValues = Copied(value)
            End Set
        End Property

        Public Property Values As Object
            Get
                Return _values
            End Get
            Set(value As Object)
                _values = Copied(value)
            End Set
        End Property

        Private Shared Function Copied(value As Object) As Object
            Return If(TypeOf value Is Array, CType(value, Array).Clone(), value)
        End Function

        Public ReadOnly Property Format As New ChartFormat
        Public ReadOnly Property Border As New Border
        Public Property MarkerStyle As Object
        Public Property MarkerSize As Object
        Public Property MarkerForegroundColor As Object
        Public Property MarkerBackgroundColor As Object

        Public Function Points(Optional Index As Object = Nothing) As Object
            Dim key As Integer = CInt(Index)
            ' With no Index the key is 0 and a single Point comes back, and any number is
            ' accepted; Excel returns the Points collection and fails for a point the series
            ' lacks.
            If Not _points.ContainsKey(key) Then _points(key) = New Point
            Return _points(key)
        End Function

        ''' <summary>With no index, all labels of the series; with a 1-based number, that point's label.</summary>
        Public Function DataLabels(Optional Index As Object = Nothing) As Object
            If Index Is Nothing Then Return _labels
            Return CType(Points(Index), Point).DataLabel
        End Function

        Public Function ApplyDataLabels(Optional Type As Object = Nothing, Optional LegendKey As Object = Nothing, Optional AutoText As Object = Nothing,
                                        Optional HasLeaderLines As Object = Nothing, Optional ShowSeriesName As Object = Nothing,
                                        Optional ShowCategoryName As Object = Nothing, Optional ShowValue As Object = Nothing,
                                        Optional ShowPercentage As Object = Nothing, Optional ShowBubbleSize As Object = Nothing,
                                        Optional Separator As Object = Nothing) As Object
            ' Ignores every argument and changes nothing, whereas Excel shows the labels.
            Return True
        End Function
    End Class

    Public Class Point
        Public ReadOnly Property DataLabel As New DataLabel
    End Class

    Public Class DataLabel
        Public Property Text As String
        Public ReadOnly Property Format As New ChartFormat
    End Class

    Public Class DataLabels
        Public Property Position As Object
        Public ReadOnly Property Format As New ChartFormat
    End Class

    Public Class ChartFormat
        Public ReadOnly Property Line As New LineFormat
        Public ReadOnly Property Fill As New FillFormat
    End Class

    Public Class LineFormat
        Public Property Weight As Single
    End Class

    Public Class FillFormat
        Public Property Visible As Object
        Public ReadOnly Property ForeColor As New ColorFormat
        Public Property Transparency As Single

        Public Sub Solid()
            Visible = True
        End Sub
    End Class

    Public Class ColorFormat
        Public Property RGB As Integer
    End Class

    Public Class Border
        Public Property Color As Object
        Public Property LineStyle As Object
    End Class

    Public Class Axis
        Public Property HasMajorGridlines As Boolean
        Public Property HasMinorGridlines As Boolean
        Public Property MajorTickMark As XlTickMark
        Public Property MinorTickMark As XlTickMark
        Public ReadOnly Property Border As New Border
        Public Property MaximumScale As Double
        Public Property MinimumScale As Double
    End Class

    Public Class PlotArea
        Public Property Top As Double
    End Class

    Public Class Shapes
        Private ReadOnly _items As New List(Of Shape)

        Public Function AddTextbox(Orientation As Microsoft.Office.Core.MsoTextOrientation, Left As Single, Top As Single, Width As Single, Height As Single) As Shape
            ' Orientation, Left and Top are ignored and only the size is kept; Excel places the
            ' text box at the given position.
            Dim made As New Shape With {.Width = Width, .Height = Height}
            _items.Add(made)
            Return made
        End Function
    End Class

End Namespace

Namespace Microsoft.Office.Core

    Public Enum MsoTextOrientation
        msoTextOrientationHorizontal = 1
    End Enum

End Namespace
