Imports System.Drawing
Imports System.Runtime.InteropServices

Namespace MagForms
    ''' <summary>
    ''' Docks a form to a screen edge as an application bar, registered with the shell so that the
    ''' edge is reserved. Also holds the form's RollupSupport, which sees its messages first.
    ''' </summary>
    Public NotInheritable Class AppBarSurface
        Implements IDisposable

#Region " Enumerations and Events "
        ''' <summary>
        ''' The shell's edge numbers; Float is not docked.
        ''' </summary>
        Public Enum DockEdges As Integer
            Float = -1
            Left = 0
            Top = 1
            Right = 2
            Bottom = 3
        End Enum

        Public NotInheritable Class DockChangingEventArgs
            Inherits EventArgs
            Public ReadOnly DockEdge As DockEdges
            ''' <summary>
            ''' The rectangle the form is about to take.
            ''' </summary>
            Public ReadOnly Bounds As Rectangle
            Public Sub New(ByVal edge As DockEdges, ByVal newBounds As Rectangle)
                DockEdge = edge
                Bounds = newBounds
            End Sub
        End Class

        Public NotInheritable Class DockChangedEventArgs
            Inherits EventArgs
            Public ReadOnly DockEdge As DockEdges
            Public Sub New(ByVal edge As DockEdges)
                DockEdge = edge
            End Sub
        End Class

        Public Delegate Sub DockChangingEventHandler(ByVal sender As Object, ByVal e As DockChangingEventArgs)
        Public Delegate Sub DockChangedEventHandler(ByVal sender As Object, ByVal e As DockChangedEventArgs)

        Public Event DockChanging As DockChangingEventHandler
        Public Event DockChanged As DockChangedEventHandler
#End Region

#Region " Private Variables "
        ''' <summary>
        ''' How far a docked bar is dragged before it floats, and how much of a hidden bar stays.
        ''' </summary>
        Private Const m_dragPixels As Integer = 10
        Private Const m_hiddenPixels As Integer = 4

        Private m_form As Form
        Private m_rollup As RollupSupport
        Private m_enabled As Boolean
        Private m_dock As DockEdges = DockEdges.Float
        Private m_dockedSize As Size
        Private m_sizable As Boolean
        Private m_autoHide As Boolean
        Private m_autoResetAutoHide As Boolean
        Private m_stayOnTop As Boolean
        Private m_registered As Boolean
        Private m_hidden As Boolean
        ''' <summary>
        ''' The bounds the form had before it docked, and those it has docked while it is hidden.
        ''' </summary>
        Private m_floatBounds As Rectangle
        Private m_dockedBounds As Rectangle
        ''' <summary>
        ''' Runs while the shell lets the bar auto-hide, and checks the pointer: a hidden bar gets no
        ''' mouse messages.
        ''' </summary>
        Private WithEvents m_autoHideTimer As New Timer With {.Interval = 200}
        Private m_disposed As Boolean
