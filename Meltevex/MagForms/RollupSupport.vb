Imports System.Drawing

Namespace MagForms
    ''' <summary>
    ''' Rolls a form up to a small size and back, and shows an optional button in its caption that
    ''' does the same.
    ''' </summary>
    Public NotInheritable Class RollupSupport

#Region " Enumerations "
        ''' <summary>
        ''' Profiles store 0 for the unrolled form and 1 for the rolled-up one.
        ''' </summary>
        Public Enum RollupStates As Integer
            RollDown = 0
            UnrolledState = 0
            RollUp = 1
            RolledUpState = 1
        End Enum

        ''' <summary>
        ''' Each state indexes one bitmap of the custom caption button.
        ''' </summary>
        Public Enum CustomButtonStates As Integer
            Normal = 0
            Hot = 1
            Pressed = 2
        End Enum
#End Region

#Region " Events "
        Public NotInheritable Class RollupChangedEventArgs
            Inherits EventArgs
            Public ReadOnly RollupState As RollupStates
            Public Sub New(ByVal state As RollupStates)
                RollupState = state
            End Sub
        End Class

        Public NotInheritable Class CaptionButtonClickEventArgs
            Inherits EventArgs
        End Class

        Public Delegate Sub RollupChangedEventHandler(ByVal sender As Object, ByVal e As RollupChangedEventArgs)
        Public Delegate Sub CaptionButtonClickEventHandler(ByVal sender As Object, ByVal e As CaptionButtonClickEventArgs)

        ''' <summary>
        ''' Raised after the form has taken its new size.
        ''' </summary>
        Public Event RollupChanged As RollupChangedEventHandler
        Public Event CaptionButtonClick As CaptionButtonClickEventHandler
#End Region

#Region " Private Variables "
        Private m_form As Form
        Private m_state As RollupStates = RollupStates.UnrolledState
        Private m_size As Size
        Private m_sizeMode As Integer
        Private m_rolledUpBounds As Rectangle
        Private m_restoredBounds As Rectangle
        Private m_customButton As Boolean
        Private m_buttonState As CustomButtonStates = CustomButtonStates.Normal
        Private m_buttonBitmaps(2) As Bitmap
#End Region

        Friend Sub New(ByVal formToRoll As Form)
            m_form = formToRoll
            m_restoredBounds = formToRoll.Bounds
        End Sub

#Region " Properties "
        Public Property State() As RollupStates
            Get
                Return m_state
            End Get
            Set(ByVal Value As RollupStates)
                If Value = m_state Then Exit Property

                ' Each bounds is kept from the form's current place, so a form moved while rolled
                ' up is restored where it now is.
                If Value = RollupStates.RolledUpState Then
                    m_restoredBounds = m_form.Bounds
                    m_rolledUpBounds = New Rectangle(m_form.Location, If(m_size.Width = 0, New Size(m_form.Width, SystemInformation.CaptionHeight + 2 * SystemInformation.FrameBorderSize.Height), m_size))
                Else
                    m_rolledUpBounds = m_form.Bounds
                    m_restoredBounds = New Rectangle(m_form.Location, m_restoredBounds.Size)
                End If
                m_state = Value
                If Value = RollupStates.RolledUpState Then
                    m_form.Bounds = m_rolledUpBounds
                Else
                    m_form.Bounds = m_restoredBounds
                End If
                RaiseEvent RollupChanged(Me, New RollupChangedEventArgs(Value))
            End Set
        End Property

        ''' <summary>
        ''' The size the form takes rolled up. Until it is set (Width 0), the form keeps its width
        ''' and only its caption and frame stay.
        ''' </summary>
        Public Property Size() As Size
            Get
                Return m_size
            End Get
            Set(ByVal Value As Size)
                m_size = Value
            End Set
        End Property

        Public Property SizeMode() As Integer
            Get
                Return m_sizeMode
            End Get
            Set(ByVal Value As Integer)
                m_sizeMode = Value
            End Set
        End Property

        Public ReadOnly Property RolledUpBounds() As Rectangle
            Get
                Return m_rolledUpBounds
            End Get
        End Property

        Public ReadOnly Property RestoredBounds() As Rectangle
            Get
                Return m_restoredBounds
            End Get
        End Property

        Public Property CustomButton() As Boolean
            Get
                Return m_customButton
            End Get
            Set(ByVal Value As Boolean)
                m_customButton = Value
                m_buttonState = CustomButtonStates.Normal
                PaintButton()
            End Set
        End Property

        Public Property CustomButtonBitmap(ByVal buttonState As CustomButtonStates) As Bitmap
            Get
                Return m_buttonBitmaps(buttonState)
            End Get
            Set(ByVal Value As Bitmap)
                m_buttonBitmaps(buttonState) = Value
            End Set
        End Property
#End Region

#Region " Caption Button "
        ''' <summary>
        ''' The button's place in screen coordinates: in the caption, left of the three system
        ''' buttons, as large as its bitmaps.
        ''' </summary>
        Private Function ButtonBounds() As Rectangle
            Dim frame As Size = SystemInformation.FrameBorderSize
            Dim systemButton As Size = SystemInformation.CaptionButtonSize
            Return New Rectangle(m_form.Right - frame.Width - 3 * systemButton.Width - 19, _
                                 m_form.Top + frame.Height + (SystemInformation.CaptionHeight - 17) \ 2, 17, 17)
        End Function

        ''' <summary>
        ''' The caption is drawn through a window DC. Where none is given, nothing is drawn.
        ''' </summary>
        Private Sub PaintButton()
            If Not m_customButton OrElse m_buttonBitmaps(m_buttonState) Is Nothing Then Exit Sub
            Dim windowDC As Integer = NativeMethods.GetWindowDC(m_form.Handle.ToInt32())
            If windowDC = 0 Then Exit Sub

            Dim button As Rectangle = ButtonBounds()
            Using gr As Graphics = Graphics.FromHdc(New IntPtr(windowDC))
                gr.DrawImage(m_buttonBitmaps(m_buttonState), button.X - m_form.Left, button.Y - m_form.Top)
            End Using
            NativeMethods.ReleaseDC(m_form.Handle.ToInt32(), windowDC)
        End Sub

        ''' <summary>
        ''' Handles the non-client messages of the custom button and returns True for those it took.
        ''' A click is a button down and a button up, both inside the button.
        ''' </summary>
        Friend Function ProcessMessage(ByRef m As Message) As Boolean
            If Not m_customButton Then Return False

            Select Case m.Msg
                Case NativeMethods.MessageNcPaint, NativeMethods.MessageNcActivate
                    PaintButton()
                Case NativeMethods.MessageNcHitTest
                    If ButtonBounds().Contains(PointFromLParam(m)) Then
                        If m_buttonState = CustomButtonStates.Normal Then SetButtonState(CustomButtonStates.Hot)
                        m.Result = New IntPtr(NativeMethods.HitTestBorder)
                        Return True
                    End If
                    If m_buttonState = CustomButtonStates.Hot Then SetButtonState(CustomButtonStates.Normal)
                Case NativeMethods.MessageNcLeftButtonDown
                    If ButtonBounds().Contains(PointFromLParam(m)) Then
                        SetButtonState(CustomButtonStates.Pressed)
                        Return True
                    End If
                Case NativeMethods.MessageNcLeftButtonUp
                    If m_buttonState = CustomButtonStates.Pressed Then
                        SetButtonState(CustomButtonStates.Normal)
                        If ButtonBounds().Contains(PointFromLParam(m)) Then
                            RaiseEvent CaptionButtonClick(Me, New CaptionButtonClickEventArgs)
                            If m_state = RollupStates.RolledUpState Then
                                State = RollupStates.UnrolledState
                            Else
                                State = RollupStates.RolledUpState
                            End If
                        End If
                        Return True
                    End If
            End Select
            Return False
        End Function

        Private Sub SetButtonState(ByVal buttonState As CustomButtonStates)
            m_buttonState = buttonState
            PaintButton()
        End Sub

        ''' <summary>
        ''' The screen point of a non-client mouse message: x in the low word, y in the high word.
        ''' </summary>
        Private Shared Function PointFromLParam(ByVal m As Message) As Point
            Dim value As Integer = m.LParam.ToInt32()
            Return New Point((value << 16) >> 16, value >> 16)
        End Function
#End Region

    End Class
End Namespace
