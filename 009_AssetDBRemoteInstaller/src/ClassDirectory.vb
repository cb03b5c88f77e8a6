''' <summary>
''' Copies a local directory to a path on a remote computer's share and deletes directories,
''' reporting each step through the DirectoryProgress event. CopyDirectory builds every destination
''' as a UNC path from the computer name and a destination path, creates it, and, when subfolders
''' are requested, recurses into each child before copying the current level's files. GetFileName
''' supplies the last path segment that names each copied file. Failures are never sent through the
''' event; each method throws a new exception whose message names the failing step, so callers must
''' catch them. Every progress call shown passes LightBlue.
''' </summary>
Public Class ClassDirectory

    'The directory progress event.  Raised when a remote directory is created,
    'when a file is copied or when a directory is deleted
    Public Event DirectoryProgress(ByVal Computer As String, ByVal Progress As String, ByVal BackColour As System.Drawing.Color)

    Public Sub CopyDirectory(ByVal Computer As String, ByVal SourcePath As String, ByVal DestinationPath As String, ByVal SubFolders As Boolean)
        Dim _File As String
        Dim _Files() As String
        Dim _Directories() As String
        Dim DestinationDirectory As String
        Try
            ' A missing source throws here, and the outer catch prefixes it, giving "Error in Copy
            ' Directory : Source Directory (X) does not exist".
            If System.IO.Directory.Exists(SourcePath) = True Then
                Try
                    RaiseEvent DirectoryProgress(Computer, "Creating Remote Directory : " & "\\" & Computer & "\" & DestinationPath, Color.LightBlue)
                    ' The destination is the UNC path "\\" + Computer + "\" + DestinationPath, so
                    ' DestinationPath must start with a share name. For Computer "PC1" and
                    ' DestinationPath "Share\App" this is "\\PC1\Share\App".
                    CreateDirectory("\\" & Computer & "\" & DestinationPath)
                    If SubFolders = True Then
                        _Directories = System.IO.Directory.GetDirectories(SourcePath)
                        If _Directories.Length > 0 Then
                            For Each _Directory As String In _Directories
                                ' Takes the child's path relative to SourcePath. For SourcePath
                                ' "C:\App" and child "C:\App\Bin", Substring(6) gives "\Bin", and
                                ' the next step trims it to "Bin". A SourcePath ending in "\"
                                ' yields "Bin" directly.
                                DestinationDirectory = _Directory.Substring(SourcePath.Length)
                                If DestinationDirectory.Substring(0, 1) = "\" Then
                                    DestinationDirectory = DestinationDirectory.Substring(1)
                                End If
                                If DestinationDirectory.Substring(DestinationDirectory.Length - 1, 1) = "\" Then
                                    DestinationDirectory = DestinationDirectory.Substring(0, DestinationDirectory.Length - 1)
                                End If
                                RaiseEvent DirectoryProgress(Computer, "Creating Remote Directory : " & "\\" & Computer & "\" & DestinationPath, Color.LightBlue)
                                ' The recursive call below receives this same destination and
                                ' creates it again before filling it.
                                CreateDirectory("\\" & Computer & "\" & DestinationPath & "\" & DestinationDirectory)
                                ' SubFolders is passed on unchanged, so the whole tree below is
                                ' walked depth first.
                                Call Me.CopyDirectory(Computer, SourcePath & "\" & DestinationDirectory, DestinationPath & "\" & DestinationDirectory, SubFolders)
                            Next
                            ' This level's files are copied only after every subdirectory has been
                            ' fully processed, so events for nested files arrive first.
                            _Files = System.IO.Directory.GetFiles(SourcePath, "*.*", System.IO.SearchOption.TopDirectoryOnly)
                            For Each _File In _Files
                                ' A failed copy stops the copy with its error.
                                Try
                                    RaiseEvent DirectoryProgress(Computer, "Copying File : " & _File & " : " & "\\" & Computer & "\" & DestinationPath & "\" & GetFileName(_File), Color.LightBlue)
                                    ' The overwrite flag is True, so files already at the
                                    ' destination are replaced.
                                    System.IO.File.Copy(_File, "\\" & Computer & "\" & DestinationPath & "\" & GetFileName(_File), True)
                                Catch _ex As Exception
                                    Throw New Exception("Error copying file : " & _File & " : " & _ex.Message)
                                End Try
                            Next
                        Else
                            ' With no subdirectories, only the files directly in SourcePath are
                            ' copied.
                            _Files = System.IO.Directory.GetFiles(SourcePath, "*.*", System.IO.SearchOption.TopDirectoryOnly)
                            For Each _File In _Files
                                Try
                                    DestinationDirectory = GetFileName(SourcePath)
                                    If DestinationDirectory.Length > 0 AndAlso DestinationDirectory.Substring(0, 1) = "\" Then
                                        DestinationDirectory = DestinationDirectory.Substring(1)
                                    End If
                                    If DestinationDirectory.Length > 0 AndAlso DestinationDirectory.Substring(DestinationDirectory.Length - 1, 1) = "\" Then
                                        DestinationDirectory = DestinationDirectory.Substring(0, DestinationDirectory.Length - 1)
                                    End If
                                    RaiseEvent DirectoryProgress(Computer, "Copying File : " & _File & " : " & "\\" & Computer & "\" & DestinationPath & "\" & GetFileName(_File), Color.LightBlue)
                                    System.IO.File.Copy(_File, "\\" & Computer & "\" & DestinationPath & "\" & GetFileName(_File), True)
                                Catch _ex As Exception
                                    Throw New Exception("Error copying file : " & _File & " : " & _ex.Message)
                                End Try
                            Next
                        End If
                    Else
                        ' With SubFolders False, only top-level files are copied and nothing below
                        ' them.
                        _Files = System.IO.Directory.GetFiles(SourcePath, "*.*", System.IO.SearchOption.TopDirectoryOnly)
                        For Each _File In _Files
                            Try
                                RaiseEvent DirectoryProgress(Computer, "Copying File : " & _File & " : " & "\\" & Computer & "\" & DestinationPath & "\" & GetFileName(_File), Color.LightBlue)
                                System.IO.File.Copy(_File, "\\" & Computer & "\" & DestinationPath & "\" & GetFileName(_File), True)
                            Catch _ex As Exception
                                Throw New Exception("Error copying file : " & _File & " : " & _ex.Message)
                            End Try
                        Next
                    End If
                Catch _ex As Exception
                    ' The bare Throw keeps the original exception, which the outer catch then
                    ' wraps.
                    Throw
                End Try
            Else
                Throw New Exception("Source Directory (" & SourcePath & ") does not exist")
            End If
        Catch _ex As Exception
            ' Each recursion level adds this prefix again. A file failing two levels down gives
            ' "Error in Copy Directory : Error in Copy Directory : Error copying file : ...".
            Throw New Exception("Error in Copy Directory : " & _ex.Message)
        End Try
    End Sub

    Private Function GetFileName(ByVal File As String) As String
        Dim Filename As String = ""
        Try
            ' InStrRev gives the 1-based position of the last "\", which as a 0-based Substring
            ' start begins just after it. For "C:\App\a.txt" it returns 7, giving "a.txt". With no
            ' "\" it returns 0 and the whole string comes back. A trailing "\" gives "". A "/" counts as
            ' well: Mono's GetFiles joins the file name with "/".
            Filename = File.Substring(Math.Max(InStrRev(File, "\"), InStrRev(File, "/")))
        Catch _ex As Exception
        End Try
        ' Any exception, including a Nothing input failing at Substring, leaves the empty default,
        ' so callers get "" instead of an error.
        GetFileName = Filename
    End Function


    ''' <summary>
    ''' Path is used exactly as given. Computer only appears in the progress events and never builds
    ''' the path.
    ''' </summary>
    Public Sub DeleteDirectory(ByVal Computer As String, ByVal Path As String)
        Try
            RaiseEvent DirectoryProgress(Computer, "Deleting Directory : " & Path, Color.LightBlue)
            ' A directory that does not exist is reported through the event, not thrown.
            If System.IO.Directory.Exists(Path) = True Then
                ' The recursive flag True removes all files and subdirectories along with the
                ' directory.
                System.IO.Directory.Delete(Path, True)
                RaiseEvent DirectoryProgress(Computer, "Deleted Directory : " & Path, Color.LightBlue)
            Else
                RaiseEvent DirectoryProgress(Computer, "Directory does not exist: " & Path, Color.LightBlue)
            End If
        Catch _ex As Exception
            Throw New Exception("Error deleting directory : " & _ex.Message)
        End Try
    End Sub
End Class
