Imports System.IO.Ports

Public Class ConnectTests
    <Fact>
    Public Sub start_shows_the_main_window_disconnected()
        Using form As Form1 = open_form()
            Assert.EndsWith(" v1.0.2", form.Text)
            Assert.Equal(SerialPort.GetPortNames().Length, form.RS232PortBox.Items.Count)
            Assert.Equal("115200baud", form.RS232BaudBox.SelectedItem)
            Assert.False(form.GroupBox_Channel.Visible)
            Assert.False(form.GroupBox_Adjustment.Visible)
            Assert.Equal("CONNECT", form.Button_Connect.Text)
        End Using
    End Sub

    <Fact>
    Public Sub lan_connect_lists_the_fitted_channels()
        Using standin As New instrument_standin("CH1=-", "CH2=SD,2002", "CH3=LX,3003", "CH4=-"), form As Form1 = open_form()
            Assert.Empty(connect_lan(form))
            Assert.Equal("PA900 stand-in,0,1.0.0", form.Label_Connect_Info.Text)
            Assert.False(form.RadioButton_CH1.Visible)
            Assert.Equal("CH2: SD, Serial 2002", form.RadioButton_CH2.Text)
            Assert.True(form.RadioButton_CH2.Checked)
            Assert.Equal("CH3: LX, Serial 3003", form.RadioButton_CH3.Text)
            Assert.False(form.RadioButton_CH4.Visible)
            Assert.True(form.GroupBox_Channel.Visible)
            Assert.True(form.ButtonSetDateTime.Visible)
            Assert.Equal("DISCONNECT", form.Button_Connect.Text)
            ' All 12 calibration values are read for each fitted channel.
            Assert.Equal(24, standin.lines().Where(Function(l) l.StartsWith("CAL")).Count())
        End Using
    End Sub
End Class
