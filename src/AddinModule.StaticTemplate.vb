' Builds or reuses an Excel worksheet layout for the static 2D frame module. FrameStatic reads the
' module label in B3 of the active sheet. If B3 names any of the four 2D frame modules, the user
' chooses to keep the input, clear everything, or cancel, and the layout step is skipped.
' Otherwise General2DFrameTemplate lays out the sheet and can stop the macro through its argument.
' Both paths then reach UpdateSheet, which rewrites the About note in P3 as a hidden cell comment
' and resets the fills in the job header, output and chart areas.
Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region " 2D Beam Evaluation Template Macros "

    ''' <summary>
    ''' Works on whatever sheet is active when it is called, so the Sheet reference and the
    ''' Application.Range calls further down point at the same sheet.
    ''' </summary>
    Private Sub FrameStatic()

        Dim NumNodes As Integer, NumSegments As Integer, ExLenFact As Integer
        Dim Response As Microsoft.VisualBasic.MsgBoxResult
        Dim ExitTrigger As Integer

        ' The active sheet must be a worksheet for this assignment to succeed.
        Dim Sheet As Excel.Worksheet = ExcelApp.ActiveSheet

        '  Gives a message if another module data exists on the worksheet
        With Sheet

            NumNodes = 100
            NumSegments = 100

            ExLenFact = 0

            ' Cells(3, 2) counted from A1 is B3, which holds the module label. The exact label
            ' text decides which prompt, if any, is shown.
            If CStr(.Range("A1").Cells(3, 2).Value) = "Static 2D Frame Module" Then
                Dim Msg As String = "Do you want to use the current 2D frame static module data?" + vbCrLf + vbCrLf + _
                                  "'yes' will clear previous results but keep the input" + vbCrLf + _
                                  "'no' will clear previous results and input" + vbCrLf + _
                                  "'cancel' will not change the worksheet"
                Dim Style As MsgBoxStyle = vbYesNoCancel
                Dim Title As String = "2D Frame Template"
                ' With vbYesNoCancel, closing the box returns Cancel, so one of the three branches
                ' always runs and every branch leaves this block.
                Response = MsgBox(Msg, Style, Title)
                If Response = vbYes Then
                    .Range("A1").Cells(3, 2).Value = "Static 2D Frame Module"
                    ClearPriorResults()
                    ClearCharts()
                    ' Jumping to UpdateSheet bypasses General2DFrameTemplate, so the existing cell
                    ' layout and input stay in place and only the notes and fills are refreshed.
                    GoTo UpdateSheet
                ElseIf Response = vbNo Then
                    .Range("A1").Cells(3, 2).Value = "Static 2D Frame Module"
                    ClearPriorResults()
                    ClearCharts()
                    ' Input is cleared after the results and charts. Only the No branches discard
                    ' the user's input.
                    ClearPriorInput()
                    GoTo UpdateSheet
                ElseIf Response = vbCancel Then
                    Exit Sub
                End If
            End If

            ' A sheet left by the modal module gets the same prompt. Yes keeps its input but
            ' relabels B3 as static, so the sheet switches modules without the frame being typed
            ' again.
            If CStr(.Range("A1").Cells(3, 2).Value) = "Modal 2D Frame Module" Then
                Dim Msg As String = "Do you want to use the current 2D frame modal module data?" + vbCrLf + vbCrLf + _
                                  "'yes' will clear previous results but keep the input" + vbCrLf + _
                                  "'no' will clear previous results and input" + vbCrLf + _
                                  "'cancel' will not change the worksheet"
                Dim Style As MsgBoxStyle = vbYesNoCancel
                Dim Title As String = "2D Frame Template"
                Response = MsgBox(Msg, Style, Title)
                If Response = vbYes Then
                    ' The label is written before clearing, so B3 already reads static when
                    ' UpdateSheet runs.
                    .Range("A1").Cells(3, 2).Value = "Static 2D Frame Module"
                    ClearPriorResults()
                    ClearCharts()
                    GoTo UpdateSheet
                ElseIf Response = vbNo Then
                    .Range("A1").Cells(3, 2).Value = "Static 2D Frame Module"
                    ClearPriorResults()
                    ClearCharts()
                    ClearPriorInput()
                    GoTo UpdateSheet
                ElseIf Response = vbCancel Then
                    Exit Sub
                End If
            End If

            ' Harmonic excitation sheets follow the same pattern and are converted to the static
            ' label on Yes or No.
            If CStr(.Range("A1").Cells(3, 2).Value) = "Harmonic Excitation 2D Frame Module" Then
                Dim Msg As String = "Do you want to use the current 2D frame harmonic excitation module data?" + vbCrLf + vbCrLf + _
                                  "'yes' will clear previous results but keep the input" + vbCrLf + _
                                  "'no' will clear previous results and input" + vbCrLf + _
                                  "'cancel' will not change the worksheet"
                Dim Style As MsgBoxStyle = vbYesNoCancel
                Dim Title As String = "2D Frame Template"
                Response = MsgBox(Msg, Style, Title)
                If Response = vbYes Then
                    .Range("A1").Cells(3, 2).Value = "Static 2D Frame Module"
                    ClearPriorResults()
                    ClearCharts()
                    GoTo UpdateSheet
                ElseIf Response = vbNo Then
                    .Range("A1").Cells(3, 2).Value = "Static 2D Frame Module"
                    ClearPriorResults()
                    ClearCharts()
                    ClearPriorInput()
                    GoTo UpdateSheet
                ElseIf Response = vbCancel Then
                    Exit Sub
                End If
            End If

            ' Transient sheets get the same three-way choice. If B3 matches none of the four
            ' labels, control falls through to the template builder below.
            If CStr(.Range("A1").Cells(3, 2).Value) = "Time History Excitation 2D Frame Module" Then
                Dim Msg As String = "Do you want to use the current 2D frame transient module data?" + vbCrLf + vbCrLf + _
                                  "'yes' will clear previous results but keep the input" + vbCrLf + _
                                  "'no' will clear previous results and input" + vbCrLf + _
                                  "'cancel' will not change the worksheet"
                Dim Style As MsgBoxStyle = vbYesNoCancel
                Dim Title As String = "2D Frame Template"
                Response = MsgBox(Msg, Style, Title)
                If Response = vbYes Then
                    .Range("A1").Cells(3, 2).Value = "Static 2D Frame Module"
                    ClearPriorResults()
                    ClearCharts()
                    GoTo UpdateSheet
                ElseIf Response = vbNo Then
                    .Range("A1").Cells(3, 2).Value = "Static 2D Frame Module"
                    ClearPriorResults()
                    ClearCharts()
                    ClearPriorInput()
                    GoTo UpdateSheet
                ElseIf Response = vbCancel Then
                    Exit Sub
                End If
            End If

            ' ExitTrigger is reset to 0 before the call and tested after it. A value of 1 ends the
            ' macro before B3 is labeled or any notes are added. Any other value continues.
            ExitTrigger = 0
            Call General2DFrameTemplate(ExitTrigger)
            If ExitTrigger = 1 Then Exit Sub

            ' The label is written only after the template is built, so on the next run this sheet
            ' is recognised and gets the reuse prompt instead of a new layout.
            .Range("A1").Cells(3, 2).Value = "Static 2D Frame Module"

        End With