#End Region

        ''' <summary>
        ''' messageHook is the surface's hook, which hands the form's messages to ProcessMessage.
        ''' </summary>
        Friend Sub New(ByVal formToDock As Form, ByVal enabled As Boolean, ByVal autoHide As Boolean, ByVal messageHook As NativeMethods.MessageHookWindow)
            m_form = formToDock
            m_enabled = enabled
            m_autoHide = autoHide
            m_rollup = New RollupSupport(formToDock)
            m_dockedSize = formToDock.Size
            m_floatBounds = formToDock.Bounds
        End Sub

#Region " Properties "
        Public ReadOnly Property RollupSupport() As RollupSupport
            Get
                Return m_rollup
            End Get
        End Property

        ''' <summary>
        ''' Disabling a docked bar floats it.
        ''' </summary>
        Public Property Enabled() As Boolean
            Get
                Return m_enabled
            End Get
            Set(ByVal Value As Boolean)
                m_enabled = Value
                If Not Value Then Dock = DockEdges.Float
            End Set
        End Property

        ''' <summary>
        ''' Stays Float while the bar is disabled. Floating puts back the bounds the form had
        ''' before it docked.
        ''' </summary>
        Public Property Dock() As DockEdges
            Get
                Return m_dock
            End Get
            Set(ByVal Value As DockEdges)
                If Not m_enabled Then Value = DockEdges.Float
                If Value = m_dock Then Exit Property

                If m_dock = DockEdges.Float Then m_floatBounds = m_form.Bounds
                m_hidden = False
                m_dock = Value
                If Value = DockEdges.Float Then
                    Register(False)
                    RaiseEvent DockChanging(Me, New DockChangingEventArgs(Value, m_floatBounds))
                    m_form.TopMost = False
                    m_form.Bounds = m_floatBounds
                    If m_autoResetAutoHide Then m_autoHide = False
                Else
                    DoDocking(m_form.Bounds, True, Nothing)
                End If
                RaiseEvent DockChanged(Me, New DockChangedEventArgs(Value))
            End Set
        End Property

        ''' <summary>
        ''' Width at the left and right edges, Height at the top and bottom.
        ''' </summary>
        Public Property DockedSize() As Size
            Get
                Return m_dockedSize
            End Get
            Set(ByVal Value As Size)
                m_dockedSize = Value
                DoDocking(m_form.Bounds, True, Nothing)
            End Set
        End Property

        Public Property Sizable() As Boolean
            Get
                Return m_sizable
            End Get
            Set(ByVal Value As Boolean)
                m_sizable = Value
            End Set
        End Property

        ''' <summary>
        ''' The shell takes one auto-hide bar an edge; a bar refused there stays shown.
        ''' </summary>
        Public Property AutoHide() As Boolean
            Get
                Return m_autoHide
            End Get
            Set(ByVal Value As Boolean)
                m_autoHide = Value
                If m_dock <> DockEdges.Float Then SetAutoHideBar()
            End Set
        End Property

        ''' <summary>
        ''' With this on, floating the bar turns AutoHide off.
        ''' </summary>
        Public Property AutoResetAutoHide() As Boolean
            Get
                Return m_autoResetAutoHide
            End Get
            Set(ByVal Value As Boolean)
                m_autoResetAutoHide = Value
            End Set
        End Property

        ''' <summary>
        ''' Keeps the docked bar above other windows.
        ''' </summary>
        Public Property StayOnTop() As Boolean
            Get
                Return m_stayOnTop
            End Get
            Set(ByVal Value As Boolean)
                m_stayOnTop = Value
                If m_dock <> DockEdges.Float Then m_form.TopMost = Value
            End Set
        End Property

        ''' <summary>
        ''' Set through the window's extended style, as the shell reads it.
        ''' </summary>
        Public Property ShowInTaskBar() As Boolean
            Get
                Return (NativeMethods.GetWindowLong(m_form.Handle.ToInt32(), NativeMethods.WindowLongExStyle) And NativeMethods.ExStyleAppWindow) <> 0
            End Get
            Set(ByVal Value As Boolean)
                Dim style As Integer = NativeMethods.GetWindowLong(m_form.Handle.ToInt32(), NativeMethods.WindowLongExStyle)
                If Value Then
                    style = style Or NativeMethods.ExStyleAppWindow
                Else
                    style = style And Not NativeMethods.ExStyleAppWindow
                End If
                NativeMethods.SetWindowLong(m_form.Handle.ToInt32(), NativeMethods.WindowLongExStyle, style)
            End Set
        End Property
#End Region

#Region " Docking "
        ''' <summary>
        ''' Lays the docked bar along its edge of targetScreen, or of the screen that holds bounds:
        ''' the edge's full length, DockedSize across, pushed off the space other bars reserve.
        ''' With notify, DockChanging tells the rectangle first. A floating bar is left alone.
        ''' </summary>
        Public Sub DoDocking(ByVal bounds As Rectangle, ByVal notify As Boolean, ByVal targetScreen As Screen)
            If m_dock = DockEdges.Float Then Exit Sub
            If targetScreen Is Nothing Then targetScreen = Screen.FromRectangle(bounds)

            Dim area As Rectangle = targetScreen.WorkingArea
            Dim data As NativeMethods.AppBarData = NewAppBarData()
            Dim docked As Rectangle = area
            Select Case m_dock
                Case DockEdges.Left
                    docked.Width = m_dockedSize.Width
                Case DockEdges.Right
                    docked = Rectangle.FromLTRB(area.Right - m_dockedSize.Width, area.Top, area.Right, area.Bottom)
                Case DockEdges.Top
                    docked.Height = m_dockedSize.Height
                Case DockEdges.Bottom
                    docked = Rectangle.FromLTRB(area.Left, area.Bottom - m_dockedSize.Height, area.Right, area.Bottom)
            End Select
            data.Bounds.Left = docked.Left
            data.Bounds.Top = docked.Top
            data.Bounds.Right = docked.Right
            data.Bounds.Bottom = docked.Bottom

            If Not m_registered Then Register(True)
            NativeMethods.SHAppBarMessage(NativeMethods.AppBarMessageQueryPos, data)
            NativeMethods.SHAppBarMessage(NativeMethods.AppBarMessageSetPos, data)
            docked = Rectangle.FromLTRB(data.Bounds.Left, data.Bounds.Top, data.Bounds.Right, data.Bounds.Bottom)
            SetAutoHideBar()

            If notify Then RaiseEvent DockChanging(Me, New DockChangingEventArgs(m_dock, docked))
            m_hidden = False
            m_form.Bounds = docked
            m_form.TopMost = m_stayOnTop
        End Sub

        Private Function NewAppBarData() As NativeMethods.AppBarData
            Dim data As New NativeMethods.AppBarData
            data.Size = Marshal.SizeOf(GetType(NativeMethods.AppBarData))
            data.Window = m_form.Handle.ToInt32()
            data.Edge = m_dock
            Return data
        End Function

        ''' <summary>
        ''' ABM_NEW or ABM_REMOVE.
        ''' </summary>
        Private Sub Register(ByVal register As Boolean)
            If register Then
                m_registered = NativeMethods.SHAppBarMessage(NativeMethods.AppBarMessageNew, NewAppBarData()) <> 0
            ElseIf m_registered Then
                NativeMethods.SHAppBarMessage(NativeMethods.AppBarMessageRemove, NewAppBarData())
                m_registered = False
                m_autoHideTimer.Enabled = False
            End If
        End Sub

        Private Sub SetAutoHideBar()
            Dim data As NativeMethods.AppBarData = NewAppBarData()
            data.LParam = If(m_autoHide, 1, 0)
            ' ABM_SETAUTOHIDEBAR answers 0 when another bar already hides at this edge.
            m_autoHideTimer.Enabled = NativeMethods.SHAppBarMessage(NativeMethods.AppBarMessageSetAutoHideBar, data) <> 0 AndAlso m_autoHide
            If Not m_autoHideTimer.Enabled AndAlso m_hidden Then ShowBar()
        End Sub

        ''' <summary>
        ''' Slides the docked bar out over its edge until only a thin strip of it stays on screen.
        ''' </summary>
        Private Sub HideBar()
            Dim strip As Rectangle = m_form.Bounds
            m_dockedBounds = strip
            Select Case m_dock
                Case DockEdges.Left
                    strip.X = strip.Left - strip.Width + m_hiddenPixels
                Case DockEdges.Right
                    strip.X = strip.Right - m_hiddenPixels
                Case DockEdges.Top
                    strip.Y = strip.Top - strip.Height + m_hiddenPixels
                Case DockEdges.Bottom
                    strip.Y = strip.Bottom - m_hiddenPixels
            End Select
            m_hidden = True
            m_form.Bounds = strip
        End Sub

        Private Sub ShowBar()
            m_hidden = False
            m_form.Bounds = m_dockedBounds
        End Sub

        ''' <summary>
        ''' The pointer reaching the strip of a hidden bar shows it; leaving a shown bar hides it.
        ''' </summary>
        Private Sub OnAutoHideTimerTick(ByVal sender As Object, ByVal e As EventArgs) Handles m_autoHideTimer.Tick
            If m_form.Bounds.Contains(Control.MousePosition) <> m_hidden Then Exit Sub
            If m_hidden Then ShowBar() Else HideBar()
        End Sub

        ''' <summary>
        ''' The edge of its working area that the rectangle reaches past, or Float.
        ''' </summary>
        Private Shared Function EdgeCrossed(ByVal bounds As Rectangle) As DockEdges
            Dim area As Rectangle = Screen.FromRectangle(bounds).WorkingArea
            If bounds.Left < area.Left Then Return DockEdges.Left
            If bounds.Top < area.Top Then Return DockEdges.Top
            If bounds.Right > area.Right Then Return DockEdges.Right
            If bounds.Bottom > area.Bottom Then Return DockEdges.Bottom
            Return DockEdges.Float
        End Function

        ''' <summary>
        ''' How far the rectangle lies from the docked bar, away from its edge.
        ''' </summary>
        Private Function DistanceFromEdge(ByVal bounds As Rectangle) As Integer
            Select Case m_dock
                Case DockEdges.Left
                    Return bounds.Left - m_form.Left
                Case DockEdges.Right
                    Return m_form.Left - bounds.Left
                Case DockEdges.Top
                    Return bounds.Top - m_form.Top
                Case Else
                    Return m_form.Top - bounds.Top
            End Select
        End Function

        ''' <summary>
        ''' The WM_SIZING edge that faces away from the screen edge: WMSZ_RIGHT, WMSZ_BOTTOM,
        ''' WMSZ_LEFT or WMSZ_TOP.
        ''' </summary>
        Private Function InnerSizingEdge() As Integer
            Select Case m_dock
                Case DockEdges.Left
                    Return 2
                Case DockEdges.Top
                    Return 6
                Case DockEdges.Right
                    Return 1
                Case Else
                    Return 3
            End Select
        End Function
#End Region

        ''' <summary>
        ''' Sees each message of the form before snapping does, and returns True for those it
        ''' handled: the roll-up button's, a drag that docks or floats the bar, and the sizing of a
        ''' docked bar.
        ''' </summary>
        Friend Function ProcessMessage(ByRef m As Message) As Boolean
            If m_rollup.ProcessMessage(m) Then Return True
            If Not m_enabled Then Return False

            Select Case m.Msg
                Case NativeMethods.MessageMoving, NativeMethods.MessageSizing
                    Dim nativeBounds As NativeMethods.NativeRect = DirectCast(m.GetLParam(GetType(NativeMethods.NativeRect)), NativeMethods.NativeRect)
                    Dim bounds As Rectangle = Rectangle.FromLTRB(nativeBounds.Left, nativeBounds.Top, nativeBounds.Right, nativeBounds.Bottom)

                    If m.Msg = NativeMethods.MessageMoving Then
                        If m_dock = DockEdges.Float Then
                            Dim edge As DockEdges = EdgeCrossed(bounds)
                            If edge = DockEdges.Float Then Return False
                            Dock = edge
                        ElseIf DistanceFromEdge(bounds) > m_dragPixels Then
                            m_floatBounds.Location = bounds.Location
                            Dock = DockEdges.Float
                        End If
                    ElseIf m_dock = DockEdges.Float Then
                        Return False
                    ElseIf m_sizable AndAlso m.WParam.ToInt32() = InnerSizingEdge() Then
                        If m_dock = DockEdges.Left OrElse m_dock = DockEdges.Right Then
                            DockedSize = New Size(bounds.Width, m_dockedSize.Height)
                        Else
                            DockedSize = New Size(m_dockedSize.Width, bounds.Height)
                        End If
                    End If

                    ' The form stays where docking put it.
                    nativeBounds.Left = m_form.Left
                    nativeBounds.Top = m_form.Top
                    nativeBounds.Right = m_form.Right
                    nativeBounds.Bottom = m_form.Bottom
                    Marshal.StructureToPtr(nativeBounds, m.LParam, True)
                    Return True
            End Select
            Return False
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not m_disposed Then
                m_disposed = True
                Register(False)
                m_autoHideTimer.Dispose()
            End If
        End Sub

    End Class
End Namespace
