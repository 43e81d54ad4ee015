' Stand-in for the Silverlight runtime: the System.Windows, System.Windows.Media, System.Windows.Input and
' System.Windows.Threading types and members that src/ calls, with a plain layout and no renderer.
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading

Namespace System.Windows

    Public Class DependencyProperty
    End Class

    Public Class DependencyObject
        Private ReadOnly values As New Dictionary(Of DependencyProperty, Object)

        Public ReadOnly Property Dispatcher As Dispatcher
            Get
                Return Threading.Dispatcher.Current
            End Get
        End Property

        Public Sub SetValue(ByVal dp As DependencyProperty, ByVal value As Object)
            values(dp) = value
            Silverlight.Plugin.Changed = True
        End Sub

        ''' <summary>
        ''' An unset property gives Nothing here, while Silverlight returns the default value
        ''' registered for that property.
        ''' </summary>
        Public Function GetValue(ByVal dp As DependencyProperty) As Object
            Dim value As Object = Nothing
            values.TryGetValue(dp, value)
            Return value
        End Function
    End Class

    Public Class FrameworkElement
        Inherits DependencyObject
        ' Set by layout: the element's visual parent and its position there.
        Friend Parent As FrameworkElement
        Friend Position As Point

        Public Property Name As String
        Public Property Tag As Object
        Public Property Margin As Thickness
        Public Property Width As Double = Double.NaN
        Public Property HorizontalAlignment As HorizontalAlignment
        Public Property VerticalAlignment As VerticalAlignment
        Public Property Cursor As Input.Cursor
        Public Property RenderSize As Size
        Public Event Loaded As RoutedEventHandler
        Public Event LayoutUpdated As EventHandler

        Friend Sub OnLoaded()
            RaiseEvent Loaded(Me, New RoutedEventArgs())
        End Sub

        Friend Sub OnLayoutUpdated()
            RaiseEvent LayoutUpdated(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Searches this element and then its visual children depth first, template parts included.
        ''' Silverlight's FindName looks names up in the XAML namescope instead, which keeps
        ''' template parts apart.
        ''' </summary>
        Public Function FindName(ByVal name As String) As Object
            If Me.Name = name Then Return Me
            For Each child In VisualChildren()
                Dim found = child.FindName(name)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Public Function TransformToVisual(ByVal visual As FrameworkElement) As GeneralTransform
            Dim mine = Origin(), theirs = visual.Origin()
            Return New GeneralTransform(mine.X - theirs.X, mine.Y - theirs.Y)
        End Function

        ' The element's position in the window.
        Friend Function Origin() As Point
            Dim start = If(Parent Is Nothing, New Point(), Parent.Origin())
            Return New Point(start.X + Position.X, start.Y + Position.Y)
        End Function

        Friend Overridable Function VisualChildren() As IList(Of FrameworkElement)
            Return Array.Empty(Of FrameworkElement)()
        End Function

        ' Lays the element out at (x, y) in its parent, w wide unless it has a Width; h is the height that the
        ' parent gives it, or NaN where the height comes from the content. Returns the height it takes.
        Friend Function Arrange(ByVal parent As FrameworkElement, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double) As Double
            Me.Parent = parent
            Position = New Point(x, y)
            ' Margin and the alignment properties are stored but never read by this layout,
            ' whereas Silverlight's layout offsets and shrinks an element's slot by its Margin.
            If Not Double.IsNaN(Width) Then w = Width
            Dim height = ArrangeChildren(w, h)
            RenderSize = New Size(w, height)
            Return height
        End Function

        ' An element with no content, such as a TextBlock, is one line high.
        Friend Overridable Function ArrangeChildren(ByVal w As Double, ByVal h As Double) As Double
            ' A TextBlock is 20 high whatever its text, wrapping or font, unlike Silverlight,
            ' which measures the text.
            Return If(Double.IsNaN(h), 20, h)
        End Function
    End Class

    Public Class Application
        Public Property RootVisual As FrameworkElement
        Public Event Startup As StartupEventHandler

        Friend Sub OnStartup()
            RaiseEvent Startup(Me, New StartupEventArgs())
        End Sub

        ' Reads "/Assembly;component/Path", XAML embedded in that assembly, into the component.
        Public Shared Sub LoadComponent(ByVal component As Object, ByVal resourceLocator As Uri)
            Dim parts = resourceLocator.OriginalString.TrimStart("/"c).Split(";component/")
            Dim assembly = AppDomain.CurrentDomain.GetAssemblies().First(Function(a) a.GetName().Name = parts(0))
            For Each child In XElement.Load(assembly.GetManifestResourceStream(parts(1))).Elements()
                AddChild(component, Create(child))
            Next
        End Sub

        Private Shared Function Create(ByVal element As XElement) As FrameworkElement
            Dim type = GetType(Application).Assembly.GetTypes().First(Function(t) t.Name = element.Name.LocalName)
            Dim created As FrameworkElement = Activator.CreateInstance(type)
            ' Only the Name attribute is read, and x:Name matches too by its local name. Every
            ' other attribute is ignored, so properties set in the XAML keep their defaults here,
            ' unlike Silverlight's XAML parser.
            created.Name = element.Attributes().FirstOrDefault(Function(a) a.Name.LocalName = "Name")?.Value
            For Each child In element.Elements()
                AddChild(created, Create(child))
            Next
            Return created
        End Function

        Private Shared Sub AddChild(ByVal parent As Object, ByVal child As FrameworkElement)
            If TypeOf parent Is Panel Then parent.Children.Add(child) Else parent.Content = child
        End Sub
    End Class

    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub RoutedEventHandler(ByVal sender As Object, ByVal e As RoutedEventArgs)

    Public Class StartupEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub StartupEventHandler(ByVal sender As Object, ByVal e As StartupEventArgs)

    Public Structure Point
        Public X, Y As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure

    Public Structure Size
        Public Width, Height As Double

        Public Sub New(ByVal width As Double, ByVal height As Double)
            Me.Width = width
            Me.Height = height
        End Sub
    End Structure

    Public Structure Rect
        Public X, Y, Width, Height As Double

        Public Sub New(ByVal location As Point, ByVal size As Size)
            X = location.X
            Y = location.Y
            Width = size.Width
            Height = size.Height
        End Sub

        Public ReadOnly Property Top As Double
            Get
                Return Y
            End Get
        End Property

        Public ReadOnly Property Bottom As Double
            Get
                Return Y + Height
            End Get
        End Property
    End Structure

    Public Structure Thickness
        ''' <summary>
        ''' Only Left and Top exist here; Silverlight's Thickness also has Right and Bottom.
        ''' </summary>
        Public Left, Top As Double
    End Structure

    ''' <summary>
    ''' There is no unit type here, so there are no star lengths; Silverlight's GridLength also
    ''' carries Auto, Pixel or Star.
    ''' </summary>
    Public Structure GridLength
        ' NaN for an auto length.
        Public ReadOnly Value As Double

        Public Sub New(ByVal value As Double)
            Me.Value = value
        End Sub
    End Structure

    Public Structure FontWeight
        Friend Weight As Integer
    End Structure

    Public NotInheritable Class FontWeights
        Public Shared ReadOnly Bold As New FontWeight With {.Weight = 700}
    End Class

    Public Enum TextAlignment
        Center
        Left
        Right
    End Enum

    Public Enum TextWrapping
        Wrap
    End Enum

    Public Enum HorizontalAlignment
        Left
    End Enum

    Public Enum VerticalAlignment
        Stretch
    End Enum
End Namespace

Namespace System.Windows.Media

    Public Class Brush
    End Class

    Public Class SolidColorBrush
        Inherits Brush
        Public ReadOnly Color As Color

        Public Sub New(ByVal color As Color)
            Me.Color = color
        End Sub
    End Class

    Public Structure Color
        Public A, R, G, B As Byte

        Public Shared Function FromArgb(ByVal a As Byte, ByVal r As Byte, ByVal g As Byte, ByVal b As Byte) As Color
            Return New Color With {.A = a, .R = r, .G = g, .B = b}
        End Function
    End Structure

    ' Moves a rectangle by the offset between two elements.
    Public Class GeneralTransform
        Private ReadOnly dx, dy As Double

        Friend Sub New(ByVal dx As Double, ByVal dy As Double)
            Me.dx = dx
            Me.dy = dy
        End Sub

        Public Function TransformBounds(ByVal rect As Rect) As Rect
            Return New Rect(New Point(rect.X + dx, rect.Y + dy), New Size(rect.Width, rect.Height))
        End Function
    End Class

    Public NotInheritable Class VisualTreeHelper
        Public Shared Function GetChild(ByVal reference As DependencyObject, ByVal childIndex As Integer) As DependencyObject
            Dim children = DirectCast(reference, FrameworkElement).VisualChildren()
            Return If(childIndex < children.Count, children(childIndex), Nothing)
        End Function
    End Class
End Namespace

Namespace System.Windows.Input

    Public Class Cursor
    End Class

    Public NotInheritable Class Cursors
        Public Shared ReadOnly Hand As New Cursor()
    End Class

    Public NotInheritable Class FocusManager
        Friend Shared Focused As Object

        Public Shared Function GetFocusedElement() As Object
            Return Focused
        End Function
    End Class
End Namespace

Namespace System.Windows.Threading

    ' One for the program: work queued here runs after each layout pass, in order, until none is left.
    Public Class Dispatcher
        Friend Shared ReadOnly Current As New Dispatcher()
        Friend ReadOnly Queue As New Queue(Of Action)
        Friend ReadOnly Timers As New List(Of DispatcherTimer)

        Public Sub BeginInvoke(ByVal work As Action)
            Queue.Enqueue(work)
        End Sub
    End Class

    ' Ticks every Interval of real time from Start until Stop.
    Public Class DispatcherTimer
        Friend Due As Date
        Public Property Interval As TimeSpan
        Public Event Tick As EventHandler

        Public Sub Start()
            Due = Date.UtcNow + Interval
            If Not Dispatcher.Current.Timers.Contains(Me) Then Dispatcher.Current.Timers.Add(Me)
        End Sub

        Public Sub [Stop]()
            Dispatcher.Current.Timers.Remove(Me)
        End Sub

        Friend Sub OnTick()
            Due += Interval
            RaiseEvent Tick(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
