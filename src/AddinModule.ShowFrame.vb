' Reads the module title from cell B3 of the active worksheet and calls the display routine for
' whichever of the four known 2D frame modules it matches. Any other title only shows a warning
' box.
Option Strict Off
Option Explicit On

Imports System
Imports AddinExpress.MSO
Imports Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports VB = Microsoft.VisualBasic
Imports Excel = Microsoft.Office.Interop.Excel


Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "Collection classes declaration"
#End Region

#Region "Merged events"
#End Region

#Region "Shared/static methods"
#End Region

#Region "Class events"
#End Region

#Region "Class methods"
    Private Sub ShowFrame()
        Dim rng As Excel.Range
        Dim ws As Excel.Worksheet
        ws = ExcelApp.ActiveSheet
        rng = ws.Range("A1")
        Dim strTitle As String
        Dim strMessage As String
        Dim response As VB.MsgBoxResult
        Dim style As VB.MsgBoxStyle
        Dim title As String

        ' Cells(3, 2) counts from A1, so this reads B3. Option Strict Off lets the cell's Object
        ' value convert to String implicitly. An empty cell matches no title and falls through to
        ' the warning.
        strTitle = rng.Cells(3, 2).Value
        If strTitle = "Static 2D Frame Module" Then
            ShowStatic2DFrame()
        ElseIf strTitle = "Modal 2D Frame Module" Then
            ShowModal2DFrame()
        ElseIf strTitle = "Harmonic Excitation 2D Frame Module" Then
            ShowHarmonicExcitation2DFrame()
        ElseIf strTitle = "Time History Excitation 2D Frame Module" Then
            ShowTimeHistoryExcitation2DFrame()
        Else
            strMessage = "2D Frame module title not recognized.  Please check."
            style = MsgBoxStyle.OkOnly
            title = "2D Frame"
            ' The OK-only box needs no decision, so response is never checked afterwards.
            response = MsgBox(strMessage, style, title)
        End If
    End Sub
#End Region

End Class
