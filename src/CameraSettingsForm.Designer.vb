<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CameraSettingsForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CameraSettingsForm))
        Me.flowPanelCameraList = New System.Windows.Forms.FlowLayoutPanel()
        Me.picPreview = New System.Windows.Forms.PictureBox()
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'flowPanelCameraList
        '
        Me.flowPanelCameraList.Location = New System.Drawing.Point(12, 12)
        Me.flowPanelCameraList.Name = "flowPanelCameraList"
        Me.flowPanelCameraList.Size = New System.Drawing.Size(527, 193)
        Me.flowPanelCameraList.TabIndex = 0
        '
        'picPreview
        '
        Me.picPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picPreview.Location = New System.Drawing.Point(545, 12)
        Me.picPreview.Name = "picPreview"
        Me.picPreview.Size = New System.Drawing.Size(343, 193)
        Me.picPreview.TabIndex = 1
        Me.picPreview.TabStop = False
        '
        'CameraSettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 214)
        Me.Controls.Add(Me.picPreview)
        Me.Controls.Add(Me.flowPanelCameraList)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "CameraSettingsForm"
        Me.Text = "判太ふぉーかすん設定画面"
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents flowPanelCameraList As FlowLayoutPanel
    Friend WithEvents picPreview As PictureBox
End Class
