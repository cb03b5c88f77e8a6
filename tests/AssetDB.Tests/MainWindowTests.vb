Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports Xunit

' The main window against the SQL Server stand-in (127.0.0.1, sa), with the settings the database wizard records.
' Its rows are computers named MAINWIN-*.
<Collection("AssetDB database")>
Public Class MainWindowTests
    Implements IDisposable

    Private ReadOnly Window As frmMain

    Public Sub New()
        UseTestDatabase()
        For Each Table As String In {"Asset where Computer", "DriveHistory where DriveComputer", "Software where SoftComputer"}
            SingleCommand("Delete from " & Table & " like 'MAINWIN-%'")
        Next
        SingleCommand("Insert into Asset (Computer, [IP Address], LoggedOn, archived) values ('MAINWIN-ALPHA', '10.250.1.1', 'CORP\walpha', 0)")
        SingleCommand("Insert into Asset (Computer, [IP Address], LoggedOn, archived) values ('MAINWIN-BRAVO', '10.250.2.2', 'CORP\wbravo', 0)")
        SingleCommand("Insert into Asset (Computer, [IP Address], LoggedOn, archived) values ('MAINWIN-OLD', '10.250.1.9', 'CORP\wold', 1)")
        Window = New frmMain
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Window.Dispose()
    End Sub

    Private Function Listed() As String()
        Return Window.lvwComputers.Items.Cast(Of ListViewItem).Select(Function(Item) Item.Text).Where(Function(Name) Name.StartsWith("MAINWIN-")).ToArray
    End Function

    Private Shared Sub ClickHeader(ByVal LV As ListView, ByVal Column As Integer)
        GetType(ListView).GetMethod("OnColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(LV, {New ColumnClickEventArgs(Column)})
    End Sub

    ' Opening the window finds the database and lists the computers not archived, with their count.
    <Fact>
    Public Sub StartUpListsTheComputersFromTheDatabase()
        Window.Show()

        Assert.Equal({"MAINWIN-ALPHA", "MAINWIN-BRAVO"}, Listed())
        Assert.Equal("CORP\wbravo", Window.lvwComputers.FindItemWithText("MAINWIN-BRAVO").SubItems(1).Text)
        Assert.Equal(Window.lvwComputers.Items.Count & " Node(s)", Window.lblComputerCount.Text)
        Assert.Same(Window, Formx)
    End Sub

    ' The filter text begins the computer name, the IP address or the logged-on user, as the option chooses.
    <Fact>
    Public Sub FilterOnComputerIPAddressAndUser()
        Window.Show()

        Window.txtFilter.Text = "MAINWIN-B"
        Assert.Equal({"MAINWIN-BRAVO"}, Listed())
        Assert.Equal("1 Node(s)", Window.lblComputerCount.Text)

        Window.optIPAddress.Checked = True
        Window.txtFilter.Text = "10.250.1."
        Assert.Equal({"MAINWIN-ALPHA"}, Listed())

        Window.optUser.Checked = True
        Window.txtFilter.Text = "CORP\wb"
        Assert.Equal({"MAINWIN-BRAVO"}, Listed())
    End Sub

    ' 20 computers stay in the SELECT's name order at start; repeated header clicks sort up, then down, here and in
    ' Reports > Licences.
    <Fact>
    Public Sub ListsSortBothWaysOnRepeatedHeaderClicks()
        For Each i As Integer In {7, 19, 2, 14, 11, 5, 20, 16, 1, 9, 13, 3, 18, 6, 10, 15, 8, 12, 17, 4}
            SingleCommand("Insert into Asset (Computer, archived) values ('MAINWIN-S" & i.ToString("00") & "', 0)")
        Next
        Window.Show()
        Dim Ascending() As String = Listed().OrderBy(Function(Name) Name, StringComparer.OrdinalIgnoreCase).ToArray

        Assert.Equal(22, Ascending.Length)
        Assert.Equal(Ascending, Listed())
        ClickHeader(Window.lvwComputers, 0)
        Assert.Equal(Ascending, Listed())
        ClickHeader(Window.lvwComputers, 0)
        Assert.Equal(Ascending.Reverse, Listed())

        ' The Licences list on a window of its own (frmLicence's Load stops on a message box); Mono sorts shown lists only.
        Dim Licences As New frmLicence
        Dim Host As New Form
        Host.Controls.Add(Licences.lvwSoftware)
        Host.Show()
        For Column As Integer = 0 To 9
            Licences.lvwSoftware.Columns.Add("")
        Next
        For Each Name As String In {"Beta", "Alpha", "Gamma"}
            Licences.lvwSoftware.Items.Add(CStr(Licences.lvwSoftware.Items.Count)).SubItems.Add(Name)
        Next
        ClickHeader(Licences.lvwSoftware, 1)
        Assert.Equal({"Alpha", "Beta", "Gamma"}, Licences.lvwSoftware.Items.Cast(Of ListViewItem).Select(Function(Item) Item.SubItems(1).Text))
        ClickHeader(Licences.lvwSoftware, 1)
        Assert.Equal({"Gamma", "Beta", "Alpha"}, Licences.lvwSoftware.Items.Cast(Of ListViewItem).Select(Function(Item) Item.SubItems(1).Text))
        Host.Dispose()
        Licences.Dispose()
    End Sub

    ' Selecting an offline computer shows its Asset row, history, software and disks from the database.
    <Fact>
    Public Sub SelectedComputerShowsItsAssetRow()
        SingleCommand("Update Asset set Manufacturer = 'Contoso', OS = 'Windows 10 Pro', [Physical Memory] = '8192', LoggedOn = '', " &
                      "History = '2024/01/02~Scanned^2024/02/03~Memory changed^' where Computer = 'MAINWIN-ALPHA'")
        Window.Show()

        Window.lvwComputers.FindItemWithText("MAINWIN-ALPHA").Selected = True

        Assert.Equal("MAINWIN-ALPHA", Window.txtComputer.Text)
        Assert.Equal("Contoso", Window.lblManufacturer.Text)
        Assert.Equal("Windows 10 Pro", Window.lblOperatingSystem.Text)
        Assert.Equal("8192", Window.lblPhysicalMemory.Text)
        Assert.Equal("10.250.1.1", Window.lblIPAddress.Text)
        Assert.Equal(Color.Red, Window.lblIPAddress.ForeColor)
        Assert.Equal({"2024/01/02", "Memory changed"}, {Window.lvwHistory.Items(0).Text, Window.lvwHistory.Items(1).SubItems(1).Text})
        Assert.True(Window.MenuStrip1.Enabled)
    End Sub

    ' The disk list comes from DriveHistory, choosing a disk draws its history, and the computer report shows the graph.
    <Fact>
    Public Sub DiskAndItsHistoryReachTheGraph()
        SingleCommand("Insert into DriveHistory (DiskComputer, DriveComputer, [Size], [Free], FileSystem, History) values " &
                      "('MAINWIN-ALPHA~C', 'MAINWIN-ALPHA', '100000', '40000', 'NTFS', '2024/01/01,60000^2024/02/01,50000^2024/03/01,40000')")
        SingleCommand("Update Asset set LoggedOn = '' where Computer = 'MAINWIN-ALPHA'")
        Window.Show()
        Window.lvwComputers.FindItemWithText("MAINWIN-ALPHA").Selected = True
        Window.TabControl1.SelectedTab = Window.tabDisks

        Dim Disk As ListViewItem = Window.lvwDisks.Items.Cast(Of ListViewItem).Single
        Assert.Equal({"C", "100000", "NTFS", "MAINWIN-ALPHA~C"}, {Disk.Text, Disk.SubItems(2).Text, Disk.SubItems(5).Text, CStr(Disk.Tag)})
        Disk.Selected = True

        Assert.Equal({60000.0, 50000.0, 40000.0}, GraphEntry.Select(Function(Point) Point.Space).ToArray)
        Assert.Equal(New Date(2024, 2, 1).ToOADate, GraphEntry(1).ConvertedDate)
        Assert.NotNull(Window.picDrive.Image)

        Dim Report As New frmComputerReport
        Report.Show()
        Report.chkShowDiskDrives.Checked = True
        Report.cmdContinue.PerformClick()
        Dim Folder As String = IO.Path.Combine(Environ("TEMP"), "JaltaTia")
        Assert.Contains("<img src=""MAINWIN-ALPHAC.jpg""", IO.File.ReadAllText(IO.Path.Combine(Folder, "ReportComputer.html")))
        Assert.True(IO.File.Exists(IO.Path.Combine(Folder, "MAINWIN-ALPHAC.jpg")))
    End Sub

    ' Every history entry, the first included, becomes a row of the sheet below the headers.
    <Fact>
    Public Sub DiskHistoryReachesTheSheet()
        SingleCommand("Insert into DriveHistory (DiskComputer, DriveComputer, [Size], History) values ('MAINWIN-ALPHA~C', 'MAINWIN-ALPHA', '100000', '2024/01/01,60000^2024/02/01,50000')")
        Dim Sheets() As String = IO.Directory.GetFiles(Environ("TEMP"), "Excel-*.csv")

        ReportDiskHist("MAINWIN-ALPHA", "C", "100000")

        Dim Rows() As String = IO.File.ReadAllLines(IO.Directory.GetFiles(Environ("TEMP"), "Excel-*.csv").Except(Sheets).Single)
        Assert.Equal(3, Rows.Length)
        Assert.Contains("60000", Rows(1))
        Assert.Contains("50000", Rows(2))
    End Sub

    ' Records split on "^", fields on "§", six columns.
    <Fact>
    Public Sub SplitSoftwareFillsSixColumns()
        Dim LV As New ListView
        SplitSoftware(LV, "Viewer§3.4§C:\Viewer§§Fabrikam§bob^Editor§1.2§C:\Editor§KEY-1§Contoso§alice^")

        Assert.Equal({"Editor", "1.2", "C:\Editor", "KEY-1", "Contoso", "alice"}, LV.Items.Cast(Of ListViewItem).Single(Function(Item) Item.Text = "Editor").SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(S) S.Text).ToArray)
        Assert.Equal(2, LV.Items.Count)
    End Sub

    ' Enable and Unlock of an account that can't be bound (no directory here) say so in red instead of "Ready".
    <Fact>
    Public Sub AccountActionsThatFailSaySo()
        Window.Show()
        Window.lblLoginName.Text = "CORP\walpha"
        For Each Action As ToolStripMenuItem In {Window.mnuEnableAccount, Window.mnuUnlockAccount}
            Window.ToolStripStatusLabel1.Text = ""
            Action.PerformClick()
            Assert.StartsWith("Error", Window.ToolStripStatusLabel1.Text)
            Assert.Equal(Color.Red, Window.ToolStripStatusLabel1.ForeColor)
        Next
    End Sub

    ' A command saved in the command editor reaches the Tools menu item of the same number.
    <Fact>
    Public Sub ToolCommandIsReadBackAsSaved()
        Dim Editor As New frmEditCommands
        Editor.Show()
        Editor.lvwCommands.Items(10).Selected = True
        Editor.txtCaption.Text = "List"
        Editor.txtDirectory.Text = "/bin"
        Editor.txtProgram.Text = "ls"
        Editor.txtParameters.Text = "-l"
        Editor.CheckBox1.Checked = True
        Editor.Button1.PerformClick()
        Editor.Close()

        GetToolCommands()

        Assert.Equal("/bin\ls -l", Window.Tool11ToolStripMenuItem.Tag)
        Assert.Equal({"List", "List"}, {Window.Tool11ToolStripMenuItem.Text, Window.CMTool11.Text})
        Registry.CurrentUser.CreateSubKey("Software\Compulsion\AssetDB").SetValue("Tool10Enabled", "0")
    End Sub

    ' A run-as tool with no password stored, or one that can't be unprotected, shows an empty password, not the one
    ' of the tool shown before.
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub RunAsToolWithoutAPasswordShowsNone(ByVal Unreadable As Boolean)
        Dim Key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Compulsion\AssetDB")
        Key.SetValue("Tool9Program", "ls")
        Key.SetValue("Tool9RunAs", "True")
        Key.DeleteValue("Tool9Password", False)
        If Unreadable Then Key.SetValue("Tool9Password", New Byte() {1, 2, 3, 4})
        Dim Editor As New frmEditCommands
        Editor.Show()
        Editor.txtPassword.Text = "shown before"

        Editor.lvwCommands.Items.Cast(Of ListViewItem).First(Function(Item) Item.Text = "9").Selected = True

        Assert.True(Editor.chkRunAsUser.Checked)
        Assert.Equal("", Editor.txtPassword.Text)
        Editor.Close()
        Key.SetValue("Tool9RunAs", "False")
        Key.DeleteValue("Tool9Password", False)
    End Sub

    ' Six 0xFF bytes and the MAC sixteen times, sent to the subnet's broadcast address on port 6300.
    <Fact>
    Public Sub MagicPacketGoesToTheBroadcastAddress()
        Using Listener As New UdpClient(New IPEndPoint(IPAddress.Parse("127.0.0.255"), 6300))
            MagicPacket("00:11:22:AA:BB:CC", "127.0.0.1", "255.255.255.0")
            Dim Sender As IPEndPoint = Nothing
            Dim Packet() As Byte = Listener.Receive(Sender)

            Assert.Equal(New Byte() {255, 255, 255, 255, 255, 255}, Packet.Take(6).ToArray)
            For Repeat As Integer = 0 To 15
                Assert.Equal(New Byte() {&H0, &H11, &H22, &HAA, &HBB, &HCC}, Packet.Skip(6 + Repeat * 6).Take(6).ToArray)
            Next
        End Using
    End Sub

    ' Scan Now sets the ScanNow flag of the remote scan service and starts it, by the name 004's installer registers.
    <Fact>
    Public Sub ScanNowStartsTheAssetDBService()
        Dim Hosts As String = IO.Path.Combine(IO.Path.GetTempPath(), "mainwin-hosts-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Hosts)
        IO.File.WriteAllText(IO.Path.Combine(Hosts, "pc02.host"), "[service AssetDB Service]" & vbLf & "State=Stopped" & vbLf & vbLf &
                             "[registry HKLM\SYSTEM\CurrentControlSet\Services\AssetDB Service\Parameters]" & vbLf & "ScanNow=0" & vbLf)
        Dim Before As String = Environment.GetEnvironmentVariable("ASSETDB_HOSTS")
        Environment.SetEnvironmentVariable("ASSETDB_HOSTS", Hosts)
        Try
            modSetScanNow.ScanNow("pc02")

            Assert.Contains("State=Running", IO.File.ReadAllText(IO.Path.Combine(Hosts, "pc02.host")))
            Assert.Equal("1", RemoteRegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, "pc02").OpenSubKey("SYSTEM\CurrentControlSet\Services\AssetDB Service\Parameters").GetValue("ScanNow"))
        Finally
            Environment.SetEnvironmentVariable("ASSETDB_HOSTS", Before)
        End Try
    End Sub

    ' Add SNMP / Web Device takes the address, then stops at the licence check (every key is refused) and says why.
    <Fact>
    Public Sub AddDeviceStopsAtTheLicenceCheck()
        Window.Show()
        Dim Assets As String = GetSQLField("Select count(*) from Asset")
        Dim Answer As New Timer With {.Interval = 300, .Enabled = True}
        AddHandler Answer.Tick, Sub()
                                    ' The input box: its text box takes the address, then OK.
                                    Dim Box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(F) F.AcceptButton IsNot Nothing)
                                    If Box Is Nothing Then Exit Sub
                                    Box.Controls.OfType(Of TextBox).Single.Text = "127.0.0.1"
                                    Box.AcceptButton.PerformClick()
                                End Sub
        Window.mnuAddDevice.PerformClick()
        Answer.Dispose()

        Assert.Equal("Computer count is NOT within licence limit. Computer : 127.0.0.1", Window.ToolStripStatusLabel1.Text)
        Assert.Equal(Assets, GetSQLField("Select count(*) from Asset"))
    End Sub

    ' "hwnd,computer,ConnectString,-u|,number", as MachineInfo splits it on commas.
    <Fact>
    Public Sub MachineInfoCommandLine()
        Dim Parts() As String = Split(Window.MachineInfoCommandLine("MAINWIN-ALPHA", True, 3), ",")

        Assert.Equal({Window.txtScanProgress.Handle.ToInt32.ToString, "MAINWIN-ALPHA", ConnectString, "-u", "3"}, Parts)
        Assert.Equal("", Split(Window.MachineInfoCommandLine("MAINWIN-ALPHA", False, 0), ",")(3))
    End Sub

    ' A scan waits while MaxScanCount scans run; Scan All returns from its click at once, and Stop Scanning ends the
    ' wait without starting the scan.
    <Fact>
    Public Sub ScanWaitsForAFreeSlotUntilStopped()
        Window.Show()
        MaxScanCount = 1
        Window.ScanProcesses.Add(Process.Start("sleep", "1"))
        Dim Started As Date = Now

        Window.ScanComputers(New List(Of String) From {"MAINWIN-ALPHA"}, False)

        Assert.True((Now - Started).TotalMilliseconds > 800)
        Assert.Equal("MAINWIN-ALPHA", Window.Scans(0).ProgressBar.Computer)

        Dim Running As Process = Process.Start("sleep", "30")
        Window.ScanProcesses.Add(Running)
        Window.txtFilter.Text = "MAINWIN-B"
        Started = Now
        Window.mnuScanAll.PerformClick()
        Assert.True((Now - Started).TotalMilliseconds < 500)
        Dim StopTimer As New Timer With {.Interval = 300, .Enabled = True}
        AddHandler StopTimer.Tick, Sub() Window.mnuStopScan.PerformClick()
        Do Until StopScan Or (Now - Started).TotalSeconds > 10
            Application.DoEvents()
        Loop
        StopTimer.Dispose()

        Assert.True(StopScan)
        Assert.Equal(1, ComputerCountToScan)
        Assert.Equal(1, Window.Scans.Count)
        Assert.True(Running.WaitForExit(2000))
    End Sub

End Class