' Both the reuse branches and the fresh template path arrive here, so the notes and fills below
' are applied in every case that does not cancel or exit.
UpdateSheet:
        '  Clear the old comment that no longer applies
        With Sheet
            ' AddComment raises an error on a cell that already has a comment, so P3 is cleared
            ' first. Clear also removes its value and format, which are rewritten below.
            ' Application.Range resolves against the active sheet, which is Sheet.
            Dim myrange As Excel.Range = Sheet.Application.Range("P3:P3")
            myrange.Cells.Clear()
        End With

        '  Add notes
        With Sheet
            ' Cells(3, 16) is P3, the About header cell that was cleared just above, so its text
            ' and format are set again from scratch.
            .Range("A1").Cells(3, 16).Value = "About"
            .Range("A1").Cells(3, 16).Font.Bold = True
            .Range("A1").Cells(3, 16).Interior.ColorIndex = 15
            .Range("A1").Cells(3, 16).HorizontalAlignment = Excel.Constants.xlCenter
            .Range("A1").Cells(3, 16).ShrinkToFit = True
            ' AddComment is called with no text and returns the new comment, which the Text call
            ' below fills.
            Dim AboutNote = .Range("A1").Cells(3, 16).AddComment
            With AboutNote
                ' The comment is hidden, so the note shows only when the pointer rests on P3. The
                ' 275 by 475 point shape gives the long text room at 8 point.
                .Visible = False
                .Shape.Height = 275
                .Shape.Width = 475
                .Shape.TextFrame.Characters.Font.Bold = False
                .Shape.TextFrame.Characters.Font.Size = 8
                ' Text replaces the whole comment text. The runs of spaces and dots push each
                ' topic onto its own visual block inside the fixed-width comment box.
                .Text("This module solves the defined 2D frame.  Up to 30 segments can be defined with each having a different elastic modulus, area moment of inertia, fiber distances for stress calculations and joint conditions.  Each segment can also have a linearly varying distributed load and segment weight.   If the beam has more than one segment with the same elastic modulus, area moment of inertia, area and/or fiber distances only the first segment values  need to be input as the program will assume that the subsequent segments will have the same value(s).                                                    ........................................................................................................................................................ Discrete boundary conditions of displacements and slopes, concentrated loads, moments, vertical springs and rotational springs can be input in the second set of cells at the user specified node locations.  Concentrated weights can also be input.                                                     ........................................................................................................................................................ The Show button will show the defined frame configuration.  To solve the system click on the Solve button and the solution will be written to the cells below the input cells and charted.  The charts can be reformatted as the user desires. Additional data and/or subsets of data can be charted from the data in the output cells.                                                                                                                                                ........................................................................................................................................................ Any of the worksheet cells outside of the input and output cells can be used and if appropriate can be used as calculations for input to the frame input cells or vice versa. ........................................................................................................................................................ The module is dimensional unit neutral. The only requirement is for the units to be consistent with each other.  The only exception is the angle unit for the rotational spring which is in radians.  A couple of common groups of units are (inches, pounds, psi, inch-pounds, pounds/inch,inch-pound/radian....) and (mm, Newtons, MPa, mm-N, N/mm, mm-N/radian....). ........................................................................................................................................................ The workbook and worksheet can be saved to any name.  The worksheet is standalone with no other required sheets.  The worksheet can be copied and saved to other workbooks.  Several sheets of the worksheet can be saved into a workbook with different names for a variety of beam configurations with interaction between them if desired.")
            End With

            '  Color each of the input/job information cells 
            Dim myRange1 As Excel.Range = Sheet.Application.Range("Q67:Q77")
            ' Q67:Q77 loses its values and formats. It goes through Application.Range on the
            ' active sheet like P3.
            myRange1.Cells.Clear()
            ' Columns 9 to 15 of row 3 are I3 to O3, the job information cells. They are shaded
            ' with palette index 15, the same as the About cell.
            .Range("A1").Cells(3, 9).Interior.ColorIndex = 15
            .Range("A1").Cells(3, 10).Interior.ColorIndex = 15
            .Range("A1").Cells(3, 11).Interior.ColorIndex = 15
            .Range("A1").Cells(3, 12).Interior.ColorIndex = 15
            .Range("A1").Cells(3, 13).Interior.ColorIndex = 15
            .Range("A1").Cells(3, 14).Interior.ColorIndex = 15
            .Range("A1").Cells(3, 15).Interior.ColorIndex = 15

            Dim i As Integer, ii As Integer
            '  Color each of the output cells
            For i = 37 To 66
                ' Rows 37 to 66 with columns 15 and 16 cover O37:P66, thirty rows of output cells
                ' that are given the same palette index 15 shading.
                For ii = 15 To 16
                    .Range("A1").Cells(i, ii).Interior.ColorIndex = 15
                Next
            Next

            '  Color each of the output charts
            Dim iii As Integer, iv As Integer
            ' Rows 6 to 35 in columns K through P get no fill (xlNone). This clears
            ' any shading there, whatever the heading says.
            For iii = 6 To 35
                ' Columns 11 to 16 are K to P, so this loop touches 30 rows by 6 columns, 180
                ' cells in all.
                For iv = 11 To 16
                    .Range("A1").Cells(iii, iv).Interior.ColorIndex = Excel.Constants.xlNone
                Next
            Next

            Dim iiii As Integer, iiv As Integer
            '  Color each of the output cells for quicker seeing
            For iiii = 37 To 66
                ' Rows 37 to 66 with columns 8 to 10 cover H37:J66. These are set to no fill,
                ' which removes any earlier shading there even though the heading speaks of
                ' coloring them.
                For iiv = 8 To 10
                    .Range("A1").Cells(iiii, iiv).Interior.ColorIndex = Excel.Constants.xlNone
                Next
            Next
        End With

    End Sub

#End Region

End Class
