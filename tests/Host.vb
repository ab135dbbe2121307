Imports System.Reflection
Imports AddinExpress.MSO

''' <summary>
''' Plays Excel and the user for the tests: a stand-in Excel with one empty sheet, the add-in made
''' through its ProgId and connected, and the buttons pressed by caption. While a button runs, a
''' timer answers the message boxes and dialogs it opens, in the order the test gives.
''' </summary>
Public Class Host
    Public ReadOnly App As New Excel.Application
    Public ReadOnly Addin As MiroZo.AddinModule
    ''' <summary>The text of every message box shown, answered or not.</summary>
    Public ReadOnly Messages As New List(Of String)

    Private ReadOnly _answers As New Queue(Of Answer)
    Private ReadOnly _handled As New HashSet(Of Form)
    Private ReadOnly _unexpected As New List(Of String)
    Private _seenSince As Date

    Public Sub New()
        Addin = CType(CreateObject("MiroZo.AddinModule"), MiroZo.AddinModule)
        Addin.OnConnection(App)
    End Sub

    Public ReadOnly Property Sheet As Excel.Worksheet
        Get
            Return CType(App.ActiveSheet, Excel.Worksheet)
        End Get
    End Property

    Default Public Property Cell(address As String) As Object
        Get
            Return Sheet.Range(address).Value
        End Get
        Set(value As Object)
            Sheet.Range(address).Value = value
        End Set
    End Property

    ''' <summary>Writes the values into one row, from the cell named on.</summary>
    Public Sub Fill(address As String, ParamArray values() As Object)
        For i = 0 To values.Length - 1
            Sheet.Range(address).Cells(1, i + 1).Value = values(i)
        Next
    End Sub

    Public Function Chart(name As String) As Excel.Chart
        Return CType(Sheet.ChartObjects(name), Excel.ChartObject).Chart
    End Function

    ''' <summary>Clicks the ribbon button with this caption, answering what it opens in order.</summary>
    Public Sub Press(caption As String, ParamArray answers() As Answer)
        Dim button = Addin.GetContainer().Components.OfType(Of ADXRibbonButton)().Single(Function(b) b.Caption = caption)
        Run(Sub() button.PerformClick(), answers)
    End Sub

    ''' <summary>Clicks the menu button with this caption, answering what it opens in order.</summary>
    Public Sub PressMenu(caption As String, ParamArray answers() As Answer)
        Dim button = Addin.GetContainer().Components.OfType(Of ADXCommandBarButton)().Single(Function(b) b.Caption = caption)
        Run(Sub() button.PerformClick(), answers)
    End Sub

    ''' <summary>Calls one of the add-in's own routines by name, answering what it opens in order.</summary>
    Public Function Invoke(routine As String, args() As Object, ParamArray answers() As Answer) As Object
        Dim found = GetType(MiroZo.AddinModule).GetMethod(routine, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim result As Object = Nothing
        Run(Sub() result = found.Invoke(Addin, args), answers)
        Return result
    End Function

    Private Sub Run(action As Action, answers() As Answer)
        _answers.Clear() : _unexpected.Clear()
        For Each a In answers : _answers.Enqueue(a) : Next
        _seenSince = Date.MinValue
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, AddressOf Answer_Tick
            timer.Start()
            Try
                action()
            Catch ex As TargetInvocationException
                Throw ex.InnerException
            Finally
                timer.Stop()
            End Try
        End Using
        If _unexpected.Count > 0 Then Throw New Exception("Unexpected: " & String.Join(" | ", _unexpected))
        If _answers.Count > 0 Then Throw New Exception("Not asked: " & String.Join(", ", _answers.Select(Function(a) If(a.FormName, "message box"))))
    End Sub

    Private Sub Answer_Tick(sender As Object, e As EventArgs)
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            If _handled.Contains(f) OrElse Not f.Visible Then Continue For
            Dim isMessage As Boolean = f.GetType().Name = "MessageBoxForm"
            If isMessage Then Messages.Add(MessageText(f))
            Dim nextAnswer As Answer = If(_answers.Count > 0, _answers.Peek(), Nothing)
            Dim fits As Boolean = nextAnswer IsNot Nothing AndAlso If(nextAnswer.FormName Is Nothing, isMessage, f.GetType().Name = nextAnswer.FormName)
            If fits Then
                If _seenSince = Date.MinValue Then _seenSince = Date.Now
                If (Date.Now - _seenSince).TotalMilliseconds < nextAnswer.AfterMs Then
                    If isMessage Then Messages.RemoveAt(Messages.Count - 1)
                    Continue For
                End If
                _answers.Dequeue()
                _seenSince = Date.MinValue
                _handled.Add(f)
                nextAnswer.Act(f)
                Return
            End If
            If isMessage OrElse f.Modal Then
                _unexpected.Add(If(isMessage, "message: " & Messages.Last(), "dialog " & f.GetType().Name))
                _handled.Add(f)
                f.Close()
                Return
            End If
        Next
    End Sub

    Private Shared Function MessageText(f As Form) As String
        Dim field = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(field Is Nothing, f.Text, CStr(field.GetValue(f)))
    End Function
End Class

''' <summary>What the user does with one message box or dialog.</summary>
Public Class Answer
    ''' <summary>The dialog's class name; Nothing for a message box.</summary>
    Public FormName As String
    Public Act As Action(Of Form)
    ''' <summary>How long the form stays up before the user acts.</summary>
    Public AfterMs As Integer

    ''' <summary>Clicks the message box button that reads so ("Yes", "No", "OK", "Cancel").</summary>
    Public Shared Function Reply(button As String) As Answer
        Return New Answer With {.Act = Sub(f) Click(f, button)}
    End Function

    Public Shared Function Dialog(formName As String, act As Action(Of Form), Optional afterMs As Integer = 0) As Answer
        Return New Answer With {.FormName = formName, .Act = act, .AfterMs = afterMs}
    End Function

    Public Shared Function Ctl(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls.Find(name, True).Single(), T)
    End Function

    Public Shared Sub Tick(f As Form, ParamArray names() As String)
        For Each name In names
            Ctl(Of CheckBox)(f, name).Checked = True
        Next
    End Sub

    Public Shared Sub Click(f As Form, text As String)
        AllControls(f).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = text).PerformClick()
    End Sub

    Private Shared Function AllControls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function
End Class
