Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Silverlight
Imports SilverlightApplication1
Imports Telerik.Windows.Controls
Imports Xunit

' Each test starts App as the plug-in does and works the page as a user would.
Public Class MainPageTests

    Private Shared Function Find(ByVal host As Plugin, ByVal name As String) As Object
        Return host.App.RootVisual.FindName(name)
    End Function

    <Fact>
    Public Sub StartListsTheCompaniesAndTagsEachHeaderButtonWithItsRow()
        Dim host As New Plugin(New App(), 800, 300)
        Dim lines = host.Screen().Split(Environment.NewLine)
        Assert.Equal(Enumerable.Range(0, 11).Select(Function(row) $"{row * 20}: Company{row} | ContactName{row} |"), lines.Skip(1))
        Dim stack As StackPanel = Find(host, "expStack")
        For row = 0 To 10
            Dim template As FrameworkElement = VisualTreeHelper.GetChild(stack.Children(row), 0)
            Assert.Equal(Of Object)(row, template.FindName("HeaderButton").Tag)
        Next
    End Sub

    ' In a window 100 high scrolled to 20, Company3's header stands at 40 of the viewport, its bottom at 60.
    <Fact>
    Public Sub ExpandingBringsThePanelsBottomPlusMarginToTheViewportsBottomOneSecondLater()
        Dim host As New Plugin(New App(), 800, 100)
        Dim viewer As ScrollViewer = Find(host, "expSV")
        host.Scroll(20)
        host.Click("Company3")
        Assert.Equal(20.0, viewer.VerticalOffset)
        host.Wait(1100)
        Assert.Equal(20.0 + (60 + 100 - 100), viewer.VerticalOffset)
    End Sub

    <Fact>
    Public Sub ExpandingScrollsOnceOnly()
        Dim host As New Plugin(New App(), 800, 100)
        Dim viewer As ScrollViewer = Find(host, "expSV")
        host.Click("Company3")
        host.Wait(1100)
        host.Scroll(0)
        host.Wait(1100)
        Assert.Equal(0.0, viewer.VerticalOffset)
    End Sub

    ' In a window 100 high, collapsing Company1 brings Company2, at 40, to the top.
    <Fact>
    Public Sub CollapsingRealignsTheViewToTheNextPanel()
        Dim host As New Plugin(New App(), 800, 100)
        Dim viewer As ScrollViewer = Find(host, "expSV")
        host.Click("Company1")
        host.Click("Company1")
        Assert.Equal(40.0, viewer.VerticalOffset)
    End Sub

    ' Scrolled to 10, Company10 stands at 190; once it collapses the list ends at 20.
    <Fact>
    Public Sub CollapsingTheLastPanelRealignsTheViewToItself()
        Dim host As New Plugin(New App(), 800, 200)
        Dim viewer As ScrollViewer = Find(host, "expSV")
        host.Scroll(20)
        host.Click("Company10")
        host.Scroll(10)
        host.Click("Company10")
        Assert.Equal(20.0, viewer.VerticalOffset)
    End Sub

    <Fact>
    Public Sub CollapsingRealignsOnceOnly()
        Dim host As New Plugin(New App(), 800, 100)
        Dim viewer As ScrollViewer = Find(host, "expSV")
        host.Click("Company1")
        host.Click("Company1")
        host.Scroll(0)
        Assert.Equal(0.0, viewer.VerticalOffset)
    End Sub

    ' A panel collapsed by code at the start, with nothing focused: no realignment, then or on a later click.
    <Fact>
    Public Sub CollapsingWithNothingFocusedLeavesTheView()
        Dim host As New Plugin(New App(), 800, 100)
        Dim viewer As ScrollViewer = Find(host, "expSV")
        Dim panel As RadExpander = CType(Find(host, "expStack"), StackPanel).Children(3)
        panel.IsExpanded = True
        host.Wait(0)
        panel.IsExpanded = False
        host.Wait(0)
        host.Click("Company1")
        Assert.Equal(0.0, viewer.VerticalOffset)
    End Sub
End Class
