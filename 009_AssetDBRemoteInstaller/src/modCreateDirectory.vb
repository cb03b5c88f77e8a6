Module modCreateDirectory

    ''' <summary>
    ''' Creates Path and any missing parents. An existing directory counts as success. Any
    ''' failure is rethrown with its message.
    ''' </summary>
    Sub CreateDirectory(ByVal Path As String)
        Try
            System.IO.Directory.CreateDirectory(Path)
        Catch ex As Exception
            Throw New Exception("Error creating directory : " & ex.Message)
        End Try
    End Sub

End Module
