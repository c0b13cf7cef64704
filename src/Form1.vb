' A borderless window with rounded corners lists the connected video capture devices, lets the
' user pick one, and then changes that camera's focus mode and backlight compensation through
' DirectShow. A device is identified by its DevicePath, which the combo box keeps in each
' CameraItem. Each camera operation enumerates the devices again, binds the one whose path matches
' to a filter, adds that filter to a new filter graph, reads or writes one property, and releases
' the COM objects. Display names can be replaced by aliases from camera_alias.json. After
' SelectOK, the form shrinks to a short strip and loads the camera's current autofocus and
' backlight values before the user edits them.
Imports System.Runtime.InteropServices
Imports DirectShowLib
Imports System.Drawing.Drawing2D
Imports System.IO
Imports Newtonsoft.Json

Public Class Form1

    Private cameraDevices As New List(Of CameraInfo)
    ''' <summary>
    ''' Sending WM_NCLBUTTONDOWN with HTCAPTION makes Windows treat a click on the client area as a
    ''' press on the title bar, so the system's own window move starts and the borderless form can
    ''' be dragged.
    ''' </summary>
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1
    Private Const HTCAPTION As Integer = 2

    <DllImport("user32.dll")>
    Private Shared Function ReleaseCapture() As Boolean
    End Function

    ''' <summary>
    ''' Both this handler and MainForm_Load handle Load, so each load enumerates the video input
    ''' devices twice: once into cameraDevices and once into the combo box.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        cameraDevices = New List(Of CameraInfo)()
        Dim devices = DsDevice.GetDevicesOfCat(FilterCategory.VideoInputDevice).ToList()
        For Each d In devices
            cameraDevices.Add(New CameraInfo With {
            .Name = d.Name,
            .DevicePath = d.DevicePath
        })
        Next
    End Sub
    ' Form1の角を丸くする
    Private Sub Form1_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        ' 角の円弧の直径（ピクセル単位）
        Dim diameter As Integer = 20

        ' 丸い角を持つ矩形を作成
        Dim path As New GraphicsPath()
        ' The region is built from the form's full current size, so it follows any change to Width
        ' or Height the next time Paint runs.
        Dim rect As Rectangle = New Rectangle(0, 0, Me.Width, Me.Height)

        ' 各角を円形にする
        path.AddArc(rect.X, rect.Y, diameter, diameter, 180, 90) ' 左上
        ' Each corner arc sits in a 20 by 20 box at that corner. For a 300 by 58 form this box
        ' starts at x = 280, y = 0, and the bottom-right box starts at x = 280, y = 38.
        path.AddArc(rect.Right - diameter, rect.Y, diameter, diameter, 270, 90) ' 右上
        path.AddArc(rect.Right - diameter, rect.Bottom - diameter, diameter, diameter, 0, 90) ' 右下
        path.AddArc(rect.X, rect.Bottom - diameter, diameter, diameter, 90, 90) ' 左下
        ' CloseAllFigures joins the four arcs with straight edges, which gives one closed rounded
        ' rectangle.
        path.CloseAllFigures()

        ' フォームのリージョンを設定して、角丸の形状を作る
        Dim oldRegion As Region = Me.Region
        ' The previous region is kept until the new one is assigned and is disposed only
        ' afterwards. Because Paint runs on every repaint, each replaced region would otherwise
        ' stay undisposed.
        Me.Region = New Region(path)
        If oldRegion IsNot Nothing Then oldRegion.Dispose()
        path.Dispose()
    End Sub

    ' フォームをドラッグ可能にする
    Private Sub Form1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseDown
        If e.Button = MouseButtons.Left Then
            ' ReleaseCapture drops the mouse capture that the control took on mouse-down, so the
            ' system move loop started by SendMessage can take over the mouse.
            ReleaseCapture()
            SendMessage(Me.Handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)
        End If
    End Sub

    ''' <summary>
    ''' The status label covers part of the form, so it repeats the drag handling; pressing on the
    ''' label also moves the window.
    ''' </summary>
    Private Sub lblStatus_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lblStatus.MouseDown
        If e.Button = MouseButtons.Left Then
            ReleaseCapture()
            SendMessage(Me.Handle, WM_NCLBUTTONDOWN, HTCAPTION, 0)
        End If
    End Sub
    <DllImport("user32.dll")>
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function

    ''' <summary>
    ''' Form1_Load fills one CameraInfo per device, with the device's name and path.
    ''' </summary>
    Public Class CameraInfo
        Public Property Name As String
        Public Property DevicePath As String
        Public Property [Alias] As String ' 追加：ユーザーフレンドリーな名前
    End Class
    ''' <summary>
    ''' アプリ起動時に接続されているすべてのカメラをコンボボックスに追加する
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ReloadCameraCombo()
    End Sub
    ' エイリアスをDictionaryに格納
    Dim cameraAliasMap As New Dictionary(Of String, String)

    ''' <summary>
    ''' 接続されたすべてのカメラをコンボボックスに刷新する
    ''' </summary>
    Public Sub ReloadCameraCombo()

        ' コンボボックスをクリア
        comboCameras.Items.Clear()

        ' JSONから読み込み
        If File.Exists("camera_alias.json") Then
            ' The file must hold a JSON object that maps device paths to display names, and it
            ' replaces the whole map. If the file is absent, the map keeps its earlier contents,
            ' which are empty on first use.
            cameraAliasMap = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(File.ReadAllText("camera_alias.json"))
        End If

        ' カメラをコンボボックスに追加
        Dim devices As DsDevice() = DsDevice.GetDevicesOfCat(FilterCategory.VideoInputDevice)

        For Each d As DsDevice In devices

            ' For example, if the map holds P → "Desk cam" and a device's path is P, the combo
            ' shows "Desk cam". A device with no entry shows its own name.
            Dim aliasName As String = If(cameraAliasMap.ContainsKey(d.DevicePath), cameraAliasMap(d.DevicePath), d.Name)

            comboCameras.Items.Add(New CameraItem With {.Display = aliasName, .DevicePath = d.DevicePath})
        Next

        ' 追加後に設定（AddItem後に設定しないとValueMember/DisplayMemberが効かない）
        comboCameras.DisplayMember = "Display"
        ' Later handlers read the path back by casting SelectedItem to CameraItem, not through
        ' SelectedValue.
        comboCameras.ValueMember = "DevicePath"
        ' With no devices, nothing is selected, so SelectedItem stays Nothing and SelectOK reports
        ' that no camera is selected.
        If comboCameras.Items.Count > 0 Then
            comboCameras.SelectedIndex = 0
        End If

    End Sub

    Private Sub btnOpenSettings_Click(sender As Object, e As EventArgs) Handles btnOpenSettings.Click
        ' TopMost is turned off before the settings window opens, and it is not turned back on
        ' here.
        Me.TopMost = False

        Dim cameraSettingForm As New CameraSettingsForm()
        cameraSettingForm.Owner = Me
        cameraSettingForm.Show()
    End Sub

    Private Sub chkAutoFocus_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoFocus.CheckedChanged
        Dim isOn As Boolean = chkAutoFocus.Checked
        Dim selected = TryCast(comboCameras.SelectedItem, CameraItem)
        ' These are the same two captions that LoadCurrentAutoFocusState sets, so the text always
        ' matches the checked state.
        chkAutoFocus.Text = If(isOn, "AutoFocus ON", "画面固定")
        SetAutoFocus(selected.DevicePath, isOn)
    End Sub
    ''' <summary>
    ''' The method uses a throwaway graph for a single write, and it reports every failure in
    ''' lblStatus instead of throwing.
    ''' </summary>
    Private Sub SetAutoFocus(devicePath As String, enable As Boolean)
        Try
            Dim graph = DirectCast(New FilterGraph(), IFilterGraph2)
            Dim filter As IBaseFilter = Nothing

            For Each d In DsDevice.GetDevicesOfCat(FilterCategory.VideoInputDevice)
                If d.DevicePath = devicePath Then
                    d.Mon.BindToObject(Nothing, Nothing, GetType(IBaseFilter).GUID, filter)
                    Exit For
                End If
            Next

            If filter Is Nothing Then
                lblStatus.Text = "カメラが見つかりません"
                Marshal.ReleaseComObject(graph)
                Exit Sub
            End If

            graph.AddFilter(filter, "Source")

            Dim cam = TryCast(filter, IAMCameraControl)
            If cam IsNot Nothing Then
                Dim val As Integer
                Dim flag As CameraControlFlags
                ' The current focus value is read first so that Set writes it back unchanged and
                ' only the Auto or Manual flag changes. An hr of 0 means S_OK.
                Dim hr = cam.Get(CameraControlProperty.Focus, val, flag)

                If hr = 0 Then
                    Dim newFlag As CameraControlFlags = If(enable, CameraControlFlags.Auto, CameraControlFlags.Manual)
                    hr = cam.Set(CameraControlProperty.Focus, val, newFlag)

                    ' Only a negative HRESULT counts as a failure, so positive success codes pass
                    ' without a message.
                    If hr < 0 Then
                        lblStatus.Text = "AF設定に失敗しました"
                    End If
                Else
                    lblStatus.Text = "AF取得に失敗しました"
                End If
            Else
                lblStatus.Text = "CameraControl インターフェイスが取得できません"
            End If

            ' The filter is removed from the graph before both objects are released.
            graph.RemoveFilter(filter)
            Marshal.ReleaseComObject(filter)
            Marshal.ReleaseComObject(graph)
        Catch ex As Exception
            lblStatus.Text = "AF切り替えエラー: " & ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' These are the combo box entries: Display is shown through DisplayMember, and DevicePath is
    ''' the key used by every camera operation.
    ''' </summary>
    Public Class CameraItem
        Public Property Display As String
        Public Property DevicePath As String
    End Class


    ''' <summary>
    ''' Application.Exit closes every open form, including any settings window opened from here.
    ''' </summary>
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Application.Exit()
    End Sub

    Private Sub btnMinimize_Click(sender As Object, e As EventArgs) Handles btnMinimize.Click
        ' btnFocusSink sits off-screen at x = -100, so giving it focus takes focus away from every
        ' visible control.
        btnFocusSink.Focus()
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub SelectOK_Click(sender As Object, e As EventArgs) Handles SelectOK.Click
        comboCameras.Visible = False
        Dim selected = TryCast(comboCameras.SelectedItem, CameraItem)

        If selected IsNot Nothing Then
            lblStatus.Text = selected.Display
        Else
            lblStatus.Text = "選択されていません"
            Exit Sub
        End If
        ' 各ボタンを非表示にする
        PictureBox1.Visible = False
        SelectOK.Visible = False
        btnOpenSettings.Visible = False
        ' Both loads run before the controls are shown, so the checkbox and slider already show
        ' the camera's state when they appear.
        LoadCurrentAutoFocusState(selected.DevicePath)
        LoadBacklightCompensation(selected.DevicePath)
        hScrollBacklightCompensation.Visible = True
        chkAutoFocus.Visible = True
        lblBacklightCaption.Visible = True
        lblBacklightValue.Visible = True
        ' The form is reduced to a 58-pixel-high strip after the selection controls are hidden.
        Me.Height = 58
        btnFocusSink.Focus()
    End Sub
    ''' <summary>
    ''' This reads whether focus is in Auto mode and sets the checkbox to match, without writing
    ''' anything back to the camera.
    ''' </summary>
    Private Sub LoadCurrentAutoFocusState(devicePath As String)
        Dim graph = DirectCast(New FilterGraph(), IFilterGraph2)
        Dim builder = DirectCast(New CaptureGraphBuilder2(), ICaptureGraphBuilder2)
        builder.SetFiltergraph(graph)

        Dim filter As IBaseFilter = Nothing
        For Each d In DsDevice.GetDevicesOfCat(FilterCategory.VideoInputDevice)
            If d.DevicePath = devicePath Then
                d.Mon.BindToObject(Nothing, Nothing, GetType(IBaseFilter).GUID, filter)
                Exit For
            End If
        Next

        ' If no device matches, the method releases the objects it created and leaves the checkbox
        ' as it was.
        If filter Is Nothing Then Marshal.ReleaseComObject(builder) : Marshal.ReleaseComObject(graph) : Exit Sub

        graph.AddFilter(filter, "Source")

        Dim cam = TryCast(filter, IAMCameraControl)
        If cam IsNot Nothing Then
            Dim val As Integer
            Dim flag As CameraControlFlags
            Dim hr = cam.Get(CameraControlProperty.Focus, val, flag)

            If hr = 0 Then
                ' 現在AF中ならチェックボックスをONにする
                Dim isAutoFocus As Boolean = (flag And CameraControlFlags.Auto) = CameraControlFlags.Auto
                ' The handler is detached while Checked is assigned, so loading the state does not
                ' fire chkAutoFocus_CheckedChanged and write the same mode back through
                ' SetAutoFocus.
                RemoveHandler chkAutoFocus.CheckedChanged, AddressOf chkAutoFocus_CheckedChanged
                chkAutoFocus.Checked = isAutoFocus
                chkAutoFocus.Text = If(isAutoFocus, "AutoFocus ON", "画面固定")
                AddHandler chkAutoFocus.CheckedChanged, AddressOf chkAutoFocus_CheckedChanged
            End If
        End If

        Marshal.ReleaseComObject(filter)
        Marshal.ReleaseComObject(builder)
        Marshal.ReleaseComObject(graph)
    End Sub
    ''' <summary>
    ''' This sets the slider's range and position from the camera's backlight compensation settings.
    ''' It disables the slider when the camera cannot report a range.
    ''' </summary>
    Private Sub LoadBacklightCompensation(devicePath As String)
        Dim graph = DirectCast(New FilterGraph(), IFilterGraph2)
        Dim builder = DirectCast(New CaptureGraphBuilder2(), ICaptureGraphBuilder2)
        builder.SetFiltergraph(graph)

        Dim filter As IBaseFilter = Nothing
        For Each d In DsDevice.GetDevicesOfCat(FilterCategory.VideoInputDevice)
            If d.DevicePath = devicePath Then
                d.Mon.BindToObject(Nothing, Nothing, GetType(IBaseFilter).GUID, filter)
                Exit For
            End If
        Next

        If filter Is Nothing Then Marshal.ReleaseComObject(builder) : Marshal.ReleaseComObject(graph) : Exit Sub

        graph.AddFilter(filter, "Source")

        Dim proc = TryCast(filter, IAMVideoProcAmp)
        If proc IsNot Nothing Then
            Dim val As Integer
            Dim flag As VideoProcAmpFlags
            Dim min, max, stepDelta, defVal As Integer

            Dim hr = proc.GetRange(VideoProcAmpProperty.BacklightCompensation, min, max, stepDelta, defVal, flag)
            If hr = 0 Then
                ' Minimum and Maximum are set before Value, because a Value outside the range
                ' would throw. For example, a range of 0 to 2 with a current value of 1 gives
                ' Minimum 0, Maximum 2, Value 1 and the label "1".
                hScrollBacklightCompensation.Minimum = min
                hScrollBacklightCompensation.Maximum = max

                hr = proc.Get(VideoProcAmpProperty.BacklightCompensation, val, flag)
                If hr = 0 Then
                    hScrollBacklightCompensation.Value = val
                    lblBacklightValue.Text = val.ToString()
                End If

                ' The slider is enabled whenever the range was read, even if Get failed; in that
                ' case Value and the label keep what they held before.
                hScrollBacklightCompensation.Enabled = True
            Else
                hScrollBacklightCompensation.Enabled = False
                lblBacklightValue.Text = "N/A"
            End If
        Else
            ' インターフェースが取得できない場合もスライダーを無効にする
            hScrollBacklightCompensation.Enabled = False
            lblBacklightValue.Text = "N/A"
        End If

        Marshal.ReleaseComObject(filter)
        Marshal.ReleaseComObject(builder)
        Marshal.ReleaseComObject(graph)
    End Sub
    ''' <summary>
    ''' Every Scroll event rebuilds a graph and writes the value again, so one drag can make many
    ''' separate writes to the device.
    ''' </summary>
    Private Sub hScrollBacklightCompensation_Scroll(sender As Object, e As EventArgs) Handles hScrollBacklightCompensation.Scroll
        Dim selectedItem As CameraItem = TryCast(comboCameras.SelectedItem, CameraItem)
        If selectedItem Is Nothing Then Exit Sub

        Dim devicePath As String = selectedItem.DevicePath

        Try
            Dim graph = DirectCast(New FilterGraph(), IFilterGraph2)
            Dim builder = DirectCast(New CaptureGraphBuilder2(), ICaptureGraphBuilder2)
            builder.SetFiltergraph(graph)

            Dim filter As IBaseFilter = Nothing
            For Each d In DsDevice.GetDevicesOfCat(FilterCategory.VideoInputDevice)
                If d.DevicePath = devicePath Then
                    d.Mon.BindToObject(Nothing, Nothing, GetType(IBaseFilter).GUID, filter)
                    Exit For
                End If
            Next

            If filter Is Nothing Then Marshal.ReleaseComObject(builder) : Marshal.ReleaseComObject(graph) : Exit Sub

            graph.AddFilter(filter, "Source")

            Dim proc = TryCast(filter, IAMVideoProcAmp)
            If proc IsNot Nothing Then
                ' The value is always written with the Manual flag, so moving the slider takes
                ' backlight compensation out of any automatic mode.
                Dim hr = proc.Set(VideoProcAmpProperty.BacklightCompensation, hScrollBacklightCompensation.Value, VideoProcAmpFlags.Manual)

                If hr < 0 Then
                    lblBacklightValue.Text = "設定失敗"
                Else
                    lblBacklightValue.Text = hScrollBacklightCompensation.Value.ToString()
                End If
            End If

            Marshal.ReleaseComObject(filter)
            Marshal.ReleaseComObject(builder)
            Marshal.ReleaseComObject(graph)
        Catch ex As Exception
            ' Any exception, including one from enumerating or binding the device, shows "エラー" in
            ' the value label instead of the number.
            lblBacklightValue.Text = "エラー"
        End Try
    End Sub

End Class
