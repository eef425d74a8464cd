' Stand-in for the instrument that the program adjusts (the PA900 power analyser). It is not the
' instrument: it serves the commands that Form1 sends on 127.0.0.1 port 10733, one connection at a
' time, and keeps for each channel the calibration values, the measurement settings and readings worked
' out from the levels applied to its inputs, with small gain and offset errors of its own.
'
' Settings, on the command line and typed on standard input, one NAME=VALUE each:
'   CH1=AD,10001 to CH4=-   the slot's two-letter type code and serial number, or - for an empty slot
'   VOLTS=200 AMPS=10       the AC levels applied to the V and A inputs, as a calibrator would apply them
' Every command received is written to standard output, a query's reply after "->".
Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets

Module Instrument
    Const reading_interval_ms As Integer = 200
    Dim chnl_code() As String = {"AD", "AH", "", "LX"}
    Dim chnl_sernum() As String = {"10001", "10002", "", "10004"}
    Dim applied_volts As Single = 200
    Dim applied_amps As Single = 10
    ''' <summary>
    ''' Present and saved calibration values of each channel, keyed as a query names them after the
    ''' channel: "CALZERO,1,0" (input, current range), "CALSCALE,0,2" (input, input scale), "CALASCALE".
    ''' </summary>
    Dim present_cal(3) As Dictionary(Of String, Single)
    Dim saved_cal(3) As Dictionary(Of String, Single)
    ''' <summary>
    ''' Measurement settings, keyed by the command and the fields that name what it sets: "ARANGE,1",
    ''' "INPSCALE,1,0", "MODE".
    ''' </summary>
    Dim settings As New Dictionary(Of String, String)
    Dim temp_settings As New Dictionary(Of String, String)
    Dim reading_ready_at As DateTime = DateTime.MinValue
    Dim state_lock As New Object
    Dim invariant As CultureInfo = CultureInfo.InvariantCulture

    Sub Main(ByVal args() As String)
        Dim ch_index As Integer
        For ch_index = 0 To 3 Step 1
            saved_cal(ch_index) = New Dictionary(Of String, Single) From {{"CALZERO,0,0", 0}, {"CALZERO,1,0", 0}, {"CALZERO,1,1", 0}, {"CALASCALE", 1}}
            For scale_index = 1 To 4 Step 1
                saved_cal(ch_index)("CALSCALE,0," & scale_index.ToString) = 1
                saved_cal(ch_index)("CALSCALE,1," & scale_index.ToString) = 1
            Next
            present_cal(ch_index) = New Dictionary(Of String, Single)(saved_cal(ch_index))
        Next
        For Each arg As String In args
            apply_setting(arg)
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, 10733)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:10733")
        Dim typed_settings As New Threading.Thread(AddressOf read_typed_settings)
        typed_settings.IsBackground = True
        typed_settings.Start()
        Do
            serve(listener.AcceptTcpClient())
        Loop
    End Sub

    Private Sub read_typed_settings()
        Dim typed As String = Console.ReadLine()
        Do While (typed IsNot Nothing)
            Try
                SyncLock state_lock
                    apply_setting(typed)
                End SyncLock
            Catch Ex As Exception
                Console.WriteLine("setting not taken: " & Ex.Message)
            End Try
            typed = Console.ReadLine()
        Loop
    End Sub

    Private Sub apply_setting(ByVal setting_text As String)
        Dim name_value() As String = setting_text.Split("="c)
        Dim name As String = name_value(0).Trim().ToUpperInvariant()
        Select Case name
            Case "VOLTS"
                applied_volts = Single.Parse(name_value(1), invariant)
            Case "AMPS"
                applied_amps = Single.Parse(name_value(1), invariant)
            Case "CH1", "CH2", "CH3", "CH4"
                Dim slot As Integer = Integer.Parse(name.Substring(2)) - 1
                Dim code_sernum() As String = (name_value(1).Trim() & ",").Split(","c)
                chnl_code(slot) = If(code_sernum(0) = "-", "", code_sernum(0))
                chnl_sernum(slot) = code_sernum(1)
            Case Else
                Console.WriteLine("settings: CH1=AD,10001 to CH4=- (empty), VOLTS=200, AMPS=10")
                Return
        End Select
        Console.WriteLine("applied " & setting_text)
    End Sub

    Private Sub serve(ByVal client As TcpClient)
        Try
            Dim link As NetworkStream = client.GetStream()
            Dim link_reader As New IO.StreamReader(link, Text.Encoding.ASCII)
            Dim line As String = link_reader.ReadLine()
            Do While (line IsNot Nothing)
                For Each command As String In line.Split(";"c)
                    Dim reply As String = Nothing
                    Try
                        SyncLock state_lock
                            reply = execute(command.Trim())
                        End SyncLock
                    Catch Ex As Exception
                        Console.WriteLine("command not taken: " & Ex.Message)
                    End Try
                    If (reply Is Nothing) Then
                        Console.WriteLine(command)
                    Else
                        Console.WriteLine(command & " -> " & reply)
                        Dim send_data As Byte() = Text.Encoding.ASCII.GetBytes(reply & vbLf)
                        link.Write(send_data, 0, send_data.Length)
                    End If
                Next
                line = link_reader.ReadLine()
            Loop
        Catch Ex As Exception
            Console.WriteLine("connection ended: " & Ex.Message)
        End Try
        client.Close()
    End Sub

    ''' <summary>
    ''' Carries out one command and returns the reply of a query, or Nothing.
    ''' </summary>
    Private Function execute(ByVal command As String) As String
        Dim fields() As String = command.Split(","c)
        Dim name As String = fields(0).ToUpperInvariant()
        Dim ch As Integer = 0
        If (fields.Length > 1) Then
            Integer.TryParse(fields(1), ch)
            ch = ch - 1
        End If
        Select Case name
            Case "*IDN?"
                Return "PA900 stand-in,0,1.0.0"
            Case "CHNL?"
                ' An empty slot answers two letters that match no channel type.
                If (chnl_code(ch) = "") Then
                    Return "XX"
                End If
                Return chnl_code(ch) & "," & chnl_sernum(ch)
            Case "CALZERO?", "CALSCALE?", "CALASCALE?"
                Return present_cal(ch)(cal_key(name.TrimEnd("?"c), fields, fields.Length)).ToString(invariant)
            Case "CALZERO"
                ' The zero of the input at its present current range takes the offset, so the DC
                ' reading becomes 0.
                Dim zero_range As String = If(fields(2) = "0", "0", setting("ARANGE," & fields(1)))
                present_cal(ch)("CALZERO," & fields(2) & "," & zero_range) = dc_offset(ch, fields(2), zero_range)
            Case "CALSCALE", "CALASCALE"
                present_cal(ch)(cal_key(name, fields, fields.Length - 1)) *= Single.Parse(fields(fields.Length - 1), invariant)
            Case "CALSAVE"
                saved_cal(ch) = New Dictionary(Of String, Single)(present_cal(ch))
            Case "CALREVERT"
                present_cal(ch) = New Dictionary(Of String, Single)(saved_cal(ch))
            Case "MCR?"
                ' Bit 0: a new reading is ready.
                Return If(DateTime.Now >= reading_ready_at, "1", "0")
            Case "READ?"
                reading_ready_at = DateTime.Now.AddMilliseconds(reading_interval_ms)
                Dim source() As String = fields(1).ToUpperInvariant().Split(New Char() {":"c}, 2)
                Return reading(Integer.Parse(source(0).Substring(2)) - 1, source(1)).ToString(invariant)
            Case "TEMPSAVECFG"
                temp_settings = New Dictionary(Of String, String)(settings)
            Case "TEMPLOADCFG"
                settings = New Dictionary(Of String, String)(temp_settings)
            Case "ARANGE", "INPSCALE", "MODE", "CHANNELS", "VSCALE", "ASCALE", "PERIOD", "FUND", "BANDWIDTH", "HARMS", "COUPLE", "RESPONSE", "DIGITS"
                Dim key_count As Integer = Math.Min(If(name = "INPSCALE", 3, 2), fields.Length - 1)
                settings(String.Join(",", fields.Take(key_count)).ToUpperInvariant()) = String.Join(",", fields.Skip(key_count))
        End Select
        ' EDITCONFIG, SAVECONFIG, DATE and TIME are accepted as they are.
        Return Nothing
    End Function

    Private Function cal_key(ByVal name As String, ByVal fields() As String, ByVal field_count As Integer) As String
        Return String.Join(",", {name}.Concat(fields.Skip(2).Take(field_count - 2)))
    End Function

    Private Function setting(ByVal key As String) As String
        Dim value As String = Nothing
        If (settings.TryGetValue(key, value)) Then
            Return value
        End If
        Return "0"
    End Function

    ''' <summary>
    ''' The DC reading with nothing applied, before the zero is taken off: input "0" volts, "1" amps.
    ''' </summary>
    Private Function dc_offset(ByVal ch As Integer, ByVal input As String, ByVal current_range As String) As Single
        If (input = "0") Then
            Return 0.012F + 0.001F * ch
        ElseIf (current_range = "0") Then
            Return 0.0021F + 0.0001F * ch
        End If
        Return 0.00034F + 0.00001F * ch
    End Function

    ''' <summary>
    ''' The applied level times the channel's own gain error times the scale value in force. Input
    ''' scale 0 is read as scale 1; on the low current range the low-current scale is in force.
    ''' </summary>
    Private Function reading(ByVal ch As Integer, ByVal quantity As String) As Single
        Dim current_range As String = setting("ARANGE," & (ch + 1).ToString)
        Dim v_scale As Integer = Math.Max(1, Integer.Parse(setting("INPSCALE," & (ch + 1).ToString & ",0")))
        Dim a_scale As Integer = Math.Max(1, Integer.Parse(setting("INPSCALE," & (ch + 1).ToString & ",1")))
        Select Case quantity
            Case "VOLTS:AC"
                Return applied_volts * (1.001F + 0.001F * ch + 0.0003F * v_scale) * present_cal(ch)("CALSCALE,0," & v_scale.ToString)
            Case "AMPS:AC"
                If (current_range = "1") Then
                    Return applied_amps * (1.002F + 0.002F * ch) * present_cal(ch)("CALASCALE")
                End If
                Return applied_amps * (0.999F - 0.001F * ch - 0.0003F * a_scale) * present_cal(ch)("CALSCALE,1," & a_scale.ToString)
            Case "VOLTS:DC"
                Return dc_offset(ch, "0", "0") - present_cal(ch)("CALZERO,0,0")
        End Select
        Return dc_offset(ch, "1", current_range) - present_cal(ch)("CALZERO,1," & current_range)
    End Function
End Module
