''' <summary>
''' Mode dialog of the Animate command on a modal sheet: CheckBox1-5 choose mode 1-5 (the highest
''' ticked wins). OK ticks CheckBox6, the go-ahead read after ShowDialog, and closes the form.
''' </summary>
Public Class FrameCharts3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Check boxes, not radio buttons: the form lets any number of modes be ticked, none included,
    ''' and all start clear.
    ''' </summary>
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents CheckBox3 As CheckBox
    Friend WithEvents CheckBox4 As CheckBox
    Friend WithEvents CheckBox5 As CheckBox
    Friend WithEvents CheckBox6 As CheckBox
    Friend WithEvents Button1 As Button

    Public Sub New()
        Dim Label1 As New Label With {.Text = "Mode to animate:", .Location = New Point(12, 12), .AutoSize = True}
        CheckBox1 = New CheckBox With {.Name = "CheckBox1", .Text = "Mode 1", .Location = New Point(24, 36), .AutoSize = True}
        CheckBox2 = New CheckBox With {.Name = "CheckBox2", .Text = "Mode 2", .Location = New Point(24, 60), .AutoSize = True}
        CheckBox3 = New CheckBox With {.Name = "CheckBox3", .Text = "Mode 3", .Location = New Point(24, 84), .AutoSize = True}
        CheckBox4 = New CheckBox With {.Name = "CheckBox4", .Text = "Mode 4", .Location = New Point(24, 108), .AutoSize = True}
        CheckBox5 = New CheckBox With {.Name = "CheckBox5", .Text = "Mode 5", .Location = New Point(24, 132), .AutoSize = True}
        ' Hidden, so only Button1_Click ticks it; closing the window any other way leaves it
        ' clear.
        CheckBox6 = New CheckBox With {.Name = "CheckBox6", .Visible = False}
        Button1 = New Button With {.Name = "Button1", .Text = "OK", .Location = New Point(24, 166)}
        Controls.AddRange(New Control() {Label1, CheckBox1, CheckBox2, CheckBox3, CheckBox4, CheckBox5, CheckBox6, Button1})
        Text = "Animate 2D Frame Mode"
        ClientSize = New Size(220, 204)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ' Pressing Enter runs Button1's Click, so it too ticks CheckBox6 and closes the form.
        AcceptButton = Button1
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Set before Close so the flag is already ticked when ShowDialog returns and the form can
        ' still be read.
        CheckBox6.Checked = True
        Close()
    End Sub
End Class
