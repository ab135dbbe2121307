''' <summary>
''' Dialog of the 2D Frame (Examples) command: RadioButton1-4 pick the static, modal, harmonic
''' excitation or time history example. OK ticks CheckBox1, the go-ahead the command reads after
''' ShowDialog, and closes the form; closing it otherwise leaves CheckBox1 clear.
''' </summary>
Public Class Examples
    Inherits System.Windows.Forms.Form

    Friend WithEvents RadioButton1 As RadioButton
    Friend WithEvents RadioButton2 As RadioButton
    Friend WithEvents RadioButton3 As RadioButton
    Friend WithEvents RadioButton4 As RadioButton
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents Button1 As Button

    Public Sub New()
        Dim Label1 As New Label With {.Text = "Example to lay out, show and solve:", .Location = New Point(12, 12), .AutoSize = True}
        RadioButton1 = New RadioButton With {.Name = "RadioButton1", .Text = "Static", .Location = New Point(24, 36), .AutoSize = True, .Checked = True}
        RadioButton2 = New RadioButton With {.Name = "RadioButton2", .Text = "Modal", .Location = New Point(24, 60), .AutoSize = True}
        RadioButton3 = New RadioButton With {.Name = "RadioButton3", .Text = "Harmonic Excitation", .Location = New Point(24, 84), .AutoSize = True}
        RadioButton4 = New RadioButton With {.Name = "RadioButton4", .Text = "Time History Excitation", .Location = New Point(24, 108), .AutoSize = True}
        CheckBox1 = New CheckBox With {.Name = "CheckBox1", .Visible = False}
        Button1 = New Button With {.Name = "Button1", .Text = "OK", .Location = New Point(24, 142)}
        Controls.AddRange(New Control() {Label1, RadioButton1, RadioButton2, RadioButton3, RadioButton4, CheckBox1, Button1})
        Text = "2D Frame Examples"
        ClientSize = New Size(250, 180)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        AcceptButton = Button1
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        CheckBox1.Checked = True
        Close()
    End Sub
End Class
