' Stand-in for Telerik's RadExpander, ExpandDirection and AnimationManager: the members that src/ calls, with
' the expander's template (a HeaderButton above the content) and no animation.
Imports System.Windows
Imports System.Windows.Controls

Namespace Telerik.Windows.Controls

    Public Enum ExpandDirection
        Down
    End Enum

    Public Class RadExpander
        Inherits Control
        Private root As StackPanel
        Private _IsExpanded As Boolean
        Public Property Header As Object
        Public Property Content As Object
        Public Property ExpandDirection As ExpandDirection
        Public Event Expanded As RoutedEventHandler
        Public Event Collapsed As RoutedEventHandler

        ' Each change raises Expanded or Collapsed at once, before the next layout.
        Public Property IsExpanded As Boolean
            Get
                Return _IsExpanded
            End Get
            Set(ByVal value As Boolean)
                If value = _IsExpanded Then Return
                _IsExpanded = value
                Silverlight.Plugin.Changed = True
                If value Then RaiseEvent Expanded(Me, New RoutedEventArgs()) Else RaiseEvent Collapsed(Me, New RoutedEventArgs())
            End Set
        End Property

        Friend Overrides Function VisualChildren() As IList(Of FrameworkElement)
            Return If(root Is Nothing, MyBase.VisualChildren(), {root})
        End Function

        ' The template is built when layout first reaches the expander; the content stands in it while expanded.
        Friend Overrides Function ArrangeChildren(ByVal w As Double, ByVal h As Double) As Double
            If root Is Nothing Then
                Dim headerButton As New Button With {.Name = "HeaderButton", .Content = Header}
                AddHandler headerButton.Click, Sub(sender, e) IsExpanded = Not IsExpanded
                root = New StackPanel()
                root.Children.Add(headerButton)
            End If
            If IsExpanded <> (root.Children.Count > 1) Then
                If IsExpanded Then root.Children.Add(Content) Else root.Children.RemoveAt(1)
            End If
            Return root.Arrange(Me, 0, 0, w, h)
        End Function
    End Class
End Namespace

Namespace Telerik.Windows.Controls.Animation

    ' Stores its settings; nothing is animated.
    Public NotInheritable Class AnimationManager
        Private Shared ReadOnly IsAnimationEnabledProperty As New DependencyProperty()
        Public Shared Property AnimationSpeedRatio As Double

        Public Shared Sub SetIsAnimationEnabled(ByVal element As DependencyObject, ByVal value As Boolean)
            element.SetValue(IsAnimationEnabledProperty, value)
        End Sub
    End Class
End Namespace
