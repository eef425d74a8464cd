' Stand-in for Silicon Labs' CP2110 HID-to-UART library (SLAB_CP2110), which needs the USB bridge and
' its Windows DLL. Only the members that Form1 calls are here. The UART behind the bridge is replaced
' by TCP: one bridge (vendor 10C4, product 8835) is counted when the environment setting PA900_STANDIN
' names the host:port of the instrument stand-in, and none without it.
Imports System.Net.Sockets
Imports System.Runtime.InteropServices

Public Module SLAB_CP2110
    Public Enum HID_UART_STATUS
        HID_UART_SUCCESS = 0
        HID_UART_DEVICE_NOT_FOUND
    End Enum
    Public Enum UART_DATA_BITS
        HID_UART_EIGHT_DATA_BITS = 3
    End Enum
    Public Enum UART_PARITY
        HID_UART_NO_PARITY = 0
    End Enum
    Public Enum UART_STOP_BITS
        HID_UART_SHORT_STOP_BIT = 0
    End Enum
    Public Enum UART_FLOW_CONTROL
        HID_UART_RTS_CTS_FLOW_CONTROL = 1
    End Enum

    ''' <summary>
    ''' What an open device handle points at.
    ''' </summary>
    Private Class bridge
        Public link As TcpClient
        Public read_timeout As Integer
    End Class

    Private Function standin_address() As String
        Return Environment.GetEnvironmentVariable("PA900_STANDIN")
    End Function

    Private Function open_bridge(ByVal device As IntPtr) As bridge
        Return CType(GCHandle.FromIntPtr(device).Target, bridge)
    End Function

    Public Function HidUart_GetNumDevices(ByRef num_devices As Integer, ByVal vid As Integer, ByVal pid As Integer) As HID_UART_STATUS
        num_devices = 0
        If ((vid = &H10C4) And (pid = &H8835) And Not String.IsNullOrEmpty(standin_address())) Then
            num_devices = 1
        End If
        Return HID_UART_STATUS.HID_UART_SUCCESS
    End Function

    Public Function HidUart_Open(ByRef device As IntPtr, ByVal device_number As Integer, ByVal vid As Integer, ByVal pid As Integer) As HID_UART_STATUS
        Dim num_devices As Integer
        HidUart_GetNumDevices(num_devices, vid, pid)
        If (device_number >= num_devices) Then
            Return HID_UART_STATUS.HID_UART_DEVICE_NOT_FOUND
        End If
        Dim host_port() As String = standin_address().Split(":"c)
        Dim opened As New bridge
        Try
            opened.link = New TcpClient(host_port(0), Integer.Parse(host_port(1)))
        Catch Ex As SocketException
            Return HID_UART_STATUS.HID_UART_DEVICE_NOT_FOUND
        End Try
        device = GCHandle.ToIntPtr(GCHandle.Alloc(opened))
        Return HID_UART_STATUS.HID_UART_SUCCESS
    End Function

    ''' <summary>
    ''' The TCP link has no baud rate or framing, so the settings are accepted as they are.
    ''' </summary>
    Public Function HidUart_SetUartConfig(ByVal device As IntPtr, ByVal baud_rate As Integer, ByVal data_bits As UART_DATA_BITS, ByVal parity As UART_PARITY,
                                          ByVal stop_bits As UART_STOP_BITS, ByVal flow_control As UART_FLOW_CONTROL) As HID_UART_STATUS
        Return HID_UART_STATUS.HID_UART_SUCCESS
    End Function

    Public Function HidUart_SetTimeouts(ByVal device As IntPtr, ByVal read_timeout As Integer, ByVal write_timeout As Integer) As HID_UART_STATUS
        Dim opened As bridge = open_bridge(device)
        opened.read_timeout = read_timeout
        opened.link.SendTimeout = write_timeout
        Return HID_UART_STATUS.HID_UART_SUCCESS
    End Function

    Public Function HidUart_Write(ByVal device As IntPtr, ByVal buffer() As Byte, ByVal num_bytes_to_write As UInteger, ByRef num_bytes_written As Integer) As HID_UART_STATUS
        open_bridge(device).link.GetStream.Write(buffer, 0, CInt(num_bytes_to_write))
        num_bytes_written = CInt(num_bytes_to_write)
        Return HID_UART_STATUS.HID_UART_SUCCESS
    End Function

    ''' <summary>
    ''' Returns at most num_bytes_to_read of what has arrived, waiting up to the read timeout for the
    ''' first byte. A timeout of 0 returns at once, possibly with nothing.
    ''' </summary>
    Public Function HidUart_Read(ByVal device As IntPtr, ByVal buffer() As Byte, ByVal num_bytes_to_read As Integer, ByRef num_bytes_read As Integer) As HID_UART_STATUS
        Dim opened As bridge = open_bridge(device)
        Dim link As TcpClient = opened.link
        Dim waited As Stopwatch = Stopwatch.StartNew()
        Do While ((link.Available = 0) And (waited.ElapsedMilliseconds < opened.read_timeout))
            Threading.Thread.Sleep(1)
        Loop
        num_bytes_read = 0
        If (link.Available > 0) Then
            num_bytes_read = link.GetStream.Read(buffer, 0, Math.Min(num_bytes_to_read, link.Available))
        End If
        Return HID_UART_STATUS.HID_UART_SUCCESS
    End Function

    Public Function HidUart_Close(ByVal device As IntPtr) As HID_UART_STATUS
        Dim handle As GCHandle = GCHandle.FromIntPtr(device)
        CType(handle.Target, bridge).link.Close()
        handle.Free()
        Return HID_UART_STATUS.HID_UART_SUCCESS
    End Function
End Module
