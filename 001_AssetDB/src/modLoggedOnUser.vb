Imports System
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Security.Principal


Module modLoggedOnUser

    ''' <summary>
    ''' On success TokenHandle receives a token handle that must later be released with CloseHandle.
    ''' </summary>
    Public Declare Function OpenProcessToken Lib "advapi32.dll" (ByVal ProcessToken As IntPtr, ByVal DesiredAccess As TokenAccessLevels, ByRef TokenHandle As IntPtr) As Boolean

    Public Declare Function CloseHandle Lib "kernel32.dll" (ByVal hObject As IntPtr) As Boolean

    ''' <summary>
    ''' Returns the account name from the token of the first explorer process that works, or an
    ''' empty string when none is running or every attempt throws.
    ''' </summary>
    Public Function GetLoggedOnUser() As String

        Dim _processhandle As IntPtr
        Dim b As Boolean
        Dim mWindowsIdentity As WindowsIdentity

        GetLoggedOnUser = ""

        Try
            Try

                Dim proc As Process
                Dim procs() As Process = Process.GetProcessesByName("explorer")
                For Each proc In procs
                    Try
                        b = OpenProcessToken(proc.Handle, TokenAccessLevels.MaximumAllowed, _processhandle)
                        ' If the token was not opened the handle stays zero, the constructor
                        ' throws, and the Catch moves on to the next process.
                        mWindowsIdentity = New WindowsIdentity(_processhandle)
                        GetLoggedOnUser = mWindowsIdentity.Name
                        mWindowsIdentity.Dispose()
                        ' Exit Function still runs the Finally below, so the token handle is closed.
                        Exit Function
                    Catch ex As Exception
                        ' Closing and zeroing here means only one token is held at a time, and the
                        ' Finally will not close it twice.
                        If Not _processhandle = IntPtr.Zero Then
                            b = CloseHandle(_processhandle)
                            _processhandle = IntPtr.Zero
                        End If
                    End Try
                Next

            Catch ex As Exception

            End Try

        Finally
            ' Releases the token that was left open on the successful path.
            If Not _processhandle = IntPtr.Zero Then
                b = CloseHandle(_processhandle)
            End If
        End Try

    End Function

End Module
