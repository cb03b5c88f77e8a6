''' <summary>
''' Copies the file named first on the command line to the path named second, writing each
''' PercentChanged report to the console.
''' </summary>
Public Module modMain

    Private WithEvents Copier As ClassCopyFile

    Public Sub Main(ByVal Args() As String)
        Try
            Copier = New ClassCopyFile
            Copier.FileSource = Args(0)
            Copier.FileDestination = Args(1)
            Copier.Computer = Environment.MachineName
            Copier.CopyFile()
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Environment.ExitCode = 1
        End Try
    End Sub

    Private Sub Copier_PercentChanged(ByVal Computer As String, ByVal EventText As String, ByVal Progress As Double) Handles Copier.PercentChanged
        Console.WriteLine(EventText & " : " & Progress & "%")
    End Sub

End Module
