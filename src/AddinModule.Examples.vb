' Loads one of four 2D frame analysis templates (static, modal, harmonic excitation or time
' history) onto the active worksheet, fills it with one fixed sample frame, draws it and runs the
' matching solver. Cell B3 holds the title of the loaded module. If B3 already names one of the
' four modules, the user must confirm before that title, the prior results and the charts are
' wiped; answering No jumps straight to the cleanup label. The Examples dialog then decides
' whether anything loads (CheckBox1) and which analysis runs (RadioButton1 to RadioButton4). For
' each choice the order is fixed: template routine, then sample inputs, then ShowFrame, then
' solver.
Imports AddinExpress.MSO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel
Partial Public Class AddinModule
    Inherits ADXAddinModule

#Region "Menu Items"



#End Region
    ''' <summary>
    ''' Uses the numeric line labels 25 and 100 as GoTo targets. Label 25 shows the dialog, and
    ''' label 100 restores screen updating and disposes the dialog. Every runtime error lands in
    ''' ErrorHandler.
    ''' </summary>
    Private Sub Examples()
        ' Any failing Excel call, conversion or solver call jumps to ErrorHandler. That handler
        ' reports a generic "Input Error" rather than the specific cause.
        On Error GoTo ErrorHandler

        Dim aYNResponse As MsgBoxResult
        Dim aMessage As String
        Dim aStyle As MsgBoxStyle
        Dim aTitle As String
        ' Stays Nothing until the dialog is created at label 25. The cleanup at label 100 and the
        ' error handler both test for Nothing before disposing, because they can be reached before
        ' the dialog exists.
        Dim aFormDialog As Examples
        Dim aCount As Integer

        ' get the current excel worksheet
        Dim aWorksheet As Excel.Worksheet
        Dim aSelection As Excel.Range
        Dim aRange As Excel.Range

        ' Every cell reference below is relative to A1 of the active sheet, so Cells(r, c) is the
        ' absolute cell at row r, column c. For example, Cells(3, 2) is B3 and Cells(6, 10) is J6.
        aWorksheet = ExcelApp.ActiveSheet
        aRange = aWorksheet.Range("A1")
        ' see if the  Frame module is already loaded
        If (CStr(aRange.Cells(3, 2).value) = "Static 2D Frame Module") Then
            ' The same prompt and the same Yes/No handling are repeated for each of the four
            ' module titles in B3. At most one title can match, so at most one prompt appears.
            aMessage = "2D Frame module already loaded. Do you want to continue?" + vbCrLf + vbCrLf + _
            "'yes' will clear current buckle module" + vbCrLf + _
            "'no' will not change the worksheet"

            ' YesNo allows only the two answers handled below, so neither branch of the check is
            ' ever skipped.
            aStyle = MsgBoxStyle.YesNo
            aTitle = "2D Frame Template"
            aYNResponse = MsgBox(aMessage, aStyle, aTitle)

            ' check the response
            If aYNResponse = MsgBoxResult.Yes Then
                ' clear out old analysis and plot
                aSelection = aWorksheet.Application.Range("B3:B3")
                ' Application.Range resolves against the active sheet, which is aWorksheet because
                ' aWorksheet came from ActiveSheet. Clearing B3 removes the module title, so the
                ' old module is no longer recognised.
                aSelection.Cells.Clear()
                ClearPriorResults()
                ClearCharts()
                ' Skips the remaining title checks. B3 is now empty and cannot match them anyway.
                GoTo 25
            ElseIf aYNResponse = MsgBoxResult.No Then
                ' Goes to cleanup without opening the dialog, so the worksheet is left exactly as
                ' it was.
                GoTo 100
            End If
        End If

        ' see if the Frame module is already loaded
        If (CStr(aRange.Cells(3, 2).value) = "Modal 2D Frame Module") Then
            ' The modal module uses the same prompt, and answering Yes clears B3, the prior
            ' results and the charts in the same way.
            aMessage = "2D Frame module already loaded. Do you want to continue?" + vbCrLf + vbCrLf + _
            "'yes' will clear current buckle module" + vbCrLf + _
            "'no' will not change the worksheet"

            aStyle = MsgBoxStyle.YesNo
            aTitle = "2D Frame Template"
            aYNResponse = MsgBox(aMessage, aStyle, aTitle)

            ' check the response
            If aYNResponse = MsgBoxResult.Yes Then
                ' clear out old analysis and plot
                aSelection = aWorksheet.Application.Range("B3:B3")
                aSelection.Cells.Clear()
                ClearPriorResults()
                ClearCharts()
                GoTo 25
            ElseIf aYNResponse = MsgBoxResult.No Then
                GoTo 100
            End If
        End If
        ' The harmonic excitation module is handled the same way as the static and modal modules.
        If (CStr(aRange.Cells(3, 2).value) = "Harmonic Excitation 2D Frame Module") Then
            aMessage = "2D Frame module already loaded. Do you want to continue?" + vbCrLf + vbCrLf + _
            "'yes' will clear current buckle module" + vbCrLf + _
            "'no' will not change the worksheet"

            aStyle = MsgBoxStyle.YesNo
            aTitle = "2D Frame Template"
            aYNResponse = MsgBox(aMessage, aStyle, aTitle)

            ' check the response
            If aYNResponse = MsgBoxResult.Yes Then
                ' clear out old analysis and plot
                aSelection = aWorksheet.Application.Range("B3:B3")
                aSelection.Cells.Clear()
                ClearPriorResults()
                ClearCharts()
                GoTo 25
            ElseIf aYNResponse = MsgBoxResult.No Then
                GoTo 100
            End If
        End If

        ' see if the Frame module is already loaded
        If (CStr(aRange.Cells(3, 2).value) = "Time History Excitation 2D Frame Module") Then
            ' Time history is the last check.
            aMessage = "2D Frame module already loaded. Do you want to continue?" + vbCrLf + vbCrLf + _
            "'yes' will clear current buckle module" + vbCrLf + _
            "'no' will not change the worksheet"

            aStyle = MsgBoxStyle.YesNo
            aTitle = "2D Frame Template"
            aYNResponse = MsgBox(aMessage, aStyle, aTitle)

            ' check the response
            If aYNResponse = MsgBoxResult.Yes Then
                ' clear out old analysis and plot
                aSelection = aWorksheet.Application.Range("B3:B3")
                aSelection.Cells.Clear()
                ClearPriorResults()
                ' No GoTo 25 is needed here, because execution falls directly onto label 25, which
                ' comes next.
                ClearCharts()
            ElseIf aYNResponse = MsgBoxResult.No Then
                ' A No answer skips the dialog, as in the other three cases.
                GoTo 100
            End If
        End If


25:
        ' show the Frame Load dlg
        aFormDialog = New Examples
        ' ShowDialog is modal, so the checkbox and radio button states read below are the values
        ' the user left when closing the dialog.
        aFormDialog.ShowDialog()

        ' CheckBox1 gates all loading. When it is unchecked, the dialog is disposed and the
        ' routine returns without writing to the sheet.
        If aFormDialog.CheckBox1.Checked Then
            ' get the frame template
            If aFormDialog.RadioButton1.Checked Then
                ' The template routine must run first, because the check below and every sample
                ' value rely on the layout and the B3 title that the template writes. If B3 does
                ' not then hold the matching title, no inputs are written and nothing is solved.
                FrameStatic()
                'set the input parameters
                If (aRange.Cells(3, 2).value = "Static 2D Frame Module") Then
                    ' Fills C6:C12 with 1 to 6 and then 8. The same seven rows are used in columns
                    ' D to N, and the loop below fills J6:J12.
                    aRange.Cells(6, 3).Value = 1
                    aRange.Cells(7, 3).Value = 2
                    aRange.Cells(8, 3).Value = 3
                    aRange.Cells(9, 3).Value = 4
                    aRange.Cells(10, 3).Value = 5
                    aRange.Cells(11, 3).Value = 6
                    aRange.Cells(12, 3).Value = 8
                    aRange.Cells(6, 4).Value = 2
                    aRange.Cells(6, 5).Value = 8
                    aRange.Cells(7, 5).Value = 3
                    aRange.Cells(8, 5).Value = 4
                    aRange.Cells(9, 5).Value = 5
                    aRange.Cells(10, 5).Value = 6
                    aRange.Cells(11, 5).Value = 7
                    aRange.Cells(12, 5).Value = 2
                    aRange.Cells(6, 6).Value = 2
                    aRange.Cells(9, 6).Value = 1
                    aRange.Cells(6, 7).Value = 1200000
                    aRange.Cells(6, 8).Value = 108
                    aRange.Cells(7, 8).Value = 1728
                    aRange.Cells(10, 8).Value = 108
                    aRange.Cells(6, 9).Value = 36
                    aRange.Cells(7, 9).Value = 144
                    aRange.Cells(10, 9).Value = 36
                    ' aCount runs from 1 to 7, so the rows written are 5 + 1 = 6 through 5 + 7 =
                    ' 12. This writes 0.03 into J6 to J12.
                    For aCount = 1 To 7
                        aRange.Cells(5 + aCount, 10).Value = 0.03
                    Next
                    aRange.Cells(6, 11).Value = 3
                    aRange.Cells(7, 11).Value = 6
                    aRange.Cells(10, 11).Value = 3

                    aRange.Cells(6, 12).Value = 3
                    aRange.Cells(7, 12).Value = 6
                    aRange.Cells(10, 12).Value = 3

                    aRange.Cells(11, 13).Value = 0
                    aRange.Cells(11, 14).Value = 200

                    ' Rows 37 to 44 form a second block of eight rows. Columns C and D get the
                    ' pairs (0,0), (0,120), (60,120), (90,120), (120,120), (120,60), (120,0) and
                    ' (0,60).
                    aRange.Cells(37, 3).Value = 0
                    aRange.Cells(38, 3).Value = 0
                    aRange.Cells(39, 3).Value = 60
                    aRange.Cells(40, 3).Value = 90
                    aRange.Cells(41, 3).Value = 120
                    aRange.Cells(42, 3).Value = 120
                    aRange.Cells(43, 3).Value = 120
                    aRange.Cells(44, 3).Value = 0

                    aRange.Cells(37, 4).Value = 0
                    aRange.Cells(38, 4).Value = 120
                    aRange.Cells(39, 4).Value = 120
                    aRange.Cells(40, 4).Value = 120
                    aRange.Cells(41, 4).Value = 120
                    aRange.Cells(42, 4).Value = 60
                    aRange.Cells(43, 4).Value = 0
                    aRange.Cells(44, 4).Value = 60

                    aRange.Cells(37, 5).Value = 0
                    aRange.Cells(37, 6).Value = 0
                    aRange.Cells(37, 7).Value = 0
                    aRange.Cells(43, 5).Value = 0

                    ' H44 gets 500 and I40 gets -500. The sign is kept exactly as written.
                    aRange.Cells(44, 8).Value = 500
                    aRange.Cells(40, 9).Value = -500

                    aRange.Cells(39, 14).Value = 5000

                    aRange.Cells(41, 11).Value = 10000
                    aRange.Cells(42, 13).Value = 10000
                    aRange.Cells(43, 12).Value = 10000
                    ' ShowFrame runs after every input cell is filled, so the drawing reflects the
                    ' complete sample model before the solver starts.
                    ShowFrame()

                    ' Solving runs last, after the template, the inputs and the drawing.
                    SolveStatic2DFrame()
                End If
            End If

            ' Each radio button has its own independent If. The order of evaluation is Static,
            ' Modal, Harmonic and then Time History.
            If aFormDialog.RadioButton2.Checked Then
                FrameModal()
                'set the input parameters
                If (aRange.Cells(3, 2).value = "Modal 2D Frame Module") Then
                    ' Rows 6 to 12 and 37 to 44 receive exactly the same values as in the static
                    ' sample, so all four examples analyse the same frame.
                    aRange.Cells(6, 3).Value = 1
                    aRange.Cells(7, 3).Value = 2
                    aRange.Cells(8, 3).Value = 3
                    aRange.Cells(9, 3).Value = 4
                    aRange.Cells(10, 3).Value = 5
                    aRange.Cells(11, 3).Value = 6
                    aRange.Cells(12, 3).Value = 8
                    aRange.Cells(6, 4).Value = 2
                    aRange.Cells(6, 5).Value = 8
                    aRange.Cells(7, 5).Value = 3
                    aRange.Cells(8, 5).Value = 4
                    aRange.Cells(9, 5).Value = 5
                    aRange.Cells(10, 5).Value = 6
                    aRange.Cells(11, 5).Value = 7
                    aRange.Cells(12, 5).Value = 2

                    aRange.Cells(6, 6).Value = 2
                    aRange.Cells(9, 6).Value = 1
                    aRange.Cells(6, 7).Value = 1200000
                    aRange.Cells(6, 8).Value = 108
                    aRange.Cells(7, 8).Value = 1728
                    aRange.Cells(10, 8).Value = 108
                    aRange.Cells(6, 9).Value = 36
                    aRange.Cells(7, 9).Value = 144
                    aRange.Cells(10, 9).Value = 36
                    For aCount = 1 To 7
                        aRange.Cells(5 + aCount, 10).Value = 0.03
                    Next

                    aRange.Cells(6, 11).Value = 3
                    aRange.Cells(7, 11).Value = 6
                    aRange.Cells(10, 11).Value = 3

                    aRange.Cells(6, 12).Value = 3
                    aRange.Cells(7, 12).Value = 6
                    aRange.Cells(10, 12).Value = 3

                    aRange.Cells(11, 13).Value = 0
                    aRange.Cells(11, 14).Value = 200

                    aRange.Cells(37, 3).Value = 0
                    aRange.Cells(38, 3).Value = 0
                    aRange.Cells(39, 3).Value = 60
                    aRange.Cells(40, 3).Value = 90
                    aRange.Cells(41, 3).Value = 120
                    aRange.Cells(42, 3).Value = 120
                    aRange.Cells(43, 3).Value = 120
                    aRange.Cells(44, 3).Value = 0

                    aRange.Cells(37, 4).Value = 0
                    aRange.Cells(38, 4).Value = 120
                    aRange.Cells(39, 4).Value = 120
                    aRange.Cells(40, 4).Value = 120
                    aRange.Cells(41, 4).Value = 120
                    aRange.Cells(42, 4).Value = 60
                    aRange.Cells(43, 4).Value = 0
                    aRange.Cells(44, 4).Value = 60

                    aRange.Cells(37, 5).Value = 0
                    aRange.Cells(37, 6).Value = 0
                    aRange.Cells(37, 7).Value = 0
                    aRange.Cells(43, 5).Value = 0

                    aRange.Cells(44, 8).Value = 500
                    aRange.Cells(40, 9).Value = -500

                    aRange.Cells(39, 14).Value = 5000

                    aRange.Cells(41, 11).Value = 10000
                    aRange.Cells(42, 13).Value = 10000
                    aRange.Cells(43, 12).Value = 10000

                    ' I3 is set to 386.4 here and in the harmonic and time history samples, but
                    ' not in the static sample.
                    aRange.Cells(3, 9).Value = 386.4
                    ShowFrame()

                    SolveModal2DFrame()
                End If
            End If
            ' The harmonic sample adds its extra settings after the shared frame data and before
            ' ShowFrame and the solver.
            If aFormDialog.RadioButton3.Checked Then
                FrameHarmonic()
                'set the input parameters
                If (aRange.Cells(3, 2).value = "Harmonic Excitation 2D Frame Module") Then
                    aRange.Cells(6, 3).Value = 1
                    aRange.Cells(7, 3).Value = 2
                    aRange.Cells(8, 3).Value = 3
                    aRange.Cells(9, 3).Value = 4
                    aRange.Cells(10, 3).Value = 5
                    aRange.Cells(11, 3).Value = 6
                    aRange.Cells(12, 3).Value = 8
                    aRange.Cells(6, 4).Value = 2
                    aRange.Cells(6, 5).Value = 8
                    aRange.Cells(7, 5).Value = 3
                    aRange.Cells(8, 5).Value = 4
                    aRange.Cells(9, 5).Value = 5
                    aRange.Cells(10, 5).Value = 6
                    aRange.Cells(11, 5).Value = 7
                    aRange.Cells(12, 5).Value = 2

                    aRange.Cells(6, 6).Value = 2
                    aRange.Cells(9, 6).Value = 1
                    aRange.Cells(6, 7).Value = 1200000
                    aRange.Cells(6, 8).Value = 108
                    aRange.Cells(7, 8).Value = 1728
                    aRange.Cells(10, 8).Value = 108
                    aRange.Cells(6, 9).Value = 36
                    aRange.Cells(7, 9).Value = 144
                    aRange.Cells(10, 9).Value = 36
                    For aCount = 1 To 7
                        aRange.Cells(5 + aCount, 10).Value = 0.03
                    Next

                    aRange.Cells(6, 11).Value = 3
                    aRange.Cells(7, 11).Value = 6
                    aRange.Cells(10, 11).Value = 3

                    aRange.Cells(6, 12).Value = 3
                    aRange.Cells(7, 12).Value = 6
                    aRange.Cells(10, 12).Value = 3

                    aRange.Cells(11, 13).Value = 0
                    aRange.Cells(11, 14).Value = 200

                    aRange.Cells(37, 3).Value = 0
                    aRange.Cells(38, 3).Value = 0
                    aRange.Cells(39, 3).Value = 60
                    aRange.Cells(40, 3).Value = 90
                    aRange.Cells(41, 3).Value = 120
                    aRange.Cells(42, 3).Value = 120
                    aRange.Cells(43, 3).Value = 120
                    aRange.Cells(44, 3).Value = 0

                    aRange.Cells(37, 4).Value = 0
                    aRange.Cells(38, 4).Value = 120
                    aRange.Cells(39, 4).Value = 120
                    aRange.Cells(40, 4).Value = 120
                    aRange.Cells(41, 4).Value = 120
                    aRange.Cells(42, 4).Value = 60
                    aRange.Cells(43, 4).Value = 0
                    aRange.Cells(44, 4).Value = 60

                    aRange.Cells(37, 5).Value = 0
                    aRange.Cells(37, 6).Value = 0
                    aRange.Cells(37, 7).Value = 0
                    aRange.Cells(43, 5).Value = 0

                    aRange.Cells(44, 8).Value = 500
                    aRange.Cells(40, 9).Value = -500

                    aRange.Cells(39, 14).Value = 5000

                    aRange.Cells(41, 11).Value = 10000
                    aRange.Cells(42, 13).Value = 10000
                    aRange.Cells(43, 12).Value = 10000

                    ' Besides I3, this mode sets M3 to 2 and O3 to 0.05.
                    aRange.Cells(3, 9).Value = 386.4
                    aRange.Cells(3, 13).Value = 2
                    aRange.Cells(3, 15).Value = 0.05

                    ' O40 and P40 get 25 and 0, and O44 and P44 get 12 and 45. Only rows 40 and 44
                    ' receive values in these two columns.
                    aRange.Cells(40, 15).Value = 25
                    aRange.Cells(40, 16).Value = 0

                    aRange.Cells(44, 15).Value = 12
                    aRange.Cells(44, 16).Value = 45
                    ShowFrame()

                    SolveHarmonicExcitation2DFrame()

                End If
            End If

            ' The time history sample shares the frame data above and adds its own settings in row
            ' 3 and rows 78 to 80.
            If aFormDialog.RadioButton4.Checked Then
                FrameTransient()
                'set the input parameters
                If (aRange.Cells(3, 2).value = "Time History Excitation 2D Frame Module") Then
                    aRange.Cells(6, 3).Value = 1
                    aRange.Cells(7, 3).Value = 2
                    aRange.Cells(8, 3).Value = 3
                    aRange.Cells(9, 3).Value = 4
                    aRange.Cells(10, 3).Value = 5
                    aRange.Cells(11, 3).Value = 6
                    aRange.Cells(12, 3).Value = 8
                    aRange.Cells(6, 4).Value = 2
                    aRange.Cells(6, 5).Value = 8
                    aRange.Cells(7, 5).Value = 3
                    aRange.Cells(8, 5).Value = 4
                    aRange.Cells(9, 5).Value = 5
                    aRange.Cells(10, 5).Value = 6
                    aRange.Cells(11, 5).Value = 7
                    aRange.Cells(12, 5).Value = 2

                    aRange.Cells(6, 6).Value = 2
                    aRange.Cells(9, 6).Value = 1
                    aRange.Cells(6, 7).Value = 1200000
                    aRange.Cells(6, 8).Value = 108
                    aRange.Cells(7, 8).Value = 1728
                    aRange.Cells(10, 8).Value = 108
                    aRange.Cells(6, 9).Value = 36
                    aRange.Cells(7, 9).Value = 144
                    aRange.Cells(10, 9).Value = 36
                    For aCount = 1 To 7
                        aRange.Cells(5 + aCount, 10).Value = 0.03
                    Next

                    aRange.Cells(6, 11).Value = 3
                    aRange.Cells(7, 11).Value = 6
                    aRange.Cells(10, 11).Value = 3

                    aRange.Cells(6, 12).Value = 3
                    aRange.Cells(7, 12).Value = 6
                    aRange.Cells(10, 12).Value = 3

                    aRange.Cells(11, 13).Value = 0
                    aRange.Cells(11, 14).Value = 200

                    aRange.Cells(37, 3).Value = 0
                    aRange.Cells(38, 3).Value = 0
                    aRange.Cells(39, 3).Value = 60
                    aRange.Cells(40, 3).Value = 90
                    aRange.Cells(41, 3).Value = 120
                    aRange.Cells(42, 3).Value = 120
                    aRange.Cells(43, 3).Value = 120
                    aRange.Cells(44, 3).Value = 0

                    aRange.Cells(37, 4).Value = 0
                    aRange.Cells(38, 4).Value = 120
                    aRange.Cells(39, 4).Value = 120
                    aRange.Cells(40, 4).Value = 120
                    aRange.Cells(41, 4).Value = 120
                    aRange.Cells(42, 4).Value = 60
                    aRange.Cells(43, 4).Value = 0
                    aRange.Cells(44, 4).Value = 60

                    aRange.Cells(37, 5).Value = 0
                    aRange.Cells(37, 6).Value = 0
                    aRange.Cells(37, 7).Value = 0
                    aRange.Cells(43, 5).Value = 0

                    aRange.Cells(44, 8).Value = 500
                    aRange.Cells(40, 9).Value = -500

                    aRange.Cells(39, 14).Value = 5000

                    aRange.Cells(41, 11).Value = 10000
                    aRange.Cells(42, 13).Value = 10000
                    aRange.Cells(43, 12).Value = 10000

                    ' Row 3 here gets I3 = 386.4, K3 = 0.002, L3 = 10, M3 = 10 and O3 = 0.05. M3
                    ' is 10 here but 2 in the harmonic sample.
                    aRange.Cells(3, 9).Value = 386.4
                    aRange.Cells(3, 11).Value = 0.002
                    aRange.Cells(3, 12).Value = 10
                    aRange.Cells(3, 13).Value = 10
                    aRange.Cells(3, 15).Value = 0.05

                    ' B79 and B80 get 1 and 2. Column C in rows 78 to 80 gets 0, 1, 0, with the
                    ' single nonzero value in row 79.
                    aRange.Cells(79, 2).Value = 1
                    aRange.Cells(80, 2).Value = 2

                    aRange.Cells(78, 3).Value = 0
                    aRange.Cells(79, 3).Value = 1
                    aRange.Cells(80, 3).Value = 0

                    ' The drawing is refreshed before the time history solve, as in the other
                    ' three modes.
                    ShowFrame()

                    SolveTimeHistoryExcitationFrame()
                End If
            End If

        Else
            ' Returns directly from the unchecked-checkbox path, so the label-100 cleanup is
            ' skipped.
            aFormDialog.Dispose()
            Exit Sub
        End If


100:
        ' turn on screen updating
        ExcelApp.ScreenUpdating = True
        ' Reached after a No answer, in which case aFormDialog is still Nothing, or after a
        ' completed load, in which case it holds the dialog.
        If Not aFormDialog Is Nothing Then aFormDialog.Dispose()
        Exit Sub

' Reached only through On Error. Exit Sub above keeps normal runs from falling into it.
ErrorHandler:
        aMessage = "Input Error"
        aStyle = MsgBoxStyle.Critical
        aTitle = "2D Frame"
        aYNResponse = MsgBox(aMessage, aStyle, aTitle)
        ' Screen updating is switched back on so Excel does not stay frozen after a failure
        ' part-way through a template or solver.
        ExcelApp.ScreenUpdating = True
        If Not aFormDialog Is Nothing Then aFormDialog.Dispose()

    End Sub
End Class
