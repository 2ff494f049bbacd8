''' <summary>
''' Fills the settings dialog from the shared settings values when it loads. When OK is clicked, it
''' writes the edited values back: numeric text is converted with Val, and the power-off choice
''' becomes IdleAction 1 while mail becomes 0. It then persists them through SaveData and closes.
''' The shared values change only in the OK handler.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SpServerTextBox.Text = SpServer
        FromAdressTextBox.Text = FromAdress
        ToAdressTextBox.Text = ToAdress
        CpuLimitTextBox.Text = CpuLimit.ToString
        IdleSecondsTextBox.Text = IdleSeconds.ToString
        MailRadioButton.Checked = (IdleAction = 0)
        PowerOffRadioButton.Checked = (IdleAction = 1)
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        SpServer = SpServerTextBox.Text
        FromAdress = FromAdressTextBox.Text
        ToAdress = ToAdressTextBox.Text
        ' Val turns non-numeric text into 0, which Form2 then raises to the minimum.
        CpuLimit = Val(CpuLimitTextBox.Text)
        IdleSeconds = Val(IdleSecondsTextBox.Text)
        IdleAction = If(PowerOffRadioButton.Checked, 1, 0)
        SaveData()
        Me.Close()
    End Sub
End Class
