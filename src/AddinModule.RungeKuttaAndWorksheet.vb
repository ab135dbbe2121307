' Holds the time-stepping solver for time history excitation and the Excel helpers that gate
' charting, delete charts and wipe input and result ranges on the active worksheet. RungeKutta
' integrates each degree of freedom on its own from zero initial conditions, writing displacements
' into a Response array that the caller sizes. The charting buttons read cell B3 of the active
' sheet to decide whether the frame chart dialog may open. ClearCharts, ClearPriorResults and
' ClearPriorInput all act on whatever sheet is active when they are called, finding their ranges
' by fixed cell addresses. Ribbon and command bar buttons come in pairs, and each pair runs the
' same routine.
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO
Imports Excel = Microsoft.Office.Interop.Excel
Imports Office = Microsoft.Office.Core
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Excel.XlChartType
Imports Microsoft.Office.Interop.Excel.XlLineStyle
Imports Microsoft.VisualBasic.FileIO


Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "Runge Kutta Subroutine for Time History Excitation Analysis"
    'Subroutine to compute time history, response arrays from runge kutta integration scheme:
    Private Sub RungeKutta(ByRef NumberofDOF As Integer, _
                            ByRef delt As Double, ByRef MassMatrix(,) As Double, _
                            ByRef DampingMatrix(,) As Double, ByRef StiffnessMatrix(,) As Double, _
                            ByRef ModalForce() As Double, ByRef ntimesteps As Integer, ByRef ExcitationForce() As Double, _
                            ByRef Response(,) As Double)

        'this subroutine utilizes the fourth order runge-kutta integration method, and all unit conversions
        'have taken place before this subroutine was called. The time step for this method is the
        'explicit time step from the acceleration time history table
        'i.e if the time step of the acceleration is 0.01, then we set del=0.01 high accuracy
        Dim k1 As Double, k2 As Double, k3 As Double, k4 As Double
        ' Y0 and Y1 carry displacement and velocity from step to step. Y8, Y11, VS3 and VS4 are
        ' the four velocity slopes used to advance displacement, and k1 to k4 are the matching
        ' acceleration slopes used to advance velocity.
        Dim DS4 As Double
        Dim VS3 As Double, VS4 As Double
        Dim Y0 As Double, Y1 As Double, Y2 As Double, Y3 As Double
        Dim Y4 As Double, Y5 As Double, Y6 As Double, Y7 As Double
        Dim Y8 As Double, Y9 As Double, Y10 As Double, Y11 As Double
        Dim time As Double, h As Double
        Dim x As Long
        Dim DofCount As Integer, i As Integer
        h = delt
        DofCount = NumberofDOF

        ' Only the diagonal entries of the stiffness and damping matrices enter the acceleration,
        ' so each degree of freedom is a single uncoupled equation started from rest. Indices
        ' start at 1, so the arrays must reach at least index DofCount.
        For i = 1 To DofCount
            time = -delt
            Y0 = 0
            Y1 = 0
            Response(i, 0) = Y0
            ' Each pass advances from sample x to x+1 and reads ExcitationForce(x+1).
            ' ExcitationForce therefore needs ntimesteps+1 entries, and Response needs columns 0
            ' through ntimesteps.
            For x = 0 To ntimesteps - 1 'inside of this loop, integrations take place
                time = time + delt
                Y4 = time

                Y5 = Y0
                Y8 = Y1

                ' k1 is the acceleration at the start of the step: scaled force, minus stiffness
                ' times displacement, minus damping times velocity.
                k1 = ExcitationForce(x) * ModalForce(i) - StiffnessMatrix(i, i) * Y5 - DampingMatrix(i, i) * Y8

                Y6 = time + h / 2
                Y9 = Y0 + (Y8 * h) / 2
                Y11 = Y1 + (k1 * h) / 2

                ' At the half step the force is the average of the two tabulated samples, which is
                ' a linear interpolation between x and x+1.
                k2 = 0.5 * ModalForce(i) * (ExcitationForce(x) + ExcitationForce(x + 1)) - (StiffnessMatrix(i, i) * Y9) - (DampingMatrix(i, i) * Y11)

                Y7 = time + h / 2
                Y10 = Y0 + (Y11 * h) / 2
                VS3 = Y1 + (k2 * h) / 2

                k3 = 0.5 * ModalForce(i) * (ExcitationForce(x) + ExcitationForce(x + 1)) - (StiffnessMatrix(i, i) * Y10) - (DampingMatrix(i, i) * VS3)

                Y4 = time + h
                DS4 = Y0 + (VS3 * h)
                VS4 = Y1 + (k3 * h)

                ' k4 uses the end-of-step force sample together with the full-step displacement
                ' and velocity estimates.
                k4 = ModalForce(i) * ExcitationForce(x + 1) - (StiffnessMatrix(i, i) * DS4) - (DampingMatrix(i, i) * VS4)

                ' Slopes are averaged with 1-2-2-1 weights. Example: h=0.01, ModalForce=1, zero
                ' stiffness and damping, force samples 0 then 2, starting from rest. Then k1=0,
                ' k2=1, k3=1, k4=2, giving velocity 0.01. The velocity slopes 0, 0, 0.005 and 0.01
                ' give displacement (0.01/6)*0.02, about 3.33e-5.
                Y2 = Y0 + (h / 6) * (Y8 + (2 * Y11) + (2 * VS3) + VS4)
                Y3 = Y1 + (h / 6) * (k1 + (2 * k2) + (2 * k3) + k4)

                ' Only displacement is stored. Velocity is carried into the next step through Y1.
                Response(i, x + 1) = Y2
                Y0 = Y2
                Y1 = Y3

            Next x

        Next i

    End Sub
