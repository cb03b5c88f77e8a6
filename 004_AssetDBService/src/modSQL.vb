' Runs SQL Server queries and commands for the service against the connection string stored in
' ConnectString, which must be set before any call. GetSQLField and AssetCommand first call
' CheckSQLConnection, which takes the server from the string, resolves and pings it, and opens a
' test connection, logging any failure to the event log. The query routines open a fresh
' connection on each attempt and repeat the attempt while the caught error text exactly matches
' one of a few listed messages. GetSQLFile reads a binary value through GetSQLDataReader, and
' SaveSQLFile writes that value to a local file.
Option Explicit On

Imports System.Data.SqlClient
Imports System.Net.NetworkInformation
Imports System.IO

Module modSQL

    ''' <summary>
    ''' Shared by every routine here. A string that names no server makes CheckSQLConnection return
    ''' False without logging, so GetSQLField and AssetCommand then do nothing.
    ''' </summary>
    Public ConnectString As String
    ''' <summary>
    ''' Returns the first column of the first row as a string, "" for DBNull, and Nothing when the
    ''' connection check fails or no row comes back.
    ''' </summary>
    Function GetSQLField(ByVal SQL As String) As String

        Dim Cn As SqlConnection
        Dim DataReader As SqlDataReader
        Dim cmdSQL As SqlCommand

        If CheckSQLConnection() = False Then
            Exit Function
        End If

        Do
            DataReader = Nothing

            'Call routine to retry open
            Cn = New SqlConnection
            Cn.ConnectionString = ConnectString
            Dim MaxTime As Date
            Dim tsConn As New TimeSpan(0, 0, 3)
            MaxTime = Now
            ' If Open throws, the error is swallowed and the command below runs on a closed
            ' connection. That failure matches no retry message, so the loop ends with no result.
            Try
                Cn.Open()
                Do Until Cn.State = ConnectionState.Open
                    If Now >= MaxTime + tsConn Then
                        Exit Function
                    End If
                Loop
            Catch ex As Exception

            End Try

            cmdSQL = New SqlClient.SqlCommand(SQL, Cn)

            Try
                ' CloseConnection makes closing the reader in the cleanup below close Cn as well.
                DataReader = cmdSQL.ExecuteReader(CommandBehavior.CloseConnection)

                If SafeDataReader(DataReader) Then
                    DataReader.Read()

                    If DataReader(0) IsNot DBNull.Value Then
                        GetSQLField = CStr(DataReader(0))
                    Else
                        GetSQLField = ""
                        Exit Function
                    End If
                End If

            Catch ex As Exception

                ' Err.Description holds the caught exception's message. Only these two exact texts
                ' start another pass with a new connection, and passes repeat for as long as they
                ' recur.
                Select Case Err.Description
                    Case "Invalid attempt to read when no data is present."
                        Continue Do

                    Case "Internal connection fatal error."
                        Continue Do

                End Select

            End Try

            ' Success and any unmatched error both leave the loop here.
            Exit Do
        Loop

        'Check the datareader was not closed!
        Try

            If DataReader IsNot Nothing Then
                If DataReader.IsClosed = False Then
                    DataReader.Close()
                End If
            End If

            DataReader = Nothing

            If Cn IsNot Nothing Then
                If Cn.State <> ConnectionState.Closed Then
                    Cn.Close()
                End If
                Cn.Dispose()
            End If
            Cn = Nothing
            If cmdSQL IsNot Nothing Then
                cmdSQL.Dispose()
            End If

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' True only for a reader that exists, is open and has rows. Every other path ends without
    ''' Return and so yields False.
    ''' </summary>
    Function SafeDataReader(ByVal DataReader As SqlDataReader) As Boolean

        'Checks the datareader is open and has rows

        If DataReader IsNot Nothing Then
            If DataReader.IsClosed = False Then
                If DataReader.HasRows = True Then
                    Return True
                End If
            End If
        End If

    End Function


    ''' <summary>
    ''' True only when the server named in ConnectString resolves, answers a ping and accepts a
    ''' login. An empty server name or an unresolved address returns False silently; DNS, ping and
    ''' login errors are logged and also give False.
    ''' </summary>
    Function CheckSQLConnection() As Boolean
        Dim PingSender As New Ping
        Dim Reply As PingReply
        Dim Ad As String
        Dim Cn As SqlConnection = Nothing

        Try

            Dim ConnectionServer As String = GetDBServerName(ConnectString)
            If ConnectionServer.Length > 0 Then
                If GetIPAddress(ConnectionServer) = "" Then
                    Exit Function
                End If

                Ad = GetIPAddress(ConnectionServer)
                Reply = PingSender.Send(Ad)

                If Reply.Status = IPStatus.Success = True Then
                    Cn = New SqlConnection(ConnectString)
                    ' The test connection only proves that a login works, and the Finally block
                    ' closes it again.
                    Cn.Open()
                    CheckSQLConnection = True
                Else
                    Throw New Exception("Error pinging server (" & Ad & ") : " & Reply.Status.ToString)
                End If
            End If

        Catch ex As Exception

            EventLog.WriteEntry("AssetDB.Service", "Error connecting to SQL server : " & ex.Message)

        Finally

            If Cn IsNot Nothing Then
                If Cn.State <> ConnectionState.Closed Then
                    Cn.Close()
                End If
                Cn.Dispose()
                Cn = Nothing
            End If

            If PingSender IsNot Nothing Then
                PingSender.Dispose()
            End If

        End Try

    End Function

    Sub AssetCommand(ByVal SQL As String, ByVal ParamArray Values() As Object)

        If CheckSQLConnection() = False Then
            Exit Sub
        End If

        Dim cmdSQL As SqlCommand
        Dim Cn As New SqlConnection

        Try

            ' An empty command returns before any connection is opened. A Nothing command throws
            ' here and is swallowed by the outer Catch.
            If SQL.Length = 0 Then Exit Sub

            Do
                cmdSQL = Nothing

                Try

                    ' On the first pass this disposes the unopened connection created above. Later
                    ' passes find Nothing, because the Finally block clears Cn.
                    If Cn IsNot Nothing Then
                        If Cn.State <> ConnectionState.Closed Then
                            Cn.Close()
                        End If
                        Cn.Dispose()
                    End If

                Catch ex As Exception

                End Try

                'Start again
                Try
                    Cn = New SqlConnection(ConnectString)
                Catch ex As Exception

                End Try

                Try

                    Cn.Open()

                    ' Open is synchronous, so this loop normally never runs. If it does, a closed
                    ' connection gets its string reassigned and is opened again.
                    Do Until Cn.State = ConnectionState.Open
                        If Cn.State = ConnectionState.Closed Then
                            Cn.ConnectionString = ConnectString
                        End If
                        Cn.Open()
                    Loop

                    cmdSQL = New SqlCommand(SQL, Cn)
                    cmdSQL.CommandType = CommandType.Text
                    For i As Integer = 0 To Values.Length - 1
                        ' AddWithValue infers each parameter's SQL type from the .NET type of its
                        ' value.
                        cmdSQL.Parameters.AddWithValue("@p" & i, Values(i))
                    Next

                    If Cn.State <> ConnectionState.Open Then
                        Cn.Open()
                        Do Until Cn.State = ConnectionState.Open
                        Loop
                    End If

                    cmdSQL.ExecuteNonQuery()
                    cmdSQL.Dispose()

                    Exit Sub

                Catch ex As Exception

                    'Command Failed. Either a server problem, individual error etc
                    Select Case Err.Description

                        ' Each listed message is matched exactly. After the Finally block disposes
                        ' this pass's objects, a match starts a full retry with a new connection;
                        ' an unlisted message reaches Exit Sub and the command is dropped.
                        Case "The connection was not closed. The connection's current state is connecting."
                            Continue Do

                        Case "Object reference not set to an instance of an object."
                            Continue Do

                        Case "Internal connection fatal error."
                            Continue Do

                        Case "The ConnectionString property has not been initialized."
                            Continue Do

                        Case "Invalid operation. The connection is closed."
                            Continue Do

                        Case "ExecuteNonQuery requires an open and available Connection. The connection's current state is open."
                            Continue Do

                        Case "Not allowed to change the 'ConnectionString' property. The connection's current state is open."
                            Continue Do

                        Case "ExecuteNonQuery requires an open and available Connection. The connection's current state is closed."
                            Continue Do

                        Case "A transport-level error has occurred during connection clean-up. (provider: TCP Provider, error: 0 - The specified network name is no longer available.)Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding."
                            Continue Do

                        Case "Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding."
                            Continue Do

                    End Select

                    Exit Sub

                Finally

                    ' Runs on success, retry and give-up alike. Setting Cn to Nothing makes the
                    ' next pass build its own connection.
                    If Cn IsNot Nothing Then
                        If Cn.State <> ConnectionState.Closed Then
                            Cn.Close()
                        End If
                        Cn.Dispose()
                    End If
                    Cn = Nothing
                    If cmdSQL IsNot Nothing Then
                        cmdSQL.Dispose()
                    End If
                    cmdSQL = Nothing

                End Try
            Loop

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Returns the host of the connection string's Data Source (or Server) entry, without an
    ''' instance name or port. For example, "Database=x;Server=db1\SQLEXPRESS,1433" gives "db1".
    ''' </summary>
    Private Function GetDBServerName(ByVal CS As String) As String

        GetDBServerName = ""

        Try
            Dim Temp() As String = Split(New SqlConnectionStringBuilder(CS).DataSource, ",")
            Dim Temp2 As String = Split(Temp(0), "\")(0)
            GetDBServerName = Temp2
        Catch ex As Exception
            ' CheckSQLConnection catches this and logs it, so a malformed connection string shows
            ' up as an event log entry.
            Throw New Exception("Error obtaining server name from connection string :" & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes the FileData of the ClientFiles row whose Filename matches to DestinationPath,
    ''' replacing any existing file. Errors are logged, never thrown.
    ''' </summary>
    Sub SaveSQLFile(ByVal DestinationPath As String, ByVal FileName As String)

        'Retrieves a file from SQL and saves it to the local drive

        Try

            ' Doubling single quotes keeps a name such as a'b.dll inside the SQL string literal.
            Dim bytes() As Byte = GetSQLFile("Select FileData from ClientFiles where Filename = '" & Replace(FileName, "'", "''") & "'")
            Dim fs As FileStream = Nothing
            ' When no row matches, bytes is Nothing: this throws before the file is opened, and the error is logged.
            If bytes Is Nothing Then Throw New Exception("No row in ClientFiles for " & FileName)
            ' If another process holds the file, this throws with a "The process cannot access the
            ' file" message, which the handler below acts on.
            fs = New FileStream(DestinationPath, FileMode.Create, FileAccess.Write)
            fs.Write(bytes, 0, bytes.Length)
            fs.Close()
            fs.Dispose()

        Catch ex As Exception

            EventLog.WriteEntry("AssetDB Service", "Error in SaveSQLFile : " & ex.Message)

            'Bit desperate but a process cannot update itself. Windows locks it

            If InStr(ex.Message, "The process cannot access the file") > 0 Then
                EventLog.WriteEntry("AssetDB Service", "Stopping Process(es) : " & FileName)
                Dim prcs() As Process
                Try
                    ' Every AssetDB.Remote.Installer process is killed whatever FileName was, and
                    ' the write is not retried here.
                    prcs = Process.GetProcessesByName("AssetDB.Remote.Installer")
                    Dim prc As Process
                    For Each prc In prcs
                        prc.Kill()
                    Next
                Catch exe As Exception
                End Try
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Returns the first column of the first row as a byte array, or Nothing for no row, DBNull, a
    ''' non-binary value or any error.
    ''' </summary>
    Function GetSQLFile(ByVal SQL As String) As Byte()

        Dim DataReader As Data.SqlClient.SqlDataReader
        GetSQLFile = Nothing
        Dim FileData() As Byte
        DataReader = Nothing

        Try

            DataReader = GetSQLDataReader(SQL)

            If SafeDataReader(DataReader) Then
                DataReader.Read()

                If DataReader(0) IsNot DBNull.Value Then
                    FileData = CType(DataReader.Item(0), Byte())
                    Return FileData
                End If
            End If

        Catch ex As Exception

        Finally
            If DataReader IsNot Nothing Then
                ' Closing the reader also closes its connection, since GetSQLDataReader opened it
                ' with CloseConnection.
                DataReader.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' A dotted-quad string is returned as given. Otherwise the name is looked up in DNS and an
    ''' address from its list is returned, with lookup errors rethrown wrapped.
    ''' </summary>
    Private Function GetIPAddress(ByVal Computer As String) As String

        'Check if we already have an IPAddress
        If AlreadyIsIPAddress(Computer) Then
            'It is an IP Address, not a computer name
            GetIPAddress = Computer
            Exit Function
        End If

        GetIPAddress = ""

        Try

            For Each Add As Net.IPAddress In Net.Dns.GetHostEntry(Computer).AddressList
                If Add.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Or Net.Sockets.AddressFamily.InterNetworkV6 Then
                    GetIPAddress = Add.ToString
                    Exit Function
                End If
            Next

        Catch ex As Exception

            Throw New Exception("Error obtaining IP Address for server (" & Computer & ") :" & ex.Message)

        End Try

    End Function
    Private Function AlreadyIsIPAddress(ByVal Computer As String) As Boolean
        On Error Resume Next
        AlreadyIsIPAddress = False
        Dim Tmp() As String = Split(Computer, ".")

        If UBound(Tmp) = 3 Then

            For intX As Integer = 0 To 3
                If CheckIfInteger(Tmp(intX)) = False Then
                    Exit Function
                End If
            Next

            AlreadyIsIPAddress = True
            Exit Function

        Else

            AlreadyIsIPAddress = False

        End If


    End Function

    Private Function CheckIfInteger(ByVal Inny As String) As Boolean
        On Error Resume Next
        CheckIfInteger = False
        Dim IntTmp As Integer

        ' IsNumeric also accepts forms such as "1.5", which CInt rounds to 2, so that part passes
        ' the 0 to 255 range check.
        If IsNumeric(Inny) Then
            IntTmp = CInt(Inny)
        Else
            Exit Function
        End If

        If IntTmp >= 0 And IntTmp <= 255 Then
            CheckIfInteger = True
        Else
            CheckIfInteger = False
        End If

    End Function


    ''' <summary>
    ''' Returns the reader for the query, or Nothing when execution fails with an unlisted message;
    ''' the two listed messages start a new attempt. The caller must close the reader, which also
    ''' closes its connection.
    ''' </summary>
    Function GetSQLDataReader(ByVal SQL As String) As SqlDataReader

        Dim DataReader As SqlDataReader = Nothing
        Dim cmdSQL As SqlCommand

        Do

            Dim Cn As New SqlConnection
            Cn.ConnectionString = ConnectString

            Try
                ' Open failures are swallowed. ExecuteReader then fails on the closed connection,
                ' and Nothing is returned.
                Cn.Open()
                Do Until Cn.State = ConnectionState.Open
                Loop
            Catch e As Exception
            End Try

            cmdSQL = New Data.SqlClient.SqlCommand(SQL, Cn)

            Try

                DataReader = cmdSQL.ExecuteReader(CommandBehavior.CloseConnection)

            Catch ex As Exception
                'Die gracefully
                Select Case Err.Description
                    Case "Invalid attempt to read when no data is present."
                        Continue Do

                    Case "Internal connection fatal error."
                        Continue Do

                End Select

            End Try

            Exit Do
        Loop

        Return DataReader

    End Function

End Module
