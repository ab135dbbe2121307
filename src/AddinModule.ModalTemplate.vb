' FrameModal turns the active worksheet into the modal 2D frame template. It reads the module
' label in B3, and if that label names one of four frame modules it asks whether to keep the
' input. Yes clears results and charts; No also clears the input. Either answer relabels B3 as
' modal and jumps to label1 so the sheet layout is reused, while Cancel leaves the sheet
' untouched. Any other label makes it call General2DFrameTemplate first. Both paths then rebuild
' the About note in P3 and shade fixed blocks of cells grey.
Imports AddinExpress.MSO

Partial Public Class AddinModule
   Inherits AddinExpress.MSO.ADXAddinModule

#Region "Shortcut Procedures"

   '*****************************************************
   Private Sub FrameModal()
      ' Holds P3 after label1 so it can be wiped before the About note is recreated.
      Dim excelRange As Excel.Range
      '*****************************************************
      Dim DisplayHeight As Integer, DisplayWidth As Integer

      Dim Msg As String ' Declare variables.
      Dim Style As MsgBoxStyle, Title As String
      Dim Response As MsgBoxResult

      'set up the worksheet range reference
      Dim Sheet As Excel.Worksheet = ExcelApp.ActiveSheet
      ' Anchoring at A1 makes rng.Cells(r, c) the sheet's own row r and column c, so Cells(3, 2)
      ' is B3 and Cells(3, 16) is P3.
      Dim rng As Excel.Range = Sheet.Range("A1")
      DisplayHeight = 100
      DisplayWidth = 100
      ' An empty B3 converts to an empty string, and the label must match exactly, so any other
      ' text falls through to the next check.
      If CStr(rng.Cells(3, 2).Value) = "Static 2D Frame Module" Then
         Msg = "Do you want to use the current 2D frame static module data?" & vbCrLf & vbCrLf _
                 & "'yes' will clear previous results but keep the input" & vbCrLf _
                 & "'no' will clear previous results and input" & vbCrLf _
                 & "'cancel' will not change the worksheet"
         Style = MsgBoxStyle.YesNoCancel ' Define buttons.
         Title = "2D Frame Template"   ' Define title.
         Response = MsgBox(Msg, Style, Title)
         If Response = MsgBoxResult.Yes Then
            ' B3 is relabeled before clearing, so the sheet is marked modal even though its input
            ' came from the static module.
            rng.Cells(3, 2).Value = "Modal 2D Frame Module"

            ClearPriorResults()

            ClearCharts()
            ' Jumping to label1 skips the remaining label checks and the template build, so the
            ' existing input layout stays in place.
            GoTo label1

         ElseIf Response = MsgBoxResult.No Then
            rng.Cells(3, 2).Value = "Modal 2D Frame Module"

            ClearPriorResults()

            ClearCharts()
            ' Only the No answer also clears the input cells, giving a blank template with the
            ' same layout.
            ClearPriorInput()
            GoTo label1

         ElseIf Response = MsgBoxResult.Cancel Then
             ' Cancel leaves B3, results, charts and input exactly as they were.
             Exit Sub
         End If
      End If
      ' Reached only when B3 did not hold the static label, because that block always exits or
      ' jumps.
      If CStr(rng.Cells(3, 2).Value) = "Modal 2D Frame Module" Then
         Msg = "Do you want to use the current 2D frame modal module data?" & vbCrLf & vbCrLf _
                 & "'yes' will clear previous results but keep the input" & vbCrLf _
                 & "'no' will clear previous results and input" & vbCrLf _
                 & "'cancel' will not change the worksheet"
         Style = MsgBoxStyle.YesNoCancel ' Define buttons.
         Title = "2D Frame Template"   ' Define title.
         Response = MsgBox(Msg, Style, Title)
         If Response = MsgBoxResult.Yes Then
            ' Writing the same label back is harmless and keeps every branch identical in shape.
            rng.Cells(3, 2).Value = "Modal 2D Frame Module"

            ClearPriorResults()

            ClearCharts()
            GoTo label1

         ElseIf Response = MsgBoxResult.No Then
            rng.Cells(3, 2).Value = "Modal 2D Frame Module"

            ClearPriorResults()

            ClearCharts()
            ClearPriorInput()
            GoTo label1

         ElseIf Response = MsgBoxResult.Cancel Then
            Exit Sub
         End If
      End If
      ' A harmonic excitation sheet is converted in place, and B3 becomes the modal label.
      If CStr(rng.Cells(3, 2).Value) = "Harmonic Excitation 2D Frame Module" Then
           Msg = "Do you want to use the current 2D frame harmonic excitation module data?" & vbCrLf & vbCrLf _
                   & "'yes' will clear previous results but keep the input" & vbCrLf _
                   & "'no' will clear previous results and input" & vbCrLf _
                   & "'cancel' will not change the worksheet"
           Style = MsgBoxStyle.YesNoCancel ' Define buttons.
           Title = "2D Frame Template"   ' Define title.
           Response = MsgBox(Msg, Style, Title)
           If Response = MsgBoxResult.Yes Then
               rng.Cells(3, 2).Value = "Modal 2D Frame Module"

               ClearPriorResults()

               ClearCharts()
               GoTo label1

           ElseIf Response = MsgBoxResult.No Then
               rng.Cells(3, 2).Value = "Modal 2D Frame Module"

               ClearPriorResults()

               ClearCharts()
               ClearPriorInput()
               GoTo label1

           ElseIf Response = MsgBoxResult.Cancel Then
               Exit Sub
           End If
      End If
      ' This prompt does not name the module, unlike the other three.
      If CStr(rng.Cells(3, 2).Value) = "Time History Excitation 2D Frame Module" Then
           Msg = "Do you want to use the current 2D frame module data?" & vbCrLf & vbCrLf _
                   & "'yes' will clear previous results but keep the input" & vbCrLf _
                   & "'no' will clear previous results and input" & vbCrLf _
                   & "'cancel' will not change the worksheet"
           Style = MsgBoxStyle.YesNoCancel ' Define buttons.
           Title = "2D Frame Template"   ' Define title.
           Response = MsgBox(Msg, Style, Title)
           If Response = MsgBoxResult.Yes Then
               rng.Cells(3, 2).Value = "Modal 2D Frame Module"

               ClearPriorResults()

               ClearCharts()
               GoTo label1

           ElseIf Response = MsgBoxResult.No Then
               rng.Cells(3, 2).Value = "Modal 2D Frame Module"

               ClearPriorResults()

               ClearCharts()
               ClearPriorInput()
               GoTo label1

           ElseIf Response = MsgBoxResult.Cancel Then
               Exit Sub
           End If
      End If
      ' Starts at 0 so that only a value of 1 set by General2DFrameTemplate stops the routine.
      Dim ExitTrigger As Integer = 0
      Call General2DFrameTemplate(ExitTrigger)
      ' When the template build signals 1, the routine ends before B3 is labeled or any About note
      ' or shading is applied.
      If ExitTrigger = 1 Then Exit Sub

      ' Sheets with any other label, or none, get the modal label only after the template is
      ' built.
      rng.Cells(3, 2).Value = "Modal 2D Frame Module"
