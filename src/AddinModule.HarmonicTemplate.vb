' FrameHarmonic sets up the active worksheet as the harmonic excitation 2D frame module. It reads
' the module label in cell B3. If that label is one of four known 2D frame labels, it asks whether
' to keep the input. On Yes or No it relabels the sheet, clears results and charts (and input on
' No) through other AddinModule methods, and jumps straight to formatting. Otherwise it calls
' General2DFrameTemplate to lay out a new frame sheet and labels it, unless NoFrame ends up as 1.
' Formatting adds a hidden About note at P3 and sets fill colors over fixed input and output
' blocks.
Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    Private Sub FrameHarmonic()

        ' Get data from the active worksheet
        Dim activeSheet As Excel.Worksheet = Me.ExcelApp.ActiveSheet
        ' Anchoring at A1 makes Cells(row, column) address absolute sheet positions, so Cells(3,
        ' 2) is B3 and Cells(3, 16) is P3.
        Dim data As Excel.Range = activeSheet.Range("A1")

        ' Dimension variables
        Dim NoFrame As Integer = 0
        Dim i As Integer
        Dim j As Integer

        ' Arrange the spreadsheet for the frame analysis
        If CStr(data.Cells(3, 2).Value) = "Static 2D Frame Module" Then
            Dim msg As String = "Do you want to use the current 2D frame static module data?" & vbCrLf & vbCrLf & "'yes' will clear previous results but keep the input" & vbCrLf & "'no' will clear previous results and input" & vbCrLf & "'cancel' will not change the worksheet"
            Dim style As MsgBoxStyle = MsgBoxStyle.YesNoCancel
            Dim title As String = "2D Frame Template"
            Dim response As MsgBoxResult
            response = MsgBox(msg, style, title)
            If response = MsgBoxResult.Yes Then
                ' Program continues if user clicks yes.
                data.Cells(3, 2).Value = "Harmonic Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                ' The jump is required because B3 now holds the harmonic label. Falling through
                ' would match the harmonic check further down and show a second prompt.
                GoTo FormatSheet
            ElseIf response = MsgBoxResult.No Then
                ' Program continues if user clicks no.
                data.Cells(3, 2).Value = "Harmonic Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                ' Only the No answer clears the input, so it is the one path that leaves an empty
                ' input area for the formatting below.
                ClearPriorInput()
                GoTo FormatSheet
            ElseIf response = MsgBoxResult.Cancel Then
                ' Program exits if the user clicks cancel.
                Exit Sub
            End If
        End If

        ' A modal sheet is converted the same way, and its existing input is reused when the user
        ' answers Yes.
        If CStr(data.Cells(3, 2).Value) = "Modal 2D Frame Module" Then
            Dim msg As String = "Do you want to use the current 2D frame modal module data?" & vbCrLf & vbCrLf & "'yes' will clear previous results but keep the input" & vbCrLf & "'no' will clear previous results and input" & vbCrLf & "'cancel' will not change the worksheet"
            Dim style As MsgBoxStyle = MsgBoxStyle.YesNoCancel
            Dim title As String = "2D Frame Template"
            Dim response As MsgBoxResult
            response = MsgBox(msg, style, title)
            If response = MsgBoxResult.Yes Then
                ' Program continues if user clicks yes.
                data.Cells(3, 2).Value = "Harmonic Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                GoTo FormatSheet
            ElseIf response = MsgBoxResult.No Then
                ' Program continues if user clicks no.
                data.Cells(3, 2).Value = "Harmonic Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                ClearPriorInput()
                GoTo FormatSheet
            ElseIf response = MsgBoxResult.Cancel Then
                ' Program exits if the user clicks cancel.
                Exit Sub
            End If
        End If

        ' When the sheet is already harmonic, Yes and No rewrite the same label. They still clear
        ' results and charts before reformatting.
        If CStr(data.Cells(3, 2).Value) = "Harmonic Excitation 2D Frame Module" Then
            Dim msg As String = "Do you want to use the current 2D frame harmonic excitation module data?" & vbCrLf & vbCrLf & "'yes' will clear previous results but keep the input" & vbCrLf & "'no' will clear previous results and input" & vbCrLf & "'cancel' will not change the worksheet"
            Dim style As MsgBoxStyle = MsgBoxStyle.YesNoCancel
            Dim title As String = "2D Frame Template"
            Dim response As MsgBoxResult
            response = MsgBox(msg, style, title)
            If response = MsgBoxResult.Yes Then
                ' Program continues if user clicks yes.
                data.Cells(3, 2).Value = "Harmonic Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                GoTo FormatSheet
            ElseIf response = MsgBoxResult.No Then
                ' Program continues if user clicks no.
                data.Cells(3, 2).Value = "Harmonic Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                ClearPriorInput()
                GoTo FormatSheet
            ElseIf response = MsgBoxResult.Cancel Then
                ' Program exits if the user clicks cancel.
                Exit Sub
            End If
        End If

        ' A time history sheet is also relabeled as harmonic. Its prompt wording does not name the
        ' module type.
        If CStr(data.Cells(3, 2).Value) = "Time History Excitation 2D Frame Module" Then
            Dim msg As String = "Do you want to use the current 2D frame module data?" & vbCrLf & vbCrLf & "'yes' will clear previous results but keep the input" & vbCrLf & "'no' will clear previous results and input" & vbCrLf & "'cancel' will not change the worksheet"
            Dim style As MsgBoxStyle = MsgBoxStyle.YesNoCancel
            Dim title As String = "2D Frame Template"
            Dim response As MsgBoxResult
            response = MsgBox(msg, style, title)
            If response = MsgBoxResult.Yes Then
                ' Program continues if user clicks yes.
                data.Cells(3, 2).Value = "Harmonic Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                GoTo FormatSheet
            ElseIf response = MsgBoxResult.No Then
                ' Program continues if user clicks no.
                data.Cells(3, 2).Value = "Harmonic Excitation 2D Frame Module"
                ClearPriorResults()
                ClearCharts()
                ClearPriorInput()
                GoTo FormatSheet
            ElseIf response = MsgBoxResult.Cancel Then
                ' Program exits if the user clicks cancel.
                Exit Sub
            End If
        End If

        ' This call is reached only when B3 holds none of the four labels, for example a blank
        ' sheet or an unrelated one.
        Call General2DFrameTemplate(NoFrame)

        If NoFrame = 1 Then
            Exit Sub
        End If
        ' The label is written only after the template call, so an early exit at NoFrame = 1
        ' leaves B3 as it was.
        data.Cells(3, 2).Value = "Harmonic Excitation 2D Frame Module"

