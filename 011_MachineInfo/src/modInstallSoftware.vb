Imports System.ComponentModel.Container
Imports System.Management
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Module modInstallSoftware

    ''' <summary>
    ''' Set when a package is picked and read by ProgressReport, so progress rows are recorded
    ''' against the package most recently launched from this module.
    ''' </summary>
    Private PackageName As String

    Public Sub CheckForSoftwareToInstall(Computer As String)

        'This module is called by the MachineInfo service.
        'It checks if the computer is subscribed to any SoftwareDeployment packages.
        'If the computer is subscribed to a package, the computer will be tested
        'against a number of rules. If the computer meets all rules, one of the
        'remaining packages is picked and the remote installer
        '(AssetDB.remote.installer.exe) is started for it.
        'The results of the install will be recorded in the InstallHistory table.
        'Here are the rules:
        '1) Is the computer subscribed to an active package? (the relationship is
        'managed in the SoftwareDeployment Table)
        '2) Does the computer already have the packaged software installed?
        '(determined by checking the Software table for the AddRemoveProgramsName
        'string recorded in the SoftwareDeployment Table)
        '3) Does the computer meet any filter rules? (filter rules are stored
        'in the InstallSQL column of the SoftwareDeployment table)
        '4) Has the computer failed to install this package?
        '(InstallHistory table)
        '5) Has this computer ever installed this package Successfully are the computer installed the package already?
        '(InstallHistory table)

        Dim rdr As SqlClient.SqlDataReader = Nothing
        Dim rdr2 As SqlClient.SqlDataReader = Nothing

        ' A missing or blank computer name ends the check before any database access.
        If Computer Is Nothing Then Exit Sub
        'If blank, exit the sub.
        If Computer.Length = 0 Then Exit Sub

        Try

            '--------------------------------------------------------------
            'Get the computer name from the predomainname, if this was
            'passed instead of a computer name.
            If InStr(Computer, ".") = 0 Then
                Computer = modSQL.GetSQLField(Computer, "Select Computer from Asset where predomainname ='" & DoubleQuoteIt(Computer) & "'")
            End If
            'Check if computer is in SoftwareInstallExemption table
            'if so, exit this sub and do not install software on this computer.
            If GetSQLField(Computer, "Select count (Computer) from SoftwareInstallExemption where computer = '" & DoubleQuoteIt(Computer) & "'") = "1" Then
                DebugOut(Computer, "Computer is in the SoftwareInstallExemption Table")
                Exit Sub
            End If
            Dim NewCollection As New ArrayList

            'Create a arraylist populated by all active packages.
            rdr = modSQL.GetSQLDataReader("SELECT DISTINCT PackageName FROM SoftwareDeployment WHERE (Active = 1)")
            If SafeDataReader(rdr) Then
                While rdr.Read
                    If DebugMI = True Then
                        DebugOut(Computer, "Potential active package added : " & rdr(0))
                    End If
                    NewCollection.Add(rdr(0))
                End While
            End If

            'Remove packages that are already installed on the computer
            Dim X As Integer
            Dim SoftwareValue As String
            Dim SoftwareCompare As String
            ' The lists are walked from the end so removing an item never shifts entries not yet
            ' visited. PackageName values are DISTINCT, so Remove by value drops the entry at X.
            X = NewCollection.Count - 1
            Do While X >= 0 'check each active package
                SoftwareValue = GetSQLField(Computer, "SELECT DISTINCT AddRemoveProgramsName FROM SoftwareDeployment WHERE (NOT (AddRemoveProgramsName IS NULL)) AND (PackageName = N'" & DoubleQuoteIt(CStr(NewCollection(X))) & "')")
                If SoftwareValue Is Nothing = False Then
                    If SoftwareValue.Length > 0 Then
                        ' The name is matched with a LIKE on both sides, so any installed software
                        ' whose name contains it counts as installed.
                        SoftwareCompare = GetSQLField(Computer, "SELECT COUNT(SoftComputer) FROM Software WHERE (Software LIKE '%" & DoubleQuoteIt(SoftwareValue) & "%') AND (SoftComputer = '" & DoubleQuoteIt(Computer) & "')")
                        ' Val gives 0 for an empty or non-numeric result, so a failed lookup
                        ' counts as not installed.
                        If Val(SoftwareCompare) > 0 Then
                            If DebugMI = True Then
                                DebugOut(Computer, "Potential active package removed (package is already installed): " & NewCollection(X))
                            End If
                            NewCollection.Remove(NewCollection(X))
                        End If
                    End If
                Else
                    If DebugMI = True Then
                        DebugOut(Computer, "Potential active package removed (no software string provided): " & NewCollection(X))
                    End If
                End If
                X -= 1
            Loop
            ' The package list is fully read by now, so the first reader can be closed.
            If rdr Is Nothing = False Then rdr.Close()
            'Remove packages denied due to filter
            Dim SQLFilter As String
            X = NewCollection.Count - 1
            Do While X >= 0
                ' Cleared so a failed lookup cannot reuse the previous package's filter.
                SQLFilter = ""
                SQLFilter = GetSQLField(Computer, "SELECT DISTINCT InstallSQL FROM SoftwareDeployment WHERE (NOT (InstallSQL IS NULL)) AND (PackageName = N'" & DoubleQuoteIt(CStr(NewCollection(X))) & "')")
                If SQLFilter Is Nothing = False Then
                    If SQLFilter.Length > 0 Then
                        'Create a SQLFilter to test if this computer matches the criteria.
                        SQLFilter = SQLFilter & " AND (Asset.Computer IN ('" & DoubleQuoteIt(Computer) & "'))"
                        rdr2 = GetSQLDataReader(SQLFilter)
                        If SafeDataReader(rdr2) Then
                            While rdr2.Read()
                                If DebugMI = True Then
                                    DebugOut(Computer, "Computer meets install request for " & NewCollection(X) & " : " & SafeDataItem(rdr2, "Computer"))
                                End If
                                If SafeDataItem(rdr2, "Computer") = Computer Then
                                    ' Jumping here skips the removal but still closes the reader.
                                    GoTo ComputerMatched
                                End If
                            End While
                            If DebugMI = True Then
                                DebugOut(Computer, "Potential active package removed (Computer does not exist in the selected SQL Filter): " & NewCollection(X))
                            End If
                            NewCollection.Remove(NewCollection(X))
