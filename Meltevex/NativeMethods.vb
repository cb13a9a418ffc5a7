''' <summary>
''' Collects Win32 message numbers, command values and style flags, P/Invoke declarations for
''' user32, comctl32, gdi32 and shell32, the structures they marshal, and a window hook class.
''' Handles cross the native boundary as 32-bit Integers, and NativeRect goes by reference so native
''' code can fill or change it in place. Several functions come in pairs where the second call frees
''' or applies what the first returned: device contexts, deferred window moves and regions.
''' MessageHookWindow attaches to a live window handle, gives each of its messages to a delegate
''' first, and detaches on Dispose.
''' </summary>
Friend Module NativeMethods

#Region " Constants "

    ''' <summary>
    ''' Message and command values are decimal; for example 534 is 0x216, and 561 and 562 are 0x231
    ''' and 0x232, the messages that bracket a user move or resize loop.
    ''' </summary>
    Friend Const MessageMoving As Integer = 534
    Friend Const ShowMaximized As Integer = 3
    Friend Const MessageEnterSizeMove As Integer = 561
    Friend Const MessageExitSizeMove As Integer = 562
    Friend Const MessageSizing As Integer = 532
    Friend Const ShowMinimized As Integer = 6
    Friend Const FlagValue28 As Integer = 28
    Friend Const MessageWindowPosChanged As Integer = 71
    Friend Const MessageMouseMove As Integer = 512
    Friend Const MessageLeftButtonDown As Integer = 513
    Friend Const MessageLeftButtonUp As Integer = 514
    ''' <summary>
    ''' 61458 is 0xF012, the move command 0xF010 combined with the caption hit-test value 2; sent
    ''' with the system-command message it starts a drag as if the caption had been grabbed.
    ''' </summary>
    Friend Const SysCommandMoveCaption As Integer = 61458
    Friend Const MessageSysCommand As Integer = 274
    Friend Const MessageClose As Integer = 16
    Friend Const MessageDestroy As Integer = 2
    Friend Const MessageNcHitTest As Integer = 132
    Friend Const MessageNcActivate As Integer = 134
    Friend Const MessageNcPaint As Integer = 133
    Friend Const MessageNcLeftButtonDown As Integer = 161
    Friend Const MessageNcLeftButtonUp As Integer = 162
    ''' <summary>
    ''' 262144 is 0x40000; HitTestFrameFlag and ExStyleAppWindow share this value, so code must know
    ''' which style word it is testing.
    ''' </summary>
    Friend Const HitTestFrameFlag As Integer = 262144
    Friend Const HitTestCaption As Integer = 2
    Friend Const HitTestBorder As Integer = 18
    Friend Const ExStyleFlagMask As Integer = 32768
    Friend Const ExStyleCombinedMask As Integer = 33024
    Friend Const ExStyleAppWindow As Integer = 262144
    ''' <summary>
    ''' Message codes for the first argument of SHAppBarMessage.
    ''' </summary>
    Friend Const AppBarMessageNew As Integer = 0
    Friend Const AppBarMessageRemove As Integer = 1
    Friend Const AppBarMessageQueryPos As Integer = 2
    Friend Const AppBarMessageSetPos As Integer = 3
    ''' <summary>
    ''' Many of the following names repeat a value, e.g. ModeOneAlt, ModeOneBis and ModeOneTer are
    ''' all 1, so a Select Case listing two of them only ever matches the first.
    ''' </summary>
    Friend Const ModeSix As Integer = 6
    Friend Const ModeNine As Integer = 9
    Friend Const AppBarMessageSetAutoHideBar As Integer = 8
    Friend Const ModeOneAlt As Integer = 1
    Friend Const ModeThreeAlt As Integer = 3
    Friend Const ModeZeroAlt As Integer = 0
    Friend Const ModeOneAlt2 As Integer = 1
    Friend Const ModeTwoAlt As Integer = 2
    Friend Const ModeFive As Integer = 5
    Friend Const ModeZeroAlt2 As Integer = 0
    Friend Const ModeNineAlt As Integer = 9
    Friend Const ModeTen As Integer = 10
    Friend Const ModeEleven As Integer = 11
    Friend Const ModeTwelve As Integer = 12
    Friend Const ModeThirteen As Integer = 13
    Friend Const ModeFourteen As Integer = 14
    Friend Const ModeFifteen As Integer = 15
    Friend Const ModeSixteen As Integer = 16
    Friend Const ModeSeventeen As Integer = 17
    Friend Const ModeEighteen As Integer = 18
    Friend Const ModeThreeBis As Integer = 3
    Friend Const ModeTwoBis As Integer = 2
    Friend Const ModeOneBis As Integer = 1
    Friend Const ModeFour As Integer = 4
    Friend Const ModeThirty As Integer = 30
    Friend Const ModeThirtyOne As Integer = 31
    Friend Const ModeFiftyTwo As Integer = 52
    Friend Const ModeFiftyThree As Integer = 53
    Friend Const ModeThirtyTwo As Integer = 32
    Friend Const ModeThirtyThree As Integer = 33
    Friend Const ModeSeven As Integer = 7
    Friend Const ModeEightBis As Integer = 8
    Friend Const ModeFortyFive As Integer = 45
    Friend Const ModeFortySix As Integer = 46
    Friend Const ModeTwelveBis As Integer = 12
    Friend Const OffsetNegative16 As Integer = -16
    Friend Const ModeFiftyFive As Integer = 55
    Friend Const ModeSixSevenFour As Integer = 674
    Friend Const ModeTwoTer As Integer = 2
    Friend Const ModeSixteenBis As Integer = 16
    Friend Const FlagValue268435456 As Integer = 268435456
    ''' <summary>
    ''' -20 is the index of the extended window style for GetWindowLong and SetWindowLong.
    ''' </summary>
    Friend Const WindowLongExStyle As Integer = -20
    Friend Const ModeFourBis As Integer = 4
    Friend Const Mode256 As Integer = 256
    Friend Const ModeSixteenTer As Integer = 16
    Friend Const ModeEightTer As Integer = 8
    Friend Const Mode512 As Integer = 512
    Friend Const Mode512Bis As Integer = 512
    Friend Const Mode1024 As Integer = 1024
    Friend Const ModeOneTer As Integer = 1
    Friend Const ModeFourTer As Integer = 4
    Friend Const ModeSixteenQuad As Integer = 16
    Friend Const ModeTwoQuad As Integer = 2
    Friend Const WindowPosMoveOnly As Integer = 533
    Friend Const ModeOneQuad As Integer = 1
    Friend Const ModeTwoQuint As Integer = 2
    Friend Const ModeThreeQuint As Integer = 3
    Friend Const ModeFourQuint As Integer = 4
    Friend Const ModeFiveQuint As Integer = 5
    Friend Const ModeSixQuint As Integer = 6
    Friend Const ModeSevenQuint As Integer = 7
    Friend Const ModeEightQuint As Integer = 8
    Friend Const ModeZeroQuint As Integer = 0
    Friend Const ModeOneSext As Integer = 1
    Friend Const ModeTwoSext As Integer = 2
    Friend Const ModeZeroSext As Integer = 0
    Friend Const ModeThreeSext As Integer = 3
    Friend Const ModeOneSept As Integer = 1
    Friend Const ModeSixSept As Integer = 6
    Friend Const SysCommandMaximize As Integer = 61488
    Friend Const SysCommandMinimize As Integer = 61472
    Friend Const SysCommandRestore As Integer = 61728
    Friend Const MessageNcLeftButtonDoubleClick As Integer = 163

#End Region

#Region " Declares "

    ''' <summary>
    ''' Frees mouse capture held by a window in this thread, which lets the system take over the
    ''' mouse for a drag started afterwards.
    ''' </summary>
    Friend Declare Function ReleaseCapture Lib "user32" () As Integer
    ''' <summary>
    ''' Calls the comctl32 export with the structure by reference; its Size field must hold the
    ''' structure's byte count, 16 here, or the call fails.
    ''' </summary>
    Friend Declare Function TrackMouseEvent Lib "comctl32.dll" Alias "_TrackMouseEvent" ( _
            ByRef _
            p0 As TrackMouseEventInfo) _
            As Integer

#Region " User32.DLL "

    ''' <summary>
    ''' ANSI entry point whose lParam is a pointer to the caller's NativeRect, so the receiving
    ''' window can read and rewrite it during the call.
    ''' </summary>
    Friend Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" ( _
            ByVal hWnd As Integer, _
            ByVal Msg As Integer, _
            ByVal wParam As Integer, _
            ByRef lParam As NativeRect) As Integer
    ''' <summary>
    ''' Overload for a plain integer lParam; Visual Basic picks between the two by the type of the
    ''' fourth argument.
    ''' </summary>
    Friend Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" ( _
            ByVal hWnd As Integer, _
            ByVal Msg As Integer, _
            ByVal wParam As Integer, _
            ByVal lParam As Integer) As Integer


    ''' <summary>
    ''' The device context covers the whole window, frame included, and must be handed back with
    ''' ReleaseDC using the same hWnd.
    ''' </summary>
    Friend Declare Function GetWindowDC Lib "user32.dll" (ByVal hWnd As Integer) As Integer
    ''' <summary>
    ''' Fills the rectangle in screen coordinates, including the non-client frame.
    ''' </summary>
    Friend Declare Function GetWindowRect Lib "user32.dll" ( _
            ByVal hWnd As Integer, _
            ByRef lpRect As NativeRect) As Integer
    Friend Declare Function ReleaseDC Lib "user32.dll" (ByVal hWnd As Integer, ByVal hdc As Integer) As Integer


    ''' <summary>
    ''' Passing 0 as the rectangle pointer invalidates the whole client area; a nonzero bErase also
    ''' erases the background on the next paint.
    ''' </summary>
    Friend Declare Function InvalidateRect Lib "user32.dll" ( _
            ByVal hwndRedrw As Integer, _
            ByVal ptrToSpecifiedRect As Integer, _
            ByVal bErase As Integer) As Integer


    ''' <summary>
    ''' ANSI aliases of the 32-bit window-long accessors; SetWindowLong returns the previous value,
    ''' which lets callers restore it later.
    ''' </summary>
    Friend Declare Function GetWindowLong Lib "user32.dll" Alias "GetWindowLongA" ( _
            ByVal hWnd As Integer, _
            ByVal nIndex As Integer) As Integer
    Friend Declare Function GetSystemMetrics Lib "user32.dll" ( _
            ByVal nIndex As Integer) As Integer

    Friend Declare Function SetWindowLong Lib "user32.dll" Alias "SetWindowLongA" ( _
            ByVal hWnd As Integer, _
            ByVal nIndex As Integer, _
            ByVal dwNewLong As Integer) As Integer

    ''' <summary>
    ''' un1 and un2 select the kind of standard control and its state to draw into the rectangle.
    ''' </summary>
    Friend Declare Function DrawFrameControl Lib "user32.dll" ( _
            ByVal hdc As Integer, _
            ByRef lpRect As NativeRect, _
            ByVal un1 As Integer, _
            ByVal un2 As Integer) As Integer

    Friend Declare Function ShowWindow Lib "user32.dll" ( _
            ByVal hWnd As Integer, _
            ByVal nCmdShow As Integer) As Integer


    ''' <summary>
    ''' Starts a batch sized for nNumWindows moves; the handle returned must go to the first
    ''' DeferWindowPos.
    ''' </summary>
    Friend Declare Function BeginDeferWindowPos Lib "user32.dll" ( _
            ByVal nNumWindows As Integer) As Integer
    ''' <summary>
    ''' Returns the handle to use in the next call, which may differ from the one passed in; zero
    ''' means the batch was abandoned.
    ''' </summary>
    Friend Declare Function DeferWindowPos Lib "user32.dll" ( _
            ByVal hWinPosInfo As Integer, _
            ByVal hWnd As Integer, _
            ByVal hWndInsertAfter As Integer, _
            ByVal x As Integer, _
            ByVal y As Integer, _
            ByVal cx As Integer, _
            ByVal cy As Integer, _
            ByVal wFlags As Integer) As Integer
    ''' <summary>
    ''' Applies all deferred moves at once and frees the batch handle.
    ''' </summary>
    Friend Declare Function EndDeferWindowPos Lib "user32.dll" ( _
        ByVal hWinPosInfo As Integer) As Integer


    ''' <summary>
    ''' wFlags chooses which of position, size and z-order the call ignores.
    ''' </summary>
    Friend Declare Function SetWindowPos Lib "user32.dll" ( _
            ByVal hWnd As Integer, _
            ByVal hWndInsertAfter As Integer, _
            ByVal x As Integer, _
            ByVal y As Integer, _
            ByVal cx As Integer, _
            ByVal cy As Integer, _
            ByVal wFlags As Integer) As Integer

#End Region

#Region " Gdi32.DLL "
    ''' <summary>
    ''' Writes the combination of src1 and src2 into dest, chosen by mode; dest must already be a
    ''' region handle and its old shape is lost.
    ''' </summary>
    Friend Declare Function CombineRgn Lib "gdi32.dll" (ByVal dest As Integer, ByVal src1 As Integer, ByVal src2 As Integer, ByVal mode As Integer) As Integer
    Friend Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As Integer) As Integer
    ''' <summary>
    ''' Returns a new region handle that the caller owns and must free with DeleteObject unless the
    ''' system has taken it over.
    ''' </summary>
    Friend Declare Function CreateRectRgnIndirect Lib "gdi32.dll" (ByRef lpRect As NativeRect) As Integer

#End Region

#Region " Shell32.DLL "
    ''' <summary>
    ''' pData.Size must hold the structure's byte count before each call.
    ''' </summary>
    Friend Declare Function SHAppBarMessage Lib "shell32.dll" (ByVal dwMessage As Integer, ByRef pData As AppBarData) As Integer

