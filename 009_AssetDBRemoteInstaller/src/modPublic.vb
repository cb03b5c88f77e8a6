' Reports install progress for a computer and package: it posts a status line to a window through
' the Win32 SendMessage call and, when running on that computer itself, logs the status to the
' InstallHistory table through SingleCommand. IsRunningOnLocal decides whether any database work
' happens, and DoubleQuoteIt prepares text for SQL. The colour is both stored and used to set the
' Failure flag. Errors are caught inside ProgRep, so a failed report is not raised to the caller.
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.ServiceProcess

Module modPublic
    Public RemoteComputer As String

    ''' <summary>
    ''' ProgRep's ByRef parameter of the same name hides this field, so ProgRep uses only the value
    ''' passed in.
    ''' </summary>
    Public ListWindows As Int32
    Public FullComplete As Boolean

    ''' <summary>
    ''' The text argument is marshalled as a VB by-reference string so a .NET String can be passed
    ''' as the message text.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessageA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Function SendMessage(ByVal hwnd As Int32, ByVal Msg As Int32, _
        ByRef wParam As Int32, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpWindowName As String) _
        As Int32
    End Function

    Private Const WM_SETTEXT As Int16 = 12

    ''' <summary>
    ''' A zero ListWindows skips the window update. The text sent joins computer, progress and the
    ''' colour's ARGB integer with a separator character, so the receiver must split on it.
    ''' </summary>
    Public Sub ProgRep(ByRef ListWindows As Int32, ByRef Computer As String, ByRef Progress As String, ByVal BackColour As System.Drawing.Color, ByVal Package As String)
        Try
            If ListWindows Then SendMessage(ListWindows, WM_SETTEXT, 0, Computer & "Ð" & Progress & "Ð" & BackColour.ToArgb)
        Catch ex As Exception
        End Try

        Try
            ' Elsewhere only the window is updated.
            If IsRunningOnLocal(Computer) Then
                'Not taking the Copying file status in. Only the ones that passed successfully : File copied.
                If InStr(Progress, "Copying file : ") > 0 Then Exit Sub
                ' Both branches write the same row and flag updates, so every progress text except
                ' a "Copying file : " one is logged.
                If InStr(Progress, "File copied ") > 0 Then
                    Dim SqlStr As New System.Text.StringBuilder
                    SqlStr.Append("Insert into InstallHistory ([DateTime],[Computer],[Package],[Response],[Colour]) VALUES ('")
                    SqlStr.Append(Format(Now, "yyyy-MM-dd HH:mm:ss") & "','")
                    SqlStr.Append(DoubleQuoteIt(Computer) & "','")
                    SqlStr.Append(DoubleQuoteIt(Package) & "','")
                    SqlStr.Append(DoubleQuoteIt(Progress) & "','")
                    SqlStr.Append(BackColour.ToArgb & "')")
                    SingleCommand(SqlStr.ToString)
                    SqlStr.Length = 0
                    SqlStr = Nothing

                    ' Failure colours flag every row for this computer and package, not just the
                    ' new one. LightGreen resets them all to 0, and other colours leave the flag
                    ' as it is.
                    If BackColour = System.Drawing.Color.LightSalmon Or BackColour = System.Drawing.Color.LightPink Or BackColour = System.Drawing.Color.LightGray Then
                        SingleCommand("Update InstallHistory Set Failure = 1 where computer ='" & DoubleQuoteIt(Computer) & "' and package ='" & DoubleQuoteIt(Package) & "'")
                    End If

                    If BackColour = System.Drawing.Color.LightGreen Then
                        SingleCommand("Update InstallHistory Set Failure = 0 where computer ='" & DoubleQuoteIt(Computer) & "' and package ='" & DoubleQuoteIt(Package) & "'")
                    End If
                Else
                    Dim SqlStr As New System.Text.StringBuilder
                    SqlStr.Append("Insert into InstallHistory ([DateTime],[Computer],[Package],[Response],[Colour]) VALUES ('")
                    SqlStr.Append(Format(Now, "yyyy-MM-dd HH:mm:ss") & "','")
                    SqlStr.Append(DoubleQuoteIt(Computer) & "','")
                    SqlStr.Append(DoubleQuoteIt(Package) & "','")
                    SqlStr.Append(DoubleQuoteIt(Progress) & "','")
                    SqlStr.Append(BackColour.ToArgb & "')")
                    SingleCommand(SqlStr.ToString)
                    SqlStr.Length = 0
                    SqlStr = Nothing

                    If BackColour = System.Drawing.Color.LightSalmon Or BackColour = System.Drawing.Color.LightPink Or BackColour = System.Drawing.Color.LightGray Then
                        SingleCommand("Update InstallHistory Set Failure = 1 where computer ='" & DoubleQuoteIt(Computer) & "' and package ='" & DoubleQuoteIt(Package) & "'")
                    End If

                    If BackColour = System.Drawing.Color.LightGreen Then
                        SingleCommand("Update InstallHistory Set Failure = 0 where computer ='" & DoubleQuoteIt(Computer) & "' and package ='" & DoubleQuoteIt(Package) & "'")
                    End If
                End If

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Doubles each apostrophe so the value fits inside a single-quoted SQL literal, e.g. it's
    ''' becomes it''s.
    ''' </summary>
    Public Function DoubleQuoteIt(ByVal Inny As String)
        On Error Resume Next
        DoubleQuoteIt = Replace(Inny, "'", "''")
    End Function

    Public Function IsRunningOnLocal(ByVal Computer As String) As Boolean
        Try
            ' Case-insensitive comparison with the COMPUTERNAME environment variable; a mismatch
            ' or any exception leaves the result False.
            If UCase(SmallComputerName(Computer)) = UCase(Environ("COMPUTERNAME")) Then
                IsRunningOnLocal = True
                Exit Function
            End If
        Catch ex As Exception

        End Try
    End Function

End Module
