Imports System.IO.Ports

Public Class ConnectTests
    ''' <summary>
    ''' A failed connect must show exactly one message starting "Error: ", with the button back at
    ''' CONNECT and the channel box hidden.
    ''' </summary>
    Private Sub assert_error_leaves_disconnected(ByVal form As Form1, ByVal shown As List(Of String))
        Assert.Single(shown)
        Assert.StartsWith("Error: ", shown(0))
        Assert.Equal("CONNECT", form.Button_Connect.Text)
        Assert.False(form.GroupBox_Channel.Visible)
    End Sub

    <Fact>
    Public Sub start_shows_the_main_window_disconnected()
        Using form As Form1 = open_form()
            Assert.EndsWith(" v1.0.2", form.Text)
            ' The RS232 list holds one entry per serial port the system reports.
            Assert.Equal(SerialPort.GetPortNames().Length, form.RS232PortBox.Items.Count)
            Assert.Equal("115200baud", form.RS232BaudBox.SelectedItem)
            Assert.False(form.GroupBox_Channel.Visible)
            Assert.False(form.GroupBox_Adjustment.Visible)
            Assert.Equal("CONNECT", form.Button_Connect.Text)
        End Using
    End Sub

    <Fact>
    Public Sub lan_connect_lists_the_fitted_channels()
        ' Two slots are fitted, so connecting reads 2 × 12 = 24 calibration values: three zeros,
        ' eight input scales (volts and amps, scales 1 to 4) and CALASCALE per channel.
        Using standin As New instrument_standin("CH1=-", "CH2=SD,2002", "CH3=LX,3003", "CH4=-"), form As Form1 = open_form()
            Assert.Empty(connect_lan(form))
            Assert.Equal("PA900 stand-in,0,1.0.0", form.Label_Connect_Info.Text)
            ' An empty slot answers "XX" to CHNL?, which matches no channel type, so its button is
            ' hidden.
            Assert.False(form.RadioButton_CH1.Visible)
            Assert.Equal("CH2: SD, Serial 2002", form.RadioButton_CH2.Text)
            ' The first fitted channel, CH2, is selected.
            Assert.True(form.RadioButton_CH2.Checked)
            Assert.Equal("CH3: LX, Serial 3003", form.RadioButton_CH3.Text)
            Assert.False(form.RadioButton_CH4.Visible)
            Assert.True(form.GroupBox_Channel.Visible)
            Assert.True(form.ButtonSetDateTime.Visible)
            Assert.Equal("DISCONNECT", form.Button_Connect.Text)
            ' All 12 calibration values are read for each fitted channel.
            Assert.True(wait_for(Function() standin.lines().Where(Function(l) l.StartsWith("CAL")).Count() = 24))
        End Using
    End Sub

    <Fact>
    Public Sub lan_connect_with_no_instrument_shows_the_error()
        Using form As Form1 = open_form()
            ' No instrument is listening, so the LAN connect fails.
            assert_error_leaves_disconnected(form, connect_lan(form))
        End Using
    End Sub

    ''' <summary>
    ''' A device at the address that answers every command with "?": the connect fails at its first
    ''' channel reply, and the link that was opened is closed again.
    ''' </summary>
    <Fact>
    Public Sub lan_connect_failing_on_a_reply_closes_the_link()
        ' This listener takes the port the instrument uses, so the form connects to it instead.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 10733)
        listener.Start()
        Try
            Dim device As Task = Task.Run(Sub()
                                              Using link As Net.Sockets.TcpClient = listener.AcceptTcpClient()
                                                  ' The 10 s receive timeout ends the read if the form
                                                  ' never closes the link.
                                                  link.ReceiveTimeout = 10000
                                                  Dim link_reader As New IO.StreamReader(link.GetStream)
                                                  Do While (link_reader.ReadLine() IsNot Nothing)
                                                      ' Every line the form sends is answered with "?" and
                                                      ' LF.
                                                      link.GetStream.Write({63, 10}, 0, 2)
                                                  Loop
                                              End Using
                                          End Sub)
            Using form As Form1 = open_form()
                assert_error_leaves_disconnected(form, connect_lan(form))
                ' ReadLine returns Nothing only once the form closes its end, so the task ending
                ' within 5 s shows the link was closed.
                Assert.True(device.Wait(5000), "the link is still open")
                ' No connection info is left showing after the failure.
                Assert.Equal("", form.Label_Connect_Info.Text)
            End Using
        Finally
            ' Stopping the listener frees port 10733 for the other tests.
            listener.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' USB and GPIB reach the instrument through their libraries' stand-ins when PA900_STANDIN names
    ''' it, and fail as the real libraries do when nothing is attached.
    ''' </summary>
    <Theory>
    <InlineData("USB", "Error: Failed to connect to unit using USB")>
    <InlineData("GPIB", "Error: No GPIB device answers at board 0, address 20")>
    Public Sub usb_and_gpib_connect_through_their_libraries(ByVal interface_name As String, ByVal error_shown As String)
        Using standin As New instrument_standin("CH1=AD,10001", "CH2=-", "CH3=-", "CH4=WX,10004"), form As Form1 = open_form()
            Dim interface_button As RadioButton = If(interface_name = "USB", form.RadioButton_USB, form.RadioButton_GPIB)
            interface_button.Checked = True
            ' PA900_STANDIN is not set yet: the USB library counts no bridge, and the GPIB Device
            ' constructor throws with board 0 and address 20 in its message, which the form shows
            ' after "Error: ".
            Assert.Equal({error_shown}, click(form.Button_Connect))
            Assert.Equal("CONNECT", form.Button_Connect.Text)
            ' Naming the standin's address makes both libraries connect to it over TCP.
            Environment.SetEnvironmentVariable("PA900_STANDIN", "127.0.0.1:10733")
            Try
                Assert.Empty(click(form.Button_Connect))
            Finally
                ' Cleared in Finally so later tests again find no USB or GPIB device.
                Environment.SetEnvironmentVariable("PA900_STANDIN", Nothing)
            End Try
            Assert.Equal("PA900 stand-in,0,1.0.0", form.Label_Connect_Info.Text)
            Assert.Equal("CH1: AD, Serial 10001", form.RadioButton_CH1.Text)
            Assert.True(form.RadioButton_CH1.Checked)
            ' CH2 answers "XX" as an empty slot, so its button is hidden.
            Assert.False(form.RadioButton_CH2.Visible)
            Assert.Equal("CH4: WX, Serial 10004", form.RadioButton_CH4.Text)
            Assert.Equal("DISCONNECT", form.Button_Connect.Text)
            click(form.Button_Connect)
            ' The standin answers only once the form's link has closed, so this reply shows the
            ' disconnect closed it.
            Assert.Equal("PA900 stand-in,0,1.0.0", standin.query("*IDN?"))
        End Using
    End Sub

    ''' <summary>
    ''' Over RS232 each command goes out a character at a time and each reply is read as a line.
    ''' </summary>
    <Fact>
    Public Sub rs232_connect_runs_over_the_serial_line()
        Using standin As New instrument_standin("CH1=-", "CH2=WD,2002", "CH3=-", "CH4=-"), form As Form1 = open_form()
            ' The standin's serial line name is added to the list and selected; RS232 is already
            ' the chosen interface.
            form.RS232PortBox.SelectedIndex = form.RS232PortBox.Items.Add(standin.serial_line())
            Assert.True(form.RadioButton_RS232.Checked)
            Assert.Empty(click(form.Button_Connect))
            Assert.Equal("PA900 stand-in,0,1.0.0", form.Label_Connect_Info.Text)
            Assert.False(form.RadioButton_CH1.Visible)
            Assert.Equal("CH2: WD, Serial 2002", form.RadioButton_CH2.Text)
            Assert.Equal("DISCONNECT", form.Button_Connect.Text)
            click(form.Button_Adjust)
            start_step(form, standin)
            ' Step 1 on channel 2 sends CALZERO,2,0, the volts zero, over the serial line.
            Assert.True(wait_for(Function() standin.lines().Contains("CALZERO,2,0")))
        End Using
    End Sub

    <Fact>
    Public Sub rs232_port_that_cannot_open_shows_the_error()
        Using form As Form1 = open_form()
            ' A port name that does not exist makes opening the serial port fail.
            form.RS232PortBox.SelectedIndex = form.RS232PortBox.Items.Add("/dev/no_such_port")
            Assert.True(form.RadioButton_RS232.Checked)
            assert_error_leaves_disconnected(form, click(form.Button_Connect))
        End Using
    End Sub

    <Fact>
    Public Sub disconnect_and_a_change_of_interface_close_the_link()
        Using standin As New instrument_standin(), form As Form1 = open_form()
            connect_lan(form)
            ' Clicking the button while connected disconnects.
            click(form.Button_Connect)
            Assert.Equal("CONNECT", form.Button_Connect.Text)
            Assert.False(form.GroupBox_Channel.Visible)
            Assert.False(form.ButtonSetDateTime.Visible)
            ' The stand-in serves one connection at a time, so it answers only once the link is closed.
            Assert.Equal("PA900 stand-in,0,1.0.0", standin.query("*IDN?"))
            connect_lan(form)
            ' Choosing another interface while connected drops the LAN link as a disconnect does.
            form.RadioButton_USB.Checked = True
            Assert.Equal("CONNECT", form.Button_Connect.Text)
            Assert.False(form.GroupBox_Channel.Visible)
            Assert.Equal("PA900 stand-in,0,1.0.0", standin.query("*IDN?"))
        End Using
    End Sub

    <Fact>
    Public Sub set_date_and_time_sends_the_computer_clock()
        Using standin As New instrument_standin(), form As Form1 = open_form()
            connect_lan(form)
            ' The clock is read before the click so the date sent can be compared with it.
            Dim today As DateTime = Now
            click(form.ButtonSetDateTime)
            Assert.True(wait_for(Function() standin.lines().Any(Function(l) l.StartsWith("TIME,"))))
            ' The date goes as day, month and year less 2000, with no leading zeros.
            Assert.Contains("DATE," & today.Day & "," & today.Month & "," & (today.Year - 2000), standin.lines())
        End Using
    End Sub

    ''' <summary>
    ''' U, B, K and V count as A channels, T as D current, and an unknown current letter as no channel.
    ''' </summary>
    <Fact>
    Public Sub connect_reads_the_channel_type_letters()
        ' The second letter of CH2, Q, is an unknown current letter, so only CH2 is hidden.
        Using standin As New instrument_standin("CH1=UT,11", "CH2=KQ,22", "CH3=VH,33", "CH4=BX,44"), form As Form1 = open_form()
            connect_lan(form)
            Assert.Equal("CH1: UT, Serial 11", form.RadioButton_CH1.Text)
            Assert.False(form.RadioButton_CH2.Visible)
            Assert.True(form.RadioButton_CH3.Visible)
            Assert.True(form.RadioButton_CH4.Visible)
            ' CH1, an A channel, is selected, so step 1 shows its zero target to four places.
            click(form.Button_Adjust)
            ' A channels show the zero target to four places, other channels to three.
            Assert.Equal("0.0000", form.TextBox_Target_Level.Text)
            go_to_step(form, 2)
            ' Step 2's instructions name the A input terminals.
            Assert.Contains("Apply open circuit to A input terminals", form.TextBox_Level_Connections.Text)
            go_to_step(form, 3)
        End Using
    End Sub
End Class