' Both the reuse path and the newly built path continue here to refresh the About cell and the
' shading.
label1:
      'button doesn't change the menu item it does the following
      '**********************************
      excelRange = Sheet.Application.Range("P3:P3")
      '**********************************
      excelRange.Cells.Clear()

      '**********************************
      'add the comments to cell P3

      rng.Cells(3, 16).Value = "About"
      ' P3 becomes a bold, grey "About" header whose note holds the module description.
      rng.Cells(3, 16).Font.Bold = True
      rng.Cells(3, 16).Interior.ColorIndex = 15
      rng.Cells(3, 16).HorizontalAlignment = Excel.Constants.xlCenter
      rng.Cells(3, 16).ShrinkToFit = True
      ' AddComment raises an error if the cell already has a note, so the Clear of P3 above is
      ' what lets this routine run again on the same sheet.
      With rng.Cells(3, 16).AddComment
         ' The note stays hidden and appears only when the pointer rests on P3.
         .Visible = False
         ' The shape size is in points and is set before the text so the long description fits in
         ' a 275 by 475 box.
         .Shape.Height = 275
         .Shape.Width = 475

         .Shape.TextFrame.Characters.Font.Bold = False
         ' The body is set to regular 8-point text, so the header's bold setting does not carry
         ' into the note.
         .Shape.TextFrame.Characters.Font.Size = 8
         ' The runs of spaces and dots act as visual paragraph separators inside the note, which
         ' has no other formatting.
         .Text("This module solves the defined 2D frame.  Up to 30 segments can be defined " _
                  & "with each having a different elastic modulus, area moment of inertia, and joint " _
                  & "conditions.  Each segment can also have a  segment weight.  If the frame has more than one " _
                  & "segment with the same elastic modulus, area moment of inertia and area the program " _
                  & "will assume that the subsequent segments will have the same value(s) as the previous segment." _
                  & "                                            ........................................................................................................................................................ " _
                  & "Discrete boundary conditions of displacements and slopes, concentrated loads, moments, vertical springs and rotational springs can be input in " _
                  & "the second set of cells at the user specified node locations.  Concentrated weights can also be input." _
                  & "                                                     ........................................................................................................................................................ " _
                  & "The Show button will show the defined frame configuration.  To solve the system click " _
                  & "on the Solve button and the solution will be written to the cells below the " _
                  & "input cells and charted.  The charts can be reformatted as the user desires. " _
                  & "Additional data and/or subsets of data can be charted from the data in the output cells." _
                  & "                                                                                                                                                ........................................................................................................................................................ " _
                  & "Any of the worksheet cells outside of the input and output cells can be used and if " _
                  & "appropriate can be used as calculations for input to the frame input cells or vice versa. " _
                  & "........................................................................................................................................................ " _
                  & "The module is dimensional unit neutral. The only requirement is for the units to be consistent " _
                  & "with each other.  The only exception is the angle unit for the rotational spring which " _
                  & "is in radians.  A couple of common groups of units are (inches, pounds, psi, inch-pounds, " _
                  & "pounds/inch,inch-pound/radian....) and (mm, Newtons, MPa, mm-N, N/mm, mm-N/radian....). " _
                  & "........................................................................................................................................................ " _
                  & "The workbook and worksheet can be saved to any name.  The worksheet is standalone with no other required sheets.  " _
                  & "The worksheet can be copied and saved to other workbooks.  Several sheets of the worksheet can be saved into a " _
                  & "workbook with different names for a variety of beam configurations with interaction between them if desired.")
      End With

      ' VB.NET gives both n and m the Integer type here; the loops shade rows 6 to 35 across
      ' columns K to P, which is 30 rows by 6 columns.
      Dim n, m As Integer
      For n = 6 To 35
         For m = 11 To 16
            rng.Cells(n, m).Interior.ColorIndex = 15
         Next m
      Next n

      Dim t, k As Integer
      ' Rows 37 to 66 are shaded in columns H to J, 30 rows by 3 columns.
      For t = 37 To 66
         For k = 8 To 10
            rng.Cells(t, k).Interior.ColorIndex = 15
         Next k
      Next t
      ' The same 30 rows are shaded again in columns O and P, so columns K to N in those rows keep
      ' their fill.
      For t = 37 To 66
         For k = 15 To 16
            rng.Cells(t, k).Interior.ColorIndex = 15
         Next k
      Next t

      ' J3 through O3 are shaded so the header band runs up to the P3 About cell.
      rng.Cells(3, 10).Interior.ColorIndex = 15
      rng.Cells(3, 11).Interior.ColorIndex = 15
      rng.Cells(3, 12).Interior.ColorIndex = 15
      rng.Cells(3, 13).Interior.ColorIndex = 15
      rng.Cells(3, 14).Interior.ColorIndex = 15
      rng.Cells(3, 15).Interior.ColorIndex = 15
      ' I3 is set to no fill, so the shaded band in row 3 starts at J.
      rng.Cells(3, 9).Interior.ColorIndex = Excel.Constants.xlNone


   End Sub


#End Region

End Class
