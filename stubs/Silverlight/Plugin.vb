' Stand-in for the browser plug-in's part: it starts a Silverlight application in a window, lays the page out
' after each change, runs the dispatcher and its timers on the machine's clock, takes the user's clicks and
' scrolls, and gives the screen as text.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading

Namespace Silverlight

    Public Class Plugin
        ' Set by every change that asks for a new layout pass.
        Friend Shared Changed As Boolean
        Public ReadOnly Property App As Application
        Private ReadOnly width, height As Double

        Public Sub New(ByVal app As Application, ByVal width As Double, ByVal height As Double)
            Dispatcher.Current.Queue.Clear()
            Dispatcher.Current.Timers.Clear()
            FocusManager.Focused = Nothing
            Me.App = app
            Me.width = width
            Me.height = height
            app.OnStartup()
            For Each element In Tree(app.RootVisual)
                element.OnLoaded()
            Next
            Changed = True
            Run()
        End Sub

        ' Lays the page out after each change, every element raising LayoutUpdated, and runs queued work in
        ' order until nothing is left.
        Private Sub Run()
            Do
                If Changed Then
                    App.RootVisual.Arrange(Nothing, 0, 0, width, height)
                    Changed = False
                    For Each element In Tree(App.RootVisual)
                        element.OnLayoutUpdated()
                    Next
                ElseIf Dispatcher.Current.Queue.Count > 0 Then
                    Dispatcher.Current.Queue.Dequeue()()
                Else
                    Return
                End If
            Loop
        End Sub

        Private Shared Function Tree(ByVal root As FrameworkElement) As List(Of FrameworkElement)
            Dim all As New List(Of FrameworkElement) From {root}
            For Each child In root.VisualChildren()
                all.AddRange(Tree(child))
            Next
            Return all
        End Function

        Private ReadOnly Property Viewer As ScrollViewer
            Get
                Return Tree(App.RootVisual).OfType(Of ScrollViewer)().First()
            End Get
        End Property

        ' The texts whose top lies inside the viewport, top to bottom and left to right, with their Y there.
        Private Function Shown() As List(Of KeyValuePair(Of Double, TextBlock))
            Dim page = Viewer
            Dim top = page.Origin().Y, bottom = top + page.ViewportHeight
            Return (From block In Tree(App.RootVisual).OfType(Of TextBlock)()
                    Let place = block.Origin()
                    Where place.Y >= top AndAlso place.Y < bottom
                    Order By place.Y, place.X
                    Select New KeyValuePair(Of Double, TextBlock)(place.Y - top, block)).ToList()
        End Function

        ' The mouse clicks the text where it shows; the nearest Button around it takes focus and is clicked.
        ' False where the text shows nowhere.
        Public Function Click(ByVal text As String) As Boolean
            Dim element As FrameworkElement = Shown().FirstOrDefault(Function(shownText) shownText.Value.Text.Trim() = text).Value
            If element Is Nothing Then Return False
            Do Until element Is Nothing OrElse TypeOf element Is Button
                element = element.Parent
            Loop
            If element IsNot Nothing Then
                FocusManager.Focused = element
                DirectCast(element, Button).OnClick()
                Run()
            End If
            Return True
        End Function

        ' The user drags the scroll bar of the page's ScrollViewer.
        Public Sub Scroll(ByVal offset As Double)
            Viewer.ScrollToVerticalOffset(offset)
            Run()
        End Sub

        ' Real time passes while the dispatcher runs queued work and due timers.
        Public Sub Wait(ByVal milliseconds As Integer)
            Dim until = Date.UtcNow.AddMilliseconds(milliseconds)
            Do
                Run()
                Dim timers = Dispatcher.Current.Timers
                Dim due = If(timers.Count = 0, until, timers.Min(Function(t) t.Due))
                If due > until Then due = until
                If due > Date.UtcNow Then System.Threading.Thread.Sleep(due - Date.UtcNow)
                For Each dueTimer In timers.Where(Function(t) t.Due <= Date.UtcNow).ToList()
                    dueTimer.OnTick()
                Next
            Loop While Date.UtcNow < until
            Run()
        End Sub

        ' "offset O of M, viewport H", then each line of text inside the viewport as "Y: text text …".
        Public Function Screen() As String
            Dim page = Viewer
            Dim lines As New List(Of String) From {String.Format(CultureInfo.InvariantCulture, "offset {0} of {1}, viewport {2}",
                page.VerticalOffset, Math.Max(0, page.ExtentHeight - page.ViewportHeight), page.ViewportHeight)}
            For Each line In Shown().GroupBy(Function(shownText) shownText.Key)
                lines.Add(line.Key.ToString(CultureInfo.InvariantCulture) & ": " & String.Join(" ", line.Select(Function(shownText) shownText.Value.Text.Trim())))
            Next
            Return String.Join(Environment.NewLine, lines)
        End Function
    End Class
End Namespace
