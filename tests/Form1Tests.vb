Imports System.Reflection
Imports DirectShowLib
Imports Newtonsoft.Json

''' <summary>
''' Each test drives Form1 as the program shows it (My.Forms' default instance) over the cameras of
''' stubs/cameras.txt, the second of which has a nickname in camera_alias.json.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Device paths of the first two lines of stubs/cameras.txt; both cameras report the same name,
    ''' so only these paths tell them apart.
    ''' </summary>
    Private Const First As String = "\\?\usb#vid_0c45&pid_6366&mi_00#6&1a2b3c4d&0&0000"
    Private Const Second As String = "\\?\usb#vid_0c45&pid_6366&mi_00#6&5e6f7a8b&0&0000"
    Private form As Form1

    Public Sub New()
        ' Written before the first ShowMainForm so that the form's camera list already carries the
        ' nickname when it is filled.
        File.WriteAllText("camera_alias.json", JsonConvert.SerializeObject(New Dictionary(Of String, String) From {{Second, "Left desk"}}))
        ShowMainForm()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' CloseButtonEndsTheProgram disposes the form itself, and closing it again is skipped.
        If Not form.IsDisposed Then form.Close()
    End Sub

    ''' <summary>Closes the Form1 shown before, if any, and shows a new one as the program starts it.</summary>
    Private Sub ShowMainForm()
        If form IsNot Nothing Then form.Close()
        ' A My.Forms default instance is created afresh when the one held before has been closed
        ' and disposed, so each call starts a new Form1 as the program would.
        form = Global.HuntAutoFocusn.My.MyProject.Forms.Form1
        form.Show()
    End Sub

    Private Sub Choose(index As Integer)
        ' An index of -1 clears the selection, which lets a test press OK with no camera chosen.
        form.comboCameras.SelectedIndex = index
        form.SelectOK.PerformClick()
    End Sub

    ''' <summary>Reads a camera's focus and backlight compensation as DirectShow reports them.</summary>
    Private Shared Function CameraState(path As String) As String
        Dim filter As Object = Nothing
        ' The stub keeps one DsDevice for each device path for the whole process, so this newly
        ' bound filter reads the values that the form's own filter set.
        DsDevice.GetDevicesOfCat(FilterCategory.VideoInputDevice).Single(Function(d) d.DevicePath = path).Mon.BindToObject(Nothing, Nothing, Guid.Empty, filter)
        Dim focus, backlight As Integer, focusFlags As CameraControlFlags, backlightFlags As VideoProcAmpFlags
        DirectCast(filter, IAMCameraControl).Get(CameraControlProperty.Focus, focus, focusFlags)
        DirectCast(filter, IAMVideoProcAmp).Get(VideoProcAmpProperty.BacklightCompensation, backlight, backlightFlags)
        ' Focus value and mode come first and backlight value and mode last, so StartsWith checks
        ' focus and EndsWith checks backlight.
        Return $"{focus} {focusFlags}, {backlight} {backlightFlags}"
    End Function

    <Fact>
    Public Sub StartListsEveryCameraUnderItsNicknameAndSelectsTheFirst()
        Dim listed = form.comboCameras.Items.Cast(Of Form1.CameraItem)().Select(Function(c) c.Display)
        Assert.Equal({"USB HD Camera", "Left desk", "Basic VGA Camera"}, listed)
        Assert.Equal(0, form.comboCameras.SelectedIndex)
    End Sub

    <Fact>
    Public Sub MinimizeButtonMinimizesAndLeavesTheFocusOffScreen()
        form.btnMinimize.PerformClick()
        ' Pumps queued window messages for about a second (50 rounds of 20 ms) so that the
        ' minimize and the focus move have happened before the asserts.
        For i = 1 To 50
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
        Assert.Equal(FormWindowState.Minimized, form.WindowState)
        Assert.Same(form.btnFocusSink, form.ActiveControl)
    End Sub

    <Fact>
    Public Sub CloseButtonEndsTheProgram()
        form.btnClose.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub ChoosingACameraShowsItsFocusModeAndBacklight()
        Choose(-1)
        Assert.Equal("選択されていません", form.lblStatus.Text)

        ShowMainForm()
        Choose(1)
        Assert.Equal("Left desk", form.lblStatus.Text)
        Assert.Equal("画面固定", form.chkAutoFocus.Text)
        ' Minimum, maximum and starting value of the second camera's backlight range as configured
        ' in cameras.txt.
        Assert.Equal({0, 3, 2}, {form.hScrollBacklightCompensation.Minimum, form.hScrollBacklightCompensation.Maximum, form.hScrollBacklightCompensation.Value})
        Assert.Equal("2", form.lblBacklightValue.Text)
        Assert.Equal(58, form.Height)
    End Sub

    <Fact>
    Public Sub AutoFocusButtonFlipsTheCamerasFocusMode()
        Choose(0)
        ' Camera state lasts across tests in the same process, so the test reads the current mode
        ' and flips it instead of assuming one.
        Dim wasAuto = form.chkAutoFocus.Checked
        form.chkAutoFocus.Checked = Not wasAuto
        Assert.StartsWith(If(wasAuto, "120 Manual", "120 Auto"), CameraState(First))
        Assert.Equal(If(wasAuto, "画面固定", "AutoFocus ON"), form.chkAutoFocus.Text)

        ShowMainForm()
        ' The test expects the third camera to have no focus control, so flipping the box must
        ' report that reading autofocus failed.
        Choose(2)
        form.chkAutoFocus.Checked = Not form.chkAutoFocus.Checked
        Assert.Equal("AF取得に失敗しました", form.lblStatus.Text)
    End Sub

    <Fact>
    Public Sub BacklightSliderSetsTheCamerasValue()
        Choose(0)
        Dim slider = form.hScrollBacklightCompensation
        slider.Value = 3
        ' Assigning Value raises ValueChanged but not Scroll, so the protected OnScroll is invoked
        ' with EndScroll to act like the user releasing the slider.
        GetType(ScrollBar).GetMethod("OnScroll", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(slider, {New ScrollEventArgs(ScrollEventType.EndScroll, 3)})
        Assert.EndsWith("3 Manual", CameraState(First))
        Assert.Equal("3", form.lblBacklightValue.Text)

        ShowMainForm()
        Choose(2)
        ' The third camera has no backlight control, so the slider must be disabled and show N/A.
        Assert.False(form.hScrollBacklightCompensation.Enabled)
        Assert.Equal("N/A", form.lblBacklightValue.Text)
    End Sub
    <Fact>
    Public Sub PressesOnTheFormAndTheStatusStripDragTheWindow()
        ' No assertion follows: the test passes as long as neither mouse-down handler throws.
        Dim press As New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)
        Dim onMouseDown = GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance)
        onMouseDown.Invoke(form, {press})
        onMouseDown.Invoke(form.lblStatus, {press})
    End Sub

    <Fact>
    Public Sub SettingsWindowSavesNicknamesAndRefillsTheMainList()
        Dim settings = OpenSettings()
        ' The main form stays TopMost false while the settings window is open, and the assert
        ' after closing it checks that TopMost comes back.
        Assert.False(form.TopMost)
        Dim rows = settings.flowPanelCameraList.Controls.Cast(Of Control)().Select(Function(row) String.Join(",", row.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
        ' Each row shows the camera name, the preview button, the nickname box and the change
        ' button; the empty fields are cameras without a nickname.
        Assert.Equal({"USB HD Camera,映像確認,,変更", "USB HD Camera,映像確認,Left desk,変更", "Basic VGA Camera,映像確認,,変更"}, rows)

        Dim firstRow = settings.flowPanelCameraList.Controls(0)
        firstRow.Controls(2).Text = "Right desk"
        DirectCast(firstRow.Controls(3), Button).PerformClick()
        Dim saved = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(File.ReadAllText("camera_alias.json"))
        ' Saving a nickname for the first camera keeps the second camera's entry already in the
        ' file.
        Assert.Equal(New Dictionary(Of String, String) From {{Second, "Left desk"}, {First, "Right desk"}}, saved)

        settings.Close()
        Assert.Equal("Right desk", DirectCast(form.comboCameras.Items(0), Form1.CameraItem).Display)
        Assert.True(form.TopMost)
    End Sub

    <Fact>
    Public Sub PreviewShowsTheChosenCameraUntilTheWindowCloses()
        Dim settings = OpenSettings()
        Dim videoShown = Function() String.Join(",", settings.picPreview.Controls.Cast(Of Control)().Select(Function(c) c.Text))
        Dim preview = Sub(row As Integer) DirectCast(settings.flowPanelCameraList.Controls(row).Controls(1), Button).PerformClick()
        preview(0)
        Assert.Equal("USB HD Camera", videoShown())
        preview(2)
        Assert.Equal("Basic VGA Camera", videoShown())

        ' Runs after the window's own FormClosed handler, before the window is disposed.
        Dim shownAfterClose As String = Nothing
        AddHandler settings.FormClosed, Sub() shownAfterClose = videoShown()
        settings.Close()
        ' An empty string means the preview box holds no video control once its window has closed.
        Assert.Equal("", shownAfterClose)
    End Sub

    Private Function OpenSettings() As CameraSettingsForm
        form.btnOpenSettings.PerformClick()
        ' The settings window is owned by Form1, and Single fails unless exactly one such window
        ' is open.
        Return form.OwnedForms.OfType(Of CameraSettingsForm)().Single()
    End Function
End Class
