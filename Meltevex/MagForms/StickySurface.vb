' Makes a wrapped form snap to the edges of other forms and of its screen, and stay attached to
' them. It does this by intercepting the form's window messages in SnapMessageProcessor, through a
' MessageHookWindow it shares with an AppBarSurface. Each surface keeps, for each axis, a list of
' hooks to neighbours, one active hook, and a list of candidate surfaces it is not hooked to;
' hooks added or dropped by SetHookAggregate are mirrored on the target through FlipHook with
' RegisterHook and UnregisterHook. A move or resize runs as enter-size-move, then moving or sizing
' messages whose proposed rectangle is rewritten, then exit-size-move, which rebuilds the hook
' lists through FindXHooks, FindYHooks and SetHookAggregate. A master surface drags every surface
' reachable through its hooks, and EnumerateHooks passes activation, minimize, maximize and
' restore across the same hook graph.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Namespace MagForms
Partial Public NotInheritable Class StickySurface
    Implements IDisposable

#Region " Friend Structures/Enumerations "
    ''' <summary>
    ''' Edge of the form being resized on one axis. It is set from the sizing edge code or from the
    ''' active hook's type while resizing, and reset to None at the start of each move or resize.
    ''' </summary>
    Private Enum SnapSide As Integer
        None = 0
        Left = 1
        Right = 2
        Top = 3
        Bottom = 4
    End Enum

    ''' <summary>
    ''' Progress of one move or resize loop. It is reset to Idle on enter and exit of size-move,
    ''' becomes Pending with the first moving message and becomes Dragging only with the first
    ''' sizing message, so Dragging marks a resize, not a move.
    ''' </summary>
    Private Enum MoveState As Integer
        Idle = 0
        Pending = 1
        Dragging = 2
    End Enum

    ''' <summary>
    ''' Result of FindXHooks or FindYHooks. SetHookAggregate reads Count and the first Count entries
    ''' of Hooks, and the default value (Count 0) makes it add no new hooks.
    ''' </summary>
    Private Structure HookGroup
        Public Hook As StickyHook
        Public Hooks() As StickyHook
        Public Count As Integer
    End Structure
#End Region

#Region " Friend Constants "
    ''' <summary>
    ''' Snap distance in pixels: hook edges within this many pixels of each other count as touching,
    ''' and the screen tests use it as a margin.
    ''' </summary>
    Private Const m_snapPixels As Short = 10
#End Region

#Region " Private Variables "
    ''' <summary>
    ''' Hooks on the horizontal axis. After SetHookAggregate the active X hook, if any, sits at
    ''' index 0, which UnregisterHook relies on when it promotes the entry at index 1.
    ''' </summary>
    Friend XHooks As ArrayList = Nothing
    Friend YHooks As ArrayList = Nothing
    ''' <summary>
    ''' Surfaces not hooked on the X axis. DetachAllHooks refills it with every other surface of the
    ''' owner collection, and OnSurfaceCollectionChanged keeps it in step with that collection.
    ''' </summary>
    Friend XCandidates As ArrayList = Nothing
    Friend YCandidates As ArrayList = Nothing
    ''' <summary>
    ''' Exists only while this is a master surface: the surfaces that move with it, and all other
    ''' surfaces, both rebuilt at each enter-size-move.
    ''' </summary>
    Private m_groupSurfaces As ArrayList = Nothing
    Private m_ungroupedSurfaces As ArrayList = Nothing
    Private m_activeXHook As StickyHook = Nothing
    Private m_activeYHook As StickyHook = Nothing
    Private m_wrappedForm As Form = Nothing
    Private m_isMasterSurface As Boolean = False
    Private m_disposed As Boolean = False
    Private m_isSticky As Boolean = False
    Private m_isScreenSurface As Boolean = False
    Private m_moveState As MoveState = MoveState.Idle
    Private m_xSizingSide As SnapSide = SnapSide.None
    Private m_ySizingSide As SnapSide = SnapSide.None
    ''' <summary>
    ''' Stickiness saved when the app bar docks, so it can be given back when the app bar floats
    ''' again.
    ''' </summary>
    Private m_stickyBeforeDock As Boolean = False
    Private m_internalKey As String = ""
    ''' <summary>
    ''' Set when the app bar processed a moving message after this master's move reached Pending.
    ''' The next moving or sizing message that reaches the snapping code clears it. If it is still
    ''' set at exit-size-move, every hook is released.
    ''' </summary>
    Private m_appBarHandledMove As Boolean = False
    Private m_userKey As String
    Private m_initialState As FormWindowState
    Private m_appBarSurface As AppBarSurface = Nothing
    Private m_ownerCollection As StickySurfaceCollection = Nothing
    ''' <summary>
    ''' Chooses between moving group members one by one and moving them in one deferred batch during
    ''' a master's group move.
    ''' </summary>
    Private m_fastMovement As Boolean
    ''' <summary>
    ''' Read from hook targets by the check that runs before the app bar sees a moving message.
    ''' </summary>
    Private m_restrictMovement As Boolean
    ''' <summary>
    ''' Working area of m_screen stored with its edges swapped by UpdateScreenArea. Left and Top
    ''' hold the screen's right and bottom edges, while Right and Bottom hold its left and top
    ''' edges.
    ''' </summary>
    Private m_screenWorkingArea As Rectangle
    Private m_screen As Screen
    ''' <summary>
    ''' Delivers the form's messages to SnapMessageProcessor; the same instance is handed to the app
    ''' bar surface.
    ''' </summary>
    Private m_messageHook As NativeMethods.MessageHookWindow
#End Region

    Public Event PropertiesChanged(ByVal sender As Object)

#Region " Friend Methods "
    ''' <summary>
    ''' Screen surfaces get no form, no hook lists and no message hook, so every member that touches
    ''' those fields assumes a form-backed surface. For a form surface, both candidate lists start
    ''' as every surface already in the collection except this one; Remove is a no-op if this
    ''' surface has not been added yet.
    ''' </summary>
    Friend Sub New(ByVal surfaceContainer As StickySurfaceCollection, ByVal isScreenSurface As Boolean, ByVal formToWrap As Form)
        m_ownerCollection = surfaceContainer

        ' A fresh GUID string serves as the internal key and as the initial user key, so UserKey
        ' is not empty after construction.
        Me.m_internalKey = Guid.NewGuid.ToString()
        m_userKey = m_internalKey
        m_isSticky = True
        m_isScreenSurface = isScreenSurface

        If (Not m_isScreenSurface) Then
            'initialize the data structures
            XHooks = New ArrayList
            YHooks = New ArrayList
            XCandidates = New ArrayList
            YCandidates = New ArrayList

            XCandidates.AddRange(surfaceContainer)
            XCandidates.Remove(Me)
            YCandidates.AddRange(XCandidates)

            m_wrappedForm = formToWrap
            ' Reading Handle creates the form's window handle if it has none yet.
            ' SnapMessageProcessor passes messages on to the app bar through ProcessMessage.
            m_messageHook = New NativeMethods.MessageHookWindow(formToWrap.Handle, AddressOf Me.SnapMessageProcessor)
            m_appBarSurface = New AppBarSurface(formToWrap, False, False, m_messageHook)

            'wire up the collection events
            AddHandler m_ownerCollection.SurfaceCollectionChanged, AddressOf Me.OnSurfaceCollectionChanged

            'wire up the appbar events
            AddHandler m_appBarSurface.DockChanged, AddressOf Me.OnAppBarDockChanged
            ' Each of the three handlers added here is removed in Dispose; a new subscription
            ' needs a matching RemoveHandler there.
            AddHandler m_appBarSurface.RollupSupport.RollupChanged, AddressOf Me.OnRolledUpChanged
        End If

        'process the current working area
        If Not m_isScreenSurface Then UpdateScreenArea(m_wrappedForm.Bounds, False, Nothing)
    End Sub
#End Region

