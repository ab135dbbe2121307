Imports AddinExpress.MSO

Public Class AddinTests
    Private Shared ReadOnly Commands As String() = {"Static", "Modal", "Harmonic Response", "Transient Response", "Show", "Solve",
                                                    "Chart Result vs Position", "Chart Result vs Time", "Animate", "2D Frame"}

    <Fact>
    Public Sub RibbonTabAndMenuCarryTheTenCommands()
        Dim parts = New Host().Addin.GetContainer().Components
        Dim tab = parts.OfType(Of ADXRibbonTab)().Single()
        Dim menu = parts.OfType(Of ADXMainMenu)().Single().Controls.OfType(Of ADXCommandBarPopup)().Single()
        Assert.Equal({"2D Frame Eval", "2D Frame Eval"}, {tab.Caption, menu.Caption})
        Assert.Equal(Commands, Buttons(tab).OfType(Of ADXRibbonButton)().Select(Function(b) b.Caption))
        Assert.Equal(Commands, Buttons(menu).OfType(Of ADXCommandBarButton)().Select(Function(b) b.Caption))
    End Sub

    Private Shared Function Buttons(parent As ADXControlBase) As IEnumerable(Of System.ComponentModel.Component)
        Return parent.Controls.SelectMany(Function(c) If(TypeOf c Is ADXControlBase AndAlso CType(c, ADXControlBase).Controls.Count > 0,
                                                         Buttons(CType(c, ADXControlBase)), {c}))
    End Function

    ''' <summary>On a sheet with no module each command answers in its own way; the menu button answers as its ribbon twin.</summary>
    <Fact>
    Public Sub MenuButtonsDoWhatTheirRibbonTwinsDo()
        For Each caption In Commands
            Dim answers = If(caption = "2D Frame", {Answer.Dialog("Examples", Sub(f) f.Close())},
                          If(caption = "Solve", {Answer.Reply("OK"), Answer.Reply("OK")}, {Answer.Reply(If(Array.IndexOf(Commands, caption) < 4, "No", "OK"))}))
            Dim ribbon As New Host, menu As New Host
            ribbon.Press(caption, answers)
            menu.PressMenu(caption, answers)
            Assert.Equal(ribbon.Messages, menu.Messages)
        Next
    End Sub
End Class
