''' <summary>
''' Dialog of Chart Result vs Position. The command fills ComboBox1 with the output times;
''' CheckBox1-8 choose the charts; OK ticks CheckBox9, the go-ahead, and closes the form.
''' </summary>
Public Class FrameCharts
    Inherits System.Windows.Forms.Form

    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents CheckBox3 As CheckBox
    Friend WithEvents CheckBox4 As CheckBox
    Friend WithEvents CheckBox5 As CheckBox
    Friend WithEvents CheckBox6 As CheckBox
    Friend WithEvents CheckBox7 As CheckBox
    Friend WithEvents CheckBox8 As CheckBox
    Friend WithEvents CheckBox9 As CheckBox
    ''' <summary>
    ''' Set to DropDownList below, so the user can only pick one of the times the command put in; if
    ''' nothing is picked, SelectedIndex stays -1.
    ''' </summary>
    Friend WithEvents Button1 As Button

    Public Sub New()
        Dim Label1 As New Label With {.Text = "Time:", .Location = New Point(12, 15), .AutoSize = True}
        ComboBox1 = New ComboBox With {.Name = "ComboBox1", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(80, 12), .Width = 120}
        ' The eight chart boxes start unticked, so the command sees only those the user ticks.
        CheckBox1 = New CheckBox With {.Name = "CheckBox1", .Text = "X-Deflection", .Location = New Point(12, 48), .AutoSize = True}
        CheckBox2 = New CheckBox With {.Name = "CheckBox2", .Text = "Y-Deflection", .Location = New Point(12, 72), .AutoSize = True}
        CheckBox3 = New CheckBox With {.Name = "CheckBox3", .Text = "Total Deflection", .Location = New Point(12, 96), .AutoSize = True}
        CheckBox4 = New CheckBox With {.Name = "CheckBox4", .Text = "Moment", .Location = New Point(12, 120), .AutoSize = True}
        CheckBox5 = New CheckBox With {.Name = "CheckBox5", .Text = "Shear", .Location = New Point(150, 48), .AutoSize = True}
        CheckBox6 = New CheckBox With {.Name = "CheckBox6", .Text = "Axial Force", .Location = New Point(150, 72), .AutoSize = True}
        CheckBox7 = New CheckBox With {.Name = "CheckBox7", .Text = "Top Stress (+)", .Location = New Point(150, 96), .AutoSize = True}
        CheckBox8 = New CheckBox With {.Name = "CheckBox8", .Text = "Bottom Stress (-)", .Location = New Point(150, 120), .AutoSize = True}
        ' Hidden, so the user can't tick it and only Button1_Click does; closing the window any
        ' other way leaves it clear.
        CheckBox9 = New CheckBox With {.Name = "CheckBox9", .Visible = False}
        Button1 = New Button With {.Name = "Button1", .Text = "OK", .Location = New Point(12, 154)}
        Controls.AddRange(New Control() {Label1, ComboBox1, CheckBox1, CheckBox2, CheckBox3, CheckBox4, CheckBox5, CheckBox6, CheckBox7, CheckBox8, CheckBox9, Button1})
        Text = "Chart Result vs Position"
        ClientSize = New Size(290, 190)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ' Pressing Enter runs Button1's Click too, so it also ticks CheckBox9 and closes the form.
        AcceptButton = Button1
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The flag is set before Close, so it is already ticked when ShowDialog returns; a form
        ' shown with ShowDialog is hidden, not disposed, on Close, so the command can still read
        ' it.
        CheckBox9.Checked = True
        Close()
    End Sub
End Class
