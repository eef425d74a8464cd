' A Windows form that connects to an instrument over RS232, TCP, a SLAB_CP2110 USB link or GPIB,
' then adjusts the zero and scale factors of one input channel at a time. Every exchange goes
' through send_command and receive_response, which branch on connection_status, so that field must
' match the link that is actually open. On connect the form reads each channel's type and its
' twelve factors into starting_scaling and present_scaling. A run saves the unit's configuration,
' then steps through cal_steps via setup_adjust_step and Button_Start_Adjustment_Click while
' Timer1_Tick polls readings and changes the factor. The run ends by saving or reverting the
' factors, and the saved configuration is reloaded either way.
Imports System.IO.Ports
Imports System.Net
Imports System.Net.Sockets
Imports NationalInstruments.NI4882
Public Class Form1

    ''' <summary>
    ''' connection_status holds one of these values. While it is NOT_CONNECTED_STATUS, send_command
    ''' sends nothing and receive_response returns an empty string.
    ''' </summary>
    Private Enum connect_state
        NOT_CONNECTED_STATUS = 0
        RS232_CONNECTED_STATUS
        ENET_CONNECTED_STATUS
        USB_CONNECTED_STATUS
        GPIB_CONNECTED_STATUS
    End Enum
    ''' <summary>
    ''' The values index chnl_type_char, so their order must match that array. NO_CHANNEL marks a
    ''' slot whose reply gave no usable type.
    ''' </summary>
    Private Enum channel_type
        NO_CHANNEL = 0
        A_CHANNEL
        S_CHANNEL
        W_CHANNEL
        L_CHANNEL
    End Enum
    ''' <summary>
    ''' The values index current_type_char in the same way. A channel that is still NO_CURRENT after
    ''' parsing is dropped.
    ''' </summary>
    Private Enum channel_current_type
        NO_CURRENT = 0
        H_CURRENT
        D_CURRENT
        X_CURRENT
    End Enum
    ''' <summary>
    ''' Each value before STEPS_COMPLETE indexes the twelve-entry step_* tables and the second index
    ''' of the scaling arrays, in the order a run follows. STEPS_COMPLETE (12) indexes no table; it
    ''' only marks that the run is finished.
    ''' </summary>
    Private Enum cal_steps
        STEP_V_ZERO = 0
        STEP_A_HI_ZERO
        STEP_A_LO_ZERO
        STEP_V_1
        STEP_V_2
        STEP_V_3
        STEP_V_4
        STEP_A_1
        STEP_A_2
        STEP_A_3
        STEP_A_4
        STEP_A_5
        STEPS_COMPLETE
    End Enum
    ''' <summary>
    ''' Chooses what Button_Start_Adjustment_Click does. setup_adjust_step and set_connections_text
    ''' set it together with the button caption so that the two always agree.
    ''' </summary>
    Private Enum adjust_button_uses
        ADJUST_BUTTON_START = 0
        ADJUST_BUTTON_FINISH
        ADJUST_BUTTON_SAVE
    End Enum
    ''' <summary>
    ''' The two-character type code of each channel as read from the CHNL? reply, used only in the
    ''' channel button captions.
    ''' </summary>
    Dim chString() As String = {"", "", "", ""}
    Dim connection_status As connect_state
    Dim enet_socket As TcpClient
    ''' <summary>
    ''' Created on connect when GPIB is chosen and disposed by disconnect.
    ''' </summary>
    Dim gpib_PA900 As Device
    ''' <summary>
    ''' A handle filled by HidUart_Open and passed to every later SLAB_CP2110 call on this link.
    ''' </summary>
    Dim usbdevice As IntPtr
    ''' <summary>
    ''' Arrays declared with (4) have five elements, but only indices 0 to 3, one per channel, are
    ''' used. The same holds for the extra slots in the scaling arrays below.
    ''' </summary>
    Dim chnl_type(4) As channel_type
    ''' <summary>
    ''' Indexed by channel_type. Entry 0 is never compared, because the parsing loop starts at
    ''' A_CHANNEL.
    ''' </summary>
    Dim chnl_type_char() As Char = {"X"c, "A"c, "S"c, "W"c, "L"c}
    Dim current_type(4) As channel_current_type
    ''' <summary>
    ''' Indexed by channel_current_type. Entry 0 is skipped by the parsing loop, which starts at
    ''' H_CURRENT.
    ''' </summary>
    Dim current_type_char() As Char = {"X"c, "H"c, "D"c, "X"c}
    Dim chnl_sernum(4) As String
    ''' <summary>
    ''' The zero-based index of the channel being adjusted; every command sends cal_chnl + 1.
    ''' </summary>
    Dim cal_chnl As Integer
    ''' <summary>
    ''' A .NET numeric format such as "F4", chosen per step and channel by setup_adjust_step and
    ''' used for the reading, the target and the zero offset.
    ''' </summary>
    Dim reading_format_string As String
    ''' <summary>
    ''' Factors read at connect, indexed by channel and then cal_step. They are the baseline for
    ''' abort, for the deviation display and for the auto-adjust limit, and are replaced by
    ''' present_scaling only when the run is saved.
    ''' </summary>
    Dim starting_scaling(4, 12) As Single
    ''' <summary>
    ''' Equal to starting_scaling after connect. The entry for the current step is then refreshed
    ''' from the unit on each timer reading.
    ''' </summary>
    Dim present_scaling(4, 12) As Single
    ''' <summary>
    ''' Set by a save so the channel button shows " - ADJUSTED"; cleared for every channel on
    ''' connect.
    ''' </summary>
    Dim channel_adjusted(4) As Boolean
    ''' <summary>
    ''' True from TEMPSAVECFG until its matching TEMPLOADCFG, so the stored configuration is
    ''' restored at most once per run.
    ''' </summary>
    Dim saved_config As Boolean
    ''' <summary>
    ''' When True, the next timer reading is only displayed and the flag is cleared. It is set when
    ''' a step starts and after each change the timer sends, so that no change is based on the
    ''' reading that directly follows the previous one.
    ''' </summary>
    Dim adjust_delay As Boolean
    ''' <summary>
    ''' The running step, or STEPS_COMPLETE once the last step for the channel has been finished.
    ''' </summary>
    Dim cal_step As cal_steps
    ''' <summary>
    ''' The tables from here to step_adjust_zero are indexed by cal_step and each has twelve
    ''' entries, so adding a step means extending all of them. The first three steps are zero steps:
    ''' the timer zeroes them by itself, and their manual controls are hidden.
    ''' </summary>
    Dim step_is_dc_zero() As Boolean = {True, True, True, False, False, False, False, False, False, False, False, False}
    ''' <summary>
    ''' ARANGE values sent when a step is prepared (start) and when it begins measuring (run). The
    ''' two tables differ only for STEP_A_5.
    ''' </summary>
    Dim step_start_arange() As String = {"0", "0", "1", "0", "0", "0", "0", "0", "0", "0", "0", "0"}
    Dim step_run_arange() As String = {"0", "0", "1", "0", "0", "0", "0", "0", "0", "0", "0", "1"}
    ''' <summary>
    ''' The second FUND argument in setup_adjust_step: 2 for the zero and voltage steps, 3 for the
    ''' current scale steps.
    ''' </summary>
    Dim step_fund() As String = {"2", "2", "2", "2", "2", "2", "2", "3", "3", "3", "3", "3"}
    ''' <summary>
    ''' Sent as INPSCALE,&lt;channel&gt;,0,&lt;value&gt; and
    ''' INPSCALE,&lt;channel&gt;,1,&lt;value&gt; while a step measures. Both inputs are set back to
    ''' 0 whenever a step is prepared or a run ends.
    ''' </summary>
    Dim step_inpscale_v() As String = {"0", "0", "0", "1", "2", "3", "4", "0", "0", "0", "0", "0"}
    Dim step_inpscale_a() As String = {"0", "0", "0", "0", "0", "0", "0", "1", "2", "3", "4", "1"}
    ''' <summary>
    ''' setup_adjust_step takes the _a tables for A_CHANNEL, the _l tables for L_CHANNEL and the
    ''' plain tables for any other type, each split by current type (h, d, x).
    ''' </summary>
    Dim step_rdg_format_h() As String = {"F3", "F4", "F6", "F2", "F2", "F3", "F3", "F3", "F3", "F4", "F4", "F5"}
    Dim step_rdg_format_d() As String = {"F3", "F4", "F6", "F2", "F2", "F3", "F3", "F3", "F3", "F4", "F4", "F5"}
    Dim step_rdg_format_x() As String = {"F3", "F4", "F6", "F2", "F2", "F3", "F3", "F3", "F4", "F5", "F5", "F5"}
    Dim step_rdg_format_ah() As String = {"F4", "F5", "F7", "F3", "F3", "F4", "F4", "F4", "F4", "F5", "F5", "F6"}
    Dim step_rdg_format_ad() As String = {"F4", "F5", "F7", "F3", "F3", "F4", "F4", "F4", "F4", "F5", "F5", "F6"}
    Dim step_rdg_format_ax() As String = {"F4", "F5", "F7", "F3", "F3", "F4", "F4", "F4", "F5", "F6", "F6", "F6"}
    Dim step_rdg_format_lh() As String = {"F5", "F5", "F7", "F4", "F4", "F5", "F5", "F4", "F4", "F5", "F5", "F6"}
    Dim step_rdg_format_ld() As String = {"F5", "F5", "F7", "F4", "F4", "F5", "F5", "F4", "F4", "F5", "F5", "F6"}
    Dim step_rdg_format_lx() As String = {"F5", "F5", "F7", "F4", "F4", "F5", "F5", "F4", "F5", "F6", "F6", "F6"}
    ''' <summary>
    ''' The quantity READ? asks for on each tick; for example, a voltage scale step on channel 1
    ''' sends "READ?,CH1:VOLTS:AC".
    ''' </summary>
    Dim step_rdg_fetch() As String = {"VOLTS:DC", "AMPS:DC", "AMPS:DC", "VOLTS:AC", "VOLTS:AC", "VOLTS:AC", "VOLTS:AC", "AMPS:AC", "AMPS:AC", "AMPS:AC", "AMPS:AC", "AMPS:AC"}
    ''' <summary>
    ''' Targets shown in TextBox_Target_Level when a step is prepared. The l tables are for
    ''' L_CHANNEL and the others for every other type; their levels equal those in the matching
    ''' step_text_* prompts.
    ''' </summary>
    Dim step_init_target_h() As Single = {0, 0, 0, 200, 200, 20, 10, 10, 10, 2, 1, 0.2}
    Dim step_init_target_lh() As Single = {0, 0, 0, 20, 20, 2, 1, 10, 10, 2, 1, 0.2}
    Dim step_init_target_d() As Single = {0, 0, 0, 200, 200, 20, 10, 10, 10, 2, 1, 0.2}
    Dim step_init_target_ld() As Single = {0, 0, 0, 20, 20, 2, 1, 10, 10, 2, 1, 0.2}
    Dim step_init_target_x() As Single = {0, 0, 0, 200, 200, 20, 10, 10, 2, 0.5, 0.1, 0.2}
    Dim step_init_target_lx() As Single = {0, 0, 0, 20, 20, 2, 1, 10, 2, 0.5, 0.1, 0.2}
    ''' <summary>
    ''' The heading that set_connections_text puts ahead of the operator instruction.
    ''' </summary>
    Dim step_text_hdg() As String = {"Voltage DC Zero", "Current (HI) DC Zero", "Current (LO) DC Zero", "Voltage Scale", "Voltage Scale", "Voltage Scale", "Voltage Scale",
        "Current (HI) Scale", "Current (HI) Scale", "Current (HI) Scale", "Current (HI) Scale", "Current (LO) Scale"}
    ''' <summary>
    ''' Operator instructions per step. set_connections_text picks the l tables for L_CHANNEL and
    ''' the others for any other type, then splits them by current type.
    ''' </summary>
    Dim step_text_h() As String = {"Apply short circuit to V input terminals", "Apply open circuit to A input terminals", "Apply open circuit to A input terminals",
        "Apply 200Vrms at desired frequency to V input terminals", "Apply 200Vrms at desired frequency to V input terminals", "Apply 20Vrms at desired frequency to V input terminals",
        "Apply 10Vrms at desired frequency to V input terminals", "Apply 10Arms at desired frequency to A input terminals", "Apply 10Arms at desired frequency to A input terminals",
        "Apply 2Arms at desired frequency to A input terminals", "Apply 1Arms at desired frequency to A input terminals", "Apply 0.2Arms at desired frequency to A input terminals"}
    Dim step_text_lh() As String = {"Apply short circuit to V input terminals", "Apply open circuit to A input terminals", "Apply open circuit to A input terminals",
        "Apply 20Vrms at desired frequency to V input terminals", "Apply 20Vrms at desired frequency to V input terminals", "Apply 2Vrms at desired frequency to V input terminals",
        "Apply 1Vrms at desired frequency to V input terminals", "Apply 10Arms at desired frequency to A input terminals", "Apply 10Arms at desired frequency to A input terminals",
        "Apply 2Arms at desired frequency to A input terminals", "Apply 1Arms at desired frequency to A input terminals", "Apply 0.2Arms at desired frequency to A input terminals"}
    Dim step_text_d() As String = {"Apply short circuit to V input terminals", "Apply open circuit to A input terminals", "Apply open circuit to A input terminals",
        "Apply 200Vrms at desired frequency to V input terminals", "Apply 200Vrms at desired frequency to V input terminals", "Apply 20Vrms at desired frequency to V input terminals",
        "Apply 10Vrms at desired frequency to V input terminals", "Apply 10Arms at desired frequency to A input terminals", "Apply 10Arms at desired frequency to A input terminals",
        "Apply 2Arms at desired frequency to A input terminals", "Apply 1Arms at desired frequency to A input terminals", "Apply 0.2Arms at desired frequency to A input terminals"}
    Dim step_text_ld() As String = {"Apply short circuit to V input terminals", "Apply open circuit to A input terminals", "Apply open circuit to A input terminals",
        "Apply 20Vrms at desired frequency to V input terminals", "Apply 20Vrms at desired frequency to V input terminals", "Apply 2Vrms at desired frequency to V input terminals",
        "Apply 1Vrms at desired frequency to V input terminals", "Apply 10Arms at desired frequency to A input terminals", "Apply 10Arms at desired frequency to A input terminals",
        "Apply 2Arms at desired frequency to A input terminals", "Apply 1Arms at desired frequency to A input terminals", "Apply 0.2Arms at desired frequency to A input terminals"}
    Dim step_text_x() As String = {"Apply short circuit to V input terminals", "Apply short circuit to A input terminals", "Apply short circuit to A input terminals",
        "Apply 200Vrms at desired frequency to V input terminals", "Apply 200Vrms at desired frequency to V input terminals", "Apply 20Vrms at desired frequency to V input terminals",
        "Apply 10Vrms at desired frequency to V input terminals", "Apply 10Vrms at desired frequency to A input terminals", "Apply 2Vrms at desired frequency to A input terminals",
        "Apply 0.5Vrms at desired frequency to A input terminals", "Apply 0.1Vrms at desired frequency to A input terminals", "Apply 0.2Vrms at desired frequency to A input terminals"}
    Dim step_text_lx() As String = {"Apply short circuit to V input terminals", "Apply short circuit to A input terminals", "Apply short circuit to A input terminals",
        "Apply 20Vrms at desired frequency to V input terminals", "Apply 20Vrms at desired frequency to V input terminals", "Apply 2Vrms at desired frequency to V input terminals",
        "Apply 1Vrms at desired frequency to V input terminals", "Apply 10Vrms at desired frequency to A input terminals", "Apply 2Vrms at desired frequency to A input terminals",
        "Apply 0.5Vrms at desired frequency to A input terminals", "Apply 0.1Vrms at desired frequency to A input terminals", "Apply 0.2Vrms at desired frequency to A input terminals"}
    ''' <summary>
    ''' The command name per step. A query appends "?" and the step_adjust_scale arguments; a change
    ''' appends the arguments plus a multiplier. For example, STEP_V_2 on channel 1 queries
    ''' "CALSCALE?,1,0,2", and a coarse step up sends "CALSCALE,1,0,2,1.001".
    ''' </summary>
    Dim step_adjust_cmd() As String = {"CALZERO", "CALZERO", "CALZERO", "CALSCALE", "CALSCALE", "CALSCALE", "CALSCALE", "CALSCALE", "CALSCALE", "CALSCALE", "CALSCALE", "CALASCALE"}
    Dim step_adjust_scale() As String = {",0,0", ",1,0", ",1,1", ",0,1", ",0,2", ",0,3", ",0,4", ",1,1", ",1,2", ",1,3", ",1,4", ""}
    ''' <summary>
    ''' Arguments of the zeroing command the timer sends in the three zero steps. "CALZERO,1,1"
    ''' serves both current zeros on channel 1, while their queries use ",1,0" and ",1,1" to tell
    ''' them apart.
    ''' </summary>
    Dim step_adjust_zero() As String = {",0", ",1", ",1", "", "", "", "", "", "", "", "", ""}
    ''' <summary>
    ''' True while a run is active, which turns Button_Adjust into an abort button.
    ''' </summary>
    Dim channel_button_is_abort As Boolean
    ''' <summary>
    ''' Button_Adjust shows this caption or the abort caption, following channel_button_is_abort.
    ''' </summary>
    Dim channel_button_start_text As String = "START" & vbNewLine & "ADJUSTMENTS" & vbNewLine & "OF SELECTED" & vbNewLine & "CHANNEL"
    Dim channel_button_abort_text As String = "ABORT" & vbNewLine & "ADJUSTMENTS"
    Dim adjust_button_use As adjust_button_uses

    ''' <summary>
    ''' Puts the form in the not-connected state: it lists the serial ports, preselects a port and a
    ''' baud entry, and hides the channel, adjustment and date/time controls until a link is open.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = Me.Text & " v1.0.2"

        'Fill the Virtual COM port name list
        For Each port_name As String In SerialPort.GetPortNames()
            RS232PortBox.Items.Add(port_name)
        Next
        If (RS232PortBox.Items.Count > 0) Then
            RS232PortBox.SelectedIndex = 0
        End If
        ' Setting these selections raises their SelectedIndexChanged handlers, which call
        ' disconnect and check the RS232 option. Nothing is connected yet, so that only resets the
        ' display.
        RS232BaudBox.SelectedIndex = 3
        RadioButton_LAN.Select()
        Button_Connect.Text = "CONNECT"
        Label_Connect_Info.Text = ""
        connection_status = connect_state.NOT_CONNECTED_STATUS
        saved_config = False
        GroupBox_Channel.Visible = False
        GroupBox_Adjustment.Visible = False
        ButtonSetDateTime.Visible = False
    End Sub

    ''' <summary>
    ''' Closes whichever link connection_status names and returns the form to the not-connected
    ''' state. It sends no commands, so reverting a running adjustment is left to the caller, as
    ''' Button_Connect_Click does. It does not stop Timer1; Timer1_Tick stops itself once the status
    ''' is not connected. With NOT_CONNECTED_STATUS nothing is closed, so repeated calls only reset
    ''' the controls.
    ''' </summary>
    Private Sub disconnect()
        If (connection_status = connect_state.RS232_CONNECTED_STATUS) Then
            SerialPort1.Close()
        ElseIf (connection_status = connect_state.ENET_CONNECTED_STATUS) Then
            enet_socket.Close()
        ElseIf (connection_status = connect_state.USB_CONNECTED_STATUS) Then
            SLAB_CP2110.HidUart_Close(usbdevice)
        ElseIf (connection_status = connect_state.GPIB_CONNECTED_STATUS) Then
            If (Not gpib_PA900 Is Nothing) Then
                gpib_PA900.Dispose()
            End If
        End If
        connection_status = connect_state.NOT_CONNECTED_STATUS
        Button_Connect.Text = "CONNECT"
        Label_Connect_Info.Text = ""
        GroupBox_Channel.Visible = False
        GroupBox_Adjustment.Visible = False
        ButtonSetDateTime.Visible = False
    End Sub

    ''' <summary>
    ''' Sends one command ending in a line feed over the open link; an empty string sends nothing.
    ''' Any exception shows a message box and disconnects instead of reaching the caller, so later
    ''' commands in the same handler are silently not sent.
    ''' </summary>
    Private Sub send_command(ByVal cmd_string As String)
        Dim maxsize As Integer = cmd_string.Length
        Dim cmdcounter As Integer
        Dim send_data As Byte()
        If (maxsize = 0) Then
            Return
        End If
        Try
            If (connection_status = connect_state.RS232_CONNECTED_STATUS) Then
                ' RS232 writes one character at a time, then writes the LF byte (10) directly to
                ' the base stream.
                For cmdcounter = 0 To maxsize - 1 Step 1
                    SerialPort1.Write(cmd_string, cmdcounter, 1)
                Next cmdcounter
                SerialPort1.BaseStream.WriteByte(10)
            ElseIf (connection_status = connect_state.ENET_CONNECTED_STATUS) Then
                send_data = System.Text.Encoding.ASCII.GetBytes(cmd_string & vbLf)
                ' ASCII encoding yields one byte per character, with non-ASCII characters becoming
                ' '?'. So maxsize + 1 bytes cover the command plus its LF; the same count is used
                ' for the USB write.
                enet_socket.GetStream.Write(send_data, 0, maxsize + 1)
            ElseIf (connection_status = connect_state.USB_CONNECTED_STATUS) Then
                Dim write_count As Integer
                send_data = System.Text.Encoding.ASCII.GetBytes(cmd_string & vbLf)
                SLAB_CP2110.HidUart_Write(usbdevice, send_data, CUInt(maxsize + 1), write_count)
            ElseIf (connection_status = connect_state.GPIB_CONNECTED_STATUS) Then
                If (cmd_string.Length <> 0) Then
                    ' A GPIB write error gets the same handling as the outer Catch: a message box,
                    ' then disconnect.
                    Try
                        gpib_PA900.Write(cmd_string & vbLf)
                    Catch Ex As Exception
                        MessageBox.Show(Ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        disconnect()
                    End Try
                End If
            End If
        Catch Ex As Exception
            MessageBox.Show(Ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' Reads one reply line from the open link and returns it without trailing characters. On an
    ''' exception it shows a message, disconnects and returns Nothing. Callers that parse the result
    ''' then throw, and the Catch blocks in Button_Connect_Click and Timer1_Tick handle that.
    ''' </summary>
    Private Function receive_response() As String
        Dim receive_data As String = ""
        Dim response_data As String = Nothing
        Dim enet_stream_reader As IO.StreamReader
        Try
            If (connection_status = connect_state.RS232_CONNECTED_STATUS) Then
                ' ReadLine waits for the port's NewLine, which defaults to LF, and throws a
                ' TimeoutException after the 100 ms ReadTimeout set on connect.
                receive_data = SerialPort1.ReadLine()
            ElseIf (connection_status = connect_state.ENET_CONNECTED_STATUS) Then
                ' A new StreamReader wraps the network stream on each call. ReadLine blocks until
                ' a line arrives or the 1000 ms ReceiveTimeout set on connect ends the read with
                ' an exception.
                enet_stream_reader = New System.IO.StreamReader(enet_socket.GetStream)
                receive_data = enet_stream_reader.ReadLine
            ElseIf (connection_status = connect_state.USB_CONNECTED_STATUS) Then
                Dim read_timer As Stopwatch
                read_timer = Stopwatch.StartNew()
                Dim completed As Boolean = False
                ' Polls until a LF arrives or 2000 ms pass. From each read, only the bytes before
                ' its first LF are appended, and a read without a LF is appended whole; for
                ' example, reads of "1.00" and "02" plus LF give "1.0002".
                Do While (Not completed)
                    Dim usbinbuffer(1024) As Byte
                    Dim inbyte_count As Integer
                    Dim scanbyte_count As Integer
                    scanbyte_count = 0
                    inbyte_count = 0
                    SLAB_CP2110.HidUart_Read(usbdevice, usbinbuffer, 1024, inbyte_count)
                    While (inbyte_count <> 0)
                        If (usbinbuffer(scanbyte_count) = &HA) Then
                            completed = True
                            Exit While
                        End If
                        scanbyte_count = scanbyte_count + 1
                        inbyte_count = inbyte_count - 1
                    End While
                    receive_data = receive_data & System.Text.Encoding.ASCII.GetString(usbinbuffer, 0, scanbyte_count)
                    ' On timeout, Exit Try skips the trimming below, so the function returns
                    ' Nothing with no message and without disconnecting.
                    If (read_timer.ElapsedMilliseconds > 2000) Then
                        read_timer.Stop()
                        Exit Try
                    End If
                Loop
            ElseIf (connection_status = connect_state.GPIB_CONNECTED_STATUS) Then
                ' Reads up to 20000 bytes as one string.
                receive_data = gpib_PA900.ReadString(20000)
            End If
            ' Strips any mix of trailing LF, CR and space characters; an empty reply stays an
            ' empty string.
            response_data = receive_data.TrimEnd(vbLf, vbCr, " ")
        Catch Ex As Exception
            MessageBox.Show(Ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            disconnect()
        End Try
        Return response_data
    End Function
    ''' <summary>
    ''' CheckedChanged fires both for the option being cleared and for the one being set. Switching
    ''' between these interfaces therefore disconnects, twice, and a second disconnect only resets
    ''' the display.
    ''' </summary>
    Private Sub RadioButton_RS232_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_RS232.CheckedChanged
        disconnect()
    End Sub

    Private Sub RadioButton_LAN_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_LAN.CheckedChanged
        disconnect()
    End Sub

    Private Sub RadioButton_USB_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_USB.CheckedChanged
        disconnect()
    End Sub

    ''' <summary>
    ''' Shows one radio button per detected channel with its type code and serial number, for
    ''' example "CH2: AH, Serial 1234 - ADJUSTED" after a save, and hides the buttons of empty
    ''' slots. It runs after connect and after each save.
    ''' </summary>
    Private Sub setup_channel_buttons()
        If (chnl_type(0) <> channel_type.NO_CHANNEL) Then
            RadioButton_CH1.Text = "CH1: " & chString(0) & ", Serial " & chnl_sernum(0)
            If (channel_adjusted(0)) Then
                RadioButton_CH1.Text &= " - ADJUSTED"
            End If
            RadioButton_CH1.Visible = True
        Else
            RadioButton_CH1.Visible = False
        End If
        If (chnl_type(1) <> channel_type.NO_CHANNEL) Then
            RadioButton_CH2.Text = "CH2: " & chString(1) & ", Serial " & chnl_sernum(1)
            If (channel_adjusted(1)) Then
                RadioButton_CH2.Text &= " - ADJUSTED"
            End If
            RadioButton_CH2.Visible = True
        Else
            RadioButton_CH2.Visible = False
        End If
        If (chnl_type(2) <> channel_type.NO_CHANNEL) Then
            RadioButton_CH3.Text = "CH3: " & chString(2) & ", Serial " & chnl_sernum(2)
            If (channel_adjusted(2)) Then
                RadioButton_CH3.Text &= " - ADJUSTED"
            End If
            RadioButton_CH3.Visible = True
        Else
            RadioButton_CH3.Visible = False
        End If
        If (chnl_type(3) <> channel_type.NO_CHANNEL) Then
            RadioButton_CH4.Text = "CH4: " & chString(3) & ", Serial " & chnl_sernum(3)
            If (channel_adjusted(3)) Then
                RadioButton_CH4.Text &= " - ADJUSTED"
            End If
            RadioButton_CH4.Visible = True
        Else
            RadioButton_CH4.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Toggles the connection. When disconnected, it opens the chosen link, identifies the unit,
    ''' and reads every channel's type and factors. When connected, it first undoes any running
    ''' adjustment on the unit and then closes the link. The wait cursor covers the whole exchange.
    ''' </summary>
    Private Sub Button_Connect_Click(sender As Object, e As EventArgs) Handles Button_Connect.Click
        Dim numvids As Integer
        Dim curCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        If (connection_status = connect_state.NOT_CONNECTED_STATUS) Then
            'Connect to unit if disconnected
            Try
                If (RadioButton_RS232.Checked) Then
                    'Set up to connect using RS232
                    connection_status = connect_state.RS232_CONNECTED_STATUS
                    ' The baud text is parsed up to the word "baud": for "115200 baud", InStr
                    ' gives 8, Mid takes 7 characters ("115200 "), and Integer.Parse accepts the
                    ' trailing space. The status is set before Open, so if Open fails, the Catch
                    ' still closes the port through disconnect.
                    SerialPort1.BaudRate = Integer.Parse(Mid(RS232BaudBox.SelectedItem, 1, InStr(RS232BaudBox.SelectedItem, "baud") - 1))
                    SerialPort1.PortName = RS232PortBox.SelectedItem
                    SerialPort1.Handshake = Handshake.RequestToSend
                    ' These 100 ms timeouts bound every later ReadLine and Write on this link.
                    SerialPort1.ReadTimeout = 100
                    SerialPort1.WriteTimeout = 100
                    SerialPort1.DtrEnable = True
                    SerialPort1.Open()
                    Button_Connect.Text = "DISCONNECT"
                ElseIf (RadioButton_LAN.Checked) Then
                    enet_socket = New System.Net.Sockets.TcpClient()
                    ' The status is set only after Connect succeeds, so a refused connection
                    ' leaves the form not connected.
                    enet_socket.Connect(System.Net.IPAddress.Parse(EnetIPAddrBox.Text), 10733)
                    enet_socket.ReceiveTimeout = 1000
                    Button_Connect.Text = "DISCONNECT"
                    connection_status = connect_state.ENET_CONNECTED_STATUS
                ElseIf (RadioButton_USB.Checked) Then
                    ' Counts devices that match the two ID values and opens the first one (index
                    ' 0). The link is then set to 115200 baud, 8 data bits, no parity and RTS/CTS
                    ' flow control.
                    SLAB_CP2110.HidUart_GetNumDevices(numvids, &H10C4, &H8835)
                    If (numvids > 0) And (SLAB_CP2110.HidUart_Open(usbdevice, 0, &H10C4, &H8835) = HID_UART_STATUS.HID_UART_SUCCESS) Then
                        SLAB_CP2110.HidUart_SetUartConfig(usbdevice, 115200, UART_DATA_BITS.HID_UART_EIGHT_DATA_BITS, UART_PARITY.HID_UART_NO_PARITY,
                                              UART_STOP_BITS.HID_UART_SHORT_STOP_BIT, UART_FLOW_CONTROL.HID_UART_RTS_CTS_FLOW_CONTROL)
                        SLAB_CP2110.HidUart_SetTimeouts(usbdevice, 0, 1000)
                        connection_status = connect_state.USB_CONNECTED_STATUS
                        Button_Connect.Text = "DISCONNECT"
                    Else
                        MessageBox.Show("Failed to connect to unit using USB", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                ElseIf (RadioButton_GPIB.Checked) Then
                    Try
                        ' Uses board 0 and the primary address from the numeric box. A failure is
                        ' reported here and leaves the status not connected, so the configuration
                        ' reads below are skipped.
                        gpib_PA900 = New Device(0, Convert.ToByte(NumericUpDownGPIBAddr.Value))
                        connection_status = connect_state.GPIB_CONNECTED_STATUS
                        Button_Connect.Text = "DISCONNECT"
                    Catch Ex As Exception
                        MessageBox.Show(Ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End Try
                End If
                ' Runs only if a link was opened. Every reply below goes through receive_response,
                ' and any failure to parse one lands in the Catch, which disconnects.
                If (connection_status <> connect_state.NOT_CONNECTED_STATUS) Then
                    Dim con_check As String
                    Dim con_check_index As Integer
                    Dim scale_v As Single
                    Dim ch_index As Integer
                    Dim cmd_index As Integer
                    send_command("*IDN?")
                    Label_Connect_Info.Text = receive_response()
                    'Get configuration of PA900
                    For ch_index = 0 To 3 Step 1
                        ' Each slot starts empty and not adjusted, so a channel whose reply does
                        ' not parse stays hidden.
                        chnl_type(ch_index) = channel_type.NO_CHANNEL
                        current_type(ch_index) = channel_current_type.NO_CURRENT
                        channel_adjusted(ch_index) = False
                        send_command("CHNL?," & (ch_index + 1).ToString)
                        con_check = receive_response()
                        ' The first reply character gives the type. 'A', 'S', 'W' and 'L' map by
                        ' their position in chnl_type_char. 'U', 'B', 'K' and 'V' are caught on
                        ' the first pass and treated as A_CHANNEL. Any other character leaves
                        ' NO_CHANNEL.
                        For con_check_index = channel_type.A_CHANNEL To channel_type.L_CHANNEL Step 1
                            If (con_check(0) = chnl_type_char(con_check_index)) Then
                                chnl_type(ch_index) = con_check_index
                                Exit For
                            ElseIf ((con_check(0) = "U"c) Or (con_check(0) = "B"c) Or (con_check(0) = "K"c) Or (con_check(0) = "V"c)) Then
                                chnl_type(ch_index) = channel_type.A_CHANNEL
                                Exit For
                            End If
                        Next
                        ' The second character gives the current type. 'H', 'D' and 'X' map by
                        ' position, and 'T' is caught on the first pass and treated as D_CURRENT.
                        ' Without a match, the whole channel is dropped just below.
                        For con_check_index = channel_current_type.H_CURRENT To channel_current_type.X_CURRENT Step 1
                            If (con_check(1) = current_type_char(con_check_index)) Then
                                current_type(ch_index) = con_check_index
                                Exit For
                            ElseIf (con_check(1) = "T"c) Then
                                current_type(ch_index) = channel_current_type.D_CURRENT
                                Exit For
                            End If
                        Next
                        If (current_type(ch_index) = channel_current_type.NO_CURRENT) Then
                            chnl_type(ch_index) = channel_type.NO_CHANNEL
                        End If
                        If (chnl_type(ch_index) <> channel_type.NO_CHANNEL) Then
                            ' For example, the reply "AH,1234" gives the label "AH" and the serial
                            ' "1234"; the third character is skipped.
                            chString(ch_index) = con_check.Substring(0, 2)
                            chnl_sernum(ch_index) = con_check.Substring(3)
                            ' Reads the factors for all twelve steps, whatever the current type,
                            ' into both arrays, so the deviation shown for every step starts at
                            ' zero. STEP_A_3 on channel 1, for example, queries "CALSCALE?,1,1,3".
                            For cmd_index = cal_steps.STEP_V_ZERO To cal_steps.STEP_A_5 Step 1
                                send_command(step_adjust_cmd(cmd_index) & "?," & (ch_index + 1).ToString & step_adjust_scale(cmd_index))
                                ' Replies are parsed with the invariant culture, so a decimal
                                ' point is expected whatever the PC's regional settings.
                                scale_v = Single.Parse(receive_response(), Globalization.CultureInfo.InvariantCulture)
                                starting_scaling(ch_index, cmd_index) = scale_v
                                present_scaling(ch_index, cmd_index) = scale_v
                            Next
                        End If
                    Next
                    setup_channel_buttons()
                    ' Checks the first channel that is present, so Button_Adjust starts with that
                    ' channel selected.
                    If (chnl_type(0) <> channel_type.NO_CHANNEL) Then
                        RadioButton_CH1.Checked = True
                    ElseIf (chnl_type(1) <> channel_type.NO_CHANNEL) Then
                        RadioButton_CH2.Checked = True
                    ElseIf (chnl_type(2) <> channel_type.NO_CHANNEL) Then
                        RadioButton_CH3.Checked = True
                    ElseIf (chnl_type(3) <> channel_type.NO_CHANNEL) Then
                        RadioButton_CH4.Checked = True
                    End If
                    Button_Adjust.Text = channel_button_start_text
                    channel_button_is_abort = False
                    GroupBox_Channel.Visible = True
                    ButtonSetDateTime.Visible = True
                End If
            Catch Ex As Exception
                MessageBox.Show(Ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' Whatever link was opened is closed again, so that the next CONNECT can open it.
                disconnect()
            End Try
        Else
            'Disconnect from unit if connected
            Timer1.Stop()
            ' If an adjustment is running, the unit reverts that channel's factors, both input
            ' scales are reset to 0, and the saved configuration is reloaded before the link
            ' closes. present_scaling is left as it is, because the next connect reads it again.
            If (GroupBox_Adjustment.Visible) Then
                send_command("CALREVERT," & (cal_chnl + 1).ToString)
                send_command("INPSCALE," & (cal_chnl + 1).ToString & ",0,0")
                send_command("INPSCALE," & (cal_chnl + 1).ToString & ",1,0")
                If (saved_config) Then
                    saved_config = False
                    send_command("TEMPLOADCFG")
                End If
                GroupBox_Adjustment.Visible = False
                channel_button_is_abort = False
                Button_Adjust.Text = channel_button_start_text
            End If
            GroupBox_Channel.Visible = False
            disconnect()
        End If
        Cursor.Current = curCursor
    End Sub

    ''' <summary>
    ''' Editing the address disconnects and selects LAN, so the next CONNECT uses the new address.
    ''' </summary>
    Private Sub EnetIPAddrBox_TextChanged(sender As Object, e As EventArgs) Handles EnetIPAddrBox.TextChanged
        disconnect()
        RadioButton_LAN.Checked = True
    End Sub

    ''' <summary>
    ''' Any change to the serial settings likewise drops the link and selects RS232.
    ''' </summary>
    Private Sub RS232PortBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RS232PortBox.SelectedIndexChanged
        disconnect()
        RadioButton_RS232.Checked = True
    End Sub

    Private Sub RS232BaudBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RS232BaudBox.SelectedIndexChanged
        disconnect()
        RadioButton_RS232.Checked = True
    End Sub
    ''' <summary>
    ''' Shows how far the current step's factor has moved since the run started. Zero steps show
    ''' starting minus present in the step's reading format; scale steps show starting/present - 1
    ''' as a percentage, so starting 1.0 and present 0.999 display about 0.100%. A present value of
    ''' 0 gives infinity, not an exception, since these are Single values. reading_format_string
    ''' must already be set by setup_adjust_step.
    ''' </summary>
    Private Sub set_adjustment_text()
        If (step_is_dc_zero(cal_step) = True) Then
            TextBox_Adjustment.Text = (starting_scaling(cal_chnl, cal_step) - present_scaling(cal_chnl, cal_step)).ToString(reading_format_string)
        Else
            TextBox_Adjustment.Text = ((starting_scaling(cal_chnl, cal_step) / present_scaling(cal_chnl, cal_step)) - 1).ToString("P3")
        End If
    End Sub
    ''' <summary>
    ''' Builds the instruction text for the current step and sets the step button's role from the
    ''' visibility of GroupBox_Adjustment_Control. Callers hide the group first to get START, or
    ''' show it first to get FINISH. Steps are numbered cal_step + 1, so an H_CURRENT channel, which
    ''' skips STEP_A_LO_ZERO, jumps from step 2 to step 4.
    ''' </summary>
    Private Sub set_connections_text()
        TextBox_Level_Connections.Text = "Adjustment Step " & (cal_step + 1).ToString & " Channel " & (cal_chnl + 1).ToString & " "
        TextBox_Level_Connections.Text &= step_text_hdg(cal_step)
        TextBox_Level_Connections.Text &= vbNewLine & vbNewLine
        ' L_CHANNEL uses the l texts and every other type the plain ones. D_CURRENT and any
        ' current type other than X or H fall to the _d texts.
        If (chnl_type(cal_chnl) = channel_type.L_CHANNEL) Then
            If (current_type(cal_chnl) = channel_current_type.X_CURRENT) Then
                TextBox_Level_Connections.Text &= step_text_lx(cal_step)
            ElseIf (current_type(cal_chnl) = channel_current_type.H_CURRENT) Then
                TextBox_Level_Connections.Text &= step_text_lh(cal_step)
            Else
                TextBox_Level_Connections.Text &= step_text_ld(cal_step)
            End If
        Else
            If (current_type(cal_chnl) = channel_current_type.X_CURRENT) Then
                TextBox_Level_Connections.Text &= step_text_x(cal_step)
            ElseIf (current_type(cal_chnl) = channel_current_type.H_CURRENT) Then
                TextBox_Level_Connections.Text &= step_text_h(cal_step)
            Else
                TextBox_Level_Connections.Text &= step_text_d(cal_step)
            End If
        End If
        If (GroupBox_Adjustment_Control.Visible) Then
            adjust_button_use = adjust_button_uses.ADJUST_BUTTON_FINISH
            Button_Start_Adjustment.Text = "FINISH" & vbNewLine & "ADJUSTMENT" & vbNewLine & "STEP"
            TextBox_Level_Connections.Text &= vbNewLine & "Press FINISH ADJUSTMENT STEP when finished"
        Else
            adjust_button_use = adjust_button_uses.ADJUST_BUTTON_START
            Button_Start_Adjustment.Text = "START" & vbNewLine & "ADJUSTMENT" & vbNewLine & "STEP"
            TextBox_Level_Connections.Text &= vbNewLine & "Press START ADJUSTMENT STEP when ready"
        End If
    End Sub

    ''' <summary>
    ''' Prepares the unit and the display for cal_step, or switches the step button to SAVE once
    ''' STEPS_COMPLETE is reached. It stops polling and hides the adjustment controls, so a step
    ''' measures nothing until Button_Start_Adjustment_Click starts it.
    ''' </summary>
    Private Sub setup_adjust_step()
        Timer1.Stop()
        GroupBox_Adjustment_Control.Visible = False
        If (cal_step = cal_steps.STEPS_COMPLETE) Then
            TextBox_Level_Connections.Text = "Adjustments Completed" & vbNewLine & "For Channel " & (cal_chnl + 1).ToString & vbNewLine & vbNewLine & "Press SAVE ADJUSTMENTS"
            adjust_button_use = adjust_button_uses.ADJUST_BUTTON_SAVE
            Button_Start_Adjustment.Text = "SAVE" & vbNewLine & "ADJUSTMENTS"
        Else
            ' The configuration built here is stored with SAVECONFIG. The configuration in effect
            ' before the run was kept by TEMPSAVECFG in Button_Adjust_Click, and TEMPLOADCFG
            ' restores it at the end.
            send_command("EDITCONFIG")
            ' 1 << cal_chnl is a bitmask with only the adjusted channel set; channel 3 (cal_chnl
            ' 2) gives 4.
            send_command("MODE,0;CHANNELS,1," & (1 << cal_chnl).ToString & ";VSCALE," & (cal_chnl + 1).ToString & ",0;ASCALE," & (cal_chnl + 1).ToString & ",0")
            send_command("ARANGE," & ((cal_chnl + 1).ToString & "," & step_start_arange(cal_step)))
            send_command("PERIOD,1,2;FUND,1," & step_fund(cal_step) & ",600;BANDWIDTH,1,0;HARMS,1,100;COUPLE,1,0;RESPONSE,1,0;DIGITS,1,5")
            send_command("SAVECONFIG")
            ' Both input scales return to 0 between steps. The START branch of
            ' Button_Start_Adjustment_Click then sends the step's own values.
            send_command("INPSCALE," & (cal_chnl + 1).ToString & ",0,0")
            send_command("INPSCALE," & (cal_chnl + 1).ToString & ",1,0")
            ' The format depends on the channel type and the current type. The target depends on
            ' the current type and on whether the channel is L_CHANNEL, so A_CHANNEL uses the same
            ' targets as S and W. For example, an L_CHANNEL with H_CURRENT at STEP_V_3 gets "F5"
            ' and a target of 2, shown as "2.00000".
            If (current_type(cal_chnl) = channel_current_type.X_CURRENT) Then
                If (chnl_type(cal_chnl) = channel_type.A_CHANNEL) Then
                    reading_format_string = step_rdg_format_ax(cal_step)
                ElseIf (chnl_type(cal_chnl) = channel_type.L_CHANNEL) Then
                    reading_format_string = step_rdg_format_lx(cal_step)
                Else
                    reading_format_string = step_rdg_format_x(cal_step)
                End If
                If (chnl_type(cal_chnl) = channel_type.L_CHANNEL) Then
                    TextBox_Target_Level.Text = step_init_target_lx(cal_step).ToString(reading_format_string)
                Else
                    TextBox_Target_Level.Text = step_init_target_x(cal_step).ToString(reading_format_string)
                End If
            ElseIf (current_type(cal_chnl) = channel_current_type.H_CURRENT) Then
                If (chnl_type(cal_chnl) = channel_type.A_CHANNEL) Then
                    reading_format_string = step_rdg_format_ah(cal_step)
                ElseIf (chnl_type(cal_chnl) = channel_type.L_CHANNEL) Then
                    reading_format_string = step_rdg_format_lh(cal_step)
                Else
                    reading_format_string = step_rdg_format_h(cal_step)
                End If
                If (chnl_type(cal_chnl) = channel_type.L_CHANNEL) Then
                    TextBox_Target_Level.Text = step_init_target_lh(cal_step).ToString(reading_format_string)
                Else
                    TextBox_Target_Level.Text = step_init_target_h(cal_step).ToString(reading_format_string)
                End If
            Else
                If (chnl_type(cal_chnl) = channel_type.A_CHANNEL) Then
                    reading_format_string = step_rdg_format_ad(cal_step)
                ElseIf (chnl_type(cal_chnl) = channel_type.L_CHANNEL) Then
                    reading_format_string = step_rdg_format_ld(cal_step)
                Else
                    reading_format_string = step_rdg_format_d(cal_step)
                End If
                If (chnl_type(cal_chnl) = channel_type.L_CHANNEL) Then
                    TextBox_Target_Level.Text = step_init_target_ld(cal_step).ToString(reading_format_string)
                Else
                    TextBox_Target_Level.Text = step_init_target_d(cal_step).ToString(reading_format_string)
                End If
            End If
            set_connections_text()
            set_adjustment_text()
        End If
    End Sub
    ''' <summary>
    ''' Starts a run on the selected channel, or aborts the running one. Starting saves the unit's
    ''' configuration with TEMPSAVECFG and begins at STEP_V_ZERO. Aborting restores present_scaling
    ''' from starting_scaling, resets both input scales, has the unit revert the channel with
    ''' CALREVERT, and reloads the saved configuration.
    ''' </summary>
    Private Sub Button_Adjust_Click(sender As Object, e As EventArgs) Handles Button_Adjust.Click
        If (channel_button_is_abort) Then
            Dim cmd_index As Integer
            For cmd_index = cal_steps.STEP_V_ZERO To cal_steps.STEP_A_5 Step 1
                present_scaling(cal_chnl, cmd_index) = starting_scaling(cal_chnl, cmd_index)
            Next
            send_command("INPSCALE," & (cal_chnl + 1).ToString & ",0,0")
            send_command("INPSCALE," & (cal_chnl + 1).ToString & ",1,0")
            send_command("CALREVERT," & (cal_chnl + 1).ToString)
            If (saved_config) Then
                saved_config = False
                send_command("TEMPLOADCFG")
            End If
            GroupBox_Adjustment.Visible = False
            Timer1.Stop()
            channel_button_is_abort = False
            Button_Adjust.Text = channel_button_start_text
        Else
            channel_button_is_abort = True
            Button_Adjust.Text = channel_button_abort_text
            ' Defaults to channel 1 when none of CH2 to CH4 is checked.
            cal_chnl = 0
            If (RadioButton_CH2.Checked) Then
                cal_chnl = 1
            ElseIf (RadioButton_CH3.Checked) Then
                cal_chnl = 2
            ElseIf (RadioButton_CH4.Checked) Then
                cal_chnl = 3
            End If
            send_command("TEMPSAVECFG")
            saved_config = True
            GroupBox_Adjustment.Visible = True
            cal_step = cal_steps.STEP_V_ZERO
            setup_adjust_step()
        End If
    End Sub

    ''' <summary>
    ''' Acts on adjust_button_use, which always matches the button caption. SAVE stores the run on
    ''' the unit, FINISH moves to the next step, and START begins measuring the current step.
    ''' </summary>
    Private Sub Button_Start_Adjustment_Click(sender As Object, e As EventArgs) Handles Button_Start_Adjustment.Click
        If (adjust_button_use = adjust_button_uses.ADJUST_BUTTON_SAVE) Then
            Dim cmd_index As Integer
            channel_adjusted(cal_chnl) = True
            ' After CALSAVE, the saved factors become the new baseline, so a later abort, the
            ' deviation display and the auto-adjust limit all compare against them.
            send_command("CALSAVE," & (cal_chnl + 1).ToString)
            For cmd_index = cal_steps.STEP_V_ZERO To cal_steps.STEP_A_5 Step 1
                starting_scaling(cal_chnl, cmd_index) = present_scaling(cal_chnl, cmd_index)
            Next
            GroupBox_Adjustment.Visible = False
            channel_button_is_abort = False
            Button_Adjust.Text = channel_button_start_text
            Timer1.Stop()
            send_command("INPSCALE," & (cal_chnl + 1).ToString & ",0,0")
            send_command("INPSCALE," & (cal_chnl + 1).ToString & ",1,0")
            If (saved_config) Then
                saved_config = False
                send_command("TEMPLOADCFG")
            End If
            setup_channel_buttons()
        ElseIf (adjust_button_use = adjust_button_uses.ADJUST_BUTTON_FINISH) Then
            ' An H_CURRENT channel skips STEP_A_LO_ZERO (2 goes to 3) and finishes after STEP_A_4,
            ' so it runs ten steps. D and X channels run all twelve, and passing STEP_A_5 reaches
            ' STEPS_COMPLETE through the >= test.
            cal_step = cal_step + 1
            If (cal_step = cal_steps.STEP_A_LO_ZERO) And (current_type(cal_chnl) = channel_current_type.H_CURRENT) Then
                cal_step = cal_step + 1
            ElseIf (((cal_step = cal_steps.STEP_A_5) And (current_type(cal_chnl) = channel_current_type.H_CURRENT)) Or (cal_step >= cal_steps.STEPS_COMPLETE)) Then
                cal_step = cal_steps.STEPS_COMPLETE
            End If
            setup_adjust_step()
        Else
            ' In the START branch, auto adjust begins switched off and the medium step size is
            ' preselected.
            CheckBox_Auto_Adjust.Checked = False
            GroupBox_Adjustment_Control.Visible = True
            set_connections_text()
            RadioButton_Medium_Adjust.Checked = True
            ' Zero steps hide the manual and auto controls, because Timer1_Tick sends the zero
            ' command by itself.
            If (step_is_dc_zero(cal_step) = True) Then
                Button_Adjust_Up.Visible = False
                Button_Adjust_Down.Visible = False
                CheckBox_Auto_Adjust.Visible = False
                RadioButton_Coarse_Adjust.Visible = False
                RadioButton_Medium_Adjust.Visible = False
                RadioButton_Fine_Adjust.Visible = False
            Else
                Button_Adjust_Up.Visible = True
                Button_Adjust_Down.Visible = True
                CheckBox_Auto_Adjust.Visible = True
                RadioButton_Coarse_Adjust.Visible = True
                RadioButton_Medium_Adjust.Visible = True
                RadioButton_Fine_Adjust.Visible = True
            End If
            ' The step's range and input scales are applied and saved before polling starts.
            send_command("ARANGE," & ((cal_chnl + 1).ToString & "," & step_run_arange(cal_step)))
            send_command("INPSCALE," & (cal_chnl + 1).ToString & ",0," & step_inpscale_v(cal_step))
            send_command("INPSCALE," & (cal_chnl + 1).ToString & ",1," & step_inpscale_a(cal_step))
            send_command("SAVECONFIG")
            ' Makes the first reading display-only, so the first change is based on a reading
            ' taken under the new settings.
            adjust_delay = True
            Timer1.Start()
        End If
    End Sub

    ''' <summary>
    ''' Polls the unit while a step measures. When bit 0 of the MCR? reply is set, it reads the
    ''' step's quantity and current factor, updates the display, and may send one change. Through
    ''' adjust_delay, the reading that follows any change sent here is only displayed, and only the
    ''' reading after that may change the factor again.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim reading_value As Single
        Dim cal_scale_mult As Single
        If (connection_status <> connect_state.NOT_CONNECTED_STATUS) Then
            ' Polling pauses during the tick, so an error shown while a reply is awaited is shown
            ' once. It resumes only when all of the tick's replies were read.
            Timer1.Stop()
            Try
                send_command("MCR?")
                ' With bit 0 clear, nothing is read and the timer restarts to check again on a
                ' later tick.
                If ((Integer.Parse(receive_response()) And &H1) = 1) Then
                    send_command("READ?,CH" & (cal_chnl + 1).ToString & ":" & step_rdg_fetch(cal_step))
                    reading_value = Single.Parse(receive_response(), Globalization.CultureInfo.InvariantCulture)
                    TextBox_Actual_Reading.Text = reading_value.ToString(reading_format_string)
                    send_command(step_adjust_cmd(cal_step) & "?," & (cal_chnl + 1).ToString & step_adjust_scale(cal_step))
                    present_scaling(cal_chnl, cal_step) = Single.Parse(receive_response(), Globalization.CultureInfo.InvariantCulture)
                    set_adjustment_text()
                    ' Zero steps resend the zero command on every other reading for as long as the
                    ' step runs, for example "CALZERO,1,0" for the voltage zero on channel 1.
                    If ((Not adjust_delay) And (step_is_dc_zero(cal_step) = True)) Then
                        send_command(step_adjust_cmd(cal_step) & "," & (cal_chnl + 1).ToString & step_adjust_zero(cal_step))
                        adjust_delay = True
                    ElseIf ((Not adjust_delay) And CheckBox_Auto_Adjust.Checked) Then
                        ' Moves the factor halfway towards the target: a target of 10 and a
                        ' reading of 10.02 give (0.998004 - 1) * 0.5 + 1 = 0.999002. A reading of
                        ' 0 gives infinity, which fails the check below. The target text is parsed
                        ' in the current culture, matching how setup_adjust_step wrote it and
                        ' covering any value typed into the box.
                        cal_scale_mult = ((Single.Parse(TextBox_Target_Level.Text) / reading_value) - 1) * 0.5 + 1
                        ' Auto adjust switches itself off rather than make a single change beyond
                        ' ±5%, or leave the factor more than 5% from its starting value. For
                        ' example, present 1.04 times a multiplier of 1.02, divided by a starting
                        ' value of 1.0, is 1.0608, so nothing is sent.
                        If ((cal_scale_mult < 0.95) Or (cal_scale_mult > 1.05) Or (((cal_scale_mult * present_scaling(cal_chnl, cal_step)) / starting_scaling(cal_chnl, cal_step) < 0.95)) Or (((cal_scale_mult * present_scaling(cal_chnl, cal_step)) / starting_scaling(cal_chnl, cal_step)) > 1.05)) Then
                            CheckBox_Auto_Adjust.Checked = False
                        Else
                            ' The multiplier is written with the invariant culture, so the unit
                            ' receives a decimal point whatever the PC's regional settings.
                            send_command(step_adjust_cmd(cal_step) & "," & (cal_chnl + 1).ToString & step_adjust_scale(cal_step) & "," & (cal_scale_mult).ToString(Globalization.CultureInfo.InvariantCulture))
                            adjust_delay = True
                        End If
                    Else
                        ' Reached when adjust_delay was set, which is cleared here so the next
                        ' reading may act, or on a scale step without auto adjust.
                        adjust_delay = False
                    End If
                End If
                Timer1.Start()
            Catch Ex As Exception
                ' A reply that is lost or not a number stops the polling. An error that
                ' receive_response has already shown and disconnected on is not shown again.
                If (connection_status <> connect_state.NOT_CONNECTED_STATUS) Then
                    MessageBox.Show(Ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End Try
        Else
            ' A tick that arrives after a disconnect stops the timer, since disconnect leaves it
            ' running.
            Timer1.Stop()
        End If
    End Sub
    ''' <summary>
    ''' Raises the factor by 0.1%, 0.01% or 0.001% per click by sending a multiplier, for example
    ''' "CALSCALE,1,0,1,1.0001" for a medium step at STEP_V_1 on channel 1. Auto adjust is switched
    ''' off first, so Timer1_Tick sends no change of its own on top of the manual one.
    ''' </summary>
    Private Sub Button_Adjust_Up_Click(sender As Object, e As EventArgs) Handles Button_Adjust_Up.Click
        CheckBox_Auto_Adjust.Checked = False
        If (RadioButton_Coarse_Adjust.Checked = True) Then
            send_command(step_adjust_cmd(cal_step) & "," & ((cal_chnl + 1).ToString) & step_adjust_scale(cal_step) & ",1.001")
        ElseIf (RadioButton_Medium_Adjust.Checked = True) Then
            send_command(step_adjust_cmd(cal_step) & "," & ((cal_chnl + 1).ToString) & step_adjust_scale(cal_step) & ",1.0001")
        Else
            send_command(step_adjust_cmd(cal_step) & "," & ((cal_chnl + 1).ToString) & step_adjust_scale(cal_step) & ",1.00001")
        End If
    End Sub

    ''' <summary>
    ''' Mirrors Button_Adjust_Up_Click with the multipliers 0.999, 0.9999 and 0.99999.
    ''' </summary>
    Private Sub Button_Adjust_Down_Click(sender As Object, e As EventArgs) Handles Button_Adjust_Down.Click
        CheckBox_Auto_Adjust.Checked = False
        If (RadioButton_Coarse_Adjust.Checked = True) Then
            send_command(step_adjust_cmd(cal_step) & "," & ((cal_chnl + 1).ToString) & step_adjust_scale(cal_step) & ",0.999")
        ElseIf (RadioButton_Medium_Adjust.Checked = True) Then
            send_command(step_adjust_cmd(cal_step) & "," & ((cal_chnl + 1).ToString) & step_adjust_scale(cal_step) & ",0.9999")
        Else
            send_command(step_adjust_cmd(cal_step) & "," & ((cal_chnl + 1).ToString) & step_adjust_scale(cal_step) & ",0.99999")
        End If
    End Sub

    ''' <summary>
    ''' Sends the PC's local date and time as two commands with unpadded fields: DATE with day,
    ''' month and year minus 2000, then TIME with the 24-hour hour, minute and second. For example,
    ''' 9:05:03 is sent as "TIME,9,5,3".
    ''' </summary>
    Private Sub ButtonSetDateTime_Click(sender As Object, e As EventArgs) Handles ButtonSetDateTime.Click
        Dim this_time As DateTime = Now
        Dim date_string As String
        date_string = "DATE," & (this_time.Day).ToString & "," & (this_time.Month).ToString & "," & (this_time.Year - 2000).ToString
        send_command(date_string)
        date_string = "TIME," & (this_time.Hour).ToString & "," & (this_time.Minute).ToString & "," & (this_time.Second).ToString
        send_command(date_string)
    End Sub

End Class
