Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SpServerTextBox.Text = SpServer
        FromAdressTextBox.Text = FromAdress
        ToAdressTextBox.Text = ToAdress
        SetATextBox.Text = SetA.ToString
        SetBTextBox.Text = SetB.ToString
        MailRadioButton.Checked = (SetC = 0)
        PowerOffRadioButton.Checked = (SetC = 1)
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        SpServer = SpServerTextBox.Text
        FromAdress = FromAdressTextBox.Text
        ToAdress = ToAdressTextBox.Text
        ' Val turns non-numeric text into 0, which Form2 then raises to the minimum.
        SetA = Val(SetATextBox.Text)
        SetB = Val(SetBTextBox.Text)
        SetC = If(PowerOffRadioButton.Checked, 1, 0)
        SaveData()
        Me.Close()
    End Sub
End Class
