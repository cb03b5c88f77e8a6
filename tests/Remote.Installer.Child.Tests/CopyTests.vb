Imports System.IO
Imports Xunit

Public Class CopyTests

    ' 700000 bytes take three chunks of at most 300000; the copy must match and report each step.
    <Fact>
    Public Sub MainCopiesAFileLargerThanOneChunkAndReportsItsProgress()
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "ric-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Dim Data(699999) As Byte
        Call New Random(5).NextBytes(Data)
        File.WriteAllBytes(Path.Combine(Folder, "source.bin"), Data)
        Dim Output As New StringWriter
        Dim OldOut As TextWriter = Console.Out
        Console.SetOut(Output)
        Try
            Global.Remote.Installer.Child.modMain.Main({Path.Combine(Folder, "source.bin"), Path.Combine(Folder, "copy.bin")})
        Finally
            Console.SetOut(OldOut)
        End Try

        Assert.Equal(Data, File.ReadAllBytes(Path.Combine(Folder, "copy.bin")))
        Dim Lines As String() = Output.ToString.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal("Copying file : " & 42.86 & "%", Lines(0))
        Assert.Equal("Copying file : " & 85.71 & "%", Lines(1))
        Assert.StartsWith("File copied ", Lines(Lines.Length - 1))
    End Sub

End Class
