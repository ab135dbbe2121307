''' <summary>
''' Dialog of Chart Result vs Time. The command fills ComboBox1 with the segment numbers and
''' ListBox1/ListBox2 with the x and y of every output point, 11 per segment in order. Picking a
''' segment fills ComboBox2/ComboBox3 with its points' x and y; picking a point in one selects the
''' same point in the other. CheckBox1-8 choose the charts; OK ticks CheckBox9, the go-ahead.
''' </summary>
Public Class FrameCharts2
    Inherits System.Windows.Forms.Form

    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents ComboBox2 As ComboBox
    Friend WithEvents ComboBox3 As ComboBox
    ''' <summary>
    ''' Hidden stores of every point's x (ListBox1) and y (ListBox2), read by index in
    ''' ComboBox1_SelectedIndexChanged, so each needs 11 items for every ComboBox1 entry or
    ''' Items(kk) throws.
    ''' </summary>
    Friend WithEvents ListBox1 As ListBox
    Friend WithEvents ListBox2 As ListBox
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents CheckBox3 As CheckBox
    Friend WithEvents CheckBox4 As CheckBox
    Friend WithEvents CheckBox5 As CheckBox
    Friend WithEvents CheckBox6 As CheckBox
    Friend WithEvents CheckBox7 As CheckBox
    Friend WithEvents CheckBox8 As CheckBox
    Friend WithEvents CheckBox9 As CheckBox
    Friend WithEvents Button1 As Button

    Public Sub New()
        Dim Label1 As New Label With {.Text = "Segment:", .Location = New Point(12, 15), .AutoSize = True}
        Dim Label2 As New Label With {.Text = "Point x:", .Location = New Point(12, 45), .AutoSize = True}
        Dim Label3 As New Label With {.Text = "Point y:", .Location = New Point(12, 75), .AutoSize = True}
        ComboBox1 = New ComboBox With {.Name = "ComboBox1", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(80, 12), .Width = 120}
        ComboBox2 = New ComboBox With {.Name = "ComboBox2", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(80, 42), .Width = 120}
        ComboBox3 = New ComboBox With {.Name = "ComboBox3", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(80, 72), .Width = 120}
        ' Kept hidden so the full point lists never show; the user sees only one segment's points
        ' through ComboBox2 and ComboBox3.
        ListBox1 = New ListBox With {.Name = "ListBox1", .Visible = False}
        ListBox2 = New ListBox With {.Name = "ListBox2", .Visible = False}
        CheckBox1 = New CheckBox With {.Name = "CheckBox1", .Text = "X-Deflection", .Location = New Point(12, 108), .AutoSize = True}
        CheckBox2 = New CheckBox With {.Name = "CheckBox2", .Text = "Y-Deflection", .Location = New Point(12, 132), .AutoSize = True}
        CheckBox3 = New CheckBox With {.Name = "CheckBox3", .Text = "Total Deflection", .Location = New Point(12, 156), .AutoSize = True}
        CheckBox4 = New CheckBox With {.Name = "CheckBox4", .Text = "Moment", .Location = New Point(12, 180), .AutoSize = True}
        CheckBox5 = New CheckBox With {.Name = "CheckBox5", .Text = "Shear", .Location = New Point(150, 108), .AutoSize = True}
        CheckBox6 = New CheckBox With {.Name = "CheckBox6", .Text = "Axial Force", .Location = New Point(150, 132), .AutoSize = True}
        CheckBox7 = New CheckBox With {.Name = "CheckBox7", .Text = "(+) Side Stress", .Location = New Point(150, 156), .AutoSize = True}
        CheckBox8 = New CheckBox With {.Name = "CheckBox8", .Text = "(-) Side Stress", .Location = New Point(150, 180), .AutoSize = True}
        CheckBox9 = New CheckBox With {.Name = "CheckBox9", .Visible = False}
        Button1 = New Button With {.Name = "Button1", .Text = "OK", .Location = New Point(12, 214)}
        Controls.AddRange(New Control() {Label1, Label2, Label3, ComboBox1, ComboBox2, ComboBox3, ListBox1, ListBox2,
            CheckBox1, CheckBox2, CheckBox3, CheckBox4, CheckBox5, CheckBox6, CheckBox7, CheckBox8, CheckBox9, Button1})
        Text = "Chart Result vs Time"
        ClientSize = New Size(290, 250)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ' Pressing Enter runs Button1's Click too, so it also ticks CheckBox9 and closes the form.
        AcceptButton = Button1
    End Sub

    ' Segment k owns list items 11(k-1) .. 11k-1 (counted from 0).
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        Dim kk As Integer
        ' Both boxes are emptied first so they hold only the chosen segment's points, and so the
        ' same index in each names the same point.
        ComboBox2.Items.Clear()
        ComboBox3.Items.Clear()
        ' For example, picking the third segment (SelectedIndex 2) runs kk from 22 to 32 and
        ' copies those 11 x and y values.
        For kk = 11 * ComboBox1.SelectedIndex To 11 * ComboBox1.SelectedIndex + 10
            ComboBox2.Items.Add(ListBox1.Items(kk))
            ComboBox3.Items.Add(ListBox2.Items(kk))
        Next
    End Sub

    Private Sub ComboBox2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox2.SelectedIndexChanged
        ' ComboBox2 and ComboBox3 are filled together with 11 items each, so this index is valid
        ' in ComboBox3; setting the index a box already has raises no new SelectedIndexChanged, so
        ' the two handlers stop after one round instead of calling each other without end.
        ComboBox3.SelectedIndex = ComboBox2.SelectedIndex
    End Sub

    Private Sub ComboBox3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox3.SelectedIndexChanged
        ' Mirror of ComboBox2_SelectedIndexChanged: whichever box the user changes, the other
        ' follows to the same point.
        ComboBox2.SelectedIndex = ComboBox3.SelectedIndex
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Ticked before Close so the go-ahead is set when ShowDialog returns; closing the window
        ' any other way leaves CheckBox9 clear.
        CheckBox9.Checked = True
        Close()
    End Sub
End Class
