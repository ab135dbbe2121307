' Builds an input template for a two-dimensional frame analysis on the active worksheet. After the
' user confirms, it clears B2:Q80 and writes three parts: a gray banner in rows 2-3 with labeled
' global solution inputs, a segment table headed at row 5 with 30 numbered rows, and a node table
' headed at row 36 with 30 numbered rows. Each heading cell gets a hidden cell comment explaining
' the expected input, which Excel shows when the pointer rests on the cell. The caller learns that
' the user declined only through ExitTrigger. Any runtime error after the prompt ends in a single
' generic message box.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO

Partial Public Class AddinModule
    Inherits ADXAddinModule

    ''' <summary>
    ''' ExitTrigger is set to 1 only when the user answers No. On Yes, or when an error is trapped,
    ''' it keeps the value the caller passed in, so a caller that tests it should set it before the
    ''' call.
    ''' </summary>
    Private Sub General2DFrameTemplate(ByRef ExitTrigger As Integer)
        Dim Response As MsgBoxResult
        Dim R1A1 As Excel.Range
        Dim R2A2 As Excel.Range
        Dim i1 As Integer
        Dim j1 As Integer
        Dim Prompt As String
        Dim Title As String
        Dim Comment As Excel.Comment
        Dim MBStyle As MsgBoxStyle

        Dim BeamSheet As Excel.Worksheet
        ' The sheet is whichever one is active at call time. R1A1 is anchored at A1, so
        ' R1A1.Cells(r, c) addresses absolute row r and column c; for example, Cells(5, 13) is M5
        ' and Cells(36, 2) is B36.
        BeamSheet = ExcelApp.ActiveSheet
        R1A1 = BeamSheet.Range("A1")
        Prompt = "Adding the 2D frame template will clear cells B2:Q80.  Do you want to continue?"
        MBStyle = vbYesNo
        Title = "2D Frame Template"
        ' The prompt appears before anything on the sheet is touched, so answering No leaves the
        ' worksheet exactly as it was.
        Response = MsgBox(Prompt, MBStyle, Title)
        If Response = vbYes Then
            Response = vbOK
        ElseIf Response = vbNo Then
            ExitTrigger = 1
            Exit Sub
        End If
        ' The error trap is installed only after the prompt. From here on, any failing Excel call
        ' jumps to PresentError. Cells already written before the failure stay on the sheet,
        ' because nothing is rolled back.
        On Error GoTo PresentError
        ' Application.Range resolves against the active sheet, which is BeamSheet because
        ' BeamSheet was taken from ActiveSheet above. Clear also removes existing cell comments in
        ' the block. That matters because AddComment raises an error on a cell that already has a
        ' comment, so without this step a second run of the template would fall into PresentError
        ' at the first note.
        R2A2 = BeamSheet.Application.Range("B2:Q80")
        R2A2.Cells.Clear()
        Dim Width As Integer
        Dim Height As Integer
        ' These are the default box size, in points, for the hidden notes. The two long
        ' fiber-distance notes for K5 and L5 use 200 instead.
        Width = 100
        Height = 100


        ' B2 holds a hyperlink whose displayed text is the same as its target.
        R1A1.Cells(2, 2).Hyperlinks.Add(R1A1.Cells(2, 2), Address:="http://www.frametools.example/frame", TextToDisplay:="http://www.frametools.example/frame")

        ' E3 and G3 get bold, left-aligned text. B3 gets the same formatting but no value.
        R1A1.Cells(3, 5).Value = "Version 1.0"
        R1A1.Cells(3, 5).HorizontalAlignment = Excel.Constants.xlLeft
        R1A1.Cells(3, 5).Font.Bold = True
        R1A1.Cells(3, 7).Value = "Copyright: TeldeTec"
        R1A1.Cells(3, 7).HorizontalAlignment = Excel.Constants.xlLeft
        R1A1.Cells(3, 7).Font.Bold = True
        R1A1.Cells(3, 2).HorizontalAlignment = Excel.Constants.xlLeft
        R1A1.Cells(3, 2).Font.Bold = True

        ' Rows 2-3 and columns 2 through 16 give the banner B2:P3, all shaded gray. The entry cell
        ' under each global label is reset to no fill further down, so only those cells stand out
        ' as places to type.
        For i1 = 0 To 1
            For j1 = 0 To 14
                R1A1.Cells(i1 + 2, j1 + 2).Interior.ColorIndex = 15
            Next
        Next

        ' I2 labels the gravity value that goes in I3. ShrinkToFit keeps the label inside the
        ' column width instead of spilling into the next cell.
        R1A1.Cells(2, 9).Value = "Gravity"
        R1A1.Cells(2, 9).Font.Bold = True
        R1A1.Cells(2, 9).HorizontalAlignment = Excel.Constants.xlCenter
        R1A1.Cells(2, 9).ShrinkToFit = True
        ' Every note below follows the same sequence: add the comment, hide it so it appears only
        ' on hover, set plain 8-point text and the box size, then set the text. The variable is
        ' cleared before the next AddComment reuses it.
        Comment = R1A1.Cells(3, 5).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Released 9/2013.")
        Comment = Nothing
        Comment = R1A1.Cells(2, 9).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Gravitational constant.  A value must be input for the modal, harmonic excitation and time history modules.  Common values are 32.2 ft/s^2, 386.4 in/s^2 and 980 mm/s^2.")
        Comment = Nothing
        ' I3 loses the gray fill from the banner loop, marking it as the gravity entry cell. K3,
        ' L3, M3 and O3 are handled the same way below, while J and N stay gray as spacers between
        ' the labeled inputs.
        R1A1.Cells(3, 9).Interior.ColorIndex = Excel.Constants.xlNone
        ' The global labels occupy I2, K2, L2, M2 and O2. Each is followed by its note and by
        ' clearing the fill of the cell beneath it in row 3.
        R1A1.Cells(2, 11).Value = "del T"
        R1A1.Cells(2, 11).Font.Bold = True
        R1A1.Cells(2, 11).HorizontalAlignment = Excel.Constants.xlCenter
        R1A1.Cells(2, 11).ShrinkToFit = True
        Comment = R1A1.Cells(2, 11).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Solution time increment.  If this is left blank then the program will determine a value.  To check for solution convergence a smaller value should be tried to see if the results change. Note: Every other time step is output.")
        Comment = Nothing
        R1A1.Cells(3, 11).Interior.ColorIndex = Excel.Constants.xlNone
        R1A1.Cells(2, 12).Value = "Total Time"
        R1A1.Cells(2, 12).Font.Bold = True
        R1A1.Cells(2, 12).HorizontalAlignment = Excel.Constants.xlCenter
        R1A1.Cells(2, 12).ShrinkToFit = True
        Comment = R1A1.Cells(2, 12).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Total solution time. If this is left blank then the program will determine a value.  It may have to be reduced if the output becomes too large for the worksheet.  The program will provide a warning.")
        Comment = Nothing
        R1A1.Cells(3, 12).Interior.ColorIndex = Excel.Constants.xlNone
        R1A1.Cells(2, 13).Value = "OutPut S"
        R1A1.Cells(2, 13).Font.Bold = True
        R1A1.Cells(2, 13).HorizontalAlignment = Excel.Constants.xlCenter
        R1A1.Cells(2, 13).ShrinkToFit = True
        Comment = R1A1.Cells(2, 13).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Output increment steps.  For example, if = 1 then every solution step is output.  If =3, then every 3rd solution step is output. This allows for reduced output when desired. The default is 1.")
        Comment = Nothing
        R1A1.Cells(3, 13).Interior.ColorIndex = Excel.Constants.xlNone
        R1A1.Cells(2, 15).Value = "Damping"
        R1A1.Cells(2, 15).Font.Bold = True
        R1A1.Cells(2, 15).HorizontalAlignment = Excel.Constants.xlCenter
        R1A1.Cells(2, 15).ShrinkToFit = True
        Comment = R1A1.Cells(2, 15).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Modal damping factor for each mode: viscous damping value/critical viscous damping where the critical damping value for each mode is 2 x modal mass x mode natural frequency.")
        Comment = Nothing
        R1A1.Cells(3, 15).Interior.ColorIndex = Excel.Constants.xlNone
        ' The segment table header runs across row 5 from B to P, 15 columns in all. That span
        ' matches the 0 To 14 formatting loop that follows.
        R1A1.Cells(5, 2).Value = "Segment #"
        R1A1.Cells(5, 3).Value = "node i"
        R1A1.Cells(5, 4).Value = "joint type"
        R1A1.Cells(5, 5).Value = "node j"
        R1A1.Cells(5, 6).Value = "joint type"
        R1A1.Cells(5, 7).Value = "E"
        R1A1.Cells(5, 8).Value = "I"
        R1A1.Cells(5, 9).Value = "A"
        R1A1.Cells(5, 10).Value = "Density"
        R1A1.Cells(5, 11).Value = "c(+)"
        R1A1.Cells(5, 12).Value = "c(-)"
        R1A1.Cells(5, 13).Value = "wsx"
        R1A1.Cells(5, 14).Value = "wex"
        R1A1.Cells(5, 15).Value = "wsy"
        R1A1.Cells(5, 16).Value = "wey"
        ' Characters uses 1-based positions, so Start 2 Length 2 subscripts the last two letters
        ' of each three-letter label. For example, "wsx" displays as w with subscript sx; the same
        ' applies to wex, wsy and wey.
        R1A1.Cells(5, 13).Characters(Start:=2, Length:=2).Font.Subscript = True
        R1A1.Cells(5, 14).Characters(Start:=2, Length:=2).Font.Subscript = True
        R1A1.Cells(5, 15).Characters(Start:=2, Length:=2).Font.Subscript = True
        R1A1.Cells(5, 16).Characters(Start:=2, Length:=2).Font.Subscript = True

        ' Segment rows 6 through 35 are numbered 1 through 30 in column B and shaded gray as fixed
        ' labels. This row span is what limits the table to the 30 segments stated in the B5 note.
        For i1 = 1 To 30
            R1A1.Cells(5 + i1, 2).Value = i1
            R1A1.Cells(5 + i1, 2).Interior.ColorIndex = 15
        Next

        'Output
        For i1 = 2 To 77

            ' Shades Q2:Q77 gray as a vertical band at the right edge of the cleared block. Rows
            ' 78 to 80 of column Q are cleared but not shaded.
            R1A1.Cells(i1, 17).Interior.ColorIndex = 15
        Next


        ' Applies bold, gray fill, centering and shrink-to-fit to B5:P5, the 15 header cells from
        ' column 2 through column 16.
        For i1 = 0 To 14
            R1A1.Cells(5, 2 + i1).Font.Bold = True
            R1A1.Cells(5, 2 + i1).Interior.ColorIndex = 15
            R1A1.Cells(5, 2 + i1).HorizontalAlignment = Excel.Constants.xlCenter
            R1A1.Cells(5, 2 + i1).ShrinkToFit = True

        Next
        ' Segment notes follow, one per header from B5 to P5. They use the shared 100-point box
        ' except for the two fiber-distance notes.
        Comment = R1A1.Cells(5, 2).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Segment number.  A total of 30 segments can be input.")
        Comment = Nothing
        Comment = R1A1.Cells(5, 3).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Node number for the start (i) of the beam segment.")
        Comment = Nothing
        Comment = R1A1.Cells(5, 4).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Joint type for the start of the beam segment. A '1' denotes a pin joint (does not carry a moment).  A '2' denotes a moment carrying joint. A blank value defaults to '2'.")
        Comment = Nothing
        Comment = R1A1.Cells(5, 5).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Node number for the end (j) of the beam segment.")
        Comment = Nothing
        Comment = R1A1.Cells(5, 6).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Joint type for the end of the beam segment. A '1' denotes a pin joint (does not carry a moment).  A '2' denotes a moment carrying joint. A blank value defaults to '2'.")
        Comment = Nothing
        Comment = R1A1.Cells(5, 7).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Elastic Modulus of the segment. If a value is not input for the segment then the value from the previous segment is used. For the evaluation version the value is limited to 30,000,000")
        Comment = Nothing
        Comment = R1A1.Cells(5, 8).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Moment Area of Inertia of the segment. If a value is not input for the segment then the value from the previous segment is used.  For the evaluation version the value is limited to >= 1 and <= 10")
        Comment = Nothing
        Comment = R1A1.Cells(5, 9).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Cross sectional area of the segment. This is used for the axial stiffness of the segment. The cross sectional area x weight density will be used as a distributed load with a positive value being down.  A value is required.")
        Comment = Nothing
        Comment = R1A1.Cells(5, 10).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Weight density of the segment. The weight density x cross sectional area will be used as a distributed load with a positive value being down.  No value is required.  If left blank then the default value = 0.0")
        Comment = Nothing
        Comment = R1A1.Cells(5, 11).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        ' The fiber-distance notes carry a long description of the local coordinate system, so
        ' their boxes are 200 by 200 points rather than the shared 100 by 100.
        Comment.Shape.Height = 200
        Comment.Shape.Width = 200
        Comment.Text("Distance from the neutral axis to the top fiber of the segment. If a value is not input for the segment then the value from the previous segment is used.  The local segment coordinate system is defined by the local x-axis starting at node i and positive towards node j.  The z axis is positive out of the screen.  The positive y axis is positive by the right-hand rule with the thumb in the positive z direction and the right hand curled from the postive x axis to the positive y axis.  The top fiber is on the positive y side of the segment.")
        Comment = Nothing
        Comment = R1A1.Cells(5, 12).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = 200
        Comment.Shape.Width = 200
        Comment.Text("Distance from the neutral axis to the bottom fiber of the segment. If a value is not input for the segment then the value from the previous segment is used.  The local segment coordinate system is defined by the local x-axis starting at node i and positive towards node j.  The z axis is positive out of the screen.  The positive y axis is positive by the right-hand rule with the thumb in the positive z direction and the right hand curled from the postive x axis to the positive y axis.  The bottom fiber is on the negative y side of the segment.")
        Comment = Nothing
        Comment = R1A1.Cells(5, 13).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Starting distributed load value for the segment in the global x direction. A positive value is to the right.")
        Comment = Nothing
        Comment = R1A1.Cells(5, 14).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Ending distributed load value for the segment in the global x direction. A positive value is to the right.")
        Comment = Nothing
        Comment = R1A1.Cells(5, 15).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Starting distributed load value for the segment in the global y direction. A positive value is up.")
        Comment = Nothing
        Comment = R1A1.Cells(5, 16).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Ending distributed load value for the segment in the global y direction. A positive value is up.")
        Comment = Nothing
        ' The node table header is in row 36, directly below the last segment row 35, so the two
        ' tables sit against each other with no spacer row. It again spans B through P.
        R1A1.Cells(36, 2).Value = "Node #"
        R1A1.Cells(36, 3).Value = "x"
        R1A1.Cells(36, 4).Value = "y"
        R1A1.Cells(36, 5).Value = "del x"
        R1A1.Cells(36, 6).Value = "del y"
        R1A1.Cells(36, 7).Value = "thetaxy"
        R1A1.Cells(36, 8).Value = "Px"
        R1A1.Cells(36, 9).Value = "Py"
        R1A1.Cells(36, 10).Value = "Moment"
        R1A1.Cells(36, 11).Value = "Kx"
        R1A1.Cells(36, 12).Value = "Ky"
        R1A1.Cells(36, 13).Value = "Ktheta"
        R1A1.Cells(36, 14).Value = "Weight"
        R1A1.Cells(36, 15).Value = "Frequency"
        R1A1.Cells(36, 16).Value = "Phase"

        ' Subscripts traced: "thetaxy" from position 6 for 2 characters gives xy. "Px", "Py", "Kx"
        ' and "Ky" subscript only their second character. "Ktheta" from position 2 for 5
        ' characters subscripts theta. The remaining labels stay plain.
        R1A1.Cells(36, 7).Characters(Start:=6, Length:=2).Font.Subscript = True
        R1A1.Cells(36, 8).Characters(Start:=2, Length:=1).Font.Subscript = True
        R1A1.Cells(36, 9).Characters(Start:=2, Length:=1).Font.Subscript = True
        R1A1.Cells(36, 11).Characters(Start:=2, Length:=1).Font.Subscript = True
        R1A1.Cells(36, 12).Characters(Start:=2, Length:=1).Font.Subscript = True
        R1A1.Cells(36, 13).Characters(Start:=2, Length:=5).Font.Subscript = True

        ' Node rows 37 through 66 are numbered 1 through 30 in column B and shaded gray, which
        ' matches the 30-node limit in the B36 note. Row 66 stays inside the cleared area, which
        ' reaches row 80.
        For i1 = 1 To 30
            R1A1.Cells(36 + i1, 2).Value = i1
            R1A1.Cells(36 + i1, 2).Interior.ColorIndex = 15
        Next
        ' Formats B36:P36 the same way as the segment header in row 5.
        For i1 = 0 To 14
            R1A1.Cells(36, 2 + i1).Font.Bold = True
            R1A1.Cells(36, 2 + i1).Interior.ColorIndex = 15
            R1A1.Cells(36, 2 + i1).HorizontalAlignment = Excel.Constants.xlCenter
            R1A1.Cells(36, 2 + i1).ShrinkToFit = True
        Next
        ' Node notes follow, one per header from B36 to P36, all using the shared 100-point box
        ' and the same hidden, plain 8-point setup.
        Comment = R1A1.Cells(36, 2).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Node number.  A total of 30 nodes can be used.")
        Comment = Nothing
        Comment = R1A1.Cells(36, 3).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Global x coordinate.")
        Comment = Nothing
        Comment = R1A1.Cells(36, 4).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Global y coordinate.")
        Comment = Nothing
        Comment = R1A1.Cells(36, 5).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Input displacement at the given position in the global x direction.  A positive displacement is to the right.  For the modal, harmonic and time history modules any non-blank value is assumed to be 0.0.")
        Comment = Nothing
        Comment = R1A1.Cells(36, 6).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Input displacement at the given position in the global y direction.  A positive displacement is up.  For the modal, harmonic and time history modules any non-blank value is assumed to be 0.0.")
        Comment = Nothing
        Comment = R1A1.Cells(36, 7).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Input slope(radians) at the given position.  Counter-clockwise is positive.  For the modal, harmonic and time history modules any non-blank value is assumed to be 0.0.")
        Comment = Nothing
        Comment = R1A1.Cells(36, 8).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Concentrated load at the given position in the global x direction. A positive load is to the right.")
        Comment = Nothing
        Comment = R1A1.Cells(36, 9).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Concentrated load at the given position in the global y direction. A positive load is to the right.")
        Comment = Nothing
        Comment = R1A1.Cells(36, 10).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Moment at the given position.  Counter-clockwise is positive.")
        Comment = Nothing
        Comment = R1A1.Cells(36, 11).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Translational springrate at the given position in the global x direction.  Must be >= 0.")
        Comment = Nothing
        Comment = R1A1.Cells(36, 12).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Translational springrate at the given position in the global y direction.  Must be >= 0.")
        Comment = Nothing
        Comment = R1A1.Cells(36, 13).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Rotational springrate at the given position.  Must be >= 0 and the angle unit must be in radians, i.e., in-lb/radian or mm-N/radian or …..")
        Comment = Nothing
        Comment = R1A1.Cells(36, 14).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Concentrated weight.  The force of the weight is global y-direction down.")
        Comment = Nothing
        Comment = R1A1.Cells(36, 15).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Frequency (Hz) of the loads for this node.")
        Comment = Nothing
        Comment = R1A1.Cells(36, 16).AddComment()
        Comment.Visible = False
        Comment.Shape.TextFrame.Characters().Font.Bold = False
        Comment.Shape.TextFrame.Characters().Font.Size = 8
        Comment.Shape.Height = Height
        Comment.Shape.Width = Width
        Comment.Text("Phase angle (degrees) of the loads for this node.")
        Comment = Nothing

        ' Shades G6:H35 gray, the modulus and inertia cells of all 30 segment rows. This is
        ' formatting only; it does not lock or validate what is typed there.
        For i1 = 1 To 30
            R1A1.Cells(5 + i1, 7).Interior.ColorIndex = 15
            R1A1.Cells(5 + i1, 8).Interior.ColorIndex = 15
        Next
        ' On normal completion the Sub leaves here, so the handler below runs only when the trap
        ' fires. ExitTrigger is not touched on success.
        Exit Sub
' Reached only through the On Error trap. It shows one critical message with a fixed text and no
' detail from Err, then returns without changing ExitTrigger, so whatever part of the template was
' built before the failure remains on the sheet.
PresentError:
        Prompt = "Input Error"
        MBStyle = vbOKOnly + vbCritical
        Title = "2D Frame Module"
        Response = MsgBox(Prompt, MBStyle, Title)
        Exit Sub

    End Sub

End Class
