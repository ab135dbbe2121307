''' <summary>
''' Mode dialog of the time history (and harmonic) solve: CheckBox3-7 choose modes 1-5 for the
''' response. OK ticks CheckBox1, the go-ahead read after ShowDialog, and closes the form.
''' </summary>
Public Class pModes
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' CheckBox1 is the hidden go-ahead and the mode boxes are CheckBox3 to CheckBox7, so mode n is
    ''' CheckBox(n+2): mode 4 is CheckBox6, and there is no CheckBox2.
    ''' </summary>
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents CheckBox3 As CheckBox
    Friend WithEvents CheckBox4 As CheckBox
    Friend WithEvents CheckBox5 As CheckBox
    Friend WithEvents CheckBox6 As CheckBox
    Friend WithEvents CheckBox7 As CheckBox
    Friend WithEvents Button1 As Button

    Public Sub New()
        ' The form only records the ticks as the user leaves them; it does not tick all five
        ' itself when none are chosen.
        Dim Label1 As New Label With {.Text = "Modes used in the response (none ticked: all five):", .Location = New Point(12, 12), .AutoSize = True}
        CheckBox3 = New CheckBox With {.Name = "CheckBox3", .Text = "Mode 1", .Location = New Point(24, 36), .AutoSize = True}
        CheckBox4 = New CheckBox With {.Name = "CheckBox4", .Text = "Mode 2", .Location = New Point(24, 60), .AutoSize = True}
        CheckBox5 = New CheckBox With {.Name = "CheckBox5", .Text = "Mode 3", .Location = New Point(24, 84), .AutoSize = True}
        CheckBox6 = New CheckBox With {.Name = "CheckBox6", .Text = "Mode 4", .Location = New Point(24, 108), .AutoSize = True}
        CheckBox7 = New CheckBox With {.Name = "CheckBox7", .Text = "Mode 5", .Location = New Point(24, 132), .AutoSize = True}
        ' Hidden, so only Button1_Click ticks it; closing the window any other way leaves it
        ' clear.
        CheckBox1 = New CheckBox With {.Name = "CheckBox1", .Visible = False}
        Button1 = New Button With {.Name = "Button1", .Text = "OK", .Location = New Point(24, 166)}
        Controls.AddRange(New Control() {Label1, CheckBox3, CheckBox4, CheckBox5, CheckBox6, CheckBox7, CheckBox1, Button1})
        Text = "2D Frame Modes"
        ClientSize = New Size(300, 204)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ' Pressing Enter runs Button1's Click, so it too ticks CheckBox1 and closes the form.
        AcceptButton = Button1
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Set before Close so the go-ahead is already ticked when ShowDialog returns.
        CheckBox1.Checked = True
        Close()
    End Sub
End Class
