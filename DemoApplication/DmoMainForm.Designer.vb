Partial Class DmoMainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DemoApplication.DmoMainForm))
        Me.cboDockEdge = New System.Windows.Forms.ComboBox
        Me.lblDockEdge = New System.Windows.Forms.Label
        Me.lblDemoApp = New System.Windows.Forms.Label
        Me.btnNewSurface = New System.Windows.Forms.Button
        Me.gbSettings = New System.Windows.Forms.GroupBox
        Me.chkRestrictMovement = New System.Windows.Forms.CheckBox
        Me.chkAppBarTaskbar = New System.Windows.Forms.CheckBox
        Me.chkAppBarSizable = New System.Windows.Forms.CheckBox
        Me.chkDisplayRollupButton = New System.Windows.Forms.CheckBox
        Me.lblAppBar = New System.Windows.Forms.Label
        Me.lblGeneral = New System.Windows.Forms.Label
        Me.pbSettingsPic = New System.Windows.Forms.PictureBox
        Me.chkFastMovement = New System.Windows.Forms.CheckBox
        Me.chkAutoHide = New System.Windows.Forms.CheckBox
        Me.chkAppBarOnTop = New System.Windows.Forms.CheckBox
        Me.chkIsSticky = New System.Windows.Forms.CheckBox
        Me.chkEnableAppBar = New System.Windows.Forms.CheckBox
        Me.chkToggleMaster = New System.Windows.Forms.CheckBox
        Me.btnLoadProfile = New System.Windows.Forms.Button
        Me.btnSaveProfile = New System.Windows.Forms.Button
        Me.lblUserKey = New System.Windows.Forms.Label
        Me.tbUserKey = New System.Windows.Forms.TextBox
        Me.ofdProfileLoader = New System.Windows.Forms.OpenFileDialog
        Me.ofdProfileSaver = New System.Windows.Forms.SaveFileDialog
        Me.lblVertical = New System.Windows.Forms.Label
        Me.lblHorizontal = New System.Windows.Forms.Label
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnSecondForm = New System.Windows.Forms.Button
        Me.gbSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'cboDockEdge
        '
        Me.cboDockEdge.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDockEdge.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDockEdge.Items.AddRange(New Object() {"Float", "Left Edge", "Top Edge", "Right Edge", "Bottom Edge"})
        Me.cboDockEdge.Location = New System.Drawing.Point(88, 72)
        Me.cboDockEdge.Name = "cboDockEdge"
        Me.cboDockEdge.Size = New System.Drawing.Size(192, 19)
        Me.cboDockEdge.TabIndex = 20
        Me.ttMain.SetToolTip(Me.cboDockEdge, "Here you can set which side of the screen the form should dock to.")
        '
        'lblDockEdge
        '
        Me.lblDockEdge.AutoSize = True
        Me.lblDockEdge.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDockEdge.Location = New System.Drawing.Point(17, 80)
        Me.lblDockEdge.Name = "lblDockEdge"
        Me.lblDockEdge.Size = New System.Drawing.Size(50, 11)
        Me.lblDockEdge.TabIndex = 19
        Me.lblDockEdge.Text = "Dock Edge:"
        '
        'lblDemoApp
        '
        Me.lblDemoApp.ForeColor = System.Drawing.Color.Blue
        Me.lblDemoApp.Location = New System.Drawing.Point(4, 10)
        Me.lblDemoApp.Name = "lblDemoApp"
        Me.lblDemoApp.Size = New System.Drawing.Size(148, 14)
        Me.lblDemoApp.TabIndex = 15
        Me.lblDemoApp.Text = "MagForms Demo Application"
        '
        'btnNewSurface
        '
        Me.btnNewSurface.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnNewSurface.Image = CType(resources.GetObject("btnNewSurface.Image"), System.Drawing.Bitmap)
        Me.btnNewSurface.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNewSurface.Location = New System.Drawing.Point(12, 31)
        Me.btnNewSurface.Name = "btnNewSurface"
        Me.btnNewSurface.Size = New System.Drawing.Size(140, 34)
        Me.btnNewSurface.TabIndex = 14
        Me.btnNewSurface.Text = "Create New Surface"
        Me.btnNewSurface.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ttMain.SetToolTip(Me.btnNewSurface, "Click here to create a new form identical to this one.")
        '
        'gbSettings
        '
        Me.gbSettings.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkRestrictMovement, Me.chkAppBarTaskbar, Me.chkAppBarSizable, Me.chkDisplayRollupButton, Me.lblAppBar, Me.lblGeneral, Me.pbSettingsPic, Me.chkFastMovement, Me.chkAutoHide, Me.chkAppBarOnTop, Me.chkIsSticky, Me.chkEnableAppBar, Me.chkToggleMaster})
        Me.gbSettings.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbSettings.Location = New System.Drawing.Point(12, 104)
        Me.gbSettings.Name = "gbSettings"
        Me.gbSettings.Size = New System.Drawing.Size(272, 145)
        Me.gbSettings.TabIndex = 35
        Me.gbSettings.TabStop = False
        Me.gbSettings.Text = "    Settings"
        Me.ttMain.SetToolTip(Me.gbSettings, "Here you can set some of the main properties of both the StickySurface object, an" & _
                "d AppBarSurface object.")
        '
        'chkRestrictMovement
        '
        Me.chkRestrictMovement.Location = New System.Drawing.Point(16, 85)
        Me.chkRestrictMovement.Name = "chkRestrictMovement"
        Me.chkRestrictMovement.Size = New System.Drawing.Size(104, 16)
        Me.chkRestrictMovement.TabIndex = 47
        Me.chkRestrictMovement.Text = "Restrict Movement"
        Me.ttMain.SetToolTip(Me.chkRestrictMovement, "If this is switched one, when mutliple forms are dragged, the speed may slightly " & _
                "increase, but the quality of the operation will suffer.")
        '
        'chkAppBarTaskbar
        '
        Me.chkAppBarTaskbar.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAppBarTaskbar.Location = New System.Drawing.Point(152, 101)
        Me.chkAppBarTaskbar.Name = "chkAppBarTaskbar"
        Me.chkAppBarTaskbar.Size = New System.Drawing.Size(112, 24)
        Me.chkAppBarTaskbar.TabIndex = 46
        Me.chkAppBarTaskbar.Text = "AppBar ShowInTaskbar"
        Me.ttMain.SetToolTip(Me.chkAppBarTaskbar, "This toggles whether or not the AppBar is sizable.")
        '
        'chkAppBarSizable
        '
        Me.chkAppBarSizable.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAppBarSizable.Location = New System.Drawing.Point(152, 85)
        Me.chkAppBarSizable.Name = "chkAppBarSizable"
        Me.chkAppBarSizable.Size = New System.Drawing.Size(84, 16)
        Me.chkAppBarSizable.TabIndex = 45
        Me.chkAppBarSizable.Text = "AppBar Sizable"
        Me.ttMain.SetToolTip(Me.chkAppBarSizable, "This toggles whether or not the AppBar is sizable.")
        '
        'chkDisplayRollupButton
        '
        Me.chkDisplayRollupButton.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkDisplayRollupButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.chkDisplayRollupButton.Image = CType(resources.GetObject("chkDisplayRollupButton.Image"), System.Drawing.Bitmap)
        Me.chkDisplayRollupButton.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.chkDisplayRollupButton.Location = New System.Drawing.Point(16, 104)
        Me.chkDisplayRollupButton.Name = "chkDisplayRollupButton"
        Me.chkDisplayRollupButton.Size = New System.Drawing.Size(104, 32)
        Me.chkDisplayRollupButton.TabIndex = 44
        Me.chkDisplayRollupButton.Text = "Display Rollup Button"
        Me.chkDisplayRollupButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ttMain.SetToolTip(Me.chkDisplayRollupButton, "This toggles whether or not the custom caption button is displayed.")
        '
        'lblAppBar
        '
        Me.lblAppBar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblAppBar.Location = New System.Drawing.Point(152, 21)
        Me.lblAppBar.Name = "lblAppBar"
        Me.lblAppBar.Size = New System.Drawing.Size(72, 16)
        Me.lblAppBar.TabIndex = 43
        Me.lblAppBar.Text = "AppBar Specific:"
        '
        'lblGeneral
        '
        Me.lblGeneral.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblGeneral.Location = New System.Drawing.Point(8, 21)
        Me.lblGeneral.Name = "lblGeneral"
        Me.lblGeneral.Size = New System.Drawing.Size(64, 16)
        Me.lblGeneral.TabIndex = 42
        Me.lblGeneral.Text = "General:"
        '
        'pbSettingsPic
        '
        Me.pbSettingsPic.Image = CType(resources.GetObject("pbSettingsPic.Image"), System.Drawing.Bitmap)
        Me.pbSettingsPic.Location = New System.Drawing.Point(2, -2)
        Me.pbSettingsPic.Name = "pbSettingsPic"
        Me.pbSettingsPic.Size = New System.Drawing.Size(16, 16)
        Me.pbSettingsPic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbSettingsPic.TabIndex = 41
        Me.pbSettingsPic.TabStop = False
        '
        'chkFastMovement
        '
        Me.chkFastMovement.Location = New System.Drawing.Point(16, 69)
        Me.chkFastMovement.Name = "chkFastMovement"
        Me.chkFastMovement.Size = New System.Drawing.Size(112, 16)
        Me.chkFastMovement.TabIndex = 40
        Me.chkFastMovement.Text = "Fast Drag Movement"
        Me.ttMain.SetToolTip(Me.chkFastMovement, "If this is switched one, when mutliple forms are dragged, the speed may slightly " & _
                "increase, but the quality of the operation will suffer.")
        '
        'chkAutoHide
        '
        Me.chkAutoHide.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoHide.Location = New System.Drawing.Point(152, 69)
        Me.chkAutoHide.Name = "chkAutoHide"
        Me.chkAutoHide.Size = New System.Drawing.Size(96, 16)
        Me.chkAutoHide.TabIndex = 39
        Me.chkAutoHide.Text = "AppBar Auto Hide"
        Me.ttMain.SetToolTip(Me.chkAutoHide, "This toggles whether or not the AppBar should automatically hide itself when it i" & _
                "s deactivated.")
        '
        'chkAppBarOnTop
        '
        Me.chkAppBarOnTop.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAppBarOnTop.Location = New System.Drawing.Point(152, 53)
        Me.chkAppBarOnTop.Name = "chkAppBarOnTop"
        Me.chkAppBarOnTop.Size = New System.Drawing.Size(88, 16)
        Me.chkAppBarOnTop.TabIndex = 38
        Me.chkAppBarOnTop.Text = "AppBar OnTop"
        Me.ttMain.SetToolTip(Me.chkAppBarOnTop, "This toggles whether or not the AppBar should stay on top.")
        '
        'chkIsSticky
        '
        Me.chkIsSticky.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIsSticky.Location = New System.Drawing.Point(16, 53)
        Me.chkIsSticky.Name = "chkIsSticky"
        Me.chkIsSticky.Size = New System.Drawing.Size(80, 16)
        Me.chkIsSticky.TabIndex = 37
        Me.chkIsSticky.Text = "Sticky Surface"
        Me.ttMain.SetToolTip(Me.chkIsSticky, "This toggles whether or not the form is ""sticky"" that is, whether or not other for" & _
                "ms can stick to it and it to them.")
        '
        'chkEnableAppBar
        '
        Me.chkEnableAppBar.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEnableAppBar.Location = New System.Drawing.Point(152, 37)
        Me.chkEnableAppBar.Name = "chkEnableAppBar"
        Me.chkEnableAppBar.Size = New System.Drawing.Size(100, 15)
        Me.chkEnableAppBar.TabIndex = 36
        Me.chkEnableAppBar.Text = "AppBar Enabled"
        Me.ttMain.SetToolTip(Me.chkEnableAppBar, "This toggles whether or not the AppBar is currently enabled. If the AppBar is enab" & _
                "led, you can Dock to the various sides of the screen by setting the Dock propert" & _
                "y or by physically dragging the form.")
        '
        'chkToggleMaster
        '
        Me.chkToggleMaster.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkToggleMaster.Location = New System.Drawing.Point(16, 37)
        Me.chkToggleMaster.Name = "chkToggleMaster"
        Me.chkToggleMaster.Size = New System.Drawing.Size(100, 16)
        Me.chkToggleMaster.TabIndex = 35
        Me.chkToggleMaster.Text = "Master Surface"
        Me.ttMain.SetToolTip(Me.chkToggleMaster, "This toggles whether or not this form should behave as a master surface. You can h" & _
                "ave multiple master surfaces.")
        '
        'btnLoadProfile
        '
        Me.btnLoadProfile.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnLoadProfile.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLoadProfile.Image = CType(resources.GetObject("btnLoadProfile.Image"), System.Drawing.Bitmap)
        Me.btnLoadProfile.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnLoadProfile.Location = New System.Drawing.Point(52, 280)
        Me.btnLoadProfile.Name = "btnLoadProfile"
        Me.btnLoadProfile.Size = New System.Drawing.Size(96, 32)
        Me.btnLoadProfile.TabIndex = 36
        Me.btnLoadProfile.Text = "Load Profile"
        Me.btnLoadProfile.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ttMain.SetToolTip(Me.btnLoadProfile, "Click here to load a previously saved profile which describes how all of the load" & _
                "ed forms should be laid out, and connected to one another.")
        '
        'btnSaveProfile
        '
        Me.btnSaveProfile.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnSaveProfile.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSaveProfile.Image = CType(resources.GetObject("btnSaveProfile.Image"), System.Drawing.Bitmap)
        Me.btnSaveProfile.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSaveProfile.Location = New System.Drawing.Point(156, 280)
        Me.btnSaveProfile.Name = "btnSaveProfile"
        Me.btnSaveProfile.Size = New System.Drawing.Size(96, 32)
        Me.btnSaveProfile.TabIndex = 37
        Me.btnSaveProfile.Text = "Save Profile"
        Me.btnSaveProfile.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ttMain.SetToolTip(Me.btnSaveProfile, "Click here to save a profile of the current layout of all of the forms.")
        '
        'lblUserKey
        '
        Me.lblUserKey.AutoSize = True
        Me.lblUserKey.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserKey.Location = New System.Drawing.Point(36, 256)
        Me.lblUserKey.Name = "lblUserKey"
        Me.lblUserKey.Size = New System.Drawing.Size(43, 11)
        Me.lblUserKey.TabIndex = 38
        Me.lblUserKey.Text = "User Key:"
        '
        'tbUserKey
        '
        Me.tbUserKey.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbUserKey.Location = New System.Drawing.Point(84, 256)
        Me.tbUserKey.Name = "tbUserKey"
        Me.tbUserKey.Size = New System.Drawing.Size(168, 18)
        Me.tbUserKey.TabIndex = 39
        Me.tbUserKey.Text = ""
        Me.ttMain.SetToolTip(Me.tbUserKey, "The user key is a unique key which identifies this particular form. It is used wh" & _
                "en saving profiles, to match the saved surfaces with the ones which are current" & _
                "ly loaded. That is, if you save a profile with three forms, whose user keys are " & _
                "A, B and C. When you later attempt to load the profile, the StickySurfaceCollect" & _
                "ion will attempt to find three forms with those same user keys. If it is unable " & _
                "to find a match, it will select any free form.")
        '
        'ofdProfileLoader
        '
        Me.ofdProfileLoader.DefaultExt = "prf"
        Me.ofdProfileLoader.Filter = "Sticky Profile Files (*.prf)|*.prf"
        Me.ofdProfileLoader.Title = "Open Profile"
        '
        'ofdProfileSaver
        '
        Me.ofdProfileSaver.DefaultExt = "prf"
        Me.ofdProfileSaver.Filter = "Sticky Profile Files (*.prf)|*.prf"
        Me.ofdProfileSaver.Title = "Save Profile"
        '
        'lblVertical
        '
        Me.lblVertical.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVertical.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.lblVertical.Location = New System.Drawing.Point(64, 360)
        Me.lblVertical.Name = "lblVertical"
        Me.lblVertical.Size = New System.Drawing.Size(16, 112)
        Me.lblVertical.TabIndex = 40
        Me.lblVertical.Text = "V E R T I C A L"
        Me.lblVertical.Visible = False
        '
        'lblHorizontal
        '
        Me.lblHorizontal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHorizontal.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.lblHorizontal.Location = New System.Drawing.Point(88, 368)
        Me.lblHorizontal.Name = "lblHorizontal"
        Me.lblHorizontal.Size = New System.Drawing.Size(112, 16)
        Me.lblHorizontal.TabIndex = 41
        Me.lblHorizontal.Text = "H O R I Z O N T A L"
        Me.lblHorizontal.Visible = False
        '
        'btnSecondForm
        '
        Me.btnSecondForm.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnSecondForm.Image = CType(resources.GetObject("btnSecondForm.Image"), System.Drawing.Bitmap)
        Me.btnSecondForm.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSecondForm.Location = New System.Drawing.Point(152, 31)
        Me.btnSecondForm.Name = "btnSecondForm"
        Me.btnSecondForm.Size = New System.Drawing.Size(128, 34)
        Me.btnSecondForm.TabIndex = 42
        Me.btnSecondForm.Text = "Create New Surface (second form type)"
        Me.btnSecondForm.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ttMain.SetToolTip(Me.btnSecondForm, "Click here to create a new form identical to this one.")
        '
        'DmoMainForm
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(296, 326)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnSecondForm, Me.lblHorizontal, Me.tbUserKey, Me.lblUserKey, Me.lblDockEdge, Me.btnSaveProfile, Me.btnLoadProfile, Me.gbSettings, Me.cboDockEdge, Me.lblDemoApp, Me.btnNewSurface, Me.lblVertical})
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "DmoMainForm"
        Me.Text = "MagForms Demo App"
        Me.gbSettings.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnNewSurface As System.Windows.Forms.Button
    Friend WithEvents lblDockEdge As System.Windows.Forms.Label
    Friend WithEvents lblDemoApp As System.Windows.Forms.Label
    Friend WithEvents gbSettings As System.Windows.Forms.GroupBox
    Friend WithEvents btnLoadProfile As System.Windows.Forms.Button
    Friend WithEvents btnSaveProfile As System.Windows.Forms.Button
    Friend WithEvents chkFastMovement As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoHide As System.Windows.Forms.CheckBox
    Friend WithEvents chkAppBarOnTop As System.Windows.Forms.CheckBox
    Friend WithEvents chkIsSticky As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnableAppBar As System.Windows.Forms.CheckBox
    Friend WithEvents chkToggleMaster As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisplayRollupButton As System.Windows.Forms.CheckBox
    Friend WithEvents cboDockEdge As System.Windows.Forms.ComboBox
    Friend WithEvents btnSecondForm As System.Windows.Forms.Button
    Friend WithEvents pbSettingsPic As System.Windows.Forms.PictureBox
    Friend WithEvents tbUserKey As System.Windows.Forms.TextBox
    Friend WithEvents chkAppBarTaskbar As System.Windows.Forms.CheckBox
    Friend WithEvents lblUserKey As System.Windows.Forms.Label
    Friend WithEvents chkAppBarSizable As System.Windows.Forms.CheckBox
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents lblAppBar As System.Windows.Forms.Label
    Friend WithEvents lblGeneral As System.Windows.Forms.Label
    Friend WithEvents ofdProfileLoader As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblHorizontal As System.Windows.Forms.Label
    Friend WithEvents ofdProfileSaver As System.Windows.Forms.SaveFileDialog
    Friend WithEvents lblVertical As System.Windows.Forms.Label
    Friend WithEvents chkRestrictMovement As System.Windows.Forms.CheckBox

End Class
