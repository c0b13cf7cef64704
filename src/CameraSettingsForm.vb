' Lists every camera DirectShow reports as a video input, lets the user preview each one, and lets
' the user give each one an alias. Aliases are kept in camera_alias.json, keyed by device path,
' and are read into cameraAliasMap before the rows are built. A row's save button writes the whole
' map back to the file. One shared CapturePreview is stopped before a new preview starts and again
' when the form closes.
Imports Newtonsoft.Json
Imports System.IO
Public Class CameraSettingsForm
    Private cameraAliasMap As New Dictionary(Of String, String)()
    Private cameraDevices As List(Of DirectShowLib.DsDevice)
    Private preview As CapturePreview
    Private Sub CameraSettingsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Must run before LoadCameraList, because each row fills its text box from the map when
        ' the row is created.
        LoadAliasFile()
        LoadCameraList()
    End Sub
    Private Sub LoadCameraList()

        flowPanelCameraList.Controls.Clear()
        cameraDevices = DirectShowLib.DsDevice.GetDevicesOfCat(DirectShowLib.FilterCategory.VideoInputDevice).ToList()

        For Each cam In cameraDevices
            Dim panel As New Panel() With {.Height = 30, .Width = 500}

            Dim lblName As New Label() With {.Text = cam.Name, .Width = 150, .Left = 0}
            Dim btnPreview As New Button() With {.Text = "映像確認", .Left = 170}
            ' Aliases are keyed by DevicePath rather than display name, so two cameras with the
            ' same name keep separate aliases.
            Dim txtAlias As New TextBox() With {.Text = GetAlias(cam.DevicePath), .Width = 100, .Left = 270}
            Dim btnSave As New Button() With {.Text = "変更", .Left = 380}

            AddHandler btnPreview.Click, Sub() PreviewCamera(cam.DevicePath)
            ' Only this row's text goes into the map before saving, so text typed into other rows
            ' is not kept until their own buttons are pressed.
            AddHandler btnSave.Click, Sub()
                                          SetAlias(cam.DevicePath, txtAlias.Text)
                                          SaveAliasFile()
                                      End Sub

            panel.Controls.Add(lblName)
            panel.Controls.Add(btnPreview)
            panel.Controls.Add(txtAlias)
            panel.Controls.Add(btnSave)

            flowPanelCameraList.Controls.Add(panel)
        Next

    End Sub

    Private Sub PreviewCamera(devicePath As String)
        'カメラのプレビューを起動する
        If preview IsNot Nothing Then preview.StopPreview()

        Try
            preview = New CapturePreview()
            preview.StartPreview(devicePath, picPreview)
        Catch ex As Exception
            MessageBox.Show("プレビュー開始に失敗しました: " & ex.Message)
        End Try
    End Sub


    Private Function GetAlias(path As String) As String
        If cameraAliasMap.ContainsKey(path) Then
            Return cameraAliasMap(path)
        End If
        Return ""
    End Function

    Private Sub SetAlias(path As String, aliasName As String)
        cameraAliasMap(path) = aliasName
    End Sub

    Private Sub LoadAliasFile()
        If File.Exists("camera_alias.json") Then
            ' Replaces the map with the file's contents. If the file is absent, the empty map from
            ' the field initializer stays in use.
            cameraAliasMap = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(File.ReadAllText("camera_alias.json"))
        End If
    End Sub

    Private Sub SaveAliasFile()
        File.WriteAllText("camera_alias.json", JsonConvert.SerializeObject(cameraAliasMap, Formatting.Indented))
    End Sub

    Private Sub CameraSettingsForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        'メインフォームのコンボボックスを更新
        CType(Me.Owner, Form1).ReloadCameraCombo()
        If preview IsNot Nothing Then preview.StopPreview()
        Form1.TopMost = True
    End Sub
End Class