ComputerMatched:
                            If rdr2 Is Nothing = False Then rdr2.Close()
                        Else
                            If DebugMI = True Then
                                DebugOut(Computer, "Potential active package removed (SQL Filter has not returned a valid DataReader, or the datareader did not return any records): " & NewCollection(X))
                            End If
                            NewCollection.Remove(NewCollection(X))
                            If rdr2 Is Nothing = False Then rdr2.Close()
                        End If
                    Else
                        If DebugMI = True Then
                            DebugOut(Computer, "Potential active package removed (No SQL Filter Found (1)): " & NewCollection(X))
                        End If
                        NewCollection.Remove(NewCollection(X))
                        If rdr2 Is Nothing = False Then rdr2.Close()
                    End If
                Else
                    If DebugMI = True Then
                        DebugOut(Computer, "Potential active package removed (No SQL Filter Found (2)): " & NewCollection(X))
                    End If
                    NewCollection.Remove(NewCollection(X))
                End If
                X -= 1
            Loop

            'Check if package has failed before - if so then remove from the scheduled collection
            Dim FailuresRecorded As Integer
            ' Only rows with Failure = 1 exclude the package. Rows whose Failure was never set do
            ' not.
            X = NewCollection.Count - 1

            Do While X >= 0
                FailuresRecorded = CStr(modSQL.GetSQLField(Computer, "SELECT COUNT(Computer) FROM InstallHistory WHERE (Failure = 1) AND (Package = N'" & DoubleQuoteIt(CStr(NewCollection(X))) & "') AND (Computer = N'" & DoubleQuoteIt(Computer) & "')"))
                If FailuresRecorded > 0 Then
                    If DebugMI = True Then
                        DebugOut(Computer, "Potential active package removed (Computer has already attempted install and recorded a failure): " & NewCollection(X))
                    End If
                    NewCollection.Remove(NewCollection(X))
                End If
                X -= 1
            Loop

            'Check if package has succeeded before - if so then remove from the scheduled collection
            Dim SuccessesRecorded As Integer
            X = NewCollection.Count - 1

            Do While X >= 0
                SuccessesRecorded = CStr(modSQL.GetSQLField(Computer, "SELECT COUNT(Computer) FROM InstallHistory WHERE (Failure = 0) AND (Package = N'" & DoubleQuoteIt(CStr(NewCollection(X))) & "') AND (Computer = N'" & DoubleQuoteIt(Computer) & "')"))
                If SuccessesRecorded > 0 Then
                    If DebugMI = True Then
                        DebugOut(Computer, "Potential active package removed (Computer has already attempted install and recorded a success): " & NewCollection(X))
                    End If
                    NewCollection.Remove(NewCollection(X))
                End If
                X -= 1
            Loop

            If NewCollection.Count > 0 Then
                'Now we have a collection of filtered packages - what to do next...

                SoftwareInstallComplete = False
                ' RandomNumber returns 1 to Count, so subtracting 1 gives a zero-based index. For
                ' example, with 3 packages Rnd() * 2 + 1 lies in [1, 3) and CShort rounds it to 1,
                ' 2 or 3. With a single package the index is always 0.
                PackageName = NewCollection(RandomNumber(NewCollection.Count) - 1)
                ' Earlier history rows for this computer and package are deleted first, because
                ' ProgressReport sets Failure on every row for the pair. This way only rows from
                ' this attempt are marked.
                SingleCommand("Delete from InstallHistory where computer='" & DoubleQuoteIt(Computer) & "' and Package ='" & DoubleQuoteIt(PackageName) & "'", Computer)

                Try

                    Dim Installinfo As New ProcessStartInfo

                    ' Arguments are passed to the installer as one tilde-delimited string.
                    Installinfo.Arguments = "0~" & Computer & "~" & PackageName
                    Installinfo.FileName = IO.Path.Combine(Application.StartupPath, "AssetDB.Remote.Installer.exe")
                    If DebugMI = True Then
                        DebugOut(Computer, "Installing required package : " & PackageName & vbNewLine & Installinfo.Arguments)
                    End If

                    EventLog.WriteEntry("AssetDB - MachineInfo", "Installing required package : " & PackageName & vbNewLine & Installinfo.Arguments, EventLogEntryType.Information)
                    Debug.Print(Application.StartupPath & "\AssetDB.remote.installer.exe")
                    Process.Start(Installinfo)

                    ' Pauses the calling thread for 5 seconds after launch. It does not wait for
                    ' the installer to exit.
                    System.Threading.Thread.Sleep(5000)

                    SoftwareInstallComplete = True

                Catch ex As Exception
                    If modPublic.DebugMI = True Then DebugOut(Computer, "Error in CheckForSoftwareToInstall : " & ex.Message)
                End Try

            End If

        Catch ex As Exception
            If modPublic.DebugMI = True Then DebugOut(Computer, "Error in CheckForSoftwareToInstall(2) : " & ex.Message)
        Finally
            ' Closes the readers on every path, including the early exit for exempt computers.
            If rdr Is Nothing = False Then rdr.Close()
            If rdr2 Is Nothing = False Then rdr2.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Writes one InstallHistory row per message, except file-copy messages. The colour is stored
    ''' as its ARGB integer. LightSalmon marks every row for the computer and package as failed, and
    ''' LightGreen marks them as succeeded.
    ''' </summary>
    Private Sub ProgressReport(ByVal Computer As String, ByVal Text As String, BackColour As Color)

        Debug.Print(Computer & ":" & Text)
        If InStr(Text, "Copying file : ") > 0 Then Exit Sub
        Dim SQLI As New Text.StringBuilder
        SQLI.Append("Insert into InstallHistory ([DateTime],[Computer],[Package],[Response],[Colour]) VALUES ('")
        ' A fixed yyyy-MM-dd HH:mm:ss format keeps the date string the same whatever the regional
        ' settings.
        SQLI.Append(Format(Now, "yyyy-MM-dd HH:mm:ss") & "','")
        SQLI.Append(DoubleQuoteIt(Computer) & "','")
        SQLI.Append(DoubleQuoteIt(PackageName) & "','")
        SQLI.Append(DoubleQuoteIt(Text) & "','")
        SQLI.Append(BackColour.ToArgb & "')")
        modSQL.SingleCommand(SQLI.ToString, Computer)
        SQLI.Length = 0
        SQLI = Nothing
        If BackColour = Color.LightSalmon Then
            'Red
            SingleCommand("Update InstallHistory Set Failure = 1 where computer ='" & DoubleQuoteIt(Computer) & "' and package ='" & DoubleQuoteIt(PackageName) & "'", Computer)
            modPublic.SoftwareInstallComplete = True
        End If

        If BackColour = Color.LightGreen Then
            'Green
            SingleCommand("Update InstallHistory Set Failure = 0 where computer ='" & DoubleQuoteIt(Computer) & "' and package ='" & DoubleQuoteIt(PackageName) & "'", Computer)
            modPublic.SoftwareInstallComplete = True

        End If


    End Sub

    ''' <summary>
    ''' Max must be at least 1. Randomize reseeds from the system timer on every call.
    ''' </summary>
    Public Function RandomNumber(Max As Short) As Short
        Randomize()
        Return CShort(Rnd() * (Max - 1) + 1)
    End Function
End Module
