' Deletes a file if it exists; a missing file still returns True, and other failures are rethrown
' with a prefix.
Imports System.IO

Module modDeleteFile

    Function DeleteFile(ByVal Path As String) As Boolean
        Try
            If File.Exists(Path) = True Then File.Delete(Path)
            Return True
        Catch ex As Exception
            Throw New Exception("Error deleting file : " & ex.Message)
        End Try
    End Function

End Module
