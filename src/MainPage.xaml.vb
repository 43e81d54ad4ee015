' Builds a scrolling list of eleven collapsible panels in code once the page has loaded, and moves
' the scroll position as panels open or close. Each panel's header and body are fixed-width grids
' of placeholder text numbered by the panel's index. After layout, each template's header button
' gets that index as its Tag. Expanding a panel starts a one-shot timer that scrolls the panel's
' lower edge into view. Collapsing a panel attaches a one-shot layout handler that matches the
' focused header by Tag, stores the next panel's template root in scrollTarget, and queues
' UpdateScroller to align it with the top.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports Telerik.Windows.Controls
Imports System.Windows.Media
Imports Telerik.Windows.Controls.Animation

Partial Public Class MainPage
    Inherits UserControl
    ''' <summary>
    ''' Template root of the panel to align with the viewport top; expSV_LayoutUpdated writes it and
    ''' UpdateScroller reads it, so it must be set before UpdateScroller runs.
    ''' </summary>
    Dim scrollTarget As FrameworkElement

    Public Sub New()
        ' Required to initialize variables
        InitializeComponent()
        ' The panels are built on Loaded rather than here, so expStack and expSV from the markup
        ' are already in the visual tree when children are added.
        AddHandler Me.Loaded, AddressOf MainPage_Loaded
    End Sub

    Private Sub MainPage_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        AddExpander()
    End Sub

    ''' <summary>
    ''' Runs only when queued from expSV_LayoutUpdated, after scrollTarget has been chosen for the
    ''' collapse that triggered it.
    ''' </summary>
    Private Sub UpdateScroller()
        ' scrollTarget's top edge, in expSV's coordinates, is brought to the top of the viewport.
        Dim transformBounds As GeneralTransform = scrollTarget.TransformToVisual(expSV)
        ' The rectangle starts at the target's margin offset and takes its rendered size; b.Top is
        ' the distance from expSV's top edge to that point.
        Dim b As Rect = transformBounds.TransformBounds(New Rect(New Point(scrollTarget.Margin.Left, scrollTarget.Margin.Top), scrollTarget.RenderSize))
        ' Example: with VerticalOffset 300 and b.Top 120, the new offset is 420, so the target's
        ' top lands at the viewport top; a negative b.Top scrolls up by that amount.
        expSV.ScrollToVerticalOffset(expSV.VerticalOffset + b.Top)
    End Sub

    Private Sub expanderPanel_Collapsed(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Scrolling is not done here; the handler waits for the next layout pass, so positions are
        ' read once the panel has collapsed.
        AddHandler expSV.LayoutUpdated, AddressOf expSV_LayoutUpdated
    End Sub

    Private Sub expanderPanel_Expanded(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' sender is expected to be a RadExpander, as AddExpander attaches this handler only to
        ' RadExpanders; any other sender leaves exp as Nothing and the next line fails.
        Dim exp As RadExpander = TryCast(sender, RadExpander)
        Dim transformBounds As GeneralTransform = exp.TransformToVisual(expSV)
        ' The bounds are taken now, when Expanded fires, and are not re-measured when the timer
        ' later scrolls.
        Dim b As Rect = transformBounds.TransformBounds(New Rect(New Point(exp.Margin.Left, exp.Margin.Top), exp.RenderSize))


        ' This measures how far the panel's bottom, plus a 100 pixel margin, extends past the
        ' visible area. For example, with b.Bottom 600 and ViewportHeight 500, the result is
        ' 600 + 100 - 500 = 200.
        Dim yscroll As Double = b.Bottom + 100 - expSV.ViewportHeight

        ' A new timer is made for every expansion, so two expansions within one second each scroll
        ' by their own yscroll.
        Dim timer As DispatcherTimer = New DispatcherTimer()
        timer.Interval = TimeSpan.FromMilliseconds(1000)

        ' The handler stops its timer after the first tick, so each expansion scrolls exactly
        ' once, about one second later.
        AddHandler timer.Tick, Sub(o, args)
                                   Dispatcher.BeginInvoke(Sub()
                                                              ' Tick already runs on the UI thread, so BeginInvoke
                                                              ' only queues the scroll. A negative yscroll (bottom
                                                              ' 300, viewport 500 gives -100) moves the offset up.
                                                              expSV.ScrollToVerticalOffset(expSV.VerticalOffset + yscroll)
                                                          End Sub)
                                   timer.Stop()
                               End Sub

        timer.Start()
       
    End Sub
    ''' <summary>
    ''' Creates eleven panels, for counter 0 through 10, and appends each one to expStack in that
    ''' order; expSV_LayoutUpdated later relies on this order.
    ''' </summary>
    Private Sub AddExpander()
        For counter As Integer = 0 To 10
            ' Declared inside the loop body so that every deferred lambda below keeps its own
            ' index; those lambdas run only after the loop has ended.
            Dim rowNumber As Integer = counter
            'Create a new Expander
            Dim expanderPanel As RadExpander = New RadExpander()
            ' Both handlers are attached per panel, so every panel's expand and collapse drives
            ' the scroll logic.
            AddHandler expanderPanel.Expanded, AddressOf expanderPanel_Expanded
            AddHandler expanderPanel.Collapsed, AddressOf expanderPanel_Collapsed

            AnimationManager.SetIsAnimationEnabled(expanderPanel, True)
            ' AnimationSpeedRatio is set on the AnimationManager type rather than on this panel,
            ' so it is not per panel; repeating it on every pass writes the same value.
            AnimationManager.AnimationSpeedRatio = 0.35
            'Add a Header and Content to it
            Dim headerGrid As Grid = New Grid()
            ' Header columns are 25, 250, 5, 330, 55 and 75 pixels wide, 740 in total; column 0
            ' stays empty and acts as a left spacer.
            Dim colDef00 As ColumnDefinition = New ColumnDefinition()
            colDef00.Width = New GridLength(25)
            headerGrid.ColumnDefinitions.Add(colDef00)
            Dim colDef0 As ColumnDefinition = New ColumnDefinition()
            colDef0.Width = New GridLength(250)
            headerGrid.ColumnDefinitions.Add(colDef0)
            Dim colDef1 As ColumnDefinition = New ColumnDefinition()
            colDef1.Width = New GridLength(5)
            headerGrid.ColumnDefinitions.Add(colDef1)
            Dim colDef2 As ColumnDefinition = New ColumnDefinition()
            colDef2.Width = New GridLength(330)
            headerGrid.ColumnDefinitions.Add(colDef2)
            Dim colDef3 As ColumnDefinition = New ColumnDefinition()
            colDef3.Width = New GridLength(55)
            headerGrid.ColumnDefinitions.Add(colDef3)
            Dim colDef4 As ColumnDefinition = New ColumnDefinition()
            colDef4.Width = New GridLength(75)
            headerGrid.ColumnDefinitions.Add(colDef4)

            Dim headerTextBlock As TextBlock = New TextBlock()
            headerTextBlock.TextAlignment = System.Windows.TextAlignment.Center
            headerTextBlock.FontWeight = System.Windows.FontWeights.Bold
            headerTextBlock.Foreground = New SolidColorBrush(Color.FromArgb(255, 0, 0, 0))
            headerTextBlock.TextWrapping = TextWrapping.Wrap
            ' For counter 3 this reads "Company3"; each TextBlock below that uses counter follows
            ' the same pattern.
            headerTextBlock.Text = "Company" & Convert.ToString(counter)
            headerTextBlock.SetValue(Grid.ColumnProperty, 1)
            headerGrid.Children.Add(headerTextBlock)

            ' Columns 2 and 4 each hold a "|" separator between the header fields.
            Dim headerTextBlockColMid As TextBlock = New TextBlock()
            headerTextBlockColMid.Foreground = New SolidColorBrush(Color.FromArgb(255, 0, 0, 0))
            headerTextBlockColMid.Text = "|"
            headerTextBlockColMid.SetValue(Grid.ColumnProperty, 2)
            headerGrid.Children.Add(headerTextBlockColMid)

            Dim headerTextBlockCol2 As TextBlock = New TextBlock()
            headerTextBlockCol2.TextAlignment = System.Windows.TextAlignment.Center
            headerTextBlockCol2.FontWeight = System.Windows.FontWeights.Bold
            headerTextBlockCol2.Foreground = New SolidColorBrush(Color.FromArgb(255, 0, 0, 0))
            headerTextBlockCol2.TextWrapping = TextWrapping.Wrap
            headerTextBlockCol2.Text = "ContactName" & Convert.ToString(counter)
            headerTextBlockCol2.SetValue(Grid.ColumnProperty, 3)
            headerGrid.Children.Add(headerTextBlockCol2)

            Dim headerTextBlockColMid2 As TextBlock = New TextBlock()
            headerTextBlockColMid2.Foreground = New SolidColorBrush(Color.FromArgb(255, 0, 0, 0))
            headerTextBlockColMid2.Text = "|"
            headerTextBlockColMid2.SetValue(Grid.ColumnProperty, 4)
            headerGrid.Children.Add(headerTextBlockColMid2)

            ' Placed in the last, 75 pixel column with a fixed 55 pixel width; no Click handler is
            ' attached to it here.
            Dim Btn As Button = New Button()
            Btn.Width = 55
            Btn.Cursor = Cursors.Hand
            Btn.SetValue(Grid.ColumnProperty, 5)
            headerGrid.Children.Add(Btn)

            expanderPanel.Header = headerGrid

            'Add content
            Dim contentGrid As Grid = New Grid()
            ' Body columns are 100, 150, 5, 150, 200, 5, 100 and 140 pixels wide: label, value and
            ' separator, then label, value and separator, then label and value.
            Dim colDef As ColumnDefinition = New ColumnDefinition()
            colDef.Width = New GridLength(100)
            contentGrid.ColumnDefinitions.Add(colDef)
            Dim colDef11 As ColumnDefinition = New ColumnDefinition()
            colDef11.Width = New GridLength(150)
            contentGrid.ColumnDefinitions.Add(colDef11)
            Dim colDef12 As ColumnDefinition = New ColumnDefinition()
            colDef12.Width = New GridLength(5)
            contentGrid.ColumnDefinitions.Add(colDef12)
            Dim colDef13 As ColumnDefinition = New ColumnDefinition()
            colDef13.Width = New GridLength(150)
            contentGrid.ColumnDefinitions.Add(colDef13)
            Dim colDef14 As ColumnDefinition = New ColumnDefinition()
            colDef14.Width = New GridLength(200)
            contentGrid.ColumnDefinitions.Add(colDef14)
            Dim colDef15 As ColumnDefinition = New ColumnDefinition()
            colDef15.Width = New GridLength(5)
            contentGrid.ColumnDefinitions.Add(colDef15)
            Dim colDef16 As ColumnDefinition = New ColumnDefinition()
            colDef16.Width = New GridLength(100)
            contentGrid.ColumnDefinitions.Add(colDef16)
            Dim colDef17 As ColumnDefinition = New ColumnDefinition()
            colDef17.Width = New GridLength(140)
            contentGrid.ColumnDefinitions.Add(colDef17)

            ' Row 0 is a 5 pixel gap, rows 1 and 2 keep the default star height and share the
            ' remaining height, row 3 (25 pixels) holds btnMore, and row 4 is a 10 pixel bottom
            ' gap.
            Dim row01 As RowDefinition = New RowDefinition()
            row01.Height = New GridLength(5)
            contentGrid.RowDefinitions.Add(row01)
            Dim row1 As RowDefinition = New RowDefinition()
            contentGrid.RowDefinitions.Add(row1)
            Dim row2 As RowDefinition = New RowDefinition()
            contentGrid.RowDefinitions.Add(row2)
            Dim row3 As RowDefinition = New RowDefinition()
            row3.Height = New GridLength(25)
            contentGrid.RowDefinitions.Add(row3)
            Dim row4 As RowDefinition = New RowDefinition()
            row4.Height = New GridLength(10)
            contentGrid.RowDefinitions.Add(row4)

            ' Labels are right-aligned in columns 0, 3 and 6 so they sit against their
            ' left-aligned values in columns 1, 4 and 7.
            Dim txtCompName01 As TextBlock = New TextBlock()
            txtCompName01.Text = "Company Name : "
            txtCompName01.TextAlignment = System.Windows.TextAlignment.Right
            txtCompName01.SetValue(Grid.ColumnProperty, 0)
            txtCompName01.SetValue(Grid.RowProperty, 1)
            contentGrid.Children.Add(txtCompName01)

            Dim txtCompName As TextBlock = New TextBlock()
            txtCompName.Text = "CompanyName" & Convert.ToString(counter)
            txtCompName.TextAlignment = System.Windows.TextAlignment.Left
            txtCompName.TextWrapping = TextWrapping.Wrap
            txtCompName.SetValue(Grid.ColumnProperty, 1)
            txtCompName.SetValue(Grid.RowProperty, 1)
            contentGrid.Children.Add(txtCompName)

            Dim txtContName As TextBlock = New TextBlock()

            Dim txtContName01 As TextBlock = New TextBlock()
            txtContName01.Text = "Contact Name : "
            txtContName01.TextAlignment = System.Windows.TextAlignment.Right
            txtContName01.SetValue(Grid.ColumnProperty, 0)
            txtContName01.SetValue(Grid.RowProperty, 2)
            contentGrid.Children.Add(txtContName01)

            txtContName.Text = "ContactName" & Convert.ToString(counter)
            txtContName.TextAlignment = System.Windows.TextAlignment.Left
            txtContName.TextWrapping = TextWrapping.Wrap
            txtContName.SetValue(Grid.ColumnProperty, 1)
            txtContName.SetValue(Grid.RowProperty, 2)
            contentGrid.Children.Add(txtContName)

            Dim txtPipeLine As TextBlock = New TextBlock()
            txtPipeLine.Text = "|"
            txtPipeLine.SetValue(Grid.ColumnProperty, 2)
            txtPipeLine.SetValue(Grid.RowProperty, 1)
            contentGrid.Children.Add(txtPipeLine)

            Dim txtPipeLine1 As TextBlock = New TextBlock()
            txtPipeLine1.Text = "|"
            txtPipeLine1.SetValue(Grid.ColumnProperty, 2)
            txtPipeLine1.SetValue(Grid.RowProperty, 2)
            contentGrid.Children.Add(txtPipeLine1)

            Dim txtEmail01 As TextBlock = New TextBlock()
            txtEmail01.Text = "Email : "
            txtEmail01.TextAlignment = System.Windows.TextAlignment.Right
            txtEmail01.SetValue(Grid.ColumnProperty, 3)
            txtEmail01.SetValue(Grid.RowProperty, 1)
            contentGrid.Children.Add(txtEmail01)

            Dim txtTelephone01 As TextBlock = New TextBlock()
            txtTelephone01.Text = "Telephone Number : "
            txtTelephone01.TextAlignment = System.Windows.TextAlignment.Right
            txtTelephone01.SetValue(Grid.ColumnProperty, 3)
            txtTelephone01.SetValue(Grid.RowProperty, 2)
            contentGrid.Children.Add(txtTelephone01)

            Dim txtEmail As TextBlock = New TextBlock()
            txtEmail.TextAlignment = TextAlignment.Left
            txtEmail.VerticalAlignment = Windows.VerticalAlignment.Stretch
            txtEmail.TextWrapping = TextWrapping.Wrap
            txtEmail.Text = "Email" & Convert.ToString(counter)
            txtEmail.SetValue(Grid.ColumnProperty, 4)
            txtEmail.SetValue(Grid.RowProperty, 1)
            contentGrid.Children.Add(txtEmail)

            Dim txtPipeLine2 As TextBlock = New TextBlock()
            txtPipeLine2.Text = "|"
            txtPipeLine2.SetValue(Grid.ColumnProperty, 5)
            txtPipeLine2.SetValue(Grid.RowProperty, 1)
            contentGrid.Children.Add(txtPipeLine2)


            Dim txtTelephone As TextBlock = New TextBlock()
            txtTelephone.Text = "Telephone" & Convert.ToString(counter)
            txtTelephone.TextAlignment = System.Windows.TextAlignment.Left
            txtTelephone.SetValue(Grid.ColumnProperty, 4)
            txtTelephone.SetValue(Grid.RowProperty, 2)
            contentGrid.Children.Add(txtTelephone)

            Dim txtPipeLine3 As TextBlock = New TextBlock()
            txtPipeLine3.Text = "|"
            txtPipeLine3.SetValue(Grid.ColumnProperty, 5)
            txtPipeLine3.SetValue(Grid.RowProperty, 2)
            contentGrid.Children.Add(txtPipeLine3)

            ' Unlike the other values, the End User Type and City values are fixed strings without
            ' counter.
            Dim txtEndUserType01 As TextBlock = New TextBlock()
            txtEndUserType01.Text = "End User Type : "
            txtEndUserType01.TextAlignment = System.Windows.TextAlignment.Right
            txtEndUserType01.SetValue(Grid.ColumnProperty, 6)
            txtEndUserType01.SetValue(Grid.RowProperty, 1)
            contentGrid.Children.Add(txtEndUserType01)

            Dim txtCity01 As TextBlock = New TextBlock()
            txtCity01.Text = "City : "
            txtCity01.TextAlignment = System.Windows.TextAlignment.Right
            txtCity01.SetValue(Grid.ColumnProperty, 6)
            txtCity01.SetValue(Grid.RowProperty, 2)
            contentGrid.Children.Add(txtCity01)

            Dim txtendusertype As TextBlock = New TextBlock()
            txtendusertype.Text = "EndUserType"
            txtendusertype.TextAlignment = System.Windows.TextAlignment.Left
            txtendusertype.TextWrapping = TextWrapping.Wrap
            txtendusertype.SetValue(Grid.ColumnProperty, 7)
            txtendusertype.SetValue(Grid.RowProperty, 1)
            contentGrid.Children.Add(txtendusertype)

            Dim txtcity As TextBlock = New TextBlock()
            txtcity.Text = "City"
            txtcity.TextAlignment = System.Windows.TextAlignment.Left
            txtcity.TextWrapping = TextWrapping.Wrap
            txtcity.SetValue(Grid.ColumnProperty, 7)
            txtcity.SetValue(Grid.RowProperty, 2)
            contentGrid.Children.Add(txtcity)

            ' Sits under the Email and Telephone values in column 4, row 3, left-aligned inside
            ' that 200 pixel column; no Click handler is attached here.
            Dim btnMore As New Button
            btnMore.Width = 80
            btnMore.HorizontalAlignment = Windows.HorizontalAlignment.Left
            btnMore.Cursor = Cursors.Hand
            btnMore.SetValue(Grid.ColumnProperty, 4)
            btnMore.SetValue(Grid.RowProperty, 3)
            contentGrid.Children.Add(btnMore)

            expanderPanel.Content = contentGrid
            expanderPanel.ExpandDirection = ExpandDirection.Down
            ' Panels are added in index order, so a panel's position in expStack matches the Tag
            ' its header button receives.
            expStack.Children.Add(expanderPanel)
            ' Deferred because the panel's template is not part of the visual tree until the panel
            ' has been added and laid out; reading child 0 right away would find no template root.
            Dispatcher.BeginInvoke(Sub()

                                       Dim templateRoot As FrameworkElement = TryCast(VisualTreeHelper.GetChild(expanderPanel, 0), FrameworkElement)
                                       If templateRoot IsNot Nothing Then
                                           Dim headerButton As Control = TryCast(templateRoot.FindName("HeaderButton"), Control)

                                           ' This Tag, 0 to 10, is the key expSV_LayoutUpdated
                                           ' compares with the focused element's Tag to find which
                                           ' panel's header has focus.
                                           headerButton.Tag = rowNumber
                                       End If
                                   End Sub)
        Next

    End Sub
    ''' <summary>
    ''' Runs on the first layout pass after a collapse and detaches itself on every path, so it acts
    ''' once per collapse; left attached, it would run again on every later layout pass.
    ''' </summary>
    Private Sub expSV_LayoutUpdated(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim focused As FrameworkElement = TryCast(FocusManager.GetFocusedElement(), FrameworkElement)
        ' With nothing focused there is no panel to realign to; the handler is still detached.
        If focused Is Nothing Then
            RemoveHandler expSV.LayoutUpdated, AddressOf expSV_LayoutUpdated
            Return
        End If

        Dim transformBounds As GeneralTransform = focused.TransformToVisual(expSV)
        Dim b As Rect = transformBounds.TransformBounds(New Rect(New Point(focused.Margin.Left, focused.Margin.Top), focused.RenderSize))

        ' i counts from 1, so i equals maxIndex exactly on the last child; with eleven panels that
        ' is i = 11.
        Dim maxIndex As Integer = CType(expSV.Content, StackPanel).Children.Count

        Dim focusedFound As Boolean = False
        Dim i As Integer = 1

        ' The loop casts every child of expSV's content StackPanel to RadExpander, so that panel
        ' must hold only RadExpanders.
        For Each exp As RadExpander In CType(expSV.Content, StackPanel).Children
            Dim templateRoot As FrameworkElement = TryCast(VisualTreeHelper.GetChild(exp, 0), FrameworkElement)

            ' A panel without a template root is skipped, but i still advances, so i keeps
            ' matching the panel's position.
            If templateRoot IsNot Nothing Then
                Dim headerButton As Control = TryCast(templateRoot.FindName("HeaderButton"), Control)
                ' Set on the panel after the focused one. Example: focus on the header tagged 4
                ' (the fifth panel) makes the sixth panel the target.
                If focusedFound Then

                    scrollTarget = templateRoot
                    Exit For
                End If

                ' A match happens only when the focused element is one of the header buttons
                ' tagged in AddExpander. If nothing matches, scrollTarget keeps the value it had
                ' from an earlier collapse.
                If headerButton.Tag = focused.Tag Then
                    focusedFound = True
                    ' When the focused header belongs to the last panel there is no next panel, so
                    ' that panel becomes its own target; with Tag 10, i = 11 = maxIndex.
                    If i = maxIndex Then
                        scrollTarget = templateRoot
                        Exit For
                    End If
                End If
            End If

            i += 1
        Next

        ' Queued rather than called directly, so the scroll runs after this layout event has
        ' finished, using the scrollTarget chosen above.
        Dispatcher.BeginInvoke(New Action(AddressOf UpdateScroller))

        ' Removed here as well as on the early return, so the handler never stays attached after
        ' it has run once.
        RemoveHandler expSV.LayoutUpdated, AddressOf expSV_LayoutUpdated

    End Sub
    Private Sub Button_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

    End Sub
End Class
