' Describes one snap link between an edge of a surface and an edge of a target surface, and does
' the edge arithmetic for it. A hook's Type picks which pair of edges meet. IsXBased splits the
' types into those that fix a horizontal coordinate, stored in HookX, and those that fix a
' vertical one, stored in HookY. GetPos turns a type and two rectangles into the coordinate the
' local surface must take. FlipHook builds or names the matching hook for the other surface, so
' both sides of a link can be kept.
Imports System.Drawing
Imports System.Windows.Forms

Namespace MagForms
    ''' <summary>
    ''' Represents a hook that joins an edge of a surface to an
    ''' edge of a target surface.
    ''' </summary>
    Public NotInheritable Class StickyHook
        Public Registered As Boolean
        Public TargetSurface As StickySurface
        Public MouseDownPos As Point
        ''' <summary>
        ''' Only one of HookX and HookY is meaningful, chosen by IsXBased on Type; FlipHook sets
        ''' just that one and leaves the other at 0.
        ''' </summary>
        Public HookX As Integer
        Public HookY As Integer
        Public [Type] As HookTypes

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Determines whether the hook type joins vertical edges,
        ''' so that the hook position is an x coordinate.
        ''' </summary>
        Public Shared Function IsXBased(ByVal hookType As HookTypes) As Boolean
            ' The four types with Left or Right at both ends join vertical edges; Float and all
            ' Top/Bottom types give False.
            If hookType = HookTypes.LeftLeftHook OrElse _
               hookType = HookTypes.LeftRightHook OrElse _
               hookType = HookTypes.RightLeftHook OrElse _
               hookType = HookTypes.RightRightHook Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Determines whether the current hook joins vertical edges.
        ''' </summary>
        Public Function IsXBased() As Boolean
            Return IsXBased([Type])
        End Function

        ''' <summary>
        ''' Calculates the position the local surface must take to
        ''' be joined to the target bounds with the given hook type.
        ''' </summary>
        Public Shared Function GetPos(ByVal hookType As HookTypes, ByVal localBounds As Rectangle, ByVal targetBounds As Rectangle) As Integer
            ' The first edge in a type name is the local surface's edge, the second the target's.
            ' Example: RightLeftHook with target Left 100 and local width 40 gives 60, so the
            ' local right edge lands at 100. Float matches no case and returns the Integer default
            ' 0.
            Select Case hookType
                Case HookTypes.RightLeftHook
                    Return targetBounds.Left - localBounds.Width
                Case HookTypes.LeftRightHook
                    Return targetBounds.Right
                Case HookTypes.BottomTopHook
                    Return targetBounds.Top - localBounds.Height
                Case HookTypes.TopBottomHook
                    Return targetBounds.Bottom
                Case HookTypes.LeftLeftHook
                    Return targetBounds.Left
                Case HookTypes.RightRightHook
                    Return targetBounds.Right - localBounds.Width
                Case HookTypes.TopTopHook
                    Return targetBounds.Top
                Case HookTypes.BottomBottomHook
                    Return targetBounds.Bottom - localBounds.Height
            End Select
        End Function

        ''' <summary>
        ''' Calculates the position the local surface must take to
        ''' be joined to the hook's target surface.
        ''' </summary>
        Public Function GetPos(ByVal localSurface As StickySurface) As Integer
            ' The target rectangle comes from indexing TargetSurface with the local surface, so
            ' TargetSurface must be set first.
            Return GetPos([Type], localSurface.WrappedForm.Bounds, TargetSurface(localSurface))
        End Function

        ''' <summary>
        ''' Creates the opposite hook, seen from the target surface.
        ''' </summary>
        Public Function FlipHook(ByVal newTarget As StickySurface, ByVal parentTarget As StickySurface) As StickyHook
            ' As SetProfileLayout calls it, newTarget is this hook's own local surface and
            ' parentTarget its old target, so the positions returned are for the old target placed
            ' against newTarget.
            Dim targetBounds As Rectangle = newTarget(Nothing)
            Dim parentBounds As Rectangle = parentTarget(newTarget)
            Dim flipped As New StickyHook

            flipped.TargetSurface = newTarget
            flipped.Registered = Registered

            With flipped
                Select Case [Type]
                    Case HookTypes.LeftRightHook
                        .Type = HookTypes.RightLeftHook
                        ' Example: newTarget Left 200 and old target width 50 give HookX 150,
                        ' which puts the old target's right edge on newTarget's left edge.
                        .HookX = targetBounds.Left - parentBounds.Width
                    Case HookTypes.RightLeftHook
                        .Type = HookTypes.LeftRightHook
                        .HookX = targetBounds.Right
                    Case HookTypes.TopBottomHook
                        .Type = HookTypes.BottomTopHook
                        .HookY = targetBounds.Top - parentBounds.Height
                    Case HookTypes.BottomTopHook
                        .Type = HookTypes.TopBottomHook
                        .HookY = targetBounds.Bottom
                    ' Same-edge types read the same from either side, so only the position is
                    ' recomputed.
                    Case Else
                        .Type = [Type]
                        If .Type = HookTypes.LeftLeftHook Then
                            .HookX = targetBounds.Left
                        ElseIf .Type = HookTypes.RightRightHook Then
                            .HookX = targetBounds.Right - parentBounds.Width
                        ElseIf .Type = HookTypes.TopTopHook Then
                            .HookY = targetBounds.Top
                        ElseIf .Type = HookTypes.BottomBottomHook Then
                            .HookY = targetBounds.Bottom - parentBounds.Height
                        End If
                End Select
            End With

            Return flipped
        End Function

        ''' <summary>
        ''' Returns the opposite hook type.
        ''' </summary>
        Public Shared Function FlipHook(ByVal origType As HookTypes) As HookTypes
            ' Type-only form of the same mapping. SaveProfile uses it to spot a link already saved
            ' from the other surface.
            Select Case origType
                Case HookTypes.LeftRightHook
                    Return HookTypes.RightLeftHook
                Case HookTypes.RightLeftHook
                    Return HookTypes.LeftRightHook
                Case HookTypes.TopBottomHook
                    Return HookTypes.BottomTopHook
                Case HookTypes.BottomTopHook
                    Return HookTypes.TopBottomHook
                Case Else
                    Return origType
            End Select
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then Return False

            Try
                Dim hook As StickyHook = CType(obj, StickyHook)

                ' Equality uses only the target instance and the type; positions, Registered and
                ' MouseDownPos are ignored. A non-StickyHook object makes CType throw, which is
                ' caught and gives False.
                If hook.TargetSurface Is TargetSurface AndAlso hook.Type = [Type] Then
                    Return True
                End If

                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The edges that a hook joins.
        ''' </summary>
        Public Enum HookTypes As Integer
            Float = 0
            LeftRightHook = 1
            LeftLeftHook = 2
            TopBottomHook = 3
            TopTopHook = 4
            RightLeftHook = 5
            RightRightHook = 6
            BottomTopHook = 7
            BottomBottomHook = 8
        End Enum
    End Class
End Namespace
