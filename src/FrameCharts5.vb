''' <summary>
''' Shown modeless during the time history solve: ProgressBar1 shows its progress, and CheckBox1
''' is the cancel flag the solve tests at each checkpoint, ticked by the user or by Cancel.
''' </summary>
Public Class FrameCharts5
    Inherits System.Windows.Forms.Form

    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents Button1 As Button

    Public Sub New()
        Dim Label1 As New Label With {.Text = "Solving:", .Location = New Point(12, 12), .AutoSize = True}
        ProgressBar1 = New ProgressBar With {.Name = "ProgressBar1", .Location = New Point(12, 32), .Size = New Size(260, 20)}
        CheckBox1 = New CheckBox With {.Name = "CheckBox1", .Text = "Cancel the solve", .Location = New Point(12, 62), .AutoSize = True}
        Button1 = New Button With {.Name = "Button1", .Text = "Cancel", .Location = New Point(12, 90)}
        Controls.AddRange(New Control() {Label1, ProgressBar1, CheckBox1, Button1})
        Text = "2D Frame Solve"
        ClientSize = New Size(284, 126)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        CheckBox1.Checked = True
        Close()
    End Sub
End Class
