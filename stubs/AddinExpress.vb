' Stand-in for Add-in Express (namespace AddinExpress.MSO), which cannot be had on this machine.
' It holds only what the add-in calls: the module base class, the menu and ribbon controls with the
' properties InitializeComponent sets, and the events a click raises. Nothing here talks to Office:
' the host program hands the module its application and raises the clicks.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace AddinExpress.MSO

    Public Enum ADXOfficeHostApp
        ohaExcel = 1
    End Enum

    Public Enum ADXRibbons
        msrExcelWorkbook = 1
    End Enum

    Public Enum ADXRibbonXControlSize
        RibbonXControlSizeRegular = 0
        RibbonXControlSizeLarge = 1
    End Enum

    ''' <summary>The control a ribbon callback names; the buttons pass themselves.</summary>
    Public Interface IRibbonControl
        ReadOnly Property Id As String
    End Interface

    Public Class ADXAddinModule
        Inherits Component

        Private Shared _current As ADXAddinModule
        Private _host As Object

        Public Sub New()
            _current = Me
        End Sub

        Public Shared ReadOnly Property CurrentInstance As ADXAddinModule
            Get
                Return _current
            End Get
        End Property

        Public Property AddinName As String
        Public Property SupportedApps As ADXOfficeHostApp

        Public ReadOnly Property HostApplication As Object
            Get
                Return _host
            End Get
        End Property

        ''' <summary>Called by the host when it loads the add-in, as Office does, with its Application object.</summary>
        Public Sub OnConnection(Application As Object)
            _host = Application
            _current = Me
        End Sub

        Public Overridable Function GetContainer() As IContainer
            Return Nothing
        End Function

        Public Overridable Sub UninstallControls()
        End Sub

        ''' <summary>Office registration is not available here; registering does nothing.</summary>
        Public Shared Sub ADXRegister(t As Type)
        End Sub

        Public Shared Sub ADXUnregister(t As Type)
        End Sub
    End Class

    ''' <summary>Every control made with New X(container) adds itself to that container.</summary>
    Public MustInherit Class ADXControlBase
        Inherits Component

        Protected Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public ReadOnly Property Controls As New List(Of Component)
    End Class

    Public Class ADXMainMenu
        Inherits ADXControlBase
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
        Public Property CommandBarName As String
        Public Property CommandBarTag As String
        Public Property SupportedApp As ADXOfficeHostApp
        Public Property SupportedApps As ADXOfficeHostApp
        Public Property UpdateCounter As Integer
    End Class

    Public Class ADXCommandBarPopup
        Inherits ADXControlBase
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
        Public Property Caption As String
        Public Property ControlTag As String
        Public Property UpdateCounter As Integer
    End Class

    Public Class ADXCommandBarButton
        Inherits ADXControlBase
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
        Public Property Caption As String
        Public Property ControlTag As String
        Public Property ImageTransparentColor As Color
        Public Property UpdateCounter As Integer

        Public Event Click(sender As Object)

        ''' <summary>What Office does when the user clicks the menu button.</summary>
        Public Sub PerformClick()
            RaiseEvent Click(Me)
        End Sub
    End Class

    Public Class ADXRibbonTab
        Inherits ADXControlBase
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
        Public Property Caption As String
        Public Property Id As String
        Public Property Ribbons As ADXRibbons
    End Class

    Public Class ADXRibbonGroup
        Inherits ADXControlBase
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
        Public Property Caption As String
        Public Property Id As String
        Public Property ImageTransparentColor As Color
        Public Property Ribbons As ADXRibbons
    End Class

    Public Class ADXRibbonButton
        Inherits ADXControlBase
        Implements IRibbonControl
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
        Public Property Caption As String
        Public Property Id As String Implements IRibbonControl.Id
        Public Property Image As Integer
        Public Property ImageList As ImageList
        Public Property ImageTransparentColor As Color
        Public Property Ribbons As ADXRibbons
        Public Property Size As ADXRibbonXControlSize

        Public Event OnClick(sender As Object, control As IRibbonControl, pressed As Boolean)

        ''' <summary>What Office does when the user clicks the ribbon button.</summary>
        Public Sub PerformClick()
            RaiseEvent OnClick(Me, Me, False)
        End Sub
    End Class

End Namespace
