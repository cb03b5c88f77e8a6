' Tests whether a TCP port accepts connections within a time limit. TCPConnect starts an
' asynchronous connect and then polls two fields that the TCPCallBack completion handler sets, so
' those fields are shared between the calling thread and the callback's thread.
Option Strict On
Public Class classTimeOutSocket
    Private TimeoutObject As New System.Threading.ManualResetEvent(False)
    Private IsConnectionSuccesful As Boolean
    Private CheckComplete As Boolean
    Public Function TCPConnect(ByVal IPAddress As String, ByVal TimeOut As Integer, ByVal Port As Integer) As Boolean
        Dim TCP As New System.Net.Sockets.TcpClient
		Dim dtTimeStamp As Date
		Dim tsTimeSpan As System.TimeSpan

		Try
			TCP.BeginConnect(IPAddress, Port, AddressOf TCPCallBack, TCP)

			dtTimeStamp = Now
			' TimeOut is read as seconds, so for TimeOut = 5 the loop runs until five seconds
			' after the connect began.
			tsTimeSpan = New System.TimeSpan(0, 0, TimeOut)

			Debug.Print(CStr(dtTimeStamp))
			Debug.Print(CStr(dtTimeStamp + tsTimeSpan))

			' Busy-waits without sleeping. Success returns True at once, and a failed connect,
			' which sets CheckComplete, ends the wait early with False.
			Do Until Now >= dtTimeStamp + tsTimeSpan
				If IsConnectionSuccesful = True Then Return True
				If CheckComplete = True Then
                    If IsConnectionSuccesful = True Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Loop

            If IsConnectionSuccesful = True Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        Finally
            ' Closing the client also stops any connect attempt still pending at the deadline.
            If TCP IsNot Nothing Then TCP.Close()
        End Try
    End Function
    Private Sub TCPCallBack(ByVal ar As System.IAsyncResult)
        Try
            Dim tcp As System.Net.Sockets.TcpClient = CType(ar.AsyncState, System.Net.Sockets.TcpClient)
            If tcp IsNot Nothing Then
                tcp.EndConnect(ar)
                IsConnectionSuccesful = True
            End If
        Catch ex As Exception
            ' EndConnect throws when the connect failed, so only this path marks the check
            ' complete.
            IsConnectionSuccesful = False
            CheckComplete = True
        Finally
            TimeoutObject.Set()
        End Try
    End Sub
End Class
