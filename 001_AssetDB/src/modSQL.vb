' Wraps SQL Server access through SqlClient for the rest of the program. It covers single-value
' reads, non-query commands that retry on a fixed set of error messages, a file upload stored as a
' binary parameter, and creation of data readers. Most routines open their own connection from the
' module-level ConnectString, which GetConnectionString rebuilds from registry values, and dispose
' it in Finally; GetSQLFieldOpen and SingleCommandOpen instead use a connection opened by
' OpenDatabaseConnection that the caller later passes to CloseDatabaseConnection. Several routines
' share module fields: RSTAsset runs whatever SQLSelect holds into myDataReader, and
' AssetCommandTables, CheckIfDatabaseExists, SingleCommand and SQLUpload each replace CommandConn,
' so those calls must not overlap. Errors are mostly absorbed, so callers see "", Nothing, False
' or an error message instead of an exception.
Imports System.ComponentModel
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Data.SqlClient
Imports System.Security.Principal


Module modSQL

    ''' <summary>
    ''' Statement that RSTAsset executes; callers set it before calling RSTAsset, and
    ''' CheckIfDatabaseExists overwrites it with its own command.
    ''' </summary>
    Public SQLSelect As String
    Public OldSelect As String
    ''' <summary>
    ''' Reader filled by RSTAsset with CommandBehavior.CloseConnection, so closing it also closes
    ''' oSQLConn. Before the first RSTAsset it is Nothing, and the IsClosed checks there throw into
    ''' their surrounding Try blocks.
    ''' </summary>
    Public myDataReader As SqlDataReader
    ''' <summary>
    ''' Shared by AssetCommandTables, CheckIfDatabaseExists, SingleCommand and SQLUpload; each
    ''' assigns a new connection here and disposes it when done.
    ''' </summary>
    Private CommandConn As SqlClient.SqlConnection
    ''' <summary>
    ''' Long-lived connection reused by every RSTAsset call; the locals of the same name in
    ''' GetSQLField and OpenDatabaseConnection shadow it.
    ''' </summary>
    Private oSQLConn As New SqlClient.SqlConnection

    ''' <summary>
    ''' Runs SQL on a private connection and returns the first column of the first row as text. A
    ''' missing row, any error, and a DBNull value all give "", because CStr of DBNull throws into
    ''' the empty Catch.
    ''' </summary>
    Public Function GetSQLField(ByVal SQL As String) As String
        Dim sReturn As String
        Dim oSQLConn As SqlClient.SqlConnection = Nothing
        Dim oSQLCommand As SqlClient.SqlCommand = Nothing
        Try
            ' Set before anything can throw, so the final Return yields "" when the Try fails.
            sReturn = ""

            oSQLConn = New SqlConnection(ConnectString)
            oSQLConn.Open()
            ' Open either returns with the state Open or throws, so this loop normally ends on its
            ' first check.
            Do
            Loop While oSQLConn.State <> ConnectionState.Open

            oSQLCommand = New SqlCommand(SQL, oSQLConn)


            ' ExecuteScalar gives Nothing when the query returns no rows; the check below then
            ' keeps "".
            Dim value As String = CStr(oSQLCommand.ExecuteScalar())

            If value IsNot Nothing Then
                sReturn = value
            End If
        Catch ex As Exception

        Finally
            ' Each disposal has its own Try so that a failure disposing the command still lets the
            ' connection close.
            Try
                If oSQLCommand IsNot Nothing Then _
                    oSQLCommand.Dispose()
            Catch ex As Exception

            End Try
            Try
                If oSQLConn IsNot Nothing Then
                    If oSQLConn.State <> ConnectionState.Closed Then
                        oSQLConn.Close()
                    End If
                    oSQLConn.Dispose()
                End If
            Catch ex As Exception

            End Try
        End Try
        Return sReturn
    End Function

    ''' <summary>
    ''' Returns an open connection that the caller owns and should release with
    ''' CloseDatabaseConnection; a failed Open returns Nothing.
    ''' </summary>
    Public Function OpenDatabaseConnection() As SqlClient.SqlConnection
        Dim oSQLConn As SqlClient.SqlConnection = Nothing
        Dim tempConn As SqlClient.SqlConnection = Nothing
        Try
            tempConn = New SqlConnection(ConnectString)
            tempConn.Open()
            Do
            Loop While tempConn.State <> ConnectionState.Open

            ' Assigned only after Open succeeds, so the caller receives either an open connection
            ' or Nothing, never a closed one.
            oSQLConn = tempConn
        Catch ex As Exception

        End Try

        Return oSQLConn
    End Function

    ''' <summary>
    ''' Accepts Nothing and ignores any exception from Close or Dispose.
    ''' </summary>
    Public Sub CloseDatabaseConnection(ByVal SQLConn As SqlClient.SqlConnection)

        Try
            If SQLConn IsNot Nothing Then
                ' Close the connection.
                ' Closing the connection could raise another exception
                ' including a ThreadAbortException.  We must not let that
                ' exception cancel us and leave the SqlConnection open.
                SQLConn.Close()
                SQLConn.Dispose()
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Same read as GetSQLField but on the caller's connection, which it reopens if needed and
    ''' leaves open. Unlike GetSQLField, a query with no rows returns Nothing rather than "", and a
    ''' SQLConn of Nothing ends in the Catch with "".
    ''' </summary>
    Public Function GetSQLFieldOpen(ByVal SQL As String, ByVal SQLConn As SqlClient.SqlConnection) As String
        Dim sReturn As String
        Dim oSQLCommand As SqlClient.SqlCommand = Nothing
        Try
            sReturn = ""

            If SQLConn.State <> ConnectionState.Open Then
                SQLConn.Open()
            End If
            Do
            Loop While SQLConn.State <> ConnectionState.Open

            oSQLCommand = New SqlCommand(SQL, SQLConn)

            ' The CStr result is assigned directly, without the Nothing check that GetSQLField
            ' performs.
            sReturn = CStr(oSQLCommand.ExecuteScalar())
        Catch ex As Exception

        Finally
            Try
                If oSQLCommand IsNot Nothing Then _
                    oSQLCommand.Dispose()
            Catch ex As Exception

            End Try
        End Try
        Return sReturn
    End Function


    ''' <summary>
    ''' Runs SQLSelect into myDataReader over the shared oSQLConn. The order matters: the previous
    ''' reader and connection are closed first, the connection string is reset only while closed,
    ''' and the reader takes CommandBehavior.CloseConnection so that closing myDataReader releases
    ''' oSQLConn. If execution fails, the error is reported and myDataReader keeps the earlier,
    ''' already closed reader (or Nothing), which SafeDataReader and SQLTableExists both report as
    ''' False.
    ''' </summary>
    Sub RSTAsset()


        If DebugLogOn = True Then
            DebugLog("RSTAsset : " & SQLSelect)
        End If
    
        Dim cmd As SqlClient.SqlCommand

        Try
            ' Closing the old reader also closes oSQLConn, because it was opened with
            ' CloseConnection; the state check below covers the case with no reader.
            If myDataReader.IsClosed = False Then
                myDataReader.Close()
            End If

            If oSQLConn.State <> ConnectionState.Closed Then
                oSQLConn.Close()
            End If

        Catch ex As Exception

        End Try

        ' ConnectionString may only be changed on a closed connection, which the block above
        ' arranges.
        oSQLConn.ConnectionString = ConnectString
        Try
            ' A failed Open is ignored here; ExecuteReader then throws and the failure is reported
            ' below.
            oSQLConn.Open()
        Catch ex As Exception

        End Try
        cmd = New SqlClient.SqlCommand(SQLSelect, oSQLConn)

        Try
            If myDataReader.IsClosed = False Then
                myDataReader.Close()
            End If
        Catch ex As Exception

        End Try

        Try
            myDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)

        Catch ex As Exception

            ' Err.Description carries the same text as ex.Message; the function returns without
            ' touching myDataReader.
            ReportScanError("N/A", "N/A", "Database Error", Err.Description, SQLSelect)
            Return

        End Try


    End Sub

    ''' <summary>
    ''' Runs a non-query on a fresh CommandConn and returns True on success. The parameter shadows
    ''' the module-level SQLSelect. Every failure returns the default False, but only errors that
    ''' are not primary-key violations are reported and shown in the status label.
    ''' </summary>
    Public Function AssetCommandTables(ByVal SQLSelect As String) As Boolean

        ' Declared as Object, so CommandType and ExecuteNonQuery below are late-bound calls on the
        ' SqlCommand.
        Dim NewRST As Object

        CommandConn = New SqlConnection(ConnectString)
        Try

            CommandConn.Open()

            NewRST = New SqlCommand(SQLSelect, CommandConn)
            With NewRST
                .CommandType = CommandType.Text
            End With

            NewRST.ExecuteNonQuery()
            NewRST.Dispose()

            Return True

        Catch ex As Exception
            ' A duplicate-key insert is treated as expected: nothing is reported and the result
            ' stays False.
            If InStr(Err.Description, "PRIMARY KEY") > 0 Then
            Else
                AssetCommandTables = False
                
                ReportScanError("N/A", "N/A", "AssetCommand Error", Err.Description, SQLSelect)
                frmCreateAssetDB.ToolStripStatusLabel1.Text = ex.Message
            End If
        Finally
            ' Dispose also closes the connection, and it runs after the Return True above as well.
            If CommandConn IsNot Nothing Then
                CommandConn.Dispose()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Builds its own connection string from the registry, connects with the fixed catalog as
    ''' Initial Catalog, and runs sp_helpdb on that database. Returns True only if both the
    ''' connection and the command succeed. It does not update ConnectString; GetConnectionString
    ''' does that.
    ''' </summary>
    Public Function CheckIfDatabaseExists() As Boolean


        Try

            DebugLog("Function : CheckIfDatabaseExists")

            ' Overwrites the module-level SQLSelect, so a later RSTAsset would run this command
            ' unless SQLSelect is set again.
            SQLSelect = "exec sp_helpdb 'CompulsionAsset'"
            Dim SQLConnectString As String
            Dim SQLLogString As String
            Dim DBInstanceName As String = ""
            ' The current-user hive is read first, and the local-machine hive is used only when
            ' that value is empty.
            DBInstanceName = CStr(GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "DBServer", False))
            If DBInstanceName.Length = 0 Then
                DBInstanceName = CStr(GetString("", Microsoft.Win32.RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "DBServer", False))
            End If

            Dim ConnectStringType As String = CStr(GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "ConnectStringType", False))
            If ConnectStringType.Length = 0 Then
                ConnectStringType = CStr(GetString("", Microsoft.Win32.RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "ConnectStringType", False))
            End If

            ' Any value other than this exact text, including an empty one, selects integrated
            ' security. Username and password are read only from the current-user hive, with no
            ' local-machine fallback.
            If (ConnectStringType <> "SQL Authenication") Then
                SQLConnectString = "Data Source=" & DBInstanceName & ";Initial Catalog=CompulsionAsset" & ";Trusted_Connection=yes" & ";Application Name=AssetDB"
                SQLLogString = SQLConnectString
            Else
                Dim SQLUsername As String = CStr(GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLUserName", False))
                Dim SQLPassword As String = CStr(GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLPassword", False))

                SQLConnectString = "Data Source=" & DBInstanceName & ";Initial Catalog=CompulsionAsset" & ";User Id=" & SQLUsername _
                    & ";Password=" & SQLPassword & ";"
                ' Same string with the password replaced by asterisks; only this version goes to
                ' DebugLog and ReportScanError.
                SQLLogString = "Data Source=" & DBInstanceName & ";Initial Catalog=CompulsionAsset" & ";User Id=" & SQLUsername _
                    & ";Password=*****;"
            End If

            DebugLog("SQLConnectString : " & SQLLogString)


            Dim NewRST As Object

            Try
                CommandConn = New SqlConnection(SQLConnectString)
                CommandConn.Open()
                NewRST = New SqlCommand(SQLSelect, CommandConn)
                With NewRST
                    .CommandType = CommandType.Text
                End With

                NewRST.ExecuteNonQuery()
                NewRST.Dispose()

                ' Returning from inside the Try still runs the Finally, which closes and disposes
                ' CommandConn.
                Return True
            Catch ex As Exception
                DebugLog("Error in CheckIfDatabaseExists(1) : " & ex.Message)
                ReportScanError("N/A", "N/A", "Database Error", Err.Description, SQLLogString)
                CheckIfDatabaseExists = False
            Finally
                If CommandConn IsNot Nothing Then
                    CommandConn.Close()
                    CommandConn.Dispose()
                End If
            End Try

        Catch ex As Exception
            ' Catches failures outside the inner Try, such as the registry reads; the function
            ' then returns its default False.
            DebugLog("Error in CheckIfDatabaseExists(2) : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' True only for a reader that exists, is open and has at least one row; use it before looping
    ''' over Read on myDataReader.
    ''' </summary>
    Public Function SafeDataReader(ByVal DataReader As SqlDataReader) As Boolean

        If DataReader Is Nothing = False Then
            If DataReader.IsClosed = False Then
                If DataReader.HasRows = True Then
                    Return True
                End If
            End If
        End If

        Return (False)

    End Function
    ''' <summary>
    ''' Unlike SafeDataReader, it ignores HasRows, so an open reader with zero rows still gives
    ''' True. This separates an empty result from a failed RSTAsset, which leaves a closed reader or
    ''' Nothing.
    ''' </summary>
    Public Function SQLTableExists(ByVal DataReader As SqlDataReader) As Boolean

        If DataReader Is Nothing = False Then
            If DataReader.IsClosed = False Then
                Return True
            End If
        End If

        Return (False)

    End Function

    ''' <summary>
    ''' Runs a non-query on a fresh CommandConn and returns "" on success, or the error message for
    ''' errors it does not handle. Listed connection errors retry without limit, a primary-key
    ''' violation is logged and returns "", and timeouts retry until the fifth one. For example,
    ''' SQLTimeOuts reaches 1 through 4 on the first four timeouts and retries each time; on the
    ''' fifth it is 5, the Select ends and the function returns "".
    ''' </summary>
    Public Function SingleCommand(ByVal SQL As String) As String
        If DebugLogOn = True Then
            DebugLog("SingleCommand : " & SQL)
        End If
        SingleCommand = ""
        Dim oSQLCommand As SqlClient.SqlCommand
        ' Declared above the label so the timeout count carries across retries.
        Dim SQLTimeOuts As Integer
' Retry target: each pass builds a new command and connection.
Try_again:
        oSQLCommand = Nothing

        CommandConn = New SqlConnection(ConnectString)


        Try
            CommandConn.Open()

            ' Reopens until Open, reapplying ConnectString whenever the connection has fallen back
            ' to Closed.
            Do While CommandConn.State <> ConnectionState.Open
                DebugLog("SingleCommand : Waiting for connection to SQL to open(1) : : " & SQL)
                If CommandConn.State = ConnectionState.Closed Then
                    CommandConn.ConnectionString = ConnectString
                End If
                CommandConn.Open()
            Loop

            oSQLCommand = New SqlCommand(SQL, CommandConn)
            With oSQLCommand
                .CommandType = CommandType.Text
            End With

            If CommandConn.State <> ConnectionState.Open Then
                CommandConn.Open()
                Do While CommandConn.State <> ConnectionState.Open
                    DebugLog("SingleCommand : Waiting for connection to SQL to open(2) : : " & SQL)
                Loop
            End If

            oSQLCommand.ExecuteNonQuery()
            oSQLCommand.Dispose()

            DebugLog("SingleCommand : " & SQL & "::SUCCESS")

        Catch ex As Exception
            ' Matches the exact English exception text; any other wording falls to Case Else.
            Select Case Err.Description
                Case "The connection was not closed. The connection's current state is connecting."
                    DebugLog("SingleCommand : Error : The connection was not closed. The connection's current state is connecting : : " & SQL)
                    GoTo Try_again

                Case "Object reference not set to an instance of an object."
                    DebugLog("SingleCommand : Error : Object reference not set to an instance of an object : : " & SQL)
                    GoTo Try_again

                Case "Internal connection fatal error."
                    DebugLog("SingleCommand : Error : Internal connection fatal error : : " & SQL)
                    GoTo Try_again

                Case "The ConnectionString property has not been initialized."
                    ' Rebuilds ConnectString from the registry so the retry's new connection picks
                    ' it up.
                    GetConnectionString()
                    DebugLog("SingleCommand : Error : The ConnectionString property has not been initialized : : " & SQL)
                    GoTo Try_again

                Case "Invalid operation. The connection is closed."
                    DebugLog("SingleCommand : Error : Invalid operation. The connection is closed : : " & SQL)
                    GoTo Try_again

                Case "ExecuteNonQuery requires an open and available Connection. The connection's current state is open."
                    DebugLog("SingleCommand : Error : ExecuteNonQuery requires an open and available Connection. The connection's current state is open : : " & SQL)
                    GoTo Try_again

                Case "Not allowed to change the 'ConnectionString' property. The connection's current state is open."
                    DebugLog("SingleCommand : Error : Not allowed to change the 'ConnectionString' property. The connection's current state is open : : " & SQL)
                    GoTo Try_again

                Case "ExecuteNonQuery requires an open and available Connection. The connection's current state is closed."
                    DebugLog("SingleCommand : Error : ExecuteNonQuery requires an open and available Connection. The connection's current state is closed : : " & SQL)
                    GoTo Try_again

                Case "A transport-level error has occurred during connection clean-up. (provider: TCP Provider, error: 0 - The specified network name is no longer available.)Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding."
                    DebugLog("SingleCommand : Error : A transport-level error has occurred during connection clean-up. (provider: TCP Provider, error: 0 - The specified network name is no longer available.)Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding. : : " & SQL)
                    GoTo Try_again

                Case "Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding."
                    DebugLog("SingleCommand : Error : Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding : : " & SQL)
                    EventLog.WriteEntry("AssetDB", "SingleCommand : Error : Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding : : " & SQL)
                    SQLTimeOuts = SQLTimeOuts + 1
                    If SQLTimeOuts < 5 Then
                        GoTo Try_again
                    End If

                Case Else
                    ' A primary-key violation counts as success: it is logged only, and "" is
                    ' returned.
                    If InStr(Err.Description, "Violation of PRIMARY KEY ") > 0 Then
                        DebugLog("SingleCommand : Error : Violation of PRIMARY KEY : : " & SQL)
                    Else
                        DebugLog("SingleCommand : Error : " & ex.Message & " : : " & SQL)
                        Return ex.Message
                    End If

            End Select

        Finally
            ' Finally also runs when a GoTo leaves the Catch, so each failed attempt's command and
            ' connection are disposed before the label creates new ones.
            If oSQLCommand IsNot Nothing Then
                oSQLCommand.Dispose()
            End If
            If CommandConn IsNot Nothing Then
                If CommandConn.State <> ConnectionState.Closed Then
                    CommandConn.Close()
                End If
            End If
            If CommandConn IsNot Nothing Then
                CommandConn.Dispose()
            End If
        End Try


        Return ""

    End Function
    ''' <summary>
    ''' Runs a command on a connection the caller opened and still owns. This routine opens SQLConn
    ''' again when it has closed but never closes it, and errors are only logged, never returned.
    ''' </summary>
    Public Sub SingleCommandOpen(ByVal SQL As String, ByVal SQLConn As SqlClient.SqlConnection)
        ' Logs with the same prefix as SingleCommand, so log lines from the two routines look
        ' alike.
        If DebugLogOn = True Then
            DebugLog("SingleCommand : " & SQL)
        End If
        ' Declared above the label, so up to five timeouts are counted across retries on the same
        ' SQLConn.
        Dim SQLTimeOuts As Integer
SingleCommand22:
        Dim oSQLCommand As SqlClient.SqlCommand = Nothing

        Try

            ' Only a Closed connection is reopened; any other non-Open state goes straight to the
            ' command.
            If SQLConn.State = ConnectionState.Closed Then SQLConn.Open()
            oSQLCommand = New SqlCommand(SQL, SQLConn)
            oSQLCommand.ExecuteNonQuery()
            oSQLCommand.Dispose()

            DebugLog("SingleCommand : " & SQL & "::SUCCESS")

        Catch ex As Exception
            Select Case Err.Description
                Case "The connection was not closed. The connection's current state is connecting."
                    DebugLog("SingleCommand : Error : The connection was not closed. The connection's current state is connecting : : " & SQL)
                    GoTo SingleCommand22

                Case "Object reference not set to an instance of an object."
                    DebugLog("SingleCommand : Error : Object reference not set to an instance of an object : : " & SQL)
                    GoTo SingleCommand22

                Case "Internal connection fatal error."
                    DebugLog("SingleCommand : Error : Internal connection fatal error : : " & SQL)
                    GoTo SingleCommand22

                Case "The ConnectionString property has not been initialized."
                    ' Updates the module-level ConnectString, not the connection string of the
                    ' SQLConn passed in.
                    GetConnectionString()
                    DebugLog("SingleCommand : Error : The ConnectionString property has not been initialized : : " & SQL)
                    GoTo SingleCommand22

                Case "Invalid operation. The connection is closed."
                    DebugLog("SingleCommand : Error : Invalid operation. The connection is closed : : " & SQL)
                    GoTo SingleCommand22

                Case "ExecuteNonQuery requires an open and available Connection. The connection's current state is open."
                    DebugLog("SingleCommand : Error : ExecuteNonQuery requires an open and available Connection. The connection's current state is open : : " & SQL)
                    GoTo SingleCommand22

                Case "Not allowed to change the 'ConnectionString' property. The connection's current state is open."
                    DebugLog("SingleCommand : Error : Not allowed to change the 'ConnectionString' property. The connection's current state is open : : " & SQL)
                    GoTo SingleCommand22

                Case "ExecuteNonQuery requires an open and available Connection. The connection's current state is closed."
                    DebugLog("SingleCommand : Error : ExecuteNonQuery requires an open and available Connection. The connection's current state is closed : : " & SQL)
                    GoTo SingleCommand22

                Case "A transport-level error has occurred during connection clean-up. (provider: TCP Provider, error: 0 - The specified network name is no longer available.)Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding."
                    DebugLog("SingleCommand : Error : A transport-level error has occurred during connection clean-up. (provider: TCP Provider, error: 0 - The specified network name is no longer available.)Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding. : : " & SQL)
                    GoTo SingleCommand22

                Case "Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding."
                    DebugLog("SingleCommand : Error : Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding : : " & SQL)
                    EventLog.WriteEntry("AssetDB", "SingleCommand : Error : Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding : : " & SQL)
                    SQLTimeOuts = SQLTimeOuts + 1
                    If SQLTimeOuts < 5 Then
                        GoTo SingleCommand22
                    End If

                Case Else
                    If InStr(Err.Description, "Violation of PRIMARY KEY ") > 0 Then
                        ' Primary-key violations and unlisted errors are both logged only; the
                        ' caller gets no signal either way.
                        DebugLog("SingleCommand : Error : Violation of PRIMARY KEY : : " & SQL)
                    Else
                        DebugLog("SingleCommand : Error : " & ex.Message & " : : " & SQL)
                    End If

            End Select
        Finally
            ' Runs on every exit, including a GoTo retry, so no command from an earlier attempt is
            ' left behind.
            If oSQLCommand Is Nothing = False Then
                oSQLCommand.Dispose()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Writes ConnectString, which every routine here except CheckIfDatabaseExists uses, from the
    ''' same registry lookups that CheckIfDatabaseExists makes. On any exception ConnectString keeps
    ''' its previous value. SingleCommand and SingleCommandOpen call it when they find the
    ''' connection string uninitialised.
    ''' </summary>
    Public Sub GetConnectionString()

        Try
            
            Dim SQLConnectString As String
            Dim DBInstanceName As String = ""
            DBInstanceName = CStr(GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "DBServer", False))
            If DBInstanceName.Length = 0 Then
                DBInstanceName = CStr(GetString("", Microsoft.Win32.RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "DBServer", False))
            End If

            Dim ConnectStringType As String = CStr(GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "ConnectStringType", False))
            If ConnectStringType.Length = 0 Then
                ConnectStringType = CStr(GetString("", Microsoft.Win32.RegistryHive.LocalMachine, "Software\Compulsion\AssetDB", "ConnectStringType", False))
            End If

            ' The same exact-text test as in CheckIfDatabaseExists selects SQL authentication;
            ' anything else gives a trusted connection.
            If (ConnectStringType <> "SQL Authenication") Then
                SQLConnectString = "Data Source=" & DBInstanceName & ";Initial Catalog=CompulsionAsset" & ";Trusted_Connection=yes" & ";Application Name=AssetDB"
            Else
                Dim SQLUsername As String = CStr(GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLUserName", False))
                Dim SQLPassword As String = CStr(GetString("", Microsoft.Win32.RegistryHive.CurrentUser, "Software\Compulsion\AssetDB", "SQLPassword", False))

                SQLConnectString = "Data Source=" & DBInstanceName & ";Initial Catalog=CompulsionAsset" & ";User Id=" & SQLUsername _
                    & ";Password=" & SQLPassword & ";"
            End If

            ConnectString = SQLConnectString

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reads the whole file at FilePath into memory and inserts one ClientFiles row with the name,
    ''' bytes, byte count, creation time and version. Returns True only when the insert succeeds. A
    ''' read failure, an unlisted error, a primary-key violation and a fifth timeout all give False.
    ''' Listed connection errors jump back to Step1 and start again with a new connection.
    ''' </summary>
    Public Function SQLUpload(ByVal FileName As String, ByVal FilePath As String, ByVal FileVersion As String) As Boolean
        Dim SQLTimeOuts As Integer

Step1:

        Dim ImageStream As FileStream = Nothing
        Dim oSQLCommand As SqlClient.SqlCommand = Nothing
  
        ' One-element placeholder; it is resized once the file length is known.
        Dim PhotoByte(0) As Byte


        Try
            

            CommandConn = New SqlConnection(ConnectString)

            CommandConn.Open()

            Do While CommandConn.State <> ConnectionState.Open
                If CommandConn.State = ConnectionState.Closed Then
                    CommandConn.ConnectionString = ConnectString
                End If
                CommandConn.Open()
            Loop

           ' Parameterised insert, so the file bytes and name travel as parameters rather than as
           ' SQL text.
           Dim SQLCommand As String = "INSERT INTO ClientFiles (Filename, FileData, FileSize, FileDate, FileVersion) VALUES (@Filename, @FileData, @FileSize, @FileDate, @FileVersion)"

            Try
                ImageStream = New FileStream(FilePath, FileMode.Open, FileAccess.Read)
                ' VB array bounds give the upper index, so Length - 1 sizes the array to exactly
                ' the file length. A 1000-byte file gives PhotoByte(999), which has 1000 elements;
                ' an empty file gives PhotoByte(-1), which has zero elements. A file too long for
                ' CInt throws and returns False.
                ReDim PhotoByte(CInt(ImageStream.Length - 1))
                ImageStream.Read(PhotoByte, 0, PhotoByte.Length)
                ImageStream.Close()
            Catch ex As Exception
                ' Returning here still runs the outer Finally, which closes and disposes
                ' CommandConn.
                Return False
            Finally
                If ImageStream IsNot Nothing Then
                    ImageStream.Dispose()
                End If
            End Try

            oSQLCommand = New SqlCommand(SQLCommand, CommandConn)
            With oSQLCommand
                .CommandType = CommandType.Text
            End With
            If CommandConn.State <> ConnectionState.Open Then
                CommandConn.Open()
                Do
                Loop While CommandConn.State <> ConnectionState.Open
            End If

            oSQLCommand.Parameters.AddWithValue("@FileName", FileName)
            ' Stores the array length, which equals the number of bytes in the file.
            oSQLCommand.Parameters.AddWithValue("@FileSize", PhotoByte.Length)
            oSQLCommand.Parameters.AddWithValue("@FileData", PhotoByte)
            ' Uses the file's creation time in local time, not its last-write time.
            oSQLCommand.Parameters.AddWithValue("@FileDate", File.GetCreationTime(FilePath))
            oSQLCommand.Parameters.AddWithValue("@FileVersion", FileVersion)

            oSQLCommand.ExecuteNonQuery()
            oSQLCommand.Dispose()
            Return True

        Catch ex As Exception
            ' The retry cases match the list in SingleCommand, but here they are not logged and do
            ' not call GetConnectionString.
            Select Case Err.Description
                Case "The connection was not closed. The connection's current state is connecting."
                    GoTo Step1

                Case "Object reference not set to an instance of an object."
                    GoTo Step1

                Case "Internal connection fatal error."
                    GoTo Step1

                Case "The ConnectionString property has not been initialized."
                    GoTo Step1

                Case "Invalid operation. The connection is closed."
                    GoTo Step1

                Case "ExecuteNonQuery requires an open and available Connection. The connection's current state is open."
                    GoTo Step1

                Case "Not allowed to change the 'ConnectionString' property. The connection's current state is open."
                    GoTo Step1

                Case "ExecuteNonQuery requires an open and available Connection. The connection's current state is closed."
                    GoTo Step1

                Case "A transport-level error has occurred during connection clean-up. (provider: TCP Provider, error: 0 - The specified network name is no longer available.)Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding."
                    GoTo Step1

                Case "Timeout expired.  The timeout period elapsed prior to completion of the operation or the server is not responding."
                    SQLTimeOuts = SQLTimeOuts + 1
                    If SQLTimeOuts < 5 Then
                        GoTo Step1
                    End If

                Case Else
                    ' Unlike SingleCommand, a primary-key violation reaches the final Return False
                    ' instead of counting as success.
                    If InStr(Err.Description, "Violation of PRIMARY KEY ") > 0 Then

                    Else
                        Return False
                    End If

            End Select

        Finally
            If CommandConn IsNot Nothing Then
                If CommandConn.State <> ConnectionState.Closed Then
                    CommandConn.Close()
                End If
                CommandConn.Dispose()
                ' Cleared so the next attempt after a GoTo starts from a new connection.
                CommandConn = Nothing
            End If
            If oSQLCommand IsNot Nothing Then
                oSQLCommand.Dispose()
            End If
            oSQLCommand = Nothing

        End Try

        Return (False)

    End Function
    ''' <summary>
    ''' Same test as SafeDataReader.
    ''' </summary>
    Public Function SafeDataReader1(ByVal DataReader As SqlDataReader) As Boolean

        If DataReader IsNot Nothing Then
            If DataReader.IsClosed = False Then
                If DataReader.HasRows = True Then
                    Return True
                End If
            End If
        End If

        Return (False)

    End Function
    ''' <summary>
    ''' Returns a reader opened with CommandBehavior.CloseConnection, so the caller must close the
    ''' reader to release its connection. Two specific errors cause a retry without limit from
    ''' Create_It with a new connection; any other error returns Nothing.
    ''' </summary>
    Public Function GetSQLDataReader(ByVal SQL As String) As SqlDataReader


Create_It:

        Dim conn As New SqlClient.SqlConnection
        conn.ConnectionString = ConnectString
        Dim readONLYdr As SqlClient.SqlDataReader = Nothing
        Dim start As Date = Now()
        Dim interval As New TimeSpan(0, 0, 20)
        Dim [end] As Date = Now() + interval

        Try
            ' An Open failure is ignored; ExecuteReader then fails and the Catch below handles it.
            conn.Open()
            Do
            Loop While conn.State <> ConnectionState.Open
        Catch ex As Exception

        End Try


        Dim readONLYsdrcmd As New SqlClient.SqlCommand(SQL, conn)

        Try
            readONLYdr = readONLYsdrcmd.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            ' Disposed before any retry, because the label creates a new connection and command.
            conn.Dispose()
            If Err.Description = "Invalid attempt to read when no data is present." Then
                GoTo Create_It
            ElseIf (Err.Description = "Internal connection fatal error.") Then
                GoTo Create_It
            End If
        End Try

        Return readONLYdr


    End Function

    ''' <summary>
    ''' Returns the named column of the current row as text, or "" when the value is DBNull, the
    ''' column does not exist, or the value cannot be converted. The reader must already be
    ''' positioned on a row by Read.
    ''' </summary>
    Public Function SafeDataItem(ByVal DR As SqlDataReader, ByVal ItemString As String) As String

        SafeDataItem = ""

        Try
            If (DR(ItemString) Is System.DBNull.Value) = False Then
                ' CType converts non-string values, so an integer column holding 42 gives "42".
                SafeDataItem = CType(DR(ItemString), String)
            End If
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Same lookup as SafeDataItem, but a DBNull, empty, missing or unconvertible value becomes the
    ''' text "&amp;nbsp" instead of "".
    ''' </summary>
    Public Function SafeDataWebItem(ByVal DR As SqlDataReader, ByVal ItemString As String) As String

        SafeDataWebItem = "&nbsp"


        Try
            If (DR(ItemString) Is System.DBNull.Value) = False Then
                SafeDataWebItem = CType(DR(ItemString), String)
            End If

            ' Also replaces values that exist but are empty strings, which SafeDataItem would
            ' return unchanged.
            If SafeDataWebItem.Length = 0 Then
                SafeDataWebItem = "&nbsp"
            End If

        Catch ex As Exception

        End Try

    End Function

End Module
