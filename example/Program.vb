Imports System.Globalization
Imports System.IO
Imports AddinExpress.MSO

''' <summary>
''' Plays Excel for the add-in: one worksheet, filled from a CSV file when one is named; the add-in
''' made through its ProgId and connected; the ribbon buttons whose captions follow pressed in order.
''' Then the sheet's values go back to the CSV file and the charts are listed. Message boxes and
''' dialogs show on the display for the user to answer.
''' Usage: Example.exe [sheet.csv] "Button caption" ...
''' </summary>
Module Program
    Private Const Area As String = "A1:AZ65536"

    <STAThread>
    Function Main(args As String()) As Integer
        Dim csv As String = If(args.Length > 0 AndAlso args(0).EndsWith(".csv", StringComparison.OrdinalIgnoreCase), args(0), Nothing)
        Dim app As New Excel.Application
        Dim sheet = CType(app.ActiveSheet, Excel.Worksheet)
        If csv IsNot Nothing AndAlso File.Exists(csv) Then Load(sheet, csv)

        Dim addin = CType(CreateObject("MiroZo.AddinModule"), ADXAddinModule)
        addin.OnConnection(app)
        For Each caption In args.Skip(If(csv Is Nothing, 0, 1))
            Dim button = addin.GetContainer().Components.OfType(Of ADXRibbonButton)().FirstOrDefault(Function(b) b.Caption = caption)
            If button Is Nothing Then
                Console.Error.WriteLine("No button reads """ & caption & """.")
                Return 1
            End If
            Console.WriteLine("Pressing " & caption)
            button.PerformClick()
        Next

        If csv IsNot Nothing Then Save(sheet, csv)
        Dim charts = CType(sheet.ChartObjects(), Excel.ChartObjects)
        For i = 1 To charts.Count
            Console.WriteLine("Chart """ & charts(i).Name & """: " & CType(charts(i).Chart.SeriesCollection(), Excel.SeriesCollection).Count & " series")
        Next
        Return 0
    End Function

    Private Sub Load(sheet As Excel.Worksheet, path As String)
        Dim lines = File.ReadAllLines(path)
        For r = 0 To lines.Length - 1
            Dim fields = lines(r).Split(","c)
            For c = 0 To fields.Length - 1
                Dim text = fields(c).Trim().Trim(""""c)
                If text = "" Then Continue For
                Dim number As Double
                sheet.Cells(r + 1, c + 1).Value = If(Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number), CObj(number), text)
            Next
        Next
    End Sub

    Private Sub Save(sheet As Excel.Worksheet, path As String)
        Dim values = CType(sheet.Range(Area).Value, Object(,))
        Dim lastRow = 0, lastCol = 0
        For r = 1 To values.GetUpperBound(0)
            For c = 1 To values.GetUpperBound(1)
                If values(r, c) IsNot Nothing Then lastRow = Math.Max(lastRow, r) : lastCol = Math.Max(lastCol, c)
            Next
        Next
        Using writer As New StreamWriter(path)
            For r = 1 To lastRow
                Dim row = r
                writer.WriteLine(String.Join(",", Enumerable.Range(1, lastCol).Select(Function(c) Field(values(row, c)))))
            Next
        End Using
    End Sub

    Private Function Field(value As Object) As String
        If value Is Nothing Then Return ""
        Dim text = Convert.ToString(value, CultureInfo.InvariantCulture)
        Return If(text.Contains(",") OrElse text.Contains(""""), """" & text.Replace("""", """""") & """", text)
    End Function
End Module
