' Opens a UDP socket on a random port from 10000 to 10999 and passes each received datagram,
' decoded as UTF-16 text, to callers through the DataArrival event. UDP_Listen picks IPv6 or IPv4
' by whether the address contains a colon, binds the matching UdpClient, then starts a background
' thread that loops on Receive. The same event also carries the "Listening on" status line, so
' handlers see it before any data. A received "CloseMe" string ends the receive loop, and
' CloseSock closes both sockets and aborts both threads.
Imports System
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading


Public Class ClassUDPListener

    Private UDP_Client As UdpClient
    Private UDP_Server_Port As Integer
    Private thdUdp As Thread
    Private thdUdpv6 As Thread
    Private UDP_Server As UdpClient
    Private UDP_Serverv6 As UdpClient

    ''' <summary>
    ''' Holds the last port UDP_Listen tried; after a True return it is the port actually bound,
    ''' which callers can hand to senders.
    ''' </summary>
    Public Port As Integer

    Public Event DataArrival(ByVal Data As String)
    Public Event Sock_Error(ByVal Description As String)


    ''' <summary>
    ''' Creates a new UDP listener
    ''' </summary>
    Public Function UDP_Listen(ByVal ListeningAddress As String) As Boolean
        ' Each pass draws a new port. A port already in use restarts the loop, while any other
        ' failure leaves it and the function returns the default False.
        Do
            ' Get a free port
            Port = Me.GetRandomPort()

            ' Start listening
            Try
                ' A colon anywhere selects IPv6, e.g. "fe80::1"; dotted IPv4 text or a plain host
                ' name goes to the IPv4 branch.
                If InStr(ListeningAddress, ":") > 0 Then
                    ' IPv6
                    Try
                        ' Setup a thread to monitor the socket
                        Me.UDP_Server_Port = Port
                        Me.UDP_Serverv6 = New UdpClient(Port, System.Net.Sockets.AddressFamily.InterNetworkV6)
                        Me.thdUdpv6 = New Thread(AddressOf Me.GetUDPDatav6)
                        ' The thread is started only after the socket is bound, so GetUDPDatav6
                        ' always reads a bound UDP_Serverv6.
                        Me.thdUdpv6.Start()
                        RaiseEvent DataArrival("Listening on " & ListeningAddress & ":" & Port)
                        Return True
                    Catch ex As SocketException When ex.SocketErrorCode = SocketError.AddressAlreadyInUse
                        ' Port taken, pick another
                        Continue Do
                    Catch ex As Exception
                        Exit Do
                    End Try

                Else
                    ' IPv4
                    Try
                        ' Setup a thread to monitor the socket
                        Me.UDP_Server_Port = Port
                        Me.UDP_Server = New UdpClient(Port, System.Net.Sockets.AddressFamily.InterNetwork)
                        Me.thdUdp = New Thread(AddressOf Me.GetUDPData)
                        Me.thdUdp.Start()
                        RaiseEvent DataArrival("Listening on " & ListeningAddress & ":" & Port)
                        Return True
                    Catch ex As SocketException When ex.SocketErrorCode = SocketError.AddressAlreadyInUse
                        ' Port taken, pick another
                        Continue Do
                    Catch ex As Exception
                        ' Nope
                    End Try
                End If

            Catch ex As Exception
                ' Check if the port was taken while we were trying to open a listener
                If ex.Message = "Only one usage of each socket address (protocol/network address/port) is normally permitted" Then
                    ' Find a new port and try again
                    Continue Do
                Else
                    ' An unexpected error
                    Throw New Exception("UDP Listener Error : " & ex.Message)
                End If
            End Try

            ' Reached when the IPv4 catch-all swallows an error, ending the loop with the default
            ' False return.
            Exit Do
        Loop
    End Function


    ''' <summary>
    ''' Starts listening on a port
    ''' </summary>
    Private Sub GetUDPData()
        While True
            ' Any exception in one pass is swallowed and the loop goes back to Receive.
            Try
                Dim RemoteClient As New IPEndPoint(IPAddress.Any, 0)
                ' Receive blocks until a datagram arrives and fills RemoteClient with the sender,
                ' which goes unused; bytes are read as UTF-16 to match what ClassUDPSender sends.
                Dim Data As Object = Encoding.Unicode.GetString(UDP_Server.Receive(RemoteClient))
                RaiseEvent DataArrival(Data)
                ' The "CloseMe" text is still raised as an event before this thread stops.
                If Data = "CloseMe" Then Exit While
                Thread.Sleep(0)
            Catch ex As Exception
            End Try
        End While
    End Sub

    Private Sub GetUDPDatav6()
        While True
            Try
                Dim RemoteClient As New IPEndPoint(IPAddress.Any, 0)
                Dim Data As Object = Encoding.Unicode.GetString(UDP_Serverv6.Receive(RemoteClient))
                RaiseEvent DataArrival(Data)
                ' As in GetUDPData, "CloseMe" is raised first and then ends this IPv6 loop.
                If Data = "CloseMe" Then Exit While
                Thread.Sleep(0)
            Catch ex As Exception
            End Try
        End While
    End Sub

    Public Sub CloseSock()
        ' Each socket is closed in its own Try, so if one family was never opened its Nothing
        ' reference fails alone and the other is still closed.
        Try
            System.Threading.Thread.Sleep(30)
            Me.UDP_Server.Close()
            Me.thdUdp.Abort()
        Catch ex As Exception

        End Try
        Try
            System.Threading.Thread.Sleep(30)
            Me.UDP_Serverv6.Close()
            Me.thdUdpv6.Abort()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Generates a random port number
    ''' </summary>
    ''' <returns>The number</returns>
    Private Function GetRandomPort() As Integer
        Try
            Dim oRandom As New System.Random
            ' The upper bound is exclusive, so the result lies in 10000 to 10999.
            Return oRandom.Next(10000, 11000)
        Catch ex As Exception
            Throw New Exception("Error generating random number : " & ex.Message)
        End Try
    End Function

End Class
