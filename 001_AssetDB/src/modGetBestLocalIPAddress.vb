Module modGetBestLocalIPAddress

    ''' <summary>
    ''' The local address the system routes through to reach RemoteAddress (a UDP connect sends nothing).
    ''' </summary>
    Public Function GetBestLocalIPAddress(ByVal RemoteAddress As String) As Net.IPAddress
        Using UDP As New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Dgram, Net.Sockets.ProtocolType.Udp)
            UDP.Connect(Net.IPAddress.Parse(RemoteAddress), 161)
            Return DirectCast(UDP.LocalEndPoint, Net.IPEndPoint).Address
        End Using
    End Function

End Module
