<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMAIN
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
        Me.Label00 = New System.Windows.Forms.Label()
        Me.txtVERNM = New System.Windows.Forms.TextBox()
        Me.txtVER = New System.Windows.Forms.TextBox()
        Me.Label04 = New System.Windows.Forms.Label()
        Me.txtFQ = New System.Windows.Forms.TextBox()
        Me.btnNGi = New System.Windows.Forms.Button()
        Me.btnOKi = New System.Windows.Forms.Button()
        Me.btnFLEi = New System.Windows.Forms.Button()
        Me.Label05 = New System.Windows.Forms.Label()
        Me.txtFLEi = New System.Windows.Forms.TextBox()
        Me.btnDIRi = New System.Windows.Forms.Button()
        Me.Label01 = New System.Windows.Forms.Label()
        Me.txtDIRi = New System.Windows.Forms.TextBox()
        Me.Label03 = New System.Windows.Forms.Label()
        Me.txtMEDI = New System.Windows.Forms.TextBox()
        Me.Label02 = New System.Windows.Forms.Label()
        Me.txtMAP = New System.Windows.Forms.TextBox()
        Me.chkMAP = New System.Windows.Forms.CheckBox()
        Me.chkKEY2 = New System.Windows.Forms.CheckBox()
        Me.chkKEY1 = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Label00
        '
        Me.Label00.AutoSize = True
        Me.Label00.Location = New System.Drawing.Point(12, 9)
        Me.Label00.Name = "Label00"
        Me.Label00.Size = New System.Drawing.Size(42, 12)
        Me.Label00.TabIndex = 0
        Me.Label00.Text = "version"
        '
        'txtVERNM
        '
        Me.txtVERNM.Location = New System.Drawing.Point(14, 24)
        Me.txtVERNM.MaxLength = 4
        Me.txtVERNM.Name = "txtVERNM"
        Me.txtVERNM.Size = New System.Drawing.Size(52, 19)
        Me.txtVERNM.TabIndex = 1
        Me.txtVERNM.Text = "POKE"
        '
        'txtVER
        '
        Me.txtVER.Location = New System.Drawing.Point(72, 24)
        Me.txtVER.MaxLength = 4
        Me.txtVER.Name = "txtVER"
        Me.txtVER.Size = New System.Drawing.Size(38, 19)
        Me.txtVER.TabIndex = 2
        Me.txtVER.Text = "0001"
        '
        'Label04
        '
        Me.Label04.AutoSize = True
        Me.Label04.Location = New System.Drawing.Point(70, 157)
        Me.Label04.Name = "Label04"
        Me.Label04.Size = New System.Drawing.Size(41, 12)
        Me.Label04.TabIndex = 78
        Me.Label04.Text = "周波数"
        '
        'txtFQ
        '
        Me.txtFQ.Location = New System.Drawing.Point(72, 172)
        Me.txtFQ.Name = "txtFQ"
        Me.txtFQ.Size = New System.Drawing.Size(51, 19)
        Me.txtFQ.TabIndex = 77
        Me.txtFQ.Text = "124"
        '
        'btnNGi
        '
        Me.btnNGi.Location = New System.Drawing.Point(260, 270)
        Me.btnNGi.Name = "btnNGi"
        Me.btnNGi.Size = New System.Drawing.Size(108, 20)
        Me.btnNGi.TabIndex = 76
        Me.btnNGi.Text = "Close"
        Me.btnNGi.UseVisualStyleBackColor = True
        '
        'btnOKi
        '
        Me.btnOKi.Location = New System.Drawing.Point(14, 270)
        Me.btnOKi.Name = "btnOKi"
        Me.btnOKi.Size = New System.Drawing.Size(108, 20)
        Me.btnOKi.TabIndex = 75
        Me.btnOKi.Text = "OK"
        Me.btnOKi.UseVisualStyleBackColor = True
        '
        'btnFLEi
        '
        Me.btnFLEi.Location = New System.Drawing.Point(349, 229)
        Me.btnFLEi.Name = "btnFLEi"
        Me.btnFLEi.Size = New System.Drawing.Size(19, 19)
        Me.btnFLEi.TabIndex = 74
        Me.btnFLEi.Text = "..."
        Me.btnFLEi.UseVisualStyleBackColor = True
        '
        'Label05
        '
        Me.Label05.AutoSize = True
        Me.Label05.Location = New System.Drawing.Point(12, 214)
        Me.Label05.Name = "Label05"
        Me.Label05.Size = New System.Drawing.Size(75, 12)
        Me.Label05.TabIndex = 73
        Me.Label05.Text = "保存ファイル名"
        '
        'txtFLEi
        '
        Me.txtFLEi.AllowDrop = True
        Me.txtFLEi.Location = New System.Drawing.Point(14, 229)
        Me.txtFLEi.Name = "txtFLEi"
        Me.txtFLEi.Size = New System.Drawing.Size(329, 19)
        Me.txtFLEi.TabIndex = 72
        '
        'btnDIRi
        '
        Me.btnDIRi.Location = New System.Drawing.Point(349, 75)
        Me.btnDIRi.Name = "btnDIRi"
        Me.btnDIRi.Size = New System.Drawing.Size(19, 19)
        Me.btnDIRi.TabIndex = 71
        Me.btnDIRi.Text = "..."
        Me.btnDIRi.UseVisualStyleBackColor = True
        '
        'Label01
        '
        Me.Label01.AutoSize = True
        Me.Label01.Location = New System.Drawing.Point(12, 60)
        Me.Label01.Name = "Label01"
        Me.Label01.Size = New System.Drawing.Size(66, 12)
        Me.Label01.TabIndex = 70
        Me.Label01.Text = "メインフォルダ"
        '
        'txtDIRi
        '
        Me.txtDIRi.AllowDrop = True
        Me.txtDIRi.Location = New System.Drawing.Point(14, 75)
        Me.txtDIRi.Name = "txtDIRi"
        Me.txtDIRi.Size = New System.Drawing.Size(329, 19)
        Me.txtDIRi.TabIndex = 69
        '
        'Label03
        '
        Me.Label03.AutoSize = True
        Me.Label03.Location = New System.Drawing.Point(12, 157)
        Me.Label03.Name = "Label03"
        Me.Label03.Size = New System.Drawing.Size(41, 12)
        Me.Label03.TabIndex = 82
        Me.Label03.Text = "回復数"
        '
        'txtMEDI
        '
        Me.txtMEDI.Location = New System.Drawing.Point(14, 172)
        Me.txtMEDI.MaxLength = 3
        Me.txtMEDI.Name = "txtMEDI"
        Me.txtMEDI.Size = New System.Drawing.Size(44, 19)
        Me.txtMEDI.TabIndex = 81
        Me.txtMEDI.Text = "2"
        Me.txtMEDI.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label02
        '
        Me.Label02.AutoSize = True
        Me.Label02.Location = New System.Drawing.Point(12, 111)
        Me.Label02.Name = "Label02"
        Me.Label02.Size = New System.Drawing.Size(53, 12)
        Me.Label02.TabIndex = 80
        Me.Label02.Text = "シナリオ名"
        '
        'txtMAP
        '
        Me.txtMAP.Location = New System.Drawing.Point(14, 126)
        Me.txtMAP.MaxLength = 8
        Me.txtMAP.Name = "txtMAP"
        Me.txtMAP.Size = New System.Drawing.Size(108, 19)
        Me.txtMAP.TabIndex = 79
        '
        'chkMAP
        '
        Me.chkMAP.AutoSize = True
        Me.chkMAP.Checked = True
        Me.chkMAP.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMAP.Location = New System.Drawing.Point(160, 170)
        Me.chkMAP.Name = "chkMAP"
        Me.chkMAP.Size = New System.Drawing.Size(158, 16)
        Me.chkMAP.TabIndex = 85
        Me.chkMAP.Text = "地図全体の閲覧を許可する"
        Me.chkMAP.UseVisualStyleBackColor = True
        '
        'chkKEY2
        '
        Me.chkKEY2.AutoSize = True
        Me.chkKEY2.Location = New System.Drawing.Point(160, 148)
        Me.chkKEY2.Name = "chkKEY2"
        Me.chkKEY2.Size = New System.Drawing.Size(183, 16)
        Me.chkKEY2.TabIndex = 84
        Me.chkKEY2.Text = "敵を全滅した場合のみ鍵２を出す"
        Me.chkKEY2.UseVisualStyleBackColor = True
        '
        'chkKEY1
        '
        Me.chkKEY1.AutoSize = True
        Me.chkKEY1.Location = New System.Drawing.Point(160, 126)
        Me.chkKEY1.Name = "chkKEY1"
        Me.chkKEY1.Size = New System.Drawing.Size(183, 16)
        Me.chkKEY1.TabIndex = 83
        Me.chkKEY1.Text = "敵を全滅した場合のみ鍵１を出す"
        Me.chkKEY1.UseVisualStyleBackColor = True
        '
        'frmMAIN
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(380, 305)
        Me.Controls.Add(Me.chkMAP)
        Me.Controls.Add(Me.chkKEY2)
        Me.Controls.Add(Me.chkKEY1)
        Me.Controls.Add(Me.Label03)
        Me.Controls.Add(Me.txtMEDI)
        Me.Controls.Add(Me.Label02)
        Me.Controls.Add(Me.txtMAP)
        Me.Controls.Add(Me.Label04)
        Me.Controls.Add(Me.txtFQ)
        Me.Controls.Add(Me.btnNGi)
        Me.Controls.Add(Me.btnOKi)
        Me.Controls.Add(Me.btnFLEi)
        Me.Controls.Add(Me.Label05)
        Me.Controls.Add(Me.txtFLEi)
        Me.Controls.Add(Me.btnDIRi)
        Me.Controls.Add(Me.Label01)
        Me.Controls.Add(Me.txtDIRi)
        Me.Controls.Add(Me.txtVER)
        Me.Controls.Add(Me.txtVERNM)
        Me.Controls.Add(Me.Label00)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMAIN"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "pocketstation doom"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label00 As System.Windows.Forms.Label
    Friend WithEvents txtVERNM As System.Windows.Forms.TextBox
    Friend WithEvents txtVER As System.Windows.Forms.TextBox
    Friend WithEvents Label04 As System.Windows.Forms.Label
    Friend WithEvents txtFQ As System.Windows.Forms.TextBox
    Friend WithEvents btnNGi As System.Windows.Forms.Button
    Friend WithEvents btnOKi As System.Windows.Forms.Button
    Friend WithEvents btnFLEi As System.Windows.Forms.Button
    Friend WithEvents Label05 As System.Windows.Forms.Label
    Friend WithEvents txtFLEi As System.Windows.Forms.TextBox
    Friend WithEvents btnDIRi As System.Windows.Forms.Button
    Friend WithEvents Label01 As System.Windows.Forms.Label
    Friend WithEvents txtDIRi As System.Windows.Forms.TextBox
    Friend WithEvents Label03 As System.Windows.Forms.Label
    Friend WithEvents txtMEDI As System.Windows.Forms.TextBox
    Friend WithEvents Label02 As System.Windows.Forms.Label
    Friend WithEvents txtMAP As System.Windows.Forms.TextBox
    Friend WithEvents chkMAP As System.Windows.Forms.CheckBox
    Friend WithEvents chkKEY2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkKEY1 As System.Windows.Forms.CheckBox

End Class
