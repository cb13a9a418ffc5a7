Imports DemoApplication

''' <summary>
''' Checks rollup on the demo forms: toggling by double-click, hooked neighbours following the size
''' change, the optional caption button, and the button images cut from a resource strip.
''' </summary>
Public Class RollupTests
    Inherits FormTest

    <Fact>
    Public Sub DoubleClickRollsUpAndBackWithTheDemoLayouts()
        Dim form As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(100, 100, 300, 360))
        ' The rollup helper is read once, and its Size is what the form shrinks to on the first
        ' double-click, so the first assertion compares against it rather than a fixed size.
        Dim rollup As RollupSupport = Surface(form).Rollup

        Raise(form, "OnDoubleClick")
        Assert.Equal(rollup.Size, form.Size)
        Assert.False(form.gbSettings.Visible)

        ' A second double-click restores the exact bounds the form was opened with and shows the
        ' settings group again.
        Raise(form, "OnDoubleClick")
        Assert.Equal(New Rectangle(100, 100, 300, 360), form.Bounds)
        Assert.True(form.gbSettings.Visible)
    End Sub

    <Fact>
    Public Sub FormsHookedBelowAndRightFollowTheRollup()
        Dim rolled As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(100, 100, 300, 400))
        Dim below As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(100, 506, 300, 200))
        Dim right As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(405, 100, 200, 200))
        ' Dragging each form to where it already stands hooks it to the rolled form: below sits 6
        ' px under its bottom edge at 500, and right sits 5 px past its right edge at 400.
        Drag(below, below.Bounds)
        Drag(right, right.Bounds)
        Surface(rolled).Rollup.Size = New Size(200, 100)

        ' Rolling up to 200x100 carries hooked neighbours with the moving edges: the bottom goes
        ' from 500 to 100+100=200, and the right edge goes from 400 to 100+200=300.
        Surface(rolled).Rollup.State = RollupSupport.RollupStates.RollUp
        Assert.Equal(200, below.Top)
        Assert.Equal(300, right.Left)

        ' Rolling down restores the 300x400 size, so the neighbours return to the edges at 500 and
        ' 400.
        Surface(rolled).Rollup.State = RollupSupport.RollupStates.RollDown
        Assert.Equal(500, below.Top)
        Assert.Equal(400, right.Left)
    End Sub

    <Fact>
    Public Sub CaptionButtonClickRaisesEventAndRollsUpOnlyWhenShown()
        Dim form As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(100, 100, 300, 360))
        Dim rollup As RollupSupport = Surface(form).Rollup
        Dim clicks As Integer = 0
        AddHandler rollup.CaptionButtonClick, Sub(sender, e) clicks += 1

        ' One raise of the checkbox leaves CustomButton False, so a click at the button's spot
        ' neither raises CaptionButtonClick nor changes the state.
        Raise(form.chkDisplayRollupButton)
        Assert.False(rollup.CustomButton)
        ClickCaptionButton(form)
        Assert.Equal(0, clicks)
        Assert.Equal(RollupSupport.RollupStates.RollDown, rollup.State)

        ' Raising the checkbox again shows the button, and the same click now counts once and
        ' rolls the form up.
        Raise(form.chkDisplayRollupButton)
        ClickCaptionButton(form)
        Assert.Equal(1, clicks)
        Assert.Equal(RollupSupport.RollupStates.RollUp, rollup.State)
    End Sub

    <Fact>
    Public Sub AnotherFormCutsItsButtonBitmapsFromTheStripAndRollsUpToItsCaption()
        Dim form As AnotherForm = Open(Of AnotherForm)(New Rectangle(100, 100, 300, 300))
        ' The reference strip is read straight from the assembly resources, so each tile can be
        ' compared with its source pixels.
        Dim strip As Bitmap = DirectCast(New Resources.ResourceManager("DemoApplication.CustomButtons", GetType(AnotherForm).Assembly).GetObject("CustomButtons"), Bitmap)

        ' Each state from 0 to 2 maps to a 17x17 tile taken 17*state pixels along the strip. For
        ' state 2, the sample at (8,9) must equal strip pixel (42,9).
        For state As Integer = 0 To 2
            Dim tile As Bitmap = Surface(form).Rollup.CustomButtonBitmap(CType(state, RollupSupport.CustomButtonStates))
            Assert.Equal(New Size(17, 17), tile.Size)
            For Each pixel As Point In New Point() {New Point(1, 1), New Point(8, 9)}
                Assert.Equal(strip.GetPixel(17 * state + pixel.X, pixel.Y).ToArgb(), tile.GetPixel(pixel.X, pixel.Y).ToArgb())
            Next
        Next

        ' AnotherForm sets no Rollup.Size: only its caption and frame stay.
        ClickCaptionButton(form)
        Assert.Equal(New Rectangle(100, 100, 300, SystemInformation.CaptionHeight + 2 * SystemInformation.FrameBorderSize.Height), form.Bounds)
        ClickCaptionButton(form)
        Assert.Equal(New Rectangle(100, 100, 300, 300), form.Bounds)
    End Sub

    ''' <summary>
    ''' A click on the custom caption button as Windows reports it: button down and up at its point.
    ''' </summary>
    Private Shared Sub ClickCaptionButton(ByVal form As Form)
        ' Aims 11 px left of the third standard caption button, counted from the right frame edge,
        ' and at the middle of the caption bar. Both values are screen coordinates, as non-client
        ' mouse messages carry them.
        Dim x As Integer = form.Right - SystemInformation.FrameBorderSize.Width - 3 * SystemInformation.CaptionButtonSize.Width - 11
        Dim y As Integer = form.Top + SystemInformation.FrameBorderSize.Height + SystemInformation.CaptionHeight \ 2
        ' The point is packed into lParam with y in the high word and x in the low word, and down
        ' then up are sent so the handler sees a whole click.
        SendMessage(form.Handle.ToInt32(), MessageNcLeftButtonDown, 0, (y << 16) Or x)
        SendMessage(form.Handle.ToInt32(), MessageNcLeftButtonUp, 0, (y << 16) Or x)
    End Sub
End Class
