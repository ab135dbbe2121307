''' <summary>
''' Dialog of ShowFrameCharts22DialogBox: the same controls and behaviour as FrameCharts2.
''' </summary>
Public Class FrameCharts22
    Inherits FrameCharts2
End Class
