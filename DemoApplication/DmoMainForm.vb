' A demo form that registers itself with the shared surfacesCollection when it loads and keeps the
' StickySurface it gets back, so every later setting goes through that one object. Checkbox and
' combo handlers push the user's choices into the surface, and the PropertiesChanged event pulls
' the surface's state back into the controls through UpdateControls. Dock and rollup events pick
' one of four hand-placed layouts: horizontal for top or bottom docking, vertical for left or
' right, default when floating and rolled down, and rollup when floating and rolled up. On
' closing, the form detaches its handlers and removes itself from the collection, and the two
' profile buttons load or save through that same collection.
Imports Meltevex.MagForms

Public Class DmoMainForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Accessors "

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on StickySurface_PropertiesChanged can bind to it,
    ''' while the AppBar and Rollup events are attached by hand in Load. It stays Nothing until Load
    ''' runs, and almost every handler below dereferences it, so Load must assign it before any of
    ''' them fire.
    ''' </summary>
    Private WithEvents stickySurf As StickySurface

#End Region

#Region " Events "

    ''' <summary>
    ''' Order matters here: register with the collection, attach handlers, set the starting
    ''' properties, size the docked and rolled-up states, then call UpdateControls so the checkboxes
    ''' match what was just set. With the default layout sizes (button 142x34, title 14 high, key
    ''' box 18, load button 32), the docked size works out to 117 by 14+34+54=102 and the rollup
    ''' height to 34+14+18+32+50=148.
    ''' </summary>
    Private Sub dmoMainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intCounter As Integer

        ' add each instance of the form to the formsCollection object
        ' note that you should hold onto the StickySurface that is returned, as
        ' you can then use that StickySurface object rather than the collection
        ' to access the properties and methods of the StickySurface object.
        stickySurf = DmoMainModule.surfacesCollection.Add(Me)

        ' create the event handlers so the code will know we wish to capture the various
        ' events the StickySurface and relevant objects might raise
        AddHandler stickySurf.AppBar.DockChanging, _
            New AppBarSurface.DockChangingEventHandler(AddressOf AppBar_DockChanging)
        ' The handlers are connected in pairs with the RemoveHandler calls in the Closing handler,
        ' so any event added here must also be removed there.
        AddHandler stickySurf.AppBar.DockChanged, _
            New AppBarSurface.DockChangedEventHandler(AddressOf AppBar_DockChanged)
        AddHandler stickySurf.Rollup.RollupChanged, _
            New RollupSupport.RollupChangedEventHandler(AddressOf AppBar_RollupChanged)
        AddHandler stickySurf.Rollup.CaptionButtonClick, _
            New RollupSupport.CaptionButtonClickEventHandler(AddressOf AppBar_CaptionButtonClick)

        ' These are starting values only. UpdateControls copies them into the checkboxes right
        ' afterwards, and from then on the checkboxes drive them.
        stickySurf.AppBar.Enabled = False
        stickySurf.AppBar.Sizable = False
        stickySurf.RestrictMovement = True
        stickySurf.AppBar.AutoResetAutoHide = False
        stickySurf.AppBar.AutoHide = True
        stickySurf.Rollup.CustomButton = True

        ' set up the size of the AppBarSurface when it is docked, determined
        ' by the btnNewSurface and the lblDemoApp controls length and heights
        stickySurf.AppBar.DockedSize = New System.Drawing.Size( _
            Me.btnNewSurface.Width - 25, _
            Me.lblDemoApp.Height + Me.btnNewSurface.Height + 54)

        ' finally set the rollup size -- the size which the form will be set to
        ' when it is "rolled up".
        stickySurf.Rollup.Size = New System.Drawing.Size( _
            Me.Width, _
            Me.btnNewSurface.Height + Me.lblDemoApp.Height + Me.tbUserKey.Height + Me.btnLoadProfile.Height + 50)

        ' reset the properties so we reflect properly the underlying control
        UpdateControls()

        ' The CustomButtons resource holds one strip image of 17-pixel-wide tiles, one tile for
        ' each custom caption button.
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager("DemoApplication.CustomButtons", System.Reflection.Assembly.GetExecutingAssembly())
        ' GetObject returns Object, and the assignment to Bitmap depends on implicit narrowing
        ' conversion.
        Dim img As Bitmap = resources.GetObject("CustomButtons")

        ' now we're going to add custom button bitmaps
        For intCounter = 0 To 2
            ' Each pass gives the surface a new blank 17x17 bitmap and then draws into the one
            ' held by the property. Index 0 copies source columns 0-16, index 1 copies 17-33, and
            ' index 2 copies 34-50 of the strip.
            stickySurf.Rollup.CustomButtonBitmap(intCounter) = New Bitmap(17, 17)
            Dim g As Graphics = Graphics.FromImage(stickySurf.Rollup.CustomButtonBitmap(intCounter))
            g.DrawImage(img, 0, 0, New Rectangle((17 * intCounter), 0, 17, 17), GraphicsUnit.Pixel)
            ' Only the drawing surface is disposed, and the tile bitmap stays owned by the Rollup
            ' object.
            g.Dispose()
        Next intCounter
        ' The source strip can be released because every tile has already been copied into its own
        ' bitmap.
        img.Dispose()
    End Sub

    ''' <summary>
    ''' RemoveHandler with a freshly built delegate still detaches the one added in Load, because
    ''' Visual Basic matches delegates by target and method rather than by instance.
    ''' </summary>
    Private Sub dmoMainForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' finally, if the form is closed, we remove the reference to the StickSurface 
        ' object from the collection. Note that when the underlying form is disposed,
        ' the UnderlyingFormDisposing event will be raised within the StickySurface
        ' object, and it know how to handle this event to do proper clean up.

        ' remove the event handlers so the code will no longer attempt to
        ' capture the various events the StickySurface object or the underlying
        ' objects raise.
        RemoveHandler stickySurf.AppBar.DockChanging, _
            New AppBarSurface.DockChangingEventHandler(AddressOf AppBar_DockChanging)
        RemoveHandler stickySurf.AppBar.DockChanged, _
            New AppBarSurface.DockChangedEventHandler(AddressOf AppBar_DockChanged)
        RemoveHandler stickySurf.Rollup.RollupChanged, _
            New RollupSupport.RollupChangedEventHandler(AddressOf AppBar_RollupChanged)
        RemoveHandler stickySurf.Rollup.CaptionButtonClick, _
            New RollupSupport.CaptionButtonClickEventHandler(AddressOf AppBar_CaptionButtonClick)

        ' remove the current form from the collection
        DmoMainModule.surfacesCollection.Remove(Me)
    End Sub

    ''' <summary>
    ''' Toggles the rollup state; any state other than RollUp counts as rolled down. This only sets
    ''' State, and the layout swap happens in AppBar_RollupChanged when the surface raises
    ''' RollupChanged.
    ''' </summary>
    Private Sub DmoMainForm_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
        If stickySurf.Rollup.State = RollupSupport.RollupStates.RollUp Then
            stickySurf.Rollup.State = RollupSupport.RollupStates.RollDown
        Else
            stickySurf.Rollup.State = RollupSupport.RollupStates.RollUp
        End If
    End Sub

    ''' <summary>
    ''' Each click creates a separate form that runs its own Load, so it registers its own
    ''' StickySurface with the shared collection.
    ''' </summary>
    Private Sub btnNewSurface_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewSurface.Click
        Dim dmoForm As New DmoMainForm
        dmoForm.Show()
    End Sub

    Private Sub chkToggleMaster_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkToggleMaster.CheckedChanged
        stickySurf.IsMasterSurface = chkToggleMaster.Checked
    End Sub

    ''' <summary>
    ''' The dock-edge combo follows the value read back from AppBar.Enabled, not the checkbox, so if
    ''' the surface refuses to enable, the combo stays disabled.
    ''' </summary>
    Private Sub chkEnableAppBar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnableAppBar.CheckedChanged
        stickySurf.AppBar.Enabled = chkEnableAppBar.Checked
        If stickySurf.AppBar.Enabled = False Then
            cboDockEdge.Enabled = False
        Else
            cboDockEdge.Enabled = True
        End If
    End Sub

    Private Sub cboDockEdge_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDockEdge.SelectedIndexChanged
        ' The combo list is offset by one from Dock: index 0 maps to Dock -1, index 1 to 0, and so
        ' on, assigned through implicit integer-to-enum conversion. If the surface rejects or
        ' changes the value, the combo is reset to match. For example, picking index 3 sets Dock
        ' 2, and if Dock stays 0 the combo moves back to index 1. That reset fires this handler
        ' again, which then finds the two in agreement.
        stickySurf.AppBar.Dock = cboDockEdge.SelectedIndex - 1
        If cboDockEdge.SelectedIndex - 1 <> stickySurf.AppBar.Dock Then
            cboDockEdge.SelectedIndex = stickySurf.AppBar.Dock + 1
        End If
    End Sub

    ''' <summary>
    ''' Writing and then reading back keeps the checkbox showing what the surface actually accepted
    ''' rather than what was clicked.
    ''' </summary>
    Private Sub chkIsSticky_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIsSticky.CheckedChanged
        stickySurf.IsSticky = chkIsSticky.Checked
        chkIsSticky.Checked = stickySurf.IsSticky
    End Sub

    Private Sub chkAppBarOnTop_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAppBarOnTop.CheckedChanged
        stickySurf.AppBar.StayOnTop = chkAppBarOnTop.Checked
    End Sub

    Private Sub chkAutoHide_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutoHide.CheckedChanged
        stickySurf.AppBar.AutoHide = chkAutoHide.Checked
    End Sub

    Private Sub chkFastMovement_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFastMovement.CheckedChanged
        stickySurf.FastMovement = chkFastMovement.Checked
    End Sub

    Private Sub chkDisplayRollupButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDisplayRollupButton.CheckedChanged
        stickySurf.Rollup.CustomButton = chkDisplayRollupButton.Checked
    End Sub

    ''' <summary>
    ''' An empty box is ignored, so clearing the text never blanks the surface's existing key. The
    ''' key is only committed when focus leaves the box.
    ''' </summary>
    Private Sub tbUserKey_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbUserKey.Leave
        If tbUserKey.Text <> "" Then
            stickySurf.UserKey = tbUserKey.Text
        End If
    End Sub

    ''' <summary>
    ''' This runs before the dock edge changes and uses the new bounds from the event to size the
    ''' layout. A floating edge is split by rollup state, and a rollup state other than RollUp or
    ''' RollDown leaves the layout unchanged.
    ''' </summary>
    Public Sub AppBar_DockChanging(ByVal sender As Object, ByVal e As AppBarSurface.DockChangingEventArgs)
        If e.DockEdge = AppBarSurface.DockEdges.Top Or _
            e.DockEdge = AppBarSurface.DockEdges.Bottom Then
            Me.SetHorizontalLayout(e.Bounds)
        ElseIf e.DockEdge = AppBarSurface.DockEdges.Right Or _
            e.DockEdge = AppBarSurface.DockEdges.Left Then
            Me.SetVerticalLayout(e.Bounds)
        ElseIf e.DockEdge = AppBarSurface.DockEdges.Float AndAlso _
          stickySurf.Rollup.State = RollupSupport.RollupStates.RollDown Then
            Me.SetDefaultLayout()
        ElseIf e.DockEdge = AppBarSurface.DockEdges.Float AndAlso _
            stickySurf.Rollup.State = RollupSupport.RollupStates.RollUp Then
            Me.SetRollupLayout()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the combo in step with docks started outside it, using the same +1 offset. The guard
    ''' avoids a redundant assignment; when one does happen, the combo's handler writes the same
    ''' Dock value back.
    ''' </summary>
    Private Sub AppBar_DockChanged(ByVal sender As Object, ByVal e As AppBarSurface.DockChangedEventArgs)
        If cboDockEdge.SelectedIndex <> e.DockEdge + 1 Then
            cboDockEdge.SelectedIndex = e.DockEdge + 1
        End If
    End Sub

    ''' <summary>
    ''' Any state other than RollDown gets the rollup layout. The dock edge is not checked, so
    ''' rolling while docked switches to one of the floating layouts.
    ''' </summary>
    Private Sub AppBar_RollupChanged(ByVal sender As Object, ByVal e As RollupSupport.RollupChangedEventArgs)
        If e.RollupState = RollupSupport.RollupStates.RollDown Then
            Me.SetDefaultLayout()
        Else
            Me.SetRollupLayout()
        End If
    End Sub

    Private Sub AppBar_CaptionButtonClick(ByVal sender As Object, ByVal e As RollupSupport.CaptionButtonClickEventArgs)
    End Sub

    ''' <summary>
    ''' Setting a checkbox in UpdateControls fires its CheckedChanged handler, which writes the same
    ''' value straight back to the surface.
    ''' </summary>
    Private Sub StickySurface_PropertiesChanged(ByVal sender As Object) Handles stickySurf.PropertiesChanged
        Me.UpdateControls()
    End Sub

    Private Sub chkAppBarSizable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAppBarSizable.CheckedChanged
        stickySurf.AppBar.Sizable = chkAppBarSizable.Checked
    End Sub

    ''' <summary>
    ''' Nothing happens unless the dialog returns OK. Any exception from the dialog or the
    ''' collection is shown as a warning with its own message, and the form stays open.
    ''' </summary>
    Private Sub btnLoadProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadProfile.Click
        Try
            If ofdProfileLoader.ShowDialog = DialogResult.OK Then
                DmoMainModule.surfacesCollection.SetProfileLayout(ofdProfileLoader.FileName)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Unable to Load Profile")
        End Try
    End Sub

    ''' <summary>
    ''' Works like the load button: only an OK result saves, and failures are reported in a message
    ''' box instead of propagating.
    ''' </summary>
    Private Sub btnSaveProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveProfile.Click
        Try
            If ofdProfileSaver.ShowDialog = DialogResult.OK Then
                DmoMainModule.surfacesCollection.SaveProfile(ofdProfileSaver.FileName)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Unable to Save Profile")
        End Try
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' The combo index is Dock + 1, so a Dock of -1 shows index 0. Assigning tbUserKey.Text here
    ''' does not raise its Leave event, so the key is not written back.
    ''' </summary>
    Private Sub UpdateControls()
        cboDockEdge.SelectedIndex = stickySurf.AppBar.Dock + 1

        chkToggleMaster.Checked = stickySurf.IsMasterSurface
        chkIsSticky.Checked = stickySurf.IsSticky
        chkFastMovement.Checked = stickySurf.FastMovement
        chkRestrictMovement.Checked = stickySurf.RestrictMovement
        chkEnableAppBar.Checked = stickySurf.AppBar.Enabled
        chkAppBarOnTop.Checked = stickySurf.AppBar.StayOnTop
        chkAutoHide.Checked = stickySurf.AppBar.AutoHide
        chkDisplayRollupButton.Checked = stickySurf.Rollup.CustomButton
        chkAppBarSizable.Checked = stickySurf.AppBar.Sizable
        chkAppBarTaskbar.Checked = stickySurf.AppBar.ShowInTaskBar
        tbUserKey.Text = stickySurf.UserKey
    End Sub

    ''' <summary>
    ''' Shows only the top strip: the title, the new-surface button with the dock combo beside it,
    ''' the user key, and the profile buttons. The settings group is hidden, which is why the rollup
    ''' height in Load counts only those controls.
    ''' </summary>
    Private Sub SetRollupLayout()
        btnSecondForm.Visible = True
        btnNewSurface.ImageAlign = ContentAlignment.MiddleLeft
        btnNewSurface.TextAlign = ContentAlignment.MiddleRight
        chkDisplayRollupButton.ImageAlign = ContentAlignment.MiddleLeft
        chkDisplayRollupButton.TextAlign = ContentAlignment.MiddleRight

        lblHorizontal.Visible = False
        lblVertical.Visible = False

        cboDockEdge.Location = New System.Drawing.Point(159, 46)
        cboDockEdge.Size = New System.Drawing.Size(121, 19)

        lblDockEdge.Location = New System.Drawing.Point(159, 31)
        lblDockEdge.Size = New System.Drawing.Size(50, 11)

        lblDemoApp.Location = New System.Drawing.Point(8, 10)
        lblDemoApp.Size = New System.Drawing.Size(184, 14)

        btnNewSurface.Location = New System.Drawing.Point(11, 31)
        btnNewSurface.Size = New System.Drawing.Size(142, 34)

        gbSettings.Visible = False

        lblUserKey.Location = New System.Drawing.Point(32, 77)
        lblUserKey.Size = New System.Drawing.Size(43, 11)

        tbUserKey.Location = New System.Drawing.Point(80, 75)
        tbUserKey.Size = New System.Drawing.Size(168, 18)

        ' The profile buttons hang below the key box. With the box at y 75 and 18 high, its bottom
        ' is 93, so both buttons sit at y 99, side by side.
        btnLoadProfile.Location = New System.Drawing.Point(46, tbUserKey.Bottom + 6)
        btnLoadProfile.Size = New System.Drawing.Size(96, 32)

        btnSaveProfile.Location = New System.Drawing.Point(146, btnLoadProfile.Top)
        btnSaveProfile.Size = New System.Drawing.Size(96, 32)
    End Sub

    ''' <summary>
    ''' Lays out a wide strip: title, button, and combo in a left column of width 184, then the
    ''' settings group, then the key and profile buttons, then lblHorizontal centred in whatever
    ''' width is left. The group's height follows the docked bounds, for example 102 - 12 = 90.
    ''' </summary>
    Private Sub SetHorizontalLayout(ByVal size As Drawing.Rectangle)
        btnSecondForm.Visible = False
        chkRestrictMovement.Visible = False
        btnNewSurface.ImageAlign = ContentAlignment.MiddleLeft
        lblVertical.Visible = False
        gbSettings.Visible = True

        lblDemoApp.Location = New System.Drawing.Point(4, 2)
        lblDemoApp.Size = New System.Drawing.Size(184, 14)

        btnNewSurface.TextAlign = ContentAlignment.MiddleCenter
        btnNewSurface.Location = New System.Drawing.Point(4, lblDemoApp.Bottom + 4)
        btnNewSurface.Size = New System.Drawing.Size(184, 34)

        lblDockEdge.Location = New System.Drawing.Point(3, btnNewSurface.Bounds.Bottom + 4)
        lblDockEdge.Size = New System.Drawing.Size(50, 11)

        cboDockEdge.Location = New System.Drawing.Point(3, lblDockEdge.Bounds.Bottom + 2)
        cboDockEdge.Size = New System.Drawing.Size(184, 19)

        ' The group starts 8 pixels right of the button: 4 + 184 + 8 = 196.
        gbSettings.Location = New System.Drawing.Point(btnNewSurface.Right + 8, 2)
        gbSettings.Size = New System.Drawing.Size(330, size.Height - 12)

        lblGeneral.Location = New System.Drawing.Point(4, 18)
        lblGeneral.Size = New System.Drawing.Size(64, 16)

        chkToggleMaster.Location = New System.Drawing.Point(8, lblGeneral.Bounds.Bottom + 2)
        chkToggleMaster.Size = New System.Drawing.Size(112, 16)

        chkIsSticky.Location = New System.Drawing.Point(8, chkToggleMaster.Bounds.Bottom + 1)
        chkIsSticky.Size = New System.Drawing.Size(112, 16)

        chkFastMovement.Location = New System.Drawing.Point(8, chkIsSticky.Bounds.Bottom + 1)
        chkFastMovement.Size = New System.Drawing.Size(112, 16)

        ' The second column starts after the first: 8 + 112 + 6 = 126.
        lblAppBar.Location = New System.Drawing.Point(chkFastMovement.Right + 6, 18)
        lblAppBar.Size = New System.Drawing.Size(72, 16)

        chkEnableAppBar.Location = New System.Drawing.Point(chkFastMovement.Right + 6, lblAppBar.Bounds.Bottom + 2)
        chkEnableAppBar.Size = New System.Drawing.Size(112, 15)

        chkAppBarOnTop.Location = New System.Drawing.Point(chkFastMovement.Right + 6, chkEnableAppBar.Bounds.Bottom + 1)
        chkAppBarOnTop.Size = New System.Drawing.Size(112, 16)

        chkAutoHide.Location = New System.Drawing.Point(chkFastMovement.Right + 6, chkAppBarOnTop.Bounds.Bottom + 1)
        chkAutoHide.Size = New System.Drawing.Size(112, 16)

        chkDisplayRollupButton.ImageAlign = ContentAlignment.TopCenter
        chkDisplayRollupButton.TextAlign = ContentAlignment.BottomCenter
        chkDisplayRollupButton.Size = New System.Drawing.Size(100, 32)
        ' The size is set before the location because the Y position subtracts the control's own
        ' Height, placing it 24 pixels above the space its height takes above chkAutoHide.
        chkDisplayRollupButton.Location = New System.Drawing.Point(chkAutoHide.Right - 16, chkAutoHide.Top - chkDisplayRollupButton.Height - 24)

        chkAppBarSizable.Location = New System.Drawing.Point(chkAutoHide.Right - 12, chkDisplayRollupButton.Bottom + 4)
        chkAppBarSizable.Size = New System.Drawing.Size(84, 14)

        chkAppBarTaskbar.Location = New System.Drawing.Point(chkAutoHide.Right - 12, chkAppBarSizable.Bounds.Bottom + 1)
        chkAppBarTaskbar.Size = New System.Drawing.Size(88, 24)

        ' The label is sized before it is placed, because the key box's X position is taken from
        ' the label's Right edge.
        lblUserKey.Size = New System.Drawing.Size(168, 18)
        lblUserKey.Location = New System.Drawing.Point(gbSettings.Right + 8, 9)

        tbUserKey.Location = New System.Drawing.Point(lblUserKey.Right + 2, lblUserKey.Top - 2)
        tbUserKey.Size = New System.Drawing.Size(56, 18)

        btnLoadProfile.Location = New System.Drawing.Point(lblUserKey.Left, tbUserKey.Bottom + 4)
        btnLoadProfile.Size = New System.Drawing.Size(101, 28)

        btnSaveProfile.Location = New System.Drawing.Point(lblUserKey.Left, btnLoadProfile.Bottom + 2)
        btnSaveProfile.Size = New System.Drawing.Size(101, 28)

        ' setting up the controls for the horizontal layout (when docked to the top or the
        ' bottom of the screen) which allows us to resize controls and move them about as
        ' we desire to accomodate the view into the desktop
        lblHorizontal.Location = New Point( _
                btnSaveProfile.Right + (size.Width - btnSaveProfile.Right - lblHorizontal.Width) / 2, _
                gbSettings.Top + (gbSettings.Height - lblHorizontal.Height) / 2)
        ' The label was just centred in the strip to the right of the save button; the double
        ' results of "/" are rounded to integer pixels. For example, with a width of 1024, a
        ' save-button right edge of 700, and a label 100 wide: 700 + (1024 - 700 - 100) / 2 = 812.
        lblHorizontal.Visible = True
    End Sub

    ''' <summary>
    ''' Stacks every control in one column whose width comes from the docked bounds minus 15, for
    ''' example 200 - 15 = 185. The settings group has a fixed height of 285, and lblVertical is
    ''' centred in whatever height remains below the key box.
    ''' </summary>
    Private Sub SetVerticalLayout(ByVal size As Drawing.Rectangle)
        btnSecondForm.Visible = False
        chkRestrictMovement.Visible = False

        lblDemoApp.Location = New System.Drawing.Point(8, 10)
        lblDemoApp.Size = New System.Drawing.Size(size.Width, 25)
        chkDisplayRollupButton.ImageAlign = ContentAlignment.MiddleLeft
        chkDisplayRollupButton.TextAlign = ContentAlignment.MiddleRight
        lblHorizontal.Visible = False
        gbSettings.Visible = True

        btnNewSurface.ImageAlign = ContentAlignment.TopCenter
        btnNewSurface.TextAlign = ContentAlignment.BottomCenter
        btnNewSurface.Location = New System.Drawing.Point(3, lblDemoApp.Bounds.Bottom + 6)
        btnNewSurface.Size = New System.Drawing.Size(size.Width - 15, 68)

        lblDockEdge.Location = New System.Drawing.Point(3, btnNewSurface.Bounds.Bottom + 4)
        lblDockEdge.Size = New System.Drawing.Size(50, 11)

        cboDockEdge.Location = New System.Drawing.Point(3, lblDockEdge.Bounds.Bottom + 2)
        cboDockEdge.Size = New System.Drawing.Size(size.Width - 15, 19)

        gbSettings.Location = New System.Drawing.Point(3, cboDockEdge.Bounds.Bottom + 8)
        gbSettings.Size = New System.Drawing.Size(btnNewSurface.Size.Width, 285)

        lblGeneral.Location = New System.Drawing.Point(4, 24)
        lblGeneral.Size = New System.Drawing.Size(64, 16)

        chkToggleMaster.Location = New System.Drawing.Point(8, lblGeneral.Bounds.Bottom + 2)
        chkToggleMaster.Size = New System.Drawing.Size(gbSettings.Width - 10, 16)

        chkIsSticky.Location = New System.Drawing.Point(8, chkToggleMaster.Bounds.Bottom + 2)
        chkIsSticky.Size = New System.Drawing.Size(gbSettings.Width - 10, 16)

        chkFastMovement.Location = New System.Drawing.Point(8, chkIsSticky.Bounds.Bottom + 2)
        chkFastMovement.Size = New System.Drawing.Size(gbSettings.Width - 10, 24)

        lblAppBar.Location = New System.Drawing.Point(4, chkFastMovement.Bounds.Bottom + 14)
        lblAppBar.Size = New System.Drawing.Size(72, 16)

        chkEnableAppBar.Location = New System.Drawing.Point(8, lblAppBar.Bounds.Bottom + 2)
        chkEnableAppBar.Size = New System.Drawing.Size(gbSettings.Width - 10, 15)

        chkAppBarOnTop.Location = New System.Drawing.Point(8, chkEnableAppBar.Bounds.Bottom + 2)
        chkAppBarOnTop.Size = New System.Drawing.Size(gbSettings.Width - 10, 16)

        chkAutoHide.Location = New System.Drawing.Point(8, chkAppBarOnTop.Bounds.Bottom + 2)
        chkAutoHide.Size = New System.Drawing.Size(gbSettings.Width - 10, 24)

        chkAppBarSizable.Location = New System.Drawing.Point(8, chkAutoHide.Bounds.Bottom + 2)
        chkAppBarSizable.Size = New System.Drawing.Size(gbSettings.Width - 10, 16)

        chkAppBarTaskbar.Location = New System.Drawing.Point(8, chkAppBarSizable.Bounds.Bottom + 2)
        chkAppBarTaskbar.Size = New System.Drawing.Size(gbSettings.Width - 10, 24)

        chkDisplayRollupButton.Location = New System.Drawing.Point(6, chkAppBarTaskbar.Bounds.Bottom + 8)
        chkDisplayRollupButton.Size = New System.Drawing.Size(gbSettings.Width - 12, 32)

        btnLoadProfile.Location = New System.Drawing.Point(3, gbSettings.Bottom + 8)
        btnLoadProfile.Size = New System.Drawing.Size(101, 32)

        btnSaveProfile.Location = New System.Drawing.Point(3, btnLoadProfile.Bottom + 4)
        btnSaveProfile.Size = New System.Drawing.Size(101, 32)

        ' The label is sized first because both centring steps use its Width. Its first X position
        ' is replaced when it is recentred over the key box below.
        lblUserKey.Size = New System.Drawing.Size(43, 11)
        lblUserKey.Location = New System.Drawing.Point((size.Width - lblUserKey.Width) / 2, btnSaveProfile.Bottom + 8)

        tbUserKey.Location = New System.Drawing.Point(3, lblUserKey.Bottom + 4)
        tbUserKey.Size = New System.Drawing.Size(101, 18)

        ' Centres the label over the 101-wide key box: (101 - 43) / 2 = 29.
        lblUserKey.Left = (tbUserKey.Width - lblUserKey.Width) / 2

        ' setting up the controls for the vertical layout (when docked to the left or
        ' right side of the screen) -- this allows us to move and resize controls as it
        ' becomes necessary.
        lblVertical.Location = New Point((tbUserKey.Width - lblVertical.Width) / 2, _
                                         tbUserKey.Bottom + (size.Height - tbUserKey.Bottom - lblVertical.Height) / 2)
        ' The label was just centred horizontally over the key box and vertically in the gap
        ' between the box's bottom and the bounds height.
        lblVertical.Visible = True
    End Sub

    ''' <summary>
    ''' Restores the floating layout with fixed coordinates. It re-shows btnSecondForm,
    ''' chkRestrictMovement, and gbSettings, which the docked layouts hide or rearrange, and it
    ''' hides both orientation labels.
    ''' </summary>
    Private Sub SetDefaultLayout()
        btnSecondForm.Visible = True
        chkRestrictMovement.Visible = True

        btnNewSurface.ImageAlign = ContentAlignment.MiddleLeft
        btnNewSurface.TextAlign = ContentAlignment.MiddleRight
        chkDisplayRollupButton.ImageAlign = ContentAlignment.TopCenter
        chkDisplayRollupButton.TextAlign = ContentAlignment.BottomCenter

        lblHorizontal.Visible = False
        lblVertical.Visible = False

        cboDockEdge.Location = New System.Drawing.Point(159, 46)
        cboDockEdge.Size = New System.Drawing.Size(121, 19)

        lblDockEdge.Location = New System.Drawing.Point(159, 31)
        lblDockEdge.Size = New System.Drawing.Size(50, 11)

        lblDemoApp.Location = New System.Drawing.Point(8, 10)
        lblDemoApp.Size = New System.Drawing.Size(184, 14)

        btnNewSurface.Location = New System.Drawing.Point(11, 31)
        btnNewSurface.Size = New System.Drawing.Size(142, 34)

        gbSettings.Location = New System.Drawing.Point(20, 79)
        gbSettings.Size = New System.Drawing.Size(248, 145)

        chkAppBarSizable.Location = New System.Drawing.Point(152, 88)
        chkAppBarSizable.Size = New System.Drawing.Size(84, 16)

        chkDisplayRollupButton.Location = New System.Drawing.Point(16, 104)
        chkDisplayRollupButton.Size = New System.Drawing.Size(104, 32)

        lblAppBar.Location = New System.Drawing.Point(120, 24)
        lblAppBar.Size = New System.Drawing.Size(72, 16)

        lblGeneral.Location = New System.Drawing.Point(8, 24)
        lblGeneral.Size = New System.Drawing.Size(64, 16)

        ' The settings picture is repositioned only in this layout; the other layouts leave it
        ' where it is.
        pbSettingsPic.Location = New System.Drawing.Point(2, -2)
        pbSettingsPic.Size = New System.Drawing.Size(16, 16)

        chkFastMovement.Location = New System.Drawing.Point(16, 72)
        chkFastMovement.Size = New System.Drawing.Size(112, 16)

        chkAutoHide.Location = New System.Drawing.Point(152, 72)
        chkAutoHide.Size = New System.Drawing.Size(96, 16)

        chkAppBarOnTop.Location = New System.Drawing.Point(152, 56)
        chkAppBarOnTop.Size = New System.Drawing.Size(88, 16)

        chkIsSticky.Location = New System.Drawing.Point(16, 56)
        chkIsSticky.Size = New System.Drawing.Size(80, 16)

        chkEnableAppBar.Location = New System.Drawing.Point(152, 40)
        chkEnableAppBar.Size = New System.Drawing.Size(100, 15)

        chkToggleMaster.Location = New System.Drawing.Point(16, 40)
        chkToggleMaster.Size = New System.Drawing.Size(100, 16)

        btnLoadProfile.Location = New System.Drawing.Point(44, 256)
        btnLoadProfile.Size = New System.Drawing.Size(96, 32)

        btnSaveProfile.Location = New System.Drawing.Point(148, 256)
        btnSaveProfile.Size = New System.Drawing.Size(96, 32)

        lblUserKey.Location = New System.Drawing.Point(32, 232)
        lblUserKey.Size = New System.Drawing.Size(43, 11)

        tbUserKey.Location = New System.Drawing.Point(80, 230)
        tbUserKey.Size = New System.Drawing.Size(168, 18)

        chkAppBarTaskbar.Location = New System.Drawing.Point(152, 104)
        chkAppBarTaskbar.Size = New System.Drawing.Size(112, 24)

        ' The group is made visible last, after every control inside it has been repositioned.
        gbSettings.Visible = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
        Catch ex As Exception
        End Try
        Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the checkbox to the surface's taskbar setting; UpdateControls reads the same property
    ''' back when the surface reports a change.
    ''' </summary>
    Private Sub chkAppBarTaskbar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAppBarTaskbar.CheckedChanged
        stickySurf.AppBar.ShowInTaskBar = chkAppBarTaskbar.Checked
    End Sub

    ''' <summary>
    ''' Each click opens another independent, non-modal instance.
    ''' </summary>
    Private Sub btnSecondForm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSecondForm.Click
        Dim secondForm As New AnotherForm
        secondForm.Show()
    End Sub

    ''' <summary>
    ''' This checkbox is hidden in both docked layouts and shown again only by SetDefaultLayout.
    ''' </summary>
    Private Sub chkRestrictMovement_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRestrictMovement.CheckedChanged
        stickySurf.RestrictMovement = chkRestrictMovement.Checked
    End Sub

#End Region

End Class
