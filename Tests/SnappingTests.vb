Imports DemoApplication

''' <summary>
''' Checks edge snapping while moving and sizing, hooking between surfaces, group dragging by a
''' master, release of hooks, and the checkboxes that switch these behaviours.
''' </summary>
Public Class SnappingTests
    Inherits FormTest

    <Fact>
    Public Sub DraggedFormSnapsToFormAndScreenEdgeAndHooksThere()
        Dim master As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(400, 100, 300, 300))
        Dim other As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(100, 500, 200, 200))

        ' Dropping the form 6 px past the master's right edge at 700 pulls it back to 700. The
        ' hook is registered on both sides, each with the mirrored type.
        Assert.Equal(700, Drag(other, New Rectangle(706, 150, 200, 200)).Left)
        Assert.Contains(StickyHook.HookTypes.LeftRightHook, HookTypes(Surface(other), Surface(master)))
        Assert.Contains(StickyHook.HookTypes.RightLeftHook, HookTypes(Surface(master), Surface(other)))

        ' A third form dropped 6 px inside the working area's left edge snaps to that edge and is
        ' hooked left-right to Surfaces(0).
        Dim third As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(100, 600, 200, 200))
        Assert.Equal(WorkingArea.Left, Drag(third, New Rectangle(WorkingArea.Left + 6, 600, 200, 200)).Left)
        Assert.Contains(StickyHook.HookTypes.LeftRightHook, HookTypes(Surface(third), Surfaces(0)))
    End Sub

    <Fact>
    Public Sub SizingSnapsOnlyTheSizedEdge()
        Dim lower As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(500, 500, 300, 300))
        ' The upper form's bottom is sized to 100+394=494, 6 px above the lower form's top at 500.
        ' Only that edge snaps, to 500, while left, top and width stay.
        Dim upper As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(520, 100, 300, 200))

        ' WMSZ_BOTTOM, with the bottom edge dragged to 6 px above the other form's top.
        Assert.Equal(Rectangle.FromLTRB(520, 100, 820, 500), Drag(upper, New Rectangle(520, 100, 300, 394), 6))
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub MasterDragsItsHookedGroup(ByVal fastMovement As Boolean)
        Dim master As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(100, 100, 300, 300))
        Dim member As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(500, 150, 200, 200))
        ' The member is dropped 5 px right of the master's right edge at 400, so it is hooked
        ' before the master moves.
        Drag(member, New Rectangle(405, 150, 200, 200))
        ' Both movement modes must carry the group the same way.
        master.chkFastMovement.Checked = fastMovement

        ' Moving the master by (50, 40) moves the hooked member by the same offset, from (400,150)
        ' to (450,190).
        Drag(master, New Rectangle(150, 140, 300, 300))

        Assert.Equal(New Point(150, 140), master.Location)
        Assert.Equal(New Point(450, 190), member.Location)
    End Sub

    <Fact>
    Public Sub HookHoldsUntilMouseMovesAwayThenReleasesOnBothSides()
        Dim master As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(100, 100, 300, 300))
        Dim member As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(405, 150, 200, 200))
        ' HookTo places the member at x=400 against the master and registers the hook on both
        ' sides before any drag.
        Surface(member).HookTo(Surface(master), StickyHook.HookTypes.LeftRightHook)
        Cursor.Position = New Point(900, 900)

        ' The mouse stays put: the hook holds the form at the edge.
        Assert.Equal(400, Drag(member, New Rectangle(430, 150, 200, 200)).Left)

        ' With the extra Drag arguments, the move to 440 is kept rather than pulled back, and the
        ' hook is then gone from both surfaces.
        Assert.Equal(440, Drag(member, New Rectangle(440, 150, 200, 200), 0, 40).Left)
        Assert.Empty(HookTypes(Surface(member), Surface(master)))
        Assert.Empty(HookTypes(Surface(master), Surface(member)))
    End Sub

    <Fact>
    Public Sub RestrictMovementKeepsFormOnScreenAndNonStickyFormNeitherSnapsNorHooks()
        Dim master As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(400, 100, 300, 300))
        Dim other As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(705, 100, 200, 200))
        ' Dragging in place 5 px beyond the master's right edge hooks the form, and the restrict
        ' option is already on for this form.
        Drag(other, New Rectangle(705, 100, 200, 200))
        Assert.True(other.chkRestrictMovement.Checked)

        ' A drop 50 px left of the working area and 50 px below its bottom is clamped so the whole
        ' 200x200 form stays inside: X becomes the left edge, and Y becomes the bottom minus 200.
        Assert.Equal(New Point(WorkingArea.Left, WorkingArea.Bottom - 200), Drag(other, New Rectangle(WorkingArea.Left - 50, WorkingArea.Bottom - 150, 200, 200)).Location)

        Drag(other, New Rectangle(705, 100, 200, 200))
        Assert.NotEmpty(HookTypes(Surface(master), Surface(other)))
        ' Clearing IsSticky through its checkbox also removes the existing hook on the master's
        ' side. A later drop 6 px off the edge, at 706, stays unsnapped.
        other.chkIsSticky.Checked = False
        Assert.Empty(HookTypes(Surface(master), Surface(other)))
        Assert.Equal(706, Drag(other, New Rectangle(706, 100, 200, 200)).Left)
    End Sub

    <Fact>
    Public Sub HookToPutsFormAgainstTargetAndRegistersBothSides()
        Dim master As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(100, 100, 300, 300))
        Dim other As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(600, 500, 200, 200))

        Surface(other).HookTo(Surface(master), StickyHook.HookTypes.LeftRightHook)

        Assert.Equal(New Point(400, 100), other.Location)
        Assert.Contains(StickyHook.HookTypes.LeftRightHook, HookTypes(Surface(other), Surface(master)))
        Assert.Contains(StickyHook.HookTypes.RightLeftHook, HookTypes(Surface(master), Surface(other)))
    End Sub

    <Fact>
    Public Sub CheckBoxesSetTheSurfaceProperties()
        Dim form As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(100, 100, 300, 360))
        Dim sticky As StickySurface = Surface(form)

        ' Each checkbox is raised once. The asserts show that this leaves IsMasterSurface,
        ' IsSticky and RestrictMovement False and FastMovement True.
        Raise(form.chkToggleMaster)
        Raise(form.chkIsSticky)
        Raise(form.chkFastMovement)
        Raise(form.chkRestrictMovement)

        Assert.False(sticky.IsMasterSurface)
        Assert.False(sticky.IsSticky)
        Assert.True(sticky.FastMovement)
        Assert.False(sticky.RestrictMovement)
    End Sub
End Class
