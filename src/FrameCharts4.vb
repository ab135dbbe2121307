''' <summary>
''' Shown modeless by the Animate command while the animation runs. The command ticks CheckBox1
''' and stops at the next frame once it is clear; the user clears it by hand or with Stop.
''' </summary>
Public Class FrameCharts4
    Inherits System.Windows.Forms.Form

    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents Button1 As Button

    Public Sub New()
        CheckBox1 = New CheckBox With {.Name = "CheckBox1", .Text = "Animating (clear to stop)", .Location = New Point(12, 12), .AutoSize = True}
        Button1 = New Button With {.Name = "Button1", .Text = "Stop", .Location = New Point(12, 42)}
        Controls.AddRange(New Control() {CheckBox1, Button1})
        Text = "2D Frame Animation"
        ClientSize = New Size(220, 78)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        CheckBox1.Checked = False
        Close()
    End Sub
End Class
