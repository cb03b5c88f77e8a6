Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.Win32
Imports Xunit

' Each test stores a package in SoftwareDeployment, runs AssetDB.Remote.Installer.exe "0~Computer~Package" as 001 and
' 011 start it, and reads what the steps did.
<Collection("RemoteInstaller")>
Public Class RemoteInstallerTests
    Implements IDisposable

    Const ConnectString As String = "Data Source=127.0.0.1;Initial Catalog=CompulsionAsset;User Id=sa;Password=AssetDB1!;"
    ReadOnly Package As String = "RI test " & Guid.NewGuid().ToString("N").Substring(0, 8)
    ReadOnly ThisComputer As String = Environment.GetEnvironmentVariable("COMPUTERNAME")

    Public Sub New()
        ' Closing the keys writes them to disk for the installer's own process
        Using Settings As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Compulsion\AssetDB")
            Settings.SetValue("DBServer", "127.0.0.1")
            Settings.SetValue("ConnectStringType", "SQL Authenication")
            Settings.SetValue("SQLUserName", "sa")
            Settings.SetValue("SQLPassword", "AssetDB1!")
        End Using
        ' A run on this computer takes the connect string of the scan service
        Using Service As RegistryKey = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Services\AssetDB Service\Parameters")
            Service.SetValue("ConnectString", ConnectString & "Application Name=AssetDB")
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Sql("Delete from SoftwareDeployment where PackageName = @Package", "@Package", Package)
        Sql("Delete from InstallHistory where Package = @Package", "@Package", Package)
    End Sub

    Private Function Sql(ByVal Text As String, ParamArray NamesAndValues() As Object) As DataTable
        Using Cn As New SqlConnection(ConnectString)
            Cn.Open()
            Dim Cmd As New SqlCommand(Text, Cn)
            For i As Integer = 0 To NamesAndValues.Length - 1 Step 2
                Cmd.Parameters.AddWithValue(CStr(NamesAndValues(i)), NamesAndValues(i + 1))
            Next
            Dim Table As New DataTable
            Table.Load(Cmd.ExecuteReader())
            Return Table
        End Using
    End Function

    Private Sub AddStep(ByVal StepOrder As Integer, ByVal StepType As String, ParamArray ColumnsAndValues() As Object)
        Dim Columns As String = "", Values As String = ""
        Dim Args As New List(Of Object) From {"@Package", Package, "@StepOrder", StepOrder, "@StepType", StepType}
        For i As Integer = 0 To ColumnsAndValues.Length - 1 Step 2
            Columns &= ",[" & ColumnsAndValues(i) & "]"
            Values &= ",@" & ColumnsAndValues(i)
            Args.AddRange({"@" & ColumnsAndValues(i), ColumnsAndValues(i + 1)})
        Next
        Sql("Insert into SoftwareDeployment ([PackageName],[StepOrder],[StepType]" & Columns & ") VALUES (@Package,@StepOrder,@StepType" & Values & ")", Args.ToArray)
    End Sub

    Private Sub Run(ByVal Computer As String)
        Dim Installer As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AssetDB.Remote.Installer.exe")
        Assert.True(Process.Start(Installer, "0~" & Computer & "~" & Package).WaitForExit(120000))
    End Sub

    Private Function History() As DataTable
        Return Sql("Select Response, Colour, Failure from InstallHistory where Computer = @Computer and Package = @Package", "@Computer", ThisComputer, "@Package", Package)
    End Function

    ' Create a directory, then copy a file into it, on this computer (\\COMPUTER\C$\... maps to /COMPUTER/C$/...).
    <Fact>
    Public Sub TwoStepPackageCopiesFileAndRecordsEachStep()
        Dim Folder As String = "C$\Temp\" & Package.Replace(" ", "")
        Dim Source As String = Path.Combine(Path.GetTempPath(), Package.Replace(" ", "") & ".txt")
        File.WriteAllText(Source, "package file " & Package)
        AddStep(1, "Create Directory", "Directory", Folder)
        AddStep(2, "Copy File", "FileSource", Source, "FileDestination", Folder & "\copied.txt")
        Try
            Run(ThisComputer)

            Assert.Equal("package file " & Package, File.ReadAllText("\\" & ThisComputer & "\" & Folder & "\copied.txt"))
            Dim Rows As DataTable = History()
            Dim Responses As String = String.Join("|", Rows.Rows.Cast(Of DataRow).Select(Function(R) CStr(R("Response"))))
            Assert.Contains("Creating Directory : \\" & ThisComputer & "\" & Folder, Responses)
            Assert.Contains("File copied " & Source, Responses)
            Assert.DoesNotContain("Copying file : ", Responses)
            Assert.Contains(Rows.Rows.Cast(Of DataRow), Function(R) CStr(R("Response")) = "Package installed successfully" AndAlso CInt(R("Colour")) = Color.LightGreen.ToArgb)
            Assert.All(Rows.Rows.Cast(Of DataRow), Sub(R) Assert.False(CBool(R("Failure"))))
        Finally
            File.Delete(Source)
            If Directory.Exists("\\" & ThisComputer & "\" & Folder) Then Directory.Delete("\\" & ThisComputer & "\" & Folder, True)
        End Try
    End Sub

    ' Copying into a folder that is not there fails before the copy: the package stops at that step, ends in the
    ' failure colour, and the whole run is marked as failed.
    <Fact>
    Public Sub FailingStepIsReportedInFailureColour()
        Dim Folder As String = "\\" & ThisComputer & "\C$\Temp\" & Package.Replace(" ", "")
        Directory.CreateDirectory(Folder)
        AddStep(1, "Copy File", "FileSource", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AssetDB.Remote.Installer.exe"), "FileDestination", "C$\Temp\" & Package.Replace(" ", "") & "\missing\never.exe")
        AddStep(2, "Create Directory", "Directory", "C$\Temp\" & Package.Replace(" ", "") & "\step2")
        Try
            Run(ThisComputer)

            Dim Rows As DataTable = History()
            Dim Last As DataRow = Rows.Rows.Cast(Of DataRow).Single(Function(R) CInt(R("Colour")) = Color.LightSalmon.ToArgb)
            Assert.StartsWith("Error copying file : Destination path does not exist : " & Folder & "\missing", CStr(Last("Response")))
            Assert.All(Rows.Rows.Cast(Of DataRow), Sub(R) Assert.True(CBool(R("Failure"))))
            Assert.False(Directory.Exists(Folder & "\step2"))
        Finally
            Directory.Delete(Folder, True)
        End Try
    End Sub

    ' A Copy Directory step that can't overwrite a file there (it is immutable) stops the package in the failure
    ' colour with the copy's error, instead of going on.
    <Fact>
    Public Sub CopyDirectoryThatCannotCopyAFileFails()
        Dim Name As String = Package.Replace(" ", "")
        Dim Source As String = Path.Combine(Path.GetTempPath(), Name)
        Dim Folder As String = "/" & ThisComputer & "/C$/Temp/" & Name
        Directory.CreateDirectory(Source)
        File.WriteAllText(Path.Combine(Source, "a.txt"), "new")
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Folder & "/a.txt", "old")
        Process.Start("chattr", "+i " & Folder & "/a.txt").WaitForExit()
        AddStep(1, "Copy Directory", "FileSource", Source, "FileDestination", "C$\Temp\" & Name)
        AddStep(2, "Create Directory", "Directory", "C$\Temp\" & Name & "\step2")
        Try
            Run(ThisComputer)

            Dim Last As DataRow = History().Rows.Cast(Of DataRow).Single(Function(R) CInt(R("Colour")) = Color.LightSalmon.ToArgb)
            Assert.StartsWith("Error in Copy Directory : Error copying file : " & Source, CStr(Last("Response")))
            Assert.False(Directory.Exists(Folder & "/step2"))
        Finally
            Process.Start("chattr", "-i " & Folder & "/a.txt").WaitForExit()
            Directory.Delete(Folder, True)
            Directory.Delete(Source, True)
        End Try
    End Sub

    ' A registry step, a service step and a process step on a stand-in host (tests/hosts, name in /etc/hosts) change
    ' that host; the process step stops the processes of its file name in any case and leaves the others.
    <Fact>
    Public Sub RegistryAndServiceStepsChangeStandInHost()
        Dim HostFile As String = Path.Combine(Environment.GetEnvironmentVariable("ASSETDB_HOSTS"), "rihost1.host")
        File.WriteAllText(HostFile, "# Stand-in host written by the remote installer tests" & vbLf &
            "[registry HKLM\System\CurrentControlSet\Control\ComputerName\ActiveComputerName]" & vbLf & "ComputerName=RIHOST1" & vbLf &
            "[service Spooler]" & vbLf & "DisplayName=Print Spooler" & vbLf & "State=Running" & vbLf &
            "[wmi Win32_Process]" & vbLf & "Name=Setup.exe" & vbLf & "ProcessId=2000" & vbLf &
            "[wmi Win32_Process]" & vbLf & "Name=explorer.exe" & vbLf & "ProcessId=1200" & vbLf)
        Dim Value As Integer = New Random().Next(1, 1000000)
        AddStep(1, "Set Registry Key", "RegistryHive", "HKEY_LOCAL_MACHINE", "RegistrySubkey", "SOFTWARE\RITest", "RegistryItem", "Count",
                "RegistryValue", CStr(Value), "RegistryValueType", "DWord")
        AddStep(2, "Stop Remote Service", "Arguments", "Spooler")
        AddStep(3, "Stop Remote Running Process(es)", "Filename", "SETUP.EXE")
        Try
            Run("rihost1")

            Assert.Equal(Value, RemoteRegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, "rihost1").OpenSubKey("SOFTWARE\RITest").GetValue("Count"))
            Assert.Contains("State=Stopped", File.ReadAllText(HostFile))
            Assert.DoesNotContain("Name=Setup.exe", File.ReadAllText(HostFile))
            Assert.Contains("Name=explorer.exe", File.ReadAllText(HostFile))
        Finally
            File.Delete(HostFile)
        End Try
    End Sub

End Class
