' Stand-in for the NTP time servers MiveVel.GetNetworkTime asks: a small UDP server on
' 127.0.0.1:123 that answers each 48-byte client request with this machine's current time in the
' transmit timestamp (bytes 40 to 47: seconds since 1900, then the fraction, big-endian).
Imports System.Net
Imports System.Net.Sockets

Module NtpServer
    Sub Main()
        Dim Server As New UdpClient(New IPEndPoint(IPAddress.Loopback, 123))
        Dim Era As New DateTime(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc)
        Do
            Dim Client As New IPEndPoint(IPAddress.Any, 0)
            Dim Request As Byte() = Server.Receive(Client)
            If Request.Length <> 48 Then Continue Do
            Dim Reply(47) As Byte
            Reply(0) = &H1C ' LI = 0, VN = 3, Mode = 4 (server)
            Reply(1) = 1 ' stratum 1
            Array.Copy(Request, 40, Reply, 24, 8) ' the client's transmit time is the originate time
            Dim Ticks As Long = (DateTime.UtcNow - Era).Ticks
            BigEndian(CUInt(Ticks \ TimeSpan.TicksPerSecond)).CopyTo(Reply, 40)
            BigEndian(CUInt(((Ticks Mod TimeSpan.TicksPerSecond) << 32) \ TimeSpan.TicksPerSecond)).CopyTo(Reply, 44)
            Server.Send(Reply, Reply.Length, Client)
        Loop
    End Sub

    Private Function BigEndian(Value As UInteger) As Byte()
        Dim Bytes As Byte() = BitConverter.GetBytes(Value)
        Array.Reverse(Bytes)
        Return Bytes
    End Function
End Module
