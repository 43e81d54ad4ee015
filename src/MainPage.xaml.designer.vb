Option Strict Off
Option Explicit On

<Microsoft.VisualBasic.CompilerServices.DesignerGeneratedAttribute()> _
Partial Public Class MainPage
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents LayoutRoot As System.Windows.Controls.Grid
    Friend WithEvents expSV As System.Windows.Controls.ScrollViewer
    Friend WithEvents expStack As System.Windows.Controls.StackPanel

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True

        'Load the XAML file for this Page
        Dim resourceLocater As System.Uri = New System.Uri("/SilverlightApplication1;component/MainPage.xaml", System.UriKind.Relative)
        Call System.Windows.Application.LoadComponent(Me, resourceLocater)
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), System.Windows.Controls.Grid)
        Me.expSV = CType(Me.FindName("expSV"), System.Windows.Controls.ScrollViewer)
        Me.expStack = CType(Me.FindName("expStack"), System.Windows.Controls.StackPanel)
    End Sub
    Private _contentLoaded As Boolean

End Class
