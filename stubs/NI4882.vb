' Stand-in for National Instruments' NI-488.2 GPIB library (NationalInstruments.NI4882), which needs a
' GPIB board and its Windows driver. Only the members that Form1 calls are here. The GPIB bus is
' replaced by TCP: the device is the instrument stand-in at the host:port that the environment setting
' PA900_STANDIN names. Without the setting no device answers, as with nothing on the bus.
Imports System.Net.Sockets

Namespace Global.NationalInstruments.NI4882
    Public Class Device
        Implements IDisposable

        Dim link As TcpClient
        Dim link_reader As IO.StreamReader

        ''' <summary>
        ''' Connects to the device at once, and throws when no device answers.
        ''' </summary>
        Public Sub New(ByVal board_number As Integer, ByVal primary_address As Byte)
            Dim standin As String = Environment.GetEnvironmentVariable("PA900_STANDIN")
            If (String.IsNullOrEmpty(standin)) Then
                Throw New InvalidOperationException("No GPIB device answers at board " & board_number.ToString & ", address " & primary_address.ToString)
            End If
            Dim host_port() As String = standin.Split(":"c)
            link = New TcpClient(host_port(0), Integer.Parse(host_port(1)))
            ' A reply that does not come within the time limit fails the read, as a GPIB timeout does.
            link.ReceiveTimeout = 3000
            link_reader = New IO.StreamReader(link.GetStream, System.Text.Encoding.ASCII)
        End Sub

        Public Sub Write(ByVal data As String)
            Dim send_data As Byte() = System.Text.Encoding.ASCII.GetBytes(data)
            link.GetStream.Write(send_data, 0, send_data.Length)
        End Sub

        ''' <summary>
        ''' Returns one reply line with its LF, cut to count characters.
        ''' </summary>
        Public Function ReadString(ByVal count As Integer) As String
            Dim reply As String = link_reader.ReadLine() & vbLf
            If (reply.Length > count) Then
                reply = reply.Substring(0, count)
            End If
            Return reply
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            link.Close()
        End Sub
    End Class
End Namespace
