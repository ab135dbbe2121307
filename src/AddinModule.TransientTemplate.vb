' Sets up the active worksheet for the time-history excitation 2D frame module and formats it. The
' label text in cell B3 decides which path runs. If B3 holds one of four 2D frame module labels,
' the user chooses to keep the input, clear it, or cancel. If B3 holds none of them, a fresh
' layout is built through General2DFrameTemplate. Every path that does not exit ends at the shared
' FormatSheet block. That block rewrites the About cell and its hidden instructions, shades the
' input and output blocks, and lays out a Time / P Factor table starting at row 77.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel

Imports System.Math
Imports Microsoft.VisualBasic

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "Transient Response Of The System"
    ''' <summary>
    ''' Control runs through up to four label checks in order. A Yes or No answer jumps straight to
    ''' FormatSheet and Cancel exits, so at most one of these dialogs is ever shown in a single run.
    ''' </summary>
    Private Sub FrameTransient()
        Dim MySheet As Excel.Worksheet
        ' The code works on whichever worksheet is active when it is called, not on a fixed sheet.
        MySheet = ExcelApp.ActiveSheet

        Dim RngMod As Excel.Range
        ' Because the range is anchored at A1, Cells(row, column) gives absolute sheet positions.
        ' For example, Cells(3, 2) is B3, Cells(3, 16) is P3 and Cells(77, 3) is C77.
        RngMod = MySheet.Range("A1")

        Dim Width, Height As Integer

        Dim Answer As MsgBoxResult
        Dim Message, Style, Title As String
        Dim ii, jj As Integer        'Counters

        Dim ExitTrigger As Integer

        Dim RngDel As Excel.Range

        ' These are base sizes for the comment boxes. The About box comes out 10 + 7 * 100 = 710
        ' high and 2 * 100 + 275 = 475 wide, while the two table-header boxes use 100 by 100.
        Width = 100
        Height = 100

        ii = 0

        ' An empty B3 converts to an empty string here, so a blank sheet matches none of the four
        ' labels and falls through to building the template.
        If CStr(RngMod.Cells(3, 2).Value) = "Static 2D Frame Module" Then
            Message = "Do you want to use the current 2D frame static module data?" & vbCrLf & vbCrLf & _
                "'yes' will clear previous results but keep the input" & vbCrLf & _
                "'no' will clear previous results and input" & vbCrLf & _
                "'cancel' will not change the worksheet"
            Style = MsgBoxStyle.YesNoCancel
            Title = "2D Frame Template"
            Answer = MsgBox(Message, Style, Title)
            ' Yes and No differ only in the extra ClearPriorInput call. In both cases B3 is
            ' relabeled before anything is cleared, so the sheet carries this module's label from
            ' then on.
            If Answer = MsgBoxResult.Yes Then
                RngMod.Cells(3, 2).Value = "Time History Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                ' Jumping past the template call reuses the existing layout and only reapplies
                ' this module's formatting.
                GoTo FormatSheet
            ElseIf Answer = MsgBoxResult.No Then
                RngMod.Cells(3, 2).Value = "Time History Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                ClearPriorInput()
                GoTo FormatSheet
            ElseIf Answer = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If

        ' This block follows the same pattern for a sheet left by the modal module. Only the
        ' wording of the message changes.
        If CStr(RngMod.Cells(3, 2).Value) = "Modal 2D Frame Module" Then
            Message = "Do you want to use the current 2D frame modal module data?" & vbCrLf & vbCrLf & _
                "'yes' will clear previous results but keep the input" & vbCrLf & _
                "'no' will clear previous results and input" & vbCrLf & _
                "'cancel' will not change the worksheet"
            Style = MsgBoxStyle.YesNoCancel
            Title = "2D Frame Template"
            Answer = MsgBox(Message, Style, Title)
            If Answer = MsgBoxResult.Yes Then
                RngMod.Cells(3, 2).Value = "Time History Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                GoTo FormatSheet
            ElseIf Answer = MsgBoxResult.No Then
                RngMod.Cells(3, 2).Value = "Time History Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                ClearPriorInput()
                GoTo FormatSheet
            ElseIf Answer = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If

        ' This block handles a sheet left by the harmonic excitation module. The answers mean the
        ' same as in the blocks above.
        If CStr(RngMod.Cells(3, 2).Value) = "Harmonic Excitation 2D Frame Module" Then
            Message = "Do you want to use the current 2D frame harmonic excitation module data?" & vbCrLf & vbCrLf & _
                "'yes' will clear previous results but keep the input" & vbCrLf & _
                "'no' will clear previous results and input" & vbCrLf & _
                "'cancel' will not change the worksheet"
            Style = MsgBoxStyle.YesNoCancel
            Title = "2D Frame Template"
            Answer = MsgBox(Message, Style, Title)
            If Answer = MsgBoxResult.Yes Then
                RngMod.Cells(3, 2).Value = "Time History Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                GoTo FormatSheet
            ElseIf Answer = MsgBoxResult.No Then
                RngMod.Cells(3, 2).Value = "Time History Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                ClearPriorInput()
                GoTo FormatSheet
            ElseIf Answer = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If

        ' When the sheet already belongs to this module, writing the same label again leaves B3
        ' unchanged. The clearing steps and the jump still run.
        If CStr(RngMod.Cells(3, 2).Value) = "Time History Excitation 2D Frame Module" Then
            Message = "Do you want to use the current 2D frame module data?" & vbCrLf & vbCrLf & _
                "'yes' will clear previous results but keep the input" & vbCrLf & _
                "'no' will clear previous results and input" & vbCrLf & _
                "'cancel' will not change the worksheet"
            Style = MsgBoxStyle.YesNoCancel
            Title = "2D Frame Template"
            Answer = MsgBox(Message, Style, Title)
            If Answer = MsgBoxResult.Yes Then
                RngMod.Cells(3, 2).Value = "Time History Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                GoTo FormatSheet
            ElseIf Answer = MsgBoxResult.No Then
                RngMod.Cells(3, 2).Value = "Time History Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                ClearPriorInput()
                GoTo FormatSheet
            ElseIf Answer = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If


        ' ExitTrigger is reset to 0 before the call. Afterwards, a value of 1 is the only signal
        ' this method uses to stop.
        ExitTrigger = 0

        'Template configuration
        General2DFrameTemplate(ExitTrigger)

        ' Exiting here leaves B3 unlabeled and skips every formatting step below.
        If ExitTrigger = 1 Then
            Exit Sub
        End If

        ' A sheet whose B3 held none of the four labels is tagged as this module here.
        RngMod.Cells(3, 2).Value = "Time History Excitation 2D Frame Module"

