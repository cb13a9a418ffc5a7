Option Explicit On
Option Strict On

Imports System.Drawing

Namespace MagForms
Partial Public NotInheritable Class StickySurface

#Region " Snapping "
    ''' <summary>
    ''' Moves the proposed rectangle so that an edge within m_snapPixels of another surface's edge,
    ''' or of its screen's working area, lies on that edge. With a sizing side only that edge takes
    ''' part: the hook found there becomes the active hook, and the caller sizes the form to it. An
    ''' active hook holds the form until the mouse has moved more than m_snapPixels from the hook's
    ''' MouseDownPos. RestrictMovement then keeps a moved rectangle inside the working area. When
    ''' targets is given, only those surfaces are snapped to.
    ''' </summary>
    Private Sub SnapPosition(ByRef bounds As Rectangle, ByVal mouse As Point, ByVal lastMouse As Point, ByVal targets As ArrayList, ByVal snapX As Boolean, ByVal snapY As Boolean, ByRef snappedX As Boolean, ByRef snappedY As Boolean, ByVal isGroupMove As Boolean, ByVal xSide As SnapSide, ByVal ySide As SnapSide)
        ' While the form is sized, an axis whose edges stay put is not snapped.
        If m_moveState = MoveState.Dragging Then
            snapX = snapX AndAlso xSide <> SnapSide.None
            snapY = snapY AndAlso ySide <> SnapSide.None
        End If
        snappedX = snapX AndAlso SnapAxis(bounds, mouse, targets, True, xSide, m_activeXHook)
        snappedY = snapY AndAlso SnapAxis(bounds, mouse, targets, False, ySide, m_activeYHook)

        If m_restrictMovement Then
            ' The working area is kept inverted; InvertRectangle gives it back the right way round.
            Dim area As Rectangle = InvertRectangle(m_screenWorkingArea)
            Dim restricted As Rectangle = bounds
            If snapX AndAlso xSide = SnapSide.None Then restricted.X = Math.Max(area.Left, Math.Min(bounds.X, area.Right - bounds.Width))
            If snapY AndAlso ySide = SnapSide.None Then restricted.Y = Math.Max(area.Top, Math.Min(bounds.Y, area.Bottom - bounds.Height))
            If restricted.X <> bounds.X Then snappedX = True
            If restricted.Y <> bounds.Y Then snappedY = True
            bounds = restricted
        End If
    End Sub

    ''' <summary>
    ''' Snaps one axis of bounds and tells whether it snapped.
    ''' </summary>
    Private Function SnapAxis(ByRef bounds As Rectangle, ByVal mouse As Point, ByVal targets As ArrayList, ByVal xAxis As Boolean, ByVal side As SnapSide, ByRef activeHook As StickyHook) As Boolean
        Dim best As StickyHook = Nothing
        Dim bestDistance As Integer = m_snapPixels + 1
        Dim position, distance As Integer
        Dim surfaces As IEnumerable = m_ownerCollection
        If targets IsNot Nothing Then surfaces = targets

        If activeHook IsNot Nothing Then
            If xAxis Then distance = Math.Abs(mouse.X - activeHook.MouseDownPos.X) Else distance = Math.Abs(mouse.Y - activeHook.MouseDownPos.Y)
            If distance <= m_snapPixels Then
                If side = SnapSide.None Then SetAxisPosition(bounds, xAxis, StickyHook.GetPos(activeHook.Type, bounds, activeHook.TargetSurface(Me)))
                Return True
            End If
            ' A sized edge that was pulled away lets go of its hook; the caller puts the edge back.
            If side <> SnapSide.None Then activeHook = Nothing
        End If

        For Each surface As StickySurface In surfaces
            If surface Is Me OrElse (Not surface.m_isScreenSurface AndAlso Not surface.m_wrappedForm.Visible) Then Continue For
            For Each hookType As StickyHook.HookTypes In AxisHookTypes(xAxis, side, surface)
                Dim hook As New StickyHook
                hook.TargetSurface = surface
                hook.Type = hookType
                position = StickyHook.GetPos(hookType, bounds, surface(Me))
                If xAxis Then distance = Math.Abs(position - bounds.X) Else distance = Math.Abs(position - bounds.Y)
                ' IsHookValid also asks that the forms' ranges on the other axis lie within reach.
                If distance < bestDistance AndAlso IsHookValid(bounds, hook) Then
                    If xAxis Then hook.HookX = position Else hook.HookY = position
                    hook.MouseDownPos = mouse
                    best = hook
                    bestDistance = distance
                End If
            Next
        Next

        If best Is Nothing Then Return False
        If side = SnapSide.None Then
            SetAxisPosition(bounds, xAxis, StickyHook.GetPos(best.Type, bounds, best.TargetSurface(Me)))
        Else
            activeHook = best
        End If
        Return True
    End Function

    Private Shared Sub SetAxisPosition(ByRef bounds As Rectangle, ByVal xAxis As Boolean, ByVal position As Integer)
        If xAxis Then bounds.X = position Else bounds.Y = position
    End Sub

    ''' <summary>
    ''' The hook types of an axis, or of one sized edge. The screen's working area is met only
    ''' edge to opposite edge, the types that FlipHook changes.
    ''' </summary>
    Private Shared Function AxisHookTypes(ByVal xAxis As Boolean, ByVal side As SnapSide, ByVal target As StickySurface) As ArrayList
        Dim types As New ArrayList
        If xAxis Then
            If side <> SnapSide.Right Then types.AddRange(New StickyHook.HookTypes() {StickyHook.HookTypes.LeftRightHook, StickyHook.HookTypes.LeftLeftHook})
            If side <> SnapSide.Left Then types.AddRange(New StickyHook.HookTypes() {StickyHook.HookTypes.RightLeftHook, StickyHook.HookTypes.RightRightHook})
        Else
            If side <> SnapSide.Bottom Then types.AddRange(New StickyHook.HookTypes() {StickyHook.HookTypes.TopBottomHook, StickyHook.HookTypes.TopTopHook})
            If side <> SnapSide.Top Then types.AddRange(New StickyHook.HookTypes() {StickyHook.HookTypes.BottomTopHook, StickyHook.HookTypes.BottomBottomHook})
        End If
        If target.m_isScreenSurface Then
            For index As Integer = types.Count - 1 To 0 Step -1
                Dim hookType As StickyHook.HookTypes = DirectCast(types(index), StickyHook.HookTypes)
                If StickyHook.FlipHook(hookType) = hookType Then types.RemoveAt(index)
            Next
        End If
        Return types
    End Function

    Private Function FindXHooks(ByVal bounds As Rectangle, ByVal includeHooked As Boolean, ByVal targets As ArrayList, ByVal exclude As StickySurface) As HookGroup
        Return FindHooks(bounds, True, includeHooked, targets, exclude)
    End Function

    Private Function FindYHooks(ByVal bounds As Rectangle, ByVal includeHooked As Boolean, ByVal targets As ArrayList, ByVal exclude As StickySurface) As HookGroup
        Return FindHooks(bounds, False, includeHooked, targets, exclude)
    End Function

    ''' <summary>
    ''' The hooks of one axis that hold at bounds: against the candidates, or against targets, less
    ''' exclude and the target of the active hook. includeHooked also takes surfaces that already
    ''' have a hook on that axis.
    ''' </summary>
    Private Function FindHooks(ByVal bounds As Rectangle, ByVal xAxis As Boolean, ByVal includeHooked As Boolean, ByVal targets As ArrayList, ByVal exclude As StickySurface) As HookGroup
        Dim group As HookGroup
        Dim found As New ArrayList
        Dim candidates As ArrayList = YCandidates
        Dim activeHook As StickyHook = m_activeYHook
        Dim surfaces As IEnumerable = m_ownerCollection
        If targets IsNot Nothing Then surfaces = targets
        If xAxis Then
            candidates = XCandidates
            activeHook = m_activeXHook
        End If

        For Each surface As StickySurface In surfaces
            If surface Is Me OrElse surface Is exclude OrElse (Not includeHooked AndAlso Not candidates.Contains(surface)) Then Continue For
            If activeHook IsNot Nothing AndAlso activeHook.TargetSurface Is surface Then Continue For
            If Not surface.m_isScreenSurface AndAlso Not surface.m_wrappedForm.Visible Then Continue For
            For Each hookType As StickyHook.HookTypes In AxisHookTypes(xAxis, SnapSide.None, surface)
                Dim hook As New StickyHook
                hook.TargetSurface = surface
                hook.Type = hookType
                If xAxis Then hook.HookX = StickyHook.GetPos(hookType, bounds, surface(Me)) Else hook.HookY = StickyHook.GetPos(hookType, bounds, surface(Me))
                If IsHookValid(bounds, hook, True) Then found.Add(hook)
            Next
        Next

        group.Count = found.Count
        group.Hooks = DirectCast(found.ToArray(GetType(StickyHook)), StickyHook())
        If group.Count <> 0 Then group.Hook = group.Hooks(0)
        Return group
    End Function
#End Region

End Class
End Namespace
