Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports AddinExpress.MSO
Imports Microsoft.VisualBasic

Partial Public Class AddinModule
    Inherits ADXAddinModule

    ''' <summary>
    ''' Reads the title in cell B3 of the active sheet and runs the matching solver. A solver runs
    ''' only if the user answers Yes; any other answer leaves the sheet unchanged.
    ''' </summary>
    Private Sub SolveFrame()
        'The method checks what kind of 2D frame module is in the worksheet and calls the appropriate method.

        Dim strMessage As String
        Dim response As MsgBoxResult
        Dim rgeTitle As Excel.Range
        ' Every prompt reuses the same style and caption; only strMessage differs between the
        ' branches.
        Dim style As MsgBoxStyle, title As String

        'Identify the type of 2D frame module
        Dim wrksht As Excel.Worksheet = CType(Me.ExcelApp.ActiveSheet, Excel.Worksheet)   'get type for active sheet

        ' Cells(3, 2) is counted from A1 with 1-based row and column, so every branch below reads
        ' cell B3.
        rgeTitle = wrksht.Range("A1")   'get the reference cell of the title area
        ' The branches compare B3 against fixed titles in order and the first match wins. A new
        ' title added here must differ from the others.
        If CStr(rgeTitle.Cells(3, 2).Value) = "Static 2D Frame Module" Then    'the Static 2D Frame spreadsheet is active
            strMessage = "Do you want to Solve the Static 2D Frame"     'set the prompt.
            style = MsgBoxStyle.YesNo : title = "2D Frame"    'define how the prompt is displayed.
            response = MsgBox(strMessage, style, title)    'display prompt.

            'process the user response
            If response = MsgBoxResult.Yes Then    'user chose YES
                'solve the frame.
                Call SolveStatic2DFrame()     'populate the spreadsheet
            Else    'user chose MsgBoxResult.No or pressed ESC key
            End If
        ElseIf CStr(rgeTitle.Cells(3, 2).Value) = "Modal 2D Frame Module" Then    'the Modal 2D Frame spreadsheet is active
            strMessage = "Do you want to Solve the Modal 2D Frame?"     'set the prompt.
            style = MsgBoxStyle.YesNo : title = "2D Frame"    'define how the prompt is displayed.
            response = MsgBox(strMessage, style, title)    'display prompt.

            'process the user response
            If response = MsgBoxResult.Yes Then    'user chose YES
                'solve the frame.
                Call SolveModal2DFrame()     'populate the spreadsheet
            Else    'user chose MsgBoxResult.No or pressed ESC key
            End If
        ElseIf CStr(rgeTitle.Cells(3, 2).Value) = "Harmonic Excitation 2D Frame Module" Then    'the Harmonic Excitation 2D Frame spreadsheet is active
            strMessage = "Do you want to Solve the Harmonic Excitation 2D Frame?"     'set the prompt.
            style = MsgBoxStyle.YesNo : title = "2D Frame"    'define how the prompt is displayed.
            response = MsgBox(strMessage, style, title)    'display prompt.

            'process the user response
            If response = MsgBoxResult.Yes Then    'user chose YES
                'solve the frame.
                Call SolveHarmonicExcitation2DFrame()     'populate the spreadsheet
            Else    'user chose MsgBoxResult.No or pressed ESC key
            End If
        ElseIf CStr(rgeTitle.Cells(3, 2).Value) = "Time History Excitation 2D Frame Module" Then    'the Time History Excitation 2D Frame spreadsheet is active
            strMessage = "Do you want to Solve the Time History Excitation 2D Frame?"     'set the prompt.
            style = MsgBoxStyle.YesNo : title = "2D Frame"    'define how the prompt is displayed.
            response = MsgBox(strMessage, style, title)    'display prompt.

            'process the user response
            If response = MsgBoxResult.Yes Then    'user chose YES
                'solve the frame.
                Call SolveTimeHistoryExcitationFrame()     'populate the spreadsheet
            Else    'user chose MsgBoxResult.No or pressed ESC key
            End If
        Else    'some other spreadsheet is active
            ' Reached when the B3 text matches none of the four titles. The message only informs
            ' the user, and no solver is called.
            strMessage = "2D Frame module title not recognized.  Please check."     'set the prompt.
            style = MsgBoxStyle.OkOnly : title = "2D Frame"    'define how the prompt is displayed.
            response = MsgBox(strMessage, style, title)    'display prompt.
            Exit Sub
        End If

    End Sub

End Class
