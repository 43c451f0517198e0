' Stand-in for the serial-port class the program calls (the class it stands for rests on Windows
' DLLs). Port N is a loopback TCP connection to the device stand-in on the TCP port
' ARES_DEVICE_PORT (default 47000) plus N; opening it passes the line settings to the other end as
' one text line "baud bits parity stopbits". A port with nothing listening fails to open; once the
' other end has gone, writes are dropped and reads find nothing, as on a serial line.
Public Class Rs232

    Public Enum DataParity
        Parity_None = 0
        Parity_Even = 2
    End Enum

    Public Enum DataStopBit
        StopBit_1 = 1
        StopBit_2 = 2
    End Enum

    ''' <summary>
    ''' How long Read waits for the bytes asked for.
    ''' </summary>
    Private Const ReadTimeout As Integer = 20

    Private m_Client As System.Net.Sockets.TcpClient
    Private m_InputStream() As Byte = {}

    ''' <summary>
    ''' The TCP port that stands for COM port Port.
    ''' </summary>
    Public Shared Function TcpPort(ByVal Port As Integer) As Integer
        Dim BasePort As String = Environment.GetEnvironmentVariable("ARES_DEVICE_PORT")
        If String.IsNullOrEmpty(BasePort) Then BasePort = "47000"
        Return CInt(BasePort) + Port
    End Function

    Public Sub Open(ByVal Port As Integer, ByVal BaudRate As Integer, ByVal DataBit As Integer, ByVal Parity As DataParity, ByVal StopBit As DataStopBit, ByVal BufferSize As Integer)
        Close()
        m_Client = New System.Net.Sockets.TcpClient
        m_Client.NoDelay = True
        Try
            m_Client.Connect(System.Net.IPAddress.Loopback, TcpPort(Port))
        Catch
            m_Client = Nothing
            Throw
        End Try
        Write(System.Text.Encoding.ASCII.GetBytes(BaudRate & " " & DataBit & " " & CInt(Parity) & " " & CInt(StopBit) & vbLf))
    End Sub

    ''' <summary>
    ''' Takes a line that the device stand-in has accepted; its first line, the settings, is read by
    ''' the caller.
    ''' </summary>
    Public Sub Open(ByVal Client As System.Net.Sockets.TcpClient)
        m_Client = Client
        m_Client.NoDelay = True
    End Sub

    Public Sub Close()
        If Not m_Client Is Nothing Then m_Client.Close()
        m_Client = Nothing
    End Sub

    ''' <summary>
    ''' False once closed on either end.
    ''' </summary>
    Public ReadOnly Property IsOpen() As Boolean
        Get
            If m_Client Is Nothing Then Return False
            Dim s As System.Net.Sockets.Socket = m_Client.Client
            If s.Poll(0, System.Net.Sockets.SelectMode.SelectRead) AndAlso s.Available = 0 Then Close()
            Return Not m_Client Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Waits a short time for Count bytes; InputStream holds those that came, and their number is
    ''' returned.
    ''' </summary>
    Public Function Read(ByVal Count As Integer) As Integer
        Dim Until As Date = Now.AddMilliseconds(ReadTimeout)
        Do While IsOpen AndAlso m_Client.Available < Count AndAlso Now < Until
            System.Threading.Thread.Sleep(1)
        Loop
        If Not IsOpen Then Count = 0 Else Count = Math.Min(Count, m_Client.Available)
        ReDim m_InputStream(Count - 1)
        If Count > 0 Then m_Client.GetStream().Read(m_InputStream, 0, Count)
        Return Count
    End Function

    Public ReadOnly Property InputStream() As Byte()
        Get
            Return m_InputStream
        End Get
    End Property

    Public Sub Write(ByVal Buffer() As Byte)
        If IsOpen Then m_Client.GetStream().Write(Buffer, 0, Buffer.Length)
    End Sub

    Public Sub ClearInputBuffer()
        If IsOpen AndAlso m_Client.Available > 0 Then Read(m_Client.Available)
    End Sub

End Class
