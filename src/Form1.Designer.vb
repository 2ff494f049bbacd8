<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.SpServerTextBox = New System.Windows.Forms.TextBox
        Me.FromAdressTextBox = New System.Windows.Forms.TextBox
        Me.ToAdressTextBox = New System.Windows.Forms.TextBox
        Me.CpuLimitTextBox = New System.Windows.Forms.TextBox
        Me.IdleSecondsTextBox = New System.Windows.Forms.TextBox
        Me.MailRadioButton = New System.Windows.Forms.RadioButton
        Me.PowerOffRadioButton = New System.Windows.Forms.RadioButton
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "SMTPサーバー"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "送信元アドレス"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "送信先アドレス"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 96)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "使用率 (%) 以下"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 123)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "継続時間 (秒)"
        '
        'SpServerTextBox
        '
        Me.SpServerTextBox.Location = New System.Drawing.Point(110, 12)
        Me.SpServerTextBox.Name = "SpServerTextBox"
        Me.SpServerTextBox.Size = New System.Drawing.Size(170, 19)
        '
        'FromAdressTextBox
        '
        Me.FromAdressTextBox.Location = New System.Drawing.Point(110, 39)
        Me.FromAdressTextBox.Name = "FromAdressTextBox"
        Me.FromAdressTextBox.Size = New System.Drawing.Size(170, 19)
        '
        'ToAdressTextBox
        '
        Me.ToAdressTextBox.Location = New System.Drawing.Point(110, 66)
        Me.ToAdressTextBox.Name = "ToAdressTextBox"
        Me.ToAdressTextBox.Size = New System.Drawing.Size(170, 19)
        '
        'CpuLimitTextBox
        '
        Me.CpuLimitTextBox.Location = New System.Drawing.Point(110, 93)
        Me.CpuLimitTextBox.Name = "CpuLimitTextBox"
        Me.CpuLimitTextBox.Size = New System.Drawing.Size(50, 19)
        '
        'IdleSecondsTextBox
        '
        Me.IdleSecondsTextBox.Location = New System.Drawing.Point(110, 120)
        Me.IdleSecondsTextBox.Name = "IdleSecondsTextBox"
        Me.IdleSecondsTextBox.Size = New System.Drawing.Size(50, 19)
        '
        'MailRadioButton
        '
        Me.MailRadioButton.AutoSize = True
        Me.MailRadioButton.Location = New System.Drawing.Point(14, 148)
        Me.MailRadioButton.Name = "MailRadioButton"
        Me.MailRadioButton.Text = "メール送信"
        '
        'PowerOffRadioButton
        '
        Me.PowerOffRadioButton.AutoSize = True
        Me.PowerOffRadioButton.Location = New System.Drawing.Point(124, 148)
        Me.PowerOffRadioButton.Name = "PowerOffRadioButton"
        Me.PowerOffRadioButton.Text = "電源を切る"
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(124, 178)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(205, 178)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.Text = "キャンセル"
        '
        'Form1
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(292, 213)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.Label2, Me.Label3, Me.Label4, Me.Label5, Me.SpServerTextBox, Me.FromAdressTextBox, Me.ToAdressTextBox, Me.CpuLimitTextBox, Me.IdleSecondsTextBox, Me.MailRadioButton, Me.PowerOffRadioButton, Me.OK_Button, Me.Cancel_Button})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "設定"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents SpServerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FromAdressTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ToAdressTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CpuLimitTextBox As System.Windows.Forms.TextBox
    Friend WithEvents IdleSecondsTextBox As System.Windows.Forms.TextBox
    Friend WithEvents MailRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents PowerOffRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
