Imports DemoApplication

Public Class StartTests
    Inherits FormTest

    <Fact>
    Public Sub MainFormRegistersAsMasterAndShowsItsSettings()
        Dim form As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(100, 100, 300, 360))
        Dim sticky As StickySurface = Surface(form)

        Assert.NotNull(sticky)
        Assert.True(sticky.IsMasterSurface)
        Assert.True(form.chkToggleMaster.Checked)
        Assert.Equal(sticky.IsSticky, form.chkIsSticky.Checked)
        Assert.Equal(sticky.RestrictMovement, form.chkRestrictMovement.Checked)
        Assert.Equal(sticky.AppBar.AutoHide, form.chkAutoHide.Checked)
        Assert.Equal(sticky.Rollup.CustomButton, form.chkDisplayRollupButton.Checked)
        Assert.Equal(0, form.cboDockEdge.SelectedIndex)
        Assert.Equal(sticky.UserKey, form.tbUserKey.Text)
        Assert.NotNull(form.btnNewSurface.Image)
    End Sub
End Class