#End Region

#Region "Chart and Worksheet Subroutines"
    ''' <summary>
    ''' Opens the frame chart dialog only when B3 of the active sheet holds one of the two
    ''' excitation module titles. If no worksheet is active, EC is Nothing, neither comparison
    ''' matches and the message is shown.
    ''' </summary>
    Private Sub AdxRibbonButton8_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton8.OnClick
        Dim EC As Excel.Range
        Dim CurrentWSheet As Excel.Worksheet = TryCast(ExcelApp.ActiveSheet, Excel.Worksheet)

        EC = CurrentWSheet?.Range("A1")

        ' Cells(3, 2) counted from A1 is cell B3. Or evaluates both sides, so the cell is read
        ' twice.
        If CStr(EC?.Cells(3, 2).Value) = "Harmonic Excitation 2D Frame Module" Or CStr(EC?.Cells(3, 2).Value) = "Time History Excitation 2D Frame Module" Then
        Else
            MsgBox("This charting is only available for the harmonic and time history excitation solutions.", MsgBoxStyle.OkOnly)
            Exit Sub
        End If

        ShowFrameCharts2DialogBox()
    End Sub

    ''' <summary>
    ''' Command bar counterpart of the ribbon handler above, with the same B3 check.
    ''' </summary>
    Private Sub AdxCommandBarButton8_Click(ByVal sender As System.Object) Handles AdxCommandBarButton8.Click
        Dim EC As Excel.Range
        Dim CurrentWSheet As Excel.Worksheet = TryCast(ExcelApp.ActiveSheet, Excel.Worksheet)

        EC = CurrentWSheet?.Range("A1")

        If CStr(EC?.Cells(3, 2).Value) = "Harmonic Excitation 2D Frame Module" Or CStr(EC?.Cells(3, 2).Value) = "Time History Excitation 2D Frame Module" Then
        Else
            MsgBox("This charting is only available for the harmonic and time history excitation solutions.", MsgBoxStyle.OkOnly)
            Exit Sub
        End If

        ShowFrameCharts2DialogBox()
    End Sub

    Private Sub ClearCharts()
        'This subroutine removes all the active charts from the currently selected worksheet

        Dim WSName As String
        Dim CurrentWSheet As Excel.Worksheet = ExcelApp.ActiveSheet

        WSName = CurrentWSheet.Name

        ' Each deletion runs under On Error Resume Next, so a chart name that is absent from the
        ' sheet is skipped and the remaining deletions still run. A name listed more than once is
        ' deleted on its first call, and its later calls pass through the same error handler.
        On Error Resume Next
        CurrentWSheet.ChartObjects("Static 2D Frame Model").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("Animated 2D Frame Deflections").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("Static 2D Frame Deflected Shape Chart - X Values").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("Static 2D Frame Deflected Shape Chart - Y Values").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("Static 2D Frame Moment Chart").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("Static 2D Frame Shear Chart").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("Static 2D Frame Stress Chart").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("Static 2D Frame Axial Force Chart").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("Modal 2D Frame Model").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("2D Frame Mode 1 Deflected Shape Chart").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("2D Frame Mode 2 Deflected Shape Chart").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("2D Frame Mode 3 Deflected Shape Chart").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("2D Frame Mode 4 Deflected Shape Chart").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("2D Frame Mode 5 Deflected Shape Chart").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("Animated 2D Frame Deflections").Delete()
        On Error Resume Next
        'new harmonic/THE charts (note: these charts are only available with harmonic excitation)
        CurrentWSheet.ChartObjects("2D Frame Model").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("X-Deflection 2D Frame").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("Y-Deflection 2D Frame").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("Total Deflection 2D Frame").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("Moment 2D Frame").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("Shear 2D Frame").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("Axial Force 2D Frame").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("(+) Side Stress 2D Frame").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("(-) Side Stress 2D Frame").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("Animated 2D Frame Deflections").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("2D Frame X Deflections").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("2D Frame Y Deflections").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("2D Frame Total Deflections").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("2D Frame Moment").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("2D Frame Shear").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("2D Frame Axial").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("2D Frame Top Stress").Delete()
        On Error Resume Next
        CurrentWSheet.ChartObjects("2D Frame Bottom Stress").Delete()

    End Sub

    Private Sub ClearPriorResults()
        Dim CurrentWSheet As Excel.Worksheet = ExcelApp.ActiveSheet
        Dim TestCell As Excel.Range, WSName As String
        Dim xx As Long, i As Long
        Dim EC As Excel.Range

        EC = CurrentWSheet.Range("A1")
        WSName = CurrentWSheet.Name

        'find length of force time history arrays
        xx = 0
        ' Counts filled cells across row 80 starting at column F. An empty cell returns Nothing as
        ' its Value, which ends the loop.
        Do While Not IsNothing(EC.Cells(80, 6 + xx).Value)
            xx = xx + 1
        Loop

        'determine length of data set to clear out
        i = 0
        ' Counts filled cells down column F starting at row 80, giving the number of rows of
        ' stored time history data.
        Do While Not IsNothing(EC.Cells(80 + i, 6).Value)
            i = i + 1
        Loop

        'clear out animated chart data
        'by definition, 15 is the added rows beyond the number of time steps
        'shown earlier
        With CurrentWSheet
            ' Example: with xx=3 and i=100 this clears from B67 to row 184, column 13 (M). Clear
            ' removes both values and formatting.
            CurrentWSheet.Range(.Cells(67, 2), .Cells(69 + i + 15, 10 + xx)).Clear()
        End With

        'clear out data from node columns
        TestCell = CurrentWSheet.Application.Range("B67:Q80")
        TestCell.Cells.Clear()
    End Sub

    Private Sub ClearPriorInput()
        Dim CurrentWSheet As Excel.Worksheet = ExcelApp.ActiveSheet
        Dim WorksheetName As String
        Dim EC As Excel.Range

        WorksheetName = CurrentWSheet.Name

        ' Clears the two 30-row input blocks C6:P35 and C37:P66 and the strip I3:N3 of the active
        ' sheet. Row 36, between the two blocks, is left untouched.
        EC = CurrentWSheet.Application.Range("C6:P35")
        EC.Cells.Clear()
        EC = CurrentWSheet.Application.Range("C37:P66")
        EC.Cells.Clear()
        EC = CurrentWSheet.Application.Range("I3:N3")
        EC.Cells.Clear()

    End Sub

#End Region

    ''' <summary>
    ''' The ribbon button and the command bar button below both hand off to Examples.
    ''' </summary>
    Private Sub AdxRibbonButton10_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton10.OnClick
        Examples()
    End Sub

    Private Sub AdxCommandBarButton10_Click(ByVal sender As System.Object) Handles AdxCommandBarButton10.Click
        Examples()
    End Sub

End Class
