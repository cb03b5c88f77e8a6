' Copies the file at FileSource to FileDestination in chunks of up to 300000 bytes, raising
' PercentChanged with Computer after each chunk and once more at 100 when done. CopyFile first
' asks CheckNetworkPath whether the destination's folder exists, so callers must set all three
' public fields before calling it. Failures come back as a new Exception that carries only the
' original message.
Imports System.Text
Imports System.IO

Public Class ClassCopyFile

#Region "Inherits"
    Public FileSource As String
    Public FileDestination As String
    Public Computer As String
    Event PercentChanged(ByVal Computer As String, ByVal EventText As String, ByVal Progress As Double)

#End Region

#Region "Public"
    Public Function CopyFile() As Boolean
        Dim LngBytesSize As Integer = 300000

        Dim OldFile As Stream = Nothing
        Dim NewFile As Stream = Nothing
        Dim intBytesRead As Integer = 1
        Dim iInfo As IO.FileInfo = Nothing
        Dim lngFileSize As Integer
        Dim bRead() As Byte = New Byte(0 To LngBytesSize - 1) {}

        Try
            If CheckNetworkPath(FileDestination) Then

                iInfo = New IO.FileInfo(FileSource)
                lngFileSize = iInfo.Length

                OldFile = New FileStream(FileSource, FileMode.Open, IO.FileAccess.Read)
                NewFile = New FileStream(FileDestination, FileMode.Create, FileAccess.Write, FileShare.None)

                Dim countBytes As Integer

                ' The loop ends when a read returns 0, because a zero Integer converts to False.
                Do While intBytesRead
                    intBytesRead = OldFile.Read(bRead, 0, bRead.Length)
                    If Not NewFile Is Nothing Then NewFile.Write(bRead, 0, intBytesRead)
                    countBytes += intBytesRead

                    ' The buffer shrinks to the bytes still expected. For a 700000-byte file, i is
                    ' 100000 after two chunks, so the last read asks for exactly 100000.
                    Dim i As Integer = lngFileSize - countBytes
                    If i < bRead.Length Then
                        If i > 0 Then
                            ReDim bRead(0 To i - 1)
                        Else
                            ' Once everything is counted, the destination is closed and set to
                            ' Nothing so later writes are skipped. A one-byte buffer then makes
                            ' the next read return 0.
                            If NewFile IsNot Nothing Then
                                NewFile.Close()
                                NewFile.Dispose()
                                NewFile = Nothing
                            End If
                            ReDim bRead(0 To 0)
                        End If
                    End If

                    RaiseEvent PercentChanged(Computer, "Copying file", Format((countBytes / lngFileSize) * 100, "00.00"))

                Loop

            Else
                Throw New Exception("Destination path does not exist")
            End If

            RaiseEvent PercentChanged(Computer, "File copied " & FileSource & ":" & FileDestination, 100)
            Return True
        Catch ex As Exception
            Throw New Exception("Error copying file : " & ex.Message)
        Finally
            ' NewFile may already be Nothing here if the loop closed it.
            If OldFile IsNot Nothing Then
                OldFile.Close()
                OldFile.Dispose()
            End If

            If NewFile IsNot Nothing Then
                NewFile.Close()
                NewFile.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Swaps / for \, drops the last segment and tests the rest. For example, \\srv\share\app.msi
    ''' tests \\srv\share\.
    ''' </summary>
    Private Function CheckNetworkPath(ByVal Directory As Object) As Boolean
        Try
            Dim ArrStr As String() = Split(Replace(Directory, "/", "\"), "\")
            Dim sb As New StringBuilder
            For i As Integer = 0 To (ArrStr.Length - 2)
                sb.Append(ArrStr(i) & "\")
            Next

            Return System.IO.Directory.Exists(sb.ToString)
        Catch ex As Exception
            Throw New Exception("Error with network path : " & ex.Message)
        End Try
    End Function

#End Region

End Class
