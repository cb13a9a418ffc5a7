Imports DemoApplication

''' <summary>
''' Checks app-bar docking on the demo forms by driving their controls, simulated drag messages and
''' the real mouse pointer. It then compares each form's bounds with rectangles built from the
''' primary screen's working area. Docked is the expected-bounds rule every docking assertion uses,
''' so it must change whenever the docked geometry does. Each test gets a fresh surface collection
''' from the FormTest constructor and has its forms closed by FormTest.Dispose.
''' </summary>
Public Class AppBarTests
    Inherits FormTest

    ''' <summary>
    ''' Left and Top bars start at the working area's top-left corner and span its full height or
    ''' width. Right and Bottom bars are measured back from the far edge. With a working area of 0,0
    ''' to 1920,1040 and a docked width of 150, a Right bar runs from 1770,0 to 1920,1040. Every
    ''' other edge value falls to the Bottom case.
    ''' </summary>
    Private Function Docked(ByVal edge As AppBarSurface.DockEdges, ByVal size As Size) As Rectangle
        Select Case edge
            Case AppBarSurface.DockEdges.Left
                Return New Rectangle(WorkingArea.Left, WorkingArea.Top, size.Width, WorkingArea.Height)
            Case AppBarSurface.DockEdges.Top
                Return New Rectangle(WorkingArea.Left, WorkingArea.Top, WorkingArea.Width, size.Height)
            Case AppBarSurface.DockEdges.Right
                Return Rectangle.FromLTRB(WorkingArea.Right - size.Width, WorkingArea.Top, WorkingArea.Right, WorkingArea.Bottom)
            Case Else
                Return Rectangle.FromLTRB(WorkingArea.Left, WorkingArea.Bottom - size.Height, WorkingArea.Right, WorkingArea.Bottom)
        End Select
    End Function

    <Fact>
    Public Sub ComboDocksAtEachEdgeWithTheDemoLayoutsAndFloatPutsTheFormBack()
        Dim floating As New Rectangle(300, 300, 300, 360)
        Dim form As DmoMainForm = Open(Of DmoMainForm)(floating)
        Dim appBar As AppBarSurface = Surface(form).AppBar
        ' Docking is enabled first; without this click a dock request is refused, as the next test
        ' shows.
        Raise(form.chkEnableAppBar)

        For Each edge As AppBarSurface.DockEdges In New AppBarSurface.DockEdges() {AppBarSurface.DockEdges.Left, AppBarSurface.DockEdges.Top, AppBarSurface.DockEdges.Right, AppBarSurface.DockEdges.Bottom}
            ' Combo index 0 means floating, so each edge sits one past its enum value. Left lands
            ' on index 1, which the reverse check after the loop relies on.
            form.cboDockEdge.SelectedIndex = edge + 1
            Assert.Equal(edge, appBar.Dock)
            Assert.Equal(Docked(edge, appBar.DockedSize), form.Bounds)
            Dim vertical As Boolean = edge = AppBarSurface.DockEdges.Left OrElse edge = AppBarSurface.DockEdges.Right
            Assert.Equal(vertical, form.lblVertical.Visible)
            Assert.Equal(Not vertical, form.lblHorizontal.Visible)
        Next

        ' Setting Dock in code must move the combo too, so the two stay in step in both
        ' directions.
        appBar.Dock = AppBarSurface.DockEdges.Left
        Assert.Equal(1, form.cboDockEdge.SelectedIndex)

        ' Floating restores the exact bounds the form had before it first docked and removes the
        ' vertical demo layout.
        form.cboDockEdge.SelectedIndex = 0
        Assert.Equal(floating, form.Bounds)
        Assert.False(form.lblVertical.Visible)
        Assert.True(form.btnSecondForm.Visible)
    End Sub

    <Fact>
    Public Sub DisabledAppBarStaysFloating()
        Dim form As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(300, 300, 300, 360))

        ' chkEnableAppBar is never clicked here, so the combo snaps back to the float entry and
        ' the form keeps its bounds.
        form.cboDockEdge.SelectedIndex = 2

        Assert.Equal(AppBarSurface.DockEdges.Float, Surface(form).AppBar.Dock)
        Assert.Equal(0, form.cboDockEdge.SelectedIndex)
        Assert.Equal(New Rectangle(300, 300, 300, 360), form.Bounds)
    End Sub

    <Fact>
    Public Sub SecondBarOnTheSameEdgeIsPushedOffTheFirst()
        Dim first As AnotherForm = Open(Of AnotherForm)(New Rectangle(300, 300, 200, 200))
        Dim second As AnotherForm = Open(Of AnotherForm)(New Rectangle(600, 300, 200, 200))

        Surface(first).AppBar.Dock = AppBarSurface.DockEdges.Left
        ' The second bar docks after the first on the same edge, so its area starts where the
        ' first one ends instead of overlapping it.
        Surface(second).AppBar.Dock = AppBarSurface.DockEdges.Left

        Assert.Equal(first.Right, second.Left)
        Assert.Equal(Surface(second).AppBar.DockedSize.Width, second.Width)
    End Sub

    <Fact>
    Public Sub DraggingAgainstTheEdgeDocksAndDraggingAwayFloats()
        Dim form As AnotherForm = Open(Of AnotherForm)(New Rectangle(300, 300, 200, 200))
        Dim appBar As AppBarSurface = Surface(form).AppBar

        ' A proposed rectangle 20 pixels past the working area's left edge is enough to dock. The
        ' rectangle Drag returns is the docked one.
        Assert.Equal(Docked(AppBarSurface.DockEdges.Left, appBar.DockedSize), Drag(form, New Rectangle(WorkingArea.Left - 20, 300, 200, 200)))
        Assert.Equal(AppBarSurface.DockEdges.Left, appBar.Dock)

        ' Dragging 50 pixels in from the edge undocks. The proposed height is the docked height,
        ' but the result keeps the 200 by 200 floating size at the new position.
        Assert.Equal(New Rectangle(WorkingArea.Left + 50, 100, 200, 200), Drag(form, New Rectangle(WorkingArea.Left + 50, 100, 200, WorkingArea.Height)))
        Assert.Equal(AppBarSurface.DockEdges.Float, appBar.Dock)
    End Sub

    <Fact>
    Public Sub AutoHideOnTopTaskbarAndSizableChangeTheDockedBar()
        Dim form As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(300, 300, 300, 360))
        Dim appBar As AppBarSurface = Surface(form).AppBar
        Raise(form.chkEnableAppBar)
        form.cboDockEdge.SelectedIndex = 1
        Dim docked As Rectangle = form.Bounds
        ' A point in the far corner, well away from the bar docked at the left.
        Dim outside As New Point(WorkingArea.Right - 5, WorkingArea.Bottom - 5)

        ' Only the real pointer moves; the program's own message loop hides and shows the bar.
        Assert.True(form.chkAutoHide.Checked)
        Cursor.Position = outside
        RunMessageLoop()
        ' Once hidden, the bar keeps only a 4-pixel strip inside the working area.
        Assert.Equal(4, Rectangle.Intersect(form.Bounds, WorkingArea).Width)
        Cursor.Position = New Point(WorkingArea.Left, WorkingArea.Top + 100)
        RunMessageLoop()
        Assert.Equal(docked, form.Bounds)
        ' This click turns auto-hide off, after which the pointer leaving no longer moves the bar.
        Raise(form.chkAutoHide)
        Cursor.Position = outside
        RunMessageLoop()
        Assert.Equal(docked, form.Bounds)

        Raise(form.chkAppBarOnTop)
        Assert.True(form.TopMost)

        Raise(form.chkAppBarTaskbar)
        Assert.False(appBar.ShowInTaskBar)

        ' A docked, sizable bar is sized on its inner edge (WMSZ_RIGHT at the left edge).
        Raise(form.chkAppBarSizable)
        ' Sizing edge 2 is the inner edge of a left bar, so the extra 30 pixels become the new
        ' docked width.
        Drag(form, New Rectangle(docked.X, docked.Y, docked.Width + 30, docked.Height), 2)
        Assert.Equal(docked.Width + 30, appBar.DockedSize.Width)
        Assert.Equal(docked.Width + 30, form.Width)

        ' Auto-hide goes back on here. With AutoResetAutoHide set, floating the bar clears it.
        Raise(form.chkAutoHide)
        appBar.AutoResetAutoHide = True
        form.cboDockEdge.SelectedIndex = 0
        Assert.False(appBar.AutoHide)
    End Sub

    ''' <summary>
    ''' Lets the message loop run for half a second, as the program's would while the user waits.
    ''' </summary>
    Private Shared Sub RunMessageLoop()
        ' Pumping against the wall clock gives timers and mouse-tracking messages time to run,
        ' which a fixed number of DoEvents calls would not guarantee.
        Dim until As Date = Date.Now.AddMilliseconds(500)
        Do While Date.Now < until
            Application.DoEvents()
        Loop
    End Sub
End Class