#End Region

#End Region

#Region " Structures "

    ''' <summary>
    ''' Four 32-bit fields in Win32 RECT order; a Visual Basic Structure is laid out sequentially by
    ''' default, which the by-reference calls above depend on.
    ''' </summary>
    Friend Structure NativeRect
        Friend Left As Integer
        Friend Top As Integer
        Friend Right As Integer
        Friend Bottom As Integer
    End Structure

    ''' <summary>
    ''' Matches the shell's app bar record: size, owner window, callback message, screen edge,
    ''' bounds and an extra argument, 36 bytes with these Integer fields.
    ''' </summary>
    Friend Structure AppBarData
        Friend Size As Integer
        Friend Window As Integer
        Friend CallbackMessage As Integer
        Friend Edge As Integer
        Friend Bounds As NativeRect
        Friend LParam As Integer
    End Structure

    Friend Structure NativePoint
        Friend X As Integer
        Friend Y As Integer
    End Structure

    ''' <summary>
    ''' Four Integers, 16 bytes; Flags selects the kind of tracking and TrackWindow is the window
    ''' that receives the resulting notifications.
    ''' </summary>
    Friend Structure TrackMouseEventInfo
        Friend Size As Integer
        Friend Flags As Integer
        Friend TrackWindow As Integer
        Friend HoverTime As Integer
    End Structure

