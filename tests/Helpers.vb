Imports System.Net.Sockets

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the instrument stand-in as its own process, as the README starts it, and keeps what it writes:
''' each command it receives.
''' </summary>
Public Class instrument_standin
    Implements IDisposable

    Dim standin_process As Process
    Dim bridge_process As Process
    Dim written As New List(Of String)

    Public Sub New(ParamArray settings() As String)
        Dim start As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Instrument.exe") & """ " & String.Join(" ", settings))
        start.UseShellExecute = False
        start.RedirectStandardInput = True
        start.RedirectStandardOutput = True
        standin_process = Process.Start(start)
        AddHandler standin_process.OutputDataReceived, Sub(sender, e)
                                                           SyncLock written
                                                               If (e.Data IsNot Nothing) Then written.Add(e.Data)
                                                           End SyncLock
                                                       End Sub
        standin_process.BeginOutputReadLine()
        Dim waited As Stopwatch = Stopwatch.StartNew()
        Do Until lines().Contains("listening on 127.0.0.1:10733")
            If (waited.ElapsedMilliseconds > 10000) Or standin_process.HasExited Then
                Dispose()
                Assert.Fail("the stand-in did not start")
            End If
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Public Function lines() As List(Of String)
        SyncLock written
            Return New List(Of String)(written)
        End SyncLock
    End Function

    ''' <summary>
    ''' Sets an applied level, as typed in the stand-in's terminal.
    ''' </summary>
    Public Sub apply(ByVal setting As String)
        Dim applied_before As Integer = lines().Where(Function(l) l = "applied " & setting).Count()
        standin_process.StandardInput.WriteLine(setting)
        Assert.True(ui.wait_for(Function() lines().Where(Function(l) l = "applied " & setting).Count() > applied_before))
    End Sub

    ''' <summary>
    ''' Asks the stand-in over its own connection, while the program is disconnected.
    ''' </summary>
    Public Function query(ByVal command As String) As String
        Using link As New TcpClient("127.0.0.1", 10733)
            link.ReceiveTimeout = 5000
            Dim send_data As Byte() = System.Text.Encoding.ASCII.GetBytes(command & vbLf)
            link.GetStream.Write(send_data, 0, send_data.Length)
            Return New IO.StreamReader(link.GetStream).ReadLine()
        End Using
    End Function

    ''' <summary>
    ''' Starts the serial line to the stand-in, as the README starts it: socat bridges a pseudo-terminal to
    ''' the stand-in's port. Returns the line's port name.
    ''' </summary>
    Public Function serial_line() As String
        Dim port_name As String = IO.Path.Combine(IO.Path.GetTempPath(), "pa900_serial_line")
        IO.File.Delete(port_name)
        bridge_process = Process.Start("socat", "pty,raw,echo=0,link=" & port_name & " tcp:127.0.0.1:10733")
        Assert.True(ui.wait_for(Function() IO.File.Exists(port_name)), "the serial line did not start")
        Return port_name
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each started As Process In {bridge_process, standin_process}.Where(Function(p) p IsNot Nothing)
            If (Not started.HasExited) Then started.Kill()
            started.WaitForExit()
        Next
    End Sub
End Class

Public Module ui
    ''' <summary>
    ''' Pumps the window's messages, so Timer1 ticks, until the condition holds or the time runs out.
    ''' </summary>
    Public Function wait_for(ByVal condition As Func(Of Boolean), Optional ByVal timeout_ms As Integer = 10000) As Boolean
        Dim waited As Stopwatch = Stopwatch.StartNew()
        Do Until condition() Or (waited.ElapsedMilliseconds > timeout_ms)
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return condition()
    End Function

    ''' <summary>
    ''' Clicks the button and closes each message box that the click opens; returns their captions and
    ''' texts.
    ''' </summary>
    Public Function click(ByVal button As Button) As List(Of String)
        Return closing_message_boxes(AddressOf button.PerformClick)
    End Function

    ''' <summary>
    ''' Runs the action and closes each message box that it opens; returns their captions and texts.
    ''' </summary>
    Public Function closing_message_boxes(ByVal action As Action) As List(Of String)
        Dim shown As New List(Of String)
        Dim closer As New Timer()
        closer.Interval = 100
        AddHandler closer.Tick, Sub()
                                    For Each message_box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) Not TypeOf f Is Form1).ToList()
                                        Dim text_field = message_box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                        shown.Add(message_box.Text & ": " & If(text_field Is Nothing, "", text_field.GetValue(message_box)))
                                        message_box.Close()
                                    Next
                                End Sub
        closer.Start()
        action()
        closer.Dispose()
        Return shown
    End Function

    Public Function open_form() As Form1
        Dim form As New Form1()
        form.Show()
        Return form
    End Function

    ''' <summary>
    ''' The step number that the step's text shows, or 0 when the steps are completed.
    ''' </summary>
    Public Function step_number(ByVal form As Form1) As Integer
        Dim shown As String = form.TextBox_Level_Connections.Text
        If (Not shown.StartsWith("Adjustment Step ")) Then Return 0
        Return Integer.Parse(shown.Split(" "c)(2))
    End Function

    ''' <summary>
    ''' Waits until the program has read the instrument twice more, so the reading shown follows the
    ''' latest change.
    ''' </summary>
    Public Sub wait_for_readings(ByVal standin As instrument_standin)
        Dim read_before As Integer = standin.lines().Where(Function(l) l.StartsWith("READ?")).Count()
        Assert.True(wait_for(Function() standin.lines().Where(Function(l) l.StartsWith("READ?")).Count() > read_before + 1))
    End Sub

    Public Sub start_step(ByVal form As Form1, ByVal standin As instrument_standin)
        click(form.Button_Start_Adjustment)
        wait_for_readings(standin)
    End Sub

    ''' <summary>
    ''' Presses START and FINISH ADJUSTMENT STEP until the given step is set up.
    ''' </summary>
    Public Sub go_to_step(ByVal form As Form1, ByVal step_shown As Integer)
        Dim pressed As Integer
        For pressed = 1 To 12 Step 1
            If (step_number(form) = step_shown) Then Return
            click(form.Button_Start_Adjustment)
            click(form.Button_Start_Adjustment)
        Next
        Assert.Equal(step_shown, step_number(form))
    End Sub

    ''' <summary>
    ''' Types the stand-in's address in the IP box, which chooses LAN, and presses CONNECT.
    ''' </summary>
    Public Function connect_lan(ByVal form As Form1) As List(Of String)
        form.EnetIPAddrBox.Text = "127.0.0.1"
        Return click(form.Button_Connect)
    End Function
End Module
