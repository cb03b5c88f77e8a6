' Runs one SQL statement against ConnectString and retries a fixed set of connection and timeout
' errors. Each attempt builds, opens, closes and disposes its own connection, held in the module
' field CommandConn. ConnectString must be set before the first call: while it is empty, each
' attempt fails with the "not initialized" message until the retries run out and that message is
' returned.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports LVB = AssetDB___Install_Remote_Scan_Service.My.MySettings

Module modSQL

    'This section of the module is used for the single command function
    Dim CommandConn As SqlConnection
    ''' <summary>
    ''' Read anew on every attempt, so a change made between retries takes effect on the next try.
    ''' </summary>
    Public ConnectString As String

    ''' <summary>
    ''' Runs one non-query. Returns "" on success, or the error message for an error that is not
    ''' retried or that is still failing after the last retry.
    ''' </summary>
    Public Function SingleCommand(ByVal SQL As String) As String

        Dim CommandCommand As SqlCommand
        Dim Attempts As Integer = 0
        Const MaxAttempts As Integer = 5
        SingleCommand = ""

        ' Exits only through Exit Do, on success, on an error not listed below, or when the
        ' listed errors have used up MaxAttempts tries.
        Do While True

            If Attempts > 0 Then
                ' The pause grows by one second per failure: 1, 2, 3 and then 4 seconds, about 10
                ' seconds in all before the fifth try.
                System.Threading.Thread.Sleep(1000 * Attempts)
            End If

            CommandCommand = Nothing
            CommandConn = New SqlConnection(ConnectString)

            Try

                CommandConn.Open()

                ' Waits until Open reports the Open state, resetting the connection string and
                ' reopening whenever the state is Closed.
                Do While Not CommandConn.State = ConnectionState.Open
                    If CommandConn.State = ConnectionState.Closed Then
                        Debug.Print("Closed?")
                        CommandConn.ConnectionString = ConnectString
                    End If
                    CommandConn.Open()
                Loop

                CommandCommand = New SqlCommand(SQL, CommandConn)
                CommandCommand.CommandType = CommandType.Text
                ' A second guard that the connection is still open before executing.
                If Not CommandConn.State = ConnectionState.Open Then
                    CommandConn.Open()
                    Do While Not CommandConn.State = ConnectionState.Open
                        'Do nothing
                    Loop

                End If
                CommandCommand.ExecuteNonQuery()

                CommandCommand.Dispose()

                ' Leaving here keeps the initial "", which is the success result.
                Exit Do

            Catch ex As Exception
                ' Errors are matched by their exact message text. A listed message falls through
                ' to the retry counter below, so any change in wording turns it into an immediate
                ' failure.
                Select Case Err.Description

                    Case "The connection was not closed. The connection's current state is connecting."

                    Case "Object reference not set to an instance of an object."

                    Case "Internal connection fatal error."

                    Case "The ConnectionString property has not been initialized."

                    Case "Invalid operation. The connection is closed."

                    Case "ExecuteNonQuery requires an open and available Connection. The connection's current state is open."

                    Case "Not allowed to change the 'ConnectionString' property. The connection's current state is open."


                    Case "ExecuteNonQuery requires an open and available Connection. The connection's current state is closed."

                    Case "A transport-level error has occurred during connection clean-up. (provider: TCP Provider, error: 0 - The specified network name is no longer available.)Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding."


                    Case "Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding."


                    Case Else
                        ' A primary key violation exits with "", so a duplicate insert is reported
                        ' as success.
                        If InStr(Err.Description, "Violation of PRIMARY KEY ") > 0 Then
                            'Do nothing, trying to duplicate
                        Else
                            SingleCommand = ex.Message
                            Exit Do
                        End If
                        Exit Do

                End Select

                Attempts += 1
                ' Attempts starts at 0, so five failures in a row, counting the first try, return
                ' the last message.
                If Attempts >= MaxAttempts Then
                    SingleCommand = ex.Message
                    Exit Do
                End If

            Finally

                ' Finally also runs on Exit Do, so every attempt, successful or not, ends with its
                ' connection closed and disposed and the field reset.
                If Not CommandConn Is Nothing Then
                    If Not CommandConn.State = ConnectionState.Closed Then
                        CommandConn.Close()
                    End If
                End If

                If Not CommandConn Is Nothing Then
                    CommandConn.Dispose()
                End If
                CommandConn = Nothing

                If Not CommandCommand Is Nothing Then
                    CommandCommand.Dispose()
                End If
                CommandCommand = Nothing

            End Try
        Loop

    End Function

End Module