#Region " Friend Properties "
    ''' <summary>
    ''' Nothing for screen surfaces and after Dispose.
    ''' </summary>
    Public ReadOnly Property WrappedForm() As Form
        Get
            Return m_wrappedForm
        End Get
    End Property

    Public Property FastMovement() As Boolean
        Get
            Return m_fastMovement
        End Get
        Set(ByVal Value As Boolean)
            m_fastMovement = Value
        End Set
    End Property

    Public Property RestrictMovement() As Boolean
        Get
            Return m_restrictMovement
        End Get
        Set(ByVal Value As Boolean)
            m_restrictMovement = Value
        End Set
    End Property

    ''' <summary>
    ''' Default property asked of a hook target. A screen surface has no form, so it answers with
    ''' the asking surface's swapped screen working area; a form surface answers with its own form's
    ''' bounds.
    ''' </summary>
    Default Friend ReadOnly Property WorkingArea(ByVal surface As StickySurface) As Rectangle
        Get
            If m_isScreenSurface Then
                Return surface.m_screenWorkingArea
            End If
            Return m_wrappedForm.Bounds
        End Get
    End Property

    ''' <summary>
    ''' Ignored on screen surfaces. Turning it on creates the group lists and drops active hooks to
    ''' forms, leaving only screen hooks active. Turning it off discards the lists and lets
    ''' EnsureDefaultHooks make the first hook of each axis active.
    ''' </summary>
    Public Property IsMasterSurface() As Boolean
        Get
            Return m_isMasterSurface
        End Get
        Set(ByVal Value As Boolean)
            If Not Me.m_isScreenSurface Then
                m_isMasterSurface = Value

                If (Value) Then
                    m_groupSurfaces = New ArrayList
                    m_ungroupedSurfaces = New ArrayList
                    DropNonScreenHooks()
                Else
                    m_groupSurfaces = Nothing
                    m_ungroupedSurfaces = Nothing
                    EnsureDefaultHooks()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changes only on form surfaces, and only while the app bar is disabled or floating; while
    ''' docked, OnAppBarDockChanged manages the flag. Setting it to False releases every hook and
    ''' refills both candidate lists.
    ''' </summary>
    Public Property IsSticky() As Boolean
        Get
            Return m_isSticky
        End Get
        Set(ByVal Value As Boolean)
            If (m_isSticky <> Value) AndAlso (Not Me.m_isScreenSurface) Then
                If ((Not m_appBarSurface.Enabled) OrElse (m_appBarSurface.Dock = AppBarSurface.DockEdges.Float)) Then
                    m_isSticky = Value

                    'if we set it to non-sticky, release all hooks
                    If Not m_isSticky Then DetachAllHooks(True)
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property IsScreenSurface() As Boolean
        Get
            Return m_isScreenSurface
        End Get
    End Property

    Public ReadOnly Property AppBar() As AppBarSurface
        Get
            Return m_appBarSurface
        End Get
    End Property

    ''' <summary>
    ''' Nothing for screen surfaces, which have no app bar.
    ''' </summary>
    Public ReadOnly Property Rollup() As RollupSupport
        Get
            If (Not m_appBarSurface Is Nothing) Then
                Return m_appBarSurface.RollupSupport
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Fixed for the surface's lifetime, unlike UserKey, which callers may replace.
    ''' </summary>
    Friend ReadOnly Property InternalKey() As String
        Get
            Return m_internalKey
        End Get
    End Property

    Public Property UserKey() As String
        Get
            Return m_userKey
        End Get
        Set(ByVal Value As String)
            ' Len returns 0 for both Nothing and the empty string, so either value throws.
            If Len(Value) = 0 Then Throw New ArgumentNullException()
            m_userKey = Value
        End Set
    End Property
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Lets other code in the assembly raise PropertiesChanged on this surface's behalf.
    ''' </summary>
    Friend Sub RaisePropertiesChanged()
        RaiseEvent PropertiesChanged(Me)
    End Sub

    ''' <summary>
    ''' Attaches this surface to targetSurface along the axis of hookType, moves the form to the
    ''' contact position and rebuilds the hook lists of both axes. Nothing happens on a screen
    ''' surface, when the target is this surface, for Float, or when an equal hook is already in the
    ''' axis list. Any other call first releases every existing hook on both axes.
    ''' </summary>
    Public Sub HookTo(ByVal targetSurface As StickySurface, ByVal hookType As StickyHook.HookTypes)
        Dim bExists As Boolean = False
        Dim bXBased As Boolean
        Dim group As HookGroup
        Dim contactBounds As Rectangle
        Dim hook As StickyHook = Nothing

        If Not m_isScreenSurface Then
            'make sure we aren't trying to hook to ourselves
            If targetSurface Is Me Then Exit Sub

            If (Not hookType = StickyHook.HookTypes.Float) Then

                'create a hook
                hook = New StickyHook
                With hook
                    .TargetSurface = targetSurface
                    .Type = hookType
                    .Registered = True
                End With

                bXBased = hook.IsXBased

                'register the hook in the collection of its axis
                If bXBased Then
                    ' Contains goes through the hook's Equals, so StickyHook's equality decides
                    ' whether the hook is a duplicate.
                    bExists = XHooks.Contains(hook)
                    ' The hook stores its position for this surface as GetPos computes it; the
                    ' form is moved to that coordinate further down.
                    hook.HookX = hook.GetPos(Me)
                Else
                    bExists = YHooks.Contains(hook)
                    hook.HookY = hook.GetPos(Me)
                End If

                'validate that we aren't registering a duplicate hook
                If Not bExists Then
                    'release all current hooks
                    DetachAllHooks(True)

                    If (bXBased) Then
                        m_activeXHook = hook
                        ' DetachAllHooks has just refilled the candidates, so the new target is
                        ' taken out of them on its axis.
                        XCandidates.Remove(targetSurface)
                    Else
                        m_activeYHook = hook
                        YCandidates.Remove(targetSurface)
                    End If

                    Dim intX As Integer = m_wrappedForm.Location.X
                    ' Both coordinates start at the form's current location. The hook's axis is
                    ' then replaced by the hook position, and the other axis may be aligned with
                    ' the target.
                    Dim intY As Integer = m_wrappedForm.Location.Y

                    If (bXBased) Then
                        intX = hook.HookX

                        'if the y coordinates don't touch, take the target's y coordinate
                        If Not targetSurface.m_isScreenSurface Then
                            ' The vertical ranges touch when our top is at or above the target's
                            ' bottom and our bottom at or below the target's top. For example, our
                            ' 100–200 against a target at 250–400 fails because 200 < 250, so the
                            ' form takes Y 250 and lines up with the target's top.
                            If (m_wrappedForm.Top <= targetSurface.m_wrappedForm.Bounds.Bottom AndAlso m_wrappedForm.Bottom >= targetSurface.m_wrappedForm.Location.Y) Then
                                'intersected
                            Else
                                intY = targetSurface.m_wrappedForm.Location.Y
                            End If
                        End If
                        contactBounds = New Rectangle(intX, intY, m_wrappedForm.Width, m_wrappedForm.Height)
                        ' Only the Y axis is enabled in this SnapPosition call (snapX False, snapY
                        ' True), so X stays at the hook position and Y is read back from
                        ' contactBounds afterwards.
                        SnapPosition(contactBounds, Nothing, Nothing, Nothing, False, True, False, False, m_isMasterSurface, SnapSide.None, SnapSide.None)

                        intY = contactBounds.Y
                    Else
                        intY = hook.HookY

                        'if the x coordinates don't touch, take the target's x coordinate
                        If Not targetSurface.m_isScreenSurface Then
                            If (m_wrappedForm.Left <= targetSurface.m_wrappedForm.Bounds.Right AndAlso m_wrappedForm.Right >= targetSurface.m_wrappedForm.Location.X) Then
                                'intersected
                            Else
                                intX = targetSurface.m_wrappedForm.Location.X
                            End If
                        End If
                        contactBounds = New Rectangle(intX, intY, m_wrappedForm.Width, m_wrappedForm.Height)
                        ' Mirror of the X-based case: only X is enabled for snapping and read
                        ' back, while Y stays at the hook position.
                        SnapPosition(contactBounds, Nothing, Nothing, Nothing, True, False, False, False, m_isMasterSurface, SnapSide.None, SnapSide.None)

                        intX = contactBounds.X
                    End If

                    'set our position at the point of contact
                    m_wrappedForm.Location = New Point(intX, intY)

                    ' With the form in its new place, the hooks found at its bounds are merged
                    ' into each axis list. SetHookAggregate puts the active hook first and
                    ' registers its flipped copy on the target.
                    group = FindXHooks(m_wrappedForm.Bounds, False, Nothing, Nothing)
                    SetHookAggregate(m_activeXHook, XHooks, XCandidates, group, m_isMasterSurface)

                    group = FindYHooks(m_wrappedForm.Bounds, False, Nothing, Nothing)
                    SetHookAggregate(m_activeYHook, YHooks, YCandidates, group, m_isMasterSurface)

                    ' A master keeps only screen hooks active, so an active hook to a form set
                    ' above is cleared again, though it stays in its list.
                    If (m_isMasterSurface) Then DropNonScreenHooks()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called by another surface with that surface's hook flipped to this side. When no hook is
    ''' active on the axis and this is not a master, the registered hook becomes active. The hook is
    ''' appended without a duplicate check, and its target leaves the candidates of that axis.
    ''' </summary>
    Friend Sub RegisterHook(ByVal hook As StickyHook)
        If Not m_isScreenSurface Then
            If hook.IsXBased Then
                If Not m_isMasterSurface AndAlso (m_activeXHook Is Nothing) Then
                    m_activeXHook = hook
                    m_activeXHook.Registered = True
                End If
                XHooks.Add(hook)
                XCandidates.Remove(hook.TargetSurface)
            Else
                If Not m_isMasterSurface AndAlso (m_activeYHook Is Nothing) Then
                    m_activeYHook = hook
                    m_activeYHook.Registered = True
                End If
                YHooks.Add(hook)
                YCandidates.Remove(hook.TargetSurface)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reverse of RegisterHook. If the active hook is removed, the entry at index 1 takes over,
    ''' because the active hook is kept at index 0; with one hook or none left, the axis ends with
    ''' no active hook. The target then returns to the candidates unless it is already there.
    ''' </summary>
    Friend Sub UnregisterHook(ByVal hook As StickyHook)
        If Not m_isScreenSurface Then
            If hook.IsXBased Then
                If (Not m_isMasterSurface) AndAlso (Not m_activeXHook Is Nothing) Then
                    If m_activeXHook.Equals(hook) Then
                        m_activeXHook = Nothing
                        If XHooks.Count > 1 Then m_activeXHook = DirectCast(XHooks(1), StickyHook)
                    End If
                End If
                ' Removes only the first entry equal to the hook.
                RemoveHook(XHooks, hook)
                If Not XCandidates.Contains(hook.TargetSurface) Then XCandidates.Add(hook.TargetSurface)
            Else
                If (Not m_isMasterSurface) AndAlso (Not m_activeYHook Is Nothing) Then
                    If m_activeYHook.Equals(hook) Then
                        m_activeYHook = Nothing
                        If YHooks.Count > 1 Then m_activeYHook = DirectCast(YHooks(1), StickyHook)
                    End If
                End If
                RemoveHook(YHooks, hook)
                If Not YCandidates.Contains(hook.TargetSurface) Then YCandidates.Add(hook.TargetSurface)
            End If
        End If
    End Sub
#End Region

#Region " Private/Friend Methods "
    ''' <summary>
    ''' Callback for each message of the wrapped form; True reports the message as handled here or
    ''' by the app bar. The Static locals belong to this instance and carry the previous mouse
    ''' position and bounds from one message to the next. Any exception makes the function return
    ''' False.
    ''' </summary>
    Private Function SnapMessageProcessor(ByRef m As Message) As Boolean
        ' Set while a resize has an active Y hook, so that losing the hook puts the fixed edge
        ' back once.
        Static rolledOverY As Boolean
        Static lastMousePosition As Point
        Static rolledOverX As Boolean
        ' Form bounds at the previous moving message; a group move measures each new proposed
        ' rectangle against them.
        Static lastBounds As Rectangle
        Dim snappedX, snappedY As Boolean
        Dim nativeBounds As NativeMethods.NativeRect
        Dim surfaceBounds As Rectangle
        Dim snapX, snapY As Boolean
        Dim currentMousePosition As Point = Control.MousePosition
        Dim bounds As Rectangle
        Dim handled As Boolean = False
        Dim hook As StickyHook
        Dim isGroupMove As Boolean = False
        Dim originalBounds As Rectangle
        Dim deferHandle As Integer
        Dim surface As StickySurface
        Dim sizingEdge As Integer
        Dim deltaX, deltaY As Integer
        Dim activeState As Short
        Dim group As HookGroup

        Try
            ' With no owner collection, for example after Dispose, every message is left
            ' unhandled.
            If Not m_ownerCollection Is Nothing Then
                If Not m_appBarSurface Is Nothing Then
                    handled = True

                    ' Before the app bar sees a moving message, every form target of a hook on
                    ' either axis that restricts movement and has no enabled app bar is compared
                    ' with its screen. The comparisons use the swapped working area, so Right is
                    ' the screen's left edge and Bottom its top edge. One match keeps the message
                    ' from the app bar, and any exception during the check is swallowed.
                    If m.Msg = NativeMethods.MessageMoving Then
                        Try
                            'a restricted neighbour that lies outside its screen keeps the move away from the appbar
                            For Each hook In XHooks
                                If Not hook.TargetSurface.m_isScreenSurface AndAlso hook.TargetSurface.m_restrictMovement Then
                                    If hook.TargetSurface.m_appBarSurface Is Nothing OrElse Not hook.TargetSurface.m_appBarSurface.Enabled Then
                                        If hook.TargetSurface.m_wrappedForm.Left < hook.TargetSurface.m_screenWorkingArea.Right OrElse
                                           hook.TargetSurface.m_wrappedForm.Top < hook.TargetSurface.m_screenWorkingArea.Bottom OrElse
                                           hook.TargetSurface.m_wrappedForm.Right > hook.TargetSurface.m_screenWorkingArea.Left OrElse
                                           hook.TargetSurface.m_wrappedForm.Bottom > hook.TargetSurface.m_screenWorkingArea.Top Then
                                            handled = False
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next

                            If handled Then
                                For Each hook In YHooks
                                    If Not hook.TargetSurface.m_isScreenSurface AndAlso hook.TargetSurface.m_restrictMovement Then
                                        If hook.TargetSurface.m_appBarSurface Is Nothing OrElse Not hook.TargetSurface.m_appBarSurface.Enabled Then
                                            If hook.TargetSurface.m_wrappedForm.Left < hook.TargetSurface.m_screenWorkingArea.Right OrElse
                                               hook.TargetSurface.m_wrappedForm.Top < hook.TargetSurface.m_screenWorkingArea.Bottom OrElse
                                               hook.TargetSurface.m_wrappedForm.Right > hook.TargetSurface.m_screenWorkingArea.Left OrElse
                                               hook.TargetSurface.m_wrappedForm.Bottom > hook.TargetSurface.m_screenWorkingArea.Top Then
                                                handled = False
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Catch ex As Exception
                        End Try
                    End If

                    ' Only a message that passed the check reaches the app bar, and the app bar's
                    ' result decides whether the snapping branches below run at all.
                    If handled Then
                        handled = m_appBarSurface.ProcessMessage(m)
                    End If
                Else
                    handled = False
                End If

                If handled Then
                    ' Records once per move that the app bar processed a moving message for a
                    ' master already in the Pending state.
                    If m.Msg = NativeMethods.MessageMoving AndAlso m_moveState = MoveState.Pending AndAlso m_isMasterSurface = True AndAlso Not m_appBarHandledMove Then
                        m_appBarHandledMove = True
                    End If
                ElseIf m_isSticky AndAlso m.Msg = 6 Then 'WM_ACTIVATE
                    ' The low word of WParam is the activation state, and zero means deactivated.
                    ' So only activating a form that is not maximized raises its group.
                    activeState = CShort(&HFFFFL And m.WParam.ToInt32())
                    If activeState <> 0 AndAlso m_wrappedForm.WindowState <> FormWindowState.Maximized Then
                        'bring the whole group to the front
                        EnumerateHooks(New ArrayList, CType(-1, FormWindowState), True, StickyHook.HookTypes.Float, False)
                        ' Raised after EnumerateHooks has raised every other surface of the group,
                        ' since the walk skips the surface it starts from.
                        NativeMethods.SetWindowPos(m_wrappedForm.Handle.ToInt32(), 0, 0, 0, 0, 0, 19)
                    End If
                    ' Activation is reported unhandled so the form still processes it normally.
                    handled = False
                ElseIf m_isSticky AndAlso m.Msg = NativeMethods.MessageSysCommand Then
                    'pass minimize, maximize and restore on to the hooked neighbours
                    Dim myState As FormWindowState = CType(-1, FormWindowState)

                    ' An LParam of -1 marks a command forwarded by EnumerateHooks, so it is not
                    ' forwarded again. A command from the user reaches every hooked surface in a
                    ' single walk.
                    If m.LParam.ToInt32() <> -1 Then
                        Select Case m.WParam.ToInt32()
                            Case NativeMethods.SysCommandMinimize
                                myState = FormWindowState.Minimized
                            Case NativeMethods.SysCommandMaximize
                                myState = FormWindowState.Maximized
                            Case NativeMethods.SysCommandRestore
                                myState = FormWindowState.Normal
                        End Select

                        ' A system command other than minimize, maximize or restore leaves the
                        ' state at -1 and is not forwarded.
                        If CInt(myState) <> -1 Then
                            EnumerateHooks(New ArrayList, myState, False, StickyHook.HookTypes.Float, False)
                        End If
                    End If
                ElseIf m_isSticky AndAlso m.Msg = NativeMethods.MessageNcLeftButtonDoubleClick Then
                    Dim state As FormWindowState = CType(-1, FormWindowState)

                    ' Only a double click on the caption is forwarded: a normal form sends
                    ' maximize and a maximized one sends restore. A minimized form sends nothing.
                    If m.WParam.ToInt32() = NativeMethods.HitTestCaption Then
                        'the caption has been double clicked
                        Select Case m_wrappedForm.WindowState
                            Case FormWindowState.Normal
                                state = FormWindowState.Maximized
                            Case FormWindowState.Maximized
                                state = FormWindowState.Normal
                        End Select

                        If CInt(state) <> -1 Then
                            EnumerateHooks(New ArrayList, state, False, StickyHook.HookTypes.Float, False)
                        End If
                    End If
                ElseIf m_isSticky AndAlso m.Msg = NativeMethods.MessageEnterSizeMove Then
                    ' Start of a move or resize: the active hooks take the current mouse position,
                    ' the bounds and the group are recorded, the screen is chosen and the state is
                    ' reset.
                    If m_activeXHook IsNot Nothing Then m_activeXHook.MouseDownPos = currentMousePosition
                    If m_activeYHook IsNot Nothing Then m_activeYHook.MouseDownPos = currentMousePosition

                    lastBounds = m_wrappedForm.Bounds
                    ' The group is every surface reachable through hooks. EnumerateHooks puts this
                    ' surface first, so RemoveAt(0) leaves only the others, and updateScreen makes
                    ' each of them refresh its screen. Group members drop their active hooks to
                    ' forms, and every other surface becomes a snap target for this move.
                    If m_isMasterSurface Then
                        m_groupSurfaces.Clear()
                        m_ungroupedSurfaces.Clear()
                        'collect the surfaces that move along with the master
                        If XHooks.Count <> 0 OrElse YHooks.Count <> 0 Then
                            EnumerateHooks(m_groupSurfaces, CType(-1, FormWindowState), False, StickyHook.HookTypes.Float, True)
                            m_groupSurfaces.RemoveAt(0)
                        End If

                        For Each surface In m_ownerCollection
                            If surface IsNot Me AndAlso Not m_groupSurfaces.Contains(surface) Then
                                m_ungroupedSurfaces.Add(surface)
                            ElseIf surface IsNot Me Then
                                surface.DropNonScreenHooks()
                            End If
                        Next
                    End If

                    ' With the swapped working area, this test passes when the form overlaps the
                    ' current screen by at least m_snapPixels on both axes. For example, on a
                    ' 0–1920 wide area, X 100 to 500 passes horizontally (100 <= 1910 and 500 >=
                    ' 10). The current screen is then refreshed; otherwise the screen is chosen
                    ' from the form's bounds.
                    If m_wrappedForm.Location.X <= m_screenWorkingArea.Left - m_snapPixels AndAlso
                       m_wrappedForm.Bounds.Right >= m_screenWorkingArea.Right + m_snapPixels AndAlso
                       m_wrappedForm.Location.Y <= m_screenWorkingArea.Top - m_snapPixels AndAlso
                       m_wrappedForm.Bounds.Bottom >= m_screenWorkingArea.Bottom + m_snapPixels Then
                        UpdateScreenArea(m_wrappedForm.Bounds, True, Nothing)
                    Else
                        UpdateScreenArea(m_wrappedForm.Bounds, False, Nothing)
                    End If

                    m_xSizingSide = SnapSide.None
                    m_ySizingSide = SnapSide.None
                    m_moveState = MoveState.Idle
                    ' Stored hook positions are recomputed from the form's current place, so
                    ' sizing and snapping start from current values.
                    For Each hook In XHooks
                        hook.HookX = hook.GetPos(Me)
                    Next
                    For Each hook In YHooks
                        hook.HookY = hook.GetPos(Me)
                    Next
                ElseIf m_isSticky AndAlso (m.Msg = NativeMethods.MessageMoving OrElse m.Msg = NativeMethods.MessageSizing) Then
                    If m_appBarHandledMove Then m_appBarHandledMove = False
                    ' Only the first moving or sizing message of a loop sets the state; later
                    ' messages keep it.
                    If m_moveState = MoveState.Idle Then
                        If m.Msg = NativeMethods.MessageMoving Then
                            m_moveState = MoveState.Pending
                        ElseIf m.Msg = NativeMethods.MessageSizing Then
                            m_moveState = MoveState.Dragging
                            ' The sizing edge code picks the sides that move. Below, 3, 4 and 5
                            ' move the top, 6, 7 and 8 the bottom, 1, 4 and 7 the left, and 2, 5
                            ' and 8 the right, so code 4 moves the top and the left together.
                            sizingEdge = m.WParam.ToInt32()
                            ' A resize starts with no active hook. Only a hook on a moving side,
                            ' found by FindSideHook, becomes active, and it takes the current
                            ' mouse position.
                            m_activeXHook = Nothing
                            m_activeYHook = Nothing

                            If (sizingEdge = 3 OrElse sizingEdge = 4) Or sizingEdge = 5 Then
                                m_ySizingSide = SnapSide.Top
                            ElseIf (sizingEdge = 6 OrElse sizingEdge = 7) Or sizingEdge = 8 Then
                                m_ySizingSide = SnapSide.Bottom
                            Else
                                m_ySizingSide = SnapSide.None
                            End If

                            If m_ySizingSide <> SnapSide.None Then
                                m_activeYHook = FindSideHook(m_ySizingSide)
                                If m_activeYHook IsNot Nothing Then m_activeYHook.MouseDownPos = currentMousePosition
                            End If

                            If (sizingEdge = 1 OrElse sizingEdge = 4) Or sizingEdge = 7 Then
                                m_xSizingSide = SnapSide.Left
                            ElseIf (sizingEdge = 2 OrElse sizingEdge = 5) Or sizingEdge = 8 Then
                                m_xSizingSide = SnapSide.Right
                            Else
                                m_xSizingSide = SnapSide.None
                            End If

                            If m_xSizingSide <> SnapSide.None Then
                                m_activeXHook = FindSideHook(m_xSizingSide)
                                If m_activeXHook IsNot Nothing Then m_activeXHook.MouseDownPos = currentMousePosition
                            End If
                        End If
                    End If

                    ' A master that is moving, not resizing, drags its group.
                    If m_isMasterSurface = True AndAlso m_moveState <> MoveState.Dragging Then isGroupMove = True Else isGroupMove = False

                    ' LParam points at the proposed window rectangle. It is copied into a
                    ' Rectangle, and originalBounds keeps the unchanged copy for the comparisons
                    ' below.
                    nativeBounds = DirectCast(m.GetLParam(GetType(NativeMethods.NativeRect)), NativeMethods.NativeRect)
                    bounds = Rectangle.FromLTRB(nativeBounds.Left, nativeBounds.Top, nativeBounds.Right, nativeBounds.Bottom)
                    originalBounds = bounds

                    ' With the swapped working area, this passes when the proposed rectangle is
                    ' within m_snapPixels of leaving the current screen on any side, or already
                    ' beyond it; the screen is then chosen again from the rectangle. For example,
                    ' a left edge at 1915 on a screen 1920 wide exceeds 1910.
                    If bounds.X > m_screenWorkingArea.Left - m_snapPixels OrElse bounds.Right < m_screenWorkingArea.Right + m_snapPixels OrElse
                       bounds.Y > m_screenWorkingArea.Top - m_snapPixels OrElse bounds.Bottom < m_screenWorkingArea.Bottom + m_snapPixels Then
                        UpdateScreenArea(bounds, False, Nothing)
                    End If

                    ' A group move snaps only against surfaces outside the group and passes no
                    ' sizing sides.
                    If Not isGroupMove Then
                        SnapPosition(bounds, currentMousePosition, lastMousePosition, Nothing, True, True, False, False, isGroupMove, m_xSizingSide, m_ySizingSide)
                    Else
                        SnapPosition(bounds, currentMousePosition, lastMousePosition, m_ungroupedSurfaces, True, True, False, False, isGroupMove, SnapSide.None, SnapSide.None)
                    End If

                    ' While resizing, the snapped rectangle is corrected so that the edge opposite
                    ' the dragged one stays where the proposed rectangle put it.
                    If m_moveState = MoveState.Dragging Then
                        If m_activeYHook IsNot Nothing Then
                            rolledOverY = True
                            ' If the sizing edge code gave no side on this axis, the side comes
                            ' from the active hook's type.
                            If m_ySizingSide = SnapSide.None Then
                                Select Case m_activeYHook.Type
                                    Case StickyHook.HookTypes.BottomTopHook, StickyHook.HookTypes.BottomBottomHook
                                        m_ySizingSide = SnapSide.Bottom
                                    Case StickyHook.HookTypes.TopBottomHook, StickyHook.HookTypes.TopTopHook
                                        m_ySizingSide = SnapSide.Top
                                End Select
                            End If

                            If m_ySizingSide = SnapSide.Bottom Then
                                ' deltaY is the offset from the proposed top to the hook position
                                ' GetPos gives for originalBounds. Adding it to the height,
                                ' instead of moving the top, shifts only the bottom edge: a top of
                                ' 100 and a hook position of 104 lengthen the form by 4.
                                deltaY = StickyHook.GetPos(m_activeYHook.Type, originalBounds, m_activeYHook.TargetSurface.WorkingArea(Me)) - originalBounds.Y
                                bounds.Y = originalBounds.Y
                                bounds.Height = bounds.Height + deltaY
                                If Not m_activeYHook.TargetSurface.m_isScreenSurface Then
                                    ' Against a form target, the hook's mouse-down position
                                    ' follows the pointer while the pointer stays above the new
                                    ' bottom edge.
                                    If Control.MousePosition.Y < bounds.Bottom Then
                                        m_activeYHook.MouseDownPos = Control.MousePosition
                                    End If
                                End If
                            ElseIf m_ySizingSide = SnapSide.Top Then
                                ' For the top side, the bottom stays at the proposed bottom while
                                ' the top keeps whatever position snapping gave it.
                                bounds.Height = originalBounds.Bottom - bounds.Top
                                If Not m_activeYHook.TargetSurface.m_isScreenSurface Then
                                    If Control.MousePosition.Y > bounds.Top Then
                                        m_activeYHook.MouseDownPos = Control.MousePosition
                                    End If
                                End If
                            End If
                        ElseIf m_activeYHook Is Nothing AndAlso rolledOverY = True Then
                            ' The hook was active at an earlier message and is now gone, so the
                            ' fixed edge is set back from the proposed rectangle once and the flag
                            ' is cleared.
                            rolledOverY = False
                            If m_ySizingSide = SnapSide.Bottom Then
                                bounds.Y = originalBounds.Y
                            ElseIf m_ySizingSide = SnapSide.Top Then
                                bounds.Height = originalBounds.Bottom - bounds.Top
                            End If
                        End If

                        If m_activeXHook IsNot Nothing Then
                            rolledOverX = True
                            If m_xSizingSide = SnapSide.None Then
                                Select Case m_activeXHook.Type
                                    Case StickyHook.HookTypes.LeftRightHook, StickyHook.HookTypes.LeftLeftHook
                                        m_xSizingSide = SnapSide.Left
                                    Case StickyHook.HookTypes.RightLeftHook, StickyHook.HookTypes.RightRightHook
                                        m_xSizingSide = SnapSide.Right
                                End Select
                            End If

                            If m_xSizingSide = SnapSide.Right Then
                                ' Mirror of the Y handling on the X axis: a right side grows the
                                ' width by the hook offset, and a left side keeps the proposed
                                ' right edge.
                                deltaX = StickyHook.GetPos(m_activeXHook.Type, originalBounds, m_activeXHook.TargetSurface.WorkingArea(Me)) - originalBounds.X
                                bounds.X = originalBounds.X
                                bounds.Width = bounds.Width + deltaX
                                If Not m_activeXHook.TargetSurface.m_isScreenSurface Then
                                    If Control.MousePosition.X < bounds.Right Then
                                        m_activeXHook.MouseDownPos = Control.MousePosition
                                    End If
                                End If
                            ElseIf m_xSizingSide = SnapSide.Left Then
                                bounds.Width = originalBounds.Right - bounds.Left
                                If Not m_activeXHook.TargetSurface.m_isScreenSurface Then
                                    If Control.MousePosition.X > bounds.Left Then
                                        m_activeXHook.MouseDownPos = Control.MousePosition
                                    End If
                                End If
                            End If
                        ElseIf m_activeXHook Is Nothing AndAlso rolledOverX = True Then
                            rolledOverX = False
                            If m_xSizingSide = SnapSide.Right Then
                                bounds.X = originalBounds.X
                            ElseIf m_xSizingSide = SnapSide.Left Then
                                bounds.Width = originalBounds.Right - bounds.Left
                            End If
                        End If
                    End If

                    ' In a group move, each group surface is tried at its position plus this
                    ' move's delta against the ungrouped surfaces. The first snap found on an axis
                    ' replaces that axis's delta for the whole group. For example, the master
                    ' moving from X 100 to 105 gives deltaX 5; a member at 300 tried at 305 snaps
                    ' to 308, so deltaX becomes 8 and the master goes to 108.
                    If isGroupMove AndAlso m_groupSurfaces.Count <> 0 Then
                        snapX = True
                        snapY = True
                        ' The delta is measured from the bounds at the previous moving message,
                        ' not from the drag start, so each message moves the group by one step.
                        deltaX = bounds.X - lastBounds.Left
                        deltaY = bounds.Y - lastBounds.Top

                        If snapX OrElse snapY Then
                            'let each surface of the group snap, and move the group by the first snap found
                            For Each surface In m_groupSurfaces
                                If surface.m_wrappedForm.Location.X <= surface.m_screenWorkingArea.Left - m_snapPixels AndAlso
                                   surface.m_wrappedForm.Bounds.Right >= surface.m_screenWorkingArea.Right + m_snapPixels AndAlso
                                   surface.m_wrappedForm.Location.Y <= surface.m_screenWorkingArea.Top - m_snapPixels AndAlso
                                   surface.m_wrappedForm.Bounds.Bottom >= surface.m_screenWorkingArea.Bottom + m_snapPixels Then
                                    surface.UpdateScreenArea(surface.m_wrappedForm.Bounds, True, Nothing)
                                Else
                                    surface.UpdateScreenArea(surface.m_wrappedForm.Bounds, False, Nothing)
                                End If

                                surfaceBounds = New Rectangle(surface.m_wrappedForm.Left + deltaX, surface.m_wrappedForm.Top + deltaY, surface.m_wrappedForm.Width, surface.m_wrappedForm.Height)
                                ' snappedX and snappedY are read after this call to learn whether
                                ' each axis snapped for this member.
                                surface.SnapPosition(surfaceBounds, currentMousePosition, lastMousePosition, m_ungroupedSurfaces, snapX, snapY, snappedX, snappedY, True, SnapSide.None, SnapSide.None)

                                If snapX Then
                                    If snappedX Then
                                        snapX = False
                                        bounds.X = bounds.X - deltaX
                                        deltaX = surfaceBounds.X - surface.m_wrappedForm.Location.X
                                        bounds.X = bounds.X + deltaX
                                    End If
                                End If
                                If snapY Then
                                    If snappedY Then
                                        snapY = False
                                        bounds.Y = bounds.Y - deltaY
                                        deltaY = surfaceBounds.Y - surface.m_wrappedForm.Location.Y
                                        bounds.Y = bounds.Y + deltaY
                                    End If
                                End If
                                ' The loop stops as soon as both axes have snapped.
                                If Not snapX AndAlso Not snapY Then Exit For
                            Next
                        End If

                        ' Fast movement sets each member's Location in turn. The master itself
                        ' moves through the rectangle written back into the message below.
                        If m_fastMovement Then
                            For Each surface In m_groupSurfaces
                                With surface.m_wrappedForm
                                    .Location = New Point(.Location.X + deltaX, .Location.Y + deltaY)
                                End With
                            Next
                        Else
                            'move the whole group at once
                            deferHandle = NativeMethods.BeginDeferWindowPos(m_groupSurfaces.Count + 1)
                            ' The batch has room for the master and each member. The master goes
                            ' to the snapped bounds, each member moves by the same delta, and
                            ' EndDeferWindowPos applies all of them together.
                            deferHandle = NativeMethods.DeferWindowPos(deferHandle, m_wrappedForm.Handle.ToInt32(), 0, bounds.X, bounds.Y, 0, 0, NativeMethods.WindowPosMoveOnly)
                            For Each surface In m_groupSurfaces
                                With surface
                                    deferHandle = NativeMethods.DeferWindowPos(deferHandle, .m_wrappedForm.Handle.ToInt32(), 0, .m_wrappedForm.Location.X + deltaX, .m_wrappedForm.Location.Y + deltaY, 0, 0, NativeMethods.WindowPosMoveOnly)
                                End With
                            Next
                            NativeMethods.EndDeferWindowPos(deferHandle)
                        End If
                    End If

                    'write the snapped rectangle back into the message
                    If Not bounds.Equals(originalBounds) Then
                        ' Only a changed rectangle is written back, over the structure LParam
                        ' points at, and the message is then reported handled with a Result of 1.
                        nativeBounds.Left = bounds.X
                        nativeBounds.Top = bounds.Y
                        nativeBounds.Right = bounds.Right
                        nativeBounds.Bottom = bounds.Bottom
                        Marshal.StructureToPtr(nativeBounds, m.LParam, True)
                        m.Result = New IntPtr(1)
                        handled = True
                    End If
                    ' Kept for the next moving message's delta, including any snap applied above.
                    lastBounds = bounds
                ElseIf m_isSticky AndAlso m.Msg = NativeMethods.MessageExitSizeMove Then
                    ' End of a move or resize: the same test as during moving decides whether this
                    ' was a group move.
                    If m_isMasterSurface = True AndAlso m_moveState <> MoveState.Dragging Then isGroupMove = True Else isGroupMove = False

                    ' The app bar took the start of this move and no later moving message cleared
                    ' the flag, so all hooks are released instead of recomputed.
                    If m_appBarHandledMove Then
                        m_appBarHandledMove = False
                        DetachAllHooks(True)
                    Else
                        ' After a resize, the active hooks store their position for the new
                        ' bounds, and EnsureDefaultHooks fills any axis left without an active
                        ' hook from index 0.
                        If m_moveState = MoveState.Dragging Then
                            If m_activeYHook IsNot Nothing Then m_activeYHook.HookY = m_activeYHook.GetPos(Me)
                            If m_activeXHook IsNot Nothing Then m_activeXHook.HookX = m_activeXHook.GetPos(Me)
                            EnsureDefaultHooks()
                        End If

                        ' A group move searches only the ungrouped surfaces and passes the active
                        ' hook's target when there is one; any other move searches without limits.
                        If Not isGroupMove Then
                            group = FindXHooks(m_wrappedForm.Bounds, False, Nothing, Nothing)
                        ElseIf m_activeXHook IsNot Nothing Then
                            group = FindXHooks(m_wrappedForm.Bounds, False, m_ungroupedSurfaces, m_activeXHook.TargetSurface)
                        Else
                            group = FindXHooks(m_wrappedForm.Bounds, False, m_ungroupedSurfaces, Nothing)
                        End If
                        SetHookAggregate(m_activeXHook, XHooks, XCandidates, group, isGroupMove)

                        If Not isGroupMove Then
                            group = FindYHooks(m_wrappedForm.Bounds, False, Nothing, Nothing)
                        ElseIf m_activeYHook IsNot Nothing Then
                            group = FindYHooks(m_wrappedForm.Bounds, False, m_ungroupedSurfaces, m_activeYHook.TargetSurface)
                        Else
                            group = FindYHooks(m_wrappedForm.Bounds, False, m_ungroupedSurfaces, Nothing)
                        End If
                        SetHookAggregate(m_activeYHook, YHooks, YCandidates, group, isGroupMove)

                        ' A master drops its active hooks to forms again. A non-master that was
                        ' resized makes sure each axis has an active hook.
                        If m_isMasterSurface Then
                            If m_activeXHook IsNot Nothing AndAlso Not m_activeXHook.TargetSurface.m_isScreenSurface Then
                                m_activeXHook = Nothing
                            End If
                            If m_activeYHook IsNot Nothing AndAlso Not m_activeYHook.TargetSurface.m_isScreenSurface Then
                                m_activeYHook = Nothing
                            End If
                        ElseIf m_moveState = MoveState.Dragging Then
                            EnsureDefaultHooks()
                        End If

                        ' Each group member settles on its new screen and rebuilds its hooks
                        ' against the ungrouped surfaces.
                        If isGroupMove AndAlso m_groupSurfaces.Count <> 0 Then
                            For Each surface In m_groupSurfaces
                                surface.UpdateScreenArea(surface.m_wrappedForm.Bounds, False, Nothing)
                                surface.RefreshHooks(m_ungroupedSurfaces)
                                surface.EnsureDefaultHooks()
                            Next
                        End If
                    End If
                    m_moveState = MoveState.Idle

                    ' The screen is chosen for where the form ended up, using the same overlap
                    ' test as at the start of the move.
                    If m_wrappedForm.Location.X <= m_screenWorkingArea.Left - m_snapPixels AndAlso
                       m_wrappedForm.Bounds.Right >= m_screenWorkingArea.Right + m_snapPixels AndAlso
                       m_wrappedForm.Location.Y <= m_screenWorkingArea.Top - m_snapPixels AndAlso
                       m_wrappedForm.Bounds.Bottom >= m_screenWorkingArea.Bottom + m_snapPixels Then
                        UpdateScreenArea(m_wrappedForm.Bounds, True, Nothing)
                    Else
                        UpdateScreenArea(m_wrappedForm.Bounds, False, Nothing)
                    End If

                    ' Exit-size-move is reported unhandled so the form still processes it
                    ' normally.
                    handled = False
                Else
                    handled = False
                End If
            Else
                handled = False
            End If

            ' Updated after every message that completes without an exception, so it holds the
            ' pointer position at the form's previous message of any kind.
            lastMousePosition = Control.MousePosition
            Return handled
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clears an active hook whose target is a form and leaves screen hooks active; the hooks
    ''' themselves stay in their lists.
    ''' </summary>
    Friend Sub DropNonScreenHooks()
        If m_activeXHook IsNot Nothing AndAlso Not m_activeXHook.TargetSurface.m_isScreenSurface Then
            m_activeXHook = Nothing
        End If
        If m_activeYHook IsNot Nothing AndAlso Not m_activeYHook.TargetSurface.m_isScreenSurface Then
            m_activeYHook = Nothing
        End If
    End Sub

    ''' <summary>
    ''' For a non-master, an axis without an active hook takes the hook at index 0 and refreshes its
    ''' stored position from the current bounds. A master is left untouched.
    ''' </summary>
    Friend Sub EnsureDefaultHooks()
        If Not m_isMasterSurface Then
            If m_activeXHook Is Nothing AndAlso XHooks.Count <> 0 Then
                m_activeXHook = DirectCast(XHooks(0), StickyHook)
                m_activeXHook.HookX = m_activeXHook.GetPos(Me)
            End If
            If m_activeYHook Is Nothing AndAlso YHooks.Count <> 0 Then
                m_activeYHook = DirectCast(YHooks(0), StickyHook)
                m_activeYHook.HookY = m_activeYHook.GetPos(Me)
            End If
        End If
    End Sub
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Adds the hook's target to the candidates unless another, unequal hook in the list already
    ''' points at the same surface.
    ''' </summary>
    Private Function AddCandidateIfUnhooked(ByVal hooks As ArrayList, ByVal candidates As ArrayList, ByVal hook As StickyHook) As Boolean
        Dim addCandidate As Boolean = True

        For Each existing As StickyHook In hooks
            If existing.TargetSurface Is hook.TargetSurface AndAlso Not existing.Equals(hook) Then
                addCandidate = False
                Exit For
            End If
        Next

        If addCandidate Then
            candidates.Add(hook.TargetSurface)
        End If
    End Function

    ''' <summary>
    ''' Rebuilds one axis in three steps: it prunes hooks that no longer hold, puts the active hook
    ''' first, then adds the new hooks found at the form's position. Each addition or removal is
    ''' mirrored on the target with the flipped hook, and the target is taken out of or put back
    ''' into the candidates to match.
    ''' </summary>
    Private Sub SetHookAggregate(ByRef activeHook As StickyHook, ByVal hooks As ArrayList, ByVal candidates As ArrayList, ByVal group As HookGroup, Optional ByVal isGroupMove As Boolean = False)
        Dim lastIndex, index, removed As Integer
        Dim hook As StickyHook

        'drop the hooks that no longer touch
        If hooks.Count <> 0 Then
            lastIndex = hooks.Count - 1
            removed = 0
            For index = 0 To lastIndex
                ' The list shrinks as entries are removed, so index - removed points at the next
                ' unchecked entry. For example, with [a, b, c] and b removed, index 2 reads
                ' position 1, which now holds c.
                hook = DirectCast(hooks(index - removed), StickyHook)
                ' A hook is dropped when the form no longer sits exactly at the hook's position,
                ' when its edges are out of snap range, or when its target now overlaps the form.
                If Not IsHookValid(m_wrappedForm.Bounds, hook, True) OrElse IsOverlapping(hook.TargetSurface) Then
                    hooks.RemoveAt(index - removed)
                    If Not candidates.Contains(hook.TargetSurface) Then candidates.Add(hook.TargetSurface)
                    hook.TargetSurface.UnregisterHook(hook.FlipHook(Me, hook.TargetSurface))
                    If hook.Equals(activeHook) Then activeHook = Nothing
                    removed += 1
                End If
            Next
        End If

        'put the active hook first
        If activeHook IsNot Nothing Then
            ' Skipped when the active hook already heads the list.
            If hooks.Count = 0 OrElse Not activeHook.Equals(hooks(0)) Then
                If Not IsOverlapping(activeHook.TargetSurface) Then
                    activeHook.Registered = True
                    lastIndex = hooks.Count - 1
                    removed = 0
                    For index = 0 To lastIndex
                        ' Other hooks to the same target are removed and unregistered first, so
                        ' that target appears once after the active hook is inserted at index 0.
                        hook = DirectCast(hooks(index - removed), StickyHook)
                        If hook.TargetSurface Is activeHook.TargetSurface Then
                            hook.TargetSurface.UnregisterHook(hook.FlipHook(Me, hook.TargetSurface))
                            hooks.RemoveAt(index - removed)
                            removed += 1
                        End If
                    Next
                    hooks.Insert(0, activeHook)
                    activeHook.TargetSurface.RegisterHook(activeHook.FlipHook(Me, activeHook.TargetSurface))
                    candidates.Remove(activeHook.TargetSurface)
                Else
                    ' An active hook whose target overlaps the form is given up, and its target
                    ' becomes a candidate again.
                    If Not candidates.Contains(activeHook.TargetSurface) Then candidates.Add(activeHook.TargetSurface)
                    activeHook = Nothing
                End If
            End If
        End If

        'add the new hooks found at our position
        If group.Count <> 0 Then
            For index = 0 To group.Count - 1
                hook = group.Hooks(index)
                If Not IsOverlapping(hook.TargetSurface) Then
                    ' A found hook is added only when its stored position matches where the form
                    ' now is; a hook found at any other position is ignored.
                    If (hook.IsXBased = True AndAlso hook.HookX = m_wrappedForm.Location.X) OrElse
                       (Not hook.IsXBased AndAlso hook.HookY = m_wrappedForm.Location.Y) Then
                        hook.Registered = True
                        hooks.Add(hook)
                        candidates.Remove(hook.TargetSurface)
                        hook.TargetSurface.RegisterHook(hook.FlipHook(Me, hook.TargetSurface))
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The comparisons are strict, so forms that only share an edge do not overlap: a form from 0
    ''' to 100 against a target from 100 to 200 fails because 100 &gt; 100 is false. A screen
    ''' surface never counts as overlapping.
    ''' </summary>
    Private Function IsOverlapping(ByVal targetSurface As StickySurface) As Boolean
        If Not targetSurface.m_isScreenSurface AndAlso
           m_wrappedForm.Left < targetSurface.m_wrappedForm.Right AndAlso
           m_wrappedForm.Right > targetSurface.m_wrappedForm.Left AndAlso
           m_wrappedForm.Top < targetSurface.m_wrappedForm.Bottom AndAlso
           m_wrappedForm.Bottom > targetSurface.m_wrappedForm.Top Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Re-evaluates both axes against the given targets, passing each axis's active target along.
    ''' With targets Nothing, group keeps its default value, so SetHookAggregate only prunes and
    ''' reorders.
    ''' </summary>
    Private Sub RefreshHooks(ByVal targets As ArrayList)
        Dim group As HookGroup

        If targets IsNot Nothing Then
            If m_activeXHook IsNot Nothing Then
                group = FindXHooks(m_wrappedForm.Bounds, False, targets, m_activeXHook.TargetSurface)
            Else
                group = FindXHooks(m_wrappedForm.Bounds, False, targets, Nothing)
            End If
        End If
        SetHookAggregate(m_activeXHook, XHooks, XCandidates, group, True)

        If targets IsNot Nothing Then
            If m_activeYHook IsNot Nothing Then
                group = FindYHooks(m_wrappedForm.Bounds, False, targets, m_activeYHook.TargetSurface)
            Else
                group = FindYHooks(m_wrappedForm.Bounds, False, targets, Nothing)
            End If
        End If
        SetHookAggregate(m_activeYHook, YHooks, YCandidates, group, True)
    End Sub

    ''' <summary>
    ''' Releases every hook on both axes, mirroring each removal on its target, and clears both
    ''' active hooks. Candidates are emptied; resetCandidates True refills both lists with every
    ''' other surface of the owner collection, while False leaves them empty, as Dispose uses it.
    ''' </summary>
    Friend Sub DetachAllHooks(Optional ByVal resetCandidates As Boolean = True)
        m_activeXHook = Nothing
        m_activeYHook = Nothing
        XCandidates.Clear()
        YCandidates.Clear()

        Dim hook As StickyHook
        For Each hook In XHooks
            hook.TargetSurface.UnregisterHook(hook.FlipHook(Me, hook.TargetSurface))
        Next
        XHooks.Clear()

        For Each hook In YHooks
            hook.TargetSurface.UnregisterHook(hook.FlipHook(Me, hook.TargetSurface))
        Next
        YHooks.Clear()

        If resetCandidates Then
            XCandidates.AddRange(m_ownerCollection)
            XCandidates.Remove(Me)
            YCandidates.AddRange(XCandidates)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first hook in the axis list whose type pairs with the given side, for example
    ''' TopTopHook or TopBottomHook for Top, or Nothing when there is none. AndAlso binds tighter
    ''' than OrElse, so each line of the condition is one side test, and None matches no hook.
    ''' </summary>
    Private Function FindSideHook(ByVal side As SnapSide) As StickyHook
        Dim foundHook As StickyHook = Nothing
        Dim hooks As ArrayList

        If side = SnapSide.Left OrElse side = SnapSide.Right Then
            hooks = XHooks
        Else
            hooks = YHooks
        End If

        For Each hook As StickyHook In hooks
            With hook
                If side = SnapSide.Bottom AndAlso (.Type = StickyHook.HookTypes.BottomBottomHook OrElse .Type = StickyHook.HookTypes.BottomTopHook) OrElse
                   side = SnapSide.Top AndAlso (.Type = StickyHook.HookTypes.TopTopHook OrElse .Type = StickyHook.HookTypes.TopBottomHook) OrElse
                   side = SnapSide.Right AndAlso (.Type = StickyHook.HookTypes.RightRightHook OrElse .Type = StickyHook.HookTypes.RightLeftHook) OrElse
                   side = SnapSide.Left AndAlso (.Type = StickyHook.HookTypes.LeftLeftHook OrElse .Type = StickyHook.HookTypes.LeftRightHook) Then
                    foundHook = hook
                    Exit For
                End If
            End With
        Next

        Return foundHook
    End Function

    ''' <summary>
    ''' Tells whether a hook still holds for the given bounds. Without checkPosition, a screen hook
    ''' always holds. With it, the axis coordinate must first equal GetPos exactly, after which a
    ''' screen hook holds. For a form target, the ranges on the other axis must be within
    ''' m_snapPixels of touching, and the hook's pair of edges within m_snapPixels of each other.
    ''' </summary>
    Private Function IsHookValid(ByVal bounds As Rectangle, ByVal hook As StickyHook, Optional ByVal checkPosition As Boolean = False) As Boolean
        If hook.TargetSurface.m_isScreenSurface AndAlso Not checkPosition Then
            Return True
        End If

        If checkPosition Then
            If (hook.IsXBased = True AndAlso bounds.X <> hook.GetPos(Me)) OrElse (Not hook.IsXBased AndAlso bounds.Y <> hook.GetPos(Me)) Then
                Return False
            End If
            If hook.TargetSurface.m_isScreenSurface Then
                Return True
            End If
        End If

        Dim targetBounds As Rectangle = hook.TargetSurface.m_wrappedForm.Bounds
        With hook
            If .Type = StickyHook.HookTypes.LeftRightHook OrElse .Type = StickyHook.HookTypes.RightLeftHook OrElse
               .Type = StickyHook.HookTypes.LeftLeftHook OrElse .Type = StickyHook.HookTypes.RightRightHook Then
                ' The vertical ranges must be within snap distance of touching: a target from 200
                ' to 400 accepts our bottom from 190 and our top up to 410.
                If bounds.Bottom < targetBounds.Top - m_snapPixels OrElse bounds.Top > targetBounds.Bottom + m_snapPixels Then
                    Return False
                End If

                If .Type = StickyHook.HookTypes.LeftRightHook Then
                    ' Our left edge must lie within m_snapPixels of the target's right edge: with
                    ' that right edge at 500, a left edge of 507 passes and 511 fails.
                    If bounds.Left < targetBounds.Right - m_snapPixels OrElse bounds.Left > targetBounds.Right + m_snapPixels Then
                        Return False
                    End If
                    Return True
                End If
                If .Type = StickyHook.HookTypes.RightLeftHook Then
                    If targetBounds.Left < bounds.Right - m_snapPixels OrElse targetBounds.Left > bounds.Right + m_snapPixels Then
                        Return False
                    End If
                    Return True
                End If
                If .Type = StickyHook.HookTypes.LeftLeftHook Then
                    If targetBounds.Left < bounds.Left - m_snapPixels OrElse targetBounds.Left > bounds.Left + m_snapPixels Then
                        Return False
                    End If
                    Return True
                End If
                ' The remaining X type compares the two right edges.
                If targetBounds.Right < bounds.Right - m_snapPixels OrElse targetBounds.Right > bounds.Right + m_snapPixels Then
                    Return False
                End If
                Return True
            End If

            If bounds.Right < targetBounds.Left - m_snapPixels OrElse bounds.Left > targetBounds.Right + m_snapPixels Then
                Return False
            End If

            If .Type = StickyHook.HookTypes.TopBottomHook Then
                If bounds.Top < targetBounds.Bottom - m_snapPixels OrElse bounds.Top > targetBounds.Bottom + m_snapPixels Then
                    Return False
                End If
                Return True
            End If
            If .Type = StickyHook.HookTypes.BottomTopHook Then
                If targetBounds.Top < bounds.Bottom - m_snapPixels OrElse targetBounds.Top > bounds.Bottom + m_snapPixels Then
                    Return False
                End If
                Return True
            End If
            If .Type = StickyHook.HookTypes.TopTopHook Then
                If targetBounds.Top < bounds.Top - m_snapPixels OrElse targetBounds.Top > bounds.Top + m_snapPixels Then
                    Return False
                End If
                Return True
            End If
            ' The remaining Y type compares the two bottom edges.
            If targetBounds.Bottom < bounds.Bottom - m_snapPixels OrElse targetBounds.Bottom > bounds.Bottom + m_snapPixels Then
                Return False
            End If
            Return True
        End With
    End Function

    ''' <summary>
    ''' Indexing a Collection by a missing key throws, so the catch turns absence into False.
    ''' </summary>
    Private Function KeyExists(ByVal col As Collection, ByVal key As String) As Boolean
        Try
            Dim item As Object = col(key)
            KeyExists = True
        Catch ex As Exception
            KeyExists = False
        End Try
    End Function

    ''' <summary>
    ''' Returns as soon as it removes an entry, so the loop never reads the shifted list.
    ''' </summary>
    Private Sub RemoveHook(ByVal hooks As ArrayList, ByVal hook As StickyHook)
        If hooks.Count <> 0 Then
            For index As Integer = 0 To hooks.Count - 1
                If hook.Equals(hooks(index)) Then
                    hooks.RemoveAt(index)
                    Return
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Walks the hook graph depth first from this surface, using surfaces as the visited list, and
    ''' leaves every reachable surface in it with this one first. The actions (bring to front, state
    ''' change, screen refresh) run on each surface except one whose list was empty on entry, which
    ''' is the walk's starting surface. Float follows every hook; any other type follows only hooks
    ''' of that type on its own axis. Screen targets are never entered.
    ''' </summary>
    Private Sub EnumerateHooks(ByVal surfaces As ArrayList, Optional ByVal state As FormWindowState = CType(-1, FormWindowState), Optional ByVal bringToFront As Boolean = False, Optional ByVal hookType As StickyHook.HookTypes = StickyHook.HookTypes.Float, Optional ByVal updateScreen As Boolean = False)
        surfaces.Add(Me)
        If surfaces.Count <> 1 Then
            If bringToFront Then
                NativeMethods.SetWindowPos(m_wrappedForm.Handle.ToInt32(), 0, 0, 0, 0, 0, 19)
            End If

            If CInt(state) <> -1 Then
                Select Case state
                    Case FormWindowState.Normal
                        ' Forwarded commands carry LParam -1, which SnapMessageProcessor uses to
                        ' avoid forwarding them again.
                        NativeMethods.SendMessage(m_wrappedForm.Handle.ToInt32(), NativeMethods.MessageSysCommand, NativeMethods.SysCommandRestore, -1)
                    Case FormWindowState.Minimized
                        NativeMethods.SendMessage(m_wrappedForm.Handle.ToInt32(), NativeMethods.MessageSysCommand, NativeMethods.SysCommandMinimize, -1)
                    Case FormWindowState.Maximized
                        NativeMethods.SendMessage(m_wrappedForm.Handle.ToInt32(), NativeMethods.MessageSysCommand, NativeMethods.SysCommandMaximize, -1)
                End Select
            End If

            If updateScreen Then
                UpdateScreenArea(m_wrappedForm.Bounds, True, Nothing)
            End If
        End If

        Dim hook As StickyHook
        If hookType = StickyHook.HookTypes.Float OrElse StickyHook.IsXBased(hookType) Then
            If XHooks.Count <> 0 Then
                For Each hook In XHooks
                    If hookType = StickyHook.HookTypes.Float OrElse hook.Type = hookType Then
                        If Not hook.TargetSurface.m_isScreenSurface AndAlso Not surfaces.Contains(hook.TargetSurface) Then
                            hook.TargetSurface.EnumerateHooks(surfaces, state, bringToFront, hookType, updateScreen)
                        End If
                    End If
                Next
            End If
        End If

        If hookType = StickyHook.HookTypes.Float OrElse Not StickyHook.IsXBased(hookType) Then
            If YHooks.Count <> 0 Then
                For Each hook In YHooks
                    If hookType = StickyHook.HookTypes.Float OrElse hook.Type = hookType Then
                        If Not hook.TargetSurface.m_isScreenSurface AndAlso Not surfaces.Contains(hook.TargetSurface) Then
                            hook.TargetSurface.EnumerateHooks(surfaces, state, bringToFront, hookType, updateScreen)
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every surface of the owner collection that this surface cannot reach through hooks,
    ''' excluding itself.
    ''' </summary>
    Private Function GetUngroupedSurfaces() As ArrayList
        Dim groupSurfaces As New ArrayList
        Dim surface As StickySurface
        Dim others As New ArrayList

        EnumerateHooks(groupSurfaces, CType(-1, FormWindowState), False, StickyHook.HookTypes.Float, False)
        groupSurfaces.Remove(Me)

        For Each surface In m_ownerCollection
            If surface IsNot Me AndAlso Not groupSurfaces.Contains(surface) Then
                others.Add(surface)
            End If
        Next

        Return others
    End Function

    ''' <summary>
    ''' With invert, swaps left with right and top with bottom, the same transform UpdateScreenArea
    ''' applies; without it, rebuilds the same rectangle from its edges.
    ''' </summary>
    Private Function InvertRectangle(ByVal rect As Rectangle, Optional ByVal invert As Boolean = True) As Rectangle
        If invert Then
            Return Rectangle.FromLTRB(rect.Left + rect.Width, rect.Top + rect.Height, rect.Left, rect.Top)
        End If
        Return Rectangle.FromLTRB(rect.Left, rect.Top, rect.Left + rect.Width, rect.Top + rect.Height)
    End Function

    ''' <summary>
    ''' Chooses m_screen. An explicit screen wins; with refreshScreen and a known screen, the screen
    ''' is looked up again at a point m_snapPixels inside its top-left corner; otherwise
    ''' Screen.FromRectangle picks the screen holding most of bounds.
    ''' </summary>
    Friend Sub UpdateScreenArea(ByVal bounds As Rectangle, Optional ByVal refreshScreen As Boolean = False, Optional ByVal targetScreen As Screen = Nothing)
        If targetScreen IsNot Nothing Then
            m_screen = targetScreen
        ElseIf refreshScreen AndAlso m_screen IsNot Nothing Then
            Me.m_screen = Screen.FromPoint(New Point(m_screen.Bounds.Left + m_snapPixels, m_screen.Bounds.Top + m_snapPixels))
        Else
            m_screen = Screen.FromRectangle(bounds)
        End If

        m_screenWorkingArea = m_screen.WorkingArea
        ' Stores the working area with its edges swapped. An area at 0, 0 sized 1920 by 1040
        ' becomes X 1920, Y 1040, width -1920 and height -1040, so Left reads 1920 and Right reads
        ' 0. The screen tests in this class are written against that layout.
        m_screenWorkingArea = Rectangle.FromLTRB(m_screenWorkingArea.Left + m_screenWorkingArea.Width, m_screenWorkingArea.Top + m_screenWorkingArea.Height, m_screenWorkingArea.Left, m_screenWorkingArea.Top)
    End Sub

    ''' <summary>
    ''' Two screens count as the same when their bounds are equal.
    ''' </summary>
    Friend Function IsSameScreen(ByVal first As Screen, ByVal second As Screen) As Boolean
        If first.Bounds.Equals(second.Bounds) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Docking turns stickiness off and releases all hooks. Floating again restores the value saved
    ''' before docking, and clears it for the next time the form docks.
    ''' </summary>
    Private Sub OnAppBarDockChanged(ByVal sender As Object, ByVal e As AppBarSurface.DockChangedEventArgs)
        If e.DockEdge <> AppBarSurface.DockEdges.Float Then
            ' A second dock change while already docked finds m_isSticky False and keeps the value
            ' saved at the first.
            If m_isSticky = True Then
                m_stickyBeforeDock = m_isSticky
                m_isSticky = False
                DetachAllHooks(True)
            End If
        Else
            m_isSticky = m_stickyBeforeDock
            m_stickyBeforeDock = False
        End If
    End Sub

    ''' <summary>
    ''' Shifts the surfaces chained through RightLeftHook hooks and those chained through
    ''' BottomTopHook hooks by the change in this form's size. It then rebuilds the hooks of all of
    ''' them, and of this surface, against the surfaces no hook reaches.
    ''' </summary>
    Private Sub OnRolledUpChanged(ByVal sender As Object, ByVal e As RollupSupport.RollupChangedEventArgs)
        Dim belowSurfaces As ArrayList
        Dim deltaWidth, deltaHeight As Integer
        Dim rightSurfaces As New ArrayList

        belowSurfaces = New ArrayList
        EnumerateHooks(rightSurfaces, CType(-1, FormWindowState), False, StickyHook.HookTypes.RightLeftHook, False)
        rightSurfaces.Remove(Me)
        EnumerateHooks(belowSurfaces, CType(-1, FormWindowState), False, StickyHook.HookTypes.BottomTopHook, False)
        belowSurfaces.Remove(Me)

        ' The form has already taken its new size, so the change is measured between the two
        ' bounds that RollupSupport keeps.
        deltaHeight = m_appBarSurface.RollupSupport.RolledUpBounds.Height - m_appBarSurface.RollupSupport.RestoredBounds.Height
        deltaWidth = m_appBarSurface.RollupSupport.RolledUpBounds.Width - m_appBarSurface.RollupSupport.RestoredBounds.Width
        ' Rolling up gives rolled-up minus restored size, and any other state negates it. For
        ' example, a restored height of 300 and a rolled-up height of 30 move the surfaces below
        ' by -270 on roll-up and by +270 on restore.
        If e.RollupState <> RollupSupport.RollupStates.RolledUpState Then
            deltaHeight = -deltaHeight
            deltaWidth = -deltaWidth
        End If

        Dim surface As StickySurface

        'move the neighbours below and to the right along with the new size
        If deltaHeight <> 0 Then
            For Each surface In belowSurfaces
                With surface.m_wrappedForm
                    .Top = .Top + deltaHeight
                End With
            Next
        End If

        If deltaWidth <> 0 Then
            For Each surface In rightSurfaces
                With surface.m_wrappedForm
                    .Left = .Left + deltaWidth
                End With
            Next
        End If

        ' The union of both lists plus this surface gets its hooks rebuilt; a surface found in
        ' both lists is taken once.
        For Each surface In belowSurfaces
            If Not rightSurfaces.Contains(surface) Then
                rightSurfaces.Add(surface)
            End If
        Next
        rightSurfaces.Add(Me)

        ' belowSurfaces is reused to hold the surfaces that no hook reaches.
        belowSurfaces = GetUngroupedSurfaces()
        For Each surface In rightSurfaces
            surface.RefreshHooks(belowSurfaces)
        Next
    End Sub

    ''' <summary>
    ''' Keeps both candidate lists in step with the owner collection. An added surface is appended
    ''' without a duplicate check, and a removed one leaves both lists.
    ''' </summary>
    Private Sub OnSurfaceCollectionChanged(ByVal surface As StickySurface, ByVal removed As Boolean)
        If Not m_isScreenSurface And Not (surface Is Me) Then
            If removed Then
                XCandidates.Remove(surface)
                YCandidates.Remove(surface)
            Else
                XCandidates.Add(surface)
                YCandidates.Add(surface)
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Does its work once; later calls do nothing. It unsubscribes the three handlers added in the
    ''' constructor, releases every hook on both sides without refilling the candidates, disposes
    ''' the app bar and the message hook, and drops its references. Afterwards the hook and
    ''' candidate lists are Nothing, so members that read them find Nothing.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        If Not m_disposed Then
            m_disposed = True

            If Not m_isScreenSurface Then
                RemoveHandler m_appBarSurface.DockChanged, AddressOf Me.OnAppBarDockChanged
                RemoveHandler m_ownerCollection.SurfaceCollectionChanged, AddressOf Me.OnSurfaceCollectionChanged
                RemoveHandler m_appBarSurface.RollupSupport.RollupChanged, AddressOf Me.OnRolledUpChanged
                DetachAllHooks(False)
            End If

            If m_appBarSurface IsNot Nothing Then
                m_appBarSurface.Dispose()
                m_appBarSurface = Nothing
            End If

            If m_messageHook IsNot Nothing Then
                m_messageHook.Dispose()
                m_messageHook = Nothing
            End If
            m_activeXHook = Nothing
            m_activeYHook = Nothing
            XHooks = Nothing
            YHooks = Nothing
            XCandidates = Nothing
            YCandidates = Nothing
            m_groupSurfaces = Nothing
            m_ownerCollection = Nothing
            m_wrappedForm = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Builds a surface with no owner collection, form, lists or message hook; its flags keep their
    ''' declared defaults.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
End Namespace
