Imports System.Runtime.InteropServices
Imports System.Reflection
Imports AddinExpress.MSO

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' This casts the framework's current module to this class. CType throws if that instance
    ''' is of another type.
    ''' </summary>
    Public Shared ReadOnly Property CurrentInstance() As AddinModule
        Get
            ' When the framework has no current module, CType passes Nothing through, so callers
            ' get Nothing rather than an exception.
            Return CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance, AddinModule)
        End Get
    End Property

#Region " Add-in Express automatic code "
    ''' <summary>
    ''' SupportedApps is Excel only, so the host is cast straight to the Excel application.
    ''' </summary>
    Public ReadOnly Property ExcelApp() As Excel._Application
        Get
            ' The cast runs on every read rather than being cached, and a host that is not an
            ' Excel application would make CType throw InvalidCastException.
            Return CType(HostApplication, Excel._Application)
        End Get
    End Property
    ' Auto-generated code to register and initialize commands and controls.
    ' Visibility of InitializeComponent is modified by Add-in Express.
    ' Don't try to change it manually; use Add-in Express Manager to redesign components.

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddinModule))
        Me.XL2003 = New AddinExpress.MSO.ADXMainMenu(Me.components)
        Me.AdxCommandBarPopup1 = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.AdxCommandBarPopup2 = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.AdxCommandBarButton1 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton2 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton3 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton4 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton5 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton6 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarPopup3 = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.AdxCommandBarButton7 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton8 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton9 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarPopup4 = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.AdxCommandBarButton10 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.XL2007 = New AddinExpress.MSO.ADXRibbonTab(Me.components)
        Me.AdxRibbonGroup1 = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.AdxRibbonButton1 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonButton2 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonButton3 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonButton4 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonGroup2 = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.AdxRibbonButton5 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonButton6 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonGroup3 = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.AdxRibbonButton7 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonButton8 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonButton9 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonGroup4 = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.AdxRibbonButton10 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        '
        'XL2003
        '
        Me.XL2003.CommandBarName = "Worksheet Menu Bar"
        Me.XL2003.CommandBarTag = "661b8445-07f5-48a0-87be-93a5b1f3abda"
        Me.XL2003.Controls.Add(Me.AdxCommandBarPopup1)
        Me.XL2003.SupportedApp = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel
        Me.XL2003.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel
        Me.XL2003.UpdateCounter = 3
        '
        'AdxCommandBarPopup1
        '
        Me.AdxCommandBarPopup1.Caption = "2D Frame Eval"
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarPopup2)
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarButton5)
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarButton6)
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarPopup3)
        Me.AdxCommandBarPopup1.Controls.Add(Me.AdxCommandBarPopup4)
        Me.AdxCommandBarPopup1.ControlTag = "ae41788e-18fd-4524-be11-cc874c780d02"
        Me.AdxCommandBarPopup1.UpdateCounter = 1
        '
        'AdxCommandBarPopup2
        '
        Me.AdxCommandBarPopup2.Caption = "Solution Type"
        Me.AdxCommandBarPopup2.Controls.Add(Me.AdxCommandBarButton1)
        Me.AdxCommandBarPopup2.Controls.Add(Me.AdxCommandBarButton2)
        Me.AdxCommandBarPopup2.Controls.Add(Me.AdxCommandBarButton3)
        Me.AdxCommandBarPopup2.Controls.Add(Me.AdxCommandBarButton4)
        Me.AdxCommandBarPopup2.ControlTag = "d78e0450-abc5-457d-bc03-f6ef2f8047f1"
        Me.AdxCommandBarPopup2.UpdateCounter = 1
        '
        'AdxCommandBarButton1
        '
        Me.AdxCommandBarButton1.Caption = "Static"
        Me.AdxCommandBarButton1.ControlTag = "463ac30a-5595-47c8-92c0-35bce04c4fa0"
        Me.AdxCommandBarButton1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton1.UpdateCounter = 1
        '
        'AdxCommandBarButton2
        '
        Me.AdxCommandBarButton2.Caption = "Modal"
        Me.AdxCommandBarButton2.ControlTag = "25e6021e-4c03-4a38-b7ca-b04000e6b65a"
        Me.AdxCommandBarButton2.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton2.UpdateCounter = 1
        '
        'AdxCommandBarButton3
        '
        Me.AdxCommandBarButton3.Caption = "Harmonic Response"
        Me.AdxCommandBarButton3.ControlTag = "431a2658-5623-44d9-8dd6-8b718f072580"
        Me.AdxCommandBarButton3.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton3.UpdateCounter = 1
        '
        'AdxCommandBarButton4
        '
        Me.AdxCommandBarButton4.Caption = "Transient Response"
        Me.AdxCommandBarButton4.ControlTag = "9bb8da1a-9801-404e-9b3f-d62e04e9d545"
        Me.AdxCommandBarButton4.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton4.UpdateCounter = 1
        '
        'AdxCommandBarButton5
        '
        Me.AdxCommandBarButton5.Caption = "Show"
        Me.AdxCommandBarButton5.ControlTag = "9225724c-27f2-4039-81a5-3e674712c4fc"
        Me.AdxCommandBarButton5.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton5.UpdateCounter = 2
        '
        'AdxCommandBarButton6
        '
        Me.AdxCommandBarButton6.Caption = "Solve"
        Me.AdxCommandBarButton6.ControlTag = "7e6a3345-4ce1-45a5-96e1-79edc7c2c88f"
        Me.AdxCommandBarButton6.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton6.UpdateCounter = 2
        '
        'AdxCommandBarPopup3
        '
        Me.AdxCommandBarPopup3.Caption = "Results"
        Me.AdxCommandBarPopup3.Controls.Add(Me.AdxCommandBarButton7)
        Me.AdxCommandBarPopup3.Controls.Add(Me.AdxCommandBarButton8)
        Me.AdxCommandBarPopup3.Controls.Add(Me.AdxCommandBarButton9)
        Me.AdxCommandBarPopup3.ControlTag = "ef969ab0-29e1-45e6-8404-45212fb5a099"
        Me.AdxCommandBarPopup3.UpdateCounter = 1
        '
        'AdxCommandBarButton7
        '
        Me.AdxCommandBarButton7.Caption = "Chart Result vs Position"
        Me.AdxCommandBarButton7.ControlTag = "b84bc468-5489-41a3-bff6-80d9f3c35741"
        Me.AdxCommandBarButton7.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton7.UpdateCounter = 1
        '
        'AdxCommandBarButton8
        '
        Me.AdxCommandBarButton8.Caption = "Chart Result vs Time"
        Me.AdxCommandBarButton8.ControlTag = "f12d7ca7-bffc-4152-b0d4-c8c56fdad531"
        Me.AdxCommandBarButton8.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton8.UpdateCounter = 1
        '
        'AdxCommandBarButton9
        '
        Me.AdxCommandBarButton9.Caption = "Animate"
        Me.AdxCommandBarButton9.ControlTag = "5d3b6984-5153-41e7-9bf0-789837bba8bb"
        Me.AdxCommandBarButton9.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton9.UpdateCounter = 1
        '
        'AdxCommandBarPopup4
        '
        Me.AdxCommandBarPopup4.Caption = "Examples"
        Me.AdxCommandBarPopup4.Controls.Add(Me.AdxCommandBarButton10)
        Me.AdxCommandBarPopup4.ControlTag = "8c48e3e2-2df2-43b2-8f62-7d84edfb8a4b"
        Me.AdxCommandBarPopup4.UpdateCounter = 1
        '
        'AdxCommandBarButton10
        '
        Me.AdxCommandBarButton10.Caption = "2D Frame"
        Me.AdxCommandBarButton10.ControlTag = "4a0257c1-f710-42fb-bdd1-4392148a00c4"
        Me.AdxCommandBarButton10.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton10.UpdateCounter = 1
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "static frame.jpg")
        Me.ImageList1.Images.SetKeyName(1, "ModalFrame.jpg")
        Me.ImageList1.Images.SetKeyName(2, "HarmonicLoadFrame.jpg")
        Me.ImageList1.Images.SetKeyName(3, "TransientFrame.jpg")
        Me.ImageList1.Images.SetKeyName(4, "frame1.png")
        Me.ImageList1.Images.SetKeyName(5, "frame2.png")
        Me.ImageList1.Images.SetKeyName(6, "ChartPositionFrame.jpg")
        Me.ImageList1.Images.SetKeyName(7, "ChartTimeFrame.jpg")
        Me.ImageList1.Images.SetKeyName(8, "AnimatedFrame.jpg")
        Me.ImageList1.Images.SetKeyName(9, "Examples.png")
        '
        'XL2007
        '
        Me.XL2007.Caption = "2D Frame Eval"
        Me.XL2007.Controls.Add(Me.AdxRibbonGroup1)
        Me.XL2007.Controls.Add(Me.AdxRibbonGroup2)
        Me.XL2007.Controls.Add(Me.AdxRibbonGroup3)
        Me.XL2007.Controls.Add(Me.AdxRibbonGroup4)
        Me.XL2007.Id = "adxRibbonTab_45a4203ee656427f8cfcaf98632a4746"
        Me.XL2007.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'AdxRibbonGroup1
        '
        Me.AdxRibbonGroup1.Caption = "Solution Type"
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonButton1)
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonButton2)
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonButton3)
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonButton4)
        Me.AdxRibbonGroup1.Id = "adxRibbonGroup_7d9f1501a3414a17883993af85d9ccfa"
        Me.AdxRibbonGroup1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonGroup1.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'AdxRibbonButton1
        '
        Me.AdxRibbonButton1.Caption = "Static"
        Me.AdxRibbonButton1.Id = "adxRibbonButton_1c25bcfd48f24abbb807b83dad549652"
        Me.AdxRibbonButton1.Image = 0
        Me.AdxRibbonButton1.ImageList = Me.ImageList1
        Me.AdxRibbonButton1.ImageTransparentColor = System.Drawing.Color.White
        Me.AdxRibbonButton1.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonButton1.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonXControlSizeLarge
        '
        'AdxRibbonButton2
        '
        Me.AdxRibbonButton2.Caption = "Modal"
        Me.AdxRibbonButton2.Id = "adxRibbonButton_ce551c63cbc547a5a6ff77f6125c406e"
        Me.AdxRibbonButton2.Image = 1
        Me.AdxRibbonButton2.ImageList = Me.ImageList1
        Me.AdxRibbonButton2.ImageTransparentColor = System.Drawing.Color.White
        Me.AdxRibbonButton2.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonButton2.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonXControlSizeLarge
        '
        'AdxRibbonButton3
        '
        Me.AdxRibbonButton3.Caption = "Harmonic Response"
        Me.AdxRibbonButton3.Id = "adxRibbonButton_a5b5d8670ccd46bb802718647f2baf27"
        Me.AdxRibbonButton3.Image = 2
        Me.AdxRibbonButton3.ImageList = Me.ImageList1
        Me.AdxRibbonButton3.ImageTransparentColor = System.Drawing.Color.White
        Me.AdxRibbonButton3.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonButton3.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonXControlSizeLarge
        '
        'AdxRibbonButton4
        '
        Me.AdxRibbonButton4.Caption = "Transient Response"
        Me.AdxRibbonButton4.Id = "adxRibbonButton_63db4acee9104cad97c7925866e84e9c"
        Me.AdxRibbonButton4.Image = 3
        Me.AdxRibbonButton4.ImageList = Me.ImageList1
        Me.AdxRibbonButton4.ImageTransparentColor = System.Drawing.Color.White
        Me.AdxRibbonButton4.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonButton4.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonXControlSizeLarge
        '
        'AdxRibbonGroup2
        '
        Me.AdxRibbonGroup2.Caption = "Model"
        Me.AdxRibbonGroup2.Controls.Add(Me.AdxRibbonButton5)
        Me.AdxRibbonGroup2.Controls.Add(Me.AdxRibbonButton6)
        Me.AdxRibbonGroup2.Id = "adxRibbonGroup_208979e7c4874cc3b876a21eacd0dd40"
        Me.AdxRibbonGroup2.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonGroup2.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'AdxRibbonButton5
        '
        Me.AdxRibbonButton5.Caption = "Show"
        Me.AdxRibbonButton5.Id = "adxRibbonButton_340ec3e5219f44b7953106658c9e3256"
        Me.AdxRibbonButton5.Image = 4
        Me.AdxRibbonButton5.ImageList = Me.ImageList1
        Me.AdxRibbonButton5.ImageTransparentColor = System.Drawing.Color.White
        Me.AdxRibbonButton5.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonButton5.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonXControlSizeLarge
        '
        'AdxRibbonButton6
        '
        Me.AdxRibbonButton6.Caption = "Solve"
        Me.AdxRibbonButton6.Id = "adxRibbonButton_758b11b832f84d348c5dada2698e137d"
        Me.AdxRibbonButton6.Image = 5
        Me.AdxRibbonButton6.ImageList = Me.ImageList1
        Me.AdxRibbonButton6.ImageTransparentColor = System.Drawing.Color.White
        Me.AdxRibbonButton6.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonButton6.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonXControlSizeLarge
        '
        'AdxRibbonGroup3
        '
        Me.AdxRibbonGroup3.Caption = "Results"
        Me.AdxRibbonGroup3.Controls.Add(Me.AdxRibbonButton7)
        Me.AdxRibbonGroup3.Controls.Add(Me.AdxRibbonButton8)
        Me.AdxRibbonGroup3.Controls.Add(Me.AdxRibbonButton9)
        Me.AdxRibbonGroup3.Id = "adxRibbonGroup_af5f5c4a76854ad8b936e627f40eaeab"
        Me.AdxRibbonGroup3.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonGroup3.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'AdxRibbonButton7
        '
        Me.AdxRibbonButton7.Caption = "Chart Result vs Position"
        Me.AdxRibbonButton7.Id = "adxRibbonButton_5a2784783c354a5ca05175c16e1e4d28"
        Me.AdxRibbonButton7.Image = 6
        Me.AdxRibbonButton7.ImageList = Me.ImageList1
        Me.AdxRibbonButton7.ImageTransparentColor = System.Drawing.Color.White
        Me.AdxRibbonButton7.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonButton7.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonXControlSizeLarge
        '
        'AdxRibbonButton8
        '
        Me.AdxRibbonButton8.Caption = "Chart Result vs Time"
        Me.AdxRibbonButton8.Id = "adxRibbonButton_e4839b0e138745bab426471cf4204b8a"
        Me.AdxRibbonButton8.Image = 7
        Me.AdxRibbonButton8.ImageList = Me.ImageList1
        Me.AdxRibbonButton8.ImageTransparentColor = System.Drawing.Color.White
        Me.AdxRibbonButton8.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonButton8.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonXControlSizeLarge
        '
        'AdxRibbonButton9
        '
        Me.AdxRibbonButton9.Caption = "Animate"
        Me.AdxRibbonButton9.Id = "adxRibbonButton_0ea1f4ce37bd4fc5b8da7dc3eee7c825"
        Me.AdxRibbonButton9.Image = 8
        Me.AdxRibbonButton9.ImageList = Me.ImageList1
        Me.AdxRibbonButton9.ImageTransparentColor = System.Drawing.Color.White
        Me.AdxRibbonButton9.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonButton9.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonXControlSizeLarge
        '
        'AdxRibbonGroup4
        '
        Me.AdxRibbonGroup4.Caption = "Examples"
        Me.AdxRibbonGroup4.Controls.Add(Me.AdxRibbonButton10)
        Me.AdxRibbonGroup4.Id = "adxRibbonGroup_a920708b7a974f2ab551d086f864cbb8"
        Me.AdxRibbonGroup4.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonGroup4.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'AdxRibbonButton10
        '
        Me.AdxRibbonButton10.Caption = "2D Frame"
        Me.AdxRibbonButton10.Id = "adxRibbonButton_429d9ea9ed56406a8f6e352a1cc0e489"
        Me.AdxRibbonButton10.Image = 9
        Me.AdxRibbonButton10.ImageList = Me.ImageList1
        Me.AdxRibbonButton10.ImageTransparentColor = System.Drawing.Color.White
        Me.AdxRibbonButton10.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonButton10.Size = AddinExpress.MSO.ADXRibbonXControlSize.RibbonXControlSizeLarge
        '
        'AddinModule
        '
        Me.AddinName = "MiroZo"
        Me.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel

    End Sub
    ''' <summary>
    ''' This creates the container lazily, so a call made before InitializeComponent still gets
    ''' a non-null container.
    ''' </summary>
    Public Overrides Function GetContainer() As System.ComponentModel.IContainer
        ' InitializeComponent later assigns its own new Container to components, so a container
        ' handed out here before that call is no longer the one the field holds afterward.
        If components Is Nothing Then
            components = New System.ComponentModel.Container
        End If
        GetContainer = components
    End Function
    ''' <summary>
    ''' Runs when the assembly is registered for COM; this is where Add-in Express writes the
    ''' add-in's registration.
    ''' </summary>
    <ComRegisterFunction()> _
    Public Shared Sub AddinRegister(ByVal t As Type)
        AddinExpress.MSO.ADXAddinModule.ADXRegister(t)
    End Sub
    ''' <summary>
    ''' Runs on COM unregistration and removes what AddinRegister wrote.
    ''' </summary>
    <ComUnregisterFunction()> _
    Public Shared Sub AddinUnregister(ByVal t As Type)
        AddinExpress.MSO.ADXAddinModule.ADXUnregister(t)
    End Sub

    ''' <summary>
    ''' This only defers to the base class.
    ''' </summary>
    Public Overrides Sub UninstallControls()
        ' As written, removing the controls is left entirely to the base class; any cleanup of
        ' this module's own would sit around this call.
        MyBase.UninstallControls()
    End Sub
#End Region

    ''' <summary>
    ''' EnableVisualStyles must come before InitializeComponent, because it only affects
    ''' controls created after it runs.
    ''' </summary>
    Public Sub New()
        ' Visual Basic requires MyBase.New to be the constructor's first statement, so the base
        ' module is set up before any control is built.
        MyBase.New()

        'This call is required by the Component Designer.
        System.Windows.Forms.Application.EnableVisualStyles()
        InitializeComponent()

        'Please add any initialization to the Initialize handler
    End Sub

#Region " Command button Click event handlers "
    ''' <summary>
    ''' Each command has a ribbon button and a menu button that call the same routine. Keep each
    ''' pair pointing at the same routine.
    ''' </summary>
    Private Sub AdxRibbonButton1_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton1.OnClick
        ' The ribbon's control and pressed arguments are not passed on, because FrameStatic takes
        ' no arguments.
        FrameStatic()
    End Sub
    ''' <summary>
    ''' A command-bar Click supplies only the sender, unlike the ribbon's three-argument OnClick,
    ''' which is why each command needs two handlers.
    ''' </summary>
    Private Sub AdxCommandBarButton1_Click(ByVal sender As System.Object) Handles AdxCommandBarButton1.Click
        FrameStatic()
    End Sub

    Private Sub AdxRibbonButton2_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton2.OnClick
        FrameModal()
    End Sub
    Private Sub AdxCommandBarButton2_Click(ByVal sender As System.Object) Handles AdxCommandBarButton2.Click
        FrameModal()
    End Sub

    Private Sub AdxRibbonButton3_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton3.OnClick
        FrameHarmonic()
    End Sub
    Private Sub AdxCommandBarButton3_Click(ByVal sender As System.Object) Handles AdxCommandBarButton3.Click
        FrameHarmonic()
    End Sub

    Private Sub AdxRibbonButton4_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton4.OnClick
        FrameTransient()
    End Sub
    Private Sub AdxCommandBarButton4_Click(ByVal sender As System.Object) Handles AdxCommandBarButton4.Click
        FrameTransient()
    End Sub

    ''' <summary>
    ''' Show is also the first step of Solve, since both Solve handlers below call ShowFrame before
    ''' SolveFrame.
    ''' </summary>
    Private Sub AdxRibbonButton5_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton5.OnClick
        ShowFrame()
    End Sub
    Private Sub AdxCommandBarButton5_Click(ByVal sender As System.Object) Handles AdxCommandBarButton5.Click
        ShowFrame()
    End Sub

    Private Sub AdxRibbonButton6_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton6.OnClick
        ' Solve always runs ShowFrame before SolveFrame. The menu handler repeats the same two
        ' calls in the same order.
        ShowFrame()
        SolveFrame()
    End Sub
    Private Sub AdxCommandBarButton6_Click(ByVal sender As System.Object) Handles AdxCommandBarButton6.Click
        ShowFrame()
        SolveFrame()
    End Sub

    ''' <summary>
    ''' Unlike the Chart Result vs Position handlers below, no B3 check is made before AnimateFrame
    ''' runs.
    ''' </summary>
    Private Sub AdxRibbonButton9_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton9.OnClick
        AnimateFrame()
    End Sub
    Private Sub AdxCommandBarButton9_Click(ByVal sender As System.Object) Handles AdxCommandBarButton9.Click
        AnimateFrame()
    End Sub

    Private Sub AdxRibbonButton7_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton7.OnClick
        Dim ws As Excel.Worksheet
        Dim rng1 As Excel.Range
        ' A chart sheet gives no worksheet, so no B3 to read, and gets the message below.
        ws = TryCast(ExcelApp.ActiveSheet, Excel.Worksheet)
        ' With ws Nothing, ws?.Range yields Nothing, then rng1?.Cells(3, 2).Value short-circuits
        ' to Nothing and CStr(Nothing) gives an empty string, so the test fails without an
        ' exception.
        rng1 = CType(ws?.Range("A1"), Excel.Range)

        ' Cells(3, 2) is relative to A1, so this reads B3. Only a sheet whose B3 exactly
        ' matches one of these two titles goes on to the dialog. An empty B3 matches neither,
        ' so the message is shown.
        If CStr(rng1?.Cells(3, 2).Value) = "Harmonic Excitation 2D Frame Module" Or CStr(rng1?.Cells(3, 2).Value) = "Time History Excitation 2D Frame Module" Then
        Else

            ' The Then branch is empty, so only a non-matching B3 does anything here, which is
            ' this message and the early exit. Or evaluates both comparisons even when the first
            ' title matches, so B3 is read twice.
            MsgBox("This charting option is only available for the harmonic and time history excitation solutions.")
            ' Exit Sub keeps ShowFrameChartsDialogBox from running on a sheet that failed the
            ' check.
            Exit Sub
        End If

        ' This is reached only when B3 held one of the two titles exactly.
        ShowFrameChartsDialogBox()
    End Sub
    ''' <summary>
    ''' This is the menu twin of AdxRibbonButton7_OnClick, with the same B3 check; change both
    ''' together.
    ''' </summary>
    Private Sub AdxCommandBarButton7_Click(ByVal sender As System.Object) Handles AdxCommandBarButton7.Click
        Dim ws As Excel.Worksheet
        Dim rng1 As Excel.Range
        ws = TryCast(ExcelApp.ActiveSheet, Excel.Worksheet)
        ' As in the ribbon handler, an active sheet that is not a worksheet leaves ws and rng1
        ' Nothing, and the handler ends at the message rather than throwing.
        rng1 = CType(ws?.Range("A1"), Excel.Range)

        If CStr(rng1?.Cells(3, 2).Value) = "Harmonic Excitation 2D Frame Module" Or CStr(rng1?.Cells(3, 2).Value) = "Time History Excitation 2D Frame Module" Then
        Else

            ' The message text matches the ribbon handler's, so the user sees the same refusal
            ' from either the menu or the ribbon.
            MsgBox("This charting option is only available for the harmonic and time history excitation solutions.")
            Exit Sub
        End If

        ShowFrameChartsDialogBox()
    End Sub

#End Region

End Class
