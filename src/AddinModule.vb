' Declares the Add-in Express module class for Office as a COM-registered add-in, fixing its COM
' Guid and ProgId so Office can locate it. This part only declares the designer-created controls:
' a command-bar main menu with four popups and ten buttons, and a ribbon tab with four groups and
' ten buttons. Option Strict Off permits late-bound calls on Office objects whose types are known
' only at run time.
Option Strict Off
Option Explicit On 

Imports System.Resources
Imports AddinExpress.MSO

<System.Runtime.InteropServices.Guid("5796824A-0DD8-4837-BFA5-4A3FC214A98D"), System.Runtime.InteropServices.ProgId("MiroZo.AddinModule")> _
Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region " Component Designer generated code "

    ''' <summary>
    ''' XL2003 is the command-bar main menu and XL2007 is the ribbon tab; each is declared
    ''' WithEvents so that Handles clauses can attach event handlers to it and to its items.
    ''' </summary>
    Friend WithEvents XL2003 As AddinExpress.MSO.ADXMainMenu
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents XL2007 As AddinExpress.MSO.ADXRibbonTab
    ''' <summary>
    ''' The button fields are not numbered in declaration order, so match controls by name rather
    ''' than by position.
    ''' </summary>
    Friend WithEvents AdxCommandBarPopup1 As AddinExpress.MSO.ADXCommandBarPopup
    Friend WithEvents AdxCommandBarPopup2 As AddinExpress.MSO.ADXCommandBarPopup
    Friend WithEvents AdxCommandBarButton1 As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButton2 As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButton3 As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButton4 As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButton6 As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButton5 As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarPopup3 As AddinExpress.MSO.ADXCommandBarPopup
    Friend WithEvents AdxCommandBarButton7 As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButton8 As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarButton9 As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxCommandBarPopup4 As AddinExpress.MSO.ADXCommandBarPopup
    Friend WithEvents AdxCommandBarButton10 As AddinExpress.MSO.ADXCommandBarButton
    Friend WithEvents AdxRibbonGroup1 As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents AdxRibbonButton1 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButton2 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButton3 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButton4 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonGroup2 As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents AdxRibbonButton5 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButton6 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonGroup3 As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents AdxRibbonButton7 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButton8 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButton9 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonGroup4 As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents AdxRibbonButton10 As AddinExpress.MSO.ADXRibbonButton

    ''' <summary>
    ''' Holds the components created by the designer for this module.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

#End Region

End Class
