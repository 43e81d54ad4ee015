' Stand-in for the Silverlight runtime's System.Windows.Controls: the controls and panels that src/ calls,
' each laying itself out as DESIGN.md describes.
Imports System.Windows.Media

Namespace System.Windows.Controls

    Public Class UIElementCollection
        Inherits ObjectModel.Collection(Of FrameworkElement)

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As FrameworkElement)
            MyBase.InsertItem(index, item)
            Silverlight.Plugin.Changed = True
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            Silverlight.Plugin.Changed = True
        End Sub
    End Class

    Public MustInherit Class Panel
        Inherits FrameworkElement
        Public ReadOnly Property Children As New UIElementCollection()

        Friend Overrides Function VisualChildren() As IList(Of FrameworkElement)
            Return Children
        End Function
    End Class

    Public Class StackPanel
        Inherits Panel

        ''' <summary>
        ''' There is no Orientation here: children always stack downwards at the panel's full width,
        ''' while Silverlight's StackPanel can also stack them side by side.
        ''' </summary>
        Friend Overrides Function ArrangeChildren(ByVal w As Double, ByVal h As Double) As Double
            Dim y As Double = 0
            For Each child In Children
                y += child.Arrange(Me, 0, y, w, Double.NaN)
            Next
            Return If(Double.IsNaN(h), y, h)
        End Function
    End Class

    Public Class ColumnDefinition
        ''' <summary>
        ''' Left unset, a column is 0 wide here, because the structure's Value defaults to 0. In
        ''' Silverlight an unset column width is one star, sharing the remaining width.
        ''' </summary>
        Public Property Width As GridLength
    End Class

    Public Class RowDefinition
        ''' <summary>
        ''' An unset row is auto here, sized to its tallest child. In Silverlight an unset row
        ''' height is one star, sharing the remaining height.
        ''' </summary>
        Public Property Height As New GridLength(Double.NaN)
    End Class

    Public Class Grid
        Inherits Panel
        Public Shared ReadOnly RowProperty As New DependencyProperty()
        Public Shared ReadOnly ColumnProperty As New DependencyProperty()
        Public ReadOnly Property ColumnDefinitions As New List(Of ColumnDefinition)
        Public ReadOnly Property RowDefinitions As New List(Of RowDefinition)

        ' Rows are stacked, a row with a Height taking it and an auto row its tallest child; with no rows, one
        ' row takes the height that the parent gives. Columns stand side by side at their widths.
        Friend Overrides Function ArrangeChildren(ByVal w As Double, ByVal h As Double) As Double
            Dim rows = If(RowDefinitions.Count = 0, {h}, RowDefinitions.Select(Function(r) r.Height.Value).ToArray())
            Dim widths = If(ColumnDefinitions.Count = 0, {w}, ColumnDefinitions.Select(Function(c) c.Width.Value).ToArray())
            Dim heights = rows.Select(Function(r) If(Double.IsNaN(r), 0, r)).ToArray()
            For Each child In Children
                Dim row As Integer = child.GetValue(RowProperty), column As Integer = child.GetValue(ColumnProperty)
                Dim height = child.Arrange(Me, widths.Take(column).Sum(), 0, widths(column), rows(row))
                If Double.IsNaN(rows(row)) Then heights(row) = Math.Max(heights(row), height)
            Next
            For Each child In Children
                child.Position = New Point(child.Position.X, heights.Take(CInt(child.GetValue(RowProperty))).Sum())
            Next
            Return heights.Sum()
        End Function
    End Class

    Public Class TextBlock
        Inherits FrameworkElement
        Public Property Text As String
        Public Property TextAlignment As TextAlignment
        Public Property TextWrapping As TextWrapping
        Public Property FontWeight As FontWeight
        Public Property Foreground As Brush
    End Class

    Public Class Control
        Inherits FrameworkElement
    End Class

    ' A content control is as high as its content.
    Public Class ContentControl
        Inherits Control
        Private _Content As Object

        Public Property Content As Object
            Get
                Return _Content
            End Get
            Set(ByVal value As Object)
                _Content = value
                Silverlight.Plugin.Changed = True
            End Set
        End Property

        Friend Overrides Function VisualChildren() As IList(Of FrameworkElement)
            Dim child = TryCast(Content, FrameworkElement)
            Return If(child Is Nothing, MyBase.VisualChildren(), {child})
        End Function

        Friend Overrides Function ArrangeChildren(ByVal w As Double, ByVal h As Double) As Double
            Dim child = TryCast(Content, FrameworkElement)
            Return If(child Is Nothing, MyBase.ArrangeChildren(w, h), child.Arrange(Me, 0, 0, w, h))
        End Function
    End Class

    Public Class UserControl
        Inherits ContentControl
    End Class

    Public Class Button
        Inherits ContentControl
        Public Event Click As RoutedEventHandler

        Friend Sub OnClick()
            RaiseEvent Click(Me, New RoutedEventArgs())
        End Sub
    End Class

    ' Its content takes the height it needs and is shifted up by VerticalOffset, kept within the scrollable range.
    Public Class ScrollViewer
        Inherits ContentControl
        Public ReadOnly Property VerticalOffset As Double
        Public ReadOnly Property ViewportHeight As Double
        Friend ExtentHeight As Double

        ' Only a move of the offset is a change.
        Public Sub ScrollToVerticalOffset(ByVal offset As Double)
            If Within(offset) = VerticalOffset Then Return
            _VerticalOffset = Within(offset)
            Silverlight.Plugin.Changed = True
        End Sub

        Private Function Within(ByVal offset As Double) As Double
            Return Math.Max(0, Math.Min(offset, ExtentHeight - ViewportHeight))
        End Function

        Friend Overrides Function ArrangeChildren(ByVal w As Double, ByVal h As Double) As Double
            Dim child = TryCast(Content, FrameworkElement)
            _ViewportHeight = h
            ExtentHeight = If(child Is Nothing, 0, child.Arrange(Me, 0, 0, w, Double.NaN))
            _VerticalOffset = Within(VerticalOffset)
            If child IsNot Nothing Then child.Position = New Point(0, -VerticalOffset)
            Return h
        End Function
    End Class
End Namespace
