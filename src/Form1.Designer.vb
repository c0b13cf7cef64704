<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.comboCameras = New System.Windows.Forms.ComboBox()
        Me.chkAutoFocus = New System.Windows.Forms.CheckBox()
        Me.btnOpenSettings = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnMinimize = New System.Windows.Forms.Button()
        Me.btnFocusSink = New System.Windows.Forms.Button()
        Me.SelectOK = New System.Windows.Forms.Button()
        Me.hScrollBacklightCompensation = New System.Windows.Forms.HScrollBar()
        Me.lblBacklightValue = New System.Windows.Forms.Label()
        Me.lblBacklightCaption = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'comboCameras
        '
        Me.comboCameras.BackColor = System.Drawing.Color.White
        Me.comboCameras.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboCameras.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.comboCameras.FormattingEnabled = True
        Me.comboCameras.Location = New System.Drawing.Point(49, 36)
        Me.comboCameras.Name = "comboCameras"
        Me.comboCameras.Size = New System.Drawing.Size(210, 20)
        Me.comboCameras.TabIndex = 0
        '
        'chkAutoFocus
        '
        Me.chkAutoFocus.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkAutoFocus.BackColor = System.Drawing.Color.White
        Me.chkAutoFocus.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.chkAutoFocus.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkAutoFocus.Location = New System.Drawing.Point(12, 27)
        Me.chkAutoFocus.Name = "chkAutoFocus"
        Me.chkAutoFocus.Size = New System.Drawing.Size(108, 22)
        Me.chkAutoFocus.TabIndex = 1
        Me.chkAutoFocus.Text = "AutoFocus ON"
        Me.chkAutoFocus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkAutoFocus.UseVisualStyleBackColor = False
        Me.chkAutoFocus.Visible = False
        '
        'btnOpenSettings
        '
        Me.btnOpenSettings.BackColor = System.Drawing.Color.Silver
        Me.btnOpenSettings.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnOpenSettings.ForeColor = System.Drawing.Color.White
        Me.btnOpenSettings.Location = New System.Drawing.Point(265, 36)
        Me.btnOpenSettings.Name = "btnOpenSettings"
        Me.btnOpenSettings.Size = New System.Drawing.Size(59, 22)
        Me.btnOpenSettings.TabIndex = 2
        Me.btnOpenSettings.Text = "設定"
        Me.btnOpenSettings.UseVisualStyleBackColor = False
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.Gainsboro
        Me.lblStatus.Location = New System.Drawing.Point(12, 6)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(247, 18)
        Me.lblStatus.TabIndex = 3
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 27)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(31, 29)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(296, 6)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(25, 21)
        Me.btnClose.TabIndex = 5
        Me.btnClose.Text = "x"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnMinimize
        '
        Me.btnMinimize.Location = New System.Drawing.Point(265, 6)
        Me.btnMinimize.Name = "btnMinimize"
        Me.btnMinimize.Size = New System.Drawing.Size(25, 21)
        Me.btnMinimize.TabIndex = 6
        Me.btnMinimize.Text = "_"
        Me.btnMinimize.UseVisualStyleBackColor = True
        '
        'btnFocusSink
        '
        Me.btnFocusSink.Location = New System.Drawing.Point(-100, 44)
        Me.btnFocusSink.Name = "btnFocusSink"
        Me.btnFocusSink.Size = New System.Drawing.Size(25, 23)
        Me.btnFocusSink.TabIndex = 7
        Me.btnFocusSink.Text = "Button3"
        Me.btnFocusSink.UseVisualStyleBackColor = True
        '
        'SelectOK
        '
        Me.SelectOK.BackColor = System.Drawing.Color.Orange
        Me.SelectOK.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.SelectOK.ForeColor = System.Drawing.Color.White
        Me.SelectOK.Location = New System.Drawing.Point(49, 62)
        Me.SelectOK.Name = "SelectOK"
        Me.SelectOK.Size = New System.Drawing.Size(210, 22)
        Me.SelectOK.TabIndex = 8
        Me.SelectOK.Text = "Webカメラ決定"
        Me.SelectOK.UseVisualStyleBackColor = False
        '
        'hScrollBacklightCompensation
        '
        Me.hScrollBacklightCompensation.LargeChange = 1
        Me.hScrollBacklightCompensation.Location = New System.Drawing.Point(182, 29)
        Me.hScrollBacklightCompensation.Maximum = 15
        Me.hScrollBacklightCompensation.Name = "hScrollBacklightCompensation"
        Me.hScrollBacklightCompensation.Size = New System.Drawing.Size(108, 19)
        Me.hScrollBacklightCompensation.TabIndex = 9
        Me.hScrollBacklightCompensation.Visible = False
        '
        'lblBacklightValue
        '
        Me.lblBacklightValue.BackColor = System.Drawing.Color.Gainsboro
        Me.lblBacklightValue.Location = New System.Drawing.Point(296, 29)
        Me.lblBacklightValue.Name = "lblBacklightValue"
        Me.lblBacklightValue.Size = New System.Drawing.Size(28, 20)
        Me.lblBacklightValue.TabIndex = 10
        Me.lblBacklightValue.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.lblBacklightValue.Visible = False
        '
        'lblBacklightCaption
        '
        Me.lblBacklightCaption.BackColor = System.Drawing.Color.Gainsboro
        Me.lblBacklightCaption.Location = New System.Drawing.Point(126, 29)
        Me.lblBacklightCaption.Name = "lblBacklightCaption"
        Me.lblBacklightCaption.Size = New System.Drawing.Size(53, 20)
        Me.lblBacklightCaption.TabIndex = 11
        Me.lblBacklightCaption.Text = "逆光補正"
        Me.lblBacklightCaption.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.lblBacklightCaption.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.ClientSize = New System.Drawing.Size(336, 92)
        Me.Controls.Add(Me.lblBacklightCaption)
        Me.Controls.Add(Me.lblBacklightValue)
        Me.Controls.Add(Me.hScrollBacklightCompensation)
        Me.Controls.Add(Me.chkAutoFocus)
        Me.Controls.Add(Me.SelectOK)
        Me.Controls.Add(Me.btnFocusSink)
        Me.Controls.Add(Me.btnMinimize)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnOpenSettings)
        Me.Controls.Add(Me.comboCameras)
        Me.Controls.Add(Me.lblStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.Lime
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents comboCameras As ComboBox
    Friend WithEvents chkAutoFocus As CheckBox
    Friend WithEvents btnOpenSettings As Button
    Friend WithEvents lblStatus As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents btnClose As Button
    Friend WithEvents btnMinimize As Button
    Friend WithEvents btnFocusSink As Button
    Friend WithEvents SelectOK As Button
    Friend WithEvents hScrollBacklightCompensation As HScrollBar
    Friend WithEvents lblBacklightValue As Label
    Friend WithEvents lblBacklightCaption As Label
End Class
