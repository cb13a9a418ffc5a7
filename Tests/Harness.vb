Imports System.Runtime.InteropServices
Imports DemoApplication

''' <summary>
''' Plays the window manager's part: the drag and sizing messages that Windows sends, through the
''' stand-in's SendMessage, and the move to the rectangle that comes back. Each test class gets a
''' fresh collection, as Main makes one, and closes its forms afterwards.
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable

    Protected ReadOnly Surfaces As StickySurfaceCollection

    Protected Sub New()
        Surfaces = New StickySurfaceCollection
        DmoMainModule.surfacesCollection = Surfaces
    End Sub

    Protected Function Open(Of T As {Form, New})(ByVal bounds As Rectangle) As T
        Dim form As New T
        form.StartPosition = FormStartPosition.Manual
        form.Bounds = bounds
        form.Show()
        form.Bounds = bounds
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Raises a control's own event handler, as a click (or a double-click, or the focus leaving)
    ''' would.
    ''' </summary>
    Protected Shared Sub Raise(ByVal control As Control, Optional ByVal handler As String = "OnClick")
        GetType(Control).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, New Object() {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    Protected Function Surface(ByVal form As Form) As StickySurface
        Return Surfaces(form)
    End Function

    ''' <summary>
    ''' One drag step: WM_ENTERSIZEMOVE, the mouse moved by mouseMove, WM_MOVING (or WM_SIZING at sizingEdge) with the proposed
    ''' rectangle, the move to the rectangle that comes back, and WM_EXITSIZEMOVE.
    ''' </summary>
    Protected Function Drag(ByVal form As Form, ByVal proposed As Rectangle, Optional ByVal sizingEdge As Integer = 0, Optional ByVal mouseMove As Integer = 0) As Rectangle
        Dim handle As Integer = form.Handle.ToInt32()
        Dim rect As New NativeRect With {.Left = proposed.Left, .Top = proposed.Top, .Right = proposed.Right, .Bottom = proposed.Bottom}
        SendMessage(handle, MessageEnterSizeMove, 0, 0)
        Cursor.Position = New Point(Cursor.Position.X + mouseMove, Cursor.Position.Y)
        SendMessage(handle, If(sizingEdge = 0, MessageMoving, MessageSizing), sizingEdge, rect)
        form.Bounds = Rectangle.FromLTRB(rect.Left, rect.Top, rect.Right, rect.Bottom)
        SendMessage(handle, MessageExitSizeMove, 0, 0)
        Application.DoEvents()
        Return form.Bounds
    End Function

    ''' <summary>
    ''' The hook types a surface holds to target on both axes.
    ''' </summary>
    Protected Shared Function HookTypes(ByVal owner As StickySurface, ByVal target As StickySurface) As List(Of StickyHook.HookTypes)
        Dim types As New List(Of StickyHook.HookTypes)
        For Each hook As StickyHook In owner.XHooks
            If hook.TargetSurface Is target Then types.Add(hook.Type)
        Next
        For Each hook As StickyHook In owner.YHooks
            If hook.TargetSurface Is target Then types.Add(hook.Type)
        Next
        Return types
    End Function

    Protected ReadOnly Property WorkingArea() As Rectangle
        Get
            Return Screen.PrimaryScreen.WorkingArea
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
            form.Close()
        Next
        Application.DoEvents()
        Surfaces.Dispose()
    End Sub
End Class
