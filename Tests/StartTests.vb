Imports DemoApplication

''' <summary>
''' Checks the demo's start-up state, its buttons that create new surfaces, and the shutdown path of
''' the module's Main.
''' </summary>
Public Class StartTests
    Inherits FormTest

    <Fact>
    Public Sub MainFormRegistersAsMasterAndShowsItsSettings()
        Dim form As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(100, 100, 300, 360))
        Dim sticky As StickySurface = Surface(form)

        Assert.NotNull(sticky)
        Assert.True(sticky.IsMasterSurface)
        ' Every checkbox and the user key box must mirror the state the surface opened with, and
        ' the dock-edge list starts at its first entry.
        Assert.True(form.chkToggleMaster.Checked)
        Assert.Equal(sticky.IsSticky, form.chkIsSticky.Checked)
        Assert.Equal(sticky.RestrictMovement, form.chkRestrictMovement.Checked)
        Assert.Equal(sticky.AppBar.AutoHide, form.chkAutoHide.Checked)
        Assert.Equal(sticky.Rollup.CustomButton, form.chkDisplayRollupButton.Checked)
        Assert.Equal(0, form.cboDockEdge.SelectedIndex)
        Assert.Equal(sticky.UserKey, form.tbUserKey.Text)
        Assert.NotNull(form.btnNewSurface.Image)
    End Sub

    <Fact>
    Public Sub CreateButtonsOpenBothKindsOfSurface()
        Dim form As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(100, 100, 300, 360))

        Raise(form.btnNewSurface)
        Raise(form.btnSecondForm)

        ' Four surfaces exist after the two clicks, so the new forms land at indexes 2 and 3 in
        ' click order.
        Assert.Equal(4, Surfaces.Count)
        Assert.IsType(Of DmoMainForm)(Surfaces(2).WrappedForm)
        Assert.IsType(Of AnotherForm)(Surfaces(3).WrappedForm)
        Assert.True(Surfaces(3).AppBar.Enabled)
        Assert.True(Surfaces(3).Rollup.CustomButton)
    End Sub

    <Fact>
    Public Sub ClosingMainFormEndsProgramAfterDisposingCollection()
        Dim running As StickySurfaceCollection = Nothing
        ' Main does not return until the main form closes, so the close is scheduled from a timer
        ' that fires 200 ms later inside Main's message loop. The timer captures the live
        ' collection first.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   timer.Stop()
                                   running = DmoMainModule.surfacesCollection
                                   Application.OpenForms.OfType(Of DmoMainForm)().First().Close()
                               End Sub
        timer.Start()

        DmoMainModule.Main()

        ' The captured collection ends empty, and the module field is Nothing once Main returns.
        Assert.Equal(0, running.Count)
        Assert.Null(DmoMainModule.surfacesCollection)
    End Sub
End Class
