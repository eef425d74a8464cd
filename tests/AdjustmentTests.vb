''' <summary>
''' Drives Form1's adjustment run for one channel against an instrument_standin and checks both what
''' the form shows and which commands reach the instrument. Each test connects, begins the run with
''' Button_Adjust, and reads the standin's lines(), where every received command appears and a query
''' is followed by " -&gt; " and its reply. A scale command names the channel, input and input
''' scale, then a multiplier the instrument applies to the present value. The tests therefore judge
''' adjustment by the multipliers sent and by CALSCALE? replies. Abort and disconnect must leave the
''' channel's saved values in force.
''' </summary>
Public Class AdjustmentTests
    ''' <summary>
    ''' The channel's scale value for the voltage step 4, as the program last read it.
    ''' </summary>
    Private Function last_read_scale(ByVal standin As instrument_standin) As Single
        ' A matching line reads "CALSCALE?,1,0,1 -> " and then the reply; those 19 characters are
        ' cut off and the rest parsed. The query names channel 1, input 0 (volts) and input scale
        ' 1. Last picks the newest such query and throws if none was sent.
        Return Single.Parse(standin.lines().Last(Function(l) l.StartsWith("CALSCALE?,1,0,1 -> ")).Substring(19))
    End Function

    ''' <summary>
    ''' Only commands match, since a query starts "CALSCALE?". A line such as "CALSCALE,1,0,1,1.001"
    ''' multiplies channel 1's volts scale 1 value by 1.001.
    ''' </summary>
    Private Function scale_commands(ByVal standin As instrument_standin) As List(Of String)
        Return standin.lines().Where(Function(l) l.StartsWith("CALSCALE,")).ToList()
    End Function

    ''' <summary>
    ''' Shared setup: connect over LAN with no message shown, begin the run, move to step 4 (the
    ''' first volts scale step) and start it; the caller's Using block disposes the form.
    ''' </summary>
    Private Function connect_and_start_step_4(ByVal standin As instrument_standin) As Form1
        Dim form As Form1 = open_form()
        Assert.Empty(connect_lan(form))
        click(form.Button_Adjust)
        go_to_step(form, 4)
        start_step(form, standin)
        Return form
    End Function

    <Fact>
    Public Sub adjusting_a_channel_runs_every_step_and_saves()
        Using standin As New instrument_standin("CH1=AD,10001"), form As Form1 = open_form()
            connect_lan(form)
            click(form.Button_Adjust)
            ' The measurement settings are stored with TEMPSAVECFG as the run begins; abort and
            ' disconnect later load them back with TEMPLOADCFG.
            Assert.True(wait_for(Function() standin.lines().Contains("TEMPSAVECFG")))
            ' Targets of the 12 steps on an AD channel: three zeros, volts scales 200, 200, 20 and
            ' 10, then current scales from 10 down to 0.2.
            Dim targets() As Single = {0, 0, 0, 200, 200, 20, 10, 10, 10, 2, 1, 0.2}
            ' The zero steps send channel 1 input 0 (volts), then input 1 (amps) twice.
            Dim zero_commands() As String = {"CALZERO,1,0", "CALZERO,1,1", "CALZERO,1,1"}
            For step_index = 0 To 11 Step 1
                Assert.Equal(step_index + 1, step_number(form))
                Assert.Equal(targets(step_index), Single.Parse(form.TextBox_Target_Level.Text))
                start_step(form, standin)
                If (step_index < 3) Then
                    ' The zero steps zero the reading by themselves.
                    Dim zero_command As String = zero_commands(step_index)
                    ' The instrument stores the present DC offset as the zero, so the next DC
                    ' reading is exactly 0, e.g. volts on channel 1: 0.012 - 0.012 = 0.
                    Assert.True(wait_for(Function() standin.lines().Contains(zero_command) And (Single.Parse(form.TextBox_Actual_Reading.Text) = 0)))
                ElseIf (step_index = 3) Then
                    ' One coarse step up sends a 1.001 multiplier, so the scale saved at the end
                    ' is 1 × 1.001.
                    form.RadioButton_Coarse_Adjust.Checked = True
                    click(form.Button_Adjust_Up)
                    wait_for_readings(standin)
                End If
                ' After start_step, this click ends the step and moves to the next.
                click(form.Button_Start_Adjustment)
            Next
            Assert.StartsWith("Adjustments Completed", form.TextBox_Level_Connections.Text)
            ' This click finishes the run: the channel is marked ADJUSTED, the box closes and
            ' CALSAVE makes the present values the saved ones.
            click(form.Button_Start_Adjustment)
            Assert.Equal("CH1: AD, Serial 10001 - ADJUSTED", form.RadioButton_CH1.Text)
            Assert.False(form.GroupBox_Adjustment.Visible)
            Assert.True(wait_for(Function() standin.lines().Contains("CALSAVE,1")))
            Assert.Equal(1.001F, last_read_scale(standin))
            ' A second run starts from the saved values.
            click(form.Button_Adjust)
            go_to_step(form, 4)
            start_step(form, standin)
            ' With the saved 1.001 in force and nothing changed yet, step 4 shows 0.0 %.
            Assert.Equal(0.0F, Single.Parse(form.TextBox_Adjustment.Text.TrimEnd("%"c)))
            click(form.Button_Connect)
            ' CALREVERT copies the saved values back before the query, so 1.001 here proves
            ' CALSAVE kept it.
            Assert.Equal("1.001", standin.query("CALREVERT,1;CALSCALE?,1,0,1"))
            ' The volts zero taken in step 1 was saved: channel 1's DC offset, 0.012 + 0.001 × 0 =
            ' 0.012.
            Assert.Equal("0.012", standin.query("CALZERO?,1,0,0"))
        End Using
    End Sub

    ''' <summary>
    ''' H current channels skip the LO zero and LO scale steps, and L channels have voltage targets ten
    ''' times lower.
    ''' </summary>
    <Fact>
    Public Sub steps_follow_the_channel_type()
        Using standin As New instrument_standin("CH1=AH,10001", "CH2=LD,10002"), form As Form1 = open_form()
            connect_lan(form)
            click(form.Button_Adjust)
            Dim steps_shown As New List(Of Integer)
            ' Each pass starts then ends a step. The loop stops when the step number returns to 0,
            ' and the count of 12 stops it if that never happens.
            Do While (step_number(form) <> 0) And (steps_shown.Count < 12)
                steps_shown.Add(step_number(form))
                click(form.Button_Start_Adjustment)
                click(form.Button_Start_Adjustment)
            Loop
            ' Steps 3 and 12 are skipped for the AH channel.
            Assert.Equal({1, 2, 4, 5, 6, 7, 8, 9, 10, 11}, steps_shown)
            ' Clicking Button_Adjust ends the run, so CH2 can be chosen and a new run begun.
            click(form.Button_Adjust)
            form.RadioButton_CH2.Checked = True
            click(form.Button_Adjust)
            Dim targets As New List(Of Single)
            For step_shown = 4 To 12 Step 1
                go_to_step(form, step_shown)
                targets.Add(Single.Parse(form.TextBox_Target_Level.Text))
                If (step_shown = 4) Then Assert.Contains("Apply 20Vrms", form.TextBox_Level_Connections.Text)
            Next
            ' Steps 4 to 7 read 20, 20, 2, 1 against an AD channel's 200, 200, 20, 10; the current
            ' targets of steps 8 to 12 are the same.
            Assert.Equal({20, 20, 2, 1, 10, 10, 2, 1, 0.2F}, targets)
        End Using
    End Sub

    <Fact>
    Public Sub manual_adjustment_multiplies_the_step_scale()
        Using standin As New instrument_standin("CH1=AD,10001"), form As Form1 = connect_and_start_step_4(standin)
            ' Auto adjust is on before the manual click so the test can see the click turn it off.
            form.CheckBox_Auto_Adjust.Checked = True
            form.RadioButton_Coarse_Adjust.Checked = True
            click(form.Button_Adjust_Up)
            Assert.False(form.CheckBox_Auto_Adjust.Checked)
            wait_for_readings(standin)
            ' One coarse step up, a 1.001 multiplier, shows as -0.100 %.
            Assert.Equal("-0.100 %", form.TextBox_Adjustment.Text)
            click(form.Button_Adjust_Down)
            form.RadioButton_Medium_Adjust.Checked = True
            click(form.Button_Adjust_Up)
            click(form.Button_Adjust_Down)
            form.RadioButton_Fine_Adjust.Checked = True
            click(form.Button_Adjust_Up)
            click(form.Button_Adjust_Down)
            Assert.True(wait_for(Function() scale_commands(standin).Count = 6))
            ' Coarse, medium and fine multiply by 1 ± 0.001, 1 ± 0.0001 and 1 ± 0.00001, each on
            ' channel 1, input 0, input scale 1.
            Assert.Equal({"CALSCALE,1,0,1,1.001", "CALSCALE,1,0,1,0.999", "CALSCALE,1,0,1,1.0001", "CALSCALE,1,0,1,0.9999", "CALSCALE,1,0,1,1.00001", "CALSCALE,1,0,1,0.99999"}, scale_commands(standin))
        End Using
    End Sub

    <Fact>
    Public Sub auto_adjust_closes_in_on_the_target_within_5_percent()
        Using standin As New instrument_standin("CH1=AD,10001", "VOLTS=200"), form As Form1 = connect_and_start_step_4(standin)
            ' The channel's own gain error puts the first reading off target, about 200 × 1.0013 =
            ' 200.26 at input scale 1.
            Assert.NotEqual("200.000", form.TextBox_Actual_Reading.Text)
            form.CheckBox_Auto_Adjust.Checked = True
            ' Auto adjust keeps sending multipliers until the reading shows 200.000, within 20 s,
            ' and stays on once there.
            Assert.True(wait_for(Function() form.TextBox_Actual_Reading.Text = "200.000", 20000))
            Assert.True(form.CheckBox_Auto_Adjust.Checked)
            ' One pass would move more than 5 %: auto adjust switches off and sends nothing.
            form.CheckBox_Auto_Adjust.Checked = False
            ' After converging, 180 V needs about 200/180 ≈ 1.11, more than 5 % in one pass.
            standin.apply("VOLTS=180")
            wait_for_readings(standin)
            Dim sent As Integer = scale_commands(standin).Count
            form.CheckBox_Auto_Adjust.Checked = True
            Assert.True(wait_for(Function() Not form.CheckBox_Auto_Adjust.Checked))
            wait_for_readings(standin)
            ' Auto adjust turned itself off without sending a scale command.
            Assert.Equal(sent, scale_commands(standin).Count)
            ' Each pass within 5 %, but the total would pass it.
            standin.apply("VOLTS=188")
            ' 188 V needs about 200/188 ≈ 1.064 in all, so passes run until the total would exceed
            ' 5 %.
            form.CheckBox_Auto_Adjust.Checked = True
            Assert.True(wait_for(Function() Not form.CheckBox_Auto_Adjust.Checked))
            wait_for_readings(standin)
            Assert.True(scale_commands(standin).Count > sent)
            ' The scale stops short of the full correction, between 1.02 and 1.05.
            Assert.InRange(last_read_scale(standin), 1.02F, 1.05F)
        End Using
    End Sub

    <Fact>
    Public Sub abort_reverts_the_channel_and_restores_the_configuration()
        Using standin As New instrument_standin("CH1=AD,10001"), form As Form1 = connect_and_start_step_4(standin)
            click(form.Button_Adjust_Up)
            ' Button_Adjust during a running step aborts the run.
            click(form.Button_Adjust)
            Assert.False(form.GroupBox_Adjustment.Visible)
            Assert.StartsWith("START", form.Button_Adjust.Text)
            Assert.True(wait_for(Function() standin.lines().Last() = "TEMPLOADCFG"))
            ' Abort sets both input scales of channel 1 back to 0, reverts the channel's
            ' calibration, then loads the stored settings, as the last four lines.
            Assert.Equal({"INPSCALE,1,0,0", "INPSCALE,1,1,0", "CALREVERT,1", "TEMPLOADCFG"}, standin.lines().Skip(standin.lines().Count - 4))
            click(form.Button_Connect)
            ' The unsaved 1.001 step was discarded, so the scale reads its saved 1.
            Assert.Equal("1", standin.query("CALSCALE?,1,0,1"))
        End Using
    End Sub

    <Fact>
    Public Sub disconnect_during_a_run_reverts_the_channel()
        Using standin As New instrument_standin("CH1=AD,10001"), form As Form1 = connect_and_start_step_4(standin)
            click(form.Button_Adjust_Up)
            click(form.Button_Connect)
            Assert.Equal("CONNECT", form.Button_Connect.Text)
            Assert.False(form.GroupBox_Adjustment.Visible)
            Assert.False(form.GroupBox_Channel.Visible)
            Assert.True(wait_for(Function() standin.lines().Last() = "TEMPLOADCFG"))
            ' Disconnect reverts the channel first, then resets the input scales and loads the
            ' stored settings.
            Assert.Equal({"CALREVERT,1", "INPSCALE,1,0,0", "INPSCALE,1,1,0", "TEMPLOADCFG"}, standin.lines().Skip(standin.lines().Count - 4))
            Assert.Equal("1", standin.query("CALSCALE?,1,0,1"))
        End Using
    End Sub

    ''' <summary>
    ''' An instrument that stops answering while a step polls: the error is shown once and the program
    ''' goes on, disconnected.
    ''' </summary>
    <Fact>
    Public Sub instrument_lost_during_a_step_shows_one_error_and_disconnects()
        Using standin As New instrument_standin("CH1=AD,10001"), form As Form1 = connect_and_start_step_4(standin)
            Dim shown As List(Of String) = closing_message_boxes(Sub()
                                                                     ' Closing the standin cuts the link while step 4 is
                                                                     ' polling.
                                                                     standin.Dispose()
                                                                     wait_for(Function() form.Button_Connect.Text = "CONNECT")
                                                                     ' A condition that never holds keeps wait_for going
                                                                     ' for 500 ms, giving a second message box time to
                                                                     ' appear.
                                                                     wait_for(Function() False, 500)
                                                                 End Sub)
            Assert.Single(shown)
            Assert.Equal("CONNECT", form.Button_Connect.Text)
            Assert.False(form.GroupBox_Adjustment.Visible)
        End Using
    End Sub

    ''' <summary>
    ''' Where the decimal separator is a comma, the instrument's replies are still read, and the
    ''' multipliers still sent, with its decimal point.
    ''' </summary>
    <Fact>
    Public Sub auto_adjust_works_where_the_decimal_separator_is_a_comma()
        Dim culture_before As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE writes a comma as the decimal separator, so the form shows 200,000.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Using standin As New instrument_standin("CH1=AD,10001", "VOLTS=200"), form As Form1 = connect_and_start_step_4(standin)
                form.CheckBox_Auto_Adjust.Checked = True
                Assert.True(wait_for(Function() form.TextBox_Actual_Reading.Text = "200,000", 20000))
                Assert.NotEmpty(scale_commands(standin))
                ' The instrument splits commands at commas, so a multiplier written as 1,001 would
                ' become two fields; each must carry a point.
                Assert.All(scale_commands(standin), Sub(sent) Assert.Matches("^CALSCALE,1,0,1,[01]\.\d+$", sent))
            End Using
        Finally
            ' The culture is restored even when an assertion fails, so later tests keep their
            ' number format.
            Threading.Thread.CurrentThread.CurrentCulture = culture_before
        End Try
    End Sub
End Class
