''' <summary>
''' Shared SQL Server helpers built around the module-level ConnectString, which the query helpers
''' expect to hold a connection string before they run. GetSQLField opens and closes its own
''' connection for each call and returns one value. RSTAsset reuses the module's single connection
''' and leaves its result in the public myDataReader, so a caller must finish reading before the
''' next RSTAsset call closes that reader. AssetCommand runs a non-query on a fresh connection and
''' keeps retrying on a set of listed errors. GetString and GetDBServer read a server setting from
''' the registry.
''' </summary>
Module modSQL
  Public ConnectString as String
  Public LastCount as Integer

  Dim oSQLConn as New SqlClient.SqlConnection
  Dim CommandConn As SqlClient.SqlConnection
  Public myDataReader as SqlClient.SqlDataReader

  Public Function GetSQLField(ByVal SQL As String) As String

    Dim Retried As Boolean = False

TryConnect:

    GetSQLField = Nothing

    ' This local reader hides the public module-level myDataReader, so GetSQLField never touches
    ' RSTAsset's reader.
    Dim myDataReader As SqlClient.SqlDataReader = Nothing
    Dim mySqlConnection = New SqlClient.SqlConnection
    mySqlConnection.ConnectionString = ConnectString

    ' Open failures are swallowed here. They then show up as an exception from ExecuteReader
    ' below, and the result stays Nothing.
    Try
      mySqlConnection.Open()
      While mySqlConnection.State <> ConnectionState.Open
      End While
    Catch ex As Exception

    End Try


    Dim Command As New SqlClient.SqlCommand(SQL, mySqlConnection)

    Try
      ' CloseConnection ties the connection's life to the reader, so closing the reader also
      ' closes mySqlConnection.
      myDataReader = Command.ExecuteReader(CommandBehavior.CloseConnection)

      ' Results depend on what comes back. With no rows the result stays Nothing rather than "". A
      ' NULL first column gives "". Otherwise the result is the first column of the first row,
      ' converted to String.
      If SafeDataReader(myDataReader) Then

        myDataReader.Read()

        If myDataReader(0) IsNot DBNull.Value Then
          GetSQLField = myDataReader(0)
        Else : GetSQLField = ""
          ' This path exits early, so it closes everything here because the shared cleanup below
          ' is skipped.
          CloseReaderAndConnection(myDataReader, mySqlConnection)
          Exit Function
        End If
      End If
    Catch ex As Exception
      ' Only these two exact message texts restart from TryConnect, and only once. Any other error falls through
      ' to cleanup, and the result stays Nothing.
      If Err.Description = "Invalid attempt to read when no data is present." AndAlso Not Retried Then
        Retried = True
        CloseReaderAndConnection(myDataReader, mySqlConnection)
        GoTo TryConnect
      End If
      If Err.Description = "Internal connection fatal error." AndAlso Not Retried Then
        Retried = True
        CloseReaderAndConnection(myDataReader, mySqlConnection)
        GoTo TryConnect
      End If
    End Try


    ' Cleanup runs after a value was read, after an empty result, and after any error that was not
    ' retried.
    Try
      If myDataReader IsNot Nothing AndAlso myDataReader.IsClosed = False Then
        myDataReader.Close()
      End If
      myDataReader = Nothing

      If mySqlConnection IsNot Nothing AndAlso mySqlConnection.State <> ConnectionState.Closed Then
        mySqlConnection.Close()
      End If
      mySqlConnection = Nothing

    Catch ex As Exception
    End Try


  End Function


  Public Function GetDBServer() As String

    Return GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "DBServer")

  End Function

  Public Function GetString(ByVal Computer As String, ByVal Hive As Microsoft.Win32.RegistryHive, ByVal SubKey As String, ByVal Value As String) As Object

    ' The default "" is returned when the subkey or value is missing, or when any registry call
    ' throws.
    GetString = ""

    Try
      Dim BaseKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey(Hive, Computer)

      Dim theSubKey As Microsoft.Win32.RegistryKey = BaseKey.OpenSubKey(SubKey, False)

      If Not (theSubKey Is Nothing) Then
        GetString = theSubKey.GetValue(Value, "")
        theSubKey.Close()

      Else : GetString = ""
      End If

    Catch ex As  Exception

    End Try

  End Function


  Public Sub RSTAsset(ByVal SQLSelect As String)
    Dim SQLComm As SqlClient.SqlCommand

    Try
      ' This first closes the previous reader and the shared connection, because an open reader
      ' would block a new command on oSQLConn.
      If myDataReader IsNot Nothing AndAlso myDataReader.IsClosed = False Then myDataReader.Close()
      If oSQLConn.State <> ConnectionState.Closed Then oSQLConn.Close()
    Catch ex As Exception
    End Try

    oSQLConn.ConnectionString = ConnectString

    ' Open errors are ignored. If ExecuteReader then fails, myDataReader keeps its previous,
    ' already closed reader.
    Try : oSQLConn.Open() : Catch ex As  Exception : End Try

    SQLComm = New SqlClient.SqlCommand(SQLSelect, oSQLConn)


    Try
      If myDataReader.IsClosed = False Then myDataReader.Close()
    Catch ex As Exception
    End Try

    Try
      ' With CloseConnection, the caller's closing of myDataReader also closes oSQLConn for the
      ' next call.
      myDataReader = SQLComm.ExecuteReader(CommandBehavior.CloseConnection)
    Catch ex As Exception
    End Try

  End Sub

  Public Function SafeDataReader(ByVal DataReader As SqlClient.SqlDataReader) As Boolean

    ' The function result defaults to False. It is True only when the reader exists, is open and
    ' has at least one row.
    If DataReader IsNot Nothing AndAlso DataReader.IsClosed = False AndAlso DataReader.HasRows Then
      SafeDataReader = True
    End If

  End Function

  Private Sub CloseReaderAndConnection(ByVal Reader As SqlClient.SqlDataReader, ByVal Conn As SqlClient.SqlConnection)
    Try
      If Reader IsNot Nothing AndAlso Reader.IsClosed = False Then Reader.Close()
      If Conn IsNot Nothing AndAlso Conn.State <> ConnectionState.Closed Then Conn.Close()
    Catch ex As Exception
    End Try
  End Sub

  Public Sub AssetCommand(ByVal SQL As String)

    Do

      Dim SQLComm As System.Data.SqlClient.SqlCommand = Nothing
      ' Each pass of the loop builds a fresh connection in the module-level CommandConn. The
      ' Finally block closes and disposes it whatever the outcome.
      CommandConn = New System.Data.SqlClient.SqlConnection(ConnectString)

      Try

        CommandConn.Open()

        Do While CommandConn.State <> ConnectionState.Open
          If CommandConn.State = ConnectionState.Closed Then
            CommandConn.ConnectionString = ConnectString
          End If
          CommandConn.Open()

        Loop


        SQLComm = New SqlClient.SqlCommand(SQL, CommandConn)
        SQLComm.CommandType = CommandType.Text

        If CommandConn.State <> ConnectionState.Open Then
          CommandConn.Open()
          While CommandConn.State <> ConnectionState.Open
          End While
        End If

        SQLComm.ExecuteNonQuery()

        SQLComm.Dispose()
        ' Leaving the loop still runs the Finally block, so the connection and command are
        ' released on success too.
        Exit Do

      Catch ex As Exception


        ' Only these exact message texts cause another attempt. Timeouts and any other error
        ' are rethrown.
        Select Case Err.Description
          Case "The connection was not closed. The connection's current state is connecting."
            GoTo TryCommandAgain
          Case "Object reference not set to an instance of an object."
            GoTo TryCommandAgain
          Case "Internal connection fatal error."
            GoTo TryCommandAgain
          Case "The ConnectionString property has not been initialized."
            GoTo TryCommandAgain
          Case "Invalid operation. The connection is closed."
            GoTo TryCommandAgain
          Case "ExecuteNonQuery requires an open and available Connection. The connection's current state is open."
            GoTo TryCommandAgain
          Case "Not allowed to change the 'ConnectionString' property. The connection's current state is open."
            GoTo TryCommandAgain
          Case "ExecuteNonQuery requires an open and available Connection. The connection's current state is closed."
            GoTo TryCommandAgain
          Case Else
            ' The error is rethrown to the caller after Finally has disposed of this attempt's
            ' connection.
            Throw
        End Select
      Finally
        If CommandConn IsNot Nothing Then
          If CommandConn.State <> ConnectionState.Closed Then
            CommandConn.Close()
          End If
          CommandConn.Dispose()
        End If
        CommandConn = Nothing

        If SQLComm IsNot Nothing Then SQLComm.Dispose()
        SQLComm = Nothing

      End Try
TryCommandAgain:
      'Do nothing, just try again.
    Loop

  End Sub

  ''' <summary>
  ''' Doubles each single quote so the text can sit inside a SQL string literal, for example it's
  ''' becomes it''s.
  ''' </summary>
  Public Function DoubleQuoteIt(ByVal Inny As String) As String
    On Error Resume Next
    Return Replace(Inny, "'", "''")
  End Function

End Module
