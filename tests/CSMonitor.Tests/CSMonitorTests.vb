Imports System.IO
Imports System.Reflection
Imports Xunit

Public Class CSMonitorTests

    ' A tick reads the whole drop file into the queue, deletes the file and hands the first name on to a scan.
    ' The MachineInfo.exe beside the service is a script that records its arguments.
    <Fact>
    Public Sub TickQueuesTheNamesOfTheDropFileAndStartsTheFirst()
        Dim Folder As String = Path.GetDirectoryName(GetType(Global.CSMonitor.CSMonitor).Assembly.Location)
        Dim ArgsFile As String = Path.Combine(Path.GetTempPath(), "csmonitor-args-" & Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(Path.Combine(Folder, "MachineInfo.exe"), "#!/bin/sh" & vbLf & "echo ""$@"" > " & ArgsFile & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(Folder, "MachineInfo.exe") & """").WaitForExit()
        ' The service runs in its own folder (mono-service -d).
        Environment.CurrentDirectory = Folder
        Dim DropFile As String = Path.Combine(Path.GetTempPath(), "csmonitor-drop-" & Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllLines(DropFile, {"PC1", "PC2", "PC3"})
        Dim Monitor As New Global.CSMonitor.CSMonitor
        Dim Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim Queue As New ArrayList
        GetType(Global.CSMonitor.CSMonitor).GetField("FilePath", Flags).SetValue(Monitor, DropFile)
        GetType(Global.CSMonitor.CSMonitor).GetField("xArr", Flags).SetValue(Monitor, Queue)
        GetType(Global.CSMonitor.CSMonitor).GetField("MaxSimultaneousScans", Flags).SetValue(Monitor, 10)
        GetType(Global.CSMonitor.CSMonitor).GetField("SQLConnectString", Flags).SetValue(Monitor, "Data Source=127.0.0.1;Initial Catalog=CompulsionAsset;User Id=sa;Password=AssetDB1!;")
        Dim Tick As MethodInfo = GetType(Global.CSMonitor.CSMonitor).GetMethod("TimerTick", Flags)

        Tick.Invoke(Monitor, {Nothing, Nothing})

        Assert.False(File.Exists(DropFile))
        Assert.Equal({"PC2", "PC3"}, Queue.Cast(Of String)().ToArray())
        Dim Until As Date = Now.AddSeconds(10)
        While Not File.Exists(ArgsFile) AndAlso Now < Until
            Threading.Thread.Sleep(100)
        End While
        ' MachineInfo reads its settings from the registry: no password on its command line.
        Assert.Equal("PC1", File.ReadAllText(ArgsFile).Trim())

        ' A drop file that can't be deleted (immutable here) queues nothing on each tick, and its names once when it goes.
        File.WriteAllLines(DropFile, {"PC4", "PC5", "PC6"})
        Queue.Clear()
        Process.Start("chattr", "+i " & DropFile).WaitForExit()
        Try
            Tick.Invoke(Monitor, {Nothing, Nothing})
            Tick.Invoke(Monitor, {Nothing, Nothing})
            Assert.True(File.Exists(DropFile))
            Assert.Empty(Queue)
        Finally
            Process.Start("chattr", "-i " & DropFile).WaitForExit()
        End Try
        Tick.Invoke(Monitor, {Nothing, Nothing})
        Assert.Equal({"PC5", "PC6"}, Queue.Cast(Of String)().ToArray())
    End Sub

End Class