#End Region

#Region " Classes "

    ''' <summary>
    ''' Subclasses an existing window so a delegate sees each of its messages before the window's
    ''' own procedure does.
    ''' </summary>
    Friend Class MessageHookWindow
        Inherits NativeWindow
        Implements IDisposable

        Friend Delegate Function MessageHandler(ByRef m As Message) As Boolean
        Private MyHandler As MessageHandler
        Private mDisposed As Boolean

        Friend Sub New(ByVal handle As IntPtr, ByVal handler As MessageHandler)
            MyHandler = handler
            ' The handler is stored before the window procedure is replaced, so WndProc never runs
            ' before MyHandler is set.
            AssignHandle(handle)
        End Sub

        ''' <summary>
        ''' Each message goes to the handler first and on to the window unless the handler took it.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As Message)
            ' Because m is passed by reference, a handler returning True can set m.Result to
            ' answer the message itself, and one returning False may still alter m before the
            ' window sees it.
            If Not MyHandler(m) Then MyBase.WndProc(m)
        End Sub

        ''' <summary>
        ''' ReleaseHandle puts the window's previous procedure back; the flag turns any later call
        ''' into a no-op.
        ''' </summary>
        Friend Sub Dispose() Implements IDisposable.Dispose
            If mDisposed = False Then
                mDisposed = True
                ReleaseHandle()
            End If
        End Sub
    End Class

#End Region

End Module
