Imports System.Data.SqlClient
Imports System.IO

<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("MachineInfo.Tests")>

''' <summary>
''' Database access for the scanner. Every routine uses modPublic.ConnectString; Computer only
''' names the debug page errors are written to.
''' </summary>
Module modSQL

    ''' <summary>
    ''' First column of the first row as text, "" for a database NULL, Nothing when no row comes
    ''' back or the query fails.
    ''' </summary>
    Public Function GetSQLField(ByVal Computer As String, ByVal SQL As String) As String
        Dim oSQLConn As SqlConnection = Nothing
        Dim oSQLCommand As SqlCommand = Nothing
        GetSQLField = Nothing
        Do
            Try
                oSQLConn = New SqlConnection(ConnectString)
                oSQLConn.Open()
                oSQLCommand = New SqlCommand(SQL, oSQLConn)
                Dim Value As Object = oSQLCommand.ExecuteScalar()
                If Value Is DBNull.Value Then
                    GetSQLField = ""
                ElseIf Value IsNot Nothing Then
                    GetSQLField = CStr(Value)
                End If
            Catch ex As Exception
                ' Only these two messages rerun the query on a new connection.
                Select Case Err.Description
                    Case "Invalid attempt to read when no data is present.", "Internal connection fatal error."
                        Continue Do
                End Select
                If DebugMI = True Then DebugOut(Computer, "GetSQLField : Error : " & ex.Message & " : : " & SQL)
            Finally
                If oSQLCommand IsNot Nothing Then oSQLCommand.Dispose()
                If oSQLConn IsNot Nothing Then oSQLConn.Dispose()
            End Try
            Exit Do
        Loop
    End Function

    ''' <summary>
    ''' Returns an open connection, or Nothing if opening failed. The caller closes it.
    ''' </summary>
    Public Function OpenDatabaseConnection() As SqlConnection
        Dim tempConn As SqlConnection = Nothing
        Try
            tempConn = New SqlConnection(ConnectString)
            tempConn.Open()
            Return tempConn
        Catch ex As Exception
            If tempConn IsNot Nothing Then tempConn.Dispose()
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The caller must close the returned reader, which also closes its connection. Returns
    ''' Nothing on any error not in the retry list.
    ''' </summary>
    Public Function GetSQLDataReader(ByVal SQL As String) As SqlDataReader
Create_It:
        Dim conn As New SqlConnection(ConnectString)
        Try
            conn.Open()
            Return New SqlCommand(SQL, conn).ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            conn.Dispose()
            If Err.Description = "Invalid attempt to read when no data is present." Or Err.Description = "Internal connection fatal error." Then
                GoTo Create_It
            End If
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' True only when the reader exists, is open and has at least one row.
    ''' </summary>
    Public Function SafeDataReader(ByVal DataReader As SqlDataReader) As Boolean
        If DataReader IsNot Nothing Then
            If DataReader.IsClosed = False Then
                If DataReader.HasRows = True Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns "" for NULL, for a column not in the reader and before the first Read.
    ''' </summary>
    Public Function SafeDataItem(ByVal DR As SqlDataReader, ByVal ItemString As String) As String
        SafeDataItem = ""
        Try
            If (DR(ItemString) Is System.DBNull.Value) = False Then
                SafeDataItem = CType(DR(ItemString), String)
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Runs a command that returns no rows for the computer being scanned.
    ''' </summary>
    Public Sub AssetCommand(ByVal SQL As String, ByVal Scan As ScanDetails)
        SingleCommand(SQL, Scan.Computer)
    End Sub

    ''' <summary>
    ''' Runs a command on a new connection. Returns "" on success, on a primary-key violation and
    ''' after the fifth timeout; any other error returns its message.
    ''' </summary>
    Public Function SingleCommand(ByVal SQL As String, ByVal Computer As String) As String
        Dim SQLTimeOuts As Integer
        Dim SQLConn As SqlConnection
Try_again:
        SQLConn = New SqlConnection(ConnectString)
        Try
            SQLConn.Open()
            SingleCommand = SingleCommandOpen(SQL, SQLConn, Computer)
        Catch ex As Exception
            SingleCommand = ex.Message
            If DebugMI = True Then DebugOut(Computer, "SingleCommand : Error : " & ex.Message & " : : " & SQL)
        Finally
            SQLConn.Dispose()
        End Try
        Select Case SingleCommand
            Case "Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding."
                SQLTimeOuts = SQLTimeOuts + 1
                If SQLTimeOuts < 5 Then GoTo Try_again
                Return ""
            Case "The connection was not closed. The connection's current state is connecting.", _
                 "Object reference not set to an instance of an object.", _
                 "Internal connection fatal error.", _
                 "Invalid operation. The connection is closed.", _
                 "ExecuteNonQuery requires an open and available Connection. The connection's current state is open.", _
                 "ExecuteNonQuery requires an open and available Connection. The connection's current state is closed.", _
                 "A transport-level error has occurred during connection clean-up. (provider: TCP Provider, error: 0 - The specified network name is no longer available.)Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding."
                GoTo Try_again
        End Select
    End Function

    ''' <summary>
    ''' Runs a command on a connection the caller opened and still owns; it never opens or closes
    ''' SQLConn. Returns "" on success or a primary-key violation, otherwise the error message.
    ''' </summary>
    Public Function SingleCommandOpen(ByVal SQL As String, ByVal SQLConn As SqlConnection, ByVal Computer As String) As String
        Dim oSQLCommand As SqlCommand = Nothing
        Try
            oSQLCommand = New SqlCommand(SQL, SQLConn)
            oSQLCommand.CommandType = CommandType.Text
            oSQLCommand.ExecuteNonQuery()
            Return ""
        Catch ex As Exception
            If InStr(ex.Message, "Violation of PRIMARY KEY ") > 0 Then Return ""
            If DebugMI = True Then DebugOut(Computer, "SingleCommand : Error : " & ex.Message & " : : " & SQL)
            Return ex.Message
        Finally
            If oSQLCommand IsNot Nothing Then oSQLCommand.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Writes the ClientFiles row whose Filename matches FileName to DestinationPath, overwriting
    ''' any existing file. Errors are logged and not raised.
    ''' </summary>
    Public Sub SaveSQLFile(ByVal DestinationPath As String, ByVal FileName As String)
        Dim Conn As SqlConnection = Nothing
        Try
            Conn = OpenDatabaseConnection()
            Dim Cmd As New SqlCommand("Select FileData from ClientFiles where Filename = @Filename", Conn)
            Cmd.Parameters.AddWithValue("@Filename", FileName)
            File.WriteAllBytes(DestinationPath, CType(Cmd.ExecuteScalar(), Byte()))
        Catch ex As Exception
            EventLog.WriteEntry("AssetDB - MachineInfo", "Error in SaveSQLFile : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
        End Try
    End Sub

End Module
