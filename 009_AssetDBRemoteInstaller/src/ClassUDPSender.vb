' Sends one text message as a UTF-16 datagram to a host and port, the form ClassUDPListener
' decodes. A colon in the host picks the shared IPv6 client, otherwise the shared IPv4 client;
' failures come back as an exception naming host and port.
Imports System.Text
Imports System.Net.Sockets

Public Class ClassUDPSender

    ''' <summary>
    ''' Shared by every call; Connect re-targets it to the latest host and port before each send.
    ''' </summary>
    Private Shared UDP_ClientIPv4 As New UdpClient(Net.Sockets.AddressFamily.InterNetwork)
    Private Shared UDP_ClientIPv6 As New UdpClient(Net.Sockets.AddressFamily.InterNetworkV6)

    ''' <summary>
    ''' Returns True on success and never False, since every failure is thrown.
    ''' </summary>
    Public Shared Function UDP_Send(ByVal Host As String, ByVal Port As Integer, ByVal Data As String) As Boolean
        Try

            If InStr(Host, ":") > 0 Then
                ' IPv6 address
                Try
                    UDP_ClientIPv6.Connect(Host, Port)
                    Dim byteData As Byte() = System.Text.Encoding.Unicode.GetBytes(Data)
                    UDP_ClientIPv6.Send(byteData, byteData.Length)
                    Return True
                Catch ex As Exception
                    Throw New Exception("Error sending UDP packet (" & Host & ":" & Port & ") : " & ex.Message)
                End Try

            Else
                ' IPv4 address
                Try
                    UDP_ClientIPv4.Connect(Host, Port)
                    Dim byteData As Byte() = System.Text.Encoding.Unicode.GetBytes(Data)
                    UDP_ClientIPv4.Send(byteData, byteData.Length)
                    Return True
                Catch ex As Exception
                    Throw New Exception("Error sending UDP packet (" & Host & ":" & Port & ") : " & ex.Message)
                End Try

            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