' Both paths arrive here: the prompt branches through GoTo and the new-template path by falling
' through.
FormatSheet:
        Dim objApplication3 As Excel.Application = activeSheet.Application
        ' Application.Range resolves against the active sheet. Clearing P3 removes any earlier
        ' note, because AddComment fails on a cell that already has one.
        Dim objRange3 As Excel.Range = objApplication3.Range("P3:P3", Type.Missing)
        objRange3.Cells.Clear()

        data.Cells(3, 16).Value = "About"
        data.Cells(3, 16).Font.Bold = True
        data.Cells(3, 16).Interior.ColorIndex = 15
        data.Cells(3, 16).HorizontalAlignment = Excel.Constants.xlCenter
        data.Cells(3, 16).ShrinkToFit = True

        Dim aboutNote As Object
        ' The Comment object is held as Object, so the Shape and Text calls that follow are late
        ' bound.
        aboutNote = data.Cells(3, 16).AddComment

        With aboutNote
            ' The note stays hidden until the pointer hovers over P3. Height and width are in
            ' points, sized for the long help text.
            .Visible = False
            .Shape.Height = 275
            .Shape.Width = 475
        End With

        aboutNote.Shape.TextFrame.Characters.Font.Bold = False
        aboutNote.Shape.TextFrame.Characters.Font.Size = 8
        ' The rows of dots inside the text act as visual separators between the help paragraphs in
        ' the note.
        aboutNote.Text("This module solves the defined 2D frame.  Up to 30 segments can be defined with each having a different elastic modulus, area moment of inertia, and joint conditions.  Each segment can also have a  segment weight.  If the frame has more than one segment with the same elastic modulus, area moment of inertia and area the program will assume that the subsequent segments will have the same value(s) as the previous segment.                                            " & _
        "........................................................................................................................................................" & _
        " Discrete boundary conditions of displacements and slopes, concentrated loads, moments, vertical springs and rotational springs can be input in the second set of cells at the user specified node locations.  Concentrated weights can also be input.                                                     " & _
        "........................................................................................................................................................" & _
        " The Show button will show the defined frame configuration.  To solve the system click on the Solve button and the solution will be written to the cells below the input cells and charted.  The charts can be reformatted as the user desires. Additional data and/or subsets of data can be charted from the data in the output cells.                                                                                                                                                " & _
        "........................................................................................................................................................" & _
        " Any of the worksheet cells outside of the input and output cells can be used and if appropriate can be used as calculations for input to the frame input cells or vice versa. " & _
        "........................................................................................................................................................" & _
        " The module is dimensional unit neutral. The only requirement is for the units to be consistent with each other.  The only exception is the angle unit for the rotational spring which is in radians.  A couple of common groups of units are (inches, pounds, psi, inch-pounds, pounds/inch,inch-pound/radian....) and (mm, Newtons, MPa, mm-N, N/mm, mm-N/radian....). " & _
        "........................................................................................................................................................" & _
        " The workbook and worksheet can be saved to any name.  The worksheet is standalone with no other required sheets.  The worksheet can be copied and saved to other workbooks.  Several sheets of the worksheet can be saved into a workbook with different names for a variety of beam configurations with interaction between them if desired.")

        ' Dropping the reference here releases the late-bound Comment once its text and shape are
        ' set.
        aboutNote = Nothing

        ' Align Input Cells
        For i = 6 To 35
            For j = 13 To 16
                data.Cells(i, j).Interior.ColorIndex = 15 ' gray
            Next j
        Next i

        ' Columns K and L of the same input rows lose any fill left over from an earlier module
        ' layout.
        For i = 6 To 35
            For j = 11 To 12
                data.Cells(i, j).Interior.ColorIndex = Excel.Constants.xlNone ' no fill
            Next j
        Next i

        ' align the output cells
        For i = 37 To 66
            For j = 8 To 10
                data.Cells(i, j).Interior.ColorIndex = Excel.Constants.xlNone ' no fill
            Next j
        Next i

        For i = 37 To 66
            data.Cells(i, 10).Interior.ColorIndex = 15 ' gray
        Next i

        ' Columns O and P of the output rows are left unfilled.
        For i = 37 To 66
            For j = 15 To 16
                data.Cells(i, j).Interior.ColorIndex = Excel.Constants.xlNone  ' no fill
            Next j
        Next i

        ' Header row cells I, K, L, M and O lose their fill, and J is shaded gray to match its
        ' output column.
        data.Cells(3, 9).Interior.ColorIndex = Excel.Constants.xlNone  ' no fill
        data.Cells(3, 11).Interior.ColorIndex = Excel.Constants.xlNone  ' no fill
        data.Cells(3, 12).Interior.ColorIndex = Excel.Constants.xlNone  ' no fill
        data.Cells(3, 13).Interior.ColorIndex = Excel.Constants.xlNone  ' no fill
        data.Cells(3, 15).Interior.ColorIndex = Excel.Constants.xlNone  ' no fill
        data.Cells(3, 10).Interior.ColorIndex = 15 ' gray

    End Sub

End Class