' Three routes reach this point: a Yes answer, a No answer, or a newly built template. The
' formatting below must therefore be valid for a sheet with or without earlier input.
FormatSheet:
        'Clears the PostView module cells and improves formatting
        'Clear out the results cells prior
        RngDel = MySheet.Application.Range("P3:P3")
        ' P3 is cleared first because the code below adds a fresh comment to it. Excel's
        ' AddComment fails on a cell that already carries a comment.
        RngDel.Cells.Clear()

        RngMod.Cells(3, 16).Value = "About"
        RngMod.Cells(3, 16).Font.Bold = True

        ' Fill index 15 is the same fill used below for every shaded block. xlNone is used
        ' wherever a fill is removed.
        RngMod.Cells(3, 16).Interior.ColorIndex = 15
        RngMod.Cells(3, 16).HorizontalAlignment = Excel.Constants.xlCenter
        RngMod.Cells(3, 16).ShrinkToFit = True
        'Add in instructions
        With RngMod.Cells(3, 16).AddComment
            .Visible = False
            .Shape.Height = 10 + 7 * Height
            .Shape.Width = 2 * Width + 275
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Text(Text:="This module solves the defined 2D frame.  " _
                & "Up to 30 segments can be defined with each having a different elastic modulus, area moment of inertia, and joint conditions.  " _
                & "Each segment can also have a  segment weight.  " _
                & "If the frame has more than one segment with the same elastic modulus, area moment of inertia and area the program will assume that the subsequent segments will have the same value(s) as the previous segment.  " _
                & "                                          " _
                & "...................................................................................." _
                & "...................................................................................." _
                & "................. " _
                    & "Discrete boundary conditions of displacements and slopes, " _
                    & "concentrated loads, moments, " _
                    & "vertical springs and rotational springs can be input in the second set of cells " _
                    & "at the user specified node locations.  " _
                & "Concentrated weights can also be input.  " _
                & "                                                    " _
                & "...................................................................................." _
                & "...................................................................................." _
                & "................. " _
                & "The Show button will show the defined frame configuration.  " _
                & "To solve the system click on the Solve button and the solution will be written to the cells below the input cells and charted.  " _
                & "The charts can be reformatted as the user desires.  " _
                & "Additional data and/or subsets of data can be charted from the data in the output cells.  " _
                & "                                                                                               " _
                & "...................................................................................." _
                & "...................................................................................." _
                & "................. " _
                & "Any of the worksheet cells outside of the input and output cells can be used and if appropriate " _
                    & "can be used as calculations for input to the frame input cells or vice versa.  " _
                    & "...................................................................................." _
                    & "...................................................................................." _
                & "................. " _
                & "The module is dimensional unit neutral.  The only requirement is for the units to be consistent with each other.  " _
                & "The only exception is the angle unit for the rotational spring which is in radians.  " _
                & "A couple of common groups of units are (inches, pounds, psi, inch-pounds, pounds/inch,inch-pound/radian....) and " _
                & "(mm, Newtons, MPa, mm-N, N/mm, mm-N/radian....).  " _
                & "...................................................................................." _
                & "...................................................................................." _
                & "................. " _
                & "The workbook and worksheet can be saved to any name.  " _
                & "The worksheet is standalone with no other required sheets.  " _
                & "The worksheet can be copied and saved to other workbooks.  " _
                & "Several sheets of the worksheet can be saved into a workbook with different names for a variety of beam configurations " _
                    & "with interaction between them if desired.")
        End With

        'Input Section of the sheet
        For ii = 6 To 35
            ' Rows 6 to 35 give 30 rows, matching the 30 segments described in the instructions.
            ' Columns M through P of those rows are shaded.
            For jj = 13 To 16
                RngMod.Cells(ii, jj).Interior.ColorIndex = 15
            Next jj
        Next ii

        ' ColorIndex xlNone removes the fill instead of painting white.
        For ii = 6 To 35
            ' Columns K and L of the same rows lose any fill a previous module may have left.
            For jj = 11 To 12
                RngMod.Cells(ii, jj).Interior.ColorIndex = Excel.Constants.xlNone
            Next jj
        Next ii

        'Output Section Of the sheet
        For ii = 37 To 66
            For jj = 8 To 10
                RngMod.Cells(ii, jj).Interior.ColorIndex = Excel.Constants.xlNone
            Next jj
        Next ii

        For ii = 37 To 66
            RngMod.Cells(ii, 10).Interior.ColorIndex = 15
        Next ii

        ' Offsets 0 to 29 from row 37 cover rows 37 to 66, and offsets 0 to 1 from column 15 cover
        ' columns O and P.
        For ii = 0 To 29
            For jj = 0 To 1
                RngMod.Cells(37 + ii, 15 + jj).Interior.ColorIndex = 15
            Next jj
        Next ii


        'Clears the PostView module cells and improves formatting
        'Clear out the results cells prior
        RngDel = MySheet.Application.Range("Q67:Q80")
        ' Q67:Q80 is emptied of values, formats and comments.
        RngDel.Cells.Clear()

        ' Row 77 becomes the header row of a two-column table, with time in column B and the load
        ' factor in column C.
        RngMod.Cells(77, 2).Value = "Time"
        RngMod.Cells(77, 3).Value = "P Factor"
        RngMod.Cells(77, 2).Font.Bold = True
        RngMod.Cells(77, 2).HorizontalAlignment = Excel.Constants.xlCenter
        RngMod.Cells(77, 2).ShrinkToFit = True
        RngMod.Cells(77, 3).Font.Bold = True
        RngMod.Cells(77, 3).HorizontalAlignment = Excel.Constants.xlCenter
        RngMod.Cells(77, 3).ShrinkToFit = True


        'Move the displacement values for the charted results so there is no gap in the data
        RngMod.Cells(78, 2).Value = 0
        RngMod.Cells(78, 2).Interior.ColorIndex = 15

        ' This shades columns B and C for rows 67 to 77. Row 78 gets fill only in column B,
        ' through the line above, so C78 keeps whatever fill it had.
        For ii = 0 To 10
            For jj = 0 To 1
                RngMod.Cells(67 + ii, 2 + jj).Interior.ColorIndex = 15
            Next jj
        Next ii

        'Now add in the status labels and create state printout to show the current Design State
        'These cells do not contain formulas and only change when the data in the related input cells changes
        With RngMod.Cells(77, 2).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = Height
            .Shape.Width = Width
            .Text(Text:="Time value for the force factor.  Must start at 0.0.")
        End With

        With RngMod.Cells(77, 3).AddComment
            .Visible = False
            .Shape.TextFrame.Characters.Font.Bold = False
            .Shape.TextFrame.Characters.Font.Size = 8
            .Shape.Height = Height
            .Shape.Width = Width
            .Text(Text:="Force factor at the input time.")
        End With

        'Now ID the values that are row and column specific
        RngMod.Cells(3, 9).Interior.ColorIndex = Excel.Constants.xlNone
        RngMod.Cells(3, 11).Interior.ColorIndex = Excel.Constants.xlNone
        RngMod.Cells(3, 12).Interior.ColorIndex = Excel.Constants.xlNone
        RngMod.Cells(3, 13).Interior.ColorIndex = Excel.Constants.xlNone
        RngMod.Cells(3, 15).Interior.ColorIndex = Excel.Constants.xlNone
        RngMod.Cells(3, 10).Interior.ColorIndex = 15

    End Sub
#End Region

End Class
