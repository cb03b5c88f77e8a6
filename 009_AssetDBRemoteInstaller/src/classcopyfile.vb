''' <summary>
''' Copies one file to a destination in chunks and raises PercentChanged after each chunk. CopyFile
''' first checks that the destination folder exists, using GetFolderPart and CheckNetworkPath, and
''' then streams the source into a newly created destination file. FileSource, FileDestination and
''' Computer must be set before CopyFile is called. Computer is passed back in every event and
''' selects the branch taken in CheckNetworkPath. Any failure is rethrown as one exception that
''' names both paths.
''' </summary>
Public Class ClassCopyFile
    Public FileSource As String
    Public FileDestination As String
    Public Computer As String
    Public Event PercentChanged(ByVal Computer As String, ByVal EventText As String, ByVal Progress As Double)
    Public Function CopyFile() As Boolean
        Dim BufferSize As Integer = 300000
        Dim Offset As Integer
        Dim Buffer(BufferSize - 1) As Byte
        Dim ReadStream As System.IO.Stream = Nothing
        Dim WriteStream As System.IO.Stream = Nothing
        ' Starts at 1 so the Do While loop runs at least once. The loop ends when Read returns 0.
        Dim BytesProcessed As Integer = 1
        Dim FileLength As Integer
        Dim FileX As System.IO.FileInfo = Nothing
        Try
            If CheckNetworkPath(GetFolderPart(FileDestination)) = True Then
                If System.IO.File.Exists(FileSource) Then
                    FileX = New System.IO.FileInfo(FileSource)
                    ' CInt raises an OverflowException for lengths above Integer.MaxValue, which
                    ' the Catch below wraps.
                    FileLength = CInt(FileX.Length)
                    ' Offset is still 0 here, so a source smaller than 300000 bytes gets a buffer
                    ' of exactly its size; for example, a 1000-byte file gets a 1000-byte buffer.
                    If FileLength - Offset > 0 Then ReDim Buffer(FileLength - Offset - 1)
                    ReadStream = New System.IO.FileStream(FileSource, IO.FileMode.Open, IO.FileAccess.Read)
                    WriteStream = New System.IO.FileStream(FileDestination, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
                    Do While BytesProcessed
                        BytesProcessed = ReadStream.Read(Buffer, 0, Buffer.Length)
                        If WriteStream Is Nothing = False Then WriteStream.Write(Buffer, 0, BytesProcessed)
                        Offset += BytesProcessed
                        ' Shrinks the buffer so the last Read asks for only the remaining bytes.
                        ' For a 700000-byte file, Offset is 600000 after two reads, 100000 bytes
                        ' remain, and the buffer becomes 100000 bytes.
                        If FileLength - Offset < Buffer.Length Then
                            If FileLength - Offset > 0 Then
                                ReDim Buffer(FileLength - Offset - 1)
                            Else
                                If WriteStream Is Nothing = False Then
                                    WriteStream.Close()
                                    WriteStream.Dispose()
                                    WriteStream = Nothing
                                End If
                                ReDim Buffer(0)
                            End If
                        End If
                        ' Format yields a string such as "25.00" for 150000 of 600000 bytes, which
                        ' is converted to Double for the event.
                        RaiseEvent PercentChanged(Computer, "Copying file", Format(Offset / FileLength * 100, "00.00"))
                    Loop
                    RaiseEvent PercentChanged(Computer, "File copied " & FileSource & ":" & FileDestination, 100)
                    Return True
                Else
                    Throw New Exception("Source File does not exist : " & FileSource)
                End If
            Else
                Throw New Exception("Destination path does not exist : " & GetFolderPart(FileDestination))
            End If
        Catch ex As Exception
            ' Also wraps the exceptions thrown above, so the caller always gets this message form.
            Throw New Exception("Error copying file : " & ex.Message & " File Destination = " & FileDestination & " : File Source = " & FileSource)
        Finally
            If ReadStream Is Nothing = False Then
                ReadStream.Close()
                ReadStream.Dispose()
            End If
            If WriteStream Is Nothing = False Then
                WriteStream.Close()
                WriteStream.Dispose()
            End If
        End Try
    End Function
    Private Function CheckNetworkPath(ByVal FullPath As String) As Boolean
        Try
            ' Both branches test the folder with Directory.Exists and log the result under the
            ' same event log source.
            If IsRunningOnLocal(Computer) = True Then
                Dim DestinationPath As String = FullPath
                If System.IO.Directory.Exists(DestinationPath) Then
                    EventLog.WriteEntry("AssetDB.Remote.Installer - Installation", "CheckNetworkPath : " & DestinationPath & " : Exists=True")
                    Return True
                Else
                    EventLog.WriteEntry("AssetDB.Remote.Installer - Installation", "CheckNetworkPath : " & DestinationPath & " : Exists=False")
                    Return False
                End If
            Else
                If System.IO.Directory.Exists(FullPath) Then
                    EventLog.WriteEntry("AssetDB.Remote.Installer - Installation", "CheckNetworkPath : " & FullPath & " : Exists=True")
                    Return True
                Else
                    EventLog.WriteEntry("AssetDB.Remote.Installer - Installation", "CheckNetworkPath : " & FullPath & " : Exists=False")
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Error with network path : " & ex.Message)
        End Try
    End Function
    Private Function GetFolderPart(ByVal FullPath As String) As String
        GetFolderPart = FullPath
        Try
            EventLog.WriteEntry("AssetDB.Remote.Installer - Installation", "GetFolderPart:Returning:" & FullPath.Substring(0, InStrRev(FullPath, "\") - 1))
            GetFolderPart = FullPath.Substring(0, InStrRev(FullPath, "\") - 1)
        Catch ex As Exception
        End Try
    End Function
End Class
