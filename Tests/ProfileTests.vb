Imports System.IO
Imports System.Xml
Imports DemoApplication

Public Class ProfileTests
    Inherits FormTest

    ''' <summary>
    ''' Each test gets its own file name, because xUnit creates a new instance of the class for
    ''' every test.
    ''' </summary>
    Private ReadOnly m_file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".prf")
    Private m_a, m_b As DmoMainForm
    Private m_c As AnotherForm

    ''' <summary>
    ''' Three surfaces with user keys A, B and C: A and B hooked, B rolled up, C docked at the top.
    ''' </summary>
    Private Sub OpenLayout()
        m_a = Open(Of DmoMainForm)(New Rectangle(300, 300, 300, 300))
        ' B starts 5 pixels right of A's right edge at 600. Dragging it onto its own bounds lets
        ' it snap to 600 and hook to A.
        m_b = Open(Of DmoMainForm)(New Rectangle(605, 320, 200, 200))
        m_c = Open(Of AnotherForm)(New Rectangle(700, 700, 200, 200))
        Drag(m_b, m_b.Bounds)
        ' Keys are set after hooking so that the profile can name both ends of each hook.
        Surface(m_a).UserKey = "A"
        Surface(m_b).UserKey = "B"
        Surface(m_c).UserKey = "C"
        Surface(m_c).AppBar.Dock = AppBarSurface.DockEdges.Top
        Surface(m_b).Rollup.State = RollupSupport.RollupStates.RollUp
    End Sub

    <Fact>
    Public Sub SaveWritesEverySurfaceAndEachHookOnce()
        OpenLayout()

        ' SaveProfile writes three ProfileSurface entries, one for each surface.
        Surfaces.SaveProfile(m_file)

        Dim doc As New XmlDocument
        doc.Load(m_file)
        Assert.Equal(3, doc.SelectNodes("/StickyProfile/Surfaces/ProfileSurface").Count)
        ' The dock and rollup states are saved as numbers, not enum names.
        Assert.Equal("1", doc.SelectSingleNode("//ProfileSurface[UserKey='C']/AppBarDockStyle").InnerText)
        Assert.Equal("1", doc.SelectSingleNode("//ProfileSurface[UserKey='B']/RollupState").InnerText)
        Assert.Equal("true", doc.SelectSingleNode("//ProfileSurface[UserKey='A']/IsMaster").InnerText)
        Dim hooks As XmlNodeList = doc.SelectNodes("/StickyProfile/Hooks/ProfileHook")
        ' A and B each hold a hook to the other, yet the profile stores the pair only once, from
        ' A's side.
        Assert.Equal(1, hooks.Count)
        Assert.Equal("A", hooks(0).SelectSingleNode("LocalSurfaceKey").InnerText)
        Assert.Equal("B", hooks(0).SelectSingleNode("RemoteSurfaceKey").InnerText)
        Assert.Equal("RightLeftHook", hooks(0).SelectSingleNode("HookType").InnerText)
    End Sub

    <Fact>
    Public Sub LoadPutsTheLayoutBack()
        OpenLayout()
        ' Every part of the saved layout is undone before loading, so each assertion below proves
        ' the load restored it.
        Dim bounds As Rectangle = m_a.Bounds
        Surfaces.SaveProfile(m_file)
        Surface(m_c).AppBar.Dock = AppBarSurface.DockEdges.Float
        Surface(m_b).Rollup.State = RollupSupport.RollupStates.RollDown
        Surface(m_b).DetachAllHooks()
        Surface(m_a).IsMasterSurface = False
        m_a.Location = New Point(50, 50)

        Surfaces.SetProfileLayout(m_file)

        Assert.Equal(bounds, m_a.Bounds)
        ' The restored master flag must also show in the demo form's check box.
        Assert.True(m_a.chkToggleMaster.Checked)
        Assert.Equal(AppBarSurface.DockEdges.Top, Surface(m_c).AppBar.Dock)
        Assert.Equal(RollupSupport.RollupStates.RollUp, Surface(m_b).Rollup.State)
        ' B returns to 600, its snapped position, rather than the 605 it was opened at.
        Assert.Equal(New Point(600, 320), m_b.Location)
        Assert.Contains(StickyHook.HookTypes.RightLeftHook, HookTypes(Surface(m_a), Surface(m_b)))
        ' The single saved hook is rebuilt on both surfaces, each with the matching hook type.
        Assert.Contains(StickyHook.HookTypes.LeftRightHook, HookTypes(Surface(m_b), Surface(m_a)))
    End Sub

    <Fact>
    Public Sub LoadThrowsForTooFewFormsAndForMissingOrMalformedFiles()
        OpenLayout()
        Surfaces.SaveProfile(m_file)
        ' Closing C leaves two forms for a three-surface profile.
        m_c.Close()

        ' The message states how many more surfaces the profile needs.
        Assert.Contains("1 more surface", Assert.ThrowsAny(Of Exception)(Sub() Surfaces.SetProfileLayout(m_file)).Message)
        Assert.ThrowsAny(Of IOException)(Sub() Surfaces.SetProfileLayout(m_file & ".missing"))
        ' A truncated document must fail with InvalidOperationException.
        File.WriteAllText(m_file, "<StickyProfile><Surfaces>")
        Assert.ThrowsAny(Of InvalidOperationException)(Sub() Surfaces.SetProfileLayout(m_file))
    End Sub

    ''' <summary>
    ''' Records the system commands that a form's window receives.
    ''' </summary>
    Private NotInheritable Class CommandRecorder
        Inherits NativeWindow
        Public ReadOnly Commands As New List(Of Integer)
        Public Sub New(ByVal form As Form)
            AssignHandle(form.Handle)
        End Sub
        Protected Overrides Sub WndProc(ByRef m As Message)
            ' Only WM_SYSCOMMAND is recorded, by its command number in wParam.
            If m.Msg = MessageSysCommand Then Commands.Add(m.WParam.ToInt32())
        End Sub
    End Class

    <Fact>
    Public Sub WindowCommandsArePassedOnceToHookedForms()
        OpenLayout()
        ' B is rolled down first so that both hooked forms start in the normal state.
        Surface(m_b).Rollup.State = RollupSupport.RollupStates.RollDown
        Dim aCommands As New CommandRecorder(m_a)
        Dim bCommands As New CommandRecorder(m_b)

        SendMessage(m_a.Handle.ToInt32(), MessageSysCommand, SysCommandMinimize, 0)
        SendMessage(m_a.Handle.ToInt32(), MessageSysCommand, SysCommandRestore, 0)
        ' A double click on the caption of a normal form maximizes the group.
        SendMessage(m_a.Handle.ToInt32(), MessageNcLeftButtonDoubleClick, HitTestCaption, 0)

        ' A keeps its own two commands. B, hooked to A, receives each of them once plus the
        ' maximize. C is not hooked to either.
        Assert.Equal(New Integer() {SysCommandMinimize, SysCommandRestore}, aCommands.Commands)
        Assert.Equal(New Integer() {SysCommandMinimize, SysCommandRestore, SysCommandMaximize}, bCommands.Commands)
        Assert.Empty(New CommandRecorder(m_c).Commands)
        ' Releasing the handles detaches the recorders before Dispose closes the forms.
        aCommands.ReleaseHandle()
        bCommands.ReleaseHandle()
    End Sub

    ''' <summary>
    ''' The windows' ids from the top of the stacking order down, as the X server lists them.
    ''' </summary>
    Private Shared Function StackingIndex(ByVal form As Form) As Integer
        ' xwininfo lists windows from the top of the stacking order down, so a smaller index means
        ' a higher window. A window missing from the list gives -1.
        Dim xwininfo As Process = Process.Start(New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim tree As String = xwininfo.StandardOutput.ReadToEnd()
        xwininfo.WaitForExit()
        ' A trailing space keeps one id from matching the start of a longer one.
        Return tree.IndexOf("0x" & form.Handle.ToInt32().ToString("x") & " ")
    End Function

    <Fact>
    Public Sub ActivatingHookedFormRaisesItsGroup()
        Dim a As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(100, 100, 300, 360))
        ' B opens 5 pixels right of A's right edge, so the drag below hooks it to A. C opens last
        ' and so starts above A.
        Dim b As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(405, 100, 300, 360))
        Dim c As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(700, 500, 300, 360))
        Drag(b, b.Bounds)
        Assert.True(StackingIndex(c) < StackingIndex(a))

        ' WM_ACTIVATE with WA_ACTIVE.
        SendMessage(b.Handle.ToInt32(), 6, 1, 0)
        Application.DoEvents()

        ' Activating B raises both B and its hooked partner A above the unhooked C.
        Assert.True(StackingIndex(b) < StackingIndex(a))
        Assert.True(StackingIndex(a) < StackingIndex(c))
    End Sub

    ''' <summary>
    ''' Runs action while a timer answers the modal windows it opens: a file dialog is confirmed,
    ''' a message box is closed and its title kept.
    ''' </summary>
    Private Shared Function AnswerDialogs(ByVal action As Action) As List(Of String)
        Dim titles As New List(Of String)
        ' The Windows Forms timer ticks on the UI thread while the modal loop started by the
        ' action pumps messages, so dialogs can be answered from inside that loop.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                       ' File dialogs are recognised by an Open or Save button and
                                       ' confirmed. Any other modal window has its title kept and
                                       ' is then closed.
                                       Dim confirm As Button = dialog.Controls.OfType(Of Button)().FirstOrDefault(Function(button) button.Text = "Open" OrElse button.Text = "Save")
                                       If confirm IsNot Nothing Then
                                           confirm.PerformClick()
                                       Else
                                           titles.Add(dialog.Text)
                                           dialog.Close()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        action()
        timer.Dispose()
        Return titles
    End Function

    <Fact>
    Public Sub DemoProfileButtonsGoThroughTheirDialogsAndShowWhyALoadFailed()
        OpenLayout()
        m_a.ofdProfileSaver.FileName = m_file
        ' A successful save shows no message box.
        Assert.Empty(AnswerDialogs(Sub() Raise(m_a.btnSaveProfile)))
        Assert.True(File.Exists(m_file))

        m_c.Close()
        m_a.ofdProfileLoader.FileName = m_file
        ' Too few forms for the profile makes the load button report the failure in a message box
        ' titled "Unable to Load Profile".
        Assert.Equal(New String() {"Unable to Load Profile"}, AnswerDialogs(Sub() Raise(m_a.btnLoadProfile)))
    End Sub

    <Fact>
    Public Sub UserKeyBoxSetsKeyWhenFocusLeavesAndEmptyBoxKeepsIt()
        Dim form As DmoMainForm = Open(Of DmoMainForm)(New Rectangle(100, 100, 300, 360))

        form.tbUserKey.Text = "Left"
        ' Leaving the box commits its text as the user key. Leaving it empty then keeps "Left".
        Raise(form.tbUserKey, "OnLeave")
        form.tbUserKey.Text = ""
        Raise(form.tbUserKey, "OnLeave")

        Assert.Equal("Left", Surface(form).UserKey)
    End Sub

    <Fact>
    Public Sub ClosingFormRemovesItsSurfaceAndHooks()
        OpenLayout()
        Dim b As StickySurface = Surface(m_b)

        ' Closing the form must remove its surface and also the hooks A held to it on both axes.
        m_b.Close()
        Application.DoEvents()

        Assert.False(Surfaces.Contains(b))
        Assert.Empty(Surface(m_a).XHooks)
        Assert.Empty(Surface(m_a).YHooks)
    End Sub
End Class
